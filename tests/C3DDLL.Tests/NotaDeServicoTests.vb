Imports NPOI.SS.UserModel
Imports C3DDLL.C3DDLL
Imports Xunit

''' <summary>
''' The Nota de Serviço jobs on NotaDeServico.xml: corridor "Corredor Principal" on "Eixo Principal"
''' (grade 1.8 % up to station 190), assembly with the crown at the axis, lanes of 3.5 m at -2 %,
''' shoulders of 1.5 m at -4 % and daylight links (cut 1:1, fill 1.5:1) on both sides; five sample
''' lines at stations 100 to 180 with their ground sections and section views.
''' </summary>
Public Class NotaDeServicoTests

    Private Shared Function Texts(ByVal sheet As ISheet, ByVal row As Integer) As List(Of String)
        Dim l As New List(Of String)
        For Each c As ICell In sheet.GetRow(row - 1).Cells
            If c.ToString() <> "" Then l.Add(c.ToString())
        Next
        Return l
    End Function

    ''' <summary>
    ''' Nota de Serviço-Tabela from station 6+00 to 8+00: one table per sample line in range, the
    ''' points sorted by offset, EIXO at the axis, OFFSET at the daylight points, numbered outward;
    ''' distances and elevations from the assembly on the profile, the daylight where the cut or
    ''' fill slope meets the ground (at 6+00: the left lies in cut, the right in fill).
    ''' </summary>
    <Fact>
    Public Sub TableJobWritesOneTablePerStationInRange()
        Dim codes As New List(Of String)
        Dim sheet As ISheet = Jobs.Report(Of frmNotaDeServico)("NotaDeServico.xml", "executarNSCanal", "RelNotaDeServicoCanal.xls",
            Sub(f)
                For Each c As Object In Jobs.Find(Of ComboBox)(f, "CodeCombo").Items
                    codes.Add(c)
                Next
                Jobs.Find(Of TextBox)(f, "StartStaEdit").Text = "6+00.000"
                Jobs.Find(Of TextBox)(f, "EndStaEdit").Text = "8+00.000"
            End Sub)
        Assert.Equal({"Top", "Pave", "Daylight"}, codes)

        Assert.Equal("Nota de Serviço - Corredor Principal", sheet.GetRow(1).GetCell(0).StringCellValue)
        Assert.Equal({"Estaca:", "6+00.00"}, Texts(sheet, 4))
        Assert.Equal({"Pto.", "OFFSET", "2", "1", "EIXO", "1", "2", "OFFSET"}, Texts(sheet, 5))
        Assert.Equal({"Dist", "-5,411", "-5", "-3,5", "0", "3,5", "5", "6,766"}, Texts(sheet, 6))
        Assert.Equal({"Cota", "102,441", "102,03", "102,09", "102,16", "102,09", "102,03", "100,853"}, Texts(sheet, 7))
        Assert.Equal({"Estaca:", "7+00.00"}, Texts(sheet, 9))
        Assert.Equal({"Dist", "-6,302", "-5", "-3,5", "0", "3,5", "5", "5,112"}, Texts(sheet, 11))
        Assert.Equal({"Estaca:", "8+00.00"}, Texts(sheet, 14))
        Assert.Equal({"Cota", "101,75", "102,75", "102,81", "102,88", "102,81", "102,75", "102,629"}, Texts(sheet, 17))
        Dim tables As Integer = 0
        For r As Integer = 0 To sheet.LastRowNum
            If sheet.GetRow(r) IsNot Nothing AndAlso Texts(sheet, r + 1).Contains("Estaca:") Then tables = tables + 1
        Next
        Assert.Equal(3, tables)
    End Sub

    ''' <summary>
    ''' Nota de Serviço from station 6+00 to 8+00: one layout per sample line in range, named with
    ''' the prefix, holding the title block, the viewport at 1:200 (the sections are under 50 m
    ''' wide) centred on the points, the left and right point tables (numbers, offsets, elevations;
    ''' the daylight point is 33), the station, the profile and ground elevations at the axis and the
    ''' title-block texts; model space gets a numbered leader per point.
    ''' </summary>
    <Fact>
    Public Sub DrawingJobBuildsOneLayoutPerSampleLineInRange()
        Dim blocks As New List(Of String)
        Dim shown As List(Of String) = Jobs.Run(Of frmNotaDeServico)(Jobs.Drawing("NotaDeServico.xml"), "executarNS",
            Sub(f)
                For Each c As Object In Jobs.Find(Of ComboBox)(f, "TemplateCombo").Items
                    blocks.Add(c)
                Next
                Jobs.Find(Of TextBox)(f, "StartStaEdit").Text = "6+00.000"
                Jobs.Find(Of TextBox)(f, "EndStaEdit").Text = "8+00.000"
                Jobs.Find(Of TextBox)(f, "TrechoEdit").Text = "Trecho 1"
                Jobs.Find(Of TextBox)(f, "TituloProjetoEdit").Text = "Rodovia"
                Jobs.Find(Of TextBox)(f, "PrefixoEdit").Text = "NS"
                Jobs.Find(Of Button)(f, "ExecuteButton").PerformClick()
            End Sub)
        Assert.Empty(shown)
        Assert.Equal({"CARIMBO_NS"}, blocks)

        Dim added As List(Of String) = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Added
        Assert.Equal({"Layout NS_SL-120", "Layout NS_SL-140", "Layout NS_SL-160"}, added.FindAll(Function(l) l.StartsWith("Layout ")).ConvertAll(Function(l) l.Split(" "c)(0) & " " & l.Split(" "c)(1)))
        Dim sheet As List(Of String) = added.GetRange(added.FindIndex(Function(l) l.StartsWith("Layout NS_SL-120 ")) + 1, 11)
        Assert.Equal({"    Block CARIMBO_NS at (8.500, 4.500), scale 1, rotation 0",
                      "    Viewport 270 x 140.5 at (148.500, 122.750), custom scale 5, view centre (1080.677, 503.647), display locked",
                      "    Table 3 x 3 at (51.000, 49.000), columns 9 wide: 1 | 2 | 33 / 3.500 | 5.000 | 5.411 / 102.090 | 102.030 | 102.441",
                      "    Text ""6+00.00"" at (48.500, 23.000), height 1.5, ARIAL",
                      "    Text ""102.160"" at (63.794, 16.316), height 1.5, ARIAL",
                      "    Text ""101.600"" at (63.794, 13.000), height 1.5, ARIAL",
                      "    Text ""Rodovia"" at (149.500, 14.500), height 1.5, ARIAL",
                      "    Text ""Trecho 1"" at (219.500, 14.500), height 1.5, ARIAL",
                      "    Text ""1:200"" at (267.500, 14.000), height 2, ARIAL",
                      "    Table 3 x 3 at (51.000, 38.000), columns 9 wide: 1 | 2 | 33 / 3.500 | 5.000 | 6.766 / 102.090 | 102.030 | 100.853"}, sheet.GetRange(0, 10))
        Assert.Equal(3 * 6 * 3, added.FindAll(Function(l) l.StartsWith("Model space: ")).Count)
        Assert.Contains("Model space: Text ""33"" at (1074.339, 510.191), height 0.5, ARIAL", added)
    End Sub

    ''' <summary>
    ''' The viewport scale follows the width between the outermost points: at 9+00 the right fill
    ''' runs down a ground falling almost as steeply as the slope, so the daylight lies far out and
    ''' the section, over 50 m wide, is drawn at 1:500.
    ''' </summary>
    <Fact>
    Public Sub WideSectionIsDrawnAtOneToFiveHundred()
        Dim shown As List(Of String) = Jobs.Run(Of frmNotaDeServico)(Jobs.Drawing("NotaDeServico.xml"), "executarNS",
            Sub(f)
                Jobs.Find(Of TextBox)(f, "StartStaEdit").Text = "9+00.000"
                Jobs.Find(Of TextBox)(f, "EndStaEdit").Text = "9+00.000"
                Jobs.Find(Of TextBox)(f, "PrefixoEdit").Text = "NS"
                Jobs.Find(Of Button)(f, "ExecuteButton").PerformClick()
            End Sub)
        Assert.Empty(shown)
        Dim added As List(Of String) = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Added
        Assert.Equal(1, added.FindAll(Function(l) l.StartsWith("Layout ")).Count)
        Assert.Contains(added, Function(l) l.StartsWith("    Viewport 270 x 140.5 at (148.500, 122.750), custom scale 2,"))
        Assert.Contains("    Text ""1:500"" at (267.500, 14.000), height 2, ARIAL", added)
    End Sub

End Class

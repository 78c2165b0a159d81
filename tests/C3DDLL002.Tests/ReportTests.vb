Imports NPOI.SS.UserModel
Imports Autodesk.AECC.Interop.Land
Imports C3DDLL
Imports Xunit

''' <summary>
''' The jobs whose 002 code differs from 003's, run on a copy of the sample drawing
''' (Drawings/Sample.xml) and on Drawings/Estaca.xml: the macro, its dialog driven from the test,
''' the report read back and checked against the drawing.
''' </summary>
Public Class ReportTests

    ''' <summary>Runs the macro with only the list row named <paramref name="name"/> checked and reads its report.</summary>
    Private Shared Function RunJob(Of T As Form)(ByVal macro As String, ByVal report As String, ByVal name As String, Optional ByVal startStation As String = Nothing, Optional ByVal drawing As String = "Sample.xml") As ISheet
        Return Jobs.Report(Of T)(drawing, macro, report,
            Sub(f)
                For Each item As ListViewItem In Jobs.Find(Of ListView)(f, "ListView").Items
                    item.Checked = item.SubItems(1).Text = name
                    If item.Checked AndAlso startStation IsNot Nothing Then
                        Jobs.TypeStations(f, item.Index, startStation)
                    End If
                Next
            End Sub)
    End Function

    Private Shared Function Alignment(ByVal name As String) As AeccAlignment
        Dim doc = New Autodesk.AECC.Interop.UiLand.AeccApplicationClass().ActiveDocument
        If name = "Acesso" Then Return doc.Database.Sites.Item(0).Alignments.Item(0)
        Return doc.AlignmentsSiteless.Item(0)
    End Function

    ''' <summary>
    ''' Curvas Horizontais - Dados (VIA_PERMANENTE): 002's curve table, two rows per curve. The
    ''' circular curve (R 300, L 120) has no transition; the spiral-curve-spiral group (spirals 40,
    ''' R 250, arc 80, to the left) has its clothoid values on both rows and deflects by its arc and
    ''' both spirals.
    ''' </summary>
    <Fact>
    Public Sub DadosTableHoldsEachCurveAndItsTransitions()
        Dim sheet As ISheet = RunJob(Of frmAlinhamentoHorizontalComplementar)("VIA_PERMANENTE", "RelAlinhamentoHorizontalComplementar.xls", "Eixo Principal")
        Assert.Equal("Alinhamento: Eixo Principal", Cell(sheet, 4, 1).StringCellValue)
        Assert.Equal({"Lc", "Ang. Espiral", "Xc", "Yc", "TI", "Tc", "Ts", "R", "Ac", "T", "D"},
                     Enumerable.Range(3, 11).Select(Function(c) Cell(sheet, 7, c).StringCellValue.Trim()))
        ' Curve 1: deflection = Ac = 120 / 300 rad, T = R tan(Ac / 2).
        Assert.Equal({"1", "22°55'05.92""", "", "300", "22°55'05.92""", "120"},
                     {Cell(sheet, 8, 1).ToString(), Cell(sheet, 8, 2).ToString(), Cell(sheet, 8, 3).ToString(), Cell(sheet, 8, 10).ToString(), Cell(sheet, 8, 11).ToString(), Cell(sheet, 8, 13).ToString()})
        Assert.Equal(300 * Math.Tan(0.2), Cell(sheet, 8, 12).NumericCellValue, 6)
        ' Curve 2: spiral angle 40 / (2 * 250) rad; X, Y of the clothoid's end; TI = X - Y / tan,
        ' Tc = Y / sin; Ac = 80 / 250 rad; deflection = Ac + 2 spiral angles.
        Dim th As Double = 0.08
        Dim x As Double = 40 * (1 - th ^ 2 / 10 + th ^ 4 / 216)
        Dim y As Double = 40 * (th / 3 - th ^ 3 / 42)
        Assert.Equal("2", Cell(sheet, 10, 1).ToString())
        Assert.Equal("27°30'07.11""", Cell(sheet, 10, 2).StringCellValue)
        For Each r As Integer In {10, 11}
            Assert.Equal(40, Cell(sheet, r, 3).NumericCellValue, 6)
            Assert.Equal("4°35'01.18""", Cell(sheet, r, 4).StringCellValue)
            Assert.Equal(x, Cell(sheet, r, 5).NumericCellValue, 5)
            Assert.Equal(y, Cell(sheet, r, 6).NumericCellValue, 5)
            Assert.Equal(x - y / Math.Tan(th), Cell(sheet, r, 7).NumericCellValue, 4)
            Assert.Equal(y / Math.Sin(th), Cell(sheet, r, 8).NumericCellValue, 4)
        Next
        Assert.Equal({"250", "18°20'04.74""", "80"}, {Cell(sheet, 10, 10).ToString(), Cell(sheet, 10, 11).ToString(), Cell(sheet, 10, 13).ToString()})
        Assert.Equal(250 * Math.Tan(0.16), Cell(sheet, 10, 12).NumericCellValue, 6)
    End Sub

    ''' <summary>
    ''' Curvas Horizontais - Coordenadas on the alignment whose curves are a spiral-curve and a
    ''' curve-spiral group: each curve's PI is where the tangents before and after it meet, and the
    ''' curve-spiral row starts at its PC with the northing on the Y row.
    ''' </summary>
    <Fact>
    Public Sub CoordenadasPrintsEachCurvesOwnPI()
        Dim sheet As ISheet = RunJob(Of frmAlinhamentoHorizontal)("executarAlinhamentoHorizontal", "RelAlinhamentoHorizontal.xls", "Acesso")
        Dim a As AeccAlignment = Alignment("Acesso")
        Assert.Equal("Alinhamento: Acesso", Cell(sheet, 4, 1).StringCellValue)
        For Each c As Integer In {1, 2}
            Dim t1 As AeccAlignmentTangent = a.Entities.Item(2 * c - 2), t2 As AeccAlignmentTangent = a.Entities.Item(2 * c)
            ' t1's line: start + u (sin, cos) of its direction; t2's line likewise; solve for u.
            Dim d1E As Double = Math.Sin(t1.Direction), d1N As Double = Math.Cos(t1.Direction)
            Dim d2E As Double = Math.Sin(t2.Direction), d2N As Double = Math.Cos(t2.Direction)
            Dim u As Double = ((t2.StartEasting - t1.StartEasting) * d2N - (t2.StartNorthing - t1.StartNorthing) * d2E) / (d1E * d2N - d1N * d2E)
            Assert.Equal(c, Cell(sheet, 8 + 2 * c, 1).NumericCellValue)
            Assert.Equal(t1.StartNorthing + u * d1N, Cell(sheet, 8 + 2 * c, 3).NumericCellValue, 6)
            Assert.Equal(t1.StartEasting + u * d1E, Cell(sheet, 9 + 2 * c, 3).NumericCellValue, 6)
        Next
        Dim cs As AeccAlignmentCSGroup = a.Entities.Item(3)
        Assert.Equal(cs.StartNorthing, Cell(sheet, 12, 6).NumericCellValue, 6)
        Assert.Equal(cs.StartEasting, Cell(sheet, 13, 6).NumericCellValue, 6)
    End Sub

    ''' <summary>
    ''' Alinhamento Vertical with the start station typed as 12+10.01, just past the first curve's
    ''' PIV (12+10, station 250): the table starts at the second curve, the station text read as the
    ''' list shows it, to its last digit.
    ''' </summary>
    <Fact>
    Public Sub AlinhamentoVerticalStartsAtTheTypedStation()
        Dim sheet As ISheet = RunJob(Of frmAlinhamentoVertical)("executarAlinhamentoVertical", "RelAlinhamentoVertical.xls", "Greide", "12+10.01")
        Assert.Equal("Greide", Cell(sheet, 4, 1).StringCellValue)
        Assert.Equal({"2", "PCV", "22+0.000"}, {Cell(sheet, 8, 1).ToString(), Cell(sheet, 8, 2).ToString(), Cell(sheet, 8, 3).ToString()})
        ' 80 before the PIV (26+0, 98.2) on the grade from 104.5 at 250 down to it.
        Assert.Equal(104.5 - 6.3 * 190 / 270, Cell(sheet, 8, 4).NumericCellValue, 6)
        Assert.Equal({"PIV", "26+0.000"}, {Cell(sheet, 9, 2).ToString(), Cell(sheet, 9, 3).ToString()})
    End Sub

    Private Shared Function Column(ByVal sheet As ISheet, ByVal col As Integer) As List(Of String)
        Dim l As New List(Of String)
        For r As Integer = 7 To sheet.LastRowNum + 1
            If sheet.GetRow(r - 1) IsNot Nothing Then l.Add(Cell(sheet, r, col).ToString().Trim())
        Next
        Return l
    End Function

    ''' <summary>
    ''' Horizontal por Estaca on Estaca.xml (start 0+10, end 30+0 on the increment): the start, every
    ''' station of 20 and each geometry point under 002's point type names, the end listed once.
    ''' </summary>
    <Fact>
    Public Sub HorizontalPorEstacaListsEachStationOnce()
        Dim sheet As ISheet = RunJob(Of frmHorizontalporEstaca)("executarhorizontalestaca", "RelHorizontalporEstaca.xls", "Eixo", Nothing, "Estaca.xml")
        Dim stations As List(Of String) = Column(sheet, 1)
        Assert.Equal({"0+10.000", "1+0.000", "2+0.000"}, stations.GetRange(0, 3))
        Assert.Equal({"7+15.000 PC", "12+15.000 PT", "17+15.000 TE", "19+15.000 EC", "22+15.000 CE", "24+15.000 ET"},
                     stations.Where(Function(s) s.Contains(" ")))
        Assert.Equal("30+0.000", stations.Last())
        Assert.Single(stations, "30+0.000")
    End Sub

    ''' <summary>
    ''' Vertical por Estaca on Estaca.xml: 002 lists the existing-ground profile; from its start at
    ''' 1+10 every station of 20 follows (the first at 2+0, 40 m) up to its end 29+0, listed once,
    ''' with the profile's elevation (+2 % from 100 at 30; 97 at 580).
    ''' </summary>
    <Fact>
    Public Sub VerticalPorEstacaListsTheGroundProfile()
        Dim sheet As ISheet = RunJob(Of frmVerticalporEstaca)("executarVerticalEstaca", "RelVerticalporEstaca.xls", "Terreno", Nothing, "Estaca.xml")
        Assert.Equal("Terreno", Cell(sheet, 4, 1).StringCellValue)
        Dim stations As List(Of String) = Column(sheet, 1)
        Assert.Equal({"1+10.000", "2+0.000", "3+0.000"}, stations.GetRange(0, 3))
        Assert.Equal(100.2, Cell(sheet, 8, 2).NumericCellValue, 6)
        Assert.Single(stations.Where(Function(s) s.StartsWith("29+")))
        Assert.Equal(97, Cell(sheet, 6 + stations.Count, 2).NumericCellValue, 6)
    End Sub

    ''' <summary>
    ''' Nota de Serviço-Tabela (002's writer) at 6+00 of the sample's corridor: the points by offset,
    ''' lanes of 3.5 m at -2 % and shoulders of 1.5 m at -4 % from the axis at 102.16, the left
    ''' daylight where the 1:1 cut meets the ground (-5.411, 102.441), the right where the 1.5:1 fill
    ''' does (6.766, 100.853).
    ''' </summary>
    <Fact>
    Public Sub NotaDeServicoTabelaHoldsTheStationsPoints()
        Dim sheet As ISheet = Jobs.Report(Of frmNotaDeServico)("Sample.xml", "executarNSCanal", "RelNotaDeServicoCanal.xls",
            Sub(f)
                Jobs.Find(Of TextBox)(f, "StartStaEdit").Text = "6+00.000"
                Jobs.Find(Of TextBox)(f, "EndStaEdit").Text = "6+00.000"
            End Sub)
        Dim row = Function(r As Integer) sheet.GetRow(r - 1).Cells.Select(Function(c) c.ToString()).Where(Function(t) t <> "")
        Assert.Equal({"Estaca:", "6+00.00"}, row(4))
        Assert.Equal({"Pto.", "OFFSET", "2", "1", "EIXO", "1", "2", "OFFSET"}, row(5))
        Assert.Equal({"Dist", "-5,411", "-5", "-3,5", "0", "3,5", "5", "6,766"}, row(6))
        Assert.Equal({"Cota", "102,441", "102,03", "102,09", "102,16", "102,09", "102,03", "100,853"}, row(7))
        Assert.Single(Enumerable.Range(1, sheet.LastRowNum + 1).Where(Function(r) sheet.GetRow(r - 1) IsNot Nothing AndAlso row(r).Contains("Estaca:")))
    End Sub

    ''' <summary>
    ''' Nota de Serviço (002's layouts) at 6+00: one layout named with the prefix and the sample
    ''' line, its title block, the viewport on the section, the point tables of both sides, the
    ''' station and the axis elevations (profile 102.160, ground 101.600).
    ''' </summary>
    <Fact>
    Public Sub NotaDeServicoBuildsTheSampleLinesLayout()
        Assert.Empty(Jobs.Run(Of frmNotaDeServico)(Jobs.Drawing("Sample.xml"), "executarNS",
            Sub(f)
                Jobs.Find(Of TextBox)(f, "StartStaEdit").Text = "6+00.000"
                Jobs.Find(Of TextBox)(f, "EndStaEdit").Text = "6+00.000"
                Jobs.Find(Of TextBox)(f, "PrefixoEdit").Text = "NS"
                Jobs.Find(Of Button)(f, "ExecuteButton").PerformClick()
            End Sub))
        Dim added As List(Of String) = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Added
        Dim layouts As List(Of String) = added.FindAll(Function(l) l.StartsWith("Layout "))
        Assert.Single(layouts)
        Assert.StartsWith("Layout NS_SL-120 ", layouts(0))
        Dim sheet As List(Of String) = added.GetRange(added.IndexOf(layouts(0)) + 1, 10)
        Assert.Equal("    Block CARIMBO_NS at (8.500, 4.500), scale 1, rotation 0", sheet(0))
        Assert.StartsWith("    Viewport 270 x 140.5 at (148.500, 122.750), custom scale 5,", sheet(1))
        Assert.Equal({"    Table 3 x 3 at (51.000, 49.000), columns 9 wide: 1 | 2 | 33 / 3.500 | 5.000 | 5.411 / 102.090 | 102.030 | 102.441",
                      "    Text ""6+00.00"" at (48.500, 23.000), height 1.5, ARIAL",
                      "    Text ""102.160"" at (63.794, 16.316), height 1.5, ARIAL",
                      "    Text ""101.600"" at (63.794, 13.000), height 1.5, ARIAL"}, sheet.GetRange(2, 4))
        Assert.Equal("    Table 3 x 3 at (51.000, 38.000), columns 9 wide: 1 | 2 | 33 / 3.500 | 5.000 | 6.766 / 102.090 | 102.030 | 100.853", sheet(9))
    End Sub

    ''' <summary>
    ''' Horizontal por Estaca with 5+0 and 15+0 typed as a user does (each box rewrites its station
    ''' when it loses focus): stations of 20 only inside the range; the start, every geometry point
    ''' and the end stay.
    ''' </summary>
    <Fact>
    Public Sub HorizontalPorEstacaKeepsTheTypedRange()
        Dim sheet As ISheet = Jobs.Report(Of frmHorizontalporEstaca)("Estaca.xml", "executarhorizontalestaca", "RelHorizontalporEstaca.xls",
            Sub(f) Jobs.TypeStations(f, 0, "5+0.000", "15+0.000"))
        Assert.Equal({"0+10.000", "5+0.000", "6+0.000", "7+0.000", "7+15.000 PC", "8+0.000", "9+0.000", "10+0.000", "11+0.000", "12+0.000",
                      "12+15.000 PT", "13+0.000", "14+0.000", "15+0.000", "17+15.000 TE", "19+15.000 EC", "22+15.000 CE", "24+15.000 ET", "30+0.000"}, Column(sheet, 1))
    End Sub

End Class

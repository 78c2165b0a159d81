Imports NPOI.SS.UserModel
Imports Autodesk.AECC.Interop.Land
Imports C3DDLL.C3DDLL
Imports Xunit

Public Class CurvasHorizontaisTests

    Private Shared Sub AssertPoint(ByVal sheet As ISheet, ByVal row As Integer, ByVal col As Integer, ByVal northing As Double, ByVal easting As Double)
        Assert.Equal(northing, Cell(sheet, row, col).NumericCellValue, 6)
        Assert.Equal(easting, Cell(sheet, row + 1, col).NumericCellValue, 6)
    End Sub

    ''' <summary>
    ''' Curvas Horizontais - Coordenadas: the dialog lists the siteless alignment and the one in the
    ''' site; with only the first checked, Criar Relatório writes RelAlinhamentoHorizontal.xls beside
    ''' the drawing with its table: start, the circular curve, the spiral-curve-spiral group, end.
    ''' Its stations typed as the list shows them (10+0.000 .. 21+7.080) are taken as they read.
    ''' </summary>
    <Fact>
    Public Sub ReportHoldsTheCoordinatesAndStationsOfTheGeometry()
        Dim listed As New List(Of String)
        Dim sheet As ISheet = Jobs.Report(Of frmAlinhamentoHorizontal)("Curvas.xml", "executarAlinhamentoHorizontal", "RelAlinhamentoHorizontal.xls",
            Sub(f)
                Dim list As ListView = Jobs.Find(Of ListView)(f, "ListView")
                For Each item As ListViewItem In list.Items
                    listed.Add(item.SubItems(1).Text)
                Next
                list.Items(1).Checked = False
                Jobs.TypeStations(f, 0, "10+0.000", "21+7.080")
                listed.Add(list.Items(0).SubItems(3).Text & " .. " & list.Items(0).SubItems(4).Text)
            End Sub)
        Assert.Equal({"Eixo", "Ramo", "10+0.000 .. 21+7.080"}, listed)

        Dim scs As AeccAlignmentSCSGroup = New Autodesk.AECC.Interop.UiLand.AeccApplicationClass().ActiveDocument.AlignmentsSiteless.Item(0).Entities.Item(3)
        Assert.Equal("Alinhamento: Eixo", Cell(sheet, 4, 1).StringCellValue)
        ' Start: the point, the first tangent's azimuth (north), the station.
        Assert.Equal("INÍCIO", Cell(sheet, 8, 1).StringCellValue)
        AssertPoint(sheet, 8, 3, 5000, 1000)
        Assert.Equal("0°00'00.00""", Cell(sheet, 9, 4).StringCellValue)
        Assert.Equal("0+0.000", Cell(sheet, 8, 10).StringCellValue)
        ' Curve 1, radius 100 turning right by 90°: PI, azimuth after it, centre, PC, PT, stations.
        Assert.Equal(1, Cell(sheet, 10, 1).NumericCellValue)
        AssertPoint(sheet, 10, 3, 5200, 1000)
        Assert.Equal("90°00'00.00""", Cell(sheet, 11, 4).StringCellValue)
        AssertPoint(sheet, 10, 5, 5100, 1100)
        AssertPoint(sheet, 10, 6, 5100, 1000)
        AssertPoint(sheet, 10, 9, 5200, 1100)
        Assert.Equal("5+0.000", Cell(sheet, 10, 10).StringCellValue)
        Assert.Equal("12+17.080", Cell(sheet, 10, 13).StringCellValue)
        ' Curve 2, the spiral-curve-spiral group: PI, azimuth, arc centre, TS, SC, CS, ST.
        AssertPoint(sheet, 12, 3, scs.PINorthing, scs.PIEasting)
        Assert.Equal("55°37'21.12""", Cell(sheet, 13, 4).StringCellValue)
        AssertPoint(sheet, 12, 5, scs.Arc.CenterNorthing, scs.Arc.CenterEasting)
        AssertPoint(sheet, 12, 6, scs.StartNorthing, scs.StartEasting)
        AssertPoint(sheet, 12, 7, scs.Arc.StartNorthing, scs.Arc.StartEasting)
        AssertPoint(sheet, 12, 8, scs.Arc.EndNorthing, scs.Arc.EndEasting)
        AssertPoint(sheet, 12, 9, scs.EndNorthing, scs.EndEasting)
        Assert.Equal({"15+7.080", "16+17.080", "19+17.080", "21+7.080"},
                     {Cell(sheet, 12, 10).StringCellValue, Cell(sheet, 12, 11).StringCellValue, Cell(sheet, 12, 12).StringCellValue, Cell(sheet, 12, 13).StringCellValue})
        ' End: 80 m along the last tangent from the ST, and the end station.
        Assert.Equal("FIM", Cell(sheet, 14, 1).StringCellValue)
        AssertPoint(sheet, 14, 3, scs.EndNorthing + 80 * Math.Cos(scs.EndDirection), scs.EndEasting + 80 * Math.Sin(scs.EndDirection))
        Assert.Equal("25+7.080", Cell(sheet, 14, 13).StringCellValue)
        ' Only the checked alignment has a table.
        For r As Integer = 15 To sheet.LastRowNum
            If sheet.GetRow(r) IsNot Nothing Then Assert.DoesNotContain("Ramo", sheet.GetRow(r).GetCell(0)?.ToString())
        Next
    End Sub

    ''' <summary>
    ''' A curve-spiral group starts at a PC, not a TE: its row shows the PC, CE and ST with the
    ''' northing on the Y row, and its PC and CE stations, the EC station marked ".".
    ''' </summary>
    <Fact>
    Public Sub CurveSpiralGroupRowKeepsNorthingOnTheYRow()
        Dim sheet As ISheet = Jobs.Report(Of frmAlinhamentoHorizontal)("Curvas.xml", "executarAlinhamentoHorizontal", "RelAlinhamentoHorizontal.xls",
            Sub(f) Jobs.Find(Of ListView)(f, "ListView").Items(0).Checked = False)

        Dim cs As AeccAlignmentCSGroup = New Autodesk.AECC.Interop.UiLand.AeccApplicationClass().ActiveDocument.Database.Sites.Item(0).Alignments.Item(0).Entities.Item(1)
        Assert.Equal("Alinhamento: Ramo", Cell(sheet, 4, 1).StringCellValue)
        AssertPoint(sheet, 10, 6, cs.StartNorthing, cs.StartEasting)
        AssertPoint(sheet, 10, 8, cs.ArcIn.EndNorthing, cs.ArcIn.EndEasting)
        AssertPoint(sheet, 10, 9, cs.EndNorthing, cs.EndEasting)
        Assert.Equal({"3+0.000", ".", "5+0.000", "6+10.000"},
                     {Cell(sheet, 10, 10).StringCellValue, Cell(sheet, 10, 11).StringCellValue, Cell(sheet, 10, 12).StringCellValue, Cell(sheet, 10, 13).StringCellValue})
    End Sub

End Class

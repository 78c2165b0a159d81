Imports NPOI.SS.UserModel
Imports Autodesk.AECC.Interop.Land
Imports C3DDLL.C3DDLL
Imports Xunit

Public Class CurvasHorizontaisDadosTests

    ''' <summary>A row's label and value (columns 1-2), then its point: label, station, northing, easting.</summary>
    Private Shared Sub AssertRow(ByVal sheet As ISheet, ByVal row As Integer, ByVal param As String, ByVal value As Double, ByVal ponto As String, ByVal estaca As String, ByVal northing As Double, ByVal easting As Double)
        Assert.Equal(param, Cell(sheet, row, 1).StringCellValue)
        Assert.Equal(value, Cell(sheet, row, 2).NumericCellValue, 6)
        Assert.Equal(ponto, Cell(sheet, row, 3).StringCellValue)
        Assert.Equal(estaca, Cell(sheet, row, 4).ToString())
        Assert.Equal(northing, Cell(sheet, row, 5).NumericCellValue, 6)
        Assert.Equal(easting, Cell(sheet, row, 6).NumericCellValue, 6)
    End Sub

    ''' <summary>
    ''' Runs VIA_PERMANENTE on Curvas.xml with only the alignment at listIndex checked; a start
    ''' station, if given, is typed as a user does and its row must keep it as typed.
    ''' </summary>
    Private Shared Function Run(ByVal listIndex As Integer, Optional ByVal startStation As String = Nothing) As ISheet
        Dim rowStart As String = Nothing
        Dim sheet As ISheet = Jobs.Report(Of frmAlinhamentoHorizontalComplementar)("Curvas.xml", "VIA_PERMANENTE", "RelAlinhamentoHorizontalComplementar.xls",
            Sub(f)
                Dim list As ListView = Jobs.Find(Of ListView)(f, "ListView")
                list.Items(1 - listIndex).Checked = False
                If startStation IsNot Nothing Then
                    Jobs.TypeStations(f, listIndex, startStation)
                    rowStart = list.Items(listIndex).SubItems(3).Text
                End If
            End Sub)
        Assert.Equal(startStation, rowStart)
        Return sheet
    End Function

    ''' <summary>
    ''' Curvas Horizontais - Dados through the typed command: one block per entity of the alignment
    ''' (tangent, quarter circle of radius 100 to the right, tangent, spiral-curve-spiral group,
    ''' tangent) with the entity's values: the tangent's length and azimuth, the arc's radius,
    ''' centre and PI, the group's stations and its TS and ST points; a start station typed as the
    ''' list shows it (10+0.000) is taken as it reads.
    ''' </summary>
    <Fact>
    Public Sub BlocksHoldTheValuesOfEachEntity()
        Dim sheet As ISheet = Run(0, "10+0.000")
        Dim scs As AeccAlignmentSCSGroup = New Autodesk.AECC.Interop.UiLand.AeccApplicationClass().ActiveDocument.AlignmentsSiteless.Item(0).Entities.Item(3)

        Assert.Equal({"TANGENTE", "CURVA CIRCULAR", "TANGENTE", "ESPIRAL", "TANGENTE"},
                     {Cell(sheet, 4, 1).StringCellValue, Cell(sheet, 9, 1).StringCellValue, Cell(sheet, 18, 1).StringCellValue, Cell(sheet, 23, 1).StringCellValue, Cell(sheet, 37, 1).StringCellValue})
        AssertRow(sheet, 7, "D:", 100, "Início:", "0+0.000", 5000, 1000)
        AssertRow(sheet, 8, "AZ:", 0, "Fim:", "5+0.000", 5100, 1000)
        ' The arc: PC, centre, PT, then its PI on the VC row.
        AssertRow(sheet, 12, "R:", 100, "SC:", "5+0.000", 5100, 1000)
        AssertRow(sheet, 13, "DC:", 50 * Math.PI, "CC", "", 5100, 1100)
        AssertRow(sheet, 14, "TC:", 100, "CS:", "12+17.080", 5200, 1100)
        AssertRow(sheet, 15, "Azi:", 0, "VC:", "", 5200, 1000)
        Assert.Equal(Math.PI / 2, Cell(sheet, 16, 2).NumericCellValue, 9)
        Assert.Equal(Math.PI / 2, Cell(sheet, 17, 2).NumericCellValue, 9)
        AssertRow(sheet, 22, "AZ:", Math.PI / 2, "Fim:", "15+7.080", 5200, 1150)
        ' The spiral-curve-spiral group: its start (TS) and end (ST) points and stations.
        Assert.Equal({"aeccSpiralCurveSpiralGroup", "TS:", "15+7.080"}, {Cell(sheet, 26, 2).StringCellValue, Cell(sheet, 26, 3).StringCellValue, Cell(sheet, 26, 4).StringCellValue})
        Assert.Equal(scs.StartNorthing, Cell(sheet, 26, 5).NumericCellValue, 6)
        Assert.Equal(scs.StartEasting, Cell(sheet, 26, 6).NumericCellValue, 6)
        AssertRow(sheet, 28, "Lx:", 0, "SC:", "21+7.080", scs.EndNorthing, scs.EndEasting)
    End Sub

    ''' <summary>
    ''' A curve-spiral group keeps its ends in the plain start and end fields: the ESPIRAL block shows
    ''' them on the TS and SC rows, with its SPI, A and the arc's azimuths and delta.
    ''' </summary>
    <Fact>
    Public Sub CurveSpiralGroupBlockShowsItsPoints()
        Dim sheet As ISheet = Run(1)
        Dim cs As AeccAlignmentCSGroup = New Autodesk.AECC.Interop.UiLand.AeccApplicationClass().ActiveDocument.Database.Sites.Item(0).Alignments.Item(0).Entities.Item(1)

        Assert.Equal("ESPIRAL", Cell(sheet, 9, 1).StringCellValue)
        AssertRow(sheet, 13, "Lc:", cs.Length, "SPI:", "", cs.PINorthing, cs.PIEasting)
        AssertRow(sheet, 14, "Lx:", -1000000000, "SC:", "6+10.000", cs.EndNorthing, cs.EndEasting)
        Assert.Equal(cs.SpiralOut.A, Cell(sheet, 17, 2).NumericCellValue, 6)
        Assert.Equal(cs.ArcIn.StartDirection, Cell(sheet, 18, 2).NumericCellValue, 9)
        Assert.Equal(cs.ArcIn.EndDirection, Cell(sheet, 19, 2).NumericCellValue, 9)
        Assert.Equal(cs.ArcIn.Delta, Cell(sheet, 20, 2).NumericCellValue, 9)
        Assert.Equal("3+0.000", Cell(sheet, 12, 4).StringCellValue)
        Assert.Equal(cs.StartNorthing, Cell(sheet, 12, 5).NumericCellValue, 6)
        Assert.Equal(cs.StartEasting, Cell(sheet, 12, 6).NumericCellValue, 6)
    End Sub

End Class

Imports NPOI.SS.UserModel
Imports C3DDLL.C3DDLL
Imports Xunit

Public Class AlinhamentoVerticalTests

    ''' <summary>Ponto, Estaca, Cota and Declividade (%, blank on a curve's PIV) of a table row.</summary>
    Private Shared Sub AssertRow(ByVal sheet As ISheet, ByVal row As Integer, ByVal ponto As String, ByVal estaca As String, ByVal cota As Double, ByVal declividade As Double?)
        Assert.Equal(ponto, Cell(sheet, row, 2).StringCellValue)
        Assert.Equal(estaca, Cell(sheet, row, 3).StringCellValue)
        Assert.Equal(cota, Cell(sheet, row, 4).NumericCellValue, 9)
        If declividade.HasValue Then
            Assert.Equal(declividade.Value, Cell(sheet, row, 5).NumericCellValue, 9)
        Else
            Assert.Equal(CellType.Blank, Cell(sheet, row, 5).CellType)
        End If
    End Sub

    ''' <summary>Curva Nº, L1, L2, Fmáx, K1 and K2 on a curve's first row, each merged over its three rows.</summary>
    Private Shared Sub AssertCurve(ByVal sheet As ISheet, ByVal row As Integer, ByVal ParamArray values() As Double)
        Dim cols() As Integer = {1, 6, 7, 8, 9, 10}
        For i As Integer = 0 To cols.Length - 1
            Assert.Equal(values(i), Cell(sheet, row, cols(i)).NumericCellValue, 9)
            Dim merged As Boolean = False
            For m As Integer = 0 To sheet.NumMergedRegions - 1
                Dim r As NPOI.SS.Util.CellRangeAddress = sheet.GetMergedRegion(m)
                merged = merged OrElse (r.FirstRow = row - 1 AndAlso r.LastRow = row + 1 AndAlso r.FirstColumn = cols(i) - 1 AndAlso r.LastColumn = cols(i) - 1)
            Next
            Assert.True(merged, "column " & cols(i) & " merged over rows " & row & "-" & row + 2)
        Next
    End Sub

    Private Shared Function Run(ByVal drive As Action(Of frmAlinhamentoVertical)) As ISheet
        Return Jobs.Report(Of frmAlinhamentoVertical)("Vertical.xml", "executarAlinhamentoVertical", "RelAlinhamentoVertical.xls", drive)
    End Function

    ''' <summary>
    ''' Alinhamento Vertical: the dialog lists the finished-grade profile only; the table gives each
    ''' PVI, and for each vertical curve its PCV, PIV and PTV with the grades around it, L1 and L2,
    ''' the ordinate at the PIV (L1 L2 A / 2L) and K1, K2 (both L / A on the symmetric curve; L1 L /
    ''' (L2 A) and L2 L / (L1 A) on the asymmetric one). The last PVI, at 40+10.4, is in the range
    ''' the dialog reads back from its text "40+10".
    ''' </summary>
    <Fact>
    Public Sub ReportGivesEachCurveFromThePVIs()
        Dim listed As New List(Of String)
        Dim sheet As ISheet = Run(Sub(f)
                                      For Each item As ListViewItem In Jobs.Find(Of ListView)(f, "ListView").Items
                                          listed.Add(item.SubItems(1).Text)
                                      Next
                                  End Sub)
        Assert.Equal({"Greide"}, listed)

        Assert.Equal("Greide", Cell(sheet, 4, 1).StringCellValue)
        Assert.Equal(" Curva Nº ", Cell(sheet, 6, 1).StringCellValue)
        AssertRow(sheet, 8, "PIV", "0+0.000", 100, 2)
        AssertRow(sheet, 9, "PCV", "7+10.000", 103, 2)
        AssertRow(sheet, 10, "PIV", "10+0.000", 104, Nothing)
        AssertRow(sheet, 11, "PTV", "12+10.000", 103, -2)
        AssertCurve(sheet, 9, 1, 50, 50, 0.5, 25, 25)
        AssertRow(sheet, 12, "PCV", "23+0.000", 98.8, -2)
        AssertRow(sheet, 13, "PIV", "25+0.000", 98, Nothing)
        AssertRow(sheet, 14, "PTV", "29+0.000", 98.8, 1)
        AssertCurve(sheet, 12, 2, 40, 80, 0.4, 20, 80)
        AssertRow(sheet, 15, "PIV", "40+10.400", 101.104, 1)
        Assert.Null(sheet.GetRow(15))
    End Sub

    ''' <summary>
    ''' Estacas typed as 15+0 .. 30+0: only the PVI at 25+0 is in range; its curve keeps its
    ''' number and the grades of the whole profile.
    ''' </summary>
    <Fact>
    Public Sub StationRangeKeepsThePVIsInsideIt()
        Dim sheet As ISheet = Run(Sub(f) Jobs.TypeStations(f, 0, "15+0", "30+0"))
        AssertRow(sheet, 8, "PCV", "23+0.000", 98.8, -2)
        AssertRow(sheet, 9, "PIV", "25+0.000", 98, Nothing)
        AssertRow(sheet, 10, "PTV", "29+0.000", 98.8, 1)
        AssertCurve(sheet, 8, 2, 40, 80, 0.4, 20, 80)
        Assert.Null(sheet.GetRow(10))
    End Sub

End Class

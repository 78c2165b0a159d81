Imports Autodesk.AECC.Interop.Roadway
Imports Microsoft.Office.Interop

Namespace C3DDLL
''' <summary>
''' Nota de Serviço half of the report writer, shared by 002 and 003.
''' </summary>
Partial Module ReportWriter

    ''' <summary>
    ''' One station's table: the points of its g_oSlopeStakeData entry, left side then right side,
    ''' go to the Pto., Dist and Cota rows of matrizNSExcel (code, then offset and elevation with
    ''' the unit suffix "m"); WriteStationTable then sorts, numbers and places them under the
    ''' station's text. matrizNSExcel is emptied first, so no column of an earlier station stays.
    ''' </summary>
    Private Sub AppendSingleTable(ByVal oCorridor As AeccCorridor, ByVal station As Double, ByRef xlWorkSheet As Excel.Worksheet)
        Dim entry As Object = DataExtractorNotaDeServico.g_oSlopeStakeData.Item(station)
        Dim nPontos As Integer = UBound(entry(DataExtractorNotaDeServico.nLeftIndex)) + UBound(entry(DataExtractorNotaDeServico.nRightIndex)) + 2
        ' WriteOneTableRow drops the first and the last slot, so the points sit at 1 to nPontos.
        Dim arrPto(nPontos + 1) As String
        Dim arrDist(nPontos + 1) As String
        Dim arrCota(nPontos + 1) As String
        Dim p As Integer = 1

        For lado As Integer = DataExtractorNotaDeServico.nLeftIndex To DataExtractorNotaDeServico.nRightIndex
            For Each ponto As Object In entry(lado)
                arrPto(p) = ponto(DataExtractorNotaDeServico.nCodeIndex)
                arrDist(p) = Trim(Str(Math.Round(CDbl(ponto(DataExtractorNotaDeServico.nOffsetIndex)), 3))) & "m"
                arrCota(p) = Trim(Str(Math.Round(CDbl(ponto(DataExtractorNotaDeServico.nElevIndex)), 3))) & "m"
                p = p + 1
            Next
        Next

        Array.Clear(DataExtractorNotaDeServico.matrizNSExcel, 0, DataExtractorNotaDeServico.matrizNSExcel.Length)
        WriteOneTableRow(arrPto, 0)
        WriteOneTableRow(arrDist, 1)
        WriteOneTableRow(arrCota, 2)
        WriteStationTable(DataExtractorNotaDeServico.matrizNSExcel, 3, oCorridor.Baselines.Item(0).Alignment.GetStationStringWithEquations(station))
    End Sub

End Module
End Namespace

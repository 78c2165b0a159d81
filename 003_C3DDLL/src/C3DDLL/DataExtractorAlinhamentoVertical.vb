Imports Autodesk.AECC.Interop.Land

Namespace C3DDLL
''' <summary>
''' Builds the Alinhamento Vertical table of a profile in matrizDadosFinais, rows 0 to
''' linhaDadosFinais - 1, columns 0-9: Curva Nº, Ponto, Estaca, Cota, Declividade (%), L1, L2,
''' Fmáx (m), K1, K2. A PVI without a curve gives one PIV row; a PVI with a vertical curve gives
''' the rows PCV, PIV and PTV, with its number, L1, L2, Fmáx, K1 and K2 on the first row and a row
''' span of 3 in matrizDadosFinaisRowSpan so the report merges them down.
''' </summary>
Public Module DataExtractorAlinhamentoVertical

    Public matrizDadosFinais As Object(,)
    Public matrizDadosFinaisRowSpan As Integer(,)
    Public linhaDadosFinais As Integer

    ''' <summary>
    ''' Walks every PVI of the profile, so grades and curve numbers are those of the whole profile,
    ''' and writes the PVIs whose station lies in stationStart..stationEnd. Grades come from the
    ''' neighbouring PVIs: (elevation difference) / (station difference). For a curve with L1 =
    ''' PIV - PCV and L2 = PTV - PIV, A = i2 - i1: Fmáx = L1 L2 |A| / (2 (L1 + L2)), the offset at
    ''' the PIV; K1 = L1 (L1 + L2) / (L2 |A%|) and K2 = L2 (L1 + L2) / (L1 |A%|), the lengths per
    ''' percent of grade change of its two parabolas (both L / |A%| when L1 = L2).
    ''' </summary>
    Public Sub ExtractDataAlinhamentoVertical(ByVal oProfile As AeccProfile, ByVal stationStart As Double, ByVal stationEnd As Double)
        Dim nPVIs As Integer = oProfile.PVIs.Count
        Dim estacas(nPVIs - 1) As Double
        Dim cotas(nPVIs - 1) As Double
        Dim curvas(nPVIs - 1) As AeccProfilePVICurve
        Dim i As Integer = 0

        For Each oPVI As AeccProfilePVI In oProfile.PVIs
            estacas(i) = oPVI.Station
            cotas(i) = oPVI.Elevation
            If TypeOf oPVI Is AeccProfilePVICurve Then
                curvas(i) = oPVI
            End If
            i = i + 1
        Next

        matrizDadosFinais = New Object(nPVIs * 3, 9) {}
        matrizDadosFinaisRowSpan = New Integer(nPVIs * 3, 9) {}
        linhaDadosFinais = 0
        Dim numeroCurva As Integer = 0
        ' The range is read back from station text at the alignment's station precision, so a PVI
        ' is compared at that precision; the profile's own ends stay in the default range.
        Dim nCasas As Integer = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings.Precision.Value

        For i = 0 To nPVIs - 1
            Dim i1 As Double = 0
            Dim i2 As Double = 0
            If i > 0 Then i1 = (cotas(i) - cotas(i - 1)) / (estacas(i) - estacas(i - 1))
            If i < nPVIs - 1 Then i2 = (cotas(i + 1) - cotas(i)) / (estacas(i + 1) - estacas(i))
            If Not curvas(i) Is Nothing Then numeroCurva = numeroCurva + 1

            If Math.Round(estacas(i), nCasas) >= stationStart And Math.Round(estacas(i), nCasas) <= stationEnd Then
                If curvas(i) Is Nothing Then
                    EscreveLinha(oProfile, "PIV", estacas(i), cotas(i), If(i < nPVIs - 1, i2, i1) * 100)
                Else
                    Dim L1 As Double = estacas(i) - curvas(i).BeginStation
                    Dim L2 As Double = curvas(i).EndStation - estacas(i)
                    Dim A As Double = Math.Abs(i2 - i1)
                    Dim col As Integer

                    matrizDadosFinais(linhaDadosFinais, 0) = numeroCurva
                    matrizDadosFinais(linhaDadosFinais, 5) = L1
                    matrizDadosFinais(linhaDadosFinais, 6) = L2
                    matrizDadosFinais(linhaDadosFinais, 7) = L1 * L2 * A / (2 * (L1 + L2))
                    If A <> 0 Then
                        matrizDadosFinais(linhaDadosFinais, 8) = L1 * (L1 + L2) / (L2 * A * 100)
                        matrizDadosFinais(linhaDadosFinais, 9) = L2 * (L1 + L2) / (L1 * A * 100)
                    End If
                    For Each col In New Integer() {0, 5, 6, 7, 8, 9}
                        matrizDadosFinaisRowSpan(linhaDadosFinais, col) = 3
                    Next

                    EscreveLinha(oProfile, "PCV", curvas(i).BeginStation, cotas(i) - i1 * L1, i1 * 100)
                    EscreveLinha(oProfile, "PIV", estacas(i), cotas(i), "")
                    EscreveLinha(oProfile, "PTV", curvas(i).EndStation, cotas(i) + i2 * L2, i2 * 100)
                End If
            End If
        Next
    End Sub

    Private Sub EscreveLinha(ByVal oProfile As AeccProfile, ByVal ponto As String, ByVal estaca As Double, ByVal cota As Double, ByVal declividade As Object)
        matrizDadosFinais(linhaDadosFinais, 1) = ponto
        matrizDadosFinais(linhaDadosFinais, 2) = Util.formataEstacaExibeAlinhVertical(oProfile, estaca).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
        matrizDadosFinais(linhaDadosFinais, 3) = cota
        matrizDadosFinais(linhaDadosFinais, 4) = declividade
        linhaDadosFinais = linhaDadosFinais + 1
    End Sub

End Module
End Namespace

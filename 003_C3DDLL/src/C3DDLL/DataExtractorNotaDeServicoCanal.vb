Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway

Namespace C3DDLL
''' <summary>
''' Extraction half of the Nota de Serviço module, shared by 002 and 003: the station entries of
''' g_oSlopeStakeData for the Excel table and the matrizPontoCota rows for the drawing sheets.
''' </summary>
Partial Module DataExtractorNotaDeServico

    ''' <summary>
    ''' One station's entry, indexed by nLeftIndex to nRightEndIndex: the left and right points,
    ''' each side ordered from the axis outward, and GetEndColumInfo of each side's last segment. A
    ''' point is (code, offset, elevation, slope) at nCodeIndex to nSlopeIndex; its slope is taken
    ''' from the point before it on its side, the first one from the axis at the profile elevation.
    ''' Points come from the links of the assembly applied at the station that carry sCodeName;
    ''' offset 0 goes to the right side, and a point shared by two links is kept once.
    ''' </summary>
    Private Function GetSlopeStakeEntry(ByVal oBaseline As AeccBaseline, ByVal station As Double, ByVal sCodeName As String) As Object
        Dim profElev As Double = oBaseline.Profile.ElevationAt(station)
        Dim oLinks As AeccCalculatedLinks = oBaseline.AppliedAssembly(station).GetLinksByCode(sCodeName)
        Dim oLado(1) As SortedList(Of Double, Object)
        oLado(nLeftIndex) = New SortedList(Of Double, Object)
        oLado(nRightIndex) = New SortedList(Of Double, Object)

        For Each oLink As AeccCalculatedLink In oLinks
            For Each oCalcPoint As AeccCalculatedPoint In oLink.CalculatedPoints
                Dim sPoint As Object = oCalcPoint.GetStationOffsetElevationToBaseline()
                Dim code As String = ""
                If oCalcPoint.CorridorCodes.Count > 0 Then code = oCalcPoint.CorridorCodes.Item(0)
                Dim lado As Integer = nRightIndex
                If sPoint(1) < 0 Then lado = nLeftIndex
                Dim chave As Double = Math.Round(Math.Abs(CDbl(sPoint(1))), 3)
                If Not oLado(lado).ContainsKey(chave) Then
                    oLado(lado).Add(chave, New Object() {code, sPoint(1), sPoint(2) + profElev, ""})
                ElseIf oLado(lado)(chave)(nCodeIndex) = "" Then
                    oLado(lado)(chave)(nCodeIndex) = code
                End If
            Next
        Next

        Dim entry(nRightEndIndex) As Object
        For lado As Integer = nLeftIndex To nRightIndex
            Dim pontos(oLado(lado).Count - 1) As Object
            Dim lastOff As Double = 0, lastElev As Double = profElev
            Dim last2Off As Double = 0, last2Elev As Double = profElev
            For i As Integer = 0 To oLado(lado).Count - 1
                pontos(i) = oLado(lado).Values(i)
                pontos(i)(nSlopeIndex) = GetSlopeData(pontos(i)(nOffsetIndex), lastOff, pontos(i)(nElevIndex), lastElev)
                last2Off = lastOff : last2Elev = lastElev
                lastOff = pontos(i)(nOffsetIndex) : lastElev = pontos(i)(nElevIndex)
            Next
            entry(lado) = pontos
            entry(lado + nLeftEndIndex) = GetEndColumInfo(last2Off, last2Elev, lastOff, lastElev)
        Next
        GetSlopeStakeEntry = entry
    End Function

    ''' <summary>
    ''' Fills g_oSlopeStakeData with one entry per sample-line station between stationStart and
    ''' stationEnd, keyed by the station, in station order.
    ''' </summary>
    Public Sub ExtractDataNSCanal(ByVal oCorridor As AeccCorridor, ByVal oBaseline As AeccBaseline, ByVal oSampleLineGroup As AeccSampleLineGroup, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal sCodeName As String)
        g_oSlopeStakeData.RemoveAll()

        Dim estacas As New List(Of Double)
        For Each oSampleLine As AeccSampleLine In oSampleLineGroup.SampleLines
            If oSampleLine.Station >= stationStart And oSampleLine.Station <= stationEnd And Not estacas.Contains(oSampleLine.Station) Then
                estacas.Add(oSampleLine.Station)
            End If
        Next
        estacas.Sort()

        For Each station As Double In estacas
            g_oSlopeStakeData.Add(station, GetSlopeStakeEntry(oBaseline, station, sCodeName))
        Next
    End Sub

    ''' <summary>
    ''' Fills matrizPontoCota with one row per sample line of the group, in group order, for
    ''' montaLayout: the (offset, elevation) pairs of the points left of the axis from column 0, of
    ''' those right of it two columns after them, each side from the axis outward (the axis point's
    ''' elevation is column 200); 198 and 199 count the left and right pairs. 190 to 193 are the corners of the sample line's section view, 194 and 195
    ''' the largest and smallest point offsets, 196 and 197 the lowest and highest point
    ''' elevations, 201 and 202 the view's top and bottom elevations, 203 and 204 its right and left
    ''' offsets, 200 the profile elevation at the station and 205 the ground elevation at the axis.
    ''' Also sets the side sizes: the row counts, the widest side in columns and, in controlaSecao,
    ''' how many sample lines have a section view.
    ''' </summary>
    Public Sub ExtractDataNS(ByVal oCorridor As AeccCorridor, ByVal oBaseline As AeccBaseline, ByVal oSampleLineGroup As AeccSampleLineGroup, ByVal sCodeName As String)
        Dim oSampleLine As AeccSampleLine
        Dim idx As Integer = 0

        ReDim matrizPontoCota(oSampleLineGroup.SampleLines.Count - 1, 205)
        colunaMatrizEsquerda = 0
        colunaMatrizDireita = 0
        controlaSecao = 0

        For Each oSampleLine In oSampleLineGroup.SampleLines
            Dim entry As Object = GetSlopeStakeEntry(oBaseline, oSampleLine.Station, sCodeName)
            Dim coluna As Integer = 0
            Dim offMin As Double = 0, offMax As Double = 0
            Dim elevMin As Double = oBaseline.Profile.ElevationAt(oSampleLine.Station)
            Dim elevMax As Double = elevMin

            Dim pares(nRightIndex) As Integer
            For lado As Integer = nLeftIndex To nRightIndex
                For Each ponto As Object In entry(lado)
                    If ponto(nOffsetIndex) = 0 Then Continue For
                    pares(lado) = pares(lado) + 1
                    matrizPontoCota(idx, coluna) = ponto(nOffsetIndex)
                    matrizPontoCota(idx, coluna + 1) = ponto(nElevIndex)
                    coluna = coluna + 2
                    offMin = Math.Min(offMin, CDbl(ponto(nOffsetIndex)))
                    offMax = Math.Max(offMax, CDbl(ponto(nOffsetIndex)))
                    elevMin = Math.Min(elevMin, CDbl(ponto(nElevIndex)))
                    elevMax = Math.Max(elevMax, CDbl(ponto(nElevIndex)))
                Next
                If lado = nLeftIndex Then coluna = coluna + 2
            Next
            matrizPontoCota(idx, 198) = pares(nLeftIndex)
            matrizPontoCota(idx, 199) = pares(nRightIndex)
            colunaMatrizEsquerda = Math.Max(colunaMatrizEsquerda, CInt(matrizPontoCota(idx, 198)) * 2)
            colunaMatrizDireita = Math.Max(colunaMatrizDireita, CInt(matrizPontoCota(idx, 199)) * 2)

            matrizPontoCota(idx, 194) = offMax
            matrizPontoCota(idx, 195) = offMin
            matrizPontoCota(idx, 196) = elevMin
            matrizPontoCota(idx, 197) = elevMax
            matrizPontoCota(idx, 200) = oBaseline.Profile.ElevationAt(oSampleLine.Station)
            matrizPontoCota(idx, 205) = oSampleLine.Sections.Item(0).ElevationAt(0)

            If oSampleLine.SectionViews.Count > 0 Then
                Dim oSectionView As AeccSectionView = oSampleLine.SectionViews.Item(0)
                Dim ptMin As Object = Nothing, ptMax As Object = Nothing
                oSectionView.GetBoundingBox(ptMin, ptMax)
                matrizPontoCota(idx, 190) = ptMin(0)
                matrizPontoCota(idx, 191) = ptMin(1)
                matrizPontoCota(idx, 192) = ptMax(0)
                matrizPontoCota(idx, 193) = ptMax(1)
                matrizPontoCota(idx, 201) = oSectionView.ElevationMax
                matrizPontoCota(idx, 202) = oSectionView.ElevationMin
                matrizPontoCota(idx, 203) = oSectionView.OffsetRight
                matrizPontoCota(idx, 204) = oSectionView.OffsetLeft
                controlaSecao = controlaSecao + 1
            End If
            idx = idx + 1
        Next
        linhaMatrizEsquerda = idx
        linhaMatrizDireita = idx
    End Sub

End Module
End Namespace

' Extracts slope-stake section data from a Civil 3D corridor baseline for the sample lines that
' fall between two stations, and prepares the values a section table needs. ExtractData is the
' entry point. It first calls pontosNotaveis to build tables of horizontal and vertical geometry
' points, labelled with the drawing abbreviations that listarAbreviacoes reads. It then walks each
' sample line and gathers into one Slope_SectionData per station: corridor points split into left
' and right sides, ground section polylines, and geometry point labels. formatPointDatasT adds
' segment slopes and end-of-section summaries, and ordenaArrays sorts the per-code maximum
' offsets. All results live in Shared fields, so each ExtractData call clears and refills them,
' and callers read SlopeStakeData and the corridor lists afterwards.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Colors

Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Settings


Class NSTabela_ExtractData

#Region "Propriedades"
    ''' <summary>
    ''' Parallel lists: entry i of leftCorridorLinks is a corridor code seen on the left side, and
    ''' entry i of leftCorridorData is the largest mOffsetValue recorded for that code across all
    ''' extracted stations.
    ''' </summary>
    Public Shared leftCorridorLinks As ArrayList = New ArrayList
    Public Shared leftCorridorData As ArrayList = New ArrayList
    ''' <summary>
    ''' Same pairing as the left lists, filled from points with zero or positive offset.
    ''' </summary>
    Public Shared rightCorridorLinks As ArrayList = New ArrayList
    Public Shared rightCorridorData As ArrayList = New ArrayList
    Public Shared corridorLinks As ArrayList = New ArrayList
    ''' <summary>
    ''' Keyed by the raw station parsed from the station label. Only ExtractData fills it, and it
    ''' clears the dictionary at the start of each run.
    ''' </summary>
    Private Shared m_oSlopeStakeData As New Dictionary(Of Double, Slope_SectionData)
    Public Shared ReadOnly Property SlopeStakeData() As Dictionary(Of Double, Slope_SectionData)
        Get
            Return m_oSlopeStakeData
        End Get
    End Property
#End Region

#Region "Formatar Dados de Entrada"

    ''' <summary>
    ''' Formats a coordinate with every option taken from the ambient coordinate settings of the
    ''' roadway database's section settings.
    ''' </summary>
    Private Shared Function FormatCoordSettings(ByVal dDis As Double) As String
        Dim oDistSettings As Autodesk.AECC.Interop.Land.AeccSettingsCoordinate
        oDistSettings = ReportApplication.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings.CoordinateSettings
        Return ReportFormat.FormatDistance(dDis, oDistSettings.Unit.Value, oDistSettings.Precision.Value, oDistSettings.Rounding.Value, oDistSettings.Sign.Value, True)
    End Function

    ''' <summary>
    ''' dDisRounded receives the value rounded with the ambient distance rounding mode. The returned
    ''' string is formatted from the unrounded dDis, using the caller's precisao in place of the
    ''' ambient precision.
    ''' </summary>
    Public Shared Function FormatDistSettings(ByVal dDis As Double, ByRef dDisRounded As Double, ByVal precisao As Integer) As String
        Dim oDistSettings As Autodesk.AECC.Interop.Land.IAeccSettingsDistance
        oDistSettings = ReportApplication.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings.DistanceSettings

        ' Retorna distancia já arredondada
        dDisRounded = ReportFormat.RoundDouble(dDis, 2, oDistSettings.Rounding.Value)

        ' Formata a distancia arredondada
        Return ReportFormat.FormatDistance(dDis, oDistSettings.Unit.Value, precisao, oDistSettings.Rounding.Value, oDistSettings.Sign.Value, True)
    End Function

    ''' <summary>
    ''' Formats a direction using all options of the ambient direction settings, including format,
    ''' capitalization, measurement type and bearing quadrant.
    ''' </summary>
    Private Shared Function FormatDirSettings(ByVal dDirection As Double) As String
        Dim oDirSettings As Autodesk.AECC.Interop.Land.AeccSettingsDirection

        oDirSettings = ReportApplication.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings.DirectionSettings
        Return ReportFormat.FormatDirection(dDirection, oDirSettings.Unit.Value, oDirSettings.Precision.Value, oDirSettings.Rounding.Value, oDirSettings.Format.Value, oDirSettings.Direction.Value, oDirSettings.Capitalization.Value, oDirSettings.Sign.Value, oDirSettings.MeasurementType.Value, oDirSettings.BearingQuadrant.Value)
    End Function

    ''' <summary>
    ''' Rounds and formats with the same caller-supplied precision. dElevRounded returns the rounded
    ''' number, and the string carries the ambient unit and sign options.
    ''' </summary>
    Public Shared Function FormatElevSettings(dElev As Double, ByRef dElevRounded As Double, ByRef precisao As Integer) As String
        Dim oElevSettings As Autodesk.AECC.Interop.Land.AeccSettingsElevation
        oElevSettings = ReportApplication.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings.ElevationSettings

        dElevRounded = ReportFormat.RoundDouble(dElev, precisao, oElevSettings.Rounding.Value)

        Return ReportFormat.FormatDistance(dElev, oElevSettings.Unit.Value, precisao, oElevSettings.Rounding.Value, oElevSettings.Sign.Value, True)
    End Function
#End Region

#Region "Funções Inferiores"

    ''' <summary>
    ''' Shared holder for geometry point abbreviations. listarAbreviacoes fills it, and
    ''' pontosNotaveis calls listarAbreviacoes before writing these labels into the point tables.
    ''' </summary>
    Public Class Abrvs
        Public Shared pcc As String
        Public Shared pcr As String
        Public Shared pt As String
        Public Shared pc As String

        Public Shared te As String
        Public Shared et As String
        Public Shared ce As String
        Public Shared ec As String

        Public Shared pcv As String
        Public Shared ptv As String

    End Class

    ''' <summary>
    ''' Number of rows of matrizPNH filled by the latest pontosNotaveis call. Rows beyond it are
    ''' left over from the ReDim and are not read by the matching loops.
    ''' </summary>
    Private Shared linhaPNH As Integer
    Private Shared linhaPNV As Integer = 0
    ''' <summary>
    ''' In both tables, column 0 holds a station and column 1 its abbreviation label.
    ''' </summary>
    Private Shared matrizPNH(,) As Object
    Private Shared matrizPNV(,) As Object

    ''' <summary>
    ''' Estimates progress work as two units per link with the given code, summed over the distinct
    ''' in-range sample lines. Example: sample lines at 0, 20, 20 and 40 with three links each give
    ''' 3 stations × 3 links × 2 = 18, because the repeated 20 is skipped.
    ''' </summary>
    Private Shared Function calcStepsNeeded(oBaseline As Autodesk.AECC.Interop.Roadway.IAeccBaseline, oSampleLineGroups As Autodesk.AECC.Interop.Land.IAeccSampleLineGroup, stationStart As Double, stationEnd As Double, sCodeName As String) As Integer

        Dim oSampleLine As Autodesk.AECC.Interop.Land.AeccSampleLine
        Dim stationSl As Double
        Dim sSection As Autodesk.AECC.Interop.Land.AeccSection
        Dim oLinksSlp As Autodesk.AECC.Interop.Roadway.AeccCalculatedLinks
        Dim stationTempIS As Double

        Dim numSteps As Integer

        ' Starting 100 below stationStart lets the first in-range sample line pass the increase
        ' test. A later line is counted only if its station is at least 0.0001 above the last
        ' counted one.
        stationTempIS = stationStart - 100.0

        For Each oSampleLine In oSampleLineGroups.SampleLines

            stationSl = oSampleLine.Station

            If stationSl >= stationStart And stationSl <= stationEnd Then

                If stationSl - stationTempIS < 0.0001 Then Continue For
                stationTempIS = stationSl

                Try
                    ' A station whose assembly or code query throws adds nothing to the count.
                    oLinksSlp = oBaseline.AppliedAssembly(oSampleLine.Station).GetLinksByCode(sCodeName)
                Catch ex As System.Exception
                    Continue For
                End Try

                For Each oLink As Autodesk.AECC.Interop.Roadway.AeccCalculatedLink In oLinksSlp
                    numSteps += 2
                Next
            End If
        Next
        calcStepsNeeded = numSteps

    End Function

    Public Shared Function ExtractData(oBaseline As Autodesk.AECC.Interop.Roadway.IAeccBaseline,
                                            oSampleLineGroups As Autodesk.AECC.Interop.Land.IAeccSampleLineGroup,
                                            stationStart As Double,
                                            stationEnd As Double,
                                            sCodeName As String,
                                            ctlProgress As System.Windows.Forms.ProgressBar,
                                            steps As Integer) As Boolean

        Dim iPerformStep, k As Integer
        ' k is the number of calculated points skipped between progress steps. Example: numSteps
        ' 40 and steps 10 give k = 4, so PerformStep fires on every fifth point. With steps = 0, k
        ' = -1 is never reached by the counter, which starts at 0 and only grows, so the bar is
        ' not advanced.
        Dim numSteps As Integer = calcStepsNeeded(oBaseline, oSampleLineGroups, stationStart, stationEnd, sCodeName)
        If steps = 0 Then
            k = -1
        Else
            k = CInt(Math.Ceiling(numSteps / steps))
        End If

        Dim oDistSettings As Autodesk.AECC.Interop.Land.IAeccSettingsDistance

        oDistSettings = ReportApplication.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings.DistanceSettings

        ' Results are held in Shared state, so earlier results are dropped here before the point
        ' tables are rebuilt.
        m_oSlopeStakeData.Clear()
        ' Sentinel below the range so that the first in-range sample line is never taken as a
        ' repeat.
        Dim lastStation As Double = stationStart - 100.0

        ' Limpa valores das variáveis
        leftCorridorData.Clear()
        leftCorridorLinks.Clear()
        rightCorridorData.Clear()
        rightCorridorLinks.Clear()

        ' Chama função para extrair as Curvas e Greides
        pontosNotaveis(oBaseline, stationStart, stationEnd)

        Dim iSampleLine As Integer = 0

        ' Loop para cada estaca
        For Each oSampleLine As Autodesk.AECC.Interop.Land.AeccSampleLine In oSampleLineGroups.SampleLines
            Dim dSampleSta As Double = oSampleLine.Station

            Dim stationSample As Double
            Dim stationLabel As String

            ' The range and repeat checks use the raw station parsed from the equation-aware
            ' label. Profile, assembly and point queries keep using the sample line's own station
            ' dSampleSta.
            stationLabel = oSampleLineGroups.Parent.GetStationStringWithEquations(dSampleSta)
            stationSample = ReportUtilities.GetRawStation(stationLabel, oSampleLineGroups.Parent.StationIndexIncrement, Nothing)

            If stationSample < stationStart Or stationSample > stationEnd Then Continue For
            ' Only a station equal to the one just processed is skipped. An equal station
            ' appearing later is caught by the ContainsKey test before storing.
            If stationSample = lastStation Then Continue For

            lastStation = stationSample

            Dim sectionElev As Double
            Dim oLinks As Autodesk.AECC.Interop.Roadway.AeccCalculatedLinks

            Dim sld As New Slope_SectionData
            ' On Error Resume Next stays active for the rest of ExtractData. A station whose profile
            ' or assembly query fails is left out, and every later error in the loop is skipped
            ' instead of thrown.
            On Error Resume Next
            sectionElev = oBaseline.Profile.ElevationAt(dSampleSta)
            oLinks = oBaseline.AppliedAssembly(dSampleSta).GetLinksByCode(sCodeName)
            If Err.Number <> 0 Then Continue For
            oBaseline.AppliedAssembly(dSampleSta).GetLinks()

            ' Centreline and pavement reference entries both sit at offset 0 with the design
            ' profile elevation at this station.
            sld.CenterLineInfo.Fill("CL", 0, sectionElev, "")
            sld.CotaPavimento.Fill("CPav", 0, sectionElev, "")
            sld.Estaca = dSampleSta

            ' Verifica se estaca é Ponto Notável
            For lin As Integer = 0 To linhaPNH - 1
                ' Stations are compared as text rounded to three decimals, so 120.0004 matches
                ' 120.000. Setting lin to linhaPNH makes Next end the loop, so the first matching
                ' row wins.
                If Format(matrizPNH(lin, 0), "0.000") = Format(sld.Estaca, "0.000") Then
                    sld.PNHorizontal = matrizPNH(lin, 1)
                    lin = linhaPNH
                End If
            Next

            Dim temEstacaPV As Boolean = False

            ' Verifica se estaca é Ponto Notável Vertical
            For lin As Integer = 0 To linhaPNV - 1
                If Format(matrizPNV(lin, 0), "0.000") = Format(sld.Estaca, "0.000") Then
                    sld.PNVertical = matrizPNV(lin, 1)
                    lin = linhaPNV
                    temEstacaPV = True
                End If
            Next

            ' Dado o ERMA verifica a estaca
            If temEstacaPV = False Then
                For lin As Integer = 0 To linhaPNV - 1
                    If Format(matrizPNV(lin, 0), "0.000") = Format(sld.Estaca, "0.000") Then
                        sld.PNVertical = matrizPNV(lin, 1)
                        lin = linhaPNV
                        temEstacaPV = True
                    End If
                Next
            End If

            ' Counts only linear and level sections, so EGDatas keys run 0, 1, 2… over those
            ' sections in the order the sample line returns them.
            Dim sectionNumber As Integer = -1
            For Each sSection As Autodesk.AECC.Interop.Land.AeccSection In oSampleLine.Sections
                If sSection.DataType = Autodesk.AECC.Interop.Land.AeccSectionDataType.aeccSectionDataLinear Or sSection.DataType = Autodesk.AECC.Interop.Land.AeccSectionDataType.aeccSectionDataLevel Then
                    Dim sectionElevation As Double = sSection.ElevationMin

                    sectionNumber = sectionNumber + 1
                    sld.EGDatas.Add(sectionNumber, New List(Of Slope_PointData))
                    Dim pdlist As List(Of Slope_PointData) = sld.EGDatas(sectionNumber)
                    Dim aeccSectionLinks As Autodesk.AECC.Interop.Land.AeccSectionLinks = sSection.Links
                    Dim totalSectionLinks As Object = aeccSectionLinks.Count

                    ' Builds each section as a polyline: the start point of every link plus the
                    ' end point of the last one. Example: three links give four points. A section
                    ' with no links gives an empty list.
                    For index As Integer = 0 To totalSectionLinks - 1
                        Dim sectionLink As Autodesk.AECC.Interop.Land.AeccSectionLink = aeccSectionLinks.Item(index)
                        Dim pd As New Slope_PointData()
                        pd.Fill("", sectionLink.StartPointX, sectionLink.StartPointY, "")
                        pdlist.Add(pd)
                        If index = totalSectionLinks - 1 Then
                            Dim pdlast As New Slope_PointData()
                            pdlast.Fill("", sectionLink.EndPointX, sectionLink.EndPointY, "")
                            pdlist.Add(pdlast)
                        End If
                    Next
                End If
            Next
            Dim oLink As Autodesk.AECC.Interop.Roadway.AeccCalculatedLink
            ' Each calculated point of each link with the requested code becomes one
            ' Slope_PointData on the left or right side.
            For Each oLink In oLinks
                ' For each calculated point
                Dim oCalcPoint As Autodesk.AECC.Interop.Roadway.AeccCalculatedPoint

                Dim sPoint(2) As Double
                For Each oCalcPoint In oLink.CalculatedPoints
                    ' The returned array is station, offset and elevation relative to the
                    ' baseline. The elevation is shifted by the profile elevation at the sample
                    ' station to give an absolute value.
                    sPoint = oCalcPoint.GetStationOffsetElevationToBaseline()
                    Dim dOffset As Double = sPoint(1)
                    Dim profElev As Double = sPoint(2) + sectionElev
                    Dim link As String

                    ' Only the first corridor code of a point is kept. A point with no codes gets
                    ' "".
                    If oCalcPoint.CorridorCodes.Count = 0 Then
                        link = ""
                    Else
                        link = oCalcPoint.CorridorCodes.Item(0)
                    End If

                    Dim pd As New Slope_PointData
                    pd.Fill(link, dOffset, profElev, "")

                    ' Negative offsets go to the left, keyed by absolute rounded offset. Zero and
                    ' positive offsets go to the right, so centre points at offset 0 land in
                    ' RightDatas.
                    If dOffset < 0.0 Then
                        ' The first point seen at a given rounded offset is kept. A later point at
                        ' the same offset only supplies its code when the kept point has none.
                        If Not sld.LeftDatas.ContainsKey(Math.Abs(pd.mOffsetRounded)) Then
                            sld.LeftDatas.Add(Math.Abs(pd.mOffsetRounded), pd)
                            ' Gets max data for each link in the left corridor
                            If Not leftCorridorLinks.Contains(pd.mCodes) Then
                                ' A code seen for the first time on this side starts a new pair.
                                ' Otherwise its stored value is raised if this point's
                                ' mOffsetValue is larger.
                                leftCorridorLinks.Add(pd.mCodes)
                                leftCorridorData.Add(pd.mOffsetValue)
                            Else
                                Dim index As Integer = leftCorridorLinks.LastIndexOf(pd.mCodes)
                                If pd.mOffsetValue > leftCorridorData.Item(index) Then
                                    leftCorridorData.Item(index) = pd.mOffsetValue
                                End If
                            End If
                        Else
                            If pd.mCodes <> "" Then
                                Dim lpd As Slope_PointData
                                lpd = sld.LeftDatas.Item(Math.Abs(pd.mOffsetRounded))
                                If lpd.mCodes = "" Then
                                    lpd.mCodes = pd.mCodes
                                End If
                            End If
                        End If
                    Else
                        ' Mirrors the left-side handling, keyed by the signed rounded offset.
                        If Not sld.RightDatas.ContainsKey(pd.mOffsetRounded) Then
                            sld.RightDatas.Add(pd.mOffsetRounded, pd)
                            ' Gets max data for each link in the right corridor
                            If Not rightCorridorLinks.Contains(pd.mCodes) Then
                                rightCorridorLinks.Add(pd.mCodes)
                                rightCorridorData.Add(pd.mOffsetValue)
                            Else
                                Dim index As Integer = rightCorridorLinks.LastIndexOf(pd.mCodes)
                                If pd.mOffsetValue > rightCorridorData.Item(index) Then
                                    rightCorridorData.Item(index) = pd.mOffsetValue
                                End If
                            End If
                        Else
                            If pd.mCodes <> "" Then
                                Dim lpd As Slope_PointData
                                lpd = sld.RightDatas.Item(pd.mOffsetRounded)
                                If lpd.mCodes = "" Then
                                    lpd.mCodes = pd.mCodes
                                End If
                            End If
                        End If
                    End If

                    ' The counter counts calculated points, and the bar advances once every k + 1
                    ' points.
                    If iPerformStep = k Then
                        ctlProgress.PerformStep()
                        iPerformStep = 0
                    Else
                        iPerformStep = iPerformStep + 1
                    End If

                Next
                ' Ground elevation at offset 0 of the first section. It is rewritten on every link
                ' pass, and the last pass leaves the final value.
                sld.CotaTerreno.Fill("CT", 0, oSampleLine.Sections.Item(0).ElevationAt(0), "")
            Next

            Dim lastPointData As Slope_PointData = Nothing
            ' The point at rounded offset 0 seeds the slope chain. If RightDatas has no such key,
            ' the lookup fails, On Error Resume Next skips it and lastPointData stays Nothing, so
            ' the first left point gets no slope.
            lastPointData = sld.RightDatas.Item(0.0)
            ' lastPointData is passed ByRef. After the left pass it holds the last left point
            ' visited, and the right pass starts its slope chain from that point.
            formatPointDatasT(sld.LeftDatas, sld.LeftEndInfo, lastPointData)
            formatPointDatasT(sld.RightDatas, sld.RightEndInfo, lastPointData)

            ' A station is stored only once, and only when at least one side has corridor points.
            If Not m_oSlopeStakeData.ContainsKey(stationSample) Then

                If sld.LeftDatas.Count > 0 Or sld.RightDatas.Count > 0 Then
                    m_oSlopeStakeData.Add(stationSample, sld)
                End If
            End If
            iSampleLine = iSampleLine + 1
        Next

        ' Procura em matriz de PNV e encontra intervalos em PNH.
        For linhaV As Integer = 0 To linhaPNV - 1
            ' Assigns each vertical geometry label to the stored station that begins the interval
            ' containing it. Example: a label at 105.3 with consecutive stored stations 100 and
            ' 120 is written onto station 100. This overwrites any label set by the exact-match
            ' loops above.
            For linhaH As Integer = 0 To m_oSlopeStakeData.Count - 2
                Dim resultH1 As Double = m_oSlopeStakeData.ElementAt(linhaH).Value.Estaca
                Dim resultH2 As Double = m_oSlopeStakeData.ElementAt(linhaH + 1).Value.Estaca

                If (matrizPNV(linhaV, 0) >= resultH1 And matrizPNV(linhaV, 0) < resultH2) Then
                    m_oSlopeStakeData.ElementAt(linhaH).Value.PNVertical = matrizPNV(linhaV, 1).ToString
                End If
            Next
        Next

        ' Must run after all stations are processed, because the maxima are final only then.
        ordenaArrays()

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds both point tables from the baseline's alignment geometry points and the profile's
    ''' vertical curves, keeping points within the baseline alignment's start and end stations.
    ''' </summary>
    Private Shared Sub pontosNotaveis(oBaseline As Autodesk.AECC.Interop.Roadway.IAeccBaseline, stationStart As Double, stationEnd As Double)
        Dim alignment As Autodesk.AECC.Interop.Land.AeccAlignment
        ' The station list is used both to size the tables and as the source of horizontal
        ' geometry points.
        Dim alignmentData As Autodesk.AECC.Interop.Land.AeccAlignmentStations = oBaseline.Profile.Alignment.GetStations(Autodesk.AECC.Interop.Land.AeccStationType.aeccStationCurrent, 0.0, 0.0)
        Dim oStationSettings As Autodesk.AECC.Interop.Land.AeccSettingsStation

        oStationSettings = ReportApplication.AeccXDatabase.Settings.AlignmentSettings.AmbientSettings.StationSettings

        linhaPNH = 0
        ' Sized from the alignment station count with spare rows: at most one horizontal row per
        ' station, and two vertical rows per curve.
        ReDim matrizPNH(alignmentData.Count * 2, 2)
        ReDim matrizPNV(alignmentData.Count * 4, 3)

        linhaPNV = 0

        Call listarAbreviacoes()
        ' Each station has one GeometryPointType, so at most one of the following blocks adds a
        ' row for it. Other point types add nothing.
        For Each alignmentStation As Autodesk.AECC.Interop.Land.AeccAlignmentStation In alignmentData
            With alignmentStation
                If .Station >= oBaseline.Alignment.StartingStation And .Station <= oBaseline.Alignment.EndingStation Then
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccPntType.aeccPntTypePCC Then
                        matrizPNH(linhaPNH, 0) = .Station
                        matrizPNH(linhaPNH, 1) = Abrvs.pcc
                        linhaPNH = linhaPNH + 1
                    End If
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccPntType.aeccPntTypePCR Then
                        matrizPNH(linhaPNH, 0) = .Station
                        matrizPNH(linhaPNH, 1) = Abrvs.pcr
                        linhaPNH = linhaPNH + 1
                    End If
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccPntType.aeccPntTypePT Then
                        matrizPNH(linhaPNH, 0) = .Station
                        matrizPNH(linhaPNH, 1) = Abrvs.pt
                        linhaPNH = linhaPNH + 1
                    End If
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccPntType.aeccPntTypePC Then
                        matrizPNH(linhaPNH, 0) = .Station
                        matrizPNH(linhaPNH, 1) = Abrvs.pc
                        linhaPNH = linhaPNH + 1
                    End If

                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccPntType.aeccPntTypeTE Then
                        matrizPNH(linhaPNH, 0) = .Station
                        matrizPNH(linhaPNH, 1) = Abrvs.te
                        linhaPNH = linhaPNH + 1
                    End If
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccPntType.aeccPntTypeET Then
                        matrizPNH(linhaPNH, 0) = .Station
                        matrizPNH(linhaPNH, 1) = Abrvs.et
                        linhaPNH = linhaPNH + 1
                    End If

                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccPntType.aeccPntTypeCE Then
                        matrizPNH(linhaPNH, 0) = .Station
                        matrizPNH(linhaPNH, 1) = Abrvs.ce
                        linhaPNH = linhaPNH + 1
                    End If
                    If .GeometryPointType = Autodesk.AECC.Interop.Land.AeccPntType.aeccPntTypeEC Then
                        matrizPNH(linhaPNH, 0) = .Station
                        matrizPNH(linhaPNH, 1) = Abrvs.ec
                        linhaPNH = linhaPNH + 1
                    End If
                End If
            End With
        Next

        Dim indexlinhaPNV As Integer = 0

        ' On Error Resume Next keeps a failing PVI from stopping the loop, and it stays active for
        ' the rest of the Sub.
        For Each profilePVI As Autodesk.AECC.Interop.Land.AeccProfilePVI In oBaseline.Profile.PVIs
            On Error Resume Next
            ' Only PVIs that are vertical curves produce rows: a begin row labelled pcv and an end
            ' row labelled ptv. The begin station decides whether the curve is in range.
            If TypeOf profilePVI Is Autodesk.AECC.Interop.Land.AeccProfilePVICurve Then
                Dim curve As Autodesk.AECC.Interop.Land.AeccProfilePVICurve = profilePVI
                ' Para cada vertice do perfil
                If curve.BeginStation >= oBaseline.Alignment.StartingStation And curve.BeginStation <= oBaseline.Alignment.EndingStation Then
                    matrizPNV(indexlinhaPNV, 0) = curve.BeginStation
                    matrizPNV(indexlinhaPNV, 1) = Abrvs.pcv

                    'obter dados da pcv
                    ' Determinar final da curva = BVC, EVC
                    indexlinhaPNV = indexlinhaPNV + 1

                    matrizPNV(indexlinhaPNV, 0) = curve.EndStation
                    matrizPNV(indexlinhaPNV, 1) = Abrvs.ptv
                    indexlinhaPNV = indexlinhaPNV + 1
                End If
            End If
        Next

        ' Publishes the number of filled vertical rows for the matching loops in ExtractData.
        linhaPNV = indexlinhaPNV

    End Sub

    ''' <summary>
    ''' Bubble sort that orders each side's offset values ascending and applies each swap to the
    ''' parallel code list too, so pairs stay aligned. Example: data [5, 2] with codes [A, B]
    ''' becomes [2, 5] with [B, A].
    ''' </summary>
    Private Shared Sub ordenaArrays()
        Dim temp As Double
        Dim temp2 As String
        ' Ordena pelos dados
        For i As Integer = 0 To leftCorridorData.Count - 1
            For j As Integer = 0 To leftCorridorData.Count() - 2 - i
                If CDbl(leftCorridorData.Item(j).ToString) > CDbl(leftCorridorData.Item(j + 1).ToString) Then
                    temp = leftCorridorData.Item(j).ToString
                    temp2 = leftCorridorLinks.Item(j).ToString
                    leftCorridorData.Item(j) = CDbl(leftCorridorData.Item(j + 1).ToString)
                    leftCorridorLinks.Item(j) = leftCorridorLinks.Item(j + 1).ToString
                    leftCorridorData.Item(j + 1) = temp
                    leftCorridorLinks.Item(j + 1) = temp2
                End If
            Next
        Next
        For i As Integer = 0 To rightCorridorData.Count - 1
            For j As Integer = 0 To rightCorridorData.Count() - 2 - i
                If CDbl(rightCorridorData.Item(j).ToString) > CDbl(rightCorridorData.Item(j + 1)) Then
                    temp = rightCorridorData.Item(j).ToString
                    temp2 = rightCorridorLinks.Item(j).ToString
                    rightCorridorData.Item(j) = CDbl(rightCorridorData.Item(j + 1).ToString)
                    rightCorridorLinks.Item(j) = rightCorridorLinks.Item(j + 1).ToString
                    rightCorridorData.Item(j + 1) = temp
                    rightCorridorLinks.Item(j + 1) = temp2
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Walks points in ascending key order and stores on each point its slope from the point before
    ''' it, starting from the incoming lastPointData. On return, lastPointData holds the last point
    ''' visited.
    ''' </summary>
    Private Shared Sub formatPointDatasT(ByRef datas As System.Collections.Generic.SortedDictionary(Of Double, Slope_PointData),
                                        ByRef endInfo As Slope_EndInfo, ByRef lastPointData As Slope_PointData)
        Try
            Dim last2PD As Slope_PointData = Nothing

            Using pdvalues As IEnumerator(Of Slope_PointData) = datas.Values.GetEnumerator()

                Do While pdvalues.MoveNext()
                    Dim pd As Slope_PointData = pdvalues.Current
                    If lastPointData IsNot Nothing Then
                        ' The slope is stored on the current point and measured from the previous
                        ' one, so the first point gets one only when a seed point was supplied.
                        pd.mSlope = GetSlopeData(pd.mOffsetValue, lastPointData.mOffsetValue, pd.mElevationValue, lastPointData.mElevationValue)
                    End If

                    last2PD = lastPointData
                    lastPointData = pd
                Loop
            End Using

            ' The end summary uses the final two points of the chain. If there are too few points
            ' for a second-to-last one, the null access is caught and a blank Slope_EndInfo is
            ' returned.
            endInfo = GetEndColumInfo(last2PD.mOffsetValue, last2PD.mElevationValue, lastPointData.mOffsetValue, lastPointData.mElevationValue)
        Catch ex As Exception
            endInfo = New Slope_EndInfo
            endInfo.DeltaOffset = ""
            endInfo.EndType = ""
            endInfo.EndSlope = ""
        End Try

    End Sub

    ''' <summary>
    ''' Same walk as formatPointDatasT, but each slope is stored on the earlier point of a pair and
    ''' the final point's slope is cleared. The chain starts only from the points in datas.
    ''' </summary>
    Private Shared Sub formatPointDatas(ByRef datas As System.Collections.Generic.SortedDictionary(Of Double, Slope_PointData),
                                        ByRef endInfo As Slope_EndInfo)
        Try
            Dim last2PD As Slope_PointData = Nothing
            Dim lastPD As Slope_PointData = Nothing

            Using pdvalues As IEnumerator(Of Slope_PointData) = datas.Values.GetEnumerator()

                Do While pdvalues.MoveNext()
                    Dim pd As Slope_PointData = pdvalues.Current
                    If lastPD IsNot Nothing Then
                        lastPD.mSlope = GetSlopeData(pd.mOffsetValue, lastPD.mOffsetValue, pd.mElevationValue, lastPD.mElevationValue)
                    End If

                    last2PD = lastPD
                    lastPD = pd
                Loop
            End Using
            lastPD.mSlope = ""
            endInfo = GetEndColumInfo(last2PD.mOffsetValue, last2PD.mElevationValue, lastPD.mOffsetValue, lastPD.mElevationValue)
        Catch ex As Exception
            endInfo = New Slope_EndInfo
            endInfo.DeltaOffset = ""
            endInfo.EndType = ""
            endInfo.EndSlope = ""
        End Try

    End Sub

    ''' <summary>
    ''' Returns the grade as a percentage without its percent sign. The offset difference is
    ''' absolute, so the sign follows the elevation change only.
    ''' </summary>
    Private Shared Function GetSlopeData(ByVal curOff As Double, ByVal lastOff As Double, ByVal curElev As Double, ByVal lastElev As Double) As String
        Dim slope As String
        Dim deltaOff As Double = Math.Abs(curOff - lastOff)
        Dim deltaElev As Double = curElev - lastElev

        If deltaOff <> 0 Then
            Dim value As Double = deltaElev / deltaOff

            If (Math.Floor(Math.Abs(value) * 10000 + 0.5) / 10000) < 0.5 Then
                ' Example: a rise of -0.5 over 2 gives -0.25, which "p" formats as "-25.00%" under
                ' an en-US culture, and removing the last character leaves "-25.00". Other
                ' cultures can format differently.
                slope = value.ToString("p").Substring(0, value.ToString("p").Length - 1)
            Else
                slope = value.ToString("p").Substring(0, value.ToString("p").Length - 1)
            End If
        Else
            ' Two points at the same offset yield "0.00" instead of dividing by zero.
            slope = "0.00"
        End If

        Return slope
    End Function

    ''' <summary>
    ''' Summarises the final segment of a side. Example: points (offset 10, elevation 100) then (14,
    ''' 98) give elevType -2, so EndType is the NSTabela_Html_F text plus "2.00", DeltaOffset is the
    ''' NSTabela_Html_At text plus "4.00", and EndSlope is the -50 percent grade.
    ''' </summary>
    Private Shared Function GetEndColumInfo(last2Off As Double, last2Elev As Double, lastOff As Double, lastElev As Double) As Slope_EndInfo
        Dim elevType As Double
        Dim formatedElevType As String
        Dim endInfo = New Slope_EndInfo()
        elevType = lastElev - last2Elev

        If elevType < 0 Then
            formatedElevType = My.Resources.LocalizedStrings.NSTabela_Html_F & Math.Abs(elevType).ToString("0.00")
        Else
            formatedElevType = My.Resources.LocalizedStrings.NSTabela_Html_C & elevType.ToString("0.00")
        End If

        endInfo.EndType = formatedElevType
        endInfo.DeltaOffset = My.Resources.LocalizedStrings.NSTabela_Html_At & Math.Abs(lastOff - last2Off).ToString("0.00")
        endInfo.EndSlope = GetSlopeData(lastOff, last2Off, lastElev, last2Elev)

        Return endInfo
    End Function

    ''' <summary>
    ''' Reads the active Civil 3D document's abbreviation settings into Abrvs. pontosNotaveis relies
    ''' on it being called before labels are written.
    ''' </summary>
    Public Shared Sub listarAbreviacoes()

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim cvdoc As Autodesk.Civil.ApplicationServices.CivilDocument = CivilApplication.ActiveDocument

        'Exemplo de uso da propriedade AlignmentAbbreviationSettings. Essa propriedade serve para
        'acessar as configurações de abreviação relativas ao objeto alinhamento. Vários outros AbbreviationSettings
        'podem ser acessados, como, por exemplo: Profile Abbreviation, Lot Abbreviation, Grading Group Abbreviation, etc
        Dim alignAbbrevSettings As SettingsAbbreviationAlignment = cvdoc.Settings.DrawingSettings.AbbreviationsSettings.AlignmentGeoPointText
        Dim alignmentAbbrevTypesArray As System.Array = [Enum].GetValues(GetType(AbbreviationAlignmentType))

        'Armazenando as abreviações nas respectivas variáveis
        Abrvs.pc = alignAbbrevSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.TangentCurveIntersect)
        ' Mapping: pc is tangent-to-curve, pt curve-to-tangent, pcc compound curve, pcr reverse
        ' curve, te tangent-to-spiral, et spiral-to-tangent, ce curve-to-spiral and ec
        ' spiral-to-curve.
        Abrvs.pt = alignAbbrevSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.CurveTangentIntersect)
        Abrvs.pcc = alignAbbrevSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.CompoundCurveCurveIntersect)
        Abrvs.pcr = alignAbbrevSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.ReverseCurveCurveIntersect)
        Abrvs.te = alignAbbrevSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.TangentSpiralIntersect)
        Abrvs.et = alignAbbrevSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.SpiralTangentIntersect)
        Abrvs.ce = alignAbbrevSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.CurveSpiralIntersect)
        Abrvs.ec = alignAbbrevSettings.GetAlignmentAbbreviation(AbbreviationAlignmentType.SpiralCurveIntersect)
        Dim profileAbbrevSettings As SettingsAbbreviationProfile = cvdoc.Settings.DrawingSettings.AbbreviationsSettings.Profile
        Dim profileAbbreviationTypesArray As System.Array = [Enum].GetValues(GetType(AbbreviationProfileType))
        ' The vertical labels pcv and ptv are the profile abbreviations for the begin and end
        ' stations of a vertical curve.
        Abrvs.pcv = profileAbbrevSettings.GetProfileAbbreviation(AbbreviationProfileType.BeginVerticalCurveStation)
        Abrvs.ptv = profileAbbrevSettings.GetProfileAbbreviation(AbbreviationProfileType.EndVerticalCurveStation)
    End Sub

#End Region

End Class

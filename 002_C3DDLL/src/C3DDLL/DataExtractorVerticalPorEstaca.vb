' Turns a Civil 3D profile into a table of labelled stations and elevations. ExtractData samples
' the profile at each station index step of its alignment and records the start and end points. It
' then calls ExtractDataPontosNotaveis, which appends the alignment's geometry points (PC, PT, PI,
' spiral points and others) in range and counts them. That method calls organizaTodosPontos, which
' sorts every row by station, and that calls montaDadosFinais, which writes text rows into
' matrizDadosFinais. The steps share state only through the module fields, and each step is
' reached through the one before it. DLLC3DDLLCommands.g_oAeccDb and g_staInc must be set before
' ExtractData runs.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway
Imports System.Drawing.Bitmap

Imports System.Drawing.Point
Imports System.Drawing
Imports System.Windows.Forms
Imports Acad = Autodesk.AutoCAD.Interop.AcadApplication
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.EditorInput.Editor
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.UiRoadway
Imports Autodesk.AECC.Interop
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices.Filters
Imports System.Math
Imports Line3d = Autodesk.AutoCAD.DatabaseServices.Line

Namespace C3DDLL
Public Module DataExtractorVerticalPorEstaca

    Dim g_oAlignDataArr2() As Object
    ''' <summary>
    ''' Output table. Column 0 holds the formatted station, a space and a point tag, and column 1
    ''' holds the elevation; linhaDadosFinais holds the number of filled rows once montaDadosFinais
    ''' returns.
    ''' </summary>
    Public matrizDadosFinais As Object(,)
    Public linhaDadosFinais As Integer
    ''' <summary>
    ''' These are stored as strings by implicit conversion, only when PointLocationEx reports the
    ''' point on the alignment. They are not cleared between runs, so a failed check leaves the
    ''' earlier run's values in place.
    ''' </summary>
    Public inicioAlinhamentoEstaca As String
    Public inicioAlinhamentoElevacao As String
    ''' <summary>
    ''' Set to "PC" when the first PT has no opener and the profile start precedes row 0. It is
    ''' reset to empty at the start of ExtractDataPontosNotaveis.
    ''' </summary>
    Public inicioAlinhamentoInsere As String
    Public fimAlinhamentoEstaca As String
    Public fimAlinhamentoElevacao As String
    ''' <summary>
    ''' Per-run counts of the tags seen inside the profile range; controlePC is also raised once for
    ''' a PT that has no opener. montaDadosFinais compares these counts in pairs to choose the tags
    ''' of its start and end rows.
    ''' </summary>
    Public controlePC As Integer
    Public controlePT As Integer
    Public controleTE As Integer
    Public controleET As Integer
    Public controleCE As Integer
    Public controleEC As Integer
    ''' <summary>
    ''' Working table. Column 0 holds the station, column 1 the elevation and column 2 the tag,
    ''' which stays blank for plain sampled stations; columns 7 to 9 travel with their row during
    ''' the sort. linhaTodosPontos is the next free row.
    ''' </summary>
    Public matrizTodosPontos As Object(,)
    Public linhaTodosPontos As Integer

    ''' <summary>
    ''' Only sizes the local buffer in ExtractData; the sampling step itself is the alignment's
    ''' StationIndexIncrement.
    ''' </summary>
    Public g_staInc As Double

    ''' <summary>
    ''' Slots of the four-item record built for each sampled station; the station and elevation
    ''' slots double as column numbers in matrizTodosPontos.
    ''' </summary>
    Public Const nStationIndex As Integer = 0
    Public Const nElevationIndex As Integer = 1
    Public Const nGradeIndex As Integer = 2
    Public Const nLocIndex As Integer = 3
    Public Const nLastIndex As Integer = nLocIndex

    Public g_oProfileDataArr() As Object

    ''' <summary>
    ''' Elevations go through Formata.FormatDistance, fed with the unit, precision, rounding and
    ''' sign of the profile's ambient elevation settings.
    ''' </summary>
    Function FormatElevSettings(ByVal dDis As Double) As String
        'Get the station settings and return the station as a string
        Dim sStation As String
        Dim oSettings As AeccSettingsElevation

        oSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.ProfileSettings.AmbientSettings.ElevationSettings
        sStation = Formata.FormatDistance(dDis, oSettings.Unit.Value, _
            oSettings.Precision.Value, oSettings.Rounding.Value, _
            oSettings.Sign.Value, True)

        FormatElevSettings = sStation
    End Function

    Function FormatDistSettings(ByVal dDis As Double) As String
        'Get the distance settings and return the distance as a string
        Dim sDist As String
        Dim oSettings As AeccSettingsDistance

        oSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.ProfileSettings.AmbientSettings.DistanceSettings
        sDist = Formata.FormatDistance(dDis, oSettings.Unit.Value, _
            oSettings.Precision.Value, oSettings.Rounding.Value, _
            oSettings.Sign.Value, True)

        FormatDistSettings = sDist
    End Function

    ''' <summary>
    ''' Unlike the two formatters above, this one passes the grade settings' Format value instead of
    ''' a unit.
    ''' </summary>
    Function FormatGradSettings(ByVal dGrad As Double) As String
        'Get the grade settings and return the grade as a string
        Dim sGrad As String
        Dim oSettings As AeccSettingsGradeSlope

        oSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.ProfileSettings.AmbientSettings.GradeSlopeSettings
        sGrad = _
            Formata.FormatGrade(dGrad, oSettings.Format.Value, oSettings.Precision.Value, oSettings.Rounding.Value, oSettings.Sign.Value)

        FormatGradSettings = sGrad
    End Function

    ''' <summary>
    ''' Entry point of the chain. It samples the profile, then hands on to
    ''' ExtractDataPontosNotaveis, which sorts and builds the output in turn. stationStart and
    ''' stationEnd are used only to decide whether the start row is written.
    ''' </summary>
    Public Function ExtractData(ByVal oProfile As AeccProfile, stationStart As Double, stationEnd As Double) As Boolean
        Dim vData(3) As Object
        Dim vDataArr() As Object
        Dim k As Integer
        Dim nNumOfStations As Long
        Dim m As Long
        Dim n As Long
        Dim j As Double
        Dim vStationData(3) As Object
        ' Any error here, or an unhandled one raised inside the chained calls, resumes at the next
        ' statement of this method. A failure downstream therefore leaves the tables partly built
        ' while True is still returned.
        On Error Resume Next
        k = 0

        m = 0

        ' Buffer size is the sample count plus three per PVI plus one. For example, a profile from
        ' 0 to 1000 with g_staInc 20 and 4 PVIs gives 50 + 12 + 1 = 63, and the buffer is then
        ' given an upper bound of 1063.
        nNumOfStations = Int((oProfile.EndingStation - oProfile.StartingStation) / g_staInc)
        nNumOfStations = nNumOfStations + oProfile.PVIs.Count * 3 + 1
        ReDim vDataArr(nNumOfStations + 1000)
        vStationData(nGradeIndex) = 0.0

        ' The table has one row per whole unit of alignment length, plus one, because VB array
        ' bounds are inclusive. For an alignment from 0 to 1000.4, Int gives 1000, so rows run
        ' 0..1000 across columns 0..10. Sampled stations and geometry points together must fit in
        ' these rows.
        ReDim matrizTodosPontos(Int(oProfile.Alignment.EndingStation - oProfile.Alignment.StartingStation), 10)
        Dim linha_ As Integer = 0
        Dim coluna_ As Integer = 0
        Dim estacaPerfil_, Easting_, Northing_, Elevation_ As Double
        Dim stationFound As Boolean
        Dim nSearch As Long

        ' Blanking the rows makes the tag column of each sampled station read as empty text, so
        ' montaDadosFinais outputs such a row with an empty tag.
        For linha_ = 0 To Int(oProfile.Alignment.EndingStation - oProfile.Alignment.StartingStation) - 1
            For coluna_ = 0 To 10
                matrizTodosPontos(linha_, coluna_) = ""
            Next
        Next

        linhaTodosPontos = 0
        ' Format rounds the start to two decimals, and the string is converted back to Double on
        ' assignment. The on-alignment test and ElevationAt therefore use the start rounded to
        ' 0.01.
        estacaPerfil_ = Format(oProfile.StartingStation, "#0.00")

        If oProfile.Alignment.PointLocationEx(estacaPerfil_, 0.0, 0.0, Easting_, Northing_, Elevation_) = AeccAlignmentReturnValue.aeccPointOnAlignment Then
            ' Stores the profile's starting station and its elevation there.
            inicioAlinhamentoEstaca = oProfile.StartingStation
            inicioAlinhamentoElevacao = oProfile.ElevationAt(estacaPerfil_)
        End If
        If oProfile.Alignment.PointLocationEx(oProfile.EndingStation, 0.0, 0.0, Easting_, Northing_, Elevation_) = AeccAlignmentReturnValue.aeccPointOnAlignment Then
            fimAlinhamentoEstaca = oProfile.EndingStation
            fimAlinhamentoElevacao = oProfile.ElevationAt(oProfile.EndingStation)
        End If

        n = m - 1

        Dim dIndex, dEstacaInicioPerfil As Double
        Dim nIndex As Integer

        On Error Resume Next

        ' Int truncates the quotient. With increment 20 and a quotient of 6.17 or 6.7, nIndex is 6
        ' and the first station is 140.
        dIndex = Double.Parse(Util.pegaInteiro(oProfile.StartingStation) / oProfile.Alignment.StationIndexIncrement)
        nIndex = Int(dIndex)


        ' The first sampled station is always the next multiple above the start. A whole quotient
        ' such as 6 with increment 20 still gives 140, so a start lying on a station is not
        ' sampled here; it is kept only through inicioAlinhamentoEstaca.
        dEstacaInicioPerfil = Double.Parse((nIndex + 1) * oProfile.Alignment.StationIndexIncrement)

        ' The step reaches EndingStation only when it lands on it exactly. For example, start 130,
        ' end 205 and increment 20 give 140, 160, 180 and 200.
        For j = dEstacaInicioPerfil To oProfile.EndingStation Step oProfile.Alignment.StationIndexIncrement
            stationFound = False
            For nSearch = 0 To n
                If vDataArr(nSearch)(nStationIndex) = j Then
                    stationFound = True
                    nSearch = n
                End If
            Next
            If Not stationFound Then
                ' Each sampled station is written at the next free row, after any rows of earlier
                ' steps, which is why the table must be sorted later.
                matrizTodosPontos(linhaTodosPontos, nStationIndex) = j
                matrizTodosPontos(linhaTodosPontos, nElevationIndex) = oProfile.ElevationAt(j)

                linhaTodosPontos = linhaTodosPontos + 1
                vStationData(nStationIndex) = j
                vStationData(nElevationIndex) = oProfile.ElevationAt(j)
                vStationData(nGradeIndex) = 0.0
                vStationData(nLocIndex) = Nothing
                vDataArr(m) = vStationData
                m = m + 1
            End If

        Next j

        ' Geometry points are appended only after all sampled stations, so row 0 is the first
        ' sampled station when at least one was written.
        ExtractDataPontosNotaveis(oProfile, stationStart, stationEnd)

        Return True
    End Function


    ''' <summary>
    ''' Returns "Feet" or "Meters" from the drawing's ambient distance unit, and an empty string for
    ''' any other unit.
    ''' </summary>
    Private Function GetUnitStr() As String
        Dim str As String = ""
        Dim eU As Object

        eU = DLLC3DDLLCommands.g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit

        If eU = AeccCoordinateUnitType.aeccDistUnitTypeFeet Then
            str = "Feet"
        ElseIf eU = AeccCoordinateUnitType.aeccDistUnitTypeMeters Then
            str = "Meters"
        End If

        GetUnitStr = str
    End Function


    ''' <summary>
    ''' Appends one row per geometry point inside the profile range and keeps the opener and closer
    ''' counters, then passes on to the sort.
    ''' </summary>
    Public Function ExtractDataPontosNotaveis(ByVal oProfile As AeccProfile, stationStart As Double, stationEnd As Double) As Boolean
        Dim oAlignStations As AeccAlignmentStations

        ' All station types are requested with zero increments, and each returned station is
        ' filtered by the profile range below.
        oAlignStations = oProfile.Alignment.GetStations(AeccStationType.aeccStationTypeAll, 0.0, 0.0)

        Dim oAlignStation As AeccAlignmentStation
        Dim oStaSettings As AeccSettingsStation

        oStaSettings = _
            DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(oAlignStations.Count)

        Dim i As Integer = 0
        Dim xdx As Double = 0
        Dim ydx As Double = 0
        Dim dist As Double = 0

        '/* controla quantidade de PC, PT, TE, ET, CE, ET, alem de indicar onde vai ser inserido o inicio do segmento (0.00.00 da regua de marcas) */
        controlePC = 0
        controlePT = 0
        controleTE = 0
        controleET = 0
        controleCE = 0
        controleEC = 0
        inicioAlinhamentoInsere = ""

        '/* Pega pontos notaveis da regua de marcoes e coloca dentro do array TodosPontos */
        For Each oAlignStation In oAlignStations
            With oAlignStation
                ' The range is inclusive at both ends; points outside it are neither written nor
                ' counted.
                If .Station >= oProfile.StartingStation And .Station <= oProfile.EndingStation Then
                    If .GeometryPointType = AeccGeometryPointType.aeccPCC Then
                        ' PCC and PCR rows leave every counter unchanged, so they play no part in
                        ' the start and end tag logic.
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "PCC"

                        linhaTodosPontos = linhaTodosPontos + 1
                    End If                   '/* 262 - outras possibilidades indicam src_name diferente no bd sde */

                    If .GeometryPointType = AeccGeometryPointType.aeccPCR Then '/* 263 - src_name = PCR */
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "PCR"

                        linhaTodosPontos = linhaTodosPontos + 1
                    End If

                    If .GeometryPointType = AeccGeometryPointType.aeccPT Then                    '/* 261 - src_name = Curva PT */
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "PT"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controlePT = controlePT + 1

                        ' A PT with no earlier PC, and not ending an arc entered from a spiral
                        ' (EC), means the first curve began before the profile.
                        ' Either the profile start is tagged PC, when it comes before row 0, or
                        ' row 0 is relabelled PC. Row 0 here is the first row written, before
                        ' sorting. Both stations are compared at three decimals.
                        If controlePT > controlePC + controleEC - controleCE Then
                            ' Only the first PT can trigger this. With PT=1 and PC, EC and CE all
                            ' 0, 1 > 0 holds, so the start is tagged PC and controlePC becomes 1.
                            ' Later PTs then compare as paired.
                            If controlePT = 1 Then
                                If CDbl(Format(Convert.ToDouble(inicioAlinhamentoEstaca), "0.000")) < CDbl(Format(Convert.ToDouble(matrizTodosPontos(0, 0)), "0.000")) Then
                                    inicioAlinhamentoInsere = "PC"
                                Else
                                    matrizTodosPontos(0, 2) = "PC"
                                End If
                                controlePC = controlePC + 1
                            End If
                        End If

                    End If

                    ' Each station has a single GeometryPointType, so only one of these blocks
                    ' matches per station and the order of the checks does not matter.
                    If .GeometryPointType = AeccGeometryPointType.aeccPC Then       '/* 260 - src_name = PC */
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "PC"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controlePC = controlePC + 1
                    End If

                    If .GeometryPointType = AeccGeometryPointType.aeccTE Then          '/* TE - Transition Begin */
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "TE"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controleTE = controleTE + 1
                    End If
                    If .GeometryPointType = AeccGeometryPointType.aeccET Then    '/* ET - Transition End */
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "ET"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controleET = controleET + 1
                    End If

                    If .GeometryPointType = AeccGeometryPointType.aeccCE Then                              '/* CE scr_name = Curva Espiral */
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "CE"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controleCE = controleCE + 1
                    End If

                    If .GeometryPointType = AeccGeometryPointType.aeccEC Then                              ' EC - Curva Espiral End */
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "EC"
                        linhaTodosPontos = linhaTodosPontos + 1
                        controleEC = controleEC + 1
                    End If

                    ' PI rows are always written here; montaDadosFinais decides whether each one
                    ' is output, according to whether it falls inside a curve.
                    If .GeometryPointType = AeccGeometryPointType.aeccPI Then                              '/* PI - Point of Intersection */
                        matrizTodosPontos(linhaTodosPontos, 0) = .Station
                        matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(.Station)
                        matrizTodosPontos(linhaTodosPontos, 2) = "PI"
                        linhaTodosPontos = linhaTodosPontos + 1
                    End If

                End If
            End With
        Next

        ' The sort and the table build run on the rows written by both passes.
        organizaTodosPontos(oProfile, stationStart, stationEnd)

    End Function


    ''' <summary>
    ''' Bubble sort of rows 0..linhaTodosPontos-1 by ascending station. Each pass carries the
    ''' largest remaining station to the end, and only columns 0, 1, 2, 7, 8 and 9 move with a row.
    ''' </summary>
    Public Sub organizaTodosPontos(ByVal oProfile As AeccProfile, stationStart As Double, stationEnd As Double)
        Dim linha1_ As Integer
        Dim linha_ As Integer
        Dim balizador, balizadorEstaca, balizadorElev, balizadorPonto As String
        Dim balizadorN, balizadorE, balizadorAz As String
        Dim estaca_, estaca1_ As Double

        For linha1_ = linhaTodosPontos - 1 To 0 Step -1
            If linha1_ = 0 Then
                Exit For
            End If
            For linha_ = 0 To linha1_ - 1
                estaca_ = Convert.ToDouble(matrizTodosPontos(linha_, 0))
                estaca1_ = Convert.ToDouble(matrizTodosPontos(linha_ + 1, 0))

                ' Only a strict greater-than swaps, so rows with equal stations keep their order.
                ' A sampled station 160 written before a PC at 160 stays ahead of it, and [140,
                ' 160, 150 PC] becomes [140, 150 PC, 160].
                If estaca_ > estaca1_ Then
                    balizadorEstaca = matrizTodosPontos(linha_, 0)
                    balizadorElev = matrizTodosPontos(linha_, 1)
                    balizadorPonto = matrizTodosPontos(linha_, 2)
                    balizadorN = matrizTodosPontos(linha_, 7) 'Northing
                    balizadorE = matrizTodosPontos(linha_, 8) 'Easting
                    balizadorAz = matrizTodosPontos(linha_, 9) 'Azimuth

                    matrizTodosPontos(linha_, 0) = matrizTodosPontos(linha_ + 1, 0)
                    matrizTodosPontos(linha_, 1) = matrizTodosPontos(linha_ + 1, 1)
                    matrizTodosPontos(linha_, 2) = matrizTodosPontos(linha_ + 1, 2)
                    matrizTodosPontos(linha_, 7) = matrizTodosPontos(linha_ + 1, 7) 'Northing
                    matrizTodosPontos(linha_, 8) = matrizTodosPontos(linha_ + 1, 8) 'Easting
                    matrizTodosPontos(linha_, 9) = matrizTodosPontos(linha_ + 1, 9) 'Azimuth

                    matrizTodosPontos(linha_ + 1, 0) = balizadorEstaca
                    matrizTodosPontos(linha_ + 1, 1) = balizadorElev
                    matrizTodosPontos(linha_ + 1, 2) = balizadorPonto
                    matrizTodosPontos(linha_ + 1, 7) = balizadorN 'Northing
                    matrizTodosPontos(linha_ + 1, 8) = balizadorE 'Easting
                    matrizTodosPontos(linha_ + 1, 9) = balizadorAz 'Azimuth


                End If
            Next
        Next

        montaDadosFinais(oProfile, stationStart, stationEnd)

    End Sub

    ''' <summary>
    ''' Builds the output rows: an optional start row, then each sorted row except PIs inside a
    ''' curve, then an optional end row.
    ''' </summary>
    Public Sub montaDadosFinais(ByVal oProfile As AeccProfile, stationStart As Double, stationEnd As Double)

        Dim linha_ As Integer
        ' Allows 300 spare rows beyond the sorted count, with columns 0..5.
        ReDim matrizDadosFinais(linhaTodosPontos + 300, 5)
        linhaDadosFinais = 0


        Dim linha1_ As Integer = 0
        Dim BalizadorPI As String

        ' Later checks override earlier ones, so CE beats TE and TE beats PC. When none applies,
        ' BalizadorPI stays Nothing and the start row ends in a bare space, because & treats
        ' Nothing as empty.
        If controlePC < controlePT Then
            BalizadorPI = "PC"
        End If

        If controleTE < controleET Then
            BalizadorPI = "TE"
        End If

        If controleCE < controleEC Then
            BalizadorPI = "CE"
        End If

        ' A curve found open at a start lying before the first sampled station was counted as
        ' closed (controlePC raised); the start row still carries its PC.
        If inicioAlinhamentoInsere = "PC" Then
            BalizadorPI = "PC"
        End If

        Dim i As Integer
        ' PI rows are written only while inserePI is True, that is outside a PC..PT or TE..ET
        ' stretch. The flag starts False when the range opens inside one. CE and EC do not change
        ' it.
        Dim inserePI As Boolean = True

        If BalizadorPI = "PC" Or BalizadorPI = "TE" Or inicioAlinhamentoInsere = "PC" Or inicioAlinhamentoInsere = "TE" Then
            inserePI = False
        End If

        ' The start row is added only when the profile start comes before the first sorted
        ' station and lies within stationStart..stationEnd.
        If Convert.ToDouble(inicioAlinhamentoEstaca) < CDbl(matrizTodosPontos(0, 0)) Then
            If CDbl(inicioAlinhamentoEstaca) >= stationStart And CDbl(inicioAlinhamentoEstaca) <= stationEnd Then
                matrizDadosFinais(0, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Convert.ToDouble(inicioAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & BalizadorPI
                matrizDadosFinais(0, 1) = Convert.ToDouble(inicioAlinhamentoElevacao)
                linhaDadosFinais = linhaDadosFinais + 1
            End If
        End If

        ' With N written rows and no start row, the row one past the last is blank, so the count
        ' drops to N-1 and the loop 0..N-1 makes N passes. With a start row, row N-1 is tested,
        ' the count stays N, and the loop 1..N again makes N passes.
        If matrizTodosPontos(linhaTodosPontos - linhaDadosFinais, 0) = Nothing Then
            linhaTodosPontos = linhaTodosPontos - 1
        End If

        i = 0

        ' i walks the sorted rows and moves one step every pass, while balizadorStaDadosF walks
        ' the output and moves only when a row is written.
        Dim balizadorStaDadosF As Integer = linhaDadosFinais
        For linha_ = linhaDadosFinais To linhaTodosPontos
            ' The flag is updated before the PI test, so a PC or TE closes PI output starting at
            ' its own row and a PT or ET reopens it at its own row.
            If matrizTodosPontos(i, 2) = "PC" Or matrizTodosPontos(i, 2) = "TE" Then
                inserePI = False
            ElseIf matrizTodosPontos(i, 2) = "PT" Or matrizTodosPontos(i, 2) = "ET" Then
                inserePI = True
            End If
            If matrizTodosPontos(i, 2) = "PI" And inserePI = True Then
                matrizDadosFinais(balizadorStaDadosF, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(i, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & matrizTodosPontos(i, 2).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizDadosFinais(balizadorStaDadosF, 1) = CDbl(matrizTodosPontos(i, 1))
                linhaDadosFinais = linhaDadosFinais + 1
                i = i + 1
                balizadorStaDadosF = balizadorStaDadosF + 1
            ElseIf matrizTodosPontos(i, 2) <> "PI" Then
                matrizDadosFinais(balizadorStaDadosF, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(i, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & matrizTodosPontos(i, 2).ToString.Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizDadosFinais(balizadorStaDadosF, 1) = CDbl(matrizTodosPontos(i, 1))
                linhaDadosFinais = linhaDadosFinais + 1
                i = i + 1
                balizadorStaDadosF = balizadorStaDadosF + 1
            ElseIf matrizTodosPontos(i, 2) = "PI" And inserePI = False Then
                i = i + 1
            End If
        Next
        ' Same priority as at the start: EC beats ET and ET beats PT. The tag is empty when every
        ' pair is balanced.
        Dim BalizadorST As String = ""
        If controlePC > controlePT Then
            BalizadorST = "PT"
        End If
        If controleTE > controleET Then
            BalizadorST = "ET"
        End If
        If controleCE > controleEC Then
            BalizadorST = "EC"
        End If
        ' This label uses GetStationStringWithEquations, so its format can differ from the rows
        ' written with formataEstacaExibeVerticalPorEstaca. It is written only when the end lies
        ' past the last sorted row.
        If fimAlinhamentoEstaca > matrizTodosPontos(i - 1, 0) Then
            matrizDadosFinais(balizadorStaDadosF, 0) = oProfile.Alignment.GetStationStringWithEquations(Convert.ToDouble(fimAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) &
                                                       " " & BalizadorST
            matrizDadosFinais(balizadorStaDadosF, 1) = CDbl(fimAlinhamentoElevacao)
            balizadorStaDadosF = balizadorStaDadosF + 1
        End If

        ' The output count is taken from the write index, which also covers the end row that was
        ' never added to linhaDadosFinais.
        linhaDadosFinais = balizadorStaDadosF

    End Sub

    ''' <summary>
    ''' Builds the same output as montaDadosFinais with these differences: BalizadorPI is not forced
    ''' to "PC" from inicioAlinhamentoInsere, start and end stations are read with Val, and the end
    ''' test looks at the sorted row at the output index.
    ''' </summary>
    Public Sub montaDadosFinaisCopia(ByVal oProfile As AeccProfile, stationStart As Double, stationEnd As Double)

        Dim linha_ As Integer
        ReDim matrizDadosFinais(linhaTodosPontos + 300, 5)
        linhaDadosFinais = 0


        Dim linha1_ As Integer = 0
        Dim BalizadorPI As String
        If controlePC < controlePT Then
            BalizadorPI = "PC"
        End If

        If controleTE < controleET Then
            BalizadorPI = "TE"
        End If

        If controleCE < controleEC Then
            BalizadorPI = "CE"
        End If

        Dim i As Integer
        Dim inserePI As Boolean = True

        ' The flag still honours inicioAlinhamentoInsere here, even though BalizadorPI above
        ' ignores it.
        If BalizadorPI = "PC" Or BalizadorPI = "TE" Or inicioAlinhamentoInsere = "PC" Or inicioAlinhamentoInsere = "TE" Then
            inserePI = False
        End If

        If Convert.ToDouble(inicioAlinhamentoEstaca) < CDbl(matrizTodosPontos(0, 0)) Then
            If CDbl(inicioAlinhamentoEstaca) >= stationStart And CDbl(inicioAlinhamentoEstaca) <= stationEnd Then
                ' Val reads digits with a period as the decimal mark, whatever the culture, and
                ' stops at the first character it cannot parse.
                matrizDadosFinais(0, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(inicioAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & BalizadorPI
                matrizDadosFinais(0, 1) = Convert.ToDouble(inicioAlinhamentoElevacao)
                linhaDadosFinais = linhaDadosFinais + 1
            End If
        End If

        If matrizTodosPontos(linhaTodosPontos - linhaDadosFinais, 0) = Nothing Then
            linhaTodosPontos = linhaTodosPontos - 1
        End If

        i = 0

        Dim balizadorStaDadosF As Integer = linhaDadosFinais
        For linha_ = linhaDadosFinais To linhaTodosPontos
            If matrizTodosPontos(i, 2) = "PC" Or matrizTodosPontos(i, 2) = "TE" Then
                inserePI = False
            ElseIf matrizTodosPontos(i, 2) = "PT" Or matrizTodosPontos(i, 2) = "ET" Then
                inserePI = True
            End If
            If matrizTodosPontos(i, 2) = "PI" And inserePI = True Then
                matrizDadosFinais(balizadorStaDadosF, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(i, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & matrizTodosPontos(i, 2).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizDadosFinais(balizadorStaDadosF, 1) = CDbl(matrizTodosPontos(i, 1))
                linhaDadosFinais = linhaDadosFinais + 1
                i = i + 1
                balizadorStaDadosF = balizadorStaDadosF + 1
            ElseIf matrizTodosPontos(i, 2) <> "PI" Then
                matrizDadosFinais(balizadorStaDadosF, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(i, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & matrizTodosPontos(i, 2).ToString.Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                matrizDadosFinais(balizadorStaDadosF, 1) = CDbl(matrizTodosPontos(i, 1))
                linhaDadosFinais = linhaDadosFinais + 1
                i = i + 1
                balizadorStaDadosF = balizadorStaDadosF + 1
            ElseIf matrizTodosPontos(i, 2) = "PI" And inserePI = False Then
                i = i + 1
            End If
        Next
        Dim BalizadorST As String = ""
        If controlePC > controlePT Then
            BalizadorST = "PT"
        End If
        If controleTE > controleET Then
            BalizadorST = "ET"
        End If
        If controleCE > controleEC Then
            BalizadorST = "EC"
        End If
        ' The row compared is the sorted row at the next output index, not the last row consumed.
        ' With a start row and no skipped PIs, N sorted rows leave this index at N+1.
        If fimAlinhamentoEstaca > matrizTodosPontos(balizadorStaDadosF, 0) Then
            matrizDadosFinais(balizadorStaDadosF, 0) = oProfile.Alignment.GetStationStringWithEquations(Val(fimAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) &
                                                       " " & BalizadorST
            matrizDadosFinais(balizadorStaDadosF, 1) = CDbl(fimAlinhamentoElevacao)
            balizadorStaDadosF = balizadorStaDadosF + 1
        End If

        linhaDadosFinais = balizadorStaDadosF

    End Sub

 End Module
End Namespace

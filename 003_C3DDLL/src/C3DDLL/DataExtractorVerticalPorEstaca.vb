' Builds a station-by-station vertical listing of a Civil 3D profile. ExtractData samples the
' profile elevation at each multiple of the alignment's station increment.
' ExtractDataPontosNotaveis then adds the alignment geometry points inside the profile range with
' their type labels, organizaTodosPontos sorts all rows by station, and montaDadosFinais turns
' them into labelled output rows. Each step calls the next, so one call to ExtractData runs the
' whole chain, and the steps share module state: matrizTodosPontos with its row count, the start
' and end station and elevation strings, and six counters of curve and spiral ends. The result is
' left in matrizDadosFinais with linhaDadosFinais rows, while the three Format functions render
' values with the drawing's ambient profile settings.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AECC.Interop.Land


Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application

Namespace C3DDLL
Public Module DataExtractorVerticalPorEstaca

    Dim g_oAlignDataArr2() As Object

    ''' <summary>
    ''' Output of montaDadosFinais: column 0 holds the station text, a space and a point label;
    ''' column 1 holds the elevation as Double; columns 2 to 5 are allocated but not written in this
    ''' module.
    ''' </summary>
    Public matrizDadosFinais(,) As Object
    ''' <summary>
    ''' Number of filled rows of matrizDadosFinais once montaDadosFinais returns; during its loop it
    ''' also counts written rows.
    ''' </summary>
    Public linhaDadosFinais As Integer
    ''' <summary>
    ''' Profile start station as text, set by ExtractData only when the start lies on the alignment,
    ''' so otherwise it keeps the value left by an earlier run.
    ''' </summary>
    Public inicioAlinhamentoEstaca As String
    Public inicioAlinhamentoElevacao As String
    ''' <summary>
    ''' "PC" when a run finds the profile starting inside a curve, before its first sampled station;
    ''' cleared at the start of each run.
    ''' </summary>
    Public inicioAlinhamentoInsere As String

    ''' <summary>
    ''' End station and elevation as text, set under the same on-alignment condition as the start
    ''' pair.
    ''' </summary>
    Public fimAlinhamentoEstaca As String
    Public fimAlinhamentoElevacao As String


    ''' <summary>
    ''' Counts of PC and PT points inside the profile range, reset each run; a PT that closes a
    ''' curve begun before the range also raises controlePC.
    ''' </summary>
    Public controlePC As Integer
    Public controlePT As Integer

    ''' <summary>
    ''' Counts of TE and ET points in range; more ET than TE marks the range as opening inside a
    ''' spiral, more TE than ET as closing inside one.
    ''' </summary>
    Public controleTE As Integer
    Public controleET As Integer

    ''' <summary>
    ''' Counts of CE and EC points in range; they also enter the PT test in
    ''' ExtractDataPontosNotaveis.
    ''' </summary>
    Public controleCE As Integer
    Public controleEC As Integer

    ''' <summary>
    ''' Working table of all rows: column 0 station, 1 elevation, 2 label (empty for sampled
    ''' stations); the sort also moves columns 7 to 9 with each row. linhaTodosPontos is the next
    ''' free row and so the count of filled rows.
    ''' </summary>
    Public matrizTodosPontos(,) As Object
    Public linhaTodosPontos As Integer

    ''' <summary>
    ''' Used only to size profDataArr; sampling steps by the alignment's StationIndexIncrement
    ''' instead.
    ''' </summary>
    Public g_staInc As Double

    ''' <summary>
    ''' Slot positions for four-element rows like those ExtractData stores in profDataArr: station,
    ''' elevation, grade and a location slot; nLastIndex is the top bound.
    ''' </summary>
    Public Const nStationIndex As Integer = 0
    Public Const nElevationIndex As Integer = 1
    Public Const nGradeIndex As Integer = 2
    Public Const nLocIndex As Integer = 3
    Public Const nLastIndex As Integer = 3
    Public g_oProfileDataArr() As Object


    ''' <summary>
    ''' Formats an elevation with the unit, precision, rounding and sign taken from the drawing's
    ''' ambient profile elevation settings; g_oAeccDb must already be set.
    ''' </summary>
    Public Function FormatElevSettings(ByVal dDis As Double) As String

        Dim settings As Autodesk.AECC.Interop.Land.AeccSettingsElevation
        Dim bValue As Boolean

        Dim sRes As String

        settings = DLLC3DDLLCommands.g_oAeccDb.Settings.ProfileSettings.AmbientSettings.ElevationSettings

        sRes = Formata.FormatDistance(dDis, settings.Unit.Value, settings.Precision.Value, settings.Rounding.Value, settings.Sign.Value, True)

        FormatElevSettings = sRes

    End Function

    ''' <summary>
    ''' Works like FormatElevSettings but reads the ambient profile distance settings.
    ''' </summary>
    Public Function FormatDistSettings(ByVal dDis As Double) As String

        Dim settingsDist As Autodesk.AECC.Interop.Land.AeccSettingsDistance
        Dim bValue As Boolean

        Dim sRes As String

        settingsDist = DLLC3DDLLCommands.g_oAeccDb.Settings.ProfileSettings.AmbientSettings.DistanceSettings
        sRes = Formata.FormatDistance(dDis, settingsDist.Unit.Value, settingsDist.Precision.Value, settingsDist.Rounding.Value, settingsDist.Sign.Value, True)

        FormatDistSettings = sRes

    End Function
    ''' <summary>
    ''' Formats a grade through Formata.FormatGrade, taking the display format rather than a unit
    ''' from the ambient grade and slope settings.
    ''' </summary>
    Public Function FormatGradSettings(ByVal dGrad As Double) As String

        Dim settings As Autodesk.AECC.Interop.Land.AeccSettingsGradeSlope

        Dim bValue As Boolean

        Dim sRes As String

        settings = DLLC3DDLLCommands.g_oAeccDb.Settings.ProfileSettings.AmbientSettings.GradeSlopeSettings
        sRes = Formata.FormatGrade(dGrad, settings.Format.Value, settings.Precision.Value, settings.Rounding.Value, settings.Sign.Value)

        FormatGradSettings = sRes

    End Function


    ''' <summary>
    ''' Starts the chain: resets matrizTodosPontos, records profile start and end, appends one row
    ''' per sampled station, then calls ExtractDataPontosNotaveis, which goes on to sorting and
    ''' montaDadosFinais. stationStart and stationEnd are only passed down, where they bound the
    ''' start row.
    ''' </summary>
    Public Function ExtractData(
                       ByVal oProfile As Autodesk.AECC.Interop.Land.AeccProfile,
                       ByVal stationStart As Double,
                       ByVal stationEnd As Double) As Boolean
        Dim i As Long
        Dim curStation As Double
        Dim indexCount As Long
        Dim numberOfElements As Long
        Dim curVPIIndex As Long
        Dim cPVIs As Autodesk.AECC.Interop.Land.AeccProfilePVIs
        Dim cPVI As Autodesk.AECC.Interop.Land.AeccProfilePVI
        Dim vpiStationIndex As Long
        Dim pointStn As Double
        Dim pointEl As Double
        Dim pointGrade As Double
        Dim found As Boolean
        Dim lastIndex As Double
        Dim nonGeomStation As Double

        Dim oAlignDataArr(3) As Object
        Dim oAlignDataArr2(3) As Object
        Dim profDataArr() As Object

        ' With this handler each failing statement, including an exception raised anywhere in the
        ' called chain, is passed over and the next one runs, so the function returns True
        ' whenever it finishes.
        On Error Resume Next

        indexCount = 0
        ' Example: a profile from 0 to 1000 with g_staInc 10 and 5 PVIs gives 100 + 15 + 1 = 116,
        ' so profDataArr gets indices 0 to 1116.
        numberOfElements = Int((oProfile.EndingStation - oProfile.StartingStation) / g_staInc)
        cPVIs = oProfile.PVIs
        numberOfElements = numberOfElements + (cPVIs.Count * 3) + 1
        ReDim profDataArr(numberOfElements + 1000)

        oAlignDataArr2(2) = 0.0

        ' One row per unit of alignment length, plus one: a length of 1000.4 gives rows 0 to 1000,
        ' and sampled plus geometry rows together must fit in that. The empty strings filled in
        ' below are the labels sampled rows keep in column 2.
        ReDim matrizTodosPontos(Int(oProfile.Alignment.EndingStation - oProfile.Alignment.StartingStation), 10)
        Dim cc As Integer = 0
        Dim dd As Integer = 0
        For cc = 0 To Int(oProfile.Alignment.EndingStation - oProfile.Alignment.StartingStation) - 1
            For dd = 0 To 10
                matrizTodosPontos(cc, dd) = ""
            Next
        Next

        linhaTodosPontos = 0

        Dim auxStationStart As String
        Dim auxStationEnd As String
        Dim varNorte As Double
        Dim varEste As Double
        Dim varPZ As Double

        Dim varSCH As String

        Dim sAlignNotUsed As String
        ' Rounded to two decimals for the on-alignment test and the elevation lookup, e.g.
        ' 1234.567 becomes 1234.57, while inicioAlinhamentoEstaca stores the unrounded station.
        auxStationStart = Format(oProfile.StartingStation, "#0.00")


        Dim sCPVI As String

        ' Only the return value is used; the coordinates written into varEste, varNorte and varPZ
        ' are not read afterwards.
        If oProfile.Alignment.PointLocationEx(CDbl(auxStationStart), 0, 0, varEste, varNorte, varPZ) = AeccAlignmentReturnValue.aeccPointOnAlignment Then
            inicioAlinhamentoEstaca = oProfile.StartingStation
            inicioAlinhamentoElevacao = oProfile.ElevationAt(CDbl(auxStationStart))
        End If

        If oProfile.Alignment.PointLocationEx(oProfile.EndingStation, 0, 0, varEste, varNorte, varPZ) = AeccAlignmentReturnValue.aeccPointOnAlignment Then
            fimAlinhamentoEstaca = oProfile.EndingStation
            fimAlinhamentoElevacao = oProfile.ElevationAt(oProfile.EndingStation)
        End If

        lastIndex = indexCount - 1
        On Error Resume Next


        Dim varQuociente As Double
        ' The quotient goes through a string and then Double.Parse, and Int truncates it. Example
        ' with an increment of 20: a quotient of 61.2 or 61.7 gives 61 and sampling starts at 1240.
        varQuociente = Double.Parse(Util.pegaInteiro(oProfile.StartingStation) / oProfile.Alignment.StationIndexIncrement)
        Dim varParteInteira As Integer = Int(varQuociente)

        Dim varEstacaInicial As Double
        ' Sampling begins one increment past the truncated quotient, so a start already on a
        ' multiple is not sampled: start 1240 with increment 20 gives 62, and sampling begins at
        ' 1260. The start itself is written as a row by montaDadosFinais.
        varEstacaInicial = Double.Parse((varParteInteira + 1) * oProfile.Alignment.StationIndexIncrement)
        ' Stations step by the increment up to and including EndingStation.
        For pointStn = varEstacaInicial To oProfile.EndingStation Step oProfile.Alignment.StationIndexIncrement


            found = False
            For i = 0 To lastIndex
                If profDataArr(i)(0) = pointStn Then
                    found = True
                    i = lastIndex
                End If

            Next
            If found = False Then
                ' Sampled rows get station and elevation only; column 2 keeps its empty string, so
                ' their final label is the station text followed by a space.
                matrizTodosPontos(linhaTodosPontos, 0) = pointStn
                matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(pointStn)

                linhaTodosPontos = linhaTodosPontos + 1

                ' The same array object is stored in every profDataArr slot filled here, and each
                ' pass overwrites its values.
                oAlignDataArr2(0) = pointStn
                oAlignDataArr2(1) = oProfile.ElevationAt(pointStn)
                oAlignDataArr2(2) = 0.0
                oAlignDataArr2(3) = Nothing

                profDataArr(indexCount) = oAlignDataArr2

                indexCount = indexCount + 1
            End If

        Next pointStn

        ' Continues the chain; its Boolean result is not checked.
        ExtractDataPontosNotaveis(oProfile, stationStart, stationEnd)

        ExtractData = True


    End Function

    ''' <summary>
    ''' Maps the drawing's ambient distance unit to "Feet" or "Meters"; any other unit gives an
    ''' empty string.
    ''' </summary>
    Private Function GetUnitStr() As String

        Dim settings As Autodesk.AECC.Interop.Land.AeccSettingsDistance
        Dim sRes As String
        Dim oUnit As Object

        sRes = ""

        oUnit = DLLC3DDLLCommands.g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit

        If oUnit = AeccCoordinateUnitType.aeccDistUnitTypeFeet Then
            sRes = "Feet"
        ElseIf oUnit = AeccCoordinateUnitType.aeccDistUnitTypeMeters Then
            sRes = "Meters"
        End If


        GetUnitStr = sRes

    End Function

    ''' <summary>
    ''' Appends a labelled row for each alignment geometry point whose station lies within the
    ''' profile start and end, inclusive, and counts curve and spiral ends so montaDadosFinais can
    ''' tell whether the range opens or closes inside an element. PCC, PCR and PI rows are added
    ''' without being counted. It must run after ExtractData has reset matrizTodosPontos and filled
    ''' the sampled rows, since it appends at linhaTodosPontos and may retag row 0.
    ''' </summary>
    Public Function ExtractDataPontosNotaveis(ByVal oProfile As Autodesk.AECC.Interop.Land.AeccProfile, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean

        Dim oStations As AeccAlignmentStations
        Dim oStation As AeccAlignmentStation
        Dim oSettingsStation As AeccSettingsStation


        oStations = oProfile.Alignment.GetStations

        oSettingsStation = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(oStations.Count)


        ' The counters and the start flag are module state, so they are cleared here before
        ' counting.
        controlePC = 0
        controlePT = 0

        controleTE = 0
        controleET = 0

        controleCE = 0
        controleEC = 0

        inicioAlinhamentoInsere = ""

        For Each oStation In oStations
            If oStation.Station >= oProfile.StartingStation And
               oStation.Station <= oProfile.EndingStation Then

                ' Each station has a single GeometryPointType, so at most one of the following
                ' blocks appends a row for it.
                If oStation.GeometryPointType = AeccGeometryPointType.aeccPCC Then

                    matrizTodosPontos(linhaTodosPontos, 0) = oStation.Station
                    matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(oStation.Station)

                    matrizTodosPontos(linhaTodosPontos, 2) = "PCC"
                    linhaTodosPontos = linhaTodosPontos + 1

                End If

                If oStation.GeometryPointType = AeccGeometryPointType.aeccPCR Then

                    matrizTodosPontos(linhaTodosPontos, 0) = oStation.Station
                    matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(oStation.Station)

                    matrizTodosPontos(linhaTodosPontos, 2) = "PCR"
                    linhaTodosPontos = linhaTodosPontos + 1

                End If

                If oStation.GeometryPointType = AeccGeometryPointType.aeccPT Then


                    matrizTodosPontos(linhaTodosPontos, 0) = oStation.Station
                    matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(oStation.Station)

                    matrizTodosPontos(linhaTodosPontos, 2) = "PT"
                    linhaTodosPontos = linhaTodosPontos + 1

                    ' Counted before the test below, so the first PT in range compares as 1.
                    controlePT = controlePT + 1

                    ' A PT counted before any PC in range, and not ending an arc entered from a
                    ' spiral (EC), means the curve began before the profile
                    ' start. Only the first such PT acts. If the profile start lies before row
                    ' 0, the PC label is kept for the start row; otherwise row 0 itself is tagged
                    ' PC. controlePC is raised so the counts balance again. Rounding to 3 decimals
                    ' keeps float noise from deciding the comparison.
                    If controlePT > controlePC + controleEC - controleCE Then
                        ' Example: a first PT in range with PC 0, EC 1 and CE 0 gives 1 > 0 + 1 -
                        ' 0, which is false, so nothing changes; with EC 0 the test is 1 > 0 and
                        ' acts.
                        If controlePT = 1 Then


                            ' Row 0 is still the first sampled station here, since sorting comes
                            ' later: a start of 1234.5 against row 0 at 1240 sets the flag instead
                            ' of tagging row 0.
                            If Math.Round(Convert.ToDouble(inicioAlinhamentoEstaca), 3, MidpointRounding.AwayFromZero) < Math.Round(Convert.ToDouble(matrizTodosPontos(0, 0)), 3, MidpointRounding.AwayFromZero) Then
                                inicioAlinhamentoInsere = "PC"
                            Else
                                matrizTodosPontos(0, 2) = "PC"
                            End If
                            ' With controlePC raised, the PC-versus-PT mark tests in
                            ' montaDadosFinais treat this curve as both opened and closed, so the
                            ' start mark comes from inicioAlinhamentoInsere or from row 0's label.
                            controlePC = controlePC + 1

                        End If
                    End If
                End If

                If oStation.GeometryPointType = AeccGeometryPointType.aeccPC Then

                    matrizTodosPontos(linhaTodosPontos, 0) = oStation.Station
                    matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(oStation.Station)

                    matrizTodosPontos(linhaTodosPontos, 2) = "PC"
                    linhaTodosPontos = linhaTodosPontos + 1

                    controlePC = controlePC + 1

                End If
                If oStation.GeometryPointType = AeccGeometryPointType.aeccTE Then

                    matrizTodosPontos(linhaTodosPontos, 0) = oStation.Station
                    matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(oStation.Station)

                    matrizTodosPontos(linhaTodosPontos, 2) = "TE"
                    linhaTodosPontos = linhaTodosPontos + 1

                    controleTE = controleTE + 1
                End If
                If oStation.GeometryPointType = AeccGeometryPointType.aeccET Then

                    matrizTodosPontos(linhaTodosPontos, 0) = oStation.Station
                    matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(oStation.Station)

                    matrizTodosPontos(linhaTodosPontos, 2) = "ET"
                    linhaTodosPontos = linhaTodosPontos + 1

                    controleET = controleET + 1
                End If

                If oStation.GeometryPointType = AeccGeometryPointType.aeccCE Then

                    matrizTodosPontos(linhaTodosPontos, 0) = oStation.Station
                    matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(oStation.Station)

                    matrizTodosPontos(linhaTodosPontos, 2) = "CE"
                    linhaTodosPontos = linhaTodosPontos + 1

                    controleCE = controleCE + 1
                End If

                If oStation.GeometryPointType = AeccGeometryPointType.aeccEC Then

                    matrizTodosPontos(linhaTodosPontos, 0) = oStation.Station
                    matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(oStation.Station)

                    matrizTodosPontos(linhaTodosPontos, 2) = "EC"
                    linhaTodosPontos = linhaTodosPontos + 1
                    controleEC = controleEC + 1

                End If
                If oStation.GeometryPointType = AeccGeometryPointType.aeccPI Then

                    matrizTodosPontos(linhaTodosPontos, 0) = oStation.Station
                    matrizTodosPontos(linhaTodosPontos, 1) = oProfile.ElevationAt(oStation.Station)

                    matrizTodosPontos(linhaTodosPontos, 2) = "PI"
                    linhaTodosPontos = linhaTodosPontos + 1

                End If
            End If
        Next


        ' Continues the chain with sorting.
        organizaTodosPontos(oProfile, stationStart, stationEnd)

    End Function

    ''' <summary>
    ''' Bubble sort of rows 0 to linhaTodosPontos - 1 by the station in column 0, ascending. Rows
    ''' swap only when strictly greater, so equal stations keep their order, such as a sampled
    ''' station and a PC at the same station. Columns 3 to 6 and 10 do not move with their rows.
    ''' Then montaDadosFinais is called.
    ''' </summary>
    Public Sub organizaTodosPontos(ByVal oProfile As Autodesk.AECC.Interop.Land.AeccProfile, ByVal stationStart As Double, ByVal stationEnd As Double)
        Dim linhaLimite As Integer
        Dim linhaAtual As Integer

        ' Each outer pass bubbles the largest remaining station up to linhaLimite, so the unsorted
        ' part shrinks by one row.
        For linhaLimite = linhaTodosPontos - 1 To 1 Step -1
            For linhaAtual = 0 To (linhaLimite - 1)
                Dim varEstaca As String
                Dim varElevacao As String
                Dim varNota As String
                Dim varRaio As String
                Dim varRamo As String
                Dim varComprimento As String


                Dim varEstaca2 As Double
                Dim auxPasso As Double
                If Convert.ToDouble(matrizTodosPontos(linhaAtual, 0)) > Convert.ToDouble(matrizTodosPontos(linhaAtual + 1, 0)) Then
                    varEstaca = matrizTodosPontos(linhaAtual, 0)
                    varElevacao = matrizTodosPontos(linhaAtual, 1)
                    varNota = matrizTodosPontos(linhaAtual, 2)
                    varRaio = matrizTodosPontos(linhaAtual, 7)
                    varRamo = matrizTodosPontos(linhaAtual, 8)
                    varComprimento = matrizTodosPontos(linhaAtual, 9)

                    matrizTodosPontos(linhaAtual, 0) = matrizTodosPontos(linhaAtual + 1, 0)
                    matrizTodosPontos(linhaAtual, 1) = matrizTodosPontos(linhaAtual + 1, 1)
                    matrizTodosPontos(linhaAtual, 2) = matrizTodosPontos(linhaAtual + 1, 2)
                    matrizTodosPontos(linhaAtual, 7) = matrizTodosPontos(linhaAtual + 1, 7)
                    matrizTodosPontos(linhaAtual, 8) = matrizTodosPontos(linhaAtual + 1, 8)
                    matrizTodosPontos(linhaAtual, 9) = matrizTodosPontos(linhaAtual + 1, 9)

                    matrizTodosPontos(linhaAtual + 1, 0) = varEstaca
                    matrizTodosPontos(linhaAtual + 1, 1) = varElevacao
                    matrizTodosPontos(linhaAtual + 1, 2) = varNota
                    matrizTodosPontos(linhaAtual + 1, 7) = varRaio
                    matrizTodosPontos(linhaAtual + 1, 8) = varRamo
                    matrizTodosPontos(linhaAtual + 1, 9) = varComprimento

                End If
            Next

        Next

        montaDadosFinais(oProfile, stationStart, stationEnd)

    End Sub
    ''' <summary>
    ''' Turns the sorted rows into display rows: an optional start row, then each sorted row except
    ''' PIs suppressed inside curves and spirals, then an optional end row. Labels join the station
    ''' text from Util.formataEstacaExibeVerticalPorEstaca with the point label, both passed through
    ''' the rplDe to rplPara replacement.
    ''' </summary>
    Public Sub montaDadosFinais(ByVal oProfile As Autodesk.AECC.Interop.Land.AeccProfile, ByVal stationStart As Double, ByVal stationEnd As Double)

        Dim linhaDadosTemp As Integer
        Dim linhaOrigem As Integer
        Dim auxCR As Integer

        linhaDadosTemp = 0

        ' Rows are indexed 0 to linhaTodosPontos + 300 and columns 0 to 5.
        ReDim matrizDadosFinais(linhaTodosPontos + 300, 5)
        linhaDadosFinais = 0

        auxCR = 0
        Dim marcaExtremo As String

        ' More ends than starts in range means the section opens inside an element. If several
        ' hold, the later test wins, so CE beats TE and TE beats PC. If none holds, marcaExtremo
        ' stays Nothing and adds nothing to the label.
        If controlePC < controlePT Then
            marcaExtremo = "PC"
        End If

        If controleTE < controleET Then
            marcaExtremo = "TE"
        End If

        If controleCE < controleEC Then
            marcaExtremo = "CE"
        End If

        ' A curve found open at a start lying before the first sampled station was counted as
        ' closed (controlePC raised); the start row still carries its PC.
        If inicioAlinhamentoInsere = "PC" Then
            marcaExtremo = "PC"
        End If

        Dim passo As Integer
        Dim inserePI As Boolean
        inserePI = True

        ' When inserePI is False, PI rows are left out until the first PT or ET row, so PIs
        ' inside an open curve or spiral are hidden.
        If marcaExtremo = "PC" Or marcaExtremo = "TE" Or inicioAlinhamentoInsere = "PC" Or inicioAlinhamentoInsere = "TE" Then
            inserePI = False
        End If


        ' The start row is written only when the profile start lies before the first sorted row
        ' and inside stationStart to stationEnd.
        If Convert.ToDouble(inicioAlinhamentoEstaca) < CDbl(matrizTodosPontos(0, 0)) Then
            If CDbl(inicioAlinhamentoEstaca) >= stationStart And CDbl(inicioAlinhamentoEstaca) <= stationEnd Then
                matrizDadosFinais(0, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Convert.ToDouble(inicioAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & marcaExtremo
                matrizDadosFinais(0, 1) = Convert.ToDouble(inicioAlinhamentoElevacao)
                linhaDadosFinais = linhaDadosFinais + 1
            End If
        End If


        ' Keeps the pass count equal to the filled row count: with 5 rows and no start row, index
        ' 5 holds no station, the bound drops to 4 and passo runs 0 to 4. With a start row, index
        ' 4 is filled and passo runs 1 to 5. Either way 5 rows are read, and the lowered value
        ' stays in the shared linhaTodosPontos.
        If matrizTodosPontos(linhaTodosPontos - linhaDadosFinais, 0) = Nothing Then
            linhaTodosPontos = linhaTodosPontos - 1
        End If

        linhaOrigem = 0

        linhaDadosTemp = linhaDadosFinais
        ' Every branch below advances linhaOrigem, so each pass reads the next sorted row.
        ' linhaDadosTemp advances only when a row is written, so matrizDadosFinais has no gaps.
        For passo = linhaDadosFinais To linhaTodosPontos
            ' A PC or TE row turns PI output off and a PT or ET row turns it back on; the row
            ' itself is still written by the branches below.
            If matrizTodosPontos(linhaOrigem, 2) = "PC" Or matrizTodosPontos(linhaOrigem, 2) = "TE" Then
                inserePI = False
            ElseIf matrizTodosPontos(linhaOrigem, 2) = "PT" Or matrizTodosPontos(linhaOrigem, 2) = "ET" Then
                inserePI = True
            End If

            If matrizTodosPontos(linhaOrigem, 2) = "PI" And inserePI = True Then
                matrizDadosFinais(linhaDadosTemp, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(linhaOrigem, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & matrizTodosPontos(linhaOrigem, 2).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)

                matrizDadosFinais(linhaDadosTemp, 1) = CDbl(matrizTodosPontos(linhaOrigem, 1))
                linhaDadosFinais = linhaDadosFinais + 1

                linhaOrigem = linhaOrigem + 1
                linhaDadosTemp = linhaDadosTemp + 1
            ElseIf matrizTodosPontos(linhaOrigem, 2) <> "PI" Then
                matrizDadosFinais(linhaDadosTemp, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(linhaOrigem, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & matrizTodosPontos(linhaOrigem, 2).ToString.Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)

                matrizDadosFinais(linhaDadosTemp, 1) = CDbl(matrizTodosPontos(linhaOrigem, 1))
                linhaDadosFinais = linhaDadosFinais + 1

                linhaOrigem = linhaOrigem + 1
                linhaDadosTemp = linhaDadosTemp + 1
            ElseIf matrizTodosPontos(linhaOrigem, 2) = "PI" And inserePI = False Then
                linhaOrigem = linhaOrigem + 1
            End If

        Next


        ' End mark: more starts than ends in range means the section closes inside an element. As
        ' at the start, a later test overrides an earlier one, and when none holds the label ends
        ' with a bare space.
        marcaExtremo = ""
        If controlePC > controlePT Then
            marcaExtremo = "PT"
        End If

        If controleTE > controleET Then
            marcaExtremo = "ET"
        End If

        If controleCE > controleEC Then
            marcaExtremo = "EC"
        End If

        ' The end row uses GetStationStringWithEquations for its label, not the Util formatter
        ' used for the other rows. It is written only when the end lies past the last sorted row.
        If fimAlinhamentoEstaca > matrizTodosPontos(linhaOrigem - 1, 0) Then
            matrizDadosFinais(linhaDadosTemp, 0) = oProfile.Alignment.GetStationStringWithEquations(Convert.ToDouble(fimAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & marcaExtremo
            matrizDadosFinais(linhaDadosTemp, 1) = CDbl(fimAlinhamentoElevacao)
            linhaDadosTemp = linhaDadosTemp + 1

        End If
        ' The final count includes the start and end rows; the loop's own increments of
        ' linhaDadosFinais are replaced by this value.
        linhaDadosFinais = linhaDadosTemp

    End Sub
    Public Sub montaDadosFinaisCopia(ByVal oProfile As Autodesk.AECC.Interop.Land.AeccProfile, ByVal stationStart As Double, ByVal stationEnd As Double)

        Dim linhaDadosTemp As Integer
        Dim linhaOrigem As Integer
        Dim auxCR As Integer

        linhaDadosTemp = 0

        ReDim matrizDadosFinais(linhaTodosPontos + 300, 5)
        linhaDadosFinais = 0

        auxCR = 0
        Dim marcaExtremo As String

        If controlePC < controlePT Then
            marcaExtremo = "PC"
        End If

        If controleTE < controleET Then
            marcaExtremo = "TE"
        End If

        If controleCE < controleEC Then
            marcaExtremo = "CE"
        End If

        Dim passo As Integer
        Dim inserePI As Boolean
        inserePI = True

        If marcaExtremo = "PC" Or marcaExtremo = "TE" Or inicioAlinhamentoInsere = "PC" Or inicioAlinhamentoInsere = "TE" Then
            inserePI = False
        End If

        If Convert.ToDouble(inicioAlinhamentoEstaca) < CDbl(matrizTodosPontos(0, 0)) Then
            If CDbl(inicioAlinhamentoEstaca) >= stationStart And CDbl(inicioAlinhamentoEstaca) <= stationEnd Then
                matrizDadosFinais(0, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(inicioAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & marcaExtremo
                matrizDadosFinais(0, 1) = Convert.ToDouble(inicioAlinhamentoElevacao)
                linhaDadosFinais = linhaDadosFinais + 1
            End If
        End If


        If matrizTodosPontos(linhaTodosPontos - linhaDadosFinais, 0) = Nothing Then
            linhaTodosPontos = linhaTodosPontos - 1
        End If

        linhaOrigem = 0

        linhaDadosTemp = linhaDadosFinais
        For passo = linhaDadosFinais To linhaTodosPontos
            If matrizTodosPontos(linhaOrigem, 2) = "PC" Or matrizTodosPontos(linhaOrigem, 2) = "TE" Then
                inserePI = False
            ElseIf matrizTodosPontos(linhaOrigem, 2) = "PT" Or matrizTodosPontos(linhaOrigem, 2) = "ET" Then
                inserePI = True
            End If

            If matrizTodosPontos(linhaOrigem, 2) = "PI" And inserePI = True Then
                matrizDadosFinais(linhaDadosTemp, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(linhaOrigem, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & matrizTodosPontos(linhaOrigem, 2).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)

                matrizDadosFinais(linhaDadosTemp, 1) = CDbl(matrizTodosPontos(linhaOrigem, 1))
                linhaDadosFinais = linhaDadosFinais + 1

                linhaOrigem = linhaOrigem + 1
                linhaDadosTemp = linhaDadosTemp + 1
            ElseIf matrizTodosPontos(linhaOrigem, 2) <> "PI" Then
                matrizDadosFinais(linhaDadosTemp, 0) = Util.formataEstacaExibeVerticalPorEstaca(oProfile.Alignment, Val(matrizTodosPontos(linhaOrigem, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & matrizTodosPontos(linhaOrigem, 2).ToString.Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)

                matrizDadosFinais(linhaDadosTemp, 1) = CDbl(matrizTodosPontos(linhaOrigem, 1))
                linhaDadosFinais = linhaDadosFinais + 1

                linhaOrigem = linhaOrigem + 1
                linhaDadosTemp = linhaDadosTemp + 1
            ElseIf matrizTodosPontos(linhaOrigem, 2) = "PI" And inserePI = False Then
                linhaOrigem = linhaOrigem + 1
            End If

        Next


        marcaExtremo = ""
        If controlePC > controlePT Then
            marcaExtremo = "PT"
        End If

        If controleTE > controleET Then
            marcaExtremo = "ET"
        End If

        If controleCE > controleEC Then
            marcaExtremo = "EC"
        End If

        If fimAlinhamentoEstaca > matrizTodosPontos(linhaDadosTemp, 0) Then
            matrizDadosFinais(linhaDadosTemp, 0) = oProfile.Alignment.GetStationStringWithEquations(Val(fimAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara) & " " & marcaExtremo
            matrizDadosFinais(linhaDadosTemp, 1) = CDbl(fimAlinhamentoElevacao)
            linhaDadosTemp = linhaDadosTemp + 1

        End If
        linhaDadosFinais = linhaDadosTemp
    End Sub


End Module
End Namespace

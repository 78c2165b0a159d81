' Builds a per-station table of an alignment's horizontal geometry: station text with a geometry
' tag, northing and easting. ExtractDataPI is the entry point. It records the start and end points
' and fills matrizTodosPontos with a point at each station increment inside the requested range.
' Control then passes down a fixed chain: ExtractDataPontosNotaveis appends tagged geometry points
' and counts them, organizaTodosPontos sorts by station, and montaDadosFinais writes
' matrizDadosFinais with extra start and end rows. The stages share module-level arrays, row
' counters and tag counters instead of parameters, so each stage assumes the earlier ones have
' just run on the same alignment. Three helpers format numbers with the alignment's ambient
' settings.
Option Explicit On
Option Strict Off

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Imports C3DDLL.C3DDLL
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiRoadway

Namespace C3DDLL
Public Module DataExtractorHorizontalPorEstaca

    Private g_oAlignDataArr2() As Object

    ''' <summary>
    ''' Final output read after montaDadosFinais. Column 0 holds the formatted station plus a space
    ''' and a tag, column 1 the northing and column 2 the easting. linhaDadosFinais is the number of
    ''' rows written.
    ''' </summary>
    Public matrizDadosFinais(,) As Object
    Public linhaDadosFinais As Integer

    ''' <summary>
    ''' Start and end stations and coordinates, stored as text by ExtractDataPI and converted back
    ''' to Double by montaDadosFinais. inicioAlinhamentoInsere is the tag printed on the start row.
    ''' </summary>
    Public inicioAlinhamentoEstaca As String
    Public inicioAlinhamentoNorte As String
    Public inicioAlinhamentoEste As String
    Public inicioAlinhamentoInsere As String

    Public fimAlinhamentoEstaca As String
    Public fimAlinhamentoNorte As String
    Public fimAlinhamentoEste As String
    Public fimAlinhamentoInsere As String

    ''' <summary>
    ''' Counts of each tagged geometry point, set by ExtractDataPontosNotaveis. montaDadosFinais
    ''' compares them in pairs to tell whether the listing begins or ends inside a curve or spiral.
    ''' controlePC is also raised once by the first-PT rule.
    ''' </summary>
    Public controlePC As Integer
    Public controlePT As Integer
    Public controleTE As Integer
    Public controleET As Integer
    Public controleCE As Integer
    Public controleEC As Integer
    ''' <summary>
    ''' Working table, one row per point, unsorted until organizaTodosPontos runs. Columns are
    ''' station, northing, easting and tag; the tag is an empty string for increment rows.
    ''' linhaTodosPontos is the next free row.
    ''' </summary>
    Public matrizTodosPontos(,) As Object
    Public linhaTodosPontos As Integer

    Public matrizPontosPI() As Object
    Public linhaPontosPI As Integer


    Public g_staInc As Double

    Public Const nLengthValueIndex As Integer = 3
    Public Const nDirectionIndex2 As Integer = 4

    Public Const nLastIndex2 As Integer = 4

    Public Const nStationIndex As Integer = 0
    Public Const nNorthingIndex As Integer = 1
    Public Const nEastingIndex As Integer = 2
    Public Const nDirectionIndex As Integer = 3

    Public Const nLastIndex As Integer = 3


    ''' <summary>
    ''' Passes the coordinate setting's unit, precision, rounding and sign from the alignment
    ''' ambient settings to Formata.FormatDistance, so the text follows the drawing's settings
    ''' rather than a fixed format.
    ''' </summary>
    Public Function FormatCoordSettings(ByVal dDis As Double) As String
        Dim oCoordSettings As AeccSettingsCoordinate
        oCoordSettings = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.CoordinateSettings
        Dim sDis As String
        sDis = Formata.FormatDistance(dDis, oCoordSettings.Unit.Value, oCoordSettings.Precision.Value _
                                 , oCoordSettings.Rounding.Value, oCoordSettings.Sign.Value, True)
        Return sDis
    End Function

    ''' <summary>
    ''' Same as FormatCoordSettings, but reads the ambient distance settings instead of the
    ''' coordinate settings.
    ''' </summary>
    Public Function FormatDistSettings(ByVal dDis As Double) As String
        Dim oDistSettings As AeccSettingsDistance
        oDistSettings = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DistanceSettings
        Dim sDis As String
        sDis = Formata.FormatDistance(dDis, oDistSettings.Unit.Value, oDistSettings.Precision.Value _
                             , oDistSettings.Rounding.Value, oDistSettings.Sign.Value, True)
        Return sDis
    End Function

    ''' <summary>
    ''' Passes every ambient direction setting, including format, capitalization and bearing
    ''' quadrant, through to Formata.FormatDirection.
    ''' </summary>
    Public Function FormatDirSettings(ByVal dDirection As Double) As String
        Dim oDirSettings As AeccSettingsDirection
        oDirSettings = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DirectionSettings
        Dim sDir As String
        sDir = Formata.FormatDirection(dDirection, oDirSettings.Unit.Value, oDirSettings.Precision.Value, oDirSettings.Rounding.Value _
                      , oDirSettings.Format.Value, oDirSettings.Direction.Value, oDirSettings.Capitalization.Value _
                      , oDirSettings.Sign.Value, oDirSettings.MeasurementType.Value, oDirSettings.BearingQuadrant.Value)
        Return sDir
    End Function

    ''' <summary>
    ''' Runs the whole pipeline. stationStart and stationEnd limit only the increment rows written
    ''' here; the start and end points are always read.
    ''' </summary>
    Public Sub ExtractDataPI(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double)
        Dim oMatrixData(4) As Object

        Dim oAlignmentStations As AeccAlignmentStations
        oAlignmentStations = oAlignment.GetStations(AeccStationType.aeccGeometryPoint, 0.0, 0.0)

        Dim oStationSetting As AeccSettingsStation
        oStationSetting = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(oAlignmentStations.Count)

        Dim navigate As Double
        Dim status As AeccAlignmentReturnValue
        Dim North, East, Elev As Double

        navigate = oAlignment.StartingStation

        ' A zero offset and elevation put the point on the alignment itself. If the status is not
        ' on-alignment, the start fields keep whatever an earlier call left in them, and the same
        ' holds for the end fields below.
        status = oAlignment.PointLocationEx(navigate, 0.0, 0.0, East, North, Elev)
        If (status = AeccAlignmentReturnValue.aeccPointOnAlignment) Then
            inicioAlinhamentoEstaca = CStr(oAlignment.StartingStation)
            inicioAlinhamentoNorte = CStr(North)
            inicioAlinhamentoEste = CStr(East)
        End If

        navigate = oAlignment.EndingStation
        status = oAlignment.PointLocationEx(navigate, 0.0, 0.0, East, North, Elev)
        If (status = AeccAlignmentReturnValue.aeccPointOnAlignment) Then
            fimAlinhamentoEstaca = CStr(oAlignment.EndingStation)
            fimAlinhamentoNorte = CStr(North)
            fimAlinhamentoEste = CStr(East)
        End If

        ' ReDim bounds are inclusive, so this gives Int(length)+1 rows of six columns. For
        ' example, a start of 0 and an end of 1000.5 give 1001 rows, shared by the increment rows
        ' and the geometry rows appended later.
        ReDim matrizTodosPontos(Int(oAlignment.EndingStation - oAlignment.StartingStation), 5)
        linhaTodosPontos = 0

        ' The first station is the multiple of StationIndexIncrement at or below StartingStation +
        ' StationIndexIncrement. For example, start 0 with increment 10 gives 10 * Int(10 / 10) =
        ' 10, so the start itself is skipped here and is added as its own row by montaDadosFinais.
        For navigate = oAlignment.StationIndexIncrement * Int((oAlignment.StartingStation + oAlignment.StationIndexIncrement) / oAlignment.StationIndexIncrement) To oAlignment.EndingStation Step oAlignment.StationIndexIncrement

            ' Both bounds are inclusive, so an increment landing exactly on stationStart or
            ' stationEnd is kept.
            If (navigate >= stationStart And navigate <= stationEnd) Then
                status = oAlignment.PointLocationEx(navigate, 0.0, 0.0, East, North, Elev)
                If (status = AeccAlignmentReturnValue.aeccPointOnAlignment) Then
                    matrizTodosPontos(linhaTodosPontos, 0) = navigate
                    matrizTodosPontos(linhaTodosPontos, 1) = North
                    matrizTodosPontos(linhaTodosPontos, 2) = East
                    matrizTodosPontos(linhaTodosPontos, 3) = ""
                    linhaTodosPontos = linhaTodosPontos + 1
                End If
            End If

        Next

        ' linhaTodosPontos is not reset before this call, so the geometry rows are appended after
        ' the increment rows.
        ExtractDataPontosNotaveis(oAlignment, stationStart, stationEnd)
    End Sub

    ''' <summary>
    ''' Returns "Feet" or "Meters" from the drawing-level distance unit, and an empty string for any
    ''' other unit.
    ''' </summary>
    Private Function GetUnitStr() As String

        Dim tempuStr As String = ""
        Dim tempAeccDistanceUnitType As Object

        tempAeccDistanceUnitType = g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit
        If tempAeccDistanceUnitType = AeccCoordinateUnitType.aeccDistUnitTypeFeet Then
            tempuStr = "Feet"
        ElseIf tempAeccDistanceUnitType = AeccCoordinateUnitType.aeccDistUnitTypeMeters Then
            tempuStr = "Meters"
        End If

        GetUnitStr = tempuStr

    End Function

    ''' <summary>
    ''' Appends one row for each geometry point of the alignment, tagged by type. The station range
    ''' is not applied here, so points outside stationStart..stationEnd are listed too. Only PT, PC,
    ''' TE, ET, CE and EC update counters.
    ''' </summary>
    Public Sub ExtractDataPontosNotaveis(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double)

        Dim oMatrixData(4) As Object

        Dim oAlignmentStations As AeccAlignmentStations
        oAlignmentStations = oAlignment.GetStations(AeccStationType.aeccGeometryPoint, 0.0, 0.0)

        Dim oStationSetting As AeccSettingsStation
        oStationSetting = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(oAlignmentStations.Count)

        ' The counters are zeroed on each call so that a second run does not add to the first.
        ' montaDadosFinais relies on them holding only this alignment's counts.
        controlePC = 0
        controlePT = 0
        controleTE = 0
        controleET = 0
        controleCE = 0
        controleEC = 0

        ' Cleared so the start row carries no tag unless the first-PT rule below sets it to PC.
        inicioAlinhamentoInsere = ""


        ' Each station has a single GeometryPointType, so at most one of the If blocks below
        ' matches it.
        For Each oAlignmentStation As AeccAlignmentStation In oAlignmentStations


            If oAlignmentStation.GeometryPointType = AeccGeometryPointType.aeccPCC Then
                matrizTodosPontos(linhaTodosPontos, 0) = oAlignmentStation.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAlignmentStation.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAlignmentStation.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PCC"
                linhaTodosPontos = linhaTodosPontos + 1
            End If

            If oAlignmentStation.GeometryPointType = AeccGeometryPointType.aeccPCR Then
                matrizTodosPontos(linhaTodosPontos, 0) = oAlignmentStation.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAlignmentStation.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAlignmentStation.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PCR"
                linhaTodosPontos = linhaTodosPontos + 1
            End If

            If oAlignmentStation.GeometryPointType = AeccGeometryPointType.aeccPT Then
                matrizTodosPontos(linhaTodosPontos, 0) = oAlignmentStation.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAlignmentStation.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAlignmentStation.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PT"
                linhaTodosPontos = linhaTodosPontos + 1
                controlePT = controlePT + 1
                formataEstacaExibeHorizontalPorEstaca(oAlignment, oAlignmentStation.Station)

                oAlignment.GetStationStringWithEquations(oAlignmentStation.Station)


                ' A PT counted before any PC, and not ending an arc entered from a spiral (EC),
                ' means the curve was already open at the first row. If
                ' the alignment start is lower, rounded to 3 decimals, the start row will carry
                ' the PC tag. Otherwise row 0 is relabelled PC. This happens only on the first PT.
                If controlePT > controlePC + controleEC - controleCE Then
                    If controlePT = 1 Then
                        ' Rows are not sorted yet, so row 0 is the first increment row written by
                        ' ExtractDataPI, or the first geometry row if no increment fell in range.
                        If CDbl(Format(Convert.ToDouble(inicioAlinhamentoEstaca), "0.000")) < CDbl(Format(Convert.ToDouble(matrizTodosPontos(0, 0)), "0.000")) Then
                            inicioAlinhamentoInsere = "PC"
                        Else
                            matrizTodosPontos(0, 3) = "PC"
                        End If
                        controlePC = controlePC + 1
                    End If
                End If

            End If

            If oAlignmentStation.GeometryPointType = AeccGeometryPointType.aeccPC Then

                matrizTodosPontos(linhaTodosPontos, 0) = oAlignmentStation.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAlignmentStation.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAlignmentStation.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PC"
                linhaTodosPontos = linhaTodosPontos + 1

                controlePC = controlePC + 1
                formataEstacaExibeHorizontalPorEstaca(oAlignment, oAlignmentStation.Station)
                oAlignment.GetStationStringWithEquations(oAlignmentStation.Station)

            End If

            If oAlignmentStation.GeometryPointType = AeccGeometryPointType.aeccTE Then
                matrizTodosPontos(linhaTodosPontos, 0) = oAlignmentStation.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAlignmentStation.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAlignmentStation.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "TE"
                linhaTodosPontos = linhaTodosPontos + 1
                controleTE = controleTE + 1

            End If

            If oAlignmentStation.GeometryPointType = AeccGeometryPointType.aeccET Then
                matrizTodosPontos(linhaTodosPontos, 0) = oAlignmentStation.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAlignmentStation.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAlignmentStation.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "ET"
                linhaTodosPontos = linhaTodosPontos + 1
                controleET = controleET + 1
            End If

            If oAlignmentStation.GeometryPointType = AeccGeometryPointType.aeccCE Then
                matrizTodosPontos(linhaTodosPontos, 0) = oAlignmentStation.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAlignmentStation.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAlignmentStation.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "CE"
                linhaTodosPontos = linhaTodosPontos + 1
                controleCE = controleCE + 1
            End If

            If oAlignmentStation.GeometryPointType = AeccGeometryPointType.aeccEC Then
                matrizTodosPontos(linhaTodosPontos, 0) = oAlignmentStation.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAlignmentStation.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAlignmentStation.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "EC"
                linhaTodosPontos = linhaTodosPontos + 1
                controleEC = controleEC + 1
            End If

            If oAlignmentStation.GeometryPointType = AeccGeometryPointType.aeccPI Then
                matrizTodosPontos(linhaTodosPontos, 0) = oAlignmentStation.Station
                matrizTodosPontos(linhaTodosPontos, 1) = oAlignmentStation.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = oAlignmentStation.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PI"
                linhaTodosPontos = linhaTodosPontos + 1
            End If

        Next

        ' Sorting happens only after all rows exist, because increment rows and geometry rows
        ' arrive in two separate passes.
        organizaTodosPontos(oAlignment, stationStart, stationEnd)

    End Sub


    ''' <summary>
    ''' This is a bubble sort ascending by station. All four columns are swapped together so
    ''' coordinates and tag stay with their station, and as they are (numbers stay numbers). The
    ''' strict &gt; keeps rows with equal stations in insertion order. With fewer than two rows
    ''' nothing is swapped.
    ''' </summary>
    Public Sub organizaTodosPontos(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double)
        Dim linhaAtual As Integer
        Dim linhaLimite As Integer
        Dim estacaAtual, estacaSeguinte As Double
        Dim estacaTemp, norteTemp, esteTemp, descricaoTemp As Object
        For linhaLimite = linhaTodosPontos - 1 To 1 Step -1
            For linhaAtual = 0 To linhaLimite - 1
                ' Stations are compared as Doubles, so 90 sorts before 100 whatever their text
                ' form.
                estacaAtual = Convert.ToDouble(matrizTodosPontos(linhaAtual, 0)).ToString
                estacaSeguinte = Convert.ToDouble(matrizTodosPontos(linhaAtual + 1, 0)).ToString

                If estacaAtual > estacaSeguinte Then

                    ' Armazena o conteúdo da primeira linha em um vetor temporario

                    estacaTemp = matrizTodosPontos(linhaAtual, 0)
                    norteTemp = matrizTodosPontos(linhaAtual, 1)
                    esteTemp = matrizTodosPontos(linhaAtual, 2)
                    descricaoTemp = matrizTodosPontos(linhaAtual, 3)
                    'Coloca o conteúdo da linha de baixo na linha de cima
                    matrizTodosPontos(linhaAtual, 0) = matrizTodosPontos(linhaAtual + 1, 0)
                    matrizTodosPontos(linhaAtual, 1) = matrizTodosPontos(linhaAtual + 1, 1)
                    matrizTodosPontos(linhaAtual, 2) = matrizTodosPontos(linhaAtual + 1, 2)
                    matrizTodosPontos(linhaAtual, 3) = matrizTodosPontos(linhaAtual + 1, 3)
                    ' Coloca o conteúdo do vetor temporário (linha de cima) na linha de baixo
                    matrizTodosPontos(linhaAtual + 1, 0) = estacaTemp
                    matrizTodosPontos(linhaAtual + 1, 1) = norteTemp
                    matrizTodosPontos(linhaAtual + 1, 2) = esteTemp
                    matrizTodosPontos(linhaAtual + 1, 3) = descricaoTemp

                End If
            Next
        Next

        montaDadosFinais(oAlignment, stationStart, stationEnd)

    End Sub

    ''' <summary>
    ''' Converts the sorted rows into matrizDadosFinais. It adds a start row when the alignment
    ''' start lies before the first sorted row and an end row when the end lies past the last. PI
    ''' rows inside curves are dropped, so linhaDadosFinais can be smaller than the number of sorted
    ''' rows.
    ''' </summary>
    Public Sub montaDadosFinais(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double)

        Dim linhaDestino As Integer = 0
        ' Upper bound linhaTodosPontos+300 gives room for every sorted row plus the start and end
        ' rows.
        ReDim matrizDadosFinais(linhaTodosPontos + 300, 5)
        linhaDadosFinais = 0
        Dim passo As Integer = 0
        Dim marcaExtremo As String = ""
        Dim linhaOrigem As Integer = 0

        ' More closing tags than opening tags means the listing begins inside an element. The
        ' checks run in order, so CE overrides TE and TE overrides PC. For example, controlePC 0
        ' and controlePT 1 give "PC" unless a TE or CE mismatch follows.
        If controlePC < controlePT Then
            marcaExtremo = "PC"
        End If
        If controleTE < controleET Then
            marcaExtremo = "TE"
        End If
        If controleCE < controleEC Then
            marcaExtremo = "CE"
        End If

        Dim inserePI As Boolean = True
        ' When inserePI is False, PI rows are dropped until a PT or ET row closes the open
        ' curve. PI rows are therefore written only on tangents.
        If marcaExtremo = "PC" Or marcaExtremo = "TE" Or inicioAlinhamentoInsere = "PC" Or inicioAlinhamentoInsere = "TE" Then
            inserePI = False
        End If

        ' Both sides are rounded to three decimals, so a start differing from row 0 only past the
        ' third decimal gets no separate row. Its tag is inicioAlinhamentoInsere, which may be
        ' empty.
        If CDbl(Format(Convert.ToDouble(inicioAlinhamentoEstaca), "0.000")) < CDbl(Format(CDbl(matrizTodosPontos(0, 0)), "0.000")) Then
            matrizDadosFinais(0, 0) = formataEstacaExibeHorizontalPorEstaca(oAlignment, Convert.ToDouble(inicioAlinhamentoEstaca)).Replace(rplDe, rplPara) & " " & inicioAlinhamentoInsere
            matrizDadosFinais(0, 1) = Convert.ToDouble(inicioAlinhamentoNorte)
            matrizDadosFinais(0, 2) = Convert.ToDouble(inicioAlinhamentoEste)
            linhaDadosFinais = linhaDadosFinais + 1
        End If

        linhaOrigem = 0
        ' With no start row, the row checked is the first unused one and is empty, so the count
        ' drops by one. With a start row, the checked row is the last filled one. Either way the
        ' loop runs once per sorted row: with 5 rows it runs passo 0 to 4 in the first case and 1
        ' to 5 in the second. linhaTodosPontos itself is changed here.
        If matrizTodosPontos((linhaTodosPontos) - linhaDadosFinais, 0) = Nothing Then
            linhaTodosPontos = linhaTodosPontos - 1
        End If

        linhaDestino = linhaDadosFinais
        ' linhaOrigem reads matrizTodosPontos and linhaDestino writes matrizDadosFinais. A skipped PI
        ' advances linhaOrigem only, so linhaDestino can fall behind linhaOrigem.
        For passo = linhaDadosFinais To linhaTodosPontos
            ' PC and TE close the PI window and PT and ET reopen it. CE, EC, PCC, PCR and
            ' increment rows leave the flag as it is.
            If matrizTodosPontos(linhaOrigem, 3) = "PC" Or matrizTodosPontos(linhaOrigem, 3) = "TE" Then
                inserePI = False
            ElseIf matrizTodosPontos(linhaOrigem, 3) = "PT" Or matrizTodosPontos(linhaOrigem, 3) = "ET" Then
                inserePI = True
            End If

            If matrizTodosPontos(linhaOrigem, 3) = "PI" And inserePI Then
                ' The text is the formatted station, one space, then the tag, with the
                ' rplDe/rplPara substitution applied to both parts. Increment rows have an empty
                ' tag, so their text ends in a space.
                matrizDadosFinais(linhaDestino, 0) = formataEstacaExibeHorizontalPorEstaca(oAlignment, Val(matrizTodosPontos(linhaOrigem, 0))).Replace(rplDe, rplPara) & " " & matrizTodosPontos(linhaOrigem, 3).Replace(rplDe, rplPara)
                matrizDadosFinais(linhaDestino, 1) = CDbl(matrizTodosPontos(linhaOrigem, 1))
                matrizDadosFinais(linhaDestino, 2) = CDbl(matrizTodosPontos(linhaOrigem, 2))
                linhaDadosFinais = linhaDadosFinais + 1
                linhaOrigem = linhaOrigem + 1
                linhaDestino = linhaDestino + 1
            ElseIf (matrizTodosPontos(linhaOrigem, 3) <> "PI") Then
                matrizDadosFinais(linhaDestino, 0) = formataEstacaExibeHorizontalPorEstaca(oAlignment, Val(matrizTodosPontos(linhaOrigem, 0))).Replace(rplDe, rplPara) & " " & matrizTodosPontos(linhaOrigem, 3).Replace(rplDe, rplPara)
                matrizDadosFinais(linhaDestino, 1) = CDbl(matrizTodosPontos(linhaOrigem, 1))
                matrizDadosFinais(linhaDestino, 2) = CDbl(matrizTodosPontos(linhaOrigem, 2))
                linhaDadosFinais = linhaDadosFinais + 1
                linhaOrigem = linhaOrigem + 1
                linhaDestino = linhaDestino + 1
            ElseIf matrizTodosPontos(linhaOrigem, 3) = "PI" And inserePI = False Then
                linhaOrigem = linhaOrigem + 1
            End If


        Next

        marcaExtremo = ""
        ' Mirrors the start check: more opening tags than closing tags means the listing ends
        ' inside an element, and the matching closing tag goes on the end row. EC overrides ET,
        ' which overrides PT.
        If controlePC > controlePT Then
            marcaExtremo = "PT"
        End If
        If controleTE > controleET Then
            marcaExtremo = "ET"
        End If
        If controleCE > controleEC Then
            marcaExtremo = "EC"
        End If

        If marcaExtremo = "PT" Or marcaExtremo = "ET" Then
            inserePI = True
        End If
        ' The end row is written at linhaDestino, the first unused row of the final table, when the
        ' end lies past the last sorted row.
        If fimAlinhamentoEstaca > matrizTodosPontos(linhaOrigem - 1, 0) Then
            matrizDadosFinais(linhaDestino, 0) = formataEstacaExibeHorizontalPorEstaca(oAlignment, Convert.ToDouble(fimAlinhamentoEstaca)).Replace(rplDe, rplPara) & " " & marcaExtremo
            matrizDadosFinais(linhaDestino, 1) = Convert.ToDouble(fimAlinhamentoNorte)
            matrizDadosFinais(linhaDestino, 2) = Convert.ToDouble(fimAlinhamentoEste)
            linhaDadosFinais = linhaDadosFinais + 1
        End If

    End Sub

End Module
End Namespace

' Builds a station-by-station list of points along a Civil 3D alignment, made of round stations at
' the alignment's index increment plus its geometry points (PC, PT, TE, ET, CE, EC, PCC, PCR, PI),
' each with northing and easting. The work runs as a chain started by ExtractDataPI. It records
' the alignment's start and end and the round stations, then calls ExtractDataPontosNotaveis to
' append geometry points, organizaTodosPontos to sort them by station, and montaDadosFinais to
' write labelled rows. The steps share state through module fields: matrizTodosPontos and
' linhaTodosPontos hold the working points, the controle* counters show whether the alignment
' starts or ends inside a curve or spiral, and matrizDadosFinais with linhaDadosFinais hold the
' result. The Format*Settings functions format values with the drawing's alignment ambient
' settings.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand

Imports System.Runtime.CompilerServices
Imports C3DDLL.C3DDLL.Util
Imports C3DDLL.C3DDLL.DLLC3DDLLCommands

Namespace C3DDLL

Public Module DataExtractorHorizontalPorEstaca

    Private g_oAlignDataArr2() As Object
    ''' <summary>
    ''' Result table filled by montaDadosFinais: column 0 is the formatted station followed by a
    ''' space and its tag, column 1 the northing and column 2 the easting; linhaDadosFinais is the
    ''' number of filled rows.
    ''' </summary>
    Public matrizDadosFinais(,) As Object
    Public linhaDadosFinais As Integer
    Public inicioAlinhamentoEstaca As String
    Public inicioAlinhamentoNorte As String
    Public inicioAlinhamentoEste As String
    Public inicioAlinhamentoInsere As String
    Public fimAlinhamentoEstaca As String
    Public fimAlinhamentoNorte As String
    Public fimAlinhamentoEste As String
    Public fimAlinhamentoInsere As String

    ''' <summary>
    ''' Per-type counts of geometry points from the latest ExtractDataPontosNotaveis run;
    ''' montaDadosFinais compares each pair (PC/PT, TE/ET, CE/EC) to tell whether the alignment
    ''' begins or ends inside a curve or spiral.
    ''' </summary>
    Public controlePC As Integer
    Public controlePT As Integer

    Public controleTE As Integer
    Public controleET As Integer

    Public controleCE As Integer
    Public controleEC As Integer

    ''' <summary>
    ''' Working table: column 0 station, 1 northing, 2 easting, 3 tag ("" for a round station);
    ''' linhaTodosPontos is the next free row and so the count of filled rows.
    ''' </summary>
    Public matrizTodosPontos(,) As Object
    Public linhaTodosPontos As Integer

    Public matrizPontosPI As Object()
    Public linhaPontosPI As Integer
    Public g_staInc As Double

    Public Const nLengthValueIndex As Integer = 3
    Public Const nDirectionIndex2 As Integer = 4
    Public Const nLastIndex2 As Integer = 4
    ''' <summary>
    ''' Station, northing and easting positions match columns 0 to 2 of matrizTodosPontos.
    ''' </summary>
    Public Const nStationIndex As Integer = 0
    Public Const nNorthingIndex As Integer = 1
    Public Const nEastingIndex As Integer = 2
    Public Const nDirectionIndex As Integer = 3
    Public Const nLastIndex As Integer = 3


    '//////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////

    Public Function FormatCoordSettings(ByVal dDis As Double) As String

        Dim oSettings As AeccSettingsCoordinate
        Dim sResult As String

        ' Settings are read from the alignment ambient coordinate settings on each call, so a
        ' change to them shows in the next result; the formatting itself is done by
        ' Formata.FormatDistance.
        oSettings = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.CoordinateSettings

        sResult = Formata.FormatDistance(dDis, oSettings.Unit.Value, oSettings.Precision.Value, _
            oSettings.Rounding.Value, oSettings.Sign.Value, True)

        Return sResult
    End Function

    Public Function FormatDistSettings(ByVal dDis As Double) As String

        Dim oSettings As AeccSettingsDistance
        Dim sResult As String

        ' Same path as FormatCoordSettings but with the ambient distance settings, so coordinates
        ' and distances can differ in unit, precision or rounding.
        oSettings = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DistanceSettings

        sResult = Formata.FormatDistance(dDis, oSettings.Unit.Value, oSettings.Precision.Value, _
            oSettings.Rounding.Value, oSettings.Sign.Value, True)

        Return sResult

    End Function

    Public Function FormatDirSettings(ByVal dDirection As Double) As String

        Dim oSettings As AeccSettingsDirection
        Dim sResult As String

        ' Direction formatting passes format, direction, capitalization, measurement type and
        ' bearing quadrant on top of the unit, precision, rounding and sign used for distances.
        oSettings = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DirectionSettings

        sResult = Formata.FormatDirection(dDirection, oSettings.Unit.Value, _
            oSettings.Precision.Value, oSettings.Rounding.Value, _
            oSettings.Format.Value, oSettings.Direction.Value, _
            oSettings.Capitalization.Value, oSettings.Sign.Value, _
            oSettings.MeasurementType.Value, oSettings.BearingQuadrant.Value)

        Return sResult
    End Function


    'RODA INICIALMENTE
    Public Sub ExtractDataPI(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double)

        Dim data(4) As Object
        Dim stas As AeccAlignmentStations
        Dim staSettings As AeccSettingsStation
        Dim sta As AeccAlignmentStation
        stas = oAlignment.GetStations()
        staSettings = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(stas.Count)

        Dim index As Integer = 0
        Dim x As Double = 0
        Dim y As Double = 0
        Dim station As Double = 0
        Dim dInicio As Double = 0

        'PEGA DADOS DO INICIO DO ALINHAMENTO 27/09/2016
        station = oAlignment.StartingStation
        ' The start station and its coordinates are stored only when PointLocationEx reports the
        ' point on the alignment; otherwise the inicioAlinhamento* fields keep whatever an earlier
        ' run left in them. y is stored as northing and x as easting.
        If oAlignment.PointLocationEx(station, 0, 0, x, y, 0) = AeccAlignmentReturnValue.aeccPointOnAlignment Then
            inicioAlinhamentoEstaca = oAlignment.StartingStation
            inicioAlinhamentoNorte = y
            inicioAlinhamentoEste = x
        End If

        'PEGA DADOS DO FIM DO ALINHAMENTO 27/09/2016
        station = oAlignment.EndingStation
        ' Same rule for the end: the fimAlinhamento* fields change only when the end point is
        ' found on the alignment.
        If oAlignment.PointLocationEx(station, 0, 0, x, y, 0) = AeccAlignmentReturnValue.aeccPointOnAlignment Then
            fimAlinhamentoEstaca = oAlignment.EndingStation
            fimAlinhamentoNorte = y
            fimAlinhamentoEste = x
        End If

        ' One row per unit of alignment length plus one, e.g. start 0 and end 1234.5 give rows 0
        ' to 1234; geometry points appended later by ExtractDataPontosNotaveis share these rows.
        ReDim matrizTodosPontos(Int(oAlignment.EndingStation - oAlignment.StartingStation), 5)
        ' The counter is a module field, so it must be reset here; later steps read only the rows
        ' below it.
        linhaTodosPontos = 0

        'pega de 20 em 20 - troquei por stationindexincrement
        Dim inicio As Double = oAlignment.StationIndexIncrement * Int((oAlignment.StartingStation + oAlignment.StationIndexIncrement) / oAlignment.StationIndexIncrement)

        ' This starts on a multiple of the increment above the start station. With an increment of
        ' 20, start 5 gives 20*Int(25/20) = 20; with 10, start 0 gives 10*Int(10/10) = 10. The start
        ' itself is kept separately in inicioAlinhamento*.
        For station = inicio To oAlignment.EndingStation Step oAlignment.StationIndexIncrement
            ' Only round stations inside the requested range are kept, with both ends inclusive:
            ' range 100 to 200 with increment 20 gives 100, 120, 140, 160, 180 and 200.
            If station >= stationStart And station <= stationEnd Then

                If oAlignment.PointLocationEx(station, 0, 0, x, y, 0) = AeccAlignmentReturnValue.aeccPointOnAlignment Then
                    matrizTodosPontos(linhaTodosPontos, 0) = station
                    matrizTodosPontos(linhaTodosPontos, 1) = y
                    matrizTodosPontos(linhaTodosPontos, 2) = x
                    ' An empty tag marks a round station; montaDadosFinais lists it as the
                    ' formatted station followed by a space.
                    matrizTodosPontos(linhaTodosPontos, 3) = ""

                    linhaTodosPontos = linhaTodosPontos + 1
                End If
            End If
        Next

        ' Geometry points are appended after the round stations, so the table is out of station
        ' order until organizaTodosPontos runs.
        Call ExtractDataPontosNotaveis(oAlignment, stationStart, stationEnd)

    End Sub

    ''' <summary>
    ''' Reads the drawing-level distance unit, not the alignment's, and returns "Feet" or "Meters";
    ''' any other unit gives an empty string.
    ''' </summary>
    Private Function GetUnitStr() As String

        Dim sResult As String = ""
        Dim iResult As Object

        iResult = g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit
        If iResult = AeccCoordinateUnitType.aeccDistUnitTypeFeet Then
            sResult = "Feet"
        ElseIf iResult = AeccCoordinateUnitType.aeccDistUnitTypeMeters Then
            sResult = "Meters"
        End If

        Return sResult
    End Function


    'PEGA PONTOS NOTAVEIS
    Public Sub ExtractDataPontosNotaveis(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double)

        Dim data(4) As Object
        Dim stas As AeccAlignmentStations
        Dim staSettings As AeccSettingsStation
        Dim sta As AeccAlignmentStation
        ' Must run after ExtractDataPI, which sizes matrizTodosPontos and leaves linhaTodosPontos
        ' just after the round stations; rows written here are appended from that point.
        stas = oAlignment.GetStations()
        staSettings = g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(stas.Count)

        Dim index As Integer = 0
        Dim x As Double = 0
        Dim y As Double = 0
        Dim station As Double = 0

        ' Counters restart on every run because montaDadosFinais judges the start and end of this
        ' alignment from their totals alone.
        controlePC = 0
        controlePT = 0
        controleTE = 0
        controleET = 0
        controleCE = 0
        controleEC = 0

        ' Cleared so a "PC" start tag from an earlier alignment is not carried over; only the PT
        ' branch below sets it again.
        inicioAlinhamentoInsere = ""

        ' Each station is tested against every geometry type; every matching branch writes the
        ' same four columns and differs only in its tag and counter. Geometry points are not
        ' checked against stationStart and stationEnd.
        For Each sta In stas

            'PC CIRCULAR
            If sta.GeometryPointType = AeccGeometryPointType.aeccPCC Then

                ' Station, northing and easting come straight from the station object instead of
                ' from PointLocationEx.
                matrizTodosPontos(linhaTodosPontos, 0) = sta.Station
                matrizTodosPontos(linhaTodosPontos, 1) = sta.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = sta.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PCC"

                linhaTodosPontos = linhaTodosPontos + 1

            End If

            'PC REVERSA
            If sta.GeometryPointType = AeccGeometryPointType.aeccPCR Then

                matrizTodosPontos(linhaTodosPontos, 0) = sta.Station
                matrizTodosPontos(linhaTodosPontos, 1) = sta.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = sta.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PCR"

                linhaTodosPontos = linhaTodosPontos + 1

            End If

            'PT
            If sta.GeometryPointType = AeccGeometryPointType.aeccPT Then

                matrizTodosPontos(linhaTodosPontos, 0) = sta.Station
                matrizTodosPontos(linhaTodosPontos, 1) = sta.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = sta.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PT"

                linhaTodosPontos = linhaTodosPontos + 1

                controlePT = controlePT + 1

                Dim sMyStationPT As String = formataEstacaExibeHorizontalPorEstaca(oAlignment, sta.Station)
                'GRAVADO COM OUTRO TEXTO
                sMyStationPT = ""
                sMyStationPT = oAlignment.GetStationStringWithEquations(sta.Station)
                sMyStationPT = ""

                ' A PT with no PC before it, and not ending an arc entered from a spiral (EC),
                ' means the alignment starts inside a curve. Only the first such PT marks the
                ' start as PC, and controlePC is raised so the counts match again.
                If controlePT > controlePC + controleEC - controleCE Then 'SE MAIS PT DO QUE PC, INCLUI PC DE INICIO
                    If controlePT = 1 Then 'SE FOR PRIMEIRO PONTO SOBRANDO SÓ PT
                        ' Row 0 is still the first row ExtractDataPI wrote, since nothing is
                        ' sorted yet. When the start lies before it, compared to 3 decimals, the
                        ' start row carries the PC tag; otherwise row 0 is retagged. E.g. start
                        ' 0.000 with row 0 at 20.000 gives inicioAlinhamentoInsere = "PC".
                        If Math.Round(Convert.ToDouble(inicioAlinhamentoEstaca), 3) < Math.Round(Convert.ToDouble(matrizTodosPontos(0, 0)), 3) Then
                            inicioAlinhamentoInsere = "PC"
                        Else
                            matrizTodosPontos(0, 3) = "PC" 'COLOCA PC NO PRIMEIRO PONTO
                        End If
                        controlePC = controlePC + 1
                    End If
                End If

            End If

            'PC
            If sta.GeometryPointType = AeccGeometryPointType.aeccPC Then

                matrizTodosPontos(linhaTodosPontos, 0) = sta.Station
                matrizTodosPontos(linhaTodosPontos, 1) = sta.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = sta.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PC"

                linhaTodosPontos = linhaTodosPontos + 1
                ' controlePC counts the real PCs that the PT test above compares against.
                controlePC = controlePC + 1

                Dim sMyStationPC As String = formataEstacaExibeHorizontalPorEstaca(oAlignment, sta.Station)
                'GRAVADO COM OUTRO TEXTO
                sMyStationPC = ""
                sMyStationPC = oAlignment.GetStationStringWithEquations(sta.Station)
                sMyStationPC = ""

            End If

            'TE
            If sta.GeometryPointType = AeccGeometryPointType.aeccTE Then
                matrizTodosPontos(linhaTodosPontos, 0) = sta.Station
                matrizTodosPontos(linhaTodosPontos, 1) = sta.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = sta.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "TE"

                linhaTodosPontos = linhaTodosPontos + 1

                ' TE, ET, CE and EC counts feed the start and end checks in montaDadosFinais; CE
                ' and EC also enter the PT test above.
                controleTE = controleTE + 1
            End If
            'ET
            If sta.GeometryPointType = AeccGeometryPointType.aeccET Then
                matrizTodosPontos(linhaTodosPontos, 0) = sta.Station
                matrizTodosPontos(linhaTodosPontos, 1) = sta.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = sta.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "ET"

                linhaTodosPontos = linhaTodosPontos + 1

                controleET = controleET + 1
            End If
            'CE
            If sta.GeometryPointType = AeccGeometryPointType.aeccCE Then
                matrizTodosPontos(linhaTodosPontos, 0) = sta.Station
                matrizTodosPontos(linhaTodosPontos, 1) = sta.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = sta.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "CE"

                linhaTodosPontos = linhaTodosPontos + 1

                controleCE = controleCE + 1
            End If
            'EC
            If sta.GeometryPointType = AeccGeometryPointType.aeccEC Then
                matrizTodosPontos(linhaTodosPontos, 0) = sta.Station
                matrizTodosPontos(linhaTodosPontos, 1) = sta.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = sta.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "EC"

                linhaTodosPontos = linhaTodosPontos + 1

                controleEC = controleEC + 1
            End If

            'PI
            If sta.GeometryPointType = AeccGeometryPointType.aeccPI Then
                ' PI rows are stored like any other point; montaDadosFinais decides later whether
                ' to list each one.
                matrizTodosPontos(linhaTodosPontos, 0) = sta.Station
                matrizTodosPontos(linhaTodosPontos, 1) = sta.Northing
                matrizTodosPontos(linhaTodosPontos, 2) = sta.Easting
                matrizTodosPontos(linhaTodosPontos, 3) = "PI"

                linhaTodosPontos = linhaTodosPontos + 1

            End If

        Next

        Call organizaTodosPontos(oAlignment, stationStart, stationEnd)

    End Sub

    ''' <summary>
    ''' Sorts the first linhaTodosPontos rows of matrizTodosPontos by station with a bubble sort,
    ''' moving all four columns of a row together, then hands over to montaDadosFinais.
    ''' </summary>
    Public Sub organizaTodosPontos(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double)

        ' Swapped values pass through these as they are, so moved stations stay numbers and
        ' compare as numbers.
        Dim estacaAux, norteAux, esteAux, descricaoAux As Object

        Dim estaca1 As Double
        Dim estaca2 As Double

        Dim i As Integer

        'ORGANIZA PONTOS POR ESTACA - AS EM ARCO JÁ VÊM EM ORDEM ERRADA
        For j As Integer = linhaTodosPontos - 1 To 1 Step -1
            For i = 0 To j - 1

                estaca1 = System.Convert.ToDouble(matrizTodosPontos(i, 0)).ToString
                estaca2 = System.Convert.ToDouble(matrizTodosPontos(i + 1, 0)).ToString

                If estaca1 > estaca2 Then
                    estacaAux = matrizTodosPontos(i, 0)
                    norteAux = matrizTodosPontos(i, 1)
                    esteAux = matrizTodosPontos(i, 2)
                    descricaoAux = matrizTodosPontos(i, 3)

                    matrizTodosPontos(i, 0) = matrizTodosPontos(i + 1, 0)
                    matrizTodosPontos(i, 1) = matrizTodosPontos(i + 1, 1)
                    matrizTodosPontos(i, 2) = matrizTodosPontos(i + 1, 2)
                    matrizTodosPontos(i, 3) = matrizTodosPontos(i + 1, 3)

                    matrizTodosPontos(i + 1, 0) = estacaAux
                    matrizTodosPontos(i + 1, 1) = norteAux
                    matrizTodosPontos(i + 1, 2) = esteAux
                    matrizTodosPontos(i + 1, 3) = descricaoAux
                End If

            Next
        Next

        Call montaDadosFinais(oAlignment, stationStart, stationEnd)


    End Sub

    ''' <summary>
    ''' Turns the sorted points into labelled rows of matrizDadosFinais: an optional start row, one
    ''' row per listed point and an optional end row.
    ''' </summary>
    Public Sub montaDadosFinais(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double)

        Dim linhaDadosFinaisPI As Integer = 0
        ' The 301 spare rows beyond the sorted points leave room for the start and end rows.
        ReDim matrizDadosFinais(linhaTodosPontos + 300, 5)
        linhaDadosFinais = 0
        Dim i As Integer = 0
        Dim marcaExtremo As String = ""
        Dim k As Integer = 0

        ' More PTs than PCs means a curve is open at the start. Later tests override earlier ones,
        ' so a CE/EC mismatch wins over TE/ET, which wins over PC/PT.
        If controlePC < controlePT Then
            marcaExtremo = "PC"
        End If
        If controleTE < controleET Then
            marcaExtremo = "TE"
        End If
        If controleCE < controleEC Then
            marcaExtremo = "CE"
        End If

        'VARIÁVEL PARA INSERIR PONTOS INICIAIS NAS ESTACAS "REDONDAS" - 11/12/2017
        Dim inserePI As Boolean = True
        ' inserePI starts False when the alignment begins inside a curve or spiral, so PIs are
        ' held back until the first PT or ET closes it.
        If marcaExtremo = "PC" Or marcaExtremo = "TE" Or inicioAlinhamentoInsere = "PC" Or inicioAlinhamentoInsere = "TE" Then
            inserePI = False
        End If

        'PEGA PONTO INICIAL DA POLILINHA DO ALINHAMENTO
        If Math.Round(Convert.ToDouble(inicioAlinhamentoEstaca), 3) < Math.Round(CType(matrizTodosPontos(0, 0), Double), 3) Then
            ' rplDe is replaced with rplPara in the formatted station, and inicioAlinhamentoInsere
            ' ("PC" or empty) follows after a space.
            matrizDadosFinais(0, 0) = formataEstacaExibeHorizontalPorEstaca(oAlignment, Convert.ToDouble(inicioAlinhamentoEstaca)).Replace(rplDe, rplPara) + " " + inicioAlinhamentoInsere
            matrizDadosFinais(0, 1) = Convert.ToDouble(inicioAlinhamentoNorte)
            matrizDadosFinais(0, 2) = Convert.ToDouble(inicioAlinhamentoEste)
            linhaDadosFinais = linhaDadosFinais + 1 'PASSA PARA PRÓXIMA LINHA PARA INSERIR PRÓXIMO PONTO
        End If

        i = 0

        'PEGA DADOS DO FIM DO ER - DESCONSIDERANDO-OS
        If matrizTodosPontos(linhaTodosPontos - linhaDadosFinais, 0) = Nothing Then
            linhaTodosPontos = linhaTodosPontos - 1
        End If

        linhaDadosFinaisPI = linhaDadosFinais
        '19/12/2017 - VARIÁVEL PARA MONTAR O LOOP QUE MONTA DADOS FINAIS
        'PEGANDO IMEDIATAMENTE O PRÓXIMO VALOR VÁLIDO APÓS PONTOS INICIAIS
        'GRAVANDO NO FINAL DO VETOR
        Dim auxLinhaDadosFinaisPI As Integer = linhaDadosFinais

        ' k only counts passes; i is the row being read and linhaDadosFinaisPI the row being
        ' written. Every branch below advances i by one, so each pass consumes exactly one sorted
        ' row.
        For k = linhaDadosFinais To linhaTodosPontos

            'NÃO PONTUA NOS PONTOS INICIAIS
            If matrizTodosPontos(i, 3) = "PC" Or matrizTodosPontos(i, 3) = "TE" Then
                inserePI = False
                'PONTUA NOS PONTOS FINAIS
            ElseIf matrizTodosPontos(i, 3) = "PT" Or matrizTodosPontos(i, 3) = "ET" Then
                inserePI = True
            End If

            ' A PI outside a curve or spiral span is listed like any other point.
            If matrizTodosPontos(i, 3) = "PI" And inserePI = True Then

                matrizDadosFinais(linhaDadosFinaisPI, 0) = _
                     formataEstacaExibeHorizontalPorEstaca(oAlignment, _
                                                           Val(matrizTodosPontos(i, 0))).Replace(rplDe, rplPara) + " " & _
                                                                                        matrizTodosPontos(i, 3).Replace(rplDe, rplPara)
                matrizDadosFinais(linhaDadosFinaisPI, 1) = CType(matrizTodosPontos(i, 1), Double)
                matrizDadosFinais(linhaDadosFinaisPI, 2) = CType(matrizTodosPontos(i, 2), Double)
                linhaDadosFinais = linhaDadosFinais + 1 'PASSA PARA PRÓXIMA LINHA PARA INSERIR PRÓXIMO PONTO

                i = i + 1 'INCREMENTA PARA PEGAR PRÓXIMO PONTO DA MATRIX QUE JÁ ESTÁ ORGANIZADA
                linhaDadosFinaisPI = linhaDadosFinaisPI + 1
            ElseIf matrizTodosPontos(i, 3) <> "PI" Then
                matrizDadosFinais(linhaDadosFinaisPI, 0) = _
                        formataEstacaExibeHorizontalPorEstaca(oAlignment, _
                                                              Val(matrizTodosPontos(i, 0))).Replace(rplDe, rplPara) + " " & _
                                                                                           matrizTodosPontos(i, 3).Replace(rplDe, rplPara)
                matrizDadosFinais(linhaDadosFinaisPI, 1) = CType(matrizTodosPontos(i, 1), Double)
                matrizDadosFinais(linhaDadosFinaisPI, 2) = CType(matrizTodosPontos(i, 2), Double)
                linhaDadosFinais = linhaDadosFinais + 1 'PASSA PARA PRÓXIMA LINHA PARA INSERIR PRÓXIMO PONTO

                i = i + 1 'INCREMENTA PARA PEGAR PRÓXIMO PONTO DA MATRIX QUE JÁ ESTÁ ORGANIZADA
                linhaDadosFinaisPI = linhaDadosFinaisPI + 1
            ElseIf matrizTodosPontos(i, 3) = "PI" And inserePI = False Then
                i = i + 1
            End If

        Next


        'PEGA DADOS DO "PC/TE FINAL"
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

        If marcaExtremo = "PT" Or marcaExtremo = "ET" Then
            inserePI = True
        End If

        ' The end row is written when the end lies past the last sorted row.
        If fimAlinhamentoEstaca > matrizTodosPontos(i - 1, 0) Then
            ' Row i - 1 is the last row the loop read; the end row goes at linhaDadosFinaisPI,
            ' just after the last written row, and carries marcaExtremo, which is empty when all
            ' counts match.
            matrizDadosFinais(linhaDadosFinaisPI, 0) = _
                        formataEstacaExibeHorizontalPorEstaca(oAlignment, _
                                                              Convert.ToDouble(fimAlinhamentoEstaca)).Replace(rplDe, rplPara) + " " + marcaExtremo
            matrizDadosFinais(linhaDadosFinaisPI, 1) = Convert.ToDouble(fimAlinhamentoNorte)
            matrizDadosFinais(linhaDadosFinaisPI, 2) = Convert.ToDouble(fimAlinhamentoEste)
            linhaDadosFinais = linhaDadosFinais + 1 'PASSA PARA PRÓXIMA LINHA PARA INSERIR PRÓXIMO PONTO
        End If

    End Sub

End Module

End Namespace

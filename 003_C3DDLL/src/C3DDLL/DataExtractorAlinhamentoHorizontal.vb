' Reads a horizontal alignment from the Civil 3D database and turns it into a table with two rows
' per element, holding coordinates, azimuths and stations in the public dadosfinais and
' dadosfinaisRowSpan arrays; a second path instead fills a list of ViaPermanente records.
' ExtractDataPIAlinhHorizontal stores the alignment's start and end points in module fields and
' then calls ExtractDataPontosNotaveis. That method walks the geometry points, reads tangents,
' arcs and spiral-curve-spiral groups, sorts each list by station, merges them into
' matrizTodasEstruturas and lays the result out as the final table. The Format*Settings helpers
' turn numbers into text using the drawing's alignment ambient settings. The matrices and row
' counters these methods share are module-level fields, so each extraction overwrites the previous
' one, and the start and end fields must be set before the point walk reads them.
Imports System
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AECC.Interop.Land


Namespace C3DDLL
''' <summary>
''' Shared state for one extraction. Each matrix is reallocated on every run with stations.Count + 1
''' rows. Its linha* counter holds the number of rows filled so far, which is also the index of the
''' next free row.
''' </summary>
Public Module DataExtractorAlinhamentoHorizontal
    ''' <summary>
    ''' Columns 0-2 hold the start station, northing and easting of a curve element, and columns 3-5
    ''' hold its end. Columns 6-8 hold the EC point, 9-11 the CE point, and 29 the label of the
    ''' point that last wrote the row. Rows opened at a TE hold easting in column 1 and northing in
    ''' column 2.
    ''' </summary>
    Public matrizPontosNotaveis As Object(,)
    ''' <summary>
    ''' Rows hold station, northing, easting and a "PI" or "CPI" label in column 3. organizaPIsOK
    ''' sorts them by station, and the table pass uses them to fill PI coordinates.
    ''' </summary>
    Public matrizPIsOK As Object(,)
    Public linhaPIsOK As Integer
    ''' <summary>
    ''' During the walk this is the index of the row being filled. After the walk and the end
    ''' fix-ups it is the number of complete element rows, and the merge loop stops when k reaches
    ''' it.
    ''' </summary>
    Public linhaPontosNotaveis As Integer
    ''' <summary>
    ''' Columns 0-2 hold station, northing and easting for geometry points of types 258, 276, 277
    ''' and 278. organizaPIs sorts the rows by station.
    ''' </summary>
    Public matrizPIs As Object(,)
    Public linhaPIs As Integer
    ''' <summary>
    ''' One row per tangent entity: start station, end station, direction as degree-minute-second
    ''' text, PI northing and PI easting.
    ''' </summary>
    Public matrizAzimute As Object(,)
    ''' <summary>
    ''' One row per standalone arc: start station, end station, centre northing and centre easting.
    ''' </summary>
    Public matrizCurva As Object(,)
    ''' <summary>
    ''' Same four columns as matrizCurva, but taken from the arc inside each spiral-curve-spiral
    ''' group.
    ''' </summary>
    Public matrizEspiralCurvaEspiral As Object(,)
    ''' <summary>
    ''' Holds the tangent count until the merge. The table layout then reuses it as a row index into
    ''' matrizTodasEstruturas, so after ExtractDataPontosNotaveis returns it no longer holds the
    ''' number of tangents, and organizaAzimute must not be called again on it.
    ''' </summary>
    Public linhaAZM As Integer
    Public linhaCurva As Integer
    Public linhaSCS As Integer
    ''' <summary>
    ''' Merged rows in station order. Columns 0-11 are copied from matrizPontosNotaveis and 12-16
    ''' from matrizAzimute. Columns 17-20 hold the matched arc's start, end, centre northing and
    ''' centre easting. Columns 15 and 16 also receive PI coordinates for rows that no tangent
    ''' filled.
    ''' </summary>
    Public matrizTodasEstruturas As Object(,)
    ''' <summary>
    ''' Output table with two rows per element, Y (northing) first and X (easting) second. Column 0
    ''' is a label or number, 1 the axis letter, 2 the PI, 3 the azimuth (on the X row), 4 the
    ''' centre, 5 the start, 6 the EC, 7 the CE and 8 the end coordinates. Columns 9-12 hold the
    ''' start, EC, CE and end stations as text.
    ''' </summary>
    Public dadosfinais As Object(,)
    ''' <summary>
    ''' Same shape as dadosfinais. A 2 is written wherever a cell's value is meant to cover its own
    ''' row and the row below.
    ''' </summary>
    Public dadosfinaisRowSpan As Integer(,)
    ''' <summary>
    ''' Starts as the number of merged rows in matrizTodasEstruturas. At the very end of
    ''' ExtractDataPontosNotaveis it is replaced by the number of dadosfinais rows used.
    ''' </summary>
    Public linhaFinal As Integer
    ''' <summary>
    ''' The start and end fields are Strings, so the station and coordinates are stored through
    ''' implicit Double-to-String conversion and read back with CDbl. If PointLocationEx fails they
    ''' keep the values of an earlier run.
    ''' </summary>
    Public inicioAlinhamentoEstaca As String
    Public inicioAlinhamentoNorte As String
    Public inicioAlinhamentoEste As String
    Public fimAlinhamentoEstaca As String
    Public fimAlinhamentoNorte As String
    Public fimAlinhamentoEste As String
    Public g_staInc As Double
    Public Const nDirectionIndex2 As Integer = 4
    Public Const nLastIndex2 As Integer = 4
    Public g_oAlignDataArr As Object()
    Public g_oAlignDataArr2 As Object()
    Public linha As Integer
    ''' <summary>
    ''' Reallocated and reset by ExtractDataPontosNotaveisAlinhHorizontalComplementar, like
    ''' matrizTeste and linhaPontosExtras.
    ''' </summary>
    Public matrizPontosExtras As Object(,)
    Public linhaPontosExtras As Integer
    ''' <summary>
    ''' Sized by the complementary extraction at stations.Count * 15 + 1 rows and 16 columns, with
    ''' linhaFinalPE reset to 0.
    ''' </summary>
    Public matrizFinalPE As Object(,)
    Public matrizFinalPERowSpan As Integer(,)
    Public linhaFinalPE As Integer
    Public matrizTeste As Object(,)
    Public linhaMTeste As Integer
    ''' <summary>
    ''' Created once when the module loads and shared by every call. The complementary extraction
    ''' clears it and refills it with one record per alignment entity.
    ''' </summary>
    Public listaDados As List(Of ViaPermanente) = New List(Of ViaPermanente)

    ''' <summary>
    ''' Formats a coordinate with the unit, precision, rounding and sign from the alignment ambient
    ''' coordinate settings. DLLC3DDLLCommands.g_oAeccDb must point at the drawing's database before
    ''' this is called.
    ''' </summary>
    Public Function FormatCoordSettings(ByVal dDis As Double) As String
        Dim oCoordSettings As AeccSettingsCoordinate

        oCoordSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.CoordinateSettings

        FormatCoordSettings = Formata.FormatDistance(dDis, _
                             oCoordSettings.Unit.Value, _
                             oCoordSettings.Precision.Value, _
                             oCoordSettings.Rounding.Value, _
                             oCoordSettings.Sign.Value, _
                             True)
    End Function

    ''' <summary>
    ''' Works like FormatCoordSettings but reads the ambient distance settings, so the two can
    ''' differ when those settings differ.
    ''' </summary>
    Public Function FormatDistSettings(ByVal dDis As Double) As String
        Dim oDistSettings As AeccSettingsDistance

        oDistSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DistanceSettings

        FormatDistSettings = Formata.FormatDistance(dDis, _
                             oDistSettings.Unit.Value, _
                             oDistSettings.Precision.Value, _
                             oDistSettings.Rounding.Value, _
                             oDistSettings.Sign.Value, _
                             True)
    End Function

    ''' <summary>
    ''' Passes all ten ambient direction settings, including format, direction, capitalization,
    ''' measurement type and bearing quadrant, to Formata.FormatDirection.
    ''' </summary>
    Public Function FormatDirSettings(ByVal dDirection As Double) As String
        Dim oDirectionSettings As AeccSettingsDirection

        oDirectionSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DirectionSettings

        FormatDirSettings = Formata.FormatDirection(dDirection, _
                              oDirectionSettings.Unit.Value, _
                              oDirectionSettings.Precision.Value, _
                              oDirectionSettings.Rounding.Value, _
                              oDirectionSettings.Format.Value, _
                              oDirectionSettings.Direction.Value, _
                              oDirectionSettings.Capitalization.Value, _
                              oDirectionSettings.Sign.Value, _
                              oDirectionSettings.MeasurementType.Value, _
                              oDirectionSettings.BearingQuadrant.Value)
    End Function

    ''' <summary>
    ''' The output ignores the drawing's ambient angle settings read into oAngleSettings. It always
    ''' uses degrees, six digits of precision, normal rounding, degree-minute-second format and the
    ''' negative sign style set below. The tangent directions in matrizAzimute go through this
    ''' function.
    ''' </summary>
    Public Function FormatAngleDMS(ByVal dAngle As Double) As String
        Dim oAngleSettings As AeccSettingsAngle
        oAngleSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.AngleSettings
        Dim oAngleUnitType As AeccAngleUnitType = AeccAngleUnitType.aeccAngleUnitDegree
        Dim nPrecision As Integer = 6
        Dim oRoundingType As AeccRoundingType = AeccRoundingType.aeccRoundingNormal
        Dim oFormatType As AeccFormatType = AeccFormatType.aeccFormatDegreeMinuteSecond
        Dim oSignType As AeccSignType = AeccSignType.aeccSignNegative   'prefixozinho

        Return Formata.FormatAngle(dAngle, oAngleUnitType, nPrecision, oRoundingType,
                             oFormatType, oSignType)
    End Function

    ''' <summary>
    ''' Captures the alignment's start and end points and then builds the table. It returns True
    ''' whatever the table build returns, because the result is assigned before that call and the
    ''' call's own return value is discarded.
    ''' </summary>
    Public Function ExtractDataPIAlinhHorizontal(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean
        Dim values(4)
        Dim stations As AeccAlignmentStations
        stations = oAlignment.GetStations(AeccStationType.aeccGeometryPoint, 0, 0)
        Dim oStationSettings As AeccSettingsStation
        oStationSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings


        ReDim g_oAlignDataArr2(stations.Count)
        ' PointLocationEx at station StartingStation with offset 0 yields the centreline easting,
        ' northing and elevation there. The same variables are reused for the end point below.
        Dim endpointStation As Double = oAlignment.StartingStation
        Dim endpointNorthing, endpointEasting, endpointElevation As Double

        'Se o alinhamento estiver criado e a extração de PIs puder ser feita, 
        'ñ serão extraídos os dados do Início deste caso, pois a tabela estará
        'vazia com exceção do Início e Fim do alinhamento
        If oAlignment.PointLocationEx(endpointStation, 0.0, 0.0, endpointEasting, endpointNorthing, endpointElevation) = AeccAlignmentReturnValue.eOk Then

            ' Implicit conversion to String. ExtractDataPontosNotaveis converts these back with
            ' CDbl and compares them against Double cells.
            inicioAlinhamentoEstaca = oAlignment.StartingStation
            inicioAlinhamentoNorte = endpointNorthing
            inicioAlinhamentoEste = endpointEasting

        End If

        ' Same lookup at EndingStation; on failure the fim* fields keep whatever they held before.
        endpointStation = oAlignment.EndingStation
        If oAlignment.PointLocationEx(endpointStation, 0.0, 0.0, endpointEasting, endpointNorthing, endpointElevation) = AeccAlignmentReturnValue.eOk Then

            fimAlinhamentoEstaca = oAlignment.EndingStation
            fimAlinhamentoNorte = endpointNorthing
            fimAlinhamentoEste = endpointEasting

        End If
        ExtractDataPIAlinhHorizontal = True

        ' Must come after the start and end fields are set, because the point walk uses them to
        ' close curve rows that the alignment's ends cut off.
        ExtractDataPontosNotaveis(oAlignment, stationStart, stationEnd)
    End Function

    ''' <summary>
    ''' Same start and end capture as ExtractDataPIAlinhHorizontal, followed by the ViaPermanente
    ''' list build instead of the table build.
    ''' </summary>
    Public Function ExtractDataPIAlinhHorizComplementar(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean

        Dim values(4)
        Dim stations As AeccAlignmentStations
        stations = oAlignment.GetStations(AeccStationType.aeccGeometryPoint, 0, 0)
        Dim oStationSettings As AeccSettingsStation
        oStationSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings


        ReDim g_oAlignDataArr2(stations.Count)
        Dim endpointStation As Double = oAlignment.StartingStation
        Dim endpointNorthing, endpointEasting, endpointElevation As Double

        'Se o alinhamento estiver criado e a extração de PIs puder ser feita, 
        'ñ serão extraídos os dados do Início deste caso, pois a tabela estará
        'vazia com exceção do Início e Fim do alinhamento
        If oAlignment.PointLocationEx(endpointStation, 0.0, 0.0, endpointEasting, endpointNorthing, endpointElevation) = AeccAlignmentReturnValue.eOk Then

            inicioAlinhamentoEstaca = oAlignment.StartingStation
            inicioAlinhamentoNorte = endpointNorthing
            inicioAlinhamentoEste = endpointEasting

        End If

        endpointStation = oAlignment.EndingStation
        If oAlignment.PointLocationEx(endpointStation, 0.0, 0.0, endpointEasting, endpointNorthing, endpointElevation) = AeccAlignmentReturnValue.eOk Then

            fimAlinhamentoEstaca = oAlignment.EndingStation
            fimAlinhamentoNorte = endpointNorthing
            fimAlinhamentoEste = endpointEasting

        End If
        ExtractDataPIAlinhHorizComplementar = True
        ' The list builder's return value is discarded, so this method reports True once the
        ' end-point lookups have run.
        ExtractDataPontosNotaveisAlinhHorizontalComplementar(oAlignment, stationStart, stationEnd)

    End Function

    ''' <summary>
    ''' Compares the drawing-level distance unit with the coordinate-unit enum values and returns
    ''' "Feet" or "Meters". Any other unit gives an empty string.
    ''' </summary>
    Private Function GetUnitStr() As String
        Dim distUnit As String = ""
        Dim unit As Object

        unit = DLLC3DDLLCommands.g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit

        If unit = AeccCoordinateUnitType.aeccCoordinateUnitFoot Then
            distUnit = "Feet"
        ElseIf unit = AeccCoordinateUnitType.aeccCoordinateUnitMeter Then
            distUnit = "Meters"
        End If

        GetUnitStr = distUnit
    End Function
    ''' <summary>
    ''' Builds dadosfinais in stages: the geometry-point walk, the entity pass, the four sorts, the
    ''' merge into matrizTodasEstruturas, the arc and PI fill, and the two-row layout. It reads
    ''' inicioAlinhamento* and fimAlinhamento*, so those must be set first.
    ''' </summary>
    Public Function ExtractDataPontosNotaveis(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean
        Dim values(4)
        Dim stations As AeccAlignmentStations
        stations = oAlignment.GetStations(AeccStationType.aeccGeometryPoint, 0, 0)

        Dim oStationSettings As AeccSettingsStation
        oStationSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(stations.Count)

        Dim matrizPontoInicial(1, 3) 'Linha 0 guarda o primeiro ponto do alinhamento
        Dim matrizPontoFinal(1, 3) 'Linha 0 guarda o último ponto do alinhamento

        ' stations.Count + 1 rows gives every geometry point a possible row; each element consumes
        ' at least one of those points. Column 29 holds the label.
        matrizPontosNotaveis = New Object(stations.Count, 30) {} 'Salva dados de Pontos Notáveis dos elementos
        linhaPontosNotaveis = 0 'Compartilhada com o módulo que extrai os pontos de InícioeFim das curvas e espirais
        matrizPIs = New Object(stations.Count, 5) {}
        matrizPIsOK = New Object(stations.Count, 5) {}
        linhaPIsOK = 0
        linhaPIs = 0 'contador para gerar dimensão do vetor de acordo com a quantidade de PIs

        Dim k As Integer = 0
        Dim l As Integer = 0
        Dim linhaEstrutura As Integer = 0
        Dim daFinal As Double
        Dim daInicial As Double
        Dim estacaEstrutura, estacaCurva As Double
        Dim linhaCentro As Integer
        Dim linhaElemento As Integer

        'Percorre todas as estações
        For Each station As AeccAlignmentStation In stations

            ' The range check uses the alignment's own StartingStation and EndingStation, so
            ' stationStart and stationEnd do not narrow the walk.
            If station.Station >= oAlignment.StartingStation And station.Station <= oAlignment.EndingStation Then
                'Añ parte de percorrimento dos elementos para salvar os dados dos Pontos Notáveis.
                'Nesta parte são calculados o Ín e Fim de cada elemento.

                'PCC de curva composta
                If station.GeometryPointType = AeccGeometryPointType.aeccPCC Then

                    ' Open row (start set, end missing): close it here, advance, and open the next
                    ' row at this same point.
                    If (Not matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing) And (matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing) Then
                        matrizPontosNotaveis(linhaPontosNotaveis, 3) = station.Station 'Salva o ponto final do elemento
                        matrizPontosNotaveis(linhaPontosNotaveis, 4) = station.Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 5) = station.Easting
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCC"

                        linhaPontosNotaveis += 1

                        matrizPontosNotaveis(linhaPontosNotaveis, 0) = station.Station 'Salva o ponto inicial do próximo elemento
                        matrizPontosNotaveis(linhaPontosNotaveis, 1) = station.Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 2) = station.Easting

                    ElseIf (matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing) And (matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing) Then
                        ' No row is open because the previous element was just closed. The start
                        ' comes from the end of the row before; on row 0 the alignment begins
                        ' inside this curve, and the alignment start fills it after the walk.
                        If linhaPontosNotaveis > 0 Then
                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 3) 'Salva o ponto inicial do elemento
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 4)
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 5)
                        End If

                        matrizPontosNotaveis(linhaPontosNotaveis, 3) = station.Station 'Salva o ponto final do elemento
                        matrizPontosNotaveis(linhaPontosNotaveis, 4) = station.Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 5) = station.Easting
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCC"
                        linhaPontosNotaveis += 1

                        matrizPontosNotaveis(linhaPontosNotaveis, 0) = station.Station 'Salva o ponto inicial do próximo elemento
                        matrizPontosNotaveis(linhaPontosNotaveis, 1) = station.Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 2) = station.Easting

                    End If
                End If

                'PCR de curva revertida
                If station.GeometryPointType = AeccGeometryPointType.aeccPCR Then

                    If (Not matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing) And (matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing) Then
                        matrizPontosNotaveis(linhaPontosNotaveis, 3) = station.Station 'Salva o ponto final do elemento
                        matrizPontosNotaveis(linhaPontosNotaveis, 4) = station.Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 5) = station.Easting
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCR"

                        linhaPontosNotaveis += 1

                        matrizPontosNotaveis(linhaPontosNotaveis, 0) = station.Station 'Salva o ponto inicial do próximo elemento
                        matrizPontosNotaveis(linhaPontosNotaveis, 1) = station.Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 2) = station.Easting

                    ElseIf (matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing) And (matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing) Then
                        If linhaPontosNotaveis > 0 Then
                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 3) 'Salva o ponto inicial do elemento
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 4)
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 5)
                        End If

                        matrizPontosNotaveis(linhaPontosNotaveis, 3) = station.Station 'Salva o ponto final do elemento
                        matrizPontosNotaveis(linhaPontosNotaveis, 4) = station.Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 5) = station.Easting
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCR"

                        linhaPontosNotaveis += 1

                        matrizPontosNotaveis(linhaPontosNotaveis, 0) = station.Station 'Salva o ponto inicial do próximo elemento
                        matrizPontosNotaveis(linhaPontosNotaveis, 1) = station.Northing
                        matrizPontosNotaveis(linhaPontosNotaveis, 2) = station.Easting

                    End If
                End If

                'PT de fim de Curva Circular
                If station.GeometryPointType = AeccGeometryPointType.aeccPT Then

                    ' A PT always closes the current row and advances, so the next PC or TE opens
                    ' a fresh row.
                    matrizPontosNotaveis(linhaPontosNotaveis, 3) = station.Station 'Salva o ponto final do elemento
                    matrizPontosNotaveis(linhaPontosNotaveis, 4) = station.Northing
                    matrizPontosNotaveis(linhaPontosNotaveis, 5) = station.Easting
                    matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PT"

                    ' Row 0 with no start means the alignment began inside this arc. The
                    ' alignment's start point is used instead, and the label becomes "PC",
                    ' replacing the "PT" just written.
                    If linhaPontosNotaveis = 0 And matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 1) Is Nothing _
                And matrizPontosNotaveis(linhaPontosNotaveis, 2) Is Nothing Then
                        matrizPontosNotaveis(linhaPontosNotaveis, 0) = CDbl(inicioAlinhamentoEstaca) 'Salva o ponto inicial do elemento
                        matrizPontosNotaveis(linhaPontosNotaveis, 1) = inicioAlinhamentoNorte
                        matrizPontosNotaveis(linhaPontosNotaveis, 2) = inicioAlinhamentoEste
                        matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PC"
                    End If


                    linhaPontosNotaveis += 1

                End If

                'PC de Curva Circular
                If station.GeometryPointType = AeccGeometryPointType.aeccPC Then
                    ' Opens a row without advancing. The advance happens when the row is closed by
                    ' a PT, ET, PCC or PCR.
                    matrizPontosNotaveis(linhaPontosNotaveis, 0) = station.Station 'Salva o ponto inicial do elemento
                    matrizPontosNotaveis(linhaPontosNotaveis, 1) = station.Northing
                    matrizPontosNotaveis(linhaPontosNotaveis, 2) = station.Easting
                    matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PC"
                End If

                ' Unlike the PC, PCC, PCR and alignment-start entries, this start is stored as
                ' easting then northing. The table layout reverses it back for rows that carry an
                ' EC.
                If station.GeometryPointType = AeccGeometryPointType.aeccTE Then
                    matrizPontosNotaveis(linhaPontosNotaveis, 0) = station.Station 'Salva o ponto inicial do elemento
                    matrizPontosNotaveis(linhaPontosNotaveis, 1) = station.Easting
                    matrizPontosNotaveis(linhaPontosNotaveis, 2) = station.Northing
                    matrizPontosNotaveis(linhaPontosNotaveis, 29) = "TE"
                End If

                'ET de fim de Espiral de Transição
                If station.GeometryPointType = AeccGeometryPointType.aeccET Then
                    ' ET closes the row opened at the TE. EC and CE points that arrive in between
                    ' land on the same row, so a spiral-curve-spiral group yields one element row.
                    matrizPontosNotaveis(linhaPontosNotaveis, 3) = station.Station 'Salva o ponto final do elemento
                    matrizPontosNotaveis(linhaPontosNotaveis, 4) = station.Northing
                    matrizPontosNotaveis(linhaPontosNotaveis, 5) = station.Easting
                    matrizPontosNotaveis(linhaPontosNotaveis, 29) = "ET"

                    linhaPontosNotaveis += 1

                End If

                'Ponto CE
                If station.GeometryPointType = AeccGeometryPointType.aeccCE Then

                    ' Written into the open row without closing it. The stations in columns 6 and
                    ' 9 bound the PI search for this row later.
                    matrizPontosNotaveis(linhaPontosNotaveis, 9) = station.Station
                    matrizPontosNotaveis(linhaPontosNotaveis, 10) = station.Northing
                    matrizPontosNotaveis(linhaPontosNotaveis, 11) = station.Easting
                    matrizPontosNotaveis(linhaPontosNotaveis, 29) = "CE"

                End If

                'Ponto EC
                If station.GeometryPointType = AeccGeometryPointType.aeccEC Then
                    ' Column 6 also selects how arcs are matched to this row, by EC station
                    ' instead of start station.
                    matrizPontosNotaveis(linhaPontosNotaveis, 6) = station.Station
                    matrizPontosNotaveis(linhaPontosNotaveis, 7) = station.Northing
                    matrizPontosNotaveis(linhaPontosNotaveis, 8) = station.Easting
                    matrizPontosNotaveis(linhaPontosNotaveis, 29) = "EC"
                End If

                'Final da parte do percorrimento de Pontos Notáveis.

                'Último ponto do tipo 258 (fim do alinhamento)
                If station.GeometryPointType = 258 Then
                    ' Every point of this type overwrites the previous one, so the last one seen
                    ' is kept. It feeds the FIM row.
                    matrizPontoFinal(0, 0) = station.Station
                    matrizPontoFinal(0, 1) = station.Northing 'salva o northing
                    matrizPontoFinal(0, 2) = station.Easting 'salva o easting
                End If

                'Primeiro ponto do tipo 257 (início do alinhamento)
                If station.GeometryPointType = 257 And matrizPontoInicial(0, 0) Is Nothing Then
                    matrizPontoInicial(0, 0) = station.Station
                    matrizPontoInicial(0, 1) = station.Northing 'salva o northing
                    matrizPontoInicial(0, 2) = station.Easting 'salva o easting
                End If

                'Extração dos PI's
                If station.GeometryPointType = 276 Then
                    ' Only this list carries the PI and CPI labels. The PI fill step uses them to
                    ' choose between spiral rows and plain arc rows.
                    matrizPIsOK(linhaPIsOK, 0) = station.Station
                    matrizPIsOK(linhaPIsOK, 1) = station.Northing
                    matrizPIsOK(linhaPIsOK, 2) = station.Easting
                    matrizPIsOK(linhaPIsOK, 3) = "PI"
                    linhaPIsOK = linhaPIsOK + 1
                End If

                If station.GeometryPointType = 277 Then
                    matrizPIsOK(linhaPIsOK, 0) = station.Station
                    matrizPIsOK(linhaPIsOK, 1) = station.Northing
                    matrizPIsOK(linhaPIsOK, 2) = station.Easting
                    matrizPIsOK(linhaPIsOK, 3) = "CPI"
                    linhaPIsOK = linhaPIsOK + 1
                End If


                ' Collects unlabelled station and coordinates for four point types. Only
                ' organizaPIs reads it afterwards.
                If station.GeometryPointType = 258 Or station.GeometryPointType = 277 _
        Or station.GeometryPointType = 276 Or station.GeometryPointType = 278 Then

                    matrizPIs(linhaPIs, 0) = station.Station
                    matrizPIs(linhaPIs, 1) = station.Northing
                    matrizPIs(linhaPIs, 2) = station.Easting
                    linhaPIs = linhaPIs + 1

                End If

            End If
        Next

        ' Fixes a first curve cut by the alignment start. For example, if the alignment starts at
        ' 50 inside an arc whose PT is at 120, the walk closes row 0 at 120 with no start, and
        ' here the start becomes 50 with the alignment's start coordinates.
        If (matrizPontosNotaveis(0, 0) Is Nothing And Not matrizPontosNotaveis(0, 3) Is Nothing) And (inicioAlinhamentoEstaca <= matrizPontosNotaveis(0, 3)) Then
            matrizPontosNotaveis(0, 0) = CDbl(inicioAlinhamentoEstaca)
            matrizPontosNotaveis(0, 1) = inicioAlinhamentoNorte
            matrizPontosNotaveis(0, 2) = inicioAlinhamentoEste
        End If

        ' Fixes a last curve cut by the alignment end. The still-open row is closed at the
        ' alignment end and counted, so linhaPontosNotaveis covers it.
        If (matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing And Not matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing) And (fimAlinhamentoEstaca >= matrizPontosNotaveis(linhaPontosNotaveis, 0)) Then
            matrizPontosNotaveis(linhaPontosNotaveis, 3) = CDbl(fimAlinhamentoEstaca)
            matrizPontosNotaveis(linhaPontosNotaveis, 4) = fimAlinhamentoNorte
            matrizPontosNotaveis(linhaPontosNotaveis, 5) = fimAlinhamentoEste
            linhaPontosNotaveis = linhaPontosNotaveis + 1
        End If

        matrizAzimute = New Object(stations.Count, 10) {}
        matrizCurva = New Object(stations.Count, 10) {}
        matrizEspiralCurvaEspiral = New Object(stations.Count, 10) {}

        linhaAZM = 0
        linhaCurva = 0
        linhaSCS = 0

        ' Last entity index; an alignment with no entities skips the loop and leaves the three
        ' counters at 0.
        Dim numeroElementos As Integer = oAlignment.Entities.Count - 1

        l = 0
        Dim tipo As AeccAlignmentEntityType

        While l <= numeroElementos

            tipo = oAlignment.Entities.Item(l).Type

            Select Case tipo
                ' The direction is stored as formatted DMS text, so column 2 is not numeric. Only
                ' the Replace calls in the layout touch it.
                Case AeccAlignmentEntityType.aeccTangent
                    'Obtém TODOS os dados que VOCÊ desejar de cada elemento
                    Dim parcela As AeccAlignmentTangent = oAlignment.Entities.Item(l)

                    matrizAzimute(linhaAZM, 0) = parcela.StartingStation 'Salva a estaca inicial
                    matrizAzimute(linhaAZM, 1) = parcela.EndingStation 'Salva a estaca final
                    matrizAzimute(linhaAZM, 2) = FormatAngleDMS(parcela.Direction) ' Salva o valor da direção
                    matrizAzimute(linhaAZM, 3) = parcela.PINorthing
                    matrizAzimute(linhaAZM, 4) = parcela.PIEasting
                    linhaAZM = linhaAZM + 1

                ' Only standalone arcs land here. Spirals and spiral-curve or curve-spiral groups
                ' match no case in this pass and add no row.
                Case AeccAlignmentEntityType.aeccArc
                    'Obtém TODOS os dados que VOCÊ desejar de cada elemento
                    Dim parcela As AeccAlignmentArc = oAlignment.Entities.Item(l)

                    matrizCurva(linhaCurva, 0) = parcela.StartingStation 'Salva a estaca inicial
                    matrizCurva(linhaCurva, 1) = parcela.EndingStation 'Salva a estaca final
                    matrizCurva(linhaCurva, 2) = parcela.CenterNorthing ' Salva o valor do Norte do Centro da Curva Circular
                    matrizCurva(linhaCurva, 3) = parcela.CenterEasting ' Salva o valor do Este do Centro da Curva Circular

                    linhaCurva = linhaCurva + 1

                ' Only the group's arc is recorded. Its start is matched later against the EC
                ' station of the row the walk built for the group.
                Case AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup ' Espiral Curva Espiral

                    Dim parcela As AeccAlignmentSCSGroup = oAlignment.Entities.Item(l)

                    matrizEspiralCurvaEspiral(linhaSCS, 0) = parcela.Arc.StartingStation
                    matrizEspiralCurvaEspiral(linhaSCS, 1) = parcela.Arc.EndingStation
                    matrizEspiralCurvaEspiral(linhaSCS, 2) = parcela.Arc.CenterNorthing
                    matrizEspiralCurvaEspiral(linhaSCS, 3) = parcela.Arc.CenterEasting

                    linhaSCS = linhaSCS + 1

            End Select
            l = l + 1

        End While

        ' The merge and the arc matching walk these lists in station order, so they must be sorted
        ' first; entity order is not relied upon.
        organizaAzimute()
        organizaCurva()
        organizaEspiralCurvaEspiral()
        organizaPIs()
        ' Also formats each PI station, which needs the alignment.
        organizaPIsOK(oAlignment)


        'Início das estruturas para Concatenação
        matrizTodasEstruturas = New Object(stations.Count, 30) {} 'Salva dados de todas as estruturas conforme as estacas
        ' Each flag turns True once its list is used up; the merge runs until both are.
        Dim flagPntsNot As Boolean = False
        ' An alignment without tangents (curves only) has no tangent rows to wait for.
        Dim flagTan As Boolean = (linhaAZM = 0)
        l = 0
        k = 0
        linhaEstrutura = 0
        ' Without any curve row the Else branch copies tangents only.
        If matrizPontosNotaveis(0, 0) IsNot Nothing Then
            ' Only one of the three blocks below runs per pass, because the flags change only at
            ' the bottom. For example, with tangent 0-100, arc 100-250 and tangent 250-400: pass 1
            ' pairs the arc row with tangent 0-100 in row 0, and pass 2 copies tangent 250-400
            ' alone into row 1.
            While (flagPntsNot = False Or flagTan = False)

                If flagPntsNot = False And flagTan = False Then
                    ' Format to four decimals and implicit conversion back to Double rounds the
                    ' stations before comparing. For example, 99.99999 and 100.00004 both become
                    ' 100.0000, so float noise does not break the match.
                    daInicial = Format(CDbl(matrizAzimute(l, 0)), "#0.0000")

                    daFinal = Format(CDbl(matrizPontosNotaveis(k, 0)), "#0.0000")

                    ' The tangent starts before the curve row. The next step checks whether it
                    ' ends exactly where the curve row begins.
                    If daInicial < daFinal Then '        Neste caso, onde o ditancia inicial é menor que o valor de distancia final
                        daInicial = Format(CDbl(matrizAzimute(l, 1)), "#0.0000")
                        daFinal = Format(CDbl(matrizPontosNotaveis(k, 0)), "#0.0000")

                        ' A tangent that ends at the curve start shares the curve's row, and both
                        ' indices advance.
                        If (daFinal = daInicial) Then
                            matrizTodasEstruturas(linhaEstrutura, 0) = matrizPontosNotaveis(k, 0)
                            matrizTodasEstruturas(linhaEstrutura, 1) = matrizPontosNotaveis(k, 1)
                            matrizTodasEstruturas(linhaEstrutura, 2) = matrizPontosNotaveis(k, 2)
                            matrizTodasEstruturas(linhaEstrutura, 3) = matrizPontosNotaveis(k, 3)
                            matrizTodasEstruturas(linhaEstrutura, 4) = matrizPontosNotaveis(k, 4)
                            matrizTodasEstruturas(linhaEstrutura, 5) = matrizPontosNotaveis(k, 5)
                            matrizTodasEstruturas(linhaEstrutura, 6) = matrizPontosNotaveis(k, 6)
                            matrizTodasEstruturas(linhaEstrutura, 7) = matrizPontosNotaveis(k, 7)
                            matrizTodasEstruturas(linhaEstrutura, 8) = matrizPontosNotaveis(k, 8)
                            matrizTodasEstruturas(linhaEstrutura, 9) = matrizPontosNotaveis(k, 9)
                            matrizTodasEstruturas(linhaEstrutura, 10) = matrizPontosNotaveis(k, 10)
                            matrizTodasEstruturas(linhaEstrutura, 11) = matrizPontosNotaveis(k, 11)
                            matrizTodasEstruturas(linhaEstrutura, 12) = matrizAzimute(l, 0)
                            matrizTodasEstruturas(linhaEstrutura, 13) = matrizAzimute(l, 1)
                            matrizTodasEstruturas(linhaEstrutura, 14) = matrizAzimute(l, 2)
                            matrizTodasEstruturas(linhaEstrutura, 15) = matrizAzimute(l, 3)
                            matrizTodasEstruturas(linhaEstrutura, 16) = matrizAzimute(l, 4)
                            l = l + 1
                            k = k + 1
                            linhaEstrutura = linhaEstrutura + 1

                        Else
                            ' A tangent not touching the next curve gets a row of its own with
                            ' columns 0-11 empty.
                            matrizTodasEstruturas(linhaEstrutura, 12) = matrizAzimute(l, 0)
                            matrizTodasEstruturas(linhaEstrutura, 13) = matrizAzimute(l, 1)
                            matrizTodasEstruturas(linhaEstrutura, 14) = matrizAzimute(l, 2)
                            matrizTodasEstruturas(linhaEstrutura, 15) = matrizAzimute(l, 3)
                            matrizTodasEstruturas(linhaEstrutura, 16) = matrizAzimute(l, 4)
                            l = l + 1
                            linhaEstrutura = linhaEstrutura + 1
                        End If

                    Else
                        ' A curve row starting at or before the tangent goes first, without
                        ' tangent columns.
                        matrizTodasEstruturas(linhaEstrutura, 0) = matrizPontosNotaveis(k, 0)
                        matrizTodasEstruturas(linhaEstrutura, 1) = matrizPontosNotaveis(k, 1)
                        matrizTodasEstruturas(linhaEstrutura, 2) = matrizPontosNotaveis(k, 2)
                        matrizTodasEstruturas(linhaEstrutura, 3) = matrizPontosNotaveis(k, 3)
                        matrizTodasEstruturas(linhaEstrutura, 4) = matrizPontosNotaveis(k, 4)
                        matrizTodasEstruturas(linhaEstrutura, 5) = matrizPontosNotaveis(k, 5)
                        matrizTodasEstruturas(linhaEstrutura, 6) = matrizPontosNotaveis(k, 6)
                        matrizTodasEstruturas(linhaEstrutura, 7) = matrizPontosNotaveis(k, 7)
                        matrizTodasEstruturas(linhaEstrutura, 8) = matrizPontosNotaveis(k, 8)
                        matrizTodasEstruturas(linhaEstrutura, 9) = matrizPontosNotaveis(k, 9)
                        matrizTodasEstruturas(linhaEstrutura, 10) = matrizPontosNotaveis(k, 10)
                        matrizTodasEstruturas(linhaEstrutura, 11) = matrizPontosNotaveis(k, 11)

                        k = k + 1
                        linhaEstrutura = linhaEstrutura + 1
                    End If

                End If

                ' Curve rows are used up, so the remaining tangents are copied alone.
                If flagPntsNot = True And flagTan = False Then
                    matrizTodasEstruturas(linhaEstrutura, 12) = matrizAzimute(l, 0)
                    matrizTodasEstruturas(linhaEstrutura, 13) = matrizAzimute(l, 1)
                    matrizTodasEstruturas(linhaEstrutura, 14) = matrizAzimute(l, 2)
                    matrizTodasEstruturas(linhaEstrutura, 15) = matrizAzimute(l, 3)
                    matrizTodasEstruturas(linhaEstrutura, 16) = matrizAzimute(l, 4)
                    l = l + 1
                    linhaEstrutura = linhaEstrutura + 1
                End If

                ' Tangents are used up, so the remaining curve rows are copied alone.
                If flagTan = True And flagPntsNot = False Then
                    matrizTodasEstruturas(linhaEstrutura, 0) = matrizPontosNotaveis(k, 0)
                    matrizTodasEstruturas(linhaEstrutura, 1) = matrizPontosNotaveis(k, 1)
                    matrizTodasEstruturas(linhaEstrutura, 2) = matrizPontosNotaveis(k, 2)
                    matrizTodasEstruturas(linhaEstrutura, 3) = matrizPontosNotaveis(k, 3)
                    matrizTodasEstruturas(linhaEstrutura, 4) = matrizPontosNotaveis(k, 4)
                    matrizTodasEstruturas(linhaEstrutura, 5) = matrizPontosNotaveis(k, 5)
                    matrizTodasEstruturas(linhaEstrutura, 6) = matrizPontosNotaveis(k, 6)
                    matrizTodasEstruturas(linhaEstrutura, 7) = matrizPontosNotaveis(k, 7)
                    matrizTodasEstruturas(linhaEstrutura, 8) = matrizPontosNotaveis(k, 8)
                    matrizTodasEstruturas(linhaEstrutura, 9) = matrizPontosNotaveis(k, 9)
                    matrizTodasEstruturas(linhaEstrutura, 10) = matrizPontosNotaveis(k, 10)
                    matrizTodasEstruturas(linhaEstrutura, 11) = matrizPontosNotaveis(k, 11)
                    k = k + 1
                    linhaEstrutura = linhaEstrutura + 1
                End If

                ' Counts, not indices: l and k point one past the last row copied.
                If l = linhaAZM Then
                    flagTan = True
                End If
                If k = linhaPontosNotaveis Then
                    flagPntsNot = True
                End If

            End While
        Else
98:         matrizTodasEstruturas(linhaEstrutura, 12) = matrizAzimute(l, 0)
            matrizTodasEstruturas(linhaEstrutura, 13) = matrizAzimute(l, 1)
            matrizTodasEstruturas(linhaEstrutura, 14) = matrizAzimute(l, 2)
            matrizTodasEstruturas(linhaEstrutura, 15) = matrizAzimute(l, 3)
            matrizTodasEstruturas(linhaEstrutura, 16) = matrizAzimute(l, 4)
            l = l + 1
            linhaEstrutura = linhaEstrutura + 1

            If l = linhaAZM Then
                flagTan = True
            End If

            ' Repeats until all linhaAZM tangents are copied. The first copy runs before the count
            ' is checked, so an alignment without tangents gets one empty row, which FIM takes.
            If flagTan = False Then
                GoTo 98
            End If
        End If

        ' Number of merged rows. linhaEstrutura keeps this value through the arc and PI steps.
        linhaFinal = linhaEstrutura 'Linha Final, relacionado a matriz Todas estruturas
        'The next block of code (if construction) is used to "nest" data in the same array of points notables
        'It serves to take the centers of the circular arcs and write at the beginning of each curve
        'The first part relates to circular curves

        If matrizCurva(0, 0) IsNot Nothing Then
            ' Every merged row is checked for every arc. Any row whose matched station rounds to
            ' the arc's start gets columns 17-20, even when more than one row matches.
            For l = 0 To linhaCurva - 1

                For k = 0 To linhaEstrutura - 1
                    estacaEstrutura = 0
                    ' A row with an EC matches on its EC station (column 6); other rows match on
                    ' their start station. estacaEstrutura is reset to 0 each time, so a row with no start
                    ' matches only a curve starting at 0.0000.
                    If matrizTodasEstruturas(k, 6) Is Nothing Then

                        estacaCurva = Format(CDbl(matrizCurva(l, 0)), "#0.0000")

                        If Not matrizTodasEstruturas(k, 0) Is Nothing Then
                            estacaEstrutura = Format(CDbl(matrizTodasEstruturas(k, 0)), "#0.0000")
                        End If

                        If estacaCurva = estacaEstrutura Then
                            matrizTodasEstruturas(k, 17) = matrizCurva(l, 0)
                            matrizTodasEstruturas(k, 18) = matrizCurva(l, 1)
                            matrizTodasEstruturas(k, 19) = matrizCurva(l, 2)
                            matrizTodasEstruturas(k, 20) = matrizCurva(l, 3)
                        End If

                    Else
                        estacaCurva = Format(CDbl(matrizCurva(l, 0)), "#0.0000")
                        If Not matrizTodasEstruturas(k, 6) Is Nothing Then
                            estacaEstrutura = Format(CDbl(matrizTodasEstruturas(k, 6)), "#0.0000")
                        End If
                        If estacaCurva = estacaEstrutura Then
                            matrizTodasEstruturas(k, 17) = matrizCurva(l, 0)
                            matrizTodasEstruturas(k, 18) = matrizCurva(l, 1)
                            matrizTodasEstruturas(k, 19) = matrizCurva(l, 2)
                            matrizTodasEstruturas(k, 20) = matrizCurva(l, 3)
                        End If


                    End If
                Next
            Next
        End If
        'The second part of the block relates to spiral-curve-spiral

        If matrizEspiralCurvaEspiral(0, 0) IsNot Nothing Then
            ' Same matching for the arc of each spiral-curve-spiral group. Its row carries an EC,
            ' so the match is on column 6.
            For l = 0 To linhaSCS - 1

                For k = 0 To linhaEstrutura - 1
                    estacaEstrutura = 0
                    If matrizTodasEstruturas(k, 6) Is Nothing Then

                        estacaCurva = Format(CDbl(matrizEspiralCurvaEspiral(l, 0)), "#0.0000")

                        If Not matrizTodasEstruturas(k, 0) Is Nothing Then
                            estacaEstrutura = Format(CDbl(matrizTodasEstruturas(k, 0)), "#0.0000")
                        End If

                        If estacaCurva = estacaEstrutura Then
                            matrizTodasEstruturas(k, 17) = matrizEspiralCurvaEspiral(l, 0)
                            matrizTodasEstruturas(k, 18) = matrizEspiralCurvaEspiral(l, 1)
                            matrizTodasEstruturas(k, 19) = matrizEspiralCurvaEspiral(l, 2)
                            matrizTodasEstruturas(k, 20) = matrizEspiralCurvaEspiral(l, 3)
                        End If

                    Else
                        estacaCurva = Format(CDbl(matrizEspiralCurvaEspiral(l, 0)), "#0.0000")
                        If Not matrizTodasEstruturas(k, 6) Is Nothing Then
                            estacaEstrutura = Format(CDbl(matrizTodasEstruturas(k, 6)), "#0.0000")
                        End If
                        If estacaCurva = estacaEstrutura Then
                            matrizTodasEstruturas(k, 17) = matrizEspiralCurvaEspiral(l, 0)
                            matrizTodasEstruturas(k, 18) = matrizEspiralCurvaEspiral(l, 1)
                            matrizTodasEstruturas(k, 19) = matrizEspiralCurvaEspiral(l, 2)
                            matrizTodasEstruturas(k, 20) = matrizEspiralCurvaEspiral(l, 3)
                        End If


                    End If
                Next
            Next

        End If

        Dim ultimaLinha As Integer = linhaEstrutura - 1
        For l = 0 To linhaPIsOK - 1
            If (Not matrizTodasEstruturas(k, 6) Is Nothing Or Not matrizTodasEstruturas(k, 9) Is Nothing) And (matrizPIsOK(l, 3) = "PI") And (Val(matrizPIsOK(l, 0)) >= Val(matrizTodasEstruturas(k, 6)) And matrizPIsOK(l, 0) <= matrizTodasEstruturas(k, 9)) Then
                matrizTodasEstruturas(k, 15) = matrizPIsOK(l, 1)
                matrizTodasEstruturas(k, 16) = matrizPIsOK(l, 2)
            ElseIf (matrizTodasEstruturas(k, 6) Is Nothing And matrizTodasEstruturas(k, 9) Is Nothing) And (matrizPIsOK(l, 3) = "CPI") And (Val(matrizPIsOK(l, 0)) >= Val(matrizTodasEstruturas(k, 0)) And Val(matrizPIsOK(l, 0)) <= Val(matrizTodasEstruturas(k, 3))) Then
                matrizTodasEstruturas(k, 15) = matrizPIsOK(l, 1)
                matrizTodasEstruturas(k, 16) = matrizPIsOK(l, 2)
            End If
        Next

        ' Fills PI coordinates only where columns 15 and 16 are still empty, so tangent PI data is
        ' never replaced and the first fitting PI in station order wins. Rows with an EC or CE
        ' take a "PI" between their EC and CE stations; rows with neither take a "CPI" between
        ' their start and end stations.
        For k = 0 To linhaFinal - 1

            For l = 0 To linhaPIsOK - 1
                If (Not matrizTodasEstruturas(k, 6) Is Nothing Or Not matrizTodasEstruturas(k, 9) Is Nothing) And (matrizPIsOK(l, 3) = "PI") And (Val(matrizPIsOK(l, 0)) >= Val(matrizTodasEstruturas(k, 6)) And matrizPIsOK(l, 0) <= matrizTodasEstruturas(k, 9)) And matrizTodasEstruturas(k, 15) Is Nothing And matrizTodasEstruturas(k, 16) Is Nothing Then
                    matrizTodasEstruturas(k, 15) = matrizPIsOK(l, 1)
                    matrizTodasEstruturas(k, 16) = matrizPIsOK(l, 2)
                ElseIf (matrizTodasEstruturas(k, 6) Is Nothing And matrizTodasEstruturas(k, 9) Is Nothing) And (matrizPIsOK(l, 3) = "CPI") And (Val(matrizPIsOK(l, 0)) >= Val(matrizTodasEstruturas(k, 0)) And Val(matrizPIsOK(l, 0)) <= Val(matrizTodasEstruturas(k, 3))) And matrizTodasEstruturas(k, 15) Is Nothing And matrizTodasEstruturas(k, 16) Is Nothing Then
                    matrizTodasEstruturas(k, 15) = matrizPIsOK(l, 1)
                    matrizTodasEstruturas(k, 16) = matrizPIsOK(l, 2)
                End If
            Next

        Next
        ' Rows for INÍCIO, two per merged row and FIM.
        dadosfinais = New Object(2 * linhaFinal + 3, 30) {}
        ' Same bounds as dadosfinais. For example, 2 merged rows give 8 table rows: INÍCIO, two
        ' pairs, and FIM.
        dadosfinaisRowSpan = New Integer(2 * linhaFinal + 3, 30) {}

        ' Numbers the element pairs from 1; INÍCIO and FIM carry labels instead.
        Dim contador As Integer = 1
        linha = 0
        Dim estacaFimElemento As Double = 1
        Dim estacaFimCurva As Double = 2
        If (matrizTodasEstruturas(0, 0) IsNot Nothing) And (matrizTodasEstruturas(0, 0) = inicioAlinhamentoEstaca) Then
            estacaFimElemento = FormatNumber(matrizTodasEstruturas(0, 0), 5)
            estacaFimCurva = FormatNumber(matrizTodasEstruturas(0, 17), 5)

            dadosfinais(0, 3) = ""
        End If
        ' INÍCIO occupies rows 0 and 1, and the element pairs start at row 2.
        dadosfinais(0, 0) = "INÍCIO"
        dadosfinaisRowSpan(0, 0) = 2
        dadosfinais(0, 1) = "Y"
        dadosfinais(1, 1) = "X"

        'Se estiver realizando apenas uma exportação divida pode ser que não haja Ponto Inicial a imprimir neste momento, por isso a checagem do IF abaixo
        If Val(matrizPontoInicial(0, 1)) <> Val(matrizTodasEstruturas(0, 15)) Then
            dadosfinais(0, 2) = CDbl(matrizPontoInicial(0, 1))
            dadosfinais(1, 2) = CDbl(matrizPontoInicial(0, 2))
            dadosfinais(0, 3) = ""

            'Válvula para contornar o problema que resulta em erro caso não haja azimute inicial para dividir,
            'devido a exportação de partes das tabelas
            If (matrizTodasEstruturas(0, 14) Is Nothing) Then
                dadosfinais(1, 3) = ""
            Else
                ' Every station and azimuth text in the table goes through the same rplDe to
                ' rplPara replacement.
                dadosfinais(1, 3) = matrizTodasEstruturas(0, 14).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            End If

            dadosfinaisRowSpan(1, 3) = 2

            dadosfinais(0, 4) = ""
            dadosfinais(1, 4) = ""
            dadosfinais(0, 5) = ""
            dadosfinais(1, 5) = ""
            dadosfinais(0, 6) = ""
            dadosfinais(1, 6) = ""
            dadosfinais(0, 7) = ""
            dadosfinais(1, 7) = ""
            dadosfinais(0, 8) = ""
            dadosfinais(1, 8) = ""
            dadosfinais(0, 9) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizPontoInicial(0, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)

            dadosfinaisRowSpan(0, 9) = 2
            dadosfinais(0, 10) = ""
            dadosfinaisRowSpan(0, 10) = 2
            dadosfinais(0, 11) = ""
            dadosfinaisRowSpan(0, 11) = 2
            dadosfinais(0, 12) = ""
            dadosfinaisRowSpan(0, 12) = 2
            ' Offsets for the pair loop: azimuths start at merged row 1, because row 0's azimuth
            ' is already on the INÍCIO X row. Centres and elements start at row 0.
            linhaAZM = 1
            linhaCentro = 0
            linhaElemento = 0

        Else
            ' INÍCIO here shows the first merged row's PI, centre, start, optional EC and CE, end
            ' and stations.
            dadosfinais(0, 2) = CDbl(matrizTodasEstruturas(0, 15))
            dadosfinais(1, 2) = CDbl(matrizTodasEstruturas(0, 16))
            dadosfinais(0, 3) = ""
            dadosfinais(1, 3) = ""
            dadosfinaisRowSpan(1, 3) = 2
            dadosfinais(0, 4) = CDbl(matrizTodasEstruturas(0, 19))
            dadosfinais(1, 4) = CDbl(matrizTodasEstruturas(0, 20))
            dadosfinais(0, 5) = CDbl(matrizTodasEstruturas(0, 1))
            dadosfinais(1, 5) = CDbl(matrizTodasEstruturas(0, 2))

            ' When an EC exists the CE coordinates are read too. CDbl of a missing cell gives 0.
            If (Not matrizTodasEstruturas(0, 6) Is Nothing) Then
                dadosfinais(0, 6) = CDbl(matrizTodasEstruturas(0, 7))
                dadosfinais(1, 6) = CDbl(matrizTodasEstruturas(0, 8))
                dadosfinais(0, 7) = CDbl(matrizTodasEstruturas(0, 10))
                dadosfinais(1, 7) = CDbl(matrizTodasEstruturas(0, 11))
            Else
                dadosfinais(0, 6) = ""
                dadosfinais(1, 6) = ""
                dadosfinais(0, 7) = ""
                dadosfinais(1, 7) = ""
            End If
            dadosfinais(0, 8) = CDbl(matrizTodasEstruturas(0, 4))
            dadosfinais(1, 8) = CDbl(matrizTodasEstruturas(0, 5))

            dadosfinais(0, 9) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(0, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            dadosfinaisRowSpan(0, 9) = 2
            If (matrizTodasEstruturas(0, 6) Is Nothing) Or (matrizTodasEstruturas(0, 9) IsNot Nothing) Then 'Coloquei a CPI por ela ses proveniente de IPs antigos
                If Not matrizTodasEstruturas(0, 6) Is Nothing Then
                    dadosfinais(0, 10) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(0, 6))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    dadosfinaisRowSpan(0, 10) = 2
                Else
                    dadosfinais(0, 10) = ""

                    dadosfinaisRowSpan(0, 10) = 2
                End If
                If Not matrizTodasEstruturas(0, 9) Is Nothing Then
                    dadosfinais(0, 11) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(0, 9))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    dadosfinaisRowSpan(0, 11) = 2
                Else
                    dadosfinais(0, 11) = ""

                    dadosfinaisRowSpan(0, 11) = 2
                End If

            Else
                dadosfinais(0, 10) = ""
                dadosfinaisRowSpan(0, 10) = 2
                dadosfinais(0, 11) = ""
                dadosfinaisRowSpan(0, 11) = 2
            End If

            dadosfinais(0, 12) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(0, 3))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            dadosfinaisRowSpan(0, 12) = 2

            ' Row 0's element and centre are printed here, so the loop starts them at row 1.
            ' Azimuths restart at 0 so row 0's azimuth appears on the first pair's X row.
            linhaCentro = 1
            linhaElemento = 1
            linhaAZM = 0

        End If


        linha = 2

        ' PI uses l, while azimuth, centre and element use their own indices, and all advance once
        ' per pair. For example, after the second INÍCIO case the first pair shows row 0's PI but
        ' row 1's centre and element data.
        For l = 0 To linhaFinal - 1

            dadosfinais(linha, 0) = contador

            dadosfinaisRowSpan(linha, 0) = 2
            contador = contador + 1

            dadosfinais(linha, 1) = "Y"
            dadosfinais(linha + 1, 1) = "X"
            ' CDbl of an empty cell gives 0, so rows without a PI print 0 here.
            dadosfinais(linha, 2) = CDbl(matrizTodasEstruturas(l, 15))
            dadosfinais(linha + 1, 2) = CDbl(matrizTodasEstruturas(l, 16))


            ' Written on the X row with span 2, so the azimuth sits between this PI and the next
            ' pair's PI. The index advances even when blank, keeping the pairs in step.
            If Not matrizTodasEstruturas(linhaAZM, 14) Is Nothing Then
                dadosfinais(linha + 1, 3) = matrizTodasEstruturas(linhaAZM, 14).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                dadosfinaisRowSpan(linha + 1, 3) = 2
                linhaAZM = linhaAZM + 1
            Else
                dadosfinais(linha + 1, 3) = ""

                dadosfinaisRowSpan(linha + 1, 3) = 2
                linhaAZM = linhaAZM + 1

            End If


            ' The centre index advances whether or not a centre was found, for the same reason.
            If matrizTodasEstruturas(linhaCentro, 19) IsNot Nothing Then

                dadosfinais(linha, 4) = CDbl(matrizTodasEstruturas(linhaCentro, 19))
                dadosfinais(linha + 1, 4) = CDbl(matrizTodasEstruturas(linhaCentro, 20))
                linhaCentro = linhaCentro + 1
            Else
                dadosfinais(linha, 4) = ""
                dadosfinais(linha + 1, 4) = ""
                linhaCentro = linhaCentro + 1
            End If


            ' Rows with a start station describe a curve element. Tangent-only rows fall to the
            ' Else branch.
            If matrizTodasEstruturas(linhaElemento, 0) IsNot Nothing Then
                dadosfinais(linha, 5) = CDbl(matrizTodasEstruturas(linhaElemento, 1))
                dadosfinais(linha + 1, 5) = CDbl(matrizTodasEstruturas(linhaElemento, 2))

                dadosfinais(linha, 9) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(linhaElemento, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                dadosfinaisRowSpan(linha, 9) = 2
                If (Not matrizTodasEstruturas(linhaElemento, 6) Is Nothing) Or (Not matrizTodasEstruturas(linhaElemento, 9) Is Nothing) Then
                    ' Rows holding an EC start at a TE and read columns 1 and 2 in reverse, so the
                    ' Y row takes column 2. The TE branch stores easting in column 1 and northing
                    ' in column 2. A row with a CE but no EC starts at a PC and keeps the order set
                    ' above. Change these places together or start coordinates land on the wrong
                    ' rows.
                    If Not matrizTodasEstruturas(linhaElemento, 6) Is Nothing Then
                        dadosfinais(linha, 5) = CDbl(matrizTodasEstruturas(linhaElemento, 2))
                        dadosfinais(linha + 1, 5) = CDbl(matrizTodasEstruturas(linhaElemento, 1))
                    End If

                    dadosfinais(linha, 6) = CDbl(matrizTodasEstruturas(linhaElemento, 7))
                    dadosfinais(linha + 1, 6) = CDbl(matrizTodasEstruturas(linhaElemento, 8))


                    If Not matrizTodasEstruturas(linhaElemento, 6) Is Nothing Then
                        dadosfinais(linha, 10) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(linhaElemento, 6))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                        dadosfinaisRowSpan(linha, 10) = 2
                    Else
                        ' "." marks a missing EC or CE on a row that has the other one. Rows with
                        ' neither get "".
                        dadosfinais(linha, 10) = "."

                        dadosfinaisRowSpan(linha, 10) = 2
                    End If

                    dadosfinais(linha, 7) = CDbl(matrizTodasEstruturas(linhaElemento, 10))
                    dadosfinais(linha + 1, 7) = CDbl(matrizTodasEstruturas(linhaElemento, 11))

                    If Not matrizTodasEstruturas(linhaElemento, 9) Is Nothing Then
                        dadosfinais(linha, 11) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(linhaElemento, 9))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                        dadosfinaisRowSpan(linha, 11) = 2
                    Else
                        dadosfinais(linha, 11) = "."

                        dadosfinaisRowSpan(linha, 11) = 2
                    End If
                Else
                    dadosfinais(linha, 6) = ""
                    dadosfinais(linha + 1, 6) = ""
                    dadosfinais(linha, 10) = ""
                    dadosfinaisRowSpan(linha, 10) = 2
                    dadosfinais(linha, 7) = ""
                    dadosfinais(linha + 1, 7) = ""
                    dadosfinais(linha, 11) = ""
                    dadosfinaisRowSpan(linha, 11) = 2
                End If

                dadosfinais(linha, 8) = CDbl(matrizTodasEstruturas(linhaElemento, 4))
                dadosfinais(linha + 1, 8) = CDbl(matrizTodasEstruturas(linhaElemento, 5))

                dadosfinais(linha, 12) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(linhaElemento, 3))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                dadosfinaisRowSpan(linha, 12) = 2
                linhaElemento = linhaElemento + 1

            Else
                ' Tangent-only row: coordinates and EC, CE and end stations are blank.
                dadosfinais(linha, 4) = ""
                dadosfinais(linha + 1, 4) = ""
                dadosfinais(linha, 5) = ""
                dadosfinais(linha + 1, 5) = ""
                ' With no curve start or end, the start-station column shows the tangent's end
                ' station from column 13.
                If (matrizTodasEstruturas(linhaElemento, 0) Is Nothing) And (matrizTodasEstruturas(linhaElemento, 3) Is Nothing) Then
                    dadosfinais(linha, 9) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(linhaElemento, 13))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    dadosfinaisRowSpan(linha, 9) = 2
                End If

                dadosfinais(linha, 6) = ""
                dadosfinais(linha + 1, 6) = ""
                dadosfinais(linha, 10) = ""
                dadosfinaisRowSpan(linha, 10) = 2
                dadosfinais(linha, 7) = ""
                dadosfinais(linha + 1, 7) = ""
                dadosfinais(linha, 11) = ""
                dadosfinaisRowSpan(linha, 11) = 2
                dadosfinais(linha, 8) = ""
                dadosfinais(linha + 1, 8) = ""
                dadosfinais(linha, 12) = ""
                dadosfinaisRowSpan(linha, 12) = 2
                linhaElemento = linhaElemento + 1

            End If
            ' Next pair; after the loop linha points just past the last pair.
            linha = linha + 2
        Next
        ' Both values stay 0 unless the last merged row has an element end and an arc end. The
        ' three cases below choose how FIM is written.
        estacaFimElemento = 0
        estacaFimCurva = 0
        ' Both values are rounded to six decimals, so tiny differences still count as equal.
        If matrizTodasEstruturas(linhaFinal - 1, 3) IsNot Nothing And matrizTodasEstruturas(linhaFinal - 1, 18) IsNot Nothing Then
            estacaFimElemento = FormatNumber(CDbl(matrizTodasEstruturas(linhaFinal - 1, 3)), 6)
            estacaFimCurva = FormatNumber(CDbl(matrizTodasEstruturas(linhaFinal - 1, 18)), 6)
        End If
        ' The last element ends away from its arc end. The last pair itself is relabelled FIM and
        ' shows the alignment end station.
        If (estacaFimElemento <> estacaFimCurva) And estacaFimElemento <> 0 And estacaFimCurva <> 0 Then
            dadosfinais(linha - 2, 0) = "FIM"
            dadosfinaisRowSpan(linha - 2, 0) = 2
            dadosfinais(linha - 1, 3) = ""
            If dadosfinaisRowSpan(linha - 2, 12) = 2 Then
                dadosfinais(linha - 2, 12) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, CDbl(fimAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                dadosfinaisRowSpan(linha - 2, 12) = 2
            End If
        End If

        ' And binds tighter than Or, so this reads as equal and both nonzero, or both zero.
        If (estacaFimElemento = estacaFimCurva) And estacaFimElemento <> 0 And estacaFimCurva <> 0 Or (estacaFimElemento = estacaFimCurva) And estacaFimElemento = 0 And estacaFimCurva = 0 Then
            If (estacaFimElemento = estacaFimCurva) And estacaFimElemento = 0 And estacaFimCurva = 0 Then
                ' Both zero, for example when the alignment ends on a tangent-only row. FIM then
                ' overwrites the last pair instead of adding one.
                linha = linha - 2
            Else
                ' Equal and nonzero: FIM is appended after the last pair.
                dadosfinais(linha, 3) = ""
            End If

            dadosfinais(linha, 0) = "FIM"
            dadosfinaisRowSpan(linha, 0) = 2
            dadosfinais(linha, 1) = "Y"
            dadosfinais(linha + 1, 1) = "X"
            ' Coordinates come from the last geometry point of type 258 seen in the walk.
            dadosfinais(linha, 2) = matrizPontoFinal(0, 1)
            dadosfinais(linha + 1, 2) = matrizPontoFinal(0, 2)
            dadosfinais(linha + 1, 3) = ""
            ' Span 1 here, unlike the span 2 used for azimuth cells.
            dadosfinaisRowSpan(linha + 1, 3) = 1
            dadosfinais(linha, 4) = ""
            dadosfinais(linha + 1, 4) = ""
            dadosfinais(linha + 1, 5) = ""
            dadosfinais(linha, 6) = ""
            dadosfinais(linha + 1, 6) = ""
            dadosfinais(linha, 7) = ""
            dadosfinais(linha + 1, 7) = ""
            dadosfinais(linha, 8) = ""
            dadosfinais(linha + 1, 8) = ""
            dadosfinais(linha, 9) = ""
            dadosfinaisRowSpan(linha, 9) = 2
            dadosfinais(linha, 10) = ""
            dadosfinaisRowSpan(linha, 10) = 2
            dadosfinais(linha, 11) = ""
            dadosfinaisRowSpan(linha, 11) = 2

            dadosfinais(linha, 12) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizPontoFinal(0, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            dadosfinaisRowSpan(linha, 12) = 2

            linha = linha + 2
        End If
        ' linhaFinal now counts table rows. For example, tangent-arc-tangent gives INÍCIO in rows
        ' 0-1, pairs in rows 2-5, and FIM overwriting rows 4-5, so linhaFinal is 6.
        linhaFinal = linha
    End Function

    ''' <summary>
    ''' Rebuilds listaDados with one ViaPermanente per alignment entity, then sizes the
    ''' matrizFinalPE buffers.
    ''' </summary>
    Public Function ExtractDataPontosNotaveisAlinhHorizontalComplementar(ByVal oAlignment As AeccAlignment, ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean
        Dim values(4)
        Dim stations As AeccAlignmentStations
        stations = oAlignment.GetStations(AeccStationType.aeccGeometryPoint, 0, 0)
        Dim oStationSettings As AeccSettingsStation
        oStationSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

        ReDim g_oAlignDataArr2(stations.Count)
        ' Declared As String here, unlike the untyped Object copies in ExtractDataPontosNotaveis.
        Dim matrizPontoInicial(1, 3) As String
        Dim matrizPontoFinal(1, 3) As String

        matrizPontosNotaveis = New Object(stations.Count, 30) {} 'Salva dados de Pontos Notáveis dos elementos
        linhaPontosNotaveis = 0 'Compartilhada com o módulo que extrai os pontos de InícioeFim das curvas e espirais
        If (matrizPontosNotaveis(0, 0) Is Nothing And Not matrizPontosNotaveis(0, 3) Is Nothing) And (inicioAlinhamentoEstaca <= matrizPontosNotaveis(0, 3)) Then
            matrizPontosNotaveis(0, 0) = inicioAlinhamentoEstaca
            matrizPontosNotaveis(0, 1) = inicioAlinhamentoNorte
            matrizPontosNotaveis(0, 2) = inicioAlinhamentoEste
        End If

        If (matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing And Not matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing) And (fimAlinhamentoEstaca >= matrizPontosNotaveis(linhaPontosNotaveis, 0)) Then
            matrizPontosNotaveis(linhaPontosNotaveis, 3) = fimAlinhamentoEstaca
            matrizPontosNotaveis(linhaPontosNotaveis, 4) = fimAlinhamentoNorte
            matrizPontosNotaveis(linhaPontosNotaveis, 5) = fimAlinhamentoEste
            linhaPontosNotaveis = linhaPontosNotaveis + 1
        End If

        matrizPontosExtras = New Object(stations.Count, 30) {}
        matrizTeste = New Object(stations.Count, 15) {}
        linhaPontosExtras = 0
        ' Drops the previous run's records, since the list lives at module level.
        listaDados.Clear()
        Dim numeroElementos As Integer = oAlignment.Entities.Count - 1

        ' One record is added per entity, including types with no case, so list index i matches
        ' entity index i.
        For i = 0 To numeroElementos
            'Class of files used to record Entities of Horizontal Alignment
            Dim tabela As ViaPermanente = New ViaPermanente
            ' Every field starts at 0 or "", so a case that does not set a field leaves that
            ' default.
            tabela.tipoElemento = ""
            tabela.estaca = 0
            tabela.d = 0
            tabela.azimuteT = 0
            tabela.estacaInicial = 0
            tabela.estacaFinal = 0
            tabela.tipo = ""
            tabela.lc = 0
            tabela.lx = 0
            tabela.yc = 0
            tabela.p = 0
            tabela.a = 0
            tabela.azimuteInicial = 0
            tabela.azimuteFinal = 0
            tabela.sc = 0
            tabela.lr = 0
            tabela.s = 0
            tabela.r = 0
            tabela.dc = 0
            tabela.tc = 0
            tabela.ac = 0
            tabela.norteInicial = 0
            tabela.norteFinal = 0
            tabela.esteInicial = 0
            tabela.esteFinal = 0
            tabela.circInicialNorteInicial = 0
            tabela.circInicialNorteFinal = 0
            tabela.circInicialEsteInicial = 0
            tabela.circInicialEsteFinal = 0
            tabela.circFinalNorteInicial = 0
            tabela.circFinalNorteFinal = 0
            tabela.circFinalEsteInicial = 0
            tabela.circFinalEsteFinal = 0
            tabela.centroEspiralNorte = 0
            tabela.centroEspiralEste = 0

            Dim tipo As AeccAlignmentEntityType

            tipo = oAlignment.Entities.Item(i).Type


            Select Case tipo

                Case AeccAlignmentEntityType.aeccTangent


                    'Obtém TODOS os dados que VOCÊ desejar de cada elemento
                    Dim parcela As AeccAlignmentTangent = oAlignment.Entities.Item(i)

                    ' Tangents record length in d, direction in azimuteT and start and end
                    ' coordinates. Tangents and every spiral type set estaca; arcs leave it at 0.
                    tabela.tipoElemento = "TANGENTE"
                    tabela.d = parcela.Length
                    tabela.azimuteT = parcela.Direction
                    tabela.estacaInicial = parcela.StartingStation
                    tabela.estacaFinal = parcela.EndingStation
                    tabela.estaca = parcela.StartingStation
                    tabela.esteInicial = parcela.StartEasting
                    tabela.esteFinal = parcela.EndEasting
                    tabela.norteInicial = parcela.StartNorthing
                    tabela.norteFinal = parcela.EndNorthing
                    tabela.tipo = parcela.Type.ToString()

                Case AeccAlignmentEntityType.aeccArc

                    Dim parcela As AeccAlignmentArc = oAlignment.Entities.Item(i)

                    ' Arcs keep their centre and PI in the circInicial fields, and the external
                    ' tangent in tc.
                    tabela.tipoElemento = "CURVA CIRCULAR"
                    tabela.r = parcela.Radius
                    tabela.dc = parcela.Length
                    tabela.tc = parcela.ExternalTangent
                    tabela.azimuteInicial = parcela.StartDirection
                    tabela.azimuteFinal = parcela.EndDirection
                    tabela.ac = parcela.Delta
                    tabela.estacaInicial = parcela.StartingStation
                    tabela.estacaFinal = parcela.EndingStation
                    tabela.norteInicial = parcela.StartNorthing
                    tabela.norteFinal = parcela.EndNorthing
                    tabela.esteInicial = parcela.StartEasting
                    tabela.esteFinal = parcela.EndEasting
                    tabela.tipo = parcela.Type.ToString()
                    tabela.circInicialNorteInicial = parcela.CenterNorthing
                    tabela.circInicialNorteFinal = parcela.PINorthing
                    tabela.circInicialEsteInicial = parcela.CenterEasting
                    tabela.circInicialEsteFinal = parcela.PIEasting

                Case AeccAlignmentEntityType.aeccSpiral
                    Dim parcela As AeccAlignmentSpiral = oAlignment.Entities.Item(i)

                    tabela.tipoElemento = "ESPIRAL"
                    tabela.estaca = parcela.StartingStation
                    tabela.estacaInicial = parcela.StartingStation
                    tabela.estacaFinal = parcela.EndingStation
                    tabela.norteInicial = parcela.StartNorthing
                    tabela.norteFinal = parcela.EndNorthing
                    tabela.esteInicial = parcela.StartEasting
                    tabela.esteFinal = parcela.EndEasting
                    tabela.centroEspiralNorte = parcela.SPINorthing
                    tabela.centroEspiralEste = parcela.SPIEasting
                    tabela.lc = parcela.Length
                    ' lx, yc, p, lr and s are not read from the spiral; they receive -1000000000
                    ' instead of 0.
                    tabela.lx = -1000000000
                    tabela.yc = -1000000000
                    tabela.p = -1000000000
                    tabela.a = parcela.A
                    tabela.azimuteInicial = parcela.StartDirection
                    tabela.azimuteFinal = parcela.EndDirection
                    ' sc holds the spiral's Delta, and a holds its A value.
                    tabela.sc = parcela.Delta
                    tabela.lr = -1000000000
                    tabela.s = -1000000000
                    tabela.tipo = parcela.Type.ToString()

                Case AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup
                    Dim parcela As AeccAlignmentSCSGroup = oAlignment.Entities.Item(i)
                    ' Labelled "ESPIRAL" like plain spirals; only tipo, from Type.ToString, tells
                    ' them apart.
                    tabela.tipoElemento = "ESPIRAL"
                    tabela.estaca = parcela.StartingStation
                    tabela.estacaInicial = parcela.StartingStation
                    tabela.estacaFinal = parcela.EndingStation
                    tabela.r = parcela.Arc.Radius
                    tabela.dc = parcela.Arc.Length
                    tabela.tc = parcela.Arc.ExternalTangent
                    tabela.azimuteInicial = parcela.Arc.StartDirection
                    tabela.azimuteFinal = parcela.Arc.EndDirection
                    tabela.ac = parcela.Arc.Delta
                    ' For this group the circInicial fields span the group start to the arc start,
                    ' and the circFinal fields span the arc end to the group end; the plain start
                    ' and end fields, which the TS and SC rows print, hold the group's ends.
                    tabela.norteInicial = parcela.StartNorthing
                    tabela.esteInicial = parcela.StartEasting
                    tabela.norteFinal = parcela.EndNorthing
                    tabela.esteFinal = parcela.EndEasting
                    tabela.circInicialNorteInicial = parcela.StartNorthing
                    tabela.circInicialNorteFinal = parcela.Arc.StartNorthing
                    tabela.circInicialEsteInicial = parcela.StartEasting
                    tabela.circInicialEsteFinal = parcela.Arc.StartEasting
                    tabela.circFinalNorteInicial = parcela.Arc.EndNorthing
                    tabela.circFinalNorteFinal = parcela.EndNorthing
                    tabela.circFinalEsteInicial = parcela.Arc.EndEasting
                    tabela.circFinalEsteFinal = parcela.EndEasting
                    tabela.tipo = parcela.Type.ToString()

                ' For the spiral-curve group, A comes from SpiralIn, and directions and delta come
                ' from ArcOut; the group PI goes into centroEspiral.
                Case AeccAlignmentEntityType.aeccSpiralCurveGroup
                    Dim parcela As AeccAlignmentSCGroup = oAlignment.Entities.Item(i)
                    tabela.tipoElemento = "ESPIRAL"
                    tabela.estaca = parcela.StartingStation
                    tabela.estacaInicial = parcela.StartingStation
                    tabela.estacaFinal = parcela.EndingStation
                    tabela.norteInicial = parcela.StartNorthing
                    tabela.norteFinal = parcela.EndNorthing
                    tabela.esteInicial = parcela.StartEasting
                    tabela.esteFinal = parcela.EndEasting
                    tabela.centroEspiralNorte = parcela.PINorthing
                    tabela.centroEspiralEste = parcela.PIEasting
                    tabela.lc = parcela.Length
                    tabela.lx = -1000000000
                    tabela.yc = -1000000000
                    tabela.p = -1000000000
                    tabela.a = parcela.SpiralIn.A
                    tabela.azimuteInicial = parcela.ArcOut.StartDirection
                    tabela.azimuteFinal = parcela.ArcOut.EndDirection
                    tabela.sc = parcela.ArcOut.Delta
                    tabela.lr = -1000000000
                    tabela.s = -1000000000
                    tabela.tipo = parcela.Type.ToString()

                ' Mirror of the spiral-curve case: A from SpiralOut, and directions and delta from
                ' ArcIn.
                Case AeccAlignmentEntityType.aeccCurveSpiralGroup
                    Dim parcela As AeccAlignmentCSGroup = oAlignment.Entities.Item(i)
                    tabela.tipoElemento = "ESPIRAL"
                    tabela.estaca = parcela.StartingStation
                    tabela.estacaInicial = parcela.StartingStation
                    tabela.estacaFinal = parcela.EndingStation
                    tabela.norteInicial = parcela.StartNorthing
                    tabela.norteFinal = parcela.EndNorthing
                    tabela.esteInicial = parcela.StartEasting
                    tabela.esteFinal = parcela.EndEasting
                    tabela.centroEspiralNorte = parcela.PINorthing
                    tabela.centroEspiralEste = parcela.PIEasting
                    tabela.lc = parcela.Length
                    tabela.lx = -1000000000
                    tabela.yc = -1000000000
                    tabela.p = -1000000000
                    tabela.a = parcela.SpiralOut.A
                    tabela.azimuteInicial = parcela.ArcIn.StartDirection
                    tabela.azimuteFinal = parcela.ArcIn.EndDirection
                    tabela.sc = parcela.ArcIn.Delta
                    tabela.lr = -1000000000
                    tabela.s = -1000000000
                    tabela.tipo = parcela.Type.ToString()
                ' Other entity types still reach listaDados.Add with every field at its default.
                Case Else

            End Select
            listaDados.Add(tabela)

        Next

        ' Sized at stations.Count * 15 + 1 rows by 16 columns, with the fill counter reset.
        matrizFinalPE = New Object(stations.Count * 15, 15) {}
        matrizFinalPERowSpan = New Integer(stations.Count * 15, 15) {}
        linhaFinalPE = 0
        ' The caller discards this value.
        Return False
    End Function

    ''' <summary>
    ''' Bubble sort, ascending on column 0, over the first linhaAZM rows, moving columns 0-4
    ''' together. n rows take up to n(n-1)/2 comparisons; for example, 6 tangents take 15.
    ''' </summary>
    Public Function organizaAzimute()

        ' Object, so the stations stay numbers and compare as numbers after a swap.
        Dim estacaIni As Object 'Auxiliary variable to store the REGION [i]
        Dim estacaFim As Object
        Dim direcao As Object 'Auxiliary variable
        Dim nortePI, estePI As Object

        For limite = linhaAZM - 1 To 0 Step -1
            For j = 0 To limite - 1
                If matrizAzimute(j, 0) > matrizAzimute(j + 1, 0) Then

                    estacaIni = matrizAzimute(j, 0)
                    estacaFim = matrizAzimute(j, 1)
                    direcao = matrizAzimute(j, 2)
                    nortePI = matrizAzimute(j, 3)
                    estePI = matrizAzimute(j, 4)

                    matrizAzimute(j, 0) = matrizAzimute(j + 1, 0)
                    matrizAzimute(j, 1) = matrizAzimute(j + 1, 1)
                    matrizAzimute(j, 2) = matrizAzimute(j + 1, 2)
                    matrizAzimute(j, 3) = matrizAzimute(j + 1, 3)
                    matrizAzimute(j, 4) = matrizAzimute(j + 1, 4)

                    matrizAzimute(j + 1, 0) = estacaIni
                    matrizAzimute(j + 1, 1) = estacaFim
                    matrizAzimute(j + 1, 2) = direcao
                    matrizAzimute(j + 1, 3) = nortePI
                    matrizAzimute(j + 1, 4) = estePI

                End If
            Next
        Next
    End Function
    ''' <summary>
    ''' Bubble sort, ascending on column 0, over the first linhaCurva rows, moving four columns
    ''' together. For example, starts 300, 100, 200 become 100, 200, 300 after the first pass. The
    ''' String temporaries leave a swapped row's values as text, which the caller's CDbl and Format
    ''' reads convert back.
    ''' </summary>
    Public Function organizaCurva()

        Dim estacaIni As String 'Auxiliary variable to store the REGION [i]
        Dim estacaFim As String
        Dim norteCentro As String 'Auxiliary variable
        Dim esteCentro As String 'Auxiliary variable

        For limite = linhaCurva - 1 To 0 Step -1
            For j = 0 To limite - 1
                If matrizCurva(j, 0) > matrizCurva(j + 1, 0) Then

                    estacaIni = matrizCurva(j, 0)
                    estacaFim = matrizCurva(j, 1)
                    norteCentro = matrizCurva(j, 2)
                    esteCentro = matrizCurva(j, 3)

                    matrizCurva(j, 0) = matrizCurva(j + 1, 0)
                    matrizCurva(j, 1) = matrizCurva(j + 1, 1)
                    matrizCurva(j, 2) = matrizCurva(j + 1, 2)
                    matrizCurva(j, 3) = matrizCurva(j + 1, 3)

                    matrizCurva(j + 1, 0) = estacaIni
                    matrizCurva(j + 1, 1) = estacaFim
                    matrizCurva(j + 1, 2) = norteCentro
                    matrizCurva(j + 1, 3) = esteCentro
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Same bubble sort as organizaCurva, over the first linhaSCS rows of
    ''' matrizEspiralCurvaEspiral.
    ''' </summary>
    Public Sub organizaEspiralCurvaEspiral()
        Dim estacaIni As String 'Auxiliary variable to store the REGION [i]
        Dim estacaFim As String
        Dim norteCentro As String 'Auxiliary variable
        Dim esteCentro As String

        For limite = linhaSCS - 1 To 0 Step -1

            For j = 0 To limite - 1
                If matrizEspiralCurvaEspiral(j, 0) > matrizEspiralCurvaEspiral(j + 1, 0) Then
                    estacaIni = matrizEspiralCurvaEspiral(j, 0)
                    estacaFim = matrizEspiralCurvaEspiral(j, 1)
                    norteCentro = matrizEspiralCurvaEspiral(j, 2)
                    esteCentro = matrizEspiralCurvaEspiral(j, 3)

                    matrizEspiralCurvaEspiral(j, 0) = matrizEspiralCurvaEspiral(j + 1, 0)
                    matrizEspiralCurvaEspiral(j, 1) = matrizEspiralCurvaEspiral(j + 1, 1)
                    matrizEspiralCurvaEspiral(j, 2) = matrizEspiralCurvaEspiral(j + 1, 2)
                    matrizEspiralCurvaEspiral(j, 3) = matrizEspiralCurvaEspiral(j + 1, 3)

                    matrizEspiralCurvaEspiral(j + 1, 0) = estacaIni
                    matrizEspiralCurvaEspiral(j + 1, 1) = estacaFim
                    matrizEspiralCurvaEspiral(j + 1, 2) = norteCentro
                    matrizEspiralCurvaEspiral(j + 1, 3) = esteCentro

                End If
            Next

        Next
    End Sub

    ''' <summary>
    ''' Bubble sort, ascending on station, over the first linhaPIs rows, moving station, northing
    ''' and easting together.
    ''' </summary>
    Public Function organizaPIs()

        Dim estacaPI As String 'Auxiliary variable to store the REGION [i]
        Dim nortePI As String
        Dim estePI As String 'Auxiliary variable

        For limite = linhaPIs - 1 To 0 Step -1
            For i = 0 To limite - 1
                If matrizPIs(i, 0) > matrizPIs(i + 1, 0) Then

                    estacaPI = matrizPIs(i, 0)
                    nortePI = matrizPIs(i, 1)
                    estePI = matrizPIs(i, 2)

                    matrizPIs(i, 0) = matrizPIs(i + 1, 0)
                    matrizPIs(i, 1) = matrizPIs(i + 1, 1)
                    matrizPIs(i, 2) = matrizPIs(i + 1, 2)

                    matrizPIs(i + 1, 0) = estacaPI
                    matrizPIs(i + 1, 1) = nortePI
                    matrizPIs(i + 1, 2) = estePI

                End If
            Next

        Next

        For i = 0 To linhaPIs - 1

        Next

    End Function

    ''' <summary>
    ''' Bubble sort of the first linhaPIsOK rows by station. The label in column 3 moves with its
    ''' row, so each PI or CPI tag stays attached to its coordinates.
    ''' </summary>
    Public Function organizaPIsOK(ByVal oAlignment As AeccAlignment)

        Dim estacaPI As String 'Auxiliary variable to store the REGION [i]
        Dim nortePI As String
        Dim estePI As String 'Auxiliary variable
        Dim rotuloPI As String


        For limite = linhaPIsOK - 1 To 0 Step -1
            For i = 0 To limite - 1
                If matrizPIsOK(i, 0) > matrizPIsOK(i + 1, 0) Then

                    estacaPI = matrizPIsOK(i, 0)
                    nortePI = matrizPIsOK(i, 1)
                    estePI = matrizPIsOK(i, 2)
                    rotuloPI = matrizPIsOK(i, 3)

                    matrizPIsOK(i, 0) = matrizPIsOK(i + 1, 0)
                    matrizPIsOK(i, 1) = matrizPIsOK(i + 1, 1)
                    matrizPIsOK(i, 2) = matrizPIsOK(i + 1, 2)
                    matrizPIsOK(i, 3) = matrizPIsOK(i + 1, 3)

                    matrizPIsOK(i + 1, 0) = estacaPI
                    matrizPIsOK(i + 1, 1) = nortePI
                    matrizPIsOK(i + 1, 2) = estePI
                    matrizPIsOK(i + 1, 3) = rotuloPI

                End If
            Next

        Next

        For k = 0 To linhaPIsOK - 1
            Dim Estaca As String
            Dim X As String
            Dim Y As String

            Estaca = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizPIsOK(k, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
            X = matrizPIsOK(k, 1)
            Y = matrizPIsOK(k, 2)


        Next

    End Function


End Module
End Namespace

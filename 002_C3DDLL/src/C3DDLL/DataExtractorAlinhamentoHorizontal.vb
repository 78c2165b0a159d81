' Turns a horizontal alignment into tables held in module-level fields, which later printing and
' export read. ExtractDataPIAlinhHorizontal records the alignment's start and end station and
' coordinates, then calls ExtractDataPontosNotaveis. That function walks the geometry points into
' notable-point rows and reads tangent, arc and spiral-curve-spiral entities, which the organiza
' routines sort. It then merges everything by station into matrizTodasEstruturas and lays the
' result out in dadosfinais, two rows per item, with spans in dadosfinaisRowSpan.
' ExtractDataPIAlinhHorizComplementar records the same start and end, then builds matrizFinalPE
' with spiral and arc values per curve. Each run re-dimensions the arrays it fills, and linhaFinal
' is set by whichever table was built last.
Imports Autodesk.AECC.Interop.Land

Namespace C3DDLL

    Public Module DataExtractorAlinhamentoHorizontal

        '----------------------------------------------
        'Propriedades para armazenar informações sobre o alinhamento
        '----------------------------------------------

        'Variável para armazenar os dados do loop externo de pontos notáveis
        Public matrizPontosNotaveis As Object(,)
        ''' <summary>
        ''' Holds geometry points of type 276 and 277 found in the walk: column 0 station, 1
        ''' northing, 2 easting, 3 the label "PI" or "CPI". linhaPIsOK counts its filled rows,
        ''' organizaPIsOK sorts them by station, and the merge copies their coordinates into merged
        ''' rows that still lack a PI.
        ''' </summary>
        Public matrizPIsOK As Object(,)
        'Linhas dessa matriz
        Public linhaPIsOK As Integer
        ''' <summary>
        ''' Next free row of matrizPontosNotaveis, and after the walk its row count. Its columns are
        ''' 0-2 start station, northing and easting (a TE start keeps easting before northing), 3-5
        ''' end station, northing and easting, 6-8 EC, 9-11 CE, and 29 the label of the last point
        ''' written to the row; the other columns stay empty.
        ''' </summary>
        Public linhaPontosNotaveis As Integer

        'Geometria dos PIS e CPIs
        Public matrizPIs As Object(,)
        ''' <summary>
        ''' Count of rows in matrizPIs, which gathers station, northing and easting of each point of
        ''' type 258, 276, 277 or 278 and is sorted by organizaPIs.
        ''' </summary>
        Public linhaPIs As Integer

        'Variável para armazenar os dados da geometria do loop interno 

        Public matrizAzimute As Object(,)
        ''' <summary>
        ''' One row per arc entity, in entity order until organizaCurva sorts it: column 0 start
        ''' station, 1 end station, 2 centre northing, 3 centre easting. The curve pass matches
        ''' column 0 against merged rows and copies the four values into columns 17-20.
        ''' </summary>
        Public matrizCurva As Object(,)
        ''' <summary>
        ''' Same four columns as matrizCurva, taken from the inner arc of each spiral-curve-spiral
        ''' group, so column 0 is the arc start and lines up with the EC station of a spiral row.
        ''' </summary>
        Public matrizEspiralCurvaEspiral As Object(,)

        'linha desse loop interno
        Public linhaAZM As Integer
        ''' <summary>
        ''' Filled-row count of matrizCurva. linhaAZM above counts matrizAzimute the same way, but
        ''' the dadosfinais layout reuses it as a row cursor, so after ExtractDataPontosNotaveis it
        ''' no longer holds the tangent count.
        ''' </summary>
        Public linhaCurva As Integer
        ''' <summary>
        ''' Filled-row count of matrizEspiralCurvaEspiral; the spiral pass and its sort cover rows 0
        ''' to linhaSCS - 1 only.
        ''' </summary>
        Public linhaSCS As Integer

        'Variável para a matriz que recebe tudo
        Public matrizTodasEstruturas As Object(,)

        'Varivael para a matriz final com estrutura ok
        Public dadosfinais As Object(,)

        ''' <summary>
        ''' Same shape as dadosfinais. A 2 marks a cell drawn across its row and the next, 1 a
        ''' single row, and 0 (the default) a cell with no span set. linhaFinal below ends as the
        ''' used row count of dadosfinais or of matrizFinalPE, whichever function ran last.
        ''' </summary>
        Public dadosfinaisRowSpan As Integer(,)
        'Informações sobre a linha - controle

        Public linhaFinal As Integer

        'Início e fim do alinhamento
        Public inicioAlinhamentoEstaca As String
        ''' <summary>
        ''' These fields are String, so a station or coordinate assigned to them is kept as text,
        ''' and readers convert it back with CDbl or Val. They are assigned only when
        ''' PointLocationEx succeeds, so otherwise they keep the values of an earlier run.
        ''' </summary>
        Public inicioAlinhamentoNorte As String
        Public inicioAlinhamentoEste As String
        Public fimAlinhamentoEstaca As String
        Public fimAlinhamentoNorte As String
        Public fimAlinhamentoEste As String

        Public g_staInc As Double
        Public Const nDirectionIndex2 As Integer = 4
        Public Const nLastIndex2 As Integer = 4
        Public g_oAlignDataArr() As Object
        Public g_oAlignDataArr2() As Object

        ''' <summary>
        ''' Row cursor into dadosfinais. Items take two rows, so it moves by two, and at the end of
        ''' ExtractDataPontosNotaveis its value becomes linhaFinal.
        ''' </summary>
        Public linha As Integer

        'Dados complementares - pontos extras
        Public matrizPontosExtras As Object(,)
        ''' <summary>
        ''' Row cursor and count for matrizPontosExtras, whose rows are built around arcs: an arc
        ''' shares its row with a spiral written just before it when their directions meet.
        ''' </summary>
        Public linhaPontosExtras As Integer
        ''' <summary>
        ''' Two rows per curve item: the first holds the entry spiral and the arc, the second the
        ''' exit spiral. Columns are 0 item number, 1 deflection text, 2 spiral length, 3 spiral
        ''' delta in DMS, 4 TotalX, 5 TotalY, 6 LongTangent, 7 ShortTangent, 8 the value derived
        ''' from them, 9 radius, 10 arc delta in DMS, 11 external tangent, 12 arc length.
        ''' </summary>
        Public matrizFinalPE As Object(,)
        ''' <summary>
        ''' Spans for matrizFinalPE, same shape; columns 0, 1 and 9-12 get 2 on the first row of
        ''' each item, so those cells cover both spiral rows.
        ''' </summary>
        Public matrizFinalPERowSpan As Integer(,)
        ''' <summary>
        ''' Row cursor and count of matrizFinalPE; it ends at twice the number of curve items and is
        ''' copied into linhaFinal.
        ''' </summary>
        Public linhaFinalPE As Integer
        Public matrizTeste As Object(,)
        Public linhaMTeste As Integer

        '---------------------------------------
        'Formatação - pegadas do configurações do desenho
        '---------------------------------------

        Public Function FormatCoordSettings(ByVal dDis As Double) As String

            ' The settings object is read fresh on each call, so the current drawing's coordinate
            ' unit, precision, rounding and sign apply; Formata.FormatDistance does the
            ' formatting.
            Dim oCoordSettings As AeccSettingsCoordinate
            oCoordSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.CoordinateSettings

            FormatCoordSettings = Formata.FormatDistance(dDis, oCoordSettings.Unit.Value,
                                                  oCoordSettings.Precision.Value,
                                                  oCoordSettings.Rounding.Value,
                                                  oCoordSettings.Sign.Value, True)

        End Function

        ''' <summary>
        ''' Formats a distance with the unit, precision, rounding and sign of the drawing's ambient
        ''' alignment distance settings, through the same Formata.FormatDistance call that
        ''' FormatCoordSettings uses.
        ''' </summary>
        Public Function FormatDistSettings(ByVal dDis As Double) As String

            Dim oDistSettings As AeccSettingsDistance
            oDistSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DistanceSettings

            FormatDistSettings = Formata.FormatDistance(dDis, oDistSettings.Unit.Value, oDistSettings.Precision.Value, oDistSettings.Rounding.Value, oDistSettings.Sign.Value, True)

        End Function

        ''' <summary>
        ''' Formats a direction with the drawing's ambient alignment direction settings, passed in
        ''' order to Formata.FormatDirection: unit, precision, rounding, format, direction,
        ''' capitalization, sign, measurement type and bearing quadrant.
        ''' </summary>
        Public Function FormatDirSettings(ByVal dDirection As Double) As String

            Dim oDirSettings As AeccSettingsDirection
            oDirSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DirectionSettings

            FormatDirSettings = Formata.FormatDirection(dDirection,
                                                  oDirSettings.Unit.Value,
                                                  oDirSettings.Precision.Value,
                                                  oDirSettings.Rounding.Value,
                                                  oDirSettings.Format.Value,
                                                  oDirSettings.Direction.Value,
                                                  oDirSettings.Capitalization.Value,
                                                  oDirSettings.Sign.Value,
                                                  oDirSettings.MeasurementType.Value,
                                                  oDirSettings.BearingQuadrant.Value)
        End Function

        ''' <summary>
        ''' Formats an angle as degrees, minutes and seconds with six decimals, normal rounding and
        ''' negative sign. These choices are fixed in the code, so each angle sent here looks the
        ''' same whatever the drawing's angle settings say. Tangent directions and curve deflection
        ''' and delta cells go through it.
        ''' </summary>
        Public Function FormatAngleDMS(ByVal dAngle As Double) As String

            Dim oAngleSettings As AeccSettingsAngle

            oAngleSettings = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.AngleSettings

            Dim oAngleUnit As AeccAngleUnitType = AeccAngleUnitType.aeccAngleUnitDegree
            Dim iPrecision As Integer = 6
            Dim oRounding As AeccRoundingType = AeccRoundingType.aeccRoundingNormal
            Dim oFormat As AeccFormatType = AeccFormatType.aeccFormatDegreeMinuteSecond
            Dim oSign As AeccSignType = AeccSignType.aeccSignNegative

            FormatAngleDMS = Formata.FormatAngle(dAngle, oAngleUnit, iPrecision, oRounding, oFormat, oSign)

        End Function


        ''' <summary>
        ''' Returns "Feet" or "Meters" by comparing the drawing-level distance unit with the two
        ''' coordinate unit values; any other unit returns an empty string.
        ''' </summary>
        Private Function GetUnitStr() As String

            GetUnitStr = ""

            Dim oType As Object

            oType = DLLC3DDLLCommands.g_oAeccDb.Settings.DrawingSettings.AmbientSettings.DistanceSettings.Unit
            If oType = AeccCoordinateUnitType.aeccCoordinateUnitFoot Then

                GetUnitStr = "Feet"

            ElseIf oType = AeccCoordinateUnitType.aeccCoordinateUnitMeter Then

                GetUnitStr = "Meters"

            End If
        End Function

        '---------------------------------------
        'Coleta os dados e guarda em uma array para ser usada na execução, como impressão e exportação de dados
        '---------------------------------------

        Public Function ExtractDataPIAlinhHorizontal(ByVal oAlignment As AeccAlignment,
                                                ByVal stationStart As Double,
                                                ByVal stationEnd As Double) As Boolean
            'variaveis importantes

            Dim oCurPoints(4) As Object


            'Ajustes 
            Dim oAlignStations As AeccAlignmentStations
            oAlignStations = oAlignment.GetStations(AeccStationType.aeccEquation, 0.0, 0.0)

            Dim oAlignStation As AeccAlignmentStation

            Dim oAlignSettingsStation As AeccSettingsStation
            oAlignSettingsStation = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

            'Escreve os dados, primeiro configurado tamanho do array
            ReDim g_oAlignDataArr2(oAlignStations.Count)

            Dim index As Integer = 0

            Dim dStation As Double = 0.0
            Dim dEasting As Double = 0.0
            Dim dNorthing As Double = 0.0

            Dim currentStation = oAlignment.StartingStation

            Dim dEste As Double
            Dim dNorte As Double
            Dim dElevation As Double

            ' PointLocationEx with zero offsets returns the easting, northing and elevation on the
            ' alignment at the station. Only on eOk are the start fields set; on any other result
            ' they keep what an earlier run stored, and ExtractDataPontosNotaveis then uses those.
            If oAlignment.PointLocationEx(currentStation, 0.0, 0.0, dEste, dNorte, dElevation) = AeccAlignmentReturnValue.eOk Then

                inicioAlinhamentoEstaca = oAlignment.StartingStation
                inicioAlinhamentoNorte = dNorte
                inicioAlinhamentoEste = dEste

            End If

            ' The same output variables are reused for the end point, and the If reads them only
            ' after a successful call.
            currentStation = oAlignment.EndingStation


            If oAlignment.PointLocationEx(currentStation, 0.0, 0.0, dEste, dNorte, dElevation) = AeccAlignmentReturnValue.eOk Then

                fimAlinhamentoEstaca = oAlignment.EndingStation
                fimAlinhamentoNorte = dNorte
                fimAlinhamentoEste = dEste

            End If

            ' The result is set to True before the walk runs, and the walk does not change it; an
            ' exception from the walk still reaches the caller.
            ExtractDataPIAlinhHorizontal = True

            ' Runs last because it reads the start and end fields set above: to give row 0 a
            ' start, to close the last open row, and for the INÍCIO and FIM stations.
            ExtractDataPontosNotaveis(oAlignment, stationStart, stationEnd)

        End Function

        ''' <summary>
        ''' Records the alignment's start and end station and coordinates exactly as
        ''' ExtractDataPIAlinhHorizontal does, then builds the curve and spiral table in
        ''' matrizFinalPE instead of the notable-point table.
        ''' </summary>
        Public Function ExtractDataPIAlinhHorizComplementar(ByVal oAlignment As AeccAlignment,
                                               ByVal stationStart As Double,
                                               ByVal stationEnd As Double) As Boolean
            'variaveis importantes

            Dim oCurPoints(4) As Object


            'Ajustes 
            Dim oAlignStations As AeccAlignmentStations
            oAlignStations = oAlignment.GetStations(AeccStationType.aeccEquation, 0.0, 0.0)

            Dim oAlignStation As AeccAlignmentStation

            Dim oAlignSettingsStation As AeccSettingsStation
            oAlignSettingsStation = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

            'Escreve os dados, primeiro configurado tamanho do array
            ReDim g_oAlignDataArr2(oAlignStations.Count)

            Dim index As Integer = 0

            Dim dStation As Double = 0.0
            Dim dEasting As Double = 0.0
            Dim dNorthing As Double = 0.0

            Dim currentStation = oAlignment.StartingStation

            Dim dEste As Double
            Dim dNorte As Double
            Dim dElevation As Double

            ' Same rule as the main entry: the start fields change only on eOk.
            If oAlignment.PointLocationEx(currentStation, 0.0, 0.0, dEste, dNorte, dElevation) = AeccAlignmentReturnValue.eOk Then

                inicioAlinhamentoEstaca = oAlignment.StartingStation
                inicioAlinhamentoNorte = dNorte
                inicioAlinhamentoEste = dEste

            End If

            currentStation = oAlignment.EndingStation


            If oAlignment.PointLocationEx(currentStation, 0.0, 0.0, dEste, dNorte, dElevation) = AeccAlignmentReturnValue.eOk Then

                fimAlinhamentoEstaca = oAlignment.EndingStation
                fimAlinhamentoNorte = dNorte
                fimAlinhamentoEste = dEste

            End If

            ExtractDataPIAlinhHorizComplementar = True

            ' Called after the start and end fields are set; the function returns True whatever
            ' this call does.
            ExtractDataPontosNotaveisAlinhHorizontalComplementar(oAlignment, stationStart, stationEnd)

        End Function


        '---------------------------------------
        'Lista os pontos notáveis do alinhamento como PIs, PCs, Pcs, GCs, etc.
        '---------------------------------------

        Public Function ExtractDataPontosNotaveis(ByVal oAlignment As AeccAlignment,
                                      ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean

            Dim oCurPoints(4) As Object

            'Ajustes 
            Dim oAlignStations As AeccAlignmentStations
            oAlignStations = oAlignment.GetStations(AeccStationType.aeccEquation, 0.0, 0.0)

            Dim oAlignStation As AeccAlignmentStation

            Dim oAlignSettingsStation As AeccSettingsStation
            oAlignSettingsStation = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

            'Escreve os dados, primeiro configurado tamanho do array
            ReDim g_oAlignDataArr2(oAlignStations.Count)

            Dim index As Integer = 0

            Dim dStation As Double = 0.0
            Dim dEasting As Double = 0.0
            Dim dNorthing As Double = 0.0

            'Declarar matrizes aqui
            Dim matrizPrimeiroPonto(0 To 1, 0 To 3) As Object
            ' Only row 0 of these local arrays is used: station, northing and easting of the first
            ' point of type 257 and of the last point of type 258 met in the walk. They live for
            ' one call, and INÍCIO and FIM read them.
            Dim matrizUltimoPonto(0 To 1, 0 To 3) As Object

            'Preecher a matriz com os dados dos pontos notáveis
            ReDim matrizPontosNotaveis(oAlignStations.Count, 0 To 30)
            ' ReDim with the station count as upper bound gives Count + 1 rows, since VB bounds
            ' are inclusive; with 12 geometry points rows 0-12 exist. Re-dimensioning also clears
            ' every cell, which the Nothing tests in the walk rely on.
            linhaPontosNotaveis = 0

            ' Both PI arrays get the same row bound and six columns, and both counters restart at
            ' 0, so nothing from a previous run survives.
            ReDim matrizPIs(oAlignStations.Count, 0 To 5)
            ReDim matrizPIsOK(oAlignStations.Count, 0 To 5)

            linhaPIsOK = 0

            linhaPIs = 0

            ' The row logic reads points in the order the collection gives them: some branches
            ' only write into the current row and others also move to the next, so a row is opened
            ' by a start point and closed by an end point.
            For Each oAlignStation In oAlignStations

                With oAlignStation

                    ' Only points between the alignment's own starting and ending station take
                    ' part; stationStart and stationEnd play no part in this filter.
                    If .Station >= oAlignment.StartingStation And .Station <= oAlignment.EndingStation Then

                        '1 - extrai pontos notáveis

                        If .GeometryPointType = AeccGeometryPointType.aeccPCC Then

                            ' Two cases for a PCC. If the current row is open (start set, no end),
                            ' the PCC closes it and opens the next row at the same point, so two
                            ' compound curves share the station. Example: row 2 starts at 150 and
                            ' a PCC comes at 200; row 2 ends at 200 labelled PCC and row 3 starts
                            ' at 200. A row with both start and end set matches neither case, and
                            ' the PCC is not recorded.
                            If matrizPontosNotaveis(linhaPontosNotaveis, 0) IsNot Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing Then

                                matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                                matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                                matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                                matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCC"

                                linhaPontosNotaveis = linhaPontosNotaveis + 1

                                matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                                matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Northing
                                matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Easting

                            ElseIf matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing Then

                                ' The current row is empty, meaning the previous row was just
                                ' closed, so its end point is copied in as this row's start. On row
                                ' 0 the alignment begins inside this curve, and the alignment's
                                ' start fills it after the walk.
                                If linhaPontosNotaveis > 0 Then
                                    matrizPontosNotaveis(linhaPontosNotaveis, 0) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 3)
                                    matrizPontosNotaveis(linhaPontosNotaveis, 1) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 4)
                                    matrizPontosNotaveis(linhaPontosNotaveis, 2) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 5)
                                End If

                                matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                                matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                                matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                                matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCC"

                                linhaPontosNotaveis = linhaPontosNotaveis + 1

                                matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                                matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Northing
                                matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Easting

                            End If

                        End If

                        ' A PCR is handled exactly like a PCC above, with the label PCR; the two
                        ' arcs share the point in the same way.
                        If .GeometryPointType = AeccGeometryPointType.aeccPCR Then

                            If matrizPontosNotaveis(linhaPontosNotaveis, 0) IsNot Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing Then

                                matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                                matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                                matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                                matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCR"

                                linhaPontosNotaveis = linhaPontosNotaveis + 1

                                matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                                matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Northing
                                matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Easting

                            ElseIf matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing Then

                                ' The row above was just closed; its end becomes this row's start
                                ' before this row is closed too. On row 0 the alignment's start
                                ' fills it after the walk.
                                If linhaPontosNotaveis > 0 Then
                                    matrizPontosNotaveis(linhaPontosNotaveis, 0) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 3)
                                    matrizPontosNotaveis(linhaPontosNotaveis, 1) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 4)
                                    matrizPontosNotaveis(linhaPontosNotaveis, 2) = matrizPontosNotaveis(linhaPontosNotaveis - 1, 5)
                                End If

                                matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                                matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                                matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                                matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PCR"

                                linhaPontosNotaveis = linhaPontosNotaveis + 1

                                matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                                matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Northing
                                matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Easting

                            End If

                        End If

                        ' A PT closes the current row and moves to the next one unconditionally,
                        ' whether or not the row has a start.
                        If .GeometryPointType = AeccGeometryPointType.aeccPT Then

                            matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PT"

                            ' Row 0 with no start means the alignment begins inside the first
                            ' curve. The alignment's start fills the row, and the label becomes
                            ' PC, replacing PT. Example: an alignment from 0 with a first PT at 85
                            ' gives row 0 from 0 to 85 labelled PC.
                            If linhaPontosNotaveis = 0 And matrizPontosNotaveis(linhaPontosNotaveis, 0) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 1) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 2) Is Nothing Then

                                matrizPontosNotaveis(linhaPontosNotaveis, 0) = CDbl(inicioAlinhamentoEstaca)
                                matrizPontosNotaveis(linhaPontosNotaveis, 1) = inicioAlinhamentoNorte
                                matrizPontosNotaveis(linhaPontosNotaveis, 2) = inicioAlinhamentoEste
                                matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PC"

                            End If

                            linhaPontosNotaveis = linhaPontosNotaveis + 1

                        End If

                        ' A PC opens the current row but does not move the row counter, so the
                        ' next PT, PCC, PCR or ET closes this same row.
                        If .GeometryPointType = AeccGeometryPointType.aeccPC Then

                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Easting
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "PC"

                        End If

                        ' A TE opens the row like a PC, but columns 1 and 2 take easting then
                        ' northing, the reverse of the other start points; the dadosfinais layout
                        ' swaps them back when the row has an EC.
                        If .GeometryPointType = AeccGeometryPointType.aeccTE Then

                            matrizPontosNotaveis(linhaPontosNotaveis, 0) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 1) = .Easting
                            matrizPontosNotaveis(linhaPontosNotaveis, 2) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "TE"

                        End If

                        ' An ET closes a spiral row and moves on, so a spiral-curve-spiral becomes
                        ' one row from TE to ET, with the EC and CE filled in between.
                        If .GeometryPointType = AeccGeometryPointType.aeccET Then

                            matrizPontosNotaveis(linhaPontosNotaveis, 3) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 4) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 5) = .Easting
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "ET"

                            linhaPontosNotaveis = linhaPontosNotaveis + 1

                        End If

                        ' A CE goes into columns 9-11 of the open row without closing it.
                        If .GeometryPointType = AeccGeometryPointType.aeccCE Then


                            matrizPontosNotaveis(linhaPontosNotaveis, 9) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 10) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 11) = .Easting
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "CE"

                        End If

                        ' An EC goes into columns 6-8 of the open row; the curve and spiral passes
                        ' later use column 6 as the key for such rows.
                        If .GeometryPointType = AeccGeometryPointType.aeccEC Then

                            matrizPontosNotaveis(linhaPontosNotaveis, 6) = .Station
                            matrizPontosNotaveis(linhaPontosNotaveis, 7) = .Northing
                            matrizPontosNotaveis(linhaPontosNotaveis, 8) = .Easting
                            matrizPontosNotaveis(linhaPontosNotaveis, 29) = "EC"

                        End If

                        'Identificar a estaca e as coordenadas do ponto inicial e final dos alinhamentos ---------------------------------------

                        If .GeometryPointType = 258 Then

                            ' There is no guard here, so each point of type 258 overwrites the
                            ' previous one, and the last one seen is what FIM shows.
                            matrizUltimoPonto(0, 0) = .Station
                            matrizUltimoPonto(0, 1) = .Northing
                            matrizUltimoPonto(0, 2) = .Easting

                        End If

                        ' The Nothing test keeps the first point of type 257, so a later one does
                        ' not replace it.
                        If .GeometryPointType = 257 And matrizPrimeiroPonto(0, 0) Is Nothing Then

                            matrizPrimeiroPonto(0, 0) = .Station
                            matrizPrimeiroPonto(0, 1) = .Northing
                            matrizPrimeiroPonto(0, 2) = .Easting

                        End If

                        'Identificar os PIs - série em que o alinhamento sai de uma curva e entra em outra e tangente que seja intermediária entre dois PIs

                        If .GeometryPointType = 276 Then

                            ' Points of type 276 are recorded with the label PI and those of type
                            ' 277 with CPI; the PI pass reads the label to decide which merged
                            ' rows may take them.
                            matrizPIsOK(linhaPIsOK, 0) = .Station
                            matrizPIsOK(linhaPIsOK, 1) = .Northing
                            matrizPIsOK(linhaPIsOK, 2) = .Easting
                            matrizPIsOK(linhaPIsOK, 3) = "PI"


                            linhaPIsOK = linhaPIsOK + 1

                        End If

                        If .GeometryPointType = 277 Then

                            matrizPIsOK(linhaPIsOK, 0) = .Station
                            matrizPIsOK(linhaPIsOK, 1) = .Northing
                            matrizPIsOK(linhaPIsOK, 2) = .Easting
                            matrizPIsOK(linhaPIsOK, 3) = "CPI"

                            linhaPIsOK = linhaPIsOK + 1

                        End If

                        If .GeometryPointType = 258 Or .GeometryPointType = 277 Or .GeometryPointType = 276 Or .GeometryPointType = 278 Then

                            matrizPIs(linhaPIs, 0) = .Station
                            matrizPIs(linhaPIs, 1) = .Northing
                            matrizPIs(linhaPIs, 2) = .Easting

                            linhaPIs = linhaPIs + 1

                        End If


                    End If
                End With

            Next

            ' Runs only when row 0 has an end but no start, and the alignment start is not past
            ' that end. If the walk found no end point at all, row 0 stays empty and the merge
            ' takes the no-notable-points branch.
            If matrizPontosNotaveis(0, 0) Is Nothing And matrizPontosNotaveis(0, 3) IsNot Nothing And
                inicioAlinhamentoEstaca <= matrizPontosNotaveis(0, 3) Then

                matrizPontosNotaveis(0, 0) = CDbl(inicioAlinhamentoEstaca)
                matrizPontosNotaveis(0, 1) = inicioAlinhamentoNorte
                matrizPontosNotaveis(0, 2) = inicioAlinhamentoEste

            End If

            ' The row at the counter has a start but no end when the alignment stops inside an
            ' element. It takes the alignment end, and the count grows to include it. Example: row
            ' 4 starts at a PC at 820 and the alignment ends at 900; row 4 ends at 900 and
            ' linhaPontosNotaveis becomes 5.
            If matrizPontosNotaveis(linhaPontosNotaveis, 3) Is Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 0) IsNot Nothing And
    fimAlinhamentoEstaca >= matrizPontosNotaveis(linhaPontosNotaveis, 0) Then

                matrizPontosNotaveis(linhaPontosNotaveis, 3) = CDbl(fimAlinhamentoEstaca)
                matrizPontosNotaveis(linhaPontosNotaveis, 4) = fimAlinhamentoNorte
                matrizPontosNotaveis(linhaPontosNotaveis, 5) = fimAlinhamentoEste

                linhaPontosNotaveis = linhaPontosNotaveis + 1

            End If


            'Declarar matrizes para azimute, curva e espiral curva espiral
            ReDim matrizAzimute(oAlignStations.Count, 0 To 10)
            ' These share the station-count row bound; each is filled at its own counter below.
            ReDim matrizCurva(oAlignStations.Count, 0 To 10)
            ReDim matrizEspiralCurvaEspiral(oAlignStations.Count, 0 To 10)


            'Preencher a matriz com os dados de azimute, curva, espiral curva espiral  - todos os dados
            linhaAZM = 0
            linhaCurva = 0
            linhaSCS = 0

            Dim i As Integer
            ' Entities are read by index from 0 to Count - 1, so an alignment with no entities
            ' skips the loop.
            Dim contagem As Integer = oAlignment.Entities.Count - 1
            Dim tan As AeccAlignmentTangent
            Dim arc As AeccAlignmentArc
            Dim scsGroup As AeccAlignmentSCSGroup

            ' Only tangents, arcs and spiral-curve-spiral groups are collected for the merge; lone
            ' spirals and spiral-curve or curve-spiral groups do not appear in these three arrays.
            For i = 0 To contagem
                Select Case oAlignment.Entities.Item(i).Type

                    Case AeccAlignmentEntityType.aeccTangent
                        tan = oAlignment.Entities.Item(i)

                        ' Tangent rows: 0 start station, 1 end station, 2 direction text, 3-4 PI
                        ' northing and easting; organizaAzimute moves all five together.
                        matrizAzimute(linhaAZM, 0) = tan.StartingStation
                        matrizAzimute(linhaAZM, 1) = tan.EndingStation
                        ' The direction is stored already formatted as text, in the fixed format
                        ' of FormatAngleDMS.
                        matrizAzimute(linhaAZM, 2) = FormatAngleDMS(tan.Direction)
                        ' The PI at the tangent's end, which the merge hands to the row that starts
                        ' there (columns 15 and 16).
                        matrizAzimute(linhaAZM, 3) = tan.PINorthing
                        matrizAzimute(linhaAZM, 4) = tan.PIEasting

                        linhaAZM = linhaAZM + 1

                    Case AeccAlignmentEntityType.aeccArc

                        arc = oAlignment.Entities.Item(i)
                        matrizCurva(linhaCurva, 0) = arc.StartingStation
                        matrizCurva(linhaCurva, 1) = arc.EndingStation
                        matrizCurva(linhaCurva, 2) = arc.CenterNorthing
                        matrizCurva(linhaCurva, 3) = arc.CenterEasting

                        linhaCurva = linhaCurva + 1


                    Case AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup

                        ' The group's arc supplies the stations and centre, so the row starts at
                        ' the group's EC rather than at its TE.
                        scsGroup = oAlignment.Entities.Item(i)
                        matrizEspiralCurvaEspiral(linhaSCS, 0) = scsGroup.Arc.StartingStation
                        matrizEspiralCurvaEspiral(linhaSCS, 1) = scsGroup.Arc.EndingStation
                        matrizEspiralCurvaEspiral(linhaSCS, 2) = scsGroup.Arc.CenterNorthing
                        matrizEspiralCurvaEspiral(linhaSCS, 3) = scsGroup.Arc.CenterEasting

                        linhaSCS = linhaSCS + 1


                End Select
            Next

            'Organizar a ordem das matrizes
            organizaAzimute()

            ' The merge walks each array from row 0 upward and expects ascending start stations,
            ' so the tangent sort above and these sorts must run before it. Each sort covers only
            ' rows 0 to its counter minus one.
            organizaCurva()

            organizaEspiralCurvaEspiral()

            organizaPIs()
            ' organizaPIsOK takes the alignment so it can format each PI station after sorting.
            organizaPIsOK(oAlignment)


            'notar que se o alinhamento começar em uma curva então o loop deve ser considerado pois a última estaca deve ser coletada dentro do loop

            ReDim matrizTodasEstruturas(oAlignStations.Count, 0 To 30)

            ' An alignment without tangents (curves only) has no tangent rows to wait for.
            Dim lookingAzmFinished As Boolean = (linhaAZM = 0)
            Dim lookingPontosNotaveisFinished As Boolean = False

            'Juntar tudo na matriz sempre começando pelos pontos notaveis
            i = 0
            Dim indexLoopPontosNotaveis As Integer = 0
            ' Merged rows use columns 0-11 for a copy of a notable-point row, 12-16 for a tangent
            ' (start, end, direction text, PI northing and easting), and 17-20 for a curve or
            ' spiral group (start, end, centre northing and easting). A row may carry any mix of
            ' these.
            Dim linhaTodasEstruturas As Integer = 0

            Dim valor1 As Double
            Dim valor2 As Double

            ' Row 0 has a start only when the walk or the fill after it gave it one; otherwise
            ' only tangents go into the merge.
            If matrizPontosNotaveis(0, 0) IsNot Nothing Then 'qdo existe pontos notaveis

                ' This walks the sorted tangent rows and the notable rows together in one pass,
                ' ordered by station. The flags change only at the bottom of the loop, so each
                ' pass runs exactly one of the three branches below. Both counters are compared
                ' for equality, so linhaPontosNotaveis must be at least one here; with no tangent
                ' (linhaAZM 0) the tangent flag starts True.
                Do While (Not lookingAzmFinished Or Not lookingPontosNotaveisFinished)


                    If Not lookingAzmFinished And Not lookingPontosNotaveisFinished Then


                        ' Both stations go through Format with four decimals and back into a
                        ' Double, so they are compared rounded to 0.0001. Example: 120.00004 and
                        ' 119.99998 both become 120.0000 and count as equal, so tiny floating
                        ' differences between entities and geometry points do not split one
                        ' station in two.
                        valor1 = Format(CDbl(matrizAzimute(i, 0)), "#0.0000")
                        valor2 = Format(CDbl(matrizPontosNotaveis(indexLoopPontosNotaveis, 0)), "#0.0000")

                        ' Each pass has three outcomes. A tangent that starts before the notable
                        ' row and ends exactly at its start shares one merged row with it. A
                        ' tangent that starts earlier but ends elsewhere gets a row of its own.
                        ' Otherwise the notable row is written alone, and the tangent waits.
                        ' Example: tangent 0-100 and a curve row 100-180 give one row holding
                        ' both.
                        If valor1 < valor2 Then

                            valor1 = Format(CDbl(matrizAzimute(i, 1)), "#0.0000")
                            valor2 = Format(CDbl(matrizPontosNotaveis(indexLoopPontosNotaveis, 0)), "#0.0000")

                            ' The tangent's end is compared with the notable row's start, rounded
                            ' the same way.
                            If valor1 = valor2 Then

                                matrizTodasEstruturas(linhaTodasEstruturas, 0) = matrizPontosNotaveis(indexLoopPontosNotaveis, 0)
                                matrizTodasEstruturas(linhaTodasEstruturas, 1) = matrizPontosNotaveis(indexLoopPontosNotaveis, 1)
                                matrizTodasEstruturas(linhaTodasEstruturas, 2) = matrizPontosNotaveis(indexLoopPontosNotaveis, 2)
                                matrizTodasEstruturas(linhaTodasEstruturas, 3) = matrizPontosNotaveis(indexLoopPontosNotaveis, 3)
                                matrizTodasEstruturas(linhaTodasEstruturas, 4) = matrizPontosNotaveis(indexLoopPontosNotaveis, 4)
                                matrizTodasEstruturas(linhaTodasEstruturas, 5) = matrizPontosNotaveis(indexLoopPontosNotaveis, 5)
                                matrizTodasEstruturas(linhaTodasEstruturas, 6) = matrizPontosNotaveis(indexLoopPontosNotaveis, 6)
                                matrizTodasEstruturas(linhaTodasEstruturas, 7) = matrizPontosNotaveis(indexLoopPontosNotaveis, 7)
                                matrizTodasEstruturas(linhaTodasEstruturas, 8) = matrizPontosNotaveis(indexLoopPontosNotaveis, 8)
                                matrizTodasEstruturas(linhaTodasEstruturas, 9) = matrizPontosNotaveis(indexLoopPontosNotaveis, 9)
                                matrizTodasEstruturas(linhaTodasEstruturas, 10) = matrizPontosNotaveis(indexLoopPontosNotaveis, 10)
                                matrizTodasEstruturas(linhaTodasEstruturas, 11) = matrizPontosNotaveis(indexLoopPontosNotaveis, 11)

                                matrizTodasEstruturas(linhaTodasEstruturas, 12) = matrizAzimute(i, 0)
                                matrizTodasEstruturas(linhaTodasEstruturas, 13) = matrizAzimute(i, 1)
                                matrizTodasEstruturas(linhaTodasEstruturas, 14) = matrizAzimute(i, 2)
                                matrizTodasEstruturas(linhaTodasEstruturas, 15) = matrizAzimute(i, 3)
                                matrizTodasEstruturas(linhaTodasEstruturas, 16) = matrizAzimute(i, 4)

                                i = i + 1
                                indexLoopPontosNotaveis = indexLoopPontosNotaveis + 1
                                linhaTodasEstruturas = linhaTodasEstruturas + 1

                            Else

                                ' The tangent does not reach this notable row, so only columns
                                ' 12-16 are set, and the notable row waits for the next pass.
                                matrizTodasEstruturas(linhaTodasEstruturas, 12) = matrizAzimute(i, 0)
                                matrizTodasEstruturas(linhaTodasEstruturas, 13) = matrizAzimute(i, 1)
                                matrizTodasEstruturas(linhaTodasEstruturas, 14) = matrizAzimute(i, 2)
                                matrizTodasEstruturas(linhaTodasEstruturas, 15) = matrizAzimute(i, 3)
                                matrizTodasEstruturas(linhaTodasEstruturas, 16) = matrizAzimute(i, 4)

                                i = i + 1
                                linhaTodasEstruturas = linhaTodasEstruturas + 1

                            End If

                        Else
                            ' The notable row starts at or before the tangent, so it takes a row
                            ' alone, and the same tangent is compared again on the next pass.
                            matrizTodasEstruturas(linhaTodasEstruturas, 0) = matrizPontosNotaveis(indexLoopPontosNotaveis, 0)
                            matrizTodasEstruturas(linhaTodasEstruturas, 1) = matrizPontosNotaveis(indexLoopPontosNotaveis, 1)
                            matrizTodasEstruturas(linhaTodasEstruturas, 2) = matrizPontosNotaveis(indexLoopPontosNotaveis, 2)
                            matrizTodasEstruturas(linhaTodasEstruturas, 3) = matrizPontosNotaveis(indexLoopPontosNotaveis, 3)
                            matrizTodasEstruturas(linhaTodasEstruturas, 4) = matrizPontosNotaveis(indexLoopPontosNotaveis, 4)
                            matrizTodasEstruturas(linhaTodasEstruturas, 5) = matrizPontosNotaveis(indexLoopPontosNotaveis, 5)
                            matrizTodasEstruturas(linhaTodasEstruturas, 6) = matrizPontosNotaveis(indexLoopPontosNotaveis, 6)
                            matrizTodasEstruturas(linhaTodasEstruturas, 7) = matrizPontosNotaveis(indexLoopPontosNotaveis, 7)
                            matrizTodasEstruturas(linhaTodasEstruturas, 8) = matrizPontosNotaveis(indexLoopPontosNotaveis, 8)
                            matrizTodasEstruturas(linhaTodasEstruturas, 9) = matrizPontosNotaveis(indexLoopPontosNotaveis, 9)
                            matrizTodasEstruturas(linhaTodasEstruturas, 10) = matrizPontosNotaveis(indexLoopPontosNotaveis, 10)
                            matrizTodasEstruturas(linhaTodasEstruturas, 11) = matrizPontosNotaveis(indexLoopPontosNotaveis, 11)

                            indexLoopPontosNotaveis = indexLoopPontosNotaveis + 1
                            linhaTodasEstruturas = linhaTodasEstruturas + 1

                        End If
                    End If

                    ' Notable rows are used up, so each remaining tangent gets its own row.
                    If Not lookingAzmFinished And lookingPontosNotaveisFinished Then

                        matrizTodasEstruturas(linhaTodasEstruturas, 12) = matrizAzimute(i, 0)
                        matrizTodasEstruturas(linhaTodasEstruturas, 13) = matrizAzimute(i, 1)
                        matrizTodasEstruturas(linhaTodasEstruturas, 14) = matrizAzimute(i, 2)
                        matrizTodasEstruturas(linhaTodasEstruturas, 15) = matrizAzimute(i, 3)
                        matrizTodasEstruturas(linhaTodasEstruturas, 16) = matrizAzimute(i, 4)

                        i = i + 1
                        linhaTodasEstruturas = linhaTodasEstruturas + 1

                    End If

                    ' Tangents are used up, or there were none, so each remaining notable row is
                    ' copied alone.
                    If lookingAzmFinished And Not lookingPontosNotaveisFinished Then

                        matrizTodasEstruturas(linhaTodasEstruturas, 0) = matrizPontosNotaveis(indexLoopPontosNotaveis, 0)
                        matrizTodasEstruturas(linhaTodasEstruturas, 1) = matrizPontosNotaveis(indexLoopPontosNotaveis, 1)
                        matrizTodasEstruturas(linhaTodasEstruturas, 2) = matrizPontosNotaveis(indexLoopPontosNotaveis, 2)
                        matrizTodasEstruturas(linhaTodasEstruturas, 3) = matrizPontosNotaveis(indexLoopPontosNotaveis, 3)
                        matrizTodasEstruturas(linhaTodasEstruturas, 4) = matrizPontosNotaveis(indexLoopPontosNotaveis, 4)
                        matrizTodasEstruturas(linhaTodasEstruturas, 5) = matrizPontosNotaveis(indexLoopPontosNotaveis, 5)
                        matrizTodasEstruturas(linhaTodasEstruturas, 6) = matrizPontosNotaveis(indexLoopPontosNotaveis, 6)
                        matrizTodasEstruturas(linhaTodasEstruturas, 7) = matrizPontosNotaveis(indexLoopPontosNotaveis, 7)
                        matrizTodasEstruturas(linhaTodasEstruturas, 8) = matrizPontosNotaveis(indexLoopPontosNotaveis, 8)
                        matrizTodasEstruturas(linhaTodasEstruturas, 9) = matrizPontosNotaveis(indexLoopPontosNotaveis, 9)
                        matrizTodasEstruturas(linhaTodasEstruturas, 10) = matrizPontosNotaveis(indexLoopPontosNotaveis, 10)
                        matrizTodasEstruturas(linhaTodasEstruturas, 11) = matrizPontosNotaveis(indexLoopPontosNotaveis, 11)

                        indexLoopPontosNotaveis = indexLoopPontosNotaveis + 1
                        linhaTodasEstruturas = linhaTodasEstruturas + 1

                    End If

                    ' The flags are set only when a counter equals its row count, so the loop ends
                    ' only when each counter has stepped exactly onto its count.
                    If i = linhaAZM Then lookingAzmFinished = True
                    If indexLoopPontosNotaveis = linhaPontosNotaveis Then lookingPontosNotaveisFinished = True


                Loop

            Else 'qdo não existe pontos notaveis

                ' The first copy runs before the flag is read, so an alignment without tangents gets
                ' one empty row, which FIM takes.
                Do
                    ' With no notable rows, merged rows hold only tangent data in columns 12-16,
                    ' one per tangent in sorted order.
                    matrizTodasEstruturas(linhaTodasEstruturas, 12) = matrizAzimute(i, 0)
                    matrizTodasEstruturas(linhaTodasEstruturas, 13) = matrizAzimute(i, 1)
                    matrizTodasEstruturas(linhaTodasEstruturas, 14) = matrizAzimute(i, 2)
                    matrizTodasEstruturas(linhaTodasEstruturas, 15) = matrizAzimute(i, 3)
                    matrizTodasEstruturas(linhaTodasEstruturas, 16) = matrizAzimute(i, 4)

                    i = i + 1
                    linhaTodasEstruturas = linhaTodasEstruturas + 1

                    If i = linhaAZM Then lookingAzmFinished = True

                Loop Until lookingAzmFinished

            End If

            ' linhaFinal holds the merged row count for now; the layout below reads it as the
            ' number of items, and it is replaced by the dadosfinais row count at the end.
            linhaFinal = linhaTodasEstruturas

            'Varredura para colocar dados em todas estruturas das curvas

            'Pegar estacas relevantes que estacaFimElementoão incluídas nas estruturas de pontos notáveis e azimute
            'Varredura para preencher os dados da curva na estaca que é a primeira da curva ou exatamente a estaca do PC


            If matrizCurva(0, 0) IsNot Nothing Then

                ' For each curve, every merged row is checked, and a row keyed at the curve's
                ' start takes its start, end and centre in columns 17-20. A row with an EC is
                ' keyed by the EC station in column 6, any other by its start station in column 0;
                ' a row with neither keeps valor2 at 0.
                For i = 0 To linhaCurva - 1

                    For indexLoopPontosNotaveis = 0 To linhaTodasEstruturas - 1

                        valor1 = 0.0
                        valor2 = 0.0

                        If matrizTodasEstruturas(indexLoopPontosNotaveis, 6) Is Nothing Then

                            valor1 = Format(CDbl(matrizCurva(i, 0)), "#0.0000")
                            If matrizTodasEstruturas(indexLoopPontosNotaveis, 0) IsNot Nothing Then valor2 = Format(CDbl(matrizTodasEstruturas(indexLoopPontosNotaveis, 0)), "#0.0000")

                            If valor1 = valor2 Then

                                matrizTodasEstruturas(indexLoopPontosNotaveis, 17) = matrizCurva(i, 0)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 18) = matrizCurva(i, 1)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 19) = matrizCurva(i, 2)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 20) = matrizCurva(i, 3)

                            End If

                        Else

                            valor1 = Format(CDbl(matrizCurva(i, 0)), "#0.0000")
                            If matrizTodasEstruturas(indexLoopPontosNotaveis, 6) IsNot Nothing Then valor2 = Format(CDbl(matrizTodasEstruturas(indexLoopPontosNotaveis, 6)), "#0.0000")

                            If valor1 = valor2 Then

                                matrizTodasEstruturas(indexLoopPontosNotaveis, 17) = matrizCurva(i, 0)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 18) = matrizCurva(i, 1)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 19) = matrizCurva(i, 2)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 20) = matrizCurva(i, 3)

                            End If

                        End If

                    Next

                Next

            End If



            'Varredura para preencher os dados da espiral da curva espiral na estaca que é a primeira da Ec ou exatamente a estaca do Ec

            If matrizEspiralCurvaEspiral(0, 0) IsNot Nothing Then

                ' Spiral-curve-spiral groups match by the same rule as curves. Their rows start at
                ' the group's arc, so a spiral row matches through its EC station in column 6, and
                ' the group writes the same columns 17-20 a curve would.
                For i = 0 To linhaSCS - 1

                    For indexLoopPontosNotaveis = 0 To linhaTodasEstruturas - 1

                        valor1 = 0.0
                        valor2 = 0.0

                        If matrizTodasEstruturas(indexLoopPontosNotaveis, 6) Is Nothing Then

                            valor1 = Format(CDbl(matrizEspiralCurvaEspiral(i, 0)), "#0.0000")
                            If matrizTodasEstruturas(indexLoopPontosNotaveis, 0) IsNot Nothing Then valor2 = Format(CDbl(matrizTodasEstruturas(indexLoopPontosNotaveis, 0)), "#0.0000")


                            If valor1 = valor2 Then

                                matrizTodasEstruturas(indexLoopPontosNotaveis, 17) = matrizEspiralCurvaEspiral(i, 0)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 18) = matrizEspiralCurvaEspiral(i, 1)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 19) = matrizEspiralCurvaEspiral(i, 2)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 20) = matrizEspiralCurvaEspiral(i, 3)

                            End If

                        Else

                            valor1 = Format(CDbl(matrizEspiralCurvaEspiral(i, 0)), "#0.0000")
                            If matrizTodasEstruturas(indexLoopPontosNotaveis, 6) IsNot Nothing Then valor2 = Format(CDbl(matrizTodasEstruturas(indexLoopPontosNotaveis, 6)), "#0.0000")

                            If valor1 = valor2 Then

                                matrizTodasEstruturas(indexLoopPontosNotaveis, 17) = matrizEspiralCurvaEspiral(i, 0)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 18) = matrizEspiralCurvaEspiral(i, 1)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 19) = matrizEspiralCurvaEspiral(i, 2)
                                matrizTodasEstruturas(indexLoopPontosNotaveis, 20) = matrizEspiralCurvaEspiral(i, 3)

                            End If

                        End If

                    Next

                Next


            End If

            'Rever todas estruturas e colocar os PIs nas linhas das estacas

            Dim ultimaLinha As Integer = linhaTodasEstruturas - 1

            For i = 0 To linhaPIsOK - 1

                If (matrizTodasEstruturas(indexLoopPontosNotaveis, 6) IsNot Nothing Or matrizTodasEstruturas(indexLoopPontosNotaveis, 9) IsNot Nothing) And matrizPIsOK(i, 3) = "PI" And
                (Val(matrizPIsOK(i, 0)) >= Val(matrizTodasEstruturas(indexLoopPontosNotaveis, 6)) And matrizPIsOK(i, 0) <= matrizTodasEstruturas(indexLoopPontosNotaveis, 9)) Then

                    matrizTodasEstruturas(indexLoopPontosNotaveis, 15) = matrizPIsOK(i, 1)
                    matrizTodasEstruturas(indexLoopPontosNotaveis, 16) = matrizPIsOK(i, 2)

                ElseIf matrizTodasEstruturas(indexLoopPontosNotaveis, 6) Is Nothing And matrizTodasEstruturas(indexLoopPontosNotaveis, 9) Is Nothing And
                matrizPIsOK(i, 3) = "CPI" And (Val(matrizPIsOK(i, 0)) >= Val(matrizTodasEstruturas(indexLoopPontosNotaveis, 0)) And Val(matrizPIsOK(i, 0)) <= Val(matrizTodasEstruturas(indexLoopPontosNotaveis, 3))) Then

                    matrizTodasEstruturas(indexLoopPontosNotaveis, 15) = matrizPIsOK(i, 1)
                    matrizTodasEstruturas(indexLoopPontosNotaveis, 16) = matrizPIsOK(i, 2)

                End If
            Next

            ' Fills columns 15-16 with PI coordinates where earlier steps left them empty; the Is
            ' Nothing tests keep a value already set. A row with an EC or CE takes a PI-labelled
            ' point whose station lies from the EC to the CE. A row with neither takes a
            ' CPI-labelled point between its start and end. The first match in sorted order wins.
            ' Example: a row with EC 250 and CE 310 takes the northing and easting of a PI at 280.
            For indexLoopPontosNotaveis = 0 To linhaFinal - 1

                For i = 0 To linhaPIsOK - 1

                    If (matrizTodasEstruturas(indexLoopPontosNotaveis, 6) IsNot Nothing Or matrizTodasEstruturas(indexLoopPontosNotaveis, 9) IsNot Nothing) And matrizPIsOK(i, 3) = "PI" And
                    (Val(matrizPIsOK(i, 0)) >= Val(matrizTodasEstruturas(indexLoopPontosNotaveis, 6)) And matrizPIsOK(i, 0) <= matrizTodasEstruturas(indexLoopPontosNotaveis, 9)) And matrizTodasEstruturas(indexLoopPontosNotaveis, 15) Is Nothing And matrizTodasEstruturas(indexLoopPontosNotaveis, 16) Is Nothing Then

                        matrizTodasEstruturas(indexLoopPontosNotaveis, 15) = matrizPIsOK(i, 1)
                        matrizTodasEstruturas(indexLoopPontosNotaveis, 16) = matrizPIsOK(i, 2)

                    ElseIf matrizTodasEstruturas(indexLoopPontosNotaveis, 6) Is Nothing And matrizTodasEstruturas(indexLoopPontosNotaveis, 9) Is Nothing And
                    matrizPIsOK(i, 3) = "CPI" And (Val(matrizPIsOK(i, 0)) >= Val(matrizTodasEstruturas(indexLoopPontosNotaveis, 0)) And Val(matrizPIsOK(i, 0)) <= Val(matrizTodasEstruturas(indexLoopPontosNotaveis, 3))) And
                    matrizTodasEstruturas(indexLoopPontosNotaveis, 15) Is Nothing And matrizTodasEstruturas(indexLoopPontosNotaveis, 16) Is Nothing Then

                        matrizTodasEstruturas(indexLoopPontosNotaveis, 15) = matrizPIsOK(i, 1)
                        matrizTodasEstruturas(indexLoopPontosNotaveis, 16) = matrizPIsOK(i, 2)

                    End If
                Next

            Next


            ' Rows in dadosfinais come in pairs, Y then X. INÍCIO takes rows 0-1, each merged row
            ' two more, and FIM the last two.
            ReDim dadosfinais(2 * linhaFinal + 3, 0 To 30)
            ReDim dadosfinaisRowSpan(2 * linhaFinal + 3, 0 To 30)

            'Preencher a primeira linha dos dados finais (INÍCIO)

            Dim linhaCentroCurva As Integer
            ' linhaCentroCurva and linhaPontosElemento are cursors into matrizTodasEstruturas for
            ' the curve-centre and point columns; the branch below sets their first row.
            Dim linhaPontosElemento As Integer
            ' Items between INÍCIO and FIM are numbered from 1.
            Dim numeroPI As Integer = 1

            linha = 0

            Dim estacaFimElemento As Double = 1.0
            Dim estacaFimCurva As Double = 2.0

            If matrizTodasEstruturas(0, 0) IsNot Nothing And matrizTodasEstruturas(0, 0) = inicioAlinhamentoEstaca Then

                estacaFimElemento = FormatNumber(matrizTodasEstruturas(0, 0), 5)
                estacaFimCurva = FormatNumber(matrizTodasEstruturas(0, 17), 5)
                dadosfinais(0, 3) = ""

            End If

            ' INÍCIO is written to rows 0-1 before the check below decides where its data comes
            ' from.
            dadosfinais(0, 0) = "INÍCIO"
            dadosfinaisRowSpan(0, 0) = 2

            ' The first row of each pair holds Y (northing) values and the second X (easting).
            ' Columns are 2 PI, 3 azimuth, 4 curve centre, 5 start point, 6 EC point, 7 CE point,
            ' 8 end point, 9 start station, 10 EC station, 11 CE station and 12 end station.
            dadosfinais(0, 1) = "Y"
            dadosfinais(1, 1) = "X"

            ' This branch runs when the start point in matrizPrimeiroPonto differs from the first
            ' merged row's PI. INÍCIO then becomes its own item at that point, carrying the first
            ' azimuth, and the merged rows are emitted starting from row 0. Otherwise the first
            ' merged row itself is INÍCIO.
            If Val(matrizPrimeiroPonto(0, 1)) <> Val(matrizTodasEstruturas(0, 15)) Then

                dadosfinais(0, 2) = CDbl(matrizPrimeiroPonto(0, 1))
                dadosfinais(1, 2) = CDbl(matrizPrimeiroPonto(0, 2))
                dadosfinais(0, 3) = ""
                If matrizTodasEstruturas(0, 14) Is Nothing Then
                    dadosfinais(1, 3) = ""
                Else

                    ' Azimuth and station texts pass through Replace with DLLC3DDLLCommands.rplDe
                    ' and rplPara before they are stored, as every station and azimuth text in
                    ' dadosfinais does.
                    dadosfinais(1, 3) = matrizTodasEstruturas(0, 14).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)

                End If

                ' The azimuth cell sits on the X row and spans two rows, so it covers this item's
                ' X row and the next item's Y row, between the two points.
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

                dadosfinais(0, 9) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizPrimeiroPonto(0, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                dadosfinaisRowSpan(0, 9) = 2
                dadosfinais(0, 10) = ""
                dadosfinaisRowSpan(0, 10) = 2
                dadosfinais(0, 11) = ""
                dadosfinaisRowSpan(0, 11) = 2
                dadosfinais(0, 12) = ""
                dadosfinaisRowSpan(0, 12) = 2

                ' INÍCIO has already shown row 0's direction, so the azimuth cursor starts at
                ' merged row 1. The curve and point cursors start at row 0, so the first numbered
                ' item still shows row 0's curve and points.
                linhaAZM = 1


                linhaCentroCurva = 0
                linhaPontosElemento = 0

            Else

                ' CDbl of an empty cell gives 0, so when row 0 has no curve its centre cells show
                ' 0 here rather than staying empty.
                dadosfinais(0, 2) = CDbl(matrizTodasEstruturas(0, 15))
                dadosfinais(1, 2) = CDbl(matrizTodasEstruturas(0, 16))
                dadosfinais(0, 3) = ""
                dadosfinais(1, 3) = ""
                dadosfinaisRowSpan(1, 3) = 2
                dadosfinais(0, 4) = CDbl(matrizTodasEstruturas(0, 19))
                dadosfinais(1, 4) = CDbl(matrizTodasEstruturas(0, 20))
                dadosfinais(0, 5) = CDbl(matrizTodasEstruturas(0, 1))
                dadosfinais(1, 5) = CDbl(matrizTodasEstruturas(0, 2))


                ' EC and CE coordinates are shown only when the row has an EC; a row with a CE and
                ' no EC leaves both pairs empty here.
                If matrizTodasEstruturas(0, 6) IsNot Nothing Then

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

                ' The EC and CE station cells are filled when the row has no EC or has a CE; a row
                ' with an EC but no CE leaves both station cells empty.
                If matrizTodasEstruturas(0, 6) Is Nothing Or matrizTodasEstruturas(0, 9) IsNot Nothing Then

                    If matrizTodasEstruturas(0, 6) IsNot Nothing Then

                        dadosfinais(0, 10) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(0, 6))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                        dadosfinaisRowSpan(0, 10) = 2

                    Else

                        dadosfinais(0, 10) = ""
                        dadosfinaisRowSpan(0, 10) = 2

                    End If

                    If matrizTodasEstruturas(0, 9) IsNot Nothing Then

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

                ' Row 0 is used up by INÍCIO, so the curve and point cursors start at row 1. The
                ' azimuth cursor starts at row 0 because INÍCIO's azimuth cell was left empty.
                linhaCentroCurva = 1
                linhaPontosElemento = 1
                linhaAZM = 0

            End If

            ' Numbered items start at row 2, after the two INÍCIO rows.
            linha = 2

            ' Each merged row becomes one numbered item of two rows. The cursors move separately,
            ' each by one per item: i for PI coordinates, linhaAZM for azimuth, linhaCentroCurva for curve
            ' centre, and linhaPontosElemento for stations and point data.
            For i = 0 To linhaFinal - 1

                dadosfinais(linha, 0) = numeroPI
                dadosfinaisRowSpan(linha, 0) = 2
                numeroPI = numeroPI + 1


                dadosfinais(linha, 1) = "Y"
                dadosfinais(linha + 1, 1) = "X"

                ' PI coordinates follow the loop index, independent of the three cursors, and CDbl
                ' turns an empty cell into 0.
                dadosfinais(linha, 2) = CDbl(matrizTodasEstruturas(i, 15))
                dadosfinais(linha + 1, 2) = CDbl(matrizTodasEstruturas(i, 16))

                ' The cursor moves on whether or not the row has a direction, so each item uses up
                ' one merged row of azimuth, even when it shows an empty cell.
                If matrizTodasEstruturas(linhaAZM, 14) IsNot Nothing Then
                    dadosfinais(linha + 1, 3) = matrizTodasEstruturas(linhaAZM, 14).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    dadosfinaisRowSpan(linha + 1, 3) = 2
                    linhaAZM = linhaAZM + 1


                Else

                    dadosfinais(linha + 1, 3) = ""
                    dadosfinaisRowSpan(linha + 1, 3) = 2
                    linhaAZM = linhaAZM + 1


                End If

                ' The curve centre follows the same pattern: one merged row per item, shown empty
                ' when the row has no curve.
                If matrizTodasEstruturas(linhaCentroCurva, 19) IsNot Nothing Then

                    dadosfinais(linha, 4) = CDbl(matrizTodasEstruturas(linhaCentroCurva, 19))
                    dadosfinais(linha + 1, 4) = CDbl(matrizTodasEstruturas(linhaCentroCurva, 20))
                    linhaCentroCurva = linhaCentroCurva + 1

                Else

                    dadosfinais(linha, 4) = ""
                    dadosfinais(linha + 1, 4) = ""
                    linhaCentroCurva = linhaCentroCurva + 1

                End If

                ' A row with a start fills the point and station columns; a tangent-only row
                ' leaves them empty. Example: a row from a PC at 100 to a PT at 180 shows its
                ' start coordinates in column 5, its end in column 8, and stations 100 and 180 in
                ' columns 9 and 12.
                If matrizTodasEstruturas(linhaPontosElemento, 0) IsNot Nothing Then

                    dadosfinais(linha, 5) = CDbl(matrizTodasEstruturas(linhaPontosElemento, 1))
                    dadosfinais(linha + 1, 5) = CDbl(matrizTodasEstruturas(linhaPontosElemento, 2))
                    dadosfinais(linha, 9) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(linhaPontosElemento, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    dadosfinaisRowSpan(linha, 9) = 2

                    ' Rows inside a curve also show the EC and CE coordinates and stations; a
                    ' missing one shows "." rather than an empty cell. A row with an EC starts at a
                    ' TE, stored easting first, so its start is read in reverse; a row with a CE but
                    ' no EC starts at a PC and keeps the order set above.
                    If matrizTodasEstruturas(linhaPontosElemento, 6) IsNot Nothing Or matrizTodasEstruturas(linhaPontosElemento, 9) IsNot Nothing Then

                        If matrizTodasEstruturas(linhaPontosElemento, 6) IsNot Nothing Then
                            dadosfinais(linha, 5) = CDbl(matrizTodasEstruturas(linhaPontosElemento, 2))
                            dadosfinais(linha + 1, 5) = CDbl(matrizTodasEstruturas(linhaPontosElemento, 1))
                        End If
                        dadosfinais(linha, 6) = CDbl(matrizTodasEstruturas(linhaPontosElemento, 7))
                        dadosfinais(linha + 1, 6) = CDbl(matrizTodasEstruturas(linhaPontosElemento, 8))

                        If matrizTodasEstruturas(linhaPontosElemento, 6) IsNot Nothing Then

                            dadosfinais(linha, 10) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(linhaPontosElemento, 6))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                            dadosfinaisRowSpan(linha, 10) = 2

                        Else

                            dadosfinais(linha, 10) = "."
                            dadosfinaisRowSpan(linha, 10) = 2

                        End If

                        dadosfinais(linha, 7) = CDbl(matrizTodasEstruturas(linhaPontosElemento, 10))
                        dadosfinais(linha + 1, 7) = CDbl(matrizTodasEstruturas(linhaPontosElemento, 11))

                        If matrizTodasEstruturas(linhaPontosElemento, 9) IsNot Nothing Then

                            dadosfinais(linha, 11) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(linhaPontosElemento, 9))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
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

                    ' End point and end station come from columns 3-5 for every row with a start,
                    ' spiral rows included.
                    dadosfinais(linha, 8) = CDbl(matrizTodasEstruturas(linhaPontosElemento, 4))
                    dadosfinais(linha + 1, 8) = CDbl(matrizTodasEstruturas(linhaPontosElemento, 5))
                    dadosfinais(linha, 12) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(linhaPontosElemento, 3))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    dadosfinaisRowSpan(linha, 12) = 2

                    linhaPontosElemento = linhaPontosElemento + 1

                Else

                    dadosfinais(linha, 4) = ""
                    dadosfinais(linha + 1, 4) = ""

                    dadosfinais(linha, 5) = ""
                    dadosfinais(linha + 1, 5) = ""


                    ' A tangent-only row has neither start nor end, so its start-station cell
                    ' shows the tangent's end station from column 13 instead of staying empty.
                    If matrizTodasEstruturas(linhaPontosElemento, 0) Is Nothing And matrizTodasEstruturas(linhaPontosElemento, 3) Is Nothing Then

                        dadosfinais(linha, 9) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizTodasEstruturas(linhaPontosElemento, 13))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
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

                    linhaPontosElemento = linhaPontosElemento + 1
                End If

                ' The next item starts two rows down; after the loop, linha points just past the
                ' last item.
                linha = linha + 2

            Next

            'Preencher a linha de FIM

            estacaFimElemento = 0.0
            estacaFimCurva = 0.0

            ' estacaFimElemento takes the last merged row's end station and estacaFimCurva its curve end station, both
            ' rounded to six decimals. Both stay 0 unless both exist.
            If matrizTodasEstruturas(linhaFinal - 1, 3) IsNot Nothing And matrizTodasEstruturas(linhaFinal - 1, 18) IsNot Nothing Then

                estacaFimElemento = FormatNumber(CDbl(matrizTodasEstruturas((linhaFinal - 1), 3)), 6)
                estacaFimCurva = FormatNumber(CDbl(matrizTodasEstruturas((linhaFinal - 1), 18)), 6)

            End If


            ' When the last merged row's end station differs from its curve's end station, both
            ' non-zero, the last numbered item is relabelled FIM instead of a new pair being
            ' added, and its azimuth cell is cleared. Example: the last row ends at 900 and its
            ' curve ends at 860, so that item becomes FIM.
            If estacaFimElemento <> estacaFimCurva And estacaFimElemento <> 0.0 And estacaFimCurva <> 0.0 Then

                dadosfinais(linha - 2, 0) = "FIM"
                dadosfinaisRowSpan(linha - 2, 0) = 2
                dadosfinais(linha - 1, 3) = ""

                ' The end-station cell is replaced by the alignment's end station only when the
                ' layout loop gave it a span of 2, that is when the row had a start.
                If dadosfinaisRowSpan(linha - 2, 12) = 2 Then

                    dadosfinais(linha - 2, 12) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, CDbl(fimAlinhamentoEstaca)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    dadosfinaisRowSpan(linha - 2, 12) = 2

                End If

            End If

            ' And binds tighter than Or, so this reads as (equal and non-zero) or (both zero).
            ' When both are zero, FIM overwrites the last item by stepping back two rows.
            ' Otherwise FIM is appended after it, using the point kept in matrizUltimoPonto.
            If estacaFimElemento = estacaFimCurva And estacaFimElemento <> 0.0 And estacaFimCurva <> 0.0 Or estacaFimElemento = estacaFimCurva And estacaFimElemento = 0.0 And estacaFimCurva = 0.0 Then

                ' Both values stay zero when the last merged row lacks an end station or a curve
                ' end, and FIM then replaces that last item in place.
                If estacaFimElemento = estacaFimCurva And estacaFimElemento = 0.0 And estacaFimCurva = 0.0 Then
                    linha = linha - 2

                Else
                    dadosfinais(linha, 3) = ""
                End If


                dadosfinais(linha, 0) = "FIM"
                dadosfinaisRowSpan(linha, 0) = 2
                dadosfinais(linha, 1) = "Y"
                dadosfinais(linha + 1, 1) = "X"
                ' FIM's coordinates and end station come from the last point of type 258 seen in
                ' the walk.
                dadosfinais(linha, 2) = matrizUltimoPonto(0, 1)
                dadosfinais(linha + 1, 2) = matrizUltimoPonto(0, 2)
                dadosfinais(linha + 1, 3) = ""
                ' This azimuth cell spans one row because no item follows FIM.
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
                dadosfinais(linha, 12) = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizUltimoPonto(0, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                dadosfinaisRowSpan(linha, 12) = 2

                linha = linha + 2

            End If

            ' linhaFinal now holds the used row count of dadosfinais. Example: three merged rows
            ' with a separate INÍCIO leave linha at 2 + 3 × 2 = 8, FIM takes rows 8-9, and
            ' linhaFinal becomes 10, which fills the upper bound 2 × 3 + 3 = 9 exactly.
            linhaFinal = linha

        End Function

        ''' <summary>
        ''' Builds matrizFinalPE from the alignment's entities, without walking geometry points; the
        ''' station collection serves to size the arrays.
        ''' </summary>
        Public Function ExtractDataPontosNotaveisAlinhHorizontalComplementar(ByVal oAlignment As AeccAlignment,
                              ByVal stationStart As Double, ByVal stationEnd As Double) As Boolean

            Dim oCurPoints(4) As Object

            'Ajustes 
            Dim oAlignStations As AeccAlignmentStations
            oAlignStations = oAlignment.GetStations(AeccStationType.aeccEquation, 0.0, 0.0)

            Dim oAlignStation As AeccAlignmentStation

            Dim oAlignSettingsStation As AeccSettingsStation
            oAlignSettingsStation = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.StationSettings

            'Escreve os dados, primeiro configurado tamanho do array
            ReDim g_oAlignDataArr2(oAlignStations.Count)

            Dim index As Integer = 0

            Dim dStation As Double = 0.0
            Dim dEasting As Double = 0.0
            Dim dNorthing As Double = 0.0

            'Declarar matrizes aqui
            Dim matrizUltimoPonto(0 To 1, 0 To 3) As String
            Dim matrizPrimeiroPonto(0 To 1, 0 To 3) As String

            'Preecher a matriz com os dados dos pontos notáveis
            ReDim matrizPontosNotaveis(oAlignStations.Count, 0 To 30)
            linhaPontosNotaveis = 0
            If matrizPontosNotaveis(0, 0) = Nothing And matrizPontosNotaveis(0, 3) <> Nothing And
                inicioAlinhamentoEstaca <= matrizPontosNotaveis(0, 3) Then

                matrizPontosNotaveis(0, 0) = inicioAlinhamentoEstaca
                matrizPontosNotaveis(0, 1) = inicioAlinhamentoNorte
                matrizPontosNotaveis(0, 2) = inicioAlinhamentoEste

            End If


            If matrizPontosNotaveis(linhaPontosNotaveis, 3) = Nothing And matrizPontosNotaveis(linhaPontosNotaveis, 0) <> Nothing And
    fimAlinhamentoEstaca >= matrizPontosNotaveis(linhaPontosNotaveis, 0) Then

                matrizPontosNotaveis(linhaPontosNotaveis, 3) = fimAlinhamentoEstaca
                matrizPontosNotaveis(linhaPontosNotaveis, 4) = fimAlinhamentoNorte
                matrizPontosNotaveis(linhaPontosNotaveis, 5) = fimAlinhamentoEste

                linhaPontosNotaveis = linhaPontosNotaveis + 1

            End If

            'Determinar a direção e o azimute de cada ponto mais o DE e Ponto Extra
            ReDim matrizPontosExtras(oAlignStations.Count, 0 To 30)
            ReDim matrizTeste(oAlignStations.Count, 0 To 15)


            ' matrizPontosExtras columns: 0-1 arc start and end direction; 2-3 entry spiral start
            ' and end direction; 4 radius; 5-10 entry spiral length, delta, TotalX, TotalY,
            ' LongTangent and ShortTangent; 12-14 arc delta, external tangent and length; 15-22
            ' the same eight exit-spiral values; 23 arc deflection as DMS text; 30 a tangent
            ' direction.
            linhaPontosExtras = 0
            Dim i As Integer
            Dim tsEntrada As Double
            Dim z1 As Double
            Dim z2 As Double
            Dim z3 As Double
            Dim tsSaida As Double
            Dim w1 As Double
            Dim w2 As Double
            Dim w3 As Double
            Dim pi As Double
            Dim textoTsEntrada As String
            Dim textoTsSaida As String
            Dim contmatrizfinalPE As Integer
            Dim contagem As Integer = oAlignment.Entities.Count - 1
            Dim tan As AeccAlignmentTangent
            Dim arc As AeccAlignmentArc
            Dim spi As AeccAlignmentSpiral
            Dim scsGroup As AeccAlignmentSCSGroup
            Dim scGroup As AeccAlignmentSCGroup
            Dim csGroup As AeccAlignmentCSGroup

            ' Each entity writes into the current row. Only arcs and groups that contain an arc
            ' move to the next row, so spirals and tangents attach to the row being built.
            For i = 0 To contagem
                Select Case oAlignment.Entities.Item(i).Type

                    Case AeccAlignmentEntityType.aeccTangent

                        tan = oAlignment.Entities.Item(i)
                        matrizPontosExtras(linhaPontosExtras, 30) = tan.Direction

                        ' A tangent also records its direction on the previous row, in column 16;
                        ' it does not open a row.
                        If linhaPontosExtras > 0 Then
                            matrizPontosExtras(linhaPontosExtras - 1, 16) = tan.Direction
                        End If

                    Case AeccAlignmentEntityType.aeccArc

                        arc = oAlignment.Entities.Item(i)
                        ' If the row already holds a spiral end direction that differs from this
                        ' arc's start direction at three decimals, the spiral stays alone and the
                        ' arc moves to a new row; when they agree, the arc joins the spiral's row.
                        ' Example: 1.2341 and 1.2344 both format as 1.234 and share a row.
                        If matrizPontosExtras(linhaPontosExtras, 3) <> Nothing Then

                            If Format(matrizPontosExtras(linhaPontosExtras, 3), "#0.000") <> Format(arc.StartDirection, "#0.000") Then linhaPontosExtras = linhaPontosExtras + 1

                        End If
                        matrizPontosExtras(linhaPontosExtras, 0) = arc.StartDirection
                        matrizPontosExtras(linhaPontosExtras, 1) = arc.EndDirection
                        matrizPontosExtras(linhaPontosExtras, 4) = arc.Radius
                        matrizPontosExtras(linhaPontosExtras, 12) = arc.Delta
                        matrizPontosExtras(linhaPontosExtras, 13) = arc.ExternalTangent
                        matrizPontosExtras(linhaPontosExtras, 14) = arc.Length
                        matrizPontosExtras(linhaPontosExtras, 23) = FormatAngleDMS(arc.DeflectedAngle)

                        ' After an arc the row is closed, so a spiral entity that follows lands in
                        ' the entry columns of the next row.
                        linhaPontosExtras = linhaPontosExtras + 1

                    Case AeccAlignmentEntityType.aeccSpiral

                        ' A lone spiral fills the entry-spiral columns of the current row without
                        ' moving on, so a following arc may share the row.
                        spi = oAlignment.Entities.Item(i)
                        matrizPontosExtras(linhaPontosExtras, 2) = spi.StartDirection
                        matrizPontosExtras(linhaPontosExtras, 3) = spi.EndDirection

                        matrizPontosExtras(linhaPontosExtras, 5) = spi.Length
                        matrizPontosExtras(linhaPontosExtras, 6) = spi.Delta
                        matrizPontosExtras(linhaPontosExtras, 7) = spi.TotalX
                        matrizPontosExtras(linhaPontosExtras, 8) = spi.TotalY
                        matrizPontosExtras(linhaPontosExtras, 9) = spi.LongTangent
                        matrizPontosExtras(linhaPontosExtras, 10) = spi.ShortTangent

                    Case AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup

                        scsGroup = oAlignment.Entities.Item(i)

                        'Espiral de entrada
                        matrizPontosExtras(linhaPontosExtras, 2) = scsGroup.SpiralIn.StartDirection
                        matrizPontosExtras(linhaPontosExtras, 3) = scsGroup.SpiralIn.EndDirection

                        matrizPontosExtras(linhaPontosExtras, 5) = scsGroup.SpiralIn.Length
                        matrizPontosExtras(linhaPontosExtras, 6) = scsGroup.SpiralIn.Delta

                        matrizPontosExtras(linhaPontosExtras, 7) = scsGroup.SpiralIn.TotalX
                        matrizPontosExtras(linhaPontosExtras, 8) = scsGroup.SpiralIn.TotalY
                        matrizPontosExtras(linhaPontosExtras, 9) = scsGroup.SpiralIn.LongTangent
                        matrizPontosExtras(linhaPontosExtras, 10) = scsGroup.SpiralIn.ShortTangent

                        'Espiral de saída
                        matrizPontosExtras(linhaPontosExtras, 15) = scsGroup.SpiralOut.StartDirection
                        matrizPontosExtras(linhaPontosExtras, 16) = scsGroup.SpiralOut.EndDirection
                        matrizPontosExtras(linhaPontosExtras, 17) = scsGroup.SpiralOut.Length
                        matrizPontosExtras(linhaPontosExtras, 18) = scsGroup.SpiralOut.Delta

                        matrizPontosExtras(linhaPontosExtras, 19) = scsGroup.SpiralOut.TotalX

                        matrizPontosExtras(linhaPontosExtras, 20) = scsGroup.SpiralOut.TotalY
                        matrizPontosExtras(linhaPontosExtras, 21) = scsGroup.SpiralOut.LongTangent
                        matrizPontosExtras(linhaPontosExtras, 22) = scsGroup.SpiralOut.ShortTangent


                        ' The group's entry spiral end direction was just written, so this
                        ' compares it with the group's arc start; values that differ at three
                        ' decimals leave the spirals alone in this row and put the arc on the
                        ' next.
                        If matrizPontosExtras(linhaPontosExtras, 3) <> Nothing Then

                            If Format(matrizPontosExtras(linhaPontosExtras, 3), "#0.000") <> Format(scsGroup.Arc.StartDirection, "#0.000") Then linhaPontosExtras = linhaPontosExtras + 1

                        End If

                        'Preencher arco

                        matrizPontosExtras(linhaPontosExtras, 0) = scsGroup.Arc.StartDirection
                        matrizPontosExtras(linhaPontosExtras, 1) = scsGroup.Arc.EndDirection

                        matrizPontosExtras(linhaPontosExtras, 4) = scsGroup.Arc.Radius
                        matrizPontosExtras(linhaPontosExtras, 12) = scsGroup.Arc.Delta
                        matrizPontosExtras(linhaPontosExtras, 13) = scsGroup.Arc.ExternalTangent
                        matrizPontosExtras(linhaPontosExtras, 14) = scsGroup.Arc.Length

                        matrizPontosExtras(linhaPontosExtras, 23) = FormatAngleDMS(scsGroup.Arc.DeflectedAngle)

                        linhaPontosExtras = linhaPontosExtras + 1

                    Case AeccAlignmentEntityType.aeccSpiralCurveGroup

                        ' A spiral-curve group writes its entry spiral and its arc into one row
                        ' with no direction check, then moves on.
                        scGroup = oAlignment.Entities.Item(i)

                        matrizPontosExtras(linhaPontosExtras, 2) = scGroup.SpiralIn.StartDirection
                        matrizPontosExtras(linhaPontosExtras, 3) = scGroup.SpiralIn.EndDirection

                        matrizPontosExtras(linhaPontosExtras, 5) = scGroup.SpiralIn.Length
                        matrizPontosExtras(linhaPontosExtras, 6) = scGroup.SpiralIn.Delta

                        matrizPontosExtras(linhaPontosExtras, 7) = scGroup.SpiralIn.TotalX
                        matrizPontosExtras(linhaPontosExtras, 8) = scGroup.SpiralIn.TotalY
                        matrizPontosExtras(linhaPontosExtras, 9) = scGroup.SpiralIn.LongTangent
                        matrizPontosExtras(linhaPontosExtras, 10) = scGroup.SpiralIn.ShortTangent


                        'Preencher arco

                        matrizPontosExtras(linhaPontosExtras, 0) = scGroup.ArcOut.StartDirection
                        matrizPontosExtras(linhaPontosExtras, 1) = scGroup.ArcOut.EndDirection

                        matrizPontosExtras(linhaPontosExtras, 4) = scGroup.ArcOut.Radius
                        matrizPontosExtras(linhaPontosExtras, 12) = scGroup.ArcOut.Delta
                        matrizPontosExtras(linhaPontosExtras, 13) = scGroup.ArcOut.ExternalTangent
                        matrizPontosExtras(linhaPontosExtras, 14) = scGroup.ArcOut.Length

                        matrizPontosExtras(linhaPontosExtras, 23) = FormatAngleDMS(scGroup.ArcOut.DeflectedAngle)

                        linhaPontosExtras = linhaPontosExtras + 1


                    Case AeccAlignmentEntityType.aeccCurveSpiralGroup
                        ' A curve-spiral group stores its exit spiral in the entry-spiral columns
                        ' 2-10, so in matrizFinalPE it shows on the first row of the item, beside
                        ' the arc.
                        csGroup = oAlignment.Entities.Item(i)

                        'Preencher espiral
                        matrizPontosExtras(linhaPontosExtras, 2) = csGroup.SpiralOut.StartDirection
                        matrizPontosExtras(linhaPontosExtras, 3) = csGroup.SpiralOut.EndDirection

                        matrizPontosExtras(linhaPontosExtras, 5) = csGroup.SpiralOut.Length
                        matrizPontosExtras(linhaPontosExtras, 6) = csGroup.SpiralOut.Delta

                        matrizPontosExtras(linhaPontosExtras, 7) = csGroup.SpiralOut.TotalX
                        matrizPontosExtras(linhaPontosExtras, 8) = csGroup.SpiralOut.TotalY
                        matrizPontosExtras(linhaPontosExtras, 9) = csGroup.SpiralOut.LongTangent
                        matrizPontosExtras(linhaPontosExtras, 10) = csGroup.SpiralOut.ShortTangent

                        'Preencher arco
                        matrizPontosExtras(linhaPontosExtras, 0) = csGroup.ArcIn.StartDirection
                        matrizPontosExtras(linhaPontosExtras, 1) = csGroup.ArcIn.EndDirection

                        matrizPontosExtras(linhaPontosExtras, 4) = csGroup.ArcIn.Radius
                        matrizPontosExtras(linhaPontosExtras, 12) = csGroup.ArcIn.Delta
                        matrizPontosExtras(linhaPontosExtras, 13) = csGroup.ArcIn.ExternalTangent
                        matrizPontosExtras(linhaPontosExtras, 14) = csGroup.ArcIn.Length

                        matrizPontosExtras(linhaPontosExtras, 23) = FormatAngleDMS(csGroup.ArcIn.DeflectedAngle)

                        linhaPontosExtras = linhaPontosExtras + 1

                End Select

            Next

            'Montar a matriz final com os dados de curvas e espirais

            ReDim matrizFinalPE(oAlignStations.Count, 0 To 15)
            ReDim matrizFinalPERowSpan(oAlignStations.Count, 0 To 15)

            linhaFinalPE = 0
            pi = Math.PI
            ' Item numbers start at 1 and count only rows that pass the arc test below.
            contmatrizfinalPE = 1

            For i = 0 To linhaPontosExtras - 1

                ' Only rows with both arc directions become items. Comparing an Object cell with
                ' Nothing treats Nothing as 0, so a direction of exactly 0 also fails this test.
                If matrizPontosExtras(i, 0) <> Nothing And matrizPontosExtras(i, 1) <> Nothing Then

                    ' The number and deflection text go on the first row of the item and span both
                    ' rows.
                    matrizFinalPE(linhaFinalPE, 0) = contmatrizfinalPE
                    matrizFinalPE(linhaFinalPE, 1) = matrizPontosExtras(i, 23).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)

                    matrizFinalPERowSpan(linhaFinalPE, 0) = 2
                    matrizFinalPERowSpan(linhaFinalPE, 1) = 2
                    contmatrizfinalPE = contmatrizfinalPE + 1

                    If matrizPontosExtras(i, 7) <> Nothing And
                    matrizPontosExtras(i, 8) <> Nothing And
                    matrizPontosExtras(i, 9) <> Nothing Then


                        z1 = matrizPontosExtras(i, 7)
                        z2 = matrizPontosExtras(i, 8)
                        z3 = matrizPontosExtras(i, 9)

                        ' Derived value for the entry spiral: the square root of (TotalX -
                        ' LongTangent)² - TotalY². Example: TotalX 59.8, TotalY 2.0 and
                        ' LongTangent 40.0 give 19.8² - 2² = 388.04, about 19.699. If TotalY
                        ' exceeds |TotalX - LongTangent|, the base is negative and the power gives
                        ' NaN.
                        tsEntrada = ((z1 - z3) ^ 2 - z2 ^ 2) ^ 0.5

                        textoTsEntrada = CStr(tsEntrada)
                    Else

                        textoTsEntrada = ""

                    End If


                    ' Each spiral cell holds the value or an empty string, so an absent value
                    ' shows as blank rather than 0.
                    If matrizPontosExtras(i, 5) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 2) = matrizPontosExtras(i, 5)

                    Else

                        matrizFinalPE(linhaFinalPE, 2) = ""

                    End If

                    If matrizPontosExtras(i, 6) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 3) = FormatAngleDMS(matrizPontosExtras(i, 6)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)

                    Else

                        matrizFinalPE(linhaFinalPE, 3) = ""

                    End If

                    If matrizPontosExtras(i, 7) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 4) = matrizPontosExtras(i, 7)

                    Else

                        matrizFinalPE(linhaFinalPE, 4) = ""

                    End If

                    If matrizPontosExtras(i, 8) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 5) = matrizPontosExtras(i, 8)

                    Else

                        matrizFinalPE(linhaFinalPE, 5) = ""

                    End If

                    If matrizPontosExtras(i, 9) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 6) = matrizPontosExtras(i, 9)

                    Else

                        matrizFinalPE(linhaFinalPE, 6) = ""

                    End If

                    If matrizPontosExtras(i, 10) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 7) = matrizPontosExtras(i, 10)

                    Else

                        matrizFinalPE(linhaFinalPE, 7) = ""

                    End If

                    If textoTsEntrada <> "" Then
                        matrizFinalPE(linhaFinalPE, 8) = Convert.ToDouble(textoTsEntrada)
                    Else
                        matrizFinalPE(linhaFinalPE, 8) = ""

                    End If


                    ' Moves to the item's second row for the exit spiral; the arc values are
                    ' written afterwards, back on the first row.
                    linhaFinalPE = linhaFinalPE + 1

                    If matrizPontosExtras(i, 19) <> Nothing And matrizPontosExtras(i, 20) <> Nothing And matrizPontosExtras(i, 21) <> Nothing Then

                        w1 = matrizPontosExtras(i, 19)
                        w2 = matrizPontosExtras(i, 20)
                        w3 = matrizPontosExtras(i, 21)

                        ' Same formula as for the entry spiral, using the exit spiral's TotalX,
                        ' TotalY and LongTangent.
                        tsSaida = ((w1 - w3) ^ 2 - w2 ^ 2) ^ 0.5

                        textoTsSaida = CStr(tsSaida)

                    Else

                        textoTsSaida = ""

                    End If


                    If matrizPontosExtras(i, 17) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 2) = matrizPontosExtras(i, 17)

                    Else

                        matrizFinalPE(linhaFinalPE, 2) = ""

                    End If

                    If matrizPontosExtras(i, 18) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 3) = FormatAngleDMS(matrizPontosExtras(i, 18)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)

                    Else

                        matrizFinalPE(linhaFinalPE, 3) = ""

                    End If

                    If matrizPontosExtras(i, 19) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 4) = matrizPontosExtras(i, 19)

                    Else

                        matrizFinalPE(linhaFinalPE, 4) = ""

                    End If

                    If matrizPontosExtras(i, 20) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 5) = matrizPontosExtras(i, 20)

                    Else

                        matrizFinalPE(linhaFinalPE, 5) = ""

                    End If

                    If matrizPontosExtras(i, 21) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 6) = matrizPontosExtras(i, 21)

                    Else

                        matrizFinalPE(linhaFinalPE, 6) = ""

                    End If

                    If matrizPontosExtras(i, 22) <> Nothing Then

                        matrizFinalPE(linhaFinalPE, 7) = matrizPontosExtras(i, 22)

                    Else

                        matrizFinalPE(linhaFinalPE, 7) = ""

                    End If

                    If textoTsSaida <> "" Then
                        matrizFinalPE(linhaFinalPE, 8) = Convert.ToDouble(textoTsSaida)
                    Else
                        matrizFinalPE(linhaFinalPE, 8) = ""

                    End If

                    ' Steps back to the first row so the arc's radius, delta, external tangent and
                    ' length sit beside the entry spiral and span both rows. Example: an item at
                    ' rows 4-5 has its entry spiral on row 4, its exit spiral on row 5, the arc in
                    ' row 4 columns 9-12, and the next item starts at row 6.
                    linhaFinalPE = linhaFinalPE - 1

                    matrizFinalPE(linhaFinalPE, 9) = matrizPontosExtras(i, 4)
                    matrizFinalPE(linhaFinalPE, 10) = FormatAngleDMS(matrizPontosExtras(i, 12)).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                    matrizFinalPE(linhaFinalPE, 11) = matrizPontosExtras(i, 13)
                    matrizFinalPE(linhaFinalPE, 12) = matrizPontosExtras(i, 14)

                    matrizFinalPERowSpan(linhaFinalPE, 9) = 2
                    matrizFinalPERowSpan(linhaFinalPE, 10) = 2
                    matrizFinalPERowSpan(linhaFinalPE, 11) = 2
                    matrizFinalPERowSpan(linhaFinalPE, 12) = 2

                    linhaFinalPE = linhaFinalPE + 2
                End If
            Next

            ' linhaFinal is shared with the dadosfinais table, so after this it holds the row
            ' count of matrizFinalPE.
            linhaFinal = linhaFinalPE

        End Function

        ''' <summary>
        ''' Bubble sort of rows 0 to linhaAZM - 1 by start station. Columns 0-4 move with a row,
        ''' so any column added to matrizAzimute must be swapped here too. The temporaries are
        ''' Object, so swapped stations stay numbers and compare as numbers.
        ''' </summary>
        Public Function organizaAzimute()

            'Ordenando o alinhamento em ordem crescente (Bubble Sort - organizar por ordem crescente) Azimute
            For k = linhaAZM - 1 To 0 Step -1
                ' Each outer pass moves the largest remaining start station down to row k.
                ' Example: starts 300, 0, 150: the first pass gives 0, 150, 300, and the next
                ' finds nothing to swap.
                For j = 0 To k - 1
                    If matrizAzimute(j, 0) > matrizAzimute(j + 1, 0) Then
                        Dim coluna1 As Object = matrizAzimute(j, 0)
                        Dim coluna2 As Object = matrizAzimute(j, 1)
                        Dim coluna3 As Object = matrizAzimute(j, 2)
                        Dim coluna4 As Object = matrizAzimute(j, 3)
                        Dim coluna5 As Object = matrizAzimute(j, 4)
                        matrizAzimute(j, 0) = matrizAzimute(j + 1, 0)
                        matrizAzimute(j, 1) = matrizAzimute(j + 1, 1)
                        matrizAzimute(j, 2) = matrizAzimute(j + 1, 2)
                        matrizAzimute(j, 3) = matrizAzimute(j + 1, 3)
                        matrizAzimute(j, 4) = matrizAzimute(j + 1, 4)
                        matrizAzimute(j + 1, 0) = coluna1
                        matrizAzimute(j + 1, 1) = coluna2
                        matrizAzimute(j + 1, 2) = coluna3
                        matrizAzimute(j + 1, 3) = coluna4
                        matrizAzimute(j + 1, 4) = coluna5
                    End If
                Next
            Next

        End Function

        ''' <summary>
        ''' Same bubble sort as organizaAzimute, over four columns, but the temporaries are String,
        ''' so the cells of a row that moves down hold text afterwards; the merge reads them through
        ''' CDbl and Format.
        ''' </summary>
        Public Function organizaCurva()

            'Ordenando as curvas em ordem crescente (Bubble Sort - organizar por ordem crescente)
            For k = linhaCurva - 1 To 0 Step -1
                For j = 0 To k - 1
                    If matrizCurva(j, 0) > matrizCurva(j + 1, 0) Then
                        Dim coluna1 As String = matrizCurva(j, 0)
                        Dim coluna2 As String = matrizCurva(j, 1)
                        Dim coluna3 As String = matrizCurva(j, 2)
                        Dim coluna4 As String = matrizCurva(j, 3)
                        matrizCurva(j, 0) = matrizCurva(j + 1, 0)
                        matrizCurva(j, 1) = matrizCurva(j + 1, 1)
                        matrizCurva(j, 2) = matrizCurva(j + 1, 2)
                        matrizCurva(j, 3) = matrizCurva(j + 1, 3)
                        matrizCurva(j + 1, 0) = coluna1
                        matrizCurva(j + 1, 1) = coluna2
                        matrizCurva(j + 1, 2) = coluna3
                        matrizCurva(j + 1, 3) = coluna4
                    End If
                Next
            Next

        End Function

        ''' <summary>
        ''' Same sort for the spiral-curve-spiral rows, with String temporaries as in organizaCurva,
        ''' over rows 0 to linhaSCS - 1.
        ''' </summary>
        Public Sub organizaEspiralCurvaEspiral()

            'Ordenando as espirais em ordem crescente (Bubble Sort - organizar por ordem crescente)
            For k = linhaSCS - 1 To 0 Step -1
                For j = 0 To k - 1
                    If matrizEspiralCurvaEspiral(j, 0) > matrizEspiralCurvaEspiral(j + 1, 0) Then
                        Dim coluna1 As String = matrizEspiralCurvaEspiral(j, 0)
                        Dim coluna2 As String = matrizEspiralCurvaEspiral(j, 1)
                        Dim coluna3 As String = matrizEspiralCurvaEspiral(j, 2)
                        Dim coluna4 As String = matrizEspiralCurvaEspiral(j, 3)
                        matrizEspiralCurvaEspiral(j, 0) = matrizEspiralCurvaEspiral(j + 1, 0)
                        matrizEspiralCurvaEspiral(j, 1) = matrizEspiralCurvaEspiral(j + 1, 1)
                        matrizEspiralCurvaEspiral(j, 2) = matrizEspiralCurvaEspiral(j + 1, 2)
                        matrizEspiralCurvaEspiral(j, 3) = matrizEspiralCurvaEspiral(j + 1, 3)
                        matrizEspiralCurvaEspiral(j + 1, 0) = coluna1
                        matrizEspiralCurvaEspiral(j + 1, 1) = coluna2
                        matrizEspiralCurvaEspiral(j + 1, 2) = coluna3
                        matrizEspiralCurvaEspiral(j + 1, 3) = coluna4
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Sorts the station, northing and easting of matrizPIs by station, then prints each
        ''' station to debug output, which appears only in debug builds.
        ''' </summary>
        Public Function organizaPIs()

            'Ordenando os PIs em ordem crescente (Bubble Sort - organizar por ordem crescente)
            For k = linhaPIs - 1 To 0 Step -1
                For j = 0 To k - 1
                    If matrizPIs(j, 0) > matrizPIs(j + 1, 0) Then
                        Dim coluna1 As String = matrizPIs(j, 0)
                        Dim coluna2 As String = matrizPIs(j, 1)
                        Dim coluna3 As String = matrizPIs(j, 2)

                        matrizPIs(j, 0) = matrizPIs(j + 1, 0)
                        matrizPIs(j, 1) = matrizPIs(j + 1, 1)
                        matrizPIs(j, 2) = matrizPIs(j + 1, 2)

                        matrizPIs(j + 1, 0) = coluna1
                        matrizPIs(j + 1, 1) = coluna2
                        matrizPIs(j + 1, 2) = coluna3

                    End If
                Next
            Next

            For i = 0 To linhaPIs - 1

                Debug.Print(matrizPIs(i, 0))
            Next

        End Function


        ''' <summary>
        ''' Sorts matrizPIsOK by station, with its label moving with the row, then writes each PI's
        ''' coordinates and label to debug output.
        ''' </summary>
        Public Function organizaPIsOK(ByVal oAlignment As AeccAlignment)

            'Ordenando os PIs em ordem crescente (Bubble Sort - organizar por ordem crescente)
            For k = linhaPIsOK - 1 To 0 Step -1
                For j = 0 To k - 1
                    If matrizPIsOK(j, 0) > matrizPIsOK(j + 1, 0) Then
                        Dim coluna1 As String = matrizPIsOK(j, 0)
                        Dim coluna2 As String = matrizPIsOK(j, 1)
                        Dim coluna3 As String = matrizPIsOK(j, 2)
                        Dim coluna4 As String = matrizPIsOK(j, 3)

                        matrizPIsOK(j, 0) = matrizPIsOK(j + 1, 0)
                        matrizPIsOK(j, 1) = matrizPIsOK(j + 1, 1)
                        matrizPIsOK(j, 2) = matrizPIsOK(j + 1, 2)
                        matrizPIsOK(j, 3) = matrizPIsOK(j + 1, 3)

                        matrizPIsOK(j + 1, 0) = coluna1
                        matrizPIsOK(j + 1, 1) = coluna2
                        matrizPIsOK(j + 1, 2) = coluna3
                        matrizPIsOK(j + 1, 3) = coluna4

                    End If
                Next
            Next

            For i = 0 To linhaPIsOK - 1

                System.Diagnostics.Debug.Print(matrizPIsOK(i, 1))
                System.Diagnostics.Debug.Print(matrizPIsOK(i, 2))
                System.Diagnostics.Debug.Print(matrizPIsOK(i, 3))

                Dim estaca As String

                estaca = Util.formataEstacaExibeAlinhHorizontal(oAlignment, Val(matrizPIsOK(i, 0))).Replace(DLLC3DDLLCommands.rplDe, DLLC3DDLLCommands.rplPara)
                estaca = ""

                estaca = matrizPIsOK(i, 1)
                estaca = ""

                estaca = matrizPIsOK(i, 2)
                estaca = ""

            Next

        End Function

    End Module

End Namespace

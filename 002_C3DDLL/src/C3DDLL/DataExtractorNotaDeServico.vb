' Builds one printable cross-section sheet for each sample line of a Civil 3D sample line group,
' working through the AutoCAD and Civil 3D COM interop. montaLayout walks the group and skips any
' line outside the station range or without a section view. For each line it keeps, it finds or
' creates a paper space layout, inserts the title block, rebuilds a single zoomed viewport, adds a
' project table, a terrain table and title texts, and draws numbered leader markers on the section
' in model space. Every geometric and tabular value is read from the module-level matrizPontoCota,
' by sample line row and fixed column positions, so that array must be filled before montaLayout
' runs. The Format*Settings helpers turn numbers into text using the drawing's current ambient
' settings. GetSlopeData and GetEndColumInfo build slope and cut/fill strings.
Imports Autodesk.AutoCAD.Runtime
Imports AcadUtils = Autodesk.AutoCAD.ApplicationServices
Imports System.Reflection
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand


Namespace C3DDLL
''' <summary>
''' Module-level arrays and counters here are shared by every caller in the program, so values
''' persist between calls until someone overwrites them.
''' </summary>
Module DataExtractorNotaDeServico

    ''' <summary>
    ''' The bounds are upper indices, so each array holds 51 by 51 strings, indexed 0 to 50.
    ''' </summary>
    Public matrizNSExcel(50, 50) As String
    Public matrizNSCompacta(50, 50) As String

    ''' <summary>
    ''' montaLayout reads this by row = position of the sample line in the group, including lines it
    ''' skips. Columns from 0 hold the project point pairs, then the terrain pairs. The columns from
    ''' 190 up to 205 hold counts, corners and offsets.
    ''' </summary>
    Public matrizPontoCota As Object(,)
    Dim linhaFinal As Integer

    Public matrizPosixLinks(,) As Object, linhaMatrizPosixLinks As Integer

    Public matrizEsquerda(,), matrizDireita(,) As Object
    ''' <summary>
    ''' montaLayout declares parameters with these same names, which hide these fields inside that
    ''' method.
    ''' </summary>
    Public linhaMatrizEsquerda, linhaMatrizDireita, colunaMatrizDireita, colunaMatrizEsquerda, controlaSecao As Integer


    Public matrizFinalTeste(,) As Object

    Public matrizDados As Object(,)
    Public linhaMatrizDados As Integer

    ''' <summary>
    ''' Shared dictionary that montaLayout empties with RemoveAll at the start of every call.
    ''' </summary>
    Public g_oSlopeStakeData As New Scripting.Dictionary

    ''' <summary>
    ''' Positions 0 to 7 of one record; nLastIndex repeats the highest of them, 7, so a record sized
    ''' by it has eight slots.
    ''' </summary>
    Public Const nStartStationIndex As Integer = 0
    Public Const nStartNorthingIndex As Integer = 1
    Public Const nStartEastingIndex As Integer = 2
    Public Const nEndStationIndex As Integer = 3
    Public Const nEndNorthingIndex As Integer = 4
    Public Const nEndEastingIndex As Integer = 5
    Public Const nLengthValueIndex As Integer = 6
    Public Const nDirectionIndex As Integer = 7
    Public Const nLastIndex As Integer = 7

    ''' <summary>
    ''' Indices 0 to 3 for the left, right, left-end and right-end entries.
    ''' </summary>
    Public Const nLeftIndex As Integer = 0
    Public Const nRightIndex As Integer = 1
    Public Const nLeftEndIndex As Integer = 2
    Public Const nRightEndIndex As Integer = 3

    ''' <summary>
    ''' Indices 0 to 3 for code, offset, elevation and slope within one point entry.
    ''' </summary>
    Public Const nCodeIndex As Integer = 0
    Public Const nOffsetIndex As Integer = 1
    Public Const nElevIndex As Integer = 2
    Public Const nSlopeIndex As Integer = 3

    Public contaColuna As Integer

    ''' <summary>
    ''' Looks up the coordinate settings at each call, so a change to the drawing settings shows up
    ''' in the next result, and passes unit, precision, rounding and sign to Formata.FormatDistance.
    ''' </summary>
    Public Function FormatCoordSettings(ByVal dDis As Double) As String
        'returns formated string

        Dim oSettingsCoordinate As AeccSettingsCoordinate
        ' Unlike the distance, direction and elevation helpers, which read alignment ambient
        ' settings, this one reads section ambient settings through AeccRoadDb.
        oSettingsCoordinate =
        DLLC3DDLLCommands.g_oAeccDb.AeccRoadDb.Settings.SectionSettings.AmbientSettings.CoordinateSettings
        Return Formata.FormatDistance(dDis,
        oSettingsCoordinate.Unit.Value,
        oSettingsCoordinate.Precision.Value, oSettingsCoordinate.Rounding.Value,
        oSettingsCoordinate.Sign.Value, True)
    End Function

    ''' <summary>
    ''' Same path as FormatCoordSettings, but with the alignment distance settings.
    ''' </summary>
    Public Function FormatDistSettings(ByVal dDis As Double) As String

        'returns formated string
        Dim oSettingsDistance As AeccSettingsDistance
        oSettingsDistance =
        DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DistanceSettings
        Return Formata.FormatDistance(dDis,
        oSettingsDistance.Unit.Value,
        oSettingsDistance.Precision.Value, oSettingsDistance.Rounding.Value,
        oSettingsDistance.Sign.Value, True)
    End Function

    ''' <summary>
    ''' Passes every direction setting, including format, capitalization, measurement type and
    ''' bearing quadrant, to Formata.FormatDirection, again read fresh at each call.
    ''' </summary>
    Public Function FormatDirSettings(ByVal dDirection As Double) As String

        'returns formated string
        Dim oSettingsDirection As AeccSettingsDirection
        oSettingsDirection =
        DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DirectionSettings
        Return Formata.FormatDirection(dDirection,
        oSettingsDirection.Unit.Value,
        oSettingsDirection.Precision.Value, oSettingsDirection.Rounding.Value,
        oSettingsDirection.Format.Value, oSettingsDirection.Direction.Value,
        oSettingsDirection.Capitalization.Value, oSettingsDirection.Sign.Value,
        oSettingsDirection.MeasurementType.Value, oSettingsDirection.BearingQuadrant.Value)
    End Function


    ''' <summary>
    ''' Same path as FormatDistSettings, but with the alignment elevation settings.
    ''' </summary>
    Public Function FormatElevSettings(ByVal dDis As Double) As String

        'returns formated string
        Dim oSettingsElevation As AeccSettingsElevation
        oSettingsElevation =
        DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.ElevationSettings
        Return Formata.FormatDistance(dDis,
        oSettingsElevation.Unit.Value,
        oSettingsElevation.Precision.Value, oSettingsElevation.Rounding.Value,
        oSettingsElevation.Sign.Value, True)
    End Function

    ''' <summary>
    ''' Makes the named layout current in paper space and deletes viewports from it one at a time.
    ''' montaLayout calls it before adding a fresh viewport to a sheet.
    ''' </summary>
    Function excluiViewports(nome As String)
        ' Any failing call, such as a Delete when no floating viewport is left, is passed over
        ' silently, and the loop simply runs on.
        On Error Resume Next

        Dim oAcadApp As AcadApplication = AcadUtils.Application.AcadApplication
        ' The count is the number of paper space entities, taken before the layout switch below,
        ' so it bounds the number of deletions rather than counting viewports.
        Dim numViewports = oAcadApp.ActiveDocument.PaperSpace.Count

        oAcadApp.ActiveDocument.ActiveLayout = oAcadApp.ActiveDocument.Layouts.Item(nome)
        oAcadApp.ActiveDocument.ActiveSpace = AcActiveSpace.acPaperSpace
        oAcadApp.ActiveDocument.ActiveLayer.Lock = False
        ' Runs count minus one times; with a count of 1 or 0 no deletion is attempted.
        For j = 1 To numViewports - 1
            ' Entering model space and returning to paper space before each Delete makes
            ' ActivePViewport refer to a floating viewport of the layout.
            oAcadApp.ActiveDocument.MSpace = True
            oAcadApp.ActiveDocument.ActiveSpace = AcActiveSpace.acPaperSpace
            oAcadApp.ActiveDocument.ActivePViewport.Delete()
        Next

    End Function

    ''' <summary>
    ''' For every sample line in the group whose station lies within [stationStart, stationEnd] and
    ''' that has a section view, this builds or refreshes one sheet layout. Row linhaMatriz of
    ''' matrizPontoCota supplies all of that sheet's numbers.
    ''' </summary>
    Public Function montaLayout(ByVal oCorridor As AeccCorridor, ByVal oBaseline As AeccBaseline, ByVal oSampleLineGroups As AeccSampleLineGroup, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal sCodeName As String, linhaMatrizDireita As Integer, colunaMatrizDireita As Integer, linhaMatrizEsquerda As Integer, colunaMatrizEsquerda As Integer, controlaSecao As Integer, nomeTemplate As String, txtTrecho As String, txtTituloProjeto As String, txtPrefixo As String, qtdeSampleLines As Double) As Boolean

        Dim linhaMatriz As Integer
        Dim minMargins, maxMargins As Object
        Dim scaleEstaca As Double
        Dim scaleTexto As String
        Dim oLayout As AcadLayout

        Dim oSampleLines As AeccSampleLines
        Dim oSampleLine As AeccSampleLine

        Dim ponto(1) As Double
        ' qtdeSampleLines must not be zero: 1000 / 0 gives infinity and CInt then overflows. With
        ' 8, contPosicao is 125.
        Dim contPosicao As Integer = CInt(1000 / qtdeSampleLines)

        Dim xTemplate As Object = 44
        Dim yTemplate As Object = 30.5817
        Dim zTemplate As Object = 20.8264

        oSampleLines = oSampleLineGroups.SampleLines

        Dim oDocumento = AcadUtils.Application.AcadApplication.ActiveDocument
        Dim oCivilApp As Autodesk.AECC.Interop.UiLand.AeccApplication
        ' Obtains the Civil 3D UI application object through GetInterfaceObject; its ZoomWindow
        ' frames each section in the sheet viewport further down.
        oCivilApp = DLLC3DDLLCommands.oApp.GetInterfaceObject("AeccXUiLand.AeccApplication.13.2")
        Dim oDoc As Autodesk.AECC.Interop.UiLand.AeccDocument
        oDoc = oCivilApp.ActiveDocument
        g_oSlopeStakeData.RemoveAll()


        Dim currentElev As Double = -1122323.323

        Dim currentLayout As String

        Dim bandStyle As AeccBandSectionDataStyle

        Dim scale1, scale2, escala1, escala2 As Double

        Dim xmin2, ymin2 As Object
        Dim mins, maxs, nomeTextoTrecho As String

        Dim qtdeVistas As Integer
        Dim oSectionView As AeccSectionView

        Dim zoomMin, zoomMax As Object
        Dim xmax1, ymax1, xmax2, ymax2, x_max, y_max As Object

        Dim insertPoint(2) As Double
        Dim rotation, escalaBloco As Double

        Dim sheetWidth As Double = 297  'obtem a largura do papel em mm
        Dim sheetHeight As Double = 210 'obtem a altura do papel em mm

        Dim rightMargin, topMargin, bottomMargin, leftMargin As Double
        Dim xOrdenantePanorama, yOrdenantePanorama, xTrecho, yTrecho, xEstaca, yEstaca, xTituloProjeto, yTituloProjeto, xPontoEstaca, yPontoEstaca, xScale, yScale, larguraSecao As Double

        Dim viewPort As AcadPViewport
        Dim insertPointVP(2) As Double
        Dim larguraViewport, alturaViewport As Double

        Dim multTerreno, mult As Integer
        Dim vistas2 As Integer = 0
        Dim vistas3 As Integer = 0
        Dim x_y As Integer = 0
        Dim cor_contador As Integer = 0

        qtdeVistas = oSampleLineGroups.SampleLines.Count

        Dim xmin1, ymin1, xOrigemSecao, yOrigemSecao As Object

        Dim contaSampleLine As Integer = 0
        Dim contLayout As Integer
        Dim nomeLayout As String
        Dim layoutExiste As Boolean
        Dim nomeMidia As String

        Dim maxVerticalAxis, minVerticalAxis As Double

        Dim nLinhasTabela, nColunasTabela As Long
        Dim table_Height, table_Width As Double
        Dim tabela, tabelaTerreno As AcadTable
        Dim textoEstacaTabela, textoEstaca, textoTrecho, textoTitulo, textoEscala, textoPontoEstaca As AcadMText

        Dim colunaCelula, linhaCelula, colunaMatriz, numero_pontos As Integer
        Dim linhaSecao, deslocamento As Integer
        Dim primeiraIteracao As Boolean
        Dim raioCirculo As Double
        Dim passo1, passo2, passo3, passo4 As Boolean
        Dim colunaFinal, numeroPonto As Integer
        Dim pontoInicial, pontoFinal, pontoX, pontoY As Object
        Dim linhaTabela As Integer

        ' Both linhaMatriz and contaSampleLine start at 0 and advance together at ProxSecao for
        ' every sample line, skipped or not. Row linhaMatriz therefore always belongs to the
        ' sample line at that position.
        For Each oSampleLine In oSampleLineGroups.SampleLines

            ' Both bounds are inclusive, so a sample line exactly at stationStart or stationEnd
            ' gets a sheet.
            If oSampleLine.Station >= stationStart And oSampleLine.Station <= stationEnd Then

                If oSampleLines.Item(0).SectionViews.Count > 0 Then oSampleLines.Item(0).SectionViews.Item(0).GetBoundingBox(xmin2, ymin2)
                ' Looks the sample line up again by its enumeration position, so this count is for
                ' the same line as oSampleLine only while Item order matches For Each order.
                qtdeVistas = oSampleLines.Item(contaSampleLine).SectionViews.Count
                oSampleLine.GetBoundingBox(xmin1, ymin1)

                xOrigemSecao = matrizPontoCota(linhaMatriz, 190)
                yOrigemSecao = matrizPontoCota(linhaMatriz, 191)

                ' A sample line in range with no section views gets no sheet; the next one does.
                If qtdeVistas = 0 Then
                    ' Jumping to ProxSecao still advances both counters, which keeps the matrix
                    ' rows in step with the sample lines.
                    GoTo ProxSecao
                End If

                ' For example, column 194 = 30 and column 195 = -25 give a width of 55, which
                ' selects the 1:500 pair below.
                larguraSecao = matrizPontoCota(linhaMatriz, 194) + (-1 * matrizPontoCota(linhaMatriz, 195))

                layoutExiste = False
                nomeLayout = oSampleLine.Name

                Dim linhaCota As AcadLine
                Dim circulo As AcadCircle
                Dim pontoTextoCota As AcadMText
                Dim cantoMinSecao, cantoMaxSecao, circleCenter, posicaoTexto, LineVert As Object
                Dim minimoY, maximoY As Double

                ' A layout named after the sample line, bare or with the prefix as an earlier run
                ' named it, is drawn on again. Otherwise a new layout named prefix_sampleLine is
                ' added.
                For contLayout = 0 To oDocumento.Layouts.count - 1
                    If oDocumento.Layouts(contLayout).Name = nomeLayout Or oDocumento.Layouts(contLayout).Name = txtPrefixo & "_" & nomeLayout Then
                        layoutExiste = True
                        oLayout = oDocumento.Layouts(contLayout)
                        ' Takes the existing layout's real name, with or without the prefix, so
                        ' that the Layouts(nomeLayout) lookups below find it.
                        nomeLayout = oLayout.Name
                        Exit For
                    End If
                Next

                If Not layoutExiste Then
                    nomeLayout = txtPrefixo & "_" & nomeLayout
                    ' New layouts are always prefixed; a later run finds them by the prefixed name
                    ' in the search above.
                    oLayout = oDocumento.Layouts.Add(nomeLayout)
                End If

                ' Assigns the DWF6 ePlot.pc3 plot configuration to the sheet layout on every run.
                oDocumento.Layouts(nomeLayout).ConfigName = "DWF6 ePlot.pc3"
                nomeMidia = oDocumento.Layouts(nomeLayout).CanonicalMediaName
                nomeMidia = oDocumento.Layouts(nomeLayout).ConfigName

                ' Any plot rotation of the sheet's layout other than 90 degrees is set to 90
                ' degrees, with a regeneration after each change.
                If oLayout.PlotRotation = AcPlotRotation.ac0degrees Then
                    oLayout.PlotRotation = AcPlotRotation.ac90degrees
                    oDocumento.Regen(AcRegenType.acAllViewports)
                End If

                If oLayout.PlotRotation = AcPlotRotation.ac180degrees Then
                    oLayout.PlotRotation = AcPlotRotation.ac90degrees
                    oDocumento.Regen(AcRegenType.acAllViewports)
                End If

                If oLayout.PlotRotation = AcPlotRotation.ac270degrees Then
                    oLayout.PlotRotation = AcPlotRotation.ac90degrees
                    oDocumento.Regen(AcRegenType.acAllViewports)
                End If

                oLayout.Document.Activate()

                ' Clears old viewports from the layout before the single new viewport is added
                ' below.
                excluiViewports(nomeLayout)

                ' GetPaperMargins fills two two-element arrays; only rightMargin and topMargin are
                ' used, for the insertion point below.
                oDocumento.Layouts(nomeLayout).GetPaperMargins(minMargins, maxMargins)

                rightMargin = maxMargins(1)
                bottomMargin = maxMargins(1)
                topMargin = minMargins(0)
                leftMargin = maxMargins(0)

                ' Centres a 280 by 201 template on a 297 by 210 sheet, then shifts it by the
                ' margins. For example, rightMargin 5 and topMargin 3 give the point (3.5, 1.5).
                insertPoint(0) = (sheetWidth - 280) / 2 - rightMargin
                insertPoint(1) = (sheetHeight - 201) / 2 - topMargin
                insertPoint(2) = 0

                rotation = 0
                escalaBloco = 1

                ' nomeTemplate is passed as the block name, inserted at unit scale and zero
                ' rotation into whichever space is active.
                If oDocumento.ActiveSpace = AcActiveSpace.acModelSpace Then
                    oDocumento.ModelSpace.InsertBlock(insertPoint, nomeTemplate, escalaBloco, escalaBloco, escalaBloco, rotation)
                Else
                    oDocumento.PaperSpace.InsertBlock(insertPoint, nomeTemplate, escalaBloco, escalaBloco, escalaBloco, rotation)
                End If

                oDocumento.Regen(AcRegenType.acAllViewports)

                ' Every text and viewport anchor is an offset from insertPoint, so moving the
                ' template moves all of them with it. With insertPoint (3.5, 1.5), xTrecho is
                ' 58.7937.
                xOrdenantePanorama = insertPoint(0) + 5
                yOrdenantePanorama = insertPoint(1) + 48
                xTrecho = insertPoint(0) + 55.2937
                yTrecho = insertPoint(1) + 11.8162
                xEstaca = insertPoint(0) + 55.2937
                yEstaca = insertPoint(1) + 8.5
                xTituloProjeto = insertPoint(0) + 141
                yTituloProjeto = insertPoint(1) + 10
                xPontoEstaca = insertPoint(0) + 211
                yPontoEstaca = insertPoint(1) + 10
                xScale = insertPoint(0) + 259
                yScale = insertPoint(1) + 9.5

                oSectionView = oSampleLine.SectionViews.Item(0)

                oDocumento.ActiveSpace = AcActiveSpace.acPaperSpace

                larguraViewport = 270
                alturaViewport = 140.5

                ' AddPViewport takes the centre point, so the 270 by 140.5 viewport's lower-left
                ' corner lands at insertPoint + (5, 48).
                insertPointVP(0) = xOrdenantePanorama + (larguraViewport / 2)
                insertPointVP(1) = yOrdenantePanorama + (alturaViewport / 2)
                insertPointVP(2) = 0

                'criando viewport
                viewPort = oDocumento.PaperSpace.AddPViewport(insertPointVP, larguraViewport, alturaViewport)

                Dim viewCenter(2) As Double
                viewCenter(0) = 1
                viewCenter(1) = 1
                viewCenter(2) = 1

                ' The new viewport is switched on first; entering model space through it then
                ' makes it ActivePViewport for the scale and zoom steps that follow.
                viewPort.Display(True)

                oDocumento.MSpace = True
                viewPort.Document.Activate()

                ' larguraSecao is column 194 minus column 195. Each range sets a viewport scale and its
                ' printed label as a pair, so change both together. Above 180 the widest, 1:1000,
                ' is taken.
                If larguraSecao <= 50 Then
                    ' Each scaleEstaca is 1000 divided by the label's denominator: 1000/200 = 5,
                    ' 1000/500 = 2, 1000/750 = 4/3 and 1000/1000 = 1. A new range should keep that
                    ' relation. A width of exactly 50 still takes 1:200.
                    scaleEstaca = 5
                    scaleTexto = "1:200"
                ElseIf (larguraSecao > 50) And (larguraSecao <= 120) Then
                    scaleEstaca = 2
                    scaleTexto = "1:500"
                ElseIf (larguraSecao > 120) And (larguraSecao <= 180) Then
                    scaleEstaca = 4 / 3
                    scaleTexto = "1:750"
                ElseIf larguraSecao > 180 Then
                    scaleEstaca = 1
                    scaleTexto = "1:1000"
                End If

                oLayout.Document.Activate()
                oDocumento.MSpace = True

                ' The scale is set once here and again after the zoom, because ZoomWindow changes
                ' the viewport's view scale.
                oDocumento.ActivePViewport.CustomScale = scaleEstaca
                oDocumento.MSpace = True
                oDocumento.Regen(AcRegenType.acActiveViewport)

                oDocumento.MSpace = True
                oDocumento.ActiveSpace = AcActiveSpace.acPaperSpace

                oSectionView = oSampleLine.SectionViews.Item(0)

                maxVerticalAxis = oSectionView.ElevationMax
                minVerticalAxis = oSectionView.ElevationMin

                oSectionView.GetBoundingBox(zoomMin, zoomMax)

                ' GetBoundingBox above only supplies the two arrays. Their x and y are replaced by
                ' the matrix window: columns 190/191 shifted by 203, 195, 196 and 202 for the
                ' lower corner, and 192/193 shifted by 203, 194, 201 and 197 for the upper one.
                ' For example, 190 = 100, 203 = 10 and 195 = -25 give zoomMin x = 85.
                zoomMin(0) = matrizPontoCota(linhaMatriz, 190) + matrizPontoCota(linhaMatriz, 203) + matrizPontoCota(linhaMatriz, 195)
                zoomMin(1) = matrizPontoCota(linhaMatriz, 191) + (matrizPontoCota(linhaMatriz, 196) - matrizPontoCota(linhaMatriz, 202))

                zoomMax(0) = matrizPontoCota(linhaMatriz, 192) - matrizPontoCota(linhaMatriz, 203) + matrizPontoCota(linhaMatriz, 194)
                zoomMax(1) = matrizPontoCota(linhaMatriz, 193) - (matrizPontoCota(linhaMatriz, 201) - matrizPontoCota(linhaMatriz, 197))

                oCivilApp.ZoomWindow(zoomMin, zoomMax)

                oDocumento.ActivePViewport.CustomScale = scaleEstaca

                ' Locking the display keeps later zooms and pans in model space from changing this
                ' sheet's framing.
                oDocumento.ActivePViewport.DisplayLocked = True

                'Desenhar tabelas e textos

                Dim TablePoint(2) As Double

                oDocumento.ActiveSpace = AcActiveSpace.acPaperSpace
                ' Leaves model space so that the tables and texts are added to paper space.
                oDocumento.MSpace = False
                nLinhasTabela = 4
                ' Column 198 gives the number of project points, and so the table's column count.
                ' It must be at least 1, or the cell index colunaCelula - 1 used further down
                ' becomes -1.
                nColunasTabela = matrizPontoCota(linhaMatriz, 198)
                table_Height = 1
                table_Width = 36

                TablePoint(0) = insertPoint(0) + 42.5
                TablePoint(1) = insertPoint(1) + 44.5
                TablePoint(2) = 0

                tabela = oDocumento.PaperSpace.AddTable(TablePoint, nLinhasTabela, nColunasTabela, table_Height, table_Width)

                ' Removes the first row AddTable creates, so the table ends with one row fewer
                ' than nLinhasTabela.
                tabela.DeleteRows(0, 1)
                tabela.ScaleEntity(TablePoint, 0.25)
                oDocumento.Regen(AcRegenType.acAllViewports)

                numero_pontos = 1
                colunaCelula = 0
                linhaCelula = 0
                colunaMatriz = 0
                ' Each pass reads two matrix columns, one by the For step and one by the manual
                ' increment. With column 198 = 3, mult is 6 and the passes read columns (0,1),
                ' (2,3) and (4,5) into cell columns 0 to 2.
                mult = matrizPontoCota(linhaMatriz, 198) * 2
                colunaMatriz = mult - 1

                For colunaMatriz = 0 To mult - 1
                    linhaCelula = 0
                    'numero de estaca do trecho
                    tabela.SetCellValue(linhaCelula, colunaCelula, numero_pontos)
                    tabela.SetCellTextHeight(linhaCelula, colunaCelula, 1.5)
                    tabela.SetCellTextStyle(linhaCelula, colunaCelula, "ARIAL")
                    ' SetAlignment takes row types rather than a row index, so linhaCelula + 1
                    ' here is the value 1.
                    tabela.SetAlignment(linhaCelula + 1, AcCellAlignment.acTopRight)
                    ' An edge mask of -1 covers every edge, so each cell is drawn without grid
                    ' lines.
                    tabela.SetCellGridVisibility(linhaCelula, colunaCelula, -1, False)
                    tabela.RowHeight = 2.25
                    linhaCelula = linhaCelula + 1
                    numero_pontos = numero_pontos + 1

                    'Ponto 1 do perfil do projeto
                    tabela.SetCellValue(linhaCelula, colunaCelula, Format((-1 * matrizPontoCota(linhaMatriz, colunaMatriz)), "#0.000"))
                    tabela.SetCellTextHeight(linhaCelula, colunaCelula, 1.5)
                    tabela.SetCellTextStyle(linhaCelula, colunaCelula, "ARIAL")
                    tabela.SetAlignment(linhaCelula, AcCellAlignment.acTopRight)
                    tabela.SetCellGridVisibility(linhaCelula, colunaCelula, -1, False)
                    tabela.RowHeight = 2.25
                    linhaCelula = linhaCelula + 1

                    'Ponto 2 do perfil do projeto
                    tabela.SetCellValue(linhaCelula, colunaCelula, Format(matrizPontoCota(linhaMatriz, colunaMatriz + 1), "#0.000"))
                    tabela.SetCellTextHeight(linhaCelula, colunaCelula, 1.5)
                    tabela.SetCellTextStyle(linhaCelula, colunaCelula, "ARIAL")
                    tabela.SetCellGridVisibility(linhaCelula, colunaCelula, -1, False)
                    tabela.RowHeight = 2.25
                    tabela.SetAlignment(linhaCelula, AcCellAlignment.acTopRight)
                    colunaCelula = colunaCelula + 1
                    colunaMatriz = colunaMatriz + 1
                Next

                ' Replaces the last column's point number with 33, matching the 33 label that the
                ' leader loop puts on the final point.
                tabela.SetCellValue(0, colunaCelula - 1, 33)

                oDocumento.Regen(AcRegenType.acAllViewports)

                TablePoint(0) = insertPoint(0) + 40
                TablePoint(1) = insertPoint(1) + 18.5
                TablePoint(2) = 0

                textoEstacaTabela = oDocumento.PaperSpace.AddMText(TablePoint, 33, "")
                textoEstacaTabela.Height = 1.5
                textoEstacaTabela.StyleName = "ARIAL"
                ' The station text comes from the corridor's first baseline alignment, with
                ' equations applied, and not from the oBaseline argument.
                textoEstacaTabela.TextString = oCorridor.Baselines.Item(0).Alignment.GetStationStringWithEquations(oSampleLine.Station)
                textoEstacaTabela.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                TablePoint(0) = xTrecho
                TablePoint(1) = yTrecho
                TablePoint(2) = 0

                ' Column 200 goes at the xTrecho position and column 205 at the xEstaca position,
                ' each with three decimals.
                textoTrecho = oDocumento.PaperSpace.AddMText(TablePoint, 17, Format(matrizPontoCota(linhaMatriz, 200), "#0.000"))
                textoTrecho.Height = 1.5
                textoTrecho.StyleName = "ARIAL"
                textoTrecho.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleRight

                TablePoint(0) = xEstaca
                TablePoint(1) = yEstaca
                TablePoint(2) = 0

                textoEstaca = oDocumento.PaperSpace.AddMText(TablePoint, 17, Format(matrizPontoCota(linhaMatriz, 205), "#0.000"))
                textoEstaca.Height = 1.5
                textoEstaca.StyleName = "ARIAL"
                textoEstaca.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleRight

                TablePoint(0) = xTituloProjeto
                TablePoint(1) = yTituloProjeto
                TablePoint(2) = 0

                textoTitulo = oDocumento.PaperSpace.AddMText(TablePoint, 70, txtTituloProjeto)
                textoTitulo.Height = 1.5
                textoTitulo.StyleName = "ARIAL"
                textoTitulo.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                TablePoint(0) = xPontoEstaca
                TablePoint(1) = yPontoEstaca
                TablePoint(2) = 0

                ' The txtTrecho argument is written at the xPontoEstaca position, 211 mm right of
                ' insertPoint.
                textoPontoEstaca = oDocumento.PaperSpace.AddMText(TablePoint, 47.9643, txtTrecho)
                textoPontoEstaca.Height = 1.5
                textoPontoEstaca.StyleName = "ARIAL"
                textoPontoEstaca.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                TablePoint(0) = xScale
                TablePoint(1) = yScale
                TablePoint(2) = 0

                textoEscala = oDocumento.PaperSpace.AddMText(TablePoint, 16, scaleTexto)
                textoEscala.Height = 2
                textoEscala.StyleName = "ARIAL"
                textoEscala.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                '*************************tabela do terreno **************************************

                TablePoint(0) = 44
                TablePoint(1) = 20.5
                TablePoint(2) = 0

                nLinhasTabela = 4
                ' Column 199 gives the number of terrain points. It is subject to the same minimum
                ' of 1 as the project table, because of the cell index used at the end.
                nColunasTabela = matrizPontoCota(linhaMatriz, 199)
                table_Height = 1
                table_Width = 36

                TablePoint(0) = insertPoint(0) + 42.5
                TablePoint(1) = insertPoint(1) + 33.5
                TablePoint(2) = 0

                tabelaTerreno = oDocumento.PaperSpace.AddTable(TablePoint, nLinhasTabela, nColunasTabela, table_Height, table_Width)

                tabelaTerreno.DeleteRows(0, 1)
                tabelaTerreno.ScaleEntity(TablePoint, 0.25)

                numero_pontos = 1
                colunaCelula = 0
                linhaCelula = 0
                colunaMatriz = 0
                multTerreno = matrizPontoCota(linhaMatriz, 199) * 2
                vistas2 = mult + 2

                ' Terrain pairs start two columns past the project block. With 198 = 3 and 199 =
                ' 4, the loop runs from 8 to 15, reads (8,9) to (14,15) and never reads columns 6
                ' and 7.
                For colunaMatriz = matrizPontoCota(linhaMatriz, 198) * 2 + 2 To multTerreno + mult + 2 - 1
                    linhaCelula = 0
                    tabelaTerreno.SetCellValue(linhaCelula, colunaCelula, numero_pontos)
                    tabelaTerreno.SetCellTextHeight(linhaCelula, colunaCelula, 1.5)
                    tabelaTerreno.SetCellTextStyle(linhaCelula, colunaCelula, "ARIAL")
                    tabelaTerreno.SetAlignment(linhaCelula + 1, AcCellAlignment.acTopRight)
                    tabelaTerreno.SetCellGridVisibility(linhaCelula, colunaCelula, -1, False)
                    tabelaTerreno.RowHeight = 2.25
                    linhaCelula = linhaCelula + 1
                    numero_pontos = numero_pontos + 1

                    'Ponto 1 do perfil do terreno
                    tabelaTerreno.SetCellValue(linhaCelula, colunaCelula, Format(matrizPontoCota(linhaMatriz, colunaMatriz), "#0.000"))
                    tabelaTerreno.SetCellTextHeight(linhaCelula, colunaCelula, 1.5)
                    tabelaTerreno.SetCellTextStyle(linhaCelula, colunaCelula, "ARIAL")
                    tabelaTerreno.SetAlignment(linhaCelula, AcCellAlignment.acTopRight)
                    tabelaTerreno.SetCellGridVisibility(linhaCelula, colunaCelula, -1, False)
                    tabelaTerreno.RowHeight = 2.25
                    colunaMatriz = colunaMatriz + 1
                    linhaCelula = linhaCelula + 1

                    'Ponto 2 do perfil do terreno
                    tabelaTerreno.SetCellValue(linhaCelula, colunaCelula, Format(matrizPontoCota(linhaMatriz, colunaMatriz), "#0.000"))
                    tabelaTerreno.SetCellTextHeight(linhaCelula, colunaCelula, 1.5)
                    tabelaTerreno.SetCellTextStyle(linhaCelula, colunaCelula, "ARIAL")
                    tabelaTerreno.SetCellGridVisibility(linhaCelula, colunaCelula, -1, False)
                    tabelaTerreno.RowHeight = 2.25
                    tabelaTerreno.SetAlignment(linhaCelula, AcCellAlignment.acTopRight)
                    colunaCelula = colunaCelula + 1
                Next

                ' As with the project table, the last terrain column shows 33 in place of its
                ' point number.
                tabelaTerreno.SetCellValue(0, colunaCelula - 1, 33)

                ' linhaSecao equals linhaMatriz here, since both counters start at 0 and advance
                ' together, so either can address the row.
                linhaSecao = contaSampleLine
                passo1 = False
                passo2 = False
                passo3 = False
                passo4 = False
                primeiraIteracao = True
                deslocamento = 5
                raioCirculo = 0.5

                'PROJETO
                colunaFinal = matrizPontoCota(linhaMatriz, 198) * 2
                numeroPonto = 1

                For colunaMatriz = 0 To colunaFinal - 1

                    ' The flags cycle the leader length through 2, -5, 5, -2 and then repeat, so
                    ' neighbouring labels alternate above and below. passo3 is never set True. The
                    ' flags are not reset before the terrain loop, so the terrain points continue
                    ' the cycle.
                    If Not passo1 And Not passo2 And Not passo3 And Not passo4 Then
                        passo1 = True
                        deslocamento = 2
                    ElseIf passo1 And Not passo2 And Not passo3 And Not passo4 Then
                        passo4 = True
                        deslocamento = -5
                    ElseIf passo1 And Not passo2 And Not passo3 And passo4 Then
                        passo2 = True
                        deslocamento = 5
                    ElseIf passo1 And passo2 And Not passo3 And passo4 Then
                        passo1 = False
                        passo2 = False
                        passo4 = False
                        passo3 = False
                        deslocamento = -2
                    End If

                    xOrigemSecao = Nothing
                    yOrigemSecao = Nothing

                    ' Reads one x,y pair and moves colunaMatriz to the odd column, so the For step
                    ' lands on the next pair.
                    pontoX = matrizPontoCota(linhaSecao, colunaMatriz)
                    colunaMatriz = colunaMatriz + 1
                    pontoY = matrizPontoCota(linhaSecao, colunaMatriz)

                    minimoY = oSampleLines.Item(contaSampleLine).SectionViews.Item(0).ElevationMin
                    maximoY = oSampleLines.Item(contaSampleLine).SectionViews.Item(0).ElevationMax

                    ' These GetBoundingBox calls only supply three-element arrays; every element
                    ' used later is overwritten with the point coordinates.
                    oSampleLine.SectionViews.Item(0).GetBoundingBox(cantoMinSecao, cantoMaxSecao)
                    oSampleLine.SectionViews.Item(0).GetBoundingBox(pontoInicial, pontoFinal)

                    cantoMinSecao(0) = matrizPontoCota(linhaMatriz, 190)
                    cantoMinSecao(1) = matrizPontoCota(linhaMatriz, 191)

                    cantoMaxSecao(0) = matrizPontoCota(linhaMatriz, 192)
                    cantoMaxSecao(1) = matrizPontoCota(linhaMatriz, 193)

                    ' Project points are placed from column 190 minus column 204, and terrain
                    ' points from column 192 minus column 203. Heights are measured from the
                    ' view's ElevationMin.
                    xOrigemSecao = matrizPontoCota(linhaMatriz, 190) + (-1 * matrizPontoCota(linhaMatriz, 204))
                    yOrigemSecao = matrizPontoCota(linhaMatriz, 191)

                    ' For example, column 190 = 1000, column 204 = 20, x = -5, column 191 = 500, y
                    ' = 102.3, ElevationMin = 100 and a length of 2 give a line from (975, 502.3)
                    ' to (975, 504.3).
                    pontoInicial(0) = xOrigemSecao + pontoX
                    pontoInicial(1) = yOrigemSecao + (pontoY - minimoY)
                    pontoInicial(2) = 0

                    pontoFinal(0) = xOrigemSecao + pontoX
                    pontoFinal(1) = yOrigemSecao + (pontoY - minimoY) + deslocamento
                    pontoFinal(2) = 0

                    linhaCota = oDocumento.ModelSpace.AddLine(pontoInicial, pontoFinal)

                    oSampleLine.SectionViews.Item(0).GetBoundingBox(circleCenter, posicaoTexto)

                    circleCenter(0) = xOrigemSecao + pontoX
                    circleCenter(1) = yOrigemSecao + (pontoY - minimoY) + deslocamento
                    circleCenter(2) = 0

                    ' The circle centre sits one radius beyond the line end, 0.5 up for a positive
                    ' length and 0.5 down for a negative one, so the circle touches the line. In
                    ' the example above it is 504.8.
                    If deslocamento > 0 Then
                        circleCenter(1) = pontoFinal(1) + 0.5
                    Else
                        circleCenter(1) = pontoFinal(1) - 0.5
                    End If

                    'Criar circulo no ponto
                    circulo = oDocumento.ModelSpace.AddCircle(circleCenter, raioCirculo)

                    posicaoTexto(0) = xOrigemSecao + pontoX
                    posicaoTexto(1) = yOrigemSecao + (pontoY - minimoY) + deslocamento
                    posicaoTexto(2) = 0

                    ' Both branches put the label 0.25 left of and 0.25 above the circle centre.
                    posicaoTexto(0) = circleCenter(0) - 0.25
                    If deslocamento > 0 Then
                        posicaoTexto(1) = circleCenter(1) + 0.25
                    Else
                        posicaoTexto(1) = circleCenter(1) + 0.25
                    End If

                    ' After the manual increment, colunaMatriz equals colunaFinal - 1 only on the
                    ' last pair. With 198 = 3, the labels come out as 1, 2, 33.
                    If colunaMatriz = colunaFinal - 1 Then
                        pontoTextoCota = oDocumento.ModelSpace.AddMText(posicaoTexto, 0.5, "33")
                    Else
                        pontoTextoCota = oDocumento.ModelSpace.AddMText(posicaoTexto, 0.5, numeroPonto)
                        numeroPonto = numeroPonto + 1
                    End If

                    pontoTextoCota.Height = 0.5
                    pontoTextoCota.StyleName = "ARIAL"
                    pontoTextoCota.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                Next

                'TERRENO
                colunaFinal = matrizPontoCota(linhaMatriz, 198) * 2 + 2 + matrizPontoCota(linhaMatriz, 199) * 2
                numeroPonto = 1

                ' colunaFinal is reused as the exclusive end of the terrain block; the last
                ' terrain pair is labelled 33 by the same check.
                For colunaMatriz = matrizPontoCota(linhaMatriz, 198) * 2 + 2 To colunaFinal - 1

                    pontoInicial = Nothing
                    pontoFinal = Nothing
                    pontoX = Nothing
                    pontoY = Nothing
                    linhaTabela = 0
                    cantoMinSecao = Nothing
                    cantoMaxSecao = Nothing
                    circleCenter = Nothing
                    posicaoTexto = Nothing
                    LineVert = Nothing

                    If Not passo1 And Not passo2 And Not passo3 And Not passo4 Then
                        passo1 = True
                        deslocamento = 2
                    ElseIf passo1 And Not passo2 And Not passo3 And Not passo4 Then
                        passo4 = True
                        deslocamento = -5
                    ElseIf passo1 And Not passo2 And Not passo3 And passo4 Then
                        passo2 = True
                        deslocamento = 5
                    ElseIf passo1 And passo2 And Not passo3 And passo4 Then
                        passo1 = False
                        passo2 = False
                        passo4 = False
                        passo3 = False
                        deslocamento = -2
                    End If

                    xOrigemSecao = Nothing
                    yOrigemSecao = Nothing

                    pontoX = matrizPontoCota(linhaSecao, colunaMatriz)
                    colunaMatriz = colunaMatriz + 1
                    pontoY = matrizPontoCota(linhaSecao, colunaMatriz)

                    minimoY = oSampleLines.Item(contaSampleLine).SectionViews.Item(0).ElevationMin
                    maximoY = oSampleLines.Item(contaSampleLine).SectionViews.Item(0).ElevationMax

                    oSampleLine.SectionViews.Item(0).GetBoundingBox(cantoMinSecao, cantoMaxSecao)

                    cantoMinSecao(0) = matrizPontoCota(linhaMatriz, 190)
                    cantoMinSecao(1) = matrizPontoCota(linhaMatriz, 191)

                    cantoMaxSecao(0) = matrizPontoCota(linhaMatriz, 192)
                    cantoMaxSecao(1) = matrizPontoCota(linhaMatriz, 193)

                    ' The terrain origin is taken from the upper x corner, column 192, less column
                    ' 203; y still starts at column 191.
                    xOrigemSecao = matrizPontoCota(linhaMatriz, 192) - matrizPontoCota(linhaMatriz, 203)
                    yOrigemSecao = matrizPontoCota(linhaMatriz, 191)

                    oSampleLine.SectionViews.Item(0).GetBoundingBox(pontoInicial, pontoFinal)

                    pontoInicial(0) = xOrigemSecao + pontoX
                    pontoInicial(1) = yOrigemSecao + (pontoY - minimoY)
                    pontoInicial(2) = 0

                    pontoFinal(0) = xOrigemSecao + pontoX
                    pontoFinal(1) = yOrigemSecao + (pontoY - minimoY) + deslocamento
                    pontoFinal(2) = 0

                    linhaCota = oDocumento.ModelSpace.AddLine(pontoInicial, pontoFinal)

                    oSampleLine.SectionViews.Item(0).GetBoundingBox(circleCenter, posicaoTexto)

                    circleCenter(0) = xOrigemSecao + pontoX
                    circleCenter(1) = yOrigemSecao + (pontoY - minimoY) + deslocamento
                    circleCenter(2) = 0

                    If deslocamento > 0 Then
                        circleCenter(1) = pontoFinal(1) + 0.5
                    Else
                        circleCenter(1) = pontoFinal(1) - 0.5
                    End If

                    'CIRCULO
                    circulo = oDocumento.ModelSpace.AddCircle(circleCenter, raioCirculo)

                    posicaoTexto(0) = xOrigemSecao + pontoX
                    posicaoTexto(1) = yOrigemSecao + (pontoY - minimoY) + deslocamento
                    posicaoTexto(2) = 0

                    posicaoTexto(0) = circleCenter(0) - 0.25
                    If deslocamento > 0 Then
                        posicaoTexto(1) = circleCenter(1) + 0.25
                    Else
                        posicaoTexto(1) = circleCenter(1) + 0.25
                    End If

                    If colunaMatriz = colunaFinal - 1 Then
                        pontoTextoCota = oDocumento.ModelSpace.AddMText(posicaoTexto, 0.5, "33")
                    Else
                        pontoTextoCota = oDocumento.ModelSpace.AddMText(posicaoTexto, 0.5, numeroPonto)
                        numeroPonto = numeroPonto + 1
                    End If

                    pontoTextoCota.Height = 0.5
                    pontoTextoCota.StyleName = "ARIAL"
                    pontoTextoCota.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                Next

                ' One regeneration of all viewports after all of a sheet's entities are added.
                oDocumento.Regen(AcRegenType.acAllViewports)

            End If

ProxSecao:
            linhaMatriz = linhaMatriz + 1
            contaSampleLine = contaSampleLine + 1
        Next

        vistas2 = vistas2 + 1

    End Function

    ''' <summary>
    ''' The slope is the elevation change over the absolute offset change. Equal offsets
    ''' short-circuit to 0.00 rather than dividing by zero.
    ''' </summary>
    Private Function GetSlopeData(ByVal curOff As Double, ByVal lastOff As Double, ByVal curElev As Double, ByVal lastElev As Double) As String

        Dim dOffset As Double = Math.Abs(curOff - lastOff)
        Dim dElev As Double = curElev - lastElev
        If dOffset = 0 Then
            Return Format(0, "0.00")
        End If

        ' For example, curElev - lastElev = -3 over an offset of 2 gives -1.5, which returns
        ' 1:-1.50.
        Dim dSlope As Double = dElev / dOffset

        ' Slopes of magnitude 0.1 or less go through Format's named percent format; steeper slopes
        ' are shown as 1:value.
        If Math.Abs(dSlope) <= 0.1 Then
            'percent
            Return Format(dSlope, "percent")
        End If

        'ratio
        Return "1:" & Format(dSlope, "0.00")
    End Function


    ''' <summary>
    ''' Returns three strings for the final segment: a cut or fill height, the offset width prefixed
    ''' with @, and the slope text.
    ''' </summary>
    Private Function GetEndColumInfo(ByVal last2Off As Double, ByVal last2Elev As Double, ByVal lastOff As Double, ByVal lastElev As Double) As Object

        Dim aRet(2) As Object
        Dim dElev As Double = lastElev - last2Elev
        ' A drop from the second-last to the last point gives F, and anything else, zero included,
        ' gives C. For example, 100 to 98 gives F2.00.
        If dElev < 0 Then
            aRet(0) = "F" & Format(Math.Abs(dElev), "0.00")
        Else
            aRet(0) = "C" & Format(dElev, "0.00")
        End If
        aRet(1) = "@" & Format(Math.Abs(lastOff - last2Off), "0.00")
        ' The arguments are passed second-last first. For offsets 10 and 14 with elevations 100
        ' and 98, GetSlopeData sees a rise of 2 over 4, which gives 1:0.50, while aRet(1) is
        ' @4.00.
        aRet(2) = GetSlopeData(last2Off, lastOff, last2Elev, lastElev)

        Return aRet

    End Function


End Module
End Namespace

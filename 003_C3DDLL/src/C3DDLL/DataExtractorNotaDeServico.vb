' Builds one plotted sheet for each Civil 3D sample line in a station range: a paper space layout
' with a title-block template, a viewport framed on the line's section view, two tables of offset
' and elevation values, title texts, and numbered leader markers drawn in model space. All
' per-section numbers come from the shared matrizPontoCota array, with one row per sample line in
' the group's order, so that array must be filled before montaLayout runs. montaLayout clears each
' sheet through excluiViewports. It then switches the document's active layout, space and viewport
' in a fixed sequence, so later steps depend on the state earlier ones leave. The Format*Settings
' functions turn numbers into strings using the drawing's own unit settings. GetEndColumInfo and
' GetSlopeData build height, offset and slope labels from two offset and elevation points.
Imports System.Windows
Imports System.Windows.Forms
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AutoCAD.Colors
Imports System.Runtime.InteropServices
Imports System.Reflection


Namespace C3DDLL
Public Module DataExtractorNotaDeServico

    ''' <summary>
    ''' Shared per-section data read by montaLayout. The row is the sample line's position in the
    ''' group, counting lines outside the station range too. From column 0, offset and elevation
    ''' pairs are stored for two groups of points. Column 190 onward holds values used for
    ''' placement, zoom, table sizes and sheet texts, and columns 198 and 199 give the number of
    ''' pairs in each group.
    ''' </summary>
    Public matrizPontoCota(,) As Object
    Private linhaFinal As Integer
    Public matrizPosixLinks(,) As Object
    Public linhaMatrizPosixLinks As Integer
    Public matrizEsquerda(,) As Object
    Public matrizDireita(,) As Object
    Public linhaMatrizEsquerda As Integer
    Public linhaMatrizDireita As Integer
    Public colunaMatrizDireita As Integer
    Public colunaMatrizEsquerda As Integer
    Public controlaSecao As Integer
    Public matrizFinalTeste(,) As Object
    Public matrizDados(,) As Object
    Public linhaMatrizDados As Integer

    ''' <summary>
    ''' Slot indices of an eight-slot record (0 to 7), so nLastIndex and nDirectionIndex name the
    ''' same slot.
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
    ''' Indices of a four-slot side record, separate from the eight-slot record above.
    ''' </summary>
    Public Const nLeftIndex As Integer = 0
    Public Const nRightIndex As Integer = 1
    Public Const nLeftEndIndex As Integer = 2
    Public Const nRightEndIndex As Integer = 3
    ''' <summary>
    ''' Indices of a four-slot point record: code, offset, elevation and slope.
    ''' </summary>
    Public Const nCodeIndex As Integer = 0
    Public Const nOffsetIndex As Integer = 1
    Public Const nElevIndex As Integer = 2
    Public Const nSlopeIndex As Integer = 3

    Public contaColuna As Integer
    ''' <summary>
    ''' VB array bounds are inclusive, so each of these two string arrays is 51 by 51.
    ''' </summary>
    Public matrizNSExcel(50, 50) As String
    Public matrizNSCompacta(50, 50) As String

    ''' <summary>
    ''' Shared dictionary that montaLayout empties with RemoveAll at the start of every call, so no
    ''' entries survive from an earlier run.
    ''' </summary>
    Public g_oSlopeStakeData As New Scripting.Dictionary

    ''' <summary>
    ''' Reads its settings from the road database's section-level coordinate settings, while the
    ''' other three formatters use alignment-level settings. It forwards unit, precision, rounding
    ''' and sign to FormatDistance, and it needs DLLC3DDLLCommands.g_oAeccDb to be set beforehand.
    ''' </summary>
    Function FormatCoordSettings(ByVal dDis As Double) As String

        Dim sString As String
        Dim oSettingsCoordinate As AeccSettingsCoordinate

        oSettingsCoordinate = DLLC3DDLLCommands.g_oAeccDb.AeccRoadDb.Settings.SectionSettings.AmbientSettings.CoordinateSettings

        sString = FormatDistance(dDis,
                                    oSettingsCoordinate.Unit.Value,
                                    oSettingsCoordinate.Precision.Value,
                                    oSettingsCoordinate.Rounding.Value,
                                    oSettingsCoordinate.Sign.Value,
                                    True)

        FormatCoordSettings = sString

    End Function


    ''' <summary>
    ''' Uses the same FormatDistance call as the coordinate formatter, but feeds it the alignment
    ''' distance settings, so changing that style in the drawing changes every string returned here.
    ''' </summary>
    Function FormatDistSettings(ByVal dDis As Double) As String

        Dim sString As String
        Dim oSettingsDistance As AeccSettingsDistance

        ' Accessing distance settings at alignment level.
        oSettingsDistance = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DistanceSettings

        sString = FormatDistance(dDis,
                                    oSettingsDistance.Unit.Value,
                                    oSettingsDistance.Precision.Value,
                                    oSettingsDistance.Rounding.Value,
                                    oSettingsDistance.Sign.Value,
                                    True)

        FormatDistSettings = sString

    End Function

    ''' <summary>
    ''' Passes the angle together with nine direction settings (unit, precision, rounding, format,
    ''' direction, capitalization, sign, measurement type and bearing quadrant) to FormatDirection,
    ''' in that order.
    ''' </summary>
    Function FormatDirSettings(ByVal dDirection As Double) As String

        Dim sString As String
        Dim oSettingsDirection As AeccSettingsDirection

        oSettingsDirection = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.DirectionSettings

        sString = FormatDirection(dDirection,
                                    oSettingsDirection.Unit.Value,
                                    oSettingsDirection.Precision.Value,
                                    oSettingsDirection.Rounding.Value,
                                    oSettingsDirection.Format.Value,
                                    oSettingsDirection.Direction.Value,
                                    oSettingsDirection.Capitalization.Value,
                                    oSettingsDirection.Sign.Value,
                                    oSettingsDirection.MeasurementType.Value,
                                    oSettingsDirection.BearingQuadrant.Value)

        FormatDirSettings = sString


    End Function

    ''' <summary>
    ''' Elevations go through the same FormatDistance routine as distances, but with the alignment
    ''' elevation settings, so the two can differ in precision and rounding.
    ''' </summary>
    Function FormatElevSettings(ByVal dDis As Double) As String

        Dim sString As String
        Dim oSettingsElev As AeccSettingsElevation

        ' Accessing elevation settings at alignment level.
        oSettingsElev = DLLC3DDLLCommands.g_oAeccDb.Settings.AlignmentSettings.AmbientSettings.ElevationSettings

        sString = FormatDistance(dDis,
                                    oSettingsElev.Unit.Value,
                                    oSettingsElev.Precision.Value,
                                    oSettingsElev.Rounding.Value,
                                    oSettingsElev.Sign.Value,
                                    True)

        FormatElevSettings = sString

    End Function

    ''' <summary>
    ''' Removes viewports from the named layout by repeatedly making a viewport current and deleting
    ''' it.
    ''' </summary>
    Function excluiViewports(ByVal nome As String)
        ' Because of On Error Resume Next, an unknown layout name or a failed delete does not stop
        ' the function. The remaining steps still run and the caller gets no signal.
        On Error Resume Next
        Dim oApp As AcadApplication = acApp.AcadApplication
        Dim qtde, intVp, idx As Integer

        ' The entity count is taken before switching to the named layout. The loop below deletes
        ' qtde - 1 viewports, so a count of 3 gives two deletions and a count of 0 or 1 gives
        ' none.
        qtde = oApp.ActiveDocument.PaperSpace.Count

        oApp.ActiveDocument.ActiveLayout = oApp.ActiveDocument.Layouts.Item(nome)
        oApp.ActiveDocument.ActiveSpace = AcActiveSpace.acPaperSpace
        ' Unlocks the active layer so that the deletions below are not refused by a layer lock.
        oApp.ActiveDocument.ActiveLayer.Lock = False

        For intVp = 1 To qtde - 1
            ' Entering model space and returning to paper space makes a viewport current, which
            ' gives ActivePViewport something to delete on each pass.
            oApp.ActiveDocument.MSpace = True
            oApp.ActiveDocument.ActiveSpace = AcActiveSpace.acPaperSpace
            oApp.ActiveDocument.ActivePViewport.Delete()

        Next
    End Function


    ''' <summary>
    ''' For every sample line in the station range that has a section view, finds or creates a
    ''' layout and draws the sheet on it. The ByVal parameters that share names with module fields
    ''' hide those fields inside this function, so the fields are neither read nor changed here.
    ''' </summary>
    Function montaLayout(ByVal oCorridor As Autodesk.AECC.Interop.Roadway.AeccCorridor, ByVal oBaseline As Autodesk.AECC.Interop.Roadway.AeccBaseline, oSampleLineGroups As AeccSampleLineGroup, stationStart As Double, stationEnd As Double, sCodeName As String, ByVal linhaMatrizDireita As Integer, ByVal colunaMatrizDireita As Integer, ByVal linhaMatrizEsquerda As Integer, ByVal colunaMatrizEsquerda As Integer, ByVal controlaSecao As Integer, ByVal nomeTemplate As String, ByVal txtTrecho As String, ByVal txtTituloProjeto As String, ByVal txtPrefixo As String, ByVal qtdeSampleLines As Double) As Boolean

        Dim aptCentro(1) As Double
        ' The Double quotient is rounded to Integer, so 1000 / 3 gives 333. A qtdeSampleLines of 0
        ' makes the quotient infinite, and the conversion then raises an overflow.
        Dim intStations As Integer = (1000 / qtdeSampleLines)

        Dim centroInsertX As Object = 44
        Dim centroInsertY As Object = 30.5817

        Dim posBox03X As Object = 20.8264 ' LARGURA 55.2937   - A 11.8162 -- B 8.5

        Dim oSampleLines As AeccSampleLines
        oSampleLines = oSampleLineGroups.SampleLines
        Dim oSampleLine As AeccSampleLine

        Dim oAcadDocument As Object = acApp.AcadApplication.ActiveDocument

        Dim oCivilApp As Autodesk.AECC.Interop.UiLand.AeccApplication
        ' Gets the Civil 3D land UI application through a COM ProgID. Its ZoomWindow is used later
        ' to frame the section view in the active viewport.
        oCivilApp = DLLC3DDLLCommands.oApp.GetInterfaceObject("AeccXUiLand.AeccApplication.13.2")

        Dim oAeccDocument As Autodesk.AECC.Interop.UiLand.AeccDocument
        oAeccDocument = oCivilApp.ActiveDocument

        g_oSlopeStakeData.RemoveAll()

        Dim ptInsertBox3X, ptInsertBox3Y As Object
        Dim zoomMin, zoomMax As Object
        Dim pontoInsercao(2) As Double
        Dim LayoutWidth As Double = 297
        Dim LayoutHeight As Double = 210
        Dim dxf2(2) As Double
        Dim AptView(2) As Double
        Dim margemMin, margemMax As Object

        Dim scaleFactor As Double
        Dim escalaLayout As String
        Dim oPView As AcadPViewport
        Dim larguraSecao As Double
        Dim aptViewport(2) As Double

        Dim larguraTelaLayout As Double
        Dim alturaLayout As Double

        Dim maxnColumns As Integer
        Dim maxnColumns2 As Integer

        Dim count As Integer = 0

        'conta qtde de sampleLines
        Dim qtdeSL As Integer = oSampleLineGroups.SampleLines.Count

        Dim ponto01X As Double
        Dim ponto01Y As Double
        Dim ponto02X As Double
        Dim ponto02Y As Double
        Dim ponto03X As Double
        Dim ponto03Y As Double
        Dim ponto04X As Double
        Dim ponto04Y As Double
        Dim ponto05X As Double
        Dim ponto05Y As Double

        Dim ponto07X, ponto07Y As Double

        Dim XINSERTBOX3, YINSERTBOX3 As Object
        Dim xOrigemSecao, yOrigemSecao As Object

        Dim oLayoutFolha As AcadLayout
        Dim idx As Integer
        Dim cont As Integer = 0

        ' idx and cont both start at 0 and advance together for every sample line enumerated. They
        ' therefore always match the line's position, which is the row used in matrizPontoCota.
        For Each oSampleLine In oSampleLineGroups.SampleLines
            ' The range is inclusive, so lines exactly at stationStart or stationEnd are drawn.
            ' Lines outside it still pass through ProxSecao so that the row counters stay aligned.
            If oSampleLine.Station >= stationStart And oSampleLine.Station <= stationEnd Then

                ' MONTAR LAYOUT
                If oSampleLines.Item(0).SectionViews.Count > 0 Then oSampleLines.Item(0).SectionViews.Item(0).GetBoundingBox(ptInsertBox3X, ptInsertBox3Y)
                ' cont equals the position of oSampleLine, so this count belongs to the same line
                ' being processed.
                Dim qtdeSectionViews As Integer = oSampleLines.Item(cont).SectionViews.Count

                oSampleLine.GetBoundingBox(XINSERTBOX3, YINSERTBOX3)

                ' The x and y in columns 190 and 191 are the reference for every model space
                ' position computed below.
                xOrigemSecao = matrizPontoCota(idx, 190)
                yOrigemSecao = matrizPontoCota(idx, 191)

                ' A line with no section view jumps to ProxSecao, so no layout is created or
                ' changed for it.
                If qtdeSectionViews = 0 Then
                    GoTo ProxSecao
                Else
                    ' The section width is column 194 minus column 195. For example, 40 and -35
                    ' give 75, which falls in the 1:500 band below.
                    larguraSecao = matrizPontoCota(idx, 194) + (-1 * matrizPontoCota(idx, 195))

                    Dim layoutName As String

                    'PRIMEIRO LAYOUT COM SEÇÃO VOLTA
                    Dim existeLayout As Boolean = False
                    ' The layout search compares against both the bare line name and the prefixed
                    ' name, and it stops at the first match in layout order.
                    layoutName = oSampleLine.Name
                    ' A layout named after the sample line, bare or with the prefix as an earlier
                    ' run named it, is drawn on again under its own name.
                    For iLayout As Integer = 0 To oAcadDocument.Layouts.count() - 1
                        If oAcadDocument.Layouts(iLayout).Name = layoutName Or oAcadDocument.Layouts(iLayout).Name = txtPrefixo & "_" & layoutName Then
                            existeLayout = True
                            oLayoutFolha = oAcadDocument.Layouts(iLayout)
                            layoutName = oLayoutFolha.Name
                            Exit For
                        End If
                    Next

                    If existeLayout = False Then

                        ' Only newly created layouts get the prefix. A matched layout keeps its
                        ' own name, so a layout named without the prefix is reused under that bare
                        ' name.
                        layoutName = txtPrefixo & "_" & layoutName
                        oLayoutFolha = oAcadDocument.Layouts.Add(layoutName)
                    End If

                    '*********************
                    oAcadDocument.Layouts(layoutName).ConfigName = "DWF6 ePlot.pc3"
                    Dim canonicalMediaName As String = oAcadDocument.Layouts(layoutName).CanonicalMediaName
                    Dim configName As String = oAcadDocument.Layouts(layoutName).ConfigName

                    ' Any plot rotation of the sheet's layout other than 90 degrees is forced to 90
                    ' degrees, with a regen after each change.
                    If oLayoutFolha.PlotRotation = AcPlotRotation.ac0degrees Then
                        oLayoutFolha.PlotRotation = AcPlotRotation.ac90degrees
                        oAcadDocument.Regen(AcRegenType.acActiveViewport)
                    End If
                    If oLayoutFolha.PlotRotation = AcPlotRotation.ac180degrees Then
                        oLayoutFolha.PlotRotation = AcPlotRotation.ac90degrees
                        oAcadDocument.Regen(AcRegenType.acActiveViewport)
                    End If
                    If oLayoutFolha.PlotRotation = AcPlotRotation.ac270degrees Then
                        oLayoutFolha.PlotRotation = AcPlotRotation.ac90degrees
                        oAcadDocument.Regen(AcRegenType.acActiveViewport)
                    End If

                    ' The layout's document is activated before its viewports are cleared and its
                    ' paper space is drawn on.
                    oLayoutFolha.Document.Activate()

                    '<OBSERVAÇÃO>******************************************************************
                    '<Exclui Viewports do novo Layout. Isso se deve ao do acAllViewports que inclui
                    'também o Layout Modelo.
                    Call excluiViewports(layoutName)

                    ' The margins are read after the plot configuration and rotation are set,
                    ' since they depend on the layout's device and media. The upper-right y is
                    ' used as the horizontal shift and the lower-left x as the vertical shift.
                    oAcadDocument.Layouts(layoutName).GetPaperMargins(margemMin, margemMax)

                    Dim larguraSemMargem As Double = margemMax(1)
                    Dim larguraPapel As Double = margemMax(1)
                    Dim alturaSemMargem As Double = margemMin(0)
                    Dim alturaPapel As Double = margemMax(0)


                    Dim rotation As Double
                    Dim escalaBloco As Double


                    '1) Set coord da base do layout em relação ao (0,0) do espaço modelo
                    pontoInsercao(0) = ((LayoutWidth - 280) / 2) - larguraSemMargem
                    ' Centres a 280 by 201 frame on a 297 by 210 sheet and then subtracts the
                    ' margins. The x is (297 - 280) / 2 = 8.5 minus margemMax(1), so a margin of 5
                    ' gives 3.5. The y is 4.5 minus margemMin(0), so 2 gives 2.5.
                    pontoInsercao(1) = ((LayoutHeight - 201) / 2) - alturaSemMargem
                    pontoInsercao(2) = 0
                    rotation = 0
                    escalaBloco = 1

                    ' The template block goes into whichever space is active. nomeTemplate must
                    ' resolve to a block, because montaLayout has no error handler and a failed
                    ' insert ends it.
                    If oAcadDocument.ActiveSpace = AcActiveSpace.acModelSpace Then
                        oAcadDocument.ModelSpace.InsertBlock(
                                                        pontoInsercao,
                                                        nomeTemplate,
                                                        escalaBloco,
                                                        escalaBloco,
                                                        escalaBloco,
                                                        rotation
                                                       )

                    Else
                        oAcadDocument.PaperSpace.InsertBlock(
                                                        pontoInsercao,
                                                        nomeTemplate,
                                                        escalaBloco,
                                                        escalaBloco,
                                                        escalaBloco,
                                                        rotation
                                                        )

                    End If

                    oAcadDocument.Regen(AcRegenType.acActiveViewport)

                    'PONTOS PLAN04 ***********************************************************************
                    ponto01X = pontoInsercao(0) + 5
                    ' Every sheet anchor is a fixed offset from the insertion point, so anchors
                    ' move with the template. With an insertion point of (3.5, 2.5), ponto01 is
                    ' (8.5, 50.5).
                    ponto01Y = pontoInsercao(1) + 48
                    'PONTOS PLAN05 ***********************************************************************
                    ponto02X = pontoInsercao(0) + 55.2937
                    ponto02Y = pontoInsercao(1) + 11.8162
                    'PONTOS PLAN06 ***********************************************************************
                    ponto03X = pontoInsercao(0) + 55.2937
                    ponto03Y = pontoInsercao(1) + 8.5
                    'PONTOS PLAN07 *********************************************************************** 
                    ponto04X = pontoInsercao(0) + 141
                    ponto04Y = pontoInsercao(1) + 10
                    'PONTOS PLAN08 ***********************************************************************
                    ponto05X = pontoInsercao(0) + 211
                    ponto05Y = pontoInsercao(1) + 10
                    'PONTOS PLAN09 ***********************************************************************
                    ponto07X = pontoInsercao(0) + 259
                    ponto07Y = pontoInsercao(1) + 9.5

                    Dim scale(2) As Double

                    '2) Set coordenadas e dimensões na Tela do Layout (mm)
                    Dim oSectionView2 As Autodesk.AECC.Interop.Land.AeccSectionView
                    oSectionView2 = oSampleLine.SectionViews.Item(0)

                    oAcadDocument.ActiveSpace = AcActiveSpace.acPaperSpace

                    larguraTelaLayout = 270
                    alturaLayout = 140.5


                    ' The viewport centre is ponto01 plus half the viewport size, which puts its
                    ' lower-left corner at ponto01. From (8.5, 50.5) the centre is (143.5, 120.75)
                    ' for a 270 by 140.5 viewport.
                    aptViewport(0) = ponto01X + (larguraTelaLayout / 2)
                    aptViewport(1) = ponto01Y + (alturaLayout / 2)
                    aptViewport(2) = 0

                    oPView = oAcadDocument.PaperSpace.AddPViewport(aptViewport, larguraTelaLayout, alturaLayout)

                    scale(0) = 1
                    scale(1) = 1
                    scale(2) = 0
                    scale(2) = 1

                    ' The new viewport is switched on so that it can become the active model space
                    ' viewport in the next steps.
                    oPView.Display(True)

                    ' Entering model space makes the new viewport active, so the ActivePViewport
                    ' calls below act on it.
                    oAcadDocument.MSpace = True
                    oPView.Document.Activate()

                    '' Compute Scale
                    If larguraSecao <= 50 Then
                        scaleFactor = 5
                        escalaLayout = "1:200"
                    ElseIf larguraSecao > 50 And larguraSecao <= 120 Then
                        scaleFactor = 2
                        escalaLayout = "1:500"
                    ElseIf larguraSecao > 120 And larguraSecao <= 180 Then
                        scaleFactor = 1.3333333333333333
                        escalaLayout = "1:750"
                    ElseIf larguraSecao > 180 Then
                        scaleFactor = 1
                        escalaLayout = "1:1000"
                    End If

                    ' The bands pick a factor whose product with the scale label's denominator is
                    ' always 1000: 5 for widths up to 50, 2 above 50 up to 120, 1.333... above 120
                    ' up to 180, and 1 beyond. For example, a width of 75 gives 2 and 1:500.
                    oLayoutFolha.Document.Activate()
                    oAcadDocument.MSpace = True
                    ' The scale is set before the zoom and again after it. ZoomWindow changes the
                    ' viewport's scale, and the second assignment restores the chosen factor
                    ' around the zoomed centre.
                    oAcadDocument.ActivePViewport.CustomScale = scaleFactor

                    oAcadDocument.MSpace = True
                    oAcadDocument.Regen(AcRegenType.acAllViewports)

                    oAcadDocument.MSpace = True

                    oAcadDocument.ActiveSpace = AcActiveSpace.acPaperSpace

                    Dim oSectionView3 As AeccSectionView

                    oSectionView3 = oSampleLine.SectionViews.Item(0)
                    Dim yMin As Double = oSectionView3.ElevationMax
                    Dim yMax As Double = oSectionView3.ElevationMin

                    ' GetBoundingBox only supplies the two point arrays. Their x and y are then
                    ' replaced by stored values, so the window comes from matrizPontoCota and not
                    ' from the view's current extents.
                    oSectionView3.GetBoundingBox(zoomMin, zoomMax)

                    ' The window's x runs from column 190 plus column 203 plus column 195 to
                    ' column 192 minus column 203 plus column 194. With 1000, 5 and -35 for the
                    ' left edge, it starts at 970.
                    zoomMin(0) = matrizPontoCota(idx, 190) + matrizPontoCota(idx, 203) + matrizPontoCota(idx, 195)
                    zoomMin(1) = matrizPontoCota(idx, 191) + (matrizPontoCota(idx, 196) - matrizPontoCota(idx, 202))

                    zoomMax(0) = matrizPontoCota(idx, 192) - matrizPontoCota(idx, 203) + matrizPontoCota(idx, 194)
                    zoomMax(1) = matrizPontoCota(idx, 193) - (matrizPontoCota(idx, 201) - matrizPontoCota(idx, 197))

                    oCivilApp.ZoomWindow(zoomMin, zoomMax)

                    oAcadDocument.ActivePViewport.CustomScale = scaleFactor
                    ' Locking the display keeps later zooms or pans inside the viewport from
                    ' changing the scale just set.
                    oAcadDocument.ActivePViewport.DisplayLocked = True

                    Dim aptTable(2) As Double

                    oAcadDocument.ActiveSpace = AcActiveSpace.acPaperSpace
                    ' Leaving model space makes the tables and texts below go into the layout
                    ' itself rather than through the viewport.
                    oAcadDocument.MSpace = False

                    '##### AddTable
                    Dim nRows As Long
                    ' The first table has one table column per pair in the first group, as given
                    ' by column 198.
                    Dim nColumns As Long
                    Dim dRowHeight As Double
                    Dim dColWidth As Double

                    nRows = 4
                    nColumns = matrizPontoCota(idx, 198)
                    dRowHeight = 1
                    dColWidth = 36
                    aptTable(0) = pontoInsercao(0) + 42.5
                    aptTable(1) = pontoInsercao(1) + 44.5
                    aptTable(2) = 0

                    Dim otable01 As AcadTable = oAcadDocument.PaperSpace.AddTable(aptTable, nRows, nColumns, dRowHeight, dColWidth)
                    ' Removing the first of the four rows leaves three, one for each cell that a
                    ' loop pass fills.
                    otable01.DeleteRows(0, 1)

                    ' Scaling by 0.25 about the insertion point shrinks the 36-unit column width
                    ' to 9. Each pass then sets the row height to 2.25.
                    otable01.ScaleEntity(aptTable, 0.25)
                    oAcadDocument.Regen(AcRegenType.acActiveViewport)


                    Dim stationNum As Integer
                    stationNum = 1
                    Dim coluna, linha As Integer
                    linha = 0
                    coluna = 0
                    Dim colunaMatriz As Integer
                    colunaMatriz = 0

                    '######### VERIFICA QTDE
                    maxnColumns = matrizPontoCota(idx, 198) * 2
                    colunaMatriz = maxnColumns - 1

                    ' colunaMatriz advances by two per pass (the For step plus the increment at the end)
                    ' and reads the pair (colunaMatriz, colunaMatriz+1). With 3 in column 198, maxnColumns is 6
                    ' and the passes read (0,1), (2,3) and (4,5) into table columns 0 to 2.
                    For colunaMatriz = 0 To maxnColumns - 1
                        ' The loop covers twice the count in column 198, one offset and one
                        ' elevation per point. Each pass writes three cells: a running number, the
                        ' negated offset and the elevation. An offset of -12.5 with an elevation
                        ' of 103.2 gives "12.500" and "103.200".
                        coluna = 0
                        otable01.SetCellValue(coluna, linha, stationNum)
                        otable01.SetCellTextHeight(coluna, linha, 1.5)
                        otable01.SetCellTextStyle(coluna, linha, "ARIAL")
                        otable01.SetAlignment(coluna + 1, AcCellAlignment.acTopRight)
                        otable01.SetCellGridVisibility(coluna, linha, -1, False)
                        otable01.RowHeight = 2.25

                        coluna = coluna + 1
                        stationNum = stationNum + 1
                        otable01.SetCellValue(coluna, linha, Format(-1 * matrizPontoCota(idx, colunaMatriz), "#0.000"))
                        otable01.SetCellTextHeight(coluna, linha, 1.5)
                        otable01.SetCellTextStyle(coluna, linha, "ARIAL")
                        otable01.SetAlignment(coluna, AcCellAlignment.acTopRight)
                        otable01.SetCellGridVisibility(coluna, linha, -1, False)
                        otable01.RowHeight = 2.25

                        coluna = coluna + 1
                        otable01.SetCellValue(coluna, linha, Format(matrizPontoCota(idx, colunaMatriz + 1), "#0.000"))
                        otable01.SetCellTextHeight(coluna, linha, 1.5)
                        otable01.SetCellTextStyle(coluna, linha, "ARIAL")
                        otable01.SetCellGridVisibility(coluna, linha, -1, False)
                        otable01.RowHeight = 2.25

                        otable01.SetAlignment(coluna, AcCellAlignment.acTopRight)

                        linha = linha + 1
                        colunaMatriz = colunaMatriz + 1

                    Next
                    ' The last pass's running number is overwritten with 33, matching the "33"
                    ' leader label drawn for the group's final pair. With three pairs, the numbers
                    ' read 1, 2 and 33.
                    otable01.SetCellValue(0, linha - 1, 33)

                    oAcadDocument.Regen(AcRegenType.acActiveViewport)

                    '######## INSERE TEXTOS

                    aptTable(0) = pontoInsercao(0) + (42.5 - 2.5)
                    ' The station text sits 2.5 to the left of the first table's x and 18.5 above
                    ' the insertion point. It is centred on that point through its middle-centre
                    ' attachment.
                    aptTable(1) = pontoInsercao(1) + 18.5
                    aptTable(2) = 0
                    Dim oTexto01 As AcadMText

                    oTexto01 = oAcadDocument.PaperSpace.AddMText(aptTable, 33, "")
                    oTexto01.Height = 1.5
                    oTexto01.StyleName = "ARIAL"


                    '<Atribue a Descrição da estaca no Bloco do título>
                    oTexto01.TextString = oCorridor.Baselines.Item(0).Alignment.GetStationStringWithEquations(oSampleLine.Station)
                    ' The station string comes from the alignment of oCorridor's first baseline,
                    ' with station equations applied, and not from the oBaseline parameter.
                    oTexto01.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                    aptTable(0) = ponto02X
                    aptTable(1) = ponto02Y
                    aptTable(2) = 0
                    Dim oTexto02 As AcadMText
                    ' Columns 200 and 205 are printed with three decimals. Their middle-right
                    ' attachment aligns the right ends of both texts at x 55.2937 from the
                    ' insertion point.
                    oTexto02 = oAcadDocument.PaperSpace.AddMText(aptTable, 17, Format(matrizPontoCota(idx, 200), "#0.000"))
                    oTexto02.Height = 1.5
                    oTexto02.StyleName = "ARIAL"
                    oTexto02.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleRight


                    aptTable(0) = ponto03X
                    aptTable(1) = ponto03Y
                    aptTable(2) = 0
                    Dim oTexto03 As AcadMText
                    oTexto03 = oAcadDocument.PaperSpace.AddMText(aptTable, 17, Format(matrizPontoCota(idx, 205), "#0.000"))
                    oTexto03.Height = 1.5
                    oTexto03.StyleName = "ARIAL"
                    oTexto03.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleRight

                    '##### Coluna
                    aptTable(0) = ponto04X
                    aptTable(1) = ponto04Y
                    aptTable(2) = 0
                    Dim oTexto04 As AcadMText

                    ' The project title and trecho texts are placed verbatim with widths 70 and
                    ' 47.9643, both centred on their anchors.
                    oTexto04 = oAcadDocument.PaperSpace.AddMText(aptTable, 70, txtTituloProjeto)
                    oTexto04.Height = 1.5
                    oTexto04.StyleName = "ARIAL"
                    oTexto04.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                    aptTable(0) = ponto05X
                    aptTable(1) = ponto05Y
                    aptTable(2) = 0
                    Dim oTexto05 As AcadMText
                    oTexto05 = oAcadDocument.PaperSpace.AddMText(aptTable, 47.9643, txtTrecho)
                    oTexto05.Height = 1.5
                    oTexto05.StyleName = "ARIAL"
                    oTexto05.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                    aptTable(0) = ponto07X
                    aptTable(1) = ponto07Y
                    aptTable(2) = 0
                    Dim oTexto06 As AcadMText
                    ' The scale label is the string chosen with scaleFactor, so the printed ratio
                    ' always matches the viewport scale.
                    oTexto06 = oAcadDocument.PaperSpace.AddMText(aptTable, 16, escalaLayout)
                    oTexto06.Height = 2
                    oTexto06.StyleName = "ARIAL"
                    oTexto06.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter

                    aptTable(0) = 44
                    aptTable(1) = 20.5
                    aptTable(2) = 0


                    '##################################################################

                    '<Inicia Segunda Tabela com CODIGOS positivos do SectionView>

                    '##### AddTable
                    nRows = 4
                    ' The second table is sized by column 199 and built the same way as the first,
                    ' 11 units lower (33.5 instead of 44.5 above the insertion point).
                    nColumns = matrizPontoCota(idx, 199)
                    dRowHeight = 1
                    dColWidth = 36
                    aptTable(0) = pontoInsercao(0) + 42.5
                    aptTable(1) = pontoInsercao(1) + 33.5
                    aptTable(2) = 0

                    Dim otable02 As AcadTable = oAcadDocument.PaperSpace.AddTable(aptTable, nRows, nColumns, dRowHeight, dColWidth)
                    otable02.DeleteRows(0, 1)

                    otable02.ScaleEntity(aptTable, 0.25)

                    stationNum = 1
                    linha = 0
                    coluna = 0
                    colunaMatriz = 0

                    maxnColumns2 = matrizPontoCota(idx, 199) * 2
                    count = maxnColumns + 2

                    ' The second group starts two slots after the first. With 3 in column 198 its
                    ' pairs begin at index 8, and indices 6 and 7 are not read. colunaMatriz again
                    ' advances by two per pass.
                    For colunaMatriz = (matrizPontoCota(idx, 198) * 2) + 2 To maxnColumns2 + maxnColumns + 2 - 1

                        coluna = 0
                        otable02.SetCellValue(coluna, linha, stationNum)
                        otable02.SetCellTextHeight(coluna, linha, 1.5)
                        otable02.SetCellTextStyle(coluna, linha, "ARIAL")
                        otable02.SetAlignment(coluna + 1, AcCellAlignment.acTopRight)
                        otable02.SetCellGridVisibility(coluna, linha, -1, False)
                        otable02.RowHeight = 2.25

                        coluna = coluna + 1
                        stationNum = stationNum + 1
                        ' Unlike the first table, offsets in the second group are written with
                        ' their stored sign.
                        otable02.SetCellValue(coluna, linha, Format(matrizPontoCota(idx, colunaMatriz), "#0.000"))
                        otable02.SetCellTextHeight(coluna, linha, 1.5)
                        otable02.SetCellTextStyle(coluna, linha, "ARIAL")
                        otable02.SetAlignment(coluna, AcCellAlignment.acTopRight)
                        otable02.SetCellGridVisibility(coluna, linha, -1, False)
                        otable02.RowHeight = 2.25

                        colunaMatriz = colunaMatriz + 1
                        coluna = coluna + 1
                        otable02.SetCellValue(coluna, linha, Format(matrizPontoCota(idx, colunaMatriz), "#0.000"))
                        otable02.SetCellTextHeight(coluna, linha, 1.5)
                        otable02.SetCellTextStyle(coluna, linha, "ARIAL")
                        otable02.SetCellGridVisibility(coluna, linha, -1, False)
                        otable02.RowHeight = 2.25

                        otable02.SetAlignment(coluna, AcCellAlignment.acTopRight)

                        linha = linha + 1

                    Next
                    ' The same 33 replacement is applied to the second table's final running
                    ' number, matching the second group's last leader label.
                    otable02.SetCellValue(0, linha - 1, 33)

                    '######## Insere linhas de Leader
                    Dim idxsl As Integer = cont
                    Dim colunaFinal, numeroLeader As Integer
                    Dim offsetPonto, cotaPonto As Object
                    Dim leaderIniDer, leaderIniLeft, leaderFimDer, leaderFimLeft As Boolean
                    Dim comprimentoLeader As Integer
                    Dim raioLeader As Double
                    Dim elevacaoMaxima, elevacaoMinima As Double
                    Dim pontoLeaderIni, pontoLeaderFim As Object
                    Dim cantoMinSecao, cantoMaxSecao As Object
                    Dim centroCirculo, posicaoTexto As Object
                    Dim lineLeader As AcadLine
                    Dim oCirculoLeader As AcadCircle
                    Dim oTextoLeader As AcadMText

                    leaderIniDer = False
                    leaderIniLeft = False
                    leaderFimDer = False
                    leaderFimLeft = False


                    comprimentoLeader = 5
                    raioLeader = 0.5

                    colunaFinal = (matrizPontoCota(idx, 198) * 2)
                    numeroLeader = 1

                    ' The first leader loop reads the pairs of the first group, indices 0 to twice
                    ' column 198 minus 1. The in-loop increment moves colunaMatriz two steps per
                    ' pass.
                    For colunaMatriz = 0 To (colunaFinal) - 1

                        ' The four flags form a cycle that gives leader lengths of 2, -5, 5 and
                        ' -2, then repeats, so markers alternate above and below their points. The
                        ' flags are not reset between the two loops, so with three pairs in the
                        ' first group the second group starts at -2.
                        If Not leaderIniDer And Not leaderIniLeft And Not leaderFimDer And Not leaderFimLeft Then
                            leaderIniDer = True
                            comprimentoLeader = 2
                        ElseIf leaderIniDer And Not leaderIniLeft And Not leaderFimDer And Not leaderFimLeft Then
                            leaderFimLeft = True
                            comprimentoLeader = -5
                        ElseIf leaderIniDer And Not leaderIniLeft And Not leaderFimDer And leaderFimLeft Then
                            leaderIniLeft = True
                            comprimentoLeader = 5
                        ElseIf leaderIniDer And leaderIniLeft And Not leaderFimDer And leaderFimLeft Then
                            leaderIniDer = False
                            leaderIniLeft = False
                            leaderFimLeft = False
                            leaderFimDer = False

                            comprimentoLeader = -2
                        End If
                        xOrigemSecao = Nothing
                        yOrigemSecao = Nothing
                        offsetPonto = matrizPontoCota(idxsl, colunaMatriz)
                        colunaMatriz = colunaMatriz + 1
                        cotaPonto = matrizPontoCota(idxsl, colunaMatriz)

                        ' The section view's minimum elevation is the vertical datum: each point
                        ' is drawn at its elevation minus this value, measured up from the y in
                        ' column 191.
                        elevacaoMinima = oSampleLines.Item(cont).SectionViews.Item(0).ElevationMin
                        elevacaoMaxima = oSampleLines.Item(cont).SectionViews.Item(0).ElevationMax

                        oSampleLine.SectionViews.Item(0).GetBoundingBox(cantoMinSecao, cantoMaxSecao)
                        ' These bounding-box calls only provide point arrays. Every coordinate
                        ' used is overwritten below.
                        oSampleLine.SectionViews.Item(0).GetBoundingBox(pontoLeaderIni, pontoLeaderFim)

                        cantoMinSecao(0) = matrizPontoCota(idx, 190)
                        cantoMinSecao(1) = matrizPontoCota(idx, 191)
                        cantoMaxSecao(0) = matrizPontoCota(idx, 192)
                        cantoMaxSecao(1) = matrizPontoCota(idx, 193)

                        ' The first group's x origin is column 190 minus column 204. With 1000 and
                        ' 30, an offset of -12.5 puts the leader at x 957.5.
                        xOrigemSecao = matrizPontoCota(idx, 190) + (-1 * matrizPontoCota(idx, 204))
                        yOrigemSecao = matrizPontoCota(idx, 191)

                        pontoLeaderIni(0) = xOrigemSecao + offsetPonto
                        ' The elevation is placed relative to the section view's minimum elevation
                        ' and added to the y in column 191. With column 191 at 500, ElevationMin
                        ' at 100 and an elevation of 103.2, the leader starts at 503.2 and, with
                        ' comprimentoLeader 2, ends at 505.2.
                        pontoLeaderIni(1) = yOrigemSecao + (cotaPonto - elevacaoMinima)
                        pontoLeaderIni(2) = 0

                        pontoLeaderFim(0) = xOrigemSecao + offsetPonto
                        pontoLeaderFim(1) = yOrigemSecao + (cotaPonto - elevacaoMinima) + comprimentoLeader
                        pontoLeaderFim(2) = 0

                        ' The leader line, circle and label go into model space, so they appear
                        ' through the locked viewport at the sheet's scale.
                        lineLeader = oAcadDocument.ModelSpace.AddLine(pontoLeaderIni, pontoLeaderFim)

                        oSampleLine.SectionViews.Item(0).GetBoundingBox(centroCirculo, posicaoTexto)

                        centroCirculo(0) = xOrigemSecao + offsetPonto
                        centroCirculo(1) = yOrigemSecao + (cotaPonto - elevacaoMinima) + comprimentoLeader
                        centroCirculo(2) = 0
                        ' The circle of radius raioLeader (0.5) is centred 0.5 past the leader end
                        ' in the leader's direction, so it touches the line end. An end at 505.2
                        ' puts the centre at 505.7.
                        If comprimentoLeader > 0 Then
                            centroCirculo(1) = pontoLeaderFim(1) + 0.5
                        Else
                            centroCirculo(1) = pontoLeaderFim(1) - 0.5
                        End If

                        oCirculoLeader = oAcadDocument.ModelSpace.AddCircle(centroCirculo, raioLeader)

                        posicaoTexto(0) = xOrigemSecao + offsetPonto
                        posicaoTexto(1) = yOrigemSecao + (cotaPonto - elevacaoMinima) + comprimentoLeader
                        posicaoTexto(2) = 0

                        ' The label point is 0.25 left of and 0.25 above the circle centre in both
                        ' directions. Middle-centre attachment then centres the number there.
                        posicaoTexto(0) = centroCirculo(0) - 0.25
                        If comprimentoLeader > 0 Then
                            posicaoTexto(1) = centroCirculo(1) + 0.25
                        Else
                            posicaoTexto(1) = centroCirculo(1) + 0.25
                        End If

                        ' After the in-loop increment, colunaMatriz is the elevation index of the pair,
                        ' so colunaFinal - 1 is reached only on the final pair, which is
                        ' labelled 33. The other pairs are numbered 1, 2, 3 in order.
                        If colunaMatriz = (colunaFinal) - 1 Then
                            oTextoLeader = oAcadDocument.ModelSpace.AddMText(posicaoTexto, 0.5, "33")
                        Else
                            oTextoLeader = oAcadDocument.ModelSpace.AddMText(posicaoTexto, 0.5, numeroLeader)
                            numeroLeader = numeroLeader + 1
                        End If

                        oTextoLeader.Height = 0.5
                        oTextoLeader.StyleName = "ARIAL"
                        oTextoLeader.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter
                    Next

                    ' The second group ends at twice column 198 plus 2 plus twice column 199. With
                    ' 3 and 2, that is 12, so the loop reads pairs (8,9) and (10,11), and the
                    ' second pair is labelled 33.
                    colunaFinal = (matrizPontoCota(idx, 198) * 2) + 2 + (matrizPontoCota(idx, 199) * 2)

                    numeroLeader = 1
                    For colunaMatriz = ((matrizPontoCota(idx, 198) * 2) + 2) To (colunaFinal) - 1
                        ' Clearing the variants before each pass makes the following
                        ' GetBoundingBox calls supply fresh arrays, so the points already handed
                        ' to the previous line and circle are not written into.
                        pontoLeaderIni = Nothing
                        pontoLeaderFim = Nothing
                        offsetPonto = Nothing
                        cotaPonto = Nothing
                        cantoMinSecao = Nothing
                        cantoMaxSecao = Nothing
                        centroCirculo = Nothing
                        posicaoTexto = Nothing

                        If Not leaderIniDer And Not leaderIniLeft And Not leaderFimDer And Not leaderFimLeft Then
                            leaderIniDer = True
                            comprimentoLeader = 2
                        ElseIf leaderIniDer And Not leaderIniLeft And Not leaderFimDer And Not leaderFimLeft Then
                            leaderFimLeft = True
                            comprimentoLeader = -5
                        ElseIf leaderIniDer And Not leaderIniLeft And Not leaderFimDer And leaderFimLeft Then
                            leaderIniLeft = True
                            comprimentoLeader = 5
                        ElseIf leaderIniDer And leaderIniLeft And Not leaderFimDer And leaderFimLeft Then
                            leaderIniDer = False
                            leaderIniLeft = False
                            leaderFimLeft = False
                            leaderFimDer = False

                            comprimentoLeader = -2
                        End If

                        xOrigemSecao = Nothing
                        yOrigemSecao = Nothing
                        offsetPonto = matrizPontoCota(idxsl, colunaMatriz)
                        colunaMatriz = colunaMatriz + 1
                        cotaPonto = matrizPontoCota(idxsl, colunaMatriz)

                        elevacaoMinima = oSampleLines.Item(cont).SectionViews.Item(0).ElevationMin
                        elevacaoMaxima = oSampleLines.Item(cont).SectionViews.Item(0).ElevationMax

                        oSampleLine.SectionViews.Item(0).GetBoundingBox(cantoMinSecao, cantoMaxSecao)

                        cantoMinSecao(0) = matrizPontoCota(idx, 190)
                        cantoMinSecao(1) = matrizPontoCota(idx, 191)
                        cantoMaxSecao(0) = matrizPontoCota(idx, 192)
                        cantoMaxSecao(1) = matrizPontoCota(idx, 193)

                        ' The second group is measured from the right: its x origin is column 192
                        ' minus column 203. With 1100 and 5, an offset of 10 puts the leader at x
                        ' 1105.
                        xOrigemSecao = (matrizPontoCota(idx, 192) - matrizPontoCota(idx, 203))
                        yOrigemSecao = (matrizPontoCota(idx, 191))

                        oSampleLine.SectionViews.Item(0).GetBoundingBox(pontoLeaderIni, pontoLeaderFim)

                        pontoLeaderIni(0) = xOrigemSecao + offsetPonto
                        pontoLeaderIni(1) = yOrigemSecao + (cotaPonto - elevacaoMinima)
                        pontoLeaderIni(2) = 0

                        pontoLeaderFim(0) = xOrigemSecao + offsetPonto
                        pontoLeaderFim(1) = yOrigemSecao + (cotaPonto - elevacaoMinima) + comprimentoLeader
                        pontoLeaderFim(2) = 0

                        lineLeader = oAcadDocument.ModelSpace.AddLine(pontoLeaderIni, pontoLeaderFim)

                        oSampleLine.SectionViews.Item(0).GetBoundingBox(centroCirculo, posicaoTexto)

                        centroCirculo(0) = xOrigemSecao + offsetPonto
                        centroCirculo(1) = yOrigemSecao + (cotaPonto - elevacaoMinima) + comprimentoLeader
                        centroCirculo(2) = 0
                        If comprimentoLeader > 0 Then
                            centroCirculo(1) = pontoLeaderFim(1) + 0.5
                        Else
                            centroCirculo(1) = pontoLeaderFim(1) - 0.5
                        End If

                        oCirculoLeader = oAcadDocument.ModelSpace.AddCircle(centroCirculo, raioLeader)

                        posicaoTexto(0) = xOrigemSecao + offsetPonto
                        posicaoTexto(1) = yOrigemSecao + (cotaPonto - elevacaoMinima) + comprimentoLeader
                        posicaoTexto(2) = 0

                        posicaoTexto(0) = centroCirculo(0) - 0.25
                        If comprimentoLeader > 0 Then
                            posicaoTexto(1) = centroCirculo(1) + 0.25
                        Else
                            posicaoTexto(1) = centroCirculo(1) + 0.25
                        End If

                        If colunaMatriz = (colunaFinal) - 1 Then
                            oTextoLeader = oAcadDocument.ModelSpace.AddMText(posicaoTexto, 0.5, "33")
                        Else
                            oTextoLeader = oAcadDocument.ModelSpace.AddMText(posicaoTexto, 0.5, numeroLeader)
                            numeroLeader = numeroLeader + 1
                        End If
                        oTextoLeader.Height = 0.5
                        oTextoLeader.StyleName = "ARIAL"
                        oTextoLeader.AttachmentPoint = AcAttachmentPoint.acAttachmentPointMiddleCenter
                    Next

                    ' One regeneration after both leader groups shows the new model space objects
                    ' in the viewport.
                    oAcadDocument.Regen(AcRegenType.acActiveViewport)


                End If

            End If
' Every sample line reaches this label, including lines outside the range and lines skipped
' without a section view, so idx and cont always advance.
ProxSecao:
            idx = idx + 1
            cont = cont + 1
        Next
        count = count + 1

    End Function

    ''' <summary>
    ''' Returns the slope between two offset and elevation points as a percentage when it is gentle,
    ''' or as a "1:" ratio otherwise.
    ''' </summary>
    Private Function GetSlopeData(ByVal curOff As Double, ByVal lastOff As Double, ByVal curElev As Double, ByVal lastElev As Double) As String
        Dim slopeStr As String
        Dim rise As Double
        Dim run As Double
        Dim slope As Double

        ' The run is unsigned and the rise keeps its sign, so the result is positive when the
        ' current point is higher.
        run = Math.Abs(curOff - lastOff)
        rise = curElev - lastElev

        ' Equal offsets return "0.00" instead of dividing by zero.
        If run = 0 Then
            GetSlopeData = Format(0, "0.00")
            Exit Function
        End If

        slope = rise / run
        ' A slope with magnitude 0.1 or less uses the named percent format, so a rise of 0.5 over
        ' a run of 10 gives "5.00%".
        If Math.Abs(slope) <= 0.1 Then
            slopeStr = Format(slope, "percent")
        Else
            ' Steeper slopes print the ratio itself after "1:". A rise of 3 over 2 gives "1:1.50",
            ' and a drop gives a minus sign, as in "1:-1.50".
            slopeStr = "1:" & Format(slope, "0.00")
        End If

        GetSlopeData = slopeStr

    End Function

    ''' <summary>
    ''' Returns a three-element array: a cut or fill height, the horizontal distance, and the slope
    ''' text between the last two points.
    ''' </summary>
    Private Function GetEndColumInfo(ByVal last2Off As Double, ByVal last2Elev As Double, ByVal lastOff As Double, ByVal lastElev As Double)
        Dim slopeData(2)
        Dim desnivel As Double

        ' A negative change in elevation gives "F" with the absolute value, anything else gives
        ' "C". Going from 100 to 98.5 gives "F1.50", and no change gives "C0.00".
        desnivel = lastElev - last2Elev
        If desnivel < 0 Then
            slopeData(0) = "F" + Format(Math.Abs(desnivel), "0.00")
        Else
            slopeData(0) = "C" + Format(desnivel, "0.00")
        End If

        ' The horizontal distance is unsigned. For example, offsets 6 and 10 give "@4.00", and
        ' with elevations 100 and 98.5 the slope text is "1:0.38".
        slopeData(1) = "@" + Format(Math.Abs(lastOff - last2Off), "0.00")
        ' The points are passed in reverse order, so the slope's rise is last2Elev minus lastElev,
        ' the opposite sign of desnivel.
        slopeData(2) = GetSlopeData(last2Off, lastOff, last2Elev, lastElev)

        GetEndColumInfo = slopeData

    End Function
End Module

End Namespace

' Builds a modal dialog in the AutoCAD editor where the user picks combinations of corridor,
' alignment, sample line group and link code, and then writes a per-station table of offsets,
' elevations and slopes for each combination to an HTML report. That report is converted to the
' chosen file type and opened. CanOpen first loads the drawing's corridors into the nested
' m_Corridors tree (corridors, baselines keyed by alignment name, sample line groups, link codes)
' and refuses to open the form when any level is empty. The cascading combo boxes read that tree,
' and each list view row names entries in it. On Create, each row runs
' NSTabela_ExtractData.ExtractData, whose shared results AppendSingleTable lays into the
' dadosFinais grid and montaTabelaFinal renders as table rows. The station helpers format
' chainages as index+remainder, using the current culture's decimal separator.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports ReportsCommon
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AECC.Interop.Land
Imports System.Web.UI
Imports SelveZa.NSTabela_ExtractData
Imports System.Globalization

Partial Friend Class ReportForm_NotasServico

    ''' <summary>
    ''' Read once, when the class is first used, and shared by all instances. formataEstacaExibe,
    ''' pegaInteiro and verificaFormatacao split strings made by ToString and Format in the same
    ''' current culture, so a comma culture is split on "," consistently.
    ''' </summary>
    Public Shared Ponto As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

    ''' <summary>
    ''' Grid of report cells: one row per section, columns per link block. AppendSingleTable
    ''' rebuilds it for each list row and montaTabelaFinal reads it right afterwards, so it only
    ''' holds the latest table.
    ''' </summary>
    Private dadosFinais(,) As String

    ''' <summary>
    ''' Progress steps handed to ExtractData for each list row. Together with the two steps in
    ''' WriteHtmlReport and the one in AppendReport, this makes the 33 steps per row that NSTabela
    ''' sets as the maximum.
    ''' </summary>
    Const EXTRACT_STEPS As Integer = 30

    ''' <summary>
    ''' Root of the selection tree, keyed and sorted by corridor name. Each CCorridor holds
    ''' baselines keyed by alignment name, each with sample line groups and link codes keyed by
    ''' name. CanOpen fills it before the form loads, and the combos, list rows and report lookups
    ''' all index into it by these names.
    ''' </summary>
    Private m_Corridors As New SortedDictionary(Of String, CCorridor)

    ''' <summary>
    ''' Wrappers created in InitReportSettings around the form's designer controls.
    ''' ctlCorridorListView stores, per row, the corridor, alignment, group, code and station range
    ''' that the report reads back.
    ''' </summary>
    Private ctlCorridorListView As CtrlCorridorListView
    Private ctlStartStation As CtrlStationTextBox
    Private ctlEndStation As CtrlStationTextBox
    Private ctlProgressBar As CtrlProgressBar
    Private ctlSaveReport As CtrlSaveReportFile
    Private ctlWidthEditBox As CtrlDistanceTextBox
    Private ctlThicknessEditBox As CtrlDistanceTextBox

    ''' <summary>
    ''' Entry point: shows the form modally in the host application only when CanOpen found
    ''' something to report on; otherwise CanOpen has already shown the reason.
    ''' </summary>
    Public Shared Sub Run()
        Dim frm As New ReportForm_NotasServico

        If frm.CanOpen Then
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frm)
        End If

    End Sub

    ''' <summary>
    ''' Fills m_Corridors and sums, over the corridors it examines, the baselines, sample line
    ''' groups, sample lines and link codes found. The first empty total picks the message, checked
    ''' in the order alignments, groups, link codes, sample lines, and any exception while scanning
    ''' is reported as no corridors. Example: one corridor with two baselines but no sample line
    ''' groups gives iResultAlignment 2 and iResultSampleLineGroup 0, so the no-group message shows
    ''' and False is returned.
    ''' </summary>
    Private Function CanOpen() As Boolean
        Dim bNoCorridor As Boolean = False
        Dim iResultLinkCodesGroup As Integer = 0
        Dim iResultSampleLine As Integer = 0
        Dim iResultSampleLineGroup As Integer = 0
        Dim iResultAlignment As Integer = 0

        Try
            ' The GoTo skips the scan so that the no-corridor message is shown.
            If ReportApplication.AeccXRoadwayDocument.Corridors.Count < 1 Then
                bNoCorridor = True
                GoTo ExitTag
            End If

            ' Cleared so that a repeated CanOpen does not keep corridors from an earlier scan.
            m_Corridors.Clear()

            Dim items As AeccCorridors = ReportApplication.AeccXRoadwayDocument.Corridors
            Dim oCorridor As IAeccCorridor
            For Each oCorridor In items
                ' Only the first corridor of a given name is examined, and only if
                ' ReportUtilities.IsCorridorInLayout accepts it.
                If Not m_Corridors.ContainsKey(oCorridor.Name) AndAlso ReportUtilities.IsCorridorInLayout(oCorridor) Then
                    Dim oCorridorInfo As New CCorridor

                    Dim iResultAlignmentTemp As Integer = 0
                    Dim iResultSampleLineGroupTemp As Integer = 0
                    Dim iResultSampleLineTemp As Integer = 0
                    Dim iResultLinkCodesGroupTemp As Integer = 0

                    ' The corridor is added only when at least one of its baselines has a sample
                    ' line group, yet its counts are added to the totals below either way.
                    If buildCorridorInfo(oCorridor, oCorridorInfo, iResultAlignmentTemp, iResultSampleLineGroupTemp, iResultSampleLineTemp, iResultLinkCodesGroupTemp) Then
                        m_Corridors.Add(oCorridor.Name, oCorridorInfo)
                    End If

                    iResultAlignment += iResultAlignmentTemp
                    iResultSampleLineGroup += iResultSampleLineGroupTemp
                    iResultSampleLine += iResultSampleLineTemp
                    iResultLinkCodesGroup += iResultLinkCodesGroupTemp
                End If
            Next
        Catch ex As Exception
            bNoCorridor = True
        End Try

ExitTag:

        If bNoCorridor Then
            ReportUtilities.ACADMsgBox(String.Format(My.Resources.LocalizedStrings.Msg_No_Corridors_In_Drawing, ReportApplication.AeccXDocument.Name))
        ElseIf iResultAlignment < 1 Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoAlignment)
        ElseIf iResultSampleLineGroup < 1 Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoLineGrp)
        ElseIf iResultLinkCodesGroup < 1 Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoLine)
        ElseIf iResultSampleLine < 1 Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoSampleLine)
        Else
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Fills the corridor combo in key order. Selecting index 0 raises
    ''' Combo_Corridor_SelectedIndexChanged, which cascades through the alignment, group and link
    ''' combos before the button images are set.
    ''' </summary>
    Private Sub ReportForm_NotasServico_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sCorridorName As String
        For Each sCorridorName In m_Corridors.Keys
            Combo_Corridor.Items.Add(sCorridorName)
        Next

        If m_Corridors.Count > 0 Then Combo_Corridor.SelectedIndex = 0

        Dim oBitmap As Bitmap = My.Resources.PickEntityBmp
        ' White pixels of each resource bitmap become transparent so the icon blends with the
        ' button face.
        oBitmap.MakeTransparent(System.Drawing.Color.White)
        Button_SelectCorridor.Image = oBitmap
        Button_SelectCorridor.ImageAlign = ContentAlignment.MiddleCenter

        oBitmap = My.Resources.AddButton
        oBitmap.MakeTransparent(System.Drawing.Color.White)
        Button_AddLink.Image = oBitmap
        Button_AddLink.ImageAlign = ContentAlignment.MiddleCenter

        oBitmap = My.Resources.Delete
        oBitmap.MakeTransparent(System.Drawing.Color.White)
        Button_Delete.Image = oBitmap
        Button_Delete.ImageAlign = ContentAlignment.MiddleCenter

        ' Creates the control wrappers, which must exist before any button handler uses
        ' ctlCorridorListView or ctlProgressBar.
        InitReportSettings()
    End Sub

    Private Sub InitReportSettings()
        Me.ctlProgressBar = New CtrlProgressBar
        Me.ctlProgressBar.Initialize(Me.ProgressBar_Creating, Me.GroupBox_Progress)
        Me.ctlStartStation = New CtrlStationTextBox
        Me.ctlStartStation.Initialize(Me.TextBox_StartStation)
        Me.ctlEndStation = New CtrlStationTextBox
        Me.ctlEndStation.Initialize(Me.TextBox_EndStation)
        Me.ctlCorridorListView = New CtrlCorridorListView
        ' The list view wrapper receives the two station wrappers created just above, so those
        ' must be initialised first.
        Me.ctlCorridorListView.Initialize(Me.ListView_Corridors, Me.ctlStartStation, Me.ctlEndStation)
        Me.ctlSaveReport = New CtrlSaveReportFile(Me.TextBox_SaveReport, Me.Button_Save)
        Me.ctlWidthEditBox = New CtrlDistanceTextBox
        Me.ctlThicknessEditBox = New CtrlDistanceTextBox
    End Sub

    ''' <summary>
    ''' baseLineCount is overwritten with the corridor's baseline count, while the other three ByRef
    ''' counters are added to, so callers must pass them in at zero. Baselines are keyed by
    ''' alignment name, so a later baseline on an alignment of the same name is ignored and its
    ''' counts are not added. Returns True when at least one baseline was kept.
    ''' </summary>
    Private Function buildCorridorInfo(ByRef oCorridor As IAeccCorridor, ByRef oCorridorInfo As CCorridor, ByRef baseLineCount As Integer, ByRef samplelineGroupCount As Integer, ByRef samplelineCount As Integer, ByRef linkCodesGroupCount As Integer) As Boolean
        oCorridorInfo.mObject = oCorridor

        oCorridorInfo.mBaselines.Clear()
        baseLineCount = oCorridor.Baselines.Count

        Dim oBaseline As IAeccBaseline
        For Each oBaseline In oCorridor.Baselines
            If Not oCorridorInfo.mBaselines.ContainsKey(oBaseline.Alignment.Name) Then
                Dim oBaselineInfo As New CBaseline

                Dim iResultSampleLineGroup As Integer = 0
                Dim iResultSampleLine As Integer = 0
                Dim iResultLinkCodesGroup As Integer = 0

                ' A baseline is kept only when its alignment has a sample line group; its sample
                ' line and link code counts are summed regardless.
                If buildBaselineInfo(oBaseline, oBaselineInfo, iResultSampleLineGroup, iResultSampleLine, iResultLinkCodesGroup) Then
                    oCorridorInfo.mBaselines.Add(oBaseline.Alignment.Name, oBaselineInfo)
                End If

                samplelineGroupCount += iResultSampleLineGroup
                samplelineCount += iResultSampleLine
                linkCodesGroupCount += iResultLinkCodesGroup
            End If
        Next

        Return (oCorridorInfo.mBaselines.Count > 0)
    End Function

    ''' <summary>
    ''' Fills one CBaseline. samplelineGroupCount is set to the alignment's raw group count,
    ''' samplelineCount is added to for each distinct group name, and linkCodesGroupCount is set to
    ''' the number of distinct codes. Returns True when at least one group was kept.
    ''' </summary>
    Private Function buildBaselineInfo(ByRef oBaseline As IAeccBaseline, ByRef oBaselineInfo As CBaseline, ByRef samplelineGroupCount As Integer, ByRef samplelineCount As Integer, ByRef linkCodesGroupCount As Integer) As Boolean
        oBaselineInfo.mObject = oBaseline

        oBaselineInfo.mSampleLineGroups.Clear()
        samplelineGroupCount = oBaseline.Alignment.SampleLineGroups.Count

        Dim oSampleLineGroup As AeccSampleLineGroup
        For Each oSampleLineGroup In oBaseline.Alignment.SampleLineGroups
            ' Groups are keyed by name. A second group of the same name is ignored.
            If Not oBaselineInfo.mSampleLineGroups.ContainsKey(oSampleLineGroup.Name) Then
                Dim oSampleLineGroupInfo As New CSampleLineGroup
                oSampleLineGroupInfo.mObject = oSampleLineGroup
                oBaselineInfo.mSampleLineGroups.Add(oSampleLineGroup.Name, oSampleLineGroupInfo)

                samplelineCount += oSampleLineGroup.SampleLines.Count
            End If
        Next

        ' Every link code of the corridor. FilterLinkCode drops those no sample line reaches when
        ' the baseline is first shown.
        oBaselineInfo.mLinkCodesGroups.Clear()
        oBaselineInfo.mIsLinkCodesFiltered = False
        Dim sCodeName As String
        ' Codes come from the corridor, so every baseline of one corridor starts with the same
        ' list; a name returned twice is added once.
        For Each sCodeName In oBaseline.Corridor.GetLinkCodes()
            If Not oBaselineInfo.mLinkCodesGroups.ContainsKey(sCodeName) Then
                Dim oLinkCodes As New CLinkCodes
                oLinkCodes.mCodeName = sCodeName
                oBaselineInfo.mLinkCodesGroups.Add(sCodeName, oLinkCodes)
            End If
        Next
        linkCodesGroupCount = oBaselineInfo.mLinkCodesGroups.Count

        Return (oBaselineInfo.mSampleLineGroups.Count > 0)
    End Function

    ''' <summary>
    ''' For each selected row, clears the mAdded flag of its link code in m_Corridors so that
    ''' Button_AddLink_Click accepts that code again, then removes the row.
    ''' </summary>
    Private Sub Button_Delete_Click() Handles Button_Delete.click
        If ListView_Corridors.SelectedItems.Count >= 1 Then
            Dim oListItem As ListViewItem
            For Each oListItem In Me.ctlCorridorListView.WinListView.SelectedItems
                Me.m_Corridors(oListItem.Text).mBaselines(Me.ctlCorridorListView.AlignmentName(oListItem)).mLinkCodesGroups(Me.ctlCorridorListView.ListCode(oListItem)).mAdded = False

                oListItem.Remove()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds a row for the selected corridor, alignment, sample line group and link code. mAdded
    ''' belongs to a baseline's link code, so one code can be listed once per corridor and alignment
    ''' even when a different group is chosen; a second attempt shows the already-added message.
    ''' </summary>
    Private Sub Button_AddLink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_AddLink.Click
        ' There is nothing to add when the group or link combo is empty, which is how the cascade
        ' handlers leave them for a baseline without groups or codes.
        If Combo_LineGroup.Items.Count = 0 Or Combo_Link.Items.Count = 0 Then Exit Sub

        Dim oSampleLineGroup As AeccSampleLineGroup
        oSampleLineGroup = (FindSampleLineGroupInfo(Combo_Corridor.SelectedItem.ToString, Combo_Align.SelectedItem.ToString, Combo_LineGroup.SelectedItem.ToString)).mObject

        Dim oLinkCodes As CLinkCodes
        oLinkCodes = FindLinkCodesInfo(Combo_Corridor.SelectedItem.ToString, Combo_Align.SelectedItem.ToString, Combo_Link.SelectedItem.ToString)

        Dim sCodeName As String
        sCodeName = oLinkCodes.mCodeName

        If (Not oLinkCodes.mAdded) Then
            Me.ctlCorridorListView.AddListItem(oSampleLineGroup, Combo_Corridor.SelectedItem.ToString, Combo_Align.SelectedItem.ToString, Combo_Link.SelectedItem.ToString)
            oLinkCodes.mAdded = True
        Else
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_Added)
        End If

    End Sub

    ''' <summary>
    ''' Looks up the group by corridor, alignment and group name. A missing key at any level raises
    ''' in the dictionary indexer and is caught, giving Nothing.
    ''' </summary>
    Private Function FindSampleLineGroupInfo(ByVal sCorridor As String, ByVal sAlignment As String, ByVal sSampleLineGroupName As String) As CSampleLineGroup
        Try
            Return m_Corridors.Item(sCorridor).mBaselines.Item(sAlignment).mSampleLineGroups(sSampleLineGroupName)
        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Same lookup for a baseline's link code, giving Nothing when any name is missing, including a
    ''' code FilterLinkCode removed.
    ''' </summary>
    Private Function FindLinkCodesInfo(ByVal sCorridor As String, ByVal sAlignment As String, ByVal sCodeName As String) As CLinkCodes
        Try
            Return m_Corridors.Item(sCorridor).mBaselines.Item(sAlignment).mLinkCodesGroups(sCodeName)
        Catch
        End Try

        Return Nothing
    End Function


    Private Sub Combo_LineGroup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_LineGroup.SelectedIndexChanged
        If Combo_LineGroup.Items.Count = 0 OrElse Combo_LineGroup.SelectedIndex < 0 Then
            Exit Sub
        End If

        Dim oSampleLineGroup As CSampleLineGroup
        oSampleLineGroup = FindSampleLineGroupInfo(Combo_Corridor.SelectedItem.ToString, Combo_Align.SelectedItem.ToString, Combo_LineGroup.SelectedItem.ToString)

        ' Checked on every group change: a group without sample lines disables adding and shows a
        ' message, and a later group with sample lines enables it again.
        If oSampleLineGroup.mObject.SampleLines.Count = 0 Then
            Button_AddLink.Enabled = False
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoSampleLine)
            Exit Sub
        End If

        Button_AddLink.Enabled = True
    End Sub

    ''' <summary>
    ''' Refills the group and link combos from the selected baseline. Setting SelectedIndex to 0
    ''' raises Combo_LineGroup_SelectedIndexChanged, which sets Button_AddLink's state before the
    ''' link list is built.
    ''' </summary>
    Private Sub Combo_Align_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Combo_Align.SelectedIndexChanged
        If Combo_Align.Items.Count = 0 OrElse Combo_Align.SelectedIndex < 0 Then
            Exit Sub
        End If

        Dim oBLInfo As CBaseline
        oBLInfo = m_Corridors.Item(Combo_Corridor.SelectedItem.ToString).mBaselines.Item(Combo_Align.SelectedItem.ToString)

        'sample lines
        Combo_LineGroup.Items.Clear()
        Dim sSampleLineGroup As String
        For Each sSampleLineGroup In oBLInfo.mSampleLineGroups.Keys
            Combo_LineGroup.Items.Add(sSampleLineGroup)
        Next

        If Combo_LineGroup.Items.Count > 0 Then
            Combo_LineGroup.SelectedIndex = 0
        Else
            Button_AddLink.Enabled = False
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoLineGrp)
        End If

        '过滤无Link的标记
        If oBLInfo.mIsLinkCodesFiltered = False AndAlso Combo_LineGroup.SelectedItem IsNot Nothing Then
            Dim oSampleLineGroupInfo As CSampleLineGroup = oBLInfo.mSampleLineGroups(Combo_LineGroup.SelectedItem.ToString)
            FilterLinkCode(oBLInfo, oSampleLineGroupInfo)
        End If

        'Link
        Combo_Link.Items.Clear()
        Dim sLink As String
        For Each sLink In oBLInfo.mLinkCodesGroups.Keys
            Combo_Link.Items.Add(sLink)
        Next

        If Combo_Link.Items.Count > 0 Then
            Combo_Link.SelectedIndex = 0
        Else
            Button_AddLink.Enabled = False
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoLine)
        End If
    End Sub

    ''' <summary>
    ''' Lists the selected corridor's alignments; selecting the first raises
    ''' Combo_Align_SelectedIndexChanged, which fills the remaining combos.
    ''' </summary>
    Private Sub Combo_Corridor_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Combo_Corridor.SelectedIndexChanged
        If Combo_Corridor.Items.Count = 0 OrElse Combo_Corridor.SelectedIndex < 0 Then
            Exit Sub
        End If

        Dim oCorridorInfo As CCorridor
        oCorridorInfo = m_Corridors.Item(Combo_Corridor.SelectedItem.ToString)

        Combo_Align.Items.Clear()

        Dim sBaseline As String
        For Each sBaseline In oCorridorInfo.mBaselines.Keys
            Combo_Align.Items.Add(sBaseline)
        Next

        If Combo_Align.Items.Count > 0 Then
            Combo_Align.SelectedIndex = 0
        Else
            Button_AddLink.Enabled = False

            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoAlignment)
        End If

    End Sub

    Private Sub Button_Done_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Done.Click
        Me.Close()
    End Sub

    Private Sub Button_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Help.Click
        openHelp()
    End Sub

    ''' <summary>
    ''' F1 on the form opens the same help topic as the Help button.
    ''' </summary>
    Private Sub ReportForm_HelpRequested(ByVal sender As Object, ByVal hlpevent As HelpEventArgs) Handles MyBase.HelpRequested
        openHelp()
    End Sub

    ''' <summary>
    ''' Lets the user pick a corridor in the drawing. Its name is put into the corridor combo's
    ''' text, whose list holds only the corridors kept in m_Corridors.
    ''' </summary>
    Private Sub Button_SelectCorridor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_SelectCorridor.Click
        Dim oCorridor As AeccCorridor = PickCorridor()
        If oCorridor IsNot Nothing Then Combo_Corridor.Text = oCorridor.Name
    End Sub

    ''' <summary>
    ''' Prompts in the editor for one entity, accepting Corridor and its subclasses (exactMatch
    ''' False), then finds the interop corridor with the same object id. On Error Resume Next skips
    ''' any failing statement, so an error leaves the result Nothing.
    ''' </summary>
    Private Function PickCorridor() As AeccCorridor

        PickCorridor = Nothing

        On Error Resume Next

        Dim options As New PromptEntityOptions(My.Resources.LocalizedStrings.NotasServico_Msg_SelectCorridor)
        options.SetRejectMessage(vbCrLf & My.Resources.LocalizedStrings.NotasServico_Msg_SelectReject & vbCrLf)
        options.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.Corridor), False)
        Dim res As PromptEntityResult = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.GetEntity(options)
        If res.Status = PromptStatus.OK Then

             For Each oCorridor As AeccCorridor In ReportApplication.AeccXRoadwayDocument.Corridors
                ' The interop ObjectId is compared with the managed ObjectId's OldIdPtr converted
                ' to Int32.
                If oCorridor.ObjectId = res.ObjectId.OldIdPtr.ToInt32 Then
                    PickCorridor = oCorridor
                    Exit For
                End If
             Next oCorridor

        End If
    End Function

    Private Sub Button_CreateReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_CreateReport.Click
        NSTabela()
    End Sub

    ''' <summary>
    ''' Writes the HTML skeleton around one section per list row, in row order. Each row's stored
    ''' names index m_Corridors to get the corridor, baseline, group and link code objects.
    ''' </summary>
    Private Sub WriteHtmlReport(ByVal fileName As String)
        Dim oHtmlWriter As New ReportWriter(fileName)

        oHtmlWriter.HtmlBegin()
        oHtmlWriter.RenderHeader(My.Resources.LocalizedStrings.NotasServico_Html_Title)
        oHtmlWriter.BodyBegin()

        oHtmlWriter.RenderH(My.Resources.LocalizedStrings.NotasServico_Html_Title, 1, "center")

        Dim oListItem As ListViewItem
        For Each oListItem In ctlCorridorListView.WinListView.Items
            Dim dStationStart As Double = Me.ctlCorridorListView.StartRawStation(oListItem)
            Dim dStationEnd As Double = Me.ctlCorridorListView.EndRawStation(oListItem)
            Dim oCorridorInfo As CCorridor = m_Corridors(Me.ctlCorridorListView.CorridorName(oListItem))
            Dim oBaselineInfo As CBaseline = oCorridorInfo.mBaselines(Me.ctlCorridorListView.AlignmentName(oListItem))
            Dim oSampleLineGroupInfo As CSampleLineGroup = oBaselineInfo.mSampleLineGroups(Me.ctlCorridorListView.SampleLineGroupName(oListItem))
            Dim oLinkInfo As CLinkCodes = oBaselineInfo.mLinkCodesGroups(Me.ctlCorridorListView.ListCode(oListItem))

            ' One step before and one after each section; together with AppendReport's steps, they
            ' make up the 33 per row set by NSTabela.
            Me.ctlProgressBar.PerformStep()

            AppendReport(oCorridorInfo.mObject, oBaselineInfo.mObject, oSampleLineGroupInfo.mObject, dStationStart, dStationEnd, oHtmlWriter, oLinkInfo.mCodeName)

            Me.ctlProgressBar.PerformStep()
        Next

        oHtmlWriter.BodyEnd()
        oHtmlWriter.HtmlEnd()
    End Sub

    ''' <summary>
    ''' Adds a rule line, then fills the shared NSTabela_ExtractData results for this baseline,
    ''' group, station range and code. AppendSingleTable reads those results, so swapping the two
    ''' calls would lay out whatever the previous extraction left.
    ''' </summary>
    Private Sub AppendReport(ByVal oCorridor As Autodesk.AECC.Interop.Roadway.IAeccCorridor, ByVal oBaseline As Autodesk.AECC.Interop.Roadway.IAeccBaseline, ByVal oSampleLineGroup As Autodesk.AECC.Interop.Land.IAeccSampleLineGroup, ByVal stationStart As Double, ByVal stationEnd As Double, ByVal oHtmlWriter As ReportWriter, ByVal sCodeName As String)
        oHtmlWriter.RenderHr()

        Dim baseAlignment As AeccAlignment = oBaseline.Alignment

        NSTabela_ExtractData.ExtractData(oBaseline, oSampleLineGroup, stationStart, stationEnd, sCodeName, Me.ctlProgressBar.ProgressBar, EXTRACT_STEPS)
        Me.ctlProgressBar.PerformStep()

        AppendSingleTable(baseAlignment, oHtmlWriter, oCorridor, oBaseline)
        oHtmlWriter.RenderBr()
    End Sub

    ''' <summary>
    ''' Renders a title from the corridor and alignment names and the alignment's full starting and
    ''' ending stations, not the selected range. It then converts SlopeStakeData into dadosFinais
    ''' rows and hands the number of filled rows to montaTabelaFinal.
    ''' </summary>
    Private Sub AppendSingleTable(ByVal baseAlignment As IAeccAlignment, ByVal oHtmlWriter As ReportWriter, ByVal oCorridor As Autodesk.AECC.Interop.Roadway.IAeccCorridor, ByVal oBaseline As Autodesk.AECC.Interop.Roadway.IAeccBaseline)

        Dim tabelaTitulo As String = oCorridor.Name + " " + oBaseline.Alignment.Name + " " + formataEstacaExibe(oBaseline.Alignment, oBaseline.Alignment.StartingStation) + " " + formataEstacaExibe(oBaseline.Alignment, oBaseline.Alignment.EndingStation)
        oHtmlWriter.RenderLine(tabelaTitulo, True)
        oHtmlWriter.TableBegin("1", "100%")

        ' From here on, a failing statement is skipped and execution goes on with the next one, so
        ' a missing value leaves its cell Nothing instead of stopping the report.
        On Error Resume Next

        Dim quantidadeLinhas As Integer
        Dim quantidadeColunas As Integer

        Dim oCorridorInfo As CCorridor = m_Corridors(Combo_Corridor.SelectedItem.ToString)
        Dim oBLInfo As CBaseline = oCorridorInfo.mBaselines(Combo_Align.SelectedItem.ToString)

        ' Three columns (offset, elevation, slope) per left code, three per right code from index
        ' 1 on, and six centre columns. Example: 2 left and 3 right codes give (2+3-1)*3+6 = 18
        ' columns: left 0-5, centre 6-11, right 12-17.
        quantidadeColunas = (NSTabela_ExtractData.leftCorridorLinks.Count + NSTabela_ExtractData.rightCorridorLinks.Count - 1) * 3 + 6
        quantidadeLinhas = NSTabela_ExtractData.SlopeStakeData.Count

        ' ReDim discards the previous table; its bounds are inclusive, so one spare row and one
        ' spare column lie beyond the counts.
        ReDim dadosFinais(0 To quantidadeLinhas, 0 To quantidadeColunas)

        Dim jj As Integer = 0
        Dim kk As Integer = 0
        Dim ll As Integer = 0

        Dim oSectionData As Slope_SectionData
        ' One row per section, in SlopeStakeData order; ll is the row being filled.
        For Each oSectionData In NSTabela_ExtractData.SlopeStakeData.Values

            jj = jj + 1
            ' The centre line columns follow the left blocks, also when the left side has no points.
            kk = NSTabela_ExtractData.leftCorridorLinks.Count * 3

            Dim ccPoints As Integer = 0

            Dim oPointData As Slope_PointData
            For Each oPointData In oSectionData.LeftDatas.Values
                ' For each left point, every left code is tried and the matching block receives
                ' the point. kk ends at leftCount*3, the first centre column.
                kk = 0
                For i As Integer = 0 To NSTabela_ExtractData.leftCorridorLinks.Count - 1
                    If NSTabela_ExtractData.leftCorridorLinks.Item(i).ToString = oPointData.mCodes Then
                        ' The last character of the offset and elevation strings is dropped, and
                        ' an empty slope is written as "0.00".
                        dadosFinais(ll, kk) = oPointData.mOffsetString.Substring(0, oPointData.mOffsetString.Length - 1)
                        dadosFinais(ll, kk + 1) = oPointData.mElevationString.Substring(0, oPointData.mElevationString.Length - 1)
                        If oPointData.mSlope = "" Then
                            dadosFinais(ll, kk + 2) = "0.00"
                        Else
                            dadosFinais(ll, kk + 2) = oPointData.mSlope
                        End If

                    End If
                    kk = kk + 3
                Next
                ccPoints = ccPoints + 1
            Next

            'Centerline
            dadosFinais(ll, kk) = formataEstacaExibe(oBaseline.Alignment, oSectionData.Estaca)
            kk = kk + 1
            dadosFinais(ll, kk) = oSectionData.PNHorizontal
            kk = kk + 1
            dadosFinais(ll, kk) = oSectionData.PNVertical
            kk = kk + 1

            dadosFinais(ll, kk) = oSectionData.CenterLineInfo.mElevationString.Substring(0, oSectionData.CotaPavimento.mElevationString.Length - 1)
            kk = kk + 1
            dadosFinais(ll, kk) = oSectionData.CotaTerreno.mElevationString.Substring(0, oSectionData.CotaTerreno.mElevationString.Length - 1)
            kk = kk + 1
            ' The difference uses the numeric values, not the strings, formatted to three
            ' decimals: design 101.25 and ground 100 give "1.250".
            dadosFinais(ll, kk) = Format(oSectionData.CenterLineInfo.mElevationValue - oSectionData.CotaTerreno.mElevationValue, "0.000")
            kk = kk + 1

            ccPoints = 0
            For Each oRightPointData As Slope_PointData In oSectionData.RightDatas.Values
                ' kk restarts at the first right column for each right point. Right codes are
                ' matched from index 1, so a point coded like rightCorridorLinks(0) gets no cell;
                ' the header leaves out that entry as well.
                kk = NSTabela_ExtractData.leftCorridorLinks.Count * 3 + 6
                For i As Integer = 1 To NSTabela_ExtractData.rightCorridorLinks.Count - 1
                    If NSTabela_ExtractData.rightCorridorLinks.Item(i).ToString = oRightPointData.mCodes Then
                        dadosFinais(ll, kk) = oRightPointData.mOffsetString.Substring(0, oRightPointData.mOffsetString.Length - 1)
                        dadosFinais(ll, kk + 1) = oRightPointData.mElevationString.Substring(0, oRightPointData.mElevationString.Length - 1)
                        If oRightPointData.mSlope = "" Then
                            dadosFinais(ll, kk + 2) = "0.00"
                        Else
                            dadosFinais(ll, kk + 2) = oRightPointData.mSlope
                        End If

                    End If
                    kk = kk + 3
                Next
                ccPoints = ccPoints + 1
            Next
            ll = ll + 1
        Next

        ' ll now equals the number of sections written.
        montaTabelaFinal(ll, oHtmlWriter)

        oHtmlWriter.TableEnd()

    End Sub

    ''' <summary>
    ''' Writes three header rows, then totalLinhas data rows of Colunas cells from dadosFinais. Row
    ''' one spans the left blocks, the six centre columns and the right blocks. Row two names each
    ''' code over its three columns and gives the centre headings a rowspan of 2; row three labels
    ''' each code's offset, elevation and slope. Colunas must equal the width AppendSingleTable
    ''' used.
    ''' </summary>
    Private Sub montaTabelaFinal(ByVal totalLinhas As Integer, ByVal oHtmlWriter As ReportWriter)
        Dim oCorridorInfo As CCorridor = m_Corridors(Combo_Corridor.SelectedItem.ToString)
        Dim oBLInfo As CBaseline = oCorridorInfo.mBaselines(Combo_Align.SelectedItem.ToString)

        Dim l As Integer = 0
        Dim kk As Integer = 0
        Dim jj As Integer = 0

        Dim Colunas As Integer = (NSTabela_ExtractData.leftCorridorLinks.Count + NSTabela_ExtractData.rightCorridorLinks.Count - 1) * 3 + 6

        oHtmlWriter.TrBegin()
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Width, "35%")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, NSTabela_ExtractData.leftCorridorLinks.Count * 3)
        oHtmlWriter.RenderTd("Lado Esquerdo", False, "center")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Width, "30%")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 6)
        oHtmlWriter.RenderTd("Eixo", False, "center")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Width, "35%")
        ' The right span leaves out rightCorridorLinks(0), as the data columns do.
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, (NSTabela_ExtractData.rightCorridorLinks.Count - 1) * 3)
        oHtmlWriter.RenderTd("Lado Direito", False, "center")

        oHtmlWriter.TrEnd()

        oHtmlWriter.TrBegin()

        'tabela 1
        For jj = 0 To NSTabela_ExtractData.leftCorridorLinks.Count - 1
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 3)
            oHtmlWriter.RenderTd(NSTabela_ExtractData.leftCorridorLinks.Item(jj).ToString, False, "center")
        Next

        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, 2)
        oHtmlWriter.RenderTd("Estaca", False, "center")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, 2)
        oHtmlWriter.RenderTd("Pontos Notáveis da Geometria Horizontal", False, "center")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, 2)
        oHtmlWriter.RenderTd("Pontos Notáveis da Geometria Vertical", False, "center")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, 2)
        oHtmlWriter.RenderTd("Cota Projeto", False, "center")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, 2)
        oHtmlWriter.RenderTd("Cota Terreno", False, "center")
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
        oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Rowspan, 2)
        oHtmlWriter.RenderTd("Cota Vermelha", False, "center")

        For jj = 1 To NSTabela_ExtractData.rightCorridorLinks.Count - 1
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 3)
            oHtmlWriter.RenderTd(NSTabela_ExtractData.rightCorridorLinks.Item(jj).ToString, False, "center")
        Next

        oHtmlWriter.TrEnd()
        oHtmlWriter.TrBegin()

        'tabela 2
        For jj = 0 To NSTabela_ExtractData.leftCorridorLinks.Count - 1
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
            oHtmlWriter.RenderTd("Afast. (m)", False, "center")
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
            oHtmlWriter.RenderTd("Cota (m)", False, "center")
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
            oHtmlWriter.RenderTd("Incl. (%)", False, "center")
        Next

        For jj = 1 To NSTabela_ExtractData.rightCorridorLinks.Count - 1
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
            oHtmlWriter.RenderTd("Afast. (m)", False, "center")
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
            oHtmlWriter.RenderTd("Cota (m)", False, "center")
            oHtmlWriter.AddAttribute(HtmlTextWriterAttribute.Colspan, 1)
            oHtmlWriter.RenderTd("Incl. (%)", False, "center")
        Next

        oHtmlWriter.TrEnd()

        ' Only rows 0 to totalLinhas-1 are written, so the spare last row of dadosFinais is never
        ' rendered.
        For l = 0 To (totalLinhas - 1)

            oHtmlWriter.TrBegin()
            For kk = 0 To (Colunas - 1)
                oHtmlWriter.RenderTd(dadosFinais(l, kk), False, "left")
            Next
            oHtmlWriter.TrEnd()

        Next

    End Sub

    ''' <summary>
    ''' Keeps only those baseline codes for which at least one sample line of the given group has a
    ''' link of that code in the assembly applied at its station, then marks the baseline filtered.
    ''' Removals go to a copy because the loop enumerates the original dictionary, which cannot
    ''' change during enumeration. The copy holds the same CLinkCodes objects, so their mAdded flags
    ''' carry over.
    ''' </summary>
    Private Sub FilterLinkCode(ByRef oBaseLineInfo As CBaseline, ByRef oSampleLineGroupInfo As CSampleLineGroup)
        Dim oAxis As Autodesk.AECC.Interop.Roadway.IAeccBaseline = oBaseLineInfo.mObject
        Dim oSampleLineGroup As Autodesk.AECC.Interop.Land.AeccSampleLineGroup = oSampleLineGroupInfo.mObject

        Dim oCodeInfo_Temp = New SortedDictionary(Of String, CLinkCodes)(oBaseLineInfo.mLinkCodesGroups)
        Dim sCodeName As String
        For Each sCodeName In oBaseLineInfo.mLinkCodesGroups.Keys
            Dim bHasNoLink As Boolean = True
            Dim oSampleLine As AeccSampleLine

            'check if there is a valid link in any sampleline
            For Each oSampleLine In oSampleLineGroup.SampleLines
                Try
                    ' An exception for one sample line counts as no link there, and the search
                    ' moves on to the next sample line.
                    If oAxis.AppliedAssembly(oSampleLine.Station).GetLinksByCode(sCodeName).Count > 0 Then
                        bHasNoLink = False
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next

            'No link code was found in any sampleline
            If bHasNoLink Then
                oCodeInfo_Temp.Remove(sCodeName)
            End If
        Next

        oBaseLineInfo.mIsLinkCodesFiltered = True
        oBaseLineInfo.mLinkCodesGroups = oCodeInfo_Temp
    End Sub

    ''' <summary>
    ''' When no rows are listed, only shows a message. Otherwise it sets the progress maximum to 33
    ''' steps per row and writes the report to a temporary HTML file. It then converts that file to
    ''' the path and type chosen in ctlSaveReport and opens the result in the default browser.
    ''' </summary>
    Private Sub NSTabela()
        If ListView_Corridors.Items.Count = 0 Then
            ReportUtilities.ACADMsgBox(My.Resources.LocalizedStrings.NotasServico_Msg_NoComponent)
            Exit Sub
        End If

        Me.ctlProgressBar.ProgressBegin(Me.ListView_Corridors.Items.Count * 33)

        Try
            Dim sTempHtmlFilePath As String = ReportConverter.GetRandomTempHtmlPath

            WriteHtmlReport(sTempHtmlFilePath)

            ReportConverter.GenerateReportFileFromHTML(sTempHtmlFilePath, Me.ctlSaveReport.SavePath, Me.ctlSaveReport.ReportFileType)
        Catch ex As Exception
            ' On any failure the progress ends and the error is shown; the report is not opened.
            Me.ctlProgressBar.ProgressEnd()
            ReportUtilities.ACADMsgBox(ex.Message)
            Exit Sub
        End Try

        Me.ctlProgressBar.ProgressEnd()

        ReportUtilities.OpenFileByDefaultBrowser(Me.ctlSaveReport.SavePath)
    End Sub

    Private Sub openHelp()
        ReportApplication.InvokeHelp("IDH_AECC_REPORTS_CREATE_SLOPE_GRADE_REPORT")
    End Sub

    Private Sub Button_Delete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Delete.Click

    End Sub

    ''' <summary>
    ''' Formats a station as index+remainder, where the index is the number of whole
    ''' StationIndexIncrement lengths. Example with increment 100 and value 305.5: 305.5/100 = 3.055
    ''' gives index "3", the remainder 5.5 becomes "5.500", and verificaFormatacao pads it to
    ''' "05.500", returning "3+05.500". Values below one increment get index "0".
    ''' </summary>
    Public Function formataEstacaExibe(ByVal oAlignment As AeccAlignment, ByVal formataValor As Double) As String
        Dim StationIncrement As Double
        StationIncrement = oAlignment.StationIndexIncrement

        Dim parte1 As String
        parte1 = formataValor.ToString

        Dim ccPontos As Boolean

        Dim ccInteiro As Integer
        Dim ccFrac As Integer
        Dim stationInt As String
        Dim stationFrac As String

        Dim SinaisAposPonto As Integer
        Dim PartePosPonto As Double

        ' Counts the characters before the decimal separator into ccFrac and those from it onward
        ' into SinaisAposPonto, comparing one character at a time against Ponto.
        For ccInteiro = 0 To (Len(parte1) - 1)

            If Mid(parte1, ccInteiro + 1, 1) = Ponto Then
                ccPontos = True
            End If

            If Not ccPontos Then
                ccFrac = ccFrac + 1
            End If

            If ccPontos Then
                SinaisAposPonto = SinaisAposPonto + 1
            End If

        Next

        ' The index is the integer part of the quotient, taken from its string form so no rounding
        ' occurs: 345.5/20 = 17.275 gives 17.
        If formataValor >= StationIncrement Then

            PartePosPonto = formataValor / StationIncrement
            stationInt = pegaInteiro(PartePosPonto.ToString).ToString

        Else
            stationInt = "0"

        End If

        ' stationInt is a string here and is converted for the arithmetic, as on the following
        ' lines.
        Dim parteFracionada = formataValor - stationInt * StationIncrement

        ' For an exact multiple, such as 40 with increment 20, the remainder is 0 and the else
        ' branch gives "0.000".
        If (formataValor - (CDbl(stationInt) * StationIncrement)) <> 0 Then

            stationFrac = Format(formataValor - Val(stationInt) * StationIncrement, "#0.000")

        Else

            If parteFracionada < 1 Then
                stationFrac = Format(parteFracionada, "#0.000")
            Else
                stationFrac = "0.000"
            End If

        End If

        ' The Double increment is passed to a String parameter, so the length of its text sets the
        ' padding width.
        stationFrac = verificaFormatacao(parte2:=stationFrac, indexIncrement:=StationIncrement)

        Return stationInt & "+" & stationFrac
    End Function

    ''' <summary>
    ''' Returns the digits before the first Ponto, converted with CInt. Example: "17.275" gives 17,
    ''' and "17" with no separator also gives 17.
    ''' </summary>
    Public Function pegaInteiro(ByVal parte1 As String) As Int64
        Dim valorRetorno As Int64
        Dim parteInteira As String = ""

        Dim ii As Integer
        Dim tamanhoString As Integer
        tamanhoString = Len(parte1)

        Dim pontoEncontrado As Boolean = False

        For ii = 0 To (tamanhoString - 1)

            If Mid(parte1, ii + 1, 1) <> Ponto And pontoEncontrado = False Then

                parteInteira = parteInteira + Mid(parte1, ii + 1, 1)
            End If

            If Mid(parte1, ii + 1, 1) = Ponto Then
                pontoEncontrado = True
                ' Moving ii past the end stops the loop at the first separator.
                ii = tamanhoString
            End If

        Next

        If parteInteira <> " " Then
            valorRetorno = CInt(parteInteira)
        Else
            valorRetorno = 0
        End If

        Return valorRetorno

    End Function

    ''' <summary>
    ''' Left-pads the remainder with zeros so its integer part has one digit fewer than the
    ''' increment's text. Example: increment "100" (length 3) wants 2 digits, so "5.500" becomes
    ''' "05.500" and "45.500" stays; increment "20" wants 1 digit, so "5.500" stays. Longer integer
    ''' parts are returned unchanged.
    ''' </summary>
    Public Function verificaFormatacao(ByVal parte2 As String, ByVal indexIncrement As String) As String
        Dim valorRetorno As String = ""
        Dim maxCasasDecimais As Integer = Len(indexIncrement)
        Dim parteFracionada As String
        Dim tamanhoString As Integer

        Dim totalCasasDecimaisParteCentral As Integer

        parteFracionada = parte2

        tamanhoString = Len(parteFracionada)
        Dim ii As Integer
        Dim pontoEncontrado As Boolean = False

        For ii = 0 To tamanhoString - 1

            If (Mid(parteFracionada, ii + 1, 1)) <> Ponto And pontoEncontrado = False Then

                totalCasasDecimaisParteCentral = totalCasasDecimaisParteCentral + 1

            End If

            If Mid(parteFracionada, ii + 1, 1) = Ponto Then
                pontoEncontrado = True
                ii = tamanhoString
            End If

        Next

        ' An integer part of exactly the wanted width passes through as it came.
        If totalCasasDecimaisParteCentral = (maxCasasDecimais - 1) Then
            'fica do jeito como esta vindo!
            valorRetorno = parte2

        End If

        If totalCasasDecimaisParteCentral < (maxCasasDecimais - 1) Then

            For ii = 0 To ((maxCasasDecimais - 1) - totalCasasDecimaisParteCentral - 1)
                parte2 = "0" & parte2
            Next

            valorRetorno = parte2
        End If

        If totalCasasDecimaisParteCentral > (maxCasasDecimais - 1) Then
            valorRetorno = parte2
        End If


        Return valorRetorno
    End Function

    ''' <summary>
    ''' Writes every AbbreviationAlignmentType and AbbreviationProfileType name, with its
    ''' abbreviation from the drawing settings, to the editor command line. Each entry starts a new
    ''' line through the CR LF passed as the first placeholder.
    ''' </summary>
    Private Sub WriteAbbreviations(ByVal sender As Object, ByVal e As EventArgs)
        Dim oEditor As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim cvDoc As Autodesk.Civil.ApplicationServices.CivilDocument = Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument
        Dim names As Autodesk.Civil.Settings.SettingsAbbreviationAlignment = cvDoc.Settings.DrawingSettings.AbbreviationsSettings.AlignmentGeoPointText

        Dim enumType As System.Type = GetType(Autodesk.Civil.Settings.AbbreviationAlignmentType)
        Dim arrValues As Array = [Enum].GetValues(enumType)
        For Each aaType As Autodesk.Civil.Settings.AbbreviationAlignmentType In arrValues
            Dim abbrev As String = names.GetAlignmentAbbreviation(aaType)
            oEditor.WriteMessage("{0}{1}: {2}", Chr(13) + Chr(10), [Enum].GetName(enumType, aaType), abbrev)
        Next

        Dim profile As Autodesk.Civil.Settings.SettingsAbbreviationProfile = cvDoc.Settings.DrawingSettings.AbbreviationsSettings.Profile
        Dim enumType2 As System.Type = GetType(Autodesk.Civil.Settings.AbbreviationProfileType)
        Dim arrValues2 As Array = [Enum].GetValues(enumType2)
        For Each apType As Autodesk.Civil.Settings.AbbreviationProfileType In arrValues2
            Dim abbrev As String = profile.GetProfileAbbreviation(apType)
            oEditor.WriteMessage("{0}{1}: {2}", Chr(13) + Chr(10), [Enum].GetName(enumType2, apType), abbrev)
        Next

        names.GetAlignmentAbbreviation(CType(67162199, Autodesk.Civil.Settings.AbbreviationAlignmentType))

    End Sub
End Class

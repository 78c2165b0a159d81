' A Civil 3D form that lists every alignment in the drawing (siteless ones first, then those in
' each site) in a checked list view, lets the user narrow each alignment's start and end station,
' and writes a report of the checked alignments to an XLS file. FillGrid fills the list and the
' parallel array g_alignArr in the same order, so a row's Index finds its alignment. Selecting a
' row loads its stations into two text boxes; edits flow back into the row through TextChanged and
' are range-checked on LostFocus. ExecuteButton_Click rereads each checked row's station text and
' builds the report through ReportWriter, then opens the file. Load and execute both require an
' empty result from the hard-lock check, and closing clears the shared Civil 3D references held in
' DLLC3DDLLCommands.
Imports System.Windows.Forms
Imports Autodesk.AECC.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Applicationservices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Runtime
Imports C3DDLL.C3DDLL


Partial Public Class frmAlinhamentoHorizontalComplementar
    ''' <summary>
    ''' Alignment of the currently selected row, set in ListView_SelectedIndexChanged; the LostFocus
    ''' handlers do nothing but clear the box while it is Nothing.
    ''' </summary>
    Private g_oAlignment As AeccAlignment
    Private g_sFileName As String
    Private g_reportFileName As String
    ''' <summary>
    ''' Parsed start and end stations of the selected row, each used as the opposite bound when the
    ''' other box is validated.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double
    ''' <summary>
    ''' Subitem positions within a ListView row: position 0 is the row's own empty text under the
    ''' "Incluir" column, and FillGrid adds name, description, start, end and increment as subitems
    ''' 1 to 5.
    ''' </summary>
    Private Const nIncludeIndex As Integer = 0
    Private Const nNameIndex As Integer = 1
    Private Const nDescriptionIndex As Integer = 2
    Private Const nStationStartIndex As Integer = 3
    Private Const nStationEndIndex As Integer = 4
    Private Const nLastIndex As Integer = 4
    ''' <summary>
    ''' Alignments in the same order as the ListView rows, so g_alignArr(item.Index) is the
    ''' alignment shown in that row.
    ''' </summary>
    Dim g_alignArr() As Object
    ''' <summary>
    ''' Column headers, filled by GetCaptions before the columns are created.
    ''' </summary>
    Dim sCaptionArr() As String

    ''' <summary>
    ''' Drops the form's hold on the shared Civil 3D application, document and database references
    ''' and on the selected alignment.
    ''' </summary>
    Private Sub frmAlinhamentoHorizontalComplementar_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try
    End Sub

    Private Sub frmAlinhamentoHorizontalComplementar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A non-empty string from the hard-lock check is an error message; the form is then
            ' closed through the cancel handler instead of being filled.
            Dim valHardLock As String = Util.ChecaHardLock()
            If valHardLock <> "" Then
                MsgBox(valHardLock)
                CancelButton_Click(sender, e)
            Else
                Dim alignments(4) As Object
                g_sFileName = DLLC3DDLLCommands.g_oCivilApp.Path
                Dim docMgr As DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                Dim db As Autodesk.AutoCAD.DatabaseServices.Database
                Dim doc As Document = docMgr.MdiActiveDocument
                db = doc.Database
                Dim sdwgFullName As String = doc.Name

                ' The report defaults to a fixed file name in the folder of the active drawing.
                g_reportFileName = Util.getDiretorio(sdwgFullName) & "RelAlinhamentoHorizontalComplementar.xls"


                'Set default value for the station increment.
                DataExtractorAlinhamentoHorizontal.g_staInc = GetDefaultInc()
                ' The increment is shared through DataExtractorAlinhamentoHorizontal.g_staInc,
                ' which ExecuteButton_Click checks before writing.
                ReportFileNameEdit.Text = g_reportFileName

                ProgressBar.Minimum = 0
                ProgressBar.Maximum = 100
                ProgressBar.Visible = False
                progressBarGroup.Visible = False

                ' Captions must exist before the columns below read sCaptionArr.
                GetCaptions()

                'Set Columns in the List View Control and set their alignments and widths.
                ListView.Columns.Add(sCaptionArr(0), 40, HorizontalAlignment.Left)
                ListView.Columns.Add(sCaptionArr(1), 100, HorizontalAlignment.Left)
                ListView.Columns.Add(sCaptionArr(2), 100, HorizontalAlignment.Left)
                ListView.Columns.Add(sCaptionArr(3), 80, HorizontalAlignment.Left)
                ListView.Columns.Add(sCaptionArr(4), 80, HorizontalAlignment.Left)
                ListView.Columns.Add(sCaptionArr(5), 80, HorizontalAlignment.Left)

                ' The station boxes stay disabled until a row is selected, because they edit the
                ' selected row only.
                FillGrid()

                StartStaEdit.Enabled = False
                EndStaEdit.Enabled = False
            End If
        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try
    End Sub
    Private Sub FillGrid()
        ' Runs only when there is at least one site or one siteless alignment; otherwise the grid
        ' stays empty and Execute returns at once.
        If DLLC3DDLLCommands.g_oAeccDb.Sites.Count <> 0 Or DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count <> 0 Then

            Dim nItemCount As Long = 0
            Dim oAlignment As AeccAlignment
            Dim oAeccSite As AeccSite
            Dim oLWItem As ListViewItem
            Dim nNoOfAligns As Long
            nNoOfAligns = DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count

            ' ReDim Preserve with an upper bound equal to the count leaves one spare slot; the
            ' site loop below grows the array by each site's count, keeping every earlier entry.
            ReDim Preserve g_alignArr(nNoOfAligns)


            For Each oAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
                Dim sStaInc As String = oAlignment.StationIndexIncrement
                oLWItem = New ListViewItem()
                oLWItem.SubItems.Add(oAlignment.Name)
                oLWItem.SubItems.Add(oAlignment.Description)
                ' Start and end are stored as formatted station text; Execute and the selection
                ' handler parse this text back with Util.valorEstaca rather than reading the
                ' alignment's raw values.
                oLWItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
                oLWItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
                oLWItem.SubItems.Add(oAlignment.StationIndexIncrement)
                ' Every row starts checked, and setting the select-all box raises
                ' CheckBox1_CheckedChanged, which rechecks all rows added so far.
                oLWItem.Checked = True
                Me.CheckBox1.Checked = True

                ' nItemCount advances in step with ListView.Items.Add, which keeps array index and
                ' row index equal.
                g_alignArr(nItemCount) = oAlignment
                nItemCount = nItemCount + 1
                ListView.Items.Add(oLWItem)
            Next
            Dim nAligCount As Long
            Dim oAeccAlignment As AeccAlignment
            ' Site alignments follow the siteless ones, so their array slots begin after the
            ' siteless count.
            For Each oAeccSite In DLLC3DDLLCommands.g_oAeccDb.Sites
                nAligCount = oAeccSite.Alignments.Count
                nNoOfAligns = nNoOfAligns + nAligCount
                ReDim Preserve g_alignArr(nNoOfAligns)
                For Each oAeccAlignment In oAeccSite.Alignments
                    oLWItem = New ListViewItem()
                    Dim sStaInc As String = oAeccAlignment.StationIndexIncrement
                    oLWItem.SubItems.Add(oAeccAlignment.Name)
                    oLWItem.SubItems.Add(oAeccAlignment.Description)
                    oLWItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAeccAlignment, oAeccAlignment.StartingStation))
                    oLWItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAeccAlignment, oAeccAlignment.EndingStation))
                    oLWItem.SubItems.Add(oAeccAlignment.StationIndexIncrement)
                    oLWItem.Checked = True
                    Me.CheckBox1.Checked = True

                    g_alignArr(nItemCount) = oAeccAlignment
                    nItemCount = nItemCount + 1
                    ListView.Items.Add(oLWItem)
                Next
            Next

        End If

    End Sub



    Private Sub GetCaptions()
        ' Upper bound 6 gives seven slots; indices 0 to 5 are filled, one per ListView column.
        ReDim sCaptionArr(6)

        sCaptionArr(nIncludeIndex) = "Incluir"
        sCaptionArr(nNameIndex) = "Nome"
        sCaptionArr(nDescriptionIndex) = "Descrição"
        sCaptionArr(nStationStartIndex) = "Estaca Inicial"
        sCaptionArr(nStationEndIndex) = "Estaca Final"
        sCaptionArr(5) = "Valor da Estaca"

    End Sub
    ' End of GetCaptions

    Private Function GetDefaultInc() As Double
        'Purpose:
        '        This function returns the default value incremental
        '     Depending on the units.
        'Return Value:
        '       Return the default value incremental

        Dim retVal As Double

        ' Feet drawings default to a 50-unit increment, all other unit strings to 25.
        If (General.GetUnitStr() = "Feet") Then
            retVal = 50
        Else
            retVal = 25
        End If

        GetDefaultInc = retVal
    End Function
    ' End of GetDefaultInc

    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double
        'Purpose:
        ' This function formats the station value and calls Util.valorEstaca to convert the string back.
        'Input Parameters:
        '   rawVal - the raw station value.
        '   oAlignment - the selected alignment

        'Return Value:
        '   Returns the station value in double format.

        GetRoundedStationVal = Util.valorEstaca(Util.formataEstacaExibeAlinhHorizontal(oAlignment, rawVal), oAlignment)
    End Function
    ' End of GetRoundedStationVal

    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        ' Opens the reports help file at the incremental stationing topic, keeping the returned
        ' help window handle in General.ReportsHH_hWnd.
        Try
            Dim hHelp As Long
            hHelp = 0

            General.ReportsHH_hWnd = General.ReportsHtmlHelp(hHelp, General.getReportsHelpFile(), General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)
        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            ' Backspace, digits, '.', '+' and '-' pass silently; any other key only beeps, since
            ' e.Handled is not set and the character still reaches the box.
            If e.KeyChar <> vbBack Then
                If (e.KeyChar < "0" Or e.KeyChar > "9") And e.KeyChar <> "." And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                    Beep()
                End If
            End If
        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Parses, range-checks and reformats the end station when the box loses focus; the reformatted
    ''' text then reaches the row through EndStaEdit_TextChanged.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim StationVal As Double

            Dim oitem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then
                oitem = ListView.SelectedItems.Item(0)
            End If

            ' With no alignment or no selected row there is nothing to validate against, so the
            ' box is simply cleared.
            If g_oAlignment Is Nothing Or oitem Is Nothing Then
                EndStaEdit.Text = ""
                Exit Sub
            End If

            'Get the value from the TextBox and Convert to Double.
            Try
                StationVal = Util.valorEstaca(EndStaEdit.Text, g_oAlignment)
            Catch ae As Autodesk.AutoCAD.Runtime.Exception
                ' An unparseable entry falls back to the last accepted end station, which then
                ' still goes through the range check below.
                MsgBox("Please input right format for station.")
                StationVal = g_EndStation
            End Try

            'Check whether the Value is within the range.
            If (StationVal > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment) Or StationVal < g_StartStation) Then
                ' Reached when the value is above the alignment's ending station as rounded by
                ' GetRoundedStationVal (formatted and parsed back, so the limit has the precision
                ' of the displayed text) or below the current start bound; the value is then
                ' replaced by the alignment's raw ending station.
                MsgBox("The EndStation Value is out of range")

                ' Resets to the alignment's end station
                StationVal = g_oAlignment.EndingStation
            End If

            'set the g_EndStation value to text formatted properly for the station area
            g_EndStation = StationVal
            ' The accepted value becomes the new end bound for the start box and is shown in
            ' station format.
            EndStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, StationVal)
        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors every change of the end box into the selected row, which is where
    ''' ExecuteButton_Click reads the end station from.
    ''' </summary>
    Private Sub EndStaEdit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Dim oitem As ListViewItem
        If ListView.SelectedItems.Count > 0 Then
            oitem = ListView.SelectedItems.Item(0)
        End If
        If Not oitem Is Nothing Then
            oitem.SubItems.Item(nStationEndIndex).Text = EndStaEdit.Text 'Change from AlignImp
        End If

    End Sub

    ''' <summary>
    ''' Same key filter as the end box: non-station characters beep but are still typed.
    ''' </summary>
    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        If e.KeyChar <> vbBack Then
            If (e.KeyChar < "0" Or e.KeyChar > "9") And e.KeyChar <> "." _
             And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                Beep()
            End If
        End If

    End Sub

    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Dim StationVal As Double


            Dim oitem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then
                oitem = ListView.SelectedItems.Item(0)
            End If

            ' Without an alignment or a selected row the start box is cleared and nothing is
            ' stored.
            If g_oAlignment Is Nothing Or oitem Is Nothing Then
                StartStaEdit.Text = ""
                Exit Sub
            End If

            'Get the value from the TextBox and Convert to Double.
            Try
                StationVal = Util.valorEstaca(StartStaEdit.Text, g_oAlignment)
            Catch ae As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                ' A parse failure keeps the previous start station as the candidate value.
                StationVal = g_StartStation
            End Try

            'Check whether the Value is within the range.
            If (StationVal > g_EndStation Or _
            StationVal < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment)) Then
                ' The start must lie between the alignment's rounded starting station and the
                ' current end bound; for example, with bounds 100 and 500, an entry of 600 is
                ' rejected and reset to the alignment's raw starting station.
                MsgBox("The StartStation Value is out of range")
                StationVal = g_oAlignment.StartingStation
            End If

            'set the g_StartStation to text formatted properly for the station area
            g_StartStation = StationVal
            ' Storing the value makes it the lower bound for the next end-station check; the
            ' formatted text reaches the row through StartStaEdit_TextChanged.
            StartStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, StationVal)
        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the selected row's start column equal to the text box, so Execute sees the edited
    ''' value.
    ''' </summary>
    Private Sub StartStaEdit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try

            Dim oitem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then
                oitem = ListView.SelectedItems.Item(0)
            End If
            If Not oitem Is Nothing Then
                oitem.SubItems.Item(nStationStartIndex).Text = StartStaEdit.Text 'Change from AlignImp
            End If

        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try

    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            ' Clears the same shared references as FormClosed; Close also raises FormClosed before
            ' the form is disposed.
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing

            g_oAlignment = Nothing
            Me.Close()
            Me.Dispose()
            'Also need to release the form.
        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            ' The hard-lock check is repeated here, so a lock removed after load still stops the
            ' report.
            Dim valHardLock As String = Util.ChecaHardLock()
            If valHardLock <> "" Then
                MsgBox(valHardLock)
                CancelButton_Click(sender, e)

            Else

                ' With no rows there is nothing to report and no file is written.
                If ListView.Items.Count = 0 Then
                    Exit Sub
                End If
                ' Check the Input Value
                If DataExtractorAlinhamentoHorizontal.g_staInc < 0.01 Then
                    ' Increments below 0.01 are rejected before any file is created.
                    MsgBox("The station increment value is invalid.")
                    Exit Sub
                End If
                Dim nAlignCount As Integer
                Dim increment As Single
                Dim x As Integer
                ' Counts checked rows so the 90 progress points after the initial 10 can be split
                ' evenly; with 3 rows each step is 30, giving 40, 70 and 100.
                For x = 0 To ListView.Items.Count - 1
                    If ListView.Items(x).Checked = True Then
                        nAlignCount = nAlignCount + 1
                    End If
                Next
                increment = 90 / nAlignCount
                Dim oAlignment As AeccAlignment
                Dim oItem As ListViewItem
                Dim staStart As Double
                Dim staEnd As Double
                Dim ValRet As String
                Dim nIndex As Long

                progressBarGroup.Enabled = False
                progressBarGroup.Enabled = True
                progressBarGroup.Visible = True
                ProgressBar.Visible = True

                ' The header is written first and returns an empty string on success; any other
                ' text is an error message and stops the run before alignment sections are
                ' appended.
                ValRet = ReportWriter.WriteReportHeader(g_reportFileName, "ALINHAMENTOHORIZONTALCOMPLEMENTAR", "")
                If ValRet <> "" Then
                    MsgBox(ValRet)
                    Exit Sub
                End If

                ProgressBar.Value = 10
                ' Running index passed to each append call and replaced by the number it returns,
                ' so each alignment continues from where the previous one ended.
                nIndex = 4
                For x = 0 To ListView.Items.Count - 1
                    oItem = ListView.Items(x)
                    If oItem.Checked = True Then
                        ' The row's Index selects the matching alignment from the parallel array
                        ' filled by FillGrid.
                        oAlignment = g_alignArr(oItem.Index)
                        If Not (oAlignment Is Nothing) Then
                            ' Stations come from the row's text, which holds either the formatted
                            ' defaults or the user's edits mirrored from the text boxes.
                            staStart = Util.valorEstaca(oItem.SubItems(nStationStartIndex).Text, oAlignment)
                            staEnd = Util.valorEstaca(oItem.SubItems(nStationEndIndex).Text, oAlignment)
                            ValRet = ReportWriter.AppendReportAlinhamentoHorizontalComplementar(oAlignment, _
                                                                                             staStart, _
                                                                                             staEnd, _
                                                                                             g_reportFileName, _
                                                                                             nIndex)
                            ' A numeric return is the next index; anything else is an error
                            ' message, and the remaining alignments are skipped.
                            If IsNumeric(ValRet) Then
                                nIndex = Convert.ToInt32(ValRet)
                            Else
                                MsgBox(ValRet)
                                Exit Sub
                            End If
                            ' Caps the bar at 100 so the accumulated increments never exceed its
                            ' maximum.
                            If (ProgressBar.Value + increment) > 100 Then
                                ProgressBar.Value = 100
                            Else
                                ProgressBar.Value = ProgressBar.Value + increment
                            End If
                        End If
                    End If
                    Err.Number = 1
                Next
                ' The bar is hidden again after completion, and the finished report is opened with
                ' its default program.
                ProgressBar.Value = 100
                ProgressBar.Visible = False
                progressBarGroup.Visible = False
                General.OpenFileByDefaultBrowser(g_reportFileName)
            End If
        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try
    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        ' When the selection becomes empty, every line that reads SelectedItems.Item(0) raises an
        ' error and is skipped, so the boxes keep their text and g_oAlignment keeps the previous
        ' alignment.
        On Error Resume Next
        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True

        ' Setting the box text raises the TextChanged handlers, which write the same text back
        ' into the newly selected row.
        StartStaEdit.Text = ListView.SelectedItems.Item(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems.Item(0).SubItems(nStationEndIndex).Text

        ' Bounds are parsed from the row's text with the row's own alignment, so later LostFocus
        ' checks compare against the values shown.
        g_StartStation = Util.valorEstaca(StartStaEdit.Text, g_alignArr(ListView.SelectedItems.Item(0).Index))
        g_EndStation = Util.valorEstaca(EndStaEdit.Text, g_alignArr(ListView.SelectedItems.Item(0).Index))

        ' Assigned last, after the bounds and text are already loaded for the new row.
        g_oAlignment = g_alignArr(ListView.SelectedItems.Item(0).Index)

    End Sub

    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Try
            Dim myDlg As SaveFileDialog

            myDlg = New SaveFileDialog

            ' Set the various settings that we will be using.
            myDlg.DefaultExt = "xls"
            ' The dialog starts from the current report path and only replaces it when the user
            ' confirms with OK.
            myDlg.Title = "Select a XLS File"
            myDlg.Filter = "XLS Files|*.XLS"
            myDlg.FilterIndex = 1
            myDlg.ValidateNames = True


            myDlg.FileName = g_reportFileName

            If myDlg.ShowDialog = DialogResult.OK Then
                g_reportFileName = myDlg.FileName
                ReportFileNameEdit.Text = g_reportFileName
            Else
                Exit Sub
            End If
        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the select-all box to every row; FillGrid's assignments to it also raise this
    ''' handler while rows are being added.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            Dim x As Integer
            If CheckBox1.Checked = True Then
                For x = 0 To ListView.Items.Count - 1
                    ListView.Items(x).Checked = True
                Next
            Else
                For x = 0 To ListView.Items.Count - 1
                    ListView.Items(x).Checked = False
                Next
            End If
        Catch ae As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ae.Message)
        End Try
    End Sub
End Class

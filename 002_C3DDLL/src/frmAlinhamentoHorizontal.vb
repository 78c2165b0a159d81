' Dialog that lists the alignments of the active Civil 3D document, lets the user choose which
' ones to include and set each one's start and end station, and writes a spreadsheet report of the
' chosen ranges. On load, FillGrid fills the ListView and the array g_alignArr in the same order,
' so a row's Index is also its alignment's slot in the array, and later handlers depend on that
' pairing. Selecting a row loads its stations into the two edit boxes and sets g_oAlignment. The
' boxes write their text back into the row's subitems, and ExecuteButton_Click reads those
' subitems to call ReportWriter once for each checked row.
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AECC.Interop.Land
Imports acapp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports C3DDLL.C3DDLL

Public Class frmAlinhamentoHorizontal
    ''' <summary>
    ''' Alignment of the currently selected row, set by ListView_SelectedIndexChanged; both station
    ''' boxes validate against it.
    ''' </summary>
    Dim g_oAlignment As AeccAlignment
    Dim g_sFileName As String
    Dim g_reportFileName As String
    ''' <summary>
    ''' Parsed start and end of the selected row. Each box checks against the other's value, so a
    ''' typed start above g_EndStation is rejected, and so is a typed end below g_StartStation.
    ''' </summary>
    Dim g_StartStation As Double
    Dim g_EndStation As Double
    ''' <summary>
    ''' Column positions within each ListViewItem. Position 0 is the item's own text, the checkbox
    ''' column. The subitems FillGrid adds follow in order, so 3 and 4 hold the start and end
    ''' station text.
    ''' </summary>
    Const nIncludeIndex As Integer = 0
    Const nNameIndex As Integer = 1
    Const nDescriptionIndex As Integer = 2
    Const nStationStartIndex As Integer = 3
    Const nStationEndIndex As Integer = 4
    Const nLastIndex As Integer = 4
    ''' <summary>
    ''' Alignments in ListView row order: element n belongs to row n.
    ''' </summary>
    Dim g_alignArr() As Object
    Dim sCaptionArr() As String

    ''' <summary>
    ''' Drops the shared Civil 3D application, document and database references held in
    ''' DLLC3DDLLCommands, along with the selected alignment. Load reads g_oCivilApp.Path, so they
    ''' must be set again before the form is shown another time.
    ''' </summary>
    Private Sub frmAlinhamentoHorizontal_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If Not DLLC3DDLLCommands.g_oCivilApp Is Nothing Then
                DLLC3DDLLCommands.g_oCivilApp = Nothing
            End If

            If Not DLLC3DDLLCommands.g_oAeccDoc Is Nothing Then
                DLLC3DDLLCommands.g_oAeccDoc = Nothing
            End If
            If Not DLLC3DDLLCommands.g_oAeccDb Is Nothing Then
                DLLC3DDLLCommands.g_oAeccDb = Nothing
            End If
            g_oAlignment = Nothing
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the default report path from the drawing name, sets the default station increment,
    ''' hides the progress widgets until a report runs, then creates six columns from the captions
    ''' and fills the grid.
    ''' </summary>
    Private Sub frmAlinhamentoHorizontal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            g_sFileName = DLLC3DDLLCommands.g_oCivilApp.Path
            Dim aDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim aDb As Database = aDoc.Database
            Dim strFileName As String = aDoc.Name

            ' The report path is the text getDiretorio returns for the drawing's name, followed by
            ' the fixed file name.
            g_reportFileName = getDiretorio(strFileName) & "RelAlinhamentoHorizontal.xls"
            ' Sets 50 when General.GetUnitStr returns Feet and 25 otherwise; ExecuteButton_Click
            ' refuses any increment below 0.01.
            DataExtractorAlinhamentoHorizontal.g_staInc = GetDefaultInc()
            ReportFileNameEdit.Text = g_reportFileName

            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            Call GetCaptions()
            Me.ListView.Columns.Add(sCaptionArr(0), 40, HorizontalAlignment.Left)
            Me.ListView.Columns.Add(sCaptionArr(1), 100, HorizontalAlignment.Left)
            Me.ListView.Columns.Add(sCaptionArr(2), 100, HorizontalAlignment.Left)
            Me.ListView.Columns.Add(sCaptionArr(3), 80, HorizontalAlignment.Left)
            Me.ListView.Columns.Add(sCaptionArr(4), 80, HorizontalAlignment.Left)
            Me.ListView.Columns.Add(sCaptionArr(5), 80, HorizontalAlignment.Left)

            FillGrid()
            ' The station boxes stay disabled until a row is selected, because that selection is
            ' what sets g_oAlignment and the stored stations.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one checked row per alignment, first the document's siteless alignments and then those
    ''' of each site in the database. Each alignment goes into g_alignArr at the position of its
    ''' row. Returns without adding rows when there are no sites and no siteless alignments.
    ''' </summary>
    Private Sub FillGrid()
        If DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0 Then
            Exit Sub
        End If

        Dim oSite As AeccSite
        Dim oAlignment As AeccAlignment
        Dim AlignCnt As Long = 0
        Dim AlignTotalCnt As Long = 0
        Dim sStaIncrement As String

        'Process the alignments outside sites first.
        AlignTotalCnt = DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count
        ' The array is grown before each batch, keeping earlier entries, so AlignCnt stays within
        ' its bounds; with 3 siteless alignments the upper bound becomes 3.
        ReDim Preserve g_alignArr(AlignTotalCnt)
        For Each oAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
            sStaIncrement = oAlignment.StationIndexIncrement
            Dim lviAlign As New ListViewItem
            lviAlign.SubItems.Add(oAlignment.Name)
            lviAlign.SubItems.Add(oAlignment.Description)
            ' Stations are shown as the text formataEstacaExibeAlinhHorizontal returns. The edit
            ' boxes and the report later parse this same text back with Util.valorEstaca.
            lviAlign.SubItems.Add(formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
            lviAlign.SubItems.Add(formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
            lviAlign.SubItems.Add(oAlignment.StationIndexIncrement)
            lviAlign.Checked = True
            ' Turning on the select-all box fires CheckBox1_CheckedChanged, which checks every row
            ' already in the list.
            Me.CheckBox1.Checked = True

            g_alignArr(AlignCnt) = oAlignment
            AlignCnt += 1
            ListView.Items.Add(lviAlign)
        Next

        'Process the site alignments.
        For Each oSite In DLLC3DDLLCommands.g_oAeccDb.Sites
            ' The running total grows by each site's count, and the array is regrown while keeping
            ' the entries stored so far. Example: 2 siteless alignments plus a site with 3 gives
            ' rows 0 to 4 and an upper bound of 5.
            AlignTotalCnt += oSite.Alignments.Count
            ReDim Preserve g_alignArr(AlignTotalCnt)
            For Each oAlignment In oSite.Alignments
                sStaIncrement = oAlignment.StationIndexIncrement
                Dim lviAlign As New ListViewItem
                lviAlign.SubItems.Add(oAlignment.Name)
                lviAlign.SubItems.Add(oAlignment.Description)
                lviAlign.SubItems.Add(formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
                lviAlign.SubItems.Add(formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
                lviAlign.SubItems.Add(oAlignment.StationIndexIncrement)
                lviAlign.Checked = True
                Me.CheckBox1.Checked = True

                g_alignArr(AlignCnt) = oAlignment
                AlignCnt += 1
                ListView.Items.Add(lviAlign)
            Next
        Next

        If (AlignTotalCnt = 0) Then Exit Sub

    End Sub

    Private Sub GetCaptions()
        ReDim sCaptionArr(6)
        sCaptionArr(0) = "Incluir"
        sCaptionArr(1) = "Nome"
        sCaptionArr(2) = "Descrição"
        sCaptionArr(3) = "Estaca Inicial"
        sCaptionArr(4) = "Estaca Final"
        sCaptionArr(5) = "Valor da Estaca"
    End Sub

    Private Function GetDefaultInc() As Double
        If General.GetUnitStr = "Feet" Then
            GetDefaultInc = 50
        Else
            GetDefaultInc = 25
        End If
    End Function

    ''' <summary>
    ''' Passes a raw station through the display format and back with Util.valorEstaca. The
    ''' alignment's limits are then compared in the same form as a value parsed from an edit box.
    ''' </summary>
    Private Function GetRoundedStationVal(rawVal As Double, oAlignment As AeccAlignment) As Double
        Return Util.valorEstaca(formataEstacaExibeAlinhHorizontal(oAlignment, rawVal), oAlignment)
    End Function

    ''' <summary>
    ''' Opens the context help topic for this report from the reports help file, keeping the
    ''' returned window handle in General.
    ''' </summary>
    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            Dim n As Long = 0
            Dim sHelpFile As String = General.getReportsHelpFile()
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(n, sHelpFile, General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Beeps on any character other than a digit, backspace, '.', '+' or '-'. e.Handled is left
    ''' unset, so the character is still entered.
    ''' </summary>
    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            If (e.KeyChar <> ControlChars.Back) And (e.KeyChar < Chr(Keys.D0) Or e.KeyChar > Chr(Keys.D9)) And (e.KeyChar <> ".") And (e.KeyChar <> "+") And (e.KeyChar <> "-") Then
                Beep()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the typed end station when the box loses focus. Text that fails to parse restores
    ''' the last accepted end. A value past the alignment's rounded end, or below the current start,
    ''' is replaced by the alignment's EndingStation. The result is stored and rewritten in display
    ''' form, and through TextChanged it reaches the selected row.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim endSta As Double
            Dim selItem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then selItem = ListView.SelectedItems(0)
            ' With no selected row or alignment, the box is simply cleared.
            If (g_oAlignment Is Nothing) Or (selItem Is Nothing) Then
                Me.EndStaEdit.Text = ""
                Exit Sub
            End If
            Try
                endSta = Util.valorEstaca(EndStaEdit.Text, g_oAlignment)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                endSta = g_EndStation
            End Try
            If (endSta > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment)) Or (endSta < g_StartStation) Then
                MsgBox("The EndStation Value is out of range")
                endSta = g_oAlignment.EndingStation
            End If
            g_EndStation = endSta

            EndStaEdit.Text = formataEstacaExibeAlinhHorizontal(g_oAlignment, endSta)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Copies every edit into the selected row's end-station subitem, which ExecuteButton_Click
    ''' reads when building the report.
    ''' </summary>
    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Dim objItem As ListViewItem
        If ListView.SelectedItems.Count > 0 Then objItem = ListView.SelectedItems(0)
        If Not objItem Is Nothing Then
            objItem.SubItems(nStationEndIndex).Text = EndStaEdit.Text
        End If

    End Sub

    Private Sub StartStaEdit_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        If (e.KeyChar <> ControlChars.Back) And (e.KeyChar < Chr(Keys.D0) Or e.KeyChar > Chr(Keys.D9)) And (e.KeyChar <> ".") And (e.KeyChar <> "+") And (e.KeyChar <> "-") Then
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors EndStaEdit_LostFocus for the start. A value above g_EndStation, or below the
    ''' alignment's rounded start, falls back to the alignment's StartingStation.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Dim startSta As Double
            Dim selItem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then selItem = ListView.SelectedItems(0)
            If (g_oAlignment Is Nothing) Or (selItem Is Nothing) Then
                Me.StartStaEdit.Text = ""
                Exit Sub
            End If
            Try
                startSta = Util.valorEstaca(StartStaEdit.Text, g_oAlignment)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                startSta = g_StartStation
            End Try
            ' Example: with g_EndStation at 500, a typed 600 fails the first test, so the start is
            ' reset to the alignment's StartingStation.
            If (startSta > g_EndStation) Or (startSta < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment)) Then
                MsgBox("The StartStation Value is out of range")
                startSta = g_oAlignment.StartingStation
            End If
            g_StartStation = startSta

            StartStaEdit.Text = formataEstacaExibeAlinhHorizontal(g_oAlignment, startSta)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the selected row's start-station subitem in step with the box text.
    ''' </summary>
    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim objItem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then objItem = ListView.SelectedItems(0)
            If Not objItem Is Nothing Then
                objItem.SubItems(nStationStartIndex).Text = StartStaEdit.Text
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus

    End Sub

    ''' <summary>
    ''' Performs the same cleanup as FormClosed and then closes the form. ExecuteButton_Click also
    ''' calls this when the lock check returns a message.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            If Not DLLC3DDLLCommands.g_oCivilApp Is Nothing Then
                DLLC3DDLLCommands.g_oCivilApp = Nothing
            End If
            If Not DLLC3DDLLCommands.g_oAeccDoc Is Nothing Then
                DLLC3DDLLCommands.g_oAeccDoc = Nothing
            End If
            If Not DLLC3DDLLCommands.g_oAeccDb Is Nothing Then
                DLLC3DDLLCommands.g_oAeccDb = Nothing
            End If
            g_oAlignment = Nothing
            Me.Close()
            MyBase.Dispose()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows and cancels on any non-empty text from Util.ChecaHardLock, then checks the increment.
    ''' It writes the report header, then appends each checked row's alignment with the start and
    ''' end parsed from that row's subitems, advancing the progress bar. Finally it opens the
    ''' finished file.
    ''' </summary>
    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            Dim retorno As String = Util.ChecaHardLock()
            If retorno <> "" Then
                MsgBox(retorno)
                CancelButton_Click(sender, e)
                Exit Sub
            End If

            If ListView.Items.Count = 0 Then
                Exit Sub
            End If

            If (DataExtractorAlinhamentoHorizontal.g_staInc < 0.01) Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If

            Dim i As Integer

            Dim itemNum As Integer
            For i = 0 To ListView.Items.Count - 1
                If ListView.Items(i).Checked = True Then itemNum += 1
            Next

            ' After the header the bar sits at 10, and each checked row adds 90 divided by the
            ' number of checked rows; with 4 checked rows that is 22.5 each. The bar is capped at
            ' 100.
            Dim increment As Single
            increment = 90 / itemNum

            Dim oRowItem As ListViewItem
            Dim oAlignment As AeccAlignment
            Dim dStartStation, dEndStation As Double
            Dim strStatus As String
            Dim lNextRow As Long

            progressBarGroup.Enabled = False
            progressBarGroup.Enabled = True
            progressBarGroup.Visible = True
            ProgressBar.Visible = True

            ' A non-empty status from the header write ends the run before any alignment is
            ' appended.
            strStatus = ReportWriter.WriteReportHeader(g_reportFileName, "ALINHAMENTOHORIZONTAL", "")
            If strStatus <> "" Then
                MsgBox(strStatus)
                Exit Sub
            End If

            ProgressBar.Value = 10
            ' The first alignment's data is appended starting at row 4 of the sheet.
            lNextRow = 4

            For i = 0 To ListView.Items.Count - 1
                oRowItem = ListView.Items(i)
                If oRowItem.Checked = True Then
                    ' The row's Index is used as the g_alignArr slot, which holds because FillGrid
                    ' added rows and array entries in the same order.
                    oAlignment = g_alignArr(oRowItem.Index)
                    If oAlignment Is Nothing = False Then
                        dStartStation = Util.valorEstaca(oRowItem.SubItems(nStationStartIndex).Text, oAlignment)
                        dEndStation = Util.valorEstaca(oRowItem.SubItems(nStationEndIndex).Text, oAlignment)

                        ' Each append call returns the next lNextRow as numeric text for the
                        ' following alignment. Any non-numeric return is treated as a message and
                        ' ends the report.
                        Dim sStatus As String = ReportWriter.AppendReportAlinhamentoHorizontal(oAlignment, dStartStation, dEndStation, g_reportFileName, lNextRow)
                        If IsNumeric(sStatus) Then
                            lNextRow = Convert.ToInt32(sStatus)
                        Else
                            MsgBox(sStatus)
                            Exit Sub
                        End If

                        If ProgressBar.Value + increment > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value += increment
                        End If
                    End If
                End If
                Err.Number = 1
            Next
            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            General.OpenFileByDefaultBrowser(g_reportFileName)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected row's station text into the boxes, parses it into g_StartStation and
    ''' g_EndStation, and makes its alignment the one the boxes validate against. When the selection
    ''' becomes empty, every line that uses SelectedItems(0) errors, and On Error Resume Next skips
    ''' it, leaving the previous values in place.
    ''' </summary>
    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        On Error Resume Next
        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationEndIndex).Text
        g_StartStation = Util.valorEstaca(StartStaEdit.Text, g_alignArr(ListView.SelectedItems(0).Index))
        g_EndStation = Util.valorEstaca(EndStaEdit.Text, g_alignArr(ListView.SelectedItems(0).Index))
        g_oAlignment = g_alignArr(ListView.SelectedItems(0).Index)
    End Sub

    ''' <summary>
    ''' Lets the user pick the .xls output path. Cancelling the dialog keeps the current path.
    ''' </summary>
    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Try
            Dim saveDlg As New SaveFileDialog
            With saveDlg
                .DefaultExt = "xls"
                .Title = "Select a XLS File"
                .Filter = "XLS Files|*.XLS"
                .FilterIndex = 1
                .ValidateNames = True
                .FileName = g_reportFileName
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    g_reportFileName = saveDlg.FileName
                    ReportFileNameEdit.Text = g_reportFileName
                Else
                    Exit Sub
                End If
            End With
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks or unchecks every row to match the select-all box; only checked rows are written to
    ''' the report.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            Dim i As Integer
            If (Me.CheckBox1.Checked = True) Then
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items(i).Checked = True
                Next
            Else
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items(i).Checked = False
                Next
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

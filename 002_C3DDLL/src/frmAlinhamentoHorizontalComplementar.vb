' Builds a dialog that lists the Civil 3D alignments in the active drawing, siteless ones first
' and then each site's. The user picks which alignments to include and can narrow each one's
' station range. The checked alignments are written to an XLS report, which is then opened. Load
' checks the hard lock, sets the default report path and station increment, then FillGrid adds the
' rows and fills an alignment array whose positions match the row indexes. Selecting a row loads
' its stations into two edit boxes, which are validated on LostFocus and written back to the row.
' The shared DLLC3DDLLCommands objects must be set before the form loads, and closing or
' cancelling clears them.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.Runtime
Imports C3DDLL.C3DDLL


Public Class frmAlinhamentoHorizontalComplementar

    ''' <summary>
    ''' Alignment of the selected row. The station edit handlers parse and check against it, and
    ''' they clear their box while it is Nothing.
    ''' </summary>
    Private g_oAlignment As AeccAlignment
    Private g_sFileName As String
    Private g_reportFileName As String 'the file name for report
    ''' <summary>
    ''' Parsed start and end stations of the selected row. Each LostFocus handler uses the other one
    ''' as its inner limit, so the start cannot pass the end and the end cannot fall below the
    ''' start.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double

    ''' <summary>
    ''' Column positions equal SubItems indexes because a new ListViewItem already holds subitem 0,
    ''' the checkbox column, before the first Add. The increment column sits at nLastIndex + 1,
    ''' which is 5.
    ''' </summary>
    Const nIncludeIndex = 0
    Const nNameIndex = 1
    Const nDescriptionIndex = 2
    Const nStationStartIndex = 3
    Const nStationEndIndex = 4
    Const nLastIndex = 4

    ''' <summary>
    ''' Alignments in the same order as the list rows, so a row's Index selects its alignment; this
    ''' holds only while rows are not sorted or removed. The upper bound is the alignment count, so
    ''' the last slot stays Nothing.
    ''' </summary>
    Private g_alignArr() As Object

    Private sCaptionArr() As String

    ''' <summary>
    ''' Clears the shared Civil 3D references, so they must be set again before the form can load
    ''' another time. Only Autodesk runtime exceptions are caught here and in the other handlers.
    ''' </summary>
    Private Sub frmAlinhamentoHorizontalComplementar_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub frmAlinhamentoHorizontalComplementar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' An empty string means the hard lock check passed. Any other text is shown, and the
            ' form closes through the cancel path.
            Dim sWrn As String = Util.ChecaHardLock()
            If (Not sWrn = "") Then
                MsgBox(sWrn)
                CancelButton_Click(sender, e)
                Exit Sub
            End If

            g_sFileName = DLLC3DDLLCommands.g_oCivilApp.Path

            Dim oAcadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

            Dim oAcadDb As Autodesk.AutoCAD.DatabaseServices.Database = oAcadDoc.Database
            Dim stCurrentDocument As String = oAcadDoc.Name
            ' The default report is placed in the folder that Util.getDiretorio returns for the
            ' drawing's name.
            g_reportFileName = Util.getDiretorio(stCurrentDocument) & "RelAlinhamentoHorizontalComplementar.xls"

            ' Stored in a shared field of DataExtractorAlinhamentoHorizontal, where
            ' ExecuteButton_Click later checks it.
            DataExtractorAlinhamentoHorizontal.g_staInc = GetDefaultInc()

            ReportFileNameEdit.Text = g_reportFileName

            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100

            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            ' Captions must exist before the columns are added, because each Add reads its header
            ' from sCaptionArr.
            GetCaptions()

            ListView.Columns.Add(sCaptionArr(nIncludeIndex), 40, HorizontalAlignment.Left)
            'Nome do alinhamento
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            'Descrição
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            'End station
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)
            'Station Increment
            ListView.Columns.Add(sCaptionArr(nLastIndex + 1), 80, HorizontalAlignment.Left)

            FillGrid()

            ' The station boxes stay disabled until a row is selected, since their handlers need a
            ' selected row and g_oAlignment.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one checked row per alignment and stores each alignment in g_alignArr at its row's
    ''' position. Nothing is added when the drawing has neither sites nor siteless alignments.
    ''' </summary>
    Private Sub FillGrid()

        Dim oAeccSite As AeccSite
        Dim alignIndex As Long 'counter of the alignments found in the sites
        Dim oAlign As AeccAlignment
        Dim alignCount As Long
        Dim sStaIncrement As String

        If Not (DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0) Then

            'Get the siteless alignments first
            alignIndex = 0
            alignCount = DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count()
            ' Gives alignCount + 1 slots. Each site below adds its own count and regrows with
            ' Preserve, so earlier entries survive. Example: 2 siteless alignments and a site with
            ' 3 give an upper bound of 5, with slots 0 to 4 filled.
            ReDim Preserve g_alignArr(alignCount)

            For Each oAlign In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless

                sStaIncrement = oAlign.StationIndexIncrement

                ' Station cells hold text formatted by formataEstacaExibeAlinhHorizontal. The
                ' selection and report code parse it back with Util.valorEstaca, so the cell
                ' format must stay parsable.
                Dim aliItem As New ListViewItem
                'Name
                aliItem.SubItems.Add(oAlign.Name)
                ' Description
                aliItem.SubItems.Add(oAlign.Description)
                'Start station
                aliItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlign, oAlign.StartingStation))
                'End Station
                aliItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlign, oAlign.EndingStation))

                'Station increment
                aliItem.SubItems.Add(oAlign.StationIndexIncrement)

                aliItem.Checked = True

                ' Checking the header box fires CheckBox1_CheckedChanged only when its value
                ' actually changes, which is on the first row added.
                CheckBox1.Checked = True

                g_alignArr(alignIndex) = oAlign
                alignIndex = alignIndex + 1

                'Add this item to listview
                ListView.Items.Add(aliItem)

            Next

            For Each oAeccSite In DLLC3DDLLCommands.g_oAeccDb.Sites
                'get the number of alignments in this site
                alignCount = alignCount + oAeccSite.Alignments.Count
                'Redim the array to adequate it to the number of alignments found
                ReDim Preserve g_alignArr(alignCount)

                For Each oAlign In oAeccSite.Alignments

                    sStaIncrement = oAlign.StationIndexIncrement

                    Dim aliItem As New ListViewItem

                    'Name
                    aliItem.SubItems.Add(oAlign.Name)
                    ' Description
                    aliItem.SubItems.Add(oAlign.Description)
                    'Start station
                    aliItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlign, oAlign.StartingStation))
                    'End Station
                    aliItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlign, oAlign.EndingStation))

                    'Station increment
                    aliItem.SubItems.Add(oAlign.StationIndexIncrement)
                    aliItem.Checked = True
                    CheckBox1.Checked = True

                    ' alignIndex continues from the siteless count, keeping array slots aligned
                    ' with row indexes across all sites.
                    g_alignArr(alignIndex) = oAlign
                    alignIndex = alignIndex + 1

                    ListView.Items.Add(aliItem)

                Next

            Next

            If alignCount = 0 Then
                Exit Sub
            End If
        End If
    End Sub

    Private Sub GetCaptions()
        ' An upper bound of nLastIndex + 2 gives slots 0 to 6; slots 0 to 5 hold the six column
        ' headers.
        ReDim sCaptionArr(nLastIndex + 2)

        'Include
        sCaptionArr(nIncludeIndex) = "Incluir"
        'Nome do alinhamento
        sCaptionArr(nNameIndex) = "Nome"
        'Descrição
        sCaptionArr(nDescriptionIndex) = "Descrição"
        'Estaca Inicial
        sCaptionArr(nStationStartIndex) = "Estaca Inicial"
        'Estaca final
        sCaptionArr(nStationEndIndex) = "Estaca Final"
        'Station Increment
        sCaptionArr(nLastIndex + 1) = "Valor da Estaca"
    End Sub

    ''' <summary>
    ''' Only the exact unit string "Feet" yields 50; any other unit yields 25.
    ''' </summary>
    Private Function GetDefaultInc() As Double
        If (General.GetUnitStr() = "Feet") Then
            GetDefaultInc = 50.0
        Else
            GetDefaultInc = 25.0
        End If

    End Function

    ''' <summary>
    ''' Rounds a raw station the way it is displayed, by formatting it and parsing the text back.
    ''' The limits in the LostFocus handlers then match what the user sees, so typing the displayed
    ''' end station is not rejected as past a slightly larger raw value.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double
        GetRoundedStationVal = Util.valorEstaca(Util.formataEstacaExibeAlinhHorizontal(oAlignment, rawVal), oAlignment)
    End Function

    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            Dim hWndChm As Long
            hWndChm = 0&
            Dim sHelpFileName As String

            sHelpFileName = General.getReportsHelpFile
            ' Opens the reports help file at this report's topic and keeps the returned handle in
            ' General.ReportsHH_hWnd.
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(hWndChm, sHelpFileName, General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            ' Only beeps. It does not set e.Handled, so the key is still entered; bad text is
            ' caught when valorEstaca parses it on LostFocus.
            If (e.KeyChar <> Chr(8)) And ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And (e.KeyChar <> "."c) And (e.KeyChar <> "+") And (e.KeyChar <> "-") Then
                Beep()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Parses the typed end station and accepts it only between g_StartStation and the rounded
    ''' ending station, inclusive. A parse failure falls back to the last accepted end, and an
    ''' out-of-range value resets to the raw ending station. The formatted result is shown again,
    ''' which also updates the row through TextChanged.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try

            Dim station As Double
            Dim lvItem As ListViewItem

            If ListView.SelectedItems.Count > 0 Then lvItem = ListView.SelectedItems().Item(0)

            ' Without a selected row and alignment there are no limits to check against, so the
            ' box is cleared.
            If (g_oAlignment Is Nothing) Or (lvItem Is Nothing) Then
                EndStaEdit.Text = ""

                Exit Sub
            End If

            Try
                station = Util.valorEstaca(EndStaEdit.Text, g_oAlignment)
            Catch exStation As Autodesk.AutoCAD.Runtime.Exception

                MsgBox("Please input right format for station.")

                station = g_EndStation
            End Try

            ' Example: with g_StartStation at 100 and a rounded end of 500, the value 500 is kept,
            ' while 600 or 80 shows the message and resets to the ending station.
            If (Not (station > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment)) And Not (station < g_StartStation)) Then
            Else
                MsgBox("The EndStation Value is out of range")

                station = g_oAlignment.EndingStation
            End If

            g_EndStation = station
            EndStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, station)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged

        Dim lvItem As ListViewItem

        If ListView.SelectedItems.Count > 0 Then lvItem = ListView.SelectedItems().Item(0)

        If Not (lvItem Is Nothing) Then
            ' Edits are written back into the selected row. ExecuteButton_Click reads each row's
            ' station range from these cells, so every alignment keeps its own range.
            lvItem.SubItems(nStationEndIndex).Text = EndStaEdit.Text
        End If
    End Sub

    ''' <summary>
    ''' Uses the same character filter as the end station box, without a Try block.
    ''' </summary>
    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        If (e.KeyChar <> Chr(8)) And ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And (e.KeyChar <> "."c) And (e.KeyChar <> "+") And (e.KeyChar <> "-") Then
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors EndStaEdit_LostFocus. Valid values lie from the rounded starting station up to
    ''' g_EndStation. A parse failure keeps the last accepted start, and an out-of-range value
    ''' resets to the raw starting station.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Dim station As Double
            Dim lvItem As ListViewItem

            If ListView.SelectedItems.Count > 0 Then lvItem = ListView.SelectedItems().Item(0)

            If (g_oAlignment Is Nothing) Or (lvItem Is Nothing) Then
                StartStaEdit.Text = ""

                Exit Sub
            End If

            Try
                station = Util.valorEstaca(StartStaEdit.Text, g_oAlignment)
            Catch exStation As Autodesk.AutoCAD.Runtime.Exception

                MsgBox("Please input right format for station.")

                station = g_StartStation
            End Try

            ' Example: with a rounded start of 0 and g_EndStation at 500, the value 0 is kept,
            ' while 520 shows the message and resets to the starting station.
            If (Not (station > g_EndStation) And Not (station < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment))) Then

            Else
                MsgBox("The StartStation Value is out of range")

                station = g_oAlignment.StartingStation
            End If

            g_StartStation = station
            StartStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, station)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim lvItem As ListViewItem

            If ListView.SelectedItems.Count > 0 Then lvItem = ListView.SelectedItems().Item(0)

            If Not (lvItem Is Nothing) Then
                lvItem.SubItems(nStationStartIndex).Text = StartStaEdit.Text
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus
        Exit Sub
    End Sub

    ''' <summary>
    ''' Also called from Load and ExecuteButton_Click when the hard lock check fails. It clears the
    ''' shared references before closing the form.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing

            Me.Close()
            MyBase.Dispose()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the report header, then one block per checked row using that row's station cells,
    ''' advances the progress bar and opens the file.
    ''' </summary>
    Private Sub ExecuteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try

            Dim sErr As String
            sErr = Util.ChecaHardLock()
            If (Not sErr = "") Then
                MsgBox(sErr)
                Call CancelButton_Click(sender, e)
                Exit Sub
            End If

            If (ListView.Items.Count = 0) Then
                Exit Sub
            End If


            ' The increment is the shared value set in Load. The 0.01 floor also rejects zero and
            ' negative values.
            If (DataExtractorAlinhamentoHorizontal.g_staInc < 0.01) Then ' To avoid report rows consumption
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If

            Dim index As Integer
            Dim count As Integer
            Dim nextRow As Long
            Dim Increm As Single
            Dim oAlign As AeccAlignment
            Dim lvItem As ListViewItem

            count = 0
            For index = 0 To ListView.Items.Count - 1
                If (ListView.Items(index).Checked) Then
                    count = count + 1
                End If
            Next index

            ' The header takes the first 10 percent of the bar, and the other 90 is split among
            ' the checked rows. With 3 rows, each adds 30, giving 10, 40, 70 and 100. With no
            ' checked rows the division gives infinity, but no row uses it, so only the header is
            ' written.
            Increm = 90 / count


            progressBarGroup.Enabled = False
            progressBarGroup.Enabled = True

            progressBarGroup.Visible = True
            ProgressBar.Visible = True

            Dim err_Text As String
            ' A non-empty return is an error message and stops the run before any rows are
            ' written.
            err_Text = ReportWriter.WriteReportHeader(g_reportFileName, "ALINHAMENTOHORIZONTALCOMPLEMENTAR", "")
            If (Not err_Text = "") Then
                MsgBox(err_Text)
                Exit Sub
            End If
            ' Update the progress bar
            ProgressBar.Value = 10

            Dim sta_inic As Double
            Dim sta_final As Double
            Dim append_Text As String

            ' Sheet row where the first alignment block starts. Each append call returns the next
            ' free row as text, and that row is passed to the following call.
            nextRow = 4 'First the alignments

            For index = 0 To ListView.Items.Count - 1
                lvItem = ListView.Items(index)
                If (lvItem.Checked) Then
                    ' Relies on g_alignArr positions matching row indexes, as set up in FillGrid.
                    oAlign = g_alignArr(lvItem.Index)
                    If Not (oAlign Is Nothing) Then

                        ' Ranges come from the row cells, so each alignment uses its own edited
                        ' range, and rows never edited use their displayed full range.
                        sta_inic = Util.valorEstaca(lvItem.SubItems(nStationStartIndex).Text, oAlign)
                        sta_final = Util.valorEstaca(lvItem.SubItems(nStationEndIndex).Text, oAlign)

                        append_Text = ReportWriter.AppendReportAlinhamentoHorizontalComplementar(oAlign, sta_inic, sta_final, g_reportFileName, nextRow)
                        ' A numeric return is the next row. Anything else is treated as an error
                        ' message and ends the run before the remaining rows.
                        If (IsNumeric(append_Text)) Then
                            nextRow = Convert.ToInt32(append_Text)
                        Else
                            MsgBox(append_Text)
                            Exit Sub
                        End If
                        ' Caps the value at the bar's maximum of 100.
                        If ((ProgressBar.Value + Increm) > 100) Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = ProgressBar.Value + Increm
                        End If
                    End If
                End If
                Err.Number = 1

            Next index

            ProgressBar.Value = 100

            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            ' Opens the finished report with the default program.
            General.OpenFileByDefaultBrowser(g_reportFileName)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' On Error Resume Next keeps running the lines after a failing one. When the selection becomes
    ''' empty, Item(0) fails, so the boxes keep their last text and g_oAlignment keeps the last
    ''' alignment. Setting the box text fires the TextChanged handlers, which write the same text
    ''' back to the row.
    ''' </summary>
    Private Sub ListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged

        On Error Resume Next

        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True

        StartStaEdit.Text = ListView.SelectedItems.Item(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems.Item(0).SubItems(nStationEndIndex).Text

        ' The limits are parsed with the row's own alignment before g_oAlignment is switched, so
        ' they belong to the newly selected row.
        g_StartStation = Util.valorEstaca(StartStaEdit.Text, g_alignArr(ListView.SelectedItems.Item(0).Index))
        g_EndStation = Util.valorEstaca(EndStaEdit.Text, g_alignArr(ListView.SelectedItems.Item(0).Index))

        g_oAlignment = g_alignArr(ListView.SelectedItems.Item(0).Index)

    End Sub

    ''' <summary>
    ''' The file is only chosen here, not written. Cancelling the dialog keeps the previous report
    ''' name.
    ''' </summary>
    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Try
            Dim saveFileDialog As New System.Windows.Forms.SaveFileDialog

            With saveFileDialog
                .DefaultExt = "xls"
                .Title = "Select a XLS File"
                .Filter = "XLS Files|*.XLS"
                .FilterIndex = 1
                .ValidateNames = True


                .FileName = g_reportFileName

                If (.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                    g_reportFileName = saveFileDialog.FileName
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
    ''' Checks or unchecks every row to match the box. It is also fired from FillGrid when the box
    ''' first becomes checked.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            Dim index As Integer

            If Not (CheckBox1.Checked = False) Then
                For index = 0 To ListView.Items.Count - 1
                    ListView.Items(index).Checked = True
                Next index
            Else
                For index = 0 To ListView.Items.Count - 1
                    ListView.Items(index).Checked = False
                Next index

            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class

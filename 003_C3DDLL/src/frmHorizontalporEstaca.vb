' Lets the user pick alignments from the active Civil 3D drawing, adjust each one's start and end
' station, and write a spreadsheet report for the checked ones. Load checks the hard lock, builds
' the list columns and adds one row per alignment, filling g_alignArr in the same order so a row's
' Index finds its alignment. Selecting a row loads its stations into two edit boxes. Edits are
' range-checked when a box loses focus and copied back into the row text. Execute parses each
' checked row's station text and appends that range to the report file, which defaults to the
' drawing's folder.
Imports Acad = Autodesk.AutoCAD.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports ACADAPP = Autodesk.AutoCAD.ApplicationServices
Imports C3DDLL.C3DDLL

Public Class frmHorizontalporEstaca

    ''' <summary>
    ''' Alignment of the currently selected row. It is set by ListView_SelectedIndexChanged and
    ''' needed by both LostFocus validators.
    ''' </summary>
    Dim g_oAlignment As AeccAlignment
    Dim g_sFileName As String
    Dim g_reportFileName As String
    ''' <summary>
    ''' Parsed start and end station of the selected row. Each validator uses the other field as its
    ''' bound, so start never passes end.
    ''' </summary>
    Dim g_StartStation As Double
    Dim g_EndStation As Double
    ''' <summary>
    ''' Indices into ListViewItem.SubItems. SubItems(0) is the item itself, holding the checkbox and
    ''' empty text, so the first added sub-item, Name, sits at 1.
    ''' </summary>
    Const nIncludeIndex As Integer = 0
    Const nNameIndex As Integer = 1
    Const nDescriptionIndex As Integer = 2
    Const nStationStartIndex As Integer = 3
    Const nStationEndIndex As Integer = 4
    Const nLastIndex As Integer = 4
    ''' <summary>
    ''' Parallel to the ListView rows: entry k is the alignment shown in row k.
    ''' </summary>
    Dim g_alignArr() As Object
    Dim sCaptionArr() As String

    Private Sub frmHorizontalporEstaca_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Clears the shared command-level Civil 3D references so they are not held after the
            ' form closes.
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    Private Sub frmHorizontalporEstaca_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' A non-empty result is a message to show, and the form then closes without loading.
            Dim performChecking As String = C3DDLL.Util.ChecaHardLock()
            If performChecking <> "" Then
                MsgBox(performChecking)
                CancelButton_Click(sender, e)
                Exit Sub
            End If
            Dim SitArr(4) As Object
            g_sFileName = DLLC3DDLLCommands.g_oCivilApp.Path
            Dim doc As Document
            doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim db As Database = doc.Database
            Dim sDwgFileName As String = doc.Name
            ' The default report goes next to the drawing, in the folder returned by getDiretorio,
            ' under a fixed file name.
            g_reportFileName = C3DDLL.Util.getDiretorio(sDwgFileName) & "RelHorizontalporEstaca.xls"
            ' Seeds the shared station increment that ExecuteButton_Click later requires to be at
            ' least 0.01.
            DataExtractorHorizontalPorEstaca.g_staInc = GetDefaultInc()
            ReportFileNameEdit.Text = g_reportFileName
            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False
            GetCaptions()

            ListView.Columns.Add(sCaptionArr(nIncludeIndex), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(5), 80, HorizontalAlignment.Left)

            FillGrid()

            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False

        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Siteless alignments are listed first, then each site's alignments in turn. Because the array
    ''' index advances with every added row, row and array stay aligned.
    ''' </summary>
    Private Sub FillGrid()
        If DLLC3DDLLCommands.g_oAeccDb.Sites.Count <> 0 Or DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count <> 0 Then

            Dim index As Long

            index = 0
            Dim nCount As Long = DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count
            ' ReDim to nCount gives nCount+1 slots. With 2 siteless alignments and one site of 3,
            ' the bound grows 2 then 5, and entries 0 to 4 are filled.
            ReDim Preserve g_alignArr(nCount)

            For Each oAlignment As AeccAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
                Dim strIncrement As String = oAlignment.StationIndexIncrement
                Dim rowItem As ListViewItem = New ListViewItem()
                rowItem.SubItems.Add(oAlignment.Name)
                rowItem.SubItems.Add(oAlignment.Description)
                ' Siteless rows format stations with formataEstacaExibeHorizontalPorEstaca, while
                ' site rows below use GetStationStringWithEquations.
                rowItem.SubItems.Add(Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, oAlignment.StartingStation))
                rowItem.SubItems.Add(Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, oAlignment.EndingStation))
                rowItem.SubItems.Add(oAlignment.StationIndexIncrement)
                rowItem.Checked = True
                ' Any added row turns on the select-all box. Its CheckedChanged handler then
                ' checks every row present at that moment.
                Me.CheckBox1.Checked = True
                g_alignArr(index) = oAlignment
                index = index + 1
                ListView.Items.Add(rowItem)
            Next

            For Each oSite As AeccSite In DLLC3DDLLCommands.g_oAeccDb.Sites
                nCount = nCount + oSite.Alignments.Count
                ' Preserve keeps the siteless entries already stored while growing the array by
                ' this site's alignment count.
                ReDim Preserve g_alignArr(nCount)
                For Each oAlignment As AeccAlignment In oSite.Alignments
                    Dim rowItem As ListViewItem = New ListViewItem()
                    Dim strIncrement As String = oAlignment.StationIndexIncrement
                    rowItem.SubItems.Add(oAlignment.Name)
                    rowItem.SubItems.Add(oAlignment.Description)
                    rowItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oAlignment.StartingStation))
                    rowItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oAlignment.EndingStation))

                    rowItem.SubItems.Add(oAlignment.StationIndexIncrement)
                    rowItem.Checked = True
                    Me.CheckBox1.Checked = True
                    g_alignArr(index) = oAlignment
                    index = index + 1
                    ListView.Items.Add(rowItem)
                Next
            Next
        End If
    End Sub

    Private Sub GetCaptions()
        ReDim sCaptionArr(6)
        sCaptionArr(nIncludeIndex) = "Incluir"
        sCaptionArr(nNameIndex) = "Nome"
        sCaptionArr(nDescriptionIndex) = "Descrição"
        sCaptionArr(nStationStartIndex) = "Estaca Inicial"
        sCaptionArr(nStationEndIndex) = "Estaca Final"
        sCaptionArr(5) = "Valor da Estaca"
    End Sub

    ''' <summary>
    ''' Returns 50 when General.GetUnitStr gives "Feet" and 25 for any other unit string.
    ''' </summary>
    Private Function GetDefaultInc() As Double
        Dim dValue As Double
        Select Case General.GetUnitStr()
            Case "Feet"
                dValue = 50
            Case Else
                dValue = 25
        End Select

        GetDefaultInc = dValue
    End Function

    ''' <summary>
    ''' Formats the raw station to display text and parses it back, so range checks compare against
    ''' the value as the user sees it rather than the unrounded one.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double
        GetRoundedStationVal = Util.valorEstaca(Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, rawVal), oAlignment)
    End Function

    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            Dim zero As Long = 0&
            Dim strhelpFile As String = General.getReportsHelpFile()
            ' Opens the reports help at the incremental-stationing topic with a zero owner handle.
            ' The returned window handle is kept in General.
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(zero, strhelpFile, General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)
        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            ' Only beeps for characters other than digits, backspace, '.', '+' and '-'. Handled is
            ' not set, so the character still enters the box, and the real check happens in
            ' EndStaEdit_LostFocus.
            If e.KeyChar <> ChrW(Keys.Back) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                Beep()
            End If
        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim lvi As ListViewItem

            If ListView.SelectedItems.Count > 0 Then lvi = ListView.SelectedItems.Item(0)

            ' With no selected row or no selected alignment there is nothing to validate against,
            ' so the box is emptied.
            If g_oAlignment Is Nothing Or lvi Is Nothing Then
                EndStaEdit.Text = ""
                Exit Sub
            End If

            Dim dVal As Double
            Try
                dVal = Util.valorEstaca(EndStaEdit.Text, g_oAlignment)
            Catch eA As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                dVal = g_EndStation
            End Try

            ' The end must lie between the current start and the alignment's rounded ending
            ' station. Outside that range it resets to the alignment's raw EndingStation.
            If (dVal > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment) Or dVal < g_StartStation) Then
                MsgBox("The EndStation Value is out of range")
                dVal = g_oAlignment.EndingStation
            End If

            g_EndStation = dVal
            ' Rewriting the text raises TextChanged, which copies the normalized value into the
            ' selected row.
            EndStaEdit.Text = Util.formataEstacaExibeHorizontalPorEstaca(g_oAlignment, dVal)
        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Try
            Dim lvi As ListViewItem

            If ListView.SelectedItems.Count > 0 Then lvi = ListView.SelectedItems.Item(0)

            If lvi IsNot Nothing Then
                ' Keeps the row's end text in step with the box, because ExecuteButton_Click reads
                ' stations from the row, not from the boxes.
                lvi.SubItems(nStationEndIndex).Text = EndStaEdit.Text
            End If
        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        Try
            ' Same character filter as EndStaEdit_KeyPress; it signals but does not block.
            If e.KeyChar <> ChrW(Keys.Back) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                Beep()
            End If
        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Dim lvi As ListViewItem

            If ListView.SelectedItems.Count > 0 Then lvi = ListView.SelectedItems.Item(0)

            If g_oAlignment Is Nothing Or lvi Is Nothing Then
                StartStaEdit.Text = ""
                Exit Sub
            End If
            Dim dVal As Double
            Try
                dVal = Util.valorEstaca(StartStaEdit.Text, g_oAlignment)
            Catch eA As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                ' Unparseable text falls back to the last accepted start station.
                dVal = g_StartStation
            End Try

            ' The start must lie between the alignment's rounded starting station and the current
            ' end. Outside that range it resets to the raw StartingStation.
            If (dVal > g_EndStation Or dVal < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment)) Then
                MsgBox("The StartStation Value is out of range")
                dVal = g_oAlignment.StartingStation
            End If


            g_StartStation = dVal
            ' Triggers StartStaEdit_TextChanged, storing the normalized text in the row.
            StartStaEdit.Text = Util.formataEstacaExibeHorizontalPorEstaca(g_oAlignment, dVal)

        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim lvi As ListViewItem

            If ListView.SelectedItems.Count > 0 Then lvi = ListView.SelectedItems.Item(0)

            If lvi IsNot Nothing Then
                ' Copies the box text into the row's start column, which is the value the report
                ' uses.
                lvi.SubItems(nStationStartIndex).Text = StartStaEdit.Text
            End If
        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus

    End Sub

    ' Cancel button was clicked.  Close the form without executing the report.
    '
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            ' Same reference clearing as on FormClosed, done before closing so a lock failure
            ' during Load also releases them.
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
            Me.Close()
            MyBase.Dispose()
        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub


    '
    '   Execute Button clicked.  Extract the relevant data and write a report with it.
    '

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            Dim performChecking As String = C3DDLL.Util.ChecaHardLock()
            If performChecking <> "" Then
                MsgBox(performChecking)
                CancelButton_Click(sender, e)
                Exit Sub
            End If

            If ListView.Items.Count = 0 Then
                Exit Sub
            End If

            ' The increment is a shared value seeded in Load from GetDefaultInc.
            If DataExtractorHorizontalPorEstaca.g_staInc < 0.01 Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If


            Dim index As Integer
            Dim alignCount As Integer
            Dim lvi As ListViewItem

            ' Counts checked rows so the 90 percent left after the header step can be split evenly
            ' among them.
            For index = 0 To ListView.Items.Count - 1
                If ListView.Items.Item(index).Checked = True Then
                    alignCount = alignCount + 1
                End If
            Next
            ' With 3 checked rows each step is 30, so the bar goes 10, 40, 70, 100.
            Dim valIncrement As Single = CType(90 / (alignCount), Single)


            progressBarGroup.Enabled = False
            progressBarGroup.Enabled = True
            progressBarGroup.Visible = True
            ProgressBar.Visible = True


            Dim strFinal As String
            ' A non-empty return is an error message, and no rows are written after it.
            strFinal = ReportWriter.WriteReportHeader(g_reportFileName, "HORIZONTALPORESTACA", "")

            If strFinal <> "" Then
                MsgBox(strFinal)
                Exit Sub
            End If

            ProgressBar.Value = 10
            ' Data rows start at row 4 below the header. Each append returns the next free row as
            ' a numeric string.
            Dim nRowIndex As Long = 4

            For index = 0 To ListView.Items.Count - 1
                lvi = ListView.Items.Item(index)
                If lvi.Checked = True Then
                    ' lvi.Index maps the row back to its alignment through the parallel array
                    ' built in FillGrid.
                    Dim oAlignment As AeccAlignment = g_alignArr(lvi.Index)
                    If oAlignment IsNot Nothing Then
                        ' Stations come from the row text, so unselected rows use FillGrid's
                        ' formatted values and edited rows use the validated edits.
                        Dim dStartStation As Double = Util.valorEstaca(lvi.SubItems(nStationStartIndex).Text, oAlignment)
                        Dim dEndStation As Double = Util.valorEstaca(lvi.SubItems(nStationEndIndex).Text, oAlignment)
                        Dim sAppendResult As String = ReportWriter.AppendReportHorizontalPorEstaca(oAlignment, dStartStation, dEndStation, g_reportFileName, nRowIndex)
                        ' A non-numeric result is treated as an error message, and the run stops
                        ' there with the bar still shown.
                        If IsNumeric(sAppendResult) Then
                            nRowIndex = Convert.ToInt32(sAppendResult)
                        Else
                            MsgBox(sAppendResult)
                            Exit Sub
                        End If
                        ' Caps the bar at 100 so the next step never pushes Value past Maximum.
                        If (ProgressBar.Value + valIncrement > 100) Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = ProgressBar.Value + valIncrement
                        End If
                    End If
                End If
                Err.Number = 1
            Next

            ProgressBar.Value = 100


            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            ' The finished report is opened through General.OpenFileByDefaultBrowser.
            General.OpenFileByDefaultBrowser(g_reportFileName)

            Exit Sub

        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged

        ' When the selection is cleared, SelectedItems.Item(0) raises, and each failing statement
        ' is skipped, so the previous station fields and alignment stay.
        On Error Resume Next

        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True

        ' Setting the boxes raises their TextChanged handlers, which write the same text back to
        ' this row.
        StartStaEdit.Text = ListView.SelectedItems.Item(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems.Item(0).SubItems(nStationEndIndex).Text

        ' Parses the row's texts with the row's own alignment before g_oAlignment is switched to
        ' it below.
        g_StartStation = Util.valorEstaca(StartStaEdit.Text, g_alignArr(ListView.SelectedItems.Item(0).Index))
        g_EndStation = Util.valorEstaca(EndStaEdit.Text, g_alignArr(ListView.SelectedItems.Item(0).Index))
        g_oAlignment = g_alignArr(ListView.SelectedItems.Item(0).Index)

    End Sub

    Private Sub FileSelectionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Try

            Dim result As Integer

            Dim fs As New SaveFileDialog()

            With fs
                .DefaultExt = "xls"
                .Title = "Select a XLS File"
                .Filter = "XLS Files|*.XLS"
                .FilterIndex = 1
                .ValidateNames = True
                .FileName = g_reportFileName
                result = .ShowDialog()

            End With

            ' On cancel the previous report path and its display stay unchanged.
            If result = DialogResult.OK Then
                g_reportFileName = fs.FileName
                ReportFileNameEdit.Text = g_reportFileName
            Else
                Exit Sub
            End If

        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            Dim index As Integer
            ' Applies the select-all box state to every row. Rows can still be toggled
            ' individually afterwards.
            If Me.CheckBox1.Checked Then

                For index = 0 To ListView.Items.Count - 1
                    ListView.Items.Item(index).Checked = True
                Next
            Else
                For index = 0 To ListView.Items.Count - 1
                    ListView.Items.Item(index).Checked = False
                Next
            End If

        Catch eA As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eA.Message)
        End Try
    End Sub

End Class

' Shows a dialog that lists the drawing's Civil 3D alignments, lets the user tick which ones to
' include and narrow each one's start and end station, then writes a spreadsheet report for the
' ticked rows. On load it sets the report path, builds the columns and fills the grid, keeping
' g_alignArr in step with the row order. Selecting a row copies its stations into the two edit
' boxes and records that alignment and its bounds in g_oAlignment, g_StartStation and
' g_EndStation. The LostFocus handlers check the typed station against those bounds, and the
' TextChanged handlers copy the box text back into the row, where ExecuteButton_Click reads it.
' Closing or cancelling clears the shared Civil 3D references held in DLLC3DDLLCommands.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices.Document
Imports Autodesk.AECC.Interop.RoadBase
Imports C3DDLL.C3DDLL
Partial Public Class frmAlinhamentoHorizontal
    ''' <summary>
    ''' Alignment of the row currently selected. It is set in ListView_SelectedIndexChanged and read
    ''' by both LostFocus handlers, which blank the box while it is Nothing.
    ''' </summary>
    Dim g_oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment
    Dim g_sFileName As String
    ''' <summary>
    ''' Full path of the spreadsheet to write. It starts in the drawing's folder and can be replaced
    ''' through FileSelectionButton_Click.
    ''' </summary>
    Dim g_reportFileName As String
    ''' <summary>
    ''' Station bounds of the selected row, parsed from its text when the row is selected. Each
    ''' LostFocus handler checks its value against the other bound, so start cannot pass end.
    ''' </summary>
    Dim g_StartStation As Double
    Dim g_EndStation As Double

    ''' <summary>
    ''' Sub-item positions in a ListViewItem. Index 0 is the item's own text, which is left empty,
    ''' and the checkbox is drawn there. Name, description, start, end and increment follow at 1 to
    ''' 5.
    ''' </summary>
    Const nIncludeIndex = 0
    Const nNameIndex = 1
    Const nDescriptionIndex = 2
    Const nStationStartIndex = 3
    Const nStationEndIndex = 4
    Const nLastIndex = 4
    ''' <summary>
    ''' Parallel to ListView.Items: entry n is the alignment shown in row n. Lookups use
    ''' lvItem.Index, so rows must keep the order FillGrid adds them in.
    ''' </summary>
    Dim g_alignArr() As Object

    ''' <summary>
    ''' Column headers, filled by GetCaptions in the order the six columns are added.
    ''' </summary>
    Dim sCaptionArr() As String

#Region "Form"
    ''' <summary>
    ''' Drops the form's and the module's references to the Civil 3D application, document and
    ''' database, so later commands start without the objects this dialog used.
    ''' </summary>
    Private Sub frmAlinhamentoHorizontal_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch e1 As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(e1.Message)
        End Try
    End Sub
    Private Sub frmAlinhamentoHorizontal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment

            Dim oSitesCollection As Autodesk.AECC.Interop.Land.AeccSites
            Dim oSite As Autodesk.AECC.Interop.Land.AeccSite
            Dim oCurHsbLst As Autodesk.AECC.Interop.Land.AeccHorizontalBaseLine
            Dim oCurHorizontal As Autodesk.AECC.Interop.Land.AeccHorizontalBase
            Dim oCurVsbLst As Autodesk.AECC.Interop.Land.AeccVerticalBaseLine
            Dim oCurVertical As Autodesk.AECC.Interop.Land.AeccVerticalBase
            Dim oAlignsSiteless As Autodesk.AECC.Interop.Land.AeccAlignmentsSiteless
            Dim numAligns As Integer
            Dim sCurType As String
            Dim sStaIncrement As String
            Dim sCurName As String
            Dim lNumSiteItems As Long
            Dim nHandle As Integer
            Dim itemArr(4) As Object
            Dim sCurID As String

            g_sFileName = DLLC3DDLLCommands.g_oCivilApp.Path
            Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document
            oDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim oDB As Autodesk.AutoCAD.DatabaseServices.Database = oDoc.Database
            Dim sDwgName As String
            sDwgName = oDoc.Name()

            ' The report defaults to a fixed file name in the same folder as the active drawing.
            g_reportFileName = Util.getDiretorio(sDwgName) & "RelAlinhamentoHorizontal.xls"

            ' Seeds the report's station increment from the drawing units. ExecuteButton_Click
            ' refuses to run if this value is below 0.01.
            DataExtractorAlinhamentoHorizontal.g_staInc = GetDefaultInc()

            ReportFileNameEdit.Text = g_reportFileName

            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False
            ' Must run before the columns are added, because it is what fills sCaptionArr.
            GetCaptions()
            ' The first, narrow column shows the include checkbox. The other five match sub-items
            ' 1 to 5 added in FillGrid.
            ListView.Columns.Add(sCaptionArr(0), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(1), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(2), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(3), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(4), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(5), 80, HorizontalAlignment.Left)

            FillGrid()

            ' The station boxes stay disabled until a row is selected, because only then is there
            ' an alignment to parse against.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region
    Private Sub FillGrid()
        Dim oSitesCollection As Autodesk.AECC.Interop.Land.AeccSites
        Dim oSite As Autodesk.AECC.Interop.Land.AeccSite

        Dim oAlignsSiteless As Autodesk.AECC.Interop.Land.AeccAlignmentsSiteless
        Dim oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment
        Dim oCurHsbLst As Autodesk.AECC.Interop.Land.AeccHorizontalBaseLine
        Dim oCurVsbLst As Autodesk.AECC.Interop.Land.AeccVerticalBaseLine
        Dim numAligns As Long
        Dim sCurType As String
        Dim sCurName As String
        Dim nItemCount As Long
        Dim addItem As ListViewItem
        Dim sCurVal As String

        Dim sStaIncrement As String
        Dim nOffsetAlign As Double

        ' Fills the grid only if there is at least one siteless alignment or at least one site.
        If Not (DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0) Then
            nItemCount = 0
            numAligns = DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count
            ' numAligns is a running count of alignments. ReDim to an upper bound of n
            ' gives n + 1 slots, so the array always has room for the rows added.
            ReDim Preserve g_alignArr(numAligns)
            ' Siteless alignments go first and take array slots 0 to numAligns - 1. The site loop
            ' below continues from the same nItemCount.
            For Each oAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
                sStaIncrement = oAlignment.StationIndexIncrement
                ' A new item has empty text as sub-item 0, so each Add here lands at index 1, 2, 3
                ' and so on, matching the index constants.
                addItem = New ListViewItem
                addItem.SubItems.Add(oAlignment.Name)
                addItem.SubItems.Add(oAlignment.Description)
                ' Stations are stored as formatted text. Util.valorEstaca turns that text back
                ' into a number when it is edited or reported.
                addItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
                addItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
                addItem.SubItems.Add(CStr(oAlignment.StationIndexIncrement))
                addItem.Checked = True
                ' Setting the master checkbox raises CheckBox1_CheckedChanged, which ticks every
                ' row already in the grid.
                CheckBox1.Checked = True
                g_alignArr(nItemCount) = oAlignment
                nItemCount = nItemCount + 1
                ListView.Items.Add(addItem)
            Next
            ' For each site, the array is grown by that site's alignment count before its rows are
            ' stored. For example, with 2 siteless alignments and a site holding 3, the upper
            ' bound goes from 2 to 5, and slots 2, 3 and 4 are filled.
            For Each oSite In DLLC3DDLLCommands.g_oAeccDb.Sites
                numAligns = numAligns + oSite.Alignments.Count
                ReDim Preserve g_alignArr(numAligns)
                For Each oAlignment In oSite.Alignments
                    addItem = New ListViewItem
                    sStaIncrement = oAlignment.StationIndexIncrement
                    addItem.SubItems.Add(oAlignment.Name)
                    addItem.SubItems.Add(oAlignment.Description)
                    addItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.StartingStation))
                    addItem.SubItems.Add(Util.formataEstacaExibeAlinhHorizontal(oAlignment, oAlignment.EndingStation))
                    addItem.SubItems.Add(CStr(oAlignment.StationIndexIncrement))
                    addItem.Checked = True
                    CheckBox1.Checked = True
                    g_alignArr(nItemCount) = oAlignment
                    nItemCount = nItemCount + 1
                    ListView.Items.Add(addItem)
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Seven slots are allocated and six are used, at indexes 0 to 5, one per column.
    ''' </summary>
    Private Sub GetCaptions()
        ReDim sCaptionArr(6)
        sCaptionArr(0) = "Incluir"
        sCaptionArr(1) = "Nome"
        sCaptionArr(2) = "Descrição"
        sCaptionArr(3) = "Estaca Inicial"
        sCaptionArr(4) = "Estaca Final"
        sCaptionArr(5) = "Valor da Estaca"
    End Sub
    ''' <summary>
    ''' Returns 50 when General.GetUnitStr reports "Feet" and 25 for any other unit string.
    ''' </summary>
    Private Function GetDefaultInc() As Double
        Dim sUnits As String
        sUnits = General.GetUnitStr()

        Select Case sUnits
            Case Is = "Feet"
                GetDefaultInc = 50
            Case Else
                GetDefaultInc = 25
        End Select
    End Function
    ''' <summary>
    ''' Formats the raw station as it would be displayed, then parses that text back. Range checks
    ''' then compare against the value the user actually sees, not the unrounded one.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment) As Double
        GetRoundedStationVal = Util.valorEstaca(Util.formataEstacaExibeAlinhHorizontal(oAlignment, rawVal), oAlignment)
    End Function
    Private Sub HelpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            Dim hWndPopup As Long = 0
            ' Opens the help topic for this report. The returned window handle is stored in
            ' General.ReportsHH_hWnd.
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(hWndPopup, General.getReportsHelpFile(), General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            ' A key other than backspace, a digit, '.', '+' or '-' only causes a beep. e.Handled
            ' is not set, so the character still goes into the box, and EndStaEdit_LostFocus is
            ' what deals with bad text.
            If e.KeyChar <> Chr(&H8) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then Beep()
        Catch e1 As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(e1.Message)
        End Try
    End Sub
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim selectedItem As ListViewItem
            Dim rawVal As Double

            ' The end box is only kept when both a row and its alignment are known. Otherwise it
            ' is blanked.
            If ListView.SelectedItems.Count > 0 Then selectedItem = ListView.SelectedItems.Item(0)
            If g_oAlignment Is Nothing Or (selectedItem Is Nothing) Then
                EndStaEdit.Text = ""
            Else

                Try
                    ' Text that fails to parse falls back to the last accepted end station for
                    ' this row.
                    rawVal = Util.valorEstaca(Me.EndStaEdit.Text, g_oAlignment)
                Catch e1 As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Please input right format for station.")
                    rawVal = g_EndStation
                End Try

                ' The upper limit is the alignment's ending station as displayed. The lower limit
                ' is the start already chosen. For example, with the start at 100 and 80 typed,
                ' the value resets to the alignment's ending station.
                If rawVal > GetRoundedStationVal(g_oAlignment.EndingStation, g_oAlignment) Or rawVal < g_StartStation Then
                    MsgBox("The EndStation Value is out of range")
                    rawVal = g_oAlignment.EndingStation
                End If
                g_EndStation = rawVal
                ' Writing the formatted text raises EndStaEdit_TextChanged, which copies it into
                ' the selected row's end column.
                EndStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, rawVal)

            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the selected row's end column in step with the box, so ExecuteButton_Click reports
    ''' whatever was last shown.
    ''' </summary>
    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Dim selectedItem As ListViewItem
        If ListView.SelectedItems.Count > 0 Then selectedItem = ListView.SelectedItems.Item(0)
        If (selectedItem Is Nothing) Then Exit Sub

        selectedItem.SubItems().Item(nStationEndIndex).Text = EndStaEdit.Text
    End Sub
    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        ' Same key filter as the end box: disallowed keys beep but are still typed.
        If e.KeyChar <> Chr(&H8) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then Beep()
    End Sub
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Dim selectedItem As ListViewItem
            Dim rawVal As Double

            If ListView.SelectedItems.Count > 0 Then selectedItem = ListView.SelectedItems.Item(0)
            If (g_oAlignment Is Nothing) Or selectedItem Is Nothing Then
                StartStaEdit.Text = ""
            Else
                Try
                    ' Text that fails to parse falls back to the last accepted start station.
                    rawVal = Util.valorEstaca(Me.StartStaEdit.Text, g_oAlignment)
                Catch e1 As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Please input right format for station.")
                    rawVal = g_StartStation
                End Try
                ' The start must lie between the alignment's rounded starting station and the
                ' chosen end. A value outside that range resets to the alignment's own starting
                ' station.
                If rawVal > g_EndStation Or rawVal < GetRoundedStationVal(g_oAlignment.StartingStation, g_oAlignment) Then
                    MsgBox("The StartStation Value is out of range")
                    rawVal = g_oAlignment.StartingStation
                End If
                g_StartStation = rawVal
                ' Writing the formatted text raises StartStaEdit_TextChanged, which stores it in
                ' the row's start column.
                StartStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(g_oAlignment, rawVal)
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim selectedItem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then selectedItem = ListView.SelectedItems.Item(0)
            If (selectedItem Is Nothing) Then Exit Sub

            selectedItem.SubItems().Item(nStationStartIndex).Text = StartStaEdit.Text
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus
    End Sub
    ''' <summary>
    ''' Clears the same shared references as FormClosed, then closes and disposes the form.
    ''' ExecuteButton_Click also calls it to abort.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
            Me.Close()
            Me.Dispose()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            ' A non-empty message from Util.ChecaHardLock is shown, and the dialog is shut through
            ' CancelButton_Click before any report is written.
            Dim sCheck As String = Util.ChecaHardLock()
            If sCheck <> "" Then MsgBox(sCheck) : CancelButton_Click(sender, e) : Exit Sub

            Dim nCount As Integer
            Dim nIndex As Integer
            Dim nRowIndex As Long
            Dim nStationInc As Integer
            Dim nStartIndex As Integer
            Dim nEndIndex As Integer
            Dim oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment
            Dim lvItem As ListViewItem
            Dim nStartSta As Double
            Dim nEndSta As Double
            Dim ret As String

            If ListView.Items.Count = 0 Then Exit Sub

            ' verificações do sta_incremento
            If (DataExtractorAlinhamentoHorizontal.g_staInc < 0.01) Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If

            ''INICIO DA BARRA DE PROGRESSO
            Dim nProgIncr As Single
            ' Counts the ticked rows so the remaining 90 percent of the bar can be split evenly
            ' among them.
            For nIndex = 0 To ListView.Items.Count - 1
                If ListView.Items(nIndex).Checked Then
                    nCount = nCount + 1
                End If
            Next
            ' For example, 3 ticked rows give 30 each, so the bar moves from 10 to 40, 70 and 100.
            nProgIncr = 90 / nCount
            progressBarGroup.Enabled = False
            progressBarGroup.Enabled = True
            progressBarGroup.Visible = True
            ProgressBar.Visible = True
            Dim retErr As String

            ' The header is written first, and an empty return means success. Any other text is an
            ' error message, and the run stops there.
            retErr = ReportWriter.WriteReportHeader(g_reportFileName, "ALINHAMENTOHORIZONTAL", "")
            If retErr <> "" Then
                MsgBox(retErr)
                Exit Sub
            End If


            ''FIM DA BARRA DE PROGRESSO

            ProgressBar.Value = 10
            ' The alignment rows start at row 4 of the sheet.
            nRowIndex = 4
            For nIndex = 0 To ListView.Items.Count - 1
                lvItem = ListView.Items(nIndex)
                If (lvItem.Checked = True) Then
                    ' Row index doubles as the g_alignArr index, following the order FillGrid
                    ' used.
                    oAlignment = g_alignArr(lvItem.Index)
                    If (Not oAlignment Is Nothing) Then

                        ' Start and end come from the row text, so edits made through the station
                        ' boxes are already included here.
                        nStartSta = Util.valorEstaca(lvItem.SubItems().Item(nStationStartIndex).Text, oAlignment)
                        nEndSta = Util.valorEstaca(lvItem.SubItems().Item(nStationEndIndex).Text, oAlignment)
                        ret = ReportWriter.AppendReportAlinhamentoHorizontal(oAlignment, nStartSta, nEndSta, g_reportFileName, nRowIndex)
                        ' A numeric return is the next free row, passed to the following
                        ' alignment. Any other return is an error message, and the run stops,
                        ' leaving the file as written so far.
                        If IsNumeric(ret) Then
                            nRowIndex = Convert.ToInt32(ret)
                        Else
                            MsgBox(ret)
                            Exit Sub
                        End If
                        ' The bar is capped at 100 so that rounding the increments never pushes
                        ' Value past Maximum.
                        If ProgressBar.Value + nProgIncr > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value += nProgIncr
                        End If
                    End If
                End If
                Err.Number = 1

            Next
            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            ' Once every ticked alignment is written, the finished file is opened with its default
            ' program.
            General.OpenFileByDefaultBrowser(g_reportFileName)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        ' Lets each failing line be skipped, for example when the selection is cleared and
        ' SelectedItems holds no item.
        On Error Resume Next
        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True
        ' Setting the box text raises the TextChanged handlers, which write the same text back
        ' into this row.
        StartStaEdit.Text = ListView.SelectedItems.Item(0).SubItems().Item(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems.Item(0).SubItems().Item(nStationEndIndex).Text
        ' These parsed values become the bounds that the LostFocus handlers check new input
        ' against.
        g_StartStation = Util.valorEstaca(StartStaEdit.Text, g_alignArr(ListView.SelectedItems.Item(0).Index))
        g_EndStation = Util.valorEstaca(EndStaEdit.Text, g_alignArr(ListView.SelectedItems.Item(0).Index))
        g_oAlignment = g_alignArr(ListView.SelectedItems.Item(0).Index)
    End Sub
    Private Sub FileSelectionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Try
            Dim RetVal As DialogResult
            Dim sFileName As String
            ' The current report path is the dialog's starting name. Cancelling keeps the previous
            ' path unchanged.
            Dim SaveFileDialog As New SaveFileDialog
            SaveFileDialog.DefaultExt = "xls"
            SaveFileDialog.Title = "Select a XLS File"
            SaveFileDialog.Filter = "XLS Files|*.XLS"
            SaveFileDialog.FilterIndex = 1
            SaveFileDialog.ValidateNames = True
            SaveFileDialog.FileName = g_reportFileName
            RetVal = SaveFileDialog.ShowDialog()
            If RetVal = DialogResult.OK Then
                g_reportFileName = SaveFileDialog.FileName

                ReportFileNameEdit.Text = g_reportFileName
            Else
                Exit Sub
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Ticks or clears every row to match the master checkbox. FillGrid also raises this each time
    ''' it sets the box to checked.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try
            Dim nIndex As Integer
            If CheckBox1.Checked = True Then
                For nIndex = 0 To ListView.Items.Count - 1
                    ListView.Items(nIndex).Checked = True
                Next
            Else
                For nIndex = 0 To ListView.Items.Count - 1
                    ListView.Items(nIndex).Checked = False
                Next
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

End Class

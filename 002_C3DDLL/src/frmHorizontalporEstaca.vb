' Lets the user pick Civil 3D alignments and station ranges and writes a per-station horizontal
' report to a spreadsheet file. On load, every siteless alignment and then every alignment in each
' site becomes one checked ListView row, and the same alignment goes into g_alignArr at the same
' index, so a row's Index is how later handlers reach the alignment. Selecting a row copies its
' station texts into the two edit boxes. Edits in those boxes are written straight back into the
' row, and range checks run when a box loses focus. Execute parses each checked row's station
' texts and has ReportWriter append one block per alignment below a shared header.
Option Explicit On

#Region "Imports Directives"

Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports C3DDLL.C3DDLL
#End Region

Public Class frmHorizontalporEstaca

#Region "Class Level Variables"

    ''' <summary>
    ''' Alignment of the currently selected row; it stays Nothing until a row is selected, and the
    ''' LostFocus handlers depend on that to clear the boxes instead of validating.
    ''' </summary>
    Private g_oAlignment As AeccAlignment
    Private g_sFileName As String
    Private g_reportFileName As String
    ''' <summary>
    ''' Parsed start and end stations of the selected row; each LostFocus handler uses the other
    ''' box's value as the opposite limit of its range.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double

    ''' <summary>
    ''' Sub-item positions within a row: position 0 is the item's own text, which carries the
    ''' Include check box, so SubItems.Add calls fill positions 1 to 5 in this order.
    ''' </summary>
    Private Const nIncludeIndex As Integer = 0
    Private Const nNameIndex As Integer = 1
    Private Const nDescriptionIndex As Integer = 2
    Private Const nStationStartIndex As Integer = 3
    Private Const nStationEndIndex As Integer = 4
    Private Const nLastIndex As Integer = nStationEndIndex


    ''' <summary>
    ''' Runs parallel to the ListView rows: element n holds the alignment shown in row n, because
    ''' FillGrid adds rows and array entries in the same order.
    ''' </summary>
    Private g_alignArr() As Object
#End Region

#Region "Class Level Variables to Hold Column Captions"

    ''' <summary>
    ''' Column headers indexed by the constants above, plus index 5 for the station increment
    ''' column; filled by GetCaptions.
    ''' </summary>
    Private sCaptionArr() As String

#End Region

#Region "Window Form Events"

    ''' <summary>
    ''' Drops the shared Civil 3D application, document and database references on
    ''' DLLC3DDLLCommands, along with the selected alignment, whenever the form closes.
    ''' </summary>
    Private Sub frmHorizontalporEstaca_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the hardware lock, sets the default report path and increment, builds the columns and
    ''' fills the rows; only Autodesk runtime exceptions are caught here.
    ''' </summary>
    Private Sub frmHorizontalporEstaca_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Dim Msg As String = ""
            '                                      ChecaDongle
            Msg = Util.ChecaHardLock()

            ' A non-empty message from the lock check means the form must not be used, so it is
            ' shut down through the same path as Cancel.
            If Msg <> "" Then
                MsgBox(Msg)
                CancelButton_Click(sender, e)
                Return
            End If
            Dim itemValuesArr(nLastIndex) As Object

            g_sFileName = DLLC3DDLLCommands.g_oCivilApp.Path


            ' Initialize the report file name
            Dim oEditor As Autodesk.AutoCAD.Interop.AcadDocument
            Dim oAcad As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            '----- Get the AutoCAD database
            Dim oAcDb As Database = oAcad.Database
            Dim sDrawingFilename As String = oAcad.Name

            ' The report goes next to the drawing by default, in the folder Util.getDiretorio
            ' takes from the drawing name; FileSelectionButton_Click can replace it.
            g_reportFileName = Util.getDiretorio(sDrawingFilename) & "RelHorizontalporEstaca.xls"


            ' The default increment is 50 for feet and 25 otherwise. ExecuteButton_Click rejects
            ' values below 0.01.
            DataExtractorHorizontalPorEstaca.g_staInc = GetDefaultInc()

            ReportFileNameEdit.Text = g_reportFileName

            ' Initialize the progress bar and label
            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            Call GetCaptions()

            ' Captions must be loaded by GetCaptions before this point; columns are added in
            ' sub-item order so each caption sits over its data.
            ListView.Columns.Add(sCaptionArr(nIncludeIndex), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)



            ' The sixth column shows each alignment's StationIndexIncrement, added as the last
            ' sub-item in FillGrid.
            ListView.Columns.Add(sCaptionArr(5), 80, HorizontalAlignment.Left)
            FillGrid()
            ' The station boxes stay disabled until ListView_SelectedIndexChanged enables them, so
            ' no edit can happen without a selected row.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False


        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try


    End Sub

#End Region


    ''' <summary>
    ''' Adds one checked row per alignment, with siteless alignments first and then each site's
    ''' alignments, and stores each alignment in g_alignArr at the row's index.
    ''' </summary>
    Private Sub FillGrid()
        ' With no sites and no siteless alignments there is nothing to list, and g_alignArr stays
        ' unallocated.
        If DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0 Then
            Exit Sub
        End If

        Dim oSite As AeccSite
        Dim oAlign As AeccAlignment
        Dim nCount As Long = 0
        Dim nAlignCount As Long = DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count
        Dim staInc As String
        ' ReDim gives an upper bound equal to the count, so for 3 siteless alignments the array
        ' has slots 0 to 3 and slot 3 stays empty until site alignments fill it.
        ReDim Preserve g_alignArr(nAlignCount)
        For Each oAlign In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
            staInc = oAlign.StationIndexIncrement
            ' A new item already has one empty sub-item at position 0, so Name lands at position 1
            ' (nNameIndex) and the others follow.
            Dim rowItem As New ListViewItem
            rowItem.SubItems.Add(oAlign.Name)
            rowItem.SubItems.Add(oAlign.Description)
            ' Siteless rows format stations with Util.formataEstacaExibeHorizontalPorEstaca. Site
            ' rows use GetStationStringWithEquations. Both texts are later parsed by
            ' Util.valorEstaca.
            rowItem.SubItems.Add(Util.formataEstacaExibeHorizontalPorEstaca(oAlign, oAlign.StartingStation))
            rowItem.SubItems.Add(Util.formataEstacaExibeHorizontalPorEstaca(oAlign, oAlign.EndingStation))
            rowItem.SubItems.Add(oAlign.StationIndexIncrement)

            rowItem.Checked = True
            ' Setting the master box to True fires CheckBox1_CheckedChanged the first time only,
            ' which checks every row added so far; later rows are already checked here.
            CheckBox1.Checked = True

            ' nCount is the running row index and is shared with the site loop below, so site rows
            ' continue numbering after the siteless rows.
            g_alignArr(nCount) = oAlign
            nCount = nCount + 1
            ListView.Items.Add(rowItem)


        Next


        ' The array grows per site by that site's alignment count; for example, 2 siteless
        ' alignments plus a site with 3 give an upper bound of 5, with entries 0 to 4 used.
        For Each oSite In DLLC3DDLLCommands.g_oAeccDb.Sites
            nAlignCount = nAlignCount + oSite.Alignments.Count
            ReDim Preserve g_alignArr(nAlignCount)

            For Each oAlign In oSite.Alignments
                staInc = oAlign.StationIndexIncrement
                Dim item As New ListViewItem
                item.SubItems.Add(oAlign.Name)
                item.SubItems.Add(oAlign.Description)
                item.SubItems.Add(oAlign.GetStationStringWithEquations(oAlign.StartingStation))
                item.SubItems.Add(oAlign.GetStationStringWithEquations(oAlign.EndingStation))
                item.SubItems.Add(oAlign.StationIndexIncrement)
                item.Checked = True
                CheckBox1.Checked = True
                g_alignArr(nCount) = oAlign
                nCount = nCount + 1
                ListView.Items.Add(item)

            Next

        Next
        If nAlignCount = 0 Then
            Exit Sub
        End If
    End Sub

    Private Sub GetCaptions()

        ' The upper bound of 6 gives slots 0 to 6; only 0 to 5 receive captions.
        ReDim sCaptionArr(6)
        sCaptionArr(nIncludeIndex) = "Incluir"
        sCaptionArr(nNameIndex) = "Nome"
        sCaptionArr(nDescriptionIndex) = "Descrição"
        sCaptionArr(nStationStartIndex) = "Estaca Inicial"
        sCaptionArr(nStationEndIndex) = "Estaca Final"
        sCaptionArr(5) = "Valor da Estaca"

    End Sub

    Private Function GetDefaultInc() As Double

        If General.GetUnitStr() = "Feet" Then
            Return 50
        Else
            Return 25
        End If

    End Function

    ''' <summary>
    ''' Turns a raw station into display text and parses it back, so an alignment limit is compared
    ''' at the same precision as a value the user typed in that format.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, _
                                          ByVal oAlignment As AeccAlignment) As Double

        Dim sStaVal As String = Util.formataEstacaExibeHorizontalPorEstaca(oAlignment, rawVal)

        Return Util.valorEstaca(sStaVal, oAlignment)

    End Function

#Region "Button Event Handlers"
    Private Sub HelpButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            Dim Command As Long = 0&
            Dim HelpFile As String = General.getReportsHelpFile()

            General.ReportsHH_hWnd = General.ReportsHtmlHelp(Command, HelpFile, General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try

            ' Only beeps for keys other than backspace, digits, '.', '+' and '-'; the text is
            ' still accepted, and the real check happens in EndStaEdit_LostFocus.
            If ((e.KeyChar <> ChrW(Keys.Back)) And _
                           ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And _
                           (e.KeyChar <> "."c) And (e.KeyChar <> "+") And (e.KeyChar <> "-")) Then

                Beep()

            End If

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try
    End Sub
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim newVal As Double
            ' Reads the selection without indexing into an empty collection.
            Dim item As ListViewItem = If(ListView.SelectedItems.Count > 0, ListView.SelectedItems.Item(0), Nothing)
            If g_oAlignment Is Nothing Or item Is Nothing Then
                EndStaEdit.Text = ""
                Exit Sub
            End If


            Try

                ' The parse result is used as is unless it throws an Autodesk runtime exception,
                ' in which case the previous end station is kept.
                newVal = Util.valorEstaca(EndStaEdit.Text, g_oAlignment)

            Catch eExcept As Autodesk.AutoCAD.Runtime.Exception

                MsgBox("Please input right format for station.")
                newVal = g_EndStation
            End Try

            ' The end must lie between the current start and the alignment's end in display
            ' precision; for example, with start 100 and alignment end 500, typing 600 fails and
            ' the box is reset to 500.
            If newVal > GetRoundedStationVal(g_oAlignment.EndingStation, _
                                             g_oAlignment) Or _
                                             newVal < g_StartStation Then

                MsgBox("The EndStation Value is out of range")
                ' The reset uses the alignment's raw EndingStation, not the display-precision
                ' value compared above.
                newVal = g_oAlignment.EndingStation

            End If

            g_EndStation = newVal

            ' Rewriting the text fires EndStaEdit_TextChanged, which copies the formatted value
            ' into the selected row, where Execute will parse it.
            EndStaEdit.Text = Util.formataEstacaExibeHorizontalPorEstaca(g_oAlignment, newVal)

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try
    End Sub
    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Try
            Dim item As ListViewItem = If(ListView.SelectedItems.Count > 0, ListView.SelectedItems.Item(0), Nothing)
            If Not item Is Nothing Then
                ' Keeps the row's end-station cell in step with each change to the box; Execute
                ' reads stations only from these cells.
                item.SubItems(nStationEndIndex).Text = EndStaEdit.Text
            End If

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        Try
            If ((e.KeyChar <> ChrW(Keys.Back)) And _
                           ((e.KeyChar < "0"c) Or (e.KeyChar > "9"c)) And _
                           (e.KeyChar <> "."c) And (e.KeyChar <> "+") And (e.KeyChar <> "-")) Then

                Beep()

            End If

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try


    End Sub
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try

            Dim newVal As Double
            Dim item As ListViewItem = If(ListView.SelectedItems.Count > 0, ListView.SelectedItems.Item(0), Nothing)

            ' Without both a selected alignment and a selected row, the box is cleared and nothing
            ' is validated.
            If g_oAlignment Is Nothing Or item Is Nothing Then
                StartStaEdit.Text = ""
                Exit Sub
            End If


            Try
                ' On an Autodesk runtime exception the last valid start station is kept instead.
                newVal = Util.valorEstaca(StartStaEdit.Text, g_oAlignment)
            Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                newVal = g_StartStation
            End Try

            ' The start must lie between the alignment's start in display precision and the
            ' current end station held in g_EndStation.
            If newVal > g_EndStation Or _
                newVal < GetRoundedStationVal(g_oAlignment.StartingStation, _
                                g_oAlignment) Then

                MsgBox("The StartStation Value is out of range")
                newVal = g_oAlignment.StartingStation

            End If

            g_StartStation = newVal

            ' Reformatting fires StartStaEdit_TextChanged, which stores the normalized text in the
            ' selected row.
            StartStaEdit.Text = Util.formataEstacaExibeHorizontalPorEstaca(g_oAlignment, newVal)

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try

    End Sub
    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim item As ListViewItem = If(ListView.SelectedItems.Count > 0, ListView.SelectedItems.Item(0), Nothing)
            If Not item Is Nothing Then
                item.SubItems(nStationStartIndex).Text = StartStaEdit.Text
            End If

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try

    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus

    End Sub
    ''' <summary>
    ''' Releases the shared Civil 3D references, then closes and disposes the form; Load and Execute
    ''' also call it when the lock check fails.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            g_oAlignment = Nothing
            Me.Close()
            Me.Dispose()

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try

    End Sub
    Private Sub ExecuteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            Dim Msg As String = ""
            '                                      ChecaDongle
            Msg = Util.ChecaHardLock()

            ' The lock is checked again on every run, not only at load.
            If Msg <> "" Then
                MsgBox(Msg)
                CancelButton_Click(sender, e)
                Return
            End If
            Dim selIndex As Integer
            Dim checkCount As Integer


            If ListView.Items.Count = 0 Then
                Exit Sub
            End If

            ' Rejects station increments below 0.01 before any file is written.
            If DataExtractorHorizontalPorEstaca.g_staInc < 0.01 Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If

            For selIndex = 0 To ListView.Items.Count - 1


                If ListView.Items.Item(selIndex).Checked = True Then
                    checkCount = checkCount + 1
                End If
            Next
            Dim sExcelMsg As String = ""
            ' After the header the bar stands at 10, and the remaining 90 is split across the
            ' checked rows; for example, 3 checked rows add 30 each, giving 40, 70 and 100.
            Dim xIncrement As Single = 90 / checkCount
            progressBarGroup.Enabled = False
            progressBarGroup.Enabled = True
            progressBarGroup.Visible = True
            ProgressBar.Visible = True
            Dim sMensagem As String
            ' Any non-empty text returned by the header writer is an error message and stops the
            ' run before rows are added.
            sMensagem = ReportWriter.WriteReportHeader(g_reportFileName, "HORIZONTALPORESTACA", "")

            If sMensagem <> "" Then
                MsgBox(sMensagem)
                Exit Sub
            End If
            ProgressBar.Value = 10

            ' Data rows start at 4 for the first alignment, and each later alignment starts where
            ' the previous append left off.
            Dim nextRowIndex As Int64 = 4
            For selIndex = 0 To ListView.Items.Count - 1

                Dim listItem As ListViewItem = ListView.Items(selIndex)

                If listItem.Checked = True Then

                    ' The row index maps directly to g_alignArr because of the order FillGrid
                    ' uses.
                    Dim oAlignment As AeccAlignment = g_alignArr(listItem.Index)

                    If Not oAlignment Is Nothing Then
                        ' Stations come from the row cells, so rows never selected are parsed from
                        ' their original FillGrid text, and edited rows from their normalized
                        ' text.
                        Dim dStartStation As Double = Util.valorEstaca(listItem.SubItems.Item(nStationStartIndex).Text, oAlignment)
                        Dim dEndStation As Double = Util.valorEstaca(listItem.SubItems.Item(nStationEndIndex).Text, oAlignment)
                        Dim sAppendResult As String = ReportWriter.AppendReportHorizontalPorEstaca(oAlignment, dStartStation, dEndStation, g_reportFileName, nextRowIndex)

                        ' A numeric result is the next free row; any other text is an error
                        ' message, and the run stops with the report partly written.
                        If IsNumeric(sAppendResult) Then
                            nextRowIndex = Convert.ToInt32(sAppendResult)
                        Else
                            MsgBox(sAppendResult)
                            Exit Sub
                        End If

                        ' The bar is capped at 100 so that rounding of the Single step cannot push
                        ' Value past Maximum.
                        If ProgressBar.Value + xIncrement > 100 Then
                            ProgressBar.Value = 100

                        Else
                            ProgressBar.Value += xIncrement
                        End If
                    End If

                End If

                Err.Number = 1

            Next

            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False
            ' The finished report is opened with General.OpenFileByDefaultBrowser.
            General.OpenFileByDefaultBrowser(g_reportFileName)

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try

    End Sub
#End Region


    Private Sub ListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles ListView.SelectedIndexChanged


        ' Resume Next lets a deselection, when SelectedItems is empty, skip every statement below
        ' without raising an error, so the previous values stay in place.
        On Error Resume Next

        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True


        ' Setting the box texts fires their TextChanged handlers, which write the same text back
        ' into the selected row.
        StartStaEdit.Text = ListView.SelectedItems.Item(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems.Item(0).SubItems(nStationEndIndex).Text
        ' The limits are parsed with the row's own alignment, looked up by row index, before
        ' g_oAlignment is switched to it.
        g_StartStation = Util.valorEstaca(StartStaEdit.Text, g_alignArr(ListView.SelectedItems.Item(0).Index))
        g_EndStation = Util.valorEstaca(EndStaEdit.Text, g_alignArr(ListView.SelectedItems.Item(0).Index))
        g_oAlignment = g_alignArr(ListView.SelectedItems.Item(0).Index)

    End Sub
    Private Sub FileSelectionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click

        Try

            ' A Save dialog seeded with the current report path; on Cancel the existing path is
            ' kept unchanged.
            Dim saveFileDlg As New System.Windows.Forms.SaveFileDialog
            With saveFileDlg


                .DefaultExt = "xls"
                .Title = "Select a XLS File"
                .Filter = "XLS Files|*.XLS"
                .FilterIndex = 1
                .ValidateNames = True
                .FileName = g_reportFileName
                'Display the SaveFileDlg
                If .ShowDialog() = DialogResult.OK Then

                    ' Both the stored path and the visible text box are updated, so Execute writes
                    ' to the chosen file.
                    g_reportFileName = saveFileDlg.FileName
                    ReportFileNameEdit.Text = g_reportFileName
                Else
                    Exit Sub
                End If

            End With

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The master check box checks or unchecks every row; FillGrid also triggers it when it first
    ''' sets the box to True.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Try

            Dim i As Integer

            If CheckBox1.Checked = True Then
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items.Item(i).Checked = True
                Next
            Else
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items.Item(i).Checked = False
                Next

            End If

        Catch eExcept As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(eExcept.Message)
        End Try
    End Sub
End Class

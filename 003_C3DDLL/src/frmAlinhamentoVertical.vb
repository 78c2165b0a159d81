' Lists every finished-grade profile from siteless alignments and from each site's alignments in a
' checkable grid, lets the user narrow the station range of the selected row, and writes a
' vertical alignment report for the checked rows to a spreadsheet file. FillGrid fills the rows
' and a parallel profile array in the same order, so a row's Index is also its position in that
' array. Selecting a row loads its station texts into two edit boxes. Leaving a box parses,
' range-checks and reformats the value, and each text change is copied back into the row.
' ExecuteButton_Click reads the stations back from each checked row, writes the report header,
' appends one block per profile while carrying the next free row number, and then opens the file.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AECC.Interop.Land
Imports C3DDLL.C3DDLL

Public Class frmAlinhamentoVertical
    ''' <summary>
    ''' Profile of the currently selected row. It stays Nothing until a row is selected, and while
    ''' it is Nothing the station boxes clear themselves on losing focus.
    ''' </summary>
    Dim g_oProfile As AeccProfile
    ''' <summary>
    ''' Parsed start and end stations of the selected row; each one bounds the other when the edit
    ''' boxes are validated on losing focus.
    ''' </summary>
    Dim g_StartStation As Double
    Dim g_EndStation As Double

    Dim g_sFileName As String
    Dim g_reportFileName As String

    ''' <summary>
    ''' Sub-item indexes of the grid columns. A new ListViewItem already owns sub-item 0, which sits
    ''' under the check box column, so the five added sub-items land at 1 through 5.
    ''' </summary>
    Const nIncludeIndex As Integer = 0
    Const nNameIndex As Integer = 1
    Const nDescriptionIndex As Integer = 2
    Const nStationStartIndex As Integer = 3
    Const nStationEndIndex As Integer = 4
    Const nAlignNameIndex As Integer = 5
    Const nLastIndex As Integer = 5
    Dim sCaptionArr() As String
    ''' <summary>
    ''' Profiles in the same order as the grid rows, so g_profileArr(item.Index) is the profile
    ''' shown on that row.
    ''' </summary>
    Dim g_profileArr() As Object

    ''' <summary>
    ''' Clears the selected profile and the shared Civil 3D application, document and database
    ''' references when the form closes.
    ''' </summary>
    Private Sub frmAlinhamentoVertical_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            g_oProfile = Nothing
            g_oCivilApp = Nothing
            g_oAeccDoc = Nothing
            g_oAeccDb = Nothing

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub frmAlinhamentoVertical_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Dim oCheckListItem(nLastIndex) As Object

            Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Database = acDoc.Database
            Dim dwgname As String = acDoc.Name

            ' The default report path is the folder returned by getDiretorio for the drawing name
            ' plus a fixed file name; FileSelectionButton can replace it.
            g_reportFileName = getDiretorio(dwgname) & "RelAlinhamentoVertical.xls"
            ReportFileNameEdit.Text = g_reportFileName

            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            ' Captions must be loaded before the columns are added, because the column headers
            ' read sCaptionArr.
            GetCaptions()

            Call ListView.Columns.Add(sCaptionArr(0), 40, System.Windows.Forms.HorizontalAlignment.Left)
            Call ListView.Columns.Add(sCaptionArr(1), 100, System.Windows.Forms.HorizontalAlignment.Left)
            Call ListView.Columns.Add(sCaptionArr(2), 100, System.Windows.Forms.HorizontalAlignment.Left)
            Call ListView.Columns.Add(sCaptionArr(3), 80, System.Windows.Forms.HorizontalAlignment.Left)
            Call ListView.Columns.Add(sCaptionArr(4), 80, System.Windows.Forms.HorizontalAlignment.Left)
            Call ListView.Columns.Add(sCaptionArr(5), 80, System.Windows.Forms.HorizontalAlignment.Left)

            FillGrid()

            ' The station boxes stay disabled until ListView_SelectedIndexChanged enables them for
            ' a selected row.
            StartStaEdit.Enabled = False

            EndStaEdit.Enabled = False

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub FillGrid()
        Dim oSite As AeccSite
        Dim oAlignment As AeccAlignment
        Dim oProfile As AeccProfile
        Dim profileIndex As Long
        Dim n_profile As Long
        ' The grid is filled when there is at least one site or at least one siteless alignment.
        ' With neither, the list stays empty and ExecuteButton_Click exits at once.
        If Not (g_oAeccDb.Sites.Count = 0 And g_oAeccDoc.AlignmentsSiteless().Count = 0) Then

            profileIndex = 0
            'sem site
            For Each oAlignment In g_oAeccDoc.AlignmentsSiteless
                ' The array grows by the count of all profiles of the alignment, not only
                ' finished-grade ones, so there is at least one slot per stored profile and
                ' trailing slots can stay Nothing.
                n_profile = n_profile + oAlignment.Profiles.Count()

                ReDim Preserve g_profileArr(n_profile)
                For Each oProfile In oAlignment.Profiles
                    ' Only finished-grade profiles become rows, and profileIndex advances only
                    ' here, which keeps array positions aligned with ListView item indexes.
                    If oProfile.Type = AeccProfileType.aeccProfileProfFG Then
                        Dim item = New ListViewItem()
                        Dim increment = CStr(oAlignment.StationIndexIncrement())
                        item.SubItems.Add(oProfile.Name)
                        item.SubItems.Add(oProfile.Description)
                        ' Stations are shown with station equations applied; valorEstacaV later
                        ' parses this text back to a number.
                        item.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.StartingStation))
                        item.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.EndingStation))
                        item.SubItems.Add(oProfile.Alignment.Name)
                        item.Checked = True
                        ListView.Items.Add(item)
                        ' Setting the master check box raises CheckBox1_CheckedChanged only on its
                        ' first change to True, which checks the rows added so far.
                        CheckBox1.Checked = True

                        g_profileArr(profileIndex) = oProfile
                        profileIndex = profileIndex + 1
                    End If
                Next
            Next


            'com site
            For Each oSite In g_oAeccDb.Sites
                ' Site alignments come after all siteless ones and continue the same profileIndex.
                For Each oAlignment In oSite.Alignments
                    n_profile = n_profile + oAlignment.Profiles.Count()

                    ReDim Preserve g_profileArr(n_profile)
                    For Each oProfile In oAlignment.Profiles
                        If oProfile.Type = AeccProfileType.aeccProfileProfFG Then
                            Dim item = New ListViewItem()
                            Dim increment = CStr(oAlignment.StationIndexIncrement())
                            item.SubItems.Add(oProfile.Name)
                            item.SubItems.Add(oProfile.Description)
                            item.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.StartingStation))
                            item.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.EndingStation))
                            item.SubItems.Add(oProfile.Alignment.Name)
                            item.Checked = True
                            ListView.Items.Add(item)
                            CheckBox1.Checked = True

                            g_profileArr(profileIndex) = oProfile
                            profileIndex = profileIndex + 1
                        End If
                    Next
                Next
            Next
        End If

    End Sub

    Private Sub GetCaptions()
        ' Column header texts, in the order of the column index constants.
        ReDim sCaptionArr(6)
        sCaptionArr(0) = "Incluir"
        sCaptionArr(1) = "Nome"
        sCaptionArr(2) = "Descrição"
        sCaptionArr(3) = "Estaca Inicial"
        sCaptionArr(4) = "Estaca Final"
        sCaptionArr(5) = "Alinhamento"
    End Sub
    ''' <summary>
    ''' Returns 50 when GetUnitStr reports feet and 25 for any other unit.
    ''' </summary>
    Private Function GetDefaultInc() As Double
        Dim Val As Double

        Dim StrUnitType As String
        StrUnitType = GetUnitStr()
        If StrUnitType = "Feet" Then
            Val = 50.0
        Else
            Val = 25.0
        End If
        GetDefaultInc = Val
    End Function

    ''' <summary>
    ''' Converts a raw station to its display string and back through Util.valorEstaca, so a profile
    ''' limit is compared in the same form as a value the user typed.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double
        Dim stationStr As String

        stationStr = oAlignment.GetStationStringWithEquations(rawVal)
        GetRoundedStationVal = Util.valorEstaca(stationStr, oAlignment)

    End Function

    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            ' Opens the help topic for this report through the HTML Help call and keeps the
            ' returned window handle.
            ReportsHH_hWnd = ReportsHtmlHelp(0, getReportsHelpFile(), HH_HELP_CONTEXT, IDH_AECC_REPORTS_CREATE_PVI_STATION_AND_CURVE_REPORT)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try
            ' Beeps for any key other than Backspace, digits, '.', '+' and '-'. e.Handled is not
            ' set, so the character still reaches the box.
            If e.KeyChar <> ChrW(Keys.Back) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                Beep()
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the end station when the box loses focus. With no selection or no profile the box
    ''' is cleared; otherwise the accepted value is stored and redisplayed with equations.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try
            Dim stationVal As Double

            Dim itm As ListViewItem = If(ListView.SelectedItems.Count > 0, ListView.SelectedItems.Item(0), Nothing)
            If g_oProfile Is Nothing Or itm Is Nothing Then
                EndStaEdit.Text = ""
                Exit Sub
            End If

            Try
                stationVal = valorEstacaV(EndStaEdit.Text, g_oProfile)
            Catch formatEx As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                ' On a parse error the last accepted end station is kept.
                stationVal = g_EndStation
            End Try

            ' For example, with a start of 100 and a profile ending at 500, input that parses to
            ' 600 or to 80 shows the message and falls back to the raw ending station, 500.
            If stationVal > GetRoundedStationVal(g_oProfile.EndingStation, g_oProfile.Alignment) Or _
            stationVal < g_StartStation Then
                MsgBox("The EndStation Value is out of range")
                stationVal = g_oProfile.EndingStation
            End If

            g_EndStation = stationVal
            ' Reformatting the text raises EndStaEdit_TextChanged, which copies it into the
            ' selected row's end column for the report.
            EndStaEdit.Text = g_oProfile.Alignment.GetStationStringWithEquations(stationVal)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the box into the selected row's end station sub-item. ExecuteButton_Click reads
    ''' stations from these sub-items, so edits survive switching rows.
    ''' </summary>
    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Try

            Dim itm As ListViewItem = If(ListView.SelectedItems.Count > 0, ListView.SelectedItems.Item(0), Nothing)
            If itm Is Nothing Then
                Exit Sub
            End If
            itm.SubItems(nStationEndIndex).Text = EndStaEdit.Text

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        Try
            If e.KeyChar <> ChrW(Keys.Back) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                Beep()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the start station when the box loses focus, in the same way as the end station
    ''' box.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Dim stationVal As Double

            Dim itm As ListViewItem = If(ListView.SelectedItems.Count > 0, ListView.SelectedItems.Item(0), Nothing)
            If g_oProfile Is Nothing Or itm Is Nothing Then
                StartStaEdit.Text = ""
                Exit Sub
            End If

            Try
                stationVal = valorEstacaV(StartStaEdit.Text, g_oProfile)
            Catch formatEx As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                stationVal = g_StartStation
            End Try

            ' The start must lie between the rounded profile start and the current end station;
            ' otherwise it resets to the profile's raw starting station.
            If stationVal < GetRoundedStationVal(g_oProfile.StartingStation, g_oProfile.Alignment) Or _
            stationVal > g_EndStation Then
                MsgBox("The StartStation Value is out of range")
                stationVal = g_oProfile.StartingStation
            End If

            g_StartStation = stationVal
            StartStaEdit.Text = g_oProfile.Alignment.GetStationStringWithEquations(stationVal)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the box into the selected row's start station sub-item, which the report later
    ''' reads.
    ''' </summary>
    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged
        Try
            Dim itm As ListViewItem = If(ListView.SelectedItems.Count > 0, ListView.SelectedItems.Item(0), Nothing)
            If itm Is Nothing Then
                Exit Sub
            End If
            itm.SubItems(nStationStartIndex).Text = StartStaEdit.Text

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus
    End Sub

    ''' <summary>
    ''' Performs the same release as on close, then closes and disposes the form.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            g_oProfile = Nothing
            g_oCivilApp = Nothing
            g_oAeccDoc = Nothing
            g_oAeccDb = Nothing
            Me.Close()
            Me.Dispose()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            ' ChecaHardLock returns an empty string when the run may go on; any other text is
            ' shown and stops the run.
            Dim Status As String = ChecaHardLock()
            If Status <> "" Then
                MsgBox(Status)
                Exit Sub
            End If

            If Me.ListView.Items.Count = 0 Then
                Exit Sub
            End If

            Dim i As Integer
            Dim prog_increment As Single

            Dim oProfile As AeccProfile
            Dim oListViewItem As ListViewItem
            Dim start_sta As Double
            Dim end_sta As Double
            Dim reportStatus As String
            Dim i_row As Long

            Dim tot_profiles As Integer

            For i = 0 To Me.ListView.Items.Count - 1
                If ListView.Items.Item(i).Checked Then
                    tot_profiles = tot_profiles + 1
                End If
            Next i
            ' The first 10 points of the bar go to the header and 90 are split across checked
            ' rows. For example, 3 checked rows give 30 each, so the bar goes 10, 40, 70, 100.
            ' With no checked row the floating division yields infinity without throwing, and the
            ' loop adds nothing.
            prog_increment = 90.0 / tot_profiles
            Me.progressBarGroup.Enabled = False
            Me.progressBarGroup.Enabled = True
            Me.progressBarGroup.Visible = True
            Me.ProgressBar.Visible = True

            ' WriteReportHeader returns an empty string on success. Other text is an error message
            ' and ends the run before any profile is written.
            reportStatus = WriteReportHeader(g_reportFileName, "ALINHAMENTOVERTICAL", "")
            If reportStatus <> "" Then
                MsgBox(reportStatus)
                Exit Sub
            End If
            Me.ProgressBar.Value = 10

            ' Profile blocks start on row 4 of the sheet.
            i_row = 4
            For i = 0 To Me.ListView.Items.Count - 1
                oListViewItem = ListView.Items.Item(i)

                If oListViewItem.Checked Then
                    ' The row index doubles as the position in g_profileArr, as filled by
                    ' FillGrid.
                    oProfile = g_profileArr(oListViewItem.Index)
                    If Not oProfile Is Nothing Then
                        ' Stations come from the row's text, so values edited in the boxes are
                        ' used here.
                        start_sta = CDbl(valorEstacaV(oListViewItem.SubItems(nStationStartIndex).Text, oProfile))

                        end_sta = CDbl(valorEstacaV(oListViewItem.SubItems(nStationEndIndex).Text, oProfile))

                        ' The append call returns the next free row as a numeric string, which
                        ' feeds the next profile; any non-numeric return is an error message and
                        ' stops the run.
                        Dim ReportingReturnStr = AppendReportAlinhamentoVertical(oProfile, start_sta, end_sta, g_reportFileName, i_row)
                        If IsNumeric(ReportingReturnStr) Then
                            i_row = Convert.ToInt32(ReportingReturnStr)
                        Else
                            MsgBox(ReportingReturnStr)
                            Exit Sub
                        End If
                        ' The bar value is an Integer, so each Single step is rounded on
                        ' assignment, and the clamp stops rounding from pushing past 100. For
                        ' example, 7 rows give steps of about 12.86, and 10 + 12.86 is stored as
                        ' 23.
                        If Me.ProgressBar.Value + prog_increment > 100 Then
                            Me.ProgressBar.Value = 100
                        Else
                            Me.ProgressBar.Value = Me.ProgressBar.Value + prog_increment   ' update progress bar
                        End If

                    End If
                Else
                End If
            Next
            Me.ProgressBar.Value = 100
            Me.ProgressBar.Visible = False
            Me.progressBarGroup.Visible = False
            ' This is reached only after every checked profile was appended without error.
            OpenFileByDefaultBrowser(g_reportFileName)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        ' On Error Resume Next makes an empty selection harmless. Each statement that reads
        ' SelectedItems(0) fails and is skipped, so the boxes stay enabled and the stored stations
        ' and profile keep their earlier values.
        On Error Resume Next
        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True

        ' Setting the texts raises the TextChanged handlers, which write the same text back into
        ' the row.
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationEndIndex).Text

        ' Stations are parsed against the row's own profile from the array, because g_oProfile is
        ' updated only on the last line.
        g_StartStation = valorEstacaV(StartStaEdit.Text, g_profileArr(ListView.SelectedItems(0).Index))
        g_EndStation = valorEstacaV(EndStaEdit.Text, g_profileArr(ListView.SelectedItems(0).Index))


        g_oProfile = g_profileArr(ListView.SelectedItems(0).Index)

    End Sub

    ''' <summary>
    ''' The current name is offered as the starting choice, and the chosen path replaces the report
    ''' file name only when the dialog ends with OK.
    ''' </summary>
    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Dim SaveFileDialog1 As SaveFileDialog
        SaveFileDialog1 = New SaveFileDialog()
        SaveFileDialog1.DefaultExt = "xls"
        SaveFileDialog1.Title = "Select a XLS File"
        SaveFileDialog1.Filter = "XLS Files|*.XLS"
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.ValidateNames = True
        SaveFileDialog1.FileName = g_reportFileName

        If SaveFileDialog1.ShowDialog = DialogResult.OK Then
            g_reportFileName = SaveFileDialog1.FileName
            ReportFileNameEdit.Text = g_reportFileName
        End If
    End Sub

    ''' <summary>
    ''' Sets every row's check to match the master box.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Dim i As Integer
        If CheckBox1.Checked Then
            For i = 0 To ListView.Items.Count - 1
                ListView.Items.Item(i).Checked = True
            Next
        Else
            For i = 0 To ListView.Items.Count - 1
                ListView.Items.Item(i).Checked = False
            Next
        End If

    End Sub

    ''' <summary>
    ''' Parses a station written as 'A+B': the text before the first '+' is multiplied by the
    ''' alignment's station index increment, and the text after it is added. With an increment of
    ''' 20, '12+5.30' gives 12 * 20 + 5.3 = 245.3. Text without '+' counts entirely as the first
    ''' part, so '245' gives 245 * 20 = 4900. Val reads each part up to its first non-numeric
    ''' character and gives 0 for empty text. The sum is returned as a String.
    ''' </summary>
    Private Function valorEstacaV(ByVal valor As String, ByVal oProfile As AeccProfile) As String

        Dim valueLCV As String = ""
        Dim valuePV As String = ""
        Dim tamValor As Integer
        Dim j As Integer
        Dim plus_index As Integer
        Dim testChar As String = ""
        Dim LCV As Boolean
        Dim Int_increment As Integer = oProfile.Alignment.StationIndexIncrement
        tamValor = Len(valor)
        LCV = False
        For j = 1 To tamValor
            testChar = Mid(valor, j, 1)
            If testChar = "+" Then
                LCV = True
                plus_index = j + 1
                ' Pushing j past the bound ends the loop at the first '+', with plus_index on the
                ' character after it.
                j = tamValor + 1
            ElseIf Not LCV And testChar <> "+" Then
                valueLCV = valueLCV + testChar
            End If
        Next j
        If LCV Then
            ' Takes everything after the '+'. A trailing '+' leaves this empty, so it adds 0.
            valuePV = Mid(valor, plus_index, tamValor - plus_index + 1)
        End If
        valorEstacaV = Val(valueLCV) * Int_increment + Val(valuePV)
    End Function

End Class

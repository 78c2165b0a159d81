' Lists every existing-ground profile found on siteless alignments and on alignments inside sites,
' lets the user check rows and narrow each row's start and end station, and writes a
' vertical-by-station XLS report for the checked rows. Load fills the grid from the Civil 3D
' document and database references held in DLLC3DDLLCommands, so these must be set before the form
' is shown; closing or cancelling the form clears them. Selecting a row loads its stations into
' the two edit boxes. Their LostFocus handlers validate and reformat the values, and their
' TextChanged handlers copy the text back into the row. ExecuteButton_Click then reads each
' checked row's station text, converts it with valorEstacaV, and passes the profile found through
' g_profileArr to ReportWriter, opening the file when done.
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices.DocumentExtension
Imports Autodesk.AutoCAD.ApplicationServices.DocumentCollectionExtension

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.DatabaseExtension

Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.EditorInput.EditorExtension
Imports Autodesk.AutoCAD.DatabaseServices.TransactionExtension
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AECC.Interop

Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand

Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Geometry
Imports C3DDLL.C3DDLL
Public Class frmVerticalporEstaca
    ''' <summary>
    ''' Profile of the row last selected in the list. The station edit handlers validate against it
    ''' and only clear the box while it is Nothing.
    ''' </summary>
    Private g_oProfile As AeccProfile

    ''' <summary>
    ''' Parsed start and end station of the selected row, kept so that each LostFocus check can
    ''' bound one end by the other.
    ''' </summary>
    Private g_StartStation As Double
    Private g_EndStation As Double
    Private g_sFileName As String
    ''' <summary>
    ''' Target XLS path. It defaults to RelVerticalporEstaca.xls in the drawing's folder and can be
    ''' changed through the save dialog.
    ''' </summary>
    Private g_reportFileName As String

    ''' <summary>
    ''' Column positions in the list. Index 0 is the checkbox column. A new ListViewItem already has
    ''' subitem 0, so the five SubItems.Add calls in FillGrid land at 1 to 5, matching these
    ''' constants.
    ''' </summary>
    Private Const nIncludeIndex As Integer = 0
    Private Const nNameIndex As Integer = 1
    Private Const nDescriptionIndex As Integer = 2
    Private Const nStationStartIndex As Integer = 3
    Private Const nStationEndIndex As Integer = 4
    ''' <summary>
    ''' nLastIndex and nAlignNameIndex share the value 5. nLastIndex only sizes the caption array.
    ''' </summary>
    Private Const nLastIndex As Integer = 5
    Private Const nAlignNameIndex As Integer = 5

    ''' <summary>
    ''' Profiles indexed by ListView item index; FillGrid keeps the two in step.
    ''' </summary>
    Private g_profileArr() As Object

    Private sCaptionArr() As String

    ''' <summary>
    ''' Releases the shared Civil 3D references and the selected profile. CancelButton_Click clears
    ''' the same values before closing, so on cancel this runs a second time on already-cleared
    ''' values.
    ''' </summary>
    Private Sub frmVerticalporEstaca_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try

            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing

            g_oProfile = Nothing


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try
    End Sub
    Private Sub frmVerticalporEstaca_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim strResult As String

            ' A non-empty result is a message. The form shows it and closes itself through
            ' CancelButton_Click instead of loading.
            strResult = Util.ChecaHardLock()
            If strResult <> "" Then
                MsgBox(strResult)

                Call CancelButton_Click(sender, e)

                Exit Sub
            End If

            Dim oProfile As AeccProfile
            Dim profileArr(5) As Object
            Dim userInput As Boolean

            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim db As Database = doc.Database
            Dim sFileName As String
            sFileName = doc.Name

            ' The report goes next to the drawing by default, using the folder that
            ' Util.getDiretorio derives from the drawing name.
            g_reportFileName = Util.getDiretorio(sFileName) & "RelVerticalporEstaca.xls"

            ' Sets the shared increment: 50 when the drawing units are feet, otherwise 25.
            ' ExecuteButton_Click refuses to run if it is below 0.01.
            DataExtractorVerticalPorEstaca.g_staInc = GetDefaultInc()


            ReportFileNameEdit.Text = g_reportFileName

            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False
            GetCaptions()

            ' Column order must follow the index constants, because the edit handlers and
            ' ExecuteButton_Click address subitems by them.
            ListView.Columns.Add(sCaptionArr(0), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nAlignNameIndex), 80, HorizontalAlignment.Left)

            Call FillGrid()
            ' The station edits stay disabled until a row is selected, because their handlers need
            ' g_oProfile.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Builds the list rows and g_profileArr together, taking siteless alignments first and then
    ''' the alignments of each site.
    ''' </summary>
    Private Sub FillGrid()

        Dim i As Long
        Dim j As Long
        Dim oAlignment As AeccAlignment
        Dim aStringArray() As Object
        Dim oSite As AeccSite
        Dim sStaIncrement As String
        Dim oProfile As AeccProfile
        Dim oListItem As ListViewItem
        If Not (DLLC3DDLLCommands.g_oAeccDb.Sites Is Nothing And DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0) Then
            i = 0

            For Each oAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless

                ' j counts every profile seen so far, of any type, so the array has at least one
                ' slot per listed row. For example, an alignment with three profiles, one of them
                ' existing-ground, makes j = 3 (slots 0 to 3) while i only moves from 0 to 1.
                ' Slots past the last listed row stay Nothing.
                j = j + oAlignment.Profiles.Count
                ReDim Preserve g_profileArr(j)

                For Each oProfile In oAlignment.Profiles
                    ' Only existing-ground profiles are listed and stored. Skipping the others
                    ' without advancing i keeps slots and rows in step.
                    If oProfile.Type = AeccProfileType.aeccProfileSurfaceExisting Then
                        sStaIncrement = oAlignment.StationIndexIncrement
                        oListItem = New ListViewItem
                        oListItem.SubItems.Add(oProfile.Name)
                        oListItem.SubItems.Add(oProfile.Description)
                        ' The station columns hold the alignment's formatted station text with
                        ' equations, not raw numbers. valorEstacaV and Util.valorEstaca turn them
                        ' back into numbers.
                        oListItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.StartingStation))
                        oListItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.EndingStation))
                        oListItem.SubItems.Add(oProfile.Alignment.Name)
                        oListItem.Checked = True
                        ListView.Items.Add(oListItem)
                        ' CheckBox1_CheckedChanged fires only when this changes the box, which is
                        ' at the first listed row, and it checks every row present at that moment.
                        CheckBox1.Checked = True
                        ' g_profileArr(i) is filled only for listed profiles, in the same order as
                        ' ListView.Items. Because of this, a ListView item's Index is its
                        ' profile's slot, and ExecuteButton_Click and
                        ' ListView_SelectedIndexChanged depend on it.
                        g_profileArr(i) = oProfile

                        i = i + 1
                    End If
                Next

            Next


            ' Same listing as above, for alignments that belong to a site. i continues from the
            ' siteless rows, so slot and row indexes still agree.
            For Each oSite In DLLC3DDLLCommands.g_oAeccDb.Sites
                For Each oAlignment In oSite.Alignments

                    j = j + oAlignment.Profiles.Count
                    ReDim Preserve g_profileArr(j)

                    For Each oProfile In oAlignment.Profiles
                        If oProfile.Type = AeccProfileType.aeccProfileSurfaceExisting Then

                            oListItem = New ListViewItem
                            sStaIncrement = oAlignment.StationIndexIncrement
                            oListItem.SubItems.Add(oProfile.Name)
                            oListItem.SubItems.Add(oProfile.Description)
                            oListItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.StartingStation))
                            oListItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.EndingStation))
                            oListItem.SubItems.Add(oProfile.Alignment.Name)
                            oListItem.Checked = True
                            ListView.Items.Add(oListItem)
                            CheckBox1.Checked = True
                            g_profileArr(i) = oProfile

                        i = i + 1
                    End If
                    Next
                Next

            Next
        End If

    End Sub

    Private Sub GetCaptions()
        ' Sized for indices 0 to 6. The six headers fill indices 0 to 5 in column order.
        ReDim sCaptionArr(nLastIndex + 1)

        sCaptionArr(nIncludeIndex) = "Incluir"
        sCaptionArr(nNameIndex) = "Nome"
        sCaptionArr(nDescriptionIndex) = "Descrição"
        sCaptionArr(nStationStartIndex) = "Estaca Inicial"
        sCaptionArr(nStationEndIndex) = "Estaca Final"
        sCaptionArr(nAlignNameIndex) = "Alinhamento"


    End Sub

    Private Function GetDefaultInc() As Double
        ' Returns a default increment depending on units

        Dim strUnits As String

        '       Set the default based on US vs. Metric

        strUnits = General.GetUnitStr()

        ' Only the exact string "Feet" from General.GetUnitStr selects 50; any other unit string
        ' gives 25.
        If strUnits = "Feet" Then        'US
            GetDefaultInc = 50.0#
        Else
            GetDefaultInc = 25.0#
        End If


    End Function

    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double
        ' Get the display value and then convert back to raw to round it off

        GetRoundedStationVal = Util.valorEstaca(Util.formataEstacaExibeVerticalPorEstaca(oAlignment, rawVal), oAlignment)

    End Function
    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Dim pszFile As String
        Dim dwData As Long
        Dim dwLcid As Long


        Try
            dwData = 0&
            pszFile = General.getReportsHelpFile()
            ' Opens the reports HTML help at a fixed context id and keeps the returned window
            ' handle in General.ReportsHH_hWnd.
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(dwData, pszFile, General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub EndStaEdit_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress
        Try

            ' Only beeps; the character is still inserted. See StartStaEdit_KeyPress.
            If Not e.KeyChar = ChrW(8) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And Not e.KeyChar = "."c And e.KeyChar <> "+" And e.KeyChar <> "-" Then
                Beep()
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the typed end station for the selected row and rewrites it in the alignment's
    ''' station format.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus
        Try


            Dim d As Double
            Dim oSelItem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then oSelItem = ListView.SelectedItems(0)

            ' With no selected row or no current profile, the text is cleared and no station is
            ' stored.
            If g_oProfile Is Nothing Or oSelItem Is Nothing Then
                EndStaEdit.Text = ""
                Exit Sub
            End If

            ' If the text cannot be parsed, the last accepted end station is kept.
            Try
                d = Util.valorEstaca(EndStaEdit.Text, g_oProfile.Alignment)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                d = g_EndStation
            End Try

            ' The upper limit is the profile end rounded through its display form, so typing
            ' exactly the shown end is accepted. The lower limit is the current start.
            ' Out-of-range input falls back to the unrounded profile end; for example, with start
            ' 100, a typed end of 50 becomes the profile end.
            If d > GetRoundedStationVal(g_oProfile.EndingStation, g_oProfile.Alignment) Or d < g_StartStation Then
                MsgBox("The EndStation Value is out of range")
                d = g_oProfile.EndingStation
            End If
            g_EndStation = d
            ' Setting the text raises EndStaEdit_TextChanged, which copies the formatted value
            ' into the row. ExecuteButton_Click reads the range from the row, not from
            ' g_EndStation.
            EndStaEdit.Text = g_oProfile.Alignment.GetStationStringWithEquations(d)


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Keeps the selected row's end column in step with the edit box, which is where the report's
    ''' end station is taken from.
    ''' </summary>
    Private Sub EndStaEdit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged
        Dim oListItem As ListViewItem

        Try
            If ListView.SelectedItems.Count > 0 Then oListItem = ListView.SelectedItems(0)
            If Not oListItem Is Nothing Then
                oListItem.SubItems(nStationEndIndex).Text = EndStaEdit.Text
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    Private Sub StartStaEdit_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress
        Try
    
            ' Only beeps. e.Handled is left False, so the character is still inserted, and the
            ' real validation is the valorEstaca parse in LostFocus.
            If Not e.KeyChar = ChrW(8) And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And Not e.KeyChar = "."c And e.KeyChar <> "+" And _
                e.KeyChar <> "-" Then
                Beep()
            End If
     

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Same steps as EndStaEdit_LostFocus, applied to the start station.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus
        Try
            Try
                Dim d As Double
                Dim oSelItem As ListViewItem
                If ListView.SelectedItems.Count > 0 Then oSelItem = ListView.SelectedItems(0)


                If g_oProfile Is Nothing Or oSelItem Is Nothing Then
                    StartStaEdit.Text = ""
                    Exit Sub
                End If

                Try
                    d = Util.valorEstaca(StartStaEdit.Text, g_oProfile.Alignment)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Please input right format for station.")
                    d = g_StartStation

                End Try

                ' The lower limit is the profile start rounded through its display form, and the
                ' upper limit is the current end. Out-of-range input reverts to the raw profile
                ' start.
                If d < GetRoundedStationVal(g_oProfile.StartingStation, g_oProfile.Alignment) Or d > g_EndStation Then
                    MsgBox("The StartStation Value is out of range")
                    d = g_oProfile.StartingStation
                End If

                g_StartStation = d
                ' Raises StartStaEdit_TextChanged, which stores this formatted text in the row's
                ' start column.
                StartStaEdit.Text = g_oProfile.Alignment.GetStationStringWithEquations(d)


            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message)

            End Try
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try

    End Sub

    Private Sub StartStaEdit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged

        Dim oListItem As ListViewItem

        Try
            If ListView.SelectedItems.Count > 0 Then oListItem = ListView.SelectedItems(0)
            If Not oListItem Is Nothing Then
                oListItem.SubItems(nStationStartIndex).Text = StartStaEdit.Text
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try

    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus


    End Sub

    ''' <summary>
    ''' Also called from Load and ExecuteButton_Click when the lock check returns a message. Close
    ''' raises FormClosed, which clears the same references again.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try

            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing

            g_oProfile = Nothing

            Me.Close()
            Me.Dispose()


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click

        Try

            Dim dStartSta As Double
            Dim dEndSta As Double
            Dim i As Integer
            Dim j As Integer
            Dim oProfile As AeccProfile
            Dim oListItem As ListViewItem
            Dim increment As Single
            Dim totalnc As Integer
            Dim strErr As String
            Dim countRecords As Long

            '---------------------------------------------------------------------------------------------
            ' Heading Definition
            '---------------------------------------------------------------------------------------------


            Dim strResult As String

            ' The lock is checked again when the report is run, not only when the form loads.
            strResult = Util.ChecaHardLock()
            If strResult <> "" Then
                MsgBox(strResult)

                Call CancelButton_Click(sender, e)

                Exit Sub
            End If

            If ListView.Items.Count = 0 Then
                Exit Sub
            End If


            ' Check size of increment
            If DataExtractorVerticalPorEstaca.g_staInc < 0.01 Then
                MsgBox("The station increment value is invalid.")
                Exit Sub
            End If


            ' Counts the checked rows so that 90 percent of the bar can be split among them. The
            ' first 10 percent is given once the header is written.
            For i = 0 To ListView.Items.Count - 1
                If ListView.Items(i).Checked = True Then
                    totalnc = totalnc + 1
                End If
            Next


            ' With three checked rows each step is 30, so the bar goes 10, 40, 70, 100. With seven
            ' rows each step is about 12.857, and each sum is rounded to an Integer when assigned:
            ' 23, 36, 49, 62, 75, 88, then 100.857 is capped at 100. With none checked the
            ' division gives infinity, but only checked rows add it.
            increment = 90 / totalnc
            progressBarGroup.Enabled = False


            progressBarGroup.Enabled = True
            progressBarGroup.Visible = True
            ProgressBar.Visible = True

            ' A non-empty return is an error message and stops the run before any rows are
            ' written.
            strErr = ReportWriter.WriteReportHeader(g_reportFileName, "VERTICALPORESTACA", "")
            If strErr <> "" Then

                MsgBox(strErr)
                Exit Sub

            End If

            ProgressBar.Value = 10


            '---------------------------------------------------------------------------------------------
            ' Data Acquisition / Data Output
            '---------------------------------------------------------------------------------------------

            countRecords = 4

            ' countRecords starts at 4 and is handed to each AppendReportVerticalPorEstaca call. A
            ' numeric return becomes the value passed for the next profile; any other return is an
            ' error message that ends the run.
            For i = 0 To ListView.Items.Count - 1
                oListItem = ListView.Items.Item(i)
                If oListItem.Checked = True Then
                    ' The item's index is its slot in g_profileArr, as FillGrid built it.
                    oProfile = g_profileArr(oListItem.Index)

                    If Not oProfile Is Nothing Then


                        ' The range comes from the row text, converted with the alignment's
                        ' station increment, not from g_StartStation or g_EndStation.
                        dStartSta = valorEstacaV(oListItem.SubItems(nStationStartIndex).Text, oProfile)
                        dEndSta = valorEstacaV(oListItem.SubItems(nStationEndIndex).Text, oProfile)
                        Dim strAppendResult As String
                        strAppendResult = ReportWriter.AppendReportVerticalPorEstaca(oProfile, dStartSta, dEndSta, g_reportFileName, countRecords)

                        If IsNumeric(strAppendResult) Then
                            countRecords = Convert.ToInt32(strAppendResult)
                        Else
                            MsgBox(strAppendResult)
                            Exit Sub
                        End If

                        If ProgressBar.Value + increment > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = ProgressBar.Value + increment
                        End If

                    End If

                End If
                Err.Number = 1

            Next

            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False


            '---------------------------------------------------------------------------------------------
            ' Launch application to open file
            '---------------------------------------------------------------------------------------------
            General.OpenFileByDefaultBrowser(g_reportFileName)


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected row into the edits and makes its profile current. Under On Error Resume
    ''' Next, when the selection becomes empty each statement reading SelectedItems(0) fails and is
    ''' skipped. The edits stay enabled, and the previous stations and g_oProfile remain.
    ''' </summary>
    Private Sub ListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        On Error Resume Next

        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True
        ' Setting these texts raises the TextChanged handlers, which write the same text back into
        ' the row.
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationEndIndex).Text
        ' Both stations are parsed against the row's own alignment, so LostFocus has both bounds
        ' before the user edits either one.
        g_StartStation = Util.valorEstaca(StartStaEdit.Text, g_profileArr(ListView.SelectedItems(0).Index).Alignment)
        g_EndStation = Util.valorEstaca(EndStaEdit.Text, g_profileArr(ListView.SelectedItems(0).Index).Alignment)

        g_oProfile = g_profileArr(ListView.SelectedItems(0).Index)

    End Sub
    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        '' Allow the user to select or change the filename to save the file

        Try
            Dim dlgFileName As New SaveFileDialog

            dlgFileName.DefaultExt = "xls"
            dlgFileName.Title = "Select a XLS File"
            dlgFileName.Filter = "XLS Files|*.XLS"
            dlgFileName.FilterIndex = 1
            dlgFileName.ValidateNames = True
            ' The dialog opens on the current path. Cancelling leaves the path unchanged.
            dlgFileName.FileName = g_reportFileName

            If dlgFileName.ShowDialog() = DialogResult.OK Then
                g_reportFileName = dlgFileName.FileName
                ReportFileNameEdit.Text = g_reportFileName
            Else
                Exit Sub
            End If


        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        'Selecionar todos os perfis
        Try

            Dim i As Integer

            ' Applies the box state to every row. Rows can still be toggled one by one afterwards.
            If CheckBox1.Checked = True Then
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items.Item(i).Checked = True
                Next

            Else
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items.Item(i).Checked = False
                Next

            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Converts station text of the form whole+offset into a distance. The part before the first
    ''' "+" is multiplied by the alignment's StationIndexIncrement and the part after it is added;
    ''' with increment 20, "12+5.50" gives 12 * 20 + 5.5 = 245.5. Without a "+", the whole text is
    ''' taken as the station count, so "12" gives 240. The result is returned as a String and
    ''' converted to Double by the caller's assignment.
    ''' </summary>
    Private Function valorEstacaV(ByVal valor As String, ByVal oProfile As AeccProfile) As String
        Dim estacaInteira As String = ""
        Dim strFinal As String = ""
        Dim repInt As Integer
        Dim strUnitRaw As String
        Dim i As Integer
        Dim tam As Integer
        Dim mais As Boolean
        Dim letra As String = ""

        'Aquisição do intervalo para emplacamento das estacas
        Dim intervalo As Integer
        'Como só se pode ter numeros inteiros no intervalo de estacas só se pega a parte inteira desse valor.
        intervalo = oProfile.Alignment.StationIndexIncrement

        tam = Len(valor)
        mais = False

        ' Characters before the first "+" build estacaInteira. When a "+" is found, repInt marks
        ' where the offset starts and the loop index is pushed past the end, so scanning stops
        ' there.
        For i = 1 To tam
            letra = Mid(valor, i, 1)
            If letra = "+" Then
                mais = True
                repInt = i + 1
                i = tam + 1
            ElseIf mais = False And letra <> "+" Then
                estacaInteira = estacaInteira & letra
            End If
        Next

        If mais = True Then
            ' Takes everything after the "+" up to the end of the text.
            strFinal = Mid(valor, repInt, tam - repInt + 1)

        End If

        ' Val reads the leading number with "." as decimal separator whatever the locale, and
        ' gives 0 for empty text, so a missing offset adds nothing.
        valorEstacaV = Val(estacaInteira) * intervalo + Val(strFinal)
    End Function



End Class

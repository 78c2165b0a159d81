' Lists the existing-ground surface profiles of the active Civil 3D drawing, from siteless
' alignments first and then from site alignments, and writes a vertical-by-station report for the
' checked ones to a spreadsheet file. FillGrid keeps g_profileArr in step with ListView row
' indexes, and both ExecuteButton_Click and ListView_SelectedIndexChanged rely on that to find a
' row's profile. Selecting a row loads its stations into the two edit boxes and sets g_oProfile,
' g_StartStation and g_EndStation, which the LostFocus handlers use as range bounds. The
' TextChanged handlers copy the edits back into the row, where Execute reads them. Cancelling or
' closing clears the shared Civil 3D references in DLLC3DDLLCommands.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Interop

Imports C3DDLL.C3DDLL
Imports System.IO

Public Class frmVerticalporEstaca

    ''' <summary>
    ''' Profile of the currently selected row. It stays Nothing until a row is selected, and the
    ''' LostFocus handlers then clear their box instead of validating.
    ''' </summary>
    Private g_oProfile As AeccProfile
    ''' <summary>
    ''' Parsed start and end stations of the selected row. Each one serves as a bound for the other
    ''' in the LostFocus checks.
    ''' </summary>
    Dim g_StartStation As Double
    Dim g_EndStation As Double
    Dim g_sFileName As String
    ''' <summary>
    ''' Report path. Load sets it to a default beside the drawing, and FileSelectionButton_Click can
    ''' replace it.
    ''' </summary>
    Dim g_reportFileName As String

    ''' <summary>
    ''' SubItem indexes of the ListView columns. Index 0 is the item's own text, which is shown
    ''' under the include/check column.
    ''' </summary>
    Const nIncludeIndex As Integer = 0
    Const nNameIndex As Integer = 1
    Const nDescriptionIndex As Integer = 2
    Const nStationStartIndex As Integer = 3
    Const nStationEndIndex As Integer = 4
    Const nLastIndex As Integer = 5

    ''' <summary>
    ''' Shares the value 5 with nLastIndex because the alignment name is the last column.
    ''' </summary>
    Const nAlignNameIndex As Integer = 5

    ''' <summary>
    ''' Element i holds the profile shown in ListView row i. The array is grown by total profile
    ''' counts, so entries after the last row can be Nothing.
    ''' </summary>
    Dim g_profileArr() As Object
    Dim sCaptionArr() As String

    ''' <summary>
    ''' Clears the Civil 3D application, document and database references shared through
    ''' DLLC3DDLLCommands, along with the selected profile. FillGrid reads those shared references,
    ''' so they must be set again before the form loads another time.
    ''' </summary>
    Private Sub frmVerticalporEstaca_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        Try

            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing

            g_oProfile = Nothing

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try

    End Sub

    Private Sub frmVerticalporEstaca_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sRet As String
        Dim oArr() As Object
        Dim oDoc As AcadDocument

        Try

            ' A non-empty return is an error message. The form is then cancelled before anything
            ' is filled.
            sRet = Util.ChecaHardLock()
            If sRet <> "" Then
                MsgBox(sRet)
                Call CancelButton_Click(sender, e)
                Exit Sub
            End If

            ReDim oArr(5)

            Dim oAcad As Autodesk.AutoCAD.ApplicationServices.Document
            Dim oCurDoc As Autodesk.AutoCAD.DatabaseServices.Database

            ' Get the current document
            oAcad = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            oCurDoc = oAcad.Database

            Dim sDocName = oAcad.Name

            ' The default report goes in the directory derived from the drawing name, under a
            ' fixed file name.
            g_reportFileName = Util.getDiretorio(sDocName) & "RelVerticalporEstaca.xls"

            ' The increment is 50 for feet and 25 otherwise. ExecuteButton_Click refuses to run
            ' with any value below 0.01.
            DataExtractorVerticalPorEstaca.g_staInc = GetDefaultInc()

            ReportFileNameEdit.Text = g_reportFileName

            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            ' Must run before the columns are added, because the headers are read from sCaptionArr
            ' by the column index constants.
            GetCaptions()

            ' Columns are added in the same order as the index constants, so SubItems(n) lines up
            ' with column n.
            ListView.Columns.Add(sCaptionArr(nIncludeIndex), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nAlignNameIndex), 80, HorizontalAlignment.Left)

            Call FillGrid()

            ' Both edit boxes stay disabled until ListView_SelectedIndexChanged enables them for a
            ' selected row.
            StartStaEdit.Enabled = False
            EndStaEdit.Enabled = False

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds one checked row per existing-ground profile and stores that profile at the same index
    ''' in g_profileArr.
    ''' </summary>
    Private Sub FillGrid()
        Dim oSite As AeccSite
        Dim oAlignment As AeccAlignment
        Dim oProfile As AeccProfile
        Dim sStaIncrement As String

        If DLLC3DDLLCommands.g_oAeccDb.Sites Is Nothing And DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0 Then
            Exit Sub
        End If

        Dim lIndex As Long
        Dim nItems As Long

        lIndex = 0
        nItems = 0

        ' nItems counts every profile seen and lIndex counts only the rows added. Because the
        ' array is resized to nItems before each alignment, it always has room. Example: alignment
        ' A has 3 profiles, 1 of them existing ground, and alignment B has 2, both existing
        ' ground. After A the upper bound is 3 and lIndex is 1; after B the bound is 5 and lIndex
        ' is 3, leaving entries 3 to 5 as Nothing.
        For Each oAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless
            nItems = nItems + oAlignment.Profiles.Count()
            ReDim Preserve g_profileArr(nItems)
            For Each oProfile In oAlignment.Profiles
                ' Profiles of other types produce no row but are still counted in nItems.
                If oProfile.Type = AeccProfileType.aeccProfileSurfaceExisting Then
                    sStaIncrement = CStr(oAlignment.StationIndexIncrement)

                    Dim oItem As ListViewItem
                    ' A new item already has one SubItem holding its own text, so the five Adds
                    ' land at indexes 1 to 5.
                    oItem = New ListViewItem
                    oItem.SubItems.Add(oProfile.Name)
                    oItem.SubItems.Add(oProfile.Description)
                    ' Stations are shown as alignment station strings with equations. They are
                    ' parsed back later by Util.valorEstaca or valorEstacaV.
                    oItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.StartingStation))
                    oItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.EndingStation))
                    oItem.SubItems.Add(oProfile.Alignment.Name)
                    oItem.Checked = True

                    ListView.Items.Add(oItem)

                    ' Setting the master box raises CheckBox1_CheckedChanged, which checks every
                    ' row.
                    CheckBox1.Checked = True

                    g_profileArr(lIndex) = oProfile
                    lIndex = lIndex + 1

                End If
            Next
        Next

        ' Site alignments are appended after the siteless ones, using the same shared lIndex/array
        ' indexing.
        For Each oSite In DLLC3DDLLCommands.g_oAeccDb.Sites
            For Each oAlignment In oSite.Alignments
                nItems = nItems + oAlignment.Profiles.Count()
                ReDim Preserve g_profileArr(nItems)
                For Each oProfile In oAlignment.Profiles

                    ' Added if statement below
                    If oProfile.Type = AeccProfileType.aeccProfileSurfaceExisting Then
                        Dim oItem As ListViewItem
                        oItem = New ListViewItem
                        sStaIncrement = CStr(oAlignment.StationIndexIncrement)
                        oItem.SubItems.Add(oProfile.Name)
                        oItem.SubItems.Add(oProfile.Description)
                        oItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.StartingStation))
                        oItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.EndingStation))
                        oItem.SubItems.Add(oProfile.Alignment.Name)
                        oItem.Checked = True

                        ListView.Items.Add(oItem)

                        CheckBox1.Checked = True

                        g_profileArr(lIndex) = oProfile
                        lIndex = lIndex + 1
                    End If
                Next
            Next
        Next

        If nItems = 0 Then Exit Sub

    End Sub

    ''' <summary>
    ''' The array is filled in column-index order with the Portuguese header texts.
    ''' </summary>
    Private Sub GetCaptions()

        ReDim sCaptionArr(nLastIndex + 1)
        sCaptionArr(nIncludeIndex) = "Incluir"
        sCaptionArr(nNameIndex) = "Nome"
        sCaptionArr(nDescriptionIndex) = "Descrição"
        sCaptionArr(nStationStartIndex) = "Estaca Inicial"
        sCaptionArr(nStationEndIndex) = "Estaca Final"
        sCaptionArr(nAlignNameIndex) = "Alinhamento"
    End Sub

    ''' <summary>
    ''' The default is 50 when General.GetUnitStr reports "Feet" and 25 for any other unit string.
    ''' </summary>
    Private Function GetDefaultInc() As Double

        If General.GetUnitStr() = "Feet" Then
            GetDefaultInc = 50.0
        Else
            GetDefaultInc = 25.0
        End If

    End Function

    ''' <summary>
    ''' Formats the raw station the way the report displays it and parses that text back. The
    ''' LostFocus range checks therefore compare the typed value against the profile limit after the
    ''' same text conversion.
    ''' </summary>
    Private Function GetRoundedStationVal(ByVal rawVal As Double, ByVal oAlignment As AeccAlignment) As Double

        GetRoundedStationVal = Util.valorEstaca(Util.formataEstacaExibeVerticalPorEstaca(oAlignment, rawVal), oAlignment)

    End Function

    ''' <summary>
    ''' Opens the reports HTML help at a fixed context id and keeps the returned handle in
    ''' General.ReportsHH_hWnd.
    ''' </summary>
    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click

        Try

            Dim oHelpFileName As String
            Dim i As Long

            i = 0

            oHelpFileName = General.getReportsHelpFile()

            General.ReportsHH_hWnd = General.ReportsHtmlHelp(i, oHelpFileName, General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_INCREMENTAL_STATIONING_REPORT_ALIGNMENTS)

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Beeps for any key other than a digit, backspace, '.', '+' or '-'. e.Handled is not set, so
    ''' the character still reaches the box and bad text is only caught on LostFocus.
    ''' </summary>
    Private Sub EndStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EndStaEdit.KeyPress

        Try

            If Not e.KeyChar = ControlChars.Back And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And
                Not e.KeyChar = "."c And (CStr(e.KeyChar) <> "+") And (CStr(e.KeyChar) <> "-") Then
                Beep()
            End If

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Validates the typed end station against the selected profile and rewrites the box in
    ''' formatted form.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.LostFocus

        Try

            Dim oItem As ListViewItem
            Dim dEndSta As Double
            If ListView.SelectedItems.Count > 0 Then oItem = ListView.SelectedItems(0)

            If g_oProfile Is Nothing Or oItem Is Nothing Then
                EndStaEdit.Text = ""
                Exit Sub
            End If

            ' When the text cannot be parsed, the last accepted end station is kept.
            Try
                dEndSta = Util.valorEstaca(EndStaEdit.Text, g_oProfile.Alignment)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox("Please input right format for station.")
                dEndSta = g_EndStation
            End Try

            'If the new value is greater than 
            If (dEndSta > (GetRoundedStationVal(g_oProfile.EndingStation, g_oProfile.Alignment))) _
            Or (dEndSta < g_StartStation) Then
                MsgBox("The EndStation Value is out of range")
                dEndSta = g_oProfile.EndingStation
            End If
            g_EndStation = dEndSta
            ' Setting Text raises EndStaEdit_TextChanged, which writes the formatted string into
            ' the row's end column for ExecuteButton_Click.
            EndStaEdit.Text = g_oProfile.Alignment.GetStationStringWithEquations(dEndSta)


        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every change is copied into the selected row, so the row can briefly hold unvalidated text
    ''' until LostFocus reformats it.
    ''' </summary>
    Private Sub EndStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EndStaEdit.TextChanged

        Try

            Dim oItem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then oItem = ListView.SelectedItems(0)
            If Not oItem Is Nothing Then
                oItem.SubItems(nStationEndIndex).Text = EndStaEdit.Text
            End If

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same character filter as EndStaEdit_KeyPress, and it also only beeps.
    ''' </summary>
    Private Sub StartStaEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles StartStaEdit.KeyPress

        Try

            If Not e.KeyChar = ControlChars.Back And (e.KeyChar < "0"c Or e.KeyChar > "9"c) And
                Not e.KeyChar = "."c And (CStr(e.KeyChar) <> "+") And (CStr(e.KeyChar) <> "-") Then
                Beep()
            End If

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors EndStaEdit_LostFocus, but for the start of the range.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.LostFocus

        Try

            Try
                Dim oItem As ListViewItem
                Dim dStartSta As Double
                If ListView.SelectedItems.Count > 0 Then oItem = ListView.SelectedItems(0)

                If g_oProfile Is Nothing Or oItem Is Nothing Then
                    StartStaEdit.Text = ""
                    Exit Sub
                End If

                Try
                    dStartSta = Util.valorEstaca(StartStaEdit.Text, g_oProfile.Alignment)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Please input right format for station.")
                    dStartSta = g_StartStation
                End Try

                ' The accepted range runs from the converted profile start up to g_EndStation, and
                ' anything outside it resets to the profile's starting station. Example: with the
                ' profile starting at 0 and g_EndStation at 800, typing 900 resets the box to 0.
                If (dStartSta < (GetRoundedStationVal(g_oProfile.StartingStation, g_oProfile.Alignment))) _
                Or (dStartSta > g_EndStation) Then
                    MsgBox("The StartStation Value is out of range")
                    dStartSta = g_oProfile.StartingStation
                End If
                g_StartStation = dStartSta
                ' Like the end box, this assignment passes through StartStaEdit_TextChanged into
                ' the row's start column.
                StartStaEdit.Text = g_oProfile.Alignment.GetStationStringWithEquations(dStartSta)

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                MsgBox(ex.Message)
            End Try

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try

    End Sub

    Private Sub StartStaEdit_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles StartStaEdit.TextChanged

        Try

            Dim oItem As ListViewItem
            If ListView.SelectedItems.Count > 0 Then oItem = ListView.SelectedItems(0)

            If Not oItem Is Nothing Then
                oItem.SubItems(nStationStartIndex).Text = StartStaEdit.Text
            End If

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try

    End Sub

    Private Sub Frame3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Frame3.LostFocus

    End Sub

    ''' <summary>
    ''' Also called from Load and ExecuteButton_Click when the hard-lock check fails. Close raises
    ''' FormClosed, which clears the same references again.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click

        Try

            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing

            g_oProfile = Nothing

            'End the program
            Me.Close()
            MyBase.Dispose()

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the report header, then appends one block per checked row, and finally opens the
    ''' file.
    ''' </summary>
    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click

        Dim sRet As String
        Dim i As Integer
        Dim nCount As Integer
        Dim ValeIncrement As Single
        Dim oProfile As AeccProfile
        Dim oItem As ListViewItem
        Dim sTempHeader As String

        Try

            ' The hard lock is checked again at run time, not only on load.
            sRet = Util.ChecaHardLock()
            If sRet <> "" Then
                MsgBox(sRet)
                Call CancelButton_Click(sender, e)
                Exit Sub
            End If

            If ListView.Items.Count = 0 Then Return

            If DataExtractorVerticalPorEstaca.g_staInc < 0.01 Then

                MsgBox("The station increment value is invalid.")
                Exit Sub

            End If

            Dim dStartStation As Double
            Dim dEndStation As Double
            Dim reportHeaderResult As String
            Dim reportRowIndex As Long

            ' Get total alignment count to use for Progress Bar
            For i = 0 To ListView.Items.Count - 1
                If ListView.Items(i).Checked Then
                    nCount = nCount + 1
                End If
            Next
            ValeIncrement = CSng(90.0 / nCount)

            ' Show the Progress Bar
            progressBarGroup.Enabled = False
            progressBarGroup.Enabled = True
            progressBarGroup.Visible = True
            ProgressBar.Visible = True

            ' Write the Report Header
            reportHeaderResult = ReportWriter.WriteReportHeader(g_reportFileName, "VERTICALPORESTACA", "")
            If reportHeaderResult <> "" Then
                MsgBox(reportHeaderResult)
                Exit Sub
            End If
            ProgressBar.Value = 10

            ' Data starts at row index 4. Each append returns the next row index as numeric text,
            ' or a message, which stops the run.
            reportRowIndex = 4

            For i = 0 To ListView.Items.Count - 1

                oItem = ListView.Items(i)

                'if the profiles was checked
                If oItem.Checked Then

                    'set the profile object
                    oProfile = g_profileArr(oItem.Index)


                    If Not oProfile Is Nothing Then

                        ' The row's station text is converted by valorEstacaV. Its String result
                        ' is implicitly converted to Double here.
                        dStartStation = valorEstacaV(oItem.SubItems(nStationStartIndex).Text, oProfile)
                        dEndStation = valorEstacaV(oItem.SubItems(nStationEndIndex).Text, oProfile)


                        Dim appendResult As String = ReportWriter.AppendReportVerticalPorEstaca(oProfile, dStartStation, dEndStation, g_reportFileName, reportRowIndex)
                        If IsNumeric(appendResult) Then
                            reportRowIndex = Convert.ToInt32(appendResult)
                        Else
                            MsgBox(appendResult)
                            Exit Sub
                        End If

                        ' Update Progress Bar
                        If ProgressBar.Value + ValeIncrement > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = ProgressBar.Value + ValeIncrement
                        End If

                    End If

                End If

                Err.Number = 1
            Next

            ' Close the Progress Bar
            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            General.OpenFileByDefaultBrowser(g_reportFileName)

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' On Error Resume Next skips failing lines, such as SelectedItems(0) when the selection has
    ''' just been cleared. In that case the boxes become enabled but keep their text, and the
    ''' globals keep the previous row's values.
    ''' </summary>
    Private Sub ListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged

        On Error Resume Next

        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True

        ' Setting the box texts raises the TextChanged handlers, which write the same text back
        ' into the row.
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationEndIndex).Text

        g_StartStation = Util.valorEstaca(StartStaEdit.Text, g_profileArr(ListView.SelectedItems(0).Index).Alignment)
        g_EndStation = Util.valorEstaca(EndStaEdit.Text, g_profileArr(ListView.SelectedItems(0).Index).Alignment)

        ' The profile is set last, after both stations have been parsed with that profile's
        ' alignment.
        g_oProfile = g_profileArr(ListView.SelectedItems(0).Index)
    End Sub

    ''' <summary>
    ''' Cancelling the dialog leaves g_reportFileName unchanged.
    ''' </summary>
    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click

        Try

            Dim sfd As New SaveFileDialog 'call the save file dialog

            'set the properties of the save file dialog
            With sfd

                .DefaultExt = ("xls")
                .Title = "Select a XLS File"
                .Filter = "XLS Files|*.XLS"
                .FilterIndex = 1
                .ValidateNames = True
                .FileName = g_reportFileName

                If .ShowDialog = DialogResult.OK Then 'if selection is changed
                    g_reportFileName = sfd.FileName
                    ReportFileNameEdit.Text = g_reportFileName
                Else 'if the selection is cancel
                    Exit Sub
                End If
            End With

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The master box sets the checked state of every row to its own state.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

        Try
            Dim i As Integer

            If CheckBox1.Checked Then
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items(i).Checked = True
                Next

            Else
                For i = 0 To ListView.Items.Count - 1
                    ListView.Items(i).Checked = False
                Next
            End If

        Catch oEx As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(oEx.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Converts "station+offset" text into a distance. The digits before the first '+' are
    ''' multiplied by the alignment's station index increment, rounded to an integer, and the text
    ''' after the '+' is added. Example: with an increment of 20, "12+5.5" gives 12*20+5.5 = 245.5.
    ''' Text with no '+' is treated entirely as a station count, so "245" gives 4900. The result is
    ''' returned as a String.
    ''' </summary>
    Private Function valorEstacaV(ByVal valor As String, oProfile As AeccProfile) As String

        Dim Letra As String
        Dim Valor_C As String
        Dim Valor_M As String = ""
        Dim Tamanho As Integer
        Dim i As Integer
        Dim Mais As Boolean
        Dim F As Integer
        Dim Estaca As Double

        Dim incremento As Integer

        incremento = CInt(oProfile.Alignment.StationIndexIncrement)

        Letra = ""
        Valor_C = ""

        Tamanho = Len(valor)
        Mais = False
        For i = 1 To Tamanho
            Letra = Mid(valor, i, 1)
            If Letra = "+" Then
                Mais = True
                F = i + 1
                ' Pushing i past Tamanho ends the loop at the first '+'. F then points at the
                ' character just after it.
                i = Tamanho + 1
            Else
                If Mais = False Then
                    If Letra <> "+" Then
                        Valor_C = Valor_C & Letra
                    End If
                End If
            End If
        Next

        If Mais = True Then
            ' A trailing '+' gives a zero-length Mid, and Val of the empty result adds 0.
            Valor_M = Mid(valor, F, Tamanho - F + 1)
        End If

        ' Val reads leading numeric characters with '.' as the decimal point and stops at the
        ' first character it cannot use.
        Estaca = Val(Valor_C) * incremento + Val(Valor_M)

        valorEstacaV = Estaca

    End Function


End Class

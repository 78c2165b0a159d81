' Lists the finished-grade profiles of the active Civil 3D drawing, lets the user choose which to
' include and adjust each one's start and end stations, then writes a vertical-alignment XLS
' report and opens it. Load builds the columns and calls FillGrid, which walks siteless alignments
' first and then the alignments of every site, adding one checked row per finished-grade profile
' and storing that profile in g_profileArr at the same index as its row. Selecting a row loads its
' station text into the two edit boxes and sets g_oProfile, g_StartStation and g_EndStation. Edits
' are validated on LostFocus and copied back into the row by TextChanged. ExecuteButton reads the
' station text from each checked row and hands the parsed values to ReportWriter.
Option Explicit On

Imports System
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.Runtime
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports acadActin = Autodesk.AutoCAD.Interop
Imports C3DDLL.C3DDLL

Public Class frmAlinhamentoVertical
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Profile of the currently selected row; the station edit boxes validate against it, and
    ''' Cancel and FormClosed set it to Nothing.
    ''' </summary>
    Private g_oProfile As AeccProfile
    ''' <summary>
    ''' Numeric start station of the selected row; EndStaEdit_LostFocus uses it as the lower limit
    ''' for the end station.
    ''' </summary>
    Private g_StartStation As Double
    ''' <summary>
    ''' Numeric end station of the selected row; StartStaEdit_LostFocus uses it as the upper limit
    ''' for the start station.
    ''' </summary>
    Private g_EndStation As Double
    Private g_sFileName As String
    ''' <summary>
    ''' Report path; it starts in the drawing's folder and the save dialog can replace it.
    ''' </summary>
    Private g_reportFileName As String

    ''' <summary>
    ''' Column positions in the ListView. Captions, SubItems.Add order and the SubItems reads
    ''' all depend on these staying in step.
    ''' </summary>
    Private Const nIncludeIndex As Integer = 0
    Private Const nNameIndex As Integer = 1
    Private Const nDescriptionIndex As Integer = 2
    Private Const nStationStartIndex As Integer = 3
    Private Const nStationEndIndex As Integer = 4
    Private Const nAlignNameIndex As Integer = 5
    ''' <summary>
    ''' Highest column index; GetCaptions sizes the caption array from it.
    ''' </summary>
    Private Const nLastIndex As Integer = 5
    Private sCaptionArr() As String
    ''' <summary>
    ''' One slot per listed row, in ListView order, so a row's Index reads its profile. The array
    ''' grows by every profile of each alignment, finished-grade or not, so slots past the last row
    ''' stay Nothing.
    ''' </summary>
    Private g_profileArr As Object()

    ''' <summary>
    ''' Drops the selected profile and the shared Civil 3D references held in DLLC3DDLLCommands when
    ''' the form closes.
    ''' </summary>
    Private Sub frmAlinhamentoVertical_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            g_oProfile = Nothing
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub frmAlinhamentoVertical_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim profileArr() As Object

        Try
            ReDim profileArr(5)
            Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document =
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim acCurDb As Autodesk.AutoCAD.DatabaseServices.Database = acDoc.Database
            Dim nmArquivoDWG As String = acDoc.Name
            ' The folder from Util.getDiretorio is joined directly to the file name, so it must
            ' already end in a separator for the report to land beside the drawing.
            g_reportFileName = Util.getDiretorio(nmArquivoDWG) & "RelAlinhamentoVertical.xls"
            ReportFileNameEdit.Text = g_reportFileName

            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False
            ' Captions must exist before the columns are added, because each column reads its
            ' caption by index.
            GetCaptions()
            ' Columns are added in index order to match the order FillGrid adds SubItems. Column 0
            ' is the item's own text, which stays empty and only shows the check box.
            ListView.Columns.Add(sCaptionArr(nIncludeIndex), 40, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nNameIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nDescriptionIndex), 100, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationStartIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nStationEndIndex), 80, HorizontalAlignment.Left)
            ListView.Columns.Add(sCaptionArr(nAlignNameIndex), 80, HorizontalAlignment.Left)

            ' FillGrid runs after the columns exist so every SubItem it adds has a column.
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

        ' Nothing is listed when the drawing has neither sites nor siteless alignments.
        If DLLC3DDLLCommands.g_oAeccDb.Sites.Count = 0 And DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless.Count = 0 Then Exit Sub

        Dim nProfileCount As Long = 0
        Dim nTotProfiles As Long
        Dim sStaIncrement As String

        ' Siteless alignments are walked before site alignments, and this traversal order is the
        ' row order.
        For Each oAlignment As AeccAlignment In DLLC3DDLLCommands.g_oAeccDoc.AlignmentsSiteless

            'check new profile count
            nTotProfiles = nTotProfiles + oAlignment.Profiles.Count
            'expand the array
            ReDim Preserve g_profileArr(nTotProfiles)

            For Each oProfile As AeccProfile In oAlignment.Profiles
                ' Only finished-grade profiles become rows; the other profiles still count toward
                ' the array size.
                If oProfile.Type = AeccProfileType.aeccProfileFG Then
                    'instantiate a new alignment item
                    Dim newItem As New ListViewItem
                    sStaIncrement = oAlignment.StationIndexIncrement
                    ' A new item's own text is column 0, so this first SubItem lands at nNameIndex
                    ' and the rest follow the index constants.
                    newItem.SubItems.Add(oProfile.Name)
                    newItem.SubItems.Add(oProfile.Description)
                    ' Stations are stored as formatted strings with equations applied, and
                    ' ExecuteButton later parses these same strings with valorEstacaV.
                    newItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.StartingStation))
                    newItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.EndingStation))
                    newItem.SubItems.Add(oProfile.Alignment.Name)

                    ' Every row starts checked. Setting CheckBox1 fires CheckedChanged only on its
                    ' first change to True, and that pass checks the rows listed so far.
                    newItem.Checked = True
                    ListView.Items.Add(newItem)
                    CheckBox1.Checked = True

                    'put the profile in the array
                    g_profileArr(nProfileCount) = oProfile
                    nProfileCount = nProfileCount + 1
                End If
            Next
        Next

        'Do this for all Sites
        For Each oSite As AeccSite In DLLC3DDLLCommands.g_oAeccDb.Sites
            'for each site, do this for each alignment
            For Each oAlignment As AeccAlignment In oSite.Alignments
                'check new profile count
                nTotProfiles = nTotProfiles + oAlignment.Profiles.Count
                'expand the array
                ReDim Preserve g_profileArr(nTotProfiles)
                'for each alignment, do this for each profile
                For Each oProfile As AeccProfile In oAlignment.Profiles
                    If oProfile.Type = AeccProfileType.aeccProfileFG Then
                        'instantiate a new alignment item
                        Dim newItem As New ListViewItem
                        sStaIncrement = oAlignment.StationIndexIncrement
                        newItem.SubItems.Add(oProfile.Name)
                        newItem.SubItems.Add(oProfile.Description)
                        newItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.StartingStation))
                        newItem.SubItems.Add(oAlignment.GetStationStringWithEquations(oProfile.EndingStation))
                        newItem.SubItems.Add(oProfile.Alignment.Name)

                        newItem.Checked = True
                        ListView.Items.Add(newItem)
                        CheckBox1.Checked = True

                        'put the profile in the array
                        g_profileArr(nProfileCount) = oProfile
                        nProfileCount = nProfileCount + 1
                    End If
                Next
            Next 'oAlignment
        Next 'oSite

        If nTotProfiles = 0 Then Exit Sub

    End Sub

    Private Sub GetCaptions()
        ' Bound nLastIndex + 1 gives seven slots for six captions.
        ReDim sCaptionArr(nLastIndex + 1)
        sCaptionArr(nIncludeIndex) = "Incluir"
        sCaptionArr(nNameIndex) = "Nome"
        sCaptionArr(nDescriptionIndex) = "Descrição"
        sCaptionArr(nStationStartIndex) = "Estaca Inicial"
        sCaptionArr(nStationEndIndex) = "Estaca Final"
        sCaptionArr(nAlignNameIndex) = "Alinhamento"
    End Sub

    ''' <summary>
    ''' Returns 50 when the unit string is "Feet" and 25 for any other unit.
    ''' </summary>
    Private Function GetDefaultInc() As Double

        Dim tempVal As String
        Dim retVal As Double

        tempVal = General.GetUnitStr()
        If tempVal = "Feet" Then
            retVal = 50
        Else
            retVal = 25
        End If
        GetDefaultInc = retVal

    End Function

    ''' <summary>
    ''' Formats the value as a station string and parses it back with Util.valorEstaca. A typed
    ''' station that matches the displayed limit then compares as equal instead of failing on extra
    ''' precision.
    ''' </summary>
    Private Function GetRoundedStationVal(rawVal As Double, oAlignment As AeccAlignment) As Double
        'enclose the doubles into strings
        Dim rawString As String

        rawString = oAlignment.GetStationStringWithEquations(rawVal)
        'Round the string back into double
        GetRoundedStationVal = Util.valorEstaca(rawString, oAlignment)

    End Function

    Private Sub HelpButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpButton.Click

        Try
            Dim lCall As Long
            Dim sHelpFile As String

            lCall = 0
            sHelpFile = General.getReportsHelpFile

            ' Opens the reports help file at the context id for this report.
            General.ReportsHH_hWnd = General.ReportsHtmlHelp(lCall, sHelpFile, General.HH_HELP_CONTEXT, General.IDH_AECC_REPORTS_CREATE_PVI_STATION_AND_CURVE_REPORT)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Any key other than backspace, a digit, '.', '+' or '-' produces a beep. The key is not
    ''' suppressed here, so the character is still entered.
    ''' </summary>
    Private Sub EndStaEdit_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) _
                                    Handles EndStaEdit.KeyPress

        Try
            If (eventArgs.KeyChar <> Chr(System.Windows.Forms.Keys.Back)) And _
               ((eventArgs.KeyChar < Chr(System.Windows.Forms.Keys.D0)) Or (eventArgs.KeyChar > Chr(System.Windows.Forms.Keys.D9))) And _
               (eventArgs.KeyChar <> "."c) And _
               (eventArgs.KeyChar <> "+") And _
               (eventArgs.KeyChar <> "-") Then
                Beep()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Parses the end-station text, checks it against the selected profile, and writes back the
    ''' value it accepts.
    ''' </summary>
    Private Sub EndStaEdit_LostFocus(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) _
                                    Handles EndStaEdit.LostFocus

        Dim tmpStation As Double
        Dim lvwItem As ListViewItem

        Try
            If ListView.SelectedItems.Count > 0 Then lvwItem = ListView.SelectedItems(0)


            ' With no selected profile or row, the box is cleared.
            If g_oProfile Is Nothing Or lvwItem Is Nothing Then
                EndStaEdit.Text = ""
            Else
                ' If parsing raises an exception, the previous end station is kept.
                Try
                    tmpStation = valorEstacaV(EndStaEdit.Text, g_oProfile)

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Please input right format for station.")
                    'return the original if an error occured
                    tmpStation = g_EndStation
                End Try

                ' The accepted range runs from the current start station up to the profile's
                ' ending station rounded through its station string. A value outside it is
                ' replaced by the raw ending station.
                If (tmpStation > GetRoundedStationVal(g_oProfile.EndingStation, g_oProfile.Alignment)) Or (tmpStation < g_StartStation) Then
                    'reset the values
                    MsgBox("The EndStation Value is out of range")
                    tmpStation = g_oProfile.EndingStation
                End If

                'Assign the valid number to the global variable
                g_EndStation = tmpStation
                ' Assigning Text fires EndStaEdit_TextChanged, which copies the formatted value
                ' into the selected row. ExecuteButton reads the station from there.
                EndStaEdit.Text = g_oProfile.Alignment.GetStationStringWithEquations(tmpStation)
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    Private Sub EndStaEdit_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                    Handles EndStaEdit.TextChanged
        Dim lvwItem As ListViewItem

        Try
            ' Mirrors the box text into the selected row's end-station cell while the user types.
            If ListView.SelectedItems.Count > 0 Then lvwItem = ListView.SelectedItems(0)
            If lvwItem Is Nothing Then
            Else
                lvwItem.SubItems(nStationEndIndex).Text = EndStaEdit.Text
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub StartStaEdit_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) _
                                    Handles StartStaEdit.KeyPress

        Try
            ' Same key filter as the end-station box: other keys only beep and are not blocked.
            If (eventArgs.KeyChar <> Chr(System.Windows.Forms.Keys.Back)) And _
               ((eventArgs.KeyChar < Chr(System.Windows.Forms.Keys.D0)) Or (eventArgs.KeyChar > Chr(System.Windows.Forms.Keys.D9))) And _
               (eventArgs.KeyChar <> "."c) And _
               (eventArgs.KeyChar <> "+") And _
               (eventArgs.KeyChar <> "-") Then
                Beep()
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Mirror of EndStaEdit_LostFocus. Here the lower limit is the rounded starting station of the
    ''' profile and the upper limit is g_EndStation.
    ''' </summary>
    Private Sub StartStaEdit_LostFocus(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) _
                                       Handles StartStaEdit.LostFocus
        Dim tmpStation As Double
        Dim lvwItem As ListViewItem
        Try
            If ListView.SelectedItems.Count > 0 Then lvwItem = ListView.SelectedItems(0)

            If g_oProfile Is Nothing Or lvwItem Is Nothing Then
                StartStaEdit.Text = ""
            Else
                Try
                    tmpStation = valorEstacaV(StartStaEdit.Text, g_oProfile)

                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox("Please input right format for station.")
                    'return the original if an error occured
                    tmpStation = g_StartStation
                End Try


                ' An out-of-range start is reset to the profile's raw starting station.
                If (tmpStation < GetRoundedStationVal(g_oProfile.StartingStation, g_oProfile.Alignment)) Or _
                   (tmpStation > g_EndStation) Then
                    'reset the values
                    MsgBox("The StartStation Value is out of range")
                    tmpStation = g_oProfile.StartingStation
                End If

                'Assign the valid number to the global variable
                g_StartStation = tmpStation
                ' Writing Text fires StartStaEdit_TextChanged, which stores the formatted start
                ' station in the selected row.
                StartStaEdit.Text = g_oProfile.Alignment.GetStationStringWithEquations(tmpStation)
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    Private Sub StartStaEdit_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                    Handles StartStaEdit.TextChanged
        Dim lvwItem As ListViewItem

        Try
            ' Copies typed text into the selected row's start-station cell so ExecuteButton uses
            ' the edited value.
            If ListView.SelectedItems.Count > 0 Then lvwItem = ListView.SelectedItems(0)
            If lvwItem Is Nothing Then
            Else
                lvwItem.SubItems.Item(nStationStartIndex).Text = StartStaEdit.Text
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Frame3_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                 Handles Frame3.LostFocus
    End Sub


    ''' <summary>
    ''' Clears the same shared references as FormClosed before closing and disposing the form.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton.Click

        Try
            g_oProfile = Nothing
            DLLC3DDLLCommands.g_oCivilApp = Nothing
            DLLC3DDLLCommands.g_oAeccDoc = Nothing
            DLLC3DDLLCommands.g_oAeccDb = Nothing
            Me.Close()
            Me.Dispose()
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub


    Private Sub ExecuteButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExecuteButton.Click
        Try
            Dim nContadorListView As Integer
            Dim nChecados As Integer
            Dim rIncremento As Single
            Dim nEstacaInicio As Double
            Dim nEstacaFim As Double
            Dim oProfile As AeccProfile
            Dim oLVItem As ListViewItem
            Dim nUltimaLinhaInserida As Long
            ' A non-empty message from the hard-lock check stops the report before anything is
            ' written.
            Dim validacao As String = Util.ChecaHardLock()


            If validacao <> "" Then
                MsgBox(validacao)
                Exit Sub
            End If

            If ListView.Items.Count = 0 Then Exit Sub
            ' Calcula total de estacas selecionadas para o incremento da barra de progresso
            For nContadorListView = 0 To ListView.Items.Count - 1
                If Me.ListView.Items(nContadorListView).Checked Then nChecados = nChecados + 1
            Next nContadorListView
            ' The header takes the first 10 percent, and each checked row adds an equal share of
            ' the remaining 90. For example, 3 checked rows give 30 each: 10, 40, 70, 100.
            rIncremento = 90 / nChecados

            progressBarGroup.Enabled = False
            progressBarGroup.Enabled = True
            progressBarGroup.Visible = True
            ProgressBar.Visible = True

            'cria o cabeçalho do documento
            Dim msgErro As String = ReportWriter.WriteReportHeader(g_reportFileName, "ALINHAMENTOVERTICAL", "")
            If msgErro <> "" Then
                MsgBox(msgErro)
                Exit Sub
            End If
            ProgressBar.Value = 10

            ' Primeira linha de estacas do relatório
            nUltimaLinhaInserida = 4

            For nContadorListView = 0 To ListView.Items.Count - 1

                ' Recupera o listview do perfil selecionado
                oLVItem = ListView.Items(nContadorListView)

                If oLVItem.Checked Then
                    ' The row's Index selects its profile, relying on FillGrid filling the array
                    ' in row order.
                    oProfile = g_profileArr(oLVItem.Index)
                    ' verifica se o perfil é diferente de nothing
                    If Not oProfile Is Nothing Then
                        ' gera o relatório das estacas

                        ' Pega os dados da listview com estaca
                        nEstacaInicio = valorEstacaV(oLVItem.SubItems(nStationStartIndex).Text, oProfile)
                        nEstacaFim = valorEstacaV(oLVItem.SubItems(nStationEndIndex).Text, oProfile)

                        ' Writes a single station
                        Dim sRetorno As String = ReportWriter.AppendReportAlinhamentoVertical(oProfile, nEstacaInicio, nEstacaFim, g_reportFileName, nUltimaLinhaInserida)
                        ' A numeric return is the next row number. Anything else is an error
                        ' message, and the loop stops with the progress bar still showing.
                        If IsNumeric(sRetorno) Then
                            nUltimaLinhaInserida = Convert.ToInt32(sRetorno)
                        Else
                            MsgBox(sRetorno)
                            Exit Sub
                        End If

                        ' The increment is a fraction, so the running value is capped at 100.
                        If ProgressBar.Value + rIncremento > 100 Then
                            ProgressBar.Value = 100
                        Else
                            ProgressBar.Value = CInt(ProgressBar.Value + rIncremento)
                        End If
                    End If
                End If
            Next nContadorListView

            ProgressBar.Value = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            ' Opens the finished report with the system's default handler.
            General.OpenFileByDefaultBrowser(g_reportFileName)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub ListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView.SelectedIndexChanged
        ' SelectedItems(0) throws when the selection becomes empty. Resume Next skips each failing
        ' statement, so the boxes keep their text and g_oProfile keeps the previous profile.
        On Error Resume Next
        StartStaEdit.Enabled = True
        EndStaEdit.Enabled = True

        ' Setting these texts fires the TextChanged handlers, which write the same text back into
        ' the row.
        StartStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationStartIndex).Text
        EndStaEdit.Text = ListView.SelectedItems(0).SubItems(nStationEndIndex).Text

        ' valorEstacaV returns a String, which is converted to Double on assignment.
        g_StartStation = valorEstacaV(StartStaEdit.Text, g_profileArr(ListView.SelectedItems(0).Index))
        g_EndStation = valorEstacaV(EndStaEdit.Text, g_profileArr(ListView.SelectedItems(0).Index))

        ' The selected profile is assigned last, after both stations are parsed against it.
        g_oProfile = g_profileArr(ListView.SelectedItems(0).Index)

    End Sub

    Private Sub FileSelectionButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FileSelectionButton.Click
        Dim dialog As New SaveFileDialog
        With dialog
            .DefaultExt = "xls"
            .Title = "Select a XLS File"
            .Filter = "XLS Files|*.XLS"
            .FilterIndex = 1
            .ValidateNames = True
            .FileName = g_reportFileName

            ' Cancelling the dialog keeps the current report path.
            If .ShowDialog() = DialogResult.OK Then
                g_reportFileName = dialog.FileName
                ReportFileNameEdit.Text = g_reportFileName
            Else
                Exit Sub

            End If
        End With

    End Sub

    ''' <summary>
    ''' Sets every row's check state to match this box.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        Dim i As Integer
        If CheckBox1.Checked Then
            For i = 0 To Me.ListView.Items.Count - 1
                ListView.Items(i).Checked = True
            Next i
        Else
            For i = 0 To Me.ListView.Items.Count - 1
                ListView.Items(i).Checked = False
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Calcula a estaca em função de um determinado incremento. Caso o valor seja -> ex: 1000+23.32
    ''' </summary>
    Private Function valorEstacaV(valor As String, oProfile As AeccProfile) As String


        ' Splits the text at its first '+'. The part before is multiplied by the alignment's
        ' StationIndexIncrement, and the part after is added. For example, "12+3.5" with increment
        ' 20 gives 12 * 20 + 3.5 = 243.5. Val reads only a leading number from each part.
        Dim nLenTotal As Integer
        Dim nCont As Integer
        Dim bOk As Boolean
        Dim valor_a As String = ""
        Dim valor_c As String = ""
        Dim resultado As Double
        Dim nFim As Integer
        Dim letra As String = ""


        ' Verifica o incremento de estaca
        Dim nIncremento As Integer = oProfile.Alignment.StationIndexIncrement

        ' Calcula o tamanho total do valor
        nLenTotal = Len(valor)
        bOk = False


        ' Varre a sequencia
        For nCont = 1 To nLenTotal

            ' Pega somente o caracter
            letra = Mid(valor, nCont, 1)

            ' Encontrou o +
            If letra = "+" Then
                bOk = True
                nFim = nCont + 1
                ' Moving the counter past the end stops the scan once this pass ends, so only the
                ' first '+' splits.
                nCont = nLenTotal + 1
                ' Anexa os valores enquanto não encontrar o +.
            ElseIf Not bOk And letra <> "+" Then
                ' Characters before the first '+' build the whole-station part.
                valor_a = valor_a + letra
            End If

        Next nCont

        ' Separa as partes da estaca
        If bOk Then
            ' Takes everything after the '+'. Without a '+', valor_c stays empty, so "150" with
            ' increment 20 gives 3000.
            valor_c = Mid(valor, nFim, nLenTotal - nFim + 1)
        End If

        ' Calcula o resultado
        resultado = (Val(valor_a) * nIncremento) + Val(valor_c)
        ' The Double result is converted to the String return type, and callers convert it back.
        Return resultado

    End Function

End Class

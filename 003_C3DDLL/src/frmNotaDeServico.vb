Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway

''' <summary>
''' Dialog of both Nota de Serviço jobs: corridor, baseline, sample line group, link code and
''' station range; the table job (executarNSCanal) writes the Excel report, the drawing job
''' (executarNS) builds one layout per sample line with the title-block fields.
''' </summary>
Public Class frmNotaDeServico
    ''' <summary>
    ''' True for the drawing job (one layout per sample line), False for the Excel table job; New
    ''' sets it before Load reads it to choose which controls to show.
    ''' </summary>
    Dim g_desenho As Boolean
    ''' <summary>
    ''' Starts as RelNotaDeServicoCanal.xls in the active drawing's folder and changes only through
    ''' FileSelectionButton; the table job writes and then opens this file.
    ''' </summary>
    Dim g_reportFileName As String
    ''' <summary>
    ''' One corridor per ListView row, in row order.
    ''' </summary>
    Dim g_corridorArr() As Object

    ''' <summary>
    ''' The job is fixed for the life of the form, so one form shows either the table dialog or the
    ''' drawing dialog, never both.
    ''' </summary>
    Public Sub New(ByVal desenho As Boolean)
        InitializeComponent()
        g_desenho = desenho
    End Sub

    ''' <summary>
    ''' Drops the shared Civil application and document references when the dialog closes; FillGrid
    ''' reads g_oRoadwayDocument, so it has to be set again before another dialog of this kind is
    ''' loaded.
    ''' </summary>
    Private Sub frmNotaDeServico_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            g_oCivilApp = Nothing
            g_oAeccDoc = Nothing
            g_oAeccDb = Nothing
            g_oCivilRoadwayApp = Nothing
            g_oRoadwayDocument = Nothing
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub frmNotaDeServico_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim acDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument

            g_reportFileName = getDiretorio(acDoc.Name) & "RelNotaDeServicoCanal.xls"
            ReportFileNameEdit.Text = g_reportFileName

            ' The progress frame stays hidden until ExecuteButton_Click shows it and hides it
            ' again when the job ends.
            ProgressBar.Minimum = 0
            ProgressBar.Maximum = 100
            ProgressBar.Visible = False
            progressBarGroup.Visible = False

            ' The drawing job has no report file; the table job has no title-block fields, and
            ' the buttons move up over their frame.
            Label7.Visible = Not g_desenho
            ReportFileNameEdit.Visible = Not g_desenho
            FileSelectionButton.Visible = Not g_desenho
            GroupBox3.Visible = g_desenho
            If g_desenho Then
                Me.Text = "Nota de Serviço"
                ' Names that start with "*" are AutoCAD's model and paper space and anonymous
                ' blocks, so only named block definitions are offered as title-block templates.
                For Each oBlock As AcadBlock In oApp.ActiveDocument.Blocks
                    If Not oBlock.Name.StartsWith("*") Then TemplateCombo.Items.Add(oBlock.Name)
                Next
                If TemplateCombo.Items.Count > 0 Then TemplateCombo.SelectedIndex = 0
            Else
                Me.Text = "Nota de Serviço-Tabela"
                ' The frame's height plus a 7-pixel gap: a 120-pixel frame moves the progress
                ' frame and buttons up 127 pixels and shrinks the form by the same amount.
                Dim desloc As Integer = GroupBox3.Height + 7
                progressBarGroup.Top = progressBarGroup.Top - desloc
                ExecuteButton.Top = ExecuteButton.Top - desloc
                CancelButton.Top = CancelButton.Top - desloc
                HelpButton.Top = HelpButton.Top - desloc
                Me.ClientSize = New System.Drawing.Size(Me.ClientSize.Width, Me.ClientSize.Height - desloc)
            End If
            Label15.Text = Me.Text

            Call ListView.Columns.Add("Nome", 150, System.Windows.Forms.HorizontalAlignment.Left)
            Call ListView.Columns.Add("Descrição", 200, System.Windows.Forms.HorizontalAlignment.Left)
            Call ListView.Columns.Add("Linhas de Base", 100, System.Windows.Forms.HorizontalAlignment.Left)

            FillGrid()

            ' Selecting the first row raises ListView_SelectedIndexChanged, which fills the
            ' baselines and codes; that in turn fills the sample line groups and the default
            ' station range, so the dialog opens ready to run.
            If ListView.Items.Count > 0 Then ListView.Items(0).Selected = True

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the corridors of the roadway document; g_corridorArr keeps them in row order.
    ''' </summary>
    Private Sub FillGrid()
        Dim oCorridor As AeccCorridor
        Dim n As Integer = 0

        ' ReDim takes an upper bound, so Count corridors get Count + 1 slots and the last one
        ' stays Nothing; slot n is filled in the same pass that adds row n.
        ReDim g_corridorArr(g_oRoadwayDocument.Corridors.Count)
        For Each oCorridor In g_oRoadwayDocument.Corridors
            Dim item = New ListViewItem(oCorridor.Name)
            item.SubItems.Add(oCorridor.Description)
            item.SubItems.Add(CStr(oCorridor.Baselines.Count))
            ListView.Items.Add(item)
            g_corridorArr(n) = oCorridor
            n = n + 1
        Next
    End Sub

    Private Function SelectedCorridor() As AeccCorridor
        If ListView.SelectedItems.Count = 0 Then Return Nothing
        ' The row index is the corridor's slot in g_corridorArr, because FillGrid adds rows and
        ' slots in the same order.
        Return g_corridorArr(ListView.SelectedItems(0).Index)
    End Function

    Private Function SelectedBaseline() As AeccBaseline
        ' BaselineCombo lists the baselines in collection order, so the combo index is the
        ' Baselines index.
        If SelectedCorridor() Is Nothing Or BaselineCombo.SelectedIndex < 0 Then Return Nothing
        Return SelectedCorridor().Baselines.Item(BaselineCombo.SelectedIndex)
    End Function

    ''' <summary>
    ''' A corridor gives its baselines (by alignment name) and its link codes.
    ''' </summary>
    Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
        Dim oCorridor As AeccCorridor = SelectedCorridor()
        If oCorridor Is Nothing Then Exit Sub

        ' Clearing the combo resets its selection to -1, so setting index 0 below raises
        ' BaselineCombo_SelectedIndexChanged even when 0 was selected before.
        BaselineCombo.Items.Clear()
        For Each oBaseline As AeccBaseline In oCorridor.Baselines
            BaselineCombo.Items.Add(oBaseline.Alignment.Name)
        Next

        CodeCombo.Items.Clear()
        For Each sCode As String In oCorridor.GetLinkCodes()
            CodeCombo.Items.Add(sCode)
        Next
        ' Codes are selected before the baseline, so the code is already in place when the
        ' baseline's handler fills the groups and range.
        If CodeCombo.Items.Count > 0 Then CodeCombo.SelectedIndex = 0
        If BaselineCombo.Items.Count > 0 Then BaselineCombo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' A baseline gives the sample line groups of its alignment and, as the default range, the
    ''' alignment's start and end stations.
    ''' </summary>
    Private Sub BaselineCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BaselineCombo.SelectedIndexChanged
        Dim oBaseline As AeccBaseline = SelectedBaseline()
        If oBaseline Is Nothing Then Exit Sub

        SampleLineGroupCombo.Items.Clear()
        For Each oGroup As AeccSampleLineGroup In oBaseline.Alignment.SampleLineGroups
            SampleLineGroupCombo.Items.Add(oGroup.Name)
        Next
        If SampleLineGroupCombo.Items.Count > 0 Then SampleLineGroupCombo.SelectedIndex = 0

        ' The range is shown as station text in the alignment's format; ExecuteButton_Click reads
        ' whatever the user leaves there back through Util.valorEstaca.
        StartStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(oBaseline.Alignment, oBaseline.Alignment.StartingStation)
        EndStaEdit.Text = Util.formataEstacaExibeAlinhHorizontal(oBaseline.Alignment, oBaseline.Alignment.EndingStation)
    End Sub

    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        Try
            ReportsHH_hWnd = ReportsHtmlHelp(0, getReportsHelpFile(), HH_HELP_CONTEXT, IDH_AECC_REPORTS_CREATE_PVI_STATION_AND_CURVE_REPORT)

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            Me.Close()
            Me.Dispose()

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The table job writes the header and one table per station, then opens the report; the
    ''' drawing job fills matrizPontoCota and builds the layouts.
    ''' </summary>
    Private Sub ExecuteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExecuteButton.Click
        Try
            Dim Status As String = ChecaHardLock()
            ' A non-empty status from the lock check is a message for the user, and nothing runs.
            If Status <> "" Then
                MsgBox(Status)
                Exit Sub
            End If

            Dim oCorridor As AeccCorridor = SelectedCorridor()
            Dim oBaseline As AeccBaseline = SelectedBaseline()
            ' Nothing runs without a baseline, a group and a code; a code typed into CodeCombo is
            ' used as it stands.
            If oBaseline Is Nothing Or SampleLineGroupCombo.SelectedIndex < 0 Or CodeCombo.Text = "" Then
                Exit Sub
            End If
            ' The group combo was filled from this same collection in order, so its index selects
            ' the same group.
            Dim oSampleLineGroup As AeccSampleLineGroup = oBaseline.Alignment.SampleLineGroups.Item(SampleLineGroupCombo.SelectedIndex)
            Dim sCodeName As String = CodeCombo.Text

            Dim start_sta As Double = CDbl(Util.valorEstaca(StartStaEdit.Text, oBaseline.Alignment))
            Dim end_sta As Double = CDbl(Util.valorEstaca(EndStaEdit.Text, oBaseline.Alignment))

            Me.progressBarGroup.Visible = True
            Me.ProgressBar.Visible = True

            ' ExtractDataNS runs before montaLayout because it sets the row and column counts and
            ' controlaSecao that montaLayout receives; it reads every sample line of the group,
            ' and only montaLayout gets the station range.
            If g_desenho Then
                DataExtractorNotaDeServico.ExtractDataNS(oCorridor, oBaseline, oSampleLineGroup, sCodeName)
                Me.ProgressBar.Value = 10
                DataExtractorNotaDeServico.montaLayout(oCorridor, oBaseline, oSampleLineGroup, start_sta, end_sta, sCodeName,
                                                       DataExtractorNotaDeServico.linhaMatrizDireita, DataExtractorNotaDeServico.colunaMatrizDireita,
                                                       DataExtractorNotaDeServico.linhaMatrizEsquerda, DataExtractorNotaDeServico.colunaMatrizEsquerda,
                                                       DataExtractorNotaDeServico.controlaSecao, TemplateCombo.Text, TrechoEdit.Text,
                                                       TituloProjetoEdit.Text, PrefixoEdit.Text, oSampleLineGroup.SampleLines.Count)
            Else
                ' The header creates the report; an empty status means success, and any other text
                ' is the error, which stops the job before any table is written.
                Dim reportStatus As String = WriteReportHeader(g_reportFileName, "NOTADESERVICOCANAL", oCorridor.Name)
                If reportStatus <> "" Then
                    MsgBox(reportStatus)
                    Exit Sub
                End If
                Me.ProgressBar.Value = 10
                ' The append returns the row after the last table, or the error's message.
                reportStatus = AppendReportNotaDeServicoCanal(oCorridor, oBaseline, oSampleLineGroup, start_sta, end_sta, g_reportFileName, sCodeName, 4)
                ' A numeric status is the next free row and means every station table was written;
                ' any other text is an error message.
                If Not IsNumeric(reportStatus) Then
                    MsgBox(reportStatus)
                    Exit Sub
                End If
            End If

            ' The progress frame is hidden again only on success; an early Exit Sub leaves it
            ' showing.
            Me.ProgressBar.Value = 100
            Me.ProgressBar.Visible = False
            Me.progressBarGroup.Visible = False
            ' Only the table job produces a file to open; the drawing job's result is its layouts.
            If Not g_desenho Then OpenFileByDefaultBrowser(g_reportFileName)
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub FileSelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileSelectionButton.Click
        Dim SaveFileDialog1 As SaveFileDialog
        SaveFileDialog1 = New SaveFileDialog()
        SaveFileDialog1.DefaultExt = "xls"
        SaveFileDialog1.Title = "Select a XLS File"
        SaveFileDialog1.Filter = "XLS Files|*.XLS"
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.ValidateNames = True
        ' The dialog starts at the current report path; cancelling leaves g_reportFileName and the
        ' text box unchanged.
        SaveFileDialog1.FileName = g_reportFileName

        If SaveFileDialog1.ShowDialog = DialogResult.OK Then
            g_reportFileName = SaveFileDialog1.FileName
            ReportFileNameEdit.Text = g_reportFileName
        End If
    End Sub

End Class

' Stand-in for ReportsCommon's dialog controls (Civil 3D reports library): the helpers a report
' dialog wraps its list view, station boxes, progress bar and save-path box with.

''' <summary>
''' The list of report components: one row per corridor, alignment, sample line group and link
''' code, with its station range. The start and end station boxes show and edit the range of the
''' selected row.
''' </summary>
Public Class CtrlCorridorListView

    ''' <summary>
    ''' The alignment a row's stations are measured on and the row's raw station range.
    ''' </summary>
    Private Class RowRange
        Public Alignment As Autodesk.AECC.Interop.Land.AeccAlignment
        Public StartStation As Double
        Public EndStation As Double
    End Class

    Private m_ListView As ListView
    Private m_StartStation As CtrlStationTextBox
    Private m_EndStation As CtrlStationTextBox

    Public Sub Initialize(ByVal listView As ListView, ByVal startStation As CtrlStationTextBox, ByVal endStation As CtrlStationTextBox)
        m_ListView = listView
        m_StartStation = startStation
        m_EndStation = endStation

        m_ListView.View = View.Details
        m_ListView.FullRowSelect = True
        m_ListView.HideSelection = False
        m_ListView.Columns.Add("Corredor", 90)
        m_ListView.Columns.Add("Alinhamento", 90)
        m_ListView.Columns.Add("Grupo de linhas", 90)
        m_ListView.Columns.Add("Código", 70)
        m_ListView.Columns.Add("Estaca inicial", 75)
        m_ListView.Columns.Add("Estaca final", 75)

        AddHandler m_ListView.SelectedIndexChanged, AddressOf ShowSelectedRange
        AddHandler m_StartStation.TextBox.Validated, AddressOf StationTyped
        AddHandler m_EndStation.TextBox.Validated, AddressOf StationTyped
        ShowSelectedRange(Nothing, EventArgs.Empty)
    End Sub

    Public ReadOnly Property WinListView() As ListView
        Get
            Return m_ListView
        End Get
    End Property

    ''' <summary>
    ''' Adds a row whose range runs from the group's first to its last sample line station, and
    ''' selects it.
    ''' </summary>
    Public Sub AddListItem(ByVal oSampleLineGroup As Autodesk.AECC.Interop.Land.AeccSampleLineGroup, ByVal corridorName As String, ByVal alignmentName As String, ByVal codeName As String)
        Dim range As New RowRange
        range.Alignment = oSampleLineGroup.Parent
        range.StartStation = Double.MaxValue
        range.EndStation = Double.MinValue
        For Each oSampleLine As Autodesk.AECC.Interop.Land.AeccSampleLine In oSampleLineGroup.SampleLines
            range.StartStation = Math.Min(range.StartStation, oSampleLine.Station)
            range.EndStation = Math.Max(range.EndStation, oSampleLine.Station)
        Next

        Dim item As New ListViewItem(corridorName)
        item.SubItems.Add(alignmentName)
        item.SubItems.Add(oSampleLineGroup.Name)
        item.SubItems.Add(codeName)
        item.SubItems.Add(range.Alignment.GetStationStringWithEquations(range.StartStation))
        item.SubItems.Add(range.Alignment.GetStationStringWithEquations(range.EndStation))
        item.Tag = range
        m_ListView.Items.Add(item)

        m_ListView.SelectedItems.Clear()
        item.Selected = True
        ShowSelectedRange(Nothing, EventArgs.Empty)
    End Sub

    Public Function CorridorName(ByVal item As ListViewItem) As String
        Return item.Text
    End Function

    Public Function AlignmentName(ByVal item As ListViewItem) As String
        Return item.SubItems(1).Text
    End Function

    Public Function SampleLineGroupName(ByVal item As ListViewItem) As String
        Return item.SubItems(2).Text
    End Function

    Public Function ListCode(ByVal item As ListViewItem) As String
        Return item.SubItems(3).Text
    End Function

    Public Function StartRawStation(ByVal item As ListViewItem) As Double
        Return CType(item.Tag, RowRange).StartStation
    End Function

    Public Function EndRawStation(ByVal item As ListViewItem) As Double
        Return CType(item.Tag, RowRange).EndStation
    End Function

    Private Sub ShowSelectedRange(ByVal sender As Object, ByVal e As EventArgs)
        Dim selected As Boolean = (m_ListView.SelectedItems.Count = 1)
        m_StartStation.TextBox.Enabled = selected
        m_EndStation.TextBox.Enabled = selected
        If selected Then
            m_StartStation.TextBox.Text = m_ListView.SelectedItems(0).SubItems(4).Text
            m_EndStation.TextBox.Text = m_ListView.SelectedItems(0).SubItems(5).Text
        Else
            m_StartStation.TextBox.Text = ""
            m_EndStation.TextBox.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A station typed in either box becomes the selected row's start or end; text that is not a
    ''' station puts the row's value back.
    ''' </summary>
    Private Sub StationTyped(ByVal sender As Object, ByVal e As EventArgs)
        If m_ListView.SelectedItems.Count <> 1 Then Exit Sub
        Dim item As ListViewItem = m_ListView.SelectedItems(0)
        Dim range As RowRange = CType(item.Tag, RowRange)
        Dim isStart As Boolean = (sender Is m_StartStation.TextBox)
        Try
            Dim station As Double = ReportUtilities.GetRawStation(CType(sender, TextBox).Text, range.Alignment.StationIndexIncrement, Nothing)
            If isStart Then range.StartStation = station Else range.EndStation = station
        Catch ex As FormatException
        End Try
        item.SubItems(4).Text = range.Alignment.GetStationStringWithEquations(range.StartStation)
        item.SubItems(5).Text = range.Alignment.GetStationStringWithEquations(range.EndStation)
        ShowSelectedRange(Nothing, EventArgs.Empty)
    End Sub

End Class

''' <summary>
''' A text box that holds a station as text.
''' </summary>
Public Class CtrlStationTextBox

    Private m_TextBox As TextBox

    Public Sub Initialize(ByVal textBox As TextBox)
        m_TextBox = textBox
    End Sub

    Friend ReadOnly Property TextBox() As TextBox
        Get
            Return m_TextBox
        End Get
    End Property

End Class

''' <summary>
''' A text box that holds a distance; the report dialogs create it without a box.
''' </summary>
Public Class CtrlDistanceTextBox
End Class

Public Class CtrlProgressBar

    Private m_ProgressBar As ProgressBar
    Private m_GroupBox As GroupBox

    Public Sub Initialize(ByVal progressBar As ProgressBar, ByVal groupBox As GroupBox)
        m_ProgressBar = progressBar
        m_GroupBox = groupBox
    End Sub

    Public ReadOnly Property ProgressBar() As ProgressBar
        Get
            Return m_ProgressBar
        End Get
    End Property

    Public Sub ProgressBegin(ByVal steps As Integer)
        m_ProgressBar.Minimum = 0
        m_ProgressBar.Maximum = steps
        m_ProgressBar.Value = 0
        m_ProgressBar.Step = 1
        m_GroupBox.Enabled = True
    End Sub

    Public Sub PerformStep()
        m_ProgressBar.PerformStep()
        m_ProgressBar.Refresh()
    End Sub

    Public Sub ProgressEnd()
        m_ProgressBar.Value = m_ProgressBar.Maximum
    End Sub

End Class

''' <summary>
''' The kinds of file a report can be saved as.
''' </summary>
Public Enum ReportFileType
    Html
End Enum

''' <summary>
''' The save-path box and its browse button. The path starts as the drawing's, with .html.
''' </summary>
Public Class CtrlSaveReportFile

    Private m_TextBox As TextBox

    Public Sub New(ByVal textBox As TextBox, ByVal browseButton As Button)
        m_TextBox = textBox
        m_TextBox.Text = Path.ChangeExtension(ReportApplication.AeccXDocument.FullName, ".html")
        AddHandler browseButton.Click, AddressOf Browse
    End Sub

    Public ReadOnly Property SavePath() As String
        Get
            Return m_TextBox.Text
        End Get
    End Property

    Public ReadOnly Property ReportFileType() As ReportFileType
        Get
            Return ReportsCommon.ReportFileType.Html
        End Get
    End Property

    Private Sub Browse(ByVal sender As Object, ByVal e As EventArgs)
        Using dialog As New SaveFileDialog
            dialog.Filter = "HTML (*.html)|*.html"
            dialog.FileName = m_TextBox.Text
            If dialog.ShowDialog() = DialogResult.OK Then m_TextBox.Text = dialog.FileName
        End Using
    End Sub

End Class

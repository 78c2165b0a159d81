Imports System.IO
Imports System.Reflection
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports C3DDLL.C3DDLL
Imports Xunit

''' <summary>
''' Runs a job as a user would: the drawing opened by the example host (registry values included),
''' the plug-in loaded and initialised, the DLLC3DDLLCommands macro run; when its dialog (TForm)
''' shows, drive fills it and presses its buttons, then the dialog is closed. Message boxes shown
''' meanwhile are answered with OK; their texts are returned in order.
''' </summary>
Public Module Jobs

    Public Function Run(Of TForm As Form)(ByVal drawing As String, ByVal macro As String, ByVal drive As Action(Of TForm)) As List(Of String)
        Dim texts As New List(Of String)
        Dim driven As Boolean = False
        DrawingHost.OpenDrawing(drawing)
        Dim asm As Assembly = DrawingHost.LoadPlugin(GetType(DLLC3DDLLCommands).Assembly.Location)
        Using tick As New Timer With {.Interval = 50}
            AddHandler tick.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms
                        If MessageBoxes.Answer(f, texts) Then
                            Exit For
                        ElseIf TypeOf f Is TForm AndAlso f.Visible AndAlso Not driven Then
                            driven = True
                            drive(CType(f, TForm))
                            f.Close()
                            Exit For
                        End If
                    Next
                End Sub
            tick.Start()
            DrawingHost.RunTool(asm, macro)
        End Using
        If Not driven Then texts.Add("(the dialog did not show)")
        Return texts
    End Function

    ''' <summary>
    ''' Runs a job that writes a report beside the test drawing: the old report deleted, the dialog
    ''' filled by drive and Criar Relatório pressed, no message box shown; the report's sheet read back.
    ''' </summary>
    Public Function Report(Of TForm As Form)(ByVal drawing As String, ByVal macro As String, ByVal name As String, ByVal drive As Action(Of TForm)) As ISheet
        Dim dwg As String = Jobs.Drawing(drawing)
        Dim written As String = Path.Combine(Path.GetDirectoryName(dwg), name)
        File.Delete(written)
        Assert.Empty(Run(Of TForm)(dwg, macro,
            Sub(f)
                drive(f)
                Find(Of Button)(f, "ExecuteButton").PerformClick()
            End Sub))
        Using s As New FileStream(written, FileMode.Open, FileAccess.Read)
            Return New HSSFWorkbook(s).GetSheetAt(0)
        End Using
    End Function

    ''' <summary>The sheet's cell at a row and column numbered from 1, as Excel does.</summary>
    Public Function Cell(ByVal sheet As ISheet, ByVal row As Integer, ByVal col As Integer) As ICell
        Return sheet.GetRow(row - 1).GetCell(col - 1)
    End Function

    ''' <summary>
    ''' Selects the list's row and types its start (and end) station as a user does: each box checks
    ''' and rewrites its station when it loses focus to the list.
    ''' </summary>
    Public Sub TypeStations(ByVal form As Form, ByVal row As Integer, ByVal start As String, Optional ByVal [end] As String = Nothing)
        Dim list As ListView = Find(Of ListView)(form, "ListView")
        list.Items(row).Selected = True
        For Each typed As String() In {New String() {"StartStaEdit", start}, New String() {"EndStaEdit", [end]}}
            If typed(1) Is Nothing Then Continue For
            Dim box As TextBox = Find(Of TextBox)(form, typed(0))
            box.Focus()
            box.Text = typed(1)
            list.Focus()
        Next
    End Sub

    ''' <summary>A control of the dialog by its name.</summary>
    Public Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>A test drawing copied beside the test assembly; its reports are written beside it.</summary>
    Public Function Drawing(ByVal name As String) As String
        Return Path.Combine(Path.GetDirectoryName(GetType(Jobs).Assembly.Location), "Drawings", name)
    End Function

End Module

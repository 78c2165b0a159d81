Imports System.IO
Imports System.Reflection
Imports C3DDLL.C3DDLL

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

    ''' <summary>A control of the dialog by its name.</summary>
    Public Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>A test drawing copied beside the test assembly; its reports are written beside it.</summary>
    Public Function Drawing(ByVal name As String) As String
        Return Path.Combine(Path.GetDirectoryName(GetType(Jobs).Assembly.Location), "Drawings", name)
    End Function

End Module

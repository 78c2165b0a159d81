Imports System.Reflection

''' <summary>
''' Answers the modal message boxes (MsgBox) a tool shows while it runs, as a user pressing OK
''' would, and keeps their texts in the order they appeared.
''' </summary>
Public Module MessageBoxes

    ''' <summary>Runs action, answering every message box it shows; returns their texts.</summary>
    Public Function Answering(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using tick As New Timer With {.Interval = 50}
            AddHandler tick.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms
                        If Answer(f, texts) Then Exit For
                    Next
                End Sub
            tick.Start()
            action()
        End Using
        Return texts
    End Function

    ''' <summary>When f is a message box on screen: adds its text to texts, presses OK, gives True.</summary>
    Public Function Answer(ByVal f As Form, ByVal texts As List(Of String)) As Boolean
        If Not (f.Modal AndAlso f.Visible AndAlso f.GetType().Name.Contains("MessageBox")) Then Return False
        ' Mono's message box keeps its text in this field.
        Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        texts.Add(If(field Is Nothing, f.Text, CStr(field.GetValue(f))))
        f.Close()
        Return True
    End Function

End Module

Imports Xunit

''' <summary>The report dialogs' station boxes with no list row selected (002's tests link this file).</summary>
Public Module FormsJobs

    ''' <summary>
    ''' Runs the macro on Drawings/Estaca.xml with row 0 selected and then cleared (the station boxes
    ''' stay enabled), "1+0" typed in each box and the box left: no row changes and nothing throws.
    ''' </summary>
    Public Sub TypeWithoutSelectedRow(ByVal macro As String)
        Dim errors As New List(Of Exception)
        Dim handler As Threading.ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
        Dim before As String = Nothing, after As String = Nothing
        AddHandler Application.ThreadException, handler
        Try
            Assert.Empty(Jobs.Run(Of Form)(Jobs.Drawing("Estaca.xml"), macro,
                Sub(f)
                    Dim list As ListView = Jobs.Find(Of ListView)(f, "ListView")
                    list.Items(0).Selected = True
                    list.Items(0).Selected = False
                    before = list.Items(0).SubItems(3).Text & list.Items(0).SubItems(4).Text
                    Try
                        For Each name As String In {"StartStaEdit", "EndStaEdit"}
                            Jobs.Find(Of TextBox)(f, name).Focus()
                            Jobs.Find(Of TextBox)(f, name).Text = "1+0"
                            list.Focus()
                        Next
                    Catch ex As Exception
                        errors.Add(ex)
                    End Try
                    after = list.Items(0).SubItems(3).Text & list.Items(0).SubItems(4).Text
                End Sub))
        Finally
            RemoveHandler Application.ThreadException, handler
        End Try
        Assert.Empty(errors)
        Assert.Equal(before, after)
    End Sub

End Module

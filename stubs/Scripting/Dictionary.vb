' Stand-in for Microsoft's Scripting runtime: Scripting.Dictionary with the members the Nota de
' Servico extractor and report writer call. Keys keep the order they were added in.
Namespace Scripting

    Public Class Dictionary
        Private ReadOnly items As New System.Collections.Specialized.OrderedDictionary

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public Sub Add(ByVal Key As Object, ByVal Item As Object)
            items.Add(Key, Item)
        End Sub

        Default Public ReadOnly Property Item(ByVal Key As Object) As Object
            Get
                Return items(Key)
            End Get
        End Property

        ''' <summary>The keys as a zero-based array, in the order they were added.</summary>
        Public Function Keys() As Object()
            Dim result(items.Count - 1) As Object
            items.Keys.CopyTo(result, 0)
            Return result
        End Function

        Public Sub RemoveAll()
            items.Clear()
        End Sub
    End Class

End Namespace

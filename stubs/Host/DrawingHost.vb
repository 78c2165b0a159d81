Module DrawingHost
    Function Run(ByVal drawing As String, ByVal plugin As String, ByVal tool As String) As Integer
        Return 2
    End Function
End Module

' Example host: a stand-in for the program that loads these plug-ins (Civil 3D and its toolbox).
' It does the host's part and no more.
'   Host <subassembly.dll> <Class>          creates Subassembly.<Class> and calls its four methods
'   Host <drawing> <plugin.dll> <tool>      opens the drawing, loads the plug-in, runs the tool
Imports System.Reflection

Module Host

    Function Main(ByVal args As String()) As Integer
        If args.Length = 2 Then
            Return RunSubassembly(args(0), args(1))
        ElseIf args.Length = 3 Then
            Return DrawingHost.Run(args(0), args(1), args(2))
        End If
        Console.Error.WriteLine("usage: Host <subassembly.dll> <Class> | Host <drawing> <plugin.dll> <tool>")
        Return 2
    End Function

    ''' <summary>
    ''' As Civil 3D does with a subassembly: creates the class by reflection and calls its four methods.
    ''' </summary>
    Function RunSubassembly(ByVal dllPath As String, ByVal className As String) As Integer
        Dim failed As Integer = 0
        Dim instance As Object = Nothing
        Try
            Dim asm As Assembly = Assembly.LoadFrom(IO.Path.GetFullPath(dllPath))
            Dim t As Type = asm.GetType("Subassembly." & className, True)
            instance = Activator.CreateInstance(t, True)
        Catch ex As Exception
            Console.WriteLine("create Subassembly." & className & ": " & Describe(ex))
            Return 1
        End Try
        For Each name As String In New String() {"GetLogicalNames", "GetInputParameters", "GetOutputParameters", "Draw"}
            Try
                instance.GetType().GetMethod(name).Invoke(instance, Nothing)
            Catch ex As Exception
                Console.WriteLine(name & ": " & Describe(ex))
                failed += 1
            End Try
        Next
        Return If(failed = 0, 0, 1)
    End Function

    Function Describe(ByVal ex As Exception) As String
        While TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing
            ex = ex.InnerException
        End While
        Return ex.GetType().FullName & ": " & ex.Message
    End Function

End Module

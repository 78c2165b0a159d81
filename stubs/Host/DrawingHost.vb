' Example host, drawing mode: does what Civil 3D, Windows and the Civil 3D installer do for a plug-in
' tool. Opens the drawing in the Civil 3D stand-in, sets the registry values a Windows machine with
' Civil 3D holds, loads the plug-in, calls IExtensionApplication.Initialize where it has one, runs the
' tool (a toolbox macroname or a CommandMethod name) and lists what the tool added to the drawing.
Imports System.Reflection
Imports System.Globalization
Imports Microsoft.Win32
Imports Autodesk.AutoCAD.ApplicationServices

Public Module DrawingHost

    Function Run(ByVal drawing As String, ByVal plugin As String, ByVal tool As String) As Integer
        Dim doc As Document
        Dim asm As Assembly
        Try
            doc = OpenDrawing(drawing)
            asm = LoadPlugin(plugin)
        Catch ex As Exception
            Console.WriteLine("open " & drawing & " / load " & plugin & ": " & Host.Describe(ex))
            Return 1
        End Try
        Dim added As Integer = doc.Added.Count
        Try
            RunTool(asm, tool)
        Catch ex As Exception
            Console.WriteLine(tool & ": " & Host.Describe(ex))
            Return 1
        End Try
        Console.WriteLine("Added to " & doc.Name & ":")
        For i As Integer = added To doc.Added.Count - 1
            Console.WriteLine("  " & doc.Added(i))
        Next
        If doc.Added.Count = added Then Console.WriteLine("  nothing")
        Return 0
    End Function

    ''' <summary>Sets the registry values and opens the drawing file as the active document.</summary>
    Public Function OpenDrawing(ByVal drawing As String) As Document
        SetRegistry()
        Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(drawing)
    End Function

    ''' <summary>
    ''' What Windows holds (the user's decimal and thousands symbols, from the current culture) and
    ''' what the Civil 3D installer holds (its all-users root folder, here the stand-in folder
    ''' stubs/Install with the toolbox configuration).
    ''' </summary>
    Public Sub SetRegistry()
        Dim nf As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey("Control Panel\International")
            k.SetValue("sDecimal", nf.NumberDecimalSeparator)
            k.SetValue("sThousand", nf.NumberGroupSeparator)
        End Using
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Autodesk\AutoCAD\R23.1\ACAD-3000:409")
            k.SetValue("AllUsersRootFolder", InstallFolder() & IO.Path.DirectorySeparatorChar)
        End Using
    End Sub

    ''' <summary>stubs/Install of the repository the host runs from.</summary>
    Function InstallFolder() As String
        Dim d As IO.DirectoryInfo = New IO.DirectoryInfo(GetType(Document).Assembly.Location).Parent
        While d IsNot Nothing
            If IO.Directory.Exists(IO.Path.Combine(d.FullName, "stubs")) Then Return IO.Path.Combine(d.FullName, "stubs", "Install")
            d = d.Parent
        End While
        Throw New IO.DirectoryNotFoundException("stubs")
    End Function

    ''' <summary>Loads the plug-in and calls Initialize on its IExtensionApplication classes.</summary>
    Public Function LoadPlugin(ByVal plugin As String) As Assembly
        Dim asm As Assembly = Assembly.LoadFrom(IO.Path.GetFullPath(plugin))
        ' Libraries the plug-in brings along are found beside it.
        Dim dir As String = IO.Path.GetDirectoryName(asm.Location)
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender As Object, e As ResolveEventArgs) As Assembly
                Dim f As String = IO.Path.Combine(dir, New AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(f), Assembly.LoadFrom(f), Nothing)
            End Function
        For Each t As Type In asm.GetTypes()
            If GetType(Autodesk.AutoCAD.Runtime.IExtensionApplication).IsAssignableFrom(t) AndAlso Not t.IsAbstract Then
                CType(Activator.CreateInstance(t), Autodesk.AutoCAD.Runtime.IExtensionApplication).Initialize()
            End If
        Next
        Return asm
    End Function

    ''' <summary>
    ''' As the toolbox does with a macroname: a Public Shared method "Method" or "Class.Method" without
    ''' parameters, of any class of the plug-in; else a method whose CommandMethod name is the tool, as typed at the command line.
    ''' </summary>
    Public Sub RunTool(ByVal asm As Assembly, ByVal tool As String)
        Dim cls As String = Nothing, name As String = tool
        If tool.Contains(".") Then
            cls = tool.Substring(0, tool.LastIndexOf("."c))
            name = tool.Substring(tool.LastIndexOf("."c) + 1)
        End If
        For Each t As Type In asm.GetTypes()
            If cls IsNot Nothing AndAlso t.Name <> cls AndAlso t.FullName <> cls Then Continue For
            Dim m As MethodInfo = t.GetMethod(name, BindingFlags.Public Or BindingFlags.Static, Nothing, Type.EmptyTypes, Nothing)
            If m IsNot Nothing Then
                Invoke(m, Nothing)
                Return
            End If
        Next
        For Each t As Type In asm.GetExportedTypes()
            For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance)
                For Each a As Autodesk.AutoCAD.Runtime.CommandMethodAttribute In m.GetCustomAttributes(GetType(Autodesk.AutoCAD.Runtime.CommandMethodAttribute), False)
                    If String.Equals(a.GlobalName, tool, StringComparison.OrdinalIgnoreCase) Then
                        Invoke(m, If(m.IsStatic, Nothing, Activator.CreateInstance(t)))
                        Return
                    End If
                Next
            Next
        Next
        Throw New MissingMethodException("no macro or command named " & tool)
    End Sub

    Private Sub Invoke(ByVal m As MethodInfo, ByVal target As Object)
        Try
            m.Invoke(target, Nothing)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Sub

End Module

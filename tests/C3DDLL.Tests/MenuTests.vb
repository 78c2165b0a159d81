Imports System.IO
Imports System.Xml
Imports Microsoft.Win32
Imports C3DDLL.C3DDLL
Imports Xunit

''' <summary>
''' criaMenu on a copy of the stand-in install folder, with AllUsersRootFolder pointing at it as
''' the installer leaves it (trailing separator), or without the trailing separator.
''' </summary>
Public Class MenuTests
    Implements IDisposable

    Private Const RegKey As String = "SOFTWARE\Autodesk\AutoCAD\R23.1\ACAD-3000:409"
    ''' <summary>
    ''' Holds the AllUsersRootFolder value found before the test, or Nothing when there was none, so
    ''' Dispose can put the machine back as it was.
    ''' </summary>
    Private ReadOnly saved As Object
    ''' <summary>
    ''' A new GUID for each instance; xUnit builds one instance per test and per Theory case, so
    ''' each gets its own folder.
    ''' </summary>
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "toolbox" & Guid.NewGuid().ToString("N"))
    Private ReadOnly cfg As String = Path.Combine(root, "enu", "Data", "ToolBox", "ToolBoxCfg.xml")

    Public Sub New()
        ' The stub file is found by going four folders up from the test assembly, so this depends
        ' on the build output layout.
        Dim here As String = Path.GetDirectoryName(GetType(MenuTests).Assembly.Location)
        Directory.CreateDirectory(Path.GetDirectoryName(cfg))
        File.Copy(Path.Combine(here, "..", "..", "..", "..", "stubs", "Install", "enu", "Data", "ToolBox", "ToolBoxCfg.xml"), cfg)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(RegKey)
            saved = key.GetValue("AllUsersRootFolder")
            ' Set with a trailing separator, as the installer leaves it; the Theory's False case
            ' overwrites it without one.
            key.SetValue("AllUsersRootFolder", root & Path.DirectorySeparatorChar)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(RegKey)
            ' If no value existed before, it is deleted (False: no error when already gone);
            ' otherwise the old value is restored.
            If saved Is Nothing Then key.DeleteValue("AllUsersRootFolder", False) Else key.SetValue("AllUsersRootFolder", saved)
        End Using
        ' The recursive delete removes the whole temporary tree, the copied config included.
        Directory.Delete(root, True)
    End Sub

    Private Function Categories() As XmlNodeList
        Dim doc As New XmlDocument
        doc.Load(cfg)
        ' The tests require exactly one match, so a run must replace an existing Relatorios
        ' category rather than add another.
        Return doc.SelectNodes("ToolBox/RootCategory/Category[@name='Relatorios']")
    End Function

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub CriaMenuAddsSevenToolsAndRebuildsThemOnASecondRun(ByVal trailingSeparator As Boolean)
        If Not trailingSeparator Then
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(RegKey)
                key.SetValue("AllUsersRootFolder", root)
            End Using
        End If
        Dim dll As String = GetType(DLLC3DDLLCommands).Assembly.Location
        Dim macros As String() = {"executarAlinhamentoHorizontal", "executarAlinhamentoHorizontalCompl", "executarhorizontalestaca",
                                  "executarAlinhamentoVertical", "executarVerticalEstaca", "executarNS", "executarNSCanal"}

        ' Two runs on the same file: the second must still leave one category holding the seven
        ' tools in order.
        For run As Integer = 1 To 2
            ' Answering closes each message box criaMenu shows, so the call returns instead of
            ' blocking.
            Dim shown As List(Of String) = MessageBoxes.Answering(AddressOf DLLC3DDLLCommands.criaMenu)

            Assert.Equal("Menu Relatorios adicionado com sucesso. Reinicie o aplicativo", shown.Last())
            Dim found As XmlNodeList = Categories()
            Assert.Equal(1, found.Count)
            Dim tools As XmlNodeList = found(0).SelectNodes("Tool")
            ' The names are compared as ordered arrays, so tool order matters as well as content.
            Assert.Equal(macros, tools.Cast(Of XmlElement).Select(Function(t) t.GetAttribute("macroname")).ToArray())
            For Each tool As XmlElement In tools
                Assert.Equal(dll, tool.GetAttribute("executefile"))
                Assert.Equal(".NET", tool.GetAttribute("executetype"))
            Next
        Next
    End Sub

    <Fact>
    Public Sub CriaMenuWithoutTheRegistryValueShowsTheRegistryMessageAndLeavesTheFile()
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(RegKey)
            ' Without the False flag DeleteValue throws when the value is missing; the constructor
            ' has just set it.
            key.DeleteValue("AllUsersRootFolder")
        End Using
        ' The bytes are kept so the file can be compared afterwards: on the registry error
        ' criaMenu must leave it unchanged.
        Dim before As Byte() = File.ReadAllBytes(cfg)

        Dim shown As List(Of String) = MessageBoxes.Answering(AddressOf DLLC3DDLLCommands.criaMenu)

        Assert.Contains("Erro na leitura das variaveis de registro", shown)
        Assert.Equal(before, File.ReadAllBytes(cfg))
    End Sub

End Class

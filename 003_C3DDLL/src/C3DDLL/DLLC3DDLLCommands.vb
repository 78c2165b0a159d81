' Registers the report tools in the toolbox configuration XML and provides the entry points those
' tools call. criaMenu finds the configuration file through a registry value read by RegValue. It
' first has RemoveMenu strip any tools that point at this assembly, along with empty Relatorios
' categories, and then writes a fresh category with seven tools. Each entry point runs
' InitCivil3D, which fills the shared application, document, database and separator fields, and
' opens its modal dialog only when that succeeds.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Drawing.Color
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms
' Runtime has an Exception of its own; the Catch clauses here mean System's.
Imports Exception = System.Exception


''  Civil3D Object Enablers Interop
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiRoadway

' This line is not mandatory, but improves loading performances
<Assembly: CommandClass(GetType(Global.C3DDLL.C3DDLL.DLLC3DDLLCommands))> 

Namespace C3DDLL
' The class in this file provides the code for the new C3DDLL commands.
' These are the functions the AutoCAD commands map to, through the CommandMethod
' attributes. The CommandMethod attributes can be applied to any public member
' function of any public class, but here the class is kept specifically for these
' new commands.


''  The main commands.
''  ------------------
''
Public Class DLLC3DDLLCommands

    '  global variables used in app.
    ' -------------------------------

    Private Const sAppName = "AeccXUiLand.AeccApplication.13.2"
    Private Const sRoadwayAppName = "AeccXUiRoadway.AeccRoadwayApplication.13.2"
    ''' <summary>
    ''' Filled by InitCivil3D on each command run and Nothing until the first successful call.
    ''' </summary>
    Public Shared g_oCivilApp As AeccApplication
    Public Shared g_oAeccDoc As AeccDocument
    Public Shared g_oAeccDb As AeccDatabase
    Public Shared oApp As Autodesk.AutoCAD.Interop.AcadApplication
    Public Shared g_oCivilRoadwayApp As AeccRoadwayApplication
    Public Shared g_oRoadwayDocument As AeccRoadwayDocument
    ''' <summary>
    ''' Created once when the class's shared fields initialize, so every InitCivil3D call reuses
    ''' this same roadway application object.
    ''' </summary>
    Private Shared mRoadApp As New Autodesk.AECC.Interop.UiRoadway.AeccRoadwayApplicationClass()
    ''' <summary>
    ''' rplDe is always a period; InitCivil3D sets rplPara to the Windows user's decimal separator,
    ''' or to a comma when the registry read fails.
    ''' </summary>
    Public Shared rplDe As String = "."
    Public Shared rplPara As String = ","
    ''' <summary>
    ''' Default period, overwritten in InitCivil3D by the sThousand value from the user's
    ''' international settings.
    ''' </summary>
    Public Shared sThousand As String = "."
    Public Shared Licenca As String = "BRIROVEL"
    ''' <summary>
    ''' Read from the current culture once, when the shared fields initialize; unlike rplPara it is
    ''' not refreshed on each command.
    ''' </summary>
    Public Shared Ponto As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    ''' <summary>
    ''' Controls whether RemoveMenu shows its success box; since it is True, the call from criaMenu
    ''' shows that box before the add message.
    ''' </summary>
    Private Shared exibeMsg As Boolean = True

    ''' <summary>
    ''' Holds the attribute values of one Tool element written by criaMenu; macroname carries the
    ''' name of one of the entry points below.
    ''' </summary>
    Public Structure MenuNode
        Public name As String
        Public helpfile As String
        Public helptopic As String
        Public tooltip As String
        Public macroname As String
        Public description As String
    End Structure

    ''Constructor vazio
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Opens Key under the hive in the default registry view and returns ValueName as text, or an
    ''' empty string when the key or value is missing or an exception occurs. ErrInfo is written
    ''' only on failure, so callers must start it empty, and one variable can be shared across
    ''' several reads, as InitCivil3D does: a failure in either read leaves it non-empty.
    ''' </summary>
    Private Shared Function RegValue(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef ErrInfo As String = "") As String

        Try
            Using oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Hive, Microsoft.Win32.RegistryView.Default).OpenSubKey(Key)
                ' OpenSubKey returns Nothing rather than throwing when the key is absent.
                If oKey Is Nothing Then
                    ErrInfo = "Chave de registro não encontrada: " & Key
                    Return ""
                End If
                Dim oValue As Object = oKey.GetValue(ValueName)
                If oValue Is Nothing Then
                    ErrInfo = "Valor de registro não encontrado: " & Key & "\" & ValueName
                    Return ""
                End If
                ' Non-string values, such as a DWORD, come back through ToString.
                Return oValue.ToString
            End Using
        Catch ex As Exception
            ErrInfo = ex.Message
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the toolbox menu, running the removal first so that repeated runs do not stack
    ''' duplicate tools for this DLL. A Relatorios category is created and filled only when none
    ''' exists after that removal; if one survives because it still holds other tools, nothing is
    ''' added and no message is shown.
    ''' </summary>
    Public Shared Sub criaMenu()

        Try
            Dim Erro As String
            ' RemoveMenu returns the exception text on failure, and in that case the add step is
            ' skipped.
            Erro = RemoveMenu()
            If Erro <> "" Then
                MsgBox(Erro)
                Exit Sub
            End If

            Dim sDllPath As String
            ' Full path of this assembly; it is written into each tool's executefile, and
            ' RemoveMenu uses it to find those tools again.
            sDllPath = System.Reflection.Assembly.GetExecutingAssembly.Location

            Dim ErroRegistro As String = ""
            Dim CivilInstallPath As String

            Dim RegKey As String

            ' Registry key names are case-insensitive, so this key and the one in RemoveMenu
            ' resolve to the same entry.
            RegKey = "Software\Autodesk\AutoCAD\R23.1\ACAD-3000:409"

            CivilInstallPath = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, RegKey, "AllUsersRootFolder", ErroRegistro)
            ' ErroRegistro starts empty and RegValue writes it only on failure, so any text here
            ' means the install folder could not be read.
            If ErroRegistro <> "" Then
                MsgBox("Erro na leitura das variaveis de registro")
                Exit Sub
            End If

            ' Load throws if this file is absent, and the Catch below reports the message.
            Dim sCfgFile As String = CivilInstallPath & "\enu\Data\ToolBox\ToolBoxCfg.xml"

            Dim XmDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
            XmDoc.Load(sCfgFile)
            Dim XMLList As Xml.XmlNodeList
            ' Count 0 means no category named Relatorios exists under any RootCategory.
            XMLList = XmDoc.SelectNodes("ToolBox/RootCategory/Category[@name='Relatorios']")
            If XMLList.Count = 0 Then

                ' Add a category node 
                Dim Category As System.Xml.XmlElement
                Category = XmDoc.CreateElement("Category")
                Category.SetAttribute("name", "Relatorios")
                Category.SetAttribute("helpfile", "")
                Category.SetAttribute("helptopic", "")
                Category.SetAttribute("tooltip", "Relatorios Customizados pela FF Informática")
                Category.SetAttribute("description", "Relatorios Customizados pela FF Informática")
                Category.SetAttribute("readonly", "false")

                XMLList = XmDoc.SelectNodes("ToolBox/RootCategory")
                ' With several RootCategory nodes, the category goes under the last one.
                XMLList.Item(XMLList.Count - 1).AppendChild(Category)

                ' Bound 6 gives seven entries, indices 0 to 6, which matches the loop below;
                ' adding a tool means raising both.
                Dim Menu(6) As MenuNode

                Menu(0).name = "Curvas Horizontais - Coordenadas"
                Menu(0).helpfile = ""
                Menu(0).helptopic = ""
                Menu(0).tooltip = "Curvas Horizontais - Coordenadas"
                Menu(0).macroname = "executarAlinhamentoHorizontal"
                Menu(0).description = "Tabela de Coordenadas e Estacas"

                Menu(1).name = "Curvas Horizontais - Dados"
                Menu(1).helpfile = ""
                Menu(1).helptopic = ""
                Menu(1).tooltip = "Curvas Horizontais - Dados"
                Menu(1).macroname = "executarAlinhamentoHorizontalCompl"
                Menu(1).description = "Tabela de elementos Planimetricos-25.05.09"

                Menu(2).name = "Horizontal por Estaca"
                Menu(2).helpfile = ""
                Menu(2).helptopic = ""
                Menu(2).tooltip = "Horizontal por Estaca"
                Menu(2).macroname = "executarhorizontalestaca"
                Menu(2).description = "Tabela de locação Planimétrica"

                Menu(3).name = "Alinhamento Vertical"
                Menu(3).helpfile = ""
                Menu(3).helptopic = ""
                Menu(3).tooltip = "Alinhamento Vertical"
                Menu(3).macroname = "executarAlinhamentoVertical"
                Menu(3).description = "Elementos geométricos de Altimetria"

                Menu(4).name = "Vertical por Estaca"
                Menu(4).helpfile = ""
                Menu(4).helptopic = ""
                Menu(4).tooltip = "Vertical por Estaca"
                Menu(4).macroname = "executarVerticalEstaca"
                Menu(4).description = "Nivelamento Altimétrico"

                Menu(5).name = "Nota de Serviço"
                Menu(5).helpfile = ""
                Menu(5).helptopic = ""
                Menu(5).tooltip = "Nota de Serviço"
                Menu(5).macroname = "executarNS"
                Menu(5).description = "Nota de Serviço"

                Menu(6).name = "Nota de Serviço-Tabela"
                Menu(6).helpfile = ""
                Menu(6).helptopic = ""
                Menu(6).tooltip = "Nota de Serviço-Tabela"
                Menu(6).macroname = "executarNSCanal"
                Menu(6).description = "Nota de Serviço-Tabela"

                Dim p As Integer = 0
                For p = 0 To 6
                    Dim Tool As System.Xml.XmlElement
                    Tool = XmDoc.CreateElement("Tool")
                    Tool.SetAttribute("name", Menu(p).name)
                    Tool.SetAttribute("helpfile", Menu(p).helpfile)
                    Tool.SetAttribute("helptopic", Menu(p).helptopic)
                    Tool.SetAttribute("tooltip", Menu(p).tooltip)
                    ' Each macroname must match its entry point's name exactly, for example
                    ' executarhorizontalestaca, which is all lower case like its method.
                    Tool.SetAttribute("macroname", Menu(p).macroname)
                    Tool.SetAttribute("description", Menu(p).description)
                    ' The absolute path is stored. If the DLL moves, these entries no longer match
                    ' the sDllPath that RemoveMenu computes.
                    Tool.SetAttribute("executefile", sDllPath)
                    Tool.SetAttribute("executetype", ".NET")
                    Tool.SetAttribute("readonly", "false")
                    Category.AppendChild(Tool)
                Next

                ' Saving needs write access to the install folder; a denied write throws and is
                ' reported by the Catch below.
                XmDoc.Save(sCfgFile)
                MsgBox("Menu Relatorios adicionado com sucesso. Reinicie o aplicativo")
            End If
            Exit Sub

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every Tool whose executefile equals this assembly's path, then every Relatorios
    ''' category left with no child nodes, and saves the file. Returns an empty string on success
    ''' and the exception message on failure.
    ''' </summary>
    Private Shared Function RemoveMenu() As String

        Try
            Dim sDllPath As String
            sDllPath = System.Reflection.Assembly.GetExecutingAssembly.Location

            Dim Erro As String = ""
            Dim CivilInstallPath As String

            Dim RegKey As String

            RegKey = "SOFTWARE\Autodesk\AutoCAD\R23.1\ACAD-3000:409"
            CivilInstallPath = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, RegKey, "AllUsersRootFolder", Erro)

            ' On a registry failure it shows its own message and leaves without loading or saving
            ' the file.
            If Erro <> "" Then
                MsgBox("Erro na leitura das variaveis de registro")
                Exit Function
            End If

            Dim j As Integer = 0

            Dim sCfgFile As String = CivilInstallPath & "\enu\Data\ToolBox\ToolBoxCfg.xml"

            Dim XmDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument

            XmDoc.Load(sCfgFile)
            Dim XMLList As Xml.XmlNodeList
            Dim Parent As Xml.XmlNode
            ' Replace is case-sensitive: only a path containing exactly C3DMENU.EXE is rewritten
            ' to C3DDLL.DLL before the exact string comparison in the XPath.
            XMLList = XmDoc.SelectNodes("ToolBox/RootCategory/Category/Tool[@executefile='" & sDllPath.Replace("C3DMENU.EXE", "C3DDLL.DLL") & "']")

            Dim i As Integer = 0
            If XMLList.Count > 0 Then
                Parent = XMLList(0).ParentNode
                ' Walks the matches from last to first, removing each one from the parent of the
                ' first match.
                i = XMLList.Count - 1
                While i >= 0
                    Parent.RemoveChild(XMLList(i))
                    i = i - 1
                End While

            End If

            '---------------------------------------------------------------------------------
            'Remove as categorias sem itens

            XMLList = XmDoc.SelectNodes("ToolBox/RootCategory/Category[@name='Relatorios']")
            If XMLList.Count > 0 Then

                i = XMLList.Count - 1
                While i >= 0
                    ' A category that still holds tools from other assemblies is kept.
                    If XMLList(i).ChildNodes.Count = 0 Then
                        XMLList(i).ParentNode.RemoveChild(XMLList(i))
                    End If

                    i = i - 1
                End While

            End If

            ' The file is saved even when nothing matched.
            XmDoc.Save(sCfgFile)

            If exibeMsg Then MsgBox("Menu Relatórios removido com sucesso.")
            Return ""

        Catch ex As Exception
            Return ex.Message
        End Try


    End Function

    ''' <summary>
    ''' Returns True only when both separator reads succeed and the land, document, database and
    ''' roadway objects are obtained; any exception yields False. On a machine whose decimal
    ''' separator is a comma, rplDe ends as a period and rplPara as a comma. If either registry read
    ''' fails, both get those same fallback values and the function returns False without touching
    ''' the application fields.
    ''' </summary>
    Private Shared Function InitCivil3D() As Boolean

        Try
            Dim Erro As String = ""

            ''  Localizar qual é o tipo de separador de milhar usado no PC
            ''--------------------------------------------------------------

            sThousand = RegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Control Panel\International", "sThousand", Erro)
            ' Erro is shared by both reads, so a failure in either one is caught by the check
            ' below.
            rplPara = RegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Control Panel\International", "sDecimal", Erro)

            If Erro = "" Then
                rplDe = "."
            Else
                rplDe = "."
                rplPara = ","
                MsgBox("Erro ao inicializar variaveis")
                ' Exit Function leaves the default False result, so the caller shows its start
                ' error.
                Exit Function

            End If

            oApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication

            g_oCivilApp = New AeccApplicationClass()

            ' A COM creation failure normally throws and ends in the Catch, so this branch covers
            ' only a Nothing result.
            If (g_oCivilApp Is Nothing) Then
                MsgBox("Error creating AeccXUiLand.AeccApplication.13.2, exit.")
                InitCivil3D = False
                Exit Function
            End If

            g_oAeccDoc = g_oCivilApp.ActiveDocument
            ' Both come from the active document at the time of the command, so each call
            ' refreshes them to the drawing the user is in.
            g_oAeccDb = g_oCivilApp.ActiveDocument.Database
            ' The corridors of the Nota de Serviço dialog come from the roadway document.
            g_oCivilRoadwayApp = mRoadApp
            ' The roadway document is taken fresh from the reused roadway application on every
            ' call.
            g_oRoadwayDocument = g_oCivilRoadwayApp.ActiveDocument

            InitCivil3D = True

        Catch ex As Exception

            InitCivil3D = False

        End Try

    End Function

    ''' <summary>
    ''' Each entry point re-runs InitCivil3D so the shared fields match the current drawing, then
    ''' opens its form modally, or shows a generic error if initialization failed.
    ''' </summary>
    Public Shared Sub executarAlinhamentoHorizontal()


        If InitCivil3D() Then
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmAlinhamentoHorizontal)
        Else
            MsgBox("Erro ao iniciar DLL")
        End If

    End Sub

    ''' <summary>
    ''' Only this entry point carries CommandMethod, so it alone can also be typed at the command
    ''' line as VIA_PERMANENTE; the others are reached through the toolbox macroname.
    ''' </summary>
    <CommandMethod("VIA_PERMANENTE")>
    Public Shared Sub executarAlinhamentoHorizontalCompl()

        If InitCivil3D() Then
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmAlinhamentoHorizontalComplementar)
        Else
            MsgBox("Erro ao iniciar DLL")
        End If

    End Sub

	''' <summary>
	''' The all lower-case name must stay as it is, because it is the text stored in
	''' Menu(2).macroname.
	''' </summary>
	Public Shared Sub executarhorizontalestaca()

		If InitCivil3D() Then
			Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmHorizontalporEstaca)
		Else
			MsgBox("Erro ao iniciar DLL")
		End If

	End Sub

    Public Shared Sub executarAlinhamentoVertical()

        If InitCivil3D() Then
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmAlinhamentoVertical)
        Else
            MsgBox("Erro ao iniciar DLL")
        End If

    End Sub

    Public Shared Sub executarVerticalEstaca()

        If InitCivil3D() Then
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmVerticalporEstaca)
        Else
            MsgBox("Erro ao iniciar DLL")
        End If

    End Sub

    ''' <summary>
    ''' Nota de Serviço drawing sheets: the shared dialog with the title-block fields.
    ''' </summary>
    Public Shared Sub executarNS()

        ' Both Nota de Serviço tools share one form class and differ only in the constructor flag.
        If InitCivil3D() Then
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmNotaDeServico(True))
        Else
            MsgBox("Erro ao iniciar DLL")
        End If

    End Sub

    ''' <summary>
    ''' Nota de Serviço-Tabela: the shared dialog writing the Excel table.
    ''' </summary>
    Public Shared Sub executarNSCanal()

        If InitCivil3D() Then
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(New frmNotaDeServico(False))
        Else
            MsgBox("Erro ao iniciar DLL")
        End If

    End Sub

End Class
End Namespace

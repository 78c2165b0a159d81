' Stand-in for AutoCAD's .NET API (Runtime, ApplicationServices, DatabaseServices): the members the
' plug-ins call. The open drawing is the one the host opened with DocumentCollection.Open.
Imports System.Windows.Forms

Namespace Autodesk.AutoCAD.Runtime

    ''' <summary>A plug-in class the host creates on load and calls Initialize on.</summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    ''' <summary>Names the class holding an assembly's commands.</summary>
    <AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=True)>
    Public Class CommandClassAttribute
        Inherits Attribute
        Public ReadOnly Property Type As Type
        Public Sub New(ByVal type As Type)
            Me.Type = type
        End Sub
    End Class

    ''' <summary>Registers a method as a command typed at the command line.</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(ByVal globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Class Exception
        Inherits System.Exception
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices

    ''' <summary>The running program: its COM object and its modal dialogs.</summary>
    Public NotInheritable Class Application
        Private Sub New()
        End Sub

        Private Shared _acad As Autodesk.AutoCAD.Interop.AcadApplication

        ''' <summary>The COM application object (late bound, as AutoCAD hands it out).</summary>
        Public Shared ReadOnly Property AcadApplication As Object
            Get
                If _acad Is Nothing Then _acad = New Autodesk.AutoCAD.Interop.AcadApplication()
                Return _acad
            End Get
        End Property

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return Core.Application.DocumentManager
            End Get
        End Property

        ''' <summary>Shows the form modally, as AutoCAD does with its main window as owner.</summary>
        Public Shared Function ShowModalDialog(ByVal formToShow As Form) As DialogResult
            Return formToShow.ShowDialog()
        End Function
    End Class

    ''' <summary>The open drawings; the stand-in holds one.</summary>
    Public Class DocumentCollection
        Private _active As Document

        Public ReadOnly Property MdiActiveDocument As Document
            Get
                Return _active
            End Get
        End Property

        ''' <summary>Opens a drawing file and makes it the active document.</summary>
        Public Function Open(ByVal fileName As String) As Document
            _active = New Document(DrawingFile.Read(fileName))
            Return _active
        End Function
    End Class

    Public Class Document
        Friend ReadOnly Drawing As DrawingFile
        Private ReadOnly _database As Autodesk.AutoCAD.DatabaseServices.Database

        Friend Sub New(ByVal drawing As DrawingFile)
            Me.Drawing = drawing
            _database = New Autodesk.AutoCAD.DatabaseServices.Database()
        End Sub

        ''' <summary>The drawing's full path, in the host's form (backslashes).</summary>
        Public ReadOnly Property Name As String
            Get
                Return Drawing.FullName
            End Get
        End Property

        Public ReadOnly Property Database As Autodesk.AutoCAD.DatabaseServices.Database
            Get
                Return _database
            End Get
        End Property

        ''' <summary>What the tools added to the drawing since it was opened, one line each.</summary>
        Public ReadOnly Property Added As List(Of String)
            Get
                Dim l As New List(Of String)(Drawing.Added)
                If Drawing.ComDocument IsNot Nothing Then l.AddRange(Drawing.ComDocument.Listing())
                Return l
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application
        Private Sub New()
        End Sub

        Private Shared ReadOnly _documents As New DocumentCollection()

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return _documents
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>A drawing's database.</summary>
    Public Class Database
        Friend Sub New()
        End Sub
    End Class

End Namespace

' Stand-in for AutoCAD's COM API (Autodesk.AutoCAD.Interop and .Interop.Common): the application
' object, its documents and databases. No COM: GetInterfaceObject creates the stand-in class whose
' ProgId fits. Drawing objects (layouts, paper and model space, viewports, tables, text) are in
' AutoCADComObjects.vb.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices

Namespace Autodesk.AutoCAD.Interop

    Public Interface IAcadApplication
        ReadOnly Property Path As String
        Function GetInterfaceObject(ByVal ProgID As String) As Object
    End Interface

    Public Interface IAcadDocument
        ReadOnly Property Database As AcadDatabase
    End Interface

    <ProgId("AutoCAD.Application")>
    Public Class AcadApplication
        Implements IAcadApplication

        ''' <summary>The folder the program runs from.</summary>
        Public ReadOnly Property Path As String Implements IAcadApplication.Path
            Get
                Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
            End Get
        End Property

        ''' <summary>The active drawing's document (the same object Civil 3D's document wraps).</summary>
        Public ReadOnly Property ActiveDocument As AcadDocument
            Get
                Return Autodesk.AECC.Interop.UiLand.AeccDocument.Of(Core.Application.DocumentManager.MdiActiveDocument)
            End Get
        End Property

        ''' <summary>Creates the stand-in class whose ProgId fits, the version suffix aside.</summary>
        Public Function GetInterfaceObject(ByVal ProgID As String) As Object Implements IAcadApplication.GetInterfaceObject
            For Each t As Type In GetType(AcadApplication).Assembly.GetTypes()
                For Each a As ProgIdAttribute In t.GetCustomAttributes(GetType(ProgIdAttribute), False)
                    If ProgID = a.Value OrElse ProgID.StartsWith(a.Value & ".") Then
                        Dim o As Object = Activator.CreateInstance(t)
                        CallByName(o, "Init", CallType.Method, Me)
                        Return o
                    End If
                Next
            Next
            Throw New COMException("no class for " & ProgID)
        End Function
    End Class

    Partial Public Class AcadDocument
        Implements IAcadDocument
        Friend ReadOnly Drawing As DrawingFile
        Private _database As AcadDatabase

        Friend Sub New(ByVal drawing As DrawingFile)
            Me.Drawing = drawing
        End Sub

        Protected Overridable Function MakeDatabase() As AcadDatabase
            Return New AcadDatabase(Drawing)
        End Function

        Public ReadOnly Property Database As AcadDatabase Implements IAcadDocument.Database
            Get
                If _database Is Nothing Then _database = MakeDatabase()
                Return _database
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(Drawing.FullName.Replace("\", "/"))
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return Drawing.FullName
            End Get
        End Property
    End Class

    Partial Public Class AcadDatabase
        Friend ReadOnly Drawing As DrawingFile
        Friend Sub New(ByVal drawing As DrawingFile)
            Me.Drawing = drawing
        End Sub
    End Class

End Namespace

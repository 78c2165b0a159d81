' Stand-in for Civil 3D's UiLand COM API (Autodesk.AECC.Interop.UiLand): the Civil 3D application
' object and its document (the open drawing's alignments and database).
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AECC.Interop.Land

Namespace Autodesk.AECC.Interop.UiLand

    <ProgId("AeccXUiLand.AeccApplication")>
    Public Class AeccApplication
        Private _acad As Autodesk.AutoCAD.Interop.IAcadApplication

        ''' <summary>Attaches to the running AutoCAD application.</summary>
        Public Sub Init(ByVal pAcadApp As Object)
            _acad = pAcadApp
        End Sub

        Private ReadOnly Property Acad As Autodesk.AutoCAD.Interop.IAcadApplication
            Get
                If _acad Is Nothing Then _acad = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
                Return _acad
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As AeccDocument
            Get
                Return AeccDocument.Of(Core.Application.DocumentManager.MdiActiveDocument)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return Acad.Path
            End Get
        End Property

        Public ReadOnly Property Application As Object
            Get
                Return Acad
            End Get
        End Property
    End Class

    <ComVisible(False)>
    Public Class AeccApplicationClass
        Inherits AeccApplication
    End Class

    ''' <summary>Civil 3D's view of the open drawing.</summary>
    Partial Public Class AeccDocument
        Inherits Autodesk.AutoCAD.Interop.AcadDocument

        Friend Sub New(ByVal drawing As DrawingFile)
            MyBase.New(drawing)
        End Sub

        ''' <summary>The one document object of an open drawing.</summary>
        Friend Shared Function [Of](ByVal doc As Document) As AeccDocument
            If doc Is Nothing Then Throw New InvalidOperationException("no drawing is open")
            If doc.Drawing.ComDocument Is Nothing Then doc.Drawing.ComDocument = New Autodesk.AECC.Interop.UiRoadway.AeccRoadwayDocument(doc.Drawing)
            Return doc.Drawing.ComDocument
        End Function

        Protected Overrides Function MakeDatabase() As Autodesk.AutoCAD.Interop.AcadDatabase
            Return New Autodesk.AECC.Interop.Roadway.AeccRoadwayDatabase(Drawing)
        End Function

        Public Shadows ReadOnly Property Database As AeccDatabase
            Get
                Return MyBase.Database
            End Get
        End Property

        Public ReadOnly Property AlignmentsSiteless As AeccAlignmentsSiteless
            Get
                Return New AeccAlignmentsSiteless(Drawing.Siteless)
            End Get
        End Property

        Public ReadOnly Property Application As AeccApplication
            Get
                ' Each read gives a newly created application object that was never passed to
                ' Init, unlike Civil 3D, where a document's Application is the application that
                ' holds it; its Path and Application still reach AutoCAD through the fallback in
                ' Acad.
                Return New AeccApplicationClass()
            End Get
        End Property
    End Class

End Namespace

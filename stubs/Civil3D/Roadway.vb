' Stand-in for Civil 3D's roadway COM API (Autodesk.AECC.Interop.UiRoadway, .Roadway): the roadway
' application and document, the roadway database, corridors and baselines.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AECC.Interop.Land

Namespace Autodesk.AECC.Interop.UiRoadway

    <ProgId("AeccXUiRoadway.AeccRoadwayApplication")>
    Public Class AeccRoadwayApplication
        Inherits Autodesk.AECC.Interop.UiLand.AeccApplication

        Public Shadows ReadOnly Property ActiveDocument As AeccRoadwayDocument
            Get
                Return MyBase.ActiveDocument
            End Get
        End Property
    End Class

    <ComVisible(False)>
    Public Class AeccRoadwayApplicationClass
        Inherits AeccRoadwayApplication
    End Class

    Partial Public Class AeccRoadwayDocument
        Inherits Autodesk.AECC.Interop.UiLand.AeccDocument
        Friend Sub New(ByVal drawing As DrawingFile)
            MyBase.New(drawing)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Roadway

    Partial Public Class AeccRoadwayDatabase
        Inherits AeccDatabase
        Friend Sub New(ByVal drawing As DrawingFile)
            MyBase.New(drawing)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Roadway

    ' Corridors and baselines: filled in with the Nota de Serviço jobs (helper ns).
    Partial Public Class AeccCorridor
    End Class

    Partial Public Class AeccBaseline
    End Class

End Namespace

' Stand-in for Civil 3D's roadway COM API (Autodesk.AECC.Interop.UiRoadway, .Roadway): the roadway
' application and document, the roadway database, corridors, baselines and applied assemblies.
' Members calling Pending() are filled in with the Nota de Serviço jobs (helper ns).
Imports System.Collections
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

        Public Overridable ReadOnly Property Corridors As Autodesk.AECC.Interop.Roadway.AeccCorridors
            Get
                Throw Autodesk.AECC.Interop.Roadway.Pending()
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Roadway

    Friend Module PendingRoadway
        ''' <summary>For roadway members of the Nota de Serviço jobs not written yet.</summary>
        Public Function Pending() As Exception
            Return New NotImplementedException("corridors, baselines and applied assemblies: filled in with the Nota de Serviço jobs")
        End Function
    End Module

    Partial Public Class AeccRoadwayDatabase
        Inherits AeccDatabase
        Friend Sub New(ByVal drawing As DrawingFile)
            MyBase.New(drawing)
        End Sub
    End Class

    Partial Public Class AeccCorridors
        Implements IEnumerable
        Public ReadOnly Property Count As Integer
            Get
                Throw Pending()
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Object) As AeccCorridor
            Get
                Throw Pending()
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw Pending()
        End Function
    End Class

    Partial Public Class AeccCorridor
        Public Property Name As String
        Public Property Description As String = ""
        Public Overridable ReadOnly Property Baselines As AeccBaselines
            Get
                Throw Pending()
            End Get
        End Property
        Public Overridable Function GetLinkCodes() As String()
            Throw Pending()
        End Function
    End Class

    Partial Public Class AeccBaselines
        Implements IEnumerable
        Public ReadOnly Property Count As Integer
            Get
                Throw Pending()
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Object) As AeccBaseline
            Get
                Throw Pending()
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw Pending()
        End Function
    End Class

    Partial Public Class AeccBaseline
        Public Property Alignment As AeccAlignment
        Public Property Profile As AeccProfile
        Public Overridable Function AppliedAssembly(ByVal Station As Double) As AeccAppliedAssembly
            Throw Pending()
        End Function
    End Class

    Partial Public Class AeccAppliedAssembly
        Public Overridable Function GetLinksByCode(ByVal Code As String) As AeccCalculatedLinks
            Throw Pending()
        End Function
    End Class

    Partial Public Class AeccCalculatedLinks
        Implements IEnumerable
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw Pending()
        End Function
    End Class

    Partial Public Class AeccCalculatedLink
        Public Overridable ReadOnly Property CalculatedPoints As AeccCalculatedPoints
            Get
                Throw Pending()
            End Get
        End Property
    End Class

    Partial Public Class AeccCalculatedPoints
        Implements IEnumerable
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw Pending()
        End Function
    End Class

    Partial Public Class AeccCalculatedPoint
        ''' <summary>Station, offset and elevation relative to the baseline.</summary>
        Public Overridable Function GetStationOffsetElevationToBaseline() As Object
            Throw Pending()
        End Function
        Public Overridable ReadOnly Property CorridorCodes As List(Of String)
            Get
                Throw Pending()
            End Get
        End Property
    End Class

End Namespace

' Stand-in for Civil 3D's roadway COM API (Autodesk.AECC.Interop.UiRoadway, .Roadway): the roadway
' application and document, the roadway database, corridors, baselines and applied assemblies.
' Corridors are read from the drawing file; applied assemblies are computed (RoadwayModel.vb).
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
                Return New Autodesk.AECC.Interop.Roadway.AeccCorridors(Drawing.Corridors)
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Roadway

    Partial Public Class AeccRoadwayDatabase
        Inherits AeccDatabase
        Friend Sub New(ByVal drawing As DrawingFile)
            MyBase.New(drawing)
        End Sub
    End Class

    Partial Public Class AeccCorridors
        Inherits AeccCollection(Of AeccCorridor)
        Friend Sub New(ByVal items As IList(Of AeccCorridor))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class AeccCorridor
        Public Property Name As String Implements IAeccCorridor.Name
        Public Property Description As String = ""
        Friend ReadOnly BaselineList As New List(Of AeccBaseline)
        Public Overridable ReadOnly Property Baselines As AeccBaselines Implements IAeccCorridor.Baselines
            Get
                Return New AeccBaselines(BaselineList)
            End Get
        End Property
        ''' <summary>The codes of the links of the corridor's assemblies, in the order they first occur.</summary>
        Public Overridable Function GetLinkCodes() As String()
            Dim codes As New List(Of String)
            For Each b As AeccBaseline In BaselineList
                For Each l As XElement In b.Assembly.Links
                    For Each c As String In Split(CStr(l.Attribute("codes")), ",")
                        If Not codes.Contains(c) Then codes.Add(c)
                    Next
                Next
            Next
            Return codes.ToArray()
        End Function
    End Class

    Partial Public Class AeccBaselines
        Inherits AeccCollection(Of AeccBaseline)
        Friend Sub New(ByVal items As IList(Of AeccBaseline))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class AeccBaseline
        Public Property Alignment As AeccAlignment Implements IAeccBaseline.Alignment
        Public Property Profile As AeccProfile Implements IAeccBaseline.Profile
        Friend Assembly As AssemblyDefinition
        ''' <summary>The baseline's assembly applied at the station, against the ground there.</summary>
        Public Overridable Function AppliedAssembly(ByVal Station As Double) As AeccAppliedAssembly Implements IAeccBaseline.AppliedAssembly
            ' The stub builds the applied assembly on each call from the baseline's profile
            ' elevation and a ground section interpolated between the alignment's sample lines;
            ' Civil 3D instead returns what the built corridor model holds, with daylight links
            ' meeting the corridor's target surface.
            Dim links As List(Of AppliedLink) = Assembly.Apply(Profile.ElevationAt(Station), Alignment.Drawing.GroundAt(Alignment, Station))
            Return New AeccAppliedAssembly With {.Station = Station, .Links = links}
        End Function
    End Class

    Partial Public Class AeccAppliedAssembly
        Friend Station As Double
        Friend Links As List(Of AppliedLink)
        Public Overridable Function GetLinksByCode(ByVal Code As String) As AeccCalculatedLinks
            Dim l As New AeccCalculatedLinks(New List(Of AeccCalculatedLink))
            For Each a As AppliedLink In Links
                If Array.IndexOf(a.Codes, Code) >= 0 Then l.Items.Add(New AeccCalculatedLink With {.Station = Station, .Link = a})
            Next
            Return l
        End Function
    End Class

    Partial Public Class AeccCalculatedLinks
        Inherits AeccCollection(Of AeccCalculatedLink)
        Friend Sub New(ByVal items As IList(Of AeccCalculatedLink))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class AeccCalculatedLink
        Friend Station As Double
        Friend Link As AppliedLink
        ''' <summary>The link's start and end points.</summary>
        Public Overridable ReadOnly Property CalculatedPoints As AeccCalculatedPoints
            Get
                Dim p As New AeccCalculatedPoints(New List(Of AeccCalculatedPoint))
                p.Items.Add(New AeccCalculatedPoint With {.Station = Station, .Point = Link.StartPoint})
                p.Items.Add(New AeccCalculatedPoint With {.Station = Station, .Point = Link.EndPoint})
                Return p
            End Get
        End Property
    End Class

    Partial Public Class AeccCalculatedPoints
        Inherits AeccCollection(Of AeccCalculatedPoint)
        Friend Sub New(ByVal items As IList(Of AeccCalculatedPoint))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class AeccCalculatedPoint
        Friend Station As Double
        Friend Point As AppliedPoint
        ''' <summary>Station, offset and elevation relative to the baseline.</summary>
        Public Overridable Function GetStationOffsetElevationToBaseline() As Object
            Return New Double() {Station, Point.Offset, Point.Elevation}
        End Function
        Public Overridable ReadOnly Property CorridorCodes As List(Of String)
            Get
                Return New List(Of String)(Point.Codes)
            End Get
        End Property
    End Class

End Namespace

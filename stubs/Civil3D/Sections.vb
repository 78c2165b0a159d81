' Stand-in for Civil 3D's sample lines and sections (Autodesk.AECC.Interop.Land): sample line groups,
' sample lines, their ground sections and section views. Sample lines and their ground points are
' read from the drawing file; section view extents are computed from the sections they show.
Imports Autodesk.AutoCAD.ApplicationServices

Namespace Autodesk.AECC.Interop.Land

    Partial Public Class AeccAlignment
        Friend ReadOnly SampleLineGroupList As New List(Of AeccSampleLineGroup)
        Public Overridable ReadOnly Property SampleLineGroups As AeccSampleLineGroups
            Get
                Return New AeccSampleLineGroups(SampleLineGroupList)
            End Get
        End Property
    End Class

    Partial Public Class AeccSampleLineGroups
        Inherits AeccCollection(Of AeccSampleLineGroup)
        Friend Sub New(ByVal items As IList(Of AeccSampleLineGroup))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class AeccSampleLineGroup
        Public Property Name As String
        ''' <summary>The alignment the group samples.</summary>
        Public Property Parent As AeccAlignment Implements IAeccSampleLineGroup.Parent
        Friend ReadOnly SampleLineList As New List(Of AeccSampleLine)
        Public Overridable ReadOnly Property SampleLines As AeccSampleLines Implements IAeccSampleLineGroup.SampleLines
            Get
                Return New AeccSampleLines(SampleLineList)
            End Get
        End Property
    End Class

    Partial Public Class AeccSampleLines
        Inherits AeccCollection(Of AeccSampleLine)
        Friend Sub New(ByVal items As IList(Of AeccSampleLine))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class AeccSampleLine
        Public Property Name As String
        Public Property Station As Double
        Friend Group As AeccSampleLineGroup
        Friend LeftWidth As Double
        Friend RightWidth As Double
        Friend Ground As GroundSection
        Friend ViewElement As System.Xml.Linq.XElement

        ''' <summary>The section view drawn for the sample line, when the drawing file places one.</summary>
        Public Overridable ReadOnly Property SectionViews As AeccSectionViews
            Get
                Dim v As New AeccSectionViews(New List(Of AeccSectionView))
                If ViewElement IsNot Nothing Then v.Items.Add(New AeccSectionView With {.Line = Me})
                Return v
            End Get
        End Property

        ''' <summary>The ground section.</summary>
        Public Overridable ReadOnly Property Sections As AeccSections
            Get
                Return New AeccSections(New AeccSection() {New AeccSection With {.Ground = Ground}})
            End Get
        End Property

        ''' <summary>Plan extents of the line across the alignment, from left to right width.</summary>
        Public Overridable Sub GetBoundingBox(ByRef MinPoint As Object, ByRef MaxPoint As Object)
            Dim e1, n1, e2, n2, z As Double
            Group.Parent.PointLocationEx(Station, -LeftWidth, 0, e1, n1, z)
            Group.Parent.PointLocationEx(Station, RightWidth, 0, e2, n2, z)
            MinPoint = New Double() {Math.Min(e1, e2), Math.Min(n1, n2), 0}
            MaxPoint = New Double() {Math.Max(e1, e2), Math.Max(n1, n2), 0}
        End Sub
    End Class

    Partial Public Class AeccSectionViews
        Inherits AeccCollection(Of AeccSectionView)
        Friend Sub New(ByVal items As IList(Of AeccSectionView))
            MyBase.New(items)
        End Sub
    End Class

    ''' <summary>
    ''' A section view: offsets across the sample line's width, elevations from a whole metre below
    ''' to a whole metre above what it shows (the ground and the corridors along the alignment), at
    ''' one drawing unit per metre from the lower-left corner the drawing file gives.
    ''' </summary>
    Partial Public Class AeccSectionView
        Friend Line As AeccSampleLine

        Private Sub Extents(ByRef lo As Double, ByRef hi As Double)
            lo = Double.MaxValue : hi = Double.MinValue
            For Each e As Double In Line.Ground.Elevations
                lo = Math.Min(lo, e) : hi = Math.Max(hi, e)
            Next
            Dim al As AeccAlignment = Line.Group.Parent
            For Each c As Autodesk.AECC.Interop.Roadway.AeccCorridor In al.Drawing.Corridors
                For Each b As Autodesk.AECC.Interop.Roadway.AeccBaseline In c.BaselineList
                    If b.Alignment Is al Then
                        Dim z As Double = b.Profile.ElevationAt(Line.Station)
                        For Each l As AppliedLink In b.AppliedAssembly(Line.Station).Links
                            lo = Math.Min(lo, z + l.EndPoint.Elevation) : hi = Math.Max(hi, z + l.EndPoint.Elevation)
                        Next
                    End If
                Next
            Next
            lo = Math.Floor(lo) - 1
            hi = Math.Ceiling(hi) + 1
        End Sub

        Public Overridable ReadOnly Property ElevationMin As Double
            Get
                Dim lo, hi As Double
                Extents(lo, hi)
                Return lo
            End Get
        End Property
        Public Overridable ReadOnly Property ElevationMax As Double
            Get
                Dim lo, hi As Double
                Extents(lo, hi)
                Return hi
            End Get
        End Property
        Public Overridable ReadOnly Property OffsetLeft As Double
            Get
                Return -Line.LeftWidth
            End Get
        End Property
        Public Overridable ReadOnly Property OffsetRight As Double
            Get
                Return Line.RightWidth
            End Get
        End Property
        Public Overridable Sub GetBoundingBox(ByRef MinPoint As Object, ByRef MaxPoint As Object)
            Dim x As Double = DrawingFile.Num(Line.ViewElement, "x")
            Dim y As Double = DrawingFile.Num(Line.ViewElement, "y")
            MinPoint = New Double() {x, y, 0}
            MaxPoint = New Double() {x + OffsetRight - OffsetLeft, y + ElevationMax - ElevationMin, 0}
        End Sub
    End Class

    Partial Public Class AeccSections
        Inherits AeccCollection(Of AeccSection)
        Friend Sub New(ByVal items As IList(Of AeccSection))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class AeccSection
        Friend Ground As GroundSection
        Public Overridable Function ElevationAt(ByVal Offset As Double) As Double
            Return Ground.ElevationAt(Offset)
        End Function
    End Class

End Namespace

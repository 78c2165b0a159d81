' Stand-in for Civil 3D's corridor modelling: assemblies applied along a baseline and their
' daylight links meeting the ground, sample line ground sections and section view extents.
' Everything is computed from the drawing file's assemblies, profiles and ground sections.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway

Namespace Autodesk.AutoCAD.ApplicationServices

    '   <Assembly name=".." centre="point code">
    '     <Link codes="Top,Pave" width=".." slope="-0.02" point="ETW"/>   (each side, outward)
    '     <Link codes="Top,Daylight" cut="H per 1 V" fill="H per 1 V" point="Daylight"/>
    '     <Link ... when="cut|fill"/>   (applied only where its start is in cut, or in fill)
    '   </Assembly>
    '   <Corridor name=".." description=".."><Baseline alignment=".." profile=".." assembly=".."/></Corridor>
    '   <Alignment ...><SampleLineGroup name="..">
    '       <SampleLine name=".." station=".." left="width" right="width">
    '         <Ground>offset elevation offset elevation ...</Ground>
    '         <SectionView x="lower left" y=".."/>
    '       </SampleLine></SampleLineGroup></Alignment>
    '   <Block name=".."/>   <Layout name=".."/>   <PlotConfig name=".." margins="left bottom right top"/>
    Partial Public Class DrawingFile
        Friend ReadOnly Corridors As New List(Of AeccCorridor)

        Private Sub ReadMore()
            Dim assemblies As New Dictionary(Of String, AssemblyDefinition)
            For Each a As XElement In Root.Elements("Assembly")
                assemblies.Add(CStr(a.Attribute("name")), AssemblyDefinition.Read(a))
            Next
            For Each x As XElement In Root.Descendants("Alignment")
                Dim al As AeccAlignment = FindAlignment(CStr(x.Attribute("name")))
                For Each g As XElement In x.Elements("SampleLineGroup")
                    Dim grp As New AeccSampleLineGroup With {.Name = CStr(g.Attribute("name")), .Parent = al}
                    For Each l As XElement In g.Elements("SampleLine")
                        grp.SampleLineList.Add(New AeccSampleLine With {
                            .Name = CStr(l.Attribute("name")), .Station = Num(l, "station"), .Group = grp,
                            .LeftWidth = Num(l, "left"), .RightWidth = Num(l, "right"),
                            .Ground = GroundSection.Read(l.Element("Ground").Value),
                            .ViewElement = l.Element("SectionView")})
                    Next
                    al.SampleLineGroupList.Add(grp)
                Next
            Next
            For Each c As XElement In Root.Elements("Corridor")
                Dim cor As New AeccCorridor With {.Name = CStr(c.Attribute("name")), .Description = If(CStr(c.Attribute("description")), "")}
                For Each b As XElement In c.Elements("Baseline")
                    Dim al As AeccAlignment = FindAlignment(CStr(b.Attribute("alignment")))
                    cor.BaselineList.Add(New AeccBaseline With {
                        .Alignment = al,
                        .Profile = al.ProfileList.Find(Function(p) p.Name = CStr(b.Attribute("profile"))),
                        .Assembly = assemblies(CStr(b.Attribute("assembly")))})
                Next
                Corridors.Add(cor)
            Next
        End Sub

        ''' <summary>
        ''' The ground at a station of an alignment: its sample line there, else the two around it
        ''' weighed by station, else the nearest one.
        ''' </summary>
        Friend Function GroundAt(ByVal al As AeccAlignment, ByVal station As Double) As GroundSection
            Dim lines As New List(Of AeccSampleLine)
            For Each g As AeccSampleLineGroup In al.SampleLineGroupList
                lines.AddRange(g.SampleLineList)
            Next
            If lines.Count = 0 Then Throw New InvalidOperationException("drawing file: no sample line along " & al.Name)
            lines.Sort(Function(a, b) a.Station.CompareTo(b.Station))
            If station <= lines(0).Station Then Return lines(0).Ground
            For i As Integer = 1 To lines.Count - 1
                If station <= lines(i).Station Then
                    Dim t As Double = (station - lines(i - 1).Station) / (lines(i).Station - lines(i - 1).Station)
                    If t <= 0.000001 Then Return lines(i - 1).Ground
                    If t >= 0.999999 Then Return lines(i).Ground
                    Return GroundSection.Between(lines(i - 1).Ground, lines(i).Ground, t)
                End If
            Next
            Return lines(lines.Count - 1).Ground
        End Function
    End Class

    ''' <summary>Ground section of a sample line: (offset, elevation) points by increasing offset.</summary>
    Friend Class GroundSection
        Friend ReadOnly Offsets As New List(Of Double)
        Friend ReadOnly Elevations As New List(Of Double)

        Friend Shared Function Read(ByVal text As String) As GroundSection
            Dim g As New GroundSection()
            Dim v() As String = text.Split(New Char() {" "c, ","c, ControlChars.Lf, ControlChars.Cr, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            For i As Integer = 0 To v.Length - 2 Step 2
                g.Offsets.Add(Double.Parse(v(i), Globalization.CultureInfo.InvariantCulture))
                g.Elevations.Add(Double.Parse(v(i + 1), Globalization.CultureInfo.InvariantCulture))
            Next
            Return g
        End Function

        ''' <summary>Linear between the points; beyond the ends the end elevation holds.</summary>
        Friend Function ElevationAt(ByVal offset As Double) As Double
            If offset <= Offsets(0) Then Return Elevations(0)
            For i As Integer = 1 To Offsets.Count - 1
                If offset <= Offsets(i) Then
                    Dim t As Double = (offset - Offsets(i - 1)) / (Offsets(i) - Offsets(i - 1))
                    Return Elevations(i - 1) + t * (Elevations(i) - Elevations(i - 1))
                End If
            Next
            Return Elevations(Elevations.Count - 1)
        End Function

        ''' <summary>The section between two others, by station.</summary>
        Friend Shared Function Between(ByVal a As GroundSection, ByVal b As GroundSection, ByVal t As Double) As GroundSection
            Dim g As New GroundSection()
            Dim offs As New SortedSet(Of Double)(a.Offsets)
            offs.UnionWith(b.Offsets)
            For Each o As Double In offs
                g.Offsets.Add(o)
                g.Elevations.Add(a.ElevationAt(o) + t * (b.ElevationAt(o) - a.ElevationAt(o)))
            Next
            Return g
        End Function

        ''' <summary>
        ''' Where a line from (offset0, elev0) going outward (direction -1 left, +1 right) with the
        ''' given fall or rise per unit of offset first meets the ground; the last ground point when
        ''' it never does.
        ''' </summary>
        Friend Function Intersect(ByVal offset0 As Double, ByVal elev0 As Double, ByVal direction As Integer, ByVal grade As Double, ByRef offset As Double, ByRef elev As Double) As Boolean
            Dim d0 As Double = 0
            Dim f0 As Double = ElevationAt(offset0) - elev0
            Dim pts As New List(Of Double)
            For Each o As Double In Offsets
                If (o - offset0) * direction > 0 Then pts.Add(Math.Abs(o - offset0))
            Next
            pts.Sort()
            For Each d As Double In pts
                Dim f As Double = ElevationAt(offset0 + direction * d) - (elev0 + grade * d)
                If (f0 <= 0 And f >= 0) Or (f0 >= 0 And f <= 0) Then
                    Dim t As Double = If(f = f0, 0, f0 / (f0 - f))
                    Dim dd As Double = d0 + t * (d - d0)
                    offset = offset0 + direction * dd
                    elev = elev0 + grade * dd
                    Return True
                End If
                d0 = d : f0 = f
            Next
            offset = offset0 + direction * d0
            elev = ElevationAt(offset)
            Return False
        End Function
    End Class

    ''' <summary>
    ''' An assembly of the drawing file: a centre point and, on each side, links of given width and
    ''' slope outward from it; a daylight link runs from the last point to the ground at its cut or
    ''' fill slope (horizontal per unit of rise).
    ''' </summary>
    Friend Class AssemblyDefinition
        Friend Name As String
        Friend CentreCode As String
        Friend ReadOnly Links As New List(Of XElement)

        Friend Shared Function Read(ByVal e As XElement) As AssemblyDefinition
            Dim a As New AssemblyDefinition()
            a.Name = CStr(e.Attribute("name"))
            a.CentreCode = CStr(e.Attribute("centre"))
            a.Links.AddRange(e.Elements("Link"))
            Return a
        End Function

        ''' <summary>
        ''' The links applied at a station, both sides, each as (codes, start point, end point) with a
        ''' point as (codes, offset, elevation relative to the profile elevation profElev).
        ''' </summary>
        Friend Function Apply(ByVal profElev As Double, ByVal ground As GroundSection) As List(Of AppliedLink)
            Dim result As New List(Of AppliedLink)
            Dim centre As New AppliedPoint(Split(CentreCode, ","), 0, 0)
            For Each side As Integer In New Integer() {-1, 1}
                Dim last As AppliedPoint = centre
                For Each l As XElement In Links
                    If l.Attribute("when") IsNot Nothing AndAlso (CStr(l.Attribute("when")) = "cut") <> (ground.ElevationAt(last.Offset) >= last.Elevation + profElev) Then Continue For
                    Dim off As Double, elev As Double
                    If l.Attribute("cut") IsNot Nothing Then
                        Dim cut As Double = Val(CStr(l.Attribute("cut")))
                        Dim fill As Double = Val(CStr(l.Attribute("fill")))
                        If ground.ElevationAt(last.Offset) >= last.Elevation + profElev Then
                            ground.Intersect(last.Offset, last.Elevation + profElev, side, 1 / cut, off, elev)
                        Else
                            ground.Intersect(last.Offset, last.Elevation + profElev, side, -1 / fill, off, elev)
                        End If
                        elev = elev - profElev
                    Else
                        Dim w As Double = Val(CStr(l.Attribute("width")))
                        off = last.Offset + side * w
                        elev = last.Elevation + w * Val(CStr(l.Attribute("slope")))
                    End If
                    Dim p As New AppliedPoint(Split(CStr(l.Attribute("point")), ","), off, elev)
                    result.Add(New AppliedLink(Split(CStr(l.Attribute("codes")), ","), last, p))
                    last = p
                Next
            Next
            Return result
        End Function
    End Class

    Friend Class AppliedPoint
        Friend ReadOnly Codes() As String
        Friend ReadOnly Offset As Double
        Friend ReadOnly Elevation As Double
        Friend Sub New(ByVal codes() As String, ByVal offset As Double, ByVal elevation As Double)
            Me.Codes = codes
            Me.Offset = offset
            Me.Elevation = elevation
        End Sub
    End Class

    Friend Class AppliedLink
        Friend ReadOnly Codes() As String
        Friend ReadOnly StartPoint As AppliedPoint
        Friend ReadOnly EndPoint As AppliedPoint
        Friend Sub New(ByVal codes() As String, ByVal startPoint As AppliedPoint, ByVal endPoint As AppliedPoint)
            Me.Codes = codes
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub
    End Class

End Namespace

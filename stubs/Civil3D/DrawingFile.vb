' The Civil 3D stand-in's drawing file: plain XML read when the host opens a drawing (see
' stubs/Drawings/Sample.xml). It holds the drawing's name and settings, the alignments (start point,
' direction, station, increment, elements) with their profiles (PVIs), sites, and what later parts
' read (corridors, sample lines, blocks). Nothing derivable is written in it.
'
'   <Drawing name="Sample.dwg">
'     <Settings><Ambient feature="Drawing|Alignment|Profile"><Distance unit=".." precision=".." .../>...</Ambient></Settings>
'     <Alignment name=".." description=".." station="0" increment="20" easting=".." northing=".." azimuth="deg">
'       <Tangent length=".."/>  <Arc radius=".." length=".." turn="left|right"/>
'       <Spiral length=".." radius=".." turn=".." curvature="in|out"/>
'       <SCS spiralIn=".." radius=".." arc=".." spiralOut=".." turn=".."/>
'       <SC spiral=".." radius=".." arc=".." turn=".."/>   <CS radius=".." arc=".." spiral=".." turn=".."/>
'       (any element: entity="n", its place in Entities, which lists entities in the order they were drawn; default: file order)
'       <Profile name=".." type="FinishedGrade|ExistingGround"><PVI station=".." elevation=".." curve="length" curveIn="length before the PVI, asymmetric"/>...</Profile>
'     </Alignment>
'     <Site name=".."><Alignment .../></Site>
'   </Drawing>
Imports System.Globalization
Imports Autodesk.AECC.Interop.Land

Namespace Autodesk.AutoCAD.ApplicationServices

    Partial Public Class DrawingFile
        ''' <summary>The drawing's full path in the host's form (backslashes), beside the drawing file.</summary>
        Public ReadOnly FullName As String
        Public ReadOnly Root As XElement
        Friend ReadOnly Siteless As New List(Of AeccAlignment)
        Friend ReadOnly Sites As New List(Of AeccSite)
        ''' <summary>One line per object a tool added to the drawing, listed by the host.</summary>
        Public ReadOnly Added As New List(Of String)

        Private Sub New(ByVal path As String)
            Root = XDocument.Load(path).Root
            Dim dir As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(path))
            FullName = (dir & "\" & CStr(Root.Attribute("name"))).Replace("/", "\")
            For Each a As XElement In Root.Elements("Alignment")
                Siteless.Add(ReadAlignment(a))
            Next
            For Each s As XElement In Root.Elements("Site")
                Dim site As New AeccSite With {.Name = CStr(s.Attribute("name"))}
                For Each a As XElement In s.Elements("Alignment")
                    site.AlignmentList.Add(ReadAlignment(a))
                Next
                Sites.Add(site)
            Next
            ReadMore()
        End Sub

        ''' <summary>Reads what later parts of the stand-in need from the file (their own files).</summary>
        Partial Private Sub ReadMore()
        End Sub

        Public Shared Function Read(ByVal path As String) As DrawingFile
            Return New DrawingFile(path)
        End Function

        Friend Shared Function Num(ByVal e As XElement, ByVal name As String) As Double
            Dim a As XAttribute = e.Attribute(name)
            If a Is Nothing Then Throw New FormatException("drawing file: <" & e.Name.LocalName & "> has no " & name)
            Return Double.Parse(a.Value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The alignment of that name, siteless first, then by site.</summary>
        Friend Function FindAlignment(ByVal name As String) As AeccAlignment
            Dim l As New List(Of AeccAlignment)(Siteless)
            For Each s As AeccSite In Sites
                l.AddRange(s.AlignmentList)
            Next
            Return l.Find(Function(a) a.Name = name)
        End Function

        ''' <summary>
        ''' A setting's value: the feature's own (Settings/Ambient[@feature]/kind/@name), else the
        ''' drawing level's.
        ''' </summary>
        Friend Function Setting(ByVal feature As String, ByVal kind As String, ByVal name As String) As String
            For Each f As String In New String() {feature, "Drawing"}
                For Each amb As XElement In Root.Elements("Settings").Elements("Ambient")
                    If CStr(amb.Attribute("feature")) = f Then
                        Dim k As XElement = amb.Element(kind)
                        If k IsNot Nothing AndAlso k.Attribute(name) IsNot Nothing Then Return k.Attribute(name).Value
                    End If
                Next
            Next
            Throw New KeyNotFoundException("drawing file: no setting " & kind & "/" & name)
        End Function

        Private Function ReadAlignment(ByVal x As XElement) As AeccAlignment
            Dim al As New AeccAlignment With {
                .Name = CStr(x.Attribute("name")),
                .Description = If(CStr(x.Attribute("description")), ""),
                .StationIndexIncrement = Num(x, "increment"),
                .Drawing = Me}
            Dim g As New AlignmentGeometry(Num(x, "station"), New GeoPoint(Num(x, "easting"), Num(x, "northing"), Num(x, "azimuth") * Math.PI / 180))
            al.Geometry = g
            For Each e As XElement In x.Elements()
                Dim side As Double = If(CStr(e.Attribute("turn")) = "left", -1, 1)
                Dim el As New Element With {.Index = If(e.Attribute("entity") Is Nothing, g.Elements.Count, Num(e, "entity"))}
                Select Case e.Name.LocalName
                    Case "Tangent"
                        el.Type = AeccAlignmentEntityType.aeccTangent
                        el.Segs.Add(g.Add(SegKind.Line, Num(e, "length"), 0, 0))
                    Case "Arc"
                        el.Type = AeccAlignmentEntityType.aeccArc
                        el.Segs.Add(g.Add(SegKind.Arc, Num(e, "length"), side / Num(e, "radius"), side / Num(e, "radius")))
                    Case "Spiral"
                        el.Type = AeccAlignmentEntityType.aeccSpiral
                        Dim k As Double = side / Num(e, "radius")
                        If CStr(e.Attribute("curvature")) = "out" Then
                            el.Segs.Add(g.Add(SegKind.Spiral, Num(e, "length"), k, 0))
                        Else
                            el.Segs.Add(g.Add(SegKind.Spiral, Num(e, "length"), 0, k))
                        End If
                    Case "SCS"
                        el.Type = AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup
                        Dim k As Double = side / Num(e, "radius")
                        el.Segs.Add(g.Add(SegKind.Spiral, Num(e, "spiralIn"), 0, k))
                        el.Segs.Add(g.Add(SegKind.Arc, Num(e, "arc"), k, k))
                        el.Segs.Add(g.Add(SegKind.Spiral, Num(e, "spiralOut"), k, 0))
                    Case "SC"
                        el.Type = AeccAlignmentEntityType.aeccSpiralCurveGroup
                        Dim k As Double = side / Num(e, "radius")
                        el.Segs.Add(g.Add(SegKind.Spiral, Num(e, "spiral"), 0, k))
                        el.Segs.Add(g.Add(SegKind.Arc, Num(e, "arc"), k, k))
                    Case "CS"
                        el.Type = AeccAlignmentEntityType.aeccCurveSpiralGroup
                        Dim k As Double = side / Num(e, "radius")
                        el.Segs.Add(g.Add(SegKind.Arc, Num(e, "arc"), k, k))
                        el.Segs.Add(g.Add(SegKind.Spiral, Num(e, "spiral"), k, 0))
                    Case Else
                        Continue For
                End Select
                g.Elements.Add(el)
            Next
            For Each p As XElement In x.Elements("Profile")
                Dim pr As New AeccProfile With {
                    .Name = CStr(p.Attribute("name")),
                    .Description = If(CStr(p.Attribute("description")), ""),
                    .Type = CType([Enum].Parse(GetType(AeccProfileType), "aeccProfile" & CStr(p.Attribute("type"))), AeccProfileType),
                    .Alignment = al}
                For Each v As XElement In p.Elements("PVI")
                    Dim len As Double = If(v.Attribute("curve") Is Nothing, 0, Num(v, "curve"))
                    Dim pvi As AeccProfilePVI = If(len > 0, New AeccProfilePVICurve(Num(v, "station"), Num(v, "elevation"), len), New AeccProfilePVI(Num(v, "station"), Num(v, "elevation"), 0))
                    If v.Attribute("curveIn") IsNot Nothing Then pvi.CurveIn = Num(v, "curveIn")
                    pvi.Profile = pr
                    pvi.Index = pr.PVIList.Count
                    pr.PVIList.Add(pvi)
                Next
                al.ProfileList.Add(pr)
            Next
            Return al
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Partial Public Class DrawingFile
        ''' <summary>The drawing's COM document (Civil 3D's document is the AutoCAD one).</summary>
        Friend ComDocument As Autodesk.AECC.Interop.UiLand.AeccDocument
    End Class
End Namespace

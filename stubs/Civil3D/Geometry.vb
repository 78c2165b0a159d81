' Geometry of the Civil 3D stand-in's alignments: primitive segments (line, circular arc, clothoid)
' chained from a start point, direction and station; points at any station, entity properties and the
' geometry points Civil 3D reports. Azimuths are radians clockwise from north; a positive curvature
' turns right (clockwise).

Namespace Autodesk.AECC.Interop.Land

    Friend Structure GeoPoint
        Public E As Double
        Public N As Double
        Public Azimuth As Double
        Public Sub New(ByVal e As Double, ByVal n As Double, ByVal azimuth As Double)
            Me.E = e : Me.N = n : Me.Azimuth = azimuth
        End Sub
    End Structure

    Friend Enum SegKind
        Line
        Arc
        Spiral
    End Enum

    ''' <summary>A line, arc or clothoid: curvature goes linearly from K0 to K1 over its length.</summary>
    Friend Class Segment
        Public Kind As SegKind
        Public S0 As Double
        Public L As Double
        Public K0 As Double
        Public K1 As Double
        Public P0 As GeoPoint

        Public ReadOnly Property S1 As Double
            Get
                Return S0 + L
            End Get
        End Property

        Public ReadOnly Property EndPoint As GeoPoint
            Get
                Return PointAt(L)
            End Get
        End Property

        Public Function AzimuthAt(ByVal s As Double) As Double
            Return P0.Azimuth + K0 * s + (K1 - K0) * s * s / (2 * L)
        End Function

        ''' <summary>The point at distance s from the segment's start.</summary>
        Public Function PointAt(ByVal s As Double) As GeoPoint
            Dim a0 As Double = P0.Azimuth
            Select Case Kind
                Case SegKind.Line
                    Return New GeoPoint(P0.E + s * Math.Sin(a0), P0.N + s * Math.Cos(a0), a0)
                Case SegKind.Arc
                    Dim a As Double = a0 + K0 * s
                    Return New GeoPoint(P0.E + (Math.Cos(a0) - Math.Cos(a)) / K0, P0.N + (Math.Sin(a) - Math.Sin(a0)) / K0, a)
                Case Else
                    ' Clothoid: Simpson's rule on (sin, cos) of the azimuth.
                    Dim n As Integer = 400
                    Dim h As Double = s / n, se As Double = 0, sn As Double = 0
                    For i As Integer = 0 To n
                        Dim w As Double = If(i = 0 OrElse i = n, 1, If(i Mod 2 = 1, 4, 2))
                        Dim a As Double = AzimuthAt(i * h)
                        se += w * Math.Sin(a) : sn += w * Math.Cos(a)
                    Next
                    Return New GeoPoint(P0.E + se * h / 3, P0.N + sn * h / 3, AzimuthAt(s))
            End Select
        End Function

        ''' <summary>Centre of a circular arc.</summary>
        Public ReadOnly Property Center As GeoPoint
            Get
                Return New GeoPoint(P0.E + Math.Cos(P0.Azimuth) / K0, P0.N - Math.Sin(P0.Azimuth) / K0, 0)
            End Get
        End Property
    End Class

    Friend Module Geo
        Public Function NormalAzimuth(ByVal a As Double) As Double
            a = a Mod (2 * Math.PI)
            If a < 0 Then a += 2 * Math.PI
            Return a
        End Function

        ''' <summary>Where the line through a along a's azimuth meets the line through b along b's.</summary>
        Public Function Intersect(ByVal a As GeoPoint, ByVal b As GeoPoint) As GeoPoint
            Dim daE As Double = Math.Sin(a.Azimuth), daN As Double = Math.Cos(a.Azimuth)
            Dim dbE As Double = Math.Sin(b.Azimuth), dbN As Double = Math.Cos(b.Azimuth)
            Dim den As Double = daE * dbN - daN * dbE
            If Math.Abs(den) < 0.000000000001 Then Return b
            Dim t As Double = ((b.E - a.E) * dbN - (b.N - a.N) * dbE) / den
            Return New GeoPoint(a.E + t * daE, a.N + t * daN, b.Azimuth)
        End Function
    End Module

    ''' <summary>One element of the drawing file: its entity type, its segments and its place in Entities.</summary>
    Friend Class Element
        Public Type As AeccAlignmentEntityType
        Public Segs As New List(Of Segment)
        Public Index As Double
    End Class

    ''' <summary>An alignment's chain of elements from its start point, direction and station.</summary>
    Friend Class AlignmentGeometry
        Public ReadOnly Elements As New List(Of Element)
        Public ReadOnly Segs As New List(Of Segment)
        Public StartStation As Double
        Private _start As GeoPoint
        Private ReadOnly _parts As New Dictionary(Of Segment, AeccAlignmentEntity)

        Public Sub New(ByVal startStation As Double, ByVal start As GeoPoint)
            Me.StartStation = startStation
            _start = start
        End Sub

        Public ReadOnly Property EndStation As Double
            Get
                Return If(Segs.Count = 0, StartStation, Segs(Segs.Count - 1).S1)
            End Get
        End Property

        ''' <summary>Appends a segment after the last one (k0, k1 signed curvatures).</summary>
        Public Function Add(ByVal kind As SegKind, ByVal length As Double, ByVal k0 As Double, ByVal k1 As Double) As Segment
            Dim s As New Segment With {.Kind = kind, .L = length, .K0 = k0, .K1 = k1}
            If Segs.Count = 0 Then
                s.S0 = StartStation : s.P0 = _start
            Else
                Dim last As Segment = Segs(Segs.Count - 1)
                s.S0 = last.S1 : s.P0 = last.EndPoint
            End If
            Segs.Add(s)
            Return s
        End Function

        Public Function PointAt(ByVal station As Double) As GeoPoint
            For Each s As Segment In Segs
                If station <= s.S1 Then Return s.PointAt(Math.Max(0, station - s.S0))
            Next
            Dim l As Segment = Segs(Segs.Count - 1)
            Return l.PointAt(l.L)
        End Function

        Public Function MakeEntities() As List(Of AeccAlignmentEntity)
            Dim list As New List(Of AeccAlignmentEntity)
            For Each el As Element In Elements.OrderBy(Function(x) x.Index)
                list.Add(NewEntity(el.Type, el.Segs))
            Next
            Return list
        End Function

        Private Function NewEntity(ByVal type As AeccAlignmentEntityType, ByVal segs As List(Of Segment)) As AeccAlignmentEntity
            Dim e As AeccAlignmentEntity
            Select Case type
                Case AeccAlignmentEntityType.aeccTangent : e = New AeccAlignmentTangent()
                Case AeccAlignmentEntityType.aeccArc : e = New AeccAlignmentArc()
                Case AeccAlignmentEntityType.aeccSpiral : e = New AeccAlignmentSpiral()
                Case AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup : e = New AeccAlignmentSCSGroup()
                Case AeccAlignmentEntityType.aeccSpiralCurveGroup : e = New AeccAlignmentSCGroup()
                Case Else : e = New AeccAlignmentCSGroup()
            End Select
            e.Init(Me, segs)
            Return e
        End Function

        ''' <summary>The arc or spiral of a group as an entity of its own.</summary>
        Public Function Part(Of T As AeccAlignmentEntity)(ByVal seg As Segment) As T
            If Not _parts.ContainsKey(seg) Then
                _parts(seg) = NewEntity(If(seg.Kind = SegKind.Arc, AeccAlignmentEntityType.aeccArc, AeccAlignmentEntityType.aeccSpiral), New List(Of Segment) From {seg})
            End If
            Return CType(_parts(seg), T)
        End Function

        ''' <summary>The PI at the end of a tangent: its line meets the next tangent's line, or the alignment's end direction.</summary>
        Public Function PIAfter(ByVal tangent As Segment) As GeoPoint
            Dim i As Integer = Segs.IndexOf(tangent)
            If i = Segs.Count - 1 Then Return tangent.EndPoint
            For j As Integer = i + 1 To Segs.Count - 1
                If Segs(j).Kind = SegKind.Line Then Return Geo.Intersect(tangent.P0, Segs(j).P0)
            Next
            Return Geo.Intersect(tangent.P0, Segs(Segs.Count - 1).EndPoint)
        End Function

        ''' <summary>Geometry points in station order, with the type codes Civil 3D gives them.</summary>
        Public Function GeometryPoints() As List(Of AeccAlignmentStation)
            Dim pts As New List(Of AeccAlignmentStation)
            Dim p As GeoPoint = Segs(0).P0
            pts.Add(New AeccAlignmentStation(StartStation, p.E, p.N, 257))
            For i As Integer = 0 To Segs.Count - 2
                Dim a As Segment = Segs(i), b As Segment = Segs(i + 1)
                Dim code As Integer = JunctionCode(a, b)
                If code <> 0 Then
                    p = a.EndPoint
                    pts.Add(New AeccAlignmentStation(a.S1, p.E, p.N, code))
                End If
            Next
            Dim last As Segment = Segs(Segs.Count - 1)
            p = last.EndPoint
            pts.Add(New AeccAlignmentStation(last.S1, p.E, p.N, 258))
            ' The PI of each curve or curve group, at the station of its start plus the tangent
            ' distance to it: a lone arc gives a curve PI (277), spirals and groups a PI (276).
            For Each el As Element In Elements
                If el.Type <> AeccAlignmentEntityType.aeccTangent Then
                    Dim s0 As GeoPoint = el.Segs(0).P0
                    Dim pi As GeoPoint = Geo.Intersect(s0, el.Segs(el.Segs.Count - 1).EndPoint)
                    Dim t As Double = Math.Sqrt((pi.E - s0.E) ^ 2 + (pi.N - s0.N) ^ 2)
                    pts.Add(New AeccAlignmentStation(el.Segs(0).S0 + t, pi.E, pi.N, If(el.Type = AeccAlignmentEntityType.aeccArc, 277, 276)))
                End If
            Next
            ' Stable sort by station.
            Return pts.Select(Function(x, i) New With {x, i}).OrderBy(Function(y) y.x.Station).ThenBy(Function(y) y.i).Select(Function(y) y.x).ToList()
        End Function

        Private Shared Function JunctionCode(ByVal a As Segment, ByVal b As Segment) As Integer
            Select Case a.Kind
                Case SegKind.Line
                    If b.Kind = SegKind.Arc Then Return 260
                    If b.Kind = SegKind.Spiral Then Return 264
                Case SegKind.Arc
                    If b.Kind = SegKind.Line Then Return 261
                    If b.Kind = SegKind.Spiral Then Return 272
                    If b.Kind = SegKind.Arc Then Return If(Math.Sign(a.K1) = Math.Sign(b.K0), 262, 263)
                Case SegKind.Spiral
                    If b.Kind = SegKind.Line Then Return 265
                    If b.Kind = SegKind.Arc Then Return 273
            End Select
            Return 0
        End Function

        ''' <summary>"whole+remainder" station text; whole stations of the increment, remainder padded to the increment's digits.</summary>
        Public Shared Function StationString(ByVal station As Double, ByVal increment As Double, ByVal precision As Integer) As String
            Dim r As Double = Math.Round(station, precision)
            Dim whole As Double = Math.Floor(r / increment + 0.000000001)
            Dim rest As Double = Math.Round(r - whole * increment, precision)
            Dim digits As Integer = Math.Max(1, CStr(CLng(Math.Ceiling(increment)) - 1).Length)
            Dim fmt As String = New String("0"c, digits) & If(precision > 0, "." & New String("0"c, precision), "")
            Return CLng(whole).ToString(Globalization.CultureInfo.InvariantCulture) & "+" & rest.ToString(fmt, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace

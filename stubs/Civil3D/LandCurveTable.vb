' Stand-in for Civil 3D's Land COM API (Autodesk.AECC.Interop.Land), the members 002's reports name:
' the geometry point type names, a spiral's tabled values (X, Y, long and short tangent), an arc's
' deflection between the tangents around it, the roadway database of a drawing's database and its
' section settings. Every value is computed from the alignment's segments (Geometry.vb).

Namespace Autodesk.AECC.Interop.Land

    ''' <summary>Geometry point codes under their names (the numbers GetStations gives, see Geometry.vb).</summary>
    Public Enum AeccGeometryPointType
        aeccPC = 260
        aeccPT = 261
        aeccPCC = 262
        aeccPCR = 263
        aeccTE = 264
        aeccET = 265
        aeccCE = 272
        aeccEC = 273
        ''' <summary>The PI of a lone arc, the point 003 prints as PI.</summary>
        aeccPI = 277
    End Enum

    Partial Public Class AeccAlignmentSpiral
        ''' <summary>
        ''' The curved end in the frame of the tangent end (the end of smaller curvature): X along
        ''' the tangent's direction, Y square to it, both positive.
        ''' </summary>
        Private Sub LocalEnd(ByRef x As Double, ByRef y As Double)
            Dim s As Segment = Segs(0)
            Dim o As GeoPoint = s.P0, c As GeoPoint = s.EndPoint
            If Math.Abs(s.K0) > Math.Abs(s.K1) Then
                o = s.EndPoint : c = s.P0
            End If
            Dim dE As Double = c.E - o.E, dN As Double = c.N - o.N
            x = Math.Abs(dE * Math.Sin(o.Azimuth) + dN * Math.Cos(o.Azimuth))
            y = Math.Abs(dE * Math.Cos(o.Azimuth) - dN * Math.Sin(o.Azimuth))
        End Sub

        Public ReadOnly Property TotalX As Double
            Get
                Dim x As Double, y As Double
                LocalEnd(x, y)
                Return x
            End Get
        End Property

        Public ReadOnly Property TotalY As Double
            Get
                Dim x As Double, y As Double
                LocalEnd(x, y)
                Return y
            End Get
        End Property

        ''' <summary>From the tangent end to the spiral's PI: X - Y / tan(Delta).</summary>
        Public ReadOnly Property LongTangent As Double
            Get
                Dim x As Double, y As Double
                LocalEnd(x, y)
                Return x - y / Math.Tan(Delta)
            End Get
        End Property

        ''' <summary>From the spiral's PI to the curved end: Y / sin(Delta).</summary>
        Public ReadOnly Property ShortTangent As Double
            Get
                Dim x As Double, y As Double
                LocalEnd(x, y)
                Return y / Math.Sin(Delta)
            End Get
        End Property
    End Class

    Partial Public Class AeccAlignmentArc
        ''' <summary>
        ''' Turn between the tangents around the curve: the arc's own Delta plus that of the spirals
        ''' joined to its ends, radians, positive. A lone arc deflects by its Delta.
        ''' </summary>
        Public ReadOnly Property DeflectedAngle As Double
            Get
                Dim i As Integer = Owner.Segs.IndexOf(Segs(0))
                Dim j As Integer = i
                While i > 0 AndAlso Owner.Segs(i - 1).Kind = SegKind.Spiral
                    i -= 1
                End While
                While j < Owner.Segs.Count - 1 AndAlso Owner.Segs(j + 1).Kind = SegKind.Spiral
                    j += 1
                End While
                Return Math.Abs(Owner.Segs(j).EndPoint.Azimuth - Owner.Segs(i).P0.Azimuth)
            End Get
        End Property
    End Class

    Partial Public Class AeccDatabase
        ''' <summary>The same drawing's roadway database.</summary>
        Public ReadOnly Property AeccRoadDb As Autodesk.AECC.Interop.Roadway.AeccRoadwayDatabase
            Get
                Return New Autodesk.AECC.Interop.Roadway.AeccRoadwayDatabase(Drawing)
            End Get
        End Property
    End Class

    Partial Public Class AeccSettingsRoot
        ''' <summary>Section settings; values the drawing file does not set for sections come from the drawing level.</summary>
        Public ReadOnly Property SectionSettings As AeccSettingsFeature
            Get
                Return New AeccSettingsFeature(_drawing, "Section")
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Roadway

    ''' <summary>Declared by 002's Nota de Serviço drawing job, not used.</summary>
    Public Class AeccBandSectionDataStyle
    End Class

End Namespace

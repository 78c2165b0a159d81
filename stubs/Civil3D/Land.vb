' Stand-in for Civil 3D's Land COM API (Autodesk.AECC.Interop.Land): database, sites, alignments with
' their entities and geometry points, profiles, ambient settings and the enums the plug-ins compare.
' Every value is read from the drawing file or computed from it (Geometry.vb).

Namespace Autodesk.AECC.Interop.Land

    Public Enum AeccAlignmentEntityType
        aeccTangent = 1
        aeccArc = 2
        aeccSpiral = 3
        aeccSpiralCurveSpiralGroup = 4
        aeccSpiralCurveGroup = 5
        aeccCurveSpiralGroup = 6
    End Enum

    Public Enum AeccStationType
        aeccGeometryPoint = 0
        aeccEquation = 1
        aeccStationTypeAll = 2
        aeccStationCurrent = 3
    End Enum

    Public Enum AeccAlignmentReturnValue
        aeccPointOnAlignment = 0
        eOk = 0
        aeccPointNotOnAlignment = 1
    End Enum

    ''' <summary>
    ''' Kinds of profile; names meaning the same kind share a value. Both Vertical por Estaca forms
    ''' list the ground profiles as aeccProfileSurfaceExisting.
    ''' </summary>
    Public Enum AeccProfileType
        aeccProfileExistingGround = 2
        aeccProfileFinishedGrade = 1
        aeccProfileProfFG = 1
        aeccProfileSurfaceExisting = 2
        aeccProfileFG = 1
        aeccProfileTypeExistingGround = 2
        aeccProfileTypeFinishedGrade = 1
    End Enum

    ''' <summary>Length units of the distance, coordinate and elevation settings.</summary>
    Public Enum AeccCoordinateUnitType
        aeccCoordinateUnitMeter = 1
        aeccCoordinateUnitFoot = 3
        aeccDistUnitTypeMeters = 1
        aeccDistUnitTypeFeet = 3
    End Enum

    Public Enum AeccAngleUnitType
        aeccAngleUnitRadian = 0
        aeccAngleUnitDegree = 1
        aeccAngleUnitGrad = 2
    End Enum

    Public Enum AeccRoundingType
        aeccRoundingNormal = 1
        aeccRoundingUp = 2
        aeccRoundingTruncate = 3
    End Enum

    Public Enum AeccFormatType
        aeccFormatDecimal = 1
        aeccFormatDecimalDegreeMinuteSecond = 2
        aeccFormatDegreeMinuteSecond = 3
        aeccFormatDegreeMinuteSecondSpaced = 4
    End Enum

    Public Enum AeccSignType
        aeccSignNegative = 1
        aeccSignPositiveNegative = 2
        aeccSignBracketNegative = 3
    End Enum

    Public Enum AeccDirectionType
        aeccDirectionBearing = 0
        aeccDirectionNorthAzimuth = 1
        aeccDirectionSouthAzimuth = 2
    End Enum

    Public Enum AeccCapitalizationType
        aeccCapitalizationPreserve = 0
        aeccCapitalizationUpperCase = 1
        aeccCapitalizationLowerCase = 2
    End Enum

    Public Enum AeccMeasurementType
        aeccMeasurementAngle = 0
        aeccMeasurementDirection = 1
    End Enum

    Public Enum AeccBearingQuadrantType
        aeccBearingQuadrantNumeric = 0
        aeccBearingQuadrantLetters = 1
    End Enum

    Public Enum AeccGradeSlopeFormatType
        aeccGradeSlopeFormatPercent = 1
        aeccGradeSlopeFormatDecimal = 2
    End Enum

    ' ---------------------------------------------------------------- document and database

    ''' <summary>The Civil 3D side of a drawing's database.</summary>
    Partial Public Class AeccDatabase
        Inherits Autodesk.AutoCAD.Interop.AcadDatabase
        Private _sites As AeccSites
        Private _settings As AeccSettingsRoot

        Friend Sub New(ByVal drawing As Autodesk.AutoCAD.ApplicationServices.DrawingFile)
            MyBase.New(drawing)
        End Sub

        Public ReadOnly Property Sites As AeccSites
            Get
                If _sites Is Nothing Then _sites = New AeccSites(Drawing.Sites)
                Return _sites
            End Get
        End Property

        Public ReadOnly Property Settings As AeccSettingsRoot
            Get
                If _settings Is Nothing Then _settings = New AeccSettingsRoot(Drawing)
                Return _settings
            End Get
        End Property
    End Class

    ''' <summary>Read-only collection base of the Land objects: Count, Item(index or name), For Each.</summary>
    Public MustInherit Class AeccCollection(Of T)
        Implements IEnumerable
        Friend ReadOnly Items As IList(Of T)

        Friend Sub New(ByVal items As IList(Of T))
            Me.Items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Object) As T
            Get
                If TypeOf index Is String Then
                    For Each o As T In Items
                        If CallByName(o, "Name", CallType.Get) = CStr(index) Then Return o
                    Next
                    Throw New ArgumentException("no item named " & CStr(index))
                End If
                Return Items(CInt(index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class AeccSites
        Inherits AeccCollection(Of AeccSite)
        Friend Sub New(ByVal items As IList(Of AeccSite))
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class AeccSite
        Public Property Name As String
        Public Property Description As String = ""
        Friend ReadOnly AlignmentList As New List(Of AeccAlignment)

        Public ReadOnly Property Alignments As AeccAlignments
            Get
                Return New AeccAlignments(AlignmentList)
            End Get
        End Property
    End Class

    Public Class AeccAlignments
        Inherits AeccCollection(Of AeccAlignment)
        Friend Sub New(ByVal items As IList(Of AeccAlignment))
            MyBase.New(items)
        End Sub
    End Class

    Public Class AeccAlignmentsSiteless
        Inherits AeccCollection(Of AeccAlignment)
        Friend Sub New(ByVal items As IList(Of AeccAlignment))
            MyBase.New(items)
        End Sub
    End Class

    ' ---------------------------------------------------------------- alignments

    Partial Public Class AeccAlignment
        Public Property Name As String
        Public Property Description As String = ""
        Public Property StationIndexIncrement As Double
        Friend Geometry As AlignmentGeometry
        Friend Drawing As Autodesk.AutoCAD.ApplicationServices.DrawingFile
        Friend ReadOnly ProfileList As New List(Of AeccProfile)
        Private _entities As AeccAlignmentEntities

        Public ReadOnly Property StartingStation As Double
            Get
                Return Geometry.StartStation
            End Get
        End Property

        Public ReadOnly Property EndingStation As Double
            Get
                Return Geometry.EndStation
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Geometry.EndStation - Geometry.StartStation
            End Get
        End Property

        Public ReadOnly Property Entities As AeccAlignmentEntities
            Get
                If _entities Is Nothing Then _entities = New AeccAlignmentEntities(Geometry.MakeEntities())
                Return _entities
            End Get
        End Property

        Public ReadOnly Property Profiles As AeccProfiles
            Get
                Return New AeccProfiles(ProfileList)
            End Get
        End Property

        ''' <summary>
        ''' Easting and northing of the point at the station, offset to the right (negative: left).
        ''' elevation is 0: an alignment is flat.
        ''' </summary>
        Public Function PointLocationEx(ByVal Station As Double, ByVal Offset As Double, ByVal Tolerance As Double,
                                        ByRef Easting As Double, ByRef Northing As Double, ByRef Elevation As Double) As AeccAlignmentReturnValue
            If Station < Geometry.StartStation - Tolerance - 0.000001 OrElse Station > Geometry.EndStation + Tolerance + 0.000001 Then
                Return AeccAlignmentReturnValue.aeccPointNotOnAlignment
            End If
            Dim p As GeoPoint = Geometry.PointAt(Station)
            Easting = p.E + Offset * Math.Cos(p.Azimuth)
            Northing = p.N - Offset * Math.Sin(p.Azimuth)
            Elevation = 0
            Return AeccAlignmentReturnValue.aeccPointOnAlignment
        End Function

        ''' <summary>The geometry points (start, end, PC, PT, TS, ..., PIs) in station order.</summary>
        Public Function GetStations(Optional ByVal StationType As AeccStationType = AeccStationType.aeccGeometryPoint,
                                    Optional ByVal MajorInterval As Double = 0, Optional ByVal MinorInterval As Double = 0) As AeccAlignmentStations
            ' This stub ignores StationType, MajorInterval and MinorInterval and always returns
            ' only the geometry points, each typed aeccGeometryPoint. Civil 3D instead returns the
            ' stations of the requested type, at the given major and minor intervals.
            Return New AeccAlignmentStations(Geometry.GeometryPoints())
        End Function

        ''' <summary>Station text "whole+remainder", whole stations of StationIndexIncrement.</summary>
        Public Function GetStationStringWithEquations(ByVal Station As Double) As String
            ' This stub passes the formatter only the station, StationIndexIncrement and the
            ' drawing's station precision, so no station equation of the alignment enters the
            ' text. Civil 3D's string takes the alignment's station equations into account.
            Return AlignmentGeometry.StationString(Station, StationIndexIncrement, CInt(Drawing.Setting("Alignment", "Station", "precision")))
        End Function
    End Class

    Public Class AeccAlignmentStations
        Inherits AeccCollection(Of AeccAlignmentStation)
        Friend Sub New(ByVal items As IList(Of AeccAlignmentStation))
            MyBase.New(items)
        End Sub
    End Class

    Public Class AeccAlignmentStation
        Public ReadOnly Property Station As Double
        Public ReadOnly Property Easting As Double
        Public ReadOnly Property Northing As Double
        ''' <summary>257 start, 258 end, 260 PC, 261 PT, 262 PCC, 263 PCR, 264 TS, 265 ST, 272 CS, 273 SC, 276 PI, 277 curve PI.</summary>
        Public ReadOnly Property GeometryPointType As Integer
        Public ReadOnly Property Type As AeccStationType = AeccStationType.aeccGeometryPoint

        Friend Sub New(ByVal station As Double, ByVal easting As Double, ByVal northing As Double, ByVal pointType As Integer)
            Me.Station = station
            Me.Easting = easting
            Me.Northing = northing
            Me.GeometryPointType = pointType
        End Sub
    End Class

    Public Class AeccAlignmentEntities
        Inherits AeccCollection(Of AeccAlignmentEntity)
        Friend Sub New(ByVal items As IList(Of AeccAlignmentEntity))
            MyBase.New(items)
        End Sub
    End Class

    ''' <summary>One alignment entity: a run of primitive segments (line, arc, clothoid).</summary>
    Public MustInherit Class AeccAlignmentEntity
        Friend Segs As List(Of Segment)
        Friend Owner As AlignmentGeometry

        Friend Sub Init(ByVal owner As AlignmentGeometry, ByVal segs As List(Of Segment))
            Me.Owner = owner
            Me.Segs = segs
        End Sub

        Public MustOverride ReadOnly Property Type As AeccAlignmentEntityType

        Public ReadOnly Property StartingStation As Double
            Get
                Return Segs(0).S0
            End Get
        End Property
        Public ReadOnly Property EndingStation As Double
            Get
                Return Segs(Segs.Count - 1).S1
            End Get
        End Property
        Public ReadOnly Property Length As Double
            Get
                Return EndingStation - StartingStation
            End Get
        End Property
        Public ReadOnly Property StartEasting As Double
            Get
                Return Segs(0).P0.E
            End Get
        End Property
        Public ReadOnly Property StartNorthing As Double
            Get
                Return Segs(0).P0.N
            End Get
        End Property
        Public ReadOnly Property EndEasting As Double
            Get
                Return Segs(Segs.Count - 1).EndPoint.E
            End Get
        End Property
        Public ReadOnly Property EndNorthing As Double
            Get
                Return Segs(Segs.Count - 1).EndPoint.N
            End Get
        End Property
        ''' <summary>Azimuth at the start, radians clockwise from north.</summary>
        Public ReadOnly Property StartDirection As Double
            Get
                Return Geo.NormalAzimuth(Segs(0).P0.Azimuth)
            End Get
        End Property
        Public ReadOnly Property EndDirection As Double
            Get
                Return Geo.NormalAzimuth(Segs(Segs.Count - 1).EndPoint.Azimuth)
            End Get
        End Property
        ''' <summary>Total turn of the entity, radians, positive.</summary>
        Public ReadOnly Property Delta As Double
            Get
                Return Math.Abs(Segs(Segs.Count - 1).EndPoint.Azimuth - Segs(0).P0.Azimuth)
            End Get
        End Property
        ''' <summary>Intersection of the tangent lines at the entity's start and end.</summary>
        Public ReadOnly Property PIEasting As Double
            Get
                Return PIPoint().E
            End Get
        End Property
        Public ReadOnly Property PINorthing As Double
            Get
                Return PIPoint().N
            End Get
        End Property

        Friend Overridable Function PIPoint() As GeoPoint
            Return Geo.Intersect(Segs(0).P0, Segs(Segs.Count - 1).EndPoint)
        End Function
    End Class

    Public Class AeccAlignmentTangent
        Inherits AeccAlignmentEntity
        Public Overrides ReadOnly Property Type As AeccAlignmentEntityType
            Get
                Return AeccAlignmentEntityType.aeccTangent
            End Get
        End Property
        Public ReadOnly Property Direction As Double
            Get
                Return StartDirection
            End Get
        End Property
        ''' <summary>The PI at the tangent's end: where its line meets the next tangent's line (or the end direction of the alignment).</summary>
        Friend Overrides Function PIPoint() As GeoPoint
            Return Owner.PIAfter(Segs(0))
        End Function
    End Class

    Public Class AeccAlignmentArc
        Inherits AeccAlignmentEntity
        Public Overrides ReadOnly Property Type As AeccAlignmentEntityType
            Get
                Return AeccAlignmentEntityType.aeccArc
            End Get
        End Property
        Public ReadOnly Property Radius As Double
            Get
                Return 1 / Math.Abs(Segs(0).K0)
            End Get
        End Property
        Public ReadOnly Property CenterEasting As Double
            Get
                Return Segs(0).Center.E
            End Get
        End Property
        Public ReadOnly Property CenterNorthing As Double
            Get
                Return Segs(0).Center.N
            End Get
        End Property
        ''' <summary>Tangent length from the arc's start to its PI: R tan(Delta/2).</summary>
        Public ReadOnly Property ExternalTangent As Double
            Get
                Return Radius * Math.Tan(Delta / 2)
            End Get
        End Property
    End Class

    Public Class AeccAlignmentSpiral
        Inherits AeccAlignmentEntity
        Public Overrides ReadOnly Property Type As AeccAlignmentEntityType
            Get
                Return AeccAlignmentEntityType.aeccSpiral
            End Get
        End Property
        ''' <summary>Clothoid parameter: A² = R·L, R the radius at the curved end.</summary>
        Public ReadOnly Property A As Double
            Get
                Return Math.Sqrt(Length / Math.Max(Math.Abs(Segs(0).K0), Math.Abs(Segs(0).K1)))
            End Get
        End Property
        ''' <summary>The spiral's PI: where the tangents at its two ends meet.</summary>
        Public ReadOnly Property SPIEasting As Double
            Get
                Return PIPoint().E
            End Get
        End Property
        Public ReadOnly Property SPINorthing As Double
            Get
                Return PIPoint().N
            End Get
        End Property
    End Class

    ''' <summary>Spiral in, arc, spiral out.</summary>
    Public Class AeccAlignmentSCSGroup
        Inherits AeccAlignmentEntity
        Public Overrides ReadOnly Property Type As AeccAlignmentEntityType
            Get
                Return AeccAlignmentEntityType.aeccSpiralCurveSpiralGroup
            End Get
        End Property
        Public ReadOnly Property SpiralIn As AeccAlignmentSpiral
            Get
                Return Owner.Part(Of AeccAlignmentSpiral)(Segs(0))
            End Get
        End Property
        Public ReadOnly Property Arc As AeccAlignmentArc
            Get
                Return Owner.Part(Of AeccAlignmentArc)(Segs(1))
            End Get
        End Property
        Public ReadOnly Property SpiralOut As AeccAlignmentSpiral
            Get
                Return Owner.Part(Of AeccAlignmentSpiral)(Segs(2))
            End Get
        End Property
    End Class

    ''' <summary>Spiral in, then arc.</summary>
    Public Class AeccAlignmentSCGroup
        Inherits AeccAlignmentEntity
        Public Overrides ReadOnly Property Type As AeccAlignmentEntityType
            Get
                Return AeccAlignmentEntityType.aeccSpiralCurveGroup
            End Get
        End Property
        Public ReadOnly Property SpiralIn As AeccAlignmentSpiral
            Get
                Return Owner.Part(Of AeccAlignmentSpiral)(Segs(0))
            End Get
        End Property
        Public ReadOnly Property ArcOut As AeccAlignmentArc
            Get
                Return Owner.Part(Of AeccAlignmentArc)(Segs(1))
            End Get
        End Property
    End Class

    ''' <summary>Arc, then spiral out.</summary>
    Public Class AeccAlignmentCSGroup
        Inherits AeccAlignmentEntity
        Public Overrides ReadOnly Property Type As AeccAlignmentEntityType
            Get
                Return AeccAlignmentEntityType.aeccCurveSpiralGroup
            End Get
        End Property
        Public ReadOnly Property ArcIn As AeccAlignmentArc
            Get
                Return Owner.Part(Of AeccAlignmentArc)(Segs(0))
            End Get
        End Property
        Public ReadOnly Property SpiralOut As AeccAlignmentSpiral
            Get
                Return Owner.Part(Of AeccAlignmentSpiral)(Segs(1))
            End Get
        End Property
    End Class

    ' Declared by the alignment dialogs, not used.
    Public Class AeccHorizontalBase
    End Class
    Public Class AeccHorizontalBaseLine
    End Class
    Public Class AeccVerticalBase
    End Class
    Public Class AeccVerticalBaseLine
    End Class

    ' ---------------------------------------------------------------- profiles

    Public Class AeccProfiles
        Inherits AeccCollection(Of AeccProfile)
        Friend Sub New(ByVal items As IList(Of AeccProfile))
            MyBase.New(items)
        End Sub
    End Class

    ''' <summary>A profile along an alignment: PVIs joined by grades, with parabolic vertical curves (symmetric, or asymmetric as two parabolas meeting under the PVI).</summary>
    Partial Public Class AeccProfile
        Public Property Name As String
        Public Property Description As String = ""
        Public Property Type As AeccProfileType
        Public Property Alignment As AeccAlignment
        Friend ReadOnly PVIList As New List(Of AeccProfilePVI)

        Public ReadOnly Property StartingStation As Double
            Get
                Return PVIList(0).Station
            End Get
        End Property
        Public ReadOnly Property EndingStation As Double
            Get
                Return PVIList(PVIList.Count - 1).Station
            End Get
        End Property

        Public ReadOnly Property PVIs As AeccProfilePVIs
            Get
                Return New AeccProfilePVIs(PVIList)
            End Get
        End Property

        ''' <summary>Elevation at a station: on the grade lines, or on the parabola inside a vertical curve.</summary>
        Public Function ElevationAt(ByVal Station As Double) As Double
            If Station < StartingStation - 0.000001 OrElse Station > EndingStation + 0.000001 Then
                Throw New ArgumentException("station " & Station & " is outside profile " & Name)
            End If
            For i As Integer = 1 To PVIList.Count - 2
                Dim v As AeccProfilePVI = PVIList(i)
                Dim L1 As Double = v.CurveIn, L2 As Double = v.CurveLength - v.CurveIn
                If v.CurveLength > 0 AndAlso Station >= v.Station - L1 AndAlso Station <= v.Station + L2 Then
                    Dim g1 As Double = v.GradeIn, g2 As Double = v.GradeOut
                    ' Grade where the two parabolas meet, under the PVI; (g1 + g2) / 2 when L1 = L2.
                    Dim gm As Double = (g1 * L1 + g2 * L2) / v.CurveLength
                    Dim yBVC As Double = v.Elevation - g1 * L1
                    If Station <= v.Station Then
                        Dim x As Double = Station - (v.Station - L1)
                        Return yBVC + g1 * x + (gm - g1) * x * x / (2 * L1)
                    End If
                    Dim x2 As Double = Station - v.Station
                    Return yBVC + (g1 + gm) / 2 * L1 + gm * x2 + (g2 - gm) * x2 * x2 / (2 * L2)
                End If
            Next
            For i As Integer = 0 To PVIList.Count - 2
                If Station <= PVIList(i + 1).Station OrElse i = PVIList.Count - 2 Then
                    Return PVIList(i).Elevation + PVIList(i).GradeOut * (Station - PVIList(i).Station)
                End If
            Next
            Return PVIList(0).Elevation
        End Function
    End Class

    Public Class AeccProfilePVIs
        Inherits AeccCollection(Of AeccProfilePVI)
        Friend Sub New(ByVal items As IList(Of AeccProfilePVI))
            MyBase.New(items)
        End Sub
    End Class

    ''' <summary>A PVI; a PVI with a vertical curve is an AeccProfilePVICurve.</summary>
    Partial Public Class AeccProfilePVI
        Friend Profile As AeccProfile
        Friend Index As Integer
        Public ReadOnly Property Station As Double
        Public ReadOnly Property Elevation As Double
        Friend ReadOnly CurveLength As Double
        ''' <summary>Length of the curve before the PVI (L1); half the curve unless the drawing gives it.</summary>
        Friend CurveIn As Double

        Friend Sub New(ByVal station As Double, ByVal elevation As Double, ByVal curveLength As Double)
            Me.Station = station
            Me.Elevation = elevation
            Me.CurveLength = curveLength
            Me.CurveIn = curveLength / 2
        End Sub

        ''' <summary>Grade (rise over run) of the tangent arriving at this PVI; 0 at the first.</summary>
        Public ReadOnly Property GradeIn As Double
            Get
                If Index = 0 Then Return 0
                Dim p As AeccProfilePVI = Profile.PVIList(Index - 1)
                Return (Elevation - p.Elevation) / (Station - p.Station)
            End Get
        End Property

        Public ReadOnly Property GradeOut As Double
            Get
                If Index = Profile.PVIList.Count - 1 Then Return 0
                Dim n As AeccProfilePVI = Profile.PVIList(Index + 1)
                Return (n.Elevation - Elevation) / (n.Station - Station)
            End Get
        End Property
    End Class

    Partial Public Class AeccProfilePVICurve
        Inherits AeccProfilePVI
        Friend Sub New(ByVal station As Double, ByVal elevation As Double, ByVal curveLength As Double)
            MyBase.New(station, elevation, curveLength)
        End Sub

        Public ReadOnly Property Length As Double
            Get
                Return CurveLength
            End Get
        End Property
        Public ReadOnly Property BeginStation As Double
            Get
                Return Station - CurveIn
            End Get
        End Property
        Public ReadOnly Property EndStation As Double
            Get
                Return Station + CurveLength - CurveIn
            End Get
        End Property
    End Class

End Namespace

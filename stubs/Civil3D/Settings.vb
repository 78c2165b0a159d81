' Stand-in for Civil 3D's ambient settings (Autodesk.AECC.Interop.Land): drawing level and feature
' level (alignment, profile). Each property's .Value is read from the drawing file's <Settings>; a
' feature that does not set a value takes the drawing level's, as Civil 3D's settings inherit.
Imports Autodesk.AutoCAD.ApplicationServices

Namespace Autodesk.AECC.Interop.Land

    Public Class AeccSettingsRoot
        Private ReadOnly _drawing As DrawingFile
        Friend Sub New(ByVal drawing As DrawingFile)
            _drawing = drawing
        End Sub
        Public ReadOnly Property DrawingSettings As AeccSettingsFeature
            Get
                Return New AeccSettingsFeature(_drawing, "Drawing")
            End Get
        End Property
        Public ReadOnly Property AlignmentSettings As AeccSettingsFeature
            Get
                Return New AeccSettingsFeature(_drawing, "Alignment")
            End Get
        End Property
        Public ReadOnly Property ProfileSettings As AeccSettingsFeature
            Get
                Return New AeccSettingsFeature(_drawing, "Profile")
            End Get
        End Property
    End Class

    Public Class AeccSettingsFeature
        Friend ReadOnly Drawing As DrawingFile
        Friend ReadOnly Feature As String
        Friend Sub New(ByVal drawing As DrawingFile, ByVal feature As String)
            Me.Drawing = drawing
            Me.Feature = feature
        End Sub
        Public ReadOnly Property AmbientSettings As AeccSettingsAmbient
            Get
                Return New AeccSettingsAmbient(Me)
            End Get
        End Property
    End Class

    Public Class AeccSettingsAmbient
        Private ReadOnly _f As AeccSettingsFeature
        Friend Sub New(ByVal f As AeccSettingsFeature)
            _f = f
        End Sub
        Public ReadOnly Property DistanceSettings As AeccSettingsDistance
            Get
                Return New AeccSettingsDistance(_f, "Distance")
            End Get
        End Property
        Public ReadOnly Property CoordinateSettings As AeccSettingsCoordinate
            Get
                Return New AeccSettingsCoordinate(_f, "Coordinate")
            End Get
        End Property
        Public ReadOnly Property ElevationSettings As AeccSettingsElevation
            Get
                Return New AeccSettingsElevation(_f, "Elevation")
            End Get
        End Property
        Public ReadOnly Property StationSettings As AeccSettingsStation
            Get
                Return New AeccSettingsStation(_f, "Station")
            End Get
        End Property
        Public ReadOnly Property DirectionSettings As AeccSettingsDirection
            Get
                Return New AeccSettingsDirection(_f, "Direction")
            End Get
        End Property
        Public ReadOnly Property AngleSettings As AeccSettingsAngle
            Get
                Return New AeccSettingsAngle(_f, "Angle")
            End Get
        End Property
        Public ReadOnly Property GradeSlopeSettings As AeccSettingsGradeSlope
            Get
                Return New AeccSettingsGradeSlope(_f, "GradeSlope")
            End Get
        End Property
    End Class

    ''' <summary>One setting; Value is the drawing file's number as the setting's type.</summary>
    Public Class AeccSettingsProperty(Of T)
        Private ReadOnly _f As AeccSettingsFeature
        Private ReadOnly _kind As String, _name As String
        Friend Sub New(ByVal f As AeccSettingsFeature, ByVal kind As String, ByVal name As String)
            _f = f : _kind = kind : _name = name
        End Sub
        ''' <summary>
        ''' Value has only a getter in this stub, unlike Civil 3D's settings properties, whose Value
        ''' can also be assigned to change the drawing's setting.
        ''' </summary>
        Public ReadOnly Property Value As T
            Get
                Dim v As String = _f.Drawing.Setting(_f.Feature, _kind, _name)
                If GetType(T).IsEnum Then Return CType([Enum].ToObject(GetType(T), CInt(v)), T)
                Return CType(CObj(CInt(v)), T)
            End Get
        End Property
    End Class

    ''' <summary>Unit, precision, rounding and sign: the members every value kind has.</summary>
    Public MustInherit Class AeccSettingsValueKind(Of TUnit)
        Friend ReadOnly F As AeccSettingsFeature
        Friend ReadOnly Kind As String
        Friend Sub New(ByVal f As AeccSettingsFeature, ByVal kind As String)
            Me.F = f : Me.Kind = kind
        End Sub
        Public ReadOnly Property Unit As AeccSettingsProperty(Of TUnit)
            Get
                Return New AeccSettingsProperty(Of TUnit)(F, Kind, "unit")
            End Get
        End Property
        Public ReadOnly Property Precision As AeccSettingsProperty(Of Integer)
            Get
                Return New AeccSettingsProperty(Of Integer)(F, Kind, "precision")
            End Get
        End Property
        Public ReadOnly Property Rounding As AeccSettingsProperty(Of AeccRoundingType)
            Get
                Return New AeccSettingsProperty(Of AeccRoundingType)(F, Kind, "rounding")
            End Get
        End Property
        Public ReadOnly Property Sign As AeccSettingsProperty(Of AeccSignType)
            Get
                Return New AeccSettingsProperty(Of AeccSignType)(F, Kind, "sign")
            End Get
        End Property
    End Class

    Public Class AeccSettingsDistance
        Inherits AeccSettingsValueKind(Of AeccCoordinateUnitType)
        Friend Sub New(ByVal f As AeccSettingsFeature, ByVal kind As String)
            MyBase.New(f, kind)
        End Sub
    End Class

    Public Class AeccSettingsCoordinate
        Inherits AeccSettingsValueKind(Of AeccCoordinateUnitType)
        Friend Sub New(ByVal f As AeccSettingsFeature, ByVal kind As String)
            MyBase.New(f, kind)
        End Sub
    End Class

    Public Class AeccSettingsElevation
        Inherits AeccSettingsValueKind(Of AeccCoordinateUnitType)
        Friend Sub New(ByVal f As AeccSettingsFeature, ByVal kind As String)
            MyBase.New(f, kind)
        End Sub
    End Class

    Public Class AeccSettingsStation
        Inherits AeccSettingsValueKind(Of AeccCoordinateUnitType)
        Friend Sub New(ByVal f As AeccSettingsFeature, ByVal kind As String)
            MyBase.New(f, kind)
        End Sub
    End Class

    Public Class AeccSettingsGradeSlope
        Inherits AeccSettingsValueKind(Of Integer)
        Friend Sub New(ByVal f As AeccSettingsFeature, ByVal kind As String)
            MyBase.New(f, kind)
        End Sub
        Public ReadOnly Property Format As AeccSettingsProperty(Of AeccGradeSlopeFormatType)
            Get
                Return New AeccSettingsProperty(Of AeccGradeSlopeFormatType)(F, Kind, "format")
            End Get
        End Property
    End Class

    Public Class AeccSettingsAngle
        Inherits AeccSettingsValueKind(Of AeccAngleUnitType)
        Friend Sub New(ByVal f As AeccSettingsFeature, ByVal kind As String)
            MyBase.New(f, kind)
        End Sub
    End Class

    Public Class AeccSettingsDirection
        Inherits AeccSettingsValueKind(Of AeccAngleUnitType)
        Friend Sub New(ByVal f As AeccSettingsFeature, ByVal kind As String)
            MyBase.New(f, kind)
        End Sub
        Public ReadOnly Property Format As AeccSettingsProperty(Of AeccFormatType)
            Get
                Return New AeccSettingsProperty(Of AeccFormatType)(F, Kind, "format")
            End Get
        End Property
        Public ReadOnly Property Direction As AeccSettingsProperty(Of AeccDirectionType)
            Get
                Return New AeccSettingsProperty(Of AeccDirectionType)(F, Kind, "direction")
            End Get
        End Property
        Public ReadOnly Property Capitalization As AeccSettingsProperty(Of AeccCapitalizationType)
            Get
                Return New AeccSettingsProperty(Of AeccCapitalizationType)(F, Kind, "capitalization")
            End Get
        End Property
        Public ReadOnly Property MeasurementType As AeccSettingsProperty(Of AeccMeasurementType)
            Get
                Return New AeccSettingsProperty(Of AeccMeasurementType)(F, Kind, "measurementType")
            End Get
        End Property
        Public ReadOnly Property BearingQuadrant As AeccSettingsProperty(Of AeccBearingQuadrantType)
            Get
                Return New AeccSettingsProperty(Of AeccBearingQuadrantType)(F, Kind, "bearingQuadrant")
            End Get
        End Property
    End Class

End Namespace

' Stand-in for Civil 3D's .NET API (Autodesk.Civil.ApplicationServices, .Settings, .DatabaseServices):
' the active Civil document, the drawing's abbreviation settings (read from the drawing file's
' <Abbreviations>, one attribute per abbreviation type) and the Corridor class that entity
' selections name.
'
'   <Abbreviations>
'     <Alignment TangentCurveIntersect="PC" .../>  <Profile PVIStation="PIV" .../>
'   </Abbreviations>
Imports Autodesk.AutoCAD.ApplicationServices

Namespace Autodesk.Civil.ApplicationServices

    Public NotInheritable Class CivilApplication
        Private Sub New()
        End Sub

        ''' <summary>The Civil document of the active drawing.</summary>
        Public Shared ReadOnly Property ActiveDocument As CivilDocument
            Get
                Return New CivilDocument(Core.Application.DocumentManager.MdiActiveDocument.Drawing)
            End Get
        End Property
    End Class

    Public Class CivilDocument
        Private ReadOnly _drawing As DrawingFile
        Friend Sub New(ByVal drawing As DrawingFile)
            _drawing = drawing
        End Sub

        Public ReadOnly Property Settings As Autodesk.Civil.Settings.SettingsRoot
            Get
                Return New Autodesk.Civil.Settings.SettingsRoot(_drawing)
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.Civil.Settings

    ''' <summary>Geometry points of an alignment that have an abbreviation.</summary>
    Public Enum AbbreviationAlignmentType
        TangentCurveIntersect = 1
        CurveTangentIntersect = 2
        CompoundCurveCurveIntersect = 3
        ReverseCurveCurveIntersect = 4
        TangentSpiralIntersect = 5
        SpiralTangentIntersect = 6
        CurveSpiralIntersect = 7
        SpiralCurveIntersect = 8
    End Enum

    ''' <summary>Profile points that have an abbreviation.</summary>
    Public Enum AbbreviationProfileType
        PVIStation = 1
        EndVerticalCurveStation = 2
        BeginVerticalCurveStation = 3
    End Enum

    Public Class SettingsRoot
        Private ReadOnly _drawing As DrawingFile
        Friend Sub New(ByVal drawing As DrawingFile)
            _drawing = drawing
        End Sub

        Public ReadOnly Property DrawingSettings As SettingsDrawing
            Get
                Return New SettingsDrawing(_drawing)
            End Get
        End Property
    End Class

    Public Class SettingsDrawing
        Private ReadOnly _drawing As DrawingFile
        Friend Sub New(ByVal drawing As DrawingFile)
            _drawing = drawing
        End Sub

        Public ReadOnly Property AbbreviationsSettings As SettingsAbbreviation
            Get
                Return New SettingsAbbreviation(_drawing)
            End Get
        End Property
    End Class

    Public Class SettingsAbbreviation
        Private ReadOnly _drawing As DrawingFile
        Friend Sub New(ByVal drawing As DrawingFile)
            _drawing = drawing
        End Sub

        Public ReadOnly Property AlignmentGeoPointText As SettingsAbbreviationAlignment
            Get
                Return New SettingsAbbreviationAlignment(Abbreviations(_drawing, "Alignment"))
            End Get
        End Property

        Public ReadOnly Property Profile As SettingsAbbreviationProfile
            Get
                Return New SettingsAbbreviationProfile(Abbreviations(_drawing, "Profile"))
            End Get
        End Property

        ''' <summary>The drawing file's abbreviations of one kind of object (Nothing if it has none).</summary>
        Friend Shared Function Abbreviations(ByVal drawing As DrawingFile, ByVal kind As String) As XElement
            Return drawing.Root.Elements("Abbreviations").Elements(kind).FirstOrDefault()
        End Function

        ''' <summary>The abbreviation the drawing gives the type; "" where it gives none.</summary>
        Friend Shared Function Text(ByVal abbreviations As XElement, ByVal type As String) As String
            If abbreviations Is Nothing OrElse abbreviations.Attribute(type) Is Nothing Then Return ""
            Return abbreviations.Attribute(type).Value
        End Function
    End Class

    Public Class SettingsAbbreviationAlignment
        Private ReadOnly _abbreviations As XElement
        Friend Sub New(ByVal abbreviations As XElement)
            _abbreviations = abbreviations
        End Sub

        Public Function GetAlignmentAbbreviation(ByVal type As AbbreviationAlignmentType) As String
            Return SettingsAbbreviation.Text(_abbreviations, type.ToString())
        End Function
    End Class

    Public Class SettingsAbbreviationProfile
        Private ReadOnly _abbreviations As XElement
        Friend Sub New(ByVal abbreviations As XElement)
            _abbreviations = abbreviations
        End Sub

        Public Function GetProfileAbbreviation(ByVal type As AbbreviationProfileType) As String
            Return SettingsAbbreviation.Text(_abbreviations, type.ToString())
        End Function
    End Class

End Namespace

Namespace Autodesk.Civil.DatabaseServices

    ''' <summary>The .NET class of corridors, as entity selections name it.</summary>
    Public Class Corridor
        Private Sub New()
        End Sub
    End Class

End Namespace

' Stand-in for Civil 3D's COM API (Autodesk.AECC.Interop.Land, .Roadway): the interface names the
' Notas de Serviço report reads its objects through (IAeccCorridor, IAeccBaseline, ...), the geometry
' point types it compares, and the members of corridors, sample lines and
' sections that only that report calls.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway

Namespace Autodesk.AECC.Interop.Land

    ''' <summary>Geometry point types, the same values as AeccAlignmentStation.GeometryPointType.</summary>
    Public Enum AeccPntType
        aeccPntTypePC = 260
        aeccPntTypePT = 261
        aeccPntTypePCC = 262
        aeccPntTypePCR = 263
        aeccPntTypeTE = 264
        aeccPntTypeET = 265
        aeccPntTypeCE = 272
        aeccPntTypeEC = 273
    End Enum

    Public Interface IAeccAlignment
    End Interface

    Partial Public Class AeccAlignment
        Implements IAeccAlignment
    End Class

    Public Interface IAeccSampleLineGroup
        ReadOnly Property SampleLines As AeccSampleLines
        ReadOnly Property Parent As AeccAlignment
    End Interface

    Partial Public Class AeccSampleLineGroup
        Implements IAeccSampleLineGroup
    End Class

    Public Interface IAeccSettingsDistance
        ReadOnly Property Unit As AeccSettingsProperty(Of AeccCoordinateUnitType)
        ReadOnly Property Precision As AeccSettingsProperty(Of Integer)
        ReadOnly Property Rounding As AeccSettingsProperty(Of AeccRoundingType)
        ReadOnly Property Sign As AeccSettingsProperty(Of AeccSignType)
    End Interface

    Partial Public Class AeccSettingsDistance
        Implements IAeccSettingsDistance

        Private ReadOnly Property IAeccSettingsDistance_Unit As AeccSettingsProperty(Of AeccCoordinateUnitType) Implements IAeccSettingsDistance.Unit
            Get
                Return Unit
            End Get
        End Property

        Private ReadOnly Property IAeccSettingsDistance_Precision As AeccSettingsProperty(Of Integer) Implements IAeccSettingsDistance.Precision
            Get
                Return Precision
            End Get
        End Property

        Private ReadOnly Property IAeccSettingsDistance_Rounding As AeccSettingsProperty(Of AeccRoundingType) Implements IAeccSettingsDistance.Rounding
            Get
                Return Rounding
            End Get
        End Property

        Private ReadOnly Property IAeccSettingsDistance_Sign As AeccSettingsProperty(Of AeccSignType) Implements IAeccSettingsDistance.Sign
            Get
                Return Sign
            End Get
        End Property
    End Class


    Public Enum AeccSectionDataType
        aeccSectionDataLinear = 1
        aeccSectionDataLevel = 2
    End Enum

    ''' <summary>A ground section is its points joined by straight links: linear data.</summary>
    Partial Public Class AeccSection
        Public ReadOnly Property DataType As AeccSectionDataType
            Get
                Return AeccSectionDataType.aeccSectionDataLinear
            End Get
        End Property

        Public ReadOnly Property ElevationMin As Double
            Get
                Return Ground.Elevations.Min()
            End Get
        End Property

        Public ReadOnly Property Links As AeccSectionLinks
            Get
                Return New AeccSectionLinks With {.Ground = Ground}
            End Get
        End Property
    End Class

    ''' <summary>The links between consecutive points of a section, by increasing offset.</summary>
    Public Class AeccSectionLinks
        Friend Ground As Autodesk.AutoCAD.ApplicationServices.GroundSection

        Public ReadOnly Property Count As Integer
            Get
                Return Ground.Offsets.Count - 1
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Object) As AeccSectionLink
            Get
                Dim i As Integer = CInt(index)
                If i < 0 OrElse i >= Count Then Throw New ArgumentOutOfRangeException("index")
                Return New AeccSectionLink With {
                    .StartPointX = Ground.Offsets(i), .StartPointY = Ground.Elevations(i),
                    .EndPointX = Ground.Offsets(i + 1), .EndPointY = Ground.Elevations(i + 1)}
            End Get
        End Property
    End Class

    ''' <summary>A section link: offset (X) and elevation (Y) of its ends.</summary>
    Public Class AeccSectionLink
        Public Property StartPointX As Double
        Public Property StartPointY As Double
        Public Property EndPointX As Double
        Public Property EndPointY As Double
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Roadway

    Public Interface IAeccCorridor
        ReadOnly Property Name As String
        ReadOnly Property Baselines As AeccBaselines
    End Interface

    Partial Public Class AeccCorridor
        Implements IAeccCorridor
    End Class

    Public Interface IAeccBaseline
        ReadOnly Property Alignment As AeccAlignment
        ReadOnly Property Profile As AeccProfile
        ReadOnly Property Corridor As AeccCorridor
        Function AppliedAssembly(ByVal Station As Double) As AeccAppliedAssembly
    End Interface

    Partial Public Class AeccBaseline
        Implements IAeccBaseline
    End Class

    Partial Public Class AeccCorridor
        ''' <summary>The corridor's id in the open drawing.</summary>
        Public ReadOnly Property ObjectId As Integer
            Get
                ' Ids here count up from 1 in the order objects are first asked for, and the count
                ' is shared by every object of the open drawing. In AutoCAD, an object's ObjectID
                ' comes from the drawing database instead.
                Return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Drawing.IdOf(Me)
            End Get
        End Property
    End Class

    Partial Public Class AeccBaseline
        ''' <summary>The corridor the baseline belongs to.</summary>
        Public ReadOnly Property Corridor As AeccCorridor Implements IAeccBaseline.Corridor
            Get
                Return Alignment.Drawing.Corridors.Find(Function(c) c.BaselineList.Contains(Me))
            End Get
        End Property
    End Class

    Partial Public Class AeccAppliedAssembly
        ''' <summary>Every link of the assembly at the station.</summary>
        Public Function GetLinks() As AeccCalculatedLinks
            Dim l As New AeccCalculatedLinks(New List(Of AeccCalculatedLink))
            For Each a As Autodesk.AutoCAD.ApplicationServices.AppliedLink In Links
                l.Items.Add(New AeccCalculatedLink With {.Station = Station, .Link = a})
            Next
            Return l
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices

    Partial Public Class DrawingFile
        Private ReadOnly _ids As New Dictionary(Of Object, Integer)

        ''' <summary>The id of a drawing object: numbered from 1 as the objects are first asked for.</summary>
        Friend Function IdOf(ByVal o As Object) As Integer
            Dim id As Integer
            If Not _ids.TryGetValue(o, id) Then
                id = _ids.Count + 1
                _ids.Add(o, id)
            End If
            Return id
        End Function
    End Class

End Namespace

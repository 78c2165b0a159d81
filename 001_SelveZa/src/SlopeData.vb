''' <summary>
''' One point of a section: its code, offset and elevation, their texts as the drawing's section
''' settings format them, and the slope to the next point.
''' </summary>
Friend Class Slope_PointData
    Public mCodes As String = ""
    Public mOffsetValue As Double
    Public mOffsetRounded As Double
    Public mOffsetString As String = ""
    Public mElevationValue As Double
    Public mElevationRounded As Double
    Public mElevationString As String = ""
    Public mSlope As String = ""

    Public Sub Fill(ByVal sCode As String, ByVal dOffset As Double, ByVal dElevation As Double, ByVal sSlope As String)
        Dim oAmbient = ReportApplication.AeccXRoadwayDatabase.Settings.SectionSettings.AmbientSettings
        Dim iDistPrecision As Integer = oAmbient.DistanceSettings.Precision.Value
        Dim iElevPrecision As Integer = oAmbient.ElevationSettings.Precision.Value

        mCodes = sCode
        mOffsetValue = dOffset
        mElevationValue = dElevation
        mSlope = sSlope
        mOffsetString = NSTabela_ExtractData.FormatDistSettings(dOffset, mOffsetRounded, iDistPrecision)
        mElevationString = NSTabela_ExtractData.FormatElevSettings(dElevation, mElevationRounded, iElevPrecision)
    End Sub
End Class

''' <summary>
''' The outer end of one side of a section: cut or fill height, horizontal distance and slope of
''' its last segment.
''' </summary>
Friend Class Slope_EndInfo
    Public EndType As String = ""
    Public DeltaOffset As String = ""
    Public EndSlope As String = ""
End Class

''' <summary>
''' Everything the report shows for one sample line station.
''' </summary>
Friend Class Slope_SectionData
    Public Estaca As Double
    Public PNHorizontal As String = ""
    Public PNVertical As String = ""
    Public CenterLineInfo As New Slope_PointData
    Public CotaPavimento As New Slope_PointData
    Public CotaTerreno As New Slope_PointData
    ''' <summary>
    ''' Corridor points keyed by their rounded distance from the centre line.
    ''' </summary>
    Public LeftDatas As New SortedDictionary(Of Double, Slope_PointData)
    Public RightDatas As New SortedDictionary(Of Double, Slope_PointData)
    Public LeftEndInfo As New Slope_EndInfo
    Public RightEndInfo As New Slope_EndInfo
    ''' <summary>
    ''' Points of each linear or level section of the sample line, by section number.
    ''' </summary>
    Public EGDatas As New Dictionary(Of Integer, List(Of Slope_PointData))
End Class

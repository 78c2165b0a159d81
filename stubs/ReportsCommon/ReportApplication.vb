' Stand-in for ReportsCommon's application, utility, formatting and converter members (Civil 3D
' reports library): the active drawing's Civil 3D COM objects, messages, station parsing, number
' formatting by the drawing's settings, and saving the report file.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AECC.Interop.UiRoadway
Imports System.Globalization

''' <summary>
''' The Civil 3D COM objects of the active drawing.
''' </summary>
Public NotInheritable Class ReportApplication

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property AeccXDocument() As AeccDocument
        Get
            Return New AeccApplicationClass().ActiveDocument
        End Get
    End Property

    Public Shared ReadOnly Property AeccXDatabase() As AeccDatabase
        Get
            Return AeccXDocument.Database
        End Get
    End Property

    Public Shared ReadOnly Property AeccXRoadwayDocument() As AeccRoadwayDocument
        Get
            Return New AeccRoadwayApplicationClass().ActiveDocument
        End Get
    End Property

    Public Shared ReadOnly Property AeccXRoadwayDatabase() As AeccRoadwayDatabase
        Get
            Return CType(AeccXRoadwayDocument.Database, AeccRoadwayDatabase)
        End Get
    End Property

    ''' <summary>
    ''' There is no help file here: the topic asked for is written on the host's command line.
    ''' </summary>
    Public Shared Sub InvokeHelp(ByVal topic As String)
        Console.WriteLine("Help: " & topic)
    End Sub

End Class

Public NotInheritable Class ReportUtilities

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The message goes to the host's command line, where the run shows it.
    ''' </summary>
    Public Shared Sub ACADMsgBox(ByVal message As String)
        Console.WriteLine(message)
    End Sub

    ''' <summary>
    ''' Whether the corridor is one of the active drawing's corridors.
    ''' </summary>
    Public Shared Function IsCorridorInLayout(ByVal oCorridor As Object) As Boolean
        For Each o As Object In ReportApplication.AeccXRoadwayDocument.Corridors
            If o Is oCorridor Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' There is no browser here: the report file's path is written on the host's command line.
    ''' </summary>
    Public Shared Sub OpenFileByDefaultBrowser(ByVal fileName As String)
        Console.WriteLine("Report: " & fileName)
    End Sub

    ''' <summary>
    ''' The raw station of a station text "whole+remainder": whole * increment + remainder.
    ''' Text without "+" is a raw station. A comma is taken as the decimal separator too.
    ''' </summary>
    Public Shared Function GetRawStation(ByVal stationText As String, ByVal stationIncrement As Double, ByVal stationEquations As Object) As Double
        Dim text As String = stationText.Trim().Replace(","c, "."c)
        Dim plus As Integer = text.IndexOf("+"c)
        If plus < 0 Then Return Double.Parse(text, CultureInfo.InvariantCulture)

        Dim whole As Double = Double.Parse(text.Substring(0, plus), CultureInfo.InvariantCulture)
        Dim rest As Double = Double.Parse(text.Substring(plus + 1), CultureInfo.InvariantCulture)
        If text.StartsWith("-") Then rest = -rest
        Return whole * stationIncrement + rest
    End Function

End Class

Public NotInheritable Class ReportFormat

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The value rounded to the number of decimals: to nearest, up (away from zero) or truncated.
    ''' </summary>
    Public Shared Function RoundDouble(ByVal value As Double, ByVal precision As Integer, ByVal rounding As AeccRoundingType) As Double
        Dim scale As Double = Math.Pow(10, precision)
        Select Case rounding
            Case AeccRoundingType.aeccRoundingUp
                Return Math.Sign(value) * Math.Ceiling(Math.Abs(value) * scale - 0.000000001) / scale
            Case AeccRoundingType.aeccRoundingTruncate
                Return Math.Sign(value) * Math.Floor(Math.Abs(value) * scale + 0.000000001) / scale
            Case Else
                Return Math.Round(value, precision, MidpointRounding.AwayFromZero)
        End Select
    End Function

    ''' <summary>
    ''' The length as text with the precision's decimals in the current culture, signed as the sign
    ''' setting asks ("-", "+" and "-", or negatives in brackets), and the unit's mark when withUnit
    ''' is set.
    ''' </summary>
    Public Shared Function FormatDistance(ByVal value As Double, ByVal unit As AeccCoordinateUnitType, ByVal precision As Integer, ByVal rounding As AeccRoundingType, ByVal sign As AeccSignType, ByVal withUnit As Boolean) As String
        Dim rounded As Double = RoundDouble(value, precision, rounding)
        Dim text As String = rounded.ToString("F" & precision, CultureInfo.CurrentCulture)
        If sign = AeccSignType.aeccSignPositiveNegative AndAlso rounded > 0 Then text = "+" & text
        If sign = AeccSignType.aeccSignBracketNegative AndAlso rounded < 0 Then text = "(" & Math.Abs(rounded).ToString("F" & precision, CultureInfo.CurrentCulture) & ")"
        If withUnit Then text &= If(unit = AeccCoordinateUnitType.aeccCoordinateUnitFoot, "'", "m")
        Return text
    End Function

    ''' <summary>
    ''' A direction (azimuth in radians, clockwise from north) as text: a north or south azimuth,
    ''' or a bearing with its quadrant, in the angle unit, decimal or degrees-minutes-seconds.
    ''' </summary>
    Public Shared Function FormatDirection(ByVal direction As Double, ByVal unit As AeccAngleUnitType, ByVal precision As Integer, ByVal rounding As AeccRoundingType, ByVal format As AeccFormatType, ByVal directionType As AeccDirectionType, ByVal capitalization As AeccCapitalizationType, ByVal sign As AeccSignType, ByVal measurementType As AeccMeasurementType, ByVal quadrant As AeccBearingQuadrantType) As String
        Dim az As Double = direction Mod (2 * Math.PI)
        If az < 0 Then az += 2 * Math.PI
        Dim angle As Double = az
        Dim prefix As String = "", suffix As String = ""
        Select Case directionType
            Case AeccDirectionType.aeccDirectionSouthAzimuth
                angle = (az + Math.PI) Mod (2 * Math.PI)
            Case AeccDirectionType.aeccDirectionBearing
                Dim q As Integer = CInt(Math.Floor(az / (Math.PI / 2))) Mod 4
                angle = If(q = 0, az, If(q = 1, Math.PI - az, If(q = 2, az - Math.PI, 2 * Math.PI - az)))
                If quadrant = AeccBearingQuadrantType.aeccBearingQuadrantLetters Then
                    prefix = If(q = 0 Or q = 3, "N", "S") & " "
                    suffix = " " & If(q = 0 Or q = 1, "E", "W")
                Else
                    prefix = CStr(q + 1) & " "
                End If
        End Select

        Dim text As String
        Select Case unit
            Case AeccAngleUnitType.aeccAngleUnitRadian
                text = RoundDouble(angle, precision, rounding).ToString("F" & precision, CultureInfo.CurrentCulture)
            Case AeccAngleUnitType.aeccAngleUnitGrad
                text = RoundDouble(angle * 200 / Math.PI, precision, rounding).ToString("F" & precision, CultureInfo.CurrentCulture) & "g"
            Case Else
                Dim deg As Double = angle * 180 / Math.PI
                If format = AeccFormatType.aeccFormatDecimal Then
                    text = RoundDouble(deg, precision, rounding).ToString("F" & precision, CultureInfo.CurrentCulture) & "°"
                Else
                    Dim secs As Double = RoundDouble(deg * 3600, Math.Max(0, precision - 4), rounding)
                    Dim d As Integer = CInt(Math.Floor(secs / 3600))
                    Dim m As Integer = CInt(Math.Floor((secs - d * 3600) / 60))
                    Dim s As Double = secs - d * 3600 - m * 60
                    Dim sText As String = s.ToString(If(precision > 4, "00." & New String("0"c, precision - 4), "00"), CultureInfo.CurrentCulture)
                    Select Case format
                        Case AeccFormatType.aeccFormatDecimalDegreeMinuteSecond
                            text = d & "." & m.ToString("00") & sText.Replace(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator, "")
                        Case AeccFormatType.aeccFormatDegreeMinuteSecondSpaced
                            text = d & " " & m.ToString("00") & " " & sText
                        Case Else
                            text = d & "°" & m.ToString("00") & "'" & sText & """"
                    End Select
                End If
        End Select

        text = prefix & text & suffix
        If capitalization = AeccCapitalizationType.aeccCapitalizationLowerCase Then text = text.ToLower()
        If capitalization = AeccCapitalizationType.aeccCapitalizationUpperCase Then text = text.ToUpper()
        Return text
    End Function

End Class

Public NotInheritable Class ReportConverter

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A new file name with .html in the temporary folder.
    ''' </summary>
    Public Shared Function GetRandomTempHtmlPath() As String
        Return Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(Path.GetRandomFileName()) & ".html")
    End Function

    ''' <summary>
    ''' Writes the report file of the type at the save path from the HTML file, and removes the HTML
    ''' file.
    ''' </summary>
    Public Shared Sub GenerateReportFileFromHTML(ByVal htmlFileName As String, ByVal saveFileName As String, ByVal fileType As ReportFileType)
        File.Copy(htmlFileName, saveFileName, True)
        File.Delete(htmlFileName)
    End Sub

End Class

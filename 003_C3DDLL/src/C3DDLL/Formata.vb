Imports System.Globalization
Imports Autodesk.AECC.Interop.Land

Namespace C3DDLL
''' <summary>
''' Turns distances, directions, grades and angles into report text following the drawing's
''' settings (unit, precision, rounding, sign, format). Numbers are written with "." as the decimal
''' point; the callers swap it for the user's symbol with rplDe and rplPara where they need to.
''' Angles and directions arrive in radians, directions as azimuths clockwise from north.
''' </summary>
Public Module Formata

    ''' <summary>
    ''' With bUnit the text ends with the one-character unit: "m" for meters, "'" for feet.
    ''' Example: -3.5 in meters, precision 3, sign negative gives "-3.500m".
    ''' </summary>
    Public Function FormatDistance(ByVal dDis As Double, ByVal unit As AeccCoordinateUnitType, ByVal precision As Integer, ByVal rounding As AeccRoundingType, ByVal sign As AeccSignType, ByVal bUnit As Boolean) As String
        Dim dArredondado As Double = Arredonda(Math.Abs(dDis), precision, rounding)
        Dim sText As String = dArredondado.ToString("F" & precision, CultureInfo.InvariantCulture)
        If bUnit Then
            If unit = AeccCoordinateUnitType.aeccCoordinateUnitMeter Then
                sText = sText & "m"
            ElseIf unit = AeccCoordinateUnitType.aeccCoordinateUnitFoot Then
                sText = sText & "'"
            End If
        End If
        FormatDistance = AplicaSinal(sText, dArredondado * Math.Sign(dDis), sign)
    End Function

    ''' <summary>
    ''' The direction type picks the text: a bearing "N 45°30'00&quot; E" (quadrant letters in the
    ''' settings' capitalization), or the azimuth from north or from south.
    ''' </summary>
    Public Function FormatDirection(ByVal dDirection As Double, ByVal unit As AeccAngleUnitType, ByVal precision As Integer, ByVal rounding As AeccRoundingType, ByVal format As AeccFormatType, ByVal direction As AeccDirectionType, ByVal capitalization As AeccCapitalizationType, ByVal sign As AeccSignType, ByVal measurementType As AeccMeasurementType, ByVal bearingQuadrant As AeccBearingQuadrantType) As String
        Dim dAzimute As Double
        Dim sNorteSul As String = ""
        Dim sLesteOeste As String = ""

        dAzimute = dDirection Mod (2 * Math.PI)
        If dAzimute < 0 Then dAzimute = dAzimute + 2 * Math.PI

        If direction = AeccDirectionType.aeccDirectionBearing Then
            If dAzimute <= Math.PI / 2 Then
                sNorteSul = "N" : sLesteOeste = "E"
            ElseIf dAzimute <= Math.PI Then
                sNorteSul = "S" : sLesteOeste = "E" : dAzimute = Math.PI - dAzimute
            ElseIf dAzimute <= 3 * Math.PI / 2 Then
                sNorteSul = "S" : sLesteOeste = "W" : dAzimute = dAzimute - Math.PI
            Else
                sNorteSul = "N" : sLesteOeste = "W" : dAzimute = 2 * Math.PI - dAzimute
            End If
            If capitalization = AeccCapitalizationType.aeccCapitalizationLowerCase Then
                sNorteSul = sNorteSul.ToLower() : sLesteOeste = sLesteOeste.ToLower()
            End If
            Return sNorteSul & " " & FormatAngle(dAzimute, unit, precision, rounding, format, sign) & " " & sLesteOeste
        ElseIf direction = AeccDirectionType.aeccDirectionSouthAzimuth Then
            dAzimute = (dAzimute + Math.PI) Mod (2 * Math.PI)
        End If
        FormatDirection = FormatAngle(dAzimute, unit, precision, rounding, format, sign)
    End Function

    ''' <summary>
    ''' Percent: 0.025 with precision 2 gives "2.50%"; decimal gives "0.03".
    ''' </summary>
    Public Function FormatGrade(ByVal dGrade As Double, ByVal format As AeccGradeSlopeFormatType, ByVal precision As Integer, ByVal rounding As AeccRoundingType, ByVal sign As AeccSignType) As String
        Dim dValor As Double = dGrade
        Dim sSufixo As String = ""
        If format = AeccGradeSlopeFormatType.aeccGradeSlopeFormatPercent Then
            dValor = dGrade * 100
            sSufixo = "%"
        End If
        Dim dArredondado As Double = Arredonda(Math.Abs(dValor), precision, rounding)
        FormatGrade = AplicaSinal(dArredondado.ToString("F" & precision, CultureInfo.InvariantCulture) & sSufixo, dArredondado * Math.Sign(dValor), sign)
    End Function

    ''' <summary>
    ''' Degrees-minutes-seconds counts the precision as digits after the degrees: 2 shows minutes,
    ''' 4 seconds, 6 seconds with two decimals ("45°30'15.25&quot;"). Decimal formats show the angle
    ''' in the unit with that many decimals.
    ''' </summary>
    Public Function FormatAngle(ByVal dAngle As Double, ByVal unit As AeccAngleUnitType, ByVal precision As Integer, ByVal rounding As AeccRoundingType, ByVal format As AeccFormatType, ByVal sign As AeccSignType) As String
        Dim dValor As Double
        Dim dArredondado As Double
        Dim sText As String

        Select Case unit
            Case AeccAngleUnitType.aeccAngleUnitDegree
                dValor = dAngle * 180 / Math.PI
            Case AeccAngleUnitType.aeccAngleUnitGrad
                dValor = dAngle * 200 / Math.PI
            Case Else
                dValor = dAngle
        End Select

        If unit = AeccAngleUnitType.aeccAngleUnitDegree And format <> AeccFormatType.aeccFormatDecimal Then
            ' Rounds once, in the smallest part shown, so 59.999" never prints as 60".
            Dim nCasas As Integer = Math.Max(precision - 4, 0)
            Dim dSegundos As Double
            Dim nGraus, nMinutos As Long
            If precision >= 4 Then
                dSegundos = Arredonda(Math.Abs(dValor) * 3600, nCasas, rounding)
            ElseIf precision >= 2 Then
                dSegundos = Arredonda(Math.Abs(dValor) * 60, 0, rounding) * 60
            Else
                dSegundos = Arredonda(Math.Abs(dValor), 0, rounding) * 3600
            End If
            dArredondado = dSegundos
            nGraus = Int(dSegundos / 3600 + 0.0000000001)
            dSegundos = dSegundos - nGraus * 3600
            nMinutos = Int(dSegundos / 60 + 0.0000000001)
            dSegundos = Math.Max(dSegundos - nMinutos * 60, 0)
            Dim sMinutos As String = nMinutos.ToString("00")
            Dim sSegundos As String = dSegundos.ToString(If(nCasas > 0, "00." & New String("0"c, nCasas), "00"), CultureInfo.InvariantCulture)

            If format = AeccFormatType.aeccFormatDecimalDegreeMinuteSecond Then
                sText = nGraus.ToString() & "." & sMinutos & If(precision >= 4, sSegundos.Replace(".", ""), "")
            ElseIf format = AeccFormatType.aeccFormatDegreeMinuteSecondSpaced Then
                sText = nGraus.ToString() & If(precision >= 2, " " & sMinutos, "") & If(precision >= 4, " " & sSegundos, "")
            Else
                sText = nGraus.ToString() & "°" & If(precision >= 2, sMinutos & "'", "") & If(precision >= 4, sSegundos & """", "")
            End If
        Else
            dArredondado = Arredonda(Math.Abs(dValor), precision, rounding)
            sText = dArredondado.ToString("F" & precision, CultureInfo.InvariantCulture)
        End If
        FormatAngle = AplicaSinal(sText, dArredondado * Math.Sign(dValor), sign)
    End Function

    ''' <summary>
    ''' Rounds a non-negative value to nCasas decimals: normal rounds half away from zero, up to
    ''' the next step, truncate drops the rest.
    ''' </summary>
    Private Function Arredonda(ByVal dValor As Double, ByVal nCasas As Integer, ByVal rounding As AeccRoundingType) As Double
        Dim dFator As Double = Math.Pow(10, nCasas)
        Select Case rounding
            Case AeccRoundingType.aeccRoundingUp
                Arredonda = Math.Ceiling(Math.Round(dValor * dFator, 6)) / dFator
            Case AeccRoundingType.aeccRoundingTruncate
                Arredonda = Math.Floor(Math.Round(dValor * dFator, 6)) / dFator
            Case Else
                Arredonda = Math.Round(dValor, nCasas, MidpointRounding.AwayFromZero)
        End Select
    End Function

    ''' <summary>
    ''' Puts the sign on the text of the absolute value; dValor is the rounded value with its sign,
    ''' so a value that rounds to zero gets none.
    ''' </summary>
    Private Function AplicaSinal(ByVal sText As String, ByVal dValor As Double, ByVal sign As AeccSignType) As String
        If dValor = 0 Then
            Return sText
        End If
        Select Case sign
            Case AeccSignType.aeccSignBracketNegative
                If dValor < 0 Then sText = "(" & sText & ")"
            Case AeccSignType.aeccSignPositiveNegative
                sText = If(dValor < 0, "-", "+") & sText
            Case Else
                If dValor < 0 Then sText = "-" & sText
        End Select
        Return sText
    End Function

End Module
End Namespace

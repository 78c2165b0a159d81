' Converts between Civil 3D distances along an alignment and station text of the form
' "number+remainder", and trims file names from paths. The four formataEstaca functions share the
' same arithmetic: pegaInteiro truncates distance divided by StationIndexIncrement to get the
' station number, the remainder is formatted to three decimals, and verificaFormatacao left-pads
' it with zeros. valorEstaca reverses this by splitting the text at "+". Separator matching relies
' on DLLC3DDLLCommands.Ponto being the character CStr writes. The module also holds shared objects
' and a byte buffer.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.Roadway
Imports Autodesk.AutoCAD.Interop.Common
Imports HM
Imports System.Data
Imports System.Math
Imports Autodesk.AutoCAD.ApplicationServices

Namespace C3DDLL
Module Util
    ''' <summary>
    ''' Sizes readStringValue to indices 0 through 256, which covers the 256 bytes
    ''' ConvertByteArrayToString reads.
    ''' </summary>
    Public Const MAX_STRING_LENGTH = 256
    Public oSentinelKey As New SentinelKey
    Public oSentinelKeysLicense As New SentinelKeysLicense
    Public oFeatureInfo As New SentinelKey.FeatureInfo
    Public separadorVirgula As String = ","
    Public separadorPonto As String = ","
    Dim readStringValue(MAX_STRING_LENGTH) As Byte
    Dim stringLen As Integer = 48

    ''' <summary>
    ''' Builds text by mapping each nonzero byte to its character with Chr.
    ''' </summary>
    Private Function ConvertByteArrayToString(ByVal btText() As Byte) As String
        Dim strChar As String
        Dim intPos As Integer
        Dim i As Integer
        intPos = 0

        ' Reads fixed indices 0 to 255, so the array needs at least 256 elements. A zero byte is
        ' skipped rather than ending the text, so bytes after it are still appended.
        For i = 0 To 255
            If btText(i) <> 0 Then
                strChar = Chr(btText(i))
                ConvertByteArrayToString = ConvertByteArrayToString + strChar
            End If
        Next i
        ' If every byte is zero, the function variable is never assigned and Nothing is returned.
        Return ConvertByteArrayToString
    End Function

    Public Function ChecaHardLock() As String
        Dim MyString As String = ""

        Return MyString


    End Function


    ''' <summary>
    ''' Takes the increment from the profile's alignment; the arithmetic is the same as in the three
    ''' alignment versions below.
    ''' </summary>
    Public Function formataEstacaExibeAlinhVertical(ByVal oProfile As AeccProfile, ByVal formataValor As Double) As String
        Dim stationIncrement As Double
        Dim valor As String
        Dim diferenca As Double

        stationIncrement = oProfile.Alignment.StationIndexIncrement
        valor = formataValor
        Dim encontrouPonto As Boolean
        Dim qtdeDigitosDecimais, qtdeDigitosInteiros As Integer
        For i = 0 To Len(valor) - 1
            If Mid(valor, i + 1, 1) = DLLC3DDLLCommands.Ponto Then
                encontrouPonto = True
            End If
            If Not encontrouPonto Then
                qtdeDigitosInteiros = qtdeDigitosInteiros + 1
            End If
            If encontrouPonto Then
                qtdeDigitosDecimais = qtdeDigitosDecimais + 1
            End If
        Next i
        Dim parte1, parte2 As String
        Dim intParte1, intParte2 As Long
        ' Example with increment 100 and distance 1234.5: the quotient text "12.345" gives 12.
        If formataValor >= stationIncrement Then
            parte1 = pegaInteiro(CStr(formataValor / stationIncrement))
        Else
            ' Distances below one increment keep station 0 and the whole distance as remainder, so
            ' 7.25 with increment 20 gives "0+7.250".
            parte1 = 0
        End If
        diferenca = formataValor - parte1 * stationIncrement
        ' Here parte1 is text and is converted back to a number for the multiplication. Format
        ' rounds floating-point noise to three decimals, so 1234.5 minus 1200 becomes "34.500".
        If formataValor - parte1 * stationIncrement <> 0 Then
            parte2 = Format((formataValor - Val(parte1) * stationIncrement), "#0.000")
        Else
            ' Reached only when the remainder is exactly zero, so the result is "0.000".
            If diferenca < 1 Then
                parte2 = Format(diferenca, "#0.000")
            Else
                parte2 = "0.000"
            End If
        End If
        ' With increment 100 this gives "12+34.500"; for 1005 with increment 1000 the "5.000"
        ' remainder is padded to "1+005.000".
        parte2 = verificaFormatacao(parte2, stationIncrement)
        Return parte1 & "+" & parte2
    End Function
    ''' <summary>
    ''' Same computation as the profile version, with the increment read directly from the
    ''' alignment.
    ''' </summary>
    Public Function formataEstacaExibeAlinhHorizontal(ByVal oAlignment As AeccAlignment, ByVal formataValor As Double) As String
        Dim stationIncrement As Double
        Dim valor As String
        Dim diferenca As Double


        stationIncrement = oAlignment.StationIndexIncrement
        valor = formataValor
        Dim encontrouPonto As Boolean
        Dim qtdeDigitosDecimais, qtdeDigitosInteiros As Integer
        For i = 0 To Len(valor) - 1
            If Mid(valor, i + 1, 1) = DLLC3DDLLCommands.Ponto Then
                encontrouPonto = True
            End If
            If Not encontrouPonto Then
                qtdeDigitosInteiros = qtdeDigitosInteiros + 1
            End If
            If encontrouPonto Then
                qtdeDigitosDecimais = qtdeDigitosDecimais + 1
            End If
        Next i
        Dim parte1, parte2 As String
        Dim intParte1, intParte2 As Long
        If formataValor >= stationIncrement Then
            parte1 = pegaInteiro(CStr(formataValor / stationIncrement))
        Else
            parte1 = 0
        End If
        diferenca = formataValor - parte1 * stationIncrement
        If formataValor - parte1 * stationIncrement <> 0 Then
            parte2 = Format((formataValor - Val(parte1) * stationIncrement), "#0.000")
        Else
            If diferenca < 1 Then
                parte2 = Format(diferenca, "#0.000")
            Else
                parte2 = "0.000"
            End If
        End If
        parte2 = verificaFormatacao(parte2, stationIncrement)
        Return parte1 & "+" & parte2
    End Function
    ''' <summary>
    ''' Same station arithmetic as formataEstacaExibeAlinhHorizontal.
    ''' </summary>
    Public Function formataEstacaExibeVerticalPorEstaca(ByVal oAlignment As AeccAlignment, ByVal formataValor As Double) As String
        Dim stationIncrement As Double
        Dim valor As String
        Dim diferenca As Double


        stationIncrement = oAlignment.StationIndexIncrement
        valor = formataValor
        Dim encontrouPonto As Boolean
        Dim qtdeDigitosDecimais, qtdeDigitosInteiros As Integer
        For i = 0 To Len(valor) - 1
            If Mid(valor, i + 1, 1) = "." Then
                encontrouPonto = True
            End If
            If Not encontrouPonto Then
                qtdeDigitosInteiros = qtdeDigitosInteiros + 1
            End If
            If encontrouPonto Then
                qtdeDigitosDecimais = qtdeDigitosDecimais + 1
            End If
        Next i
        Dim parte1, parte2 As String
        Dim intParte1, intParte2 As Long
        If formataValor >= stationIncrement Then
            parte1 = pegaInteiro(CStr(formataValor / stationIncrement))
        Else
            parte1 = 0
        End If
        diferenca = formataValor - parte1 * stationIncrement
        If formataValor - parte1 * stationIncrement <> 0 Then
            parte2 = Format((formataValor - Val(parte1) * stationIncrement), "#0.000")
        Else
            If diferenca < 1 Then
                parte2 = Format(diferenca, "#0.000")
            Else
                parte2 = "0.000"
            End If
        End If
        parte2 = verificaFormatacao(parte2, stationIncrement)
        Return parte1 & "+" & parte2
    End Function
    ''' <summary>
    ''' Same station arithmetic as formataEstacaExibeAlinhHorizontal.
    ''' </summary>
    Public Function formataEstacaExibeHorizontalPorEstaca(ByVal oAlignment As AeccAlignment, ByVal formataValor As Double) As String

        Dim stationIncrement As Double
        Dim valor As String
        Dim diferenca As Double


        stationIncrement = oAlignment.StationIndexIncrement
        valor = formataValor
        Dim encontrouPonto As Boolean
        Dim qtdeDigitosDecimais, qtdeDigitosInteiros As Integer
        For i = 0 To Len(valor) - 1
            If Mid(valor, i + 1, 1) = "." Then
                encontrouPonto = True
            End If
            If Not encontrouPonto Then
                qtdeDigitosInteiros = qtdeDigitosInteiros + 1
            End If
            If encontrouPonto Then
                qtdeDigitosDecimais = qtdeDigitosDecimais + 1
            End If
        Next i
        Dim parte1, parte2 As String
        Dim intParte1, intParte2 As Long
        If formataValor >= stationIncrement Then
            parte1 = pegaInteiro(CStr(formataValor / stationIncrement))
        Else
            parte1 = 0
        End If
        diferenca = formataValor - parte1 * stationIncrement
        If formataValor - parte1 * stationIncrement <> 0 Then
            parte2 = Format((formataValor - Val(parte1) * stationIncrement), "#0.000")
        Else
            If diferenca < 1 Then
                parte2 = Format(diferenca, "#0.000")
            Else
                parte2 = "0.000"
            End If
        End If
        parte2 = verificaFormatacao(parte2, stationIncrement)
        Return parte1 & "+" & parte2
    End Function
    ''' <summary>
    ''' The quotient arrives as CStr text, written with the culture's decimal separator, which is
    ''' DLLC3DDLLCommands.Ponto. A leading space (Str writes one) stays in parteInteira, and CLng
    ''' accepts it.
    ''' </summary>
    Public Function pegaInteiro(ByVal parte1 As String) As Long
        Dim Result As Long
        Dim tamanho As Integer
        Dim parteInteira As String = ""
        tamanho = Len(parte1)
        Dim i As Integer
        Dim encontrouPonto As Boolean = False
        ' Copies characters up to the first separator. Setting i to tamanho ends the loop. This
        ' truncates: "61.725" gives 61, where CLng on the whole text would round.
        For i = 0 To tamanho - 1
            If (Mid(parte1, i + 1, 1) <> DLLC3DDLLCommands.Ponto And Not encontrouPonto) Then
                parteInteira = parteInteira & Mid(parte1, i + 1, 1)
            End If
            If Mid(parte1, i + 1, 1) = DLLC3DDLLCommands.Ponto Then
                encontrouPonto = True
                i = tamanho
            End If
        Next i
        ' Text with nothing before the separator but a space (Str's form of a value below 1) gives 0.
        If (parteInteira <> " ") Then
            Result = CLng(parteInteira)
        Else
            Result = 0
        End If
        Return Result
    End Function
    ''' <summary>
    ''' casasInteiras counts the characters before the separator, which are the integer digits of
    ''' parte2. Text already that long or longer comes back unchanged.
    ''' </summary>
    Public Function verificaFormatacao(ByVal parte2 As String, ByVal indexIncrement As String) As String
        Dim quantidadeCasas As Integer
        ' The Double increment arrives as text, so 100 becomes "100". The remainder should then
        ' have one integer digit fewer than that text has characters, which is two here.
        quantidadeCasas = Len(indexIncrement)
        Dim Result As String
        Dim tamanho As Integer
        tamanho = Len(parte2)
        Dim zeros As String
        Dim casasInteiras As Integer
        Dim i As Integer
        Dim encontrouPonto As Boolean = False
        ' Counts characters before the first separator and stops there, the same way pegaInteiro
        ' does.
        For i = 0 To tamanho - 1
            If (Mid(parte2, i + 1, 1) <> DLLC3DDLLCommands.Ponto And Not encontrouPonto) Then
                casasInteiras = casasInteiras + 1
            End If
            If Mid(parte2, i + 1, 1) = DLLC3DDLLCommands.Ponto Then
                encontrouPonto = True
                i = tamanho
            End If
        Next i

        If casasInteiras = quantidadeCasas - 1 Then
            Result = parte2
        End If
        ' Prepends one zero per missing digit, so "5.000" with target 2 becomes "05.000".
        If casasInteiras < quantidadeCasas - 1 Then
            For i = 0 To (quantidadeCasas - 1 - casasInteiras) - 1
                parte2 = "0" & parte2
            Next i
            Result = parte2
        End If
        If casasInteiras > quantidadeCasas - 1 Then
            Result = parte2
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Turns station text such as "12+34.500" back into a distance along the alignment.
    ''' </summary>
    Public Function valorEstaca(ByVal valor As String, ByVal oAlignment As AeccAlignment) As String
        Dim valorEstacaResult As String
        Dim ate As String = "+"
        Dim parte1 As String = ""
        Dim parte2 As String = ""
        ' Strips the prefix that ListViewSubItem.ToString adds, so a list view cell can be passed
        ' directly.
        valor = valor.Replace("ListViewSubItem: {", "")
        Dim stationIncrement As Integer

        ' Storing into an Integer rounds an increment that has a fraction to a whole number.
        stationIncrement = oAlignment.StationIndexIncrement
        Dim tamanho, i, a, b As Integer
        Dim continuar As Boolean
        tamanho = Len(valor)
        continuar = False
        ' Collects the text before the first "+" into parte1 and records in a the position after
        ' it. Setting i past tamanho ends the loop.
        For i = 1 To tamanho
            Dim letra As String
            letra = Mid(valor, i, 1)
            If (letra = ate) Then
                continuar = True
                a = i + 1
                i = tamanho + 1
            ElseIf (Not continuar And letra <> ate) Then
                parte1 = parte1 & letra
            End If
        Next
        If (continuar) Then
            ' Takes the rest of the text; a closing brace left from ListViewSubItem text is where
            ' Val stops.
            parte2 = Mid(valor, a)
        End If
        ' Val reads only "." as the decimal separator and stops at the first character it cannot
        ' parse. With increment 100, "12" and "34.500}" give 1234.5, returned as text. Without a
        ' "+", parte2 stays empty, Val gives 0, and "12" alone becomes 1200.
        valorEstacaResult = Val(parte1) * stationIncrement + Val(parte2)
        Return valorEstacaResult
    End Function
    ''' <summary>
    ''' Returns the directory part of a path, keeping its trailing backslash.
    ''' </summary>
    Function getDiretorio(ByVal nomeDiretorio As String)
        Dim novoDiretorio As String = ""
        Dim includes = nomeDiretorio.Split("\")
        ' Rejoins every piece except the last, so "C:\a\b\file.dwg" gives "C:\a\b\". A path ending
        ' in a backslash keeps its full directory, and a name with no backslash gives empty text.
        For i = 0 To includes.Length - 2
            novoDiretorio = novoDiretorio & includes.GetValue(i) & "\"

        Next
        ' The substring spans the whole length, so the joined text is returned as built.
        Return novoDiretorio.Substring(0, novoDiretorio.Length)


    End Function
End Module
End Namespace

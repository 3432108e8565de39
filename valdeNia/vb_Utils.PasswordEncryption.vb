Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization
Imports System.Reflection
Imports System.ServiceModel
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Authentication

Imports Scripting

Imports valdeNia.BabelFiles

Partial Module vb_Utils


    ''' <summary>
    ''' Shifts each character up by an amount chosen from its own code: below 71 by 10, 71 to 82 by
    ''' 8, 83 to 95 by 5, 96 to 117 by 3, and 118 or above not at all. Example: "A" (65) becomes "K"
    ''' (75). An empty input returns "".
    ''' </summary>
    Public Function pwDeCrypt(ByRef pw As String) As String
        Dim i As Short
        Dim pwDeCrypted As String
        pwDeCrypted = ""
        For i = 1 To Len(pw) Step 1
            Select Case Asc(Mid(pw, i, 1))
                Case Is < 71
                    pwDeCrypted = pwDeCrypted & Chr(Asc(Mid(pw, i, 1)) + 10)
                Case Is < 83
                    pwDeCrypted = pwDeCrypted & Chr(Asc(Mid(pw, i, 1)) + 8)
                Case Is < 96
                    pwDeCrypted = pwDeCrypted & Chr(Asc(Mid(pw, i, 1)) + 5)
                Case Is < 118
                    pwDeCrypted = pwDeCrypted & Chr(Asc(Mid(pw, i, 1)) + 3)
                Case Else
                    pwDeCrypted = pwDeCrypted & Chr(Asc(Mid(pw, i, 1)))
            End Select
        Next i
        pwDeCrypt = pwDeCrypted
    End Function
    ''' <summary>
    ''' Applies XOR 3 to each character, then moves odd positions (counting from 1) down by 7 and
    ''' even ones up by 7, and finally passes the whole result through pwCrypt. Example: "a" (97) at
    ''' position 1 gives 98, then 91.
    ''' </summary>
    Public Function EasyEncrypt(sDecryptedPassword As String) As String
        ' Any runtime error, such as Chr receiving a negative code, is replaced by error 10000
        ' with a generic message.
        On Error GoTo ERR_EasyEncrypt

        Dim sEncryptedPassword As String
        Dim iCharacterNo As Short
        Dim iAsciChar As Short


        'Run through all the characters within the password

        sEncryptedPassword = ""
        For iCharacterNo = 1 To Len(sDecryptedPassword) Step 1

            'Find the asci-value of the character
            iAsciChar = Asc(Mid(sDecryptedPassword, iCharacterNo, 1))

            'XOR the value
            iAsciChar = iAsciChar Xor 3

            If iCharacterNo Mod 2 = 0 Then
                iAsciChar = iAsciChar + 7
            Else
                iAsciChar = iAsciChar - 7
            End If

            'Save the encrypted character
            sEncryptedPassword = sEncryptedPassword & Chr(iAsciChar)

        Next iCharacterNo

        'The final encryption
        sEncryptedPassword = pwCrypt(sEncryptedPassword)

        'Return
        EasyEncrypt = sEncryptedPassword
        Exit Function

ERR_EasyEncrypt:
        Err.Raise(10000, , "Error in the encrypting-routine")

    End Function
    ''' <summary>
    ''' Runs the steps of EasyEncrypt in reverse order: pwDeCrypt first, then the opposite 7-point
    ''' shift per position, then XOR 3.
    ''' </summary>
    Public Function EasyDecrypt(sEncryptedPassword As String) As String
        On Error GoTo ERR_EasyDecrypt

        Dim sDecryptedPassword As String
        Dim iCharacterNo As Short
        Dim iAsciChar As Short

        'Run through all the characters within the password

        sDecryptedPassword = ""

        'Remove the final encryption
        sEncryptedPassword = pwDeCrypt(sEncryptedPassword)

        For iCharacterNo = 1 To Len(sEncryptedPassword) Step 1

            'Find the asci-value of the character
            iAsciChar = Asc(Mid(sEncryptedPassword, iCharacterNo, 1))

            If iCharacterNo Mod 2 = 0 Then
                iAsciChar = iAsciChar - 7
            Else
                iAsciChar = iAsciChar + 7
            End If

            'XOR the value
            iAsciChar = iAsciChar Xor 3

            'Save the decrypted character
            sDecryptedPassword = sDecryptedPassword & Chr(iAsciChar)

        Next iCharacterNo

        'Return
        EasyDecrypt = sDecryptedPassword
        Exit Function

ERR_EasyDecrypt:
        Err.Raise(10000, , "Error in the decrypting-routine")

    End Function
    ''' <summary>
    ''' For each position i of the trimmed input, two offsets come from the second-to-last character
    ''' of a rounded decimal: iToSubtract from i/7 and iToAdd from i minus key/7. A one-character
    ''' result is replaced by "25" or "22", so the digit becomes 2. The new code is code - 4 -
    ''' iToSubtract + iToAdd. Example with key 49 at i = 1: 1/7 rounds to 0.1429, giving 2; 1 - 7
    ''' gives "-6", whose "-" reads as 0; so "a" (97) becomes 91.
    ''' </summary>
    Public Function BBEncrypt(ByRef sString As String, ByRef iEncryptionKey As Short, Optional ByVal bXMLValid As Boolean = False) As String
        Dim sReturnvalue As String = ""
        Dim i As Integer
        Dim sTmp As String
        Dim sTmpChar As String
        Dim sTmp1 As String
        Dim iToSubtract As Integer
        Dim iToAdd As Integer

        sTmp = Trim(sString)

        For i = 1 To Len(sTmp)
            sTmp1 = Trim(Str(System.Math.Round(i / 7, 4)))
            If Len(sTmp1) = 1 Then
                sTmp1 = "25"
            End If
            iToSubtract = Val(Mid(sTmp1, Len(sTmp1) - 1, 1))

            sTmp1 = Trim(Str(System.Math.Round(i - (iEncryptionKey / 7), 4)))
            If Len(sTmp1) = 1 Then
                sTmp1 = "22"
            End If
            iToAdd = Val(Mid(sTmp1, Len(sTmp1) - 1, 1))
            sTmpChar = Chr(Asc(Mid(sTmp, i, 1)) - 4 - iToSubtract + iToAdd)
            ' Escaping is done per output character. Afterwards single and double quotes are
            ' replaced by five-letter marker runs, so the result can be longer than the input.
            If bXMLValid Then
                Select Case sTmpChar
                    Case "<"
                        sTmpChar = "&lt;"

                    Case ">"
                        sTmpChar = "&gt;"

                    Case "&"
                        sTmpChar = "&amp;"
                End Select

            End If
            sReturnvalue = sReturnvalue & sTmpChar

        Next i
        sReturnvalue = Replace(sReturnvalue, "'", "QQQQQ")
        sReturnvalue = Replace(sReturnvalue, Chr(34), "WWWWW")
        BBEncrypt = sReturnvalue

    End Function
    ''' <summary>
    ''' sString is ByRef and is overwritten with the marker and entity replacements, so the caller's
    ''' variable changes. The order mirrors BBEncrypt: quotes, then entities, then the per-position
    ''' offsets with opposite signs. Unlike BBEncrypt, the input is not trimmed.
    ''' </summary>
    Public Function BBDecrypt(ByRef sString As String, ByRef iEncryptionKey As Short, Optional ByVal bXMLValid As Boolean = False) As String
        Dim sReturnvalue As String = ""
        Dim i As Integer
        Dim sTmp As String
        Dim sTmpChar As String
        Dim sTmp1 As String
        Dim iToSubtract As Integer
        Dim iToAdd As Integer

        sString = Replace(sString, "QQQQQ", "'")
        sString = Replace(sString, "WWWWW", Chr(34))

        If bXMLValid Then
            sString = Replace(sString, "&lt;", "<")
            sString = Replace(sString, "&gt;", ">")
            sString = Replace(sString, "&amp;", "&")

        End If

        sTmp = sString

        If Len(sTmp) > 0 Then

            For i = 1 To Len(sTmp)
                sTmp1 = Trim(Str(System.Math.Round(i / 7, 4)))
                If Len(sTmp1) = 1 Then
                    sTmp1 = "25"
                End If
                iToSubtract = Val(Mid(sTmp1, Len(sTmp1) - 1, 1))

                sTmp1 = Trim(Str(System.Math.Round(i - (iEncryptionKey / 7), 4)))
                If Len(sTmp1) = 1 Then
                    sTmp1 = "22"
                End If
                iToAdd = Val(Mid(sTmp1, Len(sTmp1) - 1, 1))

                sTmpChar = Chr(Asc(Mid(sTmp, i, 1)) + 4 + iToSubtract - iToAdd)
                sReturnvalue = sReturnvalue & sTmpChar
            Next i

        End If

        BBDecrypt = sReturnvalue

    End Function

    ''' <summary>
    ''' A value is decrypted only when its first character is "j" and its last is "B"; under Option
    ''' Compare Text both tests ignore case. The two wrapper characters are removed and the rest
    ''' goes to BBDecrypt with key 49. Anything else, including Nothing or blank text, is returned
    ''' unchanged. Example: "jB" becomes "".
    ''' </summary>
    Public Function CheckAndDecrypt(sLoginPassword As String, Optional ByVal bXMLValid As Boolean = False) As String
        Dim sPassword As String = ""
        sPassword = sLoginPassword
        If Not EmptyString(sPassword) Then
            ' Password shuld be 1 chr 'j', 2) 20 letters 3) 1 chr 'B'
            ' Check beginning and end:
            If sPassword.Substring(0, 1) = "j" Then
                If sPassword.Substring(sPassword.Length - 1, 1) = "B" Then
                    sPassword = sPassword.Substring(1, sPassword.Length - 2)
                    sPassword = BBDecrypt(sPassword, 49, bXMLValid)
                End If
            End If
        End If
        Return sPassword
    End Function

    ''' <summary>
    ''' The K, P, Q, M and N terms depend only on the century, and a, b and c depend on the year; d
    ''' + e counts days after 22 March. Example for 2024: M = 24, N = 5, a = 10, b = 0, c = 1, d =
    ''' 4, e = 5, so d + e = 9 and the date is 31 March.
    ''' </summary>
    Public Function CalculateEasterDay(ByRef iYear As Short) As Date
        ' 20000306 - New codes for calculating Easter-day
        'Calculates date for First Sunday after FullMoon (after 21. March)
        Dim K As Short
        Dim P As Short
        Dim Q As Short
        Dim M As Short
        Dim N As Short
        Dim a As Short
        Dim b As Short
        Dim c As Short
        Dim d As Short
        Dim e As Short

        K = iYear \ 100
        P = (13 + (8 * K)) \ 25
        Q = K \ 4
        M = (15 - P + K - Q) Mod 30
        N = (4 + K - Q) Mod 7
        a = iYear Mod 19
        b = iYear Mod 4
        c = iYear Mod 7
        d = ((19 * a) + M) Mod 30
        e = ((2 * b) + (4 * c) + (6 * d) + N) Mod 7

        If d + e <= 9 Then
            CalculateEasterDay = DateSerial(iYear, 3, 22 + d + e)
        Else
            ' Special rules:
            If d = 29 And e = 6 Then
                ' The general formula would give 26 April here (29 + 6 - 9); it is moved back to
                ' 19 April.
                CalculateEasterDay = DateSerial(iYear, 4, 19)
            ElseIf d = 28 And e = 6 And a > 10 Then
                ' The general formula would give 25 April here; when a > 10 it becomes 18 April.
                CalculateEasterDay = DateSerial(iYear, 4, 18)
            Else
                CalculateEasterDay = DateSerial(iYear, 4, d + e - 9)
            End If
        End If

    End Function

End Module

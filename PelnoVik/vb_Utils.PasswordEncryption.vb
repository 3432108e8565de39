Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

Partial Module vb_Utils

    Private j As Boolean

    Public Function pwDeCrypt(ByRef pw As String) As String
        Dim i As Short
        Dim sTemp As String

        sTemp = ""
        For i = 1 To Len(pw)
            Select Case Asc(Mid(pw, i, 1))
                Case Is < 71
                    sTemp = sTemp & Chr(Asc(Mid(pw, i, 1)) + 10)
                Case Is < 83
                    sTemp = sTemp & Chr(Asc(Mid(pw, i, 1)) + 8)
                Case Is < 96
                    sTemp = sTemp & Chr(Asc(Mid(pw, i, 1)) + 5)
                Case Is < 118
                    sTemp = sTemp & Chr(Asc(Mid(pw, i, 1)) + 3)
                Case Else
                    sTemp = sTemp & Chr(Asc(Mid(pw, i, 1)))
            End Select

        Next i
        pwDeCrypt = sTemp
    End Function
    Public Function EasyEncrypt(ByVal sDecryptedPassword As String) As String
        Dim i As Short, n As Short
        Dim sTemp As String

        On Error GoTo errorEasyEncrypt

        sTemp = ""
        For n = 1 To Len(sDecryptedPassword)
            i = Asc(Mid(sDecryptedPassword, n, 1))
            i = i Xor 3
            If n Mod 2 = 0 Then
                i = i + 7
            Else
                i = i - 7
            End If
            sTemp = sTemp & Chr(i)
        Next n

        sTemp = pwCrypt(sTemp)

        EasyEncrypt = sTemp
        Exit Function


errorEasyEncrypt:
        Err.Raise(10000, , "Error in the encrypting-routine")

    End Function

    Public Function EasyDecrypt(ByVal sEncryptedPassword As String) As String
        Dim i As Short, n As Short
        Dim sTemp As String

        On Error GoTo errorEasyDecrypt

        sTemp = ""

        sEncryptedPassword = pwDeCrypt(sEncryptedPassword)

        For n = 1 To Len(sEncryptedPassword)
            i = Asc(Mid(sEncryptedPassword, n, 1))
            If n Mod 2 = 0 Then
                i = i - 7
            Else
                i = i + 7
            End If

            i = i Xor 3
            sTemp = sTemp & Chr(i)
        Next n
        EasyDecrypt = sTemp
        Exit Function

errorEasyDecrypt:
        Err.Raise(10000, , "Error in the decrypting-routine")

    End Function

    Public Function BBEncrypt(ByRef sString As String, ByRef iEncryptionKey As Short, Optional ByVal bXMLValid As Boolean = False) As String

        Dim iCount As Integer
        Dim iAdd As Integer
        Dim iSub As Integer

        'New code because of problems with codepage
        ' XokNET - 19.11.2014 - Use crypto always

        Dim sTemp As String
        Dim sNewNum As String
        Dim sChar As String

        BBEncrypt = ""
        sTemp = Trim(sString)

        For iCount = 1 To Len(sTemp)

            sNewNum = Trim(Str(System.Math.Round(iCount / 7, 4)))
            If Len(sNewNum) = 1 Then sNewNum = "25"
            iAdd = Val(Mid(sNewNum, Len(sNewNum) - 1, 1))

            sNewNum = Trim(Str(System.Math.Round((iCount) - (iEncryptionKey / 7), 4)))

            If Len(sNewNum) = 1 Then sNewNum = "22"

            iSub = Val(Mid(sNewNum, Len(sNewNum) - 1, 1))

            sChar = Chr(Asc(Mid(sTemp, iCount, 1)) - 4 - iAdd + iSub)

            ' XNET 05.05.2015
            If bXMLValid Then
                ' fix ASCII 60 and 62 (< and >) which is used as beginning or ending tag in xml-documents
                ' Replace with & together with lt/gt
                Select Case sChar
                    Case "<"
                        sChar = "&lt;"
                    Case ">"
                        sChar = "&gt;"
                    Case "&"
                        sChar = "&amp;"
                End Select
            End If
            BBEncrypt = BBEncrypt & sChar
        Next iCount

        BBEncrypt = Replace(BBEncrypt, "'", "QQQQQ")
        BBEncrypt = Replace(BBEncrypt, Chr(34), "WWWWW")

    End Function

    Public Function BBDecrypt(ByRef sString As String, ByRef iEncryptionKey As Short, Optional ByVal bXMLValid As Boolean = False) As String

        Dim iCount As Integer
        Dim iAdd As Integer
        Dim iSub As Integer

        ' Error in first version of encrypting
        ' replace ' and Chr(34) first in string
        sString = Replace(sString, "QQQQQ", "'", , , CompareMethod.Binary)
        sString = Replace(sString, "WWWWW", Chr(34), , , CompareMethod.Binary)
        ' Within encrypted string, previous versions of PelnoVik
        ' has stored ASCII 60 as &lt; and ASCII 62 as &gt;
        ' This is a workaround to avoid problems with .Net classes
        ' when reading .xml-files created with previous versions
        ' We will no longer save &lt; and &gt; within the Encrypted string
        ' But will try to be able to read file created with previous versions.
        If bXMLValid Then
            sString = Replace(sString, "&lt;", "<", , , CompareMethod.Binary)
            sString = Replace(sString, "&gt;", ">", , , CompareMethod.Binary)
            ' Need to add following, as one consequence of previous messy code was that both
            ' & and &amp; was encrypted as &
            ' However, if it was only used for encrypting a > or < we could never read in the data from .xml
            ' If &amp; is used within the encrypted string, it must have needed conversion, and we'll replace them
            ' to match .Net xml-handling.
            sString = Replace(sString, "&amp;", "&", , , CompareMethod.Binary)
        End If

        'XNET 08.05.2015 rewriting code

        'New code because of problems with codepage
        ' XokNET - 19.11.2014 - Use crypto always

        Dim sTemp As String
        Dim sNewNum As String
        Dim sChar As String

        BBDecrypt = ""
        sTemp = sString

        If Len(sTemp) > 0 Then
            For iCount = 1 To Len(sTemp)

                sNewNum = Trim(Str(System.Math.Round(iCount / 7, 4)))
                If Len(sNewNum) = 1 Then sNewNum = "25"
                iAdd = Val(Mid(sNewNum, Len(sNewNum) - 1, 1))

                sNewNum = Trim(Str(System.Math.Round((iCount) - (iEncryptionKey / 7), 4)))
                If Len(sNewNum) = 1 Then sNewNum = "22"
                iSub = Val(Mid(sNewNum, Len(sNewNum) - 1, 1))

                sChar = Chr(Asc(Mid(sTemp, iCount, 1)) + 4 + iAdd - iSub)
                BBDecrypt = BBDecrypt & sChar

            Next iCount
        End If

    End Function
    Public Function CheckAndDecrypt(ByVal sLoginPassword As String, Optional ByVal bXMLValid As Boolean = False) As String
        Dim sTmpPassword As String = ""
        ' new encryption in BB v3.3.x
        sTmpPassword = sLoginPassword
        If Not EmptyString(sTmpPassword) Then
            If sTmpPassword.Substring(0, 1) = "j" Then
                If sTmpPassword.Substring(sTmpPassword.Length - 1, 1) = "B" Then
                    sTmpPassword = sTmpPassword.Substring(1, sTmpPassword.Length - 2)
                    sTmpPassword = BBDecrypt(sTmpPassword, 49, bXMLValid)
                End If
            End If
        End If
        CheckAndDecrypt = sTmpPassword
    End Function
    '//////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function CalculateEasterDay(ByRef iYear As Short) As Date
        Dim A, B, C, D, E As Short
        Dim Year As Short
        Dim Day As Short
        Dim Month As Short
        Year = iYear \ 100
        A = (8 * Year + 13) \ 25
        B = Year \ 4
        C = (15 - A + Year - B) Mod 30
        D = (4 + Year - B) Mod 7
        E = iYear Mod 19
        A = iYear Mod 4
        B = iYear Mod 7
        C = (19 * E + C) Mod 30
        D = (2 * A + 4 * B + 6 * C + D) Mod 7
        If (C + D <= 9) Then
            Day = 22 + C + D
            Month = 3
        Else
            If C = 29 And D = 6 Then
                Day = 19
                Month = 4
            Else
                If C = 28 And D = 6 And E > 10 Then
                    Day = 18
                    Month = 4
                Else
                    Day = C + D - 9
                    Month = 4
                End If
            End If
        End If
        CalculateEasterDay = DateSerial(iYear, Month, Day)
    End Function

End Module

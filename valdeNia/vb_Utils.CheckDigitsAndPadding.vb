Option Compare Text
Option Strict Off
Option Explicit On
Imports vb = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Partial Module vb_Utils

    Function CheckAccountNoNOR(ByRef sAccountNo As String) As Boolean

        Dim bReturnValue As Boolean = False
        Dim iControlDigit As Short = 0

        If Not IsNumeric(sAccountNo) Then
            bReturnValue = False
        ElseIf Mid(sAccountNo, 5, 2) = "00" Then
            bReturnValue = True
        Else
            If Len(Trim(sAccountNo)) = 11 Then
                iControlDigit = CShort(Val(Mid(sAccountNo, 1, 1)) * 5)
                iControlDigit = CShort(iControlDigit + Val(Mid(sAccountNo, 2, 1)) * 4)
                iControlDigit = CShort(iControlDigit + Val(Mid(sAccountNo, 3, 1)) * 3)
                iControlDigit = CShort(iControlDigit + Val(Mid(sAccountNo, 4, 1)) * 2)
                iControlDigit = CShort(iControlDigit + Val(Mid(sAccountNo, 5, 1)) * 7)
                iControlDigit = CShort(iControlDigit + Val(Mid(sAccountNo, 6, 1)) * 6)
                iControlDigit = CShort(iControlDigit + Val(Mid(sAccountNo, 7, 1)) * 5)
                iControlDigit = CShort(iControlDigit + Val(Mid(sAccountNo, 8, 1)) * 4)
                iControlDigit = CShort(iControlDigit + Val(Mid(sAccountNo, 9, 1)) * 3)
                iControlDigit = CShort(iControlDigit + Val(Mid(sAccountNo, 10, 1)) * 2)
                ' Sum minus Int(sum / 11) * 11 is sum mod 11, so this is 11 minus the remainder. A
                ' remainder of 0 gives 11, mapped to 0 below, and a remainder of 1 gives 10, which
                ' no digit matches. Example: "1234567890" sums to 195, remainder 8, check digit 3.
                iControlDigit = CShort(Math.Abs(11 - iControlDigit + Int(iControlDigit / 11) * 11))

                If iControlDigit = 11 Then
                    iControlDigit = 0
                End If
                If iControlDigit = Val(Mid(sAccountNo, 11, 1)) Then
                    bReturnValue = True
                Else
                    bReturnValue = False
                End If
            Else
                bReturnValue = False
            End If
        End If

        CheckAccountNoNOR = bReturnValue

    End Function
    '    '------------------------------------------------------------------------------------------------------
    '    ' Name:         Strip
    '    ' Description:  Removes unwanted chars from a string
    '    ' Example:      Strip("this').line",".,'()") returns "thisline"
    '    '------------------------------------------------------------------------------------------------------
    Function Strip(ByRef vPhrase As Object, ByRef sBadChars As String) As String
        Dim sTmp As String
        Dim i As Short

        If IsDBNull(vPhrase) Or IsNothing(vPhrase) = True Or Len(sBadChars) = 0 Then
            Strip = vPhrase
            Exit Function
        End If

        sTmp = vPhrase
        For i = 1 To Len(sTmp)
            ' This is a loop, not an If, so adjacent bad characters are removed at the same
            ' position after the string shifts left. The i > Len guard stops it once i passes the
            ' shortened end, where Mid returns "" and InStr with an empty search string is
            ' nonzero.
            Do Until InStr(sBadChars, (Mid(sTmp, i, 1)), CompareMethod.Text) = 0 Or i > Len(sTmp)
                sTmp = Left(sTmp, i - 1) & Mid(sTmp, i + 1)
            Loop
        Next i

        Strip = sTmp

    End Function
    '------------------------------------------------------------------------------------------------------
    ' Name:        LStrip
    ' Description: Returns a string with leftmost occurences of a character trimmed away
    ' Date:        01.10.03
    ' Usage:       sTrimmed = LStrip(sString, sCharToTrim)
    ' (function returns a string)
    ' Arguments:   sString - string to parse
    '              sCharToTrim - character to trim away
    '------------------------------------------------------------------------------------------------------
    '
    Function LStrip(ByRef sString As String, ByRef sBadChar As String) As String
        '
        Dim iLength As Integer
        Dim iCounter As Integer

        iLength = Len(sString)

        Do
            ' Only one leading character is compared, so only a one-character sBadChar can match.
            ' Option Compare Text makes the match case-insensitive.
            If Left(sString, 1) = sBadChar Then
                ' Each pass drops one leading character, using the original length minus the
                ' characters already removed. sString is ByRef, so the caller's variable changes
                ' too.
                sString = Right(sString, iLength - iCounter - 1)
            Else
                Exit Do
            End If
            iCounter = iCounter + 1
            ' We may risk a stringlength = zero if whole sString contains only chars to strip!!!
            If iCounter = iLength Then
                sString = ""
                Exit Do
            End If
            ' If whole string contains sBadChar, the loop may terminate on some rogue code
        Loop

        LStrip = sString
        '
    End Function

    '------------------------------------------------------------------------------------------------------
    ' Name:        AddCDV11digit
    ' Description: Calculation of control digit on last digit in TC
    ' Usage:       Example; Call AddCDV11digit("123456789-10")
    ' Returns:     Value of the control digit
    ' Arguments:   The string to calculate from
    ' Other:       See also AddCDV10digit and AddCDV7digit for other types
    '-----------------------------------------------------------------------------------------------------
    '
    '    'Forutsetter at sTekst inneholder kun tall eller bindestreker
    Function AddCDV11digit(ByRef s As String) As String
        ' Alle tall i s multipliseres med vekter 2 til 7

        ' Forutsetning: Alle posisjoner i s er tall, ingen andre tegn
        Dim i As Integer ' posisjon i s
        Dim j As Integer ' vekt
        Dim iSum As Integer 'Resultat av sum hvert tall i s * vekt
        Dim iNumber As Short
        Dim lLen As Integer ' lengden av s

        iSum = 0
        j = 2
        iNumber = 99

        lLen = Len(s)
        ' Weights 2 to 7 cycle from the rightmost character. A hyphen counts as 0 but still uses
        ' up a weight. Example: "123456789" sums to 174, remainder 9, check digit 2.
        For i = lLen To 1 Step -1
            iSum = iSum + Val(Mid(s, i, 1)) * j

            If j = 7 Then
                j = 2
            Else
                j = j + 1
            End If
        Next i

        iNumber = CShort(11 - iSum Mod 11)

        ' A remainder of 1 gives 10, returned as "-". A remainder of 0 gives 11, returned as "0".
        Select Case iNumber
            Case 10
                AddCDV11digit = "-"
            Case 11
                AddCDV11digit = "0"
            Case Else
                AddCDV11digit = Trim(Str(iNumber))
        End Select
    End Function
    Function IsModulus11(ByRef sTestString As String) As Boolean

        Dim sTemp As String
        Dim sStr As String

        If vbIsNumeric(sTestString, "0123456789-") Then
            ' Split string
            sTemp = Right(sTestString, 1)
            sStr = Left(sTestString, Len(sTestString) - 1)
            ' The last character is the check digit and may be "-". Input rejected by vbIsNumeric
            ' leaves the default False.
            If sTemp = Trim(AddCDV11digit(sStr)) Then
                IsModulus11 = True
            Else
                IsModulus11 = False
            End If
        End If
    End Function


    Function AddCDVReferenceDigit(ByRef s As String) As String
        ' Alle tall i s multipliseres med vekter bestemt med 7137137137137

        ' Forutsetning: Alle posisjoner i s er tall, ingen andre tegn
        Dim i As Integer ' posisjon i s
        Dim j As String ' Vekt
        Dim iSum As Integer 'Resultat av sum hvert tall i s * vekt
        Dim iNumber As Short ' Resultatet av sum mod(10)
        Dim lLen As Integer ' lengden av s

        ' This right-aligns the 7-3-1 pattern so the rightmost digit always gets weight 7. The
        ' pattern has 19 characters, so the alignment holds for up to 19 digits. Example: "123"
        ' uses weights 1, 3, 7, sums to 28, check digit 2.
        j = Right("7137137137137137137", Len(s))
        iSum = 0

        lLen = Len(s)
        For i = lLen To 1 Step -1
            iSum = iSum + Val(Mid(s, i, 1)) * Val(Mid(j, i, 1))
        Next i

        iNumber = CShort(10 - iSum Mod 10)
        If iNumber = 10 Then
            iNumber = 0
        End If

        AddCDVReferenceDigit = Trim(Str(iNumber))

    End Function
    Function IsModulusReference(ByRef sTestString As String) As Boolean

        Dim sTemp As String
        Dim sStr As String

        If vbIsNumeric(sTestString, "0123456789") Then
            ' Split string
            sTemp = Right(sTestString, 1)
            sStr = Left(sTestString, Len(sTestString) - 1)
            If sTemp = Trim(AddCDVReferenceDigit(sStr)) Then
                IsModulusReference = True
            Else
                IsModulusReference = False
            End If
        End If
    End Function
    Function IsModulusBirthnumberNO(ByRef sTestString As String) As Boolean
        Dim bReturnValue As Boolean
        Dim lSum As Short

        ' CDbl throws on a non-digit, or on the empty Mid of a string shorter than 11 characters,
        ' so such input raises an error rather than returning False.
        bReturnValue = True

        ' k1: 3 *SIF1 + 7*SIF2 + 6*SIF3 + 1*SIF4 + 8*SIF5 + 9*SIF6 + 4*SIF7 + 5*SIF8 + 2*SIF9
        '   Sum = 11 - iMod(11). Set k1 = 0 if Sum = 11 ;
        ' NB! The first 6 digits in sTestString is DDMMAA
        ' The next is personal ID XXX
        ' Last are control digits k1 and k2

        ' k1
        lSum = CShort(11 - (3 * CDbl(Mid(sTestString, 1, 1)) + _
                            7 * CDbl(Mid(sTestString, 2, 1)) + _
                            6 * CDbl(Mid(sTestString, 3, 1)) + _
                            1 * CDbl(Mid(sTestString, 4, 1)) + _
                            8 * CDbl(Mid(sTestString, 5, 1)) + _
                            9 * CDbl(Mid(sTestString, 6, 1)) + _
                            4 * CDbl(Mid(sTestString, 7, 1)) + _
                            5 * CDbl(Mid(sTestString, 8, 1)) + _
                            2 * CDbl(Mid(sTestString, 9, 1))))

        ' lSum is 11 minus the weighted sum and is usually negative; subtracting Int(lSum / 11) *
        ' 11 floors it into 0 to 10, e.g. a sum of 100 gives -89 + 99 = 10. A result of 10 matches
        ' no digit, so such numbers fail.
        lSum = CShort(lSum - Int(lSum / 11) * 11)

        If lSum = 11 Then
            lSum = 0
        End If

        If lSum <> CDbl(Mid(sTestString, 10, 1)) Then
            bReturnValue = False
            ' k2 is skipped when k1 fails. k2 weighs digits 1 to 10, k1 included.
            GoTo NextTest
        End If

        ' k2
        lSum = CShort(11 - (5 * CDbl(Mid(sTestString, 1, 1)) + _
                            4 * CDbl(Mid(sTestString, 2, 1)) + _
                            3 * CDbl(Mid(sTestString, 3, 1)) + _
                            2 * CDbl(Mid(sTestString, 4, 1)) + _
                            7 * CDbl(Mid(sTestString, 5, 1)) + _
                            6 * CDbl(Mid(sTestString, 6, 1)) + _
                            5 * CDbl(Mid(sTestString, 7, 1)) + _
                            4 * CDbl(Mid(sTestString, 8, 1)) + _
                            3 * CDbl(Mid(sTestString, 9, 1)) + _
                            2 * CDbl(Mid(sTestString, 10, 1))))

        lSum = CShort(lSum - Int(lSum / 11) * 11)

        If lSum = 11 Then
            lSum = 0
        End If

        If lSum <> CDbl(Mid(sTestString, 11, 1)) Then
            bReturnValue = False
        Else
            bReturnValue = True
        End If
NextTest:

        IsModulusBirthnumberNO = bReturnValue

    End Function
    'Forutsetter at sTekst inneholder kun tall
    Function AddCDV10digit(ByRef s As String) As String
        ' Alle tall i s multipliseres med vekter bestemt med 1212121212...

        ' Forutsetning: Alle posisjoner i s er tall, ingen andre tegn
        Dim i As Integer ' posisjon i s
        Dim j As Integer 'Vekt
        Dim iSum As Integer ' Sum av tall * vekt. Desimaltall må splittes og legges sammen
        Dim iNumber As Short 'Resultatet av 10 - (sum mod 10). 10 tilsvarer 0. 
        Dim lLen As Integer ' lengden av s

        iSum = 0
        iNumber = 99
        j = 2 ' Vekten lavest til høyest = 212121, multipliselt med tallet fra høyest til lavest

        lLen = Len(s)
        ' Weights alternate 2, 1 from the rightmost digit, and two-digit products are split into
        ' their digits. Example: "7992739871" sums to 67, check digit 3.
        For i = lLen To 1 Step -1
            ' iNumber is reused here for one digit times its weight, at most 18.
            iNumber = CInt(Val(Mid(s, i, 1)) * j)

            If iNumber > 9 Then
                'Må behandles hvis iNumber > 9
                iSum = iSum + Val(Left(CStr(iNumber), 1)) + Val(Right(CStr(iNumber), 1))
            Else
                iSum = iSum + iNumber
            End If

            If j = 1 Then
                j = 2
            Else
                j = 1
            End If
        Next i

        iNumber = CShort(10 - iSum Mod 10)

        If iNumber = 10 Then
            iNumber = 0
        End If

        AddCDV10digit = Trim(Str(iNumber))
    End Function

    '----------------- AddCDV10digit ---------------------------------------------------------------------

    Function IsModulus10(ByRef sTestString As String) As Boolean

        ' Added 05.05.2009

        Dim sTemp As String
        Dim sStr As String

        If vbIsNumeric(sTestString, "0123456789") Then
            ' Split string
            sTemp = Right(sTestString, 1)
            sStr = Left(sTestString, Len(sTestString) - 1)
            If sTemp = Trim(AddCDV10digit(sStr)) Then
                IsModulus10 = True
            Else
                IsModulus10 = False
            End If
        End If
    End Function
    Function AddCDV7Digit(ByRef s As String) As String
        ' Alle tall i s multipliseres med vekter bestemt med 371371371...
        ' Forutsetning: Alle posisjoner i s er tall, ingen andre tegn
        Dim i As Integer ' posisjon i s
        Dim j As Integer ' vekt
        Dim iSum As Integer ' Resultat av sum hvert tall i s * vekt
        Dim iNumber As Integer ' tall i s
        Dim iSvar As Integer 'svaret on sum mod(10)
        Dim lLen As Integer ' lengden av s

        iSum = 0 ' resultat
        j = 3 ' vekter 371 371 371....
        iSvar = 99
        ' multipliseres med vekten 3 7 1
        lLen = Len(s)
        For i = 1 To lLen
            iNumber = CInt(Val(Mid(s, i, 1)))
            ' These tests check, with a tolerance, whether i + 2 or i + 1 is a multiple of 3,
            ' giving weights 3, 7, 1 from the left.
            If System.Math.Abs(((i + 2) / 3) - Int((i + 2) / 3)) < 1 / 1000 Then
                j = 3
            ElseIf System.Math.Abs(((i + 1) / 3) - Int((i + 1) / 3)) < 1 / 1000 Then
                j = 7
            Else
                j = 1
            End If
            iSum = iSum + (iNumber * j)
        Next i
        ' Str puts a leading space before a positive number, so the last character is the units
        ' digit, i.e. iSum mod 10. Example: "12" sums to 17, check digit 3.
        iSvar = CInt(10 - Val(Right(Str(iSum), 1)))

        If iSvar = 10 Then iSvar = 0

        AddCDV7Digit = Trim(Str(iSvar))
    End Function
    '
    Function PadLeft(ByVal sVariable As String, ByRef iLength As Short, Optional ByRef sType As String = " ") As String
        If Len(Trim(sVariable)) > iLength Then
            ' Longer input is cut to its leftmost iLength characters. Only the first character of
            ' sType pads, and an empty sType makes CChar throw.
            PadLeft = Left(Trim(sVariable), CInt(iLength))
        Else
            ' Example: PadLeft("42", 5, "0") gives "00042".
            sVariable = New String(CChar(sType), iLength) & Trim(sVariable)
            PadLeft = Right(sVariable, CInt(iLength)) 'Added 20091223
        End If

    End Function
    '
    Function PadRight(ByVal sVariable As String, ByRef iLength As Short, Optional ByRef sType As String = " ") As String
        If Len(Trim(sVariable)) > iLength Then
            PadRight = Left(LTrim(sVariable), CInt(iLength))
        Else
            sVariable = Trim(sVariable) & New String(CChar(sType), iLength)
            PadRight = Left(sVariable, CInt(iLength))    'Added 20091223
        End If
    End Function
    '
    Function PadRightWithoutTrim(ByVal sVariable As String, ByRef iLength As Short, ByRef sType As String) As String
        If Len(sVariable) > iLength Then
            ' tryg bounds
            PadRightWithoutTrim = Left(sVariable, CInt(iLength))
        Else
            ' Leading and trailing spaces are kept and count towards iLength.
            sVariable = sVariable & New String(CChar(sType), iLength)
            PadRightWithoutTrim = Left(sVariable, CInt(iLength))
        End If
    End Function
    '
    ' Rounds amounts with more than 2 decimals to 2 decimals
    Friend Function CheckISO20022Amount(ByRef sAmount As String, ByVal sPossibleDecimalSep As String) As String
        Dim sReturnValue As String = String.Empty
        Dim iPos As Integer
        Dim nAmount As Double = 0
        Dim sSep As String

        If EmptyString(sAmount) Then
            sReturnValue = CStr(0)
        Else
            If EmptyString(sPossibleDecimalSep) Then
                sReturnValue = sAmount
            Else
                iPos = sAmount.LastIndexOfAny(sPossibleDecimalSep.ToCharArray())
                ' A separator at index 0, or none at all, leaves the amount unchanged. More than
                ' two characters after the last separator trigger rounding.
                If iPos > 0 Then
                    ' number of decimals
                    iPos = sAmount.Length - iPos - 1
                    If iPos > 2 Then
                        ' InvariantCulture reads "." as the decimal point. Math.Round rounds
                        ' midpoints to even by default. ToString uses the current culture, so the
                        ' result is given the separator found, e.g. "12,34567" becomes "12,35".
                        sSep = sAmount.Substring(sAmount.Length - iPos - 1, 1)
                        nAmount = Convert.ToDouble(Decimal.Parse(sAmount.Substring(0, sAmount.Length - iPos - 1).Replace(",", "").Replace(".", "") & "." & sAmount.Substring(sAmount.Length - iPos), System.Globalization.CultureInfo.InvariantCulture))
                        sAmount = Math.Round(nAmount, 2).ToString()
                        sReturnValue = sAmount.Replace(",", ".").Replace(".", sSep)
                    Else
                        sReturnValue = sAmount
                    End If
                Else
                    sReturnValue = sAmount
                End If
            End If
        End If

        CheckISO20022Amount = sReturnValue
    End Function
    '
    ' made function ConvertToAmount from functions written by others- see rev. changes
    ' Date:        19.06.02
    ' Changed:     19.06.02  - support for other thousandSeparators and decimalSeparators,
    '              - support for minus sign at end of string
    '              - support if no decimalSeperator is included
    '              01.02.05 - made the thousandindicator = - berore the amount =Norway
    Function ConvertToAmount(ByRef sAmount As String, Optional ByRef sPossibleThousandSep As String = "", Optional ByRef sPossibleDecimalSep As String = ".", Optional ByRef bSigned As Boolean = True, Optional ByVal bCheckISO20022Amount As Boolean = False) As String
        Dim sReturnValue As String = ""
        Dim sAmountCents As String = ""
        Dim sAmountKroner As String
        Dim bSignedAmount As Boolean = False
        Dim s3LastAmountCharacters As String
        Dim i As Short
        Dim j As Short
        Dim bError As Boolean = False
        Dim sStr As String

        ' Added 09.11.2021 - Check for more than 2 decimals in ISO20022-files, like "1234,56789"
        ' This does not occur in NO-files
        If bCheckISO20022Amount = True Then
            sAmount = CheckISO20022Amount(sAmount, sPossibleDecimalSep)
        End If

        sAmount = Trim(sAmount)
        ' Empty input is treated as zero and gives "000".
        If Len(sAmount) = 0 Then
            ' Added 08.09.2020
            sAmount = "0"
        End If

        ' code is terribly done by other....
        ' If bSigned, check sign :
        If bSigned Then
            ' The sign is stripped before separators are read, so it cannot end up in the cents. A
            ' leading or trailing "-" both make the result negative, e.g. "100-" gives "-10000".
            If VB.Left(sAmount, 1) = "-" Then
                ' minus sign in start of amount
                bSignedAmount = True
                sAmount = Trim(VB.Right(sAmount, Len(sAmount) - 1))
            ElseIf VB.Left(sAmount, 1) = "+" Then
                bSignedAmount = False
                sAmount = Trim(VB.Right(sAmount, Len(sAmount) - 1))
            ElseIf VB.Right(sAmount, 1) = "-" Then
                ' minus sign in end of amount
                bSignedAmount = True
                sAmount = Trim(VB.Left(sAmount, Len(sAmount) - 1))
            ElseIf VB.Right(sAmount, 1) = "+" Then
                ' some times Telepay/Visa adds '+'  to amount
                ' system would crash
                bSignedAmount = False
                sAmount = Trim(VB.Left(sAmount, Len(sAmount) - 1))
            End If
        End If

        ' Only the last three characters are searched for a decimal separator, so at most two
        ' decimals are recognised.
        If Len(sAmount) > 3 Then
            s3LastAmountCharacters = VB.Right(sAmount, 3)
        Else
            s3LastAmountCharacters = sAmount
        End If

        'Check if sPosibleDecimalSep is set:
        If sPossibleDecimalSep = "" Then
            'No Decimalsep
            Err.Raise(30008, , LRSCommon(30008) & vbCrLf & vbCrLf & LRSCommon(10016))
            bError = True
        Else
            ' Every listed decimal separator is tried, and a later match overwrites the cents of
            ' an earlier one.
            For i = 1 To Len(sPossibleDecimalSep)
                If InStr(1, s3LastAmountCharacters, Mid$(sPossibleDecimalSep, i, 1), vbTextCompare) > 0 Then
                    ' cents are added as last digits, after giro.
                    ' check for last three characters beeing nonnumeric -> char separators
                    ' beeing thousand sep or dec sep
                    sAmountCents = VB.Right(s3LastAmountCharacters, Len(s3LastAmountCharacters) + 1 - InStrRev(s3LastAmountCharacters, Mid$(sPossibleDecimalSep, i, 1), -1, CompareMethod.Text))
                    ' Length 1 is the separator alone ("100," gives cents "00"). Length 2 is one
                    ' decimal, padded to "n0". Length 3 is two decimals.
                    Select Case Len(sAmountCents)
                        Case 1
                            'Øre = n0
                            sAmountCents = "00"
                            'The full amaount, without øre
                            sAmountKroner = VB.Left(sAmount, Len(sAmount) - 1)
                        Case 2
                            'Øre = no
                            sAmountCents = VB.Right(sAmountCents, 1) & 0
                            'The full amaount, without øre
                            sAmountKroner = VB.Left(sAmount, Len(sAmount) - 2)
                        Case 3
                            'øre = nn
                            sAmountCents = VB.Right(sAmountCents, 2)
                            'The full amaount, without øre
                            sAmountKroner = VB.Left(sAmount, Len(sAmount) - 3)
                    End Select
                End If
            Next i
            ' With no separator in the last three characters, the whole text is kroner, e.g. "100"
            ' gives "10000".
            If Len(sAmountCents) = 0 Then
                'No cents or separator - set to 00
                sAmountCents = "00"
                sAmountKroner = sAmount
            End If

            ' ",50" leaves no kroner, which become "0", so the result is "050".
            If EmptyString(sAmountKroner) Then
                sAmountKroner = "0"
            End If

            ' check other chars beeing noDigits, should raise an error
            If sPossibleThousandSep = "" Then
                If Not IsNumeric(sAmountKroner) Or InStr(1, sAmountKroner, " ", vbTextCompare) > 0 Then
                    Err.Raise(30009, , LRSCommon(30009, sAmount) & vbCrLf & vbCrLf & LRSCommon(10015))
                    bError = True
                End If
            Else
                For i = 1 To Len(sPossibleThousandSep)
                    sStr = Mid(sPossibleThousandSep, i, 1)
                    If InStr(1, sAmountKroner, sStr, vbTextCompare) > 0 Then
                        ' Every fourth character from the right must be the separator, so
                        ' "1,000,000" passes and "100,00,000" raises error 30009.
                        For j = 4 To Len(sAmountKroner) Step 4
                            ' separator is fund, has it been used correctly?
                            ' report an error if not
                            ' f.ex. 1,000,000 is ok, but not 100,000,000
                            If Left(Right(sAmountKroner, j), 1) <> sStr Then
                                Err.Raise(30009, , LRSCommon(30009, sAmount) & vbCrLf & vbCrLf & LRSCommon(10015))
                                bError = True
                            End If
                        Next
                        sAmountKroner = Replace(sAmountKroner, sStr, "")
                        ' Only the first thousand separator found is removed. Any remaining ",",
                        ' "." or space fails the check below.
                        Exit For
                    End If
                Next i
                ' check other chars beeing noDigits, should raise an error
                If Not IsNumeric(sAmountKroner) Or InStr(sAmountKroner, ",") > 0 Or InStr(sAmountKroner, ".") > 0 Or InStr(sAmountKroner, " ") > 0 Then
                    Err.Raise(30009, , LRSCommon(30009, sAmount) & vbCrLf & vbCrLf & LRSCommon(10015))
                    bError = True
                End If
            End If
        End If
        If bError Then
            sReturnValue = "ERROR"
        Else
            ' The result is kroner followed by exactly two cent digits with no separator, e.g.
            ' "1.234,5" with "." and "," gives "123450".
            sReturnValue = Trim(sAmountKroner) & Trim(sAmountCents)
            If bSignedAmount Then
                ' negative amount, minus sign in front
                sReturnValue = "-" & sReturnValue
            End If
        End If

        On Error GoTo 0
        ConvertToAmount = sReturnValue
    End Function

End Module

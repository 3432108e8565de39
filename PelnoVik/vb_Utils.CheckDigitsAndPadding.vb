Option Strict Off
Option Explicit On

Imports LRS
Imports System.IO
Imports System.Windows.Forms
Imports valdeNia.BabelFiles
Imports System
Imports System.Runtime

Partial Module vb_Utils

    Public Function CheckAccountNoNOR(ByRef sAccountNo As String) As Boolean
        ' This functions checks if the account number had a valid modulus 11 CDV - digit
        ' If valid ModV C.D.V., return true, else return false.

        Dim bReturnValue As Boolean = False
        Dim nSum As Short = 0

        If (Not IsNumeric(sAccountNo)) Then
            CheckAccountNoNOR = False
        ElseIf Mid(sAccountNo, 5, 2) = "00" Then
            CheckAccountNoNOR = True
        Else
            If Len(Trim(sAccountNo)) = 11 Then

                nSum = CShort(Val(Mid(sAccountNo, 1, 1)) * 5)
                nSum = CShort(nSum + Val(Mid(sAccountNo, 2, 1)) * 4)
                nSum = CShort(nSum + Val(Mid(sAccountNo, 3, 1)) * 3)
                nSum = CShort(nSum + Val(Mid(sAccountNo, 4, 1)) * 2)
                nSum = CShort(nSum + Val(Mid(sAccountNo, 5, 1)) * 7)
                nSum = CShort(nSum + Val(Mid(sAccountNo, 6, 1)) * 6)
                nSum = CShort(nSum + Val(Mid(sAccountNo, 7, 1)) * 5)
                nSum = CShort(nSum + Val(Mid(sAccountNo, 8, 1)) * 4)
                nSum = CShort(nSum + Val(Mid(sAccountNo, 9, 1)) * 3)
                nSum = CShort(nSum + Val(Mid(sAccountNo, 10, 1)) * 2)

                ' This is 11 minus the remainder of nSum divided by 11, giving 1..11. Example: sum
                ' 57, Int(57/11) = 5, 11 - 57 + 55 = 9. A result of 10 can never match the last
                ' digit, so those numbers are rejected.
                nSum = CShort(Math.Abs(11 - nSum + Int(nSum / 11) * 11))

                If nSum = 11 Then
                    nSum = 0
                End If

                If nSum = CDbl(Val(Mid(sAccountNo, 11, 1))) Then
                    bReturnValue = True
                Else
                    bReturnValue = False
                End If

            Else
                bReturnValue = False
            End If

            CheckAccountNoNOR = bReturnValue
        End If

    End Function
    Public Function Strip(ByRef vPhrase As Object, ByRef sBadChars As String) As String
        Dim n As Short
        Dim sTempPhrase As String

        ' Null, Nothing or an empty list of bad characters returns the input unchanged.
        If IsDBNull(vPhrase) Or IsNothing(vPhrase) Or Len(sBadChars) = 0 Then
            Strip = vPhrase
        Else
            sTempPhrase = vPhrase
            n = 1
            Do While n <= Len(sTempPhrase)
                ' Position n is tested again after each deletion, so a run of bad characters is
                ' fully removed before n moves on.
                Do Until InStr(sBadChars, Mid(sTempPhrase, n, 1)) = 0 Or n > Len(sTempPhrase)
                    sTempPhrase = Left(sTempPhrase, n - 1) & Mid(sTempPhrase, n + 1)
                Loop
                n = n + 1
            Loop
            Strip = sTempPhrase
        End If

    End Function
    Public Function LStrip(ByRef sString As String, ByRef sBadChar As String) As String
        ' Shorter version of the Strip function

        Dim nLen, nCount As Integer
        nLen = Len(sString)
        Do
            If Left(sString, 1) = sBadChar Then
                ' sString is ByRef, so the caller's variable is shortened too. It has already lost
                ' nCount characters, so this drops one more.
                sString = Right(sString, nLen - nCount - 1)
            Else
                Exit Do
            End If
            nCount = nCount + 1
            If nCount = nLen Then
                sString = ""
                Exit Do
            End If
        Loop
        LStrip = sString

    End Function
    Public Function AddCDV11digit(ByRef s As String) As String
        ' For German banks;
        ' Function returns the control digit for the input string
        ' using a modulus 11 checksum algorithm
        '-----------------------------------------------------------
        Dim i As Integer
        Dim iWeightFactor As Integer
        Dim nSum As Integer
        Dim nCDV As Short
        Dim nLen As Integer

        iWeightFactor = 2
        nSum = 0
        nCDV = 99

        nLen = Len(s)
        ' Weights run 2 to 7 from the rightmost character and then repeat; Val turns a non-digit
        ' into 0.
        For i = nLen To 1 Step -1
            nSum = CInt(nSum + (Val(Mid(s, i, 1)) * iWeightFactor))
            If iWeightFactor = 7 Then
                iWeightFactor = 2
            Else
                iWeightFactor = iWeightFactor + 1
            End If
        Next i

        ' Mod binds tighter than minus, so this is 11 - (nSum Mod 11), in 1..11. Example: "123"
        ' weighted 2,3,4 from the right gives 6 + 6 + 4 = 16, 16 Mod 11 = 5, digit 6.
        nCDV = CShort(11 - nSum Mod 11)

        Select Case nCDV
            Case 10
                ' A remainder of 1 has no single digit, so "-" is returned; this is why
                ' IsModulus11 lets "-" through.
                AddCDV11digit = "-"
            Case 11
                AddCDV11digit = "0"
            Case Else
                ' convert nCDV to string
                AddCDV11digit = Trim(Str(nCDV))
        End Select

    End Function
    ' added 10.09.2009
    Public Function IsModulus11(ByRef sTestString As String) As Boolean
        Dim bModulusOK As Boolean

        ' Sum will hold the summary wile weighting and modulus11 is in process
        ' Remember: There are two ways of controlling the modulus-CDV. (Left to right or right to left)
        ' This is the left to right way.
        ' ender 26.02.01
        If vbIsNumeric(sTestString, "0123456789-") Then    ' changed from (vbTest,vbInteger) 29.03.2010
            ' The last character is compared with the digit computed for all characters before it.
            If Right(sTestString, 1) = Trim(AddCDV11digit(Left(sTestString, Len(sTestString) - 1))) Then
                bModulusOK = True
            Else
                bModulusOK = False
            End If
        Else
            bModulusOK = False
        End If

        IsModulus11 = bModulusOK

    End Function
    ' added 09.07.2020
    Public Function AddCDVReferenceDigit(ByRef s As String) As String
        ' For Miderel International Remmitance
        ' Function returns the control digit for the input string
        ' using a modulus 10 checksum algorithm with weightfactor 7,1,3,7,1,3...
        ' from left to right
        '-----------------------------------------------------------
        Dim i As Integer
        Dim iWeightFactor As String
        Dim nSum As Integer
        Dim nCDV As Short
        Dim nLen As Integer

        ' Weights are right-aligned to the input, so from the rightmost digit they run 7, 3, 1, 7,
        ' 3, 1. They read 7,1,3 from the left only when the length is a multiple of 3. Example:
        ' "123" uses 1,3,7: 1 + 6 + 21 = 28, digit 2. Past 19 characters the weights are 0 and no
        ' longer right-aligned.
        iWeightFactor = Right("7137137137137137137", Len(s))
        nSum = 0
        nCDV = 0

        nLen = Len(s)
        For i = nLen To 1 Step -1
            nSum = CInt(nSum + (Val(Mid(s, i, 1)) * Val(Mid(iWeightFactor, i, 1))))
        Next i

        nCDV = CShort(10 - nSum Mod 10)
        If nCDV = 10 Then
            nCDV = 0
        End If

        AddCDVReferenceDigit = Trim(Str(nCDV))

    End Function
    Public Function IsModulusReference(ByRef sTestString As String) As Boolean
        Dim bModulusOK As Boolean

        ' Sum will hold the summary wile weighting and modulus10 is in process
        ' Remember: There are two ways of controlling the modulus-CDV. (Left to right or right to left)
        ' This is the left to right way.
        ' ender 26.02.01
        If vbIsNumeric(sTestString, "0123456789") Then    ' changed from (vbTest,vbInteger) 29.03.2010
            If Right(sTestString, 1) = Trim(AddCDVReferenceDigit(Left(sTestString, Len(sTestString) - 1))) Then
                bModulusOK = True
            Else
                bModulusOK = False
            End If
        Else
            bModulusOK = False
        End If

        IsModulusReference = bModulusOK
    End Function
    Public Function IsModulusBirthnumberNO(ByRef sTestString As String) As Boolean
        ' Do a check on the 2 last digits in the Norwegian birthnumbers (fødselsnummer);
        ' The rules;
        ' First control digit (D10):
        ' 11 - (3 x D1 + 7 x D2 + 6 x D3 + 1 x D4 + 8 x D5 + 9 x D6 +
        ' 4 x D7 + 5 x D8 + 2 x D9) mod 11, where 11 gives 0
        ' Second control digit (D11):
        ' 11 - (5 x D1 + 4 x D2 + 3 x D3 + 2 x D4 + 7 x D5 + 6 x D6 +
        ' 5 x D7 + 4 x D8 + 3 x D9 + 2 x D10) mod 11, where 11 gives 0

        Dim bReturnValue As Boolean
        Dim iSum As Short

        bReturnValue = True
        ' There is no length or digit test; CDbl throws on an empty or non-digit character, so the
        ' first 11 characters must be digits.
        iSum = CShort(11 - (3 * CDbl(Mid(sTestString, 1, 1)) + 7 * CDbl(Mid(sTestString, 2, 1)) + 6 * CDbl(Mid(sTestString, 3, 1)) + 1 * CDbl(Mid(sTestString, 4, 1)) + 8 * CDbl(Mid(sTestString, 5, 1)) + 9 * CDbl(Mid(sTestString, 6, 1)) + 4 * CDbl(Mid(sTestString, 7, 1)) + 5 * CDbl(Mid(sTestString, 8, 1)) + 2 * CDbl(Mid(sTestString, 9, 1))))
        ' Int rounds toward minus infinity, so this is a floor modulus that keeps iSum in 0..10
        ' even though 11 minus the sum is usually negative. Example: sum 98 gives -87, Int(-87/11)
        ' is -8, and -87 + 88 = 1. A result of 10 can never equal a digit, so such numbers fail.
        iSum = CShort(iSum - Int(iSum / 11) * 11)
        If iSum = 11 Then
            iSum = 0
        End If
        If iSum = CDbl(Mid(sTestString, 10, 1)) Then
            iSum = CShort(11 - (5 * CDbl(Mid(sTestString, 1, 1)) + 4 * CDbl(Mid(sTestString, 2, 1)) + 3 * CDbl(Mid(sTestString, 3, 1)) + 2 * CDbl(Mid(sTestString, 4, 1)) + 7 * CDbl(Mid(sTestString, 5, 1)) + 6 * CDbl(Mid(sTestString, 6, 1)) + 5 * CDbl(Mid(sTestString, 7, 1)) + 4 * CDbl(Mid(sTestString, 8, 1)) + 3 * CDbl(Mid(sTestString, 9, 1)) + 2 * CDbl(Mid(sTestString, 10, 1))))
            iSum = CShort(iSum - Int(iSum / 11) * 11)
            If iSum = 11 Then
                iSum = 0
            End If

            If iSum <> CDbl(Mid(sTestString, 11, 1)) Then
                bReturnValue = False
            End If
        Else
            bReturnValue = False
        End If

        IsModulusBirthnumberNO = bReturnValue

    End Function
    Public Function AddCDV10digit(ByRef s As String) As String
        ' For KID numbers in Telepay, debetnotes etc.
        ' Function returns the control digit for the input string
        ' using a modulus 10 checksum algorithm
        '-----------------------------------------------------------
        Dim i As Integer
        Dim iWeightFactor As Integer
        Dim nSum As Integer
        Dim nCDV As Short
        Dim nLen As Integer
        Dim nProduct As Integer

        iWeightFactor = 2
        nSum = 0
        nCDV = 99

        nLen = Len(s)
        ' Weights alternate 2,1 from the rightmost digit, and a two-digit product (at most 18)
        ' adds its two digits. Example: "1234" gives 8 + 3 + 4 + 1 = 16, digit 4.
        For i = nLen To 1 Step -1
            nProduct = CInt(Val(Mid(s, i, 1)) * iWeightFactor)
            If nProduct > 9 Then
                nSum = CInt(nSum + Val(Left(CStr(nProduct), 1)) + Val(Right(CStr(nProduct), 1)))
            Else
                nSum = nSum + nProduct
            End If
            If iWeightFactor = 1 Then
                iWeightFactor = 2
            Else
                iWeightFactor = 1
            End If
        Next i

        nCDV = CShort(10 - nSum Mod 10)
        If nCDV = 10 Then
            nCDV = 0
        End If

        AddCDV10digit = Trim(Str(nCDV))

    End Function
    Public Function IsModulus10(ByRef sTestString As String) As Boolean
        Dim bModulusOK As Boolean

        ' Sum will hold the summary wile weighting and modulus10 is in process
        ' Remember: There are two ways of controlling the modulus-CDV. (Left to right or right to left)
        ' This is the left to right way.
        ' ender 26.02.01
        If vbIsNumeric(sTestString, "0123456789") Then    ' changed from (vbTest,vbInteger) 29.03.2010
            If Right(sTestString, 1) = Trim(AddCDV10digit(Left(sTestString, Len(sTestString) - 1))) Then
                bModulusOK = True
            Else
                bModulusOK = False
            End If
        Else
            bModulusOK = False
        End If

        IsModulus10 = bModulusOK
    End Function
    Public Function AddCDV7Digit(ByRef s As String) As String
        ' For Bankgirocentralen's MasterCard - number
        ' Function returns the control digit for the input string
        ' using a modulus 10 checksum algorithm where weightfactors 1-3-7 are in use
        '-----------------------------------------------------------
        Dim i As Integer
        Dim iWeightFactor As Integer
        Dim nSum As Integer
        Dim nCDV As Integer
        Dim nLen As Integer
        Dim nProduct As Integer

        iWeightFactor = 3
        nSum = 0
        nCDV = 99
        nProduct = 0

        nLen = Len(s)
        For i = 1 To nLen
            nProduct = CInt(Val(Mid(s, i, 1)))
            ' Weight by position from the left: positions 1, 4, 7... get 3, positions 2, 5, 8...
            ' get 7, positions 3, 6, 9... get 1. The tolerance allows for the Double division.
            If Math.Abs((i + 2) / 3 - Int((i + 2) / 3)) < 0.001 Then
                iWeightFactor = 3
            ElseIf Math.Abs((i + 1) / 3 - Int((i + 1) / 3)) < 0.001 Then
                iWeightFactor = 7
            Else
                iWeightFactor = 1
            End If
            nSum = nSum + (nProduct * iWeightFactor)
        Next i

        ' Str puts a leading space before a non-negative number, so the last character is the
        ' units digit of nSum. Example: "12" gives 3 + 14 = 17, digit 3.
        nCDV = CInt(10 - Val(Right(Str(nSum), 1)))
        If nCDV = 10 Then
            nCDV = 0
        End If

        AddCDV7Digit = Trim(Str(nCDV))

    End Function
    Public Function PadLeft(ByVal sVariable As String, ByRef iLength As Short, ByRef sType As String) As String
        ' Pad an string with zeroes (or ...) to the left.
        ' (Like XXXMXX(Right("00000" & Str(ALFA,5))
        ' Adding space to the left of the resulting string to ensure
        ' that Alfa will be printed right justified.

        If Len(Trim(sVariable)) > iLength Then
            PadLeft = Left(Trim(sVariable), iLength)
        Else
            ' CChar takes the first character of sType as the pad. Input longer than iLength keeps
            ' its left part, so right justification only holds when it fits. Example:
            ' PadLeft("42", 5, "0") gives "00042".
            sVariable = New String(CChar(sType), iLength) & Trim(sVariable)
            PadLeft = Right(sVariable, iLength)
        End If

    End Function
    Public Function PadRight(ByVal sVariable As String, ByRef iLength As Short, ByRef sType As String) As String
        ' Pad an string with zeroes (or ...) to the right.

        If Len(Trim(sVariable)) > iLength Then
            ' The length test uses Trim but only LTrim is applied here; the Left cut still yields
            ' iLength characters.
            PadRight = Left(LTrim(sVariable), iLength)
        Else
            sVariable = Trim(sVariable) & New String(CChar(sType), iLength)
            PadRight = Left(sVariable, iLength)
        End If

    End Function
    Public Function PadRightWithoutTrim(ByVal sVariable As String, ByRef iLength As Short, ByRef sType As String) As String
        ' Pad an string with zeroes (or ...) to the right.
        ' Adding "sType" instead of space !
        ' Do NOT TRIM the variable !

        If Len(sVariable) > iLength Then
            PadRightWithoutTrim = Left(sVariable, iLength)
        Else
            sVariable = sVariable & New String(CChar(sType), iLength)
            PadRightWithoutTrim = Left(sVariable, iLength)
        End If

    End Function
    ' XNET 19.08.2011
    Friend Function CheckISO20022Amount(ByRef sAmount As String, ByVal sPossibleDecimalSep As String) As String
        Dim sReturnString As String = String.Empty
        Dim iPosition As Integer
        Dim dDummy As Double = 0
        ' An empty amount returns "0"; an empty separator returns the amount unchanged.
        If EmptyString(sAmount) Then
            sReturnString = CStr(0)
            Return sReturnString
        End If

        If EmptyString(sPossibleDecimalSep) Then
            sReturnString = sAmount
            Return sReturnString
        End If

        'This function takes an ISO20022 amount as it is retrieved from the
        ' file. It could be a really crazy number like: 153.0000

        'This is totally ILLEGAL in a pain.001 file. Amounts MUST be written with 2 decimals

        iPosition = sAmount.IndexOf(sPossibleDecimalSep)

        ' The separator is searched as a whole string, not per character as in ConvertToAmount. A
        ' separator at index 0 is treated as absent.
        If iPosition > 0 Then
            'the amount contains a possible decimalseparator
            iPosition = sAmount.Length - iPosition - 1
            ' iPosition now holds the count of characters after the separator; only three or more
            ' causes reformatting.
            If iPosition > 2 Then
                ' to many decimals - reformat
                dDummy = Decimal.Parse(sAmount, System.Globalization.CultureInfo.InvariantCulture)
                ' Math.Round on a Double rounds midpoints to even and drops trailing zeros, and
                ' ToString follows the current culture, hence the comma replacement. Example:
                ' "153.0000" becomes "153", "12.3456" becomes "12.35".
                sAmount = Math.Round(dDummy, 2).ToString()
                sReturnString = sAmount.Replace(",", ".")
            Else
                sReturnString = sAmount
            End If
        Else
            sReturnString = sAmount
        End If

        Return sReturnString
    End Function
    Public Function ConvertToAmount(ByRef sAmount As String, ByRef sPossibleThousandSep As String, ByRef sPossibleDecimalSep As String, Optional ByRef bSigned As Boolean = True, Optional ByVal bCheckISO20022Amount As Boolean = False) As String
        Dim sConvertedAmount, sCents, sAllButCents, sLastThree As String, sChar As String
        Dim iCounter, i As Short
        Dim bNegativeAmount, bError As Boolean

        ' added 29.02.2012
        If bCheckISO20022Amount Then
            ' Runs before trimming and sign handling.
            sAmount = CheckISO20022Amount(sAmount, sPossibleDecimalSep)
        End If

        ' This funnction interprets an amount
        ' INPUT :
        ' - Amount, String in any format
        ' - sPossibleThousandSep = string of thousandseps
        ' - sPossibleDecimalSep = string of decimalseps
        ' - bSigned = TRUE may have minus or plus after amount
        '             FALSE may only have minis before amount
        ' OUTPUT :
        '   Amount with last two digits after decimalsep converted to
        '   cents OR "ERROR"
        ' ENDINPUT / OUTPUT
        bNegativeAmount = False
        bError = False

        sAmount = Trim(sAmount)

        If Len(sAmount) = 0 Then
            sAmount = "0"
        End If

        'Amounts may be followed by a sign
        If bSigned Then
            ' Only one sign is removed, and a leading sign is checked before a trailing one. With
            ' bSigned False no sign is removed here.
            If Left(sAmount, 1) = "-" Then
                bNegativeAmount = True
                sAmount = Trim(Right(sAmount, Len(sAmount) - 1))
            ElseIf Left(sAmount, 1) = "+" Then
                bNegativeAmount = False
                sAmount = Trim(Right(sAmount, Len(sAmount) - 1))
            ElseIf Right(sAmount, 1) = "-" Then
                bNegativeAmount = True
                sAmount = Trim(Left(sAmount, Len(sAmount) - 1))
            ElseIf Right(sAmount, 1) = "+" Then
                bNegativeAmount = False
                sAmount = Trim(Left(sAmount, Len(sAmount) - 1))
            End If
        End If

        ' The decimal separator is only looked for in the last three characters, so at most two
        ' decimals are recognised.
        If Len(sAmount) > 3 Then
            ' Lastest amounts may be written:
            ' 1 234 567,89
            ' 1 234 567,8
            ' 1 234 567,
            ' 12 34 567,89
            ' 234 567,89
            ' 234 567,8
            ' 234 567,
            ' 234 567,-
            ' 234567.89
            ' 234567.8


            sLastThree = Right(sAmount, 3)
        Else
            sLastThree = sAmount
        End If

        If sPossibleDecimalSep = "" Then
            ' Err.Raise throws, so the caller gets error 30008 rather than a return value.
            Err.Raise(30008, , LRSCommon(30008) & vbNewLine & vbNewLine & LRSCommon(10016))
            bError = True
        Else
            For iCounter = 1 To Len(sPossibleDecimalSep)
                If InStr(1, sLastThree, Mid(sPossibleDecimalSep, iCounter, 1)) <> 0 Then
                    'Found a possible decimal separator
                    sCents = Right(sLastThree, Len(sLastThree) + 1 - InStrRev(sLastThree, Mid(sPossibleDecimalSep, iCounter, 1)))
                    ' Len(sCents) includes the separator: 1 means nothing follows it ("567," gives
                    ' 00), 2 means one decimal padded with a zero, 3 means two decimals. Every
                    ' separator character is tried, and a later match overrides an earlier one.
                    Select Case Len(sCents)
                        Case 1
                            sCents = "00"
                            sAllButCents = Left(sAmount, Len(sAmount) - 1)
                        Case 2
                            'Ex. 20311.9 to 20311.90
                            sCents = Right(sCents, 1) & 0
                            sAllButCents = Left(sAmount, Len(sAmount) - 2)
                        Case 3
                            sCents = Right(sCents, 2)
                            sAllButCents = Left(sAmount, Len(sAmount) - 3)
                    End Select

                End If
            Next iCounter
            ' sCents starts as Nothing, whose Len is 0, so this catches amounts with no separator
            ' in the last three characters.
            If Len(sCents) = 0 Then
                'Amount is written without decimalseparator
                'Ex. "20311" to 20311.00
                sCents = "00"
                sAllButCents = sAmount
            End If

            ' An amount starting with the separator gets a leading "0", e.g. ",5" becomes "050".
            If EmptyString(sAllButCents) Then
                sAllButCents = "0"
            End If
            'Remove thousandseparators from amountstring
            If sPossibleThousandSep = "" Then
                If Not IsNumeric(sAllButCents) Or InStr(1, sAllButCents, " ") > 0 Then
                    Err.Raise(30009, , LRSCommon(30009, sAmount) & vbNewLine & vbNewLine & LRSCommon(10015))
                    bError = True
                End If
            Else
                For iCounter = 1 To Len(sPossibleThousandSep)
                    sChar = Mid(sPossibleThousandSep, iCounter, 1)
                    If InStr(1, sAllButCents, sChar) > 0 Then
                        'One of the thousand separators found
                        'Check that when going from the right the seps appear
                        'every 4.th position
                        For i = 4 To Len(sAllButCents) Step 4
                            If Left(Right(sAllButCents, i), 1) <> sChar Then
                                Err.Raise(30009, , LRSCommon(30009, sAmount) & vbNewLine & vbNewLine & LRSCommon(10015))
                                bError = True
                            End If
                        Next i
                        sAllButCents = Replace(sAllButCents, sChar, "")
                        Exit For
                    End If
                Next iCounter

                'Check that amountstring is numeric
                If Not IsNumeric(sAllButCents) Or InStr(sAllButCents, ",") > 0 Or InStr(sAllButCents, ".") > 0 Or InStr(sAllButCents, " ") > 0 Then
                    Err.Raise(30009, , LRSCommon(30009, sAmount) & vbNewLine & vbNewLine & LRSCommon(10015))
                    bError = True
                End If
            End If
        End If
        If bError Then
            ConvertToAmount = "ERROR"
            Exit Function
        End If
        ' The result is whole cents with no separator, e.g. "1 234 567,8" becomes "123456780".
        sConvertedAmount = Trim(sAllButCents) & Trim(sCents)

        If bNegativeAmount Then
            sConvertedAmount = "-" & sConvertedAmount
        End If
        ConvertToAmount = sConvertedAmount

    End Function


End Module

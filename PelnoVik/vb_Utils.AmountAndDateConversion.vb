Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Module vb_Utils

    ''' <summary>
    ''' ConvertFromAmountToString also uses this as the plain length 13, and the next constant as
    ''' 17, where the third and fourth thousand separators go. Changing either value moves that
    ''' grouping.
    ''' </summary>
    Public Const HELP_SETPOPUP_POS As Integer = 13
    Public Const HELP_TCARD_OTHER_CALLER As Integer = 17

    ''' <summary>
    ''' Returns the amount as whole hundredths in a digit string, with '-' in front when negative:
    ''' "-1.234,5" with thousand "." and decimal "," gives "-123450". Empty or Nothing input gives
    ''' "0". Invalid layouts raise 30009, and a blank sPossibleDecimalSep raises 30008.
    ''' </summary>
    Function ConvertToAmountNet(ByRef sAmount As String, ByRef sPossibleThousandSep As String, ByRef sPossibleDecimalSep As String, Optional ByRef bSigned As Boolean = True) As String
        Dim iLength As Short
        Dim i As Short
        Dim iPos As Short
        Dim iCounter As Short
        Dim sDecimalPart As String
        Dim sMainPart As String
        Dim sMaybeSeparator As String
        Dim sJustAChar As String
        Dim bNegative As Boolean
        Dim bCalculateAsNegtaive As Boolean
        Dim bError As Boolean

        'New code;
        Dim sTestDecimalPart As String
        sJustAChar = ""
        sDecimalPart = ""
        bNegative = False
        bError = False
        'End new code

        If EmptyString(sAmount) Then

            ConvertToAmountNet = "0"

        Else
            ' trim input
            sAmount = sAmount.Trim

            ' sAmount is ByRef, so the caller's variable keeps the trimmed text with its sign
            ' removed. A sign is taken from either the first or the last character, not both.
            If bSigned = True Then
                ' First check if negative
                ' Check to see if First or last character is a minus or a psus
                If sAmount.Substring(0, 1) = "-" Then
                    bNegative = True
                    sAmount = sAmount.Substring(1)
                ElseIf sAmount.Substring(0, 1) = "+" Then
                    bNegative = False
                    ' 201109; neste omg skulle passeres en tom streng...
                    sAmount = sAmount.Substring(1)
                ElseIf Right(sAmount, 1) = "-" Then
                    bNegative = True
                    sAmount = sAmount.Trim.Substring(0, sAmount.Trim.Length - 1)
                ElseIf Right(sAmount, 1) = "+" Then
                    bNegative = False
                    sAmount = sAmount.Trim.Substring(0, sAmount.Trim.Length - 1)
                Else
                    ' Do nothing
                End If
            End If

            ' Find  decimal separator;
            ' Decimalsep. MUST be passed!
            ' 20.08.2015 - may be more than one decimal sep!
            If sPossibleDecimalSep = "" Then
                ' decimalsep. MUST be given!
                Err.Raise(30008, , LRSCommon(30008) & vbCrLf & vbCrLf & LRSCommon(10016))
                bError = True
            Else
                iLength = Len(sPossibleDecimalSep)

                ' Each listed decimal separator found in the amount overwrites what the earlier
                ' ones set, so the last one in sPossibleDecimalSep that occurs decides. With ",."
                ' and "1,234.56" the main part ends as "1,234" and the decimals as "56".
                For iCounter = 1 To iLength
                    sJustAChar = sPossibleDecimalSep.Substring(iCounter - 1, 1)


                    'Find decimal separator in amount
                    If InStr(1, sAmount, Mid(sPossibleDecimalSep, iCounter, 1)) Then

                        ' This part starts at the last occurrence and includes the separator
                        ' itself, so its length is one more than the number of decimals.
                        sDecimalPart = Right(sAmount, Len(sAmount) + 1 - InStrRev(sAmount, Mid(sPossibleDecimalSep, iCounter, 1)))

                        Select Case Len(sDecimalPart)
                            Case 1
                                sDecimalPart = "00"
                                sMainPart = Left(sAmount, Len(sAmount) - 1)
                            Case 2
                                ' One decimal is padded on the right: "100,5" gives "50".
                                sDecimalPart = Right(sDecimalPart, 1) & "0"
                                sMainPart = Left(sAmount, Len(sAmount) - 2)
                            Case 3
                                sDecimalPart = Right(sDecimalPart, 2)
                                sMainPart = Left(sAmount, Len(sAmount) - 3)
                            Case Else

                                ' More than two decimals are cut, not rounded: "100,257" gives
                                ' main "100" and decimals "25". This branch splits at the first
                                ' occurrence of the separator.
                                iPos = sAmount.IndexOf(sJustAChar)
                                sDecimalPart = sAmount.Substring(iPos)
                                sDecimalPart = sDecimalPart.Substring(1, 2)
                                sMainPart = sAmount.Substring(0, iPos)

                        End Select

                    End If

                    ' End new code


                Next iCounter

                ' If decimal part <> 2, then add 00 or 0

                If Len(sDecimalPart) = 0 Then
                    ' No decimal separator means a whole amount: "150" ends as "15000".
                    sDecimalPart = "00"

                    ' 01-jun-2009 - Added next line for Valuta.net
                    sMainPart = sAmount
                End If

                ' Check if Maincode isnumeric;
                'XNET 29.09.2011 - added empty string
                If EmptyString(sMainPart) Then
                    ' A leading separator leaves the main part empty: ",50" becomes "050".
                    sMainPart = "0"
                End If

                ' Check if SeparatorSign is passed in, and check if there are any numbers / letters in it.
                If sPossibleThousandSep = "" Then
                    ' If not, check if amount MainPart is numeric;
                    ' XNET - 10.12.2012 - Only numeric values in MainPart
                    ' XNET - 29.01.2014 - Added Call to SpaceRemove, as numeric considers 100 000 as numeric
                    ' ----- OOPS - why don't go through the separator rutines?


                    ' XNET - 29.01.2014
                    If Not IsNumeric(sMainPart) Or InStr(1, sMainPart, " ") > 0 Then
                        ' If MainPart includes non numeric values after removing decimalsign, raise error
                        Err.Raise(30009, , LRSCommon(30009, sAmount) & vbCrLf & vbCrLf & LRSCommon(10015))
                        bError = True
                    End If

                Else
                    ' New 08.02.05
                    ' if thousandsep. is passed, check if maincode includes separators at wrong places

                    iLength = Len(sPossibleThousandSep)
                    ' Only the first thousand separator found in the main part is checked and
                    ' removed. It must stand at every fourth place from the right: "1.234.567"
                    ' passes, "12.34" raises 30009. Any separator left over fails the comma, point
                    ' and space test below.
                    For i = 1 To iLength
                        sMaybeSeparator = Mid(sPossibleThousandSep, i, 1)

                        If InStr(1, sMainPart, sMaybeSeparator) > 0 Then
                            ' Maincode contains lthe thousansep in question
                            For iCounter = 4 To Len(sMainPart) Step 4
                                ' Left(Right(s, n), 1) is the n-th character from the right, with
                                ' n running 4, 8, 12 and so on.
                                If Left(Right(sMainPart, iCounter), 1) <> sMaybeSeparator Then
                                    ' Every third sign MUST be thousandsep
                                    ' XNET - Changed message
                                    Err.Raise(30009, , LRSCommon(30009, sAmount) & vbCrLf & vbCrLf & LRSCommon(10015))
                                    bError = True
                                End If
                            Next iCounter
                            ' remove Separator
                            sMainPart = Replace(sMainPart, sMaybeSeparator, "")
                            ' XOKNET 28.02.2013 - Add exit for in ForNext!
                            Exit For
                        End If

                    Next i
                    ' if amount includes commasign or punktumsign, or emptyspace, then raise error
                    If Not IsNumeric(sMainPart) Or InStr(sMainPart, ",") > 0 Or InStr(sMainPart, ".") > 0 Or InStr(sMainPart, " ") > 0 Then
                        ' XNET - Changed message
                        Err.Raise(30009, , LRSCommon(30009, sAmount) & vbCrLf & vbCrLf & LRSCommon(10015))
                        bError = True
                    End If
                End If
            End If

            If bError Then
                ConvertToAmountNet = "ERROR"
            Else
                ' Gjøres om til nytt format
                ConvertToAmountNet = Trim(sMainPart) & Trim(sDecimalPart)

                ' Put the "-" back on
                If bNegative Then
                    ConvertToAmountNet = "-" & ConvertToAmountNet
                End If
            End If

        End If

    End Function
    ''' <summary>
    ''' nAmount is taken as a whole number of hundredths, and the last two digits become the
    ''' decimals. 1234567 with "." and "," gives "12.345,67"; 5 gives "0,05".
    ''' </summary>
    Function ConvertFromAmountToString(ByRef nAmount As Double, Optional ByRef sThousandSep As String = "", Optional ByRef sDecimalSep As String = "") As String
        Dim sTmp As String
        Dim bNegative As Boolean

        ' Str puts a leading space before non-negative numbers, hence Trim. The sign is taken off
        ' so padding and grouping count digits only.
        sTmp = Trim(Str(nAmount))
        If Left(sTmp, 1) = "-" Then
            'set flag
            bNegative = True
            'delete sign
            sTmp = Mid(sTmp, 2)
        Else
            'positive
            bNegative = False
        End If
        ' Padding to at least three digits keeps a zero before the decimal separator.
        Select Case Len(sTmp)

            Case 1
                sTmp = "00" & sTmp
            Case 2
                sTmp = "0" & sTmp
        End Select

        If Len(sThousandSep) > 0 Then

            ' Each limit counts the separators already inserted (5, then 9, 13, 17), so
            ' sThousandSep must be one character for the groups to line up. At most four
            ' separators are added.
            If Len(sTmp) > 5 Then
                sTmp = Left(sTmp, Len(sTmp) - 5) & sThousandSep & Right(sTmp, 5)
                If Len(sTmp) > 9 Then
                    sTmp = Left(sTmp, Len(sTmp) - 9) & sThousandSep & Right(sTmp, 9)
                    If Len(sTmp) > HELP_SETPOPUP_POS Then
                        sTmp = Left(sTmp, Len(sTmp) - HELP_SETPOPUP_POS) & sThousandSep & Right(sTmp, HELP_SETPOPUP_POS)
                        If Len(sTmp) > HELP_TCARD_OTHER_CALLER Then
                            sTmp = Left(sTmp, Len(sTmp) - HELP_TCARD_OTHER_CALLER) & sThousandSep & Right(sTmp, HELP_TCARD_OTHER_CALLER)
                        End If
                    End If
                End If
            End If

        End If

        If Len(sDecimalSep) > 0 Then
            sTmp = Left(sTmp, Len(sTmp) - 2) & sDecimalSep & Right(sTmp, 2)
        End If

        If bNegative Then
            ' put the sign back
            sTmp = "-" & sTmp
        End If

        ConvertFromAmountToString = sTmp

    End Function

    ''' <summary>
    ''' Checks characters only, not layout: "1-2,,3" returns True, and an empty value returns False.
    ''' </summary>
    Function vbIsNumeric(ByRef vTest As Object, Optional ByRef sAllowedChars As String = "") As Boolean
        Dim bAllNumbers As Boolean
        Dim nStep As Integer
        Dim iLength As Integer

        ' sAllowedChars is ByRef, so a blank argument variable is left holding the default set.
        If Len(Trim(sAllowedChars)) = 0 Then
            sAllowedChars = "0123456789.,-"
        End If

        bAllNumbers = True
        iLength = Len(vTest)

        For nStep = 1 To iLength
            If InStr(sAllowedChars, Mid(vTest, nStep, 1)) = 0 Then
                bAllNumbers = False
                Exit For
            End If
        Next
        If Len(vTest) = 0 Then
            bAllNumbers = False
        End If

        vbIsNumeric = bAllNumbers

    End Function
    ''' <summary>
    ''' Drops signs and separators too: "-1.250,00" gives "125000", so the sign is lost.
    ''' </summary>
    Function KeepNumericsOnly(ByRef vTest As Object) As String
        Dim sAllowedChars As String
        Dim nStep As Integer
        Dim iLength As Integer
        Dim sOutString As String

        sAllowedChars = "0123456789"

        iLength = Len(vTest)
        sOutString = ""
        For nStep = 1 To iLength
            If InStr(sAllowedChars, Mid(vTest, nStep, 1)) > 0 Then
                sOutString = sOutString & Mid(vTest, nStep, 1)
            End If
        Next nStep

        KeepNumericsOnly = sOutString

    End Function
    ''' <summary>
    ''' Keeps '.', ',', '-' and '+' wherever they stand; the result is not checked to be a number.
    ''' </summary>
    Function KeepNumericsAndSignsOnly(ByRef vTest As Object) As String
        Dim sAllowedChars As String
        Dim nStep As Integer
        Dim iLength As Integer
        Dim sOutString As String

        sAllowedChars = "0123456789.,-+"

        iLength = Len(vTest)
        sOutString = ""
        For nStep = 1 To iLength
            If InStr(sAllowedChars, Mid(vTest, nStep, 1)) > 0 Then
                sOutString = sOutString & Mid(vTest, nStep, 1)
            End If
        Next nStep

        KeepNumericsAndSignsOnly = sOutString

    End Function

    Function DateToString(ByRef dDate As Date) As String

        DateToString = VB6.Format(dDate, "YYYYMMDD")

    End Function

    Function DateStringToString(ByRef sDate As String) As String

        DateStringToString = VB6.Format(sDate, "YYYYMMDD")

    End Function

    ''' <summary>
    ''' sString must be exactly YYYYMMDD. The day comes from the last two characters, so any other
    ''' length is misread. DateSerial rolls over invalid days and months instead of failing:
    ''' 20070230 gives 2 March 2007. Non-digit parts make CInt throw.
    ''' </summary>
    Function StringToDate(ByRef sString As String) As Date

        ' Input must have format YYYYMMDD;
        StringToDate = DateSerial(CInt(Left(sString, 4)), CInt(Mid(sString, 5, 2)), CInt(Right(sString, 2)))

    End Function
    Function StringContainsValidDate(ByRef sString As String) As Boolean
        Dim bOK As Boolean

        bOK = False
        ' Val reads non-digit text as 0, so such years fail the 1900 test.
        If Len(sString) <> 8 Then
            bOK = False
        Else
            ' YYYY -mm -dd
            ' first inspect year, is it from 1900 - 20..?
            If Val(Left(sString, 4)) < 1900 Then
                bOK = False
            Else
                ' When the year is in range, sString is rewritten to YYYY/MM/DD, and because it is
                ' ByRef the caller's variable keeps that form.
                If Val(Left(sString, 4)) > 2100 Then
                    bOK = False
                Else
                    ' Put in / before and after month;
                    ' Ex: 2007/02/12;
                    sString = Left(sString, 4) & "/" & Mid(sString, 5, 2) & "/" & Right(sString, 2)
                    ' redo testing, but now with with / everywhere;
                    bOK = IsDate(sString)
                End If
            End If
        End If
        StringContainsValidDate = bOK

    End Function
    Function StringToDateAdvanced(ByRef sString As String, Optional ByRef sSpecial As String = "", Optional ByRef bUSDate As Boolean = False, Optional ByRef bTimeIncluded As Boolean = False) As Date
        ' Trying to handle most common date types
        '   This function will take all extra space / chars out of sString in advance.
        '   It also includes possibility for sending in SpecialFormat.
        '   In addition, it may send out the likeliness of an US date.

        ' can handle many styles, english and american;
        ' 2007-06-16
        ' 20070616
        ' 07-06-16
        ' 07/06/16
        ' 20/07/2007
        ' 07/20/2007
        ' 20-07-2007
        ' 07-20-2007
        ' 200766 - ??? some weird things from BnP ??? (can only raise an error here!
        ' 760712
        ' 03/06-2007
        ' June 20,07
        ' 2006.10.27
        ' 20.07.07
        ' 200712-1

        ' XNET 30.04.2013
        ' New code beginning with handle time included if option is set.
        Dim DateStringOnly As String

        Dim bOK As Boolean
        Dim sDateSeparator As String
        Dim iPos As Short
        Dim i As Short
        Dim bOneSeparatorOnly As Boolean

        Dim sYear As String
        Dim sMonth As String
        Dim sDay As String

        sDateSeparator = ""
        bOK = False
        bOneSeparatorOnly = False

        sYear = ""
        sMonth = ""
        sDay = ""

        DateStringOnly = sString

        If bTimeIncluded Then
            ' Check if there is a third value in the string (seperated by space);
            For i = 1 To Len(sString)
                If Mid(sString, i, 1) = " " Then
                    iPos = i
                    Exit For
                End If
            Next i
            ' Only the first space splits date from time. If the text up to it holds ':', the time
            ' comes first and the date is taken after it. Without bTimeIncluded a trailing time
            ' stays in the string, the day test fails and 30023 is raised.
            If iPos > 0 Then
                If InStr(1, Mid(sString, 1, i), ":") > 0 Then
                    ' time at start
                    DateStringOnly = Mid(sString, i + 1)
                Else
                    ' Format is normally: 2006-11-01 21:46:16;
                    ' Remove time if included;
                    DateStringOnly = Left(sString, i - 1)
                End If
            End If
        End If

        ' Step 1 - find dateseparator
        For i = 1 To Len(DateStringOnly)
            Select Case Mid(DateStringOnly, i, 1)
                Case "."
                    sDateSeparator = "."
                    Exit For
                Case "-"
                    sDateSeparator = "-"
                    Exit For
                Case "/"
                    ' bUSDate is ByRef, so when the first separator is '/' the caller's variable
                    ' is set True as well. A caller passing True forces month-first reading for
                    ' '-' and '.' too.
                    bUSDate = True
                    sDateSeparator = "/"
                    Exit For
            End Select
        Next i

        ' if length of baby >= 4, then there IS a separator;
        If i >= 4 Then
            ' When no separator is found, the loop leaves i at Len + 1, so a string with no
            ' separator also sets this flag. Otherwise the flag means the first separator sits at
            ' position 4 or later, which is read as a year-first layout.
            bOneSeparatorOnly = True
        End If

        ' bOK is inverted in this function: True means the string could not be read and ends in
        ' error 30023. Exactly two separators are required. With no separator at all, e.g.
        ' 20070616, Replace has nothing to remove, the difference is 0 and the string is rejected.
        If (Len(DateStringOnly) - Len(Replace(DateStringOnly, sDateSeparator, "", , -1, vbTextCompare))) = 2 Then
            ' do nothings
            bOK = False
        Else
            bOK = True
        End If

        If Not bOK Then
            If bOneSeparatorOnly Then
                ' Year first, then month, then day, with one-digit fields padded: 2007-6-5 gives
                ' 2007, 06, 05. bUSDate has no effect in this branch.
                If Mid(DateStringOnly, 5, 1) = sDateSeparator Then
                    'XNET - 25.10.2012 - moved value of year, change to next line
                    'year at start
                    sYear = Left(DateStringOnly, 4)
                    ' Rather hard to decide if MM-DD or DD-MM is used;
                    ' Consider this;
                    ' Have to assume that first postition is day, if length to sep. is 2;

                    If Mid(DateStringOnly, 7, 1) = sDateSeparator Then
                        ' 9/2007/24 or 09/2007/24
                        sMonth = "0" & Mid(DateStringOnly, 6, 1)
                    ElseIf Mid(DateStringOnly, 8, 1) = sDateSeparator Then
                        ' 10/2007/10 or 01/2007/16
                        sMonth = Mid(DateStringOnly, 6, 2)
                    Else
                        'Year only! - Exit
                        bOK = True
                    End If

                    ' 11-03-10
                    If bOK = False Then
                        If Left(Right(DateStringOnly, 3), 1) = sDateSeparator Then

                            sDay = Right(DateStringOnly, 2)

                        ElseIf Left(Right(DateStringOnly, 2), 1) = sDateSeparator Then
                            ' 2007-1-2 or 2007-10-2
                            sDay = "0" & Right(DateStringOnly, 1)
                        Else
                            'Month only! - Exit
                            bOK = True
                        End If
                    End If

                Else
                    ' Rather hard to decide if MM-DD or DD-MM is used;
                    ' 2007-04-12
                    ' 2007-4-12
                    ' 2007-4-1
                    bOK = True
                End If
            Else
                ' Rather hard to decide if MM-DD or DD-MM is used;
                ' Three cases;
                '   When first separator is in position 5 from end;
                '       Then Year, mm, dd;
                '   When first separator is in position 3 from end;
                '       Then mm, dd, year;
                '   When 2 last cases does not apply, then one sign,
                '   not one separator only!

                ' Have to find the year, at end of date string
                If Mid(DateStringOnly, Len(DateStringOnly) - 4, 1) = sDateSeparator Then
                    'XNET - 25.10.2012 - moved value of year, change to next line
                    sYear = Right(DateStringOnly, 4)

                    ' First the monthstring;
                    If Mid(DateStringOnly, 2, 1) = sDateSeparator Then
                        ' mm-dd-year or dd-mm-year
                        ' dd-mm-year
                        ' 2-12-2004
                        ' 12-2-2004
                        ' format B1/B2 if US
                        If bUSDate Then
                            sMonth = "0" & Left(DateStringOnly, 1)
                        Else
                            sDay = "0" & Left(DateStringOnly, 1)
                        End If
                        ' Then the daystring;
                        If Mid(DateStringOnly, 4, 1) = sDateSeparator Then
                            ' mm-dd-year or dd-mm-year
                            ' 2-12-2004
                            ' 12-2-2004
                            ' format A3 if US
                            If bUSDate Then
                                sDay = "0" & Mid(DateStringOnly, 3, 1)
                            Else
                                sMonth = "0" & Mid(DateStringOnly, 3, 1)
                            End If
                        ElseIf Mid(DateStringOnly, 5, 1) = sDateSeparator Then
                            ' mm-dd-year or dd-mm-year
                            ' 2-15-2004
                            ' format A5/A6 if US
                            If bUSDate Then
                                ' 2-28-2004
                                sDay = Mid(DateStringOnly, 3, 2)
                            Else
                                ' 28-2-2004
                                sMonth = Mid(DateStringOnly, 3, 2)
                            End If
                        Else
                            bOK = True
                        End If
                    ElseIf Mid(DateStringOnly, 3, 1) = sDateSeparator Then
                        ' mm-dd-year or dd-mm-year
                        ' Consider this;
                        ' Have to assume that first postition is month;
                        ' Format B1/B2 if US;
                        ' 10-12-2004
                        If bUSDate Then
                            ' The first field is the month when bUSDate is set, otherwise the day.
                            ' 07/20/2007 gives month 07 and day 20; 20-07-2007 gives day 20 and
                            ' month 07.
                            sMonth = Left(DateStringOnly, 2)
                        Else
                            sDay = Left(DateStringOnly, 2)
                        End If

                        ' Then the daystring;
                        If Mid(DateStringOnly, 5, 1) = sDateSeparator Then
                            ' mm-dd-year or dd-mm-year
                            ' 2-12-2004
                            ' format A4 if US
                            If bUSDate Then
                                sDay = "0" & Mid(DateStringOnly, 4, 1)
                            Else
                                sMonth = "0" & Mid(DateStringOnly, 4, 1)
                            End If
                        ElseIf Mid(DateStringOnly, 6, 1) = sDateSeparator Then
                            ' mm-dd-year or dd-mm-year
                            ' 12-2-2002
                            ' format A5/A6 if US
                            If bUSDate Then
                                sDay = Mid(DateStringOnly, 4, 2)
                            Else
                                sMonth = Mid(DateStringOnly, 4, 2)
                            End If
                        Else
                            bOK = True
                        End If
                    Else
                        bOK = True
                    End If
                Else
                    ' Reached when the fifth character from the end is not the separator, i.e. the
                    ' year is not four digits at the end. So 20.07.07 and 07-06-16 from the list
                    ' above raise 30023.
                    bOK = True
                End If
            End If
        End If

        If bOK Then
            ' - these are really catches;
            ' 1 - 20061030 - Datestring with no separators, but length 8;
            ' 2 - 06/10/2006 - Datestring with separators, but separator in position 6 (US-format);
            ' To increase error catching, do short implementation if length = 8
            Err.Raise(30023, "StringToDateAdvanced", LRSCommon(30023, sString))
        Else
            ' Parts are not range-checked here. DateSerial rolls over, so 31-02-2007 gives 3 March
            ' 2007, and a non-digit part makes CInt throw.
            StringToDateAdvanced = StringToDate(sYear & sMonth & sDay)
        End If

    End Function
    Function StringToDateConversion(ByRef sString As String, ByRef sFormat As String) As Date
        ' Use slightly different approach fro returing a date from a string.
        ' Goal is that sFormat shoud contain something of the following:
        ' Y = year, M = month, D = D
        ' ex: YYYYMMDD ('format used by Shell for dt-abgle-kz)
        ' Rules;
        ' String will always be numeric, no separators
        '  a) Postion of Y, M, and D are found.
        '  b) Number of chars for each type is counted
        '  c) Substrings are separate, and sent together the right way to
        '   StringToDate...
        Dim iPosY, iCountY As Integer
        Dim iPosM, iCountM As Integer
        Dim iPosD, iCountD As Integer
        Dim iCounter As Integer
        Dim sToSend As String
        Dim sYear As String
        Dim sMonth As String
        Dim sDay As String
        Dim sChar As String

        Try

            ' Only uppercase Y, M and D count. Each part starts at its first letter and is as long
            ' as the number of those letters, so the letters must be contiguous. StringToDate then
            ' reads fixed widths, so the format needs four Y, two M and two D: "DDMMYYYY" with
            ' "01022007" gives 1 February 2007.
            For iCounter = 1 To Len(sFormat)
                sChar = Mid(sFormat, iCounter, 1)
                Select Case sChar
                    Case "Y"
                        ' year in YYYYMMDD
                        If iPosY = 0 Then
                            iPosY = iCounter
                        End If
                        iCountY = iCountY + 1


                    Case "M"
                        ' month is MM in YYYYMMDD
                        If iPosM = 0 Then
                            iPosM = iCounter
                        End If
                        iCountM = iCountM + 1

                    Case "D"
                        ' Day is DD in YYYYMMDD
                        If iPosD = 0 Then
                            iPosD = iCounter
                        End If
                        iCountD = iCountD + 1

                End Select
            Next iCounter

            ' then extract every part
            sYear = Mid(sString, iPosY, iCountY)
            sMonth = Mid(sString, iPosM, iCountM)
            sDay = Mid(sString, iPosD, iCountD)

            sToSend = sYear & sMonth & sDay
            StringToDateConversion = StringToDate(sToSend)

        Catch sa As Exception

            ' Any failure, including a letter missing from sFormat (Mid then gets start 0), is
            ' rethrown as a plain Exception with message 30051 followed by the original message.
            ' The original exception type is not kept.
            Throw New Exception(LRSCommon(30051, sString, sFormat) & vbCrLf & sa.Message)

        End Try

    End Function

    Function StringContainsValidNOShortDate(ByRef sString As String) As Boolean
        Dim bOK As Boolean

        bOK = True
        If Len(sString) <> 6 Then
            bOK = False
        Else

            If Val(Right(sString, 2)) < 4 Or Val(Right(sString, 2)) > 90 Then
                bOK = False
            Else
                ' The layout is DDMMYY. Only the upper limits, 31 for the day and 12 for the
                ' month, are tested, so "000004" returns True.
                If Val(Left(sString, 2)) > 31 Then
                    bOK = False
                Else
                    If Val(Mid(sString, 3, 2)) > 12 Then
                        bOK = False
                    End If
                End If
            End If
        End If
        StringContainsValidNOShortDate = bOK

    End Function

    ''' <summary>
    ''' lHeight is ByRef and changes for the caller: 0 becomes 55, and any other value is multiplied
    ''' by 0.085, so 1000 becomes 85. Only controls placed directly on frm are recoloured; those
    ''' inside containers keep their colours.
    ''' </summary>
    Sub FormvbStyle(ByRef frm As Form, ByRef sPic As String, Optional ByRef lHeight As Integer = 0, Optional ByVal lStartHeight As Long = 110)
        Dim ctl As Control
        Dim sTmpPic As String
        Dim nNextPicHolder As Short
        Dim nHeight As Integer
        Dim ctlImage() As PictureBox
        ' With Resume Next a missing picture file does not stop the form. The PictureBox is still
        ' added, only without an image.
        On Error Resume Next
        'THIS CODE IS TO FORCE ALL CONTROLS ONTO THE FORM INTO VB-BACKCOLOR
        If lHeight = 0 Then
            lHeight = 55
        Else
            lHeight = lHeight * 0.085 'with fonttype arial and fontsize 8 point one vertical twip equals 0.085 points
        End If
        frm.BackColor = Color.White

        For Each ctl In frm.Controls
            Select Case TypeName(ctl)
                Case "Label"
                    ' Dont change lines
                    If ctl.Name.IndexOf("lblLine") = -1 Then
                        ctl.BackColor = Color.White
                    End If

                Case "CheckBox"
                    ctl.BackColor = Color.White

                Case "TextBox"
                    'XNET - 03.02.2011 - The next fields are changed to NOT use the vb-color.
                    If ctl.Name = "txtlblInvoiceSeek" Then
                    ElseIf ctl.Name = "txtLblWhoLocked" Then
                    ElseIf ctl.Name = "txtInvoiceSeek" Then
                    Else
                        ctl.BackColor = Color.White
                    End If

                Case "RadioButton"
                    ctl.BackColor = Color.White

                Case "Button"
                    ctl.BackColor = Color.White

                Case "Menu"
                    ctl.BackColor = Color.White

                Case "Toolbar"
                    ctl.BackColor = Color.White

                Case "ListView"
                    ctl.BackColor = Color.White

                Case "GroupBox"
                    If ctl.Name = "frameLabels" Then
                        ctl.BackColor = ColorTranslator.FromOle(RGB(255, 240, 180))
                    Else
                        ctl.BackColor = Color.White
                    End If

            End Select

        Next

        'SET THE CORRECT PICTURE AT THE FROMSID
        'XokNET 01.10.2009 - Changed from mdiMain to frmMain because of changes during cleanup of frmMain
        If Len(sPic) > 0 Then
            nNextPicHolder = nNextPicHolder + 1
            ReDim Preserve ctlImage(nNextPicHolder)
            ctlImage(nNextPicHolder) = New PictureBox
            ctlImage(nNextPicHolder).Name = "ctlImage" & nNextPicHolder
            ' The header picture sits 15 from the left and lStartHeight down. It is 200 wide and
            ' 85 taller than the banner strip.
            ctlImage(nNextPicHolder).SetBounds(15, lStartHeight, 200, lHeight + 85)
            If RunTime() Then
                sTmpPic = My.Application.Info.DirectoryPath & "\" & sPic
            Else
                sTmpPic = "C:\Projects\Pelnovik\Graphics\" & sPic
            End If
            ' Image.FromFile keeps the file locked while the image is in use.
            ctlImage(nNextPicHolder).Image = Image.FromFile(sTmpPic)
            ctlImage(nNextPicHolder).Visible = True
            frm.Controls.Add(ctlImage(nNextPicHolder))
        End If

        nNextPicHolder = nNextPicHolder + 1
        ReDim Preserve ctlImage(nNextPicHolder)
        ctlImage(nNextPicHolder) = New PictureBox
        ctlImage(nNextPicHolder).SizeMode = PictureBoxSizeMode.StretchImage
        ' The banner strip runs across the top, 1500 wide and lHeight high, with the image
        ' stretched to fit.
        ctlImage(nNextPicHolder).SetBounds(0, 0, 1500, lHeight)
        If RunTime() Then
            sTmpPic = My.Application.Info.DirectoryPath & "\" & "background.jpg"
        Else
            sTmpPic = "C:\Projects\Pelnovik\Graphics\" & "background.jpg"
        End If
        ctlImage(nNextPicHolder).Image = Image.FromFile(sTmpPic)
        ctlImage(nNextPicHolder).Visible = True
        ctlImage(nNextPicHolder).SendToBack()
        frm.Controls.Add(ctlImage(nNextPicHolder))
    End Sub


End Module

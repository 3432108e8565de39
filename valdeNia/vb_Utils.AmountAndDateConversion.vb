Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Windows.Forms
Partial Module vb_Utils
    ''' <summary>
    ''' Also used as the length limit 13 in ConvertFromAmountToString. Changing it moves where
    ''' thousand separators go.
    ''' </summary>
    Public Const HELP_SETPOPUP_POS As Integer = &HD '   Return Help popup Id from mapped Dialog ID
    ''' <summary>
    ''' Also used as the length limit 17 in ConvertFromAmountToString.
    ''' </summary>
    Public Const HELP_TCARD_OTHER_CALLER As Integer = &H11 '   identify new Other Caller

    Public Function ConvertToAmountNet(ByRef sAmount As String, ByRef sPossibleThousandSep As String, ByRef sPossibleDecimalSep As String, Optional ByRef bSigned As Boolean = True) As String
        'Converts a string to a clean numeric string with no thousand separators
        'No use of regional settings and separators if not stated
        'Returns the amount with no thousand separators
        'NOTE: Last 2 digits assumed to be decimals.
        Dim sTmpAmount As String = ""
        Dim sDecimalSep As String = ""
        Dim sThousandSep As String = ""
        Dim sNewAmount As String
        Dim iCounter As Short
        Dim y As Short
        Dim bIsNegative As Boolean = False
        Dim bError As Boolean = False

        ' An empty or Nothing amount returns "0" and raises no error.
        If sAmount = "" Or sAmount Is Nothing Then
            ConvertToAmountNet = 0
            Exit Function
        End If

        ' sAmount is ByRef, so the trimmed value without its sign is written back to the caller.
        sAmount = sAmount.Trim()
        If sAmount = "" Then
            ConvertToAmountNet = 0
            Exit Function
        End If

        ' The sign may lead or trail: "123-" counts as negative.
        If bSigned Then
            If sAmount.Substring(0, 1) = "-" Then
                bIsNegative = True
                sAmount = sAmount.Substring(1)
            ElseIf sAmount.Substring(0, 1) = "+" Then
                bIsNegative = False
                sAmount = sAmount.Substring(1)
            ElseIf Right(sAmount, 1) = "-" Then
                bIsNegative = True
                sAmount = sAmount.Trim().Substring(0, sAmount.Trim().Length - 1)
            ElseIf Right(sAmount, 1) = "+" Then
                bIsNegative = False
                sAmount = sAmount.Trim().Substring(0, sAmount.Trim().Length - 1)
            End If
        End If

        'Hent ut md sDecimals;
        If sPossibleDecimalSep = "" Then
            'Er det en feil ?
            Err.Raise(30008, , LRSCommon(30008) & vbCrLf & vbCrLf & LRSCommon(10016))
            bError = True
        Else
            ' Every possible separator is tried, and a later one found in the amount overwrites an
            ' earlier result. sDecimalSep holds the decimal digits, not the separator. They are
            ' taken from the last occurrence of the separator. Example: "1234,5" with "," gives
            ' ",5", so decimals "50" and integer part "1234".
            For y = 1 To Len(sPossibleDecimalSep)
                sTmpAmount = sPossibleDecimalSep.Substring(y - 1, 1)
                If InStr(1, sAmount, Mid(sPossibleDecimalSep, y, 1), CompareMethod.Text) <> 0 Then
                    'Now we know that we have found a Decimalseparator
                    'Assumes that separators are > 2 and < 4
                    sDecimalSep = Right(sAmount, Len(sAmount) + 1 - InStrRev(sAmount, Mid(sPossibleDecimalSep, y, 1)))
                    Select Case Len(sDecimalSep)
                        Case 1
                            sDecimalSep = "00"
                            sNewAmount = Left(sAmount, Len(sAmount) - 1)
                        Case 2
                            ' String concatenation, so ",5" becomes "50".
                            sDecimalSep = Right(sDecimalSep, 1) & 0
                            sNewAmount = Left(sAmount, Len(sAmount) - 2)
                        Case 3
                            sDecimalSep = Right(sDecimalSep, 2)
                            sNewAmount = Left(sAmount, Len(sAmount) - 3)
                        ' With more than two characters after the last separator, the amount is
                        ' cut at the first occurrence instead, and only the two characters after
                        ' it are kept.
                        Case Else
                            sDecimalSep = sAmount.Substring(sAmount.IndexOf(sTmpAmount))
                            sDecimalSep = sDecimalSep.Substring(1, 2)
                            sNewAmount = sAmount.Substring(0, sAmount.IndexOf(sTmpAmount))
                    End Select
                End If
            Next y
            ' No decimal separator found means whole units, so "00" is appended. "1234" returns
            ' "123400".
            If Len(sDecimalSep) = 0 Then
                sDecimalSep = "00"
                sNewAmount = sAmount
            End If

            If EmptyString(sNewAmount) Then sNewAmount = "0"    'added 24.05.2016

            If sPossibleThousandSep = "" Then
                If Not IsNumeric(sNewAmount) Or InStr(1, sNewAmount, " ", CompareMethod.Text) > 0 Then
                    Err.Raise(30009, , LRSCommon(30009, sAmount) & vbCrLf & vbCrLf & LRSCommon(10015))
                    bError = True
                End If
            Else
                'Started 18.10.07:
                'Remove ThousandSeparators if there are any
                ' This version support only a repeated sequence of the same separator. Ex:
                ' Can have 1000000 and 1,000,000, but not 100,0000 or
                '1,000.000.000

                For y = 1 To Len(sPossibleThousandSep)
                    sThousandSep = Mid(sPossibleThousandSep, y, 1)
                    If InStr(1, sNewAmount, sThousandSep, CompareMethod.Text) > 0 Then 'Assume same separator used until end
                        ' Check that the string behave as digits followed by space
                        ' if separator b(space) or saperator b(space) ...
                        For iCounter = 4 To Len(sNewAmount) Step 4
                            If Left(Right(sNewAmount, iCounter), 1) <> sThousandSep Then
                                Err.Raise(30009, , LRSCommon(30009, sAmount) & vbCrLf & vbCrLf & LRSCommon(10015))
                                bError = True
                            End If
                        Next
                        sNewAmount = Replace(sNewAmount, sThousandSep, "")
                        ' Only the first possible thousand separator found in the amount is
                        ' checked and removed.
                        Exit For
                    End If
                Next

                ' Any comma, dot or space left after removal means a second kind of separator was
                ' used. This raises 30009.
                If Not IsNumeric(sNewAmount) Or InStr(sNewAmount, ",", CompareMethod.Text) > 0 Or InStr(sNewAmount, ".", CompareMethod.Text) > 0 Or InStr(sNewAmount, " ", CompareMethod.Text) > 0 Then
                    Err.Raise(30009, , LRSCommon(30009, sAmount) & vbCrLf & vbCrLf & LRSCommon(10015))
                    bError = True
                End If
            End If
        End If
        If bError Then
            ConvertToAmountNet = "ERROR"
        Else
            ' The result is digits only, and its last two digits are the decimals. "-1.234,5" with
            ' thousand "." and decimal "," returns "-123450".
            ConvertToAmountNet = Trim(sNewAmount) & Trim(sDecimalSep)
            If bIsNegative Then ConvertToAmountNet = "-" & ConvertToAmountNet
        End If

        Exit Function

    End Function
    ''' <summary>
    ''' nAmount is read as cents: the last two digits become the decimals. Example: 123456789 with
    ''' "." and "," gives "1.234.567,89".
    ''' </summary>
    Public Function ConvertFromAmountToString(ByRef nAmount As Double, Optional ByRef sThousandSep As String = "", Optional ByRef sDecimalSep As String = "") As String

        Dim sTmpAmount As String
        Dim bIsNegative As Boolean

        sTmpAmount = Trim(Str(nAmount))
        If Left(sTmpAmount, 1) = "-" Then
            bIsNegative = True
            sTmpAmount = Mid(sTmpAmount, 2)
        Else
            bIsNegative = False
        End If

        ' Pads to at least three digits so there is always an integer digit before the decimals. 5
        ' becomes "005", shown as "0,05".
        Select Case Len(sTmpAmount)
            Case 1
                sTmpAmount = "00" & sTmpAmount
            Case 2
                sTmpAmount = "0" & sTmpAmount
        End Select

        'If sThousandSep is anything, insert thousand separators
        If Len(sThousandSep) > 0 Then
            ' The lengths include separators already inserted: 5, 9, 13 and 17 each mark three
            ' more digits plus one separator. This only lines up for a single-character
            ' sThousandSep. At most four separators are inserted.
            If Len(sTmpAmount) > 5 Then
                sTmpAmount = Left(sTmpAmount, Len(sTmpAmount) - 5) & sThousandSep & Right(sTmpAmount, 5)
                If Len(sTmpAmount) > 9 Then
                    sTmpAmount = Left(sTmpAmount, Len(sTmpAmount) - 9) & sThousandSep & Right(sTmpAmount, 9)
                    If Len(sTmpAmount) > HELP_SETPOPUP_POS Then
                        sTmpAmount = Left(sTmpAmount, Len(sTmpAmount) - 13) & sThousandSep & Right(sTmpAmount, 13)
                        If Len(sTmpAmount) > HELP_TCARD_OTHER_CALLER Then
                            sTmpAmount = Left(sTmpAmount, Len(sTmpAmount) - 17) & sThousandSep & Right(sTmpAmount, 17)
                        End If
                    End If
                End If
            End If
        End If

        If Len(sDecimalSep) > 0 Then
            sTmpAmount = Left(sTmpAmount, Len(sTmpAmount) - 2) & sDecimalSep & Right(sTmpAmount, 2)
        End If

        If bIsNegative Then
            sTmpAmount = "-" & sTmpAmount
        End If

        ConvertFromAmountToString = sTmpAmount

    End Function
    ''' <summary>
    ''' sAllowedChars is ByRef, so a blank value is replaced in the caller's variable too. Only the
    ''' characters are checked, not their order, so "1-2,3" returns True.
    ''' </summary>
    Public Function vbIsNumeric(ByRef vTest As Object, Optional ByRef sAllowedChars As String = "") As Boolean
        'Checks that allowed chars (numerals) consists in a string

        Dim i As Integer
        Dim iMax As Integer

        'Insert numerics if no string is given
        If Len(Trim(sAllowedChars)) = 0 Then
            sAllowedChars = "0123456789.,-"
        End If

        vbIsNumeric = True

        iMax = Len(vTest)
        For i = 1 To iMax
            If InStr(sAllowedChars, Mid(vTest, i, 1), CompareMethod.Text) = 0 Then
                vbIsNumeric = False
                Exit For
            End If
        Next i

        'If length is zero, False
        If Len(vTest) = 0 Then
            ' An empty vTest always returns False, even though the loop finds no bad character.
            vbIsNumeric = False
        End If

    End Function
    Public Function KeepNumericsOnly(ByRef vTest As Object) As String
        'Extracts numerics from string

        Dim i As Integer
        Dim iMax As Integer
        Dim sNumeric As String
        Dim sReturnString As String

        sNumeric = "0123456789"
        iMax = Len(vTest)
        sReturnString = ""
        For i = 1 To iMax
            If InStr(sNumeric, Mid(vTest, i, 1), CompareMethod.Text) > 0 Then
                sReturnString = sReturnString & Mid(vTest, i, 1)
            End If
        Next i

        KeepNumericsOnly = sReturnString

    End Function
    Public Function KeepNumericsAndSignsOnly(ByRef vTest As Object) As String
        'Extracts numerics from string
        'NB! 22.02.2016 - Added support for handling + and - symbols
        Dim i As Integer
        Dim iMax As Integer
        Dim sNumeric As String
        Dim sReturnString As String

        ' Besides digits, dots, commas and both signs are kept.
        sNumeric = "0123456789.,-+"
        iMax = Len(vTest)
        sReturnString = ""
        For i = 1 To iMax
            If InStr(sNumeric, Mid(vTest, i, 1), CompareMethod.Text) > 0 Then
                sReturnString = sReturnString & Mid(vTest, i, 1)
            End If
        Next i

        KeepNumericsAndSignsOnly = sReturnString

    End Function
    Public Function DateToString(ByRef dDate As Date) As String
        'Converts a date to string type (YYYYMMDD)

        DateToString = VB6.Format(dDate, "YYYYMMDD")

    End Function
    Public Function DateStringToString(ByRef sDate As String) As String
        'Converts a date to string type (YYYYMMDD)

        DateStringToString = VB6.Format(sDate, "YYYYMMDD")

    End Function

    ''' <summary>
    ''' Expects YYYYMMDD. DateSerial rolls out-of-range parts over, so a month of 13 becomes January
    ''' of the next year.
    ''' </summary>
    Public Function StringToDate(ByRef sString As String) As Date
        'Converts a string to a date

        'UPGRADE_WARNING: The result of Expression 'DateSerial' has changed from Variant to DateTime. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEDAF088CC7"'
        StringToDate = DateSerial(Left(sString, 4), Mid(sString, 5, 2), Right(sString, 2))

    End Function
    ''' <summary>
    ''' sString (YYYYMMDD) is rewritten to "YYYY/MM/DD" for IsDate; the caller's value stays as it
    ''' was, for StringToDate to convert. Years 1900 to 2100 inclusive are allowed.
    ''' </summary>
    Public Function StringContainsValidDate(ByVal sString As String) As Boolean
        'Checks that a string can be converted to a date

        StringContainsValidDate = False

        If Len(sString) <> 8 Then
            StringContainsValidDate = False
            Exit Function
        End If

        If Val(Left(sString, 4)) < 1900 Then
            StringContainsValidDate = False
            Exit Function
        End If

        If Val(Left(sString, 4)) > 2100 Then
            StringContainsValidDate = False
            Exit Function
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object sString. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        sString = Left(sString, 4) & "/" & Mid(sString, 5, 2) & "/" & Right(sString, 2)
        'UPGRADE_WARNING: Couldn't resolve default property of object sString. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        StringContainsValidDate = IsDate(sString)

    End Function
    ''' <summary>
    ''' sYears is handed on as the last two digits of YYYYMMDD, so it carries the day. bUSDate is
    ''' ByRef: any "/" in the date sets it True, and the caller's variable keeps that value.
    ''' Example: "1/5/2020" gives 20200105, while "1.5.2020" gives 20200501.
    ''' </summary>
    Public Function StringToDateAdvanced(ByRef sString As String, Optional ByRef sSpecial As String = "", Optional ByRef bUSDate As Boolean = False, Optional ByRef bTimeIncluded As Boolean = False) As Date
        'Converts a string to date
        '?? - rewrote to allow usage with or without time
        'Allowed dateformats:
        '12.12.2005      12-12-2005      20/20/2005
        '12.12.05        12-12-05        20/20/05
        '201120/20       20/20/11
        '20111212        11120/20        121120/20
        '20052020        051220/20       05122020
        '2005/20/20      20/12/05        20/12/51
        '11/20/20        12/201120       12/11/20
        'Any time added to the date as HH:NN:SS or HH:NN(S)

        Dim i, j As Short
        Dim sDelimiter As String
        Dim bStructIsOK As Boolean
        Dim bError As Boolean
        Dim sCenturyYear As String
        Dim sYears As String
        Dim sMonths As String
        Dim sString2 As String

        bStructIsOK = False
        bError = False
        sDelimiter = ""
        sCenturyYear = ""
        sYears = ""
        sMonths = ""
        sString2 = sString

        If bTimeIncluded Then
            'Strip off the time
            For i = 1 To Len(sString)
                If Mid(sString, i, 1) = " " Then
                    'The first space in the date must the start of time
                    j = i
                    Exit For
                End If
            Next i
            ' j stays 0 when there is no space. After Exit For, i is the position of that first
            ' space. A ":" before it means the time comes first, so the date is the part after the
            ' space.
            If j > 0 Then
                'Strip away the time
                If InStr(1, Mid(sString, 1, i), ":", CompareMethod.Text) > 0 Then
                    'A) Date have been reversed, the time is written befor the date
                    sString2 = Mid(sString, i + 1)
                Else
                    'The time is written after the date
                    sString2 = Left(sString, i - 1)
                End If
            End If
        End If

        'Check for a delimiter
        For i = 1 To Len(sString2)
            Select Case Mid(sString2, i, 1)
                Case "."
                    sDelimiter = "."
                    Exit For
                Case "-"
                    sDelimiter = "-"
                    Exit For
                Case "/"

                    'Changed 11.11.14
                    'Set the format of the dates used
                    '1) we assume that when reading from file date are written as US-dates
                    '2) We asume that when we read from a DB we must get the date written
                    '   as the operatingsystem is using
                    bUSDate = True
                    sDelimiter = "/"
                    Exit For
                Case Else
            End Select
        Next i

        ' i is the position of the first delimiter, or Len + 1 when none is found. A delimiter at
        ' position 4 or later means the year comes first (bStructIsOK True). Otherwise the year
        ' must be last.
        If i < 4 Then
            bStructIsOK = False
        Else
            bStructIsOK = True
        End If

        'Search for delimiters to see if that is accordingly
        If Len(sString2) - Len(Replace(sString2, sDelimiter, "", 1, -1, CompareMethod.Text)) = 2 Then
            bError = False
        Else
            bError = True
        End If

        If Not bError Then
            If bStructIsOK Then
                If Mid(sString2, 5, 1) = sDelimiter Then
                    'First 4 digits are year
                    sCenturyYear = Left(sString2, 4)
                    If Mid(sString2, 7, 1) = sDelimiter Then
                        sMonths = "0" & Mid(sString2, 6, 1)
                    ElseIf Mid(sString2, 8, 1) = sDelimiter Then
                        sMonths = Mid(sString2, 6, 2)
                    Else
                        bError = True
                    End If

                    If Not bError Then
                        'Try for two digit Days
                        If Left(Right(sString2, 3), 1) = sDelimiter Then
                            sYears = Right(sString2, 2)
                        ElseIf Left(Right(sString2, 2), 1) = sDelimiter Then
                            sYears = "0" & Right(sString2, 1)
                        Else
                            bError = True
                        End If
                    End If
                Else
                    bError = True
                End If
            Else
                'Last 4 digits are year
                If Mid(sString2, Len(sString2) - 4, 1) = sDelimiter Then
                    sCenturyYear = Right(sString2, 4)
                    If Mid(sString2, 2, 1) = sDelimiter Then
                        If bUSDate Then
                            sMonths = "0" & Left(sString2, 1)
                        Else
                            sYears = "0" & Left(sString2, 1)
                        End If

                        If Mid(sString2, 4, 1) = sDelimiter Then
                            If bUSDate Then
                                sYears = "0" & Mid(sString2, 3, 1)
                            Else
                                sMonths = "0" & Mid(sString2, 3, 1)
                            End If
                        ElseIf Mid(sString2, 5, 1) = sDelimiter Then
                            If bUSDate Then
                                sYears = Mid(sString2, 3, 2)
                            Else
                                sMonths = Mid(sString2, 3, 2)
                            End If
                        Else
                            bError = True
                        End If

                    ElseIf Mid(sString2, 3, 1) = sDelimiter Then
                        If bUSDate Then
                            sMonths = Left(sString2, 2)
                        Else
                            sYears = Left(sString2, 2)
                        End If
                        If Mid(sString2, 5, 1) = sDelimiter Then
                            If bUSDate Then
                                sYears = "0" & Mid(sString2, 4, 1)
                            Else
                                sMonths = "0" & Mid(sString2, 4, 1)
                            End If

                        ElseIf Mid(sString2, 6, 1) = sDelimiter Then
                            If bUSDate Then
                                sYears = Mid(sString2, 4, 2)
                            Else
                                sMonths = Mid(sString2, 4, 2)
                            End If
                        Else
                            bError = True
                        End If
                    Else
                        bError = True
                    End If
                Else
                    bError = True
                End If
            End If
        End If

        If bError Then
            Err.Raise(30023, "StringToDateAdvanced", LRSCommon(30023, sString))
        Else
            StringToDateAdvanced = StringToDate(sCenturyYear & sMonths & sYears)
        End If

    End Function

    ''' <summary>
    ''' Character positions in sFormat map to the same positions in sString, so both must share one
    ''' layout and widths. The first letter of each run sets the start, and every occurrence of that
    ''' letter adds to the length. Under Option Compare Text, lower-case letters count too. Example:
    ''' "DD.MM.YYYY" with "22.12.2017" gives "20171222".
    ''' </summary>
    Public Function StringToDateConversion(ByRef sString As String, ByRef sFormat As String) As Date  'sFormat can have YYYY|YY MM|M DD|D and must also include the delimiters (or separators if that termonalogy is preferred.
        Dim sDay As String, sMonth As String, sYear As String
        Dim i As Integer, j As Integer
        Dim iYStart As Integer, iMStart As Integer, iDStart As Integer, iYLen As Integer, iMLen As Integer, iDLen As Integer
        Dim sStringtoChk As String

        Try
            '20171222
            For j = 1 To Len(sFormat)
                sStringtoChk = Mid(sFormat, j, 1)
                Select Case sStringtoChk
                    Case "Y"
                        If iYStart = 0 Then
                            iYStart = j
                        End If
                        iYLen = iYLen + 1
                    Case "M"
                        If iMStart = 0 Then
                            iMStart = j
                        End If
                        iMLen = iMLen + 1
                    Case "D"
                        If iDStart = 0 Then
                            iDStart = j
                        End If
                        iDLen = iDLen + 1
                End Select
            Next
            sYear = Mid(sString, iYStart, iYLen)
            sMonth = Mid(sString, iMStart, iMLen)
            sDay = Mid(sString, iDStart, iDLen)
            StringToDateConversion = StringToDate(sYear & sMonth & sDay)
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception with message 30051 and the inner
            ' message, so the original exception type is lost.
            Throw New Exception(LRSCommon(30051, sString, sFormat) & vbCrLf & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Checks the length, a year from 04 to 90, a day up to 31 and a month up to 12. "310219" passes.
    ''' </summary>
    Public Function StringContainsValidNOShortDate(ByRef sString As String) As Boolean
        'Checks that a string can be converted to a date
        '(Format DDMMYY)

        StringContainsValidNOShortDate = True

        If Len(sString) <> 6 Then
            StringContainsValidNOShortDate = False
            Exit Function
        End If

        If Val(Right(sString, 2)) < 4 Or Val(Right(sString, 2)) > 90 Then
            StringContainsValidNOShortDate = False
            Exit Function
        End If
        If Val(Left(sString, 2)) > 31 Then
            StringContainsValidNOShortDate = False
            Exit Function
        End If
        If Val(Mid(sString, 3, 2)) > 12 Then
            StringContainsValidNOShortDate = False
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' On Error Resume Next lets a missing picture file or a failing control be skipped silently.
    ''' lHeight is ByRef and the scaled value goes back to the caller. Only the form's top-level
    ''' controls are visited.
    ''' </summary>
    Sub FormvbStyle(ByRef frm As System.Windows.Forms.Form, ByRef sPic As String, Optional ByRef lHeight As Integer = 0, Optional ByVal lStartHeight As Long = 110)
        'Removes the Gray background color on labels, checkboxes and Option boxes

        Dim cont As System.Windows.Forms.Control
        Dim sControlName As String = ""
        Dim sFilename As String = ""
        Dim oImage(0) As System.Windows.Forms.PictureBox
        Dim i As Short

        On Error Resume Next

        'Assume screenresolution of 1280 pixels

        If lHeight = 0 Then
            lHeight = 55
        Else
            ' Example: 600 becomes 51.
            lHeight = lHeight * 0.085 '60 pixels/inch assumed
        End If

        frm.BackColor = System.Drawing.Color.White

        For Each cont In frm.Controls
            ' This compares against the control's runtime type name, so only classes with exactly
            ' these names match.
            sControlName = TypeName(cont)

            If sControlName = "Label" Then
                ' Labels whose names contain "lblLine" keep their own color.
                If cont.Name.IndexOf("lblLine") = -1 Then
                    cont.BackColor = System.Drawing.Color.White
                End If

            ElseIf sControlName = "CheckBox" Then
                cont.BackColor = System.Drawing.Color.White

            ElseIf sControlName = "TextBox" Then
                If cont.Name = "txtlblInvoiceSeek" Then
                ElseIf cont.Name = "txtLblWhoLocked" Then

                ElseIf cont.Name = "txtInvoiceSeek" Then

                Else
                    cont.BackColor = System.Drawing.Color.White
                End If

            ElseIf sControlName = "RadioButton" Then
                cont.BackColor = System.Drawing.Color.White

            ElseIf sControlName = "Button" Then
                cont.BackColor = System.Drawing.Color.White

            ElseIf sControlName = "Menu" Then
                cont.BackColor = System.Drawing.Color.White

            ElseIf sControlName = "Toolbar" Then
                cont.BackColor = System.Drawing.Color.White

            ElseIf sControlName = "ListView" Then
                cont.BackColor = System.Drawing.Color.White

            ElseIf sControlName = "GroupBox" Then
                If cont.Name = "frameLabels" Then
                    ' The frame named frameLabels gets a pale yellow instead of white.
                    cont.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(250, 240, 180))
                Else
                    cont.BackColor = System.Drawing.Color.White
                End If
            End If

        Next cont


        If Len(sPic) > 0 Then
            'Add some picture
            i = i + 1
            ' Index 0 of oImage is never used. i counts the pictures added.
            ReDim Preserve oImage(i)
            oImage(i) = New System.Windows.Forms.PictureBox

            oImage(i).Name = "ctlImage" & i

            ' setting the bounds
            oImage(i).SetBounds(15, lStartHeight, 200, lHeight + 85)

            'checking whether the project is started in the development environment or as an exe
            If RunTime() Then
                ' Depending on RunTime(), the picture is read from the application's folder or
                ' from a fixed development folder.
                sFilename = My.Application.Info.DirectoryPath & "\" & sPic
            Else
                sFilename = "C:\Projects\Pelnovik\Graphics\" & sPic
            End If
            'setting  the image from file 
            oImage(i).Image = System.Drawing.Image.FromFile(sFilename)

            'setting  the in visible as fact
            oImage(i).Visible = True
            'Make it visible
            frm.Controls.Add(oImage(i))
        End If

        ' The background is 1500 wide and lHeight high, stretched, and sent to the back so other
        ' controls stay on top.
        i = i + 1
        ReDim Preserve oImage(i)
        oImage(i) = New System.Windows.Forms.PictureBox
        oImage(i).SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage

        'setting the bpunds  
        oImage(i).SetBounds(0, 0, 1500, lHeight)

        'checking whether the project is started in the development environment or as an exe
        If RunTime() Then
            sFilename = My.Application.Info.DirectoryPath & "\background.jpg"
        Else
            sFilename = "C:\Projects\Pelnovik\Graphics\background.jpg"
        End If
        'setting  the image from file 
        oImage(i).Image = System.Drawing.Image.FromFile(sFilename)

        'setting  the in visible as fact
        oImage(i).Visible = True
        oImage(i).SendToBack()

        'Make it visible
        frm.Controls.Add(oImage(i))

    End Sub


End Module

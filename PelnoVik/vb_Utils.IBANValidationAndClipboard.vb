' Collects helpers for the vb_Utils module. They expand %-delimited date and time tokens in a
' path, read and write plain text on the Windows clipboard through locked global memory, place a
' form top-most at the lower right of the screen or remove its caption, wrap process environment
' variables, and check or build IBANs. The IBAN path runs from IsIBANNumber, which tests the
' country letters, the two check digits and a per-country length, into ValidateIBAN, which maps
' letters to two-digit numbers and reduces the result modulo 97 in chunks through
' GetModulus97Digits. CalculateIBAN works the other way, using GetModulusWithLargeNumbers to find
' the check digits for a BBAN. On each path that opens the clipboard, the clipboard functions
' close it again before returning, and no module state is kept between calls.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6.Support

Partial Module vb_Utils

    ''' <summary>
    ''' Expands every %...% token in sFilenamePathOut in place (ByRef) and also returns the result.
    ''' A ",n" suffix moves the base date by n bank days through GetBankday with "NO", or by n
    ''' calendar days when bDontUseBankdays is True. After that, one Y, M and D marker each may
    ''' shift the date by a single signed digit. Example: in March, the token %M-2D% sets
    ''' iMonthAdjust to -2, reduces the token to "MD" and prints "01" followed by the day.
    ''' </summary>
    Public Function ReplaceDateTimeStamp(ByRef sFilenamePathOut As String, Optional ByRef bDontUseBankdays As Boolean = False) As String
        Dim sPath, sFilename As String
        Dim iStartPos, iEndPos As Short
        Dim iCommaPos As Short
        Dim sIndex As String
        Dim iDayAdjust As Short
        Dim dDateToUse As Date
        Dim iYearAdjust, iMonthAdjust, iDayAjdust As Short

        sPath = Microsoft.VisualBasic.Left(sFilenamePathOut, InStrRev(sFilenamePathOut, "\"))
        sFilename = VB.Right(sFilenamePathOut, Len(sFilenamePathOut) - InStrRev(sFilenamePathOut, "\"))

        ' *********************************************************
        ' Also replace "%" in filename with date / time stamp
        ' To be used if we need uniqe filenames under the same folder
        ' Ex: FIL%DMhm%.TXT, will be replaced with:
        '     FIL15080832.TXT (15 aug at 08:32)
        ' *********************************************************
        ' Can also replace with other dates than toDay
        ' Ex: FIL%D+1Mhm%.TXT will be replaced with:
        ' FIL16080832.TXT (next day)
        iStartPos = 1
        ' Each pass expands one token. iStartPos is always moved past the inserted text, so digits
        ' already written are never scanned again.
        Do
            ' Find first % in the environmentstring
            iStartPos = InStr(iStartPos, sFilenamePathOut, "%")
            If iStartPos = 0 Then Exit Do
            iStartPos = iStartPos + 1
            ' Find the second % in the string
            iEndPos = InStr(iStartPos, sFilenamePathOut, "%") - 1
            ' sIndex is the text between the two percent signs, for example "DMhm" for %DMhm%.
            sIndex = Mid(sFilenamePathOut, iStartPos, iEndPos - iStartPos + 1)

            ' Where is there a comma in sIndex?
            iCommaPos = InStr(1, sIndex, ",")
            ' Val reads the leading number after the comma, so ",-1" gives -1 and ",x" gives 0.
            ' The part before the comma keeps the format letters. Without a comma, or with a zero
            ' offset, the base date is Now.
            If iCommaPos > 0 Then
                iDayAdjust = Val(Mid(sIndex, iCommaPos + 1))
                sIndex = Microsoft.VisualBasic.Left(sIndex, iCommaPos - 1)
                dDateToUse = Now
                If iDayAdjust <> 0 Then
                    If Not bDontUseBankdays Then
                        dDateToUse = GetBankday(Now, "NO", iDayAdjust)
                    Else
                        dDateToUse = Date.FromOADate(Now.ToOADate + iDayAdjust)
                    End If
                End If
            Else
                iDayAdjust = 0
                dDateToUse = Now
            End If

            ' 01.04.2016
            ' Is there one or more "Y" evaluations?
            If InStr(sIndex, "Y-") > 0 Then
                ' Only the first "Y-" or "Y+" is used, and only the one digit after the sign is
                ' read. For "Y-" it is negated so DateAdd goes back. Left keeps the Y itself and
                ' Mid drops the sign and digit, so "Y+1MD" becomes "YMD" and Y still prints the
                ' year.
                iYearAdjust = Val(Mid(sIndex, InStr(sIndex, "Y-") + 2, 1)) * -1
                dDateToUse = DateAdd(DateInterval.Year, iYearAdjust, dDateToUse)
                sIndex = Microsoft.VisualBasic.Left(sIndex, InStr(sIndex, "Y-")) & Mid(sIndex, InStr(sIndex, "Y-") + 3)
            ElseIf InStr(sIndex, "Y+") > 0 Then
                iYearAdjust = Val(Mid(sIndex, InStr(sIndex, "Y+") + 2, 1))
                dDateToUse = DateAdd(DateInterval.Year, iYearAdjust, dDateToUse)
                sIndex = Microsoft.VisualBasic.Left(sIndex, InStr(sIndex, "Y+")) & Mid(sIndex, InStr(sIndex, "Y+") + 3)
            End If

            ' Is there one or more "M" evaluations ?
            If InStr(sIndex, "M-") > 0 Then
                ' Months follow the same pattern as years. DateAdd keeps the day within the target
                ' month, so a day past that month's end becomes its last day.
                iMonthAdjust = Val(Mid(sIndex, InStr(sIndex, "M-") + 2, 1)) * -1
                dDateToUse = DateAdd(DateInterval.Month, iMonthAdjust, dDateToUse)
                sIndex = Microsoft.VisualBasic.Left(sIndex, InStr(sIndex, "M-")) & Mid(sIndex, InStr(sIndex, "M-") + 3)
            ElseIf InStr(sIndex, "M+") > 0 Then
                iMonthAdjust = Val(Mid(sIndex, InStr(sIndex, "M+") + 2, 1))
                dDateToUse = DateAdd(DateInterval.Month, iMonthAdjust, dDateToUse)
                sIndex = Microsoft.VisualBasic.Left(sIndex, InStr(sIndex, "M+")) & Mid(sIndex, InStr(sIndex, "M+") + 3)
            End If

            ' Is there one or more "D" evaluations ?
            If InStr(sIndex, "D-") > 0 Then
                ' Days are shifted through OLE date arithmetic. Adding or subtracting the digit
                ' from ToOADate moves whole days and keeps the time of day. Here the subtraction
                ' itself does the going back, so no negation is needed.
                iDayAjdust = Val(Mid(sIndex, InStr(sIndex, "D-") + 2, 1))
                dDateToUse = Date.FromOADate(dDateToUse.ToOADate - iDayAjdust)
                sIndex = Microsoft.VisualBasic.Left(sIndex, InStr(sIndex, "D-")) & Mid(sIndex, InStr(sIndex, "D-") + 3)
            ElseIf InStr(sIndex, "D+") > 0 Then
                iDayAjdust = Val(Mid(sIndex, InStr(sIndex, "D+") + 2, 1))
                dDateToUse = Date.FromOADate(dDateToUse.ToOADate + iDayAjdust)
                sIndex = Microsoft.VisualBasic.Left(sIndex, InStr(sIndex, "D+")) & Mid(sIndex, InStr(sIndex, "D+") + 3)
            End If

            ' Handle DateStamp
            sIndex = Replace(sIndex, "Y", Trim(Str(Year(dDateToUse))))
            ' Y has already become four digits and y now becomes the last two. The inserted digits
            ' contain no letters, so the later replacements cannot hit them. Replace compares
            ' case-sensitively here, which keeps M (month) apart from m (minute).
            sIndex = Replace(sIndex, "y", Microsoft.VisualBasic.Right(CStr(Year(dDateToUse)), 2))
            sIndex = Replace(sIndex, "M", PadLeft(Str(Month(dDateToUse)), 2, "0"))
            sIndex = Replace(sIndex, "D", PadLeft(Str(DateAndTime.Day(dDateToUse)), 2, "0"))
            ' Hours, minutes and seconds are read from Now rather than dDateToUse, so none of the
            ' offsets ever change the time part.
            sIndex = Replace(sIndex, "h", PadLeft(Str(Hour(Now)), 2, "0"))
            sIndex = Replace(sIndex, "m", PadLeft(Str(Minute(Now)), 2, "0"))
            sIndex = Replace(sIndex, "s", PadLeft(Str(Second(Now)), 2, "0"))
            ' iStartPos - 2 is the character before the opening % and iEndPos + 2 the one after
            ' the closing %, so both signs go with the token. For "FIL%DMhm%.TXT", iStartPos is 5
            ' and iEndPos 8, which keeps "FIL" and ".TXT".
            sFilenamePathOut = Microsoft.VisualBasic.Left(sFilenamePathOut, iStartPos - 2) & sIndex & Mid(sFilenamePathOut, iEndPos + 2)
            ' Continuing the example, 8 digits inserted at position 4 give 4 - 1 + 8 = 11, so the
            ' next search starts at the character after the inserted text.
            iStartPos = iStartPos - 1 + Len(sIndex)
        Loop

        ReplaceDateTimeStamp = sFilenamePathOut

    End Function
    ''' <summary>
    ''' Returns the clipboard text in format 1, read as an ANSI string. sErrorString is only written
    ''' on failure, so callers should clear it first. On every failure path the result is Nothing.
    ''' </summary>
    Public Function ClipBoard_GetData(ByRef sErrorString As String) As String

        Dim hGlobalMemory As Integer, lpGlobalMemory As Integer
        Dim hClipMemory As Integer, x As Integer
        Dim sReturnString As String

        ' Try to open the Clipboard
        If OpenClipboard(0) = 0 Then
            sErrorString = "Cannot open Clipboard. Another app. may have it open"
            Exit Function
        End If

        ' Get the handle of the Clipboard data
        hClipMemory = GetClipboardData(1)
        ' A zero handle means the clipboard holds no data in that format. The jump skips the copy
        ' but still reaches CloseClipboard.
        If hClipMemory = 0 Then
            sErrorString = "Could not allocate memory"
            GoTo CloseClipboardForError
        End If

        ' Lock the handle to get a far pointer to the global memory
        lpGlobalMemory = GlobalLock(hClipMemory)
        If Not IsDBNull(lpGlobalMemory) Then

            ' Get the string data from memory
            sReturnString = Space(Len(System.Runtime.InteropServices.Marshal.PtrToStringAnsi(New IntPtr(lpGlobalMemory))) + 1)
            x = lstrcpy(sReturnString, lpGlobalMemory)   ' First parameter is receiving buffer, second is data from clipboard

            ' Unlock the memory. 
            x = GlobalUnlock(hClipMemory)

            ' Extract the data from the null terminated string
            sReturnString = Mid$(sReturnString, 1, InStr(1, sReturnString, Chr(0), 0) - 1)

        Else
            sErrorString = "Could not lock memory to copy string from."
        End If

' Both the copy path and the no-data path end here, so a clipboard opened above is always closed.
CloseClipboardForError:

        ' Close the Clipboard
        x = CloseClipboard()
        ClipBoard_GetData = sReturnString

    End Function
    ''' <summary>
    ''' Copies MyString into moveable global memory of Len + 1 bytes, leaving room for the
    ''' terminator. It then empties the clipboard and hands the block over as format 1. The result
    ''' stays True unless the unlock, open or close check fails; each of these sets sErrorString.
    ''' </summary>
    Public Function ClipBoard_SetData(ByRef MyString As String, ByRef sErrorString As String) As Boolean

        Dim hGlobalMemory As Integer, lpGlobalMemory As Integer, hClipMemory As Integer, x As Integer
        ClipBoard_SetData = True

        ' Allocate moveable global memory
        hGlobalMemory = GlobalAlloc(GHND, Len(MyString) + 1)

        ' Lock the block to get a far pointer
        ' to this memory.
        lpGlobalMemory = GlobalLock(hGlobalMemory)

        ' copy the string to this global memory
        lpGlobalMemory = lstrcpy(lpGlobalMemory, MyString)

        ' Unlock the memory.
        If GlobalUnlock(hGlobalMemory) <> 0 Then
            ' A nonzero GlobalUnlock result is treated as failure, and the clipboard is then never
            ' opened or emptied.
            sErrorString = "Could not unlock memory location. Copy aborted."
            ClipBoard_SetData = False
        Else
            ' Open the Clipboard to copy data to.
            If OpenClipboard(0&) = 0 Then
                ' Leaving here skips CloseClipboard, since the open did not succeed.
                sErrorString = "Could not open the Clipboard. Copy aborted."
                ClipBoard_SetData = False
                Exit Function
            End If

            ' Clear the Clipboard.
            x = EmptyClipboard()

            ' Copy the data to the Clipboard.
            hClipMemory = SetClipboardData(1, hGlobalMemory)
        End If

        ' A zero from CloseClipboard turns the result False even when the data was already placed.
        If CloseClipboard() = 0 Then
            sErrorString = "Could not close Clipboard."
            ClipBoard_SetData = False
        End If

    End Function
    ''' <summary>
    ''' Each size is converted from pixels to twips and divided back by twips per pixel, so the
    ''' SetWindowPos arguments are in pixels. All four values are held in Short.
    ''' </summary>
    Public Sub StayOnTop(ByRef frmForm As System.Windows.Forms.Form, ByRef fOnTop As Boolean)
        ' Keep the window always on top. 

        Dim iFlag As Integer
        Dim iLeft, iTop, iWidth, iHeight As Short
        Dim objForm As System.Windows.Forms.Form

        objForm = frmForm
        ' The form's right edge meets the screen's right edge. For example, a 1920-pixel-wide
        ' screen and a 300-pixel-wide form give a left of 1620.
        iLeft = (PixelsToTwipsX(CDbl(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width)) / TwipsPerPixelX()) - (PixelsToTwipsX(objForm.Width) / TwipsPerPixelX())
        ' Also subtracts 400 twips, about 27 pixels at 15 twips per pixel, so the form sits that
        ' far above the bottom edge.
        iTop = ((PixelsToTwipsY(CDbl(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height)) / TwipsPerPixelY()) - (PixelsToTwipsY(objForm.Height) / TwipsPerPixelY())) - (400 / TwipsPerPixelY())
        iWidth = PixelsToTwipsX(objForm.Width) / TwipsPerPixelX()
        iHeight = PixelsToTwipsY(objForm.Height) / TwipsPerPixelY()
        objForm = Nothing

        iFlag = -2 ' HWND_NOTOPMOST
        If fOnTop Then iFlag = -1 ' HWND_TOPMOST
        ' With flags 0, SetWindowPos applies position and size as well as the z-order. Every call
        ' therefore re-places the form at the lower right, whichever value fOnTop has.
        SetWindowPos(frmForm.Handle.ToInt32, iFlag, iLeft, iTop, iWidth, iHeight, 0)
    End Sub
    ''' <summary>
    ''' Clears the &amp;HC00000 caption bits from the window style that GetWindowLong returns and
    ''' writes the style back, keeping all other style bits.
    ''' </summary>
    Public Sub HideCaptionBar(ByRef frmForm As System.Windows.Forms.Form)

        Dim Window_style As Integer
        'Get the original window style
        Window_style = GetWindowLong(frmForm.Handle.ToInt32, GWL_STYLE)

        'Erase title bar (WS_CAPTION)
        SetWindowLong(frmForm.Handle.ToInt32, GWL_STYLE, Window_style And Not (&HC00000))
        ' Makes the window redraw its frame so the removed caption shows at once.
        DrawMenuBar(frmForm.Handle.ToInt32)

    End Sub
    ''' <summary>
    ''' Maps True to 1 and False to 0, unlike CShort(True), which gives -1.
    ''' </summary>
    Public Function bVal(ByVal bBool As Boolean) As Short

        bVal = IIf(bBool = True, 1, 0)

    End Function
    ''' <summary>
    ''' Changes the variable for the current process only. Passing Nothing or an empty value removes
    ''' it. No return value is assigned, so the result is Nothing.
    ''' </summary>
    Public Function SetEnvironment(ByRef sName As String, ByRef sValue As String) As String

        Environment.SetEnvironmentVariable(sName, sValue)

    End Function
    Public Function GetEnvironment(ByRef sName As String) As String

        ' A missing variable gives Nothing.
        GetEnvironment = Environment.GetEnvironmentVariable(sName)

    End Function
    ''' <summary>
    ''' Moves the first four characters to the end and maps digits to themselves and A–Z to 10–35.
    ''' It drops the two check digits, appends "00", takes the remainder modulo 97, and compares 98
    ''' minus that remainder with the check digits. With bShowErrorMessage True, each failure is
    ''' raised with a LRSCommon text. With it False, the function returns False instead.
    ''' </summary>
    Public Function ValidateIBAN(ByRef sIBANNo As String, Optional ByRef bShowErrorMessage As Boolean = True) As Boolean
        Dim lCheckNo As Integer
        Dim lCounter As Integer
        Dim iModulus As Integer
        Dim sLetter As String
        Dim iAscii As Short
        Dim lLength As Integer
        Dim c As Integer
        Dim sTempAccount As String
        Dim sNumberAccount As String
        Dim bReturnValue As Boolean
        Dim lNumberAccount As Double

        On Error GoTo ERR_ValidateIBAN
        bReturnValue = True

        sTempAccount = UCase(sIBANNo)
        ' The check digits come from positions 3–4 of the input. If they are not numeric, 30002 is
        ' raised in both modes, and the handler then re-raises it or returns False.
        If Not IsNumeric(Mid(sIBANNo, 3, 2)) Then
            Err.Raise(30002, "ValidateIBAN", LRSCommon(30002))
        Else
            lCheckNo = Val(Mid(sIBANNo, 3, 2))
        End If

        ' Move first 4 letters to the end of the number
        sTempAccount = Mid(sTempAccount, 5) & Left(sTempAccount, 4)

        ' Worked example: "AB12345" is rotated to "45AB12". lLength is 6 - 2 = 4, so only "45AB"
        ' is converted, giving "451011". The check digits "12" are left out and replaced by the
        ' "00" appended below.
        lLength = Len(sTempAccount) - 2
        sNumberAccount = ""
        For lCounter = 1 To lLength
            sLetter = Mid(sTempAccount, lCounter, 1)
            iAscii = Asc(sLetter)
            ' Codes 48–57 are '0'–'9' and 65–90 are 'A'–'Z'. A letter becomes its code minus 55,
            ' so A is 10 and Z is 35. Input was upper-cased, so lowercase letters pass, but spaces
            ' and punctuation do not.
            If iAscii > 47 And iAscii < 58 Then
                'Numeric
                sNumberAccount = sNumberAccount & sLetter
            ElseIf iAscii > 64 And iAscii < 91 Then
                'Letter
                sNumberAccount = sNumberAccount & Trim(Str(iAscii - 55))
            Else
                ' In quiet mode the bad character adds nothing to the digit string, and the loop
                ' goes on with the result already False.
                If bShowErrorMessage Then
                    Err.Raise(30001, "ValidateIBAN", LRSCommon(30001, sLetter)) '"ValidateIBAN", "Account number contains an invalid character; " & sLetter
                Else
                    bReturnValue = False
                End If
            End If

        Next lCounter
        ' Add the control numbers
        sNumberAccount = sNumberAccount & "00"

        ' While more than nine digits remain, the first nine are replaced by their remainder (at
        ' most 96, so two digits). That remainder is prefixed to the rest of the string from
        ' position HELP_CONTEXTMENU onward. The last nine or fewer digits give the final
        ' remainder. Nine-digit values are held exactly in a Double.
        While Not Len(sNumberAccount) = 0
            If Len(sNumberAccount) > 9 Then
                lNumberAccount = CDbl(Left(sNumberAccount, 9))
                iModulus = GetModulus97Digits(lNumberAccount)
                sNumberAccount = Trim(Str(iModulus)) & Mid(sNumberAccount, HELP_CONTEXTMENU)
            Else
                lNumberAccount = CDbl(sNumberAccount)
                iModulus = GetModulus97Digits(lNumberAccount)
                sNumberAccount = ""
            End If
        End While

        ' For the digits 45101100, the remainder is 77 and the expected check is 98 - 77 = 21. The
        ' check digits 12 do not match, so this input fails.
        iModulus = 98 - iModulus
        If iModulus <> lCheckNo Then
            If bShowErrorMessage Then
                Err.Raise(30003, "ValidateIBAN", LRSCommon(30003)) '"ValidateIBAN", "Account number contains an invalid control number"
            Else
                bReturnValue = False
            End If
        End If
        ValidateIBAN = bReturnValue
        Exit Function

' Reached from any raise above, including the deliberate 3000x ones. With bShowErrorMessage, the
' error is passed on unchanged. Without it, the function returns False.
ERR_ValidateIBAN:
        If bShowErrorMessage Then
            ValidateIBAN = False
            Err.Raise(Err.Number, Err.Source, Err.Description)
        Else
            'bShowErrorMessage = False, and we go on
            ValidateIBAN = False
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Computes n - Int(n / 97) * 97. For example, 200 gives 200 - 194 = 6. The result fits in
    ''' Integer because it is below 97 for non-negative input.
    ''' </summary>
    Public Function GetModulus97Digits(ByRef nNumberToCalculate As Double) As Integer
        GetModulus97Digits = nNumberToCalculate - Int(nNumberToCalculate / 97) * 97.0
    End Function
    ''' <summary>
    ''' Returns the country code, then two check digits, then the BBAN. Both country characters must
    ''' be uppercase letters: "NO" becomes 23 and 24, so "232400" is appended to the BBAN before the
    ''' remainder is taken. The BBAN must contain digits only.
    ''' </summary>
    Public Function CalculateIBAN(ByRef sBBAN As String, ByRef sCountry As String) As String

        Dim sCheckdigits As String

        sCheckdigits = (Asc(sCountry.Substring(0, 1)) - 55).ToString("00") + (Asc(sCountry.Substring(1, 1)) - 55).ToString("00") + "00"

        ' The check is 98 minus the remainder, so a remainder of 90 gives 8. PadLeft with width 2
        ' turns it into "08".
        CalculateIBAN = sCountry & PadLeft(CStr(98 - GetModulusWithLargeNumbers(sBBAN & sCheckdigits, 97)).ToString, 2, "00") & sBBAN

    End Function
    ''' <summary>
    ''' Each pass that cannot parse the string as a Long replaces its first three digits with their
    ''' remainder. This keeps the whole number congruent modulo iModulus while shortening it by at
    ''' least one digit when iModulus is at most 100. Example: "123" followed by other digits
    ''' becomes "26" followed by those digits. Input containing non-digits throws from CInt or
    ''' Substring.
    ''' </summary>
    Public Function GetModulusWithLargeNumbers(ByVal sInString As String, ByVal iModulus As Integer) As Integer
        Dim lRightLength As Integer
        Dim lNumberToCalculate As Long
        Dim nRightPart As Integer
        Dim bExitLoop As Boolean
        Dim iReturnInteger As Integer

        While Not bExitLoop
            If Long.TryParse(sInString, lNumberToCalculate) Then
                iReturnInteger = lNumberToCalculate Mod iModulus
                bExitLoop = True
            Else
                ' Take the first 3 digits and calculate them
                Dim df As String = sInString.Substring(0, 3)
                Dim I3Digits As Integer = CInt(df)

                sInString = (I3Digits Mod iModulus).ToString & sInString.Substring(3, sInString.Length - 3)
            End If

        End While

        Return iReturnInteger

    End Function
    ''' <summary>
    ''' Returns TristateTrue when the shape (and, if requested, the checksum) passes, and
    ''' TristateFalse when the shape fails. It returns TristateUseDefault when the checksum fails or
    ''' when a quiet-mode error happens during validation. Country codes not listed pass on shape
    ''' alone.
    ''' </summary>
    Public Function IsIBANNumber(ByRef sAccountNo As String, ByRef bValidateAsWell As Boolean, Optional ByRef bShowErrorMessage As Boolean = True, Optional ByRef sErrorMessage As String = "") As Scripting.Tristate

        Dim asciiNr As Short
        Dim bReturnValue As Boolean
        Dim bValidateAccountNo As Boolean
        Dim bReturnWhat As Boolean
        'Check for the length of the account number.
        'AT
        'BE
        'CY
        'DE
        'DK
        'ES
        'FI
        'FR
        'GB
        'GR
        'IE
        'IT
        'LU
        'MT
        'NL
        'PT
        'SI
        On Error GoTo ERR_IsIBANNumber

        bReturnValue = False
        ' Fewer than three characters jumps to NormalExit without setting a result, so the enum's
        ' default of zero is returned, which is TristateFalse.
        If Len(sAccountNo) < 3 Then
            bReturnWhat = False
            GoTo NormalExit
        Else
            bReturnWhat = True
            ' The two first characters are the country codes
            asciiNr = Asc(UCase(Microsoft.VisualBasic.Left(sAccountNo, 1)))
            If asciiNr > 64 And asciiNr < 91 Then
                bReturnWhat = True
            Else
                bReturnWhat = False
            End If
            asciiNr = Asc(UCase(Mid(sAccountNo, 2, 1)))
            If bReturnWhat Then
                If asciiNr > 64 And asciiNr < 91 Then
                    bReturnWhat = True
                Else
                    bReturnWhat = False
                End If
            End If
            ' The 3 & 4 characters are numeric
            If bReturnWhat Then
                If IsNumeric(Mid(sAccountNo, 3, 2)) Then
                    bReturnWhat = True
                Else
                    bReturnWhat = False
                End If
            End If

            ' Len counts every character, so an IBAN written with spaces fails the length test.
            ' For example, "DK" passes only at exactly 18 characters.
            If bReturnWhat Then
                'OK, The first characters have passed the test, the next step is to check the length of
                ' our account no
                Select Case UCase(Microsoft.VisualBasic.Left(sAccountNo, 2))
                    Case "DE" 'Tyskland
                        If Len(sAccountNo) = 22 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "DK" 'Danmark
                        If Len(sAccountNo) = 18 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "FI" 'Finland
                        If Len(sAccountNo) = 18 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "GB" 'Storbritannia
                        If Len(sAccountNo) = 22 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "BE" 'Belgia
                        If Len(sAccountNo) = 16 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "FR" 'Frankrike
                        If Len(sAccountNo) = 27 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "GR" 'Hellas
                        If Len(sAccountNo) = 27 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "IE" 'Irland
                        If Len(sAccountNo) = 22 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "IT" 'Italia
                        If Len(sAccountNo) = 27 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "LU" 'Luxembourg
                        If Len(sAccountNo) = 20 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "NL" 'Nederland
                        If Len(sAccountNo) = 18 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "PT" 'Portugal
                        If Len(sAccountNo) = 25 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "SI" 'Slovenia
                        If Len(sAccountNo) = 19 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "ES" 'Spain
                        If Len(sAccountNo) = 24 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "AT" 'Østerrike
                        If Len(sAccountNo) = 20 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "CY" 'Kypros
                        If Len(sAccountNo) = 28 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    Case "MT" 'Malta
                        If Len(sAccountNo) = 31 Then
                            bReturnWhat = True
                        Else
                            bReturnWhat = False
                        End If
                    ' Any other two-letter code passes the length step unchecked.
                    Case Else
                        'Return true AFTER all characters (<>iban).
                        bReturnWhat = True
                End Select
            End If
            ' Set before validation so the error handler can report a failure inside ValidateIBAN
            ' as TristateUseDefault.
            bValidateAccountNo = True
            ' With bShowErrorMessage True, a bad checksum comes back from ValidateIBAN as a raised
            ' error, not as False. It therefore leaves through the handler below.
            If bReturnWhat And bValidateAsWell Then
                If ValidateIBAN(sAccountNo, bShowErrorMessage) Then
                    IsIBANNumber = Scripting.Tristate.TristateTrue
                Else
                    IsIBANNumber = Scripting.Tristate.TristateUseDefault
                End If
            Else
                If bReturnWhat Then
                    IsIBANNumber = Scripting.Tristate.TristateTrue
                Else
                    IsIBANNumber = Scripting.Tristate.TristateFalse
                End If
            End If
        End If

        Exit Function


ERR_IsIBANNumber:
        If bShowErrorMessage Then
            'If a human is watching, raise the error to be trapped
            Err.Raise(Err.Number, "ISIBANNumber", Err.Description)
        Else
            ' Don't stop, save the message to the logfile
            sErrorMessage = Err.Description
            ' A quiet error after validation began yields TristateUseDefault, the same value as a
            ' failed checksum. An earlier error yields TristateFalse.
            If bValidateAccountNo Then
                IsIBANNumber = Scripting.Tristate.TristateUseDefault
            Else
                IsIBANNumber = Scripting.Tristate.TristateFalse
            End If
        End If
        Exit Function
NormalExit:
    End Function

End Module

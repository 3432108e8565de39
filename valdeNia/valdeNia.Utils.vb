' Gathers general helpers used across the program: expanding date and time tokens in output file
' names, reading and writing plain text on the Windows clipboard through global memory handles,
' placing and restyling form windows with user32 calls, process environment variables, and IBAN
' checks and check-digit calculation. The clipboard routines report failure through a ByRef error
' string instead of raising. The IBAN routines raise numbered errors unless told to stay quiet.
' IsIBANNumber checks the format and may call ValidateIBAN, which reduces the number with
' GetModulus97Digits. CalculateIBAN uses GetModulusWithLargeNumbers to build the check digits.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports Microsoft.Identity.Client
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports valdeNia.Special
Imports System.ServiceModel
Imports MSXML2

Partial Module vb_Utils

    ''' <summary>
    ''' Rewrites each %...% token in the path in place and also returns it, so the caller's variable
    ''' changes too. For example, %YMD,-3% becomes the four-digit year, month and day of a date
    ''' three days back, counted through GetBankday with "NO" unless bDontUseBankdays is set.
    ''' </summary>
    Public Function ReplaceDateTimeStamp(ByRef sFilenamePathOut As String, Optional ByRef bDontUseBankdays As Boolean = False) As String
        Dim sPath As String
        Dim sFilename As String
        Dim x As Short
        Dim i As Short
        Dim j As Short
        Dim sTmp As String
        Dim iDoffsettime As Short
        Dim sTmpDate As Date
        Dim iYYOffset As Short
        Dim iMMOffset As Short
        Dim iDDOffset As Short

        ' Split Pathname into Path and name:
        sPath = Microsoft.VisualBasic.Left(sFilenamePathOut, InStrRev(sFilenamePathOut, "\"))
        sFilename = Microsoft.VisualBasic.Right(sFilenamePathOut, Len(sFilenamePathOut) - InStrRev(sFilenamePathOut, "\"))

        ' Time stamp in filename:
        ' if %D% DD will be replaced by current date (+ or - offset-time) with mm,
        ' %Y% YY will be replaced by current date (+ or - offset-time) with yy,
        ' %h\, %m\ and %s\ will be replaced by current time, hours/minutes/seconds
        i = 1
        ' Each pass handles one token. Replaced text contains no %, so the search moves forward
        ' and ends when InStr finds no more.
        Do
            i = InStr(i, sFilenamePathOut, "%")
            If i = 0 Then 'No more "timestamps"
                Exit Do
            End If
            ' Get offset in days, hrs, min, sec or year/month/dat
            i = i + 1 'Jump one char first
            ' j is the last character before the closing %. A token with no closing % makes the
            ' length passed to Mid negative, which raises an error.
            j = InStr(i, sFilenamePathOut, "%") - 1
            sTmp = Mid(sFilenamePathOut, i, j - i + 1) 'Everything from i to first %, without the %'s

            ' Text after a comma is a day offset for the whole token, such as "D,-3". It is
            ' applied before any Y, M or D offsets inside the token.
            x = InStr(1, sTmp, ",")
            sTmpDate = Now()
            If x > 0 Then  ' ID,-3
                iDoffsettime = CShort(Val(Mid(sTmp, x + 1)))
                sTmp = Left(sTmp, x - 1)
                ' Add iDoffsettime days to current dat
                If iDoffsettime Then
                    If Not bDontUseBankdays Then
                        sTmpDate = GetBankday(Now, "NO", iDoffsettime)
                    Else
                        sTmpDate = System.Date.FromOADate(Now.ToOADate + iDoffsettime)
                    End If
                End If
            Else
                iDoffsettime = 0
            End If

            ' Only one digit after the sign is read, so "Y-12" shifts one year. Rebuilding sTmp
            ' keeps the Y and drops the sign and digit, so "Y-1MD" becomes "YMD" for the
            ' substitution below.
            If InStr(sTmp, "Y-", CompareMethod.Text) > 0 Then
                iYYOffset = CShort(Val(Mid(sTmp, InStr(sTmp, "Y-", CompareMethod.Text) + 2, 1)) * -1)
                sTmpDate = DateAdd(DateInterval.Year, iYYOffset, sTmpDate)
                sTmp = Left(sTmp, InStr(sTmp, "Y-", CompareMethod.Text)) & Mid(sTmp, InStr(sTmp, "Y-", CompareMethod.Text) + 3)
            ElseIf InStr(sTmp, "Y+", CompareMethod.Text) > 0 Then
                iYYOffset = CShort(Val(Mid(sTmp, InStr(sTmp, "Y+", CompareMethod.Text) + 2, 1)))
                sTmpDate = DateAdd(DateInterval.Year, iYYOffset, sTmpDate)
                sTmp = Left(sTmp, InStr(sTmp, "Y+", CompareMethod.Text)) & Mid(sTmp, InStr(sTmp, "Y+", CompareMethod.Text) + 3)
            End If

            If InStr(sTmp, "M-", CompareMethod.Text) > 0 Then
                iMMOffset = CShort(Val(Mid(sTmp, InStr(sTmp, "M-", CompareMethod.Text) + 2, 1)) * -1)
                sTmpDate = DateAdd(DateInterval.Month, iMMOffset, sTmpDate)
                sTmp = Left(sTmp, InStr(sTmp, "M-", CompareMethod.Text)) & Mid(sTmp, InStr(sTmp, "M-", CompareMethod.Text) + 3)
            ElseIf InStr(sTmp, "M+", CompareMethod.Text) > 0 Then
                iMMOffset = CShort(Val(Mid(sTmp, InStr(sTmp, "M+", CompareMethod.Text) + 2, 1)))
                sTmpDate = DateAdd(DateInterval.Month, iMMOffset, sTmpDate)
                sTmp = Left(sTmp, InStr(sTmp, "M+", CompareMethod.Text)) & Mid(sTmp, InStr(sTmp, "M+", CompareMethod.Text) + 3)
            End If

            ' Unlike the year and month cases, the digit stays positive here and is subtracted
            ' through the OLE date value, so "D-2" moves two calendar days back and never uses
            ' bank days.
            If InStr(sTmp, "D-", CompareMethod.Text) > 0 Then
                iDDOffset = CShort(Val(Mid(sTmp, InStr(sTmp, "D-", CompareMethod.Text) + 2, 1)))
                sTmpDate = System.Date.FromOADate(sTmpDate.ToOADate - iDDOffset)
                sTmp = Left(sTmp, InStr(sTmp, "D-", CompareMethod.Text)) & Mid(sTmp, InStr(sTmp, "D-", CompareMethod.Text) + 3)
            ElseIf InStr(sTmp, "D+", CompareMethod.Text) > 0 Then
                iDDOffset = CShort(Val(Mid(sTmp, InStr(sTmp, "D+", CompareMethod.Text) + 2, 1)))
                sTmpDate = System.Date.FromOADate(sTmpDate.ToOADate + iDDOffset)
                sTmp = Left(sTmp, InStr(sTmp, "D+", CompareMethod.Text)) & Mid(sTmp, InStr(sTmp, "D+", CompareMethod.Text) + 3)
            End If

            ' Each Replace swaps only the first match (count 1). Y and M use binary comparison, so
            ' they take the upper-case letters before the lower-case y and m steps run.
            sTmp = Replace(sTmp, "Y", Trim(Str(Year(sTmpDate))), 1, , CompareMethod.Binary)
            sTmp = Replace(sTmp, "y", Right(CStr(Year(sTmpDate)), 2), 1, , CompareMethod.Text)
            sTmp = Replace(sTmp, "M", PadLeft(Str(Month(sTmpDate)), 2, "0"), 1, , CompareMethod.Binary)
            sTmp = Replace(sTmp, "D", PadLeft(Str(Day(sTmpDate)), 2, "0"), 1, , CompareMethod.Text)
            ' Hours, minutes and seconds always come from the current clock, not from the offset
            ' date.
            sTmp = Replace(sTmp, "h", PadLeft(Str(Hour(Now)), 2, "0"), 1, , CompareMethod.Text)
            sTmp = Replace(sTmp, "m", PadLeft(Str(Minute(Now)), 2, "0"), 1, , CompareMethod.Text)
            sTmp = Replace(sTmp, "s", PadLeft(Str(Second(Now)), 2, "0"), 1, , CompareMethod.Text)

            ' move over new replaced string:
            sFilenamePathOut = Left(sFilenamePathOut, i - 2) & sTmp & Mid(sFilenamePathOut, j + 1 + 1)
            ' i now points just past the inserted text. Left(i - 2) kept everything before the
            ' opening %, so the next search starts after this token's result.
            i = i - 1 + Len(sTmp)
        Loop

        Return sFilenamePathOut
    End Function
    ''' <summary>
    ''' Returns the clipboard's CF_TEXT (format 1) content as an ANSI string. On failure it leaves a
    ''' message in sErrorString and returns whatever MyString holds, which is Nothing when nothing
    ''' was copied.
    ''' </summary>
    Public Function ClipBoard_GetData(ByRef sErrorString As String) As String
        Dim hClipMemory As Integer
        Dim x As Integer
        Dim hMem As Integer
        Dim MyString As String

        ' Owner 0 ties the open clipboard to no window. On failure the function returns before any
        ' close call, because nothing was opened.
        If OpenClipboard(0) = 0 Then
            sErrorString = "Cannot open Clipboard. Another app. may have it open"
            Exit Function
        End If

        ' Obtain the handle to the global
        ' memory block that is referencing the text.
        hClipMemory = GetClipboardData(1)
        ' A zero handle means the clipboard holds no text in this format.
        If hClipMemory = 0 Then
            sErrorString = "Could not allocate memory"
        Else
            ' Lock Clipboard memory so we can reference
            ' the actual data string.
            hMem = GlobalLock(hClipMemory)

            If Not IsDbNull(hMem) Then
                ' The buffer is one character longer than the locked ANSI text, so lstrcpy has
                ' room for the terminating null.
                MyString = Space(Len(System.Runtime.InteropServices.Marshal.PtrToStringAnsi(New IntPtr(hMem))) + 1)

                ' Copy the data from the global memory block
                ' to our global string.
                x = lstrcpy(MyString, hMem)

                ' Unlocks as soon as the copy is done. The clipboard still owns the block, so it
                ' is unlocked and never freed here.
                x = GlobalUnlock(hClipMemory)

                'The lstrcpy function stops
                'copying when it encounters the first Null
                'character, so up to that point determines the
                'length of the string.
                MyString = Mid(MyString, 1, InStr(1, MyString, Chr(0), CompareMethod.Binary) - 1)
            Else
                sErrorString = "Could not lock memory to copy string from."
            End If
        End If

        ' Runs on every path after a successful open, so the clipboard is not left held by this
        ' process.
        x = CloseClipboard()

        ClipBoard_GetData = MyString

    End Function
    ''' <summary>
    ''' Copies MyString into a zero-filled movable global block one byte longer than the text, then
    ''' hands the block to the clipboard as CF_TEXT. Returns True only when every step reports
    ''' success.
    ''' </summary>
    Public Function ClipBoard_SetData(ByRef MyString As String, ByRef sErrorString As String) As Boolean
        Dim hGlobalMemory, lpGlobalMemory, hClipMemory, x As Integer
        Dim bCopy As Boolean

        bCopy = True

        ' Allocate moveable global memory.
        'GHND combines the GMem_Moveable and GMem_ZeroInit function.
        'This initializes memory contents to zero.

        hGlobalMemory = GlobalAlloc(GHND, Len(MyString) + 1)


        ' Lock the block to get a far pointer
        ' to this memory.

        lpGlobalMemory = GlobalLock(hGlobalMemory)

        ' Copy the string to this global memory.
        lpGlobalMemory = lstrcpy(lpGlobalMemory, MyString)

        ' Unlock the memory.
        If GlobalUnlock(hGlobalMemory) <> 0 Then
            ' GlobalUnlock returns nonzero while the block is still locked. In that case the copy
            ' is dropped, and the function jumps to the close step and returns False.
            sErrorString = "Could not unlock memory location. Copy aborted."
            bCopy = False
            GoTo CloseAndExit
        End If

        ' Open the Clipboard to copy data to.
        If OpenClipboard(0&) = 0 Then
            ' Leaving here skips CloseClipboard, because the clipboard was never opened. The
            ' function returns False.
            sErrorString = "Could not open the Clipboard. Copy aborted."
            bCopy = False
            Exit Function
        End If

        ' Clear the Clipboard.
        x = EmptyClipboard()

        ' Copy the data to the Clipboard.
        hClipMemory = SetClipboardData(1, hGlobalMemory)

' After SetClipboardData succeeds, the system owns hGlobalMemory, so the block is not freed on
' this path.
CloseAndExit:
        If CloseClipboard() = 0 Then
            sErrorString = "Could not close Clipboard."
            bCopy = False
        End If

        ClipBoard_SetData = bCopy

    End Function
    ''' <summary>
    ''' Moves the form to the bottom-right corner of the primary screen, keeping its size, and makes
    ''' it topmost or not according to fOnTop.
    ''' </summary>
    Public Sub StayOnTop(ByRef frmForm As System.Windows.Forms.Form, ByRef fOnTop As Boolean)
        Dim lOnTop As Integer
        Dim nScrWidth As Short
        Dim nScrHeight As Short
        Dim nWidth As Short
        Dim nHeight As Short

        With frmForm
            ' Converting to twips and dividing by twips per pixel gives pixels back. The left edge
            ' is screen width minus form width, so a 300-pixel form on a 1920-pixel screen lands
            ' at x = 1620.
            nScrWidth = CShort((Compatibility.VB6.PixelsToTwipsX(Screen.PrimaryScreen.Bounds.Width) / Compatibility.VB6.TwipsPerPixelX) - (Compatibility.VB6.PixelsToTwipsX(.Width) / Compatibility.VB6.TwipsPerPixelX))
            ' The extra 400 twips lift the form above a minimal taskbar. At 15 twips per pixel
            ' this is about 27 pixels, which CShort rounds with the rest.
            nScrHeight = CShort((Compatibility.VB6.PixelsToTwipsY(Screen.PrimaryScreen.Bounds.Height) / Compatibility.VB6.TwipsPerPixelY) - (Compatibility.VB6.PixelsToTwipsY(.Height) / Compatibility.VB6.TwipsPerPixelY) - (400 / Compatibility.VB6.TwipsPerPixelY)) ' minus min. taskbar hoyde
            nWidth = CShort(Compatibility.VB6.PixelsToTwipsX(.Width) / Compatibility.VB6.TwipsPerPixelX)
            nHeight = CShort(Compatibility.VB6.PixelsToTwipsY(.Height) / Compatibility.VB6.TwipsPerPixelY)
        End With

        ' HWND_TOPMOST and HWND_NOTOPMOST are the insert-after values that SetWindowPos uses to
        ' set or clear the always-on-top state.
        lOnTop = HWND_NOTOPMOST
        If fOnTop Then lOnTop = HWND_TOPMOST

        ' Flags 0 means position, size and z-order are all applied in one call.
        SetWindowPos((frmForm.Handle.ToInt32), lOnTop, nScrWidth, nScrHeight, nWidth, nHeight, 0)

    End Sub
    ''' <summary>
    ''' Removes the title bar and border by clearing those style bits on the live window handle. The
    ''' change lasts until the style is set again.
    ''' </summary>
    Public Sub HideCaptionBar(ByRef frmForm As System.Windows.Forms.Form)
        Dim lWndStyle As Integer

        lWndStyle = GetWindowLong(frmForm.Handle.ToInt32, GWL_STYLE)
        ' Masks out only WS_CAPTION and WS_BORDER and keeps every other style bit as read.
        SetWindowLong((frmForm.Handle.ToInt32), GWL_STYLE, lWndStyle And Not (WS_CAPTION Or WS_BORDER))
        ' Asks Windows to redraw the window frame so the removed caption disappears at once.
        DrawMenuBar((frmForm.Handle.ToInt32))

    End Sub
    ''' <summary>
    ''' Maps True to 1 and False to 0, for storing or comparing flags as numbers.
    ''' </summary>
    Public Function bVal(ByVal bBool As Boolean) As Short
        bVal = CShort(IIf(bBool, 1, 0))
    End Function
    ''' <summary>
    ''' Sets the variable only for this process and the processes it starts afterwards. No return
    ''' value is assigned, so the result is Nothing.
    ''' </summary>
    Public Function SetEnvironment(ByRef sName As String, ByRef sValue As String) As String
        '--------------------------------------------------------
        ' Sets the System Environment for (BAATH.DLL) -> Batch.
        '--------------------------------------------------------

        Environment.SetEnvironmentVariable(sName, sValue)

    End Function
    Public Function GetEnvironment(ByRef sName As String) As String
        Dim sValue As String
        Dim iLen As Integer
        Dim i As Integer

        '--------------------------------------------------------
        ' Gets the SysTem Environment for (BAATH.DLL) -> Batch.
        '--------------------------------------------------------

        ' The process environment, where the program's start hands its settings on. A missing
        ' variable gives Nothing.
        sValue = Environment.GetEnvironmentVariable(sName)
        GetEnvironment = sValue

    End Function
    ''' <summary>
    ''' Checks an IBAN with the mod-97 rule and returns True when it passes. When bShowErrorMessage
    ''' is True, each failure raises error 30001, 30002 or 30003 with text from LRSCommon. When it
    ''' is False, failures only make the result False.
    ''' </summary>
    Public Function ValidateIBAN(ByRef sIBANNo As String, Optional ByRef bShowErrorMessage As Boolean = True) As Boolean
        Dim iCounter As Integer
        Dim sTmp As String
        Dim bDigit As Short
        Dim nModules97 As Integer
        Dim iLenOfIBAN As Integer
        Dim sIBAN As String
        Dim sDigits As String
        Dim iCheckDigits As Integer
        Dim bIsOK As Boolean

        ' Every raise below lands in the handler at errValidateIBAN, including the numbered
        ' checks.
        On Error GoTo errValidateIBAN

        bIsOK = True

        sIBAN = UCase(sIBANNo)

        ' Check that CheckDigits (char 3-4) are numeric (0-9), and place them into iCheckDigits:
        If Not IsNumeric(Mid(sIBANNo, 3, 2)) Then
            Err.Raise(30002, "ValidateIBAN", LRSCommon(30002))
        Else
            ' The check digits are taken from the input as given. Upper-casing only matters for
            ' the letters.
            iCheckDigits = CInt(Val(Mid(sIBANNo, 3, 2)))
        End If

        ' Moving four initial characters (countrycode + CheckDigits) to the end:
        sIBAN = Mid(sIBAN, 5) & Left(sIBAN, 4)

        ' Getting Digits out of BBAN:
        ' Replace A..Z with 10..35
        iLenOfIBAN = Len(sIBAN) - 2 ' we have changed CheckDigits to 00
        ' The loop reads up to Len - 2 characters, so the two check digits, now at the end after
        ' the rotation, are skipped. The "00" added after the loop takes their place.
        sDigits = ""
        For iCounter = 1 To iLenOfIBAN
            sTmp = Mid(sIBAN, iCounter, 1)
            bDigit = CShort(Asc(sTmp))
            If bDigit > 47 And bDigit < 58 Then
                sDigits = sDigits & sTmp
            ElseIf bDigit > 64 And bDigit < 91 Then
                ' Asc minus 55 maps A to 10 and Z to 35. For example "DE" becomes "1314".
                sDigits = sDigits & Trim(Str(bDigit - 55))
            Else
                ' Spaces, lower-case letters outside A-Z after UCase, and punctuation all end up
                ' here.
                If bShowErrorMessage Then
                    Err.Raise(30001, "ValidateIBAN", LRSCommon(30001, sTmp))
                Else
                    bIsOK = False
                End If
            End If
        Next iCounter

        ' Add 00 for CheckDigit positions:
        sDigits = sDigits & "00"

        ' Calculate modulo 97 of large number
        Do Until Len(sDigits) = 0
            ' Works in chunks of nine digits so each value fits a Double exactly. The remainder is
            ' put back in front of the rest: 1234567890123 gives 123456789 mod 97 = 39, then
            ' 390123 mod 97 = 86.
            If Len(sDigits) > 9 Then
                nModules97 = GetModulus97Digits(Val(Left(sDigits, 9)))
                sDigits = Trim(Str(nModules97)) & Mid(sDigits, 10)
            Else
                nModules97 = GetModulus97Digits(Val(sDigits))
                sDigits = ""
            End If
        Loop

        ' CheckDigit = 98 - nModules97
        nModules97 = 98 - nModules97

        ' Check digits are 98 minus the remainder, so a remainder of 86 requires check digits 12.
        If nModules97 <> iCheckDigits Then
            If bShowErrorMessage Then
                Err.Raise(30003, "ValidateIBAN", LRSCommon(30003))
            Else
                bIsOK = False
            End If
        End If

        ValidateIBAN = bIsOK
        Exit Function

errValidateIBAN:
        ' With messages on, the error is raised again to the caller. With them off, the function
        ' exits and returns its default, False.
        If bShowErrorMessage Then
            ValidateIBAN = False
            Err.Raise(Err.Number, Err.Source, Err.Description)
        Else
            Exit Function
        End If


    End Function


    ''' <summary>
    ''' Computes the remainder as n - Int(n / 97) * 97 in floating point. It is exact for the
    ''' nine-digit chunks ValidateIBAN passes, for example 39 for 123456789.
    ''' </summary>
    Public Function GetModulus97Digits(ByRef nNumberToCalculate As Double) As Integer

        GetModulus97Digits = CInt(nNumberToCalculate - Int(nNumberToCalculate / 97) * 97)

    End Function

    ''' <summary>
    ''' Builds a full IBAN from a country code and a BBAN. sCountry must have at least two
    ''' upper-case letters, because lower case maps outside 10-35. The BBAN must be all digits,
    ''' since its letters are not converted here.
    ''' </summary>
    Public Function CalculateIBAN(ByRef sBBAN As String, ByRef sCountry As String) As String
        Dim sDigits As String

        ' Change A-Z to 10-35, and add "00":
        sDigits = CStr(CInt(Asc(sCountry.Substring(0, 1)) - 55).ToString("00")) & CStr(CInt(Asc(sCountry.Substring(1, 1)) - 55).ToString("00")) & "00"
        ' Uses the same rearranged form as ValidateIBAN, BBAN then country digits then "00". The
        ' check digits are 98 minus the remainder, padded to two characters and placed after the
        ' country code.
        CalculateIBAN = sCountry & PadLeft(CStr(98 - GetModulusWithLargeNumbers(sBBAN & sDigits, 97)), 2, "00") & sBBAN
    End Function

    ''' <summary>
    ''' Computes the remainder of an arbitrarily long decimal string. While the string is too long
    ''' for a Long, it folds the first three digits into their remainder. Each pass shortens it by
    ''' at least one digit for a modulus below 100, so the loop ends.
    ''' </summary>
    Public Function GetModulusWithLargeNumbers(ByVal sInString As String, ByVal iModulus As Integer) As Integer
        Dim bDone As Boolean
        Dim iResult As Integer

        Do Until bDone
            ' Try to convert to a number. If it succeeds, we're done.
            Dim lAsNumber As Long
            ' Up to 18 digits always fit a Long, so the final remainder is computed directly in
            ' one step.
            If Long.TryParse(sInString, lAsNumber) Then
                iResult = CInt(lAsNumber Mod iModulus)
                bDone = True
            Else
                ' Divide into parts, run the modulo on the first 3 digits and then append the rest.
                Dim sFirst3Digits As String = sInString.Substring(0, 3)
                ' CInt raises an error if the first three characters are not digits, and Substring
                ' raises one if fewer than three remain.
                Dim iFirst3AsInteger As Integer = CInt(sFirst3Digits)
                sInString = (iFirst3AsInteger Mod iModulus).ToString() & sInString.Substring(3, sInString.Length - 3)
            End If
        Loop

        GetModulusWithLargeNumbers = iResult

    End Function

    ''' <summary>
    ''' Gives TristateTrue when the text looks like an IBAN and, if asked, also passes ValidateIBAN.
    ''' It gives TristateUseDefault when the format is fine but validation fails, and TristateFalse
    ''' otherwise.
    ''' </summary>
    Public Function IsIBANNumber(ByRef sAccountNo As String, Optional ByRef bValidateAsWell As Boolean = False, Optional ByRef bShowErrorMessage As Boolean = True, Optional ByRef sErrorMessage As String = "") As Scripting.Tristate
        Dim iCharCode As Short
        Dim bIsOK As Boolean
        Dim bValidatedOK As Boolean

        On Error GoTo errIsIBANnumber

        bValidatedOK = False

        ' Exits before any result is assigned, so the caller gets the enum's zero value,
        ' TristateFalse.
        If Len(sAccountNo) < 3 Then
            bIsOK = False
            Exit Function
        Else
            bIsOK = True

            ' 1) First two pos must be letters A-Z.
            iCharCode = CShort(Asc(UCase(Left(sAccountNo, 1))))
            If iCharCode > 64 And iCharCode < 91 Then
                ' Ok:
                bIsOK = True
            Else
                bIsOK = False
            End If

            iCharCode = CShort(Asc(UCase(Mid(sAccountNo, 2, 1))))
            If bIsOK And (iCharCode > 64 And iCharCode < 91) Then
                ' Ok:
                bIsOK = True
            Else
                bIsOK = False
            End If

            ' 2) Next two pos must be numbers 0-9:
            If bIsOK And IsNumeric(Mid(sAccountNo, 3, 2)) Then
                bIsOK = True
            Else
                bIsOK = False
            End If

            ' 3) Check for length/countrycode combination:
            ' -------------------------------------------------
            If bIsOK Then
                ' Only the listed countries have their total length checked, and spaces count
                ' toward it. For example "DE" needs exactly 22 characters.
                Select Case UCase(Left(sAccountNo, 2))
                    Case "DE" 'Germany
                        If Len(sAccountNo) = 22 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "DK" 'Denmark
                        If Len(sAccountNo) = 18 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "FI" 'Finland
                        If Len(sAccountNo) = 18 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "GB" 'Great Britain
                        If Len(sAccountNo) = 22 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "BE" 'Belgium
                        If Len(sAccountNo) = 16 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "FR" 'France
                        If Len(sAccountNo) = 27 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "GR" 'Hellas
                        If Len(sAccountNo) = 27 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "IE" 'Ireland
                        If Len(sAccountNo) = 22 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "IT" 'Italy
                        If Len(sAccountNo) = 27 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "LU" 'Luxemburg
                        If Len(sAccountNo) = 20 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "NL" 'Netherland
                        If Len(sAccountNo) = 18 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "PT" 'Portugal
                        If Len(sAccountNo) = 25 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "SI" 'Slovenia
                        If Len(sAccountNo) = 19 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "ES" 'Spain
                        If Len(sAccountNo) = 24 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "AT" 'Austria
                        If Len(sAccountNo) = 20 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "CY" 'Cyprus
                        If Len(sAccountNo) = 28 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    Case "MT" 'Malta
                        If Len(sAccountNo) = 31 Then
                            bIsOK = True
                        Else
                            bIsOK = False
                        End If
                    ' Country codes not listed pass on the letters-and-digits test alone.
                    Case Else
                        bIsOK = True
                End Select

            End If

        End If


        ' From here on the format check has finished, so the error handler can tell a format
        ' failure apart from a validation failure.
        bValidatedOK = True
        ' ValidateIBAN gets the same bShowErrorMessage, so with messages on its raised error
        ' passes through the handler below.
        If bIsOK And bValidateAsWell Then
            If ValidateIBAN(sAccountNo, bShowErrorMessage) Then
                IsIBANNumber = Scripting.Tristate.TristateTrue
            Else
                IsIBANNumber = Scripting.Tristate.TristateUseDefault
            End If
            Exit Function
        ElseIf bIsOK Then
            IsIBANNumber = Scripting.Tristate.TristateTrue 'Yes it is IBAN number
            Exit Function
        End If


        IsIBANNumber = Scripting.Tristate.TristateFalse
        Exit Function

errIsIBANnumber:
        ' With messages off, the error text goes to sErrorMessage. A failure after the format
        ' check gives TristateUseDefault, and an earlier one gives TristateFalse.
        If bShowErrorMessage Then
            Err.Raise(Err.Number, "ISIBANNumber", Err.Description)
        Else
            sErrorMessage = Err.Description
            If bValidatedOK Then
                IsIBANNumber = Scripting.Tristate.TristateUseDefault
            Else
                IsIBANNumber = Scripting.Tristate.TristateFalse
            End If
        End If

    End Function

End Module

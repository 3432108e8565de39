' Collects and checks dates, and finds the sending bank of an EDIFACT file. AskForDate keeps
' prompting through an input box until the user enters a valid dd.mm.yyyy date or cancels.
' ValidateDate checks a string in one of three fixed layouts without prompting, and either shows
' its message or returns it. FindBankSenderInEDIFile reads the separators and the sender id from
' the UNB header and maps that id to a bank value, and for some senders it also overwrites the
' caller's format, version and country. ValidateKIDMAsk compares a string with a pattern of digit,
' free and literal positions, and the routines share no state.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports valdeNia
Imports valdeNia.BabelFiles
Imports valdeNia.ERPDB
Imports valdeNia.ERPDB.DBHelper
Imports valdeNia.DB
Imports valdeNia.Payment
Imports valdeNia.Invoice
Imports valdeNia.Enums
Imports valdeNia.vbLog
Partial Module bb_utils

    ''' <summary>
    ''' Returns the date the user typed, or a fixed 1990-01-01 value when the box is cancelled or
    ''' left empty; the ByRef flag is the only reliable way to tell a real answer from that
    ''' fallback.
    ''' </summary>
    Function AskForDate(ByRef sDatetextInInputBox As String, Optional ByRef bValidDateStated_ReturnValue As Boolean = False, Optional ByRef sDefaultDate As String = "") As Date
        ' Checks that the text has length 8 or 10
        ' also checks that first You have "."

        ' If you stated a date, bValidDateStated_ReturnValue is set to True

        Dim sMyDate As String
        Dim sDay, sMonth, sYear, sDateString As String
        Dim bDate As Boolean
        On Error GoTo ERR_AskForDate

        bDate = False
        ' Each pass shows the box again with the same preset text, so an invalid entry is thrown
        ' away rather than offered back for correction.
        Do While bDate = False
            ' Preset with sDefaultString as EFFECTIVE DATE in Input dialog:
            If Len(Trim(sDefaultDate)) = 8 Then
                sDefaultDate = Trim(sDefaultDate)
                sDateString = Right(sDefaultDate, 2) & "." & Mid(sDefaultDate, 5, 2) & "." & Left(sDefaultDate, 4)
            Else
                sDateString = Trim(Str(Day(Now))) & "." & Trim(Str(Month(Now))) & "." & Trim(Str(Year(Now)))
            End If
            ' Assumes the entry is valid until one of the checks below clears the flag, so one
            ' pass can show several messages in a row.
            bDate = True
            sMyDate = InputBox(LRSCommon(20030), sDatetextInInputBox, sDateString)

            ' InputBox returns an empty string both on Cancel and on an empty OK, so both end the
            ' loop without a valid date.
            If sMyDate = "" Then
                bDate = False
                AskForDate = DateSerial(CInt("1990"), CInt("01"), CInt("01"))
                bValidDateStated_ReturnValue = False
                Exit Do
            End If

            ' Exactly two dots are required; the day is everything before the first dot and the
            ' year is the last four characters.
            If Len(sMyDate) - Len(Replace(sMyDate, ".", "")) = 2 Then
                sDay = Left(sMyDate, InStr(sMyDate, ".") - 1)
                ' Takes two characters after the first dot; with a one-digit month such as
                ' "5.7.yyyy" this gives "7.", and the trailing dot is then dropped.
                sMonth = Mid(sMyDate, InStr(sMyDate, ".") + 1, 2)
                If Right(sMonth, 1) = "." Then
                    ' if 1 char in month
                    sMonth = Left(sMonth, 1)
                End If
                sYear = Right(sMyDate, 4)
                ' Val gives 0 for text that is not numeric, so letters fail these range checks
                ' before CInt ever sees them below.
                If Val(sYear) < 2000 Or Val(sYear) > 2099 Then
                    MsgBox(LRSCommon(20032) & LRSCommon(20031), MsgBoxStyle.Information)
                    bDate = False
                End If
                If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
                    MsgBox(LRSCommon(20033) & LRSCommon(20031), MsgBoxStyle.Information)
                    bDate = False
                End If
                If Val(sDay) < 1 Or Val(sDay) > 31 Then
                    MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
                    bDate = False
                End If

                ' Limits the 30-day months, and February to 29, regardless of year; leap years are
                ' left to the DateSerial round-trip below.
                If Val(sMonth) = 4 Or Val(sMonth) = 6 Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
                    If Val(sDay) > 30 Then
                        MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
                        bDate = False
                    End If
                End If
                If Val(sMonth) = 2 Then
                    If Val(sDay) > 29 Then
                        MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
                        bDate = False
                    End If
                End If
            Else
                MsgBox(LRSCommon(20035, "dd.mm.yyyy"), MsgBoxStyle.Information)
                bDate = False
            End If


            If bDate = True Then
                ' DateSerial rolls an impossible day over into the next month, so "29.02" in a
                ' non-leap year comes back as day 1, which differs from 29 and is rejected.
                If Day(DateSerial(CInt(sYear), CInt(sMonth), CInt(sDay))) <> CInt(sDay) Then
                    MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
                    bDate = False
                End If
            End If
            If bDate = True Then
                AskForDate = DateSerial(CInt(sYear), CInt(sMonth), CInt(sDay))
                bValidDateStated_ReturnValue = True
            End If
        Loop
        On Error GoTo 0
        Exit Function

ERR_AskForDate:

        ' Re-raises any runtime error with "AskForDate" as its source, so the caller decides how
        ' to report it.
        Err.Raise(Err.Number, "AskForDate", Err.Description)

    End Function
    ''' <summary>
    ''' sDate is trimmed and sFormat upper-cased in place, so the caller's variables change. Range
    ''' limits default to the years 2000 through 2099.
    ''' </summary>
    Public Function ValidateDate(ByRef sDate As String, ByRef sFormat As String, ByRef bShowErrorMessage As Boolean, Optional ByRef sErrorText As String = "", Optional ByRef dFirstValidDate As Date = #1/1/2000#, Optional ByRef dLastValidDate As Date = #12/31/2099#) As Boolean
        ' Validates a date.
        ' sFormat can be
        ' "DD.MM.YYYY"
        ' "YYYY-MM-DD"
        ' "YYYYMMDD"
        ' if bShowErrorMessage = True, a msgbox with errormessage will be shown if an error is found
        ' if False, the message is returned in sErrorText

        Dim sMyDate As String = ""
        ' These defaults stay in place when sFormat matches none of the three layouts; sMyDate
        ' then stays empty and fails the IsDate test.
        Dim sDay As String = "01"
        Dim sMonth As String = "01"
        Dim sYear As String = "2000"
        Dim sMessage As String = ""

        sDate = Trim(sDate)
        sErrorText = ""
        sFormat = UCase(sFormat)
        sMessage = ""

        ' The layouts are parsed into day, month and year strings, and each is rebuilt as a
        ' zero-padded dd.mm.yyyy text for the IsDate test.
        If sFormat = "DD.MM.YYYY" Then
            If Len(sDate) - Len(Replace(sDate, ".", "")) = 2 Then
                sDay = Left(sDate, InStr(sDate, ".") - 1)
                sMonth = Mid(sDate, InStr(sDate, ".") + 1, 2)
                If Right(sMonth, 1) = "." Then
                    ' if 1 char in month
                    sMonth = Left(sMonth, 1)
                End If
                sYear = Right(sDate, 4)

                sMyDate = PadLeft(sDay, 2, "0") & "." & PadLeft(sMonth, 2, "0") & "." & sYear
            Else
                sMessage = LRSCommon(20035, sFormat, sDate)
            End If
        ElseIf sFormat = "YYYY-MM-DD" Then
            If Not EmptyString(sDate) Then
                ' The dashed layout is read by fixed positions, so it needs exactly 10 characters
                ' and two dashes: year 0-3, month 5-6, day 8-9.
                If sDate.Length = 10 Then
                    If Len(sDate) - Len(Replace(sDate, "-", "")) = 2 Then
                        sDay = sDate.Substring(8, 2)
                        sMonth = sDate.Substring(5, 2)
                        sYear = sDate.Substring(0, 4)
                        sMyDate = PadLeft(sDay, 2, "0") & "." & PadLeft(sMonth, 2, "0") & "." & sYear
                    Else
                        sMessage = LRSCommon(20035, sFormat, sDate)
                    End If
                Else
                    sMessage = LRSCommon(20035, sFormat, sDate)
                End If
            Else
                sMessage = LRSCommon(20035, sFormat, sDate)
            End If
        ElseIf sFormat = "YYYYMMDD" Then
            ' Only the length is checked here; non-digit characters are caught by the Val range
            ' checks or by IsDate below.
            If Len(sDate) = 8 Then
                sDay = Right(sDate, 2)
                sMonth = Mid(sDate, 5, 2)
                sYear = Left(sDate, 4)
                sMyDate = PadLeft(sDay, 2, "0") & "." & PadLeft(sMonth, 2, "0") & "." & sYear
            Else
                sMessage = LRSCommon(20035, sFormat)
            End If
        End If

        ' The checks run in sequence and each failure overwrites sMessage, so only the last
        ' failing check is reported.
        If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
            sMessage = LRSCommon(20033) & " " & sMonth
        End If
        If Val(sDay) < 1 Or Val(sDay) > 31 Then
            sMessage = LRSCommon(20034) & " " & sDay
        End If
        If Val(sMonth) = 4 Or Val(sMonth) = 6 Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
            If Val(sDay) > 30 Then
                sMessage = LRSCommon(20034) & " " & sDay
            End If
        End If
        If Val(sMonth) = 2 Then
            If Val(sDay) > 29 Then
                sMessage = LRSCommon(20034) & " " & sDay
            End If
        End If

        ' IsDate parses the padded dd.mm.yyyy text under the current culture, which also catches
        ' dates such as a non-leap 29 February that pass the plain range checks.
        If Not IsDate(sMyDate) Then
            sMessage = LRSCommon(20036)
        End If

        ' The range is tested on a yyyymmdd string built from the parsed parts, against the
        ' inclusive first and last valid dates.
        If StringToDate(sYear & PadLeft(sMonth, 2, "0") & PadLeft(sDay, 2, "0")) < dFirstValidDate Then
            sMessage = LRSCommon(20037)
        End If
        If StringToDate(sYear & PadLeft(sMonth, 2, "0") & PadLeft(sDay, 2, "0")) > dLastValidDate Then
            sMessage = LRSCommon(20037)
        End If

        ' The shown or returned text is the last message, then a blank line, then a line that
        ' quotes the trimmed input.
        If Not EmptyString(sMessage) Then
            If bShowErrorMessage = True Then
                MsgBox(sMessage & vbCrLf & vbCrLf & LRSCommon(20038, sDate), MsgBoxStyle.Critical, LRSCommon(20036))
            Else
                sErrorText = sMessage & vbCrLf & vbCrLf & LRSCommon(20038, sDate)
            End If
            ValidateDate = False
        Else
            ValidateDate = True
        End If

    End Function
    ''' <summary>
    ''' Returns the bank value chosen from the sender id in the UNB segment. In import mode
    ''' sEDIString loses its CR and LF characters in place, and sReturnEDIVersion, plus sFormat and
    ''' sReturnCountry for some senders, are written back to the caller.
    ''' </summary>
    Function FindBankSenderInEDIFile(ByRef sEDIString As String, ByRef sImportFilename As String, ByRef bImport As Boolean, ByRef sFormat As String, ByRef sReturnEDIVersion As String, ByRef bReturnTransmittedFromFDByRJE As Boolean, ByRef sReturnCountry As String) As BabelFiles.Bank
        Dim sTempHeirarchy As String
        Dim sFoundBank As String = ""
        Dim nCharCount As Short
        Dim nPrevBank As BabelFiles.Bank
        Dim nCurrentBank As BabelFiles.Bank
        Dim nPosInEDIFile As Integer, nPosInEDIFileForX As Integer
        Dim sSepSign As String
        Dim sDecSign As String
        Dim sReturnCompany As String
        Dim bExit As Boolean
        Dim nCount As Integer
        Dim sChar As String
        Dim sSenderParty As Object = ""

        ' Line breaks are removed first so that all positions below count characters in one
        ' continuous segment stream.
        If bImport = True Then
            sEDIString = Replace(sEDIString, vbCr, "")
            sEDIString = Replace(sEDIString, vbLf, "")
            ' Finds the message type named by sFormat after the first UNH segment; the version is
            ' the first character after the type plus the three characters after the next
            ' separator, so "CREMUL:D:96A" gives "D96A".
            nPosInEDIFile = InStr(1, sEDIString, "UNH")
            nPosInEDIFile = InStr(nPosInEDIFile, sEDIString, sFormat)
            ' the version follows the message type, like CREMUL:D:96A
            sReturnEDIVersion = Mid(sEDIString, nPosInEDIFile + Len(sFormat) + 1, 1)
            sReturnEDIVersion = Trim(sReturnEDIVersion) & Trim(Mid(sEDIString, nPosInEDIFile + Len(sFormat) + 3, 3))

            nPosInEDIFileForX = nPosInEDIFile

            ' With a UNA service string header, the fourth character is the component separator,
            ' used to end the sender id, and the fifth is the data element separator. Without UNA
            ' the standard defaults ":" and "+" apply.
            If Left(sEDIString, 3) = "UNA" Then
                ' find separator on string with UNA
                sDecSign = Mid(sEDIString, 4, 1) ' Sign for decimals, set in UNA
                sSepSign = Mid(sEDIString, 5, 1) ' Sign for seperating dataelements, set in UNA
            Else
                ' find separator on string without UNA
                sDecSign = ":"
                sSepSign = "+"
            End If
            nPosInEDIFile = InStr(1, sEDIString, "UNB")

            ' Sender is found after the second separator in UNB, like UNB+UNOC:3+578422:100+
            nCount = 1
            nCharCount = 0
            bExit = False
            ' Walks forward from the "U" of UNB until the second element separator; for
            ' "UNB+UNOC:3+578422:100+" that stops on the "+" before "578422".
            Do While Not bExit
                If Mid(sEDIString, nPosInEDIFile + nCount, 1) = sSepSign Then
                    nCharCount = nCharCount + 1
                    If nCharCount = 2 Then
                        bExit = True
                    Else
                        nCount = nCount + 1
                    End If
                Else
                    nCount = nCount + 1
                End If
            Loop
            nPosInEDIFile = nPosInEDIFile + nCount

            nCount = 1
            bExit = False
            ' Collects characters after that separator until the component or element separator,
            ' so the sample header above yields "578422" without its qualifier.
            Do While Not bExit
                sChar = Mid(sEDIString, nPosInEDIFile + nCount, 1)
                If sChar <> sDecSign And sChar <> sSepSign Then
                    sSenderParty = sSenderParty & sChar
                    nCount = nCount + 1
                Else
                    bExit = True
                End If
            Loop

            ' Each listed sender id picks a bank and a hierarchy label; ids that are not listed
            ' give No_Bank_Specified and keep the id itself as the label.
            Select Case sSenderParty

                Case "00810506482"
                    ' Try to find first BGM
                    nPosInEDIFileForX = InStr(nPosInEDIFileForX, sEDIString, "BGM")
                    If Mid(sEDIString, nPosInEDIFileForX, 3) = "BGM" Then
                        Select Case Mid(sEDIString, nPosInEDIFileForX + 4, 3)
                            Case "435"
                                sTempHeirarchy = "BBS"
                                nCurrentBank = BabelFiles.Bank.SG_Finans_NO
                            Case "455"
                                nPosInEDIFileForX = InStr(1, sEDIString, "UNOC")
                                sTempHeirarchy = "ZENMETRO"
                                nCurrentBank = BabelFiles.Bank.ZenmeTro
                            Case Else
                                nCurrentBank = BabelFiles.Bank.No_Bank_Specified
                                Err.Raise(vbObjectError + 15002, , LRS(15002, CStr(sSenderParty))) ' From %1 (senders name)
                        End Select
                    Else
                        nCurrentBank = BabelFiles.Bank.No_Bank_Specified
                        Err.Raise(vbObjectError + 15002, , LRS(15002, CStr(sSenderParty))) ' From %1 (senders name)
                    End If
                Case "012"
                    sTempHeirarchy = "FD"
                    nCurrentBank = BabelFiles.Bank.BBS_FD
                    ' If the file carries an RJE-part at the start, it is marked as transmitted by RJE
                    If Len(sEDIString) > 80 Then
                        If InStr(12, sEDIString, "'") = Len(Trim(Left(sEDIString, 80))) Then
                            bReturnTransmittedFromFDByRJE = True
                        End If
                    End If

                Case "00008080"
                    sTempHeirarchy = "BBS"
                    nCurrentBank = BabelFiles.Bank.SG_Finans_NO

                Case "NDEANOKKXXX"
                    sTempHeirarchy = "Nord"
                    nCurrentBank = BabelFiles.Bank.CBK_NOKLayer2

                Case "5790000243440"
                    sTempHeirarchy = "DBNO"
                    nCurrentBank = BabelFiles.Bank.ZENMETRO_DK

                Case "XIANNOKKXXX"
                    sTempHeirarchy = "BBS"
                    nCurrentBank = BabelFiles.Bank.SG_Finans_NO
                Case "107388520701"
                    ' These senders fix the format, version and country for the caller and set no
                    ' bank in this branch.
                    sFormat = "PAYMUL"
                    sReturnEDIVersion = "FPOAAB2912"
                    sReturnCountry = "DE"
                    sTempHeirarchy = "DNV"
                    nPrevBank = BabelFiles.Bank.No_Bank_Specified
                Case "Tornevel Mellelio A/S"
                    sFormat = "PAYMUL"
                    sReturnEDIVersion = "D96A"
                    sTempHeirarchy = "TORNEVEL"
                    sReturnCountry = "DK"
                    nPrevBank = BabelFiles.Bank.No_Bank_Specified
                Case "5790000706815", "PRITERIO TRAVELS INTERNATIONAL"
                    sFormat = "PAYMUL"
                    sReturnEDIVersion = "D96A"
                    sTempHeirarchy = "Obberia"
                    sReturnCountry = "DK"
                    nPrevBank = BabelFiles.Bank.No_Bank_Specified
                Case "KRAFT FOODS"
                    sFormat = "PAYMUL"
                    sReturnEDIVersion = "D96A"
                    sTempHeirarchy = "KRAFT"
                    sReturnCountry = "DK"
                    nPrevBank = BabelFiles.Bank.No_Bank_Specified
                Case "DNBANOKK"
                    ' This id is mapped only when the file holds a CREMUL D96A message with that
                    ' association code; otherwise the bank value stays as it was.
                    If InStr(sEDIString, "CREMUL:D:96A:UN:INPS05") > 0 Then
                        sTempHeirarchy = "DNBNORINPS"
                        nCurrentBank = BabelFiles.Bank.ZenmeTro
                    End If
                Case Else
                    nCurrentBank = BabelFiles.Bank.No_Bank_Specified
                    sTempHeirarchy = sSenderParty

            End Select

            ' When a previous bank is set, the current one must match it. Two pairings are
            ' accepted and rewritten; any other mismatch raises error 15091 with both bank names
            ' and the file name.
            If nPrevBank > 0 Then
                If nPrevBank = nCurrentBank Then
                    ' no diff in senders file
                Else
                    If nPrevBank = BabelFiles.Bank.ZenmeTro And nCurrentBank = BabelFiles.Bank.SG_Finans_NO Then
                        ' accepted diff
                        nPrevBank = BabelFiles.Bank.SG_Finans_NO

                    ElseIf nPrevBank = BabelFiles.Bank.DnBNOR_SE And nCurrentBank = BabelFiles.Bank.ZenmeTro Then
                        ' accepted diff
                        sTempHeirarchy = "ZENMETRO"
                        sReturnCountry = "NO"
                        nCurrentBank = BabelFiles.Bank.DnBNOR_SE
                    Else
                        ' different sender banks for one file:
                        Err.Raise(vbObjectError + 15091, "FindMappingFileName", Replace(LRS(15091, GetEnumBank(nPrevBank), GetEnumBank(nCurrentBank)), "%3", sImportFilename))
                    End If
                End If
            Else
                nPrevBank = nCurrentBank
            End If
        Else
            ' export has 1 bank for each file, so we can ignore all need for checking senders name
            Select Case nPrevBank
                Case BabelFiles.Bank.No_Bank_Specified
                    sTempHeirarchy = "BBS"
                Case BabelFiles.Bank.BBS_000_Original
                    sTempHeirarchy = "BBS"

                Case BabelFiles.Bank.ZenmeTro
                    sTempHeirarchy = "ZENMETRO"
                Case BabelFiles.Bank.DnBNOR_SE
                    sTempHeirarchy = "ZENMETRO"
                    sReturnCountry = "SE"

                Case BabelFiles.Bank.CBK_NOKLayer2
                    sTempHeirarchy = "CBK"

                Case BabelFiles.Bank.NOR_Bank
                    sTempHeirarchy = "NOR"

                Case BabelFiles.Bank.SG_Finans_NO
                    sTempHeirarchy = "BBS"

                Case BabelFiles.Bank.ZENMETRO_DK
                    sTempHeirarchy = "DBNO"

                Case BabelFiles.Bank.SE_BBS
                    sTempHeirarchy = "SEBNO"

                Case Else
                    Err.Raise(vbObjectError + 15002, , LRS(15002, CStr(sSenderParty))) ' From %1  (senders name)
            End Select

        End If

        FindBankSenderInEDIFile = nCurrentBank
    End Function


    ''' <summary>
    ''' Returns True only when the string is exactly as long as the mask. Literal mask characters
    ''' must appear unchanged, and "#" positions must hold numeric characters.
    ''' </summary>
    Public Function ValidateKIDMAsk(ByRef sStringToValidate As String, ByRef sMask As String) As Boolean
        ' Validates if a string matches the Mask given.
        ' Returns TRUE if OK, else false

        ' sStringToValidate: String to test against the mask. Length MUST be equal to mask, else False is returned
        ' sMask: string like "#############$" or '#####$#####':
        ' # means any numeric = 0-9
        ' $ means Cecksum value
        ' any other char is included as the spes char in this place, e.g. the "-" in SmartNetto, or "/" in 
        ' "Best-/Fakturanr (= OCR or FIK4)"
        ' $ can be anything;

        Dim nCount As Integer
        Dim sTestChar As String
        Dim iLenToValidate, iLenMask As Short

        iLenToValidate = Len(sStringToValidate)
        ' Counts the literal characters in the mask; when there are none, the exact-match pass
        ' below is skipped.
        iLenMask = Len(Replace(Replace(sMask, "#", ""), "$", ""))

        ' A length mismatch fails at once, before any position is examined; an empty string
        ' against an empty mask passes.
        If Len(sMask) <> iLenToValidate Then
            ValidateKIDMAsk = False
            Exit Function
        End If

        nCount = 1
        If iLenMask > 0 Then
            ' First pass: every mask character other than "$" or "#" must match the string at that
            ' position, so mask "###-##$" rejects "12345-6".
            Do While nCount <= iLenToValidate
                sTestChar = Mid(sMask, nCount, 1)
                If InStr("$#", sTestChar) = 0 Then
                    ' Do we find numerical separators like "-" inside the string ?
                    If Mid(sStringToValidate, nCount, 1) <> sTestChar Then
                        ValidateKIDMAsk = False
                        Exit Function
                    End If
                End If
                nCount = nCount + 1
            Loop
        End If

        nCount = 1
        ' Positions marked $ are never tested, so any character is accepted there. Nor is the
        ' last position, the check digit: the modulus check tests it, and modulus 11 gives "-".
        Do While nCount < iLenToValidate
            If Mid(sMask, nCount, 1) = "#" Then
                If Not IsNumeric(Mid(sStringToValidate, nCount, 1)) Then
                    ValidateKIDMAsk = False
                    Exit Function
                End If
            End If
            nCount = nCount + 1
        Loop

        ValidateKIDMAsk = True

    End Function

End Module

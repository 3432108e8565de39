' Builds an outgoing UN/EDIFACT interchange from the payment tree in oBabelFiles (files, batches,
' payments, invoices, free texts). sFormat picks one of four kinds: BANSTA status, CONTRL
' acknowledgement, CREMUL credit advice or DEBMUL debit advice. Each branch writes at most one UNA
' and one UNB, taking the interchange reference from the first file it writes. It then writes one
' UNH…UNT message per file it writes and a UNZ that repeats that reference. The separators,
' counters (lUNHCounter, lSegmentCounter, lLINCounter, lSEQCounter) and loop objects are
' class-level state shared with the Write helpers. Payments written are marked Exported, and
' DEBMUL skips SUS payments already marked, so the flag carries between calls on the same objects.
' Option Compare Text makes every string equality below case-insensitive, including format names,
' status codes and literals.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Partial Public Class CAppAdmExport

    ''' <summary>
    ''' sCompanyNo, when not empty, is the ident written in the UNB recipient position and takes
    ''' precedence over each file's IDENT_Receiver; sFormat selects the branch, and any other value
    ''' reaches only the closing WriteSegment call. The result is False unless a
    ''' BabelFileHandling.CreateBackup call runs, which happens only in the BANSTA_NEGATIVE and
    ''' DEBMUL branches, and then it is that call's result. Validation failures are raised with
    ''' Err.Raise after earlier segments have already been written.
    ''' </summary>
    Private Function CreateMiderel_eGateway_EDIFile(ByVal sCompanyNo As String, ByVal sFormat As String) As Boolean

        ' Holds the I_Account of the last client lookup, so CREMUL and DEBMUL search the profile
        ' only when consecutive payments change account; BANSTA, CONTRL and DEBMUL reset it to
        ' vbNullString, CREMUL starts from the declaration value.
        Dim sOldI_Account As String

        ' Country derived from the matched account's BIC by FindCountryNameFromSWIFT; it selects
        ' the Nordic-specific segments in CREMUL and DEBMUL and keeps its value for following
        ' payments until the next lookup replaces it.
        Dim iCountry_CheckSplit As BabelFiles.CountryName
        Dim oFreetext As Freetext
        Dim bNewBabelFile, bNewBabelFileHeader, bBabelFileExported As Boolean
        Dim sTmpREF As String
        ' Holds the UCI interchange reference in CONTRL, and in CREMUL and DEBMUL the BIC
        ' (SWIFTAddress) of the matched client account, which the lookup requires to be 8 or 11
        ' characters long.
        Dim sNOSPECOldI_Account As String
        ' Filled from the matched account's country code (AccountCountryCode in CREMUL,
        ' DebitAccountCountryCode in DEBMUL) and written as the last element of FII segments; it
        ' is not a BIC.
        Dim sSWIFTCode As String
        Dim sRecievingCurrency As String
        Dim sImportedClientnumber As String
        ' Interchange reference chosen once, when the UNB is written, and repeated in UNZ; CREMUL
        ' also builds its fallback RFF values from it, and under VALROBEX_FDC it doubles as the
        ' BGM number.
        Dim sBgMaxFileId As String
        Dim sSenderID As String
        Dim sCurrency As String
        ' Document number written in each message's BGM segment; DEBMUL also uses it for its RFF
        ' ZZZ fallbacks.
        Dim sMessageID As String
        Dim s As String
        Dim bExportBySWIFT As Boolean
        Dim bExportByBIC As Boolean
        Dim dAmount As Double
        Dim iCount, i As Integer
        Dim sElement As String
        Dim bExportoBabel As Boolean
        Dim lCounter As Integer
        Dim lPos1, lPos2 As Integer
        Dim lStartSerie As Long = 0
        Dim sLocalText As String
        Dim bClearingPayment As Boolean = False
        Dim sOldFromAccount As String
        Dim sBatchUCIString As String
        Dim bOKToWriteBatch As Boolean
        Dim sOldMessageFromBank As String
        Dim bWriteBatch As Boolean
        ' Becomes True once any client is visited during a lookup; DEBMUL reads it to choose
        ' between an empty company number and the profile's CompanyNo when no account matched.
        Dim bSwiftCodeChecked As Boolean
        Dim bClientHit As Boolean
        Dim bJumpOverSome As Boolean
        Dim bWriteBatchHeader As Boolean = False
        ' Meaning differs per branch: in BANSTA it first says whether anything is to be written
        ' and later whether a VALROBEX_FDC batch reference applies; in CREMUL and DEBMUL it says
        ' whether the current file is written.
        Dim bExportToThisBabelFile As Boolean = False
        Dim bWriteDeliveredBabelfile As Boolean
        Dim bReturnValue As Boolean = False
        ' Guards the once-per-batch LIN group: CREMUL sets it True before each batch and clears it
        ' after the LIN group, DEBMUL uses the opposite sense, False before the batch and True
        ' once written.
        Dim bGJ As Boolean
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim lCount As Integer
        ' These three hold the state-bank code and text taken from a payment's invoices in CREMUL;
        ' they are cleared before every international payment on a Norwegian or Swedish account.
        Dim bERV_EritreaNote As Boolean = False
        Dim sERV_STATEBANK_Code As String = ""
        Dim sERV_STATEBANK_Text As String = ""

        ' Class-level switch set to True before any segment is written, whichever format is
        ' chosen.
        bWrite80 = True

        'Check the different formats

        Select Case sFormat

            ' For SUS files BANSTA_NEGATIVE reports only rejected payments (status other than 00,
            ' 01 and 02) and plain BANSTA only status 02; other files are reported in full. This
            ' first loop only decides whether anything is written at all.
            Case "BANSTA", "BANSTA_NEGATIVE"

                ' The scan stops at the first file that gives something to report: a non-SUS file
                ' counts at once, a SUS file only when one of its payments passes the status
                ' filter.
                For Each oBabelFile In oBabelFiles
                    If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                        If oBabelFile.VB_ProfileInUse Then

                            'Find the companynumber
                            For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                ' Only the FileSetup with Enum_ID 155 is consulted; the first
                                ' client under it supplies IDENT_Receiver, which later becomes the
                                ' UNB recipient ident when sCompanyNo is empty.
                                If oFilesetup.Enum_ID = 155 Then
                                    For Each oClient In oFilesetup.Clients
                                        oBabelFile.IDENT_Receiver = oClient.CompNo
                                        bClientHit = True
                                        Exit For
                                    Next oClient
                                    If bClientHit Then
                                        Exit For
                                    End If
                                End If
                            Next oFilesetup

                            If Not bClientHit Then
                                ' Raised when no client was found under that FileSetup; the
                                ' message text comes from LRS(35028).
                                Err.Raise(35028, "CreateMiderel eGateway CREMUL", LRS(35028, ""))
                            End If

                        End If


                        ' Negative variant: any status except 00, 01 and 02 qualifies, so a
                        ' payment with status 05 counts while one with 02 does not; the plain
                        ' variant takes status 02 only.
                        If sFormat = "BANSTA_NEGATIVE" Then
                            For Each oBatch In oBabelFile.Batches
                                For Each oPayment In oBatch.Payments
                                    If oPayment.StatusCode <> "00" And oPayment.StatusCode <> "01" And oPayment.StatusCode <> "02" Then
                                        'Only include records with Reject, but not the total OK
                                        bExportToThisBabelFile = True
                                        Exit For
                                    End If
                                Next oPayment
                                If bExportToThisBabelFile Then
                                    Exit For
                                End If
                            Next oBatch
                            If bExportToThisBabelFile Then
                                Exit For
                            End If
                        Else
                            For Each oBatch In oBabelFile.Batches
                                For Each oPayment In oBatch.Payments
                                    If oPayment.StatusCode = "02" Then
                                        bExportToThisBabelFile = True
                                        Exit For
                                    End If
                                Next oPayment
                                If bExportToThisBabelFile Then
                                    Exit For
                                End If
                            Next oBatch
                            If bExportToThisBabelFile Then
                                Exit For
                            End If
                        End If
                    Else
                        ' A non-SUS file has no status filter, so meeting one ends the scan with a
                        ' positive answer.
                        bExportToThisBabelFile = True
                        Exit For
                    End If
                Next oBabelFile

                ' When the scan found nothing, not even UNA is written; bWriteBatchHeader then
                ' stays False and the empty output file is deleted below.
                If bExportToThisBabelFile Then
                    '<UNA><UNB><UNH>BGM><DTM>
                    WriteSegment("UNA:+,? ", False)
                    sElementSep = ":"
                    sSegmentSep = "'"
                    sGroupSep = "+"
                    sDecimalSep = ","
                    sEscape = "?"
                    sSegmentLen = "3"
                    bNewBabelFileHeader = False
                    bNewBabelFile = True
                    lUNHCounter = 0
                    sOldI_Account = vbNullString
                    bOKToWriteBatch = False

                    ' Every file in oBabelFiles gets a message here, not only the one the scan
                    ' found; a file with no matching payment still gets UNH, BGM, DTM, BUS, FII
                    ' and UNT with no LIN groups.
                    For Each oBabelFile In oBabelFiles
                        sElement = oBabelFile.UNBSegmentet
                        sTmpREF = oBabelFile.UNHSegmentet
                        ' The UNB is written once, from the first file; the reference chosen here
                        ' is reused by UNZ, and under VALROBEX_FDC by the BGM of every message
                        ' whose file has a message number.
                        If Not bNewBabelFileHeader Then
                            ' Order used here: a file without a kept UNB uses its EDI_MessageNo
                            ' (digits only under VALROBEX_FDC, otherwise trimmed and cut to 35),
                            ' or a CreateBGMReference value when that is empty; a file with a kept
                            ' UNB reuses its reference. CONTRL and CREMUL test the message number
                            ' first.
                            If EmptyString(sElement) Then
                                If EmptyString(oBabelFile.EDI_MessageNo) Then
                                    If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                                        ' SUS files call CreateBGMReference with False and pass
                                        ' the result through PadLeft with width 14 and fill "0";
                                        ' all other files call it with True.
                                        sBgMaxFileId = PadLeft(CreateBGMReference(oBabelFile, False), 14, "0")
                                    Else
                                        sBgMaxFileId = CreateBGMReference(oBabelFile, True)
                                    End If
                                Else

                                    If sSpecial = "VALROBEX_FDC" Then
                                        'Use only the numeric characters of the message number
                                        s = oBabelFile.EDI_MessageNo
                                        sLocalText = ""

                                        iCount = Len(s)

                                        ' Walks backwards from the last character and prepends
                                        ' each digit, stopping once more than 13 are collected, so
                                        ' at most the last 14 digits survive. For example
                                        ' "MSG-00123/A" gives "00123", and a number without digits
                                        ' gives an empty reference.
                                        For i = iCount To 1 Step -1

                                            If vbIsNumeric(Mid(s, i, 1), "0123456789") Then
                                                sLocalText = Mid(s, i, 1) & sLocalText
                                            End If
                                            If Len(sLocalText) > 13 Then
                                                Exit For
                                            End If

                                        Next i
                                        sBgMaxFileId = sLocalText
                                        s = ""
                                        sLocalText = ""

                                    Else
                                        ' Left with 35 caps the length; the value is trimmed
                                        ' first, so surrounding spaces do not count towards the
                                        ' 35.
                                        sBgMaxFileId = Left(Trim(oBabelFile.EDI_MessageNo), 35)
                                    End If

                                End If
                            Else
                                'Get the fileid from the first part of UNB
                                lPos1 = 1
                                ' Each pass moves lPos1 to the previous '+' and lPos2 to the next.
                                ' Traced on "UNB+A+B+C+D+E+F", lPos2 runs 4, 6, 8, 10, 12, s
                                ' becomes "D" and is later overwritten, and the reference becomes
                                ' "E", the fifth data element. The UNB needs at least six '+';
                                ' with fewer, InStr returns 0, the length goes negative and Mid
                                ' throws.
                                lPos2 = 1
                                s = Nothing
                                For lCounter = 1 To 5
                                    lPos1 = lPos2
                                    lPos2 = InStr(lPos2 + 1, sElement, "+")
                                Next lCounter
                                s = Mid(sElement, lPos1 + 1, lPos2 - lPos1 - 1)

                                'Find the identification of the buyer
                                sBgMaxFileId = Mid(sElement, lPos2 + 1, InStr(lPos2 + 1, sElement, "+") - lPos2 - 1)

                            End If
                            ' Recipient ident precedence: the sCompanyNo argument, then the file's
                            ' IDENT_Receiver (possibly set by the Enum_ID 155 lookup above),
                            ' otherwise error 1 stops the export.
                            If Not EmptyString(sCompanyNo) Then
                                sSenderID = Trim(sCompanyNo)

                            ElseIf Not EmptyString(oBabelFile.IDENT_Receiver) Then
                                sSenderID = Trim(oBabelFile.IDENT_Receiver)
                            Else
                                Err.Raise(1, "CreateEDIFile", "No sender-ident is stated." & vbNewLine & "This may be entered in the company setup in the field 'CompanyNo'" & vbNewLine & vbNewLine & "Contact Your dealer.")
                            End If

                            'UNB, Interchange Header
                            s = Format(Now, "yyMMdd") & ":" & Format(Now, "HHmm")
                            ' UNB layout: syntax UNOC:3; a fixed test ident only when the file's
                            ' IDENT_Sender equals that literal, otherwise the fixed production
                            ' ident; sSenderID with qualifier ZZ; yyMMdd:HHmm of the current
                            ' clock; the reference; an empty element; and the message type.
                            If oBabelFile.IDENT_Sender = "NORDEATEST" Then
                                WriteSegment("UNB+UNOC:3+NORDEATEST:ZZ+" & sSenderID & ":ZZ+" & s & "+" & sBgMaxFileId & "++BANSTA", False)
                            Else
                                WriteSegment("UNB+UNOC:3+NORDEAPROD:ZZ+" & sSenderID & ":ZZ+" & s & "+" & sBgMaxFileId & "++BANSTA", False)
                            End If
                            bNewBabelFileHeader = True
                        End If
                        ' lSegmentCounter and lLINCounter are reset for each message and not
                        ' incremented anywhere in this method; lUNHCounter numbers the messages 1,
                        ' 2, 3… across the interchange and is written into UNH.
                        lSegmentCounter = 0
                        lLINCounter = 0 'Line counter
                        lUNHCounter = lUNHCounter + 1
                        'UNH, Message header
                        WriteSegment("UNH+" & Trim$(Str(lUNHCounter)) & "+BANSTA:D:96A:UN", False)

                        ' Message id precedence is the imported message number (the extracted
                        ' digits for VALROBEX_FDC), then a generated reference padded to 14
                        ' characters for Swedbank_SUS.
                        If Not EmptyString(oBabelFile.EDI_MessageNo) Then
                            If sSpecial = "VALROBEX_FDC" Then
                                sMessageID = sBgMaxFileId
                            Else
                                sMessageID = oBabelFile.EDI_MessageNo
                            End If
                        Else
                            If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                                sMessageID = PadLeft(CreateBGMReference(oBabelFile, False), 14, "0")
                            Else
                                sMessageID = CreateBGMReference(oBabelFile, True)
                            End If
                        End If
                        WriteSegment("BGM+23+" & sMessageID, False)

                        ' A production date equal to "19900101" is handled like an empty one, and
                        ' today's date from DateToString is written instead.
                        If EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                            WriteDTMSegment("137", DateToString(Now), "102", False)
                        Else
                            WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                        End If

                        'Bank specific information is written here
                        WriteSegment("BUS++++EGW", False)
                        ' The BUS and FII+MS segments are constants written identically in every
                        ' BANSTA message.
                        WriteSegment("FII+MS++NDEASESS", False)

                        ' The status filter is applied again per payment because the scan only
                        ' decided whether to write; every file is now walked in full.
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments

                                ' Set for every payment visited, written or not, so after the
                                ' loops it only tells whether any payment existed; that decides
                                ' whether the output file is deleted.
                                bWriteBatchHeader = True

                                bWriteBatch = False
                                ' Same rule as the scan: SUS payments pass by status (rejects for
                                ' the negative variant, 02 otherwise) and payments of other files
                                ' always pass.
                                If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                                    If sFormat = "BANSTA_NEGATIVE" Then
                                        If oPayment.StatusCode <> "00" And oPayment.StatusCode <> "01" And oPayment.StatusCode <> "02" Then
                                            'Only include records with Reject, but not the total OK
                                            bWriteBatch = True
                                        End If
                                    Else
                                        If oPayment.StatusCode = "02" Then
                                            bWriteBatch = True
                                        End If
                                    End If
                                Else
                                    bWriteBatch = True
                                End If

                                If bWriteBatch Then
                                    i = i + 1
                                    ' Each written payment gets its own LIN group here, so the SEQ
                                    ' counter restarts with every payment.
                                    lSEQCounter = 0
                                    WriteLINSegment()
                                    ' A REF_Own longer than 35 characters keeps its last 35: 40
                                    ' characters go through Substring(5). Trim runs after the cut,
                                    ' so trailing spaces count towards the 35. Every reference in
                                    ' this method then passes through CheckForValidCharacters with
                                    ' the same allowed punctuation list.
                                    If Not EmptyString(oPayment.REF_Own) Then
                                        'It looks like MIDEREL checks the whole length of the payment reference
                                        If oPayment.REF_Own.Length > 35 Then
                                            'Write the last 35 characters of the payment reference
                                            WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(Trim$(oPayment.REF_Own.Substring(oPayment.REF_Own.Length - 35)), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        Else
                                            WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(Trim$(oPayment.REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        End If
                                    End If

                                    'Then the batch-references
                                    If oBabelFile.Cargo.Special = "VALROBEX_FDC" Then
                                        bExportToThisBabelFile = False

                                        If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Pain002_Rejected Then
                                            'If we have imported a Pain002 Reject-file
                                            bExportToThisBabelFile = True
                                        ElseIf oBabelFile.StatusCode = "00" Then
                                            'If we have imported a Pain002 File, status 00 - No rejects
                                            bExportToThisBabelFile = False
                                        ElseIf oBabelFile.StatusCode = "01" Then
                                            bExportToThisBabelFile = False
                                        ElseIf oBabelFile.StatusCode = "02" Then
                                            If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                                                If oPayment.StatusCode <> "00" And oPayment.StatusCode <> "01" And oPayment.StatusCode <> "02" Then
                                                    bExportToThisBabelFile = True
                                                Else
                                                    bExportToThisBabelFile = False
                                                End If
                                            Else
                                                bExportToThisBabelFile = False
                                            End If


                                        Else
                                            bExportToThisBabelFile = True
                                        End If


                                        If bExportToThisBabelFile Then
                                            If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                                                WriteRFFSegment("AEK", "NONREF", 35)
                                            Else
                                                ' The batch REF_Own, or File_id when it is empty, is
                                                ' cut before its first '-': "ABC-1234" gives "ABC",
                                                ' and a value without '-' is kept whole.
                                                sTmpREF = oBatch.REF_Own

                                                'Find if sTmpREF = aaa-bbbb, then only aaa is written.
                                                If EmptyString(sTmpREF) Then sTmpREF = oBabelFile.File_id

                                                lPos1 = InStr(sTmpREF, "-")
                                                If lPos1 > 0 Then
                                                    sTmpREF = Left(sTmpREF, lPos1 - 1)
                                                End If

                                                WriteRFFSegment("AEK", bb_utils.CheckForValidCharacters(Trim$(sTmpREF), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                            End If
                                        Else
                                            ' Without a batch reference the payment's REF_Bank2 is
                                            ' used, cut before its first '-' in the same way;
                                            ' "NONREF" is written when it is empty.
                                            If Not EmptyString(oPayment.REF_Bank2) Then
                                                sTmpREF = oPayment.REF_Bank2
                                                lPos1 = InStr(sTmpREF, "-")
                                                If lPos1 > 0 Then
                                                    sTmpREF = Left(oPayment.REF_Bank2, lPos1 - 1)
                                                End If

                                                WriteRFFSegment("AEK", bb_utils.CheckForValidCharacters(Trim$(sTmpREF), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                            Else
                                                WriteRFFSegment("AEK", "NONREF", 35)
                                            End If
                                        End If

                                    Else

                                        ' Outside VALROBEX_FDC the batch REF_Own is used when set;
                                        ' otherwise SUS files get a date-derived reference and
                                        ' other files "NONREF".
                                        If Not EmptyString(oBatch.REF_Own) Then
                                            WriteRFFSegment("AEK", bb_utils.CheckForValidCharacters(Trim$(oBatch.REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        Else
                                            If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                                                ' For a short date shaped dd.MM.yyyy the string is
                                                ' "9" plus eight digits once the dots go, length 9.
                                                ' The cut keeps "9", day, month and the last two
                                                ' year digits, seven characters in all. Culture
                                                ' patterns using '/' or '-', or giving another
                                                ' length, pass through unchanged.
                                                s = "9" & DateTime.Today.ToShortDateString
                                                s = s.Replace(".", "")
                                                If s.Length = 9 Then
                                                    s = s.Substring(0, 5) & s.Substring(7, 2)
                                                End If
                                                WriteRFFSegment("AEK", s, 35)
                                            Else
                                                WriteRFFSegment("AEK", "NONREF", 35)
                                            End If

                                        End If
                                    End If


                                    ' In BANSTA exactly one SEQ follows each LIN, since every
                                    ' written payment opens its own LIN.
                                    WriteSEQSegment()

                                    s = ""
                                    sLocalText = ""

                                    ' GIS code by the payment's own ImportFormat: BgMax gives 2
                                    ' when any invoice free text exists (sent as FTX AAO) and 3
                                    ' otherwise. Pain002 and Pain002_Rejected give 1. Others give
                                    ' 1 for status 02, 2 with StatusText as FTX when that text is
                                    ' set, and 3 otherwise.
                                    Select Case oPayment.ImportFormat
                                        Case valdeNia.BabelFiles.FileType.BgMax
                                            sLocalText = ""
                                            For Each oInvoice In oPayment.Invoices
                                                For Each oFreetext In oInvoice.Freetexts
                                                    ' Each text is prefixed with a space, so texts "a"
                                                    ' and "b" give " a b".
                                                    sLocalText = sLocalText & " " & oFreetext.Text
                                                Next oFreetext
                                            Next oInvoice
                                            If EmptyString(sLocalText) Then
                                                s = "3"
                                            Else
                                                s = "2"
                                            End If

                                        Case valdeNia.BabelFiles.FileType.Pain002, valdeNia.BabelFiles.FileType.Pain002_Rejected
                                            s = "1"

                                        Case Else
                                            If oPayment.StatusCode = "02" Then
                                                s = "1"
                                            Else
                                                If Not EmptyString(oPayment.StatusText) Then
                                                    s = "2"
                                                    sLocalText = oPayment.StatusText
                                                Else
                                                    s = "3"
                                                End If
                                            End If

                                    End Select

                                    WriteSegment("GIS+" & s, False)

                                    If Not EmptyString(sLocalText) Then
                                        ' The text goes out as FTX AAO with 70 as the length
                                        ' handed to WriteFTXSegment; no FTX is written when the
                                        ' text is empty.
                                        WriteFTXSegment("AAO", sLocalText, , 70)
                                    End If

                                    ' Only payments that got a LIN group are marked, so DEBMUL
                                    ' later passes over SUS payments reported here.
                                    oPayment.Exported = True

                                End If

                            Next oPayment
                        Next oBatch


                        ' WriteUNTSegment closes each file's message; the loop then moves to the
                        ' next file without writing another UNB.
                        WriteUNTSegment("")
                    Next oBabelFile
                    ' The UNZ repeats the reference from the first file's UNB; it is written only
                    ' when the scan found something.
                    WriteUNZSegment(sBgMaxFileId)
                End If

                'Nothing written, remove the file
                If Not bWriteBatchHeader Then
                    ' With no payment visited, the opened output is closed and deleted in up to
                    ' three attempts: wait 250 ms, delete, wait 250 ms. An exception adds a
                    ' one-second wait before the next attempt. The loop leaves after the first
                    ' attempt that raises nothing; after three failures the file stays and no
                    ' error is raised.
                    oFile.Close()
                    oFile = Nothing
                    For lCount = 1 To 3
                        Try
                            Threading.Thread.Sleep(250)
                            File.Delete(sFileName)
                            Threading.Thread.Sleep(250)
                        Catch ex As System.Exception
                            Threading.Thread.Sleep(1000)
                            Continue For
                        End Try
                        Exit For
                    Next lCount
                End If


                ' Only the first file is examined, because the loop leaves after one pass. A
                ' backup is made only when that file is a SUS import, and the backup result
                ' becomes the return value.
                If sFormat = "BANSTA_NEGATIVE" And bWriteBatchHeader Then
                    'Do a backup of the file
                    For Each oBabelFile In oBabelFiles
                        If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                            ' BabelFileHandling receives the written sFileName, sBackupPath and
                            ' the output FileSetup iFilesetupOut, with DeleteOriginalFile False so
                            ' the output stays in place; the other properties are passed as given.
                            Dim oFileHandling As New BabelFileHandling
                            oFileHandling.BackupPath = sBackupPath
                            oFileHandling.SourceFile = sFileName
                            oFileHandling.DeleteOriginalFile = False
                            oFileHandling.FilesetupID = iFilesetupOut
                            oFileHandling.InOut = "O"
                            oFileHandling.FilenameNo = 2
                            oFileHandling.Client = ""
                            oFileHandling.TheFilenameHasACounter = False
                            oFileHandling.BankAccounting = "P"
                            bReturnValue = oFileHandling.CreateBackup
                            oFileHandling = Nothing
                        End If
                        Exit For
                    Next oBabelFile

                End If

            ' CONTRL acknowledges received files: one message per file and, per batch, one UCI
            ' segment with action 7 when the file has no rejects or 4 plus an error code when it
            ' has. UNA and UNB are written without a prior scan, and UNH uses version D:3 instead
            ' of D:96A.
            Case "CONTRL"

                '<UNA><UNB><UNH>BGM><DTM>
                WriteSegment("UNA:+,? ", False)
                sElementSep = ":"
                sSegmentSep = "'"
                sGroupSep = "+"
                sDecimalSep = ","
                sEscape = "?"
                sSegmentLen = "3"
                bNewBabelFileHeader = False
                bNewBabelFile = True
                lUNHCounter = 0
                sOldI_Account = vbNullString
                bOKToWriteBatch = False
                For Each oBabelFile In oBabelFiles
                    sElement = oBabelFile.UNBSegmentet
                    sTmpREF = oBabelFile.UNHSegmentet
                    If Not bNewBabelFileHeader Then

                        ' Here the imported message number takes precedence over a kept UNB, the
                        ' reverse of the BANSTA and DEBMUL order; with neither,
                        ' CreateBGMReference(oBabelFile, True) supplies the reference.
                        If Not EmptyString(oBabelFile.EDI_MessageNo) Then

                            If sSpecial = "VALROBEX_FDC" Then
                                'Use only the numeric characters of the message number
                                s = oBabelFile.EDI_MessageNo
                                sLocalText = ""

                                iCount = Len(s)

                                ' Same backwards digit scan as in BANSTA, keeping at most the last
                                ' 14 digits of the message number.
                                For i = iCount To 1 Step -1

                                    If vbIsNumeric(Mid(s, i, 1), "0123456789") Then
                                        sLocalText = Mid(s, i, 1) & sLocalText
                                    End If
                                    If Len(sLocalText) > 13 Then
                                        Exit For
                                    End If

                                Next i
                                sBgMaxFileId = sLocalText
                                s = ""
                                sLocalText = ""

                            Else
                                sBgMaxFileId = Left(Trim(oBabelFile.EDI_MessageNo), 35)
                            End If

                        Else
                            If EmptyString(sElement) Then
                                sBgMaxFileId = CreateBGMReference(oBabelFile, True)
                            Else
                                'Get the fileid from the first part of UNB
                                lPos1 = 1
                                lPos2 = 1
                                s = Nothing
                                ' Same five-pass split as in BANSTA: the reference is the fifth
                                ' data element of the stored UNB, and at least six '+' are
                                ' required.
                                For lCounter = 1 To 5
                                    lPos1 = lPos2
                                    lPos2 = InStr(lPos2 + 1, sElement, "+")
                                Next lCounter
                                s = Mid(sElement, lPos1 + 1, lPos2 - lPos1 - 1)

                                'Find the identification of the buyer
                                sBgMaxFileId = Mid(sElement, lPos2 + 1, InStr(lPos2 + 1, sElement, "+") - lPos2 - 1)
                            End If

                        End If
                        If Not EmptyString(sCompanyNo) Then
                            sSenderID = Trim(sCompanyNo)

                        ElseIf Not EmptyString(oBabelFile.IDENT_Receiver) Then
                            sSenderID = Trim(oBabelFile.IDENT_Receiver)
                        Else
                            Err.Raise(1, "CreateEDIFile", "No sender-ident is stated." & vbNewLine & "This may be entered in the company setup in the field 'CompanyNo'" & vbNewLine & vbNewLine & "Contact Your dealer.")
                        End If
                        'UNB, Interchange Header
                        s = Format(Now, "yyMMdd") & ":" & Format(Now, "HHmm")
                        ' CONTRL UNB uses the same layout and ident choice as the other branches,
                        ' with message type CONTRL.
                        If oBabelFile.IDENT_Sender = "NORDEATEST" Then
                            WriteSegment("UNB+UNOC:3+NORDEATEST:ZZ+" & sSenderID & ":ZZ+" & s & "+" & sBgMaxFileId & "++CONTRL", False)
                        Else
                            WriteSegment("UNB+UNOC:3+NORDEAPROD:ZZ+" & sSenderID & ":ZZ+" & s & "+" & sBgMaxFileId & "++CONTRL", False)
                        End If
                        bNewBabelFileHeader = True
                    End If
                    ' Only the segment counter and the message number are advanced here; CONTRL
                    ' writes no LIN, so lLINCounter is left untouched.
                    lSegmentCounter = 0
                    lUNHCounter = lUNHCounter + 1
                    'UNH, Message header
                    WriteSegment("UNH+" & Trim$(Str(lUNHCounter)) & "+CONTRL" & ":D:3:UN", False)
                    For Each oBatch In oBabelFile.Batches

                        sBatchUCIString = oBatch.UCIString

                        ' UCI sources: a Pain002 file gives its File_id, IDENT_Receiver and
                        ' IDENT_Sender. A batch without a stored UCI string uses its REF_Own and
                        ' maps its status through FindCONTRLErrorCode. A batch with a stored UCI
                        ' string reuses that string's elements together with the file StatusCode.
                        If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Pain002 Then
                            sNOSPECOldI_Account = oBabelFile.File_id
                            sOldFromAccount = oBabelFile.IDENT_Receiver
                            sSenderID = oBabelFile.IDENT_Sender
                        ElseIf EmptyString(sBatchUCIString) Then
                            'Find it from the filesetup
                            sNOSPECOldI_Account = oBatch.REF_Own
                            sOldFromAccount = oBabelFile.IDENT_Receiver
                            sSenderID = oBabelFile.IDENT_Sender
                            sOldMessageFromBank = FindCONTRLErrorCode(oBatch.StatusCode, oBabelFile.ImportFormat, oBabelFile.BankByCode, valdeNia.BabelFiles.Bank.Miderel_eGateway)

                        Else

                            'UCI, User comments and indicator
                            lPos1 = 1
                            ' Four passes split the stored UCI at '+': pass 2 gives the reference,
                            ' pass 3 the next ident cut at its first ':', pass 4 the following
                            ' ident. Traced on "UCI+REF+ACC:X+SND+7", lPos2 runs 4, 8, 14, 18 and
                            ' yields "REF", "ACC" and "SND". A string with fewer than four '+'
                            ' makes InStr return 0 and Mid fail.
                            lPos2 = 1
                            s = Nothing
                            For lCounter = 1 To 4 'UCI-references
                                lPos1 = lPos2
                                lPos2 = InStr(lPos2 + 1, sBatchUCIString, "+")
                                If lCounter = 2 Then
                                    sNOSPECOldI_Account = Mid(sBatchUCIString, lPos1 + 1, lPos2 - lPos1 - 1)
                                ElseIf lCounter = 3 Then
                                    sOldFromAccount = Mid(sBatchUCIString, lPos1 + 1, lPos2 - lPos1 - 1)
                                    'Only the first number!
                                    If InStr(1, sOldFromAccount, ":") > 0 Then
                                        sOldFromAccount = Left(sOldFromAccount, InStr(1, sOldFromAccount, ":") - 1)
                                    End If
                                ElseIf lCounter = 4 Then
                                    sSenderID = Mid(sBatchUCIString, lPos1 + 1, lPos2 - lPos1 - 1)
                                End If
                            Next lCounter
                            sOldMessageFromBank = oBabelFile.StatusCode
                        End If

                        ' Under VALROBEX_FDC the error code comes from free text. s is reassigned
                        ' for each free text, so the last one visited across the batch's payments
                        ' decides. "Duplicate message id", in any case, gives 26; anything else,
                        ' including no text, gives 18. Both idents carry the ZZ qualifier.
                        If oBabelFile.Cargo.Special = "VALROBEX_FDC" Then

                            If oBabelFile.RejectsExists Then
                                'If we have a file with rejects, then find the rejected text
                                s = ""
                                For Each oPayment In oBatch.Payments
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreetext In oInvoice.Freetexts
                                            s = oFreetext.Text & " "
                                        Next oFreetext
                                    Next oInvoice
                                Next oPayment
                                s = Trim(s)
                                Select Case s
                                    Case "Duplicate message id"
                                        s = "26"
                                    Case Else
                                        s = "18"
                                End Select
                                WriteSegment("UCI+" & sNOSPECOldI_Account & "+" & sOldFromAccount & ":ZZ+" & sSenderID & ":ZZ+4" & ":" & s, False)
                            Else
                                WriteSegment("UCI+" & sNOSPECOldI_Account & "+" & sOldFromAccount & ":ZZ+" & sSenderID & ":ZZ+7", False)
                            End If


                        Else
                            ' Outside VALROBEX_FDC the second ident is written without ":ZZ", and
                            ' a rejected file carries sOldMessageFromBank as the error code after
                            ' action 4.
                            If oBabelFile.RejectsExists Then
                                WriteSegment("UCI+" & sNOSPECOldI_Account & "+" & sOldFromAccount & "+" & sSenderID & ":ZZ+4" & ":" & sOldMessageFromBank, False)
                            Else
                                WriteSegment("UCI+" & sNOSPECOldI_Account & "+" & sOldFromAccount & "+" & sSenderID & ":ZZ+7", False)
                            End If

                        End If

                        ' Every payment of every batch is marked exported, whatever action code
                        ' the UCI carried.
                        For Each oPayment In oBatch.Payments
                            oPayment.Exported = True
                        Next oPayment
                    Next oBatch
                    WriteUNTSegment("")
                Next oBabelFile
                ' UNZ is written even when oBabelFiles is empty; only the UNA then precedes it.
                WriteUNZSegment(sBgMaxFileId)


            ' CREMUL reports incoming credits. Files, batches and payments are chosen by the
            ' qualifier methods against iFilenameInNo, iFilesetupOut and sClientNoToBeExported.
            ' Each batch with a qualifying payment gets one LIN group with batch data, followed by
            ' one SEQ group per qualifying payment.
            Case "CREMUL"

                '<UNA><UNB><UNH>BGM><DTM>
                lUNHCounter = 0
                ' UNA and UNB wait for the first qualifying file, tracked by bNewBabelFile and
                ' bNewBabelFileHeader; if no file qualifies, only the UNZ and the closing call
                ' reach the output.
                bNewBabelFile = False
                bNewBabelFileHeader = False
                bWriteDeliveredBabelfile = True

                For Each oBabelFile In oBabelFiles

                    'Find out if we are supposed to write this one to the MIDEREL file
                    bBabelFileExported = False

                    ' The qualifier call decides per file, before any header exists; files that
                    ' fail it contribute no segments at all.
                    bExportToThisBabelFile = oBabelFile.BabelfileContainsPaymentsAccordingToQualifiers(iFilenameInNo, iFilesetupOut, False, sClientNoToBeExported, True, "")

                    If bExportToThisBabelFile Then

                        If Not bNewBabelFile Then
                            'Write Service Header (UNA)
                            sElementSep = ":"
                            sSegmentSep = "'"
                            sGroupSep = "+"
                            sDecimalSep = ","
                            sEscape = "?"
                            sSegmentLen = "3"
                            ' The UNA is built from the separator fields just set and gives the
                            ' same text as the literal UNA of the other branches.
                            WriteSegment("UNA" & sElementSep & sGroupSep & sDecimalSep & sEscape & " ", False)
                            bNewBabelFile = True
                        End If

                        sElement = oBabelFile.UNBSegmentet
                        If Not bNewBabelFileHeader Then
                            ' Order: imported message number (digits only under VALROBEX_FDC,
                            ' otherwise trimmed and cut to 35), then CreateBGMReference when no
                            ' UNB was kept, then the fifth data element of the kept UNB.
                            If Not EmptyString(oBabelFile.EDI_MessageNo) Then

                                If sSpecial = "VALROBEX_FDC" Then
                                    'Use only the numeric characters of the message number
                                    s = oBabelFile.EDI_MessageNo
                                    sLocalText = ""

                                    iCount = Len(s)

                                    ' Stops once more than 9 digits are collected, so at most 10
                                    ' survive here, unlike 14 in the other branches. The digits of
                                    ' "REF12345678901234" give "5678901234".
                                    For i = iCount To 1 Step -1

                                        If vbIsNumeric(Mid(s, i, 1), "0123456789") Then
                                            sLocalText = Mid(s, i, 1) & sLocalText
                                        End If
                                        If Len(sLocalText) > 9 Then
                                            Exit For
                                        End If

                                    Next i
                                    sBgMaxFileId = sLocalText
                                    s = ""
                                    sLocalText = ""

                                Else
                                    sBgMaxFileId = Left(Trim(oBabelFile.EDI_MessageNo), 35)
                                End If

                            ElseIf EmptyString(sElement) Then
                                sBgMaxFileId = CreateBGMReference(oBabelFile, True)
                            Else
                                'Get the fileid from the first part of UNB
                                lPos1 = 1
                                lPos2 = 1
                                s = Nothing
                                For lCounter = 1 To 5
                                    lPos1 = lPos2
                                    lPos2 = InStr(lPos2 + 1, sElement, "+")
                                Next lCounter
                                s = Mid(sElement, lPos1 + 1, lPos2 - lPos1 - 1)

                                'Find the identification of the buyer
                                sBgMaxFileId = Mid(sElement, lPos2 + 1, InStr(lPos2 + 1, sElement, "+") - lPos2 - 1)
                            End If
                            If Not EmptyString(sCompanyNo) Then
                                sSenderID = Trim(sCompanyNo)

                            ElseIf Not EmptyString(oBabelFile.IDENT_Receiver) Then
                                sSenderID = Trim(oBabelFile.IDENT_Receiver)
                            Else
                                Err.Raise(1, "CreateEDIFile", "No sender-ident is stated." & vbNewLine & "This may be entered in the company setup in the field 'CompanyNo'" & vbNewLine & vbNewLine & "Contact Your dealer.")
                            End If
                            'UNB, Interchange Header
                            s = Format(Now, "yyMMdd") & ":" & Format(Now, "HHmm")
                            If oBabelFile.IDENT_Sender = "NORDEATEST" Then
                                WriteSegment("UNB+UNOC:3+NORDEATEST:ZZ+" & sSenderID & ":ZZ+" & s & "+" & sBgMaxFileId & "++CREMUL", False)
                            Else
                                WriteSegment("UNB+UNOC:3+NORDEAPROD:ZZ+" & sSenderID & ":ZZ+" & s & "+" & sBgMaxFileId & "++CREMUL", False)
                            End If

                            bNewBabelFileHeader = True
                        End If

                        ' bBabelFileExported is cleared at the top of each file, so this header
                        ' block runs once for every qualifying file.
                        If Not bBabelFileExported Then

                            lSegmentCounter = 0
                            lLINCounter = 0 'Line counter
                            lUNHCounter = lUNHCounter + 1
                            'UNH, Message header
                            WriteSegment("UNH+" & Trim$(Str(lUNHCounter)) & "+CREMUL" & ":D:96A:UN", False)

                            ' With VALROBEX_FDC the BGM carries the same digits as the UNB
                            ' reference.
                            If sSpecial = "VALROBEX_FDC" Then
                                sMessageID = sBgMaxFileId
                            Else
                                If EmptyString(oBabelFile.EDI_MessageNo) Then
                                    ' Without an imported message number,
                                    ' bb_utils.CreateMessageReference(oBabelFile, 0) supplies the
                                    ' BGM number, while the other branches use CreateBGMReference.
                                    sMessageID = bb_utils.CreateMessageReference(oBabelFile, 0)
                                Else
                                    sMessageID = oBabelFile.EDI_MessageNo
                                End If
                            End If
                            WriteSegment("BGM+435+" & sMessageID, False)

                            ' The production date follows the same rule as elsewhere: empty or
                            ' "19900101" is replaced by today's date.
                            If EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                                WriteDTMSegment("137", DateToString(Now), "102", False)
                            Else
                                WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                            End If

                            WriteSegment("FII+MS++NDEASESS", False)

                            bBabelFileExported = True
                        End If

                        For Each oBatch In oBabelFile.Batches

                            ' Batches are skipped unless they contain at least one payment passing
                            ' the qualifiers; dAmount is handed to that check.
                            If oBatch.BatchContainsPaymentsAccordingToQualifiers(iFilesetupOut, True, sClientNoToBeExported, dAmount, True, "") Then

                                ' True means the LIN group of this batch is still to be written by
                                ' its first qualifying payment.
                                bGJ = True
                                For Each oPayment In oBatch.Payments

                                    If oPayment.PaymentIsAccordingToQualifiers(iFilesetupOut, True, sClientNoToBeExported, True, "") Then

                                        ' The lookup runs only for payments with a profile in use
                                        ' whose I_Account differs from the previous lookup's. It
                                        ' walks FileSetups, Clients and Accounts in order and
                                        ' stops at the first account whose Account, or trimmed
                                        ' ConvertedAccount, equals I_Account. That account
                                        ' supplies currency, country code and BIC.
                                        If oPayment.VB_ProfileInUse Then
                                            If oPayment.I_Account <> sOldI_Account Then
                                                'Find Client associated with I_Account
                                                bClientHit = False
                                                sSWIFTCode = ""
                                                If oPayment.VB_ProfileInUse Then
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            bSwiftCodeChecked = True
                                                            sRecievingCurrency = ""
                                                            For Each oAccount In oClient.Accounts
                                                                sOldI_Account = oPayment.I_Account
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bClientHit = True
                                                                Else
                                                                    If Not EmptyString(oAccount.ConvertedAccount) And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        bClientHit = True
                                                                    End If
                                                                End If
                                                                If bClientHit Then
                                                                    sRecievingCurrency = oAccount.CurrencyCode
                                                                    sSWIFTCode = oAccount.AccountCountryCode
                                                                    sNOSPECOldI_Account = Trim(oAccount.SWIFTAddress)
                                                                    Exit For
                                                                End If
                                                            Next oAccount
                                                            If bClientHit Then
                                                                Exit For
                                                            End If
                                                        Next oClient
                                                        If bClientHit Then
                                                            Exit For
                                                        End If
                                                    Next oFilesetup
                                                    If Not bClientHit Then
                                                        ' No matching account anywhere in the profile stops
                                                        ' the export with 35028 and the account number.
                                                        Err.Raise(35028, "CreateMiderel eGateway CREMUL", LRS(35028, oPayment.I_Account))
                                                    End If

                                                    ' The BIC must be 8 or 11 characters long, otherwise
                                                    ' 15181 is raised with the BIC ("Nothing" when
                                                    ' empty) and the account. A valid BIC sets the
                                                    ' country used for every later Nordic-specific
                                                    ' choice.
                                                    If Not Len(sNOSPECOldI_Account) = 8 And Not Len(sNOSPECOldI_Account) = 11 Then 'Is this a correct Swiftcode ?
                                                        If EmptyString(sNOSPECOldI_Account) Then sNOSPECOldI_Account = "Nothing"
                                                        Err.Raise(15181, "CreateMiderel eGateway CREMUL", LRS(15181, sNOSPECOldI_Account, oPayment.I_Account))
                                                    Else
                                                        iCountry_CheckSplit = bb_utils.FindCountryNameFromSWIFT(sNOSPECOldI_Account)
                                                    End If
                                                    ' An empty sCompanyNo argument is filled from the
                                                    ' matched client's CompNo, and 35073 is raised if it
                                                    ' is still empty; the UNB has already been written
                                                    ' by then.
                                                    If EmptyString(sCompanyNo) Then
                                                        If bClientHit Then
                                                            sCompanyNo = oClient.CompNo
                                                        ElseIf bSwiftCodeChecked Then
                                                            sCompanyNo = ""
                                                        Else
                                                            sCompanyNo = oPayment.VB_Profile.CompanyNo
                                                        End If
                                                        If EmptyString(sCompanyNo) Then
                                                            Err.Raise(35073, "CreateMiderel eGateway CREMUL", LRS(35073, oPayment.I_Account))
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The first qualifying payment of a batch writes the LIN
                                        ' group: LIN, DTM 202, DTM 209 when a value date exists,
                                        ' BUS, the batch total MOA 60, RFF ACK and FII BF. DTM 202
                                        ' falls back to today when the payment date equals
                                        ' 19900101.
                                        If bGJ Then

                                            lSEQCounter = 0
                                            WriteLINSegment()

                                            'DTMSegment 202 & 209
                                            If oPayment.DATE_Payment = "19900101" Then
                                                WriteDTMSegment("202", VB6.Format(Now, "YYYYMMDD"), "102", False)
                                            Else
                                                WriteDTMSegment("202", oPayment.DATE_Payment, "102", False)
                                            End If

                                            If oPayment.DATE_Value <> "19900101" Then
                                                WriteDTMSegment("209", oPayment.DATE_Value, "102", False)
                                            End If

                                            bClearingPayment = False
                                            ' International payments get BUS via WriteBUSSegment
                                            ' with AAE and CREMUL; domestic payments get a code
                                            ' chosen from the account country and PayCode below.
                                            If oPayment.PayType = "I" Then
                                                WriteBUSSegment(oPayment.PayType, "AAE", "CREMUL")
                                            Else
                                                s = ""
                                                ' Swedish accounts, except one excluded BIC literal,
                                                ' follow the local rule: when IsAutogiro holds, a
                                                ' fixed BUS ending in DDT is written and s stays
                                                ' empty; any other payment is flagged as clearing
                                                ' with code BGI.
                                                If iCountry_CheckSplit = BabelFiles.CountryName.Sweden And oPayment.PayType <> "I" And sNOSPECOldI_Account <> "PGSISESS" Then
                                                    If IsAutogiro(oPayment.PayCode) Then
                                                        WriteSegment("BUS+1:ZZZ:::XAP+DO++DDT", False)
                                                        s = ""
                                                    Else
                                                        ' Check if clearingpayment
                                                        bClearingPayment = True
                                                        s = "BGI"
                                                    End If
                                                Else
                                                    'Check if it is ordinary OCR
                                                    If IsOCR(oPayment.PayCode) Then
                                                        s = "AAE"

                                                    ElseIf oPayment.PayCode = "602" Then
                                                        s = "AAH" 'Bankgiro credit

                                                    ElseIf oPayment.PayCode = "601" Then
                                                        s = "AAW" 'Postgiro credit

                                                    Else
                                                        s = "TRF"

                                                    End If
                                                End If
                                                ' WriteBUSSegment is skipped only when s is empty,
                                                ' which happens after the fixed DDT segment has
                                                ' already been written.
                                                If Not s = "" Then
                                                    WriteBUSSegment(oPayment.PayType, s, "")
                                                End If
                                            End If

                                            'Currency
                                            If Len(oPayment.MON_InvoiceCurrency) = 3 Then
                                                ' Currency for the batch MOA 60: the first
                                                ' 3-character code among invoice and transfer
                                                ' currency. Domestic payments fall back to the
                                                ' account's currency. An international payment with
                                                ' neither keeps the value sCurrency held before. MOA
                                                ' 60 itself carries the batch's MON_InvoiceAmount,
                                                ' not the payment's.
                                                sCurrency = oPayment.MON_InvoiceCurrency
                                            ElseIf Len(oPayment.MON_TransferCurrency) = 3 Then
                                                sCurrency = oPayment.MON_TransferCurrency
                                            ElseIf oPayment.PayType <> "I" Then
                                                sCurrency = sRecievingCurrency
                                            End If

                                            'Total-amount for payment
                                            WriteMOASegment("60", oBatch.MON_InvoiceAmount, sCurrency, False)

                                            If Len(oBatch.REF_Bank) > 0 Then
                                                WriteRFFSegment("ACK", bb_utils.CheckForValidCharacters(Trim$(oBatch.REF_Bank), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                            Else
                                                'No bankreference
                                                WriteRFFSegment("ACK", sBgMaxFileId & PadLeft(Trim$(Str(lUNHCounter)), 4, "0") & PadLeft(Trim$(Str(lLINCounter)), 8, "0"), 35)
                                            End If


                                            ' A payment without I_Account stops the export with
                                            ' 15136; the message includes the payer name, amount
                                            ' and transfer currency.
                                            If EmptyString(oPayment.I_Account) Then
                                                Err.Raise(15136, "CreateEDIFile", LRS(15136) & vbNewLine & LRS(35071, oPayment.E_Name) & vbNewLine & LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ",")) & vbNewLine & LRS(40007) & " " & Trim$(oPayment.MON_TransferCurrency) & vbNewLine & vbNewLine & LRS(10016))
                                            Else
                                                ' Without an account country code, characters 5–6 of
                                                ' the BIC are used, which in an 8- or 11-character
                                                ' BIC is the country code; "ABCDSESS" gives "SE".
                                                If EmptyString(sSWIFTCode) Then
                                                    WriteSegment("FII+BF+" & Trim$(oPayment.I_Account) & "+" & sNOSPECOldI_Account & "+" & Mid(sNOSPECOldI_Account, 5, 2), False)
                                                Else
                                                    WriteSegment("FII+BF+" & Trim$(oPayment.I_Account) & "+" & sNOSPECOldI_Account & "+" & sSWIFTCode, False)
                                                End If
                                            End If

                                            'Have to be written here once.
                                            bGJ = False
                                        End If

                                        'Do the following for every payment in the batch
                                        WriteSEQSegment()

                                        'DTMSegment 202 & 209
                                        If oPayment.DATE_Payment <> "19900101" Then
                                            ' DTM 202 inside each SEQ follows the same rule as in
                                            ' the LIN group, and DTM 209 is written only for a
                                            ' value date other than 19900101.
                                            WriteDTMSegment("202", oPayment.DATE_Payment, "102", False)
                                        Else
                                            WriteDTMSegment("202", VB6.Format(Now, "YYYYMMDD"), "102", False)
                                        End If

                                        If oPayment.DATE_Value <> "19900101" Then
                                            WriteDTMSegment("209", oPayment.DATE_Value, "102", False)
                                        Else

                                        End If

                                        If oPayment.PayType = "I" Then
                                            ' International payments on Swedish accounts add DTM
                                            ' 193, taken from the value date or from today when
                                            ' that date equals 19900101.
                                            If iCountry_CheckSplit = BabelFiles.CountryName.Sweden Then

                                                If Not oPayment.DATE_Value = "19900101" Then
                                                    WriteDTMSegment("193", oPayment.DATE_Value, "102", False)
                                                Else
                                                    WriteDTMSegment("193", VB6.Format(Now, "YYYYMMDD"), "102", False)
                                                End If
                                            End If
                                        End If

                                        ' The ordering bank goes through WriteFIISegment with
                                        ' qualifier OR and the payment's I_CountryCode; the
                                        ' remaining arguments are flags handled there.
                                        WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "OR", BabelFiles.Bank.No_Bank_Specified)


                                        'Check for banktransfer between banks in DK or SE
                                        If oPayment.PayType = "I" Then
                                            ' International payments on Danish or Swedish accounts
                                            ' add the correspondent bank as FII I1 when its BIC is
                                            ' set.
                                            If iCountry_CheckSplit = BabelFiles.CountryName.Denmark Or iCountry_CheckSplit = BabelFiles.CountryName.Sweden Then
                                                If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Then
                                                    WriteSegment("FII+I1++" & oPayment.BANK_SWIFTCodeCorrBank, False)
                                                End If
                                            End If
                                        End If

                                        ' Without REF_Bank1 a ZZZ reference is built from
                                        ' sBgMaxFileId and the message, line and sequence counters
                                        ' with PadLeft widths 4, 6 and 6. With left zero fill,
                                        ' "REF", 1, 3 and 2 give "REF0001000003000002".
                                        If Not EmptyString(oPayment.REF_Bank1) Then
                                            WriteRFFSegment("AEK", bb_utils.CheckForValidCharacters(Trim$(oPayment.REF_Bank1), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        Else
                                            WriteRFFSegment("ZZZ", sBgMaxFileId & PadLeft(Trim$(Str(lUNHCounter)), 4, "0") & PadLeft(Trim$(Str(lLINCounter)), 6, "0") & PadLeft(Trim$(Str(lSEQCounter)), 6, "0"), 35)
                                        End If

                                        If Not EmptyString(oPayment.REF_Bank2) Then
                                            WriteRFFSegment("ACD", bb_utils.CheckForValidCharacters(Trim$(oPayment.REF_Bank2), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        End If

                                        ' REF_Own, REF_Bank2 and REF_EndToEnd are optional and
                                        ' each is written only when set, under AHK, ACD and PQ.
                                        If Not EmptyString(oPayment.REF_Own) Then
                                            WriteRFFSegment("AHK", bb_utils.CheckForValidCharacters(Trim$(oPayment.REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)

                                        End If
                                        If Not EmptyString(oPayment.REF_EndToEnd) Then
                                            WriteRFFSegment("PQ", bb_utils.CheckForValidCharacters(Trim$(oPayment.REF_EndToEnd), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        End If

                                        'Total-amount for each payment
                                        WriteMOASegment("60", oPayment.MON_AccountAmount, "", False)
                                        ' For VALROBEX_FDC domestic payments only MOA 60 is
                                        ' written. Otherwise the transferred, invoice and
                                        ' originally paid amounts follow when non-zero.
                                        If Not (sSpecial = "VALROBEX_FDC" And oPayment.PayType <> "I") Then
                                            ' MOA 143 takes the transfer currency, 36 the invoice
                                            ' currency and 98 the originally paid currency; an
                                            ' amount equal to zero writes nothing.
                                            If Not oPayment.MON_TransferredAmount = 0 Then
                                                WriteMOASegment("143", oPayment.MON_TransferredAmount, oPayment.MON_TransferCurrency, False)
                                            End If
                                            If Not oPayment.MON_InvoiceAmount = 0 Then
                                                WriteMOASegment("36", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                            End If
                                            If Not oPayment.MON_OriginallyPaidAmount = 0 Then
                                                WriteMOASegment("98", oPayment.MON_OriginallyPaidAmount, oPayment.MON_OriginallyPaidCurrency, False)
                                            End If
                                        End If

                                        ' CUX is written only for a positive rate, pairing account
                                        ' currency with transfer currency.
                                        If oPayment.MON_AccountExchRate > 0 Then
                                            WriteCUXSegment(oPayment.MON_AccountCurrency, oPayment.MON_TransferCurrency, oPayment.MON_AccountExchRate)
                                        End If

                                        ' The payer NAD (PL) gets True as its second argument
                                        ' exactly when E_Zip is set.
                                        If Not EmptyString(oPayment.E_Zip) Then
                                            WriteNADSegment(True, True, "PL", False, True)
                                        Else
                                            WriteNADSegment(True, False, "PL", False, True)
                                        End If

                                        ' The beneficiary NAD (BE) is written only when I_Name is
                                        ' set. Its fourth argument is True only for an
                                        ' international payment without I_Zip whose I_CountryCode
                                        ' is not two characters long.
                                        If Not EmptyString(oPayment.I_Name) Then

                                            If Not EmptyString(oPayment.I_Zip) Then
                                                WriteNADSegment(False, True, "BE", False, False)
                                            Else
                                                If oPayment.PayType = "I" And oPayment.I_CountryCode.Length <> 2 Then
                                                    WriteNADSegment(False, False, "BE", True, False)
                                                Else
                                                    WriteNADSegment(False, False, "BE", False, False)
                                                End If
                                            End If
                                        End If

                                        If oPayment.PayType = "I" Then

                                            ' For international payments on Norwegian or Swedish
                                            ' accounts, the first invoice carrying a STATEBANK
                                            ' code or text supplies both values and later invoices
                                            ' are ignored. GIS+10 and FTX REG (text, then code)
                                            ' follow only when something was found.
                                            If iCountry_CheckSplit = BabelFiles.CountryName.Norway Or iCountry_CheckSplit = BabelFiles.CountryName.Sweden Then

                                                bERV_EritreaNote = False
                                                sERV_STATEBANK_Code = ""
                                                sERV_STATEBANK_Text = ""

                                                For Each oInvoice In oPayment.Invoices
                                                    If EmptyString(oInvoice.STATEBANK_Code) Then
                                                    Else
                                                        sERV_STATEBANK_Code = Trim$(oInvoice.STATEBANK_Code)
                                                        bERV_EritreaNote = True
                                                    End If
                                                    If EmptyString(oInvoice.STATEBANK_Text) Then
                                                    Else
                                                        sERV_STATEBANK_Text = Trim$(oInvoice.STATEBANK_Text)
                                                        bERV_EritreaNote = True
                                                    End If
                                                    If bERV_EritreaNote Then
                                                        Exit For
                                                    End If
                                                Next oInvoice

                                                If bERV_EritreaNote Then
                                                    ' Statistical information for the state bank
                                                    WriteSegment("GIS+10", False)
                                                    WriteFTXSegment("REG", sERV_STATEBANK_Text, sERV_STATEBANK_Code, 70)
                                                End If
                                            End If
                                        End If

                                        If oPayment.PayType = "I" Then
                                            ' Every international payment gets an FCA segment
                                            ' built from its domestic and abroad charge flags.
                                            WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                        End If

                                        ' Structured remittance (PRC+8 with DOC and MOA per
                                        ' invoice) is used for domestic payments whose PayCode
                                        ' passes IsOCR or IsAutogiro, or equals 629, on Norwegian,
                                        ' Swedish, Finnish or Danish accounts. All other payments
                                        ' get PRC+11 with the free texts joined.
                                        If IsOCR(oPayment.PayCode) Or oPayment.PayCode = "629" Or IsAutogiro(oPayment.PayCode) Then
                                            If oPayment.PayType <> "I" Then
                                                Select Case iCountry_CheckSplit

                                                    Case BabelFiles.CountryName.Norway
                                                        bExportoBabel = True
                                                    Case BabelFiles.CountryName.Sweden
                                                        bExportoBabel = True
                                                    Case BabelFiles.CountryName.Finland
                                                        bExportoBabel = True
                                                    Case BabelFiles.CountryName.Denmark
                                                        bExportoBabel = True
                                                    Case Else
                                                        bExportoBabel = False

                                                End Select

                                            Else
                                                bExportoBabel = False
                                            End If
                                        Else
                                            bExportoBabel = False
                                        End If

                                        If bExportoBabel Then
                                            WriteSegment("PRC+8", False)
                                            For Each oInvoice In oPayment.Invoices

                                                ' A set Unique_Id takes precedence: YW3 for a
                                                ' positive amount, 420 otherwise. Next comes
                                                ' InvoiceNo with 380, or 381 for zero or negative.
                                                ' With neither, a bare DOC+380 is written. MOA 9
                                                ' then takes Math.Abs, so -150 is written as 150 and
                                                ' the DOC code carries the sign.
                                                If Not EmptyString(oInvoice.Unique_Id) Then
                                                    If oInvoice.MON_InvoiceAmount > 0 Then
                                                        WriteDOCSegment("YW3", oInvoice.Unique_Id, 35)
                                                    Else
                                                        WriteDOCSegment("420", oInvoice.Unique_Id, 35)
                                                    End If
                                                ElseIf Not EmptyString(oInvoice.InvoiceNo) Then
                                                    If oInvoice.MON_InvoiceAmount > 0 Then
                                                        WriteDOCSegment("380", oInvoice.InvoiceNo, 35)
                                                    Else
                                                        '381 Kreditnota
                                                        WriteDOCSegment("381", oInvoice.InvoiceNo, 35)
                                                    End If
                                                Else
                                                    WriteSegment("DOC+380", False)
                                                End If

                                                'Amount to pay
                                                WriteMOASegment("9", System.Math.Abs(oInvoice.MON_InvoiceAmount), "", True)

                                                'Free text for the payee
                                                s = ""
                                                ' The invoice's free texts are joined with spaces
                                                ' and trimmed before the suppression test.
                                                For Each oFreetext In oInvoice.Freetexts
                                                    s = s & " " & Trim$(oFreetext.Text)
                                                Next oFreetext

                                                s = Trim$(s)
                                                If Not EmptyString(s) Then

                                                    ' The text is dropped when it starts with "Beløp:"
                                                    ' and contains '/', or when the payment passes
                                                    ' IsAutogiro; Option Compare Text makes the prefix
                                                    ' test case-insensitive.
                                                    If (Left$(s, 6) = "Beløp:" And InStr(s, "/") > 0) Or IsAutogiro(oPayment.PayCode) Then
                                                    Else
                                                        WriteFTXSegment("PMD", s, , 70)
                                                    End If
                                                End If
                                            Next oInvoice
                                        Else

                                            ' The texts of all invoices are joined into one value
                                            ' and sent as one FTX PMD call with 70 as length.
                                            ' Unlike the structured path, it is not trimmed first
                                            ' and begins with a space.
                                            WriteSegment("PRC+11", False)
                                            s = ""
                                            For Each oInvoice In oPayment.Invoices
                                                For Each oFreetext In oInvoice.Freetexts
                                                    s = s & " " & Trim$(oFreetext.Text)
                                                Next oFreetext
                                            Next oInvoice
                                            If Not EmptyString(s) Then
                                                WriteFTXSegment("PMD", s, , 70)
                                            End If

                                        End If

                                        ' GIS+37 closes each payment's SEQ group; the payment is
                                        ' then marked exported.
                                        WriteSegment("GIS+37", False) 'Add detail payment info
                                        oPayment.Exported = True

                                    End If

                                Next oPayment
                            End If
                        Next oBatch
                        ' CNT+2 reports the message's lLINCounter value, one line per written
                        ' batch, before UNT closes the message.
                        WriteSegment("CNT+2:" & Trim(Str(lLINCounter)), False)
                        WriteUNTSegment("")
                    End If
                Next oBabelFile

                ' UNZ is written even when no file qualified; the reference then stays as
                ' declared, since no UNB set it.
                WriteUNZSegment(sBgMaxFileId)

            ' DEBMUL reports debits. SUS files report only payments with status 02 not yet marked
            ' Exported, checked at file, batch and payment level, and other files are reported in
            ' full. Each written batch gets one LIN group and each written payment a SEQ group,
            ' and a backup of the output always follows.
            Case "DEBMUL"
                WriteSegment("UNA:+,? ", False)
                sElementSep = ":"
                sSegmentSep = "'"
                sGroupSep = "+"
                sDecimalSep = ","
                sEscape = "?"
                sSegmentLen = "3"
                bNewBabelFileHeader = False
                bNewBabelFile = True
                lUNHCounter = 0
                sOldI_Account = vbNullString
                bOKToWriteBatch = False
                For Each oBabelFile In oBabelFiles
                    bExportToThisBabelFile = False
                    ' A SUS file qualifies only with at least one status 02 payment not yet
                    ' exported, so payments reported by an earlier call on the same objects are
                    ' not repeated.
                    If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                If oPayment.StatusCode = "02" Then
                                    If Not oPayment.Exported Then
                                        bExportToThisBabelFile = True
                                        Exit For
                                    End If
                                End If
                            Next oPayment
                            If bExportToThisBabelFile Then
                                Exit For
                            End If
                        Next oBatch
                    Else
                        bExportToThisBabelFile = True
                    End If

                    If bExportToThisBabelFile Then
                        sElement = oBabelFile.UNBSegmentet
                        sTmpREF = oBabelFile.UNHSegmentet
                        If Not bNewBabelFileHeader Then
                            ' The reference comes from the kept UNB when there is one, otherwise
                            ' from the raw message number (no digit extraction, no 35 cap),
                            ' otherwise from CreateBGMReference.
                            If EmptyString(sElement) Then
                                If EmptyString(oBabelFile.EDI_MessageNo) Then
                                    If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                                        sBgMaxFileId = CreateBGMReference(oBabelFile, False)
                                    Else
                                        sBgMaxFileId = CreateBGMReference(oBabelFile, True)
                                    End If
                                Else
                                    sBgMaxFileId = oBabelFile.EDI_MessageNo
                                End If
                            Else
                                'Get the fileid from the first part of UNB
                                lPos1 = 1
                                lPos2 = 1
                                s = Nothing
                                For lCounter = 1 To 5
                                    lPos1 = lPos2
                                    lPos2 = InStr(lPos2 + 1, sElement, "+")
                                Next lCounter
                                s = Mid(sElement, lPos1 + 1, lPos2 - lPos1 - 1)
                                'Find the identification of the buyer
                                sBgMaxFileId = Mid(sElement, lPos2 + 1, InStr(lPos2 + 1, sElement, "+") - lPos2 - 1)
                            End If
                            If Not EmptyString(sCompanyNo) Then
                                sSenderID = Trim(sCompanyNo)
                            ElseIf Not EmptyString(oBabelFile.IDENT_Receiver) Then
                                sSenderID = Trim(oBabelFile.IDENT_Receiver)
                            Else
                                Err.Raise(1, "CreateEDIFile", "No receiverident is stated." & vbNewLine & "This may be entered in the company setup in the field 'CompanyNo'" & vbNewLine & vbNewLine & "Contact Your dealer.")
                            End If
                            'UNB, Interchange Header
                            s = Format(Now, "yyMMdd") & ":" & Format(Now, "HHmm")
                            If oBabelFile.IDENT_Sender = "NORDEATEST" Then
                                WriteSegment("UNB+UNOC:3+NORDEATEST:ZZ+" & sSenderID & ":ZZ+" & s & "+" & sBgMaxFileId & "++DEBMUL", False)
                            Else
                                WriteSegment("UNB+UNOC:3+NORDEAPROD:ZZ+" & sSenderID & ":ZZ+" & s & "+" & sBgMaxFileId & "++DEBMUL", False)
                            End If
                            bNewBabelFileHeader = True
                        End If
                        lSegmentCounter = 0
                        lLINCounter = 0 'Line counter
                        lUNHCounter = lUNHCounter + 1
                        'UNH, Message header
                        WriteSegment("UNH+" & Trim$(Str(lUNHCounter)) & "+DEBMUL" & ":D:96A:UN", False)
                        ' BGM uses the raw message number, or CreateBGMReference with True even
                        ' for SUS files, whose UNB reference used False.
                        If Not EmptyString(oBabelFile.EDI_MessageNo) Then
                            sMessageID = oBabelFile.EDI_MessageNo
                        Else
                            sMessageID = CreateBGMReference(oBabelFile, True)
                        End If
                        WriteSegment("BGM+456+" & sMessageID, False)


                        If EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                            WriteDTMSegment("137", DateToString(Now), "102", False)
                        Else
                            WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                        End If

                        WriteSegment("FII+MS++NDEASESS", False)


                        For Each oBatch In oBabelFile.Batches
                            ' The same status 02 and not-exported test is repeated per batch and
                            ' again per payment below, so mixed batches write only their
                            ' qualifying payments.
                            bOKToWriteBatch = False
                            If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                                For Each oPayment In oBatch.Payments
                                    If oPayment.StatusCode = "02" Then
                                        If Not oPayment.Exported Then
                                            bOKToWriteBatch = True
                                            Exit For
                                        End If
                                    End If
                                Next oPayment
                            Else
                                bOKToWriteBatch = True
                            End If

                            If bOKToWriteBatch Then
                                ' False means the LIN group of this batch is not yet written, the
                                ' opposite sense to CREMUL.
                                bGJ = False
                                For Each oPayment In oBatch.Payments
                                    bWriteBatch = False
                                    If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Swedbank_SUS Then
                                        If oPayment.StatusCode = "02" Then
                                            If Not oPayment.Exported Then
                                                bWriteBatch = True
                                            End If
                                        End If
                                    Else
                                        bWriteBatch = True
                                    End If
                                    If bWriteBatch Then
                                        ' Same lookup as CREMUL but with the debit account country
                                        ' code, error 15144 for a BIC that is not 8 or 11
                                        ' characters, and no error when no account matches.
                                        ' sCompanyNo is overwritten on every lookup, not only when
                                        ' empty.
                                        If oPayment.VB_ProfileInUse Then
                                            If oPayment.I_Account <> sOldI_Account Then
                                                'Find Client associated with I_Account
                                                bClientHit = False
                                                sSWIFTCode = ""
                                                If oPayment.VB_ProfileInUse Then
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            bSwiftCodeChecked = True
                                                            sRecievingCurrency = ""
                                                            For Each oAccount In oClient.Accounts
                                                                sOldI_Account = oPayment.I_Account
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bClientHit = True
                                                                Else
                                                                    If Not EmptyString(oAccount.ConvertedAccount) And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        bClientHit = True
                                                                    End If
                                                                End If
                                                                If bClientHit Then
                                                                    sRecievingCurrency = oAccount.CurrencyCode
                                                                    sSWIFTCode = oAccount.DebitAccountCountryCode
                                                                    sNOSPECOldI_Account = Trim(oAccount.SWIFTAddress)
                                                                    Exit For
                                                                End If
                                                            Next oAccount
                                                            If bClientHit Then
                                                                Exit For
                                                            End If
                                                        Next oClient
                                                        If bClientHit Then
                                                            Exit For
                                                        End If
                                                    Next oFilesetup
                                                    If Not Len(sNOSPECOldI_Account) = 8 And Not Len(sNOSPECOldI_Account) = 11 Then
                                                        Err.Raise(15144, "Miderel eGateway DEBMUL", LRS(15144, sNOSPECOldI_Account))
                                                    Else
                                                        iCountry_CheckSplit = bb_utils.FindCountryNameFromSWIFT(sNOSPECOldI_Account)
                                                    End If
                                                    ' Matched client: its CompNo. No match but clients
                                                    ' were visited: empty, raising 35073. No client at
                                                    ' all: the payment profile's CompanyNo.
                                                    If bClientHit Then
                                                        sCompanyNo = oClient.CompNo
                                                    ElseIf bSwiftCodeChecked Then
                                                        sCompanyNo = ""
                                                    Else
                                                        sCompanyNo = oPayment.VB_Profile.CompanyNo
                                                    End If
                                                    If EmptyString(sCompanyNo) Then
                                                        Err.Raise(35073, "WriteISO_20022Miderel", LRS(35073, oPayment.I_Account))
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The first written payment of a batch writes the LIN
                                        ' group: LIN, DTM 209 when set, DTM 202 (today when it
                                        ' equals 19900101), BUS, batch total MOA 60, references
                                        ' and FII OR.
                                        If Not bGJ Then
                                            lSEQCounter = 0
                                            WriteLINSegment()

                                            'DTMSegment 202, 209
                                            If oPayment.DATE_Value = "19900101" Then
                                            Else
                                                WriteDTMSegment("209", oPayment.DATE_Value, "102", False)
                                            End If

                                            If oPayment.DATE_Payment = "19900101" Then
                                                WriteDTMSegment("202", DateToString(Now), "102", False)
                                            Else
                                                WriteDTMSegment("202", oPayment.DATE_Payment, "102", False)
                                            End If


                                            ' International payments get BUS++IN; domestic ones
                                            ' PGI for an SE_PlusGiro account and BGI for a
                                            ' bankgiro or any other account type.
                                            If oPayment.PayType = "I" Then
                                                WriteSegment("BUS++IN", False)
                                            Else

                                                If oPayment.I_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                    WriteSegment("BUS++DO++PGI", False)
                                                ElseIf oPayment.I_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                    WriteSegment("BUS++DO++BGI", False)
                                                Else
                                                    WriteSegment("BUS++DO++BGI", False)
                                                End If

                                            End If


                                            'Total-amount for payment
                                            WriteMOASegment("60", oBatch.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, True) 'Total amount !

                                            If Not EmptyString(oBatch.REF_Bank) Then
                                                WriteRFFSegment("AEK", oBatch.REF_Bank, 35)
                                            Else
                                                WriteRFFSegment("ZZZ", sMessageID & "-" & CStr(lLINCounter), 35)
                                            End If

                                            If Not EmptyString(oBatch.REF_Own) Then
                                                WriteRFFSegment("ACK", oBatch.REF_Own, 35)
                                            End If


                                            ' Account
                                            If Not EmptyString(oPayment.I_Account) Then
                                                s = ""

                                                ' The ordering bank BIC is the payment's own
                                                ' BANK_I_SWIFTCode, else the matched client's BIC;
                                                ' the country code is appended only when the lookup
                                                ' found one.
                                                If Not EmptyString(oPayment.BANK_I_SWIFTCode) Then
                                                    'If the swift code is stated for the payment
                                                    s = oPayment.BANK_I_SWIFTCode
                                                ElseIf Not EmptyString(sNOSPECOldI_Account) Then
                                                    'If not we can use the swiftcode for the Client.
                                                    s = sNOSPECOldI_Account
                                                End If

                                                If Not EmptyString(s) Then
                                                    If Not EmptyString(sSWIFTCode) Then
                                                        WriteSegment("FII+OR+" & oPayment.I_Account & "+" & s & "+" & sSWIFTCode, False)
                                                    Else
                                                        WriteSegment("FII+OR+" & oPayment.I_Account & "+" & s, False)
                                                    End If
                                                Else
                                                    'No Swift code
                                                    WriteSegment("FII+OR+" & oPayment.I_Account, False)
                                                End If
                                            End If
                                            ' Marks the LIN group as written; the remaining
                                            ' payments of this batch go straight to their SEQ
                                            ' groups.
                                            bGJ = True
                                        End If

                                        'Do the following for every payment in the batch
                                        WriteSEQSegment()

                                        'DTMSegment 202 & 209

                                        If oPayment.DATE_Value = "19900101" Then
                                        Else
                                            ' Inside the SEQ, DTM 209 and 202 are written only
                                            ' when the dates are not 19900101, with no today
                                            ' fallback; only DTM 193 below falls back to today.
                                            WriteDTMSegment("209", oPayment.DATE_Value, "102", False)
                                        End If

                                        If oPayment.DATE_Payment = "19900101" Then
                                        Else
                                            WriteDTMSegment("202", oPayment.DATE_Payment, "102", False)
                                        End If


                                        If oPayment.PayType = "I" Then
                                            ' International payments get DTM 193 from the payment
                                            ' date, whereas CREMUL uses the value date.
                                            If oPayment.DATE_Payment = "19900101" Then
                                                WriteDTMSegment("193", DateToString(Now), "102", False)
                                            Else
                                                WriteDTMSegment("193", oPayment.DATE_Payment, "102", False)
                                            End If
                                        End If

                                        'Account
                                        If EmptyString(oPayment.E_Account) Then
                                            ' A payment without E_Account gets a bare FII+BF;
                                            ' otherwise WriteFIISegment builds it from the
                                            ' payment.
                                            WriteSegment("FII+BF", False)
                                        Else
                                            WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)
                                        End If

                                        'Correspondent bank
                                        If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Then
                                            WriteSegment("FII+I1++" & Trim(oPayment.BANK_SWIFTCodeCorrBank), False)
                                        End If

                                        ' A second WriteFIISegment call, with first argument 2, is
                                        ' made when the correspondent bank has a BIC or a first
                                        ' name/address line.
                                        If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Or Not EmptyString(oPayment.BANK_NameAddressCorrBank1) Then
                                            WriteFIISegment(2, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)
                                        End If

                                        ' Records whether a bank reference (AIK or ACD) was
                                        ' written; only when neither exists does RFF ZZZ with
                                        ' sMessageID follow. The CR reference does not affect it.
                                        bJumpOverSome = False

                                        If Not EmptyString(oPayment.REF_Own) Then
                                            ' Same cut as in BANSTA: the last 35 characters of a
                                            ' longer REF_Own, trimmed afterwards.
                                            If oPayment.REF_Own.Length > 35 Then
                                                'Write the last 35 characters of the payment reference
                                                WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(Trim$(oPayment.REF_Own.Substring(oPayment.REF_Own.Length - 35)), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                            Else
                                                WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(Trim$(oPayment.REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                            End If
                                        End If

                                        If Not EmptyString(oPayment.REF_Bank1) Then
                                            WriteRFFSegment("AIK", Trim$(oPayment.REF_Bank1), 35)
                                            bJumpOverSome = True
                                        End If

                                        If Not EmptyString(oPayment.REF_Bank2) Then
                                            WriteRFFSegment("ACD", Trim$(oPayment.REF_Bank2), 35)
                                            bJumpOverSome = True
                                        End If

                                        If Not bJumpOverSome Then

                                            'And also reference
                                            WriteRFFSegment("ZZZ", sMessageID, 35)

                                            bJumpOverSome = True
                                        End If


                                        'Total-amount for each transaction
                                        If oPayment.PayType = "I" Then
                                            ' International amounts carry their currencies and
                                            ' domestic ones none. MOA 98 and 143 are written
                                            ' whenever their currency field is set, even for a
                                            ' zero amount, whereas CREMUL tests the amount.
                                            WriteMOASegment("60", oPayment.MON_AccountAmount, oPayment.MON_AccountCurrency, True)
                                            If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                WriteMOASegment("98", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, True)
                                            End If

                                            If Not EmptyString(oPayment.MON_TransferCurrency) Then
                                                WriteMOASegment("143", oPayment.MON_TransferredAmount, oPayment.MON_TransferCurrency, True)
                                            End If

                                        Else
                                            WriteMOASegment("60", oPayment.MON_AccountAmount, "", True)
                                            If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                WriteMOASegment("98", oPayment.MON_InvoiceAmount, "", True)
                                            End If

                                            If Not EmptyString(oPayment.MON_TransferCurrency) Then
                                                WriteMOASegment("143", oPayment.MON_TransferredAmount, "", True)
                                            End If

                                        End If

                                        ' Same CUX rule as CREMUL: only a positive
                                        ' MON_AccountExchRate writes the conversion segment.
                                        If oPayment.MON_AccountExchRate > 0 Then
                                            WriteCUXSegment(oPayment.MON_AccountCurrency, oPayment.MON_TransferCurrency, oPayment.MON_AccountExchRate)
                                        End If

                                        ' A forward contract number is written as RFF FX when
                                        ' present.
                                        If Not EmptyString(oPayment.FRW_ForwardContractNo) Then
                                            WriteRFFSegment("FX", Trim$(oPayment.FRW_ForwardContractNo), 35)
                                        End If
                                        ' Every DEBMUL payment gets a beneficiary NAD, with fixed
                                        ' flags.
                                        WriteNADSegment(True, True, "BE", False, False)

                                        'Charges
                                        If oPayment.PayType = "I" Then
                                            ' FCA and charges are written only for international
                                            ' payments on Swedish accounts where
                                            ' MON_ChargeMeAbroad And MON_ChargeMeDomestic is true;
                                            ' MOA 58 follows only for a positive charge amount.
                                            If iCountry_CheckSplit = BabelFiles.CountryName.Sweden Then
                                                If oPayment.MON_ChargeMeAbroad And oPayment.MON_ChargeMeDomestic Then
                                                    WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                                    If oPayment.MON_ChargesAmount > 0 Then
                                                        WriteMOASegment("58", oPayment.MON_ChargesAmount, oPayment.MON_ChargesCurrency, False)
                                                    End If
                                                End If
                                            End If
                                        End If

                                        'Statuscode within the batch
                                        If oPayment.PayType = "I" Then
                                            If iCountry_CheckSplit = BabelFiles.CountryName.Sweden Then
                                                ' Val reads the leading number of the status: "03"
                                                ' gives 3 and writes PRC+11 with the code as FTX
                                                ' AAO, "02" gives 2 and writes nothing, and
                                                ' non-numeric text gives 0.
                                                If Val(oPayment.StatusCode) > 2 Then
                                                    WriteSegment("PRC+11", False)
                                                    WriteFTXSegment("AAO", oPayment.StatusCode, , 70)
                                                End If
                                            End If
                                        End If

                                        ' Marks the payment, so a later DEBMUL call on the same
                                        ' objects skips it when the file is a SUS import.
                                        oPayment.Exported = True
                                    End If

                                Next oPayment
                            End If
                        Next oBatch

                        ' CNT+2 carries the message's lLINCounter value, one line per written
                        ' batch, and UNT closes the message.
                        WriteSegment("CNT+2:" & Trim(Str(lLINCounter)), False)
                        WriteUNTSegment("")

                    End If
                Next oBabelFile
                ' UNZ is written even when no file qualified, repeating whatever reference the UNB
                ' got.
                WriteUNZSegment(sBgMaxFileId)

                ' The backup runs after every DEBMUL export, with the same settings as the
                ' BANSTA_NEGATIVE backup, and its result becomes the return value.
                Dim oFileHandling As New BabelFileHandling
                oFileHandling.BackupPath = sBackupPath
                oFileHandling.SourceFile = sFileName
                oFileHandling.DeleteOriginalFile = False
                oFileHandling.FilesetupID = iFilesetupOut
                oFileHandling.InOut = "O"
                oFileHandling.FilenameNo = 2
                oFileHandling.Client = ""
                oFileHandling.TheFilenameHasACounter = False
                oFileHandling.BankAccounting = "P"
                bReturnValue = oFileHandling.CreateBackup
                oFileHandling = Nothing

        End Select

        ' Runs for every format after the branch; it is the only WriteSegment call in this method
        ' that passes True as the second argument.
        WriteSegment(vbNullString, True)

        ' False unless a CreateBackup call in the BANSTA_NEGATIVE or DEBMUL branch supplied the
        ' value.
        Return bReturnValue

    End Function

End Class

Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports System.Reflection
Imports System.Runtime.InteropServices


Partial Public Class CAppAdmExport

    ''' <summary>
    ''' Writes the PAYMUL interchange for eBank into the open oFile. BBS, DnBNOR INPS, SEB SE/ZenmeTro,
    ''' HSBC UK and Miderel eGateway go to their own routines; Danske Bank DK/NO and SEB NO are built
    ''' here. On success it returns True. Any failure closes the file and is raised to the caller
    ''' instead of being returned as False.
    ''' </summary>
    Friend Function CreateEDIFile(ByRef sCompanyNo As String, ByRef eBank As BabelFiles.Bank, ByRef sFormat As String) As Boolean
        ' Sender id for the next UNB. It is the trimmed company number or IDENT_Sender before the
        ' single UNB outside VISMA_FOKUS, sNADDO before each VISMA_FOKUS UNB, and the trimmed
        ' company number in the SEB_NO case. It is overwritten before every UNB, so an old value
        ' never reaches a new header.
        Dim sTmp As String
        Dim sFreetext As String
        ' Upper limit in characters for the collected free text of one payment. It starts at 0 and
        ' keeps its value from one payment to the next, because it is declared once for the whole
        ' method. The check for 0 that follows each country table therefore applies 140 only while
        ' no earlier payment has set a value.
        Dim lTextLength As Integer
        Dim bCheckSWIFT As Boolean
        ' Debit account of the last SWIFT lookup, trimmed. It starts empty, so a first payment
        ' with an empty or all-blank I_Account matches it and triggers no lookup. Only a payment
        ' with a non-empty account starts the first lookup.
        Dim sOldAccount As String
        ' Passed to FindAccSWIFTAddr as the place for the looked-up address and then copied into
        ' each payment's BANK_I_SWIFTCode. Its first four characters decide the route: DABA in the
        ' earlier inline case, ESSE in SEB_NO.
        Dim sSWIFTAddr As String
        Dim bKID As Boolean
        Dim bAccountFound As Boolean
        ' Interchange control reference. The UNB that opens an interchange and the UNZ that closes
        ' it must carry the same value, so it is set only when a UNB is about to be written.
        Dim sFirstUNZ As String
        ' Message reference handed to WriteUNTSegment. Under VISMA_FOKUS it is "1-" plus the
        ' six-digit counter. In SEB_NO it is a batch id or counter on the bUNESSSEFound path.
        ' Otherwise it stays empty, so UNT gets an empty reference.
        Dim sFirstCONTRL As String
        Dim sFirstBGM As String
        Dim lFileCounter As Integer
        ' Under VISMA_FOKUS, the UNHString of the batch that opened the current interchange. It
        ' starts empty, so the first batch whose UNHString is not empty opens the first
        ' interchange.
        Dim sFirstInvoice As String
        ' Six-digit suffix for the VISMA_FOKUS interchange and message references: three digits of
        ' interchange number, then three digits of the file's transaction count.
        Dim sUNTCounter As String
        Dim sFirstUNH As String
        Dim sNADString As String
        Dim sNADCD As String
        Dim sNADDO As String
        Dim sNADBY As String
        ' State bank text and code picked from a payment's invoices for the FTX REG segments of
        ' Norwegian international payments. Both are reset to empty before each scan.
        Dim sStateBankText As String
        Dim sStateBankCode As String
        ' Holds the first invoice's REF_Own, which goes out as RFF CR3. It is cleared before each
        ' payment's text is collected, so a payment without invoices sends no CR3 on the routes
        ' that test for emptiness.
        Dim sBBSPayments As String
        Dim oFreeText As Freetext
        Dim dAmount As Double
        Dim iNumberOfPayments As Integer
        Dim iNumberOfPaymentsWrittenInThisFile As Integer
        ' True once an interchange header has been written. Outside VISMA_FOKUS it keeps the UNB
        ' to a single one per run. Under VISMA_FOKUS it also decides whether an open interchange
        ' must be closed before the next one opens.
        Dim bFirstUNB As Boolean
        ' In SEB_NO, records whether a message header opened by the batch path is pending, so the
        ' next Batch_ID change knows there is something to close.
        Dim bWrittenBatchHeader As Boolean
        Dim bIsStateBankPayment As Boolean
        Dim bWrittenCONTR As Boolean
        ' In SEB_NO, True until the first message header is written. After that it stays False, so
        ' all files share one message.
        Dim bNewUNH As Boolean
        ' Reset to True at the start of every batch. The first payment of the batch to reach a
        ' VISMA_FOKUS LIN block clears it, so only that payment writes the batch-level LIN part.
        ' Outside VISMA_FOKUS it is set but never tested.
        Dim bAssignmentVismaFokus As Boolean
        ' Counts the payments written in one SEB_NO grouping pass, starting at 1. It supplies the
        ' suffix of the AEK reference when the batch has its own reference.
        Dim lCounter As Integer
        ' In SEB_NO, the receiver id written with qualifier 30 in the UNB. It comes from the
        ' matching FileSetup's AdditionalNo, or from the first BabelFile's profile when that is
        ' empty.
        Dim sInvoiceNo As String
        Dim bRetValue As Boolean
        Dim bUNESSSEFound As Boolean = False
        Dim lCount As Integer
        ' Grouping helper for SEB_NO. It is pointed at one batch at a time, marks a set of
        ' identical payments per pass, supplies the group total for the LIN amount, and reports
        ' when every payment is exported.
        Dim oGroup As GroupPayments
        ' In SEB_NO, True while the next written payment must open a LIN with its own header
        ' segments. For grouped batches it is cleared after the first payment of the pass.
        Dim bExportOneBabelFileOnly As Boolean
        ' True for a SEB_NO batch whose first payment is type M with code 222. It switches the LIN
        ' amount from the payment's own amount to oGroup's total.
        Dim bGroupPayment As Boolean
        Dim iLoop As Integer
        ' Loop variable over the profile's FileSetups when SEB_NO looks for the company number and
        ' receiver id.
        Dim oFilesetup As FileSetup

        ' Validation is off for VISMA_FOKUS and for SEB NO. It covers the SWIFT lookup, deriving
        ' country and pay type, and the DABA test in the Danske branch.
        bWriteWithoutCrLf = False
        If sSpecial = "VISMA_FOKUS" Then
            bRaiseValidationError = False
        Else
            ' Reached only when sSpecial is not VISMA_FOKUS, so the VISMA_FOKUS setting switches
            ' validation off whatever bank is passed. For all other specials only SEB_NO turns it
            ' off.
            If eBank = BabelFiles.Bank.SEB_NO Then
                bRaiseValidationError = False
            Else
                bRaiseValidationError = True
            End If
        End If

        ' From here on every error, including each Err.Raise with a message number below, jumps to
        ' ERR_CreateEDIFile. That handler closes oFile and raises the error again. The validation
        ' switch above is set before the handler is active.
        On Error GoTo ERR_CreateEDIFile

        bJustWarning = True ' Only justwarnings a first, no matter what oBabelfile says
        ' Stores the bank in a member outside this method, so code called later in this run can
        ' read which bank the file is for.
        eReceivingBank = eBank
        ' The message and SEQ counters are not locals, so a value left by an earlier export would
        ' carry over. They are reset before any bank case writes a segment.
        lUNHCounter = 0 ' UNH-reference
        lSEQCounter = 0 ' SEQ-reference
        sFirstUNZ = ""
        sFirstCONTRL = ""
        sFirstUNH = ""
        ' Starts True, so in the SEB_NO batch path the first message header closes no earlier
        ' message. Only after a header is written there does it turn False.
        bWrittenCONTR = True
        ' Five Case lines hand off to dedicated routines, two Case lines build the interchange
        ' inline, and any other bank raises an error. Every case that ends without an error falls
        ' through to the common close of oFile after End Select.
        Select Case eBank

            Case BabelFiles.Bank.BBS
                ' The dedicated routines receive only the company number and format. The file they
                ' write to is closed by the code after End Select, not by this call.
                bRetValue = CreateBBSEDIFile(sCompanyNo, sFormat)

            Case BabelFiles.Bank.DnBNOR_INPS
                bRetValue = CreateDnBNOR_INPS_EDIFile(sCompanyNo, sFormat)

            Case BabelFiles.Bank.SEB_SE, BabelFiles.Bank.ZenmeTro
                bRetValue = CreateDnBNOR_EDIFile(sCompanyNo, sFormat)

            Case BabelFiles.Bank.HSBC_UK
                bRetValue = CreateHSBC_EDIFile(sCompanyNo, sFormat)

            Case BabelFiles.Bank.Miderel_eGateway
                bRetValue = CreateMiderel_eGateway_EDIFile(sCompanyNo, sFormat)

            ' Structure built here: UNA, then one interchange with one message per BabelFile;
            ' under VISMA_FOKUS, instead one interchange with one message per run of batches
            ' sharing a UNHString. Outside VISMA_FOKUS each payment gets a LIN part followed by a
            ' SEQ part. Under VISMA_FOKUS each batch gets one LIN and each payment a SEQ.
            Case BabelFiles.Bank.Danske_Bank_dk, BabelFiles.Bank.Danske_Bank_NO

                sOldAccount = "" ' Helpvariable to get account-data from profile
                bIsStateBankPayment = False
                ' These separators must match the UNA string written next: ':' between components,
                ' '+' between elements, ',' as decimal mark, '?' as release character, a reserved
                ' space, and "'" closing each segment. UNA is written straight to oFile rather
                ' than through WriteSegment.
                sElementSep = ":"
                sSegmentSep = "'"
                sGroupSep = "+"
                sDecimalSep = ","
                sEscape = "?"
                sSegmentLen = CStr(3)

                ' The service string advice goes out in one Write call before any segment, so
                ' every later segment follows it directly in the file.
                oFile.Write("UNA:+,? '")

                ' These resets happen once per run, before the first BabelFile. bFirstUNB gates
                ' the single UNB outside VISMA_FOKUS and the closing of a previous interchange
                ' under it. lFileCounter numbers the VISMA_FOKUS interchanges from 1.
                bFirstUNB = False ' First UNB-segment not written
                sFirstInvoice = ""
                lUNHCounter = 0
                lFileCounter = 0

                ' oBabelFile, oBatch, oPayment and oInvoice are not declared in this method, and
                ' the loops assign them directly. The Write helpers called inside, such as
                ' WriteLINSegment, WriteSEQSegment and WriteNADSegment, are passed no payment or
                ' batch. Any payment data they write must therefore come from state outside their
                ' arguments, such as these members.
                For Each oBabelFile In oBabelFiles

                    ' Outside VISMA_FOKUS the header work happens per BabelFile here. Under
                    ' VISMA_FOKUS headers are opened per batch inside the batch loop instead, so
                    ' this whole block is skipped.
                    If sSpecial <> "VISMA_FOKUS" Then
                        ' UNB is written once per run. Its control reference is "BAB" plus month,
                        ' day, hour, minute and second, because in the VB6 format string an MM
                        ' after HH means minutes: 15 March 14:25:30 gives "BAB0315142530". The
                        ' closing UNZ reuses sFirstUNZ, so the value must not change in between.
                        If Not bFirstUNB Then
                            ' Sender
                            sFirstUNZ = "BAB" & VB6.Format(Now, "MMDDHHMMSS")
                            ' A company number passed in wins over the file's IDENT_Sender; both
                            ' are trimmed. Only the first BabelFile is consulted, because this
                            ' block runs once.
                            If Not vb_Utils.EmptyString(sCompanyNo) Then
                                sTmp = Trim(sCompanyNo)
                            Else
                                If Not vb_Utils.EmptyString(oBabelFile.IDENT_Sender) Then
                                    sTmp = Trim(oBabelFile.IDENT_Sender)
                                Else
                                    ' Raised with only the UNA string in the file. The handler
                                    ' then closes the file and passes the error on.
                                    Err.Raise(15121, "CreateEDIFile", lrs_VB.LRS(15121, Nothing, Nothing, Nothing))
                                End If
                            End If
                            If vb_Utils.EmptyString(oBabelFile.VB_Profile.Custom1Value) Then
                                Err.Raise(15122, "CreateEDIFile", lrs_VB.LRS(15122, Nothing, Nothing, Nothing))
                            End If
                            If vb_Utils.EmptyString(oBabelFile.VB_Profile.Custom2Value) Then
                                Err.Raise(15123, "CreateEDIFile", lrs_VB.LRS(15123, Nothing, Nothing, Nothing))
                            End If
                            ' Elements in order: syntax UNOC level 3, sender with qualifier ZZ,
                            ' fixed recipient with qualifier 14, date YYMMDD and time HHMM,
                            ' control reference, Custom1Value, DBTS96A, two empty elements,
                            ' Custom2Value. Both Custom values must be filled, which the checks
                            ' above enforce.
                            WriteSegment("UNB+UNOC:3+" & sTmp & ":ZZ+5790000243440:14+" & VB6.Format(Now, "YYMMDD") & ":" & VB6.Format(Now, "HHMM") & _
                                "+" & sFirstUNZ & "+" & Trim(oBabelFile.VB_Profile.Custom1Value) & "+DBTS96A+++" & Trim(oBabelFile.VB_Profile.Custom2Value), False)
                            bFirstUNB = True ' First UNB-segment written
                        End If
                        ' Each BabelFile forms its own message, numbered 1, 2, 3 within the single
                        ' interchange; segment and LIN counts restart with it.
                        lSegmentCounter = 0
                        lUNHCounter = lUNHCounter + 1
                        ' Str puts a leading space before a non-negative number, which Trim
                        ' removes. For example, Str(2) gives " 2" and the UNH reference becomes
                        ' "2".
                        WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+PAYMUL:D:96A:UN", False)
                        lLINCounter = 0
                        If sSpecial = "VISMA_FOKUS" Then
                            WriteSegment("BGM+452+PELNOVIK" & VB6.Format(Now, "YYYYMMDDHHMMSS") & "++AF2", False)
                        Else
                            ' The document number is a fixed prefix plus the current time as year,
                            ' month, day, hour, minute and second, 14 digits in all. Two messages
                            ' created in the same second get the same number, as happens when
                            ' several BabelFiles are written quickly.
                            WriteSegment("BGM+452+PELNOVIK" & VB6.Format(Now, "YYYYMMDDHHMMSS"), False)
                        End If
                        ' File creation date
                        WriteDTMSegment("137", vb_Utils.DateToString(Now), "102", False)
                    End If

                    ' Batches are taken in the file's order. Under VISMA_FOKUS this order decides
                    ' where interchanges break, because only neighbouring UNHStrings are compared.
                    For Each oBatch In oBabelFile.Batches
                        ' Reset for every batch, in both modes, so that under VISMA_FOKUS the
                        ' first payment of each batch writes that batch's LIN whichever payment
                        ' branch it takes.
                        bAssignmentVismaFokus = True

                        ' Only consecutive batches are compared, so a UNHString that returns after
                        ' another one opens a fresh interchange. The open interchange is closed
                        ' first (CNT, UNT with the stored reference, UNZ). Before the very first
                        ' interchange nothing is closed, because bFirstUNB is still False.
                        If sSpecial = "VISMA_FOKUS" Then
                            ' start a new transaction for each unique UNH-string
                            If sFirstInvoice <> oBatch.UNHString Then
                                If bFirstUNB Then
                                    WriteCNTSegment()
                                    ' Close Transactiongroup, UNT
                                    WriteUNTSegment(sFirstCONTRL)
                                    ' Close file, UNZ
                                    WriteUNZSegment(sFirstUNZ)
                                    lUNHCounter = 0
                                End If

                                ' The VISMA_FOKUS control reference joins three parts: the first
                                ' character of the input file name (text after the last
                                ' backslash), the element after the fifth '+' of the incoming UNB
                                ' segment, and the six-digit counter built below. UNZ closes the
                                ' interchange with this same value, so it must stay unchanged
                                ' until then.
                                lFileCounter = lFileCounter + 1

                                ' Sender
                                sFirstUNZ = Mid(oBabelFile.FilenameIn, InStrRev(oBabelFile.FilenameIn, "\") + 1, 1)

                                ' Five passes leave lCount just after the fifth '+' of the stored
                                ' UNB segment. Example: in "UNB+A+B+C+D+REF+X" lCount ends on the
                                ' R and the Mid below takes "REF". With no '+' after that element,
                                ' InStr returns 0, the Mid length turns negative and Mid raises;
                                ' the handler passes that on. iNumberOfPayments serves only as a
                                ' loop counter here and is set again before any payment uses it.
                                lCount = 1
                                iNumberOfPayments = 1
                                Do
                                    ' InStr searches from lCount for the next '+', and adding 1
                                    ' steps past it. If a pass finds none, InStr returns 0 and
                                    ' lCount becomes 1, so the next search starts again at the
                                    ' beginning of the string.
                                    lCount = InStr(lCount, oBabelFile.UNBSegmentet, "+") + 1
                                    iNumberOfPayments = iNumberOfPayments + 1
                                Loop While iNumberOfPayments <= 5

                                sFirstUNZ = sFirstUNZ & Mid(oBabelFile.UNBSegmentet, lCount, InStr(lCount, oBabelFile.UNBSegmentet, "+") - lCount)

                                ' Three-digit interchange number followed by the three-digit
                                ' transaction count. Example: second interchange of the run, 7
                                ' transactions, gives "002007", and the UNH reference below
                                ' becomes "1-002007".
                                sUNTCounter = vb_Utils.PadLeft(Trim(Str(lFileCounter)), 3, "0")

                                ' Do the same for the no. of transactions
                                sUNTCounter = sUNTCounter & vb_Utils.PadLeft(Trim(Str(oBabelFile.No_Of_Transactions)), 3, "0")
                                ' Example: input file named "I…", UNB element "REF", second
                                ' interchange with 7 transactions. The parts join to "IREF002007",
                                ' which UNB and UNZ both carry.
                                sFirstUNZ = sFirstUNZ & sUNTCounter

                                ' NADString is split as "CD+DO:BY". Example "C1+D22:B333" gives
                                ' sNADCD "C1", sNADDO "D22" and sNADBY "B333". Without a '+' the
                                ' Left call gets length -1 and raises. A ':' before the '+' makes
                                ' the Mid length negative and also raises. Without any ':' sNADBY
                                ' is the whole string.
                                sNADString = oBatch.NADString
                                sNADCD = Left(sNADString, InStr(1, sNADString, "+") - 1)
                                sNADDO = Mid(sNADString, InStr(1, sNADString, "+") + 1, InStr(1, sNADString, ":") - InStr(1, sNADString, "+") - 1)
                                sNADBY = Right(sNADString, Len(sNADString) - InStr(1, sNADString, ":"))

                                ' sNADDO becomes the sender, sNADBY the sixth element and sNADCD
                                ' the last element of the UNB written below. That header also sets
                                ' the ninth element to 1, which the non-VISMA header leaves empty.
                                If Not vb_Utils.EmptyString(sNADDO) Then
                                    sTmp = sNADDO
                                Else
                                    Err.Raise(15121, "CreateEDIFile", lrs_VB.LRS(15121, Nothing, Nothing, Nothing))
                                End If

                                If vb_Utils.EmptyString(sNADBY) Then
                                    Err.Raise(15122, "CreateEDIFile", lrs_VB.LRS(15122, Nothing, Nothing, Nothing))
                                End If
                                If vb_Utils.EmptyString(sNADCD) Then
                                    Err.Raise(15123, "CreateEDIFile", lrs_VB.LRS(15123, Nothing, Nothing, Nothing))
                                End If

                                ' New file, new transaction
                                WriteSegment("UNB+UNOC:3+" & sTmp & ":ZZ+5790000243440:14+" & VB6.Format(Now, "YYMMDD") & ":" & VB6.Format(Now, "HHMM") & _
                                    "+" & sFirstUNZ & "+" & sNADBY & "+DBTS96A++1+" & sNADCD, False)
                                ' lUNHCounter restarts for every VISMA interchange, so each holds
                                ' one message with reference "1-" plus sUNTCounter. sFirstCONTRL
                                ' keeps that reference because UNT must repeat it.
                                lUNHCounter = 0

                                ' Stored before the message is opened, so later batches with the
                                ' same UNHString write into this interchange and message without a
                                ' new header.
                                sFirstInvoice = oBatch.UNHString
                                lSegmentCounter = 0
                                lUNHCounter = lUNHCounter + 1
                                sFirstCONTRL = Trim(Str(lUNHCounter)) & "-" & sUNTCounter
                                WriteSegment("UNH+" & sFirstCONTRL & "+PAYMUL:D:96A:UN", False)
                                lLINCounter = 0
                                ' Only the BGMString of the batch that opens the interchange is
                                ' used. Later batches in the same interchange do not change the
                                ' BGM.
                                sFirstBGM = oBatch.BGMString

                                ' A BGMString that already starts with 452 has that prefix removed
                                ' so it is not written twice: "452ABC" gives "BGM+452+ABC++AF2".
                                If Left(sFirstBGM, 3) = "452" Then
                                    WriteSegment("BGM+452+" & Mid(sFirstBGM, 4) & "++AF2", False)
                                Else
                                    WriteSegment("BGM+452+" & sFirstBGM & "++AF2", False)
                                End If

                                ' File creation date
                                WriteDTMSegment("137", vb_Utils.DateToString(Now), "102", False)
                                ' From now on a change of UNHString first closes this interchange
                                ' with CNT, UNT and UNZ before opening the next.
                                bFirstUNB = True ' First UNB-segment written

                            End If
                        End If

                        ' For CYDATRA files LIN numbering restarts with every batch instead of
                        ' running through the whole message.
                        If oBabelFile.Special = "CYDATRA" Then
                            ' Reset before the batch's payments, so the first LIN written for the
                            ' batch starts a new numbering.
                            lLINCounter = 0
                        End If

                        ' Write all payments for the entire batch
                        For Each oPayment In oBatch.Payments

                            ' The SWIFT lookup runs only when the debit account changes.
                            ' sOldAccount survives across batches and files, so later payments on
                            ' the same account reuse sSWIFTAddr from the last lookup. With the
                            ' profile not in use or validation off, no lookup happens and
                            ' sSWIFTAddr keeps whatever it held, empty at the start.
                            If sOldAccount <> Trim(oPayment.I_Account) Then
                                ' hit new Account, get Swift
                                If oBabelFile.VB_ProfileInUse And bRaiseValidationError Then
                                    bAccountFound = bb_utils.FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, iFilesetupOut, sSWIFTAddr, False, "", "")
                                End If
                                ' Stored whether or not a lookup ran. The next payment on the same
                                ' account therefore skips the test above and reuses sSWIFTAddr.
                                sOldAccount = Trim(oPayment.I_Account)
                            End If

                            If bRaiseValidationError Then
                                ' The country is derived only when empty. A payment that arrives
                                ' with a country keeps it and keeps the PayType it already has.
                                If vb_Utils.EmptyString(oPayment.I_CountryCode) Then
                                    If Not vb_Utils.EmptyString(oPayment.BANK_I_SWIFTCode) Then
                                        ' Characters 5 and 6 of a BIC hold the country code, e.g.
                                        ' "ABCDFIHH" gives "FI". On this path PayType is left as
                                        ' it is; it is recomputed only when the country comes from
                                        ' the looked-up address.
                                        oPayment.I_CountryCode = Mid(oPayment.BANK_I_SWIFTCode, 5, 2)
                                    Else
                                        ' With neither a country nor a BIC on the payment,
                                        ' characters 5 and 6 of the looked-up address give the
                                        ' country. If that address is empty too, Mid returns an
                                        ' empty string and the country stays empty. The BIC copied
                                        ' below is then empty as well, so bCheckSWIFT becomes True
                                        ' and the payment takes the first branch.
                                        oPayment.I_CountryCode = Mid(sSWIFTAddr, 5, 2)
                                        ' PayType is recomputed from the two country codes:
                                        ' different gives "I", equal gives "D". For example,
                                        ' E_CountryCode "DE" with a derived "DK" makes the payment
                                        ' international.
                                        If oPayment.E_CountryCode <> oPayment.I_CountryCode Then
                                            oPayment.PayType = "I"
                                        Else
                                            oPayment.PayType = "D"
                                        End If
                                    End If
                                End If

                                ' The looked-up address replaces the payment's own BIC, even when
                                ' that BIC supplied the country above. It also decides the
                                ' bCheckSWIFT route below.
                                oPayment.BANK_I_SWIFTCode = sSWIFTAddr
                                If sSpecial <> "VISMA_FOKUS" Then
                                    lSEQCounter = 0 ' must start a new on each payment
                                End If
                                ' A debit bank whose BIC does not begin with DABA takes the
                                ' bCheckSWIFT route: MTA payment codes, a 140-character text limit
                                ' and AFS/EKS dates.
                                If Left(oPayment.BANK_I_SWIFTCode, 4) <> "DABA" Then
                                    bCheckSWIFT = True
                                Else
                                    bCheckSWIFT = False
                                End If
                            Else
                                ' Without validation the SWIFT route is never taken. VISMA_FOKUS
                                ' payments are then always treated as Norwegian, which sends them
                                ' to the Else branch below.
                                bCheckSWIFT = False
                                If sSpecial = "VISMA_FOKUS" Then
                                    oPayment.I_CountryCode = "NO"
                                End If
                            End If

                            ' And binds tighter than Or, so this reads (country FI and type I) or
                            ' bCheckSWIFT. Finnish international payments take this branch, and so
                            ' does every payment whose debit bank BIC does not begin with DABA.
                            ' All others go to the Else branch, which is the only one whose
                            ' country tables accept NO; a Norwegian payment enters here only on
                            ' the bCheckSWIFT route.
                            If oPayment.I_CountryCode = "FI" And oPayment.PayType = "I" Or bCheckSWIFT Then

                                ' Only this branch moves holiday dates. The new date is worked out
                                ' from Now, not from the original payment date.
                                If vb_Utils.IsHoliday(vb_Utils.StringToDate(oPayment.DATE_Payment), "XX", True) Then
                                    oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Now, "XX", 1))
                                End If

                                iNumberOfPayments = 0
                                iNumberOfPaymentsWrittenInThisFile = 0
                                dAmount = 0

                                ' Names and addresses are cleaned before any NAD is written. The
                                ' permitted set keeps ' + : and ?, which the UNA above declares as
                                ' service characters, so the NAD+PE lines also pass the name
                                ' through CheckForSeperators.
                                oPayment.E_Name = bb_utils.CheckForValidCharacters(oPayment.E_Name, True, True, False, True, " /-?:().,'+", False, "", False)
                                oPayment.E_Adr1 = bb_utils.CheckForValidCharacters(oPayment.E_Adr1, True, True, False, True, " /-?:().,'+", False, "", False)
                                oPayment.E_Adr2 = bb_utils.CheckForValidCharacters(oPayment.E_Adr2, True, True, False, True, " /-?:().,'+", False, "", False)
                                oPayment.E_Adr3 = bb_utils.CheckForValidCharacters(oPayment.E_Adr3, True, True, False, True, " /-?:().,'+", False, "", False)
                                oPayment.E_City = bb_utils.CheckForValidCharacters(oPayment.E_City, True, True, False, True, " /-?:().,'+", False, "", False)
                                oPayment.BANK_Name = bb_utils.CheckForValidCharacters(oPayment.BANK_Name, True, True, False, True, " /-?:().,'+", False, "", False)
                                oPayment.BANK_Adr1 = bb_utils.CheckForValidCharacters(oPayment.BANK_Adr1, True, True, False, True, " /-?:().,'+", False, "", False)
                                oPayment.BANK_Adr2 = bb_utils.CheckForValidCharacters(oPayment.BANK_Adr2, True, True, False, True, " /-?:().,'+", False, "", False)
                                oPayment.BANK_Adr3 = bb_utils.CheckForValidCharacters(oPayment.BANK_Adr3, True, True, False, True, " /-?:().,'+", False, "", False)

                                ' Maximum remittance text length per route. DK and SE reject
                                ' international payments with 15124 and 15125, and any other
                                ' country raises 15126.
                                If bCheckSWIFT Then
                                    lTextLength = 140
                                Else
                                    Select Case oPayment.I_CountryCode
                                        Case "DE"
                                            If oPayment.PayType = "I" Then
                                                lTextLength = 140
                                            Else
                                                lTextLength = 162
                                            End If
                                        Case "DK"
                                            If oPayment.PayType = "I" Then
                                                ' Raised before any segment of this payment is
                                                ' written. Payments already written stay in the file
                                                ' until the handler closes it.
                                                Err.Raise(15124, "CreateEDIFile", lrs_VB.LRS(15124, Nothing, Nothing, Nothing))
                                            Else
                                                lTextLength = 1435
                                            End If
                                        Case "FI"
                                            If oPayment.PayType = "I" Then
                                                lTextLength = 140
                                            Else
                                                lTextLength = 420
                                            End If
                                        ' GB domestic sets nothing, so lTextLength keeps the
                                        ' previous payment's value. The 140 default below applies
                                        ' only when no earlier payment has set it.
                                        Case "GB"
                                            If oPayment.PayType = "I" Then
                                                lTextLength = 140
                                            End If
                                        Case "SE"
                                            If oPayment.PayType = "I" Then
                                                Err.Raise(15125, "CreateEDIFile", lrs_VB.LRS(15125, Nothing, Nothing, Nothing))
                                            Else
                                                lTextLength = 1050
                                            End If
                                        Case Else
                                            ' The country code is passed into the message, so an
                                            ' empty country is reported as an empty value.
                                            Err.Raise(15126, "CreateEDIFile", lrs_VB.LRS(15126, oPayment.I_CountryCode, Nothing, Nothing))
                                    End Select
                                End If

                                ' set default value if length is = 0
                                If lTextLength = 0 Then
                                    lTextLength = 140
                                End If

                                ' Outside VISMA_FOKUS every payment opens its own LIN and SEQ
                                ' numbering restarts per payment. Under VISMA_FOKUS it restarts
                                ' only when a batch opens its LIN.
                                If sSpecial <> "VISMA_FOKUS" Then
                                    lSEQCounter = 0
                                End If

                                ' Under VISMA_FOKUS one LIN is written per batch, from the first
                                ' payment that reaches this point. Its date, references, charges
                                ' and currency apply to the whole batch, and its MOA carries the
                                ' batch total. Each payment then adds only its SEQ group.
                                If sSpecial = "VISMA_FOKUS" Then
                                    If bAssignmentVismaFokus Then

                                        ' Under VISMA_FOKUS SEQ numbering restarts only here, with
                                        ' the batch's LIN. Outside VISMA_FOKUS it restarted for
                                        ' every payment just above.
                                        lSEQCounter = 0
                                        bAssignmentVismaFokus = False

                                        ' The batch's single LIN is filled from this payment's
                                        ' date, references, type, charges and currencies. A later
                                        ' payment in the batch with another date, currency or
                                        ' country writes only its SEQ part under it.
                                        WriteLINSegment()
                                        If bCheckSWIFT Then
                                            ' The DTM qualifier depends on route and country: AFS
                                            ' on the SWIFT route and for GB, 203 for all others.
                                            ' The last argument is True only for the SWIFT route,
                                            ' GB and FI. Format code 102 is the EDIFACT date
                                            ' format CCYYMMDD.
                                            WriteDTMSegment("AFS", oPayment.DATE_Payment, "102", True)
                                        Else
                                            Select Case oPayment.I_CountryCode
                                                Case "GB"
                                                    WriteDTMSegment("AFS", oPayment.DATE_Payment, "102", True)
                                                Case "FI"
                                                    WriteDTMSegment("203", oPayment.DATE_Payment, "102", True)
                                                Case Else
                                                    ' This fixed date value is read as "no date given"
                                                    ' and today is sent instead; only this VISMA path
                                                    ' checks it.
                                                    If oPayment.DATE_Payment = "19900101" Then
                                                        WriteDTMSegment("203", vb_Utils.DateToString(Now), "102", False)
                                                    Else
                                                        If oPayment.PayType = "I" Then
                                                            WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                                        Else
                                                            WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                                        End If
                                                    End If
                                            End Select
                                        End If

                                        ' Reference line for our own reference
                                        If Len(oPayment.REF_Own) > 0 Then
                                            ' REF_Own passes the same character filter as the
                                            ' names before it goes out as RFF CR2, cut to 35
                                            ' characters. An empty reference writes no CR2.
                                            WriteRFFSegment("CR2", bb_utils.CheckForValidCharacters(oPayment.REF_Own, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                        End If

                                        ' The AXX reference is cut to 10 characters for German
                                        ' domestic payments and 16 for all others. The payee name
                                        ' stands in when no internal statement text exists.
                                        If oPayment.PayType = "D" And oPayment.I_CountryCode = "DE" Then
                                            If Len(oPayment.Text_I_Statement) > 0 Then
                                                WriteRFFSegment("AXX", bb_utils.CheckForValidCharacters(oPayment.Text_I_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 10)
                                            Else
                                                If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                    WriteRFFSegment("AXX", bb_utils.CheckForValidCharacters(oPayment.E_Name, True, True, False, True, " /-?:().,'+", False, "", False), 10)
                                                End If
                                            End If
                                        Else
                                            If Len(oPayment.Text_I_Statement) > 0 Then
                                                WriteRFFSegment("AXX", bb_utils.CheckForValidCharacters(oPayment.Text_I_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 16)
                                            Else
                                                If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                    WriteRFFSegment("AXX", bb_utils.CheckForValidCharacters(oPayment.E_Name, True, True, False, True, " /-?:().,'+", False, "", False), 16)
                                                End If
                                            End If
                                        End If

                                        ' BUS is written from the PayType alone. Country and route
                                        ' do not change it on this path, unlike the else branch
                                        ' below, where type S gets a fixed BUS.
                                        WriteBUSSegment(oPayment.PayType, "", "")

                                        ' Charges (FCA) are sent for every international payment
                                        ' and, among domestic ones, only for German.
                                        If oPayment.PayType = "I" Then
                                            WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                        Else
                                            If oPayment.I_CountryCode = "DE" Then
                                                WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                            End If
                                        End If

                                        ' Under VISMA_FOKUS the amount is the batch total, in the
                                        ' first payment's invoice currency. CUX follows only when
                                        ' that payment's invoice and transfer currencies differ.
                                        If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                            WriteMOASegment("9", oBatch.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                        Else
                                            WriteMOASegment("9", oBatch.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                            ' Always convert inhouse currency to transfercurrency
                                            WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, "")
                                        End If

                                        ' At most one of these references is written, in this
                                        ' order: agreed rate with the dealer name, forward
                                        ' contract number, or, for an international payment with
                                        ' neither, qualifier 3 with empty text.
                                        If oPayment.ERA_ExchRateAgreed <> 0 And Not vb_Utils.EmptyString(oPayment.ERA_DealMadeWith) Then
                                            WriteRFFSegment("1", oPayment.ERA_DealMadeWith, 35)
                                        ElseIf oPayment.FRW_ForwardContractRate <> 0 And Not vb_Utils.EmptyString(oPayment.FRW_ForwardContractNo) Then
                                            WriteRFFSegment("FX", oPayment.FRW_ForwardContractNo, 35)
                                        ElseIf oPayment.PayType = "I" Then
                                            WriteRFFSegment("3", "", 35)
                                        End If

                                        ' The sixth FII argument is True only for Finnish EUR
                                        ' payments outside the SWIFT route.
                                        If oPayment.I_CountryCode = "FI" And oPayment.MON_TransferCurrency = "EUR" And bCheckSWIFT = False Then
                                            WriteFIISegment(1, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)
                                        Else
                                            WriteFIISegment(1, True, oPayment.I_CountryCode, False, False, False, "", BabelFiles.Bank.No_Bank_Specified)
                                        End If

                                        ' Notification parties are not accepted. The error aborts
                                        ' the whole export after part of this payment is already
                                        ' written, and the handler closes the file.
                                        If oPayment.NOTI_NotificationParty <> 0 Then
                                            Err.Raise(15127, "CreateEDIFile", lrs_VB.LRS(15127, Nothing, Nothing, Nothing))
                                        End If

                                    End If

                                Else
                                    ' Outside VISMA_FOKUS every payment writes its own LIN part
                                    ' here, with its own amount instead of a batch total, so each
                                    ' SEQ below has exactly one payment under its LIN.
                                    WriteLINSegment()
                                    If bCheckSWIFT Then
                                        ' Same date choice as in the VISMA_FOKUS block: AFS for
                                        ' the SWIFT route and GB, 203 otherwise, with the True
                                        ' flag for SWIFT, GB and FI.
                                        WriteDTMSegment("AFS", oPayment.DATE_Payment, "102", True)
                                    Else
                                        Select Case oPayment.I_CountryCode
                                            Case "GB"
                                                WriteDTMSegment("AFS", oPayment.DATE_Payment, "102", True)
                                            Case "FI"
                                                WriteDTMSegment("203", oPayment.DATE_Payment, "102", True)
                                            Case Else
                                                If oPayment.PayType = "I" Then
                                                    WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                                Else
                                                    WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                                End If
                                        End Select
                                    End If

                                    ' Reference line for our own reference
                                    If Len(oPayment.REF_Own) > 0 Then
                                        WriteRFFSegment("CR2", bb_utils.CheckForValidCharacters(oPayment.REF_Own, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                    End If

                                    If oPayment.PayType = "D" And oPayment.I_CountryCode = "DE" Then
                                        If Len(oPayment.Text_I_Statement) > 0 Then
                                            WriteRFFSegment("AXX", bb_utils.CheckForValidCharacters(oPayment.Text_I_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 10)
                                        Else
                                            If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                WriteRFFSegment("AXX", bb_utils.CheckForValidCharacters(oPayment.E_Name, True, True, False, True, " /-?:().,'+", False, "", False), 10)
                                            End If
                                        End If
                                    Else
                                        If Len(oPayment.Text_I_Statement) > 0 Then
                                            WriteRFFSegment("AXX", bb_utils.CheckForValidCharacters(oPayment.Text_I_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 16)
                                        Else
                                            If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                WriteRFFSegment("AXX", bb_utils.CheckForValidCharacters(oPayment.E_Name, True, True, False, True, " /-?:().,'+", False, "", False), 16)
                                            End If
                                        End If
                                    End If

                                    WriteBUSSegment(oPayment.PayType, "", "")

                                    If oPayment.PayType = "I" Then
                                        WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                    Else
                                        If oPayment.I_CountryCode = "DE" Then
                                            WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                        End If
                                    End If

                                    ' In this branch the LIN amount keeps qualifier 9 even when
                                    ' the currencies differ; only the CUX segment marks the
                                    ' conversion. The SEQ amount below switches to 57 in that
                                    ' case.
                                    If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                        WriteMOASegment("9", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                    Else
                                        WriteMOASegment("9", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                        ' Always convert inhouse currency to transfercurrency
                                        WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, "")
                                    End If

                                    ' At most one of the three references is written. The agreed
                                    ' rate is tested first, so a payment with both an agreed rate
                                    ' and a forward contract sends only the dealer name.
                                    If oPayment.ERA_ExchRateAgreed <> 0 And Not vb_Utils.EmptyString(oPayment.ERA_DealMadeWith) Then
                                        WriteRFFSegment("1", oPayment.ERA_DealMadeWith, 35)
                                    ElseIf oPayment.FRW_ForwardContractRate <> 0 And Not vb_Utils.EmptyString(oPayment.FRW_ForwardContractNo) Then
                                        WriteRFFSegment("FX", oPayment.FRW_ForwardContractNo, 35)
                                    ElseIf oPayment.PayType = "I" Then
                                        WriteRFFSegment("3", "", 35)
                                    End If

                                    ' The LIN part always writes an FII with 1 as its first
                                    ' argument. The SEQ routes below write another with 0, so most
                                    ' payments carry two FII segments.
                                    If oPayment.I_CountryCode = "FI" And oPayment.MON_TransferCurrency = "EUR" And bCheckSWIFT = False Then
                                        WriteFIISegment(1, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)
                                    Else
                                        WriteFIISegment(1, True, oPayment.I_CountryCode, False, False, False, "", BabelFiles.Bank.No_Bank_Specified)
                                    End If

                                    If oPayment.NOTI_NotificationParty <> 0 Then
                                        Err.Raise(15127, "CreateEDIFile", lrs_VB.LRS(15127, Nothing, Nothing, Nothing))
                                    End If
                                End If

                                ' Collect invoice data
                                sFreetext = ""
                                sBBSPayments = ""
                                ' Only free texts with qualifier "1" are collected, each followed
                                ' by one space. "INV 1" and "INV 2" give "INV 1 INV 2 ", which is
                                ' then cut to lTextLength and right-trimmed; the cut may fall
                                ' inside a word.
                                For Each oInvoice In oPayment.Invoices
                                    ' Texts are read in invoice order and, within an invoice, in
                                    ' free-text order. Texts with any other qualifier are skipped
                                    ' entirely, even when they are the only ones.
                                    For Each oFreeText In oInvoice.Freetexts
                                        If oFreeText.Qualifier = "1" Then
                                            sFreetext = sFreetext & RTrim(oFreeText.Text) & " "
                                        End If
                                    Next oFreeText
                                Next oInvoice

                                ' For CYDATRA an overlong text is replaced by a fixed note
                                ' instead of being cut. The test runs on the untrimmed text,
                                ' trailing space included. With a 140 limit, 140 characters of
                                ' text plus the trailing space make 141 and trigger the note.
                                If oBabelFile.Special = "CYDATRA" Then
                                    If Len(sFreetext) > lTextLength Then
                                        sFreetext = "SEE SEPERATE LETTER."
                                    End If
                                End If

                                sFreetext = RTrim(Left(sFreetext, lTextLength))
                                ' Only the first invoice's REF_Own is sent as CR3; references on
                                ' further invoices are not written.
                                If oPayment.Invoices.Count > 0 Then
                                    sBBSPayments = oPayment.Invoices.Item(1).REF_Own ' May contain OCR-reference
                                End If

                                ' The SEQ part opens here for every payment that reaches this
                                ' branch. Under VISMA_FOKUS this is the only group that later
                                ' payments of a batch add under the batch's LIN.
                                WriteSEQSegment()
                                ' The SEQ amount uses qualifier 9 when invoice and transfer
                                ' currency match, 57 otherwise.
                                If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                    WriteMOASegment("9", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                Else
                                    WriteMOASegment("57", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                End If

                                ' SWIFT route: DTM EKS, an optional RFF CR from the payee
                                ' statement text, an optional RFF CR3 from the first invoice's
                                ' reference, then a PAI whose MTA code depends on type and flags.
                                If bCheckSWIFT Then
                                    WriteDTMSegment("EKS", oPayment.DATE_Payment, "102", True)

                                    ' Trim is used only for the emptiness test. The text itself
                                    ' goes to the filter untrimmed and is cut to 35 characters.
                                    If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                        WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(oPayment.Text_E_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                    End If

                                    ' CR3 carries the first invoice's REF_Own after the character
                                    ' filter. It is skipped when that reference is empty or the
                                    ' payment has no invoices.
                                    If Not vb_Utils.EmptyString(sBBSPayments) Then
                                        WriteRFFSegment("CR3", bb_utils.CheckForValidCharacters(sBBSPayments, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                    End If
                                    If oPayment.PayType = "I" Then

                                        ' Payment-method order: own-account transfer, then cheque,
                                        ' then priority, then normal. A cheque flagged as priority
                                        ' is still sent as a cheque.
                                        If oPayment.ToOwnAccount Then
                                            WriteSegment("PAI+::MTA:::SUI", False)
                                        ElseIf oPayment.Cheque <> 0 Then
                                            WriteSegment("PAI+::MTA:::SUC", False)
                                        ElseIf oPayment.Priority Then
                                            WriteSegment("PAI+::MTA:::SUU", False)
                                        Else
                                            WriteSegment("PAI+::MTA:::SUE", False)
                                        End If

                                        ' In this branch the fourth FII argument is True only on
                                        ' the SWIFT route; the country routes below pass False.
                                        WriteFIISegment(0, True, oPayment.I_CountryCode, True, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                        ' Creditor
                                        WriteNADSegment(True, True, "", False, False)

                                        ' Routes with a free-text block write the same three
                                        ' segments in this order: PRC+11, FTX PMD with the text,
                                        ' and GIS+37. Here the FTX goes out even when the
                                        ' collected text is empty.
                                        WriteSegment("PRC+11", False)

                                        ' The character filter runs on the text already cut to
                                        ' lTextLength. The cut and the CYDATRA length test
                                        ' therefore both see the unfiltered text.
                                        WriteFTXSegment("PMD", bb_utils.CheckForValidCharacters(sFreetext, True, True, False, True, " /-?:().,'+", False, "", False), Nothing, 70)

                                        WriteSegment("GIS+37", False)

                                    Else
                                        ' Domestic payments on the SWIFT route use SI codes
                                        ' instead of SU. Type S gets SIS, there is no cheque code,
                                        ' and no free-text block follows the name.
                                        If oPayment.ToOwnAccount Then
                                            WriteSegment("PAI+::MTA:::SII", False)
                                        ElseIf oPayment.PayType = "S" Then
                                            WriteSegment("PAI+::MTA:::SIS", False)
                                        ElseIf oPayment.Priority Then
                                            WriteSegment("PAI+::MTA:::SIU", False)
                                        Else
                                            WriteSegment("PAI+::MTA:::SIE", False)
                                        End If

                                        ' The payee bank FII uses the same arguments as on the
                                        ' international SWIFT route, with 0 as the first argument.
                                        WriteFIISegment(0, True, oPayment.I_CountryCode, True, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                        ' Creditor
                                        If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                            WriteSegment("NAD+PE+++" & Trim(CheckForSeperators(bb_utils.CheckForValidCharacters(oPayment.E_Name, True, True, False, True, " /-?:().,'+", False, "", False))), False)
                                        End If
                                    End If

                                Else

                                    ' Non-SWIFT routes by debit country. Each case writes its own
                                    ' PAI code, NAD variant and reference lengths. A country
                                    ' outside DE, DK, FI, GB and SE raises error number 1 with
                                    ' message 15126.
                                    Select Case oPayment.I_CountryCode
                                        Case "DE"

                                            If oPayment.PayType = "I" Then
                                                ' German international payments date the SEQ with
                                                ' EKS and the False flag; GB and the SWIFT route
                                                ' pass True.
                                                WriteDTMSegment("EKS", oPayment.DATE_Payment, "102", False)

                                                If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                    WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(oPayment.Text_E_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                End If

                                                If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                    WriteRFFSegment("CR3", bb_utils.CheckForValidCharacters(sBBSPayments, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                End If
                                                If oPayment.Priority Then
                                                    WriteSegment("PAI+::MTA:::SUU", False)
                                                Else
                                                    WriteSegment("PAI+::MTA:::SUE", False)
                                                End If

                                                ' For German international payments FCA is written
                                                ' twice: once in the LIN part, which sends it for
                                                ' every international payment, and once here in the
                                                ' SEQ part.
                                                WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "BE", False, False)

                                                WriteSegment("PRC+11", False)

                                                WriteFTXSegment("PMD", bb_utils.CheckForValidCharacters(sFreetext, True, True, False, True, " /-?:().,'+", False, "", False), Nothing, 70)

                                                WriteSegment("GIS+37", False)

                                            Else
                                                If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                    WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(oPayment.Text_E_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                End If

                                                If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                    WriteRFFSegment("CR3", bb_utils.CheckForValidCharacters(sBBSPayments, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                End If
                                                ' German domestic payments use PAI DEO without a
                                                ' second code and a NAD with PE and the fourth
                                                ' argument True. No FCA is written in the SEQ part.
                                                WriteSegment("PAI+::DEO", False)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "PE", True, False)

                                                WriteSegment("PRC+11", False)

                                                WriteFTXSegment("PMD", bb_utils.CheckForValidCharacters(sFreetext, True, True, False, True, " /-?:().,'+", False, "", False), Nothing, 70)

                                                WriteSegment("GIS+37", False)

                                            End If

                                        Case "DK"
                                            If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                ' For Danish payments the statement text is cut to
                                                ' 20 characters as RFF CR, against 35 on the other
                                                ' routes.
                                                WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(oPayment.Text_E_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 20)
                                            End If

                                            If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                WriteRFFSegment("CR3", bb_utils.CheckForValidCharacters(sBBSPayments, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                            End If
                                            If oPayment.PayType = "I" Then
                                                Err.Raise(15124, "CreateEDIFile", lrs_VB.LRS(15124, Nothing, Nothing, Nothing))
                                            Else
                                                ' Danish domestic payments write no NAD segment at
                                                ' all. The free-text block follows the bank FII
                                                ' directly.
                                                WriteSegment("PAI+::IBB:::UUA", False)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                WriteSegment("PRC+11", False)

                                                WriteFTXSegment("PMD", bb_utils.CheckForValidCharacters(sFreetext, True, True, False, True, " /-?:().,'+", False, "", False), Nothing, 70)

                                                WriteSegment("GIS+37", False)
                                            End If

                                        Case "FI"
                                            If oPayment.PayType = "I" Then
                                                If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                    WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(oPayment.Text_E_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                End If

                                                If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                    WriteRFFSegment("CR3", bb_utils.CheckForValidCharacters(sBBSPayments, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                End If
                                                ' Priority chooses between EXP and ALO. The cheque
                                                ' and own-account flags are not tested on this
                                                ' route.
                                                If oPayment.Priority Then
                                                    WriteSegment("PAI+::UBB:::EXP", False)
                                                Else
                                                    WriteSegment("PAI+::UBB:::ALO", False)
                                                End If

                                                WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "BE", False, False)

                                                WriteSegment("PRC+11", False)

                                                WriteFTXSegment("PMD", bb_utils.CheckForValidCharacters(sFreetext, True, True, False, True, " /-?:().,'+", False, "", False), Nothing, 70)

                                                WriteSegment("GIS+37", False)
                                            Else

                                                If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                    WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(oPayment.Text_E_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                End If

                                                If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                    WriteRFFSegment("CR3", bb_utils.CheckForValidCharacters(sBBSPayments, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                End If

                                                ' Finnish domestic payments use FLK/FKM and, like
                                                ' German domestic ones, a NAD with PE and the fourth
                                                ' argument True.
                                                WriteSegment("PAI+::FLK:::FKM", False)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "PE", True, False)

                                                WriteSegment("PRC+11", False)
                                                WriteFTXSegment("PMD", bb_utils.CheckForValidCharacters(sFreetext, True, True, False, True, " /-?:().,'+", False, "", False), Nothing, 70)

                                                WriteSegment("GIS+37", False)

                                            End If
                                        Case "GB"
                                            ' GB writes DTM EKS for both payment types, before the
                                            ' references.
                                            WriteDTMSegment("EKS", oPayment.DATE_Payment, "102", True)

                                            If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(oPayment.Text_E_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                            End If

                                            If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                WriteRFFSegment("CR3", bb_utils.CheckForValidCharacters(sBBSPayments, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                            End If
                                            If oPayment.PayType = "I" Then
                                                ' GB international payments use a NAD whose second
                                                ' argument is False, where the other routes pass
                                                ' True.
                                                WriteSegment("PAI+::UBB:::SUE", False)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, False, "", False, False)

                                                WriteSegment("PRC+11", False)
                                                WriteFTXSegment("PMD", bb_utils.CheckForValidCharacters(sFreetext, True, True, False, True, " /-?:().,'+", False, "", False), Nothing, 70)

                                                WriteSegment("GIS+37", False)
                                            Else
                                                ' GB domestic payments send only the payee name as
                                                ' NAD PE, and no free-text block.
                                                WriteSegment("PAI+::UBB:::SIE", False)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                    WriteSegment("NAD+PE+++" & Trim(CheckForSeperators(bb_utils.CheckForValidCharacters(oPayment.E_Name, True, True, False, True, " /-?:().,'+", False, "", False))), False)
                                                End If
                                            End If

                                        Case "SE"
                                            If oPayment.PayType = "I" Then
                                                Err.Raise(15125, "CreateEDIFile", lrs_VB.LRS(15125, Nothing, Nothing, Nothing))
                                            Else
                                                ' The length test uses the account as given, dashes
                                                ' included. "1234-5678" has 9 characters and takes
                                                ' the SLK/SKU route with CR cut to 25, even though
                                                ' only 8 digits remain after the dashes are removed
                                                ' below.
                                                If Len(oPayment.E_Account) > 8 Then
                                                    If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                        WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(oPayment.Text_E_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 25)
                                                    End If

                                                    If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                        WriteRFFSegment("CR3", bb_utils.CheckForValidCharacters(sBBSPayments, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                    End If
                                                    ' The SE code pair is picked by the raw account
                                                    ' length only. The statement reference length
                                                    ' changes with it: 25 here, 35 on the SLG route.
                                                    WriteSegment("PAI+::SLK:::SKU", False)
                                                Else
                                                    If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                        WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(oPayment.Text_E_Statement, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                    End If

                                                    If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                        WriteRFFSegment("CR3", bb_utils.CheckForValidCharacters(sBBSPayments, True, True, False, True, " /-?:().,'+", False, "", False), 35)
                                                    End If
                                                    WriteSegment("PAI+::SLG:::SGU", False)
                                                End If

                                                ' Dashes are removed on the payment object itself,
                                                ' after the payment code is chosen and before
                                                ' WriteFIISegment is called.
                                                oPayment.E_Account = Replace(oPayment.E_Account, "-", "")

                                                ' By this point E_Account holds the account without
                                                ' dashes, and that change stays on the payment after
                                                ' the export.
                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "", False, False)
                                                WriteSegment("PRC+11", False)
                                                WriteFTXSegment("PMD", bb_utils.CheckForValidCharacters(sFreetext, True, True, False, True, " /-?:().,'+", False, "", False), Nothing, 70)

                                                WriteSegment("GIS+37", False)

                                            End If

                                        Case Else
                                            ' Error number 1 is raised here, carrying message
                                            ' 15126 with the country code.
                                            Err.Raise(1, "CreateEDIFile", lrs_VB.LRS(15126, oPayment.I_CountryCode, Nothing, Nothing))

                                    End Select

                                End If

                                iNumberOfPaymentsWrittenInThisFile = iNumberOfPaymentsWrittenInThisFile + 1

                            Else
                                If sSpecial = "VISMA_FOKUS" Then
                                    If bAssignmentVismaFokus Then
                                        ' Cleared before the LIN is written, so only this payment
                                        ' writes the batch's LIN, even if a later segment call
                                        ' raises.
                                        bAssignmentVismaFokus = False
                                        lSEQCounter = 0
                                        ' Same VISMA_FOKUS LIN block as in the first branch, but
                                        ' the reference choice, BUS and amount qualifier differ,
                                        ' as the comments below note.
                                        WriteLINSegment()
                                        If bCheckSWIFT Then
                                            WriteDTMSegment("AFS", oPayment.DATE_Payment, "102", True)
                                        Else
                                            Select Case oPayment.I_CountryCode
                                                Case "GB"
                                                    WriteDTMSegment("AFS", oPayment.DATE_Payment, "102", True)
                                                Case "FI"
                                                    WriteDTMSegment("203", oPayment.DATE_Payment, "102", True)
                                                Case Else
                                                    If oPayment.PayType = "I" Then
                                                        WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                                    Else
                                                        WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                                    End If
                                            End Select
                                        End If

                                        ' Use BatchRef. If not, use PaymentRef
                                        If Len(oBatch.REF_Own) > 0 Then
                                            WriteRFFSegment("CR2", oBatch.REF_Own, 35)
                                        Else
                                            If Len(oPayment.REF_Own) > 0 Then
                                                WriteRFFSegment("CR2", oPayment.REF_Own, 35)
                                            End If
                                        End If

                                        ' In the LIN part of this branch references and names go
                                        ' out without the character filter, unlike the first
                                        ' branch. German domestic payments cut AXX to 10
                                        ' characters, all others to 16.
                                        If oPayment.PayType = "D" And oPayment.I_CountryCode = "DE" Then
                                            If Len(oPayment.Text_I_Statement) > 0 Then
                                                WriteRFFSegment("AXX", oPayment.Text_I_Statement, 10)
                                            Else
                                                If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                    WriteRFFSegment("AXX", oPayment.E_Name, 10)
                                                End If
                                            End If
                                        Else
                                            If Len(oPayment.Text_I_Statement) > 0 Then
                                                WriteRFFSegment("AXX", oPayment.Text_I_Statement, 16)
                                            Else
                                                ' Without validation, the payee name is not used as
                                                ' the AXX fallback.
                                                If bRaiseValidationError Then
                                                    If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                        WriteRFFSegment("AXX", oPayment.E_Name, 16)
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' Under VISMA_FOKUS a type S payment gets a fixed BUS
                                        ' segment instead of the one from WriteBUSSegment.
                                        If oPayment.PayType = "S" Then
                                            WriteSegment("BUS+1:FO1+DO", False)
                                        Else
                                            WriteBUSSegment(oPayment.PayType, "", "")
                                        End If

                                        ' FCA again covers every international payment and, among
                                        ' domestic ones, German payments only.
                                        If oPayment.PayType = "I" Then
                                            WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                        Else
                                            If oPayment.I_CountryCode = "DE" Then
                                                WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                            End If
                                        End If

                                        ' In this branch the LIN amount uses qualifier 57 when
                                        ' currencies differ; the branch above always sends 9.
                                        If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                            WriteMOASegment("9", oBatch.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                        Else
                                            WriteMOASegment("57", oBatch.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                            WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, "")
                                        End If

                                        ' Same single-reference choice as elsewhere: agreed rate
                                        ' with dealer name, else forward contract number, else
                                        ' qualifier 3 with empty text for international payments.
                                        If oPayment.ERA_ExchRateAgreed <> 0 And Not vb_Utils.EmptyString(oPayment.ERA_DealMadeWith) Then
                                            WriteRFFSegment("1", oPayment.ERA_DealMadeWith, 35)
                                        ElseIf oPayment.FRW_ForwardContractRate <> 0 And Not vb_Utils.EmptyString(oPayment.FRW_ForwardContractNo) Then
                                            WriteRFFSegment("FX", oPayment.FRW_ForwardContractNo, 35)
                                        ElseIf oPayment.PayType = "I" Then
                                            WriteRFFSegment("3", "", 35)
                                        End If

                                        If oPayment.I_CountryCode = "FI" And oPayment.MON_TransferCurrency = "EUR" And bCheckSWIFT = False Then
                                            WriteFIISegment(1, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)
                                        Else
                                            WriteFIISegment(1, True, oPayment.I_CountryCode, False, False, False, "", BabelFiles.Bank.No_Bank_Specified)
                                        End If

                                        If oPayment.NOTI_NotificationParty <> 0 Then
                                            Err.Raise(15127, "CreateEDIFile", lrs_VB.LRS(15127, Nothing, Nothing, Nothing))
                                        End If
                                    End If

                                Else
                                    ' Outside VISMA_FOKUS every payment in this branch opens its
                                    ' own LIN part with its own amount and references.
                                    WriteLINSegment()

                                    If bCheckSWIFT Then
                                        WriteDTMSegment("AFS", oPayment.DATE_Payment, "102", True)
                                    Else
                                        Select Case oPayment.I_CountryCode
                                            Case "GB"
                                                WriteDTMSegment("AFS", oPayment.DATE_Payment, "102", True)
                                            Case "FI"
                                                WriteDTMSegment("203", oPayment.DATE_Payment, "102", True)
                                            Case Else
                                                If oPayment.PayType = "I" Then
                                                    WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                                Else
                                                    WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                                End If
                                        End Select
                                    End If

                                    ' Use BatchRef. If not, use PaymentRef
                                    If Len(oBatch.REF_Own) > 0 Then
                                        WriteRFFSegment("CR2", oBatch.REF_Own, 35)
                                    Else
                                        If Len(oPayment.REF_Own) > 0 Then
                                            WriteRFFSegment("CR2", oPayment.REF_Own, 35)
                                        End If
                                    End If

                                    If oPayment.PayType = "D" And oPayment.I_CountryCode = "DE" Then
                                        If Len(oPayment.Text_I_Statement) > 0 Then
                                            WriteRFFSegment("AXX", oPayment.Text_I_Statement, 10)
                                        Else
                                            If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                WriteRFFSegment("AXX", oPayment.E_Name, 10)
                                            End If
                                        End If
                                    Else
                                        If Len(oPayment.Text_I_Statement) > 0 Then
                                            WriteRFFSegment("AXX", oPayment.Text_I_Statement, 16)
                                        Else
                                            If bRaiseValidationError Then
                                                If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                    WriteRFFSegment("AXX", oPayment.E_Name, 16)
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' Type S payments get the ordinary BUS here; only the
                                    ' VISMA_FOKUS block above replaces it with the fixed segment.
                                    WriteBUSSegment(oPayment.PayType, "", "")

                                    If oPayment.PayType = "I" Then
                                        WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                    Else
                                        If oPayment.I_CountryCode = "DE" Then
                                            WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                        End If
                                    End If

                                    ' Unlike the first branch, the LIN amount here uses qualifier
                                    ' 57 when the currencies differ, matching the SEQ amount.
                                    If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                        WriteMOASegment("9", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                    Else
                                        WriteMOASegment("57", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                        WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, "")
                                    End If

                                    If oPayment.ERA_ExchRateAgreed <> 0 And Not vb_Utils.EmptyString(oPayment.ERA_DealMadeWith) Then
                                        WriteRFFSegment("1", oPayment.ERA_DealMadeWith, 35)
                                    ElseIf oPayment.FRW_ForwardContractRate <> 0 And Not vb_Utils.EmptyString(oPayment.FRW_ForwardContractNo) Then
                                        WriteRFFSegment("FX", oPayment.FRW_ForwardContractNo, 35)
                                    ElseIf oPayment.PayType = "I" Then
                                        WriteRFFSegment("3", "", 35)
                                    End If

                                    If oPayment.I_CountryCode = "FI" And oPayment.MON_TransferCurrency = "EUR" And bCheckSWIFT = False Then
                                        WriteFIISegment(1, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)
                                    Else
                                        WriteFIISegment(1, True, oPayment.I_CountryCode, False, False, False, "", BabelFiles.Bank.No_Bank_Specified)
                                    End If

                                    If oPayment.NOTI_NotificationParty <> 0 Then
                                        Err.Raise(15127, "CreateEDIFile", lrs_VB.LRS(15127, Nothing, Nothing, Nothing))
                                    End If

                                End If

                                ' Here the text length is decided after the LIN part is already
                                ' written, so an unsupported country raises 15126 with those
                                ' segments in the file. NO is accepted in this table: 140 for
                                ' international, 1470 for domestic.
                                If bCheckSWIFT Then
                                    lTextLength = 140
                                Else
                                    ' The entries match the first branch's table, with NO added. A
                                    ' GB domestic payment again sets nothing and keeps the earlier
                                    ' value.
                                    Select Case oPayment.I_CountryCode
                                        Case "DE"
                                            If oPayment.PayType = "I" Then
                                                lTextLength = 140
                                            Else
                                                lTextLength = 162
                                            End If
                                        Case "DK"
                                            If oPayment.PayType = "I" Then
                                                Err.Raise(15124, "CreateEDIFile", lrs_VB.LRS(15124, Nothing, Nothing, Nothing))
                                            Else
                                                lTextLength = 1435
                                            End If
                                        Case "FI"
                                            If oPayment.PayType = "I" Then
                                                lTextLength = 140
                                            Else
                                                lTextLength = 420
                                            End If
                                        Case "GB"
                                            If oPayment.PayType = "I" Then
                                                lTextLength = 140
                                            End If
                                        Case "SE"
                                            If oPayment.PayType = "I" Then
                                                Err.Raise(15125, "CreateEDIFile", lrs_VB.LRS(15125, Nothing, Nothing, Nothing))
                                            Else
                                                lTextLength = 1050
                                            End If
                                        Case "NO"
                                            If oPayment.PayType = "I" Then
                                                lTextLength = 140
                                            Else
                                                lTextLength = 1470
                                            End If
                                        Case Else
                                            Err.Raise(15126, "CreateEDIFile", lrs_VB.LRS(15126, oPayment.I_CountryCode, Nothing, Nothing))
                                    End Select
                                End If
                                If lTextLength = 0 Then
                                    lTextLength = 140
                                End If

                                iNumberOfPayments = 0
                                iNumberOfPaymentsWrittenInThisFile = 0
                                dAmount = 0

                                ' Collect invoice data
                                If oPayment.PayCode = "629" Then
                                    sFreetext = ""
                                    sBBSPayments = ""
                                    ' For PayCode 629 each invoice adds a label, its number and
                                    ' its amount, with a different label for a negative amount. An
                                    ' invoice without a number but with a KID adds "KID:", the KID
                                    ' and the amount. One with neither adds only its free texts.
                                    For Each oInvoice In oPayment.Invoices
                                        If Not vb_Utils.EmptyString(oInvoice.InvoiceNo) Then
                                            If oInvoice.MON_InvoiceAmount < 0 Then
                                                ' LRSCommon supplies the label text, one message
                                                ' number for a negative amount and another
                                                ' otherwise. The amount follows through
                                                ' ConvertFromAmountToString, and each entry ends in
                                                ' a space like the free texts.
                                                sFreetext = sFreetext & vb_Utils.LRSCommon(41022, Nothing, Nothing, Nothing) & " " & Trim(oInvoice.InvoiceNo) & " " & vb_Utils.ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ",") & " "
                                            Else
                                                sFreetext = sFreetext & vb_Utils.LRSCommon(41002, Nothing, Nothing, Nothing) & " " & Trim(oInvoice.InvoiceNo) & " " & vb_Utils.ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ",") & " "
                                            End If
                                        Else
                                            ' An invoice without a number falls back to its
                                            ' Unique_Id, written after the literal label "KID:".
                                            If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                                sFreetext = sFreetext & "KID: " & Trim(oInvoice.Unique_Id) & " " & vb_Utils.ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ",") & " "
                                            End If
                                        End If

                                        ' The invoice's qualifier "1" free texts follow its label,
                                        ' so each invoice's number and amount come before its own
                                        ' texts.
                                        For Each oFreeText In oInvoice.Freetexts
                                            If oFreeText.Qualifier = "1" Then
                                                sFreetext = sFreetext & RTrim(oFreeText.Text) & " "
                                            End If
                                        Next oFreeText
                                    Next oInvoice
                                Else
                                    sFreetext = ""
                                    sBBSPayments = ""
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreeText In oInvoice.Freetexts
                                            If oFreeText.Qualifier = "1" Then
                                                sFreetext = sFreetext & RTrim(oFreeText.Text) & " "
                                            End If
                                        Next oFreeText
                                    Next oInvoice
                                End If

                                If oBabelFile.Special = "CYDATRA" Then
                                    If Len(sFreetext) > lTextLength Then
                                        sFreetext = "SEE SEPERATE LETTER."
                                    End If
                                End If

                                sFreetext = RTrim(Left(sFreetext, lTextLength))
                                If oPayment.Invoices.Count > 0 Then
                                    sBBSPayments = oPayment.Invoices.Item(1).REF_Own ' May contain OCR-reference
                                End If

                                ' The SEQ part opens with the payment's own amount: qualifier 9
                                ' when the currencies match, 57 otherwise.
                                WriteSEQSegment()
                                If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                    WriteMOASegment("9", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                Else
                                    WriteMOASegment("57", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                End If

                                ' In this branch names, addresses and statement texts are written
                                ' without CheckForValidCharacters. Only the Norwegian
                                ' international free text goes through it.
                                If bCheckSWIFT Then
                                    ' SWIFT route in this branch: the same segment order as in the
                                    ' first branch, but the statement text and CR3 reference go
                                    ' out unfiltered.
                                    WriteDTMSegment("EKS", oPayment.DATE_Payment, "102", True)

                                    If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                        WriteRFFSegment("CR", oPayment.Text_E_Statement, 35)
                                    End If

                                    If Not vb_Utils.EmptyString(sBBSPayments) Then
                                        WriteRFFSegment("CR3", sBBSPayments, 35)
                                    End If

                                    If oPayment.PayType = "I" Then

                                        If oPayment.ToOwnAccount Then
                                            WriteSegment("PAI+::MTA:::SUI", False)
                                        ElseIf oPayment.Cheque <> 0 Then
                                            WriteSegment("PAI+::MTA:::SUC", False)
                                        ElseIf oPayment.Priority Then
                                            WriteSegment("PAI+::MTA:::SUU", False)
                                        Else
                                            WriteSegment("PAI+::MTA:::SUE", False)
                                        End If

                                        WriteFIISegment(0, True, oPayment.I_CountryCode, True, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                        ' Creditor
                                        WriteNADSegment(True, True, "", False, False)

                                        WriteSegment("PRC+11", False)

                                        ' The free text here is unfiltered and only cut to
                                        ' lTextLength. The FTX is written even when the text is
                                        ' empty.
                                        WriteFTXSegment("PMD", sFreetext, Nothing, 70)

                                        WriteSegment("GIS+37", False)

                                    Else
                                        If oPayment.ToOwnAccount Then
                                            WriteSegment("PAI+::MTA:::SII", False)
                                        ElseIf oPayment.PayType = "S" Then
                                            WriteSegment("PAI+::MTA:::SIS", False)
                                        ElseIf oPayment.Priority Then
                                            WriteSegment("PAI+::MTA:::SIU", False)
                                        Else
                                            WriteSegment("PAI+::MTA:::SIE", False)
                                        End If

                                        WriteFIISegment(0, True, oPayment.I_CountryCode, True, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                        ' Creditor
                                        If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                            ' The payee name gets only CheckForSeperators here;
                                            ' the character filter is not applied in this branch.
                                            WriteSegment("NAD+PE+++" & Trim(CheckForSeperators(oPayment.E_Name)), False)
                                        End If

                                    End If
                                Else
                                    ' Per-country SEQ routes matching those in the first branch,
                                    ' with texts unfiltered and NO added. Any country missing from
                                    ' this Select has already raised 15126 in the text-length
                                    ' table above.
                                    Select Case oPayment.I_CountryCode
                                        Case "DE"
                                            If oPayment.PayType = "I" Then
                                                WriteDTMSegment("EKS", oPayment.DATE_Payment, "102", False)

                                                If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                    WriteRFFSegment("CR", Trim(oPayment.Text_E_Statement), 35)
                                                End If

                                                If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                    WriteRFFSegment("CR3", Trim(sBBSPayments), 35)
                                                End If
                                                If oPayment.Priority Then
                                                    WriteSegment("PAI+::MTA:::SUU", False)
                                                Else
                                                    WriteSegment("PAI+::MTA:::SUE", False)
                                                End If

                                                WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "BE", False, False)

                                                WriteSegment("PRC+11", False)

                                                WriteFTXSegment("PMD", sFreetext, Nothing, 70)

                                                WriteSegment("GIS+37", False)

                                            Else
                                                If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                    WriteRFFSegment("CR", oPayment.Text_E_Statement, 35)
                                                End If

                                                If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                    WriteRFFSegment("CR3", sBBSPayments, 35)
                                                End If
                                                WriteSegment("PAI+::DEO", False)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "PE", True, False)

                                                WriteSegment("PRC+11", False)

                                                WriteFTXSegment("PMD", sFreetext, Nothing, 70)

                                                WriteSegment("GIS+37", False)

                                            End If

                                        Case "DK"
                                            If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                ' As in the first branch, Danish statement texts are
                                                ' cut to 20 characters.
                                                WriteRFFSegment("CR", oPayment.Text_E_Statement, 20)
                                            End If

                                            If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                WriteRFFSegment("CR3", sBBSPayments, 35)
                                            End If
                                            If oPayment.PayType = "I" Then
                                                Err.Raise(15124, "CreateEDIFile", lrs_VB.LRS(15124, Nothing, Nothing, Nothing))
                                            Else
                                                WriteSegment("PAI+::IBB:::UUA", False)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                WriteSegment("PRC+11", False)

                                                WriteFTXSegment("PMD", sFreetext, Nothing, 70)

                                                WriteSegment("GIS+37", False)
                                            End If

                                        Case "FI"
                                            If oPayment.PayType = "I" Then
                                                If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                    WriteRFFSegment("CR", oPayment.Text_E_Statement, 35)
                                                End If

                                                If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                    WriteRFFSegment("CR3", sBBSPayments, 35)
                                                End If
                                                If oPayment.Priority Then
                                                    WriteSegment("PAI+::UBB:::EXP", False)
                                                Else
                                                    WriteSegment("PAI+::UBB:::ALO", False)
                                                End If

                                                WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "BE", False, False)

                                                WriteSegment("PRC+11", False)

                                                WriteFTXSegment("PMD", sFreetext, Nothing, 70)

                                                WriteSegment("GIS+37", False)
                                            Else

                                                If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                    WriteRFFSegment("CR", oPayment.Text_E_Statement, 35)
                                                End If

                                                If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                    WriteRFFSegment("CR3", sBBSPayments, 35)
                                                End If

                                                WriteSegment("PAI+::FLK:::FKM", False)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "PE", True, False)

                                                WriteSegment("PRC+11", False)
                                                WriteFTXSegment("PMD", sFreetext, Nothing, 70)

                                                WriteSegment("GIS+37", False)

                                            End If

                                        Case "GB"
                                            WriteDTMSegment("EKS", oPayment.DATE_Payment, "102", True)

                                            If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                WriteRFFSegment("CR", oPayment.Text_E_Statement, 35)
                                            End If

                                            If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                WriteRFFSegment("CR3", sBBSPayments, 35)
                                            End If
                                            If oPayment.PayType = "I" Then
                                                WriteSegment("PAI+::UBB:::SUE", False)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, False, "", False, False)

                                                WriteSegment("PRC+11", False)
                                                WriteFTXSegment("PMD", sFreetext, Nothing, 70)

                                                WriteSegment("GIS+37", False)
                                            Else
                                                ' GB domestic payments send the payee name as NAD PE
                                                ' and write no free-text block.
                                                WriteSegment("PAI+::UBB:::SIE", False)

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                    WriteSegment("NAD+PE+++" & Trim(CheckForSeperators(oPayment.E_Name)), False)
                                                End If
                                            End If

                                        Case "SE"
                                            If oPayment.PayType = "I" Then
                                                Err.Raise(15125, "CreateEDIFile", lrs_VB.LRS(15125, Nothing, Nothing, Nothing))
                                            Else
                                                If Len(oPayment.E_Account) > 8 Then
                                                    If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                        ' The SE statement reference is cut to 25 on the SKU
                                                        ' route and 35 on the SGU route, as in the first
                                                        ' branch.
                                                        WriteRFFSegment("CR", oPayment.Text_E_Statement, 25)
                                                    End If

                                                    If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                        WriteRFFSegment("CR3", sBBSPayments, 35)
                                                    End If
                                                    WriteSegment("PAI+::SLK:::SKU", False)
                                                Else
                                                    If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                        WriteRFFSegment("CR", oPayment.Text_E_Statement, 35)
                                                    End If

                                                    If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                        WriteRFFSegment("CR3", sBBSPayments, 35)
                                                    End If
                                                    WriteSegment("PAI+::SLG:::SGU", False)
                                                End If

                                                oPayment.E_Account = Replace(oPayment.E_Account, "-", "")

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "", False, False)
                                                WriteSegment("PRC+11", False)
                                                WriteFTXSegment("PMD", sFreetext, Nothing, 70)

                                                WriteSegment("GIS+37", False)

                                            End If

                                        ' Norwegian payments: international ones add state bank
                                        ' reporting through GIS+10 and FTX REG; domestic ones
                                        ' choose among KID, account transfer and cheque codes.
                                        Case "NO"

                                            If oPayment.PayType = "I" Then
                                                ' With a batch reference, CR3 takes the payment's
                                                ' own reference and falls back to the first
                                                ' invoice's reference. Without a batch reference,
                                                ' the first invoice's reference is written as it is,
                                                ' empty or not.
                                                If Len(oBatch.REF_Own) > 0 Then
                                                    If Not vb_Utils.EmptyString(oPayment.REF_Own) Then
                                                        WriteRFFSegment("CR3", oPayment.REF_Own, 35)
                                                    Else
                                                        If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                            WriteRFFSegment("CR3", sBBSPayments, 35)
                                                        End If
                                                    End If
                                                Else
                                                    WriteRFFSegment("CR3", sBBSPayments, 35)
                                                End If
                                                ' On the Norwegian routes RFF CR3 is written before
                                                ' RFF CR, the reverse of the other countries.
                                                If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                                                    WriteRFFSegment("CR", oPayment.Text_E_Statement, 35)
                                                End If
                                                ' An own-account transfer wins over cheque and
                                                ' priority. SendToPayer gives DFA and SendToReceiver
                                                ' gives DFM, both under code 23. Otherwise Priority
                                                ' chooses EXP or ALO.
                                                If oPayment.ToOwnAccount Then
                                                    WriteSegment("PAI+::UBB:::KON", False)
                                                Else
                                                    If oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
                                                        WriteSegment("PAI+::23:::DFA", False)
                                                    ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver Then
                                                        WriteSegment("PAI+::23:::DFM", False)
                                                    ElseIf oPayment.Priority Then
                                                        WriteSegment("PAI+::UBB:::EXP", False)
                                                    Else
                                                        WriteSegment("PAI+::UBB:::ALO", False)
                                                    End If
                                                End If

                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)

                                                ' Creditor
                                                WriteNADSegment(True, True, "", False, False)

                                                ' Outgoing Norwegian payments, state bank reporting
                                                WriteSegment("GIS+10", False)

                                                ' Cleared per payment, so a payment without invoices
                                                ' sends the fixed category and description.
                                                sStateBankText = ""
                                                sStateBankCode = ""
                                                ' The first invoice with non-empty state bank text
                                                ' supplies both text and code. If no invoice has
                                                ' text, the code comes from the last invoice. With
                                                ' no code the fixed category below is sent; with no
                                                ' text, the fixed Norwegian description.
                                                For Each oInvoice In oPayment.Invoices
                                                    sStateBankText = oInvoice.STATEBANK_Text
                                                    sStateBankCode = oInvoice.STATEBANK_Code
                                                    If Not vb_Utils.EmptyString(sStateBankText) Then
                                                        Exit For
                                                    End If
                                                Next oInvoice

                                                If vb_Utils.EmptyString(sStateBankCode) Then
                                                    WriteSegment("FTX+REG++KAT+14", False)
                                                Else
                                                    WriteSegment("FTX+REG++KAT+" & sStateBankCode, False)
                                                End If
                                                If vb_Utils.EmptyString(sStateBankText) Then
                                                    WriteSegment("FTX+REG++ATR+Eksport/Import av varer", False)
                                                Else
                                                    WriteSegment("FTX+REG++ATR+" & sStateBankText, False)
                                                End If

                                                ' Unlike the other routes, this block is skipped
                                                ' when the free text is empty. Here the filter's
                                                ' third argument is True, as in SEB_NO.
                                                If Not vb_Utils.EmptyString(sFreetext) Then
                                                    WriteSegment("PRC+11", False)
                                                    WriteFTXSegment("PMD", bb_utils.CheckForValidCharacters(sFreetext, True, True, True, True, " /-?:().,'+", False, "", False), Nothing, 70)
                                                    WriteSegment("GIS+37", False)
                                                End If

                                                ' Also set after the branch for every payment; both
                                                ' places set the same flag.
                                                oPayment.Exported = True

                                            Else
                                                If Len(oBatch.REF_Own) > 0 Then
                                                    If Not vb_Utils.EmptyString(oPayment.REF_Own) Then
                                                        WriteRFFSegment("CR3", oPayment.REF_Own, 35)
                                                    Else
                                                        If Not vb_Utils.EmptyString(sBBSPayments) Then
                                                            WriteRFFSegment("CR3", sBBSPayments, 35)
                                                        End If
                                                    End If
                                                Else
                                                    WriteRFFSegment("CR3", sBBSPayments, 35)
                                                End If

                                                ' Reset per payment; only the KID test below sets
                                                ' it.
                                                bKID = False

                                                ' A VISMA_FOKUS payment with code 629, exactly one
                                                ' invoice and a KID on that invoice is relabelled
                                                ' 510 before the IsOCR test. The new code stays on
                                                ' the payment object.
                                                If sSpecial = "VISMA_FOKUS" Then
                                                    If oPayment.PayCode = "629" Then
                                                        If oPayment.Invoices.Count = 1 Then
                                                            If Not vb_Utils.EmptyString(oPayment.Invoices.Item(1).Unique_Id) Then
                                                                oPayment.PayCode = "510"
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                ' A KID payment needs exactly one invoice. Its KID
                                                ' goes into RFF CR, and bKID suppresses the
                                                ' free-text block further down.
                                                If vb_Utils.IsOCR(oPayment.PayCode) And oPayment.Invoices.Count = 1 Then
                                                    bKID = True

                                                    ' The KID goes out unfiltered as RFF CR, cut to 35.
                                                    ' A payment on this path gets no statement-text CR,
                                                    ' because that one is written only in the Else part.
                                                    WriteRFFSegment("CR", oPayment.Invoices.Item(1).Unique_Id, 35)
                                                    WriteSegment("PAI+::NLK:::NKR", False)
                                                Else

                                                    ' A payment on this path carries the statement text
                                                    ' as RFF CR, cut to 25, in the place where a KID
                                                    ' payment carries its KID.
                                                    If Not vb_Utils.EmptyString(oPayment.Text_E_Statement) Then
                                                        WriteRFFSegment("CR", oPayment.Text_E_Statement, 25)
                                                    End If

                                                    ' Type S payments use NLL without a subcode, and the
                                                    ' free-text block further down is skipped for them.
                                                    If oPayment.PayType = "S" Then
                                                        WriteSegment("PAI+::NLL", False)
                                                    Else
                                                        ' Any positive Cheque value gives NLU/NUU, before
                                                        ' the account is looked at.
                                                        If oPayment.Cheque > 0 Then
                                                            WriteSegment("PAI+::NLU:::NUU", False)
                                                        Else
                                                            ' VISMA_FOKUS payments skip the account length test.
                                                            ' An empty free text picks NKM and a filled one NKU.
                                                            If sSpecial = "VISMA_FOKUS" Then
                                                                If vb_Utils.EmptyString(sFreetext) Then
                                                                    WriteSegment("PAI+::NLK:::NKM", False)
                                                                Else
                                                                    WriteSegment("PAI+::NLK:::NKU", False)
                                                                End If
                                                            Else
                                                                ' Outside VISMA_FOKUS an account transfer needs an
                                                                ' 11-character account. Any other length, and this
                                                                ' one fixed account number, is sent as NLU/NUU and
                                                                ' the payment is marked as a cheque to the receiver.
                                                                ' That marking also skips FII below.
                                                                If Len(oPayment.E_Account) = 11 Then
                                                                    If oPayment.E_Account = "00000000019" Then
                                                                        WriteSegment("PAI+::NLU:::NUU", False)
                                                                        ' The changed Cheque value stays on the payment and
                                                                        ' makes the test below skip the payee bank FII.
                                                                        oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver
                                                                    Else
                                                                        If vb_Utils.EmptyString(sFreetext) Then
                                                                            WriteSegment("PAI+::NLK:::NKM", False)
                                                                        Else
                                                                            WriteSegment("PAI+::NLK:::NKU", False)
                                                                        End If
                                                                    End If
                                                                Else
                                                                    WriteSegment("PAI+::NLU:::NUU", False)
                                                                    oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                End If

                                                ' Cheques carry no creditor bank details.
                                                If Not (oPayment.Cheque > 0) Then
                                                    ' The payee bank FII is skipped for every positive
                                                    ' Cheque value, including one set just above.
                                                    WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)
                                                End If

                                                ' Creditor
                                                WriteNADSegment(True, True, "", False, False)

                                                ' Free text is left out for type S payments, for KID
                                                ' payments, and when it is empty.
                                                If oPayment.PayType <> "S" And Not vb_Utils.EmptyString(sFreetext) And Not bKID Then
                                                    WriteSegment("PRC+11", False)
                                                    WriteFTXSegment("PMD", sFreetext, Nothing, 70)
                                                    WriteSegment("GIS+37", False)
                                                End If

                                            End If

                                        Case Else
                                            Err.Raise(15126, "CreateEDIFile", lrs_VB.LRS(15126, oPayment.I_CountryCode, Nothing, Nothing))

                                    End Select

                                End If
                                iNumberOfPaymentsWrittenInThisFile = iNumberOfPaymentsWrittenInThisFile + 1
                            End If

                            ' Every payment that reaches this point is flagged as exported,
                            ' whichever branch wrote it.
                            oPayment.Exported = True

                        Next oPayment

                    Next oBatch

                    ' Outside VISMA_FOKUS every BabelFile closes its message here. sFirstCONTRL is
                    ' still empty, so UNT is called with an empty reference.
                    If sSpecial <> "VISMA_FOKUS" Then
                        WriteCNTSegment()
                        WriteUNTSegment(sFirstCONTRL)
                    End If

                Next oBabelFile

                ' One UNZ closes the last open interchange, with the same control reference as its
                ' UNB. Under VISMA_FOKUS the open message is closed just before it.
                If sSpecial = "VISMA_FOKUS" Then
                    WriteCNTSegment()
                    WriteUNTSegment(sFirstCONTRL)
                End If
                WriteUNZSegment(sFirstUNZ)
                ' Reset after the interchange is closed, as at the start of the method.
                lUNHCounter = 0

            ' Here one interchange and, on the path taken while bUNESSSEFound is False, one PAYMUL
            ' message cover all files. Each batch is written in grouping passes; each pass writes
            ' one LIN part and then one SEQ part per marked payment.
            Case BabelFiles.Bank.SEB_NO
                ' Outgoing Norwegian payments

                sElementSep = ":"
                sSegmentSep = "'"
                sGroupSep = "+"
                sDecimalSep = ","
                sEscape = "?"
                sSegmentLen = CStr(3)

                ' Same separators and UNA string as the earlier inline case, written before any
                ' segment.
                oFile.Write("UNA:+,? '")

                bFirstUNB = False ' First UNB-segment not written
                ' Makes the first BabelFile write the single message header.
                bNewUNH = True
                ' Starts False, so the first Batch_ID change on the bUNESSSEFound path finds
                ' nothing pending to close.
                bWrittenBatchHeader = False

                ' Must split payments by currency
                oGroup = New GroupPayments
                ' Cross-border grouping is off for the whole run. The other grouping parameters
                ' are set per batch below.
                oGroup.GroupCrossBorderPayments = False
                bGroupPayment = False

                ' Reset only here, so LIN numbers run across all files and batches of the run.
                lLINCounter = 0
                For Each oBabelFile In oBabelFiles

                    ' The interchange header is written once, from the first BabelFile, unless
                    ' bUNESSSEFound is True, in which case the batch path opens it.
                    If Not bFirstUNB And Not bUNESSSEFound Then
                        ' Sender
                        If vb_Utils.EmptyString(oBabelFile.EDI_MessageNo) Then
                            ' Without a message number on the file, the reference is built like
                            ' the other inline case: "BAB" plus month, day, hour, minute and
                            ' second.
                            sFirstUNZ = "BAB" & VB6.Format(Now, "MMDDHHMMSS")
                        Else
                            sFirstUNZ = oBabelFile.EDI_MessageNo
                        End If

                        ' Cleared before the FileSetups are searched, so a receiver id can come
                        ' only from the matching setup or from the fallback below.
                        sInvoiceNo = ""
                        ' Company number and receiver id come from the FileSetup whose id equals
                        ' iFilesetupOut; if several match, the last one wins. sCompanyNo is ByRef,
                        ' so the caller's variable is replaced as well.
                        For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                            If oFilesetup.FileSetup_ID = iFilesetupOut Then
                                ' An empty CompanyNo or AdditionalNo on the matching setup leaves
                                ' the earlier value in place, so the company number passed in
                                ' survives.
                                If vb_Utils.EmptyString(oFilesetup.CompanyNo) Then
                                Else
                                    sCompanyNo = oFilesetup.CompanyNo
                                End If
                                If vb_Utils.EmptyString(oFilesetup.AdditionalNo) Then
                                Else
                                    sInvoiceNo = oFilesetup.AdditionalNo
                                End If
                            End If
                        Next oFilesetup
                        ' Error number 1 with message 15121 is raised when neither the caller nor
                        ' a FileSetup supplied a company number.
                        If Not vb_Utils.EmptyString(sCompanyNo) Then
                            sTmp = Trim(sCompanyNo)
                        Else
                            Err.Raise(1, "CreateEDIFile", lrs_VB.LRS(15121, Nothing, Nothing, Nothing))
                        End If
                        ' Without an AdditionalNo on the matching FileSetup, the receiver id
                        ' (qualifier 30) comes from the first BabelFile's profile. With neither,
                        ' 15128 is raised.
                        If oBabelFiles.Count > 0 Then
                            If vb_Utils.EmptyString(sInvoiceNo) Then
                                If Not vb_Utils.EmptyString(oBabelFiles.Item(1).VB_Profile.AdditionalNo) Then
                                    ' Receiver
                                    sInvoiceNo = Trim(oBabelFiles.Item(1).VB_Profile.AdditionalNo)
                                End If
                            End If
                        End If
                        ' This UNB carries the sender without a qualifier, the receiver with
                        ' qualifier 30, the date and time, and the control reference; no
                        ' application reference follows.
                        If Not vb_Utils.EmptyString(sInvoiceNo) Then
                            WriteSegment("UNB+UNOC:3+" & sTmp & "+" & sInvoiceNo & ":30+" & VB6.Format(Now, "YYMMDD") & ":" & VB6.Format(Now, "HHMM") & _
                                "+" & sFirstUNZ, False)
                        Else
                            Err.Raise(15128, "CreateEDIFile", lrs_VB.LRS(15128, Nothing, Nothing, Nothing))
                        End If

                        bFirstUNB = True ' First UNB-segment written
                    End If

                    ' bNewUNH turns False after the first header and is never set back to True.
                    ' The whole run is therefore one message, and the CNT at the end counts LINs
                    ' across all files.
                    If bNewUNH And Not bUNESSSEFound Then

                        lUNHCounter = lUNHCounter + 1
                        lSegmentCounter = 0
                        ' Message type PAYMUL D.96A with association code SEBV50; the reference is
                        ' 1, since only one message is opened.
                        WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+PAYMUL:D:96A:UN:SEBV50", False)

                        ' The same time-based document number as in the other inline case.
                        WriteSegment("BGM+452+PELNOVIK" & VB6.Format(Now, "YYYYMMDDHHMMSS"), False)
                        ' A missing production date or the fixed placeholder value falls back to
                        ' today.
                        If vb_Utils.EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                            WriteDTMSegment("137", vb_Utils.DateToString(Now), "102", False)
                        Else
                            WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                        End If
                        ' The FII MR segment is fixed for the run and written before the sender
                        ' NAD.
                        WriteSegment("FII+MR++ESSESESS", False)
                        ' Sender for NAD MS: IDENT_Sender, else the profile's company number, else
                        ' a fixed text.
                        If Not vb_Utils.EmptyString(oBabelFile.IDENT_Sender) Then
                            WriteSegment("NAD+MS+" & Trim(oBabelFile.IDENT_Sender), False)
                        Else
                            If Not vb_Utils.EmptyString(oBabelFile.VB_Profile.CompanyNo) Then
                                WriteSegment("NAD+MS+" & Trim(oBabelFile.VB_Profile.CompanyNo), False)
                            Else
                                WriteSegment("NAD+MS+PelnoVik", False)
                            End If
                        End If

                        bNewUNH = False
                    End If

                    ' Batches are written in the file's order, and each batch's payments in one or
                    ' more grouping passes.
                    For Each oBatch In oBabelFile.Batches

                        ' Runs only when bUNESSSEFound is True: a batch with a Batch_ID different
                        ' from the current message reference clears the pending header flag, so a
                        ' new message is opened below.
                        If bUNESSSEFound Then
                            If Not vb_Utils.EmptyString(oBatch.Batch_ID) Then
                                If sFirstCONTRL <> oBatch.Batch_ID Then
                                    bWrittenBatchHeader = False
                                End If
                            End If
                        End If

                        ' With bUNESSSEFound True the first header block above was skipped, so the
                        ' interchange is opened here. If a header is pending, the open message and
                        ' interchange are closed first with CNT, UNT and UNZ.
                        If Not bFirstUNB And bUNESSSEFound Then
                            If bWrittenBatchHeader Then
                                WriteSegment("CNT+2:" & Trim(Str(lLINCounter)), False)
                                If vb_Utils.EmptyString(sFirstCONTRL) Then
                                    WriteUNTSegment("")
                                Else
                                    WriteUNTSegment(sFirstCONTRL)
                                End If
                                WriteUNZSegment(sFirstUNZ)
                                bWrittenBatchHeader = False
                            End If

                            ' An interchange reference already set is reused; only an empty one is
                            ' rebuilt from the file's message number or the time.
                            If Not vb_Utils.EmptyString(sFirstUNZ) Then
                            Else
                                If vb_Utils.EmptyString(oBabelFile.EDI_MessageNo) Then
                                    sFirstUNZ = "BAB" & VB6.Format(Now, "MMDDHHMMSS")
                                Else
                                    sFirstUNZ = oBabelFile.EDI_MessageNo
                                End If
                            End If
                            If Not vb_Utils.EmptyString(sCompanyNo) Then
                                sTmp = Trim(sCompanyNo)
                            Else
                                Err.Raise(15121, "CreateEDIFile", lrs_VB.LRS(15121, Nothing, Nothing, Nothing))
                            End If

                            ' On this path the receiver id comes only from the first BabelFile's
                            ' profile; the FileSetup search is not repeated.
                            sInvoiceNo = ""
                            If oBabelFiles.Count > 0 Then
                                If Not vb_Utils.EmptyString(oBabelFiles.Item(1).VB_Profile.AdditionalNo) Then
                                    ' Receiver
                                    sInvoiceNo = Trim(oBabelFiles.Item(1).VB_Profile.AdditionalNo)
                                End If
                            End If
                            If Not vb_Utils.EmptyString(sInvoiceNo) Then
                                WriteSegment("UNB+UNOC:3+" & sTmp & "+" & sInvoiceNo & ":30+" & VB6.Format(Now, "YYMMDD") & ":" & VB6.Format(Now, "HHMM") & _
                                    "+" & sFirstUNZ, False)
                            Else
                                Err.Raise(15128, "CreateEDIFile", lrs_VB.LRS(15128, Nothing, Nothing, Nothing))
                            End If
                            bFirstUNB = True
                        End If

                        ' On the bUNESSSEFound path every new Batch_ID gets its own UNH. The
                        ' previous message is closed with CNT and UNT unless bWrittenCONTR shows
                        ' that none is open yet.
                        If Not bWrittenBatchHeader And bUNESSSEFound Then
                            If Not bWrittenCONTR Then
                                WriteSegment("CNT+2:" & Trim(Str(lLINCounter)), False)

                                If vb_Utils.EmptyString(sFirstCONTRL) Then
                                    WriteUNTSegment("")
                                Else
                                    WriteUNTSegment(sFirstCONTRL)
                                End If

                                bWrittenBatchHeader = False

                            End If
                            lUNHCounter = lUNHCounter + 1
                            lLINCounter = 0
                            lSegmentCounter = 0

                            If Not vb_Utils.EmptyString(oBatch.Batch_ID) Then
                                sFirstCONTRL = oBatch.Batch_ID
                            End If
                            ' Falls back to the message counter only while sFirstCONTRL is empty.
                            ' Once it is set, a batch without a Batch_ID keeps the previous
                            ' reference.
                            If vb_Utils.EmptyString(sFirstCONTRL) Then
                                sFirstCONTRL = Trim(Str(lUNHCounter))
                            End If

                            WriteSegment("UNH+" & sFirstCONTRL & "+PAYMUL:D:96A:UN:SEBV50", False)
                            WriteSegment("BGM+452+PELNOVIK" & VB6.Format(Now, "YYYYMMDDHHMMSS"), False)
                            If vb_Utils.EmptyString(oBabelFile.DATE_Production) Then
                                WriteDTMSegment("137", vb_Utils.DateToString(Now), "102", False)
                            Else
                                WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                            End If
                            WriteSegment("FII+MR++ESSESESS", False)

                            If vb_Utils.EmptyString(oBabelFile.IDENT_Sender) Then
                                WriteSegment("NAD+MS+PelnoVik", False)
                            Else
                                WriteSegment("NAD+MS+" & Trim(oBabelFile.IDENT_Sender), False)
                            End If

                            bNewUNH = False
                            bWrittenBatchHeader = True
                            bWrittenCONTR = False
                        End If

                        ' Grouping of payments
                        If oBatch.Payments.Count > 0 Then
                            ' Grouping depends only on the batch's first payment. Type M with code
                            ' 222 switches grouping on for the whole batch; any other batch runs
                            ' with every grouping flag off.
                            If oBatch.Payments.Item(1).PayType = "M" And oBatch.Payments.Item(1).PayCode = "222" Then
                                ' Grouping is switched on for the whole batch from its first
                                ' payment. Later payments of another type are still grouped under
                                ' these parameters.
                                oGroup.SetGroupingParameters(True, True, True, True, False, True, False, False, False)
                                bGroupPayment = True
                            Else
                                oGroup.SetGroupingParameters(False, False, False, False, False, False, False, False, False)
                                bGroupPayment = False
                            End If
                        Else
                            ' No payments
                            oGroup.SetGroupingParameters(False, False, False, False, False, False, False, False, False)
                            bGroupPayment = False
                        End If

                        ' Each pass marks one set of identical payments, writes the marked ones
                        ' not yet exported, then clears the marks. There are at most as many
                        ' passes as payments in the batch, and the loop stops early once every
                        ' payment is marked as exported.
                        For iLoop = 1 To oBatch.Payments.Count

                            ' Reset on every pass. For an ungrouped batch it stays True, so each
                            ' payment opens its own LIN with date, references, amount and bank
                            ' details. For a grouped batch it is cleared after the first marked
                            ' payment. The rest of that group then write only their SEQ part under
                            ' the one LIN, whose amount is the group total from oGroup.
                            bExportOneBabelFileOnly = True
                            ' The batch is assigned again on every pass, before marking, so the
                            ' helper always works on the batch being written.
                            oGroup.Batch = oBatch
                            oGroup.MarkIdenticalPayments(True)

                            ' Restarted per pass, so the AEK suffix numbers payments within one
                            ' group: 1, 2, 3.
                            lCounter = 0

                            For Each oPayment In oBatch.Payments

                                ' Only payments marked by MarkIdenticalPayments in this pass and
                                ' not yet exported are written; lCounter numbers them within the
                                ' pass.
                                If oPayment.SpecialMark And Not oPayment.Exported Then
                                    ' Counted before any segment of the payment is written, so the
                                    ' first payment of a pass gets suffix 1.
                                    lCounter = lCounter + 1

                                    ' Here the lookup runs whenever the profile is in use,
                                    ' regardless of bRaiseValidationError.
                                    If sOldAccount <> Trim(oPayment.I_Account) Then
                                        ' hit new Account, get Swift
                                        If oBabelFile.VB_ProfileInUse Then
                                            bAccountFound = bb_utils.FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, iFilesetupOut, sSWIFTAddr, False, "", "")
                                        End If
                                        sOldAccount = Trim(oPayment.I_Account)
                                    End If
                                    ' PayType is derived only when the country code is empty, and
                                    ' the country stays empty. The text-length Select below then
                                    ' raises 15126 for that payment.
                                    If vb_Utils.EmptyString(oPayment.I_CountryCode) Then
                                        If bb_utils.IsPaymentDomestic(oPayment, "", True, True, False, "") Then
                                            oPayment.PayType = "D"
                                        Else
                                            oPayment.PayType = "I"
                                        End If
                                    End If

                                    ' Every payment carries the looked-up BIC; the FII OR segment
                                    ' in the LIN part writes it next to the debit account.
                                    oPayment.BANK_I_SWIFTCode = sSWIFTAddr

                                    ' The debit account's BIC must begin with ESSE, otherwise
                                    ' 15129 stops the export.
                                    If Left(oPayment.BANK_I_SWIFTCode, 4) <> "ESSE" Then
                                        Err.Raise(15129, "CreateEDIFile", lrs_VB.LRS(15129, Nothing, Nothing, Nothing))
                                    Else
                                        bCheckSWIFT = False
                                    End If

                                    iNumberOfPayments = 0
                                    iNumberOfPaymentsWrittenInThisFile = 0
                                    dAmount = 0

                                    ' Same allowed characters as in the earlier inline case, but
                                    ' with the filter's third argument True.
                                    oPayment.E_Name = bb_utils.CheckForValidCharacters(oPayment.E_Name, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_Adr1 = bb_utils.CheckForValidCharacters(oPayment.E_Adr1, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_Adr2 = bb_utils.CheckForValidCharacters(oPayment.E_Adr2, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_Adr3 = bb_utils.CheckForValidCharacters(oPayment.E_Adr3, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_City = bb_utils.CheckForValidCharacters(oPayment.E_City, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Name = bb_utils.CheckForValidCharacters(oPayment.BANK_Name, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Adr1 = bb_utils.CheckForValidCharacters(oPayment.BANK_Adr1, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Adr2 = bb_utils.CheckForValidCharacters(oPayment.BANK_Adr2, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Adr3 = bb_utils.CheckForValidCharacters(oPayment.BANK_Adr3, True, True, True, True, " /-?:().,'+", False, "", False)

                                    ' Text lengths here: 140 for every international payment and
                                    ' for US and NO domestic; 162 for German domestic, 1435 for
                                    ' Danish domestic and 1050 for Swedish domestic. Any other
                                    ' country raises 15126 without naming it.
                                    If bCheckSWIFT Then
                                        lTextLength = 140
                                    Else
                                        Select Case oPayment.I_CountryCode
                                            Case "DE"
                                                If oPayment.PayType = "I" Then
                                                    lTextLength = 140
                                                Else
                                                    lTextLength = 162
                                                End If
                                            Case "DK"
                                                If oPayment.PayType = "I" Then
                                                    lTextLength = 140
                                                Else
                                                    lTextLength = 1435
                                                End If
                                            Case "SE"
                                                If oPayment.PayType = "I" Then
                                                    lTextLength = 140
                                                Else
                                                    lTextLength = 1050
                                                End If
                                            Case "US"
                                                If oPayment.PayType = "I" Then
                                                    lTextLength = 140
                                                Else
                                                    lTextLength = 140
                                                End If
                                            Case "NO"
                                                If oPayment.PayType = "I" Then
                                                    lTextLength = 140
                                                Else
                                                    lTextLength = 140
                                                End If
                                            Case Else
                                                Err.Raise(15126, "CreateEDIFile", lrs_VB.LRS(15126, Nothing, Nothing, Nothing))
                                        End Select
                                    End If

                                    ' set default value if length is = 0
                                    If lTextLength = 0 Then
                                        lTextLength = 140
                                    End If

                                    ' The first marked payment of a pass always writes the LIN
                                    ' part. With grouping on it clears the flag, so the rest of
                                    ' the group skip this block.
                                    If bExportOneBabelFileOnly Then
                                        If bGroupPayment Then
                                            bExportOneBabelFileOnly = False
                                        End If
                                        lSEQCounter = 0 ' must start a new on each payment
                                        WriteLINSegment()

                                        ' The payment date goes out as DTM 203 with format 102
                                        ' whenever bCheckSWIFT is False, which is the value the
                                        ' ESSE check above leaves it with.
                                        If bCheckSWIFT Then
                                        Else
                                            Select Case oPayment.I_CountryCode
                                                Case Else
                                                    ' Paymentdate from payment
                                                    WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                            End Select
                                        End If

                                        ' Use BatchRef. If not, use the interchange reference
                                        If Len(oBatch.REF_Own) > 0 Then
                                            ' Example: batch reference "REF77" and third payment
                                            ' of this pass give "REF77-3". Without a batch
                                            ' reference, the interchange reference is followed by
                                            ' the current LIN counter.
                                            WriteRFFSegment("AEK", bb_utils.CheckForValidCharacters(Trim(oBatch.REF_Own) & "-" & Trim(Str(lCounter)), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        Else
                                            ' Example: with sFirstUNZ "MSG9" and lLINCounter 4 the
                                            ' reference is "MSG94", with no separator between the
                                            ' two parts.
                                            WriteRFFSegment("AEK", sFirstUNZ & Trim(Str(lLINCounter)), 35)
                                        End If

                                        ' Type M with code 222 gets a fixed BUS instead of
                                        ' WriteBUSSegment. The same pair turns grouping on above
                                        ' and adds INP and FTX AAG below.
                                        If oPayment.PayType = "M" And oPayment.PayCode = "222" Then
                                            WriteSegment("BUS+1:ZZZ+DO", False)
                                        Else
                                            WriteBUSSegment(oPayment.PayType, "", "")
                                        End If

                                        ' Only international payments get FCA here; German
                                        ' domestic payments, which get it in the other inline
                                        ' case, do not.
                                        If oPayment.PayType = "I" Then
                                            WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                        End If

                                        ' The transfer currency must be three characters long. An
                                        ' empty one is copied from the invoice currency; any other
                                        ' value raises 15130, with payee, amount and the rejected
                                        ' value in the message.
                                        If Not Len(Trim(oPayment.MON_TransferCurrency)) = 3 Then
                                            If vb_Utils.EmptyString(oPayment.MON_TransferCurrency) Then
                                                oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                                            Else
                                                ' Missing valid transfer currency
                                                Err.Raise(15130, "CreateEDIFile", lrs_VB.LRS(15130, Nothing, Nothing, Nothing) & vbCrLf & lrs_VB.LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & lrs_VB.LRS(35002, CStr(oPayment.MON_InvoiceAmount), Nothing, Nothing) & vbCrLf & lrs_VB.LRS(40007, Nothing, Nothing, Nothing) & " " & Trim(oPayment.MON_TransferCurrency) _
                                                & vbCrLf & vbCrLf & lrs_VB.LRS(10016, Nothing, Nothing, Nothing))
                                            End If
                                        End If

                                        ' Grouped batches put the group total on the LIN; SEQ
                                        ' below still carries each payment's own amount.
                                        If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                            If bGroupPayment Then
                                                WriteMOASegment("9", oGroup.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                            Else
                                                WriteMOASegment("9", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                            End If

                                        Else
                                            ' When the currencies differ, MOA 57 goes out with an
                                            ' empty currency argument, and CUX carries both
                                            ' currencies.
                                            If bGroupPayment Then
                                                WriteMOASegment("57", oGroup.MON_InvoiceAmount, "", False)
                                            Else
                                                WriteMOASegment("57", oPayment.MON_InvoiceAmount, "", False)
                                            End If
                                            ' With neither an agreed rate nor a forward rate, CUX
                                            ' goes out without a rate, and a forward rate raises
                                            ' 15131. An agreed rate is written with a comma
                                            ' decimal separator, and the dealer name must then be
                                            ' present for RFF FX or 15133 is raised.
                                            If oPayment.ERA_ExchRateAgreed = 0 Then
                                                If oPayment.FRW_ForwardContractRate = 0 Then
                                                    WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, "")
                                                Else
                                                    ' Not allowed with forward contract rate
                                                    Err.Raise(15131, "CreateEDIFile", lrs_VB.LRS(15131, Nothing, Nothing, Nothing) & vbCrLf & lrs_VB.LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & lrs_VB.LRS(35002, CStr(oPayment.MON_InvoiceAmount), Nothing, Nothing) & vbCrLf & vbCrLf & lrs_VB.LRS(10016, Nothing, Nothing, Nothing))
                                                    WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, vb_Utils.ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", ","))

                                                    If Not vb_Utils.EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                        WriteRFFSegment("ACX", Trim(oPayment.FRW_ForwardContractNo), 35)
                                                    Else
                                                        ' Missing forward contractnumber
                                                        Err.Raise(15132, "CreateEDIFile", lrs_VB.LRS(15132, Nothing, Nothing, Nothing) & vbCrLf & lrs_VB.LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & lrs_VB.LRS(35002, CStr(oPayment.MON_InvoiceAmount), Nothing, Nothing) & vbCrLf & vbCrLf & lrs_VB.LRS(10016, Nothing, Nothing, Nothing))
                                                    End If
                                                End If
                                            Else
                                                WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, vb_Utils.ConvertFromAmountToString(oPayment.ERA_ExchRateAgreed, "", ","))

                                                If Not vb_Utils.EmptyString(oPayment.ERA_DealMadeWith) Then
                                                    WriteRFFSegment("FX", Trim(oPayment.ERA_DealMadeWith), 35)
                                                Else
                                                    ' Missing Exchange Rate deal made with
                                                    Err.Raise(15133, "CreateEDIFile", lrs_VB.LRS(15133, Nothing, Nothing, Nothing) & vbCrLf & lrs_VB.LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & lrs_VB.LRS(35002, CStr(oPayment.MON_InvoiceAmount), Nothing, Nothing) & vbCrLf & vbCrLf & lrs_VB.LRS(10016, Nothing, Nothing, Nothing))
                                                End If
                                            End If
                                        End If

                                        ' Ordering account together with the BIC found by the
                                        ' lookup above.
                                        WriteSegment("FII+OR+" & Trim(oPayment.I_Account) & "+" & oPayment.BANK_I_SWIFTCode & ":25:5", False)

                                        ' Norwegian payments with code 301 are sent as KID
                                        ' payments, and no free text is built for them.
                                        If oPayment.I_CountryCode = "NO" And Trim(oPayment.PayCode) = "301" Then
                                            ' OCR IS PAID WITH KID
                                            bKID = True
                                        Else
                                            ' bKID, sFreetext and sBBSPayments are set only inside
                                            ' this LIN block. In a grouped pass every later
                                            ' payment of the group therefore uses the first
                                            ' payment's bKID and free text.
                                            bKID = False
                                            sFreetext = ""
                                            sBBSPayments = ""

                                            For Each oInvoice In oPayment.Invoices
                                                For Each oFreeText In oInvoice.Freetexts
                                                    If oFreeText.Qualifier = "1" Then
                                                        sFreetext = sFreetext & RTrim(oFreeText.Text) & " "
                                                    End If
                                                Next oFreeText
                                            Next oInvoice

                                            ' The text is cut to lTextLength before the character
                                            ' filter is applied where it is written. It is read
                                            ' below only when bKID is False.
                                            sFreetext = RTrim(Left(sFreetext, lTextLength))
                                        End If

                                        ' Set only for the payment that writes the LIN part; later
                                        ' payments of a group do not refresh it.
                                        If oPayment.Invoices.Count > 0 Then
                                            sBBSPayments = oPayment.Invoices.Item(1).REF_Own ' May contain OCR-reference
                                        End If
                                    End If

                                    ' One SEQ per payment, in grouped batches too. When currencies
                                    ' differ, MOA 57 is sent without a currency code.
                                    WriteSEQSegment()
                                    If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                        WriteMOASegment("9", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                    Else
                                        WriteMOASegment("57", oPayment.MON_InvoiceAmount, "", False)
                                    End If

                                    ' Every payment needs its own reference for RFF CR; an empty
                                    ' one raises 15134.
                                    If Len(Trim(oPayment.REF_Own)) > 0 Then
                                        ' The reference passes the same filter as the names and
                                        ' goes out as RFF CR, cut to 35.
                                        WriteRFFSegment("CR", bb_utils.CheckForValidCharacters(oPayment.REF_Own, True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                    Else
                                        ' Like the other errors in this case, the message adds the
                                        ' payee name, the amount and a closing line.
                                        Err.Raise(15134, "CreateEDIFile", lrs_VB.LRS(15134, Nothing, Nothing, Nothing) & vbCrLf & lrs_VB.LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & lrs_VB.LRS(35002, CStr(oPayment.MON_InvoiceAmount), Nothing, Nothing) & vbCrLf & vbCrLf & lrs_VB.LRS(10016, Nothing, Nothing, Nothing))
                                    End If

                                    ' Both cheque types send PAI code 23, and any other positive
                                    ' cheque value sends 26. Priority is signalled only for
                                    ' payments that are not cheques.
                                    If (oPayment.Cheque > 0) Then
                                        ' The cheque type decides the PAI code; a cheque payment
                                        ' never also gets the priority code below.
                                        Select Case oPayment.Cheque
                                            Case BabelFiles.ChequeType.SendToPayer
                                                WriteSegment("PAI+::23", False)
                                            Case BabelFiles.ChequeType.SendToReceiver
                                                WriteSegment("PAI+::23", False)
                                            Case Else
                                                WriteSegment("PAI+::26", False)
                                        End Select
                                    Else
                                        ' A priority payment that is not a cheque gets PAI ZZ. A
                                        ' normal payment writes no PAI at all.
                                        If oPayment.Priority Then
                                            WriteSegment("PAI+::ZZ", False)
                                        End If
                                    End If

                                    ' Cheques carry no bank details. A correspondent bank FII is
                                    ' added when either its BIC or its first name/address line is
                                    ' present.
                                    If (oPayment.Cheque > 0) Then
                                        ' No bank details for cheques
                                    Else
                                        ' The fifth argument is True only for international
                                        ' payments; every domestic payment passes False.
                                        If oPayment.PayType = "I" Then

                                            WriteFIISegmentSEB(0, True, oPayment.I_CountryCode, True, True)

                                        Else
                                            If oPayment.I_CountryCode = "NO" Then

                                                WriteFIISegmentSEB(0, True, oPayment.I_CountryCode, True, False)

                                            Else
                                                WriteFIISegmentSEB(0, True, oPayment.I_CountryCode, True, False)

                                            End If

                                        End If

                                        ' Correspondent bank
                                        If Not vb_Utils.EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Or Not vb_Utils.EmptyString(oPayment.BANK_NameAddressCorrBank1) Then
                                            ' Called with 2 for the correspondent bank, where the
                                            ' payee bank call above uses 0. Like that call, it is
                                            ' skipped for cheques.
                                            WriteFIISegmentSEB(2, True, oPayment.I_CountryCode, True, True)
                                        End If

                                    End If

                                    ' Creditor
                                    WriteNADSegment(True, True, "", False, False)

                                    ' For type M with code 222, the payee statement text goes out
                                    ' as an INP instruction plus FTX AAG, cut to 70 characters.
                                    If oPayment.PayType = "M" And oPayment.PayCode = "222" Then
                                        If Not vb_Utils.EmptyString(oPayment.Text_E_Statement) Then
                                            WriteSegment("INP+3:4+1:EI", False)

                                            WriteFTXSegment("AAG", Left(Trim(oPayment.Text_E_Statement), 70), Nothing, 70)

                                        End If

                                    End If

                                    ' Incoming state bank payments
                                    If oPayment.I_CountryCode = "NO" And oPayment.PayType = "I" Then
                                        ' Norwegian international payments start state bank
                                        ' reporting with GIS+10, after the creditor NAD.
                                        WriteSegment("GIS+10", False)

                                        sStateBankText = ""
                                        sStateBankCode = ""
                                        For Each oInvoice In oPayment.Invoices
                                            sStateBankText = oInvoice.STATEBANK_Text
                                            sStateBankCode = oInvoice.STATEBANK_Code
                                            If Not vb_Utils.EmptyString(sStateBankText) Then
                                                Exit For
                                            End If
                                        Next oInvoice

                                        ' Same selection as in the Danske Norwegian branch: the
                                        ' first invoice with state bank text wins, with a fixed
                                        ' category and description as defaults.
                                        If vb_Utils.EmptyString(sStateBankText) Then
                                            If vb_Utils.EmptyString(sStateBankCode) Then
                                                ' Here the category is passed into WriteFTXSegment,
                                                ' where the other inline case wrote it as its own
                                                ' FTX+REG++KAT segment.
                                                WriteFTXSegment("REG", "Export/Import av varer", 14, 70)
                                            Else
                                                WriteFTXSegment("REG", "Export/Import av varer", sStateBankCode, 70)
                                            End If
                                        Else
                                            If vb_Utils.EmptyString(sStateBankCode) Then
                                                WriteFTXSegment("REG", sStateBankText, 14, 70)
                                            Else
                                                WriteFTXSegment("REG", sStateBankText, sStateBankCode, 70)
                                            End If
                                        End If
                                    End If

                                    ' One PRC+8 / DOC YW3 / MOA 12 block per invoice, then GIS+37
                                    ' and MOA 128 with the payment total. An invoice without a KID
                                    ' still produces a DOC with empty text.
                                    If bKID Then
                                        For Each oInvoice In oPayment.Invoices
                                            WriteSegment("PRC+8", False)
                                            WriteDOCSegment("YW3", Trim(oInvoice.Unique_Id), 35)
                                            ' Each invoice amount goes out with the payment's
                                            ' invoice currency. MOA 128 after GIS+37 carries the
                                            ' payment total with an empty currency argument.
                                            WriteMOASegment("12", oInvoice.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                        Next oInvoice

                                        WriteSegment("GIS+37", False) 'Invoice Registration Service
                                        WriteMOASegment("128", oPayment.MON_InvoiceAmount, "", False)
                                    Else
                                        ' A non-KID payment with empty free text writes no
                                        ' free-text block; its SEQ part ends with the NAD or the
                                        ' FTX AAG.
                                        If Not vb_Utils.EmptyString(sFreetext) Then
                                            WriteSegment("PRC+11", False)
                                            WriteFTXSegment("PMD", bb_utils.CheckForValidCharacters(sFreetext, True, True, True, True, " /-?:().,'+", False, "", False), Nothing, 70)
                                            WriteSegment("GIS+37", False)
                                        End If
                                    End If

                                    ' Marking the payment exported stops later passes from writing
                                    ' it again, even if MarkIdenticalPayments marks it once more.
                                    oPayment.Exported = True

                                End If
                            Next oPayment
                            ' Marks are cleared so the next pass can mark the next set of
                            ' identical payments.
                            oGroup.RemoveSpecialMark()
                            If oGroup.AllPaymentsMarkedAsExported Then
                                Exit For
                            End If
                        Next iLoop

                    Next oBatch

                Next oBabelFile

                ' A single CNT for the whole run, counting LINs over every file.
                WriteSegment("CNT+2:" & Trim(Str(lLINCounter)), False)

                ' UNT repeats the last message reference only on the bUNESSSEFound path. Otherwise
                ' the reference is empty, as in the earlier inline case outside VISMA_FOKUS.
                If bUNESSSEFound Then
                    WriteUNTSegment(sFirstCONTRL)
                Else
                    WriteUNTSegment("")
                End If
                ' The single interchange closes with the same reference its UNB carried.
                WriteUNZSegment(sFirstUNZ)

            ' Any other bank raises 20001, naming the format and the bank.
            Case Else
                Err.Raise(20001, "CreateEDIFile", lrs_VB.LRS(15106, sFormat, bb_utils.GetEnumBank(eBank), Nothing))
        End Select

        ' Also reached after the dedicated exporters, so oFile is closed here for every bank.
        If Not oFile Is Nothing Then
            ' On success oFile is closed and released, and oFs is only released. The same steps
            ' are repeated in the error handler.
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        ' Reached only when no error was raised anywhere above, whichever bank case ran.
        Return True

' Closes the file and raises the error again with its original number, source and description.
ERR_CreateEDIFile:
        ' The handler repeats the cleanup from the success path, so the file is closed on every
        ' failure, whatever was written before it.
        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        ' Raised inside the handler, this error goes to the caller rather than back into this
        ' handler, with number, source and description unchanged.
        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Function

End Class

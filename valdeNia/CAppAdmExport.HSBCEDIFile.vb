' Builds a UN/EDIFACT PAYMUL D.96A interchange from the loaded payment files and writes it segment
' by segment through the shared Write* helpers. Those helpers use the separator fields and the
' UNH, LIN, SEQ and segment counters that are set and reset here. A first pass over every payment
' classifies it as domestic or international. A second pass writes one interchange header, then
' one message per payment file, each with LIN groups built by the grouping object and one SEQ per
' payment. Option Compare Text makes all string tests here, such as the SWIFT prefix, country and
' pay type checks, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization.Json
Imports System.Security.Cryptography
Imports System.Windows
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Win32
Imports valdeNia.BabelFiles


Partial Public Class CAppAdmExport

    ''' <summary>
    ''' Only the "PAYMUL" format produces segments; any other format value skips straight to the
    ''' closing WriteSegment call. The Boolean result is never assigned here. Errors raised inside
    ''' the body are re-raised by the handler at the end, with this function's name as the source.
    ''' </summary>
    Private Function CreateHSBC_EDIFile(ByVal sCompanyNo As String, ByVal sFormat As String) As Boolean

        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim bAccountFound As Boolean
        Dim sOwnCompanyName As String
        Dim oFreetext As Freetext
        Dim sStateBankText As String
        Dim sStateBankCode As String
        Dim sMessageNo As String
        Dim sCompanyAdress As String
        Dim sInvoiceText As String

        Dim lAmount As Long
        Dim sReference_Bank As String

        Dim lCounter As Long
        Dim sTempID As String
        Dim lNoOfPayments As Long
        Dim bOtherBank As Boolean
        Dim bTreatAsSEPA As Boolean
        Dim sOriginalI_Account As String
        Dim sOriginalI_BranchNo As String
        Dim sArtificalI_BranchNo As String
        Dim sArtificalI_Account As String
        Dim eBankBranchType As BabelFiles.BankBranchType
        Dim bUseArtifial_I_Account As Boolean
        Dim sCurrency As String
        Dim oGroupPayment As GroupPayments
        Dim lOperationCounter As Long

        Dim sI_ID As String
        Dim sI_BankBranchNo As String
        Dim sI_Account As String

        Dim bFromProfile As Boolean

        Dim bFileStartWritten As Boolean
        Dim bBatchStartWritten As Boolean
        Dim bLIN As Boolean
        Dim bWriteInvoiceLoop As Boolean
        Dim sReference As String
        Dim sControlstring As String
        Dim dReference As Double
        Dim sSender As String
        Dim sReceiver As String

        On Error GoTo ERR_Renamed

        Select Case sFormat

            Case "PAYMUL"
                bUseArtifial_I_Account = False
                'BabelFile/Batch/Payment
                sElementSep = ":"
                sSegmentSep = "'"
                sGroupSep = "+"
                sDecimalSep = "."
                sEscape = "?"
                sSegmentLen = CStr(3)
                bFileStartWritten = False
                bBatchStartWritten = True
                ' lUNHCounter numbers the UNH messages across the whole interchange, so it is
                ' reset once here and not per file.
                lUNHCounter = 0

                oGroupPayment = New GroupPayments
                oGroupPayment.GroupCrossBorderPayments = False
                oGroupPayment.GroupPriorityPayments = False
                ' The grouping object later decides which payments share one LIN group. Its
                ' parameters must be set before any batch is assigned to it.
                oGroupPayment.SetGroupingParameters(True, True, True, True, False, True, False, False, False)

                ' The first pass looks up the debit account's bank address only when I_Account
                ' changes from the previous payment. sTempID caches the last account seen, so runs
                ' of the same account cost one lookup.
                sTempID = vbNullString
                bFromProfile = False

                For Each oBabelFile In oBabelFiles

                    For Each oBatch In oBabelFile.Batches

                        For Each oPayment In oBatch.Payments
                            If Not sTempID = Trim(oPayment.I_Account) Then
                                If oBabelFile.VB_ProfileInUse Then
                                    ' The lookup supplies sI_BankBranchNo, which the domestic test
                                    ' below needs. Without a profile the value from an earlier
                                    ' payment, or an empty one, is used.
                                    bFromProfile = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, Me.iFilesetupOut, sI_BankBranchNo, False, "", "")
                                End If
                                sTempID = Trim(oPayment.I_Account)
                            End If
                            ' Domestic payments become "D" unless already flagged "S" or "M".
                            ' Everything else becomes "I". Later branches for LIN segments,
                            ' currency, FII and GIS all test these codes.
                            If IsPaymentDomestic(oPayment, sI_BankBranchNo, False, True, True, "") Then
                                If oPayment.PayType = "S" Or oPayment.PayType = "M" Then
                                    'Keep the paytype
                                Else
                                    oPayment.PayType = "D"
                                End If
                            Else
                                oPayment.PayType = "I"
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile

                ' The cache is cleared so the second pass redoes the account lookup for the first
                ' payment.
                sTempID = vbNullString

                For Each oBabelFile In oBabelFiles

                    ' The UNB interchange header is written once, for the first file only. Later
                    ' files add only their own UNH messages.
                    If Not bFileStartWritten Then

                        If EmptyString(oBabelFile.EDI_MessageNo) Then
                            sMessageNo = CreateBGMReference(oBabelFile, True)
                        Else
                            sMessageNo = oBabelFile.EDI_MessageNo
                        End If

                        sOwnCompanyName = ""
                        If oBabelFile.VB_ProfileInUse Then
                            sOwnCompanyName = Trim(oBabelFile.VB_Profile.AdditionalNo)
                        End If

                        'Sender
                        If Not EmptyString(sCompanyNo) Then
                            sSender = Trim(sCompanyNo)
                        Else
                            ' Err.Raise jumps to the error handler, so an empty company number
                            ' aborts the export before any segment is written.
                            Err.Raise(1, "CreateEDIFile", "No reverse routing address is stated." & vbCrLf & "This may be entered in the company setup in the field 'CompanyNo'" & vbCrLf & vbCrLf & "Please contact Your dealer.")
                        End If

                        'Receiver
                        sReceiver = ""

                        'Interchange Header
                        WriteSegment("UNB+UNOA:3+" & sOwnCompanyName & "::" & sSender & "+" & sReceiver & _
                            "::EXAMPLECO ABC+" & Format(Now, "yyMMdd") & ":" & Format(Now, "HHmm") & _
                            "+" & Right$(sMessageNo, 15), False)
                        bFileStartWritten = True

                    End If

                    ' Segment and LIN counters restart per message, so the CNT and UNT segments
                    ' written at the end of each message count only that message.
                    lSegmentCounter = 0
                    lLINCounter = 0
                    sReference = sMessageNo

                    ' Str puts a leading space before a non-negative number, so Trim is needed,
                    ' giving "UNH+1+..." for the first message.
                    lUNHCounter = lUNHCounter + 1
                    WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+PAYMUL:D:96A:UN:FUN01G", False)

                    WriteSegment("BGM+452+" & Right$(sReference, 15) & "+9", False)

                    ' An empty production date, or one equal to the default value checked here, is
                    ' replaced by today's date in DTM 137.
                    If EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                        WriteDTMSegment("137", DateToString(Now), "102", False)
                    Else
                        WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                    End If

                    For Each oBatch In oBabelFile.Batches

                        lNoOfPayments = oBatch.Payments.Count
                        ' Each pass of this loop exports at most one group of matching payments.
                        ' The payment count is therefore an upper bound on the number of groups,
                        ' and the loop exits early once everything is exported.
                        For lCounter = 1 To lNoOfPayments

                            ' bLIN makes the first payment of the current group write the
                            ' LIN-level segments. The rest of the group only add SEQ detail.
                            bLIN = True
                            oGroupPayment.Batch = oBatch
                            oGroupPayment.MarkIdenticalPayments(True)

                            lOperationCounter = 0
                            ' Only payments marked for the current group and not yet exported are
                            ' written. The Exported flag set at the end keeps a payment from being
                            ' written in a later group.
                            For Each oPayment In oBatch.Payments
                                If oPayment.SpecialMark And Not oPayment.Exported Then

                                    lOperationCounter = lOperationCounter + 1
                                    ' The client name and bank data are looked up again only when
                                    ' the debit account changes. sI_ID, the original branch and
                                    ' account values and the artificial split are kept for
                                    ' following payments on the same account.
                                    If sTempID <> Trim(oPayment.I_Account) Then
                                        'Find the clientname
                                        If oPayment.VB_ProfileInUse Then
                                            sI_Account = oPayment.I_Account
                                            bAccountFound = False
                                            For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFileSetup.Clients
                                                    For Each oAccount In oClient.Accounts
                                                        ' An account matches on its raw value or its trimmed
                                                        ' converted value. The first match wins, and the
                                                        ' flag breaks out of all three nested loops. With no
                                                        ' match, sI_ID keeps the name from the previous
                                                        ' account.
                                                        If sI_Account = oAccount.Account Or sI_Account = Trim(oAccount.ConvertedAccount) Then
                                                            sI_ID = Trim(oClient.Name)
                                                            bAccountFound = True
                                                            Exit For
                                                        End If
                                                    Next oAccount
                                                    If bAccountFound Then Exit For
                                                Next oClient
                                                If bAccountFound Then Exit For
                                            Next oFileSetup
                                        End If

                                        If oBabelFile.VB_ProfileInUse Then
                                            bFromProfile = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, Me.iFilesetupOut, sI_BankBranchNo, False, sOriginalI_Account, sOriginalI_BranchNo)
                                        End If
                                        sTempID = Trim(oPayment.I_Account)
                                        bUseArtifial_I_Account = False
                                        ' A 15-character account with a space in position 7 is
                                        ' split into a sort code and an account. For example,
                                        ' "123456 12345678" gives branch "123456" and account
                                        ' "12345678".
                                        If Len(sTempID) = 15 And Mid(sTempID, 7, 1) = " " Then
                                            'Convert into branchno and account
                                            sArtificalI_BranchNo = Left(sTempID, 6)
                                            sArtificalI_Account = Right(sTempID, 8)
                                            eBankBranchType = BabelFiles.BankBranchType.SortCode
                                            bUseArtifial_I_Account = True
                                        End If

                                    End If

                                    ' The split is applied to every payment while the same debit
                                    ' account repeats, because the flag survives until the account
                                    ' changes.
                                    If bUseArtifial_I_Account Then
                                        oPayment.BANK_BranchNo = sArtificalI_BranchNo
                                        oPayment.I_Account = sArtificalI_Account
                                        oPayment.BANK_BranchType = eBankBranchType
                                    End If

                                    ' If country not is stated for sender, try to find it from
                                    'the swiftcode
                                    If EmptyString(oPayment.I_CountryCode) Then
                                        If Not EmptyString(oPayment.BANK_I_SWIFTCode) Then
                                            oPayment.I_CountryCode = Mid$(oPayment.BANK_I_SWIFTCode, 5, 2)
                                        Else
                                            oPayment.I_CountryCode = Mid$(sI_BankBranchNo, 5, 2)
                                        End If
                                    End If
                                    oPayment.BANK_I_SWIFTCode = sI_BankBranchNo

                                    ' Only payer SWIFT addresses with the four-letter prefix
                                    ' checked here are accepted. Any other prefix raises an error
                                    ' and ends the export.
                                    If Left(oPayment.BANK_I_SWIFTCode, 4) <> "HSBC" Then
                                        Err.Raise(1, "CreateEDIFile", "Possibility to send payments from another bank" & vbCrLf & "is not yet implemented in PelnoVik." & vbCrLf & vbCrLf & "Contact Your dealer.")
                                        bOtherBank = True
                                    Else
                                        bOtherBank = False
                                    End If

                                    ' Together with the check below, only non-international
                                    ' payments from accounts whose SWIFT country is NO get past
                                    ' this point. Any other combination raises an error.
                                    If Mid$(oPayment.BANK_I_SWIFTCode, 5, 2) <> "NO" Then
                                        Err.Raise(1, "CreateEDIFile", "Paying from accounts from the SWIFT-address " & oPayment.BANK_I_SWIFTCode & vbCrLf & "is not yet implemented in PelnoVik." & vbCrLf & vbCrLf & "Contact Your dealer.")
                                    Else

                                        If oPayment.PayType = "I" Then
                                            Err.Raise(1, "CreateEDIFile", "International payments from accounts in Norway " & vbCrLf & "is not yet implemented in PelnoVik." & vbCrLf & vbCrLf & "Contact Your dealer.")
                                        End If
                                    End If

                                    ' Names and addresses are reduced to letters, digits and the
                                    ' listed punctuation before they reach NAD and FII segments.
                                    ' The punctuation list includes the EDIFACT separators, which
                                    ' the writers are expected to escape.
                                    oPayment.E_Name = CheckForValidCharacters(oPayment.E_Name, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_Adr1 = CheckForValidCharacters(oPayment.E_Adr1, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_Adr2 = CheckForValidCharacters(oPayment.E_Adr2, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_Adr3 = CheckForValidCharacters(oPayment.E_Adr3, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_City = CheckForValidCharacters(oPayment.E_City, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Name = CheckForValidCharacters(oPayment.BANK_Name, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Adr1 = CheckForValidCharacters(oPayment.BANK_Adr1, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Adr2 = CheckForValidCharacters(oPayment.BANK_Adr2, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Adr3 = CheckForValidCharacters(oPayment.BANK_Adr3, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.I_Name = CheckForValidCharacters(oPayment.I_Name, True, True, True, True, " /-?:().,'+", False, "", False)

                                    ' lAmount is the maximum length of the free-text invoice
                                    ' message, chosen by debit country and pay type. For example,
                                    ' a Norwegian domestic payment gets 420 characters, a Swedish
                                    ' one 1050, and any international or unlisted-country payment
                                    ' 140.
                                    If bOtherBank Then
                                        lAmount = 140
                                    Else
                                        'Find the maximum length of the invoice text
                                        Select Case oPayment.I_CountryCode
                                            Case "DK"
                                                bTreatAsSEPA = False
                                                If oPayment.Cheque > BabelFiles.ChequeType.noCheque Then
                                                    lAmount = 1435 'Cheque
                                                ElseIf oPayment.PayType = "I" Then
                                                    lAmount = 140
                                                Else
                                                    lAmount = 1435
                                                End If
                                            Case "FI"
                                                bTreatAsSEPA = False
                                                If oPayment.PayType = "I" Then
                                                    lAmount = 140
                                                Else
                                                    lAmount = 420
                                                End If
                                            Case "NO"
                                                bTreatAsSEPA = False
                                                If oPayment.PayType = "I" Then
                                                    lAmount = 140
                                                Else
                                                    '02.09.2014 - Changed from 140 to 420 because of several problems with AZV-payments.
                                                    lAmount = 420
                                                End If
                                            Case "SE"
                                                bTreatAsSEPA = False
                                                If oPayment.PayType = "I" Then
                                                    lAmount = 140
                                                Else
                                                    lAmount = 1050
                                                End If
                                            Case Else
                                                bTreatAsSEPA = True
                                                lAmount = 140
                                        End Select

                                    End If

                                    ' This guards against a zero length so the text is never cut
                                    ' to nothing.
                                    If lAmount = 0 Then
                                        lAmount = 140
                                    End If

                                    ' LIN-level segments (LIN, DTM 203, RFF AEK, BUS, MOA, FII OR,
                                    ' NAD OY) are written only for the first payment of each
                                    ' group. They take their values from that payment.
                                    If bLIN Then
                                        'BabelFile/Batch/Payment
                                        bLIN = False
                                        lSEQCounter = 0
                                        WriteLINSegment()

                                        Select Case oPayment.I_CountryCode
                                            Case "NO"
                                                ' Both dates are fixed-width yyyyMMdd strings, so
                                                ' the string comparison orders them chronologically.
                                                ' A past execution date is moved to today.
                                                If oPayment.DATE_Payment < Format$(Now, "yyyyMMdd") Then
                                                    'NB! On Norwegian account, the DTM-date is not allowed to be before today
                                                    WriteDTMSegment("203", Format$(Now, "yyyyMMdd"), "102", False)
                                                Else
                                                    WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                                End If
                                        End Select

                                        ' The batch's own reference is used when present.
                                        ' Otherwise a special-case setting picks a fixed text, and
                                        ' the default builds a unique reference from the message
                                        ' number.
                                        If Len(oBatch.REF_Own) > 0 Then
                                            WriteRFFSegment("AEK", CheckForValidCharacters(Trim$(oBatch.REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        Else
                                            If sSpecial = "RALVIRIX" Then
                                                'If PayType is Salary, make an exeption
                                                If oPayment.PayType = "S" Then
                                                    WriteRFFSegment("AEK", "LONN", 35)
                                                Else
                                                    WriteRFFSegment("AEK", "REMITTERING", 35)
                                                End If
                                            Else
                                                ' Add the UNH, BGM and LIN counter to avoid duplicates
                                                WriteRFFSegment("AEK", sMessageNo & vb_Utils.PadLeft(Trim$(Str(lUNHCounter)), 4, "0") & vb_Utils.PadLeft(Trim$(Str(lLINCounter)), 8, "0"), 35)
                                            End If
                                        End If

                                        ' Salary payments carry the SAL business function code.
                                        ' Other payments go through WriteBUSSegment with the plain
                                        ' "BUS+1+DO" text.
                                        If oPayment.PayType = "S" Then
                                            WriteSegment("BUS+1:SAL+DO", False)
                                        Else
                                            WriteBUSSegment("BUS+1+DO", "", "")
                                        End If
                                        '19.01.2009 - Set transfer currency from invoice currency if THIS is not set
                                        If Not Len(Trim$(oPayment.MON_TransferCurrency)) = 3 Then
                                            If EmptyString(oPayment.MON_TransferCurrency) Then
                                                oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                                                sCurrency = Trim$(oPayment.MON_TransferCurrency)
                                            Else
                                                Err.Raise(1, "CreateEDIFile", "Wrong transfercurrency stated on the payment." & vbCrLf & "Receiver: " & oPayment.E_Name & vbCrLf & "Amount: " & CStr(oPayment.MON_InvoiceAmount) & vbCrLf & "Currency: " & Trim$(oPayment.MON_TransferCurrency) & vbCrLf & vbCrLf & "Contact Your dealer.")
                                            End If
                                        Else
                                            sCurrency = Trim$(oPayment.MON_TransferCurrency)
                                        End If

                                        Select Case oPayment.I_CountryCode

                                            Case "NO"
                                                ' All other payments must have NOK as currency
                                                If Not oPayment.PayType = "I" Then
                                                    ' Non-international Norwegian payments must be in
                                                    ' NOK or have no currency. The LIN-level MOA 9
                                                    ' amount is read from the grouping object rather
                                                    ' than from this single payment.
                                                    If Not EmptyString(sCurrency) And sCurrency <> "NOK" Then
                                                        Err.Raise(1, "CreateEDIFile", "Wrong currency stated on the dometic payment." & vbCrLf & "Receiver: " & oPayment.E_Name & vbCrLf & "Amount: " & CStr(oPayment.MON_InvoiceAmount) & vbCrLf & "Currency: " & Trim$(oPayment.MON_TransferCurrency) & vbCrLf & vbCrLf & "Contact Your dealer.")
                                                    Else
                                                        WriteMOASegment("9", oGroupPayment.MON_InvoiceAmount, "NOK", False)
                                                    End If
                                                End If
                                        End Select
                                        'FII segments
                                        If oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode Then
                                            WriteSegment("FII+OR+" & Trim$(oPayment.I_Account) & ":" & sI_ID & "::" & sOriginalI_BranchNo & "+:::" & oPayment.BANK_BranchNo & ":154:133+" & sOriginalI_Account, False)
                                        Else
                                            WriteSegment("FII+OR+" & Trim$(oPayment.I_Account) & "+" & oPayment.BANK_I_SWIFTCode & ":25:5", False)
                                        End If

                                        ' New for 8.0 May 2006: Use importprofile or exportprofile for this
                                        If oBabelFile.VB_ProfileInUse Then
                                            If Not EmptyString(oBabelFile.VB_Profile.CompanyName) Then
                                                sCompanyAdress = ""
                                                sCompanyAdress = "NAD+OY+++" & oBabelFile.VB_Profile.CompanyName & "+" & oBabelFile.VB_Profile.CompanyAdr1
                                                If Not EmptyString(oBabelFile.VB_Profile.CompanyAdr2) Then
                                                    sCompanyAdress = sCompanyAdress & ":" & oBabelFile.VB_Profile.CompanyAdr2
                                                    If Not EmptyString(oBabelFile.VB_Profile.CompanyAdr3) Then
                                                        sCompanyAdress = sCompanyAdress & ":" & oBabelFile.VB_Profile.CompanyAdr3
                                                    End If
                                                End If
                                                sCompanyAdress = sCompanyAdress & "+" & oBabelFile.VB_Profile.CompanyCity
                                                sCompanyAdress = sCompanyAdress & "++" & oBabelFile.VB_Profile.CompanyZip
                                                sCompanyAdress = sCompanyAdress & "+" & Left$(oBabelFile.VB_Profile.BaseCurrency, 2)
                                                WriteSegment(sCompanyAdress, False)
                                            End If
                                        End If

                                    End If  'If bLIN Then

                                    ' PayCode is compared as text, so codes "301" to "303" on
                                    ' Norwegian or Finnish payments select the structured invoice
                                    ' loop. In that case the free-text message is not built.
                                    If (oPayment.I_CountryCode = "NO" Or oPayment.I_CountryCode = "FI") And ((Trim(oPayment.PayCode) > "300" And oPayment.PayCode < "304")) Then
                                        bWriteInvoiceLoop = True
                                    Else
                                        bWriteInvoiceLoop = False

                                        sInvoiceText = vbNullString
                                        sReference_Bank = vbNullString
                                        ' Only freetexts with qualifier "1" are joined, each
                                        ' followed by a space. The result is cut to lAmount
                                        ' characters and right-trimmed.
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreetext In oInvoice.Freetexts
                                                If oFreetext.Qualifier = "1" Then
                                                    sInvoiceText = sInvoiceText & RTrim$(oFreetext.Text) & " "
                                                End If
                                            Next oFreetext
                                        Next oInvoice
                                        sInvoiceText = RTrim$(Left$(sInvoiceText, lAmount))
                                    End If

                                    If oPayment.Invoices.Count > 0 Then
                                        sReference_Bank = oPayment.Invoices.Item(1).REF_Own
                                    End If

                                    ' Every exported payment gets its own SEQ segment inside the
                                    ' current LIN group.
                                    WriteSEQSegment()

                                    'BabelFile/Batch/Payment
                                    If EmptyString(oPayment.MON_TransferCurrency) Then
                                        oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                                    End If
                                    ' Only same-currency payments are written, as MOA 9 with the
                                    ' invoice amount. A differing transfer currency raises an
                                    ' error.
                                    If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                        WriteMOASegment("9", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                    Else
                                        Err.Raise(1, "CreateEDIFile", "PelnoVik is not yet tested for reference and target currency being different." & vbCrLf & "Receiver: " & oPayment.E_Name & vbCrLf & "Amount: " & CStr(oPayment.MON_InvoiceAmount) & vbCrLf & "Currency: " & Trim$(oPayment.MON_TransferCurrency) & vbCrLf & vbCrLf & "Contact Your dealer.")
                                        WriteMOASegment("57", oPayment.MON_InvoiceAmount, Nothing, False)
                                    End If 'If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then

                                    ' In the special case the CR reference is the first invoice's
                                    ' own reference, then six date digits and a four-digit
                                    ' counter, then amount and currency, joined by hyphens. The
                                    ' counter wraps from 9999 back to 0, so counter 7 gives
                                    ' "0007".
                                    If oBabelFile.Special = "RALVIRIX" Then
                                        dReference = dReference + 1
                                        If dReference > 9999 Then
                                            dReference = 0
                                        End If

                                        sControlstring = vbNullString

                                        sControlstring = sControlstring & Format$(Now, "yyMMdd") & vb_Utils.PadLeft(Trim$(Str(dReference)), 4, "0")
                                        WriteRFFSegment("CR", CheckForValidCharacters(Trim$(oPayment.Invoices(1).REF_Own) & "-" & sControlstring & "-" & CStr(oPayment.MON_InvoiceAmount) & "-" & Trim$(oPayment.MON_InvoiceCurrency), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                    Else
                                        ' The CR reference falls back in order: the payment's own
                                        ' reference, then the first invoice's own reference, then
                                        ' the receiver name with the payment index. If none exist
                                        ' an error is raised. Str adds a space before a
                                        ' non-negative index.
                                        If Len(Trim$(oPayment.REF_Own)) > 0 Then
                                            WriteRFFSegment("CR", CheckForValidCharacters(Trim$(oPayment.REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        ElseIf oPayment.Invoices.Count > 0 Then
                                            If Len(Trim$(oPayment.Invoices(1).REF_Own)) > 0 Then
                                                WriteRFFSegment("CR", CheckForValidCharacters(Trim$(oPayment.Invoices(1).REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                            Else
                                                If Len(oPayment.E_Name) > 0 Then
                                                    WriteRFFSegment("CR", CheckForValidCharacters(Trim$(oPayment.E_Name), True, True, True, True, " /-?:().,'+", False, "", False) & Str(oPayment.Index), 35)
                                                Else
                                                    Err.Raise(1, "CreateEDIFile", "No customer reference (own reference is stated." & vbCrLf & "Receiver: " & oPayment.E_Name & vbCrLf & "Amount: " & CStr(oPayment.MON_InvoiceAmount))
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The special case writes a fixed PQ text only for salary
                                    ' payments. Otherwise the end-to-end reference is written when
                                    ' one is present.
                                    If oBabelFile.Special = "RALVIRIX" Then
                                        If oPayment.PayType = "S" Then
                                            WriteRFFSegment("PQ", "LONN EKSEMPEL AS", 35)
                                        End If
                                    Else
                                        If Len(Trim$(oPayment.REF_EndToEnd)) > 0 Then
                                            WriteRFFSegment("PQ", CheckForValidCharacters(Trim$(oPayment.REF_EndToEnd), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        End If
                                    End If

                                    ' Cheques raise an error. Priority payments get PAI code 52,
                                    ' with Z24 added when paying to an own account. All others get
                                    ' code 2.
                                    If oPayment.Cheque > BabelFiles.ChequeType.noCheque Then
                                        Err.Raise(1, "CreateEDIFile", "PelnoVik is not yet tested for checkpayments." & vbCrLf & "Receiver: " & oPayment.E_Name & vbCrLf & "Amount: " & CStr(oPayment.MON_InvoiceAmount))
                                    Else
                                        'PAI is priority payments
                                        If oPayment.Priority Then
                                            If oPayment.ToOwnAccount Then
                                                WriteSegment("PAI+::52:::Z24", False)
                                            Else
                                                WriteSegment("PAI+::52", False)
                                            End If
                                        Else
                                            WriteSegment("PAI+::2", False)
                                        End If
                                    End If

                                    If oPayment.Cheque > BabelFiles.ChequeType.noCheque Then
                                        'No FII-segments for cheques
                                    Else
                                        ' International payments get their beneficiary FII from
                                        ' WriteFIISegment. Domestic ones write the receiver
                                        ' account and name with NOK and NO fixed.
                                        If oPayment.PayType = "I" Then
                                            WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                        Else
                                            WriteSegment("FII+BF+" & oPayment.E_Account & ":" & Trim(CheckForSeperators((oPayment.E_Name))) & "::NOK++NO", False)
                                        End If

                                        'Correspondent bank
                                        If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Or Not EmptyString(oPayment.BANK_NameAddressCorrBank1) Then
                                            WriteFIISegment(2, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                        End If
                                    End If

                                    'Receiver address
                                    bFromProfile = RetrieveZipAndCityFromTheAddress(oPayment, True)
                                    WriteNADSegment(True, True, "", False, False)
                                    If oPayment.PayType = "D" And oPayment.I_CountryCode = "SE" Then
                                        WriteSegment("INP+3:4+1:AD", False)
                                    End If

                                    ' For Norwegian international payments, the first invoice that
                                    ' has a state-bank text supplies the code. Both branches below
                                    ' give the same result: GIS with the stated code, or GIS+14
                                    ' when no code is found.
                                    If oPayment.I_CountryCode = "NO" And oPayment.PayType = "I" Then
                                        sStateBankText = vbNullString
                                        sStateBankCode = vbNullString
                                        For Each oInvoice In oPayment.Invoices
                                            sStateBankText = oInvoice.STATEBANK_Text
                                            sStateBankCode = oInvoice.STATEBANK_Code
                                            If Not EmptyString(sStateBankText) Then
                                                Exit For
                                            End If
                                        Next oInvoice
                                        If EmptyString(sStateBankText) Then
                                            If EmptyString(sStateBankCode) Then
                                                WriteSegment("GIS+14", False)
                                            Else
                                                WriteSegment("GIS+" & sStateBankCode, False)
                                            End If
                                        Else
                                            If EmptyString(sStateBankCode) Then
                                                WriteSegment("GIS+14", False)
                                            Else
                                                'Code is stated
                                                WriteSegment("GIS+" & sStateBankCode, False)
                                            End If
                                        End If
                                    End If

                                    'BabelFile/Batch/Payment
                                    If oPayment.I_CountryCode = "NO" Then
                                        ' In structured mode each invoice gets PRC+8, a DOC
                                        ' reference and MOA 12. Negative amounts are treated as
                                        ' credit notes (998 or 381), so the MOA carries the
                                        ' absolute value and the sign is shown only by the DOC
                                        ' code.
                                        If bWriteInvoiceLoop Then
                                            For Each oInvoice In oPayment.Invoices

                                                WriteSegment("PRC+8", False)

                                                If Len(oInvoice.Unique_Id) > 0 Then
                                                    'If Amount < 0 we have a credit note
                                                    If oInvoice.MON_InvoiceAmount < 0 Then
                                                        WriteDOCSegment("998", Trim$(oInvoice.Unique_Id), 35)
                                                    Else
                                                        WriteDOCSegment("999", Trim$(oInvoice.Unique_Id), 35)
                                                    End If
                                                Else
                                                    ' Without a unique id the invoice number is used
                                                    ' with 380 or 381, and without either the fixed text
                                                    ' "FAKTURA" is sent.
                                                    If Len(oInvoice.InvoiceNo) > 0 Then
                                                        If oInvoice.MON_InvoiceAmount < 0 Then
                                                            WriteDOCSegment("381", Trim$(oInvoice.InvoiceNo), 35)
                                                        Else
                                                            WriteDOCSegment("380", Trim$(oInvoice.InvoiceNo), 35)
                                                        End If
                                                    Else
                                                        If oInvoice.MON_InvoiceAmount < 0 Then
                                                            WriteDOCSegment("381", "FAKTURA", 35)
                                                        Else
                                                            WriteDOCSegment("380", "FAKTURA", 35)
                                                        End If
                                                    End If
                                                End If

                                                WriteMOASegment(12, Math.Abs(oInvoice.MON_InvoiceAmount), oPayment.MON_InvoiceCurrency, False)
                                            Next
                                            ' GIS+37 closes the remittance part after the invoice
                                            ' loop, and after the free-text block below.
                                            WriteSegment("GIS+37", False)
                                        Else
                                            'Write the invoicetext
                                            If Not EmptyString(sInvoiceText) Then
                                                ' The free-text remittance is written only when some
                                                ' qualifier-1 text was found. Otherwise no PRC block
                                                ' follows the payment.
                                                WriteSegment("PRC+11", False)
                                                WriteFTXSegment("PMD", CheckForValidCharacters(sInvoiceText, True, True, True, True, " /-?:().,'+", False, "", False), Nothing, 70)
                                                WriteSegment("GIS+37", False)
                                            End If
                                        End If
                                    End If  'If oPayment.I_CountryCode = "NO" Then

                                    oPayment.Exported = True

                                End If  'If oPayment.SpecialMark And Not oPayment.Exported Then
                            Next oPayment

                            ' Marks are cleared so the next MarkIdenticalPayments call builds the
                            ' next group from the remaining unexported payments only.
                            oGroupPayment.RemoveSpecialMark()
                            If oGroupPayment.AllPaymentsMarkedAsExported Then
                                Exit For
                            End If
                        Next lCounter
                    Next oBatch
                    ' CNT 27 reports how many LIN groups this message contains. It is followed by
                    ' UNT, which closes the message.
                    WriteSegment("CNT+27:" & Trim$(Str(lLINCounter)), False)

                    WriteUNTSegment("")

                Next oBabelFile
                ' The interchange reference in UNZ must repeat the one in UNB, so both use the
                ' last 15 characters of the same message number.
                WriteUNZSegment(Right$(sMessageNo, 15))
        End Select

        ' This call runs for every format, after the whole interchange has been written.
        WriteSegment(vbNullString, True)

        If Not oGroupPayment Is Nothing Then
            oGroupPayment = Nothing
        End If

        On Error GoTo 0
        Exit Function

ERR_Renamed:

        If Not oGroupPayment Is Nothing Then
            oGroupPayment = Nothing
        End If

        ' The group object is released first, then the error is raised again with its original
        ' number and description. Its source becomes this function's name, replacing the source
        ' given by the inner raises.
        Err.Raise(Err.Number, "CreateHSBC_EDIFile", Err.Description)

    End Function
#Region "ls"
    ''' <summary>
    ''' Takes a date packed as a yyyyMMdd integer, turns it into text and then a date, and returns
    ''' how many year boundaries lie between it and now. DateDiff with the Year interval counts
    ''' calendar years, so a date in December and a current date in January of the next year give 1.
    ''' Trim removes the leading space that Str adds before a positive number.
    ''' </summary>
    Private Function YearsApart(ByVal iDate As Integer) As Integer
        Dim datDate As DateTime
        Dim iQuarter_start As Short
        Dim iTemp As Integer 'Have to be integer, not smallint!
        Dim sTemp As String

        'sDate should be YYYYMMDD
        iTemp = iDate
        sTemp = Trim$(Str(iTemp))
        datDate = StringToDate(sTemp)
        iQuarter_start = DateDiff(Microsoft.VisualBasic.DateInterval.Year, datDate, Now)

        YearsApart = iQuarter_start

    End Function
#End Region 'ls
End Class

' Parses two fixed-column import formats into the current Payment and its invoices: a Bankgirot
' Autogiro file and a SAP PAYEXT PEXR2002 IDoc flat file. Each reader loops over sImportLineBuffer
' and picks a branch by the record tag at the start of the line. It copies fixed column ranges
' into the payment's shared fields, adds invoices through oInvoices.Add and fetches lines with
' ReadGenericRecord. Each reader returns the line that stopped it, so the caller can start the
' next payment from that buffered line. The Autogiro reader builds at most one invoice per
' payment, while the SAP reader keeps adding invoices until an EDI_DC40 control record or end of
' file. Option Compare Text makes every tag and currency comparison below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System
Imports System.Xml.Serialization
Imports System.Net.Mail
Imports valdeNia.BabelFiles
Imports System.Runtime.InteropServices

Partial Public Class Payment


#Region "Local variables to hold property values"

#End Region

    ''' <summary>
    ''' Reads one Autogiro payment and returns the unconsumed next line; the record type sits in
    ''' columns 1-2.
    ''' </summary>
    Private Function ReadAutogiro_Bankgirot() As String
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim oClient As valdeNia.Client
        Dim lngRecno As Integer
        Dim bReadNewRecord As Boolean
        Dim bAdvanceToNewRecord As Boolean
        Dim bJustReadNewRecord As Boolean
        Dim bFirstRecord As Boolean
        Dim sOldFreetext As String

        ' Stays False until the first invoice is built, so the next "32" or "82" line ends this
        ' payment instead of overwriting its fields.
        bFirstRecord = False
        sOldFreetext = ""

        Do While True
            bAdvanceToNewRecord = False
            bJustReadNewRecord = False
            bReadNewRecord = False

            Select Case Mid(sImportLineBuffer, 1, 2)

                Case "32", "82"
                    ' A second amount record belongs to the next payment; it is left in
                    ' sImportLineBuffer for the caller.
                    If bFirstRecord Then
                        GoTo NextImportRecord
                    End If

                    sFormatType = "Autogiro_Bankgirot"
                    sPayCode = CStr(611)
                    sPayType = "D"
                    ' Columns 3-10 hold the date as year, month and day (4+2+2 digits); CInt
                    ' throws if any part is not numeric.
                    dDATE_Value = DateSerial(CInt(Mid(sImportLineBuffer, 3, 4)), CInt(Mid(sImportLineBuffer, 7, 2)), CInt(Mid(sImportLineBuffer, 9, 2)))
                    dDate_Payment = dDATE_Value
                    sMON_TransferCurrency = "SEK"
                    sMON_InvoiceCurrency = "SEK"
                    sMON_AccountCurrency = "SEK"
                    sMON_OriginallyPaidCurrency = "SEK"
                    ' Payee account from columns 16-31 with leading zeros stripped, e.g.
                    ' "0000001234567890" becomes "1234567890".
                    sE_Account = Trim(Mid(sImportLineBuffer, 16, 16))
                    sE_Account = RemoveLeadingCharacters(sE_Account, "0")
                    ' With Option Strict Off the 12-character text is converted implicitly;
                    ' "000000012500" gives 12500 in hundredths, i.e. 125.00 SEK.
                    nMON_InvoiceAmount = Mid(sImportLineBuffer, 32, 12) 'To centill
                    ' Type "32" amounts are stored negative, so 12500 becomes -12500 while "82"
                    ' stays positive.
                    If Mid(sImportLineBuffer, 1, 2) = "32" Then
                        nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                    End If
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    ' Payer account is columns 44-53 with leading zeros removed; the bank
                    ' reference in columns 54-69 later becomes the invoice's Unique_Id and
                    ' REF_Bank.
                    sI_Account = Trim(Mid(sImportLineBuffer, 44, 10))
                    sI_Account = RemoveLeadingCharacters(sI_Account, "0")
                    sREF_Bank1 = Trim(Mid(sImportLineBuffer, 54, 16))

                    ' All three flags go up together: check the account, build the invoice, then
                    ' read ahead.
                    bAdvanceToNewRecord = True
                    bJustReadNewRecord = True
                    bReadNewRecord = True

                ' A "09" record ends the payment without being consumed.
                Case "09"
                    GoTo NextImportRecord
                Case Else
                    ' BABELERROR - Illegal recordtype
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "16", "", "", 0)

            End Select

            If bAdvanceToNewRecord Then
                'Need to check account number here, as ReadStatic is skipped
                If bProfileInUse Then
                    ' Only when a profile is in use does CheckAccountNo pick the output file id,
                    ' because the usual account check is bypassed for this format.
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' At end of stream the loop stops before the invoice step, so the payment closes with
            ' the fields parsed so far.
            If oFile.AtEndOfStream Then
                'Add data to the last payment!
                GoTo NextImportRecord
            End If

            If bReadNewRecord Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile

                ' Column 80 carries a status code; blank, missing or "0" means no free text is
                ' added.
                If Mid(sImportLineBuffer, 80, 1) <> " " And Mid(sImportLineBuffer, 80, 1) <> "" And Mid(sImportLineBuffer, 80, 1) <> "0" Then
                    sREF_Bank2 = Mid(sImportLineBuffer, 80, 1)
                    oFreeText = oInvoice.Freetexts.Add("")
                    If Mid(sImportLineBuffer, 80, 1) = "1" Then
                        ' Str on the hundredths amount gives whole units, e.g. -12500 / 100 gives
                        ' "-125"; codes other than 1, 2 or 9 leave the added free text empty and
                        ' bExported unchanged.
                        oFreeText.Text = "Täkning saknas - Belopp " & Str(nMON_InvoiceAmount / 100)
                        bExported = True
                    ElseIf Mid(sImportLineBuffer, 80, 1) = "2" Then
                        oFreeText.Text = "AG-kopling saknas - Belopp " & Str(nMON_InvoiceAmount / 100)
                        bExported = True
                    ElseIf Mid(sImportLineBuffer, 80, 1) = "9" Then
                        oFreeText.Text = "Förnyad täckning - Belopp " & Str(nMON_InvoiceAmount / 100)
                        bExported = True
                    End If
                End If

                oInvoice.Unique_Id = sREF_Bank1

                ' For RENNOREN the bank reference becomes the invoice number and a free text, and
                ' Unique_Id is cleared.
                If oCargo.Special = "RENNOREN" Then
                    oInvoice.InvoiceNo = sREF_Bank1
                    oFreeText = oInvoice.Freetexts.Add("")
                    oFreeText.Text = sREF_Bank1
                    oInvoice.Unique_Id = ""
                End If

                oInvoice.ImportFormat = iImportFormat
                oInvoice.REF_Bank = sREF_Bank1
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                ' Marks that this payment already owns its invoice, so the next amount record
                ' exits at the top of the loop.
                bFirstRecord = True
            End If

            If bJustReadNewRecord Then
                ' Reading ahead here is what lets the next loop pass see the following record
                ' type.
                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If

        Loop

NextImportRecord:

        ' Record-level amounts are cleared before the two Add...OnPayment calls; the account and
        ' originally paid amounts then copy whatever nMON_InvoiceAmount holds after those calls.
        nMON_InvoiceAmount = 0
        nMON_TransferredAmount = 0
        AddInvoiceAmountOnPayment()
        AddTransferredAmountOnPayment()
        nMON_AccountAmount = nMON_InvoiceAmount
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount
        ReadAutogiro_Bankgirot = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one SAP PAYEXT payment, possibly with several invoices, and returns the line that
    ''' ended it.
    ''' </summary>
    Private Function ReadSAP_PAYEXT_PEXR2002() As String
        Dim bFirstRecord As Boolean

        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim oClient As valdeNia.Client
        Dim lngRecno As Long
        Dim bReadNewRecord As Boolean
        Dim bAdvanceToNewRecord As Boolean
        Dim bJustReadNewRecord As Boolean
        Dim sOldFreetext As String

        bFirstRecord = False
        sOldFreetext = ""

        Do While True
            bAdvanceToNewRecord = False
            bJustReadNewRecord = False
            ' Defaults to True so every segment not handled specially is consumed and the next
            ' line read.
            bReadNewRecord = True

            StatusCode = "00"
            sFormatType = "SAP_PAYEXT_PEXR2002"

            ' The segment name fills the first 10 columns and is trimmed before matching, so
            ' "E2IDPU1   " matches "E2IDPU1".
            Select Case Trim(Mid(sImportLineBuffer, 1, 10))

                ' The control record ends the payment and is returned unread for the caller to
                ' handle.
                Case "EDI_DC40"
                    bReadNewRecord = False
                    bJustReadNewRecord = False
                    bFirstRecord = True
                    GoTo NextImportRecord

                ' Both flags trigger the invoice block below, which hands this line to
                ' Invoice.Import rather than reading past it.
                Case "E2IDPU1" 'Header payment-record
                    bAdvanceToNewRecord = True
                    bJustReadNewRecord = True

                Case "E2IDKU3002" 'Payee-record
                    ' Columns 97-99 choose the payment type: "502" and "503" are ACH debits (CCD
                    ' and PPD, codes 662 and 663); anything else becomes type "I" with code 150.
                    If Mid(sImportLineBuffer, 97, 3) = "502" Then
                        sE_AccountSuffix = "CCD"
                        sDnBNORTBIPayType = "ACH"
                        sPayType = "D"
                        sPayCode = "662"
                    ElseIf Mid(sImportLineBuffer, 97, 3) = "503" Then
                        sE_AccountSuffix = "PPD"
                        sDnBNORTBIPayType = "ACH"
                        sPayType = "D"
                        sPayCode = "663"
                    Else
                        sPayType = "I"
                        sPayCode = "150"
                    End If
                    ' The same 70-column text in columns 170-239 serves as both bank and own
                    ' reference.
                    sREF_Bank1 = Trim(Mid(sImportLineBuffer, 170, 70))
                    sREF_Own = Trim(Mid(sImportLineBuffer, 170, 70))
                    ' Payment date in columns 89-96 as year, month and day, also used as value
                    ' date.
                    dDate_Payment = DateSerial(CInt(Mid(sImportLineBuffer, 89, 4)), CInt(Mid(sImportLineBuffer, 93, 2)), CInt(Mid(sImportLineBuffer, 95, 2)))
                    dDATE_Value = dDate_Payment

                    bReadNewRecord = True
                    bJustReadNewRecord = False

                Case "E2IDKU5", "E2IDKU5001" 'Amount-record
                    ' Only qualifier "002" in columns 64-66 sets the amount and currency; other
                    ' amount segments are consumed and ignored.
                    If Mid(sImportLineBuffer, 64, 3) = "002" Then
                        ' A decimal point is removed to get hundredths, e.g. "1234.50" gives
                        ' 123450; a whole number is scaled, e.g. "1234" gives 123400.
                        If InStr(Mid(sImportLineBuffer, 67, 18), ".", CompareMethod.Text) > 0 Then 'Port amount as decimal value
                            nMON_InvoiceAmount = Val(Replace(Mid(sImportLineBuffer, 67, 18), ".", "", , , CompareMethod.Text))
                        Else
                            nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 67, 18)) * 100
                        End If
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        sMON_TransferCurrency = Mid(sImportLineBuffer, 85, 3)
                        sMON_InvoiceCurrency = Mid(sImportLineBuffer, 85, 3)
                        sMON_OriginallyPaidCurrency = Mid(sImportLineBuffer, 85, 3)

                    End If

                    bReadNewRecord = True


                Case "E2IDPU5"

                    'Do nothing

                Case "E2EDKA1003" 'Nameaddress-record (Client-address)
                    ' Only qualifier "BE" fills the payee name and address; the third address line
                    ' joins columns 390, 719 and 506 with spaces.
                    If Mid(sImportLineBuffer, 64, 2) = "BE" Then 'Client-record
                        sE_Name = Trim(Mid(sImportLineBuffer, 101, 35))
                        sE_Adr1 = Trim(Mid(sImportLineBuffer, 241, 35))
                        sE_Adr2 = Trim(Mid(sImportLineBuffer, 346, 35))
                        sE_Adr3 = Trim(Mid(sImportLineBuffer, 390, 9)) & " " & Trim(Mid(sImportLineBuffer, 719, 6))
                        sE_Adr3 = sE_Adr3 & " " & Trim(Mid(sImportLineBuffer, 506, 16))
                        ' The KRW test depends on an earlier amount segment in the same payment
                        ' having set the currency.
                        If Not EmptyString(Trim(Mid(sImportLineBuffer, 506, 16))) And sMON_InvoiceCurrency = "KRW" Then
                            sNOTI_NotificationMessageToBank = "PHON" & Trim(Mid(sImportLineBuffer, 506, 16))
                        End If

                    Else 'Do not handle for the moment
                    End If

                Case "E2IDB02002", "E2IDB02003" 'Bank-record
                    ' "BA" carries the payer account (columns 244-273) and its country code
                    ' (columns 241-242).
                    If Mid(sImportLineBuffer, 64, 2) = "BA" Then 'Payer account
                        sI_Account = Trim(Mid(sImportLineBuffer, 244, 30))
                        sI_CountryCode = Mid(sImportLineBuffer, 241, 2)
                        sBANK_AccountCountryCode = Mid(sImportLineBuffer, 241, 2)

                    End If
                    If Mid(sImportLineBuffer, 64, 2) = "BB" Then 'Payeers bank
                        'XNET 04.12.2010 changed So we still check for SWIFT in Type 013
                        If Mid(sImportLineBuffer, 78, 3) = "002" Then
                            ' Qualifier "002" in columns 78-80 means columns 67-77 hold a SWIFT
                            ' code, with an optional branch number in columns 81-91 typed by the
                            ' qualifier in columns 98-100.
                            sBANK_SWIFTCode = Trim(Mid(sImportLineBuffer, 67, 11))
                            eBANK_BranchType = BankBranchType.SWIFT
                            If Not EmptyString(Mid(sImportLineBuffer, 81, 11)) Then
                                sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 81, 11))
                                ' FEDWIRE
                                Select Case Mid(sImportLineBuffer, 98, 3)
                                    Case "003"
                                        eBANK_BranchType = BankBranchType.Fedwire
                                    ' A sort code is kept only when it is exactly 6 characters;
                                    ' otherwise the branch number is cleared and the type stays
                                    ' SWIFT.
                                    Case "013"
                                        ' SORTCODE
                                        If Len(sBANK_BranchNo) = 6 Then
                                            eBANK_BranchType = BankBranchType.SortCode
                                        Else
                                            sBANK_BranchNo = ""
                                        End If
                                    Case Else
                                        ' To catch some exceptions :-)
                                        eBANK_BranchType = BankBranchType.SWIFT
                                End Select
                            End If

                        Else
                            ' Without a SWIFT qualifier, columns 67-77 are read as the branch
                            ' number itself, typed by the qualifier in columns 78-80.
                            sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 67, 11))
                            ' FEDWIRE
                            Select Case Mid(sImportLineBuffer, 78, 3)
                                Case "003"
                                    eBANK_BranchType = BankBranchType.Fedwire
                                Case "013"
                                    ' SORTCODE
                                    eBANK_BranchType = BankBranchType.SortCode
                                Case Else
                                    ' To catch some exceptions :-)
                                    eBANK_BranchType = BankBranchType.SWIFT
                            End Select
                        End If
                        ' Bank country from columns 241-242 is stored both as the third address
                        ' line and as the country code; the payee account comes from columns
                        ' 244-273.
                        sBANK_Name = Trim(Mid(sImportLineBuffer, 101, 35))
                        sBANK_Adr1 = Trim(Mid(sImportLineBuffer, 171, 35))
                        sBANK_Adr2 = Trim(Mid(sImportLineBuffer, 528, 35))
                        sBANK_Adr3 = Trim(Mid(sImportLineBuffer, 241, 2))
                        sBANK_CountryCode = Mid(sImportLineBuffer, 241, 2)
                        sE_Account = Trim(Mid(sImportLineBuffer, 244, 30))
                        ' For KRW payments the second bank address line is sent on to the bank
                        ' prefixed with "ACC".
                        If Not EmptyString(sBANK_Adr2) Then
                            If sMON_InvoiceCurrency = "KRW" Then
                                sNOTI_NotificationMessageToBank = "ACC" & sBANK_Adr2
                            End If
                        End If

                    End If

                Case Else
                    'Do nothing

            End Select

            If bAdvanceToNewRecord Then
                'Need to check account number here, as ReadStatic is skipped
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If oFile.AtEndOfStream Then
                'Add data to the last payment!
                GoTo NextImportRecord
            End If

            ' Invoice.Import consumes the E2IDPU1 line and the lines after it and returns the next
            ' unprocessed line, so no extra read follows.
            If bJustReadNewRecord Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.StatusCode = "00"
                oInvoice.ImportFormat = iImportFormat
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                ' Uses the reference of the most recent payee segment, as read before this
                ' invoice.
                oInvoice.REF_Bank = sREF_Bank1

                bFirstRecord = True
                bReadNewRecord = False
            End If

            If bReadNewRecord Then
                ' Only segments handled in this loop advance the buffer here; the invoice path has
                ' already advanced it.
                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If

        Loop

NextImportRecord:

        ' The invoice total is rolled onto the payment first, then copied into the transferred and
        ' originally paid amounts, with both "amount set" flags raised.
        AddInvoiceAmountOnPayment()
        bAmountSetInvoice = True
        nMON_TransferredAmount = nMON_InvoiceAmount
        bAmountSetTransferred = True
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount

        ReadSAP_PAYEXT_PEXR2002 = sImportLineBuffer

    End Function

End Class

' Turns delimited and fixed-width factoring import lines into the current Payment's fields and
' Invoice children, and can duplicate a Payment's header fields into a new object. Each reader
' handles one buffered line per call, because its loop always ends with Exit Do. It fills Payment
' state, optionally sets iFilenameOut_ID through CheckAccountNo, and adds an Invoice built from
' that same line. It then replaces sImportLineBuffer with the next record and returns it. The two
' customer-file readers use oCargo.PayCode as a toggle between a payer line and a payment line.
' Option Compare Text makes every prefix test here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports valdeNia.BB_SpecialCls
Imports Microsoft.Identity.Client

Partial Public Class Payment

    ' context functions
    Public Function CopyObject() As valdeNia.Payment

        ' Builds the copy by assigning each header field through the new object's public
        ' properties, so any logic in those setters runs on the copied values. Fields not assigned
        ' here, such as sVB_ClientNo and sExtraD1, and child collections like invoices keep
        ' whatever a new Payment starts with.
        Dim newObj As New Payment

        ' The profile is assigned as an object reference, so the original and the copy point at
        ' the same profile.
        newObj.VB_Profile = oProfile
        newObj.StatusCode = sStatusCode
        newObj.StatusText = sStatusText
        newObj.Cancel = bCancel
        newObj.Payment_ID = sPayment_ID
        ' Date fields go through vb_Utils.DateToString because the date properties are set from
        ' strings; the same conversion is used for DATE_Value, ERA_Date and DATE_Initiated.
        newObj.DATE_Payment = vb_Utils.DateToString(dDate_Payment)
        newObj.MON_TransferredAmount = nMON_TransferredAmount
        newObj.MON_TransferCurrency = sMON_TransferCurrency
        newObj.MON_OriginallyPaidAmount = nMON_OriginallyPaidAmount
        newObj.MON_OriginallyPaidCurrency = sMON_OriginallyPaidCurrency
        newObj.REF_Own = sREF_Own
        newObj.REF_Bank1 = sREF_Bank1
        newObj.REF_Bank2 = sREF_Bank2
        newObj.E_AccountPrefix = sE_AccountPrefix
        newObj.E_AccountSuffix = sE_AccountSuffix
        newObj.E_Account = sE_Account
        newObj.E_AccountType = eE_AccountType
        newObj.E_Name = sE_Name
        newObj.e_OrgNo = sE_OrgNo
        newObj.e_Social_Security_Number = sE_Social_Security_Number
        newObj.E_Adr1 = sE_Adr1
        newObj.E_Adr2 = sE_Adr2
        newObj.E_Adr3 = sE_Adr3
        newObj.E_Zip = sE_Zip
        newObj.E_City = sE_City
        newObj.E_CountryCode = sE_CountryCode
        newObj.DATE_Value = vb_Utils.DateToString(dDATE_Value)
        newObj.Priority = bPriority
        newObj.I_Client = sI_Client
        newObj.Text_E_Statement = sText_E_Statement
        newObj.Text_I_Statement = sText_I_Statement
        newObj.Cheque = eCheque
        newObj.ToOwnAccount = bToOwnAccount
        newObj.PayCode = sPayCode
        newObj.PayType = sPayType
        newObj.PayTypeSetInImport = bPayTypeSetInImport
        newObj.DnBNORTBIPayType = sDnBNORTBIPayType
        newObj.I_Account = sI_Account
        newObj.I_AccountType = eI_AccountType
        newObj.I_Name = sI_Name
        newObj.I_Adr1 = sI_Adr1
        newObj.I_Adr2 = sI_Adr2
        newObj.I_Adr3 = sI_Adr3
        newObj.I_Zip = sI_Zip
        newObj.I_City = sI_City
        newObj.I_CountryCode = sI_CountryCode
        newObj.Structured = bStructured
        newObj.MON_AccountCurrency = sMON_AccountCurrency
        newObj.MON_CreditAccountCurrency = sMON_CreditAccountCurrency
        newObj.MON_InvoiceAmount = nMON_InvoiceAmount
        newObj.MON_InvoiceCurrency = sMON_InvoiceCurrency
        newObj.MON_EuroAmount = nMON_EuroAmount
        newObj.MON_AccountExchRate = nMON_AccountExchRate
        newObj.MON_LocalExchRate = nMON_LocalExchRate
        newObj.MON_ChargesAmount = nMON_ChargesAmount
        newObj.MON_ChargesAmountAbroad = nMON_ChargesAmountAbroad
        newObj.MON_LocalExchRateSet = bMON_LocalExchRateSet
        newObj.MON_ChargesCurrency = sMON_ChargesCurrency
        newObj.MON_ChargeMeDomestic = bMON_ChargeMeDomestic
        newObj.MON_ChargeMeAbroad = bMON_ChargeMeAbroad
        newObj.ERA_ExchRateAgreed = nERA_ExchRateAgreed
        newObj.ERA_DealMadeWith = sERA_DealMadeWith
        newObj.ERA_Date = vb_Utils.DateToString(dERA_Date)
        newObj.FRW_ForwardContractRate = nFRW_ForwardContractRate
        newObj.FRW_ForwardContractNo = sFRW_ForwardContractNo
        newObj.NOTI_NotificationMessageToBank = sNOTI_NotificationMessageToBank
        newObj.NOTI_NotificationType = sNOTI_NotificationType
        newObj.NOTI_NotificationParty = iNOTI_NotificationParty
        newObj.NOTI_NotificationAttention = sNOTI_NotificationAttention
        newObj.NOTI_NotificationIdent = sNOTI_NotificationIdent
        newObj.BANK_SWIFTCode = sBANK_SWIFTCode
        newObj.BANK_BranchType = eBANK_BranchType
        newObj.BANK_BranchNo = sBANK_BranchNo
        newObj.BANK_Name = sBANK_Name
        newObj.BANK_Adr1 = sBANK_Adr1
        newObj.BANK_Adr2 = sBANK_Adr2
        newObj.BANK_Adr3 = sBANK_Adr3
        newObj.BANK_CountryCode = sBANK_CountryCode
        newObj.BANK_AccountCountryCode = sBANK_AccountCountryCode
        newObj.BANK_SWIFTCodeCorrBank = sBANK_SWIFTCodeCorrBank
        newObj.BANK_BranchTypeCorrBank = eBANK_BranchTypeCorrBank
        newObj.BANK_BranchNoCorrBank = sBANK_BranchNoCorrBank
        newObj.BANK_I_SWIFTCode = sBANK_I_SWIFTCode
        newObj.BANK_I_BranchType = eBANK_I_BranchType
        newObj.BANK_I_Domestic = bBANK_I_Domestic
        newObj.BANK_NameAddressCorrBank1 = sBANK_NameAddressCorrBank1
        newObj.BANK_NameAddressCorrBank2 = sBANK_NameAddressCorrBank2
        newObj.BANK_NameAddressCorrBank3 = sBANK_NameAddressCorrBank3
        newObj.BANK_NameAddressCorrBank4 = sBANK_NameAddressCorrBank4
        newObj.BANK_CountryCodeCorrBank = sBANK_CountryCodeCorrBank
        newObj.ImportFormat = iImportFormat
        newObj.PaymentMethod = ePaymentMethod
        ' The property name differs from the field: the copy's VB_FilenameOut_ID receives
        ' iFilenameOut_ID, the value CheckAccountNo produces in the readers below.
        newObj.VB_FilenameOut_ID = iFilenameOut_ID
        newObj.MATCH_Matched = eMATCH_Matched
        newObj.VoucherNo = sVoucherNo
        newObj.VoucherType = sVoucherType
        newObj.Exported = bExported
        newObj.ToSpecialReport = bToSpecialReport
        newObj.MATCH_UseoriginalAmountInMatching = bMATCH_UseOriginalAmountInMatching
        newObj.SpecialMark = bSpecialMark
        newObj.DoNotShow = bDoNotShow
        newObj.REF_EndToEnd = sREF_EndToEnd
        newObj.PurposeCode = sPurposeCode
        newObj.UltimateE_Name = sUltimateE_Name
        newObj.UltimateI_Name = sUltimateI_Name
        newObj.CategoryPurposeCode = sCategoryPurposeCode
        newObj.DATE_Initiated = vb_Utils.DateToString(dDATE_Initiated)
        newObj.UltimateE_Adr1 = sUltimateE_Adr1
        newObj.UltimateE_Adr2 = sUltimateE_Adr2
        newObj.UltimateE_Adr3 = sUltimateE_Adr3
        newObj.UltimateE_City = sUltimateE_City
        newObj.UltimateE_Zip = sUltimateE_Zip
        newObj.UltimateE_CountryCode = sUltimateE_CountryCode
        newObj.UltimateI_Adr1 = sUltimateI_Adr1
        newObj.UltimateI_Adr2 = sUltimateI_Adr2
        newObj.UltimateI_Adr3 = sUltimateI_Adr3
        newObj.UltimateI_City = sUltimateI_City
        newObj.UltimateI_Zip = sUltimateI_Zip
        newObj.UltimateI_CountryCode = sUltimateI_CountryCode

        Return newObj
    End Function

    ''' <summary>
    ''' Reads one delimited line that must start with F; and adds it to this payment as a single
    ''' invoice. It then reads the following record and returns it. An S; line stops processing and
    ''' is returned as it came in.
    ''' </summary>
    Private Function ReadZalneniaFactoring() As String
        Dim oInvoice As valdeNia.Invoice
        Dim bAns As Boolean
        Dim bAnswer As Boolean
        Dim bAlreadyUsedB_ClientNo As Boolean
        Dim bAlreadyUsed972 As Boolean
        Dim sTemp As String 'Used in most substr. of a record
        Dim bNewOtherRecord As Boolean
        Dim bCustPayments As Boolean
        Dim bFoundInvoice As Boolean
        Dim bReadNext As Boolean

        Dim bWriteInvoice As Boolean
        Dim bWritePayment As Boolean
        Dim bNewPayment As Boolean
        Dim bLastWasPayment As Boolean
        Dim bFirstOtherAfterPayment As Boolean
        Dim bIsPayment As Boolean


        bNewOtherRecord = False
        bNewPayment = True

        bReadNext = True
        ' The loop runs at most once: either a branch leaves with Exit Do or the closing Exit Do
        ' ends it, so bReadNext never causes a second pass.
        Do While bReadNext

            bWritePayment = False
            bWriteInvoice = False
            bIsPayment = False

            Select Case True

                ' Field 9 is the amount with dots removed before Val, so a field of 12.500 becomes
                ' 12500; Val also accepts a leading minus, keeping negative amounts negative.
                Case Mid$(sImportLineBuffer, 1, 2) = "F;"
                    ' First record in Zalnenia factoring
                    ' ------------------------------------------------------------------------
                    nMON_InvoiceAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 9), ".", ""))
                    sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 10)
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                    ' The amount keeps its sign, and the sign only chooses the pay code: -300
                    ' gives 709, 0 or more gives 701.
                    If nMON_InvoiceAmount < 0 Then
                        sPayCode = "709"
                    Else
                        sPayCode = "701"
                    End If

                    sTemp = xDelim(sImportLineBuffer, ";", 4)
                    ' Only the first six characters of fields 4 and 5 are used, read as a
                    ' two-digit year followed by month and day, with 20 prefixed to make an
                    ' eight-digit year-first string for StringToDate.
                    dDate_Payment = StringToDate("20" & Left$(sTemp, 6))
                    sTemp = xDelim(sImportLineBuffer, ";", 5)
                    dDATE_Value = StringToDate("20" & Left$(sTemp, 6))
                    sE_Name = xDelim(sImportLineBuffer, ";", 7)
                    sE_Adr1 = xDelim(sImportLineBuffer, ";", 8)

                    ' A fixed client number is also used as sI_Account, which CheckAccountNo reads
                    ' below through the I_Account property.
                    sVB_ClientNo = "4779"
                    sI_Account = sVB_ClientNo

                    ' An F; line both creates an invoice and advances the file, so both write
                    ' flags are set together here.
                    sStatusCode = "02"
                    bWritePayment = True
                    bWriteInvoice = True

                ' Leaving here skips CheckAccountNo, the invoice and the read, so the S; line
                ' itself is returned to the caller.
                Case Mid$(sImportLineBuffer, 1, 2) = "S;"
                    ' Stopped here...
                    ' Do nothing with this one.
                    Exit Do

                Case Else

                    ' Any other prefix is reported with the input filename, the raw line and code
                    ' 10010-007, and then falls through to the steps below with whatever state
                    ' earlier lines left behind.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007")

            End Select

            ' bNewPayment starts True and is never cleared, so this runs on each pass that reaches
            ' it whenever bProfileInUse is set.
            If bNewPayment Then
                ' get now or later
                If bProfileInUse Then iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile)
            End If

            ' The invoice is built from sImportLineBuffer before the next record is read into it;
            ' reversing these two blocks would take the customer and invoice numbers from the
            ' following line.
            If bWriteInvoice Then
                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.CustomerNo = xDelim(sImportLineBuffer, ";", 6)
                ' Keeps the last six characters of field 2, so INV0012345 gives 012345; a shorter
                ' field is kept whole.
                oInvoice.InvoiceNo = Right$(xDelim(sImportLineBuffer, ";", 2), 6)
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                oInvoice.ImportFormat = iImportFormat

                bNewPayment = True

                bReadNext = True
            End If

            If bWritePayment Then
                ' Advancing the buffer only when a payment was written leaves non-payment lines
                ' for the caller to handle.
                sImportLineBuffer = ReadZalneniaFactoringRecord(oFile) ' vbbabel.bll.Records.vb
            End If

            Exit Do
        Loop

        ' The returned line is the next unread record after an F; line, or the unchanged buffer
        ' otherwise.
        Return sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads one line of the delimited customer file, where each payment is a pair of lines with
    ''' the same fixed prefix. When oCargo.PayCode is 710 the line is taken as the payer line: it
    ''' fills payer fields and switches the toggle to 701, without reading ahead. Otherwise it is
    ''' the payment line, which fills amounts and dates, adds an invoice, switches back to 710 and
    ''' reads the next record.
    ''' </summary>
    Private Function ReadZalneniaFactoringCustomerFile() As String
        Dim oInvoice As valdeNia.Invoice
        Dim bAns As Boolean
        Dim bAnswer As Boolean
        Dim bAlreadyUsedB_ClientNo As Boolean
        Dim bAlreadyUsed972 As Boolean
        Dim sTemp As String 'Used in most substr. of a record
        Dim bNewOtherRecord As Boolean
        Dim bCustPayments As Boolean
        Dim bFoundInvoice As Boolean
        Dim bReadNext As Boolean

        Dim bWriteInvoice As Boolean
        Dim bWritePayment As Boolean
        Dim bNewPayment As Boolean
        Dim bLastWasPayment As Boolean
        Dim bFirstOtherAfterPayment As Boolean
        Dim bIsPayment As Boolean

        bNewOtherRecord = False
        bNewPayment = True

        bReadNext = True
        Do While bReadNext

            bWritePayment = False
            bWriteInvoice = False
            bIsPayment = False

            Select Case True

                ' The whole ten-character prefix including the semicolon must match, so data lines
                ' are recognised by content and any other line falls to S; or the error branch.
                Case Left$(sImportLineBuffer, 10) = "981161408;"

                    ' oCargo.PayCode carries the pair state between calls. Because this branch
                    ' leaves the buffer unread, a later call on the same unchanged line takes the
                    ' payment branch, now that the toggle is 701.
                    If oCargo.PayCode = "710" Then
                        ' Org number, country code and notification ident are set only on the
                        ' payer line; the payment branch does not overwrite them, so they carry
                        ' into the payment that follows.
                        sE_OrgNo = xDelim(sImportLineBuffer, ";", 3)
                        sE_Name = xDelim(sImportLineBuffer, ";", 5)
                        sE_Adr1 = xDelim(sImportLineBuffer, ";", 6)
                        sE_Zip = xDelim(sImportLineBuffer, ";", 7)
                        sE_City = xDelim(sImportLineBuffer, ";", 8)
                        sNOTI_NotificationIdent = xDelim(sImportLineBuffer, ";", 9)
                        sE_CountryCode = xDelim(sImportLineBuffer, ";", 15)
                        sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 28)
                        sMON_TransferCurrency = sMON_InvoiceCurrency
                        sVB_ClientNo = "0004779"
                        sI_Account = sVB_ClientNo
                        sPayCode = "710"
                        bWritePayment = False
                        oCargo.PayCode = "701"
                        bNewPayment = True
                        bReadNext = True
                    Else

                        ' The amount comes from field 25 with dots removed, so 1.250 becomes 1250,
                        ' and a negative value keeps its sign and selects pay code 709.
                        nMON_InvoiceAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 25), ".", ""))
                        sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 28)
                        sMON_TransferCurrency = sMON_InvoiceCurrency
                        If nMON_InvoiceAmount < 0 Then
                            sPayCode = "709"
                        Else
                            sPayCode = "701"
                        End If

                        sTemp = xDelim(sImportLineBuffer, ";", 20)
                        ' Field 20 is passed to StringToDate as it stands, with no century added.
                        ' An empty field 21 makes the value date equal the payment date.
                        dDate_Payment = StringToDate(sTemp)
                        sTemp = xDelim(sImportLineBuffer, ";", 21)
                        If EmptyString(sTemp) Then
                            dDATE_Value = dDate_Payment
                        Else
                            dDATE_Value = StringToDate(sTemp)
                        End If
                        ' Name and address from the payment line overwrite the values set by the
                        ' payer line, while org number, country and notification ident stay from
                        ' it.
                        sE_Name = xDelim(sImportLineBuffer, ";", 5)
                        sE_Adr1 = xDelim(sImportLineBuffer, ";", 6)
                        sE_Zip = xDelim(sImportLineBuffer, ";", 7)
                        sE_City = xDelim(sImportLineBuffer, ";", 8)

                        sVB_ClientNo = "0004779"
                        sI_Account = sVB_ClientNo

                        sStatusCode = "02"
                        bWritePayment = True
                        ' Resetting to 710 means the next line read is treated as the start of a
                        ' new pair.
                        oCargo.PayCode = "710"
                        bWriteInvoice = True
                        bReadNext = True

                    End If

                Case Left$(sImportLineBuffer, 2) = "S;"
                    ' Stopped here...
                    ' Do nothing with this one.
                    Exit Do

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007")

            End Select

            ' The check runs after the branch, so the final line's values are already loaded into
            ' the payment fields. It exits before CheckAccountNo, the invoice and the read, and
            ' returns that line unchanged.
            If oFile.AtEndOfStream = True Then
                ' Last row (sum) ignore
                Exit Do
            End If

            If bNewPayment Then
                ' get now or later
                If bProfileInUse Then iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile)
            End If


            If bWriteInvoice Then
                oInvoice = oInvoices.Add
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                ' Customer number is field 2 and the invoice number is the last six characters of
                ' field 18, unlike the F; reader, which uses fields 6 and 2.
                oInvoice.CustomerNo = xDelim(sImportLineBuffer, ";", 2)
                oInvoice.InvoiceNo = Right$(xDelim(sImportLineBuffer, ";", 18), 6)
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                oInvoice.ImportFormat = iImportFormat

                bNewPayment = True

                bReadNext = True
            End If

            If bWritePayment Then
                ' As in the first reader, the next record is read only after the invoice has taken
                ' its values from the current line.
                sImportLineBuffer = ReadZalneniaCustomerRecord(oFile) ' vbBabel.bll.Records.vb
            End If

            Exit Do
        Loop

        Return sImportLineBuffer


    End Function

    ''' <summary>
    ''' Reads one fixed-width line and uses the same 710/701 toggle in oCargo.PayCode, but the
    ''' branch is chosen by the toggle alone, with no test of the line's content. sClientNo supplies
    ''' the client number and internal account for both line types.
    ''' </summary>
    Private Function ReadSG_0000778_TalviRaFactoringCustomerFile(ByRef sClientNo As String) As String
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim bAns As Boolean
        Dim bAnswer As Boolean
        Dim bAlreadyUsedB_ClientNo As Boolean
        Dim bAlreadyUsed972 As Boolean
        Dim sTemp As String 'Used in most substr. of a record
        Dim bNewOtherRecord As Boolean
        Dim bCustPayments As Boolean
        Dim bFoundInvoice As Boolean
        Dim bReadNext As Boolean

        Dim bWriteInvoice As Boolean
        Dim bWritePayment As Boolean
        Dim bNewPayment As Boolean
        Dim bLastWasPayment As Boolean
        Dim bFirstOtherAfterPayment As Boolean
        Dim bIsPayment As Boolean

        bNewOtherRecord = False
        bNewPayment = True

        bReadNext = True
        Do While bReadNext

            bWritePayment = False
            bWriteInvoice = False
            bIsPayment = False

            Select Case True

                ' Columns are one-based Mid$ positions; for example the name is columns 28 to 57
                ' and the zip is the four columns from 118.
                Case oCargo.PayCode = "710"
                    ' New
                    sE_OrgNo = "976520831"
                    sE_Name = Mid$(sImportLineBuffer, 28, 30)
                    sE_Adr1 = Mid$(sImportLineBuffer, 58, 30)
                    sE_Adr2 = Mid$(sImportLineBuffer, 88, 30)
                    sE_Zip = Mid$(sImportLineBuffer, 118, 4)
                    sE_City = Mid$(sImportLineBuffer, 122, 30)
                    sNOTI_NotificationAttention = Mid$(sImportLineBuffer, 248, 30)
                    ' The notification ident falls back through three positions: columns 163 to
                    ' 172, then 152 to 162, then 173 to 182, taking the first that is not empty.
                    sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 163, 10)
                    If EmptyString(sNOTI_NotificationIdent) Then sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 152, 11)
                    If EmptyString(sNOTI_NotificationIdent) Then sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 173, 10)
                    sExtraD1 = Mid$(sImportLineBuffer, 245, 3)
                    sE_CountryCode = ""
                    sMON_InvoiceCurrency = "NOK"
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                    sVB_ClientNo = sClientNo
                    sI_Account = sVB_ClientNo
                    sPayCode = "710"
                    bWritePayment = False
                    oCargo.PayCode = "701"
                    ' Neither flag is set, so no invoice is added and the buffer is returned
                    ' unread for the payment branch to use on the next call.
                    bWriteInvoice = False
                    bReadNext = True


                Case Else

                    ' Here we should have all the payments
                    sTemp = Replace(Mid$(sImportLineBuffer, 195, 14), ".", "")
                    ' Dots are removed and a minus anywhere in the field selects 709 and is then
                    ' stripped, so 1.250- gives 1250 with pay code 709. Unlike the delimited
                    ' readers, the stored amount is always non-negative.
                    If InStr(sTemp, "-") > 0 Then
                        sPayCode = "709"
                        sTemp = Replace(sTemp, "-", "")
                    Else
                        sPayCode = "701"
                    End If
                    ' Val skips leading spaces, so the right-aligned amount in columns 195 to 208
                    ' converts without trimming.
                    nMON_InvoiceAmount = Val(sTemp)
                    sMON_InvoiceCurrency = "NOK"
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                    sTemp = Mid$(sImportLineBuffer, 183, 6)
                    ' The six date characters are in day-month-year order and are reordered, with
                    ' 20 prefixed, into an eight-digit year-first string; the value date at column
                    ' 189 is converted the same way.
                    dDate_Payment = StringToDate("20" & Mid$(sTemp, 5, 2) & Mid$(sTemp, 3, 2) & Left$(sTemp, 2))
                    sTemp = Mid$(sImportLineBuffer, 189, 6)
                    dDATE_Value = StringToDate("20" & Mid$(sTemp, 5, 2) & Mid$(sTemp, 3, 2) & Left$(sTemp, 2))
                    ' Name and address are re-read from this line, while org number, notification
                    ' fields, sExtraD1 and the empty country code stay as the payer line set them.
                    sE_Name = Mid$(sImportLineBuffer, 28, 30)
                    sE_Adr1 = Mid$(sImportLineBuffer, 58, 30)
                    sE_Adr2 = Mid$(sImportLineBuffer, 88, 30)
                    sE_Zip = Mid$(sImportLineBuffer, 118, 4)
                    sE_City = Mid$(sImportLineBuffer, 122, 30)

                    sVB_ClientNo = sClientNo
                    sI_Account = sVB_ClientNo

                    sStatusCode = "02"
                    bWritePayment = True
                    oCargo.PayCode = "710"
                    bWriteInvoice = True
                    bReadNext = True

            End Select


            ' This call passes an extra False argument to CheckAccountNo that the delimited
            ' readers do not pass.
            If bNewPayment Then
                ' get now or later
                If bProfileInUse Then iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If


            If bWriteInvoice Then
                ' Customer number is columns 1 to 6 and invoice number columns 7 to 12. Columns 13
                ' to 27 are kept as one freetext line on the invoice.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.CustomerNo = Mid$(sImportLineBuffer, 1, 6)
                oInvoice.InvoiceNo = Mid$(sImportLineBuffer, 7, 6)
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                oFreetext = oInvoice.Freetexts.Add("")
                oFreetext.Text = Mid$(sImportLineBuffer, 13, 15)
                oInvoice.ImportFormat = iImportFormat

                bNewPayment = True

                bReadNext = True
            End If

            If bWritePayment Then
                ' sVB_ClientNo, which holds sClientNo at this point, is passed along with a False
                ' flag when reading the next fixed-width record.
                sImportLineBuffer = Read_0000778_TalviRaRecord(oFile, sVB_ClientNo, False) ' vbBabel.bll.Records.vb
            End If

            Exit Do
        Loop

        Return sImportLineBuffer


    End Function

End Class

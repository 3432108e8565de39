' Helpers for imported payment-file object trees. One reads the first 500 characters of a file
' and, when they start with "UNA", takes the message version that follows the first CREMUL,
' PAYMUL, BANSTA or DEBMUL tag found. Another classifies a format value by its place in the
' FileType enumeration. The copy functions build a deep copy top-down: file, batches, payments,
' invoices, then error objects and freetexts. Each level creates a fresh child, fills it with the
' next copy function, then appends it with VB_AddWithObject. Option Compare Text makes every "="
' string test here, including the "UNA" prefix and the currency match, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles

Partial Module bb_utils

    ''' <summary>
    ''' Returns a version code only when the file content starts with "UNA". Otherwise the function
    ''' result is never assigned, so the caller gets Nothing. eFormat plays no part in the result.
    ''' </summary>
    Public Function DetectVersion(ByRef eFormat As valdeNia.BabelFiles.FileType, ByRef sFilename As String) As String

        Dim oFs As Scripting.FileSystemObject
        Dim oTs As Scripting.TextStream

        oFs = New Scripting.FileSystemObject
        ' The file is read through the COM Scripting runtime rather than System.IO, so the path
        ' must be one that FileSystemObject can open.
        oTs = oFs.OpenTextFile(sFilename, Scripting.IOMode.ForReading)
        Dim sFirstLine As String = String.Empty
        ' On an empty file sFirstLine stays empty, fails the "UNA" test below, and the function
        ' returns Nothing.
        If oTs.AtEndOfStream = False Then
            ' Read takes up to 500 characters regardless of line breaks, so the sample can span
            ' several segments and still contain the message header after the UNA service string.
            sFirstLine = oTs.Read(500)
        End If
        ' The stream is closed before any parsing, so the file handle is released even though the
        ' text is examined afterwards.
        If oTs IsNot Nothing Then
            oTs.Close()
            oTs = Nothing
        End If
        If oFs IsNot Nothing Then
            oFs = Nothing
        End If

        ' Under Option Compare Text, "una" also passes this test. The tags are tried in a fixed
        ' order, so if the sample holds two of them, the earlier branch wins.
        If Left(sFirstLine, 3) = "UNA" Then
            If InStr(sFirstLine, "CREMUL", CompareMethod.Text) > 0 Then
                ' Start is the tag position plus 7: six letters of the tag plus one separator. For
                ' "PAYMUL:D:96A:UN" this takes "D:96A", which is handed to Strip with ":".
                DetectVersion = Strip(Mid(sFirstLine, InStr(sFirstLine, "CREMUL", CompareMethod.Text) + 7, 5), ":")
            ElseIf InStr(sFirstLine, "PAYMUL", CompareMethod.Text) > 0 Then
                DetectVersion = Strip(Mid(sFirstLine, InStr(sFirstLine, "PAYMUL", CompareMethod.Text) + 7, 5), ":")
            ElseIf InStr(sFirstLine, "BANSTA", CompareMethod.Text) > 0 Then
                DetectVersion = Strip(Mid(sFirstLine, InStr(sFirstLine, "BANSTA", CompareMethod.Text) + 7, 5), ":")
            ElseIf InStr(sFirstLine, "DEBMUL", CompareMethod.Text) > 0 Then
                DetectVersion = Strip(Mid(sFirstLine, InStr(sFirstLine, "DEBMUL", CompareMethod.Text) + 7, 5), ":")
            Else
                ' A UNA file that carries none of the four tags within the first 500 characters
                ' falls back to the fixed code "D96A".
                DetectVersion = "D96A"
            End If
        Else
            'Check format of next import format
        End If

    End Function

    ''' <summary>
    ''' True only for enumeration values strictly between UN_Generic and OCR. Both boundary members
    ''' are excluded, so the result depends on the declaration order of FileType.
    ''' </summary>
    Public Function DetectEDI(ByVal eFormat As valdeNia.BabelFiles.FileType) As Boolean
        If eFormat > valdeNia.BabelFiles.FileType.UN_Generic And eFormat < valdeNia.BabelFiles.FileType.OCR Then
            DetectEDI = True
        Else
            DetectEDI = False
        End If
    End Function
    ''' <summary>
    ''' Builds a new BabelFile and copies the file-level properties one by one. It then rebuilds the
    ''' batch list through CopyBatchObject. A property left out of this list keeps whatever value
    ''' the BabelFile constructor gives it in the copy.
    ''' </summary>
    Public Function CopyBabelFileObject(ByRef oOriginalBabelFile As valdeNia.BabelFile) As valdeNia.BabelFile

        Dim oNewBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch

        oNewBabelFile = New valdeNia.BabelFile()
        oNewBabelFile.VB_Profile = oOriginalBabelFile.VB_Profile
        oNewBabelFile.BankByCode = oOriginalBabelFile.BankByCode
        oNewBabelFile.ClientNo = oOriginalBabelFile.ClientNo
        oNewBabelFile.EDI_MessageNo = oOriginalBabelFile.EDI_MessageNo
        oNewBabelFile.File_id = oOriginalBabelFile.File_id
        oNewBabelFile.FileFromBank = oOriginalBabelFile.FileFromBank
        oNewBabelFile.FilenameIn = oOriginalBabelFile.FilenameIn
        oNewBabelFile.IDENT_Receiver = oOriginalBabelFile.IDENT_Receiver
        oNewBabelFile.IDENT_Sender = oOriginalBabelFile.IDENT_Sender
        oNewBabelFile.ImportFormat = oOriginalBabelFile.ImportFormat
        oNewBabelFile.Index = oOriginalBabelFile.Index
        oNewBabelFile.MON_InvoiceAmount = oOriginalBabelFile.MON_InvoiceAmount
        oNewBabelFile.MON_TransferredAmount = oOriginalBabelFile.MON_TransferredAmount
        oNewBabelFile.No_Of_Records = oOriginalBabelFile.No_Of_Records
        oNewBabelFile.No_Of_Transactions = oOriginalBabelFile.No_Of_Transactions
        oNewBabelFile.RejectsExists = oOriginalBabelFile.RejectsExists
        oNewBabelFile.REPORT_Print = oOriginalBabelFile.REPORT_Print
        oNewBabelFile.REPORT_Screen = oOriginalBabelFile.REPORT_Screen
        oNewBabelFile.Special = oOriginalBabelFile.Special
        oNewBabelFile.StatusCode = oOriginalBabelFile.StatusCode
        oNewBabelFile.VB_FilenameInNo = oOriginalBabelFile.VB_FilenameInNo
        oNewBabelFile.VB_FileSetupID = oOriginalBabelFile.VB_FileSetupID
        oNewBabelFile.VB_ProfileInUse = oOriginalBabelFile.VB_ProfileInUse
        oNewBabelFile.Version = oOriginalBabelFile.Version

        ' A new Batches collection is assigned before the loop. The copied batches therefore go
        ' into the new file's own collection rather than one shared with the original.
        oNewBabelFile.Batches = New valdeNia.Batches

        ' Order is kept: batches are appended in the same order the original collection enumerates
        ' them.
        For Each oBatch In oOriginalBabelFile.Batches
            Dim oNewBatch As valdeNia.Batch = New valdeNia.Batch
            ' The child is created here and filled in place by CopyBatchObject, whose own return
            ' value is not used.
            CopyBatchObject(oBatch, oNewBatch)
            oNewBatch = oNewBabelFile.Batches.VB_AddWithObject(oNewBatch)
        Next oBatch
        ' The copy is only handed back after every batch, payment, invoice, error object and
        ' freetext beneath it has been added.
        CopyBabelFileObject = oNewBabelFile

    End Function
    ''' <summary>
    ''' Fills the caller-supplied oEmptyBatch in place and gives it a new Payments collection. The
    ''' function result itself is never assigned, so callers must use the argument, as
    ''' CopyBabelFileObject does.
    ''' </summary>
    Public Function CopyBatchObject(ByRef oOriginalBatch As valdeNia.Batch, ByRef oEmptyBatch As valdeNia.Batch) As valdeNia.Batch

        Dim oPayment As valdeNia.Payment

        oEmptyBatch.VB_Profile = oOriginalBatch.VB_Profile
        oEmptyBatch.Cargo = oOriginalBatch.Cargo
        oEmptyBatch.SequenceNoStart = oOriginalBatch.SequenceNoStart
        oEmptyBatch.SequenceNoEnd = oOriginalBatch.SequenceNoEnd
        oEmptyBatch.Batch_ID = oOriginalBatch.Batch_ID
        oEmptyBatch.StatusCode = oOriginalBatch.StatusCode
        oEmptyBatch.Version = oOriginalBatch.Version
        oEmptyBatch.OperatorID = oOriginalBatch.OperatorID
        oEmptyBatch.FormatType = oOriginalBatch.FormatType
        oEmptyBatch.I_EnterpriseNo = oOriginalBatch.I_EnterpriseNo
        oEmptyBatch.I_Branch = oOriginalBatch.I_Branch
        oEmptyBatch.DATE_Production = oOriginalBatch.DATE_Production
        oEmptyBatch.REF_Bank = oOriginalBatch.REF_Bank
        oEmptyBatch.REF_Own = oOriginalBatch.REF_Own
        oEmptyBatch.MON_TransferredAmount = oOriginalBatch.MON_TransferredAmount
        oEmptyBatch.MON_InvoiceAmount = oOriginalBatch.MON_InvoiceAmount
        oEmptyBatch.ImportFormat = oOriginalBatch.ImportFormat
        oEmptyBatch.MON_BalanceIN = oOriginalBatch.MON_BalanceIN
        oEmptyBatch.MON_BalanceOUT = oOriginalBatch.MON_BalanceOUT

        ' Replacing the collection before the loop means that payments already in oEmptyBatch are
        ' discarded rather than mixed with the copies.
        oEmptyBatch.Payments = New valdeNia.Payments
        For Each oPayment In oOriginalBatch.Payments
            Dim oNewPayment As valdeNia.Payment = New valdeNia.Payment
            CopyPaymentObject(oPayment, oNewPayment)
            oNewPayment = oEmptyBatch.Payments.VB_AddWithObject(oNewPayment)
        Next oPayment

    End Function
    ''' <summary>
    ''' Copies payment fields into oNewPayment in place, then appends copies of its invoices. Index
    ''' is not taken from the original. It is set only when nIndex is above zero, so the default -1,
    ''' or 0, leaves the new payment's own Index as it was.
    ''' </summary>
    Public Function CopyPaymentObject(ByRef oOriginalPayment As valdeNia.Payment, ByRef oNewPayment As valdeNia.Payment, Optional ByVal nIndex As Double = -1) As valdeNia.Payment

        Dim oInvoice As valdeNia.Invoice

        oNewPayment.VB_Profile = oOriginalPayment.VB_Profile
        ' Example: renumbering a payment to position 3 passes nIndex = 3. Any value of 0 or less
        ' keeps the Index the new Payment already had.
        If nIndex > 0 Then
            oNewPayment.Index = nIndex
        End If
        oNewPayment.StatusCode = oOriginalPayment.StatusCode
        oNewPayment.StatusText = oOriginalPayment.StatusText
        oNewPayment.Cancel = oOriginalPayment.Cancel
        oNewPayment.Payment_ID = oOriginalPayment.Payment_ID
        oNewPayment.DATE_Payment = oOriginalPayment.DATE_Payment
        oNewPayment.MON_TransferredAmount = oOriginalPayment.MON_TransferredAmount
        oNewPayment.MON_TransferCurrency = oOriginalPayment.MON_TransferCurrency
        oNewPayment.REF_Own = oOriginalPayment.REF_Own
        oNewPayment.REF_Bank1 = oOriginalPayment.REF_Bank1
        oNewPayment.REF_Bank2 = oOriginalPayment.REF_Bank2
        oNewPayment.E_AccountPrefix = oOriginalPayment.E_AccountPrefix
        oNewPayment.E_AccountSuffix = oOriginalPayment.E_AccountSuffix
        oNewPayment.E_Account = oOriginalPayment.E_Account
        oNewPayment.E_Name = oOriginalPayment.E_Name
        oNewPayment.E_Adr1 = oOriginalPayment.E_Adr1
        oNewPayment.E_Adr2 = oOriginalPayment.E_Adr2
        oNewPayment.E_Adr3 = oOriginalPayment.E_Adr3
        oNewPayment.E_Zip = oOriginalPayment.E_Zip
        oNewPayment.E_City = oOriginalPayment.E_City
        oNewPayment.E_CountryCode = oOriginalPayment.E_CountryCode
        oNewPayment.DATE_Value = oOriginalPayment.DATE_Value
        oNewPayment.Priority = oOriginalPayment.Priority
        oNewPayment.I_Client = oOriginalPayment.I_Client
        oNewPayment.Text_E_Statement = oOriginalPayment.Text_E_Statement
        oNewPayment.Text_I_Statement = oOriginalPayment.Text_I_Statement
        oNewPayment.Cheque = oOriginalPayment.Cheque
        oNewPayment.ToOwnAccount = oOriginalPayment.ToOwnAccount
        oNewPayment.PayCode = oOriginalPayment.PayCode
        oNewPayment.PayType = oOriginalPayment.PayType
        oNewPayment.PayTypeSetInImport = oOriginalPayment.PayTypeSetInImport
        oNewPayment.DnBNORTBIPayType = oOriginalPayment.DnBNORTBIPayType
        oNewPayment.I_Account = oOriginalPayment.I_Account
        oNewPayment.I_Name = oOriginalPayment.I_Name
        oNewPayment.I_Adr1 = oOriginalPayment.I_Adr1
        oNewPayment.I_Adr2 = oOriginalPayment.I_Adr2
        oNewPayment.I_Adr3 = oOriginalPayment.I_Adr3
        oNewPayment.I_Zip = oOriginalPayment.I_Zip
        oNewPayment.I_City = oOriginalPayment.I_City
        oNewPayment.I_CountryCode = oOriginalPayment.I_CountryCode
        oNewPayment.Structured = oOriginalPayment.Structured
        oNewPayment.VB_ClientNo = oOriginalPayment.VB_ClientNo

        oNewPayment.MON_LocalAmount = oOriginalPayment.MON_LocalAmount
        oNewPayment.MON_LocalCurrency = oOriginalPayment.MON_LocalCurrency
        oNewPayment.MON_AccountAmount = oOriginalPayment.MON_AccountAmount
        oNewPayment.MON_AccountCurrency = oOriginalPayment.MON_AccountCurrency
        oNewPayment.MON_InvoiceAmount = oOriginalPayment.MON_InvoiceAmount
        oNewPayment.MON_InvoiceCurrency = oOriginalPayment.MON_InvoiceCurrency
        oNewPayment.MON_EuroAmount = oOriginalPayment.MON_EuroAmount
        oNewPayment.MON_AccountExchRate = oOriginalPayment.MON_AccountExchRate
        oNewPayment.MON_LocalExchRate = oOriginalPayment.MON_LocalExchRate
        oNewPayment.MON_LocalExchRateSet = oOriginalPayment.MON_LocalExchRateSet
        oNewPayment.MON_ChargeMeDomestic = oOriginalPayment.MON_ChargeMeDomestic
        oNewPayment.MON_ChargeMeAbroad = oOriginalPayment.MON_ChargeMeAbroad
        oNewPayment.ERA_ExchRateAgreed = oOriginalPayment.ERA_ExchRateAgreed
        oNewPayment.ERA_DealMadeWith = oOriginalPayment.ERA_DealMadeWith
        oNewPayment.ERA_Date = oOriginalPayment.ERA_Date
        oNewPayment.FRW_ForwardContractRate = oOriginalPayment.FRW_ForwardContractRate
        oNewPayment.FRW_ForwardContractNo = oOriginalPayment.FRW_ForwardContractNo
        oNewPayment.NOTI_NotificationMessageToBank = oOriginalPayment.NOTI_NotificationMessageToBank
        oNewPayment.NOTI_NotificationType = oOriginalPayment.NOTI_NotificationType
        oNewPayment.NOTI_NotificationParty = oOriginalPayment.NOTI_NotificationParty
        oNewPayment.NOTI_NotificationAttention = oOriginalPayment.NOTI_NotificationAttention
        oNewPayment.NOTI_NotificationIdent = oOriginalPayment.NOTI_NotificationIdent

        oNewPayment.BANK_SWIFTCode = oOriginalPayment.BANK_SWIFTCode
        oNewPayment.BANK_BranchType = oOriginalPayment.BANK_BranchType
        oNewPayment.BANK_BranchNo = oOriginalPayment.BANK_BranchNo
        oNewPayment.BANK_Name = oOriginalPayment.BANK_Name
        oNewPayment.BANK_Adr1 = oOriginalPayment.BANK_Adr1
        oNewPayment.BANK_Adr2 = oOriginalPayment.BANK_Adr2
        oNewPayment.BANK_Adr3 = oOriginalPayment.BANK_Adr3
        oNewPayment.BANK_CountryCode = oOriginalPayment.BANK_CountryCode
        oNewPayment.BANK_SWIFTCodeCorrBank = oOriginalPayment.BANK_SWIFTCodeCorrBank
        oNewPayment.BANK_BranchTypeCorrBank = oOriginalPayment.BANK_BranchTypeCorrBank
        oNewPayment.BANK_BranchNoCorrBank = oOriginalPayment.BANK_BranchNoCorrBank

        oNewPayment.BANK_I_SWIFTCode = oOriginalPayment.BANK_I_SWIFTCode
        oNewPayment.BANK_I_BranchType = oOriginalPayment.BANK_I_BranchType
        oNewPayment.BANK_I_Domestic = oOriginalPayment.BANK_I_Domestic
        oNewPayment.BANK_NameAddressCorrBank1 = oOriginalPayment.BANK_NameAddressCorrBank1
        oNewPayment.BANK_NameAddressCorrBank2 = oOriginalPayment.BANK_NameAddressCorrBank2
        oNewPayment.BANK_NameAddressCorrBank3 = oOriginalPayment.BANK_NameAddressCorrBank3
        oNewPayment.BANK_NameAddressCorrBank4 = oOriginalPayment.BANK_NameAddressCorrBank4
        oNewPayment.BANK_CountryCodeCorrBank = oOriginalPayment.BANK_CountryCodeCorrBank
        oNewPayment.ImportFormat = oOriginalPayment.ImportFormat
        oNewPayment.VB_FilenameOut_ID = oOriginalPayment.VB_FilenameOut_ID
        oNewPayment.MATCH_Matched = oOriginalPayment.MATCH_Matched
        oNewPayment.VoucherNo = oOriginalPayment.VoucherNo
        oNewPayment.VoucherType = oOriginalPayment.VoucherType
        oNewPayment.Exported = oOriginalPayment.Exported
        oNewPayment.ToSpecialReport = oOriginalPayment.ToSpecialReport
        oNewPayment.REF_EndToEnd = oOriginalPayment.REF_EndToEnd
        oNewPayment.PurposeCode = oOriginalPayment.PurposeCode
        oNewPayment.UltimateE_Name = oOriginalPayment.UltimateE_Name
        oNewPayment.UltimateI_Name = oOriginalPayment.UltimateI_Name
        oNewPayment.MATCH_HowMatched = oOriginalPayment.MATCH_HowMatched
        oNewPayment.MON_OriginallyPaidAmount = oOriginalPayment.MON_OriginallyPaidAmount
        oNewPayment.MON_OriginallyPaidCurrency = oOriginalPayment.MON_OriginallyPaidCurrency
        oNewPayment.MergeThis = oOriginalPayment.MergeThis
        oNewPayment.MergeCriteria = oOriginalPayment.MergeCriteria
        oNewPayment.MergeID = oOriginalPayment.MergeID

        oNewPayment.ExtraD1 = oOriginalPayment.ExtraD1
        oNewPayment.ExtraD2 = oOriginalPayment.ExtraD2
        oNewPayment.ExtraD3 = oOriginalPayment.ExtraD3

        ' Only the original's Invoices is checked for Nothing. The new payment's Invoices
        ' collection is not replaced, unlike batches and payments, so copies are appended to
        ' whatever collection oNewPayment already holds.
        If Not oOriginalPayment.Invoices Is Nothing Then
            For Each oInvoice In oOriginalPayment.Invoices
                Dim oNewInvoice As valdeNia.Invoice = New valdeNia.Invoice
                ' Invoices are copied in enumeration order, each through CopyInvoiceObject before
                ' being added.
                CopyInvoiceObject(oInvoice, oNewInvoice)
                oNewInvoice = oNewPayment.Invoices.VB_AddWithObject(oNewInvoice)
            Next oInvoice
        End If

    End Function
    ''' <summary>
    ''' Copies invoice fields into oNewInvoice in place and appends copies of its error objects and
    ''' freetexts. With no declared return type under Option Strict Off, the function returns
    ''' Object, and here that is Nothing.
    ''' </summary>
    Public Function CopyInvoiceObject(ByRef oOriginalInvoice As valdeNia.Invoice, ByRef oNewInvoice As valdeNia.Invoice)

        Dim oFreeText As valdeNia.Freetext
        Dim oError As valdeNia.ErrorObject

        oNewInvoice.VB_Profile = oOriginalInvoice.VB_Profile
        oNewInvoice.StatusCode = oOriginalInvoice.StatusCode
        oNewInvoice.Cancel = oOriginalInvoice.Cancel
        oNewInvoice.MON_TransferredAmount = oOriginalInvoice.MON_TransferredAmount
        oNewInvoice.MON_InvoiceAmount = oOriginalInvoice.MON_InvoiceAmount
        oNewInvoice.MON_AccountAmount = oOriginalInvoice.MON_AccountAmount
        oNewInvoice.MON_LocalAmount = oOriginalInvoice.MON_LocalAmount
        oNewInvoice.REF_Own = oOriginalInvoice.REF_Own
        oNewInvoice.REF_Bank = oOriginalInvoice.REF_Bank
        oNewInvoice.Invoice_ID = oOriginalInvoice.Invoice_ID
        oNewInvoice.InvoiceNo = oOriginalInvoice.InvoiceNo
        oNewInvoice.CustomerNo = oOriginalInvoice.CustomerNo
        oNewInvoice.SupplierNo = oOriginalInvoice.SupplierNo
        oNewInvoice.Unique_Id = oOriginalInvoice.Unique_Id
        oNewInvoice.InvoiceDate = oOriginalInvoice.InvoiceDate
        oNewInvoice.STATEBANK_Code = oOriginalInvoice.STATEBANK_Code
        oNewInvoice.STATEBANK_Text = oOriginalInvoice.STATEBANK_Text
        oNewInvoice.STATEBANK_DATE = oOriginalInvoice.STATEBANK_DATE
        oNewInvoice.ImportFormat = oOriginalInvoice.ImportFormat
        oNewInvoice.MATCH_Original = oOriginalInvoice.MATCH_Original
        oNewInvoice.MATCH_Final = oOriginalInvoice.MATCH_Final
        oNewInvoice.MATCH_Matched = oOriginalInvoice.MATCH_Matched
        oNewInvoice.MATCH_MatchType = oOriginalInvoice.MATCH_MatchType
        oNewInvoice.MATCH_ID = oOriginalInvoice.MATCH_ID
        oNewInvoice.MATCH_PartlyPaid = oOriginalInvoice.MATCH_PartlyPaid
        oNewInvoice.MATCH_ERPName = oOriginalInvoice.MATCH_ERPName

        ' MyField is copied alongside the other properties, so the copy carries the same value.
        oNewInvoice.MyField = oOriginalInvoice.MyField

        ' Unlike Invoices in CopyPaymentObject, ErrorObjects and Freetexts on the original are
        ' iterated with no Nothing check. Both collections must exist on the source invoice.
        For Each oError In oOriginalInvoice.ErrorObjects
            Dim oNewError As valdeNia.ErrorObject = New valdeNia.ErrorObject
            CopyErrorObject(oError, oNewError)
            oNewError = oNewInvoice.ErrorObjects.VB_AddWithObject(oNewError)
        Next oError

        ' Freetexts are appended after the error objects and keep their source order. Qualifier,
        ' Col and Row travel with each text, so position data is preserved.
        For Each oFreeText In oOriginalInvoice.Freetexts
            Dim oNewFreeText As valdeNia.Freetext = New valdeNia.Freetext
            CopyFreetextObject(oFreeText, oNewFreeText)
            oNewFreeText = oNewInvoice.Freetexts.VB_AddWithObject(oNewFreeText)
        Next oFreeText

    End Function
    ''' <summary>
    ''' Copies the four freetext fields into the caller's new object.
    ''' </summary>
    Public Function CopyFreetextObject(ByRef oOriginalFreetext As valdeNia.Freetext, ByRef oNewFreetext As valdeNia.Freetext)
        oNewFreetext.Qualifier = oOriginalFreetext.Qualifier
        oNewFreetext.Col = oOriginalFreetext.Col
        oNewFreetext.Row = oOriginalFreetext.Row
        oNewFreetext.Text = oOriginalFreetext.Text
    End Function
    ''' <summary>
    ''' The parameters are ByVal, but the copied values still reach the caller's oNewError when
    ''' ErrorObject is a reference type, because the same object is modified.
    ''' </summary>
    Public Function CopyErrorObject(ByVal oOriginalError As valdeNia.ErrorObject, ByVal oNewError As valdeNia.ErrorObject)

        oNewError.CollectionLevel = oOriginalError.CollectionLevel
        oNewError.ErrorMessage = oOriginalError.ErrorMessage
        oNewError.ErrorType = oOriginalError.ErrorType
        oNewError.GridColumnName = oOriginalError.GridColumnName
        oNewError.PropertyName = oOriginalError.PropertyName
        oNewError.PropertyValue = oOriginalError.PropertyValue

    End Function


    ''' <summary>
    ''' Returns the invoice amount unless adjustments are enabled and five gates all pass. The
    ''' payment must hold exactly one invoice, and its invoice currency must equal the originally
    ''' paid currency. This invoice's amount must equal the payment's invoice amount. The payment's
    ''' invoice amount must be below the originally paid amount, and the originally paid amount must
    ''' be above zero. When those gates pass, a matching adjustment row makes the originally paid
    ''' amount the result.
    ''' </summary>
    Public Function FindAmountToUseInMatching(ByRef oPayment As valdeNia.Payment, ByRef oInvoice As valdeNia.Invoice, ByRef aAdjustments(,) As String, ByRef bUseAdjustments As Boolean, ByRef iAdjustmentIndex As Short, ByRef nAdjustmentAmount As Double) As Double

        ' 01.01.2017 - Populated this function with needed code ;-)
        ' Return the amount to use in matching.

        Dim bOK As Boolean
        ' Column index into aAdjustments. Row 0 holds the amount, row 1 the currency and row 2 the
        ' exact-match flag, judged by how the loop reads them.
        Dim i As Integer

        ' Starts False so that, if the loop finds no qualifying row, the fallback after the loop
        ' is taken.
        bOK = False

        If bUseAdjustments Then
            ' 01.01.2020 -
            ' Basic criteria for using adjustments:
            '   - one invoice
            '   - same currency
            '   - invoice and payment amount not the same
            '   - but payment amount larger than invoice amount!
            ' If this is not the case, use invoice amount
            ' In all other cases, it is critical to pay the invoice in totalt;
            '   either as the same amount as specified in the invoice;
            '   or by paying the invoice amount plus maybe some exchange gain / loss.
            ' Exchangegain amount is determined by the %-profile defined
            If oPayment.Invoices.Count = 1 Then
                ' Under Option Compare Text this currency test ignores case.
                If oPayment.MON_InvoiceCurrency = oPayment.MON_OriginallyPaidCurrency Then
                    If oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount Then
                        ' Together with the test below, this guarantees that the paid amount
                        ' exceeds the invoice amount. The difference used in the row checks is
                        ' therefore always positive.
                        If oPayment.MON_InvoiceAmount < oPayment.MON_OriginallyPaidAmount Then
                            If oPayment.MON_OriginallyPaidAmount > 0 Then
                                ' OK, now we can use a Adjustment, if satisfied with the adjustments percentage based on oInvoice total amount
                                If Not Array_IsEmpty(aAdjustments) Then
                                    ' Walks the second dimension, one column per adjustment row.
                                    ' Array_IsEmpty is checked first so that UBound is not called
                                    ' on an empty array.
                                    For i = 0 To UBound(aAdjustments, 2)
                                        ' Only rows whose currency matches the payment's invoice
                                        ' currency are considered, compared case-insensitively.
                                        If aAdjustments(1, i) = oPayment.MON_InvoiceCurrency Then
                                            ' New code 29.12.2017
                                            ' jump to last, if invoiceamncount > paidamount
                                            If aAdjustments(2, i) Then
                                                'HVis bruk % og . Testet 29.12.2017
                                                ' IF statement getting too complex!!
                                                If System.Math.Abs(oPayment.MON_OriginallyPaidAmount - oPayment.MON_InvoiceAmount - Val(aAdjustments(0, i))) < 0.0001 Then
                                                    ' changercode - ok to pay exactly as originally amount
                                                    FindAmountToUseInMatching = oPayment.MON_OriginallyPaidAmount
                                                    ' nAdjustmentAmount is invoice minus paid, so it is
                                                    ' negative. Example: invoice 1000 and paid 1003 give
                                                    ' -3, with the result 1003.
                                                    nAdjustmentAmount = oPayment.MON_InvoiceAmount - oPayment.MON_OriginallyPaidAmount
                                                    ' The chosen row index is handed back through the
                                                    ' ByRef argument, so the caller can read that row's
                                                    ' other columns.
                                                    iAdjustmentIndex = i
                                                    bOK = True
                                                    ' The first qualifying row wins. Later rows with the
                                                    ' same currency are not examined.
                                                    Exit For
                                                End If
                                            Else
                                                ' Non-exact branch: the difference must not exceed
                                                ' the row amount. Example: 1003 paid against 1000
                                                ' with a row amount of "5" gives 3 <= 5, so it
                                                ' passes. With the exact flag set and "5", it fails,
                                                ' because 3 - 5 is not within 0.0001 of zero. Val
                                                ' reads the leading number with "." as the decimal
                                                ' point, and returns 0 for text without one.
                                                If System.Math.Abs(oPayment.MON_OriginallyPaidAmount - oPayment.MON_InvoiceAmount) <= Val(aAdjustments(0, i)) Then
                                                    ' As on the exact branch, the originally paid amount
                                                    ' becomes the amount used in matching.
                                                    FindAmountToUseInMatching = oPayment.MON_OriginallyPaidAmount
                                                    nAdjustmentAmount = oPayment.MON_InvoiceAmount - oPayment.MON_OriginallyPaidAmount
                                                    iAdjustmentIndex = i
                                                    bOK = True
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next i
                                    ' not within limit?
                                    If Not bOK Then
                                        ' No row qualified, so the invoice amount is used.
                                        ' nAdjustmentAmount is left as the caller passed it.
                                        FindAmountToUseInMatching = oInvoice.MON_InvoiceAmount
                                        ' Only this path writes -1. The earlier fallback branches
                                        ' leave iAdjustmentIndex and nAdjustmentAmount untouched,
                                        ' so callers should not read them unless this function set
                                        ' them.
                                        iAdjustmentIndex = -1  ' markerer at vi ikke finner noen i arrayen!
                                    End If
                                Else
                                    ' An empty adjustment array also falls back to the invoice
                                    ' amount, without touching the index or adjustment.
                                    FindAmountToUseInMatching = oInvoice.MON_InvoiceAmount
                                End If
                            Else
                                ' A zero or negative originally paid amount never uses
                                ' adjustments.
                                FindAmountToUseInMatching = oInvoice.MON_InvoiceAmount
                            End If
                        Else
                            ' The payment's invoice amount is not below the paid amount, so there
                            ' is no overpayment to adjust.
                            FindAmountToUseInMatching = oInvoice.MON_InvoiceAmount
                        End If
                    Else
                        ' This invoice's amount differs from the payment's invoice amount, so the
                        ' invoice amount is used as it stands.
                        FindAmountToUseInMatching = oInvoice.MON_InvoiceAmount
                    End If
                Else
                    ' A currency mismatch between the invoice and the originally paid amount rules
                    ' out an adjustment.
                    FindAmountToUseInMatching = oInvoice.MON_InvoiceAmount
                End If
            Else
                ' A payment with zero or several invoices is always matched on the individual
                ' invoice amount.
                FindAmountToUseInMatching = oInvoice.MON_InvoiceAmount
            End If
        Else
            ' With adjustments switched off, the amount is always the invoice's own amount.
            FindAmountToUseInMatching = oInvoice.MON_InvoiceAmount
        End If

    End Function
    ''' <summary>
    ''' Returns a copy of sString in which every "BB_Name", in any letter case, is replaced by the
    ''' payment's E_Name with outer spaces trimmed. sString is ByVal, so the caller's variable is
    ''' unchanged.
    ''' </summary>
    Public Function ReplaceBBText(ByVal sString As String, ByRef oPayment As Payment) As String

        ' Replace special "texts" in lines with content from the database
        ' Today's replacements:
        '   BB_Name is name of Payers bank (E_Name)

        sString = Replace(sString, "BB_Name", Trim(oPayment.E_Name), , , CompareMethod.Text)

        ' The string is returned even when no placeholder was present, in which case it is
        ' unchanged.
        Return sString

    End Function

End Module

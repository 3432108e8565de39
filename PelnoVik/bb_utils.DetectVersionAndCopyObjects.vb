' Helpers for a payment-file object model. They read the opening characters of an EDIFACT file to
' find its message version, and test whether a numeric format code falls in the EDIFACT range. A
' chain of copy functions builds a separate tree for a BabelFile: file, then batches, then
' payments, then invoices, then error objects and freetexts. Each level creates a new child, fills
' it through the next copy function, and adds it to a freshly created collection on the new
' parent. The file also chooses the amount used to match an invoice against a payment under
' configured adjustments, and fills a name placeholder in user text.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Xml.XPath

Partial Module bb_utils

    ''' <summary>
    ''' Returns the five characters that follow a known message name, passed through Strip with ":".
    ''' For "...PAYMUL:D:96A:UN..." InStr points at the "P", so position +7 lands on the "D" after
    ''' "PAYMUL:", and Mid takes "D:96A". A file that does not start with "UNA" leaves the result
    ''' unassigned, so the function returns Nothing. An empty file does the same.
    ''' </summary>
    Function DetectVersion(ByRef eFormat As valdeNia.BabelFiles.FileType, ByRef sFilename As String) As String
        ' Look at first line of file to detect version in formats as CREMUL, PAYMUL, INNBET.

        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLineOne As String

        ' The arguments are ForReading, False = do not create a missing file, and TristateFalse =
        ' ASCII. A missing file raises an error here.
        oFile = oFs.OpenTextFile(sFilename, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)

        ' Skips the read on an empty file. In that case sLineOne stays Nothing, Left yields "",
        ' and no version is found.
        If Not oFile.AtEndOfStream = True Then
            ' Read takes up to 500 characters, not one line. The "UNA" prefix and the message name
            ' must both fall within that span to be found.
            sLineOne = oFile.Read(500)
        End If
        ' The file is closed before any parsing, so the handle is released even though the text is
        ' examined afterwards.
        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        ' Only text that begins exactly with "UNA" is examined. Any other opening leaves the
        ' result unassigned.
        If Left(sLineOne, 3) = "UNA" Then

            ' The names are tested in a fixed order: CREMUL, PAYMUL, BANSTA, DEBMUL. The first
            ' name in this list that appears anywhere in the text wins, even if another name
            ' occurs earlier in the file.
            If InStr(sLineOne, "CREMUL") > 0 Then
                ' UN,EANCOM euro CREMUL
                DetectVersion = Strip(Mid(sLineOne, InStr(sLineOne, "CREMUL") + 7, 5), ":")

            ElseIf InStr(sLineOne, "PAYMUL") > 0 Then
                ' UN,EANCOM euro PAYMUL
                DetectVersion = Strip(Mid(sLineOne, InStr(sLineOne, "PAYMUL") + 7, 5), ":")

            ElseIf InStr(sLineOne, "BANSTA") > 0 Then
                ' UN,EANCOM euro BANSTA
                DetectVersion = Strip(Mid(sLineOne, InStr(sLineOne, "BANSTA") + 7, 5), ":")

            ElseIf InStr(sLineOne, "DEBMUL") > 0 Then
                ' UN,EANCOM euro DEBMUL
                DetectVersion = Strip(Mid(sLineOne, InStr(sLineOne, "DEBMUL") + 7, 5), ":")

            Else
                ' Any "UNA" file that contains none of the four names gets this fixed version.
                DetectVersion = "D96A"

            End If

        Else
        End If

    End Function
    ''' <summary>
    ''' The bounds are strict. Codes 500 through 999 give True, while 499 and 1000 give False.
    ''' </summary>
    Public Function DetectEDI(ByVal eFormat As valdeNia.BabelFiles.FileType) As Boolean
        ' Will only deal with Norwegian formats
        ' ========================================
        If eFormat > 499 And eFormat < 1000 Then ' EDIFACT
            DetectEDI = True
        Else
            DetectEDI = False
        End If

    End Function

    ''' <summary>
    ''' Builds a new BabelFile with only the properties listed below, then rebuilds its batch tree
    ''' level by level. Properties not listed keep the defaults of a new BabelFile.
    ''' </summary>
    Public Function CopyBabelFileObject(ByRef oOriginalBabelFile As valdeNia.BabelFile) As valdeNia.BabelFile
        'Creates a copy of a babelfile_object

        Dim oNewBabelFile As New valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oNewBatch As valdeNia.Batch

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

        ' A new Batches collection is assigned first, so the copied batches go into their own
        ' collection and not the original's.
        oNewBabelFile.Batches = New valdeNia.Batches
        For Each oBatch In oOriginalBabelFile.Batches
            oNewBatch = New valdeNia.Batch
            ' CopyBatchObject fills oNewBatch in place through its ByRef argument. Its return
            ' value is not used.
            CopyBatchObject(oBatch, oNewBatch)
            oNewBatch = oNewBabelFile.Batches.VB_AddWithObject(oNewBatch)
        Next oBatch

        CopyBabelFileObject = oNewBabelFile

    End Function
    ''' <summary>
    ''' The copy is written into the caller's oEmptyBatch, so the result reaches the caller through
    ''' that argument. The batch's payments are rebuilt in a new Payments collection.
    ''' </summary>
    Public Function CopyBatchObject(ByRef oOriginalBatch As valdeNia.Batch, ByRef oEmptyBatch As valdeNia.Batch) As valdeNia.Batch
        'Creates a copy of a batch_object

        Dim oPayment As valdeNia.Payment
        Dim oNewPayment As valdeNia.Payment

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

        ' The collection is replaced before the loop. Payments already on oEmptyBatch are
        ' therefore dropped, not merged with the copies.
        oEmptyBatch.Payments = New valdeNia.Payments
        For Each oPayment In oOriginalBatch.Payments
            oNewPayment = New valdeNia.Payment
            ' No nIndex is passed here, so the copied payment keeps whatever Index a new Payment
            ' has.
            CopyPaymentObject(oPayment, oNewPayment)
            oNewPayment = oEmptyBatch.Payments.VB_AddWithObject(oNewPayment)
        Next oPayment

    End Function

    ''' <summary>
    ''' Copies the listed payment fields into oNewPayment, then copies each invoice into
    ''' oNewPayment.Invoices. Index is not copied from the original.
    ''' </summary>
    Public Function CopyPaymentObject(ByRef oOriginalPayment As valdeNia.Payment, ByRef oNewPayment As valdeNia.Payment, Optional ByVal nIndex As Double = -1) As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oNewInvoice As valdeNia.Invoice

        oNewPayment.VB_Profile = oOriginalPayment.VB_Profile
        ' Only a positive nIndex is applied. Both the default -1 and 0 leave oNewPayment.Index
        ' untouched.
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

        ' A payment whose Invoices collection is Nothing gets no invoices copied. All of its other
        ' fields are still copied above.
        If Not oOriginalPayment.Invoices Is Nothing Then
            For Each oInvoice In oOriginalPayment.Invoices
                oNewInvoice = New valdeNia.Invoice
                CopyInvoiceObject(oInvoice, oNewInvoice)
                oNewInvoice = oNewPayment.Invoices.VB_AddWithObject(oNewInvoice)
            Next oInvoice
        End If

    End Function

    ''' <summary>
    ''' Copies the listed invoice fields, then rebuilds each error object and freetext in
    ''' oNewInvoice's own collections. Unlike the payment level, these loops have no Nothing check,
    ''' so the original's ErrorObjects and Freetexts must be set.
    ''' </summary>
    Public Function CopyInvoiceObject(ByRef oOriginalInvoice As valdeNia.Invoice, ByRef oNewInvoice As valdeNia.Invoice)
        Dim oErrorObject As valdeNia.ErrorObject
        Dim oNewErrorObject As valdeNia.ErrorObject
        Dim oFreetext As valdeNia.Freetext
        Dim oNewFreetext As valdeNia.Freetext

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
        oNewInvoice.MyField = oOriginalInvoice.MyField

        ' Error objects are copied before freetexts. Within each collection, the copies are added
        ' in the order the original collection enumerates them.
        For Each oErrorObject In oOriginalInvoice.ErrorObjects
            oNewErrorObject = New valdeNia.ErrorObject
            CopyErrorObject(oErrorObject, oNewErrorObject)
            oNewErrorObject = oNewInvoice.ErrorObjects.VB_AddWithObject(oNewErrorObject)
        Next oErrorObject
        For Each oFreetext In oOriginalInvoice.Freetexts
            oNewFreetext = New valdeNia.Freetext
            CopyFreetextObject(oFreetext, oNewFreetext)
            oNewFreetext = oNewInvoice.Freetexts.VB_AddWithObject(oNewFreetext)
        Next oFreetext

    End Function
    ''' <summary>
    ''' Copies only the qualifier, position (Col, Row) and text of a freetext line.
    ''' </summary>
    Public Function CopyFreetextObject(ByRef oOriginalFreetext As valdeNia.Freetext, ByRef oNewFreetext As valdeNia.Freetext)
        oNewFreetext.Qualifier = oOriginalFreetext.Qualifier
        oNewFreetext.Col = oOriginalFreetext.Col
        oNewFreetext.Row = oOriginalFreetext.Row
        oNewFreetext.Text = oOriginalFreetext.Text

    End Function
    ''' <summary>
    ''' Copies six properties of an error object onto oNewError, which the caller has already
    ''' created and adds to its collection afterwards.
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
    ''' By default this returns the invoice's MON_InvoiceAmount. It returns the payment's
    ''' MON_OriginallyPaidAmount only when adjustments are enabled and all of these hold: the
    ''' payment has exactly one invoice; the payment's invoice currency equals its originally paid
    ''' currency; the invoice amount equals the payment's invoice amount; and the originally paid
    ''' amount is positive and larger than the payment's invoice amount. A configured adjustment
    ''' must also accept the difference. On that path, nAdjustmentAmount and iAdjustmentIndex are
    ''' also set.
    ''' </summary>
    Public Function FindAmountToUseInMatching(ByRef oPayment As valdeNia.Payment, ByRef oInvoice As valdeNia.Invoice, ByRef aAdjustments(,) As String, ByRef bUseAdjustments As Boolean, ByRef iAdjustmentIndex As Short, ByRef nAdjustmentAmount As Double) As Double
        Dim nTemp As Double
        Dim bFound As Boolean
        Dim i As Integer

        bFound = False
        ' Logic to find invoiceamount to use in matching
        If bUseAdjustments = True Then
            ' With more than one invoice, the amount cannot be tied to a single invoice, so the
            ' plain invoice amount is used.
            If oPayment.Invoices.Count = 1 Then
                If oPayment.MON_InvoiceCurrency = oPayment.MON_OriginallyPaidCurrency Then
                    If oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount Then
                        ' Only a payment where more was paid than invoiced (after the currency and
                        ' amount checks above) can qualify for an adjustment.
                        If oPayment.MON_InvoiceAmount < oPayment.MON_OriginallyPaidAmount Then
                            If oPayment.MON_OriginallyPaidAmount > 0 Then
                                'Must be equal to a promille adjustment, perc. adjustment or adjustment in amount, not 1:1 payment
                                'Test for adjustments IF setup for it
                                If Not Array_IsEmpty(aAdjustments) Then
                                    ' Each column i of aAdjustments is one rule. Row 0 holds the
                                    ' amount text, read with Val. Row 1 holds the currency code.
                                    ' Row 2 holds the flag text, read with CBool, which must be
                                    ' text CBool accepts such as "True" or "False". The first
                                    ' column that matches ends the loop.
                                    For i = 0 To UBound(aAdjustments, 2) Step 1
                                        If aAdjustments(1, i) = oPayment.MON_InvoiceCurrency Then
                                            ' When the flag is true, the difference must equal the
                                            ' rule amount within 0.0001. Example: paid 1000,
                                            ' invoiced 995, rule "5" gives |1000 - 995 - 5| = 0,
                                            ' which matches. When the flag is false, the rule is a
                                            ' ceiling instead. With rule "10", a difference of 5
                                            ' matches because 5 <= 10.
                                            If CBool(aAdjustments(2, i)) Then
                                                If System.Math.Abs(oPayment.MON_OriginallyPaidAmount - oPayment.MON_InvoiceAmount - Val(aAdjustments(0, i))) < 0.0001 Then
                                                    'we have a match
                                                    ' use the originally paid amount instead of the invoice amount
                                                    nTemp = oPayment.MON_OriginallyPaidAmount
                                                    ' The difference is stored as invoice minus paid, so
                                                    ' it is negative here. In the example, 995 - 1000 =
                                                    ' -5.
                                                    nAdjustmentAmount = oPayment.MON_InvoiceAmount - oPayment.MON_OriginallyPaidAmount
                                                    ' Records which rule column matched, so the caller
                                                    ' can look up the rule that was applied.
                                                    iAdjustmentIndex = CShort(i)
                                                    bFound = True
                                                    Exit For
                                                End If
                                            ElseIf System.Math.Abs(oPayment.MON_OriginallyPaidAmount - oPayment.MON_InvoiceAmount) <= Val(aAdjustments(0, i)) Then
                                                ' within in adjustmentamount?
                                                'we have a match
                                                ' use the originally paid amount instead of the invoice amount
                                                nTemp = oPayment.MON_OriginallyPaidAmount
                                                ' This is the same result as the exact-match branch,
                                                ' but it is reached through the tolerance test.
                                                nAdjustmentAmount = oPayment.MON_InvoiceAmount - oPayment.MON_OriginallyPaidAmount
                                                iAdjustmentIndex = CShort(i)
                                                bFound = True
                                                Exit For
                                            End If
                                        End If
                                    Next i
                                    ' No rule matched the currency and difference, so the method
                                    ' falls back to the invoice amount.
                                    If bFound = False Then
                                        nTemp = oInvoice.MON_InvoiceAmount
                                        ' -1 marks that no rule applied. nAdjustmentAmount is not
                                        ' reset and keeps the caller's value.
                                        iAdjustmentIndex = -1
                                    End If
                                Else
                                    ' No rules are configured, as reported by Array_IsEmpty.
                                    ' iAdjustmentIndex and nAdjustmentAmount are left exactly as
                                    ' the caller passed them, and this holds for every fallback
                                    ' branch below.
                                    nTemp = oInvoice.MON_InvoiceAmount
                                End If
                            Else
                                nTemp = oInvoice.MON_InvoiceAmount
                            End If
                        Else
                            nTemp = oInvoice.MON_InvoiceAmount
                        End If
                    Else
                        nTemp = oInvoice.MON_InvoiceAmount
                    End If
                Else
                    nTemp = oInvoice.MON_InvoiceAmount
                End If
            Else
                nTemp = oInvoice.MON_InvoiceAmount
            End If
        Else
            ' Adjustments are switched off, so the stored invoice amount is always used.
            nTemp = oInvoice.MON_InvoiceAmount
        End If
        FindAmountToUseInMatching = nTemp

    End Function
    ''' <summary>
    ''' Replaces every occurrence of "BB_Name" with the payment's E_Name, trimmed of leading and
    ''' trailing spaces. The arguments are start 1 and count -1, which means all occurrences.
    ''' CompareMethod.Text makes the match case-insensitive, so "bb_name" and "BB_NAME" are replaced
    ''' too. Example: "Paid to bb_name" with E_Name "  X  " gives "Paid to X".
    ''' </summary>
    Public Function ReplaceBBText(ByVal sString As String, ByRef oPayment As valdeNia.Payment) As String
        ' User can enter texts with PelnoVik-symbols that will be replaced by values

        ' List of symbols:
        ' BB_Name: Creditors name
        sString = Replace(sString, "BB_Name", Trim(oPayment.E_Name), 1, -1, CompareMethod.Text)

        ReplaceBBText = sString

    End Function
End Module

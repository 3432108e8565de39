' Both functions append plain-text lines to the file named by sFilenameOut, walking every
' BabelFile, then each of its batches and payments, and for payments its invoices and freetexts.
' WriteBatchInfo writes one padded summary line per payment that IsOCR rejects, built from
' account, date, amount, a reference, payer name and a customer number taken from freetexts.
' WriteItAll writes a tagged, comma-separated line for every BabelFile, batch, payment and
' invoice, plus one line of concatenated freetexts for each invoice. Each function opens the file
' through Scripting.FileSystemObject in append mode and closes it in Finally. Each wraps any
' exception in Payment.PaymentException together with the current payment and the file name.
Option Compare Text
'================================================================================================
'Name: WriteSpecial.vb
'Description:
' Contains specialrutines for writing exportfiles
'
'Created: 29.10.2010
'================================================================================================

Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml.Serialization
Imports valdeNia.Velvera.Sales
Imports System.Reflection

Partial Module WriteSpecial


#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Output line layout, with no separators other than padding: I_Account, the payment date as
    ''' DD.MM.YYYY, the invoice amount to width 15, a reference to width 15, "Nyref:" plus the
    ''' trimmed batch REF_Bank, E_Name to width 35, and finally the customer number text.
    ''' </summary>
    Function WriteBatchInfo(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim dAmount As Double, dSum As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim sSpecial As String
        ' Used for storing Contednts of Freetexts when part of one single line;
        Dim sFreeText As String
        Dim nCounter As Integer
        Dim sTmpConto As String
        Dim sTxt As String

        Dim iFreetextCounter As Short


        Try
            oFs = New Scripting.FileSystemObject
            ' ForAppending keeps any existing content, and the create flag True makes the file if
            ' it is missing, so lines from repeated calls accumulate in one file; TristateFalse
            ' opens it as ASCII.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        ' OCR payments produce no output at all; only the remaining payments get a
                        ' line.
                        If Not IsOCR(oPayment.PayCode) Then

                            '1-Dato
                            sSpecial = oPayment.DATE_Payment
                            ' The account is written unpadded, so the positions of all later
                            ' fields shift with the length of I_Account.
                            sLine = oPayment.I_Account

                            ' DATE_Payment is read as YYYYMMDD: for "20201008", Mid 7,2 gives
                            ' "08", Mid 5,2 gives "10" and Left 4 gives "2020", so the result is
                            ' "08.10.2020".
                            sLine = sLine & Mid$(sSpecial, 7, 2) & "." & Mid$(sSpecial, 5, 2) & "." & Left$(sSpecial, 4)

                            '3-Beløp
                            sLine = sLine & PadLeft(oPayment.MON_InvoiceAmount, 15, " ")

                            '4-Ref
                            If oBatch.Payments.Count = 1 And Not EmptyString(oPayment.REF_Bank1) Then
                                ' The payment's own REF_Bank1 is used only when the batch holds
                                ' exactly one payment and that reference is not empty; otherwise
                                ' the batch REF_Bank is used.
                                sSpecial = oPayment.REF_Bank1
                                ' Strips leading asterisks one at a time and stops at the first
                                ' other character. The original length bounds the loop, which
                                ' gives enough passes for a string made only of asterisks, leaving
                                ' it empty. Example: "**12345" becomes "12345".
                                For nCounter = 1 To Len(sSpecial)
                                    If Left$(sSpecial, 1) = "*" Then
                                        sSpecial = Mid$(sSpecial, 2)
                                    Else
                                        Exit For
                                    End If
                                Next nCounter
                                ' The cleaned reference goes through PadLeft with width 15 and a
                                ' space as the fill character.
                                sLine = sLine & PadLeft(sSpecial, 15, " ")
                            Else

                                ' Multi-payment batches, or payments with no REF_Bank1, take the
                                ' batch reference with leading zeros removed, e.g. "000456"
                                ' becomes "456".
                                sSpecial = oBatch.REF_Bank
                                For nCounter = 1 To Len(sSpecial)
                                    ' Each pass converts only the first character; a "0" is
                                    ' removed and the loop continues, and any other digit ends it.
                                    If CDbl(Left$(sSpecial, 1)) = 0 Then
                                        sSpecial = Mid$(sSpecial, 2)
                                    Else
                                        Exit For
                                    End If
                                Next nCounter
                                sLine = sLine & PadLeft(sSpecial, 15, " ")
                            End If

                            ' Added in both branches, so in the batch-reference case the same
                            ' reference appears twice: once zero-stripped and padded, and once
                            ' trimmed after "Nyref:".
                            sLine = sLine & "Nyref:" & Trim(oBatch.REF_Bank)

                            'Innbet
                            sLine = sLine & PadLeft(oPayment.E_Name, 35, " ")

                            'Kundenr
                            'Grab the Kundenr from original invoice
                            sTmpConto = ""
                            ' Only freetexts with Qualifier below 3, on invoices flagged
                            ' MATCH_Original, contribute to the customer number.
                            iFreetextCounter = 0
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Original Then
                                    For Each oFreeText In oInvoice.Freetexts
                                        If oFreeText.Qualifier < 3 Then
                                            ' The counter is not reset between invoices, so at
                                            ' most two texts are taken for the whole payment. Once
                                            ' two are found, the first qualifying freetext of any
                                            ' later original invoice raises the counter to 3 and
                                            ' exits that invoice's loop.
                                            iFreetextCounter = iFreetextCounter + 1
                                            If iFreetextCounter = 1 Then
                                                ' The first text is right-trimmed, and a second one
                                                ' is appended after a single space, e.g. "1234" and
                                                ' "AB" give "1234 AB".
                                                sTmpConto = RTrim(oFreeText.Text)
                                            ElseIf iFreetextCounter = 2 Then
                                                sTmpConto = sTmpConto & " " & RTrim(oFreeText.Text)
                                            Else
                                                ' Exit For leaves only the freetext loop; the
                                                ' invoice loop keeps running but adds nothing more.
                                                Exit For
                                            End If
                                        End If
                                    Next oFreeText
                                End If
                            Next oInvoice
                            ' 08.10.2020
                            sLine = sLine & sTmpConto
                            ' Exactly one line is written per qualifying payment, with the
                            ' customer number text, which may be empty, at its end.
                            oFile.WriteLine(sLine)

                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch exCall As Exception

            ' oPayment holds the last payment reached when the error happened, or Nothing if the
            ' error came before the first payment, for example when opening the file.
            Throw New Payment.PaymentException("Function: WriteBatchInfo" & vbCrLf & exCall.Message, exCall, oPayment, "", sFilenameOut) 'Raising the error within end methods.
        Finally
            ' Runs on success and on failure, so the stream is closed before the wrapped exception
            ' leaves the function.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            ' Drops the FileSystemObject reference after the stream is closed.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try
    End Function '
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Output order: a BABELFILE line, then for each batch a BATCH line followed by its PAYMENT
    ''' lines, each payment followed by an INVOICE line and a FREETEXT line per invoice. Every
    ''' value, including the last on a line, is followed by ", ".
    ''' </summary>
    Function WriteItAll(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim dAmount As Double, dSum As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim sSpecial As String

        Try
            oFs = New Scripting.FileSystemObject
            ' Opened the same way as in WriteBatchInfo: appending, creating the file if needed,
            ' ASCII.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            For Each oBabelFile In oBabelFiles
                ' One header line per BabelFile, written before any of its batches.
                sLine = "BABELFILE: "
                sLine = sLine & oBabelFile.FilenameIn & ", "
                sLine = sLine & oBabelFile.File_id & ", "
                sLine = sLine & oBabelFile.IDENT_Sender & ", "
                sLine = sLine & oBabelFile.IDENT_Receiver & ", "
                ' CStr formats numbers with the current culture, so decimal separators in the
                ' output follow the machine's regional settings.
                sLine = sLine & CStr(oBabelFile.MON_TransferredAmount) & ", "
                sLine = sLine & CStr(oBabelFile.MON_InvoiceAmount) & ", "
                sLine = sLine & CStr(oBabelFile.No_Of_Transactions) & ", "
                sLine = sLine & CStr(oBabelFile.No_Of_Records) & ", "
                sLine = sLine & oBabelFile.DATE_Production & ", "
                sLine = sLine & CStr(oBabelFile.ImportFormat) & ", "
                sLine = sLine & CStr(oBabelFile.RejectsExists) & ", "
                sLine = sLine & CStr(oBabelFile.VB_FilenameInNo) & ", "
                sLine = sLine & CStr(oBabelFile.FileFromBank) & ", "
                sLine = sLine & oBabelFile.Version & ", "
                sLine = sLine & CStr(oBabelFile.EDI_Format) & ", "
                sLine = sLine & oBabelFile.EDI_MessageNo & ", "
                sLine = sLine & CStr(oBabelFile.VB_FileSetupID) & ", "
                sLine = sLine & CStr(oBabelFile.Index) & ", "
                sLine = sLine & CStr(oBabelFile.BankByCode) & ", "
                sLine = sLine & oBabelFile.StatusCode & ", "
                sLine = sLine & oBabelFile.Special & ", "
                ' Values are concatenated without quoting, so a field that itself contains ", "
                ' cannot be told apart from the separators.
                oFile.WriteLine(sLine)

                For Each oBatch In oBabelFile.Batches
                    ' One line per batch, written before that batch's payments.
                    sLine = "BATCH: "
                    sLine = sLine & oBatch.Batch_ID & ", "
                    sLine = sLine & CStr(oBatch.SequenceNoStart) & ", "
                    sLine = sLine & CStr(oBatch.SequenceNoEnd) & ", "
                    sLine = sLine & oBatch.StatusCode & ", "
                    sLine = sLine & oBatch.Version & ", "
                    sLine = sLine & oBatch.OperatorID & ", "
                    sLine = sLine & oBatch.FormatType & ", "
                    sLine = sLine & oBatch.I_EnterpriseNo & ", "
                    sLine = sLine & oBatch.I_Branch & ", "
                    sLine = sLine & oBatch.DATE_Production & ", "
                    sLine = sLine & oBatch.REF_Own & ", "
                    sLine = sLine & oBatch.REF_Bank & ", "
                    sLine = sLine & CStr(oBatch.MON_TransferredAmount) & ", "
                    sLine = sLine & CStr(oBatch.MON_InvoiceAmount) & ", "
                    sLine = sLine & CStr(oBatch.AmountSetTransferred) & ", "
                    sLine = sLine & CStr(oBatch.AmountSetInvoice) & ", "
                    sLine = sLine & CStr(oBatch.No_Of_Transactions) & ", "
                    sLine = sLine & CStr(oBatch.No_Of_Records) & ", "
                    sLine = sLine & CStr(oBatch.ImportFormat) & ", "
                    oFile.WriteLine(sLine)

                    For Each oPayment In oBatch.Payments
                        'Write the payment to the file
                        sLine = "PAYMENT: "
                        ' Fields are written in a fixed order; anything reading this output by
                        ' position depends on that order.
                        sLine = sLine & oPayment.Payment_ID & ", "
                        sLine = sLine & oPayment.StatusCode & ", "
                        sLine = sLine & CStr(oPayment.Cancel) & ", "
                        sLine = sLine & oPayment.DATE_Payment & ", "
                        sLine = sLine & CStr(oPayment.MON_TransferredAmount) & ", "
                        sLine = sLine & CStr(oPayment.AmountSetInvoice) & ", "
                        sLine = sLine & CStr(oPayment.AmountSetTransferred) & ", "
                        sLine = sLine & oPayment.MON_TransferCurrency & ", "
                        sLine = sLine & CStr(oPayment.MON_OriginallyPaidAmount) & ", "
                        sLine = sLine & oPayment.MON_OriginallyPaidCurrency & ", "
                        sLine = sLine & oPayment.REF_Own & ", "
                        sLine = sLine & oPayment.REF_Bank1 & ", "
                        sLine = sLine & oPayment.REF_Bank2 & ", "
                        sLine = sLine & oPayment.E_Account & ", "
                        sLine = sLine & oPayment.E_AccountPrefix & ", "
                        sLine = sLine & oPayment.E_AccountSuffix & ", "
                        sLine = sLine & oPayment.E_Name & ", "
                        sLine = sLine & oPayment.E_Adr1 & ", "
                        sLine = sLine & oPayment.E_Adr2 & ", "
                        sLine = sLine & oPayment.E_Adr3 & ", "
                        sLine = sLine & oPayment.E_Zip & ", "
                        sLine = sLine & oPayment.E_City & ", "
                        sLine = sLine & oPayment.E_CountryCode & ", "
                        sLine = sLine & oPayment.DATE_Value & ", "
                        sLine = sLine & CStr(oPayment.Priority) & ", "
                        sLine = sLine & oPayment.I_Client & ", "
                        sLine = sLine & oPayment.Text_E_Statement & ", "
                        sLine = sLine & oPayment.Text_I_Statement & ", "
                        sLine = sLine & CStr(oPayment.Cheque) & ", "
                        sLine = sLine & CStr(oPayment.ToOwnAccount) & ", "
                        sLine = sLine & oPayment.PayCode & ", "
                        sLine = sLine & oPayment.PayType & ", "
                        sLine = sLine & oPayment.I_Account & ", "
                        sLine = sLine & oPayment.I_Name & ", "
                        sLine = sLine & oPayment.I_Adr1 & ", "
                        sLine = sLine & oPayment.I_Adr2 & ", "
                        sLine = sLine & oPayment.I_Adr3 & ", "
                        sLine = sLine & oPayment.I_Zip & ", "
                        sLine = sLine & oPayment.I_City & ", "
                        sLine = sLine & oPayment.I_CountryCode & ", "
                        sLine = sLine & CStr(oPayment.Structured) & ", "
                        sLine = sLine & oPayment.VB_ClientNo & ", "
                        sLine = sLine & oPayment.ExtraD1 & ", "
                        sLine = sLine & oPayment.ExtraD2 & ", "
                        sLine = sLine & oPayment.ExtraD3 & ", "
                        sLine = sLine & oPayment.ExtraD4 & ", "
                        sLine = sLine & oPayment.ExtraD5 & ", "
                        sLine = sLine & CStr(oPayment.MON_LocalAmount) & ", "
                        sLine = sLine & oPayment.MON_LocalCurrency & ", "
                        sLine = sLine & CStr(oPayment.MON_AccountAmount) & ", "
                        sLine = sLine & oPayment.MON_AccountCurrency & ", "
                        sLine = sLine & CStr(oPayment.MON_InvoiceAmount) & ", "
                        sLine = sLine & oPayment.MON_InvoiceCurrency & ", "
                        sLine = sLine & CStr(oPayment.MON_EuroAmount) & ", "
                        sLine = sLine & CStr(oPayment.MON_AccountExchRate) & ", "
                        sLine = sLine & CStr(oPayment.MON_LocalExchRate) & ", "
                        sLine = sLine & CStr(oPayment.MON_LocalExchRateSet) & ", "
                        sLine = sLine & CStr(oPayment.MON_EuroExchRate) & ", "
                        sLine = sLine & CStr(oPayment.MON_ChargesAmount) & ", "
                        sLine = sLine & oPayment.MON_ChargesCurrency & ", "
                        sLine = sLine & CStr(oPayment.MON_ChargeMeDomestic) & ", "
                        sLine = sLine & CStr(oPayment.MON_ChargeMeAbroad) & ", "
                        sLine = sLine & CStr(oPayment.ERA_ExchRateAgreed) & ", "
                        sLine = sLine & oPayment.ERA_DealMadeWith & ", "
                        sLine = sLine & CStr(oPayment.FRW_ForwardContractRate) & ", "
                        sLine = sLine & oPayment.FRW_ForwardContractNo & ", "
                        sLine = sLine & oPayment.NOTI_NotificationMessageToBank & ", "
                        sLine = sLine & oPayment.NOTI_NotificationType & ", "
                        sLine = sLine & CStr(oPayment.NOTI_NotificationParty) & ", "
                        sLine = sLine & oPayment.NOTI_NotificationAttention & ", "
                        sLine = sLine & oPayment.NOTI_NotificationIdent & ", "
                        sLine = sLine & oPayment.BANK_SWIFTCode & ", "
                        sLine = sLine & oPayment.BANK_BranchNo & ", "
                        sLine = sLine & oPayment.BANK_Name & ", "
                        sLine = sLine & oPayment.BANK_Adr1 & ", "
                        sLine = sLine & oPayment.BANK_Adr2 & ", "
                        sLine = sLine & oPayment.BANK_Adr3 & ", "
                        sLine = sLine & oPayment.BANK_CountryCode & ", "
                        sLine = sLine & oPayment.BANK_SWIFTCodeCorrBank & ", "
                        sLine = sLine & oPayment.ExtraI1 & ", "
                        sLine = sLine & oPayment.ExtraI2 & ", "
                        sLine = sLine & oPayment.ExtraI3 & ", "
                        sLine = sLine & CStr(oPayment.ImportFormat) & ", "
                        sLine = sLine & CStr(oPayment.VB_FilenameOut_ID) & ", "
                        sLine = sLine & CStr(oPayment.StatusSplittedFreetext) & ", "
                        sLine = sLine & CStr(oPayment.Exported) & ", "
                        sLine = sLine & oPayment.VoucherNo & ", "
                        sLine = sLine & oPayment.VoucherType & ", "
                        sLine = sLine & CStr(oPayment.MATCH_Matched) & ", "
                        sLine = sLine & CStr(oPayment.Unique_PaymentID) & ", "
                        sLine = sLine & oPayment.Unique_ERPID & ", "
                        sLine = sLine & CStr(oPayment.PaymentCounter) & ", "
                        sLine = sLine & oPayment.MATCH_MatchingIDAgainstObservationAccount & ", "
                        sLine = sLine & oPayment.UserID & ", "
                        sLine = sLine & oPayment.MATCH_HowMatched & ", "
                        ' The payment line is written before any of that payment's invoices.
                        oFile.WriteLine(sLine)

                        ' Each invoice produces two lines, the INVOICE line first and then the
                        ' FREETEXT line, even though the freetext text is assembled first.
                        For Each oInvoice In oPayment.Invoices
                            ' Freetext texts are joined with no separator. An invoice without
                            ' freetexts still gets a FREETEXT line holding only the tag.
                            sLine = "FREETEXT: "

                            For Each oFreeText In oInvoice.Freetexts
                                sLine = sLine & oFreeText.Text
                            Next oFreeText
                            ' This tag has no space after the colon, unlike the other record tags,
                            ' so the first invoice value follows it directly.
                            sSpecial = "INVOICE:"
                            sSpecial = sSpecial & oInvoice.Invoice_ID & ", "
                            sSpecial = sSpecial & oInvoice.StatusCode & ", "
                            sSpecial = sSpecial & CStr(oInvoice.Cancel) & ", "
                            sSpecial = sSpecial & CStr(oInvoice.MON_InvoiceAmount) & ", "
                            sSpecial = sSpecial & CStr(oInvoice.MON_TransferredAmount) & ", "
                            sSpecial = sSpecial & CStr(oInvoice.MON_AccountAmount) & ", "
                            sSpecial = sSpecial & CStr(oInvoice.MON_LocalAmount) & ", "
                            sSpecial = sSpecial & CStr(oInvoice.AmountSetTransferred) & ", "
                            sSpecial = sSpecial & CStr(oInvoice.AmountSetInvoice) & ", "
                            sSpecial = sSpecial & oInvoice.REF_Own & ", "
                            sSpecial = sSpecial & oInvoice.REF_Bank & ", "
                            sSpecial = sSpecial & oInvoice.InvoiceNo & ", "
                            sSpecial = sSpecial & oInvoice.CustomerNo & ", "
                            sSpecial = sSpecial & oInvoice.Unique_Id & ", "
                            sSpecial = sSpecial & oInvoice.STATEBANK_Code & ", "
                            sSpecial = sSpecial & oInvoice.STATEBANK_Text & ", "
                            sSpecial = sSpecial & oInvoice.STATEBANK_DATE & ", "
                            sSpecial = sSpecial & oInvoice.Extra1 & ", "
                            sSpecial = sSpecial & CStr(oInvoice.MATCH_Original) & ", "
                            sSpecial = sSpecial & CStr(oInvoice.MATCH_Final) & ", "
                            sSpecial = sSpecial & CStr(oInvoice.MATCH_Matched) & ", "
                            sSpecial = sSpecial & oInvoice.MyField & ", "
                            sSpecial = sSpecial & CStr(oInvoice.MATCH_MatchType) & ", "
                            sSpecial = sSpecial & oInvoice.MATCH_ID & ", "
                            sSpecial = sSpecial & CStr(oInvoice.MATCH_PartlyPaid) & ", "
                            ' The invoice details are written before the freetext line built
                            ' above.
                            oFile.WriteLine(sSpecial)
                            oFile.WriteLine(sLine)
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch exCall As Exception

            ' Wraps the error the same way as WriteBatchInfo, naming this function in the message.
            Throw New Payment.PaymentException("Function: WriteItAll" & vbCrLf & exCall.Message, exCall, oPayment, "", sFilenameOut) 'Raising the error within end methods.
        Finally
            ' Closes the stream whether or not an exception occurred.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try
    End Function

End Module

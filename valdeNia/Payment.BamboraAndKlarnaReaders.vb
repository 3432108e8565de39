Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Linq
Imports valdeNia.BabelFiles
Partial Public Class Payment

    ' *************************************************************************************
    ' Bambora Finnish "Verkkokauppiaan maksuliikenneraportti" ISO-oa2 export XML format
    ' Codeversion 2 for Dinners Club
    ' *************************************************************************************

    Private Function ReadBambora_XML(ByRef nodePayment As System.Xml.XmlNode) As Boolean

        Dim sLine As String
        Dim oInvoice As Invoice
        Dim bReturnValue As Boolean = False

        Try

            ' Pick out values
            ' ================

            sFormatType = "Bambora_XML"
            sPayType = "D" ' Will change for refunds
            sPayCode = "629"

            sI_Account = Me.oCargo.I_Account

            sLine = GetInnerText(nodePayment, "TransactionDate", Nothing)
            If Not sLine = "" Then
                ' The date is expected as eight digits with no separators, read as year (1-4),
                ' month (5-6) and day (7-8). An empty value falls back to today, with the time
                ' dropped by DateSerial.
                dDate_Payment = DateSerial(CInt(Left(sLine, 4)), CInt(Mid(sLine, 5, 2)), CInt(Right(sLine, 2)))
            Else
                dDate_Payment = DateSerial(Year(Now()), Month(Now()), Microsoft.VisualBasic.DateAndTime.Day(Now()))
            End If

            sLine = GetInnerText(nodePayment, "EstimatedSettlementDate", Nothing)
            If Not sLine = "" Then
                dDATE_Value = DateSerial(CInt(Left(sLine, 4)), CInt(Mid(sLine, 5, 2)), CInt(Right(sLine, 2)))
            Else
                dDATE_Value = DateSerial(Year(Now()), Month(Now()), Microsoft.VisualBasic.DateAndTime.Day(Now()))
            End If

            sREF_Bank1 = GetInnerText(nodePayment, "TicketOrReferenceNumber", Nothing)
            sREF_Bank2 = GetInnerText(nodePayment, "BatchID", Nothing)
            sE_Name = GetInnerText(nodePayment, "CardScheme", Nothing)

            ' Amounts included into subnotes;
            sMON_InvoiceCurrency = GetInnerText(nodePayment, "TransactionAmountPresented/@currency", Nothing)
            sMON_TransferCurrency = sMON_InvoiceCurrency


            ' Type of payment TransactionType:
            ' TT-4= Chargeback?

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.Cargo = oCargo
            oInvoice.ImportFormat = iImportFormat
            oInvoice.StatusCode = sStatusCode
            ' The invoice import result becomes this function's return value; any exception goes
            ' to the Catch instead.
            bReturnValue = oInvoice.ImportBambora_XML(nodePayment)

            ' Find FilenameOut_ID
            If bProfileInUse Then
                ' iFilenameOut_ID is only set when a profile is in use; otherwise it keeps its
                ' previous value.
                iFilenameOut_ID = CheckAccountNo(Me.I_Account, sREF_Own, oProfile, False)
            End If

            For Each oInvoice In Me.Invoices
                ' This adds onto the current value of nMON_InvoiceAmount and sums every invoice on
                ' the payment, so the total is right only if the field starts at zero.
                nMON_InvoiceAmount = nMON_InvoiceAmount + oInvoice.MON_InvoiceAmount
            Next oInvoice

            If Me.oCargo.Special = "GARTEVO" Then
                ' Adjust paycode to 510 if only one not set Unique_ID on invoices:
                sPayCode = "510"
                For Each oInvoice In Me.Invoices
                    If vb_Utils.EmptyString(oInvoice.Unique_Id) = True Then
                        sPayCode = "629"
                        Exit For
                    End If
                Next
            End If

            'Need to set a flag because later we add fee to amount received
            '  if not amount set on payment
            bAmountSetInvoice = True
            ' The transferred amount always equals the summed invoice amounts here; the flag above
            ' marks that the amount came from the invoices.
            nMON_TransferredAmount = nMON_InvoiceAmount

        Catch ex As Exception

            If Not nodePayment Is Nothing Then
                ' nodePayment is ByRef, so this also clears the caller's reference before the
                ' error is rethrown.
                nodePayment = Nothing
            End If

            ' The current line buffer and imported file name go with the PaymentException so the
            ' failing input can be found.
            Throw New PaymentException(ex.Message, ex, Me, Me.sImportLineBuffer, FilenameImported(""))

        End Try

        Return bReturnValue

    End Function 'ReadBambora_XML

    ' *************************************************************************************
    ' Bambora CSV-format (Dinners Club)
    ' *************************************************************************************
    Private Function ReadBambora_CSV()

        Dim oInvoice As Invoice
        Dim bOneMatchFound As Boolean

        Dim sDelimeter As String = ";"
        Dim sText As String = ""
        Dim sText_old As String = ""

        ' GARTEVO files use comma-separated fields with a double-quote text qualifier; all others
        ' use semicolons with no qualifier.
        If Me.oCargo.Special = "GARTEVO" Then
            sDelimeter = ","
            sText = """"
        End If

        sFormatType = "Bambora_XML"
        sPayType = "D" ' Will change for refunds
        sPayCode = "629"

        ' Only one innbetaling per fil III.
        ' Set Status
        sStatusCode = "02"

        sText_old = xDelim(Me.sImportLineBuffer, sDelimeter, 2, sText, "", "") 'Transactiondate 2006-05-23T14:10:51
        If sText_old <> "" Then
            ' Field 2 is read as yyyy-MM-dd..., with the year at 1-4, month at 6-7 and day at
            ' 9-10; any time part after that is ignored.
            dDate_Payment = DateSerial(CInt(Left(sText_old, 4)), CInt(Mid(sText_old, 6, 2)), CInt(Mid(sText_old, 9, 2)))
        Else
            dDate_Payment = DateSerial(Year(Now()), Month(Now()), Microsoft.VisualBasic.DateAndTime.Day(Now()))
        End If
        ' by default, set settlementdate = TransactionDate

        sText_old = xDelim(Me.sImportLineBuffer, sDelimeter, 2, sText, "", "") 'EstimatedSettlementDate
        If sText_old <> "" Then
            dDATE_Value = DateSerial(CInt(Left(sText_old, 4)), CInt(Mid(sText_old, 6, 2)), CInt(Mid(sText_old, 9, 2)))
        Else
            dDATE_Value = DateSerial(Year(Now()), Month(Now()), Microsoft.VisualBasic.DateAndTime.Day(Now()))
        End If

        sREF_Bank1 = xDelim(Me.sImportLineBuffer, sDelimeter, 16, sText, "", "") 'TicketOrReferenceNumber
        sREF_Bank2 = xDelim(Me.sImportLineBuffer, sDelimeter, 13, sText, "", "") 'BatchID
        sE_Name = xDelim(Me.sImportLineBuffer, sDelimeter, 13, sText, "", "") 'CardScheme "Dinners Club"

        ' Amounts included into subnotes; ""CardHolderBillingAmount"": "35.06","CardHolderBillingCurrency": "NOK",
        sMON_InvoiceCurrency = xDelim(Me.sImportLineBuffer, sDelimeter, 27, sText, "", "") 'TransactionAmountPresentedCurrency
        sMON_TransferCurrency = sMON_InvoiceCurrency

        sI_Account = xDelim(Me.sImportLineBuffer, sDelimeter, 7, sText, "", "")

        ' Type of payment TransactionType:
        ' TT-4= Chargeback?


        oInvoice = Me.oInvoices.Add("")
        oInvoice.objFile = Me.oFile
        oInvoice.VB_Profile = Me.oProfile
        oInvoice.ImportFormat = iImportFormat
        oInvoice.StatusCode = sStatusCode
        ' This copies whatever nMON_InvoiceAmount holds at this point; the invoice's own Import
        ' call may then set its amount.
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.Cargo = Me.oCargo
        Me.sImportLineBuffer = oInvoice.Import(Me.sImportLineBuffer)

        ' find AccountNo (I_Account), always
        If Me.bProfileInUse Then
            '20.01.2022 - Changed I_Account to Me.I_Account
            Me.iFilenameOut_ID = CheckAccountNo(Me.I_Account, Me.sREF_Own, Me.oProfile, False)
        End If

        ' Stays True only if no invoice has an empty Unique_Id. With no invoices it would also
        ' stay True and give code 510.
        bOneMatchFound = True ' until disproved..

        For Each oInvoice In Me.Invoices
            Me.nMON_InvoiceAmount = Me.nMON_InvoiceAmount + oInvoice.MON_InvoiceAmount
            oInvoice.MON_TransferredAmount = oInvoice.MON_TransferredAmount
            If vb_Utils.EmptyString(oInvoice.Unique_Id) = True Then
                bOneMatchFound = False
            End If
        Next oInvoice

        Me.nMON_TransferredAmount = Me.nMON_InvoiceAmount

        ' Adjust paycode to 510 if all invoices have Unique_ID set:
        If bOneMatchFound Then
            Me.sPayCode = "510"
        End If


        'Need to set a flag because later we add fee to amount received
        '  if not amount set on payment
        Me.bAmountSetInvoice = True
        Me.nMON_TransferredAmount = Me.nMON_InvoiceAmount

        ' The next record is read here and returned, so the caller's loop continues from the line
        ' after this transaction.
        Me.sImportLineBuffer = ReadRecords.ReadGenericRecord(Me.oFile, False)

        AddInvoiceAmountOnPayment()

        Return Me.sImportLineBuffer


    End Function 'ReadBambora_CSV

    ' *************************************************************************************
    ' Klarna XML format
    ' *************************************************************************************

    Private Function ReadKlarna_XML(ByRef nodePayment As System.Xml.XmlNode) As Boolean

        Dim sLine As String
        Dim oInvoice As Invoice

        Try

            ' Pick out values
            ' ================

            sFormatType = "Klarna_XML"
            sPayType = "D" ' Will change for refunds
            sPayCode = "629"

            sI_Account = "0" ' not received at payment level, only at Batch/Transaction level

            sLine = GetInnerText(nodePayment, "transaction_date", Nothing)
            If Not sLine = "" Then
                ' Here the date has separators (yyyy-MM-dd). Right(…, 2) takes the day only if
                ' nothing follows it.
                dDate_Payment = DateSerial(CInt(Left(sLine, 4)), CInt(Mid(sLine, 6, 2)), CInt(Right(sLine, 2)))
            Else
                dDate_Payment = DateSerial(Year(Now()), Month(Now()), Microsoft.VisualBasic.DateAndTime.Day(Now()))
            End If

            ' The value date does not come from the transaction node but from oCargo.Temp, which
            ' must already hold a date string.
            dDATE_Value = StringToDate(oCargo.Temp)

            sREF_Bank1 = GetInnerText(nodePayment, "invoice_number", Nothing)
            sREF_Bank2 = GetInnerText(nodePayment, "type", Nothing) ' currently Klarna in attribute @type, at invoice level

            sE_Name = "Klarna"

            nMON_InvoiceAmount = ConvertToAmount(GetInnerText(nodePayment, "amount", Nothing), "", ",.", True, False)
            nMON_TransferredAmount = nMON_InvoiceAmount
            sMON_InvoiceCurrency = GetInnerText(nodePayment, "currency", Nothing)
            sMON_TransferCurrency = sMON_InvoiceCurrency


            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.Cargo = oCargo
            oInvoice.ImportFormat = iImportFormat
            oInvoice.StatusCode = sStatusCode

            If Me.oCargo.Special = "EVRITOR" Or Me.oCargo.Special = "EVRITOR_KLARNA" Then
                oInvoice.InvoiceNo = GetInnerText(nodePayment, "orderid2", Nothing)
            Else
                oInvoice.InvoiceNo = GetInnerText(nodePayment, "orderid1", Nothing) ' orderid
            End If
            oInvoice.Unique_Id = GetInnerText(nodePayment, "ocr", Nothing)
            If Me.oCargo.Special = "EVRITOR" Or Me.oCargo.Special = "EVRITOR_KLARNA" Then
                oInvoice.Unique_Id = oInvoice.InvoiceNo
            End If

            ' Legg til beløp
            oInvoice.MON_InvoiceAmount = Me.nMON_InvoiceAmount
            oInvoice.MON_TransferredAmount = Me.nMON_TransferredAmount
            oInvoice.MON_Currency = Me.sMON_InvoiceCurrency


            Dim oFreeText As Freetext
            oFreeText = oInvoice.Freetexts.Add("")
            ' The amount is kept in hundredths. For example, 12345 is shown as "123.45", padded on
            ' the left to 12 characters.
            oFreeText.Text = oInvoice.InvoiceNo & "  -  " & _
                                PadLeft(Format(oInvoice.MON_InvoiceAmount / 100, "#,##0.00"), 12, " ")

            ' find AccountNo (I_Account), always
            If Me.bProfileInUse Then
                '20.01.2022 - Changed I_Account to Me.I_Account
                Me.iFilenameOut_ID = CheckAccountNo(Me.I_Account, Me.sREF_Own, Me.oProfile, False)
            End If

            'Need to set a flag because later we add fee to amount received
            '  if not amount set on payment
            Me.bAmountSetInvoice = True
            Me.nMON_TransferredAmount = Me.nMON_InvoiceAmount

        Catch ex As Exception

            If Not nodePayment Is Nothing Then
                nodePayment = Nothing
            End If

            Throw New PaymentException(ex.Message, ex, Me, Me.sImportLineBuffer, FilenameImported(""))

        End Try

        Return True

    End Function 'ReadKlarna_XML

End Class

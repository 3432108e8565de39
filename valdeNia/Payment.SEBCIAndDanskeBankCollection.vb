' Reads two bank file layouts into the current payment: a semicolon-separated SEB incoming-payment
' CSV and a comma-separated Danske Bank collection file. Each reader takes the payment fields from
' the line already held in sImportLineBuffer. It then passes that buffer to Invoice.Import, which
' consumes the following lines and returns the next unread line. The reader returns that line so
' the caller can continue with the next payment. Both readers rely on class state set before the
' call (oFile, oCargo, oProfile, bProfileInUse, iImportFormat, oInvoices), and Option Compare Text
' makes their literal string comparisons case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports valdeNia.BabelFiles

Partial Public Class Payment

    ''' <summary>
    ''' Builds one payment from the current SEB line, imports its invoices, and may collapse them
    ''' into a single invoice when their total differs from the payment amount; returns the next
    ''' unread line.
    ''' </summary>
    Private Function ReadSEB_CI_Incoming() As String
        ' Set before each field is parsed, so the wrapped exception in the Catch block names the
        ' field that failed.
        Dim sErrorString As String
        Try

            Dim oInvoice As Invoice
            Dim bx As Boolean
            Dim bLastDetailvector As Boolean
            Dim bNewDetailVector As Boolean
            Dim sDato As String
            Dim sDelimiter As String
            Dim sFixedDetails As String
            Dim sTxtDelimiter As String
            Dim sTmp As String

            Dim bFoundInvoice As Boolean
            Dim oFreeText As Freetext
            sDelimiter = ";"
            sTxtDelimiter = Chr(34)
            ' False only on the first pass, when sImportLineBuffer holds the payment line itself;
            ' later passes treat the buffer as invoice detail.
            bx = False 'Payment across lines
            bLastDetailvector = False
            Do 'Run through all lines of incoming file
                bFoundInvoice = False
                bNewDetailVector = False
                If Not bx Then  'If at start of file then read first line with Header
                    sFormatType = "SEB_CSV_Innbetaling"

                    ' A value in field 6 starting with DOM marks a domestic payment (D); anything
                    ' else is international (I). Both start with code 150, which may be replaced
                    ' further down.
                    If Left(xDelim(sImportLineBuffer, sDelimiter, 6, sTxtDelimiter, "", ""), 3) = "DOM" Then
                        sPayType = "D"
                        sPayCode = "150"
                    Else
                        sPayType = "I"
                        sPayCode = "150"
                    End If
                    sErrorString = "I_Account"
                    sI_Account = xDelim(sImportLineBuffer, sDelimiter, 1, sTxtDelimiter, "", "")
                    sErrorString = "MON_TransferrCurrency"
                    sMON_TransferCurrency = xDelim(sImportLineBuffer, sDelimiter, 2, sTxtDelimiter, "", "")
                    sMON_InvoiceCurrency = sMON_TransferCurrency

                    sErrorString = "PaymentDate"
                    sDato = Trim(xDelim(sImportLineBuffer, sDelimiter, 3, sTxtDelimiter, "", ""))
                    ' Day comes from characters 1-2, month from 4-5 and year from the last four,
                    ' as in a dd.mm.yyyy layout; a short or non-numeric value makes CInt throw,
                    ' which is reported as PaymentDate.
                    dDate_Payment = DateSerial(CInt(Right(sDato, 4)), CInt(Mid(sDato, 4, 2)), CInt(Left(sDato, 2)))
                    sErrorString = "ValueDate"
                    sDato = Trim(xDelim(sImportLineBuffer, sDelimiter, 4, sTxtDelimiter, "", ""))
                    dDATE_Value = DateSerial(CInt(Right(sDato, 4)), CInt(Mid(sDato, 4, 2)), CInt(Left(sDato, 2)))
                    sErrorString = "MON_InvoiceAmount"
                    ' Spaces are removed before conversion, so a grouped amount such as "1 250,00"
                    ' becomes "1250,00".
                    sTmp = Replace(xDelim(sImportLineBuffer, sDelimiter, 5, sTxtDelimiter, "", ""), " ", "")
                    nMON_InvoiceAmount = ConvertToAmount(sTmp, ",", ".", True, False)
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    sErrorString = "E_Account"
                    sE_Account = xDelim(sImportLineBuffer, sDelimiter, 10, sTxtDelimiter, "", "")
                    sErrorString = "E_Name"
                    sE_Name = xDelim(sImportLineBuffer, sDelimiter, 11, sTxtDelimiter, "", "")
                    sErrorString = "Adresses"
                    ' Field 12 is split again on semicolons to give up to three address lines.
                    sTmp = xDelim(sImportLineBuffer, sDelimiter, 12, sTxtDelimiter, "", "")
                    sE_Adr1 = xDelim(sTmp, ";", 1, "", "", "")
                    sE_Adr2 = xDelim(sTmp, ";", 2, "", "", "")
                    sE_Adr3 = xDelim(sTmp, ";", 3, "", "", "")
                    sErrorString = "PayCode"
                    sFixedDetails = xDelim(sImportLineBuffer, sDelimiter, 13, sTxtDelimiter, "", "")
                    ' A bank giro credit with an empty field 10 (no payer account) becomes D/609,
                    ' and the check below then keeps that code instead of deriving one.
                    If xDelim(sImportLineBuffer, sDelimiter, 6, sTxtDelimiter, "", "").Trim.ToUpper = "BANK GIRO CREDIT" Then
                        If EmptyString(xDelim(sImportLineBuffer, sDelimiter, 10, sTxtDelimiter, "", "")) Then
                            sPayType = "D"
                            sPayCode = "609"
                        End If
                    End If

                    If sPayCode <> "609" Then
                        ' Every other payment gets its code from the details text in field 13,
                        ' mapped through bbSetPayCode with the CREMUL rules.
                        sPayCode = bbSetPayCode(sFixedDetails, "", "CREMUL", True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)
                    End If

                    sErrorString = "REF_BANK1"
                    sREF_Bank1 = xDelim(sImportLineBuffer, sDelimiter, 18, sTxtDelimiter, "", "")
                    sErrorString = "MON_OriginallayPaidAmount"
                    sTmp = Replace(xDelim(sImportLineBuffer, sDelimiter, 21, sTxtDelimiter, "", ""), " ", "")
                    nMON_OriginallyPaidAmount = ConvertToAmount(sTmp, ",", ".", True, False)
                    sErrorString = "MON_OriginallyPaidCurrency"
                    sMON_OriginallyPaidCurrency = xDelim(sImportLineBuffer, sDelimiter, 22, sTxtDelimiter, "", "")
                    sErrorString = "REF_EndToEnd"
                    sREF_EndToEnd = xDelim(sImportLineBuffer, sDelimiter, 23, sTxtDelimiter, "", "")
                    sErrorString = "MON_ChargesCurrency"
                    sMON_ChargesCurrency = xDelim(sImportLineBuffer, sDelimiter, 27, sTxtDelimiter, "", "")
                    sErrorString = "MON_ChargesAmount"
                    sTmp = Replace(xDelim(sImportLineBuffer, sDelimiter, 28, sTxtDelimiter, "", ""), " ", "")
                    nMON_ChargesAmount = ConvertToAmount(sTmp, ",", ".", True, False)
                    bFoundInvoice = True
                    bNewDetailVector = True
                Else
                    'Here with Detailline in File with header read previously
                    If EmptyString(oCargo.Temp) Then
                        ' On later passes, an empty oCargo.Temp ends the payment; otherwise
                        ' another invoice is imported from the current buffer.
                        Exit Do
                    Else
                        bFoundInvoice = True
                    End If
                End If
                ' The account check runs only on the header pass, and its result selects
                ' iFilenameOut_ID for this payment.
                If bNewDetailVector Then
                    sErrorString = "CheckAccountNo"
                    If bProfileInUse Then
                        iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    End If
                End If

                If bFoundInvoice Then
                    sErrorString = "oInvoices.Add"
                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    ' Import reads the invoice lines and hands back the first line it did not
                    ' consume; that line becomes the buffer for the next pass.
                    sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                    'Set invoice across lines:=oInvoice.Invoice_Across
                    bx = True 'Rem EoF within readline
                End If

                If oFile.AtEndOfStream Then
                    sErrorString = "oFile.AtEndOfStream"
                    ' The loop stops only when the stream is exhausted and nothing is left in the
                    ' buffer, so a last buffered line still gets processed.
                    If sImportLineBuffer = vbNullString Then Exit Do
                End If
            Loop

            'Need to add invoice if TotalInvoiceAmount<>TotalPaymentAmount.
            sErrorString = "Checking invoiceAmount, total"
            Dim iTotalInvoiceAmount As Double = 0
            For Each oInvoice In oInvoices
                iTotalInvoiceAmount = iTotalInvoiceAmount + oInvoice.MON_InvoiceAmount
            Next oInvoice

            ' Example: a payment of 1000 with imported invoices of 600 and 300 sums to 900, so the
            ' invoices are replaced by one invoice of 1000.
            If iTotalInvoiceAmount <> nMON_InvoiceAmount Then
                'We must add an extra invoice with the resting amount + withreferences
                sErrorString = "Adding new invoice with restamount"
                Dim sInvoiceNo As String()

                'Add invoiceinfo to placeholder
                Dim lCounter As Long = 0
                For Each oInvoice In oInvoices
                    For Each oFreeText In oInvoice.Freetexts
                        ' The array grows one slot per entry. Each invoice adds its free texts and
                        ' then its Unique_Id joined with InvoiceNo, so two invoices with one free
                        ' text each give four entries.
                        ReDim Preserve sInvoiceNo(lCounter)
                        sInvoiceNo(lCounter) = oFreeText.Text
                        lCounter = lCounter + 1
                    Next oFreeText
                    ReDim Preserve sInvoiceNo(lCounter)
                    sInvoiceNo(lCounter) = oInvoice.Unique_Id & oInvoice.InvoiceNo
                    lCounter = lCounter + 1
                Next oInvoice
                ' The old collection is discarded. Its details survive only as qualifier "1" free
                ' texts on the single new invoice, which carries the full payment and transferred
                ' amounts.
                oInvoices = Nothing
                oInvoices = New Invoices
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.StatusCode = sStatusCode
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                oInvoice.REF_Bank = sREF_Bank1
                oInvoice.REF_Own = sREF_Own
                ' Add invoicenumbers in freetext
                If Not Array_IsEmpty(sInvoiceNo) Then
                    For lCounter = 0 To UBound(sInvoiceNo)
                        oFreeText = oInvoice.Freetexts.Add("")
                        oFreeText.Text = sInvoiceNo(lCounter)
                        oFreeText.Qualifier = "1"
                    Next lCounter
                End If
            End If


            ReadSEB_CI_Incoming = sImportLineBuffer
        Catch ex As Exception
            ' Messages already starting with "(BB" are rethrown unchanged, so context added by an
            ' inner reader is not wrapped a second time.
            If ex.Message.Substring(0, 3) = "(BB" Then
                Throw New Exception(ex.Message)
            Else
                Throw New Exception("(BB) Source: oPayment.ReadSEB_CI_Incoming" & vbCrLf &
                    "ErrorNo: " & Err.Number & vbCrLf &
                "ErrorInfo: " & sErrorString & vbCrLf &
                "ErrorMsgEx: " & ex.Message & vbCrLf &
                "Callstack:" & Environment.StackTrace)
            End If
        End Try



    End Function
    ''' <summary>
    ''' Reads one Danske Bank collection record (invoice type INV01, Norwegian direct debit 201)
    ''' into the payment and imports its invoice; returns the next unread line, or an empty string
    ''' when the record is rejected.
    ''' </summary>
    Private Function ReadDanskeBankCollection() As String
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim bSerialNOSpecified As Boolean

        bx = False 'Payment across lines
        Do
            Dim bBatch As Boolean = False
            Dim bInvoiceData As Boolean
            Dim s As String
            If Not bx Then 'New header, but first read payment
                sPayType = "D"
                sPayCode = "670"
                sFormatType = "DanskeBankCollection"
                ' On rejection, the user gets a message, the buffer is cleared and the loop exits,
                ' so no invoice is added and the caller receives an empty string.
                If Not xDelim(sImportLineBuffer, ",", 6, Chr(34), "", "") = "INV01" Then
                    MsgBox("Kun Invoice (INV01 i felt 6) er støttet i dette importformat")
                    sImportLineBuffer = ""
                    Exit Do
                End If
                If Not xDelim(sImportLineBuffer, ",", 7, Chr(34), "", "") = "201" Then
                    MsgBox("Kun Norwegian direct debit (201 i felt 7) er støttet i dette importformat")
                    sImportLineBuffer = ""
                    Exit Do
                End If

                sREF_Bank1 = xDelim(sImportLineBuffer, ",", 8, Chr(34), "", "")
                sI_Account = xDelim(sImportLineBuffer, ",", 12, Chr(34), "", "")
                'No I_Account with Free warrantor
                If EmptyString(sI_Account) Then sI_Account = oCargo.I_Account

                s = xDelim(sImportLineBuffer, ",", 13, Chr(34), "", "")
                ' An empty date field defaults to today with the time dropped. Otherwise the text
                ' is read as yyyymmdd: year from characters 1-4, month from 5-6, day from the last
                ' two.
                If Len(s) = 0 Then
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.Day(Now))
                Else
                    dDate_Payment = DateSerial(CInt(Left(s, 4)), CInt(Mid(s, 5, 2)), CInt(Right(s, 2)))
                End If

                s = xDelim(sImportLineBuffer, ",", 14, Chr(34), "", "")
                If Len(s) = 0 Then
                    dERA_Date = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.Day(Now))
                Else
                    dERA_Date = DateSerial(CInt(Left(s, 4)), CInt(Mid(s, 5, 2)), CInt(Right(s, 2)))
                End If

                s = xDelim(sImportLineBuffer, ",", 20, Chr(34), "", "")
                If Len(s) = 0 Then
                    dDATE_Value = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.Day(Now))
                Else
                    dDATE_Value = DateSerial(CInt(Left(s, 4)), CInt(Mid(s, 5, 2)), CInt(Right(s, 2)))
                End If

                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ",", 20, Chr(34), "", "")
                sE_Name = xDelim(sImportLineBuffer, ",", 44, Chr(34), "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, ",", 45, Chr(34), "", "")
                sE_Adr2 = xDelim(sImportLineBuffer, ",", 46, Chr(34), "", "")
                sE_Zip = xDelim(sImportLineBuffer, ",", 49, Chr(34), "", "")
                ' With a postal code present, field 50 fills the city and sE_Adr3 is left
                ' untouched; without one, field 47 goes to the third address line.
                If EmptyString(sE_Zip) Then
                    sE_Adr3 = xDelim(sImportLineBuffer, ",", 47, Chr(34), "", "")
                Else
                    sE_City = xDelim(sImportLineBuffer, ",", 50, Chr(34), "", "")
                End If

                bInvoiceData = True
                bBatch = True
                If bSerialNOSpecified Then
                    Do Until oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else
                ' The header branch runs once: on the next pass bx is True and the loop exits, so
                ' each call handles exactly one record and its invoice lines.
                Exit Do
            End If

            If bInvoiceData Then
                If bProfileInUse Then
                    ' Uses the possibly substituted sI_Account, so the oCargo fallback also takes
                    ' part in choosing iFilenameOut_ID.
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bBatch Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                ' StatusCode is copied before Import so the invoice carries the payment's status
                ' while its lines are read.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                'Set invoice across lines:=oInvoice.Invoice_Across
                bx = True 'Rem EoF within readline
            End If

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Then Exit Do
            End If
        Loop

        ' Runs once after the loop, when oInvoices holds every invoice imported for this payment.
        AddInvoiceAmountOnPayment()

        ' Returns whatever line Invoice.Import left unread, which the caller treats as the start
        ' of the next payment.
        ReadDanskeBankCollection = sImportLineBuffer

    End Function

End Class

' Exports payments that are not fully reconciled to a semicolon-separated text file, one row per
' unmatched or adjustment invoice line, with amounts converted by exchange rates read from the ERP
' database. WriteRennoRen_UnMatched loads the rate table through a configured SQL statement and
' writes a header. It then walks files, batches and payments, picks those for the requested client
' and finds the client by receiving account. Each qualifying invoice, with its freetext and a rate
' from RennoRenExchRate, goes to WriteRennoRen_UnmatchedRecord; written invoices are flagged
' Exported, and a payment becomes Exported only when all its final invoices are. Two further
' builders produce fixed-width GL bank and customer records using the same voucher, date fallback
' and conversion, and Option Compare Text makes every string comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.Compatibility

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Builds one fixed-width GL bank line from the batch total: a 'B' marker, voucher, pay date,
    ''' GL account, the total converted by nExchRate, the currency, the unconverted total and a
    ''' debit/credit flag, then blank filler. The voucher comes from sVoucherNo, or from the payment
    ''' when that is empty.
    ''' </summary>
    Private Function WriteRennoRen_GLBankRecord(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oClient As Client, ByVal sGLAccount As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sVoucherNo As String, ByRef nExchRate As Double) As String
        Dim sOut As String = ""
        Dim sPayDate As String

        sOut = "B" & Space(4)

        If EmptyString(sVoucherNo) Then
            sOut = sOut & PadRight(oPayment.VoucherNo, 15, " ")
        Else
            sOut = sOut & PadRight(sVoucherNo, 15, " ")
        End If

        'Find paydate
        sPayDate = ""
        ' "19900101" serves as the no-date value. The value date is preferred over the payment
        ' date here, while the customer record uses the opposite order, and today's date is the
        ' last resort.
        If oPayment.DATE_Value <> "19900101" Then
            sPayDate = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sPayDate = oPayment.DATE_Payment
            Else
                sPayDate = DateToString(Now())
            End If
        End If
        ' The date is not padded here, so the fields after it line up only when the date has eight
        ' characters; the customer record pads it to 8.
        sOut = sOut & sPayDate & " "
        sOut = sOut & PadRight(sGLAccount, 15, " ")
        ' Amounts are held in hundredths. For example, a batch total of 12345 with rate 2 gives
        ' 246.9, formatted as "246.90" and right-aligned in 18 characters. Replacing the comma
        ' forces a dot whatever the current culture's decimal separator is.
        sOut = sOut & PadLeft(Replace(VB6.Format(oBatch.MON_InvoiceAmount * nExchRate / 100, "########0.00"), ",", "."), 18, " ")
        ' The currency code is written only when it has exactly three characters, otherwise "SEK",
        ' so the field keeps its three-character width.
        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sOut = sOut & oPayment.MON_InvoiceCurrency
        Else
            sOut = sOut & "SEK"
        End If
        ' This is the raw total in hundredths with no division or rate, so 12345 is written as
        ' "12345".
        sOut = sOut & PadLeft(oBatch.MON_InvoiceAmount.ToString, 18, " ") & " "
        ' A negative total is flagged "K" and zero or positive "D"; the amount fields keep their
        ' own minus sign.
        If oBatch.MON_InvoiceAmount < 0 Then
            sOut = sOut & "K "
        Else
            sOut = sOut & "D "
        End If
        sOut = sOut & Space(423)

        WriteRennoRen_GLBankRecord = sOut
    End Function
    ''' <summary>
    ''' Builds one fixed-width customer line for a single invoice: a "K  1 " marker, voucher, pay
    ''' date padded to 8, the invoice's MyField, the converted and raw invoice amounts, currency,
    ''' debit/credit flag, the invoice number twice, the payer name, MyField2 and a trailing
    ''' freetext field of 35 characters.
    ''' </summary>
    Private Function WriteRennoRen_CustomerRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal oClient As Client, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAccount As String, ByVal sVoucherNo As String, ByVal sGLResultAccount As String, ByRef nExchRate As Double) As String
        Dim sOut As String = ""
        Dim sPayDate As String

        sOut = "K  1 "
        If EmptyString(sVoucherNo) Then
            sOut = sOut & PadRight(oPayment.VoucherNo, 15, " ")
        Else
            sOut = sOut & PadRight(sVoucherNo, 15, " ")
        End If

        'Find paydate
        sPayDate = ""
        ' The payment date is tried before the value date here, the reverse of the GL bank record.
        If oPayment.DATE_Payment <> "19900101" Then
            sPayDate = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sPayDate = oPayment.DATE_Value
            Else
                sPayDate = DateToString(Now())
            End If
        End If

        sOut = sOut & PadRight(sPayDate, 8, " ") & " "
        sOut = sOut & PadRight(oInvoice.MyField, 15, " ")
        ' Same conversion as in the GL record, but trimmed before padding, so the value stays
        ' right-aligned in 18 characters.
        sOut = sOut & PadLeft(Trim(Replace(VB6.Format(oInvoice.MON_InvoiceAmount * nExchRate / 100, "########0.00"), ",", ".")), 18, " ")
        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sOut = sOut & oPayment.MON_InvoiceCurrency
        Else
            sOut = sOut & "SEK"
        End If
        ' Trim$ turns the Double into text implicitly under Option Strict Off, using the current
        ' culture's formatting.
        sOut = sOut & PadLeft(Trim$(oInvoice.MON_InvoiceAmount), 18, " ") & " "
        If oInvoice.MON_InvoiceAmount < 0 Then
            sOut = sOut & "K "
        Else
            sOut = sOut & "D "
        End If
        ' The invoice number fills two fields, 18 and then 25 characters wide.
        sOut = sOut & PadRight(oInvoice.InvoiceNo, 18, " ")
        sOut = sOut & PadRight(oInvoice.InvoiceNo, 25, " ")
        sOut = sOut & Space(30)
        sOut = sOut & PadRight(oPayment.E_Name, 60, " ")
        sOut = sOut & PadRight(oInvoice.MyField2, 20, " ")
        sOut = sOut & Space(235)
        ' When no freetext is given, the payer account E_Account fills the last field.
        If Not EmptyString(sFreetext) Then
            sOut = sOut & PadRight(sFreetext, 35, " ")
        Else
            sOut = sOut & PadRight(oPayment.E_Account, 35, " ")
        End If


        WriteRennoRen_CustomerRecord = sOut
    End Function

    ''' <summary>
    ''' Writes the unreconciled-payment file and returns True. With bMultiFiles False, every payment
    ''' that is not exported and has a StatusCode other than "-1" qualifies. With True, the payment
    ''' must also match sClientNo, and when sI_Account is given, also that account. Any failure is
    ''' rethrown as a PaymentException and the file is closed.
    ''' </summary>
    Public Function WriteRennoRen_UnMatched(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sClientNo As String) As Boolean
        Dim sOldI_Account As String
        Dim sLine As String
        Dim oTS As StreamWriter = Nothing
        Dim sFreetext As String

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim nCounter As Integer
        Dim sLastFreetext As String
        Dim i As Double
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bFoundClient As Boolean
        Dim bIncludeThis As Boolean
        Dim sClientNumber As String
        Dim bx As Boolean
        Dim bSelectedFile As Boolean
        Dim bSelectedBatch As Boolean
        Dim bSelectedPayment As Boolean
        Dim bFoundMatchedPayment As Boolean
        Dim bConditionA As Boolean
        Dim dPayAmount As Double
        Dim nExchRate As Double = 0

        Dim oDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""

        Dim aStaticArray(,,) As String
        Dim aExchRateArray(2, 0) As Object
        Dim oFileSetup As valdeNia.FileSetup

        Try

            bIncludeThis = False
            bx = False
            sOldI_Account = vbNullString
            sClientNumber = vbNullString
            bFoundMatchedPayment = False

            ' Connect to our database
            oDal = New valdeNia.DAL
            ' Connects to the ERP database for company "1" and profile 1; a failed connection
            ' stops the export with the DAL's own error message.
            oDal.TypeOfDB = DAL.DatabaseType.ERPDB
            oDal.Company_ID = "1"
            oDal.DBProfile_ID = 1
            If oDal.ConnectToDB() = False Then
                Throw New System.Exception(oDal.ErrorMessage)
            End If

            ' Get Exchangerates from statistic source (SCB)
            ' ---------------------------------------------------
            ' -array()  - Static
            ' 1. dimension - Currency (all in KAF_CURRENCY)
            ' 2. dimension - Date
            '---------------------------------------------------
            aStaticArray = GetERPDBInfo(1, 5, -1) '(1=Companyno), (5=Currency table SCB)

            ' Scans the third dimension of the lookup table for the first entry whose field 4 is
            ' "KAF_CURRENCY" and takes its SQL text from field 0.
            For i = 0 To aStaticArray.GetUpperBound(2)
                If aStaticArray(0, 4, i) = "KAF_CURRENCY" Then
                    ' Find the SQL for KAF_CURRENCY
                    sSQL = aStaticArray(0, 0, i)
                    Exit For
                End If
            Next i
            ' Without that SQL no rates can be loaded, so the export stops before the output file
            ' is created.
            If EmptyString(sSQL) Then
                Throw New System.Exception("Det måste anges en SQL for at hente ut valutakurser ")
            End If

            ' Read in exchange rates from KAF_CURRENCY to array
            oDal.SQL = sSQL
            ' A failed execute throws the LRSCommon 45002 text with the DAL error. A query with no
            ' rows leaves the rate array with one empty column, so every foreign currency later
            ' fails its rate lookup.
            If oDal.Reader_Execute(-1) Then
                If oDal.Reader_HasRows Then
                    Do While oDal.Reader_ReadRecord
                        ' Add currency and 1
                        If aExchRateArray(0, 0) <> "" Then
                            ReDim Preserve aExchRateArray(2, UBound(aExchRateArray, 2) + 1)
                        End If
                        aExchRateArray(0, UBound(aExchRateArray, 2)) = oDal.Reader_GetString("valutakod", True)
                        aExchRateArray(1, UBound(aExchRateArray, 2)) = oDal.Reader_GetString("kurs", True)
                        ' Removing the dashes turns a yyyy-mm-dd date into yyyymmdd, the form
                        ' RennoRenExchRate compares against DATE_Payment.
                        aExchRateArray(2, UBound(aExchRateArray, 2)) = Replace(oDal.Reader_GetString("datum", True), "-", "")
                    Loop
                End If
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDal.ErrorMessage)
            End If

            ' Find Clientno if clientno is not passed in
            If EmptyString(sI_Account) Then
                ' Runs only when no account was passed in. It walks every payment and searches the
                ' profile's clients only when the receiving account changes, so sClientNumber ends
                ' up holding the client of the last account it found.
                For Each oBabelFile In oBabelFiles

                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.I_Account <> sOldI_Account Then
                                bFoundClient = False
                                For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                    For Each oClient In oFileSetup.Clients
                                        For Each oaccount In oClient.Accounts
                                            If oPayment.I_Account = oaccount.Account Then
                                                sClientNumber = oClient.ClientNo
                                                sOldI_Account = oPayment.I_Account
                                                bFoundClient = True
                                                Exit For
                                            End If
                                        Next oaccount
                                        If bFoundClient Then Exit For
                                    Next oClient
                                    If bFoundClient Then Exit For
                                Next oFileSetup
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            End If
            ' Cleared so the client lookup in the export loop searches again for the first
            ' selected payment instead of reusing the result above.
            sOldI_Account = vbNullString

            ' The whole file (for all clients) is written thrue one line at the time.
            '--------------------------------------------------------------------------
            oTS = New StreamWriter(sFilenameOut, False)

            ' Write header 
            ' ------------
            sLine = "Leveransref.:;Leveransdatum:;" & _
                    "Buntbelopp:;Mottagarens kontonr:;" & _
                    "Summa ej avstämt;Valuta;" & _
                    "Datum.;Klient:;" & _
                    "Filnamn:;Referens;" & _
                    "Betalarens kontonr.;Summa från betalare SEK;" & _
                    "Summa från betalare UTL;Fritext;" & _
                    "Camt.054 transaktionsløpnummer;" & _
                    "Organisationsnummer;KAF exchange rates;BetSätt"
            ' The header has 18 columns, in the same order as the fields
            ' WriteRennoRen_UnmatchedRecord writes.
            oTS.WriteLine(sLine)

            For Each oBabelFile In oBabelFiles
                bSelectedFile = False

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' The same selection test is repeated at file, batch and payment level;
                        ' the file and batch levels stop at the first payment that passes.
                        If oPayment.StatusCode <> "-1" Then
                            If oPayment.Exported = False Then
                                If bMultiFiles = False Then
                                    bSelectedFile = True
                                Else
                                    'Selected client
                                    If EmptyString(sI_Account) Then
                                        ' With several files and no account given, the client
                                        ' number alone decides. With an account given, the account
                                        ' must match, and the client number must also match unless
                                        ' the payment has none.
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bSelectedFile = True
                                        End If
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bSelectedFile = True
                                                End If
                                            Else
                                                bSelectedFile = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bSelectedFile Then
                                Exit For
                            End If
                        End If
                    Next oPayment
                    If bSelectedFile Then
                        Exit For
                    End If
                Next oBatch
                ' Find total amount Sum of all client in a file
                If bSelectedFile = True Then
                    i = 0
                    For Each oBatch In oBabelFile.Batches
                        bSelectedBatch = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.StatusCode <> "-1" Then
                                If oPayment.Exported = False Then
                                    If bMultiFiles = False Then
                                        bSelectedBatch = True
                                    Else
                                        'Selected client
                                        If EmptyString(sI_Account) Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bSelectedBatch = True
                                            End If
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If Len(oPayment.VB_ClientNo) > 0 Then
                                                    If oPayment.VB_ClientNo = sClientNo Then
                                                        bSelectedBatch = True
                                                    End If
                                                Else
                                                    bSelectedBatch = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bSelectedBatch Then
                                Exit For
                            End If
                        Next oPayment
                        ' Only batches holding at least one selected payment are scanned payment
                        ' by payment.
                        If bSelectedBatch Then

                            bx = False
                            dPayAmount = 0
                            For Each oPayment In oBatch.Payments
                                bSelectedPayment = False
                                If oPayment.StatusCode <> "-1" Then
                                    If oPayment.Exported = False Then
                                        If bMultiFiles = False Then
                                            bSelectedPayment = True
                                        Else
                                            'Selected client
                                            If EmptyString(sI_Account) Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bSelectedPayment = True
                                                End If
                                            Else
                                                If oPayment.I_Account = sI_Account Then
                                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                                        If oPayment.VB_ClientNo = sClientNo Then
                                                            bSelectedPayment = True
                                                        End If
                                                    Else
                                                        bSelectedPayment = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' For a matched payment this overrides the earlier result: it is
                                ' selected only when one of its invoices has MATCH_ID
                                ' "EJAVSTEMDA", whatever its status, export flag or client.
                                If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                                    bSelectedPayment = False
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_ID = "EJAVSTEMDA" Then
                                            bSelectedPayment = True
                                        End If
                                    Next
                                End If

                                ' take with all payments with amount = 0
                                'NOT IMPORTANT THAT ALL INVOICES ARE MATCHED
                                If oPayment.MON_InvoiceAmount = 0 Then
                                    ' A payment with a zero amount is always selected, whatever
                                    ' the tests above decided.
                                    bSelectedPayment = True
                                End If


                                If bSelectedPayment Then
                                    bFoundMatchedPayment = True
                                    ' Find client for the actual account, not the first clients account, NB! same account may be assigned to more than one client
                                    If oPayment.I_Account <> sOldI_Account Then
                                        ' The client is searched only when the account differs
                                        ' from the previous payment's and the payment uses a
                                        ' profile; otherwise bFoundClient and oClient keep their
                                        ' last values. After Exit For, oClient remains the first
                                        ' client whose account list holds the account, and that
                                        ' client is passed on to the record writer.
                                        If oPayment.VB_ProfileInUse Then
                                            bFoundClient = False
                                            For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFileSetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If oPayment.I_Account = oaccount.Account Then
                                                            sOldI_Account = oPayment.I_Account
                                                            bFoundClient = True
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    If bFoundClient Then Exit For
                                                Next oClient
                                                If bFoundClient Then Exit For
                                            Next oFileSetup
                                        End If
                                    End If

                                    If Not bFoundClient Then
                                        ' The error raised here is caught by the Catch below and
                                        ' rethrown as a PaymentException naming this payment.
                                        Err.Raise(12003, "WriteRennoRen_UnMatched", LRS(12003, oPayment.I_Account, Nothing, Nothing)) ' oClient is missing for Account %1
                                    End If
                                    ' all payments with Invoice Amount = Zero are to be handled as UNMATCHED:
                                    ' - ALWAYS include text from ORIGINAL payment
                                    nCounter = 0
                                    sLastFreetext = vbNullString
                                    ' Collects at most two freetexts across all original invoices,
                                    ' because the counter is shared. A third text ends the inner
                                    ' loop, and any later original invoice also stops at its first
                                    ' text.
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreetext In oInvoice.Freetexts
                                                nCounter = nCounter + 1
                                                If nCounter = 1 Then
                                                    sLastFreetext = RTrim(oFreetext.Text)
                                                ElseIf nCounter = 2 Then
                                                    sLastFreetext = sLastFreetext & " " & RTrim(oFreetext.Text)
                                                Else
                                                    Exit For
                                                End If
                                            Next oFreetext
                                        End If
                                    Next
                                    For Each oInvoice In oPayment.Invoices
                                        bConditionA = True
                                        ' Writes final invoices that are unmatched, or all final
                                        ' ones when the payment amount is zero, provided they are
                                        ' not yet exported.
                                        If oInvoice.MATCH_Final = True And (oInvoice.MATCH_Matched = False Or oPayment.MON_InvoiceAmount = 0) And oInvoice.Exported = False Then
                                            ' MATCH_Final = TRUE (UNMATCHED).
                                            sFreetext = sLastFreetext
                                            For Each oFreetext In oInvoice.Freetexts
                                                If oFreetext.Qualifier > 2 Then
                                                    ' Each text with qualifier above 2 is put in front.
                                                    ' For example, texts A and then B with a base of "X"
                                                    ' give "A X" and then "B A X", so the last such text
                                                    ' leads.
                                                    sFreetext = RTrim$(oFreetext.Text) & " " & sFreetext
                                                End If
                                            Next oFreetext
                                            'Moved exchangerate selection to this level
                                            'B4 exchangerate incorrect upon memory overuse due to loops
                                            nExchRate = RennoRenExchRate(aExchRateArray, oPayment)
                                            ' Each call returns one complete semicolon-separated
                                            ' row, written as its own line.
                                            sLine = WriteRennoRen_UnmatchedRecord(oBabelFile, oBatch, oPayment, oInvoice, oClient, sFreetext, nExchRate)
                                            oTS.WriteLine(sLine)

                                            ' Set exported
                                            oInvoice.Exported = True
                                            'reset to false
                                            oInvoice.MATCH_Matched = False
                                        ElseIf oInvoice.MATCH_Final = True And oInvoice.MATCH_Matched = True Then
                                            ' Matched adjustment lines are exported with their
                                            ' MATCH_ID as freetext. The rate is looked up for this
                                            ' payment's currency and date as above.
                                            If oInvoice.MATCH_ID.ToUpper = "EJAVSTEMDA" Or oInvoice.MATCH_ID.ToUpper = "DIFFERENCER" Or oInvoice.MATCH_ID.ToUpper = "AVRUNDNING" Or oInvoice.MATCH_ID.ToUpper = "BANKGEBYR" Then
                                                ' Only these four MATCH_ID values are written, with
                                                ' the MATCH_ID itself as the freetext; a matched
                                                ' final invoice with any other MATCH_ID produces no
                                                ' row.
                                                sFreetext = oInvoice.MATCH_ID
                                                nExchRate = RennoRenExchRate(aExchRateArray, oPayment)
                                                sLine = WriteRennoRen_UnmatchedRecord(oBabelFile, oBatch, oPayment, oInvoice, oClient, sFreetext, nExchRate)
                                                oTS.WriteLine(sLine)
                                                oInvoice.Exported = True
                                                oInvoice.MATCH_Matched = False
                                            End If
                                        End If
                                    Next oInvoice

                                    ' The payment counts as exported only when every final invoice
                                    ' was written. For example, a final matched invoice with
                                    ' another MATCH_ID leaves the payment unexported.
                                    oPayment.Exported = True
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Final = True Then
                                            If oInvoice.Exported = False Then
                                                oPayment.Exported = False
                                            End If
                                        End If
                                    Next oInvoice

                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile

            ' Reached only when every selected payment was processed without an exception.
            WriteRennoRen_UnMatched = True

        Catch ex As Exception

            ' oPayment is whichever payment was current at the failure, and Nothing if the failure
            ' came before any payment loop ran.
            Throw New Payment.PaymentException("Function: WriteRennoRen_UnMatched" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' The writer is closed on success and on failure alike; a failure part-way leaves the
            ' rows already written in the file.
            If Not oTS Is Nothing Then
                oTS.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' The rate of the payment's currency on its payment date. The rate must match both currency
    ''' and payment date exactly, and the first matching row wins. The rate is stored as a string
    ''' and converted implicitly under Option Strict Off, so parsing follows the current culture's
    ''' decimal separator. With no match the rate is 1, which is accepted only for SEK or a code
    ''' that is not three characters; any other currency raises an error.
    ''' </summary>
    Friend Function RennoRenExchRate(ByVal aExchRate(,) As Object, ByVal oPayment As Payment) As Double
        Dim i As Integer
        ' A linear scan in which the first row matching both currency code and date wins.
        For i = 0 To UBound(aExchRate, 2)
            ' Only the payment date is compared, never the value date, against the yyyymmdd dates
            ' stored when the rates were loaded.
            If oPayment.MON_InvoiceCurrency = aExchRate(0, i) And oPayment.DATE_Payment = aExchRate(2, i) Then
                Return aExchRate(1, i)
            End If
        Next i
        ' For example, "EUR" with no row for that date throws, while "SEK" or a code that is not
        ' three characters long returns 1.
        If Len(oPayment.MON_InvoiceCurrency) = 3 And oPayment.MON_InvoiceCurrency <> "SEK" Then
            Throw New System.Exception("Ingen valutakurs funnet for " & oPayment.MON_InvoiceCurrency & " " & oPayment.DATE_Payment)
        End If
        Return 1
    End Function
    ''' <summary>
    ''' Builds one semicolon-separated row of 18 fields matching the header, with no trailing
    ''' separator. Amounts are divided by 100 and given two decimals with a dot.
    ''' </summary>
    Private Function WriteRennoRen_UnmatchedRecord(ByRef oBabelFile As BabelFile, ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef nExchRate As Double) As String
        Dim sLine As String
        Dim sDate As String = ""

        sLine = ""

        ' The first column, Leveransref., is the file's EDI message number.
        sLine = sLine & oBabelFile.EDI_MessageNo & ";"
        sDate = oBabelFile.DATE_Production
        ' Rewrites a yyyymmdd production date as yyyy-mm-dd by character position.
        sDate = Left(sDate, 4) & "-" & Mid(sDate, 5, 2) & "-" & Mid(sDate, 7, 2)
        sLine = sLine & sDate & ";"  'Delivery date
        ' The batch total, for example 150000, becomes "1500.00".
        sLine = sLine & Replace(Format(oBatch.MON_InvoiceAmount / 100, "###0.00"), ",", ".") & ";"

        ' Only the digits of the receiving account are kept.
        sLine = sLine & Trim(KeepNumericsOnly(oPayment.I_Account)) & ";"

        ' The unconverted invoice amount fills the "Summa ej avstämt" column.
        sLine = sLine & Replace(Format(oInvoice.MON_InvoiceAmount / 100, "###0.00"), ",", ".") & ";"

        'Valuta
        sLine = sLine & Trim(oPayment.MON_InvoiceCurrency) & ";"

        sDate = oPayment.DATE_Payment
        ' The payment date gets the same yyyymmdd to yyyy-mm-dd rewrite as the delivery date.
        sDate = Left(sDate, 4) & "-" & Mid(sDate, 5, 2) & "-" & Mid(sDate, 7, 2)
        sLine = sLine & Trim(sDate) & ";" 'Date

        ' The client column is the constant "1", whatever client was found.
        sLine = sLine & "1;"  'Client

        ' Only the input file's name is written, without its directory.
        sLine = sLine & Trim(System.IO.Path.GetFileName(oBabelFile.FilenameIn)) & ";"  'Filename
        ' The payer name goes under the "Referens" header, and E_Account on the next line under
        ' the payer account header.
        sLine = sLine & Trim(oPayment.E_Name) & ";"
        sLine = sLine & Trim(oPayment.E_Account) & ";"

        ' The converted amount for the SEK column; for example, 12345 at rate 2 gives "246.90".
        sLine = sLine & Replace(Format(oInvoice.MON_InvoiceAmount * nExchRate / 100, "###0.00"), ",", ".") & ";" 'Amount

        ' The amount in the payment's own currency, unconverted, for the UTL column.
        sLine = sLine & Replace(Format(oInvoice.MON_InvoiceAmount / 100, "###0.00"), ",", ".") & ";"

        'Fritext - this was for unmatched
        sLine = sLine & sFreetext & ";"

        'Camt.054 transaktionsløpnummer
        sLine = sLine & Trim(oPayment.REF_Bank1) & ";" 'Reference from bank.

        'Organisasjonsnummer
        sLine = sLine & oPayment.e_OrgNo & ";"  'Organisationsnummer

        ' exchange rate
        sLine = sLine & Replace(nExchRate.ToString, ",", ".") & ";"

        ' This field seems to be ready made for tagging payment types.
        ' Tried with PG and BG manually, and Visma.net was capable of handlig these types automaticly.
        If oPayment.MON_InvoiceCurrency = "SEK" Then
            ' For SEK, the payment type is "BG" when the file was imported as Autogiro_Bankgirot;
            ' otherwise it follows the payer account type, with "PG" as the default.
            If oBabelFile.ImportFormat = BabelFiles.FileType.Autogiro_Bankgirot Then 'Modul Must be set to Autogiro_Bankgirot in pelnovik to achieve this
                sLine = sLine & "BG"
            Else
                If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                    sLine = sLine & "PG"
                ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                    sLine = sLine & "BK"
                Else
                    sLine = sLine & "PG"
                End If
            End If
        Else
            ' For any other currency, the currency code fills the BetSätt column instead of a
            ' payment type.
            sLine = sLine & oPayment.MON_InvoiceCurrency
        End If
        ' The last field has no trailing semicolon, so the row holds exactly 18 fields.
        WriteRennoRen_UnmatchedRecord = sLine

    End Function
End Module

' Writes a bank reconciliation text file by appending fixed-position records for payments selected
' from a collection of BabelFile objects. WriteValvoro_Bankavst walks each BabelFile's batches and
' payments. For each batch holding at least one eligible payment, it writes a file header, a batch
' header and then one transaction record per invoice of each eligible payment, each line built by
' one of the three record functions below. Eligibility is the same test applied in three places:
' matching output format ID, not cancelled, not yet exported, and, when bMultiFiles is set, a
' matching I_Account. Written payments are flagged Exported, so a repeated call skips them, and
' Option Compare Text makes the checks against "NOK" case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Module WriteValvoro_Bankavstemming
	
	''' <summary>
	''' Module-level buffer reused for each record just before it is written; it keeps the last line
	''' written between calls.
	''' </summary>
	Dim sLine As String
	
	
    ''' <summary>
    ''' Returns True when the whole walk completes; any exception is rethrown as PaymentException,
    ''' so the caller never receives False from this function. The file is opened for appending, so
    ''' earlier content in sFilenameOut stays in front of the new records.
    ''' </summary>
    Public Function WriteValvoro_Bankavst(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef sCompanyNo As String) As Boolean
        ' Write Valvoro bankavstemming
        ' ------------------------------------------------------
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bFoundI_Account As Boolean
        Dim bx As Boolean
        Dim iTransNo As Short

        Try

            oFs = New Scripting.FileSystemObject
            ' ForAppending with the create argument set to True creates the file when it is
            ' missing; TristateFalse opens it as ASCII rather than Unicode.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            ' 23.02.2011 added test on empty payments (no payments or all payments are exported)
            For Each oBabelFile In oBabelFiles
                ' First pass only decides whether this BabelFile holds any eligible payment, so a
                ' file with none, or whose payments were all exported earlier, produces no lines
                ' at all.
                bFoundI_Account = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If oPayment.Cancel = False And oPayment.Exported = False Then
                                If Not bMultiFiles Then
                                    bFoundI_Account = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        bFoundI_Account = True
                                    End If
                                End If
                            End If
                        End If
                        ' The search ends at the first eligible payment found; the exits at both
                        ' loop levels stop the scan early.
                        If bFoundI_Account Then
                            Exit For
                        End If
                    Next oPayment
                    If bFoundI_Account Then
                        Exit For
                    End If
                Next oBatch
                If bFoundI_Account Then
                    For Each oBatch In oBabelFile.Batches
                        ' Second pass, per batch: bx becomes True when the batch has at least one
                        ' eligible payment, which decides whether its headers are written.
                        bx = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Cancel = False And oPayment.Exported = False Then
                                    If Not bMultiFiles Then
                                        bx = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            bx = True
                                        End If
                                    End If
                                End If
                            End If
                            If bx Then
                                Exit For
                            End If
                        Next oPayment

                        If bx Then

                            ' File Header
                            ' ------------
                            sLine = WriteHB_Bankavstemming_FileHeader(oBatch)
                            ' The file header is written for each qualifying batch rather than
                            ' once per BabelFile, so a file with two such batches yields two HH
                            ' lines, each followed by its own batch header.
                            oFile.WriteLine(sLine)

                            ' Batch header
                            ' ---------------
                            sLine = WriteHB_Bankavstemming_BatchHeader(oBatch)
                            oFile.WriteLine(sLine)

                            ' ----
                            ' Transactions
                            For Each oPayment In oBatch.Payments
                                ' bx is reused as the per-payment flag and must be reset here,
                                ' because it is still True from the batch check above.
                                bx = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If oPayment.Cancel = False And oPayment.Exported = False Then
                                        If Not bMultiFiles Then
                                            bx = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                bx = True
                                            End If
                                        End If
                                    Else
                                        ' A payment with this format ID that is cancelled or
                                        ' already exported is flagged Exported here too, though it
                                        ' writes no record; payments with another format ID are
                                        ' left untouched.
                                        oPayment.Exported = True
                                    End If
                                End If
                                If bx Then
                                    iTransNo = 0
                                    ' One transaction line per invoice; a payment without invoices
                                    ' writes nothing but is still flagged Exported below. iTransNo
                                    ' counts the invoices within the current payment.
                                    For Each oInvoice In oPayment.Invoices
                                        iTransNo = iTransNo + 1

                                        ' Write one transactionrecord
                                        ' --------------------------
                                        sLine = WriteHB_Bankavstemming_TransactionRecord(oPayment, oInvoice)
                                        oFile.WriteLine(sLine)
                                    Next oInvoice
                                    ' Mark payment as exported
                                    oPayment.Exported = True
                                End If

                            Next oPayment

                        End If
                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As Exception

            ' oPayment is whichever payment the loops last reached, and is Nothing if the failure
            ' happened before any payment was enumerated.
            Throw New valdeNia.Payment.PaymentException("Function: WriteValvoro_Bankavst" & vbNewLine & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Runs on success and on failure, so the text stream is closed even when the error is
            ' rethrown.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception occurred.
        WriteValvoro_Bankavst = True

    End Function

    ''' <summary>
    ''' Builds the HH line: the literal HH followed by the batch's production date as stored, with
    ''' no padding, so the line's width depends on the stored value.
    ''' </summary>
    Public Function WriteHB_Bankavstemming_FileHeader(ByRef oBatch As Batch) As String
        Dim sSpec As String

        'Length
        '---------------------------------------------------------------------
        '01 - 02    2   "HH"

        sSpec = "HH"

        '03 - 08    6   Production date (yymmdd)

        sSpec = sSpec & oBatch.DATE_Production

        WriteHB_Bankavstemming_FileHeader = sSpec

    End Function

    ''' <summary>
    ''' Builds the S- (domestic) or VS (international) batch header: record type, account, then
    ''' balances. The international form adds NOK balances, a currency code, the exchange rate and
    ''' the foreign balances.
    ''' </summary>
    Public Function WriteHB_Bankavstemming_BatchHeader(ByRef oBatch As Batch) As String

        Dim sSpec As String
        Dim sVersion As String

        'Length
        '---------------------------------------------------------------------
        '01 - 1    1   "S" = Domestic, "V" = International
        If vb_Utils.EmptyString(oBatch.Version) Then
            ' OLD style
            If oBatch.Payments.Count > 0 Then
                ' With no Version set, the first payment decides: account currency NOK gives
                ' Domestic, and any other non-empty account currency gives International. When the
                ' account currency is empty, the invoice currency decides, with NOK meaning
                ' Domestic. For example, an empty account currency and invoice currency EUR give
                ' International and the prefix VS.
                If oBatch.Payments(1).MON_AccountCurrency = "NOK" Then
                    sVersion = "Domestic"
                Else
                    If Not vb_Utils.EmptyString(oBatch.Payments(1).MON_AccountCurrency) And oBatch.Payments(1).MON_AccountCurrency <> "NOK" Then
                        sVersion = "International"
                    Else
                        If oBatch.Payments(1).MON_InvoiceCurrency = "NOK" Then
                            sVersion = "Domestic"
                        Else
                            sVersion = "International"
                        End If
                    End If
                End If
            Else
                ' A batch with no payments and no Version defaults to Domestic.
                sVersion = "Domestic"
            End If
        Else
            ' With Version set, only the text International (case-insensitive under Option Compare
            ' Text) selects the international layout; any other value is treated as Domestic.
            If oBatch.Version = "International" Then
                sVersion = "International"
            Else
                sVersion = "Domestic"
            End If
        End If

        If sVersion = "Domestic" Then
            sSpec = "S-"
        Else
            sSpec = "VS"
        End If

        '02 - 12   11   Account number or
        '               Branch no. (9999) + " " + Currency(3) If empty account
        If oBatch.Payments.Count > 0 Then
            ' The account field comes from the first payment's I_Account, falling back to the
            ' batch branch when that is empty or when the batch has no payments.
            If vb_Utils.EmptyString(oBatch.Payments(1).I_Account) Then
                sSpec = sSpec & vb_Utils.PadRight(oBatch.I_Branch, 11, " ")
            Else
                sSpec = sSpec & vb_Utils.PadRight(oBatch.Payments(1).I_Account, 11, " ")
            End If
        Else
            sSpec = sSpec & vb_Utils.PadRight(oBatch.I_Branch, 11, " ")
        End If

        '13 - 26   14   Account balance, out-account
        '               In domestic format balances
        '               + or -, followed by 13 digits
        If sVersion = "Domestic" Then
            ' NOK
            If oBatch.MON_BalanceOUT < 0 Then
                ' Sign and magnitude are written separately: the sign comes from the value, the
                ' digits from its absolute value via CStr. A balance of -1500 gives - followed by
                ' 1500 padded to 13 characters, while zero gets +.
                sSpec = sSpec & "-"
            Else
                sSpec = sSpec & "+"
            End If
            sSpec = sSpec & vb_Utils.PadLeft(CStr(System.Math.Abs(oBatch.MON_BalanceOUT)), 13, " ")

            '27 - 40   14   Balance, out-account, interests
            If oBatch.MON_BalanceOUTInterest < 0 Then
                sSpec = sSpec & "-"
            Else
                sSpec = sSpec & "+"
            End If
            sSpec = sSpec & vb_Utils.PadLeft(CStr(System.Math.Abs(oBatch.MON_BalanceOUTInterest)), 13, " ")
        Else
            ' Foreign currency; show amount in NOK, and then actual amount
            If oBatch.MON_BalanceOUTNOK < 0 Then
                ' The international layout starts with the NOK balances, in the same sign-plus-13
                ' form as the domestic layout.
                sSpec = sSpec & "-"
            Else
                sSpec = sSpec & "+"
            End If
            sSpec = sSpec & vb_Utils.PadLeft(CStr(System.Math.Abs(oBatch.MON_BalanceOUTNOK)), 13, " ")

            '27 - 40   14   Balance, out-account, interests
            If oBatch.MON_BalanceOUTInterestNOK < 0 Then
                sSpec = sSpec & "-"
            Else
                sSpec = sSpec & "+"
            End If
            sSpec = sSpec & vb_Utils.PadLeft(CStr(System.Math.Abs(oBatch.MON_BalanceOUTInterestNOK)), 13, " ")

            ' 41 - 43 3 Foreign currency code
            If Len(oBatch.REF_Bank) = "3" Then
                ' The currency code is taken from REF_Bank only when REF_Bank is exactly three
                ' characters long. Otherwise it comes from the first payment's invoice currency
                ' without padding, or is three spaces for a batch with no payments.
                sSpec = sSpec & oBatch.REF_Bank
            Else
                If oBatch.Payments.Count > 0 Then
                    sSpec = sSpec & oBatch.Payments.Item(1).MON_InvoiceCurrency
                Else
                    sSpec = sSpec & "   "
                End If
            End If

            ' 44 - 53 9 Exchangerate, five positions decimal
            sSpec = sSpec & "+" & vb_Utils.PadLeft(CStr(oBatch.CurrencyRate), 9, " ")

            '54 - 67 14   Account balance, out-account
            '               In Foreign format balances
            '               + or -, followed by 13 digits
            ' ----------

            If oBatch.MON_BalanceOUT < 0 Then
                ' The exchange rate written just before this is + plus CStr of CurrencyRate padded
                ' to 9; CStr uses the current culture's number format, so the decimal separator
                ' follows the machine settings. The balances here are the non-NOK fields, in the
                ' same sign-plus-13 form.
                sSpec = sSpec & "-"
            Else
                sSpec = sSpec & "+"
            End If
            sSpec = sSpec & vb_Utils.PadLeft(CStr(System.Math.Abs(oBatch.MON_BalanceOUT)), 13, " ")

            '68 - 81  14   Balance, out-account, interests
            If oBatch.MON_BalanceOUTInterest < 0 Then
                sSpec = sSpec & "-"
            Else
                sSpec = sSpec & "+"
            End If
            sSpec = sSpec & vb_Utils.PadLeft(CStr(System.Math.Abs(oBatch.MON_BalanceOUTInterest)), 13, " ")

        End If

        WriteHB_Bankavstemming_BatchHeader = sSpec

    End Function

    ''' <summary>
    ''' Builds one T- or VT line for a single invoice. The prefix follows the payment's invoice
    ''' currency, not the batch header's version, so a VS batch can contain T- lines and an S- batch
    ''' can contain VT lines. The account and both dates are appended without padding, so later
    ''' positions shift whenever those values differ from the stated widths.
    ''' </summary>
    Public Function WriteHB_Bankavstemming_TransactionRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice) As String
        Dim sSpec As String

        ' 01 - 02   2   "T-" for Domestic, "VT" for International
        If oPayment.MON_InvoiceCurrency = "NOK" Then
            sSpec = "T-"
        Else
            sSpec = "VT"
        End If

        ' 03 - 13   11   Account no.
        sSpec = sSpec & oPayment.I_Account
        ' 14 - 19   6    Transaction date
        sSpec = sSpec & oPayment.DATE_Payment
        ' 20 - 25   6    Value date
        sSpec = sSpec & oPayment.DATE_Value
        ' 26 - 34   9    Statement text
        sSpec = sSpec & vb_Utils.PadRight(oPayment.Text_I_Statement, 9, " ")
        ' 35 - 45   11   Reference 1
        sSpec = sSpec & vb_Utils.PadRight(oPayment.REF_Bank1, 11, " ")
        ' 46 - 56   11   Reference 2
        sSpec = sSpec & vb_Utils.PadRight(oPayment.REF_Bank2, 11, " ")

        ' Domestic amount: MON_AccountAmount is used when non-zero, otherwise MON_InvoiceAmount.
        ' For example, an account amount of 0 and an invoice amount of -250 write - followed by
        ' 250 padded to 13. After the PayCode, the freetext field uses only the first item of the
        ' invoice's Freetexts collection.
        If oPayment.MON_InvoiceCurrency = "NOK" Then
            ' Domestic
            ' ---------

            ' 57 - 70 14 Amount
            If oInvoice.MON_AccountAmount <> 0 Then
                sSpec = sSpec & IIf(oInvoice.MON_AccountAmount < 0, "-", "+")
                sSpec = sSpec & vb_Utils.PadLeft(CStr(Math.Abs(oInvoice.MON_AccountAmount)), 13, " ")
            Else
                sSpec = sSpec & IIf(oInvoice.MON_InvoiceAmount < 0, "-", "+")
                sSpec = sSpec & vb_Utils.PadLeft(CStr(Math.Abs(oInvoice.MON_InvoiceAmount)), 13, " ")
            End If

            ' 71 - 73 3  PayCode
            sSpec = sSpec & vb_Utils.PadRight(oPayment.PayCode, 3, " ")
            ' 74 - 92 19 Freetext
            sSpec = sSpec & vb_Utils.PadRight(oInvoice.Freetexts.Item(1).Text, 19, " ")

        Else
            ' Foreign
            '-------------------------------

            ' 57 - 70 14 local amount
            If oInvoice.MON_LocalAmount <> 0 Then
                ' The foreign layout writes two amounts. The first is MON_LocalAmount, or
                ' MON_InvoiceAmount when the local amount is zero; the second, after the currency
                ' code and rate, uses the same account-or-invoice rule as the domestic layout.
                sSpec = sSpec & IIf(oInvoice.MON_LocalAmount < 0, "-", "+")
                sSpec = sSpec & vb_Utils.PadLeft(CStr(Math.Abs(oInvoice.MON_LocalAmount)), 13, " ")
            Else
                sSpec = sSpec & IIf(oInvoice.MON_InvoiceAmount < 0, "-", "+")
                sSpec = sSpec & vb_Utils.PadLeft(CStr(Math.Abs(oInvoice.MON_InvoiceAmount)), 13, " ")
            End If

            ' 71 - 73 3  Foreign currency code
            If Not vb_Utils.EmptyString(oPayment.MON_AccountCurrency) Then
                ' The currency code prefers the account currency and falls back to the invoice
                ' currency when the account currency is empty.
                sSpec = sSpec & vb_Utils.PadRight(oPayment.MON_AccountCurrency, 3, " ")
            Else
                sSpec = sSpec & vb_Utils.PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
            End If

            ' 74 - 82 9 Exchangerate, five positions decimal
            sSpec = sSpec & "+" & vb_Utils.PadLeft(CStr(oPayment.MON_LocalExchRate), 9, " ")

            ' add in domestic amount!
            ' 83 - 96 14 Amount
            If oInvoice.MON_AccountAmount <> 0 Then
                ' This domestic amount is chosen exactly as in the domestic branch and is followed
                ' by the first freetext item, padded to 19.
                sSpec = sSpec & IIf(oInvoice.MON_AccountAmount < 0, "-", "+")
                sSpec = sSpec & vb_Utils.PadLeft(CStr(Math.Abs(oInvoice.MON_AccountAmount)), 13, " ")
            Else
                sSpec = sSpec & IIf(oInvoice.MON_InvoiceAmount < 0, "-", "+")
                sSpec = sSpec & vb_Utils.PadLeft(CStr(Math.Abs(oInvoice.MON_InvoiceAmount)), 13, " ")
            End If

            ' 97 - 105 19 Freetext
            sSpec = sSpec & vb_Utils.PadRight(oInvoice.Freetexts.Item(1).Text, 19, " ")

        End If

        WriteHB_Bankavstemming_TransactionRecord = sSpec

    End Function
End Module

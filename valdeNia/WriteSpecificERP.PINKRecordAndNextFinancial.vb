' Builds export lines for two ERP targets: a fixed-width PINK record assembled field by field from
' a payment and one of its invoices, and a comma-separated NextFinancial file. WriteNextFinancial
' opens the output for appending, writes a header, then walks BabelFiles, batches and payments.
' When bMultiFiles is set, it selects payments by receiving account and client number. For each
' selected batch it resolves the receiving account to a GL account through the profile, writes a
' bank line via WriteNextFinancialBankRecord, then one line per finally matched invoice via
' WriteNextFinancialRecord, and marks the payment exported. Option Compare Text makes the string
' comparisons here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Scripting
Partial Module WriteSpecificERP
    ''' <summary>
    ''' Returns one fixed-width line; each field is appended in column order, so the position
    ''' comments only hold while every earlier piece keeps its width. OCR-only records carry the
    ''' invoice's Unique_Id, other records its MATCH_ID, and both branches add up to the same prefix
    ''' width so later columns line up. sInvoiceCounter is joined to the voucher number in the
    ''' specification field.
    ''' </summary>
    Private Function WritePINKRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef eTypeofRecords As BabelFiles.TypeofRecords, ByRef sInvoiceCounter As String) As String

        Dim sLine As String = ""
        Dim sMatched As String
        Dim oInv As Invoice
        Dim oFreetext As Freetext
        Dim sShortDate As String
        Dim bDateFound As Boolean
        Dim bLastFreeTextWasPurchaseDate As Boolean

        If eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then

            ' 10 - 34  Invoice no
            sLine = sLine & Space(8)
            sLine = sLine & Space(1)
            ' Right-aligned in 25 characters after 9 blanks, giving the same 34-character prefix
            ' as the scan branch (8 + 1 + 25).
            sLine = sLine & PadLeft(oInvoice.Unique_Id, 25, " ")

        Else

            ' Scan-invoice
            ' --------------
            ' 10 - 17 Invoicenumber
            sLine = PadRight(oInvoice.MATCH_ID, 8, " ")

            ' 18 -      Til nr (punktum) fra scanningslinje
            sLine = sLine & Space(1)
            ' 19 - 43 Tomme felt (for at være sammenlignbar med tidligere postert)
            sLine = sLine & Space(25)
        End If

        ' 44  46
        sLine = sLine & Space(3)
        ' 47 - 58 Belo
        sLine = sLine & PadLeft(CStr(oInvoice.MON_InvoiceAmount), 12, " ")
        ' 59 blank
        sLine = sLine & Space(1)
        ' 60 - 70 Kontonr fra (overføringskonto) avsender (Check 60010657043 er salgskonto I mva-ordningen)
        If Len(oPayment.E_Account) > 5 Then
            ' The sender account is written only when it is longer than 5 characters, differs from
            ' this specific account and the invoice's Extra1 is not BD; every other case leaves 11
            ' blanks so the receiver account still starts in column 72.
            If oPayment.E_Account <> "60010657043" Then
                If Trim(oInvoice.Extra1) <> "BD" Then
                    sLine = sLine & PadRight(oPayment.E_Account, 11, " ")
                Else
                    sLine = sLine & Space(11)
                End If
            Else
                sLine = sLine & Space(11)
            End If
        Else
            sLine = sLine & Space(11)
        End If
        ' 71 blank
        sLine = sLine & Space(1)
        ' 72 - 82 Kontonr til (overføringskonto) mottaker
        sLine = sLine & PadRight(oPayment.I_Account, 11, " ")
        ' 83 blank
        sLine = sLine & Space(1)


        ' 84 - 89 Bilagsdato
        ' 91 - 96 Bokføringsdato
        If UCase(oPayment.ExtraD3) = "TELLER" Then
            ' Changed 31.10.2018
            ' Hent Purchase date from freetexts if Teller
            sShortDate = ""
            ' For Teller payments the voucher date comes from the freetexts: a Transaction_ref2
            ' line that refers to this invoice arms the search, and the first later Purchase date
            ' line in the same invoice's freetexts supplies the date; if none is found, DATE_Value
            ' is used.
            bDateFound = False
            bLastFreeTextWasPurchaseDate = False
            For Each oInv In oPayment.Invoices
                For Each oFreetext In oInv.Freetexts
                    If bLastFreeTextWasPurchaseDate Then
                        If VB.Left(oFreetext.Text, 14) = "Purchase date:" Then
                            ' Takes the 10 characters that follow the 14-character label and one
                            ' separator, i.e. starting at position 16.
                            sShortDate = VB.Mid(oFreetext.Text, 16, 10)
                            bDateFound = True
                            Exit For
                        End If
                    Else
                        If VB.Left(oFreetext.Text, 17) = "Transaction_ref2:" Then
                            ' Characters 21-28 of the reference line are compared with MATCH_ID
                            ' zero-padded to 8, so a MATCH_ID of 1234 matches 00001234 there.
                            If PadLeft(oInvoice.MATCH_ID, 8, "0") = VB.Mid(oFreetext.Text, 21, 8) Then
                                bLastFreeTextWasPurchaseDate = True
                            End If
                        End If
                    End If

                Next
                ' Once the reference line has been seen the outer loop stops after this invoice,
                ' even when no Purchase date followed it, so the date is never looked for in a
                ' later invoice.
                If bLastFreeTextWasPurchaseDate Then Exit For
            Next
            If bDateFound Then
                ' Dash and dot separators are removed, so a 10-character value with two separators
                ' shrinks to 8 characters.
                sLine = sLine & Replace(Replace(sShortDate, "-", ""), ".", "")
            Else
                sLine = sLine & oPayment.DATE_Value
            End If

        Else
            ' 84 - 89 Bilagsdato
            ' 91 - 96 Bokføringsdato
            ' BANK or OCR (both use Dateproduction)
            sLine = sLine & oPayment.DATE_Value

        End If

        ' 90 blank
        sLine = sLine & Space(1)
        ' 97 - 102 Dagens dato
        sLine = sLine & DateToString(Now)

        ' 103 blank
        sLine = sLine & Space(1)

        ' 104 - 107  Type
        sLine = sLine & PadRight(oPayment.ExtraD1, 4, " ")
        ' 108 blank
        sLine = sLine & Space(1)
        ' 109 - 110 VAT
        sLine = sLine & PadRight(oInvoice.Extra1, 2, " ")
        ' 111 blank
        sLine = sLine & Space(1)

        ' 112 to 161 Specification
        ' Onlyused in Bank type and manual type

        If eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then
            ' 112 - 131
            sLine = sLine & Space(20)
            ' 132 blank
            sLine = sLine & Space(1)
            ' 133 - 134
            sLine = sLine & Space(2)
            ' 135 blank
            sLine = sLine & Space(1)
            ' 136 - 139 Sett fast tekst: "OCR "
            sLine = sLine & "OCR "
            ' 140 blank
            sLine = sLine & Space(1)
            ' 141 - 170 Blankt
            sLine = sLine & Space(30)
            ' 171 blank
            sLine = sLine & Space(1)
            ' 172 - 181 Blankt
            sLine = sLine & Space(10)
            ' 182 blank
            sLine = sLine & Space(1)
            '183 - 188
            '189 - 194
            sLine = sLine & oPayment.DATE_Payment

        Else
            ' 112 - 131: VoucherNo_InvoiceNo
            sLine = sLine & PadRight(oPayment.VoucherNo & "-" & sInvoiceCounter, 20, " ")
            ' 132 blank
            sLine = sLine & Space(1)
            ' 133 - 134 Scan-nr, eks 02, 03, 04
            sLine = sLine & PadRight(oInvoice.MyField, 2, " ")
            ' 135 blank
            sLine = sLine & Space(1)

            ' 136 - 139 MAN / AUTO / OCR
            ' 140
            ' 141 - 170 Claim_and reason

            If Len(oPayment.MATCH_HowMatched) > 3 Then ' Changed from 0 to 3 10.10.2017

                ' Only the last line of a multi-line MATCH_HowMatched is used; the +2 skips the CR
                ' and LF pair.
                If InStrRev(oPayment.MATCH_HowMatched, vbCrLf) > 0 Then
                    sMatched = Mid(oPayment.MATCH_HowMatched, InStrRev(oPayment.MATCH_HowMatched, vbCrLf) + 2)
                Else
                    sMatched = oPayment.MATCH_HowMatched
                End If

                ' Manual matches are flagged MAN and also carry the last 7 characters of the
                ' matched text, padded to 10; automatic ones leave those 10 columns blank. Option
                ' Compare Text already makes this test case-insensitive.
                If UCase(Left(sMatched, 4)) = "MANU" Then
                    sLine = sLine & "MAN "
                    sLine = sLine & Space(1)
                    ' Claim and reason
                    sLine = sLine & PadRight(sMatched, 30, " ")
                    sLine = sLine & Space(1)
                    sLine = sLine & PadRight(Right(sMatched, 7), 10, " ")
                    sLine = sLine & Space(1)
                    sLine = sLine & oPayment.DATE_Payment
                Else
                    sLine = sLine & "AUTO"
                    sLine = sLine & Space(1)
                    ' Claim and reason
                    sLine = sLine & PadRight(sMatched, 30, " ")
                    sLine = sLine & Space(1)
                    sLine = sLine & Space(10)
                    sLine = sLine & Space(1)
                    sLine = sLine & oPayment.DATE_Payment
                End If

            Else
                ' Texts of 3 characters or fewer are written as AUTO, with line breaks removed
                ' instead of taking only the last line.
                sLine = sLine & "AUTO"
                sLine = sLine & Space(1)
                ' Claim and reason
                sLine = sLine & PadRight(Replace(oPayment.MATCH_HowMatched, vbCrLf, ""), 30, " ")
                sLine = sLine & Space(1)
                sLine = sLine & Space(10)
                sLine = sLine & Space(1)
                sLine = sLine & oPayment.DATE_Payment
            End If

        End If
        ' 162 blank
        sLine = sLine & Space(1)
        ' 163 - 165 Valuta
        If Len(Trim(oPayment.MON_InvoiceCurrency)) = 3 Then
            ' Currency falls back to NOK whenever the trimmed code is not exactly 3 characters,
            ' including when it is empty.
            sLine = sLine & Trim(oPayment.MON_InvoiceCurrency)
        Else
            sLine = sLine & "NOK"
        End If

        WritePINKRecord = sLine


    End Function

    ''' <summary>
    ''' Appends the NextFinancial export to sFilenameOut and returns True when it completes; any
    ''' error is rethrown as a PaymentException after the file is closed. With bMultiFiles set, only
    ''' payments whose I_Account equals sI_Account and whose VB_ClientNo is empty or equal to
    ''' sClientNo are written. sI_Account is ByRef and is overwritten with each looked-up account,
    ''' so the caller sees the last one.
    ''' </summary>
    Function WriteNextFinancial(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim dLine As Double
        Dim dNoofLines As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim iDividendCounter As Short
        Dim sDividendLine, sRecipientNo, sName As String
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bExportoBatch As Boolean
        Dim bFileStartWritten As Boolean
        Dim bExportoPayment As Boolean
        Dim bAccountFound As Boolean
        Dim sMySQL, sOwnRef As String
        Dim bpayimFound As Boolean
        Dim bExportComplete As Boolean
        Dim sI_Account_OCR As String
        Dim iMax_Invoices As Short
        Dim sLine As String

        Try
            bpayimFound = False

            bExportComplete = True
            bFileStartWritten = False
            sI_Account_OCR = ""


            ' Opened for appending and created if missing, with Tristate.TristateFalse selecting
            ' ASCII rather than Unicode; the header below is therefore added on every call, even
            ' when the file already holds earlier output.
            oFs = New FileSystemObject
            ' changed 26.11.2015 from UTF8
            oFile = oFs.OpenTextFile(sFilenameOut, IOMode.ForAppending, True, Tristate.TristateFalse)

            ' 20141003
            sLine = "@HDR:ENTRYDATE,ALLACCT,REFTRANCODES,TEXTNAME,TRAMOUNT,INVOICENO"
            oFile.WriteLine(sLine)

            ' First pass: stops at the first qualifying payment anywhere in the BabelFile, only to
            ' decide whether the file is processed at all.
            For Each oBabelFile In oBabelFiles
                bExportoBatch = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bExportoBatch = True
                        Else
                            If oPayment.I_Account = sI_Account Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBatch = True
                                    End If
                                Else
                                    bExportoBatch = True
                                End If
                            End If
                        End If
                        If bExportoBatch Then
                            Exit For
                        End If
                    Next
                    If bExportoBatch Then
                        Exit For
                    End If
                Next
                If bExportoBatch Then ' 1
                    dLine = 0
                    For Each oBatch In oBabelFile.Batches
                        ' Reset per batch so a batch without its own qualifying payment is
                        ' skipped; this pass scans all payments without stopping early.
                        bExportoBatch = False '<- added 25.10.2013
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportoBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatch = True
                                        End If
                                    Else
                                        bExportoBatch = True
                                    End If
                                End If
                            End If
                        Next

                        If bExportoBatch Then
                            ' Each batch starts with a fresh bank line.
                            bFileStartWritten = False
                            dLine = 0
                            For Each oPayment In oBatch.Payments
                                bExportoPayment = False
                                If Not bMultiFiles Then
                                    bExportoPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        Else
                                            bExportoPayment = True
                                        End If
                                    End If
                                End If
                                If bExportoPayment Then
                                    ' sI_Account_OCR caches the last account looked up, so the
                                    ' profile is searched again only when the receiving account
                                    ' changes; otherwise bAccountFound from the earlier lookup is
                                    ' reused. If the profile is not in use, no lookup happens and
                                    ' the previous bAccountFound value decides.
                                    If oPayment.I_Account <> sI_Account_OCR Then

                                        If oPayment.VB_ProfileInUse Then
                                            sI_Account = oPayment.I_Account
                                            bAccountFound = False
                                            ' Clearing this forces a new bank line whenever the
                                            ' account changes within a batch.
                                            bFileStartWritten = False
                                            ' Searches the profile's file setups, clients and
                                            ' accounts, exiting all three loops at the first
                                            ' account equal to the payment's; its trimmed
                                            ' GLAccount becomes the ALLACCT of the bank line.
                                            For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFileSetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If sI_Account = oaccount.Account Then
                                                            sRecipientNo = Trim(oaccount.GLAccount)
                                                            sI_Account_OCR = oPayment.I_Account
                                                            bAccountFound = True
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    If bAccountFound Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bAccountFound Then
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                    If bAccountFound Then
                                        ' The bank line precedes the payment's invoice lines and
                                        ' is written once per batch and account.
                                        If Not bFileStartWritten Then
                                            ' Write lines before payment element
                                            sLine = WriteNextFinancialBankRecord(oBatch, oPayment, sRecipientNo)
                                            oFile.WriteLine(sLine)
                                            bFileStartWritten = True
                                        End If
                                    Else
                                        ' An unknown account aborts the export; the raised error
                                        ' is caught below and rethrown wrapped with the current
                                        ' payment.
                                        Err.Raise(12003, "WriteNextFinancial", LRS(12003, Nothing, Nothing, Nothing)) ' 12003: The account %s is not set up for %s.
                                    End If

                                    ' changed 19.09.2013 - no summing yet
                                    ' Loop all invoices;
                                    For Each oInvoice In oPayment.Invoices
                                        ' Only invoices with MATCH_Final set produce lines; each
                                        ' is written separately, without summing.
                                        If oInvoice.MATCH_Final Then
                                            sLine = WriteNextFinancialRecord(oPayment, oInvoice)
                                            oFile.WriteLine(sLine)
                                        End If
                                    Next 'oInvoice

                                    ' The payment is marked exported even when none of its
                                    ' invoices was final.
                                    oPayment.Exported = True

                                End If ' If bExportoPayment Then
                            Next 'oPayment
                        End If

                    Next 'oBatch
                End If 'If bExportoBatch Then ' 1
            Next 'oBabelFile


        Catch ex As Exception

            ' oPayment is the payment being processed when the error occurred, or Nothing if it
            ' happened before the loops reached one.
            Throw New Payment.PaymentException("Function: " & "WriteNextFinancial" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally


            ' Runs on both success and failure, so the stream is closed before any exception
            ' leaves the function.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception was thrown, since the Catch block always rethrows.
        WriteNextFinancial = True

    End Function
    ''' <summary>
    ''' Builds one CSV line for an invoice: date, two account columns, quoted text, amount and
    ''' quoted invoice number. The amount is MON_InvoiceAmount divided by -100, formatted with two
    ''' decimals and a dot, so 12345 gives -123.45, the opposite sign of the bank line.
    ''' </summary>
    Private Function WriteNextFinancialRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice) As String

        Dim sLine As String
        Dim sShortDate As String
        Dim oFreetext As Freetext
        Dim sTmpNo As String

        sLine = ""
        ' TRDATE
        sShortDate = oPayment.DATE_Payment
        ' DATE_Payment is read as YYYYMMDD and reordered to DD.MM.YYYY.
        sLine = Right(sShortDate, 2) & "." & Mid(sShortDate, 5, 2) & "." & Left(sShortDate, 4) & ","
        ' ALLACCT
        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
            ' Open-invoice and GL matches put MATCH_ID in the account column and leave
            ' REFTRANCODES empty; other matches write CustomerNo and InvoiceNo in those two
            ' columns.
            sLine = sLine & oInvoice.MATCH_ID & ","
            sLine = sLine & ","
        ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
            sLine = sLine & oInvoice.MATCH_ID & ","
            sLine = sLine & ","
        Else
            sLine = sLine & oInvoice.CustomerNo & ","
            sLine = sLine & oInvoice.InvoiceNo & ","
        End If

        ' TEXTNAME
        sShortDate = ""
        ' sShortDate is reused here to collect the text: every freetext with Qualifier 4, trimmed
        ' and joined with single spaces.
        For Each oFreetext In oInvoice.Freetexts
            If oFreetext.Qualifier = 4 Then
                sShortDate = sShortDate & " " & Trim(oFreetext.Text)
            End If
        Next
        sShortDate = Trim(sShortDate)

        ' A text of 2 to 7 characters that vbIsNumeric accepts is also taken as the invoice
        ' number; otherwise sTmpNo stays unset and INVOICENO is written as an empty quoted string.
        If Len(sShortDate) > 1 And Len(sShortDate) < 8 Then
            If vbIsNumeric(sShortDate, "") Then
                sTmpNo = sShortDate
            End If
        End If

        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
            sShortDate = sShortDate & " " & oPayment.E_Name
        End If
        ' LTrim drops the leading space left when the text was empty and only E_Name was appended.
        sShortDate = LTrim(sShortDate)
        ' An empty text falls back to Betaling.
        If Len(sShortDate) = 0 Then
            sShortDate = "Betaling"
        End If

        ' The text is cut to 50 characters and quoted.
        If Not EmptyString(sShortDate) Then
            sLine = sLine & """" & Left(sShortDate, 50) & ""","
        Else
            sLine = sLine & ""","
        End If

        ' TRAMOUNT
        sLine = sLine & Replace(VB6.Format(oInvoice.MON_InvoiceAmount / -100, "###0.00"), ",", ".")

        ' INVOICENO
        sLine = sLine & ",""" & sTmpNo & """"

        WriteNextFinancialRecord = sLine

    End Function
    ''' <summary>
    ''' Builds the bank line written before a batch's invoice lines: the payment date as DD.MM.YYYY,
    ''' the GL account passed in, empty REFTRANCODES and TEXTNAME, the batch's MON_InvoiceAmount
    ''' divided by 100 with a dot decimal, and an empty quoted INVOICENO. Its amount has the
    ''' opposite sign of the invoice lines; a batch total of 50000 is written as 500.00.
    ''' </summary>
    Private Function WriteNextFinancialBankRecord(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef sBankAccount As String) As String

        Dim sLine As String = ""
        Dim sShortDate As String
        Dim oFreetext As Freetext

        sShortDate = oPayment.DATE_Payment
        sLine = Right(sShortDate, 2) & "." & Mid(sShortDate, 5, 2) & "." & Left(sShortDate, 4) & ","

        ' ALLACCT
        sLine = sLine & sBankAccount & ","

        ' REFTRANCODES
        sLine = sLine & ","

        ' TEXTNAME
        sLine = sLine & ","

        ' TRAMOUNT
        sLine = sLine & Replace(VB6.Format(oBatch.MON_InvoiceAmount / 100, "###0.00"), ",", ".")

        ' INVOICENO
        sLine = sLine & ",""" & """"

        WriteNextFinancialBankRecord = sLine

    End Function
End Module

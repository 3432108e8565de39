' Builds semicolon-separated export records and reshapes the payment tree before export.
' WriteDorverel_AxTransaction turns one payment and invoice pair into a single delimited line,
' choosing an account-type letter, account, invoice reference and dates from the match result and
' the payment code. Cyverio_PrepareExport and TELNOFEN_PrepareExportRemoveExportedPayments prune
' invoices or payments from the BabelFiles, BabelFile, Batch, Payment, Invoice hierarchy, reduce
' the stored totals by what was removed and drop containers left empty. Alnetro_AddUnmatched fills
' MATCH_ID and Dim1 to Dim6 on final unmatched invoices, values the line writer emits as account
' and dimension columns once they are set. WriteDalnerix writes the selected payments to a
' temporary file and renames it to the requested name after all lines are written.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module WriteSpecial
    ''' <summary>
    ''' Returns one record for the invoice, or an empty string when the invoice is matched on a
    ''' general ledger account, because the whole build sits inside the MatchedOnGL test. Fields are
    ''' appended in a fixed order and each ends with a semicolon, except that the closing date ends
    ''' the line unless the ALNETRO dimension columns follow it.
    ''' </summary>
    Public Function WriteDorverel_AxTransaction(ByVal sSpecial As String, ByVal sName As String, ByVal sAdr1 As String, ByVal sAdr2 As String, ByVal sZip As String, ByVal nAmount As Double, ByVal dDate As Date, ByVal sArchiveRef As String, ByVal sId As String, ByVal sToAccount As String, ByVal sFromAccount As String, ByVal sRef1 As String, ByVal sRef2 As String, ByVal sFreetext As String, ByVal sPayCode As String, oPayment As Payment, ByVal sGLAccount As String, ByVal sNoMatchAccount As String, ByVal oInvoice As Invoice, ByVal sTransactionDate As String) As String

        Dim sLine As String
        Dim sPayType As String = ""
        Dim aText() As String

        Dim lArraycounter As Long
        Dim bNoMatch As Boolean
        Dim sFreetext_Payment As String
        Dim oFreetext As Freetext
        Dim sTmp As String
        Dim sKOARNavn As String

        Dim sDateText As String

        ' Only payment codes 901 and 902 carry the passed sFreetext into the record; for other
        ' codes only the invoice freetexts are used.
        If oPayment.PayCode = "901" Or oPayment.PayCode = "902" Then
            ' comes from External freetext on payment
            sFreetext_Payment = sFreetext
        Else
            sFreetext_Payment = ""
        End If

        ' Freetexts with a qualifier above 3 are prepended one by one, so the last one met ends up
        ' first: texts "A" then "B" with payment text "P" give "A P" and then "B A P".
        For Each oFreetext In oInvoice.Freetexts
            If oFreetext.Qualifier > 3 Then
                sFreetext_Payment = RTrim$(oFreetext.Text) & " " & sFreetext_Payment
            End If
        Next oFreetext

        sLine = vbNullString

        If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then
            ' If not matched, unique number must have "verdi" KOART = F'
            If UCase(Trim$(oInvoice.CustomerNo)) = UCase(Trim$(sNoMatchAccount)) Then
                bNoMatch = False
            Else
                If EmptyString(oInvoice.CustomerNo) Then
                    bNoMatch = False
                Else
                    bNoMatch = True
                End If
            End If
            ' Any match type other than MatchedOnInvoice clears the flag, and an OCR payment code
            ' then sets it again, so OCR payments are written as no-match regardless of how the
            ' invoice was matched.
            If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnInvoice Then bNoMatch = False

            If IsOCR(oPayment.PayCode) Then
                bNoMatch = True
            End If

            ' The first field is "L" for payment code 901 and "K" for every other code; the same
            ' letter later decides the sign of the amount.
            If oPayment.PayCode = "901" Then
                sLine = "L;"
                sPayType = "L"
            Else
                sLine = "K;"
                sPayType = "K"
            End If

            sKOARNavn = ""
            ' For a no-match invoice the KOART letter is the first character of MyField, with "R"
            ' and "I" both turned into "K" and any other letter kept, so "M" can only arise this
            ' way. A no-match invoice without MyField gets "F", and every other invoice gets "N".
            If Not EmptyString(oInvoice.MyField) And bNoMatch Then
                'Set Mark KOART = 'R' when UNIQUE-ID exists in MyField
                sKOARNavn = Left$(oInvoice.MyField, 1)
                If sKOARNavn = "R" Then
                    sKOARNavn = "K"
                ElseIf sKOARNavn = "I" Then
                    sKOARNavn = "K"
                Else
                    'Keep the original value
                End If
            ElseIf bNoMatch Then
                ' KOART = F when not unique
                sKOARNavn = "F"
            Else
                sKOARNavn = "N"
            End If

            sLine = sLine & sKOARNavn & ";"                   'KOART

            sLine = sLine & Trim$(oPayment.VoucherNo) & ";"   'BILAGTEKST

            ' Matched invoices normally write MATCH_ID as the account, but under ALNETRO_UK a
            ' customer match writes the customer number instead. No-match invoices always write
            ' the customer number here.
            If Not bNoMatch Then
                ' If not no match then what are we matching against
                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer And sSpecial = "ALNETRO_UK" Then
                    'Special because the same Name_1 goes to several customers in AX
                    sLine = sLine & Trim$(oInvoice.CustomerNo) & ";"  ' Customer
                Else
                    sLine = sLine & oInvoice.MATCH_ID & ";"  ' Ax - account
                End If
            Else
                sLine = sLine & Trim$(oInvoice.CustomerNo) & ";"   ' Kundenr
            End If

            ' The invoice number is written for KOART "N", and for "M" only on no-match invoices;
            ' every other case leaves this field empty.
            If sKOARNavn = "M" And bNoMatch Then
                sLine = sLine & Trim$(oInvoice.InvoiceNo) & ";"           ' Fakturanr
            ElseIf sKOARNavn = "N" Then
                sLine = sLine & Trim$(oInvoice.InvoiceNo) & ";"
            Else
                sLine = sLine & ";"               ' empty if NO_MATCH
            End If

            ' ALNETRO_UK takes the date from DATE_Payment, then DATE_Value, and only then from
            ' sTransactionDate, skipping each stored date that equals the fixed comparison value.
            ' Stored dates are YYYYMMDD and are rewritten as DD.MM.YYYY by taking the last two,
            ' the middle two and the first four characters. Other specials write sTransactionDate
            ' unchanged.
            If sSpecial = "ALNETRO_UK" Then
                'Check DATE_payment 1st, then DATE_value 2nd, then bank for date
                Dim sDate As String = Nothing

                If oPayment.DATE_Payment <> "19900101" Then
                    sDate = Right$(oPayment.DATE_Payment, 2) & "." & Mid$(oPayment.DATE_Payment, 5, 2) & "." & Left$(oPayment.DATE_Payment, 4)
                Else
                    If oPayment.DATE_Value <> "19900101" Then
                        sDate = Right$(oPayment.DATE_Value, 2) & "." & Mid$(oPayment.DATE_Value, 5, 2) & "." & Left$(oPayment.DATE_Value, 4)
                    Else
                        sDate = sTransactionDate
                    End If
                End If
                sLine = sLine & sDate & ";"      ' Transaction Date
            Else
                sLine = sLine & sTransactionDate & ";"      ' Transaction Date
            End If
            ' "L" lines keep the sign of the invoice amount and "K" lines invert it, so an invoice
            ' amount of 1500 is passed on as -1500 for a "K" line.
            If sPayType = "L" Then
                sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".") & ";"
            Else
                sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ".") & ";"
            End If

            ' oPayment.MON_InvoiceCurrency should now have correct value
            If Len(Trim$(oPayment.MON_InvoiceCurrency)) = 3 Then
                sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency) & ";"
            Else
                ' must set a default value. should not happen, but
                sLine = sLine & "NOK" & ";"
            End If

            ' Rates 0 and 100 are both written as "100". Other rates go through Str$, which always
            ' uses a dot as decimal sign and puts a leading space before positive numbers that
            ' Trim$ removes, so 8.5 becomes "8.5".
            If oPayment.MON_LocalExchRate = 0 Or oPayment.MON_LocalExchRate = 100 Then
                sLine = sLine & "100" & ";"
            Else
                sLine = sLine & Trim$(Str$(oPayment.MON_LocalExchRate)) & ";"
            End If

            ' This column carries MATCH_ID for no-match "K" lines, and for "F" lines the invoice
            ' number, falling back to MATCH_ID when an invoice match has no invoice number. In
            ' every other case OCR payments write Unique_Id, other matched lines write "0" and the
            ' rest stay empty.
            If sKOARNavn = "K" And bNoMatch Then
                sLine = sLine & oInvoice.MATCH_ID & ";"   ' Only show ledger account if KOART = 'K'
            ElseIf sKOARNavn = "F" Then

                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice And EmptyString(oInvoice.InvoiceNo) Then
                    sLine = sLine & Trim$(oInvoice.MATCH_ID) & ";"
                Else
                    sLine = sLine & Trim$(oInvoice.InvoiceNo) & ";"   ' fakturanr
                End If

            Else
                ' OCR payments ignore all values except REF_Own
                ' and oCR
                If IsOCR(oPayment.PayCode) Then
                    sLine = sLine & oInvoice.Unique_Id & ";"
                Else
                    If Not (bNoMatch) Then
                        sLine = sLine & "0" & ";"
                    Else
                        sLine = sLine & ";"
                    End If
                End If

            End If

            ' Add freetext_payment and oPayment.VoucherNo to Freetext
            sFreetext = ""
            ' The payment voucher number is appended after the collected freetext, or used alone
            ' when none was found; semicolons become commas so the text cannot split the record
            ' into extra fields.
            sFreetext = sFreetext_Payment
            If Not EmptyString(sFreetext) Then
                sFreetext = sFreetext & " " & Trim$(oPayment.VoucherNo)
            Else
                sFreetext = Trim$(oPayment.VoucherNo)
            End If
            sFreetext = Replace(sFreetext, ";", ",")
            sLine = sLine & sFreetext & ";"                          ' Free text

            ' AxRemitBank
            ' AxInvLineNum ! Alltid 0
            sLine = sLine & ";"

            ' AxVatCode
            ' AxVoucher
            ' AxInvoiceId
            ' AxInvoiceDate
            ' AxSumTaxValue

            sLine = sLine & ";;;;;;;;;"


            'E_Account (bankgironr - IBAN)
            'Belastes kontonr.
            If Mid$(oPayment.E_Account, 5, 1) <> "9" Then
                sLine = sLine & Trim$(oPayment.E_Account) & ";"
            Else
                sLine = sLine & ";"
            End If

            'AxCurrRate
            'Betalerns valutakurs (kurs pr1valutabetalingen)
            sLine = sLine & ";"

            sDateText = Nothing
            ' DATE_payment as Transaction Date
            If oPayment.DATE_Payment <> "19900101" Then
                sDateText = Right$(oPayment.DATE_Payment, 2) & "." & Mid$(oPayment.DATE_Payment, 5, 2) & "." & Left$(oPayment.DATE_Payment, 4)
            Else
                If oPayment.DATE_Value <> "19900101" Then
                    sDateText = Right$(oPayment.DATE_Value, 2) & "." & Mid$(oPayment.DATE_Value, 5, 2) & "." & Left$(oPayment.DATE_Value, 4)
                Else
                    sDateText = Format$(Now, "dd.MM.yyyy")
                End If
            End If
            sLine = sLine & sDateText

            ' Only the ALNETRO variants get the six dimension columns; for every other special the
            ' line ends after the date.
            If sSpecial = "ALNETRO" Or sSpecial = "ALNETRO_UK" Then
                'Dimensions 1 and 2
                sLine = sLine & ";" & oInvoice.Dim1.Trim & ";"
                sLine = sLine & oInvoice.Dim2.Trim & ";"
                'Dimension 3
                sLine = sLine & oInvoice.Dim3.Trim & ";"
                'Dimesjon 4
                sLine = sLine & oInvoice.Dim4.Trim & ";"
                'Dimension 5
                sLine = sLine & oInvoice.Dim5.Trim & ";"
                'Dimension 6
                sLine = sLine & oInvoice.Dim6.Trim
            End If
        End If

        WriteDorverel_AxTransaction = sLine

    End Function
    ''' <summary>
    ''' Removes every invoice whose MATCH_ID is exactly "192000" and subtracts its amount from both
    ''' its payment and its batch total. All loops run from Count down to 1, so removing an item by
    ''' index never shifts the items not yet visited. A payment left with no invoices is removed, as
    ''' is a batch left with no payments and a BabelFile left with no batches.
    ''' </summary>
    Public Sub Cyverio_PrepareExport(ByVal oBabelFiles As BabelFiles)
        'Remove/do not export any the payments with BREF_ID 192000 - since it is already matched i Delta and exported earlier. .

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim iBabelCounter As Integer
        Dim iBatchCounter As Integer
        Dim iPaymentCounter As Integer
        Dim iInvoiceCounter As Integer
        Dim nBatchAmount As Double
        Dim nPaymentAmount As Double

        For iBabelCounter = oBabelFiles.Count To 1 Step -1

            oBabelFile = oBabelFiles.Item(iBabelCounter)

            For iBatchCounter = oBabelFile.Batches.Count To 1 Step -1

                nBatchAmount = 0

                oBatch = oBabelFile.Batches.Item(iBatchCounter)

                For iPaymentCounter = oBatch.Payments.Count To 1 Step -1

                    nPaymentAmount = 0

                    oPayment = oBatch.Payments.Item(iPaymentCounter)

                    For iInvoiceCounter = oPayment.Invoices.Count To 1 Step -1

                        oInvoice = oPayment.Invoices.Item(iInvoiceCounter)

                        If oInvoice.MATCH_ID = "192000" Then
                            'Remove invoice
                            nPaymentAmount = nPaymentAmount + oInvoice.MON_InvoiceAmount
                            nBatchAmount = nBatchAmount + oInvoice.MON_InvoiceAmount
                            oPayment.Invoices.Remove(iInvoiceCounter)

                        End If

                    Next

                    ' A payment holding invoices of 300 with MATCH_ID "192000" and 200 with
                    ' another id gets nPaymentAmount 300, so its MON_InvoiceAmount drops by 300
                    ' and it keeps the 200 invoice; nBatchAmount collects the same 300 for the
                    ' batch.
                    oPayment.MON_InvoiceAmount = oPayment.MON_InvoiceAmount - nPaymentAmount
                    'Remove empty payments
                    If oPayment.Invoices.Count = 0 Then
                        oBatch.Payments.Remove(iPaymentCounter)
                    End If

                Next

                ' The batch total is reduced by the sum of removed invoices across all its
                ' payments, including those of payments that were dropped as empty.
                oBatch.MON_InvoiceAmount = oBatch.MON_InvoiceAmount - nBatchAmount

                'Remove empty batches
                If oBatch.Payments.Count = 0 Then
                    oBabelFile.Batches.Remove(iBatchCounter)
                End If

            Next

            'Remove empty BabelFiles
            If oBabelFile.Batches.Count = 0 Then
                oBabelFiles.Remove(iBabelCounter)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Removes every payment already flagged Exported and subtracts its MON_InvoiceAmount from the
    ''' batch total, then drops batches and BabelFiles left empty. Reverse index loops keep the
    ''' removals from skipping items, and the invoices of payments that stay are left untouched.
    ''' </summary>
    Public Sub TELNOFEN_PrepareExportRemoveExportedPayments(ByVal oBabelFiles As BabelFiles)
        'For Telnofen we will remove already exported payments from the file
        'This is because Telnofen earlier said they wanted everything from earlier days in Delta - 22.08.2014
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim iBabelCounter As Integer
        Dim iBatchCounter As Integer
        Dim iPaymentCounter As Integer
        Dim nBatchAmount As Double

        For iBabelCounter = oBabelFiles.Count To 1 Step -1
            oBabelFile = oBabelFiles.Item(iBabelCounter)
            For iBatchCounter = oBabelFile.Batches.Count To 1 Step -1
                nBatchAmount = 0
                oBatch = oBabelFile.Batches.Item(iBatchCounter)
                For iPaymentCounter = oBatch.Payments.Count To 1 Step -1
                    oPayment = oBatch.Payments.Item(iPaymentCounter)
                    If oPayment.Exported Then
                        nBatchAmount = nBatchAmount + oPayment.MON_InvoiceAmount
                        oBatch.Payments.Remove(iPaymentCounter)
                    End If
                Next
                oBatch.MON_InvoiceAmount = oBatch.MON_InvoiceAmount - nBatchAmount
                'Remove empty batches
                If oBatch.Payments.Count = 0 Then
                    oBabelFile.Batches.Remove(iBatchCounter)
                End If
            Next
            'Remove empty BabelFiles
            If oBabelFile.Batches.Count = 0 Then
                oBabelFiles.Remove(iBabelCounter)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills in posting data for final but unmatched invoices on payments that are not fully
    ''' matched. The values come from two lookups for the client owning the payment's I_Account: the
    ''' no-match account with its six extra values, and the account named "UNSETTLED AP BB" with its
    ''' values. Payment code 901 takes the second set and all other codes the first, written into
    ''' MATCH_ID and Dim1 to Dim6.
    ''' </summary>
    Public Sub Alnetro_AddUnmatched(ByVal oBabelFiles As BabelFiles)
        'This sub was not created because of any countryspesific rule. However, when postings are done agiasnt ledger accounts/customers
        ' in AX, then all postings must result in a result. Since this is not always the case, a posting against AX must be done for 
        ' unmatched transactions as well.
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim bFoundPayment As Boolean
        Dim sCurrentAccount As String = ""
        Dim sNoMatchAccount As String
        Dim sNoMatchVATCode As String
        Dim sNoMatchVoucher As String
        Dim sNoMatchInvoiceId As String
        Dim sNoMatchInvoiceDate As String
        Dim sNoMatchSumTaxValue As String
        Dim sNoMatchSumLineDisc As String
        Dim sNoMatch_Account As String
        Dim sNoMatch_VATCode As String
        Dim sNoMatch_Voucher As String
        Dim sNoMatch_InvoiceId As String
        Dim sNoMatch_InvoiceDate As String
        Dim sNoMatch_SumTaxValue As String
        Dim sNoMatch_SumLineDisc As String

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If Not oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                        ' Lookups run only when I_Account differs from sCurrentAccount and the
                        ' payment uses a profile; otherwise the values already in the variables
                        ' from an earlier payment are reused.
                        If oPayment.I_Account <> sCurrentAccount Then
                            ' Get correct value for NoMatchAccount and NoMatchVAtCode for chosen Account
                            If oPayment.VB_ProfileInUse Then
                                ' Find correct FileSetup - for the specific Account
                                bFoundPayment = False
                                ' Three nested loops search FileSetups, Clients and Accounts for
                                ' the trimmed I_Account; the Exit For at each level leaves oClient
                                ' on the client that owns the account, which both lookups below
                                ' depend on.
                                For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                    For Each oClient In oFileSetup.Clients
                                        For Each oAccount In oClient.Accounts
                                            If Trim$(oPayment.I_Account) = Trim$(oAccount.Account) Then
                                                bFoundPayment = True
                                                Exit For
                                            End If
                                        Next
                                        If bFoundPayment Then Exit For
                                    Next
                                    If bFoundPayment Then
                                        Exit For
                                    End If
                                Next oFileSetup
                                If bFoundPayment Then
                                    ' The string variables passed here are the ones later copied
                                    ' into Dim1 to Dim6, so the values they hold after these calls
                                    ' are what the unmatched invoices receive.
                                    sNoMatchAccount = bb_utils.GetNoMatchAccount(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, _
                                                sNoMatchVATCode, sNoMatchVoucher, sNoMatchInvoiceId, sNoMatchInvoiceDate, _
                                                sNoMatchSumTaxValue, sNoMatchSumLineDisc, "", "", "", "")

                                    '- GetNoMatchAccount will use the setupID of the specifc account
                                    ' - sNoMatch_Account will be set with last account being used.
                                    ' - Does not matter which account being used, as long as we use last client_id
                                    sNoMatch_Account = bb_utils.GetAccountFromName(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, "UNSETTLED AP BB", _
                                                sNoMatch_VATCode, sNoMatch_Voucher, sNoMatch_InvoiceId, sNoMatch_InvoiceDate, _
                                                sNoMatch_SumTaxValue, sNoMatch_SumLineDisc, "", "", "", "")
                                Else
                                    ' An I_Account found under no client of the profile stops
                                    ' processing with error 12003, with the account included in
                                    ' the message.
                                    Err.Raise(12003, "WritePelnoVik_InnbetalingsFile", LRS(12003, oPayment.I_Account, Nothing, Nothing))
                                End If
                            End If
                        End If

                        For Each oInvoice In oPayment.Invoices
                            ' Only invoices marked final and not matched are changed; matched
                            ' invoices keep their own MATCH_ID and dimensions.
                            If oInvoice.MATCH_Final AndAlso Not oInvoice.MATCH_Matched Then
                                'Add info for NO_MATCH-postings in AX'
                                If oPayment.PayCode = "901" Then
                                    oInvoice.MATCH_ID = sNoMatch_Account
                                    oInvoice.Dim1 = sNoMatch_VATCode
                                    oInvoice.Dim2 = sNoMatch_Voucher
                                    oInvoice.Dim3 = sNoMatch_InvoiceId
                                    oInvoice.Dim4 = sNoMatch_InvoiceDate
                                    oInvoice.Dim5 = sNoMatch_SumTaxValue
                                    oInvoice.Dim6 = sNoMatch_SumLineDisc
                                Else
                                    oInvoice.MATCH_ID = sNoMatchAccount
                                    oInvoice.Dim1 = sNoMatchVATCode
                                    oInvoice.Dim2 = sNoMatchVoucher
                                    oInvoice.Dim3 = sNoMatchInvoiceId
                                    oInvoice.Dim4 = sNoMatchInvoiceDate
                                    oInvoice.Dim5 = sNoMatchSumTaxValue
                                    oInvoice.Dim6 = sNoMatchSumLineDisc
                                End If
                            End If
                        Next
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
    End Sub
    ''' <summary>
    ''' Writes one line per selected payment to a file named like sFilenameOut but with the
    ''' extension replaced by "pending", then renames it to sFilenameOut, so the final name appears
    ''' only after all content is written. A payment is selected when it is not exported, its
    ''' VB_FilenameOut_ID equals iFormat_ID and, when bMultiFiles is set, it also matches sI_Account
    ''' and sOwnRef. Any exception closes the file and is rethrown as a PaymentException; otherwise
    ''' the result is True.
    ''' </summary>
    Public Function WriteDalnerix(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim lPos As Integer
        Dim lPos2 As Double
        Dim sTemp As String
        Dim sExtension As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bExportoBabelFile As Boolean
        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim bWriteThisPayment As Boolean
        Dim sMessageId As String
        Dim sBank_I_Account As String
        Dim sBank_SWIFTCode As String
        Dim lCounter As Long
        Dim sDate As String
        Dim sBatchNo As String
        Dim sInvoiceNo As String
        Dim sTransactionCode As String

        oFs = New Scripting.FileSystemObject

        Try
            bWriteThisPayment = False

            lCounter = 0
            ' Open the file
            lPos = InStrRev(sFilenameOut, ".")
            sExtension = Mid$(sFilenameOut, lPos + 1)

            ' The file is written with the extension "pending" and renamed when all data is written

            oFile = oFs.OpenTextFile(Left$(sFilenameOut, lPos) & "pending", Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)

            ' A BabelFile is exported only when it holds at least one selectable payment and its
            ' message id occurs somewhere in sFilenameOut.
            For Each oBabelFile In oBabelFiles
                bExportoBabelFile = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Exported = False Then
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles Then
                                    ' find a payment that is not exported, with correct filename_id, correct I_account, correct REF_Own
                                    'and correct filename.
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBabelFile = True
                                        End If
                                    End If
                                Else
                                    bExportoBabelFile = True
                                End If
                            End If
                        End If
                        If bExportoBabelFile Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabelFile Then
                        'Find a suitable MessageId
                        If oBabelFile.ImportFormat = BabelFiles.FileType.CREMUL Then
                            sMessageId = oBabelFile.EDI_MessageNo
                        Else
                            If Not EmptyString(oBabelFile.File_Id) Then
                                sMessageId = Trim$(oBabelFile.File_Id)
                            Else
                                sMessageId = Format(Now, "yyyyMMddHHmmss")
                            End If
                        End If
                        ' Test if this MessageNo belongs to the chosen File then bExportoBabelFile = True
                        ' We have no date in the new filename ("pending"), so we can't test on the name.
                        ' Will use the MessageId, which should be unique in the filename as well
                        If Not InStr(1, sFilenameOut, sMessageId) > 0 Then
                            bExportoBabelFile = False
                        End If
                    End If
                    If bExportoBabelFile Then
                        Exit For
                    End If
                Next oBatch

                If bExportoBabelFile Then 's
                    nCounter = 0
                    'Writing each BabelFile
                    For Each oBatch In oBabelFile.Batches
                        bExportoBatch = False
                        ' Each batch is scanned again so that batches without a selectable payment
                        ' are skipped entirely; lCounter counts only the batches that are written.
                        For Each oPayment In oBatch.Payments
                            If oPayment.Exported = False Then
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles Then
                                        ' find a payment that is not exported, with correct filename_id, correct I_account, correct REF_Own
                                        'and correct filename.
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoBatch = True
                                            End If
                                        End If
                                    Else
                                        bExportoBatch = True
                                    End If
                                End If
                            End If
                            If bExportoBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportoBatch Then
                            lCounter = lCounter + 1
                            For Each oPayment In oBatch.Payments
                                ' The selection test is applied once more per payment, because a
                                ' selected batch can still hold payments that are exported or
                                ' belong to another format, account or reference.
                                bWriteThisPayment = False
                                If oPayment.Exported = False Then
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If bMultiFiles Then
                                            ' find a payment that is not exported, with correct filenameout_id, correct I_account, correct REF_Own
                                            'and correct filename.
                                            If oPayment.I_Account = sI_Account Then
                                                If oPayment.REF_Own = sOwnRef Then
                                                    bWriteThisPayment = True
                                                End If
                                            End If
                                        Else
                                            bWriteThisPayment = True
                                        End If
                                    End If
                                End If

                                If bWriteThisPayment Then

                                    ' Each record will start with REF_BankX
                                    sDate = Trim$(oBatch.REF_Bank)

                                    ' The batch REF_Bank fills the first field and, when the batch
                                    ' holds a single payment without REF_Bank1, also the batch
                                    ' number; otherwise each payment supplies its own REF_Bank1,
                                    ' and REF_Bank2 always gives the invoice number.
                                    If oBatch.Payments.Count = 1 And EmptyString(oPayment.REF_Bank1) Then
                                        'If only one payment in the batch, then only print Ref_Bank
                                        sBatchNo = oBatch.REF_Bank
                                    Else
                                        'If more than one payment in the batch, then print REF_Bank1 for each payment
                                        sBatchNo = oPayment.REF_Bank1
                                    End If
                                    sInvoiceNo = oPayment.REF_Bank2

                                    ' Write the transaction
                                    sLine = WriteComarch_Transaction(TransformDnBNORReference(sDate), TransformDnBNORReference(sBatchNo), TransformDnBNORReference(sInvoiceNo), oPayment, sMessageId, sFilenameOut)
                                    ' All three references pass through the reference
                                    ' transformation before the transaction line is built, and
                                    ' each selected payment gives exactly one line.
                                    oFile.WriteLine(sLine)
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile

            oFile.Close()
            oFile = Nothing

            ' The rename runs only after Close, so sFilenameOut is created only once the full
            ' content has been flushed.
            oFs.MoveFile(Left$(sFilenameOut, lPos) & "pending", sFilenameOut)

        Catch ex As Exception
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            ' The wrapped exception carries oPayment as last assigned, which may be a payment from
            ' one of the scan loops rather than the one being written.
            Throw New valdeNia.Payment.PaymentException("Function: WriteDalnerix" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function
End Module

' Exports matched incoming payments to two outputs. Payments whose final invoices all pass the
' invoice-number test get status 99 and go to WriteOCR.WriteOCRFile. The rest are written to
' sFilenameOut as fixed-width posting records: one per final invoice, then one balancing record on
' the GL account looked up in the profile. Exported and StatusCode on each Payment carry the state
' between the passes, so classification must run before the OCR call, and the reset pass before
' the record pass. Option Compare Text makes every string comparison here case-insensitive,
' including the account, client, status and asterisk tests.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess
Imports Microsoft.VisualBasic.Compatibility
Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns True whenever it completes. Any failure, including the Err.Raise calls inside the
    ''' Try, is caught and rethrown as a Payment.PaymentException, so a caller sees either True or
    ''' an exception. The parameters are ByRef, but none of them is reassigned here; only the
    ''' Payment and Invoice objects reached through oBabelFiles are changed.
    ''' </summary>
    Public Function WriteNorgesOblarix(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef eTypeofRecords As TypeofRecords) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oTS As Scripting.TextStream
        Dim i As Double
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim iLineNo As Short
        Dim sHeadTxt As String
        Dim smyTxt As String
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bLastPaymentInBatch As Boolean
        Dim bLastBatchInFile As Boolean
        Dim bExportoBabel As Boolean
        Dim bInvoiceDataExists As Boolean
        Dim sLine As String
        Dim bMultipleCreditAccounts As Boolean
        Dim sAccountIDENR As String
        Dim sOldI_Account As String
        Dim bSetAPartner As Boolean
        Dim sVoucherType As String
        Dim sOldVoucherType As String
        Dim sOldClientNo As String
        Dim sTmp As String
        Dim bFileStartWritten As Boolean
        Dim sSpecial As String
        Dim bOCRFileWritten As Boolean

        Try

            oFs = New Scripting.FileSystemObject

            'Set InvoiceData to no:
            bInvoiceDataExists = False
            bMultipleCreditAccounts = True
            sOldI_Account = ""
            sVoucherType = "0"
            ' Voucher type written into every record until a profile client with a non-empty
            ' VoucherType is found. From then on it keeps that client's value for later payments,
            ' even across babel files.
            sOldVoucherType = "BA"

            ' The output file is opened lazily, on the first babel file that has a qualifying
            ' payment, so no file is created or touched when nothing qualifies.
            bFileStartWritten = False

            ' First pass: classify each payment from its final invoices before anything is
            ' written. Non-final invoices are ignored here and in the record pass.
            For Each oBabel In oBabelFiles
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments

                        ' Need to test if match is done in both reskontro and hovedbok

                        Dim bInvoiceMatchKO, bInvoiceMatchHB As Boolean
                        Dim sTempOCRMatchNo As String

                        ' The second flag starts True. It is cleared by any final invoice that is
                        ' unmatched, already has a MATCH_ClientNo, or has an InvoiceNo that is
                        ' empty or not eight characters long. The first flag is set by any final
                        ' invoice that passes those tests. A payment with no final invoices
                        ' therefore keeps the second flag True and is treated as fully qualifying.
                        bInvoiceMatchKO = False
                        bInvoiceMatchHB = True

                        For Each oInvoice In oPayment.Invoices
                            ' ved match filet, tror vi at noen av betalingene er matchet uten
                            ' faktura. Da blir MATCH_ClientNo blank, og resten bommer
                            ' derfor test på Empty for riktig MATCH_ID
                            If oInvoice.MATCH_Final Then
                                If oInvoice.MATCH_Matched Then
                                    ' Sjekk på ref
                                    sTempOCRMatchNo = oInvoice.MATCH_ClientNo
                                    If EmptyString(sTempOCRMatchNo) Then
                                        sTempOCRMatchNo = oInvoice.InvoiceNo
                                        If Not EmptyString(sTempOCRMatchNo) Then
                                            If Len(oInvoice.InvoiceNo) = 8 Then
                                                ' The new id is the six characters from position 3
                                                ' onward, followed by what AddCDV10digit returns for
                                                ' them. For InvoiceNo 12345678 the base is 345678.
                                                ' MATCH_ID is overwritten with the same value.
                                                oInvoice.Unique_Id = Mid$(oInvoice.InvoiceNo, 3) & AddCDV10digit((Mid$(oInvoice.InvoiceNo, 3)))
                                                oInvoice.MATCH_ID = oInvoice.Unique_Id
                                                bInvoiceMatchKO = True
                                            Else
                                                bInvoiceMatchHB = False
                                            End If
                                        Else
                                            bInvoiceMatchHB = False
                                        End If
                                    Else
                                        bInvoiceMatchHB = False
                                    End If
                                Else
                                    bInvoiceMatchHB = False
                                End If
                            End If
                        Next
                        ' If every final invoice qualified, status 99 marks the payment for the
                        ' OCR call. If some qualified and others did not, the payment mixes both
                        ' kinds of posting and processing stops. If none qualified, the payment is
                        ' flagged Exported before the OCR call, and the pass after the call clears
                        ' that flag again.
                        If bInvoiceMatchHB Then
                            ' Endre statuskode
                            oPayment.StatusCode = "99"
                        ElseIf bInvoiceMatchKO Then
                            'throw an error
                            Err.Raise(38416, "WriteNorgesOblaRix", "Det er ført både mot hovedbok og reskontro på samme innbetaling." & vbCrLf & _
                                "Dette er ikke en gyldig føring." & vbCrLf & "Start PelnoVik på nytt, hent fram betalingen og endre posteringen." & vbCrLf & vbCrLf & "Betalers navn: " & Trim(oPayment.E_Name) & vbCrLf & "Beløp" & ConvertFromAmountToString(oPayment.MON_InvoiceAmount / 100, "", ",.") & vbCrLf & vbCrLf & "Program avbrytes!")
                        Else
                            oPayment.Exported = True
                        End If

                    Next oPayment
                Next oBatch
            Next oBabel

            ' Write to filename_ocr
            bOCRFileWritten = WriteOCR.WriteOCRFile(oBabelFiles, False, Left$(sFilenameOut, Len(sFilenameOut) - 4) & "KID" & Right$(sFilenameOut, 4), iFormat_ID, sI_Account, "", "", True, False, "", True)

            ' Runs after the KID file is written; its name is sFilenameOut with KID inserted
            ' before the last four characters, so out.txt becomes outKID.txt, and sFilenameOut
            ' needs at least four characters. Status 99 payments are marked Exported, with status
            ' 02, so the record pass skips them. Every other payment is reset to not exported so
            ' it can be written to sFilenameOut.
            For Each oBabel In oBabelFiles
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.StatusCode = "99" Then
                            oPayment.Exported = True
                            oPayment.StatusCode = "02"
                        Else
                            oPayment.Exported = False
                        End If
                    Next
                Next
            Next

            ' Third pass. A babel file produces output only if one of its batches holds an
            ' unexported payment that passes the filter used below. bLastBatchInFile is reset for
            ' each babel file.
            For Each oBabel In oBabelFiles
                bLastBatchInFile = False

                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Exported = False Then
                            If bMultiFiles = False Then
                                bLastBatchInFile = True
                            Else
                                ' In multi-file mode a payment qualifies when its I_Account equals
                                ' sI_Account, or sI_Account is empty, and its VB_ClientNo is empty
                                ' or equals sClientNo. The same test is repeated at batch level
                                ' and at payment level below.
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bLastBatchInFile = True
                                        End If
                                    Else
                                        bLastBatchInFile = True
                                    End If
                                End If
                            End If
                        End If
                    Next oPayment
                    If bLastBatchInFile Then
                        ' One qualifying payment is enough to know this babel file has output, so
                        ' the scan stops early.
                        Exit For
                    End If
                Next oBatch
                If bLastBatchInFile Then
                    If Not bFileStartWritten Then
                        ' Opened for appending, created if missing, in ASCII mode. Repeated calls
                        ' with different filters therefore add to the same file instead of
                        ' overwriting it.
                        oTS = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
                        bFileStartWritten = True
                    End If
                    For Each oBatch In oBabel.Batches
                        ' added in 3.0.6 - fix of problem
                        ' must have at least one payment to write
                        bLastPaymentInBatch = False
                        ' Pre-scan so a batch without any qualifying payment is skipped entirely.
                        For Each oPayment In oBatch.Payments
                            If oPayment.Exported = False Then
                                If bMultiFiles = False Then
                                    bLastPaymentInBatch = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bLastPaymentInBatch = True
                                            End If
                                        Else
                                            bLastPaymentInBatch = True
                                        End If
                                    End If
                                End If
                            End If
                            If bLastPaymentInBatch Then
                                Exit For
                            End If
                        Next oPayment
                        ' end added 3.0.6
                        If bLastPaymentInBatch Then
                            For Each oPayment In oBatch.Payments
                                bExportoBabel = False
                                If oPayment.Exported = False Then
                                    If bMultiFiles = False Then
                                        bExportoBabel = True
                                    Else
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportoBabel = True
                                                End If
                                            Else
                                                bExportoBabel = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportoBabel Then
                                    ' The profile lookup runs only when the account differs from
                                    ' the previous written payment. Otherwise sAccountIDENR,
                                    ' sSpecial, sOldVoucherType and bSetAPartner keep the values
                                    ' from the earlier payment.
                                    If oPayment.I_Account <> sOldI_Account Then

                                        ' Cleared on every account change and refilled only when
                                        ' the matched account belongs to a different client than
                                        ' the last one. Two accounts of the same client in a row
                                        ' therefore leave it empty for the second.
                                        sSpecial = ""

                                        If oPayment.VB_ProfileInUse Then
                                            ' find the correct FileSetup, to send along
                                            ' 16.03.2023 - removed test for FileSetup_ID
                                            bSetAPartner = False
                                            For Each oFileSetup In oBabel.VB_Profile.FileSetups
                                                For Each oClient In oFileSetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        ' The first account in profile order whose Account
                                                        ' equals the payment's I_Account is used. The Exit
                                                        ' For chain below stops all three loops once it is
                                                        ' found.
                                                        If oPayment.I_Account = oaccount.Account Then
                                                            ' Kept for the balancing record, where xDelim's
                                                            ' hyphen parts 1 to 3 fill its three 8-character
                                                            ' account fields.
                                                            sAccountIDENR = Trim$(oaccount.GLAccount)
                                                            sOldI_Account = oPayment.I_Account
                                                            bSetAPartner = True
                                                            If sOldClientNo <> oClient.ClientNo Then

                                                                ' The client's voucher type replaces the current one
                                                                ' only when the batch uses a profile and the client
                                                                ' has one. Otherwise the previous value, initially
                                                                ' BA, stays.
                                                                If oBatch.VB_ProfileInUse Then
                                                                    If Not EmptyString(oClient.VoucherType) Then
                                                                        sOldVoucherType = Trim$(oClient.VoucherType)
                                                                    End If
                                                                End If

                                                                sOldClientNo = oClient.ClientNo
                                                                ' Looked up per client. OpenInvoice records take
                                                                ' their three account fields from this value's
                                                                ' hyphen parts.
                                                                sSpecial = GetNoMatchAccount(oBabel.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", "")
                                                            End If
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    If bSetAPartner Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bSetAPartner Then
                                                    Exit For
                                                End If
                                            Next oFileSetup
                                        End If

                                    End If

                                    ' bSetAPartner is changed only by the lookup. A payment with
                                    ' no profile in use therefore inherits the previous result,
                                    ' and the very first such payment raises this error, which the
                                    ' Catch wraps.
                                    If Not bSetAPartner Then
                                        Err.Raise(12003, "WriteTallerio", LRS(12003, Nothing, Nothing, Nothing))
                                    End If

                                    iLineNo = 0

                                    sHeadTxt = ""
                                    ' Default record text: the trimmed payer name, a space, and
                                    ' the value date formatted as DD.MM.YYYY.
                                    sHeadTxt = Trim$(oPayment.E_Name) & " " & VB6.Format(StringToDate((oPayment.DATE_Value)), "DD.MM.YYYY")

                                    For Each oInvoice In oPayment.Invoices

                                        If oInvoice.MATCH_Final Then

                                            smyTxt = ""
                                            sTmp = ""
                                            ' Texts with qualifier 3 or 4 are trimmed and joined
                                            ' with no separator.
                                            For Each oFreeText In oInvoice.Freetexts
                                                If oFreeText.Qualifier = 4 Or oFreeText.Qualifier = 3 Then
                                                    sTmp = sTmp & Trim$(oFreeText.Text)
                                                End If
                                            Next oFreeText

                                            If EmptyString(sTmp) Then
                                                smyTxt = sHeadTxt
                                            Else
                                                ' A leading asterisk replaces the default text:
                                                ' *Rent becomes Rent. Without it, the text is
                                                ' appended after a hyphen, giving name date-Rent.
                                                If Left$(sTmp, 1) = "*" Then
                                                    smyTxt = Mid$(sTmp, 2)
                                                Else
                                                    smyTxt = sHeadTxt & "-" & sTmp
                                                End If
                                            End If

                                            ' Each record is built from fixed-width fields: a
                                            ' 12-character stamp from the current date (1-12),
                                            ' four 2-character codes (13-20), and three
                                            ' 8-character account fields (21-44). Then come spaces
                                            ' (45-80), the 0 code (81-82), two spaces, the
                                            ' currency (85-87), the 1 code (88-89), and two
                                            ' 20-character amounts (90-129). These are followed by
                                            ' spaces up to 200, 50 characters of text, two
                                            ' 8-character dates and 553 spaces, so the record is
                                            ' 819 characters when each padded field keeps its
                                            ' width.
                                            sLine = ""

                                            'From position 1-12
                                            sLine = PadRight(VB6.Format(Now, "44YYYYMMDD"), 12, " ")

                                            sLine = sLine & "BI"

                                            ' Padded to two characters so the voucher type always
                                            ' occupies the same columns.
                                            sLine = sLine & PadRight(sOldVoucherType, 2, " ")

                                            sLine = sLine & "GL"

                                            sLine = sLine & "NF"

                                            ' Account fields come from the client's no-match value
                                            ' for open-invoice matches, from MATCH_ID when it is a
                                            ' hyphenated customer match, and otherwise from
                                            ' MATCH_ClientNo, CustomerNo and MATCH_ID in turn.
                                            If oInvoice.MATCH_MatchType = MatchType.OpenInvoice Then
                                                sLine = sLine & PadRight(xDelim(sSpecial, "-", 1, "", "", ""), 8, " ")
                                                sLine = sLine & PadRight(xDelim(sSpecial, "-", 2, "", "", ""), 8, " ")
                                                sLine = sLine & PadRight(xDelim(sSpecial, "-", 3, "", "", ""), 8, " ")

                                            Else
                                                ' The length difference counts hyphens. 3000-20-5
                                                ' has two, so the difference 2 is greater than 1 and
                                                ' this branch is taken. 3000-20 has only one and
                                                ' falls through to the separate fields.
                                                If oInvoice.MATCH_MatchType = MatchType.MatchedOnCustomer And Len(oInvoice.MATCH_ID) - Len(Replace$(oInvoice.MATCH_ID, "-", "")) > 1 Then
                                                    sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 1, "", "", ""), 8, " ")
                                                    sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 2, "", "", ""), 8, " ")
                                                    sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 3, "", "", ""), 8, " ")
                                                Else
                                                    If EmptyString(oInvoice.MATCH_ClientNo) Then
                                                        sLine = sLine & Space(8)
                                                    Else
                                                        sLine = sLine & PadRight(Trim$(oInvoice.MATCH_ClientNo), 8, " ")
                                                    End If
                                                    ' A CustomerNo of 0 is written as blanks, the same
                                                    ' as an empty one.
                                                    If EmptyString(oInvoice.CustomerNo) Or Trim$(oInvoice.CustomerNo) = "0" Then
                                                        sLine = sLine & Space(8)
                                                    Else
                                                        sLine = sLine & PadRight(Trim$(oInvoice.CustomerNo), 8, " ")
                                                    End If
                                                    If EmptyString(oInvoice.MATCH_ID) Or Trim$(oInvoice.MATCH_ID) = "0" Then
                                                        sLine = sLine & Space(8)
                                                    Else
                                                        sLine = sLine & PadRight(Trim$(oInvoice.MATCH_ID), 8, " ")
                                                    End If
                                                End If
                                            End If

                                            sLine = sLine & Space(36)

                                            sLine = sLine & "0 "

                                            sLine = sLine & Space(2)

                                            ' Any currency code that is not exactly three
                                            ' characters after trimming is written as NOK, so this
                                            ' field is always three characters.
                                            If Len(Trim$(oPayment.MON_InvoiceCurrency)) = 3 Then
                                                sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency)
                                            Else
                                                sLine = sLine & "NOK"
                                            End If

                                            sLine = sLine & "1 "

                                            ' Invoice amounts are negated, so they post against
                                            ' the positive payment amount on the balancing record.
                                            ' An amount of 125000 is written as -125000, and -500
                                            ' as 500 once Trim drops the sign space Str adds.
                                            ' Amounts are written unscaled, in the same units the
                                            ' error message divides by 100.
                                            sLine = sLine & PadRight(Trim$(Str(oInvoice.MON_InvoiceAmount * -1)), 20, " ")

                                            'Kontért beløp i transaksjonsvalutaen
                                            sLine = sLine & PadRight(Trim$(Str(oInvoice.MON_InvoiceAmount * -1)), 20, " ")

                                            sLine = sLine & Space(71)

                                            ' Trailing spaces are removed before padding to 50
                                            ' characters.
                                            sLine = sLine & PadRight(RTrim(smyTxt), 50, " ")

                                            ' The last eight characters of DATE_Value fill both
                                            ' date fields.
                                            sLine = sLine & Right$(oPayment.DATE_Value, 8)

                                            sLine = sLine & Right$(oPayment.DATE_Value, 8)

                                            sLine = sLine & Space(553)

                                            ' One record per final invoice. When those invoice
                                            ' amounts add up to the payment amount, the invoice
                                            ' records and the balancing record below net to zero.
                                            oTS.WriteLine(sLine)
                                        End If
                                    Next oInvoice

                                    'From position 1-12
                                    sLine = PadRight(VB6.Format(Now, "44YYYYMMDD"), 12, " ")

                                    sLine = sLine & "BI"

                                    sLine = sLine & PadRight(sOldVoucherType, 2, " ")

                                    sLine = sLine & "GL"

                                    sLine = sLine & "NF"

                                    ' Balancing record for the whole payment, placed on the GL
                                    ' account found in the profile lookup.
                                    sLine = sLine & PadRight(xDelim(sAccountIDENR, "-", 1, "", "", ""), 8, " ")
                                    sLine = sLine & PadRight(xDelim(sAccountIDENR, "-", 2, "", "", ""), 8, " ")
                                    sLine = sLine & PadRight(xDelim(sAccountIDENR, "-", 3, "", "", ""), 8, " ")

                                    sLine = sLine & Space(36)

                                    sLine = sLine & "0 "

                                    sLine = sLine & Space(2)

                                    If Len(Trim$(oPayment.MON_InvoiceCurrency)) = 3 Then
                                        sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency)
                                    Else
                                        sLine = sLine & "NOK"
                                    End If

                                    sLine = sLine & "1 "

                                    ' Positive payment amount, the counterpart of the negated
                                    ' invoice amounts above.
                                    sLine = sLine & PadRight(Trim$(Str(oPayment.MON_InvoiceAmount)), 20, " ")

                                    'Kontért beløp i transaksjonsvalutaen
                                    sLine = sLine & PadRight(Trim$(Str(oPayment.MON_InvoiceAmount)), 20, " ")

                                    sLine = sLine & Space(71)

                                    ' The batch's bank reference is used as the text instead of
                                    ' the payer text.
                                    sLine = sLine & PadRight(oBatch.REF_Bank, 50, " ")

                                    sLine = sLine & Right$(oPayment.DATE_Value, 8)

                                    sLine = sLine & Right$(oPayment.DATE_Value, 8)

                                    sLine = sLine & Space(553)

                                    oTS.WriteLine(sLine)

                                    ' Marking the payment Exported makes later calls with another
                                    ' account or client filter skip it.
                                    oPayment.Exported = True
                                End If

                            Next 'payment
                        End If 'bLastPaymentInBatch
                    Next 'batch
                End If 'bLastBatchInFile
            Next

        Catch ex As Exception
            ' The payment being processed when the error occurred travels with the exception along
            ' with the output file name.
            Throw New Payment.PaymentException("Function: WriteNorgesOblarix" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Close the file
            If Not oTS Is Nothing Then
                ' Runs on success and on error alike, so records already written before a failure
                ' stay in the appended file.
                oTS.Close()
                oTS = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception escaped, because every error above is rethrown.
        Return True

    End Function

End Module

' Holds import treatments, each of which walks BabelFiles, then Batches, then Payments (and
' Invoices where needed) and rewrites payment fields in place. One derives match keys from invoice
' free text. One splits each batch total in two by invoice id length and configures a report. Two
' set the domestic pay type for Swedish and Danish cases, and one rebuilds REF_Own with a sequence
' counter kept in the profile. The loop variables are not declared inside the functions, so each
' Catch block sees the file and payment the loops last reached and attaches them to the
' PaymentException it throws.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports valdeNia.BabelFiles

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Scans the joined free text of each payment for match keys: a six-character number starting
    ''' with 9 goes to MATCH_InvoiceNumber, and a dash code or a short number goes to MATCH_MyField;
    ''' any hit also sets Structured.
    ''' </summary>
    Public Function TreatLorveren(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sStrukt As String
        Dim sFreetext As String
        Dim lPos As Long
        ' bx starts True and is never changed, so the function returns True whenever no exception
        ' escapes.
        Dim bx As Boolean

        bx = True

        Try

            ' oBabelFile and oPayment are assigned by these loops rather than declared here, which
            ' is why the Catch block below can still read them.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        '27.08.2011 - collect the freetext of all invoices
                        sFreetext = ""
                        ' A payment's text is built from every free text of every invoice, so a
                        ' key split across two texts can still be found.
                        For Each oInvoice In oPayment.Invoices
                            For Each oFreeText In oInvoice.Freetexts
                                ' The texts are joined with a single space, so a word that ends one
                                ' freetext stays apart from the first word of the next.
                                If sFreetext <> "" Then sFreetext = sFreetext & " "
                                sFreetext = sFreetext & Trim$(oFreeText.Text)
                            Next oFreeText
                        Next oInvoice
                        '27.08.2011 - find invoicenumber, 6 digits starting with 9
                        lPos = 0
                        ' A candidate must follow a space and be followed by a space or the end of
                        ' the text. For example, in "Faktura 912345 betalt" the space at position
                        ' 8 is followed by "912345" and then a space, so "912345" is stored. A
                        ' number at the very start of the text has no space before it and is not
                        ' considered.
                        Do While True
                            lPos = lPos + 1
                            If Mid$(sFreetext, lPos, 2) = " 9" Then
                                If (IsNumeric(Mid$(sFreetext, lPos + 1, 6)) And (Mid$(sFreetext, lPos + 7, 1) = " " Or Len(sFreetext) = lPos + 6)) Then
                                    oPayment.MATCH_InvoiceNumber = Mid$(sFreetext, lPos + 1, 6)
                                    oPayment.Structured = True
                                    Exit Do
                                End If
                            End If
                            ' The scan stops once fewer than seven characters remain after lPos;
                            ' on empty text this happens on the first pass.
                            If lPos > Len(sFreetext) - 6 Then
                                Exit Do
                            End If
                        Loop

                        ' This second scan does not stop at a dash, so a later dash overwrites
                        ' MATCH_MyField. A short number ends the scan and overwrites any dash code
                        ' found before it.
                        lPos = 0
                        Do
                            lPos = lPos + 1
                            If Mid$(sFreetext, lPos, 1) = "-" Then
                                If lPos > 4 Then
                                    ' The window is ten characters starting four before the dash.
                                    ' For "ABCD-1234 xx" the dash is at position 5, giving
                                    ' "ABCD-1234 ", which becomes "ABCD-1234" once spaces are
                                    ' removed.
                                    sStrukt = Mid$(sFreetext, lPos - 4, 10)
                                Else
                                    sStrukt = Mid$(sFreetext, 1, 10)
                                End If
                                sStrukt = Replace(sStrukt, " ", "")
                                '04.03.2020 - "-" added as valid character
                                sStrukt = CheckForValidCharacters(sStrukt, False, False, False, True, "-", False, "", False)

                                ' At most one leading dash is dropped, and a result of a lone "-"
                                ' is not stored.
                                If Left$(sStrukt, 1) = "-" Then sStrukt = Mid$(sStrukt, 2) ' slett én '-'
                                If sStrukt <> "-" Then
                                    oPayment.MATCH_MyField = sStrukt
                                    oPayment.Structured = True
                                End If

                            End If
                            ' After a space, 1 to 3 digits followed by a space are taken, so " 7 "
                            ' gives "7". At position 1, the first character is itself a digit and
                            ' the following checks look one character further on, so 2 to 4 digits
                            ' are taken: "12 abc" gives "12". Digits at the end of the text have
                            ' no trailing space and never match.
                            If (lPos = 1 And IsNumeric(Left$(sFreetext, 1))) Or _
                                 Mid$(sFreetext, lPos, 1) = " " Then
                                If IsNumeric(Mid$(sFreetext, lPos + 1, 1)) Then
                                    If Mid$(sFreetext, lPos + 2, 1) = " " Then
                                        sStrukt = Trim$(Mid$(sFreetext, lPos, 2))
                                        oPayment.MATCH_MyField = sStrukt
                                        oPayment.Structured = True
                                        Exit Do
                                    ElseIf IsNumeric(Mid$(sFreetext, lPos + 2, 1)) Then
                                        If Mid$(sFreetext, lPos + 3, 1) = " " Then
                                            sStrukt = Trim$(Mid$(sFreetext, lPos, 3))
                                            oPayment.MATCH_MyField = sStrukt
                                            oPayment.Structured = True
                                            Exit Do
                                        ElseIf IsNumeric(Mid$(sFreetext, lPos + 3, 1)) Then
                                            If Mid$(sFreetext, lPos + 4, 1) = " " Then
                                                sStrukt = Trim$(Mid$(sFreetext, lPos, 4))
                                                oPayment.MATCH_MyField = sStrukt
                                                oPayment.Structured = True
                                                Exit Do
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' lPos runs one past the text length, so every position, including the
                            ' last, is checked for a dash.
                            If lPos > Len(sFreetext) Then
                                Exit Do
                            End If
                        Loop

                    Next
                Next
            Next

        Catch ex As Exception

            ' Once a file has been reached, the wrapped exception also carries the current payment
            ' and the input filename.
            If oBabelFile IsNot Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)

            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        TreatLorveren = bx

    End Function
    ''' <summary>
    ''' For each batch, sums invoice amounts into two totals by the length of the invoice Unique_Id
    ''' and tags each payment "VIS" or "SAP". It collects the rows in aBatchListArray and sets up
    ''' report 951.
    ''' </summary>
    Public Function TreatTools(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sFilenameOut As String) As Boolean
        Dim iBatchCounter As Double
        Dim iManBatchCounter As Double
        Dim aBatchListArray(,) As Object
        Dim lColumnNo As Long
        Dim oReport As valdeNia.Report
        Dim oBabelReport As valdeNia.BabelReport
        Dim sReportString As String

        '---------------------------------------------------------------------------------
        ' Split OCR batches in Visma and SAP totals
        ' Established 06.09.2019
        '---------------------------------------------------------------------------------

        Try

            iBatchCounter = 0
            iManBatchCounter = 0
            lColumnNo = 0

            ' Rows are the first dimension and columns the second, because ReDim Preserve can only
            ' enlarge the last dimension; each report line is therefore a new column.
            ReDim aBatchListArray(5, 0)
            aBatchListArray(0, lColumnNo) = "Splittede OCR bunter"
            aBatchListArray(1, lColumnNo) = "&M" 'Count of batches (col 2)

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' Both totals restart for every batch and are kept in hundredths, like the
                    ' amounts they add up.
                    iManBatchCounter = 0
                    iBatchCounter = 0
                    lColumnNo = lColumnNo + 1
                    ReDim Preserve aBatchListArray(5, lColumnNo)

                    ' Bunndato
                    lColumnNo = lColumnNo + 1
                    ReDim Preserve aBatchListArray(5, lColumnNo)
                    aBatchListArray(0, lColumnNo) = "&BDato:"
                    aBatchListArray(1, lColumnNo) = oBatch.DATE_Production
                    aBatchListArray(3, lColumnNo) = ""
                    aBatchListArray(4, lColumnNo) = ""

                    ' Opprinnelig bunt
                    lColumnNo = lColumnNo + 1
                    ReDim Preserve aBatchListArray(5, lColumnNo)
                    aBatchListArray(0, lColumnNo) = "&BOpprinnelig bunt:"
                    aBatchListArray(1, lColumnNo) = ""
                    aBatchListArray(3, lColumnNo) = ""
                    ' Amounts are divided by 100 for display, so 123456 is shown as 1,234.56 with
                    ' grouping.
                    aBatchListArray(4, lColumnNo) = "&B" & "&R" & Format(oBatch.MON_TransferredAmount / 100, "##,##0.00")

                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' A trimmed id of exactly nine characters counts as Visma and any
                            ' other length as SAP. VB_ClientNo is set per invoice, so a payment
                            ' with mixed invoices keeps the tag of its last invoice.
                            If Len(Trim$(oInvoice.Unique_Id)) = 9 Then
                                ' Collect total for Visma
                                oPayment.VB_ClientNo = "VIS"
                                iManBatchCounter = iManBatchCounter + oInvoice.MON_TransferredAmount
                            Else
                                ' Collect total for SAP
                                oPayment.VB_ClientNo = "SAP"
                                iBatchCounter = iBatchCounter + oInvoice.MON_TransferredAmount
                            End If
                        Next
                    Next

                    ' Each batch ends with one Visma line and one SAP line, both showing the
                    ' batch's bank reference next to the total.
                    lColumnNo = lColumnNo + 1
                    ReDim Preserve aBatchListArray(5, lColumnNo)
                    aBatchListArray(0, lColumnNo) = ""
                    aBatchListArray(1, lColumnNo) = "Visma bunt:"
                    aBatchListArray(2, lColumnNo) = "       -"
                    aBatchListArray(3, lColumnNo) = oBatch.REF_Bank
                    aBatchListArray(4, lColumnNo) = "&R" & Format(iManBatchCounter / 100, "##,##0.00")
                    lColumnNo = lColumnNo + 1
                    ReDim Preserve aBatchListArray(5, lColumnNo)
                    aBatchListArray(0, lColumnNo) = ""
                    aBatchListArray(1, lColumnNo) = "SAP bunt:"
                    aBatchListArray(2, lColumnNo) = "       -"
                    aBatchListArray(3, lColumnNo) = oBatch.REF_Bank
                    aBatchListArray(4, lColumnNo) = "&R" & Format(iBatchCounter / 100, "##,##0.00")

                Next oBatch
            Next oBabelFile

            oReport = New valdeNia.Report
            oBabelReport = New valdeNia.BabelReport

            oReport.ReportNo = "951"
            oReport.Heading = "OCR bunter"
            oReport.Preview = True
            oReport.Printer = False
            oReport.ExportType = "PDF"
            ' The PDF goes into the folder of sFilenameOut. If that path has no backslash,
            ' InStrRev returns 0, Left$ gets -1 and throws, and the Catch wraps the error.
            sReportString = Left$(sFilenameOut, InStrRev(sFilenameOut, "\") - 1) & "\" & "OCRReport_" & CStr(Date.Today) & ".pdf"
            oReport.ExportFilename = sReportString
            oReport.DetailLevel = 1
            oReport = Nothing
            oBabelReport = Nothing

        Catch ex As Exception

            If oBabelFile IsNot Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

        TreatTools = True

    End Function

    ''' <summary>
    ''' For each payment, looks up the country of the debit account and, for Swedish accounts, marks
    ''' payments to Swedish payees as domestic.
    ''' </summary>
    Public Function TreatGaltarel(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sLastAcc, sIBAN As String

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    'Find the SWIFTAdress - of the account
                    If sLastAcc <> Trim$(oPayment.I_Account) Then
                        ' The lookup runs only when the trimmed debit account changes, so
                        ' consecutive payments from one account share a single call. sIBAN is
                        ' cleared first so that an unresolved account matches no case.
                        sLastAcc = Trim$(oPayment.I_Account)
                        sIBAN = ""
                        Call FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sIBAN, True, "", "")
                    End If
                    ' Characters 5 and 6 are read, which is where a BIC carries its country code.
                    ' DK and DE currently leave the payment unchanged.
                    Select Case Mid$(sIBAN, 5, 2)
                        Case "DK"
                        Case "SE"
                            '9.9.2021 - All payments to Swedish accounts are set as domestic
                            If Left(oPayment.E_Account, 2) = "SE" Or oPayment.E_CountryCode = "SE" Then
                                ' A payee account starting with "SE" or a payee country "SE"
                                ' qualifies. Only a valid IBAN is split into its parts before
                                ' PayType is set to "D".
                                If vb_Utils.IsIBANNumber(oPayment.E_Account, False, True, "") Then
                                    vb_Utils.ExtractInfoFromIBAN(oPayment, False, "")
                                End If
                                oPayment.PayType = "D"
                            End If
                        Case "DE"
                    End Select
                    sLastAcc = oPayment.I_Account
                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatGaltarel = True

    End Function

    ''' <summary>
    ''' Rewrites REF_Own of every payment as a fixed-width key: own reference, amount and a running
    ''' sequence number, with the counter stored back in the profile's file setup.
    ''' </summary>
    Public Function TreatGalneNorPaymul(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFormat_ID As Integer) As Boolean
        Dim lSeqNo As Long
        Dim sNewClientNo As String

        ' The counter continues from the stored SeqNoTotal, so numbers keep increasing across
        ' runs.
        Try
            ' 09.05.2016 - Take sequenceno on REF_Own. Init from total count
            lSeqNo = CLng(oBabelFiles.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal)

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        'Change sequenceno from each payment
                        lSeqNo = lSeqNo + 1
                        ' After 999999 the counter wraps to 0, which keeps it within the six
                        ' digits used below.
                        If lSeqNo > 999999 Then
                            lSeqNo = 0
                        End If
                        ' The layout is 20 characters of reference, 9 of amount and 6 of
                        ' zero-padded sequence. REF_Own "ABC", amount 12500 and sequence 42 give
                        ' "ABC" plus 17 spaces, "12500" plus 4 spaces, then "000042". Trim$
                        ' removes the leading space that Str puts before positive numbers.
                        sNewClientNo = vb_Utils.PadRight(Trim$(oPayment.REF_Own), 20, " ")
                        sNewClientNo = sNewClientNo & vb_Utils.PadRight(Trim$(Str(oPayment.MON_InvoiceAmount)), 9, " ")
                        sNewClientNo = sNewClientNo & vb_Utils.PadLeft(Trim$(Str(lSeqNo)), 6, "0")
                        oPayment.REF_Own = sNewClientNo
                    Next oPayment

                Next oBatch

                ' The counter is written back after each file, so the stored total always equals
                ' the last number used.
                oBabelFile.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = lSeqNo
                oBabelFile.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                oBabelFile.VB_Profile.FileSetups(iFormat_ID).Status = valdeNia.Profile.CollectionStatus.SeqNoChange
            Next oBabelFile

        Catch ex As Exception

            If oBabelFile IsNot Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)

            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

        TreatGalneNorPaymul = True

    End Function

    ''' <summary>
    ''' Normalises payee accounts. It marks Swedish SEK and Danish DKK payments as domestic and sets
    ''' the Swedish account type. For Danish FIK payments it drops cancelled invoices.
    ''' </summary>
    Public Function TreatSyvoVelSend(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFormat_ID As Integer) As Boolean
        Dim i As Integer = 0

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Spaces are removed before any test, and PayTypeSetInImport is cleared so
                        ' later steps do not treat the pay type as fixed by the import.
                        oPayment.E_Account = Replace(oPayment.E_Account, " ", "")
                        oPayment.PayTypeSetInImport = False
                        If oPayment.BANK_CountryCode = "SE" And oPayment.MON_InvoiceCurrency = "SEK" Then
                            If IsPaymentDomestic(oPayment, "", True, True, False, "") Then
                                oPayment.PayType = "D"
                                '18.06.2018 Added new check for PG
                                If Right$(oPayment.E_Account, 1) = "-" Then
                                    oPayment.E_AccountType = AccountType.PG
                                End If
                                ' Leading zeros and dashes are removed before the length test.
                                ' "0012-3456" becomes "123456", six characters, and is therefore
                                ' BBAN; anything over eight characters is BG.
                                oPayment.E_Account = Replace(vb_Utils.RemoveLeadingCharacters(oPayment.E_Account, "0"), "-", "")
                                If Len(oPayment.E_Account) > 8 Then
                                    oPayment.E_AccountType = AccountType.BG
                                Else
                                    oPayment.E_AccountType = AccountType.BBAN
                                    ' For a short account, a free text starting with "P-" on the
                                    ' first invoice marks it as PG, and the marker is cut from the
                                    ' text. The payment must have at least one invoice.
                                    If Not oPayment.Invoices.Item(1).Freetexts Is Nothing Then
                                        If oPayment.Invoices.Item(1).Freetexts.Count > 0 Then
                                            If Left$(oPayment.Invoices.Item(1).Freetexts.Item(1).Text, 2) = "P-" Then
                                                oPayment.E_AccountType = AccountType.PG
                                                oPayment.Invoices.Item(1).Freetexts.Item(1).Text = Mid$(oPayment.Invoices.Item(1).Freetexts.Item(1).Text, 3)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' 30.09.2021 added dkk
                        If oPayment.BANK_CountryCode = "DK" And oPayment.MON_InvoiceCurrency = "DKK" Then
                            ' Every DKK payment to a Danish bank becomes domestic, with no further
                            ' account check.
                            oPayment.PayType = "D"
                        End If
                    Next oPayment

                    ' 30.09.2021 added deletion of neg FIK invoices
                    For Each oPayment In oBatch.Payments
                        ' This second pass runs only after all pay types of the batch are set.
                        If oPayment.BANK_CountryCode = "DK" And oPayment.MON_InvoiceCurrency = "DKK" Then
                            ' PayType = FIK
                            If vb_Utils.IsFIK(oPayment.PayCode) Then
                                'Remove invoices with cancel = True
                                For i = oPayment.Invoices.Count To 1 Step -1
                                    ' Indexes run from last to first so that removing an invoice
                                    ' does not shift the ones still to be checked.
                                    If oPayment.Invoices.Item(i).Cancel = True Then
                                        oPayment.Invoices.Remove(i)
                                    End If
                                Next
                                ' The payment amounts are copied from the first remaining invoice
                                ' alone. At least one invoice must stay uncancelled; otherwise
                                ' Item(1) fails and the Catch wraps the error.
                                oPayment.MON_InvoiceAmount = oPayment.Invoices.Item(1).MON_InvoiceAmount
                                oPayment.MON_TransferredAmount = oPayment.Invoices.Item(1).MON_TransferredAmount
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If oBabelFile IsNot Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)

            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

        TreatSyvoVelSend = True

    End Function

End Module

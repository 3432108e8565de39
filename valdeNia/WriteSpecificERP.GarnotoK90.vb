' Appends a semicolon-separated posting file to an existing or new text file, built from the
' payments in a set of babel files. The public writer checks each babel file, batch and payment
' with one account, client and OCR filter, repeated at each of three levels. For each batch that
' qualifies it looks up the GL account and client from the profile. It then writes one "B" bank
' record, followed by one record per final, non-zero invoice from the helper functions below. The
' voucher number is carried from payment to payment and saved back to the client when the batch
' uses a profile.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns True only when every batch is written without an exception; any failure is rethrown
    ''' as a PaymentException. Every payment that passes the filter is marked Exported, even if none
    ''' of its invoices produced a line.
    ''' </summary>
    Public Function WriteGarnoto_K90(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef eTypeofRecords As valdeNia.BabelFiles.TypeofRecords, ByRef bPostAgainstObservationAccount As Boolean) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim iCounter As Short
        Dim sText As String
        Dim nMon_InvoiceAmount As Double
        Dim nMon_BatchAmount As Double
        Dim oFilesetup As FileSetup
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim bFirstInvoice As Boolean
        Dim sLine As String
        Dim sOldI_Account As String
        Dim bFileSetupOK As Boolean
        Dim sGLAccountnoDngC As String
        Dim iFilenameInNo As Integer
        Dim sOwnrefCounter As String
        Dim bFreeTextAdded As Boolean
        Dim sFreetextForLevering As String
        Dim bFunctionUsed As Boolean
        Dim sMarker As String
        Dim sNewVoucherNo As String
        Dim sFreetext As String
        Dim nVoucherNo As Double

        Try

            If Not vb_Utils.RunTime() And Format(DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20241003" Then
                iFilenameInNo = CInt("A")
            End If

            ' These flags and values persist across every babel file and batch in the call, so
            ' later batches depend on what earlier ones left behind.
            bFreeTextAdded = False
            bExportoPayment = False
            bFirstInvoice = True
            sOldI_Account = ""
            ' sNewVoucherNo and sMarker start as "0"; sMarker is replaced with the client's
            ' VoucherType when a new client is met in the profile lookup.
            sNewVoucherNo = "0"
            sMarker = "0"
            ' Open the file as a text file;
            oFs = New Scripting.FileSystemObject
            ' Opens in append mode, creating the file if it is missing (True), with TristateFalse
            ' for ASCII, so repeated calls to this function add to the same output rather than
            ' replacing it.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            ' First pass: decide if this babel file holds at least one payment that passes the
            ' filters, stopping at the first one found so that empty files are skipped entirely.
            For Each oBabelFile In oBabelFiles

                bExportoBatch = False

                For Each oBatch In oBabelFile.Batches

                    ' For each payment/transferrecord
                    ' - check if on account that is true;
                    For Each oPayment In oBatch.Payments

                        ' A payment qualifies when multi-file output is off, or when its I_Account
                        ' equals sI_Account (or sI_Account is empty) and, if the payment carries a
                        ' client number, that number equals sClientNo.
                        If Not bMultiFiles Then
                            bExportoBatch = True
                        Else
                            If oPayment.I_Account = sI_Account Or vb_Utils.EmptyString(sI_Account) Then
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
                            ' OCRonly keeps only payments with an OCR pay code; any other record
                            ' type keeps only non-OCR payments, so a single call never mixes both
                            ' kinds.
                            If eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then
                                If Not vb_Utils.IsOCR(oPayment.PayCode) Then
                                    bExportoBatch = False
                                End If
                            Else
                                If vb_Utils.IsOCR(oPayment.PayCode) Then
                                    bExportoBatch = False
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
                        Exit For
                    End If
                Next oBatch

                ' Second pass, batch by batch: the same filter is repeated to find out whether
                ' this particular batch has anything to export before records are written for it.
                If bExportoBatch Then

                    nMon_InvoiceAmount = 0

                    ' find if we have a Payment to export
                    ' - Exportable IF a Batch is exportable AND
                    '                 a Payment is exportable AND
                    '                 a Profile has a fileSetup
                    For Each oBatch In oBabelFile.Batches
                        ' Reset per batch, so a batch is written only when one of its own payments
                        ' qualifies.
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportoBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Or vb_Utils.EmptyString(sI_Account) Then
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
                                If eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then
                                    If Not vb_Utils.IsOCR(oPayment.PayCode) Then
                                        bExportoBatch = False
                                    End If
                                Else
                                    If vb_Utils.IsOCR(oPayment.PayCode) Then
                                        bExportoBatch = False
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

                            ' Must find which GLAccount to be used for the bank record
                            ' 24.10.2007
                            ' Added tests on profilemissing, becouse of setting ownref. for OCR
                            bExportoPayment = False
                            ' bExportoPayment (just reset) makes sure the bank record is written
                            ' at most once for this batch, before its first invoice record.
                            nMon_BatchAmount = 0
                            For Each oPayment In oBatch.Payments
                                ' Third pass: the same account/client and OCR test, now deciding
                                ' payment by payment which ones produce records.
                                bFunctionUsed = False
                                If Not bMultiFiles Then
                                    bFunctionUsed = True
                                Else
                                    If oPayment.I_Account = sI_Account Or vb_Utils.EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bFunctionUsed = True
                                            End If
                                        Else
                                            bFunctionUsed = True
                                        End If
                                    End If
                                End If

                                If bFunctionUsed Then
                                    If eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then
                                        If Not vb_Utils.IsOCR(oPayment.PayCode) Then
                                            bFunctionUsed = False
                                        End If
                                    Else
                                        If vb_Utils.IsOCR(oPayment.PayCode) Then
                                            bFunctionUsed = False
                                        Else
                                            bFunctionUsed = True
                                        End If
                                    End If
                                End If

                                If bFunctionUsed Then

                                    ' The profile lookup runs only when the account differs from
                                    ' the last one looked up; otherwise sGLAccountnoDngC, oClient,
                                    ' oaccount and bFileSetupOK keep the values found earlier,
                                    ' even across batches.
                                    If oPayment.I_Account <> sOldI_Account Then
                                        If oPayment.VB_ProfileInUse Then

                                            bFileSetupOK = False
                                            ' Searches every file setup, client and account of the
                                            ' profile for the payment's I_Account; the first match
                                            ' sets the GL account used for the bank record and the
                                            ' client used for the voucher number, and the Exit For
                                            ' chain leaves oClient and oaccount pointing at that
                                            ' match.
                                            For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFilesetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If oPayment.I_Account = oaccount.Account Then

                                                            sGLAccountnoDngC = Trim(oaccount.GLAccount)
                                                            sOldI_Account = oPayment.I_Account

                                                            bFileSetupOK = True

                                                            ' The voucher type is read again only when the
                                                            ' matched client differs from the last one, and only
                                                            ' if the batch itself uses a profile and the
                                                            ' client's VoucherType is not empty.
                                                            If sOwnrefCounter <> oClient.ClientNo Then
                                                                If oBatch.VB_ProfileInUse Then
                                                                    If Not vb_Utils.EmptyString(oClient.VoucherType) Then
                                                                        sMarker = Trim(oClient.VoucherType)
                                                                    End If
                                                                End If
                                                                sOwnrefCounter = oClient.ClientNo
                                                            End If
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    If bFileSetupOK Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bFileSetupOK Then
                                                    Exit For
                                                End If
                                            Next oFilesetup

                                        End If

                                    End If

                                    ' Raised when no account in the profile matches. This also
                                    ' happens when the payment's profile is not in use and no
                                    ' earlier lookup succeeded, because bFileSetupOK is then still
                                    ' False.
                                    If Not bFileSetupOK Then
                                        Err.Raise(12003, "WriteGarnoto_K90", LRS(12003))
                                    End If
                                    ' XNET 08.01.2013
                                    ' Use the first two freetexts of the original invoices
                                    iCounter = 0
                                    ' iCounter runs across all original-matched invoices, so at
                                    ' most two free texts in total are collected, not two per
                                    ' invoice. For example, texts "X", "Y", "Z" give "X Y".
                                    sText = ""
                                    ' XNET 28.12.2012
                                    For Each oInvoice In oPayment.Invoices
                                        ' Only invoices flagged MATCH_Original supply this shared
                                        ' text; the payer's name is put in front of it afterwards.
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreeText In oInvoice.Freetexts
                                                iCounter = iCounter + 1
                                                If iCounter = 1 Then
                                                    sText = Trim(oFreeText.Text)
                                                ElseIf iCounter = 2 Then
                                                    sText = sText & " " & Trim(oFreeText.Text)
                                                Else
                                                    Exit For
                                                End If
                                            Next oFreeText
                                        End If
                                    Next oInvoice
                                    ' XNET 30.07.2013
                                    ' Put the payer's name in front
                                    sText = Trim(oPayment.E_Name) & " " & sText

                                    ' XNET 17.07.2013
                                    ' Loop through invoices and write out a record for each invoice
                                    For Each oInvoice In oPayment.Invoices
                                        ' Only final invoices with a non-zero amount produce a
                                        ' line, so a payment whose final invoices are all zero
                                        ' writes nothing, not even the bank record.
                                        If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount <> 0 Then

                                            ' Each invoice starts from the shared payer/original
                                            ' text, so free text from one invoice never leaks into
                                            ' the next.
                                            sFreetext = sText
                                            sFreetextForLevering = ""
                                            ' Find all Freetext for Invoice
                                            For Each oFreeText In oInvoice.Freetexts
                                                ' Free texts with qualifier above 2 are put in
                                                ' front, so the last such text ends up first. For
                                                ' example, texts "P" then "Q" on the shared text
                                                ' "Name T" give "Q P Name T".
                                                If oFreeText.Qualifier > 2 Then
                                                    If oFreeText.Qualifier = 4 Then
                                                        sFreetextForLevering = sFreetextForLevering & Trim(oFreeText.Text)
                                                    End If
                                                    sFreetext = Trim(oFreeText.Text) & " " & sFreetext
                                                End If
                                            Next oFreeText
                                            sFreetextForLevering = sFreetextForLevering & " - " & Replace(oPayment.MATCH_HowMatched, vbNewLine, " - ")
                                            ' Removes every run of three spaces, which joins the
                                            ' words around it. For example, "A   B" becomes "AB".
                                            sFreetext = Replace(sFreetext, "   ", "")
                                            ' Find VoucherNo for record
                                            If Not vb_Utils.EmptyString(oPayment.VoucherNo) Then
                                                ' When the payment has no voucher number, nVoucherNo
                                                ' keeps the value from the previous payment (0 at
                                                ' the start of the call), so the order of payments
                                                ' affects which number is written.
                                                nVoucherNo = oPayment.VoucherNo
                                            End If

                                            ' XNET 10.02.2012
                                            ' Write the bank record once for each batch
                                            If Not bExportoPayment Then
                                                ' Called with the payment, client and GL account
                                                ' current when the batch's first record is written;
                                                ' the amount comes from the batch total, not from
                                                ' this payment.
                                                sLine = WriteGarnoto_K90_GLBankRecord(oBatch, oPayment, oClient, nVoucherNo, sGLAccountnoDngC)
                                                oFile.WriteLine(sLine)
                                                bExportoPayment = True
                                            End If

                                            ' In OCR mode every invoice is written as an invoice
                                            ' record. Otherwise the match type chooses: matched on
                                            ' invoice gives an invoice record, matched on GL gives
                                            ' a GL record, and anything else, including unmatched
                                            ' invoices, goes to WriteGarnoto_K90_NotMatchedRecord,
                                            ' which also gets the account found in the lookup.
                                            If eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then
                                                ' XOKNET 20.01.2016
                                                sLine = WriteGarnoto_K90_InvoiceRecord(oPayment, oInvoice, oClient, sFreetext, nVoucherNo)
                                                ' XNET - 22.01.2018
                                            Else
                                                If oInvoice.MATCH_Matched Then
                                                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                        sLine = WriteGarnoto_K90_InvoiceRecord(oPayment, oInvoice, oClient, sFreetext, nVoucherNo)
                                                    ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                        sLine = WriteGarnoto_K90_GLRecord(oPayment, oInvoice, oClient, sFreetext, nVoucherNo)
                                                    Else
                                                        sLine = WriteGarnoto_K90_NotMatchedRecord(oPayment, oInvoice, oClient, sFreetext, nVoucherNo, oaccount)
                                                    End If
                                                Else
                                                    sLine = WriteGarnoto_K90_NotMatchedRecord(oPayment, oInvoice, oClient, sFreetext, nVoucherNo, oaccount)
                                                End If
                                            End If

                                            oFile.WriteLine(sLine)
                                            ' Marks only the invoices that were written for the
                                            ' special report; the payment itself is flagged after
                                            ' its loop.
                                            oInvoice.ToSpecialReport = True
                                        End If
                                    Next oInvoice
                                    oPayment.Exported = True
                                    oPayment.ToSpecialReport = True
                                End If
                            Next oPayment

                            ' Stores the last voucher number used in the batch on the client from
                            ' the lookup. The client, profile and this format's file setup are
                            ' flagged as changed so that the profile will be saved with it.
                            If oBatch.VB_ProfileInUse Then
                                oClient.VoucherNo = Trim(Str(nVoucherNo))
                                oClient.Status = valdeNia.Profile.CollectionStatus.Changed
                                oBatch.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                            End If
                        End If
                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As Exception

            ' Wraps any error, including the 12003 raised above, with the function name, the
            ' payment being processed at the time, and the output file name.
            Throw New Payment.PaymentException("Function: WriteGarnoto_K90" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Runs on success and on failure alike, so the output file is always closed and the
            ' lines already written stay in it.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception escaped the Try block.
        Return True

    End Function

    ''' <summary>
    ''' Builds an "A" line for an invoice. The fields follow the order of the code below: account,
    ''' counterparty bank account, two dates, negated amount, three empty fields, name, address,
    ''' zip, city, country, then either KID-derived fields or fields derived from MATCH_ID, then
    ''' bank reference, voucher number, text and free text. The function also changes
    ''' oInvoice.Unique_Id and MATCH_ID.
    ''' </summary>
    Private Function WriteGarnoto_K90_InvoiceRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef nVoucherNo As Double) As String

        Dim sLine As String
        Dim bLinjetilJA As Boolean
        Dim bDebug As Boolean
        ' XNET 15.08.2012 - changed this construction, because of both usage of OCR-kid, and payments without KID
        ' First: Tar utgangspunkt i at vi har en faktura (for vanlig kunde, med SE-konto)
        Dim sOCRField As String

        bDebug = False
        sLine = ""

        'sMaBank = -{P } / -{I  }
        'sMaGL = -{P }
        'sLevDatoLevering;
        'sLinjetilJA = F;
        sLine = sLine & "A;"

        'sNrEgetSelskap  = {CO}
        sLine = sLine & oPayment.I_Account & ";"

        'sBankKontoNrLev = {P }
        If Len(oPayment.E_Account) > 5 Then
            ' The counterparty account is written only when it is longer than five characters, is
            ' not eleven zeros and is not empty; in every other case the field is left blank.
            If oPayment.E_Account <> "00000000000" Then
                If Not vb_Utils.EmptyString(oPayment.E_Account) Then
                    sLine = sLine & Trim(oPayment.E_Account) & ";"
                Else
                    sLine = sLine & ";"
                End If
            Else
                sLine = sLine & ";"    '-3208 (Store leverandører)
            End If
        Else
            sLine = sLine & ";" 'Vanligvis er denne 21 posisjoner og ikke 22
        End If


        'sLevDatoLevering = {D6}                                  Besktype='D'  og Deldetkode='D'  Jf. Danske Bank BBS_UK-dok. pkt. 3.2
        sLine = sLine & VB6.Format(vb_Utils.StringToDate(oPayment.DATE_Value), "YYYYMMDD") & ";"

        'sRentedato   = {D6}                                  Besktype='D'  og Deldetkode='D'  Jf. Danske Bank BBS_UK-dok. pkt. 3.2
        sLine = sLine & VB6.Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & ";"

        'nMon_InvoiceAmount = {T}* -1  Deldeal='+'
        sLine = sLine & vb_Utils.ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ",") & ";"

        'sRefTekst;
        sLine = sLine & ";"

        'sOwnRef = 'Jf. betfo_formatsp_klient_840_ZENMETRO-Oppdrag_CONTRL.doc
        sLine = sLine & ";"

        'sArkivref = {F} / {V } + {I } +{VI }
        sLine = sLine & ";"

        ' Semicolons inside name, address and city are turned into commas, so they cannot add
        ' columns to the semicolon-delimited line; zip and country are written without this
        ' replacement.
        sLine = sLine & Replace(Trim(oPayment.E_Name), ";", ",") & ";"

        sLine = sLine & Replace(Trim(oPayment.E_Adr1), ";", ",") & ";"
        sLine = sLine & Replace(Trim(oPayment.E_Adr2), ";", ",") & ";"

        sLine = sLine & Trim(oPayment.E_Zip) & ";"

        sLine = sLine & Replace(Trim(oPayment.E_City), ";", ",") & ";"

        ' Payments of PayType "D" always get country "NO", whatever E_CountryCode holds.
        If oPayment.PayType = "D" Then
            sLine = sLine & "NO;"
        Else
            sLine = sLine & Trim(oPayment.E_CountryCode) & ";"
        End If

        'sArkivreferanse hvis OCR
        bLinjetilJA = False

        ' XokNET - 10.11.2013
        ' New test. If oInvoice.Unique_ID has a value then we should write that to file.

        If vb_Utils.IsOCR(oPayment.PayCode) And Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
            ' KID
            bLinjetilJA = True
            If bDebug Then
                MsgBox("Innbetalingen tolkes som OCR")
            End If
        ElseIf Trim(oInvoice.MyField) = "BAMBORA" And Not vb_Utils.EmptyString(oInvoice.MATCH_ID) Then
            ' XokNET - 02.12.2014
            ' RES-4328
            ' Bambora-innbetaling
            If bDebug Then
                MsgBox("Innbetalingen tolkes som BAMBORA")
            End If
            ' For this marker the match ID is copied into Unique_Id, so the KID branch below
            ' parses it the same way as a real OCR reference.
            oInvoice.Unique_Id = oInvoice.MATCH_ID
            bLinjetilJA = True

        End If

        ' The KID branch writes four fields: a number, a two-digit group with a century prefix, an
        ' empty field, and the full trimmed Unique_Id.
        If bLinjetilJA Then

            oInvoice.Unique_Id = Trim(oInvoice.Unique_Id)

            If bDebug Then
                MsgBox("KID er satt til: " & oInvoice.Unique_Id)
            End If

            ' Old-style references start with 1. For example, "1231234567..." writes "123456"
            ' (characters 4 to 9) and "2023", since "23" sorts below "70" in the string
            ' comparison.
            If CDbl(Left(oInvoice.Unique_Id, 1)) = 1 Then
                ' Gammel kid som fremdeles er i bruk?
                sLine = sLine & Mid(oInvoice.Unique_Id, 4, 6) & ";"
                ' This is a string comparison of two characters, so "69" gives the prefix 20 and
                ' "70" gives 19.
                If Mid(oInvoice.Unique_Id, 2, 2) < "70" Then
                    sLine = sLine & "20" & Mid(oInvoice.Unique_Id, 2, 2) & ";"
                Else
                    sLine = sLine & "19" & Mid(oInvoice.Unique_Id, 2, 2) & ";"
                End If
            Else
                ' XNET 27.08.2013
                ' If we get here, it should be a new type of KID
                If bDebug Then
                    MsgBox("Innbetalingen tolkes som 'nytt' saksnr.")
                End If
                ' New-style reference: characters 4 to 11 with leading zeros removed. For example,
                ' "2230001234567" gives "12345", and MATCH_ID is rewritten to "12345" followed by
                ' the four digits written next.
                sLine = sLine & vb_Utils.RemoveLeadingCharacters(Mid(oInvoice.Unique_Id, 4, 8), "0") & ";"
                oInvoice.MATCH_ID = vb_Utils.RemoveLeadingCharacters(Mid(oInvoice.Unique_Id, 4, 8), "0")
                If Mid(oInvoice.Unique_Id, 2, 2) < "70" Then
                    ' Unlike the old-style branch, this field starts with a minus sign, for
                    ' example "-2023", while MATCH_ID gets "2023" with no minus sign, giving
                    ' "123452023".
                    sLine = sLine & "-20" & Mid(oInvoice.Unique_Id, 2, 2) & ";"
                    oInvoice.MATCH_ID = oInvoice.MATCH_ID & "20" & Mid(oInvoice.Unique_Id, 2, 2)
                    ' 07.04.2016 RES-914
                Else
                    If bDebug Then
                        MsgBox("Vi skal havne her")
                    End If
                    sLine = sLine & "-19" & Mid(oInvoice.Unique_Id, 2, 2) & ";"
                    oInvoice.MATCH_ID = oInvoice.MATCH_ID & "19" & Mid(oInvoice.Unique_Id, 2, 2)
                    ' 07.04.2016 RES-914
                End If
            End If

            ' 08.04.2016 RES-914
            sLine = sLine & ";"

            ' The full reference is written even after its parts were split into the fields above.
            sLine = sLine & Trim(oInvoice.Unique_Id) & ";"

        Else
            If bDebug Then
                MsgBox("Her skal vi ikke være.")
            End If
            ' MATCH_ID is expected as "number-group". For example, "12345-2023" writes "00012345",
            ' then "2023", then the customer number.
            sLine = sLine & vb_Utils.PadLeft(vb_Utils.xDelim(oInvoice.MATCH_ID, "-", 1, "", "", ""), 8, "0") & ";"
            sLine = sLine & vb_Utils.PadLeft(vb_Utils.xDelim(oInvoice.MATCH_ID, "-", 2, "", "", ""), 4, "0") & ";"
            sLine = sLine & oInvoice.CustomerNo & ";"
            ' 08.04.2016 RES-914
            sOCRField = "2" & Right(vb_Utils.xDelim(oInvoice.MATCH_ID, "-", 2, "", "", ""), 2) & vb_Utils.PadLeft(vb_Utils.xDelim(oInvoice.MATCH_ID, "-", 1, "", "", ""), 8, "0") & "000"
            ' The reference is "2", the last two digits of the group, the number padded to 8, and
            ' "000", followed by a check digit from AddCDV10digit. For example, "12345-2023" gives
            ' "22300012345000" plus the check digit, which the new-style parsing above would read
            ' back as "12345" and "23".
            sOCRField = sOCRField & vb_Utils.AddCDV10digit(sOCRField)
            sLine = sLine & sOCRField & ";"

        End If

        'sRefbet = {C }                                           Deldeal='+'
        sLine = sLine & oPayment.REF_Bank1 & ";"

        'sVoucherNo - Avstemmingsnøkkel
        'NB! Denne må kontrolleres
        sLine = sLine & Trim(Str(nVoucherNo)) & ";"

        'sText = tom eller {P}
        If bLinjetilJA Then
            ' KID lines get the fixed text "KID"; other lines get the last 60 characters of how
            ' the payment was matched, with line breaks shown as " - ".
            sLine = sLine & "KID;"
        Else
            sLine = sLine & Right(Replace(oPayment.MATCH_HowMatched, vbNewLine, " - "), 60) & ";"
        End If

        'sFritekstFaktura for lev. indikator
        sLine = sLine & Left(sFreetext, 200)

        ' The line ends with at most 200 characters of free text and no closing semicolon.
        Return sLine

    End Function
    ''' <summary>
    ''' Builds a GL-matched invoice line. Its layout is the same as the "A" record up to the
    ''' country, but the type comes from MATCH_ID and the raw MATCH_ID is written as a single
    ''' reference field in place of the KID or MATCH_ID fields.
    ''' </summary>
    Private Function WriteGarnoto_K90_GLRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef nVoucherNo As Double) As String

        Dim sLine As String = ""


        'sMaBank = -{P } / -{I  }
        'sMaGL = -{P }
        'sLevDatoLevering;
        'sLinjetilJA = F;
        If oInvoice.MATCH_ID.Trim.ToUpper = "BAMBORA" Then
            ' The marker test ignores case and surrounding spaces: a MATCH_ID equal to it gives
            ' type "D", and any other value gives "F".
            sLine = sLine & "D;"
        Else
            sLine = sLine & "F;"
        End If

        'sNrEgetSelskap  = {CO}
        sLine = sLine & oPayment.I_Account & ";"

        'sBankKontoNrLev = {P }
        If Len(oPayment.E_Account) > 5 Then
            If oPayment.E_Account <> "00000000000" Then
                If Not vb_Utils.EmptyString(oPayment.E_Account) Then
                    sLine = sLine & Trim(oPayment.E_Account) & ";"
                Else
                    sLine = sLine & ";"
                End If
            Else

                sLine = sLine & ";"    '-3208 (Store leverandører)

            End If
        Else
            sLine = sLine & ";" 'Vanligvis er denne 21 posisjoner og ikke 22
        End If


        'sLevDatoLevering = {D6}                                  Besktype='D'  og Deldetkode='D'  Jf. Danske Bank BBS_UK-dok. pkt. 3.2
        sLine = sLine & VB6.Format(vb_Utils.StringToDate(oPayment.DATE_Value), "YYYYMMDD") & ";"

        'sRentedato   = {D6}                                  Besktype='D'  og Deldetkode='D'  Jf. Danske Bank BBS_UK-dok. pkt. 3.2
        sLine = sLine & VB6.Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & ";"

        'nMon_InvoiceAmount = {T}* -1  Deldeal='+'
        sLine = sLine & vb_Utils.ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ",") & ";"

        'sRefTekst;
        sLine = sLine & ";"

        'sOwnRef = 'Jf. betfo_formatsp_klient_840_ZENMETRO-Oppdrag_CONTRL.doc
        sLine = sLine & ";"

        'sArkivref = {F} / {V } + {I } +{VI }
        sLine = sLine & ";"

        ' The same semicolon-to-comma replacement as the invoice record keeps the address text
        ' from adding columns.
        sLine = sLine & Replace(Trim(oPayment.E_Name), ";", ",") & ";"

        sLine = sLine & Replace(Trim(oPayment.E_Adr1), ";", ",") & ";"
        sLine = sLine & Replace(Trim(oPayment.E_Adr2), ";", ",") & ";"

        sLine = sLine & Trim(oPayment.E_Zip) & ";"
        sLine = sLine & Replace(Trim(oPayment.E_City), ";", ",") & ";"
        If oPayment.PayType = "D" Then
            sLine = sLine & "NO;"
        Else
            sLine = sLine & Trim(oPayment.E_CountryCode) & ";"
        End If

        'sArkivreferanse
        sLine = sLine & oInvoice.MATCH_ID & ";"

        'sRefbet = {C }                                           Deldeal='+'
        sLine = sLine & oPayment.REF_Bank1 & ";"

        'sVoucherNo - Avstemmingsnøkkel
        'NB! Denne må kontrolleres
        sLine = sLine & Trim(Str(nVoucherNo)) & ";"

        'sText = tom eller {P}
        sLine = sLine & Right(Replace(oPayment.MATCH_HowMatched, vbNewLine, " - "), 60) & ";"

        'sFritekstFaktura for lev. indikator
        sLine = sLine & Left(sFreetext, 200)

        ' Like the invoice record, the line ends with the free text cut to 200 characters and has
        ' no trailing semicolon.
        Return sLine

    End Function
    ''' <summary>
    ''' Builds an "F" line from plain values rather than payment objects. The date is written as
    ''' given for both date fields, and the amount is negated.
    ''' </summary>
    Private Function WriteGarnoto_K90_InterimRecord(ByRef sI_AccountNo As String, ByRef sDate As String, ByRef nMon_InvoiceAmount As Double, ByRef sGLAccountNo As String, ByRef nVoucherNo As Double, ByRef sVoucherText As String) As String

        Dim sLine As String

        sLine = ""
        'sMaBank = {P }/ -{I  }
        'sMaGL = -{P }
        'sLevDatoLevering;
        'sLinjetilJA = F;
        sLine = sLine & "F;"
        'sNrEgetSelskap  = {CO}
        sLine = sLine & sI_AccountNo & ";"
        'sBankKontoNrLev = {P }
        sLine = sLine & ";"    'TR-NB-5185 (kan være en usikker forskjell)
        'sLevDatoLevering = {D6}                                  Besktype='D'  og Deldetkode='D'  Jf. Danske Bank BBS_UK-dok. pkt. 3.2
        sLine = sLine & sDate & ";"
        'sRentedato   = {D6}                                  Besktype='D'  og Deldetkode='D'  Jf. Danske Bank BBS_UK-dok. pkt. 3.2
        sLine = sLine & sDate & ";"
        ' The amount is negated, so a positive sum is posted as a credit line. For example, 1000
        ' is passed on as -1000.
        sLine = sLine & vb_Utils.ConvertFromAmountToString(nMon_InvoiceAmount * -1, "", ",") & ";"
        'sRefTekst;
        sLine = sLine & ";"
        'sOwnRef = 'Jf. betfo_formatsp_klient_840_ZENMETRO-Oppdrag_CONTRL.doc
        sLine = sLine & ";"
        'sArkivref = {F} / {V } + {I } +{VI }
        sLine = sLine & ";"

        ' The five name and address fields are left empty here, so only the country "NO" is filled
        ' in among them.
        sLine = sLine & ";"   ' sSinShipToName  // 20070122
        sLine = sLine & ";"   ' sSinShipToAdr1  // 20070122
        sLine = sLine & ";"   ' sSinShipToAdr2  // 20070122
        sLine = sLine & ";"   ' sSinShipToZipCode  // 20070122
        sLine = sLine & ";"   ' sSinShipToCity  // 20070122

        sLine = sLine & "NO;" ' sSinShipToCountryCode  // 20070122

        ' Puts the GL account in the column that the other records use for the archive reference
        ' or KID fields.
        sLine = sLine & sGLAccountNo & ";"    'TR-NB-5186    sMaGL

        sLine = sLine & ";" ' sLinjetilJA = F

        sLine = sLine & ";" ' sVoucherNo

        sLine = sLine & ";" 'sText 

        ' The voucher text is appended without a length limit and without a closing semicolon.
        sLine = sLine & sVoucherText ' sFreetext

        Return sLine

    End Function
    ''' <summary>
    ''' Builds the "B" bank line once per batch. It has no counterparty account or name fields, its
    ''' dates come from the payment passed in, and its amount is the batch's MON_InvoiceAmount, not
    ''' negated.
    ''' </summary>
    Private Function WriteGarnoto_K90_GLBankRecord(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oClient As Client, ByRef nVoucherNo As Double, ByRef sGLAccount As String) As String

        Dim sLine As String = ""


        'sMaBank = {P }/ -{I  }
        'sMaGL = -{P }

        'sLevDatoLevering;
        'sLinjetilJA = F;
        sLine = sLine & "B;"

        'sNrEgetSelskap  = {CO}
        sLine = sLine & oPayment.I_Account & ";"

        'sLevDatoLevering = {D6}                                  Besktype='D'  og Deldetkode='D'  Jf. Danske Bank BBS_UK-dok. pkt. 3.2
        sLine = sLine & VB6.Format(vb_Utils.StringToDate(oPayment.DATE_Value), "YYYYMMDD") & ";"

        'sRentedato   = {D6}                                  Besktype='D'  og Deldetkode='D'  Jf. Danske Bank BBS_UK-dok. pkt. 3.2
        sLine = sLine & VB6.Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & ";"

        'nMon_InvoiceAmount = batch amount
        sLine = sLine & vb_Utils.ConvertFromAmountToString(oBatch.MON_InvoiceAmount, "", ",") & ";"

        'sRefTekst;
        sLine = sLine & ";"

        'sOwnRef = 'Jf. betfo_formatsp_klient_840_ZENMETRO-Oppdrag_CONTRL.doc
        sLine = sLine & ";"

        'sArkivref
        sLine = sLine & ";"

        'Bank reference
        sLine = sLine & vb_Utils.TransformDnBNORReference(oBatch.REF_Bank) & ";"

        ' Fields removed by change request, mail 09.06.2022

        sLine = sLine & Trim(Str(nVoucherNo)) & ";"

        ' Unlike the invoice lines, this line ends with the voucher number followed by a
        ' semicolon.
        Return sLine

    End Function
End Module

Option Compare Text
Option Strict Off
Option Explicit On

Partial Module WriteSpecificERP
    Private sSpecialHandling As String = ""

    Private sSeparator As String = ";"

    ''' <summary>
    ''' Appends Visma Global posting lines for the payments selected by account and client, then
    ''' updates voucher numbering, makes backups for some specials and writes the follow-up payment
    ''' file. Returns True on success, otherwise throws a PaymentException.
    ''' </summary>
    Function WriteVisma_Global(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByVal iVB_FilenameInNo As Integer, ByVal sSpecial As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim i As Double ' total sum on old account numbers
        Dim l As Double ' total sum for each client
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bx As String
        Dim by As Short
        Dim cx, cy As String
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bContinue, bFound, bExportoUtlegg As Boolean
        Dim bAccountsInFile As Boolean
        Dim bExportLine As Boolean
        Dim bFromDnBNORTBIUtland As Boolean
        Dim sOldAccount As String
        Dim bFoundGLTrans As Boolean
        Dim sGLAccount As String
        Dim nSequenceNoTotal As Double
        Dim sNewVoucherNo As String
        Dim sVoucherPrefix As String
        Dim iVoucherNoLength As Short
        Dim bAccountFound As Boolean
        Dim sVoucherNo As String
        Dim iLines As Short
        Dim sPostingTransText As String
        Dim sCompanyNo As String = String.Empty
        Dim sFileNameOut2 As String = String.Empty
        Dim bHasBackup As Boolean = False
        Try
            bAccountsInFile = False
            bFoundGLTrans = False
            bFromDnBNORTBIUtland = True
            sOldAccount = ""
            oFs = New Scripting.FileSystemObject
            ' The file is opened for appending and created if missing, so earlier content stays
            ' and each call adds lines after it.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
            ' New 31.03.05
            ' First run through payments to find correct companyno
            For Each oBabelFile In oBabelFiles
                ' This first pass only decides whether this BabelFile has any payment for this
                ' export. Files without one are skipped entirely.
                bContinue = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If bMultiFiles Then
                            ' An empty sI_Account accepts every account. A payment without
                            ' VB_ClientNo is accepted whatever sClientNo is.
                            If oPayment.I_Account = sI_Account Or (EmptyString(sI_Account)) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bContinue = True
                                    End If
                                Else
                                    'Dette bør ikke være nødvendig, men for sikkerhets skyld
                                    bContinue = True
                                End If
                            End If
                        Else
                            bContinue = True
                        End If
                        If bContinue Then
                            Exit For
                        End If
                    Next
                    If bContinue Then
                        Exit For
                    End If
                Next oBatch
                If bContinue Then
                    i = 0
                    For Each oBatch In oBabelFile.Batches
                        ' This is a pre-scan. A batch is exported if any one of its payments
                        ' passes the account and client filter; payments that fail are then
                        ' skipped one by one below.
                        bExportLine = False
                        For Each oPayment In oBatch.Payments
                            If bMultiFiles Then
                                If oPayment.I_Account = sI_Account Or (EmptyString(sI_Account)) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportLine = True
                                        End If
                                    Else
                                        'Dette bør ikke være nødvendig, men for sikkerhets skyld
                                        bExportLine = True
                                    End If
                                End If
                            Else
                                bExportLine = True
                            End If
                        Next
                        If bExportLine Then
                            ' Reset for each batch, so each exported batch gets exactly one bank
                            ' line. That line is written before the lines of its first exported
                            ' payment and uses that payment's dates.
                            bFoundGLTrans = False
                            l = 0
                            For Each oPayment In oBatch.Payments
                                bFound = False
                                If Not bMultiFiles Then
                                    bFound = True
                                ElseIf oPayment.I_Account = sI_Account Or (EmptyString(sI_Account)) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bFound = True
                                        End If
                                    Else
                                        'Dette bør ikke være nødvendig, men for sikkerhets skyld
                                        bFound = True
                                    End If
                                End If
                                'Hvis flere kontoer på et selskap finnes betyr dette at vi må ha flere
                                ' linjer for kunden, en pr konto !!!!!
                                If bFound Then
                                    '19.04.2002 - Endret for å forhindre at en har to runder med beløp = 0
                                    If oPayment.I_Account <> sOldAccount Then
                                        If oPayment.VB_ProfileInUse Then
                                            ' The account lookup below uses the payment's own account,
                                            ' so the caller's account filter stays as passed.
                                            'This is a bit to clever: We will also set the correct company
                                            bAccountFound = False
                                            For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFileSetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        ' The first matching account across all file setups
                                                        ' and clients wins. oClient and oFileSetup keep the
                                                        ' matched entries after the Exit For statements; the
                                                        ' record writers, the voucher update and the backups
                                                        ' below all rely on that.
                                                        If oPayment.I_Account = oaccount.Account Then
                                                            sFileNameOut2 = oFileSetup.FileNameOut2
                                                            sCompanyNo = oClient.CompNo
                                                            sGLAccount = Trim(oaccount.GLAccount)
                                                            sOldAccount = oPayment.I_Account
                                                            bAccountFound = True
                                                            Exit For
                                                        End If
                                                    Next
                                                    If bAccountFound Then
                                                        Exit For
                                                    End If
                                                Next
                                                If bAccountFound Then
                                                    Exit For
                                                End If
                                            Next oFileSetup
                                        End If
                                    End If
                                    ' bAccountFound has no initial value, so a first payment with
                                    ' no profile in use ends up here too. Either way the raise
                                    ' leaves through the Catch below, and WriteVisma_Global then
                                    ' reports no success.
                                    If Not bAccountFound Then
                                        'Account not found in Profile!
                                        Err.Raise(12003, "WritePelnoVik_InnbetalingsFile", LRS(12003))
                                    End If
                                    bHasBackup = True

                                    If Not bFoundGLTrans Then
                                        'New 01.11.2005
                                        'Added If-test, because a NSC exported file (for instance)
                                        ' given a separate GL amount when using
                                        '0 as rounding account
                                        If oBatch.MON_InvoiceAmount <> 0 Then
                                            bx = WriteVisma_Global_GLBankRecord(oBatch, oPayment, oClient, sGLAccount, sSpecial)
                                            oFile.WriteLine(bx)
                                        End If
                                        bFoundGLTrans = True
                                    End If
                                    'Store invoicetext, replace # with |
                                    sVoucherNo = ""
                                    'Added 30.07.2008
                                    by = 0
                                    ' cx collects the freetext from the original invoices. It is
                                    ' used as the base text for every line of this payment.
                                    cx = ""

                                    ' sVoucherNo ends up as the text before the first '#' of the
                                    ' last final, invoice-matched invoice. For "12345#678" this
                                    ' gives "12345". Only the GL record uses it.
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreetext In oInvoice.Freetexts
                                                ' The counter is shared by all original invoices of
                                                ' the payment, so at most two freetext lines are
                                                ' kept in total. For example, "Faktura 1001" and
                                                ' "takk" give "Faktura 1001 takk".
                                                by = by + 1
                                                If by = 1 Then
                                                    cx = RTrim(oFreetext.Text)
                                                ElseIf by = 2 Then
                                                    cx = cx & " " & RTrim(oFreetext.Text)
                                                Else
                                                    Exit For
                                                End If
                                            Next oFreetext
                                        End If
                                        If oInvoice.MATCH_Final Then
                                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                ' If MyField consists of both Invoice and Voucher, then split them.
                                                If InStr(1, oInvoice.MyField, "#", CompareMethod.Text) > 0 Then
                                                    sVoucherNo = Trim(Left(oInvoice.MyField, InStr(1, oInvoice.MyField, "#", CompareMethod.Text) - 1))
                                                Else
                                                    sVoucherNo = oInvoice.MyField
                                                End If
                                            End If
                                        End If
                                    Next oInvoice
                                    ' Every posting text starts with the payer's account and name,
                                    ' followed by the collected freetext.
                                    cx = oPayment.E_Account.Trim & " " & Trim(oPayment.E_Name) & " " & cx
                                    '
                                    For Each oInvoice In oPayment.Invoices
                                        ' Final invoices with a zero amount produce no line.
                                        ' Non-final invoices never produce a line.
                                        If oInvoice.MATCH_Final And Not (oInvoice.MON_InvoiceAmount = 0) Then
                                            cy = cx
                                            For Each oFreetext In oInvoice.Freetexts
                                                ' Freetexts with a qualifier above 2 are put in
                                                ' front of the shared payer text, but only on this
                                                ' invoice's line.
                                                If oFreetext.Qualifier > 2 Then
                                                    cy = RTrim(oFreetext.Text) & " " & cy
                                                End If
                                            Next oFreetext
                                            If oInvoice.MATCH_Matched Then
                                                '30.11.2010 - added multiple postings
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                    ' 26.06.2013
                                                    ' If amount on invoice is 0, do not write this transaction.
                                                    ' Happens when earlier postings has been posted, and only currencyfluctuations on this invoice.
                                                    ' Boomerang posting.
                                                    If Not IsEqualAmount(oInvoice.MON_InvoiceAmount, 0) Then
                                                        bx = WriteVisma_Global_InvoiceRecord(oPayment, oInvoice, oClient, cy, sSpecial)
                                                    End If
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                    '30.11.2010 - added multiple postings
                                                    bx = WriteVisma_Global_CustomerRecord(oPayment, oInvoice, oClient, cy, sSpecial)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                    '14.08.2018 - added writing of GL records
                                                    bx = WriteVisma_Global_GLRecord(oPayment, oInvoice, oClient, cy, sVoucherNo, sSpecial)
                                                Else
                                                    ' Any other match type is posted as a customer
                                                    ' record.
                                                    bx = WriteVisma_Global_CustomerRecord(oPayment, oInvoice, oClient, cy, sSpecial)
                                                End If
                                            Else
                                                '30.11.2010 - added multiple postings
                                                bx = WriteVisma_Global_NotMatchedRecord(oPayment, oInvoice, oClient, cy, sSpecial)
                                            End If
                                            oFile.WriteLine(bx)
                                        End If
                                    Next oInvoice
                                    ' The payment is flagged as exported even when all its
                                    ' invoices were skipped as zero amounts.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If
                        ' This runs for every exported batch with a profile in use. FileSetups is
                        ' indexed by iFormat_ID.
                        If oBatch.VB_ProfileInUse AndAlso bExportLine Then
                            ' Added 20.05.2010
                            Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                Case BabelFiles.SeqnoType.PerFilesetup
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange
                                Case BabelFiles.SeqnoType.PerClient
                                    ' For example, prefix "A", length 6 and 42 give "A000042".
                                    ' Trim removes the leading space that Str puts before positive
                                    ' numbers.
                                    sNewVoucherNo = sVoucherPrefix & PadLeft(Trim(Str(nSequenceNoTotal)), iVoucherNoLength, "0")
                                    ' oClient here is the client from the most recent account
                                    ' match, made for a payment exported from this batch.
                                    oClient.VoucherNo = sNewVoucherNo
                                    oClient.Status = Profile.CollectionStatus.Changed
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
                                Case Else
                                    ' Any sequence type other than per file setup or per client
                                    ' stops the export.
                                    Err.Raise(12002, "WriteVisma_Global", LRS(12002, "Visma Global", sFilenameOut))
                            End Select
                        End If
                    Next oBatch
                End If
            Next oBabelFile

            ' Added 16.08.2018
            If sSpecial = "GARDAVEX_HAMAR" Then
                ' A backup is made only when at least one payment was written. It copies the whole
                ' output file, including any lines appended by earlier calls.
                If bHasBackup = True Then

                    ' then we use the created exportfile as backup-file.
                    ' We will then write the backup-file to a separate folder, as setup in FileSetup..Backupdir
                    Dim oBackup As New BabelFileHandling
                    oBackup = New BabelFileHandling
                    oBackup.BackupPath = oBabelFiles.VB_Profile.BackupPath
                    oBackup.SourceFile = sFilenameOut
                    oBackup.DeleteOriginalFile = False
                    ' oFileSetup is the file setup found in the last account lookup.
                    oBackup.FilesetupID = oFileSetup.FileSetup_ID
                    oBackup.InOut = "O"
                    oBackup.Client = Nothing
                    oBackup.TheFilenameHasACounter = False
                    ' The result is ignored, so a failed backup does not stop the export.
                    If oBackup.CreateBackup() Then
                        ' fine, continue
                    Else
                        ' do nothing
                    End If
                    oBackup = Nothing

                End If

            End If

            If sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "RALRAREN_NORGE" Or sSpecial = "SERGELNORGE" Then
                ' Added 05.08.2019
                If bHasBackup = True Then

                    ' then we use the created exportfile as backup-file.
                    ' We will then write the backup-file to a separate folder, as setup in FileSetup..Backupdir
                    Dim oBackup As New BabelFileHandling
                    oBackup = New BabelFileHandling
                    oBackup.BackupPath = oBabelFiles.VB_Profile.BackupPath
                    oBackup.SourceFile = sFilenameOut
                    oBackup.DeleteOriginalFile = False
                    oBackup.FilesetupID = oFileSetup.FileSetup_ID
                    oBackup.InOut = "O"
                    oBackup.Client = Nothing
                    oBackup.TheFilenameHasACounter = False
                    If oBackup.CreateBackup() Then
                        ' fine, continue
                    Else
                        ' do nothing
                    End If
                    oBackup = Nothing

                End If

            End If

            'Added 18.06.2014 - #00030
            If WriteVisma_Global_PrepareAndWriteTelepayFile(oBabelFiles, sFileNameOut2, iFormat_ID, iVB_FilenameInNo) Then
                ' Do nothing

            End If

        Catch ex As Exception

            ' Errors raised above arrive here too and are rethrown with the current payment
            ' attached.
            Throw New Payment.PaymentException("Function: WriteVisma_Global" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' The file is closed on failure as well, so lines already written stay in the output
            ' file.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try
        ' Reached only when nothing was thrown.
        WriteVisma_Global = True

    End Function


    ''' <summary>
    ''' Builds one comma-separated invoice posting line. The field order must stay fixed, because
    ''' each value is placed by its position in the line.
    ''' </summary>
    Private Function WriteVisma_Global_InvoiceRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String) As String
        ' Write a Visma Global Invoicerecord, used both for payment and expenses
        Dim sLine As String
        ' These hold the 1-based positions of the first and second '#' in MyField, or 0 when
        ' absent.
        Dim iInvoiceStart As Short = 0
        Dim iVoucherStart As Short = 0

        ' Find the start and length of the Invoiceno and Voucherno;
        If InStr(1, oInvoice.MyField, "#", CompareMethod.Text) > 0 Then
            iInvoiceStart = InStr(1, oInvoice.MyField, "#", CompareMethod.Text)
        End If

        ' With no '#', iInvoiceStart stays 0 and this search starts at 1, so iVoucherStart also
        ' stays 0. With a single '#', only iInvoiceStart is set.
        If InStr(iInvoiceStart + 1, oInvoice.MyField, "#", CompareMethod.Text) > 0 Then
            iVoucherStart = InStr(iInvoiceStart + 1, oInvoice.MyField, "#", CompareMethod.Text)
        End If

        sLine = ""
        '21 Journal:Journal                    A4      1-          1           259 Real Journal Voucher No.
        sLine = "1,"

        '22 Period Posted:Fiscal Period Year   I4      5-          7-          259
        '22 Period Posted:Fiscal Period Year   I4      5-          7-          259 Posting Period, Based on Last
        '22 Period Posted:Fiscal Period Number A2      11-         12-         259 Activity Calendar Date
        'The date can have any format, for instance dd.MM.yyyy, or JJJJMMDD
        ' 03.09.2013 added sSpecial-test
        If sSpecial = "GARDAVEX_HAMAR" Then
            '#######  Added 09.08.2017 #################################
            'New requirement, ActDateCalendar = todays date
            ' Emne:    # 408802 Akt datokalendar
            'Akt datokalendar = Dato vi skulle hatt på bankutskrift. Vi er ute etter å få de på dato vi kjører de inn.
            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
        ElseIf sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "RALRAREN_NORGE" Or sSpecial = "SERGELNORGE" Then
            '########### Added 05.08.2019 ########################################################
            'Same format as above
            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
        Else
            'Default is that bookdate = activitydate)
            sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
        End If

        '23 Voucher:No                         I4Z 7       11-         259 Voucher No. (optional)
        sLine = sLine & Trim(oPayment.VoucherNo) & ","

        '24 Document Date:Date                 D6  7       11-         259 Invoice Date
        sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","

        '25 Account:Account                    I4Z 5-          9-          259 Real General Ledger Account Number
        If sSpecial = "IXNEVIA" Then
            sLine = sLine & "109,"
        Else
            sLine = sLine & "10008,"
        End If
        '26 Transaction Detail:Description     A15 7-          21-         259 Posting Transaction Text
        'Changed 17.03.2016, no more (max 50 and no more truncate removal of #
        If Len(sFreetext) > 50 Then
            ' The posting text is quoted and cut to 50 characters.
            sLine = sLine & """" & Left(sFreetext, 50) & ""","
        Else
            sLine = sLine & """" & sFreetext & ""","
        End If

        '27 Reference No:Reference Number 1    A6Z 7       13-         259 NonCf Customer Number (OCR) max 10 pos (InvoiceNo)
        'Changed 11.02.2016 - Invoice + Voucher is combined in MyField
        If iInvoiceStart > 0 Then
            If iVoucherStart > 0 Then
                sLine = sLine & Trim(Mid(oInvoice.MyField, iInvoiceStart + 1, iVoucherStart - iInvoiceStart - 1)) & ","
            Else
                sLine = sLine & Trim(Mid(oInvoice.MyField, iInvoiceStart + 1)) & ","
            End If
        Else
            sLine = sLine & oInvoice.MyField & ","
        End If

        '28 Reference No:Reference Number 2    A20Z28-         47-         259 OCR Payment Reference
        'KID is the concenated number,from the 7th position (with trailing zeros)
        If sSpecial = "IXNEVIA" Then
            ' For IXNEVIA, MyField3 is used if present. Otherwise a customer number longer than 2
            ' characters loses a leading "1" ("1234" gives "234"), and a leading "5" becomes "1"
            ' ("5123" gives "1123").
            If Not EmptyString(oInvoice.MyField3) Then
                sLine = sLine & oInvoice.MyField3 & ","
            ElseIf Not EmptyString(oInvoice.CustomerNo) Then
                If oInvoice.CustomerNo.Trim.Length > 2 Then
                    If oInvoice.CustomerNo.Trim.Substring(0, 1) = "1" Then
                        sLine = sLine & Mid(oInvoice.CustomerNo.Trim, 2) & ","
                    ElseIf oInvoice.CustomerNo.Trim.Substring(0, 1) = "5" Then
                        sLine = sLine & "1" & Mid(oInvoice.CustomerNo.Trim, 2) & ","
                    Else
                        sLine = sLine & oInvoice.CustomerNo.Trim & ","
                    End If
                Else
                    sLine = sLine & oInvoice.CustomerNo.Trim() & ","
                End If
            Else
                sLine = sLine & ","
            End If
        Else
            ' Every other special writes 0 in this column.
            sLine = sLine & "0,"
        End If


        '29 Dimension 1:Dimension             A12Z6       17-         259 Cost Center Code
        If oInvoice.MON_InvoiceAmount < 0 Then
            sLine = sLine & oInvoice.CustomerNo & ","
            sLine = sLine & "0,"
        Else
            sLine = sLine & "0,"
            sLine = sLine & oInvoice.CustomerNo & ","
        End If
        '30 Dimension 2:Dimension             A12Z6       17-         259 Property Code
        sLine = sLine & "0,"

        '31 Dimension 3:Dimension             A12Z8       17-         259 Manual Control Account Number
        sLine = sLine & "0,"

        '32 Amount (Unit):Original Units      N20.6- 4   35-          54- 259 Quantity
        '(Uses decimal separator as defined in the Fieldspec.Char1, i.e .)
        sLine = sLine & "0.000000,"

        '33 Amount (Unit):Additional Units    N20.6- 4   55-          74- 259 UOM Code (Unit of Measure)
        sLine = sLine & "0.000000,"

        '34 Amount (Base):Amount             N20.4- 4   75-          94- 259 Base Amount
        '(Uses decimal separator as defined in the Fieldspec.Char1, i.e .)
        sLine = sLine & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & "0000,"

        '35 RecordRef:Record No.              A15 5a      95-         259 Original Voucher No.
        sLine = sLine & oInvoice.MATCH_ID.Trim & ","

        '36 Stipulation No.:Reference Date    D6Z  7      99-         259 Due Date
        If sSpecial = "IXNEVIA" Then
            sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
        Else
            ' Outside IXNEVIA, this column holds the voucher part of MyField when there is one,
            ' otherwise the payment date.
            If iVoucherStart > 0 Then
                sLine = sLine & Trim(Mid(oInvoice.MyField, iVoucherStart + 1)) & ","
            Else
                sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
            End If
            '44 DueDate:Due Date Reference        I4Z 7      125-        259
        End If

        '37 Internal Document No.              A14Z 3     103-        259 Internal Document Nos..
        'Changed 11.02.2016 - Invoice + Voucher is combined in MyField (see above)
        If iInvoiceStart > 0 Then
            sLine = sLine & Trim(Left(oInvoice.MyField, iInvoiceStart - 1)) & ","
        Else
            sLine = sLine & oInvoice.MyField & ","
        End If

        '38 Amount (Other):Sales Tax Amt      N20.4  4   117-        136-
        sLine = sLine & "0.000000,"

        '39 Payment Advice:Remittance Code    A20Z9      137-        155-
        If IsOCR(oPayment.PayCode) Then
            sLine = sLine & """" & Trim(oInvoice.Unique_Id) & ""","
        Else
            sLine = sLine & """"","
        End If

        '40 Cash Flows:Cash Flow Sequence     I4 Z7      159-        259
        sLine = sLine & "1,"

        '41 Reference No:Reference Number 3  A13  3Z     162-        259 Vendor's Remittance Advice No.
        sLine = sLine & oInvoice.MATCH_ID & ","

        '42 Customer's Order Document No.     A14  3Z    177-        259 Purchase Order No.
        sLine = sLine & """"","

        '43 Order History Line Ref.No.       I2 Z2       191-        259 Column 8
        '45 Voucher Line No.                 I2 Z2       193-        259 Unique Journal Voucher Line Nos
        '46 Data Exists:Rental Interfaced    I1 Z1       195-        197 Column 9
        '47 AP Voucher Total Lines           A2 X        197-        198 Column 10
        '48 Subledger Update Status         I2Z2 3      201-        211 Real Subledger Alignment Keys
        '49 Reversing Entries:Journal        A6 X6       201-        255 Column 12
        '50 Bus.Comb.:Company No.            I2Z2        287-        288 Business Combination Company Number
        If sSpecial = "IXNEVIA" Then
            ' IXNEVIA uses other trailer values, but there must still be seven, so the column
            ' count stays the same.
            sLine = sLine & "0, 0, 0, 0, 6, 0, 0"
        Else
            sLine = sLine & "0,0,0,0,0,0,0"
        End If

        WriteVisma_Global_InvoiceRecord = sLine

    End Function
    ''' <summary>
    ''' Builds the single bank line for a batch. It must have the same number of columns as the
    ''' invoice line.
    ''' </summary>
    Private Function WriteVisma_Global_GLBankRecord(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oClient As Client, ByRef sGLAccount As String, ByRef sSpecial As String) As String
        ' Write 1 Visma Global Bankrecord
        Dim sLine As String

        sLine = ""
        '21 Journal:Journal                    A4      1-          1           259 REARR Journal Voucher No.
        sLine = "1,"

        '22 Period Posted:Fiscal Period Year   I4      5-          7-          259
        '22 Period Posted:Fiscal Period Year   I4      5-          7-          259 Posting Period, Based on Last
        '22 Period Posted:Fiscal Period Number A2      11-         12-         259 Activity Calendar Date
        'The date can have any format, for instance dd.MM.yyyy, or JJJJMMDD
        If sSpecial = "GARDAVEX_HAMAR" Then
            '#######  Added 09.08.2017 #################################
            'New requirement, ActDateCalendar = todays date
            ' Emne:    # 408802 Akt datokalendar
            'Akt datokalendar = Dato vi skulle hatt på bankutskrift. Vi er ute etter å få de på dato vi kjører de inn.
            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
        ElseIf sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "RALRAREN_NORGE" Or sSpecial = "SERGELNORGE" Then
            '########### Added 05.08.2019 ########################################################
            'Same format as above
            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
        Else
            ' By default the payment date is used. The specials above use today's date instead.
            sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
        End If

        '23 Voucher:No                         I4Z 7       11-         259 Voucher No. (optional)
        sLine = sLine & Trim(oPayment.VoucherNo) & ","

        '24 Document Date:Date                 D6  7       11-         259 Invoice Date
        sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","

        '25 Account:Account                    I4Z 5-          9-          259 Real General Ledger Account Number
        If sSpecial = "IXNEVIA" Then
            sLine = sLine & "109,"
        Else
            sLine = sLine & "10008,"

        End If
        '26 Transaction Detail:Description     A15 7-          21-         259 Posting Transaction Text
        If Len(oBatch.REF_Bank) > 40 Then
            sLine = sLine & """" & "Bankref.: " & Left(oBatch.REF_Bank, 40) & ""","
        Else
            sLine = sLine & """" & "Bankref.: " & Trim(oBatch.REF_Bank) & ""","
        End If

        '27 Reference No:Reference Number 1    A6Z 7       13-         259 NonCf Customer Number (OCR) max 10 pos
        If sSpecial = "IXNEVIA" Then
            ' For IXNEVIA a blank goes in place of the client number.
            sLine = sLine & " ,"
        Else
            sLine = sLine & oClient.ClientNo & ","
        End If

        '28 Reference No:Reference Number 2    A20Z28-         47-         259 OCR Payment Reference
        sLine = sLine & "0,"

        '29 Dimension 1:Dimension             A12Z6       17-         259 Cost Center Code
        sLine = sLine & sGLAccount & ","

        '30 Dimension 2:Dimension             A12Z6       17-         259 Property Code
        sLine = sLine & "0,"

        '31 Dimension 3:Dimension             A12Z8       17-         259 Manual Control Account Number
        sLine = sLine & "0,"
        ' This extra zero makes this record's column count match the invoice record, which writes
        ' two columns for Dimension 1.
        sLine = sLine & "0,"

        '32 Amount (Unit):Original Units      N20.6- 4   35-          54- 259 Quantity
        '(Uses decimal separator as defined in the Fieldspec.Char1, i.e .)
        sLine = sLine & "0.000000,"

        '33 Amount (Unit):Additional Units    N20.6- 4   55-          74- 259 UOM Code (Unit of Measure)
        sLine = sLine & "0.000000,"

        '34 Amount (Base):Amount             N20.4- 4   75-          94- 259 Base Amount
        '(Uses decimal separator as defined in the Fieldspec.Char1, i.e .)
        sLine = sLine & ConvertFromAmountToString(System.Math.Abs(oBatch.MON_InvoiceAmount), "", ".") & "0000,"

        '35 RecordRef:Record No.              A15 5a      95-         259 Original Voucher No.
        sLine = sLine & "0,"

        '36 Stipulation No.:Reference Date    D6Z  7      99-         259 Due Date
        sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","

        '37 Internal Document No.              A14Z 3     103-        259 Internal Document Nos..
        sLine = sLine & "0,"

        '38 Amount (Other):Sales Tax Amt      N20.4  4   117-        136-
        sLine = sLine & "0.000000,"

        '39 Payment Advice:Remittance Code    A20Z9      137-        155-
        sLine = sLine & """"","

        '40 Cash Flows:Cash Flow Sequence     I4 Z7      159-        259
        sLine = sLine & "1,"

        '41 Reference No:Reference Number 3  A13  3Z     162-        259 Vendor's Remittance Advice No.
        sLine = sLine & "0,"

        '42 Customer's Order Document No.     A14  3Z    177-        259 Purchase Order No.
        sLine = sLine & """"","

        '43 Order History Line Ref.No.       I2 Z2       191-        259 Column 8
        '45 Voucher Line No.                 I2 Z2       193-        259 Unique Journal Voucher Line Nos.
        '46 Data Exists:Rental Interfaced    I1 Z1       195-        197 Column 9
        '47 AP Voucher Total Lines           A2 X        197-        198 Column 10
        '48 Subledger Update Status         I2Z2 3      201-        211 Real Subledger Alignment Keys
        '49 Reversing Entries:Journal        A6 X6       201-        255 Column 12
        '50 Bus.Comb.:Company No.            I2Z2        287-        288 Business Combination Company Number
        '259 Unique Column Number              A30  X     198-        227
        sLine = sLine & "0,0,0,0,0,0,0"
        WriteVisma_Global_GLBankRecord = sLine

    End Function

End Module

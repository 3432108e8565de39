' Exports matched bank data to general-ledger import files for two target formats, Gardavex and
' Garnoto K90. The Gardavex routine builds comma-separated records by hand and appends them to a
' text file. In bank mode it writes them per batch to a file with "_Bank" added to its name;
' otherwise it writes them per final invoice matched on a G/L account. The Garnoto routine hands
' the whole BabelFiles collection to BabelExport. Both back up their output through
' BabelFileHandling with identical settings. The Gardavex routine also changes its input: it
' rewrites each batch's REF_Bank and sets Exported on payments.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports valdeNia

Partial Module TreatDorvatra


    ''' <summary>
    ''' Writes Gardavex GL import lines by appending to sFilenameOut. With bGLBank set, it writes two
    ''' lines per batch that has payments into a separate "_Bank" file. Otherwise it writes two
    ''' lines per final invoice matched on a G/L account. Returns True whenever no exception is
    ''' raised; the backup result is not passed back.
    ''' </summary>
    Function TreatGardavexGLFile(ByVal oBabelFiles As BabelFiles, ByVal sFilenameOut As String, ByVal bGLBank As Boolean, ByVal iFilesetup_ID As Integer, ByVal oFilesetup As valdeNia.FileSetup) As Boolean

        Dim fs As New Scripting.FileSystemObject
        Dim a As Scripting.TextStream
        Dim bOldLog As Boolean, iPayCount As Long
        Dim nTotAmount As Double
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bx As Boolean
        Dim sOldCurrency As String
        Dim bytaBuffer() As Byte
        Dim sString As String
        Dim iBufferLen As Integer
        Dim sLine As String
        Dim sOldIBAN As String
        Dim sOldKID As String
        Dim sErrorString As String
        Dim sximport As String, sFilename As String, nGarnotostring As String, nLaanestring As String
        ' sVirksGL and sTransferredAccount hold the G/L accounts found for the account number
        ' cached in sOldNumber. They are reused by every following batch until that account number
        ' changes.
        Dim sVirksGL As String, sOldNumber As String
        ' Running signed total of the invoice amounts written in non-bank mode. Credit notes
        ' reduce it.
        Dim nGrandTotalAmount As Double, sVirksGL2 As String
        ' Becomes True once any record is written, and decides whether a backup is made after the
        ' file is closed.
        Dim bFilesExported As Boolean = False
        Dim sXMLString As String
        Dim nCount As Double
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.File
        Dim sAccount As String
        Dim sAmount As String
        Dim sTransferredAccount As String

        Dim oFileStream As System.IO.FileStream
        Dim iPos As Integer
        Dim bHeadingWritten As Boolean
        Dim lLastpos As Long
        Dim lPosToPayAmount As Long
        Dim nCorrectAmount As Double
        Dim bFoundGross As Boolean
        Dim nPayAmount As Double
        Dim bFound As Boolean
        Dim bSaveFreetext As Boolean
        ' Starts True for each matched payment and drops to False when a final invoice is not
        ' matched on G/L. Only then is the payment left unmarked.
        Dim bMarkAsExported As Boolean
        Dim sBuff As String
        Dim sINIBuffer As String
        Dim sTmpString As String
        Dim aAccountArray(,) As String
        Dim iAntPayments As Integer
        Dim oBabelFileHandling As BabelFileHandling
        Dim bFileHasBeenExported As Boolean
        Dim iPayNo As Integer
        Dim sS As String
        Dim sNewFilename As String
        Dim nTotBankAmount As Double
        Dim dLastExecutionDate As Date
        Dim sISOCountryCode As String
        Dim sDate As String
        Dim sExpBankAccount As String

        Try

            'Open file for continuing
            bOldLog = False
            nTotAmount = 0
            ' An empty sOldNumber makes the first batch with a non-empty account number run the
            ' client/account lookup. If the first payment's I_Account is itself empty, no lookup
            ' runs and the account columns stay empty.
            sOldNumber = ""
            sLine = ""

            If bGLBank Then
                ' Bank records go to their own file, whose name is derived from sFilenameOut with
                ' "_Bank" added. The reassigned sFilenameOut is also the name that is backed up
                ' further down.
                sFilenameOut = vb_Utils.AddTextToFilename(sFilenameOut, "_Bank", True, False)
                ' Opened for appending with create-if-missing, so lines from earlier runs are kept
                ' and new records are added after them.
                a = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            Else
                ' Same open mode as the bank branch; only the file name differs.
                a = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            End If

            ' Gardavex; GL lines
            ' Layout;
            ' ------
            ' Transaktionskode;Dato|Bilagsdato|Fradato|Tildato(dd.mm.yyyy);Korriger merverdiavgift;Fakturanummer
            ' |Forfallsdato;Partnertype;Kreditornummer;Gjeldskode;Nøkkel for ALT;Konto;Underkonto;Firma
            ' Resultatenhet;Prosjekt;Avdeling;Finans 1;Finans 2;;aktivitet;Partid;referanse;
            ' Salgs/ Kjøpsmoms kode;Fritekst;MVA beløp 1;Totalbeløp;Mengde;Mengdeenhetsnavn
            ' Mengdeenhetskode;KID/Tekstkode;Kontrollnøkkel;Dimensjonstype;Dimensjonsverdi;
            ' Følgedokument_tekst;Følgedokument_nr;Følgedokument_dato;Mengde_2;Mengdetype_2;Miniled;Rapportering 1;Rapportering 2;Tilleggsinformasjon
            '
            'For Gardavex - one file for G/L-account, another for bank
            If bGLBank Then
                ' Write one GL-entry for each batch, and one entry to the GL-account established for the total amount
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        ' Empty batches are skipped entirely, which matters because every record
                        ' below reads Payments.Item(1) for the account and payment date.
                        If oBatch.Payments.Count > 0 Then

                            ' Fix to ensure that lenght of OCR ref is always 10;
                            If Len(oBatch.REF_Bank) > 10 Then
                                ' Keeps the last 10 characters, so "123456789012" becomes
                                ' "3456789012". The shortened value is written back to the batch
                                ' and stays on the object after this call.
                                oBatch.REF_Bank = VB.Right(oBatch.REF_Bank, 10)
                            ElseIf Len(oBatch.REF_Bank) < 10 Then
                                ' Shorter references are padded with "0" via PadRight toward the
                                ' fixed length of 10, again written back into the batch.
                                oBatch.REF_Bank = vb_Utils.PadRight(oBatch.REF_Bank, 10, "0")
                            End If

                            ' The account lookup is repeated only when the first payment's account
                            ' differs from the previous lookup. If the search finds nothing,
                            ' sOldNumber is not updated, so the next batch searches again, while
                            ' the two G/L variables keep their previous values.
                            If sOldNumber <> oBatch.Payments.Item(1).I_Account Then
                                bx = False
                                ' Searches every client's accounts and stops at the first account
                                ' whose number matches. The inner Exit For leaves the account
                                ' loop, and the flag then breaks the client loop.
                                For Each oClient In oFilesetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        If oBatch.Payments.Item(1).I_Account = oaccount.Account Then
                                            sTransferredAccount = Trim(oaccount.GLAccount)
                                            sVirksGL = Trim(oaccount.GLResultsAccount)
                                            sOldNumber = oBatch.Payments.Item(1).I_Account

                                            bx = True
                                            Exit For
                                        End If
                                    Next oaccount
                                    If bx Then Exit For
                                Next oClient
                            End If

                            ' Any batch that reaches this point marks the run as exported, which
                            ' later triggers the backup.
                            bFilesExported = True

                            sLine = Nothing
                            ' First record of the pair, posted against sTransferredAccount (the
                            ' account's GLAccount) in the party-number column. Its amount is the
                            ' batch's MON_InvoiceAmount made positive with Abs, without rounding,
                            ' followed by a literal "0000".
                            sLine = "1,"
                            'Transaction code; 1 or 2 = Payments
                            '1 = hovedbok på alt. 2 = slette transaksjon
                            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
                            'Date; dd.mm.yyyy
                            sLine = sLine & ","
                            'Voucher date;
                            sLine = sLine & Format(vb_Utils.StringToDate(oBatch.Payments.Item(1).DATE_Payment), "dd.MM.yyyy") & ","
                            'From date; dd.mm.yyyy
                            sLine = sLine & "11,"
                            'Correct VAT; 0 = No, 1  = Yes
                            If Len(oBatch.REF_Bank) > 40 Then
                                ' The quoted bank reference is cut to its first 40 characters; the
                                ' Else branch trims spaces instead.
                                sLine = sLine & """" & "Bankref.: " & VB.Left(oBatch.REF_Bank, 40) & ""","
                            Else
                                sLine = sLine & """" & "Bankref.: " & Trim(oBatch.REF_Bank) & ""","
                            End If
                            'Invoice number; Alpha(20)
                            sLine = sLine & ","
                            'Due date; dd.mm.yyyy
                            sLine = sLine & "0,"
                            'Party type; 0 = debitorfile on the company, 1 = creditorfile on the company
                            sLine = sLine & sTransferredAccount & ","
                            'Party number; Numeric(12)
                            sLine = sLine & "0,"
                            'Settlement; Numeric(5)
                            sLine = sLine & "0,"
                            'Key ALT;
                            sLine = sLine & "0,"
                            'Account;
                            sLine = sLine & "0.000000,"
                            'Accounting unit; Alpha(10)
                            sLine = sLine & "0.000000,"
                            'ACCOUNTING UNIT; Alpha(10)
                            sLine = sLine & vb_Utils.ConvertFromAmountToString(Math.Abs(oBatch.MON_InvoiceAmount), "", ".") & "0000,"
                            'Amount; Decimal(18,4)
                            sLine = sLine & "0,"
                            'Currency code;
                            sLine = sLine & Format(vb_Utils.StringToDate(oBatch.Payments.Item(1).DATE_Payment), "dd.MM.yyyy") & ","
                            'Rate date; dd.mm.yyyy
                            sLine = sLine & "0,"
                            'Quantity;
                            sLine = sLine & "0.000000,"
                            'Quantity unit name; Numeric(7)
                            sLine = sLine & """" & """" & ","
                            'Freetext in invoice; Alpha(50)
                            ' The others: rulles, blanks etc
                            sLine = sLine & "1,"
                            ' Fixed trailing fields that fill out the remaining layout columns
                            ' after the free text.
                            sLine = sLine & "0,"
                            sLine = sLine & """" & """" & ","
                            ' Seven zero fields close the record; no separator follows the last
                            ' one.
                            sLine = sLine & "0,0,0,0,0,0,0"
                            ' Each record is written as one line with a line terminator.
                            a.WriteLine(sLine)

                            ' Her må vi bokføre transaksjonen på vårt GL-nummer sVirksGL
                            sLine = Nothing
                            ' Second record of the pair, identical in dates and bank reference. It
                            ' leaves the party number at 0 and puts sVirksGL (the account's
                            ' GLResultsAccount) in the later column. Its amount is rounded to 2
                            ' decimals before formatting: -1234.567 becomes Abs 1234.567, then
                            ' Round 1234.57, then the formatted string plus "0000".
                            sLine = "1,"
                            'Transaction code; 1 or 2 = Payments
                            '1 = hovedbok på alt. 2 = slette transaksjon
                            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
                            'Date; dd.mm.yyyy
                            sLine = sLine & ","
                            'Voucher date;
                            sLine = sLine & Format(vb_Utils.StringToDate(oBatch.Payments.Item(1).DATE_Payment), "dd.MM.yyyy") & ","
                            'From date; dd.mm.yyyy
                            sLine = sLine & "11,"
                            'Correct VAT; 0 = No, 1  = Yes
                            If Len(oBatch.REF_Bank) > 40 Then
                                sLine = sLine & """" & "Bankref.: " & VB.Left(oBatch.REF_Bank, 40) & ""","
                            Else
                                sLine = sLine & """" & "Bankref.: " & Trim(oBatch.REF_Bank) & ""","
                            End If
                            'Invoice number; Alpha(20)
                            sLine = sLine & ","
                            'Due date; dd.mm.yyyy
                            sLine = sLine & "0,"
                            'Party type; 0 = debitorfile on the company, 1 = creditorfile on the company
                            sLine = sLine & "0,"
                            'Party number; Numeric(12)
                            sLine = sLine & sVirksGL & ","
                            'Key ALT;
                            sLine = sLine & "0,"
                            'Account;
                            sLine = sLine & "0,"
                            'Subaccount;
                            sLine = sLine & "0.000000,"
                            'Company number; Numeric(4)
                            sLine = sLine & "0.000000,"
                            'Accounting unit; Alpha(10)
                            sLine = sLine & vb_Utils.ConvertFromAmountToString(Math.Round(Math.Abs(oBatch.MON_InvoiceAmount), 2), "", ".") & "0000,"
                            'Amount; Decimal(18,4)
                            sLine = sLine & "0,"
                            'Currency code;
                            sLine = sLine & Format(vb_Utils.StringToDate(oBatch.Payments.Item(1).DATE_Payment), "dd.MM.yyyy") & ","
                            'Rate date; dd.mm.yyyy
                            sLine = sLine & "0,"
                            'Quantity;
                            sLine = sLine & "0.000000,"
                            'Quantity unit name; Numeric(7)
                            sLine = sLine & """" & """" & ","
                            'Freetext in invoice; Alpha(50)
                            ' The others: rulles, blanks etc
                            sLine = sLine & "1,"
                            sLine = sLine & "0,"
                            sLine = sLine & """" & """" & ","
                            sLine = sLine & "0,0,0,0,0,0,0"
                            ' Both records carry the same positive amount. The direction of the
                            ' posting is expressed only by which column holds the account.
                            a.WriteLine(sLine)
                        End If

                    Next oBatch

                Next oBabelFile

            Else
                ' Write two GL-entries for each invoice matched against a G/L-account
                For Each oBabelFile In oBabelFiles
                    ' In this mode REF_Bank is normalised for every batch, including batches with
                    ' no payments.
                    For Each oBatch In oBabelFile.Batches

                        ' Fix to ensure that lenght of OCR ref is always 10;
                        If Len(oBatch.REF_Bank) > 10 Then
                            oBatch.REF_Bank = VB.Right(oBatch.REF_Bank, 10)
                        ElseIf Len(oBatch.REF_Bank) < 10 Then
                            oBatch.REF_Bank = vb_Utils.PadRight(oBatch.REF_Bank, 10, "0")
                        End If

                        ' Only matched payments produce records. Unmatched payments are neither
                        ' written nor marked as exported.
                        For Each oPayment In oBatch.Payments
                            If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then

                                ' The lookup uses the batch's first payment even though the loop
                                ' is on oPayment, so all payments in a batch are posted with the
                                ' G/L accounts of that first payment's account.
                                If sOldNumber <> oBatch.Payments.Item(1).I_Account Then
                                    bx = False
                                    For Each oClient In oFilesetup.Clients
                                        For Each oaccount In oClient.Accounts
                                            If oBatch.Payments.Item(1).I_Account = oaccount.Account Then
                                                sTransferredAccount = Trim(oaccount.GLAccount)
                                                sVirksGL = Trim(oaccount.GLResultsAccount)
                                                sOldNumber = oBatch.Payments.Item(1).I_Account

                                                bx = True
                                                Exit For
                                            End If
                                        Next oaccount
                                        If bx Then Exit For
                                    Next oClient
                                End If

                                bMarkAsExported = True
                                ' Invoices that are not final are ignored and do not affect
                                ' whether the payment is marked as exported.
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_Final Then
                                        If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                                            bFilesExported = True

                                            sLine = Nothing
                                            ' First record for the invoice. Its text column
                                            ' carries free text instead of the bank reference, and
                                            ' its account columns come from MATCH_ID.
                                            sLine = "1,"
                                            'Transaction code
                                            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
                                            'Date; dd.mm.yyyy
                                            sLine = sLine & ","
                                            'Voucher date;
                                            sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
                                            'From date; dd.mm.yyyy
                                            sLine = sLine & "11,"

                                            ' Only free texts with a qualifier above 3 are
                                            ' collected. They are concatenated without separators
                                            ' in collection order.
                                            For Each oFreeText In oInvoice.Freetexts
                                                If oFreeText.Qualifier > 3 Then
                                                    sTmpString = sTmpString & oFreeText.Text
                                                End If
                                            Next oFreeText
                                            ' Example: free text "Rent March" with reference
                                            ' "0000012345" gives "Rent March - Ref: 0000012345".
                                            ' At 28 characters this stays under the limit and is
                                            ' kept whole.
                                            sTmpString = sTmpString & " - Ref: " & oBatch.REF_Bank
                                            ' The text field holds at most 50 characters, so
                                            ' longer text is cut from the right and the reference
                                            ' may be lost.
                                            If Len(sTmpString) > 50 Then
                                                sLine = sLine & """" & VB.Left(sTmpString, 50) & ""","
                                            Else
                                                sLine = sLine & """" & sTmpString & ""","
                                            End If

                                            ' When MATCH_ID contains "-", this column gets element
                                            ' 2 that xDelim returns for MATCH_ID split on "-".
                                            ' Without a dash the column is left empty.
                                            If InStr(1, oInvoice.MATCH_ID, "-", CompareMethod.Text) > 0 Then
                                                sLine = sLine & vb_Utils.xDelim(oInvoice.MATCH_ID, "-", 2, "", "", "") & ","
                                            Else
                                                sLine = sLine & ","
                                            End If
                                            sLine = sLine & "0,"

                                            ' The sign decides which of two adjacent columns holds
                                            ' element 1 of MATCH_ID (or the whole ID if it has no
                                            ' dash). A negative amount fills the first column,
                                            ' while zero or positive fills the second; the other
                                            ' column gets 0.
                                            If oInvoice.MON_InvoiceAmount < 0 Then
                                                If InStr(1, oInvoice.MATCH_ID, "-", CompareMethod.Text) > 0 Then
                                                    sLine = sLine & vb_Utils.xDelim(oInvoice.MATCH_ID, "-", 1, "", "", "") & ","
                                                Else
                                                    sLine = sLine & oInvoice.MATCH_ID & ","
                                                End If
                                                sLine = sLine & "0,"
                                            Else
                                                sLine = sLine & "0,"
                                                If InStr(1, oInvoice.MATCH_ID, "-", CompareMethod.Text) > 0 Then
                                                    sLine = sLine & vb_Utils.xDelim(oInvoice.MATCH_ID, "-", 1, "", "", "") & ","
                                                Else
                                                    sLine = sLine & oInvoice.MATCH_ID & ","
                                                End If
                                            End If

                                            sLine = sLine & "0,"
                                            sLine = sLine & "0,"
                                            sLine = sLine & "0.000000,"
                                            sLine = sLine & "0.000000,"
                                            ' Amount is made positive and rounded to 2 decimals,
                                            ' so the sign survives only in the column placement
                                            ' chosen above.
                                            sLine = sLine & vb_Utils.ConvertFromAmountToString(Math.Round(Math.Abs(oInvoice.MON_InvoiceAmount), 2), "", ".") & "0000,"
                                            'Amount; Decimal(18,4)
                                            sLine = sLine & "0,"
                                            'Currency code;
                                            sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
                                            'Rate date; dd.mm.yyyy
                                            sLine = sLine & "0,"
                                            sLine = sLine & "0.000000,"
                                            sLine = sLine & """" & """" & ","
                                            ' The others: rulles, blanks etc
                                            sLine = sLine & "1,"
                                            sLine = sLine & "0,"
                                            sLine = sLine & """" & """" & ","
                                            sLine = sLine & "0,0,0,0,0,0,0"
                                            ' After writing, sTmpString is cleared on the next
                                            ' line. Without that, free text from this invoice
                                            ' would be prefixed to the next invoice's text.
                                            a.WriteLine(sLine)
                                            sTmpString = ""

                                            ' Her må vi bokføre transaksjonen på vårt GL-nummer sVirksGL
                                            sLine = Nothing
                                            ' Balancing record on sVirksGL for the same invoice,
                                            ' carrying the bank reference text instead of the free
                                            ' text.
                                            sLine = "1,"
                                            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
                                            sLine = sLine & ","
                                            sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
                                            sLine = sLine & "11,"
                                            If Len(oBatch.REF_Bank) > 40 Then
                                                sLine = sLine & """" & "Bankref.: " & VB.Left(oBatch.REF_Bank, 40) & ""","
                                            Else
                                                sLine = sLine & """" & "Bankref.: " & Trim(oBatch.REF_Bank) & ""","
                                            End If
                                            sLine = sLine & ","
                                            sLine = sLine & "0,"
                                            ' Only a strictly positive amount puts sVirksGL in the
                                            ' first of the two columns. Zero and negative amounts
                                            ' place it in the second, with 0 in the first.
                                            If oInvoice.MON_InvoiceAmount > 0 Then
                                                sLine = sLine & sVirksGL & ","
                                                sLine = sLine & "0,"
                                            Else
                                                sLine = sLine & "0,"
                                                sLine = sLine & sVirksGL & ","
                                            End If
                                            sLine = sLine & "0,"
                                            sLine = sLine & "0,"
                                            sLine = sLine & "0.000000,"
                                            sLine = sLine & "0.000000,"
                                            ' Same rounded absolute amount as the first record, so
                                            ' the pair always balances in value.
                                            sLine = sLine & vb_Utils.ConvertFromAmountToString(Math.Round(Math.Abs(oInvoice.MON_InvoiceAmount), 2), "", ".") & "0000,"
                                            sLine = sLine & "0,"
                                            sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
                                            sLine = sLine & "0,"
                                            sLine = sLine & "0.000000,"
                                            sLine = sLine & """" & """" & ","
                                            sLine = sLine & "1,"
                                            sLine = sLine & "0,"
                                            sLine = sLine & """" & """" & ","
                                            sLine = sLine & "0,0,0,0,0,0,0"
                                            a.WriteLine(sLine)

                                            ' Summed with its sign: invoices of +500 and -200 give
                                            ' 300. sAccount keeps only the last written payment's
                                            ' account, and that account is used for the day
                                            ' totals.
                                            nGrandTotalAmount = nGrandTotalAmount + oInvoice.MON_InvoiceAmount
                                            sAccount = oPayment.I_Account
                                        Else
                                            ' One final invoice matched other than on G/L keeps
                                            ' the whole payment unmarked, even if its other
                                            ' invoices were written.
                                            bMarkAsExported = False
                                        End If
                                    End If
                                Next oInvoice

                                ' Setting Exported is the only change made to the payment objects
                                ' in this function.
                                If bMarkAsExported Then
                                    oPayment.Exported = True
                                End If
                            End If
                        Next oPayment

                    Next oBatch

                Next oBabelFile
            End If


            ' Day totals are only updated in non-bank mode and only for a positive net total. With
            ' +100 and -300 the total is -200 and nothing is recorded.
            If Not bGLBank Then
                If nGrandTotalAmount > 0 Then
                    ' Records the net amount under "Matched_GL" for the current date string, the
                    ' last payment account and the profile's company.
                    bb_utils.dbUpDayTotals(False, vb_Utils.DateToString(Now), nGrandTotalAmount, "Matched_GL", sAccount, oBabelFiles.VB_Profile.Company_ID)
                End If
            End If

            ' The stream is closed before the backup so the backup reads the complete file.
            ' Setting it to Nothing keeps the Finally block from closing it a second time.
            a.Close()
            a = Nothing

            ' created BackupFile
            If bFilesExported Then

                ' Backs up the written file (the "_Bank" name in bank mode) while keeping the
                ' original, using the file setup's ID and "O" for the direction.
                oBabelFileHandling = New BabelFileHandling
                oBabelFileHandling.BackupPath = oBabelFiles.VB_Profile.BackupPath
                oBabelFileHandling.SourceFile = sFilenameOut
                oBabelFileHandling.DeleteOriginalFile = False
                oBabelFileHandling.FilesetupID = oFilesetup.FileSetup_ID
                oBabelFileHandling.InOut = "O"
                oBabelFileHandling.Client = Nothing
                oBabelFileHandling.TheFilenameHasACounter = False
                ' The backup result replaces bFilesExported but is not used afterwards.
                bFilesExported = oBabelFileHandling.CreateBackup
                oBabelFileHandling = Nothing
            End If

        Catch ex As Exception

            ' Every exception is rethrown as a PaymentException. When oBabelFile is set, the
            ' current oPayment and the input file name are attached to it.
            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        Finally

            ' Closes the stream if an exception left it open, so the output file is not held after
            ' the call.
            If Not a Is Nothing Then
                a.Close()
                a = Nothing
            End If

            If Not oaccount Is Nothing Then
                oaccount = Nothing
            End If
            If Not oClient Is Nothing Then
                oClient = Nothing
            End If

        End Try

        ' Reached only when no exception was raised, so the result is always True here.
        Return True

    End Function

    ''' <summary>
    ''' Runs the Garnoto K90 GL export through BabelExport and makes a backup of the output if the
    ''' export succeeds. On failure it logs when bLog is set and returns False. The return value
    ''' does not reflect the backup result.
    ''' </summary>
    Function TreatGarnotoK90GLFile(ByVal oBabelFiles As BabelFiles, ByVal sFilenameOut As String, ByVal bGLBank As Boolean, ByVal iFilesetup_ID As Integer, ByVal oFilesetup As valdeNia.FileSetup, ByVal sSpecial As String, ByVal bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByVal bSilent As Boolean) As Boolean

        Dim nTotAmount As Double
        Dim bx As Boolean
        Dim sOldCurrency As String
        Dim bytaBuffer() As Byte
        Dim sString As String
        Dim iBufferLen As Integer
        Dim sLine As String
        Dim sOldIBAN As String
        Dim sOldKID As String
        Dim sErrorString As String
        Dim sAccountNumber As String
        Dim nAmount As Double, sSupplementaryID As String, sOwnerID As String
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.File
        Dim sAccount As String
        Dim sAmount As String
        Dim sTransferredAccount As String

        Dim iPos As Integer
        Dim bHeadingWritten As Boolean
        Dim lLastpos As Long
        Dim lPosToPayAmount As Long
        Dim nCorrectAmount As Double
        Dim bFoundGross As Boolean
        Dim nPayAmount As Double
        Dim bFound As Boolean
        Dim bSaveFreetext As Boolean
        Dim sBuff As String
        Dim sINIBuffer As String
        Dim sTmpString As String
        Dim aAccountArray(,) As String
        Dim iAntPayments As Integer
        Dim oBabelFileHandling As BabelFileHandling
        Dim bFileHasBeenExported As Boolean
        Dim iPayNo As Integer
        Dim sS As String
        Dim sNewFilename As String
        Dim nTotBankAmount As Double
        Dim dLastExecutionDate As Date
        Dim sISOCountryCode As String
        Dim sDate As String
        Dim sExpBankAccount As String
        Dim oExportBabelFile As valdeNia.BabelExport
        Dim bReturnValue As Boolean

        ' The function starts from success and only the failed-export branch changes this.
        bReturnValue = True

        oBabelFileHandling = New BabelFileHandling

        ' All record layout work is delegated to BabelExport, selected by the Garnoto_K90GL export
        ' format and the file setup ID.
        oExportBabelFile = New valdeNia.BabelExport
        oExportBabelFile.BabelFiles = oBabelFiles
        oExportBabelFile.VB_Format_ID = iFilesetup_ID
        oExportBabelFile.ExportFormat = valdeNia.BabelFiles.FileType.Garnoto_K90GL
        ' The whole collection is exported into the single file named below.
        oExportBabelFile.VB_MultiFiles = False
        ' The name after ReplaceDateTimeStamp is the one exported, logged on failure and backed
        ' up.
        sFilenameOut = vb_Utils.ReplaceDateTimeStamp(sFilenameOut, False)
        oExportBabelFile.FILE_Name = sFilenameOut
        ' These filter and identifier properties are set to empty strings, so no account,
        ' reference, client, company or branch value is passed to the export.
        oExportBabelFile.VB_I_Account = ""
        oExportBabelFile.VB_REF_Own = ""
        ' Unlike the Gardavex routine, which appends, an existing file with this name is replaced
        ' without warning.
        oExportBabelFile.FILE_OverWrite = True
        oExportBabelFile.FILE_WarningIfExists = False
        oExportBabelFile.VB_FilenameInNo = iFilesetup_ID
        oExportBabelFile.VB_ClientNo = ""
        oExportBabelFile.VB_CompanyNo = ""
        oExportBabelFile.VB_AdditionalID = ""
        oExportBabelFile.VB_AccountIDAdd = ""
        oExportBabelFile.VB_Branch = ""
        oExportBabelFile.Version = ""
        oExportBabelFile.VB_PostAgainstObservationAccount = True
        ' Logging settings and the caller's log object are passed to the exporter, so the exporter
        ' can add its own entries to the same log.
        oExportBabelFile.LoggingActivated = bLog
        oExportBabelFile.BabelLog = oBabelLog
        oExportBabelFile.Silent = bSilent

        ' Export reports failure through its Boolean result rather than an exception. Any
        ' exception it raises passes straight to the caller, since this function has no Try block.
        If Not oExportBabelFile.Export Then

            If bLog Then
                ' The message text comes from resource text 60303 with the export format's name
                ' inserted. The output file name follows on a new line after a dash and 17 spaces
                ' of indent.
                oBabelLog.Heading = "PelnoVik info: "
                oBabelLog.AddLogEvent(LRS(60303, bb_utils.GetEnumFileType(oExportBabelFile.ExportFormat), Nothing, Nothing) & vbNewLine & "-" _
                    & Space(17) & sFilenameOut, 8)
            End If

            ' A failed export returns False and skips the backup, so no backup is made of a
            ' partial file.
            bReturnValue = False

        Else

            ' Uses the same backup settings as the Gardavex routine. This instance replaces the
            ' one created at the start of the function.
            oBabelFileHandling = New BabelFileHandling
            oBabelFileHandling.BackupPath = oBabelFiles.VB_Profile.BackupPath
            oBabelFileHandling.SourceFile = sFilenameOut
            oBabelFileHandling.DeleteOriginalFile = False
            oBabelFileHandling.FilesetupID = oFilesetup.FileSetup_ID
            oBabelFileHandling.InOut = "O"
            oBabelFileHandling.Client = Nothing
            oBabelFileHandling.TheFilenameHasACounter = False
            ' The result of CreateBackup is discarded, and the function reports True even if the
            ' backup fails.
            oBabelFileHandling.CreateBackup()
            oBabelFileHandling = Nothing
            bReturnValue = True

        End If
        ' True only when Export succeeded; False when it reported failure.
        Return bReturnValue

    End Function

End Module

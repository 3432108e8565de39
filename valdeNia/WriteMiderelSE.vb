' Builds a fixed-width PlusGirot invoice-payment export from the payments in a BabelFiles
' collection and appends the records as text lines to the output file. The main function writes
' one opening record, then walks files, batches, payments and invoices. For each payment it picks
' the domestic or the international record writers and marks the payment as exported. Each batch
' that produced counted records ends with a summary record. The writers share module-level totals,
' a record counter, the last debit currency and a running payment number, so call order matters:
' the opening record resets the totals, amount records add to them, and each summary record reads
' and then clears them. Under Option Compare Text, string = and <> comparisons in this module
' ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.Win32
Imports System.IO
Imports valdeNia.BabelFiles
Module WriteMiderelSE

	''' <summary>
	''' Net of invoice amounts added by the amount records since the last reset. Debit records add
	''' positive amounts and credit records add negative ones, so it holds a signed balance.
	''' WritePlusGirotInledningspost and both summary writers reset it to zero.
	''' </summary>
	Dim nFileSumAmount As Double
	''' <summary>
	''' The same kind of running total, but of MON_LocalAmount. Only the international amount
	''' records add to it, and only WritePlusgirot_Int_Summapost reads it.
	''' </summary>
	Dim nFileSumAmountFicka As Double
	''' <summary>
	''' Counts records written since the last reset. The international records and the domestic
	''' amount records increment it; the domestic sender, receiver and message records do not. The
	''' main loop writes a batch summary only while it is above zero.
	''' </summary>
	Dim nFileNoRecords As Double
	''' <summary>
	''' Currency of the most recent domestic debit record, set by WritePostgirotBeloppspostDebet and
	''' written by WritePlusgirotSummapost. As a module field it keeps its value between batches and
	''' between calls, so a batch with only credit records reports the currency left by an earlier
	''' debit.
	''' </summary>
	Dim sAmountCurrency As String
	''' <summary>
	''' Running number of exported payments, reset at the start of each export call and raised once
	''' per exported payment. Record writers use it as the receiver reference when an invoice has no
	''' SupplierNo, so payments are numbered 1, 2, 3 in export order.
	''' </summary>
	Dim iPayNumber As Integer

	''' <summary>
	''' Appends records for each payment that passes the format, export-state and account tests. It
	''' returns True only when no exception escapes; any failure is rethrown as a PaymentException,
	''' so there is no path that returns False.
	''' </summary>
	Public Function WriteMiderel_SE_Plusgirot_Fakturabetalning(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal iFilenameInNo As Integer, _
		ByVal sCompanyNo As String, ByVal sAdditionalNo As String, ByVal sClientNo As String, _
		Optional ByVal oExternalUpdateConnection As DAL = Nothing, _
		Optional ByVal oExternalReadConnection As DAL = Nothing) As Boolean

		' Returns TRUE or FALSE in function:
		'   True:   Export to file was successfull
		'   False:  Export to file failed

		Dim oFs As Scripting.FileSystemObject
		Dim oFile As Scripting.TextStream
		Dim sLine As String
		Dim bFileStartWritten As Boolean
		Dim sStartOfPayRecord As String
		Dim bBatchContainsPayments As Boolean
		Dim oBabelFile As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim oClient As Client
		Dim oAccount As Account
		Dim oInvoice As Invoice
		Dim oFreetext As Freetext
		Dim sCurrentISOCurrencyCode As String
		Dim bNoInvoices As Boolean
		Dim bFileFromBank As Boolean
		Dim nBatchAmount As Double
		Dim sString1 As String
		Dim sString2 As String

		oFs = New Scripting.FileSystemObject

        Try
            ' ForAppending with create set to True appends to an existing file or creates a new
            ' one. Running the export twice on the same name therefore adds a second opening
            ' record after the first file's records.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' These three dash strings are the initial "last written" markers for the sender
            ' account, the receiver account and the supplier number. Because a real value rarely
            ' equals them, the first payment and the first invoice get sender and receiver
            ' records. After the loop, sStartOfPayRecord holds the last sender account written,
            ' which the summary records reuse.
            sStartOfPayRecord = "---------------------------"
            Dim sStartOfInvoiceRecord As String = "----------------------------"
            Dim sStartOfFreetext As String = "--------------------------------"
            ' Remembers whether the last sender record was international ("I") or domestic ("D").
            ' It starts empty, so the first exported payment never matches it.
            Dim sPayType As String = ""

            ' Payment numbering restarts for each call, so the same payment can get a different
            ' fallback reference in another run.
            iPayNumber = 0

            For Each oBabelFile In oBabelFiles

                ' Changed 02.10.2018
                '               The problem has occured when different payments hos the same I_Account, 
                '               but different Effectivedate and BANK_I_SWIFTCode
                '               In earlier versions, all payments to the same I_Account must have the same
                '               structure (with one Filesetup), but when some credit payments occur, we will
                '               need to set up two different Filesetups.
                Dim bFileContainsPayments As Boolean = False

                ' File-level filter on format, multi-file mode, client and own reference. A file
                ' that fails it can still supply the opening record below if it comes first, but
                ' its batches are not walked.
                If oBabelFile.BabelfileContainsPaymentsAccordingToQualifiers(iFilenameInNo, iFormat_ID, bMultiFiles, sClientNo, True, sOwnRef) Then
                    bFileContainsPayments = True
                End If

                ' The opening record is written once per call, from the first BabelFile in the
                ' collection, whether or not that file has payments. Writing it also zeroes the
                ' module totals and the record counter.
                If Not bFileStartWritten Then
                    sLine = WritePlusGirotInledningspost(oBabelFile, sAdditionalNo, iFilenameInNo, oExternalUpdateConnection, oExternalReadConnection)
                    oFile.WriteLine(sLine)
                    bFileStartWritten = True
                End If

                If bFileContainsPayments Then
                    bFileFromBank = oBabelFile.FileFromBank

                    For Each oBatch In oBabelFile.Batches
                        If oBatch.Payments.Count > 0 Then
                            ' This test only ever sets bBatchContainsPayments to True; nothing in
                            ' this function sets it back to False. Once one batch qualifies, every
                            ' later batch that has payments is walked too, and the per-payment
                            ' test below still decides what gets written.
                            If oBatch.BatchContainsPaymentsAccordingToQualifiers(iFormat_ID, bMultiFiles, sClientNo, nBatchAmount, True, sOwnRef) Then
                                bBatchContainsPayments = True
                            End If
                            If bBatchContainsPayments Then
                                For Each oPayment In oBatch.Payments
                                    Dim bExportoPayment As Boolean
                                    bExportoPayment = False
                                    ' Payment selection: the payment's target format must be
                                    ' iFormat_ID and it must not be exported yet. In single-file
                                    ' mode that is enough. With bMultiFiles, its I_Account must
                                    ' equal sI_Account and its REF_Own must equal sOwnRef,
                                    ' compared without regard to case, so an empty sOwnRef matches
                                    ' only payments with an empty REF_Own.
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If oPayment.Exported = False Then
                                            If Not bMultiFiles Then
                                                bExportoPayment = True
                                            Else
                                                ' If multiple accounts, and not separated at profile,
                                                ' special test for bMultiFiles;
                                                '  Export only transactions from chosen account !
                                                If oPayment.I_Account = sI_Account Then
                                                    If oPayment.REF_Own = sOwnRef Then
                                                        ' if sOwnRef, then export only payments with this sOwnRef;
                                                        bExportoPayment = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    'Betaling = Konto Klientpost+Bankpost (1)
                                    If bExportoPayment Then
                                        ' The counter rises before any record of the payment is
                                        ' written, so the first exported payment uses number 1 as
                                        ' its fallback reference.
                                        iPayNumber = iPayNumber + 1
                                        ' A new sender record starts when the debit account or the
                                        ' payment class changes; any PayType other than "I" counts
                                        ' as domestic. Example: domestic on A, domestic on A,
                                        ' international on A, domestic on B gives sender records
                                        ' before the first, third and fourth payments. Only the
                                        ' previous payment is compared, so returning to an earlier
                                        ' account writes another sender record.
                                        If oPayment.I_Account <> sStartOfPayRecord Or If(oPayment.PayType = "I", "I", "D") <> sPayType Then
                                            'Lag ny sender/mottaker-start
                                            If oPayment.VB_ProfileInUse Then
                                                Dim bBreakloop As Boolean = False
                                                For Each oClient In oPayment.VB_Profile.FileSetups(iFormat_ID).Clients
                                                    For Each oAccount In oClient.Accounts
                                                        If oAccount.Account = oPayment.I_Account Or Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                            sCurrentISOCurrencyCode = oAccount.CurrencyCode
                                                            bBreakloop = True
                                                            Exit For
                                                        End If
                                                    Next
                                                    If bBreakloop Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                            Else
                                                sCurrentISOCurrencyCode = "SEK"
                                            End If
                                            ' International payments get a type 1 sender record,
                                            ' which is counted toward the summary; all other pay
                                            ' types get a type 2 sender record, which is not.
                                            If oPayment.PayType = "I" Then
                                                'Avsendarpost internasjonell
                                                sLine = WritePlusgirot_Int_Avsendarpost(oBabelFile, oBatch, oPayment, sCompanyNo, sAdditionalNo, oPayment.I_Account, sCurrentISOCurrencyCode)
                                                oFile.WriteLine(sLine)
                                                sStartOfPayRecord = oPayment.I_Account
                                                sPayType = "I"
                                            Else
                                                'Innenlandsbetaling = "D" (eller tom streng)
                                                sLine = WritePlusgirotAvsendarpost(oBabelFile, oBatch, oPayment, sAdditionalNo, oPayment.I_Account, sCurrentISOCurrencyCode)
                                                oFile.WriteLine(sLine)
                                                sStartOfPayRecord = oPayment.I_Account
                                                sPayType = "D"
                                            End If

                                        End If

                                        ' Each unexported invoice of the payment is written.
                                        ' Invoices are not flagged as exported here; only the
                                        ' payment is flagged, after its last invoice.
                                        For Each oInvoice In oPayment.Invoices
                                            If oInvoice.Exported = False Then
                                                ' Freetext lines are trimmed and joined without a
                                                ' separator, so "Invoice 12" and "May" become
                                                ' "Invoice 12May". The joined text is then cut into
                                                ' record-sized pieces below.
                                                Dim sFreetext As String = ""
                                                For Each oFreetext In oInvoice.Freetexts
                                                    sFreetext = sFreetext & Trim(oFreetext.Text)
                                                Next oFreetext
                                                If oPayment.PayType = "I" Then
                                                    '**************************************
                                                    '* Internasjonale betalinger
                                                    'Betaling - Interna.MP: Mottaker
                                                    bNoInvoices = True
                                                    ' Every international invoice gets a name record and
                                                    ' an address record, both counted, before its amount
                                                    ' and message records.
                                                    sLine = WritePlusgirot_Int_MottagarNamnpost(oPayment, oInvoice)
                                                    oFile.WriteLine(sLine)
                                                    'Betaling - Interna.MP: Mottakeradresse
                                                    sLine = WritePlusgirot_Int_MottagarAdresspost(oPayment, oInvoice)
                                                    oFile.WriteLine(sLine)
                                                    'Betaling - Interna.MP: Betaling, SWIFT-adresse og meldingspost
                                                    If oInvoice.MON_InvoiceAmount >= 0 Then
                                                        ' The SWIFT text record, which carries no amount, is
                                                        ' written only when the payment has a SWIFT code.
                                                        If EmptyString(oPayment.BANK_SWIFTCode) Then
                                                            'Bestemmelsessted ukjent
                                                        Else
                                                            sLine = WritePlusgirot_Int_BeloppMeddelandepost(oPayment, oInvoice, oPayment.BANK_SWIFTCode, True)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                        ' When MON_ChargeMeAbroad is set, an extra text-only
                                                        ' record carries ":OUR".
                                                        If oPayment.MON_ChargeMeAbroad = True Then
                                                            ' Gebyren skal dekkes av avsender ( SHA er standard på Sverige/Norge/Danmark)
                                                            sLine = WritePlusgirot_Int_BeloppMeddelandepost(oPayment, oInvoice, ":OUR", True)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                        'Betaling - Interna.MP: Melding
                                                        If Len(sFreetext) > 33 Then
                                                            For iCounter As Integer = 1 To 3
                                                                sLine = WritePlusgirot_Int_BeloppMeddelandepost(oPayment, oInvoice, Left(sFreetext, 33), True)
                                                                oFile.WriteLine(sLine)
                                                                sFreetext = Mid(sFreetext, 34)
                                                                If Len(sFreetext) < 34 Then
                                                                    Exit For
                                                                End If
                                                            Next iCounter
                                                        End If
                                                        ' The closing record is the only one here with
                                                        ' bNoAmount False, so it alone adds this invoice to
                                                        ' the totals.
                                                        sLine = WritePlusgirot_Int_BeloppMeddelandepost(oPayment, oInvoice, Left(sFreetext, 33), False)
                                                        oFile.WriteLine(sLine)
                                                    Else
                                                        ' A credit gets two type 6 records. The first
                                                        ' carries the SWIFT code as text, without an amount,
                                                        ' even when the code is empty. The second carries
                                                        ' the first 33 characters of the message with the
                                                        ' amount; any text beyond that is not written.
                                                        sLine = WritePlusgirot_Int_BeloppKreditMeddelandepost(oPayment, oInvoice, oPayment.BANK_SWIFTCode, True)
                                                        oFile.WriteLine(sLine)
                                                        'Betaling - Interna.MP: Kreditmelding
                                                        sLine = WritePlusgirot_Int_BeloppKreditMeddelandepost(oPayment, oInvoice, Left(sFreetext, 33), False)
                                                        oFile.WriteLine(sLine)
                                                    End If

                                                Else

                                                    '**************************************
                                                    '* Innenlandsbetalinger
                                                    bNoInvoices = False

                                                    ' A receiver record is written only when the
                                                    ' receiver account or the supplier number differs
                                                    ' from the previous invoice's, so consecutive
                                                    ' invoices to the same receiver share one. An empty
                                                    ' E_Account gives a name and address record. A
                                                    ' PlusGiro account gives no receiver record, because
                                                    ' its number goes into the amount record. Any other
                                                    ' account gives the bankgiro/account record.
                                                    If oPayment.E_Account <> sStartOfInvoiceRecord Or oInvoice.SupplierNo <> sStartOfFreetext Then
                                                        'Betaling - Innland: Navn
                                                        If EmptyString(oPayment.E_Account) Then
                                                            sLine = WritePlusgirotMottagarpostUtbetalning(oPayment, oInvoice)
                                                            oFile.WriteLine(sLine)
                                                        Else
                                                            If oPayment.E_AccountType <> BabelFiles.AccountType.SE_PlusGiro Then
                                                                'Betaling - Innland: Bankgiro / Kontoinnsetning
                                                                sLine = WritePlusgirotMottagarpostBankgiroOrKontoisettning(oPayment, oInvoice)
                                                                oFile.WriteLine(sLine)
                                                            End If

                                                        End If
                                                    End If
                                                    ' The markers are updated even when no receiver
                                                    ' record was written, and they carry over across
                                                    ' payments and batches within the call.
                                                    sStartOfInvoiceRecord = oPayment.E_Account
                                                    sStartOfFreetext = oInvoice.SupplierNo

                                                    'Betaling - Innland: Tekst osv
                                                    If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Or IsOCR(oPayment.PayCode) Then
                                                        '20.10.08
                                                        '10.11.2015  Added check of Bankkonto for payments to bankaccount.
                                                        'Dont write line 4 in invoice to bankaccount
                                                        sFreetext = ""
                                                    ElseIf Len(sFreetext) > 27 Then
                                                        Dim iCounter As Integer = 0
                                                        ' At most four message records are written when the
                                                        ' invoice has a SupplierNo, and five when it has
                                                        ' none. Any text left at the cap stays in sFreetext
                                                        ' and goes into the amount record's text field.
                                                        Do

                                                            iCounter = iCounter + 1

                                                            ' Bankgiro receivers get 35 characters per line (70
                                                            ' per record); others get 40 (80 per record).
                                                            ' Example: 100 characters to a PlusGiro receiver
                                                            ' give one record with 1–40 and 41–80, then one with
                                                            ' 81–100 and an empty second line. To a Bankgiro
                                                            ' receiver they give 1–35 and 36–70, then 71–100.
                                                            If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                ' 15.04.2011
                                                                ' Økte antall tegn for BG-utbetalinger til 2 * 35
                                                                sString1 = Left(sFreetext, 35)
                                                                If Len(sFreetext) > 35 Then
                                                                    sString2 = Mid(sFreetext, 36, 35) ' write line 2
                                                                Else
                                                                    sString2 = ""
                                                                End If
                                                                If Len(sFreetext) > 70 Then
                                                                    sFreetext = Mid(sFreetext, 71)
                                                                Else
                                                                    sFreetext = ""
                                                                End If
                                                            Else
                                                                sString1 = Left(sFreetext, 40)
                                                                If Len(sFreetext) > 40 Then
                                                                    sString2 = Mid(sFreetext, 41, 40) ' Write text_line2 (line 2)
                                                                Else
                                                                    sString2 = ""
                                                                End If
                                                                If Len(sFreetext) > 80 Then
                                                                    sFreetext = Mid(sFreetext, 81)
                                                                Else
                                                                    sFreetext = ""
                                                                End If
                                                            End If


                                                            'Betaling - Innland: Meddelande
                                                            sLine = WritePlusgirotMeddelande(oPayment, oInvoice, sString1, sString2)
                                                            oFile.WriteLine(sLine)

                                                            ' Leaving here with an empty sFreetext means the
                                                            ' amount record below gets blank text.
                                                            If Len(sFreetext) = 0 Then
                                                                Exit Do
                                                            End If

                                                            If Not EmptyString(oInvoice.SupplierNo) Then
                                                                If iCounter = 4 Then
                                                                    Exit Do
                                                                End If
                                                            Else
                                                                If iCounter = 5 Then
                                                                    Exit Do
                                                                End If
                                                            End If
                                                        Loop
                                                    End If

                                                    ' The amount record's text is the original message
                                                    ' if it was 27 characters or shorter, whatever the
                                                    ' message loop left, or blank.
                                                    If oInvoice.MON_InvoiceAmount >= 0 Then
                                                        'Betaling - Innland:  Beløbspost debet
                                                        sLine = WritePostgirotBeloppspostDebet(oBatch, oPayment, oInvoice, sFreetext)
                                                        oFile.WriteLine(sLine)
                                                    Else
                                                        ' Credits to PlusGiro or to an empty account use the
                                                        ' PlusGiro credit layout. Bankgiro, and every other
                                                        ' account type, use the Bankgiro credit layout.
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Or oPayment.E_Account = "" Then
                                                            'Betaling - Innland:  Beløbspost kredit Plusgirot
                                                            sLine = WritePostgirotBeloppspostKreditPlusgirot(oBatch, oPayment, oInvoice, sFreetext)
                                                            oFile.WriteLine(sLine)
                                                        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                            'Betaling - Innland:  Beløbspost kredit Bankgiro
                                                            sLine = WritePostgirotBeloppspostKreditBankgiro(oBatch, oPayment, oInvoice, sFreetext)
                                                            oFile.WriteLine(sLine)
                                                        Else
                                                            ' Kreditoren har kontonummer, men det er ikke angitt om det er PG eller BG.
                                                            ' Vi tipper på BG
                                                            sLine = WritePostgirotBeloppspostKreditBankgiro(oBatch, oPayment, oInvoice, sFreetext)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    End If
                                                End If

                                            End If '   If oInvoice.Exported = False Then
                                        Next oInvoice
                                        ' Flagging the payment after all its invoices means a
                                        ' later call over the same objects skips it at the
                                        ' Exported test above.
                                        oPayment.Exported = True
                                    End If '        If bExportoPayment Then
                                Next oPayment
                            End If ' bBatchContainsPayments
                        End If ' If oBatch.Payments.Count > 0 Then
                        ' NEW 19.08.2016 - head and tail rows, per branch set up
                        If nFileNoRecords > 0 Then
                            If bNoInvoices Then
                                sLine = WritePlusgirot_Int_Summapost(oBatch, sAdditionalNo, sStartOfPayRecord, sCurrentISOCurrencyCode)
                            Else
                                sLine = WritePlusgirotSummapost(oBatch, sAdditionalNo, sStartOfPayRecord, sCurrentISOCurrencyCode)
                            End If
                            oFile.WriteLine(sLine)
                        End If

                    Next oBatch
                End If ' if bfileContainsPayments
            Next oBabelFile

        Catch ex As Exception

            ' oPayment is the last payment the loop reached; it is Nothing if the failure came
            ' before any payment was visited.
            Throw New Payment.PaymentException("Function: WriteMiderel_SE_Plusgirot_Fakturabetalning" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' The stream is closed whether or not the export failed, so lines already written stay
            ' in the file.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when no exception escaped, because the Catch block always rethrows.
        WriteMiderel_SE_Plusgirot_Fakturabetalning = True

	End Function 'WriteMiderel_SE_Plusgirot_Fakturabetalning
	
	''' <summary>
	''' Builds the type 0 opening record: the enterprise or additional number in 5 characters,
	''' today's date as yyMMdd, and a one-character sequence, 13 characters before padding to 100. A
	''' file without batches yields just "0" padded. It also zeroes all three module totals.
	''' </summary>
	Function WritePlusGirotInledningspost(ByVal oBabelFile As BabelFile, ByVal sAdditionalNo As String, ByVal iFilenameInNo As Integer, _
	Optional ByVal oExternalUpdateConnection As DAL = Nothing, _
	Optional ByVal oExternalReadConnection As DAL = Nothing) As String
		Dim sString As String
		Dim iSequenceNo As Integer
		
		' These resets mean totals accumulate from the start of the output, whatever an earlier
		' call left behind.
		nFileSumAmount = 0
		nFileSumAmountFicka = 0
		nFileNoRecords = 0
		
		sString = "0"
		
		If oBabelFile.Batches.Count > 0 Then
			If EmptyString(sAdditionalNo) Then
				' Without sAdditionalNo, the first batch's I_EnterpriseNo is used; the Batches
				' collection is indexed from 1.
				sString = sString & PadRight(oBabelFile.Batches.Item(1).I_EnterpriseNo, 5, " ")
			Else
				sString = sString & PadRight(sAdditionalNo, 5, " ")
			End If
			
			' Uses today's date at write time, not the file's DATE_Production.
			sString = sString & Format(Date.Today, "yyMMdd")

            If Not IsThisVismaIntegrator() Then

                ' When IsThisVismaIntegrator is false, the sequence character is always "1".
                sString = sString & "1"

            Else
                ' For Vismaløsningen, må vi utvide noe slik:
                iSequenceNo = Galbemex_RetrieveProductionNumber(oExternalReadConnection, oBabelFile.Batches.Item(1).I_EnterpriseNo, oBabelFile.DATE_Production, oBabelFile.Visma_ProfileID, "PelnoVik_" & oBabelFile.Visma_SystemDatabase)

                ' The stored number for this enterprise and production date is raised by one and
                ' saved back, so each file made for the same key gets the next number. Only its
                ' last digit goes into the record: a stored 9 becomes 10, Str gives " 10", and the
                ' digit written is "0".
                iSequenceNo = iSequenceNo + 1

                sString = sString & Right(Str(iSequenceNo), 1)

                ' The new number is saved as soon as the opening record is built, so it stays used
                ' even if writing the rest of the file fails.
                Galbemex_SaveProductionNumber(oExternalUpdateConnection, oExternalReadConnection, oBabelFile.Batches.Item(1).I_EnterpriseNo, oBabelFile.DATE_Production, iSequenceNo, oBabelFile.Visma_ProfileID, "PelnoVik_" & oBabelFile.Visma_SystemDatabase, oBabelFile.Visma_User)
            End If

		End If
        ' Every writer in this module upper-cases its record, so lower-case names and references
        ' appear upper-cased in the file.
        sString = resource.PadLine(sString, 100, " ")
		
		WritePlusGirotInledningspost = UCase(sString)
		
	End Function
	
	''' <summary>
	''' Builds the domestic type 2 sender record. Its widths are 1+5+10+2+27+27+3+3+13+9, for 100
	''' characters. It holds the debit account, company name with zip and city (or blanks), the
	''' account currency, and the triggering payment's invoice currency. It does not change the
	''' record counter.
	''' </summary>
	Function WritePlusgirotAvsendarpost(ByVal oBabelFile As BabelFile, ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal sAdditionalNo As String, ByVal sI_Account As String, ByVal sAccountCurrency As String) As String
		Dim sString As String
		
		sString = "2"
		' A non-empty sAdditionalNo replaces the batch enterprise number, the same rule used by
		' the opening, international sender and both summary records.
		If EmptyString(sAdditionalNo) Then
			sString = sString & PadRight(oBatch.I_EnterpriseNo, 5, " ")
		Else
			sString = sString & PadRight(sAdditionalNo, 5, " ")
		End If
		' Dashes are removed and the number is left-padded to 10, so "1234-5" is written as
		' "12345" after five leading spaces.
		sString = sString & PadLeft(Replace(sI_Account, "-", ""), 10, " ")
		sString = sString & Space(2)
		
		If oBabelFile.Batches.Count > 0 Then
			'Extended with NAV
			If oBabelFile.VB_ProfileInUse Then
				' The second 27-character field joins the profile's zip and city with a single
				' space.
				sString = sString & PadRight(oBabelFile.VB_Profile.CompanyName, 27, " ") & PadRight(oBabelFile.VB_Profile.CompanyZip & " " & oBabelFile.VB_Profile.CompanyCity, 27, " ")
			Else
				If IsThisVismaIntegrator() Then
					sString = sString & PadRight(oBabelFile.Visma_FrmName, 27, " ")
					sString = sString & Space(27)
				Else
					sString = sString & Space(27)
					sString = sString & Space(27)
				End If
			End If
			' An empty account currency falls back to "SEK" here, so a payment whose profile
			' lookup found no account still gets a currency code.
			If EmptyString(sAccountCurrency) Then
				sString = sString & "SEK"
			Else
				sString = sString & PadRight(sAccountCurrency, 3, " ")
			End If
			sString = sString & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
			sString = sString & Space(13)
			sString = sString & Space(9)
		End If
		
		WritePlusgirotAvsendarpost = UCase(sString)
	End Function
	
	''' <summary>
	''' Builds the international type 1 sender record. Its widths are 1+5+10+2+27+27+15+1+1+1+10,
	''' for 100 characters. Unlike the domestic sender record, it increments the record counter.
	''' </summary>
	Function WritePlusgirot_Int_Avsendarpost(ByVal oBabelFile As BabelFile, ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal sCompanyNo As String, ByVal sAdditionalNo As String, ByVal sI_Account As String, ByVal sAccountCurrency As String) As String
		Dim sString As String
		
		nFileNoRecords = nFileNoRecords + 1
		
		sString = "1"
		If EmptyString(sAdditionalNo) Then
			sString = sString & PadRight(oBatch.I_EnterpriseNo, 5, " ")
		Else
			sString = sString & PadRight(sAdditionalNo, 5, " ")
		End If
		sString = sString & PadLeft(Replace(sI_Account, "-", ""), 10, " ")
		sString = sString & "  "
		
		If oBabelFile.Batches.Count > 0 Then
			'Extended with NAV
			If oBabelFile.VB_ProfileInUse Then
				sString = sString & PadRight(oBabelFile.VB_Profile.CompanyName, 27, " ")
				sString = sString & PadRight(oBabelFile.VB_Profile.CompanyAdr1, 27, " ")
				sString = sString & PadRight(oBabelFile.VB_Profile.CompanyCity, 15, " ")
			Else
				If IsThisVismaIntegrator() Then
					sString = sString & PadRight(oBabelFile.Visma_FrmName, 27, " ")
					sString = sString & Space(27)
				Else
					sString = sString & Space(27)
					sString = sString & Space(27)
				End If
				sString = sString & Space(15)
			End If
			' These three fixed code characters are written as they stand for every international
			' sender.
			sString = sString & "2"
			sString = sString & "2"
			sString = sString & "S"
			
			' The 10-character sender identity is the file's IDENT_Sender when
			' IsThisVismaIntegrator is true. Otherwise it is sCompanyNo, or the batch enterprise
			' number when sCompanyNo is empty.
			If IsThisVismaIntegrator() Then
				sString = sString & PadRight(oBabelFile.IDENT_Sender, 10, " ")
			Else
				If Not EmptyString(sCompanyNo) Then
					sString = sString & PadRight(sCompanyNo, 10, " ")
				Else
					sString = sString & PadRight(oBatch.I_EnterpriseNo, 10, " ")
				End If
			End If
		End If
		
		WritePlusgirot_Int_Avsendarpost = UCase(sString)
	End Function
	
	''' <summary>
	''' Builds the international type 2 receiver name record, 1+1+15+5+1+33+33+3+8 = 100 characters,
	''' and counts it. When E_Account is empty, "CHECK" in any case, or exactly "00000000019", the
	''' flag is "9" and the two 33-character fields hold name and first address line. Otherwise they
	''' hold account and name.
	''' </summary>
	Function WritePlusgirot_Int_MottagarNamnpost(ByVal oPayment As Payment, ByVal oInvoice As Invoice) As String
		Dim sString As String
		Dim bIsNameInE_Name As Boolean
		
		nFileNoRecords = nFileNoRecords + 1
		
		sString = "2"
		
		If EmptyString(oPayment.E_Account) Or UCase(oPayment.E_Account) = "CHECK" Or oPayment.E_Account = "00000000019" Then
			bIsNameInE_Name = True
			sString = sString & "9" 'Postboks
		Else
			bIsNameInE_Name = False
			sString = sString & "0"
		End If
		
		' When there is no SupplierNo, the 15-character reference falls back to the payment
		' number. Str puts a leading space before positive numbers, so payment 7 is written as "
		' 7".
		If Not EmptyString(oInvoice.SupplierNo) Then
			sString = sString & PadRight(oInvoice.SupplierNo, 15, " ")
		Else
			sString = sString & PadRight(Str(iPayNumber), 15, " ")
		End If
		
		sString = sString & Space(5)
		
		' Priority payments get code "2", all others "1".
		If oPayment.Priority = True Then
			sString = sString & "2" 'Express
		Else
			sString = sString & "1" 'Normal
		End If
		
		If bIsNameInE_Name Then
			sString = sString & PadRight(oPayment.E_Name, 33, " ")
			sString = sString & PadRight(Trim(oPayment.E_Adr1), 33, " ")
		Else
			sString = sString & PadRight(oPayment.E_Account, 33, " ")
			sString = sString & PadRight(oPayment.E_Name, 33, " ")
		End If
		
		sString = sString & Space(3)
		sString = sString & Space(8)
		
		WritePlusgirot_Int_MottagarNamnpost = UCase(sString)
		
	End Function
	
	''' <summary>
	''' Builds the international type 3 address record, 1+1+15+33+22+10+2+13+3 = 100 characters, and
	''' counts it. For flag 9 receivers it carries the receiver's address; for others it carries
	''' bank identification and bank address.
	''' </summary>
	Function WritePlusgirot_Int_MottagarAdresspost(ByVal oPayment As Payment, ByVal oInvoice As Invoice) As String
		Dim sString As String
		Dim bIsNameInE_Name As Boolean
		
		nFileNoRecords = nFileNoRecords + 1
		
		sString = "3"
		
		If EmptyString(oPayment.E_Account) Or UCase(oPayment.E_Account) = "CHECK" Or oPayment.E_Account = "00000000019" Then
			bIsNameInE_Name = True
			sString = sString & "9" 'Postboks
		Else
			sString = sString & "0"
		End If
		
		If Not EmptyString(oInvoice.SupplierNo) Then
			sString = sString & PadRight(oInvoice.SupplierNo, 15, " ")
		Else
			sString = sString & PadRight(Str(iPayNumber), 15, " ")
		End If
		
		If bIsNameInE_Name Then
			sString = sString & PadRight(Trim(oPayment.E_Adr2) & Trim(oPayment.E_Adr3), 33, " ")
		Else
			' For four countries the bank field is a prefixed branch number; for example, a US
			' bank with branch 123456789 gives "//FW123456789". Other countries use BANK_Name.
			Select Case oPayment.BANK_CountryCode
				Case "AU"
					sString = sString & PadRight("//AU" & oPayment.BANK_BranchNo, 33, " ")
				Case "CA"
					sString = sString & PadRight("//CC" & oPayment.BANK_BranchNo, 33, " ")
				Case "ZA"
					sString = sString & PadRight("//ZA" & oPayment.BANK_BranchNo, 33, " ")
				Case "US"
					sString = sString & PadRight("//FW" & oPayment.BANK_BranchNo, 33, " ")
				Case Else
					sString = sString & PadRight(oPayment.BANK_Name, 33, " ")
			End Select
		End If
		
		' City and zip are used only when both are present. Otherwise E_Adr2 fills the
		' 22-character field and the zip field stays blank.
		If bIsNameInE_Name Then
			If Not EmptyString(oPayment.E_City) And Not EmptyString(oPayment.E_Zip) Then
				sString = sString & PadRight(oPayment.E_City, 22, " ")
				sString = sString & PadRight(oPayment.E_Zip, 10, " ")
			Else
				sString = sString & PadRight(oPayment.E_Adr2, 22, " ")
				sString = sString & Space(10)
			End If
		Else
			' The bank address falls back in steps: Adr1 with Adr2, else Adr2 with Adr3, else Adr3
			' alone.
			If Not EmptyString(oPayment.BANK_Adr1) Then
				sString = sString & PadRight(oPayment.BANK_Adr1, 22, " ")
				sString = sString & PadRight(oPayment.BANK_Adr2, 10, " ")
			ElseIf Not EmptyString(oPayment.BANK_Adr2) Then 
				sString = sString & PadRight(oPayment.BANK_Adr2, 22, " ")
				sString = sString & PadRight(oPayment.BANK_Adr3, 10, " ")
			Else
				sString = sString & PadRight(oPayment.BANK_Adr3, 22, " ")
				sString = sString & Space(10)
			End If
		End If
		
		sString = sString & PadRight(oPayment.BANK_CountryCode, 2, " ")
		
		' The invoice's own reference wins; the payment's REF_Own is used only when the invoice
		' has none.
		If Not EmptyString(oInvoice.REF_Own) Then
			sString = sString & PadRight(oInvoice.REF_Own, 13, " ")
		Else
			sString = sString & PadRight(oPayment.REF_Own, 13, " ")
		End If
		
		
		sString = sString & Space(3)
		
		WritePlusgirot_Int_MottagarAdresspost = UCase(sString)
		
	End Function
	
	''' <summary>
	''' Builds an international type 5 record: flag, reference and a 33-character text. With
	''' bNoAmount it ends in 50 blanks and leaves the totals unchanged. Otherwise it adds the
	''' invoice amount and the local amount to the totals and fills the 50-character tail, whose
	''' widths 2+11+6+2+15+3+1+1+3+6 total 50 when DATE_Payment has eight characters.
	''' </summary>
	Function WritePlusgirot_Int_BeloppMeddelandepost(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sTxt As String, ByVal bNoAmount As Boolean) As String
		Dim sString As String
		Dim bIsNameInE_Name As Boolean
		
		nFileNoRecords = nFileNoRecords + 1
		
		sString = "5"
		
		If EmptyString(oPayment.E_Account) Or UCase(oPayment.E_Account) = "CHECK" Or oPayment.E_Account = "00000000019" Then
			sString = sString & "9"
		Else
			sString = sString & "0"
		End If
		
		If Not EmptyString(oInvoice.SupplierNo) Then
			sString = sString & PadRight(oInvoice.SupplierNo, 15, " ")
		Else
			sString = sString & PadRight(Str(iPayNumber), 15, " ")
		End If
		
		sString = sString & PadRight(sTxt, 33, " ")
		
		If bNoAmount Then
			sString = sString & Space(50)
		Else
			nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
			nFileSumAmountFicka = nFileSumAmountFicka + oInvoice.MON_LocalAmount
			
			sString = sString & Space(2) 'Ledig
			sString = sString & PadLeft(Str(oInvoice.MON_LocalAmount), 11, "0") '11 pos.
			' Mid from position 3 drops the first two characters, so an eight-character yyyyMMdd
			' date becomes yyMMdd.
			sString = sString & Mid(oPayment.DATE_Payment, 3)
			
			sString = sString & Space(2) 'Ledig
			' For JPY the amount is padded to 13 and "00" is appended, keeping the amount field at
			' 15 characters.
			If oPayment.MON_InvoiceCurrency = "JPY" Then
				sString = sString & PadLeft(Str(oInvoice.MON_InvoiceAmount), 13, "0") & "00" '15 pos.
			Else
				sString = sString & PadLeft(Str(oInvoice.MON_InvoiceAmount), 15, "0") '15 pos.
			End If
			
			sString = sString & oPayment.MON_InvoiceCurrency
			
			sString = sString & "1" 'Kod for belastning
			sString = sString & "2" 'Kod for betales av avs. bank
			
            'Extended with NAV
            If Not EmptyString(oInvoice.STATEBANK_Code) Then
                sString = sString & PadRight(oInvoice.STATEBANK_Code, 3, " ")
            Else
                sString = sString & "101"
            End If

			
			sString = sString & Space(6) 'Ledig

        End If

        WritePlusgirot_Int_BeloppMeddelandepost = UCase(sString)

	End Function
	
	''' <summary>
	''' Builds the domestic type 3 receiver record used when E_Account is empty,
	''' 1+1+5+10+5+33+27+13+5 = 100 characters. The code is 5 with a SupplierNo reference, or 7 with
	''' the payment number. It does not change the record counter.
	''' </summary>
	Function WritePlusgirotMottagarpostUtbetalning(ByVal oPayment As Payment, ByVal oInvoice As Invoice) As String
		Dim sString As String
		
		sString = "3"
		
		If Not EmptyString(oInvoice.SupplierNo) Then
			sString = sString & "5"
			sString = sString & Space(5)
			sString = sString & PadLeft(oInvoice.SupplierNo, 10, " ")
		Else
			sString = sString & "7"
			sString = sString & Space(5)
			sString = sString & PadLeft(Str(iPayNumber), 10, " ")
		End If
		
		sString = sString & PadRight(oPayment.E_Zip, 5, " ")
		sString = sString & PadRight(oPayment.E_Name, 33, " ")
		sString = sString & PadRight(oPayment.E_Adr1, 27, " ")
		sString = sString & PadRight(oPayment.E_City, 13, " ")
		sString = sString & Space(5)
		
		WritePlusgirotMottagarpostUtbetalning = UCase(sString)
		
	End Function
	
	''' <summary>
	''' Builds the domestic type 3 record with code 4, used for receivers whose account is not
	''' PlusGiro. The account is written without dashes, left-padded to 16; widths total 100. It is
	''' not counted.
	''' </summary>
	Function WritePlusgirotMottagarpostBankgiroOrKontoisettning(ByVal oPayment As Payment, ByVal oInvoice As Invoice) As String
		Dim sString As String
		
		sString = "3"
		sString = sString & "4"
		sString = sString & Space(5)
		
		If Not EmptyString(oInvoice.SupplierNo) Then
			sString = sString & PadLeft(oInvoice.SupplierNo, 10, " ")
		Else
			sString = sString & PadLeft(Str(iPayNumber), 10, " ")
		End If
		
		sString = sString & Space(5)
		sString = sString & PadRight(Trim(oPayment.E_Name), 33, " ")
		sString = sString & PadLeft(Replace(oPayment.E_Account, "-", ""), 16, " ")
		
		sString = sString & Space(29)
		
		WritePlusgirotMottagarpostBankgiroOrKontoisettning = UCase(sString)
		
	End Function
	
	''' <summary>
	''' Builds an international type 6 credit record, laid out like the type 5 record but with
	''' absolute amounts and both payment and value dates (2+11+6+6+2+15+3+1+3+1 = 50 characters in
	''' the tail). The totals still receive the signed, negative amounts, so credits reduce the net
	''' that the summary reports.
	''' </summary>
	Function WritePlusgirot_Int_BeloppKreditMeddelandepost(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sTxt As String, ByVal bNoAmount As Boolean) As String
		Dim sString As String
		Dim bIsNameInE_Name As Boolean
		
		nFileNoRecords = nFileNoRecords + 1
		
		sString = "6"
		
		If EmptyString(oPayment.E_Account) Or UCase(oPayment.E_Account) = "CHECK" Or oPayment.E_Account = "00000000019" Then
			sString = sString & "9"
		Else
			sString = sString & "0"
		End If
		
		If Not EmptyString(oInvoice.SupplierNo) Then
			sString = sString & PadRight(oInvoice.SupplierNo, 15, " ")
		Else
			sString = sString & PadRight(Str(iPayNumber), 15, " ")
		End If
		
		sString = sString & PadRight(sTxt, 33, " ")
		
		If bNoAmount Then
			sString = sString & Space(50)
		Else
			nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
			nFileSumAmountFicka = nFileSumAmountFicka + oInvoice.MON_LocalAmount
			
			sString = sString & Space(2) 'Ledig
			sString = sString & PadLeft(Str(Abs(oInvoice.MON_LocalAmount)), 11, "0") '11 pos.
			sString = sString & Mid(oPayment.DATE_Payment, 3)
			sString = sString & Mid(oPayment.DATE_Value, 3)
			
			sString = sString & Space(2) 'Ledig
			If oPayment.MON_InvoiceCurrency = "JPY" Then
				sString = sString & PadLeft(Str(Abs(oInvoice.MON_InvoiceAmount)), 13, "0") & "00" '15 pos.
			Else
				sString = sString & PadLeft(Str(Abs(oInvoice.MON_InvoiceAmount)), 15, "0") '15 pos.
			End If
			sString = sString & oPayment.MON_InvoiceCurrency
			
			sString = sString & "1" 'Prefiks, innenlands (2 = utland)
            'Extended with NAV
            If Not EmptyString(oInvoice.STATEBANK_Code) Then
                sString = sString & PadRight(oInvoice.STATEBANK_Code, 3, " ")
            Else
                sString = sString & "101"
            End If
			sString = sString & Space(1)
			
		End If
		
		WritePlusgirot_Int_BeloppKreditMeddelandepost = UCase(sString)
		
	End Function
	
	''' <summary>
	''' Builds a domestic type 4 message record with two 40-character text lines, 1+1+5+10+40+40+3 =
	''' 100 characters. Bankgiro lines of 35 characters are padded to 40. It adds nothing to the
	''' totals or the counter.
	''' </summary>
	Function WritePlusgirotMeddelande(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sText1 As String, ByVal sText2 As String) As String
		Dim sString As String
		
		sString = "4"
		If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
			sString = sString & "3" 'Plusgiro
		ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then 
			sString = sString & "4" 'Bankgiro
		ElseIf Not EmptyString(oInvoice.SupplierNo) Then 
			sString = sString & "5" 'Avtalsgiro
		Else
			sString = sString & "7"
		End If
		
		sString = sString & Space(5)
		
		If Not EmptyString(oInvoice.SupplierNo) Then
			sString = sString & PadLeft(oInvoice.SupplierNo, 10, " ")
		Else
			sString = sString & PadLeft(Str(iPayNumber), 10, " ")
		End If
		
		sString = sString & PadRight(sText1, 40, " ")
		sString = sString & PadRight(sText2, 40, " ")
		
		sString = sString & Space(3) 'Spes.koder, ikke i bruk
		
		WritePlusgirotMeddelande = UCase(sString)
	End Function
	
	''' <summary>
	''' Builds the domestic type 5 debit record, 100 characters in total. It adds the amount to the
	''' totals, increments the counter and sets sAmountCurrency, with SEK used when the invoice
	''' currency is empty.
	''' </summary>
	Function WritePostgirotBeloppspostDebet(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sTxt As String) As String
		Dim sString As String
		
		nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
		nFileNoRecords = nFileNoRecords + 1
		
		sString = "5"
		
		If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
			sString = sString & "3"
		ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then 
			sString = sString & "4"
		ElseIf Not EmptyString(oInvoice.SupplierNo) Then 
			sString = sString & "5"
		Else
			sString = sString & "7"
		End If
		
		sString = sString & "1"
		
		If EmptyString(oPayment.MON_InvoiceCurrency) Then
			sString = sString & "SEK"
			sAmountCurrency = "SEK"
		Else
			sString = sString & oPayment.MON_InvoiceCurrency
			sAmountCurrency = oPayment.MON_InvoiceCurrency
		End If
		
		If oPayment.Priority = True Then
			sString = sString & "J"
		Else
			sString = sString & " "
		End If
		
		' For PlusGiro receivers the trimmed account fills the 10-character reference, which is
		' why no receiver record precedes them.
		If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
			sString = sString & PadLeft(Trim(oPayment.E_Account), 10, " ")
		ElseIf Not EmptyString(oInvoice.SupplierNo) Then 
			sString = sString & PadLeft(oInvoice.SupplierNo, 10, " ")
		Else
			sString = sString & PadLeft(Str(iPayNumber), 10, " ")
		End If
		
		' A KID reference is used when IsOutgoingKIDPayment accepts the pay code and the invoice
		' has a Unique_Id. Otherwise the 27-character text field reserves 25 characters for
		' Bankgiro and 11 for bank accounts, filling the rest with blanks.
		If IsOutgoingKIDPayment(oPayment.PayCode) And Not EmptyString(oInvoice.Unique_Id) Then
			'Sending KID
			sString = sString & PadRight(oInvoice.Unique_Id, 27, " ")
		ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then 
			sString = sString & PadRight(sTxt, 25, " ") & Space(2)
		ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
			sString = sString & PadRight(sTxt, 11, " ") & Space(16)
		Else
			sString = sString & PadRight(sTxt, 27, " ")
		End If
		
		' Mid(..., 3, 6) keeps the six characters after the first two of DATE_Payment, the yyMMdd
		' part of an eight-digit date.
		sString = sString & PadLeft(Str(oInvoice.MON_InvoiceAmount), 11, "0")
		sString = sString & Mid(oPayment.DATE_Payment, 3, 6)
		
		sString = sString & PadRight(oInvoice.REF_Own, 30, " ")
		sString = sString & Space(8)
		
		sString = sString & Space(1)
		
		WritePostgirotBeloppspostDebet = UCase(sString)
		
	End Function
	
	''' <summary>
	''' Builds the domestic type 6 credit record for PlusGiro or empty-account receivers, 100
	''' characters in total. It adds the negative amount to the net total and counts the record, but
	''' writes the absolute value. It does not update sAmountCurrency.
	''' </summary>
	Function WritePostgirotBeloppspostKreditPlusgirot(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sTxt As String) As String
		Dim sString As String
		
		nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
		nFileNoRecords = nFileNoRecords + 1
		
		sString = "6"
		
		If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
			sString = sString & "3"
		Else
			If Not EmptyString(oInvoice.SupplierNo) Then
				sString = sString & "5"
			Else
				sString = sString & "7"
			End If
		End If
		
		sString = sString & " "
		
		If EmptyString(oPayment.MON_InvoiceCurrency) Then
			sString = sString & "SEK"
		Else
			sString = sString & oPayment.MON_InvoiceCurrency
		End If
		
		sString = sString & " "
		If Not EmptyString(oInvoice.SupplierNo) Then
			sString = sString & PadLeft(oInvoice.SupplierNo, 10, " ")
		Else
			sString = sString & PadLeft(Str(iPayNumber), 10, " ")
		End If
		sString = sString & PadRight(sTxt, 27, " ")
		
		sString = sString & PadLeft(Str(Abs(oInvoice.MON_InvoiceAmount)), 11, "0")
		sString = sString & Mid(oPayment.DATE_Payment, 3, 6)
		sString = sString & Mid(oPayment.DATE_Value, 3, 6)
		sString = sString & PadRight(oInvoice.REF_Own, 30, " ")
		sString = sString & Space(3)
		
		WritePostgirotBeloppspostKreditPlusgirot = UCase(sString)
		
	End Function
	
	''' <summary>
	''' Builds the type 6 credit record for Bankgiro and other account types, always with code 4.
	''' Totals and counter are updated as for the PlusGiro credit.
	''' </summary>
	Function WritePostgirotBeloppspostKreditBankgiro(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sTxt As String) As String
		Dim sString As String
		
		nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
		nFileNoRecords = nFileNoRecords + 1
		
		sString = "6"
		sString = sString & "4" 'Bankgiro
		sString = sString & " "
		
		If EmptyString(oPayment.MON_InvoiceCurrency) Then
			sString = sString & "SEK"
		Else
			sString = sString & oPayment.MON_InvoiceCurrency
		End If
		sString = sString & " "
		
		If Not EmptyString(oInvoice.SupplierNo) Then
			sString = sString & PadLeft(oInvoice.SupplierNo, 10, " ")
		Else
			sString = sString & PadLeft(Str(iPayNumber), 10, " ")
		End If
		
		sString = sString & PadRight(sTxt, 27, " ")
		
		sString = sString & PadLeft(Str(Abs(oInvoice.MON_InvoiceAmount)), 11, "0")
		sString = sString & Mid(oPayment.DATE_Payment, 3, 6)
		sString = sString & Mid(oPayment.DATE_Value, 3, 6)
		sString = sString & PadRight(oInvoice.REF_Own, 30, " ")
		sString = sString & Space(3)
		
		WritePostgirotBeloppspostKreditBankgiro = UCase(sString)
		
	End Function
	
	''' <summary>
	''' Builds the domestic type 7 summary, 100 characters in total, then clears the totals and
	''' counter. The absolute value drops the sign: debits of 1000 and 500 with a credit of -200
	''' give 1300, and a net of -300 would also be written as 300.
	''' </summary>
	Function WritePlusgirotSummapost(ByVal oBatch As Batch, ByVal sAdditionalNo As String, ByVal sI_Account As String, ByVal sAccountCurrency As String) As String
		Dim sString As String
		Dim sTmpString As String
		
		sTmpString = "7"
		If EmptyString(sAdditionalNo) Then
			sTmpString = sTmpString & PadRight(oBatch.I_EnterpriseNo, 5, " ")
		Else
			sTmpString = sTmpString & PadRight(sAdditionalNo, 5, " ")
        End If
        sTmpString = sTmpString & PadLeft(Replace(sI_Account, "-", ""), 10, " ")

		sTmpString = sTmpString & "  " 'blank
		
		sTmpString = sTmpString & PadLeft(Str(Abs(nFileSumAmount)), 13, "0")
		
		sTmpString = sTmpString & Space(32)
		
		If EmptyString(sAccountCurrency) Then
			sTmpString = sTmpString & "SEK"
		Else
			sTmpString = sTmpString & PadRight(sAccountCurrency, 3, " ")
		End If
		
		' This is the last debit's currency, which may come from an earlier batch or an earlier
		' call.
		sTmpString = sTmpString & PadRight(sAmountCurrency, 3, " ")
		
		sTmpString = sTmpString & Space(31)
		
		sString = UCase(sTmpString)
		
		nFileNoRecords = 0
		nFileSumAmount = 0
		nFileSumAmountFicka = 0
		
		WritePlusgirotSummapost = sString
		
	End Function
	
	''' <summary>
	''' Builds the international type 7 summary, 100 characters in total, with separate sign
	''' characters after the local total and the invoice total. A local total of -250 gives 250
	''' padded with zeros to 12, followed by "-". LTrim removes the space Str puts before positive
	''' numbers.
	''' </summary>
	Function WritePlusgirot_Int_Summapost(ByVal oBatch As Batch, ByVal sAdditionalNo As String, ByVal sI_Account As String, ByVal sAccountCurrency As String) As String
		Dim sString As String
		Dim sTmpString As String
		
		sTmpString = "7"
		If EmptyString(sAdditionalNo) Then
			sTmpString = sTmpString & PadRight(oBatch.I_EnterpriseNo, 5, " ")
        Else
            sTmpString = sTmpString & PadRight(sAdditionalNo, 5, " ")
        End If
        sTmpString = sTmpString & PadLeft(Replace(sI_Account, "-", ""), 10, " ")

		sTmpString = sTmpString & "  " 'blank
		
		sTmpString = sTmpString & "S" 'Sign
		
		sTmpString = sTmpString & " " 'blank
		
		sTmpString = sTmpString & PadLeft(LTrim(Str(Abs(nFileSumAmountFicka))), 12, "0") '12 pos.
		If nFileSumAmountFicka < 0 Then
			sTmpString = sTmpString & "-"
		Else
			sTmpString = sTmpString & "+"
		End If
		
		sTmpString = sTmpString & Space(2)
		
		sTmpString = sTmpString & PadLeft(LTrim(Str(Abs(nFileSumAmount))), 16, "0") '16 pos.
		If nFileSumAmount < 0 Then
			sTmpString = sTmpString & "-"
		Else
			sTmpString = sTmpString & "+"
		End If

        sTmpString = sTmpString & Space(27)
		
		sTmpString = sTmpString & " " 'blank
		
		' The count covers every international record since the last reset. Example: one payment
		' with one invoice, a SWIFT code and a message of 33 characters or fewer gives sender,
		' name, address, SWIFT and amount records, which is 5.
		sTmpString = sTmpString & PadLeft(LTrim(Str(nFileNoRecords)), 7, "0") '7 pos.
		sTmpString = sTmpString & "2" 'Postbetalinger
		
		sTmpString = sTmpString & Space(12)
		
		sString = UCase(sTmpString)
		
		nFileNoRecords = 0
		nFileSumAmount = 0
		nFileSumAmountFicka = 0
		
		WritePlusgirot_Int_Summapost = sString
	End Function
	''' <summary>
	''' Reads the stored production number. It selects the PROD# rows for the given profile and
	''' takes the first one whose BB_ID carries this enterprise number and date in its second and
	''' third '#'-separated parts, the key shape Galbemex_SaveProductionNumber writes. It returns 0
	''' when the query fails, returns no rows, or no row matches.
	''' </summary>
	Private Function Galbemex_RetrieveProductionNumber(ByVal oExternalReadConnection As DAL, ByVal sI_EnterpriseNo As String, ByVal sDate As String, ByVal iFilenameInNo As Integer, ByVal sBBDatabase As String) As Integer
        ' find current productionnumber from a table
        Dim sSQL As String

        Dim sErrString As String = "Find sequence from database for " & sI_EnterpriseNo & "/" & sDate

        sSQL = "SELECT BB_ID,Value FROM " & sBBDatabase & ".dbo.bbParameter WHERE SubString(BB_ID,1,5) = 'PROD#' AND ProfileID =" & Str(iFilenameInNo)
        sErrString = "Select productionnumber"

        oExternalReadConnection.SQL = sSQL
        If oExternalReadConnection.Reader_Execute(-1) Then
            If oExternalReadConnection.Reader_HasRows Then
                Galbemex_RetrieveProductionNumber = 0
                Do While oExternalReadConnection.Reader_ReadRecord
                    ' Check enterprisenumber and date
                    If xDelim(oExternalReadConnection.Reader_GetString("BB_Id"), "#", 2) = sI_EnterpriseNo And xDelim(oExternalReadConnection.Reader_GetString("BB_Id"), "#", 3) = sDate Then
                        ' CInt converts the stored text value, so a non-numeric Value raises an
                        ' error here.
                        Galbemex_RetrieveProductionNumber = CInt(oExternalReadConnection.Reader_GetString("Value"))
                        Exit Do
                    End If
                Loop
            Else
                ' nothing found, return 0
                Galbemex_RetrieveProductionNumber = 0
            End If

        Else
            ' nothing found, return 0
            Galbemex_RetrieveProductionNumber = 0

        End If

	End Function
	
    ''' <summary>
    ''' Stores the production number. It first computes the next ParameterId as the current maximum
    ''' plus one (1 when the query fails or returns no rows), then updates the row keyed
    ''' 'PROD#enterprise#date#'. If no row was updated, it deletes PROD# rows with an ID below that
    ''' next ID, which covers all existing PROD# rows of any profile, and inserts one new row.
    ''' </summary>
    Private Sub Galbemex_SaveProductionNumber(oExternalUpdateConnection As DAL, oExternalReadConnection As DAL, ByVal sI_EnterpriseNo As String, sDate As String, ByVal iSequenceNo As Integer, ByVal iFilenameInNo As Integer, ByVal sBBDatabase As String, ByVal sUser As String)
        ' Save productionnumber in a sequential table
        Dim sSQL As String
        Dim iNextID As Long

        Dim sErrString As String
        sSQL = "SELECT MAX(ParameterId) AS MaxID FROM " & sBBDatabase & ".dbo.bbParameter"
        sErrString = "Select MaxID"

        oExternalReadConnection.SQL = sSQL
        If oExternalReadConnection.Reader_Execute(-1) Then
            If oExternalReadConnection.Reader_HasRows Then
                oExternalReadConnection.Reader_ReadRecord()
                iNextID = Val(oExternalReadConnection.Reader_GetString("MaxID")) + 1
            Else
                iNextID = 1
            End If
        Else
            iNextID = 1
        End If

        ' 1. UPDATE
        sErrString = "UPDATE " & sBBDatabase & ".dbo.bbParameter "
        ' ChDt is written as yyyymmdd with CONVERT style 112, and ChTm as HHmm from the first five
        ' characters of style 114 with the colon removed. Single quotes in text values are doubled
        ' so they stay inside the SQL literals.
        sSQL = "UPDATE " & sBBDatabase & ".dbo.bbParameter SET Value = '" & LTrim(Str(iSequenceNo)) & "', ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & Replace(sUser, "'", "''") & _
            "' WHERE BB_ID = 'PROD#" & Replace(Trim(sI_EnterpriseNo), "'", "''") & "#" & Replace(Trim(sDate), "'", "''") & "#'"

        oExternalUpdateConnection.SQL = sSQL

		oExternalUpdateConnection.ExecuteNonQuery()

        If oExternalUpdateConnection.RecordsAffected = 0 Then
            ' do not exist an update the db, must insert a record
            ' First remove older production numbers
            sErrString = "DELETE FROM " & sBBDatabase & ".dbo.bbParameter "
            sSQL = "DELETE FROM " & sBBDatabase & ".dbo.bbParameter WHERE ParameterId < " & iNextID.ToString & " AND SubString(BB_ID,1,5) = 'PROD#'"
            oExternalUpdateConnection.SQL = sSQL
            oExternalUpdateConnection.ExecuteNonQuery()

            ' 2. INSERT
            sErrString = "INSERT INTO " & sBBDatabase & ".dbo.bbParameter "
            sSQL = "INSERT INTO " & sBBDatabase & ".dbo.bbParameter (ParameterID, BB_ID, LRS_ID, Value, ProfileID, AllowedValues, ParameterType, DataType, ChDt, ChTm, ChUsr) "
            ' The fixed column values in this insert are written as they stand; ProfileID comes
            ' from iFilenameInNo.
            sSQL = sSQL & "VALUES (" & CStr(iNextID) & ", 'PROD#" & Replace(Trim(sI_EnterpriseNo), "'", "''") & "#" & Replace(Trim(sDate), "'", "''") & "#', 36363,'" & LTrim(Str(iSequenceNo)) & "'," & Str(iFilenameInNo) & ", '', 3, 1"
            sSQL = sSQL & ", CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"
            oExternalUpdateConnection.SQL = sSQL
            oExternalUpdateConnection.ExecuteNonQuery()
            ' Anything other than exactly one inserted row raises an error whose source includes
            ' the SQL text.
            If Not oExternalUpdateConnection.RecordsAffected = 1 Then
                Err.Raise(Err.Number, "Galbemex_SaveProductionNumber" & vbCrLf & "SQL : " & sSQL, sErrString & vbCrLf & Err.Description)
            End If
        End If

    End Sub

End Module

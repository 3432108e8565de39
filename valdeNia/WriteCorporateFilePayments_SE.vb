Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math

''' <summary>
''' Module fields live as long as the process, so values left by one call stay visible to the next
''' until a header writer or the main function resets them.
''' </summary>
Module WriteCorporateFilePayments_SE
	
	''' <summary>
	''' Running sum of MON_InvoiceAmount for the open section: zeroed by both header writers,
	''' increased by both PI00 writers and by WritePayment_DR00 (DR01 adds nothing), and printed by
	''' the MT00 and MT01 trailers.
	''' </summary>
	Dim nFileSumAmount As Double
	''' <summary>
	''' Number of payments in the open section; the main loop also treats a value above zero as the
	''' sign that a section is open and needs a trailer before the next header or at the end.
	''' </summary>
	Dim iPayNumber As Integer
	Dim sAmountCurrency As String
	''' <summary>
	''' Payment type code chosen by the last PI00 or DR00 writer ("00", "02", "05", "06", "08" or
	''' "09" for domestic PI00, "03" for international PI00 and for every DR00); the main loop reads
	''' it right after the payment record to decide which BE, IB, CNKR/CNDB and BM99 records follow.
	''' </summary>
	Dim sBetalningsTyp As String
	''' <summary>
	''' Stage marker that every function overwrites on entry, so after an exception it holds the
	''' code of the last step reached.
	''' </summary>
	Dim sLocalErrorCode As String
	
	''' <summary>
	''' Returns True once every matching payment has been written and the last section closed; any
	''' exception is rethrown as a PaymentException carrying the function name, the payment being
	''' handled and the output file name. Each payment and invoice it writes is flagged Exported, so
	''' a second call with the same data finds nothing new to write.
	''' </summary>
	Function WriteCorporateFilePayments(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal iFilenameInNo As Integer, ByVal sCompanyNo As String, ByVal sAdditionalNo As String, ByVal sClientNo As String) As Boolean
		
		Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
		Dim oFile As Scripting.TextStream
		Dim sLine As String
		
        Dim bExportoBabelFile, bx As Boolean
		
		Dim oBabelFile As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim oClient As Client
		Dim oaccount As Account
		Dim oInvoice As Invoice
		Dim oFreeText As Freetext
        Dim sCurrency As String
        Dim bExportoBatch, bExportoPayment, bDeductMerchantFee As Boolean
		Dim sTmp As String
		Dim iCounter As Double
		Dim sAdd1 As String
        Dim sAdd2 As String
        Dim nMon_InvoiceAmount, nMON_ChargeAmount As Double
        Dim bFoundClient As Boolean
        Dim sFreetext, sMsg1, sMsg2 As String
        Dim sInvoiceCurrency, sTransferCurrency As String

        Dim bFileHasNegativeAmounts As Boolean
        ' Status code of the payment that opened the current section; it is only read when
        ' iPayNumber is above zero, which can only happen after a header has set it.
        Dim sSectionStatus As String = ""
		
		Try
			
			sLocalErrorCode = "100"
			
			' Opened for appending, and created if it does not exist, so anything already in the
			' file stays and this call's sections are added after it.
			oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
			
			' sAdd1 and sCurrency start as sentinels that no real account or pay type is expected
			' to equal, so the first exported payment fails the "same section" test and opens a
			' header.
			sAdd1 = "---------------------------"
			sAdd2 = "----------------------------"
            Dim sAdd3 As String = "--------------------------------"
			sCurrency = "-"
			' Needed because iPayNumber is a module field: a count left from an earlier call would
			' otherwise make the first new payment write a trailer before any header.
			iPayNumber = 0
			'-------------------------------------
            For Each oBabelFile In oBabelFiles
                bExportoBabelFile = False
                sLocalErrorCode = "110"

                ' Whole files with nothing to export under these qualifiers are skipped before
                ' their batches are visited.
                If oBabelFile.BabelfileContainsPaymentsAccordingToQualifiers(iFilenameInNo, iFormat_ID, bMultiFiles, sClientNo, True, sOwnRef) Then
                    ' has payment(s)/invoice(s) to be exported
                    bExportoBabelFile = True
                End If

                If bExportoBabelFile Then
                    bFileHasNegativeAmounts = oBabelFile.FileFromBank

                    For Each oBatch In oBabelFile.Batches
                        ' Empty batches are skipped before the batch-level qualifier test.
                        If oBatch.Payments.Count > 0 Then
                            sLocalErrorCode = "120"

                            bExportoBatch = False
                            If oBatch.BatchContainsPaymentsAccordingToQualifiers(iFormat_ID, bMultiFiles, sClientNo, 0, True, sOwnRef) Then
                                bExportoBatch = True
                            End If

                            If bExportoBatch Then

                                For Each oPayment In oBatch.Payments

                                    bExportoPayment = False

                                    ' A payment is written only if it belongs to this format and
                                    ' is not yet exported; with bMultiFiles False that is enough,
                                    ' otherwise its I_Account must equal sI_Account (or sI_Account
                                    ' is empty) and its REF_Own must equal sOwnRef.
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If Not oPayment.Exported Then
                                            If bMultiFiles = False Then
                                                bExportoPayment = True
                                            Else

                                                ' NB!! Hvorfor skal vi også ta med sOwnRef siden bmultifiles er satt?
                                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                                    If oPayment.REF_Own = sOwnRef Then
                                                        bExportoPayment = True
                                                    End If
                                                End If
                                            End If

                                            If bExportoPayment Then
                                                ' A new section starts when the debit account, the
                                                ' pay type (compared with "I" or "D" stored in
                                                ' sCurrency after the previous payment), the invoice
                                                ' currency or the transfer currency differs from the
                                                ' previous payment; for example two domestic SEK
                                                ' payments from one account share a header, and a
                                                ' third in EUR from the same account closes that
                                                ' section and opens another.
                                                sLocalErrorCode = "130"

                                                ' sjekke om vi har ny klient (kontonr, paytype, currency)
                                                If oPayment.I_Account <> sAdd1 Or oPayment.PayType <> sCurrency Or oPayment.MON_InvoiceCurrency <> sInvoiceCurrency Or oPayment.MON_TransferCurrency <> sTransferCurrency Then

                                                    ' Without a profile the currency falls back to SEK
                                                    ' when MON_TransferCurrency is empty; with a profile
                                                    ' it comes from the first account of this format's
                                                    ' clients whose Account, or trimmed
                                                    ' ConvertedAccount, equals the payment's I_Account.
                                                    If Not oPayment.VB_ProfileInUse Then
                                                        If EmptyString(oPayment.MON_TransferCurrency) Then
                                                            sTmp = "SEK"
                                                        Else
                                                            sTmp = oPayment.MON_TransferCurrency
                                                        End If
                                                    Else
                                                        ' must find Clientdefaults 
                                                        For Each oClient In oPayment.VB_Profile.FileSetups(iFormat_ID).Clients
                                                            For Each oaccount In oClient.Accounts
                                                                If oaccount.Account = oPayment.I_Account Or Trim$(oaccount.ConvertedAccount) = oPayment.I_Account Then
                                                                    sTmp = oaccount.CurrencyCode
                                                                    bFoundClient = True
                                                                    Exit For
                                                                End If
                                                            Next oaccount
                                                            ' The flag set in the inner loop lets the outer
                                                            ' client loop stop as soon as an account matches.
                                                            If bFoundClient Then
                                                                Exit For
                                                            End If
                                                        Next oClient
                                                    End If

                                                    ' Stored so the next payment can be compared against
                                                    ' them in the section test above.
                                                    sInvoiceCurrency = oPayment.MON_InvoiceCurrency
                                                    sTransferCurrency = oPayment.MON_TransferCurrency

                                                    ' The previous section is closed before the new
                                                    ' header is written, because the header writers set
                                                    ' iPayNumber and nFileSumAmount back to zero. The
                                                    ' trailer type follows the status code of the
                                                    ' payment that opened the previous section.
                                                    If iPayNumber > 0 Then
                                                        ' Må legge til avslutningspost
                                                        If sSectionStatus = "00" Then
                                                            sLine = WriteAvslutningspost_MT00()
                                                            ' skriv til fil:
                                                            oFile.WriteLine(sLine)
                                                        Else
                                                            sLine = WriteAvslutningspost_MT01()
                                                            ' skriv til fil:
                                                            oFile.WriteLine(sLine)
                                                        End If


                                                    End If

                                                    sSectionStatus = oPayment.StatusCode

                                                    ' MH01 is used when IsIBANNumber reports the debit
                                                    ' account as an IBAN or the status code is "02";
                                                    ' otherwise MH00. Both header writers zero the count
                                                    ' and sum, which is why the old trailer has to be
                                                    ' written first.
                                                    If IsIBANNumber(oPayment.I_Account, False, True, "") Or oPayment.StatusCode = "02" Then
                                                        ' IBAN account or StatusCode "02"
                                                        sLine = WriteInnledningspost2_MH01(oBatch, oPayment, sCompanyNo)
                                                        ' skriv til fil:
                                                        oFile.WriteLine(sLine)
                                                    Else
                                                        sLine = WriteInnledningspost1_MH00(oBatch, oPayment, sCompanyNo)
                                                        ' skriv til fil:
                                                        oFile.WriteLine(sLine)

                                                    End If

                                                End If


                                                ' bx is True when at least one invoice has a
                                                ' negative amount; together with invoice count and
                                                ' account checks it switches invoices from BM99
                                                ' message records to CNKR/CNDB records and moves the
                                                ' IB records.
                                                bx = False
                                                For Each oInvoice In oPayment.Invoices
                                                    If oInvoice.MON_InvoiceAmount < 0 Then
                                                        bx = True
                                                        Exit For
                                                    End If
                                                Next oInvoice

                                                ' Counted after any header has zeroed the counter,
                                                ' so the first payment of a section is number 1;
                                                ' three payments in a section print 0000003 in the
                                                ' trailer.
                                                iPayNumber = iPayNumber + 1


                                                ' International payments write PI00 for status "00",
                                                ' otherwise DR00 followed by DR01, then BA00, BE00,
                                                ' BE01 and BE03 in that order; BE01 must come before
                                                ' any IB01 because it may fill BANK_CountryCode,
                                                ' which IB01 uses to pick the branch prefix.
                                                If oPayment.PayType = "I" Then
                                                    ' INTERNATIONAL EXPORT
                                                    sLocalErrorCode = "140"
                                                    If oPayment.StatusCode = "00" Then
                                                        sLine = WriteIntBetalning_PI00(oPayment)
                                                        oFile.WriteLine(sLine)
                                                    Else
                                                        ' Add new record for reversed payments:
                                                        sLine = WritePayment_DR00(oPayment)
                                                        oFile.WriteLine(sLine)

                                                        ' Add DR01:
                                                        sLine = WriteExchange_DR01(oPayment)
                                                        oFile.WriteLine(sLine)
                                                    End If

                                                    ' BA00 reads Invoices(1), so the payment is expected
                                                    ' to have at least one invoice.
                                                    sLine = WriteDomIntAvsandarnoteringar_BA00(oPayment)
                                                    oFile.WriteLine(sLine)
                                                    sLine = WriteIntMottagarKonto_BE00(oPayment)
                                                    oFile.WriteLine(sLine)
                                                    sLine = WriteIntMottagarNamn_BE01(oPayment)
                                                    oFile.WriteLine(sLine)

                                                    sLine = WriteDomIntMottagarGatuadress_BE03(oPayment) 

                                                    oFile.WriteLine(sLine)

                                                    ' With a credit invoice, fewer than five invoices
                                                    ' and a receiver account, the bank records IB01 to
                                                    ' IB03 go right after the receiver address;
                                                    ' otherwise, for type "03" with a receiver account,
                                                    ' they are written after the invoice records further
                                                    ' down.
                                                    If bx And oPayment.Invoices.Count < 5 And Not EmptyString(oPayment.E_Account) Then

                                                        sLine = WriteIntMottagerBank_IB01(oPayment)
                                                        oFile.WriteLine(sLine)
                                                        sLine = WriteIntMottagerBankOrt_IB02(oPayment)
                                                        oFile.WriteLine(sLine)
                                                        sLine = WriteIntMottagerBankAdress_IB03(oPayment)
                                                        oFile.WriteLine(sLine)
                                                    End If

                                                    ' Remembered for the section test of the next
                                                    ' payment; "I" here and "D" in the domestic branch
                                                    ' are compared against the next payment's PayType.
                                                    sAdd1 = oPayment.I_Account
                                                    sCurrency = "I"
                                                Else
                                                    ' DOMESTIC EXPORT
                                                    ' ---------------------------------------------------------------------------

                                                    sLocalErrorCode = "150"

                                                    ' WriteDomBetalning_PI00 sets sBetalningsTyp from
                                                    ' the receiver account type; WritePayment_DR00 sets
                                                    ' it to "03", so a domestic reversed payment later
                                                    ' gets BE01 but no BE02 or BE03, and its invoices go
                                                    ' through the BM99 path.
                                                    If oPayment.StatusCode = "00" Then
                                                        sLine = WriteDomBetalning_PI00(oPayment)
                                                        ' skriv til fil:
                                                        oFile.WriteLine(sLine)
                                                    Else
                                                        ' Add new record for reversed payments:
                                                        sLine = WritePayment_DR00(oPayment)
                                                        oFile.WriteLine(sLine)
                                                    End If


                                                    ' for å gruppere på betalingsmottaker:
                                                    sAdd1 = oPayment.I_Account
                                                    sCurrency = "D"

                                                    ' Receiver records depend on the type just set: "00"
                                                    ' and "05" get no name record, every other type gets
                                                    ' BE01, and "02" (no receiver account) also gets
                                                    ' BE02 and BE03, e.g. a payment with empty E_Account
                                                    ' writes BA00, BE01, BE02, BE03.
                                                    sLine = WriteDomIntAvsandarnoteringar_BA00(oPayment)
                                                    ' skriv til fil:
                                                    oFile.WriteLine(sLine)
                                                    ' domestic only:
                                                    If sBetalningsTyp <> "00" And sBetalningsTyp <> "05" Then
                                                        sLine = WriteDomMottagarNamn_BE01(oPayment)
                                                        ' skriv til fil:
                                                        oFile.WriteLine(sLine)

                                                    End If

                                                    If sBetalningsTyp = "02" Then
                                                        sLine = WriteDomMottagarOrt_BE02(oPayment)
                                                        ' skriv til fil:
                                                        oFile.WriteLine(sLine)

                                                        sLine = WriteDomIntMottagarGatuadress_BE03(oPayment)
                                                        oFile.WriteLine(sLine)

                                                    End If


                                                End If


                                                ' Invoices already exported write nothing, but each
                                                ' one is still marked Exported at the end of its
                                                ' iteration.
                                                For Each oInvoice In oPayment.Invoices
                                                    sLocalErrorCode = "160"
                                                    If Not oInvoice.Exported Then

                                                        'First run through the freetext
                                                        ' ------------------------------
                                                        sFreetext = ""
                                                        ' Free-text lines are trimmed and joined with no
                                                        ' separator, so two lines "ABC " and " DEF" become
                                                        ' "ABCDEF".
                                                        For Each oFreeText In oInvoice.Freetexts
                                                            sFreetext = sFreetext & Trim$(oFreeText.Text)
                                                        Next oFreeText
                                                        If oPayment.PayType = "I" Then
                                                            bDeductMerchantFee = True
                                                            ' 140 characters fit exactly into the two BM99
                                                            ' records written below: the first takes characters
                                                            ' 1-70 and the second 71-140.
                                                            sFreetext = Left(sFreetext, 140)
                                                            ' Same condition as the one that placed IB01 to IB03
                                                            ' early, so those payments report each invoice as
                                                            ' one CNKR or CNDB record instead of message text.
                                                            If bx And oPayment.Invoices.Count < 5 And Not EmptyString(oPayment.E_Account) Then
                                                                sLocalErrorCode = "170"
                                                                sLine = WriteDomRedovisning_CNKR_CNDB(oInvoice)
                                                                oFile.WriteLine(sLine)
                                                            Else
                                                                sLocalErrorCode = "180"
                                                                ' FIX: 5068 // Check for each part of the invoicetext
                                                                If Len(Trim(oInvoice.Unique_Id)) > 0 Then
                                                                    sMsg1 = oInvoice.Unique_Id
                                                                    sMsg2 = ""
                                                                    sFreetext = ""
                                                                ElseIf Len(Trim(oInvoice.InvoiceNo)) > 0 Then
                                                                    sMsg1 = oInvoice.InvoiceNo
                                                                    sMsg2 = ""
                                                                    sFreetext = ""
                                                                Else
                                                                    ' Ta bort felles del lenger ned
                                                                    sMsg1 = Left(sFreetext, 35)
                                                                    sMsg2 = Mid(sFreetext, 36, 35)
                                                                    sFreetext = Mid(sFreetext, 71)
                                                                End If
                                                                sLine = WriteDomIntMeddelande_BM99(sMsg1, sMsg2)
                                                                oFile.WriteLine(sLine)

                                                                ' sFreetext may be filled when Invoice/Freetexts without unique_id, invoicenumber
                                                                If Len(sFreetext) > 0 Then
                                                                    sMsg1 = Left(sFreetext, 35)
                                                                    sMsg2 = Mid(sFreetext, 36, 35)
                                                                    sLine = WriteDomIntMeddelande_BM99(sMsg1, sMsg2)
                                                                    oFile.WriteLine(sLine)
                                                                End If
                                                            End If
                                                        Else
                                                            bDeductMerchantFee = False
                                                            ' Domestic payment
                                                            sFreetext = Left(sFreetext, 350)
                                                            ' Domestic credit records are used only for types
                                                            ' "00" and "05" with a credit invoice and fewer than
                                                            ' 300 invoices; other cases fall through to message
                                                            ' records.
                                                            If (sBetalningsTyp = "00" Or sBetalningsTyp = "05") And bx And oPayment.Invoices.Count < 300 Then
                                                                sLocalErrorCode = "190"
                                                                sLine = WriteDomRedovisning_CNKR_CNDB(oInvoice)
                                                                oFile.WriteLine(sLine)
                                                            Else
                                                                sLocalErrorCode = "195"
                                                                ' FIX: 5068 // Check for each part of the invoicetext
                                                                If Len(Trim(oInvoice.Unique_Id)) > 0 Then
                                                                    sMsg1 = oInvoice.Unique_Id
                                                                    sMsg2 = ""
                                                                    sFreetext = ""
                                                                ElseIf Len(Trim(oInvoice.InvoiceNo)) > 0 Then
                                                                    sMsg1 = oInvoice.InvoiceNo
                                                                    sMsg2 = ""
                                                                    sFreetext = ""
                                                                Else
                                                                    ' Ta bort felles del lenger ned
                                                                    sMsg1 = Left(sFreetext, 35)
                                                                    sMsg2 = Mid(sFreetext, 36, 35)
                                                                    sFreetext = Mid(sFreetext, 71)
                                                                End If
                                                                ' New code 20.03.08
                                                                ' In case of betalningstyp "09", do NOT write texts etc.
                                                                If sBetalningsTyp = "09" Then
                                                                    sMsg1 = ""
                                                                    sMsg2 = ""
                                                                    sFreetext = ""
                                                                End If

                                                                iCounter = 0
                                                                ' Writes 70 characters per BM99 and stops when the
                                                                ' next slice is empty; for example 200 characters
                                                                ' give three records holding 1-70, 71-140 and
                                                                ' 141-200.
                                                                Do While Len(sMsg1) > 0
                                                                    sLine = WriteDomIntMeddelande_BM99(sMsg1, sMsg2)
                                                                    oFile.WriteLine(sLine)
                                                                    sMsg1 = Left(sFreetext, 35)
                                                                    sMsg2 = Mid(sFreetext, 36, 35)
                                                                    sFreetext = Mid(sFreetext, 71)
                                                                Loop
                                                            End If

                                                        End If
                                                    End If
                                                    ' Set inside the loop for every invoice, including
                                                    ' ones that were already exported.
                                                    oInvoice.Exported = True

                                                Next oInvoice

                                                ' New feb 2006. Added for handling/checking of receiver name/address if write on paper
                                                If oPayment.PayType = "I" And sBetalningsTyp = "03" And Not EmptyString(oPayment.E_Account) Then
                                                    If bx And oPayment.Invoices.Count < 5 And Not EmptyString(oPayment.E_Account) Then
                                                    Else
                                                        sLine = WriteIntMottagerBank_IB01(oPayment)
                                                        oFile.WriteLine(sLine)
                                                        sLine = WriteIntMottagerBankOrt_IB02(oPayment)
                                                        oFile.WriteLine(sLine)
                                                        sLine = WriteIntMottagerBankAdress_IB03(oPayment)
                                                        oFile.WriteLine(sLine)
                                                    End If
                                                End If

                                                ' Marks the payment so the Exported test above skips
                                                ' it on any later call.
                                                oPayment.Exported = True
                                            End If
                                        End If
                                    End If
                                Next oPayment
                            End If
                        End If
                    Next oBatch
                End If

            Next oBabelFile

            ' Closes the last open section. The status code of the payment that opened it picks
            ' MT00 or MT01.
            If iPayNumber > 0 Then
                ' Må legge til avslutningspost
                If sSectionStatus = "00" Then
                    sLine = WriteAvslutningspost_MT00()
                    ' skriv til fil:
                    oFile.WriteLine(sLine)
                Else
                    sLine = WriteAvslutningspost_MT01()
                    ' skriv til fil:
                    oFile.WriteLine(sLine)
                End If
                
            End If


            sLocalErrorCode = "199"

            ' Reached only when no exception occurred; the trailer above has closed the last
            ' section if any payment was written.
            Return True

        Catch ex As Exception
            ' oPayment is the loop variable, so the exception carries the payment being processed,
            ' or Nothing if the failure came before the first payment.
            Throw New Payment.PaymentException("Function: WriteCorporateFilePayments" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Runs on success and on failure, so lines written before an exception remain in the
            ' file.
            If Not oFile Is Nothing Then
                'Close the file
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Opens a section for a non-IBAN debit account: zeroes the count and sum, then lays out the
    ''' fields at the positions in the comments, 80 characters when each padded field is at its
    ''' width. An empty MON_InvoiceCurrency or MON_AccountCurrency is set to SEK on the payment
    ''' itself, so later code sees SEK too.
    ''' </summary>
    Function WriteInnledningspost1_MH00(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal sCompanyNo As String) As String

        Dim sLine As String

        ' ADD NEW HEADER IF:
        ' new clientno, new bank, new currency (domec or not)

        sLocalErrorCode = "200"
        ' must set values to 0
        nFileSumAmount = 0
        iPayNumber = 0

        sLine = "MH00"
        ' 5-12 Blankt
        sLine = sLine & Space(8)
        ' 13-22, EnterpriseNo/Organisationsnr
        If EmptyString(sCompanyNo) Then
            ' sCompanyNo from the caller takes precedence; the batch's enterprise number is used
            ' only when it is empty.
            sLine = sLine & PadRight(oBatch.I_EnterpriseNo, 10, " ")
        Else
            sLine = sLine & PadRight(sCompanyNo, 10, " ")
        End If
        ' 23-34 Blankt
        sLine = sLine & Space(12)
        ' 35-44 Kontonummer/Account number.
        sLine = sLine & PadRight(oPayment.I_Account, 10, " ")
        ' 45-47 Valutakod beloppsfältens valuta/currency code
        If EmptyString(oPayment.MON_InvoiceCurrency) Then
            oPayment.MON_InvoiceCurrency = "SEK"
        End If
        sLine = sLine & oPayment.MON_InvoiceCurrency
        ' 48-53 Blank
        sLine = sLine & Space(6)
        ' 54-56 Kontots valutakod/Account Currency Code
        If EmptyString(oPayment.MON_AccountCurrency) Then
            oPayment.MON_AccountCurrency = "SEK"
        End If
        sLine = sLine & oPayment.MON_AccountCurrency
        ' 57-80 Blankt
        sLine = sLine & Space(24)


        WriteInnledningspost1_MH00 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Opens a section for an IBAN debit account or status "02": zeroes the count and sum like
    ''' MH00. Any status other than "00" gets the DEBADV layout with the booking date and transfer
    ''' currency; status "00" gets a 35-wide account field and defaults empty currencies to SEK on
    ''' the payment.
    ''' </summary>
    Function WriteInnledningspost2_MH01(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal sCompanyNo As String) As String

        Dim sLine As String

        ' ADD NEW HEADER IF:
        ' new clientno, new bank, new currency (domec or not)

        sLocalErrorCode = "205"
        ' must set values to 0
        nFileSumAmount = 0
        iPayNumber = 0

        sLine = "MH01"

        If oPayment.StatusCode <> "00" Then
            ' A special "legal" text if DebetAdvises
            sLine = sLine & "DEBADV  "

            ' 13-22, EnterpriseNo/Organisationsnr
            If EmptyString(sCompanyNo) Then
                sLine = sLine & PadRight(oBatch.I_EnterpriseNo, 10, " ")
            Else
                sLine = sLine & PadRight(sCompanyNo, 10, " ")
            End If
            ' 23-26 Blankt
            sLine = sLine & Space(4)
            ' 27-36 Kontonummer/Account number.
            sLine = sLine & PadRight(oPayment.I_Account, 10, " ")
            ' Bogf. dag
            sLine = sLine & oPayment.DATE_Payment
            ' Blankt
            sLine = sLine & Space(3)
            ' Blankt
            sLine = sLine & Space(3)
            ' Blankt
            sLine = sLine & Space(15)
            ' Kontots valutakod/Account Currency Code
            sLine = sLine & oPayment.MON_TransferCurrency
            ' Blankt
            sLine = sLine & Space(12)

        Else

            ' 5-12 Blankt
            sLine = sLine & Space(8)
            ' 13-22, EnterpriseNo/Organisationsnr
            If EmptyString(sCompanyNo) Then
                sLine = sLine & PadRight(oBatch.I_EnterpriseNo, 10, " ")
            Else
                sLine = sLine & PadRight(sCompanyNo, 10, " ")
            End If

            ' 23-24 Blank
            sLine = sLine & Space(2)

            ' 25-27 Valutakod beloppsfältens valuta/currency code
            If EmptyString(oPayment.MON_InvoiceCurrency) Then
                oPayment.MON_InvoiceCurrency = "SEK"
            End If
            sLine = sLine & oPayment.MON_InvoiceCurrency
            ' 28-33 Blank
            sLine = sLine & Space(6)
            ' 34-68 Kontonummer/Account number.
            sLine = sLine & PadRight(oPayment.I_Account, 35, " ")
            ' 69-71 Kontots valutakod/Account Currency Code
            If EmptyString(oPayment.MON_AccountCurrency) Then
                oPayment.MON_AccountCurrency = "SEK"
            End If
            sLine = sLine & oPayment.MON_AccountCurrency
            ' 72-79 Blank
            sLine = sLine & Space(8)

        End If

        WriteInnledningspost2_MH01 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Builds the domestic PI00 record for status "00" and sets sBetalningsTyp from the receiver:
    ''' empty account gives "02", PlusGiro "00", Bankgiro "05", bank account "06" or "08" by PayCode
    ''' "201" or "203" and "09" for any other PayCode, and any other account type "00". The amount
    ''' is added to the section sum first.
    ''' </summary>
    Function WriteDomBetalning_PI00(ByVal oPayment As Payment) As String
        Dim sLine As String
        Dim bTreatAsNonstructuredPayment As Boolean

        sLocalErrorCode = "210"
        bTreatAsNonstructuredPayment = False

        ' Fyller betalingposten
        ' ---------------------

        ' add 'invoiceamount' to filesum amount:
        nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
        sLine = "PI00"


        If EmptyString(oPayment.E_Account) Then
            sLine = sLine & "02"
            sBetalningsTyp = "02"
        Else
            If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                sLine = sLine & "00"
                sBetalningsTyp = "00"
            ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                sLine = sLine & "05"
                sBetalningsTyp = "05"
            ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                ' Use PayCode to set betalningstyp
                If oPayment.PayCode = "201" Then
                    sLine = sLine & "06"
                    sBetalningsTyp = "06"
                ElseIf oPayment.PayCode = "203" Then
                    sLine = sLine & "08"
                    sBetalningsTyp = "08"
                Else
                    sLine = sLine & "09"
                    sBetalningsTyp = "09"
                    ' Only type "09" is treated as unstructured: its free text goes into this
                    ' record and the main loop writes no BM99 records for it.
                    bTreatAsNonstructuredPayment = True
                End If

            Else
                sLine = sLine & "00"
                sBetalningsTyp = "00"
            End If
        End If
        ' BETALNINGSMOTTAGARE / RECEIVING PARTY
        ' Bank account: clearing number and account number
        ' Else: 5 blanks and account number, left justified
        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
            ' Bank accounts are split into clearing number and account number: an account starting
            ' with "8" uses five clearing characters, others use four plus a space; for example
            ' "12345678901" becomes "1234 " followed by "5678901" padded to 11.
            If Left$(oPayment.E_Account, 1) = "8" Then
                sLine = sLine & VB.Left$(oPayment.E_Account, 5)
                sLine = sLine & PadRight(Mid$(oPayment.E_Account, 6), 11, " ")
            Else
                sLine = sLine & VB.Left$(oPayment.E_Account, 4) & " "
                sLine = sLine & PadRight(Mid$(oPayment.E_Account, 5), 11, " ")
            End If
        Else
            ' Giro numbers and empty accounts get five blanks where the clearing number would be.
            sLine = sLine & Space(5)
            sLine = sLine & PadRight(oPayment.E_Account, 11, " ")
        End If
        sLine = sLine & Space(2)
        ' Transaktionsdatum/Transaction date
        sLine = sLine & oPayment.DATE_Payment

        ' AMOUNT
        sLine = sLine & PadLeft(Str(oPayment.MON_InvoiceAmount), 13, "0")

        ' Take Care of freetext at end, if bTreatAsNonstructuredPayment
        If bTreatAsNonstructuredPayment Then
            ' The first 12 characters of the first free text of the first invoice fill a 20-wide
            ' field; with no invoice or no free text the field is blank.
            If oPayment.Invoices.Count > 0 Then
                If oPayment.Invoices(1).Freetexts.Count > 0 Then
                    sLine = sLine & PadRight(Left$(oPayment.Invoices(1).Freetexts(1).Text, 12), 20, " ")
                Else
                    sLine = sLine & Space(20)
                End If
            Else
                sLine = sLine & Space(20)
            End If

            ' blank
            sLine = sLine & Space(15)

        Else
            ' blank
            sLine = sLine & Space(25)
            sLine = sLine & Space(10)

        End If

        WriteDomBetalning_PI00 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Sender reference record: the first invoice's REF_Own is written twice, padded to 18 and to
    ''' 35 characters, giving 80 characters in all.
    ''' </summary>
    Function WriteDomIntAvsandarnoteringar_BA00(ByVal oPayment As Payment) As String

        Dim sLine As String

        sLocalErrorCode = "220"

        sLine = "BA00"

        ' 5-22 REF_Own of the first invoice
        sLine = sLine & PadRight(oPayment.Invoices(1).REF_Own, 18, " ")
        ' 23-31 (Just blank)
        sLine = sLine & Space(9)
        ' 32-66 REF_Own of the first invoice
        sLine = sLine & PadRight(oPayment.Invoices(1).REF_Own, 35, " ")
        ' 67-80 (Just blank)
        sLine = sLine & Space(14)

        WriteDomIntAvsandarnoteringar_BA00 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Domestic receiver name record, written for every domestic type except "00" and "05".
    ''' </summary>
    Function WriteDomMottagarNamn_BE01(ByVal oPayment As Payment) As String

        Dim sLine As String

        sLocalErrorCode = "230"

        sLine = "BE01"

        ' 5 to 22 blank
        sLine = sLine & Space(18)
        ' 23 - 57 BETALNINGSMOTTAGARE
        ' RECEIVING PARTY
        sLine = sLine & PadRight(oPayment.E_Name, 35, " ")

        ' 58-80 blank
        sLine = sLine & Space(23)

        WriteDomMottagarNamn_BE01 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Receiver postal code and city, written only for type "02".
    ''' </summary>
    Function WriteDomMottagarOrt_BE02(ByVal oPayment As Payment) As String

        Dim sLine As String

        sLocalErrorCode = "240"

        sLine = "BE02"

        ' 5-13 MOTTAGAREN POSTNUMMER / receiver ZIP-code
        sLine = sLine & PadRight(oPayment.E_Zip, 9, " ")
        ' 14-38 MOTTAGAREN POSTORT / receivers postale address
        sLine = sLine & PadRight(oPayment.E_City, 25, " ")
        ' 39-80 Blankt
        sLine = sLine & Space(42)

        WriteDomMottagarOrt_BE02 = UCase(sLine)

    End Function
    ''' <summary>
    ''' One message record holding two 35-character texts; 4 + 35 + 35 + 6 gives 80 characters.
    ''' </summary>
    Function WriteDomIntMeddelande_BM99(ByVal sTxt1 As String, ByVal sTxt2 As String) As String

        Dim sLine As String

        sLocalErrorCode = "250"

        sLine = "BM99"

        ' 5-39 Message text 1
        sLine = sLine & PadRight(sTxt1, 35, " ")
        ' 40-74 Message text 2
        sLine = sLine & PadRight(sTxt2, 35, " ")
        ' 75-80 (Just blank)
        sLine = sLine & Space(6)


        WriteDomIntMeddelande_BM99 = UCase(sLine)

    End Function
    ''' <summary>
    ''' A negative invoice amount gives CNKR and zero or positive gives CNDB; the amount field uses
    ''' the absolute value, so -150 and 150 print the same digits and only the record code shows the
    ''' sign.
    ''' </summary>
    Function WriteDomRedovisning_CNKR_CNDB(ByVal oInvoice As Invoice) As String

        Dim sLine As String

        sLocalErrorCode = "260"

        Select Case oInvoice.MON_InvoiceAmount
            Case Is < 0
                ' Credit
                sLine = "CNKR"

            Case Else
                ' Debet
                sLine = "CNDB"

        End Select

        ' Unlike the main loop, this test does not trim, so a Unique_Id of only spaces is still
        ' used as the reference.
        If Len(oInvoice.Unique_Id) > 0 Then
            ' betalarens referens 5-39
            ' PAYERS REFERENCE
            sLine = sLine & PadRight(oInvoice.Unique_Id, 35, " ")
        Else
            sLine = sLine & PadRight(oInvoice.InvoiceNo, 35, " ")
        End If
        ' 40-52 BELOPP I POSTENS VALUTA///AMOUNT IN THE TRANSACTIONS CURRENCY
        sLine = sLine & PadLeft(Str(Abs(oInvoice.MON_InvoiceAmount)), 13, "0")
        ' 53-80
        ' REFERENS:
        sLine = sLine & PadRight(oInvoice.REF_Own, 28, " ")


        WriteDomRedovisning_CNKR_CNDB = UCase(sLine)

    End Function
    ''' <summary>
    ''' Trailer for sections opened by a status "00" payment; LTrim removes the leading space Str
    ''' adds, so a count of 3 prints as 0000003. 4 + 25 + 7 + 15 + 29 gives 80 characters.
    ''' </summary>
    Function WriteAvslutningspost_MT00() As String

        Dim sLine As String

        sLocalErrorCode = "270"

        sLine = "MT00"
        ' 5-29 Blank
        sLine = sLine & Space(25)
        ' 30-36, # payments/antal
        sLine = sLine & PadLeft(LTrim(Str(iPayNumber)), 7, "0")
        ' 37-51 sumbelopp/Filesum
        sLine = sLine & PadLeft(Str(nFileSumAmount), 15, "0")
        ' 52-80 blank
        sLine = sLine & Space(29)

        WriteAvslutningspost_MT00 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Trailer for sections opened by any status other than "00"; same count and sum as MT00 but
    ''' starting at position 5, with 54 trailing blanks to reach 80 characters.
    ''' </summary>
    Function WriteAvslutningspost_MT01() As String

        Dim sLine As String

        sLocalErrorCode = "270"

        sLine = "MT01"
        ' 5-11, # payments/antal
        sLine = sLine & PadLeft(LTrim(Str(iPayNumber)), 7, "0")
        ' 12-26 sumbelopp/Filesum
        sLine = sLine & PadLeft(Str(nFileSumAmount), 15, "0")
        ' 27-80 blank
        sLine = sLine & Space(54)

        WriteAvslutningspost_MT01 = UCase(sLine)

    End Function
    ''' <summary>
    ''' International PI00 for status "00": adds the amount to the section sum and sets
    ''' sBetalningsTyp to "03", which the main loop uses to decide on the late IB records. The
    ''' detail code comes from the first invoice's STATEBANK_Code, or blanks when there are no
    ''' invoices.
    ''' </summary>
    Function WriteIntBetalning_PI00(ByVal oPayment As Payment) As String

        Dim sLine As String
        Dim bTreatAsNonstructuredPayment As Boolean

        sLocalErrorCode = "280"
        bTreatAsNonstructuredPayment = False

        ' Fyller betalingposten
        ' add 'invoiceamount' to filesum amount:
        nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount

        sLine = "PI00"


        ' All international payments will have betalningstyp = '03'
        sLine = sLine & "03"
        sBetalningsTyp = "03"

        ' Blank
        sLine = sLine & Space(18)
        ' dato / date
        sLine = sLine & oPayment.DATE_Payment

        ' Transaction amount
        sLine = sLine & PadLeft(Str(oPayment.MON_InvoiceAmount), 13, "0")

        ' Blankt
        sLine = sLine & Space(21)

        ' betalningsdetaljkod/detail information code, from the first invoice
        If oPayment.Invoices.Count > 0 Then
            sLine = sLine & PadRight(oPayment.Invoices(1).STATEBANK_Code, 3, " ")
        Else
            sLine = sLine & Space(3)
        End If

        sLine = sLine & Space(1)
        ' Priority is tested first, so a payment flagged both Priority and ToOwnAccount gets "E".
        If oPayment.Priority Then
            sLine = sLine & "E"
        ElseIf oPayment.ToOwnAccount Then
            sLine = sLine & "S"
        Else
            ' normal payment transfer
            sLine = sLine & "N"
        End If
        sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
        sLine = sLine & Space(2)
        If oPayment.MON_ChargeMeAbroad Then
            sLine = sLine & "O"
        Else
            sLine = sLine & "B"
        End If
        ' Transfer currency only if different from invoice currency
        If oPayment.MON_InvoiceCurrency <> oPayment.MON_TransferCurrency Then
            sLine = sLine & PadRight(oPayment.MON_TransferCurrency, 3, " ")
        Else
            sLine = sLine & Space(3)
        End If
        WriteIntBetalning_PI00 = UCase(sLine)

    End Function
    ''' <summary>
    ''' International receiver account record: "CHK" when there is no receiver account, otherwise
    ''' "SWT"; position 26 is "S" when MergeThis is set.
    ''' </summary>
    Function WriteIntMottagarKonto_BE00(ByVal oPayment As Payment) As String

        Dim sLine As String

        sLocalErrorCode = "290"

        sLine = "BE00"

        ' 5-22 Blank
        sLine = sLine & Space(18)

        ' 23-25 Payment type code = 'CHK' or 'SWT'
        If EmptyString(oPayment.E_Account) Then
            sLine = sLine & "CHK"
        Else
            sLine = sLine & "SWT"
        End If

        ' 26
        If oPayment.MergeThis Then
            sLine = sLine & "S"
        Else
            sLine = sLine & " "
        End If

        ' 27-45 Blank
        sLine = sLine & Space(19)

        ' 46-80 Account number
        sLine = sLine & PadRight(oPayment.E_Account, 35, " ")

        WriteIntMottagarKonto_BE00 = UCase(sLine)

    End Function
    ''' <summary>
    ''' International receiver name record. An IBAN account is split so characters 5-8 become the
    ''' clearing number and the rest from character 9 follows; Bankgiro and PlusGiro get a fixed
    ''' five-character prefix, and other accounts are split after four characters like a domestic
    ''' bank account.
    ''' </summary>
    Function WriteIntMottagarNamn_BE01(ByVal oPayment As Payment) As String

        Dim sLine As String
        Dim eTestResult As Scripting.Tristate

        sLocalErrorCode = "300"

        sLine = "BE01"

        eTestResult = IsIBANNumber(oPayment.E_Account, False, False, "")
        If eTestResult = Scripting.Tristate.TristateTrue Then
            ' Reformat Account Number into clearing number (4 digits) and account no:
            ' create from IBAN:
            ' SE28 xxxx xxxx xxxx xxxx xxxx xxxx

            ' clearing no (first 4 digits after SE28 etc.)
            sLine = sLine & Mid$(oPayment.E_Account, 5, 4) & Space(1)
            sLine = sLine & PadRight(Mid$(oPayment.E_Account, 9), 13, " ")

        Else
            If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                sLine = sLine & "BGC  "
                sLine = sLine & PadRight(oPayment.E_Account, 13, " ")
            Else
                If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                    sLine = sLine & "9962 "
                    sLine = sLine & PadRight(oPayment.E_Account, 13, " ")

                Else
                    sLine = sLine & Left(oPayment.E_Account, 4) & Space(1)
                    sLine = sLine & PadRight(Mid$(oPayment.E_Account, 5), 13, " ")
                End If
            End If
        End If

        ' 23-57 Name/Namn
        sLine = sLine & PadRight(oPayment.E_Name, 35, " ")

        ' 58-60 Countrycode, LANDKOD
        If EmptyString(oPayment.BANK_CountryCode) Then
            ' Take countrycode from BIC
            oPayment.BANK_CountryCode = Mid$(oPayment.BANK_SWIFTCode, 5, 2)
        End If
        sLine = sLine & PadRight(oPayment.BANK_CountryCode, 3, " ")
        ' Blank
        sLine = sLine & Space(20)


        WriteIntMottagarNamn_BE01 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Street address record shared by domestic type "02" and every international payment: two
    ''' 35-character lines plus 6 blanks, 80 characters.
    ''' </summary>
    Function WriteDomIntMottagarGatuadress_BE03(ByVal oPayment As Payment) As String
        Dim sLine As String
        sLocalErrorCode = "310"
        sLine = "BE03"
        sLine = sLine & PadRight(oPayment.E_Adr1, 35, " ")
        sLine = sLine & PadRight(oPayment.E_Adr2, 35, " ")

        ' blank
        sLine = sLine & Space(6)

        WriteDomIntMottagarGatuadress_BE03 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Receiver bank record: SWIFT code, bank name and, for AU, CA, ZA and US, a prefixed branch
    ''' number padded to 15; other or empty country codes leave those 15 positions blank. 4 + 3 + 11
    ''' + 9 + 35 + 15 + 3 gives 80 characters.
    ''' </summary>
    Function WriteIntMottagerBank_IB01(ByVal oPayment As Payment) As String

        Dim sLine As String

        sLocalErrorCode = "320"

        sLine = "IB01"
        ' 5 to 7 Blank
        sLine = sLine & Space(3)
        ' Bank Swift code
        ' ----------------
        ' 8-18
        sLine = sLine & PadRight(oPayment.BANK_SWIFTCode, 11, " ")

        ' 19-27 Blank
        sLine = sLine & Space(9)
        sLine = sLine & PadRight(oPayment.BANK_Name, 35, " ")
        If Not EmptyString(oPayment.BANK_CountryCode) Then
            Select Case oPayment.BANK_CountryCode
                Case "AU"
                    sLine = sLine & PadRight("//AU" & oPayment.BANK_BranchNo, 15, " ")
                Case "CA"
                    sLine = sLine & PadRight("//CC" & oPayment.BANK_BranchNo, 15, " ")
                Case "ZA"
                    sLine = sLine & PadRight("//ZA" & oPayment.BANK_BranchNo, 15, " ")
                Case "US"
                    sLine = sLine & PadRight("//FW" & oPayment.BANK_BranchNo, 15, " ")
                Case Else
                    sLine = sLine & Space(15)
            End Select
        Else
            sLine = sLine & Space(15)
        End If
        sLine = sLine & Space(3)

        WriteIntMottagerBank_IB01 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Receiver bank town record, filled from BANK_Adr3 after 13 blanks; 80 characters.
    ''' </summary>
    Function WriteIntMottagerBankOrt_IB02(ByVal oPayment As Payment) As String

        Dim sLine As String

        sLocalErrorCode = "330"
        sLine = "IB02"
        sLine = sLine & Space(13)

        sLine = sLine & PadRight(oPayment.BANK_Adr3, 35, " ")
        sLine = sLine & Space(28)


        WriteIntMottagerBankOrt_IB02 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Receiver bank address record with BANK_Adr1 and BANK_Adr2 in 35-character fields; 80
    ''' characters.
    ''' </summary>
    Function WriteIntMottagerBankAdress_IB03(ByVal oPayment As Payment) As String

        Dim sLine As String

        sLocalErrorCode = "340"
        sLine = "IB03"
        sLine = sLine & PadRight(oPayment.BANK_Adr1, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_Adr2, 35, " ")
        sLine = sLine & Space(6)


        WriteIntMottagerBankAdress_IB03 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Payment record for any status other than "00", domestic or international: adds the amount to
    ''' the section sum and sets sBetalningsTyp to "03" whatever the pay type. The receiver account
    ''' is split exactly as in the international BE01 record.
    ''' </summary>
    Function WritePayment_DR00(ByVal oPayment As Payment) As String
        Dim sLine As String
        Dim eTestResult As Scripting.Tristate

        sLocalErrorCode = "281"

        sBetalningsTyp = "03"

        ' Fyller betalingposten
        ' ---------------------

        ' add 'invoiceamount' to filesum amount:
        nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount

        sLine = "DR00"
        ' BETALNINGSMOTTAGARE / RECEIVING PARTY

        eTestResult = IsIBANNumber(oPayment.E_Account, False, False, "")
        If eTestResult = Scripting.Tristate.TristateTrue Then
            ' Reformat Account Number into clearing number (4 digits) and account no:
            ' create from IBAN:
            ' SE12 xxxx xxxx xxxx xxxx xxxx xxxx

            ' clearing no
            sLine = sLine & Mid$(oPayment.E_Account, 5, 4) & Space(1)
            sLine = sLine & PadRight(Mid$(oPayment.E_Account, 9), 13, " ")

        Else
            If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                sLine = sLine & "BGC  "
                sLine = sLine & PadRight(oPayment.E_Account, 13, " ")
            Else
                If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                    sLine = sLine & "9962 "
                    sLine = sLine & PadRight(oPayment.E_Account, 13, " ")

                Else
                    sLine = sLine & Left(oPayment.E_Account, 4) & Space(1)
                    sLine = sLine & PadRight(Mid$(oPayment.E_Account, 5), 13, " ")
                End If
            End If
        End If

        ' BELOPP/AMOUNT
        sLine = sLine & PadLeft(Str(oPayment.MON_InvoiceAmount), 13, "0")
        sLine = sLine & Space(8)

        sLine = sLine & Space(8)

        ' Payers ref
        ' ----------------
        sLine = sLine & PadRight(oPayment.REF_Bank1, 16, " ")
        sLine = sLine & Space(7)

        ' EffDate
        If oPayment.PayType = "I" Then
            sLine = sLine & "U"
        Else
            sLine = sLine & "I"
        End If

        sLine = sLine & Space(2)
        ' Other charges
        sLine = sLine & "E"
        ' liquidityRate
        sLine = sLine & "N"
        sLine = sLine & Space(1)

        WritePayment_DR00 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Written only for international payments whose status is not "00", directly after their DR00;
    ''' it repeats the amount and adds the exchange rate padded with zeros to 9 and the transfer
    ''' currency. It does not change the section sum.
    ''' </summary>
    Function WriteExchange_DR01(ByVal oPayment As Payment) As String
        Dim sLine As String

        sLocalErrorCode = "282"

        sLine = "DR01"
        sLine = sLine & Space(18)
        ' BELOPP/AMOUNT
        sLine = sLine & PadLeft(Str(oPayment.MON_InvoiceAmount), 13, "0")
        ' Exchange rate
        sLine = sLine & PadLeft(oPayment.MON_LocalExchRate, 9, "0")
        ' Foreign Currency code
        sLine = sLine & oPayment.MON_TransferCurrency
        ' Blank
        sLine = sLine & Space(33)

        WriteExchange_DR01 = UCase(sLine)

    End Function
End Module

' Writes supplier payments from a set of imported files as fixed-width 80-character text records,
' appended to one output file. There are two record families: a domestic layout with an "11"
' header, "14"/"15"/"16"/"54" payment records and a "29" trailer, and an international layout with
' a "0" opener, "2" to "7" records per invoice and a "9" trailer. WriteLeverantorsBetalningar
' drives the export: it scans the payments to decide which layouts are needed, runs up to two
' passes over the files, picks the qualifying payments and writes the line each record function
' returns. The record functions share module-level state: the openers reset the running sums and
' record count, the detail records add to them and the trailers read them, so a trailer is right
' only when its opener and details came through these functions in that order. Payments and
' invoices are flagged Exported as they are written, which keeps the second pass and later runs
' from writing them again.
Option Compare Text
Option Strict Off
Option Explicit On

Module WriteLeverantorBetalningar
	
	' All record layout are 80 characters
	
	' String to hold each line of text
	Private sLine As String
	Private oBatch As Batch
	''' <summary>
	''' Running sum of invoice amounts for the current section. It is reset by WriteLevBetFileStart
	''' and WriteLevBetInt_Anvandarpost, added to by the payment and credit-note records, and
	''' written by both trailers, with its sign shown in the domestic one.
	''' </summary>
	Private nFileSumAmount As Double
	''' <summary>
	''' Record counter for the current section. The domestic header resets it to 0 and only payment
	''' records ("14"/"15"/"16"/"54") add to it. The international opener sets it to 1, and every
	''' international record, the trailer included, adds one. The main function also treats a value
	''' above zero as an open section that needs closing.
	''' </summary>
	Private nFileNoRecords As Double
	''' <summary>
	''' Supplier reference number kept as text, reset to "0" at each new header. It fills the 5- or
	''' 7-digit reference field when a record has no account number or no SupplierNo.
	''' </summary>
	Private sPayNumber As String
	
	''' <summary>
	''' Local-currency (MON_LocalAmount) counterpart of nFileSumAmount; only the international "9"
	''' trailer writes it.
	''' </summary>
	Private nFileSumAmountSEK As Double
	''' <summary>
	''' True once a header or opener has been written for the current section. It is cleared when
	''' the debit account changes or a new pass starts, so the next exported file writes a fresh
	''' one.
	''' </summary>
	Private bFileStartWritten As Boolean
	
	''' <summary>
	''' Set from the caller's eFormat on each export; WriteLevBetInt_Adresspost reads it to choose
	''' the SPISU variants of its fee and country codes.
	''' </summary>
	Private eFileType As BabelFiles.FileType
	''' <summary>
	''' The 10-digit debit account written in the last domestic header. WriteLevBetFileEnd reuses it
	''' unchanged, so the "29" trailer repeats the account of its own header.
	''' </summary>
	Private sHeaderAccount As String
	
    ''' <summary>
    ''' Returns True whenever it finishes; any exception is rethrown as a PaymentException.
    ''' iFormat_ID must match each payment's VB_FilenameOut_ID in every case, while sI_Account and
    ''' sOwnRef filter payments only when bMultiFiles is True.
    ''' </summary>
    Public Function WriteLeverantorsBetalningar(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sAdditionalID As String, ByVal eFormat As BabelFiles.FileType) As Boolean
        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sOldI_Account As String
        Dim nCounter As Double
        Dim nCounter2 As Double

        Dim bExportoBabel As Boolean
        Dim bExportInvoice As Boolean
        Dim bExportOneFile As Boolean
        Dim sTmp As String
        Dim sTmpString As String
        Dim CurrencyCode As String

        Dim sPrevSupplierNo As String = ""

        Dim bPain002 As Boolean

        Try


            eFileType = eFormat
            ' Starting from zero means the end-of-run trailer check and the empty-file check see
            ' only what this call writes.
            nFileNoRecords = 0

            ' A sentinel that no real account equals, so the first invoice always counts as a new
            ' payee and gets its payee records.
            Dim sPrevE_Account As String = "--------------------"

            ' An existing output file means records are appended to it. This flag only holds until
            ' the first exported file is compared with sOldI_Account, which starts as Nothing and
            ' compares as an empty string, so any non-empty debit account clears the flag again
            ' and a header is written.
            If Len(Dir(sFilenameOut)) > 0 Then
                bFileStartWritten = True
            Else
                bFileStartWritten = False
            End If

            ' Opened for appending, with the third argument creating the file if it is absent, so
            ' any earlier content stays in front of the new records.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            Dim bHandlePaymentFile As Boolean = False
            Dim bInternationalPayment As Boolean = False
            Dim bStandardPayment As Boolean = False
            ' Pre-scan of every open payment. PayType "I" sets bStandardPayment, except under
            ' VALMELOR_SWEDEN where it clears it again; any other PayType sets
            ' bInternationalPayment. The three nested loops stop as soon as both flags are True.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Hantera inte betalningar som:
                        ' är makulert
                        ' eller redan är exporterade
                        If oPayment.Cancel = False And oPayment.Exported = False Then
                            If oPayment.PayType = "I" Then
                                If UCase(oBabelFile.Special) = "VALMELOR_SWEDEN" Then
                                    bStandardPayment = False
                                Else
                                    bStandardPayment = True
                                End If

                            Else
                                bInternationalPayment = True
                            End If
                            If bInternationalPayment = True And bStandardPayment = True Then
                                Exit For
                            End If
                        End If
                    Next oPayment
                    If bInternationalPayment = True And bStandardPayment = True Then
                        Exit For
                    End If
                Next oBatch
                If bInternationalPayment = True And bStandardPayment = True Then
                    Exit For
                End If
            Next oBabelFile

            ' If any non-"I" payment exists, the first pass writes the domestic layout and the "I"
            ' payments may follow in a second pass. With only "I" payments, the first pass writes
            ' the international layout and is the only pass.
            If bInternationalPayment = True Then
                bHandlePaymentFile = False
            Else
                bHandlePaymentFile = True
            End If

            ' Runs once, or twice when the first pass was domestic and bStandardPayment is set
            ' (see the end of the loop).
            Do
                For Each oBabelFile In oBabelFiles
                    bExportoBabel = False
                    bPain002 = False

                    ' A file is exported when its status is "02", or "00" while not marked as
                    ' coming from the bank, or when it was imported as Pain002 or
                    ' Pain002_Rejected. Every other file has all its payments flagged Exported, so
                    ' neither pass writes them.
                    If (oBabelFile.StatusCode = "00" And oBabelFile.FileFromBank = False) Or oBabelFile.StatusCode = "02" Then
                        bPain002 = True
                    Else
                        If oBabelFile.ImportFormat = BabelFiles.FileType.Pain002 Or oBabelFile.ImportFormat = BabelFiles.FileType.Pain002_Rejected Then
                            bPain002 = True
                        End If
                    End If

                    If bPain002 = True Then
                        ' Searches for the first payment that qualifies for this output. Exit For
                        ' leaves oBatch and oPayment on that payment, and the account check and
                        ' heading record below rely on this.
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If oPayment.Cancel = False And oPayment.Exported = False Then
                                        If bMultiFiles = False Then
                                            ' One Bank only
                                            bExportoBabel = True
                                        Else
                                            ' Check if this oBabelFile ( Payment ) from the oBabelFiles
                                            ' matches the correct subnumber ( A in 11A, B in 11B ) etc
                                            If oPayment.I_Account = sI_Account Then
                                                ' check for sOwnRef character &?
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    ' Takes the text after the "&?" marker in REF_Own.
                                                    ' Example: for REF_Own "ABC&?X1", InStr gives 4, so
                                                    ' Right takes 7-4-1=2 characters, which gives "X1".
                                                    sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sTmp = Nothing
                                                End If

                                                ' Nothing compares equal to an empty string in
                                                ' Visual Basic, so a payment without the marker
                                                ' qualifies only when sOwnRef is empty.
                                                If sTmp = sOwnRef Then
                                                    bExportoBabel = True
                                                End If

                                            End If ' if sI_Account = oPayment.I_Account

                                        End If 'if MultiFiles = False
                                        ' For ZENMETOR_SE, WriteLevBetFileStart takes the header
                                        ' account from Cargo.I_Account. It is filled from each
                                        ' qualifying payment seen, and the last one before the
                                        ' search stops wins.
                                        If oBabelFile.Special = "ZENMETOR_SE" Then
                                            ' Added 25.04.2017
                                            ' Because we need the account data if this file shall be exported
                                            oBabelFile.Cargo.I_Account = oPayment.I_Account
                                        End If

                                    End If 'if not oPayment.Cancel = True
                                End If 'if oPayment.VB_FilenameOut=iFormat_ID
                                If bExportoBabel = True Then
                                    Exit For
                                Else
                                    ' Don't export standard payments if we're searching for international
                                    If UCase(oBabelFile.Special) = "VALMELOR_SWEDEN" And oPayment.PayType = "I" Then
                                        bExportoBabel = False
                                    End If
                                End If
                            Next oPayment
                            If bExportoBabel = True Then
                                Exit For
                            End If
                        Next oBatch
                    Else
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                oPayment.Exported = True
                            Next oPayment
                        Next oBatch
                    End If

                    If bExportoBabel = True Then
                        ' oPayment still refers to the matching payment the search stopped on. A
                        ' new debit account starts a new section, and a section that has counted
                        ' records is first closed with a "29" trailer. The trailer takes its
                        ' values from module state; oBabelFiles.Item(1) is only checked for having
                        ' a payment.
                        If sOldI_Account <> oPayment.I_Account Then
                            sOldI_Account = oPayment.I_Account
                            bFileStartWritten = False

                            If nFileNoRecords > 0 Then
                                sLine = WriteLevBetFileEnd(oBabelFiles.Item(1))
                                oFile.WriteLine(sLine)
                            End If
                        End If

                        If bFileStartWritten = False Then

                            ' The international pass writes a "0" opener. The domestic pass writes
                            ' an "11" header, followed by a "13" heading record when the batch the
                            ' search stopped on has a REF_Bank.
                            If bHandlePaymentFile Then
                                sLine = WriteLevBetInt_Anvandarpost(oBabelFile)
                                oFile.WriteLine(sLine)
                            Else
                                sLine = WriteLevBetFileStart(oBabelFile, oBabelFile.Batches.Item(1).Payments.Item(1).MON_TransferCurrency, sI_Account)
                                oFile.WriteLine(sLine)

                                If Not EmptyString(oBatch.REF_Bank) Then
                                    sLine = WriteLevBetRubrikpost(oBatch)
                                    oFile.WriteLine(sLine)
                                End If
                            End If

                            ' Reference numbers restart with each header, and the next supplier
                            ' without SupplierNo gets "1".
                            sPayNumber = "0"
                            bFileStartWritten = True

                        End If
                        nCounter = 0
                        ' Second walk over all batches of the file. A batch is written only if at
                        ' least one of its payments passes the same tests as the search above.
                        For Each oBatch In oBabelFile.Batches

                            bExportInvoice = False
                            For Each oPayment In oBatch.Payments
                                'XokNET 24.10.2011
                                'If errors occurs when paytype is U
                                'For now we must handle "U" payments as Domestic (national)
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If oPayment.Cancel = False And oPayment.Exported = False Then
                                        If bMultiFiles = False Then
                                            ' One Bank only
                                            bExportInvoice = True
                                        Else
                                            ' Check if this oBabelfile ( Payment ) from the oBabelFiles
                                            ' matches the correct subnumber ( A in 11A, B in 11B ) etc
                                            If oPayment.I_Account = sI_Account Then
                                                ' check for sOwnRef character &?
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sTmp = Nothing
                                                End If

                                                If sTmp = sOwnRef Then
                                                    bExportInvoice = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' One qualifying payment is enough to take the whole batch into
                                ' the per-payment loop below.
                                If bExportInvoice = True Then
                                    Exit For
                                End If
                            Next oPayment

                            If bExportInvoice = True Then
                                nCounter = nCounter + 1
                                nCounter2 = 0
                                ' Added 12.11.2009
                                ' bExportOneFile is used to export both domestic (national) and international payments
                                ' within onefile
                                For Each oPayment In oBatch.Payments
                                    bExportOneFile = False
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If oPayment.Cancel = False And oPayment.Exported = False Then
                                            If bMultiFiles = False Then
                                                ' One Bank only
                                                bExportOneFile = True
                                            Else
                                                ' Check if this oBabelfile ( Payment ) from the oBabelFiles
                                                ' matches the correct subnumber ( A in 11A, B in 11B ) etc
                                                If oPayment.I_Account = sI_Account Then
                                                    ' check for sOwnRef character &?
                                                    If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                        sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                    Else
                                                        sTmp = Nothing
                                                    End If

                                                    If sTmp = sOwnRef Then
                                                        bExportOneFile = True
                                                    End If
                                                End If
                                            End If
                                        Else
                                            oPayment.Exported = True
                                        End If
                                    End If
                                    ' For VALMELOR_SWEDEN, PayType "I" payments are never written
                                    ' in either pass.
                                    If UCase(oBabelFile.Special) = "VALMELOR_SWEDEN" And oPayment.PayType = "I" Then
                                        bExportOneFile = False
                                    End If
                                    If bExportOneFile Then
                                        nCounter2 = nCounter2 + 1
                                        ' Non-"I" payments are written only in a domestic pass and
                                        ' "I" payments only in an international pass. A payment
                                        ' that doesn't fit the current pass keeps Exported False,
                                        ' so the second pass can pick it up.
                                        If oPayment.PayType <> "I" Then
                                            ' Only for domestic (national) payments
                                            If bHandlePaymentFile = False Then
                                                ' Check if new file
                                                If CurrencyCode <> oPayment.MON_TransferCurrency Then
                                                    ' new file ( get a new Header record)
                                                    CurrencyCode = oPayment.MON_TransferCurrency

                                                    bFileStartWritten = False

                                                    If nFileNoRecords > 0 Then
                                                        sLine = WriteLevBetFileEnd(oBabelFiles.Item(1))
                                                        oFile.WriteLine(sLine)

                                                        sLine = WriteLevBetFileStart(oBabelFile, oPayment.MON_TransferCurrency, sI_Account)
                                                        oFile.WriteLine(sLine)

                                                        If Not EmptyString(oBatch.REF_Bank) Then
                                                            sLine = WriteLevBetRubrikpost(oBatch)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                        sPayNumber = "0"
                                                        bFileStartWritten = True

                                                    End If
                                                End If
                                                For Each oInvoice In oPayment.Invoices
                                                    sTmpString = ""
                                                    ' An already-exported invoice writes nothing, but it
                                                    ' still updates sPrevE_Account below.
                                                    If oInvoice.Exported = False Then
                                                        ' Payees paid to a bank account, by pay code 160,
                                                        ' 151 or 203, or without any account are referenced
                                                        ' by supplier number. When the account or SupplierNo
                                                        ' differs from the previous invoice, sPayNumber
                                                        ' takes the last five characters of SupplierNo
                                                        ' ("1234567" gives "34567"). Without a SupplierNo it
                                                        ' takes the previous number plus one: "0" gives "1",
                                                        ' after Trim removes the leading space that Str
                                                        ' adds.
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Or oPayment.PayCode = "160" Or oPayment.PayCode = "151" Or oPayment.PayCode = "203" Or Len(Trim(oPayment.E_Account)) = 0 Then
                                                            ' New SupplierNo or new Account ==> New PayNumber
                                                            If oPayment.E_Account <> sPrevE_Account Or oInvoice.SupplierNo <> sPrevSupplierNo Then
                                                                If Not EmptyString(oInvoice.SupplierNo) Then
                                                                    sPayNumber = Right(oInvoice.SupplierNo, 5)
                                                                Else
                                                                    'NBD claims that there must be a PayNumber in the file
                                                                    sPayNumber = Trim(Str(Val(sPayNumber) + 1))
                                                                End If
                                                            End If

                                                        End If
                                                        ' A "40" account record is written once per new
                                                        ' payee (account or supplier change) for pay codes
                                                        ' 151/203, bank-account payees or PayType "S".
                                                        If oPayment.PayCode = "151" Or oPayment.PayCode = "203" Or oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Or oPayment.PayType = "S" Then
                                                            If oPayment.E_Account <> sPrevE_Account Or oInvoice.SupplierNo <> sPrevSupplierNo Then
                                                                sLine = WriteLevBetKontoinsetting(oBatch, oPayment, oInvoice, sTmpString)
                                                                oFile.WriteLine(sLine)
                                                            End If

                                                        End If 'PayCode
                                                        ' Name ("26") and address ("27") records are written
                                                        ' once per new payee for pay codes 160/151 or a
                                                        ' payee without an account.
                                                        If oPayment.PayCode = "160" Or oPayment.PayCode = "151" Or Len(Trim(oPayment.E_Account)) = 0 Then
                                                            If oPayment.E_Account <> sPrevE_Account Or oInvoice.SupplierNo <> sPrevSupplierNo Then
                                                                sLine = WriteLevBetAdressOne(oPayment)
                                                                oFile.WriteLine(sLine)

                                                                ' 160:2 / 151:2
                                                                sLine = WriteLevBetAdressTwo(oPayment)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If ' 160
                                                        If Left(oBabelFile.Special, 8) = "DRANONEX" Then
                                                            ' Adress required at all records even if the payment is domestic
                                                            sLine = WriteLevBetAdressOne(oPayment)
                                                            oFile.WriteLine(sLine)
                                                        End If

                                                        ' Updated only after all three payee-change tests,
                                                        ' so each of them compares against the previous
                                                        ' invoice.
                                                        sPrevSupplierNo = oInvoice.SupplierNo
                                                        ' 30:2 Betalningsmottagarens uppgifter:
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Or oPayment.PayCode = "190" Then
                                                            sLine = WriteLevBetPaymentPlusgirot(oBatch, oPayment, oInvoice, sTmpString)
                                                        Else
                                                            sLine = WriteLevBetPayment(oBatch, oPayment, oInvoice, sTmpString)
                                                        End If
                                                        oFile.WriteLine(sLine)
                                                        ' Text longer than the 25-character field continues
                                                        ' in further records. Each pass writes from the
                                                        ' current start of sTmpString, then drops the first
                                                        ' 50 characters ("25" records) or 35 ("65" records),
                                                        ' and stops once no more than that remains. Example:
                                                        ' 120 characters in "25" records give three records,
                                                        ' starting at characters 1, 51 and 101.
                                                        If Len(sTmpString) > 25 Then
                                                            Do
                                                                ' 32:2 Betalningsmottagarens uppgifter - fortsatt
                                                                'XokNET 14.06.2011
                                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Or oPayment.PayCode = "190" Then
                                                                    sLine = WriteLevBetInfoPlusgirot(oPayment, sTmpString)
                                                                Else
                                                                    sLine = WriteLevBetInfo(oPayment, sTmpString)
                                                                End If

                                                                oFile.WriteLine(sLine)

                                                                ' Changed 28.11.2011
                                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Or oPayment.PayCode = "190" Then
                                                                    If Len(sTmpString) > 35 Then
                                                                        sTmpString = Mid(sTmpString, 36)
                                                                    Else
                                                                        Exit Do
                                                                    End If
                                                                Else
                                                                    If Len(sTmpString) > 50 Then
                                                                        sTmpString = Mid(sTmpString, 51)
                                                                    Else
                                                                        Exit Do
                                                                    End If
                                                                End If
                                                            Loop
                                                        End If
                                                        ' For files imported as Pain002/Pain002_Rejected, a
                                                        ' "49" record carries the payment's StatusText. When
                                                        ' that is empty, it carries the text of the
                                                        ' invoice's last Freetext, because the loop
                                                        ' overwrites and keeps the last one. Nothing is
                                                        ' written if both are empty.
                                                        If oBabelFile.ImportFormat = BabelFiles.FileType.Pain002 Or oBabelFile.ImportFormat = BabelFiles.FileType.Pain002_Rejected Then
                                                            ' From 02.2014 - add Invoice specification ( must have 49 record )
                                                            sTmpString = ""
                                                            If Not EmptyString(oPayment.StatusText) Then
                                                                sTmpString = oPayment.StatusText
                                                            Else
                                                                For Each oFreetext In oInvoice.Freetexts
                                                                    sTmpString = oFreetext.Text
                                                                Next

                                                            End If
                                                            If Not EmptyString(sTmpString) Then
                                                                ' 18.11.2015 - removed space after 49
                                                                oFile.WriteLine("49" & sTmpString)
                                                            End If
                                                        End If
                                                    End If

                                                    ' Kept for every invoice, exported or not, so the
                                                    ' next invoice's payee-change tests compare against
                                                    ' it.
                                                    sPrevE_Account = oPayment.E_Account
                                                    oInvoice.Exported = True
                                                Next
                                                ' The payment is flagged only after all its
                                                ' invoices, so each invoice's own Exported flag
                                                ' decides what gets written.
                                                oPayment.Exported = True
                                            End If
                                        Else
                                            ' International payment
                                            If bHandlePaymentFile Then
                                                ' International layout: for each unexported invoice,
                                                ' a name "2", address "3" and bank "4" record are
                                                ' written, then a "5" or "6" amount record and a "7"
                                                ' Riksbank record. The Freetexts are joined with
                                                ' spaces to form the 25-character text.
                                                For Each oInvoice In oPayment.Invoices
                                                    If oInvoice.Exported = False Then
                                                        ' Each invoice gets a new number here, whereas in
                                                        ' the domestic layout the number changes only with
                                                        ' the payee.
                                                        sPayNumber = Trim(Str(Val(sPayNumber) + 1))
                                                        sLine = WriteLevBetInt_Namnpost(oPayment)
                                                        oFile.WriteLine(sLine)
                                                        sLine = WriteLevBetInt_Adresspost(oPayment)
                                                        oFile.WriteLine(sLine)
                                                        sLine = WriteLevBetInt_Bankpost(oPayment)
                                                        oFile.WriteLine(sLine)

                                                        ' Starts from Nothing; the Trim below removes the
                                                        ' leading space left by the first join.
                                                        sTmpString = Nothing
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sTmpString = sTmpString & " " & Trim(oFreetext.Text)

                                                        Next oFreetext
                                                        sTmpString = Trim(sTmpString)

                                                        ' Negative invoices go out as "5" credit notes and
                                                        ' all others as "6" payment records.
                                                        If oInvoice.MON_InvoiceAmount < 0 Then
                                                            sLine = WriteLevBetInt_Kreditnotpost(oPayment, oInvoice, sTmpString, False)
                                                        Else
                                                            sLine = WriteLevBetInt_Betalningspost(oPayment, oInvoice, sTmpString, False)
                                                        End If
                                                        oFile.WriteLine(sLine)
                                                        sLine = WriteLevBetInt_Riksbankpost(oInvoice)
                                                        oFile.WriteLine(sLine)
                                                        ' With UseReturnFiles and an invoice REF_Own, the
                                                        ' amount record and its "7" record are repeated with
                                                        ' REF_Own as the text and zero amounts. The
                                                        ' bZeroAmount flag keeps the copy out of the sums,
                                                        ' but it still counts as records.
                                                        If oBabelFile.UseReturnFiles Then
                                                            If Not EmptyString(oInvoice.REF_Own) Then
                                                                ' Export information about this invoice as a zero-amount entry
                                                                If oInvoice.MON_InvoiceAmount < 0 Then
                                                                    sLine = WriteLevBetInt_Kreditnotpost(oPayment, oInvoice, oInvoice.REF_Own, True)
                                                                Else
                                                                    sLine = WriteLevBetInt_Betalningspost(oPayment, oInvoice, oInvoice.REF_Own, True)
                                                                End If
                                                                oFile.WriteLine(sLine)
                                                                sLine = WriteLevBetInt_Riksbankpost(oInvoice)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If

                                                        oInvoice.Exported = True
                                                    End If

                                                Next oInvoice
                                                oPayment.Exported = True
                                            End If
                                        End If 'If oPayment.PayType <> "I" Then

                                    End If

                                Next oPayment
                            End If

                        Next oBatch

                    End If
                Next oBabelFile

                ' Closes the last open section of this pass: with the "9" trailer in the
                ' international layout and the "29" trailer in the domestic one.
                If nFileNoRecords > 0 Then
                    If bHandlePaymentFile = True Then
                        sLine = WriteLevBetInt_Avstamningspost(oBabelFiles.Item(1))
                    Else
                        sLine = WriteLevBetFileEnd(oBabelFiles.Item(1))
                    End If
                    oFile.WriteLine(sLine)
                End If

                ' After a domestic pass with "I" payments waiting (bStandardPayment), the loop
                ' runs again in the international layout. Clearing bFileStartWritten makes the
                ' first qualifying file write a "0" opener, which resets the sums and count.
                ' Payments written in the first pass are already Exported and drop out.
                If bHandlePaymentFile = True Then

                    Exit Do
                Else

                    If bStandardPayment = True Then
                        ' Start over and export all standard payments
                        bHandlePaymentFile = True
                        bFileStartWritten = False
                    Else
                        Exit Do
                    End If

                End If

            Loop

            ' For VALMELOR_SWEDEN and ZENMETOR_SE, as read from the first file, a run whose last
            ' section counted no records deletes the output file, even one that existed before the
            ' call.
            If UCase(oBabelFiles.Item(1).Special) = "VALMELOR_SWEDEN" Or UCase(oBabelFiles.Item(1).Special) = "ZENMETOR_SE" Then
                If nFileNoRecords = 0 Then
                    ' delete old file that might be existing even if no records are exported
                    If Len(Dir(sFilenameOut)) > 0 Then
                        Kill(sFilenameOut)
                    End If
                End If
            End If

        Catch ex As Exception

            ' Wraps any failure with the function name, the payment in hand and the output path,
            ' so the caller can tell which payment stopped the export.
            Throw New Payment.PaymentException("Function: WriteLeverantorsBetalningar" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Runs on success and on failure alike, so the stream is always closed before the
            ' function returns or rethrows.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing

            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when no exception was thrown, so the result is always True.
        WriteLeverantorsBetalningar = True

    End Function

	
	''' <summary>
	''' Builds the domestic "11" opening record and starts a new section: the sums and record count
	''' go back to zero, and the 10-digit debit account is kept in sHeaderAccount for the matching
	''' "29" trailer. The account comes from Cargo.I_Account for VALMELOR_SWEDEN, ZENMETOR_SE and
	''' DRANONEX_RETURN, from the caller's sI_Account for SYSAVIK_RETURN, and otherwise from the
	''' file's first payment. Dashes and spaces are removed and the result is left-padded with
	''' zeros: "5050-1055" becomes "0050501055".
	''' </summary>
	Function WriteLevBetFileStart(ByVal oBabelFile As BabelFile, ByVal sCurrency As String, ByVal sI_Account As String) As String
		nFileSumAmount = 0
		nFileSumAmountSEK = 0
		nFileNoRecords = 0
		
		WriteLevBetFileStart = "11"
		
		' With no batch or no payment, only "11" is handed to PadLine.
		If oBabelFile.Batches.Count > 0 Then
            If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
                If oBabelFile.Special = "VALMELOR_SWEDEN" Or oBabelFile.Special = "ZENMETOR_SE" Or oBabelFile.Special = "DRANONEX_RETURN" Then
                    WriteLevBetFileStart = WriteLevBetFileStart & PadLeft(Replace(Replace(oBabelFile.Cargo.I_Account, "-", ""), " ", ""), 10, "0")
                    sHeaderAccount = PadLeft(Replace(Replace(oBabelFile.Cargo.I_Account, "-", ""), " ", ""), 10, "0")
                ElseIf oBabelFile.Special = "SYSAVIK_RETURN" Then
                    WriteLevBetFileStart = WriteLevBetFileStart & PadLeft(Replace(Replace(sI_Account, "-", ""), " ", ""), 10, "0")
                    sHeaderAccount = PadLeft(Replace(Replace(sI_Account, "-", ""), " ", ""), 10, "0")
                Else
                    WriteLevBetFileStart = WriteLevBetFileStart & PadLeft(Replace(Replace(oBabelFile.Batches.Item(1).Payments.Item(1).I_Account, "-", ""), " ", ""), 10, "0")
                    sHeaderAccount = PadLeft(Replace(Replace(oBabelFile.Batches.Item(1).Payments.Item(1).I_Account, "-", ""), " ", ""), 10, "0")
                End If

                ' Skrivdatum
                WriteLevBetFileStart = WriteLevBetFileStart & Format(System.DateTime.Today, "yyMMdd")
                ' Status
                WriteLevBetFileStart = WriteLevBetFileStart & "LEVERANTÖRSBETALNINGAR"

                Dim sTmp As String

                ' Betaldatum.
                'New rule pr 13.05.2008
                If oBabelFile.StatusCode = "02" Then
                    ' Stays six spaces if the file turns out to have no payment.
                    sTmp = Space(6)

                    If oBabelFile.Batches.Count > 0 Then
                        If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
                            sTmp = oBabelFile.Batches.Item(1).Payments.Item(1).DATE_Payment

                            ' assume date_payment as 20080625
                            ' ->> strip off 1st two digits of year, e.g 080625
                            sTmp = Mid(sTmp, 3)

                        End If

                    End If
                    WriteLevBetFileStart = WriteLevBetFileStart & sTmp
                    WriteLevBetFileStart = WriteLevBetFileStart & "1"
                    WriteLevBetFileStart = WriteLevBetFileStart & Space(12)
                Else
                    ' Release OK
                    WriteLevBetFileStart = WriteLevBetFileStart & Space(6)
                    If Not oBabelFile.StatusCode = "00" And Not oBabelFile.StatusCode = "01" Then
                        WriteLevBetFileStart = WriteLevBetFileStart & "6"
                        WriteLevBetFileStart = WriteLevBetFileStart & Space(12)
                    Else
                        WriteLevBetFileStart = WriteLevBetFileStart & Space(13)
                    End If
                End If

                ' DRANONEX_RETURN takes the first payment's currency, padded with "0" to three
                ' characters. All others write SEK.
                If oBabelFile.Special = "DRANONEX_RETURN" Then
                    WriteLevBetFileStart = WriteLevBetFileStart & PadRight(oBabelFile.Batches.Item(1).Payments.Item(1).MON_TransferCurrency, 3, "0")
                Else
                    ' Valuta
                    WriteLevBetFileStart = WriteLevBetFileStart & "SEK"

                End If
                WriteLevBetFileStart = WriteLevBetFileStart & Space(18)

            End If
        End If
        WriteLevBetFileStart = PadLine(WriteLevBetFileStart, 80, "0")
		
	End Function
	
    ''' <summary>
    ''' Builds the domestic payment record and adds the invoice to the section sums and count, which
    ''' WriteLevBetFileEnd later writes. sTxt is ByRef and returns the text used, so the caller can
    ''' continue it in "25" records. The fields are 2+10+25+12+11+20 = 80 characters.
    ''' </summary>
    Public Function WriteLevBetPayment(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByRef sTxt As String) As String
        Dim oFreetext As Freetext
        Dim bInternetPayment As Boolean

        ' The internet type applies only when the payment total is negative and either the pay
        ' code is 177 or the bb_utils integrator check returns True.
        If oPayment.MON_InvoiceAmount < 0 Then
            If oPayment.PayCode = "177" Then
                bInternetPayment = True
            End If
            If bb_utils.IsThisVismaIntegrator() Then
                bInternetPayment = True
            End If
        Else
            bInternetPayment = False
        End If

        nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
        nFileSumAmountSEK = nFileSumAmountSEK + oInvoice.MON_LocalAmount
        nFileNoRecords = nFileNoRecords + 1

        sTxt = Nothing
        ' Unique_Id, when set, replaces the Freetexts. Otherwise the Freetexts are joined with
        ' single spaces, with the batch's REF_Bank cut out of each.
        If EmptyString(oInvoice.Unique_Id) Then
            For Each oFreetext In oInvoice.Freetexts
                If EmptyString(oBatch.REF_Bank) Then
                    sTxt = sTxt & " " & Trim(oFreetext.Text)
                Else
                    sTxt = sTxt & " " & Trim(Replace(oFreetext.Text, oBatch.REF_Bank, ""))
                End If
            Next oFreetext
        Else
            sTxt = oInvoice.Unique_Id
        End If

        sTxt = Trim(sTxt)

        ' Innehållstyp
        If bInternetPayment Then
            WriteLevBetPayment = "16"
        ElseIf oInvoice.MON_InvoiceAmount >= 0 Then
            WriteLevBetPayment = "14"
        Else
            If oPayment.Cargo.Special = "DRANEREL_RETURN" Then
                WriteLevBetPayment = "16"
            Else
                WriteLevBetPayment = "15"
            End If
        End If

        ' aabbcccccccccc
        If oPayment.E_AccountType <> BabelFiles.AccountType.SE_Bankaccount And Len(Trim(oPayment.E_Account)) > 0 And oPayment.PayCode <> "151" And oPayment.PayCode <> "203" Then
            ' Use the Account as PayNumber in BgMax
            WriteLevBetPayment = WriteLevBetPayment & PadLeft(Replace(oPayment.E_Account, "-", ""), 10, "0")
        Else
            ' 2 Reserv
            ' 2 Cifferkombination för banktyp
            ' 10 blank
            WriteLevBetPayment = WriteLevBetPayment & "0000"
            ' xvNumberOfXVBetalninger
            WriteLevBetPayment = WriteLevBetPayment & PadLeft(sPayNumber, 5, "0") & " "

        End If
        WriteLevBetPayment = WriteLevBetPayment & PadRight(sTxt, 25, " ")


        ' yyyyyyyyyyyyo
        WriteLevBetPayment = WriteLevBetPayment & PadLeft(Str(System.Math.Abs(CDbl(oInvoice.MON_InvoiceAmount))), 12, "0")

        ' Täcknings-/avräkningsspec  (T sid 10, A sid 16-17).
        'U = Ursprungsval, vid uppdaterad avräkning
        '0 = Skickas ej
        If oPayment.StatusCode = "02" Then
            WriteLevBetPayment = WriteLevBetPayment & "0"
            WriteLevBetPayment = WriteLevBetPayment & "0000000000"

        Else

            If bInternetPayment = True Then
                WriteLevBetPayment = WriteLevBetPayment & Mid(oPayment.DATE_Payment, 3, 6)
            Else
                WriteLevBetPayment = WriteLevBetPayment & Mid(oPayment.DATE_Payment, 3, 6)

            End If
            WriteLevBetPayment = WriteLevBetPayment & Space(5)

        End If

        ' 20 Betalarens referens
        If Not EmptyString(oInvoice.REF_Own) Then
            WriteLevBetPayment = WriteLevBetPayment & PadRight(oInvoice.REF_Own, 20, " ")
        Else
            WriteLevBetPayment = WriteLevBetPayment & PadRight(oPayment.REF_Own, 20, " ")
        End If



    End Function
	
	''' <summary>
	''' Builds the "40" account record for a bank-account payee, keyed by sPayNumber. E_Account is
	''' split after its fourth character: the first four are written as they stand and the rest is
	''' left-padded to 12 with zeros, so "8327123456" gives "8327" and "000000123456". sTxt is ByVal
	''' and rebuilt here from the Freetexts, so the caller's text is unchanged. Neither the sums nor
	''' the record count change.
	''' </summary>
	Function WriteLevBetKontoinsetting(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sTxt As String) As String
		Dim oFreetext As Freetext
		
        ' Special answer from DanskeBank 10.02.2005
        sTxt = Nothing
        For Each oFreetext In oInvoice.Freetexts
            If EmptyString(oBatch.REF_Bank) Then
                sTxt = sTxt & " " & Trim(oFreetext.Text)
            Else
                sTxt = sTxt & " " & Trim(Replace(oFreetext.Text, oBatch.REF_Bank, ""))
            End If
        Next oFreetext
		sTxt = Trim(sTxt)
		
		' Reserv
		WriteLevBetKontoinsetting = "40"
		' 4 Cifferkombination för banktyp
		WriteLevBetKontoinsetting = WriteLevBetKontoinsetting & "0000"
		' xvNumberOfXVBetalninger
		WriteLevBetKontoinsetting = WriteLevBetKontoinsetting & PadLeft(sPayNumber, 5, "0") & " "
		'aabbcccccccccc
		WriteLevBetKontoinsetting = WriteLevBetKontoinsetting & Left(oPayment.E_Account, 4) & PadLeft(Mid(oPayment.E_Account, 5), 12, "0")
        ' Text_E_Statement takes precedence over the Freetext. Either one is right-padded with "0"
        ' to 12 characters.
        If Not EmptyString(oPayment.Text_E_Statement) Then
            WriteLevBetKontoinsetting = WriteLevBetKontoinsetting & PadRight(oPayment.Text_E_Statement, 12, "0")
        Else
            WriteLevBetKontoinsetting = WriteLevBetKontoinsetting & PadRight(sTxt, 12, "0")
        End If
		' Pay code 203 is flagged with "L" in this position; every other code leaves a space.
		If oPayment.PayCode = "203" Then
			WriteLevBetKontoinsetting = WriteLevBetKontoinsetting & "L"
		Else
			WriteLevBetKontoinsetting = WriteLevBetKontoinsetting & " "
		End If
		' Reserv
		WriteLevBetKontoinsetting = PadRight(WriteLevBetKontoinsetting, 80, " ")
		
	End Function
	
	''' <summary>
	''' Continuation record "25" for text beyond the payment record's 25 characters; the main loop
	''' passes it the remaining text. Without E_Account it uses the same "0000"+sPayNumber+space key
	''' as the payment record, so the layout is 2+10+50+18 = 80.
	''' </summary>
	Function WriteLevBetInfo(ByVal oPayment As Payment, ByVal sTxt As String) As String
		
		' Reserv
		WriteLevBetInfo = "25"
		
		If Len(oPayment.E_Account) > 0 Then
			WriteLevBetInfo = WriteLevBetInfo & PadLeft(Replace(oPayment.E_Account, "-", ""), 10, "0")
		Else
			WriteLevBetInfo = WriteLevBetInfo & "0000"
			WriteLevBetInfo = WriteLevBetInfo & PadLeft(sPayNumber, 5, "0") & " "
		End If
		WriteLevBetInfo = WriteLevBetInfo & PadRight(sTxt, 50, " ")
		'Reserv
		WriteLevBetInfo = WriteLevBetInfo & Space(18)
		
	End Function
	
	''' <summary>
	''' Name record "26": the upper-cased payee name in 35 characters after the sPayNumber key,
	''' 2+4+6+35+33 = 80. Not counted in nFileNoRecords.
	''' </summary>
	Function WriteLevBetAdressOne(ByVal oPayment As Payment) As String
		Dim sTxt As String
		
		' Reserv
		WriteLevBetAdressOne = "26"
		' 4 Cifferkombination för banktyp
		WriteLevBetAdressOne = WriteLevBetAdressOne & "0000"
		' xvNumberOfXVBetalninger
		' 5 Leverantörsnummer
		WriteLevBetAdressOne = WriteLevBetAdressOne & PadLeft(sPayNumber, 5, "0") & " "
		sTxt = UCase(oPayment.E_Name)
		WriteLevBetAdressOne = WriteLevBetAdressOne & PadRight(sTxt, 35, " ")
		
		WriteLevBetAdressOne = WriteLevBetAdressOne & Space(33)
		
	End Function
	
	''' <summary>
	''' Address record "27": street, a 5-character zip and a 20-character city, all upper-cased,
	''' 2+4+6+35+5+20+8 = 80. Not counted in nFileNoRecords.
	''' </summary>
	Function WriteLevBetAdressTwo(ByVal oPayment As Payment) As String
		
		' Reserv
		WriteLevBetAdressTwo = "27"
		' 4 Cifferkombination för banktyp
		WriteLevBetAdressTwo = WriteLevBetAdressTwo & "0000"
		' xvNumberOfXVBetalninger
		' 5 Leverantörsnummer
		WriteLevBetAdressTwo = WriteLevBetAdressTwo & PadLeft(sPayNumber, 5, "0") & " "
		' E_Adr1 is used if it has any non-blank text, and E_Adr2 otherwise.
		If Len(Trim(UCase(oPayment.E_Adr1))) > 0 Then
			WriteLevBetAdressTwo = WriteLevBetAdressTwo & PadRight(UCase(oPayment.E_Adr1), 35, " ")
		Else
			WriteLevBetAdressTwo = WriteLevBetAdressTwo & PadRight(UCase(oPayment.E_Adr2), 35, " ")
		End If
		' 5
		WriteLevBetAdressTwo = WriteLevBetAdressTwo & PadRight(UCase(oPayment.E_Zip), 5, " ")
		' 20
        If Len(oPayment.E_City) > 1 Then
            WriteLevBetAdressTwo = WriteLevBetAdressTwo & PadRight(UCase(oPayment.E_City), 20, " ")
        Else
            WriteLevBetAdressTwo = WriteLevBetAdressTwo & PadRight(UCase(oPayment.E_Adr2), 20, " ")
        End If
		WriteLevBetAdressTwo = WriteLevBetAdressTwo & Space(8)
		
	End Function
	
    ''' <summary>
    ''' Domestic "29" trailer closing the current section. It writes the header's account from
    ''' sHeaderAccount, the number of payment records counted since WriteLevBetFileStart in 8
    ''' digits, and the absolute sum in 12, followed by "-" for a negative sum and a space
    ''' otherwise. A sum of -500 is written as 500 followed by "-". The file passed in is only
    ''' checked for having a payment.
    ''' </summary>
    Function WriteLevBetFileEnd(ByVal oBabelFile As BabelFile) As String

        WriteLevBetFileEnd = "29"

        ' Summapost (T sid 12, A sid 17-18).
        If oBabelFile.Batches.Count > 0 Then
            If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
                WriteLevBetFileEnd = WriteLevBetFileEnd & sHeaderAccount
                ' Antalet poster som ingår
                WriteLevBetFileEnd = WriteLevBetFileEnd & PadLeft(Str(nFileNoRecords), 8, "0")
                WriteLevBetFileEnd = WriteLevBetFileEnd & PadLeft(Str(System.Math.Abs(nFileSumAmount)), 12, "0")
                If nFileSumAmount < 0 Then
                    WriteLevBetFileEnd = WriteLevBetFileEnd & "-"
                Else
                    WriteLevBetFileEnd = WriteLevBetFileEnd & " "
                End If
            End If
        End If

        WriteLevBetFileEnd = PadLine(WriteLevBetFileEnd, 80, " ")

    End Function
	
	''' <summary>
	''' International opener "0": starts a new section with zero sums and a record count of 1,
	''' because this record counts itself. It holds the first payment's debit account in 8 digits,
	''' today's date, and the payer's name and zip/city from the profile when one is in use,
	''' 1+8+6+22+35+6+1+1 = 80.
	''' </summary>
	Function WriteLevBetInt_Anvandarpost(ByVal oBabelFile As BabelFile) As String
		nFileSumAmount = 0
		nFileSumAmountSEK = 0
		nFileNoRecords = 1
		
		WriteLevBetInt_Anvandarpost = "0"
		
		If oBabelFile.Batches.Count > 0 Then
			If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
				' Debet av konto
				WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & PadLeft(Replace(Replace(oBabelFile.Batches.Item(1).Payments.Item(1).I_Account, "-", ""), " ", ""), 8, "0")
				' Datum transaktionen
				WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & Format(System.DateTime.Today, "yyMMdd")
				If oBabelFile.VB_ProfileInUse Then
					' Betalarens namn
					WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & PadRight(oBabelFile.VB_Profile.CompanyName, 22, " ")
					WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & PadRight(oBabelFile.VB_Profile.CompanyZip & " " & oBabelFile.VB_Profile.CompanyCity, 35, " ")
				Else
                    ' Without a profile, the bb_utils integrator check selects the name stored on
                    ' the file; otherwise both payer fields stay blank.
                    If bb_utils.IsThisVismaIntegrator() Then
                        ' Betalarens namn
                        WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & PadRight(oBabelFile.Visma_FrmName, 22, " ")
                        WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & Space(35)
                    Else
                        'July 2009
                        ' Betalarens namn
                        WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & Space(22)
                        WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & Space(35)
                    End If
				End If
				WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & Space(6)
				' Avsändande bankgironummer
				WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & "2"
				WriteLevBetInt_Anvandarpost = WriteLevBetInt_Anvandarpost & Space(1)
				
			End If
		End If
		
        WriteLevBetInt_Anvandarpost = PadLine(WriteLevBetInt_Anvandarpost, 80, " ")
		
	End Function
	
	''' <summary>
	''' International name record "2". Its 7-digit reference is the first invoice's SupplierNo, or
	''' sPayNumber when that is empty, and the "3" and "4" records use the same key. The layout is
	''' 1+7+30+35+7 = 80.
	''' </summary>
	Public Function WriteLevBetInt_Namnpost(ByVal oPayment As Payment) As String
		
		' Inkrementerar nFileNoRecords sid 12, A sid 18-19.
		nFileNoRecords = nFileNoRecords + 1
		
		WriteLevBetInt_Namnpost = "2"
		
		' Referens identitet
        If Not EmptyString(oPayment.Invoices.Item(1).SupplierNo) Then
            ' 18.05.2007
            WriteLevBetInt_Namnpost = WriteLevBetInt_Namnpost & PadLeft(oPayment.Invoices.Item(1).SupplierNo, 7, "0")
        Else
            WriteLevBetInt_Namnpost = WriteLevBetInt_Namnpost & PadLeft(sPayNumber, 7, "0")
        End If
		
		WriteLevBetInt_Namnpost = WriteLevBetInt_Namnpost & PadRight(UCase(oPayment.E_Name), 30, " ")
		WriteLevBetInt_Namnpost = WriteLevBetInt_Namnpost & Space(35)
		WriteLevBetInt_Namnpost = WriteLevBetInt_Namnpost & Space(7)
		
		WriteLevBetInt_Namnpost = PadLine(WriteLevBetInt_Namnpost, 80, " ")
		
	End Function
	
	''' <summary>
	''' Address record "3": two address lines, a currency flag ("0" when MON_AccountCurrency is SEK
	''' or empty, "1" otherwise), the 2-letter country, then fee, country-connection and priority
	''' codes, 1+7+30+35+1+2+1+1+1+1 = 80.
	''' </summary>
	Function WriteLevBetInt_Adresspost(ByVal oPayment As Payment) As String
		
		' Inkrementerar nFileNoRecords sid 12, A sid 18-19.
		nFileNoRecords = nFileNoRecords + 1
		
		WriteLevBetInt_Adresspost = "3"
		
        ' Referens identitet
        If Not EmptyString(oPayment.Invoices.Item(1).SupplierNo) Then
            ' 18.05.2007
            WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & PadLeft(oPayment.Invoices.Item(1).SupplierNo, 7, "0")
		Else
			WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & PadLeft(sPayNumber, 7, "0")
		End If
		
		WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & PadRight(UCase(oPayment.E_Adr1), 30, " ")
		' The second address field takes E_Adr3 when it is not blank, and E_Adr2 otherwise.
		If Len(Trim(oPayment.E_Adr3)) > 0 Then
			WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & PadRight(UCase(oPayment.E_Adr3), 35, " ")
		Else
			WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & PadRight(UCase(oPayment.E_Adr2), 35, " ")
		End If
		
		If oPayment.MON_AccountCurrency = "SEK" Or oPayment.MON_AccountCurrency = "" Then
			' Em.ty Motval. i SEK
			WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "0"
		Else
			' Em. Motval. i främmande valuta
			WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "1"
		End If
		
		WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & PadRight(UCase(oPayment.E_CountryCode), 2, " ")
		' Land(?) site 37
		WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & " "
		
		' Fee code: for SPISU, "0" when ChargeMeAbroad and "2" otherwise. For other types, "3"
		' when ChargeMeAbroad, "2" when neither flag is set, and "0" when only ChargeMeDomestic is
		' set.
		If eFileType = BabelFiles.FileType.SPISU Then
			' Avgift till (R site 38, A sid 20)
			If oPayment.MON_ChargeMeAbroad Then
				WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "0"
			Else
				WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "2"
			End If
		Else
			If oPayment.MON_ChargeMeAbroad Then
				' Sändaren betalar hela avgiften(T site 39).
				WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "3"
			Else
				' Mottagaren betalar avgiften i utlandet(T site 38).
                If Not oPayment.MON_ChargeMeDomestic Then
                    ' Delad avgift:
                    ' Sändaren betalar avgiften i hemlandet och mottagaren betalar avgiften i utlandet (A site 20).
                    WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "2"
                Else
                    WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "0"
                End If
			End If
		End If
		
		If eFileType = BabelFiles.FileType.SPISU Then
			' Land inkoppling site 40
			WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & " "
		Else
			' Em.ty Lands inkoppling(B site 40, A sid 20) (Endast vid växlingsåterbetalningar).
			WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "1"
		End If
		
		' Priority takes precedence over ToOwnAccount when both are set.
		If oPayment.Priority = True Then
			' Express
			WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "1"
		ElseIf oPayment.ToOwnAccount = True Then
			' Egentransferering
			WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "2"
		Else
			' Ingen angivelse(B site 41, A sid 20).
			WriteLevBetInt_Adresspost = WriteLevBetInt_Adresspost & "0"
		End If
		
	End Function
	
    ''' <summary>
    ''' Bank record "4": the SWIFT code in 12 characters, the payee account without spaces in 30,
    ''' then 30 for a branch number, 1+7+12+30+30 = 80.
    ''' </summary>
    Function WriteLevBetInt_Bankpost(ByVal oPayment As Payment) As String

        ' Inkrementerar nFileNoRecords sid 12, A sid 18-19.
        nFileNoRecords = nFileNoRecords + 1

        WriteLevBetInt_Bankpost = "4"

        ' Referens identitet
        If Not EmptyString(oPayment.Invoices.Item(1).SupplierNo) Then
            ' 18.05.2007
            WriteLevBetInt_Bankpost = WriteLevBetInt_Bankpost & PadLeft(oPayment.Invoices.Item(1).SupplierNo, 7, "0")
		Else
			WriteLevBetInt_Bankpost = WriteLevBetInt_Bankpost & PadLeft(sPayNumber, 7, "0")
		End If

        WriteLevBetInt_Bankpost = WriteLevBetInt_Bankpost & PadRight(oPayment.BANK_SWIFTCode, 12, " ")
        WriteLevBetInt_Bankpost = WriteLevBetInt_Bankpost & PadRight(Replace(oPayment.E_Account, " ", ""), 30, " ")

        ' Avsändarbank
        If oPayment.BANK_CountryCode = "AU" Or oPayment.BANK_CountryCode = "CA" Or oPayment.BANK_CountryCode = "NZ" Or oPayment.BANK_CountryCode = "SG" Or oPayment.BANK_CountryCode = "ZA" Or oPayment.BANK_CountryCode = "GB" _
        Or oPayment.BANK_CountryCode = "TR" Or oPayment.BANK_CountryCode = "US" Then
            ' Special branches
            If vb_Utils.IsIBANNumber(oPayment.E_Account, False, False, "") Then
                WriteLevBetInt_Bankpost = WriteLevBetInt_Bankpost & Space(30)
            Else
                WriteLevBetInt_Bankpost = WriteLevBetInt_Bankpost & PadRight(Replace(oPayment.BANK_BranchNo, " ", ""), 30, " ")
            End If
        Else
            WriteLevBetInt_Bankpost = WriteLevBetInt_Bankpost & Space(30)
        End If

    End Function
	
    ''' <summary>
    ''' Credit-note record "5" for a negative invoice. The signed amounts are added to the sums
    ''' unless bZeroAmount is set, but the record count always rises. Both amounts are written
    ''' unsigned with the last digit replaced by a letter: 0 becomes "-" and 1 to 9 become "J" to
    ''' "R", so a local amount of -12345 gives "1234N", padded to 11. The layout is
    ''' 1+7+25+11+10+3+6+1+1+13+1+1 = 80.
    ''' </summary>
    Function WriteLevBetInt_Kreditnotpost(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sTxt As String, ByVal bZeroAmount As Boolean) As String
        Dim sAmount As String

        If Not bZeroAmount Then
            nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
            nFileSumAmountSEK = nFileSumAmountSEK + oInvoice.MON_LocalAmount
        End If
        nFileNoRecords = nFileNoRecords + 1

        WriteLevBetInt_Kreditnotpost = "5"

        ' Referens identitet
        If Not EmptyString(oInvoice.SupplierNo) Then
            WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & PadLeft(oInvoice.SupplierNo, 7, "0")
		Else
			WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & PadLeft(sPayNumber, 7, "0")
		End If
        WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & PadRight(sTxt, 25, " ")

        ' Nominellt belopp site 50, A & B sid 21 ( 13 siffror, eventuell negativt tecken ).
        sAmount = LTrim(Str(Math.Abs(CDbl(oInvoice.MON_LocalAmount))))
        Select Case Right(sAmount, 1)
            Case "0"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "-"
            Case "1"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "J"
            Case "2"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "K"
            Case "3"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "L"
            Case "4"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "M"
            Case "5"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "N"
            Case "6"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "O"
            Case "7"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "P"
            Case "8"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "Q"
            Case "9"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "R"
        End Select

        ' Replaces the encoded amount, so a zero-amount copy writes only zeros in this field.
        If bZeroAmount Then
            sAmount = CStr(0)
        End If


        WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & PadLeft(sAmount, 11, "0")

        ' Reservfält
        WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & StrDup(10, "0")
        ' Valuta data
        WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
        WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & Mid(oPayment.DATE_Payment, 3, 6)
        WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & Space(1)
        ' Återbetalning
        WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & Space(1)

        'Belopp i valuta site 55, A sid 22 (13 siffror, eventuell negativt tecken).

        sAmount = LTrim(Str(System.Math.Abs(CDbl(oInvoice.MON_InvoiceAmount))))
        Select Case Right(sAmount, 1)
            Case "0"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "-"
            Case "1"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "J"
            Case "2"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "K"
            Case "3"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "L"
            Case "4"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "M"
            Case "5"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "N"
            Case "6"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "O"
            Case "7"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "P"
            Case "8"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "Q"
            Case "9"
                sAmount = Left(sAmount, Len(sAmount) - 1) & "R"
        End Select

        If bZeroAmount Then
            sAmount = CStr(0)
        End If
        WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & PadLeft(sAmount, 13, "0")

        ' Reserv
        WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & " "
        ' Giro till Bank site 56 ( 0 = Med postgirokonto, 1 = Direkt till bankkonto ).
        'XokNET - 26.03.2012 - changed to zero
        WriteLevBetInt_Kreditnotpost = WriteLevBetInt_Kreditnotpost & "0"

    End Function
	
    ''' <summary>
    ''' Payment record "6", the positive counterpart of "5": the same key and text, the local amount
    ''' via CStr in 11, ten zeros, the currency and payment date, then the invoice-currency amount
    ''' in 13, without the letter encoding. The layout is 1+7+25+11+10+3+6+1+1+13+1+1 = 80.
    ''' </summary>
    Function WriteLevBetInt_Betalningspost(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sTxt As String, ByVal bZeroAmount As Boolean) As String
        Dim sAmount As String

        If Not bZeroAmount Then
            ' Total belopp(T sid 32).
            nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
            ' A sid 24 Nominellt beloppSumma, nominellt SEK site 60.
            nFileSumAmountSEK = nFileSumAmountSEK + oInvoice.MON_LocalAmount
        End If
        nFileNoRecords = nFileNoRecords + 1

        WriteLevBetInt_Betalningspost = "6"

        If Not EmptyString(oInvoice.SupplierNo) Then
            WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & PadLeft(oInvoice.SupplierNo, 7, "0")
		Else
			WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & PadLeft(sPayNumber, 7, "0")
		End If

        WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & PadRight(sTxt, 25, " ")
        ' bZeroAmount writes zeros in both amount fields and leaves the sums alone, so a
        ' reference-only copy doesn't change the trailer totals.
        If bZeroAmount Then
            WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & StrDup(11, "0")
        Else
            WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & PadLeft(CStr(oInvoice.MON_LocalAmount), 11, "0")
        End If
        WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & StrDup(10, "0")

        ' A sid 24 Betalningsdatum, DatBekXACT_ Datum likvido Formatering ÅMMDD site 63.
        WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
        WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & Mid(oPayment.DATE_Payment, 3, 6)
        WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & "0"
        'Valutakurs (A site 26, T site 64).
        WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & Space(1)


        sAmount = Str(System.Math.Abs(CDbl(oInvoice.MON_InvoiceAmount)))
        If bZeroAmount Then
            sAmount = CStr(0)
        End If

        WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & PadLeft(sAmount, 13, "0")

        ' Reserv
        WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & " "
        WriteLevBetInt_Betalningspost = WriteLevBetInt_Betalningspost & "0"

    End Function
	
    ''' <summary>
    ''' Record "7", written after each "5"/"6", carrying the invoice's STATEBANK_Code right-aligned
    ''' in 3 characters, 1+7+3+69 = 80.
    ''' </summary>
    Function WriteLevBetInt_Riksbankpost(ByVal oInvoice As Invoice) As String

        nFileNoRecords = nFileNoRecords + 1

        WriteLevBetInt_Riksbankpost = "7"

        ' Referens identitet
        If Not EmptyString(oInvoice.SupplierNo) Then
            WriteLevBetInt_Riksbankpost = WriteLevBetInt_Riksbankpost & PadLeft(oInvoice.SupplierNo, 7, "0")
        Else
            WriteLevBetInt_Riksbankpost = WriteLevBetInt_Riksbankpost & PadLeft(sPayNumber, 7, "0")
        End If

        WriteLevBetInt_Riksbankpost = WriteLevBetInt_Riksbankpost & PadLeft(Trim(oInvoice.STATEBANK_Code), 3, " ")

        WriteLevBetInt_Riksbankpost = WriteLevBetInt_Riksbankpost & Space(69)

    End Function
	
	''' <summary>
	''' International trailer "9". It counts itself, then writes the debit account (8), the
	''' local-currency sum (12), the record count (12) and the invoice-currency sum (15); Option
	''' Strict Off turns the numbers into text implicitly. For one invoice without return copies,
	''' the count is 1 for "0", 5 for "2" to "7" and 1 for this record, which gives 7. The layout is
	''' 1+8+12+10+12+12+8+15+2 = 80.
	''' </summary>
	Function WriteLevBetInt_Avstamningspost(ByVal oBabelFile As BabelFile) As String
		nFileNoRecords = nFileNoRecords + 1
		
		WriteLevBetInt_Avstamningspost = "9"
		
		If oBabelFile.Batches.Count > 0 Then
			If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
				' Betalarens bankgironummer eller postgironummer.
				WriteLevBetInt_Avstamningspost = WriteLevBetInt_Avstamningspost & PadLeft(Replace(Replace(oBabelFile.Batches.Item(1).Payments.Item(1).I_Account, "-", ""), " ", ""), 8, "0")
				' Debetbelopp i betalarens kontovaluta, SEK.
				WriteLevBetInt_Avstamningspost = WriteLevBetInt_Avstamningspost & PadLeft(nFileSumAmountSEK, 12, "0")
				WriteLevBetInt_Avstamningspost = WriteLevBetInt_Avstamningspost & Space(10)
				' Reserv
				WriteLevBetInt_Avstamningspost = WriteLevBetInt_Avstamningspost & Space(12)
				' Antalet poster
				WriteLevBetInt_Avstamningspost = WriteLevBetInt_Avstamningspost & PadLeft(nFileNoRecords, 12, "0")
				' Reserv
				WriteLevBetInt_Avstamningspost = WriteLevBetInt_Avstamningspost & Space(8)
				' Summa oavrundat belopp .
				WriteLevBetInt_Avstamningspost = WriteLevBetInt_Avstamningspost & PadLeft(nFileSumAmount, 15, "0")
				WriteLevBetInt_Avstamningspost = WriteLevBetInt_Avstamningspost & Space(2)
			End If
		End If
		
        WriteLevBetInt_Avstamningspost = PadLine(WriteLevBetInt_Avstamningspost, 80, "0")
		
	End Function
	
    ''' <summary>
    ''' Heading record "13": the batch's REF_Bank in 78 characters, not counted in nFileNoRecords.
    ''' The payment records cut the same REF_Bank out of their Freetexts.
    ''' </summary>
    Function WriteLevBetRubrikpost(ByVal oBatch As Batch) As String

        WriteLevBetRubrikpost = "13"

        WriteLevBetRubrikpost = WriteLevBetRubrikpost & PadRight(oBatch.REF_Bank, 78, " ")

    End Function
	
    ''' <summary>
    ''' Payment record "54" for PlusGiro payees or pay code 190, laid out like "14" but without the
    ''' status and internet variants, 2+10+25+12+6+5+20 = 80. The sums and count are updated before
    ''' the sign check below.
    ''' </summary>
    Function WriteLevBetPaymentPlusgirot(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByRef sTxt As String) As String
        Dim oFreetext As Freetext

        nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
        ' A sid 24 Nominellt beloppSumma, nominellt SEK site 60.
        nFileSumAmountSEK = nFileSumAmountSEK + oInvoice.MON_LocalAmount
        nFileNoRecords = nFileNoRecords + 1

        sTxt = Nothing
        If EmptyString(oInvoice.Unique_Id) Then
            For Each oFreetext In oInvoice.Freetexts
                If EmptyString(oBatch.REF_Bank) Then
                    sTxt = sTxt & " " & Trim(oFreetext.Text)
                Else
                    sTxt = sTxt & " " & Trim(Replace(oFreetext.Text, oBatch.REF_Bank, ""))
                End If
            Next oFreetext
        Else
            sTxt = oInvoice.Unique_Id
        End If

        sTxt = Trim(sTxt)

        'INNEHÅLLSTYP (Site 3-4)

        If oInvoice.MON_InvoiceAmount >= 0 Then
            WriteLevBetPaymentPlusgirot = "54"
        Else
            Err.Raise(12005, "WriteLevBetPaymentPlusgirot", LRS(12005, Nothing, Nothing, Nothing) & vbCrLf & vbCrLf & "Account: " & oPayment.E_Account & "Amount: " & Str(oInvoice.MON_InvoiceAmount / 100))
        End If

        'MOTKONTO (Site 5-14)
        WriteLevBetPaymentPlusgirot = WriteLevBetPaymentPlusgirot & PadLeft(Replace(oPayment.E_Account, "-", ""), 10, "0")

        'TEXT (Site 15-39) i 40-spalten
        WriteLevBetPaymentPlusgirot = WriteLevBetPaymentPlusgirot & PadRight(sTxt, 25, " ")

        'BELOPP (Site 40-51)
        WriteLevBetPaymentPlusgirot = WriteLevBetPaymentPlusgirot & PadLeft(Str(System.Math.Abs(CDbl(oInvoice.MON_InvoiceAmount))), 12, "0")

        'AVRÄKNINGSDATUM (Site 52-57)
        WriteLevBetPaymentPlusgirot = WriteLevBetPaymentPlusgirot & Mid(oPayment.DATE_Payment, 3, 6)

        'RESERV (Site 58-62)
        WriteLevBetPaymentPlusgirot = WriteLevBetPaymentPlusgirot & Space(5)

        'BETALARENS REFERENS (Site 63-82) i 60-spalten
        If Not EmptyString(oInvoice.REF_Own) Then
            WriteLevBetPaymentPlusgirot = WriteLevBetPaymentPlusgirot & PadRight(oInvoice.REF_Own, 20, " ")
        Else
            WriteLevBetPaymentPlusgirot = WriteLevBetPaymentPlusgirot & PadRight(oPayment.REF_Own, 20, " ")
        End If

    End Function
	
	''' <summary>
	''' Continuation record "65" for "54". It takes 35 characters of text per record, so the main
	''' loop advances the remaining text by 35 in this case.
	''' </summary>
	Function WriteLevBetInfoPlusgirot(ByVal oPayment As Payment, ByVal sTxt As String) As String
		
		' Reserv
		WriteLevBetInfoPlusgirot = "65"
		
		If Len(oPayment.E_Account) > 0 Then
			WriteLevBetInfoPlusgirot = WriteLevBetInfoPlusgirot & PadLeft(Replace(oPayment.E_Account, "-", ""), 10, "0")
		End If
		WriteLevBetInfoPlusgirot = WriteLevBetInfoPlusgirot & PadRight(sTxt, 35, " ")
		'Reserv
		WriteLevBetInfoPlusgirot = WriteLevBetInfoPlusgirot & Space(33)
		
	End Function
End Module

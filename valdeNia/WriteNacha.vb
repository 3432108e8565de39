' Writes payments into an ACH file in the NACHA fixed-width layout, appending 94-character
' records: file header (1), batch header (5), entry detail (6), addendum (7), batch control (8)
' and file control (9). WriteNachaUS walks input files, batches and payments, picks the ones to
' export and calls the record builders in the order the layout needs. That order is a file header,
' then for each batch a header and its entries, each followed by addenda, then a batch control,
' and a file control when the company changes or at the end. The builders share module-level
' counters: line count, batch and file record counts, amount sums, routing hashes, and batch and
' entry numbers. Headers reset these counters and controls roll them up. Because of Option Compare
' Text, string equality and InStr here ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Module WriteNacha
    Dim sLine As String
    Dim oBatch As Batch
    ''' <summary>
    ''' Per-batch totals: the amount sum and the count of entry and addendum records. The batch
    ''' header zeroes both, and the batch control adds them to the file totals.
    ''' </summary>
    Dim BatchSumAmount As Decimal
    Dim BatchNoRecords As Double
    ''' <summary>
    ''' File totals fed by each batch control. The file header zeroes them and the file control
    ''' writes them, then clears nFileNoRecords so the caller's checks for a pending file trailer go
    ''' false.
    ''' </summary>
    Dim nFileSumAmount As Double
    Dim nFileNoRecords As Double
    Dim dFileFirstDate As Date
    ''' <summary>
    ''' Batch number within the current file. The file header resets it and each batch header raises
    ''' it; both batch records write it as their last 7 digits.
    ''' </summary>
    Dim iBatchNumber As Short
    Dim nEntryNumber As Double
    ''' <summary>
    ''' Routing hashes: each entry adds the first 8 digits of its routing number to nBatchHash. Each
    ''' batch control cuts the batch hash to 10 digits and adds it to nFileHash.
    ''' </summary>
    Dim nFileHash As Double
    Dim nBatchHash As Double
    ''' <summary>
    ''' Records written since the file header, with the header included; the file control turns it
    ''' into a block count.
    ''' </summary>
    Dim nLines As Double

    ''' <summary>
    ''' Returns True when it finishes. Any error is rethrown as a PaymentException, so it never
    ''' returns False. sCompanyNo is ByVal, so the sender and client overrides below stay local.
    ''' </summary>
    Function WriteNachaUS(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sCompanyNo As String) As Boolean

        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim oTStream As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        Dim bFileStartIsMade, bBatchStartIsMade, bExportBatch As Boolean
        Dim bExportInvoice As Boolean
        Dim sOldI_Account As String
        Dim nSequenceNumber As Integer
        Dim sPaymentOwnRef As String
        Dim sOldCompany_ID As String
        Dim sOldOrderNo As String
        Dim sOldCompanyNo As String
        Dim sOldCompanyName As String
        Dim sText As String
        Dim oFileSetup As FileSetup
        Dim oclient As Client
        Dim oaccount As Account
        Dim oFreetext As Freetext

        BatchSumAmount = 0
        BatchNoRecords = 0
        nFileSumAmount = 0
        nFileNoRecords = 0

        Try

            ' find Companyname
            For Each oFilesetup In oBabelFiles.VB_Profile.FileSetups
                ' The description of the setup whose ID matches iFormat_ID becomes the default
                ' company name. The profile's company name is used only when that description is
                ' empty or no setup matches.
                If oFilesetup.FileSetup_ID = iFormat_ID Then
                    sOldCompanyName = oFilesetup.Description
                    Exit For
                End If
            Next oFilesetup
            'Open Outputfile
            oTStream = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' The output was opened for appending and is created if missing, so records already in
            ' the file stay in front of the new ones.
            For Each oBabelFile In oBabelFiles

                ' Each input file starts with no open batch. A file header left open by an earlier
                ' input file stays open, and a new one follows only when the company number or
                ' name changes.
                bBatchStartIsMade = False
                '16.02.2018 - Moved next If
                If Not EmptyString(oBabelFile.IDENT_Sender) Then
                    ' A non-empty sender ID replaces the company number passed in, for this input
                    ' file and later ones, until another sender ID or a client lookup replaces it.
                    sCompanyNo = oBabelFile.IDENT_Sender
                End If

                If EmptyString(sOldCompanyName) Then
                    sOldCompanyName = oBabelFile.VB_Profile.CompanyName
                End If
                sOldCompanyNo = oBabelFile.VB_Profile.CompanyNo
                ' Cleared so that the first payment with a non-empty account in each input file
                ' runs the account lookup.
                sOldI_Account = vbNullString

                bExportOBabel = True

                'To avoid missing out payment if check for I_Account and OwnRef outside the loops
                If bExportoBabel = True Then
                    'Loop all Batches
                    For Each oBatch In oBabelFile.Batches
                        ' First pass: the batch is taken if at least one payment matches the
                        ' format, is neither cancelled nor exported, and has pay type ACH or none.
                        ' For multi-file output it must also match the account and own reference.
                        ' The scan stops at the first such payment.
                        bExportBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Cancel = False And oPayment.Exported = False Then
                                    If oPayment.DnBNORTBIPayType = "ACH" Or EmptyString(oPayment.DnBNORTBIPayType) Then
                                        If bMultiFiles = False Then
                                            bExportBatch = True
                                        Else
                                            'Multifiles, check for account
                                            If oPayment.I_Account = sI_Account Then
                                                'Check OwnRef only for chosen client
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    ' The own reference is the text after the first "&?"
                                                    ' marker. For REF_Own "AB&?XY": Len 6, InStr 3,
                                                    ' 6-3-1 = 2 characters, giving "XY". Without the
                                                    ' marker the reference is empty, which matches only
                                                    ' an empty sOwnRef.
                                                    sPaymentOwnRef = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sPaymentOwnRef = vbNullString
                                                End If
                                                If sPaymentOwnRef = sOwnRef Then
                                                    bExportBatch = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bExportBatch Then
                                Exit For
                            End If
                        Next oPayment

                        ' Second pass over the same batch: every payment is checked again with
                        ' stricter rules, because the first pass only proved that one payment
                        ' qualifies.
                        If bExportBatch = True Then
                            'Check if payment is from another account
                            For Each oPayment In oBatch.Payments
                                ' The account lookup runs only when I_Account differs from the
                                ' previous payment, and that includes payments in earlier batches
                                ' of this file.
                                If oPayment.I_Account <> sOldI_Account Then
                                    ' Searches every setup, client and account, comparing the
                                    ' payment account trimmed against the account, and untrimmed
                                    ' against the trimmed converted account. Exit For leaves only
                                    ' the account loop, so later clients and setups are still
                                    ' searched and a later match overwrites the number and name.
                                    For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                        For Each oclient In oFileSetup.Clients
                                            For Each oaccount In oclient.Accounts
                                                '06.10.2010 - Added last If
                                                If Trim$(oPayment.I_Account) = oaccount.Account Or oPayment.I_Account = Trim$(oaccount.ConvertedAccount) Then
                                                    ' Files marked MELVENIX keep the company number and
                                                    ' name set before this loop.
                                                    If Not oBabelFile.Special = "MELVENIX" Then
                                                        If Not EmptyString(oFilesetup.Division) Then
                                                            sCompanyNo = oFilesetup.Division
                                                            sOldCompanyNo = oFilesetup.Division
                                                        End If
                                                        ' A client's CompNo outranks the setup's Division
                                                        ' because it is assigned afterwards. For one Special
                                                        ' value, the number used in headers becomes the
                                                        ' client's Division, while sOldCompanyNo keeps
                                                        ' CompNo.
                                                        If Not EmptyString(oclient.CompNo) Then
                                                            sCompanyNo = oclient.CompNo
                                                            sOldCompanyNo = oclient.CompNo
                                                            '20.06.2017
                                                            If oBabelFile.Special = "NACHA_SYVADEX" Then
                                                                sCompanyNo = oclient.Division
                                                            End If
                                                        End If
                                                        ' The client's trimmed name replaces the company
                                                        ' name whenever an account matches, even when
                                                        ' neither number field is set.
                                                        sOldCompanyName = oclient.Name.Trim
                                                    End If
                                                    Exit For
                                                End If
                                            Next oaccount
                                        Next oclient
                                    Next oFilesetup
                                    sOldI_Account = oPayment.I_Account
                                End If
                                ' sOldCompany_ID and sOldOrderNo hold the company number and name
                                ' of the open file header. The first payment of a batch, or a
                                ' change in either value, closes any open batch; a change also
                                ' closes the open file and forces a new file header.
                                If bBatchStartIsMade = False Or (sCompanyNo <> sOldCompany_ID Or sOldCompanyName <> sOldOrderNo) Then
                                    ' BatchNoRecords is zeroed after every batch control, so it is
                                    ' non-zero only while a batch with records is still open.
                                    If BatchNoRecords <> 0 Then
                                        'Write End Batch Record
                                        sLine = WriteNachaBatchControlRecord(oBatch, sOldCompany_ID)
                                        oTStream.WriteLine(sLine)
                                        bBatchStartIsMade = False
                                    End If
                                    If sCompanyNo <> sOldCompany_ID Or sOldCompanyName <> sOldOrderNo Then
                                        ' nFileNoRecords is zeroed by each file control and filled
                                        ' only by batch controls. A file trailer is therefore
                                        ' written only after a batch with records has been closed
                                        ' since the last trailer.
                                        If nFileNoRecords > 0 Then
                                            'Write End File Record
                                            sLine = WriteNachaFileControlRecord()
                                            oTStream.WriteLine(sLine)
                                        End If
                                        sOldCompany_ID = sCompanyNo
                                        sOldOrderNo = sOldCompanyName
                                        bFileStartIsMade = False
                                    End If
                                    bBatchStartIsMade = False
                                End If
                                ' Export test for each payment: the same format and status checks
                                ' as the first pass, plus a receiving SWIFT code with the
                                ' six-character prefix tested below, PayType other than I, and
                                ' currency USD.
                                bExportInvoice = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If oPayment.Cancel = False And oPayment.Exported = False Then
                                        If Left$(oPayment.BANK_I_SWIFTCode, 6) = "DNBAUS" And oPayment.PayType <> "I" And oPayment.MON_InvoiceCurrency = "USD" And (oPayment.DnBNORTBIPayType = "ACH" Or EmptyString(oPayment.DnBNORTBIPayType)) Then
                                            'Multifiles, check for account
                                            If bMultiFiles = False Then
                                                bExportInvoice = True
                                            Else
                                                If oPayment.I_Account = sI_Account Then
                                                    'Check OwnRef only for chosen client
                                                    If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                        sPaymentOwnRef = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                    Else
                                                        sPaymentOwnRef = vbNullString
                                                    End If
                                                    If sPaymentOwnRef = sOwnRef Then
                                                        bExportInvoice = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Payments for this format that are cancelled or already
                                        ' exported are marked exported here, so the first pass of
                                        ' any later batch scan skips them.
                                        oPayment.Exported = True
                                    End If
                                End If
                                If bExportInvoice Then
                                    ' Headers are written only once a payment is actually
                                    ' exported. sOldCompanyNo feeds the destination here and the
                                    ' originating bank ID in the batch header; sCompanyNo feeds
                                    ' the origin here and the company ID there.
                                    If bFileStartIsMade = False Then
                                        'File Header
                                        sLine = WriteNachaFileHeader(oBabelFile, sOldCompanyNo, sOldCompanyName, sCompanyNo)
                                        oTStream.WriteLine(sLine)
                                        bFileStartIsMade = True
                                    End If
                                    If bBatchStartIsMade = False Then
                                        'Write ?
                                        sLine = WriteNachaBatchHeader(oBatch, sOldCompanyNo, sCompanyNo, sOldCompanyName)
                                        oTStream.WriteLine(sLine)
                                        bBatchStartIsMade = True
                                    End If
                                    'Write details
                                    nSequenceNumber = 0
                                    ' One entry detail per invoice, each followed by at least one
                                    ' addendum. The Do loop writes before it tests, so an invoice
                                    ' with no free text still gets a blank addendum.
                                    For Each oInvoice In oPayment.Invoices
                                        sLine = WriteNachaEntryDetailRecord(oPayment, oInvoice, oBatch.Version, sOldCompanyNo)
                                        oTStream.WriteLine(sLine)
                                        'Adding detail information
                                        For Each oFreetext In oInvoice.Freetexts
                                            ' Free-text lines are trimmed and joined without
                                            ' separators.
                                            sText = sText & Trim$(oFreetext.Text)
                                        Next oFreetext
                                        sText = VB.LTrim$(sText)
                                        Do
                                            nSequenceNumber = nSequenceNumber + 1
                                            sLine = WriteNachaAddendumRecord(sText, nSequenceNumber)
                                            oTStream.WriteLine(sLine)
                                            ' Drops the 80 characters just written. With 170
                                            ' characters this gives addenda of 80, 80 and 10
                                            ' characters numbered 1 to 3, and it leaves sText
                                            ' empty for the next invoice.
                                            sText = VB.Mid$(sText, 81)
                                            If Len(sText) = 0 Then
                                                Exit Do
                                            End If
                                        Loop
                                    Next oInvoice
                                    ' Set only after every record of the payment has been written.
                                    oPayment.Exported = True

                                End If

                            Next oPayment
                            ' Closes the batch still open after the last payment. The flag is
                            ' false when no payment after the last close was exported.
                            If bBatchStartIsMade = True Then
                                'Write ?
                                sLine = WriteNachaBatchControlRecord(oBatch, sOldCompany_ID)
                                oTStream.WriteLine(sLine)
                                bBatchStartIsMade = False
                            End If

                        End If
                    Next oBatch
                End If
            Next oBabelFile

            ' Final trailer for the last file header. nFileNoRecords is above zero only if a batch
            ' has been closed since the last file control.
            If nFileNoRecords > 0 Then
                'Write End File Record
                sLine = WriteNachaFileControlRecord()
                oTStream.WriteLine(sLine)
            End If

        Catch ex As Exception

            ' oPayment is the payment being processed when the error happened, or Nothing if the
            ' error came before the first one.
            Throw New Payment.PaymentException("Function: WriteNachaUS" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' The stream is closed both on success and on error.
            If Not oTStream Is Nothing Then
                oTStream.Close()
                oTStream = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        WriteNachaUS = True

    End Function
    ''' <summary>
    ''' Starts a new output file: zeroes the file totals, hash and batch number, and sets nLines to
    ''' 1 to count this header. The first 9 characters of sEnterpriseNo are padded on the left with
    ''' spaces to 10. The last 10 characters of sCompanyNo are padded the same way. Then come date,
    ''' time, modifier A, record size 094, blocking factor 10 and format 1.
    ''' </summary>
    Function WriteNachaFileHeader(ByRef oBabelFile As BabelFile, ByRef sEnterpriseNo As String, ByRef sCompanyName As String, ByVal sCompanyNo As String) As String
        Dim sReturnString As String
        nFileSumAmount = 0
        nFileNoRecords = 0
        nFileHash = 0
        dFileFirstDate = System.DateTime.FromOADate(Now.ToOADate + 1000)
        iBatchNumber = 0
        nLines = 1

        '1
        sReturnString = "1"
        '01
        sReturnString = sReturnString & "01"
        '123456789
        sReturnString = sReturnString & PadLeft(Left$(sEnterpriseNo, 9), 10, " ")
        '1234567891
        sReturnString = sReturnString & PadLeft(Right$(sCompanyNo, 10), 10, " ")
        '970101
        sReturnString = sReturnString & VB6.Format(Date.Today, "YYMMDD")
        '0815
        sReturnString = sReturnString & VB6.Format(Now, "hhmm")
        '
        sReturnString = sReturnString & "A"
        '094
        sReturnString = sReturnString & "094"
        '10
        sReturnString = sReturnString & "10"
        '1
        sReturnString = sReturnString & "1"

        ' Fixed destination name, followed by the company name resolved by the caller, then 8
        ' blank reference characters.
        sReturnString = sReturnString & PadRight("ZENMETRO NOR NY", 23, " ")
        sReturnString = sReturnString & PadRight(sCompanyName, 23, " ")
        sReturnString = sReturnString & Space(8)

        WriteNachaFileHeader = sReturnString

    End Function

    ''' <summary>
    ''' Builds one type 6 entry detail for an invoice. The amount, count and hash added here reach
    ''' the file totals only through the next batch control.
    ''' </summary>
    Function WriteNachaEntryDetailRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef sBatchType As String, ByRef sEnterpriseNo As String) As String
        Dim sReturnString As String
        Dim sTmp As String

        nLines = nLines + 1
        BatchSumAmount = BatchSumAmount + oInvoice.MON_InvoiceAmount
        BatchNoRecords = BatchNoRecords + 1
        ' nEntryNumber is not reset by the file or batch header, so it keeps counting across every
        ' file and batch written through this module. The trace number and the addenda use it.
        nEntryNumber = nEntryNumber + 1
        ' Hash input is the first 8 digits of the 9-digit routing number: BranchNo 21000021 is
        ' padded to 021000021 and adds 2100002.
        nBatchHash = nBatchHash + Val(Left$(PadLeft(oPayment.BANK_BranchNo, 9, "0"), 8))

        '6
        sReturnString = "6"
        'SadentKonto - 22, Sparekonto - 32, whatelse about Lønn?
        If InStr(oPayment.E_Account, "S") > 0 Or oPayment.E_AccountSuffix = "32" Then
            ' Because of Option Compare Text, an account containing a lowercase s also selects 32.
            sReturnString = sReturnString & "32"
        Else
            sReturnString = sReturnString & "22"
        End If
        'Check - Only BBAN, IBAN or .......
        'undefined 09  RTN
        sReturnString = sReturnString & PadLeft(oPayment.BANK_BranchNo, 9, "0")
        'undefined 17  Debtor account
        sReturnString = sReturnString & PadRight(Strip(oPayment.E_Account, "SPC "), 17, " ")
        'undefined 10  Amount
        sReturnString = sReturnString & PadLeft(oInvoice.MON_InvoiceAmount, 10, "0")
        'undefined 15  OwnRef, NB, OCRnumber
        sReturnString = sReturnString & PadLeft(oPayment.REF_Own, 15, " ")
        'undefined 22  Receiving company or person
        sReturnString = sReturnString & PadRight(oPayment.E_Name, 22, " ")
        ' Two blank discretionary characters, then addenda indicator 1. The indicator holds
        ' because the caller writes at least one addendum after every entry.
        sReturnString = sReturnString & Space(2)
        sReturnString = sReturnString & "1"
        '15 REF_Bank, else Enterprise no (?) and Sequence no
        If Not EmptyString(oPayment.REF_Bank1) Then
            ' A non-empty bank reference becomes the trace number, padded on the right with zeros.
            ' Otherwise the trace is the first 8 characters of sEnterpriseNo plus the entry number
            ' in 7 digits: 12345678 with entry 42 gives 123456780000042.
            sReturnString = sReturnString & PadRight(oPayment.REF_Bank1, 15, "0")
        Else
            sReturnString = sReturnString & PadRight(Left$(sEnterpriseNo, 8) & PadLeft(CStr(nEntryNumber), 7, "0"), 15, " ")
        End If

        WriteNachaEntryDetailRecord = sReturnString

    End Function
    'vbp function
    Function WriteNachaAddendumRecord(ByVal sText As String, ByVal iSeqNo As Integer) As String
        Dim sReturnString As String
        Dim oFreetext As Freetext

        ' Builds a type 7 addendum with type code 05: text cut or padded to 80 characters, a
        ' 4-digit sequence number and the entry number in 7 digits. The entry number ties it to
        ' the entry detail written just before. It counts toward the batch record count just as an
        ' entry does. Str puts a space before a positive number, so the sequence is trimmed before
        ' padding, and 3 becomes 0003.
        BatchNoRecords = BatchNoRecords + 1
        nLines = nLines + 1

        '7
        sReturnString = "7"
        '05
        sReturnString = sReturnString & "05"

        sReturnString = sReturnString & PadRight(Left$(sText, 80), 80, " ")
        'Varchar
        sReturnString = sReturnString & PadLeft(Trim$(Str(iSeqNo)), 4, "0")
        sReturnString = sReturnString & PadLeft(CStr(nEntryNumber), 7, "0")

        WriteNachaAddendumRecord = sReturnString

    End Function

    Function WriteNachaFileControlRecord() As String
        Dim sReturnString As String

        ' Closes the current file. nLines is raised first so that the block count includes this
        ' record. Blocks are ten lines rounded up by adding 0.99: 23 lines give Int(3.29) = 3, and
        ' 20 lines give Int(2.99) = 2. The record then holds the entry and addendum count, the
        ' file hash cut to 10 digits, a zero debit total, the credit total and 39 blanks.
        nLines = nLines + 1

        '9
        sReturnString = "9"
        '000002 - BatchCount
        sReturnString = sReturnString & PadLeft(CStr(iBatchNumber), 6, "0")
        '000008 - number of blocks  - 01 Block = 10 Records
        sReturnString = sReturnString & PadLeft(CStr(Int(nLines / 10 + 0.99)), 6, "0")
        '00000008 - number of entries
        sReturnString = sReturnString & PadLeft(CStr(nFileNoRecords), 8, "0")
        '0000000080400906 - TransitSum
        sReturnString = sReturnString & PadLeft(CStr(nFileHash Mod 10000000000), 10, "0")
        '000000000000
        sReturnString = sReturnString & PadLeft(CStr(0), 12, "0")
        '000000005111584443
        'DecimalSum
        sReturnString = sReturnString & PadLeft(CStr(nFileSumAmount), 12, "0")
        sReturnString = sReturnString & Space(39)

        ' Zeroed after use so that the caller's nFileNoRecords > 0 checks do not write a second
        ' trailer for the same file.
        nFileNoRecords = 0

        WriteNachaFileControlRecord = sReturnString

    End Function
    'vbp function
    Function WriteNachaBatchHeader(ByRef oBatch As Batch, ByRef sEnterpriseNo As String, ByRef sCompanyNo As String, ByRef sCompanyName As String) As String
        Dim sReturnString As String
        Dim dDate As String
        Dim oPayment As Payment

        ' Opens a batch by zeroing the batch sum, count and hash, raising the batch number and
        ' counting its line. Fields are service class 220 and the company name in 16 characters.
        ' Next come oBatch.REF_Own in 20, sCompanyNo in 10, the SEC code, the entry description
        ' and 6 blanks. Then the effective date, 3 blanks, status 1, the first 8 characters of
        ' sEnterpriseNo, and the batch number.
        BatchSumAmount = 0
        BatchNoRecords = 0
        nBatchHash = 0

        iBatchNumber = iBatchNumber + 1
        nLines = nLines + 1

        '5
        sReturnString = "5"
        'Service class Code
        sReturnString = sReturnString & "220"
        'Company Name 16
        sReturnString = sReturnString & PadRight(sCompanyName, 16, " ")
        'Company Identifier
        sReturnString = sReturnString & PadRight(oBatch.REF_Own, 20, " ")
        'Company no
        sReturnString = sReturnString & PadRight(sCompanyNo, 10, " ")
        'SEC CODE PPD
        If oBatch.Version = "PPD" Then
            sReturnString = sReturnString & "PPD"
        ElseIf oBatch.Version = "CCD" Then
            sReturnString = sReturnString & "CCD"
        ElseIf oBatch.Version = "CTX" Then
            sReturnString = sReturnString & "CTX"
        Else
            'Check if any import paytype includes SS
            If oBatch.Payments.Count > 0 And Len(oBatch.Payments.Item(1).E_AccountSuffix) > 2 Then
                ' For other batch versions, the SEC code is the first 3 characters of the first
                ' payment's account suffix when that suffix is longer than two characters;
                ' otherwise it is CCD.
                sReturnString = sReturnString & Left$(oBatch.Payments.Item(1).E_AccountSuffix, 3)
            Else
                sReturnString = sReturnString & "CCD"
            End If
        End If
        'Company Entry description - 10 spaces - Alternative 10 CHAR description of the settlement
        If Not EmptyString(oBatch.REF_Bank) Then
            sReturnString = sReturnString & PadRight(oBatch.REF_Bank, 10, " ")
        Else
            sReturnString = sReturnString & "SETTLEMENT"
        End If
        sReturnString = sReturnString & Space(6)
        'Effective degins at:
        'Find the earliest date
        If oBatch.Payments.Count > 0 Then
            ' Takes the date of the first payment with pay type ACH or none; dates of later
            ' payments are not compared. A batch with no payments uses today's date unchanged.
            dDate = "" 'vbNullString  gives an error
            For Each oPayment In oBatch.Payments
                If oPayment.DnBNORTBIPayType = "ACH" Or EmptyString(oPayment.DnBNORTBIPayType) Then
                    dDate = oPayment.DATE_Payment
                    Exit For
                End If
            Next oPayment
            If Not EmptyString(dDate) Then
                ' A date earlier than GetBankday of today with offset 2 is replaced by that bank
                ' day. Otherwise the payment date goes through GetBankday with offset 0. With no
                ' qualifying payment, the offset-2 date is used.
                If StringToDate(dDate) < GetBankday(Date.Today, "US", 2) Then
                    'Paydate < first available bankday
                    sReturnString = sReturnString & Format(GetBankday(Date.Today, "US", 2), "yyMMdd")
                Else
                    sReturnString = sReturnString & Format(GetBankday(StringToDate(dDate), "US", 0), "yyMMdd")
                End If
            Else
                sReturnString = sReturnString & Format(GetBankday(Date.Today, "US", 2), "yyMMdd")
            End If
        Else
            'DateToString
            sReturnString = sReturnString & Format(Date.Today, "yyMMdd")
        End If

        ' Three blanks where the settlement date goes.
        sReturnString = sReturnString & Space(3)
        '1 - Originating DFI identication
        sReturnString = sReturnString & "1"
        'Leftmost 8 bytes of the Company identification
        sReturnString = sReturnString & PadLeft(Left$(sEnterpriseNo, 8), 8, "0")
        ' The batch number restarts at 1 after each file header, and the batch control repeats it.
        sReturnString = sReturnString & PadLeft(CStr(iBatchNumber), 7, "0")

        WriteNachaBatchHeader = sReturnString

    End Function

    ''' <summary>
    ''' Closes the open batch: adds its amount and record count to the file totals, counts its line,
    ''' cuts the batch hash to its low 10 digits and adds that to the file hash. sEnterpriseNo is
    ''' the 10-character company ID, and cut to 8 characters it is the originating bank ID.
    ''' </summary>
    Function WriteNachaBatchControlRecord(ByRef oBatch As Batch, ByRef sEnterpriseNo As String) As String
        Dim sReturnString As String

        nLines = nLines + 1
        nFileSumAmount = nFileSumAmount + BatchSumAmount
        nFileNoRecords = nFileNoRecords + BatchNoRecords

        '8
        sReturnString = "8"
        'Service class Code
        sReturnString = sReturnString & "220"
        '0000000001 - no of records in batch, excluding batch header and batch control
        sReturnString = sReturnString & PadLeft(CStr(BatchNoRecords), 6, "0")
        '0008040090
        nBatchHash = nBatchHash Mod 10000000000
        'Totalt Sum
        nFileHash = nFileHash + nBatchHash
        'Batch;nTotSum,A5
        sReturnString = sReturnString & PadLeft(CStr(nBatchHash), 10, "0")
        '000000000000
        sReturnString = sReturnString & PadLeft(CStr(0), 12, "0")
        '000000005111584443
        'DecimalSum
        sReturnString = sReturnString & PadLeft(CStr(BatchSumAmount), 12, "0")
        'Company Identifier
        sReturnString = sReturnString & PadRight(sEnterpriseNo, 10, " ")
        ' 19 blanks for the authentication code, then 6 reserved blanks.
        sReturnString = sReturnString & Space(19)
        sReturnString = sReturnString & Space(6)
        sReturnString = sReturnString & PadLeft(Left$(sEnterpriseNo, 8), 8, "0")
        sReturnString = sReturnString & PadLeft(CStr(iBatchNumber), 7, "0")

        WriteNachaBatchControlRecord = sReturnString

        ' Zeroed after the record is built, so the caller's BatchNoRecords <> 0 test sees no open
        ' batch. The amount sum stays until the next batch header.
        BatchNoRecords = 0

    End Function

End Module

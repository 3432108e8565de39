' Writes the selected outgoing payments of the imported BabelFiles as fixed-width Erhvervsgiro
' lines, appended to one output file. WriteErhvervsgiroUtbet picks payments by input file number
' and format id. When bMultiFiles is set it also matches the debit account and own reference. It
' then walks batches, payments, invoices and free texts in that order. Each group of records opens
' with a 10 header, holds 20/21 receiver records, 30 amount records, 31/32 state bank records and
' 40-53 text records, and closes with a 99 trailer. The private builders each return one line and
' throw through Err.Raise on invalid data, which the main function rethrows as a PaymentException.
' Option Compare Text makes the string comparisons with = and Select Case here ignore case.
Option Compare Text
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module WriteErhvervsGiro
    ''' <summary>
    ''' Shared line buffer: each builder's result is stored here and then written to the stream.
    ''' </summary>
    Private sLine As String
    ''' <summary>
    ''' Enterprise number of the batch being written: sCompanyNo when that is non-empty, otherwise
    ''' the batch's own I_EnterpriseNo.
    ''' </summary>
    Private sI_EnterpriseNo As String
    ''' <summary>
    ''' FileFromBank flag of the BabelFile being exported, set before its batches are written.
    ''' </summary>
    Private bFileFromBank As Boolean

    ''' <summary>
    ''' Appends the selected payments to sFilenameOut and marks each written payment Exported. A
    ''' payment is selected when its VB_FilenameOut_ID equals iFormat_ID. If bMultiFiles is True,
    ''' its I_Account must also equal sI_Account and the text after "&amp;?" in REF_Own must equal
    ''' sOwnRef. Any error, including those raised inside the record builders, is rethrown as a
    ''' PaymentException. On success it returns True.
    ''' </summary>
    Public Function WriteErhvervsgiroUtbet(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef sAdditionalID As String, ByRef iFilenameInNo As Short, ByRef sCompanyNo As String, ByRef bEuroAccount As Boolean) As Boolean
        ' Kalles for hver innbetalingsfil som skal skrives
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sOwnRefToCompare As String
        Dim bExportoBabel As Boolean
        Dim bFileStartWritten As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oTStream As Scripting.TextStream
        ' All three are declared String. They hold the account, rate and currency of the open
        ' group, and a payment differing in any of them closes that group with a 99 and opens a
        ' new 10.
        Dim sOldRate, sOldI_Account, ssOldCurrency As String
        ' Running transaction number used as the first seven digits of records 20 to 53. It is set
        ' to 0 only once, so it keeps counting across groups and BabelFiles.
        Dim lNoOfTransactions As Integer
        ' Count of 30 records in the open group, written to the 99 trailer as the number of amount
        ' records.
        Dim lNoOfSubTransactions As Integer
        ' Sum of invoice amounts in the open group, written to the 99 trailer as its total.
        Dim lNoOfSubAmount As Integer
        Dim lDelRecords As Integer
        Dim lBreakCounter As Integer
        Dim lRecordNumber As Integer
        Dim sFreetext As String
        ' Records in the open group, header and trailer included. It is reset to 0 after every 99
        ' trailer.
        Dim lSeqNoTotal As Integer
        Dim lTotalNumberOfTransactions As Double
        Dim bCreditAdviceExists As Boolean
        Dim bInvoiceExists As Boolean
        ' Set after a 20 record so the first invoice of that payment reuses the 20's transaction
        ' number. Only the next invoice written clears it.
        Dim bFirstTime As Boolean
        Dim bFirstPayment As Boolean
        Dim bFirstBatch As Boolean
        Dim nNoOfBatches As Double

        Try

            oFs = New Scripting.FileSystemObject
            ' ForAppending with create set to True: an existing file is extended, not replaced,
            ' and a missing file is created.
            oTStream = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            bExportoBabel = False
            ' This flag is True until the first 10 record of each exported file is written. Later
            ' groups within a file are opened by the change test on each payment.
            bFileStartWritten = True
            lNoOfTransactions = 0
            lSeqNoTotal = 0
            lNoOfSubTransactions = 0
            lNoOfSubAmount = 0
            '-------------- fix for the BETFOR01 --------------------
            bFirstTime = False
            bFirstPayment = False
            bFirstBatch = True
            '--------------------------------------------------------
            lTotalNumberOfTransactions = 1

            For Each oBabelFile In oBabelFiles
                ' BabelFiles from other input file numbers are skipped entirely, including the
                ' trailer written after this block.
                If oBabelFile.VB_FilenameInNo = iFilenameInNo Then
                    ' First pass: find out whether this BabelFile has at least one selected
                    ' payment before writing anything for it.
                    bExportoBabel = False
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportoBabel = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            ' Takes what follows the "&?" marker. For REF_Own
                                            ' "ABC&?XY", Len is 7 and InStr gives 4, so Right
                                            ' keeps 7-4-1 = 2 characters, "XY". Without the marker
                                            ' the compared value is empty, so only an empty
                                            ' sOwnRef matches.
                                            sOwnRefToCompare = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sOwnRefToCompare = ""
                                        End If
                                        If sOwnRefToCompare = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If
                            End If

                            ' One selected payment is enough, so both loops stop at the first
                            ' match.
                            If bExportoBabel Then Exit For
                        Next oPayment
                        If bExportoBabel Then Exit For
                    Next oBatch

                    If bExportoBabel Then

                        ' 05.01.2010
                        bFileFromBank = oBabelFile.FileFromBank

                        For Each oBatch In oBabelFile.Batches
                            ' Second pass, per batch: the same selection test decides whether the
                            ' batch has anything to write. A batch with no selected payment
                            ' produces no records at all.
                            bCreditAdviceExists = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bCreditAdviceExists = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sOwnRefToCompare = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnRefToCompare = ""
                                            End If
                                            If sOwnRefToCompare = sOwnRef Then
                                                bCreditAdviceExists = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bCreditAdviceExists Then Exit For
                            Next oPayment

                            If bCreditAdviceExists Then

                                nNoOfBatches = nNoOfBatches + 1

                                If sCompanyNo <> "" Then
                                    sI_EnterpriseNo = sCompanyNo
                                Else
                                    sI_EnterpriseNo = oBatch.I_EnterpriseNo
                                End If

                                ' write startrecord
                                If bFileStartWritten Then

                                    ' store currency, ERA
                                    With oBatch.Payments
                                        ' The header takes rate, contract number and currency from
                                        ' the batch's first payment, whether or not that payment
                                        ' is selected. WriteRecord10 raises if only one of rate
                                        ' and contract number is present, or if the currency is
                                        ' not empty, NOK, DKK or EUR.
                                        sLine = WriteRecord10(sI_Account, bEuroAccount, .Item(1).ERA_ExchRateAgreed, _
                                        .Item(1).ERA_DealMadeWith, .Item(1).MON_TransferCurrency, sFilenameOut)
                                    End With

                                    oTStream.WriteLine(sLine)

                                    bFileStartWritten = False
                                    ' The header counts as record 1 of its group.
                                    lSeqNoTotal = lSeqNoTotal + 1


                                    ' 14.10.2010 snudd denne, nå er den på som standard
                                    sOldRate = oBatch.Payments.Item(1).ERA_ExchRateAgreed ' Because we give first batch as Element in WriteRecord10
                                    ' Seeds the change test below with the header's values.
                                    ' Selected payments with the same account, rate and currency
                                    ' as the first payment stay in this group.
                                    sOldI_Account = sI_Account
                                    ssOldCurrency = oBatch.Payments.Item(1).MON_TransferCurrency

                                End If


                                For Each oPayment In oBatch.Payments
                                    ' Third use of the same selection test, now per payment, to
                                    ' decide what is actually written.
                                    bInvoiceExists = False

                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If Not bMultiFiles Then
                                            bInvoiceExists = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sOwnRefToCompare = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sOwnRefToCompare = ""
                                                End If
                                                If sOwnRefToCompare = sOwnRef Then
                                                    bInvoiceExists = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    If bInvoiceExists Then

                                        ' A new group starts when the payment's account, agreed
                                        ' rate or currency differs from the open group. CDbl turns
                                        ' the stored rate text back into a number for the
                                        ' comparison.
                                        If oPayment.I_Account <> sOldI_Account Or oPayment.ERA_ExchRateAgreed <> CDbl(sOldRate) Or oPayment.MON_TransferCurrency <> ssOldCurrency Then
                                            ' The trailer is counted before it is written, so it
                                            ' includes itself.
                                            lSeqNoTotal = lSeqNoTotal + 1
                                            ' Both the trailer and the new header use the
                                            ' sI_Account parameter, not the payment's own account.
                                            sLine = WriteRecord99(bEuroAccount, sI_Account, lSeqNoTotal, lNoOfSubTransactions, lNoOfSubAmount)
                                            oTStream.WriteLine(sLine)
                                            lNoOfSubTransactions = 0
                                            ' Reset to 0, then raised to 1 after the new header,
                                            ' which again counts itself as record 1.
                                            lSeqNoTotal = 0
                                            lNoOfSubAmount = 0
                                            '16.02.2010
                                            sLine = WriteRecord10(sI_Account, bEuroAccount, oPayment.ERA_ExchRateAgreed, oPayment.ERA_DealMadeWith, oPayment.MON_TransferCurrency, sFilenameOut)
                                            oTStream.WriteLine(sLine)
                                            ' The new group's values become the reference for the
                                            ' following payments' change test.
                                            sOldRate = oPayment.ERA_ExchRateAgreed
                                            sOldI_Account = oPayment.I_Account
                                            ssOldCurrency = oPayment.MON_TransferCurrency

                                            lSeqNoTotal = lSeqNoTotal + 1

                                        End If

                                        ' write 20-records
                                        '------------------

                                        If oPayment.PayCode = "160" Then 'ZenmeTro FI
                                            ' Only PayCode 160 payments get a receiver record 20,
                                            ' plus a 21 when E_Adr3 is non-empty. They take a
                                            ' fresh transaction number, which the first invoice's
                                            ' 30 record then shares.
                                            lNoOfTransactions = lNoOfTransactions + 1
                                            bFirstTime = True

                                            sLine = WriteRecord20(lNoOfTransactions, oPayment, oBabelFile.FilenameIn)
                                            oTStream.WriteLine(sLine)

                                            lSeqNoTotal = lSeqNoTotal + 1
                                            If Len(oPayment.E_Adr3) > 0 Then
                                                sLine = WriteRecord21(lNoOfTransactions, oPayment.E_Adr3)
                                                oTStream.WriteLine(sLine)
                                                lSeqNoTotal = lSeqNoTotal + 1
                                            End If

                                        End If

                                        ' Each invoice gives one 30 record, optional 31/32 records
                                        ' and its text records, all under the same transaction
                                        ' number.
                                        For Each oInvoice In oPayment.Invoices

                                            ' Example with the counter at 4: a 160 payment with
                                            ' two invoices writes its 20 as 5, the first 30 as 5
                                            ' and the second 30 as 6. Invoices of other payments
                                            ' each take the next number.
                                            If Not bFirstTime Then
                                                lNoOfTransactions = lNoOfTransactions + 1
                                            Else
                                                bFirstTime = False
                                            End If

                                            sLine = WriteRecord30(lNoOfTransactions, oPayment, oInvoice, sAdditionalID, oBabelFile.FilenameIn)

                                            oTStream.WriteLine(sLine)
                                            lSeqNoTotal = lSeqNoTotal + 1
                                            lNoOfSubTransactions = lNoOfSubTransactions + 1
                                            ' Amounts are summed as stored on the invoice, and the
                                            ' trailer writes this sum unchanged.
                                            lNoOfSubAmount = lNoOfSubAmount + (oInvoice.MON_InvoiceAmount)

                                            If oPayment.PayType = "I" Then

                                                ' Write 31-records
                                                '------------------
                                                sLine = WriteRecord31(lNoOfTransactions, oPayment, oInvoice, oBabelFile.FilenameIn)
                                                oTStream.WriteLine(sLine)
                                                lSeqNoTotal = lSeqNoTotal + 1

                                                ' Record 31 holds the first 70 characters of
                                                ' STATEBANK_Text. Anything beyond goes to a 32
                                                ' record from character 71, so up to 140 characters
                                                ' are written.
                                                If Len(oInvoice.STATEBANK_Text) > 70 Then

                                                    sLine = WriteRecord32(lNoOfTransactions, oInvoice)
                                                    oTStream.WriteLine(sLine)

                                                    lSeqNoTotal = lSeqNoTotal + 1

                                                End If

                                            End If

                                            ' write 40-records (text records)
                                            ' reintroducing >> 26.05.2016
                                            ' -----------------------------

                                            lBreakCounter = 0
                                            ' The free texts of the invoice are joined, each
                                            ' padded to 40 characters, and cut into 105-character
                                            ' text records numbered from 40.
                                            sFreetext = ""
                                            lRecordNumber = 40
                                            For Each oFreetext In oInvoice.Freetexts
                                                sFreetext = sFreetext & vb_Utils.PadRight(oFreetext.Text, 40, " ")
                                                ' Once the buffer exceeds 105 characters, one record
                                                ' is written from its first 105 and the rest is
                                                ' kept. With three 40-character texts the buffer
                                                ' reaches 120 on the third, record 40 takes 105
                                                ' characters and 15 remain for the next record.
                                                If Len(sFreetext) > 105 Then
                                                    ' Record numbers 40 to 53 are allowed, so an invoice
                                                    ' has at most 14 text records. A 15th raises 35006,
                                                    ' which ends the whole export.
                                                    If lRecordNumber > 53 Then 'Old code: 40
                                                        Err.Raise(35006, , LRS(35006, "Erhvervsgiro") & vbCrLf & LRS(35001, oBabelFile.FilenameIn) & vbCrLf & LRS(35002, oInvoice.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name))
                                                    End If
                                                    sLine = WriteTextRecord(lNoOfTransactions, lRecordNumber, sFreetext)
                                                    oTStream.WriteLine(sLine)
                                                    lSeqNoTotal = lSeqNoTotal + 1
                                                    lRecordNumber = lRecordNumber + 1
                                                    ' WriteTextRecord pads only buffers shorter than
                                                    ' 105, so the length here is still over 105 and the
                                                    ' tail from character 106 is kept.
                                                    If Len(sFreetext) > 105 Then
                                                        sFreetext = Mid(sFreetext, 106)
                                                    Else
                                                        sFreetext = ""
                                                    End If
                                                End If
                                            Next oFreetext

                                            ' Leftover text becomes the invoice's last text
                                            ' record, and WriteTextRecord pads it to 105. The same
                                            ' 53 limit applies.
                                            If Len(sFreetext) > 0 Then

                                                If lRecordNumber > 53 Then 'Old code: 40
                                                    Err.Raise(35006, , LRS(35006, "Erhvervsgiro") & vbCrLf & LRS(35001, oBabelFile.FilenameIn) & vbCrLf & LRS(35002, oInvoice.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name))
                                                End If

                                                sLine = WriteTextRecord(lNoOfTransactions, lRecordNumber, sFreetext)
                                                oTStream.WriteLine(sLine)
                                                lSeqNoTotal = lSeqNoTotal + 1
                                            End If

                                        Next oInvoice ' next invoice

                                        ' The payment is marked only after all of its records have
                                        ' been written.
                                        oPayment.Exported = True

                                    End If

                                Next oPayment ' Next Payment

                            End If

                        Next oBatch 'Next BabelBatch
                    End If
                End If

                ' This runs for each BabelFile with matching payments, after the If blocks. The counter
                ' is increased first, so the trailer counts itself: header 1, record 20 gives 2,
                ' record 30 gives 3, and the trailer gives 4.
                If oBabelFile.VB_FilenameInNo = iFilenameInNo And bExportoBabel Then
                lSeqNoTotal = lSeqNoTotal + 1
                sLine = WriteRecord99(bEuroAccount, sI_Account, lSeqNoTotal, lNoOfSubTransactions, lNoOfSubAmount)
                oTStream.WriteLine(sLine)
                ' Resetting here and setting bFileStartWritten makes the next matching BabelFile
                ' start a fresh group with its own 10 header.
                lNoOfSubTransactions = 0
                lSeqNoTotal = 0
                lNoOfSubAmount = 0
                bFileStartWritten = True
                End If


            Next oBabelFile
        Catch ex As System.Exception

            ' oPayment is whichever payment a loop assigned last, which is the one being written
            ' when a builder raised.
            Throw New Payment.PaymentException("Function: WriteErhvervsgiroUtbet" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally

            ' The stream is closed on both success and failure, so lines already written stay in
            ' the file.
            If Not oTStream Is Nothing Then

                oTStream.Close()
                oTStream = Nothing

            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try
        ' Reached only when nothing was thrown. Failures leave through the rethrow above instead
        ' of returning False.
        Return True

    End Function

    ''' <summary>
    ''' Builds the group header: bank code 0213 for euro accounts or 1199 otherwise, then the
    ''' account padded to 10, and today's date as year, month, day. Next come 29 characters of
    ''' agreed rate and contract number, left blank when both are absent, then a three-letter
    ''' currency. Rate and contract number must be given together. Err.Raise throws, so a failed
    ''' check ends the call.
    ''' </summary>
    Private Function WriteRecord10(ByRef sI_Account As String, ByRef bEuroAccount As Boolean, ByRef nAgreedRate As Double, ByRef sContractNo As String, ByRef sCurrencyCode As String, ByRef sFilenameOut As String) As String
        Dim sReturnString As String
        Dim bMissingValues As Boolean = False

        '0000000 10 0000000000000ddmmyy00 NNNarrrrrr00000000000000000000000000000000000000000000nnn
        '1-7:     Løpenummer
        '9-10:    Posttype = 10
        '13-30:   Giroavdeling/kontonr
        '35-40:   Dato DDMMÅÅ
        '53-65:   Avtalt kurs.
        '48-69:   Avtalenr
        '102-104: Valuta

        sReturnString = "0000000" '1-7: Løpenummer
        sReturnString = sReturnString & "10 " '8-10 Recordtype
        If bEuroAccount Then
            sReturnString = sReturnString & "0213"
        Else
            sReturnString = sReturnString & "1199"
        End If
        sReturnString = sReturnString & "0"  '5-13 Bankens nummer
        ' Pads the account to 10 characters: 1234567 becomes 0001234567.
        sReturnString = sReturnString & vb_Utils.PadLeft(sI_Account, 10, "0") '14-30 personkonto
        sReturnString = sReturnString & Space(5)
        sReturnString = sReturnString & VB6.Format(Now, "YYMMDD")
        sReturnString = sReturnString & Space(4) & "00" & Space(3)
        ' A rate of 0 means no agreed rate. Then 13 plus 16 blanks fill the 29 positions that a
        ' rate and contract number would otherwise use.
        If nAgreedRate = 0 Then
            sReturnString = sReturnString & Space(13)    '48-60
            If sContractNo = "" Then    '61-69  avtalenummer

                sReturnString = sReturnString & Space(16)
            Else
                'ERROR! Missing agreed rate
                Err.Raise(35007, , LRS(35007) & vbCrLf & LRS(35004, "Erhvervsgiro") & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                bMissingValues = True
            End If
        Else
            If sContractNo = "" Then
                'ERROR! Missing contractno
                Err.Raise(35008, , LRS(35008) & vbCrLf & LRS(35004, "Erhvervsgiro") & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                bMissingValues = True
            Else
                ' The integer part is padded to 5 digits and the fraction is written as 8 digits
                ' without a separator. A rate of 7.5 gives "00007" and then "50000000".
                sReturnString = sReturnString & Replace(nAgreedRate.ToString("00000.00000000", System.Globalization.CultureInfo.InvariantCulture), ".", "") 'Helt tall og desimalpos, null hvis kurs settes til 1 for FIN
                ' The contract number is right-aligned in 16 positions with leading zeros.
                sReturnString = sReturnString & vb_Utils.PadLeft(sContractNo, 16, "0")  '61-69  avtalenummer

            End If
        End If

        '16.02.2010 - Rewritten parts of logic

        Select Case UCase(sCurrencyCode)
            ' An empty or NOK currency is written as DKK.
            Case "", "NOK"
                sReturnString = sReturnString & "DKK" '100-102
            Case "DKK"
                sReturnString = sReturnString & "DKK" '100-102  Valutakode DKK
            Case "EUR"
                sReturnString = sReturnString & "EUR" '100-102  Valutakode EUR
            Case Else
                'ERROR! Invalid currencycode
                Err.Raise(35009, , LRS(35009, UCase(sCurrencyCode), "Erhvervsgiro") & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                bMissingValues = True
        End Select

        ' The trailing blanks finish the header: 45 fixed characters, 29 for rate and contract, 3
        ' for currency and 48 blanks make 125.
        sReturnString = sReturnString & Space(48)

        If bMissingValues Then
            WriteRecord10 = "ERROR"
        Else
            WriteRecord10 = sReturnString
        End If

    End Function

    ''' <summary>
    ''' Builds the receiver record: transaction number, name, two address lines and city, each
    ''' padded to its width, and a zip code of at most four characters. The zip is right-aligned
    ''' with leading zeros, so "123" gives "0123". The name must be non-empty and the zip numeric,
    ''' non-empty and at most four characters long. The first failing check raises and ends the
    ''' call.
    ''' </summary>
    Private Function WriteRecord20(ByRef lNumberofTransactions As Integer, ByRef oPayment As Payment, ByRef sImportFilename As String) As String
        Dim sReturnString As String
        Dim bMissingValues As Boolean
        bMissingValues = False

        'Recordtype 20 mottaker

        '0000000 20 navn32ADRESSE 1.ADRESSE32ADRESSE32RRRRCCCCCCCCCCCCCCCC
        '1-7      Løpenr. > som de andre
        '9-10     Posttype = 20
        '14-45    Mottakers navn
        '45-75    Mottakers adresse 1
        '75-105   Mottakers adresse 2
        '106-109  Mottakers postnummer
        '110-124  Mottakers poststed
        '125-130  Blank
        sReturnString = Trim(Str(lNumberofTransactions))
        ' Common 10-character prefix of the detail records: seven-digit transaction number, record
        ' type and a blank. Transaction 12 gives "0000012" and then "20 ".
        sReturnString = vb_Utils.PadLeft(sReturnString, 7, "0") & "20" & " " '1-10
        If Len(oPayment.E_Name) = 0 Then
            ' ERROR! missing name
            Err.Raise(35010, , LRS(35010, "Erhvervsgiro") & vbCrLf & LRS(35001, sImportFilename) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount / 100) & vbCrLf & vbCrLf & LRS(10017))
            bMissingValues = True
        End If

        ' The three 30-character columns hold E_Name, E_Adr1 and E_Adr2, while E_Adr3 goes to
        ' record 21.
        sReturnString = sReturnString & vb_Utils.PadRight(oPayment.E_Name, 30, " ") 'Adresse 1

        sReturnString = sReturnString & vb_Utils.PadRight(oPayment.E_Adr1, 30, " ") 'Adresse 2

        sReturnString = sReturnString & vb_Utils.PadRight(oPayment.E_Adr2, 30, " ") 'Adresse 3

        If Not IsNumeric(oPayment.E_Zip) Then 'Postnummer
            ' ERROR! Postnummer ikke gyldig.
            Err.Raise(35011, , LRS(35011, "Erhvervsgiro") & vbCrLf & LRS(35001, sImportFilename) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name) & vbCrLf & vbCrLf & LRS(10017))
            bMissingValues = True
        End If
        If Len(oPayment.E_Zip) = 0 Then
            'ERROR! Postnummer kan ikke mangle
            Err.Raise(35012, , LRS(35012, "Erhvervsgiro") & vbCrLf & LRS(35001, sImportFilename) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name) & vbCrLf & vbCrLf & LRS(10017))
            bMissingValues = True
        End If
        If Len(oPayment.E_Zip) > 4 Then   'postnr er alfanummerisk, kan være inntil 4 lang
            'ERROR! Postnummer kan være maks 4 char.
            Err.Raise(35013, , LRS(35013, "4") & vbCrLf & LRS(35004, "Erhvervsgiro") & vbCrLf & LRS(35001, sImportFilename) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name) & vbCrLf & vbCrLf & LRS(10017))
            bMissingValues = True
        Else
            sReturnString = sReturnString & vb_Utils.PadLeft(oPayment.E_Zip, 4, "0") 'Postnummer
        End If

        sReturnString = sReturnString & vb_Utils.PadRight(oPayment.E_City, 15, " ") 'stedsnavn
        sReturnString = sReturnString & Space(6)

        If bMissingValues = True Then
            WriteRecord20 = "ERROR"
        Else
            WriteRecord20 = sReturnString
        End If

    End Function
    ''' <summary>
    ''' Builds the extra address line: E_Adr3 in 30 characters after the common prefix, then 85
    ''' blanks, making 125.
    ''' </summary>
    Private Function WriteRecord21(ByRef lNumberofTransactions As Integer, ByRef sAdr3 As String) As String
        Dim sReturnString As String

        sReturnString = Trim(Str(lNumberofTransactions))
        sReturnString = vb_Utils.PadLeft(sReturnString, 7, "0") & "21" & " "
        sReturnString = sReturnString & vb_Utils.PadRight(sAdr3, 30, " ") '30-60 adresse 3
        sReturnString = sReturnString & Space(85)
        WriteRecord21 = sReturnString

    End Function
    ''' <summary>
    ''' Builds the amount record for one invoice. It holds the prefix, the pay code from
    ''' bbGetPayCode, a reference block and a transaction code, then the remitter account, the
    ''' invoice amount padded to 12 and the payment date. For pay code 910 the reference block comes
    ''' from Unique_Id, chosen by its length. Otherwise it is sAdditionalID padded to 14, followed
    ''' by 18 and 0000.
    ''' </summary>
    Private Function WriteRecord30(ByRef lNumberofTransactions As Integer, ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef sAdditionalID As String, ByRef sImportFilename As String) As String
        ' Kall WriteRecord31 For å skrive ut strukturert tekst
        Dim sReturnString As String
        Dim bMissingValues As Boolean
        Dim PayCode As String
        Dim sKID As String

        'Recordtype 30 - Blir det feilmelding for en transaksjon, må vi kutte ut transaksjonen
        ' mangler recordtype 21-tekst
        '0000000 20 navn32ADRESSE 1.ADRESSE32ADRESSE32RRRRCCCCCCCCCCCCCCCC
        '1-7      løpenr
        '9-10     Posttype = 30
        '14-16    Tekstkode
        '17-30    Blank
        '31-70    KID ( les Statebank for nærmere forskjeller)
        '71-74    Transtype (dvs 1199)
        '76-80    Antall poster ( 1 = 0001)
        '86-87    Øreposter= 00
        '117-118  Øre
        '101-106  Betalingsdato DDMMÅÅ
        '107-116  Blank
        '117-127  1 desimal
        '128-139  Blank

        sReturnString = Trim(Str(lNumberofTransactions))
        sReturnString = vb_Utils.PadLeft(sReturnString, 7, "0") & "30" & " "

        'Check if betfor01, then only the first one is given a textcode

        'Different 3-digit textcodes
        '71 - KID if Lenght = 26 = BETFOR62 and gyro number registered in KID, otherwise BETREF26
        '73 - BETFOR01 and gyromaster
        '75 - BETFOR01 and own referencecode (i.e. KID), max 25 char. IN XML = BETREF25
        'BETFOR01 requires that the rec.18 appears only once pr. batch (!)
        ' 14.01.2010 - Changed to NOT be dependant on FileFromBank

        PayCode = bbGetPayCode(oPayment.PayCode, "ErhvervsGiro", oPayment.PayType, False, "", False) 'default B62

        sReturnString = sReturnString & PayCode '14-16 Transaksjon

        If PayCode = "910" Then
            'Extract KID or our reference from the Unique_ID
            ' If length = 26 then extract the last 16 char after VERY first char
            ' (other instituttes than Danske Bank/Visa/MasterCard may have 2 chars first)
            ' If length = 16 then extract all from Unique_ID

            Select Case Len(oInvoice.Unique_Id)

                ' Length 26: characters 3 to 18 form the reference, the first two characters
                ' follow as the code, then 00. For "71" plus 24 more characters, sKID is "71".
                Case 26
                    sReturnString = sReturnString & Mid(oInvoice.Unique_Id, 3, 16)
                    sKID = Left(oInvoice.Unique_Id, 2)
                    sReturnString = sReturnString & sKID
                    sReturnString = sReturnString & "00" '85 Id-type = 00

                ' Length 25: characters 3 to 17, then the first two characters and 00.
                Case 25
                    'Text referencetext instead of KID
                    sReturnString = sReturnString & Mid(oInvoice.Unique_Id, 3, 15)
                    sKID = Left(oInvoice.Unique_Id, 2)
                    sReturnString = sReturnString & sKID
                    sReturnString = sReturnString & "00" '85 Id-type = 00

                ' Length 27: characters 4 to 19, then the first character and characters 2 to 3.
                ' sKID holds one character here, so it never equals 71, 73 or 75 below.
                Case 27
                    ' KID and reference
                    sReturnString = sReturnString & Mid(oInvoice.Unique_Id, 4, 16)
                    sKID = Left(oInvoice.Unique_Id, 1)
                    sReturnString = sReturnString & sKID
                    sReturnString = sReturnString & Mid(oInvoice.Unique_Id, 2, 2)

                Case Else
                    'Unique_ID, or KID, is not found or invalid length
                    Err.Raise(35014, , LRS(35014, "4") & vbCrLf & LRS(35004, "Erhvervsgiro") & vbCrLf & LRS(35001, sImportFilename) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name) & vbCrLf & vbCrLf & LRS(10017))
                    bMissingValues = True
            End Select
        Else

            sReturnString = sReturnString & vb_Utils.PadLeft(sAdditionalID, 14, "0") 'Innbetalers avtalenr. 17-30   (15 plasser, juster venstre, fyll med 0 foran )
            sReturnString = sReturnString & "18" 'Transaksjon KID
            sReturnString = sReturnString & "0000" '85-86 Id-type = 00
        End If
        ' Transaksjonstype (betale fra - til konto) - 14-18
        ' KID er notert over
        ' Transcode
        If sKID = "71" Or sKID = "73" Or sKID = "75" Then
            ' Transaction code 0000 is used for codes 71, 73 and 75 or pay code 630, and 1199
            ' otherwise. sKID stays empty outside the 910 branch, so for other pay codes only
            ' PayCode decides.
            sReturnString = sReturnString & "0000"  'acc to ZenmeTro NORs rules
            ' 05.01.2010
        ElseIf PayCode = "630" Then
            sReturnString = sReturnString & "0000"
        Else
            sReturnString = sReturnString & "1199"  'account to giro
        End If
        sReturnString = sReturnString & "00000" '19-23 Serienr. blankes i girobanken.
        '5 blanke, brukes ved helautomatiske originalfiler

        If PayCode = "630" Then
            ' Pay code 630 writes ten zeros instead of the remitter's account.
            sReturnString = sReturnString & "0000000000" 'Remitters account
        Else
            sReturnString = sReturnString & vb_Utils.PadLeft(oPayment.I_Account, 10, "0") 'Remitters account 28-39 giro 9 sifre ( maks 11) ved kontoinnbetalinger
        End If
        sReturnString = sReturnString & Space(4)  '40-43 - blank
        sReturnString = sReturnString & "00" '44-45 Gruppe-ID
        ' The invoice amount is right-aligned in 12 positions with leading zeros.
        sReturnString = sReturnString & vb_Utils.PadLeft(Str(oInvoice.MON_InvoiceAmount), 12, "0")  '46-57 amount
        ' Error if giroday > 90 days
        If System.DateTime.FromOADate(vb_Utils.StringToDate(oPayment.DATE_Payment).ToOADate - Now.ToOADate) > System.DateTime.FromOADate(90) Then
            Err.Raise(35015, , Replace(LRS(35015, oPayment.DATE_Payment), "%2", "90") & vbCrLf & LRS(35004, "Erhvervsgiro") & vbCrLf & LRS(35001, sImportFilename) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name) & vbCrLf & vbCrLf & LRS(10017))
            bMissingValues = True

        Else
            ' Writes the last six characters of DATE_Payment as stored.
            sReturnString = sReturnString & Right$(oPayment.DATE_Payment, 6) '58-65 DDMMÅÅ
        End If

        ' Tax office and personal number fields are always written as zeros here, followed by
        ' fixed blanks.
        sReturnString = sReturnString & "0000000000" '66-75 Skattekontor (blank for alle unntatt ligningsgiro
        sReturnString = sReturnString & "000000000000" '76-87 personnummer (blank for alle unntatt ligningsgiro
        sReturnString = sReturnString & Space(5) '88-92 - blank
        sReturnString = sReturnString & Space(20) '93-112 - blank
        sReturnString = sReturnString & "  " '113-114 (116) Kontrollsifre. Här anges 77 vid JA, lämnas blank vid NEJ 14.01.2010
        WriteRecord30 = sReturnString

    End Function

    Private Function WriteRecord31(ByRef lNumberofTransactions As Integer, ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef sImportFilename As String) As String
        Dim sReturnString As String
        Dim bMissingValues As Boolean

        'the general case has year also, but this function is not used for Statebank only! ....000000130900000040000924511199000000071890....
        ' OK ...0000001310000000-0200000000000000710000        40000924511199000000071890....
        'Recordtype 31 Crossborder extra info
        '0000000 20 navn32ADRESSE 1.ADRESSE32ADRESSE32RRRRCCCCCCCCCCCCCCCC
        '1-7      løpenr
        '9-10     Posttype = 31
        '14-17    Tekstkode
        '19-24    Statebank date
        '25-26    Landkode
        '27-96    Statebank tekst
        bMissingValues = False

        sReturnString = Trim(Str(lNumberofTransactions))
        sReturnString = vb_Utils.PadLeft(sReturnString, 7, "0") & "31" & " "

        ' A one-character code is right-aligned in five positions and a four-character code
        ' left-aligned, so "A" gives four blanks and then "A".
        If Len(oInvoice.STATEBANK_Code) = 1 Then  'pos 14-17  'Always 1 byte or 4 bytes
            sReturnString = sReturnString & Space(4) & oInvoice.STATEBANK_Code
        ElseIf Len(oInvoice.STATEBANK_Code) = 4 Then
            sReturnString = sReturnString & oInvoice.STATEBANK_Code & " "
        Else
            Err.Raise(35016, , LRS(35016, oInvoice.STATEBANK_Code) & vbCrLf & LRS(35004, "Erhvervsgiro") & vbCrLf & LRS(35001, sImportFilename) & vbCrLf & LRS(35002, oInvoice.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name) & vbCrLf & vbCrLf & LRS(10017))
            bMissingValues = True
        End If
        ' An empty date skips both checks and is written as six blanks.
        If Len(oInvoice.STATEBANK_DATE) <> 0 Then ' 080103 - for STB-entries without date
            If Val(Left$(oInvoice.STATEBANK_DATE, 2)) > 13 Then
                'Error
                Err.Raise(35017, , LRS(35017, oInvoice.STATEBANK_DATE) & vbCrLf & LRS(35004, "Erhvervsgiro") & vbCrLf & LRS(35001, sImportFilename) & vbCrLf & LRS(35002, oInvoice.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name) & vbCrLf & vbCrLf & LRS(10017))
                bMissingValues = True
            Else
                ' The last four characters are compared as a number. For "052009", 05 passes the
                ' first check and 2009 lies in range.
                If Right$(oInvoice.STATEBANK_DATE, 4) < 2000 Or Right$(oInvoice.STATEBANK_DATE, 4) > 2100 Then
                    'Error
                    Err.Raise(35017, , LRS(35017, oInvoice.STATEBANK_DATE) & vbCrLf & LRS(35004, "Erhvervsgiro") & vbCrLf & LRS(35001, sImportFilename) & vbCrLf & LRS(35002, oInvoice.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name) & vbCrLf & vbCrLf & LRS(10017))
                    bMissingValues = True
                End If
            End If
        End If

        sReturnString = sReturnString & vb_Utils.PadLeft(oInvoice.STATEBANK_DATE, 6, " ") ' 18-23

        If Len(oPayment.E_CountryCode) <> 2 Then
            'Error
            Err.Raise(35018, , LRS(35018, oPayment.E_CountryCode) & vbCrLf & LRS(35004, "Erhvervsgiro") & vbCrLf & LRS(35001, sImportFilename) & vbCrLf & LRS(35002, oInvoice.MON_InvoiceAmount / 100) & vbCrLf & LRS(35003, oPayment.E_Name) & vbCrLf & vbCrLf & LRS(10017))
            bMissingValues = True
        Else
            sReturnString = sReturnString & oPayment.E_CountryCode '24-25
        End If

        ' Only the first 70 characters of STATEBANK_Text are meant for this record, since record
        ' 32 continues from character 71.
        sReturnString = sReturnString & vb_Utils.PadRight(oInvoice.STATEBANK_Text, 70, " ")
        sReturnString = sReturnString & Space(32)

        If bMissingValues = True Then
            WriteRecord31 = "ERROR"
        Else
            WriteRecord31 = sReturnString
        End If

    End Function
    ''' <summary>
    ''' Continues STATEBANK_Text from character 71, padded to 70, then 45 blanks. It is called only
    ''' when the text is longer than 70.
    ''' </summary>
    Private Function WriteRecord32(ByRef lNumberofTransactions As Integer, ByRef oInvoice As Invoice) As String
        Dim sReturnString As String

        sReturnString = Trim(Str(lNumberofTransactions))
        sReturnString = vb_Utils.PadLeft(sReturnString, 7, "0") & "32" & " "

        sReturnString = sReturnString & vb_Utils.PadRight(Mid$(oInvoice.STATEBANK_Text, 71), 70, " ")
        sReturnString = sReturnString & Space(45)
        WriteRecord32 = sReturnString

    End Function
    ''' <summary>
    ''' Builds one text record from the first 105 characters of sFreetext. The 105 characters are
    ''' written as three 35-character slices after the transaction number and the two-digit record
    ''' number, 40 to 53, which stands in the type position. sFreetext is ByRef, so padding a short
    ''' buffer to 105 also changes the caller's variable.
    ''' </summary>
    Private Function WriteTextRecord(ByRef lNumberofTransactions As Integer, ByRef lRecordNumber As Integer, ByRef sFreetext As String) As String
        Dim sReturnString As String

        If Len(sFreetext) < 105 Then
            'Changed 09.12.2010
            sFreetext = vb_Utils.PadRight(sFreetext, 105, " ")
        End If

        sReturnString = Trim(Str(lNumberofTransactions))
        sReturnString = vb_Utils.PadLeft(sReturnString, 7, "0")
        sReturnString = sReturnString & Trim(Str(lRecordNumber))
        sReturnString = sReturnString & " "
        ' Slices 1-35, 36-70 and 71-105 with 3, 3 and 4 blanks between and after them give 10 +
        ' 105 + 10 = 125 characters.
        sReturnString = sReturnString & Mid$(sFreetext, 1, 35)
        sReturnString = sReturnString & Space(3)
        sReturnString = sReturnString & Mid$(sFreetext, 36, 35)
        sReturnString = sReturnString & Space(3)
        sReturnString = sReturnString & Mid$(sFreetext, 71, 35)
        sReturnString = sReturnString & Space(4)

        WriteTextRecord = sReturnString

    End Function
    ''' <summary>
    ''' Builds the group trailer: an all-nines prefix and the same bank code choice as the header,
    ''' then the account and the group's record count including header and trailer. After them come
    ''' the count of 30 records and their amount sum, each zero-padded, making 125 characters.
    ''' </summary>
    Private Function WriteRecord99(ByRef bEuroAccount As Boolean, ByRef sI_Account As String, ByRef lNumberofRecords As Integer, ByRef lNumberofAmounts As Integer, ByRef lTotalAmount As Integer) As String
        Dim sReturnString As String

        'End record
        '0000000 20 999999999999999999999999999999999999999900000000000000
        '1-7      løpenr
        '9-10     Posttype = 99
        '11       blank
        '12-15    bankkode
        '16       0
        '17-26    Bankkontonr.
        '27-36    Antall transaksjoner pr. batch
        '37-46    Antall blanke (0000000000)
        '47-56    Antall beløpsposter pr. batch
        '57-70    Antall blanke (00000000000000)
        '71-84    Sum beløpsposter (oreverdi)
        '85-116   Blank
        '117-118  Malverks versionsnummer (00), brukes i leverandørenes interne system ved behov
        '119-126  Blank

        sReturnString = "9999999"
        sReturnString = sReturnString & "99"
        sReturnString = sReturnString & " "
        If bEuroAccount Then
            sReturnString = sReturnString & "0213"
        Else
            sReturnString = sReturnString & "1199"
        End If
        sReturnString = sReturnString & "0"
        sReturnString = sReturnString & vb_Utils.PadLeft(sI_Account, 10, "0") ' 17-26 remitter's account
        ' Trim$ removes the leading blank that Str gives a positive number, so 4 becomes
        ' 0000000004.
        sReturnString = sReturnString & vb_Utils.PadLeft(Trim$(Str(lNumberofRecords)), 10, "0")
        sReturnString = sReturnString & "0000000000"
        sReturnString = sReturnString & vb_Utils.PadLeft(Trim$(Str(lNumberofAmounts)), 10, "0")
        sReturnString = sReturnString & "00000000000000"
        sReturnString = sReturnString & vb_Utils.PadLeft(Trim$(Str(lTotalAmount)), 14, "0")
        sReturnString = sReturnString & Space(32)
        sReturnString = sReturnString & "00"
        sReturnString = sReturnString & Space(8)

        WriteRecord99 = sReturnString

    End Function

End Module

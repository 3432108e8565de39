' Appends payments from a set of BabelFile objects to an 80-character fixed-width debit payment
' file. WriteSEB_Sisu picks the files, batches and payments that belong to this output. It writes
' one date record for a new file. For each group of payments marked by GroupPayments, it writes a
' sender record, then name, address, bank, voucher and purpose-code records per invoice, then a
' reconciliation record. The record builders share module-level totals, a record counter and a
' running payment number, so they must be called in the order the driver uses. Payments and
' invoices are flagged Exported as they are written, so later passes skip them.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module WriteSEBSisu
    ''' <summary>
    ''' Line buffer used by the driver; each record builder declares a local sLine that hides this
    ''' one.
    ''' </summary>
    Private sLine As String
    Private oBatch As Batch
    ''' <summary>
    ''' nFileSumAmount sums invoice-currency amounts of non-zero voucher records since the last date
    ''' or sender record. nFileNoRecords counts written records and is printed in the reconciliation
    ''' record.
    ''' </summary>
    Private nFileSumAmount, nFileNoRecords As Double
    ''' <summary>
    ''' Running invoice number used as the 7-digit payee number when an invoice has no SupplierNo.
    ''' It is reset only when a date record is written, so it keeps counting across calls that
    ''' append to the same file.
    ''' </summary>
    Private iPayNumber As Integer
    ''' <summary>
    ''' Local-currency counterpart of nFileSumAmount, accumulated from MON_LocalAmount and reset at
    ''' the same points.
    ''' </summary>
    Private nFileSumAmountSEK As Double
    ''' <summary>
    ''' True once the output file is known to have a date record. This stops a second one from being
    ''' written when appending.
    ''' </summary>
    Private bFileStartWritten As Boolean

    ''' <summary>
    ''' Writes all qualifying payments for iFormat_ID to sFilenameOut. When bMultiFiles is True, a
    ''' payment must also have I_Account equal to sI_Account and an own-reference suffix equal to
    ''' sOwnRef. Returns True on completion; any failure is rethrown as a PaymentException instead.
    ''' </summary>
    Function WriteSEB_Sisu(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sAdditionalID As String) As Boolean

        Dim oFs As New Scripting.FileSystemObject
        Dim oBabelFile As BabelFile
        Dim bExportoBabel As Boolean
        Dim oFileStream As Scripting.TextStream
        Dim i, l, nAmount, nAmountEuro As Double
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sAlphaKID As String
        Dim bExportBatch, bExportThisPayment As Boolean
        Dim lCounter1 As Long
        Dim sTmp, sOldOwnRef As String
        Dim bExportDivider As Boolean

        Try

            Dim oGroupedPayments As New GroupPayments

            ' The record counter starts from zero on every call, whatever an earlier call left in
            ' it.
            nFileNoRecords = 0

            ' 08.09.2017
            ' added next row
            If Len(Dir(sFilenameOut)) > 0 Then
                ' A file that already exists at the path is treated as already holding its date
                ' record, so records are appended without a new one.
                bFileStartWritten = True
            Else
                bFileStartWritten = False
            End If

            ' Opens in append mode and creates the file if it is missing (third argument True), so
            ' earlier content is kept.
            oFileStream = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            bExportoBabel = False
            bExportBatch = False
            bExportThisPayment = False
            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                ' Mark all payments to be exported;
                If (oBabelFile.StatusCode = "00" And Not oBabelFile.FileFromBank) Or oBabelFile.StatusCode = "02" Then
                    ' This first scan only looks for a single qualifying payment. Finding one ends
                    ' the scan and enables the whole BabelFile for writing.
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Cancel = False And oPayment.Exported = False Then
                                    If bMultiFiles = False Then
                                        bExportoBabel = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                ' Takes the text after the first "&?" as the
                                                ' own-reference suffix. For example, "ABC&?X1" gives
                                                ' InStr 4 and Len 7, so Right(7-4-1 = 2) returns
                                                ' "X1".
                                                sTmp = VB.Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sTmp = vbNullString
                                            End If
                                            ' Option Compare Text makes this comparison, and InStr
                                            ' above, ignore case.
                                            If sTmp = sOwnRef Then
                                                bExportoBabel = True
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                            If bExportoBabel Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oBatch
                Else
                    ' Files outside the status filter (status 00 not from the bank, or status 02)
                    ' get every payment flagged Exported, so nothing in them is written here or in
                    ' later calls.
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            oPayment.Exported = True
                        Next oPayment
                    Next oBatch
                End If

                If bExportoBabel Then

                    ' 08.09.2017
                    ' added check for bFileStart;

                    'BOF-MAL Date Record
                    If bFileStartWritten = False Then
                        ' The date record is written once per output file. iPayNumber restarts at
                        ' 0 here, so fallback payee numbers begin at 1.
                        sLine = WriteSEBSisuDateRecord(oBabelFile)
                        oFileStream.WriteLine(sLine)
                        iPayNumber = 0
                        bFileStartWritten = True
                    End If
                    'EOF MAL

                    i = 0
                    For Each oBatch In oBabelFile.Batches
                        ' Grouping settings are applied again for each batch before
                        ' MarkIdenticalPayments runs on it.
                        oGroupedPayments.SetGroupingParameters(True, True, False, False, False, False, False, False, False)

                        bExportBatch = False
                        ' Same qualification test as the file-level scan, applied per batch. A
                        ' batch is written only if at least one of its payments qualifies.
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Cancel = False And oPayment.Exported = False Then
                                    If bMultiFiles = False Then
                                        bExportBatch = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sTmp = VB.Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sTmp = vbNullString
                                            End If
                                            If sTmp = sOwnRef Then
                                                bExportBatch = True
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                            If bExportBatch Then
                                Exit For
                            End If
                        Next oPayment

                        'Only export if all payments in batch is within the same time;
                        If bExportBatch Then
                            i = i + 1

                            ' Up to Payments.Count passes. Each pass writes at most one sender
                            ' record, then every payment that has SpecialMark set, is not yet
                            ' Exported and is selected for this file. Marking those Exported keeps
                            ' later passes from writing them again.
                            For lCounter1 = 1 To oBatch.Payments.Count

                                ' Tracks whether this pass has opened a sender record. The
                                ' reconciliation record is written only for passes that wrote
                                ' something.
                                bExportDivider = False
                                oGroupedPayments.Batch = oBatch
                                ' Payments left with SpecialMark set after this call are the ones
                                ' this pass may write. Unmarked ones wait for a later pass.
                                oGroupedPayments.MarkIdenticalPayments(True)

                                'BOF-1 SenderRecord
                                l = 0
                                For Each oPayment In oBatch.Payments
                                    ' Unmarked or already exported payments are skipped without
                                    ' any selection check.
                                    If oPayment.SpecialMark = True And oPayment.Exported = False Then
                                        bExportThisPayment = False
                                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                            If oPayment.SpecialMark = True And oPayment.Cancel = False And oPayment.Exported = False Then
                                                If bMultiFiles = False Then
                                                    bExportThisPayment = True
                                                Else
                                                    If oPayment.I_Account = sI_Account Then
                                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                            sTmp = VB.Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                        Else
                                                            sTmp = vbNullString
                                                        End If
                                                        If sTmp = sOwnRef Then
                                                            bExportThisPayment = True
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' SpecialMark and Exported are already known true
                                                ' and false here, so only a cancelled payment
                                                ' reaches this branch. Flagging it Exported keeps
                                                ' later passes from looking at it again.
                                                oPayment.Exported = True 'Not export selected
                                            End If
                                        End If
                                        If bExportThisPayment Then
                                            If bExportDivider = False Then
                                                ' The sender record takes the payment date of the
                                                ' first payment written in this pass.
                                                sLine = WriteSEBSisu_SenderRecord(oBabelFile, oBatch, oPayment.DATE_Payment)
                                                oFileStream.WriteLine(sLine)
                                                bExportDivider = True
                                            End If

                                            l = l + 1

                                            'Invoice
                                            For Each oInvoice In oPayment.Invoices
                                                ' Each invoice takes the next number. That number is
                                                ' the fallback payee number in the 2, 3, 4, 5 and R
                                                ' records written below.
                                                iPayNumber = iPayNumber + 1

                                                '20.09.2019 - changes because of new features of Sisu
                                                sLine = WriteSEBSisu_Namnpost(oPayment)
                                                oFileStream.WriteLine(sLine)

                                                sLine = WriteSEBSisu_Adresspost(oPayment)
                                                oFileStream.WriteLine(sLine)

                                                sLine = WriteSEBSisu_Bankpost(oPayment)
                                                oFileStream.WriteLine(sLine)

                                                sTmp = vbNullString
                                                ' Free texts are joined with a leading space each,
                                                ' then trimmed. Parts " A" and " B" give " A B",
                                                ' which becomes "A B" and is the voucher text.
                                                For Each oFreetext In oInvoice.Freetexts
                                                    sTmp = sTmp & " " & Trim(oFreetext.Text)
                                                Next oFreetext
                                                sTmp = Trim(sTmp)
                                                ' Passing False adds this invoice's amounts to the
                                                ' running totals reported by the reconciliation
                                                ' record.
                                                sLine = WriteSEBSisu_VoucherRecord(oPayment, oInvoice, sTmp, False)
                                                oFileStream.WriteLine(sLine)

                                                sLine = WriteSEBSisu_Riksbankpost(oInvoice)
                                                oFileStream.WriteLine(sLine)

                                                ' Make a copy of original line with Own Reference
                                                If oBabelFile.UseReturnFiles Then
                                                    ' With return files enabled and an own reference
                                                    ' present, a second voucher and purpose-code pair is
                                                    ' written. It has zero amounts, so it does not
                                                    ' change the totals, and it carries the reference as
                                                    ' its text.
                                                    If Not EmptyString(oInvoice.REF_Own) Then
                                                        sLine = WriteSEBSisu_VoucherRecord(oPayment, oInvoice, oInvoice.REF_Own, True)
                                                        oFileStream.WriteLine(sLine)
                                                        sLine = WriteSEBSisu_Riksbankpost(oInvoice)
                                                        oFileStream.WriteLine(sLine)
                                                    End If
                                                End If

                                                ' Invoice and payment flags are set only after all
                                                ' their records are written. A payment interrupted
                                                ' by an exception stays unexported.
                                                oInvoice.Exported = True

                                            Next oInvoice
                                            oPayment.Exported = True
                                        End If
                                    End If
                                Next oPayment

                                'EOF-1 Sender
                                If bExportDivider Then
                                    ' Closes the pass with totals gathered since the sender record
                                    ' reset them. The fields are filled only when the collection's
                                    ' first BabelFile has a first batch with payments.
                                    sLine = WriteSEBSisu_Avstamningspost(oBabelFiles.Item(1))
                                    oFileStream.WriteLine(sLine)
                                    ' Zeroing the counter here makes the next sender record count
                                    ' itself as 1.
                                    nFileNoRecords = 0
                                    bExportDivider = False
                                End If

                            Next lCounter1
                        End If
                    Next oBatch


                End If
            Next oBabelFile

        Catch ex As Exception

            ' Wraps any error with the function name, the payment held by the loop variable at
            ' that moment (possibly Nothing) and the output path.
            Throw New Payment.PaymentException("Function: WriteSEB_Sisu" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Runs on success and failure alike, so the file is closed and the records appended so
            ' far are kept.
            If Not oFileStream Is Nothing Then
                oFileStream.Close()
                oFileStream = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when nothing was thrown, so callers see failures as exceptions and never as
        ' False.
        WriteSEB_Sisu = True

    End Function
    ''' <summary>
    ''' Builds the "D" record and starts a new file: it clears both sums and sets the counter to 1
    ''' for itself. The account is the first payment's I_Account without hyphens or spaces,
    ''' zero-padded to 11. For example, "5000-12 345" becomes "00500012345". Today's date follows as
    ''' YYMMDD, then the version text and 48 zeros, for 1+11+6+14+48 = 80 characters.
    ''' </summary>
    Public Function WriteSEBSisuDateRecord(ByVal oBabelFile As BabelFile) As String
        Dim sLine As String
        nFileSumAmount = 0
        nFileSumAmountSEK = 0
        nFileNoRecords = 1
        'FIXED FIELD DESCRIPTIONS                          LENGTH POS IN RECORD
        '----------------------------------------------------------------------
        'Record identifier: “D” = debit                        1       1
        sLine = "D"
        ' With no batches, or an empty first batch, the record is just "D".
        If oBabelFile.Batches.Count > 0 Then
            If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
                'Account no                                  11      2
                sLine = sLine & vb_Utils.PadLeft(Replace(Replace(oBabelFile.Batches.Item(1).Payments.Item(1).I_Account, "-", ""), " ", ""), 11, "0")
                'Transaction date in YYMMDD format             6      13
                sLine = sLine & VB6.Format(Date.Today, "YYMMDD")
                'SESISUVERSION2                               14      19
                sLine = sLine & "SESISUVERSION2"
                'Free text                                    48      33
                sLine = sLine & New String("0", 48)
            End If
        End If
        WriteSEBSisuDateRecord = sLine

    End Function
    ''' <summary>
    ''' Builds the "1" sender record that opens each pass. It clears both sums so the following
    ''' reconciliation record reports only this pass, and adds one to the counter. Layout:
    ''' 1+11+25+35+6+1+1 = 80 characters.
    ''' </summary>
    Public Function WriteSEBSisu_SenderRecord(ByVal oBabelFile As BabelFile, ByVal oBatch As Batch, ByVal sDate As String) As String
        Dim sLine As String
        nFileSumAmount = 0
        nFileSumAmountSEK = 0
        nFileNoRecords = nFileNoRecords + 1
        'FIXED FIELD DESCRIPTIONS                          LENGTH POS IN RECORD
        '----------------------------------------------------------------------
        'Record identifier: “1”                            1       1
        ' Record type 1, Sender
        sLine = "1"
        ' An empty batch yields the bare "1".
        If oBatch.Payments.Count > 0 Then
            If oBatch.Payments.Count > 0 Then
                'Ratepayers account                          11      2
                sLine = sLine & vb_Utils.PadLeft(Replace(Replace(oBatch.Payments.Item(1).I_Account, "-", ""), " ", ""), 11, "0") 'Debetkonto
                ' Vismaintegrations
                If oBatch.VB_ProfileInUse Then
                    'Name of the company                        25      13
                    sLine = sLine & PadRight(UCase(oBatch.VB_Profile.CompanyName), 25, " ")
                    'Address                                    35      38
                    sLine = sLine & PadRight(oBatch.VB_Profile.CompanyZip & " " & oBatch.VB_Profile.CompanyCity, 35, " ")
                    ' Vanlig
                Else
                    ' Without a profile, the integrator case uses the file's name plus the first
                    ' payment's address parts joined with spaces and cut to 35 characters.
                    ' Otherwise both fields are left blank.
                    If IsThisVismaIntegrator() Then
                        'Name of the company                        25      13
                        sLine = sLine & PadRight(UCase(oBabelFile.Visma_FrmName), 25, " ")
                        'Address                                    35      38
                        Dim sAdr As String
                        If oBatch.Payments.Count > 0 Then
                            sAdr = Left$(Trim$(oBatch.Payments(1).I_Adr1) & " " & Trim$(oBatch.Payments(1).I_Adr2) & " " & Trim$(oBatch.Payments(1).I_Zip) & " " & Trim$(oBatch.Payments(1).I_City), 35)
                        Else
                            sAdr = ""
                        End If
                        sLine = sLine & PadRight(sAdr, 35, " ")
                    Else
                        'Name of the company                        25      13
                        sLine = sLine & Space(25)
                        'Address                                    35      38
                        sLine = sLine & Space(35)
                    End If
                End If
                'Date for the transfer                        6      73
                ' iFormat = 4 - YYMMDD - fast format
                sLine = sLine & Mid$(sDate, 3)
                'Number of records                            1       79  Alltid 0
                ' 15.01.2016
                ' According to SEB-filespecs., must always be 0.
                sLine = sLine & "0"

                'Reserved                                     1       80
                sLine = sLine & Space(1)
            End If
        End If
        WriteSEBSisu_SenderRecord = sLine

    End Function
    ''' <summary>
    ''' Builds the "2" name record. The payee number is the first invoice's SupplierNo when present,
    ''' else iPayNumber, zero-padded to 7. The driver calls this only inside the invoice loop, so
    ''' Invoices(1) exists. Layout: 1+7+30+33+7+1+1 = 80 characters.
    ''' </summary>
    Public Function WriteSEBSisu_Namnpost(ByVal oPayment As Payment) As String
        Dim sLine As String

        nFileNoRecords = nFileNoRecords + 1

        'Record identifier: “2”                         1        1
        sLine = "2"
        '20.09.2019 - changes because of new features of Sisu
        ' 26.01.2018
        'if Supplierno, then it should be placed here
        'Number of supplier:s account no               7        2
        If Not EmptyString(oPayment.Invoices(1).SupplierNo) Then
            sLine = sLine & vb_Utils.PadLeft(oPayment.Invoices(1).SupplierNo, 7, "0")
        Else
            sLine = sLine & vb_Utils.PadLeft(Str(iPayNumber), 7, "0")
        End If

        'Payee’s name (Account name)                  30        9
        sLine = sLine & PadRight(UCase(oPayment.E_Name), 30, " ")
        'Blank                                       33        39
        sLine = sLine & Space(33)
        'Reserved for future enhancements              7       72
        sLine = sLine & Space(7)
        'Distance                                      1      79
        sLine = sLine & "0"
        'Specification fee level                        1      80       Anges med      ANM      *5)
        If oPayment.MON_ChargeMeDomestic And Not oPayment.MON_ChargeMeAbroad Then
            ' All dommestic
            sLine = sLine & "0"
        ElseIf Not oPayment.MON_ChargeMeDomestic And Not oPayment.MON_ChargeMeAbroad Then
            ' All Common
            sLine = sLine & "2"
        ElseIf oPayment.MON_ChargeMeDomestic And oPayment.MON_ChargeMeAbroad Then
            ' All me
            sLine = sLine & "3"
        Else
            ' Charges to the sender abroad only fall back to level 0, the same as domestic-only.
            sLine = sLine & "0"
        End If

        WriteSEBSisu_Namnpost = sLine

    End Function
    ''' <summary>
    ''' Builds the "3" address record, keyed by the same payee number as the name record. Layout:
    ''' 1+7+1+1+2+30+33+2+2+1 = 80 characters.
    ''' </summary>
    Public Function WriteSEBSisu_Adresspost(ByVal oPayment As Payment) As String
        Dim sLine As String

        nFileNoRecords = nFileNoRecords + 1

        'Record identifier: “3”                        1        1
        sLine = "3"

        '20.09.2019 - changes because of new features of Sisu
        ' 26.01.2018
        'if Supplierno, then it should be placed here
        'Number of supplier:s account no               7        2
        If Not EmptyString(oPayment.Invoices(1).SupplierNo) Then
            sLine = sLine & vb_Utils.PadLeft(oPayment.Invoices(1).SupplierNo, 7, "0")
        Else
            sLine = sLine & vb_Utils.PadLeft(Str(iPayNumber), 7, "0")
        End If

        'Payee account satus                           1        9
        ' 1 = account exists in Plusgirot. xx-xxxxxx-x
        ' 0 = account holder is not present in the Plusgirot register
        If EmptyString(oPayment.E_Account) Then
            ' Status is 0 when the payee account is empty and 1 otherwise.
            sLine = sLine & "0"
        Else
            sLine = sLine & "1"
        End If

        'Type of payment                               1      10
        ' 1 = Priority payment
        ' 2 = Payment to payees own account at SEB
        ' 0 = Other payments
        If oPayment.Priority = True Then
            ' Priority wins over the own-account test. A priority payment to an own account is
            ' still typed 1.
            sLine = sLine & "1"
        ElseIf oPayment.ToOwnAccount = True Or oPayment.PayCode = "403" Then
            sLine = sLine & "2"
        Else
            sLine = sLine & "0"
        End If

        'Blank                                         2      11
        sLine = sLine & "  "

        'Address Line 1                               30        13
        sLine = sLine & PadRight(UCase(Trim$(oPayment.E_Adr1) & " " & Trim$(oPayment.E_Adr2)), 30, " ")

        If Len(Trim$(oPayment.E_Adr3)) > 0 Then
            sLine = sLine & PadRight(UCase(oPayment.E_Adr3), 33, " ")
        Else
            If Len(Trim$(oPayment.E_Adr1)) + 1 + Len(Trim$(oPayment.E_Adr2)) > 30 Then
                sLine = sLine & PadRight(UCase(oPayment.E_Adr2), 33, " ")
            Else
                'Address Line 2                              33        43
                sLine = sLine & Space(33)
            End If

        End If

        'Reserved for future I-enkel use              2        76
        sLine = sLine & Space(2)

        'Country                                      2        78
        sLine = sLine & PadRight(UCase(oPayment.E_CountryCode), 2, " ")

        'Reserved                                   1        80
        sLine = sLine & Space(1)

        WriteSEBSisu_Adresspost = sLine

    End Function
    ''' <summary>
    ''' Builds the "4" bank record: SWIFT code, payee account without spaces, then a bank field.
    ''' Layout: 1+7+12+30+30 = 80 characters.
    ''' </summary>
    Public Function WriteSEBSisu_Bankpost(ByVal oPayment As Payment) As String
        Dim sLine As String

        nFileNoRecords = nFileNoRecords + 1

        'Record identifier: “4”                        1       1
        sLine = "4"
        '20.09.2019 - changes because of new features of Sisu
        ' 26.01.2018
        'if Supplierno, then it should be placed here
        'Number of supplier:s account no               7        2
        If Not EmptyString(oPayment.Invoices(1).SupplierNo) Then
            sLine = sLine & vb_Utils.PadLeft(oPayment.Invoices(1).SupplierNo, 7, "0")
        Else
            sLine = sLine & vb_Utils.PadLeft(Str(iPayNumber), 7, "0")
        End If
        'SWIFT                                       12       9
        sLine = sLine & PadRight(oPayment.BANK_SWIFTCode, 12, " ")

        'Account no                                  30       21
        sLine = sLine & PadRight(Replace(oPayment.E_Account, " ", ""), 30, " ")

        'BIC name / Bank name and address            30       51
        'Name of the bank                                     Bankens namn
        'Address of the Bank                                  Gatuadress
        If Not EmptyString(oPayment.BANK_BranchNo) Then
            ' A branch number takes priority and is prefixed with "//", so "123" becomes "//123"
            ' padded to 30. Only without one are the bank name and first address line used.
            sLine = sLine & PadRight("//" & oPayment.BANK_BranchNo, 30, " ")
        Else
            sLine = sLine & PadRight(Trim$(oPayment.BANK_Name) & " " & Trim$(oPayment.BANK_Adr1), 30, " ")
        End If

        WriteSEBSisu_Bankpost = sLine

    End Function
    ''' <summary>
    ''' Builds the "5" voucher record with the local amount in 11 characters and the invoice amount
    ''' in 13. When bZeroAmount is True, both amounts are written as 0 and the totals are left
    ''' unchanged. Layout: 1+7+25+11+10+3+6+2+13+1+1 = 80 characters.
    ''' </summary>
    Public Function WriteSEBSisu_VoucherRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sTxt As String, ByVal bZeroAmount As Boolean) As String
        Dim sLine As String

        If bZeroAmount = False Then
            nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
            nFileSumAmountSEK = nFileSumAmountSEK + oInvoice.MON_LocalAmount
        End If
        nFileNoRecords = nFileNoRecords + 1

        'Record identifier 5                           1  1
        sLine = "5"

        '20.09.2019 - changes because of new features of Sisu
        ' 26.01.2018
        'if Supplierno, then it should be placed here
        'Number of supplier:s account no               7        2
        If Not EmptyString(oInvoice.SupplierNo) Then
            sLine = sLine & vb_Utils.PadLeft(oInvoice.SupplierNo, 7, "0")
        Else
            sLine = sLine & vb_Utils.PadLeft(Str(iPayNumber), 7, "0")
        End If

        'Voucher number                  25  9
        sLine = sLine & PadRight(sTxt, 25, " ")

        'Amount in crowns                11      34
        Dim sAmount As String
        ' The absolute value is formatted first; a sign is encoded below by changing the last
        ' digit.
        sAmount = LTrim(Str(Math.Abs(oInvoice.MON_LocalAmount)))
        ' For negative amounts, the last digit is replaced: 0 with "-" and 1 to 9 with J to R. For
        ' example, -1234 becomes "1234" and then "123M".
        If oInvoice.MON_LocalAmount < 0 Then
            Select Case VB.Right$(sAmount, 1)
                Case "0"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "-"
                Case "1"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "J"
                Case "2"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "K"
                Case "3"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "L"
                Case "4"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "M"
                Case "5"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "N"
                Case "6"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "O"
                Case "7"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "P"
                Case "8"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "Q"
                Case "9"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "R"
            End Select
        End If
        ' Zero-amount copies override the value after sign handling, so the field becomes all
        ' zeros.
        If bZeroAmount Then
            sAmount = CStr(0)
        End If
        sLine = sLine & vb_Utils.PadLeft(sAmount, 11, "0")

        'Specification number                10      45
        'Empty
        sLine = sLine & New String(" ", 10)

        'Currency code                   3      55
        ' Your amount (currency in the first ))
        sLine = sLine & PadRight(UCase(oPayment.MON_InvoiceCurrency), 3, " ")

        'Due date                        6      58
        If oPayment.MON_InvoiceAmount < 0 Then
            ' The due date is filled from characters 3 to 8 of the payment date only for negative
            ' payment amounts. Otherwise it is six zeros.
            sLine = sLine & Mid$(oPayment.DATE_Payment, 3, 6)
        Else
            sLine = sLine & New String("0", 6)
        End If

        'Price factor                    2      64
        sLine = sLine & "00"

        ' Your Amount
        'Amount in columns 1 or 4         13     66
        sAmount = LTrim(Str(Math.Abs(oInvoice.MON_InvoiceAmount)))
        ' Same last-digit sign mapping, applied to the invoice-currency amount for the
        ' 13-character field.
        If oInvoice.MON_InvoiceAmount < 0 Then
            Select Case VB.Right$(sAmount, 1)
                Case "0"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "-"
                Case "1"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "J"
                Case "2"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "K"
                Case "3"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "L"
                Case "4"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "M"
                Case "5"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "N"
                Case "6"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "O"
                Case "7"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "P"
                Case "8"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "Q"
                Case "9"
                    sAmount = Microsoft.VisualBasic.Left(sAmount, Len(sAmount) - 1) & "R"
            End Select
        End If
        If bZeroAmount Then
            sAmount = CStr(0)
        End If
        sLine = sLine & vb_Utils.PadLeft(sAmount, 13, "0")

        'Account item no (Always 0)      1      79
        sLine = sLine & "0"

        'Reserved                        1      80     Preferableby 0
        sLine = sLine & "0"

        WriteSEBSisu_VoucherRecord = sLine

    End Function
    ''' <summary>
    ''' Builds the "R" purpose-code record: the payee number, a blank, the trimmed STATEBANK_Code
    ''' right-aligned in 3 characters, then blanks, for 1+7+1+3+68 = 80 characters.
    ''' </summary>
    Public Function WriteSEBSisu_Riksbankpost(ByVal oInvoice As Invoice) As String
        Dim sLine As String

        nFileNoRecords = nFileNoRecords + 1

        'Record identifier                             1        1
        sLine = "R"
        '20.09.2019 - changes because of new features of Sisu
        ' 26.01.2018
        'if Supplierno, then it should be placed here
        'Number of supplier:s account no               7        2
        If Not EmptyString(oInvoice.SupplierNo) Then
            sLine = sLine & vb_Utils.PadLeft(oInvoice.SupplierNo, 7, "0")
        Else
            sLine = sLine & vb_Utils.PadLeft(Str(iPayNumber), 7, "0")
        End If

        'Reserve                                     1         9
        sLine = sLine & Space(1)

        'Text code (riksbank:s purpose code)          3        10
        sLine = sLine & PadLeft$(Trim$(oInvoice.STATEBANK_Code), 3, " ")

        'Blank                                       68        13
        sLine = sLine & Space(68)

        WriteSEBSisu_Riksbankpost = sLine

    End Function
    ''' <summary>
    ''' Builds the "6" reconciliation record with the local-currency sum, the record count and the
    ''' invoice-currency sum. The count includes this record. One invoice after a date record gives
    ''' date 1, sender 2, five invoice records 7, this record 8. The next pass, counted from the
    ''' reset, gives 1+5+1 = 7.
    ''' </summary>
    Public Function WriteSEBSisu_Avstamningspost(ByVal oBabelFile As BabelFile) As String
        Dim sLine As String

        nFileNoRecords = nFileNoRecords + 1

        'FIXED FIELD DESCRIPTIONS                          LENGTH POS IN RECORD
        '----------------------------------------------------------------------
        'Record identifier: “6” = debit                        1       1
        sLine = "6"

        ' The filled layout is 1+7+12+12+12+19+15+2 = 80 characters. CStr of the sums fits these
        ' digit fields only for whole amounts.
        If oBabelFile.Batches.Count > 0 Then
            If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
                ' Zero filled
                sLine = sLine & New String("0", 7)
                'Voucher total amount, SEK                   12      8
                sLine = sLine & vb_Utils.PadLeft(CStr(nFileSumAmountSEK), 12, "0")
                ' Blank
                sLine = sLine & Space(12)
                'Number of typtransactions                 12      20
                sLine = sLine & vb_Utils.PadLeft(CStr(nFileNoRecords), 12, "0")
                ' Blank
                sLine = sLine & Space(19)
                'File total amount                          15      51
                sLine = sLine & vb_Utils.PadLeft(CStr(nFileSumAmount), 15, "0")
                ' Blank
                sLine = sLine & Space(2)
            End If
        End If

        ' PadLine is called with 80 and "0"; when the first batch is missing or empty, the record
        ' holds only "6" before this step.
        sLine = resource.PadLine(sLine, 80, "0")
        WriteSEBSisu_Avstamningspost = sLine

    End Function


End Module

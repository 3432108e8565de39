' Appends Singapore GIRO payment records to a fixed-width bank file. WriteRENLENEX_SG_Giro walks
' every BabelFile and batch, and writes only those holding a payment that matches the format ID,
' is neither cancelled nor exported, has bank country "SG" and, in multi-file mode, matches the
' given account and own reference. Qualifying payments are written in groups chosen by
' GroupPayments: a batch-start line whenever a group, debit account or payment date begins, then a
' detail line and an INV line per invoice. The module field sSpecial carries the current file's
' Special value into the batch-start builder.
Option Compare Text
Option Strict Off
Option Explicit On

Module Write_RENLENEX

    Dim sLine As String
    Dim iNoOfRecords As Double = 0
    Dim iBatchSequence As Integer = 0
    Dim oBatch As Batch
    Dim nBatchDebitAmount, nBatchCreditAmount As Double
    Dim nFileDebitAmount, nFileCreditAmount, nFileAmount As Double
    ''' <summary>
    ''' Set from each BabelFile's Special before its batches are written, and read by
    ''' WriteRENLENEX_SG_Giro_BatchStart to choose the execution date; under Option Compare Text
    ''' those comparisons ignore case.
    ''' </summary>
    Dim sSpecial As String
    ''' <summary>
    ''' When bMultiFiles is False, format ID, cancel/export state and country "SG" alone decide.
    ''' When it is True, I_Account must also equal sI_Account, and the REF_Own text after "&amp;?"
    ''' must equal sOwnRef.
    ''' </summary>
    Public Function WriteRENLENEX_SG_Giro(ByRef oBabelFiles As BabelFiles, _
    ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, _
    ByRef iFormat_ID As Short, ByRef sI_Account As String, _
    ByRef sOwnRef As String, ByRef sCompanyNo As String, ByVal sBranch As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFoundPayment As Boolean
        Dim bExportoBabel As Boolean
        Dim sPaymentOwnRef As String = ""
        Dim bFirstPayment As Boolean = False
        Dim sOldI_Account As String = ""
        Dim dOldDate As Date

        Dim bFoundBatchToExport As Boolean
        Dim bFoundPaymentToExport As Boolean

        Dim oGroupPayments As GroupPayments
        Dim iDollarOnlyCount As Long = 0

        ' Bruk av nye rutiner for gruppering av betalinger:
        Try

            oGroupPayments = New GroupPayments
            oGroupPayments.GroupCrossBorderPayments = True

            oGroupPayments.SetGroupingParameters(True, True, False, _
            True, True, False, False, False, False)

            oFs = New Scripting.FileSystemObject
            ' The file is opened for appending with create set to True, so lines go after whatever
            ' the file already holds, and a missing file is created.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                ' Check first if there are any payments to be exported on this oBabelfile
                bFoundPaymentToExport = False
                sSpecial = oBabelFile.Special
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' This first pass only decides whether this BabelFile has any qualifying
                        ' payment and stops at the first one, so files without one produce no
                        ' output.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not oPayment.Cancel And Not oPayment.Exported Then
                                If oPayment.BANK_CountryCode = "SG" Then
                                    If Not bMultiFiles Then
                                        bFoundPaymentToExport = True
                                    Else
                                        If (oPayment.I_Account = sI_Account) Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                ' The own reference is the text after the first
                                                ' "&?": for REF_Own "AB12&?X9", Len is 8 and InStr
                                                ' is 5, so Right takes 8-5-1 = 2 characters, "X9".
                                                ' Without the marker it is empty and matches only an
                                                ' empty sOwnRef.
                                                sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sPaymentOwnRef = ""
                                            End If
                                            If sPaymentOwnRef = sOwnRef Then
                                                bFoundPaymentToExport = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If bFoundPaymentToExport Then
                            Exit For
                        End If
                    Next oPayment
                    If bFoundPaymentToExport Then
                        Exit For
                    End If
                Next oBatch
                If bFoundPaymentToExport Then
                    ' The same test is repeated per batch, so only batches holding a qualifying
                    ' payment are grouped and written.
                    For Each oBatch In oBabelFile.Batches
                        ' Do not write any FileStart
                        bFoundBatchToExport = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not oPayment.Cancel And Not oPayment.Exported Then
                                    If oPayment.BANK_CountryCode = "SG" Then
                                        If Not bMultiFiles Then
                                            bFoundBatchToExport = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sPaymentOwnRef = ""
                                                End If
                                                If sPaymentOwnRef = sOwnRef Then
                                                    bFoundBatchToExport = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bFoundBatchToExport Then
                                Exit For
                            End If
                        Next oPayment
                        If bFoundBatchToExport Then
                            ' Each pass lets GroupPayments set SpecialMark on payments it treats
                            ' as identical, writes the marked qualifying ones and clears the
                            ' marks. Passes end when AllPaymentsMarkedAsExported returns True, and
                            ' never exceed the number of payments in the batch.
                            For iDollarOnlyCount = 1 To oBatch.Payments.Count
                                oGroupPayments.Batch = oBatch
                                oGroupPayments.MarkIdenticalPayments(True)

                                ' Resetting here makes every grouping pass open with its own
                                ' batch-start line, even when the account and date are unchanged.
                                bFirstPayment = False
                                For Each oPayment In oBatch.Payments
                                    bExportoBabel = False
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If Not oPayment.Cancel And Not oPayment.Exported Then
                                            ' check if any marked
                                            ' Changes 15.01.2011
                                            ' Implemented new grouping functionality from version 2.3.1.2
                                            If oPayment.BANK_CountryCode = "SG" And oPayment.SpecialMark Then
                                                If Not bMultiFiles Then
                                                    bExportoBabel = True
                                                Else
                                                    If (oPayment.I_Account = sI_Account) Then
                                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                            sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                        Else
                                                            sPaymentOwnRef = ""
                                                        End If
                                                        If sPaymentOwnRef = sOwnRef Then
                                                            bExportoBabel = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Else
                                        End If
                                    End If
                                    If bExportoBabel Then

                                        ' Start new batch for each account and date:
                                        If sOldI_Account <> oPayment.I_Account Then
                                            ' sOldI_Account and dOldDate carry over from the last
                                            ' written payment, even across batches and files, so a
                                            ' change of debit account or payment date inside a
                                            ' pass also starts a new batch line.
                                            bFirstPayment = False
                                        End If
                                        If dOldDate <> StringToDate(oPayment.DATE_Payment) Then
                                            bFirstPayment = False
                                        End If

                                        If Not bFirstPayment Then
                                            ' The batch-start line is built from this payment
                                            ' only; later payments under it share its account and
                                            ' payment date.
                                            sLine = WriteRENLENEX_SG_Giro_BatchStart(oBatch, oPayment)
                                            oFile.WriteLine(sLine)
                                            bFirstPayment = True
                                        End If

                                        ' Detail
                                        For Each oInvoice In oPayment.Invoices
                                            ' Each invoice yields a detail line followed by its
                                            ' INV line; a payment without invoices writes nothing
                                            ' here but is still marked exported.
                                            sLine = WriteRENLENEX_SG_Giro_DetailRecord(oPayment, oInvoice)
                                            oFile.WriteLine(sLine)
                                            sLine = WriteRENLENEX_SG_Giro_InvRecord(oPayment, oInvoice)
                                            oFile.WriteLine(sLine)
                                        Next oInvoice
                                        ' Marking it exported keeps the payment out of later
                                        ' grouping passes and out of the Not Exported checks of
                                        ' any later scan.
                                        oPayment.Exported = True

                                        sOldI_Account = oPayment.I_Account
                                        dOldDate = StringToDate(oPayment.DATE_Payment)

                                    End If
                                Next oPayment
                                oGroupPayments.RemoveSpecialMark()
                                If oGroupPayments.AllPaymentsMarkedAsExported Then
                                    Exit For
                                End If
                            Next iDollarOnlyCount
                        End If
                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As System.Exception

            ' The error is rethrown with the original exception, the payment being handled and the
            ' output filename. The Finally block still closes the file, so lines already written
            ' stay in it.
            Throw New Payment.PaymentException("Function: WriteRENLENEX_SG_Giro" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not oGroupPayments Is Nothing Then
                oGroupPayments = Nothing
            End If
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when nothing was thrown, so the function never returns False.
        WriteRENLENEX_SG_Giro = True

    End Function
    ''' <summary>
    ''' Builds the batch-start record from one payment: record type, execution date, a fixed BIC,
    ''' the debit account, "GIRO" and the bank-received date, with every other field blank.
    ''' </summary>
    Private Function WriteRENLENEX_SG_Giro_BatchStart(ByVal oBatch As Batch, ByVal oPayment As Payment) As String
        Dim sLine As String
        Dim sDate As String = ""
        Dim dDate As Date

        ' Check if date for transaction is smaller than today + 2 days
        dDate = StringToDate(oPayment.DATE_Payment)
        ' Payment dates earlier than today plus two days are replaced by what GetBankday returns
        ' for today, "SG" and 2. The adjusted date feeds only the received-date field, not the
        ' execution date.
        If dDate < DateAdd(Microsoft.VisualBasic.DateInterval.Day, 2, System.DateTime.Today()) Then
            dDate = GetBankday(System.DateTime.Today, "SG", 2)
        End If

        ' pos 1-2
        ' Fast batch with information from oPayment (first) only!
        If oPayment.PayType = "S" Then
            ' PayType "S" gets "30", the same payments that get purpose "SALA" in their detail
            ' lines; every other pay type gets "10".
            sLine = "30"
        Else
            sLine = "10"
        End If

        ' pos 3-5
        sLine = sLine & Space(3)

        '       pos 6-13 original Exectuion date (YYYYMMDD), sent from customer
        '       pos 6-13 Preffered Exectuion date (YYYYMMDD), to RENLENEX
        If sSpecial = "SOLVETRO_SG" Or sSpecial = "SOLVETRO_SG_LONN" Then
            ' Take Bankday as provided
            ' 10.11.2011
            sLine = sLine & oPayment.DATE_Payment
        Else
            ' New rule 18.10.2011
            ' Always Bankdag = Today
            sLine = sLine & Format(System.DateTime.Today, "yyyyMMdd")
        End If

        '       pos 14-25 Customer's BIC in RENLENEX
        sLine = sLine & "OCBCSGSGXXX"

        ' pos 26-59 Customer's Account No. with RENLENEX (34)
        sLine = sLine & PadRight(oPayment.I_Account, 34, " ")

        ' pos 60-62 Customer Short Code (3)
        sLine = sLine & Space(3)

        '       pos 63-82    
        '       = Company Code
        sLine = sLine & Space(20)

        '       pos 83-202 Company Name (120)
        sLine = sLine & Space(120)

        '       pos 203-206 Blank (4)
        sLine = sLine & Space(4)

        '       pos 207-210 Payment Mode = "GIRO"
        sLine = sLine & "GIRO"

        '       pos 211-226 Provided by Bank (16)
        sLine = sLine & Space(16)

        '       pos 227-234 Bank date when data has been received (8)
        sDate = DateToString(dDate)
        ' Reorders the date text: for an eight-character year-month-day string, the last two
        ' characters, characters 5-6 and the first four give day, month and year.
        sLine = sLine & Right(sDate, 2) & Mid(sDate, 5, 2) & Left(sDate, 4)

        '       pos 235-238 Blank (4)
        sLine = sLine & Space(4)

        '       Database Checking in progress
        '       pos 239 (1)
        sLine = sLine & Space(1)

        '       pos 240-1001 (762)
        sLine = sLine & Space(762)

        ' The execution date is the payment's own DATE_Payment for two specific sSpecial values,
        ' and otherwise today as yyyyMMdd. With an eight-character date and padded fields at their
        ' stated widths, the pieces total 1000 characters: 2+3+8+11+34+3+20+120+4+4+16+8+4+1+762.
        WriteRENLENEX_SG_Giro_BatchStart = sLine

    End Function

    Private Function WriteRENLENEX_SG_Giro_DetailRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice) As String
        Dim sLine As String
        Dim oFreetext As Freetext
        Dim sREF_Own As String = ""

        ' The reference text is Unique_Id when present; otherwise the freetexts are trimmed and
        ' joined with spaces, so " A " and "B" give " A B", then "A B".
        If EmptyString(oInvoice.Unique_Id) Then
            For Each oFreetext In oInvoice.Freetexts
                sREF_Own = sREF_Own & " " & Trim(oFreetext.Text)
            Next oFreetext
        Else
            sREF_Own = oInvoice.Unique_Id
        End If
        sREF_Own = Trim(sREF_Own)

        ' Detail
        ' 1-11 BENEFICIARY SWIFT CODE (batch level) = "BIC (SWIFT Code)" (11)
        sLine = PadRight(oPayment.BANK_SWIFTCode, 11, "X")

        ' 12-45 Beneficiary Account = account No, 34
        sLine = sLine & PadRight(oPayment.E_Account, 34, " ")

        ' 46-185 Beneficiary name (140)
        sLine = sLine & PadRight(oPayment.E_Name, 140, " ")

        ' 186-188 blank (3)
        sLine = sLine & Space(3)

        ' 189-205 Beneficiary Amount = BEN Amount (Payment, List) 17,2
        sLine = sLine & PadLeft(Str(Math.Abs(oInvoice.MON_InvoiceAmount)).Trim, 17, "0")

        ' 206-240 Reference Number (provided by ABS) = Instructions 35 
        sLine = sLine & PadRight(sREF_Own, 35, " ")

        ' 241-244 Payment Details/Purpose (4)
        If oPayment.PayType = "S" Then
            ' PayType "S" always uses "SALA". Other payments use PurposeCode only when it is
            ' exactly four characters, else "OTHR", so the field stays four wide.
            sLine = sLine & "SALA"
        Else
            If Len(oPayment.PurposeCode) = 4 Then
                sLine = sLine & oPayment.PurposeCode
            Else
                sLine = sLine & "OTHR"
            End If
        End If

        ' The invoice's own reference takes precedence; the payment's REF_Own is used whole,
        ' including any "&?" suffix.
        If Not EmptyString(oInvoice.REF_Own) Then
            ' Use REF_Own from oInvoice
            sLine = sLine & PadRight(oInvoice.REF_Own, 35, " ")
        Else
            ' Use REF_Own from oPayment
            sLine = sLine & PadRight(oPayment.REF_Own, 35, " ")
        End If
        ' 280 - 419 Company's reference number (140) = Dette er vel blank?
        sLine = sLine & Space(140)

        ' 420 - 559 Instruction code (140)
        sLine = sLine & Space(140)

        ' 560 - 560 delivery method (1)
        sLine = sLine & Space(1)

        ' 561 - 815 Beneficiary Bank Address (255)
        sLine = sLine & Space(255)

        ' 816 - 827 Beneficiary Date of Birth (12)
        sLine = sLine & Space(12)

        ' 828 - 967 Certificate (140)
        sLine = sLine & Space(140)

        ' 968 - 1000 blank = detail record identifier, blank
        sLine = sLine & Space(33)

        ' The amount is Str of the absolute invoice amount, trimmed of the leading space Str gives
        ' non-negative numbers, then zero-filled to 17, so 12345 becomes "00000000000012345". The
        ' BIC is padded with "X", so an eight-character code gains "XXX". Widths total 1000:
        ' 11+34+140+3+17+35+4+35+140+140+1+255+12+140+33.
        WriteRENLENEX_SG_Giro_DetailRecord = sLine

    End Function

    ''' <summary>
    ''' The INV line is built from the same text as the detail record's reference field: Unique_Id
    ''' if present, else the trimmed, space-joined freetexts.
    ''' </summary>
    Private Function WriteRENLENEX_SG_Giro_InvRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice) As String
        Dim sLine As String
        Dim oFreetext As Freetext
        Dim sInvoiceText As String = ""

        If EmptyString(oInvoice.Unique_Id) Then
            For Each oFreetext In oInvoice.Freetexts
                sInvoiceText = sInvoiceText & " " & Trim(oFreetext.Text)
            Next oFreetext
        Else
            sInvoiceText = oInvoice.Unique_Id
        End If
        sInvoiceText = Trim(sInvoiceText)

        ' INV record
        sLine = "INV"
        ' The three-character tag plus text padded to 97 gives a 100-character line when the text
        ' is at most 97 characters.
        sLine = sLine & PadRight(sInvoiceText, 97, " ")
        WriteRENLENEX_SG_Giro_InvRecord = sLine
    End Function
End Module

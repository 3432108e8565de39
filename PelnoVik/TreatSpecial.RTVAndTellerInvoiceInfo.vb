' Searches a set of files for one whose import, in a fixed format, gives an amount total that
' agrees with an original payment, then merges that file's content into the original payment or
' its batch. Each function walks the columns of row 0 of the filename array and builds a fresh
' BabelFiles collection per file. It imports the file and stops at the first match, leaving the
' ByRef lCounter on that column. The first two functions copy imported invoices into the original
' payment; the last two add imported payments to the original batch, reversing signs or replacing
' the original payment. Three of them catch runtime errors and report them through
' bErrorDuringImport and sFileNameImported.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Xml.XPath
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Reflection
Partial Module TreatSpecial

#Region " Private declarations "

#End Region

    ''' <summary>
    ''' Returns True after merging the invoices of a matching import into oOrigPayment, and False
    ''' when no file matched and bAllowDifference is False. lCounter is ByRef, so the caller sees
    ''' the column of the matched file, or UBound + 1 when the loop ran out; with three filenames
    ''' where the second matches, lCounter comes back as 1.
    ''' </summary>
    Public Function NewRTVChangeInvoiceInfo(ByRef aFilenameArray(,) As String, ByRef oOrigPayment As valdeNia.Payment, ByRef lCounter As Integer, Optional ByRef bAllowDifference As Boolean = False) As Boolean
        'No header or trailer records in EvdarelFile
        Dim oBabelFiles As valdeNia.BabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oInvoiceAdded As valdeNia.Invoice
        Dim lBatchCounter As Integer, lPaymentCounter As Integer
        Dim lInvoiceCounter As Integer
        Dim sTmp As String, sTmp2 As String
        Dim bMatchingFile As Boolean
        Dim iFileImportFormat As Short, iCodepage As String
        Dim oSourceFreetext As valdeNia.Freetext, oNewFreetext As valdeNia.Freetext
        Dim iFreetextCounter As Short
        Dim bReturnValue As Boolean
        Dim k As Integer

        bReturnValue = False
        ' Dimension 2 of the array indexes the files; only row 0, the filename, is read here.
        For lCounter = 0 To UBound(aFilenameArray, 2)
            oBabelFiles = New valdeNia.BabelFiles
            oBabelFile = oBabelFiles.Add(1)
            oBabelFile.ImportFormat = CShort("1036")
            oBabelFile.FilenameIn = aFilenameArray(0, lCounter)
            oBabelFile.REPORT_Print = valdeNia.BabelFiles.PrintType.NoPrinting
            oBabelFile.REPORT_Screen = valdeNia.BabelFiles.PrintType.NoPrinting
            oBabelFile.VB_FilenameInNo = 1
            oBabelFile.Special = "EVDAREL"
            ' The result of Import is compared with 1 below; together with exact equality of the
            ' invoice totals it decides whether this file is the match.
            iFileImportFormat = oBabelFile.Import()

            'Check that amounts match
            If iFileImportFormat = 1 And oOrigPayment.MON_InvoiceAmount = oBabelFile.MON_InvoiceAmount Then
                ' bMatchingFile is False once a file matched and True after a file failed to
                ' match; on a match the loop exits with oBabelFile still pointing to that file.
                bMatchingFile = False
                Exit For
            Else
                ' Only the collection reference is dropped; oBabelFile keeps referring to the most
                ' recently imported file.
                If Not oBabelFiles Is Nothing Then
                    oBabelFiles = Nothing
                End If
                bMatchingFile = True
            End If

        Next lCounter

        ' With bAllowDifference set, the merge runs even without a match, using the last file
        ' imported.
        If bMatchingFile = False Or bAllowDifference Then

            'Loop through orginal payments invoices, and reject
            For Each oInvoice In oOrigPayment.Invoices
                ' Existing invoices are rejected before the new ones are added, so this loop does
                ' not touch the added invoices.
                oInvoice.MATCH_Final = False
                oInvoice.Extra1 = "BC"
            Next oInvoice

            ' Only the first batch of the imported file is read; invoices in any further batches
            ' are not merged.
            For Each oPayment In oBabelFile.Batches(1).Payments
                For Each oInvoice In oPayment.Invoices
                    'XNET  11.11.2013
                    oInvoiceAdded = oOrigPayment.Invoices.VB_AddWithObject(oInvoice)
                    oInvoiceAdded.Extra1 = "BC"
                    ' Added invoices are marked not original, while the existing ones carry
                    ' MATCH_Final False; both groups get Extra1 "BC".
                    oInvoiceAdded.MATCH_Original = False
                    For Each oSourceFreetext In oInvoiceAdded.Freetexts
                        'Find new text
                        oNewFreetext = oOrigPayment.Invoices(1).Freetexts.Add("")
                        oNewFreetext.Text = oSourceFreetext.Text
                        iFreetextCounter = InStrRev(oNewFreetext.Text, ":")
                        If iFreetextCounter > 0 Then
                        End If
                        Exit For 'Only the first is interesting
                    Next
                Next oInvoice
            Next oPayment

            'Set output filename, so that invoiceinformation will be exported to a new file
            oOrigPayment.ExtraD1 = "RTV"
            ' Callers can tell a merge happened both from this result and from ExtraD1 being
            ' "RTV".
            bReturnValue = True
        Else
            bReturnValue = False
        End If
        NewRTVChangeInvoiceInfo = bReturnValue

    End Function
    ''' <summary>
    ''' Uses the same matching loop as NewRTVChangeInvoiceInfo, but with a different import format
    ''' and no bAllowDifference option. Existing invoices are only set MATCH_Final False and are not
    ''' given Extra1 "BC", and the payment is tagged "TELLER" in ExtraD3.
    ''' </summary>
    Private Function EvdarelChangeInvoiceInfoTeller(ByRef aFilenameArray(,) As String, ByRef oOrigPayment As valdeNia.Payment, ByRef lCounter As Integer, ByRef bErrorDuringImport As Boolean, ByRef sFileNameImported As String) As Boolean
        'No header or trailer records in EvdarelFile
        ' Teller
        Dim oBabelFiles As valdeNia.BabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oInvoiceAdded As valdeNia.Invoice
        Dim bMatchingFile As Boolean
        Dim iFileImportFormat As Short
        Dim oSourceFreetext As valdeNia.Freetext, oNewFreetext As valdeNia.Freetext
        Dim iFreetextCounter As Short
        Dim bReturnValue As Boolean
        Dim k As Integer

        ' Any runtime error jumps to the handler, which sets bErrorDuringImport and leaves the
        ' return value False, since it is only set True at the end of the merge.
        On Error GoTo errEvdarelChangeInvoiceInfoTeller

        bReturnValue = False
        bErrorDuringImport = False
        sFileNameImported = ""


        For lCounter = 0 To UBound(aFilenameArray, 2)
            oBabelFiles = New valdeNia.BabelFiles
            oBabelFile = oBabelFiles.Add(1)
            oBabelFile.ImportFormat = CShort("55") ' TeleKreditt
            oBabelFile.FilenameIn = aFilenameArray(0, lCounter)
            ' Recorded before the import so that, if Import raises an error, sFileNameImported
            ' names the file that was being read.
            sFileNameImported = aFilenameArray(0, lCounter)
            oBabelFile.REPORT_Print = valdeNia.BabelFiles.PrintType.NoPrinting
            oBabelFile.REPORT_Screen = valdeNia.BabelFiles.PrintType.NoPrinting
            oBabelFile.VB_FilenameInNo = 1
            oBabelFile.Special = "EVDAREL"


            iFileImportFormat = oBabelFile.Import()

            'Check that amounts match
            If iFileImportFormat = 1 And oOrigPayment.MON_InvoiceAmount = oBabelFile.MON_InvoiceAmount Then
                bMatchingFile = False
                Exit For
            Else

                If Not oBabelFiles Is Nothing Then
                    oBabelFiles = Nothing
                End If
                bMatchingFile = True
            End If

        Next lCounter

        If bMatchingFile = False Then

            ' ExtraD3 is set before the merge, so it stays set even if an error occurs while
            ' copying invoices.
            oOrigPayment.ExtraD3 = "TELLER"

            For Each oInvoice In oOrigPayment.Invoices
                oInvoice.MATCH_Final = False
            Next oInvoice

            ' As in the RTV variant, only batch 1 is merged, and each added invoice's first
            ' freetext is copied onto invoice 1 of the original payment.
            For Each oPayment In oBabelFile.Batches(1).Payments
                For Each oInvoice In oPayment.Invoices
                    'XNET  11.11.2013
                    oInvoiceAdded = oOrigPayment.Invoices.VB_AddWithObject(oInvoice)
                    oInvoiceAdded.Extra1 = "BC"
                    oInvoiceAdded.MATCH_Original = False
                    For Each oSourceFreetext In oInvoiceAdded.Freetexts
                        'Find new text
                        oNewFreetext = oOrigPayment.Invoices(1).Freetexts.Add("")
                        oNewFreetext.Text = oSourceFreetext.Text
                        Exit For 'Only the first is interesting
                    Next oSourceFreetext
                Next oInvoice
            Next oPayment

            EvdarelChangeInvoiceInfoTeller = True
        Else
            EvdarelChangeInvoiceInfoTeller = False
        End If

        ' Clears the handler before the normal exit so the label below runs only on error.
        On Error GoTo 0
        Exit Function

errEvdarelChangeInvoiceInfoTeller:
        bErrorDuringImport = True

    End Function
    ''' <summary>
    ''' Adds every payment from a matching import to oOrigBatch with signs reversed and marks the
    ''' original payment as exported. The file must hold exactly one batch, and its invoice total
    ''' must be the negation of the original's; for example, an original of -1500 matches a file
    ''' totalling 1500.
    ''' </summary>
    Private Function ChangeInvoiceInfoTelepay(ByRef aFilenameArray(,) As String, ByRef oOrigPayment As valdeNia.Payment, ByRef oOrigBatch As valdeNia.Batch, ByRef lCounter As Integer, ByRef bErrorDuringImport As Boolean, ByRef sFileNameImported As String) As Boolean
        ' Converts BM back to BM (for GL) in UNIVERSALfile
        ' Add the new invoiceinfo to original payment
        Dim oBabelFiles As valdeNia.BabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oExistingPayment As valdeNia.Payment
        Dim oNewFreetext As valdeNia.Freetext
        Dim bMatchingFile As Boolean
        Dim iFileImportFormat As Short
        Dim cAmount As Double
        Dim sPayCode As String
        Dim nBMAmount As Double

        On Error GoTo errChangeInvoiceInfoTelepay

        ChangeInvoiceInfoTelepay = False
        bErrorDuringImport = False
        sFileNameImported = ""

        For lCounter = 0 To UBound(aFilenameArray, 2)
            oBabelFiles = New valdeNia.BabelFiles
            oBabelFile = oBabelFiles.Add(1)
            oBabelFile.ImportFormat = CShort("33") ' XokNET - 18.12.2015 - Fra 11 til 33 
            oBabelFile.FilenameIn = aFilenameArray(0, lCounter)
            sFileNameImported = aFilenameArray(0, lCounter)
            oBabelFile.REPORT_Print = valdeNia.BabelFiles.PrintType.NoPrinting
            oBabelFile.REPORT_Screen = valdeNia.BabelFiles.PrintType.NoPrinting
            oBabelFile.VB_FilenameInNo = 1
            iFileImportFormat = oBabelFile.Import()

            'Check that amounts match
            If iFileImportFormat = 1 And oOrigPayment.MON_InvoiceAmount * -1 = oBabelFile.MON_InvoiceAmount And oBabelFile.Batches.Count = 1 Then
                ' Reached only when the negated original amount equals the file total and the file
                ' holds a single batch.
                bMatchingFile = False
                Exit For
            Else

                If Not oBabelFiles Is Nothing Then
                    oBabelFiles = Nothing
                End If
                bMatchingFile = True
            End If

        Next lCounter

        ' Unlike the invoice-copying functions, whole payments are added here, so the original
        ' batch ends up holding the original payment plus the imported ones.
        If bMatchingFile = False Then

            'Set exported = True for the original BM
            oOrigPayment.Exported = True

            'Loop through all batches in the BBFile
            For Each oBatch In oBabelFile.Batches
                'Loop through all payments in the current batch
                For Each oPayment In oBatch.Payments
                    'Set filename
                    oPayment.VB_FilenameOut_ID = oOrigPayment.VB_FilenameOut_ID
                    ' 10.11.2020 - skifte fortegn
                    oPayment.MON_InvoiceAmount = oPayment.MON_InvoiceAmount * -1
                    ' Both amounts are negated so the added payment carries the original's sign
                    ' again: an imported 1500 becomes -1500, matching the -1500 original.
                    oPayment.MON_TransferredAmount = oPayment.MON_TransferredAmount * -1
                    ' Each added payment keeps the original's output file id set above, so it goes
                    ' to the same export target.
                    oExistingPayment = oOrigBatch.Payments.VB_AddWithObject(oPayment)
                Next oPayment
            Next oBatch

            ChangeInvoiceInfoTelepay = True
        Else
            ChangeInvoiceInfoTelepay = False
        End If

        On Error GoTo 0
        Exit Function

errChangeInvoiceInfoTelepay:
        bErrorDuringImport = True

    End Function
    ''' <summary>
    ''' Replaces the original payment in oOrigBatch with the payments of a matching single-batch
    ''' import, rewriting their name, accounts, currencies and freetexts, and returns True. Here the
    ''' original payment is removed, not just marked exported.
    ''' </summary>
    Private Function SwapPaymentInfoTeller(ByRef aFilenameArray(,) As String, ByRef oOrigPayment As valdeNia.Payment, ByRef oOrigBatch As valdeNia.Batch, ByRef lCounter As Integer, ByRef bErrorDuringImport As Boolean, ByRef sFileNameImported As String) As Boolean
        ' Converts BM back to BM (for GL) in UNIVERSALfile
        ' Add the new invoiceinfo to original payment
        Dim oBabelFiles As valdeNia.BabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oExistingPayment As valdeNia.Payment
        Dim oNewFreetext As valdeNia.Freetext
        Dim bMatchingFile As Boolean
        Dim iFileImportFormat As Short
        Dim cAmount As Double
        Dim sPayCode As String
        Dim nBMAmount As Double
        Dim iPaymentNo, iProfileInUse As Integer
        Dim i, j As Integer
        Dim bMatchedOnTransferred As Boolean = False

        On Error GoTo errSwapPaymentInfoTeller

        SwapPaymentInfoTeller = False
        bErrorDuringImport = False
        sFileNameImported = ""

        For lCounter = 0 To UBound(aFilenameArray, 2)
            oBabelFiles = New valdeNia.BabelFiles
            oBabelFile = oBabelFiles.Add(1)
            oBabelFile.ImportFormat = 55
            oBabelFile.FilenameIn = aFilenameArray(0, lCounter)
            sFileNameImported = aFilenameArray(0, lCounter)
            oBabelFile.REPORT_Print = valdeNia.BabelFiles.PrintType.NoPrinting
            oBabelFile.REPORT_Screen = valdeNia.BabelFiles.PrintType.NoPrinting
            oBabelFile.VB_FilenameInNo = 1
            iFileImportFormat = oBabelFile.Import()

            ' 06.01.2021 -
            ' When changing currency - imports as 01 (general amount, and not 11, bonuspayment)

            'Check that amounts match
            If iFileImportFormat = 1 And oOrigPayment.MON_InvoiceAmount = oBabelFile.MON_InvoiceAmount And oBabelFile.Batches.Count = 1 Then
                ' First choice is an exact match on the file's invoice total.
                bMatchingFile = False
                Exit For
            ElseIf iFileImportFormat = 1 And oOrigPayment.MON_InvoiceAmount = oBabelFile.MON_TransferredAmount And oBabelFile.Batches.Count = 1 Then
                ' try TransferedAmount instead
                bMatchingFile = False
                ' Second choice is a match between the original's invoice amount and the file's
                ' transferred total; a file with invoice total 1000 and transferred total 950
                ' matches an original of 950 through this branch.
                bMatchedOnTransferred = True
                Exit For

            Else

                If Not oBabelFiles Is Nothing Then
                    oBabelFiles = Nothing
                End If
                bMatchingFile = True
            End If

        Next lCounter

        If bMatchingFile = False Then

            'Set exported = True for the original BM
            oOrigPayment.Exported = True

            ' The original's index is read before any payments are added, and is used at the end
            ' to remove it from the batch.
            iPaymentNo = oOrigPayment.Index

            'Loop through all batches in the BBFile
            For Each oBatch In oBabelFile.Batches
                'Loop through all payments in the current batch
                For Each oPayment In oBatch.Payments
                    ' Change etc:
                    oPayment.E_Name = "Teller"
                    oPayment.I_Account = oOrigPayment.I_Account
                    'Set filename
                    oPayment.VB_FilenameOut_ID = oOrigPayment.VB_FilenameOut_ID
                    oPayment.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                    If bMatchedOnTransferred Then
                        ' In the transferred-amount case the invoice amount is overwritten, so in
                        ' the example above it becomes 950 and agrees with the original.
                        oPayment.MON_InvoiceAmount = oPayment.MON_TransferredAmount
                    End If
                    oPayment.MON_TransferredAmount = oPayment.MON_TransferredAmount
                    ' The originally paid amount is taken after the possible overwrite, so it
                    ' equals whichever amount made the match.
                    oPayment.MON_OriginallyPaidAmount = oPayment.MON_InvoiceAmount
                    ' All three currencies are forced to NOK regardless of what was imported.
                    oPayment.MON_InvoiceCurrency = "NOK"
                    oPayment.MON_TransferCurrency = "NOK"
                    oPayment.MON_OriginallyPaidCurrency = "NOK"
                    ' The counterparty account and ExtraD3 get the same fixed values on every
                    ' added payment.
                    oPayment.E_Account = "60010657043"
                    oPayment.ExtraD3 = "Teller"

                    ' Freetexts are edited on the payment returned by the add, which is the one
                    ' now held in the original batch.
                    oExistingPayment = oOrigBatch.Payments.VB_AddWithObject(oPayment)
                    ' Endre freetext.textinhold
                    For Each oInvoice In oExistingPayment.Invoices
                        ' Iterating from the last freetext down means Remove(j) only shifts
                        ' entries already visited; with three texts, removing number 2 leaves
                        ' number 1 still at index 1.
                        For j = oInvoice.Freetexts.Count To 1 Step -1
                            oFreeText = oInvoice.Freetexts.Item(j)
                            'Change details
                            If InStr(oFreeText.Text, "Air_customer_ref") > 0 Then
                                ' Both reference markers become "OrdreID "; a text containing
                                ' neither is kept only if it contains "Amount".
                                oFreeText.Text = Replace(oFreeText.Text, "Air_customer_ref", "OrdreID ")
                            ElseIf InStr(oFreeText.Text, "TransRef:") > 0 Then
                                oFreeText.Text = Replace(oFreeText.Text, "TransRef:", "OrdreID ")
                            ElseIf InStr(oFreeText.Text, "Amount") = 0 Then
                                ' After this loop each invoice keeps only the texts that had one
                                ' of the two reference markers or contain "Amount".
                                oInvoice.Freetexts.Remove(j)
                            End If
                        Next j
                    Next oInvoice

                Next oPayment
            Next oBatch
            'Remove original BM
            oOrigBatch.Payments.Remove(iPaymentNo)

            ' True is set only after the original payment is removed; an error before this point
            ' leaves the result False with bErrorDuringImport set.
            SwapPaymentInfoTeller = True
        Else
            SwapPaymentInfoTeller = False
        End If

        On Error GoTo 0
        Exit Function

errSwapPaymentInfoTeller:
        bErrorDuringImport = True

    End Function

End Module

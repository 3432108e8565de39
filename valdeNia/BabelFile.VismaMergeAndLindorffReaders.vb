' Groups and merges payments for export, and reads several bank and collection-agency file layouts
' into batches. Visma_Merge gives each payment flagged for merging a MergeID, and on the final
' pass calls Visma_MergeUnderlayingInvoices once per group; that routine copies invoices onto the
' group's first payment and marks the others with -1 so Visma_Merge can remove them. Each reader
' fills the shared sImportLineBuffer, lets Batch.Import consume records and hand back the next
' unread line, and totals the amounts at the end. Under Option Compare Text, every string "=" and
' "<>" here (merge criteria, sSpecial, record prefixes) ignores case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Linq
Imports System
Imports System.ComponentModel
Imports vbLog.Logging
Imports valdeNia.BabelFiles
Partial Public Class BabelFile

    ''' <summary>
    ''' Runs in two phases: it always assigns MergeIDs, and only when bFinalMerge is True does it
    ''' fold each group into one payment and delete the rest. Payments whose MergeThis is False get
    ''' MergeID 0 and are never merged. A payment group is a run of consecutive flagged payments
    ''' that share MergeCriteria and do not exceed the format's maximum count.
    ''' </summary>
    Public Function Visma_Merge(ByVal bFinalMerge As Boolean)
        ' Sett MergeID på Payment ved å gå gjennom alle Payments
        ' og sjekke på MergeCriteria som avgjør om betalingene kan
        ' slås sammen

        On Error GoTo ERR_Renamed
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim nRealBatchCounter As Double
        Dim sMergeCriteria As String
        Dim nPayments As Double
        Dim bFoundMerging As Boolean
        Dim nMaxMergeCount As Double
        Dim nAntallBetalinger As Double
        Dim sErrorString As String
        Dim nPaymentIndex As Integer

        ' Group numbers start at 1. The counter and sMergeCriteria are never reset between
        ' batches, so a new batch whose first payment has the same criteria continues the previous
        ' group's ID.
        nRealBatchCounter = 1
        bFoundMerging = False

        For Each oBatch In Me.Batches

            ' Only the per-group payment count restarts for each batch.
            nAntallBetalinger = 0

            For Each oPayment In oBatch.Payments

                oPayment.MergeID = 0

                If oPayment.MergeThis Then

                    ' The limit is chosen per payment, so with MiderelCorporateFilePayments,
                    ' incoming (PayType "I") and other payments can have different caps within the
                    ' same run.
                    Select Case iExportFormat
                        Case BabelFiles.FileType.Telepay, BabelFiles.FileType.Telepay2
                            nMaxMergeCount = 999

                        Case BabelFiles.FileType.MiderelCorporateFilePayments
                            If bUseReturnFiles Then
                                ' A cap of 0 means every payment starts a new group: the count is
                                ' already 1 when compared, so each payment gets its own MergeID.
                                nMaxMergeCount = 0
                            Else
                                If oPayment.PayType = "I" Then
                                    nMaxMergeCount = 4
                                Else
                                    nMaxMergeCount = 300
                                End If
                            End If
                        Case Else
                            nMaxMergeCount = 999999
                    End Select

                    nAntallBetalinger = nAntallBetalinger + 1

                    bFoundMerging = True

                    sErrorString = "Merging oPayment.Index " & Str(oPayment.Index)

                    ' The first flagged payment seeds the criteria, so it always matches and joins
                    ' group 1.
                    If EmptyString(sMergeCriteria) Then sMergeCriteria = oPayment.MergeCriteria

                    ' Do we merge, or is it time to start a new merging?
                    If oPayment.MergeCriteria = sMergeCriteria And nAntallBetalinger <= nMaxMergeCount Then
                        oPayment.MergeID = nRealBatchCounter
                    Else
                        ' A new group starts when the criteria change or the cap is passed. With
                        ' the Telepay cap of 999 and identical criteria, payments 1–999 get ID n
                        ' and the 1000th gets n+1, with its count restarted at 1.
                        sMergeCriteria = oPayment.MergeCriteria
                        nRealBatchCounter = nRealBatchCounter + 1
                        oPayment.MergeID = nRealBatchCounter
                        nAntallBetalinger = 1
                        bFoundMerging = True
                    End If
                End If
            Next oPayment
        Next oBatch

        ' When no payment was flagged, nothing further runs. A non-final call stops after the IDs
        ' are assigned.
        nRealBatchCounter = -1
        If bFoundMerging Then
            ' Ok, we've sorted the payments. Now let's Merge
            nRealBatchCounter = 1

            If bFinalMerge Then

                ' dette er siste runde - siste MergeId må kjøres
                sErrorString = "FinalMerge"
                For Each oBatch In oBatches
                    For Each oPayment In oBatch.Payments
                        ' A change of MergeID marks the end of the previous group. That group is
                        ' merged only if its ID is positive, so runs of unflagged payments (ID 0)
                        ' are skipped.
                        If nRealBatchCounter <> oPayment.MergeID Then
                            If nRealBatchCounter > 0 Then
                                ' Merge previous payment
                                nPayments = oPayment.Index
                                ' The merge only renumbers MergeIDs and appends invoices; payments
                                ' are deleted further down.
                                Visma_MergeUnderlayingInvoices(oBatch, nRealBatchCounter)
                                ' The loop variable is re-read by its saved index, so the
                                ' enumeration resumes at the same payment after the merge has
                                ' iterated the same collection.
                                oPayment = oBatch.Payments.Item(nPayments)
                            End If
                            ' The counter now tracks the current group. It carries into the next
                            ' batch, where it is compared against that batch's first payment.
                            nRealBatchCounter = oPayment.MergeID
                        End If
                    Next oPayment
                    ' The last group in a batch has no following boundary, so it is merged here.
                    If nRealBatchCounter > 0 Then
                        Visma_MergeUnderlayingInvoices(oBatch, nRealBatchCounter)
                    End If

                    ' Remove the Payments marked for deletion (MergeID = -1)
                    For nPaymentIndex = oBatch.Payments.Count To 1 Step -1
                        ' The loop runs from the end so that Remove does not shift the indexes of
                        ' payments not yet checked.
                        oPayment = oBatch.Payments.Item(nPaymentIndex)
                        If oPayment.MergeID = -1 Then
                            oBatch.Payments.Remove(nPaymentIndex)
                        End If
                    Next nPaymentIndex
                    ' Renumbers the remaining payments after the removals.
                    oBatch.ReIndexPayments()

                Next oBatch
            End If

        End If

        Exit Function

ERR_Renamed:

        ' The error is re-raised with sErrorString (the payment index or "FinalMerge") appended to
        ' the source, to show where the failure happened.
        Err.Raise(Err.Number, "Visma_Merge - BabelFile, Errorstring: " & sErrorString, Err.Description)

    End Function
    ''' <summary>
    ''' Collapses the invoices of each qualifying payment into its first invoice. Nothing is
    ''' removed; invoices 2 and up stay in the collection and are only flagged Exported. For
    ''' example, invoices of 100, 200 and 50 leave the first at 350, with the other two marked
    ''' exported. MON_AccountAmount is not summed.
    ''' </summary>
    Private Sub Visma_MergeIntoOneInvoice(ByVal oBatch As Batch)
        ' Merge several invoices into one
        Dim oPayment As Payment
        Dim oFirstInvoice As Invoice
        Dim oInvoice As Invoice
        Dim bFirstInvoice As Boolean
        Dim sString As String
        Dim i As Long
        Dim oNewFreetext As Freetext
        Dim oSourceFreetext As Freetext

        For Each oPayment In oBatch.Payments
            ' Payments whose E_AccountSuffix is "0" keep their invoices as they are.
            If oPayment.E_AccountSuffix <> "0" Then
                ' First time in a payment: record the first invoice
                ' next time - add MON_InvoiceAmount and MON_TransferredAmount

                bFirstInvoice = True

                If oPayment.Invoices.Count > 1 Then
                    For Each oInvoice In oPayment.Invoices
                        If bFirstInvoice Then
                            sString = "First invoice"
                            oFirstInvoice = oInvoice
                            ' The first invoice's number is cleared because after the merge it
                            ' stands for several invoices.
                            oFirstInvoice.InvoiceNo = "" ' reset; in case of several Invoices on first payment
                            bFirstInvoice = False
                        Else
                            sString = "Added invoice"

                            ' Add free texts
                            For Each oSourceFreetext In oInvoice.Freetexts
                                oNewFreetext = New Freetext
                                CopyFreetextObject(oSourceFreetext, oNewFreetext)
                                ' Each free text is copied into a new object before being added,
                                ' so the first invoice gets its own copies rather than sharing the
                                ' originals.
                                oSourceFreetext = oFirstInvoice.Freetexts.VB_AddWithObject(oNewFreetext)
                            Next oSourceFreetext

                            ' Add Amounts
                            oFirstInvoice.MON_InvoiceAmount = oFirstInvoice.MON_InvoiceAmount + oInvoice.MON_InvoiceAmount
                            oFirstInvoice.MON_TransferredAmount = oFirstInvoice.MON_TransferredAmount + oInvoice.MON_TransferredAmount
                            oFirstInvoice.MON_LocalAmount = oFirstInvoice.MON_LocalAmount + oInvoice.MON_LocalAmount

                        End If
                    Next oInvoice
                    ' mark invoices no. 2 and up as exported
                    For i = oPayment.Invoices.Count To 2 Step -1
                        ' Runs backward down to index 2, so only the first invoice stays
                        ' unflagged.
                        oPayment.Invoices.Item(i).Exported = True
                    Next i
                End If
            End If
        Next oPayment

    End Sub
    ''' <summary>
    ''' Within one batch, the first payment of group nMergeID with a positive MON_InvoiceAmount
    ''' becomes the target. Every later positive payment in the group is marked -1 and its invoices
    ''' are copied onto the target. Payments with zero or negative amounts keep their MergeID and
    ''' are not removed.
    ''' </summary>
    Private Sub Visma_MergeUnderlayingInvoices(ByVal oBatch As Batch, ByVal nMergeID As Double)
        ' Move the invoices to the first payment when several payments are merged
        Dim oFirstPayment As Payment
        Dim oPayment As Payment
        Dim oNewInvoice As Invoice
        Dim oSourceInvoice As Invoice
        Dim bFirstPayment As Boolean
        Dim sString As String
        Dim nNOK_InvoiceAmount As Double
        Dim nNOK_TransferredAmount As Double
        Dim nNOK_AccountAmount As Double
        Dim nNOK_LocalAmount As Double

        On Error GoTo ERR_Renamed

        bFirstPayment = True
        For Each oPayment In oBatch.Payments
            If oPayment.MergeID = nMergeID Then
                ' Only positive payments take part, so a credit in the group is neither absorbed
                ' into the target nor deleted.
                If oPayment.MON_InvoiceAmount > 0 Then

                    If bFirstPayment Then
                        sString = "First payment"
                        oFirstPayment = oPayment
                        bFirstPayment = False
                    Else
                        sString = "Added payment"

                        ' The -1 mark is what Visma_Merge uses to remove the payment after all
                        ' groups in the batch are done.
                        oPayment.MergeID = -1 'Mark this for deletion

                        For Each oSourceInvoice In oPayment.Invoices
                            oNewInvoice = New Invoice
                            CopyInvoiceObject(oSourceInvoice, oNewInvoice)
                            oSourceInvoice = oFirstPayment.Invoices.VB_AddWithObject(oNewInvoice)
                        Next oSourceInvoice

                    End If
                End If
            End If
        Next oPayment

        ' Recalculate the amounts on each payment from its invoices
        For Each oPayment In oBatch.Payments
            ' Every payment in the batch, merged or not, gets its four amounts rebuilt as sums
            ' over its invoices. For example, a target of 100 that received a 50 invoice becomes
            ' 150.
            nNOK_InvoiceAmount = 0
            nNOK_TransferredAmount = 0
            nNOK_AccountAmount = 0
            nNOK_LocalAmount = 0
            For Each oSourceInvoice In oPayment.Invoices
                nNOK_InvoiceAmount = nNOK_InvoiceAmount + oSourceInvoice.MON_InvoiceAmount
                nNOK_TransferredAmount = nNOK_TransferredAmount + oSourceInvoice.MON_TransferredAmount
                nNOK_AccountAmount = nNOK_AccountAmount + oSourceInvoice.MON_AccountAmount
                nNOK_LocalAmount = nNOK_LocalAmount + oSourceInvoice.MON_LocalAmount
            Next oSourceInvoice
            oPayment.MON_InvoiceAmount = nNOK_InvoiceAmount
            oPayment.MON_TransferredAmount = nNOK_TransferredAmount
            oPayment.MON_AccountAmount = nNOK_AccountAmount
            oPayment.MON_LocalAmount = nNOK_LocalAmount
        Next oPayment

        Exit Sub

ERR_Renamed:

        ' sString shows whether the failure happened while handling the group's first payment or
        ' an added one.
        Err.Raise(Err.Number, "Visma_MergeUnderlayingInvoices - BabelFile, Errorstring: " & sString, Err.Description)

    End Sub
    ''' <summary>
    ''' Reads the whole file as a series of batches. Each Batch.Import call consumes records and
    ''' returns the first line it did not use, which becomes the start of the next batch.
    ''' </summary>
    Private Function ReadZENMETROSingapore_Standard() As Boolean

        Dim oBatch As valdeNia.Batch
        Dim bx As Boolean

        ' The first record is read before the loop because Import expects its starting line
        ' already in the buffer.
        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))

        Do
            bx = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            ' Import returns the line it stopped at; an empty string means there is nothing left
            ' to hand to another batch.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer) 'Sendes som ByRef
            bx = False

            ' The loop stops at end of stream or on an empty buffer, whichever comes first.
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        ' Totals the invoice amounts over all the batches just imported.
        bx = AddInvoiceAmountOnBabelFile()

        ReadZENMETROSingapore_Standard = True

    End Function
    ''' <summary>
    ''' Uses the same batch loop as the other readers, but starts two records in.
    ''' </summary>
    Private Function ReadJALMETRO_Supplier() As Boolean
        Dim bx As Boolean
        Dim oBatch As Batch

        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))
        ' The second read overwrites the first, so the file's first record is skipped and Import
        ' starts on the second.
        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))

        'FIX: Some JALMETRO-files also lack the EndOfFile record.

        Do

            bx = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer) 'Sendes sombyRef
            bx = False

            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        bx = AddInvoiceAmountOnBabelFile()

        ReadJALMETRO_Supplier = True

    End Function
    ''' <summary>
    ''' Follows the same batch loop as the supplier reader, but Import starts on the first record.
    ''' </summary>
    Private Function ReadJALMETRO_Salary() As Boolean
        Dim bx As Boolean
        Dim oBatch As Batch

        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))

        'FIX: Some JALMETRO-files also lack the EndOfFile record.

        Do

            bx = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer) 'Sendes sombyRef
            bx = False

            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        bx = AddInvoiceAmountOnBabelFile()

        ReadJALMETRO_Salary = True

    End Function
    ''' <summary>
    ''' Reads Lindorff incoming payments batch by batch. Unless sSpecial is "TORSATIA", each batch
    ''' whose charges, local and account amounts add up to more than zero gets one extra payment
    ''' carrying that sum.
    ''' </summary>
    Private Function ReadLindorff_Incoming() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim bx As Boolean
        Dim by As Boolean
        Dim nSumChargeAndInterest As Double

        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))

        Do

            bx = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer) 'Sendes sombyRef
            bx = False

            If sSpecial <> "TORSATIA" Then
                ' Add the Transferred amount puttogheter with Charges and Interest
                nSumChargeAndInterest = 0
                For Each oPayment In oBatch.Payments
                    ' Adds three amount fields per payment into one figure. For example, charges
                    ' 500 + local 2000 + account 0 across the payments gives 2500.
                    nSumChargeAndInterest = nSumChargeAndInterest + oPayment.MON_ChargesAmount + oPayment.MON_LocalAmount + oPayment.MON_AccountAmount
                Next oPayment
                ' A sum above zero implies the batch has at least one payment, so Payments.Item(1)
                ' below exists.
                If nSumChargeAndInterest > 0 Then
                    ' New payment, based on the first
                    With oBatch
                        oPayment = .Payments.Add("")
                        ' The extra payment takes its name, accounts, date, currencies and
                        ' output-file ID from the batch's first payment.
                        oPayment.E_Name = .Payments.Item(1).E_Name
                        oPayment.E_Account = .Payments.Item(1).E_Account
                        oPayment.I_Account = .Payments.Item(1).I_Account
                        oPayment.DATE_Payment = .Payments.Item(1).DATE_Payment
                        oPayment.REF_Own = ""
                        oPayment.REF_Bank2 = "LINDORFF"
                        oPayment.MON_InvoiceCurrency = .Payments.Item(1).MON_InvoiceCurrency
                        oPayment.MON_TransferCurrency = .Payments.Item(1).MON_TransferCurrency

                        ' The extra payment is created as incoming, with its own single invoice.
                        oPayment.PayCode = 648 ' FinancialTransaction, Other
                        oPayment.PayType = "I"

                        oInvoice = oPayment.Invoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

                        oPayment.VB_FilenameOut_ID = .Payments.Item(1).VB_FilenameOut_ID
                        oPayment.MON_InvoiceAmount = nSumChargeAndInterest
                        oPayment.MON_TransferredAmount = nSumChargeAndInterest
                        ' This overwrites the header total assigned a few lines above, so the
                        ' invoice carries only the charge-and-interest sum.
                        oInvoice.MON_InvoiceAmount = nSumChargeAndInterest
                        oInvoice.MON_TransferredAmount = nSumChargeAndInterest
                        oInvoice.REF_Bank = "LINDORFF"
                        oFreetext = oInvoice.Freetexts.Add("")
                        ' Amounts are held in hundredths, so 2500 is shown as 25 (formatted by the
                        ' current culture).
                        oFreetext.Text = "Omkostninger, renter, provisjon " & (oInvoice.MON_InvoiceAmount / 100).ToString

                        ' When a diff account named for Lindorff is found, the payment is
                        ' pre-matched as final against the general ledger; otherwise it is left
                        ' unmatched.
                        oInvoice.MATCH_ID = GetSwapDiffAccountFromName(1, "Lindorff")
                        If Not EmptyString(oInvoice.MATCH_ID) Then
                            oPayment.MATCH_Matched = MatchStatus.Matched
                            oInvoice.MATCH_Final = True
                            oInvoice.MATCH_Matched = True
                            oInvoice.MATCH_MatchType = MatchType.MatchedOnGL
                        End If
                    End With
                End If
            End If

            ' The batch total is cleared and rebuilt so that it includes the added payment.
            oBatch.MON_InvoiceAmount = 0
            by = oBatch.AddInvoiceAmountOnBatch()

            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        by = AddInvoiceAmountOnBabelFile()

        ReadLindorff_Incoming = True

    End Function
    ''' <summary>
    ''' The first record is a semicolon-separated header holding the reference, payment date and
    ''' expected total; the records after it are read as batches. The end record's reference and the
    ''' sum of the batch totals are then checked against the header, and a mismatch raises error
    ''' 2834 or 2835.
    ''' </summary>
    Private Function ReadLindorff_Gebyr() As Boolean

        Dim oBatch As valdeNia.Batch
        Dim bx As Boolean
        Dim nAmount As Double
        Dim sSeparator As String
        Dim sQuoteChar As String

        sSeparator = ";"
        sQuoteChar = ControlChars.Quote

        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))

        ' Field 5 is the file's total, read with a comma as the decimal sign. It is checked
        ' against the batch sums after import.
        nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, sSeparator, 5, sQuoteChar, "", ""), "", ",", True, False)

        nMON_TransferredAmount = nMON_InvoiceAmount

        Dim sReference As String
        sReference = xDelim(sImportLineBuffer, sSeparator, 2, sQuoteChar, "", "")

        Dim sDate As String
        Dim sDateFromFile As String

        sDateFromFile = xDelim(sImportLineBuffer, sSeparator, 4, sQuoteChar, "", "")

        ' A 10-character date laid out as DD?MM?YYYY is turned into YYYYMMDD. Any other length
        ' leaves sDate unset, so DATE_Payment receives Nothing.
        If sDateFromFile IsNot Nothing AndAlso sDateFromFile.Length = 10 Then
            sDate = sDateFromFile.Substring(6, 4) & sDateFromFile.Substring(3, 2) & sDateFromFile.Substring(0, 2)
        End If
        ' The date and reference are placed in oCargo, where later import code can pick them up.
        oCargo.DATE_Payment = sDate


        oCargo.REF = sReference

        If sSpecial = "NORLALIX_AGRESSO" Then
            ' check kontonr og firma
            Dim sAccount As String = xDelim(sImportLineBuffer, sSeparator, 6, sQuoteChar, "", "")
            If Not EmptyString(sAccount) Then
                ' Only these two account numbers are accepted; any other non-empty account stops
                ' the import with an exception.
                If sAccount = "52020509511" Then
                    ' NORLALIX FKAS, Konkursdelen
                    oCargo.I_Account = "GEBYR_FKAS"
                ElseIf sAccount = "53610617847" Then
                    ' NORLALIX TKAS, Konkursdelen
                    oCargo.I_Account = "GEBYR_TKAS"
                Else
                    Throw New System.Exception("Ukjent konto funnet under import av gebyrfil fra Lindorff." & vbCrLf & "Konto: " & sAccount)
                End If
            Else
                ' sjekke filnavnet istedet
                If sFilenameIn.ToUpper.IndexOf("FKAS_") > 0 Then
                    ' The marker must appear after the first character of the file name, since
                    ' IndexOf has to be greater than 0. If neither marker is found, I_Account is
                    ' left unchanged.
                    oCargo.I_Account = "GEBYR_FKAS"
                ElseIf sFilenameIn.ToUpper.IndexOf("TKAS_") > 0 Then
                    oCargo.I_Account = "GEBYR_TKAS"
                End If
            End If
        End If

        ' Moves past the header so that Import starts on the first detail record.
        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))

        Do

            bx = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer) 'Sendes sombyRef
            bx = False

            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        'Sjekke referanser
        If Left$(sImportLineBuffer, 2) = "E;" Then
            ' After the loop, the buffer holds the record Import stopped at. If it is an "E;" end
            ' record, its reference must match the header's.
            If sReference <> xDelim(sImportLineBuffer, sSeparator, 2, sQuoteChar, "", "") Then
                Err.Raise(2834, , "Ikke samsvar mellom referansene i filen." & vbCrLf & "Linje lest: " & sImportLineBuffer)
            End If
        End If

        'Sjekke om totalbeløpet overstemmer !!!

        nAmount = 0
        ' Adds up the batch totals as Import left them and compares the sum with the header amount
        ' exactly, with no tolerance.
        For Each oBatch In Me.Batches
            nAmount = nAmount + oBatch.MON_InvoiceAmount
        Next
        If nAmount <> nMON_InvoiceAmount Then
            Err.Raise(2835, , "Totalbeløp angitt i filen stemmer ikke overens med sum av beløp i filen." & vbCrLf & "Linje lest: " & sImportLineBuffer)
        End If

        ReadLindorff_Gebyr = True

    End Function
    ''' <summary>
    ''' Unlike the other readers, this one returns the last buffered line instead of True, marks the
    ''' data as coming from the bank (status "02"), and ends the loop only at end of stream.
    ''' </summary>
    Private Function ReadFlyWire_Incoming() As String
        Dim oBatch As valdeNia.Batch
        Dim bx As Boolean
        Dim oFs As FileSetup
        Dim oClient As Client
        Dim oaccount As Account

        ' The upper-cased special code is placed in oCargo so that Import can see it.
        oCargo.Special = UCase(sSpecial)
        sImportLineBuffer = ReadGenericRecord(oFile, False)
        ' The lines are not trimmed, and the second read replaces the first, so the first line is
        ' skipped.
        sImportLineBuffer = ReadGenericRecord(oFile, False)

        Do
            bx = False
            bFileFromBank = True
            sStatusCode = "02"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer) 'Sendes sombyRef
            bx = False
            ' An empty buffer does not end the loop here; only the end of the stream does.
            If oFile.AtEndOfStream Then Exit Do
        Loop

        bx = AddInvoiceAmountOnBabelFile()

        Return sImportLineBuffer

    End Function
    ''' <summary>
    ''' Uses the standard batch loop: one record is pre-read, batches are imported until end of
    ''' stream or an empty buffer, and then the file total is computed.
    ''' </summary>
    Private Function ReadSkyBridge_BACS() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim bx As Boolean

        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))

        Do

            bx = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer) 'Sendes sombyRef
            bx = False

            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        bx = AddInvoiceAmountOnBabelFile()

        ReadSkyBridge_BACS = True

    End Function
    ''' <summary>
    ''' Checks the first record's type before importing any batches with status "02".
    ''' </summary>
    Private Function ReadRENLENEX_SG_Giro_Return() As Boolean
        Dim bx As Boolean
        Dim oBatch As Batch
        Dim sPostType As String = ""

        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))

        ' The first three characters of the record give its type.
        sPostType = Left(sImportLineBuffer, 3)

        ' Only types 110, 130 and 140 are accepted as the first record; anything else raises error
        ' 2835 with a localized message that includes the line.
        If sPostType <> "110" And sPostType <> "130" And sPostType <> "140" Then
            Err.Raise(2835, , LRS(11054, Nothing, Nothing, Nothing) & vbCrLf & LRS(11055, Nothing, Nothing, Nothing) & sImportLineBuffer)
        End If

        Do
            bx = False
            bFileFromBank = False
            sStatusCode = "02"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer) 'Sendes som ByRef
            bx = False

            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        bx = AddInvoiceAmountOnBabelFile()

        ReadRENLENEX_SG_Giro_Return = True

    End Function
    Private Function ReadGarlavia_BACS() As Boolean

        Dim oBatch As valdeNia.Batch
        Dim bx As Boolean

        ' The debit account is looked up in this file setup's profile before reading starts, so it
        ' is already in oCargo when the batches import.
        oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadGarlavia_Bacs", False)

        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))

        Do

            bx = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            oBatch.objFile = oFile
            sImportLineBuffer = oBatch.Import(sImportLineBuffer) 'Sendes sombyRef
            bx = False

            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        bx = AddInvoiceAmountOnBabelFile()

        ReadGarlavia_BACS = True

    End Function

End Class

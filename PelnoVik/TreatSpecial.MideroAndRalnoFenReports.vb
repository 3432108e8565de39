' Customer-specific report handlers for imported payment files, plus a name check and a file
' re-wrapper. Most handlers follow one pattern: mark the payments (and often their invoices) that
' belong in a special report by setting ToSpecialReport, find a report entry by ReportNo in the
' profile's FileSetup, build a BabelReport from the shared BabelFiles, and then clear the payment
' flags again. The flags must be set before the report step and cleared after it, because they
' live on the shared payment objects. TreatMideroRapportInnleste and TreatRalnoFenSpecialReport002
' run their report directly. TreatMideroRapport, TreatRapportInnleste and TreatKN_TellerReport
' instead flip the sign of the matched entry's ReportNo.
Option Strict Off
Option Explicit On

Imports Scripting
Imports System.IO
Imports valdeNia
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Math
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.VisualBasic

Partial Module TreatSpecial
    ''' <summary>
    ''' Returns True when the name looks like a congregation or church-council name. The checks run
    ''' in order and the first hit wins. An empty name after trimming returns False.
    ''' </summary>
    Public Function KN_DefineMenigheter(ByRef sName As String) As Boolean
        Dim bMenighet As Boolean = False

        ' sName is ByRef, so the caller's variable is also left trimmed and upper-cased. The later
        ' InStr checks depend on this upper-casing.
        sName = Trim(UCase(sName))
        If EmptyString(sName) Then
            bMenighet = False
        ElseIf InStr(sName, "MENIGHET") > 0 Then
            bMenighet = True
        ElseIf InStr(sName, "SOGN ") > 0 Or InStr(sName, " SOGN") > 0 Then
            bMenighet = True
        ElseIf InStr(sName, "SOKN ") > 0 Or InStr(sName, " SOKN") > 0 Then
            bMenighet = True
        ElseIf InStr(sName, "KYRKJELYD") > 0 Then
            bMenighet = True
        ElseIf InStr(sName, "KIRKELIG") > 0 And InStr(sName, "FELLESRÅD") > 0 Then
            bMenighet = True
        End If

        KN_DefineMenigheter = bMenighet

    End Function
    ''' <summary>
    ''' Flags OCR payments that carry more than one invoice, together with all their invoices, then
    ''' looks up report 950 in the chosen FileSetup and prepares a BabelReport for it.
    ''' </summary>
    Public Function TreatMideroRapport(ByRef oBabelFiles As BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oOwnerForm As System.Windows.Forms.Form) As Boolean

        Dim oReport As vbbabel.BabelReport
        Dim bReturnValue As Boolean = True
        Dim sImportFormat As String
        Dim oFilesetup As valdeNia.FileSetup
        Dim nCounter As Integer

        ' 1. Set all KID as SpecialAnalysis
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    sImportFormat = oPayment.PayCode
                    ' Both conditions are needed. An OCR payment with 3 invoices is flagged, while
                    ' an OCR payment with 1 invoice, or a non-OCR payment with 3, is not.
                    If IsOCR(sImportFormat) And oPayment.Invoices.Count > 1 Then
                        oPayment.ToSpecialReport = True
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = True
                        Next oInvoice
                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile

        ' make sure the right report is set
        ' may print more than one report from the same FileSetup
        oFilesetup = oProfile.FileSetups.Item(iFileSetup_ID)
        ' Reports is scanned from index 1, and Exit For stops at the first entry with ReportNo
        ' 950, so later 950 entries are left untouched.
        For nCounter = 1 To oFilesetup.Reports.Count
            If oFilesetup.Reports.Item(nCounter).ReportNo = 950 Then

                oReport = New BabelReport
                oReport.LoggingActivated = bLog
                oReport.BabelLog = oBabelLog
                oReport.BabelFiles = oBabelFiles
                oReport.OwnerForm = oOwnerForm

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ' The entry's ReportNo becomes -950 in the profile. Any later check for ReportNo =
                ' 950 on this FileSetup therefore no longer matches it.
                oFilesetup.Reports.Item(nCounter).ReportNo = oFilesetup.Reports.Item(nCounter).ReportNo * -1
                Exit For

            End If
        Next nCounter

        ' 2. Reset all KID as SpecialAnalysis
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    sImportFormat = oPayment.PayCode
                    ' The same test as step 1 picks the same payments. Only the payment flag is
                    ' cleared here; the invoice flags set in step 1 stay True.
                    If IsOCR(sImportFormat) And oPayment.Invoices.Count > 1 Then
                        oPayment.ToSpecialReport = False
                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile

TreatMideroRapport_Exit:
        ' No path sets bReturnValue to False, so the function returns True.
        TreatMideroRapport = bReturnValue
        Exit Function
    End Function

    ''' <summary>
    ''' Runs report 503 once under a temporary heading and export filename, then puts the profile's
    ''' original values back. An error anywhere jumps to the handler, which logs it and returns
    ''' False.
    ''' </summary>
    Public Function TreatMideroRapportInnleste(ByRef oBabelFiles As BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oOwnerForm As System.Windows.Forms.Form, ByRef bSilent As Boolean) As Boolean

        ' Midero report of imported files BEFORE processing (503)
        ' Note: one report no 503 and one of the reports will be Innleste Poster;;

        On Error GoTo errTreatMideroRapportInnleste

        Dim nCounter As Integer
        Dim bReturnValue As Boolean = True
        Dim oFilesetup As valdeNia.FileSetup
        Dim oReport As vbbabel.BabelReport
        Dim sOrgExportFilename As String
        Dim vOrgHeading As Object
        Dim sExportFilename As String

        ' Find 503, save heading and export filename, change them and set back
        oFilesetup = oProfile.FileSetups.Item(iFileSetup_ID)
        For nCounter = 1 To oFilesetup.Reports.Count
            If oFilesetup.Reports.Item(nCounter).ReportNo = 503 Then

                oReport = New BabelReport
                oReport.LoggingActivated = bLog
                oReport.BabelLog = oBabelLog
                oReport.BabelFiles = oBabelFiles
                oReport.OwnerForm = oOwnerForm
                ' Silent mode is passed on to the report before it runs.
                If bSilent = True Then
                    oReport.BBIsInSilentMode()
                End If

                ' The heading is kept in vOrgHeading so it can be restored after RunReport. The
                ' profile entry itself is changed, because oReport.Heading is read back from it
                ' below.
                vOrgHeading = oFilesetup.Reports.Item(nCounter).Heading
                oFilesetup.Reports.Item(nCounter).Heading = "Innleste poster uten KID"

                ' Ved manuelt kjøring rapportene selv, kan vi også være varsomme med å bruke filnavn fra profil
                ' legge på %-element. Ta derfor vekk telementet
                sExportFilename = oFilesetup.Reports.Item(nCounter).ExportFilename
                sOrgExportFilename = sExportFilename
                ' If a "%" stamp and a path are both present, the folder and everything from the
                ' first "%" onwards are kept. For example, "C:\Rep\X%Y.pdf" becomes
                ' "C:\Rep\Innleste poster %Y.pdf". With a path but no "%", the result is the
                ' folder plus "Innleste poster.pdf". Any other case, including a "%" with no
                ' backslash or an empty name, gives the bare "Innleste poster.pdf".
                If InStr(sOrgExportFilename, "%") > 0 And InStr(sOrgExportFilename, "\") > 0 Then
                    sOrgExportFilename = Left(sOrgExportFilename, InStrRev(sOrgExportFilename, "\")) & "Innleste poster " & Mid(sOrgExportFilename, InStr(sOrgExportFilename, "%"))
                Else
                    If InStr(sOrgExportFilename, "\") > 0 Then
                        sOrgExportFilename = Left(sOrgExportFilename, InStrRev(sOrgExportFilename, "\")) & "Innleste poster.pdf"
                    Else
                        sOrgExportFilename = "Innleste poster.pdf"
                    End If
                End If

                oFilesetup.Reports.Item(nCounter).ExportFilename = sOrgExportFilename

                ' The cursor is set to the default pointer while the report runs and set back to
                ' the wait cursor afterwards.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

                oReport.ReportNumber = (503)
                oReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.ProfileSetup
                oReport.Preview = oFilesetup.Reports.Item(nCounter).Preview
                oReport.PrinterName = oFilesetup.Reports.Item(nCounter).PrinterName
                oReport.BreakLevel = oFilesetup.Reports.Item(nCounter).BreakLevel
                oReport.ToPrint = oFilesetup.Reports.Item(nCounter).Printer
                oReport.ExportType = oFilesetup.Reports.Item(nCounter).ExportType
                oReport.Heading = oFilesetup.Reports.Item(nCounter).Heading
                ' The date/time stamp is replaced on the renamed filename, not on the original
                ' from the profile.
                oReport.ExportFilename = ReplaceDateTimeStamp(oFilesetup.Reports.Item(nCounter).ExportFilename, False)
                oReport.RunReport()

                ' These restores only happen after RunReport returns normally. An error raised
                ' before them goes straight to the handler, so the temporary values stay in the
                ' profile.
                oFilesetup.Reports.Item(nCounter).ExportFilename = sExportFilename
                oFilesetup.Reports.Item(nCounter).Heading = vOrgHeading

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Exit For
            End If
        Next nCounter


TreatMideroRapportInnleste_Exit:
        TreatMideroRapportInnleste = bReturnValue
        Exit Function

        ' ERROR:
errTreatMideroRapportInnleste:
        bReturnValue = False
        ' bSilent is forwarded, so error reporting follows the same silent setting as the report.
        Start.ErrorHandling(Err, Err.Description, "TreatMideroRapportInnleste", bSilent, False, Nothing, Nothing)
        GoTo TreatMideroRapportInnleste_Exit

    End Function

    ''' <summary>
    ''' Chooses report entries by the client code in sSpecial and negates the ReportNo of each one
    ''' it picks. Only "BELSATRA" is recognised; any other value leaves both flags False, so the
    ''' loop changes nothing.
    ''' </summary>
    Public Function TreatRapportInnleste(ByRef oBabelFiles As BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oOwnerForm As System.Windows.Forms.Form, _
        ByRef bSilent As Boolean, ByRef sSpecial As String) As Boolean

        ' Select the different rapportes for the different clients

        On Error GoTo errTreatRapportInnleste

        Dim nCounter As Integer
        Dim bReturnValue As Boolean = True
        Dim bBELSATRA As Boolean = False
        Dim bPrintLonn As Boolean = False
        Dim bPrintTotal As Boolean = False
        Dim oFilesetup As valdeNia.FileSetup
        Dim oReport As vbbabel.BabelReport

        ' Decide which reports to use for this client
        Select Case sSpecial

            ' BELSATRA turns on both selections, which makes report numbers 1 and 3 candidates.
            Case "BELSATRA"
                bBELSATRA = True
                bPrintLonn = True

        End Select

        oFilesetup = oProfile.FileSetups.Item(iFileSetup_ID)
        For nCounter = 1 To oFilesetup.Reports.Count
USEREPORT:
            ' The flag is reset for each entry so that a match on one entry does not carry over to
            ' the next.
            bPrintTotal = False
            If bBELSATRA Then
                If oFilesetup.Reports.Item(nCounter).ReportNo = 1 Then
                    bPrintTotal = True
                End If
            End If

            If bPrintLonn Then
                If oFilesetup.Reports.Item(nCounter).ReportNo = 3 Then 'ET LØNNSOPPDRAG...
                    bPrintTotal = True
                End If
            End If

            If bPrintTotal Then

                oReport = New BabelReport
                oReport.LoggingActivated = bLog
                oReport.BabelLog = oBabelLog
                oReport.BabelFiles = oBabelFiles
                oReport.OwnerForm = oOwnerForm

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ' There is no Exit For, so every entry numbered 1 or 3 is negated to -1 or -3 in
                ' the same pass.
                oFilesetup.Reports.Item(nCounter).ReportNo = oFilesetup.Reports.Item(nCounter).ReportNo * -1

            End If
        Next nCounter

TreatRapportInnleste_Exit:
        TreatRapportInnleste = bReturnValue
        Exit Function

errTreatRapportInnleste:
        bReturnValue = False
        Start.ErrorHandling(Err, Err.Description, "TreatRapportInnleste", bSilent, False, Nothing, Nothing)
        GoTo TreatRapportInnleste_Exit
    End Function


    ''' <summary>
    ''' Rewrites each file named in row 1 of aImportInformation into fixed 80-character lines, and
    ''' keeps the untouched original beside it with "_Org" appended. The function returns False
    ''' whatever happens.
    ''' </summary>
    Public Function ToBase64(ByRef aImportInformation(,) As String) As Boolean

        ' Read the content of a file into a string
        ' Remove linefeed, and inser new after 80
        ' prepare for change back to 80 pos to send to the bank

        Dim oFs As Scripting.FileSystemObject
        Dim i As Integer
        Dim sReadText As String
        Dim oStreamReader_Renamed As Scripting.TextStream
        Dim sTempLine As String
        Dim sTempLine2 As String

        oFs = New Scripting.FileSystemObject
        ' Files are indexed along the second dimension, starting at 0, and aImportInformation(1,
        ' i) holds each file's path.
        For i = 0 To UBound(aImportInformation, 2)

            'Read

            oStreamReader_Renamed = oFs.OpenTextFile(aImportInformation(1, i))
            sReadText = oStreamReader_Renamed.ReadAll()
            ' Every CR and LF is removed, so the whole file becomes one continuous string before
            ' it is re-split.
            sReadText = Replace(Replace(sReadText, Chr(13), ""), Chr(10), "")
            'Close reader
            oStreamReader_Renamed.Close()
            oStreamReader_Renamed = Nothing

            ' Any earlier "_Org" copy is deleted first, so that MoveFile can rename the current
            ' file to that name.
            If Dir$(aImportInformation(1, i) & "_Org") <> "" Then
                Kill(aImportInformation(1, i) & "_Org")
            End If
            oFs.MoveFile(aImportInformation(1, i), aImportInformation(1, i) & "_Org")

            ' Open the file to write
            oStreamReader_Renamed = oFs.OpenTextFile(aImportInformation(1, i), Scripting.IOMode.ForWriting, True)

            sTempLine2 = sReadText
            ' Each pass writes the first 80 characters through PadLeft to width 80, then drops
            ' them. A 170-character text gives lines of 80, 80 and 10 characters. Text of exactly
            ' 80 gives one line, and an empty file still gives one padded line.
            Do While True
                sTempLine = Left(sTempLine2, 80)
                oStreamReader_Renamed.WriteLine(PadLeft(sTempLine, 80, " "))
                If Len(sTempLine2) < 81 Then
                    Exit Do
                End If
                sTempLine2 = Mid(sTempLine2, 81)
            Loop
            oStreamReader_Renamed.Close()
            oStreamReader_Renamed = Nothing
        Next i

        If Not oStreamReader_Renamed Is Nothing Then
            oStreamReader_Renamed.Close()
            oStreamReader_Renamed = Nothing
        End If

        If Not oFs Is Nothing Then
            'Close file
            oFs = Nothing
        End If

        ' The return value is always False, so callers cannot use it to detect success.
        Return False

    End Function

    ''' <summary>
    ''' Flags every payment whose E_Name is "Teller", together with its invoices, then prepares
    ''' report 950 with Special set to "KN" and negates that entry's ReportNo. After that it clears
    ''' the payment flags.
    ''' </summary>
    Public Function TreatKN_TellerReport(ByRef oBabelFiles As BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oOwnerForm As System.Windows.Forms.Form) As Boolean

        Dim oReport As valdeNia.BabelReport
        Dim bReturnValue As Boolean = True
        Dim oFilesetup As valdeNia.FileSetup
        Dim nCounter As Integer

        ' 1. Set all payments from Teller as SpecialAnalysis
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' This is an exact string comparison, so a name such as "TELLER" or "Teller
                    ' AS" is not flagged.
                    If oPayment.E_Name = "Teller" Then
                        oPayment.ToSpecialReport = True
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = True
                        Next oInvoice
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' make sure the right report is set
        ' may print more than one report from the same FileSetup
        oFilesetup = oProfile.FileSetups.Item(iFileSetup_ID)
        For nCounter = 1 To oFilesetup.Reports.Count
            If oFilesetup.Reports.Item(nCounter).ReportNo = 950 Then

                oReport = New valdeNia.BabelReport
                oReport.LoggingActivated = bLog
                oReport.BabelLog = oBabelLog
                oReport.BabelFiles = oBabelFiles
                oReport.OwnerForm = oOwnerForm
                ' Special "KN" is what separates this report object from the otherwise identical
                ' setup in TreatMideroRapport.
                oReport.Special = "KN"

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                oFilesetup.Reports.Item(nCounter).ReportNo = oFilesetup.Reports.Item(nCounter).ReportNo * -1
                Exit For

            End If
        Next nCounter

        ' 2. Reset all payments from Teller as SpecialAnalysis
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Only the payment flags are reset; the invoice flags set in step 1 remain
                    ' True.
                    If oPayment.E_Name = "Teller" Then
                        oPayment.ToSpecialReport = False
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

TreatKN_TellerReport_Exit:
        TreatKN_TellerReport = bReturnValue
        Exit Function

    End Function
    ''' <summary>
    ''' Merges all files and batches into one batch and sorts it. It then selects payments by sType,
    ''' totals them per payment date and currency, and prints every report numbered 2 with the type
    ''' added to the heading and filename. If no payment is selected, no report runs. Any error
    ''' returns False without logging.
    ''' </summary>
    Public Function TreatRalnoFenSpecialReport002(ByRef oBabelFiles As BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oOwnerForm As System.Windows.Forms.Form, ByRef sType As String) As Boolean

        On Error GoTo errTreatRalnoFenSpecialReport002
        Dim bReturnValue As Boolean = True
        Dim iCounter As Short, nCounter As Short
        Dim bFoundDate As Boolean
        Dim aDateArray(,) As Object
        Dim oReport As vbbabel.BabelReport
        Dim sExportFilename As String, sOrgExportFilename As String
        Dim oBabelFileFirst As valdeNia.BabelFile
        Dim oBatchFirst As valdeNia.Batch
        Dim oBatchLoop As valdeNia.Batch

        ' For CAMT-files.
        ' 1. Make one file
        ' 2. Make only one batch
        ' 3. Find chosen ToSpecialReport
        ' 3. Split couple report types;;
        If oBabelFiles.Count > 1 Then
            ' Every batch from files 2 to n is added to the first file's Batches, so the first
            ' file ends up holding all the batches.
            oBabelFileFirst = oBabelFiles.Item(1)
            For nCounter = 2 To oBabelFiles.Count
                For Each oBatchLoop In oBabelFiles.Item(nCounter).Batches
                    'Copy the Loop-batch to the first babelfile
                    'The payments of the loopbatch has to be copied to the first batch;
                    oBatchFirst = oBabelFileFirst.Batches.VB_AddWithObject(oBatchLoop)
                Next oBatchLoop
            Next nCounter
            ' The extra files are removed from the highest index downwards, so the indices still
            ' to be removed do not shift.
            For nCounter = oBabelFiles.Count To 2 Step -1
                oBabelFiles.Remove(nCounter)
            Next nCounter
        End If
        ' The payments of batches 2 to n are appended to batch 1. This must happen before the
        ' batch removal below, which would otherwise discard them.
        If oBabelFiles.Item(1).Batches.Count > 1 Then
            oBatchFirst = oBabelFiles.Item(1).Batches.Item(1)

            ' Loop through the others to copy
            For nCounter = 2 To oBabelFiles.Item(1).Batches.Count
                For Each oPayment In oBabelFiles.Item(1).Batches.Item(nCounter).Payments
                    oBatchFirst.Payments.VB_AddWithObject(oPayment)
                Next oPayment
            Next nCounter
        End If

        ' remove all batches excepot first for each new file
        ' Make one big file;
        For nCounter = oBabelFiles.Item(1).Batches.Count To 2 Step -1
            ' Batches are removed from the end, which leaves only batch 1 holding every payment.
            oBabelFiles.Item(1).Batches.Remove(nCounter)
        Next nCounter

        For Each oBabelFile In oBabelFiles
            'Sort file by date;
            oBabelFile.SortCriteria1 = "DATE_Payment"
            oBabelFile.SortCriteria2 = "MON_InvoiceCurrency"
            oBabelFile.SortCriteria3 = "VB_I_Account"
            ' Sorting happens after the merge, so payments from every source are ordered together
            ' by date, then currency, then account.
            oBabelFile.SortPayment(False)

            For Each oBatchLoop In oBabelFile.Batches
                For Each oPayment In oBatchLoop.Payments
                    ' With "Kunde", only payments whose REF_EndToEnd contains "KUNDE" are
                    ' selected. Any other sType value selects the complement. Each payment's flag
                    ' is overwritten either way.
                    If sType = "Kunde" Then
                        ' Only payments from customers;

                        If InStr(oPayment.REF_EndToEnd, "KUNDE") > 0 Then
                            oPayment.ToSpecialReport = True
                        Else
                            oPayment.ToSpecialReport = False
                        End If

                    Else
                        ' Only other than customer;

                        If InStr(oPayment.REF_EndToEnd, "KUNDE") > 0 Then
                            oPayment.ToSpecialReport = False
                        Else
                            oPayment.ToSpecialReport = True
                        End If
                    End If
                    If oPayment.ToSpecialReport = True Then
                        ' end of day is when amounts hitting different dates.
                        ' to identify, set array

                        bFoundDate = False
                        ' aDateArray has three rows: row 0 holds the date, row 1 the currency and
                        ' row 2 the running total. There is one column per distinct date and
                        ' currency pair, searched linearly.
                        If Not vb_Utils.Array_IsEmpty(aDateArray) Then
                            For iCounter = 0 To UBound(aDateArray, 2)
                                If aDateArray(0, iCounter) = oPayment.DATE_Payment And aDateArray(1, iCounter) = oPayment.MON_InvoiceCurrency Then
                                    ' same date, add amount
                                    If oPayment.MON_TransferredAmount <> 0 Then
                                        ' Amounts are in hundredths, and the transferred amount is
                                        ' used unless it is zero, in which case the invoice amount
                                        ' is used. For example, two NOK payments on one date of
                                        ' 12500 and 7500 add up to 125 + 75 = 200.
                                        aDateArray(2, iCounter) = aDateArray(2, iCounter) + oPayment.MON_TransferredAmount / 100
                                    Else
                                        aDateArray(2, iCounter) = aDateArray(2, iCounter) + oPayment.MON_InvoiceAmount / 100
                                    End If
                                    bFoundDate = True
                                    Exit For
                                End If
                            Next iCounter
                            ' A pair not yet seen adds a new column. ReDim Preserve can only grow
                            ' the last dimension, which is why pairs are kept as columns.
                            If bFoundDate = False Then
                                'new day
                                ReDim Preserve aDateArray(2, UBound(aDateArray, 2) + 1)
                                aDateArray(0, UBound(aDateArray, 2)) = oPayment.DATE_Payment
                                aDateArray(1, UBound(aDateArray, 2)) = oPayment.MON_InvoiceCurrency
                                If oPayment.MON_TransferredAmount <> 0 Then
                                    aDateArray(2, UBound(aDateArray, 2)) = oPayment.MON_TransferredAmount / 100
                                Else
                                    aDateArray(2, UBound(aDateArray, 2)) = oPayment.MON_InvoiceAmount / 100
                                End If
                            End If
                        Else
                            ' first payment, start - dummy first record
                            ReDim aDateArray(2, 0)
                            ' The first selected payment creates the array with a single column
                            ' holding its own date, currency and amount.
                            aDateArray(0, UBound(aDateArray, 2)) = oPayment.DATE_Payment
                            aDateArray(1, UBound(aDateArray, 2)) = oPayment.MON_InvoiceCurrency
                            If oPayment.MON_TransferredAmount <> 0 Then
                                aDateArray(2, UBound(aDateArray, 2)) = oPayment.MON_TransferredAmount / 100
                            Else
                                aDateArray(2, UBound(aDateArray, 2)) = oPayment.MON_InvoiceAmount / 100
                            End If
                        End If

                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = True
                        Next oInvoice
                    End If
                Next oPayment
            Next oBatchLoop
        Next oBabelFile


        ' ----------------
        'Print rpeorts

        oFilesetup = oProfile.FileSetups(iFileSetup_ID)

        ' An empty array means no payment was selected, so report printing is skipped entirely.
        If Not vb_Utils.Array_IsEmpty(aDateArray) Then
            For iCounter = 0 To UBound(aDateArray, 2)
                ' Each total is turned into a formatted string with two decimals and group
                ' separators. For example, 1234567.5 becomes "1,234,567.50" under a culture that
                ' uses those separators.
                aDateArray(2, iCounter) = Format(aDateArray(2, iCounter), "##,##0.00")
            Next iCounter

            bReturnValue = True

            ' Print reports:
            For nCounter = 1 To oFilesetup.Reports.Count
                ' There is no Exit For, so every report entry numbered 2 runs with the same
                ' selection.
                If oFilesetup.Reports.Item(nCounter).ReportNo = 2 Then

                    oReport = New BabelReport
                    oReport.ReportNumber = (2)
                    oReport.LoggingActivated = bLog
                    oReport.BabelLog = oBabelLog
                    oReport.Special = "RALNOFEN_CAMT054D"
                    oReport.BabelFiles = oBabelFiles
                    ' The report is told to use the selection, so only payments flagged above are
                    ' meant to appear in it.
                    oReport.ReportOnSelectedItems = True
                    oReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.ProfileSetup
                    oReport.Preview = oFilesetup.Reports.Item(nCounter).Preview
                    oReport.PrinterName = oFilesetup.Reports.Item(nCounter).PrinterName
                    oReport.BreakLevel = oFilesetup.Reports.Item(nCounter).BreakLevel
                    oReport.ToPrint = oFilesetup.Reports.Item(nCounter).Printer
                    oReport.ExportType = oFilesetup.Reports.Item(nCounter).ExportType
                    ' The type is appended to the profile heading, for example "Heading - Kunde".
                    oReport.Heading = oFilesetup.Reports.Item(nCounter).Heading & " - " & sType
                    sExportFilename = oFilesetup.Reports.Item(nCounter).ExportFilename
                    sOrgExportFilename = oFilesetup.Reports.Item(nCounter).ExportFilename

                    ' The type plus "_" is put in front of the file part, after the last
                    ' backslash. "C:\Rep\camt.pdf" with "Kunde" becomes "C:\Rep\Kunde_camt.pdf",
                    ' and with no backslash InStrRev returns 0, giving "Kunde_camt.pdf". An empty
                    ' profile filename leaves the report's ExportFilename unset.
                    If Not EmptyString(sOrgExportFilename) Then
                        'Insert the type into the filesname,  add at the end (of the path if path exists)
                        ' if it exists %(Date&Time) keep this at the end of the filename
                        sExportFilename = Left(sExportFilename, InStrRev(sExportFilename, "\")) & sType & "_" & Mid(sExportFilename, InStrRev(sExportFilename, "\") + 1)
                        oReport.ExportFilename = ReplaceDateTimeStamp(sExportFilename, False)
                    End If

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                    oReport.RunReport()

                End If
            Next nCounter

            bReturnValue = True

        End If
        oReport = Nothing

PrintEndSpecial:

TreatRalnoFenSpecialReport002_Exit:
        TreatRalnoFenSpecialReport002 = bReturnValue
        Exit Function

errTreatRalnoFenSpecialReport002:
        ' The error path returns False without calling Start.ErrorHandling, so the failure is not
        ' logged.
        TreatRalnoFenSpecialReport002 = False
        Exit Function

    End Function
    ''' <summary>
    ''' Flags every payment and invoice in all files, then looks up the first report 950 and
    ''' prepares a BabelReport for it with Special set to "Innbetalinger". After that it clears the
    ''' payment flags again.
    ''' </summary>
    Public Function TreatRalnoFen_CremulSpecialReport950(ByRef oBabelFiles As BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oOwnerForm As System.Windows.Forms.Form, ByRef sType As String) As Boolean

        ' For CAMT-files.
        ' 1. Make one file
        ' 2. Make only one batch
        ' 3. Find chosen ToSpecialReport
        ' 3. Split couple report types;;

        On Error GoTo errTreatRalnoFenSpecialReport950

        ' Only include payments in report 950;;

        Dim oBatch As valdeNia.Batch
        Dim oReport As vbbabel.BabelReport
        Dim nCounter As Short
        Dim oFilesetup As valdeNia.FileSetup

        ' No condition is applied here; every payment and every invoice is selected.
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    oPayment.ToSpecialReport = True
                    For Each oInvoice In oPayment.Invoices
                        oInvoice.ToSpecialReport = True
                    Next oInvoice
                Next oPayment
            Next oBatch
        Next oBabelFile


        ' ----------------
        'Print reports:
        TreatRalnoFen_CremulSpecialReport950 = True
        oFilesetup = oProfile.FileSetups.Item(iFileSetup_ID)
        For nCounter = 1 To oFilesetup.Reports.Count
            ' Only the first 950 entry is used, because of the Exit For.
            If oFilesetup.Reports.Item(nCounter).ReportNo = 950 Then
                oReport = New BabelReport
                oReport.BabelFiles = oBabelFiles
                oReport.OwnerForm = oOwnerForm
                oReport.Special = "Innbetalinger"
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Exit For
            End If
        Next nCounter

        ' 2. Reset all payments as SpecialAnalysis
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                ' Only payment flags are cleared; every invoice keeps ToSpecialReport set to True.
                For Each oPayment In oBatch.Payments
                    oPayment.ToSpecialReport = False
                Next oPayment
            Next oBatch
        Next oBabelFile

TreatRalnoFen_CremulSpecialReport950_Exit:
        ' The normal path always returns True, and the error path returns False without logging.
        TreatRalnoFen_CremulSpecialReport950 = True
        oReport = Nothing
        Exit Function

errTreatRalnoFenSpecialReport950:
        TreatRalnoFen_CremulSpecialReport950 = False
        Exit Function

    End Function

End Module

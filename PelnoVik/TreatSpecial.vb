' Pairs each loaded Auth.001 file with a CSV statement file, hands each matched pair to
' TreatSpecialMelvario_Part2 to write an Auth.002 file, and then runs reports. For each BabelFile,
' the first payment of its first batch is checked against every CSV file found in the folder named
' by the first file's profile. The checks are invoice match ID, account, currency code, balance
' field and period. StatusCode records how far each file got: "00" none, "01" matched, "02" output
' written and "99" error, and the four report passes at the end select on it. Option Strict Off
' allows the implicit conversions used below, such as the payment match status read as a Boolean
' and an integer stored in a string array.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VB = Microsoft.VisualBasic

Partial Module TreatSpecial
    ''' <summary>
    ''' Module-level variables used as loop and working variables by the function, so they keep
    ''' their last values between steps and after the call returns.
    ''' </summary>
    Private oBabelFile As valdeNia.BabelFile
    Private oBatches As valdeNia.Batches
    Private oBatch As valdeNia.Batch
    Private oPayment As valdeNia.Payment
    Private oPayments As valdeNia.Payments
    Private oInvoice As valdeNia.Invoice
    Private oInvoices As valdeNia.Invoices
    Private oFreeText As valdeNia.Freetext
    Private oProfile As valdeNia.Profile
    ''' <summary>
    ''' Set by the search loop in the function and then reused for the output file name and every
    ''' RunReports call. If no setup has FileSetupOut equal to the requested ID, it keeps the last
    ''' setup the loop visited.
    ''' </summary>
    Private oFilesetup As valdeNia.FileSetup
    Private oClient As valdeNia.Client
    Private oaccount As valdeNia.Account

    ''' <summary>
    ''' Returns iERPMatch, which is set only where it is declared, so the result is always 0. The
    ''' real output is the status codes and freetexts written into oBabelFiles and the columns
    ''' appended to aImportInformation and aExportInformation.
    ''' </summary>
    Public Function TreatSpecialMelvario_Part1(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef bSilent As Boolean, ByRef sSpecial As String, ByRef aImportInformation(,) As String, ByRef aExportInformation(,) As String) As Integer
        ' comparing content of csv-file with content of Auth.001 - file
        Dim oBabelFile1 As valdeNia.BabelFile = Nothing
        Dim oBatch1 As valdeNia.Batch = Nothing
        Dim oPayment1 As valdeNia.Payment = Nothing
        Dim oInvoice1 As valdeNia.Invoice = Nothing
        Dim oFreeText1 As valdeNia.Freetext = Nothing
        Dim oBabelFiles1 As valdeNia.BabelFiles = Nothing
        Dim oBabelFile2 As valdeNia.BabelFile = Nothing
        Dim oBatch2 As valdeNia.Batch = Nothing
        Dim oPayment2 As valdeNia.Payment = Nothing
        Dim oInvoice2 As valdeNia.Invoice = Nothing
        Dim oFreeText2 As valdeNia.Freetext = Nothing
        Dim oBabelReport As valdeNia.BabelReport
        ' Read content of X-file, check if we find matching xml-files
        Dim sAuth001CSVPath As String
        Dim sFreetext As String
        ' The CSV statement files are searched for once, with the Custom1Value of the first file's
        ' profile, and that one list is shared by all BabelFiles.
        sAuth001CSVPath = oBabelFiles.Item(1).VB_Profile.Custom1Value
        Dim aAuth001CSVFiles(,) As String
        Dim aCSVFiles(,) As String = Nothing
        Dim lCounter As Long = 0
        Dim i As Integer
        ' Never changed below, so the function always returns 0.
        Dim iERPMatch As Integer = 0
        Dim sLine As String = ""
        Dim sStatementLine1 As String = ""
        Dim sStatementLine2 As String = ""
        Dim sStatementLine As String = ""
        Dim sString As String = ""
        Dim sOriginalline As String = ""
        Dim bMatchOK As Boolean
        ' Starts True for each CSV file, and any failed check clears it. A CSV is accepted only
        ' when this and bOK are both still True.
        Dim bMatchedFiles As Boolean    'True when matching files for melvario
        Dim bAccountOK As Boolean
        Dim bOK As Boolean
        Dim bCounterOK As Boolean
        Dim bDateOK As Boolean
        Dim bNewBalanceOK As Boolean
        Dim bError As Boolean
        Dim sFilenameFromCSVStatement As String = ""
        Dim bTmp As Boolean
        Dim objReader As StreamReader = Nothing

        Dim sAuth001CSVFile As String
        Dim sFilenameOut2 As String       'File created during run

        ' Row 0 of the result holds each CSV path. Row 1 is written below with the name of the
        ' Auth.001 file that claimed that CSV.
        aAuth001CSVFiles = Utils.FindFiles(sAuth001CSVPath.Trim)

        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Startar särskild rutin för melvario.", 8)
        End If


        ' oBabelFile is the module variable, so after the loop it still refers to the last file.
        For Each oBabelFile In oBabelFiles

            ' Exit For leaves oFilesetup on the setup whose FileSetupOut equals iFileSetup_ID.
            For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                If oFilesetup.FileSetupOut = iFileSetup_ID Then
                    Exit For
                End If
            Next oFilesetup

            ' Every file starts unmatched. The CSV loop can raise this to "01" or "99", and the
            ' Part2 step can raise it to "02" or "99".
            oBabelFile.StatusCode = "00"
            If oBabelFile.Batches.Count > 0 Then
                ' Only the first batch is checked, and within it only the first payment. That
                ' payment supplies the match ID and account, and the batch supplies the period.
                oBatch = oBabelFile.Batches(1)

                ' Find files in importfolder being csv 
                If Not vb_Utils.Array_IsEmpty(aAuth001CSVFiles) Then


                    For lCounter = 0 To aAuth001CSVFiles.GetUpperBound(1) 'Check all cvs-files
                        sFilenameFromCSVStatement = aAuth001CSVFiles(0, lCounter)
                        ' A new reader is opened for each CSV file, and the Finally block closes
                        ' it even when a check throws.
                        objReader = New StreamReader(sFilenameFromCSVStatement)
                        Try

                        sStatementLine1 = objReader.ReadLine() '1st line
                        bOK = False
                        bMatchedFiles = True
                        bMatchOK = False
                        bAccountOK = False
                        bDateOK = False
                        bCounterOK = False
                        bNewBalanceOK = False
                        sStatementLine2 = ""
                        sStatementLine = ""
                        sString = ""

                        ' An empty MATCH_InvoiceMatchID is found at index 0 of any line, so every
                        ' non-empty CSV file would pass this check. An empty CSV file makes ReadLine
                        ' return Nothing, and such a file does not match.
                        If sStatementLine1 IsNot Nothing AndAlso sStatementLine1.IndexOf(oBatch.Payments.Item(1).MATCH_InvoiceMatchID) > -1 Then
                            bMatchOK = True
                            bOK = True
                        Else
                            bMatchOK = False
                            bMatchedFiles = False
                        End If

                        If bOK Then
                            'Check if accountnumber is OK
                            If vb_Utils.xDelim(sStatementLine1, ";", 1, Chr(34) & Chr(34)).Trim = oBatch.Payments.Item(1).E_Account Then
                                bAccountOK = True
                                bOK = True
                            Else
                                bAccountOK = False
                                bMatchedFiles = False
                            End If
                            'Check if Valuta is OK
                            sString = vb_Utils.xDelim(sStatementLine1, ";", 2, Chr(34) & Chr(34))
                            If Not vb_Utils.EmptyString(sString) Then
                                If sString.Length = 3 Then
                                    ' The currency field passes only if it has exactly three
                                    ' characters and CheckForValidCharacters returns it unchanged.
                                    ' Any character that the call would remove or alter makes the
                                    ' check fail.
                                    If sString = bb_utils.CheckForValidCharacters(sString, True, True, False, False, "", False) Then
                                        bCounterOK = True
                                    End If
                                End If
                            End If
                            If Not bCounterOK Then
                                bMatchedFiles = False
                            End If
                            'Check Balance Incoming = yyyyMMdd
                            sString = vb_Utils.xDelim(sStatementLine1, ";", 5, Chr(34) & Chr(34))
                            If Not vb_Utils.EmptyString(sString) Then
                                ' cobol
                                bNewBalanceOK = True
                            Else
                                ' xml, strangly enuff, empty
                                bMatchedFiles = False
                            End If

                            ' A one-line file leaves sStatementLine2 empty, so the period check
                            ' below is skipped and the period counts as matching.
                            If Not objReader.EndOfStream Then
                                sStatementLine2 = objReader.ReadLine() '2st line
                                sStatementLine = sStatementLine2
                            End If

                            ' Only the last line is kept, as the end of the period. With exactly
                            ' two lines the second line is also the last one.
                            Do While Not objReader.EndOfStream
                                sStatementLine = objReader.ReadLine() '3nd line
                            Loop

                            ' With no data lines, bDateOK is set True and the period is not
                            ' tested.
                            If Not vb_Utils.EmptyString(sStatementLine2) Then
                                'Check Data IN
                                sString = Left(vb_Utils.xDelim(sStatementLine2, ";", 2, Chr(34) & Chr(34)), 8)
                                ' When the balance field was empty, the period is not tested and
                                ' bDateOK stays False. bMatchedFiles was already cleared in that
                                ' case.
                                If bNewBalanceOK Then
                                    If Not vb_Utils.EmptyString(sString) Then
                                        If sString.Length = 8 Then
                                            If sString >= oBatch.DATE_BalanceIN Then
                                                'Check Data OUT
                                                sString = Left(vb_Utils.xDelim(sStatementLine, ";", 2, Chr(34) & Chr(34)), 8)
                                                If Not vb_Utils.EmptyString(sString) Then
                                                    If sString.Length = 8 Then
                                                        If sString <= oBatch.DATE_BalanceOUT Then
                                                            bDateOK = True
                                                        Else
                                                            bMatchedFiles = False
                                                        End If
                                                    Else
                                                        bMatchedFiles = False
                                                    End If
                                                Else
                                                    bMatchedFiles = False
                                                End If
                                            Else
                                                bMatchedFiles = False
                                            End If
                                        Else
                                            bMatchedFiles = False
                                        End If
                                    Else
                                        bMatchedFiles = False
                                    End If
                                End If
                            Else
                                bDateOK = True
                            End If
                        End If
                        Finally
                        If Not objReader Is Nothing Then
                            objReader.Close()
                            objReader = Nothing
                        End If
                        End Try

                        ' On a full match the CSV is claimed by this Auth.001 file and the scan of
                        ' the remaining CSV files stops, so the first CSV that passes every check
                        ' is the one used.
                        If bOK And bMatchedFiles Then
                            aAuth001CSVFiles(1, lCounter) = oBabelFile.FilenameIn
                            ' The CSV path is kept on the BabelFile in EDI_FilenameCONTRLMessage.
                            oBabelFile.EDI_FilenameCONTRLMessage = sFilenameFromCSVStatement
                            oBabelFile.StatusCode = "01"
                            ' all treatment before matchin in PelnoVik
                            oBatch.Payments.Item(1).MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched

                            ' An invoice is added to the first payment here when it has none.
                            If oBatch.Payments.Item(1).Invoices.Count = 0 Then
                                oBatch.Payments.Item(1).Invoices.Add()
                            End If
                            oFreeText = oBatch.Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                            oFreeText.Qualifier = 2
                            oFreeText.Text = "Auth001-fil: " & System.IO.Path.GetFileName(oBabelFile.FilenameIn)
                            Exit For
                        End If

                        ' Reached only when the match ID was found but another check failed. The
                        ' loop then goes on to the next CSV, so a later full match can still set
                        ' "01", and the messages written here stay on the invoice.
                        If bOK Then
                            oBabelFile.StatusCode = "99"
                            oPayment = oBatch.Payments.Item(1)
                            If oPayment.Invoices.Count = 0 Then
                                oInvoice = oPayment.Invoices.Add()
                            Else
                                oInvoice = oPayment.Invoices.Item(1)
                            End If
                            ' Any text still held in sFreetext from an earlier pass is written
                            ' first, in pieces of at most 40 characters. For example, 95
                            ' characters become pieces of 40, 40 and 15: after the first piece Mid
                            ' leaves 55, after the second it leaves 15, and the last piece ends
                            ' the loop.
                            If sFreetext IsNot Nothing Then
                                If sFreetext.Length > 0 Then
                                    Do
                                        oFreeText = oInvoice.Freetexts.Add
                                        If sFreetext.Length > 40 Then
                                            oFreeText.Text = sFreetext.Substring(0, 40)
                                            sFreetext = Mid(sFreetext, 41)
                                        ElseIf sFreetext.Length = 0 Then
                                            Exit Do
                                        Else
                                            oFreeText.Text = sFreetext
                                            Exit Do
                                        End If
                                    Loop
                                End If
                            End If
                            ' One freetext line is written for each check, in the fixed order
                            ' match ID, account, period, then currency and balance when they
                            ' failed, then both file names. Each line uses qualifier 2.
                            If bMatchOK Then
                                sFreetext = "Filerna matchar på ärende nummer " & oBabelFile.Batches.Item(1).Payments.Item(1).MATCH_InvoiceMatchID
                            Else
                                sFreetext = "*** Filerna matchar inte på ärende nummer *** " & oBabelFile.Batches.Item(1).Payments.Item(1).MATCH_InvoiceMatchID
                            End If
                            oFreeText = oBabelFile.Batches.Item(1).Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                            oFreeText.Qualifier = 2
                            oFreeText.Text = sFreetext
                            If bAccountOK Then
                                sFreetext = "Filerna matchar på Konto-ID " & oBabelFile.Batches.Item(1).Payments.Item(1).E_Account
                            Else
                                sFreetext = "*** Filerna matchar inte på Konto-ID *** " & oBabelFile.Batches.Item(1).Payments.Item(1).E_Account
                            End If
                            oFreeText = oBatch.Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                            oFreeText.Qualifier = 2
                            oFreeText.Text = sFreetext
                            If bDateOK Then
                                sFreetext = "Filerna matchar på period " & oBatch.DATE_BalanceIN & " - " & oBatch.DATE_BalanceOUT
                            Else
                                sFreetext = "*** Filerna matchar inte på period *** " & oBatch.DATE_BalanceIN & " - " & oBatch.DATE_BalanceOUT
                            End If
                            oFreeText = oBatch.Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                            oFreeText.Qualifier = 2
                            oFreeText.Text = sFreetext
                            If Not bCounterOK Then
                                sFreetext = "*** Fel i valutakoden på csv-filen ***"
                                oFreeText = oBatch.Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                                oFreeText.Qualifier = 2
                                oFreeText.Text = sFreetext
                            End If
                            If Not bNewBalanceOK Then
                                sFreetext = "*** Fel i inkommande saldo på csv-fil ***"
                                oFreeText = oBatch.Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                                oFreeText.Qualifier = 2
                                oFreeText.Text = sFreetext
                            End If
                            oFreeText = oBatch.Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                            oFreeText.Qualifier = 2
                            oFreeText.Text = "Auth001-fil: " & System.IO.Path.GetFileName(oBabelFile.FilenameIn)
                            oFreeText = oBatch.Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                            oFreeText.Qualifier = 2
                            oFreeText.Text = "Statement-fil: " & System.IO.Path.GetFileName(sFilenameFromCSVStatement)

                        End If
                    Next lCounter

                End If


            End If
            ' oBatch is the first batch of this file, set above. A file with no batches skips this
            ' step.
            If oBabelFile.Batches.Count = 0 Then
                ' nothing to match
            ElseIf oBabelFile.StatusCode = "01" And oBatch.Payments.Item(1).MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then

                If bLog Then
                    oBabelLog.Heading = "PelnoVik info: "
                    oBabelLog.AddLogEvent("Matchning hittades mellan " & oBabelFile.FilenameIn & " och " & sFilenameFromCSVStatement, 8)
                End If

                ' Make outputfilename 
                sFilenameOut2 = oFilesetup.FileNameOut1
                sFilenameOut2 = vb_Utils.ReplaceDateTimeStamp(sFilenameOut2, False)
                sFilenameOut2 = sFilenameOut2.Replace("<InvstgtnId>", oBabelFile.File_id)
                sFilenameOut2 = sFilenameOut2.Replace("<BizMsgIdr>", oBabelFile.IDENT_Receiver)
                ' TreatSpecialMelvario_Part2 receives the matched CSV path, the current sFreetext
                ' and the built output name. A True result moves the file to "02".
                If TreatSpecialMelvario_Part2(oBabelFile, iFileSetup_ID, bLog, oBabelLog, bSilent, sFilenameFromCSVStatement, sSpecial, sFreetext, sFilenameOut2) Then

                    oBabelFile.StatusCode = "02"
                    'Logging
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik info: "
                        oBabelLog.AddLogEvent("Lyckad exekvering, Auth.002 producerad", 8)
                    End If
                    ' Add info to autosaveinfo
                    oFreeText = oBatch.Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                    oFreeText.Qualifier = 2
                    oFreeText.Text = "Statement-fil: " & System.IO.Path.GetFileName(sFilenameFromCSVStatement)
                    oFreeText = oBatch.Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                    oFreeText.Qualifier = 2
                    oFreeText.Text = "Auth.002-fil: " & System.IO.Path.GetFileName(sFilenameOut2)

                    ' ReDim Preserve can only grow the last dimension, so each import record is a
                    ' new column of 14 rows (0 to 13). aImportInformation must already exist here,
                    ' because its bound is read. Rows 6, 7, 9, 12 and 13 of the new column are
                    ' left unset.
                    ReDim Preserve aImportInformation(13, aImportInformation.GetUpperBound(1) + 1)
                    aImportInformation(0, aImportInformation.GetUpperBound(1)) = CStr(39) 'Bus, with respect to Meta4
                    ' Row 1 holds the CSV path. The unmatched-CSV pass below looks for each found
                    ' CSV file in this row.
                    aImportInformation(1, aImportInformation.GetUpperBound(1)) = sFilenameFromCSVStatement
                    aImportInformation(2, aImportInformation.GetUpperBound(1)) = CStr(iFileSetup_ID)
                    aImportInformation(3, aImportInformation.GetUpperBound(1)) = "0" 'DeleteInvoker
                    aImportInformation(4, aImportInformation.GetUpperBound(1)) = "0"
                    aImportInformation(5, aImportInformation.GetUpperBound(1)) = Trim(Str(1))
                    aImportInformation(8, aImportInformation.GetUpperBound(1)) = sSpecial
                    aImportInformation(10, aImportInformation.GetUpperBound(1)) = "False"
                    aImportInformation(11, aImportInformation.GetUpperBound(1)) = "False" 'New index 11 

                    ' When the caller passes no export array, one is created with 20 rows and a
                    ' single column. Otherwise a column is appended.
                    If aExportInformation Is Nothing Then
                        ReDim Preserve aExportInformation(19, 0)
                    Else
                        ReDim Preserve aExportInformation(19, aExportInformation.GetUpperBound(1) + 1)
                    End If
                    aExportInformation(0, aExportInformation.GetUpperBound(1)) = CStr(1)
                    ' Under Option Strict Off the integer is converted to its string form when it
                    ' is stored.
                    aExportInformation(1, aExportInformation.GetUpperBound(1)) = 1214 'Payments.BabelFile_ID
                    aExportInformation(2, aExportInformation.GetUpperBound(1)) = "False"
                    aExportInformation(3, aExportInformation.GetUpperBound(1)) = sFilenameOut2
                    aExportInformation(4, aExportInformation.GetUpperBound(1)) = ""
                    aExportInformation(5, aExportInformation.GetUpperBound(1)) = ""
                    aExportInformation(8, aExportInformation.GetUpperBound(1)) = CStr(1)
                    aExportInformation(10, aExportInformation.GetUpperBound(1)) = "True"
                    aExportInformation(11, aExportInformation.GetUpperBound(1)) = "1"
                    aExportInformation(12, aExportInformation.GetUpperBound(1)) = ""
                    aExportInformation(13, aExportInformation.GetUpperBound(1)) = ""
                    aExportInformation(14, aExportInformation.GetUpperBound(1)) = ""
                    aExportInformation(15, aExportInformation.GetUpperBound(1)) = "True"
                    aExportInformation(16, aExportInformation.GetUpperBound(1)) = ""
                    aExportInformation(17, aExportInformation.GetUpperBound(1)) = "False"
                    aExportInformation(18, aExportInformation.GetUpperBound(1)) = ""
                    aExportInformation(19, aExportInformation.GetUpperBound(1)) = ""
                Else
                    ' When Part2 returns False the file becomes "99", and the leftover sFreetext
                    ' and the statement file name are written on the first invoice.
                    oBabelFile.StatusCode = "99"
                    oPayment = oBatch.Payments.Item(1)
                    If oPayment.Invoices.Count = 0 Then
                        oInvoice = oPayment.Invoices.Add()
                    Else
                        oInvoice = oPayment.Invoices.Item(1)
                    End If
                    If sFreetext IsNot Nothing Then
                        If sFreetext.Length > 0 Then
                            Do
                                oFreeText = oInvoice.Freetexts.Add
                                If sFreetext.Length > 40 Then
                                    oFreeText.Text = sFreetext.Substring(0, 40)
                                    sFreetext = Mid(sFreetext, 41)
                                ElseIf sFreetext.Length = 0 Then
                                    Exit Do
                                Else
                                    oFreeText.Text = sFreetext
                                    Exit Do
                                End If
                            Loop
                        End If
                    End If
                    oFreeText = oBabelFile.Batches.Item(1).Payments.Item(1).Invoices.Item(1).Freetexts.Add()
                    oFreeText.Qualifier = 2
                    oFreeText.Text = "Statement-fil: " & System.IO.Path.GetFileName(sFilenameFromCSVStatement)
                End If
            Else
                ' For files with no accepted CSV, the first payment is given an invoice if it has
                ' none.
                oPayment = oBatch.Payments.Item(1)
                If oPayment.Invoices.Count = 0 Then
                    oInvoice = oPayment.Invoices.Add()
                Else
                    oInvoice = oPayment.Invoices.Item(1)
                End If

            End If

            ' Any file that did not reach "02" has its name tagged in row 1 of the import records.
            ' For example, "a.xml" becomes "a.xmlxxxxxxx", so the entry no longer equals the file
            ' name in later name comparisons.
            If oBabelFile.StatusCode <> "02" Then

                sAuth001CSVFile = oBabelFile.FilenameIn
                For lCounter = 0 To aImportInformation.GetUpperBound(1)
                    If aImportInformation(1, lCounter) = sAuth001CSVFile Then
                        aImportInformation(1, lCounter) = aImportInformation(1, lCounter) & "xxxxxxx"
                    End If
                Next lCounter
                If bLog Then
                    oBabelLog.Heading = "PelnoVik info: "
                    oBabelLog.AddLogEvent("Ingen matchning funnet, filnamn: " & oBabelFile.FilenameIn, 8)

                End If

            End If

        Next oBabelFile

        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Ska göra rapport: Matchade", 8)
        End If
        ' bTmp stops all three loops after the first qualifying payment, so at most one success
        ' report runs, and it covers the whole oBabelFiles collection.
        bTmp = False
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' MATCH_Matched is converted to Boolean here, so any non-zero status counts as
                    ' matched.
                    If oBabelFile.StatusCode = "02" And oPayment.MATCH_Matched Then

                        oBabelReport = New valdeNia.BabelReport
                        oBabelReport.LoggingActivated = bLog
                        oBabelReport.BabelLog = oBabelLog
                        oBabelReport.Special = "MELVARIO_SUCCESS"
                        oBabelReport.BabelFiles = oBabelFiles
                        oBabelReport.VB_ReportTime = 4010
                        ' The RunReports result is not acted on, and processing continues either
                        ' way. oFilesetup is whatever setup the search loop left it on.
                        If oBabelReport.RunReports((oFilesetup.FileSetupOut)) Then
                            'Fine
                        Else
                            'Fatal error here
                        End If
                        bTmp = True
                        Exit For
                    End If
                Next
                If bTmp Then
                    Exit For
                End If
            Next
            If bTmp Then
                Exit For
            End If
        Next

        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Ska göra rapport: Umatchade", 8)
        End If

        ' A second single report covers files still at "00" whose payment is not matched. A file
        ' with no batches has no payments to visit, so it cannot trigger this report.
        bTmp = False
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oBabelFile.StatusCode = "00" And Not oPayment.MATCH_Matched Then

                        oBabelReport = New valdeNia.BabelReport
                        oBabelReport.LoggingActivated = bLog
                        oBabelReport.BabelLog = oBabelLog
                        oBabelReport.Special = "MELVARIO_UNMATCHED_AUTH001"
                        oBabelReport.BabelFiles = oBabelFiles
                        oBabelReport.VB_ReportTime = 4000
                        If oBabelReport.RunReports((oFilesetup.FileSetupOut)) Then
                            'Fine
                        Else
                            'Fatal error here
                        End If
                        bTmp = True
                        Exit For
                    End If
                Next
                If bTmp Then
                    Exit For
                End If
            Next
            If bTmp Then
                Exit For
            End If
        Next
        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Ska göra rapport: Umatchade CSV-filar", 8)
        End If
        ' A CSV counts as unmatched when its path appears nowhere in row 1 of the import records.
        ' Within this function, that row gets a CSV path only after a successful Part2 call, at
        ' the column append above.
        If Not vb_Utils.Array_IsEmpty(aAuth001CSVFiles) Then
            For lCounter = 0 To aAuth001CSVFiles.GetUpperBound(1)
                bTmp = False
                For i = 0 To aImportInformation.GetUpperBound(1)
                    If aImportInformation(1, i) = aAuth001CSVFiles(0, lCounter) Then
                        bTmp = True
                        Exit For
                    End If
                Next i
                If Not bTmp Then
                    ' The holding collection for unmatched CSVs is created on first need and
                    ' shares the first file's profile. When it stays Nothing, no unmatched-CSV
                    ' report is run.
                    If oBabelFiles1 Is Nothing Then
                        oBabelFiles1 = New valdeNia.BabelFiles
                        oBabelFiles1.VB_Profile = oBabelFiles.Item(1).VB_Profile
                    End If
                    ' Each unmatched CSV gets its own BabelFile containing one batch, one payment,
                    ' one invoice and one freetext, so that the report has a payment-level record
                    ' to show for it.
                    oBabelFile2 = oBabelFiles1.Add()
                    oBabelFile2.FilenameIn = aAuth001CSVFiles(0, lCounter)
                    oBabelFile2.VB_Profile = oBabelFiles.Item(1).VB_Profile
                    oBabelFile2.StatusCode = "00"
                    oBabelFile2.ImportFormat = valdeNia.BabelFiles.FileType.Bank_of_syvde_NO
                    oBatches = New valdeNia.Batches
                    oBabelFile2.Batches = oBatches
                    oBatch2 = oBabelFile2.Batches.Add()
                    oBatch2.VB_Profile = oBabelFiles.Item(1).VB_Profile
                    oPayments = New valdeNia.Payments
                    oBatch2.Payments = oPayments
                    oPayment2 = oBatch2.Payments.Add()
                    oPayment2.VB_Profile = oBabelFiles.Item(1).VB_Profile
                    oInvoices = New valdeNia.Invoices
                    oPayment2.Invoices = oInvoices
                    oInvoice2 = oPayment2.Invoices.Add()
                    oInvoice2.VB_Profile = oBabelFiles.Item(1).VB_Profile
                    oFreeText2 = oInvoice2.Freetexts.Add()
                    oFreeText2.Text = "Ingen matchande Auth.001 fil hittades!"
                End If
            Next lCounter
        End If
        ' Unlike the other reports, this one runs over the separate collection of unmatched CSV
        ' files rather than oBabelFiles.
        If Not oBabelFiles1 Is Nothing Then
            oBabelReport = New valdeNia.BabelReport
            oBabelReport.LoggingActivated = bLog
            oBabelReport.BabelLog = oBabelLog
            oBabelReport.Special = "MELVARIO_UNMATCHED_CSV"
            oBabelReport.BabelFiles = oBabelFiles1
            oBabelReport.VB_ReportTime = 5000
            If oBabelReport.RunReports((oFilesetup.FileSetupOut)) Then
                'Fine
            Else
                'Fatal error here
            End If
        End If

        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Ska göra rapport: Fel under kjøring", 8)
        End If

        ' If any file is "99", one error report runs over the whole collection, and Exit For
        ' prevents it from running again for later error files.
        For Each oBabelFile In oBabelFiles
            If oBabelFile.StatusCode = "99" Then
                oBabelReport = New valdeNia.BabelReport
                oBabelReport.LoggingActivated = bLog
                oBabelReport.BabelLog = oBabelLog
                oBabelReport.Special = "MELVARIO_ERROR"
                oBabelReport.BabelFiles = oBabelFiles
                oBabelReport.VB_ReportTime = 9999
                If oBabelReport.RunReports((oFilesetup.FileSetupOut)) Then
                    'Fine
                Else
                    'Fatal error here
                End If
                Exit For
            End If
        Next
        oBabelReport = Nothing

        If Not objReader Is Nothing Then
            objReader.Close()
            objReader = Nothing
        End If

        Return iERPMatch
    End Function
End Module

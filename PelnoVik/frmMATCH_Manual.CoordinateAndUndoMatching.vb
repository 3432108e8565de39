' Reconciles payments held in PelnoVik against an ERP system and handles several actions on the
' manual-matching form: undoing a match, menu commands, picking search text from the notification
' box, and exit. CoordinateOpenItems loads every batch into a separate BabelFiles collection and
' checks each payment against ERP through the form's oERPDal and the SQL strings set by LoadSQLs.
' It then runs the reverse check, reading every ERP row and counting the matching PelnoVik rows
' through its own DAL. UndoMatching relies on form state shared with the rest of the class
' (oPayment, bActivePaymentIsMatched, the grids and the progress counters) and saves through
' oBabelFiles.MATCH_SavePayment before it adjusts any counter.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ' added 06.11.2009

    ' Added 26.01.09

#Region "FUNCTIONS and SUBS"

    ''' <summary>
    ''' Compares PelnoVik and ERP in both directions. First it finds PelnoVik payments not open in
    ''' ERP and offers to delete them. Then it finds ERP records without exactly one PelnoVik
    ''' payment. Errors are shown in a message box and make it return False; otherwise it returns
    ''' True.
    ''' </summary>
    Public Function CoordinateOpenItems() As Boolean
        ' Added 02.11.2009
        ' This function goes through all payments in all batches and checks if the payment exists in ERP
        ' This function is MyDal-modified
        Dim bReturnValue As Boolean = True
        ' oDal talks to the PelnoVik database (BBDB), while ERP queries go through the form-level
        ' oERPDal. Both the Catch block and the normal exit close oDal.
        Dim oDal As valdeNia.DAL = Nothing
        Dim oAllBabelFiles As valdeNia.BabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        ' Each array has four rows (date, amount, name or voucher, ERP id) and one column per hit.
        ' The hit index is the last dimension because ReDim Preserve can only grow the last
        ' dimension.
        Dim aNotInERPArray(,) As Object
        Dim aNotInBBArray(,) As Object
        Dim j As Integer
        Dim sSQL As String
        Dim iReply As Short
        Dim oBabelReport As valdeNia.BabelReport
        Dim oReport As valdeNia.Report
        Dim iInvalidPayments As Integer
        Dim bReturnValueFromGetPayments As Boolean

        Try

            ' A failed connection is turned into an exception, so the Catch block shows it and the
            ' function returns False.
            oDal = New valdeNia.DAL
            oDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDal.ConnectToDB Then
                Throw New Exception(oDal.ErrorMessage)
            End If

            ' This is a new collection, separate from the form's oBabelFiles, and takes only its
            ' profile from it. The scan below walks this copy.
            oAllBabelFiles = New valdeNia.BabelFiles
            oAllBabelFiles.VB_Profile = oBabelFiles.VB_Profile

            ' A False result throws, with the collection's own error text appended to common
            ' message 45002.
            bReturnValueFromGetPayments = oAllBabelFiles.MATCH_RetrieveData(False, 1, False, False, False, 0, 0, 0)
            If Not bReturnValueFromGetPayments Then
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oAllBabelFiles.MATCH_ErrorText)
            End If
            ' iInvalidPayments holds the highest used column index, so -1 means no hits. After the
            ' loop it is turned into a count; for example, three hits leave index 2, which becomes
            ' 3.
            iInvalidPayments = -1
            For Each oBabelFile In oAllBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        ' LoadSQLs is called again for each payment with that payment's I_Account.
                        ' The second pass therefore uses whatever sRetrieveAllFromERPSQL the last
                        ' payment produced.
                        If LoadSQLs(oPayment.I_Account) = False Then
                            Call ExitManual(True, False) ' To exit
                        End If
                        ' For RALNEBEX both SQLs built by LoadSQLs are replaced, and oERPDal reads
                        ' PelnoVik's own Payment table. A payment counts as open only while it is
                        ' unexported, and it is found by its BabelFile, Batch and Payment indexes.
                        If sSpecial = "RALNEBEX" Then
                            ' Write SQL to get all unexported payments after 01.06.2011
                            sRetrieveAllFromERPSQL = "SELECT DATE_Value AS BBRET_Date, MON_InvoiceAmount AS BBRET_Amount, E_Name AS BBRET_VoucherNo, 'A' AS BBRET_ERPID, "
                            sRetrieveAllFromERPSQL = sRetrieveAllFromERPSQL & "BabelFile_ID AS BB_Babelfile_ID, Batch_ID AS BB_Batch_ID, Payment_ID AS BB_Payment_ID "
                            sRetrieveAllFromERPSQL = sRetrieveAllFromERPSQL & "FROM Payment "
                            sRetrieveAllFromERPSQL = sRetrieveAllFromERPSQL & "WHERE Exported = 0 AND DATE_Payment > '20110601'"

                            sCheckERPSQL = "SELECT * FROM Payment WHERE BabelFile_ID = BB_Babelfile_ID AND Batch_ID = BB_Batch_ID AND Payment_ID = BB_Payment_ID AND Exported = 0"
                            ' Str puts a leading space before positive numbers and Trim removes
                            ' it, so an Index of 5 becomes "5" rather than " 5". Because the
                            ' replacement uses CompareMethod.Text, placeholder matching is
                            ' case-insensitive.
                            sCheckERPSQL = Replace(sCheckERPSQL, "BB_Babelfile_ID", Trim(Str(oBabelFile.Index)), , , CompareMethod.Text)
                            sCheckERPSQL = Replace(sCheckERPSQL, "BB_Batch_ID", Trim(Str(oBatch.Index)), , , CompareMethod.Text)
                            sCheckERPSQL = Replace(sCheckERPSQL, "BB_Payment_ID", Trim(Str(oPayment.Index)), , , CompareMethod.Text)
                            oERPDal.SQL = sCheckERPSQL
                            ' The payment counts as open if the query returns at least one row. A
                            ' failed query aborts the whole coordination.
                            If oERPDal.Reader_Execute(-1) Then
                                If oERPDal.Reader_HasRows Then
                                    bReturnValueFromGetPayments = True
                                Else
                                    bReturnValueFromGetPayments = False
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oERPDal.ErrorMessage)
                            End If
                        Else
                            ' For every other special, bb_utils.CheckIfPaymentIsOpenInERP decides,
                            ' using the client and the check SQL from LoadSQLs.
                            bReturnValueFromGetPayments = bb_utils.CheckIfPaymentIsOpenInERP(oPayment, oClient, sCheckERPSQL, bCheckIfPaymentIsOpenInERP, True, Nothing, 0)
                        End If

                        If Not bReturnValueFromGetPayments Then
                            iInvalidPayments = iInvalidPayments + 1
                            ReDim Preserve aNotInERPArray(3, iInvalidPayments)
                            aNotInERPArray(0, iInvalidPayments) = oPayment.DATE_Payment
                            ' MON_InvoiceAmount is held in hundredths. For example, 12345 becomes
                            ' " 123.45": Str always uses a period and adds a leading space.
                            aNotInERPArray(1, iInvalidPayments) = Str(oPayment.MON_InvoiceAmount / 100)
                            aNotInERPArray(2, iInvalidPayments) = oPayment.E_Name
                            aNotInERPArray(3, iInvalidPayments) = oPayment.Unique_ERPID
                        End If
                    Next
                Next
            Next

            If iInvalidPayments > -1 Then
                ' Turns the highest index into a count, which the delete loop below uses as its
                ' bound (0 to count - 1).
                iInvalidPayments = iInvalidPayments + 1 ' one more...
                oBabelReport = New valdeNia.BabelReport
                oReport = New valdeNia.Report
                oBabelReport.BabelFiles = oBabelFiles
                oReport.ReportNo = "902"
                oReport.Heading = "Poster som ikke finnes i ERP"
                oReport.DetailLevel = 1
                oBabelReport = Nothing
                oReport = Nothing
                ' RALNEBEX is never offered deletion; its list is only built.
                If sSpecial <> "RALNEBEX" Then
                    iReply = MsgBox("Ønsker du å slette postene i PelnoVik?" & vbCrLf & vbCrLf & "If in doubt, contact Your dealer!", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "SLETT POSTER")
                    ' MsgBox returns 6 for Yes. Any other answer leaves PelnoVik unchanged.
                    If iReply = 6 Then '=Yes
                        ' The Parameter placeholder is replaced by the stored ERP id, with single
                        ' quotes doubled for the SQL literal, so O'Neil becomes O''Neil. Each
                        ' delete must remove exactly one row. Otherwise an exception stops the
                        ' loop, and the deletes already run stay in the database.
                        sSQL = "DELETE FROM Payment WHERE Company_ID = 1 AND Unique_ERPID = 'Parameter'"
                        For j = 0 To iInvalidPayments - 1
                            oDal.SQL = Replace(sSQL, "Parameter", Replace(aNotInERPArray(3, j), "'", "''"))
                            If oDal.ExecuteNonQuery Then
                                If oDal.RecordsAffected = 1 Then
                                    bReturnValue = True
                                Else
                                    Throw New Exception("No records affected" & vbCrLf & oDal.ErrorMessage)
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oDal.ErrorMessage)
                            End If
                        Next j
                        ' Reached only when every delete in the loop affected one row.
                        Call oAllBabelFiles.RemoveEmptyCollectionsInDB()
                    Else
                        'Cancel
                    End If
                End If
            Else
                ' Shown only when every payment passed the ERP check.
                MsgBox("Alle poster i PelnoVik ligger også i ERP-systemet.", MsgBoxStyle.Information, "INGEN AVVIK")
            End If

            ' Added 06.11.09 - Search for payments in ERP that are not in BB
            'Write the SQL
            oERPDal.SQL = Replace(sRetrieveAllFromERPSQL, "BB_ClientName", Trim(oClient.Name), , , CompareMethod.Text)
            ' iInvalidPayments is reused as the highest index into aNotInBBArray, so it restarts
            ' at -1. The SQL just assigned has its BB_ClientName placeholder replaced,
            ' case-insensitively, by the trimmed client name.
            iInvalidPayments = -1
            If oERPDal.Reader_Execute(-1) Then
                ' Without a BBRET_ERPID column in the ERP SQL, the second pass reads nothing and
                ' ends with the "all items are in PelnoVik" message.
                If InStr(1, sRetrieveAllFromERPSQL, "BBRET_ERPID", CompareMethod.Text) > 0 Then
                    Do While oERPDal.Reader_ReadRecord
                        If sSpecial = "RALNEBEX" Then
                            ' For RALNEBEX the ERP row comes from PelnoVik's own Payment table, so
                            ' its three id columns are pasted unquoted into the count query.
                            sSQL = "SELECT COUNT(*) AS Occurance FROM Payment WHERE BabelFIle_ID = " & oERPDal.Reader_GetString("BB_Babelfile_ID", True) & " AND Batch_ID = " & oERPDal.Reader_GetString("BB_Batch_ID", True) & " AND Payment_ID = " & oERPDal.Reader_GetString("BB_Payment_ID", True)
                        Else
                            ' For other specials the PelnoVik row is found by Unique_ERPID, with
                            ' quotes in the ERP id doubled.
                            sSQL = "SELECT COUNT(*) AS Occurance FROM Payment WHERE Unique_ERPID = '" & Replace(oERPDal.Reader_GetString("BBRET_ERPID", True), "'", "''") & "'"
                        End If
                        ' Check if in PelnoVik 
                        oDal.SQL = sSQL
                        ' The count runs on oDal, a connection separate from oERPDal, so it can
                        ' execute while the ERP reader is still positioned on its current row.
                        If oDal.Reader_Execute(-1) Then
                            Do While oDal.Reader_ReadRecord
                                ' Any count other than exactly 1 is reported, so an ERP record
                                ' with no PelnoVik payment (0) and one matched by several
                                ' payments (2 or more) both end up in the list.
                                If CDbl(oDal.Reader_GetString("Occurance", True)) <> 1 Then
                                    iInvalidPayments = iInvalidPayments + 1
                                    ReDim Preserve aNotInBBArray(3, iInvalidPayments)
                                    ' Date, amount and voucher are copied only when the ERP SQL
                                    ' names those columns; a column that is not named leaves its
                                    ' slot as Nothing. The amount is divided by 100, so "50000"
                                    ' becomes "500".
                                    If InStr(1, sRetrieveAllFromERPSQL, "BBRET_Date", CompareMethod.Text) > 0 Then
                                        aNotInBBArray(0, iInvalidPayments) = oERPDal.Reader_GetString("BBRET_Date", True)
                                    End If
                                    If InStr(1, sRetrieveAllFromERPSQL, "BBRET_Amount", CompareMethod.Text) > 0 Then
                                        aNotInBBArray(1, iInvalidPayments) = (CDbl(oERPDal.Reader_GetString("BBRET_Amount", True)) / 100).ToString
                                    End If
                                    If InStr(1, sRetrieveAllFromERPSQL, "BBRET_VoucherNo", CompareMethod.Text) > 0 Then
                                        aNotInBBArray(2, iInvalidPayments) = oERPDal.Reader_GetString("BBRET_VoucherNo", True)
                                    End If
                                    ' The ERP id is read without a check, because this loop runs
                                    ' only when the SQL text contains BBRET_ERPID.
                                    aNotInBBArray(3, iInvalidPayments) = oERPDal.Reader_GetString("BBRET_ERPID", True)
                                End If
                            Loop
                        Else
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDal.ErrorMessage)
                        End If
                    Loop
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oERPDal.ErrorMessage)
            End If


            ' The scan objects are released here. oBabelFiles is the form's collection and is not
            ' touched.
            oPayment = Nothing
            oBatch = Nothing
            oBabelFile = Nothing
            oAllBabelFiles = Nothing

            If iInvalidPayments > -1 Then
                ' Turns the highest index into a count, as in the first pass.
                iInvalidPayments = iInvalidPayments + 1 ' one more...
                oBabelReport = New valdeNia.BabelReport
                oReport = New valdeNia.Report
                oBabelReport.BabelFiles = oBabelFiles
                oReport.ReportNo = "902"
                oReport.Heading = "Poster som ikke er i PelnoVik"
                oReport.DetailLevel = 2
                oBabelReport = Nothing
                oReport = Nothing
            Else
                MsgBox("Alle poster i ERP-systemet ligger også i PelnoVik.", MsgBoxStyle.Information, "INGEN AVVIK")
            End If

        Catch ex As Exception
            ' Closes the PelnoVik connection and shows the error, then returns False. Any deletes
            ' that had already run are not rolled back.
            If Not oDal Is Nothing Then
                oDal.Close()
                oDal = Nothing
            End If
            oPayment = Nothing
            oBatch = Nothing
            oBabelFile = Nothing
            oAllBabelFiles = Nothing
            oBabelReport = Nothing
            oReport = Nothing
            MsgBox("En feil oppstod under koordinering av poster:" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "UVENTET FEIL")
            CoordinateOpenItems = False
            Exit Function

        End Try
        ' On the normal path bReturnValue has only ever been set to True, so completing both
        ' passes returns True whatever was found.
        If Not oDal Is Nothing Then
            oDal.Close()
            oDal = Nothing
        End If
        CoordinateOpenItems = bReturnValue

    End Function

    ''' <summary>
    ''' The two mode handlers split on Mode = 1: invoice mode shifts only from 1, and payment mode
    ''' only from any other value. A click on the mode already in use does nothing.
    ''' </summary>
    Public Sub mnuInvoiceMode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuInvoiceMode.Click

        If Mode = 1 Then
            ShiftMode()
        End If

    End Sub
    Public Sub mnuPaymentMode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPaymentMode.Click

        If Mode <> 1 Then
            ShiftMode()
        End If

    End Sub

    Private Sub mnuPrintDetailsPerDay_Click()
        Call PrintDetailsPerDay()
    End Sub

    Private Sub mnuPrintUnMatched_Click() Handles mnuPrintUnmatched.Click
        ' "All" is the selector passed to PrintUnMatched.
        Call PrintUnMatched("All")
    End Sub

    Private Sub mnuPrintSpecial_Click()
        Call PrintSpecial()
    End Sub

    Public Sub mnuPrintThisItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPrintThisItem.Click
        frmPrint(Me)

    End Sub

    Public Sub mnuSetupManual_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSetupManual.Click
        Support.ShowForm(frmMATCH_ManualSetup, 1, Me)
    End Sub

    Public Sub mnuSendeMail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSendeMail.Click

        ' Captures the whole form as an image and saves it as tmp.jpg in the startup folder,
        ' overwriting the file on each click. The bitmap is disposed once the file is written, and
        ' only then is the e-mail dialog shown.
        Dim b As New Bitmap(Width, Height, Imaging.PixelFormat.Format32bppArgb)
        DrawToBitmap(b, New Rectangle(Point.Empty, b.Size))
        b.Save(Application.StartupPath & "\tmp.jpg", Imaging.ImageFormat.Jpeg)
        b.Dispose()

        With frmMATCH_ManualeMail
            ' DirectCast throws if VB_Profile is not a valdeNia.Profile. The dialog is then opened
            ' modally with the current client's name.
            .SetProfile(DirectCast(oBabelFiles.VB_Profile, valdeNia.Profile))
            .setClientName(oClient.Name)
            .ShowDialog()
        End With
    End Sub

    Public Sub mnuUndoLast_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuUndoLast.Click
        Call UndoMatching()
    End Sub

    ''' <summary>
    ''' Two paths. If the active payment is matched, the whole match is undone; otherwise the amount
    ''' marks in the notification text are cleared, the matched grid is rebuilt and the ERP grid's
    ''' ticks are removed. Both paths count invoices, call MATCH_Undo, optionally log the undo,
    ''' save, and then adjust lNoOfMatched and lTotalNoOfPayments.
    ''' </summary>
    Private Sub UndoMatching()
        ' Recheck if active payment is matched!
        Dim oInvoice As valdeNia.Invoice
        Dim i As Integer
        Dim lLengde As Long
        Dim lStrengLengde As Long
        Dim iAnswer As Short
        Dim lRowCounter As Integer
        Dim bDeselectedSomeInvoices As Boolean
        Dim bTemp As Boolean
        Dim sTmp As String
        Dim iOldNoOfInvoices As Integer
        Dim iNewNoOfInvoices As Integer
        Dim lOldNoOfMatchedInvoices As Integer

        If bActivePaymentIsMatched Then
            ' ask if undo total payment
            iAnswer = MsgBox(LRS(60213, Nothing, Nothing, Nothing), MsgBoxStyle.Question + MsgBoxStyle.YesNo, LRS(60214, Nothing, Nothing, Nothing))
            If iAnswer = 6 Then
                ' Always True on this path, so a successful undo here always appends a log line to
                ' MATCH_HowMatched.
                bDeselectedSomeInvoices = True
                ' mark that payment is not matched
                bActivePaymentIsMatched = False
                ' The payment and the flag are marked not matched before MATCH_Undo runs, and they
                ' stay that way even if the undo then fails.
                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched

                ' Deselect all matched
                lOldNoOfMatchedInvoices = 0
                iOldNoOfInvoices = 0
                iNewNoOfInvoices = 0
                ' The counts are taken before MATCH_Undo. Invoices with MATCH_Original count as
                ' new; the rest count as old, and the matched old ones are counted separately. For
                ' example, 2 originals and 3 others (2 of them matched) lower lNoOfMatched by 2
                ' and change lTotalNoOfPayments by -3 + 2 = -1.
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Original Then
                        iNewNoOfInvoices = iNewNoOfInvoices + 1
                    Else
                        iOldNoOfInvoices = iOldNoOfInvoices + 1
                        If oInvoice.MATCH_Matched Then
                            lOldNoOfMatchedInvoices = lOldNoOfMatchedInvoices + 1
                        End If
                    End If
                Next oInvoice

                ' If MATCH_Undo fails, only message 60171 is shown. Nothing is saved and the
                ' counters are left alone.
                If oPayment.MATCH_Undo = False Then
                    MsgBox(LRS(60171, Nothing, Nothing, Nothing), MsgBoxStyle.Information) 'Could not undo matching
                Else
                    ' Enable undo buttons
                    ToolbarMatchManual.Items(6).Enabled = True
                    ' 03.07.2018 - Also enable "undo"-menu item
                    MnuMatch.Enabled = True

                    If bDeselectedSomeInvoices Then
                        ' Message 60216 is filled with the Windows Username environment variable.
                        ' It becomes the first line of MATCH_HowMatched, or a new line below the
                        ' existing text.
                        sTmp = oPayment.MATCH_HowMatched
                        If EmptyString(sTmp) Then
                            oPayment.MATCH_HowMatched = LRS(60216, Environ("Username"), Nothing, Nothing)
                        Else
                            oPayment.MATCH_HowMatched = oPayment.MATCH_HowMatched & vbCrLf & LRS(60216, Environ("Username"), Nothing, Nothing)
                        End If

                    End If

                    ' The archive is updated only after the payment is saved, and only for
                    ' RALNEBEX. CommitCopiedDataToArchiveDB runs even when the copy returned
                    ' False, and the failure is only shown, not thrown.
                    If oBabelFiles.MATCH_SavePayment Then
                        If sSpecial = "RALNEBEX" Then
                            'We will use the Archive
                            ' changed - 10.05.2018 - do not exit on error, but give feedback!

                            If bUseArchive Then
                                bTemp = False
                                bTemp = oArchive.CopyDataToArchiveDB(oBabelFiles, False, False, False, "")
                                oArchive.CommitCopiedDataToArchiveDB(False)
                                If Not bTemp Then
                                    MsgBox("En feil oppstod under oppdatering av arkivdatabasen. Riktig status på betaling ble ikke oppdatert.", MsgBoxStyle.Exclamation, "Feil i arkivdatabase.")
                                End If
                            End If
                        End If

                        ' The counters change only after the save succeeds, using the counts taken
                        ' before the undo.
                        lNoOfMatched = lNoOfMatched - lOldNoOfMatchedInvoices
                        lTotalNoOfPayments = lTotalNoOfPayments - iOldNoOfInvoices + iNewNoOfInvoices
                        UpdateProgress()
                        ShowProgressInHeading()
                    Else
                        ' If the save fails, its error text goes to lblError and the counters stay
                        ' as they were.
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                    End If
                End If
                ShowProgressInHeading()
                EnableDisableMovementButtons()
            End If ' iAnswer
        Else
            'Undo part of payment
            iAnswer = MsgBox(LRS(60275, Nothing, Nothing, Nothing), MsgBoxStyle.Question + MsgBoxStyle.YesNo, LRS(60214, Nothing, Nothing, Nothing))
            If iAnswer = 6 Then
                'Yes, remove amount mark on the invoices

                If lColMatchedInvoice > 0 Then
                    ' Walks every row except the last and skips rows whose first cell is GL or
                    ' TOT. For each matched-invoice value, it finds that text in txtNotification
                    ' and recolours it black.
                    For lRowCounter = 0 To gridMatched.RowCount - 2
                        If gridMatched.Rows(lRowCounter).Cells(0).Value <> "GL" And gridMatched.Rows(lRowCounter).Cells(0).Value <> "TOT" Then
                            If Len(gridMatched.Rows(lRowCounter).Cells(lColMatchedInvoice).Value) > 0 Then
                                sTmp = txtNotification.Text
                                ' FindSelStartAndLength returns a 1-based position (0 when the
                                ' text is not found) and passes the match length back through
                                ' lStrengLengde; hence the -1 when setting SelectionStart.
                                lLengde = FindSelStartAndLength(sTmp, Trim(CStr(gridMatched.Rows(lRowCounter).Cells(lColMatchedInvoice).Value)), lStrengLengde, False)              '    matchedlist/table
                                If lLengde > 0 Then
                                    txtNotification.SelectionStart = lLengde - 1
                                    txtNotification.SelectionLength = lStrengLengde
                                    txtNotification.SelectionColor = System.Drawing.Color.Black
                                End If
                            End If
                        End If
                    Next
                    ' Moves the caret back to the start after the recolouring selections.
                    txtNotification.SelectionStart = 0
                End If
                ' The matched grid is emptied and then rebuilt by SprMatchedConstruct.
                gridMatched.Rows.Clear()
                '07.07.2015 - Changed from oERPGrid.Rows.Add(row) to using function SprMatchedConstruct (Old obsolete SprMatchedRowData)
                Call SprMatchedConstruct()

                With gridERP
                    ' Clears the tick in column 0 of every ERP grid row.
                    For i = 0 To .RowCount - 1
                        If .Rows(i).Cells(0).Value = True Then
                            .Rows(i).Cells(0).Value = False
                        End If
                    Next
                End With
                ' A log line is appended below only if bActivePaymentIsMatched is True at this
                ' point.
                bDeselectedSomeInvoices = False
                If bActivePaymentIsMatched Then
                    bDeselectedSomeInvoices = True
                    ' mark that payment is not matched
                    bActivePaymentIsMatched = False
                End If
                ' mark that payment is not matched
                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched

                ' Deselect all matched
                lOldNoOfMatchedInvoices = 0
                iOldNoOfInvoices = 0
                iNewNoOfInvoices = 0
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Original Then
                        iNewNoOfInvoices = iNewNoOfInvoices + 1
                    Else
                        iOldNoOfInvoices = iOldNoOfInvoices + 1
                        If oInvoice.MATCH_Matched Then
                            lOldNoOfMatchedInvoices = lOldNoOfMatchedInvoices + 1
                        End If
                    End If
                Next oInvoice

                If oPayment.MATCH_Undo = False Then
                    MsgBox(LRS(60171, Nothing, Nothing, Nothing), MsgBoxStyle.Information) 'Could not undo matching
                Else
                    ' Enable undo buttons
                    ToolbarMatchManual.Items(6).Enabled = True
                    ' 03.07.2018 - Also enable "undo"-menu item
                    MnuMatch.Enabled = True

                    If bDeselectedSomeInvoices Then
                        sTmp = oPayment.MATCH_HowMatched
                        If EmptyString(sTmp) Then
                            oPayment.MATCH_HowMatched = LRS(60216, Environ("Username"), Nothing, Nothing)
                        Else
                            oPayment.MATCH_HowMatched = oPayment.MATCH_HowMatched & vbCrLf & LRS(60216, Environ("Username"), Nothing, Nothing)
                        End If

                    End If

                    ' Unlike the full undo, this path does no archive copy after saving. It
                    ' updates the counters and progress only when the save succeeds.
                    If oBabelFiles.MATCH_SavePayment Then
                        lNoOfMatched = lNoOfMatched - lOldNoOfMatchedInvoices
                        lTotalNoOfPayments = lTotalNoOfPayments - iOldNoOfInvoices + iNewNoOfInvoices
                        UpdateProgress()
                    Else
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                    End If
                End If
                ShowProgressInHeading()
                EnableDisableMovementButtons()
            End If ' iAnswer
        End If ' bPaymentIsMatched
    End Sub

    ''' <summary>
    ''' Fills the free-search toolbar text from the notification box. EVDAREL RTV payments map the
    ''' caret position to an invoice free-text line and search straight away; otherwise Shift takes
    ''' the word at the caret, and a plain double-click takes the selected text.
    ''' </summary>
    Private Sub txtNotification_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtNotification.DoubleClick
        Dim lStartPos As Long
        Dim iLengde As Short
        Dim sTmp As String
        Dim sMarked As String = String.Empty
        Dim i As Integer

        ' The EVDAREL RTV layout is read as two header lines followed by lines about 42 characters
        ' wide. iLengde ends just after the second line feed.
        If sSpecial = "EVDAREL" And oPayment.ExtraD1 = "RTV" Then
            'Find an invoice
            iLengde = 0
            If InStr(1, txtNotification.Text, vbLf, CompareMethod.Text) > 0 Then
                iLengde = InStr(1, txtNotification.Text, vbLf, CompareMethod.Text)
                If InStr(iLengde + 1, txtNotification.Text, vbLf, CompareMethod.Text) > 0 Then
                    iLengde = InStr(iLengde + 1, txtNotification.Text, vbLf, CompareMethod.Text)
                End If
            End If
            If iLengde > 0 Then
                ' 14 lines with freetext first invoice, 3 without and every line is about 42 characters wide
                lStartPos = txtNotification.SelectionStart - iLengde
                If lStartPos > 0 Then
                    lStartPos = (Int(lStartPos / 42) + 3)
                    ' The line is used only if the first invoice has that many free texts.
                    If oPayment.Invoices(1).Freetexts.Count >= lStartPos Then
                        ToolbarMatchManual.Items(BtntxtFreeSeek).Text = Strings.Left(oPayment.Invoices(1).Freetexts.Item(lStartPos).Text, 11)
                        ' Takes the text after the last colon (the whole text if it has none) and
                        ' appends "00" before the search. For example, "Beløp: 125" gives "
                        ' 12500".
                        sTmp = Mid(oPayment.Invoices(1).Freetexts.Item(lStartPos).Text, InStrRev(oPayment.Invoices(1).Freetexts.Item(lStartPos).Text, ":", -1, CompareMethod.Text) + 1) & "00"
                        Call FreeSearch(1, sTmp, "")
                    End If
                End If
            End If
        Else
            ' From the caret, reads at most 51 characters or up to the end of the text. For
            ' example, with a length of 20 and the caret at 15, iLengde is 4 and 5 characters are
            ' read.
            If My.Computer.Keyboard.ShiftKeyDown Then
                lStartPos = txtNotification.SelectionStart
                If txtNotification.Text.Length - lStartPos <= 50 Then
                    iLengde = txtNotification.Text.Length - lStartPos - 1
                Else
                    iLengde = 50
                End If
                For i = 0 To iLengde
                    ' don't send Space, comma, period and colon in searchstring
                    sTmp = txtNotification.Text.Substring(lStartPos + i, 1)
                    ' Stops at the first space, period, colon or comma. Line feeds are left out of
                    ' the search text but still counted in the selection.
                    If sTmp = " " Or sTmp = "." Or sTmp = ":" Or sTmp = "," Then
                        Exit For
                    ElseIf sTmp = vbLf Then
                    Else
                        sMarked = sMarked & sTmp
                    End If
                Next i
                ' After an early exit, i is the index of the separator, so the selection covers
                ' exactly the characters read before it. If the loop runs to the end, i is iLengde
                ' + 1.
                txtNotification.SelectionLength = i
                ToolbarMatchManual.Items(BtntxtFreeSeek).Text = sMarked
            Else
                ' Without Shift, the trimmed current selection becomes the search text.
                ToolbarMatchManual.Items(BtntxtFreeSeek).Text = Trim(txtNotification.SelectedText)
            End If
        End If

    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click

        ' Uses the same ExitManual(True, False) call that CoordinateOpenItems makes when LoadSQLs
        ' fails.
        Call ExitManual(True, False)

    End Sub
#End Region

End Class

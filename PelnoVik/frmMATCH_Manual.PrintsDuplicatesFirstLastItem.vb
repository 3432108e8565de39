' Holds the manual matching form's routines for printing reports, marking rows that appear in both
' grids, and jumping to the first or last payment. The print routines remember the file, batch and
' payment index of the loaded payment and reload all data with indices 0,0,0. They flag the
' payments to include through ToSpecialReport, run a BabelReport preview, then reload at the
' remembered indices and call ShowData(True). The two duplicate routines compare gridERP and
' gridMatched on a key column and, optionally, the external client number; they tick column 0 of
' the ERP row and write "0" into column 0 of the matched row. FirstItem and LastItem do nothing
' when CheckIfChangesAreDoneInSPRMatched returns True. In Mode 1 they unlock the current payment,
' jump, and accept the target only if it is unlocked and, when ERP SQL exists, still open in ERP;
' otherwise they hand off to NextItem or PreviousItem.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles
Imports System.Text.RegularExpressions

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ' XNET 22.07.2013 - 	Print unmatched payments to new paper
    Private Sub PrintUnMatched(ByVal sTypeOfPayments As String)
        Dim oBabelReport As valdeNia.BabelReport
        Dim oReport As valdeNia.Report
        Dim lFile_Index As Long, lBatch_Index As Long, lPayment_Index As Long, lInvoice_Index As Long
        Dim oInvoice As valdeNia.Invoice

        ' The first file, batch and payment in oBabelFiles are the ones loaded before printing;
        ' their indices are kept because the full retrieval below replaces that content, and the
        ' reload at the end uses them to return there.
        lFile_Index = oBabelFiles.Item(1).Index
        lBatch_Index = oBabelFiles.Item(1).Batches(1).Index
        lPayment_Index = oBabelFiles.Item(1).Batches(1).Payments(1).Index

        ' Retrieve all Files, Batches, Payments and Invoices
        If oBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, 0, 0, 0) Then
            ' After the full retrieval, each payment has MATCH_Undo called and its status set to
            ' NotMatched, whatever sTypeOfPayments is; the flagging below runs only afterwards.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.MATCH_Undo()
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched
                    Next oPayment
                Next oBatch
            Next oBabelFile

            'Set the Printflag on Payments to be printed
            If sTypeOfPayments = "Deleted" Then
                ' Only for "Deleted": a payment with StatusCode "-1" and each of its invoices get
                ' ToSpecialReport True, and every other payment gets False; for any other value no
                ' flag is touched here.
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.StatusCode = "-1" Then
                                oPayment.ToSpecialReport = True
                                ' also set ToSpecialReport on invoices:
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.ToSpecialReport = True
                                Next oInvoice
                            Else
                                oPayment.ToSpecialReport = False
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            End If

            ' Report 503 is shown as a preview only: no printing, no printer prompt, no email and
            ' no export file.
            oBabelReport = New valdeNia.BabelReport
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            oBabelReport.ReportNumber = 503
            oBabelReport.Preview = True
            oBabelReport.ToPrint = False
            oBabelReport.AskForPrinter = False
            oBabelReport.ToEmail = False
            oBabelReport.ExportType = ""
            oBabelReport.ExportFilename = ""
            oBabelReport.BreakLevel = 4
            oBabelReport.PrinterName = ""
            oBabelReport.UseLongDate = False
            If sTypeOfPayments = "Deleted" Then
                ' ReportOnSelectedItems is set only for "Deleted", pairing with the
                ' ToSpecialReport flags set above; otherwise it keeps whatever BabelReport starts
                ' with.
                oBabelReport.ReportOnSelectedItems = True
            End If
            oBabelReport.BabelFiles = oBabelFiles
            oBabelReport.Special = ""

            oBabelReport.RunReport()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            oBabelReport = Nothing
        Else
            ' Err.Raise throws here, so on this path the reload at the saved indices below does
            ' not run and the error goes to the caller.
            Err.Raise(1, "PrintUnmatched", "An unexpected error has occured, Contact Your dealer!")
        End If
        ' reset Pointer
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' retrieve data after 'Delete  '990331
        If Not oBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, lFile_Index, lBatch_Index, lPayment_Index) Then
            ' Reloading at the saved indices brings the form back to the payment it had before
            ' printing, which ShowData(True) then displays.
            Err.Raise(1, "PrintUnmatched", "An unexpected error has occured, Contact Your dealer!")
        End If

        ' Show the data
        ShowData(True)

    End Sub
    ''' <summary>
    ''' For RALNEBEX only, prints a report of payments whose I_Account starts with "FI", then
    ''' returns to the payment shown before.
    ''' </summary>
    Private Sub PrintSpecial()
        Dim oBabelReport As valdeNia.BabelReport
        Dim oReport As valdeNia.Report
        Dim lFile_Index As Long, lBatch_Index As Long, lPayment_Index As Long, lInvoice_Index As Long
        Dim oInvoice As valdeNia.Invoice
        Dim lCounter As Long
        Dim bReturnvalue As Boolean
        Dim bFinnish As Boolean

        ' bFinnish records whether at least one payment was flagged; with none, no report is built
        ' and the user only gets a message that no report is made.
        bFinnish = False

        ' Saved so the closing reload can return to the payment loaded before the report.
        lFile_Index = oBabelFiles.Item(1).Index
        lBatch_Index = oBabelFiles.Item(1).Batches(1).Index
        lPayment_Index = oBabelFiles.Item(1).Batches(1).Payments(1).Index

        ' Retrieve all Files, Batches, Payments and Invoices
        If oBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, 0, 0, 0) Then
            ' For any other sSpecial value nothing is flagged or printed; the routine just does
            ' the full retrieval and the reload.
            If sSpecial = "RALNEBEX" Then

                'Set the Printflag on Payments to be printed
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' VB.Left takes at most the first two characters, so an account
                            ' shorter than two characters can never equal "FI"; "FIxx" is flagged,
                            ' "XFI" is not.
                            If VB.Left(oPayment.I_Account, 2) = "FI" Then
                                oPayment.ToSpecialReport = True
                                bFinnish = True
                                ' also set ToSpecialReport on invoices:
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.ToSpecialReport = True
                                Next oInvoice
                            Else
                                oPayment.ToSpecialReport = False
                            End If 'If oPayment.I_Account = "FI" Then
                        Next oPayment
                    Next oBatch
                Next oBabelFile

                If bFinnish = False Then
                    MsgBox("Finner ingen finske betalinger, det blir derfor ikke laget noen rapport.")
                Else

                    ' Report 3 is previewed with its own heading, owned by this form, and limited
                    ' by ReportOnSelectedItems to the payments flagged above.
                    oBabelReport = New valdeNia.BabelReport
                    oBabelReport.ReportNumber = 3
                    oBabelReport.Heading = "Finske betalinger"
                    oBabelReport.ToPrint = False
                    oBabelReport.AskForPrinter = False
                    oBabelReport.ToEmail = False
                    oBabelReport.Preview = True
                    oBabelReport.BreakLevel = 4
                    oBabelReport.PrinterName = ""
                    oBabelReport.UseLongDate = False
                    oBabelReport.OwnerForm = Me
                    oBabelReport.ReportOnSelectedItems = True
                    oBabelReport.BabelFiles = oBabelFiles

                    oBabelReport.RunReport()

                    oBabelReport = Nothing
                    oReport = Nothing

                End If
            End If
        Else
            ' As in PrintUnMatched, the raise skips the reload below.
            Err.Raise(1, "PrintSpecial", "An unexpected error has occured, Contact Your dealer!")
        End If

        ' retrieve data after 'Delete  '990331
        If Not oBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, lFile_Index, lBatch_Index, lPayment_Index) Then
            Err.Raise(1, "PrintUnmatched", "An unexpected error has occured, Contact Your dealer!")
        End If

        ' Show the data
        ShowData(True)

    End Sub

    ''' <summary>
    ''' Returns True only when sValue is not "True" and Val reads it as zero; anything Val reads as
    ''' non-zero returns False.
    ''' </summary>
    Private Function Hiderow(ByRef sValue As String) As Boolean
        Dim bReturnValue As Boolean
        bReturnValue = False
        If sValue = "True" Then
            bReturnValue = False
        ElseIf Val(sValue) = 0 Then
            ' Val reads leading digits only, so "", "0" and "abc" all give 0 and return True,
            ' while "5" and "12abc" give non-zero and return False.
            bReturnValue = True
        End If
        Hiderow = bReturnValue
    End Function
    ''' <summary>
    ''' When bDeleteUniqueID is True, every gridMatched row in the scanned range whose column 0
    ''' holds a number is first reset to "0", before any marking.
    ''' </summary>
    Private Sub DuplicatesInsprMatched(Optional ByRef bDeleteUniqueID As Boolean = False)

        ' routine to set Checkbox = True if the invoiceNo exists both in grid and in Gridmatched
        Dim iRowMatched As Integer, iRowERP As Integer
        Dim MatchedErpRow As Integer
        Dim sInvoiceNo As String
        Dim sExternalClientNo As String
        Dim bExternalClientNoExist As Boolean
        Dim bSame As Boolean
        Dim lColMatchedKey As Integer, lColInvoice As Integer

        Try
            ' GALRATOR compares on the MatchID columns of both grids; everyone else compares on
            ' the invoice number columns.
            If sSpecial = "GALRATOR" Then
                lColMatchedKey = lColMatchedMatchID
                lColInvoice = lCol_MatchID
            Else
                lColMatchedKey = lColMatchedInvoice
                lColInvoice = lCol_InvoiceNo
            End If

            ' The external client number is compared only when the matched grid shows that column
            ' and gridERP has a column index above 0; otherwise the key alone decides.
            bExternalClientNoExist = False
            If bColMatchedExternalClientNoVisible Then
                If lCol_ExternalClientNo > 0 Then
                    bExternalClientNoExist = True
                End If
            End If

            If bDeleteUniqueID Then
                ' Rows 1 to RowCount-3 are scanned, leaving out row 0 and the last two rows; with
                ' RowCount 6 only rows 1, 2 and 3 are visited. The same range is used in both
                ' duplicate routines.
                For iRowMatched = 1 To gridMatched.RowCount - 3
                    If IsNumeric(Me.gridMatched.Rows(iRowMatched).Cells(0).Value) Then
                        gridMatched.Rows(iRowMatched).Cells(0).Value = "0"
                    End If
                Next
            End If

            With gridERP
                For iRowERP = 0 To .RowCount - 1
                    ' for each row in gridERP
                    ' -------------------------
                    sInvoiceNo = gridERP.Rows(iRowERP).Cells(lColInvoice).Value
                    ' sExternalClientNo is only read, and only compared, when the client-number
                    ' check is on.
                    If bExternalClientNoExist Then
                        sExternalClientNo = gridERP.Rows(iRowERP).Cells(lCol_ExternalClientNo).Value
                    End If
                    ' bSame is reset per ERP row, and the inner loop stops at the first hit, so at
                    ' most one gridMatched row is marked for each ERP row.
                    bSame = False

                    ' goes thru all rows in gridMatched, to find a match
                    With gridMatched
                        For iRowMatched = 1 To .RowCount - 3
                            ' An empty key on the ERP row never matches, so blank invoice numbers
                            ' or MatchIDs mark nothing.
                            If .Rows(iRowMatched).Cells(lColMatchedKey).Value = sInvoiceNo And Not EmptyString(sInvoiceNo) Then
                                ' if matchedErpNo is filled in: first check against MatchedErpNo

                                If bExternalClientNoExist Then
                                    If .Rows(iRowMatched).Cells(lColMatchedExternalClientNo).Value = sExternalClientNo Then
                                        bSame = True
                                    End If
                                Else
                                    bSame = True
                                End If
                                ' OverrulesTest
                                If bThisIsRenlabex Then
                                    ' With bThisIsRenlabex set, bSame can never become True, so no
                                    ' rows are marked; only the optional reset of column 0 above
                                    ' still happens.
                                    bSame = False
                                End If
                            End If

                            If bSame Then
                                ' Column 0 of gridERP takes a Boolean (its check box), while
                                ' column 0 of gridMatched takes the string "0".
                                gridERP.Rows(iRowERP).Cells(0).Value = True
                                gridMatched.Rows(iRowMatched).Cells(0).Value = "0"
                                Exit For
                            End If
                        Next iRowMatched
                    End With
                Next iRowERP
            End With
        Catch ex As Exception
            ' Answering Yes runs End, which stops the whole application at once; No leaves the
            ' marks made before the error in place.
            If MsgBox("Error in DuplicateInsprMatched" & Err.Description, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                End
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Same marking as DuplicatesInsprMatched, but driven from each gridMatched row towards
    ''' gridERP, and without the Renlabex override.
    ''' </summary>
    Private Sub DuplicatesInsprERP()

        ' routine to set Checkbox = True if the invoiceNo exists both in grid and in Gridmatched
        Dim iRowMatched As Integer, iRowERP As Integer
        Dim sInvoiceNo As String
        Dim sExternalClientNo As String
        Dim bExternalClientNoExist As Boolean
        Dim lColMatchedKey As Integer, lColInvoice As Integer
        Dim bSame As Boolean

        ' Same key choice as in DuplicatesInsprMatched: MatchID columns for GALRATOR, invoice
        ' number columns for everyone else.
        If sSpecial = "GALRATOR" Then
            lColMatchedKey = lColMatchedMatchID
            lColInvoice = lCol_MatchID
        Else
            lColMatchedKey = lColMatchedInvoice
            lColInvoice = lCol_InvoiceNo
        End If

        bExternalClientNoExist = False
        If bColMatchedExternalClientNoVisible Then
            If lCol_ExternalClientNo > 0 Then
                bExternalClientNoExist = True
            End If
        End If


        ' Nothing is marked when there is no invoice number column, even for GALRATOR, where the
        ' comparison itself uses the MatchID column.
        If lCol_InvoiceNo > 0 Then
            ' setting the invoiceNo column
            ' ----------------------------

            With gridMatched
                For iRowMatched = 1 To .RowCount - 3
                    ' for each row in gridMatched
                    '----------------------------
                    sInvoiceNo = .Rows(iRowMatched).Cells(lColMatchedKey).Value

                    ' Rows of gridMatched with an empty key are skipped, so the ERP comparison
                    ' below always has a non-empty value to match.
                    If Not EmptyString(sInvoiceNo) Then

                        If bExternalClientNoExist Then
                            sExternalClientNo = .Rows(iRowMatched).Cells(lColMatchedExternalClientNo).Value
                            ' An empty client number on a gridMatched row switches the
                            ' client-number comparison off by clearing bExternalClientNoExist.
                            If EmptyString(sExternalClientNo) Then
                                bExternalClientNoExist = False
                            End If
                        End If

                        ' Reset per gridMatched row; the ERP scan stops at the first hit, so each
                        ' matched row ticks at most one ERP row.
                        bSame = False

                        ' goes thru all rows in gridERP, to find a match
                        With gridERP
                            For iRowERP = 0 To .RowCount - 1
                                If .Rows(iRowERP).Cells(lColInvoice).Value = sInvoiceNo Then
                                    If bExternalClientNoExist Then
                                        If .Rows(iRowERP).Cells(lCol_ExternalClientNo).Value = sExternalClientNo Then
                                            bSame = True
                                        End If
                                    Else
                                        bSame = True
                                    End If
                                End If
                                If bSame Then
                                    gridERP.Rows(iRowERP).Cells(0).Value = True
                                    gridMatched.Rows(iRowMatched).Cells(0).Value = "0"
                                    Exit For
                                End If
                            Next iRowERP
                        End With

                    End If

                Next iRowMatched
            End With
        End If

    End Sub
    ''' <summary>
    ''' Moves to the first payment, or to the first invoice when Mode is not 1, then refreshes the
    ''' movement buttons and the focus.
    ''' </summary>
    Private Sub FirstItem()
        Dim bReturnValue As Boolean
        Dim bChangesProlem As Boolean

        Dim iFile_ID As Double, iBatch_ID As Double, iPayment_ID As Double, iInvoice_ID As Double
        Dim iFile_IDLast As Double, iBatch_IDLast As Double, iPayment_IDLast As Double, iInvoice_IDLast As Double
        Dim bQuitSub As Boolean

        ' bChangesProlem starts True and allows the move; if CheckIfChangesAreDoneInSPRMatched
        ' returns True it becomes False and no navigation happens, though the menu and movement
        ' buttons are still refreshed.
        bChangesProlem = True

        ' 03.06.2011. Test overall if any changes before proceeding
        iFile_ID = oBabelFiles.Item(1).Index
        iBatch_ID = oBabelFiles.Item(1).Batches(1).Index
        iPayment_ID = oBabelFiles.Item(1).Batches(1).Payments(1).Index

        If CheckIfChangesAreDoneInSPRMatched() Then
            bChangesProlem = False
            bQuitSub = False
        End If

        MnuMatch.Enabled = True


        If bChangesProlem Then

            ' 18.04.2012
            ' An issue with wrong setting of "FlagingChangesAllowed" = True caused problems
            bLastPaymentReachedAndMatched = False


            ' 040331
            If Mode = 1 Then

                ' If opened from allocation, update bbtempmatch if changes are done from manual
                ' to avoid messages/problems in auto matching
                '--------------------------------------------
                iFile_ID = oBabelFiles.Item(1).Index
                iBatch_ID = oBabelFiles.Item(1).Batches(1).Index
                iPayment_ID = oBabelFiles.Item(1).Batches(1).Payments(1).Index
                ' The current payment is unlocked before the jump, using its indices read just
                ' above.
                Call UnlockPayment(iFile_ID, iBatch_ID, iPayment_ID, False)
                '--------------------------------------------

                Do While Not bQuitSub

                    ' Every path through this loop body either leaves bQuitSub True or exits the
                    ' loop, so the body runs once; any further skipping past locked or closed
                    ' payments happens inside NextItem.
                    If oBabelFiles.MATCH_FirstPayment(False, True, False) Then

                        ' Both counters restart at 1, so the new payment is shown from its first
                        ' invoice.
                        lDisplayInvoiceCounter = 1
                        lRealInvoiceCounter = 1

                        ' 11.04.2012
                        iFile_ID = oBabelFiles.Item(1).Index
                        iBatch_ID = oBabelFiles.Item(1).Batches(1).Index
                        iPayment_ID = oBabelFiles.Item(1).Batches(1).Payments(1).Index
                        bQuitSub = False
                        ' The jumped-to payment is only a candidate when IsPaymentLocked returns
                        ' False for it.
                        If Not IsPaymentLocked(iFile_ID, iBatch_ID, iPayment_ID, bManMatchFromERP) Then
                            bQuitSub = True
                        End If

                        If bQuitSub Then
                            ' this last invoice never checked, and never set to "OK" -> check here
                            If bERPSQLExist Then
                                ' LoadSQLs is loaded for the payment's I_Account before the ERP
                                ' check that uses sCheckERPSQL; a failure calls ExitManual(True,
                                ' False).
                                If Not LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account) Then
                                    ExitManual(True, False)
                                End If
                                ' Check if Ok with openERPSql
                                If CheckIfPaymentIsOpenInERP(oBabelFiles.Item(1).Batches(1).Payments(1), oClient, sCheckERPSQL, bCheckIfPaymentIsOpenInERP, True, Nothing, 0) Then
                                    ' The payment is still open in ERP, so it is accepted and
                                    ' displayed.
                                    bQuitSub = True
                                Else
                                    ' unlock next payment
                                    ' We must flag ALL payments in Bb_TempMatch -> so even locked payments
                                    ' can be unlocked
                                    iFile_ID = oBabelFiles.Item(1).Index
                                    iBatch_ID = oBabelFiles.Item(1).Batches(1).Index
                                    iPayment_ID = oBabelFiles.Item(1).Batches(1).Payments(1).Index
                                    ' A payment that is no longer open in ERP is unlocked again
                                    ' and bQuitSub stays False, so control passes to NextItem.
                                    Call UnlockPayment(iFile_ID, iBatch_ID, iPayment_ID, False)
                                    bQuitSub = False

                                End If
                            Else
                                ' Without ERP SQL there is no open-in-ERP check; the payment is
                                ' accepted once its SQLs are loaded.
                                If Not LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account) Then
                                    ExitManual(True, False)
                                End If
                            End If

                            If bQuitSub Then
                                ShowData(True)
                            End If

                        End If

                        ' 11.04.2012
                        If Not bQuitSub Then
                            ' NextItem(False)'s result becomes bQuitSub; when it is False the loop
                            ' is left straight away, and when it is True the loop condition ends
                            ' it.
                            bQuitSub = NextItem(False)
                            If Not bQuitSub Then
                                Exit Do
                            End If
                        End If
                    Else
                        ' When MATCH_FirstPayment fails, its error text is shown in the label and
                        ' a message box, controls are deactivated and the loop ends.
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                        DeActivate_Activate_Controls(False)
                        bQuitSub = True
                        Beep()
                        MsgBox(oBabelFiles.MATCH_ErrorText, MsgBoxStyle.Exclamation)
                        ' At this point the indices still hold the payment read before
                        ' UnlockPayment, so the reload returns to the payment shown before the
                        ' jump; a failed reload raises.
                        bReturnValue = oBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, iFile_ID, iBatch_ID, iPayment_ID)

                        If Not bReturnValue Then
                            Err.Raise(1, "NextItem", "An unexpected error has occured, Contact Your dealer!")
                        End If
                    End If

                Loop
            Else
                ' 040331
                FirstInvoice()
                ' Outside Mode 1 the move is within the loaded payment: go to its first invoice
                ' and show it with ShowData(False).
                ShowData(False)
            End If
        End If 'if bChangesProlem = TRUE Then

        ' Allow movement, if not at end of file:
        ' --------------------------------------
        EnableDisableMovementButtons()
        ' Focus goes to the invoice seek box when the form is loaded and that box is enabled and
        ' visible, or to gridMatched instead when there is no ERP connection.
        If bLoaded = True And ToolbarMatchManual.Items(BtntxtInvoiceSeek).Enabled = True And ToolbarMatchManual.Items(BtntxtInvoiceSeek).Visible = True Then
            If bNoERPConnection Then
                SetFocusInsprMatched()
            Else
                ToolbarMatchManual.Items(BtntxtInvoiceSeek).Select()
            End If
        Else
            ToolbarMatchManual.Items(BtntxtInvoiceSeek).Text = ToolbarMatchManual.Items(BtntxtInvoiceSeek).Text
        End If

    End Sub

    ''' <summary>
    ''' Mirror of FirstItem towards the last payment, using MATCH_LastPayment, PreviousItem and
    ''' LastInvoice.
    ''' </summary>
    Private Sub LastItem()
        Dim bReturnValue As Boolean
        Dim bChangesProlem As Boolean

        Dim iFile_ID As Double, iBatch_ID As Double, iPayment_ID As Double, iInvoice_ID As Double
        Dim iFile_IDLast As Double, iBatch_IDLast As Double, iPayment_IDLast As Double, iInvoice_IDLast As Double
        Dim bQuitSub As Boolean

        bChangesProlem = True

        ' 03.06.2011. Test overall if any changes before proceeding
        iFile_ID = oBabelFiles.Item(1).Index
        iBatch_ID = oBabelFiles.Item(1).Batches(1).Index
        iPayment_ID = oBabelFiles.Item(1).Batches(1).Payments(1).Index

        ' Pending changes block the move in the same way as in FirstItem.
        If CheckIfChangesAreDoneInSPRMatched() Then
            bChangesProlem = False
            bQuitSub = False
        End If
        MnuMatch.Enabled = True

        If bChangesProlem Then

            If Mode = 1 Then
                ' 080331
                ' If opened from allocation, update bbtempmatch if changes are done from manual
                ' to avoid messages in AutoMatch
                '--------------------------------------------
                If oBabelFiles.Count > 0 Then
                    ' Unlike FirstItem, the unlock here runs only when oBabelFiles holds at least
                    ' one file.
                    iFile_ID = oBabelFiles.Item(1).Index
                    iBatch_ID = oBabelFiles.Item(1).Batches(1).Index
                    iPayment_ID = oBabelFiles.Item(1).Batches(1).Payments(1).Index
                    Call UnlockPayment(iFile_ID, iBatch_ID, iPayment_ID, False)
                End If
                '--------------------------------------------

                Do While Not bQuitSub

                    ' As in FirstItem, each path through this body ends the loop, so it runs once
                    ' and any further stepping back is done by PreviousItem.
                    If oBabelFiles.MATCH_LastPayment(True, False) Then

                        ' Always start at one
                        lRealInvoiceCounter = 1

                        iFile_ID = oBabelFiles.Item(1).Index
                        iBatch_ID = oBabelFiles.Item(1).Batches(1).Index
                        iPayment_ID = oBabelFiles.Item(1).Batches(1).Payments(1).Index
                        bQuitSub = False
                        ' The last payment is accepted only if IsPaymentLocked returns False for
                        ' it.
                        If Not IsPaymentLocked(iFile_ID, iBatch_ID, iPayment_ID, bManMatchFromERP) Then
                            bQuitSub = True
                        End If

                        If bQuitSub Then
                            ' 03.05.2012
                            ' this last invoice never checked, and never set to "OK" -> check here
                            If bERPSQLExist Then
                                If Not LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account) Then
                                    ExitManual(True, False)
                                End If
                                ' Check if Ok with openERPSql
                                If CheckIfPaymentIsOpenInERP(oBabelFiles.Item(1).Batches(1).Payments(1), oClient, sCheckERPSQL, bCheckIfPaymentIsOpenInERP, True, Nothing, 0) Then
                                    ' Still open in ERP, so the last payment is accepted and
                                    ' displayed.
                                    bQuitSub = True
                                Else
                                    ' unlock next payment
                                    ' We must flag ALL payments in Bb_TempMatch -> so even locked payments
                                    ' can be unlocked
                                    iFile_ID = oBabelFiles.Item(1).Index
                                    iBatch_ID = oBabelFiles.Item(1).Batches(1).Index
                                    iPayment_ID = oBabelFiles.Item(1).Batches(1).Payments(1).Index
                                    ' Not open in ERP any more: unlock it and let PreviousItem
                                    ' step back.
                                    Call UnlockPayment(iFile_ID, iBatch_ID, iPayment_ID, False)
                                    bQuitSub = False

                                End If
                            Else
                                ' Without ERP SQL the payment is accepted once its SQLs are
                                ' loaded.
                                If Not LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account) Then
                                    ExitManual(True, False)
                                End If
                            End If

                            If bQuitSub Then
                                ShowData(True)
                            End If

                        End If

                        ' 10.05.2012
                        If Not bQuitSub Then
                            ' PreviousItem(False)'s result decides the loop exit in the same way
                            ' NextItem does in FirstItem.
                            bQuitSub = PreviousItem(False)
                            If Not bQuitSub Then
                                Exit Do
                            End If
                        End If

                    Else
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                        DeActivate_Activate_Controls(False)
                        bQuitSub = True
                        Beep()
                        MsgBox(oBabelFiles.MATCH_ErrorText, MsgBoxStyle.Exclamation)
                        ' The indices still hold the payment read before UnlockPayment, so a
                        ' failed jump reloads the payment shown before; if that reload fails too,
                        ' an error is raised.
                        bReturnValue = oBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, iFile_ID, iBatch_ID, iPayment_ID)

                        If Not bReturnValue Then
                            Err.Raise(1, "LastItem", "An unexpected error has occured, Contact Your dealer!")
                        End If
                    End If

                Loop
            Else
                ' Outside Mode 1 the move is to the last invoice of the loaded payment.
                LastInvoice()
                ShowData(False)
            End If
        End If

        ' Allow movement, if not at end of file:
        ' --------------------------------------
        EnableDisableMovementButtons()
        If bLoaded = True And ToolbarMatchManual.Items(BtntxtInvoiceSeek).Enabled = True And ToolbarMatchManual.Items(BtntxtInvoiceSeek).Visible = True Then
            If bNoERPConnection Then
                SetFocusInsprMatched()
            Else
                ToolbarMatchManual.Items(BtntxtInvoiceSeek).Select()
            End If
        Else
            ToolbarMatchManual.Items(BtntxtInvoiceSeek).Text = ToolbarMatchManual.Items(BtntxtInvoiceSeek).Text
        End If

    End Sub

End Class

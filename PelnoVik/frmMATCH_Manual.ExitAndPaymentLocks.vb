' Handles leaving the manual matching form and the shared LockedPayments table that keeps users
' from working on the same payment. ExitManual refuses to leave while the matched grid has unsaved
' changes. Otherwise, depending on the user's answer and on how the form was opened, it checks for
' payments locked by other users with FindPaymentsLocked, releases the current user's lock on the
' first payment through UnlockPayment, and closes the data connections before hiding the form.
' ReturnValue exposes the lAction code that ExitManual leaves behind. setMatchedColumns fixes the
' column numbers of the matched grid, and PrepareValidation reads the verification array against
' those numbers, so it must run after them.
Imports System.Runtime.InteropServices
Imports sdf2dic = System.Collections.Generic.SortedDictionary(Of String, String)

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

#Region "Variables Declarations"

    'Column assignements in the matching table in manual_client

    'Role column

    'Browse Error handling

#End Region 'Variables Declarations

#Region "Button definitions"


#End Region ' Button definitions
    ''' <summary>
    ''' Gives the caller the lAction code. ExitManual sets it to 1 when the user confirms leaving
    ''' and no other user holds a lock, and to -1 when clearing the match data fails; otherwise it
    ''' keeps its earlier value.
    ''' </summary>
    Public Function ReturnValue() As Short
        ReturnValue = lAction
    End Function

    ''' <summary>
    ''' Nothing is closed or hidden unless the matched grid is free of unsaved changes. bHideMe
    ''' controls only the final Hide call, and when the run came from the command line the whole
    ''' process ends here.
    ''' </summary>
    Public Sub ExitManual(Optional ByRef bHideMe As Boolean = True, Optional ByRef bCalledFromFormUnload As Boolean = False) ' Formunload inserted pr 30.11.2007

        Dim sMsg As String
        Dim nAnswer As Short
        Dim bGetOutOfHere As Boolean = False

        Dim aListOfLockedPayments(,) As Object
        Dim bAutoOnScreen As Boolean
        Dim bAutoCalledFromForm As Boolean

        Dim bOkToExit As Boolean = False

        ' CheckIfChangesAreDoneInSPRMatched returns True when edits are pending, so bOkToExit is
        ' False then and the whole exit is skipped.
        bOkToExit = Not CheckIfChangesAreDoneInSPRMatched()

        '20.05.2013 - Empty the Archive object
        If oArchive IsNot Nothing Then
            oArchive = Nothing
        End If

        If bOkToExit Then
            bGetOutOfHere = True

            ' The question is asked only in an interactive session. When the form was opened from
            ' the ERP side or bJustGetOutOfHere is set, the outer Else branch unlocks and closes
            ' the connection without asking.
            If Not bManMatchFromERP And Not bJustGetOutOfHere Then
                nAnswer = MsgBox(LRS(60145), MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(60147))
                If nAnswer = MsgBoxResult.Yes Then
                    ' XNET 02.02.2011
                    aListOfLockedPayments = FindPaymentsLocked(False, True)
                    ' The lock list excludes the current user's own rows, so a non-empty array
                    ' means another user still holds a payment; the form stays open and lAction is
                    ' not changed.
                    If Not vb_Utils.Array_IsEmpty(aListOfLockedPayments) Then
                        MsgBox(LRS(17512) & vbCrLf & vbCrLf & LRS(17513, Replace(LRS(50707), "&", ""), Replace(LRS(50700), "&", "")), MsgBoxStyle.Information, LRS(17514))
                        bGetOutOfHere = False
                    Else
                        ' After lAction is set, the first payment's lock is released, and only
                        ' then is the match data cleared.
                        lAction = 1
                        '09.09.2010 - added if possible BabelFile/Batch/Payment is locked - Will be unlocked
                        If Not (oBabelFiles Is Nothing) Then
                            ' Each Count is checked in turn because Item(1), Batches(1) and
                            ' Payments(1) are only read when the level above has at least one
                            ' element.
                            If oBabelFiles.Count > 0 Then
                                If oBabelFiles.Item(1).Batches.Count > 0 Then
                                    If oBabelFiles.Item(1).Batches(1).Payments.Count > 0 Then
                                        UnlockPayment(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches(1).Index, oBabelFiles.Item(1).Batches(1).Payments(1).Index, False)
                                    End If
                                End If
                            End If
                        End If
                        '///////////

                        ' Emptly array from Match by sending a FALSE value
                        If Not oBabelFiles.MATCH_RetrieveData(False, CShort(1), False, False, True, 0, 0, 0) Then
                            ' MATCH_RetrieveData returned False; for EVRITOR_KLARNA this is
                            ' accepted and the exit goes on with lAction = 1.
                            If oBabelFiles.Item(1).Special = "EVRITOR_KLARNA" Then
                                ' do nothing, due to that this is that "special" banks that have
                                '  one invoiceno for all receivers
                            Else
                                ' XNET - 06.08.2011 - This erro is not error, it is only confirmation, to avoid "false" warning by the system when not used correctly.
                                ' Can probably be replaced by a confirmation only saying what is left of unmatched items.
                                lAction = -1
                                ' Shows the match error on the form before raising error 9900, so
                                ' the text stays visible even though the raise leaves ExitManual
                                ' before any connection is closed.
                                lblError.Text = oBabelFiles.MATCH_ErrorText
                                Err.Raise(9900, "ExitManual", oBabelFiles.MATCH_ErrorText)
                            End If
                        End If
                    End If
                Else
                    '09.09.2010 - added if possible BabelFile/Batch/Payment is locked - Will be unlocked
                    If Not (oBabelFiles Is Nothing) Then
                        If oBabelFiles.Count > 0 Then
                            If oBabelFiles.Item(1).Batches.Count > 0 Then
                                If oBabelFiles.Item(1).Batches(1).Payments.Count > 0 Then
                                    UnlockPayment(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches(1).Index, oBabelFiles.Item(1).Batches(1).Payments(1).Index, False)
                                End If
                            End If
                        End If

                        ' Dropping oBabelFiles here means the unlock in the bGetOutOfHere block
                        ' below is skipped on this path.
                        oBabelFiles = Nothing

                    End If

                    bGetOutOfHere = True
                End If
            Else
                If Not (oBabelFiles Is Nothing) Then
                    If oBabelFiles.Count > 0 Then
                        If oBabelFiles.Item(1).Batches.Count > 0 Then
                            If oBabelFiles.Item(1).Batches(1).Payments.Count > 0 Then
                                UnlockPayment(CDbl(oBabelFiles.Item(1).Index), CDbl(oBabelFiles.Item(1).Batches(1).Index), CDbl(oBabelFiles.Item(1).Batches(1).Payments(1).Index), False)
                            End If
                        End If
                    End If

                    ' The connection is closed before the reference is released; the No-answer
                    ' path above drops the reference without this call.
                    oBabelFiles.CloseConnection()
                    oBabelFiles = Nothing
                End If
            End If
        End If

        ' Reached on every path except pending grid changes, locks held by other users, or the
        ' raised match error.
        If bGetOutOfHere Then

            ' The first payment is unlocked again if oBabelFiles is still held, which is the case
            ' after a Yes answer.
            If Not (oBabelFiles Is Nothing) Then
                If oBabelFiles.Count > 0 Then
                    If oBabelFiles.Item(1).Batches.Count > 0 Then
                        If oBabelFiles.Item(1).Batches(1).Payments.Count > 0 Then
                            UnlockPayment(CDbl(oBabelFiles.Item(1).Index), CDbl(oBabelFiles.Item(1).Batches(1).Index), CDbl(oBabelFiles.Item(1).Batches(1).Payments(1).Index), False)
                        End If
                    End If
                End If
            End If

            ' Each data access object is closed and released only when it exists, so the cleanup
            ' works whichever of them this session opened.
            If Not (oERPDal Is Nothing) Then
                oERPDal.Close()
                oERPDal = Nothing
            End If

            'SISMO import
            If Not (oSISMODal Is Nothing) Then
                oSISMODal.Close()
                oSISMODal = Nothing
            End If

            If Not (oDAL_DoubleMatch Is Nothing) Then
                oDAL_DoubleMatch.Close()
                oDAL_DoubleMatch = Nothing
            End If
            'SISMO import end

            If lTotalNoOfPayments > 0 Then
                ' Clamping keeps the ratio at most 1; for example 45 matched of 40 becomes 40,
                ' giving 100 percent.
                If lNoOfMatched > lTotalNoOfPayments Then
                    lNoOfMatched = lTotalNoOfPayments
                End If

                ' With 30 matched of 40 payments, ProgressPos3 receives 75 and ProgressPercentage3
                ' receives 0.75. The enclosing check keeps a zero total from dividing by zero.
                Start.ProgressPos3((lNoOfMatched / lTotalNoOfPayments) * 100)
                Start.ProgressPercentage3(lNoOfMatched / lTotalNoOfPayments)
            End If

            If bHideMe Then
                Me.Hide()
            End If

            ' End stops the whole application at once, so on a command-line run nothing after
            ' ExitManual in the caller runs.
            If bCalledFromCommandline Then
                'Turn off release 64 for a "hard" exit
                Call vb_Utils.SetEnvironment("BabelBase", "")

                End
            End If
        End If

    End Sub
    ''' <summary>
    ''' Fixed one-based column numbers of the matched grid, from 1 to 37. PrepareValidation and any
    ''' code indexing the grid depend on them, so inserting a column means renumbering every column
    ''' after it.
    ''' </summary>
    Private Sub setMatchedColumns()
        ' First column assignements in the matching table
        lColMatchedExternalClientNo = 1
        lColMatchedCustomerNo = 2
        lColMatchedInvoice = 3
        lColMatchedAmountDebit = 4
        lColMatchedAmountCredit = 5
        lColMatchedCurrency = 6
        lColMatchedExchangeRate = 7
        lColMatchedLedgerAccount = 8
        lColMatchedSupplierNo = 9
        lColMatchedVoucherNo = 10
        lColMatchedARName = 11      'New 14.07.2014
        lColMatchedDiscountAmount = 12
        lColMatchedFreetext = 13
        lColMatchedPayCode = 14
        lColMatchedRole = 15
        lColMatchedMatchID = 16
        lColMatchedAKontoID = 17
        lColMatchedMyField = 18
        lColMatchedPartlyMatched = 19
        lColMatchedOriginalAmount = 20
        lColMatchedVerification = 21
        lColMatchedCurrencyAmount = 22
        lColMatchedCurrency2 = 23
        lColMatchedDimension1 = 24
        lColMatchedDimension2 = 25
        lColMatchedDimension3 = 26
        lColMatchedDimension4 = 27
        lColMatchedDimension5 = 28
        lColMatchedDimension6 = 29
        lColMatchedDimension7 = 30
        lColMatchedDimension8 = 31
        lColMatchedDimension9 = 32
        lColMatchedDimension10 = 33
        lColMatchedMyField2 = 34
        lColMatchedMyField3 = 35
        lColBackPaymentAccount = 36
        lColMatchedSorting = 37
    End Sub
    ''' <summary>
    ''' Copies the validation text for each checked column out of aVerificationArray into one string
    ''' per column, which the validation code can then read without searching the array.
    ''' </summary>
    Private Sub PrepareValidation()

        'For each column which needs special verification checks asign the original visible
        '  name of the column to a stringvariable.
        sValidationOfExternalClientNo = ""
        ' Only these four are cleared here. A column missing from the verification array keeps an
        ' empty validation string.
        sValidationOfCustomerNo = ""
        sValidationOfInvoiceNo = ""
        sValidationOfLedgerAccount = ""

        '-------------------------------------------------------------------------
        ' Find the validationrequirements from the first row in the verificationtekster
        '  This is stored away in the verificationarray AND in the tag() Arguments for each
        '  column
        ' UPDATED 09.04.2013 due to verification from database
        If bVerificationExists Then
            ' The third dimension is walked from 1, so entry 0 is never read. For each entry,
            ' index 3 holds the column number as text, index 0 the validation text and index 2 the
            ' name shown in the warning.
            For nCounter As Short = 1 To UBound(aVerificationArray, 3)
                ' Comparing against CStr of the column numbers means an entry holding "3" fills
                ' the invoice validation, while a number such as "6" for currency falls to Case
                ' Else.
                Select Case aVerificationArray(0, 3, CInt(nCounter))
                    Case CStr(lColMatchedExternalClientNo)
                        sValidationOfExternalClientNo = aVerificationArray(0, 0, CInt(nCounter))
                    Case CStr(lColMatchedCustomerNo)
                        sValidationOfCustomerNo = aVerificationArray(0, 0, CInt(nCounter))
                    Case CStr(lColMatchedInvoice)
                        sValidationOfInvoiceNo = aVerificationArray(0, 0, CInt(nCounter))
                    Case CStr(lColMatchedLedgerAccount)
                        sValidationOfLedgerAccount = aVerificationArray(0, 0, CInt(nCounter))
                    Case CStr(lColMatchedSupplierNo)
                        sValidationOfSupplierNo = aVerificationArray(0, 0, CInt(nCounter))
                    Case Else
                        ' Any column without its own validation variable only raises a warning for
                        ' that entry, and the loop goes on.
                        MsgBox(LRS(19724, aVerificationArray(0, 2, CInt(nCounter))) & vbCrLf & vbCrLf & LRS(15004), MsgBoxStyle.Exclamation, LRS(19700))
                End Select
            Next nCounter
        End If

    End Sub


    ''' <summary>
    ''' Reads every row of LockedPayments and returns them as a 5 by n string array: row 0 is the
    ''' user ID, row 1 the date and time joined by a dash, and rows 2 to 4 the file, batch and
    ''' payment indexes. With no qualifying rows the result is Nothing, which ExitManual treats as
    ''' an empty list.
    ''' </summary>
    Public Function FindPaymentsLocked(Optional ByRef bManMatchFromERPCalledFromfrmStart As Boolean = False, Optional ByRef bOmitCurrentUser As Boolean = False) As String(,)
        'This must be a function, and c not be declared private

        '(BBUserID, InDate/InTime,  BabelFileIndex, BatchIndex, PaymentIndex)

        ' Payments locked by other users
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim sMySQLServer As String
        Dim lCompanyNo As String
        Dim sErrorString As String
        Dim aListOfLockedPayments(,) As String = Nothing
        Dim iCounter As Integer = -1

        Try

            lCompanyNo = "1"

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            ' List all locked payments
            sSQL = "SELECT BabelFileIndex, BatchIndex, PaymentIndex, BBUserID, InDate, InTime FROM LockedPayments"

            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute(-1) Then
                Do While oMyDal.Reader_ReadRecord
                    ' With bOmitCurrentUser set, rows whose BBUserID equals the Windows user name
                    ' are skipped. For example, three locks with one held by the current user give
                    ' an array with second bound 1, that is two columns.
                    If Not (bOmitCurrentUser And Environ("Username") = oMyDal.Reader_GetString("BBUserID", True)) Then
                        iCounter = iCounter + 1
                        ' Only the last dimension can grow under ReDim Preserve, which is why each
                        ' lock is stored as a column and not a row.
                        ReDim Preserve aListOfLockedPayments(4, iCounter)
                        aListOfLockedPayments(0, UBound(aListOfLockedPayments, 2)) = oMyDal.Reader_GetString("BBUserID", True)
                        aListOfLockedPayments(1, UBound(aListOfLockedPayments, 2)) = oMyDal.Reader_GetString("InDate", True) & "-" & oMyDal.Reader_GetString("InTime", True)
                        aListOfLockedPayments(2, UBound(aListOfLockedPayments, 2)) = oMyDal.Reader_GetString("BabelFileIndex", True)
                        aListOfLockedPayments(3, UBound(aListOfLockedPayments, 2)) = oMyDal.Reader_GetString("BatchIndex", True)
                        aListOfLockedPayments(4, UBound(aListOfLockedPayments, 2)) = oMyDal.Reader_GetString("PaymentIndex", True)
                    End If
                Loop
            Else
                Throw New System.Exception(vb_Utils.LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            ' On any failure the connection is closed and the error is rethrown with a function
            ' name in front, so callers must handle the exception rather than test for an empty
            ' result.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New System.Exception("Function: IsPaymentLocked" & vbCrLf & ex.Message)

        End Try

        ' Closed here on the normal path as well, so each call opens and releases its own
        ' connection.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        Return aListOfLockedPayments

    End Function
    ''' <summary>
    ''' Deletes the current user's lock on one payment in company 1, identified by file, batch and
    ''' payment index. No database call is made unless all three indexes are above zero, and the
    ''' function still returns True in that case.
    ''' </summary>
    Public Function UnlockPayment(ByRef lBabelFileIndex As Double, ByRef lBatchIndex As Double, ByRef lPaymentIndex As Double, Optional ByRef bUnlockAll As Boolean = False) As Boolean

        'Do a new SQL
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim lCompanyNo As String
        Dim sCurrentUser As String
        Dim sErrorString As String

        ' The company number is fixed at 1 and goes into every delete below.
        lCompanyNo = "1"

        sCurrentUser = Environ("Username")

        Try

            If lBabelFileIndex > 0 And lBatchIndex > 0 And lPaymentIndex > 0 Then
                oMyDal = New valdeNia.DAL
                oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

                If Not oMyDal.ConnectToDB() Then
                    Throw New System.Exception(oMyDal.ErrorMessage)
                End If

                ' With bUnlockAll the delete keeps only the company condition, so it removes every
                ' lock row of company 1 whatever its user or indexes.
                If bUnlockAll Then ' should relock all locked paymnets, done by current user
                    sSQL = "DELETE FROM LockedPayments WHERE "
                    sSQL = sSQL & "Company_ID = " & lCompanyNo
                Else
                    sSQL = "DELETE FROM LockedPayments WHERE "
                    sSQL = sSQL & "Company_ID = " & lCompanyNo

                    ' Double.ToString writes whole numbers without a decimal part, so index 12
                    ' becomes "12" in the SQL.
                    sSQL = sSQL & " AND BabelFileIndex = " & lBabelFileIndex.ToString
                    sSQL = sSQL & " AND BatchIndex = " & lBatchIndex.ToString
                    sSQL = sSQL & " AND PaymentIndex = " & lPaymentIndex.ToString
                    ' Single quotes in the user name are doubled so the name stays one SQL string
                    ' literal; a name a'b is sent as 'a''b'.
                    sSQL = sSQL & " AND BBUserID = '" & Replace(sCurrentUser, "'", "''") & "'"
                End If

                oMyDal.SQL = sSQL
                ' A failed delete is turned into an exception carrying the DAL error message, so
                ' the Catch below closes the connection.
                If oMyDal.ExecuteNonQuery Then

                    ' all o.k.; continue...

                Else
                    Throw New System.Exception(vb_Utils.LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                End If

            End If

            UnlockPayment = True

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            ' The exception is rethrown right after, so a caller sees the error and not this
            ' False.
            UnlockPayment = False

            Throw New System.Exception("Function: UnlockPayment" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

    End Function

End Class

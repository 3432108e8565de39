' Creates database views and resets payments that the bank rejected.
' Visma_CreateBBSystemdatabaseViews picks a SQL script by the version found on the command line.
' It splits the script into batches at "GO" lines, drops comment lines, and runs each batch on the
' named system database. The rejected-payment chain goes from file to batch to payment to invoice.
' Each invoice's REF_Own gives the database and payment line to unlock and mark as rejected, or to
' set back to approved. Table updates go through the caller's DAL, while lookups use a second
' connection that each invoice opens and closes itself.
Option Strict Off
Option Explicit On

Imports System.Security.Principal ' For windows logon
Imports Microsoft.VisualBasic.Compatibility
Partial Module Start

#Region "Visma"

    ''' <summary>
    ''' Returns True when nothing needs creating, whether bAllDatabases is True or sSystemDatabase
    ''' is empty, and also when every batch runs. Any failure closes the connection and is rethrown
    ''' wrapped, so the caller never receives False from this function.
    ''' </summary>
    Public Function Visma_CreateBBSystemdatabaseViews(ByVal sUID As String, ByVal sPWD As String, ByVal sInstance As String, Optional ByVal bAllDatabases As Boolean = False, Optional ByVal sSystemDatabase As String = "") As Boolean
        ' New 30.10.2013. This function may have to be changed every time a new version of views related to a new version of Visma Business.
        ' In this function we will only create views in the System Database (the "V"+ - previous in VismaVB.INI and today in VISMA.INI database
        ' View for use for exportformat "Visma Business Debit" in PelnoVik. Views in other databases are created in the function
        ' Visma_CreateBBDatabaseViews
        ' sUID, sPWD and sInstance (logon to the servers Visma database);
        ' bAllDatabases - if True, no views are created here
        ' Remark: Must have sSystemDatabase if not all databases, else nothing is created;

        Dim oVBDAL As valdeNia.DAL = Nothing
        Dim sReturn As String

        Dim fs As Scripting.FileSystemObject = New Scripting.FileSystemObjectClass
        Dim sFilenameSQL As String
        Dim oFile As Scripting.TextStream

        Dim sMySQL As String
        Dim aSplittedSQL() As String
        Dim j As Integer
        Dim lMySQLNo As Long
        Dim sLine As String
        Dim sVersion As String
        Dim bReturnValue As Boolean = False
        Dim sTmp As String

        Try
            sReturn = ""
            ' find the Visma Business version from the command line
            sTmp = Microsoft.VisualBasic.Command$
            ' The version comes from the command line through xDelim, using ';' and position 10,
            ' so the argument layout decides which script is read.
            sVersion = vb_Utils.xDelim(sTmp, ";", 10, """", "", "")

            ' Only the exact text "5.10.0" selects the 510 script. Any other value, including an
            ' empty one, falls through to the 520 script.
            If sVersion = "5.10.0" Then
                sFilenameSQL = My.Application.Info.DirectoryPath & "\Setup_Visma\Views_BB_Vbsys_510.SQL"
            Else
                sFilenameSQL = My.Application.Info.DirectoryPath & "\Setup_Visma\Views_BB_Vbsys_520.SQL"
            End If

            If fs.FileExists(sFilenameSQL) Then
                'OK
                oFile = fs.OpenTextFile(sFilenameSQL, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                sMySQL = ""
                j = -1

                ' Builds aSplittedSQL one batch at a time. Text is added to sMySQL until a line
                ' that is exactly "GO" after tabs are removed, which is case-sensitive with no
                ' spaces allowed. Text after the last "GO" is never stored, because sMySQL is
                ' cleared after the loop.
                Do While Not oFile.AtEndOfStream
                    sLine = oFile.ReadLine
                    ' remove tabs
                    sLine = Replace(sLine, vbTab, "")
                    ' added 21.05.2018 - remove comments in SQLs (as read from file)
                    If sLine = "GO" Then
                        j = j + 1
                        ReDim Preserve aSplittedSQL(j)
                        aSplittedSQL(j) = sMySQL
                        sMySQL = ""
                    Else
                        If Len(sLine) = 0 Then
                            ' just a spaceline, do nothing
                        ElseIf Left(LTrim(sLine), 2) = "--" Then
                            ' ---------------------------------------------------- 
                            ' REMOVE COMMENTS   
                            ' ---------------------------------------------------- 
                            sMySQL = sMySQL
                        ElseIf Left(LTrim(sLine), 2) = "/*" Then
                            ' Added 23.11.2018 to remove comment lines;
                            sMySQL = sMySQL
                        Else
                            ' Cuts a trailing comment off the line, so "CREATE VIEW x -- note"
                            ' becomes " CREATE VIEW x" in the batch.
                            If InStr(1, sLine, "--", CompareMethod.Text) > 0 Then
                                sLine = Left(sLine, InStr(1, sLine, "--", CompareMethod.Text) - 1)

                            End If
                            ' ---------------------------------------------------- 
                            sMySQL = sMySQL & " " & Trim(sLine)

                        End If
                    End If
                Loop
                oFile.Close()
                fs = Nothing
            Else
                ' A missing script file raises error 35193, and the Catch below turns it into the
                ' wrapped exception.
                Err.Raise(35193, "Visma_CreateBBSystemdatabaseViews", LRS(35193, Nothing, Nothing, Nothing) & vbCrLf & LRS(35194, My.Application.Info.DirectoryPath & "\Setup_Visma", Nothing, Nothing))
            End If

            ' Cleared so that the error message below shows only the batch that failed, not
            ' leftover script text.
            sMySQL = ""
            If Not Array_IsEmpty(aSplittedSQL) Then
                If bAllDatabases Then

                ElseIf Not EmptyString(sSystemDatabase) Then
                    'Also create views on the given system database
                    oVBDAL = ConnectToVismaBusinessDB(False, sReturn, True, sSystemDatabase)   ' should go to systemdb;
                    ' -------------------------

                    For j = 0 To UBound(aSplittedSQL)
                        sMySQL = aSplittedSQL(j)
                        oVBDAL.SQL = sMySQL
                        If Not oVBDAL.ExecuteNonQuery() Then
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oVBDAL.ErrorMessage)
                        End If
                    Next j

                Else
                    ' no system database sent in!!!
                End If
            End If

            ' The connection opened for the batches is closed on both the success path and the
            ' error path.
            Visma_CreateBBSystemdatabaseViews = True

            If Not oVBDAL Is Nothing Then
                oVBDAL.Close()
                oVBDAL = Nothing
            End If

        Catch ex As Exception
            Visma_CreateBBSystemdatabaseViews = False
            If Not oVBDAL Is Nothing Then
                oVBDAL.Close()
                oVBDAL = Nothing
            End If
            ' Adds at most the first 200 characters of the failing batch to the message.
            If Not EmptyString(sMySQL) Then
                Throw New Exception("ERR_Visma_CreateBBSystemdatabaseViews" & vbCrLf & "Error in the function: Visma_CreateBBSystemdatabaseViews: " & vbCrLf & ex.Message & vbCrLf & "sMySQL: " & Left(sMySQL, 200))
            Else
                Throw New Exception("ERR_Visma_CreateBBSystemdatabaseViews" & vbCrLf & "Error in the function: Visma_CreateBBSystemdatabaseViews: " & vbCrLf & ex.Message)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Each batch overwrites the result, so it reflects only the last batch. A file with no batches
    ''' returns False, and an exception from a lower level stops the remaining batches.
    ''' </summary>
    Private Function Visma_UpdateRejectedBabel(ByRef oMyDal As valdeNia.DAL, ByRef oBabel As valdeNia.BabelFile, ByVal sUser As String) As Boolean
        Dim oBatch As valdeNia.Batch

        Visma_UpdateRejectedBabel = False

        For Each oBatch In oBabel.Batches

            If Visma_UpdateRejectedBatch(oMyDal, oBatch, oBabel.FilenameIn, sUser) Then
                Visma_UpdateRejectedBabel = True
            Else
                Visma_UpdateRejectedBabel = False
            End If

        Next oBatch

    End Function
    ''' <summary>
    ''' Copies the batch status onto every payment before processing it, because that status becomes
    ''' the error code used for the invoice's text. With no payments the function keeps its default
    ''' of False.
    ''' </summary>
    Private Function Visma_UpdateRejectedBatch(ByRef oMyDal As valdeNia.DAL, ByRef oBatch As valdeNia.Batch, ByRef sFilenameIn As String, ByRef sUser As String) As Boolean
        Dim oPayment As valdeNia.Payment

        For Each oPayment In oBatch.Payments
            oPayment.StatusCode = oBatch.StatusCode
            If Visma_UpdateRejectedPayment(oMyDal, oPayment, sFilenameIn, sUser) Then
                Visma_UpdateRejectedBatch = True
            Else
                Visma_UpdateRejectedBatch = False
            End If

        Next oPayment

    End Function
    ''' <summary>
    ''' Builds the text shown in the invoice prompt from the import file, payee name, amount and
    ''' payment date. The payment is flagged Exported only when an invoice reports success, and the
    ''' result follows the last invoice.
    ''' </summary>
    Private Function Visma_UpdateRejectedPayment(ByRef oMyDal As valdeNia.DAL, ByRef oPayment As valdeNia.Payment, ByVal sFilenameIn As String, ByVal sUser As String) As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim sMelding As String = ""

        sMelding = "Importfile: " & sFilenameIn & vbCrLf
        sMelding = sMelding & "Payment: " & vbCrLf
        sMelding = sMelding & "Name: " & oPayment.E_Name & vbCrLf
        sMelding = sMelding & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ".") & vbCrLf
        sMelding = sMelding & "Date: " & oPayment.DATE_Payment
        oPayment.ToSpecialReport = True

        For Each oInvoice In oPayment.Invoices
            If Visma_UpdateRejectedInvoice(oMyDal, oInvoice, sUser, sMelding, oPayment.StatusCode) Then
                oPayment.Exported = True
                Visma_UpdateRejectedPayment = True
            Else
                Visma_UpdateRejectedPayment = False
            End If
        Next oInvoice

    End Function
    ''' <summary>
    ''' The caller's oMyDal does all the updates, while oVBDAL, opened here, does the SELECTs.
    ''' Returns True when done. It returns False only when the user answers Yes to the prompt for a
    ''' line that was already closed, and it throws on every other error.
    ''' </summary>
    Private Function Visma_UpdateRejectedInvoice(ByRef oMyDal As valdeNia.DAL, ByRef oInvoice As valdeNia.Invoice, ByVal sUser As String, ByVal sErrorText As String, Optional ByVal sErrorCode As String = "") As Boolean
        Dim sVISMAFrmNo As String, sVISMABPartNo As String, sVISMAPmtLineNo As String, sVISMALineNo As String
        Dim sDBName As String
        Dim sSQL As String
        Dim sOpSupCust As String, sDebCred As String, sEntNo As String, sJNo As String
        Dim iAnswer As Integer
        Dim sTmp As String
        Dim sTxtLn As String
        Dim nAntall As Integer = 0
        Dim sSupCust As String = ""
        Dim oVBDAL As valdeNia.DAL = Nothing
        Dim sReturn As String

        Try

            oVBDAL = ConnectToVismaBusinessDB(False, sReturn, True, "")

            ' A SET statement normally reports -1 rows affected, so any other count is treated as
            ' a failure to set the isolation level for the reads below.
            oVBDAL.SQL = "set transaction isolation level read uncommitted"
            If oVBDAL.ExecuteNonQuery Then
                If oVBDAL.RecordsAffected <> -1 Then
                    Throw New Exception(vbCrLf & LRS(35307, "'uncomitted'", Nothing, Nothing) & vbCrLf & "Visma_UpdateStatusToPosted")
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oVBDAL.ErrorMessage)
            End If

            oInvoice.ToSpecialReport = True

            ' Set LckSt = 0 in BPmt table, to set the transaction back to import;
            Visma_InterpretREF_Own(oInvoice.REF_Own, sVISMAFrmNo, sVISMABPartNo, sVISMAPmtLineNo, sVISMALineNo)
            ' The numeric check matters because these fields are joined into the SQL without
            ' quotes.
            If Not Visma_ChefkRef_Own(oInvoice.REF_Own) Then
                Throw New Exception("Visma_UpdateRejectedInvoice" & vbCrLf & LRS(35301, oInvoice.REF_Own, Nothing, Nothing))
            End If

            sDBName = Visma_FindDatabaseName(sVISMAFrmNo)
            ' Unlocks the payment header. ChDt is written as yyyymmdd (style 112), and ChTm is
            ' "hh:mi" from style 114 with the colon removed, so 14:05 becomes "1405". Exactly one
            ' row must change.
            sSQL = "UPDATE " & sDBName & ".dbo.BPmt SET LckSt = 0, ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & Replace(sUser, "'", "''") & "' WHERE BPmtNo = " & sVISMAPmtLineNo
            oMyDal.SQL = sSQL

            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected = 1 Then

                Else
                    Throw New Exception("Visma_UpdateRejectedInvoice" & vbCrLf & LRS(35211, sSQL, oMyDal.RecordsAffected.ToString, Nothing))
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
            End If

            ' The length of the status code chooses the text table: 2 characters uses
            ' TelepayStatusTxts and 4 uses LevBetStatusTxts. Any other length leaves the text
            ' empty, and the text is cut to 25 characters in the update.
            If Len(sErrorCode) = 2 Then
                sTxtLn = TelepayStatusTxts(sErrorCode)
            ElseIf Len(sErrorCode) = 4 Then
                sTxtLn = LevBetStatusTxts(sErrorCode)
            Else
                sTxtLn = ""
            End If
            ' Set LnSt = 7 in BPmtLn table, also to prevent transaction from being set to posted
            sSQL = "UPDATE " & sDBName & ".dbo.BPmtLn SET TxtCd = '" & Replace(sErrorCode, "'", "''") & "', TxtLn = '" & Replace(Left(sTxtLn, 25), "'", "''") & "', LnSt = 7, LckSt = 0" & sTmp & ", ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & Replace(sUser, "'", "''") & "' WHERE BPmtNo = " & sVISMAPmtLineNo & " AND LnNo = " & sVISMALineNo & " AND LnSt NOT IN (5, 6, 7)"
            oMyDal.SQL = sSQL

            If oMyDal.ExecuteNonQuery Then
                ' No row changed, so the line is either already closed or does not match. The
                ' matching closed lines are then counted on the second connection.
                If oMyDal.RecordsAffected = 0 Then
                    ' 0 rows affected, the line already have a status error, and Visma may be involved
                    '   then, ask how to go on
                    sSQL = "SELECT * FROM " & sDBName & ".dbo.BPmtLn WHERE BPmtNo = " & sVISMAPmtLineNo & " AND LnNo = " & sVISMALineNo & " AND LnSt IN (5, 6, 7)"
                    oVBDAL.SQL = sSQL

                    If oVBDAL.Reader_Execute() Then

                        ' 25.07.2018 added next If to secure that it against repost;
                        ' if more than one line is reset, go back, and repost after Visma has fixed the opened transactions on InnbetID
                        nAntall = 0
                        If oVBDAL.Reader_HasRows Then
                            Do While oVBDAL.Reader_ReadRecord

                                nAntall = nAntall + 1

                            Loop
                        End If

                        ' Exactly one closed line means the invoice is marked exported with status
                        ' "04". Zero or several lines lead to a prompt instead.
                        If nAntall = 1 Then
                            ' mark as exported, OK to set new status
                            oInvoice.Exported = True
                            oInvoice.StatusCode = "04" ' mark as approved, to change message back to status approved

                        Else
                            iAnswer = MsgBox(Replace(LRS(35297, sDBName, sVISMAPmtLineNo, sVISMALineNo), "%4", sVISMABPartNo) & vbCrLf & vbCrLf & sErrorText, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Visma_UpdateRejectedInvoice: " & LRS(35299, Nothing, Nothing, Nothing))
                            oInvoice.Exported = True
                            ' No continues and the function returns True. Yes returns False,
                            ' although the header unlock above has already been done.
                            If iAnswer = MsgBoxResult.No Then
                                ' go on
                            Else
                                Visma_UpdateRejectedInvoice = False
                                If Not oVBDAL Is Nothing Then
                                    oVBDAL.Close()
                                    oVBDAL = Nothing
                                End If
                                Exit Try
                            End If
                        End If

                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oVBDAL.ErrorMessage)
                    End If
                ElseIf oMyDal.RecordsAffected = 1 Then
                    ' One line affected, OK to set new status
                    ' Set JrnSt = 0 in T-table, to have transaction set to Approved, not Reject - since valuta again is illegal;
                    sSQL = ""
                    sOpSupCust = ""
                    sDebCred = ""
                    sSQL = "SELECT JNo, EntNo, SupNo, CustNo FROM " & sDBName & ".dbo.BPmtLn "
                    ' Status 7 was just written, so under normal conditions this finds the same
                    ' line; the code requires exactly one row.
                    sSQL = sSQL & "WHERE BPmtNo = " & sVISMAPmtLineNo & " AND LnNo = " & sVISMALineNo & " AND LnSt IN (2, 5, 6, 7)" ' only approved, reject or Visma End Aproved/VismaReject

                    oVBDAL.SQL = sSQL

                    If oVBDAL.Reader_Execute() Then

                        nAntall = 0
                        If oVBDAL.Reader_HasRows Then
                            Do While oVBDAL.Reader_ReadRecord
                                nAntall = nAntall + 1
                                sSupCust = ""
                                sSupCust = oVBDAL.Reader_GetString("SupNo", True)
                                If EmptyString(sSupCust) Then
                                    sSupCust = "0"
                                End If
                                ' Under Option Strict Off the string is compared as a number. A
                                ' SupNo of "10045" takes the supplier table OpSupTr with column
                                ' ExcRmt, while an empty value becomes "0" and takes OpCustTr with
                                ' column DebDir.
                                If sSupCust <> 0 Then
                                    'supplier
                                    sOpSupCust = "OpSupTr"
                                    sDebCred = "ExcRmt"
                                Else
                                    'customer
                                    sOpSupCust = "OpCustTr"
                                    sDebCred = "DebDir"
                                End If

                                sJNo = oVBDAL.Reader_GetString("JNo", True)
                                sEntNo = oVBDAL.Reader_GetString("EntNo", True)

                            Loop
                        End If

                        ' Zero or several matching lines throw, so the entry update below never
                        ' runs with an empty or ambiguous JNo/EntNo.
                        If nAntall = 1 Then
                            ' continue

                        Else
                            Throw New Exception("Visma_UpdateRejectedInvoice" & vbCrLf & LRS(35209, sSQL, nAntall.ToString, Nothing))
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oVBDAL.ErrorMessage)
                    End If

                    sSQL = ""
                    ' The table and column come from the supplier/customer choice above, and
                    ' exactly one entry row must change.
                    sSQL = "UPDATE " & sDBName & ".dbo." & sOpSupCust & " SET " & sDebCred & " = 0 "
                    sSQL = sSQL & "WHERE JNo = " & sJNo & " AND EntNo = " & sEntNo
                    oMyDal.SQL = sSQL

                    If oMyDal.ExecuteNonQuery Then
                        If oMyDal.RecordsAffected = 1 Then
                            oInvoice.ToSpecialReport = True
                            oInvoice.Exported = True
                        Else
                            Throw New Exception("Visma_UpdateRejectedInvoice" & vbCrLf & LRS(35209, sSQL, oMyDal.RecordsAffected.ToString, Nothing))
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                    End If
                Else
                    ' More than one row changed by the BPmtLn update, or an unexpected count, is
                    ' reported with the SQL that was used.
                    Throw New Exception("Visma_UpdateRejectedInvoice" & vbCrLf & LRS(35211, sSQL, oMyDal.RecordsAffected.ToString, Nothing))
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
            End If

            If Not oVBDAL Is Nothing Then
                oVBDAL.Close()
                oVBDAL = Nothing
            End If

            Visma_UpdateRejectedInvoice = True

        Catch ex As Exception

            If Not oVBDAL Is Nothing Then
                oVBDAL.Close()
                oVBDAL = Nothing
            End If

            ' The rethrown message includes the last SQL built, which helps find the statement
            ' that failed.
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_UpdateRejectedInvoice" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_UpdateRejectedInvoice" & vbCrLf & ex.Message)
            End If

        End Try

    End Function

    ''' <summary>
    ''' All four outputs are cleared first, so a failure leaves them empty.
    ''' </summary>
    Private Sub Visma_InterpretREF_Own(ByRef sRef_Own As String, ByRef sFrmNo As String, ByRef sBPartNo As String, ByRef sPmtLineNo As String, ByRef sLineNo As String)
        Try
            sFrmNo = ""
            sBPartNo = ""
            sPmtLineNo = ""
            sLineNo = ""
            ' Counts semicolons by comparing lengths. "1;2;300;4" has 7 characters, or 4 without
            ' semicolons, which gives 3. Any other count raises an error.
            If Len(sRef_Own) - Len(Replace(sRef_Own, ";", "")) <> 3 Then
                Err.Raise(35301, "Visma_InterpretREF_Own", LRS(35301, sRef_Own, Nothing, Nothing))
            End If

            ' Split string at ;
            sFrmNo = Trim(vb_Utils.xDelim(sRef_Own, ";", 1, "", "", ""))
            sBPartNo = Trim(vb_Utils.xDelim(sRef_Own, ";", 2, "", "", ""))
            sPmtLineNo = Trim(vb_Utils.xDelim(sRef_Own, ";", 3, "", "", ""))
            sLineNo = Trim(vb_Utils.xDelim(sRef_Own, ";", 4, "", "", ""))

        Catch ex As Exception
            ' Every failure empties the outputs, but only a wrong semicolon count is rethrown.
            ' Other errors are absorbed and the empty fields are returned.
            sFrmNo = ""
            sBPartNo = ""
            sPmtLineNo = ""
            sLineNo = ""
            If Len(sRef_Own) - Len(Replace(sRef_Own, ";", "")) <> 3 Then
                Throw New Exception("Visma_InterpretREF_Own" & vbCrLf & LRS(35301, sRef_Own, Nothing, Nothing))
            End If

        End Try

    End Sub
    ''' <summary>
    ''' True only when there are exactly three ';' separators and all four fields pass IsNumeric.
    ''' Anything else returns False and makes the caller throw error 35301.
    ''' </summary>
    Private Function Visma_ChefkRef_Own(ByRef sRef_Own As String) As Boolean
        ' 13.05.2019
        Visma_ChefkRef_Own = False
        If Len(sRef_Own) - Len(Replace(sRef_Own, ";", "")) = 3 Then
            If IsNumeric(vb_Utils.xDelim(sRef_Own, ";", 1, "", "", "")) And _
                 IsNumeric(vb_Utils.xDelim(sRef_Own, ";", 2, "", "", "")) And _
                IsNumeric(vb_Utils.xDelim(sRef_Own, ";", 3, "", "", "")) And _
                IsNumeric(vb_Utils.xDelim(sRef_Own, ";", 4, "", "", "")) Then
                Visma_ChefkRef_Own = True
            End If
        End If
    End Function
#End Region

End Module

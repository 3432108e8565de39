' Reads setup and lookup data from the system and client databases and turns it into values the
' startup flow uses: a currency sales rate, the companies a user may pay from, file, backup and
' profile settings, a system user name, the data folder and a mapped export format ID, plus an
' error report of flagged payments. Every query follows one pattern on a shared valdeNia.DAL
' object: set SQL, call Reader_Execute, read rows, then Reader_Close before the next statement
' reuses the object. Database names are joined into three-part names such as db.dbo.Table. Several
' functions read the same EftInf row with PK = 2. The functions that have a Try block rethrow any
' failure with their own name and, when set, the last SQL text.
Imports Microsoft.VisualBasic.FileIO
Imports valdeNia.Babel_env
Imports vb_Utils2
Imports valdeNia.BabelFiles
Imports System.IO
Imports LRSCommonStartup
Imports System.Runtime.CompilerServices
Imports Visma.Business.Core.Interop
Imports System.Security.AccessControl

Partial Module Start
    ''' <summary>
    ''' Module-level database name. Visma_GetSalesRate takes a parameter with the same name, which
    ''' hides this field inside that function.
    ''' </summary>
    Private sDatabaseName As String

    ''' <summary>
    ''' Returns the sales rate for currency iCurNoAccount. It first takes the newest non-zero rate
    ''' from ExRt whose FrDt is on or before sDateValue, and falls back to the rate stored on the
    ''' currency itself in Cur. sDateValue is inserted into the SQL without quotes, so it must be a
    ''' value SQL Server can compare with FrDt exactly as written. sBankAccountISONo is not used by
    ''' the body.
    ''' </summary>
    Private Function Visma_GetSalesRate(ByVal iCurNoAccount As Integer, ByVal sBankAccountISONo As String, ByVal sDateValue As String, ByVal sDatabaseName As String, ByVal oMyDal As valdeNia.DAL) As Double

        Dim sSQL As String
        ' -1 marks "no rate found yet" and decides below whether the fallback query on Cur runs.
        Dim dRateFactor As Double = -1

        ' First see if we can find the salesrate that fits the payment date
        sSQL = "SELECT E.SalesRt, FrDt FROM " & sDatabaseName & ".dbo.ExRt E WHERE E.CurNo = " & Trim$(Str(iCurNoAccount)) & " AND FrDt <= " & sDateValue & " AND SalesRt <> 0 ORDER BY FrDt DESC"

        oMyDal.SQL = sSQL
        If oMyDal.Reader_Execute() Then

            If oMyDal.Reader_HasRows Then
                Do While oMyDal.Reader_ReadRecord

                    ' Rows come newest first, so the first row read is the latest rate that starts
                    ' on or before the date. Example: rates starting at dates A < B, both on or
                    ' before sDateValue, arrive as B then A, so B's rate is taken and the loop
                    ' stops.
                    dRateFactor = CDbl(oMyDal.Reader_GetString("SalesRt"))
                    Exit Do
                Loop
            End If
        Else
            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

        ' The reader must be closed here because the fallback query below reuses the same DAL
        ' object.
        oMyDal.Reader_Close()

        ' If we haven't found a match, add any salesrate
        If dRateFactor = -1 Or dRateFactor = 0 Then
            sSQL = "SELECT SalesRt, CurTp FROM " & sDatabaseName & ".dbo.Cur WHERE CurNo = " & iCurNoAccount

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then

                If oMyDal.Reader_HasRows Then
                    ' If Cur returns more than one row, the last row read wins, because each pass
                    ' overwrites dRateFactor.
                    Do While oMyDal.Reader_ReadRecord
                        dRateFactor = CDbl(oMyDal.Reader_GetString("SalesRt"))
                    Loop
                Else
                    Throw New Exception("Visma_UpdateStatusToPosted" & vbCrLf & "35006: There should be at exactly one record retrieved when running this SQL: " & vbCrLf & sSQL)
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

            oMyDal.Reader_Close()

        End If

        ' The result is never -1. The fallback either assigns a value from Cur or throws. It can
        ' still be 0 when Cur stores a zero rate.
        Visma_GetSalesRate = dRateFactor

    End Function
    ''' <summary>
    ''' Returns a 2 x n array in which row 0 holds database names and row 1 holds company numbers.
    ''' It also sets bOnlyActivePayment as an output. The decision comes from BB_UserAccView for
    ''' sUser and then from the user-access table whose name that view supplies in
    ''' UserRemittanceAccess. Whenever payments are limited to the active payment, the result is
    ''' Nothing. When only the active firm is allowed, the result has a single column for
    ''' sActiveCompany. Otherwise it lists every firm the user is registered for.
    ''' </summary>
    Public Function Visma_RetrieveCompaniesAndPayments(ByRef sActiveCompany As String, ByRef bOnlyActivePayment As Boolean, ByRef sUser As String, _
        ByRef oMyDal As valdeNia.DAL, ByRef sSystemDatabase As String) As String(,)

        ' Get a list of all companies in the system
        ' Check if PelnoVik is set up to handle payments from only one of them

        Dim sSQL As String
        Dim aArray(,) As String
        Dim i As Long
        Dim bOnlyActiveFirm As Boolean
        Dim sActiveCompanyNo As String
        Dim sOnlyActivePayment As String
        Dim sUserRmAcc As String
        Dim bOnlyActivePaymentFound As Boolean
        Dim bOnlyActiveFirmFound As Boolean
        Dim bOnlyActiveFirmAlreadySet As Boolean
        Dim sOnlyActiveFirmDbname As String = ""
        Dim sOrigin As String

        Try

            bOnlyActiveFirm = False
            sActiveCompanyNo = ""

            sSQL = "SELECT OnlyActiveFirm, OnlyActivePayment, UserRemittanceAccess FROM " & sSystemDatabase & ".dbo.BB_UserAccView WHERE Usr = '" & Replace(sUser, "'", "''") & "'"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then

                bOnlyActivePaymentFound = False
                bOnlyActiveFirmFound = False
                If oMyDal.Reader_HasRows Then
                    Do While oMyDal.Reader_ReadRecord

                        ' Any non-zero value counts as True. Leaving here returns Nothing, because
                        ' aArray has not been assigned yet, and bOnlyActivePayment is True.
                        If CLng(oMyDal.Reader_GetString("OnlyActivePayment")) Then
                            bOnlyActivePaymentFound = True
                            bOnlyActivePayment = True
                            oMyDal.Reader_Close()
                            Exit Function
                        Else
                            bOnlyActivePayment = False
                            ' This column holds a table name. It is concatenated as the table in
                            ' every later query, so it must name an existing table in
                            ' sSystemDatabase.
                            sUserRmAcc = oMyDal.Reader_GetString("UserRemittanceAccess")
                            If CLng(oMyDal.Reader_GetString("OnlyActiveFirm")) Then
                                bOnlyActiveFirmFound = True
                            Else
                                bOnlyActiveFirm = False
                            End If
                        End If

                    Loop

                    ' The rows have already been read by this point, so a duplicate user row is
                    ' rejected only after the loop has set the flags.
                    If oMyDal.Reader_Count > 1 Then
                        Throw New Exception("Visma_RetrieveCompaniesAndPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, "> 1"))
                    End If

                    ' Either one user, or user with read access
                    If bOnlyActiveFirmFound Then
                        ' With this flag set, the result is later reduced to one column built from
                        ' sActiveCompany and the FrmNo found below.
                        bOnlyActiveFirm = True

                        oMyDal.Reader_Close()
                        ' We have to override bOnlyActiveFirm with given firm, even if we have read access from other
                        ' Exception one: User with read access from other firms.
                        ' This will go in array, but this should only be handled once, knowing that onlyactivefirm is set
                        sSQL = "SELECT FrmNo FROM " & sSystemDatabase & ".dbo." & sUserRmAcc & " WHERE Usr = '" & Replace(sUser, "'", "''") & "' AND DatabaseName = '" & Replace(sActiveCompany, "'", "''") & "'"

                        oMyDal.SQL = sSQL
                        If oMyDal.Reader_Execute() Then

                            ' 21.03.2022 - not ok that active firm not alway exist in table usradm/usrrea
                            ' Need sorting of firms only for the one we will show
                            If oMyDal.Reader_HasRows Then
                                Do While oMyDal.Reader_ReadRecord
                                    sActiveCompanyNo = oMyDal.Reader_GetString("FrmNo")
                                Loop
                            End If

                            ' The active company must appear exactly once for this user in the
                            ' access table. Zero rows or duplicates both throw.
                            If oMyDal.Reader_Count <> 1 Then
                                Throw New Exception("Visma_RetrieveCompaniesAndPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                        End If

                    Else
                        ' only one user

                        oMyDal.Reader_Close()

                        ' The query is narrowed to the active company and takes both flags from
                        ' the access table. These override nothing yet. They are collected into
                        ' the Found flags and applied after the query.
                        sSQL = "SELECT OnlyActiveFirm, OnlyActivePayment, FrmNo FROM " & sSystemDatabase & ".dbo." & sUserRmAcc & " WHERE Usr = '" & Replace(sUser, "'", "''") & "' AND DatabaseName = '" & Replace(sActiveCompany, "'", "''") & "'"

                        oMyDal.SQL = sSQL
                        If oMyDal.Reader_Execute() Then

                            If oMyDal.Reader_HasRows Then
                                Do While oMyDal.Reader_ReadRecord
                                    If CDbl(oMyDal.Reader_GetString("OnlyActivePayment")) Then
                                        ' If we're not in full access mode, then it doesn't say anything about accounts
                                        bOnlyActivePaymentFound = True
                                    Else
                                        If CDbl(oMyDal.Reader_GetString("OnlyActiveFirm")) Then
                                            bOnlyActiveFirmFound = True
                                            sOnlyActiveFirmDbname = oMyDal.Reader_GetString("FrmNo")
                                        End If
                                    End If
                                Loop
                            Else
                                Throw New Exception("Visma_RetrieveCompaniesAndPayments" & vbCrLf & "35208: " & LRS(35208, sUser))
                            End If

                            ' More than one matching row means the user appears under several
                            ' origins. BB_ETFInf decides which origin counts: a value of 1 selects
                            ' "UsrAcc" and anything else selects "FrmAcc".
                            If oMyDal.Reader_Count > 1 Then
                                ' Now we must find out which one by checking for primary company data on BB_ETFInf
                                oMyDal.Reader_Close()
                                sSQL = "SELECT OnlyUserRmAcc FROM " & sSystemDatabase & ".dbo.BB_ETFInf"

                                oMyDal.SQL = sSQL
                                If oMyDal.Reader_Execute() Then

                                    If oMyDal.Reader_HasRows Then
                                        Do While oMyDal.Reader_ReadRecord
                                            sOrigin = ""

                                            If CInt(oMyDal.Reader_GetString("OnlyUserRmAcc")) = 1 Then
                                                ' Primary company data is set
                                                sOrigin = "UsrAcc"
                                            Else
                                                sOrigin = "FrmAcc"
                                            End If

                                        Loop
                                    End If

                                    ' BB_ETFInf must hold exactly one row. Otherwise an error is
                                    ' thrown with the row count in the message.
                                    If oMyDal.Reader_Count = 1 Then
                                        oMyDal.Reader_Close()
                                        ' The flags from the ambiguous first pass are cleared so
                                        ' that only the row filtered by Origin decides them.
                                        bOnlyActivePaymentFound = False
                                        bOnlyActiveFirmFound = False
                                        sOnlyActiveFirmDbname = ""
                                        sSQL = "SELECT OnlyActiveFirm, OnlyActivePayment, FrmNo FROM " & sSystemDatabase & ".dbo." & sUserRmAcc & " WHERE Usr = '" & Replace(sUser, "'", "''") & "' AND DatabaseName = '" & Replace(sActiveCompany, "'", "''") & "' AND Origin = '" & sOrigin & "'"

                                        oMyDal.SQL = sSQL
                                        If oMyDal.Reader_Execute() Then

                                            If oMyDal.Reader_HasRows Then
                                                Do While oMyDal.Reader_ReadRecord
                                                    If CDbl(oMyDal.Reader_GetString("OnlyActivePayment")) Then
                                                        ' If we're not in full access mode, then it doesn't say anything about accounts
                                                        bOnlyActivePaymentFound = True
                                                    Else
                                                        If CDbl(oMyDal.Reader_GetString("OnlyActiveFirm")) Then
                                                            bOnlyActiveFirmFound = True
                                                            sOnlyActiveFirmDbname = oMyDal.Reader_GetString("FrmNo")
                                                        End If
                                                    End If
                                                Loop
                                            End If

                                            ' Even after filtering by Origin, exactly one row must
                                            ' remain, or an error is thrown.
                                            If oMyDal.Reader_Count <> 1 Then
                                                Throw New Exception("Visma_RetrieveCompaniesAndPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                            End If
                                        Else
                                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                        End If

                                    Else
                                        Throw New Exception("Visma_RetrieveCompaniesAndPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                    End If
                                Else
                                    Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                End If
                            End If


                        Else
                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                        End If

                        ' The payment limit takes precedence over the firm limit. When it is set,
                        ' aArray stays unassigned and the function returns Nothing.
                        If bOnlyActivePaymentFound Then
                            bOnlyActivePayment = True
                        Else
                            If bOnlyActiveFirmFound Then
                                bOnlyActiveFirm = True
                                sActiveCompanyNo = sOnlyActiveFirmDbname
                            Else
                                ' First make a list of firms in the system
                                oMyDal.Reader_Close()
                                ' No limit applies, so every DatabaseName and FrmNo pair
                                ' registered for the user is returned, without the active-company
                                ' filter.
                                sSQL = "SELECT DatabaseName, FrmNo FROM " & sSystemDatabase & ".dbo." & sUserRmAcc & " WHERE Usr = '" & Replace(sUser, "'", "''") & "'"

                                oMyDal.SQL = sSQL
                                If oMyDal.Reader_Execute() Then

                                    If oMyDal.Reader_HasRows Then
                                        i = 0
                                        Do While oMyDal.Reader_ReadRecord
                                            i = i + 1
                                            ' ReDim Preserve can only resize the last dimension.
                                            ' That is why the firms grow along the second index
                                            ' while the first index stays fixed at 0..1. Example:
                                            ' three rows end as aArray(1, 2), with the third
                                            ' firm's name in aArray(0, 2). A blank column leaves
                                            ' that cell Nothing.
                                            ReDim Preserve aArray(1, i - 1)
                                            If Not EmptyString(oMyDal.Reader_GetString("DatabaseName")) Then
                                                aArray(0, i - 1) = oMyDal.Reader_GetString("DatabaseName")
                                            End If
                                            If Not EmptyString(oMyDal.Reader_GetString("FrmNo")) Then
                                                aArray(1, i - 1) = oMyDal.Reader_GetString("FrmNo")
                                            End If
                                        Loop
                                    End If
                                Else
                                    Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                End If

                            End If

                        End If

                    End If

                Else
                    Throw New Exception("Visma_RetrieveCompaniesAndPayments" & vbCrLf & "35208: " & LRS(35208, sUser))
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

            If bOnlyActiveFirm Then
                ' This creates the array with a single column when only the active firm is
                ' allowed, whichever branch set the flag.
                ReDim Preserve aArray(1, 0)
                aArray(0, 0) = sActiveCompany
                aArray(1, 0) = sActiveCompanyNo
            End If

            Visma_RetrieveCompaniesAndPayments = aArray

        Catch ex As Exception

            ' sSQL holds the statement assigned most recently, which is appended so the failing
            ' query can be identified.
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_RetrieveCompaniesAndPayments" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_RetrieveCompaniesAndPayments" & vbCrLf & ex.Message)
            End If
        End Try

    End Function
    ''' <summary>
    ''' Shows an error report of the payments that have at least one invoice flagged
    ''' ToSpecialReport, and exports it as PDF to sReportPath. The report runs only when the folder
    ''' exists or can be created and at least one invoice is flagged.
    ''' </summary>
    Private Sub Visma_ReportPayments(ByVal oBabel As valdeNia.BabelFile, ByVal sReportPath As String, ByVal sHeading As String, ByVal oMyDal As valdeNia.DAL, ByRef sBBDatabase As String)
        ' ---------------------------------------
        ' WE HAVE PLOWED THROUGH ALL THE IMPORTED FILES
        ' PREVIEW ERROR MESSAGE AND LIST OF PAYMENTS
        ' THE PAYMENTS WILL HAVE ERRORS, AND WE HAVE NOT MADE GLParts, DIMS AND PAYMENTS FROM THESE PAYMENTS
        ' ---------------------------------------

        'MODIFIED 29.09.2006

        'Insert into Grensesnitt Pro (BBV6Revisjon) PelnoVik 1.17.0.9

        'Show Payments not qualified for update due to errors, as errors
        ' Part of Import.bas

        Dim oBabelReport As New valdeNia.BabelReport
        Dim oBabelFiles As valdeNia.BabelFiles = New valdeNia.BabelFiles
        Dim oFs As New Scripting.FileSystemObject
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim bNeedReport As Boolean

        ' A missing, non-empty folder is created. If it still does not exist afterwards, the user
        ' is told and no report is made. An empty path skips creation and continues.
        If Not oFs.FolderExists(sReportPath) And sReportPath <> "" Then
            oFs.CreateFolder(sReportPath)
            If Not oFs.FolderExists(sReportPath) Then
                bNeedReport = False
                ' The button the user presses is not read. Either choice skips the report.
                MsgBox(LRS(35221, sReportPath), MsgBoxStyle.OkCancel, "Visma Payment (PelnoVik)")
            Else
                bNeedReport = True
            End If
        Else
            bNeedReport = True
        End If

        oFs = Nothing

        If bNeedReport Then
            ' The flag is reused. From here on it turns True only if some invoice is flagged.
            bNeedReport = False

            For Each oBatch In oBabel.Batches
                For Each oPayment In oBatch.Payments
                    For Each oInvoice In oPayment.Invoices
                        If oInvoice.ToSpecialReport Then
                            bNeedReport = True
                            ' The payment is marked as well as the invoice, so every payment with
                            ' at least one flagged invoice carries the flag at payment level.
                            oPayment.ToSpecialReport = True
                        End If
                    Next oInvoice
                Next oPayment
            Next oBatch
        End If

        If bNeedReport Then

            oBabelReport = New valdeNia.BabelReport

            oBabelReport.ReportNumber = 992
            oBabelReport.Preview = True
            oBabelReport.Heading = sHeading
            oBabelReport.ToPrint = False
            oBabelReport.AskForPrinter = False
            oBabelReport.ToEmail = False
            oBabelReport.ExportType = "PDF"
            oBabelReport.VISMA_ConnectionString = oMyDal.Connectionstring
            oBabelReport.VISMA_BBDB = sBBDatabase
            ' The name is built as the folder, a backslash, the heading, then the current date and
            ' time. Example: folder "C:\Rep" and heading "Errors" give
            ' "C:\Rep\Errors_yyyyMMdd_HHmmss.pdf" with the digits filled in.
            oBabelReport.ExportFilename = sReportPath & "\" & sHeading & "_" & Format(Now, "yyyyMMdd") & "_" & Format(Now, "HHmmss") & ".pdf"
            oBabelReport.BreakLevel = 4
            oBabelReport.PrinterName = ""
            oBabelReport.UseLongDate = False

            ' oBabel is wrapped in a new BabelFiles collection because the report takes a
            ' collection. Because oBabel is passed ByVal, reassigning it here does not change the
            ' caller's variable.
            oBabel = oBabelFiles.VB_AddWithObject(oBabel)
            oBabelReport.BabelFiles = oBabelFiles
            ' added 20.01.2011
            oBabelReport.OwnerForm = frmVisma_Start
            oBabelReport.Special = "ErrorReport"

            oBabelReport.RunReport()

        End If
        oBabelReport = Nothing

    End Sub
    ''' <summary>
    ''' Fills the ByRef outputs from three sources: the EftInf settings row, the export profile that
    ''' matches the client and profile group in columns 8 and 6 of aVismaProfileArray at
    ''' iArrayCounter, and two profile parameters. It returns True on success. It returns False only
    ''' through the folder-check cancel, and throws for every other failure.
    ''' </summary>
    Private Function Visma_RetrieveFileSetupInfo(ByVal oMyDal As valdeNia.DAL, ByVal sSystemDatabase As String, ByVal aVismaProfileArray(,) As String, _
        ByVal iArrayCounter As Integer, ByRef bBackup As Boolean, ByRef iActionHistory As Integer, ByRef iDelDays As Integer, ByRef bSplitReportPerAccount As Boolean, _
        ByRef sFilenameOut1 As String, ByRef sBackupFolder As String, ByRef iProfileID As Integer, ByRef sProfileName As String, ByRef sExportName As String, ByRef sBank As String, ByRef sAdditionalNo As String, ByRef sBBDatabase As String) As Boolean

        'Retrieves from table EftInf:
        '----------------------------
        ' - ActionHistory
        ' - OverwriteSameFilename (for backup of exportfiles). If it is set to 1 (overwrite) then we don't want backupfile (iActionHistory should be zero)
        '   If it is set to 0 (create new file), then we can have both a backupfile or not.
        ' - Splitt per konto

        Dim sSQL As String
        Dim i As Integer
        Dim bOK As Boolean
        Dim iPos As Integer

        bOK = False

        Try

            ' The bits of BankProc are split into flags by SQL. Example: BankProc = 40 (32 + 8)
            ' gives OverwriteFile 1 and SplitReportPerAccount 1, so bBackup becomes False and the
            ' report is split per account.
            sSQL = "SELECT ActHst AS ActionHistory, case when BankProc & 8 = 8 then 1 else 0 end as OverwriteFile, case when BankProc & 32 = 32 then 1 else 0 end as SplitReportPerAccount FROM " & sSystemDatabase & ".dbo.EftInf WHERE PK = 2"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows Then
                    i = 0
                    Do While oMyDal.Reader_ReadRecord
                        i = i + 1
                        If i = 1 Then
                            ' A stored value of 0 is replaced by 10 below, and iDelDays later
                            ' copies the adjusted value.
                            iActionHistory = CInt(oMyDal.Reader_GetString("ActionHistory"))
                            If iActionHistory = 0 Then
                                ' Set default to 10 days
                                iActionHistory = 10
                            End If
                            ' Reader_GetString returns text, so the flag is compared with the
                            ' string "0". Overwriting files means no backup is kept.
                            If oMyDal.Reader_GetString("OverwriteFile") = "0" Then
                                bBackup = True
                            Else
                                bBackup = False
                            End If
                            If oMyDal.Reader_GetString("SplitReportPerAccount") = "0" Then
                                bSplitReportPerAccount = False
                            Else
                                bSplitReportPerAccount = True
                            End If

                        End If
                    Loop

                    ' Only the first row was applied, but more than one settings row is still
                    ' rejected, as is an empty result below.
                    If i > 1 Then
                        Throw New Exception("35209 Visma_RetrieveFileSetupInfo" & vbCrLf & LRS(35209, sSQL, i.ToString))
                    End If
                Else
                    Throw New Exception("35209 Visma_RetrieveFileSetupInfo" & vbCrLf & LRS(35209, sSQL, "0"))
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            ' The reader is closed before the profile query reuses the DAL.
            oMyDal.Reader_Close()

            ' Find the name of an export profile defined in PelnoVik and belonging to this payment type

            sSQL = "SELECT P.Path_File, P.ProfileID, PG.Name, P.ProfileName FROM " & sBBDatabase & ".dbo.bbClient C, " & sBBDatabase & ".dbo.bbProfile P, " & sBBDatabase & ".dbo.bbProfileGroup PG WHERE C.ClientID = " & aVismaProfileArray(8, iArrayCounter) & " AND PG.ProfileGroupID = " & aVismaProfileArray(6, iArrayCounter) & " AND PG.ProfileGroupID = C.ProfileGroupID AND PG.ProfileGroupID = P.ProfileGroupID AND P.Export = 'True'"

            ' Only profiles with Export = 'True' are considered. If several match, each row
            ' overwrites the outputs, so the last row read supplies the path, ID and names used
            ' below.
            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then

                If oMyDal.Reader_HasRows Then

                    Do While oMyDal.Reader_ReadRecord
                        sFilenameOut1 = oMyDal.Reader_GetString("Path_File")
                        iProfileID = CInt(oMyDal.Reader_GetString("ProfileID"))
                        sProfileName = oMyDal.Reader_GetString("Name")
                        sExportName = oMyDal.Reader_GetString("ProfileName")
                        ' Then check for a valid path
                        If Not EmptyString(sFilenameOut1) Then
                            ' sSQL is cleared so that an exception raised by CheckFolder is
                            ' rethrown without an unrelated SQL text appended.
                            sSQL = ""
                            i = vb_Utils.CheckFolder(sFilenameOut1, vb_Utils.ErrorMessageType.Use_ERR_Raise, True, "", True, False)
                            ' A CheckFolder result above 5 cancels the run. iPelnoVikCancel is
                            ' set to -1 and False is returned without an exception; this is the
                            ' only way the function returns False.
                            If i > 5 Then
                                iPelnoVikCancel = -1
                                bOK = False
                                oMyDal.Reader_Close()
                                Exit Function
                            End If
                        End If

                    Loop
                Else
                    Throw New Exception("35209 Visma_RetrieveFileSetupInfo" & vbCrLf & LRS(35209, sSQL, "0"))
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

            ' iProfileID now belongs to the last profile row read, and both parameter lookups
            ' below use it.
            oMyDal.Reader_Close()

            'Retrieve company no in Visma
            sSQL = "SELECT Value FROM " & sBBDatabase & ".dbo.bbParameter WHERE ProfileID = " & Trim(Str(iProfileID)) & " AND BB_ID = 'pmtBank'"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then

                If oMyDal.Reader_HasRows Then

                    ' Only the first row is read. When the parameter is missing, sBank keeps the
                    ' value the caller passed in.
                    oMyDal.Reader_ReadRecord()
                    sBank = oMyDal.Reader_GetString("Value")

                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            oMyDal.Reader_Close()

            'Retrieve customerno
            sSQL = "SELECT Value FROM " & sBBDatabase & ".dbo.bbParameter WHERE ProfileID = " & Trim(Str(iProfileID)) & " AND BB_ID = 'pmtCustomerNo'"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then

                If oMyDal.Reader_HasRows Then

                    oMyDal.Reader_ReadRecord()
                    ' When pmtCustomerNo is missing, sAdditionalNo keeps the value the caller
                    ' passed in.
                    sAdditionalNo = oMyDal.Reader_GetString("Value")

                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            oMyDal.Reader_Close()

            'Make a possible backupfolder
            iPos = InStrRev(sFilenameOut1, "\", , CompareMethod.Text)
            ' change 08.09.2011
            sBackupFolder = Mid$(sFilenameOut1, 1, iPos) & "Visma Payment (PelnoVik)_BACKUP"

            ' By now sBackupFolder is the folder part of sFilenameOut1 plus a fixed subfolder
            ' name. Example: "C:\Out\pay.txt" has its last backslash at position 7, so the folder
            ' becomes "C:\Out\" followed by that name. A path without a backslash gives position 0
            ' and leaves the name alone. iDelDays takes iActionHistory after the 0-to-10 default.
            iDelDays = iActionHistory

            bOK = True

        Catch ex As Exception
            bOK = False
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_RetrieveFileSetupInfo" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_RetrieveFileSetupInfo" & vbCrLf & ex.Message)
            End If
        End Try

        Visma_RetrieveFileSetupInfo = bOK

    End Function
    ''' <summary>
    ''' Reads the backup settings from the same EftInf row as Visma_RetrieveFileSetupInfo. Here a
    ''' stored ActionHistory of 0 is kept as 0 in iDelDays, and no row count is checked. It returns
    ''' True whenever it returns. Failures throw.
    ''' </summary>
    Private Function Visma_RetrieveBackupInfo(ByVal oMyDal As valdeNia.DAL, ByVal sSystemDatabase As String, ByRef bBackup As Boolean, ByRef iDelDays As Integer) As Boolean

        'Retrieves from table EftInf:
        '----------------------------
        ' - ActionHistory
        ' - OverwriteSameFilename (for backup of clientfiles). If it is set to 1 (overwrite) then we don't want backupfile (iActionHistory should be zero)
        '   If it is set to 0 (create new file), then we can have a backupfile
        Dim sSQL As String
        Dim bOK As Boolean = False

        Try

            sSQL = "SELECT ActHst AS ActionHistory, case when BankProc & 8 = 8 then 1 else 0 end as OverwriteFile FROM " & sSystemDatabase & ".dbo.EftInf WHERE PK = 2"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows Then
                    ' Only the first row is read. With no rows, bBackup and iDelDays keep the
                    ' caller's values, and the function still returns True.
                    oMyDal.Reader_ReadRecord()
                    iDelDays = CInt(oMyDal.Reader_GetString("ActionHistory"))
                    If oMyDal.Reader_GetString("OverwriteFile") = "0" Then
                        bBackup = True
                    Else
                        bBackup = False
                    End If
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            oMyDal.Reader_Close()

            bOK = True

        Catch ex As Exception
            bOK = False
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_RetrieveBackupInfo" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_RetrieveBackupInfo" & vbCrLf & ex.Message)
            End If
        End Try

        Visma_RetrieveBackupInfo = bOK

    End Function
    ''' <summary>
    ''' Returns the EftKey of the settings row as the system user name. An empty key becomes
    ''' "system". No row at all gives "", and failures throw.
    ''' </summary>
    Private Function Visma_RetrieveSystemUser(ByVal oMyDal As valdeNia.DAL, ByVal sSystemDatabase As String) As String

        'Retrieve a possible system user from EftInf.
        Dim sSQL As String
        Dim sSystemUser As String

        sSystemUser = ""

        Try

            sSQL = "SELECT EftKey AS SystemUser FROM " & sSystemDatabase & ".dbo.EftInf WHERE PK = 2"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows Then
                    oMyDal.Reader_ReadRecord()
                    ' This is read from the first row only, and any further rows are ignored.
                    sSystemUser = oMyDal.Reader_GetString("SystemUser")

                    If sSystemUser = "" Then
                        sSystemUser = "system"
                    End If
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            oMyDal.Reader_Close()

        Catch ex As Exception
            sSystemUser = ""
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_RetrieveSystemUser" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_RetrieveSystemUser" & vbCrLf & ex.Message)
            End If

        End Try

        Visma_RetrieveSystemUser = sSystemUser

    End Function
    ''' <summary>
    ''' Returns the data folder. An empty EftDtP gives %ProgramData%\PelnoVik. A value containing
    ''' %PROGRAMDATA% (in any case) has it expanded and "\PelnoVik" appended. Any other value is
    ''' used unchanged.
    ''' </summary>
    Public Function Visma_RetrieveProgramDataPelnoVik(ByVal oMyDal As valdeNia.DAL, ByVal sSystemDatabase As String) As String
        'Get the path to where PelnoVik-files are stored - BB_DATA.
        'Retrieve programdata from EftInf.EftDtP
        Dim sVismaProgramData As String
        Dim sSQL As String
        Dim i As Integer

        sVismaProgramData = ""

        Try

            sSQL = "SELECT EftDtP AS VismaProgramdata FROM " & sSystemDatabase & ".dbo.EftInf WHERE PK = 2"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows Then
                    ' The rows are counted so that a duplicate settings row can be reported. The
                    ' loop still keeps the last row's value.
                    i = 0
                    Do While oMyDal.Reader_ReadRecord
                        i = i + 1
                        sVismaProgramData = oMyDal.Reader_GetString("VismaProgramData")
                    Loop
                    If i > 1 Then
                        ' More than one row only shows a message. Processing continues with the
                        ' value from the last row.
                        MsgBox(LRS(35296) & " " & sSystemDatabase & ".dbo.EftInf.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Visma Payment PelnoVik")
                    End If
                Else
                    ' When there is no row, a message is shown and the empty value falls through
                    ' to the default folder below.
                    MsgBox(LRS(35296) & " " & sSystemDatabase & ".dbo.EftInf.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Visma Payment PelnoVik")
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            oMyDal.Reader_Close()

            If EmptyString(sVismaProgramData) Then
                'Terminate the BB_DATA from programdata
                sVismaProgramData = Environ("Programdata") & "\PelnoVik"
            Else
                If InStr(1, sVismaProgramData, "%PROGRAMDATA%", CompareMethod.Text) > 0 Then
                    ' replace %PROGRAMDATA% with the user profile data
                    sVismaProgramData = Replace(sVismaProgramData, "%PROGRAMDATA%", Environ("Programdata"), , , CompareMethod.Text) & "\PelnoVik"
                End If
            End If

        Catch ex As Exception

            ' The value is cleared for completeness, but the exception that follows means the
            ' caller never receives it.
            sVismaProgramData = ""
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_RetrieveProgramdata" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_RetrieveProgramdata" & vbCrLf & ex.Message)
            End If
        End Try

        Visma_RetrieveProgramDataPelnoVik = sVismaProgramData

    End Function

    ''' <summary>
    ''' Maps an export format code to the internal format ID used when loading files. Supported
    ''' codes return a positive ID, and several codes can share one ID. Every unsupported or unknown
    ''' code shows the user a message naming the format and returns -99.
    ''' </summary>
    Private Function Visma_ConvertExportFormatID(ByVal lCXid As Long) As Long
        Dim iPelnoVik_FormatID As Long
        Dim sExportFormat As String
        ' The format text is used only in the message for unsupported codes.
        sExportFormat = ""

        Select Case lCXid
            ' Visma Telepay (NO)
            Case 1000
                sExportFormat = "Telepay 2.01 (NO)"
                iPelnoVik_FormatID = 33
                ' Visma BBS (NO)
            Case 1001
                sExportFormat = "BBS (NO)"
                iPelnoVik_FormatID = 106
            Case 1034    ' Added eFaktura 07.03.2018
                sExportFormat = "EFaktura (NO)"
                iPelnoVik_FormatID = -1
                ' Visma BGC (SE)
            Case 1002
                sExportFormat = "Bankgirot (SE)"
                iPelnoVik_FormatID = 10
                ' Visma Plusgiro (SE)
            Case 1003
                sExportFormat = "PlusGirot (SE)"
                iPelnoVik_FormatID = 104
                ' Visma SISU BGC i Telepay-format. Load to PelnoVik as BGC (SE)
            Case 1008
                sExportFormat = "SISU BGC (SE)"
                iPelnoVik_FormatID = 10
                ' Visma SISU SEB (SE)
            Case 1021
                sExportFormat = "SISU SEB (SE)"
                iPelnoVik_FormatID = 107
                ' Visma SPISU (SE)
            Case 1022
                sExportFormat = "SPISU (SE)"
                iPelnoVik_FormatID = -1
                ' Visma Autogiro (SE)
            Case 1031
                sExportFormat = "Autogiro (SE)"
                iPelnoVik_FormatID = -1
                ' Visma BS PBS (DK)
            Case 1016
                sExportFormat = "BS PBS (DK)"
                iPelnoVik_FormatID = -1
                ' Visma Danske Bank (DK)
            Case 1009
                sExportFormat = "Danske Bank (DK)"
                iPelnoVik_FormatID = 30 ' DK.DanskeBank
                ' Visma ERH BEC (DK)
            Case 1024
                sExportFormat = "ERH BEC (DK)"
                iPelnoVik_FormatID = -1
                ' Visma JyskeNettBank (DK)
            Case 1019
                sExportFormat = "JyskeNettBank (DK)"
                iPelnoVik_FormatID = -1
                ' Visma Jyske Bank (DK)
            Case 1010
                sExportFormat = "Jyske Bank (DK)(Script)"
                iPelnoVik_FormatID = -1
                ' Visma Portalbank (DK)
            Case 1006
                sExportFormat = "Portalbank (DK)"
                iPelnoVik_FormatID = -1
                ' Visma Sydbank (DK)
            Case 1011
                sExportFormat = "Sydbank (DK)"
                iPelnoVik_FormatID = -1
                ' Visma Unitel (DK)
            Case 1007
                sExportFormat = "Unitel (DK)"
                iPelnoVik_FormatID = 14 'DK.UniTel
                ' Visma Finnish Formats (FI)
            Case 1005
                sExportFormat = "Finnish Formats (FI)"
                iPelnoVik_FormatID = -1
                ' Visma DTAUS-DTAZV (DE)
            Case 1032
                sExportFormat = "DTAUS-DTAZV (DE)"
                iPelnoVik_FormatID = -1
            ' Unknown codes get a localized "unknown" text so that the message still has a format
            ' name to show.
            Case Else
                sExportFormat = LRS(35237)  ' Format unknown
                iPelnoVik_FormatID = -1
        End Select

        ' -1 marks an unsupported format inside this function. Callers receive -99 instead.
        ' Example: 1022 sets -1, shows the message for "SPISU (SE)" and returns -99.
        If iPelnoVik_FormatID = -1 Then
            MsgBox(LRS(35195, sExportFormat) & vbCrLf & LRS(35196), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Visma_ConvertExportFormatID")
            iPelnoVik_FormatID = -99
        End If

        Visma_ConvertExportFormatID = iPelnoVik_FormatID

    End Function

End Module

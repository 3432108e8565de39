' Connects exported payment results back to the company databases and makes sure the database
' views those exports rely on exist. Visma_FindDatabaseName turns a company number into a database
' name. Visma_CheckIfBBViewsExists uses it for every company that has no row in bbUpdatedViews
' yet, and creates missing views there. Visma_UpdateStatusToExported walks the exported file tree
' and writes status back to the BPmt header and BPmtLn line rows. It calls Visma_FindDatabaseName
' whenever the company changes, Visma_RetrieveErrorText for the RetCd text, and Visma_SqlText for
' every quoted value. The callers pass in the DAL connections, and the module keeps no state of
' its own.
Option Strict Off
Option Explicit On

Partial Module Start

#Region "Visma Payment"
    ''' <summary>
    ''' Returns the database name for a company number, and only when that database exists on the
    ''' server, unless bMustExist is False.
    ''' </summary>
    Private Function Visma_FindDatabaseName(ByVal sFrmNo As String, Optional ByVal bMustExist As Boolean = True) As String
        Dim sSQL As String
        Dim sFolder As String
        Dim sBBDatabase As String
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sUID As String, sPWD As String, sIntegratedSecurity As String
        Dim sName As String, sBBInstance As String
        ' Retreive PelnoVik-options from VismaFKOptions.xml - user ID and datafolder to connect to BB-db
        Dim oCommandline As New VismaCommandLine
        sUID = oCommandline.User
        sIntegratedSecurity = oCommandline.UID
        sPWD = oCommandline.PWD
        sBBInstance = oCommandline.Instance
        oCommandline = Nothing

        ' A new connection is opened on every call and closed before returning. A caller that
        ' loops over companies therefore connects once per lookup.
        oMyDal = ConnectToVismaBusinessDB(False, sBBDatabase, True, "")
        ' Company numbers shorter than four characters are left-padded with zeros. For example,
        ' "12" gives "F0012" and "7" gives "F0007". Longer numbers are used as they are, so
        ' "12345" gives "F12345". An empty number gives "F0000".
        If Len(sFrmNo) < 4 Then
            sName = "F" & StrDup(4 - Len(sFrmNo), "0") & sFrmNo
        Else
            sName = "F" & sFrmNo
        End If
        ' The name is matched against the server's database list. A missing database raises 35300
        ' when bMustExist is set, and a failed query throws.
        sSQL = "SELECT name FROM master.sys.databases WHERE name = N'" & Visma_SqlText(sName) & "'"
        oMyDal.SQL = sSQL
        ' With bMustExist False, a missing database is not reported, and the built name is
        ' returned anyway. Callers that pass False must check existence themselves.
        If oMyDal.Reader_Execute Then
            If oMyDal.Reader_HasRows Then
                ' OK
            ElseIf bMustExist Then
                Err.Raise(35300, "Visma_FindDatabaseName", LRS(35300, sName))
            End If
        Else
            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

        oMyDal.Close()
        oMyDal = Nothing

        ' The returned name depends only on sFrmNo. The query above only decides whether the call
        ' raises.
        Visma_FindDatabaseName = sName
    End Function
    ''' <summary>
    ''' Makes sure the system-database views exist, then visits every company in Frm that has no row
    ''' in bbUpdatedViews. For each one whose database exists and lacks the BB_BPmtLn view, it
    ''' creates the company views, showing progress on whichever form is passed. oMyDal holds the
    ''' open company reader while oMyDal2 runs the per-company queries, which is why two connections
    ''' are needed. sBBDatabase must name the database that holds bbUpdatedViews. It returns True
    ''' whenever it returns at all, because every failure leaves as an exception.
    ''' </summary>
    Public Function Visma_CheckIfBBViewsExists(ByVal oMyDal As valdeNia.DAL, ByVal oMyDal2 As valdeNia.DAL, ByVal sSystemDatabase As String, ByRef sBBDatabase As String, _
    ByVal sUID As String, ByVal sPWD As String, ByVal sInstance As String, Optional ByVal bAlwaysCreate As Boolean = False, _
    Optional ByRef frmSetup As frmVisma_Setup = Nothing, Optional ByRef frmStart As frmVisma_Start = Nothing) As Boolean
        Dim sSQL As String
        Dim sSQLSysView As String
        Dim lFrmNo As Long
        Dim sFrmSelDB As String
        Dim bOK As Boolean, bEmpty As Boolean
        Dim bDatabaseFound As Boolean
        Dim iTotalFrms As Integer
        Dim bCreateMsg As Boolean
        Dim iCounted As Integer

        ' iCounted drives the progress bar, and iTotalFrms is its denominator. Both start at zero
        ' so that a run with nothing to create never touches the bars.
        iCounted = 0
        iTotalFrms = 0
        Try

            ' XOKNET 20.06.2013
            'Make optional in case connection to special databases
            ' Updated 20.06.2013
            ' When creating DB views, using special FRM-database.
            ' Here we may check for each FRM-database if there exists a BB-View
            ' If not, then Create view for that FRM-number.

            bOK = True
            bCreateMsg = True

            ' bAlwaysCreate rebuilds the system views unconditionally. Otherwise the presence of
            ' the BB_ETFInf view is taken as proof that the system views were already created.
            If bAlwaysCreate Then
                Visma_CreateBBSystemdatabaseViews(sUID, sPWD, sInstance, False, sSystemDatabase)
            Else
                sSQLSysView = "SELECT * FROM " & sSystemDatabase & ".sys.views WHERE name = 'BB_ETFInf'"
                oMyDal.SQL = sSQLSysView
                If oMyDal.Reader_Execute() Then
                    If oMyDal.Reader_HasRows Then

                    Else
                        ' If the sysview do not exist, then we will create them
                        Visma_CreateBBSystemdatabaseViews(sUID, sPWD, sInstance, False, sSystemDatabase)
                    End If
                Else
                    Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                End If
            End If
            ' The reader is closed on both paths, so the next statements can reuse oMyDal.
            oMyDal.Reader_Close()
            ' Emptying bbUpdatedViews makes every company in Frm count as not yet processed. The
            ' queries below then return all of them, and each company's views are recreated.
            If bAlwaysCreate = True Then
                'If bAlwaysCreate then all FRM-views are to be recreated. Must thus be removed from the
                ' bbUpdatedViews-table
                sSQL = "DELETE FROM " & sBBDatabase & ".dbo.bbUpdatedViews"
                oMyDal.SQL = sSQL
                If oMyDal.ExecuteNonQuery Then


                Else
                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                End If
            End If
            ' Table for updated views
            sSQL = "SELECT Count(*) AS Occurance FROM " & sBBDatabase & ".dbo.bbUpdatedViews"
            ' The row count in bbUpdatedViews decides bEmpty. An empty table means no company
            ' views have ever been built, and the missing-database message below is shown only in
            ' that case.
            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute() Then

                If oMyDal.Reader_HasRows Then
                    ' will not be empty if bbViews are updated/created earlier
                    Do While oMyDal.Reader_ReadRecord
                        ' Count(*) always returns exactly one row, so the loop runs once. For
                        ' example, a count of 0 sets bEmpty True, and a count of 5 sets it False.
                        If CDbl(oMyDal.Reader_GetString("Occurance")) > 0 Then
                            ' Occurance > 0
                            bEmpty = False
                        Else
                            bEmpty = True
                        End If
                    Loop
                Else
                    bEmpty = True
                End If

            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            oMyDal.Reader_Close()

            ' The same NOT EXISTS filter as the list query below, counted first so that progress
            ' can be shown as a percentage of the companies still to process.
            sSQL = "SELECT Count(*) AS Occurance FROM " & sSystemDatabase & ".dbo.Frm F " & _
            "WHERE not EXISTS (Select * " & _
            "FROM  " & sBBDatabase & ".dbo.bbUpdatedViews BB Where BB.FrmNo = F.Frmno)"
            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute() Then

                If oMyDal.Reader_HasRows Then
                    Do While oMyDal.Reader_ReadRecord
                        ' Only one row comes back, so the last assignment holds the total. If the
                        ' count is 0, the list query below also returns no rows, and no division
                        ' by zero happens.
                        iTotalFrms = CInt(oMyDal.Reader_GetString("Occurance"))
                    Loop
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            oMyDal.Reader_Close()

            ' Lists the companies from Frm that are still missing from bbUpdatedViews. The loop
            ' below keeps this reader open on oMyDal for its whole run.
            sSQL = "SELECT FrmNo FROM " & sSystemDatabase & ".dbo.Frm F " & _
            "WHERE not EXISTS (Select * " & _
            "FROM  " & sBBDatabase & ".dbo.bbUpdatedViews BB Where BB.FrmNo = F.Frmno)"

            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute() Then

                If oMyDal.Reader_HasRows Then
                    ' Loop for each of the found FRMNumbers
                    ' 27.09.2013 We cannot look for FRM-Numbers bound to BankAccounts and Banks, since for CN-Trans
                    ' The FRmNo may not be in use as BANKNO
                    Do While oMyDal.Reader_ReadRecord

                        ' FrmNo is read as text and converted with CLng. A non-numeric value
                        ' throws and ends the whole run through the Catch below.
                        lFrmNo = CLng(oMyDal.Reader_GetString("FrmNo"))

                        ' Find dbAlias; a company without a database is told of below and passed over
                        sFrmSelDB = Visma_FindDatabaseName(lFrmNo.ToString, False)

                        ' This existence check is done here because the lookup above was told not
                        ' to raise for a missing database. It runs on oMyDal2 so that the company
                        ' reader on oMyDal stays open.
                        sSQL = "SELECT name FROM master.sys.databases WHERE name = N'" & sFrmSelDB & "'"
                        oMyDal2.SQL = sSQL

                        ' The flag is reset for each company, so a missing database only skips
                        ' that one company.
                        bDatabaseFound = False
                        If oMyDal2.Reader_Execute() Then

                            If oMyDal2.Reader_HasRows Then
                                ' database found !
                                bDatabaseFound = True
                                oMyDal2.Reader_Close()
                            Else
                                ' Database not found !
                                If bEmpty Then
                                    ' The information message appears only on a first build, when
                                    ' bbUpdatedViews was empty. On later runs, a company without a
                                    ' database is skipped silently.
                                    MsgBox(LRS(35232, sSystemDatabase, sFrmSelDB) & vbCrLf & LRS(35233) & vbCrLf & LRS(35234), MsgBoxStyle.Information)
                                    oMyDal2.Reader_Close()
                                End If
                            End If

                        Else
                            Throw New Exception(LRSCommon(45002) & oMyDal2.ErrorMessage)
                        End If

                        If bDatabaseFound Then
                            ' Linked Database (instance)
                            sSQL = "SELECT * FROM " & sFrmSelDB & ".sys.views WHERE name = 'BB_BPmtLn'"
                            oMyDal2.SQL = sSQL

                            If oMyDal2.Reader_Execute() Then

                                ' The view is left as is only when it exists and no rebuild was
                                ' asked for. With bAlwaysCreate, every company with a database
                                ' gets its views recreated.
                                If oMyDal2.Reader_HasRows And Not bAlwaysCreate Then
                                    ' View found
                                Else
                                    ' bCreateMsg makes the progress bars visible and sets the
                                    ' status text once, on the first company that actually needs
                                    ' views. Companies whose views already exist never show the
                                    ' bar.
                                    If bCreateMsg Then
                                        iCounted = 0
                                        bCreateMsg = False
                                        If Not frmSetup Is Nothing Then
                                            frmSetup.prgActionProgress.Visible = True
                                        End If
                                        If Not frmStart Is Nothing Then
                                            frmStart.prgActionProgress.Visible = True
                                            frmStart.txtStatus.Text = LRS(35182)
                                        End If
                                        System.Windows.Forms.Application.DoEvents()
                                    End If
                                    ' The count grows only for companies whose views are created,
                                    ' so the bar may stop short of 100 when some companies are
                                    ' skipped.
                                    iCounted = iCounted + 1
                                    If Not frmSetup Is Nothing Then
                                        ' The percentage is rounded by CInt. For example, 3 of 8
                                        ' gives 37.5, which becomes 38, and 8 of 8 gives 100.
                                        frmSetup.prgActionProgress.Value = CInt((iCounted / iTotalFrms) * 100)
                                    End If
                                    If Not frmStart Is Nothing Then
                                        frmStart.prgActionProgress.Value = CInt((iCounted / iTotalFrms) * 100)
                                    End If
                                    ' DoEvents lets the form repaint the bar before the possibly
                                    ' long view creation starts.
                                    System.Windows.Forms.Application.DoEvents()
                                    'Create BB_BPmtViews for the relevant FrmNo, in its own database
                                    Visma_CreateBBFrmViews(oMyDal2, sSystemDatabase, sBBDatabase, lFrmNo, sUID, sPWD, sInstance, sFrmSelDB)
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002) & oMyDal2.ErrorMessage)
                            End If
                            ' The company reader on oMyDal2 is closed after each view check, so
                            ' the next company's database query can run.
                            oMyDal2.Reader_Close()
                        End If
                    Loop

                Else
                    ' No FrmNo without BB-views
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            oMyDal.Reader_Close()

        Catch ex As Exception

            ' The error is rethrown with the last SQL text attached, so the caller sees which
            ' statement was being built or run when the failure happened.
            bOK = False
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_CheckIfBBViewsExists" & vbCrLf & Err.Description & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_CheckIfBBViewsExists" & vbCrLf & Err.Description)
            End If

        End Try

        ' Reached only when no exception occurred, so the result here is always True.
        Visma_CheckIfBBViewsExists = bOK

    End Function
    ''' <summary>
    ''' Writes the export outcome back for every invoice of the files whose Visma_ProfileID matches
    ''' sExportID. For each payment number it unlocks the BPmt header, sets each BPmtLn line to a
    ''' status chosen from the invoice status code, and, for lines treated as exported, marks the
    ''' header as sent once. oMyDal runs reads and the isolation setting, while oMyDalUpdate runs
    ''' every UPDATE. Any failed statement, or any update that does not touch exactly the expected
    ''' rows, throws with the SQL attached.
    ''' </summary>
    Private Function Visma_UpdateStatusToExported(ByRef oBabelFiles As valdeNia.BabelFiles, ByVal oMyDal As valdeNia.DAL, ByVal oMyDalUpdate As valdeNia.DAL, _
    ByVal sUser As String, ByVal sExportID As String) As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim bOK As Boolean = False
        Dim lPreviousBPmtNo As Long
        Dim sSQL As String
        Dim sPreviousFrmNo As String
        Dim sFrmNo As String
        Dim sFromDBName As String
        Dim sBPmtNo As String
        Dim sLnNo As String
        Dim sOpType As String
        Dim sError As String
        Dim sLnSt As String
        Dim sSQLError As String
        Dim sTable As String
        Dim sEntNo As String
        Dim sJNo As String
        Dim bFirst As Boolean
        Dim iCounterJNoEntNo As Integer
        Dim sDummy As String

        Try

            ' These trackers key off consecutive invoices. A new company triggers a database
            ' lookup, and a new payment number triggers the header unlock and resets bFirst. The
            ' starting values cannot match any real payment, so the first invoice always triggers
            ' both.
            lPreviousBPmtNo = 0
            sPreviousFrmNo = "-1"
            bFirst = True

            ' Prepare UpdateSeparate, to usse RemoveLeadingCharacters
            sDummy = "0"
            ' The export ID is passed through RemoveLeadingCharacters with "0", and the user name
            ' has its quotes doubled once here, because it is spliced into every UPDATE below.
            sExportID = RemoveLeadingCharacters(sExportID, sDummy)
            sUser = Visma_SqlText(sUser)

            ' 12.11.2015 Add Transactionisolation read uncommitted - avoid deadlocks when updating BPmt
            oMyDal.SQL = "set transaction isolation level read uncommitted"
            ' A SET statement reports -1 affected rows through ADO.NET, so any other count is
            ' treated as a failure.
            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected <> -1 Then
                    Throw New Exception(vbCrLf & LRS(35307, "'uncomitted'") & vbCrLf & "Visma_UpdateStatusToExported")
                End If
            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If


            For Each oBabelFile In oBabelFiles
                ' XokNet 05.06.2013
                ' Only check files with right ExportID
                If oBabelFile.Visma_ProfileID = sExportID Then

                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' 19.09.2016
                            ' Find and skip claimed placeholder
                            ' Updated by Visma-novaprogrammet, 17.09.2016 to give 99 as Code on claimed placeholder
                            If oPayment.Visma_StatusCode <> "99" Then
                                For Each oInvoice In oPayment.Invoices
                                    ' XOKNET: 10.09.2013
                                    ' put next line in sub
                                    Call Visma_InterpretREF_Own(oInvoice.REF_Own, sFrmNo, sOpType, sBPmtNo, sLnNo)
                                    ' The CLng round trip normalises the numbers parsed from
                                    ' REF_Own. For example, "000123" becomes "123", which is the
                                    ' form used both in the SQL and in the comparison with
                                    ' lPreviousBPmtNo. Non-numeric text throws.
                                    sBPmtNo = CLng(sBPmtNo).ToString
                                    sLnNo = CLng(sLnNo).ToString


                                    ' The lookup is done with bMustExist left True, so a company
                                    ' with no database raises before any update runs for it.
                                    If sPreviousFrmNo <> sFrmNo Then
                                        sPreviousFrmNo = sFrmNo
                                        sFromDBName = Visma_FindDatabaseName(sFrmNo)
                                        ' May be different DB per FrmNo
                                        sTable = sFromDBName
                                    End If
                                    ' The comparison is on the payment number only. The header is
                                    ' unlocked once for each run of consecutive invoices that
                                    ' share a BPmtNo, and bFirst lets that run's PmtSt update
                                    ' happen once as well.
                                    If lPreviousBPmtNo <> CDbl(sBPmtNo) Then
                                        bFirst = True
                                        ' Update BPmt.LckSt = 0
                                        ' 21.02.2018 - added ChDTm, ChTm and ChUsr
                                        sSQL = "UPDATE " & sTable & ".dbo.BPmt SET LckSt = 0, ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), " & _
                                        "ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & sUser & _
                                        "' WHERE BPmtNo = " & sBPmtNo

                                        ' ChDt is built from style 112 as yyyymmdd, for example
                                        ' "20240131". ChTm takes the first five characters of
                                        ' style 114 and drops the colon, so 14:37 becomes "1437".
                                        ' Both use the server clock.
                                        oMyDalUpdate.SQL = sSQL

                                        If oMyDalUpdate.ExecuteNonQuery Then
                                            ' Exactly one header row must match. Zero or several
                                            ' rows abort the whole run.
                                            If oMyDalUpdate.RecordsAffected <> 1 Then
                                                Throw New Exception("35211 " & "Visma_UpdateStatusToExported" & vbCrLf & LRS(35211, sSQL, oMyDalUpdate.RecordsAffected.ToString))
                                            End If
                                            lPreviousBPmtNo = CLng(sBPmtNo)
                                        Else
                                            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                        End If
                                    End If
                                    ' Status codes 99, 98 and 97 are handled as lines that were
                                    ' not exported. They get a non-exported line status, and the
                                    ' flag set on their open transaction is cleared. All other
                                    ' codes fall to the exported branch below.
                                    If oInvoice.Visma_StatusCode = "99" Or oInvoice.Visma_StatusCode = "98" Or oInvoice.Visma_StatusCode = "97" Then
                                        ' For placeholder and unmatched (local matching)
                                        ' - remove error from database
                                        ' Updated 23.04.2014 - XOKNET
                                        Dim sErrorText As String = ""
                                        ' 99 gives line status 4 with RetCd cleared. 98 gives
                                        ' status 4 with the error text. 97 gives status 10 with
                                        ' the error text. The text is cut to 249 characters before
                                        ' its quotes are doubled.
                                        If oInvoice.Visma_StatusCode = "99" Then
                                            ' OK - seen as baseconvert.
                                            sLnSt = "4"
                                            sErrorText = ", RetCd = ''"
                                        ElseIf oInvoice.Visma_StatusCode = "98" Then
                                            ' Unmatched
                                            sLnSt = "4"
                                            sErrorText = ", RetCd = '" & Visma_SqlText(Left(Visma_RetrieveErrorText(oInvoice, sLnSt), 249)) & "'"
                                        Else
                                            ' Not processed.
                                            sLnSt = "10"
                                            sErrorText = ", RetCd = '" & Visma_SqlText(Left(Visma_RetrieveErrorText(oInvoice, sLnSt), 249)) & "'"
                                        End If

                                        ' The LnSt = 1 filter means that only lines still at
                                        ' status 1 change. A line already moved on matches zero
                                        ' rows and throws.
                                        If sLnSt <> "1" Then
                                            sSQL = "UPDATE " & sTable & ".dbo.BPmtLn SET LnSt = " & sLnSt & ", LckSt = 0" & sErrorText & _
                                            ", ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & sUser & _
                                            "' WHERE BPmtNo = " & sBPmtNo & " AND LnNo = " & sLnNo & " AND LnSt = 1 "

                                            oMyDalUpdate.SQL = sSQL

                                            If oMyDalUpdate.ExecuteNonQuery Then
                                                If oMyDalUpdate.RecordsAffected <> 1 Then
                                                    Throw New Exception("35211 " & "Visma_UpdateStatusToExported" & vbCrLf & LRS(35211, sSQL, oMyDalUpdate.RecordsAffected.ToString))
                                                End If
                                                lPreviousBPmtNo = CLng(sBPmtNo)
                                            Else
                                                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                            End If
                                        End If

                                        ' NOW - update if Visma has used customeraccountkonto as fromaccount
                                        ' Must remove this, flag in OpCustTr or OpSupTr
                                        ' Reset the DelfromAccount/ExecSaleRemove in the OpCust/OpSupTr
                                        ' find SupNo=0 / SupNo <> 0
                                        sSQL = ""
                                        Dim sClass As String = ""
                                        Dim sFieldname As String = ""
                                        Dim sJNo1 As String
                                        Dim sEntNo1 As String
                                        ' Lines with status 5, 6 or 7 are excluded. Exactly one
                                        ' remaining line must match, or message 35209 is thrown
                                        ' with the number of rows found.
                                        sSQL = "SELECT JNo, EntNo, SupNo, CustNo FROM " & sTable & ".dbo.BPmtLn "
                                        sSQL = sSQL & "WHERE BPmtNo = " & sBPmtNo & " AND LnNo = " & sLnNo & " AND LnSt NOT IN (5, 6, 7)"
                                        oMyDal.SQL = sSQL
                                        If oMyDal.Reader_Execute Then
                                            If oMyDal.Reader_HasRows Then
                                                iCounterJNoEntNo = 0
                                                Do While oMyDal.Reader_ReadRecord


                                                    iCounterJNoEntNo = iCounterJNoEntNo + 1
                                                    ' Only the first row sets the table, field and keys.
                                                    ' A non-zero SupNo selects the supplier table with
                                                    ' ExcRmt, and otherwise the customer table with
                                                    ' DebDir is used.
                                                    If iCounterJNoEntNo = 1 Then
                                                        If oMyDal.Reader_GetString("SupNo") <> "0" Then
                                                            sClass = "OpSupTr"
                                                            sFieldname = "ExcRmt"
                                                        Else
                                                            sClass = "OpCustTr"
                                                            sFieldname = "DebDir"
                                                        End If
                                                        sJNo1 = oMyDal.Reader_GetString("JNo")
                                                        sEntNo1 = oMyDal.Reader_GetString("EntNo")
                                                    End If
                                                Loop
                                                ' Reading every row first and then checking the
                                                ' count lets the error report how many lines
                                                ' matched, not only that there was more than one.
                                                If iCounterJNoEntNo > 1 Then
                                                    Throw New Exception("35209 Visma_UpdateStatusToExported" & vbCrLf & LRS(35209, sSQL, iCounterJNoEntNo.ToString))
                                                End If
                                            Else
                                                Throw New Exception("35209 Visma_UpdateStatusToExported" & vbCrLf & LRS(35209, sSQL, "0"))
                                            End If
                                        Else
                                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                        End If
                                        oMyDal.Reader_Close()

                                        sSQL = ""
                                        ' The open-item table is tried first. If no row there has
                                        ' this JNo and EntNo, the matching closed table is tried
                                        ' instead.
                                        sSQL = "UPDATE " & sTable & ".dbo." & sClass & " SET " & sFieldname & " = 0 "
                                        sSQL = sSQL & "WHERE JNo = " & sJNo1 & " AND EntNo = " & sEntNo1

                                        oMyDalUpdate.SQL = sSQL
                                        If oMyDalUpdate.ExecuteNonQuery Then
                                            ' Any non-zero count on the open table is accepted,
                                            ' and the fallback runs only when the count is exactly
                                            ' 0.
                                            If oMyDalUpdate.RecordsAffected = 0 Then
                                                ' try the other table.
                                                sSQL = ""
                                                If sClass = "OpSupTr" Then
                                                    sClass = "SupTr"
                                                Else
                                                    sClass = "CustTr"
                                                End If
                                                sSQL = "UPDATE " & sTable & ".dbo." & sClass & " SET " & sFieldname & " = 0 "
                                                sSQL = sSQL & "WHERE JNo = " & sJNo1 & " AND EntNo = " & sEntNo1

                                                oMyDalUpdate.SQL = sSQL

                                                If oMyDalUpdate.ExecuteNonQuery Then
                                                    ' On the fallback table, exactly one row must be
                                                    ' updated, and any other count throws.
                                                    If oMyDalUpdate.RecordsAffected <> 1 Then
                                                        Throw New Exception("35006 " & "Visma_UpdateStatusToExported" & vbCrLf & _
                                                            "There should be exactly zero or one record selected when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) found " & oMyDalUpdate.RecordsAffected.ToString & " records.")
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                                End If
                                            End If
                                        Else
                                            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                        End If

                                    Else
                                        ' 14.09.2018 - Bug in BB - RetCode not updated with new text. Moved from below
                                        Dim sErrorText As String = ""

                                        ' For status 90, RetCd is replaced with the current error
                                        ' and warning text. For other codes in this branch, RetCd
                                        ' is left as it was.
                                        If oInvoice.Visma_StatusCode = "90" Then
                                            ' Baseconverted - clear RetCd
                                            sErrorText = ", RetCd = '" & Visma_SqlText(Left(Visma_RetrieveErrorText(oInvoice), 249)) & "'"
                                        End If
                                        ' For this export format, the line also gets the generated
                                        ' payment reference as notification text, and only lines
                                        ' at status 1 or 2 may change. Other formats set status 2
                                        ' on the line with no status filter.
                                        If oBabelFile.ExportFormat = valdeNia.BabelFiles.FileType.Visma Then
                                            ' Add Notificationtext with refnumbers from the different PelnoVik loops
                                            sSQL = "UPDATE " & sTable & ".dbo.BPmtLn SET NtfTxt = '" & Visma_SqlText(oPayment.Ref_Own_PelnoVikGenerated) & "', LnSt = 2, LckSt = 0" & sErrorText & _
                                            ", ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & sUser & _
                                            "' WHERE BPmtNo = " & sBPmtNo & " AND LnNo = " & sLnNo & " AND (LnSt = 1 Or LnSt = 2)"
                                        Else
                                            ' Creditnota in Visma-SE (creating 2 payments from 1 originally
                                            sSQL = "UPDATE " & sTable & ".dbo.BPmtLn SET LnSt = 2, LckSt = 0" & sErrorText & _
                                            ", ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & sUser & _
                                            "' WHERE BPmtNo = " & sBPmtNo & " AND LnNo = " & sLnNo
                                        End If
                                        oMyDalUpdate.SQL = sSQL
                                        If oMyDalUpdate.ExecuteNonQuery Then
                                            ' Both variants must hit exactly one line, or the run
                                            ' stops with message 35211.
                                            If oMyDalUpdate.RecordsAffected <> 1 Then
                                                Throw New Exception("35211 " & "Visma_UpdateStatusToExported" & vbCrLf & LRS(35211, sSQL, oMyDalUpdate.RecordsAffected.ToString))
                                            End If
                                        Else
                                            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                        End If
                                        ' Setting "2" here is what lets the header update below
                                        ' run for exported lines. The non-exported branch leaves
                                        ' sLnSt at 4 or 10, so those lines never mark the header
                                        ' as sent.
                                        sLnSt = "2" 'As long as it should NOT be changed
                                    End If

                                    ' Runs at most once per run of consecutive invoices with the
                                    ' same payment number, because bFirst is only set back to True
                                    ' when the number changes.
                                    If sLnSt = "2" Then
                                        If bFirst Then
                                            ' TrfDt comes from the client clock through
                                            ' Format(Now, "yyyyMMdd"), while the Ch fields use the
                                            ' server clock.
                                            sSQL = "UPDATE " & sTable & ".dbo.BPmt SET PmtSt = 2, TrfDt = " & Format(Now, "yyyyMMdd") & _
                                            ", ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), " & _
                                            "ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & sUser & _
                                            "' WHERE BPmtNo = " & sBPmtNo

                                            oMyDalUpdate.SQL = sSQL

                                            If oMyDalUpdate.ExecuteNonQuery Then
                                                If oMyDalUpdate.RecordsAffected <> 1 Then
                                                    Throw New Exception("35211 " & "Visma_UpdateStatusToExported" & vbCrLf & LRS(35211, sSQL, oMyDalUpdate.RecordsAffected.ToString))
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                            End If
                                            ' Clearing bFirst keeps later exported lines of the
                                            ' same payment from repeating the header update.
                                            bFirst = False
                                        End If
                                    End If

                                Next
                            Else
                                ' Reset StatusCode for Placeholders for those who is not claimed; if more than one placeholder,
                                ' then there is a potensial problem, if a nonclaimed placeholder is placed before a claimed
                                oPayment.StatusCode = "00"
                            End If
                        Next oPayment
                    Next oBatch
                End If
            Next oBabelFile

            ' 12.11.2015 Revert Transactionisolation back to read committed
            oMyDal.SQL = "set transaction isolation level read committed"
            ' Switches the connection back to read committed after all files are processed, with
            ' the same -1 check as before.
            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected <> -1 Then
                    Throw New Exception(LRS(35307, "'comitted'") & vbCrLf & "Visma_UpdateStatusToExported")
                End If
            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

            ' Reached only when every update succeeded, so the function returns True or throws.
            bOK = True

        Catch ex As Exception
            ' Rethrows with the message and the last SQL built, so the failing statement can be
            ' identified.
            bOK = False
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_UpdateStatusToExported" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_UpdateStatusToExported" & vbCrLf & ex.Message)
            End If

        End Try

        Visma_UpdateStatusToExported = bOK

    End Function
    ''' <summary>
    ''' Builds one text from an invoice's error objects. All entries with ErrorType "Error" come
    ''' first, then all "Warning" entries, joined by " ,". For example, errors "A" and "B" with
    ''' warning "C" give "A ,B ,C". With no such entries, nothing is assigned and Nothing is
    ''' returned.
    ''' </summary>
    Private Function Visma_RetrieveErrorText(ByVal oInvoice As valdeNia.Invoice, Optional ByVal sLnSt As String = "") As String
        Dim oErrorObject As valdeNia.ErrorObject
        Dim sRetText As String
        Dim bFirst As Boolean

        bFirst = True
        For Each oErrorObject In oInvoice.ErrorObjects
            ' XNET 11.09.2013
            'Vi har nå en ny kolonnestruktur i Visma Autopost hvor det er kommet en ny kolonne: Kvittering. 
            'Den brukes til å gi tilbakemelding på hvordan betalingen er importert. 
            'Importer til Fakturaavsluttet vil ha tom kvittering, dvs. 
            'dette vil gi grønn avkrysning. Importer til Fakturabehandling vil ha tekst "Importert til Fakturabehandling". 
            'Dette vil typisk være betalinger som ikke er automatisk matchet og som Babel skal matche til faktura. 
            'Andre tekster vil være alle feiltyper som er angitt i sin helhet.

            'Because we want to use Errortext as notificationtext in Visma, the old LnSt-list is no longer valid.
            'Only possible status:
            '2 OK-baseconverted
            '5 Unmatched

            If oErrorObject.ErrorType = "Error" Then
                ' Errortext, starting with one or more engtexts ending up with SEMI-Colons
                If bFirst = False Then
                    ' bFirst is shared by both loops, so the separator is also placed between the
                    ' last error and the first warning.
                    sRetText = sRetText & " ,"
                Else
                    sRetText = sRetText
                    bFirst = False
                End If
                sRetText = sRetText & oErrorObject.ErrorMessage
            End If
        Next oErrorObject

        'Same loop for only warnings
        For Each oErrorObject In oInvoice.ErrorObjects
            ' Entries whose ErrorType is neither "Error" nor "Warning" are left out of the text.
            If oErrorObject.ErrorType = "Warning" Then
                ' Errortext, starting with one or more engtexts ending up with SEMI-Colons
                If bFirst = False Then
                    sRetText = sRetText & " ,"
                Else
                    sRetText = sRetText
                    bFirst = False
                    ' sLnSt is a ByVal parameter, so this assignment stays inside the function and
                    ' does not reach the caller.
                    sLnSt = "4"
                End If
                sRetText = sRetText & oErrorObject.ErrorMessage
            End If
        Next oErrorObject
        ' The callers wrap the result in Left(..., 249) and Visma_SqlText, both of which turn
        ' Nothing into an empty string.
        Visma_RetrieveErrorText = sRetText

    End Function
    ''' <summary>
    ''' Makes text safe inside a single-quoted SQL literal by doubling each quote. For example,
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Private Function Visma_SqlText(ByVal sText As String) As String
        ' Doubles single quotes for use inside an SQL string literal
        If sText Is Nothing Then
            ' Nothing is turned into an empty string so callers can concatenate the result without
            ' a null check.
            Return ""
        End If
        Return sText.Replace("'", "''")
    End Function

#End Region
End Module

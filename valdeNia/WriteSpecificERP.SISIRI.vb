Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Partial Module WriteSpecificERP

    ''' <summary>
    ''' Exports selected incoming payments from the BabelFiles collection into ERP tables as one
    ''' batch header, several bunt records and detail records. All writes go through one connection
    ''' inside a single transaction, while sequence numbers are read through a second connection.
    ''' The connection string arrives in sFilenameOut and gets its credentials from the stored ERP
    ''' database info. Payments are filtered by account, client and OCR type, grouped into bunts by
    ''' bank account and payment date, and given per-client voucher numbers. After the loop the last
    ''' bunt and the batch header get their totals, day totals are booked, the transaction commits
    ''' and changed voucher numbers are saved to the profile.
    ''' </summary>
    Public Function WriteSI_SIRI(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef eTypeofRecords As BabelFiles.TypeofRecords) As Boolean
        ' Every MsgBox guarded by this Format(Date.Today, ...) prefix test runs only when today
        ' falls in one fixed year-month, so in normal runs these debug prompts are skipped and do
        ' not change what is exported.
        If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("I starten av WriteSI_SIRI")
        ' Limits the per-payment debug prompts to the first exported payment; it is cleared once
        ' that payment's rows are written.
        Dim bFirstGruppe As Boolean = True
        ' Progress marker copied into the exception text by the Catch block; it is only assigned
        ' inside the date-guarded debug blocks, so outside them errors report 0.
        Dim lStatusCounter As Long 'StatusTeller

        '---Special for GARTEVO;-)
        Dim oMyERPDAL As valdeNia.DAL = Nothing
        ' Second connection used only for SELECTs of sequence values; every insert and update goes
        ' through oMyERPDAL inside its transaction.
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim nTotalAmountOCR As Double, nBatchAmount As Double
        Dim sMySQL As String
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim iCounter As Short
        Dim sFreetext As String
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bExportoBatch As Boolean
        Dim bExportoBabelFile As Boolean
        Dim bExportoPayment As Boolean
        Dim bFirstPayment As Boolean
        Dim bOKToImportCurrentBatch As Boolean
        Dim sGLAccountCurrent As String
        ' Bank account (I_Account) of the open bunt; together with sNextBuntNo it decides when a
        ' new bunt starts. It is set only when the account lookup finds a matching profile
        ' account.
        Dim sClientNoCurrent As String = ""
        ' Trimmed ClientNo of the client whose voucher counter is in use; when a different client
        ' is matched, the previous counter is stored back and the new client's counter is loaded.
        Dim sClientNoHeadeBlack As String = ""
        ' Holds the payment date of the open bunt, not a bunt number; a payment with a different
        ' DATE_Payment opens a new bunt.
        Dim sNextBuntNo As String
        Dim bFoundClient As Boolean
        ' Number of detail rows written into the open bunt; it is also the line number given to
        ' each detail record, and 0 means there is no open bunt to close.
        Dim nBuntCounterCurr As Integer
        ' Neither index is ever assigned, so both stay 0 and all amounts collect in nAmount(0).
        Dim iTotalIndex As Integer
        Dim iArrayIndex As Integer
        Dim nAmount As Double()
        Dim sBatchRef As String
        ' A String despite the prefix: the bunt id read from the GR_INNBET sequence and passed to
        ' the bunt and detail SQL builders.
        Dim nBuntNo As String
        ' Batch totals split by the sign of the whole batch's MON_InvoiceAmount, not of each
        ' invoice, and written to the batch header at the end.
        Dim nTotalAmountNegative As Double
        Dim nTotalAmountPositive As Double
        ' Detail rows written over all bunts of this call; the count goes into the batch header
        ' update.
        Dim iDetailno As Integer
        ' Sum of invoice amounts written into the open bunt; it replaces the provisional amount
        ' when the bunt closes, then restarts at 0.
        Dim nBuntAmount As Double
        ' False until the current batch, or a newly matched voucher client, has taken its voucher
        ' number; the first exported payment then increments the counter once.
        Dim bFoundCurrentBatch As Boolean = False
        ' Becomes True once any voucher number is consumed and never resets, so the profile is
        ' saved after commit and the old client's counter is written back on a client change.
        Dim bVoucherNoChanged As Boolean = False
        Dim sClientVoucherNo As String
        ' True only while the ERP transaction is open; the Catch block rolls back only in that
        ' state.
        Dim bTransOK As Boolean = False
        Dim sSpecial As String
        Dim nClientVoucherNo As Double
        ' Client and file setup owning sClientVoucherNo, kept so their counter can be written back
        ' when another client takes over.
        Dim oVoucherClient As Client = Nothing
        Dim oVoucherFilesetup As FileSetup = Nothing

        Try
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Starte pålogging.")

            Dim aCompanies As String(,,)
            Dim sConnectionString As String
            Dim sUID As String, sPWD As String
            ' Company 1 and DB profile 1 are fixed here, and both DAL objects are set up with the
            ' same values.
            Dim lCompanyNo As Integer = 1
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Skal hente ut ERPInfo.")
            Dim lDBProfile As Short = 1
            ' The credentials are read from the first company entry of the returned
            ' three-dimensional array, at positions (0, 1, 0) and (0, 2, 0).
            aCompanies = bb_utils.GetERPDBInfo(lCompanyNo, lDBProfile)
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Hentet ut ERp Info.")
            ' For this format sFilenameOut carries the ERP connection string, not a file path; the
            ' same value is also handed to the PaymentException as the file name.
            sConnectionString = sFilenameOut
            sUID = aCompanies(0, 1, 0)
            sPWD = aCompanies(0, 2, 0)
            ' The string is upper-cased and the literal placeholders =UID and =PWD are replaced
            ' with the stored credentials, e.g. "dsn=X;uid=UID;pwd=PWD" becomes
            ' "DSN=X;UID=<user>;PWD=<password>".
            sConnectionString = Replace(UCase(sConnectionString), "=UID", "=" & sUID)
            sConnectionString = Replace(UCase(sConnectionString), "=PWD", "=" & sPWD)
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Bygd opp påloggingsstreng: " & vbCrLf & sConnectionString)

            oMyERPDAL = New valdeNia.DAL
            oMyERPDAL.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Satt type pålogging.")
            oMyERPDAL.Company_ID = lCompanyNo
            oMyERPDAL.DBProfile_ID = 1
            oMyERPDAL.Connectionstring = sConnectionString
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Satt inn påloggingsstreng.")

            ' In a running build a DSN= entry selects ODBC, otherwise OleDb; because the string
            ' was upper-cased, a lower-case dsn= in the input also matches. Outside RunTime OleDb
            ' is always used.
            If RunTime() Then
                If sConnectionString.IndexOf("DSN=", 0) > -1 Then
                    If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Providertype settes til ODBC")
                    oMyERPDAL.Provider = valdeNia.DAL.ProviderType.Odbc
                Else
                    If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Providertype settes til OleDb")
                    oMyERPDAL.Provider = valdeNia.DAL.ProviderType.OleDb
                End If
            Else
                oMyERPDAL.Provider = valdeNia.DAL.ProviderType.OleDb
            End If
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Satt providertype.")

            ' A failed connection aborts before any transaction has started; bTransOK is still
            ' False, so the Catch block only wraps the error.
            If Not oMyERPDAL.ConnectToDB() Then
                If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Pålogging feilet. Feilmelding: " & vbCrLf & oMyERPDAL.ErrorMessage)
                Throw New System.Exception(oMyERPDAL.ErrorMessage)
            End If
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Logget på GARTEVO-database.")

            ' The read connection is configured exactly like the write connection, with the same
            ' company, profile, connection string and provider rule.
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            oMyDal.Company_ID = lCompanyNo
            oMyDal.DBProfile_ID = 1
            oMyDal.Connectionstring = sConnectionString
            If RunTime() Then
                If sConnectionString.IndexOf("DSN=", 0) > -1 Then
                    If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Providertype settes denne gang til ODBC")
                    oMyDal.Provider = valdeNia.DAL.ProviderType.Odbc
                Else
                    If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Providertype settes nok en gang til OleDb")
                    oMyDal.Provider = valdeNia.DAL.ProviderType.OleDb
                End If
            Else
                oMyDal.Provider = valdeNia.DAL.ProviderType.OleDb
            End If


            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Vellykket pålogging mot SELECT-dal")


            'When using transaction for the ERP-import, the Oracle dataproviders will need to
            'turn on the AutoCommit for this to work. To do the switching messes up the opening and
            'closing of the recordset, and therefore we need to turn on "UseCommitFromOutside", and
            'run the AutoCommit handling from this code
            oMyERPDAL.TEST_UseCommitFromOutside = True
            ' Everything written through oMyERPDAL from here to TEST_CommitTrans is one unit; the
            ' sequence reads on oMyDal are not part of it.
            oMyERPDAL.TEST_BeginTrans()
            bTransOK = True
            nBuntAmount = 0
            '----------------------------

            '*********************************************************************
            'Check if RUN THROUGH GARTEVO ONLINE, or File based with merge to ApplicationValues
            'Key is passed through in the SpecialID-property on the BBenvironment-object from
            'WebBB
            sSpecial = oBabelFiles.SpecialID
            ' An empty SpecialID means no batch exists yet for this BabelFiles set, so a new batch
            ' reference is drawn and its header inserted. Otherwise the stored reference is
            ' reused, so later exports of the same set add bunts to the same batch.
            If EmptyString(sSpecial) Then
                'A separate sequence is used for this application

                sMySQL = "SELECT TO_CHAR(Cindy_dbo.GR_BATCH_SEQ.nextval) AS Nextval FROM Dual"
                ' Outside RunTime the batch reference is read from a Customer row instead of the
                ' Oracle sequence.
                If Not RunTime() Then
                    sMySQL = "SELECT cIndex AS Nextval FROM Customer WHERE CustomerNo = '10002'"
                End If
                oMyDal.SQL = sMySQL
                If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Skal kjøre første spørringen!")

                ' Only the last row read is kept; an empty value becomes "1". No rows, or a failed
                ' query, aborts the export.
                If oMyDal.Reader_Execute() Then
                    If oMyDal.Reader_HasRows Then
                        Do While oMyDal.Reader_ReadRecord
                            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Skal hente ut første verdien Nextval")
                            sBatchRef = oMyDal.Reader_GetString("Nextval")
                            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Verdien av Nextval: " & sBatchRef)
                            If EmptyString(sBatchRef) = True Then
                                sBatchRef = "1"
                            End If
                        Loop
                    Else
                        ' Err.Raise inside the Try surfaces as an exception, so it takes the same
                        ' path as a Throw: rollback if the transaction is open, then wrapping in
                        ' PaymentException.
                        Err.Raise(2345, "WriteSI_SIRI", "Finner ingen records i tabellen Dual" & vbCrLf & vbCrLf & "SQL: " & sMySQL)
                    End If

                Else

                    Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)

                End If
                If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Skal skrive Batch_header, først bygge opp SQL.")

                ' The header is inserted with only the batch reference; its totals and detail
                ' count are filled in by UpdatePRIROTRABatchRecord after all payments are written.
                sMySQL = WritePRIROTRABatchRecord(sBatchRef)
                oMyERPDAL.SQL = sMySQL

                If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Nå skal oppdateringen av batchheader skje!")
                ' Each insert or update guarded by this test is skipped on one fixed calendar day.
                ' On any other day it must affect exactly one row, or the export aborts and the
                ' transaction is rolled back.
                If Format(Date.Today, "yyyyMMdd") <> "20220322" Then
                    If oMyERPDAL.ExecuteNonQuery Then
                        If oMyERPDAL.RecordsAffected = 1 Then
                        Else

                            Err.Raise(34222, "WriteSI_SIRI", "En uventet feil oppstod ved skriving av Bacth_header." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")


                        End If

                    Else

                        Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyERPDAL.ErrorMessage)

                    End If
                End If
                ' assigne value:
                oBabelFiles.SpecialID = sBatchRef

            Else
                '47896 - Check if merge
                sBatchRef = oBabelFiles.SpecialID

            End If

            bOKToImportCurrentBatch = False
            bFirstPayment = True

            sClientNoCurrent = ""
            ' Starting value for the open bunt's payment date; the first exported payment opens a
            ' bunt when its DATE_Payment differs from this value or its account differs from the
            ' empty sClientNoCurrent.
            sNextBuntNo = "18990000"
            ' nAmount gets a single element, index 0, which sums every exported invoice amount for
            ' the day-total booking.
            ReDim Preserve nAmount(0)
            '###############################################################################

            Dim aAccounts As String(,)
            Dim sAccountNO As String

            ' The account number given to dbUpDayTotals is taken from position (1, 0) of the
            ' company's account list.
            aAccounts = bb_utils.GetAccounts(oBabelFiles.VB_Profile.Company_ID, 0)
            sAccountNO = aAccounts(1, 0)

            ' Register all payments:
            '----------------------
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then MsgBox("Skal begynne å traversere gjennom kolleksjonene.")
            ' Three nested passes apply the same payment filter: first to decide whether the file
            ' has anything to export, then per batch, then per payment, where payments already
            ' marked Exported are also skipped.
            For Each oFile In oBabelFiles
                bExportoBabelFile = False
                For Each oBatch In oFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' With bMultiFiles off every payment qualifies. With it on, I_Account must
                        ' equal sI_Account (or sI_Account is empty), and a payment carrying a
                        ' VB_ClientNo must also match sClientNo.
                        If Not bMultiFiles Then
                            bExportoBabelFile = True
                        Else
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBabelFile = True
                                    End If
                                Else
                                    bExportoBabelFile = True
                                End If
                            End If
                        End If

                        If bExportoBabelFile Then

                            ' Type filter: OCRonly keeps only OCR payments; any other mode keeps
                            ' non-OCR payments with at least one invoice not matched on GL, so a
                            ' payment whose invoices are all MatchedOnGL is dropped.
                            If eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly Then
                                If Not IsOCR(oPayment.PayCode) Then
                                    bExportoBabelFile = False
                                End If
                            Else
                                If IsOCR(oPayment.PayCode) Then
                                    bExportoBabelFile = False
                                Else
                                    bExportoBabelFile = False
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then
                                            bExportoBabelFile = True
                                            Exit For
                                        End If
                                    Next oInvoice
                                End If
                            End If

                        End If
                        If bExportoBabelFile Then
                            Exit For
                        End If
                    Next oPayment
                    ' The scan stops at the first qualifying payment, because one is enough to
                    ' export the file.
                    If bExportoBabelFile Then Exit For
                Next oBatch
                If bExportoBabelFile Then

                    nTotalAmountOCR = 0

                    For Each oBatch In oFile.Batches

                        ' Same filter per batch but without the Exported check, so a batch whose
                        ' qualifying payments were all exported earlier still enters the payment
                        ' loop, which then writes nothing for it.
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportoBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatch = True
                                        End If
                                    Else
                                        bExportoBatch = True
                                    End If
                                End If
                            End If

                            If bExportoBatch Then
                                If eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly Then
                                    If Not IsOCR(oPayment.PayCode) Then
                                        bExportoBatch = False
                                    End If
                                Else
                                    If IsOCR(oPayment.PayCode) Then
                                        bExportoBatch = False
                                    Else

                                        bExportoBatch = False
                                        For Each oInvoice In oPayment.Invoices
                                            If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then
                                                bExportoBatch = True
                                                Exit For
                                            End If
                                        Next oInvoice
                                    End If
                                End If
                            End If
                            If bExportoBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportoBatch Then
                            ' Resetting bFoundCurrentBatch per batch makes the first exported
                            ' payment of every batch take a new voucher number, even when the
                            ' client stays the same.
                            bFoundCurrentBatch = False
                            bOKToImportCurrentBatch = False
                            nBatchAmount = 0

                            For Each oPayment In oBatch.Payments
                                ' Payments already marked Exported are skipped here, so running
                                ' again over the same collection does not post them twice.
                                bExportoPayment = False
                                'Ensure that we only get the payments from the actual account:
                                If oPayment.Exported = False Then
                                    If Not bMultiFiles Then
                                        bExportoPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportoPayment = True
                                                End If
                                            Else
                                                bExportoPayment = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportoPayment Then
                                    If eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly Then
                                        If Not IsOCR(oPayment.PayCode) Then
                                            bExportoPayment = False
                                        End If
                                    Else
                                        If IsOCR(oPayment.PayCode) Then
                                            bExportoPayment = False
                                        Else
                                            bExportoPayment = False
                                            For Each oInvoice In oPayment.Invoices
                                                If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then
                                                    bExportoPayment = True
                                                    Exit For
                                                End If
                                            Next oInvoice
                                        End If
                                    End If
                                End If

                                'Add payment here
                                If bExportoPayment Then


                                    If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                        lStatusCounter = 10
                                        If bFirstGruppe Then MsgBox("I starten av WriteSI_SIRI")
                                    End If
                                    '------------------------------------------------------------------------------
                                    ' when first payment in bunt, first write a new bunt-rec.
                                    '------------------------------------------------------------------------------
                                    If oPayment.I_Account <> sClientNoCurrent Or oPayment.DATE_Payment <> sNextBuntNo Then

                                        ' A bunt groups consecutive exported payments with the
                                        ' same bank account and payment date; a change in either
                                        ' closes the open bunt and opens a new one. For example,
                                        ' payments on one account dated D1, D1, D2 give two bunts
                                        ' of two and one payments. The open bunt gets its real
                                        ' amount and row count before the new one is started.
                                        If nBuntCounterCurr > 0 Then
                                            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                                lStatusCounter = 20
                                                If bFirstGruppe Then MsgBox("Kaller på funksjonen UpdateSI_SIRIBuntRecord")
                                            End If
                                            sMySQL = UpdatePRIROTRABuntRecord(sBatchRef, nBuntNo, nBuntAmount, nBuntCounterCurr)

                                            oMyERPDAL.SQL = sMySQL

                                            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                                lStatusCounter = 30
                                                If bFirstGruppe Then MsgBox("Skal kjøre SQL-en basert på UpdateSI_SIRIBuntRecord")
                                            End If
                                            If Format(Date.Today, "yyyyMMdd") <> "20220322" Then
                                                If oMyERPDAL.ExecuteNonQuery Then
                                                    If oMyERPDAL.RecordsAffected = 1 Then
                                                    Else

                                                        Err.Raise(34222, "WriteSI_SIRI", "En uventet feil oppstod ved oppdatering av Buntrecord." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")


                                                    End If

                                                Else

                                                    Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyERPDAL.ErrorMessage)

                                                End If
                                            End If
                                        End If

                                        ' Remember the new bunt's payment date for comparison with
                                        ' the following payments.
                                        sNextBuntNo = oPayment.DATE_Payment

                                        ' The new bunt id comes from its own sequence, read
                                        ' through the second connection.
                                        sMySQL = "SELECT TO_CHAR(wm_user.GR_INNBET_SEQ.nextval) AS Nextval FROM dual"
                                        oMyDal.SQL = sMySQL

                                        If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                            lStatusCounter = 40
                                            If bFirstGruppe Then MsgBox("Skal kjøre SQL for å finne nexte GR_INNBET")
                                        End If
                                        If Format(Date.Today, "yyyyMMdd") <> "20220322" Then
                                            If oMyDal.Reader_Execute() Then
                                                If oMyDal.Reader_HasRows = True Then
                                                    ' If the reader returns several rows only the last
                                                    ' value is kept.
                                                    Do While oMyDal.Reader_ReadRecord
                                                        nBuntNo = oMyDal.Reader_GetString("Nextval")
                                                    Loop
                                                Else

                                                    Err.Raise(2345, "WriteSI_SIRI", "Finner ingen records i tabellen Dual" & vbCrLf & vbCrLf & "SQL: " & sMySQL)

                                                End If
                                            Else

                                                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)

                                            End If
                                        Else
                                            ' On the skipped day the bunt id is set to a fixed
                                            ' value instead of being read from the sequence.
                                            nBuntNo = "10000"
                                        End If
                                        ' write a new bunt-record with GLaccount for main post

                                        If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                            lStatusCounter = 50
                                            If bFirstGruppe Then MsgBox("Kaller på funksjonen WriteSI_SIRIBuntRecord")
                                        End If
                                        ' The bunt row is inserted with the whole batch's
                                        ' MON_InvoiceAmount as a provisional figure;
                                        ' UpdatePRIROTRABuntRecord replaces it with the summed
                                        ' invoice amounts when the bunt closes.
                                        sMySQL = WritePRIROTRABuntRecord(oBatch, oBatch.MON_InvoiceAmount, sBatchRef, nBuntNo)
                                        oMyERPDAL.SQL = sMySQL

                                        If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                            lStatusCounter = 50
                                            If bFirstGruppe Then MsgBox("Skal skirve WriteSI_SIRIBuntRecord")
                                        End If
                                        If Format(Date.Today, "yyyyMMdd") <> "20220322" Then
                                            If oMyERPDAL.ExecuteNonQuery Then
                                                If oMyERPDAL.RecordsAffected = 1 Then
                                                Else

                                                    Err.Raise(34222, "WriteSI_SIRI", "En uventet feil oppstod ved skriving av Bunst_record." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")


                                                End If

                                            Else

                                                Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyERPDAL.ErrorMessage)

                                            End If
                                        End If

                                        ' Counters restart for the new bunt, so detail line
                                        ' numbers begin again at 1.
                                        nBuntCounterCurr = 0
                                        nBuntAmount = 0

                                        ' The account lookup runs only when a new bunt starts and
                                        ' the payment uses a profile; later payments in the same
                                        ' bunt reuse bFoundClient and the voucher state found
                                        ' here.
                                        If oPayment.VB_ProfileInUse Then

                                            bFoundClient = False
                                            For Each oFilesetup In oFile.VB_Profile.FileSetups
                                                For Each oClient In oFilesetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        ' The payment's bank account is matched against
                                                        ' every account of every client in every file setup
                                                        ' of the profile; the first match wins.
                                                        If oPayment.I_Account = oaccount.Account Then
                                                            ' Keep track of own GL-account:
                                                            sGLAccountCurrent = Trim$(oaccount.GLAccount)

                                                            sClientNoCurrent = oPayment.I_Account

                                                            bFoundClient = True
                                                            Exit For
                                                        End If
                                                    Next ' oAccount
                                                    If bFoundClient Then

                                                        ' New Client account, new voucherno
                                                        If oClient.ClientNo.Trim <> sClientNoHeadeBlack Then
                                                            ' When the matched client differs from the one
                                                            ' owning the running voucher counter, the old owner
                                                            ' gets the counter written back and is marked
                                                            ' changed, provided numbers were consumed. Then the
                                                            ' new client's VoucherNo2 becomes the running
                                                            ' counter.
                                                            If bVoucherNoChanged And Not oVoucherClient Is Nothing Then
                                                                oVoucherClient.VoucherNo2 = sClientVoucherNo
                                                                oVoucherClient.Status = Profile.CollectionStatus.Changed
                                                                oVoucherFilesetup.Status = Profile.CollectionStatus.ChangeUnder
                                                            End If
                                                            oVoucherClient = oClient
                                                            oVoucherFilesetup = oFilesetup
                                                            sClientNoHeadeBlack = oClient.ClientNo.Trim

                                                            nClientVoucherNo = oClient.VoucherNo2
                                                            sClientVoucherNo = nClientVoucherNo.ToString
                                                            ' Forces a fresh voucher number for the next payment
                                                            ' of the newly matched client.
                                                            bFoundCurrentBatch = False
                                                        End If
                                                        ' Exit For leaves only the client loop; the check
                                                        ' below then leaves the file setup loop.
                                                        Exit For
                                                    End If
                                                Next 'oClient
                                                If bFoundClient Then
                                                    Exit For
                                                End If
                                            Next ' oFilesetup
                                        End If
                                    End If

                                    ' bFoundClient keeps its value from the last lookup. It is
                                    ' False here when that lookup found no profile account, or
                                    ' when no lookup ran yet, and the export stops with error
                                    ' 12003.
                                    If Not bFoundClient Then
                                        Err.Raise(12003, "WriteSI_SIRI", LRS(12003)) ' Mangler GLKonto
                                    End If

                                    If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                        lStatusCounter = 60
                                        If bFirstGruppe Then MsgBox("Funnet info om bankkonto")
                                    End If
                                    '
                                    If Not bFoundCurrentBatch Then

                                        ' One voucher number per batch and client: with VoucherNo2
                                        ' = 500 every detail of this batch gets 501, and the next
                                        ' batch gets 502.
                                        nClientVoucherNo = CDbl(sClientVoucherNo) + 1
                                        sClientVoucherNo = nClientVoucherNo.ToString

                                        bFoundCurrentBatch = True
                                        bVoucherNoChanged = True
                                    End If


                                    ' Up to two free-text lines with Qualifier below 3 are joined
                                    ' from the invoices marked MATCH_Original. iCounter is not
                                    ' reset per invoice, so the limit of two applies across all
                                    ' invoices. Example: "Inv 1  " and "ref 9" give "Inv 1 ref 9".
                                    iCounter = 0
                                    sFreetext = ""
                                    For Each oInvoice In oPayment.Invoices

                                        If oInvoice.MATCH_Original = True Then


                                            For Each oFreetext In oInvoice.Freetexts
                                                If oFreetext.Qualifier < 3 Then
                                                    iCounter = iCounter + 1
                                                    If iCounter = 1 Then
                                                        sFreetext = RTrim(oFreetext.Text)
                                                    ElseIf iCounter = 2 Then
                                                        sFreetext = sFreetext & " " & RTrim(oFreetext.Text)
                                                    Else
                                                        Exit For
                                                    End If
                                                End If
                                            Next 'oFreeText

                                        End If
                                    Next 'oInvoice

                                    If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                        lStatusCounter = 70
                                        If bFirstGruppe Then MsgBox("Bygd opp friteksten")
                                    End If
                                    ' Trenger vi KID-detaljer?
                                    '---------------------------------------------------------


                                    If eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly And IsOCR(oPayment.PayCode) Then
                                        ' Handles more than one Invoice pr payment
                                        For Each oInvoice In oPayment.Invoices

                                            ' In OCR mode every invoice becomes its own detail
                                            ' row. Its line number within the bunt is
                                            ' nBuntCounterCurr passed as text; Trim removes the
                                            ' leading space Str adds, so 3 becomes "3".
                                            nBuntCounterCurr = nBuntCounterCurr + 1
                                            nBuntAmount = nBuntAmount + oInvoice.MON_InvoiceAmount

                                            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                                lStatusCounter = 80
                                                If bFirstGruppe Then MsgBox("Kaller på funksjonen WriteSI_SIRIDetailRecord")
                                            End If
                                            ' Each detail carries the bunt id, the joined free
                                            ' text and the client's current voucher number.
                                            sMySQL = WritePRIROTRADetailRecord(oPayment, oInvoice, eTypeofRecords, Trim(Str(nBuntCounterCurr)), nBuntNo,
                                                            sFreetext, sClientVoucherNo)
                                            oMyERPDAL.SQL = sMySQL

                                            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                                lStatusCounter = 90
                                                If bFirstGruppe Then MsgBox("Skal kjøre oppdatering av WriteSI_SIRIBuntRecord")
                                            End If
                                            If Format(Date.Today, "yyyyMMdd") <> "20220322" Then
                                                If oMyERPDAL.ExecuteNonQuery Then
                                                    If oMyERPDAL.RecordsAffected = 1 Then
                                                    Else

                                                        Err.Raise(34222, "WriteSI_SIRI", "En uventet feil oppstod ved skriving av Detail_record." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")


                                                    End If

                                                Else

                                                    Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyERPDAL.ErrorMessage)

                                                End If
                                            End If

                                            ' Counts toward the batch-wide detail total, unlike
                                            ' nBuntCounterCurr, which restarts with each bunt.
                                            iDetailno = iDetailno + 1

                                            ' The sign test uses the batch amount, so a batch of
                                            ' -50 with invoices -60 and +10 adds -50 to
                                            ' nTotalAmountNegative and nothing to the positive
                                            ' total.
                                            If oBatch.MON_InvoiceAmount < 0 Then
                                                nTotalAmountNegative = nTotalAmountNegative + oInvoice.MON_InvoiceAmount
                                            Else
                                                nTotalAmountPositive = nTotalAmountPositive + oInvoice.MON_InvoiceAmount
                                            End If

                                            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                                lStatusCounter = 100
                                                If bFirstGruppe Then MsgBox("Oppdatert en record, alt vel")
                                            End If

                                            ' nAmount(0) collects every exported invoice amount
                                            ' for dbUpDayTotals after the loop.
                                            nAmount(iArrayIndex) = nAmount(iArrayIndex) + oInvoice.MON_InvoiceAmount

                                        Next 'oInvoice

                                        ' Marking the payment exported keeps later passes and
                                        ' later calls from writing it again.
                                        oPayment.Exported = True

                                        bFirstGruppe = False

                                        '------------------------------------------------------------
                                        ' Export for OCR
                                        '------------------------------------------------------------
                                    Else
                                        ' Non-OCR path: only invoices that are MATCH_Final and not
                                        ' MatchedOnGL produce detail rows. For example, a payment
                                        ' with one final customer match and one final GL match
                                        ' writes one row.
                                        If Not IsOCR(oPayment.PayCode) Then
                                            '------------------------------------------------------------------
                                            ' Export for ordinary domestic account payments
                                            ' Not OCR
                                            '------------------------------------------------------------------

                                            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                                lStatusCounter = 110
                                                If bFirstGruppe Then MsgBox("Skal oppdatere en innbetaling som ikke er OCR")
                                            End If
                                            For Each oInvoice In oPayment.Invoices
                                                ' find the matched/final invoice

                                                If oInvoice.MATCH_Final Then
                                                    ' GL-matched final invoices are left out of the
                                                    ' bunt, the totals and the day amount.
                                                    If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then
                                                        nBuntCounterCurr = nBuntCounterCurr + 1
                                                        nBuntAmount = nBuntAmount + oInvoice.MON_InvoiceAmount

                                                        If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                                            lStatusCounter = 120
                                                            If bFirstGruppe Then MsgBox("Kaller på funksjonen WriteSI_SIRIDetailRecord")
                                                        End If
                                                        sMySQL = WritePRIROTRADetailRecord(oPayment, oInvoice, eTypeofRecords, Trim(Str(nBuntCounterCurr)), nBuntNo,
                                                                    sFreetext, sClientVoucherNo)
                                                        oMyERPDAL.SQL = sMySQL

                                                        If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                                            lStatusCounter = 130
                                                            If bFirstGruppe Then MsgBox("Skal oppdatere WriteSI_SIRIDetailRecord")
                                                        End If
                                                        If oMyERPDAL.ExecuteNonQuery Then
                                                            If oMyERPDAL.RecordsAffected = 1 Then
                                                            Else

                                                                Err.Raise(34222, "WriteSI_SIRI", "En uventet feil oppstod ved skriving av Detail_record." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")


                                                            End If

                                                        Else

                                                            Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyERPDAL.ErrorMessage)

                                                        End If

                                                        iDetailno = iDetailno + 1
                                                        If oBatch.MON_InvoiceAmount < 0 Then
                                                            nTotalAmountNegative = nTotalAmountNegative + oInvoice.MON_InvoiceAmount
                                                        Else
                                                            nTotalAmountPositive = nTotalAmountPositive + oInvoice.MON_InvoiceAmount
                                                        End If
                                                        If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                                                            lStatusCounter = 140
                                                            If bFirstGruppe Then MsgBox("Oppdatert en post")
                                                        End If
                                                        nAmount(iArrayIndex) = nAmount(iArrayIndex) + oInvoice.MON_InvoiceAmount

                                                    End If
                                                End If
                                            Next 'oInvoice
                                            ' The payment is marked exported even when none of its
                                            ' invoices produced a row.
                                            oPayment.Exported = True

                                            ' should enable export of more than one creditline, ex 2 invoices paid
                                            ' in the same payment/creditline
                                            bFirstGruppe = False
                                        Else
                                            oPayment.Exported = False

                                        End If
                                    End If
                                End If

                            Next 'oPayment

                        End If
                    Next 'oBatch
                End If
            Next 'oFile

            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                lStatusCounter = 150
                MsgBox("Ferdig med å traversere gjennom kolleksjonene")
            End If
            'update last bunt:
            'Det viktige her er å oppdatere buntraden med riktig beløp for OCR og Posteringer.


            If eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly Then

                ' Day totals are booked under "OCR" or "Matched_BB" depending on the mode, using
                ' today's date and the summed nAmount(0), before the last bunt and the batch
                ' header are updated.
                Call bb_utils.dbUpDayTotals(False, DateToString(Now), nAmount(iTotalIndex), "OCR", sAccountNO, oBabelFiles.VB_Profile.Company_ID)


            Else

                Call bb_utils.dbUpDayTotals(False, DateToString(Now), nAmount(iTotalIndex), "Matched_BB", sAccountNO, oBabelFiles.VB_Profile.Company_ID)


            End If

            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                lStatusCounter = 160
                MsgBox("Skal oppdatere siste bunt")
            End If
            ' denne trengs egentlig ikke hvis EKTE bunt, men tar med for sikkerhets skyld
            If nBuntCounterCurr > 0 Then
                ' The last bunt is still open after the loop and gets its real amount and row
                ' count here; nBuntCounterCurr 0 means no bunt was opened during this call.
                sMySQL = UpdatePRIROTRABuntRecord(sBatchRef, nBuntNo, nBuntAmount, nBuntCounterCurr)
                oMyERPDAL.SQL = sMySQL

                If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                    lStatusCounter = 170
                    MsgBox("Nå skal oppdateringen av bunten skje!")
                End If
                If Format(Date.Today, "yyyyMMdd") <> "20220322" Then
                    If oMyERPDAL.ExecuteNonQuery Then
                        If oMyERPDAL.RecordsAffected = 1 Then
                        Else

                            Err.Raise(34222, "WriteSI_SIRI", "En uventet feil oppstod ved oppdatering av Bunt_record." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")


                        End If

                    Else

                        Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyERPDAL.ErrorMessage)

                    End If
                End If
                nBuntAmount = 0
            End If

            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                lStatusCounter = 180
                MsgBox("Bygge SQL for å oppdatere siste Batch")
            End If
            ' The batch header receives the negative and positive totals and the detail count
            ' accumulated during this call.
            sMySQL = UpdatePRIROTRABatchRecord(sBatchRef, nTotalAmountNegative, nTotalAmountPositive, iDetailno)
            oMyERPDAL.SQL = sMySQL

            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                lStatusCounter = 190
                MsgBox("Skal kjøre SQL for å oppdatere siste Batch")
            End If
            If Format(Date.Today, "yyyyMMdd") <> "20220322" Then
                If oMyERPDAL.ExecuteNonQuery Then
                    If oMyERPDAL.RecordsAffected = 1 Then
                    Else

                        Err.Raise(34222, "WriteSI_SIRI", "En uventet feil oppstod ved oppdatering av Bacth_record." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")


                    End If

                Else

                    Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyERPDAL.ErrorMessage)

                End If
            End If

            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                lStatusCounter = 210
                MsgBox("Skal kjøre committrans.")
            End If
            ' Commit happens before the profile save, so a failure while saving voucher numbers
            ' can no longer roll back the ERP rows.
            oMyERPDAL.TEST_CommitTrans()
            ' Clearing the flag stops the Catch block from calling rollback on an already
            ' committed transaction.
            bTransOK = False

            '*********************************************************************

            If bVoucherNoChanged Then
                ' oClient is the Client last reached by the account lookup loops. Its VoucherNo2
                ' gets the last used number, and marking the client, file setup and profile as
                ' changed lets Save(1) write them.
                oClient.VoucherNo2 = sClientVoucherNo
                oClient.Status = Profile.CollectionStatus.Changed
                oFilesetup.Status = Profile.CollectionStatus.ChangeUnder
                oBabelFiles.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                oBabelFiles.VB_Profile.Save(1)
            End If
            If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201605" Then
                lStatusCounter = 200
                MsgBox("Lukker objekter.")
            End If

        Catch ex As Exception
            ' Rollback runs only while the transaction is open; after commit an error is only
            ' wrapped.
            If bTransOK Then
                oMyERPDAL.TEST_Rollback()
            End If
            ' The wrapped exception carries the original message, the progress marker and, when
            ' one was built, the last SQL. oPayment is the payment in the loop variable when the
            ' error occurred.
            If Not EmptyString(sMySQL) Then
                Throw New Payment.PaymentException("Function: WriteSI_SIRI" & vbCrLf & ex.Message & vbCrLf & lStatusCounter.ToString & vbCrLf & "SQL: " & sMySQL, ex, oPayment, "", sFilenameOut)
            Else
                Throw New Payment.PaymentException("Function: WriteSI_SIRI" & vbCrLf & ex.Message & " - " & lStatusCounter.ToString, ex, oPayment, "", sFilenameOut)
            End If
        Finally
            ' Both connections are closed whether the export succeeded or failed.
            If Not oClient Is Nothing Then
                oClient = Nothing
            End If
            If Not oaccount Is Nothing Then
                oaccount = Nothing
            End If
            If Not oMyERPDAL Is Nothing Then
                oMyERPDAL.Close()
                oMyERPDAL = Nothing
            End If
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
        End Try
        ' Returns True whenever no exception escaped; every failure reaches the caller as a
        ' PaymentException.
        Return True

    End Function


End Module

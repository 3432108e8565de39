' Posts imported bank payment batches to a general ledger interface table in an ERP database, one
' SQL INSERT at a time through a DAL connection that is opened first and closed on every exit.
' With bGLBank set, each batch becomes a debit row on its bank account's GL account. The batch
' amounts are summed per account and payment date, and a credit counter-post on the result account
' is written whenever the account or date changes, and once more after the last batch. Without
' bGLBank, each final matched invoice gets a main post on its match ID and an opposite-side
' counter-post on the result account, and the matched total goes to the day totals. Any failure is
' rethrown with the function name and the last SQL text.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Module TreatSpecial

    ''' <summary>
    ''' Returns True whenever it finishes. Every failure leaves as an exception after the connection
    ''' is closed, so callers can only see errors by catching them. Failures include a failed
    ''' connect, a failed insert and an insert that affects anything other than one row. oFilesetup
    ''' supplies the client accounts that each batch's first payment account is matched against.
    ''' </summary>
    Function TreatBriveRexGLFile(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sGLLogOnString As String, ByVal bGLBank As Boolean, ByVal iFilesetup_ID As Integer, ByVal oFilesetup As valdeNia.FileSetup) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim bExportoBabel, bExportToGL As Boolean
        Dim sSQL As String
        Dim iCounter As Integer
        Dim sConnectionString As String

        Dim aDBInfo(,,) As String
        Dim i As Long

        Dim nLine, nNo As Long
        Dim bOCR, bCheck As Boolean

        Dim nSumColl As Double
        Dim sFromDateColl, sDate As String
        Dim nCurrentMonth, nDateMonth As Integer

        Dim nSumColl2 As Double
        Dim sToDateColl2 As String

        Dim oaccount As valdeNia.Account
        Dim oClient As valdeNia.Client

        Dim sPrevI_Account As String
        Dim sPrevDate As String
        Dim nBatchCounter As Long

        Dim sOwnref As String
        Dim iMaxFilesetup_ID As Integer
        Dim sReference As String
        Dim nMON_Invoice As Double

        Dim nMaxLevelTextLen As Integer
        Dim sMemoText As String
        Dim sConcatLevelText As String
        Dim sGLAccount As String
        Dim sResultAccount As String
        Dim bFoundAccount As Boolean
        Dim nDiscountAmount As Double

        Dim sErpUID As String
        Dim sErpPWD As String
        Dim sTreatDateChangeGL As String
        ' Fixed yyyyMMdd value compared with today's date before every insert. When they match and
        ' RunTime() is false, each statement targets an unqualified GL_INTERFACE table and passes
        ' its dates as plain quoted strings instead of TO_DATE calls.
        Dim sDateChangeGLDateString As String = "20241004"

        Try

            bExportToGL = False

            'Get databaseinfo
            i = 1
            ' Reads the ERP connection details for company 1 and profile 1. Slot (0,1,0) holds the
            ' user name and slot (0,2,0) the password, which fill the placeholders in
            ' sGLLogOnString below.
            aDBInfo = bb_utils.GetERPDBInfo(i, 1, -1)

            sConnectionString = sGLLogOnString
            sErpUID = aDBInfo(0, 1, 0)
            sErpPWD = aDBInfo(0, 2, 0)

            'Set Uid and Pwd for Oracle
            sConnectionString = Replace(UCase(sConnectionString), "=UID", "=" & sErpUID)
            ' Each Replace upper-cases the whole string first, so the placeholders match in any
            ' case. For example, 'dsn=erp;uid=uid;pwd=pwd' becomes
            ' 'DSN=ERP;UID=<user>;PWD=<password>'. The second UCase also upper-cases the user name
            ' inserted by the first step. The password is inserted last and keeps its case.
            sConnectionString = Replace(UCase(sConnectionString), "=PWD", "=" & sErpPWD)

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            oMyDal.Connectionstring = sConnectionString
            ' At run time the provider follows the connection string: a DSN= entry selects ODBC,
            ' and anything else selects OleDb. The check needs no case handling because the string
            ' is already upper-cased. Outside run time OleDb is always used.
            If RunTime() Then
                If sConnectionString.IndexOf("DSN=", 0) > -1 Then
                    oMyDal.Provider = valdeNia.DAL.ProviderType.ODBC
                Else
                    oMyDal.Provider = valdeNia.DAL.ProviderType.OleDb
                End If
            Else
                oMyDal.Provider = valdeNia.DAL.ProviderType.OleDb
            End If

            ' The DAL reuses i (1) as the company, matching the ERP info read above, with profile
            ' 1.
            oMyDal.Company_ID = i
            oMyDal.DBProfile_ID = 1

            ' A failed connect throws with the DAL's own message, which the Catch wraps. No
            ' statement has been built at this point, so no SQL text is appended.
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' Sentinel values that no real account number or payment date is expected to equal.
            ' The first batch with payments therefore always takes the change path, and the
            ' account lookup runs before any bank row is written.
            sPrevI_Account = "djddjdjdjdjdjdjdjdj"
            sPrevDate = "XXX"
            nBatchCounter = 1000
            ' nSumColl and nSumColl2 carry amounts in hundredths, as read from the batches, across
            ' batches and files until a change of account or date, or the end of the run, flushes
            ' them. nDiscountAmount only grows: it sums every posted matched invoice for the day
            ' totals.
            nSumColl = 0
            nDiscountAmount = 0
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' Batches without payments are skipped entirely, so they neither flush sums
                    ' nor change the tracked account and date.
                    If oBatch.Payments.Count > 0 Then
                        'Get a ref for description for OCR
                        sOwnref = Trim(oBatch.Payments.Item(1).I_Account)
                        bFoundAccount = False
                        ' The first payment stands for the whole batch: its I_Account and
                        ' DATE_Payment decide whether the previous group is closed. A change in
                        ' either one starts a new group, even when the other is unchanged.
                        If sPrevI_Account <> oBatch.Payments.Item(1).I_Account Or sPrevDate <> oBatch.Payments.Item(1).DATE_Payment Then
                            'Control the creation of backposting to GL Collected
                            If nSumColl <> 0 And bGLBank = True Then

                                ' Flushes the previous group before the new account is looked up,
                                ' so sResultAccount and oaccount still refer to the previous
                                ' account here. Moving the lookup above this block would post the
                                ' counter-entry to the next account. Only a non-zero sum is
                                ' written, so a group whose amounts net to zero produces no row
                                ' and is not reset.
                                sSQL = "Insert into GL.GL_INTERFACE "
                                sSQL = sSQL & "(STATUS, SET_OF_BOOKS_ID, ACCOUNTING_DATE, CURRENCY_CODE, DATE_CREATED, CREATED_BY, "
                                sSQL = sSQL & "ACTUAL_FLAG, USER_JE_CATEGORY_NAME, USER_JE_SOURCE_NAME, SEGMENT1, SEGMENT2, SEGMENT3, "
                                sSQL = sSQL & "SEGMENT4, SEGMENT5, SEGMENT6, SEGMENT7, SEGMENT8, SEGMENT9, ATTRIBUTE1, ATTRIBUTE2, ATTRIBUTE3, ENTERED_DR, ENTERED_CR, REFERENCE6, REFERENCE8, "
                                sSQL = sSQL & "REFERENCE10, REFERENCE30) Values "
                                sSQL = sSQL & "('NEW', "
                                ' Values follow the column list one for one: status, 2021 into
                                ' SET_OF_BOOKS_ID, accounting date, currency, creation time,
                                ' 23456789 into CREATED_BY, flag, category and source names. Then
                                ' come nine segments, three attributes, debit, credit and four
                                ' references.
                                sSQL = sSQL & "2021, "

                                ' The accounting date is the latest payment date seen in the
                                ' group's base month, as a yyyyMMdd string. The TO_DATE branch
                                ' reorders it as MM/DD/YYYY: a string whose characters 5-6 are
                                ' '07' and 7-8 are '09' becomes '07/09/' followed by its first
                                ' four characters and ' 00:00:00'.
                                sTreatDateChangeGL = sFromDateColl
                                ' Substring(0, 8) keeps the whole yyyyMMdd text. In the matching
                                ' case the table name is rewritten in the text already built, and
                                ' the accounting date goes in unconverted as its yyyyMMdd string.
                                If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                    sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                                    sSQL = sSQL & "'" & Replace(sTreatDateChangeGL, "'", "''") & "', "
                                    sSQL = sSQL & "'NOK',"
                                    sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & " ',"
                                Else
                                    ' Each piece has its apostrophes doubled, so the quoted
                                    ' literal stays closed whatever the date string holds.
                                    sSQL = sSQL & "TO_DATE('" & Replace(Mid(sTreatDateChangeGL, 5, 2), "'", "''") & "/" & Replace(Mid(sTreatDateChangeGL, 7, 2), "'", "''") & "/" & Replace(Left(sTreatDateChangeGL, 4), "'", "''") & " 00:00:00', 'MM/DD/YYYY HH24:MI:SS'), "
                                    sSQL = sSQL & "'NOK',"
                                    sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY HH:mm:ss") & " ', 'MM/DD/YYYY HH24:MI:SS'), "
                                End If
                                sSQL = sSQL & "23456789,"
                                sSQL = sSQL & "'A',"
                                sSQL = sSQL & "'PELNOVIK',"
                                sSQL = sSQL & "'PELNOVIK',"
                                ' Counts dashes by comparing lengths: 'a-b-c-d-e-f-g-h-i' is 17
                                ' characters, or 9 without dashes, giving 8. An account with
                                ' exactly eight dashes splits into nine parts for SEGMENT1 to
                                ' SEGMENT9, and parts 7, 6 and 3 are repeated into ATTRIBUTE1 to
                                ' ATTRIBUTE3. Any other dash count falls back to the account
                                ' record's own fields.
                                If Len(sResultAccount) - Len(Replace(sResultAccount, "-", "")) = 8 Then
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 1, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 2, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 3, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 4, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 5, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 6, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 7, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 8, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 9, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 7, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 6, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 3, "", "", "") & "', "
                                Else
                                    ' Fallback layout: the result account forms one segment and
                                    ' Dim1 to Dim8 the other eight. Dim6, Dim5 and Dim2 fill the
                                    ' attributes, mirroring the 7-6-3 order of the split layout.
                                    ' oaccount is the record left by the last successful lookup.
                                    sSQL = sSQL & "'" & oaccount.GLResultsAccount.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim1.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim2.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim3.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim4.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim5.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim6.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim7.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim8.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim6.Trim & "', "
                                    sSQL = sSQL & "'" & oaccount.Dim5.Trim & "', "
                                    sSQL = sSQL & "'" & oaccount.Dim2.Trim & "', "
                                End If
                                ' A counter-post always credits: debit 0, and credit the group's
                                ' total converted from hundredths. For example, nSumColl 150050
                                ' gives Str(1500.5) = ' 1500.5'. The leading space that Str adds
                                ' to non-negative numbers is harmless inside the SQL.
                                sSQL = sSQL & " 0,"   'ENTERED_DR,
                                'NBNB!!! Bytt ut komma med punktum
                                ' Replace Str() to replace dec.point.
                                sSQL = sSQL & Replace(Str(nSumColl / 100), ",", ".") & ","     'ENTERED_CR,
                                ' The last four values fill REFERENCE6 (empty), REFERENCE8
                                ' (creation time), REFERENCE10 (the source name plus today's date
                                ' as DD.MM.YYYY) and REFERENCE30 (empty).
                                sSQL = sSQL & " '',"  'REFERENCE6
                                If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                    sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                                    sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & " ',"
                                    sSQL = sSQL & "'PELNOVIK " & VB6.Format(Now, "DD.MM.YYYY") & "', "
                                Else
                                    sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM/DD/YYYY HH24:MI:SS'), "
                                    ' || joins the source name and today's date inside the
                                    ' database. The date-change branch above builds the same text
                                    ' directly as one literal.
                                    sSQL = sSQL & "'PELNOVIK ' || '" & VB6.Format(Now, "DD.MM.YYYY") & "', "
                                End If
                                sSQL = sSQL & " '')"  'REFERENCE30

                                oMyDal.SQL = sSQL

                                ' ExecuteNonQuery returning False means the statement failed,
                                ' reported with common text 45002 plus the DAL message. Success
                                ' with other than exactly one affected row is also fatal, so the
                                ' run stops at the first row that did not land as expected.
                                If oMyDal.ExecuteNonQuery Then
                                    If oMyDal.RecordsAffected = 1 Then
                                        bExportToGL = True
                                    Else
                                        Throw New Exception("En uventet feil oppstod ved skriving av motpost bank (kontobytte)." & vbCrLf & oMyDal.ErrorMessage & vbCrLf & vbCrLf & _
                                        "PelnoVik avbrytes!")
                                    End If
                                Else
                                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                                End If

                                ' Second counter-post, for batches whose payment month differed
                                ' from the group's base month. It is dated with the latest such
                                ' date and written only for a positive total. A zero or negative
                                ' nSumColl2 gets no row and is cleared with the rest below.
                                If nSumColl2 > 0 Then
                                    'Export payment, normally none!!!!

                                    sSQL = "Insert into GL.GL_INTERFACE "
                                    sSQL = sSQL & "(STATUS, SET_OF_BOOKS_ID, ACCOUNTING_DATE, CURRENCY_CODE, DATE_CREATED, CREATED_BY, "
                                    sSQL = sSQL & "ACTUAL_FLAG, USER_JE_CATEGORY_NAME, USER_JE_SOURCE_NAME, SEGMENT1, SEGMENT2, SEGMENT3, "
                                    sSQL = sSQL & "SEGMENT4, SEGMENT5, SEGMENT6, SEGMENT7, SEGMENT8, SEGMENT9, ATTRIBUTE1, ATTRIBUTE2, ATTRIBUTE3, ENTERED_DR, ENTERED_CR, REFERENCE6, REFERENCE8, "
                                    sSQL = sSQL & "REFERENCE10, REFERENCE30) Values "
                                    sSQL = sSQL & "('NEW', "
                                    sSQL = sSQL & "2021, "

                                    ' sToDateColl2 holds the latest date seen outside the base
                                    ' month and gives this row its accounting date.
                                    sTreatDateChangeGL = sToDateColl2
                                    If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                        sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                                        sSQL = sSQL & "'" & Replace(sTreatDateChangeGL, "'", "''") & "', "
                                        sSQL = sSQL & "'NOK',"
                                        sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & " ',"
                                    Else
                                        sSQL = sSQL & "TO_DATE('" & Replace(Mid(sTreatDateChangeGL, 5, 2), "'", "''") & "/" & Replace(Mid(sTreatDateChangeGL, 7, 2), "'", "''") & "/" & Replace(Left(sTreatDateChangeGL, 4), "'", "''") & " 00:00:00', 'MM/DD/YYYY HH24:MI:SS'), "
                                        sSQL = sSQL & "'NOK',"
                                        sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM/DD/YYYY HH24:MI:SS'), "
                                    End If
                                    sSQL = sSQL & "23456789,"
                                    sSQL = sSQL & "'A',"
                                    sSQL = sSQL & "'PELNOVIK',"
                                    sSQL = sSQL & "'PELNOVIK',"
                                    ' Same account split as the first counter-post, so both rows
                                    ' for a group carry identical segments and differ only in date
                                    ' and amount.
                                    If Len(sResultAccount) - Len(Replace(sResultAccount, "-", "")) = 8 Then
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 1, "", "", "") & "',"
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 2, "", "", "") & "',"
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 3, "", "", "") & "',"
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 4, "", "", "") & "',"
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 5, "", "", "") & "',"
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 6, "", "", "") & "',"
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 7, "", "", "") & "',"
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 8, "", "", "") & "',"
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 9, "", "", "") & "',"
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 7, "", "", "") & "', "
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 6, "", "", "") & "', "
                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 3, "", "", "") & "', "
                                    Else
                                        sSQL = sSQL & "'" & oaccount.GLResultsAccount.Trim & "',"
                                        sSQL = sSQL & "'" & oaccount.Dim1.Trim & "',"
                                        sSQL = sSQL & "'" & oaccount.Dim2.Trim & "',"
                                        sSQL = sSQL & "'" & oaccount.Dim3.Trim & "',"
                                        sSQL = sSQL & "'" & oaccount.Dim4.Trim & "',"
                                        sSQL = sSQL & "'" & oaccount.Dim5.Trim & "',"
                                        sSQL = sSQL & "'" & oaccount.Dim6.Trim & "',"
                                        sSQL = sSQL & "'" & oaccount.Dim7.Trim & "',"
                                        sSQL = sSQL & "'" & oaccount.Dim8.Trim & "',"
                                        sSQL = sSQL & "'" & oaccount.Dim6.Trim & "', "
                                        sSQL = sSQL & "'" & oaccount.Dim5.Trim & "', "
                                        sSQL = sSQL & "'" & oaccount.Dim2.Trim & "', "
                                    End If
                                    sSQL = sSQL & " 0,"   'ENTERED_DR,
                                    'NBNB!!! Bytt ut komma med punktum
                                    ' Replace Str() to replace dec.point.
                                    sSQL = sSQL & Replace(Str(nSumColl2 / 100), ",", ".") & ","     'ENTERED_CR,
                                    sSQL = sSQL & " '',"  'REFERENCE6
                                    If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                        sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                                        sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & " ',"
                                        sSQL = sSQL & "'PELNOVIK " & VB6.Format(Now, "DD.MM.YYYY") & "', "
                                    Else
                                        sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM/DD/YYYY HH24:MI:SS'), "
                                        sSQL = sSQL & "'PELNOVIK ' || '" & VB6.Format(Now, "DD.MM.YYYY") & "', "
                                    End If
                                    sSQL = sSQL & " '')"  'REFERENCE30

                                    oMyDal.SQL = sSQL

                                    ' Same one-row rule as the first counter-post, with its own
                                    ' message so the failing step can be told apart.
                                    If oMyDal.ExecuteNonQuery Then
                                        If oMyDal.RecordsAffected = 1 Then
                                            bExportToGL = True
                                        Else
                                            Throw New Exception("En uventet feil oppstod ved skriving av motpost bank (Konto- og månedsbytte)." & vbCrLf & oMyDal.ErrorMessage & vbCrLf & vbCrLf & _
                                            "PelnoVik avbrytes!")
                                        End If
                                    Else
                                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                                    End If
                                End If
                                ' The accumulators are reset only after a flush, so the next
                                ' batch's month becomes the new base month. sToDateColl2 is set to
                                ' '0', and any yyyyMMdd string compares greater than that, so the
                                ' next out-of-month date always replaces it.
                                nSumColl = 0
                                nSumColl2 = 0
                                nCurrentMonth = 0
                                nDateMonth = 0
                                sFromDateColl = ""
                                sToDateColl2 = CStr(0)
                            End If

                            ' Linear search over every client's accounts for one whose trimmed
                            ' number equals the first payment's I_Account exactly; the payment
                            ' side is not trimmed. The first match wins and both loops exit,
                            ' leaving oaccount on that record for the fallback segment layouts.
                            For Each oClient In oFilesetup.Clients
                                For Each oaccount In oClient.Accounts
                                    If Trim$(oaccount.Account) = oBatch.Payments.Item(1).I_Account Then
                                        ' sPrevI_Account changes only on a match. After a miss,
                                        ' the next batch with the same unknown account takes the
                                        ' change path again; since no sum was added, that pass
                                        ' flushes nothing and simply retries the lookup.
                                        sPrevI_Account = oBatch.Payments.Item(1).I_Account
                                        sGLAccount = Trim(oaccount.GLAccount)
                                        sResultAccount = Trim(oaccount.GLResultsAccount)
                                        bFoundAccount = True
                                        Exit For
                                    End If
                                Next oaccount
                                If bFoundAccount Then
                                    Exit For
                                End If
                            Next oClient
                            ' The date is recorded whether or not the lookup succeeded.
                            sPrevDate = oBatch.Payments.Item(1).DATE_Payment
                        Else
                            bFoundAccount = True 'We have already passed algorithm for setting GL-accounts
                        End If
                        ' Batches whose account was not found in the setup are skipped: they
                        ' produce no row, add no sums and leave their payments unmarked.
                        If bFoundAccount Then
                            If bGLBank = True Then

                                '****************************
                                ' Change to GL import
                                '******************************
                                nBatchCounter = nBatchCounter + 1

                                'Write all movements from the collected paietms
                                bCheck = True
                                ' Bank mode posts the batch total as one debit row, not its
                                ' payments or invoices.
                                nMON_Invoice = oBatch.MON_InvoiceAmount
                                sDate = oBatch.Payments.Item(1).DATE_Payment

                                ' Months come from characters 5-6 of the yyyyMMdd date. The first
                                ' batch after a reset sets the base month and starts nSumColl;
                                ' later batches in that month add to nSumColl. Because a date
                                ' change already flushes, another month arrives only when the
                                ' previous group was not flushed. Example: batches of +500 and
                                ' -500 in month 3 leave nSumColl 0, with no flush and no reset; a
                                ' next batch in month 4 adds to nSumColl2.
                                If nCurrentMonth <> 0 And nCurrentMonth <> Val(Mid(sDate, 5, 2)) Then
                                    nDateMonth = Val(Mid(sDate, 5, 2))
                                    nSumColl2 = nSumColl2 + nMON_Invoice
                                    ' Plain string comparison orders equal-length yyyyMMdd strings
                                    ' like dates, so this keeps the latest out-of-month date.
                                    If sDate > sToDateColl2 Then
                                        sToDateColl2 = sDate
                                    End If
                                ElseIf nCurrentMonth = 0 Then
                                    nCurrentMonth = Val(Mid(sDate, 5, 2))
                                    nSumColl = nSumColl + nMON_Invoice
                                    sFromDateColl = sDate
                                Else
                                    nSumColl = nSumColl + nMON_Invoice
                                    ' sFromDateColl moves forward to the latest date in the base
                                    ' month, which the counter-post then uses as its accounting
                                    ' date.
                                    If sDate > sFromDateColl Then
                                        sFromDateColl = sDate
                                    End If
                                End If

                                sSQL = "Insert into GL.GL_INTERFACE "
                                sSQL = sSQL & "(STATUS, SET_OF_BOOKS_ID, ACCOUNTING_DATE, CURRENCY_CODE, DATE_CREATED, CREATED_BY, "
                                sSQL = sSQL & "ACTUAL_FLAG, USER_JE_CATEGORY_NAME, USER_JE_SOURCE_NAME, SEGMENT1, SEGMENT2, SEGMENT3, "
                                sSQL = sSQL & "SEGMENT4, SEGMENT5, SEGMENT6, SEGMENT7, SEGMENT8, SEGMENT9, ATTRIBUTE1, ATTRIBUTE2, ATTRIBUTE3, ENTERED_DR, ENTERED_CR, REFERENCE6, REFERENCE8, "
                                sSQL = sSQL & "REFERENCE10, REFERENCE30) Values "
                                sSQL = sSQL & "('NEW', "
                                sSQL = sSQL & "2021, "
                                If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                    sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                                    sSQL = sSQL & "'" & Replace(sDate, "'", "''") & "', "
                                    sSQL = sSQL & "'NOK',"
                                    sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & " ',"
                                Else
                                    ' Bank rows are dated by the batch's first payment, at
                                    ' midnight.
                                    sSQL = sSQL & "TO_DATE('" & Replace(Mid(sDate, 5, 2), "'", "''") & "/" & Replace(Mid(sDate, 7, 2), "'", "''") & "/" & Replace(Left(sDate, 4), "'", "''") & " 00:00:00', 'MM/DD/YYYY HH24:MI:SS'), "
                                    sSQL = sSQL & "'NOK',"
                                    sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM/DD/YYYY HH24:MI:SS'), "
                                End If
                                sSQL = sSQL & "23456789,"
                                sSQL = sSQL & "'A',"
                                sSQL = sSQL & "'PELNOVIK',"
                                sSQL = sSQL & "'PELNOVIK',"
                                ' The debit row uses the GL account found for the batch, split the
                                ' same way as the result account. The fallback takes GLAccount in
                                ' place of GLResultsAccount but the same Dim fields and attribute
                                ' order.
                                If Len(sGLAccount) - Len(Replace(sGLAccount, "-", "")) = 8 Then
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 1, "", "", "") & "',"
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 2, "", "", "") & "',"
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 3, "", "", "") & "',"
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 4, "", "", "") & "',"
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 5, "", "", "") & "',"
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 6, "", "", "") & "',"
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 7, "", "", "") & "',"
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 8, "", "", "") & "',"
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 9, "", "", "") & "',"
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 7, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 6, "", "", "") & "', "
                                    sSQL = sSQL & "'" & xDelim(sGLAccount, "-", 3, "", "", "") & "', "
                                Else
                                    sSQL = sSQL & "'" & oaccount.GLAccount.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim1.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim2.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim3.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim4.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim5.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim6.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim7.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim8.Trim & "',"
                                    sSQL = sSQL & "'" & oaccount.Dim6.Trim & "', "
                                    sSQL = sSQL & "'" & oaccount.Dim5.Trim & "', "
                                    sSQL = sSQL & "'" & oaccount.Dim2.Trim & "', "
                                End If
                                ' Debit is the batch amount in hundredths divided by 100, and
                                ' credit is 0. A negative batch amount therefore becomes a
                                ' negative debit rather than a credit.
                                sSQL = sSQL & Replace(Str(nMON_Invoice / 100), ",", ".") & ","
                                sSQL = sSQL & "0,"
                                ' REFERENCE6 stays empty and REFERENCE8 gets the creation time.
                                ' REFERENCE10 and REFERENCE30 are appended after the reference is
                                ' chosen.
                                sSQL = sSQL & "'',"
                                If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                    sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                                    sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & " ',"
                                Else
                                    sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM/DD/YYYY HH24:MI:SS'), "
                                End If

                                ' Reference rules. For PayType 'I', use the batch REF_Bank, or the
                                ' first payment's REF_Bank1 when the batch value is empty.
                                ' Otherwise, a batch with a single payment whose REF_Bank1 is set
                                ' uses 'REF_Bank2-REF_Bank1', or just REF_Bank1 when REF_Bank2 is
                                ' empty. All other batches use the trimmed batch REF_Bank. For
                                ' example, 'A1' and 'B2' give 'A1-B2'.
                                sReference = Nothing
                                If oBatch.Payments.Count > 0 Then
                                    If oBatch.Payments.Item(1).PayType = "I" Then
                                        If EmptyString(oBatch.REF_Bank) Then
                                            sReference = oBatch.Payments.Item(1).REF_Bank1
                                        Else
                                            sReference = Trim$(oBatch.REF_Bank)
                                        End If
                                    Else
                                        If oBatch.Payments.Count = 1 And Not EmptyString(oBatch.Payments.Item(1).REF_Bank1) Then
                                            If EmptyString(oBatch.Payments.Item(1).REF_Bank2) Then
                                                sReference = oBatch.Payments.Item(1).REF_Bank1
                                            Else
                                                sReference = oBatch.Payments.Item(1).REF_Bank2 & "-" & oBatch.Payments.Item(1).REF_Bank1
                                            End If
                                        Else
                                            sReference = Trim$(oBatch.REF_Bank)
                                        End If
                                    End If
                                End If

                                ' OCR imports describe the row in REFERENCE10 as 'OCR' plus
                                ' today's date; other formats put the bank reference there.
                                ' REFERENCE30 gets the reference in both cases, with apostrophes
                                ' doubled so the literal stays closed.
                                If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.OCR Then
                                    If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                        sSQL = sSQL & "'OCR " & VB6.Format(Now, "DD.MM.YYYY") & "', "
                                    Else
                                        sSQL = sSQL & "'OCR ' || '" & VB6.Format(Now, "DD.MM.YYYY") & "', "
                                    End If
                                Else
                                    sSQL = sSQL & "'" & Replace(sReference, "'", "''") & "',"       'REFERENCE10 (Used for description)
                                End If

                                sSQL = sSQL & "'" & Replace(sReference, "'", "''") & "')"  'REFERENCE30

                                oMyDal.SQL = sSQL

                                ' A failed bank row stops the run. Counter-posts flushed earlier
                                ' in the loop stay written.
                                If oMyDal.ExecuteNonQuery Then
                                    If oMyDal.RecordsAffected = 1 Then
                                        bExportToGL = True
                                    Else
                                        Throw New Exception("En uventet feil oppstod ved skriving av bankpost." & vbCrLf & oMyDal.ErrorMessage & vbCrLf & vbCrLf & _
                                        "PelnoVik avbrytes!")
                                    End If
                                Else
                                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                                End If
                            Else

                                '**************** ACCOUNT BANK SHOUD BE UNCHECKED ************
                                '*************************************************************
                                For Each oPayment In oBatch.Payments
                                    ' Only invoices that are final, matched and of match type
                                    ' MatchedOnCustomerAndInvoiceNo are posted. Each one yields a
                                    ' pair of rows of equal size on opposite sides: a main post
                                    ' and a counter-post.
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Final Then
                                            If oInvoice.MATCH_Matched Then
                                                'Kontering fra treff
                                                If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnCustomerAndInvoiceNo Then
                                                    ' Free texts with qualifier 4 are each put in front
                                                    ' of the text built so far, so the last one ends up
                                                    ' first. For example, texts 'A' then 'B' give 'B A '
                                                    ' followed by sMemoText.
                                                    sConcatLevelText = sMemoText 'xxx Obs sMemoText= én streng for hele Batch.
                                                    For Each oFreeText In oInvoice.Freetexts
                                                        If oFreeText.Qualifier = 4 Then
                                                            sConcatLevelText = RTrim(oFreeText.Text) & " " & sConcatLevelText
                                                        End If
                                                    Next oFreeText

                                                    nMON_Invoice = oInvoice.MON_InvoiceAmount
                                                    ' Running total of every posted matched invoice
                                                    ' across all files, passed to dbUpDayTotals at the
                                                    ' end.
                                                    nDiscountAmount = nDiscountAmount + nMON_Invoice

                                                    bCheck = True
                                                    nBatchCounter = nBatchCounter + 1

                                                    ' Rows in this branch are dated by each payment, not
                                                    ' by the batch's first payment.
                                                    sDate = oPayment.DATE_Payment

                                                    sSQL = "Insert into GL.GL_INTERFACE "
                                                    sSQL = sSQL & "(STATUS, SET_OF_BOOKS_ID, ACCOUNTING_DATE, CURRENCY_CODE, DATE_CREATED, CREATED_BY, "
                                                    sSQL = sSQL & "ACTUAL_FLAG, USER_JE_CATEGORY_NAME, USER_JE_SOURCE_NAME, SEGMENT1, SEGMENT2, SEGMENT3, "
                                                    sSQL = sSQL & "SEGMENT4, SEGMENT5, SEGMENT6, SEGMENT7, SEGMENT8, SEGMENT9, ATTRIBUTE1, ATTRIBUTE2, ATTRIBUTE3, ENTERED_DR, ENTERED_CR, REFERENCE6, REFERENCE8, "
                                                    sSQL = sSQL & "REFERENCE10, REFERENCE30) Values "
                                                    sSQL = sSQL & "('NEW', "
                                                    sSQL = sSQL & "2021, "
                                                    If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                                        sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                                                        sSQL = sSQL & "'" & Replace(sDate, "'", "''") & "', "
                                                        sSQL = sSQL & "'NOK',"
                                                        sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & " ',"
                                                    Else
                                                        ' The accounting date here has no time part and uses
                                                        ' the mask 'MM/DD/YYYY ', unlike the bank rows.
                                                        sSQL = sSQL & "TO_DATE('" & Replace(Mid(sDate, 5, 2), "'", "''") & "/" & Replace(Mid(sDate, 7, 2), "'", "''") & "/" & Replace(Left(sDate, 4), "'", "''") & "', 'MM/DD/YYYY '), "
                                                        sSQL = sSQL & "'NOK',"
                                                        sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM.DD.YYYY HH24:MI:SS'), "
                                                    End If
                                                    sSQL = sSQL & "23456789,"
                                                    sSQL = sSQL & "'A',"
                                                    sSQL = sSQL & "'PELNOVIK',"
                                                    sSQL = sSQL & "'PELNOVIK',"
                                                    ' A MATCH_ID with exactly eight dashes is split into
                                                    ' nine segments, with attributes from parts 7, 6 and
                                                    ' 3. The trimmed value is written back to the
                                                    ' invoice before splitting, so it stays trimmed
                                                    ' afterwards. Apostrophes in every part are doubled
                                                    ' here, unlike in the account-based layouts.
                                                    If Len(Trim(oInvoice.MATCH_ID)) - Len(Replace(Trim(oInvoice.MATCH_ID), "-", "")) = 8 Then
                                                        oInvoice.MATCH_ID = Trim(oInvoice.MATCH_ID)
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 1, "", "", ""), "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 2, "", "", ""), "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 3, "", "", ""), "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 4, "", "", ""), "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 5, "", "", ""), "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 6, "", "", ""), "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 7, "", "", ""), "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 8, "", "", ""), "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 9, "", "", ""), "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 7, "", "", ""), "'", "''") & "', "
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 6, "", "", ""), "'", "''") & "', "
                                                        sSQL = sSQL & "'" & Replace(xDelim(oInvoice.MATCH_ID, "-", 3, "", "", ""), "'", "''") & "', "

                                                    Else
                                                        ' Otherwise the whole MATCH_ID becomes SEGMENT1, and
                                                        ' the invoice's own Dim fields fill the rest in the
                                                        ' usual order.
                                                        sSQL = sSQL & "'" & Replace(oInvoice.MATCH_ID.Trim, "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim1.Trim, "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim2.Trim, "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim3.Trim, "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim4.Trim, "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim5.Trim, "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim6.Trim, "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim7.Trim, "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim8.Trim, "'", "''") & "',"
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim6.Trim, "'", "''") & "', "
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim5.Trim, "'", "''") & "', "
                                                        sSQL = sSQL & "'" & Replace(oInvoice.Dim2.Trim, "'", "''") & "', "
                                                    End If

                                                    ' The sign decides the side, and both sides take the
                                                    ' absolute value: a positive amount credits the
                                                    ' matched account, a negative one debits it. For
                                                    ' example, -2500 gives debit 25 and credit 0. Zero
                                                    ' falls into the debit branch, with 0 on both sides.
                                                    If nMON_Invoice > 0 Then
                                                        sSQL = sSQL & "0,"   'ENTERED_DR,
                                                        sSQL = sSQL & Replace(Str(Math.Abs(nMON_Invoice) / 100), ",", ".") & ","     'ENTERED_CR,
                                                    Else
                                                        sSQL = sSQL & Replace(Str(Math.Abs(nMON_Invoice) / 100), ",", ".") & ","     'ENTERED_DR,
                                                        sSQL = sSQL & "0,"   'ENTERED_CR,
                                                    End If
                                                    sSQL = sSQL & "'',"  'REFERENCE6
                                                    If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                                        sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                                                        sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & " ',"
                                                    Else
                                                        sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM.DD.YYYY HH24:MI:SS'), "
                                                    End If
                                                    ' Description is the level text, a dash and the
                                                    ' payer name, cut to 40 characters. Apostrophes are
                                                    ' removed rather than doubled, so the cut cannot
                                                    ' split an escaped pair and leave the literal open.
                                                    sSQL = sSQL & "'" & Left(Replace(sConcatLevelText & "-" & oPayment.E_Name, "'", ""), 40) & "',"  'REFERENCE10
                                                    ' The voucher number goes into REFERENCE30 of both
                                                    ' the main post and its counter-post, tying the pair
                                                    ' together.
                                                    sSQL = sSQL & "'" & Replace(oPayment.VoucherNo, "'", "''") & "')"  'REFERENCE30

                                                    oMyDal.SQL = sSQL

                                                    ' A failed main post stops the run before its
                                                    ' counter-post is attempted.
                                                    If oMyDal.ExecuteNonQuery Then
                                                        If oMyDal.RecordsAffected = 1 Then
                                                            bExportToGL = True
                                                        Else
                                                            Throw New Exception("En uventet feil oppstod ved skriving av hovedpost i Oracle." & vbCrLf & oMyDal.ErrorMessage & vbCrLf & vbCrLf & _
                                                            "PelnoVik avbrytes!")
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                                                    End If

                                                    'Write backposting
                                                    sSQL = "Insert into GL.GL_INTERFACE "
                                                    ' Counter-post for the same invoice on the result
                                                    ' account, with the same dates, description and
                                                    ' voucher as the main post.
                                                    sSQL = sSQL & "(STATUS, SET_OF_BOOKS_ID, ACCOUNTING_DATE, CURRENCY_CODE, DATE_CREATED, CREATED_BY, "
                                                    sSQL = sSQL & "ACTUAL_FLAG, USER_JE_CATEGORY_NAME, USER_JE_SOURCE_NAME, SEGMENT1, SEGMENT2, SEGMENT3, "
                                                    sSQL = sSQL & "SEGMENT4, SEGMENT5, SEGMENT6, SEGMENT7, SEGMENT8, SEGMENT9, ATTRIBUTE1, ATTRIBUTE2, ATTRIBUTE3, ENTERED_DR, ENTERED_CR, REFERENCE6, REFERENCE8, "
                                                    sSQL = sSQL & "REFERENCE10, REFERENCE30) Values "
                                                    sSQL = sSQL & "('NEW', "
                                                    sSQL = sSQL & "2021, "
                                                    If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                                        sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                                                        sSQL = sSQL & "'" & Replace(sDate, "'", "''") & " ', "
                                                        sSQL = sSQL & "'NOK',"
                                                        sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & "', "
                                                    Else
                                                        sSQL = sSQL & "TO_DATE('" & Replace(Mid(sDate, 5, 2), "'", "''") & "/" & Replace(Mid(sDate, 7, 2), "'", "''") & "/" & Replace(Left(sDate, 4), "'", "''") & "', 'MM/DD/YYYY'), "
                                                        sSQL = sSQL & "'NOK',"
                                                        sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM.DD.YYYY HH24:MI:SS'), "
                                                    End If
                                                    sSQL = sSQL & "23456789,"
                                                    sSQL = sSQL & "'A',"
                                                    sSQL = sSQL & "'PELNOVIK',"
                                                    sSQL = sSQL & "'PELNOVIK',"
                                                    ' Uses sResultAccount and oaccount from the batch's
                                                    ' account lookup, so every invoice in a batch is
                                                    ' countered on the same account.
                                                    If Len(sResultAccount) - Len(Replace(sResultAccount, "-", "")) = 8 Then
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 1, "", "", "") & "',"
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 2, "", "", "") & "',"
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 3, "", "", "") & "',"
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 4, "", "", "") & "',"
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 5, "", "", "") & "',"
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 6, "", "", "") & "',"
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 7, "", "", "") & "',"
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 8, "", "", "") & "',"
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 9, "", "", "") & "',"
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 7, "", "", "") & "', "
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 6, "", "", "") & "', "
                                                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 3, "", "", "") & "', "
                                                    Else
                                                        sSQL = sSQL & "'" & oaccount.GLResultsAccount.Trim & "',"
                                                        sSQL = sSQL & "'" & oaccount.Dim1.Trim & "',"
                                                        sSQL = sSQL & "'" & oaccount.Dim2.Trim & "',"
                                                        sSQL = sSQL & "'" & oaccount.Dim3.Trim & "',"
                                                        sSQL = sSQL & "'" & oaccount.Dim4.Trim & "',"
                                                        sSQL = sSQL & "'" & oaccount.Dim5.Trim & "',"
                                                        sSQL = sSQL & "'" & oaccount.Dim6.Trim & "',"
                                                        sSQL = sSQL & "'" & oaccount.Dim7.Trim & "',"
                                                        sSQL = sSQL & "'" & oaccount.Dim8.Trim & "',"
                                                        sSQL = sSQL & "'" & oaccount.Dim6.Trim & "', "
                                                        sSQL = sSQL & "'" & oaccount.Dim5.Trim & "', "
                                                        sSQL = sSQL & "'" & oaccount.Dim2.Trim & "', "
                                                    End If
                                                    'NBNB!!! Bytt ut komma med punktum
                                                    If nMON_Invoice > 0 Then
                                                        ' Replace Str() to replace dec.point.
                                                        sSQL = sSQL & Replace(Str(Math.Abs(nMON_Invoice) / 100), ",", ".") & ","   'ENTERED_DR,
                                                        ' Sides mirror the main post: a positive amount
                                                        ' debits the result account here while the main post
                                                        ' credited it, and a negative one credits it, so
                                                        ' each pair balances.
                                                        sSQL = sSQL & "0,"     'ENTERED_CR,
                                                    Else
                                                        sSQL = sSQL & "0,"      'ENTERED_DR
                                                        ' Replace Str() to replace dec.point.
                                                        sSQL = sSQL & Replace(Str(Math.Abs(nMON_Invoice) / 100), ",", ".") & ","     'ENTERED_CR,
                                                    End If

                                                    sSQL = sSQL & "'',"  'REFERENCE6
                                                    If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                                                        sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                                                        sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & "', "
                                                    Else
                                                        sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM.DD.YYYY HH24:MI:SS'), "
                                                    End If
                                                    ' Same 40-character description as the main post, so
                                                    ' the two rows read alike.
                                                    sSQL = sSQL & "'" & Left(Replace(sConcatLevelText & "-" & oPayment.E_Name, "'", ""), 40) & "',"  'REFERENCE10
                                                    sSQL = sSQL & "'" & Replace(oPayment.VoucherNo, "'", "''") & "')"  'REFERENCE30

                                                    oMyDal.SQL = sSQL

                                                    If oMyDal.ExecuteNonQuery Then
                                                        If oMyDal.RecordsAffected = 1 Then
                                                            bExportToGL = True
                                                        Else
                                                            Throw New Exception("En uventet feil oppstod ved skriving av motpost i Oracle." & vbCrLf & oMyDal.ErrorMessage & vbCrLf & vbCrLf & _
                                                            "PelnoVik avbrytes!")
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                                                    End If

                                                End If 'PelnoVik match

                                            End If
                                        End If
                                    Next oInvoice
                                    ' Each payment of a found batch is marked exported once its
                                    ' invoices are processed, even when none of them qualified for
                                    ' posting.
                                    oPayment.Exported = True
                                Next oPayment
                            End If
                        End If

                    End If

                Next oBatch
            Next oBabelFile

            ' Final flush after all files. The last group never meets an account or date change,
            ' so without this block its counter-post would not be written. It follows the same
            ' layout and rules as the in-loop flush, using the last looked-up account.
            If nSumColl <> 0 And bGLBank = True Then

                sSQL = "Insert into GL.GL_INTERFACE "
                sSQL = sSQL & "(STATUS, SET_OF_BOOKS_ID, ACCOUNTING_DATE, CURRENCY_CODE, DATE_CREATED, CREATED_BY, "
                sSQL = sSQL & "ACTUAL_FLAG, USER_JE_CATEGORY_NAME, USER_JE_SOURCE_NAME, SEGMENT1, SEGMENT2, SEGMENT3, "
                sSQL = sSQL & "SEGMENT4, SEGMENT5, SEGMENT6, SEGMENT7, SEGMENT8, SEGMENT9, ATTRIBUTE1, ATTRIBUTE2, ATTRIBUTE3, ENTERED_DR, ENTERED_CR, REFERENCE6, REFERENCE8, "
                sSQL = sSQL & "REFERENCE10, REFERENCE30) Values "
                sSQL = sSQL & "('NEW', "
                sSQL = sSQL & "2021, "

                ' Accounting date is the latest date in the last group's base month.
                sTreatDateChangeGL = sFromDateColl
                If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                    sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                    sSQL = sSQL & "'" & Replace(sTreatDateChangeGL, "'", "''") & "', "
                    sSQL = sSQL & "'NOK',"
                    sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & "', "
                Else
                    sSQL = sSQL & "TO_DATE('" & Replace(Mid$(sTreatDateChangeGL, 5, 2), "'", "''") & "/" & Replace(Mid$(sTreatDateChangeGL, 7, 2), "'", "''") & "/" & Replace(Left$(sTreatDateChangeGL, 4), "'", "''") & " 00:00:00', 'MM/DD/YYYY HH24:MI:SS'), "
                    sSQL = sSQL & "'NOK',"
                    sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM/DD/YYYY HH24:MI:SS'), "
                End If
                sSQL = sSQL & "23456789,"
                sSQL = sSQL & "'A',"
                sSQL = sSQL & "'PELNOVIK',"
                sSQL = sSQL & "'PELNOVIK',"
                ' Same nine-part split or Dim fallback as the in-loop flush.
                If Len(sResultAccount) - Len(Replace(sResultAccount, "-", "")) = 8 Then
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 1, "", "", "") & "',"
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 2, "", "", "") & "',"
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 3, "", "", "") & "',"
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 4, "", "", "") & "',"
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 5, "", "", "") & "',"
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 6, "", "", "") & "',"
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 7, "", "", "") & "',"
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 8, "", "", "") & "',"
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 9, "", "", "") & "',"
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 7, "", "", "") & "', "
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 6, "", "", "") & "', "
                    sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 3, "", "", "") & "', "
                Else
                    sSQL = sSQL & "'" & oaccount.GLResultsAccount.Trim & "',"
                    sSQL = sSQL & "'" & oaccount.Dim1.Trim & "',"
                    sSQL = sSQL & "'" & oaccount.Dim2.Trim & "',"
                    sSQL = sSQL & "'" & oaccount.Dim3.Trim & "',"
                    sSQL = sSQL & "'" & oaccount.Dim4.Trim & "',"
                    sSQL = sSQL & "'" & oaccount.Dim5.Trim & "',"
                    sSQL = sSQL & "'" & oaccount.Dim6.Trim & "',"
                    sSQL = sSQL & "'" & oaccount.Dim7.Trim & "',"
                    sSQL = sSQL & "'" & oaccount.Dim8.Trim & "',"
                    sSQL = sSQL & "'" & oaccount.Dim6.Trim & "', "
                    sSQL = sSQL & "'" & oaccount.Dim5.Trim & "', "
                    sSQL = sSQL & "'" & oaccount.Dim2.Trim & "', "
                End If
                ' Credit-only row for the remaining total, e.g. 99999 hundredths gives ' 999.99'.
                sSQL = sSQL & " 0,"   'ENTERED_DR,
                'NBNB!!! Bytt ut komma med punktum
                ' Replace Str() to replace dec.point.
                sSQL = sSQL & Replace(Str(nSumColl / 100), ",", ".") & ","     'ENTERED_CR,
                sSQL = sSQL & " '',"  'REFERENCE6
                If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                    sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                    sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & "', "
                    sSQL = sSQL & "'PELNOVIK " & VB6.Format(Now, "DD.MM.YYYY") & "', "
                Else
                    sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM/DD/YYYY HH24:MI:SS'), "
                    sSQL = sSQL & "'PELNOVIK ' || '" & VB6.Format(Now, "DD.MM.YYYY") & "', "
                End If
                sSQL = sSQL & " '')"  'REFERENCE30

                oMyDal.SQL = sSQL

                If oMyDal.ExecuteNonQuery Then
                    If oMyDal.RecordsAffected = 1 Then
                        bExportToGL = True
                    Else
                        Throw New Exception("En uventet feil oppstod ved skriving av motpost bank (avslutning)." & vbCrLf & oMyDal.ErrorMessage & vbCrLf & vbCrLf & _
                        "PelnoVik avbrytes!")
                    End If
                Else
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                End If
                ' Cleared once the row is written; a failure has already thrown above.
                nSumColl = 0
                ' Final out-of-month counter-post, again written only for a positive total.
                If nSumColl2 > 0 Then
                    'Export payment, normally none!!!!

                    sSQL = "Insert into GL.GL_INTERFACE "
                    sSQL = sSQL & "(STATUS, SET_OF_BOOKS_ID, ACCOUNTING_DATE, CURRENCY_CODE, DATE_CREATED, CREATED_BY, "
                    sSQL = sSQL & "ACTUAL_FLAG, USER_JE_CATEGORY_NAME, USER_JE_SOURCE_NAME, SEGMENT1, SEGMENT2, SEGMENT3, "
                    sSQL = sSQL & "SEGMENT4, SEGMENT5, SEGMENT6, SEGMENT7, SEGMENT8, SEGMENT9, ATTRIBUTE1, ATTRIBUTE2, ATTRIBUTE3, ENTERED_DR, ENTERED_CR, REFERENCE6, REFERENCE8, "
                    sSQL = sSQL & "REFERENCE10, REFERENCE30) Values "
                    sSQL = sSQL & "('NEW', "
                    sSQL = sSQL & "2021, "

                    ' Latest date seen outside the last group's base month.
                    sTreatDateChangeGL = sToDateColl2
                    If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                        sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                        sSQL = sSQL & "'" & Replace(sTreatDateChangeGL, "'", "''") & "', "
                        sSQL = sSQL & "'NOK',"
                        sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & "', "
                    Else
                        sSQL = sSQL & "TO_DATE('" & Replace(Mid(sTreatDateChangeGL, 5, 2), "'", "''") & "/" & Replace(Mid$(sTreatDateChangeGL, 7, 2), "'", "''") & "/" & Replace(Left$(sTreatDateChangeGL, 4), "'", "''") & " 00:00:00', 'MM/DD/YYYY HH24:MI:SS'), "
                        sSQL = sSQL & "'NOK',"
                        sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM/DD/YYYY HH24:MI:SS'), "
                    End If
                    sSQL = sSQL & "23456789,"
                    sSQL = sSQL & "'A',"
                    sSQL = sSQL & "'PELNOVIK',"
                    sSQL = sSQL & "'PELNOVIK',"
                    If Len(sResultAccount) - Len(Replace(sResultAccount, "-", "")) = 8 Then
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 1, "", "", "") & "',"
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 2, "", "", "") & "',"
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 3, "", "", "") & "',"
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 4, "", "", "") & "',"
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 5, "", "", "") & "',"
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 6, "", "", "") & "',"
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 7, "", "", "") & "',"
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 8, "", "", "") & "',"
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 9, "", "", "") & "',"
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 7, "", "", "") & "', "
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 6, "", "", "") & "', "
                        sSQL = sSQL & "'" & xDelim(sResultAccount, "-", 3, "", "", "") & "', "
                    Else
                        sSQL = sSQL & "'" & oaccount.GLResultsAccount.Trim & "',"
                        sSQL = sSQL & "'" & oaccount.Dim1.Trim & "',"
                        sSQL = sSQL & "'" & oaccount.Dim2.Trim & "',"
                        sSQL = sSQL & "'" & oaccount.Dim3.Trim & "',"
                        sSQL = sSQL & "'" & oaccount.Dim4.Trim & "',"
                        sSQL = sSQL & "'" & oaccount.Dim5.Trim & "',"
                        sSQL = sSQL & "'" & oaccount.Dim6.Trim & "',"
                        sSQL = sSQL & "'" & oaccount.Dim7.Trim & "',"
                        sSQL = sSQL & "'" & oaccount.Dim8.Trim & "',"
                        sSQL = sSQL & "'" & oaccount.Dim6.Trim & "', "
                        sSQL = sSQL & "'" & oaccount.Dim5.Trim & "', "
                        sSQL = sSQL & "'" & oaccount.Dim2.Trim & "', "
                    End If
                    sSQL = sSQL & " 0,"   'ENTERED_DR,
                    'NBNB!!! Bytt ut komma med punktum
                    ' Replace Str() to replace dec.point.
                    sSQL = sSQL & Replace(Str(nSumColl2 / 100), ",", ".") & ","     'ENTERED_CR,
                    sSQL = sSQL & " '',"  'REFERENCE6
                    If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = sDateChangeGLDateString And Not RunTime() Then
                        sSQL = sSQL.Replace("GL.GL_INTERFACE", "GL_INTERFACE")
                        sSQL = sSQL & "'" & Format(Now, "MM/DD/YYYY hh:mm:ss") & "', "
                        sSQL = sSQL & "'PELNOVIK " & VB6.Format(Now, "DD.MM.YYYY") & "', "
                    Else
                        sSQL = sSQL & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & " ', 'MM/DD/YYYY HH24:MI:SS'), "
                        sSQL = sSQL & "'PELNOVIK ' || '" & VB6.Format(Now, "DD.MM.YYYY") & "', "
                    End If
                    sSQL = sSQL & " '')"  'REFERENCE30

                    oMyDal.SQL = sSQL

                    If oMyDal.ExecuteNonQuery Then
                        If oMyDal.RecordsAffected = 1 Then
                            bExportToGL = True
                        Else
                            Throw New Exception("En uventet feil oppstod ved skriving av motpost bank (avslutning og månedsbytte)." & vbCrLf & oMyDal.ErrorMessage & vbCrLf & vbCrLf & _
                            "PelnoVik avbrytes!")
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                    End If
                    ' Cleared after the row succeeds; nothing reads the sums after this point.
                    nSumColl2 = 0
                End If

            End If

            ' Matched-invoice mode records the run's matched total under 'Matched_GL', keyed by
            ' today's date, the last batch's account and the profile's company. Bank mode does not
            ' touch the day totals.
            If bGLBank = False Then
                Call dbUpDayTotals(False, DateToString(Now), nDiscountAmount, "Matched_GL", sOwnref, oBabelFiles.VB_Profile.Company_ID)
            End If

        Catch ex As Exception
            ' Closes and releases the connection before rethrowing, so it is not left open. The
            ' normal path closes it after the Try.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            ' Attaches the last statement text, built or executed, so the failing insert can be
            ' identified. When the failure happened before any SQL was built, only the message is
            ' passed on.
            If Not EmptyString(sSQL) Then
                Throw New Exception("Function: TreatBriveRexGLFile" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Function: TreatBriveRexGLFile" & vbCrLf & ex.Message)
            End If
        End Try

        ' Normal exit closes the connection that stayed open across all inserts.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        oaccount = Nothing
        oClient = Nothing


        ' Reached only when no exception occurred, so the return value is always True.
        TreatBriveRexGLFile = True

    End Function

End Module

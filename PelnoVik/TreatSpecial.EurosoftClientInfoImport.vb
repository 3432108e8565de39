Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.VisualBasic.FileIO


Partial Module TreatSpecial
    ' Legg privat variabel for BabelFile-objektet.
    Public Function ImportClientInfoFromEurosoft(ByRef sFormatIn As String, ByRef sFormatOut As String, ByRef sObservationAccount As String, ByRef sPattern As String, ByRef nAllowedDifference As Double, ByRef sReminderNo As String, ByRef sErrorText As String) As Boolean
        ' Plukk Gardnr fra Eurosoft, Kundenummer og Navn til
        ' Client
        ' ClientFormat
        ' Pattern
        ' Account
        ' MATCH_DiffAccounts
        ' KIDDescription ?
        ' MatchDiff
        Dim rs As valdeNia.DAL = Nothing
        ' rs is the connection to the BBDB target database and runs every DELETE, MAX lookup,
        ' existence check and INSERT below. rs2 and rs3 are both opened on the ERP database for
        ' company 1 with profile 1. rs2 streams the client/account join, and rs3 serves the
        ' per-client PURRING lookups while rs2's reader is still being read. All three are closed
        ' in the Catch block and again after the Try.
        Dim rs2, rs3 As valdeNia.DAL
        Dim sMySQL As String = ""
        Dim sMySQL2 As String = ""
        Dim sMySQL3 As String = ""
        Dim sMySQL4 As String = ""

        Dim sReadMySQL As String = ""
        Dim sVoucherNo As String
        Dim bExecuted As Boolean
        Dim nCompany_ID As Integer

        Dim bIsOK As Boolean

        Cursor.Current = Cursors.WaitCursor

        ' Every query and insert below uses company 1, and rs2 and rs3 are opened for that same
        ' company.
        nCompany_ID = 1

        Dim aMatrix(,,) As String
        Dim sStartOfNextLine As String
        Dim sPreviousSubNo As String
        Dim sConstant As String

        ' The ID counters are Short, so CShort on a stored MAX above 32767 raises an overflow,
        ' which the Catch turns into a False result. nMatchDiff_ID is never read from the database
        ' and starts at 0, so the first MATCH_Diff row written below gets ID 1.
        Dim nClient_ID As Short
        Dim nAccount_ID As Short
        Dim nDiffAccount_ID As Short
        Dim nPattern_ID As Short
        Dim nClientFormat_ID As Short
        Dim nMatchDiff_ID As Short
        Dim sClientNo As String
        Dim sName As String

        Try

            ' Only the Catch sets bIsOK to False. The later bIsOK = True assignments leave it
            ' unchanged, so the return value tells whether the whole run finished without an
            ' exception.
            bIsOK = True 'Assume everything will be OK
            rs = New valdeNia.DAL
            rs.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            ' A failed connection throws with the DAL's message, which reaches sErrorText through
            ' the Catch. At that point sClientNo and sName are still unset and add nothing to the
            ' text.
            If rs.ConnectToDB() = False Then
                Throw New System.Exception(rs.ErrorMessage)
            End If

            ' Delete previous data
            sMySQL = "DELETE FROM Pattern"
            ' These seven DELETE statements empty the target tables completely, with no Company_ID
            ' filter, so each run rebuilds the client setup from scratch. Pattern,
            ' Match_DiffAccounts, Match_Diff, KIDDescription and Account are cleared before Client
            ' and ClientFormat. A failed DELETE throws, which aborts the run before anything is
            ' inserted.
            rs.SQL = sMySQL
            bExecuted = rs.ExecuteNonQuery()

            If bExecuted = True Then
                ' OK
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
            End If
            sMySQL = "DELETE FROM Match_DiffAccounts"
            rs.SQL = sMySQL
            bExecuted = rs.ExecuteNonQuery()

            If bExecuted = True Then
                ' OK
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
            End If
            sMySQL = "DELETE FROM Match_Diff"
            rs.SQL = sMySQL
            bExecuted = rs.ExecuteNonQuery()

            If bExecuted = True Then
                ' OK
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
            End If
            sMySQL = "DELETE FROM KIDDescription"
            rs.SQL = sMySQL
            bExecuted = rs.ExecuteNonQuery()

            If bExecuted = True Then
                ' OK
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
            End If

            sMySQL = "DELETE FROM Account"
            rs.SQL = sMySQL
            bExecuted = rs.ExecuteNonQuery()

            If bExecuted = True Then
                ' OK
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
            End If

            sMySQL = "DELETE FROM Client"
            rs.SQL = sMySQL
            bExecuted = rs.ExecuteNonQuery()

            If bExecuted = True Then
                ' OK
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
            End If


            sMySQL = "DELETE FROM ClientFormat"
            rs.SQL = sMySQL
            bExecuted = rs.ExecuteNonQuery()

            If bExecuted = True Then
                ' OK
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
            End If

            '-------------------------------
            ' Finn høyeste ClientFormatID
            sMySQL = "Select MAX(ClientFormat_ID) AS CID FROM ClientFormat where Company_ID = " & nCompany_ID & " AND FormatIn = " & sFormatIn & " AND FormatOut = " & sFormatOut
            ' sFormatIn and sFormatOut are spliced in unquoted, both here and in the ClientFormat
            ' insert, so they must already be valid SQL literals such as plain numbers.
            ' ClientFormat was emptied just above, so MAX normally finds no rows and the counter
            ' starts at 0.
            rs.SQL = sMySQL

            If rs.Reader_Execute(-1) Then
                Do While rs.Reader_ReadRecord()
                    ' A MAX without GROUP BY gives a single row, so the loop body runs once. An
                    ' empty CID text, as from MAX over no rows, maps to 0, and any other value
                    ' goes through CShort.
                    If rs.Reader_GetString("CID", True) = "" Then
                        nClientFormat_ID = 0
                    Else
                        nClientFormat_ID = CShort(rs.Reader_GetString("CID", True))
                    End If
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & rs.ErrorMessage)
            End If

            '-------------------------------
            ' Finn høyeste ClientID
            sMySQL = "Select MAX(Client_ID) AS CID FROM Client where Company_ID = " & nCompany_ID
            ' The same MAX pattern seeds nClient_ID for company 1. New clients are numbered from
            ' nClient_ID + 1 upward, one per imported client.
            rs.SQL = sMySQL

            If rs.Reader_Execute(-1) Then
                Do While rs.Reader_ReadRecord()
                    If rs.Reader_GetString("CID", True) = "" Then
                        nClient_ID = 0
                    Else
                        nClient_ID = CShort(rs.Reader_GetString("CID", True))
                    End If
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & rs.ErrorMessage)
            End If

            '-------------------------------
            ' Finn høyeste DiffAccount_ID
            sMySQL = "Select MAX(DiffAccount_ID) AS CID FROM MATCH_DiffAccounts where Company_ID = " & nCompany_ID
            ' nDiffAccount_ID is seeded from MATCH_DiffAccounts and then advanced inside the loop,
            ' both per client and per extra diff account inserted.
            rs.SQL = sMySQL

            If rs.Reader_Execute(-1) Then
                Do While rs.Reader_ReadRecord()
                    If rs.Reader_GetString("CID", True) = "" Then
                        nDiffAccount_ID = 0
                    Else
                        nDiffAccount_ID = CShort(rs.Reader_GetString("CID", True))
                    End If
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & rs.ErrorMessage)
            End If

            '-------------------------------
            ' Finn høyeste Pattern_ID
            sMySQL = "Select MAX(Pattern_ID) AS CID FROM Pattern where Company_ID = " & nCompany_ID
            ' nPattern_ID seeds the Pattern numbering. Each new client advances it by 2, because
            ' two Pattern rows (invoice and KID) are written for every client.
            rs.SQL = sMySQL

            If rs.Reader_Execute(-1) Then
                Do While rs.Reader_ReadRecord()
                    If rs.Reader_GetString("CID", True) = "" Then
                        nPattern_ID = 0
                    Else
                        nPattern_ID = CShort(rs.Reader_GetString("CID", True))
                    End If
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & rs.ErrorMessage)
            End If

            ' rs2 carries the outer reader over the ERP join for the whole loop, so it must not be
            ' reused for other SQL until the loop ends.
            rs2 = New valdeNia.DAL
            rs2.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            rs2.Company_ID = nCompany_ID
            rs2.DBProfile_ID = 1
            If rs2.ConnectToDB() = False Then
                Throw New System.Exception(rs2.ErrorMessage)
            End If

            ' rs3 is a separate ERP connection, so the reminder lookup in step 4 can execute while
            ' rs2's reader is still open.
            rs3 = New valdeNia.DAL
            rs3.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            rs3.Company_ID = nCompany_ID
            rs3.DBProfile_ID = 1
            If rs3.ConnectToDB() = False Then
                Throw New System.Exception(rs3.ErrorMessage)
            End If

            ' Import all Clients with Accounts from Visma direktekobling ----------------
            ' ---------------------------------------------------------------------------

            ' start with clientn and account
            sMySQL = "SELECT G.Klient_Nr AS ClientNo, G.GIRO_HUSLEIE AS Account, K.NAVN AS Name FROM Gard G, Klient K WHERE G.Klient_Nr = K.Nr"
            ' Each joined row supplies ClientNo, the GIRO_HUSLEIE account and the client name. A
            ' Klient with several Gard rows appears once per Gard row.
            rs2.SQL = sMySQL
            If rs2.Reader_Execute(-1) Then
                Dim nCount As Integer = 0
                Do While rs2.Reader_ReadRecord
                    nCount = nCount + 1
                    ' The row is kept only if it has a non-empty Account and its ClientNo is
                    ' either not accepted as digits by vbIsNumeric or has a Val above 0. For
                    ' example, "0" or "000" are skipped, while "12" and "AB1" pass. A row with an
                    ' empty Account is skipped whatever its ClientNo.
                    If (Not vbIsNumeric(rs2.Reader_GetString("ClientNo", True), "0123456789") OrElse Val(rs2.Reader_GetString("ClientNo", True)) > 0) And Not EmptyString(rs2.Reader_GetString("Account", True)) Then
                        ' ClientNo is quoted with doubled apostrophes. Client was emptied at the
                        ' start, so a hit here can only be a client inserted earlier in this run.
                        ' A ClientNo repeated in the join therefore keeps only its first row's
                        ' account and settings.
                        sMySQL = "SELECT * FROM Client WHERE ClientNo = '" & Replace(rs2.Reader_GetString("ClientNo", True), "'", "''") & "'" & " AND Company_ID = " & nCompany_ID
                        rs.SQL = sMySQL
                        ' When the lookup succeeds, HasRows picks the branch: no row builds a new
                        ' client with all its related rows, and an existing row leaves this source
                        ' row without any insert.
                        If rs.Reader_Execute(-1) Then
                            ' These are set before any insert, so the error text in the Catch
                            ' names the client being processed. Only the error text uses the
                            ' trimmed sName; the Client row below gets the raw Name.
                            sClientNo = rs2.Reader_GetString("ClientNo", True)
                            sName = Trim(rs2.Reader_GetString("Name", True))

                            ' Create ClientFormat for each Client
                            If Not rs.Reader_HasRows Then
                                ' not existing with this clientno?
                                sMySQL = "INSERT INTO ClientFormat (Company_ID, ClientFormat_ID, Client_ID, FormatIn, FormatOut, OwnRefText, SeqNoTotal, OutGoing, KIDStart, KIDLength, KIDValue) "
                                ' The insert uses the counters plus one and only commits them
                                ' after RecordsAffected confirms one row. Chr(34) & " " & Chr(34)
                                ' writes a one-space string in double quotes. SeqNoTotal is 0,
                                ' OutGoing is False, and the three KID fields are -1.
                                sMySQL &= "VALUES(" & nCompany_ID & ", " & (nClientFormat_ID + 1).ToString & ", " & (nClient_ID + 1).ToString
                                sMySQL = sMySQL & ", " & sFormatIn & ", " & sFormatOut & ", " & Chr(34) & " " & Chr(34) & ", " & "0"
                                sMySQL &= ", False, -1, -1, -1)"
                                rs.SQL = sMySQL
                                bExecuted = rs.ExecuteNonQuery()

                                If bExecuted = True Then
                                    If rs.RecordsAffected = 1 Then
                                        ' OK
                                        bIsOK = True
                                        ' Worked example starting from all counters at 0. The
                                        ' first client gets ClientFormat 1 and Client 1, starts
                                        ' its diff accounts at 1, uses Pattern IDs 2 and 3, and
                                        ' MatchDiff 1. The next client then starts its diff
                                        ' accounts one above the last one used, and uses Pattern
                                        ' IDs 4 and 5.
                                        nClientFormat_ID = nClientFormat_ID + 1
                                        nClient_ID = nClient_ID + 1
                                        nDiffAccount_ID = nDiffAccount_ID + 1
                                        ' updates 2 extra
                                        nPattern_ID = nPattern_ID + 2
                                        nMatchDiff_ID = nMatchDiff_ID + 1

                                        ' Create Client-record, make up new ID
                                        ' ------------------------------------

                                        ' Use ClientNo followed by 0000 as VoucherNo
                                        sVoucherNo = ""
                                        ' A digits-only ClientNo gets "0000" appended, so "123"
                                        ' becomes "1230000". Any other non-empty ClientNo gives
                                        ' "1000000", and an empty one leaves VoucherNo empty.
                                        sVoucherNo = rs2.Reader_GetString("ClientNo", True)
                                        If Not EmptyString(sVoucherNo) Then
                                            If vbIsNumeric(sVoucherNo, "0123456789") Then
                                                ' only numbers
                                                sVoucherNo = sVoucherNo & "0000"
                                            Else
                                                ' special text as clientno, yeah yeah
                                                sVoucherNo = "1000000"
                                            End If
                                        End If

                                        ' The Client row reuses the nClient_ID just committed.
                                        ' City, CountryCode, CompNo and Division all get the
                                        ' one-space double-quoted string, and DBProfile_ID is 1.
                                        sMySQL = "INSERT INTO Client(Company_ID, Client_ID, ClientNo, Name"
                                        sMySQL &= ", City, CountryCode, CompNo, Division"
                                        sMySQL &= ", DBProfile_ID, VoucherNo) "
                                        sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", " & nClient_ID.ToString
                                        sMySQL = sMySQL & ", '" & Replace(rs2.Reader_GetString("ClientNo", True), "'", "''") & "', '" & Replace(rs2.Reader_GetString("Name", True), "'", "''")
                                        sMySQL &= "', " & Chr(34) & " " & Chr(34) & ", " & Chr(34) & " " & Chr(34) & ", " & Chr(34) & " " & Chr(34) & ", " & Chr(34) & " " & Chr(34)
                                        sMySQL = sMySQL & ", " & "1" & ", '" & sVoucherNo & "')"
                                        rs.SQL = sMySQL
                                        bExecuted = rs.ExecuteNonQuery()

                                        If bExecuted = True Then
                                            If rs.RecordsAffected = 1 Then
                                                ' OK
                                                ' 1) Update Account with ClientID
                                                sMySQL = "INSERT INTO Account(Company_ID, Client_ID, Account_ID, Account) "
                                                ' Every client gets exactly one Account row with
                                                ' Account_ID 1, holding the source GIRO_HUSLEIE
                                                ' value quoted. KIDDescription later refers to this
                                                ' same Account_ID 1.
                                                sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", " & nClient_ID.ToString & ", " & "1" & ", "
                                                sMySQL = sMySQL & "'" & Replace(rs2.Reader_GetString("Account", True), "'", "''") & "')"
                                                rs.SQL = sMySQL
                                                bExecuted = rs.ExecuteNonQuery()

                                                If bExecuted = True Then
                                                    If rs.RecordsAffected = 1 Then
                                                        ' OK
                                                        ' 2) Insert MATCH_DiffAccount with observation account:
                                                        bIsOK = True
                                                        ' sObservationAccount is spliced unquoted into the
                                                        ' Pattern column, so the caller must pass it as a
                                                        ' ready SQL literal. The row has Type 1 and Function
                                                        ' 'NOMATCH'. After it succeeds, nDiffAccount_ID
                                                        ' moves on to the next free ID.
                                                        sMySQL = "INSERT INTO MATCH_DiffAccounts(Company_ID, Client_ID, DiffAccount_ID, Name, Pattern, Type, Txt, Function) "
                                                        sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", " & nClient_ID.ToString & ", " & nDiffAccount_ID.ToString
                                                        sMySQL = sMySQL & ", 'Observasjonskonto', " & sObservationAccount & ", 1, " & Chr(34) & " " & Chr(34)
                                                        sMySQL &= ", 'NOMATCH')"
                                                        rs.SQL = sMySQL
                                                        bExecuted = rs.ExecuteNonQuery()

                                                        If bExecuted = True Then
                                                            If rs.RecordsAffected = 1 Then
                                                                ' OK
                                                                nDiffAccount_ID = nDiffAccount_ID + 1
                                                            Else
                                                                Throw New System.Exception(LRS(16010, "MATCH_DiffAccount (observation)", Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                            End If
                                                        Else
                                                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                        End If

                                                        ' 3) make 1 updates for diffaccount
                                                        ' 1 Differanse
                                                        sMySQL = "INSERT INTO MATCH_DiffAccounts(Company_ID, Client_ID, DiffAccount_ID, Name, Pattern, Type, Txt, Function) "
                                                        ' The rounding diff account takes the ID after the
                                                        ' observation row, with Pattern 'NOT IN USE', Type 5
                                                        ' and an empty Function.
                                                        sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", " & nClient_ID.ToString & ", " & nDiffAccount_ID.ToString
                                                        sMySQL = sMySQL & ", 'Avrunding', 'NOT IN USE', 5, " & Chr(34) & " " & Chr(34)
                                                        sMySQL &= ", '')"
                                                        rs.SQL = sMySQL
                                                        bExecuted = rs.ExecuteNonQuery()

                                                        If bExecuted = True Then
                                                            If rs.RecordsAffected = 1 Then
                                                                ' OK
                                                                bIsOK = True

                                                                ' The MATCH_Diff row links the allowed difference to
                                                                ' the rounding account just written, through
                                                                ' MATCH_DiffAccountID = nDiffAccount_ID. Currency is
                                                                ' fixed to 'NOK', Exact is False and
                                                                ' AdjustPerInvoice is True.
                                                                sMySQL = "INSERT INTO MATCH_Diff(Company_ID, MatchDiff_ID, Amount, [Currency], Exact, MATCH_DiffAccountID, AdjustPerInvoice) "
                                                                ' InvariantCulture forces a dot decimal separator.
                                                                ' For example, 2.5 is written as "2.5", whereas a
                                                                ' comma culture would produce "2,5" and split the
                                                                ' VALUES list into an extra column.
                                                                sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", " & nMatchDiff_ID.ToString & ", " & nAllowedDifference.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", 'NOK'"
                                                                sMySQL = sMySQL & ", False, " & nDiffAccount_ID.ToString & ", True"
                                                                sMySQL &= ")"
                                                                rs.SQL = sMySQL
                                                                bExecuted = rs.ExecuteNonQuery()

                                                                If bExecuted = True Then
                                                                    If rs.RecordsAffected = 1 Then
                                                                        ' OK
                                                                        bIsOK = True
                                                                    Else
                                                                        Throw New System.Exception(LRS(16010, "MATCH_Diff", Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                                    End If
                                                                Else
                                                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                                End If
                                                            Else
                                                                Throw New System.Exception(LRS(16010, "MATCH_DiffAccounts", Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                            End If
                                                        Else
                                                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                        End If

                                                        ' 4) Purregebyr/renter og Avrunding hentes fra Visma-kopling (importRecordsNewFromVisma)
                                                        Dim bImportFee As Boolean = False

                                                        ' Fee accounts are imported only when the trimmed
                                                        ' sReminderNo is non-empty and vbIsNumeric accepts
                                                        ' it as digits. That same check keeps the unquoted
                                                        ' NR = value below a plain number. An empty
                                                        ' sReminderNo skips step 4 for every client.
                                                        sReadMySQL = Trim(sReminderNo) 'At least for "Neste purring"
                                                        If Not EmptyString(sReadMySQL) Then
                                                            If vbIsNumeric(sReadMySQL, "0123456789") Then
                                                                ' only numbers
                                                                bImportFee = True
                                                            End If
                                                        End If

                                                        If bImportFee Then

                                                            ' start with clientn and account
                                                            sMySQL = "SELECT GEBYR*100 AS GEBYR, KTO_GEBYR, KTO_RENTE FROM PURRING WHERE KLIENT_NR = '" & Replace(rs2.Reader_GetString("ClientNo", True), "'", "''") & "' AND NR = " & sReadMySQL
                                                            ' GEBYR is multiplied by 100 inside the query, so a
                                                            ' stored 65 is read back as 6500 and written as the
                                                            ' MATCH_Diff amount. The ClientNo is quoted the same
                                                            ' way as in the client lookup.
                                                            rs3.SQL = sMySQL
                                                            If rs3.Reader_Execute(-1) Then
                                                                ' With no matching reminder row, no fee or interest
                                                                ' accounts are created for this client, and
                                                                ' nDiffAccount_ID and nMatchDiff_ID stay where step
                                                                ' 3 left them.
                                                                If rs3.Reader_HasRows Then
                                                                    ' Only the first returned row is read; any further
                                                                    ' rows for the same client and NR are not used.
                                                                    rs3.Reader_ReadRecord()

                                                                    ' 4a) Create purregebyrkonto
                                                                    ' ------------------------------
                                                                    nDiffAccount_ID = nDiffAccount_ID + 1
                                                                    ' Both counters are advanced before the inserts. The
                                                                    ' fee diff account and its MATCH_Diff row therefore
                                                                    ' take fresh IDs, even if an insert in this step
                                                                    ' fails.
                                                                    nMatchDiff_ID = nMatchDiff_ID + 1
                                                                    sMySQL = "INSERT INTO MATCH_DiffAccounts(Company_ID, Client_ID, DiffAccount_ID, Name, Pattern, Type, Txt, Function) "
                                                                    ' Str puts a leading space before positive numbers,
                                                                    ' so Str(3) gives " 3"; Trim removes it to make the
                                                                    ' same text as ToString.
                                                                    sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", " & Trim(Str(nClient_ID)) & ", " & Trim(Str(nDiffAccount_ID))
                                                                    sMySQL = sMySQL & ", 'Purregebyr', '" & Replace(rs3.Reader_GetString("KTO_GEBYR", True), "'", "''") & "', 2, " & Chr(34) & " " & Chr(34)
                                                                    sMySQL &= ", '')"
                                                                    rs.SQL = sMySQL
                                                                    bExecuted = rs.ExecuteNonQuery()

                                                                    If bExecuted = True Then
                                                                        If rs.RecordsAffected = 1 Then
                                                                            ' OK av diffaccount

                                                                            ' create MatchDiff
                                                                            sMySQL = "INSERT INTO MATCH_Diff(Company_ID, MatchDiff_ID, Amount, [Currency], Exact, MATCH_DiffAccountID, AdjustPerInvoice) "
                                                                            ' The scaled GEBYR value is written as a quoted
                                                                            ' string into Amount, unlike the numeric allowed
                                                                            ' difference in step 3, and is linked to the fee
                                                                            ' diff account.
                                                                            sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", " & Trim(Str(nMatchDiff_ID)) & ", '" & Replace(rs3.Reader_GetString("GEBYR", True), "'", "''") & "', 'NOK'"
                                                                            sMySQL = sMySQL & ", False, " & Trim(Str(nDiffAccount_ID)) & ", True"
                                                                            sMySQL &= ")"
                                                                            rs.SQL = sMySQL
                                                                            bExecuted = rs.ExecuteNonQuery()

                                                                            If bExecuted = True Then
                                                                                If rs.RecordsAffected = 1 Then
                                                                                    ' OK av matchdiff
                                                                                Else
                                                                                    ' Failures in step 4 only show a message box and let
                                                                                    ' the import continue instead of throwing. If
                                                                                    ' ExecuteNonQuery returns False for this MATCH_Diff
                                                                                    ' insert, nothing is shown at all.
                                                                                    MsgBox("Det skar seg med oppdateringen av purregebyrbeløp." & vbNewLine & "SQL: " & sMySQL, MsgBoxStyle.Information)
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            MsgBox("Det skar seg med oppdateringen av purregebyrkonto." & vbNewLine & "SQL: " & sMySQL, MsgBoxStyle.Information)
                                                                        End If

                                                                        ' 4b) Observasjonskonto, renteinntekter
                                                                        ' Exchange Visma-observasjonkonto with Renteinntekterskonto
                                                                        nDiffAccount_ID = nDiffAccount_ID + 1
                                                                        ' The interest account row is written whenever the
                                                                        ' fee account insert executed, even if that insert
                                                                        ' affected no row. If the fee insert did not
                                                                        ' execute, the interest row is skipped along with
                                                                        ' it.
                                                                        sMySQL = "INSERT INTO MATCH_DiffAccounts(Company_ID, Client_ID, DiffAccount_ID, Name, Pattern, Type, Txt, Function) "
                                                                        sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", " & Trim(Str(nClient_ID)) & ", " & Trim(Str(nDiffAccount_ID))
                                                                        sMySQL = sMySQL & ", 'Renteinntekter', '" & Replace(rs3.Reader_GetString("KTO_RENTE", True), "'", "''") & "', 2, " & Chr(34) & " " & Chr(34)
                                                                        sMySQL &= ", '')"
                                                                        rs.SQL = sMySQL
                                                                        bExecuted = rs.ExecuteNonQuery()

                                                                        If bExecuted = True Then
                                                                            If rs.RecordsAffected = 1 Then
                                                                                ' OK
                                                                            Else
                                                                                MsgBox("Det skar seg med oppdateringen av observasjonskontoen." & vbNewLine & "SQL: " & sMySQL, MsgBoxStyle.Information)
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        MsgBox("Det skar seg med oppdateringen av purregebyrkonto." & vbNewLine & "SQL: " & sMySQL, MsgBoxStyle.Information)
                                                                    End If
                                                                End If
                                                            Else
                                                                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & rs3.ErrorMessage)
                                                            End If
                                                            ' The rs3 reader is closed after each client's
                                                            ' lookup so rs3 can execute again for the next
                                                            ' client. If the lookup itself fails, the exception
                                                            ' skips this line and the Catch closes the
                                                            ' connection.
                                                            rs3.Reader_Close()
                                                        End If

                                                        ' 5) insert 2 patterns
                                                        '1) Invoice
                                                        sMySQL = "INSERT INTO Pattern(Company_ID, DBProfile_ID, PatternGroup_ID, Pattern_ID, Client_ID, Description) "
                                                        ' The invoice pattern goes into PatternGroup 1 with
                                                        ' ID nPattern_ID and the caller's sPattern, quoted
                                                        ' with doubled apostrophes.
                                                        sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", 1, 1, " & nPattern_ID.ToString & ", " & nClient_ID.ToString
                                                        sMySQL = sMySQL & ", '" & Replace(sPattern, "'", "''") & "')"
                                                        rs.SQL = sMySQL
                                                        bExecuted = rs.ExecuteNonQuery()

                                                        If bExecuted = True Then
                                                            If rs.RecordsAffected = 1 Then
                                                                ' OK inserted Pattern (Text)
                                                                bIsOK = True
                                                            Else
                                                                Throw New System.Exception(LRS(16010, "Pattern (Invoice)", Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                            End If
                                                        Else
                                                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                        End If

                                                        '2)KID
                                                        sMySQL = "INSERT INTO Pattern(Company_ID, DBProfile_ID, PatternGroup_ID, Pattern_ID, Client_ID, Description) "
                                                        ' The KID pattern goes into PatternGroup 2 with ID
                                                        ' nPattern_ID + 1. For example, with nPattern_ID at
                                                        ' 2, the invoice row is 2 and the KID row is 3. The
                                                        ' text is 21 '#' characters, the same as the
                                                        ' KIDLength written in step 6.
                                                        sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", 1, 2, " & (nPattern_ID + 1).ToString & ", " & nClient_ID.ToString
                                                        sMySQL = sMySQL & ", '" & "#####################" & "')"
                                                        rs.SQL = sMySQL
                                                        bExecuted = rs.ExecuteNonQuery()

                                                        If bExecuted = True Then
                                                            If rs.RecordsAffected = 1 Then
                                                                bIsOK = True
                                                            Else
                                                                Throw New System.Exception(LRS(16010, "Pattern (KID)", Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                            End If
                                                        Else
                                                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                        End If

                                                    Else
                                                        Throw New System.Exception(LRS(16010, "Account", Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                    End If
                                                Else
                                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                End If

                                                ' 6) make updates for KIDDescription
                                                sMySQL = "INSERT INTO KIDDescription(Company_ID, Client_ID, Account_ID, KIDDescription_ID, KIDLength, StartPosCustomer, LengthCustomer, StartPosInvoice, LengthInvoice, CDVControl, KIDName, AllowNegative) "
                                                ' One KIDDescription per client, tied to Account_ID
                                                ' 1 with KIDDescription_ID 1. The column list gives
                                                ' KIDLength 21, customer field start 7 and length 6,
                                                ' invoice field start 13 and length 8, CDVControl
                                                ' 10, the name 'Standard', and AllowNegative False.
                                                sMySQL = sMySQL & "VALUES(" & nCompany_ID & ", " & nClient_ID.ToString & ", 1, 1, 21, 7, 6, 13, 8, 10, 'Standard', False)"
                                                rs.SQL = sMySQL
                                                bExecuted = rs.ExecuteNonQuery()

                                                If bExecuted = True Then
                                                    If rs.RecordsAffected = 1 Then
                                                        ' OK av KIDDescription
                                                        bIsOK = True
                                                    Else
                                                        Throw New System.Exception(LRS(16010, "KIDDescription", Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                    End If
                                                Else
                                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                                End If

                                            Else
                                                Throw New System.Exception(LRS(16010, "Client", Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                            End If
                                        Else
                                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                        End If

                                    Else
                                        Throw New System.Exception(LRS(16010, "ClientFormat", Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                    End If
                                Else
                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbNewLine & rs.ErrorMessage)
                                End If
                            Else ' end not exists
                                ' If existing, something is wrong, and must be updated after view;
                            End If
                        Else
                            ' A failed existence lookup aborts the whole import. Rows already
                            ' written for earlier clients are not removed by this function.
                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & rs.ErrorMessage)
                        End If
                    End If
                Loop
            Else
                ' If the ERP join cannot be executed, nothing is imported, but the target tables
                ' have already been emptied by the DELETEs above.
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & rs2.ErrorMessage)
            End If

            ' The cursor is reset here on success; the Catch resets it on failure.
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            ' Each connection is closed and set to Nothing, so the same checks after End Try find
            ' Nothing and do not close it twice.
            If Not rs2 Is Nothing Then
                rs2.Close()
                rs2 = Nothing
            End If
            If Not rs3 Is Nothing Then
                rs3.Close()
                rs3 = Nothing
            End If
            If Not rs Is Nothing Then
                rs.Close()
                rs = Nothing
            End If
            bIsOK = False
            Cursor.Current = Cursors.Default
            ' The message names the client being processed, if any, followed by the exception
            ' text, and goes back to the caller through the ByRef sErrorText.
            sErrorText = "Feil under import av klient: " & sClientNo & " " & sName & vbNewLine & ex.Message
        End Try

        ' On the success path, the connections are closed here instead of in the Catch.
        If Not rs2 Is Nothing Then
            rs2.Close()
            rs2 = Nothing
        End If
        If Not rs3 Is Nothing Then
            rs3.Close()
            rs3 = Nothing
        End If
        If Not rs Is Nothing Then
            rs.Close()
            rs = Nothing
        End If

        ' True means every step ran without an exception, including any fee steps that only raised
        ' message boxes.
        Return bIsOK

    End Function
    ''' <summary>
    ''' Runs TreatLANVORA on the BabelFiles, then writes one semicolon-separated line per invoice to
    ''' a fixed .sdv path, replacing any earlier file. It has no Try, so file errors propagate to
    ''' the caller, and it returns True whenever it reaches the end.
    ''' </summary>
    Public Function TreatRalleVio(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        Dim bOK As Boolean
        Dim sLine As String
        Dim sAmount As String
        Dim sDate As String
        Dim i As Integer
        Dim sTxt As String
        Dim aTxtArray() As String

        ' The result of TreatLANVORA is stored in bOK but does not affect the return value.
        bOK = TreatLANVORA(oBabelFiles)


        oFs = New Scripting.FileSystemObject

        ' DeleteFile is called with force set to False, so a read-only file there raises an error
        ' instead of being removed.
        If oFs.FileExists("C:\Slett\Fjellvang Forsikring\TP Retur\Avregning.sdv") Then
            oFs.DeleteFile("C:\Slett\Fjellvang Forsikring\TP Retur\Avregning.sdv", False)
        End If

        ' ForWriting with create set to True starts an empty file. The stream stays open through
        ' all the loops and is closed once at the end.
        oFile = oFs.OpenTextFile("C:\Slett\Fjellvang Forsikring\TP Retur\Avregning.sdv", Scripting.IOMode.ForWriting, True)

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' En linje per faktura
                    For Each oInvoice In oPayment.Invoices
                        ' Every line has a fixed column order; the empty ID1 to ID3 columns are
                        ' written only as separators.
                        sLine = ";" ' ID1
                        sLine = sLine & ";" ' ID2
                        sLine = sLine & ";" ' ID3
                        ' Mid is 1-based, so this takes up to six characters starting at the
                        ' fourth of the trimmed REF_Own. For example, "AB1234567" gives "234567".
                        sLine = sLine & Mid(Trim(oInvoice.REF_Own), 4, 6) & ";"


                        ' E_Name is split on single spaces. The last word becomes the uppercased
                        ' surname column, and the earlier words, uppercased and joined by single
                        ' spaces, form the next column. For example, "ab cd ef" gives "EF" and "AB
                        ' CD". An empty name gives two empty columns.
                        aTxtArray = Split(Trim(oPayment.E_Name), " ")
                        ' siste del av navnet
                        ' All caps
                        sLine = sLine & UCase(aTxtArray(UBound(aTxtArray))) & ";"

                        ' "Resten" av navnet
                        sTxt = ""
                        ' UBound - 1 leaves out the last word, which was already written, and a
                        ' one-word name skips the loop entirely.
                        For i = 0 To UBound(aTxtArray) - 1
                            If i = 0 Then
                                ' No separator for initial
                                ' All caps
                                sTxt = sTxt & UCase(aTxtArray(i))
                            Else
                                ' All caps
                                sTxt = sTxt & " " & UCase(aTxtArray(i))
                            End If
                        Next i
                        sLine = sLine & sTxt & ";"

                        sLine = sLine & ";" ' TITTEL
                        sLine = sLine & ";" ' YRKESTITTEL
                        sLine = sLine & ";" ' Jaktnummer

                        'Format the amount
                        sAmount = "-" & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ",")
                        ' The amount is written with a leading minus sign, after
                        ' ConvertFromAmountToString formats it with "," passed as its separator
                        ' argument.
                        sLine = sLine & sAmount & ";"

                        sLine = sLine & ";" ' Sats
                        ' VoucherNo goes to xDelim twice with "-" as the delimiter and field
                        ' numbers 1 and 2, filling two consecutive columns.
                        sLine = sLine & xDelim(oPayment.VoucherNo, "-", 1, "", "", "") & ";"
                        sLine = sLine & xDelim(oPayment.VoucherNo, "-", 2, "", "", "") & ";"
                        sLine = sLine & ";" ' Utbetalingsdato
                        sLine = sLine & ";" ' Utbetalingsmåte
                        ' DATE_Payment is written exactly as the payment holds it, with no
                        ' reformatting here.
                        sDate = oPayment.DATE_Payment
                        sLine = sLine & sDate & ";"

                        If oPayment.Cancel Then
                            ' The status word is joined to the last five characters of I_Account
                            ' with no separator. For example, an I_Account of "12345678901" gives
                            ' "Kansellert78901" or "Utbetalt78901".
                            sLine = sLine & "Kansellert" & Right(oPayment.I_Account, 5) & ";"
                        Else
                            sLine = sLine & "Utbetalt" & Right(oPayment.I_Account, 5) & ";"
                        End If

                        sLine = sLine & ";" ' Sumbeløp
                        sLine = sLine & ";" ' kjønn.
                        ' Only the exact E_Account text "00000000019" selects
                        ' "Utbetalingsanvisning"; every other account writes "Til konto". The last
                        ' column has no trailing semicolon.
                        If oPayment.E_Account = "00000000019" Then
                            ' Avregning
                            sLine = sLine & "Utbetalingsanvisning"
                        Else
                            sLine = sLine & "Til konto"
                        End If

                        ' The line is written once per invoice, so a payment with several invoices
                        ' repeats its name, voucher, date and status columns on each line.
                        oFile.WriteLine(sLine)
                    Next oInvoice
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' Closing the stream flushes the file. The FileSystemObject is only released, since it
        ' holds no open file of its own.
        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        ' Any failure earlier surfaces as an exception rather than a False result.
        Return True


    End Function


End Module

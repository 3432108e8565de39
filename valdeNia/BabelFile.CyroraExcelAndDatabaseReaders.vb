' Imports one of two kinds of source into the current BabelFile: rows of an Excel worksheet, or
' records returned by a stored SQL query against an ERP database. Both readers set the Special
' code on the shared cargo object, add Batch objects to oBatches and let each batch read its own
' data, then call AddInvoiceAmountOnBabelFile. ReadDatabase finds its connection and SQL text
' through GetERPDBInfo and the "DB=" and "SQL1=" parts of sFilenameIn. For some Special values it
' first shows dialogs that choose or limit what is read, and for one Special it afterwards marks
' the rows as exported. The text it returns tells the caller whether anything was imported.
Option Compare Text
Option Strict Off
Option Explicit On

Imports vbLog
Imports System.IO
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Scripting
Imports System.Text.RegularExpressions

Partial Public Class BabelFile

    ''' <summary>
    ''' Imports the worksheet with one batch per pass of its loop and returns whatever text the line
    ''' buffer holds when the loop stops.
    ''' </summary>
    Private Function ReadCyroraExcelXLS() As String

        ' Special import from Excel-worksheet

        Dim oClient As Client
        Dim oFileSetup As FileSetup
        Dim oAccount As Account
        Dim oBatch As Batch
        Dim bFoundCompany As Boolean
        Dim bTooManyAccounts As Boolean
        Dim bReturnValue As Boolean

        ' Special is stored in upper case on the cargo so that later code can compare it without
        ' regard to case.
        oCargo.Special = UCase(sSpecial)

        ' This first read only decides whether the data is supplier payments; the loop below reads
        ' again before it builds each batch.
        sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 17, 99999999)  ' "row"-number, where to find the data

        If xDelim(sImportLineBuffer, ";", 1) = "Supplier" Then
            oCargo.Temp = "SupplierPayments"
        End If

        ' We know that we always have one line in the Excel-wordksheet for each transaksjon.
        ' we will read until the Transdate-field is empty, we do not loop through and count records or do
        ' any other tricks.

        bTooManyAccounts = False

        ' Only the file setup whose ID matches iFileSetup_ID is checked, and it must have exactly
        ' one client with exactly one account. Zero or several of either raises error 11011 with a
        ' different text appended, so the GL account in cargo comes from a single account.
        For Each oFileSetup In oProfile.FileSetups
            If oFileSetup.FileSetup_ID = iFileSetup_ID Then
                ' Find account and corresp. bank;
                If oFileSetup.Clients.Count = 0 Then
                    Err.Raise(11011, "ReadCyroraExcelFile", LRS(11011) & LRS(11012))
                ElseIf oFileSetup.Clients.Count > 1 Then
                    Err.Raise(11011, "ReadCyroraExcelFile", LRS(11011) & LRS(11013))
                Else
                    For Each oClient In oFileSetup.Clients
                        If oClient.Accounts.Count = 0 Then
                            Err.Raise(11011, "ReadCyroraExcelFile", LRS(11011) & LRS(11014))
                        ElseIf oClient.Accounts.Count > 1 Then
                            ' the import - matching does not look for Accountno in formats with only
                            ' one account. Might be easier to update with the correct accountno in the
                            ' setup for the client
                            Err.Raise(11011, "ReadCyroraExcelFile", LRS(11011) & LRS(11015))
                        Else
                            For Each oAccount In oClient.Accounts
                                oCargo.I_Account = Trim$(oAccount.GLAccount)
                            Next oAccount
                        End If
                    Next oClient
                End If
            End If
        Next oFileSetup

        ' Runs until a batch's Import hands back an empty buffer; any other returned text just
        ' leads to another row read and another batch.
        Do While True
            sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 17, 99999999)     ' "row"-number, where to find the data

            bFoundCompany = False
            bFileFromBank = False

            ' Start a new batch;
            sStatusCode = "00"
            ' Every pass adds a new batch with status "00" before the worksheet is passed to it,
            ' so even the pass that ends the loop leaves one batch behind.
            oBatch = oBatches.Add()


            ' Set properties for first payment
            oBatch.objXLSheet = oXLWSheet '  for å lese av kontonr, kan være mulighet for å hoppe tilbake hvis oXLWSheet ikke er satt
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bFoundCompany = False
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        ' Invoice amounts are totalled only after all batches exist.
        bReturnValue = AddInvoiceAmountOnBabelFile()

        ReadCyroraExcelXLS = sImportLineBuffer

    End Function 'ReadCyroraExcelXLS

    ''' <summary>
    ''' Returns Nothing for the NORVANIX special without touching a database. Otherwise it returns
    ''' "NORECORDS" when the user cancels, no rows match or nothing is kept, and "" when the import
    ''' succeeds. Errors are raised or thrown for a missing database or query entry and for failed
    ''' SQL.
    ''' </summary>
    Private Function ReadDatabase() As String

        ' Henter en array med info om hver enkelt DB
        Dim sConnectionString As String = ""
        Dim sUID As String = ""
        Dim sPWD As String = ""
        Dim DB As DAL = Nothing
        Dim sMySQL As String
        Dim sDB As String
        Dim sSQLName As String
        Dim sSQL As String
        Dim sMyString As String
        Dim sDate As String ' ex. from, enter specific date
        Dim sDate2 As String 'todate, enter specific date

        Dim nArrayRecord As Integer
        Dim nRecord As Integer
        Dim bCorrectDB As Boolean
        Dim bFirstRecord As Boolean = True
        Dim bHasExported As Boolean
        ' One dialog object serves both the selection dialog and the date dialog, depending on
        ' which Special branch runs.
        Dim frmS As New frmSpecial
        Dim sExportedName As String
        Dim sExportedDate As String
        Dim sExportedAmount As String
        Dim bContinue As Boolean
        Dim bReturnValue As Boolean = True
        Dim nCounter As Integer = 0
        Dim bFound As Boolean
        Dim bFoundCompany As Boolean
        Dim iStartPosNewField As Integer
        Dim aArray(,,) As String
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bReturn As Boolean

        oCargo.Special = UCase(sSpecial)

        ' NORVANIX reads nothing from a database and returns Nothing.
        If sSpecial = "NORVANIX" Then
            ReadDatabase = Nothing
        Else
            ' In the returned three-dimensional array, the first index picks a database entry, the
            ' second a field, and the third a stored query. Field 0 holds the connection string,
            ' or the SQL text for a query entry, fields 1 and 2 hold user and password, 4 holds
            ' the name and 9 the provider.
            aArray = GetERPDBInfo(oProfile.Company_ID, 1)

            ' Get the needed connectionstring and the name of the sql given the specification from the
            ' calling program
            For nRecord = 1 To 2
                ' Only the first two ";"-separated parts of sFilenameIn are read, in either order.
                ' For example "db=erp;sql1=payments" gives sDB "ERP" and sSQLName "PAYMENTS".
                sMySQL = UCase(xDelim(sFilenameIn, ";", nRecord))
                If Left(sMySQL, 3) = "DB=" Then
                    sDB = Mid(sMySQL, 4)
                ElseIf Left(sMySQL, 5) = "SQL1=" Then
                    sSQLName = Mid(sMySQL, 6)
                End If
            Next nRecord
            If EmptyString(sDB) Then
                Err.Raise(45001, "ReadDatabase", LRSCommon(45001)) '"Could not find the specified Database in XML-file"
            End If
            If EmptyString(sSQLName) Then
                Err.Raise(45001, "ReadDatabase", LRSCommon(45001)) '"Could not find the specified Database in XML-file"
            End If

            bFound = False
            ' The database name is matched against field 4 of query slot 0. When no entry matches,
            ' error 45001 is raised and iStartPosNewField is not used.
            For iStartPosNewField = 0 To UBound(aArray, 1)
                If UCase(aArray(iStartPosNewField, 4, 0)) = sDB Then
                    bFound = True
                    Exit For
                End If
            Next iStartPosNewField
            If bFound = False Then
                Err.Raise(45001, "ReadDatabase", LRSCommon(45001)) '"Could not find the specified Database in XML-file"
            Else
                sConnectionString = aArray(iStartPosNewField, 0, 0)
                sUID = aArray(iStartPosNewField, 1, 0)
                sPWD = aArray(iStartPosNewField, 2, 0)
                ' The literal placeholders after "=" are replaced by the stored user and password.
                ' "User ID=UID" becomes "User ID=u1" when field 1 holds "u1".
                sConnectionString = Replace(sConnectionString, "=UID", "=" & sUID)
                sConnectionString = Replace(sConnectionString, "=PWD", "=" & sPWD)
            End If


            ' Create DAL-object and open connection
            ' -------------------------------------
            DB = New DAL
            DB.Provider = aArray(iStartPosNewField, 9, 0)
            DB.TypeOfDB = DAL.DatabaseType.ERPDB
            DB.Connectionstring = sConnectionString
            If Not DB.ConnectToDB() Then
                Throw New Exception(DB.ErrorMessage)
            End If

            ' For this special the user must pick one value from a list read from the database
            ' before the stored query runs.
            If UCase(sSpecial) = "LANVITIX_NV" Then

                '---- PICK UTTREKKSNUMMER ------

                frmS.sSpecial = "LANVITIX_NV"
                ' Both queries alias their column as P3PRPN, so the same column name is read
                ' whichever one runs.
                If RunTime() Then
                    DB.SQL = "SELECT P3PRPN FROM MVXJDTA.FPSUGD WHERE P3DIVI = '200' AND P3CONO = '010' GROUP BY P3PRPN ORDER BY P3PRPN DESC"
                Else
                    DB.SQL = "SELECT ForslagsNummer AS P3PRPN FROM Betalingsforslag GROUP BY ForslagsNummer ORDER BY ForslagsNummer DESC"
                End If
                If DB.Reader_Execute Then
                    ' A blank first item lets the list open without a preselected value.
                    frmS.cmbCombobox.Items.Add("")
                    Do While DB.Reader_ReadRecord
                        frmS.cmbCombobox.Items.Add(DB.Reader_GetString("P3PRPN", True))
                    Loop
                Else
                    Throw New Exception(LRSCommon(45002) & DB.ErrorMessage)

                End If
                frmS.ShowDialog()
                bContinue = False
                If frmS.bAbandon Then
                    bContinue = True
                Else
                    sMyString = frmS.cmbCombobox.Text
                End If
                ' Cancelling the dialog and leaving the choice blank have the same effect: a
                ' message, "NORECORDS", and the jump to cleanup.
                If EmptyString(sMyString) Then
                    bContinue = True
                End If
                frmS = Nothing
                If bContinue Then
                    MsgBox("No 'uttrekksnummer' was selected." & vbCrLf & vbCrLf & "PelnoVik avbrytes!", MsgBoxStyle.OkOnly, "PelnoVik avbrytes!")
                    ReadDatabase = "NORECORDS"
                    GoTo ExitTheFunction
                End If

            End If

            ' Every Special beginning with these 20 characters gets the date dialog. Only the
            ' exact value reads the stored last export date, and the others default both dates to
            ' today.
            If Left(UCase(sSpecial), 20) = "MIDEREL LIV HENTDATA" Then

                ' get latest date from table Parametere
                ' 06.10.2016 - added filter for company_ID
                If UCase(sSpecial) = "MIDEREL LIV HENTDATA" Then
                    sSQL = "SELECT SisteEksportDato FROM BankAvstKoll.Parametere WHERE Company_ID = " & oProfile.Company_ID.ToString
                    DB.SQL = sSQL
                    If DB.Reader_Execute Then
                        If DB.Reader_HasRows Then
                            Do While DB.Reader_ReadRecord
                                sDate = DB.Reader_GetString("SisteEksportDato", True)
                                If sDate = "" Then
                                    sDate = Trim$(Str(VB.Day(Now))) & "." & Trim$(Str(Month(Now))) & "." & Trim$(Str(Year(Now)))
                                Else
                                    ' A stored value in yyyyMMdd form is rearranged to dd.MM.yyyy
                                    ' for display. An empty value falls back to today, unpadded as
                                    ' d.M.yyyy.
                                    sDate = Right(sDate, 2) & "." & Mid(sDate, 5, 2) & "." & Left(sDate, 4)
                                End If
                            Loop
                        Else
                            sDate = Trim$(Str(VB.Day(Now))) & "." & Trim$(Str(Month(Now))) & "." & Trim$(Str(Year(Now)))
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & DB.ErrorMessage)
                    End If

                    sDate2 = PadLeft(Trim$(Str(VB.Day(Now))), 2, "0") & "." & PadLeft(Trim$(Str(Month(Now))), 2, "0") & "." & Trim$(Str(Year(Now)))
                Else
                    sDate = Trim$(Str(VB.Day(Now))) & "." & Trim$(Str(Month(Now))) & "." & Trim$(Str(Year(Now)))
                    sDate2 = Trim$(Str(VB.Day(Now))) & "." & Trim$(Str(Month(Now))) & "." & Trim$(Str(Year(Now)))
                End If
                bContinue = False
                ' The dialog reopens until the user accepts the range, either because no older
                ' unexported payments exist or because the user answers Yes. Cancelling leaves
                ' with "NORECORDS".
                Do While bContinue = False
                    frmS.sSpecial = "SYBEVEL"
                    frmS.Text1.Text = sDate 'Using current date as startdate
                    frmS.Text2.Text = sDate2 'Using current date as todate
                    frmS.ShowDialog()
                    If frmS.bAbandon Then
                        ReadDatabase = "NORECORDS"
                        GoTo ExitTheFunction
                    End If
                    bHasExported = True
                    ' Turns d.M.yyyy text back into yyyyMMdd by taking the last four characters as
                    ' the year and padding month and day to two digits. "5.3.yyyy" gives yyyy0305.
                    ' The regex then strips anything that is not a digit.
                    sDate = Right(frmS.Text1.Text, 4) & PadLeft(Split(frmS.Text1.Text, ".")(1), 2, "0") & PadLeft(Split(frmS.Text1.Text, ".")(0), 2, "0")
                    sDate = Regex.Replace(sDate, "[^0-9]", "")

                    sDate2 = Right(frmS.Text2.Text, 4) & PadLeft(Split(frmS.Text2.Text, ".")(1), 2, "0") & PadLeft(Split(frmS.Text2.Text, ".")(0), 2, "0")
                    sDate2 = Regex.Replace(sDate2, "[^0-9]", "")


                    ' The checkbox decides whether the export filter stays in the stored query.
                    If frmS.Check1.CheckState = CheckState.Checked Then
                        bHasExported = True
                    Else
                        bHasExported = False
                    End If

                    sSQL = "SELECT DATE_Payment FROM BankAvstKoll.Payment WHERE DATE_PAYMENT < " & sDate & "AND Exported = 0 AND MATCH_Matched <> 1 ORDER BY DATE_Payment ASC"
                    DB.SQL = sSQL
                    If DB.Reader_Execute Then
                        If DB.Reader_HasRows Then
                            ' DefaultButton2 makes No the default answer, so pressing Enter
                            ' reopens the dialog.
                            Dim q As Short = MsgBox("Det finnes flere poster med dato tidligere bokføringsdato enn angitt fra-dato " & sDate & ", som ikke tidligere er eksportert." & vbCrLf & vbCrLf & "Ønsker du å fortsette eksporten med dette datoutvalget?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Ueksporterte poster finnes!")
                            If q = MsgBoxResult.Yes Then
                                bContinue = True
                            Else
                                bContinue = False
                            End If
                        Else
                            bContinue = True
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & DB.ErrorMessage)
                    End If
                Loop


            End If 'sSpecial = "MIDEREL LIV HENTDATA" Then

            ' loop through arrayrecord
            ' Set bCorrectDB to .T. if correct array-entry for the specified SQL is found
            bCorrectDB = False
            ' Finds the query whose field 4 equals sSQLName within the chosen database entry and
            ' takes its SQL text from field 0.
            For nArrayRecord = 0 To UBound(aArray, 3)
                If UCase(sSQLName) = UCase(aArray(iStartPosNewField, 4, nArrayRecord)) Then 'SQL
                    sSQL = aArray(iStartPosNewField, 0, nArrayRecord) 'SQL1
                    'HVis den inneholder replacement på kriteriene.
                    sSQL = Replace(sSQL, "BB_MyText", Replace(Trim(sMyString), "'", "''"))
                    bCorrectDB = True
                    Exit For
                End If
            Next
            If Left(UCase(sSpecial), 20) = "MIDEREL LIV HENTDATA" Then
                ' The placeholders receive the yyyyMMdd dates from the dialog. When the checkbox
                ' is unchecked, the exact text " AND P.Exported = 0" is also removed, so rows that
                ' were already exported are included.
                If InStr(1, sSQL, "BB_FromDate", CompareMethod.Text) > 0 Then
                    sSQL = Replace(sSQL, "BB_FromDate", sDate)
                End If
                If InStr(1, sSQL, "BB_ToDate", CompareMethod.Text) > 0 Then
                    sSQL = Replace(sSQL, "BB_ToDate", sDate2)
                End If

                If bHasExported = False Then
                    sSQL = Replace(sSQL, " AND P.Exported = 0", "")
                End If
            End If

            If bCorrectDB Then
                DB.SQL = sSQL
                If DB.Reader_Execute Then
                    If DB.Reader_HasRows Then
                        Do While DB.Reader_ReadRecord
                            nCounter = nCounter + 1
                            ' The file ID, import format and period are read from the first record
                            ' only, and only when the SQL text contains those column names in
                            ' exactly that case.
                            If nCounter = 1 Then
                                ' 02.04.2009
                                ' Should use the fileidnumber received if specified
                                ' makes it possible to link back to our table
                                ' Have done the same for typeofFormat
                                If InStr(sSQL, "BBRET_FileID", CompareMethod.Binary) <> 0 Then
                                    sFile_ID = DB.Reader_GetString("BBRET_FileID", True)
                                End If
                                If InStr(sSQL, "BBRET_ImportFormat", CompareMethod.Binary) <> 0 Then
                                    iImportFormat = DB.Reader_GetString("BBRET_ImportFormat", True)
                                End If
                                ' Nets-P52
                                If InStr(sSQL, "BBRET_Period", CompareMethod.Binary) <> 0 Then
                                    nPeriod = DB.Reader_GetString("BBRET_Period", True)
                                End If
                            End If

                            bFoundCompany = False
                            bFileFromBank = False
                            sStatusCode = "00"

                            ' Each record seen by this loop adds one batch carrying the profile,
                            ' format, status and cargo. The batch then receives the open reader
                            ' together with the SQL text and reads its own data from them.
                            oBatch = oBatches.Add()


                            oBatch.objFile = oFile
                            oBatch.VB_Profile = oProfile
                            oBatch.ImportFormat = iImportFormat
                            oBatch.StatusCode = sStatusCode
                            '27.06.2018 - Added Cargo, so we get Special
                            oBatch.Cargo = oCargo
                            bFirstRecord = False
                            bReturnValue = oBatch.ReadDatabase(DB, sSQL)
                            bFirstRecord = True
                            bFoundCompany = False
                        Loop
                    Else
                        ' No rows: nothing is imported.
                        ReadDatabase = "NORECORDS"
                        GoTo ExitTheFunction
                    End If
                Else
                    Throw New Exception(LRSCommon(45002) & DB.ErrorMessage) 'Feil ved uttrekk av data
                End If
            Else
                Err.Raise(45001, "ReadDatabase", LRSCommon(45001)) 'Kunne ikke finne riktig DB
            End If

            bReturn = AddInvoiceAmountOnBabelFile()

            If UCase(sSpecial) = "MIDEREL LIV HENTDATA" Then

                'here is code testing if there exists exported payments on the file
                Dim bExistsExported As Boolean = False
                Dim bContinue2 As Boolean = False
                Dim sDateNewLastExportDate As String = "19900101"
                ' Merging later is requested by the presence of BBRET_MERGE anywhere in the SQL
                ' text.
                Dim bMerge As Boolean = InStr(1, sSQL, "BBRET_MERGE", CompareMethod.Text) > 0
                ' The scan covers every batch; the first exported payment found is kept for the message.
                For Each oBatch In Batches
                    For Each oPayment In oBatch.Payments
                        ' Dates are compared as text, so the largest value wins only when every
                        ' date uses the same yyyyMMdd form. "19900101" is the starting floor.
                        If oPayment.DATE_Payment > sDateNewLastExportDate Then
                            sDateNewLastExportDate = oPayment.DATE_Payment
                        End If
                        If oPayment.Exported = True And Not bExistsExported Then
                            sExportedName = oPayment.E_Name
                            sExportedDate = oPayment.DATE_Payment
                            sExportedAmount = ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ",")
                            bExistsExported = True
                        End If
                    Next oPayment
                Next
                ' The question shows only the first exported payment found, with its amount
                ' formatted through ConvertFromAmountToString.
                If bExistsExported = True Then
                    Dim p As Short = MsgBox("Enkelte av betalingene er tidligere eksportert. " & vbCrLf & "Første post er: " & vbCrLf & vbCrLf & "Navn: " & sExportedName & vbCrLf & "Betalingsdato: " & sExportedDate & vbCrLf & "Beløp: " & sExportedAmount & vbCrLf & vbCrLf & "Ønsker du å fortsette?", MsgBoxStyle.YesNo, "Eksportert tidligere")
                    If p = MsgBoxResult.Yes Then
                        bContinue2 = True
                    Else
                        bContinue2 = False
                    End If
                Else
                    bContinue2 = True
                End If
                'here ends code testing if there exists exported payments on the file


                'Updates SisteEksportdato in company_ID
                If bContinue2 = True Then
                    ' Keeps the SQL from its last WHERE to the end and appends it to an UPDATE
                    ' that joins BabelFile, Batch and Payment. The kept clause must therefore
                    ' refer only to the BB, B and P aliases defined there.
                    sSQL = Mid(sSQL, InStrRev(sSQL, "WHERE", -1, CompareMethod.Text))
                    sSQL = "UPDATE BankAvstKoll.Payment SET Exported = 1 FROM BankAvstKoll.BabelFile BB join BankAvstKoll.Batch B ON BB.Company_ID = B.Company_ID AND BB.BabelFile_ID = B.BabelFile_ID JOIN BankAvstKoll.Payment P ON B.Company_ID = P.Company_ID AND B.BabelFile_ID = P.BabelFile_ID AND B.Batch_ID = P.Batch_ID " & sSQL


                    DB.SQL = sSQL
                    If DB.ExecuteNonQuery() Then
                        ' When the update marks no rows, the imported batches are dropped and the
                        ' result becomes "NORECORDS". The last export date below is still written.
                        If DB.RecordsAffected > 0 Then
                        Else
                            MsgBox("Ingen poster ble markert som oppdatert." & vbCrLf & vbCrLf & "PelnoVik avbrytes!", MsgBoxStyle.OkOnly, "Feil under uttrekk av data!")
                            Batches = Nothing   'way to deallocate ready imported payments
                            ReadDatabase = "NORECORDS"
                        End If 'update sucsess?
                    Else
                        Throw New Exception(LRSCommon(45002) & vbCrLf & DB.ErrorMessage) ' Feil ved uttrekk av data
                    End If 'update executed?

                    ' Saves the latest payment date found in the scan, or "19900101" when no
                    ' payments were read, as the company's new last export date.
                    sSQL = "UPDATE BankAvstKoll.Parametere SET SisteEksportDato = '" & Replace(sDateNewLastExportDate, "'", "''") & "' WHERE Company_ID = " & Trim(Str(oProfile.Company_ID))
                    DB.SQL = sSQL
                    If DB.ExecuteNonQuery() Then
                    Else
                        Throw New Exception(LRSCommon(45002) & vbCrLf & DB.ErrorMessage) ' Feil ved uttrekk av data
                    End If
                Else
                    ' Answering No drops every imported batch.
                    Batches = Nothing   'way to deallocate ready imported payments
                    ReadDatabase = "NORECORDS"
                End If 'bContinue2

                ' The merge runs only on batches that were kept.
                If bMerge And Not ReadDatabase = "NORECORDS" Then
                    Visma_Merge(True)
                    Visma_MergeCreditNotes()
                End If
                If Not ReadDatabase = "NORECORDS" Then
                    ReadDatabase = Nothing
                End If
            End If 'miderel codeblock

            If Not ReadDatabase = "NORECORDS" Then
                ReadDatabase = ""
            End If
        End If ' sSpecial = "NORVANIX" Then
' The NORVANIX path also ends here, but it never opens a connection, so DB is still Nothing.
ExitTheFunction:
        ' Every way out that does not throw comes here, so the connection is closed once, here.
        If Not DB Is Nothing Then
            DB.Close()
            DB = Nothing
        End If

    End Function 'ReadDatabase
End Class

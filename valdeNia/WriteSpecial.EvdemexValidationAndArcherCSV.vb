' Detects repeated and already-paid matches among matched payments and writes semicolon-separated
' lockbox export files. Evdemex_ValidateDoublePayments rebuilds the scratch table
' PatentDoubleCheck from matched invoices, resolving each Match_ID against the ERP Payables table
' through ERPNumericValue. It then flags repeated Match_IDs and payables the ERP already shows as
' paid, and runs a report over that table. Write_Archer_US_CSV walks files, batches, payments and
' invoices in that order, appending one line per qualifying invoice and marking handled payments
' as exported. Option Compare Text makes the string comparisons below, such as those against
' "NY_ORDRE" and "LBX", case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports valdeNia.Payment
Imports valdeNia.DAL
Imports valdeNia.BabelFiles.Division
Imports valdeNia.BabelFiles.Bank
Imports Scripting

Partial Module WriteSpecial

    ''' <summary>
    ''' Works in three passes over PatentDoubleCheck: fill, flag repeats, flag paid payables. It
    ''' then runs the first report numbered 3 of file setup 2. Returns that report's EmptyReport, or
    ''' False when the report run fails or no such report exists. Any database failure is raised as
    ''' an exception after the Finally block closes all connections.
    ''' </summary>
    Private Function Evdemex_ValidateDoublePayments(ByVal oProfile As valdeNia.Profile, ByVal bPostAgainstObservationAccount As Boolean, ByVal oBabelFiles As BabelFiles) As Boolean
        Dim sMySQL As String
        Dim sSQL As String
        ' Two connections to the same BBDB database are needed because myDAL keeps a reader open
        ' over the source rows while myDAL2 runs the INSERT and UPDATE statements for each row.
        Dim myDAL As DAL = Nothing
        Dim myDAL2 As DAL = Nothing
        ' This one value serves as the ERP connection's Company_ID, as the Company_ID filter on
        ' Payment and as the Company_Id written into every inserted row.
        Dim sERPDB As String = "1"
        Dim myERPDAL As DAL = Nothing
        Dim sMatch_ID As String
        Dim sOCRMatch_ID As String
        Dim sE_Account As String
        Dim sERPKey As String
        ' In these ERP query templates the lookups below call Replace on the Match_ID token with
        ' the normalized key. TotalAmount*100 puts the ERP amount into hundredths, the same unit
        ' as the MON_ amounts stored locally.
        Dim GetPayable_SQL As String = "SELECT PayableID, ApplicationId, TotalAmount*100 AS IAmount FROM Payables WHERE OrderId = Match_Id"
        ' Finds a payable with a non-zero PaidStateCode and no OrderPayableId. A hit means the
        ' payable is already settled in the ERP.
        Dim GetObservationRecords_SQL As String = "SELECT PayableID FROM Payables WHERE PayableId = Match_Id AND PaidStateCode <> 0 AND OrderPayableId IS NULL"
        ' Stricter variant of the observation check that also ignores PaidStateCode 3. It is used
        ' only for the two E_Account values tested further down.
        Dim CheckObservationPayments_SQL As String = "SELECT PayableID FROM Payables WHERE PayableId = Match_Id AND PaidStateCode <> 0 AND PaidStateCode <> 3 AND OrderPayableId IS NULL"
        Dim bUseNETSBased As Boolean
        Dim x As Integer
        Dim oBabelReport As BabelReport
        Dim oFileSetup As FileSetup
        ' Stays False and is returned as such when no file-setup report numbered 3 is found.
        Dim bEmptyReport As Boolean = False

        Try
        myDAL = New DAL()
        myDAL.TypeOfDB = DAL.DatabaseType.BBDB
        If myDAL.ConnectToDB() = False Then
            Throw New System.Exception(myDAL.ErrorMessage)
        End If

        myDAL2 = New DAL()
        myDAL2.TypeOfDB = DAL.DatabaseType.BBDB
        If myDAL2.ConnectToDB() = False Then
            Throw New System.Exception(myDAL2.ErrorMessage)
        End If

        myERPDAL = New DAL()
        myERPDAL.TypeOfDB = DAL.DatabaseType.ERPDB
        myERPDAL.Company_ID = CInt(sERPDB)
        myERPDAL.DBProfile_ID = 1 'Always for paymentfiles for the time being
        If myERPDAL.ConnectToDB() = False Then
            Throw New System.Exception(myERPDAL.ErrorMessage)
        End If

        If bUseNETSBased Then
            GetPayable_SQL = "SELECT PayableID FROM Payables WHERE OrderPayableId = Match_Id"
            GetObservationRecords_SQL = "SELECT PayableID FROM Payables WHERE PayableId = Match_Id AND PaidState <> 0"
        End If

        ' Clearing the table starts each run from an empty scratch set. If the DELETE fails, the
        ' table is taken to be missing and is created with its primary key and a Match_ID index.
        sMySQL = "DELETE FROM PatentDoubleCheck"
        myDAL.SQL = sMySQL
        If myDAL.ExecuteNonQuery Then
        Else
            ' The primary key allows one row per company, file, batch, payment and invoice. A
            ' second insert for the same invoice makes ExecuteNonQuery fail.
            sMySQL = "CREATE TABLE PatentDoubleCheck ( " & _
                     "[Company_Id] Integer NOT NULL, " & _
                     "[BabelFile_Id] Double NOT NULL, " & _
                     "[Batch_Id] Double NOT NULL, " & _
                     "[Payment_ID] Double NOT NULL, " & _
                     "[Invoice_ID] Double NOT NULL, " & _
                     "[CustomerNo] Text(25) WITH Compression, " & _
                     "[InvoiceNo] Text(25) WITH Compression, " & _
                     "[Match_ID] Text(35) WITH Compression, " & _
                     "[DoublettType] Integer, " & _
                     "[Amount] Double, " & _
                     "CONSTRAINT [pk_Index] PRIMARY KEY (Company_Id, BabelFile_Id, Batch_ID, Payment_ID, Invoice_Id))"
            myDAL.SQL = sMySQL
            myDAL.ExecuteNonQuery()

            ' The Match_ID index serves the GROUP BY and the UPDATE ... WHERE Match_ID statements
            ' that follow.
            sMySQL = "CREATE INDEX MyTable_idx1 on PatentDoubleCheck(Match_ID)"
            myDAL.SQL = sMySQL
            myDAL.ExecuteNonQuery()
        End If

        ' Temp add of E_account
        sMySQL = "SELECT E_Account FROM PatentDoubleCheck"
        ' Probes for the E_Account column. On a table created without it, the SELECT fails and the
        ' column is added with a default, so later inserts that omit E_Account still succeed.
        myDAL.SQL = sMySQL
        If Not myDAL.Reader_Execute Then
            sMySQL = "ALTER TABLE PatentDoubleCheck ADD COLUMN " & _
                     "E_Account CHAR (35) DEFAULT "" ""NOT NULL"
            myDAL.SQL = sMySQL
            myDAL.ExecuteNonQuery()
        End If


        ' Reads every invoice that is final, matched and of MATCH_Type 0, with its payment, for
        ' payments that have a positive MATCH_Matched. Because the WHERE clause tests invoice
        ' columns, payments without a joined invoice drop out despite the LEFT JOIN.
        sMySQL = "SELECT P.BabelFile_ID, P.Batch_ID, P.Payment_ID, I.Invoice_ID, " & _
            "P.MON_InvoiceAmount, P.E_Name, I.MON_InvoiceAmount AS IAmount, " & _
            "I.Match_ID, I.CustomerNo, I.InvoiceNo, I.MyField, P.E_Account AS E_Account "
        sMySQL = sMySQL & "FROM Payment P LEFT JOIN Invoice I ON P.Company_ID = I.Company_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Batch_ID = I.Batch_ID and P.Payment_ID = I.Payment_ID "
        sMySQL = sMySQL & "WHERE P.Company_ID = " & sERPDB & " AND P.MATCH_Matched > 0 AND I.MATCH_Final = True AND I.MATCH_Matched = True AND I.MATCH_Type = 0"

        myDAL.SQL = sMySQL

        If myDAL.Reader_Execute Then
            Do While myDAL.Reader_ReadRecord
                sOCRMatch_ID = ""

                ' In the NETS-based branch, the ERP key comes from CustomerNo rather than
                ' Match_ID, and the found PayableID, or CustomerNo itself when nothing is found,
                ' becomes sOCRMatch_ID.
                If bUseNETSBased Then
                    ' Note.
                    ' CustomerNo contains AutoMatchId
                    ' MyField contains Payable_ID
                    ' InvoiceNo contains KID

                    If myDAL.Reader_GetString("CustomerNo", True) <> "NY_ORDRE" Then
                        If myDAL.Reader_GetString("CustomerNo", True).Length > 0 Then
                            ' ERPNumericValue returns Nothing for text that is not a plain number,
                            ' so a non-numeric CustomerNo skips the ERP lookup entirely.
                            sERPKey = ERPNumericValue(myDAL.Reader_GetString("CustomerNo", True))
                            If Not sERPKey Is Nothing Then
                                myERPDAL.SQL = Replace(GetPayable_SQL, "Match_ID", sERPKey)
                            End If
                            If Not sERPKey Is Nothing AndAlso myERPDAL.Reader_Execute Then
                                ' Will use OCR-number
                                If myERPDAL.Reader_HasRows Then
                                    myERPDAL.Reader_ReadRecord()
                                    sOCRMatch_ID = myERPDAL.Reader_GetString("PayableID", True)
                                Else
                                    ' No ERP payable was found, so the raw CustomerNo is kept as
                                    ' the match value.
                                    sOCRMatch_ID = myDAL.Reader_GetString("CustomerNo", True)
                                End If
                            End If
                        End If
                    Else
                        sOCRMatch_ID = myDAL.Reader_GetString("Match_ID", True)
                    End If
                Else
                    ' As the reader is opened with perhaps sorting on Match_ID, we must have a single connection to Invoices
                    If myDAL.Reader_GetString("CustomerNo", True) <> "NY_ORDRE" Then 'Obs! "NY" OCR-nummer, ikke les
                        If myDAL.Reader_GetString("Match_ID", True).Length > 0 Then
                            ' added caseinsensitive search 12.012.2004
                            sERPKey = ERPNumericValue(myDAL.Reader_GetString("Match_ID", True))
                            If Not sERPKey Is Nothing Then
                                myERPDAL.SQL = Replace(GetPayable_SQL, "Match_ID", sERPKey)
                            End If
                            If Not sERPKey Is Nothing AndAlso myERPDAL.Reader_Execute Then
                                If myERPDAL.Reader_HasRows Then
                                    Dim i As Long = 0
                                    ' Each ERP payable returned for the order produces its own
                                    ' PatentDoubleCheck row, keyed by the current payment and
                                    ' invoice.
                                    Do While myERPDAL.Reader_ReadRecord()
                                        i = i + 1
                                        sOCRMatch_ID = myERPDAL.Reader_GetString("PayableID", True)

                                        sSQL = "INSERT INTO PatentDoubleCheck(Company_Id, BabelFile_Id, Batch_Id, Payment_ID, Invoice_ID, "
                                        sSQL = sSQL & "CustomerNo , InvoiceNo, Match_ID, DoublettType, Amount, E_Account) "
                                        sSQL = sSQL & "VALUES(" & sERPDB & ", " & myDAL.Reader_GetString("BabelFile_ID", True) & ", " & myDAL.Reader_GetString("Batch_ID", True)
                                        sSQL = sSQL & ", " & myDAL.Reader_GetString("Payment_ID", True) & ", " & myDAL.Reader_GetString("Invoice_ID", True)

                                        ' The InvoiceNo column receives the ERP ApplicationID, and
                                        ' Amount receives the ERP IAmount in hundredths. Single
                                        ' quotes in text values are doubled so they stay inside
                                        ' the SQL literals.
                                        sSQL = sSQL & ", '" & Replace(myDAL.Reader_GetString("CustomerNo", True), "'", "''") & "', '" & Replace(myERPDAL.Reader_GetString("ApplicationID", True), "'", "''")
                                        sSQL = sSQL & "', '" & Replace(sOCRMatch_ID, "'", "''") & "', 0, " & myERPDAL.Reader_GetString("IAmount", True) & ", '" & Replace(myDAL.Reader_GetString("E_Account", True), "'", "''") & "')"
                                        If vb_Utils.RunTime = True Then
                                        Else
                                            sSQL = "INSERT INTO PatentDoubleCheck(Company_Id, BabelFile_Id, Batch_Id, Payment_ID, Invoice_ID, CustomerNo, InvoiceNo, Match_ID, DoublettType, Amount, E_Account) VALUES(1, 2, 3, 1, 2, 'XR005782529', 'Sant', '57825', 0, 2020000, '50011610886')"
                                        End If
                                        myDAL2.SQL = sSQL

                                        If myDAL2.ExecuteNonQuery Then
                                            If myDAL2.RecordsAffected > 0 Then
                                            Else
                                            End If
                                        Else
                                            ' A failed insert aborts the whole validation with
                                            ' message 45002 plus the database error. The Finally
                                            ' block then closes the connections.
                                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & myDAL2.ErrorMessage)
                                        End If

                                    Loop ' Any ERPRecords
                                Else

                                End If 'Any ERPRecords
                            End If
                        End If
                    Else
                        ' "New" NETS types with OrderId as PayableId
                        sOCRMatch_ID = myDAL.Reader_GetString("MyField", True)

                        ' For "NY_ORDRE" rows the match value comes from MyField, InvoiceNo and
                        ' amount come from the local invoice, and E_Account is omitted so it takes
                        ' the column default.
                        sSQL = "INSERT INTO PatentDoubleCheck(Company_Id, BabelFile_Id, Batch_Id, Payment_ID, Invoice_ID, "
                        sSQL = sSQL & "CustomerNo , InvoiceNo, Match_ID, DoublettType, Amount) "
                        sSQL = sSQL & "VALUES(" & sERPDB & ", " & myDAL.Reader_GetString("BabelFile_ID", True) & ", " & myDAL.Reader_GetString("Batch_ID", True)
                        sSQL = sSQL & ", " & myDAL.Reader_GetString("Payment_ID", True) & ", " & myDAL.Reader_GetString("Invoice_ID", True)

                        sSQL = sSQL & ", '" & Replace(myDAL.Reader_GetString("CustomerNo", True), "'", "''") & "', '" & Replace(myDAL.Reader_GetString("InvoiceNo", True), "'", "''")
                        sSQL = sSQL & "', '" & Replace(sOCRMatch_ID, "'", "''") & "', 0, " & myDAL.Reader_GetString("IAmount", True) & ")"
                        myDAL2.SQL = sSQL

                        If myDAL2.ExecuteNonQuery Then
                            If myDAL2.RecordsAffected > 0 Then
                            Else
                            End If
                        Else
                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & myDAL2.ErrorMessage)
                        End If

                    End If
                End If
            Loop  ' Payment/Invoice
        Else
            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & myDAL.ErrorMessage)
        End If

        ' Close and reopen connections
        If Not myDAL Is Nothing Then
            ' Both BBDB connections are closed and reopened between passes, so each pass starts on
            ' a connection that holds no reader from the previous one.
            myDAL.Close()
            myDAL = Nothing
            myDAL = New DAL
            myDAL.TypeOfDB = DAL.DatabaseType.BBDB
            If myDAL.ConnectToDB() = False Then
                Throw New System.Exception(myDAL.ErrorMessage)
            End If
        End If

        If Not myDAL2 Is Nothing Then
            myDAL2.Close()
            myDAL2 = Nothing
            myDAL2 = New DAL
            myDAL2.TypeOfDB = DAL.DatabaseType.BBDB
            If myDAL2.ConnectToDB() = False Then
                Throw New System.Exception(myDAL2.ErrorMessage)
            End If
        End If

        'Flag the records with the same invoiced number more than one time
        If bUseNETSBased Then
            ' NETS-based counting runs directly on CustomerNo in the Invoice table, across all its
            ' rows, instead of on the scratch table.
            sMySQL = "SELECT CustomerNo AS Match_ID FROM (SELECT CustomerNo, COUNT(*) AS Occ FROM Invoice II GROUP BY II.CustomerNo) WHERE Occ > 1"
        Else
            ' Selects every Match_ID that occurs more than once. For example, if two invoices both
            ' resolved to PayableID 4711, the count is 2, and both rows get DoublettType 1.
            sMySQL = "SELECT Match_ID FROM (SELECT Match_ID, COUNT(*) AS Occ FROM PatentDoubleCheck GROUP BY Match_ID) WHERE Occ > 1"
        End If

        myDAL.SQL = sMySQL

        If myDAL.Reader_Execute Then
            If myDAL.Reader_HasRows Then
                Do While myDAL.Reader_ReadRecord()
                    sOCRMatch_ID = ""

                    sMatch_ID = myDAL.Reader_GetString("Match_ID", True)
                    ' Empty match values are never flagged, so rows without a resolved payable
                    ' cannot be grouped as repeats of each other.
                    If sMatch_ID.Length > 0 Then
                        sSQL = "UPDATE PatentDoubleCheck SET DoublettType = 1 WHERE Match_ID = '" & Replace(sMatch_ID, "'", "''") & "'"

                        myDAL2.SQL = sSQL

                        If myDAL2.ExecuteNonQuery Then
                            If myDAL2.RecordsAffected > 0 Then
                            Else
                            End If
                        Else
                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & myDAL2.ErrorMessage)
                        End If
                    End If
                Loop
            End If ' Any doubletts
        End If

        ' Reopened again so the observation pass reads the table with the repeat flags already
        ' written.
        If Not myDAL Is Nothing Then
            myDAL.Close()
            myDAL = Nothing
            myDAL = New DAL
            myDAL.TypeOfDB = DAL.DatabaseType.BBDB
            If myDAL.ConnectToDB() = False Then
                Throw New System.Exception(myDAL.ErrorMessage)
            End If
        End If

        If Not myDAL2 Is Nothing Then
            myDAL2.Close()
            myDAL2 = Nothing
            myDAL2 = New DAL
            myDAL2.TypeOfDB = DAL.DatabaseType.BBDB
            If myDAL2.ConnectToDB() = False Then
                Throw New System.Exception(myDAL2.ErrorMessage)
            End If
        End If


        ' Check if double payments on observation accounts
        sMySQL = "SELECT DISTINCT Match_ID, E_Account FROM PatentDoubleCheck"

        myDAL.SQL = sMySQL

        If myDAL.Reader_Execute Then
            If myDAL.Reader_HasRows Then
                Do While myDAL.Reader_ReadRecord()

                    If myDAL.Reader_GetString("Match_ID", True).Length > 0 Then
                        sMatch_ID = myDAL.Reader_GetString("Match_ID", True)

                        sE_Account = myDAL.Reader_GetString("E_Account", True)

                        ' Each distinct Match_ID and E_Account pair is checked once. A Match_ID
                        ' shared by several rows with the same account triggers a single ERP
                        ' query.
                        sERPKey = ERPNumericValue(sMatch_ID)

                        ' These two receiving accounts use the query that also excludes
                        ' PaidStateCode 3. All other accounts use the plain observation query.
                        If sE_Account = "14300500820" Or sE_Account = "98760598765" Then
                            ' Use special observation account check
                            myERPDAL.SQL = Replace(CheckObservationPayments_SQL, "Match_ID", sERPKey)
                        Else
                            myERPDAL.SQL = Replace(GetObservationRecords_SQL, "Match_ID", sERPKey)
                        End If

                        ' A non-numeric match value yields no key, so no ERP check runs and the
                        ' row keeps its current DoublettType.
                        If Not sERPKey Is Nothing AndAlso myERPDAL.Reader_Execute Then
                            If myERPDAL.Reader_HasRows Then
                                ' Flag this record as an doublicate
                                sSQL = "UPDATE PatentDoubleCheck SET DoublettType = DoublettType + 2 WHERE Match_ID = '" & Replace(myDAL.Reader_GetString("Match_ID", True), "'", "''") & "' AND DoublettType < 2"

                                ' Adding 2 only where DoublettType is below 2 makes the paid flag
                                ' apply once. A value of 0 becomes 2 (paid only), and 1 becomes 3
                                ' (repeated and paid). A second pair with the same Match_ID but
                                ' another E_Account cannot raise 2 to 4.
                                myDAL2.SQL = sSQL

                                If myDAL2.ExecuteNonQuery Then
                                    If myDAL2.RecordsAffected > 0 Then
                                    Else
                                    End If
                                Else
                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & myDAL2.ErrorMessage)
                                End If
                            End If
                        End If
                    End If
                Loop
            End If
        End If

        ' Generate reports
        oFileSetup = oProfile.FileSetups(2)
        ' Only the first report numbered 3 runs, because the loop exits after it. The report reads
        ' PatentDoubleCheck itself, since BabelFiles is set to Nothing and ReportOnSelectedItems
        ' is False.
        For x = 1 To oFileSetup.Reports.Count

            If oFileSetup.Reports.Item(x).ReportNo = 3 Then

                oBabelReport = New BabelReport
                oBabelReport.Special = "EVDEMEX_DOUBLE"
                oBabelReport.BabelFiles = Nothing
                oBabelReport.ReportOnSelectedItems = False
                oBabelReport.VB_ReportTime = BabelFiles.ReportTime.Inside_SpecialRoutines

                ' A failed report run counts as a non-empty report, so the caller receives False.
                If oBabelReport.RunReports(CInt(oFileSetup.FileSetup_ID)) = False Then
                    bEmptyReport = False
                Else
                    bEmptyReport = oBabelReport.EmptyReport
                End If

                ' Puts the wait cursor back, since the report run may have changed it.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                Exit For
            End If
        Next

        If bPostAgainstObservationAccount Then
        Else
        End If

        Return bEmptyReport

        Finally
            ' Runs whether the method returns or throws, closing the ERP connection and both BBDB
            ' connections, including any reopened above.
            If Not myERPDAL Is Nothing Then
                myERPDAL.Close()
            End If
            If Not myDAL2 Is Nothing Then
                myDAL2.Close()
            End If
            If Not myDAL Is Nothing Then
                myDAL.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Turns text into a canonical invariant-culture decimal string, or Nothing. The value is
    ''' trimmed and may carry a leading sign and a decimal point, but no thousands separators or
    ''' exponent. Examples: " 057825 " gives "57825", "-12.50" gives "-12.50", "1,000" and "AB12"
    ''' give Nothing. The result holds only digits, a sign and a point, which is why the callers
    ''' splice it into SQL without quotes.
    ''' </summary>
    Private Function ERPNumericValue(ByVal sValue As String) As String
        Dim nValue As Decimal
        If sValue Is Nothing Then
            Return Nothing
        End If
        If Decimal.TryParse(sValue.Trim(), System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, nValue) Then
            Return nValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends a header and one line per exported invoice to sFilenameOut. Only payments whose
    ''' VB_FilenameOut_ID equals iFormat_ID are written, and with bMultiFiles they must also match
    ''' sI_Account and sOwnRef. Returns True, or raises a PaymentException wrapping the error.
    ''' </summary>
    Public Function Write_Archer_US_CSV(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sSpecial As String) As Boolean
        Dim oFile As Scripting.TextStream
        Dim oFs As New Scripting.FileSystemObject
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim sLine As String
        Dim sCustomerNo As String
        Dim cx As String
        Dim sDate As String
        ' Running line number shared across all files and batches in this call. It restarts at 0
        ' on each call.
        Dim lCounter As Double
        Dim bExportoPelnoVik As Boolean
        Dim bExportPayment As Boolean
        Dim bWriteOtherExtracts As Boolean
        Const cFieldDelimiter As String = ";"

        Try

            ' Opens in append mode and creates the file if it is missing, so a second call on the
            ' same file adds a second header line.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            lCounter = 0

            ' Header with 15 names. Each data line below also carries 15 fields, the last without
            ' a trailing delimiter.
            sLine = "NUMBER; DEPOSIT DATE;COMPANY NUMBER;COMPANY NAME;LOCKBOX SITE;LOCKBOX NUMBER;BATCH NUMBER;ITEM NUMBER;CHECK AMOUNT;CHECK NUMBER;REMITTER NAME;INVOICE NUMBER;INVOICE AMOUNT;COMPANY.ID/CHECK R/T;ORIG.DFI ID/CHECK DDA ACCT"
            oFile.WriteLine(sLine)

            ' This first pass only decides whether the file holds any payment for this output, so
            ' files with nothing to export are skipped without writing.
            For Each oBabelFile In oBabelFiles
                bExportoPelnoVik = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            ' In multi-file mode a payment must also match both the debit account
                            ' and the own reference passed in. Otherwise the format ID alone
                            ' decides.
                            If bMultiFiles Then
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then

                                        bExportoPelnoVik = True
                                    End If
                                End If
                            Else
                                bExportoPelnoVik = True
                            End If
                        End If
                        If bExportoPelnoVik Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoPelnoVik Then
                        Exit For
                    End If
                Next oBatch

                If bExportoPelnoVik Then
                    ' Second pass, per batch: a batch is processed only if at least one of its
                    ' payments matches the same rule as above.
                    For Each oBatch In oBabelFile.Batches
                        ' Check if any payments in this batch are to be exported
                        bExportPayment = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then


                                If bMultiFiles Then
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then

                                            bExportPayment = True
                                        End If
                                    End If
                                Else
                                    bExportPayment = True
                                End If
                            End If
                            If bExportPayment Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportPayment Then
                            For Each oPayment In oBatch.Payments
                                ' The same selection rule is applied to each payment to decide
                                ' whether it is written.
                                bWriteOtherExtracts = False

                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles Then
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then

                                                bWriteOtherExtracts = True
                                            End If
                                        End If
                                    Else
                                        bWriteOtherExtracts = True
                                    End If
                                End If

                                ' Exclude all CurrencyExchange vouchers
                                If oPayment.VoucherType = "26" Or _
                                oPayment.VoucherType = "27" Or _
                                oPayment.VoucherType = "28" Or _
                                oPayment.VoucherType = "29" Or _
                                oPayment.VoucherType = "36" Or _
                                oPayment.VoucherType = "37" Or _
                                oPayment.VoucherType = "38" Or _
                                oPayment.VoucherType = "39" Or _
                                oPayment.VoucherType = "46" Or _
                                oPayment.VoucherType = "47" Or _
                                oPayment.VoucherType = "48" Or _
                                oPayment.VoucherType = "49" Or _
                                oPayment.VoucherType = "55" Or _
                                oPayment.VoucherType = "56" Then
                                    ' Excluded vouchers of this output are still marked exported,
                                    ' so they count as handled without producing a line.
                                    If bWriteOtherExtracts Then
                                        oPayment.Exported = True
                                    End If
                                    bWriteOtherExtracts = False
                                End If

                                If bWriteOtherExtracts Then ' All other extracts

                                    'Exporting payment
                                    cx = cFieldDelimiter
                                    sLine = vbNullString

                                    For Each oInvoice In oPayment.Invoices
                                        ' Val reads an empty or non-numeric PayCode as 0, so it
                                        ' does not throw. An invoice is written when it is
                                        ' the only one, when it is not an original, or when
                                        ' PayCode is 665.
                                        If oPayment.Invoices.Count = 1 OrElse oInvoice.MATCH_Original = False OrElse Val(oPayment.PayCode) = 665 Then
                                            ' Exporting invoice
                                            lCounter = lCounter + 1

                                            ' Str renders numbers with a period and a leading
                                            ' space for positives, hence the Trim. A counter of 7
                                            ' becomes "7". The amount fields below divide
                                            ' hundredths by 100 in the same way, so 123450 becomes
                                            ' "1234.5", since Str drops trailing zeros.
                                            sLine = Trim$(Str(Int(lCounter))) & cx
                                            sDate = oBatch.DATE_Production
                                            ' Dates are stored as YYYYMMDD and rewritten as
                                            ' MM/DD/YYYY by slicing. A shorter or differently
                                            ' shaped value produces a malformed field rather than
                                            ' an error.
                                            sLine = sLine & Mid$(sDate, 5, 2) & "/" & Mid$(sDate, 7, 2) & "/" & Left$(sDate, 4) & cx
                                            ' Find companynumber (RA-nr);CreditLine.I_Account
                                            sLine = sLine & Trim$(oPayment.I_Account) & cx
                                            sLine = sLine & Trim$(oBatch.I_Branch) & cx
                                            'LOCK&Free BOX Number
                                            sLine = sLine & Trim$(oPayment.VoucherNo) & cx
                                            'BATCH Number
                                            sLine = sLine & Trim$(oPayment.ExtraD5) & cx
                                            sDate = oPayment.DATE_Payment
                                            ' The payment date uses the same YYYYMMDD to
                                            ' MM/DD/YYYY slicing as the production date.
                                            sLine = sLine & Mid$(sDate, 5, 2) & "/" & Mid$(sDate, 7, 2) & "/" & Left$(sDate, 4) & cx
                                            'Item
                                            sLine = sLine & Trim$(oBatch.Batch_ID) & cx
                                            'Check/Transaction amount
                                            sLine = sLine & LTrim$(Str(oPayment.MON_InvoiceAmount / 100)) & cx
                                            'Check/Transaction Number
                                            If oPayment.DnBNORTBIPayType = "LBX" Then
                                                'Check/Transaction Number
                                                sLine = sLine & Trim$(oPayment.REF_Bank1) & cx
                                            Else
                                                sLine = sLine & Trim$(oPayment.REF_Bank1) & cx
                                            End If

                                            'Payers Name
                                            sLine = sLine & Trim$(oPayment.E_Name) & cx

                                            'NETS invoiceno = "" then invoiceno must be in Freetext
                                            If EmptyString(oInvoice.InvoiceNo) Then
                                                ' InvoiceNo
                                                sCustomerNo = ""
                                                ' With no InvoiceNo, all qualifier-3 free texts of
                                                ' the invoice are joined in order to form this
                                                ' field.
                                                For Each oFreeText In oInvoice.Freetexts
                                                    If oFreeText.Qualifier = 3 Then ' Text in payments
                                                        sCustomerNo = sCustomerNo & oFreeText.Text
                                                    End If
                                                Next oFreeText
                                                ' Removes semicolons so that free text cannot add
                                                ' extra fields to the line.
                                                sCustomerNo = Replace(sCustomerNo, cFieldDelimiter, "")
                                                sLine = sLine & sCustomerNo & cx
                                            Else
                                                sLine = sLine & Trim$(oInvoice.InvoiceNo) & cx
                                            End If
                                            'Invoice paid amount w/ decimal
                                            sLine = sLine & LTrim$(Str(oInvoice.MON_TransferredAmount / 100)) & cx
                                            ' Company ID 
                                            If oPayment.DnBNORTBIPayType = "LBX" Then
                                                'Acctdep
                                                sLine = sLine & Trim$(oPayment.BANK_BranchNo) & cx
                                                ' CompanyID
                                                sLine = sLine & Trim$(oPayment.REF_Own)
                                            Else
                                                ' Non-LBX payments write ExtraD1 and then
                                                ' BANK_BranchNo. The LBX branch writes BANK_BranchNo
                                                ' and then REF_Own, so the two sources also swap
                                                ' positions.
                                                sLine = sLine & Trim$(oPayment.ExtraD1) & cx
                                                sLine = sLine & Trim$(oPayment.BANK_BranchNo)
                                            End If

                                            ' One line per written invoice, so a payment with
                                            ' several qualifying invoices repeats its payment
                                            ' fields on each line.
                                            oFile.WriteLine(sLine)

                                        End If
                                    Next oInvoice

                                    ' The payment is marked exported even when none of its
                                    ' invoices passed the filter, for example when it has several
                                    ' invoices that are all originals and its PayCode is not 665.
                                    oPayment.Exported = True

                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If

            Next oBabelFile

        Catch ex As System.Exception

            ' oPayment is the payment being processed when the error occurred, or Nothing if the
            ' failure came before the payment loop.
            Throw New Payment.PaymentException("Function: Write_Archer_US_CSV" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Closing in Finally releases the appended file even when writing fails part way.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only without an exception, so True carries no information about how many lines
        ' were written.
        Return True

    End Function


End Module

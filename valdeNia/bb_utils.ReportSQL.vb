' Turns a report number and a few switches into query text for the payment, invoice and statistics
' tables. The pieces are built in a fixed order. First the sort order is chosen from the break
' level, then the client and OCR filters are built. Next the branch for the report number writes
' its select text and its own conditions, and it may rewrite or clear the pieces built before it.
' Last, the optional extra condition is appended and every piece is copied to the ByRef outputs.
' All state lives in locals and those outputs. Option Compare Text makes the string equality tests
' and Select Case matches below case-insensitive.
Option Compare Text

Partial Module bb_utils

    ''' <summary>
    ''' Builds the SQL text for one report number. The result is the select part, where part,
    ''' filters, group part and sort order joined in that order. The same pieces come back
    ''' separately through the ByRef arguments, so a caller can rebuild the query around its own
    ''' conditions. bSQLServer selects SQL Server syntax: CASE, with bit flags compared to 0.
    ''' Otherwise Access syntax is produced: IIF, with Yes/No flags compared to True or False.
    ''' Several report numbers have only an Access form and throw when bSQLServer is set. Any
    ''' failure leaves as a new Exception whose message starts with the function name.
    ''' </summary>
    Public Function RetrieveSQLForReports(bSQLServer As Boolean, ByVal sReportNo As String, ByVal iBreakLevel As Short, _
            ByVal bShowOCR As Boolean, ByVal bSavebeforeReport As Boolean, Optional ByVal sClientNo As String = "", _
            Optional ByRef sSELECTPart As String = "", Optional ByRef sWHEREPart As String = "", Optional ByRef sORDERBYPart As String = "", Optional ByRef sGROUPBYPart As String = "") As String

        ' 06.01.12 - added support for sWHEREPart, sORDERBYPart and sGROUPBYPart

        Try
            ' Holds the select part, including the FROM joins for most reports. Reports 001, 505,
            ' 506 and 952 also write their WHERE conditions here, and 505 writes its GROUP BY here
            ' too. The caller receives this text as sSELECTPart, so whatever a branch puts here
            ' stays in the select part, even when it is a condition.
            Dim sSQL As String = ""
            ' Every path of the If chain below assigns this, so it needs no starting value.
            ' Several report branches later trim it, replace its aliases, override it or clear it,
            ' so the break level alone does not fix the final order.
            Dim sOrderBy As String
            ' The report's own base condition, which always starts with WHERE when it is set. It
            ' comes before the optional filters, because those filters start with AND and need a
            ' WHERE clause in front of them.
            Dim sWhere As String
            ' Collects the optional client and OCR filters, each beginning with AND and ending
            ' with a space so that they can be chained. Some report branches clear it when the
            ' filters cannot apply to their FROM clause or are already embedded in sSQL. At the
            ' end, sTEMPWhere may be appended to it.
            Dim sExtraWhere As String = ""
            ' A per-report extra condition that also begins with AND. Most payment and invoice
            ' reports set the same numeric lower bound on B.Babelfile_ID here. It reaches the
            ' output only through sExtraWhere, and only when bSavebeforeReport is True.
            Dim sTEMPWhere As String = ""
            ' Only report 990 sets this. Report 505 writes its GROUP BY straight into sSQL, and
            ' report 512 puts its GROUP BY inside sWhere, so for those two this stays empty and
            ' sGROUPBYPart comes back empty.
            Dim sGroupBy As String = ""

            ' Branches that set no base condition of their own (001, 505, 506, 950 and 952) leave
            ' this empty. Report 505 also resets it explicitly. All other branches replace it with
            ' text that starts with WHERE.
            sWhere = ""

            ' Special handling for the sort-order of the report;
            ' NB! Not when reportnumber = 510
            If sReportNo = "510" Then
                ' If it's a customerbreak
                If iBreakLevel = 5 Then ' Customerbreak

                    ' Report 510 joins Client as C. A customer break sorts it on the client
                    ' number; any other break level adds no ORDER BY.
                    sOrderBy = "ORDER BY C.ClientNo ASC"
                Else
                    ' For report 510, every break level other than 5 gets no ORDER BY at all. The
                    ' rows then come back in whatever order the database returns them.
                    sOrderBy = ""
                End If

            Else
                ' These tests, like the ones for 510 and 512, see sReportNo exactly as it was
                ' passed. The three-digit padding further down has not happened yet, so a value
                ' such as "0505" does not match here and gets the general sort order instead.
                If sReportNo = "505" Or sReportNo = "990" Then
                    ' If it's a customerbreak
                    If iBreakLevel = 5 Then ' Customerbreak

                        ' Reports 505 and 990 group their rows, so their ORDER BY may name only
                        ' grouped columns. P.VB_ClientNo is in their GROUP BY lists; the general
                        ' orders below name columns that are not.
                        sOrderBy = "ORDER BY P.VB_ClientNo ASC"
                    Else
                        ' Reports 505 and 990 get no ORDER BY for break levels other than 5,
                        ' because the general orders below name columns that their grouped results
                        ' cannot be sorted by.
                        sOrderBy = ""
                    End If
                Else

                    ' Report 512 reads only DayTotals D and Client C. Its FROM clause defines no
                    ' alias P or I, so every general order below would name unknown columns. Its
                    ' sort order is therefore left empty for every break level.
                    If sReportNo = "512" Then
                        sOrderBy = ""
                    Else

                        ' Prepare sort-order of the report 
                        Select Case iBreakLevel

                            ' Levels 0, 2 and 3 and every unlisted level produce the same key
                            ' chain: company, file, batch, payment, invoice. Only levels 1, 4 and
                            ' 5 change which rows come first. The trailing I.Invoice_ID key is
                            ' later removed by reports that do not join Invoice.
                            Case 0 ' No breaks
                                sOrderBy = "ORDER BY P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"
                            ' Level 1 puts the receiving account first and the payment date
                            ' second, ahead of the key chain. All rows for one account therefore
                            ' run together in date order. Report 001 later strips the account key
                            ' from this text, and so does every other place that trims this
                            ' string.
                            Case 1 ' Break on date
                                sOrderBy = "ORDER BY P.I_Account ASC, P.DATE_Payment ASC, P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"

                            Case 2
                                sOrderBy = "ORDER BY P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"
                            Case 3
                                sOrderBy = "ORDER BY P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"

                            ' Level 4 puts the receiving account first and then the plain key
                            ' chain. Unlike level 1, no date column is part of this order.
                            Case 4 ' Date ans Account
                                sOrderBy = "ORDER BY P.I_Account ASC, P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"

                            ' Level 5 puts the client number first, so each client's rows are
                            ' contiguous and a report can break between clients. Reports 505, 510
                            ' and 990 were handled above with their own single-key versions of
                            ' this break.
                            Case 5 ' Customer
                                sOrderBy = "ORDER BY P.VB_ClientNo ASC, P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"

                            ' This covers negative break levels and levels above 5. They sort
                            ' exactly as level 0 does.
                            Case Else
                                sOrderBy = "ORDER BY P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"

                        End Select
                    End If
                End If
            End If

            ' The client filter is built only when vb_Utils.EmptyString reports a value. The
            ' number is trimmed and each single quote is doubled, so it stays one SQL string
            ' literal. For example, the input " 12'3 " becomes AND P.VB_ClientNo = '12''3'
            ' followed by a space.
            If Not vb_Utils.EmptyString(sClientNo) Then
                ' Report 510 selects from DayTotals D and Client C, and has no Payment alias, so
                ' its client filter must name C.ClientNo. This test uses the unpadded report
                ' number, like the sort tests above.
                If sReportNo = "510" Then
                    sExtraWhere = "AND C.ClientNo = '" & Replace(Trim$(sClientNo), "'", "''") & "' "
                Else
                    ' Every other report filters on P.VB_ClientNo. Branches whose outer FROM
                    ' clause lacks P (001, 506, 512 and 952) clear sExtraWhere later, so the
                    ' filter never reaches them.
                    sExtraWhere = "AND P.VB_ClientNo = '" & Replace(Trim$(sClientNo), "'", "''") & "' "
                End If
            End If

            ' When OCR payments are to be hidden, rows whose P.KIDPayment flag is set are
            ' excluded. The text is appended after any client filter, so with both filters the
            ' result reads AND P.VB_ClientNo = '7' AND P.KIDPayment = 0, with a trailing space.
            If Not bShowOCR Then
                ' The FROM clauses of reports 510 and 512 define no alias P, so they never receive
                ' this filter. Report 505 receives it inside its select text. Reports 001, 506,
                ' 952 and 990 discard it when they clear sExtraWhere.
                If sReportNo <> "510" And sReportNo <> "512" Then
                    If bSQLServer Then
                        sExtraWhere = sExtraWhere & "AND P.KIDPayment = 0 "
                    Else
                        sExtraWhere = sExtraWhere & "AND P.KIDPayment = False "
                    End If
                End If
            End If

            ' This pads the report number to three digits, keeping the rightmost three. "1"
            ' becomes "0001" and then "001"; "12" becomes "012". "1234" becomes "234", which
            ' matches no case and raises the error in Case Else. The parameter is ByVal, so the
            ' caller's own value is not changed.
            sReportNo = Right$("000" & sReportNo, 3)
            ' Each branch sets sSQL. It may also overwrite sWhere, sExtraWhere, sTEMPWhere and
            ' sOrderBy, which were built above. What a branch clears here decides which of the
            ' caller's filters and which sort order survive into the result.
            Select Case sReportNo
                Case "001" ' Batch-level
                    ' Report 001 gives one row per batch, joining the file row B to its batches
                    ' BA, and skips batches whose invoice amount is zero or less. Payment data
                    ' comes in only through correlated subqueries, so the outer query never has an
                    ' alias P.
                    If bSQLServer Then
                        sSQL = "SELECT BA.Company_ID, "
                        ' Long input file names are shortened from the left: a name longer than 60
                        ' characters becomes '...' followed by its last 60 characters. A
                        ' 75-character name therefore shows as 63 characters. Names of 60
                        ' characters or fewer pass through unchanged.
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, BA.I_Branch, "
                        ' SequenceNo joins the STR text of the batch's start and end sequence
                        ' numbers with ' - '. DATE_Payment is a constant string literal, the same
                        ' on every row, and is not read from any column.
                        sSQL = sSQL & "STR(BA.SequenceNoStart) + ' - ' + STR(BA.SequenceNoEnd) AS SequenceNo, BA.BabelFile_ID AS BabelFile_ID, '20100505' AS DATE_Payment, BA.Batch_ID AS Batch_ID, BA.DATE_Production AS DATE_Production, "
                        ' The batch amount falls back to the invoice amount when nothing was
                        ' transferred. A batch with transferred amount 0 and invoice amount 25000
                        ' shows 250; a batch with a non-zero transferred amount shows that amount
                        ' divided by 100.
                        sSQL = sSQL & "CASE WHEN BA.MON_TransferredAmount = 0 THEN BA.MON_InvoiceAmount/100 ELSE BA.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        ' The currency follows the same zero test as the amount above, so the
                        ' shown amount and the shown currency always come from the same pair of
                        ' columns: invoice currency for invoice amount, transfer currency for
                        ' transferred amount.
                        sSQL = sSQL & "CASE WHEN BA.MON_TransferredAmount = 0 THEN "
                        ' The derived table KOKO holds one row for each distinct pair of currency
                        ' and batch keys in Payment. Counting its rows for this batch gives the
                        ' number of different currencies. A batch with payments in NOK and EUR
                        ' counts 2 and shows 'Multippel'. A batch with one currency falls through
                        ' to the TOP 1 lookup. A batch with no payments counts 0, and that lookup
                        ' finds no row.
                        sSQL = sSQL & "CASE WHEN (SELECT Count(*) AS Antall FROM (SELECT DISTINCT MON_InvoiceCurrency, BATCH_Id AS SubBatchID, Babelfile_Id AS SubBabelfileID, Company_ID AS SubCompanyID "
                        sSQL = sSQL & "FROM Payment P6) AS KOKO WHERE KOKO.SubBatchID = BA.Batch_ID AND KOKO.SubBabelfileID = BA.BabelFile_ID AND KOKO.SubCompanyID = BA.Company_ID) > 1 THEN 'Multippel' ELSE "
                        sSQL = sSQL & "(SELECT TOP 1  MON_InvoiceCurrency FROM Payment P3 WHERE BA.Batch_ID = P3.Batch_ID AND BA.BabelFile_ID = P3.BabelFile_ID AND BA.Company_ID = P3.Company_ID) END ELSE "
                        sSQL = sSQL & "CASE WHEN (SELECT Count(*) AS Antall FROM (SELECT DISTINCT MON_TransferCurrency, BATCH_Id AS SubBatchID, Babelfile_Id AS SubBabelfileID, Company_ID AS SubCompanyID FROM Payment P6) AS KOKO WHERE KOKO.SubBatchID = BA.Batch_ID AND KOKO.SubBabelfileID = BA.BabelFile_ID AND KOKO.SubCompanyID = BA.Company_ID) > 1 THEN 'Multippel' ELSE "
                        sSQL = sSQL & "(SELECT TOP 1  MON_TransferCurrency FROM Payment P4 WHERE BA.Batch_ID = P4.Batch_ID AND BA.BabelFile_ID = P4.BabelFile_ID AND BA.Company_ID = P4.Company_ID) END END AS MON_TransferCurrency, BA.REF_Bank, "
                        ' The receiving account uses the same count-then-pick pattern as the
                        ' currency. It shows 'Multippel' when the batch's payments use more than
                        ' one I_Account, and the single account otherwise.
                        sSQL = sSQL & "CASE WHEN (SELECT Count(*) AS Antall FROM (SELECT DISTINCT I_Account, BATCH_Id AS SubBatchID, Babelfile_Id AS SubBabelfileID, Company_ID AS SubCompanyID FROM Payment P6) AS KOKO WHERE KOKO.SubBatchID = BA.Batch_ID AND KOKO.SubBabelfileID = BA.BabelFile_ID AND KOKO.SubCompanyID = BA.Company_ID) > 1 THEN 'Multippel' ELSE "
                        ' NoOfPayments is a correlated count of the Payment rows that carry this
                        ' batch's three keys. It is computed per batch and does not depend on any
                        ' filter appended later.
                        sSQL = sSQL & "(SELECT TOP 1 I_Account FROM Payment P4 WHERE BA.Batch_ID = P4.Batch_ID AND BA.BabelFile_ID = P4.BabelFile_ID AND BA.Company_ID = P4.Company_ID) END AS I_Account, BA.FormatType, (SELECT COUNT(*) FROM Payment P2 WHERE BA.Batch_ID = P2.Batch_ID AND BA.BabelFile_ID = P2.BabelFile_ID AND BA.Company_ID = P2.Company_ID) AS NoOfPayments "
                        ' The WHERE clause lives inside the select text here. That is why the
                        ' later sTEMPWhere, which starts with AND, can follow sSQL directly while
                        ' sWhere stays empty.
                        sSQL = sSQL & "FROM (BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) WHERE BA.MON_InvoiceAmount > 0 "
                    Else
                        ' The Access form builds the same columns with nested IIF calls that
                        ' mirror the nested CASE expressions above. A change to one branch must be
                        ' repeated in the other, or the two engines will return different columns.
                        sSQL = "SELECT BA.Company_ID, IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, BA.I_Branch, STR(BA.SequenceNoStart) + ' - ' + STR(BA.SequenceNoEnd) AS SequenceNo, BA.BabelFile_ID AS BabelFile_ID, "
                        sSQL = sSQL & "'20100505' AS DATE_Payment, "
                        sSQL = sSQL & "BA.Batch_ID AS Batch_ID, BA.DATE_Production AS DATE_Production, IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, "
                        sSQL = sSQL & "BA.MON_TransferredAmount/100) AS MON_TransferredAmount, IIf(BA.MON_TransferredAmount = 0, IIF((SELECT Count(*) AS Antall FROM "
                        sSQL = sSQL & "(SELECT DISTINCT MON_InvoiceCurrency, BATCH_Id AS SubBatchID, Babelfile_Id AS SubBabelfileID, Company_ID AS SubCompanyID FROM Payment P6) AS KOKO "
                        sSQL = sSQL & "WHERE KOKO.SubBatchID = BA.Batch_ID AND KOKO.SubBabelfileID = BA.BabelFile_ID AND KOKO.SubCompanyID = BA.Company_ID) > 1, 'Multippel', "
                        sSQL = sSQL & "(SELECT TOP 1  MON_InvoiceCurrency FROM Payment P3 WHERE BA.Batch_ID = P3.Batch_ID AND BA.BabelFile_ID = P3.BabelFile_ID AND BA.Company_ID = P3.Company_ID)), "
                        sSQL = sSQL & "IIF((SELECT Count(*) AS Antall FROM (SELECT DISTINCT MON_TransferCurrency, BATCH_Id AS SubBatchID, Babelfile_Id AS SubBabelfileID, Company_ID AS SubCompanyID "
                        sSQL = sSQL & "FROM Payment P6) AS KOKO WHERE KOKO.SubBatchID = BA.Batch_ID AND KOKO.SubBabelfileID = BA.BabelFile_ID AND KOKO.SubCompanyID = BA.Company_ID) > 1"
                        sSQL = sSQL & ", 'Multippel', (SELECT TOP 1  MON_TransferCurrency FROM Payment P4 WHERE BA.Batch_ID = P4.Batch_ID AND BA.BabelFile_ID = P4.BabelFile_ID AND "
                        sSQL = sSQL & "BA.Company_ID = P4.Company_ID))) AS MON_TransferCurrency, BA.REF_Bank, IIF((SELECT Count(*) AS Antall FROM (SELECT DISTINCT I_Account, BATCH_Id AS SubBatchID, "
                        sSQL = sSQL & "Babelfile_Id AS SubBabelfileID, Company_ID AS SubCompanyID FROM Payment P6) AS KOKO WHERE "
                        sSQL = sSQL & "KOKO.SubBatchID = BA.Batch_ID AND KOKO.SubBabelfileID = BA.BabelFile_ID AND KOKO.SubCompanyID = BA.Company_ID) > 1, 'Multippel',"
                        sSQL = sSQL & "(SELECT TOP 1 I_Account FROM Payment P4 WHERE BA.Batch_ID = P4.Batch_ID AND BA.BabelFile_ID = P4.BabelFile_ID AND BA.Company_ID = P4.Company_ID)) AS I_Account"
                        sSQL = sSQL & ", BA.FormatType, (SELECT COUNT(*) FROM Payment P2 WHERE BA.Batch_ID = P2.Batch_ID AND BA.BabelFile_ID = P2.BabelFile_ID AND BA.Company_ID = P2.Company_ID) AS NoOfPayments "
                        sSQL = sSQL & "FROM (BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) WHERE BA.MON_InvoiceAmount > 0 "
                    End If
                    ' The outer query reads only B and BA, so the client and OCR filters, which
                    ' name P columns, would not compile here. Clearing them means report 001
                    ' ignores sClientNo and bShowOCR.
                    sExtraWhere = ""
                    ' This condition names B, which this report joins. When bSavebeforeReport is
                    ' set, it lands directly after the WHERE clause that ends sSQL.
                    sTEMPWhere = " AND B.Babelfile_ID > 11000000 "
                    ' These three single-occurrence removals trim the shared sort order down to
                    ' batch-level keys. For break 0 it goes from five keys to ORDER BY
                    ' P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC. For break 4 the
                    ' account key is also dropped.
                    sOrderBy = Replace(sOrderBy, ", I.Invoice_ID ASC", "", 1, 1)
                    sOrderBy = Replace(sOrderBy, ", P.Payment_ID ASC", "", 1, 1)
                    sOrderBy = Replace(sOrderBy, "P.I_Account ASC,", "", 1, 1)
                    ' Every remaining P. prefix is renamed to BA., because this query has no alias
                    ' P. Break 0 ends as ORDER BY BA.Company_ID ASC, BA.BabelFile_ID ASC,
                    ' BA.Batch_ID ASC. Break 1 ends as ORDER BY followed by two spaces, then
                    ' BA.DATE_Payment ASC and the three batch keys.
                    sOrderBy = Replace(sOrderBy, "P.", "BA.")

                ' Report 002 gives one row per payment. It joins file, batch and payment but not
                ' Invoice, so the invoice sort key must be dropped below.
                Case "002" ' Payment-level
                    ' Grouping joins the STR text of the four payment keys with '-'. Every row of
                    ' one payment therefore shares one text value that a report layout can break
                    ' on. The same expression heads most of the reports below.
                    sSQL = "SELECT str(P.Company_ID) + '-' + str(P.BabelFile_ID) + '-' +str(P.Batch_ID) + '-' + str(P.Payment_ID) AS Grouping, P.Company_ID AS Company_ID, " & _
                            "P.BabelFile_ID AS BabelFile_ID, P.Batch_ID AS Batch_ID, P.Payment_ID AS Payment_ID, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60), B.FilenameIn) AS Filename, "
                    End If

                    ' StatementAmount here is the batch's transferred amount divided by 100, with
                    ' no fallback to the invoice amount. Reports 003, 603 and 912 apply that
                    ' fallback instead.
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, " & _
                            "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "

                    ' The payment amount falls back to the invoice amount when the transferred
                    ' amount is 0, and the currency makes the same choice. So a payment with
                    ' transferred amount 0 shows its invoice amount together with its invoice
                    ' currency.
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceAmount/100 ELSE P.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceCurrency ELSE P.MON_TransferCurrency END AS MON_TransferCurrency, "
                    Else
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    End If

                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, " & _
                            "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "

                    ' ChargesAbroad is the originally paid amount minus the amount credited to the
                    ' account. Originally paid 10000 and account 9500 give 500, shown as 5. A zero
                    ' account amount yields 0 instead of the full originally paid amount.
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.E_Name AS E_Name, " & _
                            "P.E_Account AS E_Account, P.Paycode AS Paycode, " & _
                            "P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment " & _
                            "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                            "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    ' Unlike most reports, this one uses >= 0, so batches whose invoice amount is
                    ' exactly zero are kept.
                    sWhere = "WHERE BA.MON_InvoiceAmount >= 0 "
                    sTEMPWhere = " AND B.Babelfile_ID > 11000000 "
                    sOrderBy = Replace(sOrderBy, ", I.Invoice_ID ASC", "", 1, 1)
                ' Report 003 gives one row per final invoice, with full payer and payee address
                ' detail and the bank of the file. A payment with three final invoices produces
                ' three rows that share one Grouping value.
                Case "003"
                    ' The grouping and key columns are read from I. Through the join they equal
                    ' the payment keys, so the text matches what a payment-level query would
                    ' produce.
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, " & _
                            "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, B.Bank, "
                        sSQL = sSQL & "CASE WHEN BA.MON_TransferredAmount = 0 THEN BA.MON_InvoiceAmount/100 ELSE BA.MON_TransferredAmount/100 END AS StatementAmount, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, B.Bank, "
                        sSQL = sSQL & "IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, BA.MON_TransferredAmount/100) AS StatementAmount, "
                    End If
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, " & _
                            "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceAmount/100 ELSE P.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceCurrency ELSE P.MON_TransferCurrency END AS MON_TransferCurrency, "
                    Else
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    End If

                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, " & _
                            "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "

                    ' Here ChargesAbroad is read from the stored MON_ChargesAmountAbroad column,
                    ' not computed as a difference as in reports 002, 503 and 912. It is still
                    ' forced to 0 when the account amount is 0.
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE P.MON_ChargesAmountAbroad / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, P.MON_ChargesAmountAbroad / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.StatusCode AS StatusCode, P.StatusText AS StatusText, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, " & _
                            "P.E_City AS E_City, P.E_CountryCode AS E_CountryCode, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, " & _
                            "P.I_City AS I_City, P.I_CountryCode AS I_CountryCode, P.REF_Bank1 AS REF_Bank1, "
                    ' REF_Bank2 is replaced by the generated own-reference column whenever that
                    ' column is not the empty string. A NULL there makes the test unknown in SQL
                    ' Server and false in the Access IIF, so in both engines the bank reference is
                    ' shown.
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.Ref_Own_PelnoVikGenerated <> '' THEN P.Ref_Own_PelnoVikGenerated ELSE P.REF_Bank2 END AS REF_Bank2, "
                    Else
                        sSQL = sSQL & "IIF(P.Ref_Own_PelnoVikGenerated <> '', P.Ref_Own_PelnoVikGenerated, P.REF_Bank2) AS REF_Bank2, "
                    End If

                    sSQL = sSQL & "P.REF_Own AS REF_Own, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, " & _
                            "P.BANK_SWIFTCode AS BANK_SWIFTCode, P.BANK_BranchNo AS BANK_BranchNo, P.BANK_BranchType AS BANK_BranchType, " & _
                            "P.VoucherNo AS VoucherNo, P.Unique_PaymentID AS PelnoVik_ID, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.ImportFormat AS ImportFormat, " & _
                            "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.StatusCode AS InvoiceStatusCode, " & _
                            "I.InvoiceNo AS InvoiceNumber, I.CustomerNo AS CustomerNumber, " & _
                            "I.MON_InvoiceAmount/100 AS InvoiceAmount " & _
                            "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                            "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                            "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    ' Only invoices flagged as final are listed. Batches with an invoice amount of
                    ' zero are kept, as in report 002.
                    If bSQLServer Then
                        sWhere = "WHERE(BA.MON_InvoiceAmount >= 0 And I.MATCH_Final <> 0) "
                    Else
                        sWhere = "WHERE(BA.MON_InvoiceAmount >= 0 And I.MATCH_Final = True) "
                    End If
                    ' This is the same lower bound on B.Babelfile_ID that the other payment and
                    ' invoice reports use. It only takes effect when bSavebeforeReport is set.
                    sTEMPWhere = " AND B.Babelfile_ID > 11000000 "
                ' Report 004 gives one row per invoice, but only for payments whose pay code falls
                ' in a numeric band. The amount comes from the invoice row and the currency from
                ' its payment.
                Case "004" ' Invoice
                    sSQL = "SELECT str(P.Company_ID) + '-' + str(P.BabelFile_ID) + '-' +str(P.Batch_ID) + '-' + str(P.Payment_ID) AS Grouping, P.Company_ID AS Company_ID, " & _
                            "P.BabelFile_ID AS BabelFile_ID, P.Batch_ID AS Batch_ID, P.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    End If

                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, " & _
                            "P.I_Account AS I_Account, "
                    If bSQLServer Then
                        ' The transferred amount is taken from I, with a fallback to the invoice's
                        ' own invoice amount. The currency is still chosen at payment level from
                        ' P, so each invoice row shows its payment's currency.
                        sSQL = sSQL & "CASE WHEN I.MON_TransferredAmount = 0 THEN I.MON_InvoiceAmount/100 ELSE I.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceCurrency ELSE P.MON_TransferCurrency END AS MON_TransferCurrency, "
                    Else
                        sSQL = sSQL & "IIf(I.MON_TransferredAmount = 0, I.MON_InvoiceAmount/100, I.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    End If
                    sSQL = sSQL & "P.E_Name AS E_Name, " & _
                                "P.E_Account AS E_Account, P.Paycode AS Paycode, " & _
                                "P.REF_Bank1 AS REF_Bank1, P.DATE_Value AS DATE_Value, " & _
                                "I.MON_InvoiceAmount/100 AS MON_InvoiceAmount, I.Unique_ID AS Unique_ID " & _
                                "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                                "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                                "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    ' The pay code is text and is converted before it is compared, so the strict
                    ' bounds keep codes 510 through 517. For example, '512' passes and '518'
                    ' fails. A non-numeric code makes CAST fail in SQL Server, while Access VAL
                    ' reads it as 0 and the row is dropped.
                    If bSQLServer Then
                        sWhere = "WHERE BA.MON_InvoiceAmount > 0 AND CAST(P.Paycode AS BIGINT) > 509 AND CAST(P.Paycode AS BIGINT) < 518 "
                    Else
                        sWhere = "WHERE BA.MON_InvoiceAmount > 0 AND VAL(P.Paycode) > 509 AND VAL(P.Paycode) < 518 "
                    End If
                    sTEMPWhere = " AND B.Babelfile_ID > 11000000 "
                ' Report 005 has only an Access form. It lists invoice rows for payments whose pay
                ' code is the text '510' and whose invoice is flagged as original.
                Case "005" ' OCR-payments
                    If bSQLServer Then
                        Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    Else
                        ' KortArtKode is the first two characters of the invoice's Unique_ID, so
                        ' rows can be grouped or labelled by that prefix without parsing the whole
                        ' value.
                        sSQL = "SELECT str(P.Company_ID) + '-' + str(P.BabelFile_ID) + '-' +str(P.Batch_ID) + '-' + str(P.Payment_ID) AS Grouping, P.Company_ID AS Company_ID, " & _
                                "P.BabelFile_ID AS BabelFile_ID, P.Batch_ID AS Batch_ID, P.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, " & _
                                "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, " & _
                                "P.I_Account AS I_Account, " & _
                                "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, " & _
                                "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, " & _
                                "P.E_Name AS E_Name, " & _
                                "P.E_Account AS E_Account, P.Paycode AS Paycode, " & _
                                "P.REF_Bank1 AS REF_Bank1, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, " & _
                                "I.MON_InvoiceAmount/100 AS MON_InvoiceAmount, I.Unique_ID AS Unique_ID, LEFT(I.Unique_ID, 2) AS KortArtKode " & _
                                "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                                "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                                "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                        ' Pay code is compared as text here. Because of that, '0510' or '510 '
                        ' would not match, unlike the numeric band in report 004.
                        sWhere = "WHERE BA.MON_InvoiceAmount > 0 AND P.Paycode = '510' AND I.MATCH_Original = True "
                        sTEMPWhere = " AND B.Babelfile_ID > 11000000 "
                    End If
                ' Report 007, Access only, lists every invoice flagged as original, with payment
                ' and invoice detail and a count of free-text lines per invoice.
                Case "007" ' All payments
                    If bSQLServer Then
                        Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    Else
                        ' Payer and payee names are cut to their first 30 characters.
                        ' NoOfFreetexts is a correlated count of Freetext rows that carry all five
                        ' invoice keys, so an invoice with no free text shows 0. InvoiceAmount
                        ' comes from the invoice's transferred amount, not its invoice amount.
                        sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, " & _
                                "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, " & _
                                "IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, BA.MON_TransferredAmount/100) AS StatementAmount, " & _
                                "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, " & _
                                "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, " & _
                                "P.MON_TransferredAmount/100 AS MON_TransferredAmount, " & _
                                "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, " & _
                                "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, " & _
                                "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, " & _
                                "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, " & _
                                "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.StatusCode AS StatusCode, LEFT(P.E_Name, 30) AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, " & _
                                "P.E_City AS E_City, P.E_Account AS E_Account, LEFT(P.I_Name, 30) AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, " & _
                                "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.REF_Own AS REF_Own, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, " & _
                                "P.DnBNORTBIPayType, " & _
                                "P.BANK_SWIFTCode AS BANK_SWIFTCode, P.BANK_BranchNo AS BANK_BranchNo, P.BANK_BranchType AS BANK_BranchType, P.BANK_Name, " & _
                                "P.VoucherNo AS VoucherNo, P.VoucherType AS VoucherType, P.ExtraD1 AS ExtraD1, P.ExtraD2 AS ExtraD2, P.ExtraD3 AS ExtraD3, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.ImportFormat AS ImportFormat, " & _
                                "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.StatusCode AS InvoiceStatusCode, I.MATCH_Original, " & _
                                "I.InvoiceNo AS InvoiceNumber, I.CustomerNo AS CustomerNumber, " & _
                                "I.MON_TransferredAmount/100 AS InvoiceAmount, " & _
                                "(SELECT COUNT(*) FROM [Freetext] F WHERE  I.Invoice_ID = F.Invoice_ID AND I.Payment_ID = F.Payment_ID AND I.Batch_ID = F.Batch_ID AND I.BabelFile_ID = F.BabelFile_ID AND I.Company_ID = F.Company_ID) AS NoOfFreetexts " & _
                                "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                                "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                                "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                        ' Rows whose pay-type column equals 'MT942' are excluded. Because the test
                        ' is <>, rows where that column is NULL are excluded as well.
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And I.MATCH_Original = True) AND P.DnBNORTBIPayType <> 'MT942' " 'externalmatched
                        sTEMPWhere = " AND B.Babelfile_ID > 11000000 "
                    End If
                Case "011" ' Transaksjoner som vi ikke vet hva vi skal gjøre med
                    If bSQLServer Then
                        ' Hører til under 510

                    Else

                        ' Report 011, in its Access form, gives the same wide invoice-level row as
                        ' report 003, but with plain REF_Bank2 and a charges difference computed
                        ' from the originally paid amount.
                        sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, " & _
                                "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, B.Bank, " & _
                                "IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, BA.MON_TransferredAmount/100) AS StatementAmount, " & _
                                "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, " & _
                                "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, " & _
                                "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, " & _
                                "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, " & _
                                "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, " & _
                                "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, " & _
                                "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, " & _
                                "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.StatusCode AS StatusCode, P.StatusText AS StatusText, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, " & _
                                "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, " & _
                                "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.REF_Own AS REF_Own, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, " & _
                                "P.BANK_SWIFTCode AS BANK_SWIFTCode, P.BANK_BranchNo AS BANK_BranchNo, P.BANK_BranchType AS BANK_BranchType, " & _
                                "P.VoucherNo AS VoucherNo, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.ImportFormat AS ImportFormat, " & _
                                "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.StatusCode AS InvoiceStatusCode, " & _
                                "I.InvoiceNo AS InvoiceNumber, I.CustomerNo AS CustomerNumber, " & _
                                "I.MON_TransferredAmount/100 AS InvoiceAmount " & _
                                "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                                "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                                "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And I.MATCH_Final = True) "
                        ' A row passes only when all three status tests hold. A payment with
                        ' status '00' or '02' is dropped, and so is an invoice with status '01'.
                        ' Payment '03' with invoice '00' is kept. A NULL status fails its test and
                        ' drops the row.
                        sWhere = sWhere & "AND (P.Statuscode <> '00' AND I.Statuscode <> '01' AND P.Statuscode <> '02') "
                        sTEMPWhere = " AND B.Babelfile_ID > 11000000 "
                    End If
                ' Report 012, Access only, gives one row per free-text line of every invoice,
                ' carrying file and batch status fields. The LEFT JOIN keeps invoices with no free
                ' text, showing NULL for XText.
                Case "012" ' Transaksjoner som har blitt kreditert med avvik
                    If bSQLServer Then
                        Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    Else
                        ' Grouping here is built from the three batch keys only. All rows of one
                        ' batch therefore share it, however many payments the batch contains.
                        sSQL = "SELECT str(BA.Company_ID) + '-' + str(BA.BabelFile_ID) + '-' +str(BA.Batch_ID) AS Grouping, BA.Company_ID AS Company_ID, " & _
                                "BA.BabelFile_ID AS BabelFile_ID, BA.Batch_ID AS Batch_ID, IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, " & _
                                "B.Bank, B.DATE_Production AS DATE_Production, B.StatusCode AS BatchStatusCode, B.File_ID AS File_ID, B.IDENT_Sender AS IDENT_Sender, " & _
                                "B.IDENT_Receiver AS IDENT_Receiver, BA.StatusCode AS BabelStatusCode, F.XText, P.StatusText FROM (((BabelFile AS B INNER JOIN Batch AS BA ON " & _
                                "B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID " & _
                                "AND BA.Company_ID = P.Company_ID) INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND " & _
                                "P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID) LEFT JOIN Freetext AS F ON I.Invoice_ID = F.Invoice_ID " & _
                                "AND I.Payment_ID = F.Payment_ID AND I.Batch_ID = F.Batch_ID AND I.BabelFile_ID = F.BabelFile_ID AND I.Company_ID = F.Company_ID "
                        ' Only file rows with company id 1 are read.
                        sWhere = "WHERE B.Company_ID = 1 "
                        sTEMPWhere = " AND B.Babelfile_ID > 11000000 "
                        ' This replaces whatever sort order the break level chose, so every break
                        ' level sorts report 012 by the batch keys. The client and OCR filters
                        ' still apply.
                        sOrderBy = "ORDER BY BA.Company_ID ASC, BA.BabelFile_ID ASC, BA.Batch_ID ASC "
                    End If
                ' Report 503 lists final invoices of payments whose match level is below 3 and
                ' whose status is not '-1', with labels and numbers that depend on how each
                ' invoice was matched.
                Case "503"
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, " & _
                            "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    End If

                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, " & _
                            "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, " & _
                            "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, " & _
                            "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, " & _
                            "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, " & _
                            "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, " & _
                            "P.VoucherNo AS VoucherNo, P.Unique_PaymentID AS PelnoVik_ID, P.HowMatched AS HowMatched, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.MATCH_Matched AS PMATCH_Matched, " & _
                            "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.MATCH_Type, I.Match_ID, "
                    ' When MATCH_Type is 2, the row is labelled 'BB_GLLabel' and shows Match_ID as
                    ' its number. Any other type, including NULL, gets 'BB_InvoiceLabel' and
                    ' InvoiceNo. CustomerLabel is the same literal on every row.
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN I.MATCH_Type = 2 THEN 'BB_GLLabel' ELSE 'BB_InvoiceLabel' END AS InvoiceLabel, "
                        sSQL = sSQL & "CASE WHEN I.Match_Type = 2 THEN I.Match_ID ELSE I.InvoiceNo END AS InvoiceNumber, 'BB_CustomerLabel' AS CustomerLabel, I.CustomerNo AS CustomerNumber, "
                        sSQL = sSQL & "I.MON_TransferredAmount/100 AS InvoiceAmount, "
                        ' TotalPayment uses the originally paid amount when the payment's flag for
                        ' matching on the original amount is set, and the invoice amount
                        ' otherwise. This lets a layout compare it with the summed InvoiceAmount
                        ' of the payment's rows.
                        sSQL = sSQL & "CASE WHEN P.MATCH_UseOriginalAmountInMatching <> 0 THEN P.MON_OriginallyPaidAmount/100 ELSE P.MON_InvoiceAmount/100 END AS TotalPayment, "
                        sSQL = sSQL & "P.ImportFormat AS ImportFormat, "
                        ' A payment at match level 1 forces Matched to 0 (False in Access) on
                        ' every one of its invoices, whatever each invoice's own flag says. At
                        ' other levels the invoice's own MATCH_Matched value is shown.
                        sSQL = sSQL & "CASE WHEN P.MATCH_Matched = 1 THEN 0 ELSE I.MATCH_Matched END AS Matched, "
                    Else
                        sSQL = sSQL & "IIF(I.MATCH_Type = 2, 'BB_GLLabel', 'BB_InvoiceLabel') AS InvoiceLabel, "
                        sSQL = sSQL & "IIF(I.Match_Type = 2, I.Match_ID, I.InvoiceNo) AS InvoiceNumber, 'BB_CustomerLabel' AS CustomerLabel, I.CustomerNo AS CustomerNumber, "
                        sSQL = sSQL & "I.MON_TransferredAmount/100 AS InvoiceAmount, IIF(P.MATCH_UseOriginalAmountInMatching = True,P.MON_OriginallyPaidAmount/100, "
                        sSQL = sSQL & "P.MON_InvoiceAmount/100) AS TotalPayment, P.ImportFormat AS ImportFormat, IIF(P.MATCH_Matched = 1, False, I.MATCH_Matched) AS Matched, "
                    End If
                    sSQL = sSQL & "I.MATCH_Final AS Final " & _
                            "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                            "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                            "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        ' The payment match level must be below 3, so levels 0, 1 and 2 remain.
                        ' The status '-1' is compared as text.
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched < 3 And I.MATCH_Final <> 0) AND P.StatusCode <> '-1' "
                    Else
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched < 3 And I.MATCH_Final = True) AND P.StatusCode <> '-1' "
                    End If
                    sTEMPWhere = " AND B.Babelfile_ID > 11000000 "

                ' Report 504 is the counterpart of 503. It keeps payments whose match level is
                ' above 1, has no status filter, and shows each invoice's MATCH_Matched value
                ' unchanged.
                Case "504"
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, " & _
                            "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    End If

                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, " & _
                            "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, " & _
                            "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, " & _
                            "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, " & _
                            "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, " & _
                            "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, " & _
                            "P.VoucherNo AS VoucherNo, P.Unique_PaymentID AS PelnoVik_ID, P.HowMatched AS HowMatched, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, " & _
                            "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.MATCH_Type, I.Match_ID, I.MATCH_Final AS Final, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN I.MATCH_Type = 2 THEN 'BB_GLLabel' ELSE 'BB_InvoiceLabel' END AS InvoiceLabel, "
                        sSQL = sSQL & "CASE WHEN I.Match_Type = 2 THEN I.Match_ID ELSE I.InvoiceNo END AS InvoiceNumber, 'BB_CustomerLabel' AS CustomerLabel, I.CustomerNo AS CustomerNumber, "
                    Else
                        sSQL = sSQL & "IIF(I.MATCH_Type = 2, 'BB_GLLabel', 'BB_InvoiceLabel') AS InvoiceLabel, "
                        sSQL = sSQL & "IIF(I.Match_Type = 2, I.Match_ID, I.InvoiceNo) AS InvoiceNumber, 'BB_CustomerLabel' AS CustomerLabel, I.CustomerNo AS CustomerNumber, "
                    End If

                    sSQL = sSQL & "I.MON_TransferredAmount/100 AS InvoiceAmount, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MATCH_UseOriginalAmountInMatching <> 0 THEN P.MON_OriginallyPaidAmount/100 ELSE P.MON_InvoiceAmount/100 END AS TotalPayment, "
                    Else
                        sSQL = sSQL & "IIF(P.MATCH_UseOriginalAmountInMatching = True,P.MON_OriginallyPaidAmount/100, P.MON_InvoiceAmount/100) AS TotalPayment, "
                    End If

                    sSQL = sSQL & "I.MATCH_Matched AS Matched " & _
                            "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                            "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                            "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    ' P.MATCH_Matched > 1 keeps levels 2 and up. Level 2 therefore appears both
                    ' here and in report 503.
                    If bSQLServer Then
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final <> 0) "
                    Else
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final = True) "
                    End If
                    sTEMPWhere = " AND B.Babelfile_ID > 11000000 "
                Case "505"
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, " & _
                            "BA.DATE_Production AS DATE_Production, P.VB_ClientNo AS Client, P.I_Account AS I_Account, P.E_Name AS Name, " & _
                            "P.REF_Bank1 AS REF_Bank, P.MON_InvoiceAmount/100 AS PaymentAmount, "
                    ' MATCHEDAmount is a correlated sum over the same payment's invoices. The LEFT
                    ' JOIN to Payment PA lets the condition test the payment's match level.
                    sSQL = sSQL & "(SELECT sum(IV.MON_Invoiceamount) " & _
                            "FROM Invoice IV  LEfT JOIN  Payment PA ON IV.Payment_ID = PA.Payment_ID AND IV.Batch_ID = PA.Batch_ID AND " & _
                            "IV.BabelFile_ID = PA.BabelFile_ID AND IV.Company_ID = PA.Company_ID WHERE IV.Invoice_ID = Invoice_ID AND " & _
                            "IV.Payment_ID = I.Payment_ID AND IV.Batch_ID = I.Batch_ID AND IV.BabelFile_ID = I.BabelFile_ID AND " & _
                            "IV.Company_ID = I.Company_ID "

                    If bSQLServer Then
                        ' Invoices count toward the matched sum only when they are both matched
                        ' and final and their payment is at match level 3. When no invoice
                        ' qualifies, SUM gives NULL, and NULL divided by 100 is still NULL.
                        sSQL = sSQL & "AND IV.MATCH_Matched <> 0 AND IV.MATCH_Final <> 0 AND PA.MATCH_Matched = 3)/100 AS MATCHEDAmount, "
                        ' UNMATCHEDAmount is the whole payment amount whenever the payment's match
                        ' level is below 3, and 0 otherwise. A payment of 150000 at level 2 shows
                        ' 1500 unmatched. At that level the subquery's level test fails, so the
                        ' matched amount is NULL.
                        sSQL = sSQL & "CASE WHEN P.Match_Matched < 3 THEN P.MON_InvoiceAmount/100 ELSE 0 END AS UNMATCHEDAmount "
                        sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    Else
                        sSQL = sSQL & "AND IV.MATCH_Matched = True AND IV.MATCH_Final= True AND PA.MATCH_Matched = 3)/100 AS MATCHEDAmount, "
                        sSQL = sSQL & "IIF(P.Match_Matched < 3 ,P.MON_InvoiceAmount/100, 0) AS UNMATCHEDAmount "
                        sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    End If

                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND " & _
                            "BA.Company_ID = P.Company_ID) INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND " & _
                            "P.Company_ID = I.Company_ID WHERE "
                    ' The WHERE clause is written into sSQL because the GROUP BY must follow it
                    ' inside the same text.
                    If bSQLServer Then
                        sSQL = sSQL & "I.MATCH_Final <> 0 "
                    Else
                        sSQL = sSQL & "I.MATCH_Final = True "
                    End If

                    ' Every selected column that is not aggregated must be listed here. The
                    ' UNMATCHEDAmount expression is repeated below, and it must stay textually
                    ' identical to the one in the select list. The result is one row per payment,
                    ' however many invoices the payment has. The client and OCR conditions go
                    ' before it.
                    sSQL = sSQL & sExtraWhere & "GROUP BY I.Company_ID, I.BabelFile_ID, I.Batch_ID, I.Payment_ID, BA.DATE_Production, P.I_Account, P.E_Name, P.REF_Bank1, P.MON_InvoiceAmount, P.VB_ClientNo, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.Match_Matched < 3 THEN P.MON_InvoiceAmount/100 ELSE 0 END"
                    Else
                        sSQL = sSQL & "IIF(P.Match_Matched < 3 ,P.MON_InvoiceAmount/100, 0)"
                    End If

                    ' The client and OCR filters were already placed inside sSQL before the GROUP
                    ' BY. Clearing sWhere and sExtraWhere keeps them from being appended a second
                    ' time after the GROUP BY. Clearing sTEMPWhere keeps bSavebeforeReport from
                    ' adding a condition there.
                    sWhere = ""
                    sExtraWhere = ""
                    sTEMPWhere = ""
                ' Report 506, Access only, returns one finished UNION of three summary sections,
                ' by value date, by receiving account and by input file name. Heading carries the
                ' grouping value, and Type is a literal 'DATE', 'ACCOUNT' or 'FILENAME' that tells
                ' the sections apart.
                Case "506" 'Part 1
                    If bSQLServer Then
                        Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    Else
                        ' Each section counts and sums final invoices and splits them three ways.
                        ' The unmatched test (invoice not matched, or payment level below 2) is
                        ' the exact negation of the matched test (invoice matched and level above
                        ' 1). So for non-NULL flags, NoOfUnmatched plus NoOfMatched equals
                        ' NoOfRecords. OCR rows overlap both counts.
                        sSQL = "SELECT PDATE.DATE_Value AS Heading, COUNT(*) AS NoOfRecords, SUM(IDATE.MON_InvoiceAmount)/100 AS TotalAmount, " & _
                               "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.DATE_Value = PDATE.DATE_Value) AS NoOfOCR, " & _
                               "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.DATE_Value = PDATE.DATE_Value)/100 AS SumOCR, " & _
                               "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.DATE_Value = PDATE.DATE_Value) AS NoOfUnmatched, " & _
                               "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.DATE_Value = PDATE.DATE_Value)/100 AS SumUnmatched, " & _
                               "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND PP.DATE_Value = PDATE.DATE_Value) AS NoOfMatched, " & _
                               "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND PP.DATE_Value = PDATE.DATE_Value)/100 AS SumMatched, " & _
                               "'DATE' AS Type FROM Payment PDATE INNER JOIN Invoice AS IDATE ON PDATE.Payment_ID = IDATE.Payment_ID AND PDATE.Batch_ID = IDATE.Batch_ID AND PDATE.BabelFile_ID = IDATE.BabelFile_ID AND PDATE.Company_ID = IDATE.Company_ID WHERE IDATE.MATCH_Final = True GROUP BY PDATE.DATE_Value ORDER BY  PDATE.DATE_Value " & _
                               "UNION " & _
                               "SELECT PACC.I_Account AS Heading, COUNT(*) AS NoOfRecords, SUM(IACC.MON_InvoiceAmount)/100 AS TotalAmount, " & _
                               "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.I_Account = PACC.I_Account) AS NoOfOCR, " & _
                               "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.I_Account = PACC.I_Account)/100 AS SumOCR, " & _
                               "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.I_Account = PACC.I_Account) AS NoOfUnmatched, " & _
                               "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.I_Account = PACC.I_Account)/100 AS SumUnmatched, " & _
                               "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND PP.I_Account = PACC.I_Account) AS NoOfMatched, " & _
                               "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND PP.I_Account = PACC.I_Account)/100 AS SumMatched, " & _
                               "'ACCOUNT' AS Type FROM Payment PACC INNER JOIN Invoice AS IACC ON PACC.Payment_ID = IACC.Payment_ID AND PACC.Batch_ID = IACC.Batch_ID AND PACC.BabelFile_ID = IACC.BabelFile_ID AND PACC.Company_ID = IACC.Company_ID WHERE IACC.MATCH_Final = True GROUP BY PACC.I_Account ORDER BY Heading   " & _
                               "UNION " & _
                               "SELECT B.FilenameIn AS Heading, COUNT(*) AS NoOfRecords, SUM(I.MON_InvoiceAmount)/100 AS TotalAmount, " & _
                               "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.Babelfile_ID =  B.Babelfile_ID) AS NoOfOCR, " & _
                               "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.Babelfile_ID =  B.Babelfile_ID)/100 AS SumOCR, " & _
                               "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.Babelfile_ID =  B.Babelfile_ID) AS NoOfUnmatched, " & _
                               "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.Babelfile_ID =  B.Babelfile_ID)/100 AS SumUnmatched, " & _
                               "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND  PP.Babelfile_ID =  B.Babelfile_ID) AS NoOfMatched, " & _
                               "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND  PP.Babelfile_ID =  B.Babelfile_ID)/100 AS SumMatched, " & _
                               "'FILENAME' AS Type FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID " & _
                               "AND B.Company_ID = BA.Company_ID) INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID WHERE I.MATCH_Final = True GROUP BY B.FilenameIn, B.Babelfile_ID ORDER BY Heading"
                        ' The UNION is complete text, so every other piece is cleared. The result
                        ' is exactly sSQL, and sWHEREPart and sORDERBYPart come back empty. This
                        ' also drops the client and OCR filters.
                        sOrderBy = String.Empty
                        sExtraWhere = String.Empty
                        sTEMPWhere = String.Empty
                    End If

                ' Report 507 lists every final invoice of any payment that has at least one
                ' matched, final invoice of MATCH_Type 1, at payment match level above 1.
                Case "507" ' Party-level: Matched and paid - only BB
                    ' The select list is the same as in report 508, and only the EXISTS-style
                    ' count in the WHERE clause differs. A column change made here should normally
                    ' be repeated there.
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, " & _
                            "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    End If

                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, " & _
                            "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, " & _
                            "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, " & _
                            "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, " & _
                            "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, " & _
                            "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, " & _
                            "P.VoucherNo AS VoucherNo, P.HowMatched AS HowMatched, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, " & _
                            "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.MATCH_Type AS MATCH_Type, I.Match_ID, I.MATCH_Final AS Final, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN I.MATCH_Type = 2 THEN 'BB_GLLabel' ELSE 'BB_InvoiceLabel' END AS InvoiceLabel, "
                        sSQL = sSQL & "CASE WHEN I.Match_Type = 2 THEN I.Match_ID ELSE I.InvoiceNo END AS InvoiceNumber, 'BB_CustomerLabel' AS CustomerLabel, I.CustomerNo AS CustomerNumber, "
                    Else
                        sSQL = sSQL & "IIF(I.MATCH_Type = 2, 'BB_GLLabel', 'BB_InvoiceLabel') AS InvoiceLabel, "
                        sSQL = sSQL & "IIF(I.Match_Type = 2, I.Match_ID, I.InvoiceNo) AS InvoiceNumber, 'BB_CustomerLabel' AS CustomerLabel, I.CustomerNo AS CustomerNumber, "
                    End If

                    sSQL = sSQL & "I.MON_TransferredAmount/100 AS InvoiceAmount, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MATCH_UseOriginalAmountInMatching <> 0 THEN P.MON_OriginallyPaidAmount/100 ELSE P.MON_InvoiceAmount/100 END AS TotalPayment, "
                    Else
                        sSQL = sSQL & "IIF(P.MATCH_UseOriginalAmountInMatching = True, P.MON_OriginallyPaidAmount/100, P.MON_InvoiceAmount/100) AS TotalPayment, "
                    End If

                    sSQL = sSQL & "I.MATCH_Matched AS Matched " & _
                            "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                            "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                            "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "

                    If bSQLServer Then
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final <> 0) AND "
                        ' The correlated count makes the test apply to the whole payment, not to
                        ' the row. Take a payment with matched final invoices A (type 1) and B
                        ' (type 2): both A and B appear in 507, and both also appear in 508.
                        sWhere = sWhere & "(SELECT  COUNT(*) FROM Invoice II WHERE I.Payment_ID = II.Payment_ID AND I.Batch_ID = II.Batch_ID AND I.BabelFile_ID = II.BabelFile_ID AND I.Company_ID = II.Company_ID AND II.MATCH_Matched <> 0 AND II.MATCH_Final <> 0 AND II.MATCH_Type = 1) > 0 "
                    Else
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final = True) AND "
                        sWhere = sWhere & "(SELECT  COUNT(*) FROM Invoice II WHERE I.Payment_ID = II.Payment_ID AND I.Batch_ID = II.Batch_ID AND I.BabelFile_ID = II.BabelFile_ID AND I.Company_ID = II.Company_ID AND II.MATCH_Matched = True AND II.MATCH_Final = True AND II.MATCH_Type = 1) > 0 "
                    End If

                    sTEMPWhere = " AND B.Babelfile_ID > 11000000 "

                ' Report 508 is report 507 with the qualifying invoice type changed to 2. It lists
                ' all final invoices of payments that have at least one matched, final invoice of
                ' that type.
                Case "508" ' Party-level: Matched and paid - only GL
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, " & _
                            "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60, '...' + RIGHT(B.FilenameIn, 60), B.FilenameIn) AS Filename, "
                    End If

                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, " & _
                            "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, " & _
                            "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, " & _
                            "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, " & _
                            "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, " & _
                            "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, " & _
                            "P.VoucherNo AS VoucherNo, P.HowMatched AS HowMatched, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, " & _
                            "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.MATCH_Type AS MATCH_Type, I.Match_ID, I.MATCH_Final AS Final, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN I.MATCH_Type = 2 THEN 'BB_GLLabel' ELSE 'BB_InvoiceLabel' END AS InvoiceLabel, "
                        sSQL = sSQL & "CASE WHEN I.Match_Type = 2 THEN I.Match_ID ELSE I.InvoiceNo END AS InvoiceNumber, "
                    Else
                        sSQL = sSQL & "IIF(I.MATCH_Type = 2, 'BB_GLLabel', 'BB_InvoiceLabel') AS InvoiceLabel, "
                        sSQL = sSQL & "IIF(I.Match_Type = 2, I.Match_ID, I.InvoiceNo) AS InvoiceNumber, "
                    End If

                    sSQL = sSQL & "'BB_CustomerLabel' AS CustomerLabel, I.CustomerNo AS CustomerNumber, "
                    sSQL = sSQL & "I.MON_TransferredAmount/100 AS InvoiceAmount, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MATCH_UseOriginalAmountInMatching <> 0 THEN P.MON_OriginallyPaidAmount/100 ELSE P.MON_InvoiceAmount/100 END AS TotalPayment, "
                    Else
                        sSQL = sSQL & "IIF(P.MATCH_UseOriginalAmountInMatching = True, P.MON_OriginallyPaidAmount/100, P.MON_InvoiceAmount/100) AS TotalPayment, "
                    End If

                    sSQL = sSQL & "I.MATCH_Matched AS Matched " & _
                            "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                            "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                            "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final <> 0) AND "
                        ' This differs from the 507 condition only in II.MATCH_Type = 2. A payment
                        ' that has invoices of both types qualifies for both reports.
                        sWhere = sWhere & "(SELECT  COUNT(*) FROM Invoice II WHERE I.Payment_ID = II.Payment_ID AND I.Batch_ID = II.Batch_ID AND I.BabelFile_ID = II.BabelFile_ID AND I.Company_ID = II.Company_ID AND II.MATCH_Matched <> 0 AND II.MATCH_Final <> 0 AND II.MATCH_Type = 2) > 0 "
                    Else
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final = True) AND "
                        sWhere = sWhere & "(SELECT  COUNT(*) FROM Invoice II WHERE I.Payment_ID = II.Payment_ID AND I.Batch_ID = II.Batch_ID AND I.BabelFile_ID = II.BabelFile_ID AND I.Company_ID = II.Company_ID AND II.MATCH_Matched = True AND II.MATCH_Final = True AND II.MATCH_Type = 2) > 0 "
                    End If


                    sTEMPWhere = " AND B.Babelfile_ID > 11000000 "
                Case "510"
                    ' Report 510 reads daily totals per client. Each amount column is divided by
                    ' 100, and the client number comes from Client C under the name Client.
                    sSQL = "SELECT D.ProdDate AS DATE_Production, D.IB/100 AS IB, D.Imported/100 AS Imported, D.OCR/100 AS OCR, D.Matched_BB/100 AS Matched_BB, " & _
                            "D.UnMatched_BB/100 AS UnMatched_BB, D.Matched_GL/100 AS Matched_GL, D.AccountNo AS AccountNo, C.ClientNo AS Client FROM DayTotals D, Client C "
                    ' The comma join becomes an inner join only through this condition. The client
                    ' filter from above attaches to it with AND C.ClientNo = ....
                    sWhere = "WHERE D.Client_ID = C.Client_ID "
                    ' No OCR filter is built for this report; a given client number limits the
                    ' rows to that client. A customer break still sorts on C.ClientNo.
                Case "512"
                    If bSQLServer Then
                        Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    Else
                        ' Report 512, Access only, sums the daily totals per company and
                        ' production date across all clients. AccountNo is an empty literal so
                        ' that the columns line up with report 510.
                        sSQL = "SELECT D.Company_id, D.ProdDate AS DATE_Production, SUM(D.IB)/100 AS IB, SUM(D.Imported)/100 AS Imported, SUM(D.OCR)/100 AS OCR, " & _
                                "SUM(D.Matched_BB)/100 AS Matched_BB, SUM(D.UnMatched_BB)/100 AS UnMatched_BB, SUM(D.Matched_GL)/100 AS Matched_GL, '' AS AccountNo FROM DayTotals D, Client C "
                        ' The GROUP BY is placed inside sWhere itself. sWHEREPart therefore
                        ' carries it, and anything appended to sExtraWhere would land after the
                        ' GROUP BY.
                        sWhere = "WHERE D.Client_ID = C.Client_ID GROUP BY D.Company_id, D.ProdDate "
                        ' Clearing this keeps any client filter from being appended after the
                        ' GROUP BY. The OCR filter was never built for this report.
                        sExtraWhere = String.Empty
                    End If

                ' Report 603 is the 003 invoice listing extended with bank name, bank address,
                ' bank country, correspondent SWIFT code and the UltimateE_ and UltimateI_ party
                ' columns.
                Case "603"
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, " & _
                            "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, B.Bank, "
                        sSQL = sSQL & "CASE WHEN BA.MON_TransferredAmount = 0 THEN BA.MON_InvoiceAmount/100 ELSE BA.MON_TransferredAmount/100 END AS StatementAmount, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, B.Bank, "
                        sSQL = sSQL & "IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, BA.MON_TransferredAmount/100) AS StatementAmount, "
                    End If
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, " & _
                            "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceAmount/100 ELSE P.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceCurrency ELSE P.MON_TransferCurrency END AS MON_TransferCurrency, "
                    Else
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    End If

                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, " & _
                            "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE P.MON_ChargesAmountAbroad / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, P.MON_ChargesAmountAbroad / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.StatusCode AS StatusCode, P.StatusText AS StatusText, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, " & _
                            "P.E_City AS E_City, P.E_CountryCode AS E_CountryCode, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, " & _
                            "P.I_City AS I_City, P.I_CountryCode AS I_CountryCode, P.REF_Bank1 AS REF_Bank1, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.Ref_Own_PelnoVikGenerated <> '' THEN P.Ref_Own_PelnoVikGenerated ELSE P.REF_Bank2 END AS REF_Bank2, "
                    Else
                        sSQL = sSQL & "IIF(P.Ref_Own_PelnoVikGenerated <> '', P.Ref_Own_PelnoVikGenerated, P.REF_Bank2) AS REF_Bank2, "
                    End If

                    sSQL = sSQL & "P.REF_Own AS REF_Own, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, " & _
                            "P.BANK_SWIFTCode AS BANK_SWIFTCode, P.BANK_BranchNo AS BANK_BranchNo, P.BANK_BranchType AS BANK_BranchType, " & _
                            "P.BANK_Name AS BANK_Name, P.BANK_Adr1 AS BANK_Adr1, P.BANK_Adr2 AS BANK_Adr2, P.BANK_Adr3 AS BANK_Adr3, " & _
                            "P.BANK_CountryCode AS BANK_CountryCode, P.BANK_SWIFTCodeCorrBank AS BANK_SWIFTCodeCorrBank, " & _
                            "P.VoucherNo AS VoucherNo, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.ImportFormat AS ImportFormat, " & _
                            "P.UltimateE_Name AS UltimateE_Name, P.UltimateE_Adr1 AS UltimateE_Adr1, P.UltimateE_Adr2 AS UltimateE_Adr2, P.UltimateE_Adr3 AS UltimateE_Adr3, " & _
                            "P.UltimateE_City AS UltimateE_City, P.UltimateE_Zip AS UltimateE_Zip, P.UltimateE_CountryCode AS UltimateE_CountryCode, " & _
                            "P.UltimateI_Name AS UltimateI_Name, P.UltimateI_Adr1 AS UltimateI_Adr1, P.UltimateI_Adr2 AS UltimateI_Adr2, P.UltimateI_Adr3 AS UltimateI_Adr3, " & _
                            "P.UltimateI_City AS UltimateI_City, P.UltimateI_Zip AS UltimateI_Zip, P.UltimateI_CountryCode AS UltimateI_CountryCode, " & _
                            "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.StatusCode AS InvoiceStatusCode, " & _
                            "I.InvoiceNo AS InvoiceNumber, I.CustomerNo AS CustomerNumber, " & _
                            "I.MON_InvoiceAmount/100 AS InvoiceAmount " & _
                            "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                            "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                            "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    ' As in report 003, batches with a zero invoice amount are kept and only final
                    ' invoices are listed.
                    If bSQLServer Then
                        sWhere = "WHERE(BA.MON_InvoiceAmount >= 0 And I.MATCH_Final <> 0) "
                    Else
                        sWhere = "WHERE(BA.MON_InvoiceAmount >= 0 And I.MATCH_Final = True) "
                    End If

                    sTEMPWhere = " AND B.Babelfile_ID > 11000000 "


                ' Report 912 follows report 011's column set but runs on both engines. It differs
                ' from 003 in three ways: plain REF_Bank2, a charges difference computed from
                ' amounts, and a strict > 0 batch filter.
                Case "912"
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, " & _
                            "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, B.Bank, "
                        sSQL = sSQL & "CASE WHEN BA.MON_TransferredAmount = 0 THEN BA.MON_InvoiceAmount/100 ELSE BA.MON_TransferredAmount/100 END AS StatementAmount, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, B.Bank, "
                        sSQL = sSQL & "IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, BA.MON_TransferredAmount/100) AS StatementAmount, "
                    End If
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, " & _
                            "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceAmount/100 ELSE P.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceCurrency ELSE P.MON_TransferCurrency END AS MON_TransferCurrency, "
                    Else
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    End If

                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, " & _
                            "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.StatusCode AS StatusCode, P.StatusText AS StatusText, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, " & _
                            "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, " & _
                            "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.REF_Own AS REF_Own, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, " & _
                            "P.BANK_SWIFTCode AS BANK_SWIFTCode, P.BANK_BranchNo AS BANK_BranchNo, P.BANK_BranchType AS BANK_BranchType, " & _
                            "P.VoucherNo AS VoucherNo, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.ImportFormat AS ImportFormat, " & _
                            "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.StatusCode AS InvoiceStatusCode, " & _
                            "I.InvoiceNo AS InvoiceNumber, I.CustomerNo AS CustomerNumber, " & _
                            "I.MON_InvoiceAmount/100 AS InvoiceAmount " & _
                            "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) " & _
                            "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) " & _
                            "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        ' The strict > 0 drops batches whose invoice amount is exactly zero, which
                        ' reports 003 and 603 keep.
                        sWhere = "WHERE(BA.MON_InvoiceAmount > 0 And I.MATCH_Final <> 0) "
                    Else
                        sWhere = "WHERE(BA.MON_InvoiceAmount > 0 And I.MATCH_Final = True) "
                    End If
                    sTEMPWhere = " AND B.Babelfile_ID > 11000000 "

                Case "950" ' Brukes i Forms_PelnoVik
                    ' The select part is empty. The returned text therefore consists only of any
                    ' client or OCR filter, the optional extra condition and the sort order chosen
                    ' above.
                    sSQL = ""
                Case "952" ' Totals
                    ' Both range bounds are fixed string literals, and every subquery below
                    ' repeats them with inclusive >= and <= tests. The caller cannot change the
                    ' period through this function.
                    Dim sStartDateString As String = "20100101"
                    Dim sEndDateString As String = "20100701"

                    ' Both branches produce identical text, because the query uses no CASE, IIF or
                    ' flag comparison. The square brackets around Statistics quote the table name
                    ' in a way both engines accept.
                    If bSQLServer Then
                        ' The outer totals exclude rows whose InfoType is 'Manual'. Each subquery
                        ' applies its own Type and InfoType filter independently of that
                        ' exclusion, so the columns do not need to add up to the totals.
                        sSQL = "SELECT  SUM(NoOfPayments) AS TotalCount, SUM(Amount)/100 AS TotalAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'OCR') AS OCRCount,  "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'OCR')/100 AS OCRAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'AG') AS AGCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'AG')/100 AS AGAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'AG' AND Type <> 'OCR' AND InfoType <> 'Manual') AS OtherCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'AG' AND Type <> 'OCR' AND InfoType <> 'Manual')/100 AS OtherAmount, "
                        ' Auto rows are split by Type. Type <> 'Open item' feeds AutoCount and
                        ' Type = 'Open item' feeds UnPostedAutoCount, so for non-NULL types the
                        ' two together cover every Auto row in the period.
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Auto')/100 AS AutoAmount, "
                        sSQL = sSQL & "(SELECT SUM(Proposed) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoProposed, "
                        sSQL = sSQL & "(SELECT SUM(Finally) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Auto') AS UnPostedAutoCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Auto')/100 AS UnPostedAutoAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Auto') AS UnPostedAutoFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Manual') AS ManualCount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Manual') AS ManualFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Manual') AS UnMatchededCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Manual')/100 AS UnMatchedAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Manual') AS UnMatchedFinal "

                        ' The outer WHERE clause is inside sSQL. Clearing the other pieces below
                        ' makes the result exactly this text, with no client, OCR or sort
                        ' additions.
                        sSQL = sSQL & "FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND InfoType <> 'Manual'"
                        sWhere = ""
                        sExtraWhere = ""
                        sTEMPWhere = String.Empty
                        sOrderBy = ""
                    Else
                        sSQL = "SELECT  SUM(NoOfPayments) AS TotalCount, SUM(Amount)/100 AS TotalAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'OCR') AS OCRCount,  "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'OCR')/100 AS OCRAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'AG') AS AGCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'AG')/100 AS AGAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'AG' AND Type <> 'OCR' AND InfoType <> 'Manual') AS OtherCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'AG' AND Type <> 'OCR' AND InfoType <> 'Manual')/100 AS OtherAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Auto')/100 AS AutoAmount, "
                        sSQL = sSQL & "(SELECT SUM(Proposed) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoProposed, "
                        sSQL = sSQL & "(SELECT SUM(Finally) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Auto') AS UnPostedAutoCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Auto')/100 AS UnPostedAutoAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Auto') AS UnPostedAutoFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Manual') AS ManualCount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type <> 'Open item' AND Infotype = 'Manual') AS ManualFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Manual') AS UnMatchededCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Manual')/100 AS UnMatchedAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND Type = 'Open item' AND Infotype = 'Manual') AS UnMatchedFinal "

                        sSQL = sSQL & "FROM [Statistics] WHERE Date_Run >= '" & sStartDateString & "' AND Date_Run <= '" & sEndDateString & "' AND InfoType <> 'Manual'"
                        sWhere = ""
                        sExtraWhere = ""
                        sTEMPWhere = String.Empty
                        sOrderBy = ""
                    End If

                ' Report 990, Access only, totals payment amounts and counts per client, joining
                ' Payment to Client on the client number.
                Case "990"
                    If bSQLServer Then
                        Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    Else
                        ' The ClientNo column is VB_ClientNo, taken unqualified from Payment.
                        ' TotalAmount is the summed invoice amount divided by 100, and NoOfRecords
                        ' counts the payment rows per client.
                        sSQL = "SELECT VB_ClientNo AS ClientNo, C.Name AS ClientName, SUM(P.MON_InvoiceAmount)/100 As TotalAmount, Count(*) AS NoOfRecords From Payment P, Client C "
                        sWhere = "WHERE P.VB_ClientNo = C.ClientNo "
                        ' This is the only report that uses the separate group part. It is
                        ' returned through sGROUPBYPart and comes before the sort order in the
                        ' returned text.
                        sGroupBy = "GROUP BY P.VB_ClientNo, C.Name "
                        ' Clearing this drops both the client and the OCR filters, so every client
                        ' is always totalled.
                        sExtraWhere = String.Empty
                        sTEMPWhere = String.Empty
                    End If
                Case Else
                    ' An unknown report number raises error 30050, with message text from
                    ' vb_Utils.LRSCommon that includes the padded number. The Catch below turns it
                    ' into a plain Exception.
                    Err.Raise(30050, "RetrieveSQLForReports", vb_Utils.LRSCommon(30050, sReportNo, Nothing, Nothing))
            End Select

            ' The per-report extra condition is added last, after the client and OCR filters.
            ' Reports that cleared sTEMPWhere (505, 506, 952, 990) or never set it (510, 512, 950)
            ' add nothing here.
            If bSavebeforeReport Then  ' If we have made files that needs to be saved before running report
                sExtraWhere = sExtraWhere & sTEMPWhere
            End If

            ' The separate pieces mirror the joined result. A caller can rebuild the query from
            ' sSELECTPart and its own conditions, but for reports that keep conditions inside
            ' sSQL, those conditions stay in the select part.
            sSELECTPart = sSQL
            ' The where part includes the base condition, the client and OCR filters and any extra
            ' condition. For reports 001 and 950 it may begin directly with AND, because sWhere is
            ' empty.
            sWHEREPart = sWhere & sExtraWhere
            sORDERBYPart = sOrderBy
            ' This is empty for every report except 990. The joined result below reads this
            ' output, which has just been set to the same value as sGroupBy.
            sGROUPBYPart = sGroupBy

            ' The pieces are joined with no separators. Every fragment that can be followed by
            ' another must therefore end in a space. sGroupBy comes before the sort order.
            RetrieveSQLForReports = sSQL & sWhere & sExtraWhere & sGROUPBYPart & sOrderBy

        Catch ex As Exception
            ' Both the explicit throws and the raised error end here. The new exception carries
            ' only the function name, a line break and the original message, not the original
            ' exception object.
            Throw New Exception("RetrieveSQLForReports" & vbCrLf & ex.Message)
        End Try
    End Function

End Module

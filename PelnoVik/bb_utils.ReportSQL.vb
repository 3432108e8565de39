' Builds the SQL text behind numbered database reports over payment files, batches, payments,
' invoices, free texts, day totals, clients and statistics, in either of two SQL dialects. One
' function does the work in a fixed order. First it picks an ORDER BY from the report number and
' break level. Next it builds shared client and OCR filters. Then a report-specific case supplies
' the SELECT/FROM, the WHERE and sometimes a GROUP BY, and it may override or clear any of the
' shared parts. The pieces come back both joined into one string and separately through ByRef
' parameters, and any failure is rethrown with the function name in front of its message.
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia

Partial Module bb_utils


    ''' <summary>
    ''' Returns select + WHERE + extra AND conditions + GROUP BY + ORDER BY as one string and fills
    ''' the optional ByRef parts with the same pieces. When bSQLServer is True the text uses CASE
    ''' WHEN, CAST and bit tests against 0; otherwise it uses IIF, VAL and True/False. iBreakLevel
    ''' only changes ordering. bShowOCR False adds a KIDPayment filter for most reports,
    ''' bSavebeforeReport adds the file ID condition, and a non-empty sClientNo adds a client
    ''' filter. Money is stored in hundredths and divided by 100 in every money column, so a stored
    ''' 12345 comes out as 123.45.
    ''' </summary>
    Public Function RetrieveSQLForReports(ByVal bSQLServer As Boolean, ByVal sReportNo As String, ByVal iBreakLevel As Short, ByVal bShowOCR As Boolean, _
        ByVal bSavebeforeReport As Boolean, Optional ByVal sClientNo As String = "", Optional ByRef sSELECTPart As String = "", _
        Optional ByRef sWHEREPart As String = "", Optional ByRef sORDERBYPart As String = "", Optional ByRef sGROUPBYPart As String = "") As String

        ' Holds the select part, which for most reports also carries FROM and joins and sometimes
        ' a complete WHERE or GROUP BY. It stays empty for report 950.
        Dim sSQL As String = ""
        ' Has no initializer, but every branch of the first If chain and of the break-level Select
        ' assigns it, so it is set before any report case reads it. Report cases may then trim it,
        ' replace it with their own text or clear it.
        Dim sOrderby As String
        ' Report-specific clause. When set it starts with WHERE and ends with a space, because
        ' sWhere2 is glued straight after it with nothing in between.
        Dim sWhere As String = ""
        ' Shared extra conditions for client, OCR and file ID. Each piece starts with AND and ends
        ' with a space, so a WHERE must already come before them, either in sWhere or inside the
        ' select text.
        Dim sWhere2 As String = ""
        ' Set by most report cases but used only when bSavebeforeReport is True. It starts with a
        ' space, so it can follow any text, and it stays empty for reports that never set it, such
        ' as 510, 512 and 990.
        Dim sFileIDCondition As String = ""
        ' Only report 990 fills this. Reports 505 and 512 group too, but they put their GROUP BY
        ' inside the select text or the WHERE text instead.
        Dim sGroupBy As String = ""

        ' Every exception raised in this block ends in the Catch below and is rethrown there with
        ' a new message. That includes the deliberate throws for reports without a SQL Server
        ' version and the unknown-report error.
        Try
            ' First retrieve break from selected formatsetup

            If sReportNo = "510" Or sReportNo = "990" Then
                ' Client level
                If iBreakLevel = 5 Then
                    sOrderby = "ORDER BY C.ClientNo ASC" ' trenger vel ikke sorterer på Invoice også??
                Else
                    ' Batch
                    sOrderby = ""
                End If
            ElseIf sReportNo = "505" Then
                ' Report 505 groups rows by payment and keeps P.VB_ClientNo in its GROUP BY, so
                ' ordering by that column at level 5 stays valid after grouping.
                If iBreakLevel = 5 Then
                    sOrderby = "ORDER BY P.VB_ClientNo ASC" ' trenger vel ikke sorterer på Invoice også??
                Else
                    ' Batch
                    sOrderby = ""
                End If
            ElseIf sReportNo = "512" Then
                ' Report 512 never gets an ORDER BY, whatever break level is passed.
                sOrderby = ""
            Else
                ' Every general order ends with the Company, BabelFile, Batch, Payment and Invoice
                ' keys, so rows of one payment and one invoice are always adjacent. Levels 1, 4
                ' and 5 put account, payment date or client in front, so rows sharing those values
                ' are grouped. Levels 0, 2 and 3 and any other value give the same key-only order.
                Select Case iBreakLevel
                    Case 0
                        sOrderby = "ORDER BY P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"
                    Case 1
                        ' Level 1 sorts by account first, then by payment date within each
                        ' account, then by the ID chain. Two payments on the same account and date
                        ' keep their file and batch order.
                        sOrderby = "ORDER BY P.I_Account ASC, P.DATE_Payment ASC, P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"
                    Case 2
                        sOrderby = "ORDER BY P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"
                    Case 3
                        sOrderby = "ORDER BY P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"
                    Case 4
                        sOrderby = "ORDER BY P.I_Account ASC, P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"
                    Case 5
                        ' All these orders name the Payment and Invoice aliases P and I. Reports
                        ' whose FROM clause lacks one of them strip or rewrite those keys, as 001
                        ' and 002 do, or replace the whole order, as 012, 506 and 952 do.
                        sOrderby = "ORDER BY P.VB_ClientNo ASC, P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"
                    Case Else
                        sOrderby = "ORDER BY P.Company_ID ASC, P.BabelFile_ID ASC, P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC"
                End Select
            End If

            ' EmptyString decides whether a client filter is added at all. The client number is
            ' trimmed and every single quote is doubled before it goes inside a quoted SQL
            ' literal, so an input of " 12'3 " is written as '12''3'.
            If Not EmptyString(sClientNo) Then
                ' Report 510 reads DayTotals joined with Client, so its client test uses
                ' C.ClientNo. Every other report tests the payment's own P.VB_ClientNo.
                If sReportNo = "510" Then
                    sWhere2 = "AND C.ClientNo = '" & Replace(Trim$(sClientNo), "'", "''") & "' "
                Else
                    sWhere2 = "AND P.VB_ClientNo = '" & Replace(Trim$(sClientNo), "'", "''") & "' "
                End If
            End If
            ' 05.01.2016 added next line
            If Not bShowOCR Then
                ' Appended after any client text, so both filters can be active together, for
                ' example "AND P.VB_ClientNo = '7' AND P.KIDPayment = 0 ". Some reports later
                ' clear sWhere2, and for them neither filter survives.
                If sReportNo <> "510" And sReportNo <> "512" Then
                    ' not in report 510 / 512 - field not in Payment-table
                    'NB Dette er ikke riktig - må sjekke på Invoice-nivå -
                    ' bør ikke vise hele batch, men kun ikke OCR, når brekk nede på Invoice-nivå
                    If bSQLServer Then
                        ' On SQL Server the KID flag is a bit, so it is compared with 0.
                        sWhere2 = sWhere2 & "AND P.KIDPayment = 0 "
                    Else
                        ' The other dialect compares the flag with the boolean literal False.
                        sWhere2 = sWhere2 & "AND P.KIDPayment = False "
                    End If
                End If
            End If

            ' Pads from the right to three characters. "1" becomes "001" and "12" becomes "012".
            ' Longer text keeps only its last three characters, so "1510" becomes "510". The
            ' Select below matches only these padded forms.
            sReportNo = Right$("000" & sReportNo, 3)
            ' Each case sets the select part and usually sWhere and sFileIDCondition. A case also
            ' clears sWhere2 or sOrderby when the shared client, OCR or ordering text does not fit
            ' its statement.
            Select Case sReportNo
                ' Gives one row per batch, not per payment. There is no Payment join, so
                ' payment-level values come from correlated subqueries keyed on Batch_ID,
                ' BabelFile_ID and Company_ID. The WHERE is written into the select text, so every
                ' part appended after it must start with AND.
                Case "001" ' Payments and invoices
                    If bSQLServer Then
                        sSQL = "SELECT BA.Company_ID, "
                        ' A filename longer than 60 characters is cut to '...' plus its last 60
                        ' characters, 63 in all. Shorter names pass unchanged. The same expression
                        ' recurs in most reports.
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, BA.I_Branch, "
                        ' DATE_Payment is a fixed literal, identical on every row, not a column
                        ' value. SequenceNo joins STR of the start and end numbers with ' - ', and
                        ' STR output can carry leading spaces.
                        sSQL = sSQL & "STR(BA.SequenceNoStart) + ' - ' + STR(BA.SequenceNoEnd) AS SequenceNo, BA.BabelFile_ID AS BabelFile_ID, '20100505' AS DATE_Payment, BA.Batch_ID AS Batch_ID, BA.DATE_Production AS DATE_Production, "
                        ' A batch transferred amount of 0 falls back to the batch invoice amount.
                        ' For example, 0 and 250000 show as 2500.
                        sSQL = sSQL & "CASE WHEN BA.MON_TransferredAmount = 0 THEN BA.MON_InvoiceAmount/100 ELSE BA.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        ' Chooses the currency source by the same zero test. A transferred amount
                        ' of 0 means invoice currencies are inspected; otherwise transfer
                        ' currencies are.
                        sSQL = sSQL & "CASE WHEN BA.MON_TransferredAmount = 0 THEN "
                        ' The derived table KOKO lists each distinct currency per batch, so
                        ' counting its rows for this batch gives the number of currencies used.
                        ' More than one yields the literal 'Multippel'. For example, NOK and EUR
                        ' payments count 2, while all-NOK payments count 1 and show NOK.
                        sSQL = sSQL & "CASE WHEN (SELECT Count(*) AS Antall FROM (SELECT DISTINCT MON_InvoiceCurrency, BATCH_Id AS SubBatchID, Babelfile_Id AS SubBabelfileID, Company_ID AS SubCompanyID "
                        sSQL = sSQL & "FROM Payment P6) AS KOKO WHERE KOKO.SubBatchID = BA.Batch_ID AND KOKO.SubBabelfileID = BA.BabelFile_ID AND KOKO.SubCompanyID = BA.Company_ID) > 1 THEN 'Multippel' ELSE "
                        ' With exactly one currency, TOP 1 picks it from any payment of the batch.
                        ' A batch with no payments counts 0, and this subquery then returns NULL.
                        sSQL = sSQL & "(SELECT TOP 1  MON_InvoiceCurrency FROM Payment P3 WHERE BA.Batch_ID = P3.Batch_ID AND BA.BabelFile_ID = P3.BabelFile_ID AND BA.Company_ID = P3.Company_ID) END ELSE "
                        sSQL = sSQL & "CASE WHEN (SELECT Count(*) AS Antall FROM (SELECT DISTINCT MON_TransferCurrency, BATCH_Id AS SubBatchID, Babelfile_Id AS SubBabelfileID, Company_ID AS SubCompanyID FROM Payment P6) AS KOKO WHERE KOKO.SubBatchID = BA.Batch_ID AND KOKO.SubBabelfileID = BA.BabelFile_ID AND KOKO.SubCompanyID = BA.Company_ID) > 1 THEN 'Multippel' ELSE "
                        sSQL = sSQL & "(SELECT TOP 1  MON_TransferCurrency FROM Payment P4 WHERE BA.Batch_ID = P4.Batch_ID AND BA.BabelFile_ID = P4.BabelFile_ID AND BA.Company_ID = P4.Company_ID) END END AS MON_TransferCurrency, BA.REF_Bank, "
                        ' The same distinct count is applied to I_Account. A batch whose payments
                        ' use several receiving accounts shows 'Multippel'; otherwise it shows the
                        ' single account.
                        sSQL = sSQL & "CASE WHEN (SELECT Count(*) AS Antall FROM (SELECT DISTINCT I_Account, BATCH_Id AS SubBatchID, Babelfile_Id AS SubBabelfileID, Company_ID AS SubCompanyID FROM Payment P6) AS KOKO WHERE KOKO.SubBatchID = BA.Batch_ID AND KOKO.SubBabelfileID = BA.BabelFile_ID AND KOKO.SubCompanyID = BA.Company_ID) > 1 THEN 'Multippel' ELSE "
                        ' NoOfPayments is a correlated count of the batch's payment rows, so
                        ' batches with no payments still appear, with 0.
                        sSQL = sSQL & "(SELECT TOP 1 I_Account FROM Payment P4 WHERE BA.Batch_ID = P4.Batch_ID AND BA.BabelFile_ID = P4.BabelFile_ID AND BA.Company_ID = P4.Company_ID) END AS I_Account, BA.FormatType, (SELECT COUNT(*) FROM Payment P2 WHERE BA.Batch_ID = P2.Batch_ID AND BA.BabelFile_ID = P2.BabelFile_ID AND BA.Company_ID = P2.Company_ID) AS NoOfPayments "
                        ' Only batches with a positive invoice amount are listed. This WHERE is
                        ' fixed in the select text, which is why sWhere stays empty for this
                        ' report.
                        sSQL = sSQL & "FROM (BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) WHERE BA.MON_InvoiceAmount > 0 "
                    Else
                        ' The IIF branch returns the same column names in the same order as the
                        ' CASE WHEN branch, with nested IIF calls replacing the nested CASE
                        ' expressions.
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
                    ' The client and OCR conditions built above name P.VB_ClientNo and
                    ' P.KIDPayment, but this statement has no P alias, so they are dropped.
                    sWhere2 = ""
                    ' Kept, and when bSavebeforeReport is True it is appended directly after the
                    ' WHERE inside the select text.
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "
                    ' Trace for break level 0. "ORDER BY P.Company_ID ASC, P.BabelFile_ID ASC,
                    ' P.Batch_ID ASC, P.Payment_ID ASC, I.Invoice_ID ASC" first loses ",
                    ' I.Invoice_ID ASC" and then ", P.Payment_ID ASC". The remaining P. prefixes
                    ' then become BA., giving "ORDER BY BA.Company_ID ASC, BA.BabelFile_ID ASC,
                    ' BA.Batch_ID ASC".
                    sOrderby = Replace(sOrderby, ", I.Invoice_ID ASC", "", 1, 1)
                    sOrderby = Replace(sOrderby, ", P.Payment_ID ASC", "", 1, 1)
                    ' Only levels 1 and 4 begin with "P.I_Account ASC,". Removing that first
                    ' occurrence leaves "ORDER BY  P.Company_ID ..." with a double space, which
                    ' SQL ignores.
                    sOrderby = Replace(sOrderby, "P.I_Account ASC,", "", 1, 1)
                    ' A count of -1 replaces every "P.", and CompareMethod.Text makes the match
                    ' ignore letter case. Other prefixes such as I. were already removed, so every
                    ' remaining key points at the Batch alias.
                    sOrderby = Replace(sOrderby, "P.", "BA.", 1, -1, CompareMethod.Text)

                ' Gives one row per payment. Invoice is not joined, so the invoice key is stripped
                ' from the ordering at the end of this case.
                Case "002" ' Payments only
                    ' Grouping joins the four IDs with '-' into one text per payment. Because STR
                    ' pads, the pieces may carry leading spaces, but equal IDs always give equal
                    ' text.
                    sSQL = "SELECT str(P.Company_ID) + '-' + str(P.BabelFile_ID) + '-' +str(P.Batch_ID) + '-' + str(P.Payment_ID) AS Grouping, P.Company_ID AS Company_ID, "
                    sSQL = sSQL & "P.BabelFile_ID AS BabelFile_ID, P.Batch_ID AS Batch_ID, P.Payment_ID AS Payment_ID, "

                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60), B.FilenameIn) AS Filename, "
                    End If

                    ' StatementAmount is the raw batch transferred amount. Unlike the payment
                    ' amount below, it has no zero fallback here.
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, "
                    sSQL = sSQL & "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "
                    If bSQLServer Then
                        ' The payment-level zero rule picks amount and currency together. When the
                        ' transferred amount is 0, both come from the invoice columns, so the
                        ' amount and its currency always match.
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceAmount/100 ELSE P.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceCurrency ELSE P.MON_TransferCurrency END AS MON_TransferCurrency, "
                    Else
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    End If

                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, "
                    sSQL = sSQL & "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "
                    If bSQLServer Then
                        ' ChargesAbroad is the originally paid amount minus the account amount, in
                        ' hundredths. For example, 10000 and 9850 give 1.5. An account amount of 0
                        ' gives 0 rather than the whole original amount.
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.E_Name AS E_Name, "
                    sSQL = sSQL & "P.E_Account AS E_Account, P.Paycode AS Paycode, "
                    sSQL = sSQL & "P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment "

                    ' The joins are nested in parentheses because the non-SQL-Server dialect needs
                    ' multi-join FROM clauses written that way; SQL Server accepts the same text.
                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    ' Uses >= 0, so batches with a zero invoice amount are kept, unlike most
                    ' reports, which require > 0.
                    sWhere = "WHERE BA.MON_InvoiceAmount >= 0 "
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "
                    ' Removes only the invoice key. The payment key stays because rows here are
                    ' per payment and Payment is joined.
                    sOrderby = Replace(sOrderby, ", I.Invoice_ID ASC", "", 1, 1)

                ' Gives one row per invoice whose MATCH_Final flag is set, with the payment and
                ' batch values repeated on every invoice row of the same payment.
                Case "003" ' Invoices only
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, "
                    sSQL = sSQL & "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, B.Bank, "
                        ' Unlike 002, StatementAmount here applies the batch zero fallback to the
                        ' invoice amount.
                        sSQL = sSQL & "CASE WHEN BA.MON_TransferredAmount = 0 THEN BA.MON_InvoiceAmount/100 ELSE BA.MON_TransferredAmount/100 END AS StatementAmount, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, B.Bank, "
                        sSQL = sSQL & "IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, BA.MON_TransferredAmount/100) AS StatementAmount, "
                    End If
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, "
                    sSQL = sSQL & "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceAmount/100 ELSE P.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceCurrency ELSE P.MON_TransferCurrency END AS MON_TransferCurrency, "
                    Else
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    End If

                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, "
                    sSQL = sSQL & "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "
                    If bSQLServer Then
                        ' Takes the stored MON_ChargesAmountAbroad instead of the difference used
                        ' in 002. It is still 0 when the account amount is 0.
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE P.MON_ChargesAmountAbroad / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, P.MON_ChargesAmountAbroad / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.StatusCode AS StatusCode, P.StatusText AS StatusText, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, "
                    sSQL = sSQL & "P.E_City AS E_City, P.E_CountryCode AS E_CountryCode, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, "
                    sSQL = sSQL & "P.I_City AS I_City, P.I_CountryCode AS I_CountryCode, P.REF_Bank1 AS REF_Bank1, "
                    If bSQLServer Then
                        ' The generated own-reference column replaces REF_Bank2 when it holds
                        ' text. A NULL there makes the test not true, so NULL also falls back to
                        ' REF_Bank2. The output column keeps the name REF_Bank2.
                        sSQL = sSQL & "CASE WHEN P.Ref_Own_PelnoVikGenerated <> '' THEN P.Ref_Own_PelnoVikGenerated ELSE P.REF_Bank2 END AS REF_Bank2, "
                    Else
                        sSQL = sSQL & "IIF(P.Ref_Own_PelnoVikGenerated <> '', P.Ref_Own_PelnoVikGenerated, P.REF_Bank2) AS REF_Bank2, "
                    End If
                    sSQL = sSQL & "P.REF_Own AS REF_Own, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, "
                    sSQL = sSQL & "P.BANK_SWIFTCode AS BANK_SWIFTCode, P.BANK_BranchNo AS BANK_BranchNo, P.BANK_BranchType AS BANK_BranchType, "
                    ' Renames the payment's Unique_PaymentID in the output and takes only the
                    ' first extra field, ExtraD1, as ExtraD.
                    sSQL = sSQL & "P.VoucherNo AS VoucherNo, P.Unique_PaymentID AS PelnoVik_ID, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.ImportFormat AS ImportFormat, "
                    sSQL = sSQL & "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.StatusCode AS InvoiceStatusCode, "
                    sSQL = sSQL & "I.InvoiceNo AS InvoiceNumber, I.CustomerNo AS CustomerNumber, "
                    sSQL = sSQL & "I.MON_InvoiceAmount/100 AS InvoiceAmount "

                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    ' Only invoices flagged MATCH_Final pass. SQL Server tests the bit with <> 0;
                    ' the other dialect tests it with = True.
                    If bSQLServer Then
                        sWhere = "WHERE(BA.MON_InvoiceAmount >= 0 And I.MATCH_Final <> 0) "
                    Else
                        sWhere = "WHERE(BA.MON_InvoiceAmount >= 0 And I.MATCH_Final = True) "
                    End If
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "

                ' Gives one row per invoice of payments with paycodes 510 to 517. The amount comes
                ' from the invoice row and the currency from the payment row.
                Case "004" ' REPORT OCR ON ZENMETRO, as text file
                    sSQL = "SELECT str(P.Company_ID) + '-' + str(P.BabelFile_ID) + '-' +str(P.Batch_ID) + '-' + str(P.Payment_ID) AS Grouping, P.Company_ID AS Company_ID, "
                    sSQL = sSQL & "P.BabelFile_ID AS BabelFile_ID, P.Batch_ID AS Batch_ID, P.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    End If
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, "
                    sSQL = sSQL & "P.I_Account AS I_Account, "
                    If bSQLServer Then
                        ' A transferred amount of 0 on the invoice row falls back to the invoice
                        ' amount, while the currency test uses the payment's own transferred
                        ' amount.
                        sSQL = sSQL & "CASE WHEN I.MON_TransferredAmount = 0 THEN I.MON_InvoiceAmount/100 ELSE I.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceCurrency ELSE P.MON_TransferCurrency END AS MON_TransferCurrency, "
                    Else
                        sSQL = sSQL & "IIf(I.MON_TransferredAmount = 0, I.MON_InvoiceAmount/100, I.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    End If

                    sSQL = sSQL & "P.E_Name AS E_Name, "
                    sSQL = sSQL & "P.E_Account AS E_Account, P.Paycode AS Paycode, "
                    sSQL = sSQL & "P.REF_Bank1 AS REF_Bank1, P.DATE_Value AS DATE_Value, "
                    sSQL = sSQL & "I.MON_InvoiceAmount/100 AS MON_InvoiceAmount, I.Unique_ID AS Unique_ID "

                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        ' Paycode is text, so it is converted to a number before the range test.
                        ' Values 510 through 517 pass; 509 and 518 do not. On SQL Server, CAST
                        ' raises an error for non-numeric text. In the other dialect, VAL gives 0
                        ' for text without leading digits, which the range then drops.
                        sWhere = "WHERE BA.MON_InvoiceAmount > 0 AND CAST(P.Paycode AS BIGINT) > 509 AND CAST(P.Paycode AS BIGINT) < 518 "
                    Else
                        sWhere = "WHERE BA.MON_InvoiceAmount > 0 AND VAL(P.Paycode) > 509 AND VAL(P.Paycode) < 518 "
                    End If
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "

                Case "005"
                    ' Runs before any text is built. The Catch below rewraps the exception, so the
                    ' caller sees the function name followed by this message.
                    If bSQLServer Then Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    sSQL = "SELECT str(P.Company_ID) + '-' + str(P.BabelFile_ID) + '-' +str(P.Batch_ID) + '-' + str(P.Payment_ID) AS Grouping, P.Company_ID AS Company_ID, "
                    sSQL = sSQL & "P.BabelFile_ID AS BabelFile_ID, P.Batch_ID AS Batch_ID, P.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, "
                    sSQL = sSQL & "P.I_Account AS I_Account, "
                    sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                    sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    sSQL = sSQL & "P.E_Name AS E_Name, "
                    sSQL = sSQL & "P.E_Account AS E_Account, P.Paycode AS Paycode, "
                    sSQL = sSQL & "P.REF_Bank1 AS REF_Bank1, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, "
                    ' KortArtKode is the first two characters of the invoice Unique_ID, shown next
                    ' to the full value.
                    sSQL = sSQL & "I.MON_InvoiceAmount/100 AS MON_InvoiceAmount, I.Unique_ID AS Unique_ID, LEFT(I.Unique_ID, 2) AS KortArtKode "

                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    ' Paycode is compared as the exact text '510', with no number conversion. Rows
                    ' are chosen by MATCH_Original, not by MATCH_Final as in most reports.
                    sWhere = "WHERE BA.MON_InvoiceAmount > 0 AND P.Paycode = '510' AND I.MATCH_Original = True "
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "

                Case "007" ' Detail - Grunnlag for avstemming
                    ' Another report with only the non-SQL-Server dialect. With the flag set it
                    ' throws at once, before any text is built.
                    If bSQLServer Then Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, "
                    sSQL = sSQL & "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    sSQL = sSQL & "IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, BA.MON_TransferredAmount/100) AS StatementAmount, "
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, "
                    sSQL = sSQL & "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "
                    sSQL = sSQL & "P.MON_TransferredAmount/100 AS MON_TransferredAmount, "
                    sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, "
                    sSQL = sSQL & "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "
                    sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    ' Names are cut to their first 30 characters by LEFT. The address fields pass
                    ' unchanged.
                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.StatusCode AS StatusCode, LEFT(P.E_Name, 30) AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, "
                    sSQL = sSQL & "P.E_City AS E_City, P.E_Account AS E_Account, LEFT(P.I_Name, 30) AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, "
                    sSQL = sSQL & "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.REF_Own AS REF_Own, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, "
                    sSQL = sSQL & "P.DnBNORTBIPayType, "
                    sSQL = sSQL & "P.BANK_SWIFTCode AS BANK_SWIFTCode, P.BANK_BranchNo AS BANK_BranchNo, P.BANK_BranchType AS BANK_BranchType, P.BANK_Name, "
                    sSQL = sSQL & "P.VoucherNo AS VoucherNo, P.VoucherType AS VoucherType, P.ExtraD1 AS ExtraD1, P.ExtraD2 AS ExtraD2, P.ExtraD3 AS ExtraD3, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.ImportFormat AS ImportFormat, "
                    sSQL = sSQL & "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.StatusCode AS InvoiceStatusCode, I.MATCH_Original, "
                    sSQL = sSQL & "I.InvoiceNo AS InvoiceNumber, I.CustomerNo AS CustomerNumber, "
                    sSQL = sSQL & "I.MON_TransferredAmount/100 AS InvoiceAmount, "
                    ' Counts the invoice's Freetext rows in a correlated subquery. Invoices
                    ' without free text get 0, and rows are not multiplied as a join would do. The
                    ' table name is bracketed.
                    sSQL = sSQL & "(SELECT COUNT(*) FROM [Freetext] F WHERE  I.Invoice_ID = F.Invoice_ID AND I.Payment_ID = F.Payment_ID AND I.Batch_ID = F.Batch_ID AND I.BabelFile_ID = F.BabelFile_ID AND I.Company_ID = F.Company_ID) AS NoOfFreetexts "
                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    'NOT MT942
                    sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And I.MATCH_Original = True) AND P.DnBNORTBIPayType <> 'MT942' "
                    ' The WHERE above also drops rows whose DnBNORTBIPayType is NULL, because a <>
                    ' comparison with NULL is not true.
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "

                Case "011"
                    If bSQLServer Then
                        'Not fixed for SQLServer
                    Else
                        ' Gives one row per invoice with MATCH_Final set, with the same payment
                        ' and invoice detail columns as 912.
                        sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, "
                        sSQL = sSQL & "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, B.Bank, "
                        sSQL = sSQL & "IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, BA.MON_TransferredAmount/100) AS StatementAmount, "
                        sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, "
                        sSQL = sSQL & "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                        sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, "
                        sSQL = sSQL & "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                        sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.StatusCode AS StatusCode, P.StatusText AS StatusText, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, "
                        sSQL = sSQL & "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, "
                        sSQL = sSQL & "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.REF_Own AS REF_Own, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, "
                        sSQL = sSQL & "P.BANK_SWIFTCode AS BANK_SWIFTCode, P.BANK_BranchNo AS BANK_BranchNo, P.BANK_BranchType AS BANK_BranchType, "
                        sSQL = sSQL & "P.VoucherNo AS VoucherNo, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.ImportFormat AS ImportFormat, "
                        sSQL = sSQL & "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.StatusCode AS InvoiceStatusCode, "
                        sSQL = sSQL & "I.InvoiceNo AS InvoiceNumber, I.CustomerNo AS CustomerNumber, "
                        sSQL = sSQL & "I.MON_TransferredAmount/100 AS InvoiceAmount "
                        sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                        sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                        sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And I.MATCH_Final = True) "
                        ' All three tests must hold: payment status not '00' or '02', and invoice
                        ' status not '01'. A NULL status code in any of them also removes the row.
                        sWhere = sWhere & "AND (P.Statuscode <> '00' AND I.Statuscode <> '01' AND P.Statuscode <> '02') "
                        sFileIDCondition = " AND B.Babelfile_ID > 11000000 "
                    End If

                Case "012"

                    ' XNET 04.09.2013 - Big changes in this report
                    '----------------------------
                    'File base, sort on J14-4-* AS PayType, P.BANK_SWIFTCode AS Swift
                    '----Name of file, date prod,  bank, File ID, Avsender, Mottaker
                    'ISO 200 media movements
                    'ISO 703 Balance messages
                    'ISO 310 incomming account statements
                    'ISO 305 Domestic payments
                    'ISO 306 International payments
                    'SWIFT MT102
                    'SWIFT MT940
                    'SWIFT MT942
                    'SWIFT MT950

                    If bSQLServer Then Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)

                    ' The grouping key here is per batch, built from three IDs, not four. One
                    ' output row is made for each free-text line of each invoice.
                    sSQL = "SELECT str(BA.Company_ID) + '-' + str(BA.BabelFile_ID) + '-' +str(BA.Batch_ID) AS Grouping, BA.Company_ID AS Company_ID, "
                    sSQL = sSQL & "BA.BabelFile_ID AS BabelFile_ID, BA.Batch_ID AS Batch_ID, IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    sSQL = sSQL & "B.Bank, B.DATE_Production AS DATE_Production, B.StatusCode AS BatchStatusCode, B.File_ID AS File_ID, B.IDENT_Sender AS IDENT_Sender, "
                    sSQL = sSQL & "B.IDENT_Receiver AS IDENT_Receiver, BA.StatusCode AS BabelStatusCode, F.XText, P.StatusText FROM (((BabelFile AS B INNER JOIN Batch AS BA ON "
                    sSQL = sSQL & "B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID "
                    sSQL = sSQL & "AND BA.Company_ID = P.Company_ID) INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND "
                    ' The LEFT JOIN keeps an invoice with no free text as one row whose XText is
                    ' NULL. An invoice with n free-text lines gives n rows.
                    sSQL = sSQL & "P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID) LEFT JOIN Freetext AS F ON I.Invoice_ID = F.Invoice_ID "
                    sSQL = sSQL & "AND I.Payment_ID = F.Payment_ID AND I.Batch_ID = F.Batch_ID AND I.BabelFile_ID = F.BabelFile_ID AND I.Company_ID = F.Company_ID "
                    ' Only rows of company 1 are reported. Client and OCR text may still follow as
                    ' AND conditions.
                    sWhere = "WHERE B.Company_ID = 1 "
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "
                    ' Replaces any break-level order with a batch order. Payment and invoice keys
                    ' are left out, so rows within a batch have no set order.
                    sOrderby = "ORDER BY BA.Company_ID ASC, BA.BabelFile_ID ASC, BA.Batch_ID ASC "

                ' Lists the final invoices of payments whose MATCH_Matched is below 3, excluding
                ' payments with status '-1'.
                Case "503" 'Matched results and Unmatched results
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, "
                    sSQL = sSQL & "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    End If
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, "
                    sSQL = sSQL & "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "
                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, "
                    sSQL = sSQL & "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, "
                    sSQL = sSQL & "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, "
                    sSQL = sSQL & "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, "
                    sSQL = sSQL & "P.VoucherNo AS VoucherNo, P.Unique_PaymentID AS PelnoVik_ID, P.HowMatched AS HowMatched, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.MATCH_Matched AS PMATCH_Matched, "
                    sSQL = sSQL & "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.MATCH_Type, I.Match_ID, "
                    If bSQLServer Then
                        ' InvoiceLabel holds a fixed label key, chosen by MATCH_Type. For type 2
                        ' rows, InvoiceNumber shows Match_ID instead of InvoiceNo.
                        sSQL = sSQL & "CASE WHEN I.MATCH_Type = 2 THEN 'BB_GLLabel' ELSE 'BB_InvoiceLabel' END AS InvoiceLabel, "
                        sSQL = sSQL & "CASE WHEN I.Match_Type = 2 THEN I.Match_ID ELSE I.InvoiceNo END AS InvoiceNumber, 'BB_CustomerLabel' AS CustomerLabel, I.CustomerNo AS CustomerNumber, "
                        sSQL = sSQL & "I.MON_TransferredAmount/100 AS InvoiceAmount, "
                        ' TotalPayment uses the originally paid amount when the payment is set to
                        ' match on its original amount; otherwise it uses the invoice amount. Both
                        ' are in hundredths.
                        sSQL = sSQL & "CASE WHEN P.MATCH_UseOriginalAmountInMatching <> 0 THEN P.MON_OriginallyPaidAmount/100 ELSE P.MON_InvoiceAmount/100 END AS TotalPayment, "
                        sSQL = sSQL & "P.ImportFormat AS ImportFormat, "
                        ' When the payment's MATCH_Matched is 1, the row's Matched column is
                        ' forced to 0 (False) whatever the invoice flag says. For any other value
                        ' it shows the invoice's own MATCH_Matched.
                        sSQL = sSQL & "CASE WHEN P.MATCH_Matched = 1 THEN 0 ELSE I.MATCH_Matched END AS Matched, "
                    Else
                        sSQL = sSQL & "IIF(I.MATCH_Type = 2, 'BB_GLLabel', 'BB_InvoiceLabel') AS InvoiceLabel, "
                        sSQL = sSQL & "IIF(I.Match_Type = 2, I.Match_ID, I.InvoiceNo) AS InvoiceNumber, 'BB_CustomerLabel' AS CustomerLabel, I.CustomerNo AS CustomerNumber, "
                        sSQL = sSQL & "I.MON_TransferredAmount/100 AS InvoiceAmount, IIF(P.MATCH_UseOriginalAmountInMatching = True,P.MON_OriginallyPaidAmount/100, "
                        sSQL = sSQL & "P.MON_InvoiceAmount/100) AS TotalPayment, P.ImportFormat AS ImportFormat, IIF(P.MATCH_Matched = 1, False, I.MATCH_Matched) AS Matched, "
                    End If
                    sSQL = sSQL & "I.MATCH_Final AS Final "

                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        ' MATCH_Matched < 3 keeps values such as 1 and 2. StatusCode is compared
                        ' as text, so only the exact text '-1' is excluded, and a NULL status also
                        ' drops the row.
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched < 3 And I.MATCH_Final <> 0) AND P.StatusCode <> '-1' "
                    Else
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched < 3 And I.MATCH_Final = True) AND P.StatusCode <> '-1' "
                    End If
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "

                ' Has the same columns as 503 apart from the forced Matched value, but selects
                ' payments with MATCH_Matched above 1. A value of 2 therefore appears in both 503
                ' and 504.
                Case "504" 'Matched results only
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, "
                    sSQL = sSQL & "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    End If
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, "
                    sSQL = sSQL & "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "
                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, "
                    sSQL = sSQL & "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, "
                    sSQL = sSQL & "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, "
                    sSQL = sSQL & "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, "
                    sSQL = sSQL & "P.VoucherNo AS VoucherNo, P.Unique_PaymentID AS PelnoVik_ID, P.HowMatched AS HowMatched, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, "
                    sSQL = sSQL & "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.MATCH_Type, I.Match_ID, I.MATCH_Final AS Final, "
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
                    sSQL = sSQL & "I.MATCH_Matched AS Matched "

                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        ' Combines MATCH_Matched > 1 at payment level with MATCH_Final on each
                        ' invoice. Every final invoice of such a payment is listed, matched or
                        ' not.
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final <> 0) "
                    Else
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final = True) "
                    End If
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "

                Case "505" 'MENU HEADLINES - key ford to scroll down.
                    ' Gives one row per payment with one or more final invoices. MATCHEDAmount is
                    ' a correlated sum of that payment's invoices that are matched and final while
                    ' the payment's MATCH_Matched is 3.
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, BA.DATE_Production AS DATE_Production, P.VB_ClientNo AS Client, P.I_Account AS I_Account, P.E_Name AS Name, P.REF_Bank1 AS REF_Bank, P.MON_InvoiceAmount/100 AS PaymentAmount, (SELECT sum(IV.MON_Invoiceamount) "
                    sSQL = sSQL & "FROM Invoice IV  LEfT JOIN  Payment PA ON IV.Payment_ID = PA.Payment_ID AND IV.Batch_ID = PA.Batch_ID AND IV.BabelFile_ID = PA.BabelFile_ID AND IV.Company_ID = PA.Company_ID WHERE IV.Invoice_ID = Invoice_ID AND IV.Payment_ID = I.Payment_ID AND IV.Batch_ID = I.Batch_ID AND IV.BabelFile_ID = I.BabelFile_ID AND "
                    sSQL = sSQL & "IV.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        ' Example: a payment of 50000 with MATCH_Matched 3 and final matched
                        ' invoices of 30000 and 20000 gives MATCHEDAmount 500 and UNMATCHEDAmount
                        ' 0. With MATCH_Matched 1, the sum covers no rows, so MATCHEDAmount is
                        ' NULL and UNMATCHEDAmount is 500.
                        sSQL = sSQL & "AND IV.MATCH_Matched <> 0 AND IV.MATCH_Final <> 0 AND PA.MATCH_Matched = 3)/100 AS MATCHEDAmount, "
                        sSQL = sSQL & "CASE WHEN P.Match_Matched < 3 THEN P.MON_InvoiceAmount/100 ELSE 0 END AS UNMATCHEDAmount "
                    Else
                        sSQL = sSQL & "AND IV.MATCH_Matched = True AND IV.MATCH_Final= True AND PA.MATCH_Matched = 3)/100 AS MATCHEDAmount, "
                        sSQL = sSQL & "IIF(P.Match_Matched < 3 ,P.MON_InvoiceAmount/100, 0) AS UNMATCHEDAmount "
                    End If
                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    ' The WHERE is written into the select text so that sWhere2, the client and
                    ' OCR conditions, can be spliced in before the GROUP BY.
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID WHERE "
                    If bSQLServer Then
                        sSQL = sSQL & "I.MATCH_Final <> 0 "
                    Else
                        sSQL = sSQL & "I.MATCH_Final = True "
                    End If
                    ' The GROUP BY lists every non-aggregated output column and repeats the
                    ' UNMATCHEDAmount expression. P.Match_Matched is not itself grouped, so only
                    ' the whole expression may be selected.
                    sSQL = sSQL & sWhere2 & "GROUP BY I.Company_ID, I.BabelFile_ID, I.Batch_ID, I.Payment_ID, BA.DATE_Production, P.I_Account, P.E_Name, P.REF_Bank1, P.MON_InvoiceAmount, P.VB_ClientNo, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.Match_Matched < 3 THEN P.MON_InvoiceAmount/100 ELSE 0 END"
                    Else
                        sSQL = sSQL & "IIF(P.Match_Matched < 3 ,P.MON_InvoiceAmount/100, 0)"
                    End If
                    ' WHERE, the client and OCR conditions and GROUP BY are already inside sSQL.
                    ' The AND condition on the file ID could not follow GROUP BY, so it is cleared
                    ' here.
                    sWhere = ""
                    sWhere2 = ""
                    ' sOrderby is kept, so at break level 5 "ORDER BY P.VB_ClientNo ASC" follows
                    ' the GROUP BY. At other levels nothing follows.
                    sFileIDCondition = ""
                Case "506" 'MENU Settlement Report SETTLEMENT - key ordx to scroll down.
                    If bSQLServer Then Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    ' Three SELECTs joined by UNION give summary rows headed by value date, by
                    ' account and by filename, each tagged in the Type column. Every part must
                    ' keep the same ten columns in the same order.
                    sSQL = "SELECT PDATE.DATE_Value AS Heading, COUNT(*) AS NoOfRecords, SUM(IDATE.MON_InvoiceAmount)/100 AS TotalAmount, "
                    ' The OCR count and sum take final invoices of KID payments with the same
                    ' value date. These correlated subqueries cover every file and batch, not only
                    ' the rows grouped in this part.
                    sSQL = sSQL & "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.DATE_Value = PDATE.DATE_Value) AS NoOfOCR, "
                    sSQL = sSQL & "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.DATE_Value = PDATE.DATE_Value)/100 AS SumOCR, "
                    ' Unmatched means invoice not matched or payment MATCH_Matched below 2;
                    ' matched means invoice matched and payment MATCH_Matched above 1. These
                    ' conditions are exact opposites, so each final invoice falls in one of the
                    ' two when its flags are not NULL.
                    sSQL = sSQL & "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.DATE_Value = PDATE.DATE_Value) AS NoOfUnmatched, "
                    sSQL = sSQL & "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.DATE_Value = PDATE.DATE_Value)/100 AS SumUnmatched, "
                    sSQL = sSQL & "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND PP.DATE_Value = PDATE.DATE_Value) AS NoOfMatched, "
                    sSQL = sSQL & "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND PP.DATE_Value = PDATE.DATE_Value)/100 AS SumMatched, "
                    ' The DATE part reads Payment and Invoice only, without Batch or BabelFile,
                    ' and groups by P.DATE_Value. NoOfRecords counts final invoice rows for that
                    ' date.
                    sSQL = sSQL & "'DATE' AS Type FROM Payment PDATE INNER JOIN Invoice AS IDATE ON PDATE.Payment_ID = IDATE.Payment_ID AND PDATE.Batch_ID = IDATE.Batch_ID AND PDATE.BabelFile_ID = IDATE.BabelFile_ID AND PDATE.Company_ID = IDATE.Company_ID WHERE IDATE.MATCH_Final = True GROUP BY PDATE.DATE_Value ORDER BY  PDATE.DATE_Value "
                    ' UNION removes rows that are identical in all ten columns. The literal Type
                    ' column keeps rows from different parts distinct.
                    sSQL = sSQL & "UNION "
                    sSQL = sSQL & "SELECT PACC.I_Account AS Heading, COUNT(*) AS NoOfRecords, SUM(IACC.MON_InvoiceAmount)/100 AS TotalAmount, "
                    sSQL = sSQL & "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.I_Account = PACC.I_Account) AS NoOfOCR, "
                    sSQL = sSQL & "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.I_Account = PACC.I_Account)/100 AS SumOCR, "
                    sSQL = sSQL & "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.I_Account = PACC.I_Account) AS NoOfUnmatched, "
                    sSQL = sSQL & "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.I_Account = PACC.I_Account)/100 AS SumUnmatched, "
                    sSQL = sSQL & "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND PP.I_Account = PACC.I_Account) AS NoOfMatched, "
                    sSQL = sSQL & "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND PP.I_Account = PACC.I_Account)/100 AS SumMatched, "
                    ' The ACCOUNT part repeats the date logic keyed on I_Account, so each
                    ' receiving account gets its own totals line.
                    sSQL = sSQL & "'ACCOUNT' AS Type FROM Payment PACC INNER JOIN Invoice AS IACC ON PACC.Payment_ID = IACC.Payment_ID AND PACC.Batch_ID = IACC.Batch_ID AND PACC.BabelFile_ID = IACC.BabelFile_ID AND PACC.Company_ID = IACC.Company_ID WHERE IACC.MATCH_Final = True GROUP BY PACC.I_Account ORDER BY Heading   "
                    sSQL = sSQL & "UNION "
                    sSQL = sSQL & "SELECT B.FilenameIn AS Heading, COUNT(*) AS NoOfRecords, SUM(I.MON_InvoiceAmount)/100 AS TotalAmount, "
                    sSQL = sSQL & "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.Babelfile_ID =  B.Babelfile_ID) AS NoOfOCR, "
                    sSQL = sSQL & "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND PP.KIDPayment = True AND PP.Babelfile_ID =  B.Babelfile_ID)/100 AS SumOCR, "
                    sSQL = sSQL & "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.Babelfile_ID =  B.Babelfile_ID) AS NoOfUnmatched, "
                    sSQL = sSQL & "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = False OR PP.MATCH_Matched < 2) AND PP.Babelfile_ID =  B.Babelfile_ID)/100 AS SumUnmatched, "
                    sSQL = sSQL & "(SELECT COUNT(*) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND  PP.Babelfile_ID =  B.Babelfile_ID) AS NoOfMatched, "
                    sSQL = sSQL & "(SELECT SUM(II.MON_InvoiceAmount) FROM Payment PP INNER JOIN Invoice II ON PP.Payment_ID = II.Payment_ID AND PP.Batch_ID = II.Batch_ID AND PP.BabelFile_ID = II.BabelFile_ID AND PP.Company_ID = II.Company_ID WHERE II.MATCH_Final = True AND (II.MATCH_Matched = True AND PP.MATCH_Matched > 1) AND  PP.Babelfile_ID =  B.Babelfile_ID)/100 AS SumMatched, "
                    ' The FILENAME part groups by both FilenameIn and Babelfile_ID. Two files with
                    ' the same name therefore give two rows with the same Heading.
                    sSQL = sSQL & "'FILENAME' AS Type FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID "
                    sSQL = sSQL & "AND B.Company_ID = BA.Company_ID) INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID WHERE I.MATCH_Final = True GROUP BY B.FilenameIn, B.Babelfile_ID ORDER BY Heading"

                    ' All three shared parts are cleared, so nothing is appended after this
                    ' complete UNION statement: no break-level order, no client or OCR filter and
                    ' no file ID condition.
                    sOrderby = String.Empty
                    sWhere2 = String.Empty
                    sFileIDCondition = String.Empty

                ' Lists every final invoice of a matched payment, but only payments with one or
                ' more invoices that are matched, final and of MATCH_Type 1.
                Case "507" 'MENU matched payments - key ford to scroll down.
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, "
                    sSQL = sSQL & "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, "
                    End If
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, "
                    sSQL = sSQL & "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "
                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, "
                    sSQL = sSQL & "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, "
                    sSQL = sSQL & "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, "
                    sSQL = sSQL & "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, "
                    sSQL = sSQL & "P.VoucherNo AS VoucherNo, P.HowMatched AS HowMatched, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, "
                    sSQL = sSQL & "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.MATCH_Type AS MATCH_Type, I.Match_ID, I.MATCH_Final AS Final, "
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
                    sSQL = sSQL & "I.MATCH_Matched AS Matched "
                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final <> 0) AND "
                        ' The count subquery acts as an existence test. If any invoice of the same
                        ' payment is matched, final and of type 1, all final invoices of that
                        ' payment are listed, including ones of other types.
                        sWhere = sWhere & "(SELECT  COUNT(*) FROM Invoice II WHERE I.Payment_ID = II.Payment_ID AND I.Batch_ID = II.Batch_ID AND I.BabelFile_ID = II.BabelFile_ID AND I.Company_ID = II.Company_ID AND II.MATCH_Matched <> 0 AND II.MATCH_Final <> 0 AND II.MATCH_Type = 1) > 0 "
                    Else
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final = True) AND "
                        sWhere = sWhere & "(SELECT  COUNT(*) FROM Invoice II WHERE I.Payment_ID = II.Payment_ID AND I.Batch_ID = II.Batch_ID AND I.BabelFile_ID = II.BabelFile_ID AND I.Company_ID = II.Company_ID AND II.MATCH_Matched = True AND II.MATCH_Final = True AND II.MATCH_Type = 1) > 0 "
                    End If
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "

                Case "508" 'MENU matched payments - key ford to scroll down.
                    ' XNET 10.04.2015
                    'Added MATCH_TYpe = 2
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, "
                    sSQL = sSQL & "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60, '...' + RIGHT(B.FilenameIn, 60), B.FilenameIn) AS Filename, "
                    End If
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, BA.MON_TransferredAmount/100 AS StatementAmount, "
                    sSQL = sSQL & "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "
                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, "
                    sSQL = sSQL & "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If
                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, "
                    sSQL = sSQL & "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, "
                    sSQL = sSQL & "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, "
                    sSQL = sSQL & "P.VoucherNo AS VoucherNo, P.HowMatched AS HowMatched, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, "
                    sSQL = sSQL & "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.MATCH_Type AS MATCH_Type, I.Match_ID, I.MATCH_Final AS Final, "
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

                    sSQL = sSQL & "I.MATCH_Matched AS Matched "
                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final <> 0) AND "
                        ' The existence test looks for type 2 here. A payment with both type 1 and
                        ' type 2 matched invoices appears in both 507 and 508.
                        sWhere = sWhere & "(SELECT  COUNT(*) FROM Invoice II WHERE I.Payment_ID = II.Payment_ID AND I.Batch_ID = II.Batch_ID AND I.BabelFile_ID = II.BabelFile_ID AND I.Company_ID = II.Company_ID AND II.MATCH_Matched <> 0 AND II.MATCH_Final <> 0 AND II.MATCH_Type = 2) > 0 "
                    Else
                        sWhere = "WHERE (BA.MON_InvoiceAmount > 0 And P.MATCH_Matched > 1 And I.MATCH_Final = True) AND "
                        sWhere = sWhere & "(SELECT  COUNT(*) FROM Invoice II WHERE I.Payment_ID = II.Payment_ID AND I.Batch_ID = II.Batch_ID AND I.BabelFile_ID = II.BabelFile_ID AND I.Company_ID = II.Company_ID AND II.MATCH_Matched = True AND II.MATCH_Final = True AND II.MATCH_Type = 2) > 0 "
                    End If
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "

                Case "510" 'Database day totals, sorted by date
                    ' Reads one row per DayTotals record with amounts in hundredths, plus the
                    ' account number and the client number taken from Client.
                    sSQL = "SELECT D.ProdDate AS DATE_Production, D.IB/100 AS IB, D.Imported/100 AS Imported, D.OCR/100 AS OCR, D.Matched_BB/100 AS Matched_BB, "
                    ' Uses a comma join of DayTotals and Client, so the WHERE below is what links
                    ' them. Without it, every day row would pair with every client.
                    sSQL = sSQL & "D.UnMatched_BB/100 AS UnMatched_BB, D.Matched_GL/100 AS Matched_GL, D.AccountNo AS AccountNo, C.ClientNo AS Client FROM DayTotals D, Client C "
                    sWhere = "WHERE D.Client_ID = C.Client_ID "
                    ' sWhere2 is emptied, so the statement ends with the join condition and then
                    ' the break-level ORDER BY. sFileIDCondition stays empty, so bSavebeforeReport
                    ' adds nothing.
                    sWhere2 = String.Empty

                Case "512" 'one line pr day, sorted by date
                    If bSQLServer Then Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    ' Sums every amount column per company and production day across all accounts
                    ' and clients, then divides the totals by 100.
                    sSQL = "SELECT D.Company_id, D.ProdDate AS DATE_Production, SUM(D.IB)/100 AS IB, SUM(D.Imported)/100 AS Imported, SUM(D.OCR)/100 AS OCR, "
                    ' AccountNo is returned as empty text on every row, so the output has the same
                    ' column names as report 510.
                    sSQL = sSQL & "SUM(D.Matched_BB)/100 AS Matched_BB, SUM(D.UnMatched_BB)/100 AS UnMatched_BB, SUM(D.Matched_GL)/100 AS Matched_GL, '' AS AccountNo FROM DayTotals D, Client C "
                    ' The GROUP BY sits inside sWhere. Anything appended afterwards would follow
                    ' GROUP BY, and here sWhere2, the ORDER BY and the file ID text are all empty.
                    sWhere = "WHERE D.Client_ID = C.Client_ID GROUP BY D.Company_id, D.ProdDate "
                    sWhere2 = String.Empty

                Case "603"
                    ' Same row set as 003, with one row per final invoice and batch invoice
                    ' amounts of zero or more. It adds bank address, correspondent bank and
                    ' ultimate party columns.
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, "
                    sSQL = sSQL & "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, B.Bank, "
                        sSQL = sSQL & "CASE WHEN BA.MON_TransferredAmount = 0 THEN BA.MON_InvoiceAmount/100 ELSE BA.MON_TransferredAmount/100 END AS StatementAmount, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, B.Bank, "
                        sSQL = sSQL & "IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, BA.MON_TransferredAmount/100) AS StatementAmount, "
                    End If
                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, "
                    sSQL = sSQL & "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceAmount/100 ELSE P.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceCurrency ELSE P.MON_TransferCurrency END AS MON_TransferCurrency, "
                    Else
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    End If

                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, "
                    sSQL = sSQL & "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "
                    If bSQLServer Then
                        ' Like 003, takes the stored charges-abroad amount instead of the
                        ' original-minus-account difference, and shows 0 when the account amount
                        ' is 0.
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE P.MON_ChargesAmountAbroad / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, P.MON_ChargesAmountAbroad / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.StatusCode AS StatusCode, P.StatusText AS StatusText, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, "
                    sSQL = sSQL & "P.E_City AS E_City, P.E_CountryCode AS E_CountryCode, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, "
                    sSQL = sSQL & "P.I_City AS I_City, P.I_CountryCode AS I_CountryCode, P.REF_Bank1 AS REF_Bank1, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.Ref_Own_PelnoVikGenerated <> '' THEN P.Ref_Own_PelnoVikGenerated ELSE P.REF_Bank2 END AS REF_Bank2, "
                    Else
                        sSQL = sSQL & "IIF(P.Ref_Own_PelnoVikGenerated <> '', P.Ref_Own_PelnoVikGenerated, P.REF_Bank2) AS REF_Bank2, "
                    End If

                    sSQL = sSQL & "P.REF_Own AS REF_Own, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, "
                    sSQL = sSQL & "P.BANK_SWIFTCode AS BANK_SWIFTCode, P.BANK_BranchNo AS BANK_BranchNo, P.BANK_BranchType AS BANK_BranchType, "
                    ' The bank and ultimate party columns come straight from the Payment row, with
                    ' no fallback or truncation.
                    sSQL = sSQL & "P.BANK_Name AS BANK_Name, P.BANK_Adr1 AS BANK_Adr1, P.BANK_Adr2 AS BANK_Adr2, P.BANK_Adr3 AS BANK_Adr3, "
                    sSQL = sSQL & "P.BANK_CountryCode AS BANK_CountryCode, P.BANK_SWIFTCodeCorrBank AS BANK_SWIFTCodeCorrBank, "
                    sSQL = sSQL & "P.VoucherNo AS VoucherNo, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.ImportFormat AS ImportFormat, "
                    sSQL = sSQL & "P.UltimateE_Name AS UltimateE_Name, P.UltimateE_Adr1 AS UltimateE_Adr1, P.UltimateE_Adr2 AS UltimateE_Adr2, P.UltimateE_Adr3 AS UltimateE_Adr3, "
                    sSQL = sSQL & "P.UltimateE_City AS UltimateE_City, P.UltimateE_Zip AS UltimateE_Zip, P.UltimateE_CountryCode AS UltimateE_CountryCode, "
                    sSQL = sSQL & "P.UltimateI_Name AS UltimateI_Name, P.UltimateI_Adr1 AS UltimateI_Adr1, P.UltimateI_Adr2 AS UltimateI_Adr2, P.UltimateI_Adr3 AS UltimateI_Adr3, "
                    sSQL = sSQL & "P.UltimateI_City AS UltimateI_City, P.UltimateI_Zip AS UltimateI_Zip, P.UltimateI_CountryCode AS UltimateI_CountryCode, "
                    sSQL = sSQL & "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.StatusCode AS InvoiceStatusCode, "
                    sSQL = sSQL & "I.InvoiceNo AS InvoiceNumber, I.CustomerNo AS CustomerNumber, "
                    sSQL = sSQL & "I.MON_InvoiceAmount/100 AS InvoiceAmount "

                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        sWhere = "WHERE(BA.MON_InvoiceAmount >= 0 And I.MATCH_Final <> 0) "
                    Else
                        sWhere = "WHERE(BA.MON_InvoiceAmount >= 0 And I.MATCH_Final = True) "
                    End If
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "

                Case "912" 'Settlement Report
                    ' Same detail columns as 003, but only batches with a positive invoice amount
                    ' pass. ChargesAbroad uses the original-minus-account difference.
                    sSQL = "SELECT str(I.Company_ID) + '-' + str(I.BabelFile_ID) + '-' +str(I.Batch_ID) + '-' + str(I.Payment_ID) AS Grouping, I.Company_ID AS Company_ID, "
                    sSQL = sSQL & "I.BabelFile_ID AS BabelFile_ID, I.Batch_ID AS Batch_ID, I.Payment_ID AS Payment_ID, I.Invoice_ID AS Invoice_ID, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN LEN(B.FilenameIn) > 60 THEN '...' + RIGHT(B.FilenameIn, 60) ELSE B.FilenameIn END AS Filename, B.Bank, "
                        sSQL = sSQL & "CASE WHEN BA.MON_TransferredAmount = 0 THEN BA.MON_InvoiceAmount/100 ELSE BA.MON_TransferredAmount/100 END AS StatementAmount, "
                    Else
                        sSQL = sSQL & "IIF(LEN(B.FilenameIn) > 60,'...' + RIGHT(B.FilenameIn, 60),B.FilenameIn) AS Filename, B.Bank, "
                        sSQL = sSQL & "IIf(BA.MON_TransferredAmount = 0, BA.MON_InvoiceAmount/100, BA.MON_TransferredAmount/100) AS StatementAmount, "
                    End If

                    sSQL = sSQL & "P.VB_ClientNo AS Client, BA.DATE_Production AS DATE_Production, BA.REF_Bank AS BatchRef, "
                    sSQL = sSQL & "P.I_Account AS I_Account, P.MON_InvoiceAmount/100 AS MON_InvoiceAmount, P.MON_InvoiceCurrency AS MON_InvoiceCurrency, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceAmount/100 ELSE P.MON_TransferredAmount/100 END AS MON_TransferredAmount, "
                        sSQL = sSQL & "CASE WHEN P.MON_TransferredAmount = 0 THEN P.MON_InvoiceCurrency ELSE P.MON_TransferCurrency END AS MON_TransferCurrency, "
                    Else
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceAmount/100, P.MON_TransferredAmount/100) AS MON_TransferredAmount, "
                        sSQL = sSQL & "IIf(P.MON_TransferredAmount = 0, P.MON_InvoiceCurrency, P.MON_TransferCurrency) AS MON_TransferCurrency, "
                    End If

                    sSQL = sSQL & "P.MON_OriginallyPaidAmount/100 AS MON_OriginallyPaidAmount, P.MON_OriginallyPaidCurrency AS MON_OriginallyPaidCurrency, "
                    sSQL = sSQL & "P.MON_AccountAmount/100 AS MON_AccountAmount, P.MON_AccountCurrency AS MON_AccountCurrency, P.MON_LocalExchRate AS MON_LocalExchRate, "
                    If bSQLServer Then
                        sSQL = sSQL & "CASE WHEN P.MON_AccountAmount = 0 THEN 0 ELSE (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100 END AS ChargesAbroad, "
                    Else
                        sSQL = sSQL & "IIF(P.MON_AccountAmount = 0, 0, (P.MON_OriginallyPaidAmount - P.MON_AccountAmount) / 100) AS ChargesAbroad, "
                    End If

                    sSQL = sSQL & "P.MON_ChargesAmount / 100 AS ChargesDomestic, P.StatusCode AS StatusCode, P.StatusText AS StatusText, P.E_Name AS E_Name, P.E_Adr1 AS E_Adr1, P.E_Adr2 AS E_Adr2, P.E_Adr3 AS E_Adr3, P.E_Zip AS E_Zip, "
                    sSQL = sSQL & "P.E_City AS E_City, P.E_Account AS E_Account, P.I_Name AS I_Name, P.I_Adr1 AS I_Adr1, P.I_Adr2 AS I_Adr2, P.I_Adr3 AS I_Adr3, P.I_Zip AS I_Zip, "
                    sSQL = sSQL & "P.I_City AS I_City, P.REF_Bank1 AS REF_Bank1, P.REF_Bank2 AS REF_Bank2, P.REF_Own AS REF_Own, P.DATE_Value AS DATE_Value, P.DATE_Payment AS DATE_Payment, P.PayCode AS Paycode, P.PayType AS Paytype, "
                    sSQL = sSQL & "P.BANK_SWIFTCode AS BANK_SWIFTCode, P.BANK_BranchNo AS BANK_BranchNo, P.BANK_BranchType AS BANK_BranchType, "
                    sSQL = sSQL & "P.VoucherNo AS VoucherNo, P.ExtraD1 AS ExtraD, I.Extra1 AS Extra1, P.MATCH_UseOriginalAmountInMatching, P.ImportFormat AS ImportFormat, "
                    sSQL = sSQL & "I.MyField AS MyField, I.Unique_ID AS Unique_ID, I.StatusCode AS InvoiceStatusCode, "
                    sSQL = sSQL & "I.InvoiceNo AS InvoiceNumber, I.CustomerNo AS CustomerNumber, "
                    sSQL = sSQL & "I.MON_InvoiceAmount/100 AS InvoiceAmount "

                    sSQL = sSQL & "FROM ((BabelFile AS B INNER JOIN Batch AS BA ON B.BabelFile_ID = BA.BabelFile_ID AND B.Company_ID = BA.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Payment AS P ON BA.Batch_ID = P.Batch_ID AND BA.BabelFile_ID = P.BabelFile_ID AND BA.Company_ID = P.Company_ID) "
                    sSQL = sSQL & "INNER JOIN Invoice AS I ON P.Payment_ID = I.Payment_ID AND P.Batch_ID = I.Batch_ID AND P.BabelFile_ID = I.BabelFile_ID AND P.Company_ID = I.Company_ID "
                    If bSQLServer Then
                        sWhere = "WHERE(BA.MON_InvoiceAmount > 0 And I.MATCH_Final <> 0) "
                    Else
                        sWhere = "WHERE(BA.MON_InvoiceAmount > 0 And I.MATCH_Final = True) "
                    End If
                    sFileIDCondition = " AND B.Babelfile_ID > 11000000 "

                Case "950" ' No longer used, use report from database, formatnr 600
                    ' The select part stays empty. Any client, OCR and break-level ordering text
                    ' built above is still appended to the returned string.
                    sSQL = ""
                Case "952" ' Statistic
                    ' Fixed literals, the same in both dialect branches. Date_Run is compared with
                    ' >= and <= against them, so both end points are included.
                    Dim sDate_from As String = "20100101"
                    Dim sDate_To As String = "20100701"

                    If bSQLServer Then
                        ' Returns one row. The outer totals cover rows in the window whose
                        ' InfoType is not 'Manual'. Each subquery applies its own Type and
                        ' InfoType filter within the same window and returns NULL when nothing
                        ' matches.
                        sSQL = "SELECT  SUM(NoOfPayments) AS TotalCount, SUM(Amount)/100 AS TotalAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'OCR') AS OCRCount,  "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'OCR')/100 AS OCRAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'AG') AS AGCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'AG')/100 AS AGAmount, "
                        ' "Other" means neither AG nor OCR and not Manual. Rows whose Type or
                        ' InfoType is NULL fail these <> tests and drop out of this figure.
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'AG' AND Type <> 'OCR' AND InfoType <> 'Manual') AS OtherCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'AG' AND Type <> 'OCR' AND InfoType <> 'Manual')/100 AS OtherAmount, "
                        ' The Auto figures exclude Type 'Open item', while the UnPosted figures
                        ' further on take only 'Open item'. Auto rows are split between the two
                        ' without overlap.
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Auto')/100 AS AutoAmount, "
                        sSQL = sSQL & "(SELECT SUM(Proposed) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoProposed, "
                        sSQL = sSQL & "(SELECT SUM(Finally) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Auto') AS UnPostedAutoCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Auto')/100 AS UnPostedAutoAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Auto') AS UnPostedAutoFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Manual') AS ManualCount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Manual') AS ManualFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Manual') AS UnMatchededCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Manual')/100 AS UnMatchedAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Manual') AS UnMatchedFinal "

                        sSQL = sSQL & "FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND InfoType <> 'Manual'"
                        ' This statement is complete, so every shared part is cleared and the
                        ' returned string is exactly the select text.
                        sWhere = ""
                        sWhere2 = ""
                        sFileIDCondition = String.Empty
                        sOrderby = ""
                    Else
                        ' Produces the same text as the SQL Server branch, because it uses no
                        ' dialect-specific functions.
                        sSQL = "SELECT  SUM(NoOfPayments) AS TotalCount, SUM(Amount)/100 AS TotalAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'OCR') AS OCRCount,  "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'OCR')/100 AS OCRAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'AG') AS AGCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'AG')/100 AS AGAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'AG' AND Type <> 'OCR' AND InfoType <> 'Manual') AS OtherCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'AG' AND Type <> 'OCR' AND InfoType <> 'Manual')/100 AS OtherAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Auto')/100 AS AutoAmount, "
                        sSQL = sSQL & "(SELECT SUM(Proposed) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoProposed, "
                        sSQL = sSQL & "(SELECT SUM(Finally) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Auto') AS AutoFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Auto') AS UnPostedAutoCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Auto')/100 AS UnPostedAutoAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Auto') AS UnPostedAutoFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Manual') AS ManualCount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type <> 'Open item' AND Infotype = 'Manual') AS ManualFinal, "
                        sSQL = sSQL & "(SELECT SUM(NoOfPayments) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Manual') AS UnMatchededCount, "
                        sSQL = sSQL & "(SELECT SUM(Amount) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Manual')/100 AS UnMatchedAmount, "
                        sSQL = sSQL & "(SELECT SUM(NoOfInvoices) FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND Type = 'Open item' AND Infotype = 'Manual') AS UnMatchedFinal "

                        sSQL = sSQL & "FROM [Statistics] WHERE Date_Run >= '" & sDate_from & "' AND Date_Run <= '" & sDate_To & "' AND InfoType <> 'Manual'"
                        sWhere = ""
                        sWhere2 = ""
                        sFileIDCondition = String.Empty
                        sOrderby = ""
                    End If

                Case "990" 'Database, sorted by Clientnumber
                    If bSQLServer Then Throw New Exception("The SQL-Server version of PelnoVik is not adopted to create a report based on the database for reportno. " & sReportNo)
                    ' Sums payment amounts and counts payment rows per client, using a comma join
                    ' between Payment and Client.
                    sSQL = "SELECT VB_ClientNo AS ClientNo, C.Name AS ClientName, SUM(P.MON_InvoiceAmount)/100 As TotalAmount, Count(*) AS NoOfRecords From Payment P, Client C "
                    ' Links each payment to its client by client number. Payments with no matching
                    ' client are left out.
                    sWhere = "WHERE P.VB_ClientNo = C.ClientNo "
                    ' Kept apart so it is appended after the WHERE parts. Any ORDER BY for break
                    ' level 5 comes after it in the joined text.
                    sGroupBy = "GROUP BY P.VB_ClientNo, C.Name "
                    ' Clears the client and OCR conditions and leaves no file ID text. At break
                    ' level 5, ORDER BY C.ClientNo follows the GROUP BY.
                    sWhere2 = String.Empty
                    sFileIDCondition = String.Empty
                Case Else
                    ' An unknown padded number raises error 30050 with text from LRSCommon. The
                    ' Catch then wraps it, so only the message reaches the caller.
                    Err.Raise(30050, "RetrieveSQLForReports", LRSCommon(30050, sReportNo, Nothing, Nothing)) '30050 = Ukjent rapportnummer

            End Select  '(sReportNo)

            If bSavebeforeReport Then
                ' sFileIDCondition holds an AND condition on the file ID. It is added only when
                ' bSavebeforeReport is True. Because it starts with AND, the statement must already
                ' contain a WHERE, either in sWhere or inside sSQL as in report 001.
                sWhere2 = sWhere2 & sFileIDCondition
            End If

            ' The ByRef parts are assigned only here, after the Select. If anything throws, the
            ' caller's variables keep the values they held before the call.
            sSELECTPart = sSQL
            ' For 001, sWhere is empty, so this part holds only the leading-AND file ID text,
            ' which depends on the WHERE inside sSELECTPart.
            sWHEREPart = sWhere & sWhere2
            sORDERBYPart = sOrderby
            sGROUPBYPart = sGroupBy
            ' The parts are joined in a fixed order: select, WHERE, extra AND conditions, GROUP
            ' BY, then ORDER BY. Each part must start with a space or end with one, because
            ' nothing is put between them. Only report 990 fills sGroupBy, and it is appended
            ' before any ORDER BY.
            RetrieveSQLForReports = sSQL & sWhere & sWhere2 & sGROUPBYPart & sOrderby

        Catch ex As Exception

            ' The new exception carries only the function name, a line break and the original
            ' message. The original exception type and error number are not passed on.
            Throw New Exception("RetrieveSQLForReports" & vbCrLf & ex.Message)

        End Try


    End Function


End Module

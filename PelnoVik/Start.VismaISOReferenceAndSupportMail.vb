' Matches imported payment-file payments against outgoing payment lines (BPmtLn) in company
' databases, builds the batch-header UPDATE for a posting batch, and sends a support mail with
' system details. Visma_FindPaymentLinesFromISOReference first looks at each payment's own
' "VISMABABEL" reference and rebuilds its invoices from BPmtLn rows. If nothing in the file
' matched that way, it uses a "VISMABABEL" file ID: it looks up the company databases in
' bbISO20022MsgId and rebuilds every batch from scratch. Visma_CreateWaBndUpdate only returns SQL
' text, so the caller must execute it. Errors are rethrown with the function name and the last SQL
' built.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.IO
Imports System.Reflection

Partial Module Start

    ''' <summary>
    ''' Sums the WaVo lines of one batch number in two passes, credit-side lines (CrAcNo &lt;&gt; 0)
    ''' and debit-side lines (DbAcNo &lt;&gt; 0), then returns an UPDATE for the matching WaBnd row
    ''' without running it. Amounts are written times 100. For example, a debit of 1500.25 and a
    ''' credit of 1500.00 give SmDb 150025, SmCr 150000 and CtrlSm Round(0.25, 2) * 100 = 25.
    ''' sWaBnd_ValDt is concatenated unquoted, so the caller must pass it in a form the SQL accepts
    ''' as it stands.
    ''' </summary>
    Private Function Visma_CreateWaBndUpdate(ByVal oMyDalUpdate As valdeNia.DAL, ByVal sWaBnd_DatabaseName As String, ByVal sWaBnd_Descr As String, ByVal sWaBnd_ValDt As String, ByVal nBndNo_NextBatchNumber As Double) As String
        ' Starts empty so the Catch block can tell whether any statement was built before the
        ' failure.
        Dim sSQL As String = ""
        Dim nCreditAmt As Double
        Dim nDebitAmt As Double
        Dim lCounter As Integer
        Dim sTmp As String

        Try

            sSQL = ""

            ' First sum up to new WaBnd.Sm
            sSQL = "SELECT SUM(Am) AS CreditAmount FROM " & sWaBnd_DatabaseName & ".dbo.WaVo " & _
                "WHERE BndNo = " & Trim(Str(nBndNo_NextBatchNumber)) & " AND CrAcNo <> 0"

            oMyDalUpdate.SQL = sSQL

            ' A failed execute raises message 45002 with the DAL error. A SUM over zero matching
            ' lines returns NULL, which is read as an empty string, so nCreditAmt becomes 0.
            If oMyDalUpdate.Reader_Execute() Then

                lCounter = 0
                If oMyDalUpdate.Reader_HasRows Then
                    ' The aggregate query returns a single row, so the loop assigns nCreditAmt
                    ' once. lCounter only feeds the 35209 message.
                    Do While oMyDalUpdate.Reader_ReadRecord
                        lCounter = lCounter + 1
                        ' Reads every postings line for this batchnumber
                        sTmp = oMyDalUpdate.Reader_GetString("CreditAmount")
                        If EmptyString(sTmp) Then
                            nCreditAmt = 0
                        Else
                            nCreditAmt = CDbl(sTmp)
                        End If
                    Loop
                Else
                    Throw New Exception("Visma_CreateWaBndUpdate" & vbCrLf & "35209: " & LRS(35209, sSQL, lCounter.ToString))
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDalUpdate.ErrorMessage)
            End If

            'Close reader
            oMyDalUpdate.Reader_Close()

            ' Then sum up to new WaBnd.Sm
            sSQL = "SELECT SUM(Am) AS DebitAmount FROM " & sWaBnd_DatabaseName & ".dbo.WaVo " & _
                "WHERE BndNo = " & Trim(Str(nBndNo_NextBatchNumber)) & " AND DbAcNo <> 0"

            ' Same pattern for the debit side. A WaVo line with both a credit and a debit account
            ' counts in both sums.
            oMyDalUpdate.SQL = sSQL

            If oMyDalUpdate.Reader_Execute() Then

                lCounter = 0
                If oMyDalUpdate.Reader_HasRows Then
                    Do While oMyDalUpdate.Reader_ReadRecord
                        lCounter = lCounter + 1
                        ' Reads every postings line for this batchnumber
                        sTmp = oMyDalUpdate.Reader_GetString("DebitAmount")
                        If EmptyString(sTmp) Then
                            nDebitAmt = 0
                        Else
                            nDebitAmt = CDbl(sTmp)
                        End If
                    Loop
                Else
                    Throw New Exception("Visma_CreateWaBndUpdate" & vbCrLf & "35209: " & LRS(35209, sSQL, lCounter.ToString))
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDalUpdate.ErrorMessage)
            End If

            'Close reader
            oMyDalUpdate.Reader_Close()

            'Update the status signs that the file is finished
            sSQL = "UPDATE " & sWaBnd_DatabaseName & ".dbo.WaBnd SET Susp = 0, Descr = '" & Replace(sWaBnd_Descr, "'", "''") & _
                "', SmDb = " & ConvertFromAmountToString(nDebitAmt * 100) & ", SmCr = " & ConvertFromAmountToString(nCreditAmt * 100) & _
                ", CtrlSm = " & ConvertFromAmountToString(Math.Round(nDebitAmt - nCreditAmt, 2) * 100) & _
                ", ValDt = " & sWaBnd_ValDt & ", LckSt = 0, ChPrc = 0" & _
                " WHERE BndNo = " & Trim(Str(nBndNo_NextBatchNumber))

            ' Descr has single quotes doubled so it can sit inside the literal. CtrlSm is the
            ' debit minus credit, rounded to two decimals before scaling, so it is 0 when the
            ' batch balances.
            Visma_CreateWaBndUpdate = sSQL

        Catch ex As Exception

            ' Every failure, including the 35209 and 45002 exceptions above, is rewrapped with the
            ' function name and, when one was built, the last SQL text.
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_CreateWaBndUpdate" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_CreateWaBndUpdate" & vbCrLf & ex.Message)
            End If


        End Try

    End Function
    ''' <summary>
    ''' Returns True when at least one payment was rebuilt from BPmtLn rows, either by its own
    ''' reference or through the file-header route. On a True result the payments carry invoices
    ''' marked MATCH_Final and MATCH_Original, whose REF_Own points at the database line numbers.
    ''' oBabelFile is ByRef, and its Batches collection may be replaced entirely.
    ''' </summary>
    Private Function Visma_FindPaymentLinesFromISOReference(ByRef oBabelFile As valdeNia.BabelFile, ByVal sBBDatabase As String, ByVal oMyDal As valdeNia.DAL) As Boolean
        Dim sSQL As String = ""
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim bOK As Boolean
        Dim bVismaBatch As Boolean = False
        ' Set once anything matched, and never cleared. It decides both the return value and
        ' whether the file-header route is tried.
        Dim bVismaFormat As Boolean = False
        Dim sISOReference As String = ""
        Dim sOurRef As String = ""
        Dim sNtfTxt As String = ""
        Dim sSupplier As String = ""
        Dim sCompany As String = ""
        Dim sDatabaseName As String = ""
        Dim nAmount As Double = 0
        Dim lTotal As Integer = 0
        Dim nPaymentAmount As Double
        Dim sTmp As String = ""
        Dim aMessageIDArray() As String
        Dim lLength As Integer = 0
        Dim i As Integer = 0
        Dim sISODateString As String

        Try

            ' bVismaBatch is cleared per batch and bOK per payment. After the inner loop, bOK
            ' holds the result for the last payment of the batch only.
            For Each oBatch In oBabelFile.Batches
                bVismaBatch = False
                For Each oPayment In oBatch.Payments
                    bOK = False
                    ' First, test on general Background information from BB
                    If oPayment.REF_Own.Length = 35 Then
                        If oPayment.REF_Own.Substring(0, 10) = "VISMABABEL" Then
                            bOK = True
                        End If
                    End If
                    If bOK Then
                        bVismaFormat = True
                        ' In the remaining 25-character key, characters 14–21 are the company and
                        ' 22–24 the supplier, both with leading zeros removed. For example,
                        ' "00000042" gives "42" and "007" gives "7". The full key is the NtfTxt
                        ' value to look up.
                        sISOReference = oPayment.REF_Own.Replace("VISMABABEL", "")
                        sCompany = sISOReference.Substring(14, 8)
                        sCompany = RemoveLeadingCharacters(sCompany, "0")
                        sSupplier = sISOReference.Substring(22, 3)
                        ' 02.02.2016
                        sSupplier = RemoveLeadingCharacters(sSupplier, "0")

                        ' sDatabaseName may contain a fault databasename, in which case it will change the databasename to a good one
                        sDatabaseName = Visma_FindDatabaseName(sCompany)

                        ' Remove any old BabelProcess invoices;
                        oPayment.Invoices = Nothing
                        ' Any existing invoices are discarded, so after this the payment holds
                        ' only the lines found in the database.
                        oPayment.Invoices = New valdeNia.Invoices

                        nAmount = 0

                        'Find aktuell records from BPMTLN
                        sSQL = "SELECT CAm AS AmountCurrency, BPmtNo AS PmtLineNo, LnNo AS [LineNo] "
                        ' Exact match on NtfTxt in the database chosen for the company, with
                        ' quotes doubled in the key.
                        sSQL = sSQL & "FROM " & sDatabaseName & ".dbo.BPmtLn " & _
                            " WHERE NtfTxt = '" & Replace(sISOReference, "'", "''") & "'"

                        oMyDal.SQL = sSQL

                        If oMyDal.Reader_Execute() Then
                            If oMyDal.Reader_HasRows Then

                                'Add the returned postings to the collection

                                Do While oMyDal.Reader_ReadRecord

                                    ' Each BPmtLn row becomes one invoice. The currency amount is
                                    ' negated, so a CAm of -250.00 gives an invoice amount of 250.
                                    ' REF_Own becomes company;supplier;BPmtNo;LnNo.
                                    oInvoice = oPayment.Invoices.Add()
                                    oInvoice.ImportFormat = oPayment.ImportFormat
                                    sTmp = oMyDal.Reader_GetString("AmountCurrency")
                                    If Not EmptyString(sTmp) Then
                                        oInvoice.MON_InvoiceAmount = ConvertToAmountNet(oMyDal.Reader_GetString("AmountCurrency"), "", ".,") * -1
                                    End If
                                    ' Summed across all rows so the total can be checked against
                                    ' the payment amount below. A row with an empty amount adds
                                    ' whatever the new invoice holds.
                                    nAmount = nAmount + oInvoice.MON_InvoiceAmount
                                    oInvoice.StatusCode = oPayment.StatusCode
                                    sNtfTxt = oMyDal.Reader_GetString("PmtLineNo")
                                    sOurRef = oMyDal.Reader_GetString("LineNo")
                                    oInvoice.REF_Own = sCompany & ";" & sSupplier & ";" & sNtfTxt & ";" & sOurRef
                                    oInvoice.MATCH_Final = True
                                    oInvoice.MATCH_Original = True
                                Loop
                            Else
                                ' 12.01.2017
                                ' This was supposed to be a Visma-reference, but never matched
                                Throw New Exception("Visma_FindPaymentLinesFromISOReference" & vbCrLf & LRS(35308, sISOReference) & vbCrLf & sSQL & vbCrLf & oMyDal.ErrorMessage)
                            End If
                        Else
                            ' 12.01.2017
                            ' This was supposed to be a Visma-reference, but never matched
                            Throw New Exception("Visma_FindPaymentLinesFromISOReference - Execute" & vbCrLf & LRS(35308, sISOReference) & vbCrLf & sSQL & vbCrLf & oMyDal.ErrorMessage)
                        End If

                        ' No amount on the payment, use the sum of the payment lines
                        If oPayment.MON_InvoiceAmount = 0 Then
                            ' A payment with no amount of its own takes the sum of its lines, so
                            ' the check below then always passes.
                            oPayment.MON_InvoiceAmount = nAmount
                        End If

                        ' Plain Double equality. A payment of 1000 with lines of 600 and 400
                        ' passes; with lines of 600 and 300 it raises message 35309 with both
                        ' amounts.
                        If Not oPayment.MON_InvoiceAmount = nAmount Then
                            'Something must be wrong, at least two different currencies
                            Throw New Exception("Visma_FindPaymentLinesFromISOReference" & vbCrLf & LRS(35309, sISOReference, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), ConvertFromAmountToString(nAmount, ".", ",")) & vbCrLf & sSQL & vbCrLf & oMyDal.ErrorMessage)
                        End If

                    End If ' If bOK Then
                Next oPayment
                ' Because bOK reflects only the batch's last payment, a batch is marked when that
                ' payment matched. Otherwise the mark depends on whether the batch's own REF_Own
                ' starts with "VISMABABEL". A REF_Own of 9 characters or fewer leaves the value
                ' cleared at the top of the loop.
                If Not bOK Then
                    ' Added 25.06.2021
                    If oBatch.REF_Own.Length > 9 Then
                        If oBatch.REF_Own.Substring(0, 10) = "VISMABABEL" Then
                            bVismaBatch = True
                        Else
                            bVismaBatch = False
                        End If
                    End If
                Else
                    bVismaBatch = True
                End If
            Next oBatch

            ' bVismaBatch is reset for every batch, so here it reflects only the last batch in the
            ' file. The header-based rebuild below runs only when no payment in the file was
            ' matched by its own reference and the last batch was not marked in its own REF_Own.
            If Not bVismaBatch And Not bVismaFormat Then
                ' File-header route: a File_id such as "VISMABABEL" plus a key. The key after the
                ' prefix is matched against the first lLength characters of NtfTxt, so every line
                ' whose reference starts with it is picked up.
                If oBabelFile.File_id.Length > 9 Then
                    ' with a pure referance in the header (CTRLSUM in header!!), and the batches point to independent invoice payments.
                    If oBabelFile.File_id.Substring(0, 10) = "VISMABABEL" Then
                        sNtfTxt = oBabelFile.File_id.Substring(10)
                        lLength = sNtfTxt.Length 'Used to match NtfTxt from BPMTLN

                        'Find ISBnktrans for the file
                        sSQL = "SELECT FrmNo FROM " & sBBDatabase & ".dbo.bbISO20022MsgId WHERE MsgId = '" & Replace(oBabelFile.File_id, "'", "''") & "'"
                        oMyDal.SQL = sSQL
                        If oMyDal.Reader_Execute Then
                            If oMyDal.Reader_HasRows Then
                                ' Starts at -1 so the first row lands at index 0. Three rows leave
                                ' lTotal at 2, and the For loop below runs 0 to 2.
                                lTotal = -1
                                Do While oMyDal.Reader_ReadRecord
                                    lTotal = lTotal + 1
                                    ReDim Preserve aMessageIDArray(lTotal)
                                    aMessageIDArray(lTotal) = oMyDal.Reader_GetString("FrmNo")
                                Loop
                            Else
                                'No records to update
                                Throw New System.Exception("PelnoVik can't find the message-ID, " & oBabelFile.File_id & " in the table bbISO20022MsgId.")
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                        End If

                        ' Since each batch may belong to a different company (1 company per customer/supplier),
                        ' we have to loop each company and do the matching for each company
                        ' We run one SQL against Visma per company.
                        oBabelFile.Batches = Nothing
                        ' All imported batches are dropped. Only databases that return rows get a
                        ' new batch, so the result may hold fewer batches than lTotal + 1.
                        oBabelFile.Batches = New valdeNia.Batches
                        If Not EmptyString(oBabelFile.DATE_Production) Then
                            ' Every rebuilt payment uses the file's production date, or today's
                            ' date when the file has none.
                            sISODateString = oBabelFile.DATE_Production
                        Else
                            sISODateString = DateToString(Date.Today)
                        End If
                        For i = 0 To lTotal
                            sDatabaseName = aMessageIDArray(i)

                            ' The receiver name comes from the remit-to supplier, then the
                            ' supplier, then the customer. The receiver account comes from a
                            ' cascade of PGiro/BGiro fields gated by EFTProc, SupPref and CustPref
                            ' bit tests, in the order written, with '' when none apply. Our
                            ' account comes from the bank partner, then the payment line, then the
                            ' firm data.
                            sSQL = "SELECT CASE WHEN s.RmtSup > 0 THEN sr.Nm WHEN pl.SupNo > 0 THEN s.Nm ELSE c.Nm END AS ReceiptNm, " & _
                            "CASE WHEN (s.RmtSup > 0 and sr.PGiro>'' and b.EFTProc & 256 = 256) or (s.RmtSup > 0 and sr.PGiro>'' and sr.SupPref & 2048 = 2048) THEN sr.PGiro " & _
                            "WHEN (b.EFTProc & 256 = 256 and s.PGiro>'') or (s.SupPref & 2048 = 2048 and s.PGiro>'') THEN s.PGiro " & _
                            "WHEN pl.BankG > '' THEN pl.BankG " & _
                            "WHEN s.RmtSup > 0 and sr.BGiro > '' THEN sr.BGiro WHEN pl.SupNo > 0 and s.BGiro > '' THEN s.BGiro WHEN pl.SupNo > 0 and s.BGiro = '' THEN s.PGiro " & _
                            "WHEN (b.EFTProc & 256 = 256 and c.PGiro>'') or (c.CustPref & 268435456 = 268435456 and c.PGiro>'') THEN c.PGiro " & _
                            "WHEN pl.CustNo > 0 and c.BGiro>'' THEN c.BGiro WHEN pl.CustNo > 0 and c.BGiro='' THEN c.PGiro ELSE '' END AS ReceiptAcc, " & _
                            "CASE WHEN (b.Cur > 0) THEN b.Cur WHEN (pl.PmtAc > '') THEN pl.CurNo ELSE f.Cur END AS OurAccISONo, m.ISO AS InvoISO, " & _
                            "pl.CAm AS AmountCurrency, " & _
                            "CASE WHEN b.BankG > '' THEN b.BankG WHEN pl.PmtAc > '' THEN pl.PmtAc WHEN f.BGiro > '' THEN f.BGiro ELSE f.PGiro END AS OurPmtAcc, " & _
                            "pl.NtfTxt AS NtfTxt, b.BPartNo AS BPartNo, " & _
                            "pl.BPmtNo AS PmtLineNo, pl.LnNo AS [LineNo] "

                            sSQL = sSQL & "FROM " & sDatabaseName & ".dbo.BPmtLn pl left outer join " & sDatabaseName & ".dbo.BPmt p on p.BPmtNo = pl.BPmtNo "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.BPart b on b.BPartNo = p.BPartNo "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.Cur m on m.CurNo = pl.CurNo "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.Cur mp on mp.CurNo = pl.PmtCur "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.FrmData f on f.PK = 1 "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.Cur fm on fm.CurNo = f.Cur "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.Cur mb on mb.CurNo = b.Cur "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.SupV s on s.SupNo = pl.SupNo "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.SupV sr on sr.SupNo = s.RmtSup "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.CustV c on c.CustNo = pl.CustNo "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.Ctry sl on sl.CtryNo = s.Ctry "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.Ctry cl on  cl.CtryNo = c.Ctry "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.OpSupTr so on so.JNo = pl.JNo and so.EntNo = pl.EntNo "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.Ctry fl on  fl.CtryNo = f.Ctry "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.OpCustTr co on co.JNo = pl.JNo and co.EntNo = pl.EntNo "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.Ctry srl on srl.CtryNo = sr.Ctry "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.BankCon sbs on sbs.BCNo = s.BankCon "
                            sSQL = sSQL & "left outer join " & sDatabaseName & ".dbo.BankCon srb on srb.BCNo = sr.BankCon "

                            ' 08.10.2019 - changed from 32 to 128
                            sSQL = sSQL & "WHERE(b.BankSys = 90 Or f.CIDProc & 128 = 128) " & _
                                    "AND Left(pl.NtfTxt, " & lLength.ToString & ") = '" & Replace(sNtfTxt, "'", "''") & "'"
                            ' Sorting by NtfTxt keeps lines with the same reference adjacent. The
                            ' grouping loop below depends on this, because it only compares each
                            ' row with the previous one.
                            sSQL = sSQL & " ORDER BY pl.NtfTxt ASC" ' Changed 04.03.2019 - was p.BPmtNo


                            oMyDal.SQL = sSQL

                            If oMyDal.Reader_Execute() Then
                                If oMyDal.Reader_HasRows Then
                                    ' Cleared per database, so the first row of each database
                                    ' normally opens a new payment.
                                    sISOReference = ""

                                    oBatch = oBabelFile.Batches.Add
                                    oBatch.ImportFormat = oBabelFile.ImportFormat
                                    oBatch.StatusCode = oBabelFile.StatusCode
                                    nAmount = 0

                                    'Add the returned postings to the collection
                                    Do While oMyDal.Reader_ReadRecord
                                        ' Remove rows from a payment which is really one payment, i.e.
                                        ' PelnoVik payment with many invoices for instance
                                        If sISOReference = oMyDal.Reader_GetString("NtfTxt") Then
                                            ' do nothing - KI-delinger skal alltid på eget bilagsnr
                                        Else
                                            ' A new payment starts whenever NtfTxt differs from
                                            ' the previous row. Rows with NtfTxt A, A, B give
                                            ' payment A with two invoices and payment B with one.
                                            bVismaFormat = True
                                            oPayment = oBatch.Payments.Add()
                                            nPaymentAmount = 0
                                            oPayment.ImportFormat = oBatch.ImportFormat
                                            oPayment.StatusCode = oBatch.StatusCode
                                            oPayment.E_Name = StripSpecialChars(oMyDal.Reader_GetString("ReceiptNm"))
                                            ' Spaces are removed from our account. Spaces and dots
                                            ' are removed from the receiver account, which is left
                                            ' unset when the query returns it empty.
                                            oPayment.I_Account = StripSpecialChars(oMyDal.Reader_GetString("OurPmtAcc").Replace(" ", ""))
                                            oPayment.DATE_Payment = sISODateString
                                            sTmp = oMyDal.Reader_GetString("ReceiptAcc")
                                            If Not EmptyString(sTmp) Then
                                                oPayment.E_Account = StripSpecialChars(oMyDal.Reader_GetString("ReceiptAcc").Replace(" ", ""))
                                                oPayment.E_Account = StripSpecialChars(oPayment.E_Account.Replace(".", ""))
                                            End If
                                            oPayment.MON_InvoiceCurrency = StripSpecialChars(oMyDal.Reader_GetString("InvoISO"))
                                            ' Val reads the leading number after the first
                                            ' character of the database name, so "F0042" gives
                                            ' "42". The payment reference is
                                            ' database;BPartNo;BPmtNo of the first row in the
                                            ' group.
                                            oPayment.REF_Own = Val(sDatabaseName.Substring(1)).ToString & ";" & oMyDal.Reader_GetString("BPartNo") & ";" & oMyDal.Reader_GetString("PmtLineNo")
                                            sISOReference = oMyDal.Reader_GetString("NtfTxt")

                                        End If

                                        ' Runs for every row, including the one that opened the
                                        ' payment, so each database line maps to exactly one
                                        ' invoice. Amounts are negated as in the first route.
                                        oInvoice = oPayment.Invoices.Add()
                                        oInvoice.ImportFormat = oPayment.ImportFormat
                                        oInvoice.StatusCode = oPayment.StatusCode
                                        sTmp = oMyDal.Reader_GetString("AmountCurrency")
                                        If Not EmptyString(sTmp) Then
                                            oInvoice.MON_InvoiceAmount = ConvertToAmountNet(oMyDal.Reader_GetString("AmountCurrency"), "", ".,") * -1
                                        End If
                                        nPaymentAmount = nPaymentAmount + oInvoice.MON_InvoiceAmount
                                        nAmount = nAmount + oInvoice.MON_InvoiceAmount

                                        ' Same key as the payment plus LnNo, so each invoice
                                        ' identifies its own database line.
                                        oInvoice.REF_Own = Val(sDatabaseName.Substring(1)).ToString & ";" & _
                                            oMyDal.Reader_GetString("BPartNo") & ";" & oMyDal.Reader_GetString("PmtLineNo") & ";" & _
                                            oMyDal.Reader_GetString("LineNo")
                                        oInvoice.MATCH_Final = True
                                        oInvoice.MATCH_Original = True

                                        ' Rewritten after every row, so after the last row of a
                                        ' group the payment holds the group total. The transferred
                                        ' amount is kept equal to it.
                                        oPayment.MON_InvoiceAmount = nPaymentAmount
                                        oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount

                                    Loop
                                    ' Batch totals are the sum of all rows from this database,
                                    ' across all its payments.
                                    oBatch.MON_InvoiceAmount = nAmount
                                    oBatch.MON_TransferredAmount = oBatch.MON_InvoiceAmount

                                End If
                            End If
                        Next i

                    End If
                End If
            End If

            ' False means neither route matched anything, and the file is left as it came in.
            If bVismaFormat Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

            ' Wraps the error as in Visma_CreateWaBndUpdate, so exceptions thrown above arrive
            ' with the name repeated and the SQL appended.
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_FindPaymentLinesFromISOReference" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_FindPaymentLinesFromISOReference" & vbCrLf & ex.Message)
            End If

        End Try

    End Function

    ''' <summary>
    ''' aFilesArray is two-dimensional: entry (1, i) of each column i is attached as a file path. It
    ''' opens its own DAL connection to the BB database and sends one mail per Company row returned
    ''' for Company_ID 1. sMsg and sCallstack go into the body.
    ''' </summary>
    Public Sub SendSupportMail(Optional ByVal aFilesArray(,) As String = Nothing, Optional ByVal sMsg As String = "", Optional ByVal sCallstack As String = "")
        Dim oMail As valdeNia.vbMail
        Dim sVersion As String
        Dim sBody As String
        Dim sError As String
        Dim i As Integer
        Dim iButtonPressed As Integer
        Dim pidSupportMail As frmSupportMail_New
        Dim oMyDal2 As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim sNumberOfApps As String = ""

        Try

            sNumberOfApps = "1"

            oMyDal2 = New valdeNia.DAL
            oMyDal2.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            ' A connection failure is thrown here and comes out of the Catch below as error 15011.
            If Not oMyDal2.ConnectToDB() Then
                Throw New System.Exception(oMyDal2.ErrorMessage)
            End If

            'Set a default account and the total settings for the client
            sSQL = "SELECT * FROM Company "
            sSQL = sSQL & "WHERE Company_ID = " & sNumberOfApps ' Currently we have only 1 database in SQL-version

            oMyDal2.SQL = sSQL

            If oMyDal2.Reader_Execute() Then
                Do While oMyDal2.Reader_ReadRecord

                    ' If not SQL make a copy of the database
                    If Not BB_UseSQLServer() Then
                        ' For a file-based database, a fresh "_copy" of the file is made for each
                        ' Company row. Any previous copy is deleted first. The copy, not the live
                        ' file, is attached later.
                        If Len(Dir$(BB_DatabasePath(, True) & "_copy")) > 0 Then 'Finn ut om filen eksisterer
                            VB.Kill(BB_DatabasePath(, True) & "_copy") 'I s fall, slett den
                        End If

                        Call FileCopy(BB_DatabasePath(, True), BB_DatabasePath(, True) & "_copy")
                    End If

                    'Send as email to support
                    oMail = New valdeNia.vbMail

                    ' EmailSMTP is read as a string and converted to Boolean implicitly under
                    ' Option Strict Off. The same flag is tested again before setting the SMTP
                    ' host.
                    If oMyDal2.Reader_GetString("EmailSMTP") Then
                        oMail.EMail_SMTP = True
                        ' _________
                        ' first, if SMTP=true, we use a new form in order to collect Name/Phone/Comments from user
                        pidSupportMail = New frmSupportMail_New
                        pidSupportMail.lblComments.Text = LRS(61001) ' comments/description 
                        pidSupportMail.lblName.Text = LRS(61002)
                        pidSupportMail.lblPhone.Text = LRS(61003)
                        ' The dialog is modal. Its DialogResult is stored and compared with 1 (OK)
                        ' later, so cancelling builds the body but sends nothing.
                        pidSupportMail.ShowDialog()
                        iButtonPressed = pidSupportMail.DialogResult
                        sBody = pidSupportMail.txtComments.Text + vbCrLf
                        sBody = sBody & oMyDal2.Reader_GetString("Name") & vbCrLf
                        sBody = sBody & vbCrLf & vbCrLf & LRS(61002) & " " & pidSupportMail.txtName.Text
                        sBody = sBody & vbCrLf & LRS(61003) & " " & pidSupportMail.txtPhone.Text & vbCrLf & vbCrLf
                        pidSupportMail.Dispose()

                        sBody = sBody & sMsg & vbCrLf
                    Else
                        oMail.EMail_SMTP = False
                        ' This path shows no dialog and forces the send. The body holds only the
                        ' comment, name and phone labels, with no values from the user.
                        iButtonPressed = 1

                        ' _________
                        ' Do externam eMail in different way
                        sBody = LRS(61001) & vbCr
                        sBody = sBody & vbCrLf & vbCrLf & vbCrLf & vbCrLf
                        sBody = sBody & oMyDal2.Reader_GetString("Name") & vbCrLf
                        sBody = sBody & LRS(61002) & vbCrLf
                        sBody = sBody & LRS(61003) & vbCrLf & vbCrLf

                        sBody = sBody & sMsg & vbCrLf
                    End If

                    sBody = sBody & vbCrLf & vbCrLf
                    sBody = sBody & "_____________________________________________________________________" & vbCrLf
                    sBody = sBody & "Systeminfo:" & vbCrLf

                    sBody = sBody & "Programfolder: " & System.Windows.Forms.Application.StartupPath & vbCrLf
                    'Get the ProductVersion
                    sBody = sBody & "Programversion: " & System.Windows.Forms.Application.ProductVersion & vbCrLf
                    'Get the Database
                    sBody = sBody & "Database: " & BB_DatabasePath(, True) & vbCrLf
                    'Get the License
                    sBody = sBody & "License: " & BB_LicensePath() & vbCrLf & vbCrLf

                    'Get the OSFullName
                    sBody = sBody & "Windows version: " & My.Computer.Info.OSFullName & vbCrLf
                    'Get the OSVersion
                    sBody = sBody & "Windows version number: " & My.Computer.Info.OSVersion & vbCrLf
                    'Get the OSPlatform
                    sBody = sBody & "Windows platform ID " & My.Computer.Info.OSPlatform & vbCrLf & vbCrLf

                    ' The call stack is appended only when it is non-empty and not just the bare
                    ' word "Callstack".
                    If Not EmptyString(sCallstack) And sCallstack.Trim <> "Callstack" Then
                        sBody = sBody & "Callstack:" & vbCrLf
                        sBody = sBody & sCallstack
                    End If

                    If iButtonPressed = 1 Then

                        ' An SMTP host is set only when the flag is on and the host field is
                        ' non-blank. Otherwise the mail object keeps the EMail_SMTP value chosen
                        ' above.
                        If oMyDal2.Reader_GetString("EmailSMTP") And Len(Trim(oMyDal2.Reader_GetString("eMailSMTPHost"))) > 0 Then
                            oMail.EMail_SMTP = True
                            oMail.eMailSMTPHost = oMyDal2.Reader_GetString("eMailSMTPHost")
                        End If

                        oMail.eMailSender = oMyDal2.Reader_GetString("eMailSender")
                        oMail.eMailSenderDisplayName = oMyDal2.Reader_GetString("eMailDisplayName")
                        ' When the company has no support address configured, a fixed built-in
                        ' receiver is used.
                        If Len(oMyDal2.Reader_GetString("EMailSupport")) > 0 Then
                            oMail.AddReceivers(Trim(oMyDal2.Reader_GetString("EMailSupport")), oMyDal2.Reader_GetString("eMailAutoDisplayName"))
                        Else
                            oMail.AddReceivers("support@zenlafen.net", oMyDal2.Reader_GetString("eMailAutoDisplayName"))
                        End If
                        If Len(oMyDal2.Reader_GetString("EMailCCSupport")) > 0 Then
                            oMail.AddCCReceivers(oMyDal2.Reader_GetString("EMailCCSupport"), oMyDal2.Reader_GetString("eMailAutoDisplayName"))
                        End If
                        oMail.eMailReplyTo = oMyDal2.Reader_GetString("eMailReplyAdress")
                        sVersion = System.Windows.Forms.Application.ProductVersion
                        oMail.Subject = "Support PelnoVik " & sVersion
                        ' Add database-file
                        If Not BB_UseSQLServer() Then
                            oMail.AddAttachment(BB_DatabasePath(, True) & "_copy")
                        End If

                        ' 09.02.2011
                        oMail.AddAttachment(BB_LicensePath)
                        ' Only row 1 of each column is attached. Other rows of the array are
                        ' ignored.
                        If Not Array_IsEmpty(aFilesArray) Then
                            For i = 0 To UBound(aFilesArray, 2)
                                oMail.AddAttachment(aFilesArray(1, i))
                            Next i
                        End If
                        oMail.Body = sBody

                        oMail.Send()

                        ' A confirmation is shown only on success. A failed send shows no message
                        ' here.
                        If oMail.Success Then
                            MsgBox(LRS(62026), MsgBoxStyle.Information)
                            ' Your message has been sent to PelnoVik´s support department.
                        End If

                        oMail = Nothing
                    End If 'ButtonPressed = 1
                Loop

            End If

        Catch ex As Exception

            ' Any error is converted into a classic Err.Raise with number 15011, keeping only the
            ' description text.
            oMail = Nothing
            sError = Err.Description
            Err.Raise(15011, , sError)
        End Try

    End Sub

End Module

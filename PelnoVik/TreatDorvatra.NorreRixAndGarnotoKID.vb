' Rewrites the KIDs (Unique_Id) of invoices on incoming payments by looking them up in the ERP
' database. Each function opens its own DAL connection for company 1 and profile 1 and runs query
' text taken from GetERPDBInfo settings, with placeholders such as BB_InvoiceIdentifier replaced
' by values whose single quotes are doubled. The NorreRix function works on one payment that has a
' single invoice. It reads the client and invoice number from the KID and finds the ledger item's
' date and customer. It then fetches every open item for that client, customer and date and, when
' they add up to the paid amount, replaces the one invoice with one invoice per item. The two
' GARNOTO functions walk every file, batch and OCR payment and replace each invoice's KID with an
' ID returned by the database. The newer one first checks whether the KID already has the target
' form and builds a new KID only from a single hit.
Option Strict Off
Option Explicit On

Imports valdeNia
Partial Module TreatDorvatra

    ' XNET 05.02.2013
    ' XNET 01.04.2013
    '   Ny funksjon om KID og innbetalinger inne på kontoer i regnskapet:
    ''' <summary>
    ''' Splits a payment that has exactly one invoice into one invoice per open ledger item with the
    ''' same client, customer and document date, but only when the sums agree. Returns True only
    ''' when the split passes the final sum check. Every other early exit leaves the payment
    ''' unchanged and returns False.
    ''' </summary>
    Private Function SplitKIDperInvoiceForNorreRix(ByRef sUnique_Id As String, ByRef oPayment As valdeNia.Payment) As Boolean
        Dim oDB As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim lNoOfRecords As Integer = 0
        Dim oInvoice2 As valdeNia.Invoice
        Dim aAccountArray(,,) As String
        Dim I As Integer
        Dim iCompanyNo As Integer
        Dim nTotalInvoiceAmount As Double
        Dim bx As Boolean
        Dim sNewUniqueID As String
        Dim sDocumentDate As String = ""
        Dim sCustomerNo As String = ""
        Dim sAllSQLClientNo As String = ""
        Dim sInvoiceSQL As String = ""
        Dim sInvoiceNo As String = ""
        Dim nTotalAmount As Double
        Dim sClientNo As String = ""
        Dim sLog As String = ""
        Dim bBadNews As Boolean
        ' Despite its name, True means the split may go ahead. It is set only when a dated ledger
        ' item with a customer number is found, and every failed check below clears it again.
        Dim bDontSplit As Boolean = False
        ' Rounding gap between the paid amount and the summed ledger amounts. It is accepted only
        ' when smaller than 100 and is later added to one of the new invoices.
        Dim nUnOKPostingDifferences As Double = 0
        Dim sCustomerSQL As String
        Dim sINVOICEAmount As String

        ' Vi gjør følgende:
        ' - Identifiser klient. Finn alle utestående faktura denne dagen for denne klienten
        ' - finn utestående innbetaling på kunde denne dagen for denne klienten
        ' - Er det bare EN faktura på klient/kunde denne dagen?
        ' - Da legger vi til beløpet på den ene og de andre fakturaene samme dag
        ' Må ta hensyn til øreavvik
        '------------------------

        ' Check if we can find the correct Client and Invoice to Customer
        '-----------------------------------------------------------------

        ' 230118 VB 20238
        sClientNo = Mid(sUnique_Id, 2, 4)
        sLog = "KID: " & sUnique_Id

        ' The result stays False on every path except a successful final sum check, including when
        ' the payment is left untouched.
        SplitKIDperInvoiceForNorreRix = False

        ' Only a payment with exactly one invoice is handled. With zero or several invoices
        ' nothing is queried, oDB stays Nothing and the close at the end is skipped.
        If oPayment.Invoices.Count = 1 Then
            iCompanyNo = 1
            ' Hent vbBabel.DB-informasjon
            aAccountArray = bb_utils.GetERPDBInfo(iCompanyNo, 5, -1)

            ' A failed connection throws, so the function ends without a result and the payment is
            ' unchanged.
            oDB = New valdeNia.DAL
            oDB.TypeOfDB = DAL.DatabaseType.ERPDB
            oDB.Company_ID = iCompanyNo
            oDB.DBProfile_ID = 1
            If Not oDB.ConnectToDB() Then
                Throw New System.Exception(oDB.ErrorMessage)
            End If

            ' SQL to find invoiceNo;
            sSQL = ""
            sAllSQLClientNo = ""

            ' Default query for the ledger item behind the KID. The client number is left-padded
            ' to seven characters by RIGHT('0000000' + x, 7), so "0123" is compared as "0000123".
            ' Balances are multiplied by 100, so every amount below is in hundredths.
            sSQL = "SELECT LI.DocumentDate AS BBRET_DocumentDate, AD.ClientNumber AS BBRET_ClientNo, AD.DebtorNumber AS BBRET_CustomerNo, LI.DocumentNumber AS BBRET_InvoiceNo, LI.BalanceDAC*100 as BBRET_Amount, LI.ActualBalanceDAC*100 as ActualRestAmount, LI.CurrencyCode as BBRET_Currency, LI.DueDate AS FFDato FROM LedgerItems LI inner join AgreementDetails_DEB AD ON AD.AgreementID = LI.DebtorAgreementID WHERE LI.Openitem = 1 AND LI.DocumentNumber = 'BB_InvoiceIdentifier' AND AD.ClientNumber = RIGHT('0000000' + '" & Replace(sClientNo, "'", "''") & "',7) ORDER BY AD.ClientNumber ASC, LI.DueDate ASC"
            ' Default query for all open items of one customer on one document date. BB_CustomerNo
            ' and BB_DocumentDate are filled in later, and the date is given as yyyymmdd text for
            ' CONVERT(datetime, ...).
            sAllSQLClientNo = "SELECT AD.ClientNumber AS BBRET_ClientNo, AD.DebtorNumber AS BBRET_CustomerNo, LI.DocumentNumber AS BBRET_InvoiceNo, LI.BalanceDAC*100 as BBRET_Amount, LI.ActualBalanceDAC*100 as ActualRestAmount, LI.CurrencyCode as BBRET_Currency FROM LedgerItems LI inner join AgreementDetails_DEB AD ON AD.AgreementID = LI.DebtorAgreementID WHERE LI.Openitem = 1 AND AD.DebtorNumber = 'BB_CustomerNo' AND AD.ClientNumber = RIGHT('0000000' + '" & Replace(sClientNo, "'", "''") & "',7) AND LI.DocumentDate = CONVERT(datetime, 'BB_DocumentDate')"

            nTotalAmount = 0
            nTotalInvoiceAmount = 0
            ' Configured queries override the defaults: column 4 holds the label and column 0 the
            ' SQL text. If a label occurs more than once, the last matching row wins.
            For I = 0 To UBound(aAccountArray, 3)

                If UCase((aAccountArray(0, 4, I))) = "SAMLEFAKTURA1 9999" Then
                    sSQL = aAccountArray(0, 0, I)
                End If
                If UCase((aAccountArray(0, 4, I))) = "SAMLEFAKTURA2 9999" Then
                    sAllSQLClientNo = aAccountArray(0, 0, I)
                End If

            Next
            ' The defaults are non-empty, so this test fails only when configuration replaces a
            ' query with blank text.
            If Not EmptyString(sSQL) And Not EmptyString(sAllSQLClientNo) Then
                ' InStr returns a position, and any non-zero position counts as True. The customer
                ' query must return BBRET_Amount, because the split sums that column.
                If InStr(1, sAllSQLClientNo, "BBRET_Amount", CompareMethod.Text) Then
                    ' Changed submitted variables 11.04.2019 (BC)
                    sInvoiceSQL = Replace(sSQL, "BB_InvoiceIdentifier", Replace(RemoveLeadingCharacters(Mid(sUnique_Id, 7, 7), "0"), "'", "''"), 1, -1, CompareMethod.Text)
                    ' The default invoice query already has the client number built in, so this
                    ' replacement only affects configured text that uses BB_ClientNo.
                    sInvoiceSQL = Replace$(sInvoiceSQL, "BB_ClientNo", Replace(sClientNo, "'", "''"), , , CompareMethod.Text)
                    sLog = sLog & " - " & RemoveLeadingCharacters(Mid(sUnique_Id, 7, 7), "0")

                    ' The invoice number is characters 7 to 13 of the KID with leading zeros
                    ' stripped, so a KID holding "0004567" there looks up document number "4567".
                    oDB.SQL = sInvoiceSQL

                    lNoOfRecords = 0
                    bDontSplit = False
                    ' A failed execution throws with the LRSCommon 45002 text followed by the DAL
                    ' error message.
                    If oDB.Reader_Execute(-1) Then
                        Do While oDB.Reader_ReadRecord()
                            lNoOfRecords = lNoOfRecords + 1
                            ' Date and customer are read only when the query text names both
                            ' columns. A configured query without them leaves bDontSplit False and
                            ' the payment unchanged.
                            If InStr(1, sInvoiceSQL, "BBRET_DocumentDate", CompareMethod.Text) > 0 Then
                                If InStr(1, sInvoiceSQL, "BBRET_CustomerNo", CompareMethod.Text) > 0 Then
                                    ' We have  found invoice for 'delkunde' ;
                                    ' now we know: Date and partial CustomerNo
                                    ' -------------------------------------
                                    ' Find the invoices with correct date
                                    ' ------------------------------------
                                    sDocumentDate = oDB.Reader_GetString("BBRET_DocumentDate", True)
                                    If oDB.Reader_GetString("BBRET_CustomerNo", True) <> "" Then
                                        If sDocumentDate <> "" Then
                                            ' InvoiceNo is in the SQL:
                                            If InStr(1, sAllSQLClientNo, "BBRET_InvoiceNo", CompareMethod.Text) > 0 Then
                                                ' Only dates in dd.mm.yyyy form are accepted, and
                                                ' they are turned into yyyymmdd for the customer
                                                ' query. Any other format leaves bDontSplit False.
                                                If Mid(sDocumentDate, 3, 1) = "." And Mid(sDocumentDate, 6, 1) = "." And Len(sDocumentDate) = 10 Then
                                                    sDocumentDate = Mid(sDocumentDate, 7, 4) & Mid(sDocumentDate, 4, 2) & Mid(sDocumentDate, 1, 2)
                                                    sLog = sLog & " - Funnet en faktura med dato " & sDocumentDate & vbCrLf
                                                    sCustomerNo = oDB.Reader_GetString("BBRET_CustomerNo", True)
                                                    ' The loop goes on reading, so date and customer
                                                    ' come from the last row. The record-count test
                                                    ' below cancels the split when there was more than
                                                    ' one row.
                                                    bDontSplit = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Loop
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
                    End If

                    ' Several open items with the same document number for this client make the
                    ' target ambiguous, so nothing is split.
                    If lNoOfRecords > 1 Then
                        bDontSplit = False
                        sLog = sLog & vbCrLf & "AVBRYTER PROSESS! Funnet " & lNoOfRecords.ToString & " poster."
                    End If

                    If bDontSplit Then
                        ' Find details within this payment.
                        ' Sum these postings, and compare to the sum from the DB
                        ' Sjekk også beløp pr faktura
                        '-------------------------------------
                        nTotalAmount = 0
                        bDontSplit = True
                        bBadNews = False
                        lNoOfRecords = 0
                        ' Each value is quote-doubled before it replaces its placeholder, so a
                        ' quote inside a customer number cannot end the SQL literal.
                        sCustomerSQL = Replace(sAllSQLClientNo, "BB_DocumentDate", Replace(sDocumentDate, "'", "''"), 1, -1, CompareMethod.Text)
                        sCustomerSQL = Replace(sCustomerSQL, "BB_ClientNo", Replace(sClientNo, "'", "''"), 1, -1, CompareMethod.Text)
                        sCustomerSQL = Replace(sCustomerSQL, "BB_CustomerNo", Replace(sCustomerNo, "'", "''"), 1, -1, CompareMethod.Text)

                        oDB.SQL = sCustomerSQL

                        If oDB.Reader_Execute(-1) Then
                            ' An empty result only adds to the log. lNoOfRecords stays 0, which
                            ' clears bDontSplit below.
                            If oDB.Reader_HasRows Then
                                Do While oDB.Reader_ReadRecord()
                                    lNoOfRecords = lNoOfRecords + 1
                                    sInvoiceNo = oDB.Reader_GetString("BBRET_InvoiceNo", True)
                                    sINVOICEAmount = oDB.Reader_GetString("BBRET_Amount", True)

                                    ' A row without an invoice number or an amount stops the sum
                                    ' and blocks the split. CDbl parses the amount text with the
                                    ' current culture.
                                    If sInvoiceNo <> "" Then
                                        If sINVOICEAmount <> "" Then
                                            nTotalAmount = nTotalAmount + CDbl(sINVOICEAmount)
                                        Else
                                            bDontSplit = False
                                            Exit Do
                                        End If
                                    Else
                                        bDontSplit = False
                                        Exit Do
                                    End If
                                Loop
                            Else
                                sLog = sLog & "AVBRYTER PROSESS! Funnet 0 fakturaer på denne dato."
                            End If
                        Else
                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
                        End If

                        ' With only one item on that date there is nothing to split, so the
                        ' payment keeps its single invoice.
                        If lNoOfRecords > 1 Then
                            sLog = sLog & "Funnet " & lNoOfRecords.ToString & " fakturaer."
                        Else
                            bDontSplit = False
                        End If

                        ' XNET 12.03.2013
                        ' This construct gives some problem og 0,00003 differences due to duble/float
                        ' Round off !
                        nUnOKPostingDifferences = 0
                        ' Double sums can differ by tiny fractions, so a difference under 100
                        ' hundredths is accepted. For example, a payment of 150000 against a sum
                        ' of 149997 records a difference of 3, and the total is set to 150000. A
                        ' difference of 100 or more stays unequal and blocks the split.
                        If Not IsEqualAmount(nTotalAmount, oPayment.MON_InvoiceAmount) Then
                            If Math.Abs(oPayment.MON_InvoiceAmount - nTotalAmount) < 100 Then
                                'First accept the difference
                                nUnOKPostingDifferences = oPayment.MON_InvoiceAmount - nTotalAmount
                                'Adjust the totalforsum to be equal to the real one
                                nTotalAmount = oPayment.MON_InvoiceAmount
                                sLog = sLog & "Øresavvik på " & Trim(Str(nUnOKPostingDifferences)) & " er godtatt."
                            End If
                        End If
                        ' The split runs only when the amounts agree, there are at least two items
                        ' and no row was rejected.
                        If IsEqualAmount(nTotalAmount, oPayment.MON_InvoiceAmount) And lNoOfRecords > 1 And bDontSplit Then
                            ' OK, we can start making changes
                            '---------------------------------------------------------------
                            For ix As Integer = oPayment.Invoices.Count To 1 Step -1
                                oPayment.Invoices.Remove(ix)
                            Next

                            ' The customer query is executed again to build the invoices. Its rows
                            ' are not kept from the first run, which is why the total is compared
                            ' again after the loop.
                            oDB.SQL = sCustomerSQL

                            If oDB.Reader_Execute(-1) Then
                                Do While oDB.Reader_ReadRecord()
                                    oInvoice2 = oPayment.Invoices.Add("") ' Add more ivoices

                                    ' The accepted difference goes to the first row that stays
                                    ' positive with it, and is then zeroed so later rows keep
                                    ' their own amounts. For example, a difference of -3 on a
                                    ' first row of 5000 gives 4997.
                                    If nUnOKPostingDifferences <> 0 And CDbl(oDB.Reader_GetString("BBRET_Amount", True)) + nUnOKPostingDifferences > 0 Then
                                        oInvoice2.MON_InvoiceAmount = CDbl(oDB.Reader_GetString("BBRET_Amount", True)) + nUnOKPostingDifferences
                                        oInvoice2.MON_TransferredAmount = oInvoice2.MON_InvoiceAmount 'We have to put the value on this one
                                        nUnOKPostingDifferences = 0
                                    Else
                                        oInvoice2.MON_InvoiceAmount = CDbl(oDB.Reader_GetString("BBRET_Amount", True))
                                        oInvoice2.MON_TransferredAmount = oInvoice2.MON_InvoiceAmount 'We have to put the value on this one
                                    End If

                                    nTotalInvoiceAmount = nTotalInvoiceAmount + oInvoice2.MON_InvoiceAmount
                                    ' Each new invoice is marked final but unmatched and flagged
                                    ' as an original (OCR) invoice with match type Partial.
                                    oInvoice2.MATCH_Final = True
                                    oInvoice2.MATCH_Matched = False
                                    ' Mark as OCR
                                    oInvoice2.MATCH_Original = True
                                    oInvoice2.MATCH_MatchType = BabelFiles.MatchType.Partial

                                    ' New version 11.04.2019
                                    sNewUniqueID = "9" & sClientNo & PadLeft(oDB.Reader_GetString("BBRET_InvoiceNo", True), 8, "0") & "00"
                                    ' The new KID is "9", the client number, the invoice number
                                    ' passed through PadLeft with width 8 and fill "0", and "00",
                                    ' followed by AddCDV10digit computed over all of those
                                    ' characters. For example, client "0123" and invoice "4567"
                                    ' give "901230000456700" plus its check digit.
                                    sNewUniqueID = sNewUniqueID & AddCDV10digit(sNewUniqueID)
                                    oInvoice2.Unique_Id = sNewUniqueID
                                    ' IMPORTANT - MUST SET THE VALUE TO MARK IT AS OK
                                    oInvoice2.StatusCode = "02"
                                    ' Each new invoice gets the profile of the payment it now
                                    ' belongs to.
                                    oInvoice2.VB_Profile = oPayment.VB_Profile
                                Loop
                            Else
                                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
                            End If
                            ' Test:
                            ' ------------------------------------------
                            ' All invoices imported?
                            ' Must compare once more
                            bx = IsEqualAmount(nTotalInvoiceAmount, oPayment.MON_InvoiceAmount)
                            ' nTotalInvoiceAmount adds up the amounts actually put on the new
                            ' invoices, including the accepted difference. Equality therefore
                            ' confirms that the second read matched the paid amount.
                            If bx Then
                                SplitKIDperInvoiceForNorreRix = True

                                sLog = sLog & vbCrLf & "VELLYKKET UTBYING!!!!! Innbetalt beløp: " & oPayment.MON_InvoiceAmount.ToString & " Totalt fakturert beløp: " & nTotalAmount.ToString
                            Else
                                sLog = sLog & vbCrLf & "AVBRYTER PROSESS! Sluttkontroll avslører avvik. Opphever samlefaktura."
                                ' On a mismatch, MATCH_Undo is called on the payment and the
                                ' result stays False.
                                oPayment.MATCH_Undo()
                            End If

                        Else
                            ' We expect that the amount is wrong.
                            If bBadNews Then
                                ' No change
                            ElseIf lNoOfRecords = 1 Then
                                ' A single item on the date means the one invoice already covers
                                ' the payment.
                                sLog = sLog & vbCrLf & "AVBRYTER PROSESS! Kun en faktura."
                            Else
                                sLog = sLog & vbCrLf & "AVBRYTER PROSESS! Beløp stemmer ikke. Innbetalt beløp: " & oPayment.MON_InvoiceAmount.ToString & " Totalt fakturert beløp: " & nTotalAmount.ToString
                            End If
                        End If
                    End If

                    ' 10.04.2017 - Don't know what to do when more than 1 InvoiceNo or more than one Amount.
                    ' Quit and wait for feedback from customer !

                End If
            End If
        Else
            ' More than one invoice within a payment, or no invoices
            ' leave payment as it is, -  Give up....
        End If

        ' The connection is closed whenever it was opened and the function reaches its end
        ' normally.
        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If
    End Function
    ' XNET - 01.06.2012
    ' - ny funksjonalitet
    Public Function PrepareKIDConversionGARNOTO(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' Replaces the KID of each invoice on OCR payments with the first BBRET_MatchID that the
        ' configured KID_CONVERT query returns for it. Invoices with no result keep their KID.
        Dim oDB As valdeNia.DAL = Nothing
        Dim sSQL As String
        Dim sMyID As String
        Dim sTmp As String
        Dim sMySQL As String
        Dim sConnectionString As String = ""
        Dim sUID As String = ""
        Dim sPWD As String = ""
        Dim iCompany_ID As Long
        Dim aAccountArray(,,) As String
        Dim i As Long

        iCompany_ID = 1
        Try

            ' Hent først SQL-settinger for "KID_CONVERT"
            ' Hent vbBabel.DB-informasjon
            aAccountArray = bb_utils.GetERPDBInfo(1, 5, -1)

            ' Unlike the NorreRix function, the label here is read from column 2. The SQL still
            ' comes from column 0, and the last matching row wins.
            For i = 0 To UBound(aAccountArray, 3)
                sTmp = UCase((aAccountArray(0, 2, CInt(i))))
                Select Case sTmp

                    Case "KID_CONVERT"
                        sMySQL = Trim$(aAccountArray(0, 0, CInt(i)))

                End Select
            Next i

            ' Without a KID_CONVERT query nothing is changed, and the function still returns True.
            If Not EmptyString(sMySQL) Then
                ' Get connectiondetails:
                ' -------------------------------

                aAccountArray = bb_utils.GetERPDBInfo(iCompany_ID, 1, -1)

                'Field(0,0,0) = Connectionstring
                'Field(0,0,1) = UID
                'Field(0,0,2) = PWD
                sConnectionString = aAccountArray(0, 0, 0)
                sUID = aAccountArray(0, 1, 0)
                sPWD = aAccountArray(0, 2, 0)

                ' The whole connection string is uppercased before "=UID" and "=PWD" are replaced
                ' with the stored user and password values.
                sConnectionString = Replace(UCase(sConnectionString), "=UID", "=" & sUID) 'sUID
                sConnectionString = Replace(UCase(sConnectionString), "=PWD", "=" & sPWD) 'Password

                ' The DAL connects using company and profile numbers. Failure throws and is
                ' wrapped by the Catch below.
                oDB = New valdeNia.DAL
                oDB.TypeOfDB = DAL.DatabaseType.ERPDB
                oDB.Company_ID = iCompany_ID
                oDB.DBProfile_ID = 1
                If Not oDB.ConnectToDB() Then
                    Throw New System.Exception(oDB.ErrorMessage)
                End If

                For Each oBabelFile In oBabelFiles

                    For Each oBatch In oBabelFile.Batches
                        If oBatch.Payments.Count > 0 Then
                            For Each oPayment In oBatch.Payments
                                ' Only payments whose pay code IsOCR accepts are converted. All
                                ' other payments keep their invoices as they are.
                                If IsOCR(oPayment.PayCode) Then

                                    For Each oInvoice In oPayment.Invoices
                                        ' The same configured text is filled in for each invoice,
                                        ' using its current Unique_Id with quotes doubled.
                                        sSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(oInvoice.Unique_Id, "'", "''"), 1, -1, CompareMethod.Text)
                                        oDB.SQL = sSQL
                                        ' If the execution fails or returns no rows, the invoice
                                        ' keeps its KID and no exception is raised.
                                        If oDB.Reader_Execute(-1) Then
                                            If oDB.Reader_HasRows Then
                                                Do While oDB.Reader_ReadRecord()
                                                    ' Only the first row is used; Exit Do leaves the
                                                    ' loop after one assignment even when more rows
                                                    ' exist.
                                                    sMyID = CStr(oDB.Reader_GetString("BBRET_MatchID", True))
                                                    oInvoice.Unique_Id = sMyID
                                                    Exit Do
                                                Loop
                                            End If
                                        End If
                                    Next oInvoice
                                End If
                            Next oPayment
                        End If
                    Next oBatch

                Next oBabelFile
            End If
            ' True is returned whenever no exception occurred, whether or not any KID changed.
            Return True
        Catch ex As System.Exception

            ' oBabelFile and oPayment are read outside their loops, so they hold whatever they
            ' were last assigned. When oBabelFile is set, the wrapped exception carries that
            ' payment and the file's input name.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' For each invoice on an OCR payment, keeps a KID that already has the target form. Otherwise
    ''' it searches with K90_Search and, when exactly one row is a real hit, builds a new 2-leading
    ''' KID with a check digit. The new KID is stored in both Unique_Id and MATCH_ID.
    ''' </summary>
    Public Function PrepareKIDConversionGARNOTONew(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oDB As valdeNia.DAL = Nothing
        Dim sReturnID As String
        Dim lNoOfRecords As Long
        Dim sTmp As String
        Dim sMySQL As String
        Dim sConnectionString As String = ""
        Dim sUID As String = ""
        Dim sPWD As String = ""
        Dim iCompany_ID As Long
        Dim aAccountArray(,,) As String
        Dim i As Long
        ' Starts False. A payment whose trimmed E_Name is "QQQWWWCCC" switches it on, and it stays
        ' on for the rest of the call, showing a message box at each step.
        Dim bDEBUG As Boolean = False
        Dim sInvoiceNo As String
        Dim sName As String
        Dim sNewKID As String
        Dim bValidateInvoiceNo As Boolean

        iCompany_ID = 1
        Try
            If bDEBUG Then
                MsgBox("Kommet inn i riktig funksjon.")
            End If
            ' Hent først SQL-settinger for "KID_CONVERT"
            ' Hent vbBabel.DB-informasjon
            aAccountArray = bb_utils.GetERPDBInfo(1, 5, -1)

            ' As in the older function, the label is read from column 2 and the last KID_CONVERT
            ' row wins.
            For i = 0 To UBound(aAccountArray, 3)
                sTmp = UCase((aAccountArray(0, 2, CInt(i))))
                Select Case sTmp

                    Case "KID_CONVERT"
                        sMySQL = Trim$(aAccountArray(0, 0, CInt(i)))
                        If bDEBUG Then
                            MsgBox("Funnet SQL: " & vbCrLf & sMySQL)
                        End If

                End Select
            Next i

            ' Without a KID_CONVERT query no invoice is touched, and the function returns True.
            If Not EmptyString(sMySQL) Then
                ' Get connectiondetails:
                ' -------------------------------

                aAccountArray = bb_utils.GetERPDBInfo(iCompany_ID, 1, -1)

                'Field(0,0,0) = Connectionstring
                'Field(0,0,1) = UID
                'Field(0,0,2) = PWD
                sConnectionString = aAccountArray(0, 0, 0)
                sUID = aAccountArray(0, 1, 0)
                sPWD = aAccountArray(0, 2, 0)

                sConnectionString = Replace(UCase(sConnectionString), "=UID", "=" & sUID) 'sUID
                sConnectionString = Replace(UCase(sConnectionString), "=PWD", "=" & sPWD) 'Password

                oDB = New valdeNia.DAL
                oDB.TypeOfDB = DAL.DatabaseType.ERPDB
                oDB.Company_ID = iCompany_ID
                oDB.DBProfile_ID = 1
                If bDEBUG Then
                    MsgBox("Skal logge på.")
                End If
                If Not oDB.ConnectToDB() Then
                    Throw New System.Exception(oDB.ErrorMessage)
                End If
                If bDEBUG Then
                    MsgBox("Da har vi fått logget oss på.")
                End If

                For Each oBabelFile In oBabelFiles
                    If bDEBUG Then
                        MsgBox("BEgynner å lete etter KID-transaksjoner.")
                    End If

                    For Each oBatch In oBabelFile.Batches
                        If oBatch.Payments.Count > 0 Then
                            For Each oPayment In oBatch.Payments
                                If IsOCR(oPayment.PayCode) Then
                                    If oPayment.E_Name.Trim = "QQQWWWCCC" Then
                                        bDEBUG = True
                                    End If
                                    For Each oInvoice In oPayment.Invoices
                                        ' XNET 09.07.2013
                                        ' Valider fakturaen først:
                                        bValidateInvoiceNo = True
                                        sInvoiceNo = ""
                                        ' Unique_Id is preferred and InvoiceNo is the fallback,
                                        ' both trimmed. With neither, sInvoiceNo stays empty and
                                        ' the lookup is skipped.
                                        If EmptyString(oInvoice.Unique_Id) Then
                                            ' bruk fakturanr
                                            If EmptyString(oInvoice.InvoiceNo) Then
                                                ' if no invoiceno specified, no chance to set correct KID, so go on!
                                                sInvoiceNo = ""
                                            Else
                                                sInvoiceNo = oInvoice.InvoiceNo.Trim
                                            End If
                                        Else
                                            sInvoiceNo = oInvoice.Unique_Id.Trim
                                        End If
                                        If bDEBUG Then
                                            MsgBox("PelnoVik har funnet følgende KID: " & sInvoiceNo)
                                        End If

                                        If Not EmptyString(sInvoiceNo) Then
                                            ' Her tar vi den enkle analysen for 2xxxxxxxxxk KID
                                            '--------------------------------------------------------------------------
                                            If sInvoiceNo.Length = 15 Then
                                                If sInvoiceNo.Substring(0, 1) = "2" Then
                                                    If sInvoiceNo.Substring(sInvoiceNo.Length - 1, 1) = AddCDV10digit((sInvoiceNo.Substring(0, sInvoiceNo.Length - 1))) Then
                                                        ' OK
                                                        bValidateInvoiceNo = False
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' No invoice given, can skip every test
                                            bValidateInvoiceNo = False
                                        End If

                                        If bValidateInvoiceNo Then
                                            ' Oki, sjekk om du finner opplysninger om dette fakturanummeret i vårt regnskap.
                                            If bDEBUG Then
                                                MsgBox("Funnet en KID-innbetaling. KID: " & sInvoiceNo)
                                            End If
                                            If bDEBUG Then
                                                MsgBox("SQL vi skal kjøre: " & sMySQL)
                                            End If
                                            If bDEBUG Then
                                                MsgBox("Verdi i Custom1Value: " & oPayment.VB_Profile.Custom1Value.Trim)
                                            End If
                                            ' Searches with "KID=" plus the number, the configured
                                            ' SQL, the invoice amount, the open connection and the
                                            ' profile's trimmed Custom1Value. The rows are then
                                            ' read from oDB, so this relies on the search leaving
                                            ' its result set open there.
                                            AutoMatch.K90_Search("KID=" & sInvoiceNo.Trim, sMySQL, oInvoice.MON_InvoiceAmount, oDB, oPayment.VB_Profile.Custom1Value.Trim, -1, True)
                                            If oDB.Reader_HasRows Then
                                                ' Hvis det kun finnes EN post;
                                                ' Da bruker du dette feltet for å lage KID til 2 posten
                                                ' Hvis det er flere enn en post, IKKE BRUKE FELTET TIL Å LAGE NY KID!!
                                                If bDEBUG Then
                                                    MsgBox("Fant KID og har funnet post iK90!!!!!")
                                                End If
                                                lNoOfRecords = 0
                                                sNewKID = ""
                                                Do While oDB.Reader_ReadRecord()
                                                    If bDEBUG Then
                                                        MsgBox("Skal hente ut ny KID.")
                                                    End If
                                                    sReturnID = oDB.Reader_GetString("BBRET_MatchID", True)
                                                    If bDEBUG Then
                                                        MsgBox("Svar fra K90 gir: " & sReturnID)
                                                    End If
                                                    ' A blank name becomes a single space, so the "INGEN
                                                    ' TREFF" comparison always sees a non-empty value.
                                                    sName = oDB.Reader_GetString("BBRET_Name", True)
                                                    If Not EmptyString(sName) Then
                                                        sName = sName.ToUpper
                                                    Else
                                                        sName = " "
                                                    End If
                                                    sNewKID = ""

                                                    ' Skipp the green "Ingen treff" here !
                                                    If sName <> "INGEN TREFF" Then
                                                        ' Only the first real hit builds a KID. A second hit
                                                        ' sets sNewKID to "", and the count of hits decides
                                                        ' below.
                                                        If lNoOfRecords < 1 Then
                                                            sNewKID = "2"
                                                            ' sReturnID must have at least two characters,
                                                            ' otherwise Substring throws and the Catch wraps the
                                                            ' error.
                                                            sNewKID = sNewKID & sReturnID.Substring(sReturnID.Length - 2, 2)
                                                            If bDEBUG Then
                                                                MsgBox("Bygger opp ny KID: " & sNewKID)
                                                            End If
                                                            ' The part that xDelim returns from sReturnID for
                                                            ' delimiter "-" is padded by PadLeft to width 8 with
                                                            ' "0". With the fixed "812" and the check digit, an
                                                            ' 8-character part gives 15 characters. For example,
                                                            ' an ID ending in "07" with padded part "00012345"
                                                            ' yields "20700012345812" plus its check digit.
                                                            sNewKID = sNewKID & PadLeft(xDelim(sReturnID, "-", 1, "", "", ""), 8, "0")
                                                            If bDEBUG Then
                                                                MsgBox("Bygger opp ny KID: " & sNewKID)
                                                            End If
                                                            sNewKID = sNewKID & "812"
                                                            If bDEBUG Then
                                                                MsgBox("Bygger opp ny KID: " & sNewKID)
                                                            End If
                                                            ' Legg til sjekksiffer
                                                            sNewKID = sNewKID & AddCDV10digit(sNewKID)
                                                            If bDEBUG Then
                                                                MsgBox("Ny KID ferdig og den blir: " & sNewKID)
                                                            End If
                                                        Else
                                                            ' to kundenr
                                                            sNewKID = ""
                                                        End If
                                                        ' Only hits are counted, not the "INGEN TREFF" row.
                                                        lNoOfRecords = lNoOfRecords + 1
                                                    Else
                                                        If bDEBUG Then
                                                            MsgBox("Ingen treff på spørringen!")
                                                        End If
                                                    End If
                                                Loop

                                                ' The invoice changes only when exactly one row
                                                ' other than "INGEN TREFF" was counted. Zero or
                                                ' several hits leave Unique_Id and MATCH_ID as they
                                                ' were.
                                                If lNoOfRecords = 1 Then
                                                    ' har vi funnet bare ett kundenr?
                                                    oInvoice.Unique_Id = sNewKID
                                                    ' Set MatchID too, this is where it's finally taken
                                                    ' from, when XML-file is generated.
                                                    oInvoice.MATCH_ID = sNewKID
                                                    If bDEBUG Then
                                                        MsgBox("KID er satt til: " & oInvoice.Unique_Id)
                                                    End If
                                                End If
                                            Else
                                                If bDEBUG Then
                                                    MsgBox("Har ikke funnet post iK90!!!!!")
                                                End If
                                            End If
                                        Else
                                            If bDEBUG Then
                                                MsgBox("Prøverikke å validere KID")
                                            End If
                                        End If
                                    Next oInvoice
                                End If
                            Next oPayment
                        End If
                    Next oBatch

                Next oBabelFile
            End If
            If bDEBUG Then
                MsgBox("FERDIG!!!!")
            End If
            ' True is returned whenever no exception occurred, however many KIDs changed.
            Return True

        Catch ex As System.Exception
            If bDEBUG Then
                MsgBox("NÅ HAR PELNOVIK FEILET!" & vbCrLf & ex.Message)
            End If

            ' As in the older function, oBabelFile and oPayment hold their last assigned values,
            ' and the wrapped exception carries them when oBabelFile is set.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

    End Function

End Module

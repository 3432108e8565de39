Option Strict Off
Option Explicit On

Imports valdeNia.Tax
Imports valdeNia

Partial Module Start

#Region "Visma specific routines"


    ''' <summary>
    ''' Posts the reference-coded payments of oBabel into the ERP database, one batch per client and
    ''' one bank voucher per break in account, date, currency or reference mode. Reads go through
    ''' oMyDal, line inserts through oMyDalUpdate, and voucher-series updates through oMyDal2 in
    ''' their own transactions. Returns True, or raises after stepping back every series it
    ''' advanced.
    ''' </summary>
    Private Function Visma_UpdateStatusToPostedForIncomingPayments(ByRef oBabel As BabelFile, ByVal oMyDal As valdeNia.DAL, ByVal sSystemDatabase As String, ByVal sUser As String, ByRef sBBDatabase As String, ByVal oMyDal2 As valdeNia.DAL, ByRef oMyDalUpdate As valdeNia.DAL) As Boolean

        ' sSQL holds the statement built most recently, whether or not it has run yet. The Catch
        ' block appends it to the raised message when it is not empty, so a failure names the last
        ' query attempted. The definition-conflict path clears it before throwing, which leaves
        ' the long listing query out of that message.
        Dim sSQL As String
        Dim lNoOfRecords As Long
        ' sMem is rebuilt for each payment that passes the posting test, from the import file
        ' name, payer name, amount and payment date. Nothing clears it between payments. A failure
        ' while writing the final bank line or closing the last batch therefore reports the last
        ' payment handled, and a failure before any payment carries no payment details.
        Dim sMem As String
        ' sVismaDatabase names the ERP database of the current payment's client and prefixes every
        ' ERP table in the queries and inserts. It is set from Visma_FindDatabaseName on the first
        ' invoice and whenever the receiving account changes. A lookup made for an invoice before
        ' that point, such as the currency lookup on a currency change, still runs against the
        ' previous client's database.
        Dim sVismaDatabase As String
        ' bNewISOCurrencyWasCreated is raised when an invoice after the first has a currency other
        ' than sTestCurrency. It is lowered as soon as that currency's CurNo has been read. It
        ' only triggers that lookup; nothing is written to the database because of it.
        Dim bNewISOCurrencyWasCreated As Boolean
        Dim sTmp As String
        ' iCounter is the aCIDDef column in use. It is the loop variable of the loops over
        ' definitions, including the matching loop. Afterwards it stays on the chosen definition,
        ' or is set to 0 after a miss or to iLastInvoiceRuleIndex after an AutoMatch hit, for the
        ' writes that follow.
        Dim iCounter As Integer
        ' This function never assigns dTotalSum itself; it only hands it to the customer and
        ' deviation line builders.
        Dim dTotalSum As Double
        ' bMatchingOK is the outcome of the latest matching attempt. After the invoice loop it
        ' decides whether AutoMatch is tried. bUseInvoiceNo says whether the invoice number cut
        ' from the reference goes into the search condition.
        Dim bUseInvoiceNo As Boolean, bMatchingOK As Boolean
        ' sBankAccountNo is the BankAcc value of the first definition row read for the receiving
        ' account. It selects the ledger account whose dimensions fill sDimensions, and it must be
        ' a non-empty, non-zero number. sOCRVoSr is the OCR voucher series from FrmData. It is
        ' spliced unquoted into the VoSr and WaBnd statements and into the definition queries, so
        ' it must be plain numeric text.
        Dim sBankAccountNo As String, sOCRVoSr As String
        ' lTransNo numbers the lines inside the open batch. Every insert, whether customer,
        ' deviation, bank or exchange-difference line, adds one first, and opening a batch resets
        ' it to 0. The first line of each batch is therefore 1. Example: a customer line, its
        ' deviation line, a second customer line and the bank line that follows get 1, 2, 3 and 4.
        Dim lTransNo As Long
        ' iVoucherType and dVoucherNo are read from the VoSr row of the OCR series whenever the
        ' definitions are reloaded. Outside the Catch block this function writes NxtVoNo only when
        ' it closes a batch. The value read at a reload serves every line until the next reload,
        ' and closing a batch writes dVoucherNo + 1 back as the series' next number.
        Dim iVoucherType As Integer
        ' nCurrentWaBndNo is the number of the open batch. Every line insert and the closing
        ' header update use it. It changes only when the next client's batch is opened, so each
        ' client's lines go into that client's batch.
        Dim dVoucherNo As Double, nCurrentWaBndNo As Double
        ' sWaBndDatabase keeps the database in which the open batch was created. Its closing
        ' update and series advance therefore reach that database even after sVismaDatabase has
        ' moved to the next client. sCurrCurrencyNo is the CurNo of the current invoice currency,
        ' kept as text and passed to every line builder.
        Dim sWaBndDatabase As String, sCurrCurrencyNo As String, sFreetext As String
        ' sAgioDbAcc and sAgioCrAcc are the debit and credit accounts of the voucher type that
        ' FrmData names in AgioVoTp. They are read only on a client change. They are used only for
        ' the exchange-difference line that may follow a bank line.
        Dim sAgioDbAcc As String, sAgioCrAcc As String
        ' sR1 to sR12 carry the dimension values of the customer line about to be written. R1 to
        ' R6 are numeric and default to "0"; R7 to R12 are text and default to "". During matching
        ' they are passed to Visma_RetrievePostingInfo for each open item read. In the AutoMatch
        ' posting they are taken from the MyField of each invoice instead.
        Dim sR1 As String, sR2 As String, sR3 As String, sR4 As String, sR5 As String, sR6 As String
        Dim sR7 As String, sR8 As String, sR9 As String, sR10 As String, sR11 As String, sR12 As String
        ' aInvoiceNoRules lists the distinct invoice-number lengths that take part in AutoMatch,
        ' one column per rule, built while the definitions are read. It is erased at every reload.
        ' When it stays empty, no invoice-number search pattern is built for AutoMatch.
        Dim aInvoiceNoRules(,) As Double
        ' iInvoiceRulesCount is the index of the last rule in aInvoiceNoRules, and -1 while there
        ' is none. The duplicate check runs only when it is above -1, because after Erase the
        ' array is Nothing and UBound cannot be taken of it.
        Dim iInvoiceRulesCount As Integer
        ' aCIDDef holds one column per usable definition of the receiving account, in the layout
        ' listed where it is filled, and is rebuilt at every account change. Every write that
        ' needs a tolerance, deviation account, bank account or line text reads it at column
        ' iCounter.
        Dim aCIDDef(,) As Double
        ' aKIDRules, aSearchPatterns and aRoundings are the rule tables handed to AutoMatch. They
        ' are built from aCIDDef and aInvoiceNoRules the first time AutoMatch is needed after a
        ' reload. Later payments reuse them while the same definitions stay loaded.
        Dim aKIDRules(,) As String, aSearchPatterns(,) As String, aRoundings(,) As String
        Dim oClient As valdeNia.Client
        Dim bConnectionSet As Boolean
        ' sEFTErrorAcc is the customer number given to invoices that find no match. It is taken
        ' from the definition rows read for the account and replaced by "0" when none supplies
        ' one. It is read again at every reload, so unmatched invoices on different receiving
        ' accounts can land on different error accounts.
        Dim sEFTErrorAcc As String
        ' bMatchOnAccountAmount allows the search on payer account and amount after AutoMatch has
        ' failed. It is cleared at each reload and set when any used definition has
        ' MatchRuleAccountAmount 1.
        Dim bMatchOnAccountAmount As Boolean
        ' sDimensions is the dimension fragment of the bank ledger account: six numbers and six
        ' quoted texts, each followed by ", ". It is passed to the bank and exchange-difference
        ' lines. It is rebuilt only when sBankAccountNo differs from the account it was built for.
        Dim sDimensions As String
        ' aWaBndInfo is the undo log for voucher series. It has one column per NxtVoNo update
        ' committed by this run, holding the database, the value written and the series number in
        ' rows 0 to 2. Entries are added only after a successful commit, and only the Catch block
        ' reads them.
        Dim aWaBndInfo(,) As String
        ' iBankPerVoucher decides when a pending bank line is written. Mode 1 writes one before
        ' every invoice after the first, and mode 2 writes one when the own reference changes.
        ' Mode 3 adds nothing beyond the date, account and currency breaks that apply in every
        ' mode. iLocalCurrencyNo and iConCurrencyNo come from FrmData. The local and contra
        ' currency types decide whether a rate is divided by 100.
        Dim iBankPerVoucher As Integer, iLocalCurrencyNo As Integer, iConCurrencyNo As Integer, iLocalCurrencyType As Integer
        ' bContraCurrency is True while the current client has a contra currency, meaning ConCur
        ' above 0. Only then is a contra sales rate fetched alongside each new sales rate.
        Dim bContraCurrency As Boolean
        ' The sales and exchange rates are refreshed only when bNewExchangeRate is set and the
        ' currency code has three letters; other invoices reuse the last values. This function
        ' only resets dAgioAmount and dConAgioAmount, after each bank line, and otherwise reads
        ' them.
        Dim dSalesRate As Double, dExchangeRate As Double, dConSalesRate As Double, dConExchangeRate As Double, dAgioAmount As Double, dConAgioAmount As Double
        ' bIsNorwegianAutogiro gates the whole posting path for the file. True posts the payments.
        ' False sends every payment and invoice to the special report, with no insert or update in
        ' the ERP database.
        Dim bIsNorwegianAutogiro As Boolean
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        ' sClientNo is the client of the current payment. sOldClientNo is the client whose batch
        ' is open or about to be opened. A difference between them closes the open batch and flags
        ' a new one.
        Dim sClientNo As String, sOldClientNo As String
        ' bNewWaBnd asks for a batch header to be inserted once the current invoice has been
        ' matched. It is set on a client change and cleared as soon as the WaBnd row exists, so
        ' only the first invoice of each client opens a batch.
        Dim bNewWaBnd As Boolean
        Dim sDivider As String, sTestFromAccount As String
        ' bNewWaBndWAsCreated is True on the first invoice and whenever the receiving account
        ' changes. It triggers the reload of definitions, series range and voucher number, and on
        ' a client change also the batch switch.
        Dim bNewWaBndWAsCreated As Boolean
        Dim sTestCurrency As String
        ' bFactComp is True when the definitions in use are FactComp rows with CidCode 1. It picks
        ' which query lists conflicting rows and which query reads the full definitions.
        Dim bFactComp As Boolean
        ' iLastInvoiceRuleIndex is the aCIDDef column used after AutoMatch finds a match; it is -1
        ' while no definition has an invoice length. iCount, iCount2 and iCount3 are counters
        ' reused in several blocks, and each block sets them before use.
        Dim iLastInvoiceRuleIndex As Integer, iCount As Integer, iCount2 As Integer, iCount3 As Integer
        ' bUseRecord marks a definition row that becomes a column of aCIDDef. bDoublePayment is
        ' set when a round-1 hit comes from the CustTr fallback rather than from OpCustTr.
        ' bSecondRound marks the pass that ignores invoice numbers.
        Dim bUseRecord As Boolean, bDoublePayment As Boolean, bSecondRound As Boolean
        ' iRound counts the matching rounds, 1 and 2, and is also passed to
        ' Visma_RetrievePostingInfo with each row read.
        Dim iRound As Integer
        ' bAnyPosted turns True once any invoice of the current payment has been written one by
        ' one. AutoMatch is tried only while it is still False.
        Dim bAnyPosted As Boolean
        ' dAmount and dDeviation are in minor units, like MON_InvoiceAmount. dVoucherPer and
        ' dOrigin are the codes stored in aCIDDef columns 14 and 15 for the row being read.
        Dim dAmount As Double, dDeviation As Double, dVoucherPer As Double, dOrigin As Double
        Dim bInvoiceFirst As Boolean, bOnlyCustomerNo As Boolean, bOnlyInvoiceNo As Boolean
        ' These describe one definition row while it is read: part lengths and 1-based start
        ' positions inside the cleaned reference, the reference length the row accepts, the
        ' FactoringID gap between the parts, and the row's own voucher series.
        Dim dCustomerNoLength As Double, dInvoiceNoLength As Double, dCustomerStart As Double, dInvoiceStart As Double, dTotalLength As Double, dFactoringID As Double, dVoucherSerie As Double
        Dim bLengthDigit As Boolean
        ' dInvoiceNo and dCustomerNo are the numbers cut from the reference for the definition
        ' being tried. Each stays 0 when its part is not used.
        Dim dInvoiceNo As Double, dCustomerNo As Double
        Dim bInRange As Boolean, bSearch As Boolean, bUseCustomerNo As Boolean, bRespOpTr As Boolean
        Dim sErrorString As String
        Dim lErrorNumber As Long
        Dim sWhere As String, sWhereUnused As String
        Dim sWaBndDescr As String
        ' dDbVouchSum and dCrVouchSum add up the written bank amounts by sign for the open batch.
        ' Both are cleared when a batch is opened and when one is closed for a client change. They
        ' are also passed to every line builder along with dBankAmount.
        Dim dDbVouchSum As Double, dCrVouchSum As Double
        Dim sWaBndDate As String
        Dim bWaBndOpen As Boolean
        ' dRoundingAmount is compared with the agio amount after each bank line to decide whether
        ' an exchange-difference line is needed, and it is reset together with the bank amount.
        ' dInvoiceAmountFromERP is the open amount, in major units, returned for the current
        ' invoice. It is 0 until an open item is read.
        Dim dRoundingAmount As Double, dInvoiceAmountFromERP As Double
        ' sCustomerNo, sMatchType and sMatchID describe the line being written: the ERP customer
        ' or the EFT error account, the match type, and the ERP reference of the matched item or
        ' the parsed invoice number.
        Dim sCustomerNo As String, sMatchType As String, sMatchID As String
        ' lJournalNo is the journal number of the matched item, and 0 for a line without a match.
        Dim lJournalNo As Long
        Dim bMoreThanOneDef As Boolean
        Dim sAcR1 As String, sAcR2 As String, sAcR3 As String, sAcR4 As String, sAcR5 As String, sAcR6 As String
        Dim sAcR7 As String, sAcR8 As String, sAcR9 As String, sAcR10 As String, sAcR11 As String, sAcR12 As String
        ' bPostFinalInvoices first means that the payment is handed to AutoMatch and must not be
        ' posted invoice by invoice. After the AutoMatch block it means that the final invoices
        ' must be posted in the closing passes. It is cleared when those passes begin.
        Dim bAddRule As Boolean, bOCRPayment As Boolean, bPostFinalInvoices As Boolean
        ' These trackers hold the bank account that sDimensions was built for, the last own
        ' reference, the last payment date, and the date that the next bank line will carry.
        Dim sLastBankAccount As String, sLastOwnRef As String, sLastPaymentDate As String, sGLDate As String
        ' dBankAmount is the pending bank total in minor units. This function only reads and
        ' resets it; it is passed to every line builder. Its value is posted as the bank line at
        ' each voucher break, and once more after the last payment when it is not zero.
        Dim dBankAmount As Double
        ' sPrevAccount is the receiving account written with the bank line. When the account
        ' changes, it takes the old account first, so the bank line written for that break carries
        ' the account the gathered lines came from.
        Dim sPrevAccount As String
        Dim bFinalInvoice As Boolean
        ' iWaBndInfoCount is the index of the last entry in aWaBndInfo, and -1 while the log is
        ' empty. In the Catch block the same variable serves as the loop counter.
        Dim iWaBndInfoCount As Integer
        ' bNewBankVoucher asks for the pending bank line to be written before the current invoice.
        ' bWarningShown limits the unknown-reference message to one per run. bCIDDefFound records
        ' whether any definition layout fitted the reference. bHasRounding is set by the rounding
        ' pass over AutoMatch results.
        Dim bNewBankVoucher As Boolean, bFirst As Boolean, bWarningShown As Boolean, bCIDDefFound As Boolean, bHasRounding As Boolean
        Dim sLocalCurrencyISO As String
        Dim iConCurrencyType As Integer
        Dim sConCurrencyISO As String
        ' iCurrencyType and iCurrencyNo describe the invoice currency as read from Cur. Both are 0
        ' when the code does not have three letters.
        Dim iCurrencyType As Integer, iCurrencyNo As Integer
        Dim bValidCurrency As Boolean
        Dim sLastCurrency As String
        Dim bNewExchangeRate As Boolean
        Dim bFound As Boolean, bPaymentHandled As Boolean

        ' All work runs inside one Try. Any failure reaches the Catch block, including the
        ' deliberate throws on unexpected row counts and the Err.Raise for a missing bank account.
        ' The Catch block steps back every voucher series this run advanced and raises a new
        ' exception, so the caller never receives False.
        Try

            ' All reads on oMyDal run with dirty reads for the whole run. A SET statement reports
            ' -1 rows, so any other count is treated as a failure. The level is restored at 1631,
            ' at the end of the Try block.
            oMyDal.SQL = "set transaction isolation level read uncommitted"
            ' ExecuteNonQuery returns False when the statement fails, with the reason in
            ' ErrorMessage. True only means the statement ran, so the row count is checked
            ' separately, here and after every later insert or update.
            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected <> -1 Then
                    Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & LRS(35307, "'uncomitted'"))
                End If
            Else
                ' A failed SET stops the run before any reading or writing, and the Catch block
                ' then has no series to step back.
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

            bIsNorwegianAutogiro = False
            ' Import formats other than 501 always go on to posting. For 501, posting happens only
            ' when row 2 of BB_ETFInf in the system database has ShortMessage "1"; otherwise every
            ' payment and invoice goes to the special report at 1621.
            If oBabel.ImportFormat <> 501 Then
                bIsNorwegianAutogiro = True
            Else
                ' get Database from DB
                sSQL = "SELECT ShortMessage FROM " & sSystemDatabase & ".dbo.BB_ETFInf WHERE PrimaryKey = 2"
                oMyDal.SQL = sSQL

                If oMyDal.Reader_Execute Then
                    If oMyDal.Reader_HasRows Then
                        sTmp = ""

                        Do While oMyDal.Reader_ReadRecord
                            sTmp = oMyDal.Reader_GetString("ShortMessage")
                            Exit Do  ' bare en record
                        Loop
                        ' Only the exact text "1" turns posting on; any other value, such as "0"
                        ' or "Y", leaves it off.
                        If sTmp = "1" Then
                            bIsNorwegianAutogiro = True
                        End If

                    End If

                    ' Exactly one settings row must exist; zero or several rows raise 35209.
                    If oMyDal.Reader_Count <> 1 Then
                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                    End If
                Else
                    Throw New Exception(LRSCommon(45002) & vbCrLf & "SELECT ShortMessage: " & oMyDal.ErrorMessage)
                End If

            End If

            If bIsNorwegianAutogiro Then
                ' The per-run state is set once, before the first batch. Trackers, line numbers,
                ' the open batch and the pending bank amount therefore carry over between batches
                ' and payments, and a break in account, date, reference or currency is judged
                ' across batch boundaries too.
                bNewWaBnd = False
                sOldClientNo = ""
                sTestFromAccount = ""
                sTestCurrency = ""
                bNewWaBndWAsCreated = False
                sDivider = ""
                bWaBndOpen = False
                sWaBndDescr = ""
                dDbVouchSum = 0
                dCrVouchSum = 0
                sWaBndDate = ""
                ' "STARTVALUE" never equals a real account, reference or date, so the first
                ' comparison against each of these always reports a change. sGLDate keeps it until
                ' the first bank line replaces it at 293.
                sLastBankAccount = "STARTVALUE"
                sLastOwnRef = "STARTVALUE"
                sLastPaymentDate = "STARTVALUE"
                sGLDate = "STARTVALUE"
                dBankAmount = 0
                sPrevAccount = "STARTVALUE"
                ' iWaBndInfoCount is the index of the last entry in aWaBndInfo; -1 means no batch
                ' has been closed yet.
                iWaBndInfoCount = -1
                bFirst = True
                bWarningShown = False
                ' With -1, a match found by AutoMatch leaves iCounter where the per-invoice
                ' matching put it, which after a miss is 0.
                iLastInvoiceRuleIndex = -1
                iCurrencyType = 0
                iCurrencyNo = 0
                bValidCurrency = False
                ' "KOKO" has four letters, so it never equals a trimmed three-letter currency
                ' code, and the first valid currency always triggers the lookup at 1097.
                sLastCurrency = "KOKO"
                ' bNewExchangeRate starts True so that the first invoice with a three-letter
                ' currency fetches its rates. A new date, a currency lookup or a new client raises
                ' it again.
                bNewExchangeRate = True
                dRoundingAmount = 0

                ' Batches and payments are visited in file order, and each break test compares the
                ' current payment with the one before it. The order in the file therefore decides
                ' how invoices are grouped into bank lines.
                For Each oBatch In oBabel.Batches
                    ' Only batches with StatusCode "02" are posted. Payments in other batches keep
                    ' whatever ToSpecialReport value they had.
                    If oBatch.StatusCode = "02" Then 'Only batches that are imported to Visma
                        '----------------- Betalings-loopen -----------------
                        For Each oPayment In oBatch.Payments
                            ' Flags are reset per payment. ToSpecialReport turns True again only
                            ' for unmatched invoices below.
                            oPayment.ToSpecialReport = False
                            ' Both flags start False for every payment, so the choice between
                            ' posting invoice by invoice and handing the payment to AutoMatch is
                            ' made afresh each time.
                            bAnyPosted = False
                            bPostFinalInvoices = False

                            ' A payment that fails this test is not posted at all. It and all of
                            ' its invoices go to the special report, and no tracker, batch, line
                            ' number or bank amount changes. For example, a format 96 payment of 0
                            ' or less is reported, while the same payment with a positive amount
                            ' goes on.
                            If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Or oPayment.ImportFormat = 105 Or oPayment.ImportFormat = 74 Or oPayment.ImportFormat = 501 Or oPayment.ImportFormat = 110 Or (oPayment.ImportFormat = 96 And oPayment.MON_InvoiceAmount > 0) Then
                                bOCRPayment = True

                                ' sMem describes the current payment for the error message built
                                ' in the Catch block.
                                sMem = ""
                                sMem = "Importfile: " & oBabel.FilenameIn & vbCrLf
                                sMem = sMem & "Payment: " & vbCrLf
                                sMem = sMem & "Name: " & oPayment.E_Name & vbCrLf
                                sMem = sMem & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ".") & vbCrLf
                                sMem = sMem & "Date: " & oPayment.DATE_Payment
                                bFinalInvoice = False
                                ' bFinalInvoice decides whether this payment's invoices are posted
                                ' one by one here (True) or handed to AutoMatch at 1242 (False).
                                ' Formats 105 and 74 qualify only with exactly one invoice that
                                ' carries a reference. Formats 1 and 16 always qualify. Other
                                ' formats depend on the pay code.
                                If oPayment.ImportFormat = 501 Then
                                    ' A format 501 payment that passed the posting test with
                                    ' another pay code is matched for its first invoice and then
                                    ' handed to AutoMatch, instead of being posted here.
                                    If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Then
                                        bFinalInvoice = True
                                    Else
                                        bFinalInvoice = False
                                    End If
                                ElseIf oPayment.ImportFormat = 105 Or oPayment.ImportFormat = 74 Then
                                    'Assume that this can only have 1 invoice
                                    If oPayment.Invoices.Count = 1 Then
                                        If Not EmptyString(oPayment.Invoices.Item(1).Unique_Id) Then
                                            bFinalInvoice = True
                                        Else
                                            bFinalInvoice = False
                                        End If
                                    Else
                                        bFinalInvoice = False
                                    End If
                                ElseIf oPayment.ImportFormat = 110 Or oPayment.ImportFormat = 96 Then
                                    If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Then
                                        bFinalInvoice = True
                                    Else
                                        bFinalInvoice = False
                                    End If
                                ElseIf oPayment.ImportFormat = 1 Or oPayment.ImportFormat = 16 Then
                                    ' Formats 1 and 16 are not named in the posting test. They
                                    ' arrive here only with an OCR or autogiro pay code, and they
                                    ' are always posted invoice by invoice.
                                    bFinalInvoice = True
                                Else
                                    ' Any other format arrives here only with an OCR or autogiro
                                    ' pay code. OCR is posted invoice by invoice, while an
                                    ' autogiro payment leaves the invoice loop at its first
                                    ' invoice.
                                    If IsOCR(oPayment.PayCode) Then
                                        bFinalInvoice = True
                                    Else
                                        bFinalInvoice = False
                                    End If
                                End If

                                ' Payments whose StatusCode is not "02" get no postings and stay
                                ' off the special report.
                                If oPayment.StatusCode = "02" Then 'Exported
                                    ' Each invoice passes through the same steps in order. The
                                    ' reference is cleaned and tested for breaks, and any pending
                                    ' bank line is written. Definitions are reloaded on an account
                                    ' change, the invoice is matched, dimensions are refreshed,
                                    ' and a flagged batch is opened. Rates are fetched, and the
                                    ' invoice is then either posted or the whole payment is handed
                                    ' to AutoMatch.
                                    For Each oInvoice In oPayment.Invoices
                                        ' Match results are cleared for each invoice, so nothing
                                        ' from the previous invoice can reach its line. dAmount
                                        ' starts as the paid amount and changes only when a match
                                        ' falls within the deviation tolerance.
                                        dInvoiceAmountFromERP = 0
                                        dAmount = oInvoice.MON_InvoiceAmount
                                        dDeviation = 0
                                        sMatchID = ""
                                        lJournalNo = 0
                                        sCustomerNo = ""
                                        sFreetext = ""
                                        sMatchType = ""
                                        bNewBankVoucher = False

                                        ' remove whitespace, dots or commas from KID
                                        If Not EmptyString(oInvoice.Unique_Id) Then
                                            ' Dots, commas and spaces are removed so the length
                                            ' check at 843 sees only the reference characters,
                                            ' e.g. "1234 5678.9" becomes "123456789", length 9.
                                            ' Hyphens are removed only for formats 105 and 74.
                                            oInvoice.Unique_Id = Replace(Replace(Replace(oInvoice.Unique_Id, ".", ""), ",", ""), " ", "")
                                            If oPayment.ImportFormat = 105 Or oPayment.ImportFormat = 74 Then
                                                oInvoice.Unique_Id = Replace(oInvoice.Unique_Id, "-", "")
                                            End If
                                        End If

                                        ' On the first invoice of the run the trackers are seeded
                                        ' from it. This marks a new batch but never a new bank
                                        ' voucher, because no bank amount is pending yet.
                                        If bFirst Then
                                            ' Seeding sTestFromAccount with the current account
                                            ' makes the account test below take its bFirst branch.
                                            ' That branch flags the reload and a new batch without
                                            ' a bank line.
                                            sTestFromAccount = oPayment.I_Account
                                            sLastOwnRef = oPayment.REF_Own
                                            sLastPaymentDate = oPayment.DATE_Payment
                                            sTestCurrency = oPayment.MON_InvoiceCurrency
                                            ' sPrevAccount is seeded with the first account, so no
                                            ' bank line ever carries the start value.
                                            sPrevAccount = oPayment.I_Account
                                        End If
                                        ' The order matters here. These voucher-boundary checks
                                        ' run before the block at 363 reloads aCIDDef for a new
                                        ' account. The bank line at 295 therefore still uses the
                                        ' previous account's definition (row iCounter of the last
                                        ' invoice) and sPrevAccount, which holds the old account
                                        ' number.
                                        If sTestFromAccount <> oPayment.I_Account Then
                                            bNewWaBndWAsCreated = True
                                            sPrevAccount = sTestFromAccount
                                            sTestFromAccount = oPayment.I_Account
                                            If Not bFirst Then bNewBankVoucher = True
                                        Else
                                            If bFirst Then
                                                bNewWaBndWAsCreated = True
                                            Else
                                                bNewWaBndWAsCreated = False
                                            End If
                                        End If
                                        ' A new payment date always starts a new bank voucher and
                                        ' forces a fresh rate lookup at 1122. Each bank line
                                        ' therefore covers a single date.
                                        If sLastPaymentDate <> oPayment.DATE_Payment Then
                                            bNewExchangeRate = True
                                            sLastPaymentDate = oPayment.DATE_Payment
                                            ' Example for mode 3 on one account: invoices dated A,
                                            ' A and B give one bank line for both A invoices,
                                            ' written when the B invoice arrives, and a last bank
                                            ' line for B after all payments.
                                            If Not bFirst Then bNewBankVoucher = True
                                        End If
                                        ' With iBankPerVoucher 2 the bank voucher also breaks
                                        ' whenever REF_Own changes. Mode 1 breaks on every
                                        ' invoice, and mode 3 relies only on the date and account
                                        ' checks above.
                                        If Not bFirst Then
                                            If sLastOwnRef <> oPayment.REF_Own Then
                                                ' Example for mode 2: own references "X", "X" and
                                                ' "Y" on one date and account give one bank line for
                                                ' the two "X" invoices, written when the "Y" invoice
                                                ' arrives. In modes 1 and 3 the reference is still
                                                ' tracked but causes no break.
                                                sLastOwnRef = oPayment.REF_Own
                                                If iBankPerVoucher = 2 Then bNewBankVoucher = True
                                            End If
                                        End If
                                        If Not bFirst Then
                                            ' Example for mode 1: three invoices give three bank
                                            ' lines. The first two are written as the next invoice
                                            ' arrives, and the third after all payments have been
                                            ' handled.
                                            If iBankPerVoucher = 1 Then bNewBankVoucher = True
                                            ' A currency change forces both a new bank voucher and
                                            ' the CurNo lookup at 339, so one bank line never
                                            ' mixes currencies.
                                            If sTestCurrency <> oPayment.MON_InvoiceCurrency Then
                                                bNewISOCurrencyWasCreated = True
                                                bNewBankVoucher = True
                                            End If
                                        End If
                                        ' From here on bFirst stays False for the rest of the run,
                                        ' so every later invoice is tested against the trackers.
                                        bFirst = False

                                        ' Writes the bank line for everything gathered since the
                                        ' last break. It is posted with the date, account and
                                        ' currency of the previous group, because sGLDate,
                                        ' sPrevAccount and sCurrCurrencyNo only move on after this
                                        ' point. Amounts are kept in minor units and divided by
                                        ' 100 here, e.g. dBankAmount 12550 posts 125.50.
                                        If bNewBankVoucher Then
                                            ' This block runs before the client check further
                                            ' down. On a client change, the pending bank line
                                            ' therefore goes into the batch about to be closed, in
                                            ' the old client's database, with the voucher number
                                            ' and type loaded for the previous group. The amounts
                                            ' reset at its end belong to the group just written;
                                            ' the current invoice starts the next group.
                                            lTransNo = lTransNo + 1
                                            sTmp = ""
                                            ' aCIDDef(15) holds the origin code set at 715: 0 for
                                            ' FirmB, 1 for FirmP, 2 for FactComp. The CIDProc
                                            ' value from column 16 is appended, e.g. origin 1 with
                                            ' CIDProc 3 gives "FirmP: 3".
                                            Select Case aCIDDef(15, iCounter)
                                                Case 0
                                                    sTmp = "FirmB: "
                                                Case 1
                                                    sTmp = "FirmP: "
                                                Case 2
                                                    sTmp = "FactComp: "
                                                Case Else
                                                    sTmp = ""
                                            End Select
                                            ' Str puts a space before a number that is not
                                            ' negative; for example, Str(3) gives " 3". Trim is
                                            ' needed before the value is joined to the label or
                                            ' passed as an account.
                                            sTmp = sTmp & Trim(Str(aCIDDef(16, iCounter)))
                                            If sGLDate = "STARTVALUE" Then sGLDate = oPayment.DATE_Payment

                                            ' The final argument is 1 for bank lines and 0 for the
                                            ' exchange-difference line. sDimensions still belongs
                                            ' to the bank account in use before this invoice,
                                            ' because dimensions are reloaded only after matching.
                                            sSQL = Visma_PostGLIncoming(sVismaDatabase, nCurrentWaBndNo, lTransNo, dVoucherNo, iVoucherType, sGLDate, Trim(Str(aCIDDef(10, iCounter))), dBankAmount / 100, sCurrCurrencyNo, sPrevAccount, sDimensions, sUser, sTmp, dSalesRate, dExchangeRate, iLocalCurrencyNo, dAgioAmount, dConSalesRate, dConExchangeRate, iConCurrencyNo, dConAgioAmount, 1)
                                            oMyDalUpdate.SQL = sSQL
                                            ' An insert that reports zero rows stops the run with
                                            ' 35006 and puts the statement in the message. The
                                            ' same check follows every other line insert.
                                            If oMyDalUpdate.ExecuteNonQuery Then
                                                If oMyDalUpdate.RecordsAffected = 0 Then
                                                    Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35006: No record was inserted when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) inserted " & lNoOfRecords.ToString & " records.")
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                            End If

                                            ' Calculate credit and debitvouchers
                                            If dBankAmount <= 0 Then
                                                ' A zero or negative bank amount counts as debit and
                                                ' a positive one as credit, both by absolute value.
                                                ' For example, -5000 adds 5000 to dDbVouchSum, and
                                                ' 7500 adds 7500 to dCrVouchSum.
                                                dDbVouchSum = dDbVouchSum + Math.Abs(dBankAmount)
                                            Else
                                                dCrVouchSum = dCrVouchSum + Math.Abs(dBankAmount)
                                            End If

                                            ' An exchange-difference line is added only when the
                                            ' absolute rounding and agio amounts differ. The
                                            ' account is chosen by comparing the two, and the
                                            ' posted amount is their sum negated and scaled. For
                                            ' example, rounding 0 and agio 250 choose sAgioCrAcc
                                            ' and post -2.50. The exchange rate argument is fixed
                                            ' at 1 for this line.
                                            If Not IsEqualAmount(Math.Abs(dRoundingAmount), Math.Abs(dAgioAmount)) Then
                                                lTransNo = lTransNo + 1
                                                sTmp = ""
                                                If dRoundingAmount < Math.Abs(dAgioAmount) Then
                                                    sTmp = sAgioCrAcc
                                                Else
                                                    sTmp = sAgioDbAcc
                                                End If

                                                ' The account in sTmp is passed both as the posting
                                                ' account and as the line text.
                                                sSQL = Visma_PostGLIncoming(sVismaDatabase, nCurrentWaBndNo, lTransNo, dVoucherNo, iVoucherType, sGLDate, sTmp, (dRoundingAmount + dAgioAmount) / -100, sCurrCurrencyNo, sPrevAccount, sDimensions, sUser, sTmp, dSalesRate, 1, iLocalCurrencyNo, dAgioAmount, dConSalesRate, dConExchangeRate, iConCurrencyNo, dConAgioAmount, 0)
                                                oMyDalUpdate.SQL = sSQL
                                                If oMyDalUpdate.ExecuteNonQuery Then
                                                    If oMyDalUpdate.RecordsAffected = 0 Then
                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35006: No record was inserted when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) inserted " & lNoOfRecords.ToString & " records.")
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                                End If
                                            End If

                                            'Reset/remove any variables related to rounding of amounts
                                            dRoundingAmount = 0
                                            dBankAmount = 0
                                            dAgioAmount = 0
                                            dConAgioAmount = 0
                                        End If

                                        ' Looks up CurNo for the new currency before matching.
                                        ' This runs before 366, so it queries the previous
                                        ' client's database; a new client reloads the currency at
                                        ' 407.
                                        If bNewISOCurrencyWasCreated Then
                                            bNewISOCurrencyWasCreated = False
                                            ' sTestCurrency moves on only here, so the next
                                            ' invoice's currency is compared with this one. A
                                            ' currency on the very first invoice is never tested
                                            ' here.
                                            sTestCurrency = oPayment.MON_InvoiceCurrency

                                            ' Single quotes in the ISO code are doubled so that
                                            ' the value stays inside the SQL string literal.
                                            ' Account numbers, references and the user name are
                                            ' quoted the same way elsewhere.
                                            sSQL = "SELECT CurNo FROM " & sVismaDatabase & ".dbo.Cur WHERE ISO = '" & Replace(oPayment.MON_InvoiceCurrency, "'", "''") & "'"
                                            oMyDal.SQL = sSQL

                                            If oMyDal.Reader_Execute Then
                                                If oMyDal.Reader_HasRows Then
                                                    Do While oMyDal.Reader_ReadRecord
                                                        sCurrCurrencyNo = oMyDal.Reader_GetString("CurNo")
                                                    Loop
                                                End If

                                                ' The ISO code must map to exactly one currency row;
                                                ' none or several raise 35209.
                                                If oMyDal.Reader_Count <> 1 Then
                                                    Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                            End If
                                            oMyDal.Reader_Close()
                                            bNewISOCurrencyWasCreated = False
                                        End If

                                        ' A change of receiving account reloads all rules. A new
                                        ' client number closes the open batch first and opens a
                                        ' new one later at 1055. The same client with another
                                        ' account keeps the batch and reloads only the
                                        ' definitions, series and voucher number.
                                        If bNewWaBndWAsCreated Then
                                            ' bMatchOnAccountAmount starts False for each reload
                                            ' and is set again only by the definitions read below.
                                            bMatchOnAccountAmount = False
                                            sClientNo = oPayment.VB_ClientNo
                                            ' The database is looked up again on every account
                                            ' change, even when the client stays the same, and all
                                            ' reads below use the result.
                                            sVismaDatabase = Visma_FindDatabaseName(sClientNo)
                                            ' A client change closes the open batch in the old
                                            ' database before anything is read from the new one.
                                            ' On the first invoice no batch is open yet, so only
                                            ' the new-batch flag and the client lookups follow.
                                            If sClientNo <> sOldClientNo Then
                                                If bWaBndOpen Then
                                                    sSQL = ""
                                                    ' Closing a batch updates its header and clears the
                                                    ' debit and credit totals. NxtVoNo of the OCR series
                                                    ' is then moved past dVoucherNo in a separate
                                                    ' transaction on oMyDal2.
                                                    sSQL = Visma_CreateWaBndUpdate(oMyDal, sWaBndDatabase, sWaBndDescr, sWaBndDate, nCurrentWaBndNo)
                                                    oMyDalUpdate.SQL = sSQL
                                                    If oMyDalUpdate.ExecuteNonQuery Then
                                                        If oMyDalUpdate.RecordsAffected = 0 Then
                                                            Throw New Exception("Visma_UpdateStatusToPosted" & vbCrLf & "35006: The record was not updated when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) updated " & oMyDalUpdate.RecordsAffected.ToString & " records.")
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                                    End If
                                                    dDbVouchSum = 0
                                                    dCrVouchSum = 0

                                                    oMyDal2.TEST_UseCommitFromOutside = True
                                                    ' The series update runs on oMyDal2 inside its own
                                                    ' transaction, apart from the line inserts on
                                                    ' oMyDalUpdate. It is committed only after the row
                                                    ' count has been confirmed.
                                                    oMyDal2.TEST_BeginTrans()
                                                    ' NxtVoNo becomes dVoucherNo + 1, e.g. 5000 leaves
                                                    ' 5001. The database, the value written and the
                                                    ' series go into aWaBndInfo so the Catch block can
                                                    ' write back one less, here 5000.
                                                    sSQL = "UPDATE " & sWaBndDatabase & ".dbo.VoSr SET NxtVoNo = " & Trim(Str(dVoucherNo + 1)) & ", ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & Replace(sUser, "'", "''") & "' WHERE VoSrNo = " & sOCRVoSr
                                                    oMyDal2.SQL = sSQL
                                                    If oMyDal2.ExecuteNonQuery Then
                                                        ' Exactly one VoSr row must change. Any other count
                                                        ' rolls back and raises 35006.
                                                        If oMyDal2.RecordsAffected <> 1 Then
                                                            ' The throw comes before the aWaBndInfo entry is
                                                            ' added, so the Catch block will not try to step
                                                            ' this series back.
                                                            oMyDal2.TEST_Rollback()
                                                            Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments35006: The record was not updated when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) updated " & oMyDal2.RecordsAffected.ToString & " records.")
                                                        End If
                                                        oMyDal2.TEST_CommitTrans()
                                                        oMyDal2.TEST_UseCommitFromOutside = False
                                                        iWaBndInfoCount = iWaBndInfoCount + 1
                                                        ' ReDim Preserve can grow only the last dimension,
                                                        ' so log entries are columns and their three fields
                                                        ' are rows.
                                                        ReDim Preserve aWaBndInfo(2, iWaBndInfoCount)
                                                        aWaBndInfo(0, iWaBndInfoCount) = sWaBndDatabase
                                                        ' The value is logged as text and read back with Val
                                                        ' in the Catch block. The series number is logged as
                                                        ' well, because sOCRVoSr is overwritten when the
                                                        ' next client's settings are read.
                                                        aWaBndInfo(1, iWaBndInfoCount) = Trim(Str(dVoucherNo + 1))
                                                        aWaBndInfo(2, iWaBndInfoCount) = sOCRVoSr
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal2.ErrorMessage)
                                                    End If
                                                    bWaBndOpen = False
                                                End If

                                                ' This only flags the batch. The WaBnd row is
                                                ' inserted at 1055, after the first invoice for this
                                                ' client has been matched.
                                                bNewWaBnd = True
                                                ' From here on the new client's batch is the one to
                                                ' open, and the next client change is judged against
                                                ' this client number.
                                                sOldClientNo = sClientNo

                                                ' The currency number is read again from the new
                                                ' client's database, because any currency lookup
                                                ' earlier for this invoice ran against the previous
                                                ' client's database.
                                                sSQL = "SELECT CurNo FROM " & sVismaDatabase & ".dbo.Cur WHERE ISO = '" & Replace(oPayment.MON_InvoiceCurrency, "'", "''") & "'"
                                                oMyDal.SQL = sSQL
                                                If oMyDal.Reader_Execute Then
                                                    If oMyDal.Reader_HasRows Then
                                                        Do While oMyDal.Reader_ReadRecord
                                                            sCurrCurrencyNo = oMyDal.Reader_GetString("CurNo")
                                                        Loop
                                                    End If
                                                    If oMyDal.Reader_Count <> 1 Then
                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                End If
                                                oMyDal.Reader_Close()

                                                ' The LEFT JOIN keeps the firm row when AgioVoTp has
                                                ' no matching voucher type, so DbAc and CrAc can
                                                ' come back empty. Cur and ConCur go through CInt,
                                                ' so they must be numeric.
                                                sSQL = "SELECT v.DbAc, v.CrAc, f.OCRVoSr, f.Cur, f.ConCur FROM " & sVismaDatabase & ".dbo.FrmData f LEFT JOIN " & sVismaDatabase & ".dbo.VoTp v ON f.AgioVoTp = v.VoTpNo WHERE f.PK = 1"
                                                oMyDal.SQL = sSQL
                                                If oMyDal.Reader_Execute Then
                                                    If oMyDal.Reader_HasRows Then
                                                        Do While oMyDal.Reader_ReadRecord
                                                            ' The OCR series read here supplies the voucher
                                                            ' number and type, the SrNo of the new batch, and
                                                            ' the target of the series update when the batch
                                                            ' closes.
                                                            sOCRVoSr = oMyDal.Reader_GetString("OCRVoSr")
                                                            iLocalCurrencyNo = CInt(oMyDal.Reader_GetString("Cur"))
                                                            iConCurrencyNo = CInt(oMyDal.Reader_GetString("ConCur"))
                                                            sAgioDbAcc = oMyDal.Reader_GetString("DbAc")
                                                            sAgioCrAcc = oMyDal.Reader_GetString("CrAc")
                                                        Loop
                                                    End If
                                                    If oMyDal.Reader_Count <> 1 Then
                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                End If
                                                oMyDal.Reader_Close()

                                                ' The local currency type read here decides at 1124
                                                ' whether a rate is divided by 100.
                                                sSQL = "SELECT CurTp, ISO FROM " & sVismaDatabase & ".dbo.Cur WHERE CurNo = " & iLocalCurrencyNo
                                                oMyDal.SQL = sSQL
                                                If oMyDal.Reader_Execute Then
                                                    If oMyDal.Reader_HasRows Then
                                                        Do While oMyDal.Reader_ReadRecord
                                                            iLocalCurrencyType = CInt(oMyDal.Reader_GetString("CurTp"))
                                                            sLocalCurrencyISO = oMyDal.Reader_GetString("ISO")
                                                        Loop
                                                    End If
                                                    If oMyDal.Reader_Count <> 1 Then
                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                End If
                                                oMyDal.Reader_Close()

                                                ' A new client always fetches fresh rates, from its
                                                ' own database, before its first line.
                                                bNewExchangeRate = True
                                                bContraCurrency = False
                                                ' Contra currency handling is switched on only when
                                                ' ConCur is greater than 0.
                                                If iConCurrencyNo > 0 Then
                                                    bContraCurrency = True
                                                    sSQL = "SELECT CurTp, ISO FROM " & sVismaDatabase & ".dbo.Cur WHERE CurNo = " & iConCurrencyNo
                                                    oMyDal.SQL = sSQL
                                                    If oMyDal.Reader_Execute Then
                                                        If oMyDal.Reader_HasRows Then
                                                            Do While oMyDal.Reader_ReadRecord
                                                                iConCurrencyType = CInt(oMyDal.Reader_GetString("CurTp"))
                                                                sConCurrencyISO = oMyDal.Reader_GetString("ISO")
                                                            Loop
                                                        End If
                                                        If oMyDal.Reader_Count <> 1 Then
                                                            Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                    End If
                                                    oMyDal.Reader_Close()
                                                Else
                                                    bContraCurrency = False
                                                End If
                                            Else
                                                ' Same client, new receiving account: the open batch
                                                ' continues. Only the definitions, series range and
                                                ' voucher number are read again below.
                                                bNewWaBnd = False
                                            End If

                                            ' Both flags are reset before the distinct-settings
                                            ' queries count this account's rows.
                                            bFactComp = False
                                            bMoreThanOneDef = False
                                            ' The DISTINCT list holds only posting settings, not
                                            ' reference layouts. Several definitions for one
                                            ' account with different layouts therefore count as
                                            ' one row. A second row appears only when settings
                                            ' such as DeviationAc or BankAcc differ. FactComp
                                            ' definitions with CidCode 1 take precedence over
                                            ' FirmB and FirmP.
                                            sSQL = "SELECT DISTINCT LookupInCustTr, DeviationAmount, DeviationAc, BankVocherPerDate, BankVocherPerArchiveRef, BankVocherPerTransRef, EFTErrorAcc, BankAcc FROM " & sVismaDatabase & ".dbo.BB_RemitCIDDef WHERE Origin like 'FactComp' AND (Replace(Replace(Replace(BankAccount, ' ', ''), '.', ''), '-', '') = '" & Trim(Replace(oPayment.I_Account, "'", "''")) & "') AND CidCode = 1"
                                            oMyDal.SQL = sSQL
                                            If oMyDal.Reader_Execute Then
                                                If oMyDal.Reader_HasRows Then
                                                    ' The rows are walked without being used; only
                                                    ' Reader_Count is checked afterwards.
                                                    Do While oMyDal.Reader_ReadRecord
                                                    Loop
                                                End If
                                                ' Example: two FactComp rows with CidCode 1 that
                                                ' differ only in DeviationAc give two distinct rows.
                                                ' bMoreThanOneDef is then set, and the run stops
                                                ' with 35272.
                                                If oMyDal.Reader_Count > 0 Then
                                                    bFactComp = True
                                                    If oMyDal.Reader_Count > 1 Then bMoreThanOneDef = True
                                                Else
                                                    bFactComp = False
                                                    ' The reader is closed before oMyDal runs the FirmB
                                                    ' and FirmP query.
                                                    oMyDal.Reader_Close()
                                                    ' Stored account numbers are compared with spaces,
                                                    ' dots and hyphens stripped, while I_Account is only
                                                    ' trimmed. For example, stored "1234.56.78901"
                                                    ' matches I_Account "12345678901". PostGiro is
                                                    ' checked as well.
                                                    sSQL = "SELECT DISTINCT DeviationAmount, DeviationAc, BankVocherPerDate, BankVocherPerArchiveRef, BankVocherPerTransRef, EFTErrorAcc, BankAcc FROM " & sVismaDatabase & ".dbo.BB_RemitCIDDef WHERE ((Origin like 'FirmB') OR (Origin like 'FirmP')) AND (Replace(Replace(Replace(BankAccount, ' ', ''), '.', ''), '-', '') = '" & Trim(Replace(oPayment.I_Account, "'", "''")) & "' or Replace(Replace(Replace(PostGiro, ' ', ''), '.', ''), '-', '') = '" & Trim(Replace(oPayment.I_Account, "'", "''")) & "')"
                                                    oMyDal.SQL = sSQL
                                                    If oMyDal.Reader_Execute Then
                                                        If oMyDal.Reader_HasRows Then
                                                            Do While oMyDal.Reader_ReadRecord
                                                            Loop
                                                        End If
                                                        If oMyDal.Reader_Count > 0 Then
                                                            If oMyDal.Reader_Count > 1 Then bMoreThanOneDef = True
                                                            bFactComp = False
                                                        Else
                                                            ' If the receiving account has no definition at all,
                                                            ' the run stops with 35251.
                                                            Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35251: " & LRS(35251, oPayment.I_Account) & vbCrLf & LRS(35252) & vbCrLf & sSQL & vbCrLf & vbCrLf & LRS(35253) & " " & oMyDal.Reader_Count.ToString & " records.")
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                    End If
                                                    oMyDal.Reader_Close()
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                            End If
                                            oMyDal.Reader_Close()

                                            ' Conflicting settings for one account are not
                                            ' resolved. Every distinct row is listed in the
                                            ' message and the run stops with 35272.
                                            If bMoreThanOneDef Then
                                                If bFactComp Then
                                                    sSQL = "SELECT LookupInCustTr, BankName, DeviationAmount, DeviationAc, BankVocherPerDate, BankVocherPerArchiveRef, BankVocherPerTransRef, EFTErrorAcc, BankAcc FROM " & sVismaDatabase & ".dbo.BB_RemitCIDDef WHERE Origin like 'FactComp' AND (Replace(Replace(Replace(BankAccount, ' ', ''), '.', ''), '-', '') = '" & Trim(Replace(oPayment.I_Account, "'", "''")) & "') AND CidCode = 1"
                                                Else
                                                    sSQL = "SELECT LookupInCustTr, BankName, DeviationAmount, DeviationAc, BankVocherPerDate, BankVocherPerArchiveRef, BankVocherPerTransRef, EFTErrorAcc, BankAcc FROM " & sVismaDatabase & ".dbo.BB_RemitCIDDef WHERE ((Origin like 'FirmB') OR (Origin like 'FirmP')) AND (Replace(Replace(Replace(BankAccount, ' ', ''), '.', ''), '-', '') = '" & Trim(Replace(oPayment.I_Account, "'", "''")) & "' or Replace(Replace(Replace(PostGiro, ' ', ''), '.', ''), '-', '') = '" & Trim(Replace(oPayment.I_Account, "'", "''")) & "')"
                                                End If
                                                oMyDal.SQL = sSQL
                                                If oMyDal.Reader_Execute Then
                                                    If oMyDal.Reader_HasRows Then
                                                        ' Each conflicting row adds its deviation account,
                                                        ' its three per-voucher flags, its bank account, its
                                                        ' EFT error account and its bank name, each behind a
                                                        ' localized label. The message therefore shows where
                                                        ' the settings disagree.
                                                        sTmp = ""
                                                        Do While oMyDal.Reader_ReadRecord
                                                            sTmp = sTmp & LRS(35268) & " " & oMyDal.Reader_GetString("DeviationAc").ToString & " "
                                                            sTmp = sTmp & LRS(35269) & " " & oMyDal.Reader_GetString("BankVocherPerDate").ToString & "," & oMyDal.Reader_GetString("BankVocherPerArchiveRef").ToString & "," & oMyDal.Reader_GetString("BankVocherPerTransRef").ToString & " "
                                                            sTmp = sTmp & LRS(35270) & " " & oMyDal.Reader_GetString("BankAcc") & " "
                                                            sTmp = sTmp & LRS(35271) & " " & oMyDal.Reader_GetString("EFTErrorAcc") & " "
                                                            sTmp = sTmp & LRS(17505) & " " & oMyDal.Reader_GetString("BankName") & " "
                                                        Loop
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                End If
                                                ' sSQL is cleared so that the Catch block leaves the
                                                ' listing query out of the message.
                                                sSQL = ""
                                                sTmp = LRS(35272, sVismaDatabase, Trim(oPayment.I_Account)) & vbCrLf & vbCrLf & sTmp
                                                Throw New Exception("VISMA_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35272: " & sTmp)
                                            End If

                                            If bFactComp Then
                                                ' A VoucherSerie equal to the OCR series comes back
                                                ' as 0, which at 741 means no voucher number range
                                                ' is checked for that definition. FirmB and FirmP
                                                ' rows are ordered by Origin, so FirmB definitions
                                                ' come first and are tried first during matching.
                                                sSQL = "SELECT CustomerNo, InvoiceNo, FactoringID, FactID, LeadZeroCust, InvoiceFirst, OnlyCustomerNo, OnlyInvoiceNo, CIDCode, Origin, CASE WHEN VoucherSerie = " & sOCRVoSr & " THEN 0 ELSE VoucherSerie END AS VoucherSerie, BankAcc, RespOpTr, DeviationAmount, DeviationAc, BankVocherPerDate, BankVocherPerArchiveRef, BankVocherPerTransRef, CIDProc, EFTErrorAcc, AdditionalInvoiceNoLength, LengthDigit, MatchRuleInvoiceNo, MatchRuleAccountAmount, LookupInCustTr FROM " & sVismaDatabase & ".dbo.BB_RemitCIDDef WHERE Origin like 'FactComp' AND (Replace(Replace(Replace(BankAccount, ' ', ''), '.', ''), '-', '') = '" & Trim(Replace(oPayment.I_Account, "'", "''")) & "') AND CidCode = 1"
                                            Else
                                                ' Only this query has an ORDER BY. FactComp rows
                                                ' arrive in whatever order the server returns, and
                                                ' that order decides which definition is tried first
                                                ' and which row gives the account-wide settings.
                                                sSQL = "SELECT CustomerNo, InvoiceNo, FactoringID, FactID, LeadZeroCust, InvoiceFirst, OnlyCustomerNo, OnlyInvoiceNo, CIDCode, Origin, CASE WHEN VoucherSerie = " & sOCRVoSr & " THEN 0 ELSE VoucherSerie END AS VoucherSerie, BankAcc, RespOpTr, DeviationAmount, DeviationAc, BankVocherPerDate, BankVocherPerArchiveRef, BankVocherPerTransRef, CIDProc, EFTErrorAcc, AdditionalInvoiceNoLength, LengthDigit, MatchRuleInvoiceNo, MatchRuleAccountAmount, LookupInCustTr FROM " & sVismaDatabase & ".dbo.BB_RemitCIDDef WHERE ((Origin like 'FirmB') OR (Origin like 'FirmP')) AND (Replace(Replace(Replace(BankAccount, ' ', ''), '.', ''), '-', '') = '" & Trim(Replace(oPayment.I_Account, "'", "''")) & "' or Replace(Replace(Replace(PostGiro, ' ', ''), '.', ''), '-', '') = '" & Trim(Replace(oPayment.I_Account, "'", "''")) & "') ORDER BY Origin ASC"
                                            End If
                                            ' bFactComp is cleared here and set again per row
                                            ' read. It ends True only when the full query returned
                                            ' a FactComp row with CIDCode 1.
                                            bFactComp = False
                                            oMyDal.SQL = sSQL
                                            If oMyDal.Reader_Execute Then
                                                If oMyDal.Reader_HasRows Then
                                                    iCount = 0
                                                    ' Each row read becomes one candidate definition
                                                    ' unless bUseRecord rejects it. Only the first row
                                                    ' also sets the account-wide settings and clears the
                                                    ' arrays.
                                                    Do While oMyDal.Reader_ReadRecord
                                                        iCount = iCount + 1
                                                        ' Settings shared by the account come from the first
                                                        ' row only. iBankPerVoucher uses 1 for per
                                                        ' transaction reference, 2 for per archive reference
                                                        ' and 3 for per date, with 2 as the default. This
                                                        ' numbering differs from dVoucherPer at 693.
                                                        If iCount = 1 Then
                                                            bConnectionSet = False
                                                            ' CInt needs numeric text in these flag columns.
                                                            ' Example: BankVocherPerTransRef 0,
                                                            ' BankVocherPerArchiveRef 0 and BankVocherPerDate 1
                                                            ' give iBankPerVoucher 3.
                                                            If CInt(oMyDal.Reader_GetString("BankVocherPerTransRef")) = 1 Then
                                                                iBankPerVoucher = 1
                                                            ElseIf CInt(oMyDal.Reader_GetString("BankVocherPerArchiveRef")) = 1 Then
                                                                iBankPerVoucher = 2
                                                            ElseIf CInt(oMyDal.Reader_GetString("BankVocherPerDate")) = 1 Then
                                                                iBankPerVoucher = 3
                                                            Else
                                                                iBankPerVoucher = 2
                                                            End If
                                                            ' sEFTErrorAcc is cleared at the first row, so the
                                                            ' EFT error account never carries over from the
                                                            ' previous account's definitions.
                                                            sEFTErrorAcc = ""
                                                            ' iCounter and iInvoiceRulesCount restart at -1 so
                                                            ' that the ReDim Preserve at 619 and 703 rebuilds
                                                            ' the arrays from index 0 for this account.
                                                            iCounter = -1
                                                            iInvoiceRulesCount = -1
                                                            Erase aInvoiceNoRules
                                                            iLastInvoiceRuleIndex = -1
                                                            ' sBankAccountNo comes from the first row only.
                                                            ' Later rows with another BankAcc keep their own
                                                            ' value in column 10, which the bank line uses,
                                                            ' while the dimensions follow this first value.
                                                            sBankAccountNo = oMyDal.Reader_GetString("BankAcc")
                                                        End If
                                                        bUseRecord = False
                                                        ' FactComp rows are used only with CIDCode 1, and
                                                        ' using one sets bFactComp. FirmB and FirmP rows are
                                                        ' used as long as no FactComp row has been taken
                                                        ' before them.
                                                        If oMyDal.Reader_GetString("Origin") = "FactComp" Then
                                                            If CInt(oMyDal.Reader_GetString("CIDCode")) = 1 Then
                                                                bUseRecord = True
                                                                bFactComp = True
                                                            Else
                                                                bUseRecord = False
                                                            End If
                                                        Else
                                                            If bFactComp Then
                                                                If EmptyString(sEFTErrorAcc) Or sEFTErrorAcc = "0" Then sEFTErrorAcc = oMyDal.Reader_GetString("EFTErrorAcc")
                                                                bUseRecord = False
                                                                If Not (EmptyString(sEFTErrorAcc) Or sEFTErrorAcc = "0") Then
                                                                    Exit For
                                                                End If
                                                            Else
                                                                bUseRecord = True
                                                            End If
                                                        End If

                                                        If bUseRecord Then
                                                            ' iCounter counts only the rows used, so aCIDDef
                                                            ' columns stay contiguous when rows are skipped.
                                                            iCounter = iCounter + 1
                                                            ' iLastInvoiceRuleIndex ends as the last definition
                                                            ' with a non-empty InvoiceNo or
                                                            ' AdditionalInvoiceNoLength. It selects the
                                                            ' definition used after a successful AutoMatch at
                                                            ' 1315.
                                                            If Not EmptyString(oMyDal.Reader_GetString("InvoiceNo")) Then
                                                                iLastInvoiceRuleIndex = iCounter
                                                                ' InvoiceNo holds a length. A length above 0 becomes
                                                                ' an AutoMatch invoice rule only when
                                                                ' MatchRuleInvoiceNo is 1 and the same length is not
                                                                ' already listed. aInvoiceNoRules keeps the length
                                                                ' in row 0 and the definition index in row 1.
                                                                If CDbl(oMyDal.Reader_GetString("InvoiceNo")) > 0 Then
                                                                    bAddRule = True
                                                                    If CInt(oMyDal.Reader_GetString("MatchRuleInvoiceNo")) = 1 Then
                                                                        If iInvoiceRulesCount > -1 Then
                                                                            For iCount2 = 0 To UBound(aInvoiceNoRules, 2)
                                                                                ' Lengths are compared as numbers, so "06" and "6"
                                                                                ' count as the same rule.
                                                                                If aInvoiceNoRules(0, iCount2) = CDbl(oMyDal.Reader_GetString("InvoiceNo").Trim) Then
                                                                                    bAddRule = False
                                                                                    Exit For
                                                                                End If
                                                                            Next iCount2
                                                                        End If
                                                                    Else
                                                                        bAddRule = False
                                                                    End If
                                                                    If bAddRule Then
                                                                        iInvoiceRulesCount = iInvoiceRulesCount + 1
                                                                        ReDim Preserve aInvoiceNoRules(1, iInvoiceRulesCount)
                                                                        aInvoiceNoRules(0, iInvoiceRulesCount) = CDbl(oMyDal.Reader_GetString("InvoiceNo").Trim)
                                                                        aInvoiceNoRules(1, iInvoiceRulesCount) = iCounter
                                                                    End If
                                                                End If
                                                            End If
                                                            ' AdditionalInvoiceNoLength adds a second invoice
                                                            ' length under the same rules as above.
                                                            If Not EmptyString(oMyDal.Reader_GetString("AdditionalInvoiceNoLength")) Then
                                                                iLastInvoiceRuleIndex = iCounter
                                                                ' Once the column is not empty, both this CInt and
                                                                ' the CDbl above need numeric text in it.
                                                                If CInt(oMyDal.Reader_GetString("AdditionalInvoiceNoLength")) > 0 Then
                                                                    bAddRule = True
                                                                    If CInt(oMyDal.Reader_GetString("MatchRuleInvoiceNo")) = 1 Then
                                                                        If iInvoiceRulesCount > -1 Then
                                                                            For iCount2 = 0 To UBound(aInvoiceNoRules, 2)
                                                                                If aInvoiceNoRules(0, iCount2) = CDbl(oMyDal.Reader_GetString("AdditionalInvoiceNoLength").Trim) Then
                                                                                    bAddRule = False
                                                                                    Exit For
                                                                                End If
                                                                            Next iCount2
                                                                        End If
                                                                    Else
                                                                        bAddRule = False
                                                                    End If
                                                                    If bAddRule Then
                                                                        iInvoiceRulesCount = iInvoiceRulesCount + 1
                                                                        ReDim Preserve aInvoiceNoRules(1, iInvoiceRulesCount)
                                                                        aInvoiceNoRules(0, iInvoiceRulesCount) = CDbl(oMyDal.Reader_GetString("AdditionalInvoiceNoLength").Trim)
                                                                        aInvoiceNoRules(1, iInvoiceRulesCount) = iCounter
                                                                    End If
                                                                End If
                                                            End If
                                                            ' One definition with MatchRuleAccountAmount 1 is
                                                            ' enough to switch the account-and-amount search on
                                                            ' for the whole receiving account.
                                                            If CInt(oMyDal.Reader_GetString("MatchRuleAccountAmount")) = 1 Then bMatchOnAccountAmount = True

                                                            ' CBool accepts "True" or "False" as well as
                                                            ' numbers, where any non-zero value is True, so
                                                            ' these flag columns may hold either form. Any other
                                                            ' text throws.
                                                            bInvoiceFirst = CBool(oMyDal.Reader_GetString("InvoiceFirst"))
                                                            ' CDbl needs numeric text in FactoringID, CustomerNo
                                                            ' and InvoiceNo, so every used row must hold numbers
                                                            ' in these three columns.
                                                            dFactoringID = CDbl(oMyDal.Reader_GetString("FactoringID"))
                                                            dCustomerNoLength = CDbl(oMyDal.Reader_GetString("CustomerNo"))
                                                            dInvoiceNoLength = CDbl(oMyDal.Reader_GetString("InvoiceNo"))
                                                            bOnlyCustomerNo = CBool(oMyDal.Reader_GetString("OnlyCustomerNo"))
                                                            bOnlyInvoiceNo = CBool(oMyDal.Reader_GetString("OnlyInvoiceNo"))
                                                            bLengthDigit = CBool(oMyDal.Reader_GetString("LengthDigit"))
                                                            ' These zeroes are applied before the start
                                                            ' positions are derived, so a switched-off part adds
                                                            ' no width.
                                                            If bOnlyCustomerNo Then dInvoiceNoLength = 0
                                                            If bOnlyInvoiceNo Then dCustomerNoLength = 0
                                                            sTmp = oMyDal.Reader_GetString("FactID")
                                                            ' FactID "customer start;invoice start" overrides
                                                            ' the derived positions, e.g. "3;10" gives customer
                                                            ' start 3 and invoice start 10. "0;0" sets all
                                                            ' lengths and starts to 0, which lets the definition
                                                            ' accept references of any length at 868.
                                                            If Not EmptyString(sTmp) And InStr(1, sTmp, ";") > 0 Then
                                                                If sTmp = "0;0" Then
                                                                    dCustomerStart = 0
                                                                    dCustomerNoLength = 0
                                                                    dInvoiceStart = 0
                                                                    dInvoiceNoLength = 0
                                                                Else
                                                                    dCustomerStart = CDbl(xDelim(oMyDal.Reader_GetString("FactID"), ";", 1))
                                                                    dInvoiceStart = CDbl(xDelim(oMyDal.Reader_GetString("FactID"), ";", 2))
                                                                End If
                                                            Else
                                                                ' Without FactID the two parts follow each other,
                                                                ' separated by FactoringID positions. Example:
                                                                ' customer length 5, invoice length 6, FactoringID
                                                                ' 0, customer first gives customer start 1 and
                                                                ' invoice start 6.
                                                                If bInvoiceFirst Then
                                                                    dCustomerStart = dInvoiceNoLength + 1 + dFactoringID
                                                                    dInvoiceStart = 1
                                                                Else
                                                                    dCustomerStart = 1
                                                                    dInvoiceStart = dCustomerNoLength + 1 + dFactoringID
                                                                End If
                                                            End If
                                                            ' Example: OnlyCustomerNo with FactID "1;8" still
                                                            ' ends with invoice start 0 and invoice length 0,
                                                            ' because these zeroes are applied after FactID.
                                                            If bOnlyCustomerNo Then
                                                                dInvoiceNoLength = 0
                                                                dInvoiceStart = 0
                                                            End If
                                                            If bOnlyInvoiceNo Then
                                                                dCustomerNoLength = 0
                                                                dCustomerStart = 0
                                                            End If
                                                            ' Total length is the start of the later part plus
                                                            ' its length, which counts one position past its
                                                            ' last digit. LengthDigit adds one more. In the
                                                            ' example above, 6 + 6 gives 12, or 13 with
                                                            ' LengthDigit.
                                                            If dInvoiceStart > dCustomerStart Then
                                                                dTotalLength = dInvoiceStart + dInvoiceNoLength
                                                            Else
                                                                ' Example with only a customer part of length 9
                                                                ' starting at 1: the invoice start is 0, so the
                                                                ' total is 1 + 9 = 10, and only a 10-character
                                                                ' reference fits this definition.
                                                                dTotalLength = dCustomerStart + dCustomerNoLength
                                                            End If
                                                            ' dVoucherPer goes into column 14: 2 for per
                                                            ' transaction reference, 1 for per archive
                                                            ' reference, 0 otherwise.
                                                            If CBool(oMyDal.Reader_GetString("BankVocherPerTransRef")) Then
                                                                dVoucherPer = 2
                                                            ElseIf CBool(oMyDal.Reader_GetString("BankVocherPerArchiveRef")) Then
                                                                dVoucherPer = 1
                                                            Else
                                                                dVoucherPer = 0
                                                            End If
                                                            dVoucherSerie = CDbl(oMyDal.Reader_GetString("VoucherSerie"))
                                                            If bLengthDigit Then dTotalLength = dTotalLength + 1

                                                            ' Layout of aCIDDef per definition: 0 customer
                                                            ' length, 1 invoice length, 2 customer start, 3
                                                            ' invoice start, 4 total reference length, 5 voucher
                                                            ' series (0 = none), 6 and 7 first and last voucher
                                                            ' number, 8 and 9 their digit counts, 10 bank
                                                            ' account, 11 RespOpTr, 12 deviation tolerance in
                                                            ' major units, 13 deviation account, 14 voucher-per
                                                            ' code, 15 origin, 16 CIDProc, 17 EFT error account,
                                                            ' 18 LookupInCustTr. Every column goes through CDbl,
                                                            ' so each value read must be numeric.
                                                            ReDim Preserve aCIDDef(18, iCounter)
                                                            aCIDDef(0, iCounter) = dCustomerNoLength
                                                            aCIDDef(1, iCounter) = dInvoiceNoLength
                                                            aCIDDef(2, iCounter) = dCustomerStart
                                                            aCIDDef(3, iCounter) = dInvoiceStart
                                                            aCIDDef(4, iCounter) = dTotalLength
                                                            aCIDDef(5, iCounter) = dVoucherSerie
                                                            ' CDbl makes BankAcc a number, so leading zeros are
                                                            ' gone when the bank line passes it back through Str
                                                            ' and Trim; for example, "01920" is posted as 1920.
                                                            aCIDDef(10, iCounter) = CDbl(oMyDal.Reader_GetString("BankAcc"))
                                                            aCIDDef(11, iCounter) = CDbl(oMyDal.Reader_GetString("RespOpTr"))
                                                            aCIDDef(12, iCounter) = CDbl(oMyDal.Reader_GetString("DeviationAmount"))
                                                            aCIDDef(13, iCounter) = CDbl(oMyDal.Reader_GetString("DeviationAc"))
                                                            aCIDDef(14, iCounter) = dVoucherPer
                                                            If oMyDal.Reader_GetString("Origin") = "FirmB" Then
                                                                dOrigin = 0
                                                            ElseIf oMyDal.Reader_GetString("Origin") = "FirmP" Then
                                                                dOrigin = 1
                                                            Else
                                                                dOrigin = 2
                                                            End If
                                                            aCIDDef(15, iCounter) = dOrigin
                                                            ' CIDProc is kept only for the text of the bank
                                                            ' line.
                                                            aCIDDef(16, iCounter) = CDbl(oMyDal.Reader_GetString("CIDProc"))
                                                            aCIDDef(17, iCounter) = CDbl(oMyDal.Reader_GetString("EFTErrorAcc"))
                                                            aCIDDef(18, iCounter) = CDbl(oMyDal.Reader_GetString("LookupInCustTr"))
                                                            ' When several definitions apply, the EFT error
                                                            ' account of the last row read is used for unmatched
                                                            ' invoices.
                                                            sEFTErrorAcc = oMyDal.Reader_GetString("EFTErrorAcc").Trim
                                                        End If
                                                    Loop
                                                    oMyDal.Reader_Close()
                                                Else
                                                    Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35006: " & LRS(35251, oPayment.I_Account) & vbCrLf & LRS(35252) & vbCrLf & sSQL & vbCrLf & vbCrLf & LRS(35253) & " 0 records.")
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                            End If

                                            ' Unmatched invoices are posted with sEFTErrorAcc as
                                            ' their customer number, so an empty value is replaced
                                            ' by "0".
                                            If EmptyString(sEFTErrorAcc) Then sEFTErrorAcc = CStr(0)

                                            ' Now that every row is in, each definition gets its
                                            ' voucher number range in columns 6 to 9.
                                            If Not Array_IsEmpty(aCIDDef) Then
                                                For iCounter = 0 To UBound(aCIDDef, 2)
                                                    ' The series range is loaded only for definitions
                                                    ' with their own voucher series. The others get 0 in
                                                    ' columns 6 to 9, which at 848 puts every invoice
                                                    ' number in range.
                                                    If aCIDDef(5, iCounter) > 0 Then
                                                        sSQL = "SELECT FstVoNo, LstVoNo FROM " & sVismaDatabase & ".dbo.VoSr WHERE VoSrNo = " & Trim(Str(aCIDDef(5, iCounter)))
                                                        oMyDal.SQL = sSQL
                                                        If oMyDal.Reader_Execute Then
                                                            If oMyDal.Reader_HasRows Then
                                                                Do While oMyDal.Reader_ReadRecord
                                                                    ' Only numeric bounds are taken. They feed the
                                                                    ' exclusive range test applied to the invoice number
                                                                    ' during matching.
                                                                    If IsNumeric(oMyDal.Reader_GetString("FstVoNo")) Then aCIDDef(6, iCounter) = CDbl(oMyDal.Reader_GetString("FstVoNo"))
                                                                    If IsNumeric(oMyDal.Reader_GetString("LstVoNo")) Then aCIDDef(7, iCounter) = CDbl(oMyDal.Reader_GetString("LstVoNo"))
                                                                    ' Columns 8 and 9 hold the digit counts of the
                                                                    ' bounds, e.g. FstVoNo 1000 gives 4.
                                                                    aCIDDef(8, iCounter) = CStr(aCIDDef(6, iCounter)).Trim.Length
                                                                    aCIDDef(9, iCounter) = CStr(aCIDDef(7, iCounter)).Trim.Length
                                                                Loop
                                                            End If
                                                            If oMyDal.Reader_Count <> 1 Then
                                                                Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                                            End If
                                                        Else
                                                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                        End If
                                                        oMyDal.Reader_Close()
                                                    Else
                                                        aCIDDef(6, iCounter) = 0
                                                        aCIDDef(7, iCounter) = 0
                                                        aCIDDef(8, iCounter) = 0
                                                        aCIDDef(9, iCounter) = 0
                                                    End If
                                                Next iCounter
                                            End If

                                            ' The OCR series supplies the voucher number and
                                            ' voucher type for the batch. When LstVoNo is set and
                                            ' NxtVoNo has passed it, the series is used up and
                                            ' 35291 stops the run.
                                            sSQL = "SELECT Nm, NxtVoNo, VoTp, LstVoNo, Nm FROM " & sVismaDatabase & ".dbo.VoSr WHERE VoSrNo = " & sOCRVoSr
                                            oMyDal.SQL = sSQL
                                            If oMyDal.Reader_Execute Then
                                                If oMyDal.Reader_HasRows Then
                                                    Do While oMyDal.Reader_ReadRecord
                                                        ' Example: LstVoNo 5999 with NxtVoNo 6000 stops the
                                                        ' run with 35291, while LstVoNo 0 means no upper
                                                        ' limit is checked.
                                                        If CDbl(oMyDal.Reader_GetString("LstVoNo")) > 0 Then
                                                            If CDbl(oMyDal.Reader_GetString("NxtVoNo")) > CDbl(oMyDal.Reader_GetString("LstVoNo")) Then
                                                                Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35291: " & LRS(35291, oMyDal.Reader_GetString("Nm"), oMyDal.Reader_GetString("NxtVoNo")))
                                                            End If
                                                        End If
                                                        dVoucherNo = CDbl(oMyDal.Reader_GetString("NxtVoNo"))
                                                        ' The voucher type of the OCR series is passed to
                                                        ' every line written until the next reload.
                                                        iVoucherType = CInt(oMyDal.Reader_GetString("VoTp"))
                                                    Loop
                                                End If
                                                If oMyDal.Reader_Count <> 1 Then
                                                    Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                            End If
                                            oMyDal.Reader_Close()
                                        End If

                                        '----------------- Start CUSTOMER/INVOICE MATCHING -----------------
                                        oInvoice.Unique_Id = Trim(oInvoice.Unique_Id)
                                        ' bCIDDefFound stays False only when no definition layout
                                        ' fits the reference, and the one-time warning after
                                        ' posting relies on it.
                                        bCIDDefFound = False
                                        If Not Array_IsEmpty(aCIDDef) Then
                                            ' bDoublePayment is cleared once per invoice, before
                                            ' both rounds, so it records a fallback hit for this
                                            ' invoice only.
                                            bDoublePayment = False
                                            iRound = 1
                                            ' Matching runs at most two rounds over all
                                            ' definitions, and the first hit ends both loops.
                                            ' Round 1 needs an exact hit on one of: the invoice
                                            ' number (with the customer number when the layout has
                                            ' one), the customer number plus amount, or the whole
                                            ' reference as CID. Round 2 drops the invoice number
                                            ' and takes the open item with the earliest due date
                                            ' for the customer.
                                            Do
                                                If iRound = 1 Then
                                                    bSecondRound = False
                                                Else
                                                    bSecondRound = True
                                                End If
                                                For iCounter = 0 To UBound(aCIDDef, 2)
                                                    bMatchingOK = False
                                                    dInvoiceNo = 0
                                                    dCustomerNo = 0
                                                    ' R1 to R6 start at "0" and R7 to R12 at "" for each
                                                    ' definition tried, so a miss leaves numeric zeros
                                                    ' and empty texts for the unmatched line.
                                                    sR1 = "0"
                                                    sR2 = "0"
                                                    sR3 = "0"
                                                    sR4 = "0"
                                                    sR5 = "0"
                                                    sR6 = "0"
                                                    sR7 = ""
                                                    sR8 = ""
                                                    sR9 = ""
                                                    sR10 = ""
                                                    sR11 = ""
                                                    sR12 = ""
                                                    ' For import format 1153 with REF_Bank2 "3", the
                                                    ' reference is matched directly against InvoNo and
                                                    ' the amount. A miss sets iRound to 2, so the
                                                    ' increment at 985 ends the Do loop after this pass
                                                    ' and no second round follows.
                                                    If oBabel.ImportFormat = 1153 And oPayment.REF_Bank2 = "3" Then
                                                        ' bCIDDefFound is set here without a length test, so
                                                        ' such references never raise the unknown-reference
                                                        ' warning. bSearch stays False, so the general
                                                        ' search below is skipped.
                                                        bCIDDefFound = True
                                                        bSearch = False
                                                        sSQL = "SELECT * FROM " & sVismaDatabase & ".dbo.OpCustTr WHERE InvoNo = '" & Trim(Replace(oInvoice.Unique_Id, "'", "''")) & "' AND RAm = " & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".")
                                                        oMyDal.SQL = sSQL
                                                        If oMyDal.Reader_Execute Then
                                                            If oMyDal.Reader_HasRows Then
                                                                Do While oMyDal.Reader_ReadRecord
                                                                    ' Each row read is handed to
                                                                    ' Visma_RetrievePostingInfo together with the match
                                                                    ' fields and R1 to R12. A False return stops the run
                                                                    ' with 35306 and puts the query in the message.
                                                                    If Not Visma_RetrievePostingInfo(oMyDal, iRound, oInvoice, dInvoiceAmountFromERP, sMatchID, lJournalNo, sR1, sR2, sR3, sR4, sR5, sR6, sR7, sR8, sR9, sR10, sR11, sR12, sCustomerNo, sFreetext, oPayment.DATE_Payment) Then
                                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & LRS(35306) & vbCrLf & sSQL)
                                                                    End If
                                                                Loop
                                                            End If
                                                            If oMyDal.Reader_Count = 1 Then
                                                                bMatchingOK = True
                                                            Else
                                                                oMyDal.Reader_Close()
                                                                ' Later definitions in this pass take the same
                                                                ' branch, now passing iRound 2 to
                                                                ' Visma_RetrievePostingInfo. bSecondRound stays
                                                                ' False until the pass ends.
                                                                iRound = 2
                                                                dInvoiceNo = 0
                                                                bMatchingOK = False
                                                            End If
                                                        Else
                                                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                        End If
                                                    ElseIf Len(oInvoice.Unique_Id) = aCIDDef(4, iCounter) Then
                                                        If aCIDDef(1, iCounter) > 0 Then
                                                            ' CDbl drops leading zeros, so a part "000123" is
                                                            ' searched as InvoNo '123'.
                                                            dInvoiceNo = CDbl(Mid(oInvoice.Unique_Id, CInt(aCIDDef(3, iCounter)), CInt(aCIDDef(1, iCounter))))
                                                            bUseInvoiceNo = True
                                                            bInRange = False
                                                            ' The bounds are exclusive: with FstVoNo 1000 and
                                                            ' LstVoNo 1999, only 1001 to 1998 count as in range.
                                                            ' An out-of-range invoice number skips this
                                                            ' definition.
                                                            If aCIDDef(6, iCounter) > 0 Or aCIDDef(7, iCounter) > 0 Then
                                                                ' With FstVoNo 0 and LstVoNo 5000, invoice numbers 1
                                                                ' to 4999 are in range: once either bound is set,
                                                                ' both take part in the test.
                                                                If dInvoiceNo > aCIDDef(6, iCounter) And dInvoiceNo < aCIDDef(7, iCounter) Then
                                                                    bInRange = True
                                                                Else
                                                                    bInRange = False
                                                                End If
                                                            Else
                                                                bInRange = True
                                                            End If
                                                            If bInRange Then
                                                                bSearch = True
                                                            Else
                                                                bSearch = False
                                                            End If
                                                            ' In round 2 the invoice number is still cut out and
                                                            ' range-tested, but the search falls back to the
                                                            ' customer number alone.
                                                            If bSecondRound Then bUseInvoiceNo = False
                                                        Else
                                                            ' A layout without an invoice part is always
                                                            ' searched, relying on the customer number or on the
                                                            ' whole reference.
                                                            bSearch = True
                                                            bUseInvoiceNo = False
                                                        End If
                                                    Else
                                                        ' A reference of another length is still searched
                                                        ' when the definition has neither a customer nor an
                                                        ' invoice part. It is then tried as a whole CID in
                                                        ' round 1 and finds nothing in round 2.
                                                        If aCIDDef(0, iCounter) = 0 And aCIDDef(1, iCounter) = 0 Then
                                                            bSearch = True
                                                            bUseInvoiceNo = False
                                                        Else
                                                            bSearch = False
                                                        End If
                                                    End If

                                                    If bSearch Then
                                                        bCIDDefFound = True
                                                        If aCIDDef(0, iCounter) > 0 Then
                                                            ' CDbl drops leading zeros and throws on text that
                                                            ' is not a number, so "00451" is searched as CustNo
                                                            ' '451'.
                                                            dCustomerNo = CDbl(Mid(oInvoice.Unique_Id, CInt(aCIDDef(2, iCounter)), CInt(aCIDDef(0, iCounter))))
                                                            bUseCustomerNo = True
                                                        Else
                                                            bUseCustomerNo = False
                                                        End If
                                                        sWhereUnused = ""
                                                        sWhere = ""
                                                        If bUseInvoiceNo Then
                                                            ' Both numbers go through Str and Trim and are
                                                            ' quoted, since InvoNo and CustNo are compared as
                                                            ' text. For example, invoice 12 and customer 45123
                                                            ' give InvoNo = '12' AND CustNo = '45123'.
                                                            sWhere = " InvoNo = '" & Trim(Str(dInvoiceNo)) & "'"
                                                            If bUseCustomerNo Then sWhere = sWhere & " AND CustNo = '" & Trim(Str(dCustomerNo)) & "'"
                                                        Else
                                                            If iRound = 1 Then
                                                                If bUseCustomerNo Then
                                                                    ' Without an invoice number, round 1 needs the
                                                                    ' customer's open item with exactly the paid amount,
                                                                    ' as formatted by ConvertFromAmountToString. Two
                                                                    ' open items of that amount for the customer give no
                                                                    ' single hit.
                                                                    sWhere = " CustNo = '" & Trim(Str(dCustomerNo)) & "' AND RAm = " & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".")
                                                                Else
                                                                    If Not EmptyString(oInvoice.Unique_Id) Then
                                                                        ' With neither part in the layout, the cleaned
                                                                        ' reference is compared with the CID column as a
                                                                        ' whole.
                                                                        sWhere = " CID = '" & Replace(oInvoice.Unique_Id, "'", "''") & "'"
                                                                    Else
                                                                        ' "1 = 2" makes the query return no rows when there
                                                                        ' is nothing to search on.
                                                                        sWhere = " 1 = 2"
                                                                    End If
                                                                End If
                                                            Else
                                                                If bUseCustomerNo Then
                                                                    sWhere = " CustNo = '" & Trim(Str(dCustomerNo)) & "'"
                                                                Else
                                                                    sWhere = " 1 = 2"
                                                                End If
                                                            End If
                                                        End If
                                                        If iRound = 1 Then
                                                            ' Round 1 reads every hit, and more than one counts
                                                            ' as no match, so round 1 never chooses among
                                                            ' several. Round 2 may then take the earliest due
                                                            ' item for the customer.
                                                            sSQL = "SELECT * FROM " & sVismaDatabase & ".dbo.OpCustTr WHERE" & sWhere & " ORDER BY DueDt"
                                                        Else
                                                            ' TOP 1 with ORDER BY DueDt picks the open item due
                                                            ' first. Match ID and journal number are cleared so
                                                            ' nothing from round 1 carries over.
                                                            sSQL = "SELECT TOP 1 * FROM " & sVismaDatabase & ".dbo.OpCustTr WHERE" & sWhere & " ORDER BY DueDt"
                                                            dInvoiceNo = 0
                                                            sMatchID = ""
                                                            lJournalNo = 0
                                                        End If
                                                        oMyDal.SQL = sSQL
                                                        If oMyDal.Reader_Execute Then
                                                            If oMyDal.Reader_HasRows Then
                                                                ' Every row read is passed on. The result counts as
                                                                ' a match only when the count check below sees
                                                                ' exactly one row.
                                                                Do While oMyDal.Reader_ReadRecord
                                                                    If Not Visma_RetrievePostingInfo(oMyDal, iRound, oInvoice, dInvoiceAmountFromERP, sMatchID, lJournalNo, sR1, sR2, sR3, sR4, sR5, sR6, sR7, sR8, sR9, sR10, sR11, sR12, sCustomerNo, sFreetext, oPayment.DATE_Payment) Then
                                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & LRS(35306) & vbCrLf & sSQL)
                                                                    End If
                                                                Loop
                                                            End If
                                                            ' In round 2 without a customer number the row count
                                                            ' is not checked, so bMatchingOK stays False.
                                                            If Not (iRound = 2 And Not bUseCustomerNo) Then
                                                                If oMyDal.Reader_Count = 1 Then
                                                                    bMatchingOK = True
                                                                Else
                                                                    ' Column 18 holds 0 or 1, so any value above 0.1
                                                                    ' means CustTr is also searched when OpCustTr gives
                                                                    ' no single hit. A single hit there in round 1 sets
                                                                    ' bDoublePayment, which replaces the posting text at
                                                                    ' 1189.
                                                                    If aCIDDef(18, iCounter) > 0.1 Then
                                                                        ' The reader is closed before oMyDal runs the CustTr
                                                                        ' fallback.
                                                                        oMyDal.Reader_Close()
                                                                        If iRound = 1 Then
                                                                            If Not bUseCustomerNo And Not bUseInvoiceNo Then
                                                                                sSQL = "SELECT * FROM " & sVismaDatabase & ".dbo.CustTr WHERE" & sWhere & " ORDER BY DueDt"
                                                                            Else
                                                                                sSQL = "SELECT * FROM " & sVismaDatabase & ".dbo.CustTr WHERE" & sWhere & " ORDER BY DueDt"
                                                                            End If
                                                                        Else
                                                                            sSQL = "SELECT TOP 1 * FROM " & sVismaDatabase & ".dbo.CustTr WHERE" & sWhere & " ORDER BY DueDt"
                                                                        End If
                                                                        oMyDal.SQL = sSQL
                                                                        If oMyDal.Reader_Execute Then
                                                                            If oMyDal.Reader_HasRows Then
                                                                                Do While oMyDal.Reader_ReadRecord
                                                                                    If Not Visma_RetrievePostingInfo(oMyDal, iRound, oInvoice, dInvoiceAmountFromERP, sMatchID, lJournalNo, sR1, sR2, sR3, sR4, sR5, sR6, sR7, sR8, sR9, sR10, sR11, sR12, sCustomerNo, sFreetext, oPayment.DATE_Payment) Then
                                                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & LRS(35306) & vbCrLf & sSQL)
                                                                                    End If
                                                                                Loop
                                                                            End If
                                                                            If oMyDal.Reader_Count = 1 Then
                                                                                bMatchingOK = True
                                                                                ' Example: with LookupInCustTr set, a reference that
                                                                                ' has no open item but exactly one CustTr row is
                                                                                ' matched to that row in round 1. It is later posted
                                                                                ' with the text "Dobbeltbetaling" instead of a
                                                                                ' deviation note.
                                                                                If iRound = 1 Then bDoublePayment = True
                                                                            End If
                                                                        Else
                                                                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                        End If
                                                    End If

                                                    If bMatchingOK Then
                                                        bRespOpTr = aCIDDef(11, iCounter) <> 0
                                                    Else
                                                        ' A round-1 miss still records the parsed invoice
                                                        ' number as the match ID, so the unmatched line
                                                        ' keeps it.
                                                        If iRound = 1 Then
                                                            If dInvoiceNo <> 0 Then
                                                                sMatchID = Trim(Str(dInvoiceNo))
                                                                lJournalNo = 0
                                                            Else
                                                                sMatchID = ""
                                                                lJournalNo = 0
                                                            End If
                                                        End If
                                                    End If
                                                    ' The reader is closed after each definition so that
                                                    ' the next query can reuse oMyDal.
                                                    oMyDal.Reader_Close()
                                                    ' Leaving here keeps iCounter on the matching
                                                    ' definition. Its tolerance, deviation account and
                                                    ' bank settings are then used for this invoice's
                                                    ' lines, and for the next bank line unless a later
                                                    ' invoice moves iCounter.
                                                    If bMatchingOK Then
                                                        Exit For
                                                    End If
                                                Next iCounter
                                                If bMatchingOK Then
                                                    Exit Do
                                                End If
                                                iRound = iRound + 1
                                            Loop While iRound <= 2

                                            ' Dimensions are reloaded only when the bank account
                                            ' from the definitions changes. An empty or "0" bank
                                            ' account stops the run with 35304.
                                            If sLastBankAccount <> sBankAccountNo Then
                                                If EmptyString(sBankAccountNo) Or sBankAccountNo = "0" Then
                                                    ' Err.Raise throws inside the Try, so this ends in
                                                    ' the Catch like the other failures, where its
                                                    ' number and text are read from Err.
                                                    Err.Raise(35304, "Visma_UpdateStatusToPostedForIncomingPayments", LRS(35304, Trim(oPayment.I_Account)))
                                                End If
                                                sLastBankAccount = sBankAccountNo
                                                ' R1 to R6 are numeric and R7 to R12 are text. A
                                                ' column takes its value only when its InpR flag is
                                                ' above 0, otherwise 0 or ''. The results are joined
                                                ' into sDimensions with quotes around the text
                                                ' values and a trailing ", ", as one fragment for
                                                ' the bank and exchange lines.
                                                sSQL = "SELECT (case when InpR1 > 0 then R1 else 0 end) as R1, (case when InpR2 > 0 then R2 else 0 end) as R2, (case when InpR3 > 0 then R3 else 0 end) as R3, (case when InpR4 > 0 then R4 else 0 end) as R4, (case when InpR5 > 0 then R5 else 0 end) as R5, (case when InpR6 > 0 then R6 else 0 end) as R6, (case when InpR7 > 0 then R7 else '' end) as R7, (case when InpR8 > 0 then R8 else '' end) as R8, (case when InpR9 > 0 then R9 else '' end) as R9, (case when InpR10 > 0 then R10 else '' end) as R10, (case when InpR11 > 0 then R11 else '' end) as R11, (case when InpR12 > 0 then R12 else '' end) as R12 FROM " & sVismaDatabase & ".dbo.Ac where AcNo = " & sBankAccountNo
                                                ' sBankAccountNo is spliced unquoted into the
                                                ' condition, so it must be numeric text, and exactly
                                                ' one Ac row must answer.
                                                oMyDal.SQL = sSQL
                                                If oMyDal.Reader_Execute Then
                                                    If oMyDal.Reader_HasRows Then
                                                        Do While oMyDal.Reader_ReadRecord
                                                            ' Empty numeric dimensions become "0", so the joined
                                                            ' fragment always has six numeric values.
                                                            If Not EmptyString(oMyDal.Reader_GetString("R1")) Then
                                                                sAcR1 = oMyDal.Reader_GetString("R1")
                                                            Else
                                                                sAcR1 = "0"
                                                            End If
                                                            If Not EmptyString(oMyDal.Reader_GetString("R2")) Then
                                                                sAcR2 = oMyDal.Reader_GetString("R2")
                                                            Else
                                                                sAcR2 = "0"
                                                            End If
                                                            If Not EmptyString(oMyDal.Reader_GetString("R3")) Then
                                                                sAcR3 = oMyDal.Reader_GetString("R3")
                                                            Else
                                                                sAcR3 = "0"
                                                            End If
                                                            If Not EmptyString(oMyDal.Reader_GetString("R4")) Then
                                                                sAcR4 = oMyDal.Reader_GetString("R4")
                                                            Else
                                                                sAcR4 = "0"
                                                            End If
                                                            If Not EmptyString(oMyDal.Reader_GetString("R5")) Then
                                                                sAcR5 = oMyDal.Reader_GetString("R5")
                                                            Else
                                                                sAcR5 = "0"
                                                            End If
                                                            If Not EmptyString(oMyDal.Reader_GetString("R6")) Then
                                                                sAcR6 = oMyDal.Reader_GetString("R6")
                                                            Else
                                                                sAcR6 = "0"
                                                            End If
                                                            ' Text dimensions are taken as read and are put in
                                                            ' quotes only when sDimensions is joined.
                                                            sAcR7 = oMyDal.Reader_GetString("R7")
                                                            sAcR8 = oMyDal.Reader_GetString("R8")
                                                            sAcR9 = oMyDal.Reader_GetString("R9")
                                                            sAcR10 = oMyDal.Reader_GetString("R10")
                                                            sAcR11 = oMyDal.Reader_GetString("R11")
                                                            sAcR12 = oMyDal.Reader_GetString("R12")
                                                            If EmptyString(sAcR1) Then sAcR1 = "0"
                                                            If EmptyString(sAcR2) Then sAcR2 = "0"
                                                            If EmptyString(sAcR3) Then sAcR3 = "0"
                                                            If EmptyString(sAcR4) Then sAcR4 = "0"
                                                            If EmptyString(sAcR5) Then sAcR5 = "0"
                                                            If EmptyString(sAcR6) Then sAcR6 = "0"
                                                            sDimensions = sAcR1 & ", " & sAcR2 & ", " & sAcR3 & ", " & sAcR4 & ", " & sAcR5 & ", " & sAcR6 & ", '" & sAcR7 & "', '" & sAcR8 & "', '" & sAcR9 & "', '" & sAcR10 & "', '" & sAcR11 & "', '" & sAcR12 & "', "
                                                        Loop
                                                    End If
                                                    If oMyDal.Reader_Count <> 1 Then
                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                End If
                                            End If

                                            ' When the For loop above runs to the end without a
                                            ' match, iCounter stands one past UBound(aCIDDef, 2).
                                            ' It is set back to 0 so that the later reads of
                                            ' aCIDDef(…, iCounter) take the deviation account,
                                            ' tolerance and bank settings from the first
                                            ' definition.
                                            If Not bMatchingOK Then
                                                If Not Array_IsEmpty(aCIDDef) Then iCounter = 0
                                            End If

                                            ' The batch number is the highest BndNo plus one, or 1
                                            ' when WaBnd is empty.
                                            If bNewWaBnd Then
                                                sSQL = "SELECT MAX(BndNo) AS NextBatch FROM " & sVismaDatabase & ".dbo.WaBnd"
                                                oMyDal.SQL = sSQL
                                                If oMyDal.Reader_Execute Then
                                                    If oMyDal.Reader_HasRows Then
                                                        Do While oMyDal.Reader_ReadRecord
                                                            If Not EmptyString(oMyDal.Reader_GetString("NextBatch")) Then
                                                                nCurrentWaBndNo = CDbl(oMyDal.Reader_GetString("NextBatch")) + 1
                                                            Else
                                                                nCurrentWaBndNo = 1
                                                            End If
                                                        Loop
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                End If
                                                oMyDal.Reader_Close()

                                                sSQL = "INSERT INTO " & sVismaDatabase & ".dbo.WaBnd (BndNo, Descr, SrNo, ChDt, ChTm, ChUsr, LckSt, SrcTp, ChPrc) "
                                                ' CONVERT style 112 gives yyyymmdd, and the first
                                                ' five characters of style 114 give hh:mi. With the
                                                ' colon removed, a change at 14:05 is stored as
                                                ' 1405. The description carries today's date, not
                                                ' the payment date.
                                                sSQL = sSQL & "VALUES (" & Trim(Str(nCurrentWaBndNo)) & ", 'PelnoVik " & Format(Now, "dd.MM.yyyy") & "', " & sOCRVoSr & ", CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "', 1, 8, 1)"
                                                oMyDalUpdate.SQL = sSQL
                                                If oMyDalUpdate.ExecuteNonQuery Then
                                                    If oMyDalUpdate.RecordsAffected = 0 Then
                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35210: " & LRS(35210, sSQL, oMyDalUpdate.RecordsAffected.ToString))
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                                End If
                                                bWaBndOpen = True
                                                ' The slicing assumes DATE_Payment is eight
                                                ' characters in yyyyMMdd order and gives dd/MM/yyyy.
                                                ' sWaBndDate and sWaBndDatabase remember the batch
                                                ' for its closing update. lTransNo restarts so line
                                                ' numbers begin at 1 in each batch.
                                                sWaBndDescr = "OCR - Innbetalinger med OCR referanse " & Right(oPayment.DATE_Payment, 2) & "/" & Mid(oPayment.DATE_Payment, 5, 2) & "/" & Left(oPayment.DATE_Payment, 4)
                                                dDbVouchSum = 0
                                                dCrVouchSum = 0
                                                sWaBndDate = oPayment.DATE_Payment
                                                sWaBndDatabase = sVismaDatabase
                                                lTransNo = 0
                                                bNewWaBnd = False
                                            End If

                                            ' The currency is trimmed on the payment object
                                            ' itself, so later readers of the payment see the
                                            ' trimmed code.
                                            oPayment.MON_InvoiceCurrency = Trim(oPayment.MON_InvoiceCurrency)
                                            bValidCurrency = False
                                            ' Only a three-letter code gets a currency lookup and
                                            ' a rate. Any other value sets the type and number to
                                            ' 0 and keeps the last rates.
                                            If Len(oPayment.MON_InvoiceCurrency) = 3 Then
                                                bValidCurrency = True
                                                If oPayment.MON_InvoiceCurrency <> sLastCurrency Then
                                                    bNewExchangeRate = True
                                                    sSQL = "SELECT CurTp, CurNo FROM " & sVismaDatabase & ".dbo.Cur WHERE ISO = '" & Replace(oPayment.MON_InvoiceCurrency, "'", "''") & "'"
                                                    oMyDal.SQL = sSQL
                                                    If oMyDal.Reader_Execute Then
                                                        If oMyDal.Reader_HasRows Then
                                                            Do While oMyDal.Reader_ReadRecord
                                                                iCurrencyType = CInt(oMyDal.Reader_GetString("CurTp"))
                                                                iCurrencyNo = CInt(oMyDal.Reader_GetString("CurNo"))
                                                            Loop
                                                        End If
                                                        If oMyDal.Reader_Count <> 1 Then
                                                            Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35209: " & LRS(35209, sSQL, oMyDal.Reader_Count.ToString))
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                    End If
                                                    oMyDal.Reader_Close()
                                                End If
                                            Else
                                                ' A code of any other length, such as an empty one,
                                                ' zeroes the type and number and fetches no rate, so
                                                ' the previous rates stay in use.
                                                iCurrencyType = 0
                                                iCurrencyNo = 0
                                                bValidCurrency = False
                                            End If

                                            ' For currency type 3 the sales rate is divided by
                                            ' 100, e.g. 1150 gives 11.5. For type 2 it is used
                                            ' unchanged, and the contra rate follows the same
                                            ' rule. Other type combinations leave the previous
                                            ' rate in place.
                                            If bNewExchangeRate And bValidCurrency Then
                                                dSalesRate = Visma_GetSalesRate(iCurrencyNo, oPayment.MON_InvoiceCurrency, oPayment.DATE_Payment, sVismaDatabase, oMyDal)
                                                If iCurrencyType = 2 Then
                                                    If iLocalCurrencyType = 2 Then
                                                        dExchangeRate = dSalesRate
                                                    ElseIf iLocalCurrencyType = 3 Then
                                                        dExchangeRate = dSalesRate
                                                    End If
                                                ElseIf iCurrencyType = 3 Then
                                                    If iLocalCurrencyType = 2 Then
                                                        dExchangeRate = dSalesRate / 100
                                                    ElseIf iLocalCurrencyType = 3 Then
                                                        dExchangeRate = dSalesRate / 100
                                                    End If
                                                End If
                                                If bContraCurrency Then
                                                    ' The contra rate follows the same scaling by the
                                                    ' contra currency's own type. For example, type 3
                                                    ' with a contra sales rate of 950 gives 9.5 when the
                                                    ' local currency is of type 2 or 3.
                                                    dConSalesRate = Visma_GetSalesRate(iConCurrencyNo, "NOT NECESSARY", oPayment.DATE_Payment, sVismaDatabase, oMyDal)
                                                    If iConCurrencyType = 2 Then
                                                        If iLocalCurrencyType = 2 Then
                                                            dConExchangeRate = dConSalesRate
                                                        ElseIf iLocalCurrencyType = 3 Then
                                                            dConExchangeRate = dConSalesRate
                                                        End If
                                                    ElseIf iConCurrencyType = 3 Then
                                                        If iLocalCurrencyType = 2 Then
                                                            dConExchangeRate = dConSalesRate / 100
                                                        ElseIf iLocalCurrencyType = 3 Then
                                                            dConExchangeRate = dConSalesRate / 100
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' Once a payment is marked for AutoMatch, none of its
                                            ' remaining invoices are posted here. For formats 105
                                            ' and 74 with one invoice, a miss copies the reference
                                            ' into InvoiceNo and sends the payment to AutoMatch
                                            ' instead of posting it to the EFT error account.
                                            If Not bPostFinalInvoices Then
                                                If oPayment.ImportFormat = 105 Or oPayment.ImportFormat = 74 Then
                                                    If oPayment.Invoices.Count = 1 Then
                                                        If Not bMatchingOK Then
                                                            If Not EmptyString(oInvoice.Unique_Id) Then oInvoice.InvoiceNo = oInvoice.Unique_Id
                                                            bFinalInvoice = False
                                                        End If
                                                    End If
                                                End If
                                                ' Example: a format 110 payment whose pay code is
                                                ' neither OCR nor autogiro is matched for its first
                                                ' invoice and then leaves the loop. The whole
                                                ' payment goes to AutoMatch, and none of it is
                                                ' posted here.
                                                If Not bFinalInvoice Then
                                                    bPostFinalInvoices = True
                                                    ' Leaves the invoice loop. The payment is then
                                                    ' handled by the AutoMatch block at 1242.
                                                    Exit For
                                                End If
                                                bAnyPosted = True
                                                If bMatchingOK Then
                                                    oInvoice.ToSpecialReport = False
                                                    oInvoice.MATCH_Matched = True
                                                    oInvoice.MATCH_Final = True
                                                    oInvoice.CustomerNo = sCustomerNo
                                                    ' ERP amounts are in major units and payment amounts
                                                    ' in minor units, hence the factor 100. An ERP
                                                    ' amount of 0 posts the paid amount with no
                                                    ' deviation. Within tolerance the ERP amount is
                                                    ' posted and the difference goes on a separate line.
                                                    ' For example, ERP 100.00, payment 10005 and
                                                    ' tolerance 1.00 give dAmount 10000 and dDeviation
                                                    ' 5. Beyond tolerance the paid amount is posted
                                                    ' unchanged, with only a note on the under- or
                                                    ' overpayment.
                                                    If dInvoiceAmountFromERP * 100 = oInvoice.MON_InvoiceAmount Then
                                                        dAmount = oInvoice.MON_InvoiceAmount
                                                        dDeviation = 0
                                                    ElseIf dInvoiceAmountFromERP = 0 Then
                                                        dAmount = oInvoice.MON_InvoiceAmount
                                                        dDeviation = 0
                                                    ElseIf Math.Abs(dInvoiceAmountFromERP * 100 - oInvoice.MON_InvoiceAmount) <= aCIDDef(12, iCounter) * 100 Then
                                                        dAmount = dInvoiceAmountFromERP * 100
                                                        dDeviation = Math.Round(oInvoice.MON_InvoiceAmount - dInvoiceAmountFromERP * 100, 0)
                                                        sFreetext = LRS(35199) & " = " & ConvertFromAmountToString(dDeviation, ".", ",")
                                                    ElseIf dInvoiceAmountFromERP * 100 - oInvoice.MON_InvoiceAmount < 0 Then
                                                        sFreetext = LRS(35254) & " " & ConvertFromAmountToString(Math.Round(Math.Abs(dInvoiceAmountFromERP * 100 - oInvoice.MON_InvoiceAmount), 0), ".", ",")
                                                    ElseIf dInvoiceAmountFromERP * 100 - oInvoice.MON_InvoiceAmount > 0 Then
                                                        sFreetext = LRS(35255) & " " & ConvertFromAmountToString(Math.Round(dInvoiceAmountFromERP * 100 - oInvoice.MON_InvoiceAmount, 0), ".", ",")
                                                    End If
                                                    If bDoublePayment Then sFreetext = "Dobbeltbetaling"
                                                    ' Match type "1" marks a matched line and "3" an
                                                    ' unmatched one.
                                                    sMatchType = CStr(1)
                                                Else
                                                    ' An unmatched invoice is posted with the EFT error
                                                    ' account as its customer number, and both the
                                                    ' invoice and the payment go to the special report.
                                                    oInvoice.ToSpecialReport = True
                                                    oPayment.ToSpecialReport = True
                                                    dAmount = oInvoice.MON_InvoiceAmount
                                                    dDeviation = 0
                                                    sCustomerNo = sEFTErrorAcc
                                                    sMatchType = CStr(3)
                                                    If oInvoice.MON_InvoiceAmount < 0 Then sFreetext = LRS(35305)
                                                End If
                                                lTransNo = lTransNo + 1
                                                ' "OCR" and the two False flags mark this as a
                                                ' per-invoice line, while the AutoMatch posting
                                                ' passes "Invoice" and True. The pending bank
                                                ' amount, the debit and credit totals, the rounding
                                                ' amount and dTotalSum go to the builder with the
                                                ' line data.
                                                sSQL = Visma_CreateINSERTforincomingPayments(oMyDal, sVismaDatabase, oBabel, oPayment, oInvoice, sVismaDatabase, sUser, nCurrentWaBndNo, lTransNo, dVoucherNo, iVoucherType, sFreetext, dAmount, dBankAmount, dDbVouchSum, dCrVouchSum, dRoundingAmount, dTotalSum, sCurrCurrencyNo, sCustomerNo, sMatchType, bMatchingOK, sMatchID, sR1, sR2, sR3, sR4, sR5, sR6, sR7, sR8, sR9, sR10, sR11, sR12, "OCR", False, lJournalNo, False, dSalesRate, dExchangeRate, iLocalCurrencyNo, dConSalesRate, dConExchangeRate, iConCurrencyNo)
                                                ' sGLDate now holds this payment's date, and the
                                                ' next bank line is dated with it.
                                                sGLDate = oPayment.DATE_Payment
                                                oMyDalUpdate.SQL = sSQL
                                                If oMyDalUpdate.ExecuteNonQuery Then
                                                    If oMyDalUpdate.RecordsAffected = 0 Then
                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35006: No record was inserted when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) inserted 0 records.")
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                                End If

                                                ' A non-zero deviation gets its own line on the
                                                ' deviation account of the matching definition.
                                                If Not IsEqualAmount(0, dDeviation) Then
                                                    ' This check runs after the customer line was
                                                    ' written, so a missing deviation account stops the
                                                    ' run with that line already inserted.
                                                    If aCIDDef(13, iCounter) = 0 Then
                                                        Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35292: " & LRS(35292))
                                                    End If
                                                    lTransNo = lTransNo + 1
                                                    ' The deviation line takes the next line number and
                                                    ' the deviation account of definition iCounter. Its
                                                    ' final False matches the per-invoice call above.
                                                    sSQL = Visma_CreateINSERTforDeviationIncomingPayments(oPayment, oInvoice, sVismaDatabase, sUser, nCurrentWaBndNo, lTransNo, dVoucherNo, iVoucherType, dDeviation, dTotalSum, dBankAmount, dCrVouchSum, dDbVouchSum, sCurrCurrencyNo, CStr(aCIDDef(13, iCounter)), False)
                                                    oMyDalUpdate.SQL = sSQL
                                                    If oMyDalUpdate.ExecuteNonQuery Then
                                                        If oMyDalUpdate.RecordsAffected = 0 Then
                                                            Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35006: No record was inserted when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) inserted 0 records.")
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The warning is shown once per run when a reference fits
                                        ' no definition. It lists the reference and its length.
                                        If Not bCIDDefFound Then
                                            If Not bWarningShown Then
                                                ' MsgBox waits for the user before the run
                                                ' continues. Later references that fit no definition
                                                ' are not announced.
                                                MsgBox(LRS(35294) & vbCrLf & LRS(35295) & " " & Trim(Str(Len(oInvoice.Unique_Id))) & " " & Trim(oInvoice.Unique_Id), MsgBoxStyle.OkOnly)
                                                bWarningShown = True
                                            End If
                                        End If
                                        If bPostFinalInvoices Then
                                            Exit For
                                        End If
                                    Next oInvoice
                                    oMyDal.Reader_Close()

                                    ' AutoMatch is tried only for these formats, and only when
                                    ' nothing of the payment has been posted yet.
                                    If Not bMatchingOK And (oPayment.ImportFormat = 105 Or oPayment.ImportFormat = 74 Or oPayment.ImportFormat = 110 Or oPayment.ImportFormat = 96 Or oPayment.ImportFormat = 501) And Not bAnyPosted Then
                                        bCIDDefFound = True
                                        ' Search patterns, KID rules and rounding settings are
                                        ' built once per loaded set of definitions. bConnectionSet
                                        ' is cleared again when the definitions are reloaded at
                                        ' 564.
                                        If Not bConnectionSet Then
                                            If Not AutoMatch.SetConnectionToERPForMatching(oMyDal) Then
                                                Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "1294: Could not set connection in the matchingmodule")
                                            End If
                                            bConnectionSet = True
                                            iCount = 0
                                            iCount2 = 0
                                            ' Entry 0 exists even when there are no invoice rules,
                                            ' so the KID loop below always has at least one
                                            ' pattern to compare with.
                                            ReDim Preserve aSearchPatterns(1, 0)
                                            If Not Array_IsEmpty(aInvoiceNoRules) Then
                                                ' Entry 0 stays empty. Invoice-length rules follow
                                                ' as "@", one "#" per digit, then "@", e.g. length 6
                                                ' gives "@######@".
                                                aSearchPatterns(0, 0) = ""
                                                aSearchPatterns(1, 0) = ""
                                                For iCount2 = 0 To UBound(aInvoiceNoRules, 2)
                                                    ReDim Preserve aSearchPatterns(1, iCount2 + 1)
                                                    ' Column 0 is "False" for invoice-number patterns
                                                    ' and "True" for the KID patterns added further
                                                    ' down.
                                                    aSearchPatterns(0, iCount2 + 1) = "False"
                                                    aSearchPatterns(1, iCount2 + 1) = "@" & PadLeft("", CInt(aInvoiceNoRules(0, iCount2)), "#") & "@"
                                                Next iCount2
                                            End If
                                            If Not Array_IsEmpty(aCIDDef) Then
                                                ' aKIDRules is rebuilt without Preserve, with one
                                                ' column per definition.
                                                ReDim aKIDRules(9, UBound(aCIDDef, 2))
                                                If Not Array_IsEmpty(aInvoiceNoRules) Then
                                                    iCount2 = UBound(aInvoiceNoRules, 2)
                                                Else
                                                    iCount2 = 0
                                                End If
                                                ' Rounding settings come from the first definition
                                                ' only: the tolerance in minor units (1.00 becomes
                                                ' "100"), this payment's currency and the deviation
                                                ' account.
                                                ReDim aRoundings(18, 0)
                                                For iCount = 0 To UBound(aCIDDef, 2)
                                                    ' Each KID rule copies a definition's layout: row 0
                                                    ' the total length, rows 3 and 4 the customer start
                                                    ' and length, and rows 5 and 6 the invoice start and
                                                    ' length. Example: customer 5 at 1 and invoice 6 at
                                                    ' 6 give "12", "1", "5", "6" and "6".
                                                    aKIDRules(0, iCount) = CStr(aCIDDef(4, iCount))
                                                    aKIDRules(1, iCount) = "-1"
                                                    aKIDRules(2, iCount) = "-1"
                                                    aKIDRules(3, iCount) = Trim(Str(aCIDDef(2, iCount)))
                                                    aKIDRules(4, iCount) = Trim(Str(aCIDDef(0, iCount)))
                                                    aKIDRules(5, iCount) = Trim(Str(aCIDDef(3, iCount)))
                                                    aKIDRules(6, iCount) = Trim(Str(aCIDDef(1, iCount)))
                                                    aKIDRules(7, iCount) = "10"
                                                    aKIDRules(8, iCount) = ""
                                                    aKIDRules(9, iCount) = "True"
                                                    If iCount = 0 Then
                                                        aRoundings(0, 0) = CStr(CDbl(Trim(Str(aCIDDef(12, iCount)))) * 100)
                                                        aRoundings(1, 0) = oPayment.MON_InvoiceCurrency
                                                        aRoundings(2, 0) = "False"
                                                        aRoundings(3, 0) = Trim(Str(aCIDDef(13, iCount)))
                                                        aRoundings(4, 0) = Trim(Str(CShort(2)))
                                                        aRoundings(5, 0) = LRS(35199)
                                                        aRoundings(6, 0) = ""
                                                        aRoundings(7, 0) = "True"
                                                        aRoundings(8, 0) = "Roundings"
                                                    End If
                                                    bAddRule = True
                                                    iCount2 = UBound(aSearchPatterns, 2)
                                                    For iCount3 = 0 To UBound(aSearchPatterns, 2)
                                                        ' The check strips "@" and compares the length that
                                                        ' remains. "@######@" counts as 6 and keeps a KID
                                                        ' pattern of total length 6 from being added. The
                                                        ' empty entry 0 counts as 0, so a total length of 0
                                                        ' adds no pattern.
                                                        If Len(Replace(aSearchPatterns(1, iCount3), "@", "")) = aCIDDef(4, iCount) Then
                                                            bAddRule = False
                                                            Exit For
                                                        End If
                                                    Next iCount3
                                                    If bAddRule Then
                                                        iCount2 = iCount2 + 1
                                                        ReDim Preserve aSearchPatterns(1, iCount2)
                                                        aSearchPatterns(0, iCount2) = "True"
                                                        ' Each new total reference length adds a KID
                                                        ' pattern, e.g. length 12 gives "KID@", twelve "#"
                                                        ' and a closing "@".
                                                        aSearchPatterns(1, iCount2) = "KID@" & PadLeft("", CInt(aCIDDef(4, iCount)), "#") & "@"
                                                    End If
                                                Next iCount
                                            End If
                                        End If

                                        bFound = False
                                        ' BBRET_Name packs RAm×100, ExRt, ExRt2 and Cur2,
                                        ' separated by "Q". BBRET_MyField packs R1 to R12 and JNo,
                                        ' separated by "|", and is read back at 1373 as fields 1
                                        ' to 12 and 13. SQL STR pads numbers to ten characters, so
                                        ' the fields are trimmed when read.
                                        sSQL = "SELECT CustNo AS BBRET_CustomerNo, InvoNo AS BBRET_InvoiceNo, ROUND(RCurAm*100,0) AS BBRET_Amount, ISO AS BBRET_Currency, Ref as BBRET_MatchID, CAST(ROUND(CAST(RAm*100 AS decimal), 2) AS varchar) + 'Q' + CAST(ExRt AS varchar) + 'Q' + CAST(ExRt2 AS varchar) + 'Q' + CAST(Cur2 AS varchar) AS BBRET_Name, "
                                        sSQL = sSQL & "STR(R1) + '|' + STR(R2) + '|' + STR(R3) + '|' + STR(R4) + '|' + STR(R5) + '|' + STR(R6) + '|' + R7 + '|' + R8 + '|' + R9 + '|' + R10 + '|' + R11 + '|' + R12 + '|' + STR(JNo) AS BBRET_MyField "
                                        sSQL = sSQL & "FROM " & sVismaDatabase & ".dbo.OpCustTr O, " & sVismaDatabase & ".dbo.Cur C WHERE InvoNo = 'BB_InvoiceIdentifier' AND O.Cur = C.CurNo"
                                        bPostFinalInvoices = False
                                        ' After a successful AutoMatch, the deviation account
                                        ' comes from the definition at iLastInvoiceRuleIndex, or
                                        ' from the first one when the account has no invoice rule.
                                        ' A failed attempt is undone so no partial match remains on
                                        ' the payment.
                                        If AutoMatch.MatchOnInvoiceID(oPayment, oClient, aSearchPatterns, aKIDRules, sSQL, 1, 0, True, aRoundings, "VISMA_BUSINESS", "", False, -1, False, Nothing, False, False, "", 0, "") Then
                                            If iLastInvoiceRuleIndex > -1 Then iCounter = iLastInvoiceRuleIndex
                                            bMatchingOK = True
                                            bPostFinalInvoices = True
                                        Else
                                            oPayment.MATCH_Undo()
                                        End If

                                        ' Matching on payer account and amount uses bbPayersAcc in
                                        ' sBBDatabase to map E_Account to customer numbers. It
                                        ' requires an account longer than four characters. Every
                                        ' path out of this block sets bPostFinalInvoices, so the
                                        ' payment is always posted below, matched or not.
                                        If Not RunTime() Then
                                            If Not bMatchingOK And bMatchOnAccountAmount Then
                                                ' Example: E_Account "1234" has four characters and
                                                ' is not searched, while "12345" is.
                                                If Len(Trim(oPayment.E_Account)) > 4 Then
                                                    sSQL = "SELECT CustNo AS BBRET_CustomerNo, InvoNo AS BBRET_InvoiceNo, ROUND(RAm*100,0) AS BBRET_Amount, ISO AS BBRET_Currency, Ref as BBRET_MatchID, ExRt AS BBRET_MyField, ExRt2 AS BBRET_MyField2, Cur2 AS BBRET_MyField3, "
                                                    sSQL = sSQL & "STR(R1) + '|' + STR(R2) + '|' + STR(R3) + '|' + STR(R4) + '|' + STR(R5) + '|' + STR(R6) + '|' + R7 + '|' + R8 + '|' + R9 + '|' + R10 + '|' + R11 + '|' + R12 + '|' + STR(JNo) AS BBRET_MyField "
                                                    sSQL = sSQL & "FROM " & sBBDatabase & ".dbo.bbPayersAcc P, " & sVismaDatabase & ".dbo.OpCustTr O, " & sVismaDatabase & ".dbo.Cur C "
                                                    sSQL = sSQL & "WHERE P.FirmNo = '" & sVismaDatabase & "' AND P.AccountNo = '" & Trim(Replace(oPayment.E_Account, "'", "''")) & "' AND P.CustomerNo = CustNo AND ROUND(RAm*100,0) = BB_Amount AND O.Cur = C.CurNo AND ISO = 'BB_Currency'"
                                                    If AutoMatch.MatchOnCustomer(oPayment, oClient, sSQL, 0, False, False, aRoundings, "VISMA_BUSINESS", "", False, -1, False) Then
                                                        If iLastInvoiceRuleIndex > -1 Then iCounter = iLastInvoiceRuleIndex
                                                        bMatchingOK = True
                                                        bPostFinalInvoices = True
                                                    Else
                                                        bPostFinalInvoices = True
                                                    End If
                                                Else
                                                    bPostFinalInvoices = True
                                                End If
                                            Else
                                                bPostFinalInvoices = True
                                            End If
                                        Else
                                            bPostFinalInvoices = True
                                        End If
                                    End If

                                    ' First pass: counts final invoices of match type 0 and takes
                                    ' the rounded amount of a final invoice of any other type as
                                    ' the rounding amount. bHasRounding is set once a non-zero
                                    ' rounding amount is seen while exactly one type-0 invoice has
                                    ' been counted.
                                    If bPostFinalInvoices Then
                                        ' The flag is cleared first so that the next payment
                                        ' starts without it. The payment leaves the special report
                                        ' unless an unmatched final invoice puts it back.
                                        bPostFinalInvoices = False
                                        oPayment.ToSpecialReport = False
                                        iCount = 0
                                        dDeviation = 0
                                        bHasRounding = False
                                        For Each oInvoice In oPayment.Invoices
                                            ' Only final invoices count here. AutoMatch results
                                            ' that are not final are neither counted nor posted in
                                            ' the pass below.
                                            If oInvoice.MATCH_Final Then
                                                If oInvoice.MATCH_MatchType = 0 Then
                                                    iCount = iCount + 1
                                                Else
                                                    ' Only the last final invoice of another type is
                                                    ' kept. Example: a type-0 invoice of 10000 and a
                                                    ' rounding invoice of -3, in either order, give
                                                    ' dDeviation -3 and bHasRounding True.
                                                    dDeviation = Math.Round(oInvoice.MON_InvoiceAmount, 0)
                                                End If
                                                If iCount = 1 And Not IsEqualAmount(dDeviation, 0) Then bHasRounding = True
                                            End If
                                        Next oInvoice

                                        ' Second pass: each final invoice gets its own line
                                        ' number. Matched type 0 is posted to the customer,
                                        ' matched other types go to the deviation account, and
                                        ' unmatched ones go to the EFT error account and the
                                        ' special report. Invoices that are not final are not
                                        ' posted.
                                        For Each oInvoice In oPayment.Invoices
                                            If oInvoice.MATCH_Final Then
                                                lTransNo = lTransNo + 1
                                                If oInvoice.MATCH_Matched Then
                                                    oInvoice.ToSpecialReport = False
                                                    If oInvoice.MATCH_MatchType = 0 Then
                                                        sMatchType = CStr(1)
                                                        dAmount = oInvoice.MON_InvoiceAmount
                                                        sMatchID = oInvoice.MATCH_ID
                                                        ' Field 13 of MyField is the journal number and
                                                        ' fields 1 to 12 are R1 to R12, in the order built
                                                        ' at 1311. Empty numeric fields become "0" and empty
                                                        ' text fields "".
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 13))
                                                        If Not EmptyString(sTmp) Then
                                                            lJournalNo = CLng(sTmp)
                                                        Else
                                                            lJournalNo = 0
                                                        End If
                                                        sCustomerNo = oInvoice.CustomerNo
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 1))
                                                        If Not EmptyString(sTmp) Then
                                                            sR1 = sTmp
                                                        Else
                                                            sR1 = "0"
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 2))
                                                        If Not EmptyString(sTmp) Then
                                                            sR2 = sTmp
                                                        Else
                                                            sR2 = "0"
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 3))
                                                        If Not EmptyString(sTmp) Then
                                                            sR3 = sTmp
                                                        Else
                                                            sR3 = "0"
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 4))
                                                        If Not EmptyString(sTmp) Then
                                                            sR4 = sTmp
                                                        Else
                                                            sR4 = "0"
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 5))
                                                        If Not EmptyString(sTmp) Then
                                                            sR5 = sTmp
                                                        Else
                                                            sR5 = "0"
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 6))
                                                        If Not EmptyString(sTmp) Then
                                                            sR6 = sTmp
                                                        Else
                                                            sR6 = "0"
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 7))
                                                        If Not EmptyString(sTmp) Then
                                                            sR7 = sTmp
                                                        Else
                                                            sR7 = ""
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 8))
                                                        If Not EmptyString(sTmp) Then
                                                            sR8 = sTmp
                                                        Else
                                                            sR8 = ""
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 9))
                                                        If Not EmptyString(sTmp) Then
                                                            sR9 = sTmp
                                                        Else
                                                            sR9 = ""
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 10))
                                                        If Not EmptyString(sTmp) Then
                                                            sR10 = sTmp
                                                        Else
                                                            sR10 = ""
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 11))
                                                        If Not EmptyString(sTmp) Then
                                                            sR11 = sTmp
                                                        Else
                                                            sR11 = ""
                                                        End If
                                                        sTmp = Trim(xDelim(oInvoice.MyField, "|", 12))
                                                        If Not EmptyString(sTmp) Then
                                                            sR12 = sTmp
                                                        Else
                                                            sR12 = ""
                                                        End If
                                                        ' With bHasRounding, the type-0 line's text names
                                                        ' the rounding amount from the first pass, whatever
                                                        ' its sign.
                                                        If bHasRounding Then
                                                            If dDeviation < 0 Then
                                                                sFreetext = LRS(35199) & " = " & ConvertFromAmountToString(dDeviation, ".", ",")
                                                            Else
                                                                sFreetext = LRS(35199) & " = " & ConvertFromAmountToString(dDeviation, ".", ",")
                                                            End If
                                                        End If
                                                        sSQL = Visma_CreateINSERTforincomingPayments(oMyDal, sVismaDatabase, oBabel, oPayment, oInvoice, sVismaDatabase, sUser, nCurrentWaBndNo, lTransNo, dVoucherNo, iVoucherType, sFreetext, dAmount, dBankAmount, dDbVouchSum, dCrVouchSum, dRoundingAmount, dTotalSum, sCurrCurrencyNo, sCustomerNo, sMatchType, bMatchingOK, sMatchID, sR1, sR2, sR3, sR4, sR5, sR6, sR7, sR8, sR9, sR10, sR11, sR12, "Invoice", True, lJournalNo, True, dSalesRate, dExchangeRate, iLocalCurrencyNo, dConSalesRate, dConExchangeRate, iConCurrencyNo)
                                                        sGLDate = oPayment.DATE_Payment
                                                    Else
                                                        ' A matched invoice of another type becomes a
                                                        ' deviation line on the deviation account of
                                                        ' definition iCounter, with its amount rounded to
                                                        ' whole minor units.
                                                        sMatchType = CStr(3)
                                                        dDeviation = Math.Round(oInvoice.MON_InvoiceAmount, 0)
                                                        sSQL = Visma_CreateINSERTforDeviationIncomingPayments(oPayment, oInvoice, sVismaDatabase, sUser, nCurrentWaBndNo, lTransNo, dVoucherNo, iVoucherType, dDeviation, dTotalSum, dBankAmount, dCrVouchSum, dDbVouchSum, sCurrCurrencyNo, CStr(aCIDDef(13, iCounter)), True)
                                                    End If
                                                    ' Exported is set before the insert runs; a failed
                                                    ' insert still ends the run through the Catch block.
                                                    oInvoice.Exported = True
                                                    oMyDalUpdate.SQL = sSQL
                                                    If oMyDalUpdate.ExecuteNonQuery Then
                                                        If oMyDalUpdate.RecordsAffected = 0 Then
                                                            Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35006: No record was inserted when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) inserted 0 records.")
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                                    End If
                                                Else
                                                    ' An unmatched final invoice is written like an
                                                    ' unmatched per-invoice line: the EFT error account
                                                    ' as customer, match type "3", no match data, and
                                                    ' both invoice and payment on the special report.
                                                    oInvoice.ToSpecialReport = True
                                                    oPayment.ToSpecialReport = True
                                                    dAmount = oInvoice.MON_InvoiceAmount
                                                    dDeviation = 0
                                                    sCustomerNo = sEFTErrorAcc
                                                    sMatchType = CStr(3)
                                                    sMatchID = ""
                                                    lJournalNo = 0
                                                    sR1 = "0"
                                                    sR2 = "0"
                                                    sR3 = "0"
                                                    sR4 = "0"
                                                    sR5 = "0"
                                                    sR6 = "0"
                                                    sR7 = ""
                                                    sR8 = ""
                                                    sR9 = ""
                                                    sR10 = ""
                                                    sR11 = ""
                                                    sR12 = ""
                                                    If oInvoice.MON_InvoiceAmount < 0 Then sFreetext = LRS(35305)
                                                    sSQL = Visma_CreateINSERTforincomingPayments(oMyDal, sVismaDatabase, oBabel, oPayment, oInvoice, sVismaDatabase, sUser, nCurrentWaBndNo, lTransNo, dVoucherNo, iVoucherType, sFreetext, dAmount, dBankAmount, dDbVouchSum, dCrVouchSum, dRoundingAmount, dTotalSum, sCurrCurrencyNo, sCustomerNo, sMatchType, bMatchingOK, sMatchID, sR1, sR2, sR3, sR4, sR5, sR6, sR7, sR8, sR9, sR10, sR11, sR12, "Invoice", True, lJournalNo, True, dSalesRate, dExchangeRate, iLocalCurrencyNo, dConSalesRate, dConExchangeRate, iConCurrencyNo)
                                                    sGLDate = oPayment.DATE_Payment
                                                    oInvoice.Exported = True
                                                    oMyDalUpdate.SQL = sSQL
                                                    If oMyDalUpdate.ExecuteNonQuery Then
                                                        If oMyDalUpdate.RecordsAffected = 0 Then
                                                            Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35006: No record was inserted when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) inserted 0 records.")
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                                                    End If
                                                End If
                                            End If
                                        Next oInvoice
                                    End If
                                    bPaymentHandled = False
                                    ' sGLDate ends each posted payment on its date, whichever path
                                    ' wrote its lines.
                                    sGLDate = oPayment.DATE_Payment
                                End If
                            Else
                                bOCRPayment = False
                                oPayment.ToSpecialReport = True
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.ToSpecialReport = True
                                Next oInvoice
                            End If
                        Next oPayment
                    End If
                Next oBatch

                ' After the last payment, the pending bank line is written the same way as at 295,
                ' but only when the bank amount is non-zero. Its definition is the one last used,
                ' row iCounter.
                If Not IsEqualAmount(dBankAmount, 0) Then
                    lTransNo = lTransNo + 1
                    sTmp = ""
                    ' iCounter is whatever the last invoice left: the matching definition, 0 after
                    ' a miss, or iLastInvoiceRuleIndex after an AutoMatch hit. Columns 10, 15 and
                    ' 16 of that definition give the account and the line text.
                    Select Case aCIDDef(15, iCounter)
                        Case 0
                            sTmp = "FirmB: "
                        Case 1
                            sTmp = "FirmP: "
                        Case 2
                            sTmp = "FactComp: "
                        Case Else
                            sTmp = ""
                    End Select
                    sTmp = sTmp & Trim(Str(aCIDDef(16, iCounter)))

                    ' The date, account, currency, rates and dimensions are those left by the last
                    ' payment posted.
                    sSQL = Visma_PostGLIncoming(sVismaDatabase, nCurrentWaBndNo, lTransNo, dVoucherNo, iVoucherType, sGLDate, Trim(Str(aCIDDef(10, iCounter))), dBankAmount / 100, sCurrCurrencyNo, sPrevAccount, sDimensions, sUser, sTmp, dSalesRate, dExchangeRate, iLocalCurrencyNo, dAgioAmount, dConSalesRate, dConExchangeRate, iConCurrencyNo, dConAgioAmount, 1)
                    oMyDalUpdate.SQL = sSQL
                    If oMyDalUpdate.ExecuteNonQuery Then
                        If oMyDalUpdate.RecordsAffected = 0 Then
                            Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35006: No record was inserted when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) inserted " & oMyDalUpdate.RecordsAffected.ToString & " records.")
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                    End If

                    ' Calculate credit and debitvouchers
                    If dBankAmount <= 0 Then
                        dDbVouchSum = dDbVouchSum + Math.Abs(dBankAmount)
                    Else
                        dCrVouchSum = dCrVouchSum + Math.Abs(dBankAmount)
                    End If

                    If Not IsEqualAmount(Math.Abs(dRoundingAmount), Math.Abs(dAgioAmount)) Then
                        lTransNo = lTransNo + 1
                        sTmp = ""
                        If dRoundingAmount < Math.Abs(dAgioAmount) Then
                            sTmp = sAgioCrAcc
                        Else
                            sTmp = sAgioDbAcc
                        End If

                        sSQL = Visma_PostGLIncoming(sVismaDatabase, nCurrentWaBndNo, lTransNo, dVoucherNo, iVoucherType, sGLDate, sTmp, (dRoundingAmount + dAgioAmount) / -100, sCurrCurrencyNo, sPrevAccount, sDimensions, sUser, sTmp, dSalesRate, 1, iLocalCurrencyNo, dAgioAmount, dConSalesRate, dConExchangeRate, iConCurrencyNo, dConAgioAmount, 0)
                        oMyDalUpdate.SQL = sSQL
                        If oMyDalUpdate.ExecuteNonQuery Then
                            If oMyDalUpdate.RecordsAffected = 0 Then
                                Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35006: No record was inserted when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) inserted 0 records.")
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                        End If
                    End If

                    'Reset/remove any variables related to rounding of amounts
                    dRoundingAmount = 0
                    dBankAmount = 0
                    dAgioAmount = 0
                    dConAgioAmount = 0
                End If

                ' Closes the last open batch and moves NxtVoNo past dVoucherNo as at 370. The new
                ' aWaBndInfo entry lets the Catch block step it back.
                If bWaBndOpen Then
                    sSQL = ""
                    sSQL = Visma_CreateWaBndUpdate(oMyDal, sWaBndDatabase, sWaBndDescr, sWaBndDate, nCurrentWaBndNo)
                    oMyDalUpdate.SQL = sSQL
                    If oMyDalUpdate.ExecuteNonQuery Then
                        If oMyDalUpdate.RecordsAffected = 0 Then
                            Throw New Exception("Visma_UpdateStatusToPosted" & vbCrLf & "35006: The record was not updated when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) updated 0 records.")
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDalUpdate.ErrorMessage)
                    End If

                    ' This mirrors the series update on a client change. Here the count check
                    ' commits when exactly one row changed and rolls back otherwise.
                    oMyDal2.TEST_UseCommitFromOutside = True
                    oMyDal2.TEST_BeginTrans()
                    sSQL = "UPDATE " & sWaBndDatabase & ".dbo.VoSr SET NxtVoNo = " & Trim(Str(dVoucherNo + 1)) & ", ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & Replace(sUser, "'", "''") & "' WHERE VoSrNo = " & sOCRVoSr
                    oMyDal2.SQL = sSQL
                    If oMyDal2.ExecuteNonQuery Then
                        If oMyDal2.RecordsAffected = 1 Then
                            oMyDal2.TEST_CommitTrans()
                            iWaBndInfoCount = iWaBndInfoCount + 1
                            ReDim Preserve aWaBndInfo(2, iWaBndInfoCount)
                            aWaBndInfo(0, iWaBndInfoCount) = sWaBndDatabase
                            aWaBndInfo(1, iWaBndInfoCount) = Trim(Str(dVoucherNo + 1))
                            aWaBndInfo(2, iWaBndInfoCount) = sOCRVoSr
                        Else
                            oMyDal2.TEST_Rollback()
                            Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & "35006: The record was not updated when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) updated " & oMyDal2.RecordsAffected.ToString & " records.")
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal2.ErrorMessage)
                    End If
                    oMyDal2.TEST_UseCommitFromOutside = False
                    bWaBndOpen = False
                End If
            Else

                ' Posting is switched off for this file, so every payment and invoice goes to the
                ' special report.
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = True
                        Next oInvoice
                        oPayment.ToSpecialReport = True
                    Next oPayment
                Next oBatch

            End If
            ' Restores the isolation level set at 100; again only -1 counts as success.
            oMyDal.SQL = "set transaction isolation level read committed"
            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected <> -1 Then
                    Throw New Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & LRS(35307, "'comitted'"))
                End If
            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

            ' The return value is set only after the isolation level has been restored.
            Visma_UpdateStatusToPostedForIncomingPayments = True

        Catch ex As Exception

            ' Inside a Catch block, VB fills the Err object from the caught exception, so these
            ' two values describe ex.
            sErrorString = Err.Description
            lErrorNumber = Err.Number

            ' On any error, each series advanced by this run is stepped back, newest first, to one
            ' less than the value written, e.g. "5001" back to 5000. A series whose row is no
            ' longer found is skipped. Each step runs in its own transaction on oMyDal2.
            If Not Array_IsEmpty(aWaBndInfo) Then
                For iWaBndInfoCount = UBound(aWaBndInfo, 2) To 0 Step -1
                    sSQL = "SELECT NxtVoNo FROM " & aWaBndInfo(0, iWaBndInfoCount) & ".dbo.VoSr WHERE VoSrNo = " & aWaBndInfo(2, iWaBndInfoCount)
                    oMyDal.SQL = sSQL
                    If oMyDal.Reader_Execute Then
                        If oMyDal.Reader_HasRows Then
                            Do While oMyDal.Reader_ReadRecord
                                ' no actions, one record is all we need
                            Loop
                        End If
                        If oMyDal.Reader_Count = 1 Then
                            oMyDal.Reader_Close()
                            oMyDal2.TEST_UseCommitFromOutside = True
                            oMyDal2.TEST_BeginTrans()
                            ' The step back ignores the current NxtVoNo and writes the logged
                            ' value minus one.
                            sSQL = "UPDATE " & aWaBndInfo(0, iWaBndInfoCount) & ".dbo.VoSr SET NxtVoNo = " & Trim(Str(Val(aWaBndInfo(1, iWaBndInfoCount)) - 1)) & ", ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & Replace(sUser, "'", "''") & "' WHERE VoSrNo = " & aWaBndInfo(2, iWaBndInfoCount)
                            oMyDal2.SQL = sSQL
                            If oMyDal2.ExecuteNonQuery Then
                                ' A count other than one rolls back without an error, and the loop
                                ' goes on to the next entry.
                                If oMyDal2.RecordsAffected = 1 Then
                                    oMyDal2.TEST_CommitTrans()
                                Else
                                    oMyDal2.TEST_Rollback()
                                End If
                                oMyDal2.TEST_UseCommitFromOutside = False
                            Else
                                ' An exception thrown here leaves the function at once, so older
                                ' entries are not stepped back and the message below is not built.
                                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal2.ErrorMessage)
                            End If

                        Else
                            oMyDal.Reader_Close()
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                    End If
                Next iWaBndInfoCount
            End If
            ' This path never returns False to the caller. It always ends in an exception that
            ' carries the error number and text, the current payment from sMem and, when set, the
            ' last SQL run.
            Visma_UpdateStatusToPostedForIncomingPayments = False
            If Not EmptyString(sSQL) Then
                Throw New System.Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & lErrorNumber.ToString & ": " & sErrorString & vbCrLf & sMem & vbCrLf & vbCrLf & "SQL: " & sSQL)
            End If
            Throw New System.Exception("Visma_UpdateStatusToPostedForIncomingPayments" & vbCrLf & lErrorNumber.ToString & ": " & sErrorString & vbCrLf & sMem)
        End Try
        ' This line is reached only when the Try block completes, because the Catch block always
        ' throws.
        Visma_UpdateStatusToPostedForIncomingPayments = True

    End Function

#End Region
End Module

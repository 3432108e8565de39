' Builds outgoing supplier payments from the ERP payment-run tables and loads them into every
' BabelFile of the passed collection. TreatCoda opens two ERP connections and lets the user pick a
' run through frmCoda. It then requires that run to have exactly one currency and paying-account
' combination in oas_dttcursum. For each BabelFile it replaces the batches with one new batch and
' walks the run's sequence numbers from oas_dttsumm, starting a payment whenever the supplier key
' changes and adding invoice data read from oas_dttdetail on the second connection. Payment and
' batch amounts are summed as rows are read, and both connections are closed on success and on
' error.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module TreatSpecial

    ''' <summary>
    ''' Returns True once payments have been built. It returns False when the user leaves frmCoda
    ''' without continuing, when the run has zero or several currency/account combinations, or when
    ''' no sequence rows exist. Any failure is rethrown as an exception whose message starts with
    ''' the function name.
    ''' </summary>
    Public Function TreatCoda(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short, ByRef sSpecial As String, ByVal bLog As Boolean, ByVal oBabelLog As vbLog.vbLogging) As Boolean
        Dim aArray(,,) As String
        Dim bFnished As Boolean
        Dim lCompany_ID As Integer
        Dim iCounter As Short
        Dim x As Short
        Dim dTotalAmount As Double
        Dim dTotalAmountBatch As Double

        ' CODA stuff
        Dim sCodaCurrency As String
        ' Set in both the domestic and the foreign branch for every payment row, and read later by
        ' the detail loop to decide notification fields and STATEBANK_Code.
        Dim sBankCountryCode As String = ""
        Dim sAccNo As String
        Dim sAccRef As String
        Dim sCodaSeqNo As String
        Dim sChargeCode As String
        ' aSeqNo and aChargeCode are parallel lists: index n in one belongs to index n in the
        ' other, because both are filled from the same reader row.
        Dim aSeqNo As New System.Collections.Generic.List(Of String)
        Dim aChargeCode As New System.Collections.Generic.List(Of String)
        Dim iPosition As Short
        Dim sSQL As String = ""
        ' These sentinels hold the supplier key (elmcode, elmname, acnum) of the previous payment
        ' row, so the first real row always differs and opens a payment.
        Dim sElmcodeTemp As String = "xyzdummy"
        Dim sElmNameTemp As String = "xyzdummy"
        Dim sAcnumTemp As String = "xyzdummy"
        Dim oBabelFile As BabelFile
        Dim oClientDatabase As DAL = Nothing
        Dim oClientDatabaseSource As DAL = Nothing
        Dim oBatches As Batches
        Dim oBatch As Batch

        Try
            ' Company and database profile are fixed at 1 for both connections, so both DAL
            ' objects point at the same ERP database.
            lCompany_ID = 1
            bFnished = True

            If bLog Then
                oBabelLog.AddLogEvent("TreatCoda - Før kobling mot database ", 8)
                oBabelLog.AddLogEvent(sSQL, 8)
            End If

            ' This first connection runs the header queries and the outer per-supplier reader.
            oClientDatabase = New DAL
            oClientDatabase.TypeOfMatching = DAL.MatchingType.Not_Specified
            oClientDatabase.TypeOfDB = DAL.DatabaseType.ERPDB
            oClientDatabase.Company_ID = lCompany_ID
            oClientDatabase.DBProfile_ID = 1

            If bLog Then
                oBabelLog.AddLogEvent("TreatCoda - Før _ConnectToDB ", 8)
                oBabelLog.AddLogEvent(sSQL, 8)
            End If
            ' A failed connect is turned into an exception so the Catch block closes whatever was
            ' opened and adds the function name.
            If Not oClientDatabase.ConnectToDB Then
                Throw New Exception(oClientDatabase.ErrorMessage)
            End If

            ' A second connection is needed because the detail query in oas_dttdetail runs while
            ' the outer payment reader on oClientDatabase is still open and being read row by row.
            oClientDatabaseSource = New DAL()
            oClientDatabaseSource.TypeOfMatching = DAL.MatchingType.Not_Specified
            oClientDatabaseSource.TypeOfDB = DAL.DatabaseType.ERPDB
            oClientDatabaseSource.Company_ID = lCompany_ID
            oClientDatabaseSource.DBProfile_ID = 1

            If bLog Then
                oBabelLog.AddLogEvent("TreatCoda - Før _ConnectToDB ", 8)
                oBabelLog.AddLogEvent(sSQL, 8)
            End If
            If Not oClientDatabaseSource.ConnectToDB Then
                Throw New Exception(oClientDatabaseSource.ErrorMessage)
            End If

            ' connections OK, lets look after CODA-specials:

            If bLog Then
                oBabelLog.AddLogEvent("TreatCoda - Før GetERPDBInfo ", 8)
                oBabelLog.AddLogEvent(sSQL, 8)
            End If
            ' get bankcodes from the ERP database
            ' ---------------------------
            aArray = GetERPDBInfo(lCompany_ID, 1, -1)

            If bLog Then
                oBabelLog.AddLogEvent("TreatCoda - Før frmCoda.SetConnection ", 8)
                oBabelLog.AddLogEvent(sSQL, 8)
            End If

            ' Creating form and insert global connection:
            frmCoda.SetConnection(oClientDatabase)

            ' fill cmbUser
            ' ------------
            sSQL = "SELECT DISTINCT usrcode FROM oas_dttheader"
            ' The distinct user codes feed cmbUser before the form is shown, so the user can
            ' choose whose payment run to export.
            oClientDatabase.SQL = sSQL

            frmCoda.cmbUser.Items.Clear()
            ' A failed execute throws with message 45002 from LRSCommon plus the DAL error text.
            If oClientDatabase.Reader_Execute() Then
                Do While oClientDatabase.Reader_ReadRecord()
                    frmCoda.cmbUser.Items.Add(oClientDatabase.Reader_GetString("usrcode"))
                Loop
            Else
                Throw New Exception(LRSCommon(45002) & oClientDatabase.ErrorMessage)
            End If

            If bLog Then
                oBabelLog.AddLogEvent("TreatCoda - Før frmCoda.Show ", 8)
                oBabelLog.AddLogEvent(sSQL, 8)
            End If

            ' Style 1 shows the form modally, so execution waits here until the user closes
            ' frmCoda; its bContinue flag and Get*Code methods then carry the selection.
            VB6.ShowForm(frmCoda, 1, frmStart)

            ' The user closed the form without continuing, so the function returns False without
            ' touching the BabelFiles.
            If frmCoda.bContinue Then

                ' Important : in a Coda-file there can only be one currency, and only one
                ' account combination (as accnum/acnum combination)
                sSQL = "SELECT DISTINCT curcode, acnum, acref FROM oas_dttcursum "
                ' Each value from the form has its apostrophes doubled before it goes inside a
                ' quoted SQL literal, so a code such as O'B becomes 'O''B'. The same four filters
                ' (cmpcode, pcmcode, usrcode, prlcode) are repeated in every later query.
                sSQL = sSQL & "WHERE cmpcode='" & Replace(frmCoda.GetcmpCode(), "'", "''") & "' AND "
                sSQL = sSQL & "pcmcode='" & Replace(frmCoda.GetpcmCode(), "'", "''") & "' AND usrcode='"
                sSQL = sSQL & Replace(frmCoda.GetUsrCode(), "'", "''") & "' AND prlcode= '" & Replace(frmCoda.GetprlCode(), "'", "''") & "'"

                If bLog Then
                    oBabelLog.AddLogEvent("Første SQL ", 8)
                    oBabelLog.AddLogEvent(sSQL, 8)
                End If
                ' First we need to find out if there should be several output-files:
                iCounter = 0
                ' Set first SQL;
                oClientDatabase.SQL = sSQL

                ' This pass only needs to know whether there is one combination or more than one,
                ' and it keeps the currency and accounts of the row it read.
                If oClientDatabase.Reader_Execute() Then
                    ' find number of lines:
                    Do While oClientDatabase.Reader_ReadRecord()
                        iCounter = iCounter + 1
                        sCodaCurrency = oClientDatabase.Reader_GetString("curcode")
                        sAccNo = oClientDatabase.Reader_GetString("acnum")
                        sAccRef = oClientDatabase.Reader_GetString("acref")
                        ' Leaves the loop as soon as a second row has been counted, so iCounter
                        ' ends as 0, 1 or 2. Only the value 1 leads on to building payments.
                        If iCounter > 1.5 Then Exit Do
                    Loop
                Else
                    Throw New Exception(LRSCommon(45002) & oClientDatabase.ErrorMessage)
                End If

                ' Only one currency/account combination is handled here
                If iCounter = 1 Then

                    ' Only here do sCodaCurrency, sAccNo and sAccRef hold the values of the single
                    ' combination. sAccNo becomes the debit account of every payment.
                    If bLog Then
                        oBabelLog.AddLogEvent("Resultat første SQL ", 8)
                        oBabelLog.AddLogEvent("rs!curcode, rs!acnum, rs!acref - " & sCodaCurrency & ", " & sAccNo & ", " & sAccRef, 8)
                    End If

                    ' Gets the sequence numbers of the run in the chosen currency, ordered by
                    ' seqno and ccode. Each sequence number is then handled by its own payment
                    ' query.
                    sSQL = "SELECT DISTINCT seqno, ccode FROM oas_dttsumm WHERE "
                    sSQL = sSQL & "cmpcode='" & Replace(frmCoda.GetcmpCode(), "'", "''") & "' AND "
                    sSQL = sSQL & "pcmcode='" & Replace(frmCoda.GetpcmCode(), "'", "''") & "' AND usrcode='"
                    sSQL = sSQL & Replace(frmCoda.GetUsrCode(), "'", "''") & "' AND prlcode= '" & Replace(frmCoda.GetprlCode(), "'", "''") & "'"
                    sSQL = sSQL & " AND curcode ='" & Replace(sCodaCurrency, "'", "''") & "'"
                    sSQL = sSQL & " ORDER BY seqno, ccode"

                    If bLog Then
                        oBabelLog.AddLogEvent("Andre SQL ", 8)
                        oBabelLog.AddLogEvent(sSQL, 8)
                    End If

                    oClientDatabase.SQL = sSQL

                    ' A failed execute throws. A successful query with no rows shows a message and
                    ' returns False instead.
                    If oClientDatabase.Reader_Execute() Then
                        If oClientDatabase.Reader_HasRows Then

                            ' The sequence rows are copied into lists first, because the same
                            ' connection is reused for the per-sequence queries below, and those
                            ' would replace this reader.
                            Do While oClientDatabase.Reader_ReadRecord
                                aSeqNo.Add(oClientDatabase.Reader_GetString("seqno"))
                                aChargeCode.Add(oClientDatabase.Reader_GetString("ccode"))
                            Loop

                            ' Every BabelFile receives the same payments, since none of the
                            ' queries depend on the file. Any batches the file already had are
                            ' replaced by a new collection holding one batch.
                            For Each oBabelFile In oBabelFiles

                                oBatches = New Batches()

                                oBabelFile.Batches = oBatches
                                oBatch = oBabelFile.Batches.Add
                                oBatch.VB_Profile = oBabelFile.VB_Profile
                                ' one batch in each Coda-file
                                dTotalAmountBatch = 0
                                ' Totals and the supplier-key sentinels restart for each file, so
                                ' each file's first row opens a new payment and batch sums never
                                ' carry across files.
                                dTotalAmount = 0
                                sElmcodeTemp = "xyzdummy"
                                sElmNameTemp = "xyzdummy"
                                sAcnumTemp = "xyzdummy"

                                ' The sentinels are not reset between sequence numbers. A sequence
                                ' whose first row has the same elmcode, elmname and acnum as the
                                ' last row of the previous sequence therefore continues that
                                ' payment.
                                For iSeq As Integer = 0 To aSeqNo.Count - 1

                                    sCodaSeqNo = aSeqNo(iSeq)
                                    sChargeCode = aChargeCode(iSeq)
                                    If bLog Then
                                        oBabelLog.AddLogEvent("Resultat andre SQL ", 8)
                                        oBabelLog.AddLogEvent("rs!seqno, rs!ccode " & sCodaSeqNo & ", " & sChargeCode, 8)
                                    End If
                                    ' Create paymentsrecord
                                    ' -------------------------
                                    ' Get payment-element, originates from table oas_dttsumm
                                    sSQL = "SELECT elmcode, bankccode, acnum, elmname, add1, add2,add3, add5, postcode, "
                                    ' The select list names bankadd2 twice. Each field is fetched
                                    ' by column name through Reader_GetString.
                                    sSQL = sSQL & "swift, bankname, bankadd1, bankadd2, bankadd3, Country, add6, "
                                    sSQL = sSQL & "intadd6,acref,pcmcode,bankadd5,bankadd6,addname,add4,bankadd2 "

                                    ' Rows are ordered by elmcode, elmname and acnum, so all rows
                                    ' of one supplier come together, and the key comparison below
                                    ' starts one payment per supplier.
                                    sSQL = sSQL & "FROM oas_dttsumm WHERE cmpcode='" & Replace(frmCoda.GetcmpCode(), "'", "''") & "' AND "
                                    sSQL = sSQL & "pcmcode='" & Replace(frmCoda.GetpcmCode(), "'", "''") & "' AND usrcode='"
                                    sSQL = sSQL & Replace(frmCoda.GetUsrCode(), "'", "''") & "' AND prlcode='" & Replace(frmCoda.GetprlCode(), "'", "''") & "' AND curcode='"
                                    ' seqno is added without quotes and without escaping, as a
                                    ' numeric comparison on the value read from oas_dttsumm.
                                    sSQL = sSQL & Replace(sCodaCurrency, "'", "''") & "' AND seqno=" & sCodaSeqNo
                                    sSQL = sSQL & " ORDER BY elmcode, elmname, acnum"
                                    ' This first execute only counts the rows for the log line. It
                                    ' uses up the reader, so the same SQL is executed again for
                                    ' the real pass.
                                    iCounter = 0
                                    ' Set first SQL;
                                    oClientDatabase.SQL = sSQL
                                    If oClientDatabase.Reader_Execute() Then
                                        Do While oClientDatabase.Reader_ReadRecord
                                            iCounter = iCounter + 1
                                        Loop
                                    End If
                                    If bLog Then
                                        oBabelLog.AddLogEvent("Test av  PaymentLoop, iCounter =" & Str(iCounter), 8)
                                    End If
                                    If bLog Then
                                        oBabelLog.AddLogEvent("Tredje SQL ", 8)
                                        oBabelLog.AddLogEvent(sSQL, 8)
                                    End If

                                    ' First Payment
                                    oClientDatabase.SQL = sSQL

                                    ' Each row read here is one payment element. Rows with the
                                    ' same supplier key as the previous row update the same
                                    ' oPayment instead of adding another one.
                                    If oClientDatabase.Reader_Execute() Then
                                        Do While oClientDatabase.Reader_ReadRecord

                                            ' Create a new payment for each receiver
                                            ' --------------------------------------------

                                            If bLog Then
                                                oBabelLog.AddLogEvent("Starten av Do While PaymentLoop", 8)
                                            End If
                                            ' A change in any of the three key fields means a new
                                            ' supplier. Because VB's And evaluates every operand,
                                            ' all three columns are read for every row.
                                            If Not (oClientDatabase.Reader_GetString("elmcode") = sElmcodeTemp And oClientDatabase.Reader_GetString("elmname") = sElmNameTemp And oClientDatabase.Reader_GetString("acnum") = sAcnumTemp) Then
                                                ' ny leverandør:
                                                If bLog Then
                                                    oBabelLog.AddLogEvent("Resultat tredje SQL, ny leverandør ", 8)
                                                    oBabelLog.AddLogEvent("rsPayment!elmcode, rsPayment!elmname, rsPayment!acnum - " & oClientDatabase.Reader_GetString("elmcode") & ", " & oClientDatabase.Reader_GetString("elmname") & ", " & oClientDatabase.Reader_GetString("acnum"), 8)
                                                End If
                                                ' The finished supplier's running total is added to
                                                ' the batch before it is reset. For the very first
                                                ' payment dTotalAmount is still 0, so nothing is
                                                ' added.
                                                dTotalAmountBatch = dTotalAmountBatch + dTotalAmount
                                                dTotalAmount = 0
                                                ' oPayment stays pointed at this payment for the
                                                ' following rows of the same supplier, and the field
                                                ' assignments below overwrite its values with each
                                                ' row.
                                                oPayment = oBatch.Payments.Add
                                                oPayment.VB_Profile = oBabelFile.VB_Profile

                                                ' Remembering the new key is what makes the next row
                                                ' with the same elmcode, elmname and acnum join this
                                                ' payment.
                                                sElmcodeTemp = oClientDatabase.Reader_GetString("elmcode")
                                                sElmNameTemp = oClientDatabase.Reader_GetString("elmname")
                                                sAcnumTemp = oClientDatabase.Reader_GetString("acnum")
                                            End If

                                            ' Dots are stripped from the paying account, so
                                            ' 1234.56.78901 becomes 12345678901.
                                            oPayment.I_Account = Replace(sAccNo, ".", "")
                                            ' The receiver account is trimmed as well as stripped
                                            ' of dots. It may still start with NO here; that
                                            ' prefix is reduced to 11 characters after the
                                            ' invoices are read.
                                            oPayment.E_Account = Trim$(Replace(oClientDatabase.Reader_GetString("acnum"), ".", ""))
                                            oPayment.E_Name = oClientDatabase.Reader_GetString("elmname")
                                            oPayment.E_Adr1 = oClientDatabase.Reader_GetString("add1")
                                            oPayment.E_Adr2 = oClientDatabase.Reader_GetString("add2")
                                            oPayment.REF_Own = ""

                                            ' A row counts as domestic when bankccode is empty or
                                            ' equals NO in any letter case. Domestic rows take zip
                                            ' code and city, while foreign rows take bank and
                                            ' SWIFT data instead.
                                            If EmptyString(oClientDatabase.Reader_GetString("bankccode")) Or UCase(oClientDatabase.Reader_GetString("bankccode")) = "NO" Then
                                                ' domestic
                                                oPayment.E_Zip = oClientDatabase.Reader_GetString("postcode")
                                                oPayment.E_City = oClientDatabase.Reader_GetString("add5")
                                                ' In this branch the value is empty or NO, so the
                                                ' foreign-only notification block in the detail loop
                                                ' is skipped.
                                                sBankCountryCode = oClientDatabase.Reader_GetString("bankccode")

                                            Else
                                                ' foreign
                                                oPayment.E_City = oClientDatabase.Reader_GetString("add6")
                                                ' The foreign branch takes the city from add6 and
                                                ' puts the Country column into the third address
                                                ' line.
                                                oPayment.E_Adr3 = oClientDatabase.Reader_GetString("Country")
                                                oPayment.BANK_SWIFTCode = oClientDatabase.Reader_GetString("SWIFT")
                                                oPayment.BANK_Name = oClientDatabase.Reader_GetString("bankname")
                                                oPayment.BANK_Adr1 = oClientDatabase.Reader_GetString("bankadd1")
                                                oPayment.BANK_Adr2 = oClientDatabase.Reader_GetString("bankadd5")
                                                oPayment.BANK_Adr3 = oClientDatabase.Reader_GetString("bankadd6")

                                                ' The correspondent-bank SWIFT code on the next line
                                                ' comes from intadd6.
                                                oPayment.BANK_CountryCode = oClientDatabase.Reader_GetString("bankccode")
                                                ' getting from intadd6 instead of acnum
                                                oPayment.BANK_SWIFTCodeCorrBank = oClientDatabase.Reader_GetString("intadd6")

                                                ' An empty acref means the payer takes the domestic
                                                ' charges and the receiver takes the foreign ones.
                                                If EmptyString(oClientDatabase.Reader_GetString("acref")) Then
                                                    oPayment.MON_ChargeMeDomestic = True
                                                    oPayment.MON_ChargeMeAbroad = False
                                                Else
                                                    ' With a non-empty acref the flags are only changed
                                                    ' when a pattern matches. For example, BENOUR sets
                                                    ' ChargeMeDomestic to False and ChargeMeAbroad to
                                                    ' True, while any other value leaves both flags as
                                                    ' they already were on the payment.
                                                    If Left$(oClientDatabase.Reader_GetString("acref"), 3) = "BEN" Then
                                                        oPayment.MON_ChargeMeDomestic = False
                                                    End If
                                                    ' Mid$ from position 4 takes the whole rest of the
                                                    ' string, so only an acref of exactly three
                                                    ' characters followed by OUR matches.
                                                    If Mid$(oClientDatabase.Reader_GetString("acref"), 4) = "OUR" Then
                                                        oPayment.MON_ChargeMeAbroad = True
                                                    End If

                                                End If
                                                ' Same assignment as in the domestic branch, so the
                                                ' detail loop sees the country code of the current
                                                ' row.
                                                sBankCountryCode = oClientDatabase.Reader_GetString("bankccode")

                                            End If

                                            ' create one Freetext-record for invoice, built up from
                                            ' info in oas_dttdetail
                                            ' ------------------------------------------

                                            ' Get details, from oas_dttdetail
                                            sSQL = "SELECT duedatex, valnet0, ref1,ref2,ref3,curcode, valnet_DP,"
                                            ' The detail rows are chosen by run filters, currency
                                            ' and sequence number only, not by supplier, so every
                                            ' payment row of one sequence reads the same detail
                                            ' rows.
                                            sSQL = sSQL & "ref5, ref6, usrref2, ref4,usrref1,docnum, doccode "

                                            sSQL = sSQL & "FROM oas_dttdetail WHERE cmpcode='" & Replace(frmCoda.GetcmpCode(), "'", "''")
                                            sSQL = sSQL & "' AND pcmcode='" & Replace(frmCoda.GetpcmCode(), "'", "''") & "' AND "
                                            sSQL = sSQL & "usrcode='" & Replace(frmCoda.GetUsrCode(), "'", "''") & "' AND prlcode='"
                                            sSQL = sSQL & Replace(frmCoda.GetprlCode(), "'", "''") & "' AND curcode='" & Replace(sCodaCurrency, "'", "''") & "' "
                                            sSQL = sSQL & "AND seqno=" & sCodaSeqNo

                                            ' Runs on the second connection so the outer reader on
                                            ' oClientDatabase stays positioned on the current
                                            ' payment row.
                                            oClientDatabaseSource.SQL = sSQL

                                            ' iPosition counts the detail rows read for this
                                            ' payment row, so payment-level fields are filled from
                                            ' the first one.
                                            iPosition = 0
                                            ' Set first SQL;

                                            If oClientDatabaseSource.Reader_Execute() Then
                                                ' No detail rows means no invoice for this payment
                                                ' row, but the payment keeps its fields and the
                                                ' current running total.
                                                If oClientDatabaseSource.Reader_HasRows Then

                                                    Do While oClientDatabaseSource.Reader_ReadRecord
                                                        If bLog Then
                                                            oBabelLog.AddLogEvent("Resultat rsInvoice ", 8)
                                                            ' The log line reads from both readers at once,
                                                            ' which works only because they belong to separate
                                                            ' connections.
                                                            oBabelLog.AddLogEvent("rsPayment!elmname, rsPayment!acnum, rsInvoice!ref3, rsInvoice!ref4, rsInvoice!usrref1  - " & oClientDatabase.Reader_GetString("elmname") & ", " & oClientDatabase.Reader_GetString("acnum") & ", " & oClientDatabaseSource.Reader_GetString("ref3") & ", " & oClientDatabaseSource.Reader_GetString("ref4") & ", " & oClientDatabaseSource.Reader_GetString("usrref1"), 8)

                                                        End If
                                                        iPosition = iPosition + 1
                                                        ' Payment date, notification and invoice currency
                                                        ' come from the first detail row only.
                                                        If iPosition = 1 Then
                                                            ' ---------- Fill only once per payment: ------------------------

                                                            If Len(oClientDatabaseSource.Reader_GetString("duedatex")) = 5 Then
                                                                ' A due date of five characters gets 200 in front
                                                                ' and six characters get 20, so 51231 becomes
                                                                ' 20051231 and 101231 becomes 20101231.
                                                                oPayment.DATE_Payment = "200" & oClientDatabaseSource.Reader_GetString("duedatex")
                                                            Else
                                                                oPayment.DATE_Payment = "20" & oClientDatabaseSource.Reader_GetString("duedatex")
                                                            End If

                                                            ' NOTIFICATION (ONLY FOREIGN)
                                                            If Not EmptyString(sBankCountryCode) And UCase$(sBankCountryCode) <> "NO" Then
                                                                ' ref6 starting with T gives TELEX. FT fails the
                                                                ' first test because it does not start with T, so it
                                                                ' reaches the ElseIf and gives FAX.
                                                                If Left$(oClientDatabaseSource.Reader_GetString("ref6"), 1) = "T" Then
                                                                    oPayment.NOTI_NotificationType = "TELEX"
                                                                ElseIf Left$(oClientDatabaseSource.Reader_GetString("ref6"), 2) = "FT" Then
                                                                    oPayment.NOTI_NotificationType = "FAX"
                                                                End If
                                                                ' The notification ident is ref6 from its second
                                                                ' character on, so T12345 gives 12345 and FT555
                                                                ' gives T555. Values of two characters or fewer
                                                                ' leave the ident unset.
                                                                If Len(oClientDatabaseSource.Reader_GetString("ref6")) > 2 Then
                                                                    oPayment.NOTI_NotificationIdent = Mid$(oClientDatabaseSource.Reader_GetString("ref6"), 2)
                                                                End If
                                                                ' The attention text and the invoice currency are
                                                                ' set only for foreign payments, as the condition
                                                                ' above requires.
                                                                oPayment.NOTI_NotificationAttention = oClientDatabaseSource.Reader_GetString("ref4")
                                                                oPayment.MON_InvoiceCurrency = oClientDatabaseSource.Reader_GetString("curcode")
                                                            End If

                                                        End If

                                                        ' Each detail row read becomes its own invoice under
                                                        ' the current payment.
                                                        oInvoice = oPayment.Invoices.Add
                                                        If bLog Then
                                                            oBabelLog.AddLogEvent("Etter Invoices.Add", 8)
                                                        End If

                                                        ' Calculate total amount pr. payment:

                                                        ' ---------- Fill only once per invoice ( for a payment): ------------------------
                                                        ' handle negative amounts
                                                        If InStr(oClientDatabaseSource.Reader_GetString("valnet0"), "-") > 0 Then
                                                            ' Any minus sign in valnet0, leading or trailing, is
                                                            ' removed and the result is negated. Both -150.00
                                                            ' and 150.00- therefore give -150. CDbl parses with
                                                            ' the current culture.
                                                            oInvoice.MON_InvoiceAmount = CDbl(Replace(oClientDatabaseSource.Reader_GetString("valnet0"), "-", "")) * -1
                                                        Else
                                                            oInvoice.MON_InvoiceAmount = CDbl(oClientDatabaseSource.Reader_GetString("valnet0"))
                                                        End If
                                                        ' dTotalAmount is the running sum for the current
                                                        ' supplier. It is written to the payment after the
                                                        ' detail loop and added to the batch when the next
                                                        ' supplier starts.
                                                        dTotalAmount = dTotalAmount + oInvoice.MON_InvoiceAmount

                                                        ' Rows whose doccode is XPTECTM get no Unique_Id.
                                                        ' All other rows take it from usrref1 or ref3,
                                                        ' depending on the account prefix.
                                                        If oClientDatabaseSource.Reader_GetString("doccode") = "XPTECTM" Then
                                                        Else
                                                            ' E_Account still holds the full value here, because
                                                            ' the reduction to 11 characters happens after this
                                                            ' loop. An account starting with NO takes usrref1,
                                                            ' but only when it is not empty.
                                                            If Left$(oPayment.E_Account, 2) = "NO" Then
                                                                ' Unique_Id from usrref1
                                                                If Not EmptyString(oClientDatabaseSource.Reader_GetString("usrref1")) Then
                                                                    oInvoice.Unique_Id = oClientDatabaseSource.Reader_GetString("usrref1")
                                                                End If
                                                            Else
                                                                ' Unique_Id from ref3, to ensure match with ERP-info
                                                                oInvoice.Unique_Id = oClientDatabaseSource.Reader_GetString("ref3")
                                                            End If

                                                        End If

                                                        ' ref1 is used both as the invoice number and as the
                                                        ' first free-text line. docnum becomes the invoice's
                                                        ' own reference.
                                                        oInvoice.InvoiceNo = oClientDatabaseSource.Reader_GetString("ref1")
                                                        '   REF-field:
                                                        oInvoice.REF_Own = oClientDatabaseSource.Reader_GetString("docnum")

                                                        ' This is an exact, case-sensitive comparison with
                                                        ' U, unlike the NO checks, which use UCase.
                                                        If sBankCountryCode = "U" Then
                                                            oInvoice.STATEBANK_Code = oClientDatabaseSource.Reader_GetString("ref5")
                                                        End If

                                                        If bLog Then
                                                            oBabelLog.AddLogEvent("oFreetexts.Add", 8)
                                                        End If
                                                        ' Two free-text lines are added per invoice: ref1
                                                        ' first, then ref2.
                                                        oFreeText = oInvoice.Freetexts.Add
                                                        oFreeText.Text = oClientDatabaseSource.Reader_GetString("ref1")
                                                        oFreeText = oInvoice.Freetexts.Add
                                                        oFreeText.Text = oClientDatabaseSource.Reader_GetString("ref2")
                                                        Exit Do
                                                    Loop
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002) & oClientDatabaseSource.ErrorMessage)
                                            End If

                                            ' The NO test is case-sensitive and runs again for
                                            ' each row of the same supplier. Once an account is
                                            ' cut to 11 characters it normally no longer starts
                                            ' with NO.
                                            If Left$(oPayment.E_Account, 2) = "NO" Then
                                                ' Keeps the last 11 characters, so a 15-character
                                                ' value drops NO and the next two characters.
                                                oPayment.E_Account = Right$(oPayment.E_Account, 11) ' Norwegian account, 11 digits
                                            End If

                                            ' Written after every row, so when the supplier's last
                                            ' row has been read the payment holds that supplier's
                                            ' full total.
                                            oPayment.MON_InvoiceAmount = dTotalAmount

                                            ' The id is computed from the paying account, the file
                                            ' profile and iFileSetup_ID, and stored on the
                                            ' payment. All payments share sAccNo, so they all get
                                            ' the same paying account.
                                            x = oPayment.VB_SetFilenameOut_ID(oPayment.I_Account, "", oBabelFile.VB_Profile, iFileSetup_ID)
                                            oPayment.VB_FilenameOut_ID = x
                                            If bLog Then
                                                oBabelLog.AddLogEvent("Slutten av PaymentLoop", 8)
                                            End If
                                        Loop

                                    Else
                                        Throw New Exception(LRSCommon(45002) & oClientDatabase.ErrorMessage)
                                    End If
                                Next
                                ' The last supplier of the file never meets a key change, so its
                                ' total is added to the batch here, once the sequence loop has
                                ' finished.
                                dTotalAmountBatch = dTotalAmountBatch + dTotalAmount
                                ' The batch amount is the sum of the payment totals of this file
                                ' only, since dTotalAmountBatch was reset at the start of the
                                ' file.
                                oBatch.MON_InvoiceAmount = dTotalAmountBatch
                            Next oBabelFile

                            ' Reached after every BabelFile has been filled.
                            bFnished = True

                        Else
                            ' No sequence rows for the chosen currency: the user is told, and
                            ' False is returned so the caller can stop.
                            bFnished = False
                            MsgBox("Ingen betalinger funnet!" & vbCrLf & "Program avbrytes!", MsgBoxStyle.Critical, "PelnoVik Coda")
                        End If  ' if Reader_HasRows then
                    Else
                        Throw New Exception(LRSCommon(45002) & oClientDatabase.ErrorMessage)
                    End If
                Else
                    ' Zero or more than one currency/account combination: returns False without a
                    ' message.
                    bFnished = False
                End If

                ' The result is assigned to the function name instead of using Return, so
                ' execution continues to the cleanup after the Try block.
                TreatCoda = bFnished
            Else
                ' Returning False here still runs the connection cleanup below.
                TreatCoda = False
            End If

        Catch ex As Exception
            ' On error both connections are closed before the exception is rethrown, whichever of
            ' them had been created.
            If Not oClientDatabase Is Nothing Then
                oClientDatabase.Close()
                oClientDatabase = Nothing
            End If
            If Not oClientDatabaseSource Is Nothing Then
                oClientDatabaseSource.Close()
                oClientDatabaseSource = Nothing
            End If
            ' A new exception is thrown with the function name and a line break in front of the
            ' original message. Only the message text is carried over, not the original exception
            ' object.
            Throw New System.Exception("Function: TreatCoda" & vbCrLf & ex.Message)
        End Try

        ' On normal completion, including every False path, both connections are closed here.
        If Not oClientDatabase Is Nothing Then
            oClientDatabase.Close()
            oClientDatabase = Nothing
        End If
        If Not oClientDatabaseSource Is Nothing Then
            oClientDatabaseSource.Close()
            oClientDatabaseSource = Nothing
        End If

    End Function

End Module

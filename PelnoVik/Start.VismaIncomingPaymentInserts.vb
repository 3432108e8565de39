' Reads posting data for an incoming payment from the current customer-transaction row and turns
' each payment into SQL INSERT text for the WaVo voucher-line table in the named database.
' Visma_RetrievePostingInfo fills the rest amount, cross reference, journal number and R1-R12
' values, which the customer-line builder then takes as parameters. That builder calls the
' info-fields helper for its reference and text columns and, when it has a cross reference,
' queries CustTr for the original amount and rate. The deviation and GL builders produce the
' balancing lines. The three builders return their INSERT text without running it, and the
' customer and deviation builders also adjust ByRef running totals that the caller carries across
' the lines of one batch.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Data.SqlClient
Imports valdeNia.BabelFiles
Imports vbLog.Logging
Imports Microsoft.VisualBasic.FileIO
Imports BabelSetup

Partial Module Start
    'NB! NB!! Hvis aktiviterer matching av Kid, også innlesning av KID samme dato, sende over skjermen KID som ekstra parameter, eller opprette
    '   matchingrutine som takler innlesning av KID.
    Private Function Visma_RetrievePostingInfo(ByVal oMyDal As valdeNia.DAL, ByVal iWalkThroughs As Integer, ByVal oinvoice As valdeNia.Invoice, ByRef nRestAmount As Double, ByRef sAgRef_CrossReferenceInVisma As String, ByRef lJournalNo As Long, ByRef sR1_ReskPosting As String, ByRef sR2_ReskPosting As String, ByRef sR3_ReskPosting As String, ByRef sR4_ReskPosting As String, ByRef sR5_ReskPosting As String, ByRef sR6_ReskPosting As String, ByRef sR7_ReskPosting As String, ByRef sR8_ReskPosting As String, ByRef sR9_ReskPosting As String, ByRef sR10_ReskPosting As String, ByRef sR11_ReskPosting As String, ByRef sR12_ReskPosting As String, ByRef sCustomerNo As String, ByRef sExtRef3 As String, ByRef sDatePayment As String) As Boolean
        ' Reads from the row the DAL reader is currently on, so the caller must have executed and
        ' advanced the reader first. It returns True or throws, because any error is rethrown with
        ' the function name put in front of the message.
        Dim bReturnValue As Boolean = False
        Try

            ' On the first pass the posting data comes from the customer-transaction row. On any
            ' other pass the rest amount comes from the invoice and ExtRef3 gets the A/G text, and
            ' the cross reference, journal number and R fields are left as they were.
            If iWalkThroughs = 1 Then
                nRestAmount = Math.Round(CDbl(oMyDal.Reader_GetString("RAm", True)), 2)
                sAgRef_CrossReferenceInVisma = oMyDal.Reader_GetString("REF", True)
                ' Despite its name this holds the RCshAm column rounded to two decimals. CshDueDt
                ' is compared numerically with the payment date, so both must be numeric strings
                ' in the same date format.
                Dim dDueDate As Double = Math.Round(CDbl(oMyDal.Reader_GetString("RCshAm", True)), 2)
                Dim lCshDueDt As Long = CDbl(oMyDal.Reader_GetString("CshDueDt", True))
                If lCshDueDt <> 0 Then
                    If dDueDate <> 0 Then
                        ' The rest amount is replaced by RCshAm only when RCshAm is set and
                        ' smaller, CshDueDt is on or after the payment date, and the invoice
                        ' amount in hundredths differs from the full rest amount. Example: RAm
                        ' 1000.00 and RCshAm 980.00 with invoice 98000 gives 980.00, while invoice
                        ' 100000 keeps 1000.00.
                        If dDueDate < nRestAmount Then
                            If lCshDueDt >= CLng(sDatePayment) Then
                                If nRestAmount * 100 = (oinvoice.MON_InvoiceAmount) Then
                                Else
                                    nRestAmount = dDueDate
                                End If
                            End If
                        End If
                    End If
                End If
                ' lJournalNo retrieves a file number for the original transaction (if any found), else it returns zero
                If Not vb_Utils.EmptyString(oMyDal.Reader_GetString("JNo", True)) Then
                    lJournalNo = oMyDal.Reader_GetString("JNo", True)
                Else
                    lJournalNo = 0
                End If
                ' R1 to R6 fall back to "0" when empty because they are inserted unquoted as
                ' numbers. R7 to R12 are copied as read and later inserted as quoted text.
                If Not vb_Utils.EmptyString(oMyDal.Reader_GetString("R1", True)) Then
                    sR1_ReskPosting = oMyDal.Reader_GetString("R1", True)
                Else
                    sR1_ReskPosting = "0"
                End If
                If Not vb_Utils.EmptyString(oMyDal.Reader_GetString("R2", True)) Then
                    sR2_ReskPosting = oMyDal.Reader_GetString("R2", True)
                Else
                    sR2_ReskPosting = "0"
                End If
                If Not vb_Utils.EmptyString(oMyDal.Reader_GetString("R3", True)) Then
                    sR3_ReskPosting = oMyDal.Reader_GetString("R3", True)
                Else
                    sR3_ReskPosting = "0"
                End If
                If Not vb_Utils.EmptyString(oMyDal.Reader_GetString("R4", True)) Then
                    sR4_ReskPosting = oMyDal.Reader_GetString("R4", True)
                Else
                    sR4_ReskPosting = "0"
                End If
                If Not vb_Utils.EmptyString(oMyDal.Reader_GetString("R5", True)) Then
                    sR5_ReskPosting = oMyDal.Reader_GetString("R5", True)
                Else
                    sR5_ReskPosting = "0"
                End If
                If Not vb_Utils.EmptyString(oMyDal.Reader_GetString("R6", True)) Then
                    sR6_ReskPosting = oMyDal.Reader_GetString("R6", True)
                Else
                    sR6_ReskPosting = "0"
                End If
                sR7_ReskPosting = oMyDal.Reader_GetString("R7", True)
                sR8_ReskPosting = oMyDal.Reader_GetString("R8", True)
                sR9_ReskPosting = oMyDal.Reader_GetString("R9", True)
                sR10_ReskPosting = oMyDal.Reader_GetString("R10", True)
                sR11_ReskPosting = oMyDal.Reader_GetString("R11", True)
                sR12_ReskPosting = oMyDal.Reader_GetString("R12", True)

            Else
                nRestAmount = Math.Round(oinvoice.MON_InvoiceAmount / 100, 2)
                sExtRef3 = LRS(35198) ' A/G-transaksjoner
            End If
            ' CustNo is read in both branches, so the reader must be on a row carrying that column
            ' even when iWalkThroughs is not 1.
            sCustomerNo = oMyDal.Reader_GetString("CustNo", True)

            bReturnValue = True

        Catch ex As Exception
            Throw New Exception("Visma_RetrievePostingInfo" & vbCrLf & ex.Message)

        End Try

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Builds, but does not run, the INSERT for the customer line of one payment or invoice.
    ''' nAmountToUse is in hundredths of the payment currency, since it is compared with RCurAm*100.
    ''' dCurAmToUse, which is written to Am, is in hundredths of company currency. The ByRef totals
    ''' are shared across calls and adjusted here according to the sign of the amount.
    ''' </summary>
    Private Function Visma_CreateINSERTforincomingPayments(ByVal oMyDal As valdeNia.DAL, ByVal sDatabaseName As String, ByVal oBabel As valdeNia.BabelFile, ByVal oPayment As valdeNia.Payment, ByVal oinvoice As valdeNia.Invoice, ByVal sKOKODatabaseName As String, ByVal sUser As String, ByRef nBndNo_NextBatchNumber As Double, ByRef lWaVo_LnNo As Long, ByVal nNxtVoNo As Double, ByVal iVoTp_VoucherType As Integer, ByVal sExtRef3 As String, ByRef nAmountToUse As Double, ByRef nAmountToUseInGLPosting As Double, ByRef nWaBnd_SmDb As Double, ByRef nWaBnd_SmCr As Double, ByRef nBatchAmount As Double, ByRef nSumTotalAm As Double, ByVal sCurNo As String, ByVal sCustomerNo As String, ByVal sAccountType As String, ByVal bMatched As Boolean, ByVal sAgRef_CrossReferenceInVisma As String, ByRef sR1_ReskPosting As String, ByRef sR2_ReskPosting As String, ByRef sR3_ReskPosting As String, ByRef sR4_ReskPosting As String, ByRef sR5_ReskPosting As String, ByRef sR6_ReskPosting As String, ByRef sR7_ReskPosting As String, ByRef sR8_ReskPosting As String, ByRef sR9_ReskPosting As String, ByRef sR10_ReskPosting As String, ByRef sR11_ReskPosting As String, ByRef sR12_ReskPosting As String, ByRef sTxt As String, ByVal bMatchedOnPayment As Boolean, ByVal lJournalNo As Long, Optional ByVal bAddFreetext As Boolean = False, Optional ByVal nCompanyCurAgainstPaymentCurRate As Double = 0, Optional ByVal nCompanyCurAgainstPaymentCurRateToUseInCalculation As Double = 0, Optional ByVal iCurNoCompany As Integer = 0, Optional ByVal nCompanyCur2AgainstCompanyCurRate As Double = 0, Optional ByVal nCompanyCur2AgainstCompanyCurRateToUseInCalculation As Double = 0, Optional ByVal iCurNo2Company As Integer = 0) As String
        Dim sSQL As String = ""
        Dim sCID As String = ""
        Dim sExtRef1 As String = ""
        Dim sExtRef2 As String = ""
        Dim sTxt2 As String = ""

        Dim sExRtDefinedAtFirstPosting As String = "" ' For use in basing curAMount on Run-amount
        Dim dDefinedExRtAtFirstPosting As Double
        Dim dCurAmToUse As Double ' Based on CustTr.Ram vs. CurAm, CurAm2

        ' Fills CID, ExtRef1-3 and both texts; sTxt goes back to the caller through its ByRef
        ' parameter.
        Call Visma_CreateInfoFieldsForIncomingPayments(sCID, sExtRef1, sExtRef2, sExtRef3, sTxt, sTxt2, oinvoice, oPayment, bMatchedOnPayment, nAmountToUse)

        ' With a cross reference, the original customer transactions decide the company-currency
        ' amount and rate. Without one, both are computed from nAmountToUse and the passed rates.
        If Not vb_Utils.EmptyString(sAgRef_CrossReferenceInVisma) Then
            sSQL = "SELECT Round(RCurAm*100, 0) AS BBRET_Amount, RAm, ExRt, ExRt2, Cur2, VoDt FROM " & sDatabaseName & ".dbo.CustTr WHERE Ref = '" & Replace(sAgRef_CrossReferenceInVisma, "'", "''") & "'"
            ' When RetrievePostingInfo found a journal number, it narrows the lookup to that
            ' journal; zero means any journal.
            If lJournalNo <> 0 Then
                sSQL = sSQL & " AND JNo = " & Trim$(Str(lJournalNo))
            End If
            sSQL = sSQL & " ORDER BY VoDt Desc"
            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows Then

                    ' Each row overwrites the result, so with the newest-first ordering the values
                    ' of the oldest matching row are the ones used.
                    Do While oMyDal.Reader_ReadRecord
                        sExRtDefinedAtFirstPosting = oMyDal.Reader_GetString("RAm", True)
                        ' An empty or zero RAm gives no base, so the amount is converted at the
                        ' passed calculation rate: nAmountToUse 50000 at a rate of 1.5 gives
                        ' 75000.
                        If vb_Utils.EmptyString(sExRtDefinedAtFirstPosting) Or sExRtDefinedAtFirstPosting = "0" Then
                            dCurAmToUse = Math.Round(Math.Abs(nAmountToUse * nCompanyCurAgainstPaymentCurRateToUseInCalculation), 0)
                            dDefinedExRtAtFirstPosting = nCompanyCurAgainstPaymentCurRate
                        Else
                            ' When the remaining currency amount on the original equals the amount
                            ' being paid, the code uses RAm*100 and the original ExRt, so no
                            ' exchange difference arises. Example: RAm 1234.56 gives 123456.
                            If vb_Utils.IsEqualAmount(CDbl(oMyDal.Reader_GetString("BBRET_Amount", True)), nAmountToUse) Then
                                ' Antar at hele kreditnota/invoice er tidligere oppgjort. (Vil overkjøre tidligere covereringer)
                                ' hente ExRt fra orginalbilaget
                                dCurAmToUse = Math.Round(Math.Abs(CDbl(sExRtDefinedAtFirstPosting) * 100), 0)
                                dDefinedExRtAtFirstPosting = CDbl(oMyDal.Reader_GetString("ExRt", True))
                            Else
                                dCurAmToUse = Math.Round(Math.Abs(nAmountToUse * nCompanyCurAgainstPaymentCurRateToUseInCalculation), 0)
                                dDefinedExRtAtFirstPosting = nCompanyCurAgainstPaymentCurRate
                            End If
                        End If
                    Loop
                Else
                    ' If no CustTr row matches the reference, the build stops with message 35209,
                    ' which carries the query text.
                    Throw New Exception("Visma_CreateINSERTForIncomingPayments" & vbCrLf & "35209: " & vbCrLf & LRS(35209, sSQL, "0"))
                End If
            Else
                Throw New Exception(vb_Utils.LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
        Else
            dCurAmToUse = Math.Round(Math.Abs(nAmountToUse * nCompanyCurAgainstPaymentCurRateToUseInCalculation), 0)
            dDefinedExRtAtFirstPosting = nCompanyCurAgainstPaymentCurRate
        End If

        ' The column list and the value list must stay in the same order, and the values are built
        ' in pieces across the sign branches below.
        sSQL = ""
        sSQL = "INSERT INTO " & sDatabaseName & ".dbo.WaVo (BndNo, LnNo, VoNo, VoDt, ValDt, VoTp, BankG, ExtRef1, ExtRef2, ExtRef3, Txt, Txt2, CrAcNo, DbAcNo, CrAcCl, DbAcCl, Am, ExRt, ExRt2, CurAm, CurAm2, Cur, Cur2, "
        sSQL = sSQL & "AgRef, CID, Cust, R1, R2, R3, R4, R5, R6, R7, R8, R9, R10, R11, R12, Task, ChDt, ChTm, ChUsr, DbTxCd, DbTrnCl, CrTrnCl, CrTxCd) "
        sSQL = sSQL & "VALUES (" & Trim$(Str(nBndNo_NextBatchNumber)) & ", " & Trim$(Str(lWaVo_LnNo)) & ", " & Trim$(Str(nNxtVoNo)) & ", " & Trim$(Str(CLng(oPayment.DATE_Payment))) & ", " & Trim$(Str(CLng(oPayment.DATE_Payment)))
        ' BankG is the payer account, and only the last 20 characters of ExtRef2 are kept.
        sSQL = sSQL & ", " & Trim$(Str(iVoTp_VoucherType)) & ", '" & Replace(Trim$(oPayment.E_Account), "'", "''") & "', '" & Replace(sExtRef1, "'", "''") & "', '" & Replace(Right$(sExtRef2, 20), "'", "''") & "'"

        ' A negative amount puts the customer number in DbAcNo with the account type in DbAcCl;
        ' otherwise the customer goes in CrAcNo and CrAcCl. nSumTotalAm, the GL amount and
        ' nBatchAmount always move, but the debit or credit sum moves only when a customer number
        ' is present.
        If nAmountToUse < 0 Then
            nSumTotalAm = nSumTotalAm + Math.Abs(nAmountToUse)
            nAmountToUseInGLPosting = nAmountToUseInGLPosting + Math.Abs(nAmountToUse)
            If sCustomerNo = "0" Or vb_Utils.EmptyString(sCustomerNo) Then
            Else
                ' Example: an amount of -20000 raises nSumTotalAm, the GL amount and SmDb by 20000
                ' each, and lowers nBatchAmount by dCurAmToUse.
                nWaBnd_SmDb = nWaBnd_SmDb - nAmountToUse
            End If
            sSQL = sSQL & ", '" & Replace(Left$(sExtRef3, 20), "'", "''") & "', '" & Replace(sTxt, "'", "''") & "', '" & Replace(sTxt2, "'", "''") & "', 0, " & sCustomerNo & ", 0, " & sAccountType & ", "
            nBatchAmount = nBatchAmount - dCurAmToUse
        Else
            ' Debet Customer, Credit bank
            sSQL = sSQL & ", '" & Replace(Left$(sExtRef3, 20), "'", "''") & "', '" & Replace(sTxt, "'", "''") & "', '" & Replace(sTxt2, "'", "''") & "', " & sCustomerNo & ", 0, " & sAccountType & ", 0, "
            nSumTotalAm = nSumTotalAm - Math.Abs(nAmountToUse)
            nAmountToUseInGLPosting = nAmountToUseInGLPosting - Math.Abs(nAmountToUse)
            If sCustomerNo = "0" Or vb_Utils.EmptyString(sCustomerNo) Then
            Else
                nWaBnd_SmCr = nWaBnd_SmCr + nAmountToUse
            End If
            nBatchAmount = nBatchAmount + dCurAmToUse
        End If

        ' Am gets the company-currency amount and ExRt gets either the original rate or the passed
        ' rate. CurAm gets the absolute payment amount, and CurAm2 gets that amount converted at
        ' the second-currency calculation rate and rounded to whole hundredths.
        sSQL = sSQL & vb_Utils.ConvertFromAmountToString(dCurAmToUse) & ", " & Trim$(Str(dDefinedExRtAtFirstPosting)) & ", " & Trim$(Str(nCompanyCur2AgainstCompanyCurRate)) & ", " & vb_Utils.ConvertFromAmountToString(Math.Abs(nAmountToUse)) _
            & ", " & vb_Utils.ConvertFromAmountToString(Math.Round(Math.Abs(nAmountToUse * nCompanyCur2AgainstCompanyCurRateToUseInCalculation), 0)) & ", " & sCurNo & ", "

        ' Resetting the customer number here affects only the Cust column, because the account
        ' columns above already used the real number.
        If Not bMatched Then
            sCustomerNo = "0"
        End If
        sSQL = sSQL & Trim$(Str(iCurNo2Company)) & ", '" & Replace(sAgRef_CrossReferenceInVisma, "'", "''") & "', '" & Replace(sCID, "'", "''") & "', " & sCustomerNo & ", "
        If Not bMatched Then
            ' Unmatched lines get zero numeric dimensions and empty text dimensions instead of the
            ' values read from the original posting.
            sSQL = sSQL & "0, 0, 0, 0, 0, 0, '', '', '', '', '', '', "
        Else
            sSQL = sSQL & sR1_ReskPosting & ", " & sR2_ReskPosting & ", " & sR3_ReskPosting & ", " & sR4_ReskPosting & ", " & sR5_ReskPosting & ", " & sR6_ReskPosting & ", '" & Replace(sR7_ReskPosting, "'", "''") & "', '" & Replace(sR8_ReskPosting, "'", "''") & "', '" & Replace(sR9_ReskPosting, "'", "''") & "', '" & Replace(sR10_ReskPosting, "'", "''") & "', '" & Replace(sR11_ReskPosting, "'", "''") & "', '" & Replace(sR12_ReskPosting, "'", "''") & "', "
        End If

        ' ChDt uses style 112 (yyyymmdd). ChTm keeps the first five characters of style 114 with
        ' the colon removed, giving hhmm. Both come from the server clock.
        sSQL = sSQL & "0, CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "', "
        sSQL = sSQL & "0, 0, 0, 0)"

        Visma_CreateINSERTforincomingPayments = sSQL

    End Function
    ''' <summary>
    ''' Builds the INSERT for the line that carries the difference against sDeviationAccount. The
    ''' line is in company currency with a fixed ExRt of 100 and no second currency, and it has no R
    ''' columns.
    ''' </summary>
    Private Function Visma_CreateINSERTforDeviationIncomingPayments(ByVal oPayment As valdeNia.Payment, ByVal oinvoice As valdeNia.Invoice, ByVal sDatabaseName As String, ByVal sUser As String, ByVal nBndNo_NextBatchNumber As Double, ByVal lWaVo_LnNo As Long, ByVal nNxtVoNo As Double, ByVal iVoTp_VoucherType As Integer, ByVal nDeviationAmountToUse As Double, ByRef nSumTotalAm As Double, ByRef nAmountToUseInGLPosting As Double, ByRef nWaBnd_SmCr As Double, ByRef nWaBnd_SmDb As Double, ByVal sCurNo As String, ByVal sDeviationAccount As String, ByVal bMatchedOnPayment As Boolean) As String
        Dim sSQL As String = ""
        Dim sCID As String = ""
        Dim sExtRef1 As String = ""
        Dim sExtRef2 As String = ""
        Dim sExtRef3 As String = ""
        Dim sTxt As String = ""
        Dim sTxt2 As String = ""

        ' NB! Her er det en fordel å enhetsteste, da forskjellen mellom å avrunde og ikke ikke alltid er lett å oppdage!
        nDeviationAmountToUse = Math.Round(nDeviationAmountToUse, 0)

        ' The helper gets the already rounded amount and fills the reference and text fields the
        ' same way as for the customer line.
        Call Visma_CreateInfoFieldsForIncomingPayments(sCID, sExtRef1, sExtRef2, sExtRef3, sTxt, sTxt2, oinvoice, oPayment, bMatchedOnPayment, nDeviationAmountToUse)


        sSQL = "INSERT INTO " & sDatabaseName & ".dbo.WaVo (BndNo, LnNo, VoNo, VoDt, ValDt, VoTp, BankG, ExtRef1, ExtRef2, ExtRef3, Txt, Txt2, CrAcNo, DbAcNo, CrAcCl, DbAcCl, Am, ExRt, ExRt2, CurAm, CurAm2, Cur, Cur2, "
        sSQL = sSQL & "AgRef, CID, Cust, Task, ChDt, ChTm, ChUsr, DbTxCd, DbTrnCl, CrTrnCl, CrTxCd) "
        sSQL = sSQL & "VALUES (" & Trim$(Str(nBndNo_NextBatchNumber)) & ", " & Trim$(Str(lWaVo_LnNo)) & ", " & Trim$(Str(nNxtVoNo)) & ", " & Trim$(Str(CLng(oPayment.DATE_Payment))) & ", " & Trim$(Str(CLng(oPayment.DATE_Payment)))
        ' BankG is left empty for the deviation line.
        sSQL = sSQL & ", " & Trim$(Str(iVoTp_VoucherType)) & ", '', '" & Replace(sExtRef1, "'", "''") & "', '" & Replace(sExtRef2, "'", "''") & "'"

        ' A positive deviation credits the deviation account with class 3, adds to nSumTotalAm and
        ' the credit sum, and reduces the GL amount. A zero or negative deviation debits the
        ' account with the opposite adjustments. Example: a deviation of 350 gives SmCr +350,
        ' nSumTotalAm +350 and GL -350.
        If nDeviationAmountToUse > 0 Then
            sSQL = sSQL & ", '', '" & Replace(sTxt, "'", "''") & "', '" & Replace(sTxt2, "'", "''") & "', " & sDeviationAccount & ", 0, 3, 0, "
            nSumTotalAm = nSumTotalAm + Math.Abs(nDeviationAmountToUse)
            nAmountToUseInGLPosting = nAmountToUseInGLPosting - Math.Abs(nDeviationAmountToUse)
            nWaBnd_SmCr = nWaBnd_SmCr + Math.Abs(nDeviationAmountToUse)
        Else
            sSQL = sSQL & ", '', '" & Replace(sTxt, "'", "''") & "', '" & Replace(sTxt2, "'", "''") & "', 0, " & sDeviationAccount & ", 0, 3, "
            nSumTotalAm = nSumTotalAm - Math.Abs(nDeviationAmountToUse)
            nAmountToUseInGLPosting = nAmountToUseInGLPosting + Math.Abs(nDeviationAmountToUse)
            nWaBnd_SmDb = nWaBnd_SmDb + Math.Abs(nDeviationAmountToUse)

        End If

        sSQL = sSQL & vb_Utils.ConvertFromAmountToString(Math.Abs(nDeviationAmountToUse)) & ", 100.000000, 0.000000, " & vb_Utils.ConvertFromAmountToString(Math.Abs(nDeviationAmountToUse)) & ", 0.000000, " & sCurNo & ", "

        ' Cur2 and Cust are zero and AgRef is empty. CID is the trimmed invoice id written without
        ' the 30-character cut that the helper applies.
        sSQL = sSQL & "0, '', '" & Replace(Trim(oinvoice.Unique_Id), "'", "''") & "', 0, "
        sSQL = sSQL & "0, CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "', "
        sSQL = sSQL & "0, 0, 0, 0)"

        Visma_CreateINSERTforDeviationIncomingPayments = sSQL

    End Function
    ''' <summary>
    ''' Fills the reference and text fields shared by the customer and deviation lines. oinvoice
    ''' supplies the CID and free text, and oPayment supplies the payer data and pay code.
    ''' </summary>
    Private Sub Visma_CreateInfoFieldsForIncomingPayments(ByRef sCID As String, ByRef sExtRef1 As String, ByRef sExtRef2 As String, ByRef sExtRef3 As String, ByRef sTxt As String, ByRef sTxt2 As String, ByVal oinvoice As valdeNia.Invoice, ByRef oPayment As valdeNia.Payment, ByRef bMatchedOnPayment As Boolean, ByVal nAmountToUse As Double)
        Dim oFreetext As valdeNia.Freetext
        Dim oinvoiceLocal As valdeNia.Invoice

        sCID = Trim$(oinvoice.Unique_Id)
        ' ExtRef1 joins payer name, address, zip and city with single spaces, skips empty parts,
        ' and then drops single and double quotes.
        If Not vb_Utils.EmptyString(oPayment.E_Name) Then
            sExtRef1 = Trim$(oPayment.E_Name) & " "
        End If
        If Not vb_Utils.EmptyString(oPayment.E_Adr1) Then
            sExtRef1 = sExtRef1 & Trim$(oPayment.E_Adr1) & " "
        End If
        If Not vb_Utils.EmptyString(oPayment.E_Zip) Then
            sExtRef1 = sExtRef1 & Trim$(oPayment.E_Zip) & " "
        End If
        If Not vb_Utils.EmptyString(oPayment.E_City) Then
            sExtRef1 = sExtRef1 & Trim$(oPayment.E_City) & " "
        End If
        sExtRef1 = Replace(Replace(Trim$(sExtRef1), "'", ""), Chr(34), "")
        For Each oinvoiceLocal In oPayment.Invoices
            For Each oFreetext In oinvoice.Freetexts
                sExtRef2 = sExtRef2 & Trim$(oFreetext.Text) & " "
            Next oFreetext
        Next oinvoiceLocal
        sExtRef2 = Trim$(sExtRef2)

        If Not vb_Utils.EmptyString(sExtRef1) Then sExtRef1 = sExtRef1.Replace("'", "")
        If Not vb_Utils.EmptyString(sExtRef2) Then sExtRef2 = sExtRef2.Replace("'", "")

        ' For a negative amount the credit-note marker is appended to any existing ExtRef3, and
        ' the 20-character cut below can shorten it when ExtRef3 is already long.
        If nAmountToUse < 0 Then
            ' 35270_NB: Kreditnota til kunde skal markeres med "KN"
            If vb_Utils.EmptyString(sExtRef3) Then
                sExtRef3 = LRS(35305) ' KoKo
            Else
                sExtRef3 = sExtRef3 & " " & LRS(35305)  ' just add to the end
            End If
        End If

        ' sTxt marks automatic posting when the match was on the payment and OCR otherwise; it is
        ' also passed to bbGetPayCode to produce sTxt2.
        If bMatchedOnPayment Then
            sTxt = LRS(60432) ' Automatisk kontering
        Else
            sTxt = "OCR"
        End If
        sTxt2 = bbGetPayCode(oPayment.PayCode, sTxt)

        ' Trunkate to satisfy Visma!
        sCID = Left$(sCID, 30)
        sExtRef1 = Left$(sExtRef1, 20)
        sExtRef2 = Left$(sExtRef2, 20)
        sExtRef3 = Left$(sExtRef3, 20)
        sTxt = Left$(sTxt, 80)
        sTxt2 = Left$(sTxt2, 80)

    End Sub
    ''' <summary>
    ''' Builds the INSERT for the bank side of the voucher against sGLAccount with class 3. sRFields
    ''' is spliced in raw and must hold the R1-R12 values, each followed by a comma and space,
    ''' because the ChDt expression follows without a separator.
    ''' </summary>
    Private Function Visma_PostGLIncoming(ByVal sDatabaseName As String, ByVal nBndNo_NextBatchNumber As Double, ByVal lWaVo_LnNo As Long, ByVal nNxtVoNo As Double, ByVal iVoTp_VoucherType As Integer, ByVal sDate As String, ByVal sGLAccount As String, ByRef nAmount As Double, ByVal sCurNo As String, ByVal sI_Account As String, ByVal sRFields As String, ByVal sUser As String, ByVal sTxt2 As String, Optional ByRef nCompanyCurAgainstPaymentCurRate As Double = 0, Optional ByVal nCompanyCurAgainstPaymentCurRateToUseInCalculation As Double = 0, Optional ByVal iCurNoCompany As Integer = 0, Optional ByRef nAmountCurToUseInGLPosting As Double = 0, Optional ByVal nCompanyCur2AgainstCompanyCurRate As Double = 0, Optional ByVal nCompanyCur2AgainstCompanyCurRateToUseInCalculation As Double = 0, Optional ByVal iCurNo2Company As Integer = 0, Optional ByRef nAmountCur2ToUseInGLPosting As Double = 0, Optional ByVal nAmountFactor As Integer = 1) As String

        Dim sSQL As String
        ' Added CurAm, Cur
        sSQL = "INSERT INTO " & sDatabaseName & ".dbo.WaVo (BndNo, LnNo, VoNo, VoDt, ValDt, VoTp, Txt, DbAcNo, DbAcCl, CrAcNo, CrAcCl, Am, CurAm, ExRt, Cur, CurAm2, ExRt2, Cur2, AgRef, CID, "
        sSQL = sSQL & "InvoNo, Cust, ExtRef3, R1, R2, R3, R4, R5, R6, R7, R8, R9, R10, R11, R12, ChDt, ChTm, ChUsr, Txt2)"
        sSQL = sSQL & " VALUES (" & Trim$(Str(nBndNo_NextBatchNumber)) & ", " & Trim$(Str(lWaVo_LnNo)) & ", " & Trim$(Str(nNxtVoNo)) & ", " & Trim$(Str(CLng(sDate))) & ", " & Trim$(Str(CLng(sDate)))
        sSQL = sSQL & ", " & Trim$(Str(iVoTp_VoucherType)) & ", 'Bank inn'"

        ' Changed 28.03.2019 - must deal with Global parameter MultiCurrencyPayments here also
        nAmountCurToUseInGLPosting = Math.Round(nAmount * 100 * nCompanyCurAgainstPaymentCurRateToUseInCalculation, 0)
        nAmountCur2ToUseInGLPosting = Math.Round(Math.Abs(nAmount * 100 * nCompanyCur2AgainstCompanyCurRateToUseInCalculation), 0)
        ' nAmount and the rate are ByRef, so the caller sees both multiplied by the factor.
        nAmount = nAmount * nAmountFactor
        nCompanyCurAgainstPaymentCurRate = nCompanyCurAgainstPaymentCurRate * nAmountFactor

        ' A negative amount debits the GL account and a positive one credits it. At zero, the sign
        ' of the computed company-currency amount decides, and zero itself goes to debit.
        If nAmount < 0 Then
            sSQL = sSQL & ", " & sGLAccount & ", 3, 0, 0, " & vb_Utils.ConvertFromAmountToString(Math.Abs(nAmountCurToUseInGLPosting)) & ", " & vb_Utils.ConvertFromAmountToString(Math.Abs(nAmount))
        ElseIf nAmount = 0 Then
            If nAmountCurToUseInGLPosting <= 0 Then
                sSQL = sSQL & ", " & sGLAccount & ", 3, 0, 0, " & vb_Utils.ConvertFromAmountToString(Math.Abs(nAmountCurToUseInGLPosting)) & ", " & vb_Utils.ConvertFromAmountToString(Math.Abs(nAmount))
            Else
                sSQL = sSQL & ", 0, 0, " & sGLAccount & ", 3, " & vb_Utils.ConvertFromAmountToString(Math.Abs(nAmountCurToUseInGLPosting)) & ", " & vb_Utils.ConvertFromAmountToString(Math.Abs(nAmount))
            End If
        Else
            sSQL = sSQL & ", 0, 0, " & sGLAccount & ", 3, " & vb_Utils.ConvertFromAmountToString(Math.Abs(nAmountCurToUseInGLPosting)) & ", " & vb_Utils.ConvertFromAmountToString(Math.Abs(nAmount))
        End If
        ' ExRt is the rate after the factor, so a factor of -1 writes a negative rate.
        sSQL = sSQL & ", " & Trim$(Str(nCompanyCurAgainstPaymentCurRate)) & ", " & sCurNo & ", " & vb_Utils.ConvertFromAmountToString(nAmountCur2ToUseInGLPosting) & ", " & Trim$(Str(nCompanyCur2AgainstCompanyCurRate)) & ", " & Trim$(Str(iCurNo2Company))

        ' AgRef gets a single space, CID and InvoNo are empty, Cust is 0, and ExtRef3 gets the
        ' first 20 characters of sI_Account.
        sSQL = sSQL & ", ' ', '', '', 0, '"
        sSQL = sSQL & Replace(Left$(sI_Account, 20), "'", "''") & "', "
        sSQL = sSQL & sRFields
        sSQL = sSQL & "CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "', '"
        sSQL = sSQL & Replace(sTxt2, "'", "''") & "')"

        ' For a credit the company-currency amount is handed back negated: nAmount 10 at rate 1
        ' writes Am 1000 and returns -1000. With factor -1 the line becomes a debit and 1000 is
        ' returned.
        If nAmount > 0 Then nAmountCurToUseInGLPosting = nAmountCurToUseInGLPosting * -1

        Visma_PostGLIncoming = sSQL

    End Function

End Module

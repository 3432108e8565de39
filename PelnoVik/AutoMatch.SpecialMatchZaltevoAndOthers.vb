Option Strict Off
Option Explicit On

Imports Scripting
Imports VB = Microsoft.VisualBasic
Imports valdeNia
Imports valdeNia.BabelFiles
Imports valdeNia.Error
Imports valdeNia.DataAccess
Imports System.Text.RegularExpressions
Partial Module AutoMatch

#Region "Specialized code for certain companies/banks"

    ' Match as preferred by Zaltevo 21.12.2009
    Private Function SpecialMatch_Zaltevo(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal aInvDesc(,) As String, ByVal aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments(,) As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String, ByRef iArrayIndex As Integer) As Boolean

        ' Holds the invoice currently being examined or added; after the summing loop it still
        ' refers to the last invoice that loop visited.
        Dim oInvoice As valdeNia.Invoice
        Dim bReturnValue As Boolean
        Dim sClientNo As String = ""
        Dim sCustomerNo As String = ""
        Dim sMyField As String = ""
        Dim sInvoiceNo As String = ""
        Dim sReportClientNo As String = ""
        Dim sReportCustomerNo As String = ""
        Dim sReportInvoiceNo As String = ""
        Dim sMatchID As String = ""
        ' Dim1 of the final matched invoice. Its value is kept from the last such invoice the loop
        ' visits, and it becomes the amount booked on the invoice found by number.
        Dim nAmount As Double
        Dim bContinue As Boolean
        Dim lNoOfSUM As Long
        Dim lCounter As Long
        Dim nLowerMatchAmount As Double
        Dim nInvoiceAmount As Double
        Dim nDiffAmount As Double
        Dim nAmountMatched As Double
        ' Zero means the limit has not been read yet. It is filled from the "Grense" column of the
        ' first returned row and is re-read on later rows only while it is still zero.
        Dim nDiffLimit As Double = 0
        Dim bOCRTypeOK As Boolean
        Dim sMySQL2 As String
        Dim aERPDB(,,) As String
        Dim lArrayMax As Long
        Dim bDoubtfulExists As Boolean
        Dim bShrinkAmount As Boolean

        Try

            ' First step: a normal match on invoice ID. Only when this succeeds does the code try
            ' to spread the payment over more of the customer's open items.
            bReturnValue = MatchOnInvoiceID(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, lRounding, bUseAdjustments, aAdjustments, , , , iArrayIndex)
            If bReturnValue = True Then

                ' Cleared so that the result stays False unless the summing path below completes.
                ' If it stays False, the invoice-ID match is undone at the end.
                bReturnValue = False

                ' SUM together
                lCounter = 0
                ' Counts the final matched invoices that carry all four keys: client number,
                ' customer number, Dim2 and invoice number. The last complete invoice supplies the
                ' values used to build the summing query.
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            bOCRTypeOK = True
                            nAmount = oInvoice.Dim1

                            If EmptyString(oInvoice.MATCH_ClientNo) Then
                                bOCRTypeOK = False
                            Else
                                sClientNo = oInvoice.MATCH_ClientNo
                            End If

                            If EmptyString(oInvoice.CustomerNo) Then
                                bOCRTypeOK = False
                            Else
                                sCustomerNo = oInvoice.CustomerNo
                            End If

                            If EmptyString(oInvoice.Dim2) Then
                                bOCRTypeOK = False
                            Else
                                sMyField = oInvoice.Dim2
                            End If

                            If EmptyString(oInvoice.InvoiceNo) Then
                                bOCRTypeOK = False
                            Else
                                sInvoiceNo = oInvoice.InvoiceNo
                            End If

                            ' bOCRTypeOK is reset for each invoice, so after the loop it reflects
                            ' only the last final matched invoice, while lCounter counts every
                            ' complete one.
                            If bOCRTypeOK = True Then
                                lCounter = lCounter + 1
                            End If

                        End If
                    End If
                Next

                ' Summing is only tried when exactly one complete invoice was counted and the last
                ' invoice checked was complete. Two complete invoices, or none, leave the result
                ' False.
                If bOCRTypeOK And lCounter = 1 Then
                    ' The invoice-ID match is thrown away. The invoices are rebuilt from the ERP
                    ' rows below, including the one already found.
                    oPayment.MATCH_Undo()
                    oPayment.MATCH_Reset()

                    sMySQL2 = ""

                    ' Scans the configured ERP queries along the third dimension. It takes column
                    ' 0 as the SQL text of the first entry whose column 2 equals the fixed summing
                    ' tag. If no entry matches, sMySQL2 stays empty.
                    aERPDB = bb_utils.GetERPDBInfo(1, 5)
                    lArrayMax = UBound(aERPDB, 3)
                    lCounter = 0

                    Do While lCounter <= lArrayMax
                        If aERPDB(0, 2, lCounter) = "ZALTEVO_SAMLE" Then
                            sMySQL2 = aERPDB(0, 0, lCounter)
                            Exit Do
                        End If
                        lCounter = lCounter + 1
                    Loop

                    ' The part of the payment not covered by the invoice found by number. For
                    ' example, a payment of 10000 with an invoice of 6000 leaves 4000 to spread
                    ' over other open items.
                    nLowerMatchAmount = oPayment.MON_InvoiceAmount - nAmount

                    ' Placeholders are replaced case-insensitively with the keys of the complete
                    ' invoice. Dim2 fills the BB_Reference placeholder.
                    sMySQL2 = Replace(sMySQL2, "BB_ClientNo", sClientNo, , , CompareMethod.Text)
                    sMySQL2 = Replace(sMySQL2, "BB_CustomerNo", sCustomerNo, , , CompareMethod.Text)
                    sMySQL2 = Replace(sMySQL2, "BB_Reference", sMyField, , , CompareMethod.Text)

                    oMyERPDal.SQL = sMySQL2

                    ' If the query cannot be executed, bReturnValue stays False and the final
                    ' block undoes and resets the payment.
                    If oMyERPDal.Reader_Execute() Then

                        ' Marks that the next invoice added is the first one. That invoice is
                        ' flagged for the special report and later takes any leftover amount.
                        bDoubtfulExists = True

                        lNoOfSUM = 0
                        Do While oMyERPDal.Reader_ReadRecord()

                            lNoOfSUM = lNoOfSUM + 1

                            ' Under Option Strict Off the string column is converted implicitly to
                            ' Double. A non-numeric value throws and ends in the Catch block.
                            If nDiffLimit = 0 Then
                                nDiffLimit = oMyERPDal.Reader_GetString("Grense")
                            End If

                            bContinue = False
                            bShrinkAmount = False
                            nAmountMatched = -1
                            ' The invoice already found by the invoice number
                            If oMyERPDal.Reader_GetString("BBRET_InvoiceNo") = sInvoiceNo Then
                                ' The row for the invoice already found is booked with its known
                                ' amount. nAmountMatched = 0 keeps it from reducing the remaining
                                ' amount, which already excludes it.
                                bContinue = True
                                nInvoiceAmount = nAmount
                                nAmountMatched = 0
                            Else
                                ' Check match amount;
                                If nLowerMatchAmount > nDiffLimit Then
                                    ' Other rows are taken only while the remainder exceeds the
                                    ' limit. Each is booked at its own amount or capped at the
                                    ' remainder. Example with limit 100 and remainder 4000: a 2500
                                    ' row leaves 1500, then a 3000 row is capped to 1500 and
                                    ' marked partly paid.
                                    bContinue = True
                                    If CDbl(oMyERPDal.Reader_GetString("BBRET_Amount")) <= nLowerMatchAmount Then
                                        nInvoiceAmount = CDbl(oMyERPDal.Reader_GetString("BBRET_Amount"))
                                    Else
                                        ' Capping keeps the booked invoices from exceeding the
                                        ' payment. The invoice is flagged partly paid below.
                                        nInvoiceAmount = nLowerMatchAmount
                                        bShrinkAmount = True
                                    End If
                                Else
                                    ' skip nLowerMatchAmount
                                    nLowerMatchAmount = nLowerMatchAmount
                                    ' Once the remainder is at or below the limit, no further rows
                                    ' are read. The remainder is handled after the loop.
                                    bContinue = False
                                    Exit Do
                                End If
                            End If

                            If bContinue Then

                                ' Add invoice

                                oInvoice = oPayment.Invoices.Add()

                                ' Clear and set fields
                                oInvoice.MATCH_Original = False
                                ' New invoices are marked as final and matched but not original.
                                ' Because of this, the later loop that clears MATCH_Final on
                                ' original invoices leaves them alone.
                                oInvoice.MATCH_Final = True
                                oInvoice.MATCH_Matched = True
                                oInvoice.StatusCode = "02"
                                oInvoice.VB_Profile = oPayment.VB_Profile

                                ' Initializing
                                oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                ' Only invoices capped to the remainder are marked partly paid.
                                ' Invoices booked at their full amount are not.
                                If bShrinkAmount Then
                                    oInvoice.MATCH_PartlyPaid = True
                                End If
                                oInvoice.MON_InvoiceAmount = nInvoiceAmount
                                oInvoice.MON_TransferredAmount = nInvoiceAmount
                                oInvoice.MON_AccountAmount = nInvoiceAmount


                                oInvoice.CustomerNo = oMyERPDal.Reader_GetString("BBRET_CustomerNo")
                                oInvoice.InvoiceNo = oMyERPDal.Reader_GetString("BBRET_InvoiceNo")
                                oInvoice.MATCH_ClientNo = oMyERPDal.Reader_GetString("BBRET_ClientNo")
                                oInvoice.MATCH_ID = oMyERPDal.Reader_GetString("BBRET_MatchID")

                                ' Only the first added invoice gets ToSpecialReport. After the
                                ' loop it is the target for any leftover amount.
                                If bDoubtfulExists Then
                                    ' Save the first row data for report
                                    sReportClientNo = oInvoice.MATCH_ClientNo
                                    sReportCustomerNo = oInvoice.CustomerNo
                                    sReportInvoiceNo = oInvoice.InvoiceNo
                                    sMatchID = oInvoice.MATCH_ID
                                    oInvoice.ToSpecialReport = True

                                    ' reset
                                    bDoubtfulExists = False
                                End If

                                ' Optional columns are read only when the query text names them,
                                ' so queries that do not return them still work.
                                If InStr(1, sMySQL2, "BBRET_MyField", vbTextCompare) > 0 Then
                                    oInvoice.MyField = oMyERPDal.Reader_GetString("BBRET_MyField")
                                End If
                                If InStr(1, sMySQL2, "BBRET_Name", vbTextCompare) > 0 Then
                                    oInvoice.MATCH_ERPName = oMyERPDal.Reader_GetString("BBRET_Name")
                                End If

                            End If

                            ' Subtracts the booked amount from the remainder, except for the
                            ' invoice found by number.
                            If nAmountMatched <> 0 Then
                                nLowerMatchAmount = nLowerMatchAmount - nInvoiceAmount
                            End If

                            nDiffAmount = 0
                            ' A remainder that IsEqualAmount treats as equal to zero is forced to
                            ' exactly zero. This keeps tiny leftovers from being added later.
                            If IsEqualAmount(nLowerMatchAmount, nDiffAmount) Then
                                nLowerMatchAmount = 0
                            End If

                        Loop

                        ' No rows at all means the customer's items could not be summed, so the
                        ' rule fails.
                        If lNoOfSUM = 0 Then
                            ' Not able to SUM per customer (at least not as expected)
                            bReturnValue = False

                            ' If the invoice will not be matched, and the paytype is OCR or structured,
                            ' clear the invoicenumber extracted from the KID
                            If IsOCR(oPayment.PayCode) Or IsStructuredPayment(oPayment) Then
                                ' Runs on whichever invoice oInvoice last referred to. When that
                                ' invoice has a Unique_Id, its invoice number is cleared so an
                                ' unmatched OCR or structured payment carries no number derived
                                ' from the KID.
                                If Not EmptyString(oInvoice.Unique_Id) Then
                                    oInvoice.InvoiceNo = ""
                                End If
                            End If

                        ElseIf nLowerMatchAmount > 0 Then
                            ' Add the remaining amount to the first added invoice. Then match ok
                            nLowerMatchAmount = System.Math.Round(nLowerMatchAmount, 0)
                            ' Any remainder left, either up to the limit after the read stopped or
                            ' larger if the rows ran out, is rounded to whole units and added to
                            ' the first added invoice. For example, 40 left with limit 100 turns a
                            ' 6000 invoice into 6040.
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.ToSpecialReport Then
                                    oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount + nLowerMatchAmount
                                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                                    Exit For
                                End If
                            Next
                            nLowerMatchAmount = 0
                            bReturnValue = True
                        Else
                            bReturnValue = True
                        End If

                        ' The report flag was only needed to find the first invoice, so it is
                        ' cleared on every invoice before the result is returned.
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = False
                        Next

                    End If

                End If
            End If

            ' On success, invoices that existed before matching stop being final, leaving only the
            ' invoices built here as the final set.
            If bReturnValue Then
                For Each oInvoice In oPayment.Invoices

                    ' If there already is an original invoice, it is no longer final
                    If oInvoice.MATCH_Original Then
                        oInvoice.MATCH_Final = False
                    End If

                Next oInvoice

                ' The payment is marked matched and records the rule name as how it was matched.
                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                oPayment.MATCH_HowMatched = sNameOfRule
            Else
                oPayment.MATCH_Undo()
                oPayment.MATCH_Reset()
            End If

        Catch ex As Exception

            ' Any exception undoes and resets the match, so the payment is left unmatched rather
            ' than half-built.
            oPayment.MATCH_Undo()
            oPayment.MATCH_Reset()
            bReturnValue = False

        Finally

        End Try

        SpecialMatch_Zaltevo = bReturnValue

    End Function

    ''' <summary>
    ''' Matches a payment only when its E_Account is one of the account numbers listed in sMySQL and
    ''' its pay code is "629". Every invoice is then marked matched on invoice, with MATCH_ID taken
    ''' from Unique_Id. Any other rule name returns False without touching the payment.
    ''' </summary>
    Private Function SpecialMatch_Dallelin(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal aInvDesc(,) As String, ByVal aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments(,) As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String) As Boolean

        Dim bReturnValue As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim sAccountNo As String = ""
        Dim lCounter As Long

        bReturnValue = False

        Select Case sNameOfRule

            Case "DALLELIN_TORSATIA"

                ' sMySQL holds the company's account numbers, separated by ;

                sAccountNo = xDelim(sMySQL, ";", 1)
                ' xDelim is called with 1 first and then with 2, 3 and so on. The loop stops at
                ' the first element returned as empty, so entries after an empty element are never
                ' compared.
                lCounter = 2
                Do While Not EmptyString(sAccountNo)
                    ' A hit does not end the loop. If an account is listed twice, the same flags
                    ' are simply set again.
                    If oPayment.E_Account = sAccountNo Then
                        ' Hit, set match, but only if paycode=629
                        If oPayment.PayCode = "629" Then
                            bReturnValue = True
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                            ' Every invoice in the collection is marked, whatever its MATCH_Final
                            ' state. MATCH_HowMatched is not set here.
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.MATCH_Matched = True
                                oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                oInvoice.MATCH_ID = oInvoice.Unique_Id
                            Next oInvoice
                        End If
                    End If
                    sAccountNo = xDelim(sMySQL, ";", lCounter)
                    lCounter = lCounter + 1
                Loop


        End Select

        SpecialMatch_Dallelin = bReturnValue

    End Function

    ''' <summary>
    ''' Always returns the default False of bReturnValue and leaves the payment unchanged, so this
    ''' rule never produces a match.
    ''' </summary>
    Private Function SpecialMatch_Gardavex_WCF(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal aInvDesc(,) As String, ByVal aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments(,) As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String, ByRef iArrayIndex As Integer) As Boolean
        Dim bReturnValue As Boolean

        SpecialMatch_Gardavex_WCF = bReturnValue

    End Function
    ''' <summary>
    ''' Dispatches on the rule name to four customer-level matches: a KID or account-number lookup,
    ''' a lookup for SEK payments, a Finnish name lookup and a name, address and zip lookup. Each
    ''' one rewrites placeholders in sMySQL and calls MatchOnCustomer, then sets a fixed
    ''' MATCH_HowMatched text on success. Parameters are ByRef, but only local copies of sMySQL are
    ''' changed.
    ''' </summary>
    Private Function SpecialMatch_Ralnebex(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef aInvDesc(,) As String, ByRef aKIDDesc(,) As String, ByRef sMySQL As String, ByRef iDescriptionType As Short, ByRef sNameOfRule As String, ByRef bMatchOnSplittedFreetext As Boolean, ByRef lRounding As Integer, ByRef iIterations As Short, ByRef bFreetextSplitted As Boolean, ByRef bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, ByRef sDiscountAccount As String, ByRef lDiscountAccountType As Integer, ByRef sDiscountText As String, ByRef sSpecial As String, ByRef iArrayIndex As Integer) As Boolean
        Dim bReturnValue As Boolean
        Dim sTmp As String
        Dim oInvoice As valdeNia.Invoice

        Try
            ' 30.08.2016 - added next If;
            If sNameOfRule = "RALNEBEX_KID" Then
                ' Only OCR or autogiro payments are considered for this rule.
                If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Then
                    sTmp = sMySQL
                    ' With exactly one invoice whose Unique_Id is 25 characters, the exact text
                    ' KID = 'BB_UniqueID' in the query is replaced by a condition on the trimmed
                    ' first 12 characters. Replace uses binary compare here, so the query must
                    ' contain that fragment exactly. Otherwise the query is used unchanged.
                    If oPayment.Invoices.Count = 1 Then
                        For Each oInvoice In oPayment.Invoices
                            If Len(oInvoice.Unique_Id) = 25 Then
                                sTmp = Replace(sTmp, "KID = 'BB_UniqueID'", "VPS_KONTONR = '" & Trim(VB.Left(oInvoice.Unique_Id, 12)) & "'")
                            End If
                            Exit For
                        Next
                    End If

                    bReturnValue = MatchOnCustomer(oPayment, oClient, sTmp, 0, False, bUseAdjustments, aAdjustments, , , , iArrayIndex)
                    If bReturnValue Then
                        oPayment.MATCH_HowMatched = "Avstemt på KID"
                    End If
                End If
            ElseIf sNameOfRule = "RALNEBEX_SE_SPARE" Then
                sTmp = sMySQL

                ' Requires both an OCR or autogiro pay code and SEK as the invoice currency. The
                ' query text is passed on unchanged.
                If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Then
                    If oPayment.MON_InvoiceCurrency = "SEK" Then
                        bReturnValue = MatchOnCustomer(oPayment, oClient, sTmp, 0, False, bUseAdjustments, aAdjustments, Nothing, , , iArrayIndex)
                        If bReturnValue Then
                            oPayment.MATCH_HowMatched = "Avstemt på VPS løpenr."
                        End If
                    End If
                End If
            ElseIf sNameOfRule = "RALNEBEX_SF_NAME" Then
                ' Find the debtor based on the first part of the payer's name
                If VB.Left$(oPayment.I_Account, 2) = "FI" Then ' Only Finland as of now
                    Dim tmparray() As String
                    Dim sName As String
                    Dim bArrayEmpty As Boolean
                    ' Only the first word of the payer name is used, uppercased and with one
                    ' trailing comma removed. For example, "Virtanen, Matti" gives VIRTANEN.
                    ' Single quotes are doubled before the word goes into the SQL text.
                    tmparray = Split(Trim(oPayment.E_Name), " ")
                    bArrayEmpty = Array_IsEmpty(tmparray)
                    If Not bArrayEmpty Then
                        sName = UCase(tmparray(0))
                        If Right(sName, 1) = "," Then
                            sName = Mid(sName, 1, Len(sName) - 1)
                        End If
                        sTmp = Replace(sMySQL, "BB_Name", Replace(sName, "'", "''"), , , CompareMethod.Text)
                        bReturnValue = MatchOnCustomer(oPayment, oClient, sTmp, 0, False, bUseAdjustments, aAdjustments, Nothing, , , iArrayIndex)
                        If bReturnValue Then
                            oPayment.MATCH_HowMatched = "Avstemt på navn/beløp SF"
                        End If
                    End If
                End If
            ElseIf sNameOfRule = "RALNEBEX_NAME" Then
                ' 14.05.2019 - changed matching sequence...
                ' Search for the first 4 letters in the reversed name (only for private persons)
                Dim tmparray() As String
                Dim sName As String
                Dim bTryOnReversedName As Boolean

                bReturnValue = False
                sTmp = Replace(sMySQL, "BB_Address", Replace(Left$(oPayment.E_Adr1, 4), "'", "''"), , , CompareMethod.Text)
                sTmp = Replace(sTmp, "BB_Zip", Replace(oPayment.E_Zip, "'", "''"), , , CompareMethod.Text)

                bTryOnReversedName = True
                sName = UCase(oPayment.E_Name)
                ' Names containing BANK, FINANS or " AS" (case-insensitive) are treated as
                ' companies, and the whole uppercased name is used. Because " AS" is matched
                ' anywhere, a name like "Per Askeland" also keeps the full name, giving "PER ".
                If InStr(1, oPayment.E_Name, "BANK", CompareMethod.Text) > 0 Then
                    bTryOnReversedName = False
                ElseIf InStr(1, oPayment.E_Name, "FINANS", CompareMethod.Text) > 0 Then
                    bTryOnReversedName = False
                ElseIf InStr(1, oPayment.E_Name, " AS", CompareMethod.Text) > 0 Then
                    bTryOnReversedName = False
                End If

                ' For persons, the last word of the name is used as written, without uppercasing.
                ' For example, "Ola Nordmann" gives Nordmann and then Nord.
                If bTryOnReversedName Then
                    ' Use the last part of the name
                    tmparray = Split(Trim(oPayment.E_Name), " ")
                    sName = tmparray(UBound(tmparray))
                End If
                ' Names of 3 characters or fewer are not searched, and the rule returns False.
                If sName.Length > 3 Then
                    sTmp = Replace(sTmp, "BB_Name", Replace(Left$(sName, 4), "'", "''"), , , CompareMethod.Text)
                    bReturnValue = MatchOnCustomer(oPayment, oClient, sTmp, 0, False, bUseAdjustments, aAdjustments, , , , iArrayIndex)
                    If bReturnValue Then
                        oPayment.MATCH_HowMatched = "Avstemt navn"
                    End If
                End If
            End If

        Catch ex As Exception

            ' Only MATCH_Reset is called here, not MATCH_Undo as in the other functions of this
            ' module.
            oPayment.MATCH_Reset()
            bReturnValue = False

        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Handles two rules. One matches on invoice ID, retrying on the description text for OCR
    ''' payments. The other finds the customer from the payment text, looks up that customer's
    ''' reminder dates, and then matches on customer and reminder date. sNameOfRule and sMySQL are
    ''' ByRef, so the uppercasing and the rebuilt query below are also seen by the caller.
    ''' </summary>
    Private Function SpecialMatch_QUAVEREL(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef aInvDesc(,) As String, ByRef aKIDDesc(,) As String, ByRef sMySQL As String, ByRef iDescriptionType As Short, ByRef sNameOfRule As String, ByRef bMatchOnSplittedFreetext As Boolean, ByRef lRounding As Integer, ByRef iIterations As Short, ByRef bFreetextSplitted As Boolean, ByRef bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, ByRef sDiscountAccount As String, ByRef lDiscountAccountType As Integer, ByRef sDiscountText As String, ByRef sSpecial As String, ByRef iArrayIndex As Integer) As Boolean
        Dim bReturnValue As Boolean
        Dim lCounter As Integer
        Dim bFunnet As Boolean
        Dim aCustomerno() As String
        Dim sFilter As String
        Dim sTmp As String
        Dim oInvoice As valdeNia.Invoice
        Dim sQuaverelKONTNR As String = ""
        Dim sQuaverelKONTNAME As String = ""

        bReturnValue = False
        Try

            ' Find either KID or match ON Quaverel reminderdate and customer amount
            sNameOfRule = UCase(sNameOfRule)
            Select Case sNameOfRule

                'NOTE:
                'If you add codes here, please change in frmSpecialRules also

                Case "QUAVEREL_KID"
                    ' Match on invoicenumber
                    bReturnValue = MatchOnInvoiceID(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, lRounding, bUseAdjustments, aAdjustments, , , , iArrayIndex)
                    ' For OCR payments that failed, the exact voucher-number and customer
                    ' condition is swapped for a LIKE search on the description. On success, each
                    ' final matched invoice takes its MATCH_ID as the invoice number.
                    If Not bReturnValue Then
                        sTmp = oPayment.PayCode
                        If IsOCR(sTmp) Then
                            ' Search for the invoice identifier in the description
                            sTmp = Replace(sMySQL, "D.VoucherNo = 'BB_InvoiceIdentifier' AND D.CustomerNo = BB_CustomerNo", "D.Description like '%BB_InvoiceIdentifier%'", , , CompareMethod.Text)
                            bReturnValue = MatchOnInvoiceID(oPayment, oClient, aInvDesc, aKIDDesc, sTmp, iDescriptionType, lRounding, bUseAdjustments, aAdjustments, , , , iArrayIndex)
                            If bReturnValue Then
                                ' new - 02.09.2021
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_Final Then
                                        If oInvoice.MATCH_Matched Then
                                            oInvoice.InvoiceNo = oInvoice.MATCH_ID
                                        End If
                                    End If
                                Next
                            Else
                            End If
                        End If
                    End If

                Case "QUAVEREL_PURRING"

                    ' Runs only for unmatched payments with exactly one invoice.
                    If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched Then
                        If oPayment.Invoices.Count = 1 Then
                            ' Try to find CustomerNo

                            lCounter = 0
                            ' Runs extraction once per description pattern in column
                            ' iDescriptionType, starting at index 1. The candidates found are then
                            ' read back with MATCH_InvoiceNumber and MATCH_NextInvoice as possible
                            ' customer numbers.
                            For lCounter = 1 To UBound(aInvDesc, 2)

                                If Len(aInvDesc(iDescriptionType, lCounter)) > 0 Then
                                    oPayment.MATCH_NoOfLeadingZeros = 0
                                    oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, lCounter)
                                    oPayment.MATCH_ExtractInvoiceNo()
                                End If

                            Next lCounter

                            If oPayment.MATCH_PossibleNumberOfInvoices > 0 Then
                                ReDim Preserve aCustomerno(oPayment.MATCH_PossibleNumberOfInvoices - 1)
                                For lCounter = 0 To oPayment.MATCH_PossibleNumberOfInvoices - 1
                                    aCustomerno(lCounter) = oPayment.MATCH_InvoiceNumber
                                    oPayment.MATCH_NextInvoice()
                                Next lCounter
                                bFunnet = True
                            Else
                                ' No possible customernumbers found
                                bFunnet = False
                            End If
                            ' Clears the extraction state once the candidates have been copied
                            ' out.
                            oPayment.MATCH_Reset()


                            If bFunnet Then

                                ' Find the reminderdates for each possible customer
                                For lCounter = 0 To UBound(aCustomerno)

                                    ' Customer numbers are numeric in the ERP database
                                    If Not aCustomerno(lCounter) Is Nothing AndAlso Regex.IsMatch(aCustomerno(lCounter), "^[0-9]+$") Then

                                        sTmp = Replace(sMySQL, "BB_Customerno", aCustomerno(lCounter), , , CompareMethod.Text)
                                        ' The reminder-date condition is removed so the first
                                        ' query is not limited to one reminder date. It is then
                                        ' prepared with the payment amount.
                                        sTmp = Replace(sTmp, "AND D.LastDateReminder = convert(datetime,'BB_Quaverel_ReminderDate',104)", "", , , CompareMethod.Text)


                                        sTmp = bb_utils.PrepareSQL(sTmp, oPayment, sFilter, Trim$(Str(oPayment.MON_InvoiceAmount)), oPayment.MATCH_InvoiceNumber)
                                        oMyERPDal.SQL = sTmp
                                        If oMyERPDal.Reader_Execute(iArrayIndex) Then

                                            ' Each returned String1 value replaces the
                                            ' reminder-date placeholder, and the invoice-ID match
                                            ' is tried again. The first success stores the
                                            ' customer and that value and ends both loops.
                                            Do While oMyERPDal.Reader_ReadERPRecord()
                                                sTmp = Replace(sMySQL, "BB_Customerno", aCustomerno(lCounter), , , CompareMethod.Text)
                                                sTmp = Replace(sTmp, "BB_Quaverel_ReminderDate", Replace(oMyERPDal.String1, "'", "''"))

                                                bReturnValue = MatchOnInvoiceID(oPayment, oClient, aInvDesc, aKIDDesc, sTmp, iDescriptionType, lRounding, bUseAdjustments, aAdjustments, , , , iArrayIndex)
                                                If bReturnValue Then
                                                    ' Save hits here
                                                    sQuaverelKONTNR = aCustomerno(lCounter)
                                                    sQuaverelKONTNAME = oMyERPDal.String1
                                                    Exit Do
                                                End If
                                            Loop
                                            If bReturnValue Then
                                                Exit For
                                            End If
                                        Else
                                            ' A failed query throws, which lands in the Catch
                                            ' below, and the rule returns False.
                                            Throw New System.Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                                        End If
                                    End If
                                Next lCounter

                                If bReturnValue Then
                                    ' Do not use this match;

                                    oPayment.MATCH_Undo()

                                    If Not EmptyString(sQuaverelKONTNR) Then

                                        ' Selects all of that customer's items with the found
                                        ' reminder date. The date is read with SQL Server style
                                        ' 104 (dd.mm.yyyy), and amounts are multiplied by 100.
                                        sMySQL = "SELECT D.VoucherNo AS BBRET_InvoiceNo, D.RestAmount*100 AS BBRET_Amount, D.DueDate, D.CustomerNo  AS BBRET_CustomerNo, 'NOK' AS BBRET_Currency, C.Name, C.Address1, D.VoucherNo AS BBRET_MatchID, str(D.ContraEntryChainNo) + '#' + str(D.DepNo) AS BBRET_MyField, D.RestAmount AS BBRET_Filter, D.LastDateReminder AS Purredato FROM QuaverelAS.DeblTransaction D, QuaverelAS.Customer C  WHERE D.CustomerNo = C.CustomerNo AND C.CustomerNo = " & sQuaverelKONTNR & " AND D.LastDateReminder = convert(datetime, '" & Replace(sQuaverelKONTNAME, "'", "''") & "',104)"

                                        ' The customer is found, so match on the customer and the reminderdate
                                        bReturnValue = MatchOnCustomer(oPayment, oClient, sMySQL, 2, False, bUseAdjustments, aAdjustments, , , False, iArrayIndex)
                                    End If
                                End If

                            End If

                        End If
                    End If

            End Select

        Catch ex As Exception

            ' The value returned by MATCH_Reset is overwritten, so the rule always reports False
            ' after an exception.
            bReturnValue = oPayment.MATCH_Reset()
            bReturnValue = False

        Finally

        End Try

        Return bReturnValue

    End Function
#End Region

End Module

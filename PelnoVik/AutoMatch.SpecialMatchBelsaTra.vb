' Matches one bank payment against ERP data under a named rule and writes the result onto the
' payment and its invoices. For most rules a second ERP connection is opened first, and the
' module's second connection is closed after the Try block on every path. The two candidate-driven
' branches feed invoice descriptions into the payment and walk its candidate numbers with
' MATCH_NextInvoice. They search each candidate with the client's SQL through oMyERPDal, then
' confirm hits with SQL texts tagged AKTIV_TILLEGG, AKTIV_TILLEGG2 and AKTIV_BELOPSJEKK from
' GetERPDBInfo. A result is written when the cursor is about to leave an invoice, and the payment
' status is then derived from the invoices' MATCH_Final, MATCH_Original and MATCH_Matched flags.
Option Strict Off
Option Explicit On

Imports System.IO
Partial Module AutoMatch

    ''' <summary>
    ''' Applies one customer-specific matching rule, chosen by sNameOfRule, to a single payment. The
    ''' rules are GALRIVEL_KID, AKTIV_KONTO, AKTIV_NAV and AKTIV_SAK_NY; any other name runs the
    ''' invoice-field rules in the final Else. The function returns True when the rule matched or
    ''' partly matched. It then sets MATCH_Matched and MATCH_HowMatched on the payment and the match
    ''' fields on its invoices. Any exception resets the payment's matching and returns False.
    ''' </summary>
    Private Function SpecialMatch_BelsaTra(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef aInvDesc As String(,), ByRef aKIDDesc As String(,), ByRef sMySQL As String, ByRef iDescriptionType As Short, ByRef sNameOfRule As String, ByRef bMatchOnSplittedFreetext As Boolean, ByRef lRounding As Int32, ByRef iIterations As Short, ByRef bFreetextSplitted As Boolean, ByRef bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, ByRef sDiscountAccount As String, ByRef lDiscountAccountType As Int32, ByRef sDiscountText As String, ByRef sSpecial As String, ByRef iArrayIndex As Integer) As Boolean


        ' Usually used for specific matching according to a customers demand.

        ' Return bMatch = TRUE if matched

        Dim lCounter As Long
        Dim lCounter2 As Long
        ' Counts the rows read while Reader_Count is not 1. Only the values 1, 2 and 3 change
        ' control, and the count restarts at zero for each executed search.
        Dim lHits As Long
        Dim lStop As Long

        Dim bMatch As Boolean
        Dim sErrorString As String
        Dim bPartlyMatched As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim bMatchDone As Boolean
        Dim iInvoiceNoOnThisRun As Short
        Dim iTotalInvoiceNo As Short
        Dim sInvoiceNo As String
        Dim bFreeText As Boolean
        Dim bLoopStartNo As Boolean
        Dim iInvoiceNoCounter As Short
        ' Holds the MATCH_InvoiceIndex seen on the previous candidate, or 1 when the payment
        ' counts as having a single invoice. It picks which Invoices item receives the result, and
        ' a change in it triggers the per-invoice reset.
        Dim iCounter As Short
        Dim iCounter2 As Short 'Used to count no of customers connected to invoiceno
        Dim bMatchGjensidig As Boolean
        ' Becomes True once any invoice has been given a match ID. The status steps treat False as
        ' nothing matched and do not inspect the invoices at all.
        Dim bMatchOpplysninger As Boolean
        Dim bMATCH_ExpectPayment As Boolean
        Dim bPruneMatches As Boolean
        Dim bFullyMatched As Boolean 'True if all invoices are matched
        Dim bLastInvoice As Boolean 'True if last invoice
        Dim bFinished As Boolean
        Dim bExpectPayment As Boolean
        Dim bMatchOK As Boolean
        ' Within one installment query, records whether a row within the amount tolerance was
        ' already seen, so that a second such row cancels the match instead of picking one of
        ' them.
        Dim bPartOK As Boolean
        ' Records that the payment amount was confirmed against an installment or an invoice total
        ' for the current candidate, so the extra amount query at the write step can be skipped.
        Dim bAmountOK As Boolean
        Dim bAllAmountsOK As Boolean

        ' Receives GetERPDBInfo(1, 5, -1). The code reads a tag from element (0, 2, i) and the
        ' matching SQL text from element (0, 0, i), looping i over the third dimension.
        Dim aDBInfo(,,) As String
        Dim sSQL As String
        ' sMatchedByText ends up in the payment's MATCH_HowMatched and sMatchOKText in the
        ' invoice's MyField. Every step that accepts a match sets the two of them together.
        Dim sMatchedByText As String
        Dim sMatchOKText As String

        Dim nPos As Double
        Dim dAmount1 As Double
        Dim dAmount2 As Double
        Dim sInvoiceNumber As String
        Dim sInvoiceID As String
        Dim sCustomerID As String
        Dim sCustomerNo As String
        Dim sCustomerName As String

        'Gets data from multiple tables
        Dim sERPText1 As String
        Dim sERPText2 As String

        Dim sTmp As String
        Dim aContent() As String
        Dim sMyText As String
        Dim bIsInvoiceNo As Boolean
        Dim iPos As Integer
        Dim oLastInvoice As valdeNia.Invoice

        Try
            bMatch = False
            ' Uppercasing makes the rule-name comparisons below case-insensitive. Because the
            ' parameter is ByRef, the caller's variable is uppercased as well.
            sNameOfRule = UCase(sNameOfRule)
            bMatchOpplysninger = False

            'Matching done, ready for payment matching
            bMATCH_ExpectPayment = False

            ' The case rules run their installment and amount queries on a connection of their own
            ' to the client's ERP database, beside the open reader of oMyERPDal.
            If sNameOfRule <> "GALRIVEL_KID" And sNameOfRule <> "AKTIV_KONTO" And sNameOfRule <> "AKTIV_NAV" Then
                ' oMyERPDal2 is not declared in this function, so this assignment replaces the
                ' instance the module holds. It is closed and set to Nothing after the Try block.
                oMyERPDal2 = New valdeNia.DAL
                oMyERPDal2.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
                oMyERPDal2.Company_ID = 1
                ' Profile 99 is mapped to profile 1 for the connection.
                oMyERPDal2.DBProfile_ID = If(oClient.DBProfile_ID = 99, 1, oClient.DBProfile_ID)
                ' A failed connect raises with the DAL's own message. That lands in the Catch
                ' below, which resets the payment's matching and returns False instead of letting
                ' the error propagate.
                If Not oMyERPDal2.ConnectToDB() Then
                    Throw New Exception(oMyERPDal2.ErrorMessage)
                End If
            End If

            ' This rule runs no ERP query. A payment whose PayCode IsOCR accepts is matched
            ' straight on the Unique_Id values its invoices already carry.
            If sNameOfRule = "GALRIVEL_KID" Then
                'KID as KID, not text in the KID-field

                If IsOCR(oPayment.PayCode) Then
                    ' Every invoice must have an amount above -0.0001 and a non-empty Unique_Id,
                    ' and one failing invoice leaves the whole payment untouched. The small
                    ' negative bound lets a floating-point zero such as -0.00005 pass, while -0.01
                    ' fails. With an empty Invoices collection the flag stays True, so the payment
                    ' is marked Matched with no invoice changed.
                    bMatchOK = True
                    For Each oInvoice In oPayment.Invoices
                        If oInvoice.MON_InvoiceAmount > -0.0001 Then
                            If EmptyString(oInvoice.Unique_Id) Then
                                bMatchOK = False
                            End If
                        Else
                            bMatchOK = False
                        End If
                    Next oInvoice
                    If bMatchOK Then
                        For Each oInvoice In oPayment.Invoices
                            ' Unique_Id is copied unchanged as the match ID. The payment goes
                            ' straight to Matched rather than ProposedMatched, since no further
                            ' check is made.
                            oInvoice.MATCH_ID = oInvoice.Unique_Id
                            oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                            oInvoice.MATCH_Matched = True
                        Next oInvoice
                        oPayment.MATCH_HowMatched = "Avstemt på KID"
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                        bMatch = True
                    End If
                End If

            ElseIf sNameOfRule = "AKTIV_KONTO" Then
                'Look for a specific account number in accountingsystem (not a customer account - direct account)
                sMatchOKText = ""
                ' Only single-invoice payments qualify, because every result in this branch is
                ' written to Invoices(1).
                If oPayment.Invoices.Count = 1 Then
                    ' Skip accounts with '9' in position 5
                    If Len(oPayment.E_Account) = 11 And Mid(oPayment.E_Account, 5, 1) <> "9" Then
                        ' Bankkonto
                        sSQL = Replace(sMySQL, "BB_AccountNo", Replace(oPayment.E_Account, "'", "''"), 1, , vbTextCompare)
                    End If

                    ' When the account check fails, sSQL keeps its initial value and no query
                    ' runs, so the function returns False with the payment unchanged.
                    If Not EmptyString(sSQL) Then
                        oMyERPDal.SQL = sSQL
                        If oMyERPDal.Reader_Execute(iArrayIndex) Then
                            ' Rows are handled while Reader_Count is 1, and the first row with
                            ' another count ends the loop. Each handled row rewrites Invoices(1),
                            ' so with several such rows the last one decides the match ID and
                            ' customer number, while names are appended to sCustomerName.
                            Do While oMyERPDal.Reader_ReadERPRecord
                                If oMyERPDal.Reader_Count = 1 Then
                                    ' Find the invoice/creditnote:
                                    sInvoiceID = oMyERPDal.InvoiceNo
                                    sCustomerNo = oMyERPDal.CustomerNo
                                    sERPText1 = ""
                                    ' The first entry tagged AKTIV_TILLEGG supplies the
                                    ' installment SQL here. The case branches further down keep
                                    ' scanning instead and use the last entry with that tag.
                                    aDBInfo = GetERPDBInfo(1, 5, -1)
                                    For lCounter2 = 0 To UBound(aDBInfo, 3)
                                        If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG" Then
                                            sERPText1 = aDBInfo(0, 0, lCounter2)
                                            Exit For
                                        End If
                                    Next lCounter2
                                    sERPText1 = Replace(sERPText1, "BB_InvoiceIdentifier", oMyERPDal.InvoiceNo, 1, , vbTextCompare)
                                    oMyERPDal2.SQL = sERPText1

                                    bMatchOK = False
                                    If oMyERPDal2.Reader_Execute(-1) Then
                                        ' Only the first installment row is examined, because of
                                        ' the Exit Do. The payment amount must differ from
                                        ' BBRET_Amount by less than 100: paying 5,050 against
                                        ' 5,000 gives 50 and is an installment hit, while 5,150
                                        ' gives 150 and is not. CDbl throws on non-numeric text,
                                        ' which ends in the Catch.
                                        Do While oMyERPDal2.Reader_ReadRecord
                                            If InStr(1, sERPText1, "BBRET_Name", vbTextCompare) > 0 Then
                                                sCustomerName = sCustomerName & oMyERPDal2.Reader_GetString("BBRET_Name", True)
                                            End If
                                            If Math.Abs(oPayment.MON_InvoiceAmount - CDbl(oMyERPDal2.Reader_GetString("BBRET_Amount", True))) < 100 Then
                                                bMatchOK = True
                                                sMatchedByText = "Konto - Avdragsbeløp"
                                                sMatchOKText = "AVDRAGSKID"
                                            End If
                                            Exit Do
                                        Loop
                                    Else
                                        ' A failed execute raises with the LRSCommon(45002) text
                                        ' followed by the DAL's message. The Catch turns this into
                                        ' a reset and a False result.
                                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal2.ErrorMessage)
                                    End If

                                    ' Without an installment hit the account alone still counts,
                                    ' so every row reaching here is accepted. Only the labels
                                    ' differ: "Konto" with SAKSKID instead of the installment
                                    ' label with AVDRAGSKID.
                                    If Not bMatchOK Then
                                        bMatchOK = True
                                        sMatchedByText = "Konto"
                                        sMatchOKText = "SAKSKID"
                                    End If

                                    If bMatchOK Then
                                        oPayment.Invoices(1).MATCH_ID = sInvoiceID
                                        oPayment.Invoices(1).MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                        oPayment.Invoices(1).MATCH_Matched = True
                                        oPayment.Invoices(1).InvoiceNo = sInvoiceID
                                        oPayment.Invoices(1).MyField = sMatchOKText
                                        If Not EmptyString(sCustomerNo) Then
                                            oPayment.Invoices(1).CustomerNo = sCustomerNo
                                        End If

                                        If Not EmptyString(sCustomerName) Then
                                            ' MATCH_ERPName receives at most the first 40
                                            ' characters of the names collected so far.
                                            oPayment.Invoices(1).MATCH_ERPName = Left(sCustomerName, 40)
                                        End If

                                        bMatchOpplysninger = True
                                        oPayment.MATCH_HowMatched = sMatchedByText
                                        ' Account matches are only ever set to ProposedMatched
                                        ' here, never to Matched.
                                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                                        bMatch = True
                                    End If
                                Else
                                    Exit Do
                                End If
                            Loop
                        Else
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                        End If
                    End If
                End If

            ElseIf sNameOfRule = "AKTIV_NAV" Then
                ' Using NAV "Nav" in the Auto Matchprofile
                ' Looks for InvoiceNo and NavID
                For Each oInvoice In oPayment.Invoices
                    ' Only look at invoices that are not original invoices
                    If oInvoice.MATCH_Original = False Then

                        ' sInvoiceID starts as Unique_Id. When that is not all digits, it is
                        ' narrowed to a digit run beside a slash, and when none is found it is
                        ' left empty and the invoice is skipped.
                        sInvoiceID = ""
                        sInvoiceID = oInvoice.Unique_Id

                        If Not vbIsNumeric(sInvoiceID, "0123456789") Then
                            iPos = InStr(1, sInvoiceID, "/", vbTextCompare)
                            ' As an example, "AB/12345" tries the text after the slash first and
                            ' yields "12345". "12345/AB" fails on the right side, so the left side
                            ' "12345" is used. With no slash, or with neither side numeric, the ID
                            ' becomes empty.
                            If iPos > 0 Then
                                ' The Unique_Id may hold a value like "%n NYT/294UE2800603"
                                '  pick up the numeric part after "/", or else the numeric part before "/"
                                If vbIsNumeric(Mid(sInvoiceID, iPos + 1), "0123456789") Then
                                    sInvoiceID = Mid(sInvoiceID, iPos + 1)
                                Else
                                    If vbIsNumeric(Left(sInvoiceID, iPos - 1), "0123456789") Then
                                        sInvoiceID = Left(sInvoiceID, iPos - 1)
                                    Else
                                        sInvoiceID = ""
                                    End If
                                End If
                            Else
                                sInvoiceID = ""
                            End If
                        End If

                        If Not EmptyString(sInvoiceID) Then
                            ' Two placeholders are filled. BB_MyText gets the invoice's REF_Bank
                            ' with quotes doubled, and BB_InvoiceIdentifier gets the ID that
                            ' passed the digit check.
                            sSQL = Replace(sMySQL, "BB_MyText", Replace(oInvoice.REF_Bank, "'", "''"), 1, , vbTextCompare)
                            sSQL = Replace(sSQL, "BB_InvoiceIdentifier", sInvoiceID, 1, , vbTextCompare)
                            oMyERPDal.SQL = sSQL

                            If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                Do While oMyERPDal.Reader_ReadERPRecord
                                    ' Each row with Reader_Count 1 rewrites this invoice, using
                                    ' MatchID as both match ID and invoice number. Rows with
                                    ' another count are skipped without ending the loop.
                                    If oMyERPDal.Reader_Count = 1 Then

                                        oInvoice.MATCH_ID = oMyERPDal.MatchID
                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.InvoiceNo = oMyERPDal.MatchID
                                        oInvoice.MyField = "AVDRAGSKID"
                                        oInvoice.CustomerNo = oMyERPDal.CustomerNo
                                        oInvoice.MATCH_ERPName = oMyERPDal.Name
                                        bMatchOpplysninger = True
                                    End If
                                Loop
                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                            End If
                        End If

                    End If

                Next oInvoice


                ' Under this rule the payment is set to PartlyMatched at most. The function
                ' returns True even when no invoice found a row, so the return value alone does
                ' not show whether anything matched.
                If bMatchOpplysninger Then oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched

                bMatch = True


            ElseIf sNameOfRule = "AKTIV_SAK_NY" Then
                ' Using new Saksnr ("Sak") in the Match settings

                ' Set all InvoiceIDs from invDescription:
                If Not Array_IsEmpty(aInvDesc) Then

                    ' Each non-empty description of type iDescriptionType, from index 1 up, is set
                    ' on the payment with leading zeros reset, and MATCH_ExtractInvoiceNo is
                    ' called for it. The loop below then walks the candidates through
                    ' MATCH_PossibleNumberOfInvoices and MATCH_InvoiceNumber. Column 0 of aInvDesc
                    ' is never read.
                    lCounter = 0
                    For lCounter = 1 To UBound(aInvDesc, 2)
                        If Len(aInvDesc(iDescriptionType, lCounter)) > 0 Then
                            oPayment.MATCH_NoOfLeadingZeros = 0
                            oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, lCounter)
                            oPayment.MATCH_ExtractInvoiceNo("")
                        End If
                    Next lCounter

                    ' how many invoices are there in the payment ?
                    iInvoiceNoCounter = 0
                    ' Without split freetext, the invoices flagged MATCH_Original are counted.
                    ' With split freetext, the non-original ones not yet MATCH_Final are counted.
                    ' Below, only whether this count equals 1 matters.
                    If Not bFreetextSplitted Then
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Original Then
                                iInvoiceNoCounter = iInvoiceNoCounter + 1
                            End If
                        Next oInvoice
                    Else
                        For Each oInvoice In oPayment.Invoices
                            If Not oInvoice.MATCH_Original Then
                                If Not oInvoice.MATCH_Final Then
                                    iInvoiceNoCounter = iInvoiceNoCounter + 1
                                End If
                            End If
                        Next oInvoice
                    End If
                    ' iCounter starts at 0, so the first candidate triggers the per-invoice reset
                    ' unless MATCH_InvoiceIndex is 0 as well.
                    iCounter = 0
                    iInvoiceNoOnThisRun = 0
                    For lCounter = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                        ' ReInitialize for each Invoice
                        If iCounter <> oPayment.MATCH_InvoiceIndex Then
                            ' The reset happens only when the cursor has moved to another invoice.
                            ' So the duplicate-customer count and bMatchOK carry across several
                            ' candidate numbers of the same invoice, and a hit on one candidate
                            ' stays accepted while later ones are tried.
                            iCounter2 = 0
                            bMatchOK = False
                        End If

                        ' With one invoice, every candidate belongs to invoice 1 and only the
                        ' final candidate counts as last. The result is therefore written once,
                        ' after all candidates have been tried.
                        If iInvoiceNoCounter = 1 Then
                            iCounter = 1
                            If lCounter = oPayment.MATCH_PossibleNumberOfInvoices Then
                                bLastInvoice = True
                            Else
                                bLastInvoice = False
                            End If
                        Else
                            ' Otherwise the cursor is stepped forward and back to peek at the next
                            ' candidate's invoice index. Take three candidates, the first two on
                            ' invoice 1 and the third on invoice 2. Candidate 1 peeks index 1, the
                            ' same, so it is not last. Candidate 2 peeks index 2 and is last, so
                            ' invoice 1 is written. Candidate 3 is the final one and writes
                            ' invoice 2. MATCH_PreviousInvoice must follow the peek, or the cursor
                            ' would run one ahead.
                            iCounter = oPayment.MATCH_InvoiceIndex
                            If lCounter = oPayment.MATCH_PossibleNumberOfInvoices Then
                                bLastInvoice = True
                            Else
                                oPayment.MATCH_NextInvoice()
                                If iCounter = oPayment.MATCH_InvoiceIndex Then
                                    bLastInvoice = False
                                Else
                                    bLastInvoice = True
                                End If
                                oPayment.MATCH_PreviousInvoice()
                            End If
                        End If

                        ' These flags are cleared for each candidate, unlike bMatchOK and
                        ' iCounter2 above. bAllAmountsOK is set True on every pass, so the status
                        ' step sees the value left by the last candidate.
                        sCustomerID = ""
                        'Check if this invoicenumber-pattern is a KID:
                        bIsInvoiceNo = False
                        bAmountOK = False
                        bAllAmountsOK = True
                        If oPayment.MATCH_ThisPatternIsKID = "True" Then
                            'This pattern is a KID, and not just "KID"
                            'Invoices not identified as KID using the search patterns, can have different "modulus" numbering
                            'This must be cleaned away before search
                            If Not Array_IsEmpty(aKIDDesc) Then
                                'Modulus test, and "cleaning" of KID
                                For lCounter2 = 0 To aKIDDesc.GetUpperBound(1)
                                    ' A KID row applies only when its column 0 equals the
                                    ' candidate's length. Its column 7 then picks the modulus 10
                                    ' or 11 check: an 11-digit candidate meeting a row with "11"
                                    ' and "10" passes only if IsModulus10 accepts it. The first
                                    ' row that passes ends the search.
                                    If Len(oPayment.MATCH_InvoiceNumber) = Val(aKIDDesc(0, lCounter2)) Then  'Length check
                                        'OK, length is ok
                                        If Val(aKIDDesc(7, lCounter2)) = 10 Then 'Modulus 10
                                            If IsModulus10(oPayment.MATCH_InvoiceNumber) Then
                                                bIsInvoiceNo = True
                                            End If
                                        ElseIf Val(aKIDDesc(7, lCounter2)) = 11 Then 'Modulus 11
                                            If IsModulus11(oPayment.MATCH_InvoiceNumber) Then
                                                bIsInvoiceNo = True
                                            End If
                                        End If
                                    End If
                                    If bIsInvoiceNo Then
                                        Exit For
                                    End If
                                Next lCounter2
                                ' After a For loop runs to completion, its counter is one past the
                                ' bound, for example 3 for a bound of 2. It is brought back to 2
                                ' before indexing, while a passing row leaves lCounter2 on that
                                ' row.
                                If lCounter2 > aKIDDesc.GetUpperBound(1) Then
                                    ' if not matched, use last "aKIDDesc(lCounter2)" for handling of presence of kunde- and invoice no
                                    lCounter2 = aKIDDesc.GetUpperBound(1)
                                End If

                                'See if there are invoice- and customerno in the KID
                                If Val(aKIDDesc(3, lCounter2)) > -1 Then
                                    ' Columns 3 and 4 give the start and length of the customer
                                    ' number, and leading zeros are stripped. For example, the
                                    ' candidate "00012300456" with start 4 and length 3 gives
                                    ' "123". The customer ID is taken even when the modulus check
                                    ' failed, though no search then runs.
                                    sCustomerID = RemoveLeadingCharacters(Mid(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(3, lCounter2)), Val(aKIDDesc(4, lCounter2))), "0")
                                End If
                                If bIsInvoiceNo And Not (aKIDDesc(5, lCounter2) = "-1" Or aKIDDesc(6, lCounter2) = "-1") Then
                                    'KID (with correct modulus) is OK
                                    'Get invoiceno out of KID
                                    oPayment.MATCH_InvoiceNumber = RemoveLeadingCharacters(Mid(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(5, lCounter2)), Val(aKIDDesc(6, lCounter2))), "0")
                                End If
                            End If
                        Else
                            'This pattern is not a KID, probably a text-string
                            bIsInvoiceNo = True
                        End If

                        ' A KID candidate that fails every length and modulus row gets no query.
                        ' The write step below still runs for it, using any bMatchOK kept from an
                        ' earlier candidate of the same invoice.
                        If bIsInvoiceNo Then
                            'Do the search
                            sSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(Trim(oPayment.MATCH_InvoiceNumber), "'", "''"), 1, , vbTextCompare)
                            If EmptyString(sCustomerID) Then
                                ' No customerno found in the KID
                                sSQL = Replace(sSQL, " AND K.DebtorNo = 'BB_CustomerNo'", vbNullString, 1, , vbTextCompare)
                            Else
                                sSQL = Replace(sSQL, "BB_CustomerNo", Replace(sCustomerID, "'", "''"), 1, , vbTextCompare)
                            End If

                            oMyERPDal.SQL = sSQL

                            If oMyERPDal.Reader_Execute(iArrayIndex) Then

                                lHits = 0 ' Count no of hits in database. 0, 1 or many (>1)

                                ' A row with Reader_Count 1 is treated as a single clear hit and
                                ' ends the loop after its checks. Other rows go to the lHits
                                ' branch, which counts them.
                                Do While oMyERPDal.Reader_ReadERPRecord
                                    If oMyERPDal.Reader_Count = 1 Then
                                        sInvoiceNumber = oMyERPDal.InvoiceNo
                                        sCustomerNo = oMyERPDal.CustomerNo
                                        ' Both paths fetch the installment row through
                                        ' AKTIV_TILLEGG on the second connection, keyed by the ERP
                                        ' invoice number. When String1 is "0", the hit is accepted
                                        ' as "KID" before the installment check and only
                                        ' relabelled when the amount is within 100.
                                        If oMyERPDal.String1 = "0" Then ' NO in ERP
                                            bMatchOK = True
                                            sMatchedByText = "KID"
                                            sMatchOKText = "SAKSKID"

                                            ' get Avdrag from tAutoMatchSQL
                                            sERPText1 = ""
                                            aDBInfo = GetERPDBInfo(1, 5, -1)
                                            For lCounter2 = 0 To UBound(aDBInfo, 3)
                                                If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG" Then
                                                    sERPText1 = aDBInfo(0, 0, lCounter2)
                                                End If
                                            Next lCounter2
                                            sERPText1 = Replace(sERPText1, "BB_InvoiceIdentifier", oMyERPDal.InvoiceNo, 1, , vbTextCompare)
                                            oMyERPDal2.SQL = sERPText1
                                            If oMyERPDal2.Reader_Execute(-1) Then
                                                Do While oMyERPDal2.Reader_ReadRecord
                                                    ' Names are appended only when the installment SQL
                                                    ' mentions BBRET_Name. sCustomerName keeps growing
                                                    ' across the queries of this call unless the
                                                    ' duplicate-amount case clears it.
                                                    If InStr(1, sERPText1, "BBRET_Name", vbTextCompare) > 0 Then
                                                        sCustomerName = sCustomerName & oMyERPDal2.Reader_GetString("BBRET_Name", True)
                                                    End If
                                                    If Math.Abs(oPayment.MON_InvoiceAmount - CDbl(oMyERPDal2.Reader_GetString("BBRET_Amount", True))) < 100 Then
                                                        bMatchOK = True
                                                        sMatchedByText = "KID - Avdrag"
                                                        bAmountOK = True
                                                        sMatchOKText = "AVDRAGSKID"
                                                    End If
                                                    Exit Do
                                                Loop
                                            Else
                                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal2.ErrorMessage)
                                            End If

                                        Else
                                            sERPText1 = ""
                                            aDBInfo = GetERPDBInfo(1, 5, -1)
                                            For lCounter2 = 0 To UBound(aDBInfo, 3)
                                                If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG" Then
                                                    sERPText1 = aDBInfo(0, 0, lCounter2)
                                                End If
                                                If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG2" Then
                                                    sERPText2 = aDBInfo(0, 0, lCounter2)
                                                End If
                                            Next lCounter2
                                            sERPText1 = Replace(sERPText1, "BB_InvoiceIdentifier", oMyERPDal.InvoiceNo, 1, , vbTextCompare)
                                            oMyERPDal2.SQL = sERPText1

                                            ' Only the first installment row is read here. If no
                                            ' row comes back, bMatchOK keeps its earlier value, so
                                            ' the hit may stay unaccepted.
                                            If oMyERPDal2.Reader_Execute(-1) Then
                                                If oMyERPDal2.Reader_ReadRecord Then
                                                    If InStr(1, sERPText1, "BBRET_Name", vbTextCompare) > 0 Then
                                                        sCustomerName = sCustomerName & oMyERPDal2.Reader_GetString("BBRET_Name", True)
                                                    End If
                                                    ' The checks run in order: the amount within 100,
                                                    ' then the AKTIV_TILLEGG2 bank-account query, then
                                                    ' AddressControl against the ERP row's name, address
                                                    ' and ZIP. The first success sets the labels, and
                                                    ' the later checks are skipped because each tests
                                                    ' Not bMatchOK.
                                                    If Math.Abs(oPayment.MON_InvoiceAmount - CDbl(oMyERPDal2.Reader_GetString("BBRET_Amount", True))) < 100 Then
                                                        bMatchOK = True
                                                        sMatchedByText = "Sak/KID - Avdrag"
                                                        sMatchOKText = "AVDRAGSKID"
                                                        bAmountOK = True
                                                    Else
                                                        ' The account needs the same shape as in
                                                        ' AKTIV_KONTO: 11 characters and no '9' at position
                                                        ' 5. Otherwise the account query is skipped and the
                                                        ' address check follows. BB_AccountNo and
                                                        ' BB_CustomerNo are filled, and any row returned
                                                        ' counts as a match.
                                                        If Len(oPayment.E_Account) = 11 And Mid(oPayment.E_Account, 5, 1) <> "9" Then
                                                            sERPText2 = Replace(sERPText2, "BB_AccountNo", Replace(oPayment.E_Account, "'", "''"), 1, , vbTextCompare)
                                                            If oMyERPDal.CustomerNo <> "" Then
                                                                sERPText2 = Replace(sERPText2, "BB_CustomerNo", oMyERPDal.CustomerNo, 1, , vbTextCompare)
                                                            End If
                                                            oMyERPDal2.SQL = sERPText2
                                                            If oMyERPDal2.Reader_Execute(-1) Then
                                                                If oMyERPDal2.Reader_HasRows Then
                                                                    bMatchOK = True
                                                                    sMatchedByText = "Sak/KID - Bankkonto"
                                                                    sMatchOKText = "SAKSKID"
                                                                End If
                                                            Else
                                                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                                            End If
                                                        End If

                                                        If Not bMatchOK Then
                                                            ' Compare name and address
                                                            If AddressControl(oPayment, oMyERPDal.Name, oMyERPDal.Address, oMyERPDal.ZIP, True, True, True, False) Then
                                                                bMatchOK = True
                                                                sMatchedByText = "Sak/KID - Adresse"
                                                                sMatchOKText = "SAKSKID"
                                                            End If
                                                        End If

                                                        ' When no check succeeds, the hit is still accepted
                                                        ' as "Sak/KID" with SAKSKID. So in this path any
                                                        ' invoice whose installment query returns a row is
                                                        ' matched, and only the label shows which evidence
                                                        ' was found.
                                                        If Not bMatchOK Then
                                                            bMatchOK = True
                                                            sMatchedByText = "Sak/KID"
                                                            sMatchOKText = "SAKSKID"
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal2.ErrorMessage)
                                            End If
                                        End If

                                        If bMatchOK Then
                                            ' A non-empty String2 on the ERP row forces
                                            ' AVDRAGSKID, whatever label the checks chose.
                                            If oMyERPDal.String2 <> "" Then
                                                ' Avdragsnr
                                                sMatchOKText = "AVDRAGSKID"
                                            End If
                                            sInvoiceID = sInvoiceNumber
                                            ' The customer number is read again from oMyERPDal
                                            ' only when the search SQL names BBRET_CustomerNo.
                                            If InStr(1, sMySQL, "BBRET_CustomerNo", vbTextCompare) > 0 Then
                                                sCustomerNo = oMyERPDal.CustomerNo
                                            End If

                                            ' iCounter2 counts the accepted hits for the current
                                            ' invoice across its candidates. A second hit cancels
                                            ' the match, and Exit For leaves the candidate loop
                                            ' entirely, skipping the write step and any remaining
                                            ' candidates before the status step runs.
                                            iCounter2 = iCounter2 + 1

                                            If iCounter2 > 1 Then
                                                ' More than one customer connected to one invoice
                                                bMatchOK = False 'This is not a valid match if several Customers
                                                Exit For
                                            End If
                                            bMatchOK = True
                                        End If
                                        Exit Do
                                    Else
                                        ' In this branch the first row remembers its InvoiceNo,
                                        ' the second triggers the installment query for that first
                                        ' number, and the third stops the reading. So at most two
                                        ' such rows are examined.
                                        lHits = lHits + 1

                                        If lHits = 1 Then
                                            sInvoiceID = oMyERPDal.InvoiceNo
                                        End If
                                        If lHits = 3 Then
                                            Exit Do
                                        End If
                                        If lHits = 2 Then
                                            sERPText1 = ""
                                            aDBInfo = GetERPDBInfo(1, 5, -1)
                                            For lCounter2 = 0 To UBound(aDBInfo, 3)
                                                If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG" Then
                                                    sERPText1 = aDBInfo(0, 0, lCounter2)
                                                End If
                                                If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG2" Then
                                                    sERPText2 = aDBInfo(0, 0, lCounter2)
                                                End If
                                            Next lCounter2
                                            sERPText1 = Replace(sERPText1, "BB_InvoiceIdentifier", sInvoiceID, 1, , vbTextCompare)
                                            oMyERPDal2.SQL = sERPText1

                                            bPartOK = False
                                            If oMyERPDal2.Reader_Execute(-1) Then
                                                ' The first installment row within 100 of the
                                                ' payment amount sets an installment match. It takes
                                                ' the customer number, invoice number and name from
                                                ' the BBRET_ columns, trimmed, when the SQL names
                                                ' them. A second row within tolerance clears the
                                                ' match and the name, and Exit For leaves the
                                                ' candidate loop.
                                                Do While oMyERPDal2.Reader_ReadRecord
                                                    If Math.Abs(oPayment.MON_InvoiceAmount - CDbl(oMyERPDal2.Reader_GetString("BBRET_Amount", True))) < 100 Then
                                                        If bPartOK Then
                                                            bPartOK = True
                                                            bMatchOK = False
                                                            sMatchedByText = ""
                                                            sMatchOKText = ""
                                                            sCustomerName = ""
                                                            Exit For
                                                        Else
                                                            bPartOK = True
                                                            bMatchOK = True
                                                            sMatchedByText = "Sak/KID - Avdrag"
                                                            sMatchOKText = "AVDRAGSKID"
                                                            sInvoiceID = sInvoiceNumber
                                                            If InStr(1, sERPText1, "BBRET_CustomerNo", vbTextCompare) > 0 Then
                                                                ' BBRET_CustomerNo
                                                                sCustomerNo = Trim(oMyERPDal2.Reader_GetString("BBRET_CustomerNo", True))
                                                            End If
                                                            If InStr(1, sERPText1, "BBRET_InvoiceNo", vbTextCompare) > 0 Then
                                                                ' BBRET_InvoiceNo
                                                                sInvoiceID = Trim(oMyERPDal2.Reader_GetString("BBRET_InvoiceNo", True))
                                                            End If
                                                            If InStr(1, sERPText1, "BBRET_Name", vbTextCompare) > 0 Then
                                                                ' BBRET_Name
                                                                sCustomerName = Trim(oMyERPDal2.Reader_GetString("BBRET_Name", True))
                                                            End If
                                                            bAmountOK = True
                                                        End If
                                                    End If
                                                Loop
                                            Else
                                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal2.ErrorMessage)
                                            End If
                                            ' The same rule applies as for single hits: a second
                                            ' accepted hit on one invoice cancels the match and
                                            ' leaves the candidate loop.
                                            If bMatchOK Then
                                                iCounter2 = iCounter2 + 1

                                                If iCounter2 > 1 Then
                                                    ' More than one customer connected to one invoice
                                                    bMatchOK = False 'This is not a valid match if several Customers
                                                    Exit For
                                                End If
                                                bMatchOK = True
                                            End If
                                        End If

                                    End If
                                Loop

                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                            End If

                        End If 'If bIsInvoiceNo Then

                        ' Results are written only when the cursor is about to leave the invoice.
                        ' The accepted hit from any of its candidates is then applied once to
                        ' Invoices(iCounter).
                        If bLastInvoice Then
                            If bMatchOK Then
                                oPayment.Invoices(iCounter).MATCH_ID = sInvoiceID
                                oPayment.Invoices(iCounter).MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                oPayment.Invoices(iCounter).MATCH_Matched = True
                                oPayment.Invoices(iCounter).InvoiceNo = sInvoiceID
                                oPayment.Invoices(iCounter).MyField = sMatchOKText
                                If Not EmptyString(sCustomerNo) Then
                                    oPayment.Invoices(iCounter).CustomerNo = sCustomerNo
                                End If
                                If Not EmptyString(sCustomerName) Then
                                    oPayment.Invoices(iCounter).MATCH_ERPName = Left(sCustomerName, 40)
                                End If
                                bMatchOpplysninger = True
                                bMatch = True
                                ' An installment hit has already confirmed the amount. Otherwise
                                ' the AKTIV_BELOPSJEKK SQL is looked up in the aDBInfo last loaded
                                ' in this call and run with the matched invoice ID.
                                If bAmountOK Then
                                    ' Amount already checked against the installment
                                Else
                                    ' Find the sum of Fakturabeløpet
                                    sERPText1 = ""
                                    For lCounter2 = 0 To UBound(aDBInfo, 3)
                                        If aDBInfo(0, 2, lCounter2) = "AKTIV_BELOPSJEKK" Then
                                            sERPText1 = aDBInfo(0, 0, lCounter2)
                                        End If
                                    Next lCounter2

                                    If sERPText1 <> "" Then
                                        sERPText1 = Replace(sERPText1, "BB_InvoiceIdentifier", sInvoiceID, 1, , vbTextCompare)
                                        oMyERPDal2.SQL = sERPText1

                                        If oMyERPDal2.Reader_Execute(-1) Then
                                            Do While oMyERPDal2.Reader_ReadRecord
                                                ' Belop1 and Belop2 are compared only when the SQL
                                                ' text names them, with the same tolerance of 100.
                                                ' For example, paying 12,340 with Belop1 at 10,000
                                                ' and Belop2 at 12,300 fails on Belop1 and passes on
                                                ' Belop2 with a difference of 40. Val reads
                                                ' non-numeric text as 0 instead of throwing as CDbl
                                                ' does.
                                                If InStr(1, sERPText1, "Belop1", vbTextCompare) > 0 Then
                                                    If Math.Abs(oPayment.MON_InvoiceAmount - Val(oMyERPDal2.Reader_GetString("Belop1", True))) < 100 Then
                                                        bAmountOK = True
                                                        Exit Do
                                                    End If
                                                End If
                                                If InStr(1, sERPText1, "Belop2", vbTextCompare) > 0 Then
                                                    If Math.Abs(oPayment.MON_InvoiceAmount - Val(oMyERPDal2.Reader_GetString("Belop2", True))) < 100 Then
                                                        bAmountOK = True
                                                        Exit Do
                                                    End If
                                                End If
                                            Loop
                                        Else
                                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal2.ErrorMessage)
                                        End If
                                    Else
                                        ' No amount check configured
                                        bAmountOK = False
                                    End If
                                End If
                                If Not bAmountOK Then
                                    ' don't allow fully matched payments without amount match
                                    bAllAmountsOK = False
                                End If
                            End If
                        End If 'If bLastInvoice Then
                        ' The cursor advances on every pass. The peek above returns it to where it
                        ' was, so each candidate is visited once.
                        oPayment.MATCH_NextInvoice()
                    Next lCounter
                    ' MATCH_Reset is called once all candidates are walked and before the status
                    ' is derived from the invoices' own flags.
                    oPayment.MATCH_Reset()

                    bFullyMatched = True ' assume that all invoices in the payment are matched
                    bPartlyMatched = False
                    ' Without split freetext, only invoices marked MATCH_Final are judged. Any
                    ' matched one makes the payment at least partly matched, and any unmatched one
                    ' rules out a full match.
                    If bMatchOpplysninger Then
                        If Not bFreetextSplitted Then
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Final Then
                                    ' is this invoice matched ?
                                    If oInvoice.MATCH_Matched Then
                                        bPartlyMatched = True
                                    Else
                                        bFullyMatched = False
                                    End If
                                End If
                            Next oInvoice
                        Else
                            ' With split freetext, a matched non-original invoice makes the split
                            ' invoices final and the originals non-final. A full match then needs
                            ' every non-original invoice to be matched.
                            For Each oInvoice In oPayment.Invoices
                                If Not oInvoice.MATCH_Original Then
                                    If oInvoice.MATCH_Matched Then
                                        bPartlyMatched = True
                                        Exit For
                                    End If
                                End If
                            Next oInvoice
                            If bPartlyMatched Then
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_Original Then
                                        oInvoice.MATCH_Final = False
                                    Else
                                        oInvoice.MATCH_Final = True
                                        If oInvoice.MATCH_Matched Then
                                            bPartlyMatched = True
                                        Else
                                            bFullyMatched = False
                                        End If
                                    End If
                                Next oInvoice
                            End If
                        End If
                    Else
                        bFullyMatched = False
                        bPartlyMatched = False
                    End If
                    ' A full match gives Matched only while bAllAmountsOK is still True, and
                    ' ProposedMatched otherwise. A partial match gives PartlyMatched. With
                    ' neither, the payment's matching is reset and False is returned.
                    If bFullyMatched Then
                        If bAllAmountsOK Then
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                        Else
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                        End If
                        oPayment.MATCH_HowMatched = sMatchedByText
                        bMatch = True
                    ElseIf bPartlyMatched Then
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched
                        oPayment.MATCH_HowMatched = sMatchedByText
                        bMatch = True
                    Else
                        oPayment.MATCH_Reset()
                        bMatch = False
                    End If
                End If

            Else
                ' Rules that use ONLY the OLD "Faktura"-field
                ' Set all InvoiceIDs from invDescription:
                If Not Array_IsEmpty(aInvDesc) Then

                    ' This loop, the counting and the cursor peek work as in AKTIV_SAK_NY. The
                    ' differences: no number is cut from a KID, the candidate is searched as
                    ' extracted, String2 does not force AVDRAGSKID, and a full match is only
                    ' proposed.
                    lCounter = 0
                    For lCounter = 1 To UBound(aInvDesc, 2)
                        If Len(aInvDesc(iDescriptionType, lCounter)) > 0 Then
                            oPayment.MATCH_NoOfLeadingZeros = 0
                            oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, lCounter)
                            oPayment.MATCH_ExtractInvoiceNo("")
                        End If
                    Next lCounter

                    ' how many invoices are there in the payment ?
                    iInvoiceNoCounter = 0
                    If Not bFreetextSplitted Then
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Original Then
                                iInvoiceNoCounter = iInvoiceNoCounter + 1
                            End If
                        Next oInvoice
                    Else
                        For Each oInvoice In oPayment.Invoices
                            If Not oInvoice.MATCH_Original Then
                                If Not oInvoice.MATCH_Final Then
                                    iInvoiceNoCounter = iInvoiceNoCounter + 1
                                End If
                            End If
                        Next oInvoice
                    End If
                    iCounter = 0
                    iInvoiceNoOnThisRun = 0
                    For lCounter = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                        ' ReInitialize for each Invoice
                        If iCounter <> oPayment.MATCH_InvoiceIndex Then
                            iCounter2 = 0
                            bMatchOK = False
                        End If

                        If iInvoiceNoCounter = 1 Then
                            iCounter = 1
                            If lCounter = oPayment.MATCH_PossibleNumberOfInvoices Then
                                bLastInvoice = True
                            Else
                                bLastInvoice = False
                            End If
                        Else
                            iCounter = oPayment.MATCH_InvoiceIndex
                            If lCounter = oPayment.MATCH_PossibleNumberOfInvoices Then
                                bLastInvoice = True
                            Else
                                oPayment.MATCH_NextInvoice()
                                If iCounter = oPayment.MATCH_InvoiceIndex Then
                                    bLastInvoice = False
                                Else
                                    bLastInvoice = True
                                End If
                                oPayment.MATCH_PreviousInvoice()
                            End If
                        End If

                        'Check if this invoicenumber-pattern is a KID:
                        bIsInvoiceNo = False
                        ' Only the length and modulus check is done here. A passing KID is
                        ' searched whole, and nothing is cut out of it for the invoice or customer
                        ' number.
                        If oPayment.MATCH_ThisPatternIsKID = "True" Then
                            'This pattern is a KID, and not just "KID"
                            'Invoices not identified as KID using the search patterns, can have different "modulus" numbering
                            If Not Array_IsEmpty(aKIDDesc) Then
                                'Modulus test
                                For lCounter2 = 0 To UBound(aKIDDesc, 2)
                                    If Len(oPayment.MATCH_InvoiceNumber) = Val(aKIDDesc(0, lCounter2)) Then  'Length check
                                        'OK, length is ok
                                        If Val(aKIDDesc(7, lCounter2)) = 10 Then 'Modulus 10
                                            If IsModulus10(oPayment.MATCH_InvoiceNumber) Then
                                                bIsInvoiceNo = True
                                            End If
                                        ElseIf Val(aKIDDesc(7, lCounter2)) = 11 Then 'Modulus 11
                                            If IsModulus11(oPayment.MATCH_InvoiceNumber) Then
                                                bIsInvoiceNo = True
                                            End If
                                        End If
                                    End If
                                    If bIsInvoiceNo Then
                                        Exit For
                                    End If
                                Next lCounter2
                            End If
                        Else
                            'This pattern is not a KID, probably a text-string
                            bIsInvoiceNo = True
                        End If

                        If bIsInvoiceNo Then
                            'Do the search
                            sSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(Trim(oPayment.MATCH_InvoiceNumber), "'", "''"), 1, , vbTextCompare)

                            oMyERPDal.SQL = sSQL

                            If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                lHits = 0 ' Count no of hits in database. 0, 1 or many (>1)

                                ' Rows are handled as in the case branch: a Reader_Count 1 row
                                ' ends the loop after its checks, and other rows are counted, with
                                ' at most two examined.
                                Do While oMyERPDal.Reader_ReadERPRecord
                                    If oMyERPDal.Reader_Count = 1 Then
                                        sInvoiceNumber = oMyERPDal.InvoiceNo
                                        sCustomerNo = oMyERPDal.CustomerNo
                                        If oMyERPDal.String1 = "0" Then ' NO in ERP
                                            bMatchOK = True
                                            sMatchedByText = "KID"
                                            sMatchOKText = "SAKSKID"

                                            ' get Avdrag from tAutoMatchSQL
                                            sERPText1 = ""
                                            aDBInfo = GetERPDBInfo(1, 5, -1)
                                            For lCounter2 = 0 To UBound(aDBInfo, 3)
                                                If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG" Then
                                                    sERPText1 = aDBInfo(0, 0, lCounter2)
                                                End If
                                            Next lCounter2
                                            sERPText1 = Replace(sERPText1, "BB_InvoiceIdentifier", oMyERPDal.InvoiceNo, 1, , vbTextCompare)
                                            oMyERPDal2.SQL = sERPText1

                                            If oMyERPDal2.Reader_Execute(-1) Then
                                                Do While oMyERPDal2.Reader_ReadRecord
                                                    If InStr(1, sERPText1, "BBRET_Name", vbTextCompare) > 0 Then
                                                        sCustomerName = sCustomerName & oMyERPDal2.Reader_GetString("BBRET_Name", True)
                                                    End If
                                                    ' In this branch an installment hit does not set
                                                    ' bAmountOK, so the write step still looks for the
                                                    ' AKTIV_BELOPSJEKK query for such a hit.
                                                    If Math.Abs(oPayment.MON_InvoiceAmount - CDbl(oMyERPDal2.Reader_GetString("BBRET_Amount", True))) < 100 Then
                                                        bMatchOK = True
                                                        sMatchedByText = "KID - Avdrag"
                                                        sMatchOKText = "AVDRAGSKID"
                                                    End If
                                                    Exit Do
                                                Loop
                                            Else
                                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal2.ErrorMessage)
                                            End If

                                        Else
                                            ' get Avdrag from tAutoMatchSQL
                                            sERPText1 = ""
                                            aDBInfo = GetERPDBInfo(1, 5, -1)
                                            For lCounter2 = 0 To UBound(aDBInfo, 3)
                                                If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG" Then
                                                    sERPText1 = aDBInfo(0, 0, lCounter2)
                                                End If
                                                If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG2" Then
                                                    sERPText2 = aDBInfo(0, 0, lCounter2)
                                                End If
                                            Next lCounter2
                                            sERPText1 = Replace(sERPText1, "BB_InvoiceIdentifier", oMyERPDal.InvoiceNo, 1, , vbTextCompare)
                                            oMyERPDal2.SQL = sERPText1

                                            If oMyERPDal2.Reader_Execute(-1) Then
                                                If oMyERPDal2.Reader_ReadRecord Then
                                                    If InStr(1, sERPText1, "BBRET_Name", vbTextCompare) > 0 Then
                                                        sCustomerName = sCustomerName & oMyERPDal2.Reader_GetString("BBRET_Name", True)
                                                    End If
                                                    If Math.Abs(oPayment.MON_InvoiceAmount - CDbl(oMyERPDal2.Reader_GetString("BBRET_Amount", True))) < 100 Then
                                                        bMatchOK = True
                                                        sMatchedByText = "Sak/KID - Avdrag"
                                                        sMatchOKText = "AVDRAGSKID"
                                                    Else
                                                        If Len(oPayment.E_Account) = 11 And Mid(oPayment.E_Account, 5, 1) <> "9" Then
                                                            sERPText2 = Replace(sERPText2, "BB_AccountNo", Replace(oPayment.E_Account, "'", "''"), 1, , vbTextCompare)
                                                            If oMyERPDal.CustomerNo <> "" Then
                                                                sERPText2 = Replace(sERPText2, "BB_CustomerNo", oMyERPDal.CustomerNo, 1, , vbTextCompare)
                                                            End If
                                                            oMyERPDal2.SQL = sERPText2
                                                            If oMyERPDal2.Reader_Execute(-1) Then
                                                                If oMyERPDal2.Reader_HasRows Then
                                                                    bMatchOK = True
                                                                    sMatchedByText = "Sak/KID - Bankkonto"
                                                                    sMatchOKText = "SAKSKID"
                                                                End If
                                                            Else
                                                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                                            End If
                                                        End If

                                                        If Not bMatchOK Then
                                                            ' Compare name and address
                                                            If AddressControl(oPayment, oMyERPDal.Name, oMyERPDal.Address, oMyERPDal.ZIP, True, True, True, False) Then
                                                                bMatchOK = True
                                                                sMatchedByText = "Sak/KID - Adresse"
                                                                sMatchOKText = "SAKSKID"
                                                            End If
                                                        End If

                                                        If Not bMatchOK Then
                                                            bMatchOK = True
                                                            sMatchedByText = "Sak/KID"
                                                            sMatchOKText = "SAKSKID"
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal2.ErrorMessage)
                                            End If
                                        End If

                                        ' Unlike the case branch, there is no String2 override
                                        ' here, and the label stays as the checks set it.
                                        If bMatchOK Then
                                            sInvoiceID = sInvoiceNumber
                                            If InStr(1, sMySQL, "BBRET_CustomerNo", vbTextCompare) > 0 Then
                                                sCustomerNo = oMyERPDal.CustomerNo
                                            End If

                                            ' A second accepted hit on the same invoice cancels
                                            ' the match and leaves the candidate loop through Exit
                                            ' For.
                                            iCounter2 = iCounter2 + 1

                                            If iCounter2 > 1 Then
                                                ' More than one customer connected to one invoice
                                                bMatchOK = False 'This is not a valid match if several Customers
                                                Exit For
                                            End If
                                            bMatchOK = True
                                        End If
                                        Exit Do
                                    Else
                                        lHits = lHits + 1

                                        If lHits = 1 Then
                                            sInvoiceID = oMyERPDal.InvoiceNo
                                        End If
                                        If lHits = 3 Then
                                            Exit Do
                                        End If
                                        If lHits = 2 Then
                                            sERPText1 = ""
                                            aDBInfo = GetERPDBInfo(1, 5, -1)
                                            For lCounter2 = 0 To UBound(aDBInfo, 3)
                                                If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG" Then
                                                    sERPText1 = aDBInfo(0, 0, lCounter2)
                                                End If
                                                If aDBInfo(0, 2, lCounter2) = "AKTIV_TILLEGG2" Then
                                                    sERPText2 = aDBInfo(0, 0, lCounter2)
                                                End If
                                            Next lCounter2
                                            sERPText1 = Replace(sERPText1, "BB_InvoiceIdentifier", sInvoiceID, 1, , vbTextCompare)
                                            oMyERPDal2.SQL = sERPText1

                                            bPartOK = False
                                            If oMyERPDal2.Reader_Execute(-1) Then

                                                Do While oMyERPDal2.Reader_ReadRecord
                                                    If Math.Abs(oPayment.MON_InvoiceAmount - CDbl(oMyERPDal2.Reader_GetString("BBRET_Amount", True))) < 100 Then
                                                        If bPartOK Then
                                                            bPartOK = True
                                                            bMatchOK = False
                                                            sMatchedByText = ""
                                                            sMatchOKText = ""
                                                            sCustomerName = ""
                                                            Exit For
                                                        Else
                                                            bPartOK = True
                                                            bMatchOK = True
                                                            sMatchedByText = "Sak/KID - Avdrag"
                                                            sMatchOKText = "AVDRAGSKID"
                                                            sInvoiceID = sInvoiceNumber
                                                            If InStr(1, sERPText1, "BBRET_CustomerNo", vbTextCompare) > 0 Then
                                                                ' BBRET_CustomerNo
                                                                sCustomerNo = Trim(oMyERPDal2.Reader_GetString("BBRET_CustomerNo", True))
                                                            End If
                                                            If InStr(1, sERPText1, "BBRET_InvoiceNo", vbTextCompare) > 0 Then
                                                                ' BBRET_InvoiceNo
                                                                sInvoiceID = Trim(oMyERPDal2.Reader_GetString("BBRET_InvoiceNo", True))
                                                            End If
                                                            If InStr(1, sERPText1, "BBRET_Name", vbTextCompare) > 0 Then
                                                                ' BBRET_Name
                                                                sCustomerName = Trim(oMyERPDal2.Reader_GetString("BBRET_Name", True))
                                                            End If
                                                            bAmountOK = True
                                                        End If
                                                    End If
                                                Loop
                                            Else
                                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal2.ErrorMessage)
                                            End If
                                            If bMatchOK Then
                                                iCounter2 = iCounter2 + 1

                                                If iCounter2 > 1 Then
                                                    ' More than one customer connected to one invoice
                                                    bMatchOK = False 'This is not a valid match if several Customers
                                                    Exit For
                                                End If
                                                bMatchOK = True
                                            End If
                                        End If

                                    End If
                                Loop

                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                            End If

                        End If 'If bIsInvoiceNo Then


                        ' The write step works as in AKTIV_SAK_NY and applies the accepted hit
                        ' once, when the cursor is about to leave Invoices(iCounter).
                        If bLastInvoice Then
                            If bMatchOK Then
                                oPayment.Invoices(iCounter).MATCH_ID = sInvoiceID
                                oPayment.Invoices(iCounter).MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                oPayment.Invoices(iCounter).MATCH_Matched = True
                                oPayment.Invoices(iCounter).InvoiceNo = sInvoiceID
                                oPayment.Invoices(iCounter).MyField = sMatchOKText
                                If Not EmptyString(sCustomerNo) Then
                                    oPayment.Invoices(iCounter).CustomerNo = sCustomerNo
                                End If
                                If Not EmptyString(sCustomerName) Then
                                    oPayment.Invoices(iCounter).MATCH_ERPName = Left(sCustomerName, 40)
                                End If
                                bMatchOpplysninger = True
                                bMatch = True
                                If bAmountOK Then
                                    ' Amount already checked against the installment
                                Else
                                    ' Find the sum of Fakturabeløpet
                                    sERPText1 = ""
                                    For lCounter2 = 0 To UBound(aDBInfo, 3)
                                        If aDBInfo(0, 2, lCounter2) = "AKTIV_BELOPSJEKK" Then
                                            sERPText1 = aDBInfo(0, 0, lCounter2)
                                        End If
                                    Next lCounter2

                                    If sERPText1 <> "" Then
                                        sERPText1 = Replace(sERPText1, "BB_InvoiceIdentifier", sInvoiceID, 1, , vbTextCompare)
                                        oMyERPDal2.SQL = sERPText1

                                        ' A failed AKTIV_BELOPSJEKK execute is not raised in this
                                        ' branch. Whatever the outcome, the status step below
                                        ' reads neither bAmountOK nor bAllAmountsOK.
                                        If oMyERPDal2.Reader_Execute(-1) Then
                                            Do While oMyERPDal2.Reader_ReadRecord
                                                If InStr(1, sERPText1, "Belop1", vbTextCompare) > 0 Then
                                                    If Math.Abs(oPayment.MON_InvoiceAmount - Val(oMyERPDal2.Reader_GetString("Belop1", True))) < 100 Then
                                                        bAmountOK = True
                                                        Exit Do
                                                    End If
                                                End If
                                                If InStr(1, sERPText1, "Belop2", vbTextCompare) > 0 Then
                                                    If Math.Abs(oPayment.MON_InvoiceAmount - Val(oMyERPDal2.Reader_GetString("Belop2", True))) < 100 Then
                                                        bAmountOK = True
                                                        Exit Do
                                                    End If
                                                End If
                                            Loop
                                        End If
                                    Else
                                        ' No amount check configured
                                        bAmountOK = False
                                    End If
                                End If
                            End If
                        End If 'If bLastInvoice Then
                        oPayment.MATCH_NextInvoice()
                    Next lCounter
                    oPayment.MATCH_Reset()

                    bFullyMatched = True ' assume that all invoices in the payment are matched
                    bPartlyMatched = False
                    If bMatchOpplysninger Then
                        If Not bFreetextSplitted Then
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Final Then
                                    ' is this invoice matched ?
                                    If oInvoice.MATCH_Matched Then
                                        bPartlyMatched = True
                                    Else
                                        bFullyMatched = False
                                    End If
                                End If
                            Next oInvoice
                        Else
                            For Each oInvoice In oPayment.Invoices
                                If Not oInvoice.MATCH_Original Then
                                    If oInvoice.MATCH_Matched Then
                                        bPartlyMatched = True
                                        Exit For
                                    End If
                                End If
                            Next oInvoice
                            If bPartlyMatched Then
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_Original Then
                                        oInvoice.MATCH_Final = False
                                    Else
                                        oInvoice.MATCH_Final = True
                                        If oInvoice.MATCH_Matched Then
                                            bPartlyMatched = True
                                        Else
                                            bFullyMatched = False
                                        End If
                                    End If
                                Next oInvoice
                            End If
                        End If
                    Else
                        bFullyMatched = False
                        bPartlyMatched = False
                    End If
                    ' Under these rules a full match is only ever set to ProposedMatched, never to
                    ' Matched.
                    If bFullyMatched Then
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                        oPayment.MATCH_HowMatched = sMatchedByText
                        bMatch = True
                    ElseIf bPartlyMatched Then
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched
                        oPayment.MATCH_HowMatched = sMatchedByText
                        bMatch = True
                    Else
                        oPayment.MATCH_Reset()
                        bMatch = False
                    End If
                End If
            End If

        Catch ex As Exception
            ' Every exception in the rules ends here: failed connects, failed executes raised with
            ' the LRSCommon(45002) text, and failed CDbl conversions. The payment's matching is
            ' reset, False is returned, and the error text is not kept.
            oPayment.MATCH_Reset()
            bMatch = False

        End Try

        ' This runs after both normal completion and the Catch, so the module's second connection
        ' is closed and set to Nothing on every path, including rules for which this function did
        ' not open it.
        If Not oMyERPDal2 Is Nothing Then
            oMyERPDal2.Close()
            oMyERPDal2 = Nothing
        End If

        SpecialMatch_BelsaTra = bMatch

    End Function

End Module

' Matches a bank payment's invoice candidates against ERP records, then writes the outcome back
' onto the payment as new final invoices, an optional adjustment invoice and a match status.
' SpecialMatch_Galrator first fills candidate invoice numbers on the payment in one of several
' ways, chosen by pay code or rule name. It then walks those candidates with the payment's MATCH_
' cursor (MATCH_NextInvoice, MATCH_PreviousInvoice, MATCH_Reset). For each one it puts values into
' an SQL template and reads the first record through the module-level oMyERPDal.
' Galrator_AddressControl and AddressControl compare zip, address and name from the payment with
' ERP values. K90_Search fetches an id through TreatDorvatra and runs a placeholder-filled query
' on a DAL passed in by the caller.
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles

Partial Module AutoMatch

    ''' <summary>
    ''' Returns True when the payment ends as Matched, AddressMatched or PartlyMatched, or when the
    ''' GALRATOR_KIDSAK override applies. It returns False when nothing matched, when aInvDesc is
    ''' empty, or when any exception occurs. On the paths that return False through the no-match
    ''' branch or the Catch, the payment's match data is reset.
    ''' </summary>
    Private Function SpecialMatch_Galrator(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef aInvDesc(,) As String, ByRef aKIDDesc(,) As String, ByRef sMySQL As String, ByRef iDescriptionType As Short, ByRef sNameOfRule As String, ByRef bMatchOnSplittedFreetext As Boolean, ByRef lRounding As Integer, ByRef iIterations As Short, ByRef bFreetextSplitted As Boolean, ByRef bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, ByRef sDiscountAccount As String, ByRef lDiscountAccountType As Integer, ByRef sDiscountText As String, ByRef sSpecial As String, ByRef sName As String, ByRef iArrayIndex As Integer) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim bReturnValue As Boolean
        Dim sAddress As String
        Dim sZip As String
        Dim oInvoice As valdeNia.Invoice
        Dim oNewInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim sMyID As String
        Dim sMyInvoiceNo As String
        Dim lInvoiceIndex As Short
        Dim sMySQLKID As String
        Dim bClientMatched As Boolean
        Dim dDifference As Double
        Dim sMyCustomerNo As String
        Dim sMyAddress As String
        Dim lPreviousInvoiceIndex As Short
        Dim bIsLast As Boolean
        Dim dAmountOnThisInvoice As Double
        Dim bMatchFound As Boolean
        Dim sMyField As String
        Dim iCounter As Short
        Dim iMatchCounter As Short
        Dim nPostPaidAmounts As Double
        Dim bNegativeInvoice As Boolean
        Dim bInvoicesMatched As Boolean
        Dim bAllMatched As Boolean
        Dim bPartlyMatched As Boolean
        Dim bIsOCR As Boolean
        ' Every exception lands in the Catch at the end, including the one thrown when the ERP
        ' reader fails. The Catch resets the payment's match data and returns False.
        Try

            bNegativeInvoice = False
            bPartlyMatched = False
            ' With an empty description array, nothing in the payment is touched and bReturnValue
            ' keeps its default of False.
            If Not vb_Utils.Array_IsEmpty(aInvDesc) Then

                ' Check if OCR "MATCHING" (OCRpayments with no KID, but information on other fields
                If vb_Utils.IsOCR(oPayment.PayCode) Then
                    ' bIsOCR later makes the address check be skipped, so for OCR payments
                    ' bClientMatched is never set.
                    bIsOCR = True
                    ' Each existing invoice becomes a candidate that uses its own Unique_Id as the
                    ' number. The KID flag makes the query put that number into BB_UniqueID
                    ' instead of BB_InvoiceIdentifier.
                    For Each oInvoice In oPayment.Invoices
                        oPayment.MATCH_CreatePossibleInvoice()
                        oPayment.MATCH_InvoiceIndex = oInvoice.Index
                        oPayment.MATCH_InvoiceNumber = oInvoice.Unique_Id
                        oPayment.MATCH_ThisPatternIsKID = "True"
                    Next

                ElseIf vb_Utils.IsAutogiro(oPayment.PayCode) Then
                    ' Autogiro payments are marked Matched before any query runs. The overall
                    ' result further down can still overwrite this status.
                    oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                    For Each oInvoice In oPayment.Invoices
                        ' Only final invoices with a non-empty Unique_Id are marked. MATCH_ID
                        ' drops the last character of the trimmed id, so "12345" becomes "1234".
                        If oInvoice.MATCH_Final Then
                            If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                oInvoice.MATCH_Matched = True
                                oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                ' Use the customer no as part of ID, instead of the mandate string
                                oInvoice.MATCH_ID = Left(Trim$(oInvoice.Unique_Id), (Len(Trim$(oInvoice.Unique_Id)) - 1))
                            End If
                        End If
                    Next
                ElseIf UCase(sNameOfRule) = "GALRATOR_KONTO" Then
                    ' The rule name is compared in upper case here, unlike the exact comparisons
                    ' further down. A candidate pointing at invoice 1 is created only when the
                    ' payment has exactly one invoice, and no invoice number is assigned to it
                    ' here.
                    If oPayment.Invoices.Count = 1 Then
                        'CREATE a possible invoice from here!
                        oPayment.MATCH_CreatePossibleInvoice()
                        oPayment.MATCH_InvoiceIndex = 1
                    End If

                Else
                    bIsOCR = False
                    ' Pattern rows start at index 1 in the second dimension. Column
                    ' iDescriptionType selects which pattern to use, and empty patterns are
                    ' skipped.
                    For i = 1 To UBound(aInvDesc, 2)
                        If Len(aInvDesc(iDescriptionType, i)) > 0 Then
                            ' The leading-zero setting is cleared before each pattern, so one
                            ' pattern's setting does not carry over into the next extraction.
                            oPayment.MATCH_NoOfLeadingZeros = 0
                            ' New 22.09.2011
                            oPayment.MATCH_InvoiceDescription = aInvDesc((iDescriptionType), i)

                            ' Each non-empty pattern is handed to MATCH_ExtractInvoiceNo through
                            ' MATCH_InvoiceDescription.
                            oPayment.MATCH_ExtractInvoiceNo()

                        End If
                    Next i
                End If

                ' Without split freetext, iCounter counts original invoices. With split freetext,
                ' it counts invoices that are neither original nor final.
                iCounter = 0
                If Not bFreetextSplitted Then
                    For Each oInvoice In oPayment.Invoices
                        If oInvoice.MATCH_Original Then
                            iCounter = iCounter + 1
                        End If
                    Next oInvoice
                Else
                    For Each oInvoice In oPayment.Invoices
                        If Not oInvoice.MATCH_Original Then
                            If Not oInvoice.MATCH_Final Then
                                iCounter = iCounter + 1
                            End If
                        End If
                    Next oInvoice
                End If

                lInvoiceIndex = 0
                lPreviousInvoiceIndex = 0
                bClientMatched = False
                dDifference = 0
                ' The tolerance is looked up only when there are candidates. It comes from column
                ' 0 of the first adjustment row whose column 3 starts with "30221", and it stays 0
                ' when no such row exists. A non-numeric value makes CDbl throw into the Catch.
                If oPayment.MATCH_PossibleNumberOfInvoices > 0 Then
                    For i = 0 To UBound(aAdjustments, 2)
                        If Left(aAdjustments(3, i), 5) = "30221" Then
                            ' Max amount of postpaid credit may be added to amount
                            ' Used when check amount
                            nPostPaidAmounts = CDbl(aAdjustments(0, i))
                            Exit For
                        End If
                    Next i
                End If

                ' Several consecutive candidates can point at the same invoice, for example when
                ' more than one pattern hits it. Such candidates are handled as one group that
                ' shares the per-invoice variables.
                For j = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                    ' Per-invoice accumulators are cleared only when the invoice index changes. On
                    ' the first pass lInvoiceIndex is 0, which always differs from a real 1-based
                    ' index.
                    If Not lInvoiceIndex = CShort(oPayment.MATCH_InvoiceIndex) Then
                        iMatchCounter = 0
                        sMyID = ""
                        sMyInvoiceNo = ""
                        sMyCustomerNo = ""
                        sMyAddress = ""
                    End If
                    lInvoiceIndex = CShort(oPayment.MATCH_InvoiceIndex)
                    ' bIsLast marks the final candidate of an invoice group. It is found by
                    ' peeking at the next candidate and stepping back. For candidates on invoices
                    ' 1, 1, 2: pass 1 sees 1 (not last), pass 2 sees 2 (last), and pass 3 is the
                    ' end of the loop (last).
                    If j = oPayment.MATCH_PossibleNumberOfInvoices Then
                        bIsLast = True  'Means always "stopp" in loop
                    Else
                        oPayment.MATCH_NextInvoice()
                        If lInvoiceIndex = oPayment.MATCH_InvoiceIndex Then
                            bIsLast = False
                        Else
                            bIsLast = True
                        End If
                        oPayment.MATCH_PreviousInvoice()
                    End If

                    ' Every occurrence of the placeholder is replaced, matched case-insensitively.
                    ' Single quotes in the number are doubled so it stays a valid SQL string
                    ' literal.
                    If oPayment.MATCH_ThisPatternIsKID = "True" Then
                        ' Set up the SQL to use to match invoices
                        sMySQLKID = Replace(sMySQL, "BB_UniqueID", Replace(Trim$(oPayment.MATCH_InvoiceNumber), "'", "''"), 1, -1, CompareMethod.Text)
                    Else
                        sMySQLKID = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(Trim$(oPayment.MATCH_InvoiceNumber), "'", "''"), 1, -1, CompareMethod.Text)
                    End If

                    ' Legg til Amount, beløp det skal matches mot
                    sMySQLKID = Replace(sMySQLKID, "BB_Amount", Trim$(Str(oPayment.Invoices(lInvoiceIndex).MON_InvoiceAmount)), 1, -1, CompareMethod.Text)
                    ' ---- Set clientno
                    sMySQLKID = Replace(sMySQLKID, "BB_ClientNo", Replace(oPayment.VB_ClientNo, "'", "''"), 1, -1, CompareMethod.Text)
                    ' BB_AccountNo is filled only for an 11-character account whose fifth
                    ' character is not "9". In all other cases the placeholder text stays in the
                    ' SQL as it is.
                    If Len(oPayment.E_Account) = 11 Then
                        ' Only add if the account is an internal account
                        If Mid(oPayment.E_Account, 5, 1) <> "9" Then
                            sMySQLKID = Replace(sMySQLKID, "BB_AccountNo", Replace(oPayment.E_Account, "'", "''"), 1, -1, CompareMethod.Text)
                        End If
                    End If

                    ' oMyERPDal is shared module state. Its SQL is overwritten for every
                    ' candidate, and the reader is opened with the caller's iArrayIndex.
                    oMyERPDal.SQL = sMySQLKID
                    If oMyERPDal.Reader_Execute(iArrayIndex) Then

                        ' The Exit Do at the end of the body means only the first ERP record
                        ' returned for each candidate is examined.
                        Do While oMyERPDal.Reader_ReadERPRecord
                            bMatchFound = False

                            ' Take invoice amount A, tolerance P and ERP amount E. For
                            ' GALRATOR_LANENUMMER, an ERP record with E between A-P and A+P does
                            ' not count as a hit here; for other rules it does. For
                            ' GALRATOR_LANENUMMER, a record above A+P is a partial hit. For
                            ' example, A=1000, P=50 and E=1200 give 950<=1200 and 1050<1200, so
                            ' the record is flagged negative and partly matched.
                            If oPayment.Invoices(lInvoiceIndex).MON_InvoiceAmount - nPostPaidAmounts <= oMyERPDal.Amount Then
                                ' The exact, case-sensitive rule name is compared here. Records
                                ' inside the tolerance band are rejected for this rule, and only
                                ' amounts above the band count as a hit.
                                If sNameOfRule = "GALRATOR_LANENUMMER" Then
                                    If oPayment.Invoices(lInvoiceIndex).MON_InvoiceAmount + nPostPaidAmounts >= oMyERPDal.Amount Then
                                        bMatchFound = False
                                    Else
                                        ' These two flags are set for the whole payment and are
                                        ' never cleared inside the loop. Once set, they skip the
                                        ' address check for later hits, keep the payment amount on
                                        ' new invoices, suppress the difference invoice and add
                                        ' the "Delavstemt" prefix.
                                        bNegativeInvoice = True
                                        bPartlyMatched = True
                                        bMatchFound = True
                                    End If

                                Else
                                    ' new 11.02.2015
                                    If oPayment.Invoices(lInvoiceIndex).MON_InvoiceAmount + nPostPaidAmounts >= oMyERPDal.Amount Then
                                        ' For example, A=1000, P=0 and E=1000 give a hit. E=900
                                        ' fails the first test, because 1000 <= 900 is false.
                                        bMatchFound = True
                                    End If
                                End If
                            End If


                            If bMatchFound Then

                                ' Check the address against information from database
                                sAddress = oMyERPDal.Address
                                sZip = oMyERPDal.ZIP

                                If bIsOCR Then
                                Else
                                    ' bClientMatched is set when Galrator_AddressControl reports
                                    ' no address match, or for negative invoices. Further down,
                                    ' this turns a full match into AddressMatched with a "Forslag"
                                    ' text instead of Matched.
                                    If bNegativeInvoice Then
                                        bClientMatched = True
                                    Else
                                        If Galrator_AddressControl(oPayment, sAddress, sZip) Then

                                        Else

                                            bClientMatched = True

                                        End If
                                    End If

                                End If

                                ' These values are overwritten by every hit in the group. When the
                                ' group has exactly one hit, as required below, they hold that
                                ' hit's data.
                                dAmountOnThisInvoice = oMyERPDal.Amount
                                sMyID = oMyERPDal.MatchID
                                sMyInvoiceNo = oMyERPDal.InvoiceNo
                                sMyField = oMyERPDal.MyField

                                ' CustomerNo is read only when the template returns
                                ' BBRET_CustomerNo. Otherwise sMyCustomerNo keeps the value it
                                ' had, which is cleared only when the invoice index changes.
                                If InStr(1, sMySQL, "BBRET_CustomerNo", CompareMethod.Text) > 0 Then
                                    ' Both client and invoice
                                    sMyCustomerNo = oMyERPDal.CustomerNo
                                End If
                                ' ----

                                sMyAddress = ""
                                ' The resulting text looks like "NAME - ADDRESS - ZIP". Each part
                                ' is left out when it is empty or not requested.
                                If InStr(1, sMySQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                    sMyAddress = Trim(oMyERPDal.Name) & " - "
                                End If
                                If Not vb_Utils.EmptyString(sAddress) Then
                                    sMyAddress = sMyAddress & sAddress & " - "
                                End If
                                If Not vb_Utils.EmptyString(sZip) Then
                                    sMyAddress = sMyAddress & sZip
                                End If

                                ' iMatchCounter counts hits for the current invoice group. Only a
                                ' count of exactly one leads to a new invoice.
                                iMatchCounter = iMatchCounter + 1

                            Else
                                ' A record that fails the amount check clears bIsLast when no
                                ' earlier candidate for this invoice hit, so no invoice is created.
                                If iMatchCounter = 0 Then bIsLast = False
                            End If
                            Exit Do
                        Loop
                    Else
                        ' The thrown message is message 45002 followed by the DAL error. It is
                        ' caught by this function's own Catch.
                        Throw New Exception(vb_Utils.LRSCommon(45002) & oMyERPDal.ErrorMessage)
                    End If

                    ' If last pass of this invoice on this payment:
                    ' ------------------
                    ' Add the matched invoice as a new final invoice,
                    ' and keep the difference from the original.
                    If bIsLast Then
                        ' Two or more hits in one group leave the invoice as it was. dDifference
                        ' adds up payment amount minus ERP amount across all matched invoices, so
                        ' A=1000 and E=980 add 20.
                        If iMatchCounter = 1 Then
                            dDifference = dDifference + oPayment.Invoices(lInvoiceIndex).MON_InvoiceAmount - dAmountOnThisInvoice
                            oNewInvoice = New valdeNia.Invoice
                            ' The new invoice starts as a copy of the original. VB_AddWithObject
                            ' returns the stored object, and all later assignments go to that
                            ' object.
                            CopyInvoiceObject(oPayment.Invoices(lInvoiceIndex), oNewInvoice)
                            oNewInvoice = oPayment.Invoices.VB_AddWithObject(oNewInvoice)
                            ' --- New 11.08.2020
                            oPayment.Invoices(lInvoiceIndex).MATCH_Final = False
                            oNewInvoice.MATCH_Final = True
                            oNewInvoice.MATCH_Original = False
                            '---
                            oNewInvoice.MATCH_ID = sMyID
                            oNewInvoice.InvoiceNo = sMyInvoiceNo
                            oNewInvoice.MyField = sMyField
                            oNewInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                            oNewInvoice.MATCH_Matched = True
                            ' A negative or partial hit keeps the payment's own amount. Otherwise
                            ' the invoice takes the ERP amount, and any gap is left to the
                            ' difference invoice.
                            If bNegativeInvoice Then
                                oNewInvoice.MON_InvoiceAmount = oPayment.Invoices(lInvoiceIndex).MON_InvoiceAmount
                                oNewInvoice.MON_TransferredAmount = oNewInvoice.MON_InvoiceAmount
                            Else
                                oNewInvoice.MON_InvoiceAmount = dAmountOnThisInvoice
                                oNewInvoice.MON_TransferredAmount = oNewInvoice.MON_InvoiceAmount
                            End If

                            ' Changed 31.01.2017 to assign customerno for the current invoice, not first invoice
                            oNewInvoice.CustomerNo = sMyCustomerNo

                            If Not vb_Utils.EmptyString(sMyAddress) Then
                                If bPartlyMatched Then
                                    ' The "Delavstemt: " prefix marks a partial match.
                                    ' bPartlyMatched applies to the whole payment, not just to
                                    ' this invoice.
                                    oNewInvoice.MATCH_ERPName = "Delavstemt: " & sMyAddress
                                Else
                                    oNewInvoice.MATCH_ERPName = sMyAddress
                                End If
                            End If
                        End If
                    End If
                    ' The cursor is advanced on every pass to keep it in step with j. MATCH_Reset
                    ' after the loop rewinds it.
                    oPayment.MATCH_NextInvoice()
                Next j
                oPayment.MATCH_Reset()

                ' Do we have a matched invoice/payment?
                bAllMatched = True
                ' bAllMatched starts as True, so when no invoice falls under the checks below, it
                ' stays True.
                bInvoicesMatched = False

                ' Moved 07.06.2019 - check all or nothing?
                ' If several invoices, we can have one matched and one not
                If Not bFreetextSplitted Then
                    ' Without split freetext, only final invoices count. One matched final invoice
                    ' sets bInvoicesMatched, and any unmatched final invoice clears bAllMatched.
                    For Each oInvoice In oPayment.Invoices
                        If oInvoice.MATCH_Final = True Then
                            If oInvoice.MATCH_Matched = True Then
                                bInvoicesMatched = True
                            Else
                                bAllMatched = False
                            End If
                        End If
                    Next oInvoice
                Else
                    ' With split freetext, the non-original invoices are checked first. If none of
                    ' them is matched, nothing is changed and bAllMatched remains True.
                    For Each oInvoice In oPayment.Invoices
                        If oInvoice.MATCH_Original = False Then
                            If oInvoice.MATCH_Matched = True Then
                                bInvoicesMatched = True
                                Exit For
                            End If
                        End If
                    Next oInvoice
                    If bInvoicesMatched Then
                        ' Once any split invoice matched, the originals stop being final and every
                        ' non-original becomes final. Any unmatched non-original then clears
                        ' bAllMatched.
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Original = True Then
                                oInvoice.MATCH_Final = False
                            Else
                                oInvoice.MATCH_Final = True
                                If oInvoice.MATCH_Matched = True Then
                                    bInvoicesMatched = True
                                Else
                                    bAllMatched = False
                                End If
                            End If
                        Next oInvoice
                    End If

                End If

                If bInvoicesMatched Then

                    ' The difference invoice is written only for non-negative matches whose summed
                    ' difference is not zero according to IsEqualAmount. For example, invoices of
                    ' 1000 and 500 matched to ERP amounts of 980 and 500 give a difference invoice
                    ' of 20.
                    If Not bNegativeInvoice Then
                        ' 21.10.2019: no return invoices when the customer is fully matched
                        If Not vb_Utils.IsEqualAmount(dDifference, 0) Then
                            ' The first adjustment row whose column 3 starts with "30221" supplies
                            ' the account or id (column 3), the match type (column 4) and the text
                            ' template (column 5).
                            For i = 0 To UBound(aAdjustments, 2)
                                If Left(aAdjustments(3, i), 5) = "30221" Then
                                    oInvoice = oPayment.Invoices.Add
                                    oInvoice.MON_InvoiceAmount = dDifference
                                    oInvoice.MON_TransferredAmount = dDifference
                                    oInvoice.MATCH_Final = True
                                    oInvoice.MATCH_Matched = True
                                    oInvoice.MATCH_Original = False
                                    oInvoice.MATCH_ID = aAdjustments(3, i)
                                    oInvoice.StatusCode = "02"
                                    oInvoice.VB_Profile = oPayment.VB_Profile
                                    oFreeText = oInvoice.Freetexts.Add
                                    ' Set the InvoiceReference in Freetext1      13.01.2017
                                    oFreeText.Qualifier = 3
                                    ' The freetext is cut to 40 characters. It starts with the
                                    ' invoice number of the last hit, followed by the template
                                    ' after ReplaceBBText.
                                    oFreeText.Text = Left(sMyInvoiceNo & " - " & ReplaceBBText(aAdjustments(5, i), oPayment), 40)
                                    ' Column 4 selects how the difference is posted: 2 to GL, 1 to
                                    ' customer, and 3 or 4 to invoice. Any other value leaves the
                                    ' match type unset.
                                    Select Case Val(aAdjustments(4, i))
                                        Case 2
                                            oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL
                                        Case 1
                                            oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnCustomer
                                            oInvoice.CustomerNo = aAdjustments(3, i)
                                        Case 3
                                            oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                            oInvoice.Unique_Id = aAdjustments(3, i)
                                            ' The customer number is cut from the id, using start
                                            ' and length from columns 3 and 4 of the same row i in
                                            ' aKIDDesc. For example, id "30221123456" with start 6
                                            ' and length 6 gives "123456".
                                            If Val(aKIDDesc(3, i)) > 0 And Val(aKIDDesc(4, i)) Then
                                                oInvoice.CustomerNo = Mid$(aAdjustments(3, i), Val(aKIDDesc(3, i)), Val(aKIDDesc(4, i)))
                                            End If
                                        Case 4
                                            oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                    End Select
                                    Exit For
                                End If
                            Next i
                        End If
                    End If
                End If


                ' The final status is chosen in this order: all matched with the client flag gives
                ' AddressMatched ("Forslag"), all matched without it gives Matched ("Postert"),
                ' some matched gives PartlyMatched ("Delpostert"), and none resets and returns
                ' False.
                If bAllMatched Then
                    If bClientMatched Then
                        oPayment.MATCH_Matched = MatchStatus.AddressMatched
                        oPayment.MATCH_HowMatched = "Forslag: " & sName
                        bReturnValue = True
                    Else
                        oPayment.MATCH_Matched = MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Postert: " & sName
                        bReturnValue = True
                    End If
                ElseIf bInvoicesMatched Then
                    oPayment.MATCH_Matched = MatchStatus.PartlyMatched
                    oPayment.MATCH_HowMatched = "Delpostert: " & sName
                    bReturnValue = True
                Else
                    oPayment.MATCH_Reset()
                    bReturnValue = False
                End If

                ' For GALRATOR_KIDSAK, an OCR payment is forced to Matched whatever the result
                ' above, and the function returns True.
                If sNameOfRule = "GALRATOR_KIDSAK" Then
                    ' Final invoices are marked the same way as on the autogiro path, but only
                    ' when the payment is not already Matched.
                    If vb_Utils.IsOCR(oPayment.PayCode) Then
                        If Not oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Final Then
                                    If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                        ' Use the customer no as part of ID, instead of the mandate string
                                        oInvoice.MATCH_ID = Left(Trim$(oInvoice.Unique_Id), (Len(Trim$(oInvoice.Unique_Id)) - 1))
                                    End If
                                End If
                            Next
                            bReturnValue = True
                        End If
                    End If
                End If

            End If

        Catch ex As Exception

            ' A reset here discards any invoices or status written before the failure, as far as
            ' MATCH_Reset undoes them.
            oPayment.MATCH_Reset()
            bReturnValue = False

        End Try

        Return bReturnValue


    End Function
    ''' <summary>
    ''' Returns True when the zip codes are equal and the addresses agree. For postbox addresses,
    ''' both sides have "POSTBOKS" removed and are filtered by CheckForValidCharacters, then
    ''' compared exactly. For other addresses, two empty addresses agree, and otherwise the first
    ''' four characters are compared case-insensitively.
    ''' </summary>
    Private Function Galrator_AddressControl(ByRef oPayment As valdeNia.Payment, ByRef sAdr1 As String, ByRef sZip As String) As Boolean
        Dim bAddressMatch As Boolean

        bAddressMatch = True

        ' Zip codes are compared as exact strings, so a difference in spacing or format counts as
        ' a mismatch.
        If oPayment.E_Zip <> sZip Then
            bAddressMatch = False
        Else
            Dim sBankAdr As String
            Dim sKontoAdr As String
            Dim s As String
            'First check if both adresses are postbox
            If UCase$(Left$(oPayment.E_Adr1, 8)) = "POSTBOKS" Then
                sBankAdr = Replace(UCase$(oPayment.E_Adr1), "POSTBOKS", "")
                'Kill all invalid characters.
                sBankAdr = CheckForValidCharacters(sBankAdr, False, False, False, True)

                sKontoAdr = Replace(UCase$(sAdr1), "POSTBOKS", "")
                'Kill all invalid characters.
                sKontoAdr = CheckForValidCharacters(sKontoAdr, False, False, False, True)

                If sBankAdr <> sKontoAdr Then
                    bAddressMatch = False
                End If
            Else
                ' 13.02.2020 - Set bAddressMatch to True if no address for account
                s = oPayment.E_Adr1
                ' When exactly one address is empty, the four-character comparison below sets a
                ' mismatch, unless the other address is also blank once cut to four characters.
                If vb_Utils.EmptyString(s) And vb_Utils.EmptyString(sAdr1) Then
                    bAddressMatch = True
                Else
                    ' For example, "Storgata 5" and "STORVEIEN 2" both start with "STOR" and count
                    ' as the same address.
                    If Left$(UCase$(oPayment.E_Adr1), 4) <> Left$(UCase$(sAdr1), 4) Then
                        bAddressMatch = False
                    Else
                        bAddressMatch = True
                    End If
                End If

            End If

        End If

        Return bAddressMatch
    End Function

    ''' <summary>
    ''' Runs the zip, name and address checks in that order, and each check can be turned off. The
    ''' first failing check leaves through Exit Function, which returns the function's implicit
    ''' value. That value is False until the final assignment, so early exits return False.
    ''' </summary>
    Private Function AddressControl(ByRef oPayment As valdeNia.Payment, ByRef sName As String, ByRef sAddress As String, ByRef sZip As String, Optional ByRef bCheckName As Boolean = True, Optional ByRef bCheckAddress As Boolean = True, Optional ByRef bCheckZip As Boolean = True, Optional ByRef bUseLastPartOfName As Boolean = False) As Boolean
        ' Purpose : Return true if name and address is the same for match

        ' Added bUseLastPartOfName 10.11.05
        ' usually true, but this means that you also check companies with many depts (AS Asker AS)
        ' Must pass a companyes name and compare with the lastname from eksternal payments
        Dim bReturnValue As Boolean
        Dim sBankAdr As String
        Dim sKontoAdr As String
        Dim sMyName As String

        Try

            bReturnValue = True

            ' Look for zipcode
            If bCheckZip Then
                If oPayment.E_Zip <> sZip Then
                    bReturnValue = False
                    Exit Function
                End If
            End If

            ' The payer name is cut to its last word. When that word is a company-form suffix, all
            ' the words before it are used instead. For example, "NORDIC TRADING AS" becomes
            ' "NORDIC TRADING", while "NORDIC TRADING" becomes "TRADING".
            If bUseLastPartOfName Then
                If Len(Trim(oPayment.E_Name)) > 0 Then
                    ' New 10.11.05
                    ' Used to check if relevant information in the name
                    Dim sSplitName() As String
                    Dim k As Integer

                    sSplitName = Split(Trim(oPayment.E_Name), " ")
                    sBankAdr = UCase(sSplitName(UBound(sSplitName)))
                    ' Last part of name can be 'AS'
                    If sBankAdr = "AS" Or sBankAdr = "A/S" Or sBankAdr = "ANS" Or sBankAdr = "NUF" Or sBankAdr = "DA" Then

                        ' Shall we try to take away the last part?
                        sBankAdr = ""
                        For k = 0 To (UBound(sSplitName) - 1)
                            sBankAdr = sBankAdr & " " & sSplitName(k)
                        Next k
                        sBankAdr = UCase(Trim(sBankAdr))
                    End If

                    sMyName = sBankAdr
                Else
                    sMyName = ""
                End If
            Else
                sMyName = Trim(oPayment.E_Name)
            End If

            If bCheckName Then
                ' NOW, check if the 4 first characters match with sName
                If Left$(UCase$(sMyName), 4) <> Left$(UCase$(sName), 4) Then
                    bReturnValue = False
                    Exit Function
                End If
            End If

            If bCheckAddress Then
                Dim s As String
                ' added 21.02.02
                ' Have to check for POSTBOKS, as this is prefixed to address1 at this point
                If UCase$(Left$(oPayment.E_Adr1, 8)) = "POSTBOKS" Then
                    sBankAdr = Replace(UCase$(oPayment.E_Adr1), "POSTBOKS", "")
                    'Kill all invalid characters.
                    'Usualy the replace leaves leading spaces so use the trim function.
                    'IF some weird '+-chars are still in the address the next lines will kill them.
                    sBankAdr = CheckForValidCharacters(sBankAdr, False, False, False, True)

                    sKontoAdr = Replace(UCase$(sAddress), "POSTBOKS", "")
                    'Kill all invalid characters.
                    'Usualy the replace leaves leading spaces so use the trim function.
                    'IF some weird '+-chars are still in the address the next lines will kill them.
                    sKontoAdr = CheckForValidCharacters(sKontoAdr, False, False, False, True)

                    If sBankAdr <> sKontoAdr Then
                        bReturnValue = False
                    End If
                Else
                    s = oPayment.E_Adr1
                    If vb_Utils.EmptyString(s) And vb_Utils.EmptyString(sAddress) Then
                        bReturnValue = True
                    Else
                        If Left$(UCase$(oPayment.E_Adr1), 4) <> Left$(UCase$(sAddress), 4) Then
                            bReturnValue = False
                        Else
                            bReturnValue = True
                        End If
                    End If
                End If
            End If

        Catch ex As Exception

            ' Any exception, for example from an unexpected payer name, makes the check report no
            ' match.
            bReturnValue = False

        End Try

        AddressControl = bReturnValue

    End Function

    ''' <summary>
    ''' Looks up an id for sSearchString through TreatDorvatra.getSakerForPelnovik and puts it into
    ''' the BB_MyText placeholder. The amount goes into BB_Amount, and the query runs on the DAL
    ''' supplied by the caller. A failed lookup, a non-numeric id or a failed execute all surface as
    ''' one exception prefixed "K90_Search: ".
    ''' </summary>
    Public Sub K90_Search(ByVal sSearchString As String, ByVal sSQL As String, ByVal nAmount As Double, ByRef oMyLocalDal As valdeNia.DAL, ByVal sAppserverConnectionString As String, Optional ByRef iArrayIndex As Integer = -1, Optional ByVal bShowMessage As Boolean = False)
        Dim lBBID As Long
        Dim sMySQL As String

        Try

            ' The lookup result goes through ToString before CLng, so a non-numeric result throws
            ' and is rethrown below.
            lBBID = CLng(TreatDorvatra.getSakerForPelnovik(sSearchString, sAppserverConnectionString).ToString)

            ' nAmount is written with Str(), as in SpecialMatch_Galrator, so the decimal
            ' separator is always a period.
            sMySQL = Replace(Replace(sSQL, "BB_MyText", lBBID, 1, -1, CompareMethod.Text), "BB_Amount", Trim$(Str(nAmount)), 1, -1, CompareMethod.Text)

            oMyLocalDal.SQL = sMySQL
            ' Both branches make the same Reader_Execute call with iArrayIndex, so -1 and other
            ' index values behave the same here.
            If iArrayIndex = -1 Then
                If oMyLocalDal.Reader_Execute(iArrayIndex) Then
                    If oMyLocalDal.Reader_HasRows Then
                    End If
                Else
                    Throw New System.Exception("Søk mot K90 sin tabell for returverdier feilet." & vbCrLf & "Feil: " & oMyLocalDal.ErrorMessage)
                End If

            Else
                If oMyLocalDal.Reader_Execute(iArrayIndex) Then
                    If oMyLocalDal.Reader_HasRows Then

                    End If
                Else
                    Throw New System.Exception("Søk mot K90 sin tabell for returverdier feilet." & vbCrLf & "Feil: " & oMyLocalDal.ErrorMessage)
                End If
            End If

        Catch ex As Exception
            ' Only the message is kept when rethrowing. The original exception type and stack are
            ' replaced by a plain Exception.
            Throw New System.Exception("K90_Search: " & ex.Message)

        End Try


    End Sub

End Module

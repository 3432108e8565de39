' Checks and rebalances credit notes and negative amounts within a payment's invoice collection. A
' credit-note splitter works from a string table whose rows describe posted items (client number,
' first MyField segment, customer number, total, open amount, invoice sub-number). It adds
' offsetting invoices that share the MATCH_ID of the invoice they were matched to. A validator
' groups final invoices by customer and client number, flags zero postings, negative on-account
' postings and clients whose invoice-matched sum is negative, and returns its grouping table. Two
' boolean checks reject negative final amounts: one only for invoice- and customer-matched
' postings, the other for every match type.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.IO
Partial Module vb_Utils

    ''' <summary>
    ''' aArray columns used here are 0 client number, 1 first "-" segment of MyField, 2 customer
    ''' number, 4 total amount, 6 amount still open and 8 sub-number. Type 1 spreads the negative
    ''' row's total over matching negative invoices by adding positive credit-note invoices. Type 2
    ''' spends the negative row's total against matching positive invoices, reducing them and adding
    ''' negative GL-matched invoices. sCreditNote is ByRef, so a number generated in type 1 reaches
    ''' the caller.
    ''' </summary>
    Private Function OLD_NorreRixAddInvoice(ByRef oPayment As valdeNia.Payment, ByRef aArray(,) As String, ByRef iIndexInArrayForNegativeAmount As Short, ByRef iIndexInArrayForPositiveAmount As Short, ByRef iTypeOfInvoiceToAdd As Short, ByRef sCreditNote As String) As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim oCreateInvoice As valdeNia.Invoice
        Dim oKonto As valdeNia.Freetext
        Dim lResidualAmount, loriginalAmount As Double
        Dim bAmountIsSet As Boolean
        Dim iNoOfTimes As Short
        Dim i As Integer
        Dim sMyInvoiceNo As String
        Dim bFound As Boolean

        ' Types other than 1 and 2 fall through without changing anything.
        Select Case iTypeOfInvoiceToAdd
            Case 1
                ' The credit-note total is expected to be negative and is counted up toward zero
                ' as negative invoices absorb it.
                lResidualAmount = Val(aArray(4, iIndexInArrayForNegativeAmount)) ' Total of creditnote

                bAmountIsSet = False
                ' An invoice qualifies only if it is final, invoice-matched and below -0.1, and
                ' its client number, first MyField segment, customer number and sub-number all
                ' equal the negative row.
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MON_InvoiceAmount < -0.1 Then ' Negative
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice Then
                                If oInvoice.MATCH_ClientNo = aArray(0, iIndexInArrayForNegativeAmount) Then
                                    If xDelim(oInvoice.MyField, "-", 1, "", "", "") = aArray(1, iIndexInArrayForNegativeAmount) Then
                                        If oInvoice.CustomerNo = aArray(2, iIndexInArrayForNegativeAmount) Then
                                            sMyInvoiceNo = ""
                                            ' A MyField without a third "-" segment is treated as
                                            ' sub-number "001", so such invoices can still be
                                            ' compared with column 8.
                                            If EmptyString(xDelim(oInvoice.MyField, "-", 3, "", "", "")) Then
                                                ' Has to be 001
                                                sMyInvoiceNo = "001"
                                            Else
                                                sMyInvoiceNo = Trim(xDelim(oInvoice.MyField, "-", 3, "", "", ""))
                                            End If

                                            If sMyInvoiceNo = aArray(8, iIndexInArrayForNegativeAmount) Then
                                                ' We have a match;

                                                ' Decide amount to post
                                                If IsEqualAmount(oInvoice.MON_InvoiceAmount, lResidualAmount) Then
                                                    loriginalAmount = lResidualAmount
                                                Else
                                                    If oInvoice.MON_InvoiceAmount < lResidualAmount Then
                                                        loriginalAmount = lResidualAmount
                                                    Else
                                                        loriginalAmount = oInvoice.MON_InvoiceAmount
                                                    End If
                                                End If

                                                ' CREATE A CREDITNOTE
                                                If EmptyString(sCreditNote) Then
                                                    sCreditNote = "KRE" & oInvoice.InvoiceNo
                                                End If
                                                ' The new invoice carries the posted amount with its
                                                ' sign flipped (500 for -500), takes the matched
                                                ' invoice's MATCH_ID, client and customer, and gets
                                                ' "-5021" appended to MyField.
                                                oCreateInvoice = oPayment.Invoices.Add("")
                                                oCreateInvoice.MON_InvoiceAmount = loriginalAmount * -1
                                                oCreateInvoice.MON_TransferredAmount = loriginalAmount * -1
                                                oCreateInvoice.MATCH_Final = True
                                                oCreateInvoice.MATCH_Matched = True
                                                oCreateInvoice.MATCH_Original = False ' New, marks the invoice as a doubtfull candidate
                                                oCreateInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                                oCreateInvoice.MATCH_ID = oInvoice.MATCH_ID               ' Invoices belonging to each other will have the same MATCH_ID
                                                oCreateInvoice.StatusCode = "02"
                                                oCreateInvoice.MATCH_ClientNo = oInvoice.MATCH_ClientNo
                                                oCreateInvoice.CustomerNo = oInvoice.CustomerNo
                                                oCreateInvoice.InvoiceNo = sCreditNote
                                                oCreateInvoice.MyField = oInvoice.MyField & "-" & Trim(Str(5021))
                                                oCreateInvoice.VB_Profile = oPayment.VB_Profile

                                                ' Add creditnotenumber as Freetext to the invoice
                                                oKonto = oInvoice.Freetexts.Add("")
                                                oKonto.Qualifier = 3
                                                oKonto.Text = "Kreditnota brukt mot " & aArray(0, iIndexInArrayForPositiveAmount) & "/" & aArray(2, iIndexInArrayForPositiveAmount)

                                                ' Example: -500 minus -300 leaves -200 for the next
                                                ' matching invoice. A residual above -0.0001 ends
                                                ' the search.
                                                lResidualAmount = lResidualAmount - loriginalAmount

                                                If lResidualAmount > -0.0001 Then
                                                    ' Counted down all amount, exit;
                                                    bAmountIsSet = True
                                                    ' Avoid this one in the next search
                                                    aArray(6, iIndexInArrayForNegativeAmount) = "0"
                                                End If
                                            End If
                                        End If
                                    End If
                                End If 'ok match clientno
                            End If ' MATCH_MatchType
                        End If ' If oInvoice.MON_InvoiceAmount < 0
                    End If ' If oInvoice.MATCH_Final
                    If bAmountIsSet Then Exit For
                Next oInvoice

                ' Allways finished here
                bAmountIsSet = True
            Case 2
                ' loriginalAmount starts as the whole negative total. Its size is then cut to what
                ' each matched invoice and table row can take.
                lResidualAmount = Val(aArray(4, iIndexInArrayForNegativeAmount))
                loriginalAmount = lResidualAmount
                bAmountIsSet = False
                ' First pass, try to match on clientno
                iNoOfTimes = 1
                ' Pass 1 requires the invoice's client number and first MyField segment to equal
                ' the negative row. Pass 2 drops that test, so an invoice described by any table
                ' row may be used. Both passes are skipped once the total is used up.
                Do
                    For Each oInvoice In oPayment.Invoices
                        ' Only positive postings above 0.9 can absorb the credit.
                        If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount > 0.9 Then
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice Then
                                If oInvoice.MATCH_ClientNo = aArray(0, iIndexInArrayForNegativeAmount) Or iNoOfTimes = 2 Then
                                    ' First only exact, then a new try without the test on clientno
                                    If xDelim(oInvoice.MyField, "-", 1, "", "", "") = aArray(1, iIndexInArrayForNegativeAmount) Or iNoOfTimes = 2 Then
                                        ' invoiceno, also check goup of invoices (same selger, different kunde)
                                        For i = 0 To UBound(aArray, 2)
                                            If oInvoice.MATCH_ClientNo = aArray(0, i) Then
                                                If xDelim(oInvoice.MyField, "-", 1, "", "", "") = aArray(1, i) Then
                                                    ' Test customerno
                                                    If oInvoice.CustomerNo = aArray(2, i) Then
                                                        sMyInvoiceNo = ""
                                                        If EmptyString(xDelim(oInvoice.MyField, "-", 3, "", "", "")) Then
                                                            ' Has to be 001
                                                            sMyInvoiceNo = "001"
                                                        Else
                                                            sMyInvoiceNo = Trim(xDelim(oInvoice.MyField, "-", 3, "", "", ""))
                                                        End If

                                                        ' Only the first row whose keys match is considered.
                                                        ' If its open amount in column 6 is 0.1 or less, the
                                                        ' scan stops without a match.
                                                        If sMyInvoiceNo = aArray(8, i) Then
                                                            ' We have a match
                                                            If Val(aArray(6, i)) > 0.1 Then
                                                                ' Check if the invoice has any left after previous match

                                                                ' Decide amount to post
                                                                If IsEqualAmount(oInvoice.MON_InvoiceAmount, Val(aArray(6, i))) Then
                                                                    If oInvoice.MON_InvoiceAmount >= loriginalAmount * -1 Then
                                                                        ' Klarer ikke å matche hele, men får med siste runde ...
                                                                    Else
                                                                        loriginalAmount = oInvoice.MON_InvoiceAmount * -1
                                                                    End If
                                                                ElseIf oInvoice.MON_InvoiceAmount < Val(aArray(6, i)) Then
                                                                    If oInvoice.MON_InvoiceAmount >= loriginalAmount * -1 Then
                                                                        ' Klarer ikke å matche hele, men får med siste runde ...
                                                                    Else
                                                                        loriginalAmount = oInvoice.MON_InvoiceAmount * -1
                                                                    End If
                                                                Else
                                                                    If Val(aArray(6, i)) >= loriginalAmount * -1 Then
                                                                        ' Klarer ikke å matche hele, men får med siste runde ...
                                                                    Else
                                                                        loriginalAmount = Val(aArray(6, i)) * -1
                                                                    End If
                                                                End If
                                                                bFound = True
                                                                Exit For
                                                            End If
                                                            Exit For
                                                        End If
                                                    End If 'ok match on oinvoice.nummer = nummer
                                                End If 'ok match on 2nd level
                                            End If 'ok match clientno
                                        Next i

                                        If bFound Then
                                            ' We have a match finally !!!!!!!!!!!!!
                                            ' Now - handle the invoice to post
                                            ' Reduce the matched (original) amount with this amount,
                                            ' or set to 0 (deleting won't work anymore !)
                                            If IsEqualAmount(oInvoice.MON_InvoiceAmount, loriginalAmount * -1) Then
                                                oInvoice.MON_InvoiceAmount = 0
                                                oInvoice.MON_TransferredAmount = 0
                                            Else
                                                oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount + loriginalAmount
                                                oInvoice.MON_TransferredAmount = oInvoice.MON_TransferredAmount + loriginalAmount
                                            End If

                                            ' CREATE AN INVOICE
                                            oCreateInvoice = oPayment.Invoices.Add("")
                                            oCreateInvoice.MON_InvoiceAmount = loriginalAmount
                                            oCreateInvoice.MON_TransferredAmount = loriginalAmount
                                            oCreateInvoice.MATCH_Final = True
                                            oCreateInvoice.MATCH_Matched = True
                                            oCreateInvoice.MATCH_Original = True
                                            oCreateInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL
                                            oCreateInvoice.MATCH_ID = oInvoice.MATCH_ID ' Invoices belonging to each other will have the same MATCH_ID
                                            oCreateInvoice.StatusCode = "02"
                                            oCreateInvoice.MATCH_ClientNo = oInvoice.MATCH_ClientNo
                                            oCreateInvoice.CustomerNo = oInvoice.CustomerNo
                                            oCreateInvoice.InvoiceNo = sCreditNote 'Utlikningsnummer
                                            oCreateInvoice.MyField = oInvoice.MyField & "-" & Trim(Str(5020))
                                            oCreateInvoice.VB_Profile = oPayment.VB_Profile

                                            ' Add creditnotenumber as Freetext to the invoice
                                            oKonto = oInvoice.Freetexts.Add("")
                                            oKonto.Qualifier = 3
                                            oKonto.Text = "Kreditnota brukt " & aArray(0, iIndexInArrayForNegativeAmount) & "/" & aArray(2, iIndexInArrayForNegativeAmount)

                                            '----- This is the amount to reduce in account transaction
                                            aArray(6, i) = Trim(Str(Val(aArray(6, i)) + loriginalAmount))
                                            '----- Reduce the lResidualAmount
                                            lResidualAmount = lResidualAmount - loriginalAmount

                                            ' Prepare for next run
                                            loriginalAmount = lResidualAmount
                                            bFound = False
                                            ' A residual above -0.1 ends both loops. Otherwise the
                                            ' scan goes on to later invoices for the remainder.
                                            If loriginalAmount > -0.1 Then
                                                bAmountIsSet = True
                                            Else
                                                'Do nothing, get another payment to reduce on this invoice
                                            End If
                                        End If
                                    End If
                                End If 'ok match clientno
                            End If ' MATCH_MatchType
                        End If
                        If bAmountIsSet Then Exit For
                    Next oInvoice
                    If bAmountIsSet Then Exit Do
                    iNoOfTimes = iNoOfTimes + 1
                Loop While iNoOfTimes <= 2
        End Select
    End Function

    ''' <summary>
    ''' Walks the final invoices once, building a table with one row per customer and client pair,
    ''' then checks the sums per client and the GL postings. Columns are 0 customer, 1 sum of non-GL
    ''' amounts, 2 sum of invoice-matched amounts, 3 "1" when a negative on-account posting was
    ''' seen, 5 client number and 6 "True" once summed per client. Messages accumulate in
    ''' sErrorMessage, and iErrorType keeps the last kind found (4 zero amount, 1 negative
    ''' on-account, 5 negative client sum).
    ''' </summary>
    Public Function ValidateCreditnotes(ByVal oPayment As valdeNia.Payment, ByRef sErrorMessage As String, ByVal bCalledFromAutoMatch As Boolean, ByVal bCalledFromManualMatch As Boolean, ByVal bCalledFromExport As Boolean, Optional ByRef bErrorExists As Boolean = False, Optional ByRef iErrorType As Integer = 0) As String(,)
        ' Look fo creditnotes without permission to be allowed to post on accountno/contractno
        ' 1 - Check that creditnotes posted are posted within groups of creditor
        '     OK and not spread over different creditors
        ' 2 - Check that automatically added creditnotes are posted
        '     (don't allow delete on automatically added creditnotes)
        ' 3 - Check that the postings on one creditor does not have a negative sum

        Dim oInvoice As valdeNia.Invoice
        Dim aDebitorsupdate(,) As String
        Dim iDebitorsUpdateCounter, x As Integer
        Dim bNewDebitor As Boolean
        Dim dTotalCreditnotes, dTotalPsts As Double
        Dim bFirstPass As Boolean
        Dim sLastCreditor As String
        Dim bAdded As Boolean
        Dim dAmount As Double
        On Error GoTo myCatch
        ' The counter starts at -1 while the array already has row 0, so the first new pair fills
        ' row 0 instead of adding a row.
        iDebitorsUpdateCounter = -1
        ReDim aDebitorsupdate(6, 0)
        bErrorExists = False
        sErrorMessage = Nothing

        dTotalPsts = 0
        bFirstPass = False

        If bCalledFromManualMatch Then
            bFirstPass = True
        End If

        ' Invoices that are not final are skipped entirely, so they neither count toward sums nor
        ' raise errors.
        For Each oInvoice In oPayment.Invoices
            If oInvoice.MATCH_Final Then
                ' Only manual matching reports zero amounts, as error type 4. In every mode, zero
                ' amounts are left out of the table.
                If bCalledFromManualMatch Then
                    If oInvoice.MON_InvoiceAmount = 0 Then
                        sErrorMessage = sErrorMessage & "Kan ikke postere nullbeløp - Kunde: " & oInvoice.CustomerNo
                        If Not EmptyString(oInvoice.InvoiceNo) Then
                            sErrorMessage = sErrorMessage & "  Faktura: " & oInvoice.InvoiceNo & vbCrLf
                        Else
                            sErrorMessage = sErrorMessage & vbCrLf
                        End If
                        bErrorExists = True
                        iErrorType = 4 ' Cant post 0 amounts
                    End If
                End If
                If Not oInvoice.MON_InvoiceAmount = 0 Then
                    bNewDebitor = True
                    ' Rows are keyed on both customer number and client number, so the same
                    ' customer under two clients gets two rows.
                    For x = 0 To UBound(aDebitorsupdate, 2)
                        If oInvoice.CustomerNo = aDebitorsupdate(0, x) Then
                            If oInvoice.MATCH_ClientNo = aDebitorsupdate(5, x) Then
                                bNewDebitor = False
                                Exit For
                            End If
                        End If
                    Next x
                    If bNewDebitor Then
                        iDebitorsUpdateCounter = iDebitorsUpdateCounter + 1
                        ' x is set to the new row so that the on-account check below writes to the
                        ' right row, whichever branch ran.
                        x = iDebitorsUpdateCounter
                        ReDim Preserve aDebitorsupdate(6, iDebitorsUpdateCounter)
                        aDebitorsupdate(0, iDebitorsUpdateCounter) = oInvoice.CustomerNo
                        ' GL-matched amounts go only into dTotalPsts. Other types add to column 1,
                        ' and invoice-matched ones also add to column 2.
                        If oInvoice.MATCH_MatchType <> valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                            aDebitorsupdate(1, iDebitorsUpdateCounter) = Str(oInvoice.MON_InvoiceAmount)
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice Then
                                aDebitorsupdate(2, iDebitorsUpdateCounter) = Str(oInvoice.MON_InvoiceAmount)
                            Else
                                aDebitorsupdate(2, iDebitorsUpdateCounter) = "0"
                            End If
                        Else
                            dTotalPsts = dTotalPsts + oInvoice.MON_InvoiceAmount
                            aDebitorsupdate(1, iDebitorsUpdateCounter) = "0"
                            aDebitorsupdate(2, iDebitorsUpdateCounter) = "0"
                        End If
                        aDebitorsupdate(5, iDebitorsUpdateCounter) = oInvoice.MATCH_ClientNo
                    Else
                        If oInvoice.MATCH_MatchType <> valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                            aDebitorsupdate(1, x) = Str(oInvoice.MON_InvoiceAmount + Val(aDebitorsupdate(1, x)))
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice Then
                                aDebitorsupdate(2, x) = Str(oInvoice.MON_InvoiceAmount + Val(aDebitorsupdate(2, x)))
                            End If
                        Else
                            dTotalPsts = dTotalPsts + oInvoice.MON_InvoiceAmount
                        End If
                    End If

                    ' A matched posting that is customer-matched (on-account) and below zero is
                    ' error type 1 and is flagged in column 3. The amount is shown divided by 100,
                    ' so -12550 reads as -125.50 with the culture's separators.
                    If oInvoice.MATCH_Matched Then
                        If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnCustomer Then
                            If oInvoice.MON_InvoiceAmount < 0 Then
                                If bFirstPass Then
                                    sErrorMessage = sErrorMessage & "Negativ A-konto - Kunde: " & aDebitorsupdate(0, x) & "   Beløp: " & Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf
                                    bErrorExists = True
                                    iErrorType = 1 ' Negative A-konto
                                    aDebitorsupdate(3, x) = "1"
                                Else
                                    sErrorMessage = sErrorMessage & "Negativ A-konto - Kunde: " & aDebitorsupdate(0, x) & "   Beløp: " & Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf
                                    bErrorExists = True
                                    iErrorType = 1 ' Negative A-konto
                                    aDebitorsupdate(3, x) = "1"
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next oInvoice

        dTotalCreditnotes = 0

        If dTotalCreditnotes < -0.01 Then
            sErrorMessage = sErrorMessage & vbCrLf & "Summen av posterte kreditposter er større enn summen av posterte fakturaer."
            iErrorType = 2
            bErrorExists = True
        End If

        ' Each pass takes the client number of the first row not yet marked "True", sums column 2
        ' over all unmarked rows of that client and marks them. A pass that finds no unmarked row
        ' ends the loop. Example: rows A -300, B 200 and A 100 give A -200 (error type 5), then B
        ' 200, then an empty pass.
        Do Until bAdded

            dAmount = 0
            bNewDebitor = False
            bAdded = True
            For x = 0 To UBound(aDebitorsupdate, 2)
                If aDebitorsupdate(6, x) <> "True" Then
                    bAdded = False
                    If Not bNewDebitor Then
                        sLastCreditor = aDebitorsupdate(5, x)
                        bNewDebitor = True
                    End If
                    If aDebitorsupdate(5, x) = sLastCreditor Then
                        dAmount = dAmount + Val(aDebitorsupdate(2, x))
                        aDebitorsupdate(6, x) = "True"
                    End If
                End If
            Next x
            If dAmount < -0.01 Then
                sErrorMessage = sErrorMessage & vbCrLf & "Summen av posteringer på kreditor " & sLastCreditor & " er negativ." & vbCrLf & "Innbetalingen må omposteres"
                iErrorType = 5 ' Creditor as sum negative amounts for the creditor
                bErrorExists = True
            End If
        Loop

        ' TreatGardavexGLPostings is called with False. A False result adds only a message and
        ' sets neither bErrorExists nor iErrorType.
        If Not TreatGardavexGLPostings(oPayment, False) Then
            sErrorMessage = sErrorMessage & vbCrLf & "Det finnes ingen fakturaer å føre hovedbokspostene mot." & vbCrLf & "Innbetalingen må omposteres"
        End If

        ' The caller's mode decides the reaction. Manual matching prefixes a resource text.
        ' Automatic matching instead sets the payment's match status to manual. Export prefixes
        ' the payer's name and amount. Manual takes precedence if several flags are set.
        If Not EmptyString(sErrorMessage) Then
            If bCalledFromManualMatch Then
                sErrorMessage = LRS(35048) & vbCrLf & vbCrLf & sErrorMessage
            Else
                If bCalledFromAutoMatch Then
                    oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Manual
                Else
                    If bCalledFromExport Then
                        sErrorMessage = "Det ble funnet ugyldige posteringer:" & vbCrLf & vbCrLf & "Betalers navn: " & oPayment.E_Name & vbCrLf & "Beløp: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", ",") & vbCrLf & sErrorMessage
                    End If
                End If
            End If
        End If

        Return aDebitorsupdate

' Under manual matching, the error is raised again to the caller. Otherwise the text replaces any
' collected messages, and the function ends without assigning a result, so the caller gets
' Nothing.
myCatch:
        If bCalledFromManualMatch Then
            Err.Raise(Err.Number, "ValidateCreditnotes", Err.Description)
        Else
            sErrorMessage = LRS(35006) & vbNewLine & Err.Description
        End If

    End Function

    ''' <summary>
    ''' Returns False when any final posting below -0.1 is matched on invoice or on customer.
    ''' Negative amounts with other match types pass. An error shows a message box and returns
    ''' False.
    ''' </summary>
    Public Function Galrator_CheckNegativeAmounts(ByRef oPayment As valdeNia.Payment) As Boolean
        ' Check that no negative amounts are carried forth
        ' those will create doubtfull postings, so not allowed


        Dim oInvoice As valdeNia.Invoice
        On Error GoTo ERR_Galrator_CheckNegativeAmounts
        Galrator_CheckNegativeAmounts = True
        For Each oInvoice In oPayment.Invoices
            If oInvoice.MATCH_Final Then
                If oInvoice.MON_InvoiceAmount < -0.1 Then
                    If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnCustomer Then
                        ' Other than manual are OK, even negative amounts;
                        Galrator_CheckNegativeAmounts = False
                        Exit For
                    End If
                End If
            End If
        Next oInvoice
        Exit Function
ERR_Galrator_CheckNegativeAmounts:
        MsgBox(LRS(35006) & vbNewLine & Err.Description)
        Galrator_CheckNegativeAmounts = False

    End Function

    ''' <summary>
    ''' Stricter than Galrator_CheckNegativeAmounts: any final posting below -0.1 makes it False,
    ''' whatever its match type. An error shows a message box and returns False.
    ''' </summary>
    Public Function Matched_CheckNegativeAmounts(ByRef oPayment As valdeNia.Payment) As Boolean
        ' Check that no negative amounts are carried forth


        Dim oInvoice As valdeNia.Invoice
        On Error GoTo ERR_Matched_CheckNegativeAmounts
        Matched_CheckNegativeAmounts = True
        For Each oInvoice In oPayment.Invoices
            If oInvoice.MATCH_Final Then
                If oInvoice.MON_InvoiceAmount < -0.1 Then
                    Matched_CheckNegativeAmounts = False
                    Exit For
                End If
            End If
        Next oInvoice
        Exit Function
ERR_Matched_CheckNegativeAmounts:
        MsgBox(LRS(35006) & vbNewLine & Err.Description)
        Matched_CheckNegativeAmounts = False

    End Function

End Module

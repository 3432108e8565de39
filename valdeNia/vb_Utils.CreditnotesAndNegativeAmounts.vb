' Credit notes and negative amounts on a matched payment are checked and spread out here, all
' working on a Payment's Invoices collection, where MATCH_Final marks lines that will be posted.
' ValidateCreditnotes groups final lines by customer and client into a string table and sums them.
' It appends Norwegian error text for zero postings, negative on-account postings and clients
' whose invoice-matched lines sum below zero, and returns the table to the caller.
' OLD_NorreRixAddInvoice takes a table with columns 0 to 8, keyed by one negative row and one
' positive row, and adds offsetting invoice lines to move a credit amount onto matching invoices.
' The two CheckNegativeAmounts functions are quick yes/no tests over the same final lines, and
' Option Compare Text makes every string equality below case-insensitive, including the customer
' and client number matches.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices

Partial Module vb_Utils


#Region "Special Norway"

    ''' <summary>
    ''' Moves a credit amount between invoice lines by adding new lines to oPayment.Invoices. aArray
    ''' is indexed (column, row), and columns 0, 1, 2 and 8 are compared with the client number, the
    ''' first dash segment of MyField, the customer number and the invoice suffix. Type 1 offsets
    ''' negative final lines of the negative row. Type 2 spreads the negative row's column 4 amount
    ''' onto positive lines and lowers their column 6 remainder. sCreditNote is ByRef, so a number
    ''' built here reaches the caller.
    ''' </summary>
    Private Function OLD_NorreRixAddInvoice(ByRef oPayment As Payment, ByRef aArray(,) As String, ByRef iIndexInArrayForNegativeAmount As Short, ByRef iIndexInArrayForPositiveAmount As Short, ByRef iTypeOfInvoiceToAdd As Short, ByRef sCreditNote As String) As Boolean
        Dim oInvoice As Invoice
        Dim oNewInvoice As Invoice
        Dim oFreetext As Freetext
        Dim nAmountToUse As Double
        Dim nAmountLeft As Double
        Dim lLenString As Integer
        Dim bAllInvoicesHandled As Boolean
        Dim i As Integer
        Dim iFirstPass As Short
        Dim sInvoiceNo As String
        Dim bMatchFound As Boolean

        Select Case iTypeOfInvoiceToAdd

            Case 1
                ' Column 4 of the negative row holds the credit still to place; it is expected to
                ' be negative, since it is reduced by each negative line used below and the loop
                ' stops once it climbs above -0.0001.
                nAmountLeft = Val(aArray(4, iIndexInArrayForNegativeAmount))
                bAllInvoicesHandled = False

                For Each oInvoice In oPayment.Invoices
                    ' A line must be below -0.1 to count, so tiny negative residues are skipped.
                    If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount < -0.1 Then
                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                            If oInvoice.MATCH_ClientNo = aArray(0, iIndexInArrayForNegativeAmount) Then
                                ' MyField is split on dashes: segment 1 must equal column 1, and
                                ' segment 3, the invoice suffix, must equal column 8, with an
                                ' empty suffix read as 001.
                                If xDelim(oInvoice.MyField, "-", 1) = aArray(1, iIndexInArrayForNegativeAmount) Then
                                    If oInvoice.CustomerNo = aArray(2, iIndexInArrayForNegativeAmount) Then
                                        sInvoiceNo = ""
                                        If EmptyString((xDelim(oInvoice.MyField, "-", 3))) Then
                                            sInvoiceNo = "001"
                                        Else
                                            sInvoiceNo = Trim$(xDelim(oInvoice.MyField, "-", 3))
                                        End If
                                        If sInvoiceNo = aArray(8, iIndexInArrayForNegativeAmount) Then

                                            ' Both values are negative, so the one with the
                                            ' smaller magnitude is used. With -500 left and a line
                                            ' of -300, the line's -300 is used and -200 remains; a
                                            ' later line of -400 then takes only -200.
                                            If IsEqualAmount(oInvoice.MON_InvoiceAmount, nAmountLeft) Then
                                                nAmountToUse = nAmountLeft
                                            ElseIf oInvoice.MON_InvoiceAmount < nAmountLeft Then
                                                nAmountToUse = nAmountLeft
                                            Else
                                                nAmountToUse = oInvoice.MON_InvoiceAmount
                                            End If
                                            ' The first line used names the credit note KRE plus
                                            ' its invoice number; later lines and later calls
                                            ' reuse that name because sCreditNote is ByRef.
                                            If EmptyString(sCreditNote) Then
                                                sCreditNote = "KRE" & oInvoice.InvoiceNo
                                            End If
                                            ' The new line carries the opposite sign of
                                            ' nAmountToUse, so a -300 credit produces a +300 line.
                                            ' It is final and matched on invoice under the same
                                            ' MATCH_ID, client and customer, with 5021 appended to
                                            ' MyField.
                                            oNewInvoice = oPayment.Invoices.Add()
                                            oNewInvoice.MON_InvoiceAmount = nAmountToUse * -1
                                            oNewInvoice.MON_TransferredAmount = nAmountToUse * -1
                                            oNewInvoice.MATCH_Final = True
                                            oNewInvoice.MATCH_Matched = True
                                            oNewInvoice.MATCH_Original = False
                                            oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice
                                            oNewInvoice.MATCH_ID = oInvoice.MATCH_ID
                                            oNewInvoice.StatusCode = "02"
                                            oNewInvoice.MATCH_ClientNo = oInvoice.MATCH_ClientNo
                                            oNewInvoice.CustomerNo = oInvoice.CustomerNo
                                            oNewInvoice.InvoiceNo = sCreditNote
                                            oNewInvoice.MyField = oInvoice.MyField & "-" & Trim$(Str(CShort(5021)))
                                            oNewInvoice.VB_Profile = oPayment.VB_Profile
                                            ' The note goes on the original credit line, not on
                                            ' the new one, and names the client and customer of
                                            ' the positive row.
                                            oFreetext = oInvoice.Freetexts.Add()
                                            oFreetext.Qualifier = 3
                                            oFreetext.Text = "Kreditnota brukt mot " & aArray(0, iIndexInArrayForPositiveAmount) & "/" & aArray(2, iIndexInArrayForPositiveAmount)

                                            'Update the amount
                                            nAmountLeft = nAmountLeft - nAmountToUse

                                            ' Once the credit is used up the loop ends, and column
                                            ' 6 of the negative row is set to 0 so the row reads
                                            ' as spent.
                                            If nAmountLeft > -0.0001 Then
                                                bAllInvoicesHandled = True
                                                aArray(6, iIndexInArrayForNegativeAmount) = "0"
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If bAllInvoicesHandled Then
                        Exit For
                    End If
                Next
                bAllInvoicesHandled = True
            Case 2
                ' nAmountToUse starts as the whole negative credit and is narrowed per invoice,
                ' while nAmountLeft tracks what is still unplaced.
                nAmountLeft = Val(aArray(4, iIndexInArrayForNegativeAmount))
                nAmountToUse = nAmountLeft
                bAllInvoicesHandled = False
                ' Pass 1 requires the invoice's client and MyField segment 1 to equal those of the
                ' negative row; pass 2 drops both tests, so credit left over can land on any
                ' invoice that matches some row of the table.
                iFirstPass = 1

                Do

                    For Each oInvoice In oPayment.Invoices
                        ' Only final positive lines above 0.9 can absorb credit.
                        If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount > 0.9 Then
                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                If oInvoice.MATCH_ClientNo = aArray(0, iIndexInArrayForNegativeAmount) Or iFirstPass = 2 Then
                                    If xDelim(oInvoice.MyField, "-", 1) = aArray(1, iIndexInArrayForNegativeAmount) Or iFirstPass = 2 Then

                                        ' Finds the table row for this invoice by client, segment
                                        ' 1, customer and suffix. After Exit For, i still points
                                        ' at that row and is used below to lower its column 6
                                        ' remainder. A matching row with no remainder above 0.1
                                        ' ends the search without a match.
                                        For i = 0 To UBound(aArray, 2) Step 1
                                            If oInvoice.MATCH_ClientNo = aArray(0, i) Then
                                                If xDelim(oInvoice.MyField, "-", 1) = aArray(1, i) Then
                                                    If oInvoice.CustomerNo = aArray(2, i) Then
                                                        sInvoiceNo = ""
                                                        If EmptyString((xDelim(oInvoice.MyField, "-", 3))) Then
                                                            sInvoiceNo = "001"
                                                        Else
                                                            sInvoiceNo = Trim$(xDelim(oInvoice.MyField, "-", 3))
                                                        End If
                                                        If sInvoiceNo = aArray(8, i) Then
                                                            If Val(aArray(6, i)) > 0.1 Then

                                                                ' nAmountToUse is negative, and each branch narrows
                                                                ' its magnitude to the smallest of itself, the
                                                                ' invoice amount and the row's remainder. With -500
                                                                ' to place, an invoice of 300 and a remainder of
                                                                ' 300, the first branch sets it to -300.
                                                                If IsEqualAmount(oInvoice.MON_InvoiceAmount, Val(aArray(6, i))) Then
                                                                    If oInvoice.MON_InvoiceAmount >= nAmountToUse * -1 Then
                                                                    Else
                                                                        nAmountToUse = oInvoice.MON_InvoiceAmount * -1
                                                                    End If
                                                                ElseIf oInvoice.MON_InvoiceAmount < Val(aArray(6, i)) Then
                                                                    If oInvoice.MON_InvoiceAmount >= nAmountToUse * -1 Then
                                                                    Else
                                                                        nAmountToUse = oInvoice.MON_InvoiceAmount * -1
                                                                    End If
                                                                Else
                                                                    If Val(aArray(6, i)) >= nAmountToUse * -1 Then
                                                                    Else
                                                                        nAmountToUse = Val(aArray(6, i)) * -1
                                                                    End If
                                                                End If
                                                                bMatchFound = True
                                                                Exit For
                                                            End If
                                                            Exit For
                                                        End If

                                                    End If
                                                End If
                                            End If

                                        Next i

                                        If bMatchFound Then

                                            ' Adding the negative nAmountToUse lowers the invoice;
                                            ' an invoice equal to the credit is set to exactly 0
                                            ' instead of being left with a rounding residue.
                                            If IsEqualAmount(oInvoice.MON_InvoiceAmount, nAmountToUse * -1) Then
                                                oInvoice.MON_InvoiceAmount = 0
                                                oInvoice.MON_TransferredAmount = 0
                                            Else
                                                oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount + nAmountToUse
                                                oInvoice.MON_TransferredAmount = oInvoice.MON_TransferredAmount + nAmountToUse
                                            End If

                                            ' The credit is booked as a new final line matched on
                                            ' GL, carrying the negative amount, marked
                                            ' MATCH_Original, with 5020 appended to MyField and
                                            ' the credit note number as invoice number.
                                            oNewInvoice = oPayment.Invoices.Add()
                                            oNewInvoice.MON_InvoiceAmount = nAmountToUse
                                            oNewInvoice.MON_TransferredAmount = nAmountToUse
                                            oNewInvoice.MATCH_Final = True
                                            oNewInvoice.MATCH_Matched = True
                                            oNewInvoice.MATCH_Original = True
                                            oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                                            oNewInvoice.MATCH_ID = oInvoice.MATCH_ID
                                            oNewInvoice.StatusCode = "02"
                                            oNewInvoice.MATCH_ClientNo = oInvoice.MATCH_ClientNo
                                            oNewInvoice.CustomerNo = oInvoice.CustomerNo
                                            oNewInvoice.InvoiceNo = sCreditNote
                                            oNewInvoice.MyField = oInvoice.MyField & "-" & Trim$(Str(CShort(5020)))
                                            oNewInvoice.VB_Profile = oPayment.VB_Profile
                                            oFreetext = oInvoice.Freetexts.Add()
                                            oFreetext.Qualifier = 3
                                            oFreetext.Text = "Kreditnota brukt " & aArray(0, iIndexInArrayForNegativeAmount) & "/" & aArray(2, iIndexInArrayForNegativeAmount)

                                            'Update the amount
                                            aArray(6, i) = Trim$(Str(Val(aArray(6, i)) + nAmountToUse))

                                            ' With -500 to place and -300 used, -200 remains and
                                            ' becomes the next cap; the loops stop once it is
                                            ' above -0.1.
                                            nAmountLeft = nAmountLeft - nAmountToUse
                                            nAmountToUse = nAmountLeft
                                            bMatchFound = False
                                            If nAmountToUse > -0.1 Then
                                                bAllInvoicesHandled = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If bAllInvoicesHandled Then
                            Exit For
                        End If
                    Next

                    If bAllInvoicesHandled Then
                        Exit Do
                    End If

                    ' The Do loop runs at most twice; a credit not fully placed after pass 2 stays
                    ' as it is.
                    iFirstPass = iFirstPass + 1

                Loop While iFirstPass <= 2

        End Select

    End Function

    ''' <summary>
    ''' Builds a (column, row) table with one row per distinct customer and client pair among final
    ''' non-zero lines. It collects error text in sErrorMessage and flags in bErrorExists and
    ''' iErrorType, then returns the table. The three caller flags choose how the messages are
    ''' framed and whether the payment is set to proposed matched. Later checks overwrite
    ''' iErrorType, so it holds the last error type found.
    ''' </summary>
    Public Function ValidateCreditnotes(oPayment As Payment, ByRef sErrorMessage As String, bCalledFromAutoMatch As Boolean, bCalledFromManualMatch As Boolean, bCalledFromExport As Boolean, Optional ByRef bErrorExists As Boolean = False, Optional ByRef iErrorType As Integer = 0) As String(,)
        Dim oInvoice As Invoice
        Dim i As Integer
        Dim Arr2D(,) As String
        Dim Arr2DCreditNoteLines As Integer
        Dim bAnyCreditNotes As Boolean
        Dim bAddToArray As Boolean
        Dim nCreditAmount As Double
        Dim nTotGLAmount As Double = 0
        Dim nTotalAvailable As Double
        Dim nAmountAvailable As Double
        Dim bAllCreditHandled As Boolean
        Dim sVendorNo As String
        Dim bCreditNoteFound As Boolean
        Dim nTotalAmount As Double
        Dim bMessageInSocket As Boolean
        Dim i2 As Integer

        ' Used to check creditnotes, whether they're distributed or if dist. is possible (vendor is known)
        ' Adds error message if error
        On Error GoTo Err_Renamed

        ' The ReDim below creates row 0 empty. Starting the counter at -1 makes the first new pair
        ' fill row 0 through ReDim Preserve (6, 0) instead of leaving a blank row.
        Arr2DCreditNoteLines = -1

        ReDim Arr2D(6, 0)

        sErrorMessage = vbNullString
        bErrorExists = False

        ' Used to maintain the array
        '  0 = Customer
        '  1 = Credit Available
        '  2 = Accumulated creditnote used
        '  3 = Negative on-account posting found
        '  5 = Client
        '  6 = Handled


        bAnyCreditNotes = False

        ' Only a manual-match caller gets errors re-raised from the handler below; other callers
        ' get the text in sErrorMessage.
        If bCalledFromManualMatch Then
            bMessageInSocket = True
        End If

        For Each oInvoice In oPayment.Invoices
            ' Zero final lines are reported only for manual matching; the table below ignores zero
            ' amounts for every caller.
            If bCalledFromManualMatch Then
                If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount = 0 Then
                    sErrorMessage = sErrorMessage & "Kan ikke postere nullbeløp - Kunde: " & oInvoice.CustomerNo
                    If EmptyString(oInvoice.InvoiceNo) = False Then
                        sErrorMessage = sErrorMessage & "  Faktura: " & oInvoice.InvoiceNo & vbCrLf
                    Else
                        sErrorMessage = sErrorMessage & vbCrLf
                    End If
                    bErrorExists = True
                    iErrorType = 4
                End If
            End If

            If oInvoice.MATCH_Final And Not oInvoice.MON_InvoiceAmount = 0 Then

                bAddToArray = True
                ' On a match, i keeps the existing row's index after Exit For; for a new pair it
                ' is set to the new row. Either way, Arr2D(..., i) below addresses the current
                ' line's row.
                For i = 0 To UBound(Arr2D, 2) Step 1
                    If oInvoice.CustomerNo = Arr2D(0, i) Then
                        If oInvoice.MATCH_ClientNo = Arr2D(5, i) Then
                            bAddToArray = False
                            Exit For
                        End If
                    End If
                Next

                If bAddToArray Then
                    Arr2DCreditNoteLines = Arr2DCreditNoteLines + 1
                    ReDim Preserve Arr2D(6, Arr2DCreditNoteLines)
                    i = Arr2DCreditNoteLines

                    Arr2D(0, Arr2DCreditNoteLines) = oInvoice.CustomerNo
                    ' Column 1 sums every non-GL line and column 2 only the lines matched on
                    ' invoice. GL-matched lines go to nTotGLAmount and leave both columns
                    ' unchanged. Amounts are stored with Str and read back with Val, which both
                    ' use a dot decimal, so the sums survive the round trip.
                    If Not oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                        Arr2D(1, Arr2DCreditNoteLines) = Str(oInvoice.MON_InvoiceAmount)
                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                            Arr2D(2, Arr2DCreditNoteLines) = Str(oInvoice.MON_InvoiceAmount)
                        Else
                            Arr2D(2, Arr2DCreditNoteLines) = "0"
                        End If
                    Else
                        nTotGLAmount = nTotGLAmount + oInvoice.MON_InvoiceAmount
                        Arr2D(1, Arr2DCreditNoteLines) = "0"
                        Arr2D(2, Arr2DCreditNoteLines) = "0"
                    End If
                    Arr2D(5, Arr2DCreditNoteLines) = oInvoice.MATCH_ClientNo
                Else
                    If Not oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                        Arr2D(1, i) = Str((oInvoice.MON_InvoiceAmount + Val(Arr2D(1, i))))
                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                            Arr2D(2, i) = Str((oInvoice.MON_InvoiceAmount + Val(Arr2D(2, i))))
                        Else
                        End If
                    Else
                        nTotGLAmount = nTotGLAmount + oInvoice.MON_InvoiceAmount
                    End If
                End If

                ' A negative line matched on customer is an on-account credit. It is reported with
                ' error type 1 and flagged in column 3. The division by 100 turns -12345 into
                ' -123.45 before formatting.
                If oInvoice.MATCH_Matched And oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                    If oInvoice.MON_InvoiceAmount < 0 Then
                        If bMessageInSocket Then
                            sErrorMessage = sErrorMessage & "Negativ A-konto - Kunde: " & Arr2D(0, i) & _
                                            "   Beløp: " & Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf
                            bErrorExists = True
                            iErrorType = 1
                            Arr2D(3, i) = "1"
                        Else
                            sErrorMessage = sErrorMessage & "Negativ A-konto - Kunde: " & Arr2D(0, i) & _
                                            "   Beløp: " & Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf
                            bErrorExists = True
                            iErrorType = 1
                            Arr2D(3, i) = "1"

                        End If
                    End If
                End If
            End If
        Next oInvoice

        ' Check max kr. 0.01 overdekning
        nTotalAmount = 0
        If nTotalAmount < -0.01 Then
            sErrorMessage = sErrorMessage & vbCrLf & "Summen av posterte kreditposter er større enn summen av posterte fakturaer."
            iErrorType = 2
            bErrorExists = True
        End If

        ' Each pass takes the client of the first unhandled row, sums column 2 over every
        ' unhandled row with that client and marks them handled in column 6. The loop ends on the
        ' first pass that finds no unhandled row. For client rows holding -300 and 200 the sum is
        ' -100, which gives error type 5.
        Do While Not bAllCreditHandled

            nTotalAvailable = 0
            bCreditNoteFound = False
            bAllCreditHandled = True

            For i = 0 To UBound(Arr2D, 2) Step 1

                If Arr2D(6, i) <> "True" Then
                    bAllCreditHandled = False

                    'Only add up Creditnotes for one of the customers.
                    If Not bCreditNoteFound Then
                        sVendorNo = Arr2D(5, i)
                        bCreditNoteFound = True
                    End If

                    If Arr2D(5, i) = sVendorNo Then
                        nTotalAvailable = nTotalAvailable + Val(Arr2D(2, i))
                        Arr2D(6, i) = "True"
                    End If
                End If
            Next i

            If nTotalAvailable < -0.01 Then
                sErrorMessage = sErrorMessage & vbCrLf & "Summen av posteringer på kreditor " & sVendorNo & " er negativ." _
                                & vbCrLf & "Innbetalingen må omposteres"
                iErrorType = 5
                bErrorExists = True
            End If

        Loop

        ' When TreatGardavexGLPostings returns False the text is added, but bErrorExists and
        ' iErrorType are left unchanged.
        If Not TreatGardavexGLPostings(oPayment, False) Then
            sErrorMessage = sErrorMessage & vbCrLf & "Det finnes ingen fakturaer å føre hovedbokspostene mot." _
                            & vbCrLf & "Innbetalingen må omposteres"
        End If

        ' Manual callers get a heading, automatic matching leaves the text as it is and sets the
        ' payment to proposed matched, and export adds the payer's name and the payment amount
        ' under the heading.
        If Not EmptyString(sErrorMessage) Then
            If bCalledFromManualMatch Then
                sErrorMessage = "Det ble funnet ugyldige posteringer:" & vbCrLf & vbCrLf & sErrorMessage
            Else
                If bCalledFromAutoMatch Then
                    oPayment.MATCH_Matched = BabelFiles.MatchStatus.ProposedMatched
                Else
                    If bCalledFromExport Then
                        sErrorMessage = "Det ble funnet ugyldige posteringer:" & vbCrLf & vbCrLf & "Betalers navn: " & _
                            oPayment.E_Name & vbCrLf & "Beløp: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", ",") & sErrorMessage
                    End If
                End If
            End If
        End If

        ValidateCreditnotes = Arr2D

        Exit Function

' A manual-match caller receives the error again with this routine as source; any other caller
' gets the message replaced by the error text. In both cases the table is not returned.
Err_Renamed:
        If bMessageInSocket Then
            Err.Raise(Err.Number, "ValidateCreditnotes", Err.Description)
        Else
            sErrorMessage = "En uventet feil oppstod i rutinen ValidateCreditnotes: " & vbCrLf & Err.Description
        End If

        Exit Function

    End Function

    ''' <summary>
    ''' Returns True unless a final line below -0.1 is matched on invoice or on customer, so
    ''' negative lines matched otherwise, such as on GL, are allowed. On an error a message box is
    ''' shown and False is returned.
    ''' </summary>
    Public Function Galrator_CheckNegativeAmounts(ByRef oPayment As Payment) As Boolean
        Dim bAllInvoicesMatchedOnGL As Boolean
        Dim oInvoice As Invoice

        On Error GoTo Err_Renamed

        bAllInvoicesMatchedOnGL = True

        For Each oInvoice In oPayment.Invoices
            If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount < -0.1 Then
                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                    bAllInvoicesMatchedOnGL = False
                    Exit For
                End If
            End If
        Next oInvoice

        Galrator_CheckNegativeAmounts = bAllInvoicesMatchedOnGL

        Exit Function

Err_Renamed:

        MsgBox("En uventet feil oppstod i rutinen Galrator_CheckNegativeAmounts: " & vbCrLf & Err.Description)

        Galrator_CheckNegativeAmounts = False

        Exit Function

    End Function

    ''' <summary>
    ''' Stricter than the check above: any final line below -0.1 gives False, whatever its match
    ''' type. Errors show a message box and return False.
    ''' </summary>
    Public Function Matched_CheckNegativeAmounts(ByRef oPayment As Payment) As Boolean
        Dim bAllInvoicesMatchedOnGL As Boolean
        Dim oInvoice As Invoice

        On Error GoTo Err_Renamed

        bAllInvoicesMatchedOnGL = True

        For Each oInvoice In oPayment.Invoices
            If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount < -0.1 Then
                bAllInvoicesMatchedOnGL = False
                Exit For
            End If
        Next oInvoice

        Matched_CheckNegativeAmounts = bAllInvoicesMatchedOnGL

        Exit Function

Err_Renamed:

        MsgBox("En uventet feil oppstod i rutinen Matched_CheckNegativeAmounts: " & vbCrLf & Err.Description)

        Matched_CheckNegativeAmounts = False

        Exit Function

    End Function

#End Region 'Special Norway

End Module

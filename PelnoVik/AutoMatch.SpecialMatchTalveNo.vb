' Matches one payment against customer rows read from the ERP database, using one of four named
' rules. Each rule branch builds a query by replacing placeholder tokens in the given SQL text.
' PrepareSQL then finishes the query and oMyERPDal runs it. Each returned row is checked against
' the payment's name, address, ZIP or amount, depending on the rule. Rows that pass become full
' matches and rows that fail become proposals, each list deduplicated by customer number. The
' chosen list goes to DRADERAFindCorrectItem, whose result is returned, and any exception ends in
' MATCH_Reset and False.
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports valdeNia.BabelFiles
Imports System.Xml.XPath
Imports System.Reflection

Partial Module AutoMatch

    ''' <summary>
    ''' Matches one payment by the rule named in sNameOfRule (KN_NAME, KN_ACCOUNT, KN_GIVER or
    ''' KN_KID, in any letter case). It fills the placeholders in sMySQL, runs the query and hands
    ''' full matches or proposals to DRADERAFindCorrectItem. It returns False for an unknown rule, when
    ''' the query is not run, or on any error.
    ''' </summary>
    Private Function SpecialMatch_TalveNo(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef aInvDesc(,) As String, ByRef aKIDDesc(,) As String, ByRef sMySQL As String, ByRef iDescriptionType As Short, ByRef sNameOfRule As String, ByRef bMatchOnSplittedFreetext As Boolean, ByRef lRounding As Integer, ByRef iIterations As Short, ByRef bFreetextSplitted As Boolean, ByRef bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, ByRef sDiscountAccount As String, ByRef lDiscountAccountType As Integer, ByRef sDiscountText As String, ByRef sSpecial As String, ByRef iArrayIndex As Integer) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim oFreetext As valdeNia.Freetext
        Dim oInvoice As valdeNia.Invoice
        Dim bMatchOK As Boolean
        Dim bFoundMoreThanOne As Boolean
        Dim lMatchPctTotal As Integer
        Dim sTmpMessage As String = ""
        Dim bUseNameAdress As Boolean
        Dim bUseName As Boolean
        Dim bUseAddress As Boolean
        Dim bUseZIP As Boolean
        Dim bUseAmount As Boolean
        Dim sNameAdress As String = ""
        Dim lCounter As Integer
        Dim bReturnValue As Boolean
        Dim bAmountEqual As Boolean = False
        Dim aMatchArray(,) As String = Nothing
        Dim iMatchArrayCounter As Integer
        ' Proposals in the same four-row layout. These are rows the query returned that then
        ' failed one of the comparisons.
        Dim aMatchOnAmountArray(,) As String = Nothing
        Dim iMatchOnAmountArrayCounter As Integer
        ' Set when a second row with the payment's exact amount appears under the amount rule, so
        ' the hit is no longer unique.
        Dim bFoundAmountSplit As Boolean = False
        Dim sAdresse1 As String
        Dim sAdresse2 As String
        Dim iSpacePosisjon As Int16
        Dim bResult As Boolean
        Dim bCheckForEqualAmounts As Boolean
        Dim bTmp As Boolean

        Dim bDebug As Boolean
        Dim bUseAccount As Boolean
        Dim sValue As String = ""
        Dim bCheckIsOK As Boolean = False
        Dim bEmptyFreetext As Boolean
        Dim sTmpSQL As String
        Dim sSQLSpecial As String

        Try

            ' Stays False unless a rule branch produced a complete query, and it decides further
            ' down whether the query runs at all.
            bReturnValue = False

            If UCase(sNameOfRule) = "KN_NAME" Then

                bUseNameAdress = True
                bUseName = True
                bUseAccount = False
                bUseAddress = True
                bUseZip = True
                bUseAmount = False

                sTmpMessage = "Avstemt på identiske navn/adresse"

                sNameAdress = "Forslag på 4 første i navn/adresse"


                ' Single quotes are doubled so the value stays inside its quoted SQL literal.
                ' CompareMethod.Text lets the placeholder match in any letter case.
                sTmpSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(oPayment.MATCH_InvoiceNumber, "'", "''"), , , CompareMethod.Text)

                'Only if not empty address2
                If EmptyString(oPayment.E_Adr2) Then
                    sTmpSQL = Replace(sTmpSQL, "AND ps_adr2 LIKE SUBSTR('BB_Adr2',1,4)||'%' ", "", , , CompareMethod.Text)
                End If

                bReturnValue = True


            ElseIf UCase(sNameOfRule) = "KN_ACCOUNT" Then

                ' The query selects by account, and a row is later accepted only when the first
                ' word of its name equals the first word of the payment name.
                bUseNameAdress = True
                bUseName = False
                bUseAccount = True
                bUseAddress = False
                bUseZip = False
                bUseAmount = False

                sTmpMessage = "Avstemt på konto og etternavn"
                sNameAdress = "Forslagsavstemt på konto"

                ' The payment account goes through BBDecrypt before it replaces BB_AccountNo, and
                ' quotes are doubled as in the name rule.
                sTmpSQL = Replace(sMySQL, "BB_AccountNo", Replace(BBDecrypt(oPayment.E_Account, 95, False), "'", "''"), , , CompareMethod.Text)
                bReturnValue = True

            ElseIf UCase(sNameOfRule) = "KN_GIVER" Then

                'Use the value in the Exatra2-field and match with customers ZIP
                'Bruk bare om vi kan matche fullt ut 
                'Else send to step 3 in matrix

                bUseNameAdress = False
                bUseName = False
                bUseAccount = False
                bUseAddress = False
                bUseZip = False
                ' Only the amount comparison is enabled, so a row is a full match only when its
                ' amount equals the payment amount exactly.
                bUseAmount = True

                sTmpMessage = "Avstemt på giver og beløp"
                sNameAdress = "Forslagsavstemt på giver"

                i = 0
                'First try to extract invoice numbers out of InvoiceDesc. 
                'There can be more than one InvoiceNo given. Save result into persistant
                'arraystructure

                For i = 1 To UBound(aInvDesc, 2)

                    If Len(aInvDesc(iDescriptionType, i)) > 0 Then

                        oPayment.MATCH_NoOfLeadingZeros = 0
                        oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, i)
                        oPayment.MATCH_ExtractInvoiceNo("")

                    End If
                Next i

                ' The rule goes on only when exactly one invoice number was found. With none or
                ' several, the query is skipped and the function returns False.
                If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                    bReturnValue = True
                    'Substitute in SQL
                    'Find ZIP:
                    sValue = oPayment.E_Zip
                    ' Leading zeros are stripped from the ZIP before it replaces BB_Zip. For
                    ' example, "0150" becomes "150" in one pass, and the loop stops at the "1".
                    ' The loop runs at most the original length, so an all-zero ZIP ends up as an
                    ' empty string.
                    For j = 1 To Len(sValue)
                        If Left(sValue, 1) = 0 Then
                            'Removed leading zero before searching
                            sValue = Mid(sValue, 2)
                        Else
                            Exit For
                        End If
                    Next j
                    sTmpSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(oPayment.MATCH_InvoiceNumber, "'", "''"), , , CompareMethod.Text)
                    sTmpSQL = Replace(sTmpSQL, "BB_Zip", Replace(sValue, "'", "''"), , , CompareMethod.Text)
                    bReturnValue = True
                Else
                    bReturnValue = False
                End If

            ElseIf UCase(sNameOfRule) = "KN_KID" Then
                'Use the value in the Exatra3-field and match with customers CustomerNo
                'Bruk bare om vi kan matche fullt ut 
                'Else send to step 3 in matrix

                bUseNameAdress = False
                bUseName = False
                bUseAccount = False
                bUseAddress = False
                bUseZip = False
                bUseAmount = False

                sTmpMessage = "Avstemt på KID"
                sNameAdress = "Forslagsavstemt på KID"

                ' The KID rule is tried only for payments that carry exactly one invoice.
                If oPayment.Invoices.Count = 1 Then
                    i = 0
                    'First try to extract invoice numbers out of InvoiceDesc. 
                    'There can be more than one InvoiceNo given. Save result into persistant
                    'arraystructure
                    For i = 1 To UBound(aInvDesc, 2)

                        If Len(aInvDesc(iDescriptionType, i)) > 0 Then

                            oPayment.MATCH_NoOfLeadingZeros = 0
                            oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, i)
                            oPayment.MATCH_ExtractInvoiceNo("")

                        End If
                    Next i

                    If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then

                        ' The single extracted number is then tested against every KID layout in
                        ' aKIDDesc.
                        If Not Array_IsEmpty(aKIDDesc) Then

                            For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                                sValue = oPayment.MATCH_InvoiceNumber
                                ' Columns of aKIDDesc are read as follows: 0 is the required
                                ' length, and 7 is the check digit rule (10 or 11; any other value
                                ' skips the check). 3 and 4 give the start and length of the
                                ' customer number, and 5 and 6 those of the invoice number. Each
                                ' passing layout rebuilds sTmpSQL from sMySQL, so the last passing
                                ' layout decides the query.
                                For j = 0 To UBound(aKIDDesc, 2)
                                    bCheckIsOK = True
                                    If Not Len(sValue) = Val(aKIDDesc(0, j)) Then
                                        bCheckIsOK = False
                                    End If
                                    If Val(aKIDDesc(7, j)) = 10 Then
                                        If Not IsModulus10(sValue) Then
                                            bCheckIsOK = False
                                        End If
                                    ElseIf Val(aKIDDesc(7, j)) = 11 Then
                                        If Not IsModulus11(sValue) Then
                                            bCheckIsOK = False
                                        End If
                                    End If
                                    If bCheckIsOK Then
                                        ' Take a layout of length 10 with no check digit rule,
                                        ' customer part at 1 for 6 and invoice part at 7 for 4.
                                        ' The number 1234560789 then gives customer number 123456
                                        ' and invoice identifier 0789.
                                        sTmpSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(Mid$(sValue, Val(aKIDDesc(5, j)), Val(aKIDDesc(6, j))), "'", "''"), , , CompareMethod.Text)
                                        sTmpSQL = Replace(sTmpSQL, "BB_CustomerNo", Replace(Mid$(sValue, Val(aKIDDesc(3, j)), Val(aKIDDesc(4, j))), "'", "''"), , , CompareMethod.Text)
                                        bReturnValue = True
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If
            End If

            Dim bDiscountOK As Boolean
            bMatchOK = False
            bFoundMoreThanOne = False
            bCheckForEqualAmounts = False

            ' Per-call match state is cleared before the rows are read.
            iMatchArrayCounter = 0
            iMatchOnAmountArrayCounter = 0
            bAmountEqual = False
            bFoundAmountSplit = False
            ' The amount is passed as text, and Trim$ removes the leading space that Str puts
            ' before positive numbers.
            sTmpSQL = PrepareSQL(sTmpSQL, oPayment, sSQLSpecial, Trim$(Str(oPayment.MON_InvoiceAmount)), "", "")

            oMyERPDal.SQL = sTmpSQL
            ' The query runs only when a rule branch succeeded; otherwise bMatchOK stays False.
            If bReturnValue Then
                If oMyERPDal.Reader_Execute(iArrayIndex) Then
                    If oMyERPDal.Reader_HasRows Then
                        i = 0
                        'Save records in persistant structure 
                        Do While oMyERPDal.Reader_ReadERPRecord
                            i = i + 1
                            ' bDiscountOK decides whether the row is considered at all. It is
                            ' reset here so one row's outcome never carries into the next.
                            bDiscountOK = False  ' set false every new record

                            If bUseNameAdress Then

                                ' For the name and account rules, a non-empty ExtraD3 on the
                                ' payment limits candidates to rows whose MyField is "M". Other
                                ' rows are skipped entirely and become neither match nor proposal.
                                If EmptyString(oPayment.ExtraD3) Then
                                    bDiscountOK = True
                                Else
                                    If oMyERPDal.MyField = "M" Then
                                        bDiscountOK = True
                                    End If
                                End If

                            Else
                                bDiscountOK = True
                            End If

                            If bDiscountOK Then
                                ' A row starts as a full match, and each enabled check below can
                                ' only clear the flag.
                                bMatchOK = True

                                If bUseName Then
                                    ' Each comparison is applied only when the query text contains
                                    ' the matching BBRET_ token, so a query without it leaves that
                                    ' check out.
                                    If InStr(1, sTmpSQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                        If oMyERPDal.Name = Trim$(oPayment.E_Name) Then
                                        Else
                                            bMatchOK = False
                                        End If
                                    End If
                                End If

                                If bUseAccount Then
                                    If InStr(1, sTmpSQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                        'Compare the first part of the names only
                                        iSpacePosisjon = InStr(1, oMyERPDal.Name, " ")
                                        If iSpacePosisjon > 2 Then
                                            sAdresse1 = Left(oMyERPDal.Name, iSpacePosisjon - 1)
                                        Else
                                            sAdresse1 = oMyERPDal.Name
                                        End If
                                        iSpacePosisjon = InStr(1, Trim$(oPayment.E_Name), " ")
                                        If iSpacePosisjon > 2 Then
                                            sAdresse2 = Left(Trim$(oPayment.E_Name), iSpacePosisjon - 1)
                                        Else
                                            sAdresse2 = Trim$(oPayment.E_Name)
                                        End If
                                        If sAdresse1 = sAdresse2 Then
                                        Else
                                            bMatchOK = False
                                        End If
                                    End If
                                End If

                                If bUseAddress Then
                                    ' Address and ZIP comparisons are skipped once an earlier
                                    ' check has failed. They compare exact text against the
                                    ' trimmed payment value.
                                    If InStr(1, sTmpSQL, "BBRET_Adr2", CompareMethod.Text) > 0 And bMatchOK Then
                                        If oMyERPDal.Adr2 = Trim$(oPayment.E_Adr2) Then
                                        Else
                                            bMatchOK = False
                                        End If
                                    End If
                                End If

                                If bUseZip Then
                                    If InStr(1, sTmpSQL, "BBRET_ZIP", CompareMethod.Text) > 0 And bMatchOK Then
                                        If oMyERPDal.ZIP = Trim$(oPayment.E_Zip) Then
                                        Else
                                            bMatchOK = False
                                        End If
                                    End If
                                End If

                                If bUseAmount Then
                                    ' The ERP amount is scaled by 100 to compare with
                                    ' MON_InvoiceAmount, so 125.50 becomes 12550. The first equal
                                    ' row sets bAmountEqual, and a second one sets
                                    ' bFoundAmountSplit.
                                    If CDbl(oMyERPDal.Amount * 100) = oPayment.MON_InvoiceAmount Then
                                        If bAmountEqual Then
                                            bFoundAmountSplit = True
                                        Else
                                            bAmountEqual = True
                                        End If
                                    Else
                                        bMatchOK = False
                                    End If
                                End If

                                If bMatchOK Then
                                    'If this is the first hit, save it
                                    If Not bFoundMoreThanOne Then  'First time found a clue
                                        ' The first full match marks its reader row and is stored
                                        ' at index 0. From then on, bFoundMoreThanOne means at
                                        ' least one full match exists.
                                        oMyERPDal.Reader_MarkThisRow()
                                        iMatchArrayCounter = iMatchArrayCounter + 1
                                        ReDim Preserve aMatchArray(3, iMatchArrayCounter - 1)
                                        aMatchArray(0, iMatchArrayCounter - 1) = oMyERPDal.CustomerNo
                                        aMatchArray(1, iMatchArrayCounter - 1) = oMyERPDal.Name
                                        aMatchArray(2, iMatchArrayCounter - 1) = oMyERPDal.Adr2
                                        aMatchArray(3, iMatchArrayCounter - 1) = oMyERPDal.ZIP
                                        bFoundMoreThanOne = True
                                    Else
                                        'Only save if the current customer is not saved before.
                                        If oMyERPDal.CustomerNo <> oMyERPDal.MarkedCustomerNo Then
                                            'if there are more than one invoice to be matched in the same payment
                                            'we may already have got this one, and should not return it twice
                                            bTmp = True
                                            ' Customers already stored are skipped, so a customer
                                            ' returned on several rows appears only once.
                                            For i = 0 To UBound(aMatchArray, 2)
                                                If oMyERPDal.CustomerNo = aMatchArray(0, i) Then
                                                    bTmp = False
                                                    Exit For
                                                End If
                                            Next

                                            If bTmp Then

                                                iMatchArrayCounter = iMatchArrayCounter + 1
                                                ReDim Preserve aMatchArray(3, iMatchArrayCounter - 1)

                                                aMatchArray(0, iMatchArrayCounter - 1) = oMyERPDal.CustomerNo
                                                aMatchArray(1, iMatchArrayCounter - 1) = oMyERPDal.Name
                                                aMatchArray(2, iMatchArrayCounter - 1) = oMyERPDal.Adr2
                                                aMatchArray(3, iMatchArrayCounter - 1) = oMyERPDal.ZIP
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Failed rows are kept as proposals only until the first full
                                    ' match and are ignored after that. Proposals stored earlier
                                    ' stay in their array but are used only when there is no full
                                    ' match.
                                    If Not bFoundMoreThanOne Then
                                        If Not bCheckForEqualAmounts Then
                                            'First time we have a possible match, but one or more comparisons
                                            'have failed, i.e. bMatchOK = False
                                            oMyERPDal.Reader_MarkThisRow()
                                            iMatchOnAmountArrayCounter = iMatchOnAmountArrayCounter + 1
                                            ReDim Preserve aMatchOnAmountArray(3, iMatchOnAmountArrayCounter - 1)
                                            aMatchOnAmountArray(0, iMatchOnAmountArrayCounter - 1) = oMyERPDal.CustomerNo
                                            aMatchOnAmountArray(1, iMatchOnAmountArrayCounter - 1) = oMyERPDal.Name
                                            aMatchOnAmountArray(2, iMatchOnAmountArrayCounter - 1) = oMyERPDal.Adr2
                                            aMatchOnAmountArray(3, iMatchOnAmountArrayCounter - 1) = oMyERPDal.ZIP
                                            ' bCheckForEqualAmounts only records that the proposal
                                            ' list has its first entry. Later entries take the
                                            ' dedup path below.
                                            bCheckForEqualAmounts = True
                                        Else
                                            'Only save if the current customer is not saved before.
                                            If oMyERPDal.CustomerNo <> oMyERPDal.MarkedCustomerNo Then
                                                bTmp = True
                                                ' Same deduplication by customer number as for full
                                                ' matches.
                                                For i = 0 To UBound(aMatchOnAmountArray, 2)
                                                    If oMyERPDal.CustomerNo = aMatchOnAmountArray(0, i) Then
                                                        bTmp = False
                                                        Exit For
                                                    End If
                                                Next

                                                If bTmp Then
                                                    iMatchOnAmountArrayCounter = iMatchOnAmountArrayCounter + 1
                                                    ReDim Preserve aMatchOnAmountArray(3, iMatchOnAmountArrayCounter - 1)

                                                    aMatchOnAmountArray(0, iMatchOnAmountArrayCounter - 1) = oMyERPDal.CustomerNo
                                                    aMatchOnAmountArray(1, iMatchOnAmountArrayCounter - 1) = oMyERPDal.Name
                                                    aMatchOnAmountArray(2, iMatchOnAmountArrayCounter - 1) = oMyERPDal.Adr2
                                                    aMatchOnAmountArray(3, iMatchOnAmountArrayCounter - 1) = oMyERPDal.ZIP
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                        Loop

                        ' Full matches take priority over proposals. Without an amount split, all
                        ' of them go on with the matched message and the rule's amount flag.
                        If iMatchArrayCounter > 0 And Not bFoundAmountSplit Then
                            bMatchOK = DRADERAFindCorrectItem(aMatchArray, oPayment, iMatchArrayCounter, True, sTmpMessage, bUseAmount, "")

                        ElseIf iMatchArrayCounter > 0 And bFoundAmountSplit Then

                            ' When two rows share the payment amount, only the first full match is
                            ' passed on. Its message is rewritten from "Avstemt" to
                            ' "Forslagsavstemt", the same prefix as the rule's proposal message.
                            ' This Replace is case-sensitive.
                            bMatchOK = DRADERAFindCorrectItem(aMatchArray, oPayment, 1, True, Replace(sTmpMessage, "Avstemt", "Forslagsavstemt"), True, "")

                        ElseIf iMatchOnAmountArrayCounter > 0 Then
                            'Possible matches, to be controlled by the user
                            bMatchOK = DRADERAFindCorrectItem(aMatchOnAmountArray, oPayment, iMatchOnAmountArrayCounter, True, sNameAdress, bUseAmount, "")
                        Else
                            ' This case is reached only when the ExtraD3 filter skipped every
                            ' returned row, since any other row is stored as a match or a
                            ' proposal.
                            bMatchOK = False
                        End If
                    Else
                        'Not found anything
                        bMatchOK = False
                    End If
                Else
                    bMatchOK = False
                    ' The error text joins a localized message with the data layer's error. The
                    ' Catch below turns it into a reset payment and a False result, so it never
                    ' reaches the caller.
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)

                End If
            End If

        Catch ex As Exception

            ' Exceptions never leave this function: each one, including the query failure thrown
            ' above, is absorbed here.
            oPayment.MATCH_Reset()
            bMatchOK = False

        End Try

        ' The result comes only from DRADERAFindCorrectItem. bReturnValue only decides whether the
        ' query runs.
        Return bMatchOK

    End Function

End Module

' Two customer-specific matching rules for the AutoMatch module, each picked by the rule name
' passed in. The first marks a payment's invoices as matched on KID when the trimmed unique id
' starts with the character expected for the receiving account and is 10 or 15 characters long.
' The second uses an ERP SQL template for one-invoice payments, either to propose a prepayment
' match or to hand netting payments to MatchOnCustomer. Both return whether the rule matched, and
' on any exception they call MATCH_Reset on the payment and return False. An unknown rule name
' falls through every branch and returns False without changing the payment.
Option Strict Off
Option Explicit On

Imports Scripting

Partial Module AutoMatch

#Region "Bank"
    ''' <summary>
    ''' Handles the three KID rules TORSATIA_EKKID, TORSATIA_NY_EKKID and NYTORSATIA_EKKID, all by
    ''' checking the first character and the length of each invoice's Unique_Id. Only oPayment,
    ''' sNameOfRule and the payment's invoices are read; the other parameters only keep the
    ''' signature shared with the other special-match functions. The Boolean result is True for a
    ''' full or a partial match.
    ''' </summary>
    Private Function SpecialMatch_Torsatia(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal aInvDesc(,) As String, ByVal aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments(,) As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String, ByRef iArrayIndex As Integer) As Boolean
        ' Rulename reserved for KID-rules:
        Dim sKID As String
        Dim oInvoice As valdeNia.Invoice
        Dim bMatchWithRule As Boolean
        ' Starts True for each rule and turns False as soon as one invoice is rejected (no id,
        ' wrong first character or wrong length), so it stays True only when every invoice passed.
        Dim bAllMarkedbefore As Boolean
        Dim bMissingAtLeastOneMark As Boolean
        Dim lCounter As Long
        Dim Index As Long
        ' Set when at least one invoice was marked; together with bAllMarkedbefore it chooses
        ' between a full match, a partial match and a reset.
        Dim bFoundmatch As Boolean
        Dim sRenMB As String
        Dim nRemainAmount As Double
        Dim sOrginalPayCode As String
        Dim sRest As String
        Dim sOrginalGLAccount As String
        ' For additional info and adjustments:
        Dim bAdditionalInfo As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        ' Pick up eventually Fixed text in JU (must be filled through Code (CodeSnippets)
        Dim sMyString As String
        Dim aReturnValuesArray(,,) As String
        Dim iRuleIndex As Integer
        Dim sRuleValue As String

        Dim nPos As Integer
        Dim sKIDNo As String
        Dim sTmp As String
        Dim sAdjustmentText As String
        Dim nAdjustmentAmount As Double

        ' added 23 11 2011 New match on factoring
        Dim sLastName As String
        Dim sCurrency As String

        Dim oERPPayment As valdeNia.Payment
        Dim sInvoiceUniqe_ID As String
        ' Set con-object

        '26.11.2015
        Dim sLastInvoiceNo As String
        Dim sKIDtoSearchFor As String
        Dim iRetrieveRow As Integer


        Try

            ' Stays False when the rule name matches no branch or the pay code test fails, so
            ' those cases return False and leave the payment as it was.
            bMatchWithRule = False
            ' must return a value regarding match/nomatch

            If sNameOfRule = "TORSATIA_EKKID" Then
                ' This first rule accepts only OCR pay codes; the two newer rules below also
                ' accept pay code 629.
                If vb_Utils.IsOCR(oPayment.PayCode) Then
                    bAllMarkedbefore = True
                    bFoundmatch = False
                    ' The account literal picks the expected first character: "5" for this account
                    ' and "7" for every other receiving account.
                    If oPayment.I_Account = "15065112814" Then
                        ' 1. match on EK
                        For Each oInvoice In oPayment.Invoices
                            ' Just allow invoices with UniqueID
                            If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                ' Trim comes before the checks, so spaces around the id count
                                ' neither toward the length nor as the first character.
                                sKID = oInvoice.Unique_Id.Trim
                                If sKID.Substring(0, 1) = "5" Then
                                    ' Example: "5123456789" (10 characters, starts with 5) is
                                    ' marked; "512345" fails the length test and makes the payment
                                    ' at best partly matched.
                                    If sKID.Length = 10 Or sKID.Length = 15 Then
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnKID
                                        oInvoice.MATCH_ID = sKID
                                        bFoundmatch = True
                                    Else
                                        bAllMarkedbefore = False
                                    End If
                                Else
                                    bAllMarkedbefore = False
                                End If
                            Else
                                bAllMarkedbefore = False
                            End If
                        Next oInvoice
                    Else
                        ' 1. match on NK
                        For Each oInvoice In oPayment.Invoices
                            ' Just allow invoices with UniqueID
                            If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                sKID = oInvoice.Unique_Id.Trim
                                If sKID.Substring(0, 1) = "7" Then
                                    If sKID.Length = 10 Or sKID.Length = 15 Then
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnKID
                                        oInvoice.MATCH_ID = sKID
                                        bFoundmatch = True
                                    Else
                                        bAllMarkedbefore = False
                                    End If
                                Else
                                    bAllMarkedbefore = False
                                End If
                            Else
                                bAllMarkedbefore = False
                            End If
                        Next oInvoice
                    End If

                    ' If the payment has no invoices, no invoice can clear bAllMarkedbefore, so
                    ' this rule still sets the payment to Matched; TORSATIA_NY_EKKID also requires
                    ' bFoundmatch.
                    If bAllMarkedbefore Then
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Avstemt på KID"
                        bMatchWithRule = True
                    Else
                        ' Some invoices passed and some did not: the payment becomes PartlyMatched
                        ' and the rule still reports success.
                        If bFoundmatch Then
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched
                            oPayment.MATCH_HowMatched = "Delpostert på EnergiKonto-KID"
                            bMatchWithRule = True
                        Else
                            ' Nothing was marked, so any earlier match state on the payment is
                            ' cleared before returning False.
                            oPayment.MATCH_Reset()
                            bMatchWithRule = False
                        End If
                    End If
                End If
            ElseIf sNameOfRule = "TORSATIA_NY_EKKID" Then
                ' Cases:
                ' Payment from EK-account, with UID startng with an 5
                ' Payment from NK-account, with UID starting with a 7
                ' In addition we have paymen with payCode 630 (FICO), but that normally has no UID (KID)
                If vb_Utils.IsOCR(oPayment.PayCode) Or oPayment.PayCode = "629" Then

                    ' Same flags as the first rule; the difference is that the
                    ' account-to-first-character pairs come from configuration and are not hard
                    ' coded.
                    bAllMarkedbefore = True
                    bFoundmatch = False
                    ' seteach array-similar to GetBofFilter, but leave out Account and DB-sytem:
                    aReturnValuesArray = bb_utils.GetERPDBInfo(1, 1, -1)
                    ' The rule value comes from the first row whose rule name equals
                    ' TORSATIA_NY_EKKID, ignoring case. Later rows with the same name are ignored.
                    If Not vb_Utils.Array_IsEmpty(aReturnValuesArray) Then

                        ' The upper bound of the third dimension: rule names are read from slot 2
                        ' and rule values from slot 0.
                        Dim iUpperbound As Integer = aReturnValuesArray.GetUpperBound(2)
                        ' Scans every rule row and keeps the first value whose name matches; if
                        ' none matches, sRuleValue stays unset and the built-in pairs below are
                        ' used.
                        For iRuleIndex = 0 To iUpperbound
                            If aReturnValuesArray(0, 2, iRuleIndex).ToUpper = "TORSATIA_NY_EKKID" Then
                                ' This is our rule
                                sRuleValue = aReturnValuesArray(0, 0, iRuleIndex)
                                Exit For
                            End If
                        Next

                    End If

                    ' The ERP info array is no longer needed from here on, so the same variable is
                    ' reused for the account and start-character pairs: slot 0 holds the account,
                    ' slot 1 the first character.
                    If vb_Utils.EmptyString(sRuleValue) Then
                        ' if no rule, define it here (used when testing);
                        ReDim aReturnValuesArray(0, 1, 1)
                        ' The built-in table puts the specific account first and DEFAULT last; the
                        ' loop below stops at the first entry that applies, so any entry placed
                        ' after DEFAULT can never be reached.
                        aReturnValuesArray(0, 0, 0) = "15065112814"
                        aReturnValuesArray(0, 1, 0) = "5"  ' Al lwho starts with 5
                        aReturnValuesArray(0, 0, 1) = "DEFAULT"
                        aReturnValuesArray(0, 1, 1) = "7"  ' all who starts with 7
                    Else
                        ' loop through the array ofr actual day
                        lCounter = -1
                        ' Parses pairs until an empty piece turns up. Example:
                        ' "ACCOUNT=111;START=5&ACCOUNT=DEFAULT;START=7" gives entry 0 =
                        ' ("111","5") and entry 1 = ("DEFAULT","7").
                        Do
                            lCounter = lCounter + 1
                            ' Reads piece number lCounter+1 of the '&'-separated value, so
                            ' lCounter is both the piece index and the array index.
                            sTmp = vb_Utils.xDelim(sRuleValue, "&", lCounter + 1, "", "", "")
                            If vb_Utils.EmptyString(sTmp) Then
                                'Search no further
                                Exit Do
                            End If
                            ' The first piece discards the array read from the ERP info; later
                            ' pieces grow it with Preserve. Only the last dimension can grow while
                            ' keeping its content, which is why the entries are indexed in the
                            ' third dimension.
                            If lCounter = 0 Then
                                ReDim aReturnValuesArray(0, 1, lCounter)
                            Else
                                ' Because of the Preserve, the entries already parsed are kept
                                ' while one slot is added.
                                ReDim Preserve aReturnValuesArray(0, 1, lCounter)
                            End If
                            ' Accounts:
                            aReturnValuesArray(0, 0, lCounter) = vb_Utils.xDelim(sTmp, ";", 1, "", "", "").Replace("ACCOUNT=", "")
                            ' Startchar for KID:
                            aReturnValuesArray(0, 1, lCounter) = vb_Utils.xDelim(sTmp, ";", 2, "", "", "").Replace("START=", "")
                        Loop

                    End If

                    ' Loop through all the accounts in the rule
                    For lCounter = 0 To aReturnValuesArray.GetUpperBound(2)
                        ' Entries are tried in array order. A literal account equal to I_Account
                        ' or the word DEFAULT selects that entry's start character. If no entry
                        ' applies, no invoice is examined, bFoundmatch stays False and the payment
                        ' is reset.
                        If oPayment.I_Account = aReturnValuesArray(0, 0, lCounter) Or aReturnValuesArray(0, 0, lCounter) = "DEFAULT" Then
                            ' Check if payment matches start of KID
                            ' -First invoices for actual pmnt:
                            For Each oInvoice In oPayment.Invoices
                                ' Just allow invoices with UniqueID
                                If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                    sKID = oInvoice.Unique_Id.Trim
                                    ' Compares one character against the whole configured START
                                    ' value, so a start value longer than one character never
                                    ' matches.
                                    If sKID.Substring(0, 1) = aReturnValuesArray(0, 1, lCounter) Then
                                        If sKID.Length = 10 Or sKID.Length = 15 Then
                                            oInvoice.MATCH_Matched = True
                                            oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnKID
                                            oInvoice.MATCH_ID = sKID
                                            bFoundmatch = True
                                        Else
                                            bAllMarkedbefore = False
                                        End If
                                    Else
                                        bAllMarkedbefore = False
                                    End If
                                Else
                                    bAllMarkedbefore = False
                                End If
                            Next oInvoice
                            ' Only the first entry that applies is used, so an invoice is never
                            ' checked against a second start character.
                            Exit For
                        End If
                    Next

                    ' Requiring bFoundmatch as well means a payment with no invoices, or with an
                    ' account that matched no entry, is reset and not reported as Matched.
                    If bAllMarkedbefore And bFoundmatch Then
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Avstemt på KID"
                        bMatchWithRule = True
                    Else
                        ' The HowMatched text is the same as in the first rule, so later steps
                        ' cannot tell the two rules apart by this text.
                        If bFoundmatch Then
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched
                            oPayment.MATCH_HowMatched = "Delpostert på EnergiKonto-KID"
                            bMatchWithRule = True
                        Else
                            oPayment.MATCH_Reset()
                            bMatchWithRule = False
                        End If
                    End If

                End If

            ElseIf sNameOfRule = "NYTORSATIA_EKKID" Then
                ' Cases:
                ' Payment from EK-account, with UID startng with an 5
                ' Payment from NK-account, with UID starting with a 7
                ' In addition we have paymen with payCode 630 (FICO), but that normally has no UID (KID)
                If vb_Utils.IsOCR(oPayment.PayCode) Or oPayment.PayCode = "629" Then

                    bAllMarkedbefore = True
                    bFoundmatch = False

                    ' Same hard-coded split as TORSATIA_EKKID ("5" for this account, "7"
                    ' otherwise), but it also accepts pay code 629.
                    If oPayment.I_Account = "15065112814" Then

                        ' Payment from EK-account, with UID startng with an 5

                        For Each oInvoice In oPayment.Invoices
                            ' Just allow invoices with UniqueID
                            If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                sKID = oInvoice.Unique_Id.Trim
                                If sKID.Substring(0, 1) = "5" Then
                                    If sKID.Length = 10 Or sKID.Length = 15 Then
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnKID
                                        oInvoice.MATCH_ID = sKID
                                        bFoundmatch = True
                                    Else
                                        bAllMarkedbefore = False
                                    End If
                                Else
                                    bAllMarkedbefore = False
                                End If
                            Else
                                bAllMarkedbefore = False
                            End If
                        Next oInvoice
                    Else
                        ' Payment from NK-account, with UID starting with a 7

                        For Each oInvoice In oPayment.Invoices
                            ' Just allow invoices with UniqueID
                            If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                sKID = oInvoice.Unique_Id.Trim
                                If sKID.Substring(0, 1) = "7" Then
                                    If sKID.Length = 10 Or sKID.Length = 15 Then
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnKID
                                        oInvoice.MATCH_ID = sKID
                                        bFoundmatch = True
                                    Else
                                        bAllMarkedbefore = False
                                    End If
                                Else
                                    bAllMarkedbefore = False
                                End If
                            Else
                                bAllMarkedbefore = False
                            End If
                        Next oInvoice
                        ' Ellers til normal match
                    End If

                    ' As in the first rule, a payment with no invoices leaves bAllMarkedbefore
                    ' True and is set to Matched.
                    If bAllMarkedbefore Then
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Avstemt på KID"
                        bMatchWithRule = True
                    Else
                        If bFoundmatch Then
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched
                            oPayment.MATCH_HowMatched = "Delpostert på EnergiKonto-KID"
                            bMatchWithRule = True
                        Else
                            oPayment.MATCH_Reset()
                            bMatchWithRule = False
                        End If
                    End If
                End If

            End If

            ' Invoices stay marked even when the function returns False after a partial pass; only
            ' the reset paths clear payment-level state.
            Return bMatchWithRule
        Catch ex As Exception
            ' Any exception, for example from Substring on an id that is empty after trimming,
            ' ends here: the payment is reset and the rule reports no match.
            oPayment.MATCH_Reset()
            Return False
        End Try

    End Function
#End Region

#Region "Alnetro"
    ''' <summary>
    ''' Handles ALNETRO_PREPAY, VC_NETTINGINN and VC_NETTINGUT, all for payments with exactly one
    ''' invoice. The prepayment rule gets an invoice number from the descriptions in aInvDesc, fills
    ''' placeholders in the sMySQL template and accepts exactly one ERP row. The netting rules fill
    ''' the template from the invoice's own InvoiceNo and pass the query to MatchOnCustomer.
    ''' </summary>
    Private Function SpecialMatch_Alnetro(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal aInvDesc(,) As String, ByVal aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments(,) As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String, ByRef iArrayIndex As Integer) As Boolean

        Dim bMatchWithRule As Boolean
        ' For additional info and frittext
        Dim n As Long
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim sMyString As String
        Dim sID As String

        ' 17.06.2020 - match prepayment to salesorder
        Dim sRecNo As String
        Dim sPayer As String
        Dim sName As String
        Dim sMatchID As String
        Dim sDim1 As String
        Dim sDim2 As String
        Dim sDim3 As String
        Dim sDim4 As String
        Dim sDim5 As String
        Dim sDim6 As String
        Dim bSQLParamsOkay As Boolean
        Dim lCounter As Long
        Dim sErrorString As String

        Try

            bMatchWithRule = False

            ' Steps: exactly one invoice, exactly one possible invoice number from the
            ' descriptions, exactly one ERP row; any other count falls through to MATCH_Reset
            ' below.
            If sNameOfRule = "ALNETRO_PREPAY" Then

                ' 1. Only one Invoice (one transaction) in payment
                ' 2. Found possible invoiceno in description
                ' 3. Opens DB, and loops through the salesorders and updates

                If oPayment.Invoices.Count = 1 Then

                    ' Index 0 of the second dimension is skipped, and each non-empty description
                    ' in row iDescriptionType is fed to MATCH_ExtractInvoiceNo, which collects
                    ' candidate numbers on the payment.
                    If Not vb_Utils.Array_IsEmpty(aInvDesc) Then
                        ' Let's first find possible invoice:
                        ' -----------------------------
                        For n = 1 To UBound(aInvDesc, 2)
                            ' MATCH_NoOfLeadingZeros is set to 0 before each description is fed
                            ' in.
                            If Len(aInvDesc(iDescriptionType, n)) > 0 Then
                                ' iDescriptioType used to be hardcoded to =1;
                                oPayment.MATCH_NoOfLeadingZeros = 0
                                oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, n)
                                oPayment.MATCH_ExtractInvoiceNo("")
                            End If
                        Next n
                        ' Moves the payment to its first extracted candidate, so
                        ' MATCH_InvoiceNumber below reads that candidate.
                        oPayment.MATCH_FirstInvoice()

                        ' Two or more candidates make the number ambiguous, so the rule does not
                        ' query the ERP.
                        If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                            ' The whole template is upper-cased first and the placeholder
                            ' replacement ignores case. Single quotes in the value are doubled so
                            ' they stay inside SQL string literals; for example O'Neil becomes
                            ' O''Neil.
                            sMyString = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", Replace(Trim$(oPayment.MATCH_InvoiceNumber), "'", "''"), , , CompareMethod.Text)

                            ' 20.01.2009 - added support for multicurrency
                            sMyString = Replace(sMyString, "BB_Currency", Replace(oPayment.MON_InvoiceCurrency, "'", "''"), , , CompareMethod.Text)

                            ' Added 05.09.2016 - take into account clientno in ERP/Vinkuleringstabell:
                            sMyString = Replace(sMyString, "BB_ClientNo", Replace(Trim$(oClient.ClientNo), "'", "''"), , , CompareMethod.Text)

                            ' The SQL has to be set on oMyERPDal before Reader_Execute, which runs
                            ' it for connection index iArrayIndex.
                            oMyERPDal.SQL = sMyString

                            ' Check if more than one transactions is returned. If so, drop
                            lCounter = 0

                            ' A failed execute throws; the Catch below resets the payment and
                            ' returns False, so the error text is not passed to the caller.
                            If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                If oMyERPDal.Reader_HasRows Then
                                    sRecNo = ""
                                    sPayer = ""
                                    sName = ""
                                    sMatchID = ""
                                    sDim1 = ""
                                    sDim2 = ""
                                    sDim3 = ""
                                    sDim4 = ""
                                    sDim5 = ""
                                    sDim6 = ""

                                    ' Each row overwrites the captured values; a field is read
                                    ' only when its BBRET_ alias appears in the query text.
                                    Do While oMyERPDal.Reader_ReadERPRecord
                                        lCounter = lCounter + 1
                                        ' Idea is to map the information from any field in Vismadatabase (BBRET_) into fields for invoice or client
                                        ' ---------------------------------------------------
                                        If InStr(1, sMySQL, "BBRET_CustomerNo", CompareMethod.Text) > 0 Then
                                            sPayer = oMyERPDal.CustomerNo
                                        End If
                                        If InStr(1, sMyString, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                            sRecNo = oMyERPDal.MyField
                                        End If
                                        If InStr(1, sMyString, "BBRET_Name", CompareMethod.Text) > 0 Then
                                            sName = oMyERPDal.Name
                                        End If
                                        If InStr(1, sMySQL, "BBRET_MatchID", CompareMethod.Text) > 0 Then
                                            sMatchID = oMyERPDal.MatchID
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim1", CompareMethod.Text) > 0 Then
                                            sDim1 = oMyERPDal.Dim1
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim2", CompareMethod.Text) > 0 Then
                                            sDim2 = oMyERPDal.Dim2
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim3", CompareMethod.Text) > 0 Then
                                            sDim3 = oMyERPDal.Dim3
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim4", CompareMethod.Text) > 0 Then
                                            sDim4 = oMyERPDal.Dim4
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim5", CompareMethod.Text) > 0 Then
                                            sDim5 = oMyERPDal.Dim5
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim6", CompareMethod.Text) > 0 Then
                                            sDim6 = oMyERPDal.Dim6
                                        End If

                                        ' Reading stops after a second row because two rows
                                        ' already rule out the single-result case; lCounter ends
                                        ' as 1 only when exactly one row came back.
                                        If lCounter = 2 Then
                                            Exit Do
                                        End If
                                    Loop
                                    ' only if one result
                                    If lCounter = 1 Then

                                        ' The result is only a proposal (ProposedMatched), and the
                                        ' invoice is typed MatchedOnCredit, not matched on KID or
                                        ' invoice number.
                                        oPayment.MATCH_HowMatched = "Proposed salesorder"
                                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                                        ' The payment's single invoice is item 1 of the
                                        ' collection.
                                        oInvoice = oPayment.Invoices.Item(1)
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnCredit
                                        If InStr(1, sMySQL, "BBRET_CustomerNo", CompareMethod.Text) > 0 Then
                                            oInvoice.CustomerNo = sPayer
                                        End If
                                        If InStr(1, sMySQL, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                            oInvoice.MyField = sRecNo
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                            oInvoice.MATCH_ERPName = sName
                                        End If
                                        If InStr(1, sMySQL, "BBRET_MatchID", CompareMethod.Text) > 0 Then
                                            oInvoice.MATCH_ID = sMatchID
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim1", CompareMethod.Text) > 0 Then
                                            oInvoice.Dim1 = sDim1
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim2", CompareMethod.Text) > 0 Then
                                            oInvoice.Dim2 = sDim2
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim3", CompareMethod.Text) > 0 Then
                                            oInvoice.Dim3 = sDim3
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim4", CompareMethod.Text) > 0 Then
                                            oInvoice.Dim4 = sDim4
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim5", CompareMethod.Text) > 0 Then
                                            oInvoice.Dim5 = sDim5
                                        End If
                                        If InStr(1, sMySQL, "BBRET_Dim6", CompareMethod.Text) > 0 Then
                                            oInvoice.Dim6 = sDim6
                                        End If


                                        ' Adds a freetext with qualifier 4 holding "Prep. " and
                                        ' the extracted invoice number, for example "Prep. 12345".
                                        oFreetext = oInvoice.Freetexts.Add("")
                                        oFreetext.Text = "Prep. " & Trim$(oPayment.MATCH_InvoiceNumber)
                                        oFreetext.Qualifier = 4

                                        bMatchWithRule = True
                                    End If
                                End If
                            Else
                                Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                            End If

                        End If

                    End If
                End If

                ' Every failed condition in the prepayment rule ends here, so a partial extract or
                ' a half-read result leaves no match state on the payment.
                If Not bMatchWithRule Then
                    oPayment.MATCH_Reset()
                End If
            ElseIf sNameOfRule = "VC_NETTINGINN" Then
                ' 1. PayCode = 902
                If oPayment.PayCode = "902" Then

                    ' 2. Only one invoice in payment
                    If oPayment.Invoices.Count = 1 Then

                        ' 3. Search only in invoiceno
                        sMyString = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", Replace(Trim$(oPayment.Invoices(1).InvoiceNo), "'", "''"), , , CompareMethod.Text)

                        ' 20.01.2009 - added support for multicurrency
                        sMyString = Replace(sMyString, "BB_Currency", Replace(oPayment.MON_InvoiceCurrency, "'", "''"), , , CompareMethod.Text)
                        ' 20.01.2009 - added support for customername
                        sMyString = Replace(sMyString, "BB_IName", Replace(oPayment.I_Name, "'", "''"), , , CompareMethod.Text)

                        ' 4. MatchOnClient, don't drop if more than one match
                        bMatchWithRule = MatchOnCustomer(oPayment, oClient, sMyString, 0, False, bUseAdjustments, aAdjustments, "", "", False, iArrayIndex, False)
                        ' The netting rules do not call MATCH_Reset when MatchOnCustomer fails;
                        ' only the HowMatched text is set, and only on success.
                        If bMatchWithRule Then
                            oPayment.MATCH_HowMatched = "Matched on netting in"
                        End If

                    End If
                End If

            ElseIf sNameOfRule = "VC_NETTINGUT" Then
                ' 1. PayCode = 901
                If oPayment.PayCode = "901" Then

                    ' 2. Only one invoice in payment
                    If oPayment.Invoices.Count = 1 Then

                        ' 3. Search only in invoiceno
                        sMyString = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", Replace(Trim$(oPayment.Invoices(1).InvoiceNo), "'", "''"), , , CompareMethod.Text)

                        ' 20.01.2009 - added support for multicurrency
                        sMyString = Replace(sMyString, "BB_Currency", Replace(oPayment.MON_InvoiceCurrency, "'", "''"), , , CompareMethod.Text)
                        ' 20.01.2009 - added support for customername
                        sMyString = Replace(sMyString, "BB_IName", Replace(oPayment.I_Name, "'", "''"), , , CompareMethod.Text)

                        ' 4. MatchOnClient, don't drop if more than one match
                        bMatchWithRule = MatchOnCustomer(oPayment, oClient, sMyString, 0, False, bUseAdjustments, aAdjustments, "", "", False, iArrayIndex, False)
                        ' Same path as netting in, except for pay code 901 and the HowMatched
                        ' text.
                        If bMatchWithRule Then
                            oPayment.MATCH_HowMatched = "Matched on netting out"
                        End If

                    End If
                End If

            End If

            ' For the netting rules this is MatchOnCustomer's result; for an unknown rule name it
            ' is the initial False.
            Return bMatchWithRule

        Catch ex As Exception
            ' Reached from the explicit Throw after a failed SQL execute as well as from any other
            ' exception.
            oPayment.MATCH_Reset()
            Return False
        End Try

    End Function
#End Region

End Module

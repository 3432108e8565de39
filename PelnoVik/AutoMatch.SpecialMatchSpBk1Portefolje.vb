' Picks one of several customer-specific matching strategies by rule name and tries to tie a bank
' payment to ERP invoices or cases. Each strategy takes identifiers from the payment, either
' invoice Unique_Id values or numbers extracted from description texts. It substitutes them into
' SQL templates at placeholders such as BB_InvoiceIdentifier, BB_Amount and BB_AccountNo, and runs
' them through the module-level oMyERPDal or through private DAL connections. Results are written
' onto the invoice objects and onto the payment's MATCH_ status and text, with candidate numbers
' walked by MATCH_FirstInvoice and MATCH_NextInvoice after MATCH_ExtractInvoiceNo has produced
' them.
Option Strict Off
Option Explicit On

Imports vb = Microsoft.VisualBasic
Imports System.Linq

Partial Module AutoMatch
    ''' <summary>
    ''' Returns True when the rule named by sNameOfRule has given the payment a Matched,
    ''' PartlyMatched or ProposedMatched status. OBTAFEN_KID instead returns what MATCH_OnInvoiceNo
    ''' reports, the GARDAVEX and CONFIDE_EXCEL rules return what MatchOnInvoiceID reports, and
    ''' OBTAFEN_KONTO always returns False. A rule name not listed in the Select falls through with
    ''' False and no change to the payment. iArrayIndex is ByRef: CONFIDE_EXCEL may overwrite it,
    ''' and the KID, SAK and KONTO rules pass it to Reader_Execute.
    ''' </summary>
    Private Function SpecialMatch_SpBk1Portefolje(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal aInvDesc As String(,), ByVal aKIDDesc As String(,), ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments As String(,), ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String, ByRef iArrayIndex As Integer) As Boolean

        ' oDal1 and oDal2 are private connections used only by OBTAFEN_FAKTURAUTSTEDER; they start
        ' as Nothing so the cleanup after the loop and in the Catch block can test whether they
        ' were ever opened.
        Dim oDal1 As valdeNia.DAL = Nothing
        Dim oDal2 As valdeNia.DAL = Nothing
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim lCounter As Long, lIndex As Long
        Dim sSQL As String
        Dim sSpecialSQL As String
        Dim sSubSQL As String
        Dim bContinue As Boolean
        Dim aNameAddress() As String
        Dim sNameOfCustomer As String
        Dim lNoOfMatchingVouchers As Integer
        Dim bOKName As Boolean
        Dim bCDVCorrect As Boolean
        Dim sTmpCustomerNo As String
        Dim sTmpClientNo As String
        Dim sMatchID As String
        Dim sInvoiceNo As String
        Dim sCustomerNo As String
        Dim sClientNo As String
        Dim sERPName As String
        Dim bMatch As Boolean
        Dim sName As String
        Dim iNoOfMatchingVouchers As Integer
        Dim iNoOfIterations As Integer
        Dim aAccountsArray(,,) As String
        ' Company 1 is used both for the GetERPDBInfo look-ups and as Company_ID on the private
        ' DAL connections.
        Dim lSPCompany_ID As Long = 1
        Dim sTmpInvoiceNo As String
        Dim bInvoiceMatched As Boolean = False
        Dim bProposedMatch As Boolean
        Dim bAllMatched As Boolean
        Dim bOKAddress As Boolean
        Dim bOneMatch As Boolean
        Dim bNameFromClient As Boolean
        Dim iInvoiceIndex As Integer
        Dim sAddress As String
        Dim sZip As String

        Try

            ' False is the default result, so a branch that never assigns it, such as a PayCode
            ' that IsOCR rejects in the two OCR rules, leaves the payment untouched and returns
            ' False.
            SpecialMatch_SpBk1Portefolje = False
            Select Case sNameOfRule
                ' Each invoice on the payment is judged on its own Unique_Id, and two flags
                ' summarise the outcome once all invoices have been seen.
                Case "IXDEDOR_OCR"
                    'Could also be used for other customers
                    'MONO-match against OCR, then proposed match against Saksnr but with the same name
                    If vb_Utils.IsOCR(oPayment.PayCode) Then

                        ' bAllMatched becomes True as soon as any single invoice is matched, while
                        ' bProposedMatch starts True and is cleared by any invoice that cannot be
                        ' matched. Example: with three invoices where two match and one has a hit
                        ' in sMySQL, bAllMatched is True and bProposedMatch False, which gives
                        ' PartlyMatched below. A payment with no invoices keeps bProposedMatch
                        ' True and is marked Matched.
                        bAllMatched = False
                        bProposedMatch = True

                        ' IXDEDOR_OCR uses the query stored under the name CONFIDE_OCR.
                        sSpecialSQL = bb_utils.GetSQLFromName(1, "CONFIDE_OCR", 1, 5)

                        ' For Each walks the payment's own invoices; this rule adds no invoices,
                        ' it only sets match fields and freetexts on the existing ones.
                        For Each oInvoice In oPayment.Invoices

                            ' Both per-invoice values are reset at the start of each pass so a
                            ' Saksnr or matched flag from the previous invoice is not carried into
                            ' this one.
                            bInvoiceMatched = False
                            sTmpInvoiceNo = ""

                            If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                ' An id beginning with 8 is accepted without any database lookup,
                                ' and MATCH_ID is the id itself.
                                If Left(oInvoice.Unique_Id, 1) = "8" Then
                                    'OK, normal OCR
                                    'No need to bother further
                                    bAllMatched = True
                                    oInvoice.MATCH_Matched = True
                                    oInvoice.MATCH_ID = oInvoice.Unique_Id
                                    oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                    bInvoiceMatched = True
                                ElseIf oInvoice.Unique_Id.Length = 16 Then
                                    'Start with 9, try to extract Saksnr.
                                    '-------------------------------------
                                    sTmpInvoiceNo = oInvoice.Unique_Id.Substring(2, 11)
                                    ' Any 16-character id that does not start with 8 takes this
                                    ' path: the first two and the last three characters are
                                    ' dropped. Example: 9000000012345671 gives 00000012345 from
                                    ' Substring(2, 11), and removing the leading zeros leaves
                                    ' 12345. Ids of any other length leave sTmpInvoiceNo empty.
                                    sTmpInvoiceNo = vb_Utils.RemoveLeadingCharacters(sTmpInvoiceNo, "0")

                                End If
                            End If

                            ' An invoice with no id, or whose id is neither 8-prefixed nor 16
                            ' characters long, cannot be matched here, so the payment can no
                            ' longer reach Matched. The remaining invoices are still tried and can
                            ' give a partial match.
                            If Not bInvoiceMatched AndAlso vb_Utils.EmptyString(sTmpInvoiceNo) Then
                                bProposedMatch = False
                                Continue For
                            End If

                            If Not bInvoiceMatched Then
                                'We have some kind of SaksNr.
                                'Try to find customer by this number
                                'Replace wildcard for ID in SQL
                                sSQL = sMySQL.Replace("BB_InvoiceIdentifier", DoubleSqlQuotes(sTmpInvoiceNo))

                                '=============================

                                oMyERPDal.SQL = sSQL

                                ' Only whether the sMySQL query returns rows matters: lCounter
                                ' becomes 1 on any non-empty result, whatever the number of rows,
                                ' and the rows themselves are never read.
                                lCounter = 0

                                If oMyERPDal.Reader_Execute(-1) Then
                                    If oMyERPDal.Reader_HasRows Then
                                        lCounter = lCounter + 1
                                    End If
                                End If

                                ' A hit in sMySQL blocks the second lookup for this invoice and
                                ' leaves it unmatched, with a qualifier-3 freetext holding the
                                ' prefix and the trimmed Unique_Id.
                                If lCounter > 0 Then
                                    'More than one customer are written off. We must not connect the payment
                                    bProposedMatch = False
                                    oFreetext = oInvoice.Freetexts.Add("")
                                    oFreetext.Qualifier = 3
                                    oFreetext.Text = "DUBLETT BGR/OSL: " & oInvoice.Unique_Id.Trim
                                End If
                                '=============================

                                If lCounter = 0 Then

                                    ' The query stored under CONFIDE_OCR runs with the same Saksnr
                                    ' only when sMySQL found nothing. Reading the first record is
                                    ' needed so the Reader_GetString calls below have a current
                                    ' row.
                                    sSQL = sSpecialSQL.Replace("BB_InvoiceIdentifier", DoubleSqlQuotes(sTmpInvoiceNo))

                                    oMyERPDal.SQL = sSQL

                                    lCounter = 0

                                    If oMyERPDal.Reader_Execute(-1) Then
                                        If oMyERPDal.Reader_HasRows Then
                                            oMyERPDal.Reader_ReadRecord()
                                            lCounter = lCounter + 1
                                        End If
                                    End If

                                    ' Any row from the second query counts as a match; MATCH_ID is
                                    ' still the full Unique_Id, not the extracted Saksnr.
                                    If lCounter > 0 Then
                                        'Only one customer are written off. Connect the payment
                                        bAllMatched = True
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_ID = oInvoice.Unique_Id
                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                        'Be sure we extract the info about Customer and Invoice
                                        If sSQL.Contains("Sak_Nr") Then oInvoice.InvoiceNo = oMyERPDal.Reader_GetString("Sak_Nr", True)
                                        ' Sak_Nr and Sak_DebNr are read only when the substituted
                                        ' SQL text mentions them, so a stored query that returns
                                        ' other columns leaves InvoiceNo and CustomerNo as they
                                        ' were.
                                        If sSQL.Contains("Sak_DebNr") Then oInvoice.CustomerNo = oMyERPDal.Reader_GetString("Sak_DebNr", True)

                                    Else
                                        'Not unique, can not extract name
                                        bProposedMatch = False
                                    End If
                                End If
                            End If
                        Next oInvoice

                        ' Every invoice matched gives Matched and every other outcome with at
                        ' least one match gives PartlyMatched, both returning True. With no match
                        ' at all, MATCH_Undo reverts the payment and the result is False.
                        If bProposedMatch Then

                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                            oPayment.MATCH_HowMatched = "Avstemt OCR"

                            SpecialMatch_SpBk1Portefolje = True

                        ElseIf bAllMatched Then

                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched
                            oPayment.MATCH_HowMatched = "Delavstemt OCR"

                            SpecialMatch_SpBk1Portefolje = True

                        Else
                            oPayment.MATCH_Undo()
                            SpecialMatch_SpBk1Portefolje = False
                        End If


                    End If


                ' Same flow as IXDEDOR_OCR but without the shortcut for ids that start with 8, so
                ' every invoice with a Saksnr goes through both queries.
                Case "CONFIDE_OCR"
                    'Could also be used for other customers
                    'MONO-match against OCR, then proposed match against Saksnr but with the same name
                    If vb_Utils.IsOCR(oPayment.PayCode) Then

                        bAllMatched = False
                        bProposedMatch = True

                        sSpecialSQL = bb_utils.GetSQLFromName(1, "CONFIDE_OCR", 1, 5)

                        For Each oInvoice In oPayment.Invoices
                            ' Only sTmpInvoiceNo is reset per invoice here; no invoice is accepted
                            ' without a lookup, so there is no per-invoice matched flag to clear.
                            sTmpInvoiceNo = ""

                            If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then

                                ' A 16-character id that starts with 8 is sliced like any other.
                                ' An 8-prefixed id of another length is skipped here, whereas
                                ' IXDEDOR_OCR would have matched it directly.
                                If oInvoice.Unique_Id.Length = 16 Then
                                    'Start with 9, try to extract Saksnr.
                                    '-------------------------------------
                                    sTmpInvoiceNo = oInvoice.Unique_Id.Substring(2, 11)
                                    ' Same slice as in IXDEDOR_OCR: characters 3 to 13, with the
                                    ' leading zeros removed.
                                    sTmpInvoiceNo = vb_Utils.RemoveLeadingCharacters(sTmpInvoiceNo, "0")

                                End If
                            End If

                            ' An invoice without a 16-character id cannot be looked up, so it
                            ' rules out the Matched status, while the other invoices can still
                            ' give PartlyMatched.
                            If vb_Utils.EmptyString(sTmpInvoiceNo) Then
                                bProposedMatch = False
                                Continue For
                            End If

                            'We have some kind of SaksNr.
                            'Try to find customer by this number
                            'Replace wildcard for ID in SQL
                            sSQL = sMySQL.Replace("BB_InvoiceIdentifier", DoubleSqlQuotes(sTmpInvoiceNo))

                            '=============================

                            oMyERPDal.SQL = sSQL

                            lCounter = 0

                            ' As in IXDEDOR_OCR, lCounter only records whether sMySQL returned any
                            ' row; a single hit is enough to mark the invoice with the duplicate
                            ' freetext and skip the second query.
                            If oMyERPDal.Reader_Execute(-1) Then
                                If oMyERPDal.Reader_HasRows Then
                                    lCounter = lCounter + 1
                                End If
                            End If

                            If lCounter > 0 Then
                                'More than one customer are written off. We must not connect the payment
                                bProposedMatch = False
                                oFreetext = oInvoice.Freetexts.Add("")
                                oFreetext.Qualifier = 3
                                oFreetext.Text = "DUBLETT BGR/OSL: " & oInvoice.Unique_Id.Trim
                            End If
                            '=============================

                            If lCounter = 0 Then

                                sSQL = sSpecialSQL.Replace("BB_InvoiceIdentifier", DoubleSqlQuotes(sTmpInvoiceNo))

                                oMyERPDal.SQL = sSQL

                                lCounter = 0

                                ' ReadRecord positions on the first row of the CONFIDE_OCR query
                                ' so Sak_Nr and Sak_DebNr can be read; any further rows are
                                ' ignored.
                                If oMyERPDal.Reader_Execute(-1) Then
                                    If oMyERPDal.Reader_HasRows Then
                                        oMyERPDal.Reader_ReadRecord()
                                        lCounter = lCounter + 1
                                    End If
                                End If

                                If lCounter > 0 Then
                                    'Only one customer are written off. Connect the payment
                                    bAllMatched = True
                                    oInvoice.MATCH_Matched = True
                                    oInvoice.MATCH_ID = oInvoice.Unique_Id
                                    oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                    'Be sure we extract the info about Customer and Invoice
                                    If sSQL.Contains("Sak_Nr") Then oInvoice.InvoiceNo = oMyERPDal.Reader_GetString("Sak_Nr", True)
                                    If sSQL.Contains("Sak_DebNr") Then oInvoice.CustomerNo = oMyERPDal.Reader_GetString("Sak_DebNr", True)

                                Else
                                    'Not unique, can not extract name
                                    bProposedMatch = False
                                End If
                            End If
                        Next oInvoice

                        ' Example: with two invoices, one with a hit only in the CONFIDE_OCR query
                        ' and one with a hit in sMySQL, bAllMatched is True and bProposedMatch
                        ' False, so the payment becomes PartlyMatched with the text Delavstemt
                        ' OCR.
                        If bProposedMatch Then

                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                            oPayment.MATCH_HowMatched = "Avstemt OCR"

                            SpecialMatch_SpBk1Portefolje = True

                        ElseIf bAllMatched Then

                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched
                            oPayment.MATCH_HowMatched = "Delavstemt OCR"

                            SpecialMatch_SpBk1Portefolje = True

                        Else
                            oPayment.MATCH_Undo()
                            SpecialMatch_SpBk1Portefolje = False
                        End If


                    End If

                ' Looks each extracted number up with sMySQL on its own ERP connection, then
                ' follows every returned case row with the OBTAFEN_SPECIFICATION query. It adds a
                ' new invoice for each specification found, and the payment's original invoices
                ' are then taken out of the final set. SpecialMark is set for one fixed receiving
                ' account before any lookup, and again whenever any specification is found.
                Case "OBTAFEN_FAKTURAUTSTEDER"
                    'Could also be used for other customers
                    'Use SQLS
                    'MATCH-name: OBTAFEN_FAKTURAUTSTEDER
                    If oPayment.E_Account = "90011333434" Then
                        'Spesial have to fetch SaksNo/Fakturaref
                        oPayment.SpecialMark = True  'Use special mark to get Saksnr / Fakturaref special
                    End If
                    ' Candidate extraction needs at least one description row; with an empty
                    ' aInvDesc nothing is looked up, bMatch stays False and MATCH_Reset runs
                    ' below.
                    If Not vb_Utils.Array_IsEmpty(aInvDesc) Then
                        'Run thru all description fields to find possible match on invoice
                        lCounter = 0
                        ' Column 0 is skipped here; in the OBTAFEN_SAK rules it holds the KID
                        ' flag.
                        For lCounter = 1 To UBound(aInvDesc, 2)
                            ' Each non-empty description of the requested type goes to
                            ' MATCH_ExtractInvoiceNo in turn, with MATCH_NoOfLeadingZeros set back
                            ' to 0 before each call. The candidates it yields are then walked by
                            ' position with MATCH_FirstInvoice and MATCH_NextInvoice.
                            If Len(aInvDesc(iDescriptionType, lCounter)) > 0 Then
                                oPayment.MATCH_NoOfLeadingZeros = 0
                                oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, lCounter)
                                oPayment.MATCH_ExtractInvoiceNo("")
                            End If
                        Next lCounter

                        oPayment.MATCH_FirstInvoice()

                        ' The ERP definitions are fetched only when there is something to look up;
                        ' with no candidates the loop below does not run, so the empty sSpecialSQL
                        ' is never used.
                        If oPayment.MATCH_PossibleNumberOfInvoices > 0 Then

                            'Find the filter and run if for each invoice
                            aAccountsArray = bb_utils.GetERPDBInfo(lSPCompany_ID, 5, -1)
                            sSpecialSQL = ""
                            ' The follow-up query is the ERP entry whose column 4 is named
                            ' OBTAFEN_SPECIFICATION; column 0 of that entry holds its SQL. If no
                            ' entry has that name, the sub-query stays empty.
                            For lCounter = 0 To aAccountsArray.GetUpperBound(2)
                                If aAccountsArray(0, 4, lCounter) = "OBTAFEN_SPECIFICATION" Then
                                    sSpecialSQL = aAccountsArray(0, 0, lCounter)
                                    Exit For
                                End If
                            Next lCounter
                        End If
                        ' Runs one query per extracted candidate. The loop does not run when
                        ' nothing was extracted.
                        ' bMatch is set by any row that finds a specification. bOKName
                        ' stays True only while every row of every candidate has found one.
                        bMatch = False
                        bOKName = True
                        For lCounter = 1 To oPayment.MATCH_PossibleNumberOfInvoices

                            ' The connections from the previous candidate are closed first, so at
                            ' most one pair of private DAL objects is open at a time. The shared
                            ' oMyERPDal is not used by this rule.
                            If Not oDal1 Is Nothing Then
                                oDal1.Close()
                                oDal1 = Nothing
                            End If
                            If Not oDal2 Is Nothing Then
                                oDal2.Close()
                                oDal2 = Nothing
                            End If

                            '- Create a new DAL object
                            oDal1 = New valdeNia.DAL

                            ' Connect to database
                            oDal1.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
                            oDal1.Company_ID = lSPCompany_ID
                            oDal1.DBProfile_ID = oClient.DBProfile_ID
                            ' Profile 99 on the client is replaced by profile 1 for this
                            ' connection, and any other profile is used as it is. The assignment
                            ' just above is always overwritten by this If.
                            If oClient.DBProfile_ID = 99 Then
                                oDal1.DBProfile_ID = 1
                            Else
                                oDal1.DBProfile_ID = oClient.DBProfile_ID
                            End If

                            ' A failed connection throws with the DAL's message; the Catch block
                            ' then closes whichever DAL objects are open and rethrows.
                            If oDal1.ConnectToDB() = False Then
                                Throw New Exception(oDal1.ErrorMessage)
                            End If

                            'Recreate the SQL because we need to run replace again, for each invoice
                            '----------------------------------------------------------------------

                            ' BB_InvoiceIdentifier
                            sSQL = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", DoubleSqlQuotes(Trim(oPayment.MATCH_InvoiceNumber)), 1, -1, CompareMethod.Text)
                            ' BB_Amount
                            sSQL = Replace(sSQL, "BB_Amount", Trim$(Str(oPayment.MON_InvoiceAmount)), 1, -1, CompareMethod.Text)
                            ' BB_AccountNo
                            sSQL = Replace(sSQL, "BB_AccountNo", DoubleSqlQuotes(oPayment.E_Account.Trim), 1, -1, CompareMethod.Text)

                            '- Execute SQL query
                            oDal1.SQL = sSQL
                            ' The template is upper-cased before substitution, so placeholders in
                            ' any case are found, and the Replace calls compare case-insensitively
                            ' while the substituted values keep their own case. BB_Amount gets the
                            ' raw MON_InvoiceAmount, unquoted and not divided: 12500 stays 12500
                            ' once Trim$ removes the leading space that Str adds. BB_AccountNo
                            ' gets the trimmed receiving account with its quotes doubled.
                            If oDal1.Reader_Execute(-1) Then
                                ' The second DAL is opened only for a candidate whose first query
                                ' returned rows, and it runs the specification query for each of
                                ' those rows while oDal1 keeps its reader open.
                                If oDal1.Reader_HasRows Then

                                    'must create a new object to avoid flushing the first
                                    oDal2 = New valdeNia.DAL

                                    ' Connect to database
                                    oDal2.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
                                    oDal2.Company_ID = lSPCompany_ID
                                    oDal2.DBProfile_ID = oClient.DBProfile_ID
                                    If oClient.DBProfile_ID = 99 Then
                                        oDal2.DBProfile_ID = 1
                                    Else
                                        oDal2.DBProfile_ID = oClient.DBProfile_ID
                                    End If

                                    If oDal2.ConnectToDB() = False Then
                                        Throw New Exception(oDal2.ErrorMessage)
                                    End If

                                    ' Every row of the first query is treated as a separate case;
                                    ' bInvoiceMatched tells whether this row produced a new
                                    ' invoice.
                                    Do While oDal1.Reader_ReadRecord()

                                        bInvoiceMatched = False

                                        If Not vb_Utils.EmptyString(oDal1.Reader_GetString("Saksnr", True)) Then

                                            ' These String.Replace calls are case-sensitive,
                                            ' unlike the Replace calls on the main query, so the
                                            ' specification SQL must spell BB_InvoiceIdentifier,
                                            ' BB_ID and BB_Amount exactly. Saksnr, Id and
                                            ' BBRET_AMOUNT come from the current row of oDal1, and
                                            ' here the amount is quoted.
                                            sSubSQL = sSpecialSQL.Replace("BB_InvoiceIdentifier", DoubleSqlQuotes(oDal1.Reader_GetString("Saksnr", True)))
                                            sSubSQL = sSubSQL.Replace("BB_ID", DoubleSqlQuotes(oDal1.Reader_GetString("Id", True)))
                                            sSubSQL = sSubSQL.Replace("BB_Amount", DoubleSqlQuotes(oDal1.Reader_GetString("BBRET_AMOUNT", True)))

                                            oDal2.SQL = sSubSQL
                                            ' Only the first row of the specification query is
                                            ' used, so each case row adds at most one new invoice.
                                            If oDal2.Reader_Execute(-1) Then
                                                If oDal2.Reader_HasRows Then
                                                    bMatch = True
                                                    bInvoiceMatched = True
                                                    oDal2.Reader_ReadRecord()

                                                    'create the invoiceobject (payload)

                                                    oInvoice = oPayment.Invoices.Add("")
                                                    ' CDbl converts the specification's BBRET_Amount
                                                    ' text, and the same value goes into the invoice,
                                                    ' transferred and account amounts. CustomerNo and
                                                    ' InvoiceNo come from the specification, but MyField
                                                    ' comes from the case row in oDal1.
                                                    oInvoice.MON_InvoiceAmount = CDbl(oDal2.Reader_GetString("BBRET_Amount", True))
                                                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                                                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                                                    oInvoice.CustomerNo = oDal2.Reader_GetString("BBRET_CustomerNo", True)
                                                    oInvoice.InvoiceNo = oDal2.Reader_GetString("BBRET_InvoiceNo", True)
                                                    oInvoice.MyField = oDal1.Reader_GetString("BBRET_MyField", True)
                                                    ' MATCH_Original False with MATCH_Final True sets
                                                    ' the new invoice apart from the payment's own
                                                    ' invoices, which are made not final after the loop.
                                                    ' StatusCode 02 and the payment's VB_Profile are
                                                    ' copied onto every added invoice.
                                                    oInvoice.MATCH_Final = True
                                                    oInvoice.MATCH_Matched = True
                                                    oInvoice.MATCH_Original = False
                                                    oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                                    oInvoice.MATCH_ID = oDal2.Reader_GetString("BBRET_MatchID", True)
                                                    oInvoice.StatusCode = "02"
                                                    oInvoice.VB_Profile = oPayment.VB_Profile

                                                Else
                                                End If
                                            End If

                                        End If 'EmtyString
                                        ' A case row with an empty Saksnr or no specification
                                        ' clears bOKName. The freetext test looks at oDal1.SQL,
                                        ' which holds the upper-cased template, so a template
                                        ' naming BBRET_FreeText in any case passes. The text is
                                        ' added to the payment's first invoice, Item(1), whichever
                                        ' candidate it came from.
                                        If Not bInvoiceMatched Then
                                            bOKName = False
                                            If oDal1.SQL.Contains("BBRET_FREETEXT") Then
                                                oFreetext = oPayment.Invoices.Item(1).Freetexts.Add("")
                                                oFreetext.Qualifier = 3
                                                oFreetext.Text = oDal1.Reader_GetString("BBRET_FreeText", True)
                                            End If

                                        End If
                                    Loop

                                Else
                                End If
                            End If
                            ' The cursor moves to the next candidate whether or not this one
                            ' returned rows.
                            oPayment.MATCH_NextInvoice()
                        Next lCounter
                    End If
                    ' The last pair of connections is closed here, because the loop closes a pair
                    ' only at the start of the next pass.
                    If Not oDal1 Is Nothing Then
                        oDal1.Close()
                        oDal1 = Nothing
                    End If
                    If Not oDal2 Is Nothing Then
                        oDal2.Close()
                        oDal2 = Nothing
                    End If
                    ' Example: one case row with a specification and one without gives bMatch True
                    ' and bOKName False, so the payment is PartlyMatched and the module-level
                    ' bCheckMatchingTotals is turned off. If every case row found a specification,
                    ' the payment is Matched. Without any specification, MATCH_Reset runs and the
                    ' result stays False.
                    If bMatch Then
                        'Added 16.04.2019
                        oPayment.SpecialMark = True

                        'To be run here to avoind deep nested if's
                        For Each oInvoice In oPayment.Invoices
                            ' Marking the payment's original invoices as not final leaves only the
                            ' invoices added above in the final set.
                            If oInvoice.MATCH_Original Then oInvoice.MATCH_Final = False
                        Next oInvoice

                        SpecialMatch_SpBk1Portefolje = True
                        If bOKName Then
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                            oPayment.MATCH_HowMatched = "Avstemt Fakt.utsteder"
                        Else
                            bCheckMatchingTotals = False
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched
                            'if at least one match on a invoice in an multiple match case
                            oPayment.MATCH_HowMatched = "Delavstemt Fakt.utsteder"
                        End If
                    Else
                        oPayment.MATCH_Reset()
                    End If


                ' Checks each extracted candidate against the KID definitions by length and check
                ' digit, and looks every passing number up with oMyERPDal. It stores the returned
                ' ERP values on the payment's MATCH_ properties and leaves the match decision to
                ' MATCH_OnInvoiceNo.
                Case "OBTAFEN_KID"
                    If Not vb_Utils.Array_IsEmpty(aInvDesc) Then
                        'Run thru all desription fields to find possible match on invoice
                        lCounter = 0
                        For lCounter = 1 To UBound(aInvDesc, 2)
                            If Len(aInvDesc(iDescriptionType, lCounter)) > 0 Then
                                oPayment.MATCH_NoOfLeadingZeros = 0
                                oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, lCounter)
                                oPayment.MATCH_ExtractInvoiceNo("")
                            End If
                        Next lCounter

                        ' MATCH_FirstInvoice puts the cursor on the first candidate so that
                        ' MATCH_InvoiceNumber and MATCH_InvoiceIndex refer to it; the loop below
                        ' is empty when nothing was extracted.
                        oPayment.MATCH_FirstInvoice()

                        ' Each candidate is tested against every KID definition of the same
                        ' length. A definition that passes the length and check-digit tests
                        ' replaces MATCH_InvoiceNumber with its slice (a start or count of -1
                        ' keeps the whole number), so later definitions in this loop see the
                        ' shortened number.
                        For lCounter = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                            ' loop through all lenght-definitions for OCR/KID
                            For lIndex = 0 To UBound(aKIDDesc, 2)
                                ' only evaluate definitions equal to lenght of OCR
                                If Len(oPayment.MATCH_InvoiceNumber) = Val(aKIDDesc(0, lIndex)) Then
                                    ' The check digit is the last character, compared with the
                                    ' digit that AddCDV10digit or AddCDV11digit computes from all
                                    ' characters before it. For a 7-digit definition the first six
                                    ' characters are passed, and the seventh must equal the
                                    ' result.
                                    bCDVCorrect = False
                                    If Val(aKIDDesc(7, lIndex)) = 10 Then
                                        ' CDV-check with mod 10 for the current lenght-option
                                        If Right(oPayment.MATCH_InvoiceNumber, 1) = vb_Utils.AddCDV10digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, lIndex)) - 1)) Then
                                            bCDVCorrect = True
                                        End If
                                    Else
                                        If Right(oPayment.MATCH_InvoiceNumber, 1) = vb_Utils.AddCDV11digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, lIndex)) - 1)) Then
                                            bCDVCorrect = True
                                        End If
                                    End If

                                    If bCDVCorrect Then
                                        ' We have a winner
                                        ' Must send actual sequence of KIDNumber to GetCustomNew
                                        ' mid(OCRNo;start;No of KIDNumbers)
                                        If Not (aKIDDesc(5, lIndex) = "-1" Or aKIDDesc(6, lIndex) = "-1") Then
                                            ' Mid is 1-based: with start 3 and count 5, 12345678
                                            ' becomes 34567. Leading zeros of the kept part stay
                                            ' in place for this rule.
                                            oPayment.MATCH_InvoiceNumber = Mid(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(5, lIndex)), Val(aKIDDesc(6, lIndex)))
                                        End If

                                        ' BB_Amount is the payment amount divided by 100 inside
                                        ' quotes; Str adds a leading space for positive values, so
                                        ' 12500 becomes ' 125' in the SQL. The payment's
                                        ' MON_InvoiceAmount is used, not the invoice's.
                                        sSQL = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", DoubleSqlQuotes(Trim(oPayment.MATCH_InvoiceNumber)), 1, -1, CompareMethod.Text)
                                        sSQL = Replace(sSQL, "BB_Amount", "'" & Str(oPayment.MON_InvoiceAmount / 100) & "'", 1, -1, CompareMethod.Text)

                                        oMyERPDal.SQL = sSQL

                                        ' Reader_Execute with iArrayIndex and Reader_ReadERPRecord
                                        ' load the row into oMyERPDal's properties. A Reader_Count
                                        ' other than 1 stops reading, so an ambiguous hit copies
                                        ' nothing, and a failed execution throws with the
                                        ' LRSCommon text followed by the DAL error.
                                        If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                            Do While oMyERPDal.Reader_ReadERPRecord
                                                If oMyERPDal.Reader_Count = 1 Then
                                                    'Set the match_ properties used by GetCustomNew
                                                    'Update the Payment_object and the Invoice_object
                                                    oPayment.MATCH_InvoiceAmount = oPayment.Invoices.Item(Val(oPayment.MATCH_InvoiceIndex)).MON_InvoiceAmount
                                                    ' Each BBRET_ value is copied only when the original
                                                    ' sMySQL template names that column, checked
                                                    ' case-insensitively. MATCH_InvoiceAmount comes from
                                                    ' the payment invoice at MATCH_InvoiceIndex, which
                                                    ' is converted with Val.
                                                    If InStr(1, sMySQL, "BBRET_CustomerNo", CompareMethod.Text) > 0 Then
                                                        oPayment.MATCH_InvoiceCustomerNo = oMyERPDal.CustomerNo
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
                                                        oPayment.MATCH_ClientNo = oMyERPDal.ClientNo
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                        'Set the MyField from the match
                                                        oPayment.MATCH_MyField = oMyERPDal.MyField
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                        oPayment.MATCH_InvoiceERPName = oMyERPDal.Name
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_MatchID", CompareMethod.Text) > 0 Then
                                                        oPayment.MATCH_InvoiceMatchID = oMyERPDal.MatchID
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_AKontoID", CompareMethod.Text) > 0 Then
                                                        oPayment.MATCH_InvoiceAKontoID = oMyERPDal.AKontoID
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_GLID", CompareMethod.Text) > 0 Then
                                                        oPayment.MATCH_InvoiceGLAccount = oMyERPDal.GLID
                                                    End If

                                                Else
                                                    ' 04.02.2019 - drop the loop if we found multiple matches
                                                    Exit Do
                                                End If
                                            Loop
                                        Else
                                            Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                        End If

                                    End If
                                End If
                            Next lIndex
                            oPayment.MATCH_NextInvoice()
                        Next lCounter

                        ' With BBRET_ClientNo in the template, MATCH_OnInvoiceNo receives the
                        ' client's own ClientNo, otherwise an empty string; lRounding and the
                        ' other arguments are the same in both calls.
                        If vb.InStr(1, sMySQL, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
                            ' We have a ClientNo returned from SQL. Check if this is ok, KID matching (no name matching)
                            SpecialMatch_SpBk1Portefolje = oPayment.MATCH_OnInvoiceNo(True, oClient.ClientNo, False, lRounding, False)

                        Else
                            ' Will also match on amount
                            'Here we should not try to match on cleaning OCR
                            ' Just use the actual KID and ignore all special handling,
                            ' such as auto-adding leading zeros
                            'Alternatively we should check if control digit is correct when adding digit(s)
                            SpecialMatch_SpBk1Portefolje = oPayment.MATCH_OnInvoiceNo(True, "", False, lRounding, False)

                        End If
                    End If
                    ' The text is set only on success, and MATCH_Reset follows in either case.
                    ' When aInvDesc is empty only MATCH_Reset runs, and the result is False.
                    If SpecialMatch_SpBk1Portefolje Then
                        oPayment.MATCH_HowMatched = "Avstemt på KID"
                    End If
                    oPayment.MATCH_Reset()


                    'Added 21.01.2020
                Case "OBTAFEN_SAK", "OBTAFEN_FAKTURAREF"
                    'Could also be used for other customers
                    'Use SQLS
                    'MATCH-name: OBTAFEN_FAKTURAREF
                    'Spesial: Match on both invoice and Name
                    '---------------------------------------
                    If Not vb_Utils.Array_IsEmpty(aInvDesc) Then
                        'Run thru all description fields to find possible match on invoice
                        lCounter = 0
                        ' OBTAFEN_SAK and OBTAFEN_FAKTURAREF extract candidates, optionally
                        ' validate the number as a KID, and look every candidate up with
                        ' oMyERPDal. They then write at most one ERP row per payment invoice, and
                        ' AddressControl decides between a full and a proposed match.
                        For lCounter = 1 To UBound(aInvDesc, 2)
                            If Len(aInvDesc(iDescriptionType, lCounter)) > 0 Then
                                oPayment.MATCH_NoOfLeadingZeros = 0
                                oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, lCounter)
                                oPayment.MATCH_ExtractInvoiceNo("")
                            End If
                        Next lCounter

                        ' If nothing was extracted, or the KID check fails, bAllMatched and
                        ' bOneMatch keep their declared value False and the rule returns False.
                        If oPayment.MATCH_PossibleNumberOfInvoices > 0 Then

                            ' Column 0 of the description row, or the pattern flag from
                            ' extraction, turns on the KID check. It is applied once, to
                            ' MATCH_InvoiceNumber as it stands before MATCH_FirstInvoice is called
                            ' below, and the first definition that passes ends the search.
                            If aInvDesc(iDescriptionType, 0) = "True" Or oPayment.MATCH_ThisPatternIsKID = "True" Then
                                bCDVCorrect = False
                                ' loop through all lenght-definitions for OCR/KID
                                For lIndex = 0 To UBound(aKIDDesc, 2)
                                    ' only evaluate definitions equal to lenght of OCR
                                    ' In aKIDDesc, column 0 holds the KID length, columns 5 and 6
                                    ' the start and count of the part to keep, and column 7 the
                                    ' check-digit modulus: 10, or modulus 11 for any other value.
                                    If Len(oPayment.MATCH_InvoiceNumber) = Val(aKIDDesc(0, lIndex)) Then
                                        If Val(aKIDDesc(7, lIndex)) = 10 Then
                                            ' CDV-check with mod 10 for the current lenght-option
                                            If Right(oPayment.MATCH_InvoiceNumber, 1) = vb_Utils.AddCDV10digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, lIndex)) - 1)) Then
                                                bCDVCorrect = True
                                            End If
                                        Else
                                            If Right(oPayment.MATCH_InvoiceNumber, 1) = vb_Utils.AddCDV11digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, lIndex)) - 1)) Then
                                                bCDVCorrect = True
                                            End If
                                        End If

                                        If bCDVCorrect Then
                                            ' We have a winner
                                            ' Must send actual sequence of KIDNumber to GetCustomNew
                                            ' mid(OCRNo;start;No of KIDNumbers)
                                            If Not (aKIDDesc(5, lIndex) = "-1" Or aKIDDesc(6, lIndex) = "-1") Then
                                                ' The kept part loses its leading zeros: 0001234565
                                                ' with start 1 and count 9 gives 000123456, which is
                                                ' stored as 123456.
                                                oPayment.MATCH_InvoiceNumber = vb_Utils.RemoveLeadingCharacters(Mid(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(5, lIndex)), Val(aKIDDesc(6, lIndex))), "0")
                                            End If
                                            Exit For
                                        End If
                                    End If
                                Next lIndex
                            Else
                                ' Without the KID flag the extracted number is used as it is.
                                bCDVCorrect = True
                            End If

                            If bCDVCorrect Then
                                'Extract name

                                sNameOfCustomer = ""

                                If Len(Trim(oPayment.E_Name)) > 0 Then
                                    aNameAddress = Split(Trim(oPayment.E_Name), " ")
                                    sNameOfCustomer = UCase(CStr(aNameAddress(UBound(aNameAddress))))
                                    'Dont't match on AS, ANS or A/S or NUF or DA.

                                    If sNameOfCustomer = "AS" Or sNameOfCustomer = "A/S" Or sNameOfCustomer = "ANS" Or sNameOfCustomer = "NUF" Or sNameOfCustomer = "DA" Then
                                        sNameOfCustomer = ""
                                        For lIndex = 0 To UBound(aNameAddress) - 1
                                            sNameOfCustomer = sNameOfCustomer & " " & aNameAddress(lIndex)
                                        Next lIndex
                                        sNameOfCustomer = UCase(Trim(sNameOfCustomer))
                                    End If
                                End If

                                oPayment.MATCH_FirstInvoice()

                                ' bAllMatched starts True and is cleared by any payment invoice
                                ' that does not end with exactly one address-confirmed row;
                                ' bOneMatch is set by any invoice that gets written. iInvoiceIndex
                                ' -1 means no group is open yet.
                                bAllMatched = True
                                bOneMatch = False
                                iInvoiceIndex = -1

                                ' The loop runs one pass more than there are candidates.
                                ' Candidates for the same payment invoice share the counters, and
                                ' their result is written when MATCH_InvoiceIndex changes or in
                                ' the extra pass. Example with c1 and c2 for invoice 1 and c3 for
                                ' invoice 2: pass 1 opens invoice 1 and queries c1, pass 2 queries
                                ' c2, pass 3 writes invoice 1 and queries c3, and pass 4 writes
                                ' invoice 2 and exits.
                                For lCounter = 1 To oPayment.MATCH_PossibleNumberOfInvoices + 1

                                    If lCounter > oPayment.MATCH_PossibleNumberOfInvoices Then
                                        bContinue = True
                                    Else
                                        If oPayment.MATCH_InvoiceIndex = iInvoiceIndex Then
                                            bContinue = False
                                        Else
                                            If iInvoiceIndex = -1 Then
                                                bContinue = False
                                            Else
                                                bContinue = True
                                            End If
                                        End If
                                    End If

                                    If bContinue Then
                                        ' Exactly one address-confirmed row gives a full match
                                        ' with that row's invoice and customer numbers. Otherwise
                                        ' the payment cannot be fully matched, but a group that
                                        ' returned exactly one row in total is still written with
                                        ' that row's numbers. Example: 0 confirmed rows and 1 row
                                        ' written in total gives a proposed match, while 2 rows
                                        ' with none confirmed write nothing.
                                        If iNoOfMatchingVouchers = 1 Then
                                            oPayment.Invoices.Item(iInvoiceIndex).MATCH_Matched = True
                                            oPayment.Invoices.Item(iInvoiceIndex).MATCH_ID = sMatchID
                                            oPayment.Invoices.Item(iInvoiceIndex).InvoiceNo = sInvoiceNo
                                            oPayment.Invoices.Item(iInvoiceIndex).CustomerNo = sCustomerNo
                                            oPayment.Invoices.Item(iInvoiceIndex).MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                            oPayment.Invoices.Item(iInvoiceIndex).MATCH_ERPName = sERPName
                                            bOneMatch = True
                                        Else
                                            bAllMatched = False
                                            If lNoOfMatchingVouchers = 1 Then
                                                bOneMatch = True
                                                oPayment.Invoices.Item(iInvoiceIndex).MATCH_Matched = True
                                                oPayment.Invoices.Item(iInvoiceIndex).MATCH_ID = sMatchID
                                                oPayment.Invoices.Item(iInvoiceIndex).InvoiceNo = sTmpInvoiceNo
                                                oPayment.Invoices.Item(iInvoiceIndex).CustomerNo = sTmpCustomerNo
                                                oPayment.Invoices.Item(iInvoiceIndex).MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                                oPayment.Invoices.Item(iInvoiceIndex).MATCH_ERPName = sERPName
                                            Else
                                                'More no one matching invoice that exist
                                            End If
                                        End If
                                        'Reset object variabels
                                        lNoOfMatchingVouchers = 0
                                        ' The counters and stored numbers are cleared and the new
                                        ' group's index is recorded before the next candidate is
                                        ' queried.
                                        sTmpInvoiceNo = ""
                                        sERPName = ""
                                        sInvoiceNo = ""
                                        sCustomerNo = ""
                                        sTmpCustomerNo = ""
                                        iNoOfMatchingVouchers = 0
                                        iInvoiceIndex = oPayment.MATCH_InvoiceIndex
                                    End If

                                    ' In the extra pass nothing is queried; only the write step
                                    ' above runs.
                                    If lCounter > oPayment.MATCH_PossibleNumberOfInvoices Then
                                        Exit For
                                    End If

                                    iInvoiceIndex = oPayment.MATCH_InvoiceIndex

                                    ' BB_InvoiceIdentifier
                                    sSQL = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", DoubleSqlQuotes(Trim(oPayment.MATCH_InvoiceNumber)), 1, -1, CompareMethod.Text)
                                    ' BB_Amount
                                    sSQL = Replace(sSQL, "BB_Amount", "'" & Str(oPayment.MON_InvoiceAmount / 100) & "'", 1, -1, CompareMethod.Text)

                                    oMyERPDal.SQL = sSQL

                                    ' A failed execution throws. A Reader_Count other than 1 ends
                                    ' reading for this candidate, so an ambiguous lookup adds
                                    ' nothing to the group.
                                    If oMyERPDal.Reader_Execute(iArrayIndex) Then

                                        Do While oMyERPDal.Reader_ReadERPRecord
                                            If oMyERPDal.Reader_Count = 1 Then
                                                ' lNoOfMatchingVouchers counts every row returned
                                                ' for the group, while iNoOfMatchingVouchers counts
                                                ' only rows that AddressControl accepts; the sTmp
                                                ' values always hold the last row read.
                                                lNoOfMatchingVouchers = lNoOfMatchingVouchers + 1
                                                sTmpInvoiceNo = oMyERPDal.InvoiceNo
                                                sMatchID = oMyERPDal.MatchID
                                                sTmpCustomerNo = oMyERPDal.CustomerNo
                                                bOKAddress = False
                                                sName = ""
                                                sAddress = ""
                                                sZip = ""

                                                ' Name, address and zip are read only when the
                                                ' substituted SQL mentions their return column; any
                                                ' that are missing are passed to AddressControl as
                                                ' empty strings.
                                                If InStr(1, sSQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                    sName = oMyERPDal.Name
                                                End If
                                                If InStr(1, sSQL, "BBRET_Address", CompareMethod.Text) > 0 Then
                                                    sAddress = oMyERPDal.Address
                                                End If
                                                If InStr(1, sSQL, "BBRET_ZIP", CompareMethod.Text) > 0 Then
                                                    sZip = oMyERPDal.ZIP
                                                End If
                                                ' sERPName is taken from the ERP name in both
                                                ' branches, so a proposed match also carries the ERP
                                                ' name to the invoice.
                                                If AddressControl(oPayment, sName, sAddress, sZip, True, True, True, True) Then
                                                    sERPName = Trim(sName)
                                                    bNameFromClient = True
                                                    bOKAddress = True
                                                Else
                                                    sERPName = Trim(sName)
                                                End If
                                                If bOKAddress Then
                                                    sInvoiceNo = oMyERPDal.InvoiceNo
                                                    sCustomerNo = oMyERPDal.CustomerNo
                                                    iNoOfMatchingVouchers = iNoOfMatchingVouchers + 1

                                                    If iNoOfIterations > 1 Then
                                                        ' in old code, used by some customers, stop after first successful match
                                                        ' added control on iterations, to avoid endless loop
                                                        Exit For
                                                    End If
                                                End If
                                            Else
                                                ' 04.02.2019 - drop loop if we got multiple matches
                                                Exit Do
                                            End If
                                        Loop

                                    Else
                                        Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                    End If

                                    oPayment.MATCH_NextInvoice()
                                Next lCounter

                            End If
                        End If

                    End If
                    ' Only a confirmed match in every group gives Matched, with a text chosen by
                    ' the rule name; OBTAFEN_SAK gets the saksnr text.
                    If bAllMatched Then
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                        If UCase(sNameOfRule) = "OBTAFEN_FAKTURAREF" Then
                            oPayment.MATCH_HowMatched = "Avst. på fakt.ref. og navn"
                        Else
                            oPayment.MATCH_HowMatched = "Avst. på saksnr. og navn"
                        End If
                        SpecialMatch_SpBk1Portefolje = True
                    Else

                        'Added  06.06.2019 - If more than one invoice on the payment we don't allow the matche
                        If oPayment.Invoices.Count > 1 Then
                            ' With bOneMatch the payment becomes ProposedMatched and the result is
                            ' True; without it the result is False and no status is set here.
                            If bOneMatch Then
                                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                                If UCase(sNameOfRule) = "OBTAFEN_FAKTURAREF" Then
                                    oPayment.MATCH_HowMatched = "Forsl. på fakturaref., ikke navn"
                                Else
                                    oPayment.MATCH_HowMatched = "Forsl. på saksnr., ikke navn"
                                End If
                                SpecialMatch_SpBk1Portefolje = True
                            Else
                                SpecialMatch_SpBk1Portefolje = False
                            End If
                        Else

                            If bOneMatch Then
                                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                                If UCase(sNameOfRule) = "OBTAFEN_FAKTURAREF" Then
                                    oPayment.MATCH_HowMatched = "Forsl. fakturaref, ikke navn"
                                Else
                                    oPayment.MATCH_HowMatched = "Forsl. på saksnr., ikke navn"
                                End If
                                SpecialMatch_SpBk1Portefolje = True
                            Else
                                SpecialMatch_SpBk1Portefolje = False
                            End If

                        End If
                    End If
                    ' MATCH_Reset runs after the status and text have been set, for every outcome
                    ' of this rule.
                    oPayment.MATCH_Reset()

                ' Same flow as OBTAFEN_SAK and OBTAFEN_FAKTURAREF, but the client number from
                ' the query is also written to each matched invoice.
                Case "OBTAFEN_SAK_NY"
                    'Could also be used for other customers
                    'Use SQLS
                    'MATCH-name: OBTAFEN_SAK_NY
                    'Spesial: Accept Match on Saksnr, even if name doesn't match
                    If Not vb_Utils.Array_IsEmpty(aInvDesc) Then
                        'Run thru all description fields to find possible match on invoice
                        lCounter = 0
                        For lCounter = 1 To UBound(aInvDesc, 2)
                            If Len(aInvDesc(iDescriptionType, lCounter)) > 0 Then
                                oPayment.MATCH_NoOfLeadingZeros = 0
                                oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, lCounter)
                                oPayment.MATCH_ExtractInvoiceNo("")
                            End If
                        Next lCounter

                        ' As in OBTAFEN_SAK, nothing extracted or a failed KID check leaves both
                        ' flags False, so the rule returns False.
                        If oPayment.MATCH_PossibleNumberOfInvoices > 0 Then

                            If aInvDesc(iDescriptionType, 0) = "True" Or oPayment.MATCH_ThisPatternIsKID = "True" Then
                                ' loop through all lenght-definitions for OCR/KID
                                For lIndex = 0 To UBound(aKIDDesc, 2)
                                    ' only evaluate definitions equal to lenght of OCR
                                    bCDVCorrect = False
                                    ' bCDVCorrect is cleared before each definition here, so after
                                    ' the loop it is True only if the definition that ended the
                                    ' search passed; with no definition of the right length it
                                    ' ends False.
                                    If Len(oPayment.MATCH_InvoiceNumber) = Val(aKIDDesc(0, lIndex)) Then
                                        If Val(aKIDDesc(7, lIndex)) = 10 Then
                                            ' CDV-check with mod 10 for the current lenght-option
                                            If Right(oPayment.MATCH_InvoiceNumber, 1) = vb_Utils.AddCDV10digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, lIndex)) - 1)) Then
                                                bCDVCorrect = True
                                            End If
                                        Else
                                            If Right(oPayment.MATCH_InvoiceNumber, 1) = vb_Utils.AddCDV11digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, lIndex)) - 1)) Then
                                                bCDVCorrect = True
                                            End If
                                        End If

                                        If bCDVCorrect Then
                                            ' We have a winner
                                            ' Must send actual sequence of KIDNumber to GetCustomNew
                                            ' mid(OCRNo;start;No of KIDNumbers)
                                            If Not (aKIDDesc(5, lIndex) = "-1" Or aKIDDesc(6, lIndex) = "-1") Then
                                                oPayment.MATCH_InvoiceNumber = vb_Utils.RemoveLeadingCharacters(Mid(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(5, lIndex)), Val(aKIDDesc(6, lIndex))), "0")
                                            End If
                                            Exit For
                                        End If
                                    End If
                                Next lIndex
                            Else
                                bCDVCorrect = True
                            End If

                            If bCDVCorrect Then
                                'Extract name

                                sNameOfCustomer = ""

                                If Len(Trim(oPayment.E_Name)) > 0 Then
                                    aNameAddress = Split(Trim(oPayment.E_Name), " ")
                                    sNameOfCustomer = UCase(CStr(aNameAddress(UBound(aNameAddress))))
                                    'Dont't match on AS, ANS or A/S or NUF or DA.

                                    If sNameOfCustomer = "AS" Or sNameOfCustomer = "A/S" Or sNameOfCustomer = "ANS" Or sNameOfCustomer = "NUF" Or sNameOfCustomer = "DA" Then
                                        sNameOfCustomer = ""
                                        For lIndex = 0 To UBound(aNameAddress) - 1
                                            sNameOfCustomer = sNameOfCustomer & " " & aNameAddress(lIndex)
                                        Next lIndex
                                        sNameOfCustomer = UCase(Trim(sNameOfCustomer))
                                    End If
                                End If

                                oPayment.MATCH_FirstInvoice()

                                bAllMatched = True
                                bOneMatch = False
                                iInvoiceIndex = -1

                                ' Same commit-on-index-change loop as in OBTAFEN_SAK, with the
                                ' client number carried along with the invoice and customer
                                ' numbers.
                                For lCounter = 1 To oPayment.MATCH_PossibleNumberOfInvoices + 1

                                    If lCounter > oPayment.MATCH_PossibleNumberOfInvoices Then
                                        bContinue = True
                                    Else
                                        If oPayment.MATCH_InvoiceIndex = iInvoiceIndex Then
                                            bContinue = False
                                        Else
                                            If iInvoiceIndex = -1 Then
                                                bContinue = False
                                            Else
                                                bContinue = True
                                            End If
                                        End If
                                    End If

                                    If bContinue Then
                                        ' Besides the invoice and customer numbers, the client
                                        ' number of the confirmed row goes to MATCH_ClientNo; in
                                        ' the single-row fallback the client number of the last
                                        ' row read is used.
                                        If iNoOfMatchingVouchers = 1 Then
                                            oPayment.Invoices.Item(iInvoiceIndex).MATCH_Matched = True
                                            oPayment.Invoices.Item(iInvoiceIndex).MATCH_ID = sMatchID
                                            oPayment.Invoices.Item(iInvoiceIndex).InvoiceNo = sInvoiceNo
                                            oPayment.Invoices.Item(iInvoiceIndex).CustomerNo = sCustomerNo
                                            oPayment.Invoices.Item(iInvoiceIndex).MATCH_ClientNo = sClientNo
                                            oPayment.Invoices.Item(iInvoiceIndex).MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                            oPayment.Invoices.Item(iInvoiceIndex).MATCH_ERPName = sERPName
                                            bOneMatch = True
                                        Else
                                            bAllMatched = False
                                            If lNoOfMatchingVouchers = 1 Then
                                                bOneMatch = True
                                                oPayment.Invoices.Item(iInvoiceIndex).MATCH_Matched = True
                                                oPayment.Invoices.Item(iInvoiceIndex).MATCH_ID = sMatchID
                                                oPayment.Invoices.Item(iInvoiceIndex).InvoiceNo = sTmpInvoiceNo
                                                oPayment.Invoices.Item(iInvoiceIndex).CustomerNo = sTmpCustomerNo
                                                oPayment.Invoices.Item(iInvoiceIndex).MATCH_ClientNo = sTmpClientNo
                                                oPayment.Invoices.Item(iInvoiceIndex).MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                                oPayment.Invoices.Item(iInvoiceIndex).MATCH_ERPName = sERPName
                                            Else
                                                'More no one matching invoice that exist
                                            End If
                                        End If
                                        'Reset object variabels
                                        lNoOfMatchingVouchers = 0
                                        sTmpInvoiceNo = ""
                                        sERPName = ""
                                        sInvoiceNo = ""
                                        sCustomerNo = ""
                                        sClientNo = ""
                                        sTmpCustomerNo = ""
                                        sTmpClientNo = ""
                                        iNoOfMatchingVouchers = 0
                                        iInvoiceIndex = oPayment.MATCH_InvoiceIndex
                                    End If

                                    If lCounter > oPayment.MATCH_PossibleNumberOfInvoices Then
                                        Exit For
                                    End If

                                    iInvoiceIndex = oPayment.MATCH_InvoiceIndex

                                    ' BB_InvoiceIdentifier
                                    sSQL = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", DoubleSqlQuotes(Trim(oPayment.MATCH_InvoiceNumber)), 1, -1, CompareMethod.Text)
                                    ' BB_Amount
                                    sSQL = Replace(sSQL, "BB_Amount", "'" & Str(oPayment.MON_InvoiceAmount / 100) & "'", 1, -1, CompareMethod.Text)

                                    oMyERPDal.SQL = sSQL

                                    If oMyERPDal.Reader_Execute(iArrayIndex) Then

                                        Do While oMyERPDal.Reader_ReadERPRecord
                                            If oMyERPDal.Reader_Count = 1 Then
                                                lNoOfMatchingVouchers = lNoOfMatchingVouchers + 1
                                                sTmpInvoiceNo = oMyERPDal.InvoiceNo
                                                sMatchID = oMyERPDal.MatchID
                                                sTmpCustomerNo = oMyERPDal.CustomerNo
                                                ' sTmpClientNo is taken from every row and sClientNo
                                                ' only from rows that AddressControl accepts, the
                                                ' same pairing as kept for invoice and customer
                                                ' numbers.
                                                sTmpClientNo = oMyERPDal.ClientNo
                                                bOKAddress = False
                                                sName = ""
                                                sAddress = ""
                                                sZip = ""

                                                If InStr(1, sSQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                    sName = oMyERPDal.Name
                                                End If
                                                If InStr(1, sSQL, "BBRET_Address", CompareMethod.Text) > 0 Then
                                                    sAddress = oMyERPDal.Address
                                                End If
                                                If InStr(1, sSQL, "BBRET_ZIP", CompareMethod.Text) > 0 Then
                                                    sZip = oMyERPDal.ZIP
                                                End If
                                                If AddressControl(oPayment, sName, sAddress, sZip, True, True, True, True) Then
                                                    sERPName = Trim(sName)
                                                    bNameFromClient = True
                                                    bOKAddress = True
                                                Else
                                                    sERPName = Trim(sName)
                                                End If
                                                If bOKAddress Then
                                                    sInvoiceNo = oMyERPDal.InvoiceNo
                                                    sCustomerNo = oMyERPDal.CustomerNo
                                                    sClientNo = oMyERPDal.ClientNo
                                                    iNoOfMatchingVouchers = iNoOfMatchingVouchers + 1

                                                    If iNoOfIterations > 1 Then
                                                        ' in old code, used by some customers, stop after first successful match
                                                        ' added control on iterations, to avoid endless loop
                                                        Exit For
                                                    End If
                                                End If
                                            Else
                                                ' 04.02.2019 - drop loop if we got multiple matches
                                                Exit Do
                                            End If
                                        Loop

                                    Else
                                        Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                    End If

                                    oPayment.MATCH_NextInvoice()
                                Next lCounter

                            End If
                        End If
                    End If
                    ' sNameOfRule is OBTAFEN_SAK_NY here, so the saksnr status texts are the ones
                    ' that get used.
                    If bAllMatched Then
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                        If UCase(sNameOfRule) = "OBTAFEN_FAKTURAREF" Then
                            oPayment.MATCH_HowMatched = "Avst. på fakt.ref. og navn"
                        Else
                            oPayment.MATCH_HowMatched = "Avst. på saksnr. og navn"
                        End If
                        SpecialMatch_SpBk1Portefolje = True
                    Else

                        'Added  06.06.2019 - If more than one invoice on the payment we don't allow the matche
                        If oPayment.Invoices.Count > 1 Then
                            If bOneMatch Then
                                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                                If UCase(sNameOfRule) = "OBTAFEN_FAKTURAREF" Then
                                    oPayment.MATCH_HowMatched = "Forsl. på fakturaref., ikke navn"
                                Else
                                    oPayment.MATCH_HowMatched = "Forsl. på saksnr., ikke navn"
                                End If
                                SpecialMatch_SpBk1Portefolje = True
                            Else
                                SpecialMatch_SpBk1Portefolje = False
                            End If
                        Else

                            If bOneMatch Then
                                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                                If UCase(sNameOfRule) = "OBTAFEN_FAKTURAREF" Then
                                    oPayment.MATCH_HowMatched = "Forsl. fakturaref, ikke navn"
                                Else
                                    oPayment.MATCH_HowMatched = "Forsl. på saksnr., ikke navn"
                                End If
                                SpecialMatch_SpBk1Portefolje = True
                            Else
                                SpecialMatch_SpBk1Portefolje = False
                            End If

                        End If
                    End If
                    oPayment.MATCH_Reset()

                Case "OBTAFEN_KONTO"
                    'Match 1 voucher on amount only
                    'This solution does not mix with matching on OCR for some customers
                    'MUST make a new rule matching Both 'OCR' and 'Account and amount unique'
                    'One tailored solution reads all accounts/companies

                    'Added 30.01.2018
                    If oPayment.MATCH_Matched <> valdeNia.BabelFiles.MatchStatus.ProposedMatched Then
                        ' Only a payment with exactly one invoice and an 11-character trimmed
                        ' receiving account is considered, and only while it is not already
                        ' ProposedMatched. An account whose fifth character is 9 is skipped.
                        If oPayment.Invoices.Count = 1 Then
                            If Len(Trim(oPayment.E_Account)) = 11 Then
                                If Mid(oPayment.E_Account, 5, 1) = "9" Then
                                    'This one can not be matched on account, but on OCR-nr
                                    '-----------------------------------------------------
                                Else

                                    'Replace wildcard for Account in SQL
                                    sSQL = Replace(sMySQL, "BB_AccountNo", DoubleSqlQuotes(Trim(oPayment.E_Account)), 1, -1, CompareMethod.Text)

                                    ' BB_AccountNo is the only placeholder filled for this rule;
                                    ' the template is not upper-cased, and CompareMethod.Text
                                    ' makes the search case-insensitive.
                                    oMyERPDal.SQL = sSQL

                                    If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                        ' Each single-record read with both InvoiceNo and
                                        ' CustomerNo set overwrites the first invoice's match
                                        ' data, so when there are several such reads the last one
                                        ' stays. A read with Reader_Count other than 1 ends the
                                        ' loop.
                                        Do While oMyERPDal.Reader_ReadERPRecord
                                            If oMyERPDal.Reader_Count = 1 Then
                                                If oMyERPDal.InvoiceNo <> "" Then
                                                    If oMyERPDal.CustomerNo <> "" Then
                                                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched  'MUST be proposed - NOT Matched
                                                        oPayment.Invoices.Item(1).MATCH_Matched = True
                                                        oPayment.MATCH_HowMatched = "Forslagsavstemt på konto"

                                                        oPayment.Invoices.Item(1).MATCH_ID = oMyERPDal.MatchID
                                                        oPayment.Invoices.Item(1).InvoiceNo = oMyERPDal.InvoiceNo
                                                        oPayment.Invoices.Item(1).CustomerNo = oMyERPDal.CustomerNo
                                                        oPayment.Invoices.Item(1).MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                                    End If

                                                End If
                                            Else
                                                ' error fetching more than one record on compare
                                                ' must give more informative errormessages
                                                Exit Do
                                            End If
                                        Loop
                                    Else
                                        Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The result for this rule is False in every case, even after a proposed match
                    ' has been written; the proposal shows only through the MATCH_ fields.
                    SpecialMatch_SpBk1Portefolje = False

                Case "OBTAFEN_GARDAVEX_PAYMENT"
                    ' The lookup goes to MatchOnInvoiceID only when vb_Utils.RunTime() returns
                    ' True, otherwise the result stays False; no ERP definitions array is passed.
                    If vb_Utils.RunTime() Then
                        SpecialMatch_SpBk1Portefolje = MatchOnInvoiceID(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, lRounding, bUseAdjustments, aAdjustments, sSpecial, "", False, iArrayIndex, False, Nothing, False, False, "", 0, "")
                    End If

                Case "CONFIDE_EXCEL"
                    ' The definitions are loaded so the entry whose column 2 equals the rule name
                    ' can be found; UBound with dimension 3 reads the same last dimension as
                    ' GetUpperBound(2) above. If no entry matches, iArrayIndex keeps the caller's
                    ' value, and a new value reaches the caller because the parameter is ByRef.
                    aAccountsArray = bb_utils.GetERPDBInfo(lSPCompany_ID, 5, -1)

                    For lIndex = 0 To UBound(aAccountsArray, 3)
                        If aAccountsArray(0, 2, lIndex) = sNameOfRule Then
                            iArrayIndex = lIndex
                            Exit For
                        End If
                    Next lIndex

                    ' Unlike the GARDAVEX rule, this call passes the loaded definitions and has no
                    ' RunTime condition.
                    SpecialMatch_SpBk1Portefolje = MatchOnInvoiceID(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, lRounding, bUseAdjustments, aAdjustments, sSpecial, "", False, iArrayIndex, False, aAccountsArray, False, False, "", 0, "")

            End Select

        Catch ex As Exception
            ' The Catch resets the payment's matching, closes the private connections and throws a
            ' new exception with only the message, so the original exception type and stack trace
            ' do not reach the caller. The False assigned just before the throw is never returned.
            oPayment.MATCH_Reset()
            If Not oDal1 Is Nothing Then
                oDal1.Close()
                oDal1 = Nothing
            End If
            If Not oDal2 Is Nothing Then
                oDal2.Close()
                oDal2 = Nothing
            End If
            SpecialMatch_SpBk1Portefolje = False
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a quoted SQL literal: AB'C becomes
    ''' AB''C. Nothing is returned as Nothing. The amount placeholders in the main queries are built
    ''' with Str and do not pass through here.
    ''' </summary>
    Private Function DoubleSqlQuotes(ByVal sValue As String) As String
        If sValue Is Nothing Then
            Return sValue
        End If
        Return sValue.Replace("'", "''")
    End Function

End Module

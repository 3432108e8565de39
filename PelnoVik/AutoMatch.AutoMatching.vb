Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module AutoMatch

    ''' <summary>
    ''' Matches the payments of oBabelFiles automatically against the open items in the ERP
    ''' database. The company's ERP queries of iMatchType (1, automatic) are tried on each payment in
    ''' their Qorder: type 1 and 101 look the invoice numbers found in the payment's text up in the
    ''' ERP, type 2 matches the open items of the customer the payment points at, type 3 and 103 run
    ''' the special rule named in SpecialMatch. The first rule that matches decides. Type 5 updates
    ''' the ERP from each matched invoice, type 6 adds voucher numbers and type 10 runs once after the
    ''' matching. Payments already matched, RTV payments and, unless MATCH_MatchOCR or the query's
    ''' IncludeOCR is set, OCR payments are left as they are. With bCheckTotals the final invoices of
    ''' each payment must add up to its amount afterwards. Returns 1, or -1 with sErrorString set.
    ''' </summary>
    Public Function AutoMatching(ByRef oBabelFiles As valdeNia.BabelFiles, ByVal iFormat_ID As Short, ByVal iMatchType As Short, ByVal bShowProgress As Boolean, ByVal iIterations As Short, ByVal lCompanyNo As Integer, ByRef sErrorString As String, ByVal sSpecial As String, ByVal bCheckTotals As Boolean, ByVal bProposeOnly As Boolean) As Short
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oClient As valdeNia.Client = Nothing
        ' Indexed (profile, field, query). Query rows start at 1, and row 0 of a profile carries
        ' its DB profile in field 3. Fields read here: 0 SQL, 1 type, 2 rule name, 3 description
        ' group, 4 how-matched text, 6 rounding, 7 include OCR, 8 and 9 values for UpdateERP, 10
        ' use adjustments, 11 propose only. Flag fields count as set when they hold "True" or any
        ' nonzero number.
        Dim aERPArray(,,) As String
        ' These are cached between payments. aInvDesc, the adjustments and the discount values are
        ' reloaded only when the client ID changes, and aKIDDesc whenever the account changes.
        Dim aInvDesc(,) As String = Nothing
        Dim aKIDDesc(,) As String = Nothing
        Dim aAdjustments(,) As String = Nothing
        ' There is one DAL per profile row of aERPArray. Each is opened on first use, kept open
        ' across payments and closed in the Finally; type 10 later runs only on the ones that were
        ' opened.
        Dim aDals() As valdeNia.DAL
        Dim sOldAccount As String = Nothing
        ' -1 means no client is cached, so the next client found always reloads its descriptions,
        ' even if its ID equals that of the client before the gap.
        Dim iOldClient_ID As Integer = -1
        Dim sDiscountAccount As String = ""
        Dim lDiscountAccountType As Integer = 0
        Dim sDiscountText As String = ""
        Dim iProfile As Integer
        Dim iQuery As Integer
        Dim iType As Integer
        Dim sQuery As String
        Dim sNameOfRule As String
        Dim lRounding As Integer
        Dim bUseAdjustments As Boolean
        Dim bProposeMatch As Boolean
        Dim bMatched As Boolean
        ' This is set when the query loop of some payment reaches a type 6 row; the voucher
        ' numbers are then added once, after all payments.
        Dim bAddVoucherNo As Boolean = False
        Dim lCounter As Integer = 0
        Dim lTotal As Integer = 0

        sErrorString = ""
        ' This module-level flag is reset to True on every run. The final totals check is done
        ' only while it is still True, so code called during matching can switch it off for this
        ' run.
        bCheckMatchingTotals = True
        ' This module-level count goes up by one for each payment a rule matched in this run.
        lMatchedRecordsAffected = 0

        Try
            ' An empty setup means there is nothing to match. That counts as success, and the
            ' Finally still runs with aDals unset.
            aERPArray = bb_utils.GetERPDBInfo(lCompanyNo, iMatchType, -1)
            If Array_IsEmpty(aERPArray) Then
                Return 1
            End If
            ReDim aDals(UBound(aERPArray, 1))

            ' This first pass only counts payments, so progress can be a percentage over all
            ' batches of all files.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    lTotal = lTotal + oBatch.Payments.Count
                Next oBatch
            Next oBabelFile

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        lCounter = lCounter + 1
                        If bShowProgress And lTotal > 0 Then
                            ' The division is floating-point: the 3rd of 8 payments gives 37.5.
                            ' Payments skipped below still advance the counter, since the
                            ' increment comes before the skip.
                            Start.ProgressPos3(lCounter / lTotal * 100)
                        End If

                        ' Only the Matched status is skipped, so proposed or partly matched
                        ' payments are matched again.
                        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Or oPayment.ExtraD1 = "RTV" Then
                            Continue For
                        End If

                        ' The client, its patterns, adjustments and discount setup are read again
                        ' only when the receiving account changes.
                        If sOldAccount <> oPayment.I_Account Then
                            sOldAccount = oPayment.I_Account
                            ' The lookup uses the file's profile, format and file names along with
                            ' the account. A Nothing result is cached too, so the following
                            ' payments on the same account are skipped without another lookup.
                            oClient = Start.FindClient(oBabelFile.VB_Profile, iFormat_ID, oPayment.I_Account, oBabelFile.FilenameIn, oBabelFile.VB_FilenameInNo, False)
                            If oClient Is Nothing Then
                                iOldClient_ID = -1
                            Else
                                ' The KID patterns depend on the account as well as the client, so
                                ' they are reloaded on every account change; the setup below is
                                ' reloaded only when the client itself changes.
                                aKIDDesc = FindKIDDescription(lCompanyNo, oClient, oClient.Client_ID, oPayment.I_Account)
                                If oClient.Client_ID <> iOldClient_ID Then
                                    iOldClient_ID = oClient.Client_ID
                                    aInvDesc = FindDescription(lCompanyNo, oClient.Client_ID, oClient.DBProfile_ID)
                                    aAdjustments = bb_utils.GetAdjustments(lCompanyNo, CStr(oClient.Client_ID))
                                    sDiscountAccount = bb_utils.GetDiscountAccount(lCompanyNo, oClient.Client_ID)
                                    lDiscountAccountType = bb_utils.GetDiscountAccountType(lCompanyNo, oClient.Client_ID)
                                    sDiscountText = bb_utils.GetDiscountAccountText(lCompanyNo, oClient.Client_ID)
                                End If
                            End If
                        End If
                        If oClient Is Nothing Then
                            Continue For
                        End If

                        bMatched = False
                        ' Each payment starts unmatched. Profiles are tried in array order, and a
                        ' matched payment leaves this loop after the type 5 updates.
                        For iProfile = 0 To UBound(aERPArray, 1)
                            ' Profile 99 on the client uses every ERP profile of the company.
                            If Val(aERPArray(iProfile, 3, 0)) = oClient.DBProfile_ID Or oClient.DBProfile_ID = 99 Then
                                ' The DAL is created on first use and reused by every later
                                ' payment of this run. ERPClientNo is taken from the client of
                                ' that first payment only.
                                If aDals(iProfile) Is Nothing Then
                                    aDals(iProfile) = New valdeNia.DAL
                                    aDals(iProfile).TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
                                    aDals(iProfile).TypeOfMatching = valdeNia.DAL.MatchingType.Automatic
                                    aDals(iProfile).Company_ID = lCompanyNo
                                    aDals(iProfile).DBProfile_ID = Val(aERPArray(iProfile, 3, 0))
                                    aDals(iProfile).ERPClientNo = oClient.ClientNo
                                    aDals(iProfile).CreateArrayForReturnvalues(aERPArray)
                                    ' A failed connection aborts the whole run: the Catch returns
                                    ' -1 with the DAL's message, and the Finally closes the DALs
                                    ' opened so far.
                                    If Not aDals(iProfile).ConnectToDB() Then
                                        Throw New Exception(aDals(iProfile).ErrorMessage)
                                    End If
                                End If
                                ' MatchOnInvoiceID and MatchOnCustomer query the ERP through this
                                ' module-level DAL, so it must point at the current profile before
                                ' they are called.
                                oMyERPDal = aDals(iProfile)

                                ' Queries run in the order they have in the array; row 0 is the
                                ' profile row and is never run as a query.
                                For iQuery = 1 To UBound(aERPArray, 3)
                                    sQuery = aERPArray(iProfile, 0, iQuery)
                                    iType = Val(aERPArray(iProfile, 1, iQuery))
                                    If EmptyString(sQuery) Then Continue For
                                    ' An OCR payment skips only this rule, unless the files allow
                                    ' OCR matching or the query's field 7 is set; the other rules
                                    ' are still tried.
                                    If IsOCR(oPayment.PayCode) And Not oBabelFiles.MATCH_MatchOCR And Not (Val(aERPArray(iProfile, 7, iQuery)) <> 0 Or aERPArray(iProfile, 7, iQuery) = "True") Then
                                        Continue For
                                    End If
                                    sNameOfRule = aERPArray(iProfile, 2, iQuery)
                                    lRounding = Val(aERPArray(iProfile, 6, iQuery))
                                    bUseAdjustments = aERPArray(iProfile, 10, iQuery) = "True" Or Val(aERPArray(iProfile, 10, iQuery)) <> 0
                                    ' bProposeOnly forces propose-only on every rule; otherwise
                                    ' field 11 of the query decides.
                                    bProposeMatch = bProposeOnly Or aERPArray(iProfile, 11, iQuery) = "True" Or Val(aERPArray(iProfile, 11, iQuery)) <> 0

                                    Select Case iType
                                        Case MATCH_UniqueInvoice, MATCH_UniqueInvoiceAllClients
                                            ' Field 3 of the query row picks the pattern group in
                                            ' aInvDesc, and field 4 is passed as the rule name.
                                            ' Only type 101 passes bAllClients, which restricts
                                            ' the match by client number when the query returns
                                            ' BBRET_ClientNo.
                                            bMatched = MatchOnInvoiceID(oPayment, oClient, aInvDesc, aKIDDesc, sQuery, Val(aERPArray(iProfile, 3, iQuery)), lRounding, bUseAdjustments, aAdjustments, sSpecial, aERPArray(iProfile, 4, iQuery), bProposeMatch, iQuery, iType = MATCH_UniqueInvoiceAllClients)
                                        Case MATCH_UniqueCustomer
                                            ' bAllClients is left at False here, so
                                            ' MATCH_OnAccount is never restricted by client from
                                            ' this call.
                                            bMatched = MatchOnCustomer(oPayment, oClient, sQuery, iIterations, False, bUseAdjustments, aAdjustments, sSpecial, aERPArray(iProfile, 4, iQuery), bProposeMatch, iQuery)
                                        Case MATCH_SpecialMatch, MATCH_SpecialMatchAllClients
                                            ' The special rules get the discount setup but not
                                            ' bProposeMatch.
                                            bMatched = RunSpecialMatch(oPayment, oClient, aInvDesc, aKIDDesc, sQuery, Val(aERPArray(iProfile, 3, iQuery)), sNameOfRule, lRounding, iIterations, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iQuery)
                                        Case MATCH_AddVoucherNo
                                            ' Only a flag is set here. bMatched stays False, so
                                            ' the not-matched branch below runs for this row, as
                                            ' it does for types with no case here, such as 5 and
                                            ' 10.
                                            bAddVoucherNo = True
                                    End Select

                                    ' The first matching rule ends the query loop, so later rows
                                    ' of the profile, type 6 included, are not reached for this
                                    ' payment.
                                    If bMatched Then
                                        lMatchedRecordsAffected = lMatchedRecordsAffected + 1
                                        If EmptyString(oPayment.MATCH_HowMatched) Then
                                            ' Field 4 is used only when the rule left no
                                            ' how-matched text of its own.
                                            oPayment.MATCH_HowMatched = aERPArray(iProfile, 4, iQuery)
                                        End If
                                        Exit For
                                    ElseIf oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
                                        ' A rule that did not match leaves nothing behind for the next.
                                        oPayment.MATCH_Undo()
                                        oPayment.MATCH_Reset()
                                    Else
                                        ' Partly or proposed matched: kept for manual matching.
                                        Exit For
                                    End If
                                Next iQuery

                                ' Type 5 writes what the ERP should learn from each matched invoice.
                                If bMatched Then
                                    ' Every type 5 query of the profile runs, once for each
                                    ' invoice that is both final and matched. A partly or proposed
                                    ' matched payment reaches this point with bMatched False, so
                                    ' it gets no updates, and the profile loop goes on.
                                    For iQuery = 1 To UBound(aERPArray, 3)
                                        If Val(aERPArray(iProfile, 1, iQuery)) = MATCH_UpdateERP And Not EmptyString(aERPArray(iProfile, 0, iQuery)) Then
                                            For Each oInvoice In oPayment.Invoices
                                                If oInvoice.MATCH_Final And oInvoice.MATCH_Matched Then
                                                    ' Field 8 is passed both as a flag (above zero) and
                                                    ' as its value, field 9 as a number, and field 2 as
                                                    ' the rule name.
                                                    UpdateERP(oPayment, oInvoice, oClient, aERPArray(iProfile, 0, iQuery), aERPArray(iProfile, 2, iQuery), Val(aERPArray(iProfile, 8, iQuery)) > 0, Val(aERPArray(iProfile, 8, iQuery)), Val(aERPArray(iProfile, 9, iQuery)))
                                                End If
                                            Next oInvoice
                                        End If
                                    Next iQuery
                                    ' Leaving the profile loop means a client on profile 99 is
                                    ' matched by at most one profile.
                                    Exit For
                                End If
                            End If
                        Next iProfile
                    Next oPayment
                Next oBatch
            Next oBabelFile

            ' Type 10 runs once, after all payments.
            For iProfile = 0 To UBound(aERPArray, 1)
                ' Each type 10 query runs once, in order, and only for profiles whose DAL was
                ' opened, that is, profiles that at least one payment with a client reached.
                For iQuery = 1 To UBound(aERPArray, 3)
                    If Val(aERPArray(iProfile, 1, iQuery)) = MATCH_RunSQLAfterMatching And Not aDals(iProfile) Is Nothing Then
                        aDals(iProfile).SQL = aERPArray(iProfile, 0, iQuery)
                        If Not aDals(iProfile).ExecuteNonQuery() Then
                            ' A failure here aborts the rest, so voucher numbers and the totals
                            ' check are skipped and -1 is returned.
                            Throw New Exception(LRSCommon(45002) & vbCrLf & aDals(iProfile).ErrorMessage)
                        End If
                    End If
                Next iQuery
            Next iProfile

            If bAddVoucherNo Then
                ' Voucher numbers are added after the type 10 queries, for all payments in all
                ' files.
                AddVoucherOnAllPayments(oBabelFiles, iFormat_ID, lCompanyNo)
            End If

            If bCheckTotals And bCheckMatchingTotals Then
                ' The totals are checked after the vouchers were added. A difference turns the
                ' whole run into -1, but the matches already made stay on the payments.
                If Not bb_utils.CheckForDifferenceInMatching(oBabelFiles) Then
                    Throw New Exception("AutoMatching: the matched invoices of a payment do not add up to its amount.")
                End If
            End If

            AutoMatching = 1

        Catch ex As Exception
            ' The Catch undoes nothing, so payments matched before the failure keep their
            ' matching.
            sErrorString = ex.Message
            AutoMatching = -1
        Finally
            ' aDals is still Nothing when the setup was empty, because the ReDim had not run.
            If Not aDals Is Nothing Then
                For iProfile = 0 To UBound(aDals)
                    If Not aDals(iProfile) Is Nothing Then
                        aDals(iProfile).Close()
                    End If
                Next iProfile
            End If
            ' The connection is cleared so no closed DAL is left behind. MatchOnInvoiceID or
            ' MatchOnCustomer called from elsewhere then needs SetConnectionToERPForMatching
            ' first.
            oMyERPDal = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs the special rule sNameOfRule through the SpecialMatch function that knows it.
    ''' </summary>
    Private Function RunSpecialMatch(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef aInvDesc(,) As String, ByRef aKIDDesc(,) As String, ByRef sMySQL As String, ByVal iDescriptionType As Short, ByVal sNameOfRule As String, ByVal lRounding As Integer, ByVal iIterations As Short, ByVal bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Integer, ByVal sDiscountText As String, ByVal sSpecial As String, ByVal iArrayIndex As Integer) As Boolean
        ' Any nonzero status counts as split; the flag is passed on to every handler.
        Dim bFreetextSplitted As Boolean = oPayment.StatusSplittedFreetext <> 0

        ' UCase makes the rule names case-insensitive. Every handler gets False as its eighth
        ' argument.
        Select Case UCase(sNameOfRule)
            Case "GALRIVEL_KID", "AKTIV_KONTO", "AKTIV_NAV", "AKTIV_SAK_NY"
                Return SpecialMatch_BelsaTra(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "ALNETRO_PREPAY", "VC_NETTINGINN", "VC_NETTINGUT"
                Return SpecialMatch_Alnetro(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "DRADERA_AGRESSO_KID", "DRADERA_MYSOFTKID", "DRADERA_AXAPTAKID"
                Return SpecialMatch_DRADERA(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "DALLELIN_TORSATIA"
                ' This handler is called without iArrayIndex, like SpecialMatch_OCRPredator below.
                Return SpecialMatch_Dallelin(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial)
            Case "GALRATOR_KONTO", "GALRATOR_LANENUMMER", "GALRATOR_KIDSAK"
                ' This handler takes an extra empty string before iArrayIndex.
                Return SpecialMatch_Galrator(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, "", iArrayIndex)
            Case "GARDAVEX_AF_KID", "GARDAVEX_OP_KID", "GARDAVEX_OP_KID_BELLEVEL", "GARDAVEX_AF_KRYSSKID", "GARDAVEX_AF_KRYSSKID_SYSAZA"
                Return SpecialMatch_Gardavex_AF(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "GARDAVEX_GALRATOR", "GARDAVEX_KID", "GARDAVEX_SAK", "GARDAVEX_FAKTURAREF", "GARDAVEX_SAK_NY", "GARDAVEX_KONTO"
                Return SpecialMatch_Gardavex_Inkasso(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "GARRATRO_SAMLE"
                Return SpecialMatch_Garratro(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "FENRATIA_NAME", "FENRATIA_ACCOUNT", "FENRATIA_GIVER", "FENRATIA_KID"
                Return SpecialMatch_NorskFenratia(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "GARDAVEXKID"
                ' This handler gets Nothing for both pattern arrays and for the adjustments.
                Return SpecialMatch_OCRPredator(oPayment, oClient, Nothing, Nothing, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, Nothing, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial)
            Case "QUAVEREL_KID", "QUAVEREL_PURRING"
                Return SpecialMatch_QUAVEREL(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "RALNEBEX_KID", "RALNEBEX_SE_SPARE", "RALNEBEX_SF_NAME", "RALNEBEX_NAME"
                Return SpecialMatch_Ralnebex(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "IXDEDOR_OCR", "CONFIDE_OCR", "OBTAFEN_FAKTURAUTSTEDER", "OBTAFEN_KID", "OBTAFEN_SAK", "OBTAFEN_FAKTURAREF", "OBTAFEN_SAK_NY", "OBTAFEN_KONTO", "OBTAFEN_GARDAVEX_PAYMENT", "CONFIDE_EXCEL"
                Return SpecialMatch_SpBk1Portefolje(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "SYVADEX_TERMIN", "PELBEVIA_TERMIN"
                Return SpecialMatch_Syvadex(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "KN_NAME", "KN_ACCOUNT", "KN_GIVER", "KN_KID"
                Return SpecialMatch_TalveNo(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "TORSATIA_EKKID", "TORSATIA_NY_EKKID", "NYTORSATIA_EKKID"
                Return SpecialMatch_Torsatia(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case "VELVIREL_PURRE"
                Return SpecialMatch_Velvirel(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
            Case Else
                ' The families whose rules are not listed by name go by the rule's prefix.
                If UCase(sNameOfRule) Like "FONDET*" Then
                    Return SpecialMatch_Fondet(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
                ElseIf UCase(sNameOfRule) Like "ZALTEVO*" Then
                    Return SpecialMatch_Zaltevo(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
                ElseIf UCase(sNameOfRule) Like "GARDAVEX_WCF*" Then
                    Return SpecialMatch_Gardavex_WCF(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, sNameOfRule, False, lRounding, iIterations, bFreetextSplitted, bUseAdjustments, aAdjustments, sDiscountAccount, lDiscountAccountType, sDiscountText, sSpecial, iArrayIndex)
                End If
        End Select
        ' An unknown rule name returns False, which AutoMatching treats as a rule that did not
        ' match.
        Return False

    End Function

    ''' <summary>
    ''' Hands the matching module a connection opened elsewhere (the Visma integration), so that
    ''' MatchOnInvoiceID and MatchOnCustomer read the ERP through it.
    ''' </summary>
    Public Function SetConnectionToERPForMatching(ByRef oDal As valdeNia.DAL) As Boolean
        oMyERPDal = oDal
        ' The result is True when a DAL was given; passing Nothing returns False and clears the
        ' module's connection.
        SetConnectionToERPForMatching = Not oMyERPDal Is Nothing
    End Function

    ''' <summary>
    ''' Finds the invoice numbers in the payment's text with the patterns of group iDescriptionType
    ''' in aInvDesc (index 1 and up), looks each up in the ERP with sMySQL (BB_InvoiceIdentifier is the
    ''' number) and keeps those that return one open item in the payment's currency. The payment is
    ''' matched when their amounts add up to its amount; a difference up to lRounding, or up to an
    ''' adjustment of the payment's currency when bUseAdjustments is set, is posted on the
    ''' adjustment's account. With bAllClients a found item of another client is marked unmatched.
    ''' With bProposeMatch the payment is only proposed matched.
    ''' </summary>
    Public Function MatchOnInvoiceID(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef aInvDesc(,) As String, ByRef aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Short, ByVal lRounding As Integer, ByVal bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, Optional ByVal sSpecial As String = "", Optional ByVal sNameOfRule As String = "", Optional ByVal bProposeMatch As Boolean = False, Optional ByVal iArrayIndex As Integer = -1, Optional ByVal bAllClients As Boolean = False, Optional ByVal aQueryArray(,,) As String = Nothing, Optional ByVal bMatchOnSplittedFreetext As Boolean = False, Optional ByVal bFreetextSplitted As Boolean = False, Optional ByVal sDiscountAccount As String = "", Optional ByVal lDiscountAccountType As Integer = 0, Optional ByVal sDiscountText As String = "") As Boolean
        Dim i As Integer
        Dim lNoOfInvoices As Integer
        Dim nSum As Double = 0
        Dim nDifference As Double
        Dim iAdjustment As Integer = -1
        Dim bReturnValue As Boolean = False

        ' Earlier candidates are cleared first, so every call starts from none, and the early
        ' returns leave the payment reset and unmatched.
        oPayment.MATCH_Reset()
        If Array_IsEmpty(aInvDesc) Then
            Return False
        End If
        ' iDescriptionType indexes the first dimension of aInvDesc, so a group beyond its bound
        ' gives no match.
        If iDescriptionType > UBound(aInvDesc, 1) Then
            Return False
        End If
        If Not aQueryArray Is Nothing Then
            ' This rebuilds the DAL's mapping of returned columns from aQueryArray before any
            ' query runs.
            oMyERPDal.CreateArrayForReturnvalues(aQueryArray)
        End If

        ' Patterns run from index 1. Every non-empty pattern of the group is applied in turn, and
        ' all the numbers extracted are collected on the payment, with leading zeros reset for
        ' each pattern.
        For i = 1 To UBound(aInvDesc, 2)
            If Len(aInvDesc(iDescriptionType, i)) > 0 Then
                oPayment.MATCH_NoOfLeadingZeros = 0
                oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, i)
                oPayment.MATCH_ExtractInvoiceNo("")
            End If
        Next i

        ' The count is read once, after all patterns. MATCH_FirstInvoice and MATCH_NextInvoice
        ' step through the candidates, so each query below is prepared while the payment stands on
        ' the current one.
        lNoOfInvoices = oPayment.MATCH_PossibleNumberOfInvoices
        oPayment.MATCH_FirstInvoice()
        For i = 1 To lNoOfInvoices
            ' Str always writes a point as decimal separator and a leading space for positive
            ' amounts, which Trim removes: 1250.5 becomes "1250.5".
            oMyERPDal.SQL = bb_utils.PrepareSQL(sMySQL, oPayment, oClient.ClientNo, Trim(Str(oPayment.MON_InvoiceAmount)), "", oClient.Name)
            If Not oMyERPDal.Reader_Execute(iArrayIndex) Then
                ' A failing query aborts this call and, through AutoMatching's Catch, the whole
                ' run.
                Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
            End If
            ' Only a unique open item counts; two hits on one number leave it out.
            If oMyERPDal.Reader_ReadERPRecord() Then
                ' The second read must find nothing, so exactly one row is required. Its currency
                ' must be the payment's, unless the DAL has no currency in use or the row's
                ' currency is empty.
                If Not oMyERPDal.Reader_ReadERPRecord() Then
                    If Not oMyERPDal.CurrencyInUse Or EmptyString(oMyERPDal.Currency) Or oMyERPDal.Currency = oPayment.MON_InvoiceCurrency Then
                        SetPossibleInvoice(oPayment, oMyERPDal)
                        ' Only accepted items are summed; a number with no hit, two hits or
                        ' another currency adds nothing.
                        nSum = nSum + oMyERPDal.Amount
                    End If
                End If
            End If
            ' The reader is closed after every candidate, whether or not a row was read.
            oMyERPDal.Reader_Close()
            oPayment.MATCH_NextInvoice()
        Next i

        ' No accepted item means no match. Example: payment 1000 with items 600 and 398 gives nSum
        ' 998 and nDifference 2; with lRounding 5, FindAdjustment returns the first adjustment of
        ' the currency and a possible invoice of 2 is added on its account. Math.Round rounds
        ' halves to even, so a difference of 0.5 counts as 0.
        If nSum <> 0 Then
            nDifference = Math.Round(oPayment.MON_InvoiceAmount - nSum, 0)
            If nDifference <> 0 Then
                iAdjustment = FindAdjustment(oPayment, aAdjustments, bUseAdjustments, nDifference, lRounding)
            End If
            If nDifference = 0 Or iAdjustment > -1 Then
                If iAdjustment > -1 Then
                    ' The difference is one more possible invoice, on the adjustment's account.
                    oPayment.MATCH_CreatePossibleInvoice()
                    ' Using the signed difference makes the candidates add up to the payment: it
                    ' is -3 when the items exceed the payment by 3.
                    oPayment.MATCH_InvoiceAmount = nDifference
                    oPayment.MATCH_InvoiceGLAccount = aAdjustments(3, iAdjustment)
                    oPayment.MATCH_Freetext = ReplaceBBText(aAdjustments(5, iAdjustment), oPayment)
                End If
                ' The client number is passed only when matching over all clients and the query
                ' returns BBRET_ClientNo, in any letter case; otherwise an empty string is passed.
                If bAllClients And InStr(1, sMySQL, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
                    bReturnValue = oPayment.MATCH_OnInvoiceNo(True, oClient.ClientNo, False, 0, False)
                Else
                    bReturnValue = oPayment.MATCH_OnInvoiceNo(True, "", False, 0, False)
                End If
                If bReturnValue Then
                    If bProposeMatch Then
                        ' This overrides whatever status MATCH_OnInvoiceNo set.
                        oPayment.MATCH_Matched = BabelFiles.MatchStatus.ProposedMatched
                    End If
                    ' This is set only on success; from AutoMatching it is field 4 of the query
                    ' row.
                    oPayment.MATCH_HowMatched = sNameOfRule
                End If
            End If
        End If

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Matches the payment against the open items sMySQL returns for it, normally those of the
    ''' customer its account or name points at: one item with the payment's amount, or one set of up
    ''' to iIterations further items adding up to it (MATCH_OnAccount). An exact adjustment of the
    ''' payment's currency lets the amount differ by the adjustment, posted on its account.
    ''' </summary>
    Public Function MatchOnCustomer(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByVal sMySQL As String, ByVal iIterations As Short, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, Optional ByVal sSpecial As String = "", Optional ByVal sNameOfRule As String = "", Optional ByVal bProposeMatch As Boolean = False, Optional ByVal iArrayIndex As Integer = -1, Optional ByVal bAllClients As Boolean = False) As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim nDeviation As Double = 0
        Dim nSum As Double = 0
        Dim iAdjustment As Integer = -1
        Dim i As Integer
        Dim bReturnValue As Boolean = False

        oPayment.MATCH_Reset()
        ' One query is run per payment, with the amount prepared as in MatchOnInvoiceID.
        oMyERPDal.SQL = bb_utils.PrepareSQL(sMySQL, oPayment, oClient.ClientNo, Trim(Str(oPayment.MON_InvoiceAmount)), "", oClient.Name)
        If Not oMyERPDal.Reader_Execute(iArrayIndex) Then
            Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
        End If
        Do While oMyERPDal.Reader_ReadERPRecord()
            ' Every row in the payment's currency, or with no currency, becomes a candidate; rows
            ' are not checked for duplicates.
            If Not oMyERPDal.CurrencyInUse Or EmptyString(oMyERPDal.Currency) Or oMyERPDal.Currency = oPayment.MON_InvoiceCurrency Then
                oPayment.MATCH_CreatePossibleInvoice()
                SetPossibleInvoice(oPayment, oMyERPDal)
            End If
        Loop
        oMyERPDal.Reader_Close()
        ' With no candidate the payment stays reset and unmatched.
        If oPayment.MATCH_PossibleNumberOfInvoices = 0 Then
            Return False
        End If

        ' An exact adjustment is the one deviation MATCH_OnAccount may try.
        If bUseAdjustments And Not Array_IsEmpty(aAdjustments) Then
            ' Only the first adjustment of the currency flagged as exact is used, and its amount
            ' is the only deviation offered; limit adjustments play no part here.
            For i = 0 To UBound(aAdjustments, 2)
                If aAdjustments(1, i) = oPayment.MON_InvoiceCurrency And (aAdjustments(2, i) = "True" Or Val(aAdjustments(2, i)) <> 0) Then
                    nDeviation = Val(aAdjustments(0, i))
                    iAdjustment = i
                    Exit For
                End If
            Next i
        End If

        If bAllClients And InStr(1, sMySQL, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
            bReturnValue = oPayment.MATCH_OnAccount(iIterations, oClient.ClientNo, nDeviation)
        Else
            bReturnValue = oPayment.MATCH_OnAccount(iIterations, "", nDeviation)
        End If

        If bReturnValue Then
            ' The final invoices are summed to find what MATCH_OnAccount left uncovered.
            For Each oInvoice In oPayment.Invoices
                If oInvoice.MATCH_Final Then
                    nSum = nSum + oInvoice.MON_InvoiceAmount
                End If
            Next oInvoice
            ' Example: a payment of 1000 matched by items of 950, with an exact adjustment of 50,
            ' leaves a rounded remainder of 50 that becomes a new GL invoice on the adjustment's
            ' account. Without an exact adjustment nothing is added, whatever the remainder.
            If iAdjustment > -1 And Math.Round(oPayment.MON_InvoiceAmount - nSum, 0) <> 0 Then
                oInvoice = oPayment.Invoices.Add()
                oInvoice.VB_Profile = oPayment.VB_Profile
                oInvoice.MON_InvoiceAmount = Math.Round(oPayment.MON_InvoiceAmount - nSum, 0)
                oInvoice.MATCH_ID = aAdjustments(3, iAdjustment)
                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                ' The added invoice is not original but is final and matched, so it counts with
                ' the final invoices, as the sum above does.
                oInvoice.MATCH_Original = False
                oInvoice.MATCH_Final = True
                oInvoice.MATCH_Matched = True
                oInvoice.StatusCode = "02"
                oFreetext = oInvoice.Freetexts.Add()
                oFreetext.Qualifier = 4
                ' The text is field 5 of the adjustment, passed through ReplaceBBText with the
                ' payment.
                oFreetext.Text = ReplaceBBText(aAdjustments(5, iAdjustment), oPayment)
            End If
            If bProposeMatch Then
                oPayment.MATCH_Matched = BabelFiles.MatchStatus.ProposedMatched
            End If
            oPayment.MATCH_HowMatched = sNameOfRule
        End If

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Fills the current possible invoice of oPayment from the ERP row oDal has read. Fields the
    ''' query does not return stay empty. Without BBRET_MatchID the invoice number identifies the
    ''' item.
    ''' </summary>
    Private Sub SetPossibleInvoice(ByRef oPayment As valdeNia.Payment, ByRef oDal As valdeNia.DAL)
        ' An empty ERP invoice number leaves the candidate's current number in place, such as the
        ' one extracted from the payment's text.
        If Not EmptyString(oDal.InvoiceNo) Then
            oPayment.MATCH_InvoiceNumber = oDal.InvoiceNo
        End If
        oPayment.MATCH_InvoiceAmount = oDal.Amount
        oPayment.MATCH_InvoiceCustomerNo = oDal.CustomerNo
        oPayment.MATCH_ClientNo = oDal.ClientNo
        oPayment.MATCH_Currency = oDal.Currency
        ' MatchID is preferred only when the query returns it and it is filled; otherwise the
        ' invoice number is the ID, even if it is empty.
        If oDal.MatchIDInUse And Not EmptyString(oDal.MatchID) Then
            oPayment.MATCH_InvoiceMatchID = oDal.MatchID
        Else
            oPayment.MATCH_InvoiceMatchID = oDal.InvoiceNo
        End If
        ' AKontoID here, and the discount below, are copied only when the query returns them;
        ' otherwise they are left untouched.
        If oDal.AkontoIDInUse Then
            oPayment.MATCH_InvoiceAKontoID = oDal.AKontoID
        End If
        ' These fields are copied even when empty.
        oPayment.MATCH_InvoiceGLAccount = oDal.GLID
        oPayment.MATCH_InvoiceERPName = oDal.Name
        oPayment.MATCH_MyField = oDal.MyField
        oPayment.MATCH_MyField2 = oDal.MyField2
        oPayment.MATCH_MyField3 = oDal.MyField3
        oPayment.MATCH_Freetext = oDal.Freetext
        If oDal.DiscountAmountInUse Then
            oPayment.MATCH_DiscountAmount = oDal.DiscountAmount
        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first adjustment of the payment's currency that allows nDifference
    ''' (exactly, or within its amount), -1 for none. lRounding allows a difference up to itself on
    ''' the first adjustment of the currency.
    ''' </summary>
    Private Function FindAdjustment(ByRef oPayment As valdeNia.Payment, ByRef aAdjustments(,) As String, ByVal bUseAdjustments As Boolean, ByVal nDifference As Double, ByVal lRounding As Integer) As Integer
        Dim i As Integer

        If Array_IsEmpty(aAdjustments) Then
            Return -1
        End If
        ' Rows are tried in order, and the first that allows the difference wins. Rows of other
        ' currencies are skipped, so without any row in the payment's currency even a difference
        ' within lRounding returns -1.
        For i = 0 To UBound(aAdjustments, 2)
            If aAdjustments(1, i) = oPayment.MON_InvoiceCurrency Then
                ' Rounding is checked before bUseAdjustments, so it works with adjustments
                ' switched off.
                If Math.Abs(nDifference) <= lRounding Then
                    Return i
                End If
                If bUseAdjustments Then
                    ' An exact row needs the size of the difference to equal its amount; a limit
                    ' row takes any difference up to its amount. Example with rows exact 50 and
                    ' limit 10 and lRounding 5: a difference of -50 gives row 0, 8 gives row 1,
                    ' and 20 gives -1.
                    If aAdjustments(2, i) = "True" Or Val(aAdjustments(2, i)) <> 0 Then
                        If Math.Abs(Math.Abs(nDifference) - Val(aAdjustments(0, i))) < 0.0001 Then Return i
                    ElseIf Math.Abs(nDifference) <= Val(aAdjustments(0, i)) Then
                        Return i
                    End If
                End If
            End If
        Next i
        Return -1
    End Function

    ''' <summary>
    ''' Settles the NORSK_FENRATIA lookups: aAccountArray holds lCount candidates as (0 Name, 1 ZIP,
    ''' 2 Adr2, 3 InvoiceNo, 4 MyField, 5 MatchID, 6 CustomerNo). One candidate matches the
    ''' payment's single invoice, proposed when bProposeMatch is set; several only leave notes of the
    ''' possible duplicates on the first final invoice.
    ''' </summary>
    Private Function NorskFenratiaFindCorrectItem(ByRef aAccountArray(,) As String, ByRef oPayment As valdeNia.Payment, ByVal lCount As Integer, ByVal bProposeMatch As Boolean, ByVal sHowMatched As String, ByVal bMatchedOnAmount As Boolean, Optional ByVal sSpecial As String = "") As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim i As Integer
        Dim sText As String
        Dim bMatched As Boolean = False

        ' With exactly one candidate, it is written onto the payment's only invoice. With several
        ' invoices none is changed, but the payment is still marked and True is returned.
        If lCount = 1 Then
            If oPayment.Invoices.Count = 1 Then
                For Each oInvoice In oPayment.Invoices
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                    ' A number already found by the amount match is kept; otherwise the
                    ' candidate's number replaces it.
                    If Not bMatchedOnAmount Or EmptyString(oInvoice.InvoiceNo) Then
                        oInvoice.InvoiceNo = aAccountArray(3, 0)
                    End If
                    If Not EmptyString(aAccountArray(4, 0)) Then
                        oInvoice.MyField = aAccountArray(4, 0)
                    End If
                    oInvoice.MATCH_ID = aAccountArray(5, 0)
                    oInvoice.CustomerNo = aAccountArray(6, 0)
                    ' CustomerNo-Name-ZIP-Adr2, empty parts left out.
                    sText = aAccountArray(6, 0)
                    For i = 0 To 2
                        If Not EmptyString(aAccountArray(i, 0)) Then
                            sText = sText & "-" & aAccountArray(i, 0)
                        End If
                    Next i
                    oInvoice.MATCH_ERPName = sText
                Next oInvoice
            End If
            If bProposeMatch Then
                oPayment.MATCH_Matched = BabelFiles.MatchStatus.ProposedMatched
            Else
                oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
            End If
            oPayment.MATCH_HowMatched = sHowMatched
            bMatched = True
        ElseIf lCount > 1 Then
            For Each oInvoice In oPayment.Invoices
                If oInvoice.MATCH_Final Then
                    oFreeText = oInvoice.Freetexts.Add()
                    oFreeText.Qualifier = 3
                    oFreeText.Text = "Mulig dublett funnet:"
                    For i = 0 To UBound(aAccountArray, 2)
                        oFreeText = oInvoice.Freetexts.Add()
                        oFreeText.Qualifier = 3
                        oFreeText.Text = Left(aAccountArray(6, i) & " " & aAccountArray(0, i) & " " & aAccountArray(1, i) & " " & aAccountArray(3, i), 40)
                    Next i
                    Exit For
                End If
            Next oInvoice
            bMatched = True
        End If

        ' The result is False only when lCount is zero or less.
        NorskFenratiaFindCorrectItem = bMatched

    End Function

End Module

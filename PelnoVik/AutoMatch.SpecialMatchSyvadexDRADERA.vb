' Implements two special matching rules for incoming payments; each takes the same long parameter
' list and returns True when it has set a match status on the payment. SpecialMatch_Syvadex
' handles forward-contract and currency-swap payments that carry exactly one invoice. It reads a
' currency code and amount from the invoice freetext, fetches a rate from the ERP through
' oMyERPDal, finds the payment's currency account in the profile, and adds booking invoices for
' the converted amount and any agio difference. SpecialMatch_DRADERA picks its strategy by rule
' name: KID matching for one client, KID lookups of MySoft or Axapta unique IDs, or an
' invoice-number lookup that compares summed open posts with each invoice amount. Both methods set
' oMyERPDal.SQL before each Reader_Execute and read the rows before the next query replaces it. On
' any exception both call MATCH_Reset on the payment and return False.
Imports valdeNia

Partial Module AutoMatch

    'XNET-223: Ny matchregel for terminhandel og valutaswap
    Private Function SpecialMatch_Syvadex(ByVal oPayment As Payment, ByVal oClient As Client, ByVal aInvDesc(,) As String, ByVal aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments(,) As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String, ByRef iArrayIndex As Integer) As Boolean
        Dim dValue As Double
        Dim dRate As Double
        Dim sGLAccount As String
        Dim bReturnValue As Boolean
        Dim bMatch As Boolean
        Dim sTmpSQL As String
        Dim oInvoice As Invoice = Nothing
        Dim oFileSetup As FileSetup = Nothing

        Try
            bReturnValue = False

            ' Only the two forward-contract rule names are handled here; any other rule name
            ' leaves bReturnValue False, so the payment is returned untouched.
            Select Case sNameOfRule

                Case "SYVADEX_TERMIN", "PELBEVIA_TERMIN"
                    'Terminhandel kan ha flere formater. Vi må derfor tilpasses hva som hentes ut av freetext og hva denne skal inneholde
                    Dim bTerminhandel As Boolean
                    Dim bCurrencyAccount As Boolean
                    Dim sTmpBeloep As String, sTermData As String, sTmpValutakode As String
                    Dim i As Integer

                    ' 14.11.2023
                    ' Egne parametre for agio, siden det IKKE betales MVA av agio.
                    Dim dAgioAmount As Double
                    Dim iPos As Integer
                    Dim sPelbeviaWinningsText As String
                    Dim sPelbeviaLossesText As String
                    Dim sPelbeviaWinningsGLAccount As String
                    Dim sPelbeviaLossesGLAccount As String
                    Dim iClientID As Integer
                    Dim aQuickPostingAccounts(,) As String
                    Dim oFreetext As Freetext
                    Dim oAccount As Account

                    bTerminhandel = False
                    bMatch = False

                    sTermData = ""
                    sPelbeviaWinningsGLAccount = ""
                    sPelbeviaLossesGLAccount = ""


                    ' skal fungere både for terminhandel og valutaswap
                    If oPayment.Invoices.Count = 1 Then
                        ' Innbetalingen må inneholde 1 faktura

                        ' Har en betaling med 1 faktura. Finn fakturateksten
                        ' skal ikke ta med tekst fra kreditnota
                        For Each oInvoice In oPayment.Invoices
                            ' Only freetexts of original invoices are joined, with no separator,
                            ' into sTermData; every later search and parse works on this one
                            ' string.
                            If oInvoice.MATCH_Original Then
                                For Each oFreetext In oInvoice.Freetexts
                                    sTermData = sTermData & oFreetext.Text
                                Next oFreetext
                            End If
                        Next oInvoice

                        ' Må finne formuleringene vi kan treffe på:
                        ' "Motverdi" og "VALUTATERMINKONTRAKT" eller "VALUTASWAP"

                        If InStr(1, sTermData, "Motverdi", CompareMethod.Text) > 0 Then
                            ' finnes både terminhandel og valutaswap
                            ' Terminhandel vil ha påfølgende tekst "VALUTATERMINKONTRAKT"
                            ' Valutaswap "VALUTASWAP"
                            If InStr(1, sTermData, "VALUTATERMINKONTRAKT", CompareMethod.Text) > 0 Then
                                bTerminhandel = True

                            ElseIf InStr(1, sTermData, "VALUTASWAP", CompareMethod.Text) > 0 Then
                                bTerminhandel = True

                            Else
                                bTerminhandel = False
                            End If
                        Else
                            bTerminhandel = False
                        End If

                        If bTerminhandel Then

                            ' Hent inn valutakode og beløp.
                            iPos = InStr(1, sTermData, "Motverdi", CompareMethod.Text)
                            iPos = iPos + 9
                            If Mid$(sTermData, iPos, 1) = " " Then
                                iPos = iPos + 1
                            End If

                            ' The currency code is taken as exactly three characters without
                            ' validation; it is later inserted into the rate query and compared
                            ' with the currency code of the profile's accounts.
                            sTmpValutakode = Mid$(sTermData, iPos, 3)
                            iPos = iPos + 3
                            If Mid$(sTermData, iPos, 1) = " " Then
                                iPos = iPos + 1
                            End If

                            ' Hent Beløpet
                            sTmpBeloep = ""
                            Dim iFromPos As Integer = 0
                            Dim iToPos As Integer = iPos

                            ' Remove everything behind word Konto
                            iFromPos = InStr(1, sTermData, "KONTO", CompareMethod.Text)
                            If iFromPos = 0 Then
                                iToPos = InStr(sTermData.ToUpper, "MOTVERDI")
                                iFromPos = InStr(sTermData.ToUpper, "ZENMETRO MARKETS")   'EN AV DE NYE MÅ FINNES
                            End If

                            ' When "KONTO" is present the scan starts at the amount after the
                            ' currency code, so every digit, dot and comma from there up to
                            ' "KONTO" is joined into the amount. Without it the scan runs from "MOTVERDI" to
                            ' "ZENMETRO MARKETS". If that phrase is missing too, the upper bound is 0,
                            ' the loop never runs and the payment is not matched.
                            For i = iToPos To iFromPos
                                If vbIsNumeric(Mid$(sTermData, i, 1), "0123456789.,") Then
                                    sTmpBeloep = sTmpBeloep & Mid$(sTermData, i, 1)
                                Else
                                    ' check at ikke den har slukt 'mellomrom'
                                End If
                            Next i

                            If Not EmptyString(sTmpBeloep) Then
                                ' Dots are removed before conversion and the result is scaled by
                                ' 100 and rounded to a whole number, so '1.500' becomes 1500 and
                                ' then dValue 150000. A collected string CDbl cannot convert, such
                                ' as one made only of commas, throws and ends in the Catch, which
                                ' resets the payment.
                                dValue = Math.Round(CDbl(Replace(Replace(sTmpBeloep, ".", ""), " ", "")) * 100, 0)
                                bTerminhandel = True
                            Else
                                bTerminhandel = False
                            End If

                            If bTerminhandel Then
                                ' The rule's SQL must contain BB_Currency and BB_ValueDate; the
                                ' currency code has single quotes doubled before insertion, and
                                ' the payment's DATE_Value is inserted as given.
                                sTmpSQL = Replace(sMySQL, "BB_Currency", Replace(sTmpValutakode, "'", "''"), , , CompareMethod.Text) ' Velger Valutakode og betalingsdato på fakturaen
                                sTmpSQL = Replace(sTmpSQL, "BB_ValueDate", oPayment.DATE_Value, , , CompareMethod.Text)

                                oMyERPDal.SQL = sTmpSQL
                                ' Only the first returned row is read, and its BBRET_CurrencyRate
                                ' is rounded to two decimals. No row means no rate and no match,
                                ' while a failed execute throws and is turned into a reset by the
                                ' Catch.
                                If oMyERPDal.Reader_Execute(-1) Then
                                    If oMyERPDal.Reader_HasRows = True Then
                                        Do While oMyERPDal.Reader_ReadRecord
                                            dRate = Math.Round(CDbl(oMyERPDal.Reader_GetString("BBRET_CurrencyRate", True)), 2)
                                            bTerminhandel = True
                                            Exit Do
                                        Loop
                                    Else
                                        bTerminhandel = False
                                    End If
                                Else
                                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                End If

                                If bTerminhandel Then
                                    ' MATCHING OF PAYMENT WITH ONLY ONE INVOICE
                                    bCurrencyAccount = False
                                    ' These values are cleared before the account and
                                    ' quick-posting lookups fill them, so nothing from an earlier
                                    ' step leaks into the postings.
                                    sGLAccount = ""
                                    sPelbeviaWinningsGLAccount = ""
                                    sPelbeviaWinningsText = ""
                                    sPelbeviaLossesGLAccount = ""
                                    sPelbeviaLossesText = ""
                                    dAgioAmount = 0

                                    ' Endre kontonummer hvis nødvendig.
                                    ' Finnes ingen konto på betalingen, hentes den fra teksten etter 'Konto'.
                                    If EmptyString(oPayment.E_Account) Then
                                        If InStr(1, sTermData, "KONTO", CompareMethod.Text) > 0 Then
                                            Dim sVO_TEXT As String

                                            ' ************************************************************************************
                                            sVO_TEXT = ""
                                            iPos = InStr(1, sTermData, "KONTO", CompareMethod.Text) + 5
                                            sVO_TEXT = Replace(Replace(Mid$(sTermData, iPos), " ", ""), ":", "")
                                            If Not EmptyString(sVO_TEXT) Then
                                                If IsIBANNumber(sVO_TEXT, False, False, "") Then
                                                    sVO_TEXT = Mid$(sVO_TEXT, 5)
                                                    oPayment.E_Account = sVO_TEXT
                                                End If
                                            End If
                                            ' ************************************************************************************
                                        End If
                                    End If

                                    ' Searches every file setup, client and account for the
                                    ' payment's account number with the parsed currency. Exit For
                                    ' leaves only the account loop, so later clients of the same
                                    ' file setup are still scanned and a later hit overwrites
                                    ' sGLAccount and iClientID; the file-setup loop stops after
                                    ' the first setup that produced a hit.
                                    For Each oFileSetup In oPayment.VB_Profile.FileSetups
                                        For Each oClient In oFileSetup.Clients
                                            For Each oAccount In oClient.Accounts
                                                If oAccount.Account = oPayment.E_Account Then
                                                    If oAccount.CurrencyCode = sTmpValutakode Then
                                                        ' Benytter konto og valuta for betalingen, ikke den globale valutakoden for fakturaen
                                                        bCurrencyAccount = True
                                                        sGLAccount = Trim$(oAccount.GLAccount)
                                                        iClientID = oClient.Client_ID
                                                        Exit For
                                                    End If
                                                End If
                                            Next oAccount
                                        Next oClient
                                        If bCurrencyAccount Then
                                            Exit For
                                        End If
                                    Next oFileSetup

                                    ' If no account in the payment's currency was found, nothing
                                    ' is added to the payment and the rule does not match.
                                    If bCurrencyAccount Then
                                        ' Sett opp kontoer for agio og agiotap
                                        aQuickPostingAccounts = GetQuickPostingAccounts(1, iClientID, False)

                                        For i = 0 To UBound(aQuickPostingAccounts, 2)
                                            If UCase$(aQuickPostingAccounts(0, i)) = "AGIO" Or UCase$(aQuickPostingAccounts(0, i)) = "AGIOVINNING" Then
                                                sPelbeviaWinningsGLAccount = aQuickPostingAccounts(1, i)
                                                sPelbeviaWinningsText = aQuickPostingAccounts(3, i)
                                            ElseIf UCase$(aQuickPostingAccounts(0, i)) = "DISAGIO" Or UCase$(aQuickPostingAccounts(0, i)) = "AGIOTAP" Then
                                                sPelbeviaLossesGLAccount = aQuickPostingAccounts(1, i)
                                                sPelbeviaLossesText = aQuickPostingAccounts(3, i)
                                            End If
                                        Next ' Outer loop

                                        ' For the six listed currencies the rate is applied
                                        ' directly; for all others the product is divided by 100.
                                        ' The difference is the original invoice amount minus the
                                        ' converted amount: dValue 150000 at rate 11.50 gives
                                        ' 1725000, and against an invoice amount of 1720000 the
                                        ' result is -5000, which selects the loss account below.
                                        ' The same currency list is repeated when the new invoice
                                        ' amount is set, so the two lists must stay equal.
                                        If sTmpValutakode = "EUR" Or sTmpValutakode = "USD" Or sTmpValutakode = "GBP" Or sTmpValutakode = "AUD" Or sTmpValutakode = "SGD" Or sTmpValutakode = "CAD" Then
                                            ' Discount and agio
                                            dAgioAmount = (Math.Round((dValue * dRate), 2) - oPayment.Invoices.Item(1).MON_InvoiceAmount) * -1
                                        Else
                                            dAgioAmount = (Math.Round((dValue * dRate) / 100, 2) - oPayment.Invoices.Item(1).MON_InvoiceAmount) * -1
                                        End If

                                        ' new invoice
                                        oPayment.Invoices.Item(1).MATCH_Final = False
                                        oPayment.Invoices.Item(1).MATCH_MatchType = BabelFiles.MatchType.Matched
                                        ' The added invoice holds the converted amount as invoice
                                        ' and transferred amount and the parsed contract amount as
                                        ' account and currency amount. Its MATCH_ID is the G/L
                                        ' account of the currency account found above, and MyField
                                        ' records which rule name produced it.
                                        oInvoice = oPayment.Invoices.Add("")
                                        If sTmpValutakode = "EUR" Or sTmpValutakode = "USD" Or sTmpValutakode = "GBP" Or sTmpValutakode = "AUD" Or sTmpValutakode = "SGD" Or sTmpValutakode = "CAD" Then
                                            oInvoice.MON_InvoiceAmount = Math.Round((dValue * dRate), 2)
                                        Else
                                            oInvoice.MON_InvoiceAmount = Math.Round((dValue * dRate) / 100, 2)
                                        End If
                                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                                        oInvoice.MON_AccountAmount = CDbl(dValue)
                                        oInvoice.MON_CurrencyAmount = dValue
                                        oInvoice.MATCH_Final = True
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_Original = False
                                        oInvoice.MATCH_MatchType = BabelFiles.MatchType.Matched
                                        oInvoice.MATCH_ID = sGLAccount
                                        If sNameOfRule = "PELBEVIA_TERMIN" Then
                                            oInvoice.MyField = "PELBEVIA_TERMIN"
                                        Else
                                            oInvoice.MyField = "SYVADEX_TERMIN"
                                        End If
                                        oInvoice.Extra1 = sTmpValutakode
                                        oInvoice.MON_Currency = sTmpValutakode
                                        oInvoice.StatusCode = "02"
                                        oInvoice.VB_Profile = oPayment.VB_Profile

                                        ' The gain text is attached to this main posting whenever
                                        ' the quick postings supplied one, whatever the sign of
                                        ' the agio.
                                        If Not EmptyString(sPelbeviaWinningsText) Then
                                            oFreetext = oInvoice.Freetexts.Add("")
                                            oFreetext.Qualifier = 3
                                            oFreetext.Text = sPelbeviaWinningsText
                                        End If

                                        ' A zero difference adds no agio line. A negative
                                        ' difference is booked to the loss account and a positive
                                        ' one to the gain account; when no matching quick posting
                                        ' was found, MATCH_ID is an empty string.
                                        If dAgioAmount <> 0 Then
                                            ' new invoice for the AGIO difference
                                            oInvoice = oPayment.Invoices.Add("")
                                            oInvoice.MON_InvoiceAmount = dAgioAmount
                                            oInvoice.MON_TransferredAmount = dAgioAmount

                                            oInvoice.MATCH_Final = True
                                            oInvoice.MATCH_Matched = True
                                            oInvoice.MATCH_Original = False
                                            oInvoice.MATCH_MatchType = BabelFiles.MatchType.Matched
                                            ' MATCH_ID for each invoice is where we will return the G/L-account to book towards
                                            If dAgioAmount < 0 Then
                                                oInvoice.MATCH_ID = sPelbeviaLossesGLAccount
                                                If Not EmptyString(sPelbeviaLossesText) Then
                                                    oFreetext = oInvoice.Freetexts.Add("")
                                                    oFreetext.Qualifier = 3
                                                    oFreetext.Text = sPelbeviaLossesText
                                                End If
                                            Else
                                                oInvoice.MATCH_ID = sPelbeviaWinningsGLAccount
                                                If Not EmptyString(sPelbeviaWinningsText) Then
                                                    oFreetext = oInvoice.Freetexts.Add("")
                                                    oFreetext.Qualifier = 3
                                                    oFreetext.Text = sPelbeviaWinningsText
                                                End If
                                            End If

                                            If sNameOfRule = "PELBEVIA_TERMIN" Then
                                                oInvoice.MyField = "PELBEVIA_TERMIN"
                                            Else
                                                oInvoice.MyField = "SYVADEX_TERMIN"
                                            End If
                                            oInvoice.StatusCode = "02"
                                            oInvoice.VB_Profile = oPayment.VB_Profile
                                        End If
                                        bMatch = True
                                    Else
                                        ' could not find the currency account
                                        bMatch = False
                                    End If

                                Else
                                    ' Kurs ikke funnet
                                    bMatch = False
                                End If
                            Else
                                bMatch = False
                            End If

                        Else
                            bMatch = False
                        End If

                    Else
                        ' Not right number of invoices on payment
                        bMatch = False
                    End If

                    ' Only a successful match marks the payment Matched and sets PayCode 670. Each
                    ' failing path above exits before any invoice is added, so at most a filled-in
                    ' E_Account remains on the payment.
                    If bMatch Then
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Terminhandel"
                        'Set PayCode
                        oPayment.PayCode = "670"
                        bReturnValue = True

                    End If

            End Select

        Catch ex As Exception
            ' Any exception, including a failed ERP execute or an amount CDbl cannot convert,
            ' resets the payment's match state and returns False.
            oPayment.MATCH_Reset()
            bReturnValue = False
        Finally

            ' This only drops local references; oClient was passed ByVal, so reassigning it in the
            ' account loop never reached the caller's variable.
            If oClient IsNot Nothing Then
                oClient = Nothing
            End If
            If oFileSetup IsNot Nothing Then
                oFileSetup = Nothing
            End If
            If oInvoice IsNot Nothing Then
                oInvoice = Nothing
            End If
        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Chooses one of four strategies by sNameOfRule. The three named KID rules return True only
    ''' when something matched, while the final branch runs for every other rule name and returns
    ''' True unless an exception occurs.
    ''' </summary>
    Private Function SpecialMatch_DRADERA(ByVal oPayment As Payment, ByVal oClient As Client, ByVal aInvDesc(,) As String, ByVal aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments(,) As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String, ByRef iArrayIndex As Integer) As Boolean
        'XNET 08.04.2013 - extra match rules
        'XNET - 16.04.2013 - New specialcode - KID from MySoft
        'XNET - 19.09.2013 - New specialcode _AXAPTAKID to match on KID from Axapta
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sMySQLTmp As String
        Dim bReturnValue As Boolean
        Dim bMatchToSuggestOnly As Boolean
        Dim bAllInvoicesMatched As Boolean
        Dim dAmount As Double
        Dim sTmpInvoiceStorage As String
        Dim bLongInvoiceText As Boolean
        Dim iLinecount As Long
        Dim bFirstLine As Boolean
        Dim bOneToMatch As Boolean

        Try

            ' Matches without any ERP lookup: only payments for client number 200 with an OCR pay
            ' code qualify, and each invoice's own Unique_Id becomes its MATCH_ID.
            If sNameOfRule = "DRADERA_AGRESSO_KID" Then
                'XNET 21.03.2013
                bReturnValue = False
                If oPayment.VB_ClientNo = "200" Then
                    If IsOCR(oPayment.PayCode) Then
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.MATCH_Matched = True
                            oInvoice.MATCH_MatchType = BabelFiles.MatchType.ExactOCR
                            oInvoice.MATCH_ID = oInvoice.Unique_Id
                        Next oInvoice
                        oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Avstemt på MySoft KID"
                        bReturnValue = True
                    End If
                End If
                SpecialMatch_DRADERA = bReturnValue
            ElseIf sNameOfRule = "DRADERA_MYSOFTKID" Then
                'XNET 16.04.2013
                bReturnValue = False
                ' Each invoice needs a 20-character Unique_Id that the ERP query finds. An invoice
                ' of another length or with no row clears bGoOn but does not undo invoices already
                ' set, so the payment becomes Matched if all were found, Suggested if at least one
                ' was, and stays unchanged with False if none was.
                If IsOCR(oPayment.PayCode) Then
                    'GetInvoicesUniqueID - Have to check for existance in MySoft
                    Dim bGoOn As Boolean, bAtLeastOneMatched As Boolean

                    bAtLeastOneMatched = False
                    bGoOn = True
                    For Each oInvoice In oPayment.Invoices
                        ' The length test uses the untrimmed Unique_Id while the query uses the
                        ' trimmed value, so an ID padded with spaces is rejected before any
                        ' lookup.
                        If Len(oInvoice.Unique_Id) = 20 Then
                            sMySQLTmp = Replace(sMySQL, "BB_UniqueID", Replace(Trim(oInvoice.Unique_Id), "'", "''"), , , CompareMethod.Text)
                            oMyERPDal.SQL = sMySQLTmp
                            If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                If oMyERPDal.Reader_HasRows = True Then
                                    ' Only the first row is used; its MatchID replaces both
                                    ' MATCH_ID and Unique_Id, and invoice number, customer number
                                    ' and ERP name are copied from the same row.
                                    Do While oMyERPDal.Reader_ReadERPRecord
                                        oInvoice.MyField = "I"
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_MatchType = BabelFiles.MatchType.ExactOCR
                                        oInvoice.MATCH_ID = oMyERPDal.MatchID
                                        oInvoice.Unique_Id = oMyERPDal.MatchID
                                        oInvoice.InvoiceNo = oMyERPDal.InvoiceNo
                                        oInvoice.CustomerNo = oMyERPDal.CustomerNo
                                        oInvoice.MATCH_ERPName = oMyERPDal.Name
                                        bAtLeastOneMatched = True
                                        Exit Do
                                    Loop
                                Else
                                    bGoOn = False
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                            End If
                        Else
                            bGoOn = False
                        End If
                    Next oInvoice
                    If bGoOn Then
                        oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Avstemt på MySoft KID"
                        bReturnValue = True
                    Else
                        If bAtLeastOneMatched Then
                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.Suggested
                            oPayment.MATCH_HowMatched = "Forslag på MySoft KID"
                            bReturnValue = True
                        End If
                    End If
                End If
                SpecialMatch_DRADERA = bReturnValue
            ElseIf sNameOfRule = "DRADERA_AXAPTAKID" Then
                'XNET 19.09.2013
                bReturnValue = False
                ' Same flow as the MySoft branch above, but the Unique_Id must be exactly 16
                ' characters long and the status texts name Axapta.
                If IsOCR(oPayment.PayCode) Then
                    'GetInvoicesUniqueID - Have to check for existance in Axapta
                    Dim bGoOn As Boolean, bAtLeastOneMatched As Boolean

                    bAtLeastOneMatched = False
                    bGoOn = True
                    For Each oInvoice In oPayment.Invoices
                        If Len(oInvoice.Unique_Id) = 16 Then  'In Axapta KID has 16 positions
                            sMySQLTmp = Replace(sMySQL, "BB_UniqueID", Replace(Trim(oInvoice.Unique_Id), "'", "''"), , , CompareMethod.Text)
                            oMyERPDal.SQL = sMySQLTmp
                            If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                If oMyERPDal.Reader_HasRows = True Then
                                    Do While oMyERPDal.Reader_ReadERPRecord
                                        oInvoice.MyField = "I"
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_MatchType = BabelFiles.MatchType.ExactOCR
                                        oInvoice.MATCH_ID = oMyERPDal.MatchID
                                        oInvoice.Unique_Id = oMyERPDal.MatchID
                                        oInvoice.InvoiceNo = oMyERPDal.InvoiceNo
                                        oInvoice.CustomerNo = oMyERPDal.CustomerNo
                                        oInvoice.MATCH_ERPName = oMyERPDal.Name
                                        bAtLeastOneMatched = True
                                        Exit Do
                                    Loop
                                Else
                                    bGoOn = False
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                            End If
                        Else
                            bGoOn = False
                        End If
                    Next oInvoice
                    If bGoOn Then
                        oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Avstemt på Axapta KID"
                        bReturnValue = True
                    Else
                        If bAtLeastOneMatched Then
                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.Suggested
                            oPayment.MATCH_HowMatched = "Forslag på Axapta KID"
                            bReturnValue = True
                        End If
                    End If
                End If
                SpecialMatch_DRADERA = bReturnValue
            Else
                '13.02.2018 - Due to performance we will only try to match invoices one at a time.
                sTmpInvoiceStorage = ""
                bLongInvoiceText = False
                ' With more than 2300 invoices, line breaks are replaced on every second text line
                ' to shorten the collected text.
                If oPayment.Invoices.Count > 2300 Then
                    bLongInvoiceText = True
                End If
                iLinecount = 0

                For Each oInvoice In oPayment.Invoices
                    bOneToMatch = False
                    If Not oInvoice.MATCH_Original Then
                        If Not oInvoice.MATCH_Matched Then
                            bOneToMatch = True
                        End If
                    Else
                        ' take on all freetexts for this invoice into the storage variabel
                        bFirstLine = False
                        For Each oFreetext In oInvoice.Freetexts
                            '25.05.2022 - No need to show the user info about +-/
                            If oFreetext.Qualifier <> 5 Then
                                iLinecount = iLinecount + 1
                                If oFreetext.Qualifier = 4 Or oFreetext.Qualifier = 3 Then
                                    If bFirstLine Then
                                        sTmpInvoiceStorage = sTmpInvoiceStorage & LRS(19736, Nothing, Nothing, Nothing) & vbCrLf 'New line:
                                        bFirstLine = False
                                    End If
                                    sTmpInvoiceStorage = sTmpInvoiceStorage & oFreetext.Text
                                    If Not bLongInvoiceText Then
                                        sTmpInvoiceStorage = sTmpInvoiceStorage & vbCrLf
                                    Else
                                        ' iLinecount runs across all original invoices, so odd
                                        ' lines end with CrLf and even lines with a backslash:
                                        ' texts a, b, c give 'a' CrLf 'b\c' CrLf, putting the
                                        ' second and third lines on one row.
                                        If Int(iLinecount / 2) = iLinecount / 2 Then
                                            sTmpInvoiceStorage = sTmpInvoiceStorage & "\"
                                        Else
                                            sTmpInvoiceStorage = sTmpInvoiceStorage & vbCrLf
                                        End If
                                    End If
                                Else
                                    sTmpInvoiceStorage = sTmpInvoiceStorage & RTrim$(oFreetext.Text)
                                    If Not bLongInvoiceText Then
                                        sTmpInvoiceStorage = sTmpInvoiceStorage & vbCrLf
                                    Else
                                        If Int(iLinecount / 2) = iLinecount / 2 Then
                                            sTmpInvoiceStorage = sTmpInvoiceStorage & "\"
                                        Else
                                            sTmpInvoiceStorage = sTmpInvoiceStorage & vbCrLf
                                        End If
                                    End If
                                End If
                            End If
                        Next oFreetext
                    End If
                    ' The same SQL, with BB_InvoiceIdentifier replaced by the trimmed,
                    ' quote-doubled InvoiceNo, is first run to sum every returned Amount. Open
                    ' posts of 600 and 400 against an invoice of 1000 pass IsEqualAmount; with no
                    ' rows the sum stays 0.
                    If bOneToMatch Then
                        bAllInvoicesMatched = False
                        sMySQLTmp = sMySQL
                        sMySQLTmp = Replace(sMySQLTmp, "BB_InvoiceIdentifier", Replace(Trim$(oInvoice.InvoiceNo), "'", "''"), , , CompareMethod.Text)

                        ' Must also check if the amount on the payment equals the sum of openpost
                        oMyERPDal.SQL = sMySQLTmp

                        If oMyERPDal.Reader_Execute(iArrayIndex) Then
                            ' Check if the sum of the open amounts equals the invoice amount
                            dAmount = 0
                            Do While oMyERPDal.Reader_ReadRecord
                                dAmount = dAmount + CDbl(oMyERPDal.Amount)
                            Loop
                            If IsEqualAmount(dAmount, oInvoice.MON_InvoiceAmount) Then
                                ' We have the the sum of openpost equals amount
                                bAllInvoicesMatched = True
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                        End If

                        If bAllInvoicesMatched Then
                            ' 04.04.2018 - Check for multiple openpostings
                            oMyERPDal.SQL = sMySQLTmp
                            If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                Do While oMyERPDal.Reader_ReadRecord
                                    oInvoice.MATCH_ID = oMyERPDal.MatchID
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.ExactOCR
                                    oInvoice.MATCH_Matched = True
                                    oInvoice.InvoiceNo = oMyERPDal.MatchID
                                    oInvoice.MyField = oMyERPDal.MyField
                                    oInvoice.CustomerNo = oMyERPDal.CustomerNo 'BB_CustomerIdentifier
                                    oInvoice.MATCH_ERPName = oMyERPDal.Name 'BB_NAVName
                                    bMatchToSuggestOnly = True
                                    Exit Do
                                Loop
                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                            End If
                        Else
                            ' could not find any matching postings
                            oInvoice.MATCH_MatchType = BabelFiles.MatchType.ExactOCR
                            ' When the sum differs, the invoice is still flagged as matched with
                            ' ExactOCR, but it gets customer number 1000, invoice number and
                            ' MATCH_ID 10000 and an empty MyField.
                            oInvoice.MATCH_Matched = True
                            oInvoice.MyField = ""
                            oInvoice.CustomerNo = "1000"
                            oInvoice.InvoiceNo = "10000"
                            oInvoice.MATCH_ID = "10000"
                            bMatchToSuggestOnly = True
                        End If
                    End If
                Next oInvoice

                ' bMatchToSuggestOnly is set on both paths above, so any invoice that was looked
                ' up makes the payment Suggested; this branch never sets Matched.
                If bMatchToSuggestOnly = True Then
                    ' At least one invoice matched
                    oPayment.MATCH_Matched = BabelFiles.MatchStatus.Suggested
                End If


                ' True is returned even when no invoice needed a lookup, so callers see this rule
                ' as handled for every payment that reaches it without an exception.
                bReturnValue = True  'True = Payment is matched
            End If

        Catch ex As Exception
            oPayment.MATCH_Reset()
            bReturnValue = False
        End Try

        ' Every branch ends here; after the Catch this assignment is what returns False.
        SpecialMatch_DRADERA = bReturnValue

    End Function

End Module

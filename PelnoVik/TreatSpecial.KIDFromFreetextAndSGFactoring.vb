' Post-processes imported payment collections in place for two jobs. TreatExtractKIDFromFreetext
' looks for a payment reference in the bank reference, the free text or the own reference of each
' payment. It checks that reference against the client's KID descriptions and, when one matches,
' turns the payment into a 510 payment whose single invoice carries the reference and any customer
' and invoice numbers cut from it. TreatSGFactoring runs three passes: it gives each 710 payment
' the currency of a matching 701 or 709 payment through FindSGFactoringCurrency, rewrites client
' numbers and accounts to agreement accounts looked up in the database, and fills missing country
' codes on 710 payments from a CSV mapping file. FindSGFactoringCurrency marks each 701/709
' payment it uses as Structured, so such a payment supplies a currency at most once per run, and
' errors caught by either public function's handler are raised again to the caller.
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia
Imports vbLog

Partial Module TreatSpecial

    ''' <summary>
    ''' Walks every payment of every batch; the booleans choose which fields are searched, in the
    ''' fixed order REF_Bank1, free text, REF_Own, and the first search that yields a candidate
    ''' stops the rest. bRemoveNonKID marks payments that are not OCR after this processing as
    ''' Exported. Returns True when all files are processed; any error goes to the handler, which
    ''' raises it again.
    ''' </summary>
    Public Function TreatExtractKIDFromFreetext(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bRemoveNonKID As Boolean, ByRef bFindInFreetext As Boolean, ByRef bFindInREF_Own As Boolean, ByRef bFindInREF_Bank As Boolean) As Boolean
        Dim sI_Account As String
        Dim sLastClientNo As String
        Dim sSpecial As String
        Dim sMyField As String
        Dim sReturnString As String
        Dim sNewClientNo As String
        Dim aFreetextDescriptions(,) As String
        Dim aKIDDescriptions(,) As String
        Dim bOK As Boolean
        Dim bDescriptionOK As Boolean
        Dim iCounter As Integer
        Dim iInvoiceCounter As Integer
        Dim bFoundKID As Boolean
        Dim sKIDCandidate As String
        Dim sMySign As String
        Dim bAppendSign As Boolean
        Dim sMask As String

        On Error GoTo ERR_TreatExtractKIDFromFreetext

        For Each oBabelFile In oBabelFiles
            sI_Account = ""
            sLastClientNo = ""
            For Each oBatch In oBabelFile.Batches
                If oBatch.Payments.Count > 0 Then
                    ' The client is looked up from the first payment's I_Account of each batch,
                    ' and only when that account differs from the previous batch in the same file;
                    ' sI_Account and sLastClientNo are reset per file, so every file starts with a
                    ' fresh lookup.
                    If sI_Account <> oBatch.Payments.Item(1).I_Account Then
                        sI_Account = oBatch.Payments.Item(1).I_Account
                        oClient = FindClient(oBabelFile.VB_Profile, oBabelFile.VB_FileSetupID, sI_Account, oBabelFile.FilenameIn, oBabelFile.VB_FilenameInNo, False)
                        If oClient Is Nothing Then
                            sReturnString = LRS(15701, sI_Account)
                            ' Raising jumps to the error handler, which raises again with this
                            ' function as source, so an unknown account stops the whole run.
                            Err.Raise(24151, "TreatExtractKIDFromFreetext", sReturnString)
                            Return False
                        Else
                            sNewClientNo = oClient.ClientNo
                            ' Descriptions are reloaded only when the client number changes;
                            ' otherwise aFreetextDescriptions, aKIDDescriptions and bDescriptionOK
                            ' carry over from the previous batch.
                            If sLastClientNo <> sNewClientNo Then
                                'The description, "match-setups"
                                sLastClientNo = sNewClientNo
                                aFreetextDescriptions = AutoMatch.FindDescription(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, oClient.DBProfile_ID)
                                'Check if we have KID structures for this client
                                aKIDDescriptions = AutoMatch.FindKIDDescription(oBabelFile.VB_Profile.Company_ID, oClient, oClient.Client_ID, sI_Account)
                                ' bDescriptionOK gates the whole validation block below, so
                                ' without KID descriptions a found candidate is never written to
                                ' the payment.
                                If Not Array_IsEmpty(aKIDDescriptions) Then
                                    bDescriptionOK = True
                                Else
                                    bDescriptionOK = False
                                End If
                            End If
                        End If
                    End If 'Check for new I_Account
                    For Each oPayment In oBatch.Payments

                        ' Reset per payment; sKIDCandidate is not reset, but it is only read when
                        ' bFoundKID is True, so a value from an earlier payment is never used.
                        bFoundKID = False
                        '18.08.2006 - Added feil in REF_Bank1 below
                        'Search REF_Bank
                        If bFindInREF_Bank And Not bFoundKID Then
                            iCounter = 0
                            iInvoiceCounter = 0
                            ' Both dimensions are walked from 1, so row and column 0 of the
                            ' description array are not used here. Every non-empty description is
                            ' set on the payment and extraction is run against REF_Bank1; the
                            ' outcome is read from the payment's MATCH_ properties after all
                            ' descriptions have been tried.
                            For iCounter = 1 To UBound(aFreetextDescriptions, 1) ' Loop through all strings in Freetext KID Searchstrings for the client
                                bOK = False
                                For iInvoiceCounter = 1 To UBound(aFreetextDescriptions, 2) ' Looking for description after following strings
                                    'Loop until end of paragraph
                                    If Len(aFreetextDescriptions(iCounter, iInvoiceCounter)) > 0 Then
                                        ' The leading-zero count is cleared before each extraction
                                        ' so a value left by an earlier description or payment
                                        ' does not carry into this one.
                                        oPayment.MATCH_NoOfLeadingZeros = 0
                                        oPayment.MATCH_InvoiceDescription = aFreetextDescriptions(iCounter, iInvoiceCounter)
                                        oPayment.MATCH_ExtractInvoiceNo(oPayment.REF_Bank1)
                                    End If
                                Next iInvoiceCounter
                            Next iCounter
                            ' A candidate is taken only when extraction found exactly one possible
                            ' invoice and the payment has exactly one invoice, because the result
                            ' is later written to Invoices.Item(1).
                            If oPayment.MATCH_PossibleNumberOfInvoices = 1 And oPayment.Invoices.Count = 1 Then
                                sKIDCandidate = Trim$(oPayment.MATCH_InvoiceNumber)
                                bFoundKID = True
                            End If
                        End If
                        'Search Freetext
                        If bFindInFreetext And Not bFoundKID Then
                            iCounter = 0
                            iInvoiceCounter = 0
                            For iCounter = 1 To UBound(aFreetextDescriptions, 1) ' Loop through all strings in Freetext KID Searchstrings for the client
                                bOK = False
                                For iInvoiceCounter = 1 To UBound(aFreetextDescriptions, 2) ' Looking for description after following strings
                                    'Loop until end of paragraph
                                    If Len(aFreetextDescriptions(iCounter, iInvoiceCounter)) > 0 Then
                                        oPayment.MATCH_NoOfLeadingZeros = 0
                                        oPayment.MATCH_InvoiceDescription = aFreetextDescriptions(iCounter, iInvoiceCounter)
                                        ' An empty string is passed here instead of a reference
                                        ' field, unlike the REF_Bank1 search above; which text is
                                        ' searched is decided inside MATCH_ExtractInvoiceNo.
                                        oPayment.MATCH_ExtractInvoiceNo("")

                                    End If
                                Next iInvoiceCounter
                            Next iCounter
                            If oPayment.MATCH_PossibleNumberOfInvoices = 1 And oPayment.Invoices.Count = 1 Then
                                sKIDCandidate = Trim$(oPayment.MATCH_InvoiceNumber)
                                ' Unlike the REF_Bank1 and REF_Own candidates, the free-text
                                ' number gets a check digit appended, so an extracted 12345
                                ' becomes a six-character candidate ending in the digit returned
                                ' by AddCDV10digit.
                                sKIDCandidate = sKIDCandidate & AddCDV10digit(sKIDCandidate)
                                bFoundKID = True
                            End If
                        End If
                        'Have to search in the Ref-Own field
                        If bFindInREF_Own And Not bFoundKID Then
                            iCounter = 0
                            iInvoiceCounter = 0
                            ' REF_Own is used whole, without any description matching, and only
                            ' when it is not empty and the payment has exactly one invoice.
                            If Not EmptyString(oPayment.REF_Own) And oPayment.Invoices.Count = 1 Then
                                sKIDCandidate = Trim$(oPayment.REF_Own)
                                bFoundKID = True
                            End If
                        End If
                        ' Validation runs only when some search gave a candidate and the client
                        ' has KID descriptions.
                        If bFoundKID And bDescriptionOK Then
                            ' Each column of aKIDDescriptions is one KID structure, tried from
                            ' index 0. Row 0 holds the length, rows 1 and 2 the start and length
                            ' of the client number, row 7 the check type and row 8 the mask. The
                            ' first structure that passes every test ends the loop with iCounter
                            ' pointing at it.
                            For iCounter = 0 To UBound(aKIDDescriptions, 2)

                                'Checking first if the found string is the correct length
                                '-----------------------------------------------------------------------------
                                bOK = True
                                ' Val turns the stored length text into a number, so a structure
                                ' with "12" only accepts 12-character candidates.
                                If Not (Len(sKIDCandidate) = Val(aKIDDescriptions(0, iCounter))) Then
                                    bOK = False
                                End If ' Type of client no is OK, but not the length
                                '-----------------------------------------------------------------------------

                                '-----------------------------------------------------------------------------
                                'If first is OK, then check if within the KIDstring we find CustomerNo, and also InvoiceNumber
                                If Val(aKIDDescriptions(1, iCounter)) > 0 Then
                                    If Not oClient.ClientNo = Mid$(sKIDCandidate, CInt(Val(aKIDDescriptions(1, iCounter))), CInt(Val(aKIDDescriptions(2, iCounter)))) Then
                                        bOK = False
                                    End If
                                End If

                                'Control if Mod10
                                '-----------------------------------------------------------------------------
                                If Val(aKIDDescriptions(7, iCounter)) = 10 Then
                                    If Not IsModulus10(sKIDCandidate) Then
                                        bOK = False
                                    End If
                                    'Control if Mod11
                                    '-----------------------------------------------------------------------------
                                ElseIf Val(aKIDDescriptions(7, iCounter)) = 11 Then
                                    If Not IsModulus11(sKIDCandidate) Then
                                        bOK = False
                                    End If
                                ElseIf aKIDDescriptions(7, iCounter) = "RE" Then
                                    If Not IsModulusReference(sKIDCandidate) Then
                                        bOK = False
                                    End If
                                Else
                                    '*****DO NOTHING HERE*****
                                    '-----------------------------------------------------------------------------
                                End If
                                'Set mask to the defined length
                                '-----------------------------------------------------------------------------
                                sMask = PadRight(aKIDDescriptions(8, iCounter), 10, "#")
                                If Not ValidateKIDMAsk(sKIDCandidate, sMask) Then
                                    'If Not Match = expectet mask
                                    bOK = False
                                End If
                                If bOK Then
                                    Exit For
                                End If
                            Next
                            ' bOK holds the result of the last structure tried, so it is True only
                            ' when the loop left through Exit For; if no structure passed, the
                            ' payment is left unchanged.
                            If bOK Then

                                'Make payment to an OppdragsGiverBetaling (510)
                                oPayment.PayCode = "510"
                                oPayment.Invoices.Item(1).Unique_Id = sKIDCandidate
                                ' Rows 3/4 and 5/6 give start and length of the customer and
                                ' invoice numbers in the matched structure, and each is copied
                                ' only when both values are above 0. Example: with 5 and 6,
                                ' candidate 000112345678 gives 123456.
                                If Val(aKIDDescriptions(3, iCounter)) > 0 And Val(aKIDDescriptions(4, iCounter)) > 0 Then
                                    oPayment.Invoices.Item(1).CustomerNo = Mid$(sKIDCandidate, CInt(Val(aKIDDescriptions(3, iCounter))), CInt(Val(aKIDDescriptions(4, iCounter))))
                                End If
                                If Val(aKIDDescriptions(5, iCounter)) > 0 And Val(aKIDDescriptions(6, iCounter)) > 0 Then
                                    oPayment.Invoices.Item(1).InvoiceNo = Mid$(sKIDCandidate, CInt(Val(aKIDDescriptions(5, iCounter))), CInt(Val(aKIDDescriptions(6, iCounter))))
                                End If
                            End If
                        End If

                        ' Runs for every payment, whether or not a reference was found, and after
                        ' a match has changed PayCode to 510.
                        If bRemoveNonKID And Not IsOCR(oPayment.PayCode) Then oPayment.Exported = True

                    Next oPayment
                End If
            Next oBatch
        Next oBabelFile

        ' Reached only when every file has been processed without error.
        TreatExtractKIDFromFreetext = True

        On Error GoTo 0
        Exit Function

ERR_TreatExtractKIDFromFreetext:

        ' Sets False and then raises the error again under this function's name, so callers see an
        ' exception rather than a False result.
        TreatExtractKIDFromFreetext = False
        Err.Raise(Err.Number, "TreatExtractKIDFromFreetext", Err.Description)

    End Function
    ''' <summary>
    ''' Changes payment currencies, client numbers, accounts and country codes in place. With bLog
    ''' True, a failed database login is only logged and processing continues; with bLog False it
    ''' throws.
    ''' </summary>
    Public Function TreatSGFactoring(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef bSilent As Boolean) As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim sDB_Profile As String
        Dim lCounter As Integer
        Dim bx As Integer
        Dim iNumberOfDigitsInBank_I_Branch As Integer
        Dim iNumberOfDigitsOfCustReference As Integer
        Dim sOwnref As String
        Dim sI_Account As String
        Dim sName As String
        Dim sIsoLand As String
        Dim sExtractInformation As String
        Dim i As Integer
        Dim iLoop As Integer
        Dim sTmp As String
        Dim iInvoiceDecimals As Short
        Dim sSQLVendor As String
        Dim sSQLVendor_EAN As String
        Dim sStatus As String
        Dim bAppendName As Boolean
        Dim sI_EDINO As String
        Dim iInvoiceAmount As Double
        Dim iCounter As Integer
        Dim bOK As Boolean
        Dim iAccountsFound As Short
        Dim oDal As valdeNia.DAL
        Dim iDALFromCompanyNo As Integer
        Dim bConnected As Boolean
        Dim aValidCurrencies(,) As String
        Dim sValidCurrencies As String
        Dim sPrevCurrency As String
        Dim oCurrDal As valdeNia.DAL
        Dim iCurrCounter As Integer
        Dim sOrderNoAtBGC As String
        Dim bChangeExisting As Boolean
        Dim sAccountNumber As String
        Dim aSGFactoringOrderNumbers(,) As String
        Dim bMultiCurrency As Boolean
        Dim iAgreementAccounting As Short
        Dim sAgreementNo As String
        Dim sContractNo As String
        Dim sCurrencyCode As String
        Dim sWantedAgreementNo As String

        Dim lKredittCounter As Integer
        Dim lAvslagCounter As Integer
        Dim lFradragCounter As Integer
        'Temporary variables in For NEXT
        Dim sTempClientNo As String
        Dim i_AccountNo As String

        'First run: Change the factoring accounts to point
        '  to the correct currency account;
        '  NO-21 = NOK, DK-21 = DKK, SE-21 = SEK, XX-21 = EUR

        'Variables in Langstiff
        Dim sCreditnoteCurrency As String
        Dim bFound As Boolean
        Dim bFound2 As Boolean
        Dim sFilenameCgf As String
        Dim sString As String
        Dim lAcceptance As String

        'The PayCodes:
        '701 = Factoringoppgjør
        '702 = Prekvalifisert og regres innløsning
        '704 = Regresoppgjør
        '709 = RENNOTIA-Factoring KRED oppgjør
        '710 = RENNOTIA-Factoring KRED innløsning
        'The PayTypes:
        '1 = Kreditsalg
        '2 = Avslag
        '3 = Langstiff
        '4 = Rabatt (Factoring)/Reversert langstiff
        Dim bAccountsPayable As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sFileName As String
        Dim aCountryCodes(,) As String
        Dim iNoOfCountryCodes As Integer
        Dim bDone As Boolean
        Dim sCurrCountryCode As String
        Dim sLand As String
        Dim sKode As String


        '17.05.2010
        Dim bCurrencyFound As Boolean
        Dim sSCAgreementID_SG, sSCAgreementID_KREDSG As String
        Dim bSCAgreementID_Exists As Boolean
        Dim eScAgreementID_vswitch As Object

        '18.01.2010
        'New code for finding the correct currency for a ClientNo (IDNo)
        Dim sNOKAvtaleNr As String
        Dim sOriginalOwnRef As String
        Dim sCurrentOwnRef As String
        Dim iLengthOwnRef As Short
        Dim bEliminatePaymentsAfterGuaranteeAccount As Boolean
        Dim iCurrencyCount As Integer
        Dim nvbNoOfInvoices As Integer
        Dim dMATCH_NoteDate As Date
        Dim bFoundito625 As Boolean

        Dim iTempCompany_ID As Integer
        Dim iTempClient_ID As Integer
        Dim iTempDBProfile_ID As Integer
        Dim bOCRPaymentWithoutKID As Boolean
        Dim sJunk As String
        Dim aOCRPayments(,) As String
        Dim aPaymentsNokNotFound(,) As String
        Dim iNoOfPayments As Integer
        Dim bKunNokNOtFound As Boolean
        Dim bTmpStatus As Boolean
        ' Filled at declaration, before On Error is set, so an error inside
        ' SGFindRenumberedContractNos is not caught by this function's handler. The array is later
        ' passed to SG_LookupAvtaleNo for single-agreement clients.
        Dim aSGFNumbers(,) As String = SGFindRenumberedContractNos()
        Dim bNOKTreated As Boolean

        Dim iCountryCounter As Integer
        Dim bOnlyNOK As Boolean
        Dim sTempMON_InvoiceCurrency As String
        Dim sFound As String
        Dim aCurrencies() As String
        Dim iCurr As Short
        Dim aAgreements(,) As String
        Dim iAgreementCounter As Short
        Dim iAgrCounter As Integer
        Dim sAgr As String
        Dim sExEnvironment As String

        ' sExtractInformation is set before each phase so the handler can name the step that
        ' failed in its error text.
        On Error GoTo ERR_TreatSGFactoring

        ' Starting value for the last E_CountryCode seen in the country-code pass. A code that
        ' differs from it forces a lookup, and equal codes on consecutive 710 payments reuse the
        ' previous sKode.
        sTempMON_InvoiceCurrency = "xyzababababababa"

        'First run: Changing payments to currency subaccounts
        'Added 30.06.2010
        'To change the income on the Factoring agreements into the relevant subagreement, we will take the currency from the Invoice record in
        'the 701-payment. BBDB has obtained these (if wanted), from the PfSavings-file provided daily
        For lCounter = 1 To oBabelFiles.Count
            oBabelFile = oBabelFiles.Item(lCounter)
            For iCounter = 1 To oBabelFile.Batches.Count
                oBatch = oBabelFile.Batches.Item(iCounter)
                For i = 1 To oBatch.Payments.Count
                    oPayment = oBatch.Payments.Item(i)
                    If oPayment.PayCode = "710" Then
                        sExtractInformation = "FindSGFactoringCurrency"
                        ' Returns NOK when no unused 701/709 payment with the same customer number
                        ' exists, and an empty string if that search fails.
                        sCurrencyCode = FindSGFactoringCurrency(oBabelFiles, oPayment.Invoices.Item(1).CustomerNo)
                        sExtractInformation = "Etter FindSGFactoringCurrency"
                        'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.Item(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.Item(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        oBabelFile = oBabelFiles.Item(lCounter)
                        oBatch = oBabelFile.Batches.Item(iCounter)
                        oPayment = oBatch.Payments.Item(i)
                        ' The currency goes to both invoice and transfer currency;
                        ' MON_InvoiceCurrency is the one read by the sort below and by the
                        ' agreement search in the second pass.
                        oPayment.MON_InvoiceCurrency = sCurrencyCode
                        oPayment.MON_TransferCurrency = sCurrencyCode

                    End If
                Next i
            Next iCounter
        Next lCounter

        sExtractInformation = "Sort"
        ' Sort criteria are set on oBabelFile, which here still holds the last file taken by the
        ' index loop. Ordering payments by account and then currency lets the second pass reuse
        ' one database lookup per account and one agreement search per run of equal currencies.
        oBabelFile.SortCriteria1 = "VB_I_Account"
        oBabelFile.SortCriteria2 = "MON_InvoiceCurrency"
        oBabelFile.SortCriteria3 = "DATE_Payment"
        oBabelFile.SortPayment(False)


        'Login to DB:
        sExtractInformation = "Pålogging"
        ' The DAL is set to company 1 with manual matching against the ERP database; DBProfile_ID
        ' comes from oClient as it stands when this function is entered.
        iDALFromCompanyNo = 1
        oDal = New valdeNia.DAL
        oDal.TypeOfMatching = DAL.MatchingType.Manual
        oDal.TypeOfDB = DAL.DatabaseType.ERPDB
        oDal.Company_ID = iDALFromCompanyNo
        'UPGRADE_WARNING: Couldn't resolve default property of object oClient.DBProfile_ID. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        oDal.DBProfile_ID = oClient.DBProfile_ID

        ' bConnected also steers the error handler, where False selects the message about missing
        ' database contact.
        bConnected = oDal.ConnectToDB()

        If Not bConnected Then
            If bLog Then
                oBabelLog.Heading = "PelnoVik Error: "
                oBabelLog.AddLogEvent("TreatSGFactoring: Mislykket pålogging mot database ", oDal.ErrorMessage)
            Else
                Throw New Exception(oDal.ErrorMessage)
            End If
        Else
            bConnected = True
            If bLog Then
                oBabelLog.Heading = "PelnoVik Info: "
                oBabelLog.AddLogEvent("TreatSGFactoring: Vellykket pålogging mot database ", 8)
            End If
        End If

        sExtractInformation = "Gjennomgang klienter"
        'First run: Change the factoring accounts to point
        '  to the correct currency account;
        '  NO-21 = NOK, DK-21 = DKK, SE-21 = SEK, XX-21 = EUR
        sPrevCurrency = "-"
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    'First run: Change the factoring accounts to point
                    '  to the correct currency account;
                    '  NO = NOK, DK = DKK, SE = SEK, XX = EUR

                    If oPayment.I_Account <> sPrevCurrency Then
                        ' A non-numeric VB_ClientNo sets mode 0, so this payment and those
                        ' following it until the next lookup keep their accounts.
                        If vbIsNumeric(oPayment.VB_ClientNo, "") Then
                            sPrevCurrency = oPayment.VB_ClientNo
                            ' Resetting sFound makes the first payment of each new client search
                            ' for its currency in the multicurrency branch.
                            sFound = "-"

                            'Added 02.07.2008
                            'We are now using AqTakst-avtaler in MSSQL
                            If InStr(UCase(sDB_Profile), ".MDB") > 0 Then
                                sSQLVendor = " SELECT apa_extid As PartExtID,  agr_id as AgreementIntID, "
                                sSQLVendor = sSQLVendor & "CUR_codeISO as CurrencyISOCode FROM apa_agreementparty WHERE Agr_ID = '" & sPrevCurrency & "'"
                            Else
                                ' Returns one row per agreement of the client, ordered by currency
                                ' and excluding three agreement type codes; each row gives the
                                ' currency and the agreement number.
                                sSQLVendor = "SELECT ClientNumber, CurrencyCode As CurrencyISOCode,  AgreementNumber "
                                sSQLVendor = sSQLVendor & "FROM AgreementDetails_CA WHERE ClientNumber=" & sPrevCurrency
                                sSQLVendor = sSQLVendor & " AND AgreementTypeBSVCode <> '0150/0010/5000' "
                                sSQLVendor = sSQLVendor & " AND AgreementTypeBSVCode <> '0150/0010/5001' "
                                sSQLVendor = sSQLVendor & " AND AgreementTypeBSVCode <> '0140/0010/5000' "
                                sSQLVendor = sSQLVendor & " ORDER BY CurrencyCode"
                            End If
                            oDal.SQL = sSQLVendor
                            ' A failed read throws, which the handler reports together with the
                            ' current step name.
                            If oDal.Reader_Execute(-1) Then
                                iAccountsFound = 0
                                ' The array starts with one empty slot, so a client with no rows
                                ' still has index 0 and, with iAccountsFound at 0, mode 2 is
                                ' chosen.
                                ReDim aValidCurrencies(1, 0)
                                bOnlyNOK = True
                                Do While oDal.Reader_ReadRecord
                                    ReDim Preserve aValidCurrencies(1, iAccountsFound)
                                    If oDal.Reader_GetString("CurrencyISOCode", True) <> "NOK" Then
                                        bOnlyNOK = False
                                    End If
                                    'Save the agreementnumber
                                    aValidCurrencies(1, iAccountsFound) = oDal.Reader_GetString("CurrencyISOCode", True)
                                    ' Agreement numbers are left-padded with zeros to three
                                    ' characters, so 2 is stored as 002, matching the 001 default
                                    ' used below.
                                    aValidCurrencies(0, iAccountsFound) = PadLeft(oDal.Reader_GetString("AgreementNumber", True), 3, "0")

                                    iAccountsFound = iAccountsFound + 1
                                Loop

                                ' One agreement, or several that are all NOK, means
                                ' single-agreement accounting (2); two or more with at least one
                                ' other currency means multicurrency (3). Example: rows NOK and
                                ' EUR give 3, rows NOK and NOK give 2.
                                If iAccountsFound < 2 Then
                                    iAgreementAccounting = 2  ' NOK12
                                Else
                                    iAgreementAccounting = 3  ' Multicurrency
                                    If bOnlyNOK Then
                                        iAgreementAccounting = 2
                                    End If
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002) & oDal.ErrorMessage)

                            End If

                        Else
                            iAgreementAccounting = 0
                        End If 'If vbIsNumeric(oPayment.VB_ClientNo) Then
                    End If

                    ' iAgreementAccounting persists between payments, so payments after a lookup
                    ' reuse its mode until I_Account differs again.
                    If iAgreementAccounting = 2 Then
                        ' The agreement number comes from the renumbering table through
                        ' SG_LookupAvtaleNo, falling back to 001 when none is found.
                        sAgreementNo = SG_LookupAvtaleNo(sPrevCurrency, aSGFNumbers)
                        If sAgreementNo = "" Then sAgreementNo = "001"
                        ' 710 payments get a "K\" prefix and all others "F\", followed by client
                        ' number, underscore and agreement. Example: client 1234 with agreement
                        ' 002 gives F\1234_002 for a 701 payment.
                        If oPayment.PayCode = "710" Then
                            oPayment.VB_ClientNo = "K\" & sPrevCurrency & "_" & sAgreementNo
                            oPayment.I_Account = "K\" & sPrevCurrency & "_" & sAgreementNo
                        Else
                            oPayment.VB_ClientNo = "F\" & sPrevCurrency & "_" & sAgreementNo
                            oPayment.I_Account = "F\" & sPrevCurrency & "_" & sAgreementNo
                        End If

                    ElseIf iAgreementAccounting = 3 Then
                        'Added 30.06.2010
                        'To change the income on the Factoring agreements into the relevant subagreement, we will take the currency from the Invoice record in
                        'the 701-payment. BBDB has obtained these (if wanted), from the PfSavings-file provided daily
                        If sFound <> oPayment.MON_InvoiceCurrency Then
                            sFound = oPayment.MON_InvoiceCurrency
                            sAgr = ""
                            ' Find the current currency;
                            For iAgrCounter = 0 To UBound(aValidCurrencies, 2)
                                If aValidCurrencies(1, iAgrCounter) = oPayment.MON_InvoiceCurrency Then
                                    sAgr = aValidCurrencies(0, iAgrCounter)
                                    Exit For
                                End If
                            Next
                        End If
                        ' If we don't find it - use NOK:
                        If EmptyString(sAgr) Then
                            If bLog Then
                                oBabelLog.Heading = "PelnoVik Varsel: "
                                oBabelLog.AddLogEvent("Finner ikke avtale for klient " & sPrevCurrency & " for valutakode " & sFound & ". Gjør om avtale! (TreatSGFactoring)", 4)
                            End If
                            ' Must see if we have NOK:
                            For iAgrCounter = 0 To UBound(aValidCurrencies, 2)
                                If aValidCurrencies(1, iAgrCounter) = "NOK" Then
                                    sAgr = aValidCurrencies(0, iAgrCounter)

                                    Exit For
                                End If
                            Next
                            If EmptyString(sAgr) Then
                                sAgr = "001"
                            End If

                        End If

                        If oPayment.PayCode = "710" Then
                            oPayment.VB_ClientNo = "K\" & sPrevCurrency & "_" & sAgr
                            oPayment.I_Account = "K\" & sPrevCurrency & "_" & sAgr
                        Else
                            oPayment.VB_ClientNo = "F\" & sPrevCurrency & "_" & sAgr
                            oPayment.I_Account = "F\" & sPrevCurrency & "_" & sAgr
                        End If

                    End If ' iAgreementAccounting 
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' Finally; check countrycodes in 710-records
        ' New 01.02.2017
        If Dir$(My.Application.Info.DirectoryPath & "\Mapping\Omregningstabell_Landkoder.csv") <> "" Then
            sExtractInformation = "Klar for å åpne landkodefil"
            ' Tilfelle ulik struktur i parametertavlene.
            oFs = New Scripting.FileSystemObject
            oFile = oFs.OpenTextFile(My.Application.Info.DirectoryPath & "\Mapping\Omregningstabell_Landkoder.csv", Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
            sExtractInformation = "Åpnet landkodefil"
            ' bx counts lines read, so the first line is skipped as a header. Rows are kept only
            ' when field 3 is a non-empty number, storing field 3 as the code in row 0 and field 2
            ' as the country in row 1.
            Do While Not oFile.AtEndOfStream = True
                sString = oFile.ReadLine
                bx = bx + 1
                If bx > 1 Then
                    sKode = xDelim(sString, ";", 3, "", "", "")
                    If Not EmptyString(sKode) And IsNumeric(sKode) Then
                        sLand = xDelim(sString, ";", 2, "", "", "")
                        ' aCountryCodes grows by one column per accepted row; ReDim Preserve can
                        ' only change the last dimension, which is why entries run along the
                        ' second index.
                        If Array_IsEmpty(aCountryCodes) Then
                            ReDim aCountryCodes(1, 0)
                        Else
                            ReDim Preserve aCountryCodes(1, UBound(aCountryCodes, 2) + 1)
                        End If
                        aCountryCodes(0, UBound(aCountryCodes, 2)) = sKode
                        aCountryCodes(1, UBound(aCountryCodes, 2)) = sLand
                    End If
                End If
            Loop
            sExtractInformation = "Lest landkodefil"
            If Not (oFile Is Nothing) Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not (oFs Is Nothing) Then
                oFs = Nothing
            End If
            sExtractInformation = "Lukket landkodefil"
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only 710 payments with an empty or 000 I_CountryCode are changed. Their
                        ' E_CountryCode is matched against the country row and the numeric code is
                        ' written back, or an empty string when nothing matches.
                        If oPayment.PayCode = "710" Then
                            If EmptyString(oPayment.I_CountryCode) Or oPayment.I_CountryCode = "000" Then
                                If oPayment.E_CountryCode <> sTempMON_InvoiceCurrency Then
                                    sKode = ""
                                    For iCountryCounter = 0 To UBound(aCountryCodes, 2)
                                        If oPayment.E_CountryCode = aCountryCodes(1, iCountryCounter) Then
                                            sKode = aCountryCodes(0, iCountryCounter)
                                            Exit For
                                        End If
                                    Next
                                End If
                                oPayment.I_CountryCode = sKode
                                ' Remembering the code lets the next 710 payment with the same
                                ' E_CountryCode skip the search and keep sKode.
                                sTempMON_InvoiceCurrency = oPayment.E_CountryCode
                            End If
                        End If
                    Next
                Next
            Next
            sExtractInformation = "Etter utbytting av landkoder"
        End If

        ' The connection is closed here on the normal path and in the handler on the error path.
        If Not (oDal Is Nothing) Then
            oDal.Close()
            oDal = Nothing
        End If
        Return True

ERR_TreatSGFactoring:

        ' Closes the connection and the country file before raising error 15019. The message names
        ' the client number and currency from the last lookup plus the step in
        ' sExtractInformation, or reports missing database contact when the login did not succeed.
        If Not (oDal Is Nothing) Then
            oDal.Close()
            oDal = Nothing
        End If
        If Not (oFile Is Nothing) Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not (oFs Is Nothing) Then
            oFs = Nothing
        End If

        If Not bConnected Then
            If bLog Then
                oBabelLog.Heading = "PelnoVik Feil: "
                oBabelLog.AddLogEvent("TreatSGFactoring - Får ikke kontakt med Velriza/PelnoVik databasen (TreatSGFactoring) " & sExtractInformation, 2)
            End If
            Err.Raise(15019, "ErrorTreatSGFactoring", "Får ikke kontakt med Velriza/PelnoVik databasen (TreatSGFactoring) " & sExtractInformation)
        Else
            If bLog Then
                oBabelLog.Heading = "PelnoVik Feil: "
                oBabelLog.AddLogEvent("TreatSGFactoring - Uspesifisert feil " & sPrevCurrency & " for valutakode " & sFound & " (TreatSGFactoring) " & sExtractInformation, 2)
            End If
            Err.Raise(15019, "ErrorTreatSGFactoring", LRS(15019, sPrevCurrency, sFound) & " " & sExtractInformation)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Scans all files for the first 701 or 709 payment whose first invoice has the given customer
    ''' number and is not yet marked Structured. It takes that payment's transfer currency and sets
    ''' Structured, so the next 710 payment for the same customer picks another 701/709 payment. The
    ''' three Exit For checks leave the payment, batch and file loops in turn once a match is found.
    ''' </summary>
    Private Function FindSGFactoringCurrency(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef sCustomerNo As String) As String
        'This function is used to find the currency used on the corresponding
        'factoring row. The account from the buyers country is not taken into
        'account, but we assume only one payment for the same customer, same date
        Dim sCurrencyCode As String
        Dim bFound As Boolean

        bFound = False
        On Error GoTo ERR_FindSGFactoringCurrency

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.PayCode = "701" Or oPayment.PayCode = "709" Then
                        If oPayment.Invoices.Item(1).CustomerNo = sCustomerNo And Not oPayment.Structured Then
                            sCurrencyCode = oPayment.MON_TransferCurrency
                            oPayment.Structured = True
                            bFound = True
                            Exit For
                        End If
                    End If
                Next oPayment
                If bFound Then
                    Exit For
                End If
            Next oBatch
            If bFound Then
                Exit For
            End If
        Next oBabelFile

        ' No match leaves sCurrencyCode empty, so NOK is returned.
        If EmptyString(sCurrencyCode) Then
            'Return default currency as NOK
            sCurrencyCode = "NOK"
        End If
        Return sCurrencyCode

ERR_FindSGFactoringCurrency:
        ' Any error gives an empty string, which the caller then writes as the payment's currency.
        Return ""
    End Function
End Module

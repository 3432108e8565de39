' Reads one payment row from a Visma database reader into this Payment's payer, receiver, bank,
' date, currency, charge, exchange-rate and forward-contract fields, cleaning most values with
' StripSpecialChars. It then adds one Invoice, wires it to this payment's file, profile and cargo,
' and lets Invoice.ReadVisma_Database read its own fields from the same DAL.
' Visma_DeterminePaymentType runs after that invoice read, because it inspects the invoices'
' Unique_Id and InvoiceNo to choose sPayType and sPayCode. The resulting pay type, amounts and
' dates finally feed sMergeCriteria. Any exception is rethrown as a PaymentException that carries
' this payment, the import line buffer and the imported file name.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Forms
Imports System.Text.Encoding


Partial Public Class Payment


#Region "Local variables"

    ' To hold the input oFile object;

    'To hold a reference to correct profile object

    'To hold the collection of Invoices

    ' XNET 23.06.2010
    '30.03.2018 - new parameter to contain Visma databasename when using SQL


    'XokNET 25.06.2013

#End Region


    ''' <summary>
    ''' Reads the current reader row into this payment and its single new invoice. The DAL that
    ''' Invoice.ReadVisma_Database returns replaces the caller's reference, so the caller continues
    ''' with the reader state the invoice step left behind. sMySQL is only passed through to the
    ''' invoice.
    ''' </summary>
    Friend Function ReadVisma_Database(ByRef oMyExternalDal As DAL, ByVal sMySQL As String) As DAL
        '
        Dim oInvoice As Invoice
        Dim bNewInvoiceCreated As Boolean
        Dim sTmpDateString As String
        ' Taken from the invoice after it has read its row, and used as part of every merge
        ' criteria string below.
        Dim sSupplierNo As String
        Dim bReadLine As Boolean
        Dim bCreateInvoice As Boolean
        Dim bCreatePayment As Boolean
        ' Stays Nothing when ReceiptPostgiro is empty. Len(Nothing) is 0, so the postgiro override
        ' further down is then skipped.
        Dim sPostgironr As String
        Dim sTmp As String
        Dim sCheckString As String
        Dim sFirmCountry As String

        ' Every step below sits inside this Try, so a failed conversion (for example CInt on a
        ' malformed DebitDate) ends in the PaymentException at the end.
        Try

            Debug.WriteLine("Starter lesing av fil")

            bNewInvoiceCreated = False


            sFormatType = "Visma_Database"    ' Denne settes bare pr Payment, ikke pr dalufil

            ' These defaults are replaced when Visma_DeterminePaymentType runs after the invoice
            ' has been read.
            sPayType = "D"  ' Settes til I hvis det finnes IPS-avtale
            sPayCode = "150"
            ' ExchRate settes til 100, slik at vi ignorerer denne i filene
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100

            ' Check how we should treat multiple Invoices on each payment, will it be merged or not?
            ' 1 gives merge=False, all other values give Merge = True
            sCheckString = "OneInvoiceEachPayment"
            ' The value is compared as a string, so only an exact "1" turns merging off. Values
            ' such as "01" or "" leave bMergeThis True.
            If oMyExternalDal.Reader_GetString("OneInvoiceEachPayment", True) = "1" Then
                bMergeThis = False
            Else
                bMergeThis = True
            End If

            'Temporary solution
            sE_AccountSuffix = oMyExternalDal.Reader_GetString("BatchRemittance", True).Replace(" ", "")

            '*** HEADER: ***
            sCheckString = "LineType"
            ' Removing spaces means a value like "4 3" becomes "43". Visma_DeterminePaymentType
            ' selects the pay type from this value.
            sVoucherType = oMyExternalDal.Reader_GetString("LineType", True).Replace(" ", "")

            ' 27.12.2018 - Added next If
            If Val(oMyExternalDal.Reader_GetString("AllowNegativValue", True)) = 1 Then
                ' Val treats "1", " 1" and "1.0" alike, and non-numeric text gives 0, which takes
                ' the Else branch. This flag later decides whether credit notes get a later
                ' payment date in the Case "10" branch.
                bMATCH_DifferenceExact = True   ' Don't allow match diff
            Else
                bMATCH_DifferenceExact = False  ' Allow Match_DifferentExact
            End If
            sCheckString = "OurPmtAcc"
            sI_Account = StripSpecialChars(oMyExternalDal.Reader_GetString("OurPmtAcc", True).Replace(" ", ""))

            sCheckString = "FirmAd1"
            ' Spaces are removed from the payer address lines as well as from the account, so
            ' "Main Street 1" is stored as "MainStreet1". Receiver addresses further down keep
            ' their spaces.
            sI_Adr1 = StripSpecialChars(oMyExternalDal.Reader_GetString("FirmAd1", True).Replace(" ", ""))

            sCheckString = "FirmAd2"
            sI_Adr2 = StripSpecialChars(oMyExternalDal.Reader_GetString("FirmAd2", True).Replace(" ", ""))

            sCheckString = "FirmAd3"
            sI_Adr3 = StripSpecialChars(oMyExternalDal.Reader_GetString("FirmAd3", True).Replace(" ", ""))

            sCheckString = "FirmPNo"
            sI_Zip = StripSpecialChars(oMyExternalDal.Reader_GetString("FirmPNo", True).Replace(" ", ""))

            sCheckString = "FirmPArea"
            sI_City = StripSpecialChars(oMyExternalDal.Reader_GetString("FirmPArea", True).Replace(" ", ""))

            sCheckString = "FirmCountry"
            sI_CountryCode = StripSpecialChars(oMyExternalDal.Reader_GetString("FirmCountry", True).Replace(" ", ""))
            ' An empty payer country defaults to NO. The country is read again after the invoice
            ' step, which overwrites this value.
            If EmptyString(sI_CountryCode) Then
                sI_CountryCode = "NO"
            End If
            sCheckString = "Info1"

            ' 29.08.2016 added next If / End if
            sCheckString = "ReceiptPostgiro"
            ' The field is read twice: first raw, to test for emptiness, then again to clean it.
            sTmp = oMyExternalDal.Reader_GetString("ReceiptPostgiro", True)
            If Not (EmptyString(sTmp)) Then

                sPostgironr = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptPostgiro", True).Replace(" ", ""))
                ' Spaces and dots are both removed, so "12 34.56-7" becomes "123456-7". The hyphen
                ' is kept for the comparison with sE_Account below.
                sPostgironr = StripSpecialChars(sPostgironr.Replace(".", ""))

            End If

            '*** E_Account ***
            sCheckString = "ReceiptAcc"
            ' Classifies the receiver account. "0" means no account. Otherwise the default is
            ' Bankgiro; more than 8 characters without a hyphen means a bank account; a hyphen in
            ' the second-last position means PlusGiro. Two or fewer characters blank the account
            ' but keep the Bankgiro type.
            sTmp = oMyExternalDal.Reader_GetString("ReceiptAcc", True)
            If Not (EmptyString(sTmp)) Then

                sE_Account = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptAcc", True).Replace(" ", ""))
                sE_Account = StripSpecialChars(sE_Account.Replace(".", ""))

                If sE_Account = "0" Then
                    sE_Account = ""
                    eE_AccountType = BabelFiles.AccountType.NoAccountType
                Else
                    eE_AccountType = BabelFiles.AccountType.SE_Bankgiro
                    If EmptyString(sE_Account) Then
                        eE_AccountType = BabelFiles.AccountType.NoAccountType
                    Else
                        ' Example: "12345678901" has 11 characters and no hyphen, so it is a bank
                        ' account. "12345678" has only 8 characters, so it stays Bankgiro.
                        ' "5050-1055" contains a hyphen that is not second-last, so it stays
                        ' Bankgiro with the hyphen kept.
                        If InStr(sE_Account, "-", CompareMethod.Text) = 0 And Len(sE_Account) > 8 Then
                            ' XokNET 07.02.2017 made it possible to have 12-digit bankaccounts
                            'Then bankaccount
                            eE_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            sE_Account = sE_Account.Replace("-", "")
                        Else
                            If Len(sE_Account) > 2 Then ' To force xx-letter fields in file to "blank"
                                ' Mid(s, Len - 1, 1) is the second-last character. For "1234567-8"
                                ' that is "-", so the type becomes PlusGiro and the account is
                                ' stored as "12345678".
                                If Mid(sE_Account, Len(sE_Account) - 1, 1) = "-" Then
                                    eE_AccountType = BabelFiles.AccountType.SE_PlusGiro
                                    sE_Account = sE_Account.Replace("-", "")
                                End If
                            Else
                                sE_Account = ""
                            End If
                        End If
                    End If
                End If
            End If
            ' A postgiro number wins when no usable account was read (including the "0" case) or
            ' when it equals the account. It then forces the type to PlusGiro. A different bank
            ' account takes precedence over the postgiro.
            If Len(sPostgironr) > 0 Then
                If sE_Account = sPostgironr Or sE_Account = "" Then
                    sE_Account = sPostgironr
                    eE_AccountType = BabelFiles.AccountType.SE_PlusGiro
                Else
                    'Just leave this, if bankaccount is given as well as postgiro
                End If
            End If

            sCheckString = "ChequeType.SendToReceiver"
            ' With no receiver account left after the steps above, the payment is marked to be
            ' sent as a cheque to the receiver.
            If EmptyString(sE_Account) Then
                eCheque = BabelFiles.ChequeType.SendToReceiver
            End If

            '*** E_Name & E_Adr ***
            sCheckString = "ReceiptNm"
            sE_Name = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptNm", True))

            sCheckString = "ReceiptAd1"
            sE_Adr1 = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptAd1", True))

            sCheckString = "ReceiptAd2"
            sE_Adr2 = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptAd2", True))

            sCheckString = "ReceiptAd3"
            sE_Adr3 = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptAd3", True))

            sCheckString = "ReceiptPNo"
            ' Spaces are removed after stripping, so "123 45" becomes "12345". The zip length is
            ' used to guess the country further down.
            sE_Zip = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptPNo", True)).Replace(" ", "")


            '21.12.2018 - Fjernet håndtering for oss som ikke har postnr i landskoder
            sCheckString = "ReceiptPArea"
            sE_City = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptPArea", True))

            '*** E_prosject ***
            sCheckString = "ReceiptOrgNo"
            sE_OrgNo = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptOrgNo", True).Replace(" ", ""))

            '*** BANK_ ***
            sCheckString = "ReceiptSwiftCode"
            sBANK_SWIFTCode = Trim(StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptSwiftCode", True).Replace(" ", "")))
            sCheckString = "ReceiptBankcode"
            ' Any PlusGiro receiver gets this fixed SWIFT code, whatever ReceiptSwiftCode held.
            ' The account type must therefore be settled before this point.
            If eE_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                sBANK_SWIFTCode = "NDEASESS"
            Else
                ' leave bankcode as it is;
            End If
            sBANK_BranchNo = Trim(StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptBankcode", True)))

            sCheckString = "ReceiptBankCountry" ' Landsextension for Mottaker i BIC. brukes hvis BIC oppgitt under debet og landkode er oppgitt under kredit, hvis BIC oppgitt under kredit blir landkode utledet fra BIC
            sBANK_CountryCode = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptBankCountry", True))
            sE_CountryCode = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptCountry", True))
            ' The receiver country falls back in order: ReceiptCountry, then characters 5 and 6 of
            ' the SWIFT code (the BIC country part, so "NDEASESS" gives "SE"), then
            ' ReceiptBankCountry.
            If EmptyString(sE_CountryCode) Then
                If Not EmptyString(sBANK_SWIFTCode) Then
                    sE_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
                Else
                    If Not EmptyString(sBANK_CountryCode) Then
                        sE_CountryCode = sBANK_CountryCode
                    End If
                End If
            End If
            'New 31.05.2016 - if no swift, bank country or country on creditor, find it:
            If EmptyString(sE_CountryCode) Then
                ' The last fallback guesses from the zip length: 5 characters gives SE, and any
                ' other length, including empty, gives NO. For example "12345" gives SE and "0150"
                ' gives NO.
                If Len(sE_Zip) = 5 Then
                    sE_CountryCode = "SE"
                ElseIf Len(sE_Zip) = 4 Then
                    sE_CountryCode = "NO"
                Else
                    sE_CountryCode = "NO"
                End If
            End If
            sCheckString = "ReceiptSwiftAd1"
            sBANK_Name = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptSwiftAd1", True))
            ' The bank name and address lines are trimmed after stripping, but their inner spaces
            ' are kept.
            sBANK_Name = sBANK_Name.Trim

            sCheckString = "ReceiptSwiftAd2"
            sBANK_Adr1 = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptSwiftAd2", True))
            sBANK_Adr1 = sBANK_Adr1.Trim

            sCheckString = "ReceiptSwiftAd3"
            sBANK_Adr2 = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptSwiftAd3", True))
            sBANK_Adr2 = sBANK_Adr2.Trim

            sCheckString = "ReceiptSwiftAd4"
            sBANK_Adr3 = StripSpecialChars(oMyExternalDal.Reader_GetString("ReceiptSwiftAd4", True))
            sBANK_Adr3 = sBANK_Adr3.Trim


            '*** BANK_Account ***
            sCheckString = "DebitDate"
            sTmp = oMyExternalDal.Reader_GetString("DebitDate", True)
            If Not (EmptyString(sTmp)) Then

                sTmpDateString = oMyExternalDal.Reader_GetString("DebitDate", True)
                ' Expects an eight-digit yyyyMMdd string: the first four characters are the year,
                ' characters 5 and 6 the month, and the last two the day. When DebitDate is empty,
                ' dDate_Payment keeps whatever value it already had.
                dDate_Payment = DateSerial(CInt(Microsoft.VisualBasic.Left(sTmpDateString, 4)), CInt(Mid(sTmpDateString, 5, 2)), CInt(Microsoft.VisualBasic.Right(sTmpDateString, 2)))

                ' 06.05.2016 added testing on date_Payment < Today
                If dDate_Payment < Date.Today Then
                    ' A debit date in the past is moved to today, so the payment is never dated
                    ' before today when DebitDate is given.
                    dDate_Payment = Date.Today
                End If
            End If

            '*** DATE_ ***
            sCheckString = "ValueDate"
            ' The value date copies the payment date after that clamp.
            dDATE_Value = dDate_Payment

            '*** MON_ ***
            sCheckString = "InvoISO"
            sMON_InvoiceCurrency = StripSpecialChars(oMyExternalDal.Reader_GetString("InvoISO", True))

            sCheckString = "PayISO"
            sMON_TransferCurrency = StripSpecialChars(oMyExternalDal.Reader_GetString("PayISO", True))
            sCheckString = "sMON_TransferCurrency"
            If EmptyString(sMON_TransferCurrency) Then
                ' When PayISO is empty, the transfer currency falls back to the invoice currency.
                sMON_TransferCurrency = StripSpecialChars(sMON_InvoiceCurrency)
            End If

            ' Added 20.09.2013 as we dont get the correct Currency from elsewhere;
            sMON_OriginallyPaidCurrency = StripSpecialChars(oMyExternalDal.Reader_GetString("PayISO", True))

            sMON_LocalCurrency = oMyExternalDal.Reader_GetString("Cur", True)


            sCheckString = "sRef_Own"
            ' The own reference joins the Visma form number, the business partner number and the
            ' payment line number with semicolons, for example "12;345;6". CheckAccountNo receives
            ' it below.
            sREF_Own = sVisma_FrmNo & ";" & oMyExternalDal.Reader_GetString("BPartNo", True) & ";" & oMyExternalDal.Reader_GetString("PmtLineNo", True)


            sI_Client = sVisma_DatabaseName

            sCheckString = "CostDomestic"
            ' Domestic charges: "BEN" or "1" means the payer is not charged. An empty value or
            ' anything else means the payer is charged. Option Compare Text makes "ben" match
            ' "BEN" too.
            sTmp = oMyExternalDal.Reader_GetString("CostDomestic", True)
            If Not (EmptyString(sTmp)) Then

                sTmp = StripSpecialChars(oMyExternalDal.Reader_GetString("CostDomestic", True))
                If sTmp = "BEN" Then
                    bMON_ChargeMeDomestic = False
                ElseIf sTmp = "1" Then
                    bMON_ChargeMeDomestic = False
                Else
                    bMON_ChargeMeDomestic = True
                End If
            Else
                bMON_ChargeMeDomestic = True
            End If
            sCheckString = "CostForeign"
            sTmp = oMyExternalDal.Reader_GetString("CostForeign", True)
            If Not (EmptyString(sTmp)) Then

                sTmp = StripSpecialChars(oMyExternalDal.Reader_GetString("CostForeign", True))
                ' Kill last spaces if present;
                sTmp = Trim(sTmp)
                ' "OUR" sets only the abroad flag and leaves the domestic flag from CostDomestic.
                ' Every other non-empty value sets both flags, overwriting the CostDomestic
                ' result.
                If sTmp = "OUR" Then
                    bMON_ChargeMeAbroad = True
                Else
                    ' With this cargo value: "2" gives domestic True and abroad False; "0" gives
                    ' both True; any other value gives domestic True and abroad False.
                    If oCargo.Temp = 114 Then
                        If sTmp = "2" Then
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                        ElseIf sTmp = "0" Then
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = True
                        Else
                            bMON_ChargeMeAbroad = False
                            bMON_ChargeMeDomestic = True
                        End If
                    Else
                        ' Otherwise: "0" gives domestic True and abroad False; "2" gives both
                        ' False; "3" gives both True; any other value gives domestic True and
                        ' abroad False.
                        If sTmp = "0" Then
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                        ElseIf sTmp = "2" Then
                            bMON_ChargeMeDomestic = False
                            bMON_ChargeMeAbroad = False
                        ElseIf sTmp = "3" Then
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = True
                        Else
                            bMON_ChargeMeAbroad = False
                            bMON_ChargeMeDomestic = True
                        End If
                    End If
                End If

            Else
                ' An empty CostForeign also resets the domestic flag to True. So CostDomestic
                ' "BEN" with an empty CostForeign still ends up charging the payer domestically.
                bMON_ChargeMeAbroad = False
                bMON_ChargeMeDomestic = True

            End If

            '*** ERA_ ***
            sCheckString = "AgreedExchRate"
            ' The comma is changed to a dot before Val, so "9,87" gives 9.87. When the field is
            ' empty, nERA_ExchRateAgreed keeps its earlier value.
            sTmp = oMyExternalDal.Reader_GetString("AgreedExchRate", True)
            If Not (EmptyString(sTmp)) Then
                ' 09.06.2016 changed from convert to Val
                nERA_ExchRateAgreed = Val(oMyExternalDal.Reader_GetString("AgreedExchRate", True).Replace(",", "."))

            End If
            sCheckString = "AgreedWith"
            sERA_DealMadeWith = StripSpecialChars(oMyExternalDal.Reader_GetString("AgreedWith", True))

            '*** FRW_ ***
            sCheckString = "TermContract"
            sTmp = oMyExternalDal.Reader_GetString("TermContract", True)
            If Not (EmptyString(sTmp)) Then

                sFRW_ForwardContractNo = StripSpecialChars(oMyExternalDal.Reader_GetString("TermContract", True))
                ' A contract number of "0" is treated as no forward contract.
                If sFRW_ForwardContractNo = "0" Then
                    sFRW_ForwardContractNo = ""
                End If

            End If
            sCheckString = "TermExchRate"
            sTmp = oMyExternalDal.Reader_GetString("TermExchRate", True)
            If Not (EmptyString(sTmp)) Then
                ' 09.06.2016 changed from convert to Val
                nFRW_ForwardContractRate = Val(oMyExternalDal.Reader_GetString("TermExchRate", True).Replace(",", "."))

            End If


                sCheckString = "PmtMethod"
                ' PmtMethod "2" marks a transfer to our own account, and "1" below marks a
                ' priority payment. Both flags are only ever set to True here.
                ' Visma_DeterminePaymentType turns them into pay codes.
                If oMyExternalDal.Reader_GetString("PmtMethod", True) = "2" Then
                    bToOwnAccount = True
                End If

                sCheckString = "PmtMethod"
                If oMyExternalDal.Reader_GetString("PmtMethod", True) = "1" Then
                    bPriority = True
                End If

                sCheckString = "PaymentLine"
            ' The ExtraD fields hold the raw, uncleaned reader values.
            sExtraD1 = oMyExternalDal.Reader_GetString("PmtLineNo", True)

                sCheckString = "LineNo"
            sExtraD2 = oMyExternalDal.Reader_GetString("LineNo", True)

                sCheckString = "PaymentTypes"
            sExtraD3 = oMyExternalDal.Reader_GetString("PaymentTypes", True)
            sExtraD4 = oMyExternalDal.Reader_GetString("Info4", True)


            ' XOKNET 30.12.2010
            ' Flyttet sjekk av profile-logikk fra Invoice til Payment
            bReadLine = True
            ' These locals are set to fixed values, so the profile check and the invoice creation
            ' below both run on every call.
            bCreateInvoice = True
            bCreatePayment = False

            sCheckString = "CheckAccountNo"
            ' Check i_account against profiles, to import correct client
            If bReadLine Then
                If bProfileInUse Then
                    ' With a profile in use, the payer account and own reference pick the output
                    ' file id.
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' create invoice, which in turn will create payments and freetexts
            If bCreateInvoice Then
                sCheckString = "Creating oInvoice"
                ' The invoice is given its file, profile, cargo, import format, status code and
                ' form number before it reads its own row at the next call.
                oInvoice = oInvoices.Add("")

                ' XNET 23.06.2010
                oInvoice.objFile = oFile

                If bProfileInUse Then
                    oInvoice.VB_Profile = oProfile
                End If
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode

                'added next line 04.10.2011;
                oInvoice.Visma_FrmNo = sVisma_FrmNo

                ' The invoice reads from the same DAL row. The DAL it returns becomes the one this
                ' method works with and returns.
                oMyExternalDal = oInvoice.ReadVisma_Database(oMyExternalDal, sMySQL)

                ' An invoice that read no transferred amount inherits the payment's
                ' nMON_TransferredAmount.
                If oInvoice.MON_TransferredAmount = 0 Then
                    oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                End If
                sSupplierNo = oInvoice.SupplierNo
                    bNewInvoiceCreated = True
                End If


            ' XOKNET 04.05.2010
            ' Moved code before line below;
            Visma_DeterminePaymentType(sFirmCountry)

            ' XNET 08.07.2011
            ' Add Paytype to oCargo
            oCargo.PayType = sPayType

            ' XokNET 09.10.2014 - Next If extracted from ReadBbsArFile
            If sPayType = "I" Then
                If Not EmptyString(sE_Zip & sE_City) Then
                    ' XokNET 21.03.2013 - changed to Trim whole string due to SE 12345Enkoping
                    sE_Adr3 = Trim((sE_Zip & " " & sE_City))
                    sE_Zip = ""
                    sE_City = ""
                End If
            End If


            ' Wait with adding to the global nInvoiceAmount until we are done merging Invoices
            ' NB! This must only be done once since we are adding to nInvoiceAmount
            nMON_InvoiceAmount = 0
            ' The amount is reset to zero right before this call. The Case "10" branch below then
            ' reads nMON_InvoiceAmount as left by it.
            AddInvoiceAmountOnPayment()
            ' 14.10.2019 - new code to add TransferredAmount
            AddTransferredAmountOnPayment()


            sCheckString = "Determine paymenttype"

            ' AccountnoISO is for account owner (our account) in 
            ' SE will it be always be same as RaAccIsoCode, thus no need to read it
            ' in SE. In NO/DK RaAccIsoCode will be used for INTERNAL tranfers (Eg. from NO-account to DK-account);

            If Not (EmptyString(oMyExternalDal.Reader_GetString("OurAccISO", True))) Then
                ' This is read after the pay type has been decided, so Visma_DeterminePaymentType
                ' does not see the account currency. An empty OurAccISO gives NOK.
                sMON_AccountCurrency = StripSpecialChars(oMyExternalDal.Reader_GetString("OurAccISO", True))
            Else
                sMON_AccountCurrency = "NOK"
            End If
            If Not (EmptyString(oMyExternalDal.Reader_GetString("FirmCountry", True))) Then
                ' This re-read overwrites the earlier payer country without removing spaces. An
                ' empty value sets both the country and sFirmCountry to NO.
                sI_CountryCode = StripSpecialChars(oMyExternalDal.Reader_GetString("FirmCountry", True))
            Else
                sFirmCountry = "NO"
                sI_CountryCode = "NO"
            End If
            If sI_CountryCode = "SE" Then
                ' For a Swedish payer, "1" in CyrrencyCode makes the account currency follow
                ' PayISO. Otherwise OurAccISO is used, with SEK when it is empty.
                If oMyExternalDal.Reader_GetString("CyrrencyCode", True) = "1" Then
                    sMON_AccountCurrency = StripSpecialChars(Trim(oMyExternalDal.Reader_GetString("PayISO", True)))
                Else
                    If Not (EmptyString(oMyExternalDal.Reader_GetString("OurAccISO", True))) Then
                        sMON_AccountCurrency = StripSpecialChars(Trim(oMyExternalDal.Reader_GetString("OurAccISO", True)))
                    Else
                        sMON_AccountCurrency = "SEK" ' Is this correct???
                    End If

                End If
            End If

            ' Each merge key concatenates payer account, transfer currency, receiver account,
            ' supplier number, SWIFT, branch, both charge flags (rendered as "True" or "False"), a
            ' quote, "/d" and the payment date. The cargo value chooses a variant of this key.
            Select Case oCargo.Temp
                ' 15.01.09;
                Case "4"
                    ' 11.04.2014
                    ' changed, due to KID on invoice num in Visma;
                    If sPayType = "I" Or oInvoices.Item(1).Unique_Id = "" And oInvoices.Item(1).InvoiceNo = "" And oInvoices.Item(1).MON_InvoiceAmount > 0 Then
                        ' In VB, And binds tighter than Or. The "U" marker is therefore used for
                        ' any international payment, or when the first invoice has neither KID nor
                        ' invoice number and a positive amount. All other cases get "S".
                        sMergeCriteria = sI_Account & sMON_TransferCurrency & sE_Account & sSupplierNo & sBANK_SWIFTCode & sBANK_BranchNo & bMON_ChargeMeDomestic & bMON_ChargeMeAbroad & "U" & """" & "/d" & DateToString(dDate_Payment)
                    Else
                        sMergeCriteria = sI_Account & sMON_TransferCurrency & sE_Account & sSupplierNo & sBANK_SWIFTCode & sBANK_BranchNo & bMON_ChargeMeDomestic & bMON_ChargeMeAbroad & "S" & """" & "/d" & DateToString(dDate_Payment)
                    End If
                Case "10"
                    'message types employeeclaim and salarypayment
                    If bMATCH_DifferenceExact Then
                            ' When exact matching is on and the summed amount is negative, the
                            ' payment date becomes today plus CreditNoteDays. For example "30"
                            ' gives today + 30, while "" or "0" keeps the date. The key below uses
                            ' the shifted date.
                            If nMON_InvoiceAmount < 0 Then
                            'creditre kreditnotaer senere forfallsdato
                            sTmpDateString = oMyExternalDal.Reader_GetString("CreditNoteDays", True)
                            If sTmpDateString = "" Or sTmpDateString = "0" Then
                                ' do nothing
                            Else
                                dDate_Payment = DateAdd(DateInterval.Day, CLng(sTmpDateString), Date.Today)
                            End If
                        End If
                    End If
                    sMergeCriteria = sI_Account & sMON_TransferCurrency & sE_Account & sSupplierNo & sBANK_SWIFTCode & sBANK_BranchNo & bMON_ChargeMeDomestic & bMON_ChargeMeAbroad & """" & "/d" & DateToString(dDate_Payment)

                Case "54"
                    ' Outgoing KID payments add the first invoice's KID and Str(Index) in front of
                    ' the key. Str puts a leading space before a positive number, so Index 3 adds
                    ' " 3".
                    If IsOutgoingKIDPayment(sPayCode) Then
                        ' 20.03.2017 Added counter "Index" for suppliers that is enrolled in several payment lanes
                        sMergeCriteria = oInvoices.Item(1).Unique_Id & Str(Index) & sI_Account & sMON_TransferCurrency & sE_Account & sSupplierNo & sBANK_SWIFTCode & sBANK_BranchNo & bMON_ChargeMeDomestic & bMON_ChargeMeAbroad & """" & "/d" & DateToString(dDate_Payment)
                    Else
                        sMergeCriteria = sI_Account & sMON_TransferCurrency & sE_Account & sSupplierNo & sBANK_SWIFTCode & sBANK_BranchNo & bMON_ChargeMeDomestic & bMON_ChargeMeAbroad & """" & "/d" & DateToString(dDate_Payment)
                    End If

                Case Else
                    sMergeCriteria = sI_Account & sMON_TransferCurrency & sE_Account & sSupplierNo & sBANK_SWIFTCode & sBANK_BranchNo & bMON_ChargeMeDomestic & bMON_ChargeMeAbroad & """" & "/d" & DateToString(dDate_Payment)
            End Select


        Catch ex As Exception
            ' Wraps any failure with this payment, the current import line buffer and the imported
            ' file name, keeping the original exception as inner exception.
            Throw New PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))
        End Try

        ' Not reached after an exception, because the Catch rethrows.
        Return oMyExternalDal
    End Function
    ''' <summary>
    ''' Sets sPayType, bStructured, sPayCode and bBANK_I_Domestic from the voucher type, the
    ''' invoices' KID and invoice numbers, and the priority, own-account and missing-account flags.
    ''' For Danish KIDs it can shorten invoice Unique_Id values.
    ''' </summary>
    Friend Function Visma_DeterminePaymentType(ByVal sFirmCountry As String) As Boolean

        Dim bOKKID As Boolean
        Dim oInvoice As Invoice
        Dim sOurAccountCorrBIC As String
        Dim sKID As String


        bOKKID = False
        bStructured = True
        sPayType = "D"
        sKID = ""

        ' Voucher types "4", "21" and "24" are domestic ("D"). Type "43" and every unlisted type
        ' are international ("I").
        Select Case sVoucherType

            Case "4" ' salarypt
                ' 09.12.2013 changed so that salarypayments are all treated as national
                sPayType = "D"
                ' The salary KID flag survives only if the pay code ends up as 301 and no override
                ' further down applies.
                bOKKID = True

            Case "21" ' supplier payment
                sPayType = "D"

            Case "24"
                sPayType = "D"
            Case "43" ' transfer between companies often cross country 
                sPayType = "I"

            Case Else
                sPayType = "I"
        End Select


        ' 31.03.2020 - to know that it is a company transfer.
        If sVoucherType <> "43" Then
            bBANK_I_Domestic = False
        Else
            ' Only voucher type "43" marks the payer bank as domestic.
            bBANK_I_Domestic = True
        End If

        sPayCode = "150"

        ' Check if any of the Invoices has detailed information like KID
        For Each oInvoice In oInvoices
            ' bStructured is overwritten on each invoice, so it reflects the last one. sPayCode
            ' stays 301 once any invoice has a KID. For invoices [KID "123", none], bStructured
            ' ends False while sPayCode stays 301.
            If EmptyString(oInvoice.Unique_Id) And EmptyString(oInvoice.InvoiceNo) Then
                ' Act as if no structured data
                bStructured = False
            Else

                bStructured = True
                If Not EmptyString(oInvoice.Unique_Id) Then
                    sPayCode = "301" ' Billpayment with KID
                    ' sKID holds the trimmed KID of the last invoice that has one.
                    sKID = oInvoice.Unique_Id.Trim
                End If
            End If
        Next oInvoice


        ' The overrides below run in order, so the last matching one wins. For example, a priority
        ' payment to our own account ends as 403, and each override clears the KID flag.
        If sPayCode <> "301" Then
            bOKKID = False
        End If

        If bPriority Then
            sPayCode = "175"
            bOKKID = False
        End If
        If sE_Account = "" Then
            sPayCode = "160"
            bOKKID = False
        End If
        If bToOwnAccount Then ' add here
            sPayCode = "403"
            bOKKID = False
        End If


        ' Check if payment is acctually nordic;
        ' Changed 12.01.2010 - only check if bOKKID is true
        If bOKKID Then
            ' bOKKID can only still be True for voucher type "4" with a KID and no override. In
            ' that case an invoice in DKK marks the account country as DK.
            If sMON_InvoiceCurrency = "DKK" Then
                sBANK_AccountCountryCode = "DK"
            End If
        End If

        ' Only DK changes anything here. The first two KID digits choose the pay code, for example
        ' a KID starting "71" gives 371. Other prefixes, or a KID of two or fewer characters, keep
        ' the code set above.
        Select Case sBANK_AccountCountryCode
            Case "NO"
                'nothing

            Case "SE"
                'nothing

            Case "DK"
                'Make the first two digits of KID the paytype for DK
                If sKID.Length > 2 Then
                    Select Case sKID.Substring(0, 2)

                        Case "04"
                            sPayCode = "304"

                        Case "11"
                            sPayCode = "311"

                        Case "15"
                            sPayCode = "315"

                        Case "71"
                            sPayCode = "371"
                            For Each oInvoice In Me.Invoices
                                If Not EmptyString(oInvoice.Unique_Id) Then
                                    ' A trimmed KID that starts with "71" and is longer than 17
                                    ' characters is cut to its first 17 characters, on every
                                    ' invoice.
                                    If oInvoice.Unique_Id.Trim.Length > 17 Then
                                        If oInvoice.Unique_Id.Trim.Substring(0, 2) = "71" Then
                                            oInvoice.Unique_Id = oInvoice.Unique_Id.Trim.Substring(0, 17)
                                        End If
                                    End If
                                End If
                            Next

                        Case "73"
                            sPayCode = "373"

                        Case "75"
                            sPayCode = "375"
                            For Each oInvoice In Me.Invoices
                                If Not EmptyString(oInvoice.Unique_Id) Then
                                    ' The same rule applies for "75", with a limit of 18
                                    ' characters.
                                    If oInvoice.Unique_Id.Trim.Length > 18 Then
                                        If oInvoice.Unique_Id.Trim.Substring(0, 2) = "75" Then
                                            oInvoice.Unique_Id = oInvoice.Unique_Id.Trim.Substring(0, 18)
                                        End If
                                    End If
                                End If

                            Next

                    End Select
                End If
            Case Else
                'Not an domestic payment
        End Select
    End Function
End Class

' Prepares a set of imported payment files for TBI export. It normalises each payment's bank,
' branch, currency, date and payment-type fields, then can merge payments and regroup batches.
' TreatTBI runs a fixed sequence of passes over every file, batch and payment: split multi-invoice
' payments, look up the debit account in the profile's client setup, choose the TBI payment type,
' reshape ACH batches, merge runs of payments to the same recipient, clean branch and address
' data, and finally split batches that mix domestic and foreign payments. The type pass collects
' batch-wide flags that set the line limit handed to the merge helpers, so it must run before
' merging. Rule breaks are raised as errors rather than returned, so the function returns True
' whenever it finishes.
Option Strict Off
Option Explicit On
Partial Module TreatSpecial
    ''' <summary>
    ''' iMergePayments selects the merge mode: 0 turns merging off, 2 or 3 always use MergeBrutal, 4
    ''' merges only groups holding credit notes, and any other positive value lets MergeAnalyse
    ''' choose between soft and brutal merging. iSorting above 0 calls SortTBI before merging.
    ''' iFilesetup_ID indexes oProfile.FileSetups for the payment type, charges, add-days,
    ''' notification and output setup. sSpecial switches customer-specific branches.
    ''' </summary>
    Public Function TreatTBI(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile, ByVal iMergePayments As Integer, ByVal iSorting As Integer, ByVal iFilesetup_ID As Integer, ByVal sSpecial As String) As Boolean
        '----------error handling----------------------------
        ' ERROR NUMBERS SPECIFIC FOR TREATTBI    17000-17099

        Dim sPaymentType As String, sPaymentTypeTBI As String
        ' These batch-wide flags start True, and any payment that fails the matching test clears
        ' them. They are never reset between files, so together they describe every payment in all
        ' files seen so far. They decide the ACH batch split, the domestic sort and the merge line
        ' limit.
        Dim bAllPaymentsEAP As Boolean = True
        Dim bAllPaymentsGEN As Boolean = True
        Dim bAllPaymentsDomestic As Boolean = True
        ' Unlike its neighbours, this flag gets its start value later, from whether the file setup
        ' names a payment type.
        Dim bAllPaymentsACH As Boolean
        Dim bAllPaymentsLowValue As Boolean = True
        Dim bAllPaymentsDKK As Boolean = True
        Dim sBankCountryCode As String
        Dim iPtr As Integer
        Dim lCounter2 As Long
        Dim sText As String
        Dim oPayments As valdeNia.Payments
        Dim oNewPayment As valdeNia.Payment
        Dim oPaymentCopy As valdeNia.Payment
        Dim oInvoices As valdeNia.Invoices
        Dim oNewInvoice As valdeNia.Invoice
        Dim sISOCountryCode As String
        Dim sRet As String
        Dim sError As String

        Dim sOldI_AccountNo As String
        Dim sI_SWIFTAddress As String
        Dim oFilesetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim oAccount As valdeNia.Account
        Dim bAccountFound As Boolean
        Dim nIBAN As String
        Dim bReportAllPayments As Boolean
        Dim sMsgText As String
        Dim aTBINotificationArray(,) As String
        Dim iMaxLinesAllowedInBabelFile As Integer
        Dim i As Integer
        ' Working arrays for the current merge group, one column per payment. Row 0 holds the
        ' payment Index, row 1 the amount and row 2 the total trimmed freetext length. Positive
        ' amounts go in aAccountArray and negative ones in aAmountArray, and both are passed to
        ' MergeAnalyse and MergeSoft.
        Dim aAccountArray(,) As Object
        Dim aAmountArray(,) As Object
        ' Returned by MergePreControl for a group and passed to MergePostControl after merging,
        ' which checks the merged result against it.
        Dim nNoOfDigitsInMergedRef As Double
        Dim sOldI_Account As String
        Dim sOldE_Account As String
        Dim sOldE_Name As String
        Dim sOldDATE_Payment As String
        Dim sOldMON_InvoiceCurrency As String
        Dim dMergedAmount As Double
        Dim sMergedText As String
        Dim nNoOfTransactionsMerged As Long
        Dim nFirstTransactionToMerge As Long
        Dim bMerged As Boolean
        Dim lCorrectFreetext As Long
        Dim bContinue As Boolean
        Dim sREF_Own_Special As String
        Dim sCurrency As String
        Dim sMon_TransferredCurrency As String
        Dim oBatch1 As valdeNia.Batch
        Dim oBatch2 As valdeNia.Batch
        Dim oBatch3 As valdeNia.Batch
        Dim oBatch4 As valdeNia.Batch
        Dim oBabelBatch As valdeNia.Batch
        Dim bBatchContainsDomestic As Boolean
        Dim bBatchContainsForeign As Boolean
        Dim iBatchIndex1 As Integer
        Dim iBatchIndex2 As Integer
        Dim lNoOfBatches As Integer
        Dim lCount As Integer

        ' Before merging, payments carrying several invoices are split so that every payment holds
        ' exactly one invoice, which lets the merge step regroup invoices freely.
        If iMergePayments > 0 Then
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' Only treat batches containing payments with multiple invoices.
                    ' Splitting every payment and merging them again is very inefficient
                    ' and slows down profiles with the merge option.
                    Dim bMultipleInvoices As Boolean = False
                    ' A quick scan first; a batch where every payment has at most one invoice is
                    ' left untouched.
                    For Each oPayment In oBatch.Payments
                        If oPayment.Invoices.Count > 1 Then
                            bMultipleInvoices = True
                            Exit For
                        End If
                    Next
                    oPayment = Nothing
                    If bMultipleInvoices Then
                        ' All payments are copied into a separate collection and the batch is
                        ' emptied. They are then re-added in their old order, with each
                        ' multi-invoice payment replaced by its per-invoice copies. Example: A (1
                        ' invoice), B (3 invoices), C becomes A, B1, B2, B3, C.
                        oPayments = New valdeNia.Payments
                        For Each oPayment In oBatch.Payments
                            oNewPayment = oPayments.VB_AddWithObject(oPayment)
                        Next
                        ' Deleting by position from the end keeps the positions of the
                        ' not-yet-deleted payments valid.
                        For i = oBatch.Payments.Count To 1 Step -1
                            oBatch.Payments.Remove(i)
                        Next i
                        For Each oNewPayment In oPayments
                            ' SOLVETRO_US payments without a beneficiary account keep all their
                            ' invoices together and are re-added unchanged.
                            If oNewPayment.Invoices.Count > 1 And Not (sSpecial = "SOLVETRO_US" And oNewPayment.E_Account = "") Then
                                ' The invoices are moved to a temporary collection and removed
                                ' from the payment before it is copied, so the payment being
                                ' copied holds no invoices and each copy receives exactly one.
                                oInvoices = New valdeNia.Invoices
                                For Each oInvoice In oNewPayment.Invoices
                                    oNewInvoice = oInvoices.VB_AddWithObject(oInvoice)
                                Next
                                For i = oNewPayment.Invoices.Count To 1 Step -1
                                    oNewPayment.Invoices.Remove(i)
                                Next i
                                ' One payment for each invoice
                                For Each oNewInvoice In oInvoices
                                    oPaymentCopy = New valdeNia.Payment
                                    oPaymentCopy = oNewPayment.CopyObject()
                                    oInvoice = New valdeNia.Invoice
                                    oInvoice = oPaymentCopy.Invoices.VB_AddWithObject(oNewInvoice)
                                    oPayment = oBatch.Payments.VB_AddWithObject(oPaymentCopy)
                                    ' Each copy takes its amounts from its single invoice so the
                                    ' payment total matches its invoice. Example: a payment of 300
                                    ' with invoices of 100 and 200 becomes two payments of 100 and
                                    ' 200.
                                    oPayment.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount
                                    oPayment.MON_TransferredAmount = oInvoice.MON_TransferredAmount
                                    oPaymentCopy = Nothing
                                    oPayment = Nothing
                                    oInvoice = Nothing
                                Next
                                oNewInvoice = Nothing
                                oInvoices = Nothing
                            Else
                                oPayment = oBatch.Payments.VB_AddWithObject(oNewPayment)
                            End If
                        Next
                        oNewPayment = Nothing
                        oInvoices = Nothing
                    Else
                        'No need to make any changes to the batch
                    End If
                Next oBatch
            Next oBabelFile
        End If

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' A payment with no branch type but a six-character branch number in GB, JE,
                    ' GG, IM or GI is treated as a sort code, for example branch "123456". Other
                    ' lengths or countries are left as they are.
                    If oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType Then
                        If oPayment.BANK_CountryCode = "GB" Or oPayment.BANK_CountryCode = "JE" Or oPayment.BANK_CountryCode = "GG" Or oPayment.BANK_CountryCode = "IM" Or oPayment.BANK_CountryCode = "GI" Then
                            If Len(oPayment.BANK_BranchNo) = 6 Then
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                            End If
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile


        ' The file setup's payment type is trimmed. An empty type means each payment's type is
        ' detected later, and only then does the all-ACH flag start True.
        sPaymentTypeTBI = vbNullString
        If Trim(oProfile.FileSetups(iFilesetup_ID).PaymentType) <> vbNullString Then
            sPaymentTypeTBI = Trim(oProfile.FileSetups(iFilesetup_ID).PaymentType)
        End If
        bAllPaymentsACH = (sPaymentTypeTBI = vbNullString)
        sOldI_AccountNo = ""

        ' Account lookup pass: finds each payment's debit account in the client setup of the
        ' file's own FileSetup, then uses that client and account to adjust IBANs, the account
        ' country and the account currency.
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                bAccountFound = True
                For Each oPayment In oBatch.Payments
                    nIBAN = Trim(oPayment.I_Account)
                    ' The lookup runs only when I_Account differs from the previous payment's.
                    ' Consecutive payments from the same account reuse the oClient and oAccount
                    ' left by the last search, and the cache spans batches and files.
                    If nIBAN <> sOldI_AccountNo Then
                        bAccountFound = False
                        'Find the payment's account in PelnoVik's clientsetup
                        For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                            'Find the FileSetup in Profile
                            If oFilesetup.FileSetup_ID = oBabelFile.VB_FileSetupID Then
                                For Each oClient In oFilesetup.Clients
                                    For Each oAccount In oClient.Accounts
                                        ' An account matches on either its stored or its converted
                                        ' form, trimmed on both sides.
                                        If Trim(oAccount.Account) = Trim(nIBAN) Or Trim(oAccount.ConvertedAccount) = Trim(nIBAN) Then
                                            bAccountFound = True
                                            Exit For
                                        End If
                                    Next oAccount
                                    If bAccountFound Then
                                        Exit For
                                    End If
                                Next oClient
                            End If
                            If bAccountFound Then
                                Exit For
                            End If
                        Next oFilesetup

                        sOldI_AccountNo = nIBAN
                    End If
                    ' An unknown debit account ends this payment loop, and the checks after the
                    ' loop end the batch and file loops too. The remaining payments in all files
                    ' then skip this pass without an error, while the later passes still run.
                    If Not bAccountFound Then
                        Exit For
                    End If

                    ' Check for IBAN and adjust to BBAN for DK/SE/NO
                    If Not oClient Is Nothing Then
                        If oClient.AdjustToBBANDenmark Then
                            If Left(oPayment.E_Account, 2) = "DK" Then
                                If IsIBANNumber(oPayment.E_Account, False, False, sError) Then
                                    If IsPaymentDomestic(oPayment, "", True, True, True, "") Then
                                        ExtractInfoFromIBAN(oPayment, False, "")
                                    End If
                                End If
                            End If
                        End If
                        If oClient.AdjustToBBANSweden Then
                            If Left(oPayment.E_Account, 2) = "SE" Then
                                If IsIBANNumber(oPayment.E_Account, False, False, sError) Then
                                    If IsPaymentDomestic(oPayment, "", True, True, True, "") Then
                                        ExtractInfoFromIBAN(oPayment, False, "")
                                    End If
                                End If
                            End If
                        End If
                        If oClient.AdjustToBBANNorway Then
                            If Left(oPayment.E_Account, 2) = "NO" Then
                                If IsIBANNumber(oPayment.E_Account, False, False, sError) Then
                                    If IsPaymentDomestic(oPayment, "", True, True, True, "") Then
                                        ExtractInfoFromIBAN(oPayment, False, "")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    '---------------------------------------------------
                    If Not EmptyString(oAccount.AccountCountryCode) Then
                        oPayment.BANK_AccountCountryCode = Trim$(oAccount.AccountCountryCode)
                    ElseIf Not EmptyString(oAccount.DebitAccountCountryCode) Then
                        oPayment.BANK_AccountCountryCode = Trim$(oAccount.DebitAccountCountryCode)
                    ElseIf Not EmptyString(oAccount.SWIFTAddress) Then
                        oPayment.BANK_AccountCountryCode = Mid$(oAccount.SWIFTAddress, 5, 2)
                    End If

                    oPayment.MON_AccountCurrency = oAccount.CurrencyCode

                    ' pick up pmttype from setup if sent
                    If EmptyString(oPayment.DnBNORTBIPayType) And Not EmptyString(sPaymentTypeTBI) Then
                        If sPaymentTypeTBI <> "USGENACH" And sPaymentTypeTBI <> "SEPA" Then
                            oPayment.DnBNORTBIPayType = sPaymentTypeTBI
                        End If
                    End If
                    Select Case oPayment.DnBNORTBIPayType
                        Case "FIK"
                            oPayment.BANK_AccountCountryCode = "DK"
                        Case "REF"
                            oPayment.BANK_AccountCountryCode = "FI"
                        Case "CHECK", "GEN", "LOCALLOW", "LOCALHIGH", "LOCALCHECK"
                            ' A bank country that is not exactly two characters is replaced by
                            ' characters 5-6 of the SWIFT code. That needs more than six
                            ' characters, for example "ABCDCA22" gives "CA".
                            If Not Len(oPayment.BANK_CountryCode) = 2 Then
                                ' not set from bank, look at SWIFT
                                If Len(oPayment.BANK_SWIFTCode) > 6 Then
                                    oPayment.BANK_CountryCode = Mid$(oPayment.BANK_SWIFTCode, 5, 2)
                                End If
                            End If
                            ' LOCAL types are domestic. AUD forces Australia, and both USD and CAD
                            ' force CA as the bank country.
                            If Left(oPayment.DnBNORTBIPayType, 5) = "LOCAL" Then
                                oPayment.PayType = "D"
                                If oPayment.MON_InvoiceCurrency = "AUD" Then
                                    ' must be domestic AUD payments
                                    oPayment.BANK_CountryCode = "AU"
                                End If
                                If oPayment.MON_InvoiceCurrency = "USD" Or oPayment.MON_InvoiceCurrency = "CAD" Then
                                    oPayment.BANK_CountryCode = "CA"
                                End If
                            End If
                        ' IPB types are international. The currency overrides the bank country
                        ' before the SG and AU checks below, so an SGD payment always loses its
                        ' branch number and an AUD payment always loses its SWIFT code. IPBHIGH
                        ' also sets priority.
                        Case "IPBLOW", "IPBHIGH"
                            If Not Len(oPayment.BANK_CountryCode) = 2 Then
                                ' not set from bank, look at SWIFT
                                If Len(oPayment.BANK_SWIFTCode) > 6 Then
                                    oPayment.BANK_CountryCode = Mid$(oPayment.BANK_SWIFTCode, 5, 2)
                                End If
                            End If
                            ' IPB
                            oPayment.PayType = "I"
                            oPayment.BANK_I_Domestic = False
                            If oPayment.MON_InvoiceCurrency = "AUD" Then
                                oPayment.BANK_CountryCode = "AU"
                            End If
                            If oPayment.MON_InvoiceCurrency = "SGD" Then
                                oPayment.BANK_CountryCode = "SG"
                            End If
                            If oPayment.DnBNORTBIPayType = "IPBHIGH" Then
                                oPayment.Priority = True
                            End If
                            If oPayment.BANK_CountryCode = "SG" Then
                                ' Remove bankcode from IPB-SG
                                oPayment.BANK_BranchNo = ""
                            End If
                            If oPayment.BANK_CountryCode = "AU" Then
                                ' removed SWIFTCode if country = Australia
                                oPayment.BANK_SWIFTCode = ""
                            End If

                    End Select
                    ' The SWIFT code is uppercased so later prefix tests such as "DNBA" match
                    ' regardless of input case.
                    oPayment.BANK_SWIFTCode = UCase(oPayment.BANK_SWIFTCode)

                    If Left$(oAccount.SWIFTAddress, 3) = "ZENMETRO" And Mid$(oAccount.SWIFTAddress, 5, 2) <> "NO" Then
                        ' set invoice currency equal to transfer currency if that is filled
                        If oPayment.MON_TransferCurrency <> oPayment.MON_InvoiceCurrency And oPayment.MON_TransferCurrency <> "" Then
                            oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency
                        End If
                    End If

                Next oPayment
                If Not bAccountFound Then
                    Exit For
                End If
            Next oBatch
            If Not bAccountFound Then
                Exit For
            End If
        Next oBabelFile


        sOldI_AccountNo = vbNullString
        sI_SWIFTAddress = vbNullString

        ' Payment-type pass: sets the debit side's SWIFT code and country, decides each payment's
        ' TBI type, updates the batch-wide flags and adjusts dates, charges and GB IBANs. A file
        ' that does not use the profile stops the whole run with error 17010.
        For Each oBabelFile In oBabelFiles
            If Not oBabelFile.VB_ProfileInUse Then
                'Not possible to use profile from PelnoVik
                Err.Raise(17010, , LRS(17010))
            End If
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' The SWIFT address and country are recomputed only when the debit account
                    ' changes, so sISOCountryCode and sI_SWIFTAddress carry over to the following
                    ' payments from the same account.
                    If sOldI_AccountNo <> Trim$(oPayment.I_Account) Then
                        sOldI_AccountNo = Trim$(oPayment.I_Account)
                        ' must get the right swiftaddress
                        sI_SWIFTAddress = ""
                        FindAccSWIFTAddr(oPayment.I_Account, oProfile, oPayment.VB_FilenameOut_ID, sI_SWIFTAddress, True, sRet, "")
                        ' A country returned by FindAccSWIFTAddr wins; otherwise characters 5-6 of
                        ' the SWIFT address are used.
                        If Not EmptyString(sRet) Then
                            sISOCountryCode = sRet
                        Else
                            sISOCountryCode = Mid(sI_SWIFTAddress, 5, 2)
                        End If
                        ' Only debit accounts in the listed countries are accepted. Any other
                        ' country, including an empty one, raises 17011 with the account and
                        ' country.
                        If sISOCountryCode = "CA" Or sISOCountryCode = "AU" Or sISOCountryCode = "GB" Or sISOCountryCode = "US" Or sISOCountryCode = "SG" Or sISOCountryCode = "DE" Or sISOCountryCode = "SE" Or sISOCountryCode = "DK" Or sISOCountryCode = "FI" Or sISOCountryCode = "NO" Then
                        Else
                            Err.Raise(17011, , LRS(17011, oPayment.I_Account, sISOCountryCode))
                        End If

                        ' The all-domestic flag survives only if every debit account seen is in GB
                        ' or SG.
                        If sISOCountryCode <> "GB" And sISOCountryCode <> "SG" Then
                            bAllPaymentsDomestic = False
                        End If
                    End If

                    ' The debit country is filled only when empty, but the debit SWIFT code and
                    ' its branch type are always overwritten from the lookup.
                    If EmptyString(oPayment.I_CountryCode) Then
                        oPayment.I_CountryCode = sISOCountryCode
                    End If
                    oPayment.BANK_I_SWIFTCode = sI_SWIFTAddress
                    oPayment.BANK_I_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT

                    ' Four routes set the type: no setup type runs DetectTBIPaymentType, USGENACH
                    ' chooses between GEN and ACH per payment, SEPA forces GEN with shared
                    ' charges, and any other setup value is applied as a fixed type.
                    If Len(sPaymentTypeTBI) = 0 Then
                        sPaymentType = DetectTBIPaymentType(sI_SWIFTAddress, oPayment, oProfile, sSpecial)
                        oPayment.DnBNORTBIPayType = sPaymentType
                        ' With no setup type, any payment that is not a US debit payment with a
                        ' non-international PayType clears the all-ACH flag for good.
                        If oPayment.I_CountryCode = "US" And oPayment.PayType <> "I" Then
                            If bAllPaymentsACH Then
                                bAllPaymentsACH = True
                            End If
                        Else
                            bAllPaymentsACH = False
                        End If
                    ElseIf sPaymentTypeTBI = "USGENACH" Then
                        ' And binds tighter than Or, so this matches a branch of "FW" or "/FW", or
                        ' a Fedwire-typed branch not already marked ACH. The markers are stripped
                        ' from the branch number, so "/FW" becomes empty, and the payment goes as
                        ' GEN.
                        If oPayment.BANK_BranchNo = "FW" Or oPayment.BANK_BranchNo = "/FW" Or oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire And oPayment.DnBNORTBIPayType <> "ACH" Then
                            oPayment.BANK_BranchNo = Replace(oPayment.BANK_BranchNo, "/", "")
                            oPayment.BANK_BranchNo = Replace(oPayment.BANK_BranchNo, "FW", "")
                            oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
                            oPayment.DnBNORTBIPayType = "GEN"
                            sPaymentType = "GEN"
                        ElseIf Len(oPayment.BANK_BranchNo) = 9 And IsNumeric(oPayment.BANK_BranchNo) And oPayment.BANK_CountryCode = "US" And oPayment.I_CountryCode = "US" Then
                            oPayment.DnBNORTBIPayType = "ACH"
                            sPaymentType = "ACH"
                            If oPayment.I_CountryCode = "US" Then
                                bAllPaymentsACH = True
                                oPayment.PayType = "D"
                                ' Without a given suffix, an account containing "P" becomes PPD
                                ' with every "P" removed, so "1234P" becomes "1234"; any other
                                ' account becomes CCD. The suffix later decides which ACH batch
                                ' the payment lands in.
                                If EmptyString(oPayment.E_AccountSuffix) Then
                                    If InStr(oPayment.E_Account, "P") > 0 Then
                                        oPayment.E_AccountSuffix = "PPD"
                                        oPayment.E_Account = Replace(oPayment.E_Account, "P", "")
                                    Else
                                        oPayment.E_AccountSuffix = "CCD"
                                    End If
                                End If
                            End If
                        Else
                            sPaymentType = DetectTBIPaymentType(sI_SWIFTAddress, oPayment, oProfile, sSpecial)
                            oPayment.DnBNORTBIPayType = sPaymentType
                        End If
                    ElseIf sPaymentTypeTBI = "SEPA" Then
                        oPayment.MON_ChargeMeAbroad = False
                        oPayment.MON_ChargeMeDomestic = True
                        oPayment.DnBNORTBIPayType = "GEN"
                    Else
                        ' The fixed setup type is stored, and known types also get PayType and
                        ' PayCode. A CHECK payment becomes a built-in cheque with its account
                        ' cleared and is stored as GEN, while sPaymentType stays "CHECK" for the
                        ' flag tests below.
                        oPayment.DnBNORTBIPayType = sPaymentTypeTBI
                        sPaymentType = sPaymentTypeTBI

                        Select Case sPaymentTypeTBI

                            Case "FIK", "REF"
                                oPayment.PayType = "D"
                                oPayment.PayCode = "301"
                            Case "ACH"
                                oPayment.PayType = "M"
                                oPayment.PayCode = "250"
                                If oPayment.I_CountryCode = "US" Then
                                    bAllPaymentsACH = True
                                End If
                            Case "SAL"
                                oPayment.PayType = "S"
                                oPayment.PayCode = "203"
                            Case "CHECK"
                                oPayment.Cheque = valdeNia.BabelFiles.ChequeType.BuiltInCheque
                                oPayment.PayCode = "160"
                                oPayment.E_Account = vbNullString
                                If oPayment.PayType = "I" Then
                                    ' Keep it as international
                                Else
                                    oPayment.PayType = "D"
                                End If
                                oPayment.DnBNORTBIPayType = "GEN"
                        End Select

                    End If

                    ' Flag tests use sPaymentType: any payment other than ACH or SAL clears EAP,
                    ' any non-LOWVALUE payment clears low-value, and any non-GEN payment clears
                    ' GEN.
                    If sPaymentType <> "ACH" And sPaymentType <> "SAL" Then
                        bAllPaymentsEAP = False
                    End If
                    If sPaymentType <> "LOWVALUE" Then
                        bAllPaymentsLowValue = False
                    End If
                    If sPaymentType <> "GEN" Then
                        bAllPaymentsGEN = False
                    End If
                    ' And binds tighter than Or, so the DKK flag clears when the currency is
                    ' neither DKK nor EUR, or when the debit country is not DK.
                    If oPayment.MON_InvoiceCurrency <> "DKK" And oPayment.MON_InvoiceCurrency <> "EUR" Or oPayment.I_CountryCode <> "DK" Then
                        bAllPaymentsDKK = False
                    End If

                    ' Find the bank country, based on other code info if not set
                    sBankCountryCode = oPayment.BANK_CountryCode
                    If EmptyString(sBankCountryCode) Then
                        sBankCountryCode = oPayment.E_CountryCode
                    End If
                    If EmptyString(sBankCountryCode) Then
                        sBankCountryCode = oPayment.I_CountryCode
                    End If

                    ' ACH payments, and SAL payments whose bank country is GB, are moved to a bank
                    ' day of the debit account's country using the setup's add-days. They are
                    ' never allowed earlier than today's bank day. The dates are compared as
                    ' strings produced by DateToString.
                    If sPaymentType = "ACH" Or sPaymentType = "SAL" And oPayment.BANK_CountryCode = "GB" Then
                        ' Adjust the payment date to a bankday, and never earlier than today's bankday
                        oPayment.DATE_Payment = DateToString(GetBankday(StringToDate(oPayment.DATE_Payment), sISOCountryCode, oProfile.FileSetups(iFilesetup_ID).AddDays))
                        If oPayment.DATE_Payment < DateToString(GetBankday(Date.Today, sISOCountryCode, oProfile.FileSetups(iFilesetup_ID).AddDays)) Then
                            oPayment.DATE_Payment = DateToString(GetBankday(Date.Today, sISOCountryCode, oProfile.FileSetups(iFilesetup_ID).AddDays))
                        End If
                    ElseIf sPaymentType = "LOCALLOW" And oPayment.BANK_CountryCode = "CA" Then
                        ' Must have at least 2 bankdays for local low outpayments
                        If oPayment.DATE_Payment < DateToString(GetBankday(Date.Today, oPayment.BANK_CountryCode, 2)) Then
                            oPayment.DATE_Payment = DateToString(GetBankday(Date.Today, oPayment.BANK_CountryCode, 2))
                        End If
                    End If

                    ' When the setup owns the charges, both charge flags are overwritten from it,
                    ' including over the SEPA values set above.
                    If oProfile.FileSetups(iFilesetup_ID).ChargesFromSetup Then
                        If oProfile.FileSetups(iFilesetup_ID).ChargeMeDomestic Then
                            oPayment.MON_ChargeMeDomestic = True
                        Else
                            oPayment.MON_ChargeMeDomestic = False
                        End If
                        If oProfile.FileSetups(iFilesetup_ID).ChargeMeAbroad Then
                            oPayment.MON_ChargeMeAbroad = True
                        Else
                            oPayment.MON_ChargeMeAbroad = False
                        End If
                    End If

                    ' A priority domestic GBP payment to a valid GB IBAN is sent as sort code plus
                    ' account number. Example: "GB29ABCD12345612345678" gives branch "123456" from
                    ' positions 9-14 and account "12345678" from the last eight characters.
                    If oPayment.PayType = "D" And oPayment.BANK_CountryCode = "GB" And Left(oPayment.E_Account, 2) = "GB" And oPayment.Priority And oPayment.MON_InvoiceCurrency = "GBP" Then
                        If ValidateIBAN(oPayment.E_Account, True) Then
                            ' move iban to sortcode and BBAN
                            oPayment.BANK_BranchNo = Mid$(oPayment.E_Account, 9, 6)
                            oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                            oPayment.E_Account = Right(oPayment.E_Account, 8)
                            oPayment.BANK_AccountCountryCode = "GB"
                        End If
                    End If

                Next oPayment
            Next oBatch
            ' ACH files are regrouped into four batches by SEC class. The all-ACH flag is shared
            ' across files, so once it is True it also applies to every later file in this loop.
            If bAllPaymentsACH Or sSpecial = "USACH" Or sSpecial = "MELVENIX" Then
                ' Splitting batches; CCD, CTX, PPD and the rest
                If oBabelFile.Batches.Count > 1 Then
                    ' Collect all transactions in one batch
                    oBatch = oBabelFile.Batches.Add()
                    oBatch.VB_Profile = oBabelFile.Batches(1).VB_Profile
                    oBatch.StatusCode = oBabelFile.Batches(1).StatusCode
                    oBatch.FormatType = oBabelFile.Batches(1).FormatType
                    oBatch.I_EnterpriseNo = oBabelFile.Batches(1).I_EnterpriseNo
                    oBatch.I_Branch = oBabelFile.Batches(1).I_Branch
                    oBatch.DATE_Production = oBabelFile.Batches(1).DATE_Production
                    oBatch.ImportFormat = oBabelFile.Batches(1).ImportFormat
                    For i = 1 To oBabelFile.Batches.Count - 1
                        For Each oPayment In oBabelFile.Batches(i).Payments
                            oNewPayment = oPayment
                            oPayment = oBatch.Payments.VB_AddWithObject(oNewPayment)
                        Next
                    Next i
                    For i = oBabelFile.Batches.Count - 1 To 1 Step -1
                        oBabelFile.Batches.Remove(i)
                    Next i
                End If
                ' The payments are sorted by ACH suffix, then debit account, then payment date, so
                ' each class comes out in account and date order.
                oBabelFile.SortCriteria1 = "VB_E_AccountSuffix"
                oBabelFile.SortCriteria2 = "VB_I_Account"
                oBabelFile.SortCriteria3 = "DATE_Payment"
                oBabelFile.SortPayment(False)

                ' Whatever batch sits at position 1 after sorting is kept, all batches are
                ' removed, and it is re-added as the only batch.
                oBatch1 = oBabelFile.Batches.Item(1)
                For i = oBabelFile.Batches.Count To 1 Step -1
                    oBabelFile.Batches.Remove(i)
                Next i
                oBatch1 = oBabelFile.Batches.VB_AddWithObject(oBatch1)

                ' Three copies of batch 1 are appended at positions 2, 3 and 4. Batch 1 is re-read
                ' before each copy, and every copy starts with all payments.
                oBatch2 = New valdeNia.Batch
                CopyBatchObject(oBatch1, oBatch2)
                oBatch2 = oBabelFile.Batches.VB_AddWithObject(oBatch2)
                oBatch1 = oBabelFile.Batches(1)
                oBatch3 = New valdeNia.Batch
                CopyBatchObject(oBatch1, oBatch3)
                oBatch3 = oBabelFile.Batches.VB_AddWithObject(oBatch3)
                oBatch1 = oBabelFile.Batches(1)
                oBatch4 = New valdeNia.Batch
                CopyBatchObject(oBatch1, oBatch4)
                oBatch4 = oBabelFile.Batches.VB_AddWithObject(oBatch4)

                ' Batch no 1; CCD
                For i = oBabelFile.Batches.Item(1).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches.Item(1).Payments.Item(i)
                    If oPayment.E_AccountSuffix <> "CCD" Then
                        oBabelFile.Batches(1).Payments.Remove(i)
                    End If
                Next i
                oBabelFile.Batches(1).ReIndexPayments()
                oBabelFile.Batches(1).Version = "CCD"

                ' Batch no 2; CTX
                For i = oBabelFile.Batches(2).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches(2).Payments(i)
                    If oPayment.E_AccountSuffix <> "CTX" Then
                        oBabelFile.Batches(2).Payments.Remove(i)
                    End If
                Next i
                oBabelFile.Batches(2).ReIndexPayments()
                oBabelFile.Batches(2).Version = "CTX"

                ' Batch no 3; PPD
                For i = oBabelFile.Batches(3).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches(3).Payments(i)
                    If oPayment.E_AccountSuffix <> "PPD" Then
                        oBabelFile.Batches(3).Payments.Remove(i)
                    End If
                Next i
                oBabelFile.Batches(3).ReIndexPayments()
                oBabelFile.Batches(3).Version = "PPD"

                ' Batch no 4; all but ACH
                For i = oBabelFile.Batches(4).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches(4).Payments(i)
                    If oPayment.DnBNORTBIPayType = "ACH" Then
                        oBabelFile.Batches(4).Payments.Remove(i)
                    End If
                Next i
                oBabelFile.Batches(4).ReIndexPayments()
                oBabelFile.Batches(4).Version = ""

            ElseIf bAllPaymentsEAP And bAllPaymentsDomestic Then
                oBabelFile.SortCriteria1 = "VB_I_Account"
                oBabelFile.SortCriteria2 = "MON_InvoiceCurrency"
                oBabelFile.SortCriteria3 = "DATE_Payment"
                oBabelFile.SortPayment(False)
            End If
        Next oBabelFile

        If Not oPayments Is Nothing Then
            oPayments = Nothing
        End If
        If Not oNewPayment Is Nothing Then
            oNewPayment = Nothing
        End If

        ' List of payments to send by mail, for GEN payments
        ' ==================================================================
        If bAllPaymentsGEN Then
            If oProfile.FileSetups(iFilesetup_ID).NotificationMail Then
                bReportAllPayments = oProfile.FileSetups(iFilesetup_ID).ReportAllPayments

                aTBINotificationArray = dbSelectTBINotifications()
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            sMsgText = TBIComposeMail(oPayment, bReportAllPayments)
                            sText = "Incoming payment"
                        Next oPayment
                    Next oBatch
                Next oBabelFile

            End If
        End If
        ' ==================================================================

        ' set max no of lines allowed in BabelFiles
        If bAllPaymentsDKK Then
            ' The line limit passed to MergeAnalyse and MergeSoft is chosen from the batch-wide
            ' flags in this order, so the DKK rule wins over ACH, EAP and low-value. LORMEMEX
            ' overrides all of them.
            iMaxLinesAllowedInBabelFile = 1435
        ElseIf bAllPaymentsACH Then
            ' All-ACH files get 80 lines per merged payment.
            iMaxLinesAllowedInBabelFile = 80
        ElseIf bAllPaymentsEAP Then
            ' For ACH/SAL files, the limit depends on the bank country of the last payment
            ' processed in the type pass: 18 for GB, 80 for US and 12 otherwise.
            If sBankCountryCode = "GB" Then
                iMaxLinesAllowedInBabelFile = 18
            ElseIf sBankCountryCode = "US" Then
                iMaxLinesAllowedInBabelFile = 80
            Else
                iMaxLinesAllowedInBabelFile = 12
            End If
        ElseIf bAllPaymentsLowValue Then
            iMaxLinesAllowedInBabelFile = 18
        Else
            ' Mixed payment types get the default limit of 140.
            iMaxLinesAllowedInBabelFile = 140
        End If
        If sSpecial = "LORMEMEX" Then
            iMaxLinesAllowedInBabelFile = 32000
        End If
        ' Sorting must come before merging, because groups are formed only from consecutive
        ' payments with equal keys. Unsorted equal payments separated by others form separate
        ' groups.
        If iSorting > 0 Then
            SortTBI(oBabelFiles)
        End If
        ' Sorted; Now do the Merging
        If iMergePayments > 0 Then
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' mark GEN, ACH, LOCALLOW and IPBLOW as exported, they are removed after merging
                        If oPayment.DnBNORTBIPayType = "GEN" Or oPayment.DnBNORTBIPayType = "ACH" Or oPayment.DnBNORTBIPayType = "LOCALLOW" Then
                            ' GEN, ACH, LOCALLOW and IPBLOW are the four types the merge arrays
                            ' collect, and all four start flagged here.
                            oPayment.Exported = True
                        End If
                        If oPayment.DnBNORTBIPayType = "IPBLOW" Then
                            oPayment.Exported = True
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
            ' All group state is reset per batch. The "19900101" and "XXX" starting values never
            ' trigger a merge, because the group test requires sOldI_Account to be non-empty, so
            ' the first payment only opens a group.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    sOldI_Account = vbNullString
                    sOldE_Account = vbNullString
                    sOldE_Name = vbNullString
                    sOldDATE_Payment = "19900101"
                    sOldMON_InvoiceCurrency = "XXX"
                    sPaymentType = vbNullString
                    dMergedAmount = 0
                    nFirstTransactionToMerge = 1
                    nNoOfTransactionsMerged = 1
                    ReDim aAccountArray(3, 0)
                    ReDim aAmountArray(3, 0)
                    dMergedAmount = 0
                    sMergedText = vbNullString


                    ' Empty batches are skipped entirely, so MergePreControl and the merge helpers
                    ' only see batches with payments.
                    If oBatch.Payments.Count > 0 Then
                        nNoOfDigitsInMergedRef = MergePreControl(oBatch, 1)
                        lCounter2 = 0
                        For i = 1 To oBatch.Payments.Count
                            oPayment = oBatch.Payments(i)
                            ' The group key is debit account, beneficiary account, beneficiary
                            ' name, payment date, invoice currency and TBI type. A change in any
                            ' of them closes the group that runs from nFirstTransactionToMerge to
                            ' i - 1.
                            If sOldI_Account <> vbNullString And ((sOldI_Account <> oPayment.I_Account) Or (sOldE_Account <> oPayment.E_Account) Or (sOldE_Name <> oPayment.E_Name) Or (sOldDATE_Payment <> oPayment.DATE_Payment) Or (sOldMON_InvoiceCurrency <> oPayment.MON_InvoiceCurrency) Or (sPaymentType <> oPayment.DnBNORTBIPayType)) Then
                                ' a new group starts; merge the previous one
                                nNoOfDigitsInMergedRef = MergePreControl(oBatch, nFirstTransactionToMerge)

                                ' Modes 2 and 3 always merge brutally, using the accumulated
                                ' amount and text.
                                If iMergePayments = 2 Or iMergePayments = 3 Then
                                    Call MergeBrutal(oBatch, nFirstTransactionToMerge, dMergedAmount, sMergedText, iMergePayments, oProfile.FileSetups(oProfile.FileSetups(iFilesetup_ID).FileSetupOut).Enum_ID)
                                ElseIf iMergePayments = 4 Then
                                    ' special case
                                    If Array_IsEmpty(aAmountArray) = False Then
                                        If Not IsNothing(aAmountArray(0, 0)) Then
                                            Call MergeBrutal(oBatch, nFirstTransactionToMerge, dMergedAmount, sMergedText, iMergePayments, oProfile.FileSetups(oProfile.FileSetups(iFilesetup_ID).FileSetupOut).Enum_ID)
                                        End If
                                    End If
                                Else
                                    ' Other modes ask MergeAnalyse whether the group fits in the
                                    ' line limit. If it does, MergeSoft merges positions first to
                                    ' i - 1 from the arrays; otherwise MergeBrutal merges using
                                    ' the total and text.
                                    If MergeAnalyse(aAccountArray, aAmountArray, iMaxLinesAllowedInBabelFile) Then
                                        Call MergeSoft(aAccountArray, aAmountArray, oBatch, iMaxLinesAllowedInBabelFile, nFirstTransactionToMerge, i - 1, oProfile.FileSetups(oProfile.FileSetups(iFilesetup_ID).FileSetupOut).Enum_ID)
                                    Else
                                        Call MergeBrutal(oBatch, nFirstTransactionToMerge, dMergedAmount, sMergedText, iMergePayments, oProfile.FileSetups(oProfile.FileSetups(iFilesetup_ID).FileSetupOut).Enum_ID)
                                    End If
                                End If
                                ' Each merged group is checked by MergePostControl against the
                                ' digit count from MergePreControl, and a failed check stops the
                                ' run with error 17014. In mode 4 the check runs only when the
                                ' credit-note array is not empty.
                                If Not iMergePayments = 4 Or (iMergePayments = 4 And Not Array_IsEmpty(aAmountArray)) Then
                                    If Not MergePostControl(oBatch, nFirstTransactionToMerge, nNoOfDigitsInMergedRef) Then
                                        Err.Raise(17014, "TreatTBI", LRS(17014))
                                    End If
                                End If
                                ' A new group starts at i. The current payment is re-read from
                                ' position i, so the key values stored below come from whatever
                                ' payment sits there after the merge call.
                                nFirstTransactionToMerge = i
                                oPayment = oBatch.Payments(i)
                                lCounter2 = 0
                                ReDim aAccountArray(3, 0)
                                ReDim aAmountArray(3, 0)
                                dMergedAmount = 0
                                sMergedText = vbNullString
                            End If
                            ' update the sOld-variables to current values
                            sOldI_Account = oPayment.I_Account
                            sOldE_Account = oPayment.E_Account
                            sOldE_Name = oPayment.E_Name
                            sOldDATE_Payment = oPayment.DATE_Payment
                            sOldMON_InvoiceCurrency = oPayment.MON_InvoiceCurrency
                            sPaymentType = oPayment.DnBNORTBIPayType
                            ' The group total and text grow with every payment, including those
                            ' whose type is not collected into the arrays.
                            dMergedAmount = dMergedAmount + oPayment.MON_InvoiceAmount
                            For Each oInvoice In oPayment.Invoices
                                For Each oFreeText In oInvoice.Freetexts
                                    ' Only each invoice's first freetext gets a leading space.
                                    ' Example: invoice freetexts "Inv 1" and "A", then "Inv 2",
                                    ' give "Inv 1A Inv 2" after the final Trim.
                                    If oFreeText.Index = 1 Then
                                        ' Add extra space on first freetext, not between
                                        ' all fields, string gets too long
                                        sMergedText = sMergedText & " " & Trim(oFreeText.Text)
                                    Else
                                        sMergedText = sMergedText & Trim(oFreeText.Text)
                                    End If
                                Next oFreeText
                            Next oInvoice
                            sMergedText = Trim(sMergedText)

                            ' Store index, amount and textlength
                            If oPayment.DnBNORTBIPayType = "IPBLOW" Or oPayment.DnBNORTBIPayType = "GEN" Or oPayment.DnBNORTBIPayType = "ACH" Or oPayment.DnBNORTBIPayType = "LOCALLOW" Then
                                ' Pos and neg in separate arrays
                                lCounter2 = lCounter2 + 1
                                If oPayment.MON_InvoiceAmount >= 0 Then
                                    ' The first entry fills slot 0 created by the ReDim, and later
                                    ' entries extend the array only once slot 0 holds a value.
                                    ' Example: three positive payments end up in columns 0, 1 and
                                    ' 2.
                                    If Array_IsEmpty(aAccountArray) Then
                                        ReDim aAccountArray(3, 0)
                                    ElseIf Len(Trim(aAccountArray(0, 0))) Then
                                        ReDim Preserve aAccountArray(3, UBound(aAccountArray, 2) + 1)
                                    End If
                                    aAccountArray(0, UBound(aAccountArray, 2)) = oPayment.Index
                                    aAccountArray(1, UBound(aAccountArray, 2)) = oPayment.MON_InvoiceAmount
                                    lCorrectFreetext = 0
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreeText In oInvoice.Freetexts
                                            lCorrectFreetext = lCorrectFreetext + Len(Trim(oFreeText.Text))
                                        Next oFreeText
                                    Next oInvoice
                                    aAccountArray(2, UBound(aAccountArray, 2)) = lCorrectFreetext
                                Else
                                    If Array_IsEmpty(aAmountArray) Then
                                        ReDim aAmountArray(3, 0)
                                    ElseIf Len(Trim(aAmountArray(0, 0))) Then
                                        ReDim Preserve aAmountArray(3, UBound(aAmountArray, 2) + 1)
                                    End If
                                    aAmountArray(0, UBound(aAmountArray, 2)) = oPayment.Index
                                    aAmountArray(1, UBound(aAmountArray, 2)) = oPayment.MON_InvoiceAmount
                                    lCorrectFreetext = 0
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreeText In oInvoice.Freetexts
                                            lCorrectFreetext = lCorrectFreetext + Len(Trim(oFreeText.Text))
                                        Next oFreeText
                                    Next oInvoice
                                    aAmountArray(2, UBound(aAmountArray, 2)) = lCorrectFreetext
                                End If
                            Else
                                ' Non-mergeable payments are kept, except FIK payments with zero
                                ' or negative amounts, which are flagged Exported and so removed
                                ' by the final loop.
                                If oPayment.DnBNORTBIPayType = "FIK" And oPayment.MON_InvoiceAmount <= 0 Then
                                    oPayment.Exported = True
                                Else
                                    oPayment.Exported = False
                                End If
                            End If
                            ' In mode 4, MergeCheckCreditNotes decides for the current group, and
                            ' when it reports no merge the current payment is unflagged so it
                            ' survives removal.
                            If iMergePayments = 4 Then
                                bMerged = MergeCheckCreditNotes(oBatch, nFirstTransactionToMerge)
                            End If
                            If iMergePayments = 4 And Not bMerged Then
                                oPayment.Exported = False
                            Else
                                oPayment.Exported = oPayment.Exported
                            End If

                        Next i
                        ' Merge the last group

                        If iMergePayments = 2 Or iMergePayments = 3 Then
                            Call MergeBrutal(oBatch, nFirstTransactionToMerge, dMergedAmount, sMergedText, iMergePayments, oProfile.FileSetups(oProfile.FileSetups(iFilesetup_ID).FileSetupOut).Enum_ID)
                        ElseIf iMergePayments = 4 Then
                            ' special case
                            If Array_IsEmpty(aAmountArray) = False Then
                                If Not IsNothing(aAmountArray(0, 0)) Then
                                    Call MergeBrutal(oBatch, nFirstTransactionToMerge, dMergedAmount, sMergedText, iMergePayments, oProfile.FileSetups(oProfile.FileSetups(iFilesetup_ID).FileSetupOut).Enum_ID)
                                End If
                            End If
                        Else
                            If MergeAnalyse(aAccountArray, aAmountArray, iMaxLinesAllowedInBabelFile) Then
                                Call MergeSoft(aAccountArray, aAmountArray, oBatch, iMaxLinesAllowedInBabelFile, nFirstTransactionToMerge, i - 1, oProfile.FileSetups(oProfile.FileSetups(iFilesetup_ID).FileSetupOut).Enum_ID)
                                ' For LORMEMEX, MergeSplitInvoices runs on the batch after the
                                ' last group's soft merge.
                                If sSpecial = "LORMEMEX" Then
                                    Dim bDoThis As Boolean = True
                                    If bDoThis Then
                                        MergeSplitInvoices(oBatch)
                                    End If
                                End If
                            Else
                                Call MergeBrutal(oBatch, nFirstTransactionToMerge, dMergedAmount, sMergedText, iMergePayments, oProfile.FileSetups(oProfile.FileSetups(iFilesetup_ID).FileSetupOut).Enum_ID)
                            End If
                        End If
                    End If
                Next oBatch
            Next oBabelFile
            ' remove all payments with exported = true
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For i = oBatch.Payments.Count To 1 Step -1
                        oPayment = oBatch.Payments.Item(i)
                        If oPayment.Exported Then
                            oBatch.Payments.Remove(i)
                        End If
                    Next i
                Next oBatch
            Next oBabelFile
        End If

        ' --------------------------------------------------------------------------------------------------------------------------
        ' Branch info given as //xx in bank name, SWIFT or bank address
        ' --------------------------------------------------------------------------------------------------------------------------
        sOldI_AccountNo = ""
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Every payment must by now have a TBI type and a debit country; if either is
                    ' missing, the run stops with 17012 or 17013, followed by text 15004.
                    If EmptyString(oPayment.DnBNORTBIPayType) Then
                        ' Reject/Alert
                        Err.Raise(17012, "TreatTBI", LRS(17012) & vbCrLf & vbCrLf & LRS(15004))
                    End If
                    If EmptyString(oPayment.I_CountryCode) Then
                        ' Reject/Alert
                        Err.Raise(17013, "TreatTBI", LRS(17013) & vbCrLf & vbCrLf & LRS(15004))
                    End If
                    ' A branch code can come as "//" plus code in the bank name, SWIFT field or
                    ' first bank address line. Later fields win: Adr1 over SWIFT over name. A
                    ' SWIFT field used this way is cleared.
                    sREF_Own_Special = vbNullString
                    If Left(oPayment.BANK_Name, 2) = "//" Then
                        sREF_Own_Special = oPayment.BANK_Name
                    End If
                    If Left(oPayment.BANK_SWIFTCode, 2) = "//" Then
                        sREF_Own_Special = oPayment.BANK_SWIFTCode
                        oPayment.BANK_SWIFTCode = vbNullString
                    End If
                    If Left(oPayment.BANK_Adr1, 2) = "//" Then
                        sREF_Own_Special = oPayment.BANK_Adr1
                    End If
                    If Len(sREF_Own_Special) > 0 Then
                        ' split and get the branchtype
                        ' FW (fedwire), SC (SortCode), BL (bankleitzahl), CH (CHIPS), ZA (South Africa)
                        If Not IsNumeric(Mid(sREF_Own_Special, 3, 2)) Then
                            Select Case Mid$(sREF_Own_Special, 3, 2)
                                Case "FW"
                                    ' Fedwire
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
                                    oPayment.BANK_BranchNo = Mid(sREF_Own_Special, 5)
                                Case "SC"
                                    ' British sortcode
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                    oPayment.BANK_BranchNo = Mid(sREF_Own_Special, 5)
                                Case "BL"
                                    ' German BankLeitzahl
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.BankLeitzahl
                                    oPayment.BANK_BranchNo = Mid(sREF_Own_Special, 5)
                                Case "CH"
                                    ' CHIPS
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.CHIPS
                                    oPayment.BANK_BranchNo = Mid(sREF_Own_Special, 5)
                                Case "ZA"
                                    ' South Africa
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.ZASortCode
                                    oPayment.BANK_BranchNo = Mid(sREF_Own_Special, 5)
                                Case Else
                            End Select
                        ElseIf oPayment.DnBNORTBIPayType = "ACH" Or oPayment.DnBNORTBIPayType = "SAL" Then
                            Select Case oPayment.I_CountryCode
                                Case "GB", "JE", "GG", "IM", "GI"
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                    oPayment.BANK_BranchNo = Mid(sREF_Own_Special, 3)
                                Case "SG"
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.MEPS
                                    oPayment.BANK_BranchNo = Mid(sREF_Own_Special, 3)
                                Case "AU"
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.BSB
                                Case Else

                            End Select
                        End If

                    Else
                    End If

                    ' A SWIFT code with no branch number means the bank is addressed by SWIFT.
                    If Len(oPayment.BANK_SWIFTCode) > 0 And Len(oPayment.BANK_BranchNo) = 0 Then
                        'We use the SWIFT-code and must set the branchtype accordingly
                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT
                    End If
                    ' --------------------------------------------------------------------------------------------------------------------------

                    ' Check for payments to own accounts
                    bAccountFound = False
                    sOldI_AccountNo = oPayment.I_Account
                    ' Find the payment's account in PelnoVik's clientsetup
                    For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                        'Find the FileSetup in Profile
                        If oFilesetup.FileSetup_ID = oBabelFile.VB_FileSetupID Then
                            For Each oClient In oFilesetup.Clients
                                For Each oAccount In oClient.Accounts
                                    If oAccount.Account = oPayment.I_Account Or oAccount.ConvertedAccount = oPayment.I_Account Then
                                        bAccountFound = True
                                        Exit For
                                    End If
                                Next oAccount
                                If bAccountFound Then
                                    Exit For
                                End If
                            Next oClient
                            Exit For
                        End If
                    Next oFilesetup

                    ' A beneficiary account belonging to the same client as the debit account, in
                    ' a setup with Accumulation on, marks the payment as an own-account transfer
                    ' with PayCode 403.
                    If bAccountFound Then
                        For Each oAccount In oClient.Accounts
                            If Not EmptyString(oPayment.E_Account) Then
                                If Trim$(oAccount.Account) = oPayment.E_Account Or Trim$(oAccount.ConvertedAccount) = oPayment.E_Account Then
                                    If oFilesetup.Accumulation Then
                                        ' Set flags
                                        oPayment.ToOwnAccount = True
                                        oPayment.PayCode = "403"
                                    End If
                                    Exit For
                                End If
                            End If
                        Next oAccount
                    End If

                    If oPayment.ToOwnAccount Then
                        sCurrency = ""
                        sMon_TransferredCurrency = ""
                        ' A missing beneficiary SWIFT code is taken from the setup account
                        ' matching the beneficiary account; if several match, the last one wins.
                        If EmptyString(oPayment.BANK_SWIFTCode) Then
                            ' find it in the client setup for this E_Account
                            For Each oClient In oProfile.FileSetups(iFilesetup_ID).Clients
                                For Each oAccount In oClient.Accounts
                                    If oAccount.Account = oPayment.E_Account Or oAccount.ConvertedAccount = oPayment.E_Account Then
                                        oPayment.BANK_SWIFTCode = oAccount.SWIFTAddress
                                    End If
                                Next oAccount
                            Next oClient
                        End If

                        ' A beneficiary SWIFT code starting with DNBA makes the payment GEN,
                        ' addressed by SWIFT without a branch number.
                        If Left(oPayment.BANK_SWIFTCode, 4) = "DNBA" Then
                            oPayment.BANK_BranchNo = ""
                            oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT
                            oPayment.DnBNORTBIPayType = "GEN"
                        End If

                        ' When the first eight SWIFT characters of both sides match, the two
                        ' accounts' currencies are looked up by exact Account value, without the
                        ' converted form, to decide domestic or international.
                        If Left(oPayment.BANK_SWIFTCode, 4) = "DNBA" And Left(oPayment.BANK_SWIFTCode, 8) = Left(oPayment.BANK_I_SWIFTCode, 8) Then
                            For Each oClient In oProfile.FileSetups(iFilesetup_ID).Clients
                                For Each oAccount In oClient.Accounts
                                    ' find sending account
                                    If oAccount.Account = oPayment.I_Account Then
                                        sCurrency = oAccount.CurrencyCode
                                    End If
                                    If oAccount.Account = oPayment.E_Account Then
                                        sMon_TransferredCurrency = oAccount.CurrencyCode
                                    End If
                                Next oAccount
                            Next oClient

                            If Not EmptyString(sCurrency) Then
                                oPayment.MON_AccountCurrency = sCurrency
                            End If
                            If Not EmptyString(sMon_TransferredCurrency) Then
                                oPayment.MON_CreditAccountCurrency = sMon_TransferredCurrency
                            End If

                            ' The transfer is domestic only when both currencies are known, equal
                            ' to each other and to the invoice currency, and that currency is the
                            ' one listed for the account country. Example: SE account, SEK to SEK,
                            ' invoice SEK gives D. If either currency is unknown, PayType stays
                            ' unchanged.
                            If Not (EmptyString(sCurrency)) And Not EmptyString(sMon_TransferredCurrency) Then
                                If sCurrency = sMon_TransferredCurrency And sMon_TransferredCurrency = oPayment.MON_InvoiceCurrency Then
                                    If oPayment.BANK_AccountCountryCode = "SG" And sCurrency = "SGD" Or oPayment.BANK_AccountCountryCode = "SE" And sCurrency = "SEK" _
                                        Or oPayment.BANK_AccountCountryCode = "FI" And sCurrency = "EUR" Or oPayment.BANK_AccountCountryCode = "GB" And sCurrency = "GBP" _
                                        Or oPayment.BANK_AccountCountryCode = "DE" And sCurrency = "EUR" Or oPayment.BANK_AccountCountryCode = "US" And sCurrency = "USD" _
                                        Or oPayment.BANK_AccountCountryCode = "NO" And sCurrency = "NOK" Then

                                        ' domestic own account
                                        oPayment.PayType = "D"

                                        oPayment.BANK_I_Domestic = True
                                    Else
                                        ' international
                                        oPayment.PayType = "I"
                                        oPayment.BANK_I_Domestic = False
                                    End If
                                Else
                                    ' international
                                    oPayment.PayType = "I"
                                    oPayment.BANK_I_Domestic = False
                                End If
                            Else
                            End If
                        Else
                            ' accounts not in the same bank
                            oPayment.PayType = "I"
                            oPayment.BANK_I_Domestic = False
                        End If

                        ' The notification text is added for every import format except
                        ' ZenmeTroContract.
                        If oBabelFile.ImportFormat <> valdeNia.BabelFiles.FileType.ZenmeTroContract Then
                            ' Own-account transfers carry a fixed message to the bank with
                            ' notification party 1.
                            oPayment.NOTI_NotificationMessageToBank = "REC/KONCERN"
                            oPayment.NOTI_NotificationParty = 1
                        End If

                        ' For own-account transfers with a SWIFT code starting DNBANO, a Norwegian
                        ' IBAN loses its country code and check digits, so "NO1212345678901"
                        ' becomes "12345678901".
                        If Left(oPayment.BANK_SWIFTCode, 6) = "DNBANO" Then
                            ' Remove country from account
                            If Left(oPayment.E_Account, 2) = "NO" Then
                                oPayment.E_Account = Mid(oPayment.E_Account, 5)
                            End If
                        End If
                    End If
                    ' GEN payments with no name or address at all get "." as the name, so the
                    ' beneficiary name is never blank.
                    If oPayment.DnBNORTBIPayType = "GEN" Then
                        If EmptyString(oPayment.E_Name & oPayment.E_Adr1 & oPayment.E_Adr2 & oPayment.E_Adr3 & oPayment.E_Zip & oPayment.E_City) Then
                            oPayment.E_Name = "."
                        End If
                    End If
                    ' One leading slash is removed from the beneficiary account, so "/12345"
                    ' becomes "12345".
                    If Left(oPayment.E_Account, 1) = "/" Then
                        oPayment.E_Account = Mid(oPayment.E_Account, 2)
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        '------------------------------------------------------------------------------------------------------------------------
        For Each oBabelFile In oBabelFiles
            ' Only SDO imports carry a domestic branch code after "//" in the second address line.
            ' The debit country forces the invoice currency even when no valid code follows.
            If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.SDO Then
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.PayType = "D" Then
                            iPtr = InStr(oPayment.E_Adr2, "//")
                            If iPtr > 0 Then
                                Select Case oPayment.I_CountryCode
                                    Case "GB"
                                        oPayment.MON_InvoiceCurrency = "GBP"
                                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                        ' check that 6 digits follow
                                        If Not Len(oPayment.E_Adr2) < iPtr + 1 + 6 Then
                                            If IsNumeric(Mid(oPayment.E_Adr2, iPtr + 2, 6)) Then
                                                oPayment.BANK_BranchNo = Mid(oPayment.E_Adr2, iPtr + 2, 6)
                                                oPayment.E_Adr2 = Replace(oPayment.E_Adr2, Mid(oPayment.E_Adr2, iPtr, 8), vbNullString)
                                            End If
                                        End If
                                    Case "US"
                                        oPayment.MON_InvoiceCurrency = "USD"
                                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
                                        ' check that 9 digits follow
                                        If Not Len(oPayment.E_Adr2) < iPtr + 1 + 9 Then
                                            ' US codes need nine numeric characters after "//",
                                            ' and the eleven characters from "//" onward are
                                            ' removed from the address.
                                            If IsNumeric(Mid(oPayment.E_Adr2, iPtr + 2, 9)) Then
                                                oPayment.BANK_BranchNo = Mid(oPayment.E_Adr2, iPtr + 2, 9)
                                                oPayment.E_Adr2 = Replace(oPayment.E_Adr2, Mid(oPayment.E_Adr2, iPtr, 11), vbNullString)
                                            End If
                                        End If
                                    Case "SG"
                                        oPayment.MON_InvoiceCurrency = "SGD"
                                        ' check that 7 digits follow
                                        If Not Len(oPayment.E_Adr2) < iPtr + 1 + 7 Then
                                            ' SG codes need seven numeric characters, and the
                                            ' branch type is left unchanged here.
                                            If IsNumeric(Mid(oPayment.E_Adr2, iPtr + 2, 7)) Then
                                                oPayment.BANK_BranchNo = Mid(oPayment.E_Adr2, iPtr + 2, 7)
                                                oPayment.E_Adr2 = Replace(oPayment.E_Adr2, Mid(oPayment.E_Adr2, iPtr, 9), vbNullString)
                                            End If
                                        End If
                                    Case "DE"
                                        oPayment.MON_InvoiceCurrency = "EUR"
                                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.BankLeitzahl
                                        ' check that 8 characters follow
                                        If Not Len(oPayment.E_Adr2) < iPtr + 1 + 8 Then
                                            ' DE takes eight characters after "//" without a
                                            ' numeric check.
                                            oPayment.BANK_BranchNo = Mid(oPayment.E_Adr2, iPtr + 2, 8)
                                            oPayment.E_Adr2 = Replace(oPayment.E_Adr2, Mid(oPayment.E_Adr2, iPtr, 10), vbNullString)
                                        End If
                                    Case "SE"
                                        oPayment.MON_InvoiceCurrency = "SEK"
                                    Case "DK"
                                        oPayment.MON_InvoiceCurrency = "DKK"
                                    Case "NO"
                                        oPayment.MON_InvoiceCurrency = "NOK"
                                    Case Else
                                End Select
                            End If
                        End If
                        '------------------------------------------------------------------------------------------------------------------------
                        If Not EmptyString(oPayment.BANK_BranchNo) Then
                            If oPayment.BANK_CountryCode = "GB" Or oPayment.BANK_CountryCode = "US" Or oPayment.BANK_CountryCode = "CA" _
                            Or oPayment.BANK_CountryCode = "DE" Or oPayment.BANK_CountryCode = "SG" Or oPayment.BANK_CountryCode = "AU" Then
                            Else
                                If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT
                                    oPayment.BANK_BranchNo = ""
                                End If
                            End If
                        End If
                    Next oPayment
                Next oBatch
            End If
        Next oBabelFile
        '------------------------------------------------------------------------------------------------------------------------
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Branch numbers are only kept for countries using them
                    If Not EmptyString(oPayment.BANK_BranchNo) Then
                        ' ZA is also allowed here. Elsewhere the branch number is cleared and the
                        ' branch type falls back to SWIFT, or to none when no SWIFT code exists.
                        If oPayment.BANK_CountryCode = "GB" Or oPayment.BANK_CountryCode = "US" Or oPayment.BANK_CountryCode = "CA" Or oPayment.BANK_CountryCode = "DE" Or oPayment.BANK_CountryCode = "SG" Or oPayment.BANK_CountryCode = "ZA" Or oPayment.BANK_CountryCode = "AU" Then
                        Else
                            oPayment.BANK_BranchNo = ""
                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT
                            Else
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType
                            End If
                        End If
                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile
        '------------------------------------------------------------------------------------------------------------------------
        ' ACH/SAL from Denmark - a freetext to the beneficiary is needed. Put "-" if not given;
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.I_CountryCode = "DK" Then
                        If oPayment.DnBNORTBIPayType = "ACH" Or oPayment.DnBNORTBIPayType = "SAL" Then
                            ' Check for freetext
                            bContinue = False
                            For Each oInvoice In oPayment.Invoices
                                For Each oFreeText In oInvoice.Freetexts
                                    If Len(Trim$(oFreeText.Text)) > 0 Then
                                        bContinue = True
                                        Exit For
                                    End If
                                Next oFreeText
                            Next oInvoice
                            If Not bContinue Then
                                ' add freetext
                                If oPayment.Invoices.Count > 0 Then
                                    If oPayment.Invoices(1).Freetexts.Count = 0 Then
                                        oFreeText = oPayment.Invoices(1).Freetexts.Add()
                                        oFreeText.Text = "-"
                                    Else
                                        oFreeText.Text = "-"
                                    End If
                                Else
                                    oInvoice = oPayment.Invoices.Add()
                                    oFreeText = oInvoice.Freetexts.Add()
                                    oFreeText.Text = "-"
                                End If
                            End If
                            ' A "-" branch number is set when neither a branch number nor a SWIFT
                            ' code exists.
                            If Len(oPayment.BANK_BranchNo) = 0 And Len(oPayment.BANK_SWIFTCode) = 0 Then
                                oPayment.BANK_BranchNo = "-"
                            End If

                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        '------------------------------------------------------------------------------------------------------------------------
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.I_CountryCode = "DK" Then
                        ' Use E_Name as own reference if none is given
                        If oPayment.ImportFormat = valdeNia.BabelFiles.FileType.FIN30 Then
                            If Len(Trim$(oPayment.REF_Own)) = 0 Then
                                If Len(Trim(oPayment.E_Name)) > 16 Then
                                    oPayment.REF_Own = Left$(Trim$(oPayment.E_Name), 16)
                                Else
                                    oPayment.REF_Own = Trim$(oPayment.E_Name)
                                End If
                            End If
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        '------------------------------------------------------------------------------------------------------------------------
        sOldI_AccountNo = ""
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' add unique identifiers
                    oPayment.Ref_Own_PelnoVikGenerated = oBabelFile.Index.ToString & "-" & oBatch.Index.ToString & "-" & oPayment.Index.ToString

                    ' EUR payments from FI or DE to a SEPA country become domestic when the debit
                    ' account's currency is EUR. Own-account transfers are excluded. The currency
                    ' lookup runs only when the debit account changes.
                    If oPayment.I_CountryCode = "FI" Or oPayment.I_CountryCode = "DE" Then
                        If IsSEPACountry(oPayment.BANK_CountryCode) And Not (oPayment.ToOwnAccount Or oPayment.PayCode = "403") Then
                            If oPayment.MON_InvoiceCurrency = "EUR" Then
                                ' find currency of the sending account
                                If oPayment.I_Account <> sOldI_AccountNo Then
                                    bAccountFound = False
                                    For Each oClient In oProfile.FileSetups(iFilesetup_ID).Clients
                                        For Each oAccount In oClient.Accounts
                                            If oAccount.Account = oPayment.I_Account Or oAccount.ConvertedAccount = oPayment.I_Account Then
                                                sCurrency = oAccount.CurrencyCode
                                                bAccountFound = True
                                                Exit For
                                            End If
                                        Next oAccount
                                        If bAccountFound Then Exit For
                                    Next oClient
                                    sOldI_AccountNo = oPayment.I_Account
                                End If
                                If sCurrency = "EUR" Then
                                    oPayment.PayType = "D"
                                    oPayment.BANK_I_Domestic = True
                                End If
                            End If
                        End If
                    End If

                    If oPayment.I_CountryCode = "SG" And oPayment.BANK_CountryCode = "SG" And oPayment.MON_InvoiceCurrency = "SGD" And (oPayment.DnBNORTBIPayType = "ACH" Or oPayment.DnBNORTBIPayType = "SAL") Then
                        ' Dates are compared as text against a fixed cutoff, which orders
                        ' correctly only because both are year-month-day strings.
                        If oPayment.DATE_Payment > "20151122" Then
                            ' SGD domestic payments from Singapore
                            ' Remove BANK_BranchNo and -Type
                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                ' SGD domestic ACH and SAL payments with a SWIFT code are
                                ' addressed by SWIFT instead of a branch number.
                                oPayment.BANK_BranchNo = ""
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT
                            End If
                            ' if End to End is empty, fill it with the first freetext
                            If EmptyString(oPayment.REF_EndToEnd) Then
                                If oPayment.Invoices.Count > 0 Then
                                    If oPayment.Invoices(1).Freetexts.Count > 0 Then
                                        oPayment.REF_EndToEnd = Trim(oPayment.Invoices(1).Freetexts(1).Text)
                                        ' Clean up Freetext(1) if shorter than 36 chars
                                        If Len(Trim(oPayment.Invoices(1).Freetexts(1).Text)) < 36 And oPayment.Invoices(1).Freetexts.Count < 2 Then
                                            oPayment.Invoices(1).Freetexts(1).Text = ""
                                        End If
                                    End If
                                End If
                            End If
                            ' Replace empty PurposeCode with Salary purpose Code if PayCode = 203
                            If EmptyString(oPayment.PurposeCode) Then
                                oPayment.PurposeCode = oFilesetup.StandardPurposeCode
                            End If
                            If EmptyString(oPayment.PurposeCode) And oPayment.PayCode = "203" Then
                                oPayment.PurposeCode = "SALA"
                            End If
                            ' The beneficiary name is removed from the ultimate beneficiary name,
                            ' and the ultimate debtor name is cleared.
                            If InStr(oPayment.UltimateE_Name, oPayment.E_Name) > 0 Then
                                oPayment.UltimateE_Name = Replace(oPayment.UltimateE_Name, oPayment.E_Name, "")
                            End If
                            oPayment.UltimateI_Name = ""
                        End If
                    End If
                    ' For SGD payments inside Singapore, the SALA purpose code makes the payment a
                    ' salary (S, 203) and PENS makes it a pension (M, 201), overriding earlier
                    ' PayType and PayCode.
                    If oPayment.I_CountryCode = "SG" And oPayment.BANK_CountryCode = "SG" And oPayment.MON_InvoiceCurrency = "SGD" Then
                        If oPayment.PurposeCode = "SALA" Then
                            oPayment.PayType = "S"
                            oPayment.PayCode = "203"
                        End If
                        If oPayment.PurposeCode = "PENS" Then
                            oPayment.PayType = "M"
                            oPayment.PayCode = "201"
                        End If
                    End If

                    'Split long names into name and address lines
                    If oPayment.I_CountryCode = "SG" And oPayment.PayType = "I" Or IsThisMeps(oPayment) Or sSpecial = "CALNEVIK" Then
                        If Len(oPayment.E_Name) > 70 Then
                            sText = Left$(oPayment.E_Name, 35)
                            oPayment.E_Adr3 = oPayment.E_Adr1
                            oPayment.E_Adr1 = Mid(oPayment.E_Name, 36, 35)
                            oPayment.E_Adr2 = Mid(oPayment.E_Name, 71, 35)
                            oPayment.E_Name = Left$(oPayment.E_Name, 35)

                        ElseIf Len(oPayment.E_Name) > 35 Then
                            sText = Left$(oPayment.E_Name, 35)
                            If oPayment.PayType = "D" Then
                                oPayment.E_Adr2 = oPayment.E_Adr1
                                oPayment.E_Adr1 = Mid(oPayment.E_Name, 31, 30)
                                oPayment.E_Name = Left$(oPayment.E_Name, 30)
                            Else
                                oPayment.E_Adr2 = oPayment.E_Adr1
                                oPayment.E_Adr1 = Mid(oPayment.E_Name, 36, 35)
                                oPayment.E_Name = Left$(oPayment.E_Name, 35)
                            End If
                        End If
                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile

        '------------------------------------------------------------------------------------------------------------------------
        ' Splitting of batches with both domestic and foreign payments
        '------------------------------------------------------------------------------------------------------------------------

        For Each oBabelFile In oBabelFiles
            ' The batch count is read before the loop, so batches added during it are not visited.
            ' The ADDED marker also guards against splitting a copy again.
            lNoOfBatches = oBabelFile.Batches.Count
            For lCount = 1 To lNoOfBatches
                bBatchContainsDomestic = False
                bBatchContainsForeign = False
                oBatch = oBabelFile.Batches.Item(lCount)
                If Not (oBatch.BGMString = "ADDED") Then
                    ' If oBatch.BGMString = "ADDED", then this batch has been added in an earlier loop.
                    iBatchIndex1 = oBatch.Index
                    For Each oPayment In oBatch.Payments
                        If oPayment.BANK_I_Domestic Then
                            bBatchContainsDomestic = True
                        Else
                            bBatchContainsForeign = True
                        End If
                    Next oPayment
                    If bBatchContainsDomestic = True And bBatchContainsForeign = True Then
                        ' Copy the batch
                        oBatch1 = oBabelFile.Batches.Item(iBatchIndex1)
                        oBabelBatch = New valdeNia.Batch
                        CopyBatchObject(oBatch1, oBabelBatch)
                        oBabelBatch = oBabelFile.Batches.VB_AddWithObject(oBabelBatch)
                        iBatchIndex2 = oBabelBatch.Index
                        ' Set status, so that the new batch will not be split
                        oBabelBatch.BGMString = "ADDED"
                        ' Remove all but international payments from the old batch
                        For i = oBabelFile.Batches.Item(iBatchIndex1).Payments.Count To 1 Step -1
                            oPayment = oBabelFile.Batches.Item(iBatchIndex1).Payments.Item(i)
                            If oPayment.PayType <> "I" Then
                                oBabelFile.Batches.Item(iBatchIndex1).Payments.Remove(i)
                            End If
                        Next i
                        ' Remove all international payments from the new batch
                        For i = oBabelFile.Batches.Item(iBatchIndex2).Payments.Count To 1 Step -1
                            oPayment = oBabelFile.Batches.Item(iBatchIndex2).Payments.Item(i)
                            If oPayment.PayType = "I" Then
                                oBabelFile.Batches.Item(iBatchIndex2).Payments.Remove(i)
                            End If
                        Next i
                    End If
                End If

            Next
        Next

        ' Payment indexes and batch totals are rebuilt, since payments were split, merged, moved
        ' and removed above.
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                oBatch.ReIndexPayments()
                oBatch.AddInvoiceAmountOnBatch()
                oBatch.AddTransferredAmountOnBatch()
            Next oBatch
        Next oBabelFile

        ' The whole collection is reindexed before success is reported.
        oBabelFiles.MATCH_ReindexCollection(True)
        TreatTBI = True

    End Function
End Module

Option Compare Text
Option Explicit On

Imports System.ServiceModel
Imports System.ServiceModel.Description


' Support for WCF functionality

Module WriteSpecial_WCF


    ''' <summary>
    ''' Builds and posts the debt-collection entries for the payments selected by bMultiFiles,
    ''' sI_Account and sClientNo, and returns True once everything is sent; any failure is rethrown
    ''' as a PaymentException instead. With bMultiFiles False every payment is taken. Otherwise a
    ''' payment is taken when its I_Account equals sI_Account or sI_Account is empty, and its
    ''' VB_ClientNo is empty or equals sClientNo. bPostAgainstObservationAccount switches balance
    ''' entries to an empty account with zero amount and adds the moved-from transaction id to
    ''' matched debtor entries. sFILE_Name is only passed on to the exception.
    ''' </summary>
    Public Function WriteConnect_WCF_Inkasso(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFILE_Name As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sAdditionalID As String, ByVal sClientNo As String, ByVal sSpecial As String, ByVal bPostAgainstObservationAccount As Boolean) As Object
        '*****************************************************
        '* Name: WriteConnect_WCF_Inkasso                    *
        '* Creation Date:10.06.2018                          *
        '*-------------------------------------------------- *
        '* Copied from WriteSpecial_WCF                      *
        '*****************************************************

        Dim oConnect As Gardavex.PelnoVikServiceClient = New Gardavex.PelnoVikServiceClient()

        ' aBalanceEntries grows by one element per qualifying batch and is the single array handed
        ' to the import call at the end; each of its elements owns its own debtor array built per
        ' batch.
        Dim aBalanceEntries As Gardavex.BabelBalanceAccountSaveDto() = Nothing
        Dim oBalanceEntry As Gardavex.BabelBalanceAccountSaveDto
        Dim lBalanceEntryCounter As Long
        Dim aDebtorEntries As Gardavex.BabelDebtorAccountSaveDto()
        Dim oDebtorEntry As Gardavex.BabelDebtorAccountSaveDto
        Dim lDebtorEntryCounter As Long
        Dim aPaymentEntries As Gardavex.BabelPaymentSaveDto()
        Dim oPaymentEntry As Gardavex.BabelPaymentSaveDto

        Dim bExportoConnect As Boolean
        Dim sI_AccountCurrent As String
        Dim bStoredAccount As Boolean
        Dim sClientBalanceAccount As String
        Dim sClientName As String
        Dim sClientNumber As String
        Dim nextID As String
        ' bFirstClientFound stays True until the journal is created, so
        ' CreateJournalForDebtCollection runs at most once per call; bInvoiceExists becomes True
        ' only after that, once a debtor entry has been built.
        Dim bFirstClientFound As Boolean = True
        Dim bInvoiceExists As Boolean = False
        Dim li As Long
        Dim sClientNoCurrent As String = Nothing
        Dim oBabelFile As BabelFile, oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bClientInFile As Boolean
        Dim bReturnValue As Boolean
        Dim bExportAccount As Boolean
        Dim dTotalVoucherAmount As Double
        Dim lTotalNoOfTransactions_File As Long
        Dim sUstrukturertString As String
        Dim sDontPostText As String
        Dim iFreetextCounter As Integer
        Dim bEachAccountSeparately As Boolean
        Dim iImportFormat_ID As Integer = -1
        Dim sBatchReference As String = ""
        Dim aImpFiles(,,) As String
        Dim sUsername As String = ""
        Dim sPassword As String = ""
        Dim sURL As String = ""
        ' sActionSection, sString, sDuplicatedString, sName, sAmount and sDATE_Value are set just
        ' before each step, so that the Catch block can report which field or call was being
        ' handled and the last value that was tried.
        Dim sActionSection As String = ""
        Dim sString As String = ""
        Dim sName As String = ""
        Dim sAmount As String = ""
        Dim sDATE_Value As String = ""
        Dim sDuplicatedString As String = ""
        Dim sAmount_Settle As String = ""
        Dim sErrorString As String = ""
        Dim aAccounts(,) As String
        Dim dAccountSum() As Double
        Dim lCounter As Long, lAccountIndex As Long
        Dim oServiceWithOptions As System.ServiceModel.BasicHttpBinding
        Dim opDesc As OperationDescription
        Dim dcsOpBehavior As DataContractSerializerOperationBehavior

        Try

            bEachAccountSeparately = False
            bExportoConnect = True
            sI_AccountCurrent = Nothing
            bStoredAccount = False
            sClientBalanceAccount = Nothing
            sClientName = Nothing
            sClientNumber = Nothing
            nextID = Nothing
            sUstrukturertString = Nothing
            sDontPostText = Nothing
            dTotalVoucherAmount = 0
            lTotalNoOfTransactions_File = 0

            ' Find WCF
            sActionSection = "Find WCF-connection"

            ' The connection comes from the active company of the profile, not from the client
            ' setup. When several rows are named GARDAVEX_WCF, the last one wins.
            aImpFiles = GetERPDBInfo(oBabelFiles.VB_Profile.Company_ID, 5, -1) 'Stemmer ikke i forhold til companyno fra kundeoppsettet, men i forhold til aktivt selskap.
            ' Every row returned by GetERPDBInfo for the active company is scanned. Column 4 holds
            ' the connection name, and columns 0 to 2 hold the URL, user name and password.
            For li = 0 To aImpFiles.GetUpperBound(0)

                ' Under Option Compare Text the = comparison is already case-insensitive, so UCase
                ' does not change which row matches.
                If UCase(aImpFiles(li, 4, 0)) = "GARDAVEX_WCF" Then
                    sURL = aImpFiles(li, 0, 0)
                    sUsername = aImpFiles(li, 1, 0)
                    sPassword = aImpFiles(li, 2, 0)
                End If
            Next
            ' Stops the export before any service call when no GARDAVEX_WCF connection row exists.
            If EmptyString(sURL) Then
                ' Err.Raise jumps straight to the Catch block, so this message reaches the caller
                ' wrapped in a PaymentException together with the current action section.
                Err.Raise(1892, "WriteConect_WCF_Inkasso", "Det er ikke angitt en WCF-kobling med navn GARDAVEX_WCF")
            End If

            sActionSection = "Set values in binding"
            ' The BasicHttpBinding limits are raised from their defaults (for example 65536 bytes
            ' for a received message) to Integer.MaxValue. The send and receive timeouts become
            ' three days, so a large array of nested entries or a long-running import call is not
            ' cut off. A binding of any other type keeps its configured values.
            If TypeOf oConnect.Endpoint.Binding Is System.ServiceModel.BasicHttpBinding Then
                oServiceWithOptions = DirectCast(oConnect.Endpoint.Binding, BasicHttpBinding)
                oServiceWithOptions.MaxReceivedMessageSize = Integer.MaxValue
                oServiceWithOptions.MaxBufferPoolSize = Integer.MaxValue
                oServiceWithOptions.MaxBufferSize = Integer.MaxValue
                oServiceWithOptions.ReaderQuotas.MaxStringContentLength = Integer.MaxValue
                oServiceWithOptions.ReaderQuotas.MaxDepth = Integer.MaxValue
                oServiceWithOptions.ReaderQuotas.MaxArrayLength = Integer.MaxValue
                oServiceWithOptions.ReaderQuotas.MaxBytesPerRead = Integer.MaxValue
                oServiceWithOptions.ReaderQuotas.MaxNameTableCharCount = Integer.MaxValue
                oServiceWithOptions.SendTimeout = New System.TimeSpan(3, 0, 0, 0, 0)
                oServiceWithOptions.ReceiveTimeout = New System.TimeSpan(3, 0, 0, 0, 0)
            End If

            ' 08.07.2020 - Added next line
            sBatchReference = CreateUniqueReferenceFromBabelFiles(oBabelFiles)

            ' Credentials, serializer behaviors and the endpoint address are all set before the
            ' first service call, because the client opens its channel on that call.
            sActionSection = "Set WCF-credentials"
            oConnect.ClientCredentials.UserName.UserName = sUsername
            oConnect.ClientCredentials.UserName.Password = sPassword

            sActionSection = "Change WCF-operations in Endpoint"
            ' Each contract operation gets a DataContractSerializerOperationBehavior, created and
            ' added when the operation has none, with MaxItemsInObjectGraph raised to
            ' Integer.MaxValue. One import call carries every balance, debtor and payment object,
            ' so the default item limit could otherwise stop serialization.
            For Each opDesc In oConnect.Endpoint.Contract.Operations
                dcsOpBehavior = opDesc.Behaviors.Find(Of DataContractSerializerOperationBehavior)()
                If dcsOpBehavior Is Nothing Then
                    dcsOpBehavior = New DataContractSerializerOperationBehavior(opDesc)
                    opDesc.Behaviors.Add(dcsOpBehavior)
                End If
                dcsOpBehavior.MaxItemsInObjectGraph = Integer.MaxValue
            Next

            sActionSection = "Set WCF-endpoint address"
            ' The address comes from the connection row and replaces whatever endpoint the client
            ' was configured with.
            oConnect.Endpoint.Address = New EndpointAddress(sURL)

            '--------------
            ' TEST webservice sjekk
            sActionSection = "WCF: Kontrollerer at service kjører"
            ' IsAlive is the first call on the channel. If the service cannot be reached the call
            ' throws, and the export stops in the Catch block before a journal is created or any
            ' entry is built.
            bExportoConnect = oConnect.IsAlive()

            ' Starting at -1 lets the first qualifying batch land at index 0, because the counter
            ' is incremented before ReDim Preserve.
            lBalanceEntryCounter = -1

            ' With no files there is nothing to post, and the Else branch only records a zero day
            ' total under UnMatched_BB.
            If oBabelFiles.Count > 0 Then
                aAccounts = GetAccounts(oBabelFiles.VB_Profile.Company_ID, 0)

                ReDim dAccountSum(aAccounts.GetLength(1))

                ' This first pass adds up MON_InvoiceAmount per file and counts the invoices with
                ' MATCH_Final set across all files, before any entry is built.
                For Each oBabelFile In oBabelFiles
                    nextID = oBabelFile.EDI_MessageNo
                    dTotalVoucherAmount = dTotalVoucherAmount + oBabelFile.MON_InvoiceAmount
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Final Then
                                    lTotalNoOfTransactions_File = lTotalNoOfTransactions_File + 1
                                End If
                            Next oInvoice
                        Next oPayment
                    Next oBatch
                Next oBabelFile

                ' Each BabelFile is one "Oppdrag", one Balanseregnskap
                For Each oBabelFile In oBabelFiles

                    ' A file qualifies as soon as one of its payments passes the same filter that
                    ' is applied again per batch and per payment below. For example, with
                    ' bMultiFiles True, sI_Account empty and sClientNo "7", a payment with
                    ' VB_ClientNo "7" or with no client number qualifies, while one with
                    ' VB_ClientNo "8" does not.
                    bClientInFile = False

                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments

                            If Not bMultiFiles Then
                                bClientInFile = True
                            ElseIf oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bClientInFile = True
                                    End If
                                Else
                                    bClientInFile = True
                                End If
                            End If
                            If bClientInFile Then Exit For
                        Next oPayment
                        If bClientInFile Then Exit For
                    Next oBatch

                    If bClientInFile Then

                        ' The journal is created on the first qualifying file, and its returned id
                        ' in iImportFormat_ID is used by both the import and the posting call at
                        ' the end. When no file qualifies, no journal is created.
                        If bFirstClientFound = True Then
                            iImportFormat_ID = oConnect.CreateJournalForDebtCollection(sBatchReference)
                            bFirstClientFound = False
                        End If

                        ' Go through batch to make changes on account level
                        For Each oBatch In oBabelFile.Batches
                            ' The filter is applied again for each batch. After the Exit For,
                            ' oPayment still refers to the first payment that passed, and the
                            ' client lookup below reads its VB_ProfileInUse and I_Account.
                            bReturnValue = False
                            For Each oPayment In oBatch.Payments

                                If Not bMultiFiles Then
                                    bReturnValue = True
                                ElseIf oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bReturnValue = True
                                        End If
                                    Else
                                        bReturnValue = True
                                    End If
                                End If
                                If bReturnValue Then Exit For
                            Next
                            If bReturnValue Then
                                lBalanceEntryCounter = lBalanceEntryCounter + 1

                                ' hente VB_BS_Account fra første Payment
                                If oBatch.Payments.Item(1).I_Account <> sI_AccountCurrent Then
                                    sClientNoCurrent = Nothing
                                    sClientBalanceAccount = Nothing
                                    sI_AccountCurrent = Nothing
                                    If oPayment.VB_ProfileInUse Then
                                        bStoredAccount = False
                                        For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                            For Each oClient In oFileSetup.Clients
                                                For Each oaccount In oClient.Accounts
                                                    ' An exact match on the account number takes the
                                                    ' client's GL account as the balance account, and
                                                    ' takes from GetNoMatchAccount the customer number
                                                    ' later used for unmatched payments. Exit For,
                                                    ' followed by the bStoredAccount checks, leaves all
                                                    ' three loops.
                                                    If oBatch.Payments.Item(1).I_Account = oaccount.Account Then
                                                        sClientBalanceAccount = Trim$(oaccount.GLAccount)
                                                        sClientName = Trim$(oClient.Name)
                                                        sClientNumber = Trim$(oClient.ClientNo)
                                                        sI_AccountCurrent = oBatch.Payments.Item(1).I_Account
                                                        sClientNoCurrent = GetNoMatchAccount(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", "")
                                                        bStoredAccount = True
                                                        Exit For
                                                    Else
                                                        ' Sjekk om den finnes på nyopprettet kontoliste for denne.
                                                        For lCounter = 0 To aAccounts.GetUpperBound(1)
                                                            If oPayment.I_Account = aAccounts(1, lCounter) Then
                                                                lAccountIndex = lCounter
                                                                Exit For
                                                            End If
                                                        Next lCounter
                                                    End If
                                                Next 'oaccount
                                                If bStoredAccount Then Exit For
                                            Next 'oClient
                                            If bStoredAccount Then Exit For
                                        Next 'oFileSetup
                                    End If
                                End If

                                oBalanceEntry = New Gardavex.BabelBalanceAccountSaveDto()

                                sActionSection = "WCF: Account"
                                ' In observation-account mode the balance entry carries an empty
                                ' account and amount 0. Otherwise it carries the client's GL
                                ' account and the batch total divided by 100, so a
                                ' MON_InvoiceAmount of 123456 is sent as 1234.56.
                                If bPostAgainstObservationAccount = True Then
                                    sString = ""
                                    oBalanceEntry.Account = ""
                                    sActionSection = "WCF: Amount"
                                    sString = 0
                                    oBalanceEntry.Amount = 0
                                Else
                                    sString = sClientBalanceAccount
                                    oBalanceEntry.Account = sClientBalanceAccount
                                    sActionSection = "WCF: Amount"
                                    sString = ConvertFromAmountToString(oBatch.MON_InvoiceAmount, Nothing, ".")
                                    oBalanceEntry.Amount = oBatch.MON_InvoiceAmount / 100
                                End If
                                sActionSection = "WCF: BookDate"
                                ' Dates are held as eight-character yyyyMMdd strings. The first
                                ' four, middle two and last two characters are joined with dashes
                                ' into yyyy-MM-dd before CDate, and a value not in that shape
                                ' makes CDate throw into the Catch block. Book and value dates
                                ' both come from the batch's first payment.
                                sString = Left$(oBatch.Payments.Item(1).DATE_Payment, 4) & "-" & Mid$(oBatch.Payments.Item(1).DATE_Payment, 5, 2) & "-" & Right$(oBatch.Payments.Item(1).DATE_Payment, 2)
                                oBalanceEntry.BookDate = CDate(Left$(oBatch.Payments.Item(1).DATE_Payment, 4) & "-" & Mid$(oBatch.Payments.Item(1).DATE_Payment, 5, 2) & "-" & Right$(oBatch.Payments.Item(1).DATE_Payment, 2))

                                sActionSection = "WCF: Reference"
                                sString = oBatch.REF_Bank
                                oBalanceEntry.Reference = oBatch.REF_Bank

                                sActionSection = "WCF: ValueDate"
                                sString = Left$(oBatch.Payments.Item(1).DATE_Value, 4) & "-" & Mid$(oBatch.Payments.Item(1).DATE_Value, 5, 2) & "-" & Right$(oBatch.Payments.Item(1).DATE_Value, 2)
                                oBalanceEntry.ValueDate = CDate(Left$(oBatch.Payments.Item(1).DATE_Value, 4) & "-" & Mid$(oBatch.Payments.Item(1).DATE_Value, 5, 2) & "-" & Right$(oBatch.Payments.Item(1).DATE_Value, 2))

                                ' Each balance entry starts its own debtor array. If no payment in
                                ' the batch yields a debtor entry, the entry is sent with this
                                ' one-element array whose only element is Nothing.
                                ReDim aDebtorEntries(0)

                                lDebtorEntryCounter = -1
                                For Each oPayment In oBatch.Payments
                                    bExportAccount = False

                                    If Not bMultiFiles Then
                                        bExportAccount = True
                                    ElseIf oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportAccount = True
                                            End If
                                        Else
                                            bExportAccount = True
                                        End If
                                    End If
                                    If bExportAccount Then

                                        ' Payments with zero amount are not exported, but marked as exported
                                        If IsEqualAmount(oPayment.MON_InvoiceAmount, 0) Then
                                            bExportAccount = False
                                            oPayment.Exported = True
                                        End If

                                    End If

                                    If bExportAccount Then
                                        sName = oPayment.E_Name
                                        sAmount = ConvertFromAmountToString(oPayment.MON_InvoiceAmount, Nothing, ".")
                                        sDATE_Value = oPayment.DATE_Payment
                                        sDuplicatedString = "General"
                                        sActionSection = "Reference"
                                        sString = ""
                                        ' The description text is built from at most two free
                                        ' texts. The counter runs across all MATCH_Original
                                        ' invoices of the payment, so the first two texts found
                                        ' are joined with a space and every later one is skipped.
                                        sUstrukturertString = Nothing
                                        iFreetextCounter = 0
                                        For Each oInvoice In oPayment.Invoices
                                            ' Ustrukturert tekst, hvis funnet
                                            If oInvoice.MATCH_Original Then
                                                For Each oFreeText In oInvoice.Freetexts
                                                    iFreetextCounter = iFreetextCounter + 1
                                                    If iFreetextCounter = 1 Then
                                                        sUstrukturertString = Trim$(oFreeText.Text)
                                                    ElseIf iFreetextCounter = 2 Then
                                                        sUstrukturertString = sUstrukturertString & " " & Trim$(oFreeText.Text)
                                                    Else
                                                        Exit For
                                                    End If
                                                Next oFreeText
                                            End If
                                        Next oInvoice
                                        If Not EmptyString(oPayment.E_Name) Then
                                            ' With E_Name set the result reads "Name - text", and
                                            ' with no free text found it reads "Name - ". Without
                                            ' a name it stays the free text alone, which may be
                                            ' Nothing.
                                            sUstrukturertString = Trim(oPayment.E_Name) & " - " & sUstrukturertString
                                        End If
                                        For Each oInvoice In oPayment.Invoices
                                            ' A final invoice matched on customer whose MyField is
                                            ' "3" is turned into an invoice match before the
                                            ' entries are built, so it takes the payment-entry
                                            ' path below. Outside observation-account mode its
                                            ' MATCH_ID becomes "0", which CInt later sends as case
                                            ' id 0.
                                            If oInvoice.MATCH_Final And oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                                                If Trim$(oInvoice.MyField) = "3" Then
                                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice
                                                    oInvoice.MyField = "3"

                                                    If bPostAgainstObservationAccount = False Then
                                                        oInvoice.MATCH_ID = "0"
                                                    End If
                                                End If

                                            End If

                                        Next oInvoice

                                        ' A matched payment yields one debtor entry per final,
                                        ' matched invoice. An unmatched payment yields a single
                                        ' debtor entry for the whole payment amount in the Else
                                        ' branch.
                                        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                                            For Each oInvoice In oPayment.Invoices
                                                If oInvoice.MATCH_Final Then
                                                    If oInvoice.MATCH_Matched Then
                                                        ' A "linje" in the balance is one specific customer
                                                        bInvoiceExists = True
                                                        lDebtorEntryCounter = lDebtorEntryCounter + 1
                                                        oDebtorEntry = New Gardavex.BabelDebtorAccountSaveDto()
                                                        sDuplicatedString = "DebtorAccountSaveDto"
                                                        sActionSection = "WCF: DebtorAmount"
                                                        sString = ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, Nothing, ".")
                                                        sAmount = sString
                                                        ' Amounts go to the service negated and divided by
                                                        ' 100, so an invoice amount of 50000 becomes
                                                        ' -500.00.
                                                        oDebtorEntry.Amount = (oInvoice.MON_InvoiceAmount * (-1)) / 100
                                                        sActionSection = "WCF: BankReference"
                                                        sString = oPayment.REF_Bank1
                                                        oDebtorEntry.BankReference = oPayment.REF_Bank1

                                                        ' Both branches fill the creditor and customer
                                                        ' number the same way; only observation-account mode
                                                        ' adds the transaction id that the amount is moved
                                                        ' from.
                                                        If bPostAgainstObservationAccount Then
                                                            sActionSection = "WCF: Creditor"
                                                            sString = oInvoice.MATCH_ClientNo
                                                            oDebtorEntry.CreditorPartyId = oInvoice.MATCH_ClientNo
                                                            sActionSection = "CustomerNumber"
                                                            sString = oInvoice.CustomerNo
                                                            oDebtorEntry.CustomerNumber = oInvoice.CustomerNo
                                                            sActionSection = "MovedFromTransactionId"
                                                            sString = Trim$(oPayment.MATCH_MatchingIDAgainstObservationAccount)
                                                            oDebtorEntry.MovedFromTransactionId = Trim$(oPayment.MATCH_MatchingIDAgainstObservationAccount)

                                                        Else
                                                            sActionSection = "WCF: Creditor"
                                                            sString = oInvoice.MATCH_ClientNo
                                                            oDebtorEntry.CreditorPartyId = oInvoice.MATCH_ClientNo
                                                            sActionSection = "CustomerNumber"
                                                            sString = oInvoice.CustomerNo
                                                            oDebtorEntry.CustomerNumber = oInvoice.CustomerNo
                                                        End If
                                                        sActionSection = "WCF: UniqueERPID"
                                                        sString = Trim$(oPayment.Unique_ERPID)
                                                        oDebtorEntry.PaymentId = Trim$(oPayment.Unique_ERPID)
                                                        ' Only invoice-level matches get a nested payment
                                                        ' entry carrying a case id; other matched invoices
                                                        ' post to the debtor account alone.
                                                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                            oPaymentEntry = New Gardavex.BabelPaymentSaveDto()

                                                            sDuplicatedString = "PaymentSaveDto"

                                                            sActionSection = "WCF: Amount(Payment)"
                                                            sString = ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, Nothing, ".")
                                                            '12.06.2018 added moving of amount from debtor to payment
                                                            oPaymentEntry.Amount = (oInvoice.MON_InvoiceAmount * (-1)) / 100

                                                            sActionSection = "CaseId"
                                                            sString = oInvoice.MATCH_ID
                                                            ' CInt needs MATCH_ID to be numeric. A non-numeric
                                                            ' id throws, and the Catch block then reports CaseId
                                                            ' together with that value.
                                                            oPaymentEntry.CaseId = CInt(oInvoice.MATCH_ID)

                                                            sActionSection = "WCF: Description"
                                                            ' Left$ cuts the description to 50 characters and
                                                            ' returns the whole text when it is shorter.
                                                            If sDontPostText = "" Then
                                                                sString = Left$(sUstrukturertString, 50)
                                                                oPaymentEntry.Description = Left$(sUstrukturertString, 50)
                                                            Else
                                                                sString = Left$(sDontPostText & " - " & sUstrukturertString, 50)
                                                                oPaymentEntry.Description = Left$(sDontPostText & " - " & sUstrukturertString, 50)
                                                            End If

                                                            ' Sjekke om vi har 11 kontonr her. I så fall må vi sette det inn som debitor kontonummer
                                                            ' og ikke service-fra-kontonr.
                                                            If Len(oPayment.E_Account) = "11" Then
                                                                If Mid$(oPayment.E_Account, 5, 1) <> "9" Then
                                                                    sActionSection = "FromBankAccountNumber"
                                                                    sString = oPayment.E_Account
                                                                    oPaymentEntry.FromBankAccountNumber = oPayment.E_Account
                                                                Else
                                                                    sActionSection = "FromBankAccountNumber"
                                                                    sString = ""
                                                                    oPaymentEntry.FromBankAccountNumber = ""
                                                                End If
                                                            Else
                                                                sActionSection = "FromBankAccountNumber"
                                                                sString = ""
                                                                oPaymentEntry.FromBankAccountNumber = ""
                                                            End If

                                                            ' ONLY add KID if there is only one invoice. IF not - don't post KID.
                                                            ' If more invoices, we have to splitt and match on CASE-ID instead
                                                            If IsOCR(oPayment.PayCode) Then
                                                                If oPayment.Invoices.Count = 1 Then
                                                                    sActionSection = "WCF: Kid"
                                                                    sString = oInvoice.Unique_Id
                                                                    oPaymentEntry.Kid = oInvoice.Unique_Id
                                                                Else
                                                                    sActionSection = "WCF: Kid"
                                                                    sString = Nothing
                                                                    oPaymentEntry.Kid = Nothing
                                                                End If
                                                            Else
                                                                sActionSection = "WCF: Kid"
                                                                sString = Nothing
                                                                oPaymentEntry.Kid = Nothing
                                                            End If

                                                            ' The voucher date uses the same yyyyMMdd to
                                                            ' yyyy-MM-dd conversion as the batch dates, taken
                                                            ' here from the payment itself.
                                                            sString = Left$(oPayment.DATE_Payment, 4) & "-" & Mid$(oPayment.DATE_Payment, 5, 2) & "-" & Right$(oPayment.DATE_Payment, 2)
                                                            sDATE_Value = sString
                                                            oPaymentEntry.VoucherDate = CDate(Left$(oPayment.DATE_Payment, 4) & "-" & Mid$(oPayment.DATE_Payment, 5, 2) & "-" & Right$(oPayment.DATE_Payment, 2))

                                                            ' Each debtor entry gets a fresh one-element payment
                                                            ' array, so no payment array is shared between
                                                            ' debtor entries.
                                                            ReDim aPaymentEntries(0)

                                                            aPaymentEntries(0) = oPaymentEntry
                                                            oDebtorEntry.Payments = aPaymentEntries
                                                        End If ' MATCH_MatchType = MatchType.MatchedOnInvoice

                                                        ' ReDim Preserve grows the array by one and keeps
                                                        ' the earlier entries. lDebtorEntryCounter was
                                                        ' incremented first, so the new entry goes into the
                                                        ' new last slot.
                                                        ReDim Preserve aDebtorEntries(lDebtorEntryCounter)
                                                        ' Assign the transaction to the array
                                                        aDebtorEntries(lDebtorEntryCounter) = oDebtorEntry
                                                    Else
                                                        ' If we have to create partial payments for debtors, then
                                                        ' we do this here.
                                                        ' Not handled today, but keep the Else here as a remainder
                                                    End If
                                                End If ' invoice.FInal

                                            Next ' invoice
                                        Else
                                            ' The payment is not matched - post the amount on the debtor account
                                            ' -----------------------------
                                            lDebtorEntryCounter = lDebtorEntryCounter + 1
                                            bInvoiceExists = True
                                            oDebtorEntry = New Gardavex.BabelDebtorAccountSaveDto()
                                            sDuplicatedString = "DebtorAccountSaveDto"
                                            sActionSection = "WCF: DebtorAmount"
                                            sString = ConvertFromAmountToString(oPayment.MON_InvoiceAmount, Nothing, ".")
                                            sAmount = sString
                                            oDebtorEntry.Amount = (oPayment.MON_InvoiceAmount * (-1)) / 100

                                            sActionSection = "WCF: BankReference"
                                            sString = oPayment.REF_Bank1
                                            oDebtorEntry.BankReference = oPayment.REF_Bank1

                                            sActionSection = "WCF: Creditor"
                                            sString = sClientNo
                                            ' CInt(sClientNo) needs a numeric client number. An
                                            ' empty or non-numeric sClientNo throws here and is
                                            ' reported as WCF: Creditor with that value.
                                            oDebtorEntry.CreditorPartyId = CInt(sClientNo)

                                            sActionSection = "CustomerNumber"
                                            sString = sClientNoCurrent
                                            ' The customer number is the one GetNoMatchAccount
                                            ' returned for the client found by the account lookup;
                                            ' it is Nothing when that lookup found no account.
                                            oDebtorEntry.CustomerNumber = sClientNoCurrent

                                            sActionSection = "WCF: UniqueERPID"
                                            sString = Trim$(oPayment.Unique_ERPID)
                                            oDebtorEntry.PaymentId = Trim$(oPayment.Unique_ERPID)

                                            ReDim Preserve aDebtorEntries(lDebtorEntryCounter)
                                            ' Assign the transaction to the array
                                            aDebtorEntries(lDebtorEntryCounter) = oDebtorEntry
                                        End If

                                        ' Every exported payment, matched or not, is flagged once
                                        ' its entries are built, which happens before the service
                                        ' calls at the end of the function.
                                        oPayment.Exported = True

                                    End If 'bExportAccount
                                Next 'oPayment

                                'The import information is collected on accountlevel
                                '---------------------------------------------------

                                oBalanceEntry.DebtorAccounts = aDebtorEntries

                                ' Each qualifying batch adds one balance entry, appended at index
                                ' lBalanceEntryCounter.
                                ReDim Preserve aBalanceEntries(lBalanceEntryCounter)

                                ' Assign the transaction to the array
                                aBalanceEntries(lBalanceEntryCounter) = oBalanceEntry
                            End If
                        Next 'Batch

                    End If

                Next ' Loop through each babelfile

                ' Nothing is sent unless at least one debtor entry was built, which also ensures
                ' the journal id has been set. Import and posting both use the id returned by
                ' CreateJournalForDebtCollection, in that order.
                If bInvoiceExists = True Then
                    ' 1. Posting of balance entry from Payment level (importing)
                    oConnect.ImportBalanceAccountForDebtCollection(aBalanceEntries, iImportFormat_ID)

                    ' 2. Then the updating of all the transactions on the client level.
                    oConnect.PostBalanceAccountsJournalForDebtCollection(iImportFormat_ID)
                End If
            Else
                ' DateToString(Now) records the zero total under the current date.
                dbUpDayTotals(False, DateToString(Now), 0, "UnMatched_BB", "", oBabelFiles.VB_Profile.Company_ID)
            End If

        Catch ex As Exception
            ' The error text starts with the action section. It then adds, each on its own line
            ' and only when not empty, the last value, the sub-routine, name, amount, payment date
            ' and settle amount.
            sErrorString = "Felt/Kommando: " & sActionSection
            If Not EmptyString(sString) Then
                sErrorString = sErrorString & vbCrLf & "Verdi: " & sString
            End If
            If Not EmptyString(sDuplicatedString) Then
                sErrorString = sErrorString & vbCrLf & "Delrutine: " & sDuplicatedString
            End If
            If Not EmptyString(sName) Then
                sErrorString = sErrorString & vbCrLf & "Navn: " & sName
            End If
            If Not EmptyString(sAmount) Then
                sErrorString = sErrorString & vbCrLf & "Betalt beløp: " & sAmount
            End If
            If Not EmptyString(sDATE_Value) Then
                sErrorString = sErrorString & vbCrLf & "Betalingsdato: " & sDATE_Value
            End If
            If Not EmptyString(sAmount_Settle) Then
                sErrorString = sErrorString & vbCrLf & "Settlebeløp: " & sAmount_Settle
            End If
            ' oPayment is the last payment visited when the failure happened, or Nothing if it
            ' came before the payment loops. The original exception is kept as the inner
            ' exception.
            Throw New Payment.PaymentException("Function: WriteConnect_WCF_Inkasso" & vbCrLf & ex.Message & vbCrLf & vbCrLf & sErrorString, ex, oPayment, "", sFILE_Name)

        Finally
            ' The client is closed whether or not the export succeeded.
            CloseGardavexClient(oConnect)

        End Try

        ' This line is reached only when nothing escaped the Try block, so the result is always
        ' True; failures surface as exceptions.
        Return True

    End Function


    Private Function SetupGardavexService() As Gardavex.PelnoVikServiceClient

    End Function

    ''' <summary>
    ''' Closes the client normally unless its channel is Faulted, where Close would throw and only
    ''' Abort releases it. If Close itself throws, Abort is used instead, and a Nothing client is
    ''' ignored.
    ''' </summary>
    Private Sub CloseGardavexClient(ByVal oConnect As Gardavex.PelnoVikServiceClient)
        If oConnect Is Nothing Then Exit Sub
        Try
            If oConnect.State = CommunicationState.Faulted Then
                oConnect.Abort()
            Else
                oConnect.Close()
            End If
        Catch
            oConnect.Abort()
        End Try
    End Sub

    ''' <summary>
    ''' Reports the outcome of remittance transactions back to the service. Every invoice of each
    ''' selected payment becomes a confirmed-received id, a successfully-remitted entry or a failed
    ''' entry. A payment is selected when its VB_FilenameOut_ID equals iFormat_ID and, with
    ''' bMultiFiles True, its I_Account equals sI_Account. The function returns True, or throws with
    ''' the running step in the message.
    ''' </summary>
    Public Function WriteConnect_WCF_Remit_Update(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As Object, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean

        Dim oBabelFile As BabelFile = Nothing
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oConnect As Gardavex.PelnoVikServiceClient = New Gardavex.PelnoVikServiceClient

        ' There are three result lists, each with a counter starting at -1 so the first item lands
        ' at index 0. A counter still at -1 after the loops means that list is empty, and its
        ' service call is skipped.
        Dim aRemitInfoEntries As Gardavex.BabelRemitInfoSaveDto() = Nothing
        Dim oRemitInfoEntry As Gardavex.BabelRemitInfoSaveDto
        Dim iCount As Integer = -1

        Dim aErrorRemitInfoEntries As Gardavex.BabelRemitInfoSaveDto() = Nothing
        Dim oErrorRemitInfoEntry As Gardavex.BabelRemitInfoSaveDto
        Dim iErrorCounter As Integer = -1

        Dim aProcessedTransactionsIDs() As Integer = Nothing
        Dim iProcessedTransactionsCount As Integer = -1
        Dim bExportOutPayment As Boolean
        Dim bExportOutBatch As Boolean
        Dim bExportOutPayment_Export As Boolean
        Dim sStatusCode As String = Nothing
        Dim bExportOut As Boolean = False
        Dim bExportOut_Batch As Boolean = False
        Dim bexportout_Payment As Boolean = False
        Dim bExportoConnect As Boolean = False
        Dim sActionSection As String
        Dim sFilename As String = ""
        Dim lCounter As Long
        Dim aImpFiles(,,) As String
        Dim sUsername As String = ""
        Dim sPassword As String = ""
        Dim sURL As String = ""
        Dim oServiceWithOptions As System.ServiceModel.BasicHttpBinding
        Dim opDesc As OperationDescription
        Dim dcsOpBehavior As DataContractSerializerOperationBehavior

        Try

            ' Find WCF
            aImpFiles = GetERPDBInfo(1, 3, -1)
            ' The connection name comes from sFilenameOut. A leading "DSN=" is stripped (matched
            ' case-insensitively under Option Compare Text) and the rest is uppercased, so
            ' "DSN=remit" becomes "REMIT".
            sFilename = Trim$(sFilenameOut)
            If Left(sFilename, 4) = "DSN=" Then
                sFilename = UCase(Trim(Mid(sFilename, 5)))
            End If
            ' As in WriteConnect_WCF_Inkasso, the last row with a matching name wins. No error of
            ' its own is raised when none matches, so sURL stays empty when the endpoint address
            ' is built.
            For lCounter = 0 To aImpFiles.GetUpperBound(0)

                If UCase(aImpFiles(lCounter, 4, 0)) = sFilename Then
                    sURL = aImpFiles(lCounter, 0, 0)
                    sUsername = aImpFiles(lCounter, 1, 0)
                    sPassword = aImpFiles(lCounter, 2, 0)
                End If
            Next

            sActionSection = "Binding"

            ' The same binding, credential and serializer settings as in WriteConnect_WCF_Inkasso
            ' are applied before the first call opens the channel.
            If TypeOf oConnect.Endpoint.Binding Is System.ServiceModel.BasicHttpBinding Then
                oServiceWithOptions = DirectCast(oConnect.Endpoint.Binding, BasicHttpBinding)
                oServiceWithOptions.MaxReceivedMessageSize = Integer.MaxValue
                oServiceWithOptions.MaxBufferPoolSize = Integer.MaxValue
                oServiceWithOptions.MaxBufferSize = Integer.MaxValue
                oServiceWithOptions.ReaderQuotas.MaxStringContentLength = Integer.MaxValue
                oServiceWithOptions.ReaderQuotas.MaxDepth = Integer.MaxValue
                oServiceWithOptions.ReaderQuotas.MaxArrayLength = Integer.MaxValue
                oServiceWithOptions.ReaderQuotas.MaxBytesPerRead = Integer.MaxValue
                oServiceWithOptions.ReaderQuotas.MaxNameTableCharCount = Integer.MaxValue
                oServiceWithOptions.SendTimeout = New System.TimeSpan(3, 0, 0, 0, 0)
                oServiceWithOptions.ReceiveTimeout = New System.TimeSpan(3, 0, 0, 0, 0)
            End If
            oConnect.ClientCredentials.UserName.UserName = sUsername
            oConnect.ClientCredentials.UserName.Password = sPassword

            For Each opDesc In oConnect.Endpoint.Contract.Operations
                dcsOpBehavior = opDesc.Behaviors.Find(Of DataContractSerializerOperationBehavior)()
                If dcsOpBehavior Is Nothing Then
                    dcsOpBehavior = New DataContractSerializerOperationBehavior(opDesc)
                    opDesc.Behaviors.Add(dcsOpBehavior)
                End If
                dcsOpBehavior.MaxItemsInObjectGraph = Integer.MaxValue
            Next

            oConnect.Endpoint.Address = New EndpointAddress(sURL)

            sActionSection = "IsAlive Not OK"

            ' Any exception from IsAlive is reported under the section "IsAlive Not OK", because
            ' the section changes only once the call has returned.
            bExportoConnect = oConnect.IsAlive()

            sActionSection = "IsAliveOK"

            ' The RunTime() check comes after the connection test. A run for which RunTime() is
            ' False still reaches the service once, but stops before any status is sent.
            If Not RunTime() Then
                Throw New Exception("Function: WriteConnect_WCF_Remit_Update" & vbCrLf & "Du er nå pålogget en service hos Gardavex fra utviklingsmiljøet. Kjøring avbrytes!")
            End If

            For Each oBabelFile In oBabelFiles

                ' In this first pass over a file, the file is considered only if it has at least
                ' one payment with the requested VB_FilenameOut_ID and, in multi-file mode, the
                ' requested I_Account.
                bExportOutBatch = False
                bExportOut = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles = False Then
                                bExportOutBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    bExportOutBatch = True
                                End If
                            End If
                        End If
                        If bExportOutBatch Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportOutBatch Then
                        Exit For
                    End If
                Next oBatch

                ' Status codes are checked top down. A file code above 2 fails every selected
                ' payment in the file with that code; otherwise a batch code above 2 does so for
                ' that batch; otherwise each payment is checked on its own. Val reads the leading
                ' number, so "02" gives 2 and does not count, while "05" gives 5 and does.
                If bExportOutBatch = True Then
                    ' 26.02.2020 - added the test on Statuscode on Oppdragsnivå
                    If Val(oBabelFile.StatusCode) > 2 Then
                        bExportOut = True
                        sStatusCode = oBabelFile.StatusCode
                    Else
                        bExportOut = False
                    End If
                    For Each oBatch In oBabelFile.Batches
                        bExportOutPayment = False
                        bExportOut_Batch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bExportOutPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        bExportOutPayment = True
                                    End If
                                End If
                            End If
                            If bExportOutPayment Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportOutPayment Then
                            ' 26.02.2020 - added the test on Statuscode on Batchnivå
                            If bExportOut Then
                                bExportOut_Batch = True
                            Else
                                If Val(oBatch.StatusCode) > 2 Then
                                    bExportOut_Batch = True
                                    sStatusCode = oBatch.StatusCode
                                Else
                                    bExportOut_Batch = False
                                End If
                            End If

                            For Each oPayment In oBatch.Payments
                                bExportOutPayment_Export = False
                                bexportout_Payment = False

                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bExportOutPayment_Export = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            bExportOutPayment_Export = True
                                        End If
                                    End If
                                End If
                                If bExportOutPayment_Export Then

                                    If bExportOut_Batch Then
                                        bexportout_Payment = True
                                    Else
                                        ' At payment level, a code above 2 fails the payment with
                                        ' that code. A cancelled payment fails with the marker
                                        ' "SLETT", which gets a fixed message below instead of a
                                        ' looked-up text.
                                        If Val(oPayment.StatusCode) > 2 Then
                                            bexportout_Payment = True
                                            sStatusCode = oPayment.StatusCode
                                        ElseIf oPayment.Cancel Then
                                            bexportout_Payment = True
                                            sStatusCode = "SLETT"
                                        Else
                                            bexportout_Payment = False
                                        End If
                                    End If

                                    For Each oInvoice In oPayment.Invoices

                                        ' A failed payment turns every one of its invoices into a
                                        ' failed entry, and sStatusCode holds the code from
                                        ' whichever level decided the failure.
                                        If bexportout_Payment Then
                                            'Add an error entry here
                                            iErrorCounter = iErrorCounter + 1
                                            oErrorRemitInfoEntry = New Gardavex.BabelRemitInfoSaveDto()
                                            oErrorRemitInfoEntry.TransactionId = oInvoice.REF_Own

                                            If sStatusCode = "SLETT" Then
                                                oErrorRemitInfoEntry.ErrorMessage = "Transaksjonen er slettet av Gardavex"
                                            Else 'Telepay coded status
                                                oErrorRemitInfoEntry.ErrorMessage = TelepayStatusTxts(sStatusCode) 'Decription of the status code
                                            End If

                                            ReDim Preserve aErrorRemitInfoEntries(iErrorCounter)
                                            ' Assign the transaction to the array
                                            aErrorRemitInfoEntries(iErrorCounter) = oErrorRemitInfoEntry
                                        Else
                                            ' Otherwise the invoice's own code decides. "01" adds
                                            ' REF_Own to the confirmed-received list, "02" builds
                                            ' a remitted entry, and any other code becomes a
                                            ' failed entry with the looked-up text. The comparison
                                            ' is on strings, so "1" without a leading zero falls
                                            ' into Case Else.
                                            Select Case oInvoice.StatusCode
                                                Case "01"
                                                    'Add an confirmed received entry here
                                                    iProcessedTransactionsCount = iProcessedTransactionsCount + 1
                                                    ReDim Preserve aProcessedTransactionsIDs(iProcessedTransactionsCount)
                                                    aProcessedTransactionsIDs(iProcessedTransactionsCount) = oInvoice.REF_Own

                                                Case "02" 'Add success entry here
                                                    iCount = iCount + 1
                                                    oRemitInfoEntry = New Gardavex.BabelRemitInfoSaveDto()
                                                    oRemitInfoEntry.TransactionId = oInvoice.REF_Own
                                                    ' The transferred amount is divided by 100, so
                                                    ' 250075 is sent as 2500.75. The remitted date is
                                                    ' the payment's DATE_Value converted by
                                                    ' StringToDate.
                                                    oRemitInfoEntry.Amount = oInvoice.MON_TransferredAmount / 100
                                                    oRemitInfoEntry.BankReference = oInvoice.REF_Bank
                                                    oRemitInfoEntry.RemittedDate = StringToDate(oPayment.DATE_Value)
                                                    ReDim Preserve aRemitInfoEntries(iCount)
                                                    ' Assign the transaction to the array
                                                    aRemitInfoEntries(iCount) = oRemitInfoEntry
                                                Case Else
                                                    'Add an error entry here
                                                    iErrorCounter = iErrorCounter + 1
                                                    oErrorRemitInfoEntry = New Gardavex.BabelRemitInfoSaveDto()
                                                    oErrorRemitInfoEntry.TransactionId = oInvoice.REF_Own
                                                    oErrorRemitInfoEntry.ErrorMessage = TelepayStatusTxts(oInvoice.StatusCode) 'Decription of the status code
                                                    ReDim Preserve aErrorRemitInfoEntries(iErrorCounter)
                                                    ' Assign the transaction to the array
                                                    aErrorRemitInfoEntries(iErrorCounter) = oErrorRemitInfoEntry
                                            End Select
                                        End If

                                    Next oInvoice

                                    ' Every selected payment is flagged Exported, whichever list
                                    ' its invoices went to.
                                    oPayment.Exported = True

                                End If
                            Next oPayment

                        End If
                    Next oBatch
                End If
            Next oBabelFile


            ' After the loops, oBabelFile holds the last file iterated, so its Special value alone
            ' picks the Boolean flag for all three calls. When no file was iterated all counters
            ' are still -1, so oBabelFile is not read. The calls run in the order confirmed,
            ' remitted, failed.
            If iProcessedTransactionsCount > -1 Then
                'Update all the confirmed recieved transactions.
                If oBabelFile.Special = "GARDAVEX_WCR_REMIT_INKASSO" Then
                    sActionSection = "SetTransactionStatusConfirmedReceivedByBank - Inkasso"
                    oConnect.SetTransactionStatusConfirmedReceivedByBank(aProcessedTransactionsIDs, True)
                Else
                    sActionSection = "SetTransactionStatusConfirmedReceivedByBank - Ralvador"
                    oConnect.SetTransactionStatusConfirmedReceivedByBank(aProcessedTransactionsIDs, False)
                End If
            End If

            If iCount > -1 Then
                'Update all the successfully remitted transactions
                If oBabelFile.Special = "GARDAVEX_WCR_REMIT_INKASSO" Then
                    sActionSection = "SetTransactionStatusSuccessfullyRemitted - Inkasso"
                    oConnect.SetTransactionStatusSuccessfullyRemitted(aRemitInfoEntries, True)
                Else
                    sActionSection = "SetTransactionStatusSuccessfullyRemitted - Ralvador"
                    oConnect.SetTransactionStatusSuccessfullyRemitted(aRemitInfoEntries, False)
                End If
            End If

            If iErrorCounter > -1 Then
                'Update all the transactions that ended up as an error/had a remitational problem
                If oBabelFile.Special = "GARDAVEX_WCR_REMIT_INKASSO" Then
                    sActionSection = "SetTransactionStatusRemitationFailed - Inkasso"
                    oConnect.SetTransactionStatusRemitationFailed(aErrorRemitInfoEntries, True)
                Else
                    sActionSection = "SetTransactionStatusRemitationFailed - Ralvador"
                    oConnect.SetTransactionStatusRemitationFailed(aErrorRemitInfoEntries, False)
                End If
            End If

        Catch ex As Exception
            ' The original exception is carried on as the inner exception, together with the
            ' current step.
            Throw New Exception("Function: WriteConnect_WCF_Remit_Update" & vbCrLf & sActionSection & vbCrLf & ex.Message, ex)

        Finally

            ' The client is closed whether or not the run succeeded, and the reference is then
            ' dropped.
            If Not oConnect Is Nothing Then
                CloseGardavexClient(oConnect)
                oConnect = Nothing
            End If

        End Try

        ' This line is reached only when nothing was thrown, so failures are reported by
        ' exception, never by returning False.
        Return True

    End Function


End Module

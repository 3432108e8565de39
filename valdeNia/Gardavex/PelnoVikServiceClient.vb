Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace Gardavex

    ''' <summary>
    ''' Client of IPelnoVikService. Endpoint, binding and address come from the client endpoint
    ''' "Gardavex.IPelnoVikService" in the configuration or from the arguments; every operation is
    ''' passed on to the channel.
    ''' </summary>
    Partial Public Class PelnoVikServiceClient
        Inherits ClientBase(Of IPelnoVikService)
        Implements IPelnoVikService

        ''' <summary>
        ''' Endpoint, binding and address are all read from the configuration. WCF throws here if
        ''' the configuration has no client endpoint for IPelnoVikService, or has more than one and
        ''' none is named.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Picks the client endpoint whose name matches endpointConfigurationName, for
        ''' configurations that hold several endpoints for this contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Uses the given binding and address as they are, without reading endpoint settings from
        ''' the configuration.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Each operation goes through MyBase.Channel, which opens the channel on first use. A
        ''' communication failure or service fault surfaces as an exception from the call, and a
        ''' client whose channel has faulted cannot be reused and must be replaced by a new
        ''' instance.
        ''' </summary>
        Public Sub ImportBalanceAccountForDebtCollection(ByVal babelBalanceAccounts() As BabelBalanceAccountSaveDto, ByVal journalId As Integer) Implements IPelnoVikService.ImportBalanceAccountForDebtCollection
            MyBase.Channel.ImportBalanceAccountForDebtCollection(babelBalanceAccounts, journalId)
        End Sub

        ''' <summary>
        ''' The Integer the service returns is passed back unchanged, and nothing here checks it
        ''' before a caller hands it on as a journalId.
        ''' </summary>
        Public Function CreateJournalForDebtCollection(ByVal reference As String) As Integer Implements IPelnoVikService.CreateJournalForDebtCollection
            Return MyBase.Channel.CreateJournalForDebtCollection(reference)
        End Function

        Public Sub PostBalanceAccountsJournalForDebtCollection(ByVal journalId As Integer) Implements IPelnoVikService.PostBalanceAccountsJournalForDebtCollection
            MyBase.Channel.PostBalanceAccountsJournalForDebtCollection(journalId)
        End Sub

        ''' <summary>
        ''' An unreachable service does not yield False here; the channel throws. A caller probing
        ''' availability has to catch the exception as well as test the result.
        ''' </summary>
        Public Function IsAlive() As Boolean Implements IPelnoVikService.IsAlive
            Return MyBase.Channel.IsAlive()
        End Function

        ''' <summary>
        ''' fromDate and toDate are sent as they stand, with no range check and no check that
        ''' fromDate comes before toDate.
        ''' </summary>
        Public Function GetOpenTransactionsForAutomaticMatch(ByVal creditorPartyId As Integer, ByVal fromDate As Date, ByVal toDate As Date) As BabelTransactionDto() Implements IPelnoVikService.GetOpenTransactionsForAutomaticMatch
            Return MyBase.Channel.GetOpenTransactionsForAutomaticMatch(creditorPartyId, fromDate, toDate)
        End Function

        Public Function GetTransactions(ByVal kid As String) As BabelTransactionDto() Implements IPelnoVikService.GetTransactions
            Return MyBase.Channel.GetTransactions(kid)
        End Function

        Public Sub SaveBalanceAccountsForFactoring(ByVal babelBalanceAccounts() As BabelBalanceAccountSaveDto, ByVal journalId As Integer) Implements IPelnoVikService.SaveBalanceAccountsForFactoring
            MyBase.Channel.SaveBalanceAccountsForFactoring(babelBalanceAccounts, journalId)
        End Sub

        Public Sub PostBalanceAccountsInJournal(ByVal journalId As Integer) Implements IPelnoVikService.PostBalanceAccountsInJournal
            MyBase.Channel.PostBalanceAccountsInJournal(journalId)
        End Sub

        Public Function GetTransactionsToRemit(ByVal creditorPartyId As Integer, ByVal isDebtCollection As Boolean) As BabelTransactionDto() Implements IPelnoVikService.GetTransactionsToRemit
            Return MyBase.Channel.GetTransactionsToRemit(creditorPartyId, isDebtCollection)
        End Function

        ''' <summary>
        ''' transactionIds and the isDebtCollection flag go to the service unchanged, and an empty
        ''' array is still sent as a call.
        ''' </summary>
        Public Sub SetTransactionStatusConfirmedReceivedByBank(ByVal transactionIds() As Integer, ByVal isDebtCollection As Boolean) Implements IPelnoVikService.SetTransactionStatusConfirmedReceivedByBank
            MyBase.Channel.SetTransactionStatusConfirmedReceivedByBank(transactionIds, isDebtCollection)
        End Sub

        ''' <summary>
        ''' Each BabelRemitInfoSaveDto carries its own TransactionId, so one call can report several
        ''' outcomes together.
        ''' </summary>
        Public Sub SetTransactionStatusSuccessfullyRemitted(ByVal babelRemitInfoSaveDtos() As BabelRemitInfoSaveDto, ByVal isDebtCollection As Boolean) Implements IPelnoVikService.SetTransactionStatusSuccessfullyRemitted
            MyBase.Channel.SetTransactionStatusSuccessfullyRemitted(babelRemitInfoSaveDtos, isDebtCollection)
        End Sub

        Public Sub SetTransactionStatusRemitationFailed(ByVal babelRemitInfoSaveDtos() As BabelRemitInfoSaveDto, ByVal isDebtCollection As Boolean) Implements IPelnoVikService.SetTransactionStatusRemitationFailed
            MyBase.Channel.SetTransactionStatusRemitationFailed(babelRemitInfoSaveDtos, isDebtCollection)
        End Sub

        Public Function GetCreditorBankAccountNumber(ByVal creditorPartyId As Integer) As String Implements IPelnoVikService.GetCreditorBankAccountNumber
            Return MyBase.Channel.GetCreditorBankAccountNumber(creditorPartyId)
        End Function

        Public Sub SetTransactionStatusSuccessfullyReadToPelnoVik(ByVal transactionIds() As Integer, ByVal isDebtCollection As Boolean) Implements IPelnoVikService.SetTransactionStatusSuccessfullyReadToPelnoVik
            MyBase.Channel.SetTransactionStatusSuccessfullyReadToPelnoVik(transactionIds, isDebtCollection)
        End Sub

        Public Function CreatePaymentJournal(ByVal reference As String) As Integer Implements IPelnoVikService.CreatePaymentJournal
            Return MyBase.Channel.CreatePaymentJournal(reference)
        End Function
    End Class

    ''' <summary>
    ''' A transaction the service hands out for remittance; the remit readers take one payment or
    ''' invoice from each.
    ''' </summary>
    <DataContract(Name:="BabelTransactionDto", [Namespace]:="http://schemas.datacontract.org/2004/07/Gardavex.ServiceContracts")>
    Partial Public Class BabelTransactionDto
        ''' <summary>
        ''' No DataMember sets a name or an order. Each element therefore takes the property's own
        ''' name, and DataContractSerializer writes the elements in alphabetical order, so renaming
        ''' a property changes what the service sees.
        ''' </summary>
        <DataMember()> Public Property Trans_OpId As Integer
        <DataMember()> Public Property GroupPaymentId As Integer
        ''' <summary>
        ''' RemitAmount is a Decimal, which the serializer carries as a decimal value without binary
        ''' floating-point rounding.
        ''' </summary>
        <DataMember()> Public Property RemitAmount As Decimal
        <DataMember()> Public Property RemitText As String
        <DataMember()> Public Property RemitBankAccountNumber As String
        <DataMember()> Public Property BBRET_NAME As String
        ''' <summary>
        ''' The wire names Adress and Adress2 are the property names exactly as written, so they
        ''' must stay as they are to match the service's contract.
        ''' </summary>
        <DataMember()> Public Property Adress As String
        <DataMember()> Public Property Adress2 As String
        <DataMember()> Public Property BBRET_ZIPCODE As String
        <DataMember()> Public Property ZipAddressPlace As String
    End Class

    ''' <summary>
    ''' The outcome of one remitted transaction reported back to the service: the amount, bank
    ''' reference and date when it succeeded, or an error message when it failed.
    ''' </summary>
    <DataContract(Name:="BabelRemitInfoSaveDto", [Namespace]:="http://schemas.datacontract.org/2004/07/Gardavex.ServiceContracts")>
    Partial Public Class BabelRemitInfoSaveDto
        <DataMember()> Public Property TransactionId As Integer
        ''' <summary>
        ''' Amount is a Decimal and RemittedDate is a non-nullable Date, so both are always sent.
        ''' When a failure report leaves them unset, they hold their type defaults.
        ''' </summary>
        <DataMember()> Public Property Amount As Decimal
        <DataMember()> Public Property BankReference As String
        <DataMember()> Public Property RemittedDate As Date
        ''' <summary>
        ''' ErrorMessage may be Nothing. DataContractSerializer then writes it as a nil element
        ''' rather than leaving it out.
        ''' </summary>
        <DataMember()> Public Property ErrorMessage As String
    End Class

End Namespace

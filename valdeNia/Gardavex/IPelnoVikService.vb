' Declares a WCF client contract whose operations create journals identified by an Integer, accept
' arrays of balance-account DTOs, remit-info DTOs or transaction ids, and return arrays of
' transaction DTOs. The contract sets no Namespace, so WCF falls back to its default contract
' namespace, and every Action and ReplyAction is built from it. No XmlSerializerFormat attribute
' is present, so messages go through the default DataContractSerializer. No operation sets
' IsOneWay, so each Sub still waits for the service's reply or fault before returning.
Namespace Gardavex

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="Gardavex.IPelnoVikService")>
    Public Interface IPelnoVikService

        ''' <summary>
        ''' Both the DTO array and the journal id travel in a single request message. Nothing comes
        ''' back except an empty reply or a fault.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/ImportBalanceAccountForDebtCollection", ReplyAction:="http://tempuri.org/IPelnoVikService/ImportBalanceAccountForDebtCollectionResponse")>
        Sub ImportBalanceAccountForDebtCollection(ByVal babelBalanceAccounts() As BabelBalanceAccountSaveDto, ByVal journalId As Integer)

        ''' <summary>
        ''' This operation and CreatePaymentJournal are the only ones that return an Integer. That
        ''' is the type the journalId parameters of the import, save and post operations take.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/CreateJournalForDebtCollection", ReplyAction:="http://tempuri.org/IPelnoVikService/CreateJournalForDebtCollectionResponse")>
        Function CreateJournalForDebtCollection(ByVal reference As String) As Integer

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/PostBalanceAccountsJournalForDebtCollection", ReplyAction:="http://tempuri.org/IPelnoVikService/PostBalanceAccountsJournalForDebtCollectionResponse")>
        Sub PostBalanceAccountsJournalForDebtCollection(ByVal journalId As Integer)

        ''' <summary>
        ''' A reachable service answers True or False. An unreachable or failing one makes the call
        ''' throw a communication exception instead of returning False.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/IsAlive", ReplyAction:="http://tempuri.org/IPelnoVikService/IsAliveResponse")>
        Function IsAlive() As Boolean

        ''' <summary>
        ''' The DataContractSerializer writes each DateTime with its Kind: UTC gets a Z, Local gets
        ''' an offset and Unspecified gets neither. The service may therefore read one instant
        ''' differently depending on how the caller built the value.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/GetOpenTransactionsForAutomaticMatch", ReplyAction:="http://tempuri.org/IPelnoVikService/GetOpenTransactionsForAutomaticMatchResponse")>
        Function GetOpenTransactionsForAutomaticMatch(ByVal creditorPartyId As Integer, ByVal fromDate As System.DateTime, ByVal toDate As System.DateTime) As BabelTransactionDto()

        ''' <summary>
        ''' Returns the same BabelTransactionDto array type as the two other transaction queries, so
        ''' one mapping routine can serve all three.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/GetTransactions", ReplyAction:="http://tempuri.org/IPelnoVikService/GetTransactionsResponse")>
        Function GetTransactions(ByVal kid As String) As BabelTransactionDto()

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/SaveBalanceAccountsForFactoring", ReplyAction:="http://tempuri.org/IPelnoVikService/SaveBalanceAccountsForFactoringResponse")>
        Sub SaveBalanceAccountsForFactoring(ByVal babelBalanceAccounts() As BabelBalanceAccountSaveDto, ByVal journalId As Integer)

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/PostBalanceAccountsInJournal", ReplyAction:="http://tempuri.org/IPelnoVikService/PostBalanceAccountsInJournalResponse")>
        Sub PostBalanceAccountsInJournal(ByVal journalId As Integer)

        ''' <summary>
        ''' Four status setters below take the same isDebtCollection flag as this query. Two of them
        ''' identify transactions by Integer ids and two by BabelRemitInfoSaveDto arrays.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/GetTransactionsToRemit", ReplyAction:="http://tempuri.org/IPelnoVikService/GetTransactionsToRemitResponse")>
        Function GetTransactionsToRemit(ByVal creditorPartyId As Integer, ByVal isDebtCollection As Boolean) As BabelTransactionDto()

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/SetTransactionStatusConfirmedReceivedByBank", ReplyAction:="http://tempuri.org/IPelnoVikService/SetTransactionStatusConfirmedReceivedByBankResponse")>
        Sub SetTransactionStatusConfirmedReceivedByBank(ByVal transactionIds() As Integer, ByVal isDebtCollection As Boolean)

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/SetTransactionStatusSuccessfullyRemitted", ReplyAction:="http://tempuri.org/IPelnoVikService/SetTransactionStatusSuccessfullyRemittedResponse")>
        Sub SetTransactionStatusSuccessfullyRemitted(ByVal babelRemitInfoSaveDtos() As BabelRemitInfoSaveDto, ByVal isDebtCollection As Boolean)

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/SetTransactionStatusRemitationFailed", ReplyAction:="http://tempuri.org/IPelnoVikService/SetTransactionStatusRemitationFailedResponse")>
        Sub SetTransactionStatusRemitationFailed(ByVal babelRemitInfoSaveDtos() As BabelRemitInfoSaveDto, ByVal isDebtCollection As Boolean)

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/GetCreditorBankAccountNumber", ReplyAction:="http://tempuri.org/IPelnoVikService/GetCreditorBankAccountNumberResponse")>
        Function GetCreditorBankAccountNumber(ByVal creditorPartyId As Integer) As String

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/SetTransactionStatusSuccessfullyReadToPelnoVik", ReplyAction:="http://tempuri.org/IPelnoVikService/SetTransactionStatusSuccessfullyReadToPelnoVikResponse")>
        Sub SetTransactionStatusSuccessfullyReadToPelnoVik(ByVal transactionIds() As Integer, ByVal isDebtCollection As Boolean)

        ''' <summary>
        ''' It has the same shape as CreateJournalForDebtCollection but its own Action, so the
        ''' service tells the two apart only by that header.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IPelnoVikService/CreatePaymentJournal", ReplyAction:="http://tempuri.org/IPelnoVikService/CreatePaymentJournalResponse")>
        Function CreatePaymentJournal(ByVal reference As String) As Integer
    End Interface
End Namespace

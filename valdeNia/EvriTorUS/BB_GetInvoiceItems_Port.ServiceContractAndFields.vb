' Declares the EvriTorUS copy of the bb_getinvoiceitems page contract and its field enum, matching
' the EvriTorBC_Ny file member for member. The CLR namespace keeps these types apart from that
' copy, so both can be compiled into one assembly despite equal type names and equal XML
' namespaces. Calls through a proxy for the interface are sent as SOAP messages whose Action joins
' the page namespace and the operation name. Both a blocking form and a Task form are declared for
' each operation.
Namespace EvriTorUS

    ''' <summary>
    ''' The serializer sends each member as its name, such as Customer_No or GlobalDimension1,
    ''' because no XmlEnum attribute overrides the text. Member names must therefore stay exactly as
    ''' the service spells its fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),
     System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems")>
    Public Enum BB_GetInvoiceItems_Fields

        Document_No

        Amount

        GrossAmount

        Original_Pmt_Disc_Possible

        Pmt_Discount_Date

        Currency_Code

        Due_Date

        Customer_No

        Open

        Name

        Address

        PostCode

        City

        MatchID

        ExternalDocumentNo

        GlobalDimension1

        YourReference
    End Enum

    ''' <summary>
    ''' ConfigurationName must match the contract attribute of the endpoint in the app
    ''' configuration. The EvriTorBC_Ny port uses the same XML namespace and differs only in this
    ''' name, so each installation needs its own endpoint entry.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ServiceModel.ServiceContractAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", ConfigurationName:="EvriTorUS.BB_GetInvoiceItems_Port")>
    Public Interface BB_GetInvoiceItems_Port

        ''' <summary>
        ''' Faults are read with the XmlSerializer because SupportFaults is set. The "*" ReplyAction
        ''' accepts a response carrying any action header.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems:ReadByRecId", ReplyAction:="*"),
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>
        Function ReadByRecId(ByVal request As ReadByRecId) As ReadByRecId_Result

        ''' <summary>
        ''' Both this method and ReadByRecId carry one Action, which WCF folds into a single
        ''' operation. Awaiting the Task yields the same ReadByRecId_Result or the same exception as
        ''' the blocking call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems:ReadByRecId", ReplyAction:="*")>
        Function ReadByRecIdAsync(ByVal request As ReadByRecId) As System.Threading.Tasks.Task(Of ReadByRecId_Result)

        <System.ServiceModel.OperationContractAttribute(Action:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems:ReadMultiple", ReplyAction:="*"),
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>
        Function ReadMultiple(ByVal request As ReadMultiple) As ReadMultiple_Result

        <System.ServiceModel.OperationContractAttribute(Action:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems:ReadMultiple", ReplyAction:="*")>
        Function ReadMultipleAsync(ByVal request As ReadMultiple) As System.Threading.Tasks.Task(Of ReadMultiple_Result)

        ''' <summary>
        ''' The IsUpdated pair follows the same sync and async pattern, and so do the ReadMultiple
        ''' and GetRecIdFromKey pairs around it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems:IsUpdated", ReplyAction:="*"),
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>
        Function IsUpdated(ByVal request As IsUpdated) As IsUpdated_Result

        <System.ServiceModel.OperationContractAttribute(Action:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems:IsUpdated", ReplyAction:="*")>
        Function IsUpdatedAsync(ByVal request As IsUpdated) As System.Threading.Tasks.Task(Of IsUpdated_Result)

        <System.ServiceModel.OperationContractAttribute(Action:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems:GetRecIdFromKey", ReplyAction:="*"),
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>
        Function GetRecIdFromKey(ByVal request As GetRecIdFromKey) As GetRecIdFromKey_Result

        <System.ServiceModel.OperationContractAttribute(Action:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems:GetRecIdFromKey", ReplyAction:="*")>
        Function GetRecIdFromKeyAsync(ByVal request As GetRecIdFromKey) As System.Threading.Tasks.Task(Of GetRecIdFromKey_Result)
    End Interface
End Namespace

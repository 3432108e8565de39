' Declares the client-side SOAP contract for a remote export service as a WCF service interface,
' so that a channel built on it can call each remote operation as an ordinary Visual Basic
' function. The operations come in pairs that share a name stem, one ending in Schema and one in
' Data. Each takes a single request object and returns a single response object whose type names
' carry the same stem. Every Action is the contract's XML namespace followed by the method name,
' and every ReplyAction is the wildcard. The interface holds no state and forces no call order, so
' any sequencing between a Schema call and its Data call is up to the caller.
Namespace XLedger_Export
    
    ''' <summary>
    ''' The ServiceContract attribute makes the interface a WCF contract. Namespace sets the default
    ''' XML namespace for the contract. ConfigurationName is the string that an endpoint's contract
    ''' setting in the application configuration must match. Because that name is given explicitly,
    ''' renaming the interface leaves configuration lookup working, while editing ConfigurationName
    ''' breaks it. GeneratedCode only marks the type as produced by the System.ServiceModel tooling
    ''' and changes nothing at run time. The interface has no body of its own; ChannelFactory(Of
    ''' ExportSoap) or a ClientBase-derived proxy can supply an implementation at run time.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://ws.xledger.net/", ConfigurationName:="XLedger_Export.ExportSoap")>  _
    Public Interface ExportSoap
        
        ''' <summary>
        ''' The client writes Action into the SOAP action header, and the server uses that header to
        ''' pick the operation, so it must match the server's value character for character. Because
        ''' Action is set explicitly, renaming the Visual Basic method does not change what goes
        ''' over the wire. ReplyAction "*" makes the client accept the reply whatever action it
        ''' carries. IsOneWay is not set, so the call is request-reply and waits for the response or
        ''' the binding's send timeout.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetCustomerSchema", ReplyAction:="*")>  _
        Function GetCustomerSchema(ByVal request As XLedger_Export.GetCustomerSchemaRequest) As XLedger_Export.GetCustomerSchemaResponse
        
        ''' <summary>
        ''' No FaultContract is declared here or on any other operation, so a SOAP fault returned by
        ''' the server reaches the caller as an untyped FaultException rather than one carrying a
        ''' typed detail object.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetCustomerData", ReplyAction:="*")>  _
        Function GetCustomerData(ByVal request As XLedger_Export.GetCustomerDataRequest) As XLedger_Export.GetCustomerDataResponse
        
        ''' <summary>
        ''' Customers2 is a pair in its own right, with Actions and request types distinct from the
        ''' Customer pair above. The stems differ only by the trailing digit, so an Action string
        ''' copied from one pair to the other would send the request to the wrong server operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetCustomers2Schema", ReplyAction:="*")>  _
        Function GetCustomers2Schema(ByVal request As XLedger_Export.GetCustomers2SchemaRequest) As XLedger_Export.GetCustomers2SchemaResponse
        
        ''' <summary>
        ''' The request type here is GetCustomers2DataRequest, not GetCustomerDataRequest. The
        ''' compiler rejects a request object from the Customer pair, which keeps the two pairs from
        ''' being mixed up in calling code.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetCustomers2Data", ReplyAction:="*")>  _
        Function GetCustomers2Data(ByVal request As XLedger_Export.GetCustomers2DataRequest) As XLedger_Export.GetCustomers2DataResponse
        
        ''' <summary>
        ''' CustomerBalance shares the Customer prefix but is a separate contract operation. Its
        ''' request and response types are unrelated to those of GetCustomerSchema as far as this
        ''' interface is concerned.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetCustomerBalanceSchema", ReplyAction:="*")>  _
        Function GetCustomerBalanceSchema(ByVal request As XLedger_Export.GetCustomerBalanceSchemaRequest) As XLedger_Export.GetCustomerBalanceSchemaResponse
        
        ''' <summary>
        ''' No Task-returning or Begin/End variant is declared for this or any operation. The call
        ''' blocks its thread for the whole round trip, and code on a UI thread has to move it off
        ''' that thread itself.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetCustomerBalanceData", ReplyAction:="*")>  _
        Function GetCustomerBalanceData(ByVal request As XLedger_Export.GetCustomerBalanceDataRequest) As XLedger_Export.GetCustomerBalanceDataResponse
        
        ''' <summary>
        ''' CustomerTransactions completes the group of customer-based pairs. Like the others, its
        ''' Schema and Data halves are independent calls with no shared session state declared on
        ''' the contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetCustomerTransactionsSchema", ReplyAction:="*")>  _
        Function GetCustomerTransactionsSchema(ByVal request As XLedger_Export.GetCustomerTransactionsSchemaRequest) As XLedger_Export.GetCustomerTransactionsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetCustomerTransactionsData", ReplyAction:="*")>  _
        Function GetCustomerTransactionsData(ByVal request As XLedger_Export.GetCustomerTransactionsDataRequest) As XLedger_Export.GetCustomerTransactionsDataResponse
        
        ''' <summary>
        ''' Three debt-related stems follow. DebtCollectionItems and DebtPaymentItems use the plural
        ''' Items, while DebtCollectionItemDetails uses the singular Item. Action strings and type
        ''' names must keep each form exactly as written.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetDebtCollectionItemsSchema", ReplyAction:="*")>  _
        Function GetDebtCollectionItemsSchema(ByVal request As XLedger_Export.GetDebtCollectionItemsSchemaRequest) As XLedger_Export.GetDebtCollectionItemsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetDebtCollectionItemsData", ReplyAction:="*")>  _
        Function GetDebtCollectionItemsData(ByVal request As XLedger_Export.GetDebtCollectionItemsDataRequest) As XLedger_Export.GetDebtCollectionItemsDataResponse
        
        ''' <summary>
        ''' DebtPaymentItems differs from DebtCollectionItems only in its middle word. A request
        ''' built for one pair is a different type and cannot be passed here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetDebtPaymentItemsSchema", ReplyAction:="*")>  _
        Function GetDebtPaymentItemsSchema(ByVal request As XLedger_Export.GetDebtPaymentItemsSchemaRequest) As XLedger_Export.GetDebtPaymentItemsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetDebtPaymentItemsData", ReplyAction:="*")>  _
        Function GetDebtPaymentItemsData(ByVal request As XLedger_Export.GetDebtPaymentItemsDataRequest) As XLedger_Export.GetDebtPaymentItemsDataResponse
        
        ''' <summary>
        ''' The singular ItemDetails stem appears in the Action, the method name and both message
        ''' type names. Changing the spelling in only one of those places breaks either compilation
        ''' or server dispatch.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetDebtCollectionItemDetailsSchema", ReplyAction:="*")>  _
        Function GetDebtCollectionItemDetailsSchema(ByVal request As XLedger_Export.GetDebtCollectionItemDetailsSchemaRequest) As XLedger_Export.GetDebtCollectionItemDetailsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetDebtCollectionItemDetailsData", ReplyAction:="*")>  _
        Function GetDebtCollectionItemDetailsData(ByVal request As XLedger_Export.GetDebtCollectionItemDetailsDataRequest) As XLedger_Export.GetDebtCollectionItemDetailsDataResponse
        
        ''' <summary>
        ''' Employee is the base stem for several pairs: EmployeeBalance, EmployeePosition and,
        ''' further down, EmployeeDetails. Each has its own Action, so picking the wrong one returns
        ''' a differently shaped response type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetEmployeeSchema", ReplyAction:="*")>  _
        Function GetEmployeeSchema(ByVal request As XLedger_Export.GetEmployeeSchemaRequest) As XLedger_Export.GetEmployeeSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetEmployeeData", ReplyAction:="*")>  _
        Function GetEmployeeData(ByVal request As XLedger_Export.GetEmployeeDataRequest) As XLedger_Export.GetEmployeeDataResponse
        
        ''' <summary>
        ''' EmployeeBalance follows the same Schema-then-Data pattern as CustomerBalance. The two
        ''' are still separate operations with no shared message types in this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetEmployeeBalanceSchema", ReplyAction:="*")>  _
        Function GetEmployeeBalanceSchema(ByVal request As XLedger_Export.GetEmployeeBalanceSchemaRequest) As XLedger_Export.GetEmployeeBalanceSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetEmployeeBalanceData", ReplyAction:="*")>  _
        Function GetEmployeeBalanceData(ByVal request As XLedger_Export.GetEmployeeBalanceDataRequest) As XLedger_Export.GetEmployeeBalanceDataResponse
        
        ''' <summary>
        ''' EmployeePosition is a plain request-reply pair like the rest. Its Data call does not
        ''' depend on anything the contract keeps from the Schema call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetEmployeePositionSchema", ReplyAction:="*")>  _
        Function GetEmployeePositionSchema(ByVal request As XLedger_Export.GetEmployeePositionSchemaRequest) As XLedger_Export.GetEmployeePositionSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetEmployeePositionData", ReplyAction:="*")>  _
        Function GetEmployeePositionData(ByVal request As XLedger_Export.GetEmployeePositionDataRequest) As XLedger_Export.GetEmployeePositionDataResponse
        
        ''' <summary>
        ''' The ExchangeRate pair is declared like every other pair: one request object in, one
        ''' response object out, and the Action built from the namespace plus the method name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetExchangeRateSchema", ReplyAction:="*")>  _
        Function GetExchangeRateSchema(ByVal request As XLedger_Export.GetExchangeRateSchemaRequest) As XLedger_Export.GetExchangeRateSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetExchangeRateData", ReplyAction:="*")>  _
        Function GetExchangeRateData(ByVal request As XLedger_Export.GetExchangeRateDataRequest) As XLedger_Export.GetExchangeRateDataResponse
        
        ''' <summary>
        ''' FileImports is one of the plural stems. The plural form is part of the Action the server
        ''' matches on.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetFileImportsSchema", ReplyAction:="*")>  _
        Function GetFileImportsSchema(ByVal request As XLedger_Export.GetFileImportsSchemaRequest) As XLedger_Export.GetFileImportsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetFileImportsData", ReplyAction:="*")>  _
        Function GetFileImportsData(ByVal request As XLedger_Export.GetFileImportsDataRequest) As XLedger_Export.GetFileImportsDataResponse
        
        ''' <summary>
        ''' GeneralLedger starts three pairs whose Actions share that prefix. GeneralLedgerBalance
        ''' and GeneralLedgerProfitAndLoss follow, so a truncated Action string would not name the
        ''' intended operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetGeneralLedgerSchema", ReplyAction:="*")>  _
        Function GetGeneralLedgerSchema(ByVal request As XLedger_Export.GetGeneralLedgerSchemaRequest) As XLedger_Export.GetGeneralLedgerSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetGeneralLedgerData", ReplyAction:="*")>  _
        Function GetGeneralLedgerData(ByVal request As XLedger_Export.GetGeneralLedgerDataRequest) As XLedger_Export.GetGeneralLedgerDataResponse
        
        ''' <summary>
        ''' GeneralLedgerBalance is distinct from both SimpleAccountBalance and the customer and
        ''' employee balance pairs, even though all of them end in Balance.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetGeneralLedgerBalanceSchema", ReplyAction:="*")>  _
        Function GetGeneralLedgerBalanceSchema(ByVal request As XLedger_Export.GetGeneralLedgerBalanceSchemaRequest) As XLedger_Export.GetGeneralLedgerBalanceSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetGeneralLedgerBalanceData", ReplyAction:="*")>  _
        Function GetGeneralLedgerBalanceData(ByVal request As XLedger_Export.GetGeneralLedgerBalanceDataRequest) As XLedger_Export.GetGeneralLedgerBalanceDataResponse
        
        ''' <summary>
        ''' ProfitAndLoss is written as one CamelCase word in the Action and in the type names. The
        ''' Action must keep exactly this casing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetGeneralLedgerProfitAndLossSchema", ReplyAction:="*")>  _
        Function GetGeneralLedgerProfitAndLossSchema(ByVal request As XLedger_Export.GetGeneralLedgerProfitAndLossSchemaRequest) As XLedger_Export.GetGeneralLedgerProfitAndLossSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetGeneralLedgerProfitAndLossData", ReplyAction:="*")>  _
        Function GetGeneralLedgerProfitAndLossData(ByVal request As XLedger_Export.GetGeneralLedgerProfitAndLossDataRequest) As XLedger_Export.GetGeneralLedgerProfitAndLossDataResponse
        
        ''' <summary>
        ''' JournalHeaders is a plural stem and stands alone here, with no related Details pair in
        ''' this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetJournalHeadersSchema", ReplyAction:="*")>  _
        Function GetJournalHeadersSchema(ByVal request As XLedger_Export.GetJournalHeadersSchemaRequest) As XLedger_Export.GetJournalHeadersSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetJournalHeadersData", ReplyAction:="*")>  _
        Function GetJournalHeadersData(ByVal request As XLedger_Export.GetJournalHeadersDataRequest) As XLedger_Export.GetJournalHeadersDataResponse
        
        ''' <summary>
        ''' LinkValues has a longer sibling, LinkValuesByProjectAccess, whose Action begins with the
        ''' same text. Each operation must still be called with its own request type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetLinkValuesSchema", ReplyAction:="*")>  _
        Function GetLinkValuesSchema(ByVal request As XLedger_Export.GetLinkValuesSchemaRequest) As XLedger_Export.GetLinkValuesSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetLinkValuesData", ReplyAction:="*")>  _
        Function GetLinkValuesData(ByVal request As XLedger_Export.GetLinkValuesDataRequest) As XLedger_Export.GetLinkValuesDataResponse
        
        ''' <summary>
        ''' The ByProjectAccess variant has its own Action and message types. Switching a caller
        ''' from LinkValues to this pair means changing both the request type it builds and the
        ''' response type it reads.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetLinkValuesByProjectAccessSchema", ReplyAction:="*")>  _
        Function GetLinkValuesByProjectAccessSchema(ByVal request As XLedger_Export.GetLinkValuesByProjectAccessSchemaRequest) As XLedger_Export.GetLinkValuesByProjectAccessSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetLinkValuesByProjectAccessData", ReplyAction:="*")>  _
        Function GetLinkValuesByProjectAccessData(ByVal request As XLedger_Export.GetLinkValuesByProjectAccessDataRequest) As XLedger_Export.GetLinkValuesByProjectAccessDataResponse
        
        ''' <summary>
        ''' Objects is the shortest stem in a family of four: Objects, ObjectValues,
        ''' ObjectValuesCustomers and ObjectValuesSuppliers. Each is a separate contract operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetObjectsSchema", ReplyAction:="*")>  _
        Function GetObjectsSchema(ByVal request As XLedger_Export.GetObjectsSchemaRequest) As XLedger_Export.GetObjectsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetObjectsData", ReplyAction:="*")>  _
        Function GetObjectsData(ByVal request As XLedger_Export.GetObjectsDataRequest) As XLedger_Export.GetObjectsDataResponse
        
        ''' <summary>
        ''' ObjectValues is a prefix of the next two stems. Only the exact Action string below
        ''' decides which server operation runs.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetObjectValuesSchema", ReplyAction:="*")>  _
        Function GetObjectValuesSchema(ByVal request As XLedger_Export.GetObjectValuesSchemaRequest) As XLedger_Export.GetObjectValuesSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetObjectValuesData", ReplyAction:="*")>  _
        Function GetObjectValuesData(ByVal request As XLedger_Export.GetObjectValuesDataRequest) As XLedger_Export.GetObjectValuesDataResponse
        
        ''' <summary>
        ''' ObjectValuesCustomers is unrelated in this contract to the Customer pairs above. It
        ''' shares no request or response types with them.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetObjectValuesCustomersSchema", ReplyAction:="*")>  _
        Function GetObjectValuesCustomersSchema(ByVal request As XLedger_Export.GetObjectValuesCustomersSchemaRequest) As XLedger_Export.GetObjectValuesCustomersSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetObjectValuesCustomersData", ReplyAction:="*")>  _
        Function GetObjectValuesCustomersData(ByVal request As XLedger_Export.GetObjectValuesCustomersDataRequest) As XLedger_Export.GetObjectValuesCustomersDataResponse
        
        ''' <summary>
        ''' ObjectValuesSuppliers mirrors ObjectValuesCustomers in shape but is called with its own
        ''' request type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetObjectValuesSuppliersSchema", ReplyAction:="*")>  _
        Function GetObjectValuesSuppliersSchema(ByVal request As XLedger_Export.GetObjectValuesSuppliersSchemaRequest) As XLedger_Export.GetObjectValuesSuppliersSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetObjectValuesSuppliersData", ReplyAction:="*")>  _
        Function GetObjectValuesSuppliersData(ByVal request As XLedger_Export.GetObjectValuesSuppliersDataRequest) As XLedger_Export.GetObjectValuesSuppliersDataResponse
        
        ''' <summary>
        ''' OpenItemsAR has an aging counterpart, OpenItemsARAging, declared further down. The two
        ''' Actions differ only by the Aging suffix, and each returns its own response type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetOpenItemsARSchema", ReplyAction:="*")>  _
        Function GetOpenItemsARSchema(ByVal request As XLedger_Export.GetOpenItemsARSchemaRequest) As XLedger_Export.GetOpenItemsARSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetOpenItemsARData", ReplyAction:="*")>  _
        Function GetOpenItemsARData(ByVal request As XLedger_Export.GetOpenItemsARDataRequest) As XLedger_Export.GetOpenItemsARDataResponse
        
        ''' <summary>
        ''' OpenItemsDG is used exactly as named. Its Action and message types follow the same
        ''' pattern as the other open-items pairs.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetOpenItemsDGSchema", ReplyAction:="*")>  _
        Function GetOpenItemsDGSchema(ByVal request As XLedger_Export.GetOpenItemsDGSchemaRequest) As XLedger_Export.GetOpenItemsDGSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetOpenItemsDGData", ReplyAction:="*")>  _
        Function GetOpenItemsDGData(ByVal request As XLedger_Export.GetOpenItemsDGDataRequest) As XLedger_Export.GetOpenItemsDGDataResponse
        
        ''' <summary>
        ''' Three order-detail stems exist: OrderDetails here, SalesOrderDetails and SoDetails. They
        ''' are separate operations with separate message types, so one cannot stand in for another.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetOrderDetailsSchema", ReplyAction:="*")>  _
        Function GetOrderDetailsSchema(ByVal request As XLedger_Export.GetOrderDetailsSchemaRequest) As XLedger_Export.GetOrderDetailsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetOrderDetailsData", ReplyAction:="*")>  _
        Function GetOrderDetailsData(ByVal request As XLedger_Export.GetOrderDetailsDataRequest) As XLedger_Export.GetOrderDetailsDataResponse
        
        ''' <summary>
        ''' PayrollRatesSimple puts the word Simple at the end of the stem. SimpleAccountBalance
        ''' puts it at the start, and the Action must keep each position as written.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetPayrollRatesSimpleSchema", ReplyAction:="*")>  _
        Function GetPayrollRatesSimpleSchema(ByVal request As XLedger_Export.GetPayrollRatesSimpleSchemaRequest) As XLedger_Export.GetPayrollRatesSimpleSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetPayrollRatesSimpleData", ReplyAction:="*")>  _
        Function GetPayrollRatesSimpleData(ByVal request As XLedger_Export.GetPayrollRatesSimpleDataRequest) As XLedger_Export.GetPayrollRatesSimpleDataResponse
        
        ''' <summary>
        ''' PayrollSummary is one of several Summary stems, along with ProjectSummary,
        ''' TimesheetSummary, TaskSummary and ApprovalTasksSummary. Each has an independent Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetPayrollSummarySchema", ReplyAction:="*")>  _
        Function GetPayrollSummarySchema(ByVal request As XLedger_Export.GetPayrollSummarySchemaRequest) As XLedger_Export.GetPayrollSummarySchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetPayrollSummaryData", ReplyAction:="*")>  _
        Function GetPayrollSummaryData(ByVal request As XLedger_Export.GetPayrollSummaryDataRequest) As XLedger_Export.GetPayrollSummaryDataResponse
        
        ''' <summary>
        ''' PriceList is singular in the Action and the type names, unlike the plural stems around
        ''' it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetPriceListSchema", ReplyAction:="*")>  _
        Function GetPriceListSchema(ByVal request As XLedger_Export.GetPriceListSchemaRequest) As XLedger_Export.GetPriceListSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetPriceListData", ReplyAction:="*")>  _
        Function GetPriceListData(ByVal request As XLedger_Export.GetPriceListDataRequest) As XLedger_Export.GetPriceListDataResponse
        
        ''' <summary>
        ''' Product is a singular stem. Its Data response type is specific to this pair.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetProductSchema", ReplyAction:="*")>  _
        Function GetProductSchema(ByVal request As XLedger_Export.GetProductSchemaRequest) As XLedger_Export.GetProductSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetProductData", ReplyAction:="*")>  _
        Function GetProductData(ByVal request As XLedger_Export.GetProductDataRequest) As XLedger_Export.GetProductDataResponse
        
        ''' <summary>
        ''' Project and ProjectSummary are separate pairs. LinkValuesByProjectAccess is unrelated to
        ''' either in this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetProjectSchema", ReplyAction:="*")>  _
        Function GetProjectSchema(ByVal request As XLedger_Export.GetProjectSchemaRequest) As XLedger_Export.GetProjectSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetProjectData", ReplyAction:="*")>  _
        Function GetProjectData(ByVal request As XLedger_Export.GetProjectDataRequest) As XLedger_Export.GetProjectDataResponse
        
        ''' <summary>
        ''' ProjectSummary is declared in the same request-reply form as the others, with no
        ''' ordering tie to the Project pair.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetProjectSummarySchema", ReplyAction:="*")>  _
        Function GetProjectSummarySchema(ByVal request As XLedger_Export.GetProjectSummarySchemaRequest) As XLedger_Export.GetProjectSummarySchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetProjectSummaryData", ReplyAction:="*")>  _
        Function GetProjectSummaryData(ByVal request As XLedger_Export.GetProjectSummaryDataRequest) As XLedger_Export.GetProjectSummaryDataResponse
        
        ''' <summary>
        ''' SalesOrders and SalesOrdersSimple share a prefix. The Simple variant is a distinct
        ''' operation with its own request and response types, not an option on this one.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSalesOrdersSchema", ReplyAction:="*")>  _
        Function GetSalesOrdersSchema(ByVal request As XLedger_Export.GetSalesOrdersSchemaRequest) As XLedger_Export.GetSalesOrdersSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSalesOrdersData", ReplyAction:="*")>  _
        Function GetSalesOrdersData(ByVal request As XLedger_Export.GetSalesOrdersDataRequest) As XLedger_Export.GetSalesOrdersDataResponse
        
        ''' <summary>
        ''' A caller that wants the Simple form has to build GetSalesOrdersSimpleSchemaRequest or
        ''' GetSalesOrdersSimpleDataRequest. Nothing in this contract switches the form of a
        ''' SalesOrders call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSalesOrdersSimpleSchema", ReplyAction:="*")>  _
        Function GetSalesOrdersSimpleSchema(ByVal request As XLedger_Export.GetSalesOrdersSimpleSchemaRequest) As XLedger_Export.GetSalesOrdersSimpleSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSalesOrdersSimpleData", ReplyAction:="*")>  _
        Function GetSalesOrdersSimpleData(ByVal request As XLedger_Export.GetSalesOrdersSimpleDataRequest) As XLedger_Export.GetSalesOrdersSimpleDataResponse
        
        ''' <summary>
        ''' SalesOrderDetails uses the singular Order, while SalesOrders uses the plural. The Action
        ''' strings keep that difference.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSalesOrderDetailsSchema", ReplyAction:="*")>  _
        Function GetSalesOrderDetailsSchema(ByVal request As XLedger_Export.GetSalesOrderDetailsSchemaRequest) As XLedger_Export.GetSalesOrderDetailsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSalesOrderDetailsData", ReplyAction:="*")>  _
        Function GetSalesOrderDetailsData(ByVal request As XLedger_Export.GetSalesOrderDetailsDataRequest) As XLedger_Export.GetSalesOrderDetailsDataResponse
        
        ''' <summary>
        ''' SimpleAccountBalance is an independent pair, not a variant of GeneralLedgerBalance.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSimpleAccountBalanceSchema", ReplyAction:="*")>  _
        Function GetSimpleAccountBalanceSchema(ByVal request As XLedger_Export.GetSimpleAccountBalanceSchemaRequest) As XLedger_Export.GetSimpleAccountBalanceSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSimpleAccountBalanceData", ReplyAction:="*")>  _
        Function GetSimpleAccountBalanceData(ByVal request As XLedger_Export.GetSimpleAccountBalanceDataRequest) As XLedger_Export.GetSimpleAccountBalanceDataResponse
        
        ''' <summary>
        ''' SoDetails is used exactly as named. It is separate from SalesOrderDetails and
        ''' OrderDetails in this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSoDetailsSchema", ReplyAction:="*")>  _
        Function GetSoDetailsSchema(ByVal request As XLedger_Export.GetSoDetailsSchemaRequest) As XLedger_Export.GetSoDetailsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSoDetailsData", ReplyAction:="*")>  _
        Function GetSoDetailsData(ByVal request As XLedger_Export.GetSoDetailsDataRequest) As XLedger_Export.GetSoDetailsDataResponse
        
        ''' <summary>
        ''' Suppliers is plural here, while the next stem, SupplierTransactions, uses the singular.
        ''' Each Action must match its own form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSuppliersSchema", ReplyAction:="*")>  _
        Function GetSuppliersSchema(ByVal request As XLedger_Export.GetSuppliersSchemaRequest) As XLedger_Export.GetSuppliersSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSuppliersData", ReplyAction:="*")>  _
        Function GetSuppliersData(ByVal request As XLedger_Export.GetSuppliersDataRequest) As XLedger_Export.GetSuppliersDataResponse
        
        ''' <summary>
        ''' SupplierTransactions mirrors CustomerTransactions in shape but shares no message types
        ''' with it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSupplierTransactionsSchema", ReplyAction:="*")>  _
        Function GetSupplierTransactionsSchema(ByVal request As XLedger_Export.GetSupplierTransactionsSchemaRequest) As XLedger_Export.GetSupplierTransactionsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSupplierTransactionsData", ReplyAction:="*")>  _
        Function GetSupplierTransactionsData(ByVal request As XLedger_Export.GetSupplierTransactionsDataRequest) As XLedger_Export.GetSupplierTransactionsDataResponse
        
        ''' <summary>
        ''' The stem TaxAssesment appears identically in the Action, the method name and the type
        ''' names. Changing its spelling in only one place makes either the code fail to compile or
        ''' the server fail to recognise the Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetTaxAssesmentSchema", ReplyAction:="*")>  _
        Function GetTaxAssesmentSchema(ByVal request As XLedger_Export.GetTaxAssesmentSchemaRequest) As XLedger_Export.GetTaxAssesmentSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetTaxAssesmentData", ReplyAction:="*")>  _
        Function GetTaxAssesmentData(ByVal request As XLedger_Export.GetTaxAssesmentDataRequest) As XLedger_Export.GetTaxAssesmentDataResponse
        
        ''' <summary>
        ''' TimesheetEntries and TimesheetSummary are two independent pairs that share only a
        ''' prefix.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetTimesheetEntriesSchema", ReplyAction:="*")>  _
        Function GetTimesheetEntriesSchema(ByVal request As XLedger_Export.GetTimesheetEntriesSchemaRequest) As XLedger_Export.GetTimesheetEntriesSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetTimesheetEntriesData", ReplyAction:="*")>  _
        Function GetTimesheetEntriesData(ByVal request As XLedger_Export.GetTimesheetEntriesDataRequest) As XLedger_Export.GetTimesheetEntriesDataResponse
        
        ''' <summary>
        ''' TimesheetSummary follows the Schema and Data split like the others. Neither call keeps
        ''' state in the contract for the other to use.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetTimesheetSummarySchema", ReplyAction:="*")>  _
        Function GetTimesheetSummarySchema(ByVal request As XLedger_Export.GetTimesheetSummarySchemaRequest) As XLedger_Export.GetTimesheetSummarySchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetTimesheetSummaryData", ReplyAction:="*")>  _
        Function GetTimesheetSummaryData(ByVal request As XLedger_Export.GetTimesheetSummaryDataRequest) As XLedger_Export.GetTimesheetSummaryDataResponse
        
        ''' <summary>
        ''' WorkOrders is a plural stem with no Details pair in this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetWorkOrdersSchema", ReplyAction:="*")>  _
        Function GetWorkOrdersSchema(ByVal request As XLedger_Export.GetWorkOrdersSchemaRequest) As XLedger_Export.GetWorkOrdersSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetWorkOrdersData", ReplyAction:="*")>  _
        Function GetWorkOrdersData(ByVal request As XLedger_Export.GetWorkOrdersDataRequest) As XLedger_Export.GetWorkOrdersDataResponse
        
        ''' <summary>
        ''' XCube is used exactly as named. Its Action is the namespace plus GetXCubeSchema or
        ''' GetXCubeData, like every other operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetXCubeSchema", ReplyAction:="*")>  _
        Function GetXCubeSchema(ByVal request As XLedger_Export.GetXCubeSchemaRequest) As XLedger_Export.GetXCubeSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetXCubeData", ReplyAction:="*")>  _
        Function GetXCubeData(ByVal request As XLedger_Export.GetXCubeDataRequest) As XLedger_Export.GetXCubeDataResponse
        
        ''' <summary>
        ''' TaskSummary and ApprovalTasksSummary differ in both prefix and the plural Tasks, so
        ''' their Actions are not interchangeable.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetTaskSummarySchema", ReplyAction:="*")>  _
        Function GetTaskSummarySchema(ByVal request As XLedger_Export.GetTaskSummarySchemaRequest) As XLedger_Export.GetTaskSummarySchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetTaskSummaryData", ReplyAction:="*")>  _
        Function GetTaskSummaryData(ByVal request As XLedger_Export.GetTaskSummaryDataRequest) As XLedger_Export.GetTaskSummaryDataResponse
        
        ''' <summary>
        ''' ApprovalTasksSummary keeps the plural Tasks in every name that refers to it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetApprovalTasksSummarySchema", ReplyAction:="*")>  _
        Function GetApprovalTasksSummarySchema(ByVal request As XLedger_Export.GetApprovalTasksSummarySchemaRequest) As XLedger_Export.GetApprovalTasksSummarySchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetApprovalTasksSummaryData", ReplyAction:="*")>  _
        Function GetApprovalTasksSummaryData(ByVal request As XLedger_Export.GetApprovalTasksSummaryDataRequest) As XLedger_Export.GetApprovalTasksSummaryDataResponse
        
        ''' <summary>
        ''' BankDisposal is a single pair declared in the same request-reply form as the rest.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetBankDisposalSchema", ReplyAction:="*")>  _
        Function GetBankDisposalSchema(ByVal request As XLedger_Export.GetBankDisposalSchemaRequest) As XLedger_Export.GetBankDisposalSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetBankDisposalData", ReplyAction:="*")>  _
        Function GetBankDisposalData(ByVal request As XLedger_Export.GetBankDisposalDataRequest) As XLedger_Export.GetBankDisposalDataResponse
        
        ''' <summary>
        ''' FinancialRatio uses the singular Ratio in the Action and the type names.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetFinancialRatioSchema", ReplyAction:="*")>  _
        Function GetFinancialRatioSchema(ByVal request As XLedger_Export.GetFinancialRatioSchemaRequest) As XLedger_Export.GetFinancialRatioSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetFinancialRatioData", ReplyAction:="*")>  _
        Function GetFinancialRatioData(ByVal request As XLedger_Export.GetFinancialRatioDataRequest) As XLedger_Export.GetFinancialRatioDataResponse
        
        ''' <summary>
        ''' The two aging pairs, APAging and ARAging, sit next to each other and differ by one
        ''' letter. A typo in an Action would silently target the neighbouring operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetOpenItemsAPAgingSchema", ReplyAction:="*")>  _
        Function GetOpenItemsAPAgingSchema(ByVal request As XLedger_Export.GetOpenItemsAPAgingSchemaRequest) As XLedger_Export.GetOpenItemsAPAgingSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetOpenItemsAPAgingData", ReplyAction:="*")>  _
        Function GetOpenItemsAPAgingData(ByVal request As XLedger_Export.GetOpenItemsAPAgingDataRequest) As XLedger_Export.GetOpenItemsAPAgingDataResponse
        
        ''' <summary>
        ''' OpenItemsARAging is separate from OpenItemsAR above. Its responses use the ARAging
        ''' response types.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetOpenItemsARAgingSchema", ReplyAction:="*")>  _
        Function GetOpenItemsARAgingSchema(ByVal request As XLedger_Export.GetOpenItemsARAgingSchemaRequest) As XLedger_Export.GetOpenItemsARAgingSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetOpenItemsARAgingData", ReplyAction:="*")>  _
        Function GetOpenItemsARAgingData(ByVal request As XLedger_Export.GetOpenItemsARAgingDataRequest) As XLedger_Export.GetOpenItemsARAgingDataResponse
        
        ''' <summary>
        ''' Entities is a plural stem. Like every stem, it fixes the request and response type names
        ''' the call uses.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetEntitiesSchema", ReplyAction:="*")>  _
        Function GetEntitiesSchema(ByVal request As XLedger_Export.GetEntitiesSchemaRequest) As XLedger_Export.GetEntitiesSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetEntitiesData", ReplyAction:="*")>  _
        Function GetEntitiesData(ByVal request As XLedger_Export.GetEntitiesDataRequest) As XLedger_Export.GetEntitiesDataResponse
        
        ''' <summary>
        ''' EmployeeDetails joins the Employee family above as another separate pair. Its Actions
        ''' are not derived from the GetEmployee Actions.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetEmployeeDetailsSchema", ReplyAction:="*")>  _
        Function GetEmployeeDetailsSchema(ByVal request As XLedger_Export.GetEmployeeDetailsSchemaRequest) As XLedger_Export.GetEmployeeDetailsSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetEmployeeDetailsData", ReplyAction:="*")>  _
        Function GetEmployeeDetailsData(ByVal request As XLedger_Export.GetEmployeeDetailsDataRequest) As XLedger_Export.GetEmployeeDetailsDataResponse
        
        ''' <summary>
        ''' Users and NewUsers are two distinct pairs. NewUsers is not a filter on Users in this
        ''' contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetUsersSchema", ReplyAction:="*")>  _
        Function GetUsersSchema(ByVal request As XLedger_Export.GetUsersSchemaRequest) As XLedger_Export.GetUsersSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetUsersData", ReplyAction:="*")>  _
        Function GetUsersData(ByVal request As XLedger_Export.GetUsersDataRequest) As XLedger_Export.GetUsersDataResponse
        
        ''' <summary>
        ''' SalesTax is an independent pair. Its Actions follow the namespace-plus-method-name
        ''' pattern.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSalesTaxSchema", ReplyAction:="*")>  _
        Function GetSalesTaxSchema(ByVal request As XLedger_Export.GetSalesTaxSchemaRequest) As XLedger_Export.GetSalesTaxSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetSalesTaxData", ReplyAction:="*")>  _
        Function GetSalesTaxData(ByVal request As XLedger_Export.GetSalesTaxDataRequest) As XLedger_Export.GetSalesTaxDataResponse
        
        ''' <summary>
        ''' NewUsers has its own request types, so code written against the Users pair has to change
        ''' type names to call it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetNewUsersSchema", ReplyAction:="*")>  _
        Function GetNewUsersSchema(ByVal request As XLedger_Export.GetNewUsersSchemaRequest) As XLedger_Export.GetNewUsersSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetNewUsersData", ReplyAction:="*")>  _
        Function GetNewUsersData(ByVal request As XLedger_Export.GetNewUsersDataRequest) As XLedger_Export.GetNewUsersDataResponse
        
        ''' <summary>
        ''' PaymentApprovers is a plural stem declared like the rest.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetPaymentApproversSchema", ReplyAction:="*")>  _
        Function GetPaymentApproversSchema(ByVal request As XLedger_Export.GetPaymentApproversSchemaRequest) As XLedger_Export.GetPaymentApproversSchemaResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetPaymentApproversData", ReplyAction:="*")>  _
        Function GetPaymentApproversData(ByVal request As XLedger_Export.GetPaymentApproversDataRequest) As XLedger_Export.GetPaymentApproversDataResponse
        
        ''' <summary>
        ''' BudgetDetails is the last pair. WCF dispatches by Action rather than by declaration
        ''' order, so a new operation can be added anywhere in the interface.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetBudgetDetailsSchema", ReplyAction:="*")>  _
        Function GetBudgetDetailsSchema(ByVal request As XLedger_Export.GetBudgetDetailsSchemaRequest) As XLedger_Export.GetBudgetDetailsSchemaResponse
        
        ''' <summary>
        ''' A new operation has to follow the same shape as this one: an OperationContract whose
        ''' Action matches the server's exactly, one request parameter and one response type. The
        ''' endpoint's binding decides the transport and the timeouts for all of them.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/GetBudgetDetailsData", ReplyAction:="*")>  _
        Function GetBudgetDetailsData(ByVal request As XLedger_Export.GetBudgetDetailsDataRequest) As XLedger_Export.GetBudgetDetailsDataResponse
        
    End Interface
    
End Namespace

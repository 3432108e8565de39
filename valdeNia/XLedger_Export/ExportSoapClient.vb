Namespace XLedger_Export
    
    ''' <summary>
    ''' Client for the ExportSoap contract. Each operation has two overloads. One takes and returns
    ''' the message types and is hidden from IntelliSense. The other takes plain arguments and
    ''' returns only the result string. The plain overloads call the hidden ones, so both use one
    ''' channel path. No member checks arguments, catches exceptions or retries. Service faults,
    ''' timeouts and transport errors reach the caller unchanged.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _ 
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ExportSoapClient
        Inherits System.ServiceModel.ClientBase(Of XLedger_Export.ExportSoap)
        Implements XLedger_Export.ExportSoap
        
        ''' <summary>
        ''' Takes the endpoint for the ExportSoap contract from the application configuration file.
        ''' Construction throws InvalidOperationException if the file has no endpoint for the
        ''' contract, or has more than one and none is named.
        ''' </summary>
        Public Sub New()
            ' Only the base constructor runs here. It builds the channel factory from the
            ' configured endpoint but opens nothing, so creating a client neither contacts the
            ' service nor proves that the address can be reached. The first operation call on the
            ' instance is the first point where the network is used.
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks a configured endpoint by its name attribute. Use this overload when the
        ''' configuration file declares more than one endpoint for the contract. A name that matches
        ''' no endpoint throws at construction, not at the first call.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            ' The name is compared with the name attribute of the configured endpoint elements.
            ' The base class builds the channel factory from the matching entry but does not open
            ' it. A wrong address or binding setting inside that entry therefore shows up only as
            ' a failure of the first operation call.
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the binding and behaviours of the named configured endpoint but sends to
        ''' remoteAddress instead of the configured address. The string is parsed into an
        ''' EndpointAddress, so it must be an absolute URI; a malformed one throws at construction.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            ' Only the address is replaced. Binding settings such as the security mode and the
            ' transport still come from the named endpoint, so the scheme of remoteAddress has to
            ' suit that configured binding or calls through this client fail.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string form, but an EndpointAddress can also carry an identity and address
        ''' headers for the target.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Both arguments go straight to the base constructor and this class adds nothing to
            ' them. Afterwards Endpoint.Address holds the given address, and calling code can read
            ' it back to log or check where the client points.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file: binding and address come wholly from code. The binding's
        ''' limits, such as the maximum received message size and the timeouts, are whatever the
        ''' passed object holds. Nothing in this class raises them, so size them for the largest
        ''' expected reply before passing the binding in.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' This overload does not look up a named endpoint in the configuration file, so
            ' behaviours declared for a configured endpoint are not applied. Any needed behaviour
            ' has to be added through Endpoint.Behaviors before the first call, while the client
            ' is still unopened.
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Hidden from IntelliSense by EditorBrowsable Advanced. This member implements
        ''' ExportSoap.GetCustomerSchema and hands the caller's request to the channel unchanged. A
        ''' request whose body fields were never set is sent with them unset; nothing here fills in
        ''' defaults. The other hidden overloads in this class follow the same rule.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerSchema(ByVal request As XLedger_Export.GetCustomerSchemaRequest) As XLedger_Export.GetCustomerSchemaResponse Implements XLedger_Export.ExportSoap.GetCustomerSchema
            ' MyBase.Channel is created on first access and shared by every later call on this
            ' instance. ClientBase opens the client on that first call if Open was not called.
            ' After that the binding, endpoint address, timeouts and ClientCredentials can no
            ' longer be changed, so set them between construction and the first call. The call
            ' blocks until the reply arrives. If the send timeout expires first it throws
            ' TimeoutException.
            Return MyBase.Channel.GetCustomerSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema calls take only the three credential values; no entity code, filter or option is
        ''' sent. Every Schema overload below has this shape. A caller that needs a schema and its
        ''' data makes two round trips on the same channel.
        ''' </summary>
        Public Function GetCustomerSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            ' A new request and body are created on every call, so no field value from an earlier
            ' call on this client can carry over into the next message.
            Dim inValue As XLedger_Export.GetCustomerSchemaRequest = New XLedger_Export.GetCustomerSchemaRequest()
            ' Every assignment below writes through Body, so this step must come before them.
            inValue.Body = New XLedger_Export.GetCustomerSchemaRequestBody()
            ' User name, key and application go into the message body on every call. They are not
            ' passed through ClientCredentials, so setting ClientCredentials on this client does
            ' not supply them, and each call has to pass them again.
            inValue.Body.sUserName = sUserName
            ' The key is written into the SOAP body in whatever form the caller passes it. Whether
            ' it is protected in transit depends only on the binding's security settings, not on
            ' anything in this method.
            inValue.Body.sKey = sKey
            ' sApplication is sent unchanged, including Nothing or an empty string. The service,
            ' not this client, decides whether such a value is accepted.
            inValue.Body.sApplication = sApplication
            ' The cast calls the interface member, which the Implements clause binds to the
            ' request-taking overload above. A call made here and a direct call with a hand-built
            ' request therefore go through the same code to the channel. Every plain overload in
            ' this class dispatches the same way.
            Dim retVal As XLedger_Export.GetCustomerSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetCustomerSchema(inValue)
            ' The result string is returned exactly as the reply carries it. If the result element
            ' is absent or nil it arrives as Nothing; if it is present but empty it arrives as an
            ' empty string. Callers must test for both before parsing. This holds for every plain
            ' overload in the class.
            Return retVal.Body.GetCustomerSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetCustomerData. A hand-built request needs a
        ''' GetCustomerDataRequestBody with the credentials, iEntityCode, sFreeText, sFilter and
        ''' eOption, which is what the plain overload below fills in. Fields the caller never sets
        ''' keep whatever value the body type starts with.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerData(ByVal request As XLedger_Export.GetCustomerDataRequest) As XLedger_Export.GetCustomerDataResponse Implements XLedger_Export.ExportSoap.GetCustomerData
            ' A SOAP fault from the service arrives here as a FaultException. A transport failure
            ' arrives as a CommunicationException. FaultException derives from
            ' CommunicationException, so a handler for the latter placed first also catches
            ' service faults.
            Return MyBase.Channel.GetCustomerData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape, which most data methods below repeat: credentials,
        ''' iEntityCode, sFreeText, sFilter and eOption. All are passed through unchanged, and their
        ''' accepted values are decided by the service. iEntityCode is an Integer, so it is always
        ''' sent. The strings go as given, including Nothing or empty.
        ''' </summary>
        Public Function GetCustomerData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetCustomerDataRequest = New XLedger_Export.GetCustomerDataRequest()
            inValue.Body = New XLedger_Export.GetCustomerDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            ' iEntityCode is copied as given. Zero or a negative number is sent too, because no
            ' range check is made on this side.
            inValue.Body.iEntityCode = iEntityCode
            ' sFreeText and sFilter are separate body fields sent side by side. This method does
            ' not merge, trim or escape either one, so characters that mean something to the
            ' service's filter syntax reach it untouched.
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            ' eOption is the last field set, but the order of assignments has no effect on the
            ' message. The serializer writes the body fields in the order the body type declares
            ' them.
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetCustomerDataResponse = CType(Me,XLedger_Export.ExportSoap).GetCustomerData(inValue)
            Return retVal.Body.GetCustomerDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetCustomers2Schema and passes the hand-built request to the
        ''' channel as it is. The plain overload that follows fills only the three credential fields
        ''' of its body and then reads GetCustomers2SchemaResult from the reply.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomers2Schema(ByVal request As XLedger_Export.GetCustomers2SchemaRequest) As XLedger_Export.GetCustomers2SchemaResponse Implements XLedger_Export.ExportSoap.GetCustomers2Schema
            Return MyBase.Channel.GetCustomers2Schema(request)
        End Function
        
        ''' <summary>
        ''' Schema companion of GetCustomers2Data. It calls a different operation from
        ''' GetCustomerSchema, so the two schema strings come from separate round trips and nothing
        ''' here relates one to the other.
        ''' </summary>
        Public Function GetCustomers2Schema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetCustomers2SchemaRequest = New XLedger_Export.GetCustomers2SchemaRequest()
            inValue.Body = New XLedger_Export.GetCustomers2SchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            ' If the service returns a fault, the exception leaves the method at this line before
            ' retVal is assigned. The Return below therefore never runs for a failed call, and no
            ' partial value is handed back.
            Dim retVal As XLedger_Export.GetCustomers2SchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetCustomers2Schema(inValue)
            Return retVal.Body.GetCustomers2SchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetCustomers2Data. Requests built by hand should fill the same
        ''' seven body fields as the plain overload below, from sUserName through eOption. The
        ''' result string sits in Body.GetCustomers2DataResult of the response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomers2Data(ByVal request As XLedger_Export.GetCustomers2DataRequest) As XLedger_Export.GetCustomers2DataResponse Implements XLedger_Export.ExportSoap.GetCustomers2Data
            Return MyBase.Channel.GetCustomers2Data(request)
        End Function
        
        ''' <summary>
        ''' Same arguments as GetCustomerData, sent to a separate operation with its own result. The
        ''' two results are independent strings.
        ''' </summary>
        Public Function GetCustomers2Data(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            ' Although the argument list matches GetCustomerData, the request and body types here
            ' are distinct classes. A GetCustomerDataRequest cannot be passed to this operation,
            ' and the compiler rejects the attempt.
            Dim inValue As XLedger_Export.GetCustomers2DataRequest = New XLedger_Export.GetCustomers2DataRequest()
            inValue.Body = New XLedger_Export.GetCustomers2DataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetCustomers2DataResponse = CType(Me,XLedger_Export.ExportSoap).GetCustomers2Data(inValue)
            Return retVal.Body.GetCustomers2DataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetCustomerBalanceSchema. It returns the whole response object,
        ''' while the plain overload below keeps only Body.GetCustomerBalanceSchemaResult from it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerBalanceSchema(ByVal request As XLedger_Export.GetCustomerBalanceSchemaRequest) As XLedger_Export.GetCustomerBalanceSchemaResponse Implements XLedger_Export.ExportSoap.GetCustomerBalanceSchema
            Return MyBase.Channel.GetCustomerBalanceSchema(request)
        End Function
        
        ''' <summary>
        ''' Fetches the schema that belongs with GetCustomerBalanceData. The three strings are
        ''' assigned to a new body, and nothing else on the request is assigned.
        ''' </summary>
        Public Function GetCustomerBalanceSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetCustomerBalanceSchemaRequest = New XLedger_Export.GetCustomerBalanceSchemaRequest()
            inValue.Body = New XLedger_Export.GetCustomerBalanceSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetCustomerBalanceSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetCustomerBalanceSchema(inValue)
            Return retVal.Body.GetCustomerBalanceSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetCustomerBalanceData. The request sent is exactly the one given.
        ''' On the plain path that request is a body holding the credentials, iEntityCode,
        ''' sFreeText, sFilter and eOption.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerBalanceData(ByVal request As XLedger_Export.GetCustomerBalanceDataRequest) As XLedger_Export.GetCustomerBalanceDataResponse Implements XLedger_Export.ExportSoap.GetCustomerBalanceData
            Return MyBase.Channel.GetCustomerBalanceData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape: entity code, free text, filter and option.
        ''' </summary>
        Public Function GetCustomerBalanceData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            ' No balance date or period argument exists on this method. The body gets the same
            ' seven fields as GetCustomerData, so any cut-off has to be expressed through sFilter
            ' or sFreeText.
            Dim inValue As XLedger_Export.GetCustomerBalanceDataRequest = New XLedger_Export.GetCustomerBalanceDataRequest()
            inValue.Body = New XLedger_Export.GetCustomerBalanceDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            ' retVal holds the full typed response, but only its Body result string leaves this
            ' method. Callers that need to see the whole response object use the hidden overload
            ' above instead.
            Dim retVal As XLedger_Export.GetCustomerBalanceDataResponse = CType(Me,XLedger_Export.ExportSoap).GetCustomerBalanceData(inValue)
            Return retVal.Body.GetCustomerBalanceDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetCustomerTransactionsSchema. A hand-built request reaches the
        ''' channel with whatever Body it holds, because no member of it is read or replaced here.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerTransactionsSchema(ByVal request As XLedger_Export.GetCustomerTransactionsSchemaRequest) As XLedger_Export.GetCustomerTransactionsSchemaResponse Implements XLedger_Export.ExportSoap.GetCustomerTransactionsSchema
            Return MyBase.Channel.GetCustomerTransactionsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema call for customer transactions. It takes the same three credential strings as
        ''' GetCustomerTransactionsData. Passing different credentials to the two calls is not
        ''' detected anywhere in this class.
        ''' </summary>
        Public Function GetCustomerTransactionsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetCustomerTransactionsSchemaRequest = New XLedger_Export.GetCustomerTransactionsSchemaRequest()
            inValue.Body = New XLedger_Export.GetCustomerTransactionsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetCustomerTransactionsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetCustomerTransactionsSchema(inValue)
            Return retVal.Body.GetCustomerTransactionsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetCustomerTransactionsData. The plain overload below builds the
        ''' body from seven arguments. Code that needs the whole response rather than the result
        ''' string calls this member instead.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerTransactionsData(ByVal request As XLedger_Export.GetCustomerTransactionsDataRequest) As XLedger_Export.GetCustomerTransactionsDataResponse Implements XLedger_Export.ExportSoap.GetCustomerTransactionsData
            Return MyBase.Channel.GetCustomerTransactionsData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. No date range is taken here; any narrowing by date has to go
        ''' through sFilter or sFreeText if the service supports it there.
        ''' </summary>
        Public Function GetCustomerTransactionsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetCustomerTransactionsDataRequest = New XLedger_Export.GetCustomerTransactionsDataRequest()
            inValue.Body = New XLedger_Export.GetCustomerTransactionsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            ' iEntityCode and the strings after it are copied without change. Given the same
            ' arguments, GetSupplierTransactionsData sends a body with identical field values to a
            ' different operation.
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetCustomerTransactionsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetCustomerTransactionsData(inValue)
            Return retVal.Body.GetCustomerTransactionsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetDebtCollectionItemsSchema. The request is passed through
        ''' unchanged. The plain overload that follows sets only sUserName, sKey and sApplication on
        ''' its body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetDebtCollectionItemsSchema(ByVal request As XLedger_Export.GetDebtCollectionItemsSchemaRequest) As XLedger_Export.GetDebtCollectionItemsSchemaResponse Implements XLedger_Export.ExportSoap.GetDebtCollectionItemsSchema
            Return MyBase.Channel.GetDebtCollectionItemsSchema(request)
        End Function
        
        ''' <summary>
        ''' Returns the schema for GetDebtCollectionItemsData. This call has no file-content flag,
        ''' so the schema request is the same whatever value the later data call gives
        ''' bIncludeFileContent.
        ''' </summary>
        Public Function GetDebtCollectionItemsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetDebtCollectionItemsSchemaRequest = New XLedger_Export.GetDebtCollectionItemsSchemaRequest()
            inValue.Body = New XLedger_Export.GetDebtCollectionItemsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetDebtCollectionItemsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetDebtCollectionItemsSchema(inValue)
            Return retVal.Body.GetDebtCollectionItemsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetDebtCollectionItemsData. A hand-built request has to set
        ''' bIncludeFileContent on the body itself. The plain overload always writes that flag from
        ''' its argument, together with the other seven values.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetDebtCollectionItemsData(ByVal request As XLedger_Export.GetDebtCollectionItemsDataRequest) As XLedger_Export.GetDebtCollectionItemsDataResponse Implements XLedger_Export.ExportSoap.GetDebtCollectionItemsData
            ' The thread waits here until the whole reply has arrived. A reply that carries file
            ' content takes longer to arrive, so the binding's send timeout may need to be larger
            ' for this operation than for the smaller data calls.
            Return MyBase.Channel.GetDebtCollectionItemsData(request)
        End Function
        
        ''' <summary>
        ''' bIncludeFileContent is sent as given, and False is sent too, not omitted. A reply larger
        ''' than the binding's maximum received message size fails with a CommunicationException
        ''' after the service has done the work. Keep that limit in mind when asking for file
        ''' content.
        ''' </summary>
        Public Function GetDebtCollectionItemsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal bIncludeFileContent As Boolean, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetDebtCollectionItemsDataRequest = New XLedger_Export.GetDebtCollectionItemsDataRequest()
            inValue.Body = New XLedger_Export.GetDebtCollectionItemsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' This flag, in fifth position, is the only argument that separates this call from the
            ' usual data layout. GetJournalHeadersData and GetDebtCollectionItemDetailsData have
            ' their own flags at the same position.
            inValue.Body.bIncludeFileContent = bIncludeFileContent
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetDebtCollectionItemsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetDebtCollectionItemsData(inValue)
            Return retVal.Body.GetDebtCollectionItemsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetDebtPaymentItemsSchema. It hands the caller's request to the
        ''' channel and returns the full response untouched.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetDebtPaymentItemsSchema(ByVal request As XLedger_Export.GetDebtPaymentItemsSchemaRequest) As XLedger_Export.GetDebtPaymentItemsSchemaResponse Implements XLedger_Export.ExportSoap.GetDebtPaymentItemsSchema
            Return MyBase.Channel.GetDebtPaymentItemsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetDebtPaymentItemsData. Like every schema call here, it builds a fresh
        ''' three-field body each time, so two calls with the same credentials send two identical
        ''' requests.
        ''' </summary>
        Public Function GetDebtPaymentItemsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetDebtPaymentItemsSchemaRequest = New XLedger_Export.GetDebtPaymentItemsSchemaRequest()
            inValue.Body = New XLedger_Export.GetDebtPaymentItemsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetDebtPaymentItemsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetDebtPaymentItemsSchema(inValue)
            Return retVal.Body.GetDebtPaymentItemsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetDebtPaymentItemsData. The plain path sets no file-content flag
        ''' on this body, unlike the two debt collection data operations.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetDebtPaymentItemsData(ByVal request As XLedger_Export.GetDebtPaymentItemsDataRequest) As XLedger_Export.GetDebtPaymentItemsDataResponse Implements XLedger_Export.ExportSoap.GetDebtPaymentItemsData
            Return MyBase.Channel.GetDebtPaymentItemsData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. Unlike the debt collection calls it takes no
        ''' bIncludeFileContent.
        ''' </summary>
        Public Function GetDebtPaymentItemsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            ' The method holds no reference to inValue or retVal after it returns. Each call's
            ' request and response live only for the length of that call.
            Dim inValue As XLedger_Export.GetDebtPaymentItemsDataRequest = New XLedger_Export.GetDebtPaymentItemsDataRequest()
            inValue.Body = New XLedger_Export.GetDebtPaymentItemsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetDebtPaymentItemsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetDebtPaymentItemsData(inValue)
            Return retVal.Body.GetDebtPaymentItemsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetDebtCollectionItemDetailsSchema. The response comes back whole,
        ''' and the plain overload that follows reads Body.GetDebtCollectionItemDetailsSchemaResult
        ''' from it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetDebtCollectionItemDetailsSchema(ByVal request As XLedger_Export.GetDebtCollectionItemDetailsSchemaRequest) As XLedger_Export.GetDebtCollectionItemDetailsSchemaResponse Implements XLedger_Export.ExportSoap.GetDebtCollectionItemDetailsSchema
            Return MyBase.Channel.GetDebtCollectionItemDetailsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for the item details operation. Its request type is separate from that of
        ''' GetDebtCollectionItemsSchema, so the two schemas always take two separate calls.
        ''' </summary>
        Public Function GetDebtCollectionItemDetailsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetDebtCollectionItemDetailsSchemaRequest = New XLedger_Export.GetDebtCollectionItemDetailsSchemaRequest()
            inValue.Body = New XLedger_Export.GetDebtCollectionItemDetailsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetDebtCollectionItemDetailsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetDebtCollectionItemDetailsSchema(inValue)
            Return retVal.Body.GetDebtCollectionItemDetailsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetDebtCollectionItemDetailsData. A hand-built request carries
        ''' eight body values, bIncludeFileContent among them, matching what the plain overload
        ''' below writes.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetDebtCollectionItemDetailsData(ByVal request As XLedger_Export.GetDebtCollectionItemDetailsDataRequest) As XLedger_Export.GetDebtCollectionItemDetailsDataResponse Implements XLedger_Export.ExportSoap.GetDebtCollectionItemDetailsData
            Return MyBase.Channel.GetDebtCollectionItemDetailsData(request)
        End Function
        
        ''' <summary>
        ''' Has the same argument shape as GetDebtCollectionItemsData, including
        ''' bIncludeFileContent. The same limit on received message size applies to the reply, and
        ''' it is set on the binding, not here.
        ''' </summary>
        Public Function GetDebtCollectionItemDetailsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal bIncludeFileContent As Boolean, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            ' The argument list matches GetDebtCollectionItemsData in type and order. A call can
            ' therefore move between the two methods by changing only the method name, while the
            ' request and response types stay distinct.
            Dim inValue As XLedger_Export.GetDebtCollectionItemDetailsDataRequest = New XLedger_Export.GetDebtCollectionItemDetailsDataRequest()
            inValue.Body = New XLedger_Export.GetDebtCollectionItemDetailsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.bIncludeFileContent = bIncludeFileContent
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetDebtCollectionItemDetailsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetDebtCollectionItemDetailsData(inValue)
            Return retVal.Body.GetDebtCollectionItemDetailsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetEmployeeSchema. The request passes through without any of its
        ''' fields being read or changed.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEmployeeSchema(ByVal request As XLedger_Export.GetEmployeeSchemaRequest) As XLedger_Export.GetEmployeeSchemaResponse Implements XLedger_Export.ExportSoap.GetEmployeeSchema
            Return MyBase.Channel.GetEmployeeSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema call paired with GetEmployeeData. It sends no dates, so the range later given to
        ''' the data call has no bearing on this request.
        ''' </summary>
        Public Function GetEmployeeSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetEmployeeSchemaRequest = New XLedger_Export.GetEmployeeSchemaRequest()
            inValue.Body = New XLedger_Export.GetEmployeeSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetEmployeeSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetEmployeeSchema(inValue)
            Return retVal.Body.GetEmployeeSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetEmployeeData. A hand-built body also needs dDateFrom and
        ''' dDateTo. As Date fields they have no Nothing state, so a field the caller never sets
        ''' still holds a value.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEmployeeData(ByVal request As XLedger_Export.GetEmployeeDataRequest) As XLedger_Export.GetEmployeeDataResponse Implements XLedger_Export.ExportSoap.GetEmployeeData
            Return MyBase.Channel.GetEmployeeData(request)
        End Function
        
        ''' <summary>
        ''' dDateFrom and dDateTo are Date values, which cannot be Nothing. An unset Date is
        ''' Date.MinValue and is sent as that value, not omitted. The Kind of each value decides
        ''' whether a time-zone offset is written into the message. A Local value and an Unspecified
        ''' value with the same clock time can therefore reach the service as different instants.
        ''' </summary>
        Public Function GetEmployeeData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetEmployeeDataRequest = New XLedger_Export.GetEmployeeDataRequest()
            inValue.Body = New XLedger_Export.GetEmployeeDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' When the two bounds of one call have different Kinds, one message mixes two
            ' encodings. Giving both bounds the same Kind, for example by calling
            ' DateTime.SpecifyKind on each, keeps them comparable once they reach the service.
            inValue.Body.dDateFrom = dDateFrom
            inValue.Body.dDateTo = dDateTo
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetEmployeeDataResponse = CType(Me,XLedger_Export.ExportSoap).GetEmployeeData(inValue)
            Return retVal.Body.GetEmployeeDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetEmployeeBalanceSchema and forwards the request unchanged,
        ''' without checking its body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEmployeeBalanceSchema(ByVal request As XLedger_Export.GetEmployeeBalanceSchemaRequest) As XLedger_Export.GetEmployeeBalanceSchemaResponse Implements XLedger_Export.ExportSoap.GetEmployeeBalanceSchema
            Return MyBase.Channel.GetEmployeeBalanceSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetEmployeeBalanceData. The fiscal year and period arguments exist only on
        ''' the data call, and none of them is part of this request.
        ''' </summary>
        Public Function GetEmployeeBalanceSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetEmployeeBalanceSchemaRequest = New XLedger_Export.GetEmployeeBalanceSchemaRequest()
            inValue.Body = New XLedger_Export.GetEmployeeBalanceSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetEmployeeBalanceSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetEmployeeBalanceSchema(inValue)
            Return retVal.Body.GetEmployeeBalanceSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetEmployeeBalanceData. A hand-built request should set
        ''' iFiscalYear, iPeriodFrom and iPeriodTo on the body next to the usual data fields, as the
        ''' plain overload does.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEmployeeBalanceData(ByVal request As XLedger_Export.GetEmployeeBalanceDataRequest) As XLedger_Export.GetEmployeeBalanceDataResponse Implements XLedger_Export.ExportSoap.GetEmployeeBalanceData
            Return MyBase.Channel.GetEmployeeBalanceData(request)
        End Function
        
        ''' <summary>
        ''' Selects by iFiscalYear and a period range given as two plain Integers. None of the three
        ''' is checked here. Values out of the range the service accepts, or a start period after
        ''' the end period, reach the service as given.
        ''' </summary>
        Public Function GetEmployeeBalanceData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal iFiscalYear As Integer, ByVal iPeriodFrom As Integer, ByVal iPeriodTo As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetEmployeeBalanceDataRequest = New XLedger_Export.GetEmployeeBalanceDataRequest()
            inValue.Body = New XLedger_Export.GetEmployeeBalanceDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' iFiscalYear, iPeriodFrom and iPeriodTo are three plain Integers in a row. For
            ' example, iPeriodFrom = 3 with iPeriodTo = 1 reaches the service exactly as 3 and 1.
            ' Swapping any two of the three at a positional call site still compiles.
            inValue.Body.iFiscalYear = iFiscalYear
            inValue.Body.iPeriodFrom = iPeriodFrom
            inValue.Body.iPeriodTo = iPeriodTo
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetEmployeeBalanceDataResponse = CType(Me,XLedger_Export.ExportSoap).GetEmployeeBalanceData(inValue)
            Return retVal.Body.GetEmployeeBalanceDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetEmployeePositionSchema. Only the channel call happens here, and
        ''' no field is read or set.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEmployeePositionSchema(ByVal request As XLedger_Export.GetEmployeePositionSchemaRequest) As XLedger_Export.GetEmployeePositionSchemaResponse Implements XLedger_Export.ExportSoap.GetEmployeePositionSchema
            Return MyBase.Channel.GetEmployeePositionSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetEmployeePositionData. It is built like the other schema calls, with one
        ''' new three-field body per call and no date values.
        ''' </summary>
        Public Function GetEmployeePositionSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetEmployeePositionSchemaRequest = New XLedger_Export.GetEmployeePositionSchemaRequest()
            inValue.Body = New XLedger_Export.GetEmployeePositionSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetEmployeePositionSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetEmployeePositionSchema(inValue)
            Return retVal.Body.GetEmployeePositionSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetEmployeePositionData. A hand-built body needs both date bounds
        ''' and the usual data fields, matching the nine values the plain overload sets.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEmployeePositionData(ByVal request As XLedger_Export.GetEmployeePositionDataRequest) As XLedger_Export.GetEmployeePositionDataResponse Implements XLedger_Export.ExportSoap.GetEmployeePositionData
            Return MyBase.Channel.GetEmployeePositionData(request)
        End Function
        
        ''' <summary>
        ''' Uses the same date range rules as GetEmployeeData: both bounds are always sent, an unset
        ''' Date goes as Date.MinValue, and the Kind of each value decides whether an offset is
        ''' written. No check here that the range runs forward.
        ''' </summary>
        Public Function GetEmployeePositionData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetEmployeePositionDataRequest = New XLedger_Export.GetEmployeePositionDataRequest()
            inValue.Body = New XLedger_Export.GetEmployeePositionDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' dDateFrom and dDateTo are copied one to one. No time part is removed, so a bound
            ' that carries a time of day is sent with that time.
            inValue.Body.dDateFrom = dDateFrom
            inValue.Body.dDateTo = dDateTo
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetEmployeePositionDataResponse = CType(Me,XLedger_Export.ExportSoap).GetEmployeePositionData(inValue)
            Return retVal.Body.GetEmployeePositionDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetExchangeRateSchema and returns the response object unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetExchangeRateSchema(ByVal request As XLedger_Export.GetExchangeRateSchemaRequest) As XLedger_Export.GetExchangeRateSchemaResponse Implements XLedger_Export.ExportSoap.GetExchangeRateSchema
            Return MyBase.Channel.GetExchangeRateSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetExchangeRateData. sExchangeTypeID belongs to the data call only, and no
        ''' field for it is set on this request.
        ''' </summary>
        Public Function GetExchangeRateSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetExchangeRateSchemaRequest = New XLedger_Export.GetExchangeRateSchemaRequest()
            inValue.Body = New XLedger_Export.GetExchangeRateSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetExchangeRateSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetExchangeRateSchema(inValue)
            Return retVal.Body.GetExchangeRateSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetExchangeRateData. Along with the usual data fields, a
        ''' hand-built body needs sExchangeTypeID, which the plain overload copies from its fifth
        ''' argument.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetExchangeRateData(ByVal request As XLedger_Export.GetExchangeRateDataRequest) As XLedger_Export.GetExchangeRateDataResponse Implements XLedger_Export.ExportSoap.GetExchangeRateData
            Return MyBase.Channel.GetExchangeRateData(request)
        End Function
        
        ''' <summary>
        ''' sExchangeTypeID comes between the entity code and free text and is sent as given.
        ''' Otherwise the arguments follow the usual data pattern.
        ''' </summary>
        Public Function GetExchangeRateData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sExchangeTypeID As String, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetExchangeRateDataRequest = New XLedger_Export.GetExchangeRateDataRequest()
            inValue.Body = New XLedger_Export.GetExchangeRateDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' sExchangeTypeID is a String placed right before sFreeText. Swapping the two at a
            ' positional call site still compiles and sends each value in the other's field.
            inValue.Body.sExchangeTypeID = sExchangeTypeID
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetExchangeRateDataResponse = CType(Me,XLedger_Export.ExportSoap).GetExchangeRateData(inValue)
            Return retVal.Body.GetExchangeRateDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetFileImportsSchema with a direct channel call and no change to
        ''' the request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetFileImportsSchema(ByVal request As XLedger_Export.GetFileImportsSchemaRequest) As XLedger_Export.GetFileImportsSchemaResponse Implements XLedger_Export.ExportSoap.GetFileImportsSchema
            Return MyBase.Channel.GetFileImportsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetFileImportsData. The request carries no entity code, so it does not change
        ''' with the iEntityCode that is later passed to the data call.
        ''' </summary>
        Public Function GetFileImportsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetFileImportsSchemaRequest = New XLedger_Export.GetFileImportsSchemaRequest()
            inValue.Body = New XLedger_Export.GetFileImportsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetFileImportsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetFileImportsSchema(inValue)
            Return retVal.Body.GetFileImportsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetFileImportsData. The seven-field body built by the plain
        ''' overload below is the shape a hand-built request should follow.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetFileImportsData(ByVal request As XLedger_Export.GetFileImportsDataRequest) As XLedger_Export.GetFileImportsDataResponse Implements XLedger_Export.ExportSoap.GetFileImportsData
            Return MyBase.Channel.GetFileImportsData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape: entity code, free text, filter and option.
        ''' </summary>
        Public Function GetFileImportsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetFileImportsDataRequest = New XLedger_Export.GetFileImportsDataRequest()
            inValue.Body = New XLedger_Export.GetFileImportsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetFileImportsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetFileImportsData(inValue)
            Return retVal.Body.GetFileImportsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetGeneralLedgerSchema. It forwards the request and returns the
        ''' channel's response as it arrives.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetGeneralLedgerSchema(ByVal request As XLedger_Export.GetGeneralLedgerSchemaRequest) As XLedger_Export.GetGeneralLedgerSchemaResponse Implements XLedger_Export.ExportSoap.GetGeneralLedgerSchema
            Return MyBase.Channel.GetGeneralLedgerSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetGeneralLedgerData. The balance and profit and loss schemas further down
        ''' are operations of their own, each with its own request type.
        ''' </summary>
        Public Function GetGeneralLedgerSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetGeneralLedgerSchemaRequest = New XLedger_Export.GetGeneralLedgerSchemaRequest()
            inValue.Body = New XLedger_Export.GetGeneralLedgerSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetGeneralLedgerSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetGeneralLedgerSchema(inValue)
            Return retVal.Body.GetGeneralLedgerSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetGeneralLedgerData. The response is returned whole, and the
        ''' plain overload reads only GetGeneralLedgerDataResult from its body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetGeneralLedgerData(ByVal request As XLedger_Export.GetGeneralLedgerDataRequest) As XLedger_Export.GetGeneralLedgerDataResponse Implements XLedger_Export.ExportSoap.GetGeneralLedgerData
            Return MyBase.Channel.GetGeneralLedgerData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. It takes no date or period arguments; any narrowing goes
        ''' through sFilter or sFreeText.
        ''' </summary>
        Public Function GetGeneralLedgerData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetGeneralLedgerDataRequest = New XLedger_Export.GetGeneralLedgerDataRequest()
            inValue.Body = New XLedger_Export.GetGeneralLedgerDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetGeneralLedgerDataResponse = CType(Me,XLedger_Export.ExportSoap).GetGeneralLedgerData(inValue)
            Return retVal.Body.GetGeneralLedgerDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetGeneralLedgerBalanceSchema. The request is forwarded untouched.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetGeneralLedgerBalanceSchema(ByVal request As XLedger_Export.GetGeneralLedgerBalanceSchemaRequest) As XLedger_Export.GetGeneralLedgerBalanceSchemaResponse Implements XLedger_Export.ExportSoap.GetGeneralLedgerBalanceSchema
            Return MyBase.Channel.GetGeneralLedgerBalanceSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetGeneralLedgerBalanceData. Each call constructs its own request, so calls
        ''' running at the same time never share a body object.
        ''' </summary>
        Public Function GetGeneralLedgerBalanceSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetGeneralLedgerBalanceSchemaRequest = New XLedger_Export.GetGeneralLedgerBalanceSchemaRequest()
            inValue.Body = New XLedger_Export.GetGeneralLedgerBalanceSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetGeneralLedgerBalanceSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetGeneralLedgerBalanceSchema(inValue)
            Return retVal.Body.GetGeneralLedgerBalanceSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetGeneralLedgerBalanceData. The plain overload fills the seven
        ''' usual body fields and sets no fiscal year or period.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetGeneralLedgerBalanceData(ByVal request As XLedger_Export.GetGeneralLedgerBalanceDataRequest) As XLedger_Export.GetGeneralLedgerBalanceDataResponse Implements XLedger_Export.ExportSoap.GetGeneralLedgerBalanceData
            Return MyBase.Channel.GetGeneralLedgerBalanceData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. It takes no fiscal year or period arguments, unlike
        ''' GetEmployeeBalanceData.
        ''' </summary>
        Public Function GetGeneralLedgerBalanceData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetGeneralLedgerBalanceDataRequest = New XLedger_Export.GetGeneralLedgerBalanceDataRequest()
            inValue.Body = New XLedger_Export.GetGeneralLedgerBalanceDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetGeneralLedgerBalanceDataResponse = CType(Me,XLedger_Export.ExportSoap).GetGeneralLedgerBalanceData(inValue)
            Return retVal.Body.GetGeneralLedgerBalanceDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetGeneralLedgerProfitAndLossSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetGeneralLedgerProfitAndLossSchema(ByVal request As XLedger_Export.GetGeneralLedgerProfitAndLossSchemaRequest) As XLedger_Export.GetGeneralLedgerProfitAndLossSchemaResponse Implements XLedger_Export.ExportSoap.GetGeneralLedgerProfitAndLossSchema
            Return MyBase.Channel.GetGeneralLedgerProfitAndLossSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetGeneralLedgerProfitAndLossData, returned as the raw result string of its
        ''' own operation.
        ''' </summary>
        Public Function GetGeneralLedgerProfitAndLossSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetGeneralLedgerProfitAndLossSchemaRequest = New XLedger_Export.GetGeneralLedgerProfitAndLossSchemaRequest()
            inValue.Body = New XLedger_Export.GetGeneralLedgerProfitAndLossSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetGeneralLedgerProfitAndLossSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetGeneralLedgerProfitAndLossSchema(inValue)
            Return retVal.Body.GetGeneralLedgerProfitAndLossSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetGeneralLedgerProfitAndLossData. It returns the typed response,
        ''' which the plain overload below reduces to Body.GetGeneralLedgerProfitAndLossDataResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetGeneralLedgerProfitAndLossData(ByVal request As XLedger_Export.GetGeneralLedgerProfitAndLossDataRequest) As XLedger_Export.GetGeneralLedgerProfitAndLossDataResponse Implements XLedger_Export.ExportSoap.GetGeneralLedgerProfitAndLossData
            Return MyBase.Channel.GetGeneralLedgerProfitAndLossData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape, with no date or period arguments.
        ''' </summary>
        Public Function GetGeneralLedgerProfitAndLossData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            ' The three general ledger data methods (plain, balance, and profit and loss) build
            ' their bodies from the same seven arguments. Only the request type, and so the
            ' operation called, differs between them.
            Dim inValue As XLedger_Export.GetGeneralLedgerProfitAndLossDataRequest = New XLedger_Export.GetGeneralLedgerProfitAndLossDataRequest()
            inValue.Body = New XLedger_Export.GetGeneralLedgerProfitAndLossDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetGeneralLedgerProfitAndLossDataResponse = CType(Me,XLedger_Export.ExportSoap).GetGeneralLedgerProfitAndLossData(inValue)
            Return retVal.Body.GetGeneralLedgerProfitAndLossDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetJournalHeadersSchema. No field of the request is inspected
        ''' before it goes to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetJournalHeadersSchema(ByVal request As XLedger_Export.GetJournalHeadersSchemaRequest) As XLedger_Export.GetJournalHeadersSchemaResponse Implements XLedger_Export.ExportSoap.GetJournalHeadersSchema
            Return MyBase.Channel.GetJournalHeadersSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetJournalHeadersData, fetched with the credentials alone. The file-content
        ''' flag of the data call has no counterpart in this request.
        ''' </summary>
        Public Function GetJournalHeadersSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetJournalHeadersSchemaRequest = New XLedger_Export.GetJournalHeadersSchemaRequest()
            inValue.Body = New XLedger_Export.GetJournalHeadersSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetJournalHeadersSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetJournalHeadersSchema(inValue)
            Return retVal.Body.GetJournalHeadersSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetJournalHeadersData. When a hand-built request sets
        ''' bIncludeFileContent to True, the same limits on received message size apply as on the
        ''' plain path.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetJournalHeadersData(ByVal request As XLedger_Export.GetJournalHeadersDataRequest) As XLedger_Export.GetJournalHeadersDataResponse Implements XLedger_Export.ExportSoap.GetJournalHeadersData
            Return MyBase.Channel.GetJournalHeadersData(request)
        End Function
        
        ''' <summary>
        ''' Journal headers also take bIncludeFileContent, placed after the entity code and before
        ''' free text. The reply size is bounded by the binding's maximum received message size. An
        ''' oversized reply throws, not returns a partial string.
        ''' </summary>
        Public Function GetJournalHeadersData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal bIncludeFileContent As Boolean, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetJournalHeadersDataRequest = New XLedger_Export.GetJournalHeadersDataRequest()
            inValue.Body = New XLedger_Export.GetJournalHeadersDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' The flag sits in fifth position, the same slot it holds in the two debt collection
            ' data calls. The three methods therefore share one argument layout and differ only in
            ' the operation they reach.
            inValue.Body.bIncludeFileContent = bIncludeFileContent
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetJournalHeadersDataResponse = CType(Me,XLedger_Export.ExportSoap).GetJournalHeadersData(inValue)
            Return retVal.Body.GetJournalHeadersDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetLinkValuesSchema by forwarding the request to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetLinkValuesSchema(ByVal request As XLedger_Export.GetLinkValuesSchemaRequest) As XLedger_Export.GetLinkValuesSchemaResponse Implements XLedger_Export.ExportSoap.GetLinkValuesSchema
            Return MyBase.Channel.GetLinkValuesSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetLinkValuesData. bExpand exists only on the data call, so this request is
        ''' the same whatever value bExpand later takes.
        ''' </summary>
        Public Function GetLinkValuesSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetLinkValuesSchemaRequest = New XLedger_Export.GetLinkValuesSchemaRequest()
            inValue.Body = New XLedger_Export.GetLinkValuesSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetLinkValuesSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetLinkValuesSchema(inValue)
            Return retVal.Body.GetLinkValuesSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetLinkValuesData. A hand-built body needs bExpand set as well as
        ''' the usual data fields, and the plain overload writes all eight values.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetLinkValuesData(ByVal request As XLedger_Export.GetLinkValuesDataRequest) As XLedger_Export.GetLinkValuesDataResponse Implements XLedger_Export.ExportSoap.GetLinkValuesData
            Return MyBase.Channel.GetLinkValuesData(request)
        End Function
        
        ''' <summary>
        ''' bExpand comes between the entity code and free text and is always sent as True or False.
        ''' The rest follows the usual data pattern.
        ''' </summary>
        Public Function GetLinkValuesData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal bExpand As Boolean, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetLinkValuesDataRequest = New XLedger_Export.GetLinkValuesDataRequest()
            inValue.Body = New XLedger_Export.GetLinkValuesDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' bExpand is a Boolean in fifth position, where the debt collection and journal header
            ' calls have bIncludeFileContent. A call copied from them by position compiles here,
            ' and its flag is then sent as bExpand.
            inValue.Body.bExpand = bExpand
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetLinkValuesDataResponse = CType(Me,XLedger_Export.ExportSoap).GetLinkValuesData(inValue)
            Return retVal.Body.GetLinkValuesDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetLinkValuesByProjectAccessSchema. The given request goes to the
        ''' channel unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetLinkValuesByProjectAccessSchema(ByVal request As XLedger_Export.GetLinkValuesByProjectAccessSchemaRequest) As XLedger_Export.GetLinkValuesByProjectAccessSchemaResponse Implements XLedger_Export.ExportSoap.GetLinkValuesByProjectAccessSchema
            Return MyBase.Channel.GetLinkValuesByProjectAccessSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetLinkValuesByProjectAccessData. It is requested from its own operation, not
        ''' from GetLinkValuesSchema.
        ''' </summary>
        Public Function GetLinkValuesByProjectAccessSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetLinkValuesByProjectAccessSchemaRequest = New XLedger_Export.GetLinkValuesByProjectAccessSchemaRequest()
            inValue.Body = New XLedger_Export.GetLinkValuesByProjectAccessSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetLinkValuesByProjectAccessSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetLinkValuesByProjectAccessSchema(inValue)
            Return retVal.Body.GetLinkValuesByProjectAccessSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetLinkValuesByProjectAccessData. The plain overload fills the
        ''' seven usual body fields and sets no bExpand.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetLinkValuesByProjectAccessData(ByVal request As XLedger_Export.GetLinkValuesByProjectAccessDataRequest) As XLedger_Export.GetLinkValuesByProjectAccessDataResponse Implements XLedger_Export.ExportSoap.GetLinkValuesByProjectAccessData
            Return MyBase.Channel.GetLinkValuesByProjectAccessData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. Unlike GetLinkValuesData it has no bExpand.
        ''' </summary>
        Public Function GetLinkValuesByProjectAccessData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            ' A call copied from GetLinkValuesData has to drop its bExpand argument. Left in, it
            ' makes eight arguments, which match no overload of this name, so the compiler rejects
            ' the call.
            Dim inValue As XLedger_Export.GetLinkValuesByProjectAccessDataRequest = New XLedger_Export.GetLinkValuesByProjectAccessDataRequest()
            inValue.Body = New XLedger_Export.GetLinkValuesByProjectAccessDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetLinkValuesByProjectAccessDataResponse = CType(Me,XLedger_Export.ExportSoap).GetLinkValuesByProjectAccessData(inValue)
            Return retVal.Body.GetLinkValuesByProjectAccessDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetObjectsSchema and returns the channel's typed response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetObjectsSchema(ByVal request As XLedger_Export.GetObjectsSchemaRequest) As XLedger_Export.GetObjectsSchemaResponse Implements XLedger_Export.ExportSoap.GetObjectsSchema
            Return MyBase.Channel.GetObjectsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetObjectsData. It is distinct from the object values schemas that follow,
        ''' each of which has its own operation.
        ''' </summary>
        Public Function GetObjectsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetObjectsSchemaRequest = New XLedger_Export.GetObjectsSchemaRequest()
            inValue.Body = New XLedger_Export.GetObjectsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetObjectsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetObjectsSchema(inValue)
            Return retVal.Body.GetObjectsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetObjectsData. Its body takes the usual seven fields, and the
        ''' plain overload sets all of them on every call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetObjectsData(ByVal request As XLedger_Export.GetObjectsDataRequest) As XLedger_Export.GetObjectsDataResponse Implements XLedger_Export.ExportSoap.GetObjectsData
            Return MyBase.Channel.GetObjectsData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape: entity code, free text, filter and option.
        ''' </summary>
        Public Function GetObjectsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetObjectsDataRequest = New XLedger_Export.GetObjectsDataRequest()
            inValue.Body = New XLedger_Export.GetObjectsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetObjectsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetObjectsData(inValue)
            Return retVal.Body.GetObjectsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetObjectValuesSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetObjectValuesSchema(ByVal request As XLedger_Export.GetObjectValuesSchemaRequest) As XLedger_Export.GetObjectValuesSchemaResponse Implements XLedger_Export.ExportSoap.GetObjectValuesSchema
            Return MyBase.Channel.GetObjectValuesSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetObjectValuesData. It takes no sObjectID, so this request does not change
        ''' with the object that the data call later names.
        ''' </summary>
        Public Function GetObjectValuesSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetObjectValuesSchemaRequest = New XLedger_Export.GetObjectValuesSchemaRequest()
            inValue.Body = New XLedger_Export.GetObjectValuesSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetObjectValuesSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetObjectValuesSchema(inValue)
            Return retVal.Body.GetObjectValuesSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetObjectValuesData. Hand-built requests need sObjectID on the
        ''' body as well as the usual data fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetObjectValuesData(ByVal request As XLedger_Export.GetObjectValuesDataRequest) As XLedger_Export.GetObjectValuesDataResponse Implements XLedger_Export.ExportSoap.GetObjectValuesData
            Return MyBase.Channel.GetObjectValuesData(request)
        End Function
        
        ''' <summary>
        ''' sObjectID comes after the entity code and is sent as given. GetObjectValuesCustomersData
        ''' and GetObjectValuesSuppliersData take no such argument.
        ''' </summary>
        Public Function GetObjectValuesData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sObjectID As String, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetObjectValuesDataRequest = New XLedger_Export.GetObjectValuesDataRequest()
            inValue.Body = New XLedger_Export.GetObjectValuesDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' Example: the call GetObjectValuesData(u, k, a, 1, "X", Nothing, Nothing, opt) writes
            ' "X" to sObjectID and Nothing to both sFreeText and sFilter.
            inValue.Body.sObjectID = sObjectID
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetObjectValuesDataResponse = CType(Me,XLedger_Export.ExportSoap).GetObjectValuesData(inValue)
            Return retVal.Body.GetObjectValuesDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetObjectValuesCustomersSchema. The request is forwarded and the
        ''' response is returned unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetObjectValuesCustomersSchema(ByVal request As XLedger_Export.GetObjectValuesCustomersSchemaRequest) As XLedger_Export.GetObjectValuesCustomersSchemaResponse Implements XLedger_Export.ExportSoap.GetObjectValuesCustomersSchema
            Return MyBase.Channel.GetObjectValuesCustomersSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetObjectValuesCustomersData, fetched from its own operation with a fresh
        ''' body each time.
        ''' </summary>
        Public Function GetObjectValuesCustomersSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetObjectValuesCustomersSchemaRequest = New XLedger_Export.GetObjectValuesCustomersSchemaRequest()
            inValue.Body = New XLedger_Export.GetObjectValuesCustomersSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetObjectValuesCustomersSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetObjectValuesCustomersSchema(inValue)
            Return retVal.Body.GetObjectValuesCustomersSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetObjectValuesCustomersData. The body built by the plain overload
        ''' below has the usual seven fields and no sObjectID.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetObjectValuesCustomersData(ByVal request As XLedger_Export.GetObjectValuesCustomersDataRequest) As XLedger_Export.GetObjectValuesCustomersDataResponse Implements XLedger_Export.ExportSoap.GetObjectValuesCustomersData
            Return MyBase.Channel.GetObjectValuesCustomersData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. No sObjectID is taken, unlike GetObjectValuesData.
        ''' </summary>
        Public Function GetObjectValuesCustomersData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            ' A call moved here from GetObjectValuesData has to lose its sObjectID argument. With
            ' it left in, eight arguments match no overload of this name and the call fails to
            ' compile.
            Dim inValue As XLedger_Export.GetObjectValuesCustomersDataRequest = New XLedger_Export.GetObjectValuesCustomersDataRequest()
            inValue.Body = New XLedger_Export.GetObjectValuesCustomersDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetObjectValuesCustomersDataResponse = CType(Me,XLedger_Export.ExportSoap).GetObjectValuesCustomersData(inValue)
            Return retVal.Body.GetObjectValuesCustomersDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetObjectValuesSuppliersSchema by passing the request to the
        ''' channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetObjectValuesSuppliersSchema(ByVal request As XLedger_Export.GetObjectValuesSuppliersSchemaRequest) As XLedger_Export.GetObjectValuesSuppliersSchemaResponse Implements XLedger_Export.ExportSoap.GetObjectValuesSuppliersSchema
            Return MyBase.Channel.GetObjectValuesSuppliersSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetObjectValuesSuppliersData. It is separate from the customers variant above
        ''' and returns its own string.
        ''' </summary>
        Public Function GetObjectValuesSuppliersSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetObjectValuesSuppliersSchemaRequest = New XLedger_Export.GetObjectValuesSuppliersSchemaRequest()
            inValue.Body = New XLedger_Export.GetObjectValuesSuppliersSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetObjectValuesSuppliersSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetObjectValuesSuppliersSchema(inValue)
            Return retVal.Body.GetObjectValuesSuppliersSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetObjectValuesSuppliersData. Hand-built requests use
        ''' GetObjectValuesSuppliersDataRequestBody with the usual seven fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetObjectValuesSuppliersData(ByVal request As XLedger_Export.GetObjectValuesSuppliersDataRequest) As XLedger_Export.GetObjectValuesSuppliersDataResponse Implements XLedger_Export.ExportSoap.GetObjectValuesSuppliersData
            Return MyBase.Channel.GetObjectValuesSuppliersData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape, matching GetObjectValuesCustomersData argument for argument.
        ''' </summary>
        Public Function GetObjectValuesSuppliersData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            ' The arguments are the same as in the customers variant, but the request type
            ' differs. Which of the two operations runs depends only on which method is called.
            Dim inValue As XLedger_Export.GetObjectValuesSuppliersDataRequest = New XLedger_Export.GetObjectValuesSuppliersDataRequest()
            inValue.Body = New XLedger_Export.GetObjectValuesSuppliersDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetObjectValuesSuppliersDataResponse = CType(Me,XLedger_Export.ExportSoap).GetObjectValuesSuppliersData(inValue)
            Return retVal.Body.GetObjectValuesSuppliersDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetOpenItemsARSchema by forwarding the request as it is.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOpenItemsARSchema(ByVal request As XLedger_Export.GetOpenItemsARSchemaRequest) As XLedger_Export.GetOpenItemsARSchemaResponse Implements XLedger_Export.ExportSoap.GetOpenItemsARSchema
            Return MyBase.Channel.GetOpenItemsARSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetOpenItemsARData. The aging variant further down,
        ''' GetOpenItemsARAgingSchema, is a separate operation.
        ''' </summary>
        Public Function GetOpenItemsARSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetOpenItemsARSchemaRequest = New XLedger_Export.GetOpenItemsARSchemaRequest()
            inValue.Body = New XLedger_Export.GetOpenItemsARSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetOpenItemsARSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetOpenItemsARSchema(inValue)
            Return retVal.Body.GetOpenItemsARSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetOpenItemsARData. The plain overload below fills the usual seven
        ''' body fields and returns GetOpenItemsARDataResult.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOpenItemsARData(ByVal request As XLedger_Export.GetOpenItemsARDataRequest) As XLedger_Export.GetOpenItemsARDataResponse Implements XLedger_Export.ExportSoap.GetOpenItemsARData
            Return MyBase.Channel.GetOpenItemsARData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape: entity code, free text, filter and option.
        ''' </summary>
        Public Function GetOpenItemsARData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            ' Unlike GetOpenItemsARAgingData, this call takes no sClientId or sSubledgerId, but it
            ' does take sFreeText and eOption.
            Dim inValue As XLedger_Export.GetOpenItemsARDataRequest = New XLedger_Export.GetOpenItemsARDataRequest()
            inValue.Body = New XLedger_Export.GetOpenItemsARDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetOpenItemsARDataResponse = CType(Me,XLedger_Export.ExportSoap).GetOpenItemsARData(inValue)
            Return retVal.Body.GetOpenItemsARDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetOpenItemsDGSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOpenItemsDGSchema(ByVal request As XLedger_Export.GetOpenItemsDGSchemaRequest) As XLedger_Export.GetOpenItemsDGSchemaResponse Implements XLedger_Export.ExportSoap.GetOpenItemsDGSchema
            Return MyBase.Channel.GetOpenItemsDGSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetOpenItemsDGData, an operation of its own beside the AR one above.
        ''' </summary>
        Public Function GetOpenItemsDGSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetOpenItemsDGSchemaRequest = New XLedger_Export.GetOpenItemsDGSchemaRequest()
            inValue.Body = New XLedger_Export.GetOpenItemsDGSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetOpenItemsDGSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetOpenItemsDGSchema(inValue)
            Return retVal.Body.GetOpenItemsDGSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetOpenItemsDGData. The response is returned whole for callers
        ''' that need more than the result string.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOpenItemsDGData(ByVal request As XLedger_Export.GetOpenItemsDGDataRequest) As XLedger_Export.GetOpenItemsDGDataResponse Implements XLedger_Export.ExportSoap.GetOpenItemsDGData
            Return MyBase.Channel.GetOpenItemsDGData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape, matching GetOpenItemsARData argument for argument.
        ''' </summary>
        Public Function GetOpenItemsDGData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetOpenItemsDGDataRequest = New XLedger_Export.GetOpenItemsDGDataRequest()
            inValue.Body = New XLedger_Export.GetOpenItemsDGDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetOpenItemsDGDataResponse = CType(Me,XLedger_Export.ExportSoap).GetOpenItemsDGData(inValue)
            Return retVal.Body.GetOpenItemsDGDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetOrderDetailsSchema by passing the request through.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOrderDetailsSchema(ByVal request As XLedger_Export.GetOrderDetailsSchemaRequest) As XLedger_Export.GetOrderDetailsSchemaResponse Implements XLedger_Export.ExportSoap.GetOrderDetailsSchema
            Return MyBase.Channel.GetOrderDetailsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetOrderDetailsData. It has no date fields, so the range of the data call
        ''' plays no part in this request.
        ''' </summary>
        Public Function GetOrderDetailsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetOrderDetailsSchemaRequest = New XLedger_Export.GetOrderDetailsSchemaRequest()
            inValue.Body = New XLedger_Export.GetOrderDetailsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetOrderDetailsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetOrderDetailsSchema(inValue)
            Return retVal.Body.GetOrderDetailsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetOrderDetailsData. A hand-built body needs dDateFrom and dDateTo
        ''' set. Date fields have no Nothing state, so a bound the caller skips still holds a value.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOrderDetailsData(ByVal request As XLedger_Export.GetOrderDetailsDataRequest) As XLedger_Export.GetOrderDetailsDataResponse Implements XLedger_Export.ExportSoap.GetOrderDetailsData
            Return MyBase.Channel.GetOrderDetailsData(request)
        End Function
        
        ''' <summary>
        ''' The order detail range is given by dDateFrom and dDateTo, and both are always sent.
        ''' Date.MinValue stands in for an unset bound, and the Kind of each value affects the
        ''' offset written into the message. Free text, filter and option follow as in the other
        ''' data calls.
        ''' </summary>
        Public Function GetOrderDetailsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetOrderDetailsDataRequest = New XLedger_Export.GetOrderDetailsDataRequest()
            inValue.Body = New XLedger_Export.GetOrderDetailsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' Example: Date.MinValue for dDateFrom with a real end date for dDateTo sends both
            ' values. Whether MinValue is read as an open start is the service's choice, not this
            ' method's.
            inValue.Body.dDateFrom = dDateFrom
            inValue.Body.dDateTo = dDateTo
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetOrderDetailsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetOrderDetailsData(inValue)
            Return retVal.Body.GetOrderDetailsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetPayrollRatesSimpleSchema. No check or change is made to the
        ''' request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetPayrollRatesSimpleSchema(ByVal request As XLedger_Export.GetPayrollRatesSimpleSchemaRequest) As XLedger_Export.GetPayrollRatesSimpleSchemaResponse Implements XLedger_Export.ExportSoap.GetPayrollRatesSimpleSchema
            Return MyBase.Channel.GetPayrollRatesSimpleSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetPayrollRatesSimpleData, requested from its own operation.
        ''' </summary>
        Public Function GetPayrollRatesSimpleSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetPayrollRatesSimpleSchemaRequest = New XLedger_Export.GetPayrollRatesSimpleSchemaRequest()
            inValue.Body = New XLedger_Export.GetPayrollRatesSimpleSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetPayrollRatesSimpleSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetPayrollRatesSimpleSchema(inValue)
            Return retVal.Body.GetPayrollRatesSimpleSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetPayrollRatesSimpleData. A hand-built body needs six values: the
        ''' three credentials, iEntityCode, sFreeText and sFilter.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetPayrollRatesSimpleData(ByVal request As XLedger_Export.GetPayrollRatesSimpleDataRequest) As XLedger_Export.GetPayrollRatesSimpleDataResponse Implements XLedger_Export.ExportSoap.GetPayrollRatesSimpleData
            Return MyBase.Channel.GetPayrollRatesSimpleData(request)
        End Function
        
        ''' <summary>
        ''' Unlike most data calls it takes no eOption. The body gets only the entity code, free
        ''' text and filter after the credentials.
        ''' </summary>
        Public Function GetPayrollRatesSimpleData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String) As String
            ' A call copied from a data method that takes eOption has to lose its last argument.
            ' Seven arguments match no overload of this name, so the compiler catches the leftover
            ' option.
            Dim inValue As XLedger_Export.GetPayrollRatesSimpleDataRequest = New XLedger_Export.GetPayrollRatesSimpleDataRequest()
            inValue.Body = New XLedger_Export.GetPayrollRatesSimpleDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            Dim retVal As XLedger_Export.GetPayrollRatesSimpleDataResponse = CType(Me,XLedger_Export.ExportSoap).GetPayrollRatesSimpleData(inValue)
            Return retVal.Body.GetPayrollRatesSimpleDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetPayrollSummarySchema by forwarding the request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetPayrollSummarySchema(ByVal request As XLedger_Export.GetPayrollSummarySchemaRequest) As XLedger_Export.GetPayrollSummarySchemaResponse Implements XLedger_Export.ExportSoap.GetPayrollSummarySchema
            Return MyBase.Channel.GetPayrollSummarySchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetPayrollSummaryData. None of the employee, account or Boolean selection
        ''' arguments of the data call are part of this request.
        ''' </summary>
        Public Function GetPayrollSummarySchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetPayrollSummarySchemaRequest = New XLedger_Export.GetPayrollSummarySchemaRequest()
            inValue.Body = New XLedger_Export.GetPayrollSummarySchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetPayrollSummarySchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetPayrollSummarySchema(inValue)
            Return retVal.Body.GetPayrollSummarySchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetPayrollSummaryData. A hand-built request needs the 21 body
        ''' values the plain overload sets, from the credentials through bShowGenerated.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetPayrollSummaryData(ByVal request As XLedger_Export.GetPayrollSummaryDataRequest) As XLedger_Export.GetPayrollSummaryDataResponse Implements XLedger_Export.ExportSoap.GetPayrollSummaryData
            Return MyBase.Channel.GetPayrollSummaryData(request)
        End Function
        
        ''' <summary>
        ''' 21 arguments and, unlike most data calls, no eOption. After the date range come free
        ''' text and filter, then three strings (sEmployeeId, sPD, sAccount) and ten Boolean flags.
        ''' sEmployeeId, sPD and sAccount are sent as given, including Nothing or empty. Whether an
        ''' empty value widens or narrows the selection is the service's decision.
        ''' </summary>
        Public Function GetPayrollSummaryData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal sFreeText As String, ByVal sFilter As String, ByVal sEmployeeId As String, ByVal sPD As String, ByVal sAccount As String, ByVal bPaymentPeriod As Boolean, ByVal bShowEmployee As Boolean, ByVal bShowEmployeeId As Boolean, ByVal bShowPosition As Boolean, ByVal bShowPD As Boolean, ByVal bShowAccount As Boolean, ByVal bShowGLAnalysis As Boolean, ByVal bShowProposal As Boolean, ByVal bShowSequences As Boolean, ByVal bShowGenerated As Boolean) As String
            Dim inValue As XLedger_Export.GetPayrollSummaryDataRequest = New XLedger_Export.GetPayrollSummaryDataRequest()
            inValue.Body = New XLedger_Export.GetPayrollSummaryDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' Both dates are copied as given, with no check of their order. A dDateFrom later than
            ' dDateTo reaches the service unchanged.
            inValue.Body.dDateFrom = dDateFrom
            inValue.Body.dDateTo = dDateTo
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            ' sEmployeeId, sPD and sAccount are three Strings in a row. Swapping any two at a
            ' positional call site compiles and sends each value in another's field, and named
            ' arguments are what prevents that.
            inValue.Body.sEmployeeId = sEmployeeId
            inValue.Body.sPD = sPD
            inValue.Body.sAccount = sAccount
            ' bPaymentPeriod comes before the nine bShow flags, so a positional call that counts
            ' only the bShow flags is off by one. Named arguments avoid that.
            inValue.Body.bPaymentPeriod = bPaymentPeriod
            inValue.Body.bShowEmployee = bShowEmployee
            inValue.Body.bShowEmployeeId = bShowEmployeeId
            inValue.Body.bShowPosition = bShowPosition
            inValue.Body.bShowPD = bShowPD
            inValue.Body.bShowAccount = bShowAccount
            inValue.Body.bShowGLAnalysis = bShowGLAnalysis
            inValue.Body.bShowProposal = bShowProposal
            inValue.Body.bShowSequences = bShowSequences
            inValue.Body.bShowGenerated = bShowGenerated
            ' The client can enter the Faulted state after a transport failure. Every later call
            ' on the same instance then throws CommunicationObjectFaultedException, so a new
            ' client has to be built to continue.
            Dim retVal As XLedger_Export.GetPayrollSummaryDataResponse = CType(Me,XLedger_Export.ExportSoap).GetPayrollSummaryData(inValue)
            Return retVal.Body.GetPayrollSummaryDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetPriceListSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetPriceListSchema(ByVal request As XLedger_Export.GetPriceListSchemaRequest) As XLedger_Export.GetPriceListSchemaResponse Implements XLedger_Export.ExportSoap.GetPriceListSchema
            Return MyBase.Channel.GetPriceListSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetPriceListData. It takes no product or entity value, only the credentials.
        ''' </summary>
        Public Function GetPriceListSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetPriceListSchemaRequest = New XLedger_Export.GetPriceListSchemaRequest()
            inValue.Body = New XLedger_Export.GetPriceListSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetPriceListSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetPriceListSchema(inValue)
            Return retVal.Body.GetPriceListSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetPriceListData. The usual seven body fields make up the request
        ''' that the plain overload sends.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetPriceListData(ByVal request As XLedger_Export.GetPriceListDataRequest) As XLedger_Export.GetPriceListDataResponse Implements XLedger_Export.ExportSoap.GetPriceListData
            Return MyBase.Channel.GetPriceListData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape: entity code, free text, filter and option.
        ''' </summary>
        Public Function GetPriceListData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetPriceListDataRequest = New XLedger_Export.GetPriceListDataRequest()
            inValue.Body = New XLedger_Export.GetPriceListDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetPriceListDataResponse = CType(Me,XLedger_Export.ExportSoap).GetPriceListData(inValue)
            Return retVal.Body.GetPriceListDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetProductSchema and returns the typed response unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetProductSchema(ByVal request As XLedger_Export.GetProductSchemaRequest) As XLedger_Export.GetProductSchemaResponse Implements XLedger_Export.ExportSoap.GetProductSchema
            Return MyBase.Channel.GetProductSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetProductData. It is independent of the price list schema above and comes
        ''' from its own operation.
        ''' </summary>
        Public Function GetProductSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetProductSchemaRequest = New XLedger_Export.GetProductSchemaRequest()
            inValue.Body = New XLedger_Export.GetProductSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetProductSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetProductSchema(inValue)
            Return retVal.Body.GetProductSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetProductData. Hand-built requests fill GetProductDataRequestBody
        ''' with the usual seven fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetProductData(ByVal request As XLedger_Export.GetProductDataRequest) As XLedger_Export.GetProductDataResponse Implements XLedger_Export.ExportSoap.GetProductData
            Return MyBase.Channel.GetProductData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape: entity code, free text, filter and option.
        ''' </summary>
        Public Function GetProductData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetProductDataRequest = New XLedger_Export.GetProductDataRequest()
            inValue.Body = New XLedger_Export.GetProductDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetProductDataResponse = CType(Me,XLedger_Export.ExportSoap).GetProductData(inValue)
            Return retVal.Body.GetProductDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetProjectSchema. The request goes to the channel untouched.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetProjectSchema(ByVal request As XLedger_Export.GetProjectSchemaRequest) As XLedger_Export.GetProjectSchemaResponse Implements XLedger_Export.ExportSoap.GetProjectSchema
            Return MyBase.Channel.GetProjectSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetProjectData. GetProjectSummarySchema below is a different operation with
        ''' its own result.
        ''' </summary>
        Public Function GetProjectSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetProjectSchemaRequest = New XLedger_Export.GetProjectSchemaRequest()
            inValue.Body = New XLedger_Export.GetProjectSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetProjectSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetProjectSchema(inValue)
            Return retVal.Body.GetProjectSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetProjectData. The body needs only the usual seven fields, far
        ''' fewer than the project summary operation.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetProjectData(ByVal request As XLedger_Export.GetProjectDataRequest) As XLedger_Export.GetProjectDataResponse Implements XLedger_Export.ExportSoap.GetProjectData
            Return MyBase.Channel.GetProjectData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. The many selection flags of GetProjectSummaryData are not
        ''' part of this call.
        ''' </summary>
        Public Function GetProjectData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetProjectDataRequest = New XLedger_Export.GetProjectDataRequest()
            inValue.Body = New XLedger_Export.GetProjectDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetProjectDataResponse = CType(Me,XLedger_Export.ExportSoap).GetProjectData(inValue)
            Return retVal.Body.GetProjectDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetProjectSummarySchema by forwarding the request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetProjectSummarySchema(ByVal request As XLedger_Export.GetProjectSummarySchemaRequest) As XLedger_Export.GetProjectSummarySchemaResponse Implements XLedger_Export.ExportSoap.GetProjectSummarySchema
            Return MyBase.Channel.GetProjectSummarySchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetProjectSummaryData. The Long filters, the date range and the sixteen flags
        ''' of the data call have no counterpart in this request.
        ''' </summary>
        Public Function GetProjectSummarySchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetProjectSummarySchemaRequest = New XLedger_Export.GetProjectSummarySchemaRequest()
            inValue.Body = New XLedger_Export.GetProjectSummarySchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetProjectSummarySchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetProjectSummarySchema(inValue)
            Return retVal.Body.GetProjectSummarySchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetProjectSummaryData. A hand-built request has to set all 28 body
        ''' values the plain overload writes. With this overload, any flag the caller forgets keeps
        ''' whatever value the body type starts with.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetProjectSummaryData(ByVal request As XLedger_Export.GetProjectSummaryDataRequest) As XLedger_Export.GetProjectSummaryDataResponse Implements XLedger_Export.ExportSoap.GetProjectSummaryData
            Return MyBase.Channel.GetProjectSummaryData(request)
        End Function
        
        ''' <summary>
        ''' Has the longest argument list in the client: 28 arguments. These are the three
        ''' credential strings, the entity code, three Long values, a date range, sixteen Boolean
        ''' flags, free text, filter and option. The Boolean arguments are positional and share one
        ''' type, so swapping two of them still compiles. Naming them at the call site, as in
        ''' bShowHours:=True, guards against that. Each flag is sent as True or False; the method
        ''' cannot leave one out.
        ''' </summary>
        Public Function GetProjectSummaryData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal lPMProjectFilter As Long, ByVal lPMQryInvoiceFilter As Long, ByVal lPMFieldFlag As Long, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal bShowProjectGroup As Boolean, ByVal bShowProjectManager As Boolean, ByVal bShowProject As Boolean, ByVal bShowSubledger As Boolean, ByVal bShowGLObject1 As Boolean, ByVal bShowGLObject2 As Boolean, ByVal bShowXGL As Boolean, ByVal bShowHours As Boolean, ByVal bShowPlanning As Boolean, ByVal bShowHoursMargin As Boolean, ByVal bShowExpenseLedger As Boolean, ByVal bShowPurchase As Boolean, ByVal bShowInvoiceTypes As Boolean, ByVal bShowInvoicing As Boolean, ByVal bShowEstimate As Boolean, ByVal bShowCompletion As Boolean, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetProjectSummaryDataRequest = New XLedger_Export.GetProjectSummaryDataRequest()
            inValue.Body = New XLedger_Export.GetProjectSummaryDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' lPMProjectFilter, lPMQryInvoiceFilter and lPMFieldFlag are 64-bit values passed
            ' through unchanged. No bits are combined or checked here, so the caller builds the
            ' whole value.
            inValue.Body.lPMProjectFilter = lPMProjectFilter
            inValue.Body.lPMQryInvoiceFilter = lPMQryInvoiceFilter
            inValue.Body.lPMFieldFlag = lPMFieldFlag
            ' The date range goes as two separate values. Nothing here checks that dDateFrom is
            ' not later than dDateTo; an inverted range reaches the service as given.
            inValue.Body.dDateFrom = dDateFrom
            inValue.Body.dDateTo = dDateTo
            ' The sixteen bShow flags are copied in parameter order. Example: a positional call
            ' meant only to turn on bShowHours, the eighth flag, still has to pass seven flag
            ' values before it and eight after it.
            inValue.Body.bShowProjectGroup = bShowProjectGroup
            inValue.Body.bShowProjectManager = bShowProjectManager
            inValue.Body.bShowProject = bShowProject
            inValue.Body.bShowSubledger = bShowSubledger
            inValue.Body.bShowGLObject1 = bShowGLObject1
            inValue.Body.bShowGLObject2 = bShowGLObject2
            inValue.Body.bShowXGL = bShowXGL
            inValue.Body.bShowHours = bShowHours
            inValue.Body.bShowPlanning = bShowPlanning
            inValue.Body.bShowHoursMargin = bShowHoursMargin
            inValue.Body.bShowExpenseLedger = bShowExpenseLedger
            inValue.Body.bShowPurchase = bShowPurchase
            inValue.Body.bShowInvoiceTypes = bShowInvoiceTypes
            inValue.Body.bShowInvoicing = bShowInvoicing
            inValue.Body.bShowEstimate = bShowEstimate
            inValue.Body.bShowCompletion = bShowCompletion
            ' Free text, filter and option come last here, after the flags. Most data calls put
            ' them right after the entity code instead.
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            ' As with the other data calls, the reply body is read straight into the returned
            ' string. If the result element is missing, Nothing comes back rather than an
            ' exception.
            Dim retVal As XLedger_Export.GetProjectSummaryDataResponse = CType(Me,XLedger_Export.ExportSoap).GetProjectSummaryData(inValue)
            Return retVal.Body.GetProjectSummaryDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSalesOrdersSchema by forwarding the request as it is.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSalesOrdersSchema(ByVal request As XLedger_Export.GetSalesOrdersSchemaRequest) As XLedger_Export.GetSalesOrdersSchemaResponse Implements XLedger_Export.ExportSoap.GetSalesOrdersSchema
            Return MyBase.Channel.GetSalesOrdersSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetSalesOrdersData. GetSalesOrdersSimpleSchema is a separate operation with
        ''' its own result.
        ''' </summary>
        Public Function GetSalesOrdersSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetSalesOrdersSchemaRequest = New XLedger_Export.GetSalesOrdersSchemaRequest()
            inValue.Body = New XLedger_Export.GetSalesOrdersSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetSalesOrdersSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetSalesOrdersSchema(inValue)
            Return retVal.Body.GetSalesOrdersSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSalesOrdersData. A hand-built body needs the two Long ranges,
        ''' the invoice date pair and sExtSysOrderNo in addition to the usual fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSalesOrdersData(ByVal request As XLedger_Export.GetSalesOrdersDataRequest) As XLedger_Export.GetSalesOrdersDataResponse Implements XLedger_Export.ExportSoap.GetSalesOrdersData
            Return MyBase.Channel.GetSalesOrdersData(request)
        End Function
        
        ''' <summary>
        ''' Carries three ranges: order numbers and invoice numbers as Long, and invoice dates as
        ''' Date. Each bound is sent as its own value. Nothing here checks that a From bound is not
        ''' greater than its To bound. Long and Date are value types, so no bound can be left out; a
        ''' caller wanting an open range must choose a value for that end. sExtSysOrderNo is sent as
        ''' given.
        ''' </summary>
        Public Function GetSalesOrdersData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal lOrderNoFrom As Long, ByVal lOrderNoTo As Long, ByVal lInvoiceNoFrom As Long, ByVal lInvoiceNoTo As Long, ByVal dInvoceDateFrom As Date, ByVal dInvoceDateTo As Date, ByVal sExtSysOrderNo As String, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetSalesOrdersDataRequest = New XLedger_Export.GetSalesOrdersDataRequest()
            inValue.Body = New XLedger_Export.GetSalesOrdersDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' Example: lOrderNoFrom = 100 with lOrderNoTo = 50 is sent as 100 and 50. No swap is
            ' made, so the service receives the inverted range.
            inValue.Body.lOrderNoFrom = lOrderNoFrom
            inValue.Body.lOrderNoTo = lOrderNoTo
            ' The invoice number bounds have the same type as the order number bounds just before
            ' them. Moving a value from one pair to the other at a positional call site compiles
            ' without a warning.
            inValue.Body.lInvoiceNoFrom = lInvoiceNoFrom
            inValue.Body.lInvoiceNoTo = lInvoiceNoTo
            ' The parameter and body member names dInvoceDateFrom and dInvoceDateTo are spelled
            ' this way on both sides. They must keep matching for the assignment to compile.
            inValue.Body.dInvoceDateFrom = dInvoceDateFrom
            inValue.Body.dInvoceDateTo = dInvoceDateTo
            ' sExtSysOrderNo comes right before sFreeText, and both are Strings. Swapping those
            ' two by position also compiles and puts each value in the other's field.
            inValue.Body.sExtSysOrderNo = sExtSysOrderNo
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetSalesOrdersDataResponse = CType(Me,XLedger_Export.ExportSoap).GetSalesOrdersData(inValue)
            Return retVal.Body.GetSalesOrdersDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSalesOrdersSimpleSchema by passing the request on.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSalesOrdersSimpleSchema(ByVal request As XLedger_Export.GetSalesOrdersSimpleSchemaRequest) As XLedger_Export.GetSalesOrdersSimpleSchemaResponse Implements XLedger_Export.ExportSoap.GetSalesOrdersSimpleSchema
            Return MyBase.Channel.GetSalesOrdersSimpleSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetSalesOrdersSimpleData, not for GetSalesOrdersData. The two schemas come
        ''' from separate operations.
        ''' </summary>
        Public Function GetSalesOrdersSimpleSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetSalesOrdersSimpleSchemaRequest = New XLedger_Export.GetSalesOrdersSimpleSchemaRequest()
            inValue.Body = New XLedger_Export.GetSalesOrdersSimpleSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetSalesOrdersSimpleSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetSalesOrdersSimpleSchema(inValue)
            Return retVal.Body.GetSalesOrdersSimpleSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSalesOrdersSimpleData. The body built by the plain overload
        ''' carries the usual seven fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSalesOrdersSimpleData(ByVal request As XLedger_Export.GetSalesOrdersSimpleDataRequest) As XLedger_Export.GetSalesOrdersSimpleDataResponse Implements XLedger_Export.ExportSoap.GetSalesOrdersSimpleData
            Return MyBase.Channel.GetSalesOrdersSimpleData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. None of the number or date ranges of GetSalesOrdersData are
        ''' taken here.
        ''' </summary>
        Public Function GetSalesOrdersSimpleData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetSalesOrdersSimpleDataRequest = New XLedger_Export.GetSalesOrdersSimpleDataRequest()
            inValue.Body = New XLedger_Export.GetSalesOrdersSimpleDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetSalesOrdersSimpleDataResponse = CType(Me,XLedger_Export.ExportSoap).GetSalesOrdersSimpleData(inValue)
            Return retVal.Body.GetSalesOrdersSimpleDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSalesOrderDetailsSchema and returns the response as it was
        ''' received.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSalesOrderDetailsSchema(ByVal request As XLedger_Export.GetSalesOrderDetailsSchemaRequest) As XLedger_Export.GetSalesOrderDetailsSchemaResponse Implements XLedger_Export.ExportSoap.GetSalesOrderDetailsSchema
            Return MyBase.Channel.GetSalesOrderDetailsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetSalesOrderDetailsData. GetSoDetailsSchema further down is another
        ''' operation with its own request type.
        ''' </summary>
        Public Function GetSalesOrderDetailsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetSalesOrderDetailsSchemaRequest = New XLedger_Export.GetSalesOrderDetailsSchemaRequest()
            inValue.Body = New XLedger_Export.GetSalesOrderDetailsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetSalesOrderDetailsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetSalesOrderDetailsSchema(inValue)
            Return retVal.Body.GetSalesOrderDetailsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSalesOrderDetailsData. Hand-built requests use the usual
        ''' seven-field body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSalesOrderDetailsData(ByVal request As XLedger_Export.GetSalesOrderDetailsDataRequest) As XLedger_Export.GetSalesOrderDetailsDataResponse Implements XLedger_Export.ExportSoap.GetSalesOrderDetailsData
            Return MyBase.Channel.GetSalesOrderDetailsData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape: entity code, free text, filter and option.
        ''' </summary>
        Public Function GetSalesOrderDetailsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetSalesOrderDetailsDataRequest = New XLedger_Export.GetSalesOrderDetailsDataRequest()
            inValue.Body = New XLedger_Export.GetSalesOrderDetailsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetSalesOrderDetailsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetSalesOrderDetailsData(inValue)
            Return retVal.Body.GetSalesOrderDetailsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSimpleAccountBalanceSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSimpleAccountBalanceSchema(ByVal request As XLedger_Export.GetSimpleAccountBalanceSchemaRequest) As XLedger_Export.GetSimpleAccountBalanceSchemaResponse Implements XLedger_Export.ExportSoap.GetSimpleAccountBalanceSchema
            Return MyBase.Channel.GetSimpleAccountBalanceSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetSimpleAccountBalanceData. It is fetched through its own request and
        ''' response types, as every schema call here is.
        ''' </summary>
        Public Function GetSimpleAccountBalanceSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetSimpleAccountBalanceSchemaRequest = New XLedger_Export.GetSimpleAccountBalanceSchemaRequest()
            inValue.Body = New XLedger_Export.GetSimpleAccountBalanceSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetSimpleAccountBalanceSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetSimpleAccountBalanceSchema(inValue)
            Return retVal.Body.GetSimpleAccountBalanceSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSimpleAccountBalanceData. The plain overload sets the usual
        ''' seven body fields, while this member sends whatever the caller has set.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSimpleAccountBalanceData(ByVal request As XLedger_Export.GetSimpleAccountBalanceDataRequest) As XLedger_Export.GetSimpleAccountBalanceDataResponse Implements XLedger_Export.ExportSoap.GetSimpleAccountBalanceData
            Return MyBase.Channel.GetSimpleAccountBalanceData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape: entity code, free text, filter and option.
        ''' </summary>
        Public Function GetSimpleAccountBalanceData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetSimpleAccountBalanceDataRequest = New XLedger_Export.GetSimpleAccountBalanceDataRequest()
            inValue.Body = New XLedger_Export.GetSimpleAccountBalanceDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetSimpleAccountBalanceDataResponse = CType(Me,XLedger_Export.ExportSoap).GetSimpleAccountBalanceData(inValue)
            Return retVal.Body.GetSimpleAccountBalanceDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSoDetailsSchema. The request is forwarded unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSoDetailsSchema(ByVal request As XLedger_Export.GetSoDetailsSchemaRequest) As XLedger_Export.GetSoDetailsSchemaResponse Implements XLedger_Export.ExportSoap.GetSoDetailsSchema
            Return MyBase.Channel.GetSoDetailsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetSoDetailsData. It is separate from GetSalesOrderDetailsSchema above.
        ''' </summary>
        Public Function GetSoDetailsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetSoDetailsSchemaRequest = New XLedger_Export.GetSoDetailsSchemaRequest()
            inValue.Body = New XLedger_Export.GetSoDetailsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetSoDetailsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetSoDetailsSchema(inValue)
            Return retVal.Body.GetSoDetailsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSoDetailsData. Requests built by hand take the usual seven body
        ''' fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSoDetailsData(ByVal request As XLedger_Export.GetSoDetailsDataRequest) As XLedger_Export.GetSoDetailsDataResponse Implements XLedger_Export.ExportSoap.GetSoDetailsData
            Return MyBase.Channel.GetSoDetailsData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape, separate from GetSalesOrderDetailsData and returning its own
        ''' string.
        ''' </summary>
        Public Function GetSoDetailsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetSoDetailsDataRequest = New XLedger_Export.GetSoDetailsDataRequest()
            inValue.Body = New XLedger_Export.GetSoDetailsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetSoDetailsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetSoDetailsData(inValue)
            Return retVal.Body.GetSoDetailsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSuppliersSchema by forwarding the request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSuppliersSchema(ByVal request As XLedger_Export.GetSuppliersSchemaRequest) As XLedger_Export.GetSuppliersSchemaResponse Implements XLedger_Export.ExportSoap.GetSuppliersSchema
            Return MyBase.Channel.GetSuppliersSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetSuppliersData. The supplier transactions schema has its own operation in
        ''' the next pair.
        ''' </summary>
        Public Function GetSuppliersSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetSuppliersSchemaRequest = New XLedger_Export.GetSuppliersSchemaRequest()
            inValue.Body = New XLedger_Export.GetSuppliersSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetSuppliersSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetSuppliersSchema(inValue)
            Return retVal.Body.GetSuppliersSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSuppliersData. The plain overload below fills the usual seven
        ''' body fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSuppliersData(ByVal request As XLedger_Export.GetSuppliersDataRequest) As XLedger_Export.GetSuppliersDataResponse Implements XLedger_Export.ExportSoap.GetSuppliersData
            Return MyBase.Channel.GetSuppliersData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape: entity code, free text, filter and option.
        ''' </summary>
        Public Function GetSuppliersData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetSuppliersDataRequest = New XLedger_Export.GetSuppliersDataRequest()
            inValue.Body = New XLedger_Export.GetSuppliersDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetSuppliersDataResponse = CType(Me,XLedger_Export.ExportSoap).GetSuppliersData(inValue)
            Return retVal.Body.GetSuppliersDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSupplierTransactionsSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSupplierTransactionsSchema(ByVal request As XLedger_Export.GetSupplierTransactionsSchemaRequest) As XLedger_Export.GetSupplierTransactionsSchemaResponse Implements XLedger_Export.ExportSoap.GetSupplierTransactionsSchema
            Return MyBase.Channel.GetSupplierTransactionsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetSupplierTransactionsData. The customer side has its own schema call,
        ''' GetCustomerTransactionsSchema.
        ''' </summary>
        Public Function GetSupplierTransactionsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetSupplierTransactionsSchemaRequest = New XLedger_Export.GetSupplierTransactionsSchemaRequest()
            inValue.Body = New XLedger_Export.GetSupplierTransactionsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetSupplierTransactionsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetSupplierTransactionsSchema(inValue)
            Return retVal.Body.GetSupplierTransactionsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSupplierTransactionsData. Hand-built bodies take the usual
        ''' seven fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSupplierTransactionsData(ByVal request As XLedger_Export.GetSupplierTransactionsDataRequest) As XLedger_Export.GetSupplierTransactionsDataResponse Implements XLedger_Export.ExportSoap.GetSupplierTransactionsData
            Return MyBase.Channel.GetSupplierTransactionsData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape, matching GetCustomerTransactionsData argument for argument.
        ''' </summary>
        Public Function GetSupplierTransactionsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetSupplierTransactionsDataRequest = New XLedger_Export.GetSupplierTransactionsDataRequest()
            inValue.Body = New XLedger_Export.GetSupplierTransactionsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetSupplierTransactionsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetSupplierTransactionsData(inValue)
            Return retVal.Body.GetSupplierTransactionsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetTaxAssesmentSchema and forwards the request as given.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetTaxAssesmentSchema(ByVal request As XLedger_Export.GetTaxAssesmentSchemaRequest) As XLedger_Export.GetTaxAssesmentSchemaResponse Implements XLedger_Export.ExportSoap.GetTaxAssesmentSchema
            Return MyBase.Channel.GetTaxAssesmentSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetTaxAssesmentData. The member names keep the spelling Assesment, and
        ''' calling code has to use them exactly as written.
        ''' </summary>
        Public Function GetTaxAssesmentSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetTaxAssesmentSchemaRequest = New XLedger_Export.GetTaxAssesmentSchemaRequest()
            inValue.Body = New XLedger_Export.GetTaxAssesmentSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetTaxAssesmentSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetTaxAssesmentSchema(inValue)
            Return retVal.Body.GetTaxAssesmentSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetTaxAssesmentData. A hand-built body needs only five values: the
        ''' three credentials, iEntityCode and iFiscalYear.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetTaxAssesmentData(ByVal request As XLedger_Export.GetTaxAssesmentDataRequest) As XLedger_Export.GetTaxAssesmentDataResponse Implements XLedger_Export.ExportSoap.GetTaxAssesmentData
            Return MyBase.Channel.GetTaxAssesmentData(request)
        End Function
        
        ''' <summary>
        ''' The smallest data call: credentials, entity code and iFiscalYear only. There is no free
        ''' text, filter or option. The fiscal year is a plain Integer with no local check.
        ''' </summary>
        Public Function GetTaxAssesmentData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal iFiscalYear As Integer) As String
            Dim inValue As XLedger_Export.GetTaxAssesmentDataRequest = New XLedger_Export.GetTaxAssesmentDataRequest()
            inValue.Body = New XLedger_Export.GetTaxAssesmentDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            ' iEntityCode and iFiscalYear are adjacent Integers. Swapping them at a positional
            ' call site compiles and sends each value in the other's field.
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.iFiscalYear = iFiscalYear
            Dim retVal As XLedger_Export.GetTaxAssesmentDataResponse = CType(Me,XLedger_Export.ExportSoap).GetTaxAssesmentData(inValue)
            Return retVal.Body.GetTaxAssesmentDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetTimesheetEntriesSchema and returns the channel's response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetTimesheetEntriesSchema(ByVal request As XLedger_Export.GetTimesheetEntriesSchemaRequest) As XLedger_Export.GetTimesheetEntriesSchemaResponse Implements XLedger_Export.ExportSoap.GetTimesheetEntriesSchema
            Return MyBase.Channel.GetTimesheetEntriesSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetTimesheetEntriesData. It is separate from the timesheet summary schema
        ''' below.
        ''' </summary>
        Public Function GetTimesheetEntriesSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetTimesheetEntriesSchemaRequest = New XLedger_Export.GetTimesheetEntriesSchemaRequest()
            inValue.Body = New XLedger_Export.GetTimesheetEntriesSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetTimesheetEntriesSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetTimesheetEntriesSchema(inValue)
            Return retVal.Body.GetTimesheetEntriesSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetTimesheetEntriesData. A hand-built body needs both date bounds
        ''' as well as the usual fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetTimesheetEntriesData(ByVal request As XLedger_Export.GetTimesheetEntriesDataRequest) As XLedger_Export.GetTimesheetEntriesDataResponse Implements XLedger_Export.ExportSoap.GetTimesheetEntriesData
            Return MyBase.Channel.GetTimesheetEntriesData(request)
        End Function
        
        ''' <summary>
        ''' Timesheet entries take the same pair of Date bounds as GetEmployeeData, with the same
        ''' rules. Both are sent, an unset value is Date.MinValue, no order check is made here, and
        ''' the Kind controls the written offset.
        ''' </summary>
        Public Function GetTimesheetEntriesData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetTimesheetEntriesDataRequest = New XLedger_Export.GetTimesheetEntriesDataRequest()
            inValue.Body = New XLedger_Export.GetTimesheetEntriesDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' Example: passing the same date as both bounds sends two equal values. Whether the
            ' end bound is treated as inclusive is decided by the service, not here.
            inValue.Body.dDateFrom = dDateFrom
            inValue.Body.dDateTo = dDateTo
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetTimesheetEntriesDataResponse = CType(Me,XLedger_Export.ExportSoap).GetTimesheetEntriesData(inValue)
            Return retVal.Body.GetTimesheetEntriesDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetTimesheetSummarySchema by passing the request on.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetTimesheetSummarySchema(ByVal request As XLedger_Export.GetTimesheetSummarySchemaRequest) As XLedger_Export.GetTimesheetSummarySchemaResponse Implements XLedger_Export.ExportSoap.GetTimesheetSummarySchema
            Return MyBase.Channel.GetTimesheetSummarySchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetTimesheetSummaryData. Its request carries none of the data call's fifteen
        ''' flags.
        ''' </summary>
        Public Function GetTimesheetSummarySchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetTimesheetSummarySchemaRequest = New XLedger_Export.GetTimesheetSummarySchemaRequest()
            inValue.Body = New XLedger_Export.GetTimesheetSummarySchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetTimesheetSummarySchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetTimesheetSummarySchema(inValue)
            Return retVal.Body.GetTimesheetSummarySchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetTimesheetSummaryData. Hand-built requests have to set all 26
        ''' body values. Any flag left unset keeps the body type's starting value.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetTimesheetSummaryData(ByVal request As XLedger_Export.GetTimesheetSummaryDataRequest) As XLedger_Export.GetTimesheetSummaryDataResponse Implements XLedger_Export.ExportSoap.GetTimesheetSummaryData
            Return MyBase.Channel.GetTimesheetSummaryData(request)
        End Function
        
        ''' <summary>
        ''' 26 arguments. These are the credentials, the entity code, two Long values, a date range,
        ''' fifteen Boolean flags, free text, filter and option. As with GetProjectSummaryData, the
        ''' flags are positional and of one type, so named arguments at the call site protect
        ''' against a silent swap. Several flag names here match flags on GetProjectSummaryData, but
        ''' the two lists differ in length and order. A call cannot be copied from one method to the
        ''' other by position.
        ''' </summary>
        Public Function GetTimesheetSummaryData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal lPMProjectFilter As Long, ByVal lPMFieldFlag As Long, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal bShowEmployeeManager As Boolean, ByVal bShowEmployee As Boolean, ByVal bShowProjectGroup As Boolean, ByVal bShowProjectManager As Boolean, ByVal bShowProject As Boolean, ByVal bShowSubledger As Boolean, ByVal bShowAssignment As Boolean, ByVal bShowActivity As Boolean, ByVal bShowObject As Boolean, ByVal bShowObjectValue As Boolean, ByVal bShowTimeType As Boolean, ByVal bShowGLObject1 As Boolean, ByVal bShowGLObject2 As Boolean, ByVal bShowXGL As Boolean, ByVal bShowHours As Boolean, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetTimesheetSummaryDataRequest = New XLedger_Export.GetTimesheetSummaryDataRequest()
            inValue.Body = New XLedger_Export.GetTimesheetSummaryDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' lPMProjectFilter and lPMFieldFlag are passed through untouched as 64-bit values. Any
            ' bit layout is the caller's to build.
            inValue.Body.lPMProjectFilter = lPMProjectFilter
            inValue.Body.lPMFieldFlag = lPMFieldFlag
            ' This method has no counterpart to lPMQryInvoiceFilter from GetProjectSummaryData.
            ' The date pair therefore sits one position earlier here than in that method.
            inValue.Body.dDateFrom = dDateFrom
            inValue.Body.dDateTo = dDateTo
            ' Example: bShowHours is the fifteenth and last flag here, but the eighth of sixteen
            ' in GetProjectSummaryData.
            inValue.Body.bShowEmployeeManager = bShowEmployeeManager
            inValue.Body.bShowEmployee = bShowEmployee
            inValue.Body.bShowProjectGroup = bShowProjectGroup
            inValue.Body.bShowProjectManager = bShowProjectManager
            inValue.Body.bShowProject = bShowProject
            inValue.Body.bShowSubledger = bShowSubledger
            inValue.Body.bShowAssignment = bShowAssignment
            inValue.Body.bShowActivity = bShowActivity
            inValue.Body.bShowObject = bShowObject
            inValue.Body.bShowObjectValue = bShowObjectValue
            inValue.Body.bShowTimeType = bShowTimeType
            inValue.Body.bShowGLObject1 = bShowGLObject1
            inValue.Body.bShowGLObject2 = bShowGLObject2
            inValue.Body.bShowXGL = bShowXGL
            inValue.Body.bShowHours = bShowHours
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetTimesheetSummaryDataResponse = CType(Me,XLedger_Export.ExportSoap).GetTimesheetSummaryData(inValue)
            Return retVal.Body.GetTimesheetSummaryDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetWorkOrdersSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetWorkOrdersSchema(ByVal request As XLedger_Export.GetWorkOrdersSchemaRequest) As XLedger_Export.GetWorkOrdersSchemaResponse Implements XLedger_Export.ExportSoap.GetWorkOrdersSchema
            Return MyBase.Channel.GetWorkOrdersSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetWorkOrdersData. The single date of the data call is not part of this
        ''' request.
        ''' </summary>
        Public Function GetWorkOrdersSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetWorkOrdersSchemaRequest = New XLedger_Export.GetWorkOrdersSchemaRequest()
            inValue.Body = New XLedger_Export.GetWorkOrdersSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetWorkOrdersSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetWorkOrdersSchema(inValue)
            Return retVal.Body.GetWorkOrdersSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetWorkOrdersData. A hand-built body needs dDate as well as the
        ''' usual fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetWorkOrdersData(ByVal request As XLedger_Export.GetWorkOrdersDataRequest) As XLedger_Export.GetWorkOrdersDataResponse Implements XLedger_Export.ExportSoap.GetWorkOrdersData
            Return MyBase.Channel.GetWorkOrdersData(request)
        End Function
        
        ''' <summary>
        ''' Takes one Date, dDate, not a range. As a value type it is always sent, and an unset one
        ''' goes as Date.MinValue. Free text, filter and option follow as usual.
        ''' </summary>
        Public Function GetWorkOrdersData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal dDate As Date, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetWorkOrdersDataRequest = New XLedger_Export.GetWorkOrdersDataRequest()
            inValue.Body = New XLedger_Export.GetWorkOrdersDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' dDate is copied unchanged, time of day included. A value taken from Now therefore
            ' carries the current time into the message.
            inValue.Body.dDate = dDate
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetWorkOrdersDataResponse = CType(Me,XLedger_Export.ExportSoap).GetWorkOrdersData(inValue)
            Return retVal.Body.GetWorkOrdersDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetXCubeSchema by forwarding the request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetXCubeSchema(ByVal request As XLedger_Export.GetXCubeSchemaRequest) As XLedger_Export.GetXCubeSchemaResponse Implements XLedger_Export.ExportSoap.GetXCubeSchema
            Return MyBase.Channel.GetXCubeSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetXCubeData. It takes no sTemplate, so this request is the same whichever
        ''' template the data call names.
        ''' </summary>
        Public Function GetXCubeSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetXCubeSchemaRequest = New XLedger_Export.GetXCubeSchemaRequest()
            inValue.Body = New XLedger_Export.GetXCubeSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetXCubeSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetXCubeSchema(inValue)
            Return retVal.Body.GetXCubeSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetXCubeData. The body set by the plain overload holds eight
        ''' values: the credentials, iEntityCode, sTemplate, the two period strings and sFilter.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetXCubeData(ByVal request As XLedger_Export.GetXCubeDataRequest) As XLedger_Export.GetXCubeDataResponse Implements XLedger_Export.ExportSoap.GetXCubeData
            Return MyBase.Channel.GetXCubeData(request)
        End Function
        
        ''' <summary>
        ''' Periods are passed as strings (sPeriodFrom, sPeriodTo), not as Date or Integer. Their
        ''' format is whatever the service accepts, and nothing here parses or validates them.
        ''' sTemplate is sent as given. There is no free text and no option, only sFilter.
        ''' </summary>
        Public Function GetXCubeData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sTemplate As String, ByVal sPeriodFrom As String, ByVal sPeriodTo As String, ByVal sFilter As String) As String
            Dim inValue As XLedger_Export.GetXCubeDataRequest = New XLedger_Export.GetXCubeDataRequest()
            inValue.Body = New XLedger_Export.GetXCubeDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' sTemplate, sPeriodFrom, sPeriodTo and sFilter are four Strings in a row. Any two can
            ' be swapped at a positional call site without a compile error, so named arguments are
            ' the only guard.
            inValue.Body.sTemplate = sTemplate
            inValue.Body.sPeriodFrom = sPeriodFrom
            inValue.Body.sPeriodTo = sPeriodTo
            inValue.Body.sFilter = sFilter
            Dim retVal As XLedger_Export.GetXCubeDataResponse = CType(Me,XLedger_Export.ExportSoap).GetXCubeData(inValue)
            Return retVal.Body.GetXCubeDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetTaskSummarySchema by passing the request through.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetTaskSummarySchema(ByVal request As XLedger_Export.GetTaskSummarySchemaRequest) As XLedger_Export.GetTaskSummarySchemaResponse Implements XLedger_Export.ExportSoap.GetTaskSummarySchema
            Return MyBase.Channel.GetTaskSummarySchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetTaskSummaryData. The approval tasks schema below is a separate operation.
        ''' </summary>
        Public Function GetTaskSummarySchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetTaskSummarySchemaRequest = New XLedger_Export.GetTaskSummarySchemaRequest()
            inValue.Body = New XLedger_Export.GetTaskSummarySchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetTaskSummarySchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetTaskSummarySchema(inValue)
            Return retVal.Body.GetTaskSummarySchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetTaskSummaryData. A hand-built body needs sUserID, lRsMenuGrp
        ''' and bPerOwner in addition to the credentials, the entity code and sFilter.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetTaskSummaryData(ByVal request As XLedger_Export.GetTaskSummaryDataRequest) As XLedger_Export.GetTaskSummaryDataResponse Implements XLedger_Export.ExportSoap.GetTaskSummaryData
            Return MyBase.Channel.GetTaskSummaryData(request)
        End Function
        
        ''' <summary>
        ''' Has no free text and no option. Besides the entity code it sends sUserID, the Long
        ''' lRsMenuGrp and the Boolean bPerOwner, then sFilter. bPerOwner is always sent, including
        ''' False. lRsMenuGrp is passed through unchanged.
        ''' </summary>
        Public Function GetTaskSummaryData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sUserID As String, ByVal lRsMenuGrp As Long, ByVal bPerOwner As Boolean, ByVal sFilter As String) As String
            Dim inValue As XLedger_Export.GetTaskSummaryDataRequest = New XLedger_Export.GetTaskSummaryDataRequest()
            inValue.Body = New XLedger_Export.GetTaskSummaryDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' sUserID is a body field of its own, distinct from the credential sUserName. The
            ' method copies each from its own argument and never fills one from the other.
            inValue.Body.sUserID = sUserID
            inValue.Body.lRsMenuGrp = lRsMenuGrp
            inValue.Body.bPerOwner = bPerOwner
            inValue.Body.sFilter = sFilter
            Dim retVal As XLedger_Export.GetTaskSummaryDataResponse = CType(Me,XLedger_Export.ExportSoap).GetTaskSummaryData(inValue)
            Return retVal.Body.GetTaskSummaryDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetApprovalTasksSummarySchema and returns the response unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetApprovalTasksSummarySchema(ByVal request As XLedger_Export.GetApprovalTasksSummarySchemaRequest) As XLedger_Export.GetApprovalTasksSummarySchemaResponse Implements XLedger_Export.ExportSoap.GetApprovalTasksSummarySchema
            Return MyBase.Channel.GetApprovalTasksSummarySchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetApprovalTasksSummaryData. It is separate from GetTaskSummarySchema.
        ''' </summary>
        Public Function GetApprovalTasksSummarySchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetApprovalTasksSummarySchemaRequest = New XLedger_Export.GetApprovalTasksSummarySchemaRequest()
            inValue.Body = New XLedger_Export.GetApprovalTasksSummarySchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetApprovalTasksSummarySchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetApprovalTasksSummarySchema(inValue)
            Return retVal.Body.GetApprovalTasksSummarySchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetApprovalTasksSummaryData. Hand-built requests need sRoleCode in
        ''' addition to the fields of the task summary body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetApprovalTasksSummaryData(ByVal request As XLedger_Export.GetApprovalTasksSummaryDataRequest) As XLedger_Export.GetApprovalTasksSummaryDataResponse Implements XLedger_Export.ExportSoap.GetApprovalTasksSummaryData
            Return MyBase.Channel.GetApprovalTasksSummaryData(request)
        End Function
        
        ''' <summary>
        ''' Same arguments as GetTaskSummaryData with sRoleCode added between lRsMenuGrp and
        ''' bPerOwner. Positional calls copied from GetTaskSummaryData therefore shift by one and
        ''' may still compile, because sRoleCode is a String.
        ''' </summary>
        Public Function GetApprovalTasksSummaryData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sUserID As String, ByVal lRsMenuGrp As Long, ByVal sRoleCode As String, ByVal bPerOwner As Boolean, ByVal sFilter As String) As String
            Dim inValue As XLedger_Export.GetApprovalTasksSummaryDataRequest = New XLedger_Export.GetApprovalTasksSummaryDataRequest()
            inValue.Body = New XLedger_Export.GetApprovalTasksSummaryDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sUserID = sUserID
            inValue.Body.lRsMenuGrp = lRsMenuGrp
            inValue.Body.sRoleCode = sRoleCode
            inValue.Body.bPerOwner = bPerOwner
            inValue.Body.sFilter = sFilter
            Dim retVal As XLedger_Export.GetApprovalTasksSummaryDataResponse = CType(Me,XLedger_Export.ExportSoap).GetApprovalTasksSummaryData(inValue)
            Return retVal.Body.GetApprovalTasksSummaryDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetBankDisposalSchema by forwarding the request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetBankDisposalSchema(ByVal request As XLedger_Export.GetBankDisposalSchemaRequest) As XLedger_Export.GetBankDisposalSchemaResponse Implements XLedger_Export.ExportSoap.GetBankDisposalSchema
            Return MyBase.Channel.GetBankDisposalSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetBankDisposalData. A fresh body is built for each call.
        ''' </summary>
        Public Function GetBankDisposalSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetBankDisposalSchemaRequest = New XLedger_Export.GetBankDisposalSchemaRequest()
            inValue.Body = New XLedger_Export.GetBankDisposalSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetBankDisposalSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetBankDisposalSchema(inValue)
            Return retVal.Body.GetBankDisposalSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetBankDisposalData. The body needs five values: the credentials,
        ''' iEntityCode and sFilter.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetBankDisposalData(ByVal request As XLedger_Export.GetBankDisposalDataRequest) As XLedger_Export.GetBankDisposalDataResponse Implements XLedger_Export.ExportSoap.GetBankDisposalData
            Return MyBase.Channel.GetBankDisposalData(request)
        End Function
        
        ''' <summary>
        ''' Takes only the entity code and sFilter after the credentials, so a caller cannot narrow
        ''' the result by free text or option here.
        ''' </summary>
        Public Function GetBankDisposalData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFilter As String) As String
            Dim inValue As XLedger_Export.GetBankDisposalDataRequest = New XLedger_Export.GetBankDisposalDataRequest()
            inValue.Body = New XLedger_Export.GetBankDisposalDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFilter = sFilter
            Dim retVal As XLedger_Export.GetBankDisposalDataResponse = CType(Me,XLedger_Export.ExportSoap).GetBankDisposalData(inValue)
            Return retVal.Body.GetBankDisposalDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetFinancialRatioSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetFinancialRatioSchema(ByVal request As XLedger_Export.GetFinancialRatioSchemaRequest) As XLedger_Export.GetFinancialRatioSchemaResponse Implements XLedger_Export.ExportSoap.GetFinancialRatioSchema
            Return MyBase.Channel.GetFinancialRatioSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetFinancialRatioData, an operation of its own.
        ''' </summary>
        Public Function GetFinancialRatioSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetFinancialRatioSchemaRequest = New XLedger_Export.GetFinancialRatioSchemaRequest()
            inValue.Body = New XLedger_Export.GetFinancialRatioSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetFinancialRatioSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetFinancialRatioSchema(inValue)
            Return retVal.Body.GetFinancialRatioSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetFinancialRatioData. Hand-built requests use the same five body
        ''' values as the bank disposal call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetFinancialRatioData(ByVal request As XLedger_Export.GetFinancialRatioDataRequest) As XLedger_Export.GetFinancialRatioDataResponse Implements XLedger_Export.ExportSoap.GetFinancialRatioData
            Return MyBase.Channel.GetFinancialRatioData(request)
        End Function
        
        ''' <summary>
        ''' Same shape as GetBankDisposalData: entity code and sFilter only, with no free text or
        ''' option.
        ''' </summary>
        Public Function GetFinancialRatioData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFilter As String) As String
            ' A call to GetBankDisposalData can be pointed here by changing only the method name,
            ' because the two argument lists match in type and order.
            Dim inValue As XLedger_Export.GetFinancialRatioDataRequest = New XLedger_Export.GetFinancialRatioDataRequest()
            inValue.Body = New XLedger_Export.GetFinancialRatioDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFilter = sFilter
            Dim retVal As XLedger_Export.GetFinancialRatioDataResponse = CType(Me,XLedger_Export.ExportSoap).GetFinancialRatioData(inValue)
            Return retVal.Body.GetFinancialRatioDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetOpenItemsAPAgingSchema. The request passes through unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOpenItemsAPAgingSchema(ByVal request As XLedger_Export.GetOpenItemsAPAgingSchemaRequest) As XLedger_Export.GetOpenItemsAPAgingSchemaResponse Implements XLedger_Export.ExportSoap.GetOpenItemsAPAgingSchema
            Return MyBase.Channel.GetOpenItemsAPAgingSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetOpenItemsAPAgingData. sClientId and sSubledgerId have no place in this
        ''' request.
        ''' </summary>
        Public Function GetOpenItemsAPAgingSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetOpenItemsAPAgingSchemaRequest = New XLedger_Export.GetOpenItemsAPAgingSchemaRequest()
            inValue.Body = New XLedger_Export.GetOpenItemsAPAgingSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetOpenItemsAPAgingSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetOpenItemsAPAgingSchema(inValue)
            Return retVal.Body.GetOpenItemsAPAgingSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetOpenItemsAPAgingData. A hand-built body needs sClientId and
        ''' sSubledgerId as well as the credentials, the entity code and sFilter.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOpenItemsAPAgingData(ByVal request As XLedger_Export.GetOpenItemsAPAgingDataRequest) As XLedger_Export.GetOpenItemsAPAgingDataResponse Implements XLedger_Export.ExportSoap.GetOpenItemsAPAgingData
            Return MyBase.Channel.GetOpenItemsAPAgingData(request)
        End Function
        
        ''' <summary>
        ''' Besides the entity code it sends sClientId and sSubledgerId, then sFilter, with no free
        ''' text or option. Both strings are passed as given; Nothing and empty are not turned into
        ''' each other.
        ''' </summary>
        Public Function GetOpenItemsAPAgingData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sClientId As String, ByVal sSubledgerId As String, ByVal sFilter As String) As String
            Dim inValue As XLedger_Export.GetOpenItemsAPAgingDataRequest = New XLedger_Export.GetOpenItemsAPAgingDataRequest()
            inValue.Body = New XLedger_Export.GetOpenItemsAPAgingDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' sClientId, sSubledgerId and sFilter are three Strings in a row. A positional swap
            ' among them compiles and sends each value to the wrong field.
            inValue.Body.sClientId = sClientId
            inValue.Body.sSubledgerId = sSubledgerId
            inValue.Body.sFilter = sFilter
            Dim retVal As XLedger_Export.GetOpenItemsAPAgingDataResponse = CType(Me,XLedger_Export.ExportSoap).GetOpenItemsAPAgingData(inValue)
            Return retVal.Body.GetOpenItemsAPAgingDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetOpenItemsARAgingSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOpenItemsARAgingSchema(ByVal request As XLedger_Export.GetOpenItemsARAgingSchemaRequest) As XLedger_Export.GetOpenItemsARAgingSchemaResponse Implements XLedger_Export.ExportSoap.GetOpenItemsARAgingSchema
            Return MyBase.Channel.GetOpenItemsARAgingSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetOpenItemsARAgingData. It is separate from both GetOpenItemsARSchema and
        ''' the AP aging schema.
        ''' </summary>
        Public Function GetOpenItemsARAgingSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetOpenItemsARAgingSchemaRequest = New XLedger_Export.GetOpenItemsARAgingSchemaRequest()
            inValue.Body = New XLedger_Export.GetOpenItemsARAgingSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetOpenItemsARAgingSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetOpenItemsARAgingSchema(inValue)
            Return retVal.Body.GetOpenItemsARAgingSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetOpenItemsARAgingData. Its body holds the same seven values as
        ''' the AP aging body, in a request type of its own.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOpenItemsARAgingData(ByVal request As XLedger_Export.GetOpenItemsARAgingDataRequest) As XLedger_Export.GetOpenItemsARAgingDataResponse Implements XLedger_Export.ExportSoap.GetOpenItemsARAgingData
            Return MyBase.Channel.GetOpenItemsARAgingData(request)
        End Function
        
        ''' <summary>
        ''' Has the same argument list as GetOpenItemsAPAgingData: sClientId, sSubledgerId and
        ''' sFilter after the entity code. Code shared between the two calls can rely on the
        ''' identical positions.
        ''' </summary>
        Public Function GetOpenItemsARAgingData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sClientId As String, ByVal sSubledgerId As String, ByVal sFilter As String) As String
            Dim inValue As XLedger_Export.GetOpenItemsARAgingDataRequest = New XLedger_Export.GetOpenItemsARAgingDataRequest()
            inValue.Body = New XLedger_Export.GetOpenItemsARAgingDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sClientId = sClientId
            inValue.Body.sSubledgerId = sSubledgerId
            inValue.Body.sFilter = sFilter
            Dim retVal As XLedger_Export.GetOpenItemsARAgingDataResponse = CType(Me,XLedger_Export.ExportSoap).GetOpenItemsARAgingData(inValue)
            Return retVal.Body.GetOpenItemsARAgingDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetEntitiesSchema and returns the typed response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEntitiesSchema(ByVal request As XLedger_Export.GetEntitiesSchemaRequest) As XLedger_Export.GetEntitiesSchemaResponse Implements XLedger_Export.ExportSoap.GetEntitiesSchema
            Return MyBase.Channel.GetEntitiesSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetEntitiesData. Like every schema call here, it is fetched without any
        ''' entity code.
        ''' </summary>
        Public Function GetEntitiesSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetEntitiesSchemaRequest = New XLedger_Export.GetEntitiesSchemaRequest()
            inValue.Body = New XLedger_Export.GetEntitiesSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetEntitiesSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetEntitiesSchema(inValue)
            Return retVal.Body.GetEntitiesSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetEntitiesData. The usual seven body fields make up the request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEntitiesData(ByVal request As XLedger_Export.GetEntitiesDataRequest) As XLedger_Export.GetEntitiesDataResponse Implements XLedger_Export.ExportSoap.GetEntitiesData
            Return MyBase.Channel.GetEntitiesData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. It still takes an iEntityCode, which is sent like in every
        ''' other data call.
        ''' </summary>
        Public Function GetEntitiesData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetEntitiesDataRequest = New XLedger_Export.GetEntitiesDataRequest()
            inValue.Body = New XLedger_Export.GetEntitiesDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetEntitiesDataResponse = CType(Me,XLedger_Export.ExportSoap).GetEntitiesData(inValue)
            Return retVal.Body.GetEntitiesDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetEmployeeDetailsSchema by passing the request on.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEmployeeDetailsSchema(ByVal request As XLedger_Export.GetEmployeeDetailsSchemaRequest) As XLedger_Export.GetEmployeeDetailsSchemaResponse Implements XLedger_Export.ExportSoap.GetEmployeeDetailsSchema
            Return MyBase.Channel.GetEmployeeDetailsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetEmployeeDetailsData. It is distinct from GetEmployeeSchema and comes from
        ''' its own operation.
        ''' </summary>
        Public Function GetEmployeeDetailsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetEmployeeDetailsSchemaRequest = New XLedger_Export.GetEmployeeDetailsSchemaRequest()
            inValue.Body = New XLedger_Export.GetEmployeeDetailsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetEmployeeDetailsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetEmployeeDetailsSchema(inValue)
            Return retVal.Body.GetEmployeeDetailsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetEmployeeDetailsData. Hand-built requests take the usual
        ''' seven-field body, which has no date fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEmployeeDetailsData(ByVal request As XLedger_Export.GetEmployeeDetailsDataRequest) As XLedger_Export.GetEmployeeDetailsDataResponse Implements XLedger_Export.ExportSoap.GetEmployeeDetailsData
            Return MyBase.Channel.GetEmployeeDetailsData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. It takes no date range, unlike GetEmployeeData and
        ''' GetEmployeePositionData.
        ''' </summary>
        Public Function GetEmployeeDetailsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetEmployeeDetailsDataRequest = New XLedger_Export.GetEmployeeDetailsDataRequest()
            inValue.Body = New XLedger_Export.GetEmployeeDetailsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetEmployeeDetailsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetEmployeeDetailsData(inValue)
            Return retVal.Body.GetEmployeeDetailsDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetUsersSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetUsersSchema(ByVal request As XLedger_Export.GetUsersSchemaRequest) As XLedger_Export.GetUsersSchemaResponse Implements XLedger_Export.ExportSoap.GetUsersSchema
            Return MyBase.Channel.GetUsersSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetUsersData. GetNewUsersSchema further down is a different operation.
        ''' </summary>
        Public Function GetUsersSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetUsersSchemaRequest = New XLedger_Export.GetUsersSchemaRequest()
            inValue.Body = New XLedger_Export.GetUsersSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetUsersSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetUsersSchema(inValue)
            Return retVal.Body.GetUsersSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetUsersData. The plain overload sets the usual seven body fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetUsersData(ByVal request As XLedger_Export.GetUsersDataRequest) As XLedger_Export.GetUsersDataResponse Implements XLedger_Export.ExportSoap.GetUsersData
            Return MyBase.Channel.GetUsersData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape. It takes no date range, unlike GetNewUsersData.
        ''' </summary>
        Public Function GetUsersData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetUsersDataRequest = New XLedger_Export.GetUsersDataRequest()
            inValue.Body = New XLedger_Export.GetUsersDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            Dim retVal As XLedger_Export.GetUsersDataResponse = CType(Me,XLedger_Export.ExportSoap).GetUsersData(inValue)
            Return retVal.Body.GetUsersDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSalesTaxSchema and forwards the request unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSalesTaxSchema(ByVal request As XLedger_Export.GetSalesTaxSchemaRequest) As XLedger_Export.GetSalesTaxSchemaResponse Implements XLedger_Export.ExportSoap.GetSalesTaxSchema
            Return MyBase.Channel.GetSalesTaxSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetSalesTaxData. Neither dFrom nor dTo is part of this request.
        ''' </summary>
        Public Function GetSalesTaxSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetSalesTaxSchemaRequest = New XLedger_Export.GetSalesTaxSchemaRequest()
            inValue.Body = New XLedger_Export.GetSalesTaxSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetSalesTaxSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetSalesTaxSchema(inValue)
            Return retVal.Body.GetSalesTaxSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetSalesTaxData. A hand-built body needs dFrom and dTo, not the
        ''' dDateFrom and dDateTo used by most of the dated calls.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetSalesTaxData(ByVal request As XLedger_Export.GetSalesTaxDataRequest) As XLedger_Export.GetSalesTaxDataResponse Implements XLedger_Export.ExportSoap.GetSalesTaxData
            Return MyBase.Channel.GetSalesTaxData(request)
        End Function
        
        ''' <summary>
        ''' The only data call whose range parameters are named dFrom and dTo. It has no free text,
        ''' filter or option. Both Date bounds are sent whether set or not, and an unset one is
        ''' Date.MinValue.
        ''' </summary>
        Public Function GetSalesTaxData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal dFrom As Date, ByVal dTo As Date) As String
            Dim inValue As XLedger_Export.GetSalesTaxDataRequest = New XLedger_Export.GetSalesTaxDataRequest()
            inValue.Body = New XLedger_Export.GetSalesTaxDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            ' dFrom and dTo are copied with their time parts and their Kind. No rounding to whole
            ' days is done here.
            inValue.Body.dFrom = dFrom
            inValue.Body.dTo = dTo
            Dim retVal As XLedger_Export.GetSalesTaxDataResponse = CType(Me,XLedger_Export.ExportSoap).GetSalesTaxData(inValue)
            Return retVal.Body.GetSalesTaxDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetNewUsersSchema by passing the request through.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetNewUsersSchema(ByVal request As XLedger_Export.GetNewUsersSchemaRequest) As XLedger_Export.GetNewUsersSchemaResponse Implements XLedger_Export.ExportSoap.GetNewUsersSchema
            Return MyBase.Channel.GetNewUsersSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetNewUsersData. It is separate from GetUsersSchema.
        ''' </summary>
        Public Function GetNewUsersSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetNewUsersSchemaRequest = New XLedger_Export.GetNewUsersSchemaRequest()
            inValue.Body = New XLedger_Export.GetNewUsersSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetNewUsersSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetNewUsersSchema(inValue)
            Return retVal.Body.GetNewUsersSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetNewUsersData. A hand-built body needs both date bounds,
        ''' sFreeText and sFilter, and no eOption.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetNewUsersData(ByVal request As XLedger_Export.GetNewUsersDataRequest) As XLedger_Export.GetNewUsersDataResponse Implements XLedger_Export.ExportSoap.GetNewUsersData
            Return MyBase.Channel.GetNewUsersData(request)
        End Function
        
        ''' <summary>
        ''' Has a date range, free text and filter, but no eOption. A caller moving code from a data
        ''' method that takes an option must drop that argument. Both Date bounds are always sent;
        ''' an unset one is Date.MinValue.
        ''' </summary>
        Public Function GetNewUsersData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal sFreeText As String, ByVal sFilter As String) As String
            Dim inValue As XLedger_Export.GetNewUsersDataRequest = New XLedger_Export.GetNewUsersDataRequest()
            inValue.Body = New XLedger_Export.GetNewUsersDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.dDateFrom = dDateFrom
            inValue.Body.dDateTo = dDateTo
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            Dim retVal As XLedger_Export.GetNewUsersDataResponse = CType(Me,XLedger_Export.ExportSoap).GetNewUsersData(inValue)
            Return retVal.Body.GetNewUsersDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetPaymentApproversSchema with a direct channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetPaymentApproversSchema(ByVal request As XLedger_Export.GetPaymentApproversSchemaRequest) As XLedger_Export.GetPaymentApproversSchemaResponse Implements XLedger_Export.ExportSoap.GetPaymentApproversSchema
            Return MyBase.Channel.GetPaymentApproversSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetPaymentApproversData. A new body is built for each call.
        ''' </summary>
        Public Function GetPaymentApproversSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetPaymentApproversSchemaRequest = New XLedger_Export.GetPaymentApproversSchemaRequest()
            inValue.Body = New XLedger_Export.GetPaymentApproversSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetPaymentApproversSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetPaymentApproversSchema(inValue)
            Return retVal.Body.GetPaymentApproversSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetPaymentApproversData. Its body holds the same eight values as
        ''' the new users body, in a request type of its own.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetPaymentApproversData(ByVal request As XLedger_Export.GetPaymentApproversDataRequest) As XLedger_Export.GetPaymentApproversDataResponse Implements XLedger_Export.ExportSoap.GetPaymentApproversData
            Return MyBase.Channel.GetPaymentApproversData(request)
        End Function
        
        ''' <summary>
        ''' Same shape as GetNewUsersData: date range, free text and filter, and no eOption. Both
        ''' bounds are value types and always go into the message.
        ''' </summary>
        Public Function GetPaymentApproversData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal sFreeText As String, ByVal sFilter As String) As String
            ' A GetNewUsersData call can be pointed here by changing only the method name, because
            ' the two argument lists agree in type and order.
            Dim inValue As XLedger_Export.GetPaymentApproversDataRequest = New XLedger_Export.GetPaymentApproversDataRequest()
            inValue.Body = New XLedger_Export.GetPaymentApproversDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.dDateFrom = dDateFrom
            inValue.Body.dDateTo = dDateTo
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            Dim retVal As XLedger_Export.GetPaymentApproversDataResponse = CType(Me,XLedger_Export.ExportSoap).GetPaymentApproversData(inValue)
            Return retVal.Body.GetPaymentApproversDataResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetBudgetDetailsSchema by forwarding the request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetBudgetDetailsSchema(ByVal request As XLedger_Export.GetBudgetDetailsSchemaRequest) As XLedger_Export.GetBudgetDetailsSchemaResponse Implements XLedger_Export.ExportSoap.GetBudgetDetailsSchema
            Return MyBase.Channel.GetBudgetDetailsSchema(request)
        End Function
        
        ''' <summary>
        ''' Schema for GetBudgetDetailsData, the last schema operation in this client.
        ''' </summary>
        Public Function GetBudgetDetailsSchema(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Export.GetBudgetDetailsSchemaRequest = New XLedger_Export.GetBudgetDetailsSchemaRequest()
            inValue.Body = New XLedger_Export.GetBudgetDetailsSchemaRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Export.GetBudgetDetailsSchemaResponse = CType(Me,XLedger_Export.ExportSoap).GetBudgetDetailsSchema(inValue)
            Return retVal.Body.GetBudgetDetailsSchemaResult
        End Function
        
        ''' <summary>
        ''' Implements ExportSoap.GetBudgetDetailsData. Hand-built requests use the usual
        ''' seven-field body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetBudgetDetailsData(ByVal request As XLedger_Export.GetBudgetDetailsDataRequest) As XLedger_Export.GetBudgetDetailsDataResponse Implements XLedger_Export.ExportSoap.GetBudgetDetailsData
            Return MyBase.Channel.GetBudgetDetailsData(request)
        End Function
        
        ''' <summary>
        ''' The usual data call shape: entity code, free text, filter and option.
        ''' </summary>
        Public Function GetBudgetDetailsData(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption) As String
            Dim inValue As XLedger_Export.GetBudgetDetailsDataRequest = New XLedger_Export.GetBudgetDetailsDataRequest()
            inValue.Body = New XLedger_Export.GetBudgetDetailsDataRequestBody()
            inValue.Body.sUserName = sUserName
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            inValue.Body.iEntityCode = iEntityCode
            inValue.Body.sFreeText = sFreeText
            inValue.Body.sFilter = sFilter
            inValue.Body.eOption = eOption
            ' The class has no fields of its own. Apart from the channel held by the base class,
            ' each call's request and response exist only inside that call.
            Dim retVal As XLedger_Export.GetBudgetDetailsDataResponse = CType(Me,XLedger_Export.ExportSoap).GetBudgetDetailsData(inValue)
            Return retVal.Body.GetBudgetDetailsDataResult
        End Function
    End Class
    
End Namespace

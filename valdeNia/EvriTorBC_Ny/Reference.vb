' Describes invoice item records exchanged with a SOAP page service and provides a client that
' calls that service. BB_GetInvoiceItems holds one record, and BB_GetInvoiceItems_Filter holds one
' field and criteria pair; both are shaped for XmlSerializer under the service's XML namespace and
' raise PropertyChanged on every property set. BB_GetInvoiceItems_PortClient offers four
' operations, each in a blocking form and a Task-based form. A convenience method packs plain
' arguments into a request object and calls itself through the BB_GetInvoiceItems_Port interface;
' that interface member then passes the request to the WCF channel. The blocking forms unwrap the
' single payload from the reply, while the Task forms return the whole result object for the
' caller to unwrap.
Namespace EvriTorBC_Ny
    
    ''' <summary>
    ''' One invoice item as it travels to or from the service. On the wire, elements follow the
    ''' Order values 0 to 17. Once any member carries an Order, XmlSerializer requires every
    ''' serialized member to carry one, so a new member needs its own distinct Order value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems")>  _
    Public Class BB_GetInvoiceItems
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Backing value for Key. Every field in this class is written only through its property
        ''' setter, so each change raises PropertyChanged.
        ''' </summary>
        Private keyField As String
        
        Private document_NoField As String
        
        Private amountField As Decimal
        
        ''' <summary>
        ''' Presence flag for amountField. A Decimal cannot be Nothing, so this flag records whether
        ''' the Amount element exists at all. XmlSerializer sets it to True when it reads the
        ''' element and writes Amount only while it is True. For example, if Amount is 100 and
        ''' AmountSpecified is False, no Amount element is sent.
        ''' </summary>
        Private amountFieldSpecified As Boolean
        
        Private grossAmountField As Decimal
        
        ''' <summary>
        ''' Same presence-flag rule as amountFieldSpecified, applied to grossAmountField. The
        ''' matching flags for the payment discount, the two dates and Open follow the same pattern.
        ''' </summary>
        Private grossAmountFieldSpecified As Boolean
        
        Private original_Pmt_Disc_PossibleField As Decimal
        
        Private original_Pmt_Disc_PossibleFieldSpecified As Boolean
        
        ''' <summary>
        ''' Holds the Date default of midnight, 1/1/0001, until it is set or read. Check
        ''' Pmt_Discount_DateSpecified before treating this as a real discount date.
        ''' </summary>
        Private pmt_Discount_DateField As Date
        
        Private pmt_Discount_DateFieldSpecified As Boolean
        
        ''' <summary>
        ''' String members have no presence flag. XmlSerializer omits a string that is Nothing when
        ''' writing, and leaves it Nothing when the element is absent on reading.
        ''' </summary>
        Private currency_CodeField As String
        
        Private due_DateField As Date
        
        Private due_DateFieldSpecified As Boolean
        
        Private customer_NoField As String
        
        ''' <summary>
        ''' Boolean is a value type, so False here cannot tell "not sent" apart from "not open".
        ''' openFieldSpecified makes that distinction.
        ''' </summary>
        Private openField As Boolean
        
        Private openFieldSpecified As Boolean
        
        Private nameField As String
        
        Private addressField As String
        
        Private postCodeField As String
        
        Private cityField As String
        
        Private matchIDField As String
        
        Private externalDocumentNoField As String
        
        Private globalDimension1Field As String
        
        Private yourReferenceField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Key() As String
            Get
                Return Me.keyField
            End Get
            Set
                ' The value is stored before the notification is raised, so a handler that reads
                ' Key sees the new value. The event fires even when the value did not change.
                Me.keyField = value
                Me.RaisePropertyChanged("Key")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Document_No() As String
            Get
                Return Me.document_NoField
            End Get
            Set
                Me.document_NoField = value
                Me.RaisePropertyChanged("Document_No")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property Amount() As Decimal
            Get
                Return Me.amountField
            End Get
            Set
                ' This setter does not touch AmountSpecified. Code building a record to send must
                ' set both, or the amount is silently left out.
                Me.amountField = value
                Me.RaisePropertyChanged("Amount")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property AmountSpecified() As Boolean
            Get
                Return Me.amountFieldSpecified
            End Get
            Set
                Me.amountFieldSpecified = value
                Me.RaisePropertyChanged("AmountSpecified")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property GrossAmount() As Decimal
            Get
                Return Me.grossAmountField
            End Get
            Set
                Me.grossAmountField = value
                Me.RaisePropertyChanged("GrossAmount")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property GrossAmountSpecified() As Boolean
            Get
                Return Me.grossAmountFieldSpecified
            End Get
            Set
                Me.grossAmountFieldSpecified = value
                Me.RaisePropertyChanged("GrossAmountSpecified")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property Original_Pmt_Disc_Possible() As Decimal
            Get
                Return Me.original_Pmt_Disc_PossibleField
            End Get
            Set
                Me.original_Pmt_Disc_PossibleField = value
                Me.RaisePropertyChanged("Original_Pmt_Disc_Possible")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property Original_Pmt_Disc_PossibleSpecified() As Boolean
            Get
                Return Me.original_Pmt_Disc_PossibleFieldSpecified
            End Get
            Set
                Me.original_Pmt_Disc_PossibleFieldSpecified = value
                Me.RaisePropertyChanged("Original_Pmt_Disc_PossibleSpecified")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date", Order:=5)>  _
        Public Property Pmt_Discount_Date() As Date
            Get
                Return Me.pmt_Discount_DateField
            End Get
            Set
                ' The element is typed as xs:date, so only the date part is written. Any time of
                ' day stored here is dropped during serialization and comes back as midnight.
                Me.pmt_Discount_DateField = value
                Me.RaisePropertyChanged("Pmt_Discount_Date")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property Pmt_Discount_DateSpecified() As Boolean
            Get
                Return Me.pmt_Discount_DateFieldSpecified
            End Get
            Set
                Me.pmt_Discount_DateFieldSpecified = value
                Me.RaisePropertyChanged("Pmt_Discount_DateSpecified")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property Currency_Code() As String
            Get
                Return Me.currency_CodeField
            End Get
            Set
                Me.currency_CodeField = value
                Me.RaisePropertyChanged("Currency_Code")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date", Order:=7)>  _
        Public Property Due_Date() As Date
            Get
                Return Me.due_DateField
            End Get
            Set
                ' Same xs:date rule as Pmt_Discount_Date: the time of day is lost in a round trip,
                ' and Due_DateSpecified controls whether the element is sent.
                Me.due_DateField = value
                Me.RaisePropertyChanged("Due_Date")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property Due_DateSpecified() As Boolean
            Get
                Return Me.due_DateFieldSpecified
            End Get
            Set
                Me.due_DateFieldSpecified = value
                Me.RaisePropertyChanged("Due_DateSpecified")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=8)>  _
        Public Property Customer_No() As String
            Get
                Return Me.customer_NoField
            End Get
            Set
                Me.customer_NoField = value
                Me.RaisePropertyChanged("Customer_No")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=9)>  _
        Public Property Open() As Boolean
            Get
                Return Me.openField
            End Get
            Set
                ' Open is written only when OpenSpecified is True. This means sending an explicit
                ' False also requires setting OpenSpecified.
                Me.openField = value
                Me.RaisePropertyChanged("Open")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property OpenSpecified() As Boolean
            Get
                Return Me.openFieldSpecified
            End Get
            Set
                Me.openFieldSpecified = value
                Me.RaisePropertyChanged("OpenSpecified")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=10)>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
                Me.RaisePropertyChanged("Name")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=11)>  _
        Public Property Address() As String
            Get
                Return Me.addressField
            End Get
            Set
                Me.addressField = value
                Me.RaisePropertyChanged("Address")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=12)>  _
        Public Property PostCode() As String
            Get
                Return Me.postCodeField
            End Get
            Set
                Me.postCodeField = value
                Me.RaisePropertyChanged("PostCode")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=13)>  _
        Public Property City() As String
            Get
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
                Me.RaisePropertyChanged("City")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=14)>  _
        Public Property MatchID() As String
            Get
                Return Me.matchIDField
            End Get
            Set
                Me.matchIDField = value
                Me.RaisePropertyChanged("MatchID")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=15)>  _
        Public Property ExternalDocumentNo() As String
            Get
                Return Me.externalDocumentNoField
            End Get
            Set
                Me.externalDocumentNoField = value
                Me.RaisePropertyChanged("ExternalDocumentNo")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=16)>  _
        Public Property GlobalDimension1() As String
            Get
                Return Me.globalDimension1Field
            End Get
            Set
                Me.globalDimension1Field = value
                Me.RaisePropertyChanged("GlobalDimension1")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=17)>  _
        Public Property YourReference() As String
            Get
                Return Me.yourReferenceField
            End Get
            Set
                Me.yourReferenceField = value
                Me.RaisePropertyChanged("YourReference")
            End Set
        End Property
        
        ''' <summary>
        ''' Raised from every setter with the name exactly as the property is declared, including
        ''' the Specified properties. Binding code can therefore match on the name directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected, so derived classes can raise the notification for their own members.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' In Visual Basic, RaiseEvent does nothing when no handler is attached, so a record
            ' with no listeners just stores values.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems")>  _
    Public Class BB_GetInvoiceItems_Filter
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Selects which record field the criteria apply to, using a value from
        ''' BB_GetInvoiceItems_Fields. An array of these filters is what the client's ReadMultiple
        ''' sends.
        ''' </summary>
        Private fieldField As BB_GetInvoiceItems_Fields
        
        ''' <summary>
        ''' Passed to the service exactly as written. The client does no parsing or checking of this
        ''' text.
        ''' </summary>
        Private criteriaField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Field() As BB_GetInvoiceItems_Fields
            Get
                Return Me.fieldField
            End Get
            Set
                ' Field is an enum with no presence flag, so it is always written. A filter whose
                ' Field was never set sends the enum's zero-valued member.
                Me.fieldField = value
                Me.RaisePropertyChanged("Field")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Criteria() As String
            Get
                Return Me.criteriaField
            End Get
            Set
                Me.criteriaField = value
                Me.RaisePropertyChanged("Criteria")
            End Set
        End Property
        
        ''' <summary>
        ''' Same notification pattern as BB_GetInvoiceItems: one event per setter call, named after
        ''' the property.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Raises nothing if no handler is attached, as in the record class.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The underlying channel comes from ClientBase. Each interface member is implemented under a
    ''' long prefixed name, which leaves the short operation names free for convenience overloads
    ''' that take plain arguments. ReadMultiple and ReadMultipleAsync are the exception: the
    ''' interface member and the convenience overload share a name and differ only in parameter
    ''' types.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class BB_GetInvoiceItems_PortClient
        Inherits System.ServiceModel.ClientBase(Of BB_GetInvoiceItems_Port)
        Implements BB_GetInvoiceItems_Port
        
        ''' <summary>
        ''' Takes the binding and address from the application configuration's client endpoint for
        ''' this contract. ClientBase fails here when the configuration holds no such endpoint, or
        ''' more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Chooses one named client endpoint from configuration. Use this when several endpoints
        ''' exist for the same contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the named configuration, but replaces its address with the given URI string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file: the caller supplies both the binding and the endpoint
        ''' address in code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EvriTorBC_Ny_BB_GetInvoiceItems_Port_ReadByRecId(ByVal request As ReadByRecId) As ReadByRecId_Result Implements BB_GetInvoiceItems_Port.ReadByRecId
            ' Hands the request object straight to the channel. The convenience overload below is
            ' the only code shown that reaches this member, via the interface cast.
            Return MyBase.Channel.ReadByRecId(request)
        End Function
        
        ''' <summary>
        ''' Blocking lookup of a single record by its record id. Only the BB_GetInvoiceItems carried
        ''' in the reply is returned; the wrapper object is discarded.
        ''' </summary>
        Public Function ReadByRecId(ByVal recId As String) As BB_GetInvoiceItems
            Dim inValue As ReadByRecId = New ReadByRecId()
            inValue.recId = recId
            ' Casting to the interface routes the call to the interface member, which is the
            ' prefixed method above, rather than back to this overload.
            Dim retVal As ReadByRecId_Result = CType(Me,BB_GetInvoiceItems_Port).ReadByRecId(inValue)
            Return retVal.BB_GetInvoiceItems
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EvriTorBC_Ny_BB_GetInvoiceItems_Port_ReadByRecIdAsync(ByVal request As ReadByRecId) As System.Threading.Tasks.Task(Of ReadByRecId_Result) Implements BB_GetInvoiceItems_Port.ReadByRecIdAsync
            Return MyBase.Channel.ReadByRecIdAsync(request)
        End Function
        
        ''' <summary>
        ''' Unlike ReadByRecId, this returns the whole ReadByRecId_Result task. After awaiting it,
        ''' the caller reads the BB_GetInvoiceItems member itself.
        ''' </summary>
        Public Function ReadByRecIdAsync(ByVal recId As String) As System.Threading.Tasks.Task(Of ReadByRecId_Result)
            Dim inValue As ReadByRecId = New ReadByRecId()
            inValue.recId = recId
            Return CType(Me,BB_GetInvoiceItems_Port).ReadByRecIdAsync(inValue)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ReadMultiple(ByVal request As ReadMultiple) As ReadMultiple_Result Implements BB_GetInvoiceItems_Port.ReadMultiple
            ' Keeps the interface's own name. The compiler picks this member or the convenience
            ' overload by argument type: a ReadMultiple request object selects this one.
            Return MyBase.Channel.ReadMultiple(request)
        End Function
        
        ''' <summary>
        ''' Blocking multi-record read. The filter array, bookmarkKey and setSize go into the
        ''' request unchanged, and only the BB_GetInvoiceItems array from ReadMultiple_Result1 is
        ''' returned. There is no client-side paging loop, so the caller chooses bookmarkKey and
        ''' setSize for each call.
        ''' </summary>
        Public Function ReadMultiple(ByVal filter() As BB_GetInvoiceItems_Filter, ByVal bookmarkKey As String, ByVal setSize As Integer) As BB_GetInvoiceItems()
            Dim inValue As ReadMultiple = New ReadMultiple()
            inValue.filter = filter
            inValue.bookmarkKey = bookmarkKey
            inValue.setSize = setSize
            ' The interface cast selects the request-object overload above; without it, the call
            ' would still resolve by argument type, but the cast makes the route explicit.
            Dim retVal As ReadMultiple_Result = CType(Me,BB_GetInvoiceItems_Port).ReadMultiple(inValue)
            Return retVal.ReadMultiple_Result1
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ReadMultipleAsync(ByVal request As ReadMultiple) As System.Threading.Tasks.Task(Of ReadMultiple_Result) Implements BB_GetInvoiceItems_Port.ReadMultipleAsync
            Return MyBase.Channel.ReadMultipleAsync(request)
        End Function
        
        ''' <summary>
        ''' Packs its arguments the same way as the blocking form, but returns the
        ''' ReadMultiple_Result task without unwrapping. The record array is in ReadMultiple_Result1
        ''' after awaiting.
        ''' </summary>
        Public Function ReadMultipleAsync(ByVal filter() As BB_GetInvoiceItems_Filter, ByVal bookmarkKey As String, ByVal setSize As Integer) As System.Threading.Tasks.Task(Of ReadMultiple_Result)
            Dim inValue As ReadMultiple = New ReadMultiple()
            inValue.filter = filter
            inValue.bookmarkKey = bookmarkKey
            inValue.setSize = setSize
            Return CType(Me,BB_GetInvoiceItems_Port).ReadMultipleAsync(inValue)
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EvriTorBC_Ny_BB_GetInvoiceItems_Port_IsUpdated(ByVal request As IsUpdated) As IsUpdated_Result Implements BB_GetInvoiceItems_Port.IsUpdated
            ' Passes the IsUpdated request through to the channel unchanged.
            Return MyBase.Channel.IsUpdated(request)
        End Function
        
        ''' <summary>
        ''' Blocking check for a single Key. It returns only the Boolean carried in
        ''' IsUpdated_Result1.
        ''' </summary>
        Public Function IsUpdated(ByVal Key As String) As Boolean
            Dim inValue As IsUpdated = New IsUpdated()
            inValue.Key = Key
            Dim retVal As IsUpdated_Result = CType(Me,BB_GetInvoiceItems_Port).IsUpdated(inValue)
            Return retVal.IsUpdated_Result1
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EvriTorBC_Ny_BB_GetInvoiceItems_Port_IsUpdatedAsync(ByVal request As IsUpdated) As System.Threading.Tasks.Task(Of IsUpdated_Result) Implements BB_GetInvoiceItems_Port.IsUpdatedAsync
            Return MyBase.Channel.IsUpdatedAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the IsUpdated_Result task. The caller reads IsUpdated_Result1 after awaiting.
        ''' </summary>
        Public Function IsUpdatedAsync(ByVal Key As String) As System.Threading.Tasks.Task(Of IsUpdated_Result)
            Dim inValue As IsUpdated = New IsUpdated()
            inValue.Key = Key
            Return CType(Me,BB_GetInvoiceItems_Port).IsUpdatedAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EvriTorBC_Ny_BB_GetInvoiceItems_Port_GetRecIdFromKey(ByVal request As GetRecIdFromKey) As GetRecIdFromKey_Result Implements BB_GetInvoiceItems_Port.GetRecIdFromKey
            ' Passes the GetRecIdFromKey request through to the channel unchanged.
            Return MyBase.Channel.GetRecIdFromKey(request)
        End Function
        
        ''' <summary>
        ''' Blocking conversion from a Key to a record id string. The returned String has the same
        ''' type that ReadByRecId accepts as its recId argument.
        ''' </summary>
        Public Function GetRecIdFromKey(ByVal Key As String) As String
            Dim inValue As GetRecIdFromKey = New GetRecIdFromKey()
            inValue.Key = Key
            Dim retVal As GetRecIdFromKey_Result = CType(Me,BB_GetInvoiceItems_Port).GetRecIdFromKey(inValue)
            Return retVal.GetRecIdFromKey_Result1
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EvriTorBC_Ny_BB_GetInvoiceItems_Port_GetRecIdFromKeyAsync(ByVal request As GetRecIdFromKey) As System.Threading.Tasks.Task(Of GetRecIdFromKey_Result) Implements BB_GetInvoiceItems_Port.GetRecIdFromKeyAsync
            Return MyBase.Channel.GetRecIdFromKeyAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the GetRecIdFromKey_Result task. The record id string is in
        ''' GetRecIdFromKey_Result1 after awaiting.
        ''' </summary>
        Public Function GetRecIdFromKeyAsync(ByVal Key As String) As System.Threading.Tasks.Task(Of GetRecIdFromKey_Result)
            Dim inValue As GetRecIdFromKey = New GetRecIdFromKey()
            inValue.Key = Key
            Return CType(Me,BB_GetInvoiceItems_Port).GetRecIdFromKeyAsync(inValue)
        End Function
    End Class
End Namespace

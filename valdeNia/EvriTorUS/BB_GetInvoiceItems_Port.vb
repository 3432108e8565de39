' Defines the XML data types and the WCF client for a remote page service that reads invoice item
' records. BB_GetInvoiceItems carries one record and BB_GetInvoiceItems_Filter carries one filter
' condition. Both are mapped to XML by the XmlSerializer in the namespace named on their XmlType
' attribute, and both report every property assignment through INotifyPropertyChanged.
' BB_GetInvoiceItems_PortClient offers two layers for each operation: hidden members that
' implement BB_GetInvoiceItems_Port by handing a request wrapper straight to the channel, and
' public overloads that build that wrapper from plain arguments and call back through the
' interface. Data flows from the caller's arguments into a request object, over the channel, and
' back as a result wrapper, whose payload the synchronous overloads unpack.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.ServiceModel

Namespace EvriTorUS

    ''' <summary>
    ''' Holds one invoice item record as exchanged with the service. Element order on the wire
    ''' follows the Order values 0 to 17 on the properties. Once one member has an Order, the
    ''' XmlSerializer requires one on every serialized member, so a new property needs its own
    ''' Order, placed where the service schema expects that element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems")>  _
    Public Class BB_GetInvoiceItems
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        Private keyField As String

        Private document_NoField As String

        Private amountField As Decimal

        ''' <summary>
        ''' Value-type fields such as Amount cannot be Nothing, so each has a companion flag. By the
        ''' XmlSerializer's XSpecified convention, the flag decides whether the element is written,
        ''' and the serializer sets it to True when the element is read back. String fields need no
        ''' flag because a Nothing string is simply left out.
        ''' </summary>
        Private amountFieldSpecified As Boolean

        Private grossAmountField As Decimal

        Private grossAmountFieldSpecified As Boolean

        Private original_Pmt_Disc_PossibleField As Decimal

        Private original_Pmt_Disc_PossibleFieldSpecified As Boolean

        Private pmt_Discount_DateField As Date

        Private pmt_Discount_DateFieldSpecified As Boolean

        Private currency_CodeField As String

        Private due_DateField As Date

        Private due_DateFieldSpecified As Boolean

        Private customer_NoField As String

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

        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Key() As String
            Get
                Return Me.keyField
            End Get
            Set(ByVal value As String)
                Me.keyField = value
                ' Every setter raises PropertyChanged with the property name as a literal string,
                ' so renaming a property means changing this literal too; otherwise bound
                ' listeners keep watching the old name. The event fires even when the new value
                ' equals the old one.
                Me.RaisePropertyChanged("Key")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Document_No() As String
            Get
                Return Me.document_NoField
            End Get
            Set(ByVal value As String)
                Me.document_NoField = value
                Me.RaisePropertyChanged("Document_No")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property Amount() As Decimal
            Get
                Return Me.amountField
            End Get
            Set(ByVal value As Decimal)
                ' Assigning Amount leaves AmountSpecified untouched. With Amount = 12.50 but
                ' AmountSpecified still False, no Amount element is sent and the service sees the
                ' field as absent, so callers must set both.
                Me.amountField = value
                Me.RaisePropertyChanged("Amount")
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this flag off the wire. The serializer links it to Amount only through
        ''' the Amount plus Specified naming pattern, so renaming either property silently breaks
        ''' that link.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property AmountSpecified() As Boolean
            Get
                Return Me.amountFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.amountFieldSpecified = value
                Me.RaisePropertyChanged("AmountSpecified")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property GrossAmount() As Decimal
            Get
                Return Me.grossAmountField
            End Get
            Set(ByVal value As Decimal)
                Me.grossAmountField = value
                Me.RaisePropertyChanged("GrossAmount")
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property GrossAmountSpecified() As Boolean
            Get
                Return Me.grossAmountFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.grossAmountFieldSpecified = value
                Me.RaisePropertyChanged("GrossAmountSpecified")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property Original_Pmt_Disc_Possible() As Decimal
            Get
                Return Me.original_Pmt_Disc_PossibleField
            End Get
            Set(ByVal value As Decimal)
                Me.original_Pmt_Disc_PossibleField = value
                Me.RaisePropertyChanged("Original_Pmt_Disc_Possible")
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property Original_Pmt_Disc_PossibleSpecified() As Boolean
            Get
                Return Me.original_Pmt_Disc_PossibleFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.original_Pmt_Disc_PossibleFieldSpecified = value
                Me.RaisePropertyChanged("Original_Pmt_Disc_PossibleSpecified")
            End Set
        End Property

        ''' <summary>
        ''' DataType date makes the serializer write only the calendar part, as yyyy-MM-dd. Any time
        ''' of day held in the Date value is dropped on send and does not come back.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date", Order:=5)>  _
        Public Property Pmt_Discount_Date() As Date
            Get
                Return Me.pmt_Discount_DateField
            End Get
            Set(ByVal value As Date)
                Me.pmt_Discount_DateField = value
                Me.RaisePropertyChanged("Pmt_Discount_Date")
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property Pmt_Discount_DateSpecified() As Boolean
            Get
                Return Me.pmt_Discount_DateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.pmt_Discount_DateFieldSpecified = value
                Me.RaisePropertyChanged("Pmt_Discount_DateSpecified")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property Currency_Code() As String
            Get
                Return Me.currency_CodeField
            End Get
            Set(ByVal value As String)
                Me.currency_CodeField = value
                Me.RaisePropertyChanged("Currency_Code")
            End Set
        End Property

        ''' <summary>
        ''' Uses the same date-only mapping as Pmt_Discount_Date. An object that never had this
        ''' property assigned holds the default Date value, Date.MinValue, and it is sent only if
        ''' Due_DateSpecified is set to True.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date", Order:=7)>  _
        Public Property Due_Date() As Date
            Get
                Return Me.due_DateField
            End Get
            Set(ByVal value As Date)
                Me.due_DateField = value
                Me.RaisePropertyChanged("Due_Date")
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property Due_DateSpecified() As Boolean
            Get
                Return Me.due_DateFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.due_DateFieldSpecified = value
                Me.RaisePropertyChanged("Due_DateSpecified")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=8)>  _
        Public Property Customer_No() As String
            Get
                Return Me.customer_NoField
            End Get
            Set(ByVal value As String)
                Me.customer_NoField = value
                Me.RaisePropertyChanged("Customer_No")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=9)>  _
        Public Property Open() As Boolean
            Get
                Return Me.openField
            End Get
            Set(ByVal value As Boolean)
                Me.openField = value
                Me.RaisePropertyChanged("Open")
            End Set
        End Property

        ''' <summary>
        ''' Because Open is a Boolean, an explicit False and a missing element look the same through
        ''' Open alone; after deserialization, OpenSpecified tells which of the two arrived.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property OpenSpecified() As Boolean
            Get
                Return Me.openFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.openFieldSpecified = value
                Me.RaisePropertyChanged("OpenSpecified")
            End Set
        End Property

        ''' <summary>
        ''' The string properties from here through YourReference have no Specified partner.
        ''' Assigning Nothing to any of them leaves its element out of the message.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=10)>  _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
                Me.RaisePropertyChanged("Name")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=11)>  _
        Public Property Address() As String
            Get
                Return Me.addressField
            End Get
            Set(ByVal value As String)
                Me.addressField = value
                Me.RaisePropertyChanged("Address")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=12)>  _
        Public Property PostCode() As String
            Get
                Return Me.postCodeField
            End Get
            Set(ByVal value As String)
                Me.postCodeField = value
                Me.RaisePropertyChanged("PostCode")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=13)>  _
        Public Property City() As String
            Get
                Return Me.cityField
            End Get
            Set(ByVal value As String)
                Me.cityField = value
                Me.RaisePropertyChanged("City")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=14)>  _
        Public Property MatchID() As String
            Get
                Return Me.matchIDField
            End Get
            Set(ByVal value As String)
                Me.matchIDField = value
                Me.RaisePropertyChanged("MatchID")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=15)>  _
        Public Property ExternalDocumentNo() As String
            Get
                Return Me.externalDocumentNoField
            End Get
            Set(ByVal value As String)
                Me.externalDocumentNoField = value
                Me.RaisePropertyChanged("ExternalDocumentNo")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=16)>  _
        Public Property GlobalDimension1() As String
            Get
                Return Me.globalDimension1Field
            End Get
            Set(ByVal value As String)
                Me.globalDimension1Field = value
                Me.RaisePropertyChanged("GlobalDimension1")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=17)>  _
        Public Property YourReference() As String
            Get
                Return Me.yourReferenceField
            End Get
            Set(ByVal value As String)
                Me.yourReferenceField = value
                Me.RaisePropertyChanged("YourReference")
            End Set
        End Property

        ''' <summary>
        ''' Declared as a VB event, so RaiseEvent does nothing when no handler is attached. Handlers
        ''' run synchronously inside the setter, after the field already holds the new value.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Protected so derived classes can raise notifications for their own properties. The name
        ''' passed here is what listeners compare against.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Describes one filter condition as a field selector followed by a criteria string, serialized
    ''' in that order. Both values are sent as given; nothing here checks the criteria text against
    ''' the chosen field.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems")>  _
    Public Class BB_GetInvoiceItems_Filter
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        Private fieldField As BB_GetInvoiceItems_Fields

        Private criteriaField As String

        ''' <summary>
        ''' The brackets only escape the identifier in VB. The XML element and the notification name
        ''' are both plain Field.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property [Field]() As BB_GetInvoiceItems_Fields
            Get
                Return Me.fieldField
            End Get
            Set(ByVal value As BB_GetInvoiceItems_Fields)
                Me.fieldField = value
                Me.RaisePropertyChanged("Field")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Criteria() As String
            Get
                Return Me.criteriaField
            End Get
            Set(ByVal value As String)
                Me.criteriaField = value
                Me.RaisePropertyChanged("Criteria")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Works the same as the notification helper in BB_GetInvoiceItems. The two classes share
        ''' no base class, so each keeps its own copy.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class


    ''' <summary>
    ''' Das Proxy Objekt 
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
    <System.Diagnostics.DebuggerStepThroughAttribute()>
    Public Class BB_GetInvoiceItems_PortClient
        Inherits System.ServiceModel.ClientBase(Of BB_GetInvoiceItems_Port)
        Implements BB_GetInvoiceItems_Port

        ''' <summary>
        ''' Wraps a ClientBase channel for the BB_GetInvoiceItems_Port contract. This parameterless
        ''' form reads the endpoint for the contract from application configuration. The other forms
        ''' pick an endpoint by configuration name, optionally replacing its address, or take a
        ''' binding and an address directly without any configuration. No request is sent until an
        ''' operation is called.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' ClientBase turns the string into an EndpointAddress, which replaces the address found in
        ''' the named configuration entry.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Hidden from IntelliSense by EditorBrowsable Advanced, this is the interface
        ''' implementation that the plain ReadByRecId overload reaches through its cast. It hands
        ''' the request wrapper unchanged to the channel, so a fault from the service surfaces here
        ''' as an exception from the channel call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Function EvriTorUS_BB_GetInvoiceItems_Port_ReadByRecId(ByVal request As ReadByRecId) As ReadByRecId_Result Implements BB_GetInvoiceItems_Port.ReadByRecId
            Return MyBase.Channel.ReadByRecId(request)
        End Function

        ''' <summary>
        ''' Wraps recId in a ReadByRecId request and calls through the interface cast. The call
        ''' lands in the method above, because that method implements
        ''' BB_GetInvoiceItems_Port.ReadByRecId. Only the BB_GetInvoiceItems payload is returned, so
        ''' whatever the result wrapper carries there, including Nothing, is what the caller
        ''' receives.
        ''' </summary>
        Public Function ReadByRecId(ByVal recId As String) As BB_GetInvoiceItems
            Dim inValue As ReadByRecId = New ReadByRecId()
            inValue.recId = recId
            Dim retVal As ReadByRecId_Result = CType(Me, BB_GetInvoiceItems_Port).ReadByRecId(inValue)
            Return retVal.BB_GetInvoiceItems
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Function EvriTorUS_BB_GetInvoiceItems_Port_ReadByRecIdAsync(ByVal request As ReadByRecId) As System.Threading.Tasks.Task(Of ReadByRecId_Result) Implements BB_GetInvoiceItems_Port.ReadByRecIdAsync
            Return MyBase.Channel.ReadByRecIdAsync(request)
        End Function

        ''' <summary>
        ''' Unlike the synchronous overload, this returns a task of the whole ReadByRecId_Result, so
        ''' awaiting code must still read its BB_GetInvoiceItems member. The task is returned
        ''' without being awaited here.
        ''' </summary>
        Public Function ReadByRecIdAsync(ByVal recId As String) As System.Threading.Tasks.Task(Of ReadByRecId_Result)
            Dim inValue As ReadByRecId = New ReadByRecId()
            inValue.recId = recId
            Return CType(Me, BB_GetInvoiceItems_Port).ReadByRecIdAsync(inValue)
        End Function

        ''' <summary>
        ''' Here the implementing method keeps the plain name ReadMultiple, so it overloads the
        ''' convenience form below. The compiler tells the two apart by their parameter lists.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Function ReadMultiple(ByVal request As ReadMultiple) As ReadMultiple_Result Implements BB_GetInvoiceItems_Port.ReadMultiple
            Return MyBase.Channel.ReadMultiple(request)
        End Function

        ''' <summary>
        ''' Copies filter, bookmarkKey and setSize into the request unchanged and with no checks, so
        ''' a Nothing filter array or a zero or negative setSize goes to the service as is. For
        ''' example, passing a one-element filter array, Nothing and 50 sends one filter, no
        ''' bookmark and a set size of 50 in a single request. The array returned is the
        ''' ReadMultiple_Result1 member of the reply.
        ''' </summary>
        Public Function ReadMultiple(ByVal filter() As BB_GetInvoiceItems_Filter, ByVal bookmarkKey As String, ByVal setSize As Integer) As BB_GetInvoiceItems()
            Dim inValue As ReadMultiple = New ReadMultiple()
            inValue.filter = filter
            inValue.bookmarkKey = bookmarkKey
            inValue.setSize = setSize
            Dim retVal As ReadMultiple_Result = CType(Me, BB_GetInvoiceItems_Port).ReadMultiple(inValue)
            Return retVal.ReadMultiple_Result1
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Function ReadMultipleAsync(ByVal request As ReadMultiple) As System.Threading.Tasks.Task(Of ReadMultiple_Result) Implements BB_GetInvoiceItems_Port.ReadMultipleAsync
            Return MyBase.Channel.ReadMultipleAsync(request)
        End Function

        ''' <summary>
        ''' Copies the arguments the same way as the synchronous ReadMultiple, but the task yields
        ''' the whole ReadMultiple_Result rather than the unpacked array.
        ''' </summary>
        Public Function ReadMultipleAsync(ByVal filter() As BB_GetInvoiceItems_Filter, ByVal bookmarkKey As String, ByVal setSize As Integer) As System.Threading.Tasks.Task(Of ReadMultiple_Result)
            Dim inValue As ReadMultiple = New ReadMultiple()
            inValue.filter = filter
            inValue.bookmarkKey = bookmarkKey
            inValue.setSize = setSize
            Return CType(Me, BB_GetInvoiceItems_Port).ReadMultipleAsync(inValue)
        End Function

        ''' <summary>
        ''' Like the other hidden members, this passes the IsUpdated wrapper straight to the
        ''' channel. It is reached from the public IsUpdated overload through the interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Function EvriTorUS_BB_GetInvoiceItems_Port_IsUpdated(ByVal request As IsUpdated) As IsUpdated_Result Implements BB_GetInvoiceItems_Port.IsUpdated
            Return MyBase.Channel.IsUpdated(request)
        End Function

        ''' <summary>
        ''' Sends Key in an IsUpdated request and returns the Boolean IsUpdated_Result1 member of
        ''' the reply. The string is not checked, so a Nothing key is left for the service to
        ''' handle.
        ''' </summary>
        Public Function IsUpdated(ByVal Key As String) As Boolean
            Dim inValue As IsUpdated = New IsUpdated()
            inValue.Key = Key
            Dim retVal As IsUpdated_Result = CType(Me, BB_GetInvoiceItems_Port).IsUpdated(inValue)
            Return retVal.IsUpdated_Result1
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Function EvriTorUS_BB_GetInvoiceItems_Port_IsUpdatedAsync(ByVal request As IsUpdated) As System.Threading.Tasks.Task(Of IsUpdated_Result) Implements BB_GetInvoiceItems_Port.IsUpdatedAsync
            Return MyBase.Channel.IsUpdatedAsync(request)
        End Function

        ''' <summary>
        ''' Returns the task of the whole IsUpdated_Result; the Boolean answer is its
        ''' IsUpdated_Result1 member.
        ''' </summary>
        Public Function IsUpdatedAsync(ByVal Key As String) As System.Threading.Tasks.Task(Of IsUpdated_Result)
            Dim inValue As IsUpdated = New IsUpdated()
            inValue.Key = Key
            Return CType(Me, BB_GetInvoiceItems_Port).IsUpdatedAsync(inValue)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Function EvriTorUS_BB_GetInvoiceItems_Port_GetRecIdFromKey(ByVal request As GetRecIdFromKey) As GetRecIdFromKey_Result Implements BB_GetInvoiceItems_Port.GetRecIdFromKey
            Return MyBase.Channel.GetRecIdFromKey(request)
        End Function

        ''' <summary>
        ''' Sends Key in a GetRecIdFromKey request and returns the string held in the
        ''' GetRecIdFromKey_Result1 member of the reply.
        ''' </summary>
        Public Function GetRecIdFromKey(ByVal Key As String) As String
            Dim inValue As GetRecIdFromKey = New GetRecIdFromKey()
            inValue.Key = Key
            Dim retVal As GetRecIdFromKey_Result = CType(Me, BB_GetInvoiceItems_Port).GetRecIdFromKey(inValue)
            Return retVal.GetRecIdFromKey_Result1
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
        Public Function EvriTorUS_BB_GetInvoiceItems_Port_GetRecIdFromKeyAsync(ByVal request As GetRecIdFromKey) As System.Threading.Tasks.Task(Of GetRecIdFromKey_Result) Implements BB_GetInvoiceItems_Port.GetRecIdFromKeyAsync
            Return MyBase.Channel.GetRecIdFromKeyAsync(request)
        End Function

        ''' <summary>
        ''' This asynchronous counterpart returns the task of the whole GetRecIdFromKey_Result. As
        ''' with the other Async overloads, the request object is built synchronously before the
        ''' channel call, so only the service call itself runs asynchronously.
        ''' </summary>
        Public Function GetRecIdFromKeyAsync(ByVal Key As String) As System.Threading.Tasks.Task(Of GetRecIdFromKey_Result)
            Dim inValue As GetRecIdFromKey = New GetRecIdFromKey()
            inValue.Key = Key
            Return CType(Me, BB_GetInvoiceItems_Port).GetRecIdFromKeyAsync(inValue)
        End Function
    End Class
End Namespace

' Defines four serializable data contracts that nest into one save request: a balance-account
' record holds an array of debtor-account records, each debtor account holds an array of payment
' records, and each payment holds an array of settle records. Every class pairs private backing
' fields with DataMember properties, so the data contract serializer reads and writes them by
' property name. The Serializable attribute together with the OptionalField fields lets
' field-based formatters load streams that lack some fields. Each setter stores a new value and
' raises PropertyChanged only when the value differs, so bound views refresh only on real changes.
' Each class also keeps unrecognised XML in ExtensionData so that it survives a read-and-write
' round trip.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Namespace Gardavex
    <Serializable(),
     DebuggerStepThrough(),
     System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0"),
     DataContract(Name:="BabelBalanceAccountSaveDto", [Namespace]:="http://schemas.datacontract.org/2004/07/Gardavex.ServiceContracts")>
    Partial Public Class BabelBalanceAccountSaveDto
        Inherits Object
        Implements IExtensibleDataObject, INotifyPropertyChanged

        ''' <summary>
        ''' Field-based formatters skip this field, so extension data travels only through the data
        ''' contract serializer, which reaches it through the ExtensionData property.
        ''' </summary>
        <NonSerialized()>
        Private extensionDataField As ExtensionDataObject
        ''' <summary>
        ''' OptionalField lets a field-based formatter read an older stream that lacks this field.
        ''' The field is then left at its default (Nothing, 0, False or Date.MinValue) instead of
        ''' failing.
        ''' </summary>
        <OptionalField()>
        Private AccountField As String
        <OptionalField()>
        Private AmountField As Decimal
        <OptionalField()>
        Private BookDateField As Date
        ''' <summary>
        ''' Child records of this balance account. The field is Nothing until it is assigned or
        ''' deserialized, so callers must check it before iterating.
        ''' </summary>
        <OptionalField()>
        Private DebtorAccountsField() As BabelDebtorAccountSaveDto
        ''' <summary>
        ''' Unlike BookDateField and ValueDateField, this field is nullable, so an unset value stays
        ''' Nothing instead of becoming Date.MinValue.
        ''' </summary>
        <OptionalField()>
        Private ProcessedDateTimeField As System.Nullable(Of Date)
        <OptionalField()>
        Private ReferenceField As String
        <OptionalField()>
        Private ValueDateField As Date

        ''' <summary>
        ''' Holds elements the serializer read but found no member for. The setter raises no
        ''' PropertyChanged, and replacing or clearing the object drops that data on the next write.
        ''' </summary>
        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' With no Name or Order given, the element name is the property name and members are
        ''' written in alphabetical order. No member is IsRequired, so an absent element leaves the
        ''' field at its default.
        ''' </summary>
        <DataMember()>
        Public Property Account() As String
            Get
                Return Me.AccountField
            End Get
            Set
                ' Strings are compared by reference, not by content. Assigning a different String
                ' instance with the same text still stores it and raises PropertyChanged, while
                ' assigning the same instance does nothing.
                If (Object.ReferenceEquals(Me.AccountField, value) <> True) Then
                    Me.AccountField = value
                    Me.RaisePropertyChanged("Account")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Amount() As Decimal
            Get
                Return Me.AmountField
            End Get
            Set
                ' Decimal.Equals compares numeric value only, so setting 1.00 over a stored 1.0
                ' counts as no change. The field keeps 1.0 with its original scale and no event
                ' fires.
                If (Me.AmountField.Equals(value) <> True) Then
                    Me.AmountField = value
                    Me.RaisePropertyChanged("Amount")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property BookDate() As Date
            Get
                Return Me.BookDateField
            End Get
            Set
                ' Date.Equals compares ticks and ignores Kind. Assigning the same tick count
                ' tagged Utc over a Local value therefore leaves the old Kind in place and raises
                ' nothing.
                If (Me.BookDateField.Equals(value) <> True) Then
                    Me.BookDateField = value
                    Me.RaisePropertyChanged("BookDate")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property DebtorAccounts() As BabelDebtorAccountSaveDto()
            Get
                Return Me.DebtorAccountsField
            End Get
            Set
                ' Only a different array reference counts as a change, so replacing elements
                ' inside the current array raises no event. The getter hands out the stored array
                ' itself, so edits made through it change this object.
                If (Object.ReferenceEquals(Me.DebtorAccountsField, value) <> True) Then
                    Me.DebtorAccountsField = value
                    Me.RaisePropertyChanged("DebtorAccounts")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property ProcessedDateTime() As System.Nullable(Of Date)
            Get
                Return Me.ProcessedDateTimeField
            End Get
            Set
                ' Nullable.Equals treats two Nothing values as equal and otherwise compares the
                ' dates. Clearing an already empty value raises nothing, while setting Nothing
                ' over a date stores Nothing and raises the event.
                If (Me.ProcessedDateTimeField.Equals(value) <> True) Then
                    Me.ProcessedDateTimeField = value
                    Me.RaisePropertyChanged("ProcessedDateTime")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property Reference() As String
            Get
                Return Me.ReferenceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ReferenceField, value) <> True) Then
                    Me.ReferenceField = value
                    Me.RaisePropertyChanged("Reference")
                End If
            End Set
        End Property

        <DataMember()>
        Public Property ValueDate() As Date
            Get
                Return Me.ValueDateField
            End Get
            Set
                If (Me.ValueDateField.Equals(value) <> True) Then
                    Me.ValueDateField = value
                    Me.RaisePropertyChanged("ValueDate")
                End If
            End Set
        End Property

        ''' <summary>
        ''' VB backs this event with a hidden PropertyChangedEvent field, which RaisePropertyChanged
        ''' reads directly. Handlers run synchronously on the thread that runs the setter.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Copies the delegate first, so a handler removed by another thread between the check
            ' and the call cannot leave a null invocation.
            Dim handler As PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (handler IsNot Nothing) Then
                ' Each handler receives this instance as sender and the exact name string the
                ' setter passed. A renamed property needs its string updated too, or bindings stop
                ' refreshing.
                handler(Me, New PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    <System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute(Name:="BabelDebtorAccountSaveDto", [Namespace]:="http://schemas.datacontract.org/2004/07/Gardavex.ServiceContracts")> _
    Partial Public Class BabelDebtorAccountSaveDto
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Kept out of field-based serialization, the same as the balance-account record's
        ''' extension data.
        ''' </summary>
        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private AmountField As Decimal

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private BankReferenceField As String

        ''' <summary>
        ''' Integer ids have no unset state. A missing element deserializes to 0, which readers
        ''' cannot tell apart from an explicit 0.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private CreditorPartyIdField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private CustomerNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private DebtorPartyIdField As Integer

        ''' <summary>
        ''' Defaults to 0 when absent, like the other Integer ids in this class.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private MovedFromTransactionIdField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private PaymentIdField As String

        ''' <summary>
        ''' Next level of the nesting: the payments for this debtor account, each carrying its own
        ''' settle records.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private PaymentsField() As BabelPaymentSaveDto

        ''' <summary>
        ''' Browsable(False) hides ExtensionData from property grids and designer views. The
        ''' balance-account class has no such attribute on its ExtensionData.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Amount() As Decimal
            Get
                Return Me.AmountField
            End Get
            Set
                If (Me.AmountField.Equals(value) <> True) Then
                    Me.AmountField = value
                    Me.RaisePropertyChanged("Amount")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property BankReference() As String
            Get
                Return Me.BankReferenceField
            End Get
            Set
                ' ReferenceEquals(Nothing, Nothing) is True, so clearing an already cleared
                ' reference raises nothing. Switching from Nothing to any string counts as a
                ' change.
                If (Object.ReferenceEquals(Me.BankReferenceField, value) <> True) Then
                    Me.BankReferenceField = value
                    Me.RaisePropertyChanged("BankReference")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property CreditorPartyId() As Integer
            Get
                Return Me.CreditorPartyIdField
            End Get
            Set
                ' Int32.Equals compares values, so re-assigning the current id does nothing. For
                ' example, setting 5 over 5 raises nothing, while setting 5 over 0 stores it and
                ' raises one event.
                If (Me.CreditorPartyIdField.Equals(value) <> True) Then
                    Me.CreditorPartyIdField = value
                    Me.RaisePropertyChanged("CreditorPartyId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property CustomerNumber() As String
            Get
                Return Me.CustomerNumberField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CustomerNumberField, value) <> True) Then
                    Me.CustomerNumberField = value
                    Me.RaisePropertyChanged("CustomerNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property DebtorPartyId() As Integer
            Get
                Return Me.DebtorPartyIdField
            End Get
            Set
                If (Me.DebtorPartyIdField.Equals(value) <> True) Then
                    Me.DebtorPartyIdField = value
                    Me.RaisePropertyChanged("DebtorPartyId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property MovedFromTransactionId() As Integer
            Get
                Return Me.MovedFromTransactionIdField
            End Get
            Set
                If (Me.MovedFromTransactionIdField.Equals(value) <> True) Then
                    Me.MovedFromTransactionIdField = value
                    Me.RaisePropertyChanged("MovedFromTransactionId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property PaymentId() As String
            Get
                Return Me.PaymentIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PaymentIdField, value) <> True) Then
                    Me.PaymentIdField = value
                    Me.RaisePropertyChanged("PaymentId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Payments() As BabelPaymentSaveDto()
            Get
                Return Me.PaymentsField
            End Get
            Set
                ' Same reference rule as DebtorAccounts: an in-place edit of a payment element
                ' raises nothing at this level.
                If (Object.ReferenceEquals(Me.PaymentsField, value) <> True) Then
                    Me.PaymentsField = value
                    Me.RaisePropertyChanged("Payments")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Protected, so another partial part or a subclass can raise notifications for derived
        ''' values. Each class keeps its own copy, since the four classes share no base type beyond
        ''' Object.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim handler As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            ' Reads as Not (handler Is Nothing), because Is binds tighter than Not. It is the same
            ' test as IsNot in the balance-account class.
            If (Not (handler) Is Nothing) Then
                handler(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    <System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute(Name:="BabelPaymentSaveDto", [Namespace]:="http://schemas.datacontract.org/2004/07/Gardavex.ServiceContracts")> _
    Partial Public Class BabelPaymentSaveDto
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private AmountField As Decimal

        ''' <summary>
        ''' Nullable, so a payment can arrive with no case. Here Nothing stays distinct from 0,
        ''' unlike the Integer ids of the debtor account.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private CaseIdField As System.Nullable(Of Integer)

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private DescriptionField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private FromBankAccountNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private KidField As String

        ''' <summary>
        ''' Deepest level of the nesting: the settle records attached to this payment.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private SettlesField() As BabelSettleSaveDto

        ''' <summary>
        ''' Not nullable, so a missing element leaves Date.MinValue, which readers must treat as no
        ''' date given.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private VoucherDateField As Date

        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Amount() As Decimal
            Get
                Return Me.AmountField
            End Get
            Set
                If (Me.AmountField.Equals(value) <> True) Then
                    Me.AmountField = value
                    Me.RaisePropertyChanged("Amount")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property CaseId() As System.Nullable(Of Integer)
            Get
                Return Me.CaseIdField
            End Get
            Set
                ' Setting 7 over Nothing finds the two unequal, stores 7 and raises CaseId.
                ' Setting 7 again then raises nothing.
                If (Me.CaseIdField.Equals(value) <> True) Then
                    Me.CaseIdField = value
                    Me.RaisePropertyChanged("CaseId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Description() As String
            Get
                Return Me.DescriptionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DescriptionField, value) <> True) Then
                    Me.DescriptionField = value
                    Me.RaisePropertyChanged("Description")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property FromBankAccountNumber() As String
            Get
                Return Me.FromBankAccountNumberField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FromBankAccountNumberField, value) <> True) Then
                    Me.FromBankAccountNumberField = value
                    Me.RaisePropertyChanged("FromBankAccountNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Kid() As String
            Get
                Return Me.KidField
            End Get
            Set
                If (Object.ReferenceEquals(Me.KidField, value) <> True) Then
                    Me.KidField = value
                    Me.RaisePropertyChanged("Kid")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Settles() As BabelSettleSaveDto()
            Get
                Return Me.SettlesField
            End Get
            Set
                ' Only a new array reference raises Settles. Adding settle records means building
                ' a new array and assigning it.
                If (Object.ReferenceEquals(Me.SettlesField, value) <> True) Then
                    Me.SettlesField = value
                    Me.RaisePropertyChanged("Settles")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property VoucherDate() As Date
            Get
                Return Me.VoucherDateField
            End Get
            Set
                If (Me.VoucherDateField.Equals(value) <> True) Then
                    Me.VoucherDateField = value
                    Me.RaisePropertyChanged("VoucherDate")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim handler As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (handler) Is Nothing) Then
                handler(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class

    <System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute(Name:="BabelSettleSaveDto", [Namespace]:="http://schemas.datacontract.org/2004/07/Gardavex.ServiceContracts")> _
    Partial Public Class BabelSettleSaveDto
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private AmountField As Decimal

        ''' <summary>
        ''' Booleans default to False when absent, so a sender that omits this element gets the same
        ''' result as one that sends False.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private DoSettleOnTwoExistingTransactionsField As Boolean

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ExcludeFromTotalSumField As Boolean

        ''' <summary>
        ''' Defaults to 0 when absent, as does SettleTransactionIdField.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private ExistingCreditTransactionIdField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private IsReminderField As Boolean

        ''' <summary>
        ''' The wire element name is taken from the property spelling exactly, so renaming the
        ''' property or its notification string changes the contract.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private MoveToDebtorCustmerNumberField As String

        ''' <summary>
        ''' Carried as a bare Integer. No range or set of allowed values is checked here, so any
        ''' Integer is stored as given.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private RestAmountTypeField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private SettleTransactionIdField As Integer

        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Amount() As Decimal
            Get
                Return Me.AmountField
            End Get
            Set
                If (Me.AmountField.Equals(value) <> True) Then
                    Me.AmountField = value
                    Me.RaisePropertyChanged("Amount")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property DoSettleOnTwoExistingTransactions() As Boolean
            Get
                Return Me.DoSettleOnTwoExistingTransactionsField
            End Get
            Set
                ' Toggling from False to True stores the value and raises one event. Assigning
                ' True again is ignored.
                If (Me.DoSettleOnTwoExistingTransactionsField.Equals(value) <> True) Then
                    Me.DoSettleOnTwoExistingTransactionsField = value
                    Me.RaisePropertyChanged("DoSettleOnTwoExistingTransactions")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ExcludeFromTotalSum() As Boolean
            Get
                Return Me.ExcludeFromTotalSumField
            End Get
            Set
                If (Me.ExcludeFromTotalSumField.Equals(value) <> True) Then
                    Me.ExcludeFromTotalSumField = value
                    Me.RaisePropertyChanged("ExcludeFromTotalSum")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property ExistingCreditTransactionId() As Integer
            Get
                Return Me.ExistingCreditTransactionIdField
            End Get
            Set
                If (Me.ExistingCreditTransactionIdField.Equals(value) <> True) Then
                    Me.ExistingCreditTransactionIdField = value
                    Me.RaisePropertyChanged("ExistingCreditTransactionId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property IsReminder() As Boolean
            Get
                Return Me.IsReminderField
            End Get
            Set
                If (Me.IsReminderField.Equals(value) <> True) Then
                    Me.IsReminderField = value
                    Me.RaisePropertyChanged("IsReminder")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property MoveToDebtorCustmerNumber() As String
            Get
                Return Me.MoveToDebtorCustmerNumberField
            End Get
            Set
                If (Object.ReferenceEquals(Me.MoveToDebtorCustmerNumberField, value) <> True) Then
                    Me.MoveToDebtorCustmerNumberField = value
                    Me.RaisePropertyChanged("MoveToDebtorCustmerNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property RestAmountType() As Integer
            Get
                Return Me.RestAmountTypeField
            End Get
            Set
                ' Any different Integer, including a negative one, is stored and announced,
                ' because only equality is tested.
                If (Me.RestAmountTypeField.Equals(value) <> True) Then
                    Me.RestAmountTypeField = value
                    Me.RaisePropertyChanged("RestAmountType")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property SettleTransactionId() As Integer
            Get
                Return Me.SettleTransactionIdField
            End Get
            Set
                If (Me.SettleTransactionIdField.Equals(value) <> True) Then
                    Me.SettleTransactionIdField = value
                    Me.RaisePropertyChanged("SettleTransactionId")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Reads the hidden event field into a local variable before the null test, the same as
            ' in the other three classes.
            Dim handler As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (handler) Is Nothing) Then
                ' An exception thrown by a handler propagates out of the setter after the field
                ' has already been updated, so the new value stays stored.
                handler(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
End Namespace

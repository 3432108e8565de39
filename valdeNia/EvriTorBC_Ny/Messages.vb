Namespace EvriTorBC_Ny

    ' The request and result messages of the bb_getinvoiceitems page service, in the form that
    ' BB_GetInvoiceItems_PortClient builds and reads them.

    <System.ServiceModel.MessageContractAttribute(WrapperName:="ReadByRecId", WrapperNamespace:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", IsWrapped:=True)>
    Public Class ReadByRecId
        ''' <summary>
        ''' IsWrapped puts this single body part inside a ReadByRecId element, so on the wire recId
        ''' is a child element in the same page namespace as the wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", Order:=0)>
        Public recId As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="ReadByRecId_Result", WrapperNamespace:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", IsWrapped:=True)>
    Public Class ReadByRecId_Result
        ''' <summary>
        ''' Under XmlSerializer, IsNullable makes a Nothing record go out as an element marked
        ''' xsi:nil instead of being left out. A nil element read back gives Nothing here, so
        ''' callers must test for Nothing before using the record.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", Order:=0), System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public BB_GetInvoiceItems As BB_GetInvoiceItems
    End Class

    ''' <summary>
    ''' The Order values 0, 1 and 2 fix the element sequence inside the wrapper as filter, then
    ''' bookmarkKey, then setSize, so changing them reorders the request.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(WrapperName:="ReadMultiple", WrapperNamespace:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", IsWrapped:=True)>
    Public Class ReadMultiple
        ''' <summary>
        ''' XmlElement makes the array flat. Each filter becomes its own sibling filter element with
        ''' no enclosing array element, so two filters give two filter elements, and an empty or
        ''' Nothing array gives none.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", Order:=0), System.Xml.Serialization.XmlElementAttribute("filter")>
        Public filter() As BB_GetInvoiceItems_Filter
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", Order:=1)>
        Public bookmarkKey As String
        ''' <summary>
        ''' setSize is a value type, so it is always written, and leaving it unset sends 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", Order:=2)>
        Public setSize As Integer
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="ReadMultiple_Result", WrapperNamespace:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", IsWrapped:=True)>
    Public Class ReadMultiple_Result
        ''' <summary>
        ''' The wire name is ReadMultiple_Result while the field is ReadMultiple_Result1.
        ''' XmlArrayItem makes this one enclosing element holding one item element per record, and
        ''' IsNullable False means a Nothing item is not written as a nil element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ReadMultiple_Result", [Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", Order:=0), System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)>
        Public ReadMultiple_Result1() As BB_GetInvoiceItems
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="IsUpdated", WrapperNamespace:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", IsWrapped:=True)>
    Public Class IsUpdated
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", Order:=0)>
        Public Key As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="IsUpdated_Result", WrapperNamespace:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", IsWrapped:=True)>
    Public Class IsUpdated_Result
        ''' <summary>
        ''' This is read from the element named IsUpdated_Result. As a Boolean, it stays False when
        ''' no value is read.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="IsUpdated_Result", [Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", Order:=0)>
        Public IsUpdated_Result1 As Boolean
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="GetRecIdFromKey", WrapperNamespace:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", IsWrapped:=True)>
    Public Class GetRecIdFromKey
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", Order:=0)>
        Public Key As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="GetRecIdFromKey_Result", WrapperNamespace:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", IsWrapped:=True)>
    Public Class GetRecIdFromKey_Result
        ''' <summary>
        ''' The string result comes from the GetRecIdFromKey_Result element, so renaming the field
        ''' alone leaves the wire name unchanged.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetRecIdFromKey_Result", [Namespace]:="urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems", Order:=0)>
        Public GetRecIdFromKey_Result1 As String
    End Class

End Namespace

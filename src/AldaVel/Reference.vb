' Defines three data-contract types that carry values to and from a service as XML: Challenge
' holds two strings, SMSOrder holds an order's scalar fields plus a list of SMSOrderItem and one
' SMSOrderDelivery, and SMSOrderDelivery holds contact, address and payment fields. Each type
' keeps its values in private backing fields and exposes them through properties whose setters
' raise PropertyChanged only when the stored value differs. The DataMember attributes fix each
' element's wire name, its place in the sequence, whether it must be present on read, and whether
' a default value is left out on write. Each type keeps any unrecognised incoming elements in
' ExtensionData, so they are written back out when the object is serialized again.
Option Strict On
Option Explicit On

Imports System.Runtime.Serialization

Namespace AldaVel

    ''' <summary>
    ''' The data contract name and namespace, not the class name, decide the XML element names the
    ''' serializer reads and writes, so renaming the class leaves the wire format unchanged.
    ''' DebuggerStepThrough makes the debugger step over these accessors. Serializable lets
    ''' field-based formatters handle the type alongside the data contract serializer.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Challenge", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Friend Class Challenge
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Marked NonSerialized so field-based formatters skip it; it is filled only by the data
        ''' contract serializer through the ExtensionData property.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets a field-based formatter read a stream that lacks this field without
        ''' failing, leaving it Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private NonceField As String

        ''' <summary>
        ''' Backs the member that appears on the wire as "Challenge", even though the property is
        ''' named ChallengeMember.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ChallengeMemberField As String

        ''' <summary>
        ''' Hidden from property grids. During deserialization the serializer stores unknown
        ''' elements here, and on serialization it writes them back, so data from a newer contract
        ''' is not silently dropped when an object is read and then sent on.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' Has no Order, so it is written before the ordered member. With EmitDefaultValue false, a
        ''' Nothing value produces no element at all rather than an empty or nil one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
        Friend Property Nonce() As String
            Get
                Return Me.NonceField
            End Get
            Set
                ' The comparison is by reference, not by text: if the field holds "abc" and a
                ' separately built string "abc" is assigned, ReferenceEquals is False, so the
                ' field is replaced and PropertyChanged still fires. Assigning the very same
                ' instance, or Nothing when the field is already Nothing, raises nothing.
                If (Object.ReferenceEquals(Me.NonceField, value) <> true) Then
                    Me.NonceField = value
                    Me.RaisePropertyChanged("Nonce")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Name maps the property to the element "Challenge", and Order 1 places it after Nonce.
        ''' Code that listens for PropertyChanged must use the property name "ChallengeMember", not
        ''' the wire name.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Name:="Challenge", Order:=1)>  _
        Friend Property ChallengeMember() As String
            Get
                Return Me.ChallengeMemberField
            End Get
            Set
                ' Same reference check as Nonce: an equal but distinct string instance still
                ' counts as a change and raises the event.
                If (Object.ReferenceEquals(Me.ChallengeMemberField, value) <> true) Then
                    Me.ChallengeMemberField = value
                    Me.RaisePropertyChanged("ChallengeMember")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Declared to satisfy INotifyPropertyChanged; handlers receive the property name, not the
        ''' XML element name.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Protected so derived types can raise the event for their own members. RaiseEvent does
        ''' nothing when no handler is attached, so setters need no null check.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' A new PropertyChangedEventArgs is allocated per change and is sent with this
            ' instance as the sender.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Same contract namespace as Challenge and SMSOrderDelivery, which lets an SMSOrderDelivery
    ''' element nest inside an SMSOrder without namespace mismatches.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SMSOrder", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Friend Class SMSOrder
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Skipped by field-based formatters; only the data contract serializer uses it, through
        ''' ExtensionData.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' Value-type fields without OptionalField must be present when a field-based formatter
        ''' reads an older stream; the string and reference fields below carry OptionalField
        ''' instead.
        ''' </summary>
        Private OrderIDField As Integer

        Private EmployeeIDField As Integer

        Private CustomerIDField As Integer

        ''' <summary>
        ''' Nullable so the wire value can be nil; the data member is still IsRequired, so the
        ''' element must appear even when it has no value.
        ''' </summary>
        Private SalesRepIDField As System.Nullable(Of Integer)

        ''' <summary>
        ''' An unset DateTime holds DateTime.MinValue, and because this member is IsRequired with
        ''' default emission, that minimum value is written out rather than omitted.
        ''' </summary>
        Private OrderDateField As System.DateTime

        ''' <summary>
        ''' Strings in this class are OptionalField and EmitDefaultValue false, so a Nothing value
        ''' is left out both from field-based streams and from XML.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OrderNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OrderNoteField As String

        ''' <summary>
        ''' Like OrderDate, an unassigned value is written as DateTime.MinValue.
        ''' </summary>
        Private DespatchDateField As System.DateTime

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DeliveryInstructionsField As String

        Private UseSpecifiedPriceField As Boolean

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OrderSourceField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OrderCreationSourceField As String

        Private ActiveField As Boolean

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InvoiceNumberField As String

        ''' <summary>
        ''' The nullable members through FreightCompanyID are all IsRequired, so an incoming order
        ''' must include each element, at least as nil.
        ''' </summary>
        Private OrderLocationIDField As System.Nullable(Of Integer)

        Private IsPickupField As Boolean

        ''' <summary>
        ''' Nullable Decimal; the setter compares by value, as traced at OrderPickedTotalExTax.
        ''' </summary>
        Private OrderPickedTotalExTaxField As System.Nullable(Of Decimal)

        Private OrderPickedTotalIncTaxField As System.Nullable(Of Decimal)

        Private FreightCompanyIDField As System.Nullable(Of Integer)

        ''' <summary>
        ''' Holds a reference to a caller-owned list; the class neither creates nor copies it, so it
        ''' stays Nothing until assigned or deserialized.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OrderItemsField As System.Collections.Generic.List(Of SMSOrderItem)

        ''' <summary>
        ''' A single nested SMSOrderDelivery serialized inside the order element; Nothing means no
        ''' element is written.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DeliveryDetailsField As SMSOrderDelivery

        ''' <summary>
        ''' Unknown elements from a newer contract are kept here and written back on the next
        ''' serialization, preserving them across a read-then-write cycle.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' No Order is given, so this member is written first; EmployeeID through DeliveryDetails
        ''' follow in ascending Order from 1 to 20. IsRequired makes deserialization fail with a
        ''' SerializationException when the element is missing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Friend Property OrderID() As Integer
            Get
                Return Me.OrderIDField
            End Get
            Set
                ' Integer.Equals compares values, so assigning 7 when the field already holds 7
                ' stores nothing and raises no event.
                If (Me.OrderIDField.Equals(value) <> true) Then
                    Me.OrderIDField = value
                    Me.RaisePropertyChanged("OrderID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Order 1 puts this element right after OrderID; moving Order values changes the element
        ''' sequence on the wire, which the other side must match.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Friend Property EmployeeID() As Integer
            Get
                Return Me.EmployeeIDField
            End Get
            Set
                If (Me.EmployeeIDField.Equals(value) <> true) Then
                    Me.EmployeeIDField = value
                    Me.RaisePropertyChanged("EmployeeID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Friend Property CustomerID() As Integer
            Get
                Return Me.CustomerIDField
            End Get
            Set
                If (Me.CustomerIDField.Equals(value) <> true) Then
                    Me.CustomerIDField = value
                    Me.RaisePropertyChanged("CustomerID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' IsRequired with a Nullable type: a nil element is accepted and reads as Nothing, but an
        ''' absent element fails.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)>  _
        Friend Property SalesRepID() As System.Nullable(Of Integer)
            Get
                Return Me.SalesRepIDField
            End Get
            Set
                ' Nullable.Equals treats two Nothing values as equal and Nothing versus a value as
                ' different: the field is Nothing and 5 is assigned, so the event fires; the field
                ' is 5 and 5 is assigned, so it does not.
                If (Me.SalesRepIDField.Equals(value) <> true) Then
                    Me.SalesRepIDField = value
                    Me.RaisePropertyChanged("SalesRepID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required on read; with default emission an unassigned date is still written, as
        ''' DateTime.MinValue.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Friend Property OrderDate() As Date
            Get
                Return Me.OrderDateField
            End Get
            Set
                ' DateTime.Equals compares ticks only, so assigning the same instant with a
                ' different DateTimeKind is treated as no change and leaves the stored Kind as it
                ' was.
                If (Me.OrderDateField.Equals(value) <> true) Then
                    Me.OrderDateField = value
                    Me.RaisePropertyChanged("OrderDate")
                End If
            End Set
        End Property

        ''' <summary>
        ''' EmitDefaultValue false: when OrderNumber is Nothing, the OrderNumber element is skipped,
        ''' so the element at Order 5 may be absent from outgoing XML.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Friend Property OrderNumber() As String
            Get
                Return Me.OrderNumberField
            End Get
            Set
                ' Reference comparison, as for every string property here, so a rebuilt string
                ' with the same text raises PropertyChanged again.
                If (Object.ReferenceEquals(Me.OrderNumberField, value) <> true) Then
                    Me.OrderNumberField = value
                    Me.RaisePropertyChanged("OrderNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Friend Property OrderNote() As String
            Get
                Return Me.OrderNoteField
            End Get
            Set
                If (Object.ReferenceEquals(Me.OrderNoteField, value) <> true) Then
                    Me.OrderNoteField = value
                    Me.RaisePropertyChanged("OrderNote")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ordered between OrderNote and DeliveryInstructions; required on read and always written,
        ''' even when unset.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)>  _
        Friend Property DespatchDate() As Date
            Get
                Return Me.DespatchDateField
            End Get
            Set
                If (Me.DespatchDateField.Equals(value) <> true) Then
                    Me.DespatchDateField = value
                    Me.RaisePropertyChanged("DespatchDate")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Friend Property DeliveryInstructions() As String
            Get
                Return Me.DeliveryInstructionsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DeliveryInstructionsField, value) <> true) Then
                    Me.DeliveryInstructionsField = value
                    Me.RaisePropertyChanged("DeliveryInstructions")
                End If
            End Set
        End Property

        ''' <summary>
        ''' A required Boolean: False is written explicitly rather than omitted, so the receiver
        ''' always sees a value.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=9)>  _
        Friend Property UseSpecifiedPrice() As Boolean
            Get
                Return Me.UseSpecifiedPriceField
            End Get
            Set
                If (Me.UseSpecifiedPriceField.Equals(value) <> true) Then
                    Me.UseSpecifiedPriceField = value
                    Me.RaisePropertyChanged("UseSpecifiedPrice")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Friend Property OrderSource() As String
            Get
                Return Me.OrderSourceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.OrderSourceField, value) <> true) Then
                    Me.OrderSourceField = value
                    Me.RaisePropertyChanged("OrderSource")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Friend Property OrderCreationSource() As String
            Get
                Return Me.OrderCreationSourceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.OrderCreationSourceField, value) <> true) Then
                    Me.OrderCreationSourceField = value
                    Me.RaisePropertyChanged("OrderCreationSource")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required and always written, so an unset order goes out with Active as False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=12)>  _
        Friend Property Active() As Boolean
            Get
                Return Me.ActiveField
            End Get
            Set
                If (Me.ActiveField.Equals(value) <> true) Then
                    Me.ActiveField = value
                    Me.RaisePropertyChanged("Active")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=13)>  _
        Friend Property InvoiceNumber() As String
            Get
                Return Me.InvoiceNumberField
            End Get
            Set
                If (Object.ReferenceEquals(Me.InvoiceNumberField, value) <> true) Then
                    Me.InvoiceNumberField = value
                    Me.RaisePropertyChanged("InvoiceNumber")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required like the other nullable identifiers; the order of members 14 to 18 is fixed by
        ''' their Order values.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=14)>  _
        Friend Property OrderLocationID() As System.Nullable(Of Integer)
            Get
                Return Me.OrderLocationIDField
            End Get
            Set
                If (Me.OrderLocationIDField.Equals(value) <> true) Then
                    Me.OrderLocationIDField = value
                    Me.RaisePropertyChanged("OrderLocationID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=15)>  _
        Friend Property IsPickup() As Boolean
            Get
                Return Me.IsPickupField
            End Get
            Set
                If (Me.IsPickupField.Equals(value) <> true) Then
                    Me.IsPickupField = value
                    Me.RaisePropertyChanged("IsPickup")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required even when Nothing, in which case the element is written as nil.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=16)>  _
        Friend Property OrderPickedTotalExTax() As System.Nullable(Of Decimal)
            Get
                Return Me.OrderPickedTotalExTaxField
            End Get
            Set
                ' Decimal equality is by numeric value, so replacing 1.0 with 1.00 is treated as
                ' no change: the field keeps 1.0 and no event is raised, even though the scale
                ' differs.
                If (Me.OrderPickedTotalExTaxField.Equals(value) <> true) Then
                    Me.OrderPickedTotalExTaxField = value
                    Me.RaisePropertyChanged("OrderPickedTotalExTax")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored independently of OrderPickedTotalExTax; nothing in this class derives one total
        ''' from the other.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=17)>  _
        Friend Property OrderPickedTotalIncTax() As System.Nullable(Of Decimal)
            Get
                Return Me.OrderPickedTotalIncTaxField
            End Get
            Set
                If (Me.OrderPickedTotalIncTaxField.Equals(value) <> true) Then
                    Me.OrderPickedTotalIncTaxField = value
                    Me.RaisePropertyChanged("OrderPickedTotalIncTax")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=18)>  _
        Friend Property FreightCompanyID() As System.Nullable(Of Integer)
            Get
                Return Me.FreightCompanyIDField
            End Get
            Set
                If (Me.FreightCompanyIDField.Equals(value) <> true) Then
                    Me.FreightCompanyIDField = value
                    Me.RaisePropertyChanged("FreightCompanyID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' With EmitDefaultValue false, a Nothing list writes no element, while an empty list is
        ''' written as an empty element, so receivers can tell the two apart.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=19)>  _
        Friend Property OrderItems() As System.Collections.Generic.List(Of SMSOrderItem)
            Get
                Return Me.OrderItemsField
            End Get
            Set
                ' Only replacing the list object raises PropertyChanged; adding, removing or
                ' editing items inside the same list raises nothing here.
                If (Object.ReferenceEquals(Me.OrderItemsField, value) <> true) Then
                    Me.OrderItemsField = value
                    Me.RaisePropertyChanged("OrderItems")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Order 20 makes this the last element of the order; Nothing omits it entirely.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=20)>  _
        Friend Property DeliveryDetails() As SMSOrderDelivery
            Get
                Return Me.DeliveryDetailsField
            End Get
            Set
                ' Compares the object reference only, so changes made inside the existing
                ' SMSOrderDelivery do not raise this order's PropertyChanged; that object raises
                ' its own.
                If (Object.ReferenceEquals(Me.DeliveryDetailsField, value) <> true) Then
                    Me.DeliveryDetailsField = value
                    Me.RaisePropertyChanged("DeliveryDetails")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Fires once per effective change through the setters; deserialization writes the backing
        ''' fields directly, so it raises no events.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Protected to let derived types reuse it; with no subscribers, RaiseEvent is a no-op.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Serialized both as a stand-alone contract and nested under SMSOrder.DeliveryDetails, sharing
    ''' that class's XML namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SMSOrderDelivery", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Friend Class SMSOrderDelivery
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Kept out of field-based serialization; the data contract serializer reaches it through
        ''' ExtensionData.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' Nullable Long with no Order, so it is written first; IsRequired means an incoming
        ''' delivery element must contain it, possibly as nil.
        ''' </summary>
        Private OnlineOrderIDField As System.Nullable(Of Long)

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EmailField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CompanyNameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FirstNameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LastNameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Address1Field As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private Address2Field As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CityField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StateField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CountryField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PostcodeField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PhoneField As String

        ''' <summary>
        ''' The three Boolean flags below carry no OptionalField, unlike the strings, so a
        ''' field-based stream must contain them.
        ''' </summary>
        Private AllowMarketingField As Boolean

        Private CompletedField As Boolean

        Private PaidField As Boolean

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PaymentReferenceField As String

        ''' <summary>
        ''' Nullable Decimal compared by value in its setter, so changing only the scale, as in 5.0
        ''' to 5.00, raises no event.
        ''' </summary>
        Private PaymentAmountField As System.Nullable(Of Decimal)

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ExternalIdentifierField As String

        ''' <summary>
        ''' Stores elements the contract does not know and writes them back unchanged on the next
        ''' serialization of this object.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' No Order, so this element precedes Email at Order 1; a missing element makes
        ''' deserialization fail with a SerializationException.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Friend Property OnlineOrderID() As System.Nullable(Of Long)
            Get
                Return Me.OnlineOrderIDField
            End Get
            Set
                ' Nullable.Equals: Nothing to 42 raises the event, 42 to 42 does not, and Nothing
                ' to Nothing does not.
                If (Me.OnlineOrderIDField.Equals(value) <> true) Then
                    Me.OnlineOrderIDField = value
                    Me.RaisePropertyChanged("OnlineOrderID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The string members at Orders 1 to 11 are all optional on read and omitted on write when
        ''' Nothing, so their presence in the XML varies per object.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Friend Property Email() As String
            Get
                Return Me.EmailField
            End Get
            Set
                ' Reference comparison: the same text held in a different string instance still
                ' counts as a change.
                If (Object.ReferenceEquals(Me.EmailField, value) <> true) Then
                    Me.EmailField = value
                    Me.RaisePropertyChanged("Email")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Friend Property CompanyName() As String
            Get
                Return Me.CompanyNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CompanyNameField, value) <> true) Then
                    Me.CompanyNameField = value
                    Me.RaisePropertyChanged("CompanyName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Friend Property FirstName() As String
            Get
                Return Me.FirstNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FirstNameField, value) <> true) Then
                    Me.FirstNameField = value
                    Me.RaisePropertyChanged("FirstName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Friend Property LastName() As String
            Get
                Return Me.LastNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.LastNameField, value) <> true) Then
                    Me.LastNameField = value
                    Me.RaisePropertyChanged("LastName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Friend Property Address1() As String
            Get
                Return Me.Address1Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.Address1Field, value) <> true) Then
                    Me.Address1Field = value
                    Me.RaisePropertyChanged("Address1")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Friend Property Address2() As String
            Get
                Return Me.Address2Field
            End Get
            Set
                If (Object.ReferenceEquals(Me.Address2Field, value) <> true) Then
                    Me.Address2Field = value
                    Me.RaisePropertyChanged("Address2")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Friend Property City() As String
            Get
                Return Me.CityField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CityField, value) <> true) Then
                    Me.CityField = value
                    Me.RaisePropertyChanged("City")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Friend Property State() As String
            Get
                Return Me.StateField
            End Get
            Set
                If (Object.ReferenceEquals(Me.StateField, value) <> true) Then
                    Me.StateField = value
                    Me.RaisePropertyChanged("State")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Friend Property Country() As String
            Get
                Return Me.CountryField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CountryField, value) <> true) Then
                    Me.CountryField = value
                    Me.RaisePropertyChanged("Country")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Friend Property Postcode() As String
            Get
                Return Me.PostcodeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PostcodeField, value) <> true) Then
                    Me.PostcodeField = value
                    Me.RaisePropertyChanged("Postcode")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Friend Property Phone() As String
            Get
                Return Me.PhoneField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PhoneField, value) <> true) Then
                    Me.PhoneField = value
                    Me.RaisePropertyChanged("Phone")
                End If
            End Set
        End Property

        ''' <summary>
        ''' From here the Booleans at Orders 12 to 14 are required and always written, so False goes
        ''' out explicitly.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=12)>  _
        Friend Property AllowMarketing() As Boolean
            Get
                Return Me.AllowMarketingField
            End Get
            Set
                If (Me.AllowMarketingField.Equals(value) <> true) Then
                    Me.AllowMarketingField = value
                    Me.RaisePropertyChanged("AllowMarketing")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ordered between AllowMarketing and Paid; required, so an incoming element without it
        ''' fails to deserialize.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=13)>  _
        Friend Property Completed() As Boolean
            Get
                Return Me.CompletedField
            End Get
            Set
                If (Me.CompletedField.Equals(value) <> true) Then
                    Me.CompletedField = value
                    Me.RaisePropertyChanged("Completed")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=14)>  _
        Friend Property Paid() As Boolean
            Get
                Return Me.PaidField
            End Get
            Set
                If (Me.PaidField.Equals(value) <> true) Then
                    Me.PaidField = value
                    Me.RaisePropertyChanged("Paid")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Optional string placed between Paid and PaymentAmount; left out of the XML when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=15)>  _
        Friend Property PaymentReference() As String
            Get
                Return Me.PaymentReferenceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PaymentReferenceField, value) <> true) Then
                    Me.PaymentReferenceField = value
                    Me.RaisePropertyChanged("PaymentReference")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Required but nullable: a nil element reads as Nothing, an absent one fails
        ''' deserialization.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=16)>  _
        Friend Property PaymentAmount() As System.Nullable(Of Decimal)
            Get
                Return Me.PaymentAmountField
            End Get
            Set
                If (Me.PaymentAmountField.Equals(value) <> true) Then
                    Me.PaymentAmountField = value
                    Me.RaisePropertyChanged("PaymentAmount")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Last element of the delivery contract at Order 17; when Nothing it is not written at
        ''' all.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=17)>  _
        Friend Property ExternalIdentifier() As String
            Get
                Return Me.ExternalIdentifierField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ExternalIdentifierField, value) <> true) Then
                    Me.ExternalIdentifierField = value
                    Me.RaisePropertyChanged("ExternalIdentifier")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reports property names such as "Email" or "Paid" to subscribers after a setter stores a
        ''' different value.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Shared by every setter in this class; with no handler attached, the RaiseEvent call does
        ''' nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace

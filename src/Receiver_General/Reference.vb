' Defines two data contracts that DataContractSerializer reads and writes: SMSOrder holds an order
' header, a list of SMSOrderItem lines and a nested SMSOrderDelivery. Each DataMember property
' setter stores a value only when it differs from the current one, then calls
' RaisePropertyChanged, so listeners see one PropertyChanged event per real change. The serializer
' writes and reads members in the sequence set by each DataMember Order, and IsRequired and
' EmitDefaultValue decide which elements must appear. XML elements the contracts do not define are
' kept in ExtensionData, so they survive a read-then-write round trip.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.ServiceModel


Namespace Receiver_General
    
    ''' <summary>
    ''' Order header contract, visible only inside this assembly. The DataContract name sets the XML
    ''' element name, so renaming the VB class leaves the wire format alone but changing the
    ''' attribute does not. Serializable is also applied: formatter-based serializers use the fields
    ''' below, while DataContractSerializer uses only the DataMember properties.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SMSOrder", [Namespace]:="http://tempuri.org/")>  _
    Friend Class SMSOrder
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Filled by DataContractSerializer with elements it could not match to a member.
        ''' NonSerialized keeps it out of formatter-based serialization, so only
        ''' DataContractSerializer carries this data from a read to the next write.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Backing fields for the properties below. DataContractSerializer fills them through the
        ''' property setters, while a formatter-based serializer writes the fields directly and
        ''' raises no PropertyChanged.
        ''' </summary>
        Private OrderIDField As Integer
        
        Private EmployeeIDField As Integer
        
        Private CustomerIDField As Integer
        
        ''' <summary>
        ''' Nullable, so the value can be absent. Its property is IsRequired, so the element must
        ''' still appear, carrying nil when the value is Nothing.
        ''' </summary>
        Private SalesRepIDField As System.Nullable(Of Integer)
        
        Private OrderDateField As Date
        
        ''' <summary>
        ''' OptionalField lets formatter-based deserialization accept a stream that lacks this
        ''' field, leaving it Nothing instead of failing. It has no effect on
        ''' DataContractSerializer, which follows the property's EmitDefaultValue instead.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OrderNumberField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OrderNoteField As String
        
        ''' <summary>
        ''' A Date starts at Date.MinValue (0001-01-01). Its property is required and not nullable,
        ''' so an unset despatch date is still written with that minimum value.
        ''' </summary>
        Private DespatchDateField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DeliveryInstructionsField As String
        
        ''' <summary>
        ''' Booleans start False and carry no OptionalField, so a formatter stream missing one of
        ''' them fails to deserialize.
        ''' </summary>
        Private UseSpecifiedPriceField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OrderSourceField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OrderCreationSourceField As String
        
        Private ActiveField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InvoiceNumberField As String
        
        Private OrderLocationIDField As System.Nullable(Of Integer)
        
        Private IsPickupField As Boolean
        
        ''' <summary>
        ''' Nullable decimals let a picked total be absent, which a zero could not express.
        ''' </summary>
        Private OrderPickedTotalExTaxField As System.Nullable(Of Decimal)
        
        Private OrderPickedTotalIncTaxField As System.Nullable(Of Decimal)
        
        Private FreightCompanyIDField As System.Nullable(Of Integer)
        
        ''' <summary>
        ''' No initializer, so this stays Nothing until it is assigned or deserialized. Callers must
        ''' check for Nothing before adding items.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OrderItemsField As System.Collections.Generic.List(Of SMSOrderItem)
        
        ''' <summary>
        ''' Nested contract defined further down, also Nothing until set. It is omitted from output
        ''' while Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DeliveryDetailsField As SMSOrderDelivery
        
        ''' <summary>
        ''' Unlike every DataMember property, this setter stores the value with no change check and
        ''' no event. The serializer assigns it while reading and writes its content back out, so
        ''' replacing or clearing it changes what the next write emits.
        ''' </summary>
        Public Property ExtensionData() As Global.System.Runtime.Serialization.ExtensionDataObject Implements Global.System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' No Order is given, so DataContractSerializer places this member before all members that
        ''' have an Order, making it the first element. IsRequired makes deserialization throw a
        ''' SerializationException when the element is missing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Friend Property OrderID() As Integer
            Get
                Return Me.OrderIDField
            End Get
            Set
                ' Integer Equals compares values. Setting 42 when 42 is already stored leaves the
                ' field untouched and raises no event.
                If (Me.OrderIDField.Equals(value) <> true) Then
                    Me.OrderIDField = value
                    Me.RaisePropertyChanged("OrderID")
                End If
            End Set
        End Property
        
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
        ''' Nullable Equals treats two Nothing values as equal and Nothing versus a number as
        ''' different. Changing Nothing to 7 raises PropertyChanged, while assigning Nothing when
        ''' Nothing is stored raises nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=3)>  _
        Friend Property SalesRepID() As System.Nullable(Of Integer)
            Get
                Return Me.SalesRepIDField
            End Get
            Set
                If (Me.SalesRepIDField.Equals(value) <> true) Then
                    Me.SalesRepIDField = value
                    Me.RaisePropertyChanged("SalesRepID")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired on a non-nullable Date means a value is always written. An order built
        ''' without setting this goes out as Date.MinValue.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Friend Property OrderDate() As Date
            Get
                Return Me.OrderDateField
            End Get
            Set
                ' Date.Equals compares ticks only and ignores DateTimeKind. Assigning the same
                ' ticks marked Utc where Local was stored counts as no change, so the old Kind is
                ' kept and no event fires.
                If (Me.OrderDateField.Equals(value) <> true) Then
                    Me.OrderDateField = value
                    Me.RaisePropertyChanged("OrderDate")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' EmitDefaultValue:=False leaves the element out when the value is Nothing, so a reader
        ''' sees no element rather than an empty one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Friend Property OrderNumber() As String
            Get
                Return Me.OrderNumberField
            End Get
            Set
                ' Strings are compared by reference, not content. Assigning a different String
                ' instance holding the same characters stores it and raises PropertyChanged;
                ' assigning the very same instance does nothing.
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
        ''' Required like OrderDate, so an unset despatch date is serialized as Date.MinValue rather
        ''' than left out.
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
        ''' A required Boolean: an unset value is sent as False, which a reader cannot tell apart
        ''' from an explicit False.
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
        ''' Order:=12 places this between OrderCreationSource (11) and InvoiceNumber (13).
        ''' DataContractSerializer reads elements in this sequence, so an element arriving out of
        ''' place is not matched to its member and ends up in ExtensionData.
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
        ''' Required yet nullable: the element must be present, but it may carry nil for Nothing.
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
        ''' Decimal Equals compares numeric value and ignores scale. Replacing 10.5 with 10.50
        ''' counts as no change, so the stored value keeps its original scale and no event fires.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=16)>  _
        Friend Property OrderPickedTotalExTax() As System.Nullable(Of Decimal)
            Get
                Return Me.OrderPickedTotalExTaxField
            End Get
            Set
                If (Me.OrderPickedTotalExTaxField.Equals(value) <> true) Then
                    Me.OrderPickedTotalExTaxField = value
                    Me.RaisePropertyChanged("OrderPickedTotalExTax")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Set independently of OrderPickedTotalExTax. Nothing in this class derives one total from
        ''' the other or checks that they agree.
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
        
        ''' <summary>
        ''' Nullable and required, like OrderLocationID: Nothing is written as nil, never omitted.
        ''' </summary>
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
        ''' Only replacing the list object raises PropertyChanged. Adding, removing or editing items
        ''' inside the existing List raises nothing, because List does not report changes. The
        ''' element is omitted when the list is Nothing, but an empty list is still written as an
        ''' empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=19)>  _
        Friend Property OrderItems() As System.Collections.Generic.List(Of SMSOrderItem)
            Get
                Return Me.OrderItemsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.OrderItemsField, value) <> true) Then
                    Me.OrderItemsField = value
                    Me.RaisePropertyChanged("OrderItems")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Changes made inside the nested SMSOrderDelivery raise that object's own PropertyChanged,
        ''' not this order's. A listener on the order must also subscribe to the delivery object to
        ''' see them.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=20)>  _
        Friend Property DeliveryDetails() As SMSOrderDelivery
            Get
                Return Me.DeliveryDetailsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DeliveryDetailsField, value) <> true) Then
                    Me.DeliveryDetailsField = value
                    Me.RaisePropertyChanged("DeliveryDetails")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers run synchronously on the thread that calls a setter, and the setter returns
        ''' only after all of them finish.
        ''' </summary>
        Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached. The name passed must match the
        ''' property name exactly, since listeners use it to find which member changed.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Delivery, contact and payment details reached from an SMSOrder through its DeliveryDetails
    ''' property. It follows the same field, change-check and event pattern as SMSOrder but has its
    ''' own PropertyChanged event and its own ExtensionData.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SMSOrderDelivery", [Namespace]:="http://tempuri.org/")>  _
    Friend Class SMSOrderDelivery
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Kept out of formatter-based serialization, as in SMSOrder, so unknown elements
        ''' round-trip only through DataContractSerializer.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Long rather than Integer, so it can hold identifiers above Integer.MaxValue
        ''' (2,147,483,647).
        ''' </summary>
        Private OnlineOrderIDField As System.Nullable(Of Long)
        
        ''' <summary>
        ''' The string fields below are all OptionalField and EmitDefaultValue:=False, so any of
        ''' them may be Nothing and is then missing from both formatter and XML output.
        ''' </summary>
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
        ''' These three Booleans carry no OptionalField, and their properties are required, so both
        ''' serializer styles expect them to be present.
        ''' </summary>
        Private AllowMarketingField As Boolean
        
        Private CompletedField As Boolean
        
        Private PaidField As Boolean
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PaymentReferenceField As String
        
        ''' <summary>
        ''' Nullable so that no payment amount can be recorded, distinct from a zero amount.
        ''' </summary>
        Private PaymentAmountField As System.Nullable(Of Decimal)
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ExternalIdentifierField As String
        
        Public Property ExtensionData() As Global.System.Runtime.Serialization.ExtensionDataObject Implements Global.System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Having no Order, this is the first element of the delivery contract. It is required, so
        ''' the element must appear even when the value is Nothing, in which case it is sent as nil.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Friend Property OnlineOrderID() As System.Nullable(Of Long)
            Get
                Return Me.OnlineOrderIDField
            End Get
            Set
                ' Nullable Long compare: changing 5 to Nothing raises PropertyChanged, while
                ' assigning 5 over 5 does not.
                If (Me.OnlineOrderIDField.Equals(value) <> true) Then
                    Me.OnlineOrderIDField = value
                    Me.RaisePropertyChanged("OnlineOrderID")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Omitted from the XML when Nothing, like every string member of this contract.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Friend Property Email() As String
            Get
                Return Me.EmailField
            End Get
            Set
                ' Reference comparison, as in SMSOrder: an equal but separate String instance
                ' still counts as a change and raises PropertyChanged.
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
        ''' Required Boolean: an unset value is written as False, the same as an explicit False.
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
        
        ''' <summary>
        ''' Completed and Paid are independent flags. This class does not tie Paid to PaymentAmount
        ''' or PaymentReference, so callers keep them consistent.
        ''' </summary>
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
        ''' Unlike the optional strings, this is required. A missing PaymentAmount element makes
        ''' deserialization fail, even though Nothing is an allowed value when sent as nil.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=16)>  _
        Friend Property PaymentAmount() As System.Nullable(Of Decimal)
            Get
                Return Me.PaymentAmountField
            End Get
            Set
                ' Decimal Equals ignores scale, so 20.0 over 20.00 is no change and no event
                ' fires.
                If (Me.PaymentAmountField.Equals(value) <> true) Then
                    Me.PaymentAmountField = value
                    Me.RaisePropertyChanged("PaymentAmount")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Highest Order in this contract, so it is written last and omitted entirely when Nothing.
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
        ''' Separate from SMSOrder's event: subscribers to an order are not told about changes here
        ''' unless they subscribe to this object too.
        ''' </summary>
        Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Called only by the setters after a value is stored, so handlers always read the new
        ''' value when they query the property.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace

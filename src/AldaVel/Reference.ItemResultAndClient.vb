' Holds the message types and SOAP client for submitting an order to a remote service and reading
' back the outcome. GetChallenge returns a Challenge. Receive takes a nonce, an auth string, an
' SMSOrder and three string identifiers, wraps them in a ReceiveRequestBody inside a
' ReceiveRequest, sends it over the ClientBase channel and unwraps the UploadResult. UploadResult
' reports success, the order ID, an error type and message, and the products and SMSOrderItem
' lines that failed. The data classes keep unknown XML in ExtensionData and raise PropertyChanged
' only when a setter's comparison finds a new value.
Option Strict On
Option Explicit On


Namespace AldaVel
    
    ''' <summary>
    ''' One order line in the service's XML form; members marked IsRequired must be present when a
    ''' message is read, or the DataContractSerializer rejects the whole message with a
    ''' SerializationException.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SMSOrderItem", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Friend Class SMSOrderItem
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Excluded from the [Serializable] formatters; the DataContractSerializer fills it through
        ''' IExtensibleDataObject so elements this class does not know survive a read-then-write
        ''' round trip.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private ProductIDField As Integer
        
        ''' <summary>
        ''' OptionalField lets the [Serializable] formatters read older streams that lack this
        ''' string; it has no effect on the XML contract.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ProductCodeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ProductDescriptionField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ItemTypeField As String
        
        Private QtyField As Decimal
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ItemNotesField As String
        
        Private PriceExTaxField As Decimal
        
        Private SpotlessLineNumField As Integer
        
        Private HasBeenPickedField As Boolean
        
        ''' <summary>
        ''' Declared Nullable yet marked IsRequired, so the element must appear in the XML but may
        ''' be nil; Nothing is written as a nil element, not left out.
        ''' </summary>
        Private PickedCountField As System.Nullable(Of Decimal)
        
        Private PickedWeightField As System.Nullable(Of Decimal)
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PriceChangeReasonField As String
        
        Private OrderDetailsIDField As System.Nullable(Of Integer)
        
        Private WeightBasedField As System.Nullable(Of Boolean)
        
        Private AccuracyDigitsField As System.Nullable(Of Integer)
        
        Private TaxableField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' Hidden from property grids because it holds serializer state, not order data.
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
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Friend Property ProductID() As Integer
            Get
                Return Me.ProductIDField
            End Get
            Set
                ' Value-type Equals compares values, so assigning the current number again raises
                ' no event; this pattern repeats in every Integer, Decimal and Boolean setter.
                If (Me.ProductIDField.Equals(value) <> true) Then
                    Me.ProductIDField = value
                    Me.RaisePropertyChanged("ProductID")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' EmitDefaultValue:=false drops the element when the string is Nothing; members without an
        ''' Order come first, so ProductID is written before this one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Friend Property ProductCode() As String
            Get
                Return Me.ProductCodeField
            End Get
            Set
                ' ReferenceEquals compares instances, not text: a different String object holding
                ' the same characters still counts as a change and raises the event, while Nothing
                ' assigned over Nothing does not.
                If (Object.ReferenceEquals(Me.ProductCodeField, value) <> true) Then
                    Me.ProductCodeField = value
                    Me.RaisePropertyChanged("ProductCode")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Friend Property ProductDescription() As String
            Get
                Return Me.ProductDescriptionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ProductDescriptionField, value) <> true) Then
                    Me.ProductDescriptionField = value
                    Me.RaisePropertyChanged("ProductDescription")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Friend Property ItemType() As String
            Get
                Return Me.ItemTypeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ItemTypeField, value) <> true) Then
                    Me.ItemTypeField = value
                    Me.RaisePropertyChanged("ItemType")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required and non-nullable, so a quantity is always written, even 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Friend Property Qty() As Decimal
            Get
                Return Me.QtyField
            End Get
            Set
                ' Decimal.Equals ignores scale: with Qty holding 2.0, assigning 2.00 compares
                ' equal, so no event fires and the stored value keeps its original scale.
                If (Me.QtyField.Equals(value) <> true) Then
                    Me.QtyField = value
                    Me.RaisePropertyChanged("Qty")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Friend Property ItemNotes() As String
            Get
                Return Me.ItemNotesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ItemNotesField, value) <> true) Then
                    Me.ItemNotesField = value
                    Me.RaisePropertyChanged("ItemNotes")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=6)>  _
        Friend Property PriceExTax() As Decimal
            Get
                Return Me.PriceExTaxField
            End Get
            Set
                If (Me.PriceExTaxField.Equals(value) <> true) Then
                    Me.PriceExTaxField = value
                    Me.RaisePropertyChanged("PriceExTax")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=7)>  _
        Friend Property SpotlessLineNum() As Integer
            Get
                Return Me.SpotlessLineNumField
            End Get
            Set
                If (Me.SpotlessLineNumField.Equals(value) <> true) Then
                    Me.SpotlessLineNumField = value
                    Me.RaisePropertyChanged("SpotlessLineNum")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=8)>  _
        Friend Property HasBeenPicked() As Boolean
            Get
                Return Me.HasBeenPickedField
            End Get
            Set
                If (Me.HasBeenPickedField.Equals(value) <> true) Then
                    Me.HasBeenPickedField = value
                    Me.RaisePropertyChanged("HasBeenPicked")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=9)>  _
        Friend Property PickedCount() As System.Nullable(Of Decimal)
            Get
                Return Me.PickedCountField
            End Get
            Set
                ' Nullable Equals treats two Nothing values as equal, but Nothing against 0 as
                ' different, so the first assignment of 0 to an unset count raises
                ' PropertyChanged.
                If (Me.PickedCountField.Equals(value) <> true) Then
                    Me.PickedCountField = value
                    Me.RaisePropertyChanged("PickedCount")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=10)>  _
        Friend Property PickedWeight() As System.Nullable(Of Decimal)
            Get
                Return Me.PickedWeightField
            End Get
            Set
                If (Me.PickedWeightField.Equals(value) <> true) Then
                    Me.PickedWeightField = value
                    Me.RaisePropertyChanged("PickedWeight")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Friend Property PriceChangeReason() As String
            Get
                Return Me.PriceChangeReasonField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PriceChangeReasonField, value) <> true) Then
                    Me.PriceChangeReasonField = value
                    Me.RaisePropertyChanged("PriceChangeReason")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Required but nullable, like the picked values: the element is always present and nil
        ''' when no ID is set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=12)>  _
        Friend Property OrderDetailsID() As System.Nullable(Of Integer)
            Get
                Return Me.OrderDetailsIDField
            End Get
            Set
                If (Me.OrderDetailsIDField.Equals(value) <> true) Then
                    Me.OrderDetailsIDField = value
                    Me.RaisePropertyChanged("OrderDetailsID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=13)>  _
        Friend Property WeightBased() As System.Nullable(Of Boolean)
            Get
                Return Me.WeightBasedField
            End Get
            Set
                If (Me.WeightBasedField.Equals(value) <> true) Then
                    Me.WeightBasedField = value
                    Me.RaisePropertyChanged("WeightBased")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=14)>  _
        Friend Property AccuracyDigits() As System.Nullable(Of Integer)
            Get
                Return Me.AccuracyDigitsField
            End Get
            Set
                If (Me.AccuracyDigitsField.Equals(value) <> true) Then
                    Me.AccuracyDigitsField = value
                    Me.RaisePropertyChanged("AccuracyDigits")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=15)>  _
        Friend Property Taxable() As System.Nullable(Of Boolean)
            Get
                Return Me.TaxableField
            End Get
            Set
                If (Me.TaxableField.Equals(value) <> true) Then
                    Me.TaxableField = value
                    Me.RaisePropertyChanged("Taxable")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' With no handlers attached, RaiseEvent does nothing; each setter passes its name as a
        ''' literal string, so renaming a property means editing that string to keep listeners
        ''' matching.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Outcome of an order upload as returned by Receive; Successful, OrderID and ErrorType are
    ''' required and always written, while the message and the failure lists are written only when
    ''' not Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="UploadResult", [Namespace]:="http://tempuri.org/"),  _
     System.SerializableAttribute()>  _
    Friend Class UploadResult
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private SuccessfulField As Boolean
        
        Private OrderIDField As Integer
        
        ''' <summary>
        ''' An enum member, so it is written as the enum's member name; a value with no named member
        ''' cannot be written.
        ''' </summary>
        Private ErrorTypeField As UploadErrorEnum
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ErrorMessageField As String
        
        ''' <summary>
        ''' Stays Nothing when the service sends no element, so readers must check for Nothing
        ''' before enumerating; the same holds for FailedItems.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FailedProductsField As ArrayOfString
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FailedItemsField As System.Collections.Generic.List(Of SMSOrderItem)
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Friend Property Successful() As Boolean
            Get
                Return Me.SuccessfulField
            End Get
            Set
                If (Me.SuccessfulField.Equals(value) <> true) Then
                    Me.SuccessfulField = value
                    Me.RaisePropertyChanged("Successful")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=1)>  _
        Friend Property OrderID() As Integer
            Get
                Return Me.OrderIDField
            End Get
            Set
                If (Me.OrderIDField.Equals(value) <> true) Then
                    Me.OrderIDField = value
                    Me.RaisePropertyChanged("OrderID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=2)>  _
        Friend Property ErrorType() As UploadErrorEnum
            Get
                Return Me.ErrorTypeField
            End Get
            Set
                If (Me.ErrorTypeField.Equals(value) <> true) Then
                    Me.ErrorTypeField = value
                    Me.RaisePropertyChanged("ErrorType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Friend Property ErrorMessage() As String
            Get
                Return Me.ErrorMessageField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ErrorMessageField, value) <> true) Then
                    Me.ErrorMessageField = value
                    Me.RaisePropertyChanged("ErrorMessage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Friend Property FailedProducts() As ArrayOfString
            Get
                Return Me.FailedProductsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FailedProductsField, value) <> true) Then
                    Me.FailedProductsField = value
                    Me.RaisePropertyChanged("FailedProducts")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Friend Property FailedItems() As System.Collections.Generic.List(Of SMSOrderItem)
            Get
                Return Me.FailedItemsField
            End Get
            Set
                ' Only replacing the whole list raises the event; adding or removing SMSOrderItem
                ' entries in the existing list changes nothing this setter sees.
                If (Object.ReferenceEquals(Me.FailedItemsField, value) <> true) Then
                    Me.FailedItemsField = value
                    Me.RaisePropertyChanged("FailedItems")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries the Receive call's parameters as public fields in the request message; the Order
    ''' values fix the element sequence, and any field left Nothing is omitted from the XML.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Friend Class ReceiveRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public strNonce As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public strAuth As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public soOrder As SMSOrder
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public strRequestPayloadID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public strSpotlessBranchID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public strMincomAxis As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies each argument into the field of the same name; the argument order matches the
        ''' Order values on the fields.
        ''' </summary>
        Public Sub New(ByVal strNonce As String, ByVal strAuth As String, ByVal soOrder As SMSOrder, ByVal strRequestPayloadID As String, ByVal strSpotlessBranchID As String, ByVal strMincomAxis As String)
            MyBase.New
            Me.strNonce = strNonce
            Me.strAuth = strAuth
            Me.soOrder = soOrder
            Me.strRequestPayloadID = strRequestPayloadID
            Me.strSpotlessBranchID = strSpotlessBranchID
            Me.strMincomAxis = strMincomAxis
        End Sub
    End Class
    
    ''' <summary>
    ''' Each constructor only forwards to ClientBase, which builds the channel from application
    ''' configuration, a named endpoint, or an explicit binding and address; the channel's open,
    ''' close and abort handling is inherited from ClientBase.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Friend Class SpotlessReceiveSoapClient
        Inherits System.ServiceModel.ClientBase(Of SpotlessReceiveSoap)
        Implements SpotlessReceiveSoap
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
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
        ''' Message-level overload that passes the request straight to the ClientBase channel;
        ''' transport and SOAP faults are not caught here and reach the caller as exceptions.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function GetChallenge(ByVal request As GetChallengeRequest) As GetChallengeResponse Implements SpotlessReceiveSoap.GetChallenge
            Return MyBase.Channel.GetChallenge(request)
        End Function
        
        ''' <summary>
        ''' Builds an empty request body, because this operation takes no arguments, and sends it
        ''' through the message-level overload; a reply with no Body would make the last line throw
        ''' NullReferenceException.
        ''' </summary>
        Public Function GetChallenge() As Challenge
            Dim inValue As GetChallengeRequest = New GetChallengeRequest
            inValue.Body = New GetChallengeRequestBody
            ' The cast to the contract interface selects the overload taking a
            ' GetChallengeRequest, not this parameterless one.
            Dim retVal As GetChallengeResponse = CType(Me,SpotlessReceiveSoap).GetChallenge(inValue)
            Return retVal.Body.GetChallengeResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function Receive(ByVal request As ReceiveRequest) As ReceiveResponse Implements SpotlessReceiveSoap.Receive
            Return MyBase.Channel.Receive(request)
        End Function
        
        ''' <summary>
        ''' Copies the six arguments into a new body one by one, sends the request through the
        ''' interface overload and hands back only the UploadResult from the reply body.
        ''' </summary>
        Public Function Receive(ByVal strNonce As String, ByVal strAuth As String, ByVal soOrder As SMSOrder, ByVal strRequestPayloadID As String, ByVal strSpotlessBranchID As String, ByVal strMincomAxis As String) As UploadResult
            Dim inValue As ReceiveRequest = New ReceiveRequest
            inValue.Body = New ReceiveRequestBody
            inValue.Body.strNonce = strNonce
            inValue.Body.strAuth = strAuth
            inValue.Body.soOrder = soOrder
            inValue.Body.strRequestPayloadID = strRequestPayloadID
            inValue.Body.strSpotlessBranchID = strSpotlessBranchID
            inValue.Body.strMincomAxis = strMincomAxis
            ' Any channel failure propagates from here before retVal is assigned, so callers get
            ' an exception instead of an UploadResult.
            Dim retVal As ReceiveResponse = CType(Me,SpotlessReceiveSoap).Receive(inValue)
            Return retVal.Body.ReceiveResult
        End Function
    End Class
End Namespace

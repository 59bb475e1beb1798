' Defines the data contracts and client proxy for a SOAP service that takes order uploads. An
' SMSOrderItem describes one order line, and an UploadResult describes the service's reply to an
' upload. ReceiveSoapClient exposes three operations twice: once taking wrapped request objects
' and once taking plain arguments. The plain overloads build the request body and pass it through
' the ReceiveSoap interface to the WCF channel. They then unwrap the result from the response
' body. Both data classes raise PropertyChanged only when a setter is given a value different from
' the stored one.
Option Strict On
Option Explicit On


Namespace Receiver_General
    
    ''' <summary>
    ''' One order line as sent to or returned by the service. Elements it does not recognise on read
    ''' are kept in ExtensionData and written back on re-serialization, so a round trip through this
    ''' type does not drop newer fields.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/", Name:="SMSOrderItem")>  _
    Class SMSOrderItem
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Excluded from SerializableAttribute-style serialization. It only carries data for the
        ''' DataContractSerializer round trip through ExtensionData.
        ''' </summary>
        <System.NonSerialized()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private ProductIDField As Integer
        
        ''' <summary>
        ''' OptionalField lets SerializableAttribute-based deserialization accept a payload that
        ''' lacks this field. It does not affect the data-contract rules set on the matching
        ''' property.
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
        ''' PickedCount and PickedWeight are nullable, so a line can carry a count, a weight, both,
        ''' or neither.
        ''' </summary>
        Private PickedCountField As System.Nullable(Of Decimal)
        
        Private PickedWeightField As System.Nullable(Of Decimal)
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private PriceChangeReasonField As String
        
        Private OrderDetailsIDField As System.Nullable(Of Integer)
        
        Private WeightBasedField As System.Nullable(Of Boolean)
        
        Private AccuracyDigitsField As System.Nullable(Of Integer)
        
        Private TaxableField As System.Nullable(Of Boolean)
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' IsRequired with no Order puts this element first in the contract. Reading a message
        ''' without it throws a SerializationException instead of defaulting to 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true)>  _
        Friend Property ProductID() As Integer
            Get
                Return Me.ProductIDField
            End Get
            Set
                ' Value types are compared with Equals, so assigning the current value again
                ' raises no event. For example, setting ProductID to 5 twice notifies only once.
                If (Me.ProductIDField.Equals(value) <> true) Then
                    Me.ProductIDField = value
                    Me.RaisePropertyChanged("ProductID")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' With EmitDefaultValue false, a Nothing value is left out of the XML entirely. The
        ''' element Order numbers fix the sequence of the elements the serializer writes and
        ''' expects.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Friend Property ProductCode() As String
            Get
                Return Me.ProductCodeField
            End Get
            Set
                ' Strings are compared by reference, not content. A new String instance with the
                ' same text still counts as a change and raises the event, while assigning the
                ' identical instance does not.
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
        
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=4)>  _
        Friend Property Qty() As Decimal
            Get
                Return Me.QtyField
            End Get
            Set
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
        
        ''' <summary>
        ''' IsRequired on a Nullable means the element must appear in the message, but it may be
        ''' written as nil when the value is Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=true, Order:=9)>  _
        Friend Property PickedCount() As System.Nullable(Of Decimal)
            Get
                Return Me.PickedCountField
            End Get
            Set
                ' Nullable Equals treats two Nothing values as equal and otherwise compares the
                ' wrapped values. Nothing to Nothing raises no event, while Nothing to 0 does.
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
        
        ''' <summary>
        ''' Raised by every property setter after the field has been updated, so handlers read the
        ''' new value.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent is a no-op when no handler is attached, so setters may call this
        ''' unconditionally.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The service's reply to a Receive or ReceiveIgnoreMissing call. It carries the outcome, the
    ''' order id, an error category, and the products or lines that failed.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.SerializableAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/", Name:="UploadResult")>  _
    Class UploadResult
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerialized()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        Private SuccessfulField As Boolean
        
        Private OrderIDField As Integer
        
        ''' <summary>
        ''' A fresh UploadResult holds GeneralFailure here, because that member has the value 0.
        ''' </summary>
        Private ErrorTypeField As UploadErrorEnum
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ErrorMessageField As String
        
        ''' <summary>
        ''' The FailedProducts and FailedItems references are stored as given. A caller that mutates
        ''' the collection afterwards changes this object's contents without raising
        ''' PropertyChanged.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FailedProductsField As ArrayOfString
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FailedItemsField As System.Collections.Generic.List(Of SMSOrderItem)
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Successful, OrderID and ErrorType are all required, so the reply must carry each one
        ''' even when it does not apply.
        ''' </summary>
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
        
        ''' <summary>
        ''' Enum values go through the data contract by member name. A name the service sends that
        ''' is not one of UploadErrorEnum's members fails deserialization.
        ''' </summary>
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
        
        ''' <summary>
        ''' Left out of the message when Nothing, so a missing ErrorMessage reads back as Nothing.
        ''' </summary>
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
                ' Replacing the list with a different instance raises the event, even if the new
                ' list has the same items.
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
    ''' ClientBase opens the channel from the binding and endpoint chosen by the constructor. A
    ''' transport or SOAP fault reaches the caller as an exception from the channel call, not as an
    ''' UploadResult.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Class ReceiveSoapClient
        Inherits System.ServiceModel.ClientBase(Of ReceiveSoap)
        Implements ReceiveSoap
        
        ''' <summary>
        ''' Uses the only endpoint configured for the ReceiveSoap contract. ClientBase throws if the
        ''' configuration has none, or has several without a name to pick between them.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks a named endpoint element from configuration, and the overloads below can override
        ''' its address. The last constructor needs no configuration at all.
        ''' </summary>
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
        ''' Hidden from IntelliSense by EditorBrowsable Advanced. This raw overload satisfies the
        ''' interface and passes the wrapped request straight to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetChallenge(ByVal request As GetChallengeRequest) As GetChallengeResponse Implements ReceiveSoap.GetChallenge
            Return MyBase.Channel.GetChallenge(request)
        End Function
        
        ''' <summary>
        ''' Wraps an empty request body, because the operation takes no arguments. It returns only
        ''' the Challenge from the response body.
        ''' </summary>
        Public Function GetChallenge() As Challenge
            Dim inValue As GetChallengeRequest = New GetChallengeRequest
            inValue.Body = New GetChallengeRequestBody()
            ' The cast to ReceiveSoap routes the call to the interface implementation above, which
            ' forwards to MyBase.Channel. A Nothing Body in the response would throw
            ' NullReferenceException here.
            Return CType(Me,ReceiveSoap).GetChallenge(inValue).Body.GetChallengeResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Receive(ByVal request As ReceiveRequest) As ReceiveResponse Implements ReceiveSoap.Receive
            Return MyBase.Channel.Receive(request)
        End Function
        
        ''' <summary>
        ''' Copies the three arguments into a new request body as given, without checking them. The
        ''' service's UploadResult is returned with nothing inspected.
        ''' </summary>
        Public Function Receive(ByVal strNonce As String, ByVal strAuth As String, ByVal soOrder As SMSOrder) As UploadResult
            Dim inValue As ReceiveRequest = New ReceiveRequest()
            inValue.Body = New ReceiveRequestBody()
            inValue.Body.strNonce = strNonce
            inValue.Body.strAuth = strAuth
            inValue.Body.soOrder = soOrder
            Return CType(Me,ReceiveSoap).Receive(inValue).Body.ReceiveResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ReceiveIgnoreMissing(ByVal request As ReceiveIgnoreMissingRequest) As ReceiveIgnoreMissingResponse Implements ReceiveSoap.ReceiveIgnoreMissing
            Return MyBase.Channel.ReceiveIgnoreMissing(request)
        End Function
        
        ''' <summary>
        ''' Builds the request the same way as Receive, but sends it to the ReceiveIgnoreMissing
        ''' operation and reads ReceiveIgnoreMissingResult from the response.
        ''' </summary>
        Public Function ReceiveIgnoreMissing(ByVal strNonce As String, ByVal strAuth As String, ByVal soOrder As SMSOrder) As UploadResult
            Dim inValue As ReceiveIgnoreMissingRequest = New ReceiveIgnoreMissingRequest()
            inValue.Body = New ReceiveIgnoreMissingRequestBody()
            inValue.Body.strNonce = strNonce
            inValue.Body.strAuth = strAuth
            inValue.Body.soOrder = soOrder
            Return CType(Me,ReceiveSoap).ReceiveIgnoreMissing(inValue).Body.ReceiveIgnoreMissingResult
        End Function
    End Class
    
    ''' <summary>
    ''' The service contract the channel implements. ConfigurationName is the contract name that
    ''' endpoint entries in configuration must use.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="Receiver_General.ReceiveSoap")>  _
    Friend Interface ReceiveSoap
        
        ''' <summary>
        ''' Action sets the SOAP action header the service dispatches on. ReplyAction "*" accepts a
        ''' reply whatever action it carries.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetChallenge", ReplyAction:="*")>  _
        Function GetChallenge(ByVal request As GetChallengeRequest) As GetChallengeResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Receive", ReplyAction:="*")>  _
        Function Receive(ByVal request As ReceiveRequest) As ReceiveResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ReceiveIgnoreMissing", ReplyAction:="*")>  _
        Function ReceiveIgnoreMissing(ByVal request As ReceiveIgnoreMissingRequest) As ReceiveIgnoreMissingResponse
    End Interface
    
    ''' <summary>
    ''' Error categories reported in UploadResult.ErrorType. Only these five names can be read from
    ''' or written to the wire.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/", Name:="UploadErrorEnum")>  _
    Friend Enum UploadErrorEnum
        
        ''' <summary>
        ''' The value 0 is the default for a new UploadResult's ErrorType, so GeneralFailure also
        ''' appears on results whose ErrorType was never set.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        GeneralFailure = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        AuthenticationFailure = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        PayloadAlreadyProcessed = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        CustomerNotFound = 3
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ProductNotFound = 4
    End Enum
End Namespace

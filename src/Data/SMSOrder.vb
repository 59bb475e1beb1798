Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.Serialization


Namespace Data
    
''' <summary>
''' The entity class for a SMS order 
''' </summary>
<DataContract(Name:="SMSOrder", Namespace:="http://valtatia.com/SMSOrders/Data")> _
<Serializable()> _
<DebuggerStepThrough()> _
Public Class SMSOrder
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' This event fires when any property is changed.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Member variables"
    ''' <summary>
    ''' The DataContract name and namespace, together with the property names, form the wire
    ''' contract. Renaming any of them breaks existing clients. The class is marked
    ''' DebuggerStepThrough, so the debugger steps over its accessors.
    ''' </summary>
    Private m_intOrderID As Int32 = -1
    ''' <summary>
    ''' IDs start at -1 rather than 0. DataContract deserialization skips field initializers, so a
    ''' member missing from the payload leaves 0, False or Nothing instead of the defaults set here.
    ''' That includes Nothing for the item list.
    ''' </summary>
    Private m_intEmployeeID As Int32 = -1
    Private m_intCustomerID As Int32 = -1
    Private m_intSalesRepID As Nullable(Of Int32)
    ''' <summary>
    ''' Read from the local clock when the instance is constructed. Clone copies this value instead
    ''' of taking a new time.
    ''' </summary>
    Private m_dOrderDate As Date = DateTime.Now
    Private m_strOrderNumber As String = String.Empty
    Private m_strOrderNote As String = String.Empty
    ''' <summary>
    ''' There is no initializer, so an order that never sets this carries DateTime.MinValue.
    ''' </summary>
    Private m_dDespatchDate As DateTime
    Private m_strDeliveryInstructions As String = String.Empty
    Private m_blnUseSpecifiedPrice As Boolean = False
    Private m_strOrderSource As String = "SMS_Approve"
    Private m_strOrderCreationSource As String = "Unknown"
    Private m_blnActive As Boolean = True
    ''' <summary>
    ''' Starts as Nothing, unlike the text fields above, which start as String.Empty. SetValue
    ''' treats Nothing and String.Empty as different values.
    ''' </summary>
    Private m_strInvoiceNumber As String
    Private m_intOrderLocationID As Nullable(Of Int32)
    Private m_blnIsPickup As Boolean
    ''' <summary>
    ''' Starts at 0, so HasValue is True on a new order. The tax-inclusive total below starts as
    ''' Nothing.
    ''' </summary>
    Private m_decOrderPickedTotalExTax As Nullable(Of Decimal) = 0D
    Private m_decOrderPickedTotalIncTax As Nullable(Of Decimal)
    Private m_intFreightCompanyID As Nullable(Of Int32)
    Private m_strExternalOrderID As String
    ''' <summary>
    ''' Each order owns a new list. The setter may replace it, including with Nothing, and changes
    ''' made inside the list raise no PropertyChanged on the order.
    ''' </summary>
    Private m_lstOrderItems As New List(Of SMSOrderItem)
    ''' <summary>
    ''' Starts as Nothing. Clone copies it deeply when it is present.
    ''' </summary>
    Private m_odDeliveryDetails As SMSOrderDelivery
#End Region

    ''' <summary>
    ''' Gets or sets the Valtatia ID of the order.
    ''' </summary>
    <DataMember()> _
    Public Property OrderID() As Int32
        Get
            Return Me.m_intOrderID
        End Get
        Set(ByVal value As Int32)
            ' Like the other scalar setters, this raises PropertyChanged only when the new value
            ' differs from the stored one.
            Me.SetValue(Of Int32)(Me.m_intOrderID, value, "OrderID")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the employee ID of the user that took the order.
    ''' </summary>
    <DataMember()> _
    Public Property EmployeeID() As Int32
        Get
            Return Me.m_intEmployeeID
        End Get
        Set(ByVal value As Int32)
            Me.SetValue(Of Int32)(Me.m_intEmployeeID, value, "EmployeeID")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ID of the customer that placed the order.
    ''' </summary>
    <DataMember()> _
    Public Property CustomerID() As Int32
        Get
            Return Me.m_intCustomerID
        End Get
        Set(ByVal value As Int32)
            Me.SetValue(Of Int32)(Me.m_intCustomerID, value, "CustomerID")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ID of the sales rep that for the order
    ''' </summary>
    <DataMember()> _
    Public Property SalesRepID() As Nullable(Of Int32)
        Get
            Return Me.m_intSalesRepID
        End Get
        Set(ByVal value As Nullable(Of Int32))
            Me.SetValue(Of Nullable(Of Int32))(Me.m_intSalesRepID, value, "SalesRepID")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the date and time for when the order was taken.
    ''' </summary>
    <DataMember()> _
    Public Property OrderDate() As DateTime
        Get
            Return Me.m_dOrderDate
        End Get
        Set(ByVal value As DateTime)
            ' Date and DateTime are the same type, so SetValue(Of Date) writes straight into this
            ' DateTime field. DateTime equality compares ticks only, so a change of Kind alone
            ' raises no event.
            Me.SetValue(Of Date)(Me.m_dOrderDate, value, "OrderDate")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the order number.
    ''' </summary>
    <DataMember()> _
    Public Property OrderNumber() As String
        Get
            Return Me.m_strOrderNumber
        End Get
        Set(ByVal value As String)
            ' Setting Nothing over the initial String.Empty counts as a change and raises the
            ' event. String comparison here is ordinal and case-sensitive.
            Me.SetValue(Of String)(Me.m_strOrderNumber, value, "OrderNumber")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a general purpose order note.
    ''' </summary>
    <DataMember()> _
    Public Property OrderNote() As String
        Get
            Return Me.m_strOrderNote
        End Get
        Set(ByVal value As String)
            Me.SetValue(Of String)(Me.m_strOrderNote, value, "OrderNote")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the date that the order is to be despatched.
    ''' </summary>
    <DataMember()> _
    Public Property DespatchDate() As DateTime
        Get
            Return Me.m_dDespatchDate
        End Get
        Set(ByVal value As DateTime)
            Me.SetValue(Of DateTime)(Me.m_dDespatchDate, value, "DespatchDate")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a note for delivery instructions for the order.
    ''' </summary>
    <DataMember()> _
    Public Property DeliveryInstructions() As String
        Get
            Return Me.m_strDeliveryInstructions
        End Get
        Set(ByVal value As String)
            Me.SetValue(Of String)(Me.m_strDeliveryInstructions, value, "DeliveryInstructions")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether the prices in the order are 
    ''' manually specified due to price negotiations with the customer.
    ''' </summary>
    <DataMember()> _
    Public Property UseSpecifiedPrice() As Boolean
        Get
            Return Me.m_blnUseSpecifiedPrice
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(Of Boolean)(Me.m_blnUseSpecifiedPrice, value, "UseSpecifiedPrice")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value that indicates where the order was taken.
    ''' </summary>
    ''' <remarks>Orders may be taken over the phone, in person, via texts.</remarks>
    <DataMember()> _
    Public Property OrderSource() As String
        Get
            Return Me.m_strOrderSource
        End Get
        Set(ByVal value As String)
            Me.SetValue(Of String)(Me.m_strOrderSource, value, "OrderSource")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the source of creation of the order.
    ''' </summary>
    ''' <remarks>Orders are created either by the Silk app or a 'deletion' process.</remarks>
    <DataMember()> _
    Public Property OrderCreationSource() As String
        Get
            Return Me.m_strOrderCreationSource
        End Get
        Set(ByVal value As String)
            Me.SetValue(Of String)(Me.m_strOrderCreationSource, value, "OrderCreationSource")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether the order is active.
    ''' </summary>
    ''' <remarks>
    ''' If an order is inactive then it was rejected either
    ''' by the production coordination team and/or by the
    ''' user taking the order (either way it is inactive).
    ''' </remarks>
    <DataMember()> _
    Public Property Active() As Boolean
        Get
            Return Me.m_blnActive
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(Of Boolean)(Me.m_blnActive, value, "Active")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the system generated invoice number.
    ''' </summary>
    <DataMember()> _
    Public Property InvoiceNumber() As String
        Get
            Return Me.m_strInvoiceNumber
        End Get
        Set(ByVal value As String)
            Me.SetValue(Of String)(Me.m_strInvoiceNumber, value, "InvoiceNumber")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating where the order is to be picked and packaged.
    ''' </summary>
    ''' <remarks>Represents the company location, leave nullable.</remarks>
    <DataMember()> _
    Public Property OrderLocationID() As Nullable(Of Int32)
        Get
            Return Me.m_intOrderLocationID
        End Get
        Set(ByVal value As Nullable(Of Int32))
            Me.SetValue(Of Nullable(Of Int32))(Me.m_intOrderLocationID, value, "OrderLocationID")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether the order is left at the office,
    ''' ie. the customer will pickup the order.
    ''' </summary>
    <DataMember()> _
    Public Property IsPickup() As Boolean
        Get
            Return Me.m_blnIsPickup
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(Of Boolean)(Me.m_blnIsPickup, value, "IsPickup")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the total of all items after being picked. 
    ''' </summary>
    <DataMember()> _
    Public Property OrderPickedTotalExTax() As Nullable(Of Decimal)
        Get
            Return Me.m_decOrderPickedTotalExTax
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            ' Boxed decimals compare by numeric value. Setting 5.00 over a stored 5.0 is treated
            ' as unchanged, raises nothing and keeps the stored scale.
            Me.SetValue(Of Nullable(Of Decimal))(Me.m_decOrderPickedTotalExTax, value, "OrderPickedTotalExTax")
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the total of all items after being picked. 
    ''' </summary>
    <DataMember()> _
    Public Property OrderPickedTotalIncTax() As Nullable(Of Decimal)
        Get
            Return Me.m_decOrderPickedTotalIncTax
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            Me.SetValue(Of Nullable(Of Decimal))(Me.m_decOrderPickedTotalIncTax, value, "OrderPickedTotalIncTax")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the local freight company, if needed.
    ''' </summary>
    ''' <remarks>It may be for an interstate delivery.</remarks>
    <DataMember()> _
    Public Property FreightCompanyID() As Nullable(Of Int32)
        Get
            Return Me.m_intFreightCompanyID
        End Get
        Set(ByVal value As Nullable(Of Int32))
            Me.SetValue(Of Nullable(Of Int32))(Me.m_intFreightCompanyID, value, "FreightCompanyID")
        End Set
    End Property


#Region "External Identifiers - for use when trying to link to a foreign system"

    ''' <summary>
    ''' Another system can store the Valtatia order ID against their own entity.
    ''' </summary>
    <DataMember()> _
    Public Property ExternalOrderID() As String
        Get
            Return Me.m_strExternalOrderID
        End Get
        Set(value As String)
            Me.SetValue(Of String)(Me.m_strExternalOrderID, value, "ExternalOrderID")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Gets or sets the list of order items.
    ''' </summary>
    <DataMember()> _
    Public Property OrderItems() As List(Of SMSOrderItem)
        Get
            Return Me.m_lstOrderItems
        End Get
        Set(value As List(Of SMSOrderItem))
            ' This does not go through SetValue, so the event fires on every assignment, even of
            ' the same list.
            Me.m_lstOrderItems = value
            Me.RaisePropertyChanged("OrderItems")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the details about how the order is delivered, if it differs from the customer's.
    ''' </summary>
    <DataMember()> _
    Public Property DeliveryDetails() As SMSOrderDelivery
        Get
            Return Me.m_odDeliveryDetails
        End Get
        Set(value As SMSOrderDelivery)
            ' Stores the given instance itself, not a copy. The event fires even when the same
            ' reference is assigned again.
            Me.m_odDeliveryDetails = value
            Me.RaisePropertyChanged("DeliveryDetails")
        End Set
    End Property

    ''' <summary>
    ''' Copies fields directly, so the new order raises no PropertyChanged and takes no subscribers
    ''' from this one. OrderItems is not copied, and the clone keeps its own new empty list.
    ''' DeliveryDetails is cloned when present and stays Nothing otherwise.
    ''' </summary>
    Public Function Clone() As SMSOrder
        Return New SMSOrder() With {
            .m_intOrderID = Me.m_intOrderID,
            .m_intEmployeeID = Me.m_intEmployeeID,
            .m_intCustomerID = Me.m_intCustomerID,
            .m_intSalesRepID = Me.m_intSalesRepID,
            .m_dOrderDate = Me.m_dOrderDate,
            .m_strOrderNumber = Me.m_strOrderNumber,
            .m_strOrderNote = Me.m_strOrderNote,
            .m_dDespatchDate = Me.m_dDespatchDate,
            .m_strDeliveryInstructions = Me.m_strDeliveryInstructions,
            .m_blnUseSpecifiedPrice = Me.m_blnUseSpecifiedPrice,
            .m_strOrderSource = Me.m_strOrderSource,
            .m_strOrderCreationSource = Me.m_strOrderCreationSource,
            .m_blnActive = Me.m_blnActive,
            .m_strInvoiceNumber = Me.m_strInvoiceNumber,
            .m_intOrderLocationID = Me.m_intOrderLocationID,
            .m_blnIsPickup = Me.m_blnIsPickup,
            .m_decOrderPickedTotalExTax = Me.m_decOrderPickedTotalExTax,
            .m_decOrderPickedTotalIncTax = Me.m_decOrderPickedTotalIncTax,
            .m_intFreightCompanyID = Me.m_intFreightCompanyID,
            .ExternalOrderID = Me.m_strExternalOrderID,
            .m_odDeliveryDetails = Me.m_odDeliveryDetails?.Clone()
        }
    End Function

    ''' <summary>
    ''' Returns a string representation of this instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' For example, OrderID 42 with OrderNumber "A100" gives "42: A100". A new order with no
        ' number set gives "-1: ".
        Return String.Format("{0}: {1}", Me.m_intOrderID, Me.m_strOrderNumber)
    End Function

    ''' <summary>
    ''' Raises the PropertyChanged event.
    ''' </summary>
    ''' <param name="strProperty">The name of the changed property.</param>
    Protected Sub RaisePropertyChanged(strProperty As String)
        ' Handlers run synchronously on the caller's thread. With no handlers attached, nothing
        ' happens.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strProperty))
    End Sub

    ''' <summary>
    ''' Sets value and raises the PropertyChanged event.
    ''' </summary>
    ''' <typeparam name="T">The type of the value to be set.</typeparam>
    ''' <param name="tStore">The field that stores the value.</param>
    ''' <param name="tValue">The value to be set.</param>
    ''' <param name="strProperty">The name of the property to be raised.</param>
    ''' <returns>Returns true if the value has been set. Otherwise false.</returns>
    Protected Function SetValue(Of T)(ByRef tStore As T, tValue As T, strProperty As String) As Boolean
        ' Object.Equals boxes both values. Nothing equals Nothing for nullable types, strings
        ' compare ordinally, and Nothing differs from String.Empty.
        If Not Object.Equals(tStore, tValue) Then
            ' The field is written before the event is raised, so handlers that read the property
            ' see the new value.
            tStore = tValue
            Me.RaisePropertyChanged(strProperty)
            Return True
        Else
            Return False
        End If
    End Function

End Class

''' <summary>
''' This information is included on the order only when it is different
''' to that stored against the customer.
''' </summary>
<DataContract(Name:="SMSOrderDelivery", Namespace:="http://valtatia.com/SMSOrders/Data"), Serializable()>
<DebuggerStepThrough()>
Public Class SMSOrderDelivery
    Implements INotifyPropertyChanged, IEquatable(Of SMSOrderDelivery)

    ''' <summary>
    ''' This event fires when any property is changed.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Member variables"

    ''' <summary>
    ''' OnlineOrderID, PaymentReference, PaymentAmount and ExternalIdentifier start as Nothing,
    ''' while the other text fields start as String.Empty. Equals tells these apart, so a new
    ''' instance does not equal one whose text fields are Nothing. Equals, Clone and CopyFrom each
    ''' list every field, so a field added here must be added to all three.
    ''' </summary>
    Private m_lngOnlineOrderID As Nullable(Of Int64)
    Private m_strEmail As String = String.Empty
    Private m_strCompanyName As String = String.Empty
    Private m_strFirstName As String = String.Empty
    Private m_strLastName As String = String.Empty
    Private m_strAddress1 As String = String.Empty
    Private m_strAddress2 As String = String.Empty
    Private m_strCity As String = String.Empty
    Private m_strState As String = String.Empty
    Private m_strCountry As String = String.Empty
    Private m_strPostcode As String = String.Empty
    Private m_strPhone As String = String.Empty
    Private m_blnAllowMarketing As Boolean
    Private m_blnCompleted As Boolean
    Private m_blnPaid As Boolean
    Private m_strPaymentReference As String
    Private m_decPaymentAmount As Nullable(Of Decimal)
    Private m_strExternalIdentifier As String

#End Region

    ''' <summary>
    ''' Gets or sets the ID of the online order.
    ''' </summary>
    <DataMember()> _
    Public Property OnlineOrderID() As Nullable(Of Int64)
        Get
            Return Me.m_lngOnlineOrderID
        End Get
        Set(ByVal value As Nullable(Of Int64))
            ' Every setter in this class repeats this check, so the event fires only when the
            ' value actually changes.
            If Not Object.Equals(Me.m_lngOnlineOrderID, value) Then
                Me.m_lngOnlineOrderID = value
                Me.RaisePropertyChanged("OnlineOrderID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the email address for the online order.
    ''' </summary>
    <DataMember()> _
    Public Property Email() As String
        Get
            Return Me.m_strEmail
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strEmail, value) Then
                Me.m_strEmail = value
                Me.RaisePropertyChanged("Email")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the company name for the online order.
    ''' </summary>
    <DataMember()> _
    Public Property CompanyName() As String
        Get
            Return Me.m_strCompanyName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strCompanyName, value) Then
                Me.m_strCompanyName = value
                Me.RaisePropertyChanged("CompanyName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the first name for the online order user.
    ''' </summary>
    <DataMember()> _
    Public Property FirstName() As String
        Get
            Return Me.m_strFirstName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strFirstName, value) Then
                Me.m_strFirstName = value
                Me.RaisePropertyChanged("FirstName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the last name for the online order user.
    ''' </summary>
    <DataMember()> _
    Public Property LastName() As String
        Get
            Return Me.m_strLastName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strLastName, value) Then
                Me.m_strLastName = value
                Me.RaisePropertyChanged("LastName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the first address line for the online order.
    ''' </summary>
    ''' <remarks>
    ''' This will normally be a street address. It can be a PO Box address.
    ''' It could also be the name of a building occupant.
    ''' </remarks>
    <DataMember()> _
    Public Property Address1() As String
        Get
            Return Me.m_strAddress1
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strAddress1, value) Then
                Me.m_strAddress1 = value
                Me.RaisePropertyChanged("Address1")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the second address line for the online order.
    ''' </summary>
    ''' <remarks>
    ''' This could be a street address, a PO Box address, or a unit number.
    ''' It could also be the name of a building occupant.
    ''' </remarks>
    <DataMember()> _
    Public Property Address2() As String
        Get
            Return Me.m_strAddress2
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strAddress2, value) Then
                Me.m_strAddress2 = value
                Me.RaisePropertyChanged("Address2")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the city for the online order.
    ''' </summary>
    ''' <remarks>
    ''' This is the city part of the address.
    ''' </remarks>
    <DataMember()> _
    Public Property City() As String
        Get
            Return Me.m_strCity
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strCity, value) Then
                Me.m_strCity = value
                Me.RaisePropertyChanged("City")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the state for the online order.
    ''' </summary>
    ''' <remarks>
    ''' This is the state part of the address.
    ''' </remarks>
    <DataMember()> _
    Public Property State() As String
        Get
            Return Me.m_strState
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strState, value) Then
                Me.m_strState = value
                Me.RaisePropertyChanged("State")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the country for the online order.
    ''' </summary>
    ''' <remarks>
    ''' This is the country part of the address.
    ''' </remarks>
    <DataMember()> _
    Public Property Country() As String
        Get
            Return Me.m_strCountry
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strCountry, value) Then
                Me.m_strCountry = value
                Me.RaisePropertyChanged("Country")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the postcode for the online order.
    ''' </summary>
    ''' <remarks>
    ''' This is the postcode or zipcode part of the address.
    ''' </remarks>
    <DataMember()> _
    Public Property Postcode() As String
        Get
            Return Me.m_strPostcode
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strPostcode, value) Then
                Me.m_strPostcode = value
                Me.RaisePropertyChanged("Postcode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the phone number for the online order.
    ''' </summary>
    ''' <remarks>
    ''' This is a contact number.
    ''' </remarks>
    <DataMember()> _
    Public Property Phone() As String
        Get
            Return Me.m_strPhone
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strPhone, value) Then
                Me.m_strPhone = value
                Me.RaisePropertyChanged("Phone")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the online order has chosen to receive promotional messages.
    ''' </summary>
    <DataMember()> _
    Public Property AllowMarketing() As Boolean
        Get
            Return Me.m_blnAllowMarketing
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(Me.m_blnAllowMarketing, value) Then
                Me.m_blnAllowMarketing = value
                Me.RaisePropertyChanged("AllowMarketing")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the online order information was completely filled in.
    ''' </summary>
    <DataMember()> _
    Public Property Completed() As Boolean
        Get
            Return Me.m_blnCompleted
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(Me.m_blnCompleted, value) Then
                Me.m_blnCompleted = value
                Me.RaisePropertyChanged("Completed")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the online order information was paid for.
    ''' </summary>
    <DataMember()> _
    Public Property Paid() As Boolean
        Get
            Return Me.m_blnPaid
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(Me.m_blnPaid, value) Then
                Me.m_blnPaid = value
                Me.RaisePropertyChanged("Paid")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the payment reference for the online order.
    ''' </summary>
    <DataMember()> _
    Public Property PaymentReference() As String
        Get
            Return Me.m_strPaymentReference
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(Me.m_strPaymentReference, value) Then
                Me.m_strPaymentReference = value
                Me.RaisePropertyChanged("PaymentReference")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the total amount of money paid for the online order.
    ''' </summary>
    <DataMember()> _
    Public Property PaymentAmount() As Nullable(Of Decimal)
        Get
            Return Me.m_decPaymentAmount
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            If Not Object.Equals(Me.m_decPaymentAmount, value) Then
                Me.m_decPaymentAmount = value
                Me.RaisePropertyChanged("PaymentAmount")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets additional identifing text.
    ''' </summary>
    ''' <remarks>
    ''' Used to store additional data such as location details.
    ''' </remarks>
    <DataMember()> _
    Public Property ExternalIdentifier() As String
        Get
            Return Me.m_strExternalIdentifier
        End Get
        Set(value As String)
            If Not Object.Equals(Me.m_strExternalIdentifier, value) Then
                Me.m_strExternalIdentifier = value
                Me.RaisePropertyChanged("ExternalIdentifier")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raises the PropertyChanged event.
    ''' </summary>
    ''' <param name="strProperty">The name of the changed property.</param>
    Protected Sub RaisePropertyChanged(strProperty As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strProperty))
    End Sub

    ''' <summary>
    ''' A plain field copy that raises no events. The result Equals this instance.
    ''' </summary>
    Public Function Clone() As SMSOrderDelivery
        Return New SMSOrderDelivery() With {
            .m_lngOnlineOrderID = Me.m_lngOnlineOrderID,
            .m_strEmail = Me.m_strEmail,
            .m_strCompanyName = Me.m_strCompanyName,
            .m_strFirstName = Me.m_strFirstName,
            .m_strLastName = Me.m_strLastName,
            .m_strAddress1 = Me.m_strAddress1,
            .m_strAddress2 = Me.m_strAddress2,
            .m_strCity = Me.m_strCity,
            .m_strState = Me.m_strState,
            .m_strCountry = Me.m_strCountry,
            .m_strPostcode = Me.m_strPostcode,
            .m_strPhone = Me.m_strPhone,
            .m_blnAllowMarketing = Me.m_blnAllowMarketing,
            .m_blnCompleted = Me.m_blnCompleted,
            .m_blnPaid = Me.m_blnPaid,
            .m_strPaymentReference = Me.m_strPaymentReference,
            .m_decPaymentAmount = Me.m_decPaymentAmount,
            .m_strExternalIdentifier = Me.m_strExternalIdentifier
        }
    End Function

    ''' <summary>
    ''' other must not be Nothing, because its fields are read directly. Only this typed overload is
    ''' defined, so Object.Equals(Object) and GetHashCode stay reference-based.
    ''' </summary>
    Public Overloads Function Equals(other As SMSOrderDelivery) As Boolean Implements IEquatable(Of SMSOrderDelivery).Equals

        ' Compares the same fields that Clone copies. Payment amounts compare by value, so 10.0
        ' equals 10.00. Strings compare case-sensitively, and Nothing does not equal String.Empty.
        If _
            Object.Equals(Me.m_lngOnlineOrderID, other.m_lngOnlineOrderID) AndAlso
            Object.Equals(Me.m_strEmail, other.m_strEmail) AndAlso
            Object.Equals(Me.m_strCompanyName, other.m_strCompanyName) AndAlso
            Object.Equals(Me.m_strFirstName, other.m_strFirstName) AndAlso
            Object.Equals(Me.m_strLastName, other.m_strLastName) AndAlso
            Object.Equals(Me.m_strAddress1, other.m_strAddress1) AndAlso
            Object.Equals(Me.m_strAddress2, other.m_strAddress2) AndAlso
            Object.Equals(Me.m_strCity, other.m_strCity) AndAlso
            Object.Equals(Me.m_strState, other.m_strState) AndAlso
            Object.Equals(Me.m_strCountry, other.m_strCountry) AndAlso
            Object.Equals(Me.m_strPostcode, other.m_strPostcode) AndAlso
            Object.Equals(Me.m_strPhone, other.m_strPhone) AndAlso
            Object.Equals(Me.m_blnAllowMarketing, other.m_blnAllowMarketing) AndAlso
            Object.Equals(Me.m_blnCompleted, other.m_blnCompleted) AndAlso
            Object.Equals(Me.m_blnPaid, other.m_blnPaid) AndAlso
            Object.Equals(Me.m_strPaymentReference, other.m_strPaymentReference) AndAlso
            Object.Equals(Me.m_decPaymentAmount, other.m_decPaymentAmount) AndAlso
            Object.Equals(Me.m_strExternalIdentifier, other.m_strExternalIdentifier) _
        Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Goes through the property setters, so PropertyChanged fires once for each field that differs
    ''' and not for equal ones. Afterwards Equals(other) is True. other must not be Nothing.
    ''' </summary>
    Public Sub CopyFrom(other As SMSOrderDelivery)
        Me.OnlineOrderID = other.m_lngOnlineOrderID
        Me.Email = other.m_strEmail
        Me.CompanyName = other.m_strCompanyName
        Me.FirstName = other.m_strFirstName
        Me.LastName = other.m_strLastName
        Me.Address1 = other.m_strAddress1
        Me.Address2 = other.m_strAddress2
        Me.City = other.m_strCity
        Me.State = other.m_strState
        Me.Country = other.m_strCountry
        Me.Postcode = other.m_strPostcode
        Me.Phone = other.m_strPhone
        Me.AllowMarketing = other.m_blnAllowMarketing
        Me.Completed = other.m_blnCompleted
        Me.Paid = other.m_blnPaid
        Me.PaymentReference = other.m_strPaymentReference
        Me.PaymentAmount = other.m_decPaymentAmount
        Me.ExternalIdentifier = other.m_strExternalIdentifier
    End Sub

End Class

End Namespace

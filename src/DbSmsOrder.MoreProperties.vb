' Exposes a further set of order fields as nullable value or string properties that all follow one
' setter pattern. Each setter compares the incoming value with its backing field using
' Object.Equals. Only when they differ does it store the value, set m_blnIsDirty and call
' RaisePropertyChanged with the property's name, so assigning an equal value leaves the flag and
' listeners untouched. Within each setter the field is stored and the flag set before the
' notification call, so a listener that reads the property or the flag during that call already
' sees the new state.
Imports System.ComponentModel

Partial Friend Class DbSmsOrder
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' A record built by the parameterless constructor counts as new, one read from the database
    ''' does not; both start clean. The dirty flag turns True only when a setter sees a real change.
    ''' </summary>
    Private m_blnIsNew As Boolean


    ''' <summary>
    ''' Object.Equals boxes both Date? values, and Nothing is equal only to Nothing. Clearing a date
    ''' that was set, or setting one that was empty, therefore counts as a change, while assigning
    ''' the same date twice does nothing the second time.
    ''' </summary>
    Public Property OrderExchangeRateDate As Date?
        Get
            Return m_dOrderExchangeRateDate
        End Get
        Set(value As Date?)
            If Not Object.Equals(m_dOrderExchangeRateDate, value) Then
                m_dOrderExchangeRateDate = value
                m_blnIsDirty = True
                ' The name is a hand-typed literal and must match the property name exactly,
                ' because a rename of the property would not update this string.
                RaisePropertyChanged("OrderExchangeRateDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Strings compare by Object.Equals, which is ordinal and case-sensitive with no trimming. For
    ''' example, "ab12" to "AB12" marks the record dirty, and so does "" to Nothing, since an empty
    ''' string and Nothing are not equal here.
    ''' </summary>
    Public Property OrderExchangeRateDealNumber As String
        Get
            Return m_strOrderExchangeRateDealNumber
        End Get
        Set(value As String)
            If Not Object.Equals(m_strOrderExchangeRateDealNumber, value) Then
                m_strOrderExchangeRateDealNumber = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderExchangeRateDealNumber")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean? has three states. Going from Nothing to False is a real change, and it sets the
    ''' dirty flag and raises the notification even though both might read as "not locked".
    ''' </summary>
    Public Property OrderExchangeRateLocked As Boolean?
        Get
            Return m_blnOrderExchangeRateLocked
        End Get
        Set(value As Boolean?)
            If Not Object.Equals(m_blnOrderExchangeRateLocked, value) Then
                m_blnOrderExchangeRateLocked = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderExchangeRateLocked")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is set only through its own setter and does not touch any other flag in this class.
    ''' </summary>
    Public Property OrderPOReceiveConfirmed As Boolean?
        Get
            Return m_blnOrderPOReceiveConfirmed
        End Get
        Set(value As Boolean?)
            If Not Object.Equals(m_blnOrderPOReceiveConfirmed, value) Then
                m_blnOrderPOReceiveConfirmed = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderPOReceiveConfirmed")
            End If
        End Set
    End Property

    ''' <summary>
    ''' OrderProcessed and OrderProcessedDate are independent. Setting one never fills in or clears
    ''' the other, so a caller who wants both must assign both, and each assignment raises its own
    ''' notification.
    ''' </summary>
    Public Property OrderProcessed As Boolean?
        Get
            Return m_blnOrderProcessed
        End Get
        Set(value As Boolean?)
            If Not Object.Equals(m_blnOrderProcessed, value) Then
                m_blnOrderProcessed = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderProcessed")
            End If
        End Set
    End Property

    Public Property OrderProcessedDate As Date?
        Get
            Return m_dOrderProcessedDate
        End Get
        Set(value As Date?)
            If Not Object.Equals(m_dOrderProcessedDate, value) Then
                m_dOrderProcessedDate = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderProcessedDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The same three-state Boolean? rule applies: Nothing and False are distinct values for the
    ''' dirty check.
    ''' </summary>
    Public Property OrderEmailed As Boolean?
        Get
            Return m_blnOrderEmailed
        End Get
        Set(value As Boolean?)
            If Not Object.Equals(m_blnOrderEmailed, value) Then
                m_blnOrderEmailed = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderEmailed")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The value is stored exactly as given, with no trimming or format check, so "X1 " and "X1"
    ''' count as different.
    ''' </summary>
    Public Property OrderASNNumber As String
        Get
            Return m_strOrderASNNumber
        End Get
        Set(value As String)
            If Not Object.Equals(m_strOrderASNNumber, value) Then
                m_strOrderASNNumber = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderASNNumber")
            End If
        End Set
    End Property

    ''' <summary>
    ''' For Integer?, Nothing and 0 are distinct. Replacing Nothing with 0 marks the record dirty
    ''' and notifies.
    ''' </summary>
    Public Property IncotermID As Integer?
        Get
            Return m_intIncotermID
        End Get
        Set(value As Integer?)
            If Not Object.Equals(m_intIncotermID, value) Then
                m_intIncotermID = value
                m_blnIsDirty = True
                RaisePropertyChanged("IncotermID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' OrderEmailNotified and OrderEmailNotifiedDate are separate properties. Each one only changes
    ''' its own field.
    ''' </summary>
    Public Property OrderEmailNotified As Boolean?
        Get
            Return m_blnOrderEmailNotified
        End Get
        Set(value As Boolean?)
            If Not Object.Equals(m_blnOrderEmailNotified, value) Then
                m_blnOrderEmailNotified = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderEmailNotified")
            End If
        End Set
    End Property

    Public Property OrderEmailNotifiedDate As Date?
        Get
            Return m_dOrderEmailNotifiedDate
        End Get
        Set(value As Date?)
            If Not Object.Equals(m_dOrderEmailNotifiedDate, value) Then
                m_dOrderEmailNotifiedDate = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderEmailNotifiedDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Nothing-to-True or True-to-Nothing assignment both count as changes. Only an identical
    ''' value, including Nothing over Nothing, is skipped.
    ''' </summary>
    Public Property OrderApplyFreight As Boolean?
        Get
            Return m_blnOrderApplyFreight
        End Get
        Set(value As Boolean?)
            If Not Object.Equals(m_blnOrderApplyFreight, value) Then
                m_blnOrderApplyFreight = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderApplyFreight")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The buyer, supplier and ship-to codes compare case-sensitively. Changing only the letter
    ''' case of a code still dirties the record.
    ''' </summary>
    Public Property OrderBuyerCode As String
        Get
            Return m_strOrderBuyerCode
        End Get
        Set(value As String)
            If Not Object.Equals(m_strOrderBuyerCode, value) Then
                m_strOrderBuyerCode = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderBuyerCode")
            End If
        End Set
    End Property

    Public Property OrderSupplierCode As String
        Get
            Return m_strOrderSupplierCode
        End Get
        Set(value As String)
            If Not Object.Equals(m_strOrderSupplierCode, value) Then
                m_strOrderSupplierCode = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderSupplierCode")
            End If
        End Set
    End Property

    Public Property OrderShipToDCCode As String
        Get
            Return m_strOrderShipToDCCode
        End Get
        Set(value As String)
            If Not Object.Equals(m_strOrderShipToDCCode, value) Then
                m_strOrderShipToDCCode = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderShipToDCCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The version is held as text, so "1" and "01" are different values here even though they
    ''' would be equal as numbers.
    ''' </summary>
    Public Property OrderVersionNo As String
        Get
            Return m_strOrderVersionNo
        End Get
        Set(value As String)
            If Not Object.Equals(m_strOrderVersionNo, value) Then
                m_strOrderVersionNo = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderVersionNo")
            End If
        End Set
    End Property

    Public Property OrderDeliveryDate As Date?
        Get
            Return m_dOrderDeliveryDate
        End Get
        Set(value As Date?)
            If Not Object.Equals(m_dOrderDeliveryDate, value) Then
                m_dOrderDeliveryDate = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' OrderLockMachine and OrderLockBy are plain strings with no coupling. Setting them only
    ''' stores the value, sets the dirty flag and notifies, and it places no lock itself.
    ''' </summary>
    Public Property OrderLockMachine As String
        Get
            Return m_strOrderLockMachine
        End Get
        Set(value As String)
            If Not Object.Equals(m_strOrderLockMachine, value) Then
                m_strOrderLockMachine = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderLockMachine")
            End If
        End Set
    End Property

    Public Property OrderLockBy As String
        Get
            Return m_strOrderLockBy
        End Get
        Set(value As String)
            If Not Object.Equals(m_strOrderLockBy, value) Then
                m_strOrderLockBy = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderLockBy")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The same rule applies as for IncotermID: Nothing to 0 is a change, and 0 to 0 is not.
    ''' </summary>
    Public Property PaymentTermID As Integer?
        Get
            Return m_intPaymentTermID
        End Get
        Set(value As Integer?)
            If Not Object.Equals(m_intPaymentTermID, value) Then
                m_intPaymentTermID = value
                m_blnIsDirty = True
                RaisePropertyChanged("PaymentTermID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Credit days are kept as a string with no numeric parsing, so "30" and "30.0" compare as
    ''' different and both are accepted as given.
    ''' </summary>
    Public Property OrderCreditDays As String
        Get
            Return m_strOrderCreditDays
        End Get
        Set(value As String)
            If Not Object.Equals(m_strOrderCreditDays, value) Then
                m_strOrderCreditDays = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderCreditDays")
            End If
        End Set
    End Property

    ''' <summary>
    ''' OrderPickSlipPrinted and OrderPickSlipPrintedDate are set independently. Neither setter
    ''' updates the other field.
    ''' </summary>
    Public Property OrderPickSlipPrinted As Boolean?
        Get
            Return m_blnOrderPickSlipPrinted
        End Get
        Set(value As Boolean?)
            If Not Object.Equals(m_blnOrderPickSlipPrinted, value) Then
                m_blnOrderPickSlipPrinted = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderPickSlipPrinted")
            End If
        End Set
    End Property

    Public Property OrderPickSlipPrintedDate As Date?
        Get
            Return m_dOrderPickSlipPrintedDate
        End Get
        Set(value As Date?)
            If Not Object.Equals(m_dOrderPickSlipPrintedDate, value) Then
                m_dOrderPickSlipPrintedDate = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderPickSlipPrintedDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The external ID is stored verbatim with no length or format check. Like every setter here, a
    ''' repeated identical value is a no-op, so it neither sets the dirty flag nor raises the
    ''' notification.
    ''' </summary>
    Public Property ExternalOrderID As String
        Get
            Return m_strExternalOrderID
        End Get
        Set(value As String)
            If Not Object.Equals(m_strExternalOrderID, value) Then
                m_strExternalOrderID = value
                m_blnIsDirty = True
                RaisePropertyChanged("ExternalOrderID")
            End If
        End Set
    End Property

End Class

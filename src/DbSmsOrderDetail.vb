Imports System.ComponentModel
Imports System.Data.SqlClient


Partial Friend Class DbSmsOrderDetail
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised only when a setter actually stores a different value. Assigning the current value
    ''' again raises nothing.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Being a Public Const, this value is copied into the code of any assembly that uses it when
    ''' that code is compiled. A change here only reaches other assemblies once they are rebuilt.
    ''' Nothing in this class states the unit, so the meaning of the number rests with the code that
    ''' reads it.
    ''' </summary>
    Public Const SQLTIMEOUT As Integer = 30000                  ' SQL Query Timeout
    ''' <summary>
    ''' This name has double underscores on both sides and is absent from EscapedSelectFields, so it
    ''' is never one of the selected columns.
    ''' </summary>
    Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

#Region " Property Names "

    ''' <summary>
    ''' Every name is already wrapped in square brackets, so it can go straight into T-SQL text even
    ''' if it clashes with a reserved word. There are 46 entries, one for each property below with
    ''' the same name. Keep the two lists in step when a field is added or renamed.
    ''' </summary>
    Public Shared ReadOnly EscapedSelectFields As String() = {
        "[OrderID]", _
        "[ProductID]", _
        "[OrderItemType]", _
        "[ItemUnitPrice]", _
        "[ItemQuantity]", _
        "[OrderItemWeight]", _
        "[OrderItemQuantity]", _
        "[ProductPick]", _
        "[PriceChangeReason]", _
        "[OrderItemWeightBased]", _
        "[InPickingList]", _
        "[OrderItemNote]", _
        "[OrderDetailsID]", _
        "[OrderItemPickInfo]", _
        "[OrderItemCost]", _
        "[OrderItemStatusCode]", _
        "[OrderItemReady]", _
        "[OrderItemIsProduced]", _
        "[OrdersDetailMinBBD]", _
        "[OrdersDetailMaxBBD]", _
        "[OrdersDetailBatchNo]", _
        "[OrdersDetailLock]", _
        "[OrdersDetailLockDate]", _
        "[OrdersDetailLockMachine]", _
        "[OrdersDetailLevelUpdated]", _
        "[OrdersDetailCartonCount]", _
        "[OrdersDetailCartonPicked]", _
        "[OrdersDetailOnlineLineID]", _
        "[OrdersDetailLotNo]", _
        "[OrdersDetailQtyPicked]", _
        "[OrdersDetailWgtPicked]", _
        "[OrdersDetailNotePicked]", _
        "[OrderDetailMarkProduction]", _
        "[OrderDetailPackageSize]", _
        "[ItemQuantityOriginal]", _
        "[OrdersDetailEANCode]", _
        "[OrdersDetailUnitPerLayer]", _
        "[OrdersDetailLayerPerPallet]", _
        "[OrdersDetailItemRefNo]", _
        "[OrdersDetailItemVendorRefNo]", _
        "[OrdersDetailUOM]", _
        "[OrdersDetailConsumerUnit]", _
        "[OrderItemPieces]", _
        "[OrdersDetailLockBy]", _
        "[OrdersDetailProductTax]", _
        "[ExternalOrderLineID]" _
    }
#End Region

#Region " Property declarations "

    ''' <summary>
    ''' The Integer default makes a new line start at 0. Assigning 0 to OrderID on a fresh object
    ''' therefore hits the guard, because Equals(0, 0) is True, so the field is not written and no
    ''' event is raised.
    ''' </summary>
    Private m_intOrderID As Integer
    ''' <summary>
    ''' If a clean line is moved to another order through this setter alone, its dirty flag still
    ''' reads False even though the event fires. Code that decides what to save from the flag alone
    ''' cannot see this change.
    ''' </summary>
    Public Property OrderID As Integer
        Get
            Return m_intOrderID
        End Get
        Set(value As Integer)
            ' This Equals is the shared Object.Equals, so both sides are boxed. It returns True
            ' when both are Nothing and compares value types by value. The guard keeps a repeated
            ' assignment from raising an event.
            If Equals(m_intOrderID, value) Then Return
            ' The field is written before RaisePropertyChanged is called. Anything reached from
            ' that call that reads OrderID through the getter already gets the new value, not the
            ' old one.
            m_intOrderID = value
            ' Bindings built on INotifyPropertyChanged match on the property name, so this literal
            ' has to stay identical to the property's name. If the property is renamed and the
            ' string is not, listeners keyed on the new name stop hearing about changes.
            RaisePropertyChanged("OrderID")
        End Set
    End Property

    Private m_intProductID As Integer
    ''' <summary>
    ''' This works like OrderID: it raises the event but never sets m_blnIsDirty. Swapping the
    ''' product on a clean line, for example from 12 to 15, leaves the line clean.
    ''' </summary>
    Public Property ProductID As Integer
        Get
            Return m_intProductID
        End Get
        Set(value As Integer)
            If Equals(m_intProductID, value) Then Return
            m_intProductID = value
            RaisePropertyChanged("ProductID")
        End Set
    End Property

    Private m_strOrderItemType As String
    ''' <summary>
    ''' Until something is assigned, the getter returns Nothing. Callers that concatenate, trim or
    ''' measure the value have to allow for that.
    ''' </summary>
    Public Property OrderItemType As String
        Get
            Return m_strOrderItemType
        End Get
        Set(value As String)
            ' String equality is ordinal and case-sensitive, so a change in letter case alone
            ' counts as a change and marks the line dirty. Nothing and an empty string are treated
            ' as different values.
            If Equals(m_strOrderItemType, value) Then Return
            m_strOrderItemType = value
            ' The flag is set before the event is raised, so a handler reacting to the change
            ' already finds the line marked as modified.
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemType")
        End Set
    End Property

    ''' <summary>
    ''' This Decimal is not nullable, so a new line starts at 0D and cannot hold "no price".
    ''' Assigning 0 to a fresh object is no change and leaves it clean, while assigning 0.01 sets
    ''' the dirty flag and raises the event.
    ''' </summary>
    Private m_decItemUnitPrice As Decimal
    Public Property ItemUnitPrice As Decimal
        Get
            Return m_decItemUnitPrice
        End Get
        Set(value As Decimal)
            ' Decimal equality compares the numeric value and ignores scale. Assigning 2.50 over
            ' 2.5 is therefore not a change: no dirty flag, no event, and the stored value keeps
            ' its old scale.
            If Equals(m_decItemUnitPrice, value) Then Return
            m_decItemUnitPrice = value
            m_blnIsDirty = True
            RaisePropertyChanged("ItemUnitPrice")
        End Set
    End Property

    ''' <summary>
    ''' Unlike ItemUnitPrice this value is nullable. A nullable that has a value boxes to a plain
    ''' Decimal, so the guard still ignores scale: assigning 5.0 over 5 raises nothing and keeps 5
    ''' stored.
    ''' </summary>
    Private m_decItemQuantity As Decimal?
    Public Property ItemQuantity As Decimal?
        Get
            Return m_decItemQuantity
        End Get
        Set(value As Decimal?)
            ' A nullable with no value boxes to Nothing, so going from Nothing to 0 counts as a
            ' change and going from Nothing to Nothing does not.
            If Equals(m_decItemQuantity, value) Then Return
            m_decItemQuantity = value
            m_blnIsDirty = True
            RaisePropertyChanged("ItemQuantity")
        End Set
    End Property

    ''' <summary>
    ''' Moving from 1.250 to Nothing is a change that dirties the line. Afterwards the getter
    ''' returns Nothing, not 0, so arithmetic on the result must test HasValue first.
    ''' </summary>
    Private m_decOrderItemWeight As Decimal?
    Public Property OrderItemWeight As Decimal?
        Get
            Return m_decOrderItemWeight
        End Get
        Set(value As Decimal?)
            If Equals(m_decOrderItemWeight, value) Then Return
            m_decOrderItemWeight = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemWeight")
        End Set
    End Property

    Private m_decOrderItemQuantity As Decimal?
    ''' <summary>
    ''' This property is separate from ItemQuantity, with its own field and event name. Setting one
    ''' never copies into the other, so both must be assigned if they are meant to agree.
    ''' </summary>
    Public Property OrderItemQuantity As Decimal?
        Get
            Return m_decOrderItemQuantity
        End Get
        Set(value As Decimal?)
            If Equals(m_decOrderItemQuantity, value) Then Return
            m_decOrderItemQuantity = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemQuantity")
        End Set
    End Property

    ''' <summary>
    ''' This is a plain Boolean starting at False, with no unknown state. On a new line only an
    ''' assignment of True gets past the guard and marks the line dirty; assigning False is ignored.
    ''' </summary>
    Private m_blnProductPick As Boolean
    Public Property ProductPick As Boolean
        Get
            Return m_blnProductPick
        End Get
        Set(value As Boolean)
            If Equals(m_blnProductPick, value) Then Return
            m_blnProductPick = value
            m_blnIsDirty = True
            RaisePropertyChanged("ProductPick")
        End Set
    End Property

    Private m_strPriceChangeReason As String
    Public Property PriceChangeReason As String
        Get
            Return m_strPriceChangeReason
        End Get
        Set(value As String)
            If Equals(m_strPriceChangeReason, value) Then Return
            m_strPriceChangeReason = value
            m_blnIsDirty = True
            RaisePropertyChanged("PriceChangeReason")
        End Set
    End Property

    Private m_blnOrderItemWeightBased As Boolean
    ''' <summary>
    ''' Nothing here links this flag to OrderItemWeight or OrdersDetailWgtPicked. Turning it on or
    ''' off leaves those values untouched, and they can be set whatever this flag says.
    ''' </summary>
    Public Property OrderItemWeightBased As Boolean
        Get
            Return m_blnOrderItemWeightBased
        End Get
        Set(value As Boolean)
            If Equals(m_blnOrderItemWeightBased, value) Then Return
            m_blnOrderItemWeightBased = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemWeightBased")
        End Set
    End Property

    Private m_blnInPickingList As Boolean
    Public Property InPickingList As Boolean
        Get
            Return m_blnInPickingList
        End Get
        Set(value As Boolean)
            If Equals(m_blnInPickingList, value) Then Return
            m_blnInPickingList = value
            m_blnIsDirty = True
            RaisePropertyChanged("InPickingList")
        End Set
    End Property

    Private m_strOrderItemNote As String
    ''' <summary>
    ''' The comparison counts whitespace, so "abc" and "abc " are different values. A trailing space
    ''' typed into the note marks the line dirty and raises the event, even though the text looks
    ''' the same.
    ''' </summary>
    Public Property OrderItemNote As String
        Get
            Return m_strOrderItemNote
        End Get
        Set(value As String)
            If Equals(m_strOrderItemNote, value) Then Return
            m_strOrderItemNote = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemNote")
        End Set
    End Property

    ''' <summary>
    ''' This is a nullable Integer, so a new line starts with Nothing here. Unlike OrderID,
    ''' assigning it marks the line dirty: going from Nothing to 17 sets the flag and raises the
    ''' event.
    ''' </summary>
    Private m_intOrderDetailsID As Integer?
    Public Property OrderDetailsID As Integer?
        Get
            Return m_intOrderDetailsID
        End Get
        Set(value As Integer?)
            If Equals(m_intOrderDetailsID, value) Then Return
            m_intOrderDetailsID = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderDetailsID")
        End Set
    End Property

    Private m_strOrderItemPickInfo As String
    Public Property OrderItemPickInfo As String
        Get
            Return m_strOrderItemPickInfo
        End Get
        Set(value As String)
            If Equals(m_strOrderItemPickInfo, value) Then Return
            m_strOrderItemPickInfo = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemPickInfo")
        End Set
    End Property

    Private m_decOrderItemCost As Decimal?
    ''' <summary>
    ''' No setter in this class checks sign or range, and that holds here too. A negative cost such
    ''' as -3.20 is stored and reported like any other value.
    ''' </summary>
    Public Property OrderItemCost As Decimal?
        Get
            Return m_decOrderItemCost
        End Get
        Set(value As Decimal?)
            If Equals(m_decOrderItemCost, value) Then Return
            m_decOrderItemCost = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemCost")
        End Set
    End Property

    Private m_strOrderItemStatusCode As String
    ''' <summary>
    ''' Any string is accepted, including Nothing and values outside whatever set of codes the
    ''' database expects. No check is made against a list.
    ''' </summary>
    Public Property OrderItemStatusCode As String
        Get
            Return m_strOrderItemStatusCode
        End Get
        Set(value As String)
            If Equals(m_strOrderItemStatusCode, value) Then Return
            m_strOrderItemStatusCode = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemStatusCode")
        End Set
    End Property

    ''' <summary>
    ''' This is three-state like OrdersDetailLock, and a new line starts at Nothing. Assigning False
    ''' to a fresh object is therefore a real change that dirties it.
    ''' </summary>
    Private m_blnOrderItemReady As Boolean?
    Public Property OrderItemReady As Boolean?
        Get
            Return m_blnOrderItemReady
        End Get
        Set(value As Boolean?)
            If Equals(m_blnOrderItemReady, value) Then Return
            m_blnOrderItemReady = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemReady")
        End Set
    End Property

    Private m_blnOrderItemIsProduced As Boolean?
    ''' <summary>
    ''' This is stored on its own, apart from OrderDetailMarkProduction. Setting either one never
    ''' updates the other.
    ''' </summary>
    Public Property OrderItemIsProduced As Boolean?
        Get
            Return m_blnOrderItemIsProduced
        End Get
        Set(value As Boolean?)
            If Equals(m_blnOrderItemIsProduced, value) Then Return
            m_blnOrderItemIsProduced = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemIsProduced")
        End Set
    End Property

    ''' <summary>
    ''' Nothing checks that this date is not later than OrdersDetailMaxBBD. Either date can be set
    ''' alone and in any order, so a minimum after the maximum is stored without complaint.
    ''' </summary>
    Private m_dOrdersDetailMinBBD As DateTime?
    Public Property OrdersDetailMinBBD As DateTime?
        Get
            Return m_dOrdersDetailMinBBD
        End Get
        Set(value As DateTime?)
            ' DateTime equality compares ticks only and ignores Kind. A value with the same ticks
            ' but a different Kind is not treated as a change, and the old Kind is kept.
            If Equals(m_dOrdersDetailMinBBD, value) Then Return
            m_dOrdersDetailMinBBD = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailMinBBD")
        End Set
    End Property

    Private m_dOrdersDetailMaxBBD As DateTime?
    ''' <summary>
    ''' This date is independent of OrdersDetailMinBBD. Clearing it to Nothing is a change even when
    ''' the minimum date is still set.
    ''' </summary>
    Public Property OrdersDetailMaxBBD As DateTime?
        Get
            Return m_dOrdersDetailMaxBBD
        End Get
        Set(value As DateTime?)
            If Equals(m_dOrdersDetailMaxBBD, value) Then Return
            m_dOrdersDetailMaxBBD = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailMaxBBD")
        End Set
    End Property

    Private m_strOrdersDetailBatchNo As String
    ''' <summary>
    ''' The batch number and OrdersDetailLotNo are separate strings. Neither setter copies into or
    ''' checks the other.
    ''' </summary>
    Public Property OrdersDetailBatchNo As String
        Get
            Return m_strOrdersDetailBatchNo
        End Get
        Set(value As String)
            If Equals(m_strOrdersDetailBatchNo, value) Then Return
            m_strOrdersDetailBatchNo = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailBatchNo")
        End Set
    End Property

    Private m_blnOrdersDetailLock As Boolean?
    ''' <summary>
    ''' This has three states: True, False and Nothing. The guard treats Nothing as distinct from
    ''' False, so setting a False lock to Nothing marks the line dirty and raises the event.
    ''' </summary>
    Public Property OrdersDetailLock As Boolean?
        Get
            Return m_blnOrdersDetailLock
        End Get
        Set(value As Boolean?)
            If Equals(m_blnOrdersDetailLock, value) Then Return
            m_blnOrdersDetailLock = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailLock")
        End Set
    End Property

    Private m_dOrdersDetailLockDate As DateTime?
    ''' <summary>
    ''' Ticks are compared exactly, so a lock time that differs by one millisecond from the stored
    ''' value counts as a change and dirties the line.
    ''' </summary>
    Public Property OrdersDetailLockDate As DateTime?
        Get
            Return m_dOrdersDetailLockDate
        End Get
        Set(value As DateTime?)
            If Equals(m_dOrdersDetailLockDate, value) Then Return
            m_dOrdersDetailLockDate = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailLockDate")
        End Set
    End Property

    Private m_strOrdersDetailLockMachine As String
    ''' <summary>
    ''' The lock fields (OrdersDetailLock, OrdersDetailLockDate, OrdersDetailLockMachine and
    ''' OrdersDetailLockBy) are set one at a time. Each raises only its own event, and none sets the
    ''' others, so a caller taking or releasing a lock must assign every field it needs and may see
    ''' up to four events.
    ''' </summary>
    Public Property OrdersDetailLockMachine As String
        Get
            Return m_strOrdersDetailLockMachine
        End Get
        Set(value As String)
            If Equals(m_strOrdersDetailLockMachine, value) Then Return
            m_strOrdersDetailLockMachine = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailLockMachine")
        End Set
    End Property

    Private m_blnOrdersDetailLevelUpdated As Boolean?
    ''' <summary>
    ''' This is a three-state flag like the other Boolean? fields. Going from Nothing to False is a
    ''' change, while going from False to False is not.
    ''' </summary>
    Public Property OrdersDetailLevelUpdated As Boolean?
        Get
            Return m_blnOrdersDetailLevelUpdated
        End Get
        Set(value As Boolean?)
            If Equals(m_blnOrdersDetailLevelUpdated, value) Then Return
            m_blnOrdersDetailLevelUpdated = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailLevelUpdated")
        End Set
    End Property

    Private m_intOrdersDetailCartonCount As Integer?
    Public Property OrdersDetailCartonCount As Integer?
        Get
            Return m_intOrdersDetailCartonCount
        End Get
        Set(value As Integer?)
            If Equals(m_intOrdersDetailCartonCount, value) Then Return
            m_intOrdersDetailCartonCount = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailCartonCount")
        End Set
    End Property

    Private m_intOrdersDetailCartonPicked As Integer?
    ''' <summary>
    ''' Nothing here caps this value at OrdersDetailCartonCount. Both properties take any Integer,
    ''' including negatives, so 12 picked against a count of 10 is stored as given.
    ''' </summary>
    Public Property OrdersDetailCartonPicked As Integer?
        Get
            Return m_intOrdersDetailCartonPicked
        End Get
        Set(value As Integer?)
            If Equals(m_intOrdersDetailCartonPicked, value) Then Return
            m_intOrdersDetailCartonPicked = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailCartonPicked")
        End Set
    End Property

    Private m_lngOrdersDetailOnlineLineID As Long?
    ''' <summary>
    ''' This is Long? rather than Integer?, so identifiers beyond 2,147,483,647 fit. The guard
    ''' compares boxed Long values, so assigning 5L over 5L raises nothing.
    ''' </summary>
    Public Property OrdersDetailOnlineLineID As Long?
        Get
            Return m_lngOrdersDetailOnlineLineID
        End Get
        Set(value As Long?)
            If Equals(m_lngOrdersDetailOnlineLineID, value) Then Return
            m_lngOrdersDetailOnlineLineID = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailOnlineLineID")
        End Set
    End Property

    Private m_strOrdersDetailLotNo As String
    Public Property OrdersDetailLotNo As String
        Get
            Return m_strOrdersDetailLotNo
        End Get
        Set(value As String)
            If Equals(m_strOrdersDetailLotNo, value) Then Return
            m_strOrdersDetailLotNo = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailLotNo")
        End Set
    End Property

    Private m_decOrdersDetailQtyPicked As Decimal?
    ''' <summary>
    ''' The picked quantity is kept apart from ItemQuantity and OrderItemQuantity. Recording a pick
    ''' here changes neither of them.
    ''' </summary>
    Public Property OrdersDetailQtyPicked As Decimal?
        Get
            Return m_decOrdersDetailQtyPicked
        End Get
        Set(value As Decimal?)
            If Equals(m_decOrdersDetailQtyPicked, value) Then Return
            m_decOrdersDetailQtyPicked = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailQtyPicked")
        End Set
    End Property

    Private m_decOrdersDetailWgtPicked As Decimal?
    ''' <summary>
    ''' The picked weight does not depend on OrderItemWeightBased. It can be set whether that flag
    ''' is True or False.
    ''' </summary>
    Public Property OrdersDetailWgtPicked As Decimal?
        Get
            Return m_decOrdersDetailWgtPicked
        End Get
        Set(value As Decimal?)
            If Equals(m_decOrdersDetailWgtPicked, value) Then Return
            m_decOrdersDetailWgtPicked = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailWgtPicked")
        End Set
    End Property

    Private m_strOrdersDetailNotePicked As String
    Public Property OrdersDetailNotePicked As String
        Get
            Return m_strOrdersDetailNotePicked
        End Get
        Set(value As String)
            If Equals(m_strOrdersDetailNotePicked, value) Then Return
            m_strOrdersDetailNotePicked = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailNotePicked")
        End Set
    End Property

    Private m_blnOrderDetailMarkProduction As Boolean?
    Public Property OrderDetailMarkProduction As Boolean?
        Get
            Return m_blnOrderDetailMarkProduction
        End Get
        Set(value As Boolean?)
            If Equals(m_blnOrderDetailMarkProduction, value) Then Return
            m_blnOrderDetailMarkProduction = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderDetailMarkProduction")
        End Set
    End Property

    Private m_decOrderDetailPackageSize As Decimal?
    ''' <summary>
    ''' The package size is a Decimal, so it follows the same scale rule: assigning 6.00 over 6 is
    ''' no change.
    ''' </summary>
    Public Property OrderDetailPackageSize As Decimal?
        Get
            Return m_decOrderDetailPackageSize
        End Get
        Set(value As Decimal?)
            If Equals(m_decOrderDetailPackageSize, value) Then Return
            m_decOrderDetailPackageSize = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderDetailPackageSize")
        End Set
    End Property

    Private m_decItemQuantityOriginal As Decimal?
    ''' <summary>
    ''' Setting ItemQuantity copies nothing into this field. It changes only through its own setter,
    ''' so keeping the first quantity is up to the caller.
    ''' </summary>
    Public Property ItemQuantityOriginal As Decimal?
        Get
            Return m_decItemQuantityOriginal
        End Get
        Set(value As Decimal?)
            If Equals(m_decItemQuantityOriginal, value) Then Return
            m_decItemQuantityOriginal = value
            m_blnIsDirty = True
            RaisePropertyChanged("ItemQuantityOriginal")
        End Set
    End Property

    Private m_strOrdersDetailEANCode As String
    ''' <summary>
    ''' The code is held as a string, so leading zeros survive. "0123" and "123" therefore count as
    ''' different values.
    ''' </summary>
    Public Property OrdersDetailEANCode As String
        Get
            Return m_strOrdersDetailEANCode
        End Get
        Set(value As String)
            If Equals(m_strOrdersDetailEANCode, value) Then Return
            m_strOrdersDetailEANCode = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailEANCode")
        End Set
    End Property

    Private m_intOrdersDetailUnitPerLayer As Integer?
    ''' <summary>
    ''' This class multiplies nothing with OrdersDetailLayerPerPallet. No units-per-pallet figure is
    ''' derived here, and both values are stored only as assigned.
    ''' </summary>
    Public Property OrdersDetailUnitPerLayer As Integer?
        Get
            Return m_intOrdersDetailUnitPerLayer
        End Get
        Set(value As Integer?)
            If Equals(m_intOrdersDetailUnitPerLayer, value) Then Return
            m_intOrdersDetailUnitPerLayer = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailUnitPerLayer")
        End Set
    End Property

    Private m_intOrdersDetailLayerPerPallet As Integer?
    Public Property OrdersDetailLayerPerPallet As Integer?
        Get
            Return m_intOrdersDetailLayerPerPallet
        End Get
        Set(value As Integer?)
            If Equals(m_intOrdersDetailLayerPerPallet, value) Then Return
            m_intOrdersDetailLayerPerPallet = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailLayerPerPallet")
        End Set
    End Property

    Private m_strOrdersDetailItemRefNo As String
    Public Property OrdersDetailItemRefNo As String
        Get
            Return m_strOrdersDetailItemRefNo
        End Get
        Set(value As String)
            If Equals(m_strOrdersDetailItemRefNo, value) Then Return
            m_strOrdersDetailItemRefNo = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailItemRefNo")
        End Set
    End Property

    Private m_strOrdersDetailItemVendorRefNo As String
    Public Property OrdersDetailItemVendorRefNo As String
        Get
            Return m_strOrdersDetailItemVendorRefNo
        End Get
        Set(value As String)
            If Equals(m_strOrdersDetailItemVendorRefNo, value) Then Return
            m_strOrdersDetailItemVendorRefNo = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailItemVendorRefNo")
        End Set
    End Property

    Private m_strOrdersDetailUOM As String
    ''' <summary>
    ''' The unit of measure is compared ordinally, so "KG" over "kg" counts as a change and marks
    ''' the line dirty.
    ''' </summary>
    Public Property OrdersDetailUOM As String
        Get
            Return m_strOrdersDetailUOM
        End Get
        Set(value As String)
            If Equals(m_strOrdersDetailUOM, value) Then Return
            m_strOrdersDetailUOM = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailUOM")
        End Set
    End Property

    Private m_strOrdersDetailConsumerUnit As String
    Public Property OrdersDetailConsumerUnit As String
        Get
            Return m_strOrdersDetailConsumerUnit
        End Get
        Set(value As String)
            If Equals(m_strOrdersDetailConsumerUnit, value) Then Return
            m_strOrdersDetailConsumerUnit = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailConsumerUnit")
        End Set
    End Property

    Private m_intOrderItemPieces As Integer?
    ''' <summary>
    ''' The piece count is nullable and starts as Nothing. Assigning 0 to a new line is therefore a
    ''' change, unlike ProductID, where 0 is the default.
    ''' </summary>
    Public Property OrderItemPieces As Integer?
        Get
            Return m_intOrderItemPieces
        End Get
        Set(value As Integer?)
            If Equals(m_intOrderItemPieces, value) Then Return
            m_intOrderItemPieces = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrderItemPieces")
        End Set
    End Property

    Private m_strOrdersDetailLockBy As String
    ''' <summary>
    ''' This is one of the four lock fields described at OrdersDetailLockMachine. Setting it has no
    ''' effect on OrdersDetailLock itself.
    ''' </summary>
    Public Property OrdersDetailLockBy As String
        Get
            Return m_strOrdersDetailLockBy
        End Get
        Set(value As String)
            If Equals(m_strOrdersDetailLockBy, value) Then Return
            m_strOrdersDetailLockBy = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailLockBy")
        End Set
    End Property

    Private m_blnOrdersDetailProductTax As Boolean?
    ''' <summary>
    ''' Nothing here works out tax. This is only a stored three-state flag with the same
    ''' Nothing-versus-False guard as the other Boolean? fields.
    ''' </summary>
    Public Property OrdersDetailProductTax As Boolean?
        Get
            Return m_blnOrdersDetailProductTax
        End Get
        Set(value As Boolean?)
            If Equals(m_blnOrdersDetailProductTax, value) Then Return
            m_blnOrdersDetailProductTax = value
            m_blnIsDirty = True
            RaisePropertyChanged("OrdersDetailProductTax")
        End Set
    End Property

    Private m_strExternalOrderLineID As String
    ''' <summary>
    ''' This identifier is a string, unlike the Long? OrdersDetailOnlineLineID. Any text is accepted
    ''' with no numeric check, and the two are never compared or synchronised here.
    ''' </summary>
    Public Property ExternalOrderLineID As String
        Get
            Return m_strExternalOrderLineID
        End Get
        Set(value As String)
            If Equals(m_strExternalOrderLineID, value) Then Return
            m_strExternalOrderLineID = value
            m_blnIsDirty = True
            RaisePropertyChanged("ExternalOrderLineID")
        End Set
    End Property

#End Region

#Region " State Fields "

    ''' <summary>
    ''' A line built by the parameterless constructor counts as new until other code sets this to
    ''' False; a line read from the database is not new.
    ''' </summary>
    Private m_blnIsNew As Boolean
    ''' <summary>
    ''' Starts False. Every setter except OrderID and ProductID turns it on, and nothing here turns
    ''' it off again. Filling an object through its properties therefore leaves it dirty unless the
    ''' flag is reset afterwards.
    ''' </summary>
    Private m_blnIsDirty As Boolean

#End Region

End Class

Imports System.ServiceModel
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Microsoft.VisualBasic



Partial Friend Class DbSmsOrder
Implements INotifyPropertyChanged


	#Region "Public properties"

          ''' <summary>
          ''' Holds one row of order data as an object that reports its own edits. Each public
          ''' property wraps a private backing field. Its setter compares the old and new values
          ''' with Object.Equals, and only when they differ does it write the field, set the shared
          ''' m_blnIsDirty flag and call RaisePropertyChanged with the property's name as a literal.
          ''' That flag is the one piece of state every setter but OrderID's touches, and nothing
          ''' here clears it. EscapedSelectFields names a column for every backing field in
          ''' declaration order, including the trailing fields no property wraps, so reading rows by
          ''' position relies on both orders matching.
          ''' </summary>
          Public Const SQLTIMEOUT As Integer = 30000

          ''' <summary>
          ''' "__MODIFIED__" is not among EscapedSelectFields, so a select built from that list
          ''' never reads a column by this name. Keep the two distinct if either changes.
          ''' </summary>
          Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

	''' <summary>
	''' OrderID is the one property whose setter leaves m_blnIsDirty alone. Assigning a key
	''' raises PropertyChanged but does not by itself mark the record as changed, so code
	''' that decides a save from the dirty flag will not see a key-only change.
	''' </summary>
	Public Property OrderID() As Integer
		Get
			' The getter hands back the field with no check or conversion. An instance whose key
			' was never assigned reads 0, the Integer default, rather than an absent value.
			Return m_intOrderID
		End Get
		Set(value As Integer)
			' Object.Equals boxes both Integers and compares their values. Reassigning the
			' current value is a no-op: the field is not written and no event is raised.
			If ([Object].Equals(m_intOrderID, value) <> True) Then
				m_intOrderID = value
				Me.RaisePropertyChanged("OrderID")
			End If
		End Set
	End Property
	''' <summary>
	''' Starts at 0. On a fresh instance, setting OrderID to 0 finds Equals(0, 0) True and does
	''' nothing at all, so no listener hears about it.
	''' </summary>
	Private m_intOrderID As Integer
	''' <summary>
	''' A non-nullable Integer, so an unassigned employee reads 0 and the property has no way to
	''' hold an absent value. A nullable column would need the Nullable(Of Integer) pattern used
	''' from CompanyID onward.
	''' </summary>
	Public Property EmployeeID() As Integer
		Get
			Return m_intEmployeeID
		End Get
		Set(value As Integer)
			' Every setter from here on follows the same order: compare, store, set
			' m_blnIsDirty, then raise. The field is written before the event, so a
			' handler reading the property sees the new value. Raising first would hand
			' listeners the old one.
			If ([Object].Equals(m_intEmployeeID, value) <> True) Then
				m_intEmployeeID = value
				' The flag is set only inside the changed branch. If EmployeeID holds 7 and 7 is
				' assigned again, the block is skipped, so a record that was clean stays clean. A
				' record that was already dirty also stays dirty, since this line never writes
				' False.
				m_blnIsDirty = True
				' Each real change produces exactly one call, named by this setter's own literal.
				' Changing two properties therefore produces two separate calls, in the order the
				' assignments run.
				Me.RaisePropertyChanged("EmployeeID")
			End If
		End Set
	End Property
	''' <summary>
	''' Defaults to 0 until the setter or other code in the class writes it.
	''' </summary>
	Private m_intEmployeeID As Integer
	''' <summary>
	''' Date equality compares Ticks only and ignores Kind. A value with the same ticks but
	''' a different Kind counts as unchanged, and the old Kind is kept. Being non-nullable,
	''' this holds Date.MinValue until assigned and cannot record "no date", unlike the
	''' Nullable(Of Date) columns further down.
	''' </summary>
	Public Property OrderedDate() As Date
		Get
			Return m_dOrderedDate
		End Get
		Set(value As Date)
			If ([Object].Equals(m_dOrderedDate, value) <> True) Then
				m_dOrderedDate = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderedDate")
			End If
		End Set
	End Property
	Private m_dOrderedDate As Date
	''' <summary>
	''' String comparison here is ordinal and case-sensitive, so changing "ab" to "AB" is a
	''' change and marks the record dirty. Nothing never equals a non-Nothing string, so
	''' setting the property to Nothing from any value also counts as a change.
	''' </summary>
	Public Property OrderInstructions() As String
		Get
			Return m_strOrderInstructions
		End Get
		Set(value As String)
			' For strings, Object.Equals checks reference identity and then ordinal character
			' equality. For example, "abc" and "abc " differ because of the trailing space, so
			' padding added by an input source marks the record dirty even though the text looks
			' the same.
			If ([Object].Equals(m_strOrderInstructions, value) <> True) Then
				m_strOrderInstructions = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderInstructions")
			End If
		End Set
	End Property
	Private m_strOrderInstructions As String
	''' <summary>
	''' Defaults to False. On a new instance, assigning False changes nothing and raises nothing, so
	''' only a move to True makes a fresh record dirty through this property.
	''' </summary>
	Public Property OrderPackaged() As Boolean
		Get
			Return m_blnOrderPackaged
		End Get
		Set(value As Boolean)
			If ([Object].Equals(m_blnOrderPackaged, value) <> True) Then
				m_blnOrderPackaged = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderPackaged")
			End If
		End Set
	End Property
	Private m_blnOrderPackaged As Boolean
	Public Property OrderPickup() As Boolean
		Get
			Return m_blnOrderPickup
		End Get
		Set(value As Boolean)
			If ([Object].Equals(m_blnOrderPickup, value) <> True) Then
				m_blnOrderPickup = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderPickup")
			End If
		End Set
	End Property
	Private m_blnOrderPickup As Boolean
	''' <summary>
	''' Behaves like OrderedDate: non-nullable, Date.MinValue until assigned, and compared by ticks.
	''' It cannot hold an absent checkout date either.
	''' </summary>
	Public Property OrderCheckoutDate() As Date
		Get
			Return m_dOrderCheckoutDate
		End Get
		Set(value As Date)
			If ([Object].Equals(m_dOrderCheckoutDate, value) <> True) Then
				m_dOrderCheckoutDate = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderCheckoutDate")
			End If
		End Set
	End Property
	Private m_dOrderCheckoutDate As Date
	Public Property OrderInactive() As Boolean
		Get
			Return m_blnOrderInactive
		End Get
		Set(value As Boolean)
			If ([Object].Equals(m_blnOrderInactive, value) <> True) Then
				m_blnOrderInactive = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderInactive")
			End If
		End Set
	End Property
	Private m_blnOrderInactive As Boolean
	Public Property OrderNo() As String
		Get
			Return m_strOrderNo
		End Get
		Set(value As String)
			If ([Object].Equals(m_strOrderNo, value) <> True) Then
				m_strOrderNo = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderNo")
			End If
		End Set
	End Property
	Private m_strOrderNo As String
	''' <summary>
	''' No setter looks at any other property. OrderHalfPackaged and OrderPackaged can both be True
	''' at once, and setting one never clears or adjusts the other.
	''' </summary>
	Public Property OrderHalfPackaged() As Boolean
		Get
			Return m_blnOrderHalfPackaged
		End Get
		Set(value As Boolean)
			If ([Object].Equals(m_blnOrderHalfPackaged, value) <> True) Then
				m_blnOrderHalfPackaged = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderHalfPackaged")
			End If
		End Set
	End Property
	Private m_blnOrderHalfPackaged As Boolean
	''' <summary>
	''' Boxing a Nullable with no value yields Nothing, so Object.Equals(Nothing, Nothing)
	''' is True and clearing an already empty value raises nothing. Nothing and 0 differ, so
	''' 0 replacing Nothing counts as a change.
	''' </summary>
	Public Property CompanyID() As Nullable(Of Integer)
		Get
			Return m_intCompanyID
		End Get
		Set(value As Nullable(Of Integer))
			' Once both sides have values, the comparison falls through to Integer equality, so 5
			' replacing 5 is skipped. A value replacing Nothing, or Nothing replacing a value,
			' always passes the test and marks the record dirty.
			If ([Object].Equals(m_intCompanyID, value) <> True) Then
				m_intCompanyID = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("CompanyID")
			End If
		End Set
	End Property
	''' <summary>
	''' Starts as Nothing (HasValue False), so a new instance reports no company until one is
	''' assigned.
	''' </summary>
	Private m_intCompanyID As Nullable(Of Integer)
	Public Property OrderNote() As String
		Get
			Return m_strOrderNote
		End Get
		Set(value As String)
			If ([Object].Equals(m_strOrderNote, value) <> True) Then
				m_strOrderNote = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderNote")
			End If
		End Set
	End Property
	Private m_strOrderNote As String
	Public Property OrderDelivery() As Boolean
		Get
			Return m_blnOrderDelivery
		End Get
		Set(value As Boolean)
			If ([Object].Equals(m_blnOrderDelivery, value) <> True) Then
				m_blnOrderDelivery = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderDelivery")
			End If
		End Set
	End Property
	Private m_blnOrderDelivery As Boolean
	''' <summary>
	''' Although named as an ID, this holds a String, and comparison is by characters, not by
	''' number. For example, "007" replacing "7" counts as a change and raises the event.
	''' </summary>
	Public Property OrderAccountID() As String
		Get
			Return m_strOrderAccountID
		End Get
		Set(value As String)
			If ([Object].Equals(m_strOrderAccountID, value) <> True) Then
				m_strOrderAccountID = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderAccountID")
			End If
		End Set
	End Property
	Private m_strOrderAccountID As String
	''' <summary>
	''' Nullable(Of Boolean) has three states. Moving False to Nothing, or Nothing to False,
	''' is a change that marks the record dirty and raises the event, even though both read
	''' as False through GetValueOrDefault.
	''' </summary>
	Public Property OrderReady() As Nullable(Of Boolean)
		Get
			Return m_blnOrderReady
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderReady, value) <> True) Then
				m_blnOrderReady = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderReady")
			End If
		End Set
	End Property
	Private m_blnOrderReady As Nullable(Of Boolean)
	Public Property OrderExported() As Nullable(Of Boolean)
		Get
			Return m_blnOrderExported
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderExported, value) <> True) Then
				m_blnOrderExported = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderExported")
			End If
		End Set
	End Property
	Private m_blnOrderExported As Nullable(Of Boolean)
	''' <summary>
	''' The setter applies no range check. A negative or zero count is stored, marks the
	''' record dirty and raises the event like any other value.
	''' </summary>
	Public Property OrderHookCount() As Nullable(Of Integer)
		Get
			Return m_intOrderHookCount
		End Get
		Set(value As Nullable(Of Integer))
			If ([Object].Equals(m_intOrderHookCount, value) <> True) Then
				m_intOrderHookCount = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderHookCount")
			End If
		End Set
	End Property
	Private m_intOrderHookCount As Nullable(Of Integer)
	Public Property OrderCartonCount() As Nullable(Of Integer)
		Get
			Return m_intOrderCartonCount
		End Get
		Set(value As Nullable(Of Integer))
			If ([Object].Equals(m_intOrderCartonCount, value) <> True) Then
				m_intOrderCartonCount = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderCartonCount")
			End If
		End Set
	End Property
	Private m_intOrderCartonCount As Nullable(Of Integer)
	Public Property OrderSlip() As Nullable(Of Boolean)
		Get
			Return m_blnOrderSlip
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderSlip, value) <> True) Then
				m_blnOrderSlip = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderSlip")
			End If
		End Set
	End Property
	Private m_blnOrderSlip As Nullable(Of Boolean)
	''' <summary>
	''' The ticks-only Date rule described for OrderedDate applies here once both sides have values.
	''' Nothing against any date is always a change.
	''' </summary>
	Public Property OrderLockDateTime() As Nullable(Of Date)
		Get
			Return m_dOrderLockDateTime
		End Get
		Set(value As Nullable(Of Date))
			If ([Object].Equals(m_dOrderLockDateTime, value) <> True) Then
				m_dOrderLockDateTime = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderLockDateTime")
			End If
		End Set
	End Property
	Private m_dOrderLockDateTime As Nullable(Of Date)
	''' <summary>
	''' Setting OrderLocked does not stamp OrderLockDateTime, and the lock machine and lock user
	''' fields lower down are not touched either. Code that locks a record has to assign each of
	''' these itself, in whatever order it needs.
	''' </summary>
	Public Property OrderLocked() As Nullable(Of Boolean)
		Get
			Return m_blnOrderLocked
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderLocked, value) <> True) Then
				m_blnOrderLocked = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderLocked")
			End If
		End Set
	End Property
	Private m_blnOrderLocked As Nullable(Of Boolean)
	Public Property OrderUploaded() As Nullable(Of Boolean)
		Get
			Return m_blnOrderUploaded
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderUploaded, value) <> True) Then
				m_blnOrderUploaded = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderUploaded")
			End If
		End Set
	End Property
	Private m_blnOrderUploaded As Nullable(Of Boolean)
	Public Property OrderUpdatePackedDate() As Nullable(Of Date)
		Get
			Return m_dOrderUpdatePackedDate
		End Get
		Set(value As Nullable(Of Date))
			If ([Object].Equals(m_dOrderUpdatePackedDate, value) <> True) Then
				m_dOrderUpdatePackedDate = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderUpdatePackedDate")
			End If
		End Set
	End Property
	Private m_dOrderUpdatePackedDate As Nullable(Of Date)
	''' <summary>
	''' Decimal equality compares numeric value, not scale. If the field holds 5.0 and 5.00
	''' is assigned, Equals returns True, no event is raised and the stored value keeps
	''' scale 1, so formatting from this property can show fewer decimals than were last
	''' assigned.
	''' </summary>
	Public Property OrderItemsOrdered() As Nullable(Of Decimal)
		Get
			Return m_decOrderItemsOrdered
		End Get
		Set(value As Nullable(Of Decimal))
			If ([Object].Equals(m_decOrderItemsOrdered, value) <> True) Then
				m_decOrderItemsOrdered = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderItemsOrdered")
			End If
		End Set
	End Property
	Private m_decOrderItemsOrdered As Nullable(Of Decimal)
	''' <summary>
	''' There is no check against OrderItemsOrdered. A picked quantity larger than the ordered one,
	''' for example 12 picked against 10 ordered, is stored and flagged like any other value.
	''' </summary>
	Public Property OrderItemsPicked() As Nullable(Of Decimal)
		Get
			Return m_decOrderItemsPicked
		End Get
		Set(value As Nullable(Of Decimal))
			If ([Object].Equals(m_decOrderItemsPicked, value) <> True) Then
				m_decOrderItemsPicked = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderItemsPicked")
			End If
		End Set
	End Property
	Private m_decOrderItemsPicked As Nullable(Of Decimal)
	''' <summary>
	''' OrderTotal and OrderTotalInc are independent. Assigning one neither recalculates nor clears
	''' the other, so after a change to OrderTotal the second still holds its earlier value until it
	''' is set separately.
	''' </summary>
	Public Property OrderTotal() As Nullable(Of Decimal)
		Get
			Return m_decOrderTotal
		End Get
		Set(value As Nullable(Of Decimal))
			If ([Object].Equals(m_decOrderTotal, value) <> True) Then
				m_decOrderTotal = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderTotal")
			End If
		End Set
	End Property
	Private m_decOrderTotal As Nullable(Of Decimal)
	Public Property CreditInvoiceNum() As String
		Get
			Return m_strCreditInvoiceNum
		End Get
		Set(value As String)
			If ([Object].Equals(m_strCreditInvoiceNum, value) <> True) Then
				m_strCreditInvoiceNum = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("CreditInvoiceNum")
			End If
		End Set
	End Property
	Private m_strCreditInvoiceNum As String
	Public Property CreditNote() As String
		Get
			Return m_strCreditNote
		End Get
		Set(value As String)
			If ([Object].Equals(m_strCreditNote, value) <> True) Then
				m_strCreditNote = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("CreditNote")
			End If
		End Set
	End Property
	Private m_strCreditNote As String
	Public Property CreditReasonID() As Nullable(Of Integer)
		Get
			Return m_intCreditReasonID
		End Get
		Set(value As Nullable(Of Integer))
			If ([Object].Equals(m_intCreditReasonID, value) <> True) Then
				m_intCreditReasonID = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("CreditReasonID")
			End If
		End Set
	End Property
	Private m_intCreditReasonID As Nullable(Of Integer)
	Public Property SalesRepID() As Nullable(Of Integer)
		Get
			Return m_intSalesRepID
		End Get
		Set(value As Nullable(Of Integer))
			If ([Object].Equals(m_intSalesRepID, value) <> True) Then
				m_intSalesRepID = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("SalesRepID")
			End If
		End Set
	End Property
	Private m_intSalesRepID As Nullable(Of Integer)
	Public Property FreightCompanyID() As Nullable(Of Integer)
		Get
			Return m_intFreightCompanyID
		End Get
		Set(value As Nullable(Of Integer))
			If ([Object].Equals(m_intFreightCompanyID, value) <> True) Then
				m_intFreightCompanyID = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("FreightCompanyID")
			End If
		End Set
	End Property
	Private m_intFreightCompanyID As Nullable(Of Integer)
	''' <summary>
	''' Shares no logic with OrderCompanyDiscount or OrderTotal. A discount is stored as given, and
	''' no total is adjusted when it changes.
	''' </summary>
	Public Property OrderDiscount() As Nullable(Of Decimal)
		Get
			Return m_decOrderDiscount
		End Get
		Set(value As Nullable(Of Decimal))
			If ([Object].Equals(m_decOrderDiscount, value) <> True) Then
				m_decOrderDiscount = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderDiscount")
			End If
		End Set
	End Property
	Private m_decOrderDiscount As Nullable(Of Decimal)
	Public Property OrdersLocationID() As Nullable(Of Integer)
		Get
			Return m_intOrdersLocationID
		End Get
		Set(value As Nullable(Of Integer))
			If ([Object].Equals(m_intOrdersLocationID, value) <> True) Then
				m_intOrdersLocationID = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrdersLocationID")
			End If
		End Set
	End Property
	Private m_intOrdersLocationID As Nullable(Of Integer)
	Public Property OrderPrinted() As Nullable(Of Boolean)
		Get
			Return m_blnOrderPrinted
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderPrinted, value) <> True) Then
				m_blnOrderPrinted = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderPrinted")
			End If
		End Set
	End Property
	Private m_blnOrderPrinted As Nullable(Of Boolean)
	''' <summary>
	''' Setting OrderExported to True does not fill this date, and clearing this date does not reset
	''' OrderExported. The ProDoc and SalesForce export pairs further down work the same way.
	''' </summary>
	Public Property OrderExportedDate() As Nullable(Of Date)
		Get
			Return m_dOrderExportedDate
		End Get
		Set(value As Nullable(Of Date))
			If ([Object].Equals(m_dOrderExportedDate, value) <> True) Then
				m_dOrderExportedDate = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderExportedDate")
			End If
		End Set
	End Property
	Private m_dOrderExportedDate As Nullable(Of Date)
	Public Property OrderSource() As String
		Get
			Return m_strOrderSource
		End Get
		Set(value As String)
			If ([Object].Equals(m_strOrderSource, value) <> True) Then
				m_strOrderSource = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderSource")
			End If
		End Set
	End Property
	Private m_strOrderSource As String
	Public Property OrderTotalInc() As Nullable(Of Decimal)
		Get
			Return m_decOrderTotalInc
		End Get
		Set(value As Nullable(Of Decimal))
			If ([Object].Equals(m_decOrderTotalInc, value) <> True) Then
				m_decOrderTotalInc = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderTotalInc")
			End If
		End Set
	End Property
	Private m_decOrderTotalInc As Nullable(Of Decimal)
	''' <summary>
	''' Despite its name, this is a Nullable(Of Decimal), so the Decimal rule described for
	''' OrderItemsOrdered applies. For example, 12 and 12.0 compare equal, so assigning 12.0 over 12
	''' raises nothing.
	''' </summary>
	Public Property OrderCreditID() As Nullable(Of Decimal)
		Get
			Return m_decOrderCreditID
		End Get
		Set(value As Nullable(Of Decimal))
			If ([Object].Equals(m_decOrderCreditID, value) <> True) Then
				m_decOrderCreditID = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderCreditID")
			End If
		End Set
	End Property
	Private m_decOrderCreditID As Nullable(Of Decimal)
	Public Property OrderFreshCarton() As Nullable(Of Integer)
		Get
			Return m_intOrderFreshCarton
		End Get
		Set(value As Nullable(Of Integer))
			If ([Object].Equals(m_intOrderFreshCarton, value) <> True) Then
				m_intOrderFreshCarton = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderFreshCarton")
			End If
		End Set
	End Property
	Private m_intOrderFreshCarton As Nullable(Of Integer)
	Public Property OrderFrozenCarton() As Nullable(Of Integer)
		Get
			Return m_intOrderFrozenCarton
		End Get
		Set(value As Nullable(Of Integer))
			If ([Object].Equals(m_intOrderFrozenCarton, value) <> True) Then
				m_intOrderFrozenCarton = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderFrozenCarton")
			End If
		End Set
	End Property
	Private m_intOrderFrozenCarton As Nullable(Of Integer)
	Public Property OrderPalletCount() As Nullable(Of Integer)
		Get
			Return m_intOrderPalletCount
		End Get
		Set(value As Nullable(Of Integer))
			If ([Object].Equals(m_intOrderPalletCount, value) <> True) Then
				m_intOrderPalletCount = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderPalletCount")
			End If
		End Set
	End Property
	Private m_intOrderPalletCount As Nullable(Of Integer)
	Public Property OrderIsFromStore() As Nullable(Of Boolean)
		Get
			Return m_blnOrderIsFromStore
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderIsFromStore, value) <> True) Then
				m_blnOrderIsFromStore = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderIsFromStore")
			End If
		End Set
	End Property
	Private m_blnOrderIsFromStore As Nullable(Of Boolean)
	Public Property OrderCreatedSource() As String
		Get
			Return m_strOrderCreatedSource
		End Get
		Set(value As String)
			If ([Object].Equals(m_strOrderCreatedSource, value) <> True) Then
				m_strOrderCreatedSource = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderCreatedSource")
			End If
		End Set
	End Property
	Private m_strOrderCreatedSource As String
	Public Property OrderIsSync() As Nullable(Of Boolean)
		Get
			Return m_blnOrderIsSync
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderIsSync, value) <> True) Then
				m_blnOrderIsSync = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderIsSync")
			End If
		End Set
	End Property
	Private m_blnOrderIsSync As Nullable(Of Boolean)
	Public Property OrderExportedProDoc() As Nullable(Of Boolean)
		Get
			Return m_blnOrderExportedProDoc
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderExportedProDoc, value) <> True) Then
				m_blnOrderExportedProDoc = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderExportedProDoc")
			End If
		End Set
	End Property
	Private m_blnOrderExportedProDoc As Nullable(Of Boolean)
	Public Property OrderExportedDateProDoc() As Nullable(Of Date)
		Get
			Return m_dOrderExportedDateProDoc
		End Get
		Set(value As Nullable(Of Date))
			If ([Object].Equals(m_dOrderExportedDateProDoc, value) <> True) Then
				m_dOrderExportedDateProDoc = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderExportedDateProDoc")
			End If
		End Set
	End Property
	Private m_dOrderExportedDateProDoc As Nullable(Of Date)
	Public Property OrderExportedSalesForce() As Nullable(Of Boolean)
		Get
			Return m_blnOrderExportedSalesForce
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderExportedSalesForce, value) <> True) Then
				m_blnOrderExportedSalesForce = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderExportedSalesForce")
			End If
		End Set
	End Property
	Private m_blnOrderExportedSalesForce As Nullable(Of Boolean)
	Public Property OrderExportedDateSalesForce() As Nullable(Of Date)
		Get
			Return m_dOrderExportedDateSalesForce
		End Get
		Set(value As Nullable(Of Date))
			If ([Object].Equals(m_dOrderExportedDateSalesForce, value) <> True) Then
				m_dOrderExportedDateSalesForce = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderExportedDateSalesForce")
			End If
		End Set
	End Property
	Private m_dOrderExportedDateSalesForce As Nullable(Of Date)
	''' <summary>
	''' Nothing in the setter protects an existing value. Assigning a later time overwrites the
	''' earlier one, marks the record dirty and raises the event, just like OrderPrintedDate.
	''' </summary>
	Public Property OrderFirstPrintedDateTime() As Nullable(Of Date)
		Get
			Return m_dOrderFirstPrintedDateTime
		End Get
		Set(value As Nullable(Of Date))
			If ([Object].Equals(m_dOrderFirstPrintedDateTime, value) <> True) Then
				m_dOrderFirstPrintedDateTime = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderFirstPrintedDateTime")
			End If
		End Set
	End Property
	Private m_dOrderFirstPrintedDateTime As Nullable(Of Date)
	Public Property SalesForceOrderSFID() As String
		Get
			Return m_strSalesForceOrderSFID
		End Get
		Set(value As String)
			If ([Object].Equals(m_strSalesForceOrderSFID, value) <> True) Then
				m_strSalesForceOrderSFID = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("SalesForceOrderSFID")
			End If
		End Set
	End Property
	Private m_strSalesForceOrderSFID As String
	Public Property IsGroupInvoicing() As Nullable(Of Boolean)
		Get
			Return m_blnIsGroupInvoicing
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnIsGroupInvoicing, value) <> True) Then
				m_blnIsGroupInvoicing = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("IsGroupInvoicing")
			End If
		End Set
	End Property
	Private m_blnIsGroupInvoicing As Nullable(Of Boolean)
	Public Property OrderMYOBInv() As String
		Get
			Return m_strOrderMYOBInv
		End Get
		Set(value As String)
			If ([Object].Equals(m_strOrderMYOBInv, value) <> True) Then
				m_strOrderMYOBInv = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderMYOBInv")
			End If
		End Set
	End Property
	Private m_strOrderMYOBInv As String
	''' <summary>
	''' Two Guid values are equal only when all 128 bits match. Nothing replacing a Guid, or a Guid
	''' replacing Nothing, always counts as a change.
	''' </summary>
	Public Property OrderRemoteID() As Nullable(Of Guid)
		Get
			Return m_gOrderRemoteID
		End Get
		Set(value As Nullable(Of Guid))
			If ([Object].Equals(m_gOrderRemoteID, value) <> True) Then
				m_gOrderRemoteID = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderRemoteID")
			End If
		End Set
	End Property
	Private m_gOrderRemoteID As Nullable(Of Guid)
	Public Property OrderCompanyDiscount() As Nullable(Of Decimal)
		Get
			Return m_decOrderCompanyDiscount
		End Get
		Set(value As Nullable(Of Decimal))
			If ([Object].Equals(m_decOrderCompanyDiscount, value) <> True) Then
				m_decOrderCompanyDiscount = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderCompanyDiscount")
			End If
		End Set
	End Property
	Private m_decOrderCompanyDiscount As Nullable(Of Decimal)
	Public Property OrderPrintedDate() As Nullable(Of Date)
		Get
			Return m_dOrderPrintedDate
		End Get
		Set(value As Nullable(Of Date))
			If ([Object].Equals(m_dOrderPrintedDate, value) <> True) Then
				m_dOrderPrintedDate = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderPrintedDate")
			End If
		End Set
	End Property
	Private m_dOrderPrintedDate As Nullable(Of Date)
	''' <summary>
	''' Stored as a Nullable(Of Decimal) with no range or scale check. The Decimal rule described
	''' for OrderItemsOrdered, where numeric value is compared and scale is ignored, decides whether
	''' an assignment counts.
	''' </summary>
	Public Property OrderWeightPicked() As Nullable(Of Decimal)
		Get
			Return m_decOrderWeightPicked
		End Get
		Set(value As Nullable(Of Decimal))
			If ([Object].Equals(m_decOrderWeightPicked, value) <> True) Then
				m_decOrderWeightPicked = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderWeightPicked")
			End If
		End Set
	End Property
	Private m_decOrderWeightPicked As Nullable(Of Decimal)
	Public Property OrderPurchaseOrderNo() As String
		Get
			Return m_strOrderPurchaseOrderNo
		End Get
		Set(value As String)
			If ([Object].Equals(m_strOrderPurchaseOrderNo, value) <> True) Then
				m_strOrderPurchaseOrderNo = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderPurchaseOrderNo")
			End If
		End Set
	End Property
	Private m_strOrderPurchaseOrderNo As String
	Public Property OrderConNoteNo() As String
		Get
			Return m_strOrderConNoteNo
		End Get
		Set(value As String)
			If ([Object].Equals(m_strOrderConNoteNo, value) <> True) Then
				m_strOrderConNoteNo = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderConNoteNo")
			End If
		End Set
	End Property
	Private m_strOrderConNoteNo As String
	Public Property OrderPOAUploaded() As Nullable(Of Boolean)
		Get
			Return m_blnOrderPOAUploaded
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderPOAUploaded, value) <> True) Then
				m_blnOrderPOAUploaded = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderPOAUploaded")
			End If
		End Set
	End Property
	Private m_blnOrderPOAUploaded As Nullable(Of Boolean)
	Public Property OrderASNUploaded() As Nullable(Of Boolean)
		Get
			Return m_blnOrderASNUploaded
		End Get
		Set(value As Nullable(Of Boolean))
			If ([Object].Equals(m_blnOrderASNUploaded, value) <> True) Then
				m_blnOrderASNUploaded = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderASNUploaded")
			End If
		End Set
	End Property
	Private m_blnOrderASNUploaded As Nullable(Of Boolean)
	Public Property OrderEmailedDate() As Nullable(Of Date)
		Get
			Return m_dOrderEmailedDate
		End Get
		Set(value As Nullable(Of Date))
			If ([Object].Equals(m_dOrderEmailedDate, value) <> True) Then
				m_dOrderEmailedDate = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderEmailedDate")
			End If
		End Set
	End Property
	Private m_dOrderEmailedDate As Nullable(Of Date)
	''' <summary>
	''' The setter does not stamp this date when other properties change. It moves only when
	''' assigned, and assigning it marks the record dirty like any other column.
	''' </summary>
	Public Property OrderUpdatedDate() As Nullable(Of Date)
		Get
			Return m_dOrderUpdatedDate
		End Get
		Set(value As Nullable(Of Date))
			If ([Object].Equals(m_dOrderUpdatedDate, value) <> True) Then
				m_dOrderUpdatedDate = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderUpdatedDate")
			End If
		End Set
	End Property
	Private m_dOrderUpdatedDate As Nullable(Of Date)
	''' <summary>
	''' Accepted at any length and compared case-sensitively. A lower-case code replacing the same
	''' code in upper case is a change and raises the event.
	''' </summary>
	Public Property OrderCurrencyCode() As String
		Get
			Return m_strOrderCurrencyCode
		End Get
		Set(value As String)
			If ([Object].Equals(m_strOrderCurrencyCode, value) <> True) Then
				m_strOrderCurrencyCode = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderCurrencyCode")
			End If
		End Set
	End Property
	Private m_strOrderCurrencyCode As String
	''' <summary>
	''' The setter applies no range check. A rate of zero or a negative rate is stored and
	''' flagged as a change, so any conversion that divides by this value has to guard
	''' against zero itself.
	''' </summary>
	Public Property OrderExchangeRate() As Nullable(Of Decimal)
		Get
			Return m_decOrderExchangeRate
		End Get
		Set(value As Nullable(Of Decimal))
			If ([Object].Equals(m_decOrderExchangeRate, value) <> True) Then
				m_decOrderExchangeRate = value
				m_blnIsDirty = True
				Me.RaisePropertyChanged("OrderExchangeRate")
			End If
		End Set
	End Property
	Private m_decOrderExchangeRate As Nullable(Of Decimal)
	''' <summary>
	''' No property declared above wraps these fields. Assigning them directly raises no
	''' PropertyChanged and leaves m_blnIsDirty unchanged, so any change tracking for these
	''' columns has to be done by whatever assigns them.
	''' </summary>
	Private m_dOrderExchangeRateDate As Nullable(Of Date)
	''' <summary>
	''' Like every field in this block, it starts at the type default, Nothing for these String and
	''' Nullable types. It keeps that value until other code in the class writes to it.
	''' </summary>
	Private m_strOrderExchangeRateDealNumber As String
	''' <summary>
	''' A three-state value with no property. Moving it between False and Nothing raises no event
	''' and leaves m_blnIsDirty alone, unlike the wrapped Nullable(Of Boolean) columns above.
	''' </summary>
	Private m_blnOrderExchangeRateLocked As Nullable(Of Boolean)
	Private m_blnOrderPOReceiveConfirmed As Nullable(Of Boolean)
	Private m_blnOrderProcessed As Nullable(Of Boolean)
	Private m_dOrderProcessedDate As Nullable(Of Date)
	''' <summary>
	''' The emailed date has a property (OrderEmailedDate), but this emailed flag does not. Changing
	''' the date marks the record dirty, while changing this flag directly does not.
	''' </summary>
	Private m_blnOrderEmailed As Nullable(Of Boolean)
	Private m_strOrderASNNumber As String
	''' <summary>
	''' A Nullable(Of Integer) with no property, so the Nothing-versus-0 distinction described for
	''' CompanyID exists here too. Neither kind of change is tracked.
	''' </summary>
	Private m_intIncotermID As Nullable(Of Integer)
	Private m_blnOrderEmailNotified As Nullable(Of Boolean)
	Private m_dOrderEmailNotifiedDate As Nullable(Of Date)
	Private m_blnOrderApplyFreight As Nullable(Of Boolean)
	Private m_strOrderBuyerCode As String
	Private m_strOrderSupplierCode As String
	Private m_strOrderShipToDCCode As String
	Private m_strOrderVersionNo As String
	Private m_dOrderDeliveryDate As Nullable(Of Date)
	''' <summary>
	''' Together with the next field, this sits beside the wrapped OrderLocked and OrderLockDateTime
	''' properties. Only those two raise events when they change, so a lock can be recorded with
	''' tracked and untracked parts.
	''' </summary>
	Private m_strOrderLockMachine As String
	Private m_strOrderLockBy As String
	Private m_intPaymentTermID As Nullable(Of Integer)
	''' <summary>
	''' Held as a String, not a number, so no numeric range applies. A value such as "30" is stored
	''' exactly as written.
	''' </summary>
	Private m_strOrderCreditDays As String
	Private m_blnOrderPickSlipPrinted As Nullable(Of Boolean)
	Private m_dOrderPickSlipPrintedDate As Nullable(Of Date)
	''' <summary>
	''' This is the last backing field and matches the last entry in EscapedSelectFields. A column
	''' added after it needs both a field here and a new name at the end of that array, so the two
	''' orders still line up.
	''' </summary>
	Private m_strExternalOrderID As String
	#End Region

	#Region "Public Methods"

		''' <summary>
		''' Every setter except OrderID's sets this to True, and none of them ever resets it
		''' to False.
		''' </summary>
		Private m_blnIsDirty As Boolean

	''' <summary>
	''' The names run in the same order as the backing fields are declared, from OrderID
	''' through ExternalOrderID, including the fields that have no property. Keep both in
	''' step when a column is added or removed. The brackets quote each name as a T-SQL
	''' identifier, so a name that clashes with a reserved word still parses. ReadOnly fixes
	''' only the array reference; the elements are shared by every instance and can still be
	''' reassigned.
	''' </summary>
	Public Shared ReadOnly EscapedSelectFields As String() = {"[OrderID]", "[EmployeeID]", "[OrderedDate]", "[OrderInstructions]", "[OrderPackaged]", "[OrderPickup]", "[OrderCheckoutDate]", "[OrderInactive]", "[OrderNo]", "[OrderHalfPackaged]", "[CompanyID]", "[OrderNote]", "[OrderDelivery]", "[OrderAccountID]", "[OrderReady]", "[OrderExported]", "[OrderHookCount]", "[OrderCartonCount]", "[OrderSlip]", "[OrderLockDateTime]", "[OrderLocked]", "[OrderUploaded]", "[OrderUpdatePackedDate]", "[OrderItemsOrdered]", "[OrderItemsPicked]", "[OrderTotal]", "[CreditInvoiceNum]", "[CreditNote]", "[CreditReasonID]", "[SalesRepID]", "[FreightCompanyID]", "[OrderDiscount]", "[OrdersLocationID]", "[OrderPrinted]", "[OrderExportedDate]", "[OrderSource]", "[OrderTotalInc]", "[OrderCreditID]", "[OrderFreshCarton]", "[OrderFrozenCarton]", "[OrderPalletCount]", "[OrderIsFromStore]", "[OrderCreatedSource]", "[OrderIsSync]", "[OrderExportedProDoc]", "[OrderExportedDateProDoc]", "[OrderExportedSalesForce]", "[OrderExportedDateSalesForce]", "[OrderFirstPrintedDateTime]", "[SalesForceOrderSFID]", "[IsGroupInvoicing]", "[OrderMYOBInv]", "[OrderRemoteID]", "[OrderCompanyDiscount]", "[OrderPrintedDate]", "[OrderWeightPicked]", "[OrderPurchaseOrderNo]", "[OrderConNoteNo]", "[OrderPOAUploaded]", "[OrderASNUploaded]", "[OrderEmailedDate]", "[OrderUpdatedDate]", "[OrderCurrencyCode]", "[OrderExchangeRate]", "[OrderExchangeRateDate]", "[OrderExchangeRateDealNumber]", "[OrderExchangeRateLocked]", "[OrderPOReceiveConfirmed]", "[OrderProcessed]", "[OrderProcessedDate]", "[OrderEmailed]", "[OrderASNNumber]", "[IncotermID]", "[OrderEmailNotified]", "[OrderEmailNotifiedDate]", "[OrderApplyFreight]", "[OrderBuyerCode]", "[OrderSupplierCode]", "[OrderShipToDCCode]", "[OrderVersionNo]", "[OrderDeliveryDate]", "[OrderLockMachine]", "[OrderLockBy]", "[PaymentTermID]", "[OrderCreditDays]", "[OrderPickSlipPrinted]", "[OrderPickSlipPrintedDate]", "[ExternalOrderID]"}

	#End Region

          #Region "Private methods"
          ''' <summary>
          ''' Each setter passes its property name as a string literal. If a property is renamed
          ''' without updating that literal, bound listeners keep watching a name that is no
          ''' longer raised.
          ''' </summary>
          Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	#End Region
End Class

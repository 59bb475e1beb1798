' Builds DbSmsOrder instances in two ways: an empty record marked as new, or a record filled from
' the current row of a SqlDataReader. The reader constructor copies each column into its matching
' backing field by position (ordinals 0 through 87), so the query feeding it must return exactly
' that column order. Columns 0 to 9, 11 and 12 are converted directly. All later columns, and
' column 10, first check for DBNull so that a database NULL becomes an empty nullable value or a
' null string.
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Friend Class DbSmsOrder
    Implements INotifyPropertyChanged

#Region " SQL Data Accessor "

	''' <summary>
	''' Creates a new record, which Save inserts.
	''' </summary>
	Public Sub New()
		' The reader constructor never sets this flag, so only objects created through this
		' constructor carry it as True.
		m_blnIsNew = True
	End Sub

	''' <summary>
	''' Reads only the row the reader is currently on; it never calls Read or Close, so the caller
	''' advances and disposes the reader. SqlDataReader throws InvalidOperationException if no row
	''' is current, for example before the first Read or after Read has returned False. Being
	''' Protected, it can only be called from within this class or a derived class.
	''' </summary>
	Protected Sub New(ByVal drReader As SqlDataReader)
		' Columns 0 to 9, 11 and 12 must never be NULL: CType cannot turn DBNull into Integer,
		' Date, String or Boolean. A NULL in any of them makes construction throw
		' InvalidCastException.
		Me.m_intOrderID = CType(drReader(0), Integer)
		Me.m_intEmployeeID = CType(drReader(1), Integer)
		Me.m_dOrderedDate = CType(drReader(2), Date)
		Me.m_strOrderInstructions = CType(drReader(3), String)
		Me.m_blnOrderPackaged = CType(drReader(4), Boolean)
		Me.m_blnOrderPickup = CType(drReader(5), Boolean)
		Me.m_dOrderCheckoutDate = CType(drReader(6), Date)
		Me.m_blnOrderInactive = CType(drReader(7), Boolean)
		Me.m_strOrderNo = CType(drReader(8), String)
		Me.m_blnOrderHalfPackaged = CType(drReader(9), Boolean)
		' The cast on Nothing fixes the type of the If expression as Integer?. Without it, VB
		' would infer Integer from the other branch, and Nothing would become 0. A NULL CompanyID
		' would then load as 0 instead of having no value, and later code could not tell the two
		' apart.
		Me.m_intCompanyID = If(drReader.IsDBNull(10), CType(Nothing, Integer?), CType(drReader(10), Integer))
		Me.m_strOrderNote = CType(drReader(11), String)
		Me.m_blnOrderDelivery = CType(drReader(12), Boolean)
		' String is a reference type, so a plain Nothing already yields a null reference here and
		' needs no cast. Every string column from here on follows this shorter form.
		Me.m_strOrderAccountID = If(drReader.IsDBNull(13), Nothing, CType(drReader(13), String))
		Me.m_blnOrderReady = If(drReader.IsDBNull(14), CType(Nothing, Boolean?), CType(drReader(14), Boolean))
		Me.m_blnOrderExported = If(drReader.IsDBNull(15), CType(Nothing, Boolean?), CType(drReader(15), Boolean))
		Me.m_intOrderHookCount = If(drReader.IsDBNull(16), CType(Nothing, Integer?), CType(drReader(16), Integer))
		Me.m_intOrderCartonCount = If(drReader.IsDBNull(17), CType(Nothing, Integer?), CType(drReader(17), Integer))
		Me.m_blnOrderSlip = If(drReader.IsDBNull(18), CType(Nothing, Boolean?), CType(drReader(18), Boolean))
		' This follows the same pattern for DateTime?: without the cast, a NULL would collapse to
		' DateTime's default value (midnight, 1 January of year 1) instead of an empty value.
		Me.m_dOrderLockDateTime = If(drReader.IsDBNull(19), CType(Nothing, DateTime?), CType(drReader(19), DateTime))
		Me.m_blnOrderLocked = If(drReader.IsDBNull(20), CType(Nothing, Boolean?), CType(drReader(20), Boolean))
		Me.m_blnOrderUploaded = If(drReader.IsDBNull(21), CType(Nothing, Boolean?), CType(drReader(21), Boolean))
		Me.m_dOrderUpdatePackedDate = If(drReader.IsDBNull(22), CType(Nothing, DateTime?), CType(drReader(22), DateTime))
		Me.m_decOrderItemsOrdered = If(drReader.IsDBNull(23), CType(Nothing, Decimal?), CType(drReader(23), Decimal))
		Me.m_decOrderItemsPicked = If(drReader.IsDBNull(24), CType(Nothing, Decimal?), CType(drReader(24), Decimal))
		Me.m_decOrderTotal = If(drReader.IsDBNull(25), CType(Nothing, Decimal?), CType(drReader(25), Decimal))
		Me.m_strCreditInvoiceNum = If(drReader.IsDBNull(26), Nothing, CType(drReader(26), String))
		Me.m_strCreditNote = If(drReader.IsDBNull(27), Nothing, CType(drReader(27), String))
		Me.m_intCreditReasonID = If(drReader.IsDBNull(28), CType(Nothing, Integer?), CType(drReader(28), Integer))
		Me.m_intSalesRepID = If(drReader.IsDBNull(29), CType(Nothing, Integer?), CType(drReader(29), Integer))
		Me.m_intFreightCompanyID = If(drReader.IsDBNull(30), CType(Nothing, Integer?), CType(drReader(30), Integer))
		Me.m_decOrderDiscount = If(drReader.IsDBNull(31), CType(Nothing, Decimal?), CType(drReader(31), Decimal))
		Me.m_intOrdersLocationID = If(drReader.IsDBNull(32), CType(Nothing, Integer?), CType(drReader(32), Integer))
		Me.m_blnOrderPrinted = If(drReader.IsDBNull(33), CType(Nothing, Boolean?), CType(drReader(33), Boolean))
		Me.m_dOrderExportedDate = If(drReader.IsDBNull(34), CType(Nothing, DateTime?), CType(drReader(34), DateTime))
		Me.m_strOrderSource = If(drReader.IsDBNull(35), Nothing, CType(drReader(35), String))
		Me.m_decOrderTotalInc = If(drReader.IsDBNull(36), CType(Nothing, Decimal?), CType(drReader(36), Decimal))
		Me.m_decOrderCreditID = If(drReader.IsDBNull(37), CType(Nothing, Decimal?), CType(drReader(37), Decimal))
		Me.m_intOrderFreshCarton = If(drReader.IsDBNull(38), CType(Nothing, Integer?), CType(drReader(38), Integer))
		Me.m_intOrderFrozenCarton = If(drReader.IsDBNull(39), CType(Nothing, Integer?), CType(drReader(39), Integer))
		Me.m_intOrderPalletCount = If(drReader.IsDBNull(40), CType(Nothing, Integer?), CType(drReader(40), Integer))
		Me.m_blnOrderIsFromStore = If(drReader.IsDBNull(41), CType(Nothing, Boolean?), CType(drReader(41), Boolean))
		Me.m_strOrderCreatedSource = If(drReader.IsDBNull(42), Nothing, CType(drReader(42), String))
		Me.m_blnOrderIsSync = If(drReader.IsDBNull(43), CType(Nothing, Boolean?), CType(drReader(43), Boolean))
		Me.m_blnOrderExportedProDoc = If(drReader.IsDBNull(44), CType(Nothing, Boolean?), CType(drReader(44), Boolean))
		Me.m_dOrderExportedDateProDoc = If(drReader.IsDBNull(45), CType(Nothing, DateTime?), CType(drReader(45), DateTime))
		Me.m_blnOrderExportedSalesForce = If(drReader.IsDBNull(46), CType(Nothing, Boolean?), CType(drReader(46), Boolean))
		Me.m_dOrderExportedDateSalesForce = If(drReader.IsDBNull(47), CType(Nothing, DateTime?), CType(drReader(47), DateTime))
		Me.m_dOrderFirstPrintedDateTime = If(drReader.IsDBNull(48), CType(Nothing, DateTime?), CType(drReader(48), DateTime))
		Me.m_strSalesForceOrderSFID = If(drReader.IsDBNull(49), Nothing, CType(drReader(49), String))
		Me.m_blnIsGroupInvoicing = If(drReader.IsDBNull(50), CType(Nothing, Boolean?), CType(drReader(50), Boolean))
		Me.m_strOrderMYOBInv = If(drReader.IsDBNull(51), Nothing, CType(drReader(51), String))
		' This follows the same pattern for Guid?: without the cast, a NULL would become
		' Guid.Empty (all zeros) instead of an empty value.
		Me.m_gOrderRemoteID = If(drReader.IsDBNull(52), CType(Nothing, Guid?), CType(drReader(52), Guid))
		Me.m_decOrderCompanyDiscount = If(drReader.IsDBNull(53), CType(Nothing, Decimal?), CType(drReader(53), Decimal))
		Me.m_dOrderPrintedDate = If(drReader.IsDBNull(54), CType(Nothing, DateTime?), CType(drReader(54), DateTime))
		Me.m_decOrderWeightPicked = If(drReader.IsDBNull(55), CType(Nothing, Decimal?), CType(drReader(55), Decimal))
		Me.m_strOrderPurchaseOrderNo = If(drReader.IsDBNull(56), Nothing, CType(drReader(56), String))
		Me.m_strOrderConNoteNo = If(drReader.IsDBNull(57), Nothing, CType(drReader(57), String))
		Me.m_blnOrderPOAUploaded = If(drReader.IsDBNull(58), CType(Nothing, Boolean?), CType(drReader(58), Boolean))
		Me.m_blnOrderASNUploaded = If(drReader.IsDBNull(59), CType(Nothing, Boolean?), CType(drReader(59), Boolean))
		Me.m_dOrderEmailedDate = If(drReader.IsDBNull(60), CType(Nothing, DateTime?), CType(drReader(60), DateTime))
		Me.m_dOrderUpdatedDate = If(drReader.IsDBNull(61), CType(Nothing, DateTime?), CType(drReader(61), DateTime))
		Me.m_strOrderCurrencyCode = If(drReader.IsDBNull(62), Nothing, CType(drReader(62), String))
		Me.m_decOrderExchangeRate = If(drReader.IsDBNull(63), CType(Nothing, Decimal?), CType(drReader(63), Decimal))
		Me.m_dOrderExchangeRateDate = If(drReader.IsDBNull(64), CType(Nothing, DateTime?), CType(drReader(64), DateTime))
		Me.m_strOrderExchangeRateDealNumber = If(drReader.IsDBNull(65), Nothing, CType(drReader(65), String))
		Me.m_blnOrderExchangeRateLocked = If(drReader.IsDBNull(66), CType(Nothing, Boolean?), CType(drReader(66), Boolean))
		Me.m_blnOrderPOReceiveConfirmed = If(drReader.IsDBNull(67), CType(Nothing, Boolean?), CType(drReader(67), Boolean))
		Me.m_blnOrderProcessed = If(drReader.IsDBNull(68), CType(Nothing, Boolean?), CType(drReader(68), Boolean))
		Me.m_dOrderProcessedDate = If(drReader.IsDBNull(69), CType(Nothing, DateTime?), CType(drReader(69), DateTime))
		Me.m_blnOrderEmailed = If(drReader.IsDBNull(70), CType(Nothing, Boolean?), CType(drReader(70), Boolean))
		Me.m_strOrderASNNumber = If(drReader.IsDBNull(71), Nothing, CType(drReader(71), String))
		Me.m_intIncotermID = If(drReader.IsDBNull(72), CType(Nothing, Integer?), CType(drReader(72), Integer))
		Me.m_blnOrderEmailNotified = If(drReader.IsDBNull(73), CType(Nothing, Boolean?), CType(drReader(73), Boolean))
		Me.m_dOrderEmailNotifiedDate = If(drReader.IsDBNull(74), CType(Nothing, DateTime?), CType(drReader(74), DateTime))
		Me.m_blnOrderApplyFreight = If(drReader.IsDBNull(75), CType(Nothing, Boolean?), CType(drReader(75), Boolean))
		Me.m_strOrderBuyerCode = If(drReader.IsDBNull(76), Nothing, CType(drReader(76), String))
		Me.m_strOrderSupplierCode = If(drReader.IsDBNull(77), Nothing, CType(drReader(77), String))
		Me.m_strOrderShipToDCCode = If(drReader.IsDBNull(78), Nothing, CType(drReader(78), String))
		Me.m_strOrderVersionNo = If(drReader.IsDBNull(79), Nothing, CType(drReader(79), String))
		Me.m_dOrderDeliveryDate = If(drReader.IsDBNull(80), CType(Nothing, DateTime?), CType(drReader(80), DateTime))
		Me.m_strOrderLockMachine = If(drReader.IsDBNull(81), Nothing, CType(drReader(81), String))
		Me.m_strOrderLockBy = If(drReader.IsDBNull(82), Nothing, CType(drReader(82), String))
		Me.m_intPaymentTermID = If(drReader.IsDBNull(83), CType(Nothing, Integer?), CType(drReader(83), Integer))
		Me.m_strOrderCreditDays = If(drReader.IsDBNull(84), Nothing, CType(drReader(84), String))
		Me.m_blnOrderPickSlipPrinted = If(drReader.IsDBNull(85), CType(Nothing, Boolean?), CType(drReader(85), Boolean))
		Me.m_dOrderPickSlipPrintedDate = If(drReader.IsDBNull(86), CType(Nothing, DateTime?), CType(drReader(86), DateTime))
		' This is the highest ordinal read, so the query needs at least 88 columns. Adding a field
		' means appending its column at ordinal 88 in both the query and this constructor;
		' inserting a column earlier shifts every later ordinal and loads values into the wrong
		' fields.
		Me.m_strExternalOrderID = If(drReader.IsDBNull(87), Nothing, CType(drReader(87), String))
	End Sub
#End Region 'SQL Data Accessor
End Class

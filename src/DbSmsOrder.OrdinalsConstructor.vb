Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Partial Friend Class DbSmsOrder
	Implements INotifyPropertyChanged

#Region " Methods "

	''' <summary>
	''' Builds one order from the row the reader is currently on. The caller must already have
	''' called Read and got True; this constructor never advances, closes or disposes the reader, so
	''' the caller still owns it and its position.
	''' </summary>
	Public Sub New(drReader As SqlDataReader, oOrdinals As Ordinals)

		'OrderID int
		If oOrdinals.FieldOrderID > -1 Then m_intOrderID = CType(drReader(oOrdinals.FieldOrderID), Integer)

		'EmployeeID int
		If oOrdinals.FieldEmployeeID > -1 Then m_intEmployeeID = CType(drReader(oOrdinals.FieldEmployeeID), Integer)

		'OrderedDate datetime
		If oOrdinals.FieldOrderedDate > -1 Then m_dOrderedDate = CDate(drReader(oOrdinals.FieldOrderedDate))

		'OrderInstructions varchar(1000)
		If oOrdinals.FieldOrderInstructions > -1 Then m_strOrderInstructions = CStr(drReader(oOrdinals.FieldOrderInstructions))

		'OrderPackaged bit
		If oOrdinals.FieldOrderPackaged > -1 Then m_blnOrderPackaged = CType(drReader(oOrdinals.FieldOrderPackaged), Boolean)

		'OrderPickup bit
		If oOrdinals.FieldOrderPickup > -1 Then m_blnOrderPickup = CType(drReader(oOrdinals.FieldOrderPickup), Boolean)

		'OrderCheckoutDate datetime
		If oOrdinals.FieldOrderCheckoutDate > -1 Then m_dOrderCheckoutDate = CDate(drReader(oOrdinals.FieldOrderCheckoutDate))

		'OrderInactive bit
		If oOrdinals.FieldOrderInactive > -1 Then m_blnOrderInactive = CType(drReader(oOrdinals.FieldOrderInactive), Boolean)

		'OrderNo varchar(20)
		If oOrdinals.FieldOrderNo > -1 Then m_strOrderNo = CStr(drReader(oOrdinals.FieldOrderNo))

		'OrderHalfPackaged bit
		If oOrdinals.FieldOrderHalfPackaged > -1 Then m_blnOrderHalfPackaged = CType(drReader(oOrdinals.FieldOrderHalfPackaged), Boolean)

		'CompanyID int
		If oOrdinals.FieldCompanyID > -1 Then m_intCompanyID = If(drReader.IsDBNull(oOrdinals.FieldCompanyID), Nothing, CType(CInt(drReader(oOrdinals.FieldCompanyID)), Integer?))

		'OrderNote varchar(500)
		If oOrdinals.FieldOrderNote > -1 Then m_strOrderNote = CStr(drReader(oOrdinals.FieldOrderNote))

		'OrderDelivery bit
		If oOrdinals.FieldOrderDelivery > -1 Then m_blnOrderDelivery = CType(drReader(oOrdinals.FieldOrderDelivery), Boolean)

		'OrderAccountID varchar(255)
		If oOrdinals.FieldOrderAccountID > -1 Then m_strOrderAccountID = If(drReader.IsDBNull(oOrdinals.FieldOrderAccountID), Nothing, CType(drReader(oOrdinals.FieldOrderAccountID), String))

		'OrderReady bit
		If oOrdinals.FieldOrderReady > -1 Then m_blnOrderReady = If(drReader.IsDBNull(oOrdinals.FieldOrderReady), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderReady)), Boolean?))

		'OrderExported bit
		If oOrdinals.FieldOrderExported > -1 Then m_blnOrderExported = If(drReader.IsDBNull(oOrdinals.FieldOrderExported), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderExported)), Boolean?))

		'OrderHookCount int
		If oOrdinals.FieldOrderHookCount > -1 Then m_intOrderHookCount = If(drReader.IsDBNull(oOrdinals.FieldOrderHookCount), Nothing, CType(CInt(drReader(oOrdinals.FieldOrderHookCount)), Integer?))

		'OrderCartonCount int
		If oOrdinals.FieldOrderCartonCount > -1 Then m_intOrderCartonCount = If(drReader.IsDBNull(oOrdinals.FieldOrderCartonCount), Nothing, CType(CInt(drReader(oOrdinals.FieldOrderCartonCount)), Integer?))

		'OrderSlip bit
		If oOrdinals.FieldOrderSlip > -1 Then m_blnOrderSlip = If(drReader.IsDBNull(oOrdinals.FieldOrderSlip), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderSlip)), Boolean?))

		'OrderLockDateTime datetime
		If oOrdinals.FieldOrderLockDateTime > -1 Then m_dOrderLockDateTime = If(drReader.IsDBNull(oOrdinals.FieldOrderLockDateTime), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderLockDateTime)), Date?))

		'OrderLocked bit
		If oOrdinals.FieldOrderLocked > -1 Then m_blnOrderLocked = If(drReader.IsDBNull(oOrdinals.FieldOrderLocked), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderLocked)), Boolean?))

		'OrderUploaded bit
		If oOrdinals.FieldOrderUploaded > -1 Then m_blnOrderUploaded = If(drReader.IsDBNull(oOrdinals.FieldOrderUploaded), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderUploaded)), Boolean?))

		'OrderUpdatePackedDate datetime
		If oOrdinals.FieldOrderUpdatePackedDate > -1 Then m_dOrderUpdatePackedDate = If(drReader.IsDBNull(oOrdinals.FieldOrderUpdatePackedDate), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderUpdatePackedDate)), Date?))

		'OrderItemsOrdered decimal(18,3)
		If oOrdinals.FieldOrderItemsOrdered > -1 Then m_decOrderItemsOrdered = If(drReader.IsDBNull(oOrdinals.FieldOrderItemsOrdered), Nothing, CType(CDec(drReader(oOrdinals.FieldOrderItemsOrdered)), Decimal?))

		'OrderItemsPicked decimal(18,3)
		If oOrdinals.FieldOrderItemsPicked > -1 Then m_decOrderItemsPicked = If(drReader.IsDBNull(oOrdinals.FieldOrderItemsPicked), Nothing, CType(CDec(drReader(oOrdinals.FieldOrderItemsPicked)), Decimal?))

		'OrderTotal decimal(18,3)
		If oOrdinals.FieldOrderTotal > -1 Then m_decOrderTotal = If(drReader.IsDBNull(oOrdinals.FieldOrderTotal), Nothing, CType(CDec(drReader(oOrdinals.FieldOrderTotal)), Decimal?))

		'CreditInvoiceNum varchar(100)
		If oOrdinals.FieldCreditInvoiceNum > -1 Then m_strCreditInvoiceNum = If(drReader.IsDBNull(oOrdinals.FieldCreditInvoiceNum), Nothing, CType(drReader(oOrdinals.FieldCreditInvoiceNum), String))

		'CreditNote varchar(255)
		If oOrdinals.FieldCreditNote > -1 Then m_strCreditNote = If(drReader.IsDBNull(oOrdinals.FieldCreditNote), Nothing, CType(drReader(oOrdinals.FieldCreditNote), String))

		'CreditReasonID int
		If oOrdinals.FieldCreditReasonID > -1 Then m_intCreditReasonID = If(drReader.IsDBNull(oOrdinals.FieldCreditReasonID), Nothing, CType(CInt(drReader(oOrdinals.FieldCreditReasonID)), Integer?))

		'SalesRepID int
		If oOrdinals.FieldSalesRepID > -1 Then m_intSalesRepID = If(drReader.IsDBNull(oOrdinals.FieldSalesRepID), Nothing, CType(CInt(drReader(oOrdinals.FieldSalesRepID)), Integer?))

		'FreightCompanyID int
		If oOrdinals.FieldFreightCompanyID > -1 Then m_intFreightCompanyID = If(drReader.IsDBNull(oOrdinals.FieldFreightCompanyID), Nothing, CType(CInt(drReader(oOrdinals.FieldFreightCompanyID)), Integer?))

		'OrderDiscount decimal(18,2)
		If oOrdinals.FieldOrderDiscount > -1 Then m_decOrderDiscount = If(drReader.IsDBNull(oOrdinals.FieldOrderDiscount), Nothing, CType(CDec(drReader(oOrdinals.FieldOrderDiscount)), Decimal?))

		'OrdersLocationID int
		If oOrdinals.FieldOrdersLocationID > -1 Then m_intOrdersLocationID = If(drReader.IsDBNull(oOrdinals.FieldOrdersLocationID), Nothing, CType(CInt(drReader(oOrdinals.FieldOrdersLocationID)), Integer?))

		'OrderPrinted bit
		If oOrdinals.FieldOrderPrinted > -1 Then m_blnOrderPrinted = If(drReader.IsDBNull(oOrdinals.FieldOrderPrinted), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderPrinted)), Boolean?))

		'OrderExportedDate datetime
		If oOrdinals.FieldOrderExportedDate > -1 Then m_dOrderExportedDate = If(drReader.IsDBNull(oOrdinals.FieldOrderExportedDate), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderExportedDate)), Date?))

		'OrderSource varchar(100)
		If oOrdinals.FieldOrderSource > -1 Then m_strOrderSource = If(drReader.IsDBNull(oOrdinals.FieldOrderSource), Nothing, CType(drReader(oOrdinals.FieldOrderSource), String))

		'OrderTotalInc decimal(18,2)
		If oOrdinals.FieldOrderTotalInc > -1 Then m_decOrderTotalInc = If(drReader.IsDBNull(oOrdinals.FieldOrderTotalInc), Nothing, CType(CDec(drReader(oOrdinals.FieldOrderTotalInc)), Decimal?))

		'OrderCreditID decimal(18,3)
		If oOrdinals.FieldOrderCreditID > -1 Then m_decOrderCreditID = If(drReader.IsDBNull(oOrdinals.FieldOrderCreditID), Nothing, CType(CDec(drReader(oOrdinals.FieldOrderCreditID)), Decimal?))

		'OrderFreshCarton int
		If oOrdinals.FieldOrderFreshCarton > -1 Then m_intOrderFreshCarton = If(drReader.IsDBNull(oOrdinals.FieldOrderFreshCarton), Nothing, CType(CInt(drReader(oOrdinals.FieldOrderFreshCarton)), Integer?))

		'OrderFrozenCarton int
		If oOrdinals.FieldOrderFrozenCarton > -1 Then m_intOrderFrozenCarton = If(drReader.IsDBNull(oOrdinals.FieldOrderFrozenCarton), Nothing, CType(CInt(drReader(oOrdinals.FieldOrderFrozenCarton)), Integer?))

		'OrderPalletCount int
		If oOrdinals.FieldOrderPalletCount > -1 Then m_intOrderPalletCount = If(drReader.IsDBNull(oOrdinals.FieldOrderPalletCount), Nothing, CType(CInt(drReader(oOrdinals.FieldOrderPalletCount)), Integer?))

		'OrderIsFromStore bit
		If oOrdinals.FieldOrderIsFromStore > -1 Then m_blnOrderIsFromStore = If(drReader.IsDBNull(oOrdinals.FieldOrderIsFromStore), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderIsFromStore)), Boolean?))

		'OrderCreatedSource varchar(500)
		If oOrdinals.FieldOrderCreatedSource > -1 Then m_strOrderCreatedSource = If(drReader.IsDBNull(oOrdinals.FieldOrderCreatedSource), Nothing, CType(drReader(oOrdinals.FieldOrderCreatedSource), String))

		'OrderIsSync bit
		If oOrdinals.FieldOrderIsSync > -1 Then m_blnOrderIsSync = If(drReader.IsDBNull(oOrdinals.FieldOrderIsSync), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderIsSync)), Boolean?))

		'OrderExportedProDoc bit
		If oOrdinals.FieldOrderExportedProDoc > -1 Then m_blnOrderExportedProDoc = If(drReader.IsDBNull(oOrdinals.FieldOrderExportedProDoc), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderExportedProDoc)), Boolean?))

		'OrderExportedDateProDoc datetime
		If oOrdinals.FieldOrderExportedDateProDoc > -1 Then m_dOrderExportedDateProDoc = If(drReader.IsDBNull(oOrdinals.FieldOrderExportedDateProDoc), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderExportedDateProDoc)), Date?))

		'OrderExportedSalesForce bit
		If oOrdinals.FieldOrderExportedSalesForce > -1 Then m_blnOrderExportedSalesForce = If(drReader.IsDBNull(oOrdinals.FieldOrderExportedSalesForce), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderExportedSalesForce)), Boolean?))

		'OrderExportedDateSalesForce datetime
		If oOrdinals.FieldOrderExportedDateSalesForce > -1 Then m_dOrderExportedDateSalesForce = If(drReader.IsDBNull(oOrdinals.FieldOrderExportedDateSalesForce), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderExportedDateSalesForce)), Date?))

		'OrderFirstPrintedDateTime datetime
		If oOrdinals.FieldOrderFirstPrintedDateTime > -1 Then m_dOrderFirstPrintedDateTime = If(drReader.IsDBNull(oOrdinals.FieldOrderFirstPrintedDateTime), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderFirstPrintedDateTime)), Date?))

		'SalesForceOrderSFID varchar(25)
		If oOrdinals.FieldSalesForceOrderSFID > -1 Then m_strSalesForceOrderSFID = If(drReader.IsDBNull(oOrdinals.FieldSalesForceOrderSFID), Nothing, CType(drReader(oOrdinals.FieldSalesForceOrderSFID), String))

		'IsGroupInvoicing bit
		If oOrdinals.FieldIsGroupInvoicing > -1 Then m_blnIsGroupInvoicing = If(drReader.IsDBNull(oOrdinals.FieldIsGroupInvoicing), Nothing, CType(CBool(drReader(oOrdinals.FieldIsGroupInvoicing)), Boolean?))

		'OrderMYOBInv varchar(255)
		If oOrdinals.FieldOrderMYOBInv > -1 Then m_strOrderMYOBInv = If(drReader.IsDBNull(oOrdinals.FieldOrderMYOBInv), Nothing, CType(drReader(oOrdinals.FieldOrderMYOBInv), String))

		'OrderRemoteID uniqueidentifier
		If oOrdinals.FieldOrderRemoteID > -1 Then m_gOrderRemoteID = CType(If(drReader.IsDBNull(oOrdinals.FieldOrderRemoteID), CType(Nothing, Guid?), CType(drReader(oOrdinals.FieldOrderRemoteID), Guid)), System.Nullable(Of System.Guid))

		'OrderCompanyDiscount decimal(18,2)
		If oOrdinals.FieldOrderCompanyDiscount > -1 Then m_decOrderCompanyDiscount = If(drReader.IsDBNull(oOrdinals.FieldOrderCompanyDiscount), Nothing, CType(CDec(drReader(oOrdinals.FieldOrderCompanyDiscount)), Decimal?))

		'OrderPrintedDate datetime
		If oOrdinals.FieldOrderPrintedDate > -1 Then m_dOrderPrintedDate = If(drReader.IsDBNull(oOrdinals.FieldOrderPrintedDate), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderPrintedDate)), Date?))

		'OrderWeightPicked decimal(18,3)
		If oOrdinals.FieldOrderWeightPicked > -1 Then m_decOrderWeightPicked = If(drReader.IsDBNull(oOrdinals.FieldOrderWeightPicked), Nothing, CType(CDec(drReader(oOrdinals.FieldOrderWeightPicked)), Decimal?))

		'OrderPurchaseOrderNo varchar(25)
		If oOrdinals.FieldOrderPurchaseOrderNo > -1 Then m_strOrderPurchaseOrderNo = If(drReader.IsDBNull(oOrdinals.FieldOrderPurchaseOrderNo), Nothing, CType(drReader(oOrdinals.FieldOrderPurchaseOrderNo), String))

		'OrderConNoteNo varchar(50)
		If oOrdinals.FieldOrderConNoteNo > -1 Then m_strOrderConNoteNo = If(drReader.IsDBNull(oOrdinals.FieldOrderConNoteNo), Nothing, CType(drReader(oOrdinals.FieldOrderConNoteNo), String))

		'OrderPOAUploaded bit
		If oOrdinals.FieldOrderPOAUploaded > -1 Then m_blnOrderPOAUploaded = If(drReader.IsDBNull(oOrdinals.FieldOrderPOAUploaded), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderPOAUploaded)), Boolean?))

		'OrderASNUploaded bit
		If oOrdinals.FieldOrderASNUploaded > -1 Then m_blnOrderASNUploaded = If(drReader.IsDBNull(oOrdinals.FieldOrderASNUploaded), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderASNUploaded)), Boolean?))

		'OrderEmailedDate datetime
		If oOrdinals.FieldOrderEmailedDate > -1 Then m_dOrderEmailedDate = If(drReader.IsDBNull(oOrdinals.FieldOrderEmailedDate), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderEmailedDate)), Date?))

		'OrderUpdatedDate datetime
		If oOrdinals.FieldOrderUpdatedDate > -1 Then m_dOrderUpdatedDate = If(drReader.IsDBNull(oOrdinals.FieldOrderUpdatedDate), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderUpdatedDate)), Date?))

		'OrderCurrencyCode varchar(3)
		If oOrdinals.FieldOrderCurrencyCode > -1 Then m_strOrderCurrencyCode = If(drReader.IsDBNull(oOrdinals.FieldOrderCurrencyCode), Nothing, CType(drReader(oOrdinals.FieldOrderCurrencyCode), String))

		'OrderExchangeRate decimal(18,3)
		If oOrdinals.FieldOrderExchangeRate > -1 Then m_decOrderExchangeRate = If(drReader.IsDBNull(oOrdinals.FieldOrderExchangeRate), Nothing, CType(CDec(drReader(oOrdinals.FieldOrderExchangeRate)), Decimal?))

		'OrderExchangeRateDate datetime
		If oOrdinals.FieldOrderExchangeRateDate > -1 Then m_dOrderExchangeRateDate = If(drReader.IsDBNull(oOrdinals.FieldOrderExchangeRateDate), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderExchangeRateDate)), Date?))

		'OrderExchangeRateDealNumber varchar(15)
		If oOrdinals.FieldOrderExchangeRateDealNumber > -1 Then m_strOrderExchangeRateDealNumber = If(drReader.IsDBNull(oOrdinals.FieldOrderExchangeRateDealNumber), Nothing, CType(drReader(oOrdinals.FieldOrderExchangeRateDealNumber), String))

		'OrderExchangeRateLocked bit
		If oOrdinals.FieldOrderExchangeRateLocked > -1 Then m_blnOrderExchangeRateLocked = If(drReader.IsDBNull(oOrdinals.FieldOrderExchangeRateLocked), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderExchangeRateLocked)), Boolean?))

		'OrderPOReceiveConfirmed bit
		If oOrdinals.FieldOrderPOReceiveConfirmed > -1 Then m_blnOrderPOReceiveConfirmed = If(drReader.IsDBNull(oOrdinals.FieldOrderPOReceiveConfirmed), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderPOReceiveConfirmed)), Boolean?))

		'OrderProcessed bit
		If oOrdinals.FieldOrderProcessed > -1 Then m_blnOrderProcessed = If(drReader.IsDBNull(oOrdinals.FieldOrderProcessed), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderProcessed)), Boolean?))

		'OrderProcessedDate datetime
		If oOrdinals.FieldOrderProcessedDate > -1 Then m_dOrderProcessedDate = If(drReader.IsDBNull(oOrdinals.FieldOrderProcessedDate), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderProcessedDate)), Date?))

		'OrderEmailed bit
		If oOrdinals.FieldOrderEmailed > -1 Then m_blnOrderEmailed = If(drReader.IsDBNull(oOrdinals.FieldOrderEmailed), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderEmailed)), Boolean?))

		'OrderASNNumber varchar(50)
		If oOrdinals.FieldOrderASNNumber > -1 Then m_strOrderASNNumber = If(drReader.IsDBNull(oOrdinals.FieldOrderASNNumber), Nothing, CType(drReader(oOrdinals.FieldOrderASNNumber), String))

		'IncotermID int
		If oOrdinals.FieldIncotermID > -1 Then m_intIncotermID = If(drReader.IsDBNull(oOrdinals.FieldIncotermID), Nothing, CType(CInt(drReader(oOrdinals.FieldIncotermID)), Integer?))

		'OrderEmailNotified bit
		If oOrdinals.FieldOrderEmailNotified > -1 Then m_blnOrderEmailNotified = If(drReader.IsDBNull(oOrdinals.FieldOrderEmailNotified), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderEmailNotified)), Boolean?))

		'OrderEmailNotifiedDate datetime
		If oOrdinals.FieldOrderEmailNotifiedDate > -1 Then m_dOrderEmailNotifiedDate = If(drReader.IsDBNull(oOrdinals.FieldOrderEmailNotifiedDate), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderEmailNotifiedDate)), Date?))

		'OrderApplyFreight bit
		If oOrdinals.FieldOrderApplyFreight > -1 Then m_blnOrderApplyFreight = If(drReader.IsDBNull(oOrdinals.FieldOrderApplyFreight), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderApplyFreight)), Boolean?))

		'OrderBuyerCode varchar(20)
		If oOrdinals.FieldOrderBuyerCode > -1 Then m_strOrderBuyerCode = If(drReader.IsDBNull(oOrdinals.FieldOrderBuyerCode), Nothing, CType(drReader(oOrdinals.FieldOrderBuyerCode), String))

		'OrderSupplierCode varchar(20)
		If oOrdinals.FieldOrderSupplierCode > -1 Then m_strOrderSupplierCode = If(drReader.IsDBNull(oOrdinals.FieldOrderSupplierCode), Nothing, CType(drReader(oOrdinals.FieldOrderSupplierCode), String))

		'OrderShipToDCCode varchar(20)
		If oOrdinals.FieldOrderShipToDCCode > -1 Then m_strOrderShipToDCCode = If(drReader.IsDBNull(oOrdinals.FieldOrderShipToDCCode), Nothing, CType(drReader(oOrdinals.FieldOrderShipToDCCode), String))

		'OrderVersionNo varchar(3)
		If oOrdinals.FieldOrderVersionNo > -1 Then m_strOrderVersionNo = If(drReader.IsDBNull(oOrdinals.FieldOrderVersionNo), Nothing, CType(drReader(oOrdinals.FieldOrderVersionNo), String))

		'OrderDeliveryDate datetime
		If oOrdinals.FieldOrderDeliveryDate > -1 Then m_dOrderDeliveryDate = If(drReader.IsDBNull(oOrdinals.FieldOrderDeliveryDate), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderDeliveryDate)), Date?))

		'OrderLockMachine varchar(100)
		If oOrdinals.FieldOrderLockMachine > -1 Then m_strOrderLockMachine = If(drReader.IsDBNull(oOrdinals.FieldOrderLockMachine), Nothing, CType(drReader(oOrdinals.FieldOrderLockMachine), String))

		'OrderLockBy varchar(100)
		If oOrdinals.FieldOrderLockBy > -1 Then m_strOrderLockBy = If(drReader.IsDBNull(oOrdinals.FieldOrderLockBy), Nothing, CType(drReader(oOrdinals.FieldOrderLockBy), String))

		'PaymentTermID int
		If oOrdinals.FieldPaymentTermID > -1 Then m_intPaymentTermID = If(drReader.IsDBNull(oOrdinals.FieldPaymentTermID), Nothing, CType(CInt(drReader(oOrdinals.FieldPaymentTermID)), Integer?))

		'OrderCreditDays varchar(255)
		If oOrdinals.FieldOrderCreditDays > -1 Then m_strOrderCreditDays = If(drReader.IsDBNull(oOrdinals.FieldOrderCreditDays), Nothing, CType(drReader(oOrdinals.FieldOrderCreditDays), String))

		'OrderPickSlipPrinted bit
		If oOrdinals.FieldOrderPickSlipPrinted > -1 Then m_blnOrderPickSlipPrinted = If(drReader.IsDBNull(oOrdinals.FieldOrderPickSlipPrinted), Nothing, CType(CBool(drReader(oOrdinals.FieldOrderPickSlipPrinted)), Boolean?))

		'OrderPickSlipPrintedDate datetime
		If oOrdinals.FieldOrderPickSlipPrintedDate > -1 Then m_dOrderPickSlipPrintedDate = If(drReader.IsDBNull(oOrdinals.FieldOrderPickSlipPrintedDate), Nothing, CType(CDate(drReader(oOrdinals.FieldOrderPickSlipPrintedDate)), Date?))

		'ExternalOrderID varchar(255)
		If oOrdinals.FieldExternalOrderID > -1 Then m_strExternalOrderID = If(drReader.IsDBNull(oOrdinals.FieldExternalOrderID), Nothing, CType(drReader(oOrdinals.FieldExternalOrderID), String))


	End Sub

#End Region

End Class

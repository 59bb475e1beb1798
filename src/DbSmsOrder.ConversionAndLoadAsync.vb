' Turns an order row into the service-side SMSOrder, and wraps the SQL commands that load order
' rows or count them. ToSmsOrder copies the row's own columns and then adds one item per detail
' row. It fills each item's product and processed-line data from lookups keyed by product ID, and
' it attaches the delivery record when one is passed in. The load functions build a command with
' CreateSelect or CreateCount, then hand it to the shared loaders while the caller's connection
' and optional transaction are in use. Ordinals resolves each expected column name to its position
' in a reader, so rows can be read by index. Changes tallies inserted, updated and deleted counts
' together with their sum.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Data.SqlTypes

Partial Friend Class DbSmsOrder
	Implements INotifyPropertyChanged

    ''' <summary>
    ''' Builds the service-side order record from this row plus data loaded separately. The two
    ''' lookups may be Nothing, and a product with no entry in them just leaves the related item
    ''' fields empty. odOrderDelivery may be Nothing; lstOrderDetails is used without a null check.
    ''' </summary>
    Public Function ToSmsOrder(odOrderDelivery As DbSmsOrderDelivery,
                               lstOrderDetails As List(Of DbSmsOrderDetail),
                               lSpotlessProcessedOrdersItemsByProductID As Lookup(Of Integer, DbSmsSpotlessProcessedOrderItem),
                               intAccuracyDigits As Integer?,
                               lProducts As Lookup(Of Integer, DbSmsProduct)) As Data.SMSOrder
        ' Each call returns a new SMSOrder, and this row's fields are only read, never changed.
        Dim xSmsOrder As New Data.SMSOrder()
        With xSmsOrder
            .OrderID = OrderID
            .EmployeeID = EmployeeID
            ' A company is required here: if CompanyID holds no value, reading .Value throws
            ' instead of giving a default, so the conversion fails for such a row.
            .CustomerID = CompanyID.Value
            .SalesRepID = SalesRepID
            .OrderDate = OrderedDate
            .OrderNumber = OrderNo
            .OrderNote = OrderNote
            ' Several target fields take columns with other names: DespatchDate comes from the
            ' checkout date, DeliveryInstructions from OrderInstructions, and OrderCreationSource
            ' from OrderCreatedSource.
            .DespatchDate = OrderCheckoutDate
            .DeliveryInstructions = OrderInstructions
            .OrderSource = OrderSource
            .OrderCreationSource = OrderCreatedSource
            ' Active is the negation of the stored flag, so a row with OrderInactive True converts
            ' to Active False.
            .Active = Not OrderInactive
            ' InvoiceNumber is filled from OrderAccountID, and OrderLocationID from
            ' OrdersLocationID.
            .InvoiceNumber = OrderAccountID
            .OrderLocationID = OrdersLocationID
            .IsPickup = OrderPickup
            ' The picked totals, before and after tax, come straight from OrderTotal and
            ' OrderTotalInc with no recalculation from the items, so they can differ from the sum
            ' of the lines.
            .OrderPickedTotalExTax = OrderTotal
            .OrderPickedTotalIncTax = OrderTotalInc
            .FreightCompanyID = FreightCompanyID

            ' Items are added in the order of lstOrderDetails, one per detail. An empty list gives
            ' an order with no items, and two details for the same product give two items that
            ' share the same product and processed-line data.
            For Each dOrderDetail As DbSmsOrderDetail In lstOrderDetails
                ' The indexer of a Lookup returns an empty sequence for a key it lacks, so
                ' FirstOrDefault gives Nothing. The ?. before FirstOrDefault therefore matters
                ' only when the whole lookup is Nothing. If a product ID has several entries, only
                ' the first is used.
                Dim xProduct As DbSmsProduct = lProducts?(dOrderDetail.ProductID)?.FirstOrDefault()
                ' Matching is by product ID alone, so two details with the same product both get
                ' the first processed item's line number.
                Dim xProcessedItem As DbSmsSpotlessProcessedOrderItem = lSpotlessProcessedOrdersItemsByProductID?(dOrderDetail.ProductID)?.FirstOrDefault()
                .OrderItems.Add(dOrderDetail.ToSmsOrderItem(intAccuracyDigits, CInt(If(xProcessedItem?.LineNumber, 0)), xProduct?.ProductPLUCode, xProduct?.ProductDescription, xProduct?.ProductTax))
            Next

            ' An order saved without delivery details has no delivery row and loads with none.
            .DeliveryDetails = odOrderDelivery?.ToSmsOrderDelivery()
        End With
        Return xSmsOrder
    End Function

    ''' <summary>
    ''' Holds counts of row changes, with Total as their sum.
    ''' </summary>
    Public Structure Changes
        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer

        ''' <summary>
        ''' Total is computed once here. The fields are public and writable, so changing Inserted,
        ''' Updated or Deleted later leaves Total stale; for example, New(2, 3, 1) gives Total 6. A
        ''' default-constructed Changes has all four values at 0.
        ''' </summary>
        Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
            Total = intInserted + intUpdated + intDeleted
            Inserted = intInserted
            Updated = intUpdated
            Deleted = intDeleted
        End Sub
    End Structure

#Region "Create"
    ''' <summary>
    ''' Passing Nothing for the clauses and parameters builds a select with no filter, so every
    ''' order row is loaded. The command is disposed by Using only after the awaited load has
    ''' finished.
    ''' </summary>
    Public Shared Async Function LoadAllAsync(scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsOrder))
        Using cmCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(cmCommand)
        End Using
    End Function

    Public Shared Async Function LoadByIDAsync(intOrderID As Int32, scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsOrder)
        Using cmCommand As SqlCommand = CreateSelect({"[OrderID] = @OrderID"}, {CreateParam("@OrderID", SqlDbType.Int, intOrderID)}, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandAsync(cmCommand)
        End Using
    End Function

    ''' <summary>
    ''' The scalar from the count command is converted with CInt before return. The caller keeps
    ''' ownership of the connection and transaction; only the command is disposed here.
    ''' </summary>
    Public Shared Async Function GetCountAsync(scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        Using cmCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CInt(Await LoadFromScalarAsync(cmCommand))
        End Using
    End Function
#End Region

    ''' <summary>
    ''' Each field holds the zero-based position of one column in a reader's result, or -1 when that
    ''' column is absent, because List.IndexOf returns -1 for a name it does not find. These
    ''' positions are found once per reader so that rows can then be read by index instead of by
    ''' name.
    ''' </summary>
    Public NotInheritable Class Ordinals
        Public FieldOrderID As Int32
        Public FieldEmployeeID As Int32
        Public FieldOrderedDate As Int32
        Public FieldOrderInstructions As Int32
        Public FieldOrderPackaged As Int32
        Public FieldOrderPickup As Int32
        Public FieldOrderCheckoutDate As Int32
        Public FieldOrderInactive As Int32
        Public FieldOrderNo As Int32
        Public FieldOrderHalfPackaged As Int32
        Public FieldCompanyID As Int32
        Public FieldOrderNote As Int32
        Public FieldOrderDelivery As Int32
        Public FieldOrderAccountID As Int32
        Public FieldOrderReady As Int32
        Public FieldOrderExported As Int32
        Public FieldOrderHookCount As Int32
        Public FieldOrderCartonCount As Int32
        Public FieldOrderSlip As Int32
        Public FieldOrderLockDateTime As Int32
        Public FieldOrderLocked As Int32
        Public FieldOrderUploaded As Int32
        Public FieldOrderUpdatePackedDate As Int32
        Public FieldOrderItemsOrdered As Int32
        Public FieldOrderItemsPicked As Int32
        Public FieldOrderTotal As Int32
        Public FieldCreditInvoiceNum As Int32
        Public FieldCreditNote As Int32
        Public FieldCreditReasonID As Int32
        Public FieldSalesRepID As Int32
        Public FieldFreightCompanyID As Int32
        Public FieldOrderDiscount As Int32
        Public FieldOrdersLocationID As Int32
        Public FieldOrderPrinted As Int32
        Public FieldOrderExportedDate As Int32
        Public FieldOrderSource As Int32
        Public FieldOrderTotalInc As Int32
        Public FieldOrderCreditID As Int32
        Public FieldOrderFreshCarton As Int32
        Public FieldOrderFrozenCarton As Int32
        Public FieldOrderPalletCount As Int32
        Public FieldOrderIsFromStore As Int32
        Public FieldOrderCreatedSource As Int32
        Public FieldOrderIsSync As Int32
        Public FieldOrderExportedProDoc As Int32
        Public FieldOrderExportedDateProDoc As Int32
        Public FieldOrderExportedSalesForce As Int32
        Public FieldOrderExportedDateSalesForce As Int32
        Public FieldOrderFirstPrintedDateTime As Int32
        Public FieldSalesForceOrderSFID As Int32
        Public FieldIsGroupInvoicing As Int32
        Public FieldOrderMYOBInv As Int32
        Public FieldOrderRemoteID As Int32
        Public FieldOrderCompanyDiscount As Int32
        Public FieldOrderPrintedDate As Int32
        Public FieldOrderWeightPicked As Int32
        Public FieldOrderPurchaseOrderNo As Int32
        Public FieldOrderConNoteNo As Int32
        Public FieldOrderPOAUploaded As Int32
        Public FieldOrderASNUploaded As Int32
        Public FieldOrderEmailedDate As Int32
        Public FieldOrderUpdatedDate As Int32
        Public FieldOrderCurrencyCode As Int32
        Public FieldOrderExchangeRate As Int32
        Public FieldOrderExchangeRateDate As Int32
        Public FieldOrderExchangeRateDealNumber As Int32
        Public FieldOrderExchangeRateLocked As Int32
        Public FieldOrderPOReceiveConfirmed As Int32
        Public FieldOrderProcessed As Int32
        Public FieldOrderProcessedDate As Int32
        Public FieldOrderEmailed As Int32
        Public FieldOrderASNNumber As Int32
        Public FieldIncotermID As Int32
        Public FieldOrderEmailNotified As Int32
        Public FieldOrderEmailNotifiedDate As Int32
        Public FieldOrderApplyFreight As Int32
        Public FieldOrderBuyerCode As Int32
        Public FieldOrderSupplierCode As Int32
        Public FieldOrderShipToDCCode As Int32
        Public FieldOrderVersionNo As Int32
        Public FieldOrderDeliveryDate As Int32
        Public FieldOrderLockMachine As Int32
        Public FieldOrderLockBy As Int32
        Public FieldPaymentTermID As Int32
        Public FieldOrderCreditDays As Int32
        Public FieldOrderPickSlipPrinted As Int32
        Public FieldOrderPickSlipPrintedDate As Int32
        Public FieldExternalOrderID As Int32

        ''' <summary>
        ''' Column names are lower-cased before matching, so the case of names in the query does not
        ''' matter. The prefix is appended as given, however, so it matches only when written in
        ''' lower case. A Nothing prefix is treated as empty.
        ''' </summary>
        Public Sub New(drReader As SqlDataReader, Optional ByVal strFieldPrefix As String = Nothing)
            Dim lstFieldNames As New List(Of String)()
            ' Every column in the result is listed, not just order columns, so a reader that joins
            ' other tables still works. If two columns share a name, IndexOf returns the first
            ' one.
            For intField As Integer = 0 To drReader.FieldCount - 1
                lstFieldNames.Add(drReader.GetName(intField).ToLower())
            Next

            ' With columns "OrderID" and "o_OrderID", the prefix "o_" gives FieldOrderID 1, and no
            ' prefix gives 0. Any column the query does not return is left at -1.
            FieldOrderID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderid")
            FieldEmployeeID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "employeeid")
            FieldOrderedDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordereddate")
            FieldOrderInstructions = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderinstructions")
            FieldOrderPackaged = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderpackaged")
            FieldOrderPickup = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderpickup")
            FieldOrderCheckoutDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordercheckoutdate")
            FieldOrderInactive = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderinactive")
            FieldOrderNo = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderno")
            FieldOrderHalfPackaged = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderhalfpackaged")
            FieldCompanyID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "companyid")
            FieldOrderNote = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordernote")
            FieldOrderDelivery = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderdelivery")
            FieldOrderAccountID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderaccountid")
            FieldOrderReady = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderready")
            FieldOrderExported = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderexported")
            FieldOrderHookCount = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderhookcount")
            FieldOrderCartonCount = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordercartoncount")
            FieldOrderSlip = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderslip")
            FieldOrderLockDateTime = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderlockdatetime")
            FieldOrderLocked = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderlocked")
            FieldOrderUploaded = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderuploaded")
            FieldOrderUpdatePackedDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderupdatepackeddate")
            FieldOrderItemsOrdered = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderitemsordered")
            FieldOrderItemsPicked = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderitemspicked")
            FieldOrderTotal = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordertotal")
            FieldCreditInvoiceNum = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "creditinvoicenum")
            FieldCreditNote = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "creditnote")
            FieldCreditReasonID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "creditreasonid")
            FieldSalesRepID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "salesrepid")
            FieldFreightCompanyID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "freightcompanyid")
            FieldOrderDiscount = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderdiscount")
            FieldOrdersLocationID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderslocationid")
            FieldOrderPrinted = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderprinted")
            FieldOrderExportedDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderexporteddate")
            FieldOrderSource = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordersource")
            FieldOrderTotalInc = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordertotalinc")
            FieldOrderCreditID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordercreditid")
            FieldOrderFreshCarton = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderfreshcarton")
            FieldOrderFrozenCarton = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderfrozencarton")
            FieldOrderPalletCount = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderpalletcount")
            FieldOrderIsFromStore = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderisfromstore")
            FieldOrderCreatedSource = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordercreatedsource")
            FieldOrderIsSync = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderissync")
            FieldOrderExportedProDoc = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderexportedprodoc")
            FieldOrderExportedDateProDoc = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderexporteddateprodoc")
            FieldOrderExportedSalesForce = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderexportedsalesforce")
            FieldOrderExportedDateSalesForce = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderexporteddatesalesforce")
            FieldOrderFirstPrintedDateTime = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderfirstprinteddatetime")
            FieldSalesForceOrderSFID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "salesforceordersfid")
            FieldIsGroupInvoicing = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "isgroupinvoicing")
            FieldOrderMYOBInv = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordermyobinv")
            FieldOrderRemoteID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderremoteid")
            FieldOrderCompanyDiscount = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordercompanydiscount")
            FieldOrderPrintedDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderprinteddate")
            FieldOrderWeightPicked = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderweightpicked")
            FieldOrderPurchaseOrderNo = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderpurchaseorderno")
            FieldOrderConNoteNo = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderconnoteno")
            FieldOrderPOAUploaded = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderpoauploaded")
            FieldOrderASNUploaded = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderasnuploaded")
            FieldOrderEmailedDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderemaileddate")
            FieldOrderUpdatedDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderupdateddate")
            FieldOrderCurrencyCode = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordercurrencycode")
            FieldOrderExchangeRate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderexchangerate")
            FieldOrderExchangeRateDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderexchangeratedate")
            FieldOrderExchangeRateDealNumber = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderexchangeratedealnumber")
            FieldOrderExchangeRateLocked = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderexchangeratelocked")
            FieldOrderPOReceiveConfirmed = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderporeceiveconfirmed")
            FieldOrderProcessed = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderprocessed")
            FieldOrderProcessedDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderprocesseddate")
            FieldOrderEmailed = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderemailed")
            FieldOrderASNNumber = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderasnnumber")
            FieldIncotermID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "incotermid")
            FieldOrderEmailNotified = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderemailnotified")
            FieldOrderEmailNotifiedDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderemailnotifieddate")
            FieldOrderApplyFreight = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderapplyfreight")
            FieldOrderBuyerCode = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderbuyercode")
            FieldOrderSupplierCode = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordersuppliercode")
            FieldOrderShipToDCCode = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordershiptodccode")
            FieldOrderVersionNo = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderversionno")
            FieldOrderDeliveryDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderdeliverydate")
            FieldOrderLockMachine = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderlockmachine")
            FieldOrderLockBy = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderlockby")
            FieldPaymentTermID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "paymenttermid")
            FieldOrderCreditDays = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "ordercreditdays")
            FieldOrderPickSlipPrinted = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderpickslipprinted")
            FieldOrderPickSlipPrintedDate = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderpickslipprinteddate")
            ' A field that is declared above but not assigned here would keep its default of 0.
            ' That would point at the reader's first column instead of -1, so each new field needs
            ' its own line in this constructor.
            FieldExternalOrderID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "externalorderid")
        End Sub
    End Class

End Class

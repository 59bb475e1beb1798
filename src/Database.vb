' Turns incoming order data objects into database row objects, then writes them through one SQL
' connection and an optional transaction. The Create methods build new rows. The Update methods
' overwrite a subset of fields on rows already loaded. UpdateOrderItem returns False when it finds
' no matching line, so the caller can fall back to CreateOrderItem. SaveOrder and SaveOrderAsync
' run once the rows are built: they write the order first, then hand its OrderID to the delivery
' and detail rows.
Imports System.Data.SqlClient
Imports System.Threading.Tasks

Friend Class Database

    ''' <summary>
    ''' Every progress flag (packaged, ready, exported, locked, printed, uploaded) starts at False,
    ''' and every count and the discount start at zero. The new row therefore carries only the
    ''' customer, dates, notes, totals and references of the incoming order. Active is inverted into
    ''' OrderInactive. The location falls back to intLocationID only when OrderLocationID has no
    ''' value: Nothing and 3 give 3, while 5 and 3 give 5. When InvoiceNumber is Nothing,
    ''' OrderAccountID stays Nothing and SaveOrder later fills it from the generated OrderID.
    ''' </summary>
    Friend Shared Function CreateOrder(soOrder As Data.SMSOrder, intEmployeeID As Integer, intLocationID As Integer) As DbSmsOrder
        Return New DbSmsOrder With {
            .EmployeeID = intEmployeeID,
            .OrderedDate = soOrder.OrderDate,
            .OrderInstructions = soOrder.DeliveryInstructions,
            .OrderPackaged = False,
            .OrderPickup = soOrder.IsPickup,
            .OrderCheckoutDate = soOrder.DespatchDate,
            .OrderInactive = Not soOrder.Active,
            .OrderNo = soOrder.OrderNumber,
            .OrderHalfPackaged = False,
            .CompanyID = soOrder.CustomerID,
            .OrderNote = soOrder.OrderNote,
            .OrderDelivery = False,
            .OrderAccountID = soOrder.InvoiceNumber,
            .OrderReady = False,
            .OrderExported = False,
            .OrderHookCount = 0,
            .OrderCartonCount = 0,
            .OrderSlip = False,
            .OrderLockDateTime = Now,
            .OrderLocked = False,
            .OrderUploaded = False,
            .OrderUpdatePackedDate = Nothing,
            .OrderItemsOrdered = 0,
            .OrderItemsPicked = 0,
            .OrderTotal = soOrder.OrderPickedTotalExTax,
            .SalesRepID = soOrder.SalesRepID,
            .FreightCompanyID = soOrder.FreightCompanyID,
            .OrderDiscount = 0,
            .OrdersLocationID = soOrder.OrderLocationID.GetValueOrDefault(intLocationID),
            .OrderPrinted = False,
            .OrderExportedDate = Nothing,
            .OrderSource = soOrder.OrderSource,
            .OrderTotalInc = soOrder.OrderPickedTotalIncTax,
            .OrderCreditID = Nothing,
            .CreditInvoiceNum = "",
            .CreditNote = "",
            .CreditReasonID = Nothing,
            .OrderFreshCarton = Nothing,
            .OrderFrozenCarton = Nothing,
            .OrderPalletCount = Nothing,
            .OrderIsFromStore = False,
            .OrderCreatedSource = soOrder.OrderCreationSource,
            .OrderIsSync = Nothing,
            .ExternalOrderID = soOrder.ExternalOrderID
        }
    End Function

    ''' <summary>
    ''' Overwrites only the header fields that come from the incoming order: customer, rep, dates,
    ''' number, note, instructions, both sources, active state, invoice number and external ID.
    ''' Totals, location, freight company and every packing or progress flag keep their stored
    ''' values. Active is inverted into OrderInactive, as in CreateOrder.
    ''' </summary>
    Friend Shared Sub UpdateOrder(soOrder As Data.SMSOrder, dsoOrder As DbSmsOrder)
        dsoOrder.CompanyID = soOrder.CustomerID
        dsoOrder.SalesRepID = soOrder.SalesRepID
        dsoOrder.OrderedDate = soOrder.OrderDate
        dsoOrder.OrderNo = soOrder.OrderNumber
        dsoOrder.OrderNote = soOrder.OrderNote
        dsoOrder.OrderCheckoutDate = soOrder.DespatchDate
        dsoOrder.OrderInstructions = soOrder.DeliveryInstructions
        dsoOrder.OrderSource = soOrder.OrderSource
        dsoOrder.OrderCreatedSource = soOrder.OrderCreationSource
        dsoOrder.OrderInactive = Not soOrder.Active
        dsoOrder.OrderAccountID = soOrder.InvoiceNumber
        dsoOrder.ExternalOrderID = soOrder.ExternalOrderID
    End Sub

    ''' <summary>
    ''' Item type and cost come from the caller, not from oiItem. Picked weight and count become 0
    ''' when absent, and a missing price change reason becomes an empty string. All picking, batch,
    ''' best-before and lock columns start as Nothing. OrderID is not set here; SaveOrder assigns
    ''' it.
    ''' </summary>
    Friend Shared Function CreateOrderItem(
         oiItem As Data.SMSOrderItem,
         strItemType As String,
         blnWeightBased As Boolean,
         decProductCost As Decimal) As DbSmsOrderDetail

        Return New DbSmsOrderDetail With {
            .ProductID = oiItem.ProductID,
            .OrderItemType = strItemType,
            .ItemUnitPrice = oiItem.PriceExTax,
            .ItemQuantity = oiItem.Qty,
            .OrderItemWeight = oiItem.PickedWeight.GetValueOrDefault,
            .OrderItemQuantity = oiItem.PickedCount.GetValueOrDefault,
            .ProductPick = oiItem.HasBeenPicked,
            .PriceChangeReason = If(oiItem.PriceChangeReason, String.Empty),
            .OrderItemWeightBased = blnWeightBased,
            .InPickingList = False,
            .OrderItemNote = oiItem.ItemNotes,
            .OrderDetailsID = oiItem.OrderDetailsID,
            .OrderItemPickInfo = Nothing,
            .OrderItemCost = decProductCost,
            .OrderItemStatusCode = Nothing,
            .OrderItemReady = Nothing,
            .OrderItemIsProduced = Nothing,
            .OrdersDetailMinBBD = Nothing,
            .OrdersDetailMaxBBD = Nothing,
            .OrdersDetailBatchNo = Nothing,
            .OrdersDetailLock = Nothing,
            .OrdersDetailLockDate = Nothing,
            .OrdersDetailLockMachine = Nothing,
            .OrdersDetailLevelUpdated = Nothing,
            .OrdersDetailCartonCount = Nothing,
            .OrdersDetailCartonPicked = Nothing,
            .OrdersDetailOnlineLineID = oiItem.OrdersDetailOnlineLineID,
            .OrdersDetailLotNo = Nothing,
            .ExternalOrderLineID = oiItem.ExternalOrderLineID
        }
    End Function

    ''' <summary>
    ''' Matches on ProductID and takes the first hit only, so with two lines for the same
    ''' product only the first is updated. Returns False when no line has the product, leaving
    ''' the caller to add one. The stored price, picked weight, count and pick flag are left
    ''' untouched: an update reprices only the lines it adds.
    ''' </summary>
    Friend Shared Function UpdateOrderItem(oiItem As Data.SMSOrderItem, lstOrderItems As List(Of DbSmsOrderDetail)) As Boolean
        Dim dsod As DbSmsOrderDetail = (From i In lstOrderItems Where i.ProductID = oiItem.ProductID Select i).FirstOrDefault
        If dsod Is Nothing Then
            Return False
        Else
            ' Item type is taken from the incoming item here, whereas CreateOrderItem receives it
            ' as a separate argument.
            dsod.OrderItemType = oiItem.ItemType
            dsod.ItemQuantity = oiItem.Qty
            dsod.OrderItemNote = oiItem.ItemNotes
            dsod.OrderDetailsID = oiItem.OrderDetailsID
            dsod.ExternalOrderLineID = oiItem.ExternalOrderLineID
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes the order, then its optional delivery, then all detail rows, each with the same
    ''' connection and transaction. When no transaction is given, Nothing is passed through to every
    ''' Save.
    ''' </summary>
    Friend Shared Sub SaveOrder(dsoOrder As DbSmsOrder,
                                lstOrderDetails As List(Of DbSmsOrderDetail),
                                dsodDelivery As DbSmsOrderDelivery,
                                strInvoiceNoPrefix As String,
                                scSmsConnection As SqlConnection,
                                Optional stSmsTransaction As SqlTransaction = Nothing)

        ' OrderID is read only after this Save, and both the invoice number and every child row
        ' take it from there, so this write must come before all the others.
        dsoOrder.Save(scSmsConnection, stSmsTransaction)
        ' Only Nothing triggers the generated number; an empty string is kept as it is. Example:
        ' prefix "INV" and OrderID 1042 give "INV1042", and the second Save stores it.
        If dsoOrder.OrderAccountID Is Nothing Then
            dsoOrder.OrderAccountID = strInvoiceNoPrefix & dsoOrder.OrderID
            dsoOrder.Save(scSmsConnection, stSmsTransaction)
        End If

        ' The delivery is optional; when it is Nothing, no delivery row is written.
        If dsodDelivery IsNot Nothing Then
            dsodDelivery.OrderID = dsoOrder.OrderID
            dsodDelivery.Save(scSmsConnection, stSmsTransaction)
        End If

        ' Every detail is stamped with the order's ID before all of them are saved together in one
        ' call.
        lstOrderDetails.ForEach(Sub(dsod) dsod.OrderID = dsoOrder.OrderID)
        DbSmsOrderDetail.Save(lstOrderDetails, scSmsConnection, stSmsTransaction)
    End Sub

    ''' <summary>
    ''' Each call generates a fresh OrderDeliveryID, so creating twice from the same incoming
    ''' delivery gives two distinct rows. Missing text fields become empty strings, while the
    ''' payment reference, payment amount and external identifier are copied as they are.
    ''' </summary>
    Friend Shared Function CreateOrderDelivery(odDelivery As Data.SMSOrderDelivery) As DbSmsOrderDelivery
        Return New DbSmsOrderDelivery With {
            .OrderDeliveryID = Guid.NewGuid(),
            .OnlineOrderID = odDelivery.OnlineOrderID,
            .OrderDeliveryEmail = If(odDelivery.Email, String.Empty),
            .OrderDeliveryCompanyName = If(odDelivery.CompanyName, String.Empty),
            .OrderDeliveryFirstName = If(odDelivery.FirstName, String.Empty),
            .OrderDeliveryLastName = If(odDelivery.LastName, String.Empty),
            .OrderDeliveryAddress1 = If(odDelivery.Address1, String.Empty),
            .OrderDeliveryAddress2 = If(odDelivery.Address2, String.Empty),
            .OrderDeliveryCity = If(odDelivery.City, String.Empty),
            .OrderDeliveryState = If(odDelivery.State, String.Empty),
            .OrderDeliveryCountry = If(odDelivery.Country, String.Empty),
            .OrderDeliveryPostcode = If(odDelivery.Postcode, String.Empty),
            .OrderDeliveryPhone = If(odDelivery.Phone, String.Empty),
            .OrderDeliveryAllowMarketing = odDelivery.AllowMarketing,
            .OrderDeliveryCompleted = odDelivery.Completed,
            .OrderDeliveryPaid = odDelivery.Paid,
            .OrderDeliveryPaymentReference = odDelivery.PaymentReference,
            .OrderDeliveryPaymentAmount = odDelivery.PaymentAmount,
            .OrderDeliveryExternalIdentifier = odDelivery.ExternalIdentifier
        }
    End Function

    ''' <summary>
    ''' Uses the same field mapping as CreateOrderDelivery, but leaves OrderDeliveryID and OrderID
    ''' as stored, so the row keeps its identity and its link to the order.
    ''' </summary>
    Friend Shared Sub UpdateOrderDelivery(dsodDelivery As DbSmsOrderDelivery, odDelivery As Data.SMSOrderDelivery)
        dsodDelivery.OnlineOrderID = odDelivery.OnlineOrderID
        dsodDelivery.OrderDeliveryEmail = If(odDelivery.Email, String.Empty)
        dsodDelivery.OrderDeliveryCompanyName = If(odDelivery.CompanyName, String.Empty)
        dsodDelivery.OrderDeliveryFirstName = If(odDelivery.FirstName, String.Empty)
        dsodDelivery.OrderDeliveryLastName = If(odDelivery.LastName, String.Empty)
        dsodDelivery.OrderDeliveryAddress1 = If(odDelivery.Address1, String.Empty)
        dsodDelivery.OrderDeliveryAddress2 = If(odDelivery.Address2, String.Empty)
        dsodDelivery.OrderDeliveryCity = If(odDelivery.City, String.Empty)
        dsodDelivery.OrderDeliveryState = If(odDelivery.State, String.Empty)
        dsodDelivery.OrderDeliveryCountry = If(odDelivery.Country, String.Empty)
        dsodDelivery.OrderDeliveryPostcode = If(odDelivery.Postcode, String.Empty)
        dsodDelivery.OrderDeliveryPhone = If(odDelivery.Phone, String.Empty)
        dsodDelivery.OrderDeliveryAllowMarketing = odDelivery.AllowMarketing
        dsodDelivery.OrderDeliveryCompleted = odDelivery.Completed
        dsodDelivery.OrderDeliveryPaid = odDelivery.Paid
        dsodDelivery.OrderDeliveryPaymentReference = odDelivery.PaymentReference
        dsodDelivery.OrderDeliveryPaymentAmount = odDelivery.PaymentAmount
        dsodDelivery.OrderDeliveryExternalIdentifier = odDelivery.ExternalIdentifier
    End Sub

    ''' <summary>
    ''' Follows the same steps and order as SaveOrder. Only the detail save is awaited; the order
    ''' and delivery saves run synchronously on the calling thread before the first Await.
    ''' </summary>
    Friend Shared Async Function SaveOrderAsync(
                                dsoOrder As DbSmsOrder,
                                lstOrderDetails As List(Of DbSmsOrderDetail),
                                dsodDelivery As DbSmsOrderDelivery,
                                strInvoiceNoPrefix As String,
                                scSmsConnection As SqlConnection,
                                Optional stSmsTransaction As SqlTransaction = Nothing) As Task

        dsoOrder.Save(scSmsConnection, stSmsTransaction)
        If dsoOrder.OrderAccountID Is Nothing Then
            dsoOrder.OrderAccountID = strInvoiceNoPrefix & dsoOrder.OrderID
            dsoOrder.Save(scSmsConnection, stSmsTransaction)
        End If

        If dsodDelivery IsNot Nothing Then
            dsodDelivery.OrderID = dsoOrder.OrderID
            dsodDelivery.Save(scSmsConnection, stSmsTransaction)
        End If

        lstOrderDetails.ForEach(Sub(dsod) dsod.OrderID = dsoOrder.OrderID)
        Await DbSmsOrderDetail.SaveAsync(lstOrderDetails, scSmsConnection, stSmsTransaction)
    End Function

End Class

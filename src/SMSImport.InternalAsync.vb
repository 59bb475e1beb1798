Imports System.Data.SqlClient

Imports DbMelsarix.Shared.Daily
Imports DbMelsarix.Shared.Extensions
Imports Valtatia.SMSOrders.BLL

Partial Public Class SMSImport

    ''' <summary>
    ''' Builds a product resolver on both connections and returns the order lines whose products
    ''' could not be resolved. An empty list means every line matched.
    ''' </summary>
    Public Shared Async Function ResolveProductsAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction, scPcsConnection As SqlConnection, stPcsTransaction As SqlTransaction, soOrder As Data.SMSOrder, blnIgnoreInactiveProducts As Boolean) As Task(Of List(Of Data.SMSOrderFailedItem))
        Try
            Dim prProducts As ProductResolver = Await ProductResolver.CreateAsync(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction)
            Return prProducts.ResolveProducts(soOrder, blnIgnoreInactiveProducts)
        Catch smc As SMSImportCustomerNotFoundException
            ' Import exceptions pass through unchanged. Any other exception is wrapped as an
            ' SMSImportException carrying only its message.
            Throw
        Catch smp As SMSImportProductsNotFoundException
            Throw
        Catch sa As SMSImportPayloadAlreadyProcessedException
            Throw
        Catch s As SMSImportException
            Throw
        Catch e As Exception
            Throw New SMSImportException(e.Message, soOrder)
        End Try
    End Function


#Region "Functions"

    ''' <summary>
    ''' Syncs an existing order, its delivery record and its detail lines with the incoming
    ''' order, all inside the given transactions. Lines whose products cannot be resolved are
    ''' returned in the result instead of being saved.
    ''' </summary>
    Private Shared Async Function UpdateInternalAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction, scPcsConnection As SqlConnection, stPcsTransaction As SqlTransaction, soOrder As Data.SMSOrder, blnIgnoreInactiveProducts As Boolean, blnIgnoreMissingProducts As Boolean, Optional dicUomTransform As Dictionary(Of String, String) = Nothing, Optional blnIgnoreInactiveOrders As Boolean = False) As Task(Of ImportResult)
        Dim o_foundItems As New List(Of Data.SMSOrderItem)
        Dim dicDetails As New Dictionary(Of Integer, DbSmsOrderDetail)
        Dim l_removedProducts As New List(Of DbSmsOrderDetail)
        Dim dicItems As New Dictionary(Of Integer, Data.SMSOrderItem)
        ' Only negative IDs are rejected here, so an OrderID of zero gets through to the load.
        If (soOrder.OrderID < 0) Then Throw New SMSImportException("Cannot update order: OrderID is not set in order.", soOrder)
        Try
            ' Load the pricing details needed to determine the price, or update Order
            Dim prPricing As SMSPricing = Await SMSPricing.CreateAsync(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction)
            prPricing.IgnoreInactiveProducts = blnIgnoreInactiveProducts
            Dim l_failed As List(Of Data.SMSOrderFailedItem) = prPricing.ResolveProducts(soOrder)
            ' Despite its name, o_foundItems holds the lines that failed to resolve. They are
            ' skipped when new detail rows are created.
            o_foundItems = l_failed.ConvertAll(Of Data.SMSOrderItem)(Function(failedItem As Data.SMSOrderFailedItem) failedItem.OrderLine)
            ' Missing products are checked before the customer, so the products error is
            ' reported first when both apply.
            If (l_failed.Count > 0) AndAlso (Not blnIgnoreMissingProducts) Then Throw New SMSImportProductsNotFoundException(soOrder, l_failed)

            If Not prPricing.SmsCompanyExists(soOrder.CustomerID) Then Throw New SMSImportCustomerNotFoundException(soOrder)

            ' A missing or non-positive employee falls back to the import employee.
            If (soOrder.EmployeeID <= 0) Then soOrder.EmployeeID = prPricing.ImportEmployeeID
            ' Import the Order
            ' Load the current values as they stand
            Dim dbOrder As DbSmsOrder = Await DbSmsOrder.LoadByIDAsync(soOrder.OrderID, scSmsConnection, stSmsTransaction)
            If dbOrder Is Nothing Then Throw New SMSImportException("Order not found in database.", soOrder)
            ' If the order was set to inactive in the database and we are instructed to not import inactive orders, then return an error.
            If blnIgnoreInactiveOrders AndAlso dbOrder.OrderInactive Then Throw New SMSImportException("Order cannot be updated! It has been set to inactive.", soOrder)
            Dim l_dboDetails As List(Of DbSmsOrderDetail) = Await DbSmsOrderDetail.LoadByOrderIDAsync(soOrder.OrderID, scSmsConnection, stSmsTransaction)
            Dim dbDelivery As DbSmsOrderDelivery = Await DbSmsOrderDelivery.LoadByOrderIDAsync(soOrder.OrderID, scSmsConnection, stSmsTransaction)
            ' Store the current values in a dictionary of Existent Items
            For Each dbo As DbSmsOrderDetail In l_dboDetails
                ' If two stored details share a ProductID, the later one wins in the
                ' dictionary.
                dicDetails(dbo.ProductID) = dbo
            Next dbo
            ' Update the Order, Order Delivery
            Database.UpdateOrder(soOrder, dbOrder)
            ' When the incoming order has no delivery details, the stored delivery record is
            ' left as it is.
            If (Not soOrder.DeliveryDetails Is Nothing) AndAlso (dbDelivery Is Nothing) Then
                ' Create a Delivery Record if there isn't one yet. This should happen only for orders that were not Delivered yet. Updating Returned Orders is not allowed.
                dbDelivery = Database.CreateOrderDelivery(soOrder.DeliveryDetails)
            ElseIf (Not soOrder.DeliveryDetails Is Nothing) AndAlso (Not dbDelivery Is Nothing) Then
                Database.UpdateOrderDelivery(dbDelivery, soOrder.DeliveryDetails)
            End If

            For Each itItem As Data.SMSOrderItem In soOrder.OrderItems
                ' Only the first incoming line per ProductID counts when deciding which stored
                ' details to keep.
                If Not dicItems.ContainsKey(itItem.ProductID) Then dicItems.Add(itItem.ProductID, itItem)
            Next itItem
            ' Update the Order items. First, remove any deleted values from the list of Existent Items
            For Each dbo As DbSmsOrderDetail In l_dboDetails
                ' Details whose product is no longer on the order are taken out before
                ' UpdateOrderItem runs, so it only sees details that are still wanted.
                If Not dicItems.ContainsKey(dbo.ProductID) Then l_removedProducts.Add(dbo)
            Next dbo
            For Each dbo As DbSmsOrderDetail In l_removedProducts
                l_dboDetails.Remove(dbo)
            Next dbo
            ' Then insert those new items and update the ones which were already existent
            For Each itItem As Data.SMSOrderItem In soOrder.OrderItems
                Dim blnUpdated As Boolean = Database.UpdateOrderItem(itItem, l_dboDetails)
                If Not blnUpdated Then
                    ' The item was not updated, so add it if does not exist in the error list
                    If Not o_foundItems.Contains(itItem) Then
                        ' Create a New Order Item
                        Dim smprProduct As DbSmsProduct = prPricing.GetSmsProduct(itItem.ProductID)

                        ' A price under half a cent in either direction counts as unset, so
                        ' 0.004 is repriced but 0.005 is kept.
                        If Math.Abs(itItem.PriceExTax) < 0.005 Then itItem.PriceExTax = prPricing.PriceItem(soOrder.CustomerID, itItem.ProductID, Date.Now)

                        Dim strItemType As String
                        ' Maps the incoming unit of measure when a transform is given for it.
                        ' Otherwise the item type is used as it is.
                        If ((Not dicUomTransform Is Nothing) AndAlso (dicUomTransform.ContainsKey(itItem.ItemType))) Then
                            strItemType = dicUomTransform(itItem.ItemType)
                        Else
                            strItemType = itItem.ItemType
                        End If
                        Dim dboItem As DbSmsOrderDetail = Database.CreateOrderItem(itItem, strItemType, smprProduct.ProductWeightBased, smprProduct.ProductCost.GetValueOrDefault())
                        l_dboDetails.Add(dboItem)
                        ' Add throws if the ProductID is already a key. The general catch
                        ' turns that into an SMSImportException.
                        dicDetails.Add(dboItem.ProductID, dboItem)
                    End If
                End If
            Next itItem
            ' Finally, remove the items from the database which were removed from the Order
            For Each dbo As DbSmsOrderDetail In l_dboDetails
                If Not dicDetails.ContainsKey(dbo.ProductID) Then l_removedProducts.Add(dicDetails(dbo.ProductID))
            Next dbo
            For Each dbo As DbSmsOrderDetail In l_removedProducts
                l_dboDetails.Remove(dbo)
            Next dbo
            ' Deletes run before the save, on the same transaction, so a failure in either
            ' rolls back together.
            Await DbSmsOrderDetail.DeleteAsync(l_removedProducts, scSmsConnection, stSmsTransaction)
            Await Database.SaveOrderAsync(dbOrder, l_dboDetails, dbDelivery, prPricing.InvoiceNoPrefix, scSmsConnection, stSmsTransaction)
            Return New ImportResult(soOrder.OrderID, o_foundItems)
        Catch smc As SMSImportCustomerNotFoundException
            Throw
        Catch smp As SMSImportProductsNotFoundException
            Throw
        Catch sa As SMSImportPayloadAlreadyProcessedException
            Throw
        Catch s As SMSImportException
            Throw
        Catch e As Exception
            Throw New SMSImportException(e.Message, soOrder)
        End Try
    End Function

    ''' <summary>
    ''' Cancels an order by marking it inactive and exported and prefixing the note. An order
    ''' that is already inactive is rejected.
    ''' </summary>
    Private Shared Async Function CancelOrderInternalAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction, soOrder As Data.SMSOrder) As Task
        If (soOrder.OrderID < 0) Then Throw New SMSImportException("Cannot update order: OrderID is not set in order.", soOrder)
        Try
            ' Load the current values as they stand
            Dim dbOrder As DbSmsOrder = DbSmsOrder.LoadByID(soOrder.OrderID, scSmsConnection, stSmsTransaction)
            If dbOrder Is Nothing Then Throw New SMSImportException("Order not found in database.", soOrder)
            ' If the order is already inactive, return an error.
            If dbOrder.OrderInactive Then Throw New SMSImportException("Order cannot be updated! It is already set to inactive.", soOrder)

            ' Update the Order and set it to inactive:
            ' set the order inactive, indicate that we have already exported this order, and set the exported date to now
            Dim dtNow As Date = Date.Now
            dbOrder.OrderInactive = True
            dbOrder.OrderExported = True
            dbOrder.OrderExportedDate = dtNow
            dbOrder.OrderUpdatedDate = dtNow
            ' The new note is "Order Cancelled on <dd/MM/yyyy> - " followed by the earlier
            ' note.
            dbOrder.OrderNote = String.Format("Order Cancelled on {0} - {1}", dtNow.ToString("dd/MM/yyyy"), dbOrder.OrderNote)
            Await dbOrder.SaveAsync(scSmsConnection, stSmsTransaction)
        Catch s As SMSImportException
            Throw
        Catch e As Exception
            ' Unlike the update path, the original exception is kept as the inner exception.
            Throw New SMSImportException(e.Message, soOrder, e)
        End Try
    End Function
#End Region

End Class

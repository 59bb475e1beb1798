Imports Valtatia.PCS.Web
Imports System.Text
Imports System.Security.Cryptography

Partial Public Class SMSImport

    ''' <summary>
    ''' Result of an import or update: the order's ID, plus the incoming lines that were left out
    ''' because their product could not be resolved.
    ''' </summary>
    Public Class ImportResult
        Private _OrderID As Integer
        Private _FailedItems As List(Of Data.SMSOrderItem)

        Public ReadOnly Property OrderID As Integer
            Get
                Return Me._OrderID
            End Get
        End Property

        Public ReadOnly Property FailedItems As List(Of Data.SMSOrderItem)
            Get
                Return Me._FailedItems
            End Get
        End Property

        Public Sub New(intOrderID As Integer, lstFailedItems As List(Of Data.SMSOrderItem))
            Me._OrderID = intOrderID
            Me._FailedItems = lstFailedItems
        End Sub

    End Class

#Region "Spotless order functions"

    ''' <summary>
    ''' Import / Update an OrderStream order from Spotless
    ''' </summary>
    ''' <param name="scSmsConnection">OrderStream database connection</param>
    ''' <param name="stSmsTransaction">OrderStream database transaction</param>
    ''' <param name="scPcsConnection">Payroll database connection</param>
    ''' <param name="stPcsTransaction">Payroll database transaction</param>
    Public Shared Function ImportSpotless(scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction, _
                                          scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction, _
                                          soOrder As Data.SMSOrder, strRequestPayloadID As String, strSpotlessBranchID As String, strMincomAxis As String, _
                                          blnIgnoreInactiveProducts As Boolean) As Integer

        'Check if this payload ID has already been processed
        Dim pos_order As DbSmsSpotlessProcessedOrder = DbSmsSpotlessProcessedOrder.LoadByPayloadID(strRequestPayloadID, scSmsConnection, stSmsTransaction)
        ' The duplicate check runs before anything is written, and the processed-order row is
        ' saved last in the same transaction. If an import fails and rolls back, no payload record
        ' remains, so the same payload can be retried.
        If pos_order IsNot Nothing Then Throw New SMSImportPayloadAlreadyProcessedException(soOrder)

        'OK. Process order
        Dim intOrderID As Integer

        Dim dictUnitOfMeasures As Dictionary(Of String, String) = DbSmsSpotlessUnitOfMeasure.LoadSpotlessToSmsDictionaryUpper(scSmsConnection, stSmsTransaction)
        ' Missing products are not ignored here, so any unresolved product throws
        ' SMSImportProductsNotFoundException and no order is created.
        intOrderID = ImportInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, False, dictUnitOfMeasures).OrderID

        'Create entry for which products were used for this sale
        For Each soItem In soOrder.OrderItems

            ' One row is written per incoming line, so two lines for the same product give two
            ' rows. LoadOrder groups these rows by ProductID into a Lookup, which keeps every line
            ' number for a product.
            Dim posOrderItem As New DbSmsSpotlessProcessedOrderItem With {.OrderID = intOrderID, .ProductID = soItem.ProductID, .LineNumber = CStr(soItem.SpotlessLineNum)}
            posOrderItem.Save(scSmsConnection, stSmsTransaction)

        Next

        'Set this payload ID as having been imported into OrderStream
        Dim pos_proc_order As New DbSmsSpotlessProcessedOrder With {.PayloadID = strRequestPayloadID, .OrderID = intOrderID, .BuyerOrderID = soOrder.OrderNumber, .SpotlessBranchID = strSpotlessBranchID, .MincomAxis = strMincomAxis}
        ' This row is written only after the order and its items are saved, because it needs the
        ' new OrderID. Its PayloadID is what the check at the top of this function looks up.
        pos_proc_order.Save(scSmsConnection, stSmsTransaction)


        Return intOrderID

    End Function

    ''' <summary>
    ''' Rolls back each transaction that is still open. One that has already committed or rolled
    ''' back has no connection, and rolling it back again would throw and hide the real error.
    ''' </summary>
    Private Shared Sub RollbackOpen(ParamArray astTransactions As SqlClient.SqlTransaction())
        For Each stTransaction As SqlClient.SqlTransaction In astTransactions
            If stTransaction.Connection IsNot Nothing Then stTransaction.Rollback()
        Next
    End Sub

    ''' <summary>
    ''' Closes the client, or aborts it when a failed call has faulted its channel, since Close
    ''' would then throw and hide the real error.
    ''' </summary>
    Private Shared Sub CloseOrAbort(coClient As ServiceModel.ICommunicationObject)
        If coClient.State = ServiceModel.CommunicationState.Faulted Then
            coClient.Abort()
        Else
            coClient.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns the SHA-256 hash of the challenge followed by the password, UTF-8 encoded, as 64
    ''' uppercase hex characters. Swapping the order of challenge and password changes the result.
    ''' </summary>
    Private Shared Function GenerateAuth(strChallenge As String, strPassword As String) As String

        Dim sb As New StringBuilder
        Dim byteChallenge() As Byte = Encoding.UTF8.GetBytes(strChallenge + strPassword)
        Dim byteResult() As Byte

        Using sha As New SHA256Managed()
            byteResult = sha.ComputeHash(byteChallenge)
        End Using

        For intX As Integer = 0 To byteResult.Length - 1
            ' X2 pads each byte to two digits, so a byte of 10 gives "0A", not "A", and the length
            ' stays fixed.
            sb.AppendFormat("{0:X2}", byteResult(intX))
        Next

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Loads one order with its delivery details and order details. Returns Nothing if the order
    ''' does not exist.
    ''' </summary>
    Public Shared Function LoadOrder(intOrderID As Integer, scSmsConnection As SqlClient.SqlConnection, _
                                     Optional stSmsTransaction As SqlClient.SqlTransaction = Nothing) As Data.SMSOrder

        Dim dbConfig As DbSmsConfig = DbSmsConfig.LoadByID("DefaultAccountingAccuracyDigits", scSmsConnection, stSmsTransaction)
        Dim intDecimals As Integer
        Dim dOrderPriceAccuracyDigits As Integer? = Nothing
        ' If the setting is missing or is not an integer, Nothing is passed on instead of a number
        ' of digits.
        If dbConfig IsNot Nothing AndAlso Integer.TryParse(dbConfig.fldConfigValue, intDecimals) Then dOrderPriceAccuracyDigits = intDecimals

        Dim dictProducts = DbSmsProduct.GetLookup(scSmsConnection, stSmsTransaction)

        'Returns a collection of order items that exist to create a payload. One row per order item per payload
        Dim dictPosOrderLookup As Lookup(Of Integer, DbSmsSpotlessProcessedOrderItem) = DirectCast(DbSmsSpotlessProcessedOrderItem.LoadByOrderID(intOrderID, scSmsConnection, stSmsTransaction).ToLookup(Function(spoi) spoi.ProductID), Lookup(Of Integer, DbSmsSpotlessProcessedOrderItem))

        Dim dbOrder As DbSmsOrder = DbSmsOrder.LoadByID(intOrderID, scSmsConnection, stSmsTransaction)

        ' An unknown order ID returns Nothing rather than throwing, so callers must check for it.
        If dbOrder Is Nothing Then
            Return Nothing
        End If

        Dim dbDelivery As DbSmsOrderDelivery = DbSmsOrderDelivery.LoadByOrderID(dbOrder.OrderID, scSmsConnection, stSmsTransaction)
        Dim returnList As List(Of DbSmsOrderDetail) = DbSmsOrderDetail.LoadByOrderID(dbOrder.OrderID, scSmsConnection, stSmsTransaction)

        Return dbOrder.ToSmsOrder(dbDelivery, returnList, dictPosOrderLookup, dOrderPriceAccuracyDigits, dictProducts)

    End Function

    ''' <summary>
    ''' All filters are optional and are passed straight to DbSmsOrder.Search. Each match is loaded
    ''' in full, one order at a time.
    ''' </summary>
    Public Shared Function SearchOrders(scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction, _
                                        Optional ByVal dOrderedDate As Date? = Nothing, Optional ByVal dCheckoutDate As Date? = Nothing, _
                                        Optional ByVal intCustomerID As Integer? = Nothing, Optional ByVal strOrderNotes As String = Nothing, _
                                        Optional ByVal strOrderSource As String = Nothing, Optional ByVal strOrderCreationSource As String = Nothing) As List(Of Data.SMSOrder)

        Dim returnList As New List(Of Data.SMSOrder)

        Dim dbConfig As DbSmsConfig = DbSmsConfig.LoadByID("DefaultAccountingAccuracyDigits", scSmsConnection, stSmsTransaction)
        Dim intDecimals As Integer
        Dim dOrderPriceAccuracyDigits As Integer? = Nothing
        ' The same fallback as LoadOrder: a missing or non-integer setting gives Nothing.
        If dbConfig IsNot Nothing AndAlso Integer.TryParse(dbConfig.fldConfigValue, intDecimals) Then dOrderPriceAccuracyDigits = intDecimals

        Dim dictProducts = DbSmsProduct.GetLookup(scSmsConnection, stSmsTransaction)

        Dim dbOrders As List(Of DbSmsOrder) = DbSmsOrder.Search(dOrderedDate, dCheckoutDate, intCustomerID, _
                                                                strOrderNotes, strOrderSource, strOrderCreationSource, scSmsConnection, stSmsTransaction)

        Dim dbDelivery As DbSmsOrderDelivery
        Dim dbOrderDetails As List(Of DbSmsOrderDetail)

        For Each dbOrder In dbOrders
            dbDelivery = DbSmsOrderDelivery.LoadByOrderID(dbOrder.OrderID, scSmsConnection, stSmsTransaction)
            dbOrderDetails = DbSmsOrderDetail.LoadByOrderID(dbOrder.OrderID, scSmsConnection, stSmsTransaction)
            ' The lookup is rebuilt for each order so that processed items from other orders are
            ' not mixed in.
            Dim dictPosOrderLookup As Lookup(Of Integer, DbSmsSpotlessProcessedOrderItem) = DirectCast(DbSmsSpotlessProcessedOrderItem.LoadByOrderID(dbOrder.OrderID, scSmsConnection, stSmsTransaction).ToLookup(Function(spoi) spoi.ProductID), Lookup(Of Integer, DbSmsSpotlessProcessedOrderItem))
            returnList.Add(dbOrder.ToSmsOrder(dbDelivery, dbOrderDetails, dictPosOrderLookup, dOrderPriceAccuracyDigits, dictProducts))
        Next

        Return returnList

    End Function

#End Region

#Region "Original import functions"

    ''' <summary>
    ''' Resolves the order's products without saving anything, and returns the lines that could not
    ''' be resolved.
    ''' </summary>
    Public Shared Function ResolveProducts(scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction, _
                                           scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction, _
                                           soOrder As Data.SMSOrder, blnIgnoreInactiveProducts As Boolean) As List(Of Data.SMSOrderFailedItem)

        Try
            ' Typed import exceptions pass through unchanged so callers can tell them apart. Any
            ' other exception is wrapped as SMSImportException carrying its message and the order.
            Return ProductResolver.Create(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction).ResolveProducts(soOrder, blnIgnoreInactiveProducts)

        Catch exNotFound As SMSImportCustomerNotFoundException
            Throw
        Catch exNotFound As SMSImportProductsNotFoundException
            Throw
        Catch exPayloadImport As SMSImportPayloadAlreadyProcessedException
            Throw
        Catch exImport As SMSImportException
            Throw
        Catch ex As Exception
            Throw New SMSImportException(ex.Message, soOrder)
        End Try

    End Function

    ''' <summary>
    ''' Updates an existing SMS order using the order passed in
    ''' </summary>
    Private Shared Function UpdateInternal(scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction, _
                                           scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction, _
                                           soOrder As Data.SMSOrder, blnIgnoreInactiveProducts As Boolean, blnIgnoreMissingProducts As Boolean, _
                                           Optional ByVal dicUomTransform As Dictionary(Of String, String) = Nothing, _
                                           Optional blnIgnoreInactiveOrders As Boolean = False) As ImportResult

        Dim lstOrderItems As New List(Of SMSOrders.Data.SMSOrderItem)

        ' A negative OrderID means the order has not been saved yet, so there is nothing to
        ' update. Zero passes this check.
        If soOrder.OrderID < 0 Then
            Throw New SMSImportException("Cannot update order: OrderID is not set in order.", soOrder)
        End If

        Try
            Dim pricing As SMSPricing = SMSPricing.Create(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction)
            pricing.IgnoreInactiveProducts = blnIgnoreInactiveProducts
            Dim soItemErrors As List(Of Data.SMSOrderFailedItem) = pricing.ResolveProducts(soOrder)
            Dim strItemType As String
            Dim dbOrder As DbSmsOrder
            Dim dbOrderDetailList As List(Of DbSmsOrderDetail)
            Dim dbOrderDetailLookup As New Dictionary(Of Integer, DbSmsOrderDetail)
            Dim dbOrderDetailsToDelete As New List(Of DbSmsOrderDetail)
            Dim dbOrderDetail As DbSmsOrderDetail
            Dim dbOrderDelivery As DbSmsOrderDelivery
            Dim lookupNewItems As New Dictionary(Of Integer, Data.SMSOrderItem)

            ' Each failed line is reduced to its incoming order line. These lines are skipped
            ' below and returned to the caller.
            lstOrderItems = soItemErrors.ConvertAll(Of Data.SMSOrderItem)(Function(fii) fii.OrderLine)

            ' The product check throws before the order is loaded or changed.
            If soItemErrors.Count > 0 AndAlso Not blnIgnoreMissingProducts Then
                Throw New SMSImportProductsNotFoundException(soOrder, soItemErrors)
            End If

            If Not pricing.SmsCompanyExists(soOrder.CustomerID) Then
                Throw New SMSImportCustomerNotFoundException(soOrder)
            End If

            ' The import employee is written back onto soOrder, so the caller sees the substituted
            ' value.
            If soOrder.EmployeeID <= 0 Then soOrder.EmployeeID = pricing.ImportEmployeeID

            dbOrder = DbSmsOrder.LoadByID(soOrder.OrderID, scSmsConnection, stSmsTransaction)
            If dbOrder Is Nothing Then
                Throw New SMSImportException("Order not found in database.", soOrder)
            End If
            ' When blnIgnoreInactiveOrders is False, inactive orders are updated like any other
            ' order.
            If blnIgnoreInactiveOrders AndAlso dbOrder.OrderInactive = True Then
                Throw New SMSImportException("Order cannot be updated! It has been set to inactive.", soOrder)
            Else
                dbOrderDetailList = DbSmsOrderDetail.LoadByOrderID(soOrder.OrderID, scSmsConnection, stSmsTransaction)
                dbOrderDelivery = DbSmsOrderDelivery.LoadByOrderID(soOrder.OrderID, scSmsConnection, stSmsTransaction)

                'Create lookup from product id to order item
                For Each dbDetail In dbOrderDetailList
                    ' Details are keyed by ProductID, so matching against the incoming order is
                    ' per product, not per line. If two saved rows share a product, the later row
                    ' replaces the earlier one here.
                    dbOrderDetailLookup.Item(dbDetail.ProductID) = dbDetail
                Next

                'Update the simple order info
                Database.UpdateOrder(soOrder, dbOrder)

                'If OS contains delivery information - but this is the first time delivery info is available - then create it
                'Otherwise if delivery info is passed in an order, it should always be saved (overwrite any existing delivery details in the OS)
                If soOrder.DeliveryDetails IsNot Nothing AndAlso dbOrderDelivery Is Nothing Then
                    dbOrderDelivery = Database.CreateOrderDelivery(soOrder.DeliveryDetails)
                ElseIf soOrder.DeliveryDetails IsNot Nothing AndAlso dbOrderDelivery IsNot Nothing Then
                    Database.UpdateOrderDelivery(dbOrderDelivery, soOrder.DeliveryDetails)
                End If

                'Determine all new items
                For Each soItem In soOrder.OrderItems
                    ' Only the first incoming line for each product is kept for matching. Later
                    ' lines for the same product do not stop a saved detail from being deleted.
                    If Not lookupNewItems.ContainsKey(soItem.ProductID) Then lookupNewItems.Add(soItem.ProductID, soItem)
                Next

                'Saved items that are no longer in soOrder.OrderItems are added to the list to delete
                For Each dbDetail In dbOrderDetailList
                    If Not lookupNewItems.ContainsKey(dbDetail.ProductID) Then
                        dbOrderDetailsToDelete.Add(dbDetail)
                    End If
                Next

                'Remove all items to be deleted from saved items
                For Each dbDetail In dbOrderDetailsToDelete
                    ' Removed from the list so SaveOrder does not write back rows that are about
                    ' to be deleted.
                    dbOrderDetailList.Remove(dbDetail)
                Next

                'Note: Item price remains the same if it already exists on the Order Details.

                'Add price to only NEW items
                For Each soItem In soOrder.OrderItems
                    'If the item already exists as an order item, then only update the BuyerItemDescription and buyeritemCode values
                    If Not Database.UpdateOrderItem(soItem, dbOrderDetailList) AndAlso Not lstOrderItems.Contains(soItem) Then
                        Dim smsProduct As DbSmsProduct = pricing.GetSmsProduct(soItem.ProductID)

                        'Set the price on invoices.
                        If Math.Abs(soItem.PriceExTax) < 0.005 Then
                            'Set pricing for the item
                            soItem.PriceExTax = pricing.PriceItem(soOrder.CustomerID, soItem.ProductID, Date.Now)
                        End If

                        'Get the UOM for this item (this is for spotless, which returns the MINCOM UOM)
                        If dicUomTransform IsNot Nothing AndAlso dicUomTransform.ContainsKey(soItem.ItemType) Then
                            strItemType = dicUomTransform.Item(soItem.ItemType)
                        Else
                            strItemType = soItem.ItemType
                        End If

                        'Create detail item from order item
                        dbOrderDetail = Database.CreateOrderItem(soItem, strItemType, smsProduct.ProductWeightBased, smsProduct.ProductCost.GetValueOrDefault)

                        dbOrderDetailList.Add(dbOrderDetail)
                        'Create a quick lookup for the generated order details
                        dbOrderDetailLookup.Add(dbOrderDetail.ProductID, dbOrderDetail)
                    End If
                Next

                'Ensure no order weight items that no longer exist on the order are in the order details list (as we ignore them)
                'This applies to any account where ImportIgnoreMissingProducts = True
                For Each dbDetail In dbOrderDetailList
                    If dbOrderDetailLookup.ContainsKey(dbDetail.ProductID) = False Then
                        dbOrderDetailsToDelete.Add(dbOrderDetailLookup.Item(dbDetail.ProductID))
                    End If
                Next
                'Now remove this item from this order - as it is not on the order in any form
                For Each dbDetail In dbOrderDetailsToDelete
                    dbOrderDetailList.Remove(dbDetail)
                Next

                'Finally delete all order detail items that are no longer required
                DbSmsOrderDetail.Delete(dbOrderDetailsToDelete, scSmsConnection, stSmsTransaction)

                'Final change - persist all changes back to DB
                Database.SaveOrder(dbOrder, dbOrderDetailList, dbOrderDelivery, pricing.InvoiceNoPrefix, scSmsConnection, stSmsTransaction)
            End If

            ' The returned lines were skipped and are not on the saved order.
            Return New ImportResult(soOrder.OrderID, lstOrderItems)

        Catch exNotFound As SMSImportCustomerNotFoundException
            Throw
        Catch exNotFound As SMSImportProductsNotFoundException
            Throw
        Catch exPayloadImport As SMSImportPayloadAlreadyProcessedException
            Throw
        Catch exImport As SMSImportException
            Throw
        Catch ex As Exception
            Throw New SMSImportException(ex.Message, soOrder)
        End Try

    End Function

    ''' <summary>
    ''' Sets an existing SMS order to inactive
    ''' </summary>
    Private Shared Sub CancelOrderInternal(scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction, soOrder As Data.SMSOrder)

        ' The same rule as UpdateInternal: a negative OrderID means there is no saved order to
        ' cancel.
        If soOrder.OrderID < 0 Then
            Throw New SMSImportException("Cannot update order: OrderID is not set in order.", soOrder)
        End If

        Try
            Dim dbOrder As DbSmsOrder = DbSmsOrder.LoadByID(soOrder.OrderID, scSmsConnection, stSmsTransaction)
            If dbOrder Is Nothing Then
                Throw New SMSImportException("Order not found in database.", soOrder)
            ElseIf dbOrder.OrderInactive = True Then
                Throw New SMSImportException("Order cannot be updated! It is already set to inactive.", soOrder)
            Else
                ' One timestamp is used for the exported, updated and note dates so that all three
                ' agree.
                Dim dtCancelled As DateTime = Date.Now

                dbOrder.OrderInactive = True
                dbOrder.OrderExported = True 'This will stop it being imported into the payroll system
                dbOrder.OrderExportedDate = dtCancelled 'And save a record of when order was cancelled
                dbOrder.OrderUpdatedDate = dtCancelled
                ' The "/" in the format string is the culture's date separator, so the note text
                ' depends on the current culture.
                dbOrder.OrderNote = String.Format("Order Cancelled on {0} - {1}", dtCancelled.ToString("dd/MM/yyyy"), dbOrder.OrderNote)

                dbOrder.Save(scSmsConnection, stSmsTransaction)
            End If

        Catch exImport As SMSImportException
            Throw
        Catch ex As Exception
            Throw New SMSImportException(ex.Message, soOrder, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Creates a new order from soOrder. With blnIgnoreMissingProducts set, unresolved lines are
    ''' left out instead of failing the import.
    ''' </summary>
    Private Shared Function ImportInternal(scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction, _
                                           scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction, _
                                           soOrder As Data.SMSOrder, blnIgnoreInactiveProducts As Boolean, blnIgnoreMissingProducts As Boolean, _
                                           Optional ByVal dicUomTransform As Dictionary(Of String, String) = Nothing) As ImportResult

        Try
            Dim pricing As SMSPricing = SMSPricing.Create(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction)
            pricing.IgnoreInactiveProducts = blnIgnoreInactiveProducts
            Dim intOrderEmployeeID As Integer

            ' Unlike UpdateInternal, this leaves soOrder.EmployeeID unchanged and uses a local
            ' value.
            If soOrder.EmployeeID > 0 Then
                intOrderEmployeeID = soOrder.EmployeeID
            Else
                intOrderEmployeeID = pricing.ImportEmployeeID
            End If

            ' Here the customer is checked before products are resolved. UpdateInternal does it
            ' the other way round, so when both fail the two functions raise different exceptions.
            If Not pricing.SmsCompanyExists(soOrder.CustomerID) Then
                Throw New SMSImportCustomerNotFoundException(soOrder)
            End If
            Dim strItemType As String
            Dim lstFailedItems As List(Of Data.SMSOrderFailedItem) = pricing.ResolveProducts(soOrder)
            Dim smsProduct As DbSmsProduct
            Dim dbOrder As DbSmsOrder
            Dim dbOrderDetailList As List(Of DbSmsOrderDetail)
            Dim dbOrderDelivery As DbSmsOrderDelivery = Nothing
            Dim lstOrderItems As List(Of SMSOrders.Data.SMSOrderItem)

            If lstFailedItems.Count > 0 AndAlso Not blnIgnoreMissingProducts Then
                Throw New SMSImportProductsNotFoundException(soOrder, lstFailedItems)
            End If

            dbOrder = Database.CreateOrder(soOrder, intOrderEmployeeID, pricing.ImportLocationID)
            dbOrderDetailList = New List(Of DbSmsOrderDetail)
            lstOrderItems = lstFailedItems.ConvertAll(Of Data.SMSOrderItem)(Function(fii) fii.OrderLine)

            If soOrder.DeliveryDetails IsNot Nothing Then
                dbOrderDelivery = Database.CreateOrderDelivery(soOrder.DeliveryDetails)
            End If

            For Each soItem In soOrder.OrderItems

                ' Lines whose product failed to resolve are skipped, and Contains compares them
                ' using SMSOrderItem's Equals.
                If Not lstOrderItems.Contains(soItem) Then
                    'Get SmsProduct for catalogue id
                    smsProduct = pricing.GetSmsProduct(soItem.ProductID)

                    'Set the price on invoices.
                    If Math.Abs(soItem.PriceExTax) < 0.005 Then
                        'Set pricing for the item
                        soItem.PriceExTax = pricing.PriceItem(soOrder.CustomerID, soItem.ProductID, Date.Now)
                    End If

                    'Get the UOM for this item (this is for spotless, which returns the MINCOM UOM)
                    If dicUomTransform IsNot Nothing AndAlso dicUomTransform.ContainsKey(soItem.ItemType) Then
                        strItemType = dicUomTransform.Item(soItem.ItemType)
                    Else
                        strItemType = soItem.ItemType
                    End If

                    'Create detail item from order item
                    dbOrderDetailList.Add(Database.CreateOrderItem(soItem, strItemType, smsProduct.ProductWeightBased, smsProduct.ProductCost.GetValueOrDefault))

                End If

            Next

            ' The order ID is copied back only after SaveOrder. ImportSpotless uses the returned
            ' ID to key its processed-order rows.
            Database.SaveOrder(dbOrder, dbOrderDetailList, dbOrderDelivery, pricing.InvoiceNoPrefix, scSmsConnection, stSmsTransaction)

            'Set OrderID
            soOrder.OrderID = dbOrder.OrderID

            ' FailedItems holds the incoming lines that were not saved because their product did
            ' not resolve.
            Return New ImportResult(soOrder.OrderID, lstOrderItems)

        Catch exNotFound As SMSImportCustomerNotFoundException
            Throw
        Catch exNotFound As SMSImportProductsNotFoundException
            Throw
        Catch exPayloadImport As SMSImportPayloadAlreadyProcessedException
            Throw
        Catch exImport As SMSImportException
            Throw
        Catch ex As Exception
            Throw New SMSImportException(ex.Message, soOrder, ex)
        End Try

    End Function


#End Region

#Region "Async methods partial"

    ''' <summary>
    ''' Import an order using the order passed in, ignoring missing products
    ''' </summary>
    ''' <param name="scSmsConnection">OrderStream database connection</param>
    ''' <param name="scPcsConnection">PCS database connection</param>
    ''' <param name="soOrder">Order to be imported</param>
    ''' <returns>Returns the result of the import, including the ID of the newly imported order</returns>
    Public Shared Async Function ImportIgnoreMissingAsync(scSmsConnection As SqlClient.SqlConnection, scPcsConnection As SqlClient.SqlConnection, _
                                                 soOrder As SMSOrders.Data.SMSOrder, blnIgnoreInactiveProducts As Boolean) As Task(Of ImportResult)

        ' Both transactions are begun here and passed down. Nothing is committed unless the whole
        ' import returns without an exception.
        Using stSmsTransaction = scSmsConnection.BeginTransaction

            Using stPcsTransaction = scPcsConnection.BeginTransaction

                Try
                    ' True means missing products are skipped and reported in FailedItems. Nothing
                    ' means no unit-of-measure mapping is applied.
                    Dim ir = Await ImportInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, True, Nothing)
                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()
                    Return ir
                Catch
                    ' On any failure each transaction still open is rolled back and the exception is
                    ' rethrown unchanged.
                    RollbackOpen(stPcsTransaction, stSmsTransaction)
                    Throw

                End Try
            End Using
        End Using

    End Function

#End Region

End Class

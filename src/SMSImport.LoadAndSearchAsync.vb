Imports System.Security.AccessControl
Imports Valtatia.SMSOrders.Data

Partial Public Class SMSImport

#Region " Asynchronous Methods "

    Public Shared Async Function ImportAsync(scSmsConnection As SqlClient.SqlConnection, scPcsConnection As SqlClient.SqlConnection, soOrder As Data.SMSOrder) As Task(Of Integer)

        ' BeginTransaction needs an open connection, so both connections must be opened by the
        ' caller before this is called.
        Using stSmsTransaction As SqlClient.SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlClient.SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    ' Only the OrderID is kept from the import result, and the rest of the result
                    ' is dropped.
                    Dim irResult As ImportResult = Await ImportInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, False, Nothing)
                    Dim intResult As Integer = irResult.OrderID

                    ' PCS commits before SMS. If the SMS commit throws, the PCS work is already
                    ' committed, so the catch can only roll back what is still open.
                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()

                    Return intResult

                Catch
                    ' On any failure, each transaction still open is rolled back and the original exception
                    ' is rethrown unchanged.
                    RollbackOpen(stPcsTransaction, stSmsTransaction)
                    Throw
                End Try
            End Using
        End Using

    End Function

    Public Shared Async Function LoadOrderAsync(intOrderID As Integer, scSmsConnection As SqlClient.SqlConnection, Optional stSmsTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Data.SMSOrder)

        ' If the setting row is missing or its value is not an integer, the digit count stays
        ' Nothing. For example, "4" gives 4 and "abc" gives Nothing.
        Dim conf As DbSmsConfig = Await DbSmsConfig.LoadByIDAsync("DefaultAccountingAccuracyDigits", scSmsConnection, stSmsTransaction)
        Dim deaAccountingDigits As Integer?
        If conf IsNot Nothing Then
            Dim i As Integer
            If Integer.TryParse(conf.fldConfigValue, i) Then
                deaAccountingDigits = i
            End If
        End If

        Dim olProductLookup As Lookup(Of Integer, DbSmsProduct) = Await DbSmsProduct.GetLookupAsync(scSmsConnection, stSmsTransaction)

        Dim lstOrderSpoi As List(Of DbSmsSpotlessProcessedOrderItem) = Await DbSmsSpotlessProcessedOrderItem.LoadByOrderIDAsync(intOrderID, scSmsConnection, stSmsTransaction)
        ' Processed items are grouped by ProductID, so several items for one product share a key.
        ' A product with no items gets an empty sequence rather than an error.
        Dim olSpoiLookup As Lookup(Of Integer, DbSmsSpotlessProcessedOrderItem) = lstOrderSpoi.ToLookup(Function(spoi As DbSmsSpotlessProcessedOrderItem) spoi.ProductID)

        Dim doOrder As DbSmsOrder = Await DbSmsOrder.LoadByIDAsync(intOrderID, scSmsConnection, stSmsTransaction)
        ' Nothing is returned when no order row has this ID.
        If Nothing Is doOrder Then
            Return Nothing
        End If

        Dim dodOrderDelivery As DbSmsOrderDelivery = Await DbSmsOrderDelivery.LoadByOrderIDAsync(doOrder.OrderID, scSmsConnection, stSmsTransaction)
        Dim lstOrderDetails As List(Of DbSmsOrderDetail) = Await DbSmsOrderDetail.LoadByOrderIDAsync(doOrder.OrderID, scSmsConnection, stSmsTransaction)

        ' ToSmsOrder joins the order with its delivery, details, processed items and product data
        ' into one Data.SMSOrder.
        Dim soOrder As Data.SMSOrder = doOrder.ToSmsOrder(dodOrderDelivery, lstOrderDetails, olSpoiLookup, deaAccountingDigits, olProductLookup)

        Return soOrder

    End Function
    Public Shared Async Function SearchOrdersAsync(scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction,
                                                   Optional dOrderedDate As DateTime? = Nothing,
                                                   Optional dCheckoutDate As DateTime? = Nothing,
                                                   Optional intCustomerID As Integer? = Nothing,
                                                   Optional strOrderNotes As String = Nothing,
                                                   Optional strOrderSource As String = Nothing,
                                                   Optional strOrderCreationSource As String = Nothing) As Task(Of List(Of Data.SMSOrder))

        Dim lstOrders As New List(Of Data.SMSOrder)

        ' The digits setting is parsed as in LoadOrderAsync, but only once for the whole search.
        Dim conf As DbSmsConfig = Await DbSmsConfig.LoadByIDAsync("DefaultAccountingAccuracyDigits", scSmsConnection, stSmsTransaction)
        Dim deaAccountingDigits As Integer?
        If conf IsNot Nothing Then
            Dim i As Integer
            If Integer.TryParse(conf.fldConfigValue, i) Then
                deaAccountingDigits = i
            End If
        End If

        ' One product lookup is shared by every order in the results.
        Dim olProductLookup As Lookup(Of Integer, DbSmsProduct) = Await DbSmsProduct.GetLookupAsync(scSmsConnection, stSmsTransaction)

        Dim lstDbSmsOrders As List(Of DbSmsOrder) = Await DbSmsOrder.SearchAsync(dOrderedDate, dCheckoutDate, intCustomerID, strOrderNotes, strOrderSource, strOrderCreationSource, scSmsConnection, stSmsTransaction)
        ' If the search returns Nothing, an empty list is returned.
        If Not lstDbSmsOrders Is Nothing Then
            For Each dbsoOrder As DbSmsOrder In lstDbSmsOrders
                ' Each order costs three awaited queries, run one at a time on the same
                ' connection. With 10 matches that is 30 queries, plus the config, product and
                ' search queries.
                Dim dodOrderDelivery As DbSmsOrderDelivery = Await DbSmsOrderDelivery.LoadByOrderIDAsync(dbsoOrder.OrderID, scSmsConnection, stSmsTransaction)
                Dim lstOrderDetails As List(Of DbSmsOrderDetail) = Await DbSmsOrderDetail.LoadByOrderIDAsync(dbsoOrder.OrderID, scSmsConnection, stSmsTransaction)

                Dim lstOrderSpoi As List(Of DbSmsSpotlessProcessedOrderItem) = Await DbSmsSpotlessProcessedOrderItem.LoadByOrderIDAsync(dbsoOrder.OrderID, scSmsConnection, stSmsTransaction)
                Dim olSpoiLookup As Lookup(Of Integer, DbSmsSpotlessProcessedOrderItem) = lstOrderSpoi.ToLookup(Function(spoi As DbSmsSpotlessProcessedOrderItem) spoi.ProductID)

                lstOrders.Add(dbsoOrder.ToSmsOrder(dodOrderDelivery, lstOrderDetails, olSpoiLookup, deaAccountingDigits, olProductLookup))
            Next
        End If

        ' The list keeps the order of rows returned by SearchAsync.
        Return lstOrders

    End Function


#End Region

End Class

''' <summary>The order jobs, run as a caller runs them against the SQL Server stand-in.</summary>
Public Class OrderTests
    Inherits SeededTest

    ''' <summary>
    ''' Import returns the new order ID. The test expects the invoice number to be "INV" followed by
    ''' that ID, and the lines to load back in the order they were sent, with the quantities and
    ''' prices they were sent with.
    ''' </summary>
    <Fact>
    Public Sub Import_ThenLoadOrder_GivesBackTheOrderWithItsLinesAndDelivery()
        Dim intOrderID As Integer = SMSImport.Import(m_scSms, m_scPcs, NewOrder())

        Dim soLoaded As SMSOrder = SMSImport.LoadOrder(intOrderID, m_scSms)

        Assert.Equal(10, soLoaded.CustomerID)
        Assert.Equal("PO-1", soLoaded.OrderNumber)
        Assert.Equal("INV" & intOrderID, soLoaded.InvoiceNumber)
        Assert.Equal({101, 102}, soLoaded.OrderItems.Select(Function(soi) soi.ProductID).ToArray())
        Assert.Equal({4D, 1.5D}, soLoaded.OrderItems.Select(Function(soi) soi.Qty).ToArray())
        Assert.Equal({2.4D, 3.25D}, soLoaded.OrderItems.Select(Function(soi) soi.PriceExTax).ToArray())
        Assert.Equal("Smith", soLoaded.DeliveryDetails.LastName)
        Assert.Equal("Hobart", soLoaded.DeliveryDetails.City)

        ' Clearing both delivery dates to NULL checks that LoadOrder reads a NULL paid date as
        ' Paid = False.
        Databases.Execute(m_scSms, "UPDATE [OrdersDelivery] SET [OrderDeliveryCompleted] = NULL, [OrderDeliveryPaid] = NULL")
        Assert.False(SMSImport.LoadOrder(intOrderID, m_scSms).DeliveryDetails.Paid)
    End Sub

    <Fact>
    Public Sub LoadOrder_OfAnUnknownOrderID_GivesNothing()
        ' 999 is an ID with no order row, and LoadOrder is expected to return Nothing for it
        ' instead of throwing.
        Assert.Null(SMSImport.LoadOrder(999, m_scSms))
    End Sub

    ''' <summary>
    ''' With no connection given, the count is taken on the SMS database. ExecuteScalar returns the
    ''' COUNT(*) result as an object, which CInt converts.
    ''' </summary>
    Private Function Count(strTable As String, Optional scConnection As SqlConnection = Nothing) As Integer
        Return CInt(Databases.Execute(If(scConnection, m_scSms), $"SELECT COUNT(*) FROM [{strTable}]"))
    End Function

    <Fact>
    Public Async Function ImportAsync_WithTheCallersTransactions_KeepsTheOrderOnlyWhenTheCallerCommits() As Task
        ' The first import is rolled back on both connections. A count of 0 afterwards shows that
        ' ImportAsync writes inside the caller's transactions and leaves committing to the caller.
        Using stSms As SqlTransaction = m_scSms.BeginTransaction(), stPcs As SqlTransaction = m_scPcs.BeginTransaction()
            Await SMSImport.ImportAsync(m_scSms, stSms, m_scPcs, stPcs, NewOrder())
            stPcs.Rollback()
            stSms.Rollback()
        End Using
        Assert.Equal(0, Count("Orders"))

        Dim intOrderID As Integer
        Using stSms As SqlTransaction = m_scSms.BeginTransaction(), stPcs As SqlTransaction = m_scPcs.BeginTransaction()
            intOrderID = Await SMSImport.ImportAsync(m_scSms, stSms, m_scPcs, stPcs, NewOrder())
            stPcs.Commit()
            stSms.Commit()
        End Using
        ' After the second import is committed, the order loads outside any transaction with both
        ' of its lines.
        Assert.Equal(2, (Await SMSImport.LoadOrderAsync(intOrderID, m_scSms)).OrderItems.Count)
    End Function

    <Fact>
    Public Sub Import_WithoutEmployeeOrLocation_TakesTheImportDefaultsFromConfig()
        ' The Config rows hold the values as text ("3" and "4"). The import is expected to fall
        ' back to them because the order carries no employee or location.
        Databases.Seed(m_scSms, "Config", New Dictionary(Of String, Object) From {{"fldConfigKey", "DefaultOrderImportEmployeeID"}, {"fldConfigValue", "3"}})
        Databases.Seed(m_scSms, "Config", New Dictionary(Of String, Object) From {{"fldConfigKey", "DefaultOrderImportLocationID"}, {"fldConfigValue", "4"}})

        Dim soLoaded As SMSOrder = SMSImport.LoadOrder(SMSImport.Import(m_scSms, m_scPcs, NewOrder()), m_scSms)

        Assert.Equal(3, soLoaded.EmployeeID)
        Assert.Equal(4, soLoaded.OrderLocationID)
    End Sub

    <Fact>
    Public Sub Import_OfAnUnknownCustomerOrProduct_RaisesAndLeavesNoRows()
        Dim soUnknownCustomer As SMSOrder = NewOrder()
        soUnknownCustomer.CustomerID = 99
        ' Customer 99 has no Company row, so the import is expected to raise before saving
        ' anything.
        Assert.Throws(Of SMSImportCustomerNotFoundException)(Sub() SMSImport.Import(m_scSms, m_scPcs, soUnknownCustomer))

        Dim soUnknownProduct As SMSOrder = NewOrder()
        soUnknownProduct.OrderItems.Add(New SMSOrderItem With {.ProductCode = "KIWI", .Qty = 1})
        ' The exception carries each line that failed, which lets the test check that KIWI is the
        ' only one.
        Dim exProducts = Assert.Throws(Of SMSImportProductsNotFoundException)(Sub() SMSImport.Import(m_scSms, m_scPcs, soUnknownProduct))
        Assert.Equal({"KIWI"}, exProducts.FailedItems.Select(Function(fi) fi.OrderLine.ProductCode).ToArray())

        ' Neither failed import may leave partial rows in any of the three order tables.
        Assert.Equal(0, Count("Orders"))
        Assert.Equal(0, Count("OrdersDetails"))
        Assert.Equal(0, Count("OrdersDelivery"))
    End Sub

    <Fact>
    Public Sub ImportIgnoreMissing_SkipsUnresolvedLinesAndReturnsThem()
        Dim soOrder As SMSOrder = NewOrder()
        soOrder.OrderItems.Add(New SMSOrderItem With {.ProductCode = "KIWI", .Qty = 1})

        ' The order is saved with only the lines whose products resolved, and the unresolved lines
        ' are returned in FailedItems.
        Dim irResult As SMSImport.ImportResult = SMSImport.ImportIgnoreMissing(m_scSms, m_scPcs, soOrder)

        Assert.Equal({"KIWI"}, irResult.FailedItems.Select(Function(soi) soi.ProductCode).ToArray())
        Assert.Equal({101, 102}, SMSImport.LoadOrder(irResult.OrderID, m_scSms).OrderItems.Select(Function(soi) soi.ProductID).ToArray())
    End Sub

    <Fact>
    Public Sub Import_OfAnInactiveProduct_ResolvesOnlyWhenInactiveProductsAreIgnored()
        ' Product 102 is marked inactive, so the second line of the order refers to an inactive
        ' product.
        Databases.Execute(m_scSms, "UPDATE [Product] SET [ProductInactive] = @Inactive WHERE [ProductID] = @ProductID", "@Inactive", True, "@ProductID", 102)
        Dim soOrder As SMSOrder = NewOrder()
        soOrder.OrderItems(1).PriceExTax = 3D

        ' When the fourth argument is False, the inactive product counts as not found. When it is
        ' True, the same order saves both of its lines.
        Assert.Throws(Of SMSImportProductsNotFoundException)(Sub() SMSImport.Import(m_scSms, m_scPcs, soOrder, False))
        Dim intOrderID As Integer = SMSImport.Import(m_scSms, m_scPcs, soOrder, True)

        Assert.Equal(2, SMSImport.LoadOrder(intOrderID, m_scSms).OrderItems.Count)
    End Sub

    <Fact>
    Public Sub Update_RewritesTheOrderKeepsStoredPricesAndAddsAndRemovesLines()
        Dim intOrderID As Integer = SMSImport.Import(m_scSms, m_scPcs, NewOrder())
        ' Product 103 is seeded with price 7.75. The new line at 640 gives no price, so it is
        ' expected to pick up 7.75 (checked at 654).
        SeedProduct(103, "FIG", "Figs", 7.75D)
        Dim soChanged As SMSOrder = SMSImport.LoadOrder(intOrderID, m_scSms)
        soChanged.OrderNote = "Front door"
        soChanged.DeliveryDetails.City = "Launceston"
        soChanged.OrderItems = New List(Of SMSOrderItem) From {
            New SMSOrderItem With {.ProductID = 101, .Qty = 6, .PriceExTax = 9.99D, .ItemType = "BOX", .ItemNotes = "ripe"},
            New SMSOrderItem With {.ProductID = 103, .Qty = 2, .ItemType = "EA"}}

        SMSImport.Update(m_scSms, m_scPcs, soChanged)

        Dim soLoaded As SMSOrder = SMSImport.LoadOrder(intOrderID, m_scSms)
        ' A count of exactly one order shows that Update rewrote the existing row instead of
        ' inserting a new order.
        Assert.Equal(1, Count("Orders"))
        Assert.Equal("Front door", soLoaded.OrderNote)
        Assert.Equal("Launceston", soLoaded.DeliveryDetails.City)
        Assert.Equal({101, 103}, soLoaded.OrderItems.Select(Function(soi) soi.ProductID).ToArray())
        Dim soiKept As SMSOrderItem = soLoaded.OrderItems(0)
        Assert.Equal({6D, 2.4D}, {soiKept.Qty, soiKept.PriceExTax})
        Assert.Equal({"BOX", "ripe"}, {soiKept.ItemType, soiKept.ItemNotes})
        Assert.Equal(7.75D, soLoaded.OrderItems(1).PriceExTax)
    End Sub

    <Fact>
    Public Async Function UpdateAsync_WithTheCallersTransactions_RewritesTheOrder() As Task
        Dim intOrderID As Integer = SMSImport.Import(m_scSms, m_scPcs, NewOrder())
        Dim soChanged As SMSOrder = SMSImport.LoadOrder(intOrderID, m_scSms)
        ' Removing index 1 drops the product 102 line, so after the update only 101 should remain.
        soChanged.OrderItems.RemoveAt(1)

        Using stSms As SqlTransaction = m_scSms.BeginTransaction(), stPcs As SqlTransaction = m_scPcs.BeginTransaction()
            Await SMSImport.UpdateAsync(m_scSms, stSms, m_scPcs, stPcs, soChanged)
            stPcs.Commit()
            stSms.Commit()
        End Using

        Assert.Equal({101}, SMSImport.LoadOrder(intOrderID, m_scSms).OrderItems.Select(Function(soi) soi.ProductID).ToArray())
    End Function

    <Fact>
    Public Sub Update_WithoutAnOrderIDOrOfACancelledOrder_IsRefused()
        Dim soUnsaved As SMSOrder = NewOrder()
        ' An OrderID of -1 stands for an order never saved, and Update is expected to refuse it
        ' with SMSImportException.
        soUnsaved.OrderID = -1
        Assert.Throws(Of SMSImportException)(Sub() SMSImport.Update(m_scSms, m_scPcs, soUnsaved))

        Dim intOrderID As Integer = SMSImport.Import(m_scSms, m_scPcs, NewOrder())
        Dim soOrder As SMSOrder = SMSImport.LoadOrder(intOrderID, m_scSms)
        SMSImport.CancelOrder(m_scSms, soOrder)
        ' Once the order is cancelled, even UpdateIgnoreInactiveOrders is expected to throw.
        Assert.Throws(Of SMSImportException)(Sub() SMSImport.UpdateIgnoreInactiveOrders(m_scSms, m_scPcs, soOrder))
    End Sub

    <Fact>
    Public Async Function CancelOrder_MarksTheOrderInactiveAndExportedAndNotesIt() As Task
        ' Only the OrderID is set, so CancelOrderAsync has to work from the ID alone.
        Dim soOrder As New SMSOrder With {.OrderID = SMSImport.Import(m_scSms, m_scPcs, NewOrder())}

        Await SMSImport.CancelOrderAsync(m_scSms, soOrder)

        Dim soLoaded As SMSOrder = SMSImport.LoadOrder(soOrder.OrderID, m_scSms)
        Assert.False(soLoaded.Active)
        ' The cancelled note starts with a date stamp and keeps the previous note after " - ". The
        ' date itself is not checked.
        Assert.StartsWith("Order Cancelled on ", soLoaded.OrderNote)
        Assert.EndsWith(" - Leave at back door", soLoaded.OrderNote)
        Assert.True(CBool(Databases.Execute(m_scSms, "SELECT [OrderExported] FROM [Orders] WHERE [OrderID] = @OrderID", "@OrderID", soOrder.OrderID)))
        ' Only the date part of the exported and updated timestamps is compared with today.
        Assert.Equal(Date.Today, CDate(Databases.Execute(m_scSms, "SELECT [OrderExportedDate] FROM [Orders] WHERE [OrderID] = @OrderID", "@OrderID", soOrder.OrderID)).Date)
        Assert.Equal(Date.Today, CDate(Databases.Execute(m_scSms, "SELECT [OrderUpdatedDate] FROM [Orders] WHERE [OrderID] = @OrderID", "@OrderID", soOrder.OrderID)).Date)
    End Function

    <Fact>
    Public Sub CancelOrder_AgainOrOfAnUnknownOrder_RaisesSMSImportException()
        Dim soOrder As New SMSOrder With {.OrderID = SMSImport.Import(m_scSms, m_scPcs, NewOrder())}
        SMSImport.CancelOrder(m_scSms, soOrder)

        ' Cancelling an order that is already cancelled throws, and so does cancelling an ID that
        ' has no row.
        Assert.Throws(Of SMSImportException)(Sub() SMSImport.CancelOrder(m_scSms, soOrder))
        Assert.Throws(Of SMSImportException)(Sub() SMSImport.CancelOrder(m_scSms, New SMSOrder With {.OrderID = 999}))
    End Sub

    <Fact>
    Public Async Function LoadOrderAsync_GivesLineTotalsToTheAccuracyDigitsAndNoDeliveryWhenNoneWasSent() As Task
        Databases.Execute(m_scSms, "UPDATE [Product] SET [ProductWeightBased] = @WeightBased, [ProductTax] = @Tax WHERE [ProductID] = @ProductID", "@WeightBased", True, "@Tax", True, "@ProductID", 102)
        Dim soOrder As SMSOrder = NewOrder()
        soOrder.DeliveryDetails = Nothing
        ' A picked weight of 1.23456 is expected to be supplied as 1.23. Then 1.23 × 3.25 =
        ' 3.9975, which rounds to the 4 ex-tax asserted below. The inc-tax total of 4.4 is 4 plus
        ' ten percent.
        soOrder.OrderItems(1).PickedWeight = 1.23456D

        Dim soLoaded As SMSOrder = Await SMSImport.LoadOrderAsync(SMSImport.Import(m_scSms, m_scPcs, soOrder), m_scSms)

        Assert.Null(soLoaded.DeliveryDetails)
        Dim soiWeighed As SMSOrderItem = soLoaded.OrderItems(1)
        Assert.Equal("PEA", soiWeighed.ProductCode)
        Assert.Equal("Pears", soiWeighed.ProductDescription)
        Assert.Equal(1.23D, soiWeighed.SuppliedQuantity.Value)
        Assert.Equal(4D, soiWeighed.LineTotalExTax.Value)
        Assert.Equal(4.4D, soiWeighed.LineTotalIncTax.Value)
    End Function

    <Fact>
    Public Async Function SearchOrders_FiltersEachWayAndTakesLikeCharactersLiterally() As Task
        Dim intFirst As Integer = SMSImport.Import(m_scSms, m_scPcs, NewOrder())
        Dim soSecond As SMSOrder = NewOrder()
        soSecond.OrderDate = New Date(2026, 12, 3, 23, 59, 0)
        soSecond.DespatchDate = New Date(2026, 12, 5)
        soSecond.OrderNote = "Discount 50% [staff]"
        soSecond.OrderSource = "Phone"
        soSecond.OrderCreationSource = "Office"
        Dim intSecond As Integer = SMSImport.Import(m_scSms, m_scPcs, soSecond)
        Databases.Seed(m_scSms, "Company", New Dictionary(Of String, Object) From {{"CompanyID", 11}, {"CompanyName", "Other"}})
        Dim soThird As SMSOrder = NewOrder()
        soThird.CustomerID = 11
        Dim intThird As Integer = SMSImport.Import(m_scSms, m_scPcs, soThird)

        Dim afnIDs = Function(lstOrders As List(Of SMSOrder)) lstOrders.Select(Function(so) so.OrderID).OrderBy(Function(i) i).ToArray()
        ' The second order was placed at 23:59 on 3 December, and searching by that date finds it,
        ' so only the day is compared.
        Assert.Equal({intSecond}, afnIDs(SMSImport.SearchOrders(m_scSms, Nothing, dOrderedDate:=New Date(2026, 12, 3))))
        ' The checkout-date filter matches the second order's despatch date of 5 December.
        Assert.Equal({intSecond}, afnIDs(SMSImport.SearchOrders(m_scSms, Nothing, dCheckoutDate:=New Date(2026, 12, 5))))
        Assert.Equal({intThird}, afnIDs(SMSImport.SearchOrders(m_scSms, Nothing, intCustomerID:=11)))
        ' The note search ignores case and treats % and brackets literally. "0%][" is not a
        ' literal substring of the note, so the search at 746 finds nothing.
        Assert.Equal({intSecond}, afnIDs(SMSImport.SearchOrders(m_scSms, Nothing, strOrderNotes:="50% [STAFF]")))
        Assert.Empty(SMSImport.SearchOrders(m_scSms, Nothing, strOrderNotes:="0%]["))
        Assert.Equal({intSecond}, afnIDs(SMSImport.SearchOrders(m_scSms, Nothing, strOrderSource:="phon")))
        ' If _ were a LIKE wildcard, "_hone" would match "Phone". The empty result shows it is
        ' taken literally, while "phon" above matches as a plain substring.
        Assert.Empty(SMSImport.SearchOrders(m_scSms, Nothing, strOrderSource:="_hone"))
        ' The first and third orders keep the creation source from NewOrder, and the second was
        ' changed to "Office", so only the other two match "Shop".
        Assert.Equal({intFirst, intThird}, afnIDs(Await SMSImport.SearchOrdersAsync(m_scSms, Nothing, strOrderCreationSource:="Shop")))
        ' The filters passed by position are combined. The second order fails the dates and the
        ' third fails the customer, so only the first order matches them all.
        Assert.Equal({intFirst}, afnIDs(SMSImport.SearchOrders(m_scSms, Nothing, New Date(2026, 12, 1), New Date(2026, 12, 2), 10, "back", "Web", "Shop")))
    End Function

    <Fact>
    Public Async Function ResolveProducts_GivesTheUnresolvedLinesWithTheirReasonsAndSavesNothing() As Task
        Dim soOrder As SMSOrder = NewOrder()
        soOrder.OrderItems.Add(New SMSOrderItem With {.ProductCode = "KIWI", .Qty = 1})
        soOrder.OrderItems.Add(New SMSOrderItem With {.ProductID = 555, .Qty = 1})

        ' Both transactions are Nothing, and the flag is False as in Import. The sync and async
        ' calls run against the same order, and neither saves anything (checked at 764).
        Dim lstFailed As List(Of SMSOrderFailedItem) = SMSImport.ResolveProducts(m_scSms, Nothing, m_scPcs, Nothing, soOrder, False)
        Dim lstFailedAsync As List(Of SMSOrderFailedItem) = Await SMSImport.ResolveProductsAsync(m_scSms, Nothing, m_scPcs, Nothing, soOrder, False)

        ' The reasons follow the order of the lines: the unknown code first, then the unknown ID,
        ' each with its own wording.
        Assert.Equal({"ProductCode ""KIWI"" was not found in SMS", "Product ID 555 was not found in SMS"}, lstFailed.Select(Function(fi) fi.FailureReason).ToArray())
        Assert.Equal(2, lstFailedAsync.Count)
        Assert.Equal(0, Count("Orders"))
    End Function

End Class

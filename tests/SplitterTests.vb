''' <summary>Splitting an order by the customer's company order group.</summary>
Public Class SplitterTests
    Inherits SeededTest

    ''' <summary>
    ''' New GUIDs for each test instance keep the group and the category unique to that test.
    ''' </summary>
    Private ReadOnly m_gGroup As Guid = Guid.NewGuid()
    Private ReadOnly m_gCategory As Guid = Guid.NewGuid()

    ''' <summary>
    ''' Company 20 is the split target, product 102 is the only product in the category, and the
    ''' active order group has customer 10 as its source.
    ''' </summary>
    Public Sub New()
        Databases.Seed(m_scSms, "Company", New Dictionary(Of String, Object) From {{"CompanyID", 20}, {"CompanyName", "Fruit Wholesale"}})
        Databases.Execute(m_scSms, "UPDATE [Product] SET [ProductCategoryID] = @Category WHERE [ProductID] = @ProductID", "@Category", m_gCategory, "@ProductID", 102)
        Databases.Seed(m_scSms, "CompanyOrderGroups", New Dictionary(Of String, Object) From {{"CompanyOrderGroupID", m_gGroup}, {"SourceCompanyID", 10}, {"CompanyOrderGroupActive", True}})
    End Sub

    ''' <summary>
    ''' The filter sends products of the category to company 20 at priority 1. The other criteria
    ''' are left null, and the first test's result shows that only the category narrows the match.
    ''' </summary>
    Private Sub SeedCategoryFilter(blnActive As Boolean)
        Dim dicFilter As New Dictionary(Of String, Object) From {
            {"CompanyOrderGroupFilterID", Guid.NewGuid()}, {"CompanyOrderGroupID", m_gGroup}, {"CompanyOrderGroupPriority", 1}, {"CompanyID", 20},
            {"ProductCategoryID", m_gCategory}, {"CompanyOrderGroupFilterActive", blnActive}}
        For Each strWildcard As String In {"ProductGroupID", "SpecieCode", "CypherType", "ProductTypeID", "ProductPackagingID", "ProductLocationID", "ProductAreaID"}
            dicFilter(strWildcard) = Nothing
        Next
        Databases.Seed(m_scSms, "CompanyOrderGroupFilters", dicFilter)
    End Sub

    <Fact>
    Public Sub Process_GivesOneOrderPerCompanyByTheGroupsFilters()
        SeedCategoryFilter(True)

        ' Product 101 has no category, so it stays with customer 10, while 102 moves to company
        ' 20.
        Dim srResult As SMSCompanyOrderSplitterResult = CompanyOrderSplitter.Create(m_scPcs, m_scSms).Process(NewOrder())

        Assert.Empty(srResult.FailedItems)
        Dim dicItems = srResult.Orders.ToDictionary(Function(so) so.CustomerID, Function(so) so.OrderItems.Select(Function(soi) soi.ProductID).ToArray())
        Assert.Equal({101}, dicItems(10))
        Assert.Equal({102}, dicItems(20))
    End Sub

    <Fact>
    Public Async Function Process_WithoutAGroupOrActiveFilters_GivesNoSplitOrders() As Task
        ' With the only filter inactive, customer 10's order does not split, and customer 20 has
        ' no group at all. Both cases give Orders as Nothing rather than an empty list.
        SeedCategoryFilter(False)
        Dim soOtherCustomer As SMSOrder = NewOrder()
        soOtherCustomer.CustomerID = 20

        Dim cosSplitter As CompanyOrderSplitter = Await CompanyOrderSplitter.CreateAsync(m_scPcs, m_scSms)

        Assert.Null(cosSplitter.Process(NewOrder()).Orders)
        Assert.Null(cosSplitter.Process(soOtherCustomer).Orders)
    End Function

    <Fact>
    Public Async Function Process_WithUnresolvedLines_StopsUnlessFailedItemsAreIgnored() As Task
        SeedCategoryFilter(True)
        Dim soOrder As SMSOrder = NewOrder()
        soOrder.OrderItems.Add(New SMSOrderItem With {.ProductCode = "KIWI", .Qty = 1})
        Dim cosSplitter As CompanyOrderSplitter
        ' The splitter is built inside transactions that end uncommitted. Process is only called
        ' after both are disposed.
        Using stPcs As SqlTransaction = m_scPcs.BeginTransaction(), stSms As SqlTransaction = m_scSms.BeginTransaction()
            cosSplitter = Await CompanyOrderSplitter.CreateAsync(m_scPcs, stPcs, m_scSms, stSms)
        End Using

        ' The same order is processed twice. By default, the unresolved KIWI line stops the split
        ' and is listed as a failed item. With IgnoreFailedItems set, the order splits in two and
        ' the KIWI line is still reported.
        Dim srStopped As SMSCompanyOrderSplitterResult = cosSplitter.Process(soOrder)
        cosSplitter.IgnoreFailedItems = True
        Dim srSplit As SMSCompanyOrderSplitterResult = cosSplitter.Process(soOrder)

        Assert.Null(srStopped.Orders)
        Assert.Equal({"KIWI"}, srStopped.FailedItems.Select(Function(fi) fi.OrderLine.ProductCode).ToArray())
        Assert.Equal(2, srSplit.Orders.Count)
        Assert.Single(srSplit.FailedItems)
    End Function

End Class

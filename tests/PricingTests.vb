''' <summary>Pricing, the product and customer checks and the settings.</summary>
Public Class PricingTests
    Inherits SeededTest

    ''' <summary>
    ''' Seeds one active exception price for customer 10 on product 101. The date-required flag is
    ''' set only when a start date is given, so a call with just a price makes an exception that
    ''' applies on any date.
    ''' </summary>
    Private Sub SeedException(decPrice As Decimal, Optional dStart As Date? = Nothing, Optional dEnd As Date? = Nothing)
        Databases.Seed(m_scSms, "ProductExceptions", New Dictionary(Of String, Object) From {
            {"CompanyID", 10}, {"ProductID", 101}, {"ExceptionPrice", decPrice}, {"ExceptionActive", True},
            {"ExceptionDateRequired", dStart.HasValue}, {"ExceptionStartDate", dStart}, {"ExceptionEndDate", dEnd}})
    End Sub

    <Fact>
    Public Sub PriceItem_GivesTheStandardPriceOrTheCustomersLevelPrice()
        ' Product 101 gets a level-2 price of 2.20 and company 12 is put on pricing level 2.
        ' Customer 10 stays on level 0, so it should get the standard ProductPrice of 2.50 while
        ' company 12 gets 2.20.
        Databases.Execute(m_scSms, "UPDATE [Product] SET [PriceLvl2] = @Price WHERE [ProductID] = @ProductID", "@Price", 2.2D, "@ProductID", 101)
        Databases.Seed(m_scSms, "Company", New Dictionary(Of String, Object) From {{"CompanyID", 12}, {"CompanyPricingLevel", 2}})

        Dim spPricing As SMSPricing = SMSPricing.Create(m_scPcs, m_scSms)

        Assert.Equal(2.5D, spPricing.PriceItem(10, 101, Date.Today))
        Assert.Equal(2.2D, spPricing.PriceItem(12, 101, Date.Today))
    End Sub

    <Fact>
    Public Sub PriceItem_ForTheDBCGroupWithoutARebate_AddsTheProductsCustomAmount()
        ' With DefaultCustomerCustomization set to DBC, company 12 in group 20 with no rebate gets
        ' product 101's ProductCustomText5 amount added on top of its price: 2.50 + 0.5 = 3.00.
        ' The amount is stored as text.
        Databases.Seed(m_scSms, "Config", New Dictionary(Of String, Object) From {{"fldConfigKey", "DefaultCustomerCustomization"}, {"fldConfigValue", "DBC"}})
        Databases.Seed(m_scSms, "Company", New Dictionary(Of String, Object) From {{"CompanyID", 12}, {"GroupID", 20}, {"CompanyRebate", Nothing}})
        Databases.Execute(m_scSms, "UPDATE [Product] SET [ProductCustomText5] = @Amount WHERE [ProductID] = @ProductID", "@Amount", "0.5", "@ProductID", 101)

        Assert.Equal(3D, SMSPricing.Create(m_scPcs, m_scSms).PriceItem(12, 101, Date.Today))
    End Sub

    <Fact>
    Public Async Function PriceItem_TakesAProductExceptionOnlyInsideItsDateWindow() As Task
        ' The asserts pin the window's bounds: the start day is inside and gets 1.90, while the
        ' end day and the day before the start both fall back to 2.50, so the end date is
        ' exclusive.
        SeedException(1.9D, New Date(2026, 12, 1), New Date(2026, 12, 8))

        Dim spPricing As SMSPricing = Await SMSPricing.CreateAsync(m_scPcs, m_scSms)

        Assert.Equal(1.9D, spPricing.PriceItem(10, 101, New Date(2026, 12, 1)))
        Assert.Equal(2.5D, spPricing.PriceItem(10, 101, New Date(2026, 12, 8)))
        Assert.Equal(2.5D, spPricing.PriceItem(10, 101, New Date(2026, 11, 30)))
    End Function

    <Fact>
    Public Async Function PriceItem_TakesARetailSpecialUnlessAnExceptionIsCheaper() As Task
        ' The retail special is keyed by the PCS product code APL, which SeedProduct also gives
        ' SMS product 101 as its PLU code, so the 2.00 special applies to product 101 for customer
        ' 10 on any date.
        Databases.Seed(m_scPcs, "ProductRetailSpecial", New Dictionary(Of String, Object) From {
            {"fldProductCode", "APL"}, {"fldProductRetailSpecialCompanyID", 10}, {"fldProductRetailSpecialActive", True},
            {"fldProductRetailSpecialDateDependent", False}, {"ProductRetailSpecialPrice", 2D}, {"fldProductRetailSpecialCost", Nothing}})

        ' Without an exception, the 2.00 special beats the 2.50 standard price.
        Assert.Equal(2D, New SMSPricing(m_scPcs, m_scSms).PriceItem(10, 101, Date.Today))
        ' The undated 1.75 exception is cheaper than the 2.00 special, so it wins, but only a
        ' pricing object built after this seed is expected to see it.
        SeedException(1.75D)
        ' This is the overload that takes a transaction per connection. Both transactions end
        ' uncommitted when the Using block disposes them.
        Using stPcs As SqlTransaction = m_scPcs.BeginTransaction(), stSms As SqlTransaction = m_scSms.BeginTransaction()
            Dim spPricing As SMSPricing = Await SMSPricing.CreateAsync(m_scPcs, stPcs, m_scSms, stSms)
            Assert.Equal(1.75D, spPricing.PriceItem(10, 101, Date.Today))
        End Using
    End Function

    <Fact>
    Public Sub PriceItem_OfAnUnknownCompanyOrProduct_RaisesArgumentException()
        ' Product 150 exists in SMS, but no PCS product has the code NOPCS, so the code lookup in
        ' PCS is the step that fails.
        Databases.Seed(m_scSms, "Product", New Dictionary(Of String, Object) From {{"ProductID", 150}, {"ProductPLUCode", "NOPCS"}, {"ProductPrice", 1D}})
        Dim spPricing As SMSPricing = SMSPricing.Create(m_scPcs, m_scSms)

        ' The message names whichever lookup failed: company 99, then SMS product 555, then PCS
        ' code NOPCS for product 150.
        Assert.Equal("Company ID 99 not found in SMS", Assert.Throws(Of ArgumentException)(Function() spPricing.PriceItem(99, 101, Date.Today)).Message)
        Assert.Equal("Product ID 555 not found in SMS", Assert.Throws(Of ArgumentException)(Function() spPricing.PriceItem(10, 555, Date.Today)).Message)
        Assert.Equal("Product code 'NOPCS' not found in PCS", Assert.Throws(Of ArgumentException)(Function() spPricing.PriceItem(10, 150, Date.Today)).Message)
    End Sub

    <Fact>
    Public Sub Checks_AnswerFromTheLoadedDataAndSettings()
        Databases.Seed(m_scSms, "Product", New Dictionary(Of String, Object) From {{"ProductID", 150}, {"ProductPLUCode", "NOPCS"}})
        Dim spPricing As SMSPricing = SMSPricing.Create(m_scPcs, Nothing, m_scSms, Nothing)

        Assert.True(spPricing.SmsCompanyExists(10))
        Assert.False(spPricing.SmsCompanyExists(11))
        ' Each call returns the pair {ExistsInSms, ExistsInPcs}, so 150 (SMS only) reads {True,
        ' False}.
        Dim afnExists = Function(intProductID As Integer) {spPricing.PcsSmsProductIDExists(intProductID).ExistsInSms, spPricing.PcsSmsProductIDExists(intProductID).ExistsInPcs}
        Assert.Equal({True, True}, afnExists(101))
        Assert.Equal({True, False}, afnExists(150))
        Assert.Equal({False, False}, afnExists(555))
        Assert.Equal("INV", spPricing.InvoiceNoPrefix)
        ' ResolveProducts still returns one entry for product 150 even though that product has no
        ' PCS match.
        Assert.Single(spPricing.ResolveProducts(New SMSOrder With {.OrderItems = New List(Of SMSOrderItem) From {New SMSOrderItem With {.ProductID = 150}}}))
    End Sub

    <Fact>
    Public Sub Settings_WhenAbsent_TakeTheFirstEmployeeAndLocationAndAnEmptyPrefix()
        ' With the InvoiceNoPrefix row removed, the settings fall back to the only seeded employee
        ' (3) and location (4) and an empty prefix.
        Databases.Execute(m_scSms, "DELETE FROM [Config] WHERE [fldConfigKey] = @Key", "@Key", "InvoiceNoPrefix")

        Dim spPricing As SMSPricing = SMSPricing.Create(m_scPcs, m_scSms)

        Assert.Equal(3, spPricing.ImportEmployeeID)
        Assert.Equal(4, spPricing.ImportLocationID)
        Assert.Equal("", spPricing.InvoiceNoPrefix)
    End Sub

End Class

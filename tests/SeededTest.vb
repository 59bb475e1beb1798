''' <summary>
''' A fresh pair of SMS and PCS databases on the stand-in, seeded with parameterized SQL: customer 10
''' (pricing level 0), employee 3, location 4, the invoice prefix and accuracy settings, and products
''' 101 APL (2.50) and 102 PEA (3.25) in both databases.
''' </summary>
Public MustInherit Class SeededTest
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run in declaration order before the constructor body. The databases exist
    ''' and both connections are open before any seeding here or in derived constructors.
    ''' </summary>
    Protected ReadOnly m_dbDatabases As New Databases()
    Protected ReadOnly m_scSms As SqlConnection = m_dbDatabases.OpenSms()
    Protected ReadOnly m_scPcs As SqlConnection = m_dbDatabases.OpenPcs()

    Public Sub New()
        ' Customer 10 is the customer NewOrder uses. Pricing level 0 makes it get the standard
        ' ProductPrice.
        Databases.Seed(m_scSms, "Company", New Dictionary(Of String, Object) From {{"CompanyID", 10}, {"CompanyName", "Harbour Cafe"}, {"CompanyPricingLevel", 0}})
        Databases.Seed(m_scSms, "Employee", New Dictionary(Of String, Object) From {{"EmployeeID", 3}, {"EmployeeFirstName", "Ann"}})
        Databases.Seed(m_scSms, "ProductLocation", New Dictionary(Of String, Object) From {{"ProductLocationID", 4}})
        Databases.Seed(m_scSms, "Config", New Dictionary(Of String, Object) From {{"fldConfigKey", "InvoiceNoPrefix"}, {"fldConfigValue", "INV"}})
        Databases.Seed(m_scSms, "Config", New Dictionary(Of String, Object) From {{"fldConfigKey", "DefaultAccountingAccuracyDigits"}, {"fldConfigValue", "2"}})
        SeedProduct(101, "APL", "Apples", 2.5D)
        SeedProduct(102, "PEA", "Pears", 3.25D)
    End Sub

    ''' <summary>
    ''' The same code goes into SMS ProductPLUCode and PCS fldProductCode, which is what links an
    ''' SMS product to its PCS row.
    ''' </summary>
    Protected Sub SeedProduct(intProductID As Integer, strCode As String, strDescription As String, decPrice As Decimal)
        Databases.Seed(m_scSms, "Product", New Dictionary(Of String, Object) From {{"ProductID", intProductID}, {"ProductPLUCode", strCode}, {"ProductDescription", strDescription}, {"ProductPrice", decPrice}, {"ProductTypeOrder", "EA"}})
        Databases.Seed(m_scPcs, "Product", New Dictionary(Of String, Object) From {{"fldProductCode", strCode}, {"fldProductDescription", strDescription}, {"fldProductActive", True}})
    End Sub

    ''' <summary>
    ''' Each call returns a new order, so tests can change it freely. The first line names product
    ''' 101 by ID with a price, and the second names PEA (product 102) only by code with a
    ''' fractional KG quantity, which covers both ways of finding a product.
    ''' </summary>
    Protected Shared Function NewOrder() As SMSOrder
        Return New SMSOrder With {
            .CustomerID = 10, .OrderDate = New Date(2026, 12, 1, 9, 30, 0), .DespatchDate = New Date(2026, 12, 2), .OrderNumber = "PO-1", .OrderNote = "Leave at back door",
            .OrderSource = "Web", .OrderCreationSource = "Shop", .Active = True,
            .OrderItems = New List(Of SMSOrderItem) From {
                New SMSOrderItem With {.ProductID = 101, .Qty = 4, .PriceExTax = 2.4D, .ItemType = "EA"},
                New SMSOrderItem With {.ProductCode = "PEA", .Qty = 1.5D, .ItemType = "KG"}},
            .DeliveryDetails = New SMSOrderDelivery With {.FirstName = "Jo", .LastName = "Smith", .Address1 = "1 Quay St", .City = "Hobart", .Postcode = "7000", .Email = "jo@example.com"}}
    End Function

    ''' <summary>
    ''' The connections are closed before the databases they point at are disposed.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        m_scSms.Dispose()
        m_scPcs.Dispose()
        m_dbDatabases.Dispose()
    End Sub
End Class

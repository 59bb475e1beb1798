''' <summary>The order jobs, run as a caller runs them against the SQL Server stand-in.</summary>
Public Class OrderTests
    Implements IDisposable

    Private ReadOnly m_dbDatabases As New Databases()
    Private ReadOnly m_scSms As SqlConnection = m_dbDatabases.OpenSms()
    Private ReadOnly m_scPcs As SqlConnection = m_dbDatabases.OpenPcs()

    Public Sub New()
        Databases.Seed(m_scSms, "Company", New Dictionary(Of String, Object) From {{"CompanyID", 10}, {"CompanyName", "Harbour Cafe"}, {"CompanyPricingLevel", 0}})
        Databases.Seed(m_scSms, "Employee", New Dictionary(Of String, Object) From {{"EmployeeID", 3}, {"EmployeeFirstName", "Ann"}})
        Databases.Seed(m_scSms, "ProductLocation", New Dictionary(Of String, Object) From {{"ProductLocationID", 4}})
        Databases.Seed(m_scSms, "Config", New Dictionary(Of String, Object) From {{"fldConfigKey", "InvoiceNoPrefix"}, {"fldConfigValue", "INV"}})
        Databases.Seed(m_scSms, "Config", New Dictionary(Of String, Object) From {{"fldConfigKey", "DefaultAccountingAccuracyDigits"}, {"fldConfigValue", "2"}})
        SeedProduct(101, "APL", "Apples", 2.5D)
        SeedProduct(102, "PEA", "Pears", 3.25D)
    End Sub

    Private Sub SeedProduct(intProductID As Integer, strCode As String, strDescription As String, decPrice As Decimal)
        Databases.Seed(m_scSms, "Product", New Dictionary(Of String, Object) From {{"ProductID", intProductID}, {"ProductPLUCode", strCode}, {"ProductDescription", strDescription}, {"ProductPrice", decPrice}, {"ProductTypeOrder", "EA"}})
        Databases.Seed(m_scPcs, "Product", New Dictionary(Of String, Object) From {{"fldProductCode", strCode}, {"fldProductDescription", strDescription}, {"fldProductActive", True}})
    End Sub

    Private Shared Function NewOrder() As SMSOrder
        Return New SMSOrder With {
            .CustomerID = 10, .OrderDate = New Date(2026, 12, 1, 9, 30, 0), .DespatchDate = New Date(2026, 12, 2), .OrderNumber = "PO-1", .OrderNote = "Leave at back door",
            .OrderSource = "Web", .OrderCreationSource = "Shop", .Active = True,
            .OrderItems = New List(Of SMSOrderItem) From {
                New SMSOrderItem With {.ProductID = 101, .Qty = 4, .PriceExTax = 2.4D, .ItemType = "EA"},
                New SMSOrderItem With {.ProductCode = "PEA", .Qty = 1.5D, .ItemType = "KG"}},
            .DeliveryDetails = New SMSOrderDelivery With {.FirstName = "Jo", .LastName = "Smith", .Address1 = "1 Quay St", .City = "Hobart", .Postcode = "7000", .Email = "jo@example.com"}}
    End Function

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
    End Sub

    <Fact>
    Public Sub LoadOrder_OfAnUnknownOrderID_GivesNothing()
        Assert.Null(SMSImport.LoadOrder(999, m_scSms))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_scSms.Dispose()
        m_scPcs.Dispose()
        m_dbDatabases.Dispose()
    End Sub
End Class

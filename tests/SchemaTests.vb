''' <summary>
''' Checks the schema XML that DatabaseSchemaSource returns for each database by parsing it and
''' collecting the name attribute of every Table element under the root. The SMS list only has to
''' contain each listed table, in any order and alongside others. The PCS list must be exactly those
''' three tables, in that order.
''' </summary>
Public Class SchemaTests

    <Fact>
    Public Sub GetSchemaXml_NamesEveryTableOfEachDatabase()
        Dim astrSms As String() = XDocument.Parse(DatabaseSchemaSource.GetSmsDatabaseSchemaXml()).Root.Elements("Table").Select(Function(xe) xe.@name).ToArray()
        Dim astrPcs As String() = XDocument.Parse(DatabaseSchemaSource.GetPcsDatabaseSchemaXml()).Root.Elements("Table").Select(Function(xe) xe.@name).ToArray()

        For Each strTable As String In {"Orders", "OrdersDetails", "OrdersDelivery", "Company", "Product", "Config", "Employee", "ProductLocation", "ProductArea",
                                        "ProductCategory", "ProductPackaging", "Specie", "CompanyOrderGroups", "CompanyOrderGroupFilters", "SpotlessUnitOfMeasure",
                                        "SpotlessProcessedOrdersItems", "SpotlessProcessedOrders", "ProductExceptions"}
            Assert.Contains(strTable, astrSms)
        Next
        Assert.Equal({"Product", "ProductRetail", "ProductRetailSpecial"}, astrPcs)
    End Sub

End Class

' Imports one order for customer 10 with two products, loads it back and prints it.
' Usage: ImportOrder "<SMS connection string>" "<PCS connection string>"

Module Program

    Sub Main(astrArgs As String())
        ' Each connection string can be passed as an argument. When it is missing, a fixed local
        ' default is used instead.
        Dim strSms As String = If(astrArgs.Length > 0, astrArgs(0), "Data Source=127.0.0.1,14330;Initial Catalog=SMS;User ID=sa;Password=any;Encrypt=False")
        Dim strPcs As String = If(astrArgs.Length > 1, astrArgs(1), "Data Source=127.0.0.1,14330;Initial Catalog=PCS;User ID=sa;Password=any;Encrypt=False")

        ' The two items name their product in different ways: the first by ProductID only, the
        ' second by ProductCode only.
        Dim soOrder As New SMSOrder With {
            .CustomerID = 10, .OrderDate = Date.Now, .DespatchDate = Date.Today.AddDays(1), .OrderNumber = "PO-1001", .Active = True,
            .OrderItems = New List(Of SMSOrderItem) From {
                New SMSOrderItem With {.ProductID = 101, .Qty = 4, .ItemType = "EA"},
                New SMSOrderItem With {.ProductCode = "PEA", .Qty = 2, .ItemType = "KG"}}}

        Using scSms As New SqlConnection(strSms), scPcs As New SqlConnection(strPcs)
            scSms.Open()
            scPcs.Open()
            ' Both connections must be open for the import. The order ID it returns is then used
            ' to read the order back through the SMS connection alone.
            Dim intOrderID As Integer = SMSImport.Import(scSms, scPcs, soOrder)
            Dim soLoaded As SMSOrder = SMSImport.LoadOrder(intOrderID, scSms)

            Console.WriteLine($"Order {soLoaded.OrderID} for customer {soLoaded.CustomerID}, invoice {soLoaded.InvoiceNumber}")
            For Each soiItem As SMSOrderItem In soLoaded.OrderItems
                ' The "0.###" format prints a quantity with up to three decimals and no trailing
                ' zeros, so 4 prints as 4 and 2.5 as 2.5. The price always shows two decimals.
                Console.WriteLine($"  {soiItem.ProductCode} {soiItem.ProductDescription}: {soiItem.Qty:0.###} {soiItem.ItemType} at {soiItem.PriceExTax:0.00}")
            Next
        End Using
    End Sub

End Module

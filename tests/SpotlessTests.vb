''' <summary>Importing a Spotless order.</summary>
Public Class SpotlessTests
    Inherits SeededTest

    Public Sub New()
        ' Maps the unit CTN to box. The loaded order shows the mapped unit in upper case.
        Databases.Seed(m_scSms, "SpotlessUnitOfMeasure", New Dictionary(Of String, Object) From {{"SpotlessUom", "CTN"}, {"SmsUom", "box"}})
    End Sub

    Private Shared Function SpotlessOrder() As SMSOrder
        Dim soOrder As SMSOrder = NewOrder()
        soOrder.OrderItems(0).ItemType = "CTN"
        soOrder.OrderItems(0).SpotlessLineNum = 10
        soOrder.OrderItems(1).SpotlessLineNum = 20
        Return soOrder
    End Function

    Private Function PayloadRow(strPayloadID As String) As Object()
        Using scCommand As New SqlCommand("SELECT [OrderID], [BuyerOrderID], [SpotlessBranchID], [MincomAxis] FROM [SpotlessProcessedOrders] WHERE [PayloadID] = @PayloadID", m_scSms)
            scCommand.Parameters.AddWithValue("@PayloadID", strPayloadID)
            Using drReader As SqlDataReader = scCommand.ExecuteReader()
                If Not drReader.Read() Then Return Nothing
                Dim aoRow(3) As Object
                drReader.GetValues(aoRow)
                Return aoRow
            End Using
        End Using
    End Function

    <Fact>
    Public Sub ImportSpotless_MapsUnitsAndRecordsThePayloadAndItsLines()
        Dim intOrderID As Integer = SMSImport.ImportSpotless(m_scSms, m_scPcs, SpotlessOrder(), "PAY-1", "BR-7", "AX-3")

        Dim soLoaded As SMSOrder = SMSImport.LoadOrder(intOrderID, m_scSms)
        ' CTN becomes BOX, while KG has no mapping and passes through unchanged.
        Assert.Equal({"BOX", "KG"}, soLoaded.OrderItems.Select(Function(soi) soi.ItemType).ToArray())
        Assert.Equal({10, 20}, soLoaded.OrderItems.Select(Function(soi) soi.SpotlessLineNum).ToArray())
        ' One processed-items row is written for each order line.
        Assert.Equal(2, CInt(Databases.Execute(m_scSms, "SELECT COUNT(*) FROM [SpotlessProcessedOrdersItems] WHERE [OrderID] = @OrderID", "@OrderID", intOrderID)))
        ' BuyerOrderID holds the order number PO-1.
        Assert.Equal(New Object() {intOrderID, "PO-1", "BR-7", "AX-3"}, PayloadRow("PAY-1"))
    End Sub

    <Fact>
    Public Async Function ImportSpotlessAsync_OfAPayloadAlreadyProcessed_RaisesAndWritesNothing() As Task
        Await SMSImport.ImportSpotlessAsync(m_scSms, m_scPcs, SpotlessOrder(), "PAY-1", "BR-7", "AX-3")

        ' Both repeats raise, whichever way the final flag is set. The second repeat also shows
        ' the payload ID matching regardless of case.
        Await Assert.ThrowsAsync(Of SMSImportPayloadAlreadyProcessedException)(Function() SMSImport.ImportSpotlessAsync(m_scSms, m_scPcs, SpotlessOrder(), "PAY-1", "BR-7", "AX-3", True))
        Assert.Throws(Of SMSImportPayloadAlreadyProcessedException)(Sub() SMSImport.ImportSpotless(m_scSms, m_scPcs, SpotlessOrder(), "pay-1", "BR-7", "AX-3", False))

        ' The single order and its two item rows are from the first import only. The repeats wrote
        ' nothing.
        Assert.Equal(1, CInt(Databases.Execute(m_scSms, "SELECT COUNT(*) FROM [Orders]")))
        Assert.Equal(2, CInt(Databases.Execute(m_scSms, "SELECT COUNT(*) FROM [SpotlessProcessedOrdersItems]")))
    End Function

    <Fact>
    Public Async Function ImportSpotlessAsync_AfterAFailedImport_CanBeSentAgain() As Task
        Dim soBroken As SMSOrder = SpotlessOrder()
        soBroken.OrderItems.Add(New SMSOrderItem With {.ProductCode = "KIWI", .Qty = 1})
        ' The transaction overload fails on the KIWI line. Both transactions are rolled back,
        ' after which no payload row exists, so the same payload ID can be imported again.
        Using stSms As SqlTransaction = m_scSms.BeginTransaction(), stPcs As SqlTransaction = m_scPcs.BeginTransaction()
            Await Assert.ThrowsAsync(Of SMSImportProductsNotFoundException)(Function() SMSImport.ImportSpotlessAsync(m_scSms, stSms, m_scPcs, stPcs, soBroken, "PAY-2", "BR-7", "AX-3"))
            stPcs.Rollback()
            stSms.Rollback()
        End Using
        Assert.Null(PayloadRow("PAY-2"))

        Dim intOrderID As Integer
        Using stSms As SqlTransaction = m_scSms.BeginTransaction(), stPcs As SqlTransaction = m_scPcs.BeginTransaction()
            intOrderID = SMSImport.ImportSpotless(m_scSms, stSms, m_scPcs, stPcs, SpotlessOrder(), "PAY-2", "BR-7", "AX-3", False)
            stPcs.Commit()
            stSms.Commit()
        End Using
        ' The committed retry's payload row points at the order it created.
        Assert.Equal(intOrderID, CInt(PayloadRow("PAY-2")(0)))
    End Function

End Class

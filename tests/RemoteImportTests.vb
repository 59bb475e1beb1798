Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Sending orders to a remote receiver: the receiver stand-in (stubs/Receiver)
''' imports into the seeded databases on the SQL Server stand-in.
''' </summary>
Public Class RemoteImportTests
    Inherits SeededTest

    Private Const PASSWORD As String = "s3cret"
    ''' <summary>
    ''' One receiver per test instance. It is started in the constructor and disposed before the
    ''' base Dispose closes the connections and databases it writes to.
    ''' </summary>
    Private ReadOnly m_rsiReceiver As ReceiverStandIn.ReceiverStandIn

    Public Sub New()
        ' The receiver gets the same SMS and PCS connection strings as the test's own connections,
        ' so orders it saves can be read back through m_scSms.
        m_rsiReceiver = New ReceiverStandIn.ReceiverStandIn(PASSWORD, m_dbDatabases.Server.ConnectionString("SMS"), m_dbDatabases.Server.ConnectionString("PCS"))
        m_rsiReceiver.Start(FreePort())
    End Sub

    ''' <summary>
    ''' Binding to port 0 makes the OS choose a free loopback port, which is read and then released.
    ''' The port is only known to be free at that moment.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim tlListener As New TcpListener(IPAddress.Loopback, 0)
        tlListener.Start()
        Dim intPort As Integer = CType(tlListener.LocalEndpoint, IPEndPoint).Port
        tlListener.Stop()
        Return intPort
    End Function

    <Fact>
    Public Async Function ImportRemote_ReturnsTheOrderIDTheReceiverSaved() As Task
        Dim intOrderID As Integer = SMSImport.ImportRemote(m_rsiReceiver.ReceiveUrl, PASSWORD, NewOrder())
        Dim intAsyncOrderID As Integer = Await SMSImport.ImportRemoteAsync(m_rsiReceiver.ReceiveUrl, PASSWORD, NewOrder())

        Dim soLoaded As SMSOrder = SMSImport.LoadOrder(intOrderID, m_scSms)
        Assert.Equal("PO-1", soLoaded.OrderNumber)
        Assert.Equal({101, 102}, soLoaded.OrderItems.Select(Function(soi) soi.ProductID).ToArray())
        ' The databases are fresh for each test, so the async import saves the next order ID after
        ' the synchronous one.
        Assert.Equal(intOrderID + 1, intAsyncOrderID)
    End Function

    <Fact>
    Public Sub ImportRemote_FailuresComeBackAsTheirExceptions()
        ' A wrong password comes back as the base SMSImportException carrying the receiver's
        ' authentication message.
        Dim exPassword As SMSImportException = Assert.Throws(Of SMSImportException)(Function() SMSImport.ImportRemote(m_rsiReceiver.ReceiveUrl, "wrong", NewOrder()))
        Assert.Equal("Failed to authenticate client for remote upload.", exPassword.Message)

        Dim soUnknownCustomer As SMSOrder = NewOrder()
        soUnknownCustomer.CustomerID = 99
        Assert.Throws(Of SMSImportCustomerNotFoundException)(Function() SMSImport.ImportRemote(m_rsiReceiver.ReceiveUrl, PASSWORD, soUnknownCustomer))

        Dim soUnknownProducts As SMSOrder = NewOrder()
        Dim soiByCode As New SMSOrderItem With {.ProductCode = "KIWI", .Qty = 1}
        Dim soiByID As New SMSOrderItem With {.ProductID = 555, .Qty = 1}
        ' One unknown line by code and one by ID are reported together, in order, in the
        ' exception's OrderItems.
        soUnknownProducts.OrderItems.AddRange({soiByCode, soiByID})
        Dim exProducts = Assert.Throws(Of SMSImportProductsNotFoundException)(Function() SMSImport.ImportRemote(m_rsiReceiver.ReceiveUrl, PASSWORD, soUnknownProducts))
        Assert.Equal({soiByCode, soiByID}, exProducts.OrderItems.ToArray())

        ' None of the rejected imports left an order behind.
        Assert.Equal(0, CInt(Databases.Execute(m_scSms, "SELECT COUNT(*) FROM [Orders]")))
    End Sub

    <Fact>
    Public Sub ImportRemote_ToAnAddressWhereNothingListens_RaisesSMSImportExceptionWithTheOrder()
        Dim soOrder As SMSOrder = NewOrder()

        ' ThrowsAny also accepts subclasses, and IsType then requires the exact base type. The
        ' exception carries the very order instance that was sent.
        Dim exError As SMSImportException = Assert.ThrowsAny(Of SMSImportException)(Function() SMSImport.ImportRemote($"http://127.0.0.1:{FreePort()}/Receive.asmx", PASSWORD, soOrder))

        Assert.IsType(Of SMSImportException)(exError)
        Assert.Same(soOrder, exError.Order)
    End Sub

    <Fact>
    Public Async Function ImportSpotlessRemote_PassesThePayloadThroughAndRefusesItTwice() As Task
        ' The payload, branch and axis arguments end up in the processed-orders row keyed by
        ' payload ID, next to the new order ID.
        Dim intOrderID As Integer = SMSImport.ImportSpotlessRemote(m_rsiReceiver.SpotlessReceiveUrl, PASSWORD, NewOrder(), "PAY-9", "BR-2", "AX-5")

        Using scCommand As New SqlCommand("SELECT [OrderID], [SpotlessBranchID], [MincomAxis] FROM [SpotlessProcessedOrders] WHERE [PayloadID] = @PayloadID", m_scSms)
            scCommand.Parameters.AddWithValue("@PayloadID", "PAY-9")
            Using drReader As SqlDataReader = scCommand.ExecuteReader()
                Assert.True(drReader.Read())
                Assert.Equal(New Object() {intOrderID, "BR-2", "AX-5"}, {drReader(0), drReader(1), drReader(2)})
            End Using
        End Using
        ' A second send with the same payload ID is refused with the receiver's message.
        Dim exRepeat As SMSImportException = Await Assert.ThrowsAsync(Of SMSImportException)(Function() SMSImport.ImportSpotlessRemoteAsync(m_rsiReceiver.SpotlessReceiveUrl, PASSWORD, NewOrder(), "PAY-9", "BR-2", "AX-5"))
        Assert.Equal("Payload has already been processed.", exRepeat.Message)
    End Function

    Public Overrides Sub Dispose()
        m_rsiReceiver.Dispose()
        MyBase.Dispose()
    End Sub

End Class

Imports System.Net
Imports System.Net.Sockets

Public Class RemoteImportTests

    Private Shared Function FreePort() As Integer
        Dim tlListener As New TcpListener(IPAddress.Loopback, 0)
        tlListener.Start()
        Dim intPort As Integer = CType(tlListener.LocalEndpoint, IPEndPoint).Port
        tlListener.Stop()
        Return intPort
    End Function

    <Fact>
    Public Sub ImportRemote_ToAnAddressWhereNothingListens_RaisesSMSImportExceptionWithTheOrder()
        Dim soOrder As New SMSOrder With {.CustomerID = 7, .OrderDate = Date.Today, .OrderItems = New List(Of SMSOrderItem) From {New SMSOrderItem With {.ProductID = 1, .Qty = 2}}}

        Dim exError As SMSImportException = Assert.ThrowsAny(Of SMSImportException)(
            Function() SMSImport.ImportRemote($"http://127.0.0.1:{FreePort()}/Receive.asmx", "secret", soOrder))

        Assert.IsType(Of SMSImportException)(exError)
        Assert.Same(soOrder, exError.Order)
    End Sub

End Class

' Stand-in for the remote order receivers, which can't be had here.
' Usage: ReceiverStandIn --port 8085 --password <password> --sms "<SMS connection string>" --pcs "<PCS connection string>"

Module Program

    Sub Main(astrArgs As String())
        Dim dicOptions As New Dictionary(Of String, String)
        For intIndex As Integer = 0 To astrArgs.Length - 2 Step 2
            dicOptions(astrArgs(intIndex)) = astrArgs(intIndex + 1)
        Next
        Dim rsiReceiver As New ReceiverStandIn(dicOptions("--password"), dicOptions("--sms"), dicOptions("--pcs"))
        rsiReceiver.Start(CInt(If(dicOptions.GetValueOrDefault("--port"), "8085")))
        Console.WriteLine($"Receiver stand-in: {rsiReceiver.ReceiveUrl} and {rsiReceiver.SpotlessReceiveUrl}. Ctrl+C stops it.")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module

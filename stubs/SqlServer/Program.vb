' Stand-in for Microsoft SQL Server, used because none can be had on this machine.
' Usage: SqlServerStandIn --port 14330 --data <folder> --database SMS=src/SMSSchema.xml --database PCS=src/PCSSchema.xml [--seed SMS=file.sql]

Imports System.Data.Common

Module Program

    Sub Main(astrArgs As String())
        ' Defaults to port 14330 unless --port is given, not to SQL Server's usual default of
        ' 1433.
        Dim intPort As Integer = 14330
        Dim strData As String = "data"
        Dim dicSchemas As New Dictionary(Of String, String)
        Dim lstSeeds As New List(Of KeyValuePair(Of String, String))
        For intIndex As Integer = 0 To astrArgs.Length - 2 Step 2
            Dim strValue As String = astrArgs(intIndex + 1)
            Select Case astrArgs(intIndex)
                Case "--port" : intPort = CInt(strValue)
                Case "--data" : strData = strValue
                Case "--database" : dicSchemas(strValue.Split("="c)(0)) = File.ReadAllText(strValue.Split("="c)(1))
                Case "--seed" : lstSeeds.Add(New KeyValuePair(Of String, String)(strValue.Split("="c)(0), strValue.Split("="c)(1)))
            End Select
        Next
        Dim ssServer As New SqlServerStandIn(strData, dicSchemas)
        ssServer.Start(intPort)
        For Each kvSeed As KeyValuePair(Of String, String) In lstSeeds
            ssServer.RunScript(kvSeed.Key, File.ReadAllText(kvSeed.Value))
        Next
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1,{ssServer.Port} ({String.Join(", ", dicSchemas.Keys)}). Ctrl+C stops it.")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module

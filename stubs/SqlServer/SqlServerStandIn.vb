' Stand-in for Microsoft SQL Server, used because none can be had on this machine.
' Listens on 127.0.0.1, speaks TDS 7.4 to System.Data.SqlClient without encryption, and gives each
' client session its own SQLite connection to the database file its login's Initial Catalog names.

Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Linq

''' <summary>
''' Serves SQLite databases to SqlClient over TDS on the loopback address, so code written for SQL
''' Server can run against local files. The constructor creates each catalog's tables from its
''' schema XML before anything connects. Start opens the listener and AcceptLoop gives each accepted
''' client its own background thread running RunSession. RunSession reads one whole message,
''' dispatches on its packet type to the pre-login, login, batch, RPC, transaction or bulk-load
''' handler, and writes one packed response before it reads the next message. Login must come first,
''' because it creates the session's SqlEngine that the later handlers use.
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable

    Private ReadOnly m_strDataFolder As String
    ' Catalog name -> SQLite database file.
    Private ReadOnly m_dicDatabases As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private m_tlListener As TcpListener
    Private ReadOnly m_lstClients As New List(Of TcpClient)

    ''' <summary>The port the stand-in listens on, once started.</summary>
    Public ReadOnly Property Port As Integer

    ''' <summary>
    ''' dicSchemas maps each catalog to its schema XML (a Database element of Table and Column
    ''' elements); a catalog's tables are created in strDataFolder the first time it is served.
    ''' </summary>
    Public Sub New(strDataFolder As String, dicSchemas As IDictionary(Of String, String))
        m_strDataFolder = strDataFolder
        Directory.CreateDirectory(strDataFolder)
        For Each kvSchema As KeyValuePair(Of String, String) In dicSchemas
            Dim strFile As String = Path.Combine(strDataFolder, kvSchema.Key & ".db")
            CreateTables(strFile, XDocument.Parse(kvSchema.Value))
            m_dicDatabases(kvSchema.Key) = strFile
        Next
    End Sub

    ''' <summary>A connection string for SqlClient to one of the served catalogs.</summary>
    Public Function ConnectionString(strCatalog As String) As String
        Return $"Data Source=127.0.0.1,{Port};Initial Catalog={strCatalog};User ID=sa;Password=any;Encrypt=False;Connect Timeout=10"
    End Function

    Public Sub Start(Optional intPort As Integer = 0)
        m_tlListener = New TcpListener(IPAddress.Loopback, intPort)
        m_tlListener.Start()
        _Port = CType(m_tlListener.LocalEndpoint, IPEndPoint).Port
        Task.Run(AddressOf AcceptLoop)
    End Sub

    Public Sub [Stop]()
        m_tlListener?.Stop()
        SyncLock m_lstClients
            For Each tcClient As TcpClient In m_lstClients
                tcClient.Close()
            Next
            m_lstClients.Clear()
        End SyncLock
    End Sub

    ''' <summary>Runs a T-SQL script (seed data) on a catalog, outside any client session.</summary>
    Public Sub RunScript(strCatalog As String, strScript As String)
        Using seEngine As New SqlEngine(m_dicDatabases(strCatalog))
            seEngine.ExecuteBatch(strScript, Nothing)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

    Private Async Function AcceptLoop() As Task
        Do
            Dim tcClient As TcpClient
            Try
                tcClient = Await m_tlListener.AcceptTcpClientAsync()
                tcClient.NoDelay = True
            Catch ex As Exception
                Return
            End Try
            SyncLock m_lstClients
                m_lstClients.Add(tcClient)
            End SyncLock
            Dim thSession As New Threading.Thread(Sub() RunSession(tcClient)) With {.IsBackground = True}
            thSession.Start()
        Loop
    End Function

#Region "Schema"

    ''' <summary>Creates each table of the schema that the database file does not hold yet.</summary>
    Private Shared Sub CreateTables(strFile As String, xdSchema As XDocument)
        Using scConnection As New SqliteConnection($"Data Source={strFile};Pooling=False")
            scConnection.Open()
            Using scCommand As SqliteCommand = scConnection.CreateCommand()
                scCommand.CommandText = "PRAGMA journal_mode = WAL"
                scCommand.ExecuteNonQuery()
                For Each xeTable As XElement In xdSchema.Root.Elements("Table")
                    Dim lstDefinitions As New List(Of String)
                    Dim lstKeys As New List(Of String)
                    Dim blnIdentity As Boolean
                    For Each xeColumn As XElement In xeTable.Elements("Column")
                        Dim strName As String = "[" & xeColumn.@name & "]"
                        Dim strType As String = SqlColumnType.SqliteName(xeColumn.@type)
                        If xeColumn.@identity = "true" Then
                            lstDefinitions.Add(strName & " INTEGER PRIMARY KEY AUTOINCREMENT")
                            blnIdentity = True
                            Continue For
                        End If
                        If xeColumn.@primaryKey = "true" Then lstKeys.Add(strName)
                        lstDefinitions.Add(strName & " " & strType & If(SqlColumnType.Parse(strType).IsText, " COLLATE NOCASE", "") & If(xeColumn.@nullable = "true", "", " NOT NULL"))
                    Next
                    If lstKeys.Count > 0 Then lstDefinitions.Add(If(blnIdentity, "UNIQUE (", "PRIMARY KEY (") & String.Join(", ", lstKeys) & ")")
                    scCommand.CommandText = $"CREATE TABLE IF NOT EXISTS [{xeTable.@name}] ({String.Join(", ", lstDefinitions)})"
                    scCommand.ExecuteNonQuery()
                Next
            End Using
        End Using
    End Sub

#End Region

#Region "Session"

    ' SQLSTANDIN_LOG=<file> appends every batch the clients send to that file.
    Private Shared ReadOnly ms_strLog As String = Environment.GetEnvironmentVariable("SQLSTANDIN_LOG")

    Private Class Session
        Public Stream As NetworkStream
        Public PacketSize As Integer = 4096
        Public Engine As SqlEngine
        Public TransactionID As Long
    End Class

    Private Sub RunSession(tcClient As TcpClient)
        Dim sSession As New Session With {.Stream = tcClient.GetStream()}
        Try
            Do
                Dim bType As Byte, blnReset As Boolean
                Dim abMessage As Byte() = ReadMessage(sSession.Stream, bType, blnReset)
                If abMessage Is Nothing Then Exit Do
                If blnReset Then sSession.Engine?.Reset()
                Dim twResponse As New TdsWriter()
                Try
                    Select Case bType
                        Case &H12 : PreLoginResponse(twResponse)
                        Case &H10 : Login(sSession, abMessage, twResponse)
                        Case &H1 : SqlBatch(sSession, abMessage, twResponse)
                        Case &H3 : Rpc(sSession, abMessage, twResponse)
                        Case &HE : TransactionRequest(sSession, abMessage, twResponse)
                        Case &H7 : BulkLoad(sSession, abMessage, twResponse)
                        ' An attention is acknowledged at once with the attention bit set. There
                        ' is nothing to cancel, because a session handles one message at a time
                        ' and any earlier batch has already finished. SQL Server would stop a
                        ' batch that is still running.
                        Case &H6 : twResponse.Done(&HFD, &H20, 0)
                        Case Else : Throw New NotSupportedException($"Packet type {bType} is not supported by the stand-in.")
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    twResponse = New TdsWriter()
                    ' Every failure the dispatcher catches is reported as error number 50000. SQL
                    ' Server gives each kind of error its own number.
                    twResponse.Error(ex.Message, 50000)
                    twResponse.Done(&HFD, 2, 0)
                End Try
                WriteMessage(sSession, twResponse.Buffer.ToArray())
            Loop
        Catch ex As Exception
            ' The client has gone, or the stand-in is stopping.
        Finally
            sSession.Engine?.Dispose()
            tcClient.Close()
            SyncLock m_lstClients
                m_lstClients.Remove(tcClient)
            End SyncLock
        End Try
    End Sub

    ''' <summary>Reads packets up to the one marked end of message; Nothing when the client has gone.</summary>
    Private Shared Function ReadMessage(nsStream As NetworkStream, ByRef bType As Byte, ByRef blnReset As Boolean) As Byte()
        Dim msMessage As New MemoryStream()
        Dim abHeader(7) As Byte
        blnReset = False
        Do
            If Not ReadExactly(nsStream, abHeader, 8) Then Return Nothing
            bType = abHeader(0)
            If msMessage.Length = 0 Then blnReset = (abHeader(1) And &H18) <> 0
            Dim intLength As Integer = (CInt(abHeader(2)) << 8) Or abHeader(3)
            Dim abBody(intLength - 9) As Byte
            If Not ReadExactly(nsStream, abBody, abBody.Length) Then Return Nothing
            msMessage.Write(abBody, 0, abBody.Length)
            If (abHeader(1) And 1) <> 0 Then Exit Do
        Loop
        Return msMessage.ToArray()
    End Function

    Private Shared Function ReadExactly(nsStream As NetworkStream, abBuffer As Byte(), intCount As Integer) As Boolean
        Dim intRead As Integer
        While intRead < intCount
            Dim intChunk As Integer = nsStream.Read(abBuffer, intRead, intCount - intRead)
            If intChunk = 0 Then Return False
            intRead += intChunk
        End While
        Return True
    End Function

    ''' <summary>Sends a tabular response in packets no larger than the negotiated size.</summary>
    Private Shared Sub WriteMessage(sSession As Session, abMessage As Byte())
        Dim intOffset As Integer, bPacket As Byte = 1
        Dim intBody As Integer = sSession.PacketSize - 8
        Do
            Dim intLength As Integer = Math.Min(intBody, abMessage.Length - intOffset)
            Dim blnLast As Boolean = intOffset + intLength >= abMessage.Length
            Dim abHeader As Byte() = {4, If(blnLast, CByte(1), CByte(0)), CByte((intLength + 8) >> 8), CByte((intLength + 8) And &HFF), 0, 0, bPacket, 0}
            sSession.Stream.Write(abHeader, 0, 8)
            sSession.Stream.Write(abMessage, intOffset, intLength)
            intOffset += intLength
            bPacket = CByte((bPacket + 1) Mod 256)
            If blnLast Then Exit Do
        Loop
        sSession.Stream.Flush()
    End Sub

#End Region

#Region "Pre-login and login"

    ''' <summary>Version 16.0, encryption not supported, no instance, no MARS.</summary>
    Private Shared Sub PreLoginResponse(twResponse As TdsWriter)
        Dim abVersion As Byte() = {16, 0, 0, 0, 0, 0}
        Dim intOffset As Integer = 4 * 5 + 1
        Dim aoOptions As Byte()() = {abVersion, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim abTokens As Byte() = {0, 1, 2, 4}
        For intIndex As Integer = 0 To aoOptions.Length - 1
            twResponse.Byte(abTokens(intIndex))
            twResponse.Byte(CByte(intOffset >> 8)) : twResponse.Byte(CByte(intOffset And &HFF))
            twResponse.Byte(0) : twResponse.Byte(CByte(aoOptions(intIndex).Length))
            intOffset += aoOptions(intIndex).Length
        Next
        twResponse.Byte(&HFF)
        For Each abOption As Byte() In aoOptions
            twResponse.Bytes(abOption)
        Next
    End Sub

    ''' <summary>Accepts any login; Initial Catalog chooses the database.</summary>
    Private Sub Login(sSession As Session, abMessage As Byte(), twResponse As TdsWriter)
        Dim intPacketSize As Integer = BitConverter.ToInt32(abMessage, 8)
        Dim intDatabaseOffset As Integer = BitConverter.ToUInt16(abMessage, 68)
        Dim intDatabaseLength As Integer = BitConverter.ToUInt16(abMessage, 70)
        Dim strDatabase As String = Encoding.Unicode.GetString(abMessage, intDatabaseOffset, intDatabaseLength * 2)
        Dim strFile As String = Nothing
        ' Only Initial Catalog is checked, so any User ID and Password log in. SQL Server
        ' authenticates the login and refuses bad credentials.
        If Not m_dicDatabases.TryGetValue(strDatabase, strFile) Then
            twResponse.Error($"Cannot open database ""{strDatabase}"" requested by the login. The login failed.", 4060)
            twResponse.Done(&HFD, 2, 0)
            Return
        End If
        sSession.Engine = New SqlEngine(strFile)
        sSession.PacketSize = If(intPacketSize >= 512 AndAlso intPacketSize <= 32767, intPacketSize, 4096)

        Dim twValue As New TdsWriter()
        twValue.BVarChar(strDatabase)
        twResponse.EnvChange(1, twValue.Buffer.ToArray(), {0})
        twResponse.EnvChange(7, New Byte() {5}.Concat(TdsWriter.Collation).ToArray(), {0})
        twValue = New TdsWriter() : twValue.BVarChar(sSession.PacketSize.ToString())
        twResponse.EnvChange(4, twValue.Buffer.ToArray(), {0})

        Dim twAck As New TdsWriter()
        twAck.Byte(1)
        ' The TDS version is always 7.4, whatever version the client's login asked for. SQL Server
        ' negotiates the version with the client.
        twAck.Bytes({&H74, 0, 0, &H4})
        twAck.BVarChar("Microsoft SQL Server")
        twAck.Bytes({16, 0, 0, 0})
        twResponse.Byte(&HAD)
        twResponse.UShort(CInt(twAck.Buffer.Length))
        twResponse.Bytes(twAck.Buffer.ToArray())
        twResponse.Done(&HFD, 0, 0)
    End Sub

#End Region

#Region "Requests"

    ''' <summary>Skips ALL_HEADERS, whose first DWORD is its own total length.</summary>
    Private Shared Function SkipHeaders(abMessage As Byte()) As Integer
        Return BitConverter.ToInt32(abMessage, 0)
    End Function

    Private Shared Sub SqlBatch(sSession As Session, abMessage As Byte(), twResponse As TdsWriter)
        Dim intStart As Integer = SkipHeaders(abMessage)
        Dim strBatch As String = Encoding.Unicode.GetString(abMessage, intStart, abMessage.Length - intStart)
        RunBatch(sSession, strBatch, Nothing, twResponse, False)
    End Sub

    ''' <summary>sp_executesql: the statement, the parameter declarations, then the parameters.</summary>
    Private Shared Sub Rpc(sSession As Session, abMessage As Byte(), twResponse As TdsWriter)
        Dim trReader As New TdsReader(abMessage, SkipHeaders(abMessage))
        Dim intNameLength As Integer = trReader.UShort()
        Dim strProcedure As String
        If intNameLength = &HFFFF Then
            strProcedure = If(trReader.UShort() = 10, "sp_executesql", "?")
        Else
            strProcedure = Encoding.Unicode.GetString(trReader.Bytes(intNameLength * 2))
        End If
        trReader.UShort()
        Dim lstValues As New List(Of KeyValuePair(Of String, Object))
        While Not trReader.AtEnd
            Dim strName As String = trReader.BVarChar()
            trReader.Byte()
            Dim tcParameter As New TdsColumn()
            trReader.TypeInfo(tcParameter)
            lstValues.Add(New KeyValuePair(Of String, Object)(strName, trReader.Value(tcParameter)))
        End While
        ' Only sp_executesql runs here, whether it is named or sent as procedure ID 10. Every
        ' other procedure gets error 2812, including system procedures sent by other IDs, which
        ' SQL Server would execute.
        If Not strProcedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse lstValues.Count = 0 Then
            twResponse.Error($"Could not find stored procedure '{strProcedure}'.", 2812)
            twResponse.Done(&HFE, 2, 0)
            Return
        End If
        Dim dicParameters As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each kvValue As KeyValuePair(Of String, Object) In lstValues.Skip(2)
            dicParameters(kvValue.Key) = kvValue.Value
        Next
        RunBatch(sSession, CStr(lstValues(0).Value), dicParameters, twResponse, True)
    End Sub

    ''' <summary>Runs a batch and writes its result sets and counts; an error ends it.</summary>
    Private Shared Sub RunBatch(sSession As Session, strBatch As String, dicParameters As Dictionary(Of String, Object), twResponse As TdsWriter, blnProcedure As Boolean)
        If ms_strLog IsNot Nothing Then
            SyncLock ms_strLog
                File.AppendAllText(ms_strLog, $"[{sSession.GetHashCode()}] {strBatch}{If(dicParameters Is Nothing, "", " -- " & String.Join(", ", dicParameters.Select(Function(kv) $"{kv.Key}={kv.Value}")))}{Environment.NewLine}")
            End SyncLock
        End If
        Dim bDone As Byte = If(blnProcedure, CByte(&HFF), CByte(&HFD))
        Dim blnFailed As Boolean
        Try
            For Each srResult As StatementResult In sSession.Engine.ExecuteBatch(strBatch, dicParameters)
                ' Each result is written whole or not at all, so an error never follows half a row.
                Dim twResult As New TdsWriter()
                If srResult.Columns IsNot Nothing Then
                    twResult.ColumnMetadata(srResult.Columns)
                    For Each aoRow As Object() In srResult.Rows
                        twResult.Byte(&HD1)
                        For intIndex As Integer = 0 To srResult.Columns.Count - 1
                            twResult.Value(srResult.Columns(intIndex).Type, aoRow(intIndex))
                        Next
                    Next
                End If
                twResult.Done(bDone, If(srResult.HasCount, &H11, &H1), srResult.RowCount)
                twResponse.Bytes(twResult.Buffer.ToArray())
            Next
        Catch ex As Exception
            ' Errors raised while running a batch also all carry number 50000 rather than SQL
            ' Server's own numbers.
            twResponse.Error(ex.Message, 50000)
            blnFailed = True
        End Try
        If blnProcedure Then
            twResponse.Byte(&H79) : twResponse.Int(If(blnFailed, -6, 0))
            twResponse.Done(&HFE, If(blnFailed, 2, 0), 0)
        Else
            twResponse.Done(&HFD, If(blnFailed, 2, 0), 0)
        End If
    End Sub

    ''' <summary>Begin (5), commit (7) and rollback (8), each acknowledged by its ENVCHANGE.</summary>
    Private Shared Sub TransactionRequest(sSession As Session, abMessage As Byte(), twResponse As TdsWriter)
        Dim trReader As New TdsReader(abMessage, SkipHeaders(abMessage))
        Dim intRequest As Integer = trReader.UShort()
        Try
            Dim abDescriptor As Byte() = New Byte() {8}.Concat(BitConverter.GetBytes(sSession.TransactionID)).ToArray()
            Select Case intRequest
                Case 5
                    sSession.Engine.BeginTransaction()
                    sSession.TransactionID += 1
                    twResponse.EnvChange(8, New Byte() {8}.Concat(BitConverter.GetBytes(sSession.TransactionID)).ToArray(), {0})
                Case 7
                    sSession.Engine.CommitTransaction()
                    twResponse.EnvChange(9, {0}, abDescriptor)
                Case 8
                    sSession.Engine.RollbackTransaction()
                    twResponse.EnvChange(10, {0}, abDescriptor)
                Case Else
                    ' Only begin, commit and rollback are handled, and every other transaction
                    ' manager request fails with error 3902. SQL Server accepts more kinds of
                    ' request, such as savepoints.
                    Throw New NotSupportedException($"Transaction request {intRequest} is not supported by the stand-in.")
            End Select
            twResponse.Done(&HFD, 0, 0)
        Catch ex As Exception
            twResponse.Error(ex.Message, 3902)
            twResponse.Done(&HFD, 2, 0)
        End Try
    End Sub

    ''' <summary>The rows SqlBulkCopy sends after "insert bulk": COLMETADATA, ROW tokens, DONE.</summary>
    Private Shared Sub BulkLoad(sSession As Session, abMessage As Byte(), twResponse As TdsWriter)
        Try
            Dim trReader As New TdsReader(abMessage, 0)
            Dim lstColumns As New List(Of TdsColumn)
            Dim lstRows As New List(Of Object())
            Do While Not trReader.AtEnd
                Dim bToken As Byte = trReader.Byte()
                Select Case bToken
                    Case &H81
                        Dim intCount As Integer = trReader.UShort()
                        For intIndex As Integer = 1 To intCount
                            trReader.Int()
                            trReader.UShort()
                            Dim tcColumn As New TdsColumn()
                            trReader.TypeInfo(tcColumn)
                            tcColumn.Name = trReader.BVarChar()
                            lstColumns.Add(tcColumn)
                        Next
                    Case &HD1
                        lstRows.Add(lstColumns.Select(Function(tcColumn) trReader.Value(tcColumn)).ToArray())
                    Case &HFD
                        Exit Do
                    Case Else
                        ' The bulk-load stream may contain only COLMETADATA, ROW and DONE tokens.
                        ' Any other token fails the whole load with error 4815.
                        Throw New NotSupportedException($"Bulk load token 0x{bToken:X2} is not supported by the stand-in.")
                End Select
            Loop
            twResponse.Done(&HFD, &H10, sSession.Engine.BulkInsert(lstColumns, lstRows))
        Catch ex As Exception
            twResponse.Error(ex.Message, 4815)
            twResponse.Done(&HFD, 2, 0)
        End Try
    End Sub

#End Region

End Class

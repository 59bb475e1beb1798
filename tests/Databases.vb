''' <summary>
''' Starts the SQL Server stand-in (stubs/SqlServer) on a free loopback port with the library's own
''' SMS and PCS schemas, in a fresh folder, and seeds rows through SqlClient with parameters.
''' </summary>
Public Class Databases
    Implements IDisposable

    Public ReadOnly Server As SqlServerStandIn.SqlServerStandIn
    Private ReadOnly m_strFolder As String

    Public Sub New()
        m_strFolder = Path.Combine(Path.GetTempPath(), "smsorders-tests-" & Guid.NewGuid().ToString("N"))
        Server = New SqlServerStandIn.SqlServerStandIn(m_strFolder, New Dictionary(Of String, String) From {
            {"SMS", DatabaseSchemaSource.GetSmsDatabaseSchemaXml()},
            {"PCS", DatabaseSchemaSource.GetPcsDatabaseSchemaXml()}})
        Server.Start()
    End Sub

    Public Function OpenSms() As SqlConnection
        Return Open("SMS")
    End Function

    Public Function OpenPcs() As SqlConnection
        Return Open("PCS")
    End Function

    Private Function Open(strCatalog As String) As SqlConnection
        Dim scConnection As New SqlConnection(Server.ConnectionString(strCatalog))
        scConnection.Open()
        Return scConnection
    End Function

    ''' <summary>Runs one parameterized statement: pairs of parameter name and value follow the SQL.</summary>
    Public Shared Function Execute(scConnection As SqlConnection, strSql As String, ParamArray aoParameters As Object()) As Object
        Using scCommand As New SqlCommand(strSql, scConnection)
            For intIndex As Integer = 0 To aoParameters.Length - 2 Step 2
                scCommand.Parameters.AddWithValue(CStr(aoParameters(intIndex)), If(aoParameters(intIndex + 1), DBNull.Value))
            Next
            Return scCommand.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Inserts one row with parameters: the given values, and for every other column of the table
    ''' (from the library's schema) a plain value of its type, as a real database's defaults would.
    ''' </summary>
    Public Shared Sub Seed(scConnection As SqlConnection, strTable As String, dicValues As Dictionary(Of String, Object))
        Dim xdSchema As XDocument = XDocument.Parse(If(scConnection.Database = "PCS", DatabaseSchemaSource.GetPcsDatabaseSchemaXml(), DatabaseSchemaSource.GetSmsDatabaseSchemaXml()))
        Dim xeTable As XElement = xdSchema.Root.Elements("Table").Single(Function(xe) xe.@name = strTable)
        Using scCommand As New SqlCommand() With {.Connection = scConnection}
            Dim lstNames As New List(Of String)
            For Each xeColumn As XElement In xeTable.Elements("Column")
                Dim strName As String = xeColumn.@name
                Dim objValue As Object = Nothing
                If Not dicValues.TryGetValue(strName, objValue) Then
                    If xeColumn.@identity = "true" Then Continue For
                    Dim strType As String = xeColumn.@type.ToUpperInvariant()
                    objValue = If(strType.Contains("CHAR"), CObj(""), If(strType.Contains("DATE"), CObj(New Date(2026, 1, 1)), If(strType = "UNIQUEIDENTIFIER", CObj(Guid.NewGuid()), If(strType = "BIT", CObj(False), If(strType.Contains("BINARY"), Nothing, CObj(0))))))
                End If
                lstNames.Add(strName)
                scCommand.Parameters.AddWithValue("@" & strName, If(objValue, DBNull.Value))
            Next
            scCommand.CommandText = $"INSERT INTO [{strTable}] ({String.Join(", ", lstNames.Select(Function(strName) "[" & strName & "]"))}) VALUES ({String.Join(", ", lstNames.Select(Function(strName) "@" & strName))})"
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
        SqlConnection.ClearAllPools()
        Try
            Directory.Delete(m_strFolder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

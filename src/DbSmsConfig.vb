' Maps rows of the SQL Server table Config, a key column and a nullable value column, to objects
' and writes them back, in matching synchronous and Task-based forms. Each record tracks two
' flags, new and dirty: Save picks INSERT or UPDATE from them, and Delete skips records never
' stored. List operations create the session temp table #Source, bulk-copy the records into it,
' run one MERGE or joined DELETE against Config, then drop the table in a Finally block, so two
' such calls on one connection must not overlap. Reads build SELECT or COUNT commands from
' optional WHERE and ORDER BY fragments and turn rows into objects through the reader
' constructors.
Imports System.Data.SqlClient
Friend Class DbSmsConfig
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Column positions for the two fields in a reader whose column order is not known in advance,
    ''' found by name so a query may return extra or reordered columns.
    ''' </summary>
    Public NotInheritable Class Ordinals
        Public FieldfldConfigKey As Integer
        Public FieldfldConfigValue As Integer
        Public Sub New(drReader As SqlClient.SqlDataReader, Optional strFieldPrefix As String = Nothing)
            ' Names are lower-cased so the lookup ignores the case the server returns them in; the
            ' prefix is appended as given, so it must already be lower case to match.
            Dim lstFieldNames As New List(Of String)
            For i As Integer = 0 To drReader.FieldCount - 1
                lstFieldNames.Add(drReader.GetName(i).ToLower())
            Next
            ' IndexOf yields -1 when the column is missing; the reader constructor then leaves
            ' that field as Nothing. With prefix "c." the name searched for is "c.fldconfigkey".
            FieldfldConfigKey = lstFieldNames.IndexOf(If(strFieldPrefix, "") + "fldconfigkey")
            FieldfldConfigValue = lstFieldNames.IndexOf(If(strFieldPrefix, "") + "fldconfigvalue")
        End Sub
    End Class

    ''' <summary>
    ''' Row counts reported by the bulk merge, tallied from the MERGE output rows.
    ''' </summary>
    Public Structure Changes
        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer
        Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
            ' Total is the sum of the three counts, so Changes(2, 1, 0) gives Total 3.
            Total = intInserted + intUpdated + intDeleted
            Inserted = intInserted
            Updated = intUpdated
            Deleted = intDeleted
        End Sub
    End Structure


    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Applied as CommandTimeout on every command built here, a value ADO.NET reads in seconds.
    ''' </summary>
    Public Const SQLTIMEOUT As Integer = 30000

    ''' <summary>
    ''' Column name shared by the upload DataTable and the #Source temp table; the MERGE updates a
    ''' matched row only when this flag is 1.
    ''' </summary>
    Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

    Private m_strfldConfigKey As String

    Private m_strfldConfigValue As String

    ''' <summary>
    ''' True only for objects made by the public parameterless constructor; reader-built objects
    ''' start False, and any successful save clears it.
    ''' </summary>
    Private m_blnIsNew As Boolean

    ''' <summary>
    ''' Set only by the fldConfigValue setter and cleared after a successful save; it picks UPDATE
    ''' in Save and fills the modified flag in the bulk merge.
    ''' </summary>
    Private m_blnIsDirty As Boolean

    Public Property fldConfigKey As String
        Get
            Return m_strfldConfigKey
        End Get
        Set(value As String)
            ' Object.Equals treats two Nothing values as equal, so assigning the current value
            ' raises no event.
            If Not Object.Equals(m_strfldConfigKey, value) Then
                m_strfldConfigKey = value
                RaisePropertyChanged("fldConfigKey")
            End If
        End Set
    End Property

    Public Property fldConfigValue As String
        Get
            Return m_strfldConfigValue
        End Get
        Set(value As String)
            If Not Object.Equals(m_strfldConfigValue, value) Then
                m_strfldConfigValue = value
                ' Unlike the key setter, this marks the record dirty, so a later Save on a stored
                ' record sends an UPDATE.
                m_blnIsDirty = True
                RaisePropertyChanged("fldConfigValue")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bracket-escaped select list, in the same order the positional reader constructor expects.
    ''' </summary>
    Public Shared ReadOnly EscapedSelectFields As String() = { _
        "[fldConfigKey]", _
        "[fldConfigValue]"
    }

    Public Sub New()
        m_blnIsNew = True
    End Sub

    ''' <summary>
    ''' Reads by fixed position, 0 for the key and 1 for the value, matching the column order
    ''' CreateSelect writes; only the value is checked for DBNull and turned into Nothing.
    ''' </summary>
    Protected Sub New(drReader As SqlClient.SqlDataReader)
        m_strfldConfigKey = drReader.Item(0)
        m_strfldConfigValue = If(drReader.IsDBNull(1), Nothing, drReader.Item(1))
    End Sub

    Public Sub New(drReader As SqlClient.SqlDataReader, oOrdinals As Ordinals)
        ' A -1 ordinal means the query had no such column, so the field stays Nothing instead of
        ' raising an out-of-range read.
        If oOrdinals.FieldfldConfigKey > -1 Then m_strfldConfigKey = drReader.Item(oOrdinals.FieldfldConfigKey)
        If oOrdinals.FieldfldConfigValue > -1 Then m_strfldConfigValue = If(drReader.IsDBNull(oOrdinals.FieldfldConfigValue), Nothing, drReader.Item(oOrdinals.FieldfldConfigValue))
    End Sub

    Protected Sub RaisePropertyChanged(strPropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(strPropertyName))
    End Sub

    Protected Sub SetParamsInsert(scCommand As SqlClient.SqlCommand)
        ' Indexes follow the order CreateInsert adds its parameters: 0 is @fldConfigKey, 1 is
        ' @fldConfigValue.
        scCommand.Parameters(0).Value = m_strfldConfigKey
        ' A Nothing value is sent as DBNull.Value so the column receives SQL NULL.
        scCommand.Parameters(1).Value = If(m_strfldConfigValue, DBNull.Value)
    End Sub

    Protected Sub SetParamsUpdate(scCommand As SqlClient.SqlCommand)
        ' Same indexes as CreateUpdate: the key fills the WHERE clause and the value fills SET.
        scCommand.Parameters(0).Value = m_strfldConfigKey
        scCommand.Parameters(1).Value = If(m_strfldConfigValue, DBNull.Value)
    End Sub

    Protected Sub SetParamsDelete(scCommand As SqlClient.SqlCommand)
        scCommand.Parameters(0).Value = m_strfldConfigKey
    End Sub

    ''' <summary>
    ''' Fills a row of the CreateBulkMergeTable layout by position: key, value, then the dirty flag
    ''' as the modified marker.
    ''' </summary>
    Protected Sub SetRowMerge(drRow As DataRow)
        drRow(0) = m_strfldConfigKey
        drRow(1) = If(m_strfldConfigValue, DBNull.Value)
        ' The dirty flag, not the new flag, goes here, so an existing key is only overwritten when
        ' its value was changed in this object.
        drRow(2) = m_blnIsDirty
    End Sub

    Protected Sub SetRowDelete(drRow As DataRow)
        drRow(0) = m_strfldConfigKey
    End Sub

    ''' <summary>
    ''' Counts every row of Config; the Object returned by ExecuteScalar is converted to Integer on
    ''' return.
    ''' </summary>
    Public Shared Function GetCount(scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Integer
        Using scCommand As SqlClient.SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromScalar(scCommand)
        End Using
    End Function

    Public Shared Function LoadAll(scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As List(Of DbSmsConfig)
        Using scCommand As SqlClient.SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' The key is bound as a VarChar parameter; the result is the first matching row, or Nothing
    ''' when none matches.
    ''' </summary>
    Public Shared Function LoadByID(strfldConfigKey As String, scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As DbSmsConfig
        Using scCommand As SqlClient.SqlCommand = CreateSelect(
            {"[fldConfigKey] = @fldConfigKey"},
            {CreateParam("@fldConfigKey", SqlDbType.VarChar, strfldConfigKey)},
            Nothing,
            scConnection,
            stTransaction
        )
            Return LoadFromCommand(scCommand)
        End Using
    End Function

    Public Sub Save(scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing)
        ' New records are inserted whether or not they are dirty; stored records are written only
        ' when dirty, otherwise nothing is sent.
        If m_blnIsNew Then
            Using scCommand As SqlClient.SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                scCommand.ExecuteNonQuery()
                ' Flags are cleared only after ExecuteNonQuery returns, so a failed write leaves
                ' the record ready to be saved again.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using scCommand As SqlClient.SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                scCommand.ExecuteNonQuery()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Sub

    Public Sub Delete(scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing)
        ' A record never stored is skipped without touching the database; its flags are left as
        ' they are either way.
        If Not m_blnIsNew Then
            Using scCommand As SqlClient.SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                scCommand.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Sends only new or dirty records through one MERGE that inserts and updates but never
    ''' deletes. With three loaded records of which one had its value changed, plus one new record,
    ''' two rows are uploaded.
    ''' </summary>
    Public Shared Function Save(lstRecords As List(Of DbSmsConfig), scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Changes

        Dim lstDirtyRecords As New LinkedList(Of DbSmsConfig)
        For Each trRecord In lstRecords
            If trRecord.m_blnIsNew OrElse trRecord.m_blnIsDirty Then lstDirtyRecords.AddLast(trRecord)
        Next

        Return BulkMerge(lstDirtyRecords.ToArray(), True, True, False, scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Merges the whole list with deletion enabled, so Config ends up holding exactly the listed
    ''' keys. Example: table keys A, B, C and list keys A, D give an insert of D, an update of A if
    ''' it is dirty, and deletes of B and C; an empty list deletes every row.
    ''' </summary>
    Public Shared Function Sync(lstRecords As List(Of DbSmsConfig), scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Changes

        Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Deletes every Config row whose key matches a listed key and returns the number of rows the
    ''' server reports as deleted.
    ''' </summary>
    Public Shared Function Delete(lstRecords As List(Of DbSmsConfig), scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Integer

        Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)

    End Function

    Private Shared Function BulkMerge(atRecords As DbSmsConfig(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Changes
        ' The temp table is created before the Try, so a failed CREATE is not followed by a DROP
        ' of a table that does not exist.
        CreateMergeSourceTempTable(scConnection, stTransaction)
        Dim trChanges As Changes
        Try
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)
            Using scMerge As SqlClient.SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                trChanges = ProcessMerge(atRecords, scMerge, scConnection, stTransaction)
            End Using
        Finally
            ' Dropping in Finally frees the #Source name, since a second CREATE TABLE with it on
            ' the same connection would fail.
            DropSourceTempTable(scConnection, stTransaction)
        End Try
        ' Reached only when the merge succeeded; every uploaded record is marked stored and clean,
        ' including those the MERGE left unchanged.
        For Each trRecord In atRecords
            trRecord.m_blnIsNew = False
            trRecord.m_blnIsDirty = False
        Next
        Return trChanges
    End Function

    ''' <summary>
    ''' Uploads just the keys to a one-column #Source table and deletes with a join, so any number
    ''' of keys costs one bulk copy and one DELETE.
    ''' </summary>
    Private Shared Function BulkDelete(atRecords As DbSmsConfig(), scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Integer
        CreateDeleteSourceTempTable(scConnection, stTransaction)
        Try
            Dim drRow As DataRow
            Using dtDelete As DataTable = CreateBulkDeleteTable()
                For Each trRecord In atRecords
                    drRow = dtDelete.NewRow()
                    trRecord.SetRowDelete(drRow)
                    dtDelete.Rows.Add(drRow)
                Next
                Using scCopy As New SqlClient.SqlBulkCopy(scConnection, SqlClient.SqlBulkCopyOptions.Default, stTransaction)
                    scCopy.DestinationTableName = "#Source"
                    ' Columns are mapped by name to the matching #Source columns.
                    For Each dcColumn As DataColumn In dtDelete.Columns
                        scCopy.ColumnMappings.Add(New SqlClient.SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next
                    scCopy.WriteToServer(dtDelete)
                End Using
            End Using
            Using scDelete As SqlClient.SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' The count returned is the number of Config rows deleted, which can differ from
                ' the number of keys passed in.
                Return scDelete.ExecuteNonQuery()
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
    End Function

    ''' <summary>
    ''' Each row of the MERGE result is one affected target row; column 0 holds $action, which SQL
    ''' Server reports as INSERT, UPDATE or DELETE.
    ''' </summary>
    Private Shared Function ProcessMerge(atRecords As DbSmsConfig(), scMerge As SqlClient.SqlCommand, scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Changes
        Dim intInserted, intUpdated, intDeleted As Integer

        Using drMerge As SqlClient.SqlDataReader = scMerge.ExecuteReader()
            Try
                Dim strAction As String
                While drMerge.Read()
                    ' Lower-cased before matching so the comparison does not depend on the case of
                    ' the action text; any other text is ignored.
                    strAction = CStr(drMerge.Item(0)).ToLower()
                    Select Case strAction
                        Case "insert"
                            intInserted += 1
                        Case "update"
                            intUpdated += 1
                        Case "delete"
                            intDeleted += 1
                    End Select
                End While
            Finally
                drMerge.Close()
            End Try
        End Using

        Return New Changes(intInserted, intUpdated, intDeleted)
    End Function

    ''' <summary>
    ''' Copies the records in array order, so __RecordIndex__ in #Source gives each row's position
    ''' in atRecords, starting at 0.
    ''' </summary>
    Private Shared Sub UploadMergeRecordsToTemp(atRecords As DbSmsConfig(), scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction)
        Dim drRow As DataRow

        Using dtMerge As DataTable = CreateBulkMergeTable()
            For Each trRecord In atRecords
                drRow = dtMerge.NewRow()
                trRecord.SetRowMerge(drRow)
                dtMerge.Rows.Add(drRow)
            Next
            Using scCopy As New SqlClient.SqlBulkCopy(scConnection, SqlClient.SqlBulkCopyOptions.Default, stTransaction)
                scCopy.DestinationTableName = "#Source"
                ' Mapping by name is needed because #Source has the identity column
                ' __RecordIndex__ between the value and the flag; positional mapping would shift
                ' the flag into it. The identity column gets no mapping and is filled by the
                ' server.
                For Each dcColumn As DataColumn In dtMerge.Columns
                    scCopy.ColumnMappings.Add(New SqlClient.SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next
                scCopy.WriteToServer(dtMerge)
            End Using
        End Using

    End Sub

    Protected Shared Sub CreateMergeSourceTempTable(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction)
        Dim strSQL As String
        ' The # prefix makes a temp table visible only to this connection's session.
        ' __RecordIndex__ counts from 0 in insert order, and __MODIFIED__ is NOT NULL, which
        ' SetRowMerge satisfies by always writing the flag.
        strSQL = "CREATE TABLE [#Source] ([fldConfigKey] VARCHAR(MAX), [fldConfigValue] VARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    Protected Shared Sub CreateDeleteSourceTempTable(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction)
        Dim strSQL As String
        ' The delete path needs only the key, since matching is done on the key alone.
        strSQL = "CREATE TABLE [#Source] ([fldConfigKey] VARCHAR(MAX))"
        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    Protected Shared Sub DropSourceTempTable(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction)
        Dim strSQL As String
        ' Shared by the merge and delete paths, both of which use the same temp table name.
        strSQL = "DROP TABLE [#Source]"
        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Column names must equal the #Source column names, because the bulk copy maps each DataTable
    ''' column to the column with the same name.
    ''' </summary>
    Private Shared Function CreateBulkMergeTable() As DataTable
        Dim dtMerge As New DataTable("Config")
        With dtMerge.Columns
            .Add("fldConfigKey", GetType(String))
            .Add("fldConfigValue", GetType(String))
            .Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
        End With
        Return dtMerge
    End Function

    Private Shared Function CreateBulkDeleteTable() As DataTable
        Dim dtDelete As New DataTable("Config")
        With dtDelete.Columns
            .Add("fldConfigKey", GetType(String))
        End With
        Return dtDelete
    End Function

    Protected Shared Function LoadFromScalar(scCommand As SqlClient.SqlCommand) As Object
        Return scCommand.ExecuteScalar()
    End Function

    ''' <summary>
    ''' Reads one row at most; the Return inside Try still runs the Finally, so the reader is closed
    ''' on every path, and Nothing is returned when no row comes back.
    ''' </summary>
    Protected Shared Function LoadFromCommand(scCommand As SqlClient.SqlCommand) As DbSmsConfig
        Using drReader As SqlClient.SqlDataReader = scCommand.ExecuteReader()
            Try
                If drReader.Read() Then Return New DbSmsConfig(drReader)
            Finally
                drReader.Close()
            End Try
        End Using
        Return Nothing
    End Function

    Protected Shared Function LoadFromCommandList(scCommand As SqlClient.SqlCommand) As List(Of DbSmsConfig)
        ' Returns an empty list, not Nothing, when the query yields no rows.
        Dim lstData As New List(Of DbSmsConfig)()
        Using drReader As SqlClient.SqlDataReader = scCommand.ExecuteReader()
            Try
                While drReader.Read()
                    lstData.Add(New DbSmsConfig(drReader))
                End While
            Finally
                drReader.Close()
            End Try
        End Using
        Return lstData
    End Function

    Protected Shared Function CreateParam(strName As String, sdtType As SqlDbType, objValue As Object) As SqlClient.SqlParameter
        Return New SqlClient.SqlParameter(strName, sdtType) With {.Value = objValue}
    End Function

    Protected Shared Function CreateCount(astrWhere As String(), aspParams As SqlClient.SqlParameter(), scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Dim strSQL As String
        ' Builds SELECT COUNT(*) with an optional WHERE; callers pass Nothing for both arrays to
        ' count the whole table.
        strSQL = "SELECT COUNT(*)" + vbNewLine +
                 "FROM [Config]"
        If Not astrWhere Is Nothing AndAlso astrWhere.Length > 0 Then
            ' Each fragment is wrapped in parentheses and joined with AND, so {"a = 1", "b = 2 OR
            ' c = 3"} gives WHERE (a = 1) then AND (b = 2 OR c = 3) on the next line. Fragments
            ' are inserted as raw SQL text; values reach the server only through aspParams.
            strSQL += vbNewLine + "WHERE (" + String.Join(")" + vbNewLine + "AND (", astrWhere) + ")"
        End If
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT
        If Not aspParams Is Nothing AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)
        Return scCommand
    End Function

    Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlClient.SqlParameter(), astrSort As String(), scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        ' Passes -1 as the limit, which selects every matching row.
        Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
    End Function

    Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlClient.SqlParameter(), astrSort As String(), intLimit As Integer, scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Dim strSQL As String

        ' A limit of 0 or more adds TOP, so 5 gives SELECT TOP (5) and 0 returns no rows; any
        ' negative limit leaves TOP out.
        If intLimit >= 0 Then
            strSQL = "SELECT TOP (" & intLimit & ") "
        Else
            strSQL = "SELECT "
        End If
        ' Column order here must stay key then value, since the positional reader constructor
        ' reads index 0 as the key and 1 as the value.
        strSQL += "[fldConfigKey], [fldConfigValue]" + vbNewLine +
                  "FROM [Config]"
        If Not astrWhere Is Nothing AndAlso astrWhere.Length > 0 Then
            strSQL += vbNewLine + "WHERE (" + String.Join(")" + vbNewLine + "AND (", astrWhere) + ")"
        End If
        If Not astrSort Is Nothing AndAlso astrSort.Length > 0 Then
            ' Sort fragments are joined with commas as given, so each may carry its own ASC or
            ' DESC.
            strSQL += vbNewLine + "ORDER BY " + String.Join(", ", astrSort)
        End If
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT
        If Not aspParams Is Nothing AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)
        Return scCommand

    End Function

    Private Shared Function CreateInsert(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Dim strSQL As String
        strSQL = "INSERT INTO [Config] ([fldConfigKey], [fldConfigValue])" + vbNewLine +
                 "VALUES (@fldConfigKey, @fldConfigValue)"
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT
        ' Parameters are added without values; SetParamsInsert fills them by index before
        ' execution, so this order must stay key then value.
        scCommand.Parameters.Add("@fldConfigKey", SqlDbType.VarChar)
        scCommand.Parameters.Add("@fldConfigValue", SqlDbType.VarChar)
        Return scCommand
    End Function

    Private Shared Function CreateUpdate(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Dim strSQL As String
        ' Only the value is written; the key identifies the row and cannot be changed through this
        ' command.
        strSQL = "UPDATE [Config]" + vbNewLine +
                 "SET [fldConfigValue] = @fldConfigValue" + vbNewLine +
                 "WHERE ([fldConfigKey] = @fldConfigKey)"
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT
        scCommand.Parameters.Add("@fldConfigKey", SqlDbType.VarChar)
        scCommand.Parameters.Add("@fldConfigValue", SqlDbType.VarChar)
        Return scCommand
    End Function

    Private Shared Function CreateDelete(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Dim strSQL As String
        strSQL = "DELETE FROM [Config]" + vbNewLine +
                 "WHERE [fldConfigKey] = @fldConfigKey"
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT
        scCommand.Parameters.Add("@fldConfigKey", SqlDbType.VarChar)
        Return scCommand
    End Function

    Private Shared Function CreateBulkMerge(blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, astrPartitionFields As String(), scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Dim strSQL As String
        ' @Output collects one row per affected target row with the action and the source row
        ' index, and the final SELECT returns it as the result ProcessMerge reads.
        strSQL = "DECLARE @Output TABLE([__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" + vbNewLine + _
                 "MERGE INTO [Config] AS d" + vbNewLine + _
                 "USING [#Source] AS s" + vbNewLine + _
                 "ON (((d.[fldConfigKey] IS NOT NULL AND s.[fldConfigKey] IS NOT NULL AND d.[fldConfigKey] COLLATE DATABASE_DEFAULT = s.[fldConfigKey] COLLATE DATABASE_DEFAULT) OR (d.[fldConfigKey] IS NULL AND s.[fldConfigKey] IS NULL)))" + vbNewLine
        ' Both callers in this class pass Nothing, so this branch and the partition form of the
        ' delete clause are not used by them.
        If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
            strSQL += "AND (" + String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." + EscapeSqlName(strField) + " = s." + EscapeSqlName(strField)).ToArray()) + ")" + vbNewLine
        End If
        If blnInsert Then
            ' Source keys absent from Config are inserted with their uploaded value.
            strSQL += "WHEN NOT MATCHED BY TARGET" + vbNewLine
            strSQL += "    THEN INSERT ([fldConfigKey], [fldConfigValue])" + vbNewLine
            strSQL += "    VALUES (s.[fldConfigKey], s.[fldConfigValue])" + vbNewLine
        End If
        If blnDelete Then
            If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
                strSQL += "WHEN NOT MATCHED BY SOURCE AND (" + String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." + EscapeSqlName(strField) + " = @" + strField).ToArray()) + ")" + vbNewLine
            Else
                ' Config rows whose key is absent from #Source are deleted; this is what lets Sync
                ' remove rows.
                strSQL += "WHEN NOT MATCHED BY SOURCE" + vbNewLine
            End If
            strSQL += "    THEN DELETE" + vbNewLine
        End If
        If blnUpdate Then
            ' The flag name becomes [__MODIFIED__], the uploaded dirty flag, so a matched row
            ' whose record was not changed is left untouched.
            strSQL += "WHEN MATCHED AND " + EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) + " = 1" + vbNewLine
            strSQL += "    THEN UPDATE SET d.[fldConfigValue] = s.[fldConfigValue]" + vbNewLine
        End If
        ' For deleted rows there is no source row, so the recorded __RecordIndex__ is NULL; only
        ' the action is used for counting.
        strSQL += "OUTPUT $action, s.[__RecordIndex__] INTO @Output;" + vbNewLine
        strSQL += "SELECT * FROM @Output"

        Return New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }
    End Function

    ''' <summary>
    ''' Removes Config rows matched against the uploaded keys under the same null-aware,
    ''' collation-neutral rule as the merge.
    ''' </summary>
    Private Shared Function CreateBulkDelete(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Dim strSQL As String
        strSQL = "DELETE d" + vbNewLine + _
                 "FROM [Config] d" + vbNewLine + _
                 "INNER JOIN [#Source] s ON (((d.[fldConfigKey] IS NOT NULL AND s.[fldConfigKey] IS NOT NULL AND d.[fldConfigKey] COLLATE DATABASE_DEFAULT = s.[fldConfigKey] COLLATE DATABASE_DEFAULT) OR (d.[fldConfigKey] IS NULL AND s.[fldConfigKey] IS NULL)))"
        Return New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }
    End Function

    Private Shared Function EscapeSqlName(strName As String) As String
        ' Wraps the name in brackets and doubles any closing bracket, so "a]b" becomes "[a]]b]".
        Return ("[" + strName.Replace("]", "]]") + "]")
    End Function

    ''' <summary>
    ''' Loads every row and maps key to value; indexer assignment overwrites, so if two rows share a
    ''' key the later one wins instead of throwing.
    ''' </summary>
    Public Shared Function GetConfigDictionary(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For Each item In LoadAll(scConnection, stTransaction)
            result(item.fldConfigKey) = item.fldConfigValue
        Next
        Return result
    End Function

    ''' <summary>
    ''' Task-based form of GetCount using ExecuteScalarAsync.
    ''' </summary>
    Public Shared Async Function GetCountAsync(scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Integer)
        Using scCommand As SqlClient.SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromScalarAsync(scCommand)
        End Using
    End Function

    Public Shared Async Function LoadAllAsync(scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of List(Of DbSmsConfig))
        Using scCommand As SqlClient.SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' Task-based form of LoadByID with the same single-row, Nothing-when-absent result.
    ''' </summary>
    Public Shared Async Function LoadByIDAsync(strfldConfigKey As String, scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of DbSmsConfig)
        Using scCommand As SqlClient.SqlCommand = CreateSelect(
            {"[fldConfigKey] = @fldConfigKey"},
            {CreateParam("@fldConfigKey", SqlDbType.VarChar, strfldConfigKey)},
            Nothing,
            scConnection,
            stTransaction
        )
            Return Await LoadFromCommandAsync(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' Same INSERT-or-UPDATE choice as Save; flags are cleared only after the awaited write
    ''' completes.
    ''' </summary>
    Public Async Function SaveAsync(scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task
        If m_blnIsNew Then
            Using scCommand As SqlClient.SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using scCommand As SqlClient.SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Function

    ''' <summary>
    ''' As with Delete, a record never stored sends nothing to the server.
    ''' </summary>
    Public Async Function DeleteAsync(scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task
        If Not m_blnIsNew Then
            Using scCommand As SqlClient.SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
            End Using
        End If
    End Function

    ''' <summary>
    ''' Task-based form of the list Save: only new or dirty records are merged, without deletion.
    ''' </summary>
    Public Shared Async Function SaveAsync(lstRecords As List(Of DbSmsConfig), scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Changes)

        Dim lstDirtyRecords As New LinkedList(Of DbSmsConfig)
        For Each trRecord In lstRecords
            If trRecord.m_blnIsNew OrElse trRecord.m_blnIsDirty Then lstDirtyRecords.AddLast(trRecord)
        Next

        Return Await BulkMergeAsync(lstDirtyRecords.ToArray(), True, True, False, scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Task-based form of Sync; rows whose key is not in the list are deleted.
    ''' </summary>
    Public Shared Async Function SyncAsync(lstRecords As List(Of DbSmsConfig), scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Changes)

        Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)

    End Function

    Public Shared Async Function DeleteAsync(lstRecords As List(Of DbSmsConfig), scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Integer)

        Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Mirrors BulkMerge: create #Source, upload, merge, drop in Finally, then clear the flags only
    ''' on success.
    ''' </summary>
    Private Shared Async Function BulkMergeAsync(atRecords As DbSmsConfig(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Task(Of Changes)
        Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)
        Dim trChanges As Changes
        Try
            Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)
            Using scMerge As SqlClient.SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                trChanges = Await ProcessMergeAsync(atRecords, scMerge, scConnection, stTransaction)
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
        For Each trRecord In atRecords
            trRecord.m_blnIsNew = False
            trRecord.m_blnIsDirty = False
        Next
        Return trChanges
    End Function

    ''' <summary>
    ''' Mirrors BulkDelete; the count comes from the awaited ExecuteNonQueryAsync.
    ''' </summary>
    Private Shared Async Function BulkDeleteAsync(atRecords As DbSmsConfig(), scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Task(Of Integer)
        Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)
        Try
            Dim drRow As DataRow
            Using dtDelete As DataTable = CreateBulkDeleteTable()
                For Each trRecord In atRecords
                    drRow = dtDelete.NewRow()
                    trRecord.SetRowDelete(drRow)
                    dtDelete.Rows.Add(drRow)
                Next
                Using scCopy As New SqlClient.SqlBulkCopy(scConnection, SqlClient.SqlBulkCopyOptions.Default, stTransaction)
                    scCopy.DestinationTableName = "#Source"
                    For Each dcColumn As DataColumn In dtDelete.Columns
                        scCopy.ColumnMappings.Add(New SqlClient.SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next
                    scCopy.WriteToServer(dtDelete)
                End Using
            End Using
            Using scDelete As SqlClient.SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' Awaiting inside the Using and Try keeps the command alive and the temp table
                ' present until the DELETE has finished.
                Return Await scDelete.ExecuteNonQueryAsync()
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
    End Function

    ''' <summary>
    ''' Same tally as ProcessMerge, read with ReadAsync; the result is Changes(inserted, updated,
    ''' deleted).
    ''' </summary>
    Private Shared Async Function ProcessMergeAsync(atRecords As DbSmsConfig(), scMerge As SqlClient.SqlCommand, scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Task(Of Changes)
        Dim intInserted, intUpdated, intDeleted As Integer

        Using drMerge As SqlClient.SqlDataReader = Await scMerge.ExecuteReaderAsync()
            Try
                Dim strAction As String
                While Await drMerge.ReadAsync()
                    strAction = CStr(drMerge.Item(0)).ToLower()
                    Select Case strAction
                        Case "insert"
                            intInserted += 1
                        Case "update"
                            intUpdated += 1
                        Case "delete"
                            intDeleted += 1
                    End Select
                End While
            Finally
                drMerge.Close()
            End Try
        End Using

        Return New Changes(intInserted, intUpdated, intDeleted)
    End Function

    ''' <summary>
    ''' Same layout and name mapping as UploadMergeRecordsToTemp, so __RecordIndex__ again follows
    ''' array order.
    ''' </summary>
    Private Shared Async Function UploadMergeRecordsToTempAsync(atRecords As DbSmsConfig(), scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Task
        Dim drRow As DataRow

        Using dtMerge As DataTable = CreateBulkMergeTable()
            For Each trRecord In atRecords
                drRow = dtMerge.NewRow()
                trRecord.SetRowMerge(drRow)
                dtMerge.Rows.Add(drRow)
            Next
            Using scCopy As New SqlClient.SqlBulkCopy(scConnection, SqlClient.SqlBulkCopyOptions.Default, stTransaction)
                scCopy.DestinationTableName = "#Source"
                For Each dcColumn As DataColumn In dtMerge.Columns
                    scCopy.ColumnMappings.Add(New SqlClient.SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next
                Await scCopy.WriteToServerAsync(dtMerge)
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Identical table definition to CreateMergeSourceTempTable; the two must stay in step with
    ''' CreateBulkMergeTable.
    ''' </summary>
    Protected Shared Async Function CreateMergeSourceTempTableAsync(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Task
        Dim strSQL As String
        strSQL = "CREATE TABLE [#Source] ([fldConfigKey] VARCHAR(MAX), [fldConfigValue] VARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            Await scCommand.ExecuteNonQueryAsync()
        End Using
    End Function

    Protected Shared Async Function CreateDeleteSourceTempTableAsync(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Task
        Dim strSQL As String
        strSQL = "CREATE TABLE [#Source] ([fldConfigKey] VARCHAR(MAX))"
        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            Await scCommand.ExecuteNonQueryAsync()
        End Using
    End Function

    Protected Shared Async Function DropSourceTempTableAsync(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Task
        Dim strSQL As String
        strSQL = "DROP TABLE [#Source]"
        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            Await scCommand.ExecuteNonQueryAsync()
        End Using
    End Function

    Protected Shared Async Function LoadFromScalarAsync(scCommand As SqlClient.SqlCommand) As Task(Of Object)
        Return Await scCommand.ExecuteScalarAsync()
    End Function

    Protected Shared Async Function LoadFromCommandAsync(scCommand As SqlClient.SqlCommand) As Task(Of DbSmsConfig)
        ' Starts as Nothing so the method returns Nothing when the query yields no row.
        Dim trRecord As DbSmsConfig = Nothing
        Using drReader As SqlClient.SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                If Await drReader.ReadAsync() Then trRecord = New DbSmsConfig(drReader)
            Finally
                drReader.Close()
            End Try
        End Using
        Return trRecord
    End Function

    ''' <summary>
    ''' Task-based form of LoadFromCommandList; returns an empty list when there are no rows.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandListAsync(scCommand As SqlClient.SqlCommand) As Task(Of List(Of DbSmsConfig))
        Dim lstData As New List(Of DbSmsConfig)()
        Using drReader As SqlClient.SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                While Await drReader.ReadAsync()
                    lstData.Add(New DbSmsConfig(drReader))
                End While
            Finally
                drReader.Close()
            End Try
        End Using
        Return lstData
    End Function

    ''' <summary>
    ''' Task-based form of GetConfigDictionary, with the same later-key-wins rule for repeated keys.
    ''' </summary>
    Public Shared Async Function GetConfigDictionaryAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Dictionary(Of String, String))
        Dim result As New Dictionary(Of String, String)
        For Each item In Await LoadAllAsync(scConnection, stTransaction)
            result(item.fldConfigKey) = item.fldConfigValue
        Next
        Return result
    End Function

End Class

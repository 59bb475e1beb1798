' Maps rows of the [CompanyOrderGroups] SQL Server table to change-tracked objects and writes them
' back, either one at a time or in bulk. Loads build their SQL with CreateSelect or CreateCount
' and turn rows into objects through the reader constructors. Single saves choose INSERT or UPDATE
' from the new and dirty flags, which the property setters and the save paths keep up to date.
' Bulk save, sync and delete all go through a session temp table [#Source]: it is created, filled
' by SqlBulkCopy, joined by a MERGE or DELETE, then dropped in a Finally, so two of these calls
' cannot overlap on one connection. The Async region repeats the same flow with awaited calls, and
' the nested Changes structure reports how many rows a MERGE inserted, updated and deleted.
Imports System.Data.SqlClient

''' <summary>
''' Each instance holds one table row, and its two private flags decide what Save and the bulk Save
''' send to the server.
''' </summary>
Friend Class DbSmsCompanyOrderGroup
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Raised through RaisePropertyChanged, and only when a setter actually changes a value, so
    ''' assigning the current value produces no event.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Set as CommandTimeout on the commands this class builds, a property that ADO.NET counts in
    ''' seconds.
    ''' </summary>
    Public Const SQLTIMEOUT As Integer = 30000
    ''' <summary>
    ''' Names the extra Boolean column carried into [#Source]. The MERGE updates a matched row only
    ''' when this flag is 1, so clean records pass through bulk Save or Sync without being
    ''' rewritten.
    ''' </summary>
    Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

    Private m_gCompanyOrderGroupID As System.Guid
    Private m_intSourceCompanyID As Integer
    Private m_strCompanyOrderGroupName As String
    Private m_strCompanyOrderGroupNotes As String
    Private m_blnCompanyOrderGroupActive As Boolean
    ''' <summary>
    ''' True only for objects made by the public parameterless constructor. The reader constructors
    ''' leave it False, and every successful save clears it.
    ''' </summary>
    Private m_blnIsNew As Boolean
    ''' <summary>
    ''' Set by every setter except the CompanyOrderGroupID one and cleared by a successful Save or
    ''' bulk merge. It decides whether Save issues an UPDATE and whether the MERGE updates a matched
    ''' row.
    ''' </summary>
    Private m_blnIsDirty As Boolean

    ''' <summary>
    ''' Bracketed column names in the same order as positions 0 to 4 that the positional reader
    ''' constructor reads.
    ''' </summary>
    Public Shared ReadOnly EscapedSelectFields As String() = {"[CompanyOrderGroupID]", "[SourceCompanyID]", "[CompanyOrderGroupName]", "[CompanyOrderGroupNotes]", "[CompanyOrderGroupActive]"}

    ''' <summary>
    ''' Changing the key raises PropertyChanged but leaves m_blnIsDirty as it is, so a key change
    ''' alone does not make Save issue an UPDATE.
    ''' </summary>
    Public Property CompanyOrderGroupID As System.Guid
        Get
            Return m_gCompanyOrderGroupID
        End Get
        Set(ByVal gValue As System.Guid)
            If Not Object.Equals(m_gCompanyOrderGroupID, gValue) Then
                m_gCompanyOrderGroupID = gValue
                RaisePropertyChanged("CompanyOrderGroupID")
            End If
        End Set
    End Property

    Public Property SourceCompanyID As Integer
        Get
            Return m_intSourceCompanyID
        End Get
        Set(ByVal intValue As Integer)
            If Not Object.Equals(m_intSourceCompanyID, intValue) Then
                m_intSourceCompanyID = intValue
                m_blnIsDirty = True
                RaisePropertyChanged("SourceCompanyID")
            End If
        End Set
    End Property

    Public Property CompanyOrderGroupName As String
        Get
            Return m_strCompanyOrderGroupName
        End Get
        Set(ByVal strValue As String)
            ' For strings, Object.Equals compares ordinally and treats Nothing and Nothing as
            ' equal. So setting Nothing twice does not dirty the record, but switching between
            ' Nothing and an empty string does.
            If Not Object.Equals(m_strCompanyOrderGroupName, strValue) Then
                m_strCompanyOrderGroupName = strValue
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyOrderGroupName")
            End If
        End Set
    End Property

    Public Property CompanyOrderGroupNotes As String
        Get
            Return m_strCompanyOrderGroupNotes
        End Get
        Set(ByVal strValue As String)
            If Not Object.Equals(m_strCompanyOrderGroupNotes, strValue) Then
                m_strCompanyOrderGroupNotes = strValue
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyOrderGroupNotes")
            End If
        End Set
    End Property

    Public Property CompanyOrderGroupActive As Boolean
        Get
            Return m_blnCompanyOrderGroupActive
        End Get
        Set(ByVal blnValue As Boolean)
            If Not Object.Equals(m_blnCompanyOrderGroupActive, blnValue) Then
                m_blnCompanyOrderGroupActive = blnValue
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyOrderGroupActive")
            End If
        End Set
    End Property


    ''' <summary>
    ''' A new record gets a fresh client-side GUID key and is flagged new, so the next Save runs an
    ''' INSERT carrying that key.
    ''' </summary>
    Public Sub New()
        m_gCompanyOrderGroupID = Guid.NewGuid
        m_blnIsNew = True
    End Sub

    ''' <summary>
    ''' Reads columns by fixed position 0 to 4, so the command must select them in the order
    ''' CreateSelect writes them. m_blnIsNew and m_blnIsDirty keep their False defaults, which marks
    ''' the record as already stored and unchanged.
    ''' </summary>
    Protected Sub New(drReader As SqlDataReader)
        m_gCompanyOrderGroupID = drReader(0)
        m_intSourceCompanyID = drReader(1)
        m_strCompanyOrderGroupName = drReader(2)
        m_strCompanyOrderGroupNotes = drReader(3)
        m_blnCompanyOrderGroupActive = drReader(4)
    End Sub

    ''' <summary>
    ''' Serves readers whose column layout is not fixed. An ordinal of -1 means the column was not
    ''' found, and that field keeps its default. Like the positional constructor, it leaves the
    ''' record neither new nor dirty.
    ''' </summary>
    Public Sub New(drReader As SqlDataReader, oOrdinals As Ordinals)
        If oOrdinals.FieldCompanyOrderGroupID > -1 Then m_gCompanyOrderGroupID = drReader(oOrdinals.FieldCompanyOrderGroupID)
        If oOrdinals.FieldSourceCompanyID > -1 Then m_intSourceCompanyID = drReader(oOrdinals.FieldSourceCompanyID)
        If oOrdinals.FieldCompanyOrderGroupName > -1 Then m_strCompanyOrderGroupName = drReader(oOrdinals.FieldCompanyOrderGroupName)
        If oOrdinals.FieldCompanyOrderGroupNotes > -1 Then m_strCompanyOrderGroupNotes = drReader(oOrdinals.FieldCompanyOrderGroupNotes)
        If oOrdinals.FieldCompanyOrderGroupActive > -1 Then m_blnCompanyOrderGroupActive = drReader(oOrdinals.FieldCompanyOrderGroupActive)
    End Sub

    Protected Sub RaisePropertyChanged(strPropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(strPropertyName))
    End Sub

    ''' <summary>
    ''' Fills parameters by position and relies on CreateInsert adding the five parameters in this
    ''' same order. If either side is reordered, values of matching types (for example name and
    ''' notes) end up in the wrong columns.
    ''' </summary>
    Protected Sub SetParamsInsert(scCommand As SqlCommand)
        scCommand.Parameters(0).Value = m_gCompanyOrderGroupID
        scCommand.Parameters(1).Value = m_intSourceCompanyID
        scCommand.Parameters(2).Value = m_strCompanyOrderGroupName
        scCommand.Parameters(3).Value = m_strCompanyOrderGroupNotes
        scCommand.Parameters(4).Value = m_blnCompanyOrderGroupActive
    End Sub

    ''' <summary>
    ''' Uses the same positional contract with CreateUpdate. Index 0 is the key used in the WHERE
    ''' clause, even though it appears last in the SQL text.
    ''' </summary>
    Protected Sub SetParamsUpdate(scCommand As SqlCommand)
        scCommand.Parameters(0).Value = m_gCompanyOrderGroupID
        scCommand.Parameters(1).Value = m_intSourceCompanyID
        scCommand.Parameters(2).Value = m_strCompanyOrderGroupName
        scCommand.Parameters(3).Value = m_strCompanyOrderGroupNotes
        scCommand.Parameters(4).Value = m_blnCompanyOrderGroupActive
    End Sub

    Protected Sub SetParamsDelete(scCommand As SqlCommand)
        scCommand.Parameters(0).Value = m_gCompanyOrderGroupID
    End Sub

    ''' <summary>
    ''' Writes one row in the column order of CreateBulkMergeTable. Column 5 carries m_blnIsDirty
    ''' into [__MODIFIED__], which the MERGE reads to decide whether a matched row is updated.
    ''' </summary>
    Protected Sub SetRowMerge(drRow As DataRow)
        drRow(0) = m_gCompanyOrderGroupID
        drRow(1) = m_intSourceCompanyID
        drRow(2) = m_strCompanyOrderGroupName
        drRow(3) = m_strCompanyOrderGroupNotes
        drRow(4) = m_blnCompanyOrderGroupActive
        drRow(5) = m_blnIsDirty
    End Sub

    Protected Sub SetRowDelete(drRow As DataRow)
        drRow(0) = m_gCompanyOrderGroupID
    End Sub

    ''' <summary>
    ''' ExecuteScalar hands back COUNT(*) as an Object, which is converted to Integer on return.
    ''' </summary>
    Public Shared Function GetCount(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromScalar(scCommand)
        End Using
    End Function

    Public Shared Function LoadAll(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbSmsCompanyOrderGroup)
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when no row has that key. The key goes in as a typed UniqueIdentifier
    ''' parameter rather than in the SQL text.
    ''' </summary>
    Public Shared Function LoadByID(gCompanyOrderGroupID As System.Guid, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbSmsCompanyOrderGroup
        Using scCommand As SqlCommand = CreateSelect(New String() {"[CompanyOrderGroupID] = @CompanyOrderGroupID"}, New SqlParameter() {CreateParam("@CompanyOrderGroupID", SqlDbType.UniqueIdentifier, gCompanyOrderGroupID)}, Nothing, scConnection, stTransaction)
            Return LoadFromCommand(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' Inserts a new record, updates a dirty one, and does nothing for a stored, unchanged one. The
    ''' flags clear only after ExecuteNonQuery returns, so a command that throws leaves them set and
    ''' a later Save tries again.
    ''' </summary>
    Public Sub Save(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        If m_blnIsNew = True Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                scCommand.ExecuteNonQuery()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty = True Then
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                scCommand.ExecuteNonQuery()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Deletes only records already stored; a record still flagged new is skipped without
    ''' contacting the server. The flags keep their values after the delete.
    ''' </summary>
    Public Sub Delete(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        If m_blnIsNew = False Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                scCommand.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Uploads only new or dirty records, then merges with insert and update on and delete off, so
    ''' table rows missing from the list stay. For example, a list of three records (one new with an
    ''' unused key, one dirty, one clean) sends two rows and returns Inserted 1, Updated 1, Total 2.
    ''' </summary>
    Public Shared Function Save(lstRecords As List(Of DbSmsCompanyOrderGroup), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbSmsCompanyOrderGroup.Changes
        Dim lstSaveRecords As New LinkedList(Of DbSmsCompanyOrderGroup)

        For Each oRecord As DbSmsCompanyOrderGroup In lstRecords
            If oRecord.m_blnIsNew = True OrElse oRecord.m_blnIsDirty = True Then
                lstSaveRecords.AddLast(oRecord)
            End If
        Next

        ' An empty list still creates, fills and drops [#Source] and runs the MERGE, which then
        ' reports zero changes.
        Return BulkMerge(lstSaveRecords.ToArray, True, True, False, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Makes the table match the list. Every record is uploaded, missing keys are inserted, and
    ''' dirty matches are updated. With no partition fields, every table row whose key is not in the
    ''' list is deleted. For example, a table holding A, B and C synced with a list of A (dirty) and
    ''' D (new) gives Inserted 1, Updated 1, Deleted 2, Total 4. An empty list deletes every row.
    ''' </summary>
    Public Shared Function Sync(lstRecords As List(Of DbSmsCompanyOrderGroup), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
        Return BulkMerge(lstRecords.ToArray, True, True, True, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Returns the row count reported by the joined DELETE, so keys not found in the table are not
    ''' counted.
    ''' </summary>
    Public Shared Function Delete(lstRecords As List(Of DbSmsCompanyOrderGroup), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Runs the temp-table pipeline in a fixed order: create [#Source], bulk-copy the records,
    ''' MERGE, then drop [#Source] in Finally so the name is free for the next call on this
    ''' connection. If the CREATE itself throws, the Try is never entered and no drop is attempted.
    ''' </summary>
    Private Shared Function BulkMerge(atRecords() As DbSmsCompanyOrderGroup, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
        CreateMergeSourceTempTable(scConnection, stTransaction)

        Dim oChanges As Changes

        Try
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

            Using scCommand As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                oChanges = ProcessMerge(atRecords, scCommand, scConnection, stTransaction)
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' Reached only when the merge completed without an exception. Every uploaded record,
        ' including ones the MERGE left alone, is then marked stored and clean.
        For Each oRecord As DbSmsCompanyOrderGroup In atRecords
            oRecord.m_blnIsNew = False
            oRecord.m_blnIsDirty = False
        Next

        Return oChanges
    End Function

    ''' <summary>
    ''' Follows the same create, copy, run and drop sequence as BulkMerge, but [#Source] holds only
    ''' keys and the statement is a DELETE joined on them.
    ''' </summary>
    Private Shared Function BulkDelete(atRecords() As DbSmsCompanyOrderGroup, scConnection As SqlConnection, stTransaction As SqlTransaction) As Integer
        CreateDeleteSourceTempTable(scConnection, stTransaction)

        Dim oDataRow As DataRow
        Dim intDeleted As Integer

        Try
            Using dtRecords As DataTable = CreateBulkDeleteTable()
                For Each oRecord As DbSmsCompanyOrderGroup In atRecords
                    oDataRow = dtRecords.NewRow

                    oRecord.SetRowDelete(oDataRow)
                    dtRecords.Rows.Add(oDataRow)
                Next

                ' The bulk copy receives stTransaction so it runs inside the same transaction as
                ' the CREATE TABLE and the DELETE that follow.
                Using bcCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    bcCopy.DestinationTableName = "#Source"

                    ' Mapping by name sends the single key column to the matching [#Source]
                    ' column.
                    For Each dcColumn As DataColumn In dtRecords.Columns
                        bcCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next

                    bcCopy.WriteToServer(dtRecords)
                End Using
            End Using

            Using scCommand As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                intDeleted = scCommand.ExecuteNonQuery
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        Return intDeleted
    End Function

    ''' <summary>
    ''' Reads the rows the MERGE outputs, one per affected target row, and counts them by action.
    ''' $action yields upper-case INSERT, UPDATE or DELETE, which is why ToLower is applied; any
    ''' other text is ignored. For example, output rows INSERT, UPDATE, UPDATE give Inserted 1,
    ''' Updated 2, Deleted 0, Total 3.
    ''' </summary>
    Private Shared Function ProcessMerge(atRecords() As DbSmsCompanyOrderGroup, scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
        Dim intInserted As Integer
        Dim intUpdated As Integer
        Dim intDeleted As Integer

        Using drResults As SqlDataReader = scMerge.ExecuteReader
            Try
                While drResults.Read
                    Select Case CStr(drResults(0)).ToLower
                        Case "insert"
                            intInserted += 1

                        Case "update"
                            intUpdated += 1

                        Case "delete"
                            intDeleted += 1
                    End Select
                End While
            Finally
                ' Closing in Finally ends the reader even when a read throws; the Using block then
                ' disposes it.
                drResults.Close()
            End Try
        End Using

        Return New Changes(intInserted, intUpdated, intDeleted)
    End Function

    ''' <summary>
    ''' Builds an in-memory DataTable from every record passed in, then streams it into [#Source]
    ''' with one SqlBulkCopy call.
    ''' </summary>
    Private Shared Sub UploadMergeRecordsToTemp(atRecords() As DbSmsCompanyOrderGroup, scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim oDataRow As DataRow

        Using dtRecords As DataTable = CreateBulkMergeTable()
            For Each oRecord As DbSmsCompanyOrderGroup In atRecords
                oDataRow = dtRecords.NewRow

                oRecord.SetRowMerge(oDataRow)
                dtRecords.Rows.Add(oDataRow)
            Next

            Using bcCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                bcCopy.DestinationTableName = "#Source"

                ' Mapping by name lets the DataTable leave out [__RecordIndex__], so that IDENTITY
                ' column is filled by the server rather than the copy.
                For Each dcColumn As DataColumn In dtRecords.Columns
                    bcCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next

                bcCopy.WriteToServer(dtRecords)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' [__RecordIndex__] is an IDENTITY starting at 0 and stepping by 1, numbering rows as they are
    ''' inserted; the MERGE outputs it beside each action. [__MODIFIED__] is NOT NULL, so every
    ''' uploaded row must carry a flag, which SetRowMerge sets. The single-hash name makes this a
    ''' temp table private to the session, so a second CREATE on the same connection fails until the
    ''' table is dropped.
    ''' </summary>
    Protected Shared Sub CreateMergeSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim strSQL As String = "CREATE TABLE [#Source] ([CompanyOrderGroupID] UNIQUEIDENTIFIER, [SourceCompanyID] INT, [CompanyOrderGroupName] NVARCHAR(MAX), [CompanyOrderGroupNotes] NVARCHAR(MAX), [CompanyOrderGroupActive] BIT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Key-only layout of [#Source], used by the bulk delete paths.
    ''' </summary>
    Protected Shared Sub CreateDeleteSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim strSQL As String = "CREATE TABLE [#Source] ([CompanyOrderGroupID] UNIQUEIDENTIFIER)"

        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Called from the Finally blocks of the bulk paths, the async ones included, to free the
    ''' [#Source] name.
    ''' </summary>
    Protected Shared Sub DropSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim strSQL As String = "DROP TABLE [#Source]"

        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Column names must equal the [#Source] names because the bulk copy maps by name. The sixth
    ''' column is the modified flag that SetRowMerge fills from m_blnIsDirty.
    ''' </summary>
    Private Shared Function CreateBulkMergeTable() As DataTable
        Dim dtRecords As New DataTable("CompanyOrderGroups")

        With dtRecords.Columns
            .Add("CompanyOrderGroupID", GetType(Guid))
            .Add("SourceCompanyID", GetType(Integer))
            .Add("CompanyOrderGroupName", GetType(String))
            .Add("CompanyOrderGroupNotes", GetType(String))
            .Add("CompanyOrderGroupActive", GetType(Boolean))
            .Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
        End With

        Return dtRecords
    End Function

    Private Shared Function CreateBulkDeleteTable() As DataTable
        Dim dtRecords As New DataTable("CompanyOrderGroups")

        With dtRecords.Columns
            .Add("CompanyOrderGroupID", GetType(Guid))
        End With

        Return dtRecords
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query returns no rows.
    ''' </summary>
    Protected Shared Function LoadFromScalar(scCommand As SqlCommand) As Object
        Return scCommand.ExecuteScalar
    End Function

    ''' <summary>
    ''' Reads at most one row. Any further rows are ignored, and Nothing is returned when the result
    ''' is empty.
    ''' </summary>
    Protected Shared Function LoadFromCommand(scCommand As SqlCommand) As DbSmsCompanyOrderGroup
        Dim oRecord As DbSmsCompanyOrderGroup = Nothing

        Using drReader As SqlDataReader = scCommand.ExecuteReader
            Try
                If drReader.Read Then
                    oRecord = New DbSmsCompanyOrderGroup(drReader)
                End If
            Finally
                drReader.Close()
            End Try
        End Using

        Return oRecord
    End Function

    ''' <summary>
    ''' Returns an empty list, not Nothing, when the query finds no rows.
    ''' </summary>
    Protected Shared Function LoadFromCommandList(scCommand As SqlCommand) As List(Of DbSmsCompanyOrderGroup)
        Dim lstRecords As New List(Of DbSmsCompanyOrderGroup)

        Using drReader As SqlDataReader = scCommand.ExecuteReader
            Try
                While drReader.Read
                    lstRecords.Add(New DbSmsCompanyOrderGroup(drReader))
                End While
            Finally
                drReader.Close()
            End Try
        End Using

        Return lstRecords
    End Function

    ''' <summary>
    ''' The SQL type comes from sdtType instead of being inferred from objValue.
    ''' </summary>
    Protected Shared Function CreateParam(strName As String, sdtType As SqlDbType, objValue As Object) As SqlParameter
        Return New SqlParameter(strName, sdtType) With {
            .Value = objValue
        }
    End Function

    Protected Shared Function CreateCount(astrWhere As String(), aspParams As SqlParameter(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strSQL As String

        strSQL = "SELECT COUNT(*)" & vbCrLf &
                 "FROM [CompanyOrderGroups]"

        If Not astrWhere Is Nothing AndAlso astrWhere.Length > 0 Then
            strSQL = strSQL & vbCrLf &
                     "WHERE (" & String.Join(")" & vbCrLf &
                     "AND (", astrWhere) & ")"
        End If

        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }

        If Not aspParams Is Nothing AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)

        Return scCommand
    End Function

    ''' <summary>
    ''' Calls the full overload with a limit of -1, meaning no TOP clause.
    ''' </summary>
    Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), astrSort As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Any negative limit leaves out TOP; 0 gives TOP (0), which returns no rows, and 5 gives
    ''' SELECT TOP (5). The fixed column order here is what the positional reader constructor
    ''' expects. Sort terms are joined with commas, for example "[CompanyOrderGroupName],
    ''' [SourceCompanyID] DESC".
    ''' </summary>
    Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), astrSort As String(), intLimit As Integer, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strSQL As String

        If intLimit < 0 Then
            strSQL = "SELECT "
        Else
            strSQL = "SELECT TOP (" & intLimit & ") "
        End If

        strSQL = strSQL & "[CompanyOrderGroupID], [SourceCompanyID], [CompanyOrderGroupName], [CompanyOrderGroupNotes], [CompanyOrderGroupActive]" & vbCrLf &
                 "FROM [CompanyOrderGroups]"

        If Not astrWhere Is Nothing AndAlso astrWhere.Length > 0 Then
            strSQL = strSQL & vbCrLf &
                     "WHERE (" & String.Join(")" & vbCrLf &
                     "AND (", astrWhere) & ")"
        End If

        If Not astrSort Is Nothing AndAlso astrSort.Length > 0 Then
            strSQL = strSQL & vbCrLf &
                     "ORDER BY " & String.Join(", ", astrSort)
        End If

        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }

        If Not aspParams Is Nothing AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)

        Return scCommand
    End Function

    ''' <summary>
    ''' Adds parameters in the order SetParamsInsert fills them by index. The NVarChar parameters
    ''' have no size, so each value's own length is used.
    ''' </summary>
    Private Shared Function CreateInsert(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strSQL As String = "INSERT INTO [CompanyOrderGroups] ([CompanyOrderGroupID], [SourceCompanyID], [CompanyOrderGroupName], [CompanyOrderGroupNotes], [CompanyOrderGroupActive])" & vbCrLf &
                                "VALUES (@CompanyOrderGroupID, @SourceCompanyID, @CompanyOrderGroupName, @CompanyOrderGroupNotes, @CompanyOrderGroupActive)"
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }

        scCommand.Parameters.Add("@CompanyOrderGroupID", SqlDbType.UniqueIdentifier)
        scCommand.Parameters.Add("@SourceCompanyID", SqlDbType.Int)
        scCommand.Parameters.Add("@CompanyOrderGroupName", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@CompanyOrderGroupNotes", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@CompanyOrderGroupActive", SqlDbType.Bit)

        Return scCommand
    End Function

    ''' <summary>
    ''' Rewrites every non-key column, changed or not, on the row found by its key.
    ''' </summary>
    Private Shared Function CreateUpdate(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strSQL As String = "UPDATE [CompanyOrderGroups]" & vbCrLf &
                                "SET [SourceCompanyID] = @SourceCompanyID, [CompanyOrderGroupName] = @CompanyOrderGroupName, [CompanyOrderGroupNotes] = @CompanyOrderGroupNotes, [CompanyOrderGroupActive] = @CompanyOrderGroupActive" & vbCrLf &
                                "WHERE ([CompanyOrderGroupID] = @CompanyOrderGroupID)"
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }

        scCommand.Parameters.Add("@CompanyOrderGroupID", SqlDbType.UniqueIdentifier)
        scCommand.Parameters.Add("@SourceCompanyID", SqlDbType.Int)
        scCommand.Parameters.Add("@CompanyOrderGroupName", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@CompanyOrderGroupNotes", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@CompanyOrderGroupActive", SqlDbType.Bit)

        Return scCommand
    End Function

    ''' <summary>
    ''' SetParamsDelete fills the one key parameter.
    ''' </summary>
    Private Shared Function CreateDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strSQL As String = "DELETE FROM [CompanyOrderGroups]" & vbCrLf &
                                "WHERE [CompanyOrderGroupID] = @CompanyOrderGroupID"
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }

        scCommand.Parameters.Add("@CompanyOrderGroupID", SqlDbType.UniqueIdentifier)

        Return scCommand
    End Function

    ''' <summary>
    ''' Builds one batch: declare a table variable, MERGE [#Source] into [CompanyOrderGroups],
    ''' record each action with its source row index in the variable, then SELECT that variable for
    ''' ProcessMerge. Keys match when they are equal or when both are NULL. The three flags add
    ''' their WHEN clauses independently, and every caller shown passes Nothing for
    ''' astrPartitionFields.
    ''' </summary>
    Private Shared Function CreateBulkMerge(blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, astrPartitionFields As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strSQL As String
        Dim scCommand As SqlCommand

        strSQL = "DECLARE @Output TABLE([__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbCrLf &
                 "MERGE INTO [CompanyOrderGroups] AS d" & vbCrLf &
                 "USING [#Source] AS s" & vbCrLf &
                 "ON (((d.[CompanyOrderGroupID] IS NOT NULL AND s.[CompanyOrderGroupID] IS NOT NULL AND d.[CompanyOrderGroupID] = s.[CompanyOrderGroupID]) OR (d.[CompanyOrderGroupID] IS NULL AND s.[CompanyOrderGroupID] IS NULL)))" & vbCrLf

        ' Partition fields narrow the match to rows that are equal on each listed column. For
        ' example, {"SourceCompanyID"} adds AND (d.[SourceCompanyID] = s.[SourceCompanyID]).
        If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
            strSQL = strSQL &
                "AND (" & String.Join(") AND (", (From strField In astrPartitionFields Select "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray) & ")" & vbCrLf
        End If

        If blnInsert Then
            strSQL = strSQL &
                "WHEN NOT MATCHED BY TARGET" & vbCrLf &
                "    THEN INSERT ([CompanyOrderGroupID], [SourceCompanyID], [CompanyOrderGroupName], [CompanyOrderGroupNotes], [CompanyOrderGroupActive])" & vbCrLf &
                "    VALUES (s.[CompanyOrderGroupID], s.[SourceCompanyID], s.[CompanyOrderGroupName], s.[CompanyOrderGroupNotes], s.[CompanyOrderGroupActive])" & vbCrLf
        End If

        ' With partition fields, deletion is limited to target rows whose listed columns equal
        ' @-parameters named after each field (@SourceCompanyID in the example above). Without
        ' them, every target row that has no source match is deleted.
        If blnDelete Then
            If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
                strSQL = strSQL &
                    "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", (From strField In astrPartitionFields Select "d." & EscapeSqlName(strField) & " = @" & strField).ToArray) & ")" & vbCrLf
            Else
                strSQL = strSQL &
                "WHEN NOT MATCHED BY SOURCE" & vbCrLf
            End If

            strSQL = strSQL &
                    "    THEN DELETE" & vbCrLf
        End If

        ' [__MODIFIED__] is left unqualified because only [#Source] has that column. A matched row
        ' whose flag is 0 produces no action and no output row.
        If blnUpdate Then
            strSQL = strSQL &
                "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbCrLf &
                "    THEN UPDATE SET d.[SourceCompanyID] = s.[SourceCompanyID], d.[CompanyOrderGroupName] = s.[CompanyOrderGroupName], d.[CompanyOrderGroupNotes] = s.[CompanyOrderGroupNotes], d.[CompanyOrderGroupActive] = s.[CompanyOrderGroupActive]" & vbCrLf
        End If

        ' Sending OUTPUT into a table variable and then selecting from it returns a single result
        ' set. Deleted rows have no source row, so their [__RecordIndex__] comes back NULL.
        strSQL = strSQL &
                 "OUTPUT $action, s.[__RecordIndex__] INTO @Output;" & vbCrLf &
                 "SELECT * FROM @Output"

        scCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }

        Return scCommand
    End Function

    ''' <summary>
    ''' Uses the same key match as the MERGE, NULL to NULL included. ExecuteNonQuery then returns
    ''' the number of table rows removed.
    ''' </summary>
    Private Shared Function CreateBulkDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strSQL As String = "DELETE d" & vbCrLf &
                               "FROM [CompanyOrderGroups] d" & vbCrLf &
                               "INNER JOIN [#Source] s ON (((d.[CompanyOrderGroupID] IS NOT NULL AND s.[CompanyOrderGroupID] IS NOT NULL AND d.[CompanyOrderGroupID] = s.[CompanyOrderGroupID]) OR (d.[CompanyOrderGroupID] IS NULL AND s.[CompanyOrderGroupID] IS NULL)))"
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }

        Return scCommand
    End Function

    ''' <summary>
    ''' Brackets a name and doubles any closing bracket, so a]b becomes [a]]b].
    ''' </summary>
    Private Shared Function EscapeSqlName(strName As String) As String
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' The filter is a fixed literal, so no parameters are needed.
    ''' </summary>
    Public Shared Function LoadAllActive(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbSmsCompanyOrderGroup)
        Using scCommand As SqlCommand = CreateSelect(New String() {"[CompanyOrderGroupActive] = 1"}, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function

#Region "Async"

    ''' <summary>
    ''' Same as GetCount, but awaits ExecuteScalarAsync.
    ''' </summary>
    Public Shared Async Function GetCountAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromScalarAsync(scCommand)
        End Using
    End Function

    Public Shared Async Function LoadAllAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsCompanyOrderGroup))
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function

    Public Shared Async Function LoadByIDAsync(gCompanyOrderGroupID As System.Guid, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsCompanyOrderGroup)
        Using scCommand As SqlCommand = CreateSelect(New String() {"[CompanyOrderGroupID] = @CompanyOrderGroupID"}, New SqlParameter() {CreateParam("@CompanyOrderGroupID", SqlDbType.UniqueIdentifier, gCompanyOrderGroupID)}, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandAsync(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' Makes the same insert or update choice as Save. The flags clear only after the awaited
    ''' command completes.
    ''' </summary>
    Public Async Function SaveAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
        If m_blnIsNew = True Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                Await scCommand.ExecuteNonQueryAsync
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty = True Then
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                Await scCommand.ExecuteNonQueryAsync
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Function

    ''' <summary>
    ''' Like Delete, skips records still flagged new and leaves the flags unchanged.
    ''' </summary>
    Public Async Function DeleteAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
        If m_blnIsNew = False Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                Await scCommand.ExecuteNonQueryAsync
            End Using
        End If
    End Function

    ''' <summary>
    ''' Uses the same new-or-dirty filter and merge options as the synchronous bulk Save.
    ''' </summary>
    Public Shared Async Function SaveAsync(lstRecords As List(Of DbSmsCompanyOrderGroup), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsCompanyOrderGroup.Changes)
        Dim lstSaveRecords As New LinkedList(Of DbSmsCompanyOrderGroup)

        For Each oRecord As DbSmsCompanyOrderGroup In lstRecords
            If oRecord.m_blnIsNew = True OrElse oRecord.m_blnIsDirty = True Then
                lstSaveRecords.AddLast(oRecord)
            End If
        Next

        Return Await BulkMergeAsync(lstSaveRecords.ToArray, True, True, False, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Has the same semantics as Sync, including deleting every table row whose key is not in the
    ''' list.
    ''' </summary>
    Public Shared Async Function SyncAsync(lstRecords As List(Of DbSmsCompanyOrderGroup), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        Return Await BulkMergeAsync(lstRecords.ToArray, True, True, True, scConnection, stTransaction)
    End Function

    Public Shared Async Function DeleteAsync(lstRecords As List(Of DbSmsCompanyOrderGroup), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Awaits the create, upload and merge steps, but the Finally drops [#Source] with the
    ''' synchronous DropSourceTempTable, which blocks for that one command. Flags are reset only
    ''' after a merge that completes without an exception.
    ''' </summary>
    Private Shared Async Function BulkMergeAsync(atRecords() As DbSmsCompanyOrderGroup, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)
        Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)

        Dim oChanges As Changes

        Try
            Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)

            Using scCommand As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                oChanges = Await ProcessMergeAsync(atRecords, scCommand, scConnection, stTransaction)
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        For Each oRecord As DbSmsCompanyOrderGroup In atRecords
            oRecord.m_blnIsNew = False
            oRecord.m_blnIsDirty = False
        Next

        Return oChanges
    End Function

    ''' <summary>
    ''' Mirrors BulkDelete. The key upload uses the blocking WriteToServer, while the DELETE is
    ''' awaited.
    ''' </summary>
    Private Shared Async Function BulkDeleteAsync(atRecords() As DbSmsCompanyOrderGroup, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Integer)
        Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)

        Dim oDataRow As DataRow
        Dim intDeleted As Integer

        Try
            Using dtRecords As DataTable = CreateBulkDeleteTable()
                For Each oRecord As DbSmsCompanyOrderGroup In atRecords
                    oDataRow = dtRecords.NewRow

                    oRecord.SetRowDelete(oDataRow)
                    dtRecords.Rows.Add(oDataRow)
                Next

                Using bcCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    bcCopy.DestinationTableName = "#Source"

                    For Each dcColumn As DataColumn In dtRecords.Columns
                        bcCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next

                    bcCopy.WriteToServer(dtRecords)
                End Using
            End Using

            Using scCommand As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                intDeleted = Await scCommand.ExecuteNonQueryAsync
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        Return intDeleted
    End Function

    ''' <summary>
    ''' Counts actions the same way as ProcessMerge, awaiting each row read.
    ''' </summary>
    Private Shared Async Function ProcessMergeAsync(atRecords() As DbSmsCompanyOrderGroup, scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)
        Dim intInserted As Integer
        Dim intUpdated As Integer
        Dim intDeleted As Integer

        Using drResults As SqlDataReader = Await scMerge.ExecuteReaderAsync
            Try
                While Await drResults.ReadAsync
                    Select Case CStr(drResults(0)).ToLower
                        Case "insert"
                            intInserted += 1

                        Case "update"
                            intUpdated += 1

                        Case "delete"
                            intDeleted += 1
                    End Select
                End While
            Finally
                drResults.Close()
            End Try
        End Using

        Return New Changes(intInserted, intUpdated, intDeleted)
    End Function

    ''' <summary>
    ''' Mirrors UploadMergeRecordsToTemp but awaits WriteToServerAsync.
    ''' </summary>
    Private Shared Async Function UploadMergeRecordsToTempAsync(atRecords() As DbSmsCompanyOrderGroup, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        Dim oDataRow As DataRow

        Using dtRecords As DataTable = CreateBulkMergeTable()
            For Each oRecord As DbSmsCompanyOrderGroup In atRecords
                oDataRow = dtRecords.NewRow

                oRecord.SetRowMerge(oDataRow)
                dtRecords.Rows.Add(oDataRow)
            Next

            Using bcCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                bcCopy.DestinationTableName = "#Source"

                For Each dcColumn As DataColumn In dtRecords.Columns
                    bcCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next

                Await bcCopy.WriteToServerAsync(dtRecords)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Must create the same [#Source] layout as CreateMergeSourceTempTable, because both feed the
    ''' one MERGE text from CreateBulkMerge.
    ''' </summary>
    Protected Shared Async Function CreateMergeSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        Dim strSQL As String = "CREATE TABLE [#Source] ([CompanyOrderGroupID] UNIQUEIDENTIFIER, [SourceCompanyID] INT, [CompanyOrderGroupName] NVARCHAR(MAX), [CompanyOrderGroupNotes] NVARCHAR(MAX), [CompanyOrderGroupActive] BIT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            Await scCommand.ExecuteNonQueryAsync
        End Using
    End Function

    Protected Shared Async Function CreateDeleteSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        Dim strSQL As String = "CREATE TABLE [#Source] ([CompanyOrderGroupID] UNIQUEIDENTIFIER)"

        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            Await scCommand.ExecuteNonQueryAsync
        End Using
    End Function

    Protected Shared Async Function DropSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        Dim strSQL As String = "DROP TABLE [#Source]"

        Using scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            Await scCommand.ExecuteNonQueryAsync
        End Using
    End Function

    Protected Shared Async Function LoadFromScalarAsync(scCommand As SqlCommand) As Task(Of Object)
        Return Await scCommand.ExecuteScalarAsync
    End Function

    ''' <summary>
    ''' Returns Nothing when the awaited read finds no row.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandAsync(scCommand As SqlCommand) As Task(Of DbSmsCompanyOrderGroup)
        Dim oRecord As DbSmsCompanyOrderGroup = Nothing

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync
            Try
                If Await drReader.ReadAsync Then
                    oRecord = New DbSmsCompanyOrderGroup(drReader)
                End If
            Finally
                drReader.Close()
            End Try
        End Using

        Return oRecord
    End Function

    ''' <summary>
    ''' Returns an empty list when the awaited reads find no rows.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandListAsync(scCommand As SqlCommand) As Task(Of List(Of DbSmsCompanyOrderGroup))
        Dim lstRecords As New List(Of DbSmsCompanyOrderGroup)

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync
            Try
                While Await drReader.ReadAsync
                    lstRecords.Add(New DbSmsCompanyOrderGroup(drReader))
                End While
            Finally
                drReader.Close()
            End Try
        End Using

        Return lstRecords
    End Function

    Public Shared Async Function LoadAllActiveAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsCompanyOrderGroup))
        Using scCommand As SqlCommand = CreateSelect(New String() {"[CompanyOrderGroupActive] = 1"}, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function

#End Region

    ''' <summary>
    ''' Resolves column positions by name once per reader, so the Ordinals constructor can read rows
    ''' whose columns come in any order or carry a prefix.
    ''' </summary>
    Public NotInheritable Class Ordinals
        Public FieldCompanyOrderGroupID As Integer
        Public FieldSourceCompanyID As Integer
        Public FieldCompanyOrderGroupName As Integer
        Public FieldCompanyOrderGroupNotes As Integer
        Public FieldCompanyOrderGroupActive As Integer

        Public Sub New(drReader As SqlDataReader, Optional strFieldPrefix As String = Nothing)
            Dim lstFieldNames As New List(Of String)

            ' Column names are lowercased so the lookup ignores case. The prefix itself is not
            ' lowercased, so it has to be given in lower case; for example, prefix "cog_" finds a
            ' column named COG_CompanyOrderGroupID.
            For intColumnIndex As Integer = 0 To drReader.FieldCount - 1
                lstFieldNames.Add(drReader.GetName(intColumnIndex).ToLower)
            Next

            ' IndexOf gives -1 when the column is absent and the first position when a name
            ' appears twice.
            FieldCompanyOrderGroupID = lstFieldNames.IndexOf((If(strFieldPrefix, String.Empty) & "companyordergroupid"))
            FieldSourceCompanyID = lstFieldNames.IndexOf((If(strFieldPrefix, String.Empty) & "sourcecompanyid"))
            FieldCompanyOrderGroupName = lstFieldNames.IndexOf((If(strFieldPrefix, String.Empty) & "companyordergroupname"))
            FieldCompanyOrderGroupNotes = lstFieldNames.IndexOf((If(strFieldPrefix, String.Empty) & "companyordergroupnotes"))
            FieldCompanyOrderGroupActive = lstFieldNames.IndexOf((If(strFieldPrefix, String.Empty) & "companyordergroupactive"))
        End Sub
    End Class

    ''' <summary>
    ''' Holds the counts from one MERGE. Total is their sum, so 2 inserted, 1 updated and 0 deleted
    ''' gives a Total of 3.
    ''' </summary>
    Public Structure Changes
        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer

        Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
            Total = intInserted + intUpdated + intDeleted
            Inserted = intInserted
            Updated = intUpdated
            Deleted = intDeleted
        End Sub
    End Structure
End Class

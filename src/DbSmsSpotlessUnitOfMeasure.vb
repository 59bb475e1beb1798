Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Data Class for the Sms Spotless UnitOfMeasure Table
''' </summary>
''' <Date>Thursday, December 12, 2024</Date>
Friend Class DbSmsSpotlessUnitOfMeasure
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Raised only by the three property setters when a value actually changes. The reader
    ''' constructors write the fields directly, so loading a record raises no events.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ' SQL Command TimeOut in Seconds
    Public Const SQLTIMEOUT As Integer = 30000
    ''' <summary>
    ''' This name must match the [__MODIFIED__] column in CreateMergeSourceTempTable and
    ''' CreateMergeSourceTempTableAsync. The MERGE update clause filters on it by name.
    ''' </summary>
    Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

    ' Contains a list of escaped Table field names for use in SELECT statements.
    ' this is the order that fields should be listed in select statements
    Public Shared ReadOnly EscapedSelectFields() As String = {"[SpotlessUnitOfMeasureID]", "[SmsUom]", "[SpotlessUom]"}

    ' Local Field Variables
    Private m_intSpotlessUnitOfMeasureID As Integer
    ''' <summary>
    ''' A NULL in the database cannot be loaded into this field. The reader constructors cast
    ''' with CType, which throws on DBNull instead of giving Nothing.
    ''' </summary>
    Private m_strSmsUom As String
    Private m_strSpotlessUom As String

    ''' <summary>
    ''' True only for instances made with the parameterless constructor. It is cleared after a
    ''' successful insert through Save, SaveAsync or a bulk merge.
    ''' </summary>
    Private m_blnIsNew As Boolean
    Private m_blnIsDirty As Boolean

    ''' <summary>
    ''' The unique identifier of the Sms UnitOfMeasure.
    ''' </summary>
    ''' <value>The SpotlessUnitOfMeasureID.</value>
    ''' <returns>The SpotlessUnitOfMeasureID.</returns>
    Public Property SpotlessUnitOfMeasureID As Integer
        Get
            Return m_intSpotlessUnitOfMeasureID
        End Get
        Set(value As Integer)
            ' Integer values are boxed here and compared by value, so assigning the same ID
            ' again raises no event.
            If Not Object.Equals(m_intSpotlessUnitOfMeasureID, value) Then
                m_intSpotlessUnitOfMeasureID = value
                ' The ID setter does not touch m_blnIsDirty. Save and the merge assign the
                ' generated ID through this property, and that assignment must not count as a
                ' change waiting to be sent.
                RaisePropertyChanged("SpotlessUnitOfMeasureID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Sms UnitOfMeasure
    ''' </summary>
    ''' <value>The SmsUom.</value>
    ''' <returns>The SmsUom.</returns>
    Public Property SmsUom As String
        Get
            Return m_strSmsUom
        End Get
        Set(value As String)
            ' Object.Equals compares string contents and treats Nothing and "" as different.
            ' Setting "" over Nothing therefore marks the record dirty.
            If Not Object.Equals(m_strSmsUom, value) Then
                m_strSmsUom = value
                m_blnIsDirty = True
                RaisePropertyChanged("SmsUom")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Spotless UnitOfMeasure
    ''' </summary>
    ''' <value>The SpotlessUom.</value>
    ''' <returns>The SpotlessUom.</returns>
    Public Property SpotlessUom As String
        Get
            Return m_strSpotlessUom
        End Get
        Set(value As String)
            If Not Object.Equals(m_strSpotlessUom, value) Then
                m_strSpotlessUom = value
                m_blnIsDirty = True
                RaisePropertyChanged("SpotlessUom")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Creates a new, empty instance
    ''' </summary>
    Public Sub New()
        ' The ID stays 0 until the first insert. The bulk MERGE treats a source ID of 0 as
        ' unmatched, unless a table row actually has ID 0.
        m_blnIsNew = True
    End Sub
    ''' <summary>
    ''' Creates a new instance from a SqlDataReader
    ''' </summary>
    ''' <param name="drReader">SqlDataReader containing all output fields in the order listed in the the EscapedSelectFields array.</param>
    Protected Sub New(ByVal drReader As SqlDataReader)
        m_intSpotlessUnitOfMeasureID = CType(drReader(0), Integer)
        m_strSmsUom = CType(drReader(1), String)
        m_strSpotlessUom = CType(drReader(2), String)
    End Sub
    ''' <summary>
    ''' Creates a new instance from a SqlDataReader
    ''' </summary>
    ''' <param name="drReader">SqlDataReader containing all or a subset of fields in the table definition</param>
    ''' <param name="oOrdinals">A sealed class containing the column ordinal positions indexed by column name.</param>
    Public Sub New(ByVal drReader As SqlDataReader, ByVal oOrdinals As DbSmsSpotlessUnitOfMeasure.Ordinals)
        ' An ordinal of -1 means the column is absent from the reader, and that field keeps
        ' its default (0 or Nothing).
        If (oOrdinals.FieldSpotlessUnitOfMeasureID > -1) Then m_intSpotlessUnitOfMeasureID = CType(drReader(oOrdinals.FieldSpotlessUnitOfMeasureID), Integer)
        If (oOrdinals.FieldSmsUom > -1) Then m_strSmsUom = CType(drReader(oOrdinals.FieldSmsUom), String)
        If (oOrdinals.FieldSpotlessUom > -1) Then m_strSpotlessUom = CType(drReader(oOrdinals.FieldSpotlessUom), String)
    End Sub

    ''' <summary>
    ''' Pass the exact property name. Bindings match on this string.
    ''' </summary>
    Protected Sub RaisePropertyChanged(strPropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(strPropertyName))
    End Sub

#Region "SQL Insert, Update, Delete"

    ''' <summary>
    ''' Set parameters for INSERT command
    ''' </summary>
    ''' <param name="scCommand">INSERT SqlCommand object to update</param>
    Protected Sub SetParamsInsert(ByVal scCommand As SqlCommand)
        scCommand.Parameters(0).Value = m_strSmsUom
        scCommand.Parameters(1).Value = m_strSpotlessUom
    End Sub
    ''' <summary>
    ''' Set parameters for UPDATE command
    ''' </summary>
    ''' <param name="scCommand">UPDATE SqlCommand object to update</param>
    Protected Sub SetParamsUpdate(ByVal scCommand As SqlCommand)
        ' Indexes follow the order of Parameters.Add in CreateUpdate, where the key is added
        ' first.
        scCommand.Parameters(0).Value = m_intSpotlessUnitOfMeasureID
        scCommand.Parameters(1).Value = m_strSmsUom
        scCommand.Parameters(2).Value = m_strSpotlessUom
    End Sub
    ''' <summary>
    ''' Set parameters for DELETE command
    ''' </summary>
    ''' <param name="scCommand">DELETE SqlCommand object to update</param>
    Protected Sub SetParamsDelete(ByVal scCommand As SqlCommand)
        ' The only parameter of CreateDelete's command.
        scCommand.Parameters(0).Value = m_intSpotlessUnitOfMeasureID
    End Sub

#End Region

#Region "Bulk Update Table Field Setter"

    ''' <summary>
    ''' Set fields in DataRow for a Bulk Merge
    ''' </summary>
    ''' <param name="drRow">DataRow to populate</param>
    Protected Sub SetRowMerge(ByVal drRow As DataRow)
        drRow(0) = m_intSpotlessUnitOfMeasureID
        drRow(1) = m_strSmsUom
        drRow(2) = m_strSpotlessUom
        ' Only the UPDATE branch of the MERGE reads this flag. New rows are inserted whatever
        ' its value.
        drRow(3) = m_blnIsDirty
    End Sub
    ''' <summary>
    ''' Set fields in DataRow for a Bulk Delete
    ''' </summary>
    ''' <param name="drRow">DataRow to populate</param>
    Protected Sub SetRowDelete(ByVal drRow As DataRow)
        ' Only the key goes to the delete temp table.
        drRow(0) = m_intSpotlessUnitOfMeasureID
    End Sub

#End Region

#Region "Class Level Table Read Methods"

    ''' <summary>
    ''' Get a row count for the table SpotlessUnitOfMeasure.
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the select command will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>An integer representing the total number of records in this table.</returns>
    Public Shared Function GetCount(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer
        ' Passing Nothing for both criteria and parameters gives an unfiltered COUNT(*).
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            ' COUNT(*) returns an int, so the scalar converts directly.
            Return CInt(LoadFromScalar(scCommand))
        End Using
    End Function
    ''' <summary>
    ''' Load an array of DbSmsSpotlessUnitOfMeasure objects for every record in the table SpotlessUnitOfMeasure.
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the select command will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A typed List of DbSmsSpotlessUnitOfMeasure objects for all of the records and fields in the table definition of SpotlessUnitOfMeasure</returns>
    Public Shared Function LoadAll(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As List(Of DbSmsSpotlessUnitOfMeasure)
        ' There is no ORDER BY, so the list comes back in whatever order the server returns.
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function
    ''' <summary>
    ''' Load a the single DbSmsSpotlessUnitOfMeasure object for all of fields that match the primary key for 
    ''' the SpotlessUnitOfMeasure table.
    ''' </summary>
    ''' <param name="intSpotlessUnitOfMeasureID">SpotlessUnitOfMeasureID</param>
    ''' <param name="scConnection">A valid SQL Connection object that the select command will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A fully populated DbSmsSpotlessUnitOfMeasure object for all fields filtered by the Primary Key defined for this table.</returns>
    Public Shared Function LoadByID(intSpotlessUnitOfMeasureID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As DbSmsSpotlessUnitOfMeasure
        ' Filters on the primary key only. LoadFromCommand returns Nothing when no row
        ' matches.
        Using scCommand As SqlCommand = CreateSelect(New String() {"[SpotlessUnitOfMeasureID] = @SpotlessUnitOfMeasureID"}, New SqlParameter() {CreateParam("@SpotlessUnitOfMeasureID", SqlDbType.Int, intSpotlessUnitOfMeasureID)}, Nothing, scConnection, stTransaction)
            Return LoadFromCommand(scCommand)
        End Using
    End Function


#End Region

#Region "Class Level Save Methods"

    ''' <summary>
    ''' Insert or Update this object as appropriate. If this object has not been loaded from or saved to 
    ''' the database, an SQL Insert will be executed, otherwise an Update statement will be executed 
    ''' when the object has been modified.
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that either the Insert or Update command will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    Public Sub Save(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)
        ' A new record is always inserted, whether or not it is dirty. An existing record that
        ' is not dirty sends no command at all.
        If m_blnIsNew Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                ' The scalar is the first column of the first row of "SELECT * FROM @Output",
                ' which is the generated ID.
                Me.SpotlessUnitOfMeasureID = CInt(scCommand.ExecuteScalar())
                m_blnIsNew = False
                ' Cleared after the ID is assigned, so the record is left clean and no longer
                ' new.
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                scCommand.ExecuteNonQuery()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Sub

    ''' <summary>
    '''  This method executes the Delete SqlCommand.
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the delete command will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    Public Sub Delete(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)
        ' A new record has no row yet, so nothing is sent. The flags are not changed
        ' afterwards, and a later Save on this object sends an UPDATE.
        If Not m_blnIsNew Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                scCommand.ExecuteNonQuery()
            End Using
        End If
    End Sub

#End Region

#Region "Bulk Save, Sync and Delete Methods"

    ''' <summary>
    ''' Update a list of existing DbSmsSpotlessUnitOfMeasure records in a single transaction, inserting the 
    ''' records that don't have a SpotlessUnitOfMeasureID, Updating existing records if 
    ''' they have been previously loaded from the database and then changed, and leaving records that have not been 
    ''' modified unchanged. This method is more efficient than calling Save for each record because a single 
    ''' transaction is only created once. 
    ''' </summary>
    ''' <param name="lstRecords">A List(Of DbSmsSpotlessUnitOfMeasure) containing existing DbSmsSpotlessUnitOfMeasure that need to be Added or Updated in the database.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the updates will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A Struct containing the total number of records modified, inserted, updated or deleted in the database.</returns>
    Public Shared Function Save(ByVal lstRecords As List(Of DbSmsSpotlessUnitOfMeasure), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes
        ' Only new or dirty records are sent. The merge runs with delete off, so rows not in
        ' the list are left alone.
        Dim llChangedRecords As New LinkedList(Of DbSmsSpotlessUnitOfMeasure)

        For Each toRecord As DbSmsSpotlessUnitOfMeasure In lstRecords
            If toRecord.m_blnIsNew OrElse toRecord.m_blnIsDirty Then
                llChangedRecords.AddLast(toRecord)
            End If
        Next

        ' The merge still runs when nothing changed, creating and dropping the temp table, and
        ' returns all-zero counts. Record indexes in the merge output refer to positions in
        ' this filtered array.
        Return BulkMerge(llChangedRecords.ToArray(), True, True, False, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Synchronize the table SpotlessUnitOfMeasure with the passed List(Of DbSmsSpotlessUnitOfMeasure) by Inserting, 
    ''' Updating and Deleting records as required in a single transaction. 
    ''' This method first creates a temporary table in the database, and then writes all of the records 
    ''' into that table. 
    ''' This method then executes as many as three SQL Statements depending on which Boolean parameters
    ''' are passed with a value of True. If all three parameters are passed with a value of True, then 
    ''' this method will:
    ''' 1. INSERT all of the records in the temp table that do not exist in the SpotlessUnitOfMeasure table.
    ''' 2. UPDATE all of the modified records in the temp table that do exist in the SpotlessUnitOfMeasure table.
    ''' 3. DELETE all of the records that exist in the SpotlessUnitOfMeasure table, but do not exist in the temporary table.
    ''' </summary>
    ''' <param name="lstRecords">A List(Of DbSmsSpotlessUnitOfMeasure) containing records that should be the only records in the table.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the synchronizing commands will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A struct containing the total number of records modified, inserted, updated or deleted in the database.</returns>
    Public Shared Function Sync(ByVal lstRecords As List(Of DbSmsSpotlessUnitOfMeasure), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes
        ' Every record is sent, modified or not, because any table row missing from the source
        ' gets deleted. An empty list therefore deletes every row in the table.
        Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Delete all of the records in the database that match the Primary Keys of the passed objects.
    ''' </summary>
    ''' <param name="lstRecords">A List(Of DbSmsSpotlessUnitOfMeasure) containing records that need to be deleted.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the deletion command will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>An integer Value represent the number of records deleted in the database.</returns>
    Public Shared Function Delete(ByVal lstRecords As List(Of DbSmsSpotlessUnitOfMeasure), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer
        Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)
    End Function

#End Region

#Region "Private/Shared Methods and Struct for Bulk Merge and Delete"

    ''' <summary>
    ''' Execute a MERGE FROM statement either updating records when the PK matches, or inserting records 
    ''' when the PK is not present, or even deleting records that do exist in the Table but are not 
    ''' present in the passed list.
    ''' </summary>
    ''' <param name="atRecords">An array of DbSmsSpotlessUnitOfMeasure containing at least one record.</param>
    ''' <param name="blnInsert">A boolean value that determines if this merge operation can INSERT new records.</param>
    ''' <param name="blnUpdate">A boolean value that determines if this merge operation can UPDATE modified records.</param>
    ''' <param name="blnDelete">A boolean value that determines if this merge operation can DELETE unmatched records.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the updates will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A Struct containing the total number of records modified, inserted, updated or deleted in the database.</returns>
    Private Shared Function BulkMerge(atRecords() As DbSmsSpotlessUnitOfMeasure, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes
        ' Reused below to clear the flags once the merge has succeeded.
        Dim toRecord As DbSmsSpotlessUnitOfMeasure
        Dim tuChanges As Changes

        ' Created before the Try, so a failed CREATE does not go on to drop a table that does
        ' not exist.
        CreateMergeSourceTempTable(scConnection, stTransaction)

        Try
            ' The upload must finish before the MERGE, which reads [#Source].
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)
            Using scCommand As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                tuChanges = ProcessMerge(atRecords, scCommand, scConnection, stTransaction)
            End Using
        Finally
            ' Dropped even when the upload or the merge fails. A later bulk call on the same
            ' connection creates [#Source] again and would fail if it still existed.
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' Reached only when the merge succeeded. After an exception the records keep their
        ' flags, so a repeat call sends them again.
        For Each toRecord In atRecords
            toRecord.m_blnIsNew = False
            toRecord.m_blnIsDirty = False
        Next

        Return tuChanges
    End Function


    ''' <summary>
    ''' Execute a DELETE FROM statement for the specified primary key values.
    ''' </summary>
    ''' <param name="atRecords">An array of DbSmsSpotlessUnitOfMeasure containing at least one record.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the delete command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>An integer value representing the total number of records deleted from the database.</returns>
    Private Shared Function BulkDelete(atRecords() As DbSmsSpotlessUnitOfMeasure, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Integer
        Dim drRecord As DataRow
        Dim dtSource As DataTable
        Dim intDeleted As Integer

        ' Same temp table name as the merge, holding only the key column.
        CreateDeleteSourceTempTable(scConnection, stTransaction)

        Try
            ' The DataTable is only a staging buffer for the bulk copy. It is disposed as soon
            ' as the data is on the server.
            dtSource = CreateBulkDeleteTable()
            Try
                For Each toRecord As DbSmsSpotlessUnitOfMeasure In atRecords
                    drRecord = dtSource.NewRow()
                    toRecord.SetRowDelete(drRecord)
                    dtSource.Rows.Add(drRecord)
                Next

                ' The transaction is passed so the copy runs inside any transaction already
                ' open on the connection. The server rejects a copy outside the open
                ' transaction.
                Using sbc As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    sbc.DestinationTableName = "#Source"

                    ' Columns are mapped by name so that source and destination line up
                    ' regardless of column position.
                    For Each dcColumn As DataColumn In dtSource.Columns
                        sbc.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next

                    sbc.WriteToServer(dtSource)
                End Using
            Finally
                dtSource.Dispose()
                dtSource = Nothing
            End Try

            Using scCommand As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' The count of rows removed by the join delete. An ID listed twice removes its
                ' row once.
                intDeleted = scCommand.ExecuteNonQuery()
            End Using
        Finally
            ' Dropped in Finally for the same reason as in BulkMerge.
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        Return intDeleted
    End Function


    ''' <summary>
    ''' Execute the MERGE FROM command that inserts or updates records based on the Primary Key. It sets the 
    ''' SpotlessUnitOfMeasureID to the newly inserted records and returns a Struct containing the number of records
    ''' inserted, updated and deleted.
    ''' </summary>
    ''' <param name="atRecords">An array of DbSmsSpotlessUnitOfMeasure containing at least one record.</param>
    ''' <param name="scMerge">A fully populated SQL Merge Command to execute the merge operation.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the updates will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A Struct containing the total number of records modified, inserted, updated or deleted in the database.</returns>
    Private Shared Function ProcessMerge(atRecords() As DbSmsSpotlessUnitOfMeasure, ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes
        ' One output row comes back per row the MERGE touched: the ID from INSERTED, the
        ' action, and the source record index.
        Using drMerge As SqlDataReader = scMerge.ExecuteReader()
            Try
                Dim strAction As String
                Dim intInserted As Integer
                Dim intUpdated As Integer
                Dim intDeleted As Integer

                While drMerge.Read()
                    ' The record index is the 0-based position the row had in atRecords when
                    ' it was uploaded. For example, the third record gets index 2. A deleted
                    ' row has no source row, so its index is NULL and it is skipped. Updated
                    ' rows get their own ID written back unchanged.
                    If Not drMerge.IsDBNull(2) Then atRecords(CInt(drMerge(2))).SpotlessUnitOfMeasureID = CInt(drMerge(0))
                    ' $action returns upper-case INSERT, UPDATE or DELETE. It is lowered
                    ' before comparison.
                    strAction = CStr(drMerge(1)).ToLower()
                    Select Case strAction
                        Case "insert"
                            intInserted += 1
                        Case "update"
                            intUpdated += 1
                        Case "delete"
                            intDeleted += 1
                    End Select
                End While
                ' Counts come from the output rows, not from the number of records sent.
                ' Unmodified records matched in a Sync produce no row and are not counted.
                Return New Changes(intInserted, intUpdated, intDeleted)
            Finally
                drMerge.Close()
            End Try
        End Using
    End Function


    ''' <summary>
    ''' Uploads the records to be merged into the destination table into a temporary table at the server using 
    ''' the SqlBulkCopy provider.
    ''' </summary>
    ''' <param name="atRecords">An array of DbSmsSpotlessUnitOfMeasure containing at least one record.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the updates will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    Private Shared Sub UploadMergeRecordsToTemp(atRecords() As DbSmsSpotlessUnitOfMeasure, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Dim drRecord As DataRow

        ' Each record becomes one row, in array order. The IDENTITY column numbers rows in the
        ' order the bulk copy sends them, and that order is what ties the output back to the
        ' array.
        Using dtSource As DataTable = CreateBulkMergeTable()
            For Each toRecord As DbSmsSpotlessUnitOfMeasure In atRecords
                drRecord = dtSource.NewRow()
                toRecord.SetRowMerge(drRecord)
                dtSource.Rows.Add(drRecord)
            Next

            ' The transaction is passed so the temp table rows are visible to the MERGE within
            ' the same open transaction.
            Using sbc As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                sbc.DestinationTableName = "#Source"

                ' Mapping by name skips [__RecordIndex__], which has no column in the
                ' DataTable. The server then generates it. Mapping by position would shift the
                ' flag into that column.
                For Each dcColumn As DataColumn In dtSource.Columns
                    sbc.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next

                sbc.WriteToServer(dtSource)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Create a temporary table to merge records into 
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    Protected Shared Sub CreateMergeSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        ' The strings are VARCHAR(MAX) so no value is cut off while staging; the destination
        ' table applies its own limits during the MERGE. IDENTITY(0, 1) starts at 0 to match
        ' array indexes. The flag is NOT NULL because the MERGE tests it with "= 1".
        Dim strTempDefinition As String = "" & _
            "CREATE TABLE [#Source] ([SpotlessUnitOfMeasureID] INT, [SmsUom] VARCHAR(MAX), [SpotlessUom] VARCHAR(MAX), [__RecordIndex__] " & _
            "BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
        Using scCreateTempTable As New SqlCommand(strTempDefinition, scConnection, stTransaction)
            scCreateTempTable.CommandTimeout = SQLTIMEOUT
            scCreateTempTable.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Create a temporary table to delete records from
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    Protected Shared Sub CreateDeleteSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        ' Only the key is needed to join for the delete.
        Dim strTempDefinition As String = "CREATE TABLE [#Source] ([SpotlessUnitOfMeasureID] INT)"
        Using scCreateTempTable As New SqlCommand(strTempDefinition, scConnection, stTransaction)
            scCreateTempTable.CommandTimeout = SQLTIMEOUT
            scCreateTempTable.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Drop the temporary table used to write records to for merge or delete.
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    Protected Shared Sub DropSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        ' The temporary table is automatically destroyed when the connection is closed,
        ' however, in order to use connection pooling, the connection may not close for 
        ' a very long time, therefore we will drop our temp table when we're done with it
        Dim strTempDrop As String = "DROP TABLE [#Source]"
        Using scDropTempTable As New SqlCommand(strTempDrop, scConnection, stTransaction)
            scDropTempTable.CommandTimeout = SQLTIMEOUT
            scDropTempTable.ExecuteNonQuery()
        End Using
    End Sub


    ''' <summary>
    ''' Create a table with the proper structure to bulk merge records into from the SpotlessUnitOfMeasure Table
    ''' </summary>
    ''' <returns>A DataTable with the proper field names and types for the SpotlessUnitOfMeasure table</returns>
    Private Shared Function CreateBulkMergeTable() As DataTable
        ' Column names must match the [#Source] columns, because the bulk copy maps by name.
        ' The DataTable name itself is not used.
        Dim dtTable As New DataTable("SpotlessUnitOfMeasure")
        dtTable.Columns.Add("SpotlessUnitOfMeasureID", GetType(Integer))
        dtTable.Columns.Add("SmsUom", GetType(String))
        dtTable.Columns.Add("SpotlessUom", GetType(String))
        dtTable.Columns.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
        Return dtTable
    End Function
    ''' <summary>
    ''' Create a table with the proper structure to bulk delete records from the SpotlessUnitOfMeasure Table
    ''' </summary>
    ''' <returns>A DataTable with the proper field names and types for the SpotlessUnitOfMeasure table</returns>
    Private Shared Function CreateBulkDeleteTable() As DataTable
        Dim dtTable As New DataTable("SpotlessUnitOfMeasure")
        dtTable.Columns.Add("SpotlessUnitOfMeasureID", GetType(Integer))
        Return dtTable
    End Function

#End Region

#Region "Private/Shared Methods for Loading data via a SqlCommand"

    ''' <summary>
    ''' Execute a SqlCommand that returns a single scalar value.
    ''' </summary>
    ''' <param name="scCommand">A SqlCommand that returns a single value.</param>
    ''' <returns>A value object that needs to be typecast to the proper data type.</returns>
    Protected Shared Function LoadFromScalar(ByVal scCommand As SqlCommand) As Object
        ' The result is Nothing when the command returns no rows.
        Return scCommand.ExecuteScalar()
    End Function
    ''' <summary>
    ''' Populates a single record from a SqlCommand
    ''' </summary>
    ''' <param name="scCommand">A SqlCommand that returns records from a single table row</param>
    ''' <returns>A populated record or Nothing in no records were returned</returns>
    Protected Shared Function LoadFromCommand(ByVal scCommand As SqlCommand) As DbSmsSpotlessUnitOfMeasure
        Dim toRecord As DbSmsSpotlessUnitOfMeasure = Nothing

        Using drData As SqlDataReader = scCommand.ExecuteReader()
            Try
                ' Only the first row is read. Further rows from a broader query are ignored.
                If drData.Read Then
                    toRecord = New DbSmsSpotlessUnitOfMeasure(drData)
                End If
            Finally
                drData.Close()
            End Try
        End Using

        Return toRecord
    End Function
    ''' <summary>
    ''' Populates an List of DbSmsSpotlessUnitOfMeasure objects from a SqlCommand
    ''' </summary>
    ''' <param name="scCommand">A SqlCommand that returns one or more records</param>
    ''' <returns>A populated List of DbSmsSpotlessUnitOfMeasure objects</returns>
    Protected Shared Function LoadFromCommandList(ByVal scCommand As SqlCommand) As List(Of DbSmsSpotlessUnitOfMeasure)
        Dim lstReturn As New List(Of DbSmsSpotlessUnitOfMeasure)

        Using drData As SqlDataReader = scCommand.ExecuteReader()
            Try
                While drData.Read()
                    ' Each row uses the positional constructor, so the command must return the
                    ' three columns in select order.
                    lstReturn.Add(New DbSmsSpotlessUnitOfMeasure(drData))
                End While
            Finally
                drData.Close()
            End Try
        End Using

        Return lstReturn
    End Function

#End Region

#Region "Private/Shared Methods for creating SqlCommands"

    ''' <summary>
    ''' Create a SqlParameter
    ''' </summary>
    ''' <param name="strName">The name of the parameter</param>
    ''' <param name="sdtType">The SqlDbType of the parameter</param>
    ''' <param name="objValue">The value of the parameter</param>
    ''' <returns>A populated SqlParameter</returns>
    Protected Shared Function CreateParam(ByVal strName As String, ByVal sdtType As SqlDbType, ByVal objValue As Object) As SqlParameter
        ' The value is assigned as given. Nothing and DBNull are not translated.
        Return New SqlParameter(strName, sdtType) With {.Value = objValue}
    End Function
    ''' <summary>
    ''' Creates a command that will return a single row count for the table SpotlessUnitOfMeasure.
    ''' </summary>
    ''' <param name="astrWhere">Optional An array of criteria pased together with AND commands.</param>
    ''' <param name="aspParams">Optional An array of parameters that is used in the WHERE or HAVING clause.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">() A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A populated SqlCommand that can be passed to the LoadFromScalar method.</returns>
    ''' <remarks>
    ''' In general, this method should only be called by the Read Table Regions in 
    ''' the Data Class and the Extensions Class;
    ''' </remarks>
    Protected Shared Function CreateCount(astrWhere() As String, aspParams() As SqlParameter, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String

        ' The WHERE example: {"A = 1", "B = 2"} gives "WHERE (A = 1)" then "AND (B = 2)" on
        ' the next line. The criteria text is inserted into the SQL as written, with values
        ' passed through aspParams.
        strCommand = "" & _
            "SELECT COUNT(*)" & vbNewLine & _
            "FROM [SpotlessUnitOfMeasure]"
        If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then strCommand &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"

        Dim scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT
        ' Parameter names must match the placeholders used in the criteria.
        If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)
        Return scCommand
    End Function

    ''' <summary>
    ''' Create a command that will select from this table
    ''' </summary>
    ''' <param name="astrWhere">An array of SQL Where clause criteria</param>
    ''' <param name="aspParams">An array of SqlParameters that are found in the Where clause</param>
    ''' <param name="astrSort">An array of sort columns found in the Order By clause</param>
    ''' <param name="scConnection">A valid SQL Connection object that the the select command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A SqlCommand that selects the requested data.</returns>
    Protected Shared Function CreateSelect(ByVal astrWhere() As String, ByVal aspParams() As SqlParameter, ByVal astrSort() As String, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Create a command that will select from this table and limit the result set
    ''' </summary>
    ''' <param name="astrWhere">An array of SQL Where clause criteria</param>
    ''' <param name="aspParams">An array of SqlParameters that are found in the Where clause</param>
    ''' <param name="astrSort">An array of sort columns found in the Order By clause</param>
    ''' <param name="intLimit">An optional limit for the max records returned by this command</param>
    ''' <param name="scConnection">A valid SQL Connection object that the the select command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A SqlCommand that selects the requested data.</returns>
    Protected Shared Function CreateSelect(ByVal astrWhere() As String, ByVal aspParams() As SqlParameter, ByVal astrSort() As String, ByVal intLimit As Integer, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String

        ' Any negative limit means no TOP clause. A limit of 0 gives "SELECT TOP (0)" and
        ' returns no rows.
        If intLimit < 0 Then
            strCommand = "SELECT "
        Else
            ' For example, 5 gives "SELECT TOP (5) ".
            strCommand = "SELECT TOP (" & intLimit & ") "
        End If
        strCommand &= "[SpotlessUnitOfMeasureID], [SmsUom], [SpotlessUom]" & vbNewLine & _
            "FROM [SpotlessUnitOfMeasure]"
        If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then strCommand &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
        ' The sort entries are inserted as written and joined with ", ". For example,
        ' {"[SmsUom] DESC"} gives "ORDER BY [SmsUom] DESC".
        If astrSort IsNot Nothing AndAlso astrSort.Length > 0 Then strCommand &= vbNewLine & "ORDER BY " & String.Join(", ", astrSort)

        Dim scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT
        If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)
        Return scCommand
    End Function
    ''' <summary>
    ''' Create an Insert Command
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A SqlCommand that can be used to insert records into the database.</returns>
    Private Shared Function CreateInsert(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        ' The generated ID goes through a table variable and is then selected, because OUTPUT
        ' straight to the client is not allowed when the table has enabled triggers.
        Dim strCommand As String = "" & _
            "DECLARE @Output TABLE([SpotlessUnitOfMeasureID] INT);" & vbNewLine & _
            "INSERT INTO [SpotlessUnitOfMeasure] ([SmsUom], [SpotlessUom])" & vbNewLine & _
            "OUTPUT INSERTED.[SpotlessUnitOfMeasureID] INTO @Output" & vbNewLine & _
            "VALUES (@SmsUom, @SpotlessUom);" & vbNewLine & _
            "SELECT * FROM @Output"


        Dim scCommand As New SqlCommand(strCommand, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
        ' Parameters are filled by index in SetParamsInsert, so keep this order.
        scCommand.Parameters.Add("@SmsUom", SqlDbType.VarChar)
        scCommand.Parameters.Add("@SpotlessUom", SqlDbType.VarChar)
        Return scCommand
    End Function
    ''' <summary>
    ''' Create an Update Command
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A SqlCommand that can be used to update records in the database.</returns>
    Private Shared Function CreateUpdate(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String = "" & _
            "UPDATE [SpotlessUnitOfMeasure]" & vbNewLine & _
            "SET [SmsUom] = @SmsUom, [SpotlessUom] = @SpotlessUom" & vbNewLine & _
            "WHERE ([SpotlessUnitOfMeasureID] = @SpotlessUnitOfMeasureID)"

        Dim scCommand As New SqlCommand(strCommand, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
        ' The key is added first, and SetParamsUpdate fills by index.
        scCommand.Parameters.Add("@SpotlessUnitOfMeasureID", SqlDbType.Int)
        scCommand.Parameters.Add("@SmsUom", SqlDbType.VarChar)
        scCommand.Parameters.Add("@SpotlessUom", SqlDbType.VarChar)
        Return scCommand
    End Function
    ''' <summary>
    ''' Create a Delete Command
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A SqlCommand that can be used to delete records from the database.</returns>
    Private Shared Function CreateDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String = "" & _
            "DELETE FROM [SpotlessUnitOfMeasure]" & vbNewLine & _
            "WHERE [SpotlessUnitOfMeasureID] = @SpotlessUnitOfMeasureID"

        Dim scCommand As New SqlCommand(strCommand, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
        ' The only parameter, filled by SetParamsDelete.
        scCommand.Parameters.Add("@SpotlessUnitOfMeasureID", SqlDbType.Int)
        Return scCommand
    End Function


    ''' <summary>
    ''' Create a MERGE FROM sql command
    ''' </summary>
    ''' <param name="blnInsert">A boolean value that determines if the merge command can insert records</param>
    ''' <param name="blnUpdate">A boolean value that determines if the merge command can modify records</param>
    ''' <param name="blnDelete">A boolean value that determines if the merge command can delete records</param>
    ''' <param name="astrPartitionFields">An array of field names that can be used to indicate that a subset of records in a table are being merged</param>
    ''' <param name="scConnection">A valid SQL Connection object that the the select command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A Command Object</returns>
    Private Shared Function CreateBulkMerge(ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal astrPartitionFields() As String, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        ' A row matches when both IDs are equal, or when both are NULL. IDs from this class
        ' are never NULL, so new records (ID 0) fall to the insert branch.
        Dim strCommand As String = "" & _
            "DECLARE @Output TABLE([SpotlessUnitOfMeasureID] INT, [__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbNewLine & _
            "MERGE INTO [SpotlessUnitOfMeasure] AS d" & vbNewLine & _
            "USING [#Source] AS s" & vbNewLine & _
            "ON (((d.[SpotlessUnitOfMeasureID] IS NOT NULL AND s.[SpotlessUnitOfMeasureID] IS NOT NULL AND d.[SpotlessUnitOfMeasureID] = s.[SpotlessUnitOfMeasureID]) OR (d.[SpotlessUnitOfMeasureID] IS NULL AND s.[SpotlessUnitOfMeasureID] IS NULL)))" & vbNewLine
        ' Every caller here passes Nothing, so the ON clause is just the key match.
        If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then _
            strCommand &= "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray) & ")" & vbNewLine

        ' Inserts omit the ID, so the table generates it. It comes back through the OUTPUT
        ' clause.
        If blnInsert Then
            strCommand &= "WHEN NOT MATCHED BY TARGET" & vbNewLine
            strCommand &= "    THEN INSERT ([SmsUom], [SpotlessUom])" & vbNewLine
            strCommand &= "    VALUES (s.[SmsUom], s.[SpotlessUom])" & vbNewLine
        End If

        ' With delete on, any table row absent from [#Source] is removed. The source must
        ' therefore hold the complete set of records.
        If blnDelete Then
            If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
                ' This form adds one "d.[Field] = @Field" test per partition field. It is
                ' built only when partition fields are given.
                strCommand &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray) & ")" & vbNewLine
            Else
                strCommand &= "WHEN NOT MATCHED BY SOURCE" & vbNewLine
            End If
            strCommand &= "    THEN DELETE" & vbNewLine
        End If

        If blnUpdate Then
            ' Matched rows are updated only when the uploaded flag is 1, so unchanged records
            ' in a Sync cause no write.
            strCommand &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbNewLine
            strCommand &= "    THEN UPDATE SET d.[SmsUom] = s.[SmsUom], d.[SpotlessUom] = s.[SpotlessUom]" & vbNewLine
        End If

        ' MERGE must end with a semicolon. s.[__RecordIndex__] is what maps inserted IDs back
        ' to the array, and INSERTED is NULL for deleted rows.
        strCommand &= "OUTPUT INSERTED.[SpotlessUnitOfMeasureID], $action, s.[__RecordIndex__] INTO @Output;" & vbNewLine
        ' ProcessMerge reads the columns by position: ID, action, record index.
        strCommand &= "SELECT * FROM @Output"

        Return New SqlCommand(strCommand, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    End Function
    ''' <summary>
    ''' Create a bulk delete SqlCommand
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A SqlCommand that can be used to delete records from the database.</returns>
    Private Shared Function CreateBulkDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String = "" & _
            "DELETE d" & vbNewLine & _
            "FROM [SpotlessUnitOfMeasure] d" & vbNewLine & _
            "INNER JOIN [#Source] s ON (((d.[SpotlessUnitOfMeasureID] IS NOT NULL AND s.[SpotlessUnitOfMeasureID] IS NOT NULL AND d.[SpotlessUnitOfMeasureID] = s.[SpotlessUnitOfMeasureID]) OR (d.[SpotlessUnitOfMeasureID] IS NULL AND s.[SpotlessUnitOfMeasureID] IS NULL)))"

        Return New SqlCommand(strCommand, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    End Function

    Private Shared Function EscapeSqlName(strName As String) As String
        ' Closing brackets are doubled. For example, "a]b" becomes "[a]]b]".
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function

#End Region

    ''' <summary>
    ''' Keys and values are upper-cased so that lookups by supplier code ignore case. Callers
    ''' must upper-case the key they look up.
    ''' </summary>
    Public Shared Function LoadSpotlessToSmsDictionaryUpper(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Dictionary(Of String, String)
        Dim dicSpotlessToSms As New Dictionary(Of String, String)

        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            For Each toRecord In LoadFromCommandList(scCommand)
                ' When two rows give the same upper-cased supplier code, the later row read
                ' overwrites the earlier one. With no ORDER BY, which row wins is not fixed.
                dicSpotlessToSms(toRecord.SpotlessUom.ToUpper) = toRecord.SmsUom.ToUpper
            Next
        End Using

        Return dicSpotlessToSms
    End Function

#Region "Ordinals class"

    ''' <summary>
    ''' Finds column positions by name, so rows can be loaded from queries that return the
    ''' columns in any order or return only some of them.
    ''' </summary>
    Public NotInheritable Class Ordinals

        Public FieldSpotlessUnitOfMeasureID As Integer
        Public FieldSmsUom As Integer
        Public FieldSpotlessUom As Integer

        Public Sub New(ByVal drReader As SqlDataReader, Optional strFieldPrefix As String = Nothing)
            Dim lstFieldNames As New List(Of String)

            For intOrdinal As Integer = 0 To drReader.FieldCount - 1
                ' Names are lower-cased before matching, so column case in the query does not
                ' matter.
                lstFieldNames.Add(drReader.GetName(intOrdinal).ToLower())
            Next

            ' The prefix is not lower-cased, so it must be given in lower case to match. For
            ' example, "u_" looks for "u_spotlessunitofmeasureid". A missing column gives -1.
            FieldSpotlessUnitOfMeasureID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "spotlessunitofmeasureid")
            FieldSmsUom = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "smsuom")
            FieldSpotlessUom = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "spotlessuom")
        End Sub

    End Class

#End Region

#Region "Changes struct"

    ''' <summary>
    ''' Counts of rows actually changed by a merge, taken from the MERGE output.
    ''' </summary>
    Public Structure Changes

        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer

        Public Sub New(ByVal intInserted As Integer, ByVal intUpdated As Integer, ByVal intDeleted As Integer)
            ' For example, 2 inserted, 3 updated and 1 deleted give a Total of 6.
            Total = intInserted + intUpdated + intDeleted
            Inserted = intInserted
            Updated = intUpdated
            Deleted = intDeleted
        End Sub

    End Structure

#End Region

#Region "Class Level Save Methods - Async"

    ''' <summary>
    ''' An asynchronous version of <see cref="GetCount"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the created SqlCommand will participate in.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the created SqlCommand will operate on.</param>
    ''' <returns>An integer representing the total number of records in this table.</returns>
    Public Shared Async Function GetCountAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            ' COUNT(*) returns an int, so the cast does not fail.
            Return CType(Await LoadFromScalarAsync(scCommand), Integer)
        End Using
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="LoadAll"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the created SqlCommand will participate in.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the created SqlCommand will operate on.</param>
    ''' <returns>A typed List of DbSmsSpotlessUnitOfMeasure objects for all of the records and fields in the table definition of SpotlessUnitOfMeasure. If no records were found, a list with no elements will be returned.</returns>
    Public Shared Async Function LoadAllAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsSpotlessUnitOfMeasure))
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="LoadByID"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the created SqlCommand will operate on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the created SqlCommand will participate in.</param>
    ''' <param name="intSpotlessUnitOfMeasureID">SpotlessUnitOfMeasureID</param>
    ''' <returns>A fully populated DbSmsSpotlessUnitOfMeasure object for all fields filtered by the Primary Key defined for this table. If no records were found, null is returned.</returns>
    Public Shared Async Function LoadByIDAsync(intSpotlessUnitOfMeasureID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsSpotlessUnitOfMeasure)
        Using scCommand As SqlCommand = CreateSelect(New String() {"[SpotlessUnitOfMeasureID] = @SpotlessUnitOfMeasureID"}, New SqlParameter() {CreateParam("@SpotlessUnitOfMeasureID", SqlDbType.Int, intSpotlessUnitOfMeasureID)}, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandAsync(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="Save"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the either the Insert or Update command will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    Public Async Function SaveAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
        If m_blnIsNew Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                ' As in Save, the scalar is the generated ID from "SELECT * FROM @Output".
                Me.SpotlessUnitOfMeasureID = CInt(Await scCommand.ExecuteScalarAsync)
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Function
    ''' <summary>
    ''' An asynchronous version of <see cref="Delete"/>, using async ADO.NET command execution.
    '''  This method executes the Delete SqlCommand. 
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the delete command commandText will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    Public Async Function DeleteAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
        ' As in Delete, a new record sends nothing and its flags stay as they are.
        If Not m_blnIsNew Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
            End Using
        End If
    End Function

#End Region

#Region "Bulk Save, Sync and Delete Methods - Async"

    ''' <summary>
    ''' An asynchronous version of <see cref="Save"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="lstRecords">A List(Of DbSmsSpotlessUnitOfMeasure) containing existing DbSmsSpotlessUnitOfMeasure that need to be Added or Updated in the database.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the updates will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A Struct containing the total number of records modified, inserted, updated or deleted in the database.</returns>
    Public Shared Async Function SaveAsync(ByVal lstRecords As List(Of DbSmsSpotlessUnitOfMeasure), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        Dim llChangedRecords As New LinkedList(Of DbSmsSpotlessUnitOfMeasure)

        For Each toRecord As DbSmsSpotlessUnitOfMeasure In lstRecords
            If toRecord.m_blnIsNew OrElse toRecord.m_blnIsDirty Then
                llChangedRecords.AddLast(toRecord)
            End If
        Next

        ' As in the blocking Save, only new or dirty records go to the merge, and delete is
        ' off.
        Return Await BulkMergeAsync(llChangedRecords.ToArray(), True, True, False, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="Sync"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="lstRecords">A List(Of DbSmsSpotlessUnitOfMeasure) containing records that should be the only records in the table.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the synchronizing commands will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A struct containing the total number of records modified, inserted, updated or deleted in the database.</returns>
    Public Shared Async Function SyncAsync(ByVal lstRecords As List(Of DbSmsSpotlessUnitOfMeasure), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        ' The full list is sent with delete on, so an empty list removes every row.
        Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="Delete(List(Of DbSmsSpotlessUnitOfMeasure), SqlConnection, SqlTransaction)"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="lstRecords">A List(Of DbSmsSpotlessUnitOfMeasure) containing records that need to be deleted.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the deletion command will be executed on.</param>
    ''' <param name="stTransaction">(optional) A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>An integer Value represent the number of records deleted in the database.</returns>
    Public Shared Async Function DeleteAsync(ByVal lstRecords As List(Of DbSmsSpotlessUnitOfMeasure), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)
    End Function

#End Region

#Region "Private/Shared Async Methods for Bulk Merge and Delete"

    ''' <summary>
    ''' An asynchronous version of <see cref="BulkMerge"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="atRecords">An array of DbSmsSpotlessUnitOfMeasure containing at least one record.</param>
    ''' <param name="blnInsert">A boolean value that determines if this merge operation can INSERT new records.</param>
    ''' <param name="blnUpdate">A boolean value that determines if this merge operation can UPDATE modified records.</param>
    ''' <param name="blnDelete">A boolean value that determines if this merge operation can DELETE unmatched records.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the updates will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A Struct containing the total number of records modified, inserted, updated or deleted in the database.</returns>
    Private Shared Async Function BulkMergeAsync(atRecords() As DbSmsSpotlessUnitOfMeasure, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Changes)
        Dim toRecord As DbSmsSpotlessUnitOfMeasure
        Dim tuChanges As Changes

        ' Created before the Try, as in BulkMerge.
        Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)

        Try
            Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)
            Using scCommand As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                tuChanges = Await ProcessMergeAsync(atRecords, scCommand, scConnection, stTransaction)
            End Using
        Finally
            ' VB does not allow Await inside a Finally block, so the drop runs synchronously
            ' here.
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' Reached only after the merge succeeded. After a failure the records keep their
        ' flags.
        For Each toRecord In atRecords
            toRecord.m_blnIsNew = False
            toRecord.m_blnIsDirty = False
        Next

        Return tuChanges
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="BulkDelete"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="atRecords">An array of DbSmsSpotlessUnitOfMeasure containing at least one record.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the delete command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>An integer value representing the total number of records deleted from the database.</returns>
    Private Shared Async Function BulkDeleteAsync(atRecords() As DbSmsSpotlessUnitOfMeasure, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Integer)
        Dim drRecord As DataRow
        Dim dtSource As DataTable
        Dim intDeleted As Integer

        Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)

        Try
            dtSource = CreateBulkDeleteTable()
            Try
                For Each toRecord As DbSmsSpotlessUnitOfMeasure In atRecords
                    drRecord = dtSource.NewRow()
                    toRecord.SetRowDelete(drRecord)
                    dtSource.Rows.Add(drRecord)
                Next

                Using sbc As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    sbc.DestinationTableName = "#Source"

                    For Each dcColumn As DataColumn In dtSource.Columns
                        sbc.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next

                    sbc.WriteToServer(dtSource)
                End Using
            Finally
                dtSource.Dispose()
                dtSource = Nothing
            End Try

            Using scCommand As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' The count of rows removed by the join delete.
                intDeleted = Await scCommand.ExecuteNonQueryAsync()
            End Using
        Finally
            ' Synchronous because Await is not allowed in a Finally block.
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        Return intDeleted
    End Function

    ''' <summary>
    ''' Execute the MERGE FROM command that inserts or updates records based on the Primary Key. It sets the 
    ''' SpotlessUnitOfMeasureID to the newly inserted records and returns a Struct containing the number of records
    ''' inserted, updated and deleted.
    ''' </summary>
    ''' <param name="atRecords">An array of DbSmsSpotlessUnitOfMeasure containing at least one record.</param>
    ''' <param name="scMerge">A fully populated SQL Merge Command to execute the merge operation.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the updates will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    ''' <returns>A Struct containing the total number of records modified, inserted, updated or deleted in the database.</returns>
    Private Shared Async Function ProcessMergeAsync(atRecords() As DbSmsSpotlessUnitOfMeasure, ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Changes)
        Using drMerge As SqlDataReader = Await scMerge.ExecuteReaderAsync()
            Try
                Dim strAction As String
                Dim intInserted As Integer
                Dim intUpdated As Integer
                Dim intDeleted As Integer

                While Await drMerge.ReadAsync()
                    ' As in ProcessMerge, the 0-based record index maps each output row back
                    ' to atRecords, and deleted rows have a NULL index.
                    If Not drMerge.IsDBNull(2) Then atRecords(CInt(drMerge(2))).SpotlessUnitOfMeasureID = CInt(drMerge(0))
                    strAction = CStr(drMerge(1)).ToLower()
                    Select Case strAction
                        Case "insert"
                            intInserted += 1
                        Case "update"
                            intUpdated += 1
                        Case "delete"
                            intDeleted += 1
                    End Select
                End While
                Return New Changes(intInserted, intUpdated, intDeleted)
            Finally
                drMerge.Close()
            End Try
        End Using
    End Function
    ''' <summary>
    ''' An asynchronous version of <see cref="UploadMergeRecordsToTemp"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="atRecords">An array of DbSmsSpotlessUnitOfMeasure containing at least one record.</param>
    ''' <param name="scConnection">A valid SQL Connection object that the updates will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    Private Shared Async Function UploadMergeRecordsToTempAsync(atRecords() As DbSmsSpotlessUnitOfMeasure, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
        Dim drRecord As DataRow

        ' Rows are added in array order so the IDENTITY record index matches array positions.
        Using dtSource As DataTable = CreateBulkMergeTable()
            For Each toRecord As DbSmsSpotlessUnitOfMeasure In atRecords
                drRecord = dtSource.NewRow()
                toRecord.SetRowMerge(drRecord)
                dtSource.Rows.Add(drRecord)
            Next

            Using sbc As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                sbc.DestinationTableName = "#Source"

                For Each dcColumn As DataColumn In dtSource.Columns
                    ' Mapping by name leaves [__RecordIndex__] to be generated by the server.
                    sbc.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next

                Await sbc.WriteToServerAsync(dtSource)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="CreateMergeSourceTempTable"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    Protected Shared Async Function CreateMergeSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        Dim strTempDefinition As String = "" & _
            "CREATE TABLE [#Source] ([SpotlessUnitOfMeasureID] INT, [SmsUom] VARCHAR(MAX), [SpotlessUom] VARCHAR(MAX), [__RecordIndex__] " & _
            "BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
        Using scCreateTempTable As New SqlCommand(strTempDefinition, scConnection, stTransaction)
            scCreateTempTable.CommandTimeout = SQLTIMEOUT
            Await scCreateTempTable.ExecuteNonQueryAsync()
        End Using
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="CreateDeleteSourceTempTable"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    Protected Shared Async Function CreateDeleteSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        Dim strTempDefinition As String = "CREATE TABLE [#Source] ([SpotlessUnitOfMeasureID] INT)"
        Using scCreateTempTable As New SqlCommand(strTempDefinition, scConnection, stTransaction)
            scCreateTempTable.CommandTimeout = SQLTIMEOUT
            Await scCreateTempTable.ExecuteNonQueryAsync()
        End Using
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="DropSourceTempTable"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="scConnection">A valid SQL Connection object that the command will be executed on.</param>
    ''' <param name="stTransaction">A valid SQL Transaction object that the command will be executed inside of.</param>
    Protected Shared Async Function DropSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        ' The temporary table is automatically destroyed when the connection is closed,
        ' however, in order to use connection pooling, the connection may not close for 
        ' a very long time, therefore we will drop our temp table when we're done with it
        Dim strTempDrop As String = "DROP TABLE [#Source]"
        Using scDropTempTable As New SqlCommand(strTempDrop, scConnection, stTransaction)
            scDropTempTable.CommandTimeout = SQLTIMEOUT
            Await scDropTempTable.ExecuteNonQueryAsync()
        End Using
    End Function

#End Region

#Region "Private/Shared Async Methods for Loading data via a SqlCommand"

    ''' <summary>
    ''' An asynchronous version of <see cref="LoadFromScalar"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="scCommand">A SqlCommand that returns a single value.</param>
    ''' <returns>A value object that needs to be typecast to the proper data type.</returns>
    Protected Shared Async Function LoadFromScalarAsync(ByVal scCommand As SqlCommand) As Task(Of Object)
        Return Await scCommand.ExecuteScalarAsync()
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="LoadFromCommand"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="scCommand">A SqlCommand that returns records from a single table row.</param>
    ''' <returns>A populated record or Nothing in no records were returned.</returns>
    Protected Shared Async Function LoadFromCommandAsync(ByVal scCommand As SqlCommand) As Task(Of DbSmsSpotlessUnitOfMeasure)
        Dim toRecord As DbSmsSpotlessUnitOfMeasure = Nothing

        Using drData As SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                If Await drData.ReadAsync() Then
                    toRecord = New DbSmsSpotlessUnitOfMeasure(drData)
                End If
            Finally
                drData.Close()
            End Try
        End Using

        Return toRecord
    End Function

    ''' <summary>
    ''' An asynchronous version of <see cref="LoadFromCommandList"/>, using async ADO.NET command execution.
    ''' </summary>
    ''' <param name="scCommand">A SqlCommand that returns one or more records.</param>
    ''' <returns>A populated List of DbSmsSpotlessUnitOfMeasure objects.</returns>
    Protected Shared Async Function LoadFromCommandListAsync(ByVal scCommand As SqlCommand) As Task(Of List(Of DbSmsSpotlessUnitOfMeasure))
        Dim lstReturn As New List(Of DbSmsSpotlessUnitOfMeasure)

        Using drData As SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                While Await drData.ReadAsync()
                    lstReturn.Add(New DbSmsSpotlessUnitOfMeasure(drData))
                End While
            Finally
                drData.Close()
            End Try
        End Using

        Return lstReturn
    End Function

#End Region

    Public Shared Async Function LoadSpotlessToSmsDictionaryUpperAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Dictionary(Of String, String))
        Dim dicSpotlessToSms As New Dictionary(Of String, String)

        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            For Each toRecord In Await LoadFromCommandListAsync(scCommand)
                ' As in the blocking version, the later row wins when two supplier codes match
                ' after upper-casing.
                dicSpotlessToSms(toRecord.SpotlessUom.ToUpper) = toRecord.SmsUom.ToUpper
            Next
        End Using

        Return dicSpotlessToSms
    End Function

End Class

Option Strict On

Imports System.Threading.Tasks
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq

''' <summary>
''' Each instance mirrors one table row. The property setters raise PropertyChanged for data
''' binding, and every setter except the key's marks the record dirty so Save knows an UPDATE is
''' needed.
''' </summary>
Friend Class DbSmsSpotlessProcessedOrderItem
	Implements System.ComponentModel.INotifyPropertyChanged

#Region "Constants & State"

	''' <summary>
	''' Every command here sets CommandTimeout from this value, and SqlCommand measures it in
	''' seconds, so a command may run for up to 30000 seconds before it times out.
	''' </summary>
	Public Const SQLTIMEOUT As Integer = 30000
	''' <summary>
	''' This names the extra boolean column in the merge DataTable and in #Source. The MERGE updates
	''' a matched row only where this column is 1, so unmodified records passed to Sync leave their
	''' rows untouched.
	''' </summary>
	Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

	''' <summary>
	''' Stays True until the record has been inserted. While it is set, Save inserts and Delete does
	''' nothing; Save and the bulk merges clear it.
	''' </summary>
	Private m_blnIsNew As Boolean
	''' <summary>
	''' Set by the OrderID, ProductID and LineNumber setters. Save runs an UPDATE only when this is
	''' set and the record is not new.
	''' </summary>
	Private m_blnIsDirty As Boolean

	''' <summary>
	''' Bracketed column names in the same order as CreateSelect's select list, which is the order
	''' the positional reader constructor reads at positions 0 to 3.
	''' </summary>
	Public Shared ReadOnly EscapedSelectFields As String() = New String() {"[SpotlessItemID]", "[OrderID]", "[ProductID]", "[LineNumber]"}

#End Region

#Region "Database Schema/Table Properties"

    'SPOTLESSITEMID
    Private m_intSpotlessItemID As Integer
    ''' <summary>
    ''' Identity key of the row. Its setter raises PropertyChanged but leaves m_blnIsDirty alone, so
    ''' assigning a key from database output after an insert does not trigger a later UPDATE.
    ''' </summary>
    Public Property SpotlessItemID As Integer
		Get
			Return m_intSpotlessItemID
		End Get
		Set
			' Object.Equals on the boxed values means that assigning the current value again
			' neither raises an event nor dirties the record.
			If (Not Object.Equals(m_intSpotlessItemID, Value)) Then
				m_intSpotlessItemID = Value
				RaisePropertyChanged("SpotlessItemID")
			End If
		End Set
    End Property

	'ORDERID
    Private m_intOrderID As Integer
    Public Property OrderID As Integer
		Get
			Return m_intOrderID
		End Get
		Set
			If (Not Object.Equals(m_intOrderID, Value)) Then
				m_intOrderID = Value
				m_blnIsDirty = True
				RaisePropertyChanged("OrderID")
			End If
		End Set
    End Property

	'PRODUCTID
    Private m_intProductID As Integer
    Public Property ProductID As Integer
		Get
			Return m_intProductID
		End Get
		Set
			If (Not Object.Equals(m_intProductID, Value)) Then
				m_intProductID = Value
				m_blnIsDirty = True
				RaisePropertyChanged("ProductID")
			End If
		End Set
    End Property

	'LINENUMBER
    Private m_strLineNumber As String
    Public Property LineNumber As String
		Get
			Return m_strLineNumber
		End Get
		Set
			' For the string, Object.Equals also copes with Nothing on either side, so changing
			' Nothing to an empty string counts as a change and marks the record dirty.
			If (Not Object.Equals(m_strLineNumber, Value)) Then
				m_strLineNumber = Value
				m_blnIsDirty = True
				RaisePropertyChanged("LineNumber")
			End If
		End Set
    End Property

#End Region

	'-----------------------------------------------------------------------
	' Default constructors
	'-----------------------------------------------------------------------
#Region "Default Constructors"

	'''<summary>
	'''Creates a new record
	'''</summary>
    Public Sub New()
    	m_blnIsNew = true						' New records must be inserted
    End Sub

	'''<summary>
	'''Creates an object from the current data reader record
	'''</summary>
    Protected Sub New(ByVal drReader As SqlDataReader)
		'SPOTLESSITEMID
        m_intSpotlessItemID = CInt(drReader(0))
		'ORDERID
        m_intOrderID = CInt(drReader(1))
		'PRODUCTID
        m_intProductID = CInt(drReader(2))
		'LINENUMBER
        m_strLineNumber = CStr(drReader(3))
    End Sub

	''' <summary>
	'''Creates an object from the given data reader
	'''</summary>
	Public Sub New(ByVal drReader As SqlDataReader, ByVal oOrdinals As Ordinals)
		'SPOTLESSITEMID
        If (oOrdinals.FieldSpotlessItemID > -1) Then
            ' An ordinal of -1 means Ordinals did not find that column, so the field keeps its
            ' default (0 or Nothing) instead of failing. Columns that are found are read by
            ' position and converted with CInt or CStr, so they must hold non-NULL values.
            m_intSpotlessItemID = CInt(drReader(oOrdinals.FieldSpotlessItemID))
        End If
		'ORDERID
        If (oOrdinals.FieldOrderID > -1) Then
            m_intOrderID = CInt(drReader(oOrdinals.FieldOrderID))
        End If
		'PRODUCTID
        If (oOrdinals.FieldProductID > -1) Then
            m_intProductID = CInt(drReader(oOrdinals.FieldProductID))
        End If
		'LINENUMBER
        If (oOrdinals.FieldLineNumber > -1) Then
            m_strLineNumber = CStr(drReader(oOrdinals.FieldLineNumber))
        End If
	End Sub

#End Region

#Region "INotifyPropertyChanged Implementation"

	''' <summary>
	''' Raised from each property setter after the backing field has changed, with the property name
	''' as the argument.
	''' </summary>
	Public Event PropertyChanged(ByVal sender As Object, ByVal args As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' The name passed here must match the property name exactly, or bound controls listening for
	''' that property will not refresh.
	''' </summary>
	Protected Sub RaisePropertyChanged(ByVal strPropertyName As String)
		RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(strPropertyName))
	End Sub

#End Region

#Region "Protected Parameter Setters"

	Protected Sub SetParamsInsert(ByVal scCommand As SqlCommand)
		scCommand.Parameters(0).Value = m_intOrderID
		scCommand.Parameters(1).Value = m_intProductID
		scCommand.Parameters(2).Value = m_strLineNumber
	End Sub

	Protected Sub SetParamsUpdate(ByVal scCommand As SqlCommand)
		scCommand.Parameters(0).Value = m_intSpotlessItemID
		scCommand.Parameters(1).Value = m_intOrderID
		scCommand.Parameters(2).Value = m_intProductID
		scCommand.Parameters(3).Value = m_strLineNumber
	End Sub

	Protected Sub SetParamsDelete(ByVal scCommand As SqlCommand)
		scCommand.Parameters(0).Value = m_intSpotlessItemID
	End Sub

	''' <summary>
	''' The column indexes here must match CreateBulkMergeTable: the key, the three data columns,
	''' then the dirty flag. The flag lands in __MODIFIED__ and decides whether the MERGE updates a
	''' matched row.
	''' </summary>
	Protected Sub SetRowMerge(ByVal drRow As DataRow)
		drRow(0) = m_intSpotlessItemID
		drRow(1) = m_intOrderID
		drRow(2) = m_intProductID
		drRow(3) = m_strLineNumber
		drRow(4) = m_blnIsDirty
	End Sub

	''' <summary>
	''' The delete table holds only the key column, so only the key is copied.
	''' </summary>
	Protected Sub SetRowDelete(ByVal drRow As DataRow)
		drRow(0) = m_intSpotlessItemID
	End Sub

#End Region

#Region "Load & Save"

	''' <summary>
	'''Returns the count of records
	'''</summary>
    Public Shared Function GetCount(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer
        ' With no filters, CreateCount yields a plain COUNT(*) over the whole table. ExecuteScalar
        ' returns it boxed, and CInt unboxes it.
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CInt(LoadFromScalar(scCommand))
        End Using
    End Function

	''' <summary>
	'''Loads all records
	'''</summary>
    Public Shared Function LoadAll(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As List(Of DbSmsSpotlessProcessedOrderItem)
        ' Passing Nothing for filters, parameters and sort gives an unfiltered SELECT without
        ' ORDER BY, so rows come back in whatever order the server returns them.
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function

	''' <summary>
	'''Loads a single record based on the given ID
	'''</summary>
    Public Shared Function LoadByID(ByVal intSpotlessItemID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As DbSmsSpotlessProcessedOrderItem
        ' The ID travels as a typed Int parameter rather than as text in the SQL. LoadFromCommand
        ' returns Nothing when no row matches.
        Using scCommand As SqlCommand = CreateSelect(New String() {"[SpotlessItemID] = @SpotlessItemID"}, New SqlParameter() {CreateParam("@SpotlessItemID", SqlDbType.Int, intSpotlessItemID)}, Nothing, scConnection, stTransaction)
            Return LoadFromCommand(scCommand)
        End Using
    End Function

	''' <summary>
	'''Saves the current record
	'''</summary>
    Public Sub Save(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)

        ' The insert command ends with a SELECT of the OUTPUT identity, which ExecuteScalar
        ' returns as the first column of the first row. Assigning it through the property also
        ' raises PropertyChanged for the key.
        If (m_blnIsNew) Then					' INSERT a new record
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                SpotlessItemID = CInt(scCommand.ExecuteScalar())
                ' Flags are cleared only after the command has succeeded. If the command throws,
                ' the record stays new or dirty and a later Save tries again.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf (m_blnIsDirty) Then				' UPDATE an existing record
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                scCommand.ExecuteNonQuery()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Sub

	''' <summary>
	'''Deletes the current record from the database
	'''</summary>
    Public Sub Delete(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)
        ' A record that was never inserted has no row to remove, so the method is a no-op for it.
        ' After a delete, the object's flags are left as they were.
        If Not m_blnIsNew Then
            ' DELETE the record from the table
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                scCommand.ExecuteNonQuery()
            End Using
        End If
    End Sub

	''' <summary>
	'''Saves the given records if needed
	'''</summary>
    Public Shared Function Save(ByVal lstRecords As List(Of DbSmsSpotlessProcessedOrderItem), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes
        ' Only new or dirty records are uploaded, so the merge touches just those rows. An empty
        ' list still creates and drops #Source and returns Changes with all counts at zero.
        Dim llToSave As New LinkedList(Of DbSmsSpotlessProcessedOrderItem)
        For Each oItem As DbSmsSpotlessProcessedOrderItem In lstRecords
            If (oItem.m_blnIsNew OrElse oItem.m_blnIsDirty) Then
                llToSave.AddLast(oItem)
            End If
        Next oItem

        ' Insert and update are enabled but delete is not, so table rows that are missing from the
        ' list stay in the table.
        Return BulkMerge(llToSave.ToArray(), True, True, False, scConnection, stTransaction)
    End Function

	''' <summary>
	'''Synchronizes the given records with the database
	'''</summary>
    Public Shared Function Sync(ByVal lstRecords As List(Of DbSmsSpotlessProcessedOrderItem), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes
        Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
    End Function

	''' <summary>
	'''Deletes the given records from the database
	'''</summary>
    Public Shared Function Delete(ByVal lstRecords As List(Of DbSmsSpotlessProcessedOrderItem), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer
        ' Returns the number of table rows the joined DELETE removed. Records with no matching row
        ' add nothing to that count.
        Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)
    End Function

	''' <summary>
	'''Loads all records of the given order
	'''</summary>
    Public Shared Function LoadByOrderID(ByVal intOrderID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As List(Of DbSmsSpotlessProcessedOrderItem)
        ' Returns an empty list when the order has no items. Each record is built through the
        ' positional constructor.
        Using scCommand As SqlCommand = CreateSelect(New String() {"[OrderID] = @OrderID"}, New SqlParameter() {CreateParam("@OrderID", SqlDbType.Int, intOrderID)}, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function

#End Region

#Region "Private Bulk Transactions"

	''' <summary>
	''' #Source is created before the Try, so a failed CREATE is not followed by a DROP of a table
	''' that does not exist. The Finally drops #Source even when the upload or the merge throws,
	''' which leaves the session free to create it again on the next call.
	''' </summary>
	Private Shared Function BulkMerge(ByVal atRecords As DbSmsSpotlessProcessedOrderItem(), ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes
        CreateMergeSourceTempTable(scConnection, stTransaction)
        Try
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)
            Using scCommand As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                ' Assigning to the function name keeps the result while the Using and Finally
                ' blocks run; it is returned after the flags are reset.
                BulkMerge = ProcessMerge(atRecords, scCommand, scConnection, stTransaction)
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
        ' This runs only after the merge succeeded. It marks every record that was passed in as
        ' saved, including clean records in a Sync that the MERGE skipped.
        For Each oRecord As DbSmsSpotlessProcessedOrderItem In atRecords
            oRecord.m_blnIsNew = False
            oRecord.m_blnIsDirty = False
        Next oRecord
        Return BulkMerge
    End Function

	''' <summary>
	''' Follows the same create, try, drop-in-Finally pattern as BulkMerge, but with a key-only temp
	''' table and a joined DELETE instead of a MERGE.
	''' </summary>
	Private Shared Function BulkDelete(ByVal atRecords As DbSmsSpotlessProcessedOrderItem(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Integer
        CreateDeleteSourceTempTable(scConnection, stTransaction)
        Try
            Dim drRow As DataRow
            ' The inner Try disposes the DataTable once the upload finishes, whether or not
            ' WriteToServer throws.
            Dim dtSource As DataTable = CreateBulkDeleteTable()
            Try

                For Each oRecord As DbSmsSpotlessProcessedOrderItem In atRecords
                    drRow = dtSource.NewRow()
                    oRecord.SetRowDelete(drRow)
                    dtSource.Rows.Add(drRow)
                Next

                'UPLOAD RECORDS TO TEMP
                Using bcTarget As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    ' #Source exists only in this connection's session, so the bulk copy has to
                    ' use the same connection and transaction that created it.
                    bcTarget.DestinationTableName = "#Source"
                    ' Columns are mapped by name, which works because the DataTable columns and
                    ' the temp table columns carry identical names.
                    For Each dcColumn As DataColumn In dtSource.Columns
                        bcTarget.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next

                    bcTarget.WriteToServer(dtSource)
                End Using
            Finally
                If (dtSource IsNot Nothing) Then
                    dtSource.Dispose()
                End If
            End Try

            'DELETE RECORDS
            Using scCommand As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' Returning from inside the Using and the Try still disposes the command and runs
                ' the outer Finally, so #Source is dropped after the row count has been read.
                Return scCommand.ExecuteNonQuery()
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
    End Function

	Private Shared Function ProcessMerge(ByVal atRecords As DbSmsSpotlessProcessedOrderItem(), ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes
        Dim intInsertCount As Integer
        Dim intUpdateCount As Integer
        Dim intDeleteCount As Integer

        Using drReader As SqlDataReader = scMerge.ExecuteReader()
            Try

                While (drReader.Read())
					' Index values start at 0 through the IDENTITY(0, 1) column and rows are
					' uploaded in array order, so the code treats the index as the record's array
					' position. For example, the third record gets index 2 and receives the
					' generated key; an updated record gets back the key it already had.
					If (Not drReader.IsDBNull(2)) Then
						atRecords(CInt(drReader(2))).SpotlessItemID = CInt(drReader(0))
					End If
					' $action yields 'INSERT', 'UPDATE' or 'DELETE'. Lowering the text makes the
					' match case-insensitive, and any other value is counted nowhere.
					Select Case CStr(drReader(1)).ToLower()
						Case "insert"
							intInsertCount += 1
                        Case "update"
                            intUpdateCount += 1
                        Case "delete"
                            intDeleteCount += 1
                    End Select
                End While

            Finally
                drReader.Close()
            End Try
        End Using

        ' The Changes constructor adds the three counts together to form Total.
        Return New Changes(intInsertCount, intUpdateCount, intDeleteCount)
    End Function

	''' <summary>
	''' Builds a DataTable with one row per record in array order and bulk copies it into #Source.
	''' __RecordIndex__ is not a DataTable column, so the mappings skip it and the server fills it
	''' from its identity.
	''' </summary>
	Private Shared Sub UploadMergeRecordsToTemp(ByVal atRecords As DbSmsSpotlessProcessedOrderItem(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Dim drRow As DataRow
        Dim dtSource As DataTable = CreateBulkMergeTable()
        Try

            For Each oRecord As DbSmsSpotlessProcessedOrderItem In atRecords
                drRow = dtSource.NewRow()
                oRecord.SetRowMerge(drRow)
                dtSource.Rows.Add(drRow)
            Next

            'UPLOAD RECORDS TO TEMP
            Using bcTarget As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                bcTarget.DestinationTableName = "#Source"
                For Each dcColumn As DataColumn In dtSource.Columns
                    bcTarget.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next

                ' The copy runs inside the caller's transaction, if there is one, so rolling that
                ' transaction back also discards the uploaded rows.
                bcTarget.WriteToServer(dtSource)
            End Using
        Finally
            If (dtSource IsNot Nothing) Then
                dtSource.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' LineNumber is VARCHAR(MAX) so that strings of any length fit. __RecordIndex__ numbers the
    ''' uploaded rows from 0. __MODIFIED__ is NOT NULL, which SetRowMerge satisfies by always
    ''' writing the flag. A second CREATE on the same session without a DROP in between would fail.
    ''' </summary>
    Protected Shared Sub CreateMergeSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Dim strCommand As String

        strCommand = "CREATE TABLE [#Source] ([SpotlessItemID] INT, [OrderID] INT, [ProductID] INT, [LineNumber] VARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    Protected Shared Sub CreateDeleteSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Dim strCommand As String

        strCommand = "CREATE TABLE [#Source] ([SpotlessItemID] INT)"

        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Called from the Finally blocks of both the synchronous and the asynchronous bulk paths, so
    ''' #Source is gone after each bulk call ends, whether it succeeded or failed.
    ''' </summary>
    Protected Shared Sub DropSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Dim strCommand As String

        strCommand = "DROP TABLE [#Source]"

        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The DataTable name is only a label. SqlBulkCopy needs the column names to match #Source,
    ''' since its mappings are built by name, and the column positions 0 to 4 must match
    ''' SetRowMerge.
    ''' </summary>
    Private Shared Function CreateBulkMergeTable() As DataTable
        Dim dtSource As New DataTable("SpotlessProcessedOrdersItems")
        dtSource.Columns.Add("SpotlessItemID", GetType(Integer))
        dtSource.Columns.Add("OrderID", GetType(Integer))
        dtSource.Columns.Add("ProductID", GetType(Integer))
        dtSource.Columns.Add("LineNumber", GetType(String))
        dtSource.Columns.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
        Return dtSource
    End Function

    ''' <summary>
    ''' Holds the single key column that SetRowDelete fills.
    ''' </summary>
    Private Shared Function CreateBulkDeleteTable() As DataTable
        Dim dtSource As New DataTable("SpotlessProcessedOrdersItems")
        dtSource.Columns.Add("SpotlessItemID", GetType(Integer))
        Return dtSource
    End Function

#End Region

#Region "Protected Load Helpers"

	''' <summary>
	''' ExecuteScalar returns the first column of the first row, or Nothing when the result has no
	''' rows.
	''' </summary>
	Protected Shared Function LoadFromScalar(ByVal scCommand As SqlCommand) As Object
        Return scCommand.ExecuteScalar()
    End Function

	''' <summary>
	''' Reads only the first row and ignores any others, returning Nothing when there are no rows.
	''' It uses the positional constructor, so the command must select the four columns in
	''' CreateSelect's order.
	''' </summary>
	Protected Shared Function LoadFromCommand(ByVal scCommand As SqlCommand) As DbSmsSpotlessProcessedOrderItem

        LoadFromCommand = Nothing

        Using drReader As SqlDataReader = scCommand.ExecuteReader()
            Try

                If (drReader.Read()) Then
                    LoadFromCommand = New DbSmsSpotlessProcessedOrderItem(drReader)
                End If

            Finally
                drReader.Close()
            End Try
        End Using
    End Function

	''' <summary>
	''' Builds one record per row through the positional constructor and returns an empty list when
	''' the reader has no rows.
	''' </summary>
	Protected Shared Function LoadFromCommandList(ByVal scCommand As SqlCommand) As List(Of DbSmsSpotlessProcessedOrderItem)
        LoadFromCommandList = New List(Of DbSmsSpotlessProcessedOrderItem)()

        Using drReader As SqlDataReader = scCommand.ExecuteReader()
            Try

                While (drReader.Read())
                    LoadFromCommandList.Add(New DbSmsSpotlessProcessedOrderItem(drReader))
                End While

            Finally
                drReader.Close()
            End Try
        End Using
    End Function

#End Region

#Region "Protected Helpers"

	''' <summary>
	''' Setting Value after construction keeps the explicit SqlDbType rather than letting the type
	''' be inferred from the value.
	''' </summary>
	Protected Shared Function CreateParam(ByVal strName As String, ByVal sdtType As SqlDbType, ByVal objValue As Object) As SqlParameter
        CreateParam = New SqlParameter(strName, sdtType)
		CreateParam.Value = objValue
    End Function

#End Region

#Region "Protected Commands"

    Protected Shared Function CreateCount(ByVal astrWhere As String(), ByVal aspParams As SqlParameter(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String

        strCommand = "SELECT COUNT(*)" & vbNewLine &
            "FROM [SpotlessProcessedOrdersItems]"
        If (astrWhere IsNot Nothing AndAlso astrWhere.Length > 0) Then
            strCommand &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine &
                                                  "AND (", astrWhere) & ")"
        End If

        CreateCount = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateCount.CommandTimeout = SQLTIMEOUT
        If (aspParams IsNot Nothing AndAlso aspParams.Length > 0) Then
            CreateCount.Parameters.AddRange(aspParams)
        End If
    End Function

    ''' <summary>
    ''' Passes -1 as the limit, which CreateSelect treats as no TOP clause.
    ''' </summary>
    Protected Shared Function CreateSelect(ByVal astrWhere As String(), ByVal aspParams As SqlParameter(), ByVal astrSort As String(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
    End Function

	Protected Shared Function CreateSelect(ByVal astrWhere As String(), ByVal aspParams As SqlParameter(), ByVal astrSort As String(), ByVal intLimit As Integer, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String

        If (intLimit < 0) Then
            strCommand = "SELECT "
        Else
            strCommand = "SELECT TOP (" & CStr(intLimit) & ") "
        End If

        ' This fixed column order is what the positional constructor and EscapedSelectFields
        ' depend on.
        strCommand &= "[SpotlessItemID], [OrderID], [ProductID], [LineNumber]" & vbNewLine &
            "FROM [SpotlessProcessedOrdersItems]"
        If (astrWhere IsNot Nothing AndAlso astrWhere.Length > 0) Then
            strCommand &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine &
                                                  "AND (", astrWhere) & ")"
        End If
        ' Sort fragments are raw SQL joined with commas, for example {"[LineNumber]", "[ProductID]
        ' DESC"}.
        If (astrSort IsNot Nothing AndAlso astrSort.Length > 0) Then
            strCommand &= vbNewLine & "ORDER BY " & String.Join(", ", astrSort)
        End If

        CreateSelect = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateSelect.CommandTimeout = SQLTIMEOUT
        ' The given parameter objects become part of this command's collection, so the same
        ' SqlParameter instances cannot be added to a second command while this one holds them.
        If (aspParams IsNot Nothing AndAlso aspParams.Length > 0) Then
            CreateSelect.Parameters.AddRange(aspParams)
        End If
    End Function

    ''' <summary>
    ''' The OUTPUT clause writes the new identity into a table variable, and the final SELECT
    ''' returns it as a one-row result that ExecuteScalar reads. The parameters are added in the
    ''' order that SetParamsInsert fills them.
    ''' </summary>
    Private Shared Function CreateInsert(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String

		strCommand = "DECLARE @Output TABLE([SpotlessItemID] INT);" & vbNewLine &
            "INSERT INTO [SpotlessProcessedOrdersItems] ([OrderID], [ProductID], [LineNumber])" & vbNewLine &
			"OUTPUT INSERTED.[SpotlessItemID] INTO @Output" & vbNewLine &
            "VALUES (@OrderID, @ProductID, @LineNumber);" & vbNewLine &
            "SELECT * FROM @Output"

        CreateInsert = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateInsert.CommandTimeout = SQLTIMEOUT

		'ORDERID
		CreateInsert.Parameters.Add("@OrderID", SqlDbType.Int)
		'PRODUCTID
		CreateInsert.Parameters.Add("@ProductID", SqlDbType.Int)
		'LINENUMBER
		CreateInsert.Parameters.Add("@LineNumber", SqlDbType.VarChar)
    End Function

    ''' <summary>
    ''' Writes all three data columns whether or not each one changed, and touches only the row
    ''' whose key matches.
    ''' </summary>
    Private Shared Function CreateUpdate(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String

        strCommand = "UPDATE [SpotlessProcessedOrdersItems]" & vbNewLine &
            "SET [OrderID] = @OrderID, [ProductID] = @ProductID, [LineNumber] = @LineNumber" & vbNewLine &
            "WHERE ([SpotlessItemID] = @SpotlessItemID)"

        CreateUpdate = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateUpdate.CommandTimeout = SQLTIMEOUT

		'SPOTLESSITEMID
		CreateUpdate.Parameters.Add("@SpotlessItemID", SqlDbType.Int)
		'ORDERID
		CreateUpdate.Parameters.Add("@OrderID", SqlDbType.Int)
		'PRODUCTID
		CreateUpdate.Parameters.Add("@ProductID", SqlDbType.Int)
		'LINENUMBER
		CreateUpdate.Parameters.Add("@LineNumber", SqlDbType.VarChar)
    End Function

    ''' <summary>
    ''' Removes at most one row, since the row is chosen by its identity key.
    ''' </summary>
    Private Shared Function CreateDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String

        strCommand = "DELETE FROM [SpotlessProcessedOrdersItems]" & vbNewLine &
            "WHERE [SpotlessItemID] = @SpotlessItemID"

        CreateDelete = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateDelete.CommandTimeout = SQLTIMEOUT

		'SPOTLESSITEMID
		CreateDelete.Parameters.Add("@SpotlessItemID", SqlDbType.Int)
    End Function

    Private Shared Function CreateBulkMerge(ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal astrPartitionFields As String(), _
     ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String

        strCommand = "DECLARE @Output TABLE([SpotlessItemID] INT, [__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbNewLine &
            "MERGE INTO [SpotlessProcessedOrdersItems] AS d" & vbNewLine &
            "USING [#Source] AS s" & vbNewLine &
            "ON (((d.[SpotlessItemID] IS NOT NULL AND s.[SpotlessItemID] IS NOT NULL AND d.[SpotlessItemID] = s.[SpotlessItemID]) OR (d.[SpotlessItemID] IS NULL AND s.[SpotlessItemID] IS NULL)))" & vbNewLine
        If (astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0) Then
            ' For example, {"OrderID"} appends "AND (d.[OrderID] = s.[OrderID])", with each name
            ' bracket-escaped.
            strCommand &= "AND (" & String.Join(") AND (", (From strField In astrPartitionFields Select "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray()) & ")" & vbNewLine
        End If
        If (blnInsert) Then
            ' The key is not inserted, so the table generates it and the OUTPUT clause reports it.
            strCommand &= "WHEN NOT MATCHED BY TARGET" & vbNewLine &
                "    THEN INSERT ([OrderID], [ProductID], [LineNumber])" & vbNewLine &
                "    VALUES (s.[OrderID], s.[ProductID], s.[LineNumber])" & vbNewLine
        End If
        If (blnDelete) Then
            If (astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0) Then
                ' This condition refers to @ parameters named after each field, so a caller that
                ' passes partition fields must add those parameters to the returned command
                ' itself.
                strCommand &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", (From strField In astrPartitionFields Select "d." & EscapeSqlName(strField) & " = @" & strField).ToArray()) & ")" & vbNewLine
            Else
                ' Without partitioning, every target row that has no source row is deleted.
                strCommand &= "WHEN NOT MATCHED BY SOURCE" & vbNewLine
            End If
            strCommand &= "    THEN DELETE" & vbNewLine
        End If
        If (blnUpdate) Then
            ' Only rows whose uploaded __MODIFIED__ flag is 1 are rewritten. Matched rows with the
            ' flag at 0 produce no action and no output row.
            strCommand &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbNewLine &
                "    THEN UPDATE SET d.[OrderID] = s.[OrderID], d.[ProductID] = s.[ProductID], d.[LineNumber] = s.[LineNumber]" & vbNewLine
        End If
        ' MERGE must end with a semicolon. The columns of @Output (key, action, row index) are in
        ' the order ProcessMerge reads them at positions 0, 1 and 2.
        strCommand &= "OUTPUT INSERTED.[SpotlessItemID], $action, s.[__RecordIndex__] INTO @Output;" & vbNewLine &
            "SELECT * FROM @Output"

        CreateBulkMerge = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateBulkMerge.CommandTimeout = SQLTIMEOUT
    End Function

    Private Shared Function CreateBulkDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strCommand As String

        ' Joins on the same key rule as the MERGE, so #Source keys that have no table row delete
        ' nothing.
        strCommand = "DELETE d" & vbNewLine &
            "FROM [SpotlessProcessedOrdersItems] d" & vbNewLine &
            "INNER JOIN [#Source] s ON (((d.[SpotlessItemID] IS NOT NULL AND s.[SpotlessItemID] IS NOT NULL AND d.[SpotlessItemID] = s.[SpotlessItemID]) OR (d.[SpotlessItemID] IS NULL AND s.[SpotlessItemID] IS NULL)))"

        CreateBulkDelete = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateBulkDelete.CommandTimeout = SQLTIMEOUT
    End Function

    Private Shared Function EscapeSqlName(ByVal strName As String) As String
        ' Wraps the name in brackets and doubles any closing bracket, so "a]b" becomes "[a]]b]".
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function

#End Region

#Region "Helper Types"

	''' <summary>
	''' Resolves column positions by name for a reader whose select list differs from
	''' CreateSelect's. The result is passed to the public constructor, where -1 marks a column that
	''' is absent.
	''' </summary>
	Public NotInheritable Class Ordinals
		Public FieldSpotlessItemID As Integer
		Public FieldOrderID As Integer
		Public FieldProductID As Integer
		Public FieldLineNumber As Integer

		Public Sub New(ByVal drReader As SqlDataReader, Optional ByVal strFieldPrefix As String = Nothing)
			Dim lstNames As New List(Of String)
			For intIndex As Integer = 0 To drReader.FieldCount - 1
				' Reader names are lowercased so the lookup ignores case. The prefix is not
				' lowercased, so it only matches when given in lower case. IndexOf returns -1 for
				' a missing column and the first position when a name appears more than once.
				lstNames.Add(drReader.GetName(intIndex).ToLower())
			Next
			' If(strFieldPrefix, String.Empty) turns Nothing into no prefix, while a prefix of
			' "i_" makes the lookup search for "i_spotlessitemid".
			FieldSpotlessItemID = lstNames.IndexOf(If(strFieldPrefix, String.Empty) & "spotlessitemid")
			FieldOrderID = lstNames.IndexOf(If(strFieldPrefix, String.Empty) & "orderid")
			FieldProductID = lstNames.IndexOf(If(strFieldPrefix, String.Empty) & "productid")
			FieldLineNumber = lstNames.IndexOf(If(strFieldPrefix, String.Empty) & "linenumber")
		End Sub
	End Class

	''' <summary>
	''' Counts returned by the bulk save and sync methods; for example, New Changes(2, 1, 0) gives
	''' Total 3.
	''' </summary>
	Public Structure Changes
		Public Total As Integer
		Public Inserted As Integer
		Public Updated As Integer
		Public Deleted As Integer

		Public Sub New(ByVal intInserted As Integer, ByVal intUpdated As Integer, ByVal intDeleted As Integer)
			Total = intInserted + intUpdated + intDeleted
			Inserted = intInserted
			Updated = intUpdated
			Deleted = intDeleted
		End Sub
	End Structure

#End Region

#Region "Async Load & Save"

	''' <summary>
	'''Returns the count of records
	'''</summary>
    Public Shared Async Function GetCountAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            ' Same count query as GetCount, with the scalar read awaited instead of blocking.
            Return CInt(Await LoadFromScalarAsync(scCommand))
        End Using
    End Function

	''' <summary>
	'''Loads all records
	'''</summary>
    Public Shared Async Function LoadAllAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsSpotlessProcessedOrderItem))
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            ' Same unfiltered, unordered SELECT as LoadAll, with the rows read asynchronously.
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function

	''' <summary>
	'''Loads a single record based on the given ID
	'''</summary>
    Public Shared Async Function LoadByIDAsync(ByVal intSpotlessItemID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsSpotlessProcessedOrderItem)
        Using scCommand As SqlCommand = CreateSelect(New String() {"[SpotlessItemID] = @SpotlessItemID"}, New SqlParameter() {CreateParam("@SpotlessItemID", SqlDbType.Int, intSpotlessItemID)}, Nothing, scConnection, stTransaction)
            ' Returns Nothing when no row has the given key, just as LoadByID does.
            Return Await LoadFromCommandAsync(scCommand)
        End Using
    End Function

	''' <summary>
	'''Saves the current record
	'''</summary>
    Public Async Function SaveAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task

        ' Uses the same insert-or-update choice as Save. The flags are cleared only after the
        ' awaited command completes without throwing.
        If (m_blnIsNew) Then					' INSERT a new record
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                SpotlessItemID = CInt(Await scCommand.ExecuteScalarAsync())
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf (m_blnIsDirty) Then				' UPDATE an existing record
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Function

	''' <summary>
	'''Deletes the current record from the database
	'''</summary>
    Public Async Function DeleteAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
        ' As in Delete, a record that was never inserted causes no database call.
        If Not m_blnIsNew Then
            ' DELETE the record from the table
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
            End Using
        End If
    End Function

	''' <summary>
	'''Saves the given records if needed
	'''</summary>
    Public Shared Async Function SaveAsync(ByVal lstRecords As List(Of DbSmsSpotlessProcessedOrderItem), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        ' Only new or dirty records are collected for the merge, exactly as in the synchronous
        ' list Save.
        Dim llToSave As New LinkedList(Of DbSmsSpotlessProcessedOrderItem)
        For Each oItem As DbSmsSpotlessProcessedOrderItem In lstRecords
            If (oItem.m_blnIsNew OrElse oItem.m_blnIsDirty) Then
                llToSave.AddLast(oItem)
            End If
        Next oItem

        Return Await BulkMergeAsync(llToSave.ToArray(), True, True, False, scConnection, stTransaction)
    End Function

	''' <summary>
	'''Synchronizes the given records with the database
	'''</summary>
    Public Shared Async Function SyncAsync(ByVal lstRecords As List(Of DbSmsSpotlessProcessedOrderItem), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        ' Like Sync, this deletes every table row whose key is absent from the given list.
        Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
    End Function

	''' <summary>
	'''Deletes the given records from the database
	'''</summary>
    Public Shared Async Function DeleteAsync(ByVal lstRecords As List(Of DbSmsSpotlessProcessedOrderItem), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        ' Resolves to the number of rows the joined DELETE removed.
        Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)
    End Function

	''' <summary>
	'''Loads all records of the given order
	'''</summary>
    Public Shared Async Function LoadByOrderIDAsync(ByVal intOrderID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsSpotlessProcessedOrderItem))
        Using scCommand As SqlCommand = CreateSelect(New String() {"[OrderID] = @OrderID"}, New SqlParameter() {CreateParam("@OrderID", SqlDbType.Int, intOrderID)}, Nothing, scConnection, stTransaction)
            ' Resolves to an empty list when the order has no items.
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function

#End Region

#Region "Private Async Bulk Transactions"

	''' <summary>
	''' Follows the same sequence as BulkMerge. cChanges is declared outside the Try so the result
	''' survives the Using and Finally blocks. The drop in the Finally calls the synchronous helper,
	''' which blocks the thread for that one command.
	''' </summary>
	Private Shared Async Function BulkMergeAsync(ByVal atRecords As DbSmsSpotlessProcessedOrderItem(), ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Changes)
        Dim cChanges As Changes
        Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)
        Try
            Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)
            Using scCommand As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                cChanges = Await ProcessMergeAsync(atRecords, scCommand, scConnection, stTransaction)
            End Using
        Finally
            ' Runs whether the upload or the merge succeeded or failed, so the next bulk call on
            ' this session can create #Source again.
            DropSourceTempTable(scConnection, stTransaction)
        End Try
        ' Reached only after the merge succeeded; every passed record is marked as saved,
        ' including ones the MERGE did not change.
        For Each oRecord As DbSmsSpotlessProcessedOrderItem In atRecords
            oRecord.m_blnIsNew = False
            oRecord.m_blnIsDirty = False
        Next oRecord
        Return cChanges
    End Function

	''' <summary>
	''' Creating the temp table and running the DELETE are awaited. The bulk copy uses the blocking
	''' WriteToServer, and the drop in the Finally uses the synchronous helper.
	''' </summary>
	Private Shared Async Function BulkDeleteAsync(ByVal atRecords As DbSmsSpotlessProcessedOrderItem(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Integer)
        Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)
        Try
            Dim drRow As DataRow
            Dim dtSource As DataTable = CreateBulkDeleteTable()
            Try

                For Each oRecord As DbSmsSpotlessProcessedOrderItem In atRecords
                    drRow = dtSource.NewRow()
                    oRecord.SetRowDelete(drRow)
                    dtSource.Rows.Add(drRow)
                Next

                'UPLOAD RECORDS TO TEMP
                Using bcTarget As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    ' #Source belongs to this connection's session, so the same connection and
                    ' transaction must be used here as for the CREATE.
                    bcTarget.DestinationTableName = "#Source"
                    For Each dcColumn As DataColumn In dtSource.Columns
                        bcTarget.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next

                    bcTarget.WriteToServer(dtSource)
                End Using
            Finally
                If (dtSource IsNot Nothing) Then
                    dtSource.Dispose()
                End If
            End Try

            'DELETE RECORDS
            Using scCommand As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' Awaiting inside the Using and the Try still disposes the command and drops
                ' #Source once the count is available.
                Return Await scCommand.ExecuteNonQueryAsync()
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
    End Function

	''' <summary>
	''' Reads the same key, action and row index output as ProcessMerge, and writes keys back into
	''' atRecords by the same index rule.
	''' </summary>
	Private Shared Async Function ProcessMergeAsync(ByVal atRecords As DbSmsSpotlessProcessedOrderItem(), ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Changes)
        Dim intInsertCount As Integer
        Dim intUpdateCount As Integer
        Dim intDeleteCount As Integer

        Using drReader As SqlDataReader = Await scMerge.ExecuteReaderAsync()
            Try

                While (Await drReader.ReadAsync())
					If (Not drReader.IsDBNull(2)) Then
						' The index maps back to the array position because upload order and the
						' zero-based identity line up; deletes carry NULL and are skipped.
						atRecords(CInt(drReader(2))).SpotlessItemID = CInt(drReader(0))
					End If
					Select Case CStr(drReader(1)).ToLower()
						Case "insert"
							intInsertCount += 1
                        Case "update"
                            intUpdateCount += 1
                        Case "delete"
                            intDeleteCount += 1
                    End Select
                End While

            Finally
                drReader.Close()
            End Try
        End Using

        ' Total is the sum of the three counts, computed in the Changes constructor.
        Return New Changes(intInsertCount, intUpdateCount, intDeleteCount)
    End Function

	''' <summary>
	''' Fills the merge DataTable in array order just as UploadMergeRecordsToTemp does, but awaits
	''' the bulk copy.
	''' </summary>
	Private Shared Async Function UploadMergeRecordsToTempAsync(ByVal atRecords As DbSmsSpotlessProcessedOrderItem(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
        Dim drRow As DataRow
        Dim dtSource As DataTable = CreateBulkMergeTable()
        Try

            For Each oRecord As DbSmsSpotlessProcessedOrderItem In atRecords
                drRow = dtSource.NewRow()
                oRecord.SetRowMerge(drRow)
                dtSource.Rows.Add(drRow)
            Next

            'UPLOAD RECORDS TO TEMP
            Using bcTarget As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                bcTarget.DestinationTableName = "#Source"
                For Each dcColumn As DataColumn In dtSource.Columns
                    bcTarget.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next

                ' WriteToServerAsync uploads within the caller's transaction, and the server
                ' assigns __RecordIndex__ values in upload order.
                Await bcTarget.WriteToServerAsync(dtSource)
            End Using
        Finally
            If (dtSource IsNot Nothing) Then
                dtSource.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Creates the same #Source schema as CreateMergeSourceTempTable, and it must be called on the
    ''' connection that the upload and merge will use.
    ''' </summary>
    Protected Shared Async Function CreateMergeSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
        Dim strCommand As String

        strCommand = "CREATE TABLE [#Source] ([SpotlessItemID] INT, [OrderID] INT, [ProductID] INT, [LineNumber] VARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            Await scCommand.ExecuteNonQueryAsync()
        End Using
    End Function

    ''' <summary>
    ''' Creates the key-only #Source that BulkDeleteAsync fills.
    ''' </summary>
    Protected Shared Async Function CreateDeleteSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
        Dim strCommand As String

        strCommand = "CREATE TABLE [#Source] ([SpotlessItemID] INT)"

        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            Await scCommand.ExecuteNonQueryAsync()
        End Using
    End Function

    ''' <summary>
    ''' Awaited counterpart of DropSourceTempTable, issuing the same DROP of the session's #Source.
    ''' </summary>
    Protected Shared Async Function DropSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
        Dim strCommand As String

        strCommand = "DROP TABLE [#Source]"

        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            Await scCommand.ExecuteNonQueryAsync()
        End Using
    End Function

#End Region

#Region "Protected Async Load Helpers"

	''' <summary>
	''' Resolves to the first column of the first row, or Nothing when the result has no rows.
	''' </summary>
	Protected Shared Async Function LoadFromScalarAsync(ByVal scCommand As SqlCommand) As Task(Of Object)
        Return Await scCommand.ExecuteScalarAsync()
    End Function

	''' <summary>
	''' Reads only the first row; the result stays Nothing when the reader is empty.
	''' </summary>
	Protected Shared Async Function LoadFromCommandAsync(ByVal scCommand As SqlCommand) As Task(Of DbSmsSpotlessProcessedOrderItem)
        Dim oRecord As DbSmsSpotlessProcessedOrderItem = Nothing

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try

                If (Await drReader.ReadAsync()) Then
                    oRecord = New DbSmsSpotlessProcessedOrderItem(drReader)
                End If

            Finally
                drReader.Close()
            End Try
        End Using

        Return oRecord
    End Function

	''' <summary>
	''' Builds one record per row through the positional constructor, so the command must select
	''' CreateSelect's four columns in order.
	''' </summary>
	Protected Shared Async Function LoadFromCommandListAsync(ByVal scCommand As SqlCommand) As Task(Of List(Of DbSmsSpotlessProcessedOrderItem))
        Dim lstRecords As New List(Of DbSmsSpotlessProcessedOrderItem)()

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try

                While (Await drReader.ReadAsync())
                    lstRecords.Add(New DbSmsSpotlessProcessedOrderItem(drReader))
                End While

            Finally
                drReader.Close()
            End Try
        End Using

        Return lstRecords
    End Function

#End Region

End Class

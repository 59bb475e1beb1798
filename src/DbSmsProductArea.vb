' Maps rows of the ProductArea table to objects and moves them between SQL Server and memory, one
' row at a time or in bulk, with a synchronous and an awaitable form of each operation. Loads
' build objects from a SqlDataReader either by fixed column position or through Ordinals, and the
' setters track changes in new and dirty flags that decide whether Save inserts, updates or does
' nothing. Bulk operations copy records into the session temp table #Source with SqlBulkCopy, run
' one MERGE or joined DELETE against it, and then drop it, so they need an open connection and
' must not overlap on that connection. The MERGE output feeds generated keys back into the records
' by upload position and is tallied into a Changes value.
Option Strict On

Imports System.Data.SqlClient
Imports System.ComponentModel

Friend Class DbSmsProductArea
	Implements INotifyPropertyChanged

	#Region "Properties"

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' Assigned as CommandTimeout on each SqlCommand this class builds; the SqlBulkCopy instances
	''' do not receive it and keep their own timeout.
	''' </summary>
	Public Const SQLTIMEOUT As Integer = 30000

	''' <summary>
	''' Name of the flag column shared by CreateBulkMergeTable, the CREATE TABLE text for #Source
	''' and the WHEN MATCHED test in CreateBulkMerge; the temp table text spells it literally, so
	''' the two must be kept equal by hand.
	''' </summary>
	Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

	Private m_intProductAreaID As Integer
	Private m_strProductAreaDescription As String
	Private m_blnProductAreaActive As Boolean
	''' <summary>
	''' Database NULL is read into Nothing here, and every write path turns Nothing back into
	''' DBNull.Value.
	''' </summary>
	Private m_intProductAreaSortOrder As Nullable(Of Integer)

	''' <summary>
	''' Set only by the public parameterless constructor and cleared by a successful Save or bulk
	''' merge; it selects INSERT over UPDATE and makes the single-record Delete send nothing.
	''' </summary>
	Private m_blnIsNew As Boolean
	''' <summary>
	''' Set by every setter except ProductAreaID's and cleared after a successful save; it is also
	''' uploaded as the __MODIFIED__ column, so the bulk MERGE updates only rows whose flag is set.
	''' </summary>
	Private m_blnIsDirty As Boolean

	''' <summary>
	''' Lists the same four columns in the same order as the SELECT list in CreateSelect, the order
	''' the positional reader constructor depends on.
	''' </summary>
	Public Shared ReadOnly EscapedSelectFields() As String = {"[ProductAreaID]", "[ProductAreaDescription]", "[ProductAreaActive]", "[ProductAreaSortOrder]"}

	Public Property ProductAreaID() As Integer
		Get
			Return m_intProductAreaID
		End Get
		Set(ByVal value As Integer)
			' Unlike the other setters this one leaves the dirty flag alone, so writing back a
			' generated key, as Save and ProcessMerge do, does not by itself schedule an UPDATE.
			If Not Object.Equals(m_intProductAreaID, value) Then
				m_intProductAreaID = value
				RaisePropertyChanged("ProductAreaID")
			End If
		End Set
	End Property

	Public Property ProductAreaDescription() As String
		Get
			Return m_strProductAreaDescription
		End Get
		Set(ByVal value As String)
			' Object.Equals treats two Nothing values as equal, so assigning Nothing over Nothing
			' raises no event and leaves the record clean.
			If Not Object.Equals(m_strProductAreaDescription, value) Then
				m_strProductAreaDescription = value
				m_blnIsDirty = True
				RaisePropertyChanged("ProductAreaDescription")
			End If
		End Set
	End Property

	Public Property ProductAreaActive() As Boolean
		Get
			Return m_blnProductAreaActive
		End Get
		Set(ByVal value As Boolean)
			If Not Object.Equals(m_blnProductAreaActive, value) Then
				m_blnProductAreaActive = value
				m_blnIsDirty = True
				RaisePropertyChanged("ProductAreaActive")
			End If
		End Set
	End Property

	Public Property ProductAreaSortOrder() As Nullable(Of Integer)
		Get
			Return m_intProductAreaSortOrder
		End Get
		Set(ByVal value As Nullable(Of Integer))
			' The comparison covers the empty case too: Nothing over Nothing is no change, while 5
			' over Nothing marks the record dirty and raises the event.
			If Not Object.Equals(m_intProductAreaSortOrder, value) Then
				m_intProductAreaSortOrder = value
				m_blnIsDirty = True
				RaisePropertyChanged("ProductAreaSortOrder")
			End If
		End Set
	End Property

	#End Region

	#Region "Init / Load"

	Public Sub New()
		' Only this constructor marks a record as new; its ProductAreaID stays 0 until Save or a
		' bulk merge writes back the key the database generated.
		m_blnIsNew = True
	End Sub

	''' <summary>
	''' Reads by fixed positions 0 to 3, so the command must return columns in the order
	''' CreateSelect writes them. Only position 3 checks for NULL; a NULL in the first three
	''' positions makes the CType conversion throw.
	''' </summary>
	Protected Sub New(ByVal drReader As SqlDataReader)
		m_intProductAreaID = CType(drReader(0), Integer)
		m_strProductAreaDescription = CType(drReader(1), String)
		m_blnProductAreaActive = CType(drReader(2), Boolean)
		m_intProductAreaSortOrder = If(Not drReader.IsDBNull(3), CType(drReader(3), Integer), CType(Nothing, Nullable(Of Integer)))
	End Sub

	''' <summary>
	''' Serves readers with other column layouts: each field is read only when Ordinals found its
	''' column, otherwise it keeps its default of 0, Nothing or False. The record is not marked new,
	''' so Save treats it as an existing row.
	''' </summary>
	Public Sub New(ByVal drReader As SqlDataReader, ByVal oOrdinals As Ordinals)
		If oOrdinals.FieldProductAreaID > -1 Then m_intProductAreaID = CType(drReader(oOrdinals.FieldProductAreaID), Integer)
		If oOrdinals.FieldProductAreaDescription > -1 Then m_strProductAreaDescription = CType(drReader(oOrdinals.FieldProductAreaDescription), String)
		If oOrdinals.FieldProductAreaActive > -1 Then m_blnProductAreaActive = CType(drReader(oOrdinals.FieldProductAreaActive), Boolean)
		If oOrdinals.FieldProductAreaSortOrder > -1 Then m_intProductAreaSortOrder = If(Not drReader.IsDBNull(oOrdinals.FieldProductAreaSortOrder), CType(drReader(oOrdinals.FieldProductAreaSortOrder), Integer), CType(Nothing, Nullable(Of Integer)))
	End Sub

	#End Region

	#Region "Events"

	Protected Sub RaisePropertyChanged(ByVal strPropertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
	End Sub

	#End Region

	#Region "Set Params"

	''' <summary>
	''' Fills parameters by index, not by name, so the order must match the Parameters.Add calls in
	''' CreateInsert: description, active flag, sort order. Nothing values are sent as DBNull.Value
	''' so the column receives NULL.
	''' </summary>
	Protected Sub SetParamsInsert(ByVal scCommand As SqlCommand)
		scCommand.Parameters(0).Value = If(m_strProductAreaDescription IsNot Nothing, CType(m_strProductAreaDescription, Object), DBNull.Value)
		scCommand.Parameters(1).Value = m_blnProductAreaActive
		scCommand.Parameters(2).Value = If(m_intProductAreaSortOrder.HasValue, CType(m_intProductAreaSortOrder.Value, Object), DBNull.Value)
	End Sub

	''' <summary>
	''' Index 0 is the key used in the WHERE clause of CreateUpdate; the remaining indexes follow
	''' its Parameters.Add order.
	''' </summary>
	Protected Sub SetParamsUpdate(ByVal scCommand As SqlCommand)
		scCommand.Parameters(0).Value = m_intProductAreaID
		scCommand.Parameters(1).Value = If(m_strProductAreaDescription IsNot Nothing, CType(m_strProductAreaDescription, Object), DBNull.Value)
		scCommand.Parameters(2).Value = m_blnProductAreaActive
		scCommand.Parameters(3).Value = If(m_intProductAreaSortOrder.HasValue, CType(m_intProductAreaSortOrder.Value, Object), DBNull.Value)
	End Sub

	Protected Sub SetParamsDelete(ByVal scCommand As SqlCommand)
		scCommand.Parameters(0).Value = m_intProductAreaID
	End Sub

	''' <summary>
	''' Positions follow the columns of CreateBulkMergeTable, with the dirty flag last so it lands
	''' in __MODIFIED__; a new record writes its key as 0.
	''' </summary>
	Protected Sub SetRowMerge(ByVal drRow As DataRow)
		drRow(0) = m_intProductAreaID
		drRow(1) = m_strProductAreaDescription
		drRow(2) = m_blnProductAreaActive
		drRow(3) = If(m_intProductAreaSortOrder.HasValue, CType(m_intProductAreaSortOrder.Value, Object), DBNull.Value)
		drRow(4) = m_blnIsDirty
	End Sub

	''' <summary>
	''' Fills the single key column of CreateBulkDeleteTable.
	''' </summary>
	Protected Sub SetRowDelete(ByVal drRow As DataRow)
		drRow(0) = m_intProductAreaID
	End Sub

	#End Region

	#Region "Shared Methods"

	''' <summary>
	''' No WHERE clauses are passed, so every row is counted; COUNT(*) comes back as the single
	''' value ExecuteScalar reads.
	''' </summary>
	Public Shared Function GetCount(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer
		Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
			Return CType(LoadFromScalar(scCommand), Integer)
		End Using
	End Function

	''' <summary>
	''' No filter or sort is given, so rows arrive in whatever order the server returns them.
	''' </summary>
	Public Shared Function LoadAll(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As List(Of DbSmsProductArea)
		Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
			Return LoadFromCommandList(scCommand)
		End Using
	End Function

	''' <summary>
	''' Returns Nothing when no row has the key; the key travels as an Int parameter rather than
	''' inside the SQL text.
	''' </summary>
	Public Shared Function LoadByID(ByVal intProductAreaID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As DbSmsProductArea
		Using scCommand As SqlCommand = CreateSelect(New String() {"[ProductAreaID] = @ProductAreaID"}, New SqlParameter() {CreateParam("@ProductAreaID", SqlDbType.Int, intProductAreaID)}, Nothing, scConnection, stTransaction)
			Return LoadFromCommand(scCommand)
		End Using
	End Function

	#End Region

	#Region "Instance Methods"

	''' <summary>
	''' A new record gets an INSERT, an existing dirty one an UPDATE, and an existing clean one no
	''' round trip at all. If execution throws, the flag assignments are skipped, so a retry sends
	''' the same statement again.
	''' </summary>
	Public Sub Save(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)
		If m_blnIsNew Then
			Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
				SetParamsInsert(scCommand)
				' ExecuteScalar returns the first column of the first row of "SELECT * FROM
				' @Output", which is the key the INSERT produced.
				ProductAreaID = CType(scCommand.ExecuteScalar(), Integer)
				m_blnIsNew = False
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

	Public Sub Delete(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)
		' A new record has no row in the table yet, so nothing is sent.
		If Not m_blnIsNew Then
			Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
				SetParamsDelete(scCommand)
				scCommand.ExecuteNonQuery()
			End Using
		End If
	End Sub

	#End Region

	#Region "Bulk Save / Sync"

	''' <summary>
	''' Only new or dirty records are uploaded, and the MERGE is built without its delete branch, so
	''' table rows missing from the list stay untouched. An empty selection still creates, fills and
	''' drops #Source and returns zero counts.
	''' </summary>
	Public Shared Function Save(ByVal lstRecords As List(Of DbSmsProductArea), ByVal scConnection As SqlConnection, ByVal Optional stTransaction As SqlTransaction = Nothing) As Changes
		Dim record As DbSmsProductArea

		' ToArray keeps the list order, which matters because array positions become the
		' __RecordIndex__ values that ProcessMerge uses to write keys back.
		Dim lstChanged As New LinkedList(Of DbSmsProductArea)()

		For Each record In lstRecords
			If record.m_blnIsNew OrElse record.m_blnIsDirty Then
				lstChanged.AddLast(record)
			End If
		Next

		Return BulkMerge(lstChanged.ToArray(), True, True, False, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Uploads every record and enables the delete branch, so any ProductArea row whose key is
	''' absent from lstRecords is deleted; passing a partial list removes the rest of the table.
	''' Unchanged records match but are not rewritten, because their __MODIFIED__ flag is 0.
	''' </summary>
	Public Shared Function Sync(ByVal lstRecords As List(Of DbSmsProductArea), ByVal scConnection As SqlConnection, ByVal Optional stTransaction As SqlTransaction = Nothing) As Changes
		Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Deletes, in one statement, the rows whose keys appear in the list and returns the number of
	''' rows removed; the records' own flags are left as they are.
	''' </summary>
	Public Shared Function Delete(ByVal lstRecords As List(Of DbSmsProductArea), ByVal scConnection As SqlConnection, ByVal Optional stTransaction As SqlTransaction = Nothing) As Integer
		Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)
	End Function

	#End Region

	#Region "Bulk Save / Sync Helpers"

	Private Shared Function BulkMerge(ByVal atRecords As DbSmsProductArea(), ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes
		' Created before the Try so that a failed CREATE does not lead to dropping a table that
		' was never made.
		CreateMergeSourceTempTable(scConnection, stTransaction)

		Dim oChanges As Changes

		Try
			UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

			Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
				oChanges = ProcessMerge(atRecords, scMerge, scConnection, stTransaction)
			End Using
		Finally
			' Dropping in Finally lets the next bulk call on this connection create #Source again,
			' since a second CREATE of an existing #Source would fail.
			DropSourceTempTable(scConnection, stTransaction)
		End Try

		' Flags are cleared only after the merge succeeded, because an exception above skips this
		' loop.
		For Each record As DbSmsProductArea In atRecords
			record.m_blnIsNew = False
			record.m_blnIsDirty = False
		Next

		Return oChanges
	End Function

	''' <summary>
	''' Follows the same create, upload, execute, drop sequence as BulkMerge, but uploads only keys
	''' and runs a joined DELETE instead of a MERGE.
	''' </summary>
	Private Shared Function BulkDelete(ByVal atRecords As DbSmsProductArea(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Integer
		CreateDeleteSourceTempTable(scConnection, stTransaction)

		Try
			Using dtBulk As DataTable = CreateBulkDeleteTable()
				Dim drRow As DataRow

				For Each record As DbSmsProductArea In atRecords
					drRow = dtBulk.NewRow()
					record.SetRowDelete(drRow)
					dtBulk.Rows.Add(drRow)
				Next

				' The bulk copy runs inside stTransaction when one is given, so the uploaded keys
				' and the DELETE share that transaction; columns are mapped by name onto #Source.
				Using scBulk As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
					scBulk.DestinationTableName = "#Source"

					For Each col As DataColumn In dtBulk.Columns
						scBulk.ColumnMappings.Add(New SqlBulkCopyColumnMapping(col.ColumnName, col.ColumnName))
					Next

					scBulk.WriteToServer(dtBulk)
				End Using
			End Using

			Using scMerge As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
				' The count covers only rows that still existed, so it can be lower than the
				' number of records passed in.
				Return scMerge.ExecuteNonQuery()
			End Using
		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try
	End Function

	''' <summary>
	''' Each output row carries the key from INSERTED in column 0, the $action text in column 1 and
	''' the source row index in column 2. For inserts and updates the index points back into
	''' atRecords, and the key is written into that record; deletes have no source row, so the index
	''' is NULL and only the counter moves. Example: with three records where position 1 is new and
	''' the server generates key 57, the row (57, INSERT, 1) sets atRecords(1).ProductAreaID to 57
	''' and Inserted ends at 1.
	''' </summary>
	Private Shared Function ProcessMerge(ByVal atRecords As DbSmsProductArea(), ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes
		Dim intInserted As Integer
		Dim intUpdated As Integer
		Dim intDeleted As Integer

		Using drResult As SqlDataReader = scMerge.ExecuteReader()
			Try
				While drResult.Read
					If Not drResult.IsDBNull(2) Then
						atRecords(CInt((drResult(2)))).ProductAreaID = CInt((drResult(0)))
					End If

					' $action yields upper-case words; lowering them makes the match
					' case-insensitive, and any other text is not counted.
					Select Case CStr(drResult(1)).ToLower()
						Case "insert"
							intInserted += 1
						Case "update"
							intUpdated += 1
						Case "delete"
							intDeleted += 1
					End Select
				End While
			Finally
				drResult.Close()
			End Try
		End Using

		Return New Changes(intInserted, intUpdated, intDeleted)
	End Function

	''' <summary>
	''' Rows are added in array order, so the IDENTITY(0, 1) __RecordIndex__ column of #Source
	''' numbers them 0, 1, 2 and so on to match positions in atRecords. Because mapping is by name
	''' and the DataTable has no __RecordIndex__ column, the server fills it.
	''' </summary>
	Private Shared Sub UploadMergeRecordsToTemp(ByVal atRecords As DbSmsProductArea(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
		Using dtBulk As DataTable = CreateBulkMergeTable()
			Dim drRow As DataRow

			For Each record As DbSmsProductArea In atRecords
				drRow = dtBulk.NewRow()
				record.SetRowMerge(drRow)
				dtBulk.Rows.Add(drRow)
			Next

			Using scBulk As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
				scBulk.DestinationTableName = "#Source"

				For Each col As DataColumn In dtBulk.Columns
					scBulk.ColumnMappings.Add(New SqlBulkCopyColumnMapping(col.ColumnName, col.ColumnName))
				Next

				scBulk.WriteToServer(dtBulk)
			End Using
		End Using
	End Sub

	Protected Shared Sub CreateMergeSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
		' The # prefix makes this a session temp table seen only by this connection.
		' __RecordIndex__ is an IDENTITY so the upload does not supply it, and __MODIFIED__ is NOT
		' NULL so each uploaded row must carry its dirty flag.
		Dim strSQL As String = "CREATE TABLE [#Source] ([ProductAreaID] INT, [ProductAreaDescription] VARCHAR(MAX), [ProductAreaActive] BIT, [ProductAreaSortOrder] INT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

		Using scTemp As New SqlCommand(strSQL, scConnection, stTransaction)
			scTemp.CommandTimeout = SQLTIMEOUT
			scTemp.ExecuteNonQuery()
		End Using
	End Sub

	Protected Shared Sub CreateDeleteSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
		' Only the key is needed to join against ProductArea in CreateBulkDelete.
		Dim strSQL As String = "CREATE TABLE [#Source] ([ProductAreaID] INT)"

		Using scTemp As New SqlCommand(strSQL, scConnection, stTransaction)
			scTemp.CommandTimeout = SQLTIMEOUT
			scTemp.ExecuteNonQuery()
		End Using
	End Sub

	''' <summary>
	''' Fails when #Source does not exist, so the bulk helpers call it only after a successful
	''' create.
	''' </summary>
	Protected Shared Sub DropSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
		Dim strSQL As String = "DROP TABLE [#Source]"

		Using scTemp As New SqlCommand(strSQL, scConnection, stTransaction)
			scTemp.CommandTimeout = SQLTIMEOUT
			scTemp.ExecuteNonQuery()
		End Using
	End Sub

	''' <summary>
	''' Column names must equal those of #Source, because the bulk copy maps by name; the types
	''' mirror INT, VARCHAR(MAX), BIT, INT and the BIT flag.
	''' </summary>
	Private Shared Function CreateBulkMergeTable() As DataTable
		Dim dt As New DataTable("ProductArea")
		dt.Columns.Add("ProductAreaID", GetType(Integer))
		dt.Columns.Add("ProductAreaDescription", GetType(String))
		dt.Columns.Add("ProductAreaActive", GetType(Boolean))
		dt.Columns.Add("ProductAreaSortOrder", GetType(Integer))
		dt.Columns.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))

		Return dt
	End Function

	Private Shared Function CreateBulkDeleteTable() As DataTable
		Dim dt As New DataTable("ProductArea")
		dt.Columns.Add("ProductAreaID", GetType(Integer))

		Return dt
	End Function

	#End Region

	#Region "Load Helpers"

	''' <summary>
	''' Returns the raw first column of the first row, or Nothing when there are no rows; the caller
	''' does the conversion.
	''' </summary>
	Protected Shared Function LoadFromScalar(ByVal scCommand As SqlCommand) As Object
		Return scCommand.ExecuteScalar()
	End Function

	''' <summary>
	''' Reads at most the first row and returns Nothing for an empty result; it uses the positional
	''' constructor, so the command must select columns in CreateSelect order.
	''' </summary>
	Protected Shared Function LoadFromCommand(ByVal scCommand As SqlCommand) As DbSmsProductArea
		Dim record As DbSmsProductArea = Nothing

		Using drReader As SqlDataReader = scCommand.ExecuteReader()
			Try
				If drReader.Read() Then
					record = New DbSmsProductArea(drReader)
				End If
			Finally
				drReader.Close()
			End Try
		End Using

		Return record
	End Function

	''' <summary>
	''' An empty result gives an empty list, not Nothing.
	''' </summary>
	Protected Shared Function LoadFromCommandList(ByVal scCommand As SqlCommand) As List(Of DbSmsProductArea)
		Dim lstRecords As New List(Of DbSmsProductArea)

		Using drReader As SqlDataReader = scCommand.ExecuteReader()
			Try
				Do While drReader.Read()
					lstRecords.Add(New DbSmsProductArea(drReader))
				Loop
			Finally
				drReader.Close()
			End Try
		End Using

		Return lstRecords
	End Function

	#End Region

	#Region "Create Param"

	''' <summary>
	''' Passes the value as a typed parameter, separate from the SQL text.
	''' </summary>
	Protected Shared Function CreateParam(ByVal strName As String, ByVal sdtType As SqlDbType, ByVal objValue As Object) As SqlParameter
		Return New SqlParameter(strName, sdtType) With {.Value = objValue}
	End Function

	#End Region

	#Region "Command Builders"

	Protected Shared Function CreateCount(ByVal astrWhere As String(), ByVal aspParams As SqlParameter(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		Dim strComm As String

		strComm = "SELECT COUNT(*)" & vbNewLine & "FROM [ProductArea]"

		If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
			strComm &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
		End If

		Dim scCommand As New SqlCommand(strComm, scConnection, stTransaction)
		scCommand.CommandTimeout = SQLTIMEOUT

		If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
			scCommand.Parameters.AddRange(aspParams)
		End If

		Return scCommand
	End Function

	Protected Shared Function CreateSelect(ByVal astrWhere As String(), ByVal aspParams As SqlParameter(), ByVal astrSort As String(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		' The limit -1 means no TOP clause.
		Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
	End Function

	Protected Shared Function CreateSelect(ByVal astrWhere As String(), ByVal aspParams As SqlParameter(), ByVal astrSort As String(), ByVal intLimit As Integer, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		Dim strComm As String

		' A negative limit omits TOP; 0 or more adds TOP (n), so a limit of 0 returns no rows.
		If intLimit < 0 Then
			strComm = "SELECT "
		Else
			strComm = "SELECT TOP (" & intLimit & ") "
		End If

		strComm &= "[ProductAreaID], [ProductAreaDescription], [ProductAreaActive], [ProductAreaSortOrder]" & vbNewLine & "FROM [ProductArea]"

		If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
			strComm &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
		End If

		' Sort fragments are raw ORDER BY expressions joined with commas, e.g.
		' {"[ProductAreaSortOrder]", "[ProductAreaID] DESC"}.
		If astrSort IsNot Nothing AndAlso astrSort.Length > 0 Then
			strComm &= vbNewLine & "ORDER BY " & String.Join(", ", astrSort)
		End If

		Dim scCommand As New SqlCommand(strComm, scConnection, stTransaction)
		scCommand.CommandTimeout = SQLTIMEOUT

		If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
			scCommand.Parameters.AddRange(aspParams)
		End If

		Return scCommand
	End Function

	Private Shared Function CreateInsert(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		Dim strComm As String

		' The key is not in the insert list, so the database generates it; OUTPUT puts it into
		' @Output and the final SELECT returns it as the first column Save reads.
		strComm = "DECLARE @Output TABLE([ProductAreaID] INT);" & vbNewLine

		strComm &= "INSERT INTO [ProductArea] ([ProductAreaDescription], [ProductAreaActive], [ProductAreaSortOrder])" &
		 vbNewLine & "OUTPUT INSERTED.[ProductAreaID] INTO @Output" &
		 vbNewLine & "VALUES (@ProductAreaDescription, @ProductAreaActive, @ProductAreaSortOrder);" & vbNewLine

		strComm &= "SELECT * FROM @Output"

		Dim scCommand As New SqlCommand(strComm, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
		' This order defines the indexes SetParamsInsert writes to.
		scCommand.Parameters.Add("@ProductAreaDescription", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductAreaActive", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductAreaSortOrder", SqlDbType.Int)

		Return scCommand
	End Function

	Private Shared Function CreateUpdate(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		Dim strComm As String

		' Writes all three non-key columns whichever of them changed.
		strComm = "UPDATE [ProductArea]" & vbNewLine & "SET [ProductAreaDescription] = @ProductAreaDescription, [ProductAreaActive] = @ProductAreaActive, [ProductAreaSortOrder] = @ProductAreaSortOrder" & vbNewLine & "WHERE ([ProductAreaID] = @ProductAreaID)"

		Dim scCommand As New SqlCommand(strComm, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
		' The key is added first, matching index 0 in SetParamsUpdate.
		scCommand.Parameters.Add("@ProductAreaID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductAreaDescription", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductAreaActive", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductAreaSortOrder", SqlDbType.Int)

		Return scCommand
	End Function

	Private Shared Function CreateDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		Dim strComm As String

		strComm = "DELETE FROM [ProductArea]" & vbNewLine & "WHERE [ProductAreaID] = @ProductAreaID"

		Dim scCommand As New SqlCommand(strComm, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
		scCommand.Parameters.Add("@ProductAreaID", SqlDbType.Int)

		Return scCommand
	End Function

	Private Shared Function CreateBulkMerge(ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal astrPartitionFields As String(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		Dim strSQL As String

		' The ON condition matches equal keys and also treats NULL on both sides as a match. New
		' records are uploaded with key 0, so they fall to NOT MATCHED BY TARGET unless a table
		' row has key 0.
		strSQL = "DECLARE @Output TABLE([ProductAreaID] INT, [__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbNewLine & "MERGE INTO [ProductArea] AS d" & vbNewLine & "USING [#Source] AS s" & vbNewLine & "ON (((d.[ProductAreaID] IS NOT NULL AND s.[ProductAreaID] IS NOT NULL AND d.[ProductAreaID] = s.[ProductAreaID]) OR (d.[ProductAreaID] IS NULL AND s.[ProductAreaID] IS NULL)))" & vbNewLine

		If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
			' Each partition field adds d.[F] = s.[F] to the match condition, with the name
			' escaped by EscapeSqlName.
			strSQL &= "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray()) & ")" & vbNewLine
		End If

		If blnInsert Then
			strSQL &= "WHEN NOT MATCHED BY TARGET" & vbNewLine
			strSQL &= "    THEN INSERT ([ProductAreaDescription], [ProductAreaActive], [ProductAreaSortOrder])" & vbNewLine
			strSQL &= "    VALUES (s.[ProductAreaDescription], s.[ProductAreaActive], s.[ProductAreaSortOrder])" & vbNewLine
		End If

		If blnDelete Then
			If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
				' With partition fields, deletion is limited to table rows whose fields equal a
				' parameter named @ followed by the field name.
				strSQL &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray()) & ")" & vbNewLine
			Else
				strSQL &= "WHEN NOT MATCHED BY SOURCE" & vbNewLine
			End If

			strSQL &= "    THEN DELETE" & vbNewLine
		End If

		If blnUpdate Then
			' Only source rows uploaded with __MODIFIED__ = 1 are updated, so clean records cause
			' no write and produce no output row.
			strSQL &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbNewLine
			strSQL &= "    THEN UPDATE SET d.[ProductAreaDescription] = s.[ProductAreaDescription], d.[ProductAreaActive] = s.[ProductAreaActive], d.[ProductAreaSortOrder] = s.[ProductAreaSortOrder]" & vbNewLine
		End If

		' For DELETE actions both INSERTED and the source columns are NULL, so the key and index
		' in those output rows are NULL, which ProcessMerge checks before writing a key back.
		strSQL &= "OUTPUT INSERTED.[ProductAreaID], $action, s.[__RecordIndex__] INTO @Output;" & vbNewLine
		strSQL &= "SELECT * FROM @Output"

		Return New SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
	End Function

	Private Shared Function CreateBulkDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		Dim strSQL As String

		' Uses the same NULL-aware key match as the MERGE and removes each table row whose key
		' appears in #Source.
		strSQL = "DELETE d" & vbNewLine
		strSQL &= "FROM [ProductArea] d" & vbNewLine
		strSQL &= "INNER JOIN [#Source] s ON (((d.[ProductAreaID] IS NOT NULL AND s.[ProductAreaID] IS NOT NULL AND d.[ProductAreaID] = s.[ProductAreaID]) OR (d.[ProductAreaID] IS NULL AND s.[ProductAreaID] IS NULL)))"

		Return New SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
	End Function

	Private Shared Function EscapeSqlName(ByVal strName As String) As String
		' Wraps the name in brackets and doubles any closing bracket inside it, e.g. a]b becomes
		' [a]]b].
		Return "[" & strName.Replace("]", "]]") & "]"
	End Function

	#End Region

	#Region "Order Ordinals"

	''' <summary>
	''' Holds each column's position in a reader, or -1 when the reader lacks that column; the
	''' reader constructor then skips that field.
	''' </summary>
	Public NotInheritable Class Ordinals
		Public FieldProductAreaID As Integer
		Public FieldProductAreaDescription As Integer
		Public FieldProductAreaActive As Integer
		Public FieldProductAreaSortOrder As Integer

		''' <summary>
		''' Reader names are lowered before lookup, but the prefix is used as given, so it must be
		''' passed in lower case to match. Example: prefix "pa_" and a column named PA_ProductAreaID
		''' give "pa_productareaid" and that column's position; if a name appears twice, IndexOf
		''' returns the first.
		''' </summary>
		Public Sub New(ByVal drReader As SqlDataReader, Optional ByVal strFieldPrefix As String = Nothing)
			Dim lstFieldNames As New List(Of String)

			For intPosition As Integer = 0 To drReader.FieldCount - 1
				lstFieldNames.Add(drReader.GetName(intPosition).ToLower())
			Next

			FieldProductAreaID = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "productareaid")
			FieldProductAreaDescription = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "productareadescription")
			FieldProductAreaActive = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "productareaactive")
			FieldProductAreaSortOrder = lstFieldNames.IndexOf(If(strFieldPrefix, String.Empty) & "productareasortorder")
		End Sub
	End Class

	''' <summary>
	''' Counts of rows the merge output reported for each action, with Total their sum; e.g. New
	''' Changes(2, 1, 0) gives Total 3.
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

	#Region "Async - Shared Methods"

	''' <summary>
	''' Awaitable form of GetCount, built from the same CreateCount command.
	''' </summary>
	Public Shared Async Function GetCountAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
		Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
			Return CType(Await LoadFromScalarAsync(scCommand), Integer)
		End Using
	End Function

	''' <summary>
	''' Awaitable form of LoadAll; the result order is again left to the server.
	''' </summary>
	Public Shared Async Function LoadAllAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsProductArea))
		Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
			Return Await LoadFromCommandListAsync(scCommand)
		End Using
	End Function

	''' <summary>
	''' Awaitable form of LoadByID; completes with Nothing when no row has the key.
	''' </summary>
	Public Shared Async Function LoadByIDAsync(ByVal intProductAreaID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsProductArea)
		Using scCommand As SqlCommand = CreateSelect(New String() {"[ProductAreaID] = @ProductAreaID"}, New SqlParameter() {CreateParam("@ProductAreaID", SqlDbType.Int, intProductAreaID)}, Nothing, scConnection, stTransaction)
			Return Await LoadFromCommandAsync(scCommand)
		End Using
	End Function

	#End Region

	#Region "Async - Instance Methods"

	''' <summary>
	''' Makes the same choice as Save between INSERT, UPDATE or nothing; the flags are cleared only
	''' after the awaited command finishes without throwing.
	''' </summary>
	Public Async Function SaveAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
		If m_blnIsNew Then
			Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
				SetParamsInsert(scCommand)
				ProductAreaID = CType(Await scCommand.ExecuteScalarAsync(), Integer)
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
	''' As in Delete, a new record sends nothing because it has no row yet.
	''' </summary>
	Public Async Function DeleteAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
		If Not m_blnIsNew Then
			Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
				SetParamsDelete(scCommand)
				Await scCommand.ExecuteNonQueryAsync()
			End Using
		End If
	End Function

	#End Region

	#Region "Async - Bulk Save / Sync"

	''' <summary>
	''' Uses the same new-or-dirty filter as Save and a MERGE without the delete branch, keeping
	''' list order for the record indexes.
	''' </summary>
	Public Shared Async Function SaveAsync(ByVal lstRecords As List(Of DbSmsProductArea), ByVal scConnection As SqlConnection, ByVal Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
		Dim record As DbSmsProductArea

		Dim lstChanged As New LinkedList(Of DbSmsProductArea)()

		For Each record In lstRecords
			If record.m_blnIsNew OrElse record.m_blnIsDirty Then
				lstChanged.AddLast(record)
			End If
		Next

		Return Await BulkMergeAsync(lstChanged.ToArray(), True, True, False, scConnection, stTransaction)
	End Function

	''' <summary>
	''' As with Sync, every table row whose key is missing from the list is deleted.
	''' </summary>
	Public Shared Async Function SyncAsync(ByVal lstRecords As List(Of DbSmsProductArea), ByVal scConnection As SqlConnection, ByVal Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
		Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Awaitable form of the bulk Delete; completes with the number of rows removed.
	''' </summary>
	Public Shared Async Function DeleteAsync(ByVal lstRecords As List(Of DbSmsProductArea), ByVal scConnection As SqlConnection, ByVal Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
		Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)
	End Function

	#End Region

	#Region "Async - Bulk Save / Sync Helpers"

	''' <summary>
	''' Keeps the lifecycle of BulkMerge: create before the Try, drop in Finally, and clear the
	''' flags only when the merge completed.
	''' </summary>
	Private Shared Async Function BulkMergeAsync(ByVal atRecords As DbSmsProductArea(), ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Changes)
		Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)

		Dim oChanges As Changes

		Try
			Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)

			Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
				oChanges = Await ProcessMergeAsync(atRecords, scMerge, scConnection, stTransaction)
			End Using
		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try

		For Each record As DbSmsProductArea In atRecords
			record.m_blnIsNew = False
			record.m_blnIsDirty = False
		Next

		Return oChanges
	End Function

	''' <summary>
	''' Mirrors BulkDelete: upload the keys, run the joined DELETE and drop #Source whether or not
	''' it succeeded.
	''' </summary>
	Private Shared Async Function BulkDeleteAsync(ByVal atRecords As DbSmsProductArea(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Integer)
		Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)

		Try
			Using dtBulk As DataTable = CreateBulkDeleteTable()
				Dim drRow As DataRow

				For Each record As DbSmsProductArea In atRecords
					drRow = dtBulk.NewRow()
					record.SetRowDelete(drRow)
					dtBulk.Rows.Add(drRow)
				Next

				Using scBulk As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
					scBulk.DestinationTableName = "#Source"

					For Each col As DataColumn In dtBulk.Columns
						scBulk.ColumnMappings.Add(New SqlBulkCopyColumnMapping(col.ColumnName, col.ColumnName))
					Next

					scBulk.WriteToServer(dtBulk)
				End Using
			End Using

			Using scMerge As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
				Return Await scMerge.ExecuteNonQueryAsync()
			End Using
		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try
	End Function

	''' <summary>
	''' Reads the output rows by the same rules as ProcessMerge: key, action and record index, with
	''' a NULL index on deletes.
	''' </summary>
	Private Shared Async Function ProcessMergeAsync(ByVal atRecords As DbSmsProductArea(), ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Changes)
		Dim intInserted As Integer
		Dim intUpdated As Integer
		Dim intDeleted As Integer

		Using drResult As SqlDataReader = Await scMerge.ExecuteReaderAsync()
			Try
				While Await drResult.ReadAsync()
					If Not drResult.IsDBNull(2) Then
						atRecords(CInt((drResult(2)))).ProductAreaID = CInt((drResult(0)))
					End If

					Select Case CStr(drResult(1)).ToLower()
						Case "insert"
							intInserted += 1
						Case "update"
							intUpdated += 1
						Case "delete"
							intDeleted += 1
					End Select
				End While
			Finally
				drResult.Close()
			End Try
		End Using

		Return New Changes(intInserted, intUpdated, intDeleted)
	End Function

	''' <summary>
	''' Adds rows in array order, so the IDENTITY record index lines up with positions in atRecords
	''' as ProcessMergeAsync expects.
	''' </summary>
	Private Shared Async Function UploadMergeRecordsToTempAsync(ByVal atRecords As DbSmsProductArea(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
		Using dtBulk As DataTable = CreateBulkMergeTable()
			Dim drRow As DataRow

			For Each record As DbSmsProductArea In atRecords
				drRow = dtBulk.NewRow()
				record.SetRowMerge(drRow)
				dtBulk.Rows.Add(drRow)
			Next

			Using scBulk As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
				scBulk.DestinationTableName = "#Source"

				For Each col As DataColumn In dtBulk.Columns
					scBulk.ColumnMappings.Add(New SqlBulkCopyColumnMapping(col.ColumnName, col.ColumnName))
				Next

				Await scBulk.WriteToServerAsync(dtBulk)
			End Using
		End Using
	End Function

	Protected Shared Async Function CreateMergeSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
		' Must stay identical to the definition in CreateMergeSourceTempTable, since both feed the
		' same upload and MERGE text.
		Dim strSQL As String = "CREATE TABLE [#Source] ([ProductAreaID] INT, [ProductAreaDescription] VARCHAR(MAX), [ProductAreaActive] BIT, [ProductAreaSortOrder] INT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

		Using scTemp As New SqlCommand(strSQL, scConnection, stTransaction)
			scTemp.CommandTimeout = SQLTIMEOUT
			Await scTemp.ExecuteNonQueryAsync()
		End Using
	End Function

	Protected Shared Async Function CreateDeleteSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
		' Key-only table matching CreateDeleteSourceTempTable.
		Dim strSQL As String = "CREATE TABLE [#Source] ([ProductAreaID] INT)"

		Using scTemp As New SqlCommand(strSQL, scConnection, stTransaction)
			scTemp.CommandTimeout = SQLTIMEOUT
			Await scTemp.ExecuteNonQueryAsync()
		End Using
	End Function

	Protected Shared Async Function DropSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
		' Like DropSourceTempTable, this fails when #Source does not exist.
		Dim strSQL As String = "DROP TABLE [#Source]"

		Using scTemp As New SqlCommand(strSQL, scConnection, stTransaction)
			scTemp.CommandTimeout = SQLTIMEOUT
			Await scTemp.ExecuteNonQueryAsync()
		End Using
	End Function

	#End Region

	#Region "Async - Load Helpers"

	''' <summary>
	''' Completes with the raw first value, or Nothing when there are no rows.
	''' </summary>
	Protected Shared Async Function LoadFromScalarAsync(ByVal scCommand As SqlCommand) As Task(Of Object)
		Return Await scCommand.ExecuteScalarAsync()
	End Function

	''' <summary>
	''' Reads at most one row with the positional constructor and completes with Nothing when the
	''' result is empty.
	''' </summary>
	Protected Shared Async Function LoadFromCommandAsync(ByVal scCommand As SqlCommand) As Task(Of DbSmsProductArea)
		Dim record As DbSmsProductArea = Nothing

		Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
			Try
				If Await drReader.ReadAsync() Then
					record = New DbSmsProductArea(drReader)
				End If
			Finally
				drReader.Close()
			End Try
		End Using

		Return record
	End Function

	''' <summary>
	''' Completes with an empty list, not Nothing, when the command returns no rows.
	''' </summary>
	Protected Shared Async Function LoadFromCommandListAsync(ByVal scCommand As SqlCommand) As Task(Of List(Of DbSmsProductArea))
		Dim lstRecords As New List(Of DbSmsProductArea)

		Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
			Try
				Do While Await drReader.ReadAsync()
					lstRecords.Add(New DbSmsProductArea(drReader))
				Loop
			Finally
				drReader.Close()
			End Try
		End Using

		Return lstRecords
	End Function

	#End Region

End Class

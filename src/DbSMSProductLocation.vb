''' <summary>
''' Maps rows of the [ProductLocation] table to objects that track whether they are new or changed,
''' and moves them to and from SQL Server through ADO.NET. Save and Delete write a single record
''' with parameterized INSERT, UPDATE and DELETE commands. The list operations instead bulk-copy
''' records into a session temp table [#Source] and run one MERGE or joined DELETE against it. The
''' MERGE's OUTPUT rows carry each source row's position back, so ProcessMerge can write new
''' identity values into the matching objects and count inserts, updates and deletes. Every bulk
''' call creates, fills, uses and drops #Source in that order on one connection and transaction, and
''' each database method has an Async twin that follows the same steps.
''' </summary>
Friend Class DbSmsProductLocation
	Implements System.ComponentModel.INotifyPropertyChanged

	Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' CommandTimeout is measured in seconds, so every command built in this class may run for up
	''' to 30000 seconds before it times out.
	''' </summary>
	Public Const SQLTIMEOUT As Integer = 30000
	''' <summary>
	''' Name of the extra bit column in #Source that carries each record's dirty flag. The MERGE
	''' only updates a matched row when this column is 1.
	''' </summary>
	Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

	''' <summary>
	''' Lists the three columns in the same order that CreateSelect emits them, which is also the
	''' order the positional reader constructor expects.
	''' </summary>
	Public Shared ReadOnly EscapedSelectFields As String() = {"[ProductLocationID]", "[ProductLocationDescription]", "[ProductLocationActive]"}

	''' <summary>
	''' This key identifies the row for UPDATE, DELETE and merge matching. Setting it raises
	''' PropertyChanged but does not mark the record dirty, so Save issues no UPDATE when only the
	''' ID changes.
	''' </summary>
	Public Property ProductLocationID As Integer
		Get
			Return m_intProductLocationID
		End Get
		Set(value As Integer)
			' The equality guard means that assigning the current value again raises no event and
			' leaves the flags alone.
			If Object.Equals(m_intProductLocationID, value) = False Then
				m_intProductLocationID = value
				RaisePropertyChanged("ProductLocationID")
			End If
		End Set
	End Property
	Private m_intProductLocationID As Integer
	Public Property ProductLocationDescription As String
		Get
			Return m_strProductLocationDescription
		End Get
		Set(value As String)
			If Object.Equals(m_strProductLocationDescription, value) = False Then
				m_strProductLocationDescription = value
				' The dirty flag makes Save issue an UPDATE and is copied into #Source as
				' __MODIFIED__ so the bulk MERGE updates this row.
				m_blnIsDirty = True
				RaisePropertyChanged("ProductLocationDescription")
			End If
		End Set
	End Property
	Private m_strProductLocationDescription As String
	Public Property ProductLocationActive As Boolean
		Get
			Return m_blnProductLocationActive
		End Get
		Set(value As Boolean)
			If Object.Equals(m_blnProductLocationActive, value) = False Then
				m_blnProductLocationActive = value
				m_blnIsDirty = True
				RaisePropertyChanged("ProductLocationActive")
			End If
		End Set
	End Property
	Private m_blnProductLocationActive As Boolean
	''' <summary>
	''' This flag is True only for objects made by the parameterless constructor. Objects built from
	''' a reader keep the default False and count as existing rows.
	''' </summary>
	Private m_blnIsNew As Boolean
	''' <summary>
	''' Starts False. Only the Description and Active setters set it, and a successful Save or bulk
	''' merge clears it again.
	''' </summary>
	Private m_blnIsDirty As Boolean
	''' <summary>
	''' A new record keeps ProductLocationID 0 until Save or a bulk merge writes back the identity
	''' the database assigned.
	''' </summary>
	Public Sub New()
		m_blnIsNew = True
	End Sub
	''' <summary>
	''' Reads columns by fixed positions 0, 1 and 2, which match the column order produced by
	''' CreateSelect. The object comes out neither new nor dirty.
	''' </summary>
	Protected Sub New(drReader As System.Data.SqlClient.SqlDataReader)
		m_intProductLocationID = CType(drReader(0), Integer)
		m_strProductLocationDescription = CType(drReader(1), String)
		m_blnProductLocationActive = CType(drReader(2), Boolean)

	End Sub
	''' <summary>
	''' Reads only the columns that the Ordinals object found. A field whose ordinal is -1 keeps its
	''' default, so readers with other or partial column layouts can still fill an object.
	''' </summary>
	Public Sub New(drReader As System.Data.SqlClient.SqlDataReader, oOrdinals As Ordinals)
		If oOrdinals.FieldProductLocationID > -1 Then
			m_intProductLocationID = CType(drReader(oOrdinals.FieldProductLocationID), Integer)
		End If
		If oOrdinals.FieldProductLocationDescription > -1 Then
			m_strProductLocationDescription = CType(drReader(oOrdinals.FieldProductLocationDescription), String)
		End If
		If oOrdinals.FieldProductLocationActive > -1 Then
			m_blnProductLocationActive = CType(drReader(oOrdinals.FieldProductLocationActive), Boolean)
		End If
	End Sub
	Protected Sub RaisePropertyChanged(strPropertyName As String)
		RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(strPropertyName))
	End Sub

	''' <summary>
	''' Parameter positions follow the Add order in CreateInsert. Nothing becomes DBNull.Value
	''' because ADO.NET does not send a parameter whose Value is Nothing.
	''' </summary>
	Protected Sub SetParamsInsert(scCommand As System.Data.SqlClient.SqlCommand)
		scCommand.Parameters(0).Value = If(m_strProductLocationDescription IsNot Nothing, CType(m_strProductLocationDescription, Object), DBNull.Value)
		scCommand.Parameters(1).Value = m_blnProductLocationActive

	End Sub
	''' <summary>
	''' Positions follow CreateUpdate: the key comes first, then the description and the active
	''' flag.
	''' </summary>
	Protected Sub SetParamsUpdate(scCommand As System.Data.SqlClient.SqlCommand)
		scCommand.Parameters(0).Value = m_intProductLocationID
		scCommand.Parameters(1).Value = If(m_strProductLocationDescription IsNot Nothing, CType(m_strProductLocationDescription, Object), DBNull.Value)
		scCommand.Parameters(2).Value = m_blnProductLocationActive

	End Sub
	Protected Sub SetParamsDelete(scCommand As System.Data.SqlClient.SqlCommand)
		scCommand.Parameters(0).Value = m_intProductLocationID
	End Sub
	''' <summary>
	''' Column positions follow CreateBulkMergeTable. The fourth column holds the dirty flag that
	''' gates the MERGE's update branch.
	''' </summary>
	Protected Sub SetRowMerge(drRow As System.Data.DataRow)
		drRow(0) = m_intProductLocationID
		drRow(1) = m_strProductLocationDescription
		drRow(2) = m_blnProductLocationActive
		drRow(3) = m_blnIsDirty
	End Sub
	''' <summary>
	''' Only the key is copied, because the bulk delete matches rows on ProductLocationID alone.
	''' </summary>
	Protected Sub SetRowDelete(drRow As System.Data.DataRow)
		drRow(0) = m_intProductLocationID
	End Sub
	''' <summary>
	''' Runs SELECT COUNT(*) with no filter, so the result is the number of rows in the whole table.
	''' </summary>
	Public Shared Function GetCount(scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As Integer
		Using scCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
			Return CType(LoadFromScalar(scCommand), Integer)
		End Using
	End Function


	''' <summary>
	''' Returns an empty list when the table has no rows. Row order is whatever the server returns,
	''' because no sort is given.
	''' </summary>
	Public Shared Function LoadAll(scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As System.Collections.Generic.List(Of DbSmsProductLocation)
		Using scCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
			Return LoadFromCommandList(scCommand)
		End Using
	End Function
	''' <summary>
	''' The ID is passed as an Int parameter rather than being built into the SQL text. The method
	''' returns Nothing when no row has that ID.
	''' </summary>
	Public Shared Function LoadByID(intProductLocationID As Integer, scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As DbSmsProductLocation
		Using scCommand = CreateSelect(New String() {"[ProductLocationID] = @ProductLocationID"}, New System.Data.SqlClient.SqlParameter() {CreateParam("@ProductLocationID", System.Data.SqlDbType.Int, intProductLocationID)}, Nothing, scConnection, stTransaction)
			Return LoadFromCommand(scCommand)
		End Using
	End Function

	''' <summary>
	''' A new record is inserted and then marked existing and clean. An existing dirty record is
	''' updated. An existing clean record causes no database call.
	''' </summary>
	Public Sub Save(scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing)
		If m_blnIsNew Then
			Using scCommand = CreateInsert(scConnection, stTransaction)
				SetParamsInsert(scCommand)
				' ExecuteScalar returns the first column of the first row of SELECT * FROM
				' @Output, which is the identity just inserted. Assigning it through the property
				' also raises PropertyChanged.
				ProductLocationID = CType(scCommand.ExecuteScalar(), Integer)
				m_blnIsNew = False
				m_blnIsDirty = False
			End Using
		Else
			If m_blnIsDirty Then
				Using scCommand = CreateUpdate(scConnection, stTransaction)
					SetParamsUpdate(scCommand)
					scCommand.ExecuteNonQuery()
					m_blnIsNew = False
					m_blnIsDirty = False
				End Using
			End If
		End If
	End Sub

	''' <summary>
	''' A record that was never saved has no row, so nothing is sent. The flags are not changed, so
	''' calling Save afterwards on an existing record only updates it if it is dirty.
	''' </summary>
	Public Sub Delete(scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing)
		If m_blnIsNew = False Then
			Using scCommand = CreateDelete(scConnection, stTransaction)
				SetParamsDelete(scCommand)
				scCommand.ExecuteNonQuery()
			End Using
		End If
	End Sub

	''' <summary>
	''' Only new or dirty records are sent. The merge reports positions within this filtered array,
	''' not within lstRecords. For example, if only the second and fourth list items are dirty, they
	''' become indexes 0 and 1. Delete is off, so rows missing from the list stay in the table.
	''' </summary>
	Public Shared Function Save(lstRecords As System.Collections.Generic.List(Of DbSmsProductLocation), scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As Changes
		Dim llstRecords As New System.Collections.Generic.LinkedList(Of DbSmsProductLocation)
		For Each tTemp In lstRecords
			If tTemp.m_blnIsNew OrElse tTemp.m_blnIsDirty Then
				llstRecords.AddLast(tTemp)
			End If
		Next
		Return BulkMerge(llstRecords.ToArray(), True, True, False, scConnection, stTransaction)
	End Function

	' Synchronize table data with the list provided
	' Note that this is a full sync.  Any records in the table not provided in the list will be removed.
	Public Shared Function [Sync](lstRecords As System.Collections.Generic.List(Of DbSmsProductLocation), scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As Changes
		' Every record is uploaded. A matched row whose __MODIFIED__ is 0 falls through every WHEN
		' clause, so it is neither changed nor counted.
		Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
	End Function
	''' <summary>
	''' Returns the number of table rows removed, which can differ from the list size when some IDs
	''' are absent from the table.
	''' </summary>
	Public Shared Function Delete(lstRecords As System.Collections.Generic.List(Of DbSmsProductLocation), scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As Integer
		Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)
	End Function
	''' <summary>
	''' Performs the bulk steps in a required order: create #Source, upload the records, run the
	''' MERGE, read its output, then drop #Source.
	''' </summary>
	Private Shared Function BulkMerge(atRecords As DbSmsProductLocation(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As Changes
		' The create runs outside the Try, so a failed create skips the drop. The drop would
		' otherwise fail because no table exists.
		CreateMergeSourceTempTable(scConnection, stTransaction)
		Dim tChanges As Changes
		Try
		UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)
		Using scCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
			tChanges = ProcessMerge(atRecords, scCommand, scConnection, stTransaction)
		End Using
		Finally
			' #Source is local to the session, and a second CREATE TABLE [#Source] on the same
			' connection fails while one still exists. That is why the drop runs even when the
			' upload or the merge throws.
			DropSourceTempTable(scConnection, stTransaction)
		End Try
		' Flags are cleared only after the merge succeeded. If an exception propagates, the
		' records keep their new and dirty state and can be saved again.
		For Each tTemp In atRecords
			tTemp.m_blnIsNew = False
			tTemp.m_blnIsDirty = False
		Next
		Return tChanges
	End Function
	''' <summary>
	''' Uploads only the keys into a one-column #Source and deletes every table row that joins to
	''' one of them. The temp table is always dropped afterwards.
	''' </summary>
	Private Shared Function BulkDelete(atRecords As DbSmsProductLocation(), scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As Integer
		CreateDeleteSourceTempTable(scConnection, stTransaction)
		Try
		Using dtData As System.Data.DataTable = CreateBulkDeleteTable()
			Dim drRow As System.Data.DataRow
			For Each tTemp In atRecords
				drRow = dtData.NewRow()
				tTemp.SetRowDelete(drRow)
				dtData.Rows.Add(drRow)
			Next
			' Columns are mapped by name, so the DataTable's column order does not have to match
			' the temp table.
			Using bcCopy As New System.Data.SqlClient.SqlBulkCopy(scConnection, System.Data.SqlClient.SqlBulkCopyOptions.Default, stTransaction)
				bcCopy.DestinationTableName = "#Source"
				For Each dcTemp As System.Data.DataColumn In dtData.Columns
					bcCopy.ColumnMappings.Add(New System.Data.SqlClient.SqlBulkCopyColumnMapping(dcTemp.ColumnName, dcTemp.ColumnName))
			Next
			bcCopy.WriteToServer(dtData)
			End Using
		End Using

		Using scCommand = CreateBulkDelete(scConnection, stTransaction)
			' The count of rows deleted by the joined DELETE becomes the method's result.
			Return scCommand.ExecuteNonQuery()
		End Using
		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try
	End Function

	Private Shared Function ProcessMerge(atRecords As DbSmsProductLocation(), scMerge As System.Data.SqlClient.SqlCommand, scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As Changes
		Dim intInserted As Integer
		Dim intUpdated As Integer
		Dim intDeleted As Integer
		Using drReader As System.Data.SqlClient.SqlDataReader = scMerge.ExecuteReader()
			Try
			While drReader.Read()
				' First determine if we have a dirty record and if so fill it with the new Identity value
				If drReader.IsDBNull(2) = False Then
					atRecords(CType(drReader(2), Integer)).ProductLocationID = CType(drReader(0), Integer)
				End If
				' Second add to the counters according to the operation.
				Select Case CType(drReader(1), String).ToLower()
					Case "insert"
						intInserted += 1
					Case "update"
						intUpdated += 1
					Case "delete"
						intDeleted += 1
				End Select
			End While
			Finally
				drReader.Close()
			End Try
		End Using
		Return New Changes(intInserted, intUpdated, intDeleted)
	End Function
	''' <summary>
	''' Fills a DataTable with one row per record in array order and bulk-copies it into #Source.
	''' </summary>
	Private Shared Sub UploadMergeRecordsToTemp(atRecords As DbSmsProductLocation(), scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction)
		Using dtData As System.Data.DataTable = CreateBulkMergeTable()
			Dim drRow As System.Data.DataRow
			For Each tTemp In atRecords
				drRow = dtData.NewRow()
				tTemp.SetRowMerge(drRow)
				dtData.Rows.Add(drRow)
			Next
			' __RecordIndex__ has no matching DataTable column, so the server fills it from its
			' IDENTITY(0, 1). ProcessMerge uses that value as a position in atRecords, so it
			' relies on that numbering following the order the rows were uploaded.
			Using bcCopy As New System.Data.SqlClient.SqlBulkCopy(scConnection, System.Data.SqlClient.SqlBulkCopyOptions.Default, stTransaction)
				bcCopy.DestinationTableName = "#Source"
				For Each dcTemp As System.Data.DataColumn In dtData.Columns
					bcCopy.ColumnMappings.Add(New System.Data.SqlClient.SqlBulkCopyColumnMapping(dcTemp.ColumnName, dcTemp.ColumnName))
				Next
				bcCopy.WriteToServer(dtData)
			End Using
		End Using
	End Sub


	Protected Shared Sub CreateMergeSourceTempTable(scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction)
		' The source columns mirror the table. __RecordIndex__ numbers the uploaded rows from 0,
		' and __MODIFIED__ is NOT NULL, which SetRowMerge satisfies by always writing the dirty
		' flag.
		Dim strCommand As String = "CREATE TABLE [#Source] ([ProductLocationID] INT, [ProductLocationDescription] VARCHAR(MAX), [ProductLocationActive] BIT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
		Using scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			scCommand.ExecuteNonQuery()
		End Using
	End Sub
		Protected Shared Sub CreateDeleteSourceTempTable(scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction)
			' The delete source needs only the key column used by the join in CreateBulkDelete.
			Dim strCommand As String = "CREATE TABLE [#Source] ([ProductLocationID] INT)"
			Using scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction)
				scCommand.CommandTimeout = SQLTIMEOUT
				scCommand.ExecuteNonQuery()
			End Using
		End Sub
	Protected Shared Sub DropSourceTempTable(scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction)
		' Shared by both bulk paths, since both name their temp table #Source.
		Dim strCommand As String = "DROP TABLE [#Source]"
		Using scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			scCommand.ExecuteNonQuery()
		End Using
	End Sub
	''' <summary>
	''' Column names must equal the #Source column names, because the bulk copy maps columns by
	''' name.
	''' </summary>
	Private Shared Function CreateBulkMergeTable() As System.Data.DataTable
		Dim dtData As New System.Data.DataTable("ProductLocation")
		dtData.Columns.Add("ProductLocationID", GetType(Integer))
		dtData.Columns.Add("ProductLocationDescription", GetType(String))
		dtData.Columns.Add("ProductLocationActive", GetType(Boolean))
		dtData.Columns.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
		Return dtData
	End Function

	''' <summary>
	''' Holds only the key, matching the one-column delete source table.
	''' </summary>
	Private Shared Function CreateBulkDeleteTable() As System.Data.DataTable
		Dim dtData As New System.Data.DataTable("ProductLocation")
		dtData.Columns.Add("ProductLocationID", GetType(Integer))
		Return dtData
	End Function
	''' <summary>
	''' Returns the raw first column of the first row. Callers cast it, and COUNT(*) always yields
	''' one row.
	''' </summary>
	Protected Shared Function LoadFromScalar(scCommand As System.Data.SqlClient.SqlCommand) As Object
		Return scCommand.ExecuteScalar()
	End Function
	''' <summary>
	''' Reads at most one row and returns Nothing when the command yields none. Any further rows are
	''' discarded when the reader closes.
	''' </summary>
	Protected Shared Function LoadFromCommand(scCommand As System.Data.SqlClient.SqlCommand) As DbSmsProductLocation
		Dim tResult As DbSmsProductLocation = Nothing
		Using drReader = scCommand.ExecuteReader()
			Try
				If drReader.Read() Then
					tResult = New DbSmsProductLocation(drReader)
				End If
			Finally
				drReader.Close()
			End Try
		End Using
		Return tResult
	End Function

	''' <summary>
	''' Builds one object per row through the positional constructor, so the command's columns must
	''' be in CreateSelect's order.
	''' </summary>
	Protected Shared Function LoadFromCommandList(scCommand As System.Data.SqlClient.SqlCommand) As System.Collections.Generic.List(Of DbSmsProductLocation)
		Dim lstResult As New System.Collections.Generic.List(Of DbSmsProductLocation)
		Using drReader = scCommand.ExecuteReader()
			Try
				While drReader.Read()
					lstResult.Add(New DbSmsProductLocation(drReader))
				End While
			Finally
				drReader.Close()
			End Try
		End Using
		Return lstResult
	End Function
	''' <summary>
	''' Returns a typed parameter with its value preset, for use with the WHERE fragments passed to
	''' CreateSelect or CreateCount.
	''' </summary>
	Protected Shared Function CreateParam(strName As String, sdtType As System.Data.SqlDbType, objValue As Object) As System.Data.SqlClient.SqlParameter
		Return New System.Data.SqlClient.SqlParameter(strName, sdtType) With {.Value = objValue}
	End Function
	''' <summary>
	''' The WHERE fragments are inserted as raw SQL. Any values must go in as parameters through
	''' aspParams.
	''' </summary>
	Protected Shared Function CreateCount(astrWhere As String(), aspParams As System.Data.SqlClient.SqlParameter(), scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Data.SqlClient.SqlCommand
		Dim strCommand As String = "SELECT COUNT(*)" & vbCrLf & _
		"FROM [ProductLocation]"

		If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
			' Each fragment is wrapped in parentheses and joined with AND. For example, {"A = 1",
			' "B = 2"} becomes WHERE (A = 1) then a new line and AND (B = 2).
			strCommand &= vbCrLf & "WHERE (" & String.Join(")" & vbCrLf & "AND (", astrWhere) & ")"
		End If

		Dim scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction)
		scCommand.CommandTimeout = SQLTIMEOUT

		If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
			scCommand.Parameters.AddRange(aspParams)
		End If

		Return scCommand
	End Function
	Protected Shared Function CreateSelect(astrWhere As String(), aspParams As System.Data.SqlClient.SqlParameter(), astrSort As String(), scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Data.SqlClient.SqlCommand
		Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
	End Function

	''' <summary>
	''' A negative limit means no TOP clause. For example, 5 produces SELECT TOP (5) followed by the
	''' three columns.
	''' </summary>
	Protected Shared Function CreateSelect(astrWhere As String(), aspParams As System.Data.SqlClient.SqlParameter(), astrSort As String(), intLimit As Integer, scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Data.SqlClient.SqlCommand
		Dim strCommand As String
		If intLimit < 0 Then
			strCommand = "SELECT "
		Else
               strCommand = "SELECT TOP (" & intLimit & ") "
		End If
		strCommand &= "[ProductLocationID], [ProductLocationDescription], [ProductLocationActive]" & vbCrLf & _
		"FROM [ProductLocation]"
		If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
			strCommand &= vbCrLf & "WHERE (" & String.Join(")" & vbCrLf & "AND (", astrWhere) & ")"
		End If

		If astrSort IsNot Nothing AndAlso astrSort.Length > 0 Then
			' Sort expressions are inserted verbatim and comma-joined, so
			' {"[ProductLocationDescription] DESC"} gives ORDER BY [ProductLocationDescription]
			' DESC.
			strCommand &= vbCrLf & "ORDER BY " & String.Join(", ", astrSort)
		End If

		Dim scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction)
		scCommand.CommandTimeout = SQLTIMEOUT

		If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
			scCommand.Parameters.AddRange(aspParams)
		End If

		Return scCommand
	End Function

	Private Shared Function CreateInsert(scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Data.SqlClient.SqlCommand
		' OUTPUT INTO a table variable, followed by a SELECT, returns the new identity as a result
		' set that ExecuteScalar reads. The two parameters are added in the order SetParamsInsert
		' fills them.
		Dim strCommand As String = "DECLARE @Output TABLE([ProductLocationID] INT);" & vbCrLf & "INSERT INTO [ProductLocation] ([ProductLocationDescription], [ProductLocationActive])" & vbCrLf & "OUTPUT INSERTED.[ProductLocationID] INTO @Output" & vbCrLf & "VALUES (@ProductLocationDescription, @ProductLocationActive);"  & vbCrLf & "SELECT * FROM @Output"
		Dim scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction) With { _
			.CommandTimeout = SQLTIMEOUT _
		}
		scCommand.Parameters.Add("@ProductLocationDescription", System.Data.SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductLocationActive", System.Data.SqlDbType.Bit)
		Return scCommand
	End Function
	Private Shared Function CreateUpdate(scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Data.SqlClient.SqlCommand
		' The three parameters are added in the order SetParamsUpdate fills them by position.
		Dim strCommand As String = "UPDATE [ProductLocation]" & vbCrLf & "SET [ProductLocationDescription] = @ProductLocationDescription, [ProductLocationActive] = @ProductLocationActive" & vbCrLf & "WHERE ([ProductLocationID] = @ProductLocationID)"
		Dim scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction) With { _
			.CommandTimeout = SQLTIMEOUT _
		}
		scCommand.Parameters.Add("@ProductLocationID", System.Data.SqlDbType.Int)
		scCommand.Parameters.Add("@ProductLocationDescription", System.Data.SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductLocationActive", System.Data.SqlDbType.Bit)
		Return scCommand
	End Function

	Private Shared Function CreateDelete(scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Data.SqlClient.SqlCommand

		' The single key parameter is filled by SetParamsDelete at position 0.
		Dim strCommand As String = "DELETE FROM [ProductLocation]" & vbCrLf & "WHERE [ProductLocationID] = @ProductLocationID"
		Dim scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction) With { _
			.CommandTimeout = SQLTIMEOUT _
		}
		scCommand.Parameters.Add("@ProductLocationID", System.Data.SqlDbType.Int)
		Return scCommand
	End Function
	Private Shared Function CreateBulkMerge(blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, astrPartitionFields As String(), scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Data.SqlClient.SqlCommand

		' Rows match on equal keys, or when both keys are NULL. A new record carries key 0, so it
		' is inserted unless the table already has a row with key 0.
		Dim strCommand As String = "DECLARE @Output TABLE([ProductLocationID] INT, [__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbCrLf & "MERGE INTO [ProductLocation] AS d" & vbCrLf & "USING [#Source] AS s" & vbCrLf & "ON (((d.[ProductLocationID] IS NOT NULL AND s.[ProductLocationID] IS NOT NULL AND d.[ProductLocationID] = s.[ProductLocationID]) OR (d.[ProductLocationID] IS NULL AND s.[ProductLocationID] IS NULL)))" & vbCrLf
		If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
			' Each partition field adds an equality between target and source, such as d.[F] =
			' s.[F], to the match condition. Names are escaped with EscapeSqlName.
			strCommand &= "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray()) & ")" & vbCrLf
		End If
		If blnInsert Then
				' Source rows with no matching target row are inserted. The key is omitted, so the
				' table assigns it.
				strCommand &= "WHEN NOT MATCHED BY TARGET" & vbCrLf
			strCommand &= "    THEN INSERT ([ProductLocationDescription], [ProductLocationActive])" & vbCrLf
			strCommand &= "    VALUES (s.[ProductLocationDescription], s.[ProductLocationActive])" & vbCrLf
		End If
		If blnDelete Then
			If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
				' With partition fields, only unmatched target rows whose fields equal the
				' parameters named @F are deleted.
				strCommand &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray()) & ")" & vbCrLf
			Else
				' Without partition fields, every table row absent from #Source is deleted, which
				' is what makes Sync a full sync.
				strCommand &= "WHEN NOT MATCHED BY SOURCE" & vbCrLf
			End If
			strCommand &= "    THEN DELETE" & vbCrLf
		End If

		If blnUpdate Then
			' Matched rows are updated only when their uploaded dirty flag is 1. Clean matched
			' rows produce no action and no output row.
			strCommand &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbCrLf
			strCommand &= "    THEN UPDATE SET d.[ProductLocationDescription] = s.[ProductLocationDescription], d.[ProductLocationActive] = s.[ProductLocationActive]" & vbCrLf
		End If
		' INSERTED.[ProductLocationID] is NULL for deleted rows, and s.[__RecordIndex__] is NULL
		' when no source row took part.
		strCommand &= "OUTPUT INSERTED.[ProductLocationID], $action, s.[__RecordIndex__] INTO @Output;" & vbCrLf
		strCommand &= "SELECT * FROM @Output"

		Return New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction) With { _
			.CommandTimeout = SQLTIMEOUT _
		}
	End Function

	Private Shared Function CreateBulkDelete(scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Data.SqlClient.SqlCommand
		' Deletes the table rows that join to #Source, using the same key matching as the MERGE.
		' ExecuteNonQuery therefore returns the number of rows removed.
		Dim strCommand As String = "DELETE d" & vbCrLf & "FROM [ProductLocation] d" & vbCrLf & "INNER JOIN [#Source] s ON (((d.[ProductLocationID] IS NOT NULL AND s.[ProductLocationID] IS NOT NULL AND d.[ProductLocationID] = s.[ProductLocationID]) OR (d.[ProductLocationID] IS NULL AND s.[ProductLocationID] IS NULL)))"

		Return New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction) With { _
			.CommandTimeout = SQLTIMEOUT _
		}
	End Function
	''' <summary>
	''' Wraps a name in brackets and doubles any closing bracket, so a]b becomes [a]]b].
	''' </summary>
	Private Shared Function EscapeSqlName(strName As String) As String
		Return "[" & strName.Replace("]", "]]") & "]"
	End Function
	''' <summary>
	''' Uses the unsorted, unlimited select and keeps only the first row read. Without ORDER BY, SQL
	''' Server does not fix which row comes first.
	''' </summary>
	Public Shared Function LoadFirst(scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As DbSmsProductLocation
		Using scCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
			Return LoadFromCommand(scCommand)
		End Using
	End Function
			''' <summary>
			''' Counts of the MERGE actions read from its output.
			''' </summary>
			Public Structure Changes
		Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
			' Total is the sum of the three counts. For example, 2 inserted, 1 updated and 3
			' deleted give a Total of 6.
			Me.Total = intInserted + intUpdated + intDeleted
			Me.Inserted = intInserted
			Me.Updated = intUpdated
			Me.Deleted = intDeleted
		End Sub
		Public Total As Integer
		Public Inserted As Integer
		Public Updated As Integer
		Public Deleted As Integer
	End Structure
	''' <summary>
	''' Looks up, by lower-cased column name, where each field sits in a reader, for the constructor
	''' that takes ordinals.
	''' </summary>
	Public NotInheritable Class Ordinals
		Public Sub New(drReader As System.Data.SqlClient.SqlDataReader, Optional strFieldPrefix As String = Nothing)
			Dim lstFields As New System.Collections.Generic.List(Of String)
			For X = 0 To drReader.FieldCount - 1
				lstFields.Add(drReader.GetName(X).ToLower())
			Next
			' IndexOf returns -1 when a name is absent, and the constructor then skips that field.
			' With the prefix pl_, a column named PL_ProductLocationID is found at its position.
			FieldProductLocationID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "productlocationid")
			FieldProductLocationDescription = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "productlocationdescription")
			FieldProductLocationActive = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "productlocationactive")
		End Sub
		Public FieldProductLocationID As Integer
		Public FieldProductLocationDescription As Integer
		Public FieldProductLocationActive As Integer
	End Class

	''' <summary>
	''' Async counterpart of GetCount that awaits ExecuteScalarAsync.
	''' </summary>
	Public Shared Async Function GetCountAsync(scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As System.Threading.Tasks.Task(Of Integer)
		Using scCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
			Return CType(Await LoadFromScalarAsync(scCommand), Integer)
		End Using
	End Function

	Public Shared Async Function LoadAllAsync(scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As System.Threading.Tasks.Task(Of System.Collections.Generic.List(Of DbSmsProductLocation))
		Using scCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
			Return Await LoadFromCommandListAsync(scCommand)
		End Using
	End Function
	Public Shared Async Function LoadByIDAsync(intProductLocationID As Integer, scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As System.Threading.Tasks.Task(Of DbSmsProductLocation)
		Using scCommand = CreateSelect(New String() {"[ProductLocationID] = @ProductLocationID"}, New System.Data.SqlClient.SqlParameter() {CreateParam("@ProductLocationID", System.Data.SqlDbType.Int, intProductLocationID)}, Nothing, scConnection, stTransaction)
			Return Await LoadFromCommandAsync(scCommand)
		End Using
	End Function

	''' <summary>
	''' Same three cases as Save, with the database calls awaited.
	''' </summary>
	Public Async Function SaveAsync(scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As System.Threading.Tasks.Task
		If m_blnIsNew Then
			Using scCommand = CreateInsert(scConnection, stTransaction)
				SetParamsInsert(scCommand)
				ProductLocationID = CType(Await scCommand.ExecuteScalarAsync(), Integer)
				m_blnIsNew = False
				m_blnIsDirty = False
			End Using
		Else
			If m_blnIsDirty Then
				Using scCommand = CreateUpdate(scConnection, stTransaction)
					SetParamsUpdate(scCommand)
					Await scCommand.ExecuteNonQueryAsync()
					m_blnIsNew = False
					m_blnIsDirty = False
				End Using
			End If
		End If
	End Function

	''' <summary>
	''' Same as Delete. A record that was never saved sends nothing.
	''' </summary>
	Public Async Function DeleteAsync(scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As System.Threading.Tasks.Task
		If m_blnIsNew = False Then
			Using scCommand = CreateDelete(scConnection, stTransaction)
				SetParamsDelete(scCommand)
				Await scCommand.ExecuteNonQueryAsync()
			End Using
		End If
	End Function

	''' <summary>
	''' Same filtering as the synchronous Save(list). Merge indexes refer to the filtered array.
	''' </summary>
	Public Shared Async Function SaveAsync(lstRecords As System.Collections.Generic.List(Of DbSmsProductLocation), scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As System.Threading.Tasks.Task(Of Changes)
		Dim llstRecords As New System.Collections.Generic.LinkedList(Of DbSmsProductLocation)
		For Each tTemp In lstRecords
			If tTemp.m_blnIsNew OrElse tTemp.m_blnIsDirty Then
				llstRecords.AddLast(tTemp)
			End If
		Next
		Return Await BulkMergeAsync(llstRecords.ToArray(), True, True, False, scConnection, stTransaction)
	End Function

	' Synchronize table data with the list provided
	' Note that this is a full sync.  Any records in the table not provided in the list will be removed.
	Public Shared Async Function SyncAsync(lstRecords As System.Collections.Generic.List(Of DbSmsProductLocation), scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As System.Threading.Tasks.Task(Of Changes)
		Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
	End Function
	Public Shared Async Function DeleteAsync(lstRecords As System.Collections.Generic.List(Of DbSmsProductLocation), scConnection As System.Data.SqlClient.SqlConnection, Optional stTransaction As System.Data.SqlClient.SqlTransaction = Nothing) As System.Threading.Tasks.Task(Of Integer)
		Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)
	End Function
	''' <summary>
	''' Same create, upload, merge and drop sequence as BulkMerge, with the database steps awaited.
	''' </summary>
	Private Shared Async Function BulkMergeAsync(atRecords As DbSmsProductLocation(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Threading.Tasks.Task(Of Changes)
		Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)
		Dim tChanges As Changes
		Try
			Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)
			Using scCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
				tChanges = Await ProcessMergeAsync(atRecords, scCommand, scConnection, stTransaction)
			End Using
		Finally
			' Visual Basic does not allow Await inside a Finally block, so the temp table is
			' dropped with the synchronous call here.
			DropSourceTempTable(scConnection, stTransaction)
		End Try
		' Runs only when the merge completed without an exception, as in BulkMerge.
		For Each tTemp In atRecords
			tTemp.m_blnIsNew = False
			tTemp.m_blnIsDirty = False
		Next
		Return tChanges
	End Function
	''' <summary>
	''' Same steps as BulkDelete. The bulk copy itself uses the synchronous WriteToServer, and the
	''' final DELETE is awaited.
	''' </summary>
	Private Shared Async Function BulkDeleteAsync(atRecords As DbSmsProductLocation(), scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Threading.Tasks.Task(Of Integer)
		Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)
		Try
			Using dtData As System.Data.DataTable = CreateBulkDeleteTable()
				Dim drRow As System.Data.DataRow
				For Each tTemp In atRecords
					drRow = dtData.NewRow()
					tTemp.SetRowDelete(drRow)
					dtData.Rows.Add(drRow)
				Next
				Using bcCopy As New System.Data.SqlClient.SqlBulkCopy(scConnection, System.Data.SqlClient.SqlBulkCopyOptions.Default, stTransaction)
					bcCopy.DestinationTableName = "#Source"
					For Each dcTemp As System.Data.DataColumn In dtData.Columns
						bcCopy.ColumnMappings.Add(New System.Data.SqlClient.SqlBulkCopyColumnMapping(dcTemp.ColumnName, dcTemp.ColumnName))
					Next
					bcCopy.WriteToServer(dtData)
				End Using
			End Using

			Using scCommand = CreateBulkDelete(scConnection, stTransaction)
				Return Await scCommand.ExecuteNonQueryAsync()
			End Using
		Finally
			' The drop runs synchronously because Await is not allowed in a Finally block.
			DropSourceTempTable(scConnection, stTransaction)
		End Try
	End Function

	''' <summary>
	''' Same output handling as ProcessMerge, with the reads awaited.
	''' </summary>
	Private Shared Async Function ProcessMergeAsync(atRecords As DbSmsProductLocation(), scMerge As System.Data.SqlClient.SqlCommand, scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Threading.Tasks.Task(Of Changes)
		Dim intInserted As Integer
		Dim intUpdated As Integer
		Dim intDeleted As Integer
		Using drReader As System.Data.SqlClient.SqlDataReader = Await scMerge.ExecuteReaderAsync()
			Try
				While Await drReader.ReadAsync()
					' First determine if we have a dirty record and if so fill it with the new Identity value
					If drReader.IsDBNull(2) = False Then
						atRecords(CType(drReader(2), Integer)).ProductLocationID = CType(drReader(0), Integer)
					End If
					' Second add to the counters according to the operation.
					Select Case CType(drReader(1), String).ToLower()
						Case "insert"
							intInserted += 1
						Case "update"
							intUpdated += 1
						Case "delete"
							intDeleted += 1
					End Select
				End While
			Finally
				drReader.Close()
			End Try
		End Using
		Return New Changes(intInserted, intUpdated, intDeleted)
	End Function
	''' <summary>
	''' Same upload as UploadMergeRecordsToTemp, awaiting WriteToServerAsync. Row order sets each
	''' record's __RecordIndex__.
	''' </summary>
	Private Shared Async Function UploadMergeRecordsToTempAsync(atRecords As DbSmsProductLocation(), scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Threading.Tasks.Task
		Using dtData As System.Data.DataTable = CreateBulkMergeTable()
			Dim drRow As System.Data.DataRow
			For Each tTemp In atRecords
				drRow = dtData.NewRow()
				tTemp.SetRowMerge(drRow)
				dtData.Rows.Add(drRow)
			Next
			Using bcCopy As New System.Data.SqlClient.SqlBulkCopy(scConnection, System.Data.SqlClient.SqlBulkCopyOptions.Default, stTransaction)
				bcCopy.DestinationTableName = "#Source"
				For Each dcTemp As System.Data.DataColumn In dtData.Columns
					bcCopy.ColumnMappings.Add(New System.Data.SqlClient.SqlBulkCopyColumnMapping(dcTemp.ColumnName, dcTemp.ColumnName))
				Next
				Await bcCopy.WriteToServerAsync(dtData)
			End Using
		End Using
	End Function

	''' <summary>
	''' Same table definition as CreateMergeSourceTempTable. It fails if #Source already exists on
	''' this session.
	''' </summary>
	Protected Shared Async Function CreateMergeSourceTempTableAsync(scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Threading.Tasks.Task
		Dim strCommand As String = "CREATE TABLE [#Source] ([ProductLocationID] INT, [ProductLocationDescription] VARCHAR(MAX), [ProductLocationActive] BIT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
		Using scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync()
		End Using
	End Function
	''' <summary>
	''' Async form of CreateDeleteSourceTempTable, with the same single key column.
	''' </summary>
	Protected Shared Async Function CreateDeleteSourceTempTableAsync(scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Threading.Tasks.Task
		Dim strCommand As String = "CREATE TABLE [#Source] ([ProductLocationID] INT)"
		Using scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync()
		End Using
	End Function
	''' <summary>
	''' Async form of the #Source drop.
	''' </summary>
	Protected Shared Async Function DropSourceTempTableAsync(scConnection As System.Data.SqlClient.SqlConnection, stTransaction As System.Data.SqlClient.SqlTransaction) As System.Threading.Tasks.Task
		Dim strCommand As String = "DROP TABLE [#Source]"
		Using scCommand As New System.Data.SqlClient.SqlCommand(strCommand, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync()
		End Using
	End Function
	''' <summary>
	''' Returns the awaited first column of the first row without converting it.
	''' </summary>
	Protected Shared Async Function LoadFromScalarAsync(scCommand As System.Data.SqlClient.SqlCommand) As System.Threading.Tasks.Task(Of Object)
		Return Await scCommand.ExecuteScalarAsync()
	End Function
	''' <summary>
	''' Returns Nothing when the command yields no row, and reads only the first row.
	''' </summary>
	Protected Shared Async Function LoadFromCommandAsync(scCommand As System.Data.SqlClient.SqlCommand) As System.Threading.Tasks.Task(Of DbSmsProductLocation)
		Dim tResult As DbSmsProductLocation = Nothing
		Using drReader = Await scCommand.ExecuteReaderAsync()
			Try
				If Await drReader.ReadAsync() Then
					tResult = New DbSmsProductLocation(drReader)
				End If
			Finally
				drReader.Close()
			End Try
		End Using
		Return tResult
	End Function

	''' <summary>
	''' Returns an empty list when there are no rows, and builds each object through the positional
	''' constructor.
	''' </summary>
	Protected Shared Async Function LoadFromCommandListAsync(scCommand As System.Data.SqlClient.SqlCommand) As System.Threading.Tasks.Task(Of System.Collections.Generic.List(Of DbSmsProductLocation))
		Dim lstResult As New System.Collections.Generic.List(Of DbSmsProductLocation)
		Using drReader = Await scCommand.ExecuteReaderAsync()
			Try
				While Await drReader.ReadAsync()
					lstResult.Add(New DbSmsProductLocation(drReader))
				End While
			Finally
				drReader.Close()
			End Try
		End Using
		Return lstResult
	End Function
End Class

' Maps rows of the ProductCategory SQL Server table to objects and back. Records are read from
' data readers, either by fixed column position or through an Ordinals lookup by name. They are
' edited through properties that raise change notifications and set a dirty flag, and Save or
' Delete writes a single INSERT, UPDATE or DELETE chosen from the new and dirty flags. List
' operations work differently: they copy records into a #Source temporary table with SqlBulkCopy,
' run one MERGE or join DELETE against it, count the reported actions into a Changes value, and
' drop the table. Every command runs on the caller's connection and optional transaction, and each
' synchronous public method has an Async twin with the same steps.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Threading.Tasks

''' <summary>
''' Each instance holds one row. The two flags below decide what Save writes, and shared methods
''' build every command from fixed SQL text.
''' </summary>
Friend Class DbSmsProductCategory
	Implements System.ComponentModel.INotifyPropertyChanged

#Region " Member Variables "

	''' <summary>
	''' Raised by a property setter only when the assigned value differs from the stored one.
	''' Neither the constructors nor the load methods raise it.
	''' </summary>
	Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	''' <summary>
	''' Assigned to CommandTimeout on every command this class builds, and SqlCommand reads that
	''' property as seconds.
	''' </summary>
	Public Const SQLTIMEOUT As Integer = 30000

	''' <summary>
	''' Name of the extra bit column sent with each merge row. The MERGE updates a matched row only
	''' where this column is 1, so unchanged records in a Sync pass through untouched.
	''' </summary>
	Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

	''' <summary>
	''' Backing fields for the four columns. On load the nullable ones hold Nothing for SQL NULL,
	''' and every write turns Nothing back into DBNull.Value.
	''' </summary>
	Private m_gProductCategoryID As Guid
	Private m_strProductCategoryDescription As String
	Private m_decProductID As Decimal?
	Private m_blnProductCategoryActive As Boolean?

	''' <summary>
	''' Set only by the public constructor. Records built from a reader keep the default False, so
	''' Save on them issues an UPDATE rather than an INSERT.
	''' </summary>
	Private m_blnIsNew As Boolean					'Whether this is a new record
	''' <summary>
	''' Set by the description, product and active setters but not by the ID setter. It is cleared
	''' after a successful Save or bulk merge.
	''' </summary>
	Private m_blnIsDirty As Boolean				'Whether fields have been modified

	''' <summary>
	''' Bracketed column names in the same order that CreateSelect lists them and the positional
	''' reader constructor reads them.
	''' </summary>
	Public Shared ReadOnly EscapedSelectFields As String() = New String() {"[ProductCategoryID]", "[ProductCategoryDescription]", "[ProductID]", "[ProductCategoryActive]"}

#End Region 'Member Variables

#Region " Constructors "

	''' <summary>
	''' Starts a record that exists only in memory, with a fresh Guid key and the new flag set, so
	''' its first Save inserts.
	''' </summary>
	Public Sub New()

		m_gProductCategoryID = System.Guid.NewGuid()
		m_blnIsNew = True

	End Sub

	''' <summary>
	''' The Load methods use this on readers built by CreateSelect, whose column order matches. Both
	''' flags stay False, so a later Save writes only if a setter changes something.
	''' </summary>
	Protected Sub New(ByVal drReader As SqlDataReader)

		'This constructor assumes a datareader with all fields in the correct order
		m_gProductCategoryID = DirectCast(drReader(0), Guid)
		' IsDBNull is checked first so a NULL becomes Nothing instead of making CStr fail on
		' DBNull.
		m_strProductCategoryDescription = CStr(If(drReader.IsDBNull(1), Nothing, drReader(1)))
		' The CType to Decimal? makes both branches of If nullable. Without it the Nothing branch
		' would turn into 0 rather than an empty value.
		m_decProductID = If(drReader.IsDBNull(2), Nothing, CType(CDec(drReader(2)), Decimal?))
		m_blnProductCategoryActive = If(drReader.IsDBNull(3), Nothing, CType(CBool(drReader(3)), Boolean?))

	End Sub

	''' <summary>
	''' For readers from other queries, such as joins. An ordinal of -1 means the column is absent,
	''' and its field keeps its default (Guid.Empty for the ID). Both flags stay False, as in the
	''' positional constructor.
	''' </summary>
	Public Sub New(ByVal drReader As SqlDataReader, ByVal oOrdinals As Ordinals)

		'Only assign fields which are in the reader [allows for subsets of fields]
		If oOrdinals.FieldProductCategoryID > -1 Then m_gProductCategoryID = DirectCast(drReader(oOrdinals.FieldProductCategoryID), Guid)
		If oOrdinals.FieldProductCategoryDescription > -1 Then m_strProductCategoryDescription = CStr(If(drReader.IsDBNull(oOrdinals.FieldProductCategoryDescription), Nothing, drReader(oOrdinals.FieldProductCategoryDescription)))
		If oOrdinals.FieldProductID > -1 Then m_decProductID = If(drReader.IsDBNull(oOrdinals.FieldProductID), Nothing, CType(CDec(drReader(oOrdinals.FieldProductID)), Decimal?))
		If oOrdinals.FieldProductCategoryActive > -1 Then m_blnProductCategoryActive = If(drReader.IsDBNull(oOrdinals.FieldProductCategoryActive), Nothing, CType(CBool(drReader(oOrdinals.FieldProductCategoryActive)), Boolean?))

	End Sub

#End Region 'Constructors

#Region " Public Properties "

	''' <summary>
	''' Unlike the other setters, this one does not set the dirty flag. Changing only the ID of a
	''' loaded record therefore leaves Save with nothing to write.
	''' </summary>
	Public Property ProductCategoryID As Guid
        Get
            Return m_gProductCategoryID
        End Get
        Set(value As Guid)
            ' Object.Equals compares the boxed Guids by value, so assigning the same ID raises no
            ' event.
            If Not Object.Equals(m_gProductCategoryID, value) Then
                m_gProductCategoryID = value
                RaisePropertyChanged("ProductCategoryID")
            End If
        End Set
    End Property
	Public Property ProductCategoryDescription As String
        Get
            Return m_strProductCategoryDescription
        End Get
        Set(value As String)
            ' String equality is by content and case, so changing only the letter case counts as a
            ' change and marks the record dirty.
            If Not Object.Equals(m_strProductCategoryDescription, value) Then
                m_strProductCategoryDescription = value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCategoryDescription")
            End If
        End Set
    End Property
	Public Property ProductID As Decimal?
        Get
            Return m_decProductID
        End Get
        Set(value As Decimal?)
            ' Object.Equals treats two empty nullables as equal and compares filled ones by value.
            ' Assigning Nothing over Nothing, or 5 over 5, neither dirties the record nor raises
            ' an event.
            If Not Object.Equals(m_decProductID, value) Then
                m_decProductID = value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductID")
            End If
        End Set
    End Property
	Public Property ProductCategoryActive As Boolean?
        Get
            Return m_blnProductCategoryActive
        End Get
        Set(value As Boolean?)
            If Not Object.Equals(m_blnProductCategoryActive, value) Then
                m_blnProductCategoryActive = value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCategoryActive")
            End If
        End Set
    End Property

#End Region 'Public Properties

#Region " Private/Protected Methods "

	''' <summary>
	''' Every setter calls this after storing the new value, so handlers that read the property see
	''' the updated value.
	''' </summary>
	Protected Sub RaisePropertyChanged(ByVal strPropertyName As String)

		RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(strPropertyName))

	End Sub

	''' <summary>
	''' Positions 0 to 3 must match the Add order in CreateInsert. Nothing and empty nullables
	''' become DBNull.Value, so SQL receives NULL.
	''' </summary>
	Protected Sub SetParamsInsert(ByVal scCommand As SqlCommand)

		scCommand.Parameters(0).Value = m_gProductCategoryID
		scCommand.Parameters(1).Value = If(m_strProductCategoryDescription, DBNull.Value)
		scCommand.Parameters(2).Value = If(m_decProductID.HasValue, CObj(m_decProductID.Value), DBNull.Value)
		scCommand.Parameters(3).Value = If(m_blnProductCategoryActive.HasValue, CObj(m_blnProductCategoryActive.Value), DBNull.Value)

	End Sub

	''' <summary>
	''' Same layout as the insert. The parameters are named, so the ID at position 0 binds to the
	''' WHERE clause of CreateUpdate even though it comes last in the SQL text.
	''' </summary>
	Protected Sub SetParamsUpdate(ByVal scCommand As SqlCommand)

		scCommand.Parameters(0).Value = m_gProductCategoryID
		scCommand.Parameters(1).Value = If(m_strProductCategoryDescription, DBNull.Value)
		scCommand.Parameters(2).Value = If(m_decProductID.HasValue, CObj(m_decProductID.Value), DBNull.Value)
		scCommand.Parameters(3).Value = If(m_blnProductCategoryActive.HasValue, CObj(m_blnProductCategoryActive.Value), DBNull.Value)

	End Sub

	''' <summary>
	''' Fills the single key parameter that CreateDelete adds.
	''' </summary>
	Protected Sub SetParamsDelete(ByVal scCommand As SqlCommand)

		scCommand.Parameters(0).Value = m_gProductCategoryID

	End Sub

	''' <summary>
	''' Columns 0 to 4 follow the order in CreateBulkMergeTable. Column 4 carries the dirty flag as
	''' the __MODIFIED__ value that gates the MERGE update branch.
	''' </summary>
	Protected Sub SetRowMerge(ByVal drRow As DataRow)

		drRow(0) = m_gProductCategoryID
		drRow(1) = If(m_strProductCategoryDescription, DBNull.Value)
		drRow(2) = If(m_decProductID.HasValue, CObj(m_decProductID.Value), DBNull.Value)
		drRow(3) = If(m_blnProductCategoryActive.HasValue, CObj(m_blnProductCategoryActive.Value), DBNull.Value)
        ' A new record that no setter touched sends 0 here. If its ID already exists in the table,
        ' the merge leaves that row as it is.
        drRow(4) = m_blnIsDirty

    End Sub

	''' <summary>
	''' Only the key is needed because CreateBulkDelete joins on ProductCategoryID alone.
	''' </summary>
	Protected Sub SetRowDelete(ByVal drRow As DataRow)

		drRow(0) = m_gProductCategoryID

	End Sub

#End Region 'Private/Protected Methods

#Region " Public Methods "

	''' <summary>
	''' Counts every row in the table. COUNT(*) yields an int, which CInt unwraps from the scalar
	''' object.
	''' </summary>
	Public Shared Function GetCount(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer

		Using cmdThis As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
			Return CInt(LoadFromScalar(cmdThis))
		End Using

	End Function

	''' <summary>
	''' No filter or sort, so the list comes back in whatever order SQL Server returns. An empty
	''' table gives an empty list, not Nothing.
	''' </summary>
	Public Shared Function LoadAll(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As List(Of DbSmsProductCategory)

		Using cmdThis As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
			Return LoadFromCommandList(cmdThis)
		End Using

	End Function

	''' <summary>
	''' The key is sent as a typed UniqueIdentifier parameter rather than as text. Returns Nothing
	''' when no row has that ID.
	''' </summary>
	Public Shared Function LoadByID(ByVal gProductCategoryID As Guid, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As DbSmsProductCategory

		Using cmdThis As SqlCommand = CreateSelect(New String() {"[ProductCategoryID] = @ProductCategoryID"}, New SqlParameter() {CreateParam("@ProductCategoryID", SqlDbType.UniqueIdentifier, gProductCategoryID)}, Nothing, scConnection, stTransaction)
			Return LoadFromCommand(cmdThis)
		End Using

	End Function

	''' <summary>
	''' New records are inserted, loaded records are updated only if a setter marked them dirty, and
	''' otherwise nothing is sent. The flags are cleared only after ExecuteNonQuery returns, so a
	''' failed command leaves the record in its earlier state for another attempt.
	''' </summary>
	Public Sub Save(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)

		If m_blnIsNew Then
			Using cmdThis As SqlCommand = CreateInsert(scConnection, stTransaction)

				SetParamsInsert(cmdThis)
				cmdThis.ExecuteNonQuery()

				m_blnIsNew = False
				m_blnIsDirty = False
			End Using

		ElseIf m_blnIsDirty Then
			Using cmdThis As SqlCommand = CreateUpdate(scConnection, stTransaction)

				SetParamsUpdate(cmdThis)
				cmdThis.ExecuteNonQuery()

				m_blnIsNew = False
				m_blnIsDirty = False
			End Using

		End If

	End Sub

	''' <summary>
	''' Only records that came from the database or were saved are deleted. The flags are left as
	''' they are, so a later Save on a dirty record sends an UPDATE that matches no row rather than
	''' inserting it again.
	''' </summary>
	Public Sub Delete(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)

		'If this is an existing record then delete it
		If Not m_blnIsNew Then
			Using cmdThis As SqlCommand = CreateDelete(scConnection, stTransaction)

				SetParamsDelete(cmdThis)
				cmdThis.ExecuteNonQuery()

			End Using 'cmdThis
		End If

	End Sub

	''' <summary>
	''' Only new or dirty records are uploaded and the delete branch is off, so rows missing from
	''' the list stay in the table. Example: five records with one new and one dirty send two rows
	''' to #Source, and the result reads 1 inserted and 1 updated when the new ID is not already
	''' present.
	''' </summary>
	Public Shared Function Save(ByVal lstRecords As List(Of DbSmsProductCategory), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes

		Dim llstRecords As New LinkedList(Of DbSmsProductCategory)
		For Each oRecord As DbSmsProductCategory In lstRecords
			If oRecord.m_blnIsNew OrElse oRecord.m_blnIsDirty Then
				llstRecords.AddLast(oRecord)
			End If
		Next

		Return BulkMerge(llstRecords.ToArray(), True, True, False, scConnection, stTransaction)

	End Function

	''' <summary>
	''' Sends every record with the delete branch on. Afterwards the table holds exactly the IDs in
	''' the list: absent rows are deleted, new IDs inserted, and matched rows updated only when
	''' their record is dirty. An empty list deletes every row.
	''' </summary>
	Public Shared Function Sync(ByVal lstRecords As List(Of DbSmsProductCategory), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes

		Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)

	End Function

	''' <summary>
	''' Deletes by key every row whose ID appears in the list, whatever the record's flags, and
	''' returns the number of rows removed. The records' flags are left unchanged.
	''' </summary>
	Public Shared Function Delete(ByVal lstRecords As List(Of DbSmsProductCategory), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer

		Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)

	End Function

	''' <summary>
	''' The temp table is created before the Try, so a failed CREATE is not followed by a DROP of a
	''' table that was never made. Once it exists, the Finally drops it even when the upload or
	''' merge throws, leaving the connection ready for the next bulk call.
	''' </summary>
	Private Shared Function BulkMerge(ByVal atRecords() As DbSmsProductCategory, ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes

		CreateMergeSourceTempTable(scConnection, stTransaction)
		Try

			UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

			Using cmdThis As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
				' Assigning to the function name stores the result while the Finally still runs
				' the drop.
				BulkMerge = ProcessMerge(atRecords, cmdThis, scConnection, stTransaction)
			End Using

		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try

		' This loop is reached only when the merge succeeded, because an exception skips it. Every
		' uploaded record is then treated as saved, including unchanged ones passed to Sync.
		For Each oRecord As DbSmsProductCategory In atRecords
			oRecord.m_blnIsNew = False
			oRecord.m_blnIsDirty = False
		Next

	End Function

	''' <summary>
	''' Follows the same create, upload, act, drop sequence as BulkMerge. Here the temp table holds
	''' only keys and the action is a join DELETE.
	''' </summary>
	Private Shared Function BulkDelete(ByVal atRecords() As DbSmsProductCategory, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Integer

		CreateDeleteSourceTempTable(scConnection, stTransaction)
		Try

			Using dtBulkDelete As DataTable = CreateBulkDeleteTable()

				For Each oRecord As DbSmsProductCategory In atRecords
					Dim oRow As DataRow = dtBulkDelete.NewRow()

					oRecord.SetRowDelete(oRow)

					dtBulkDelete.Rows.Add(oRow)
				Next

                ' Columns are mapped by name to the destination, so the DataTable's column names
                ' must match those of #Source.
                Using oBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
					oBulkCopy.DestinationTableName = "#Source"
					For Each oColumn As DataColumn In dtBulkDelete.Columns
						oBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(oColumn.ColumnName, oColumn.ColumnName))
					Next
					oBulkCopy.WriteToServer(dtBulkDelete)
				End Using 'oBulkCopy

			End Using 'dtBulkDelete

			Using cmdThis As SqlCommand = CreateBulkDelete(scConnection, stTransaction)

				' ExecuteNonQuery returns the number of rows the DELETE removed, which becomes the
				' function's result. IDs with no matching row add nothing.
				BulkDelete = cmdThis.ExecuteNonQuery()

			End Using

		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try

	End Function

	''' <summary>
	''' Each row the MERGE outputs names one action taken on one row, and counting them gives the
	''' totals. Example: output rows INSERT, UPDATE, UPDATE give 1 inserted, 2 updated, 0 deleted
	''' and a Total of 3.
	''' </summary>
	Private Shared Function ProcessMerge(ByVal atRecords() As DbSmsProductCategory, ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes

		Dim intInserted, intUpdated, intDeleted As Integer
		Using drThis As SqlDataReader = scMerge.ExecuteReader()
			Try
				While drThis.Read()

					' $action yields upper-case words, so lower-casing lets the cases match. Any
					' other value is skipped.
					Select Case CStr(drThis(0)).ToLower()
						Case "insert"
							intInserted += 1
						Case "update"
							intUpdated += 1
						Case "delete"
							intDeleted += 1
					End Select

				End While

			Finally
				drThis.Close()
			End Try
		End Using

		Return New Changes(intInserted, intUpdated, intDeleted)

	End Function

	''' <summary>
	''' Builds the whole batch in memory as one DataTable before a single bulk copy, so memory use
	''' grows with the record count.
	''' </summary>
	Private Shared Sub UploadMergeRecordsToTemp(ByVal atRecords() As DbSmsProductCategory, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)

		Using dtBulkMerge As DataTable = CreateBulkMergeTable()

			For Each oRecord As DbSmsProductCategory In atRecords
				Dim oRow As DataRow = dtBulkMerge.NewRow()

				oRecord.SetRowMerge(oRow)

				dtBulkMerge.Rows.Add(oRow)
			Next

            Using oBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
				oBulkCopy.DestinationTableName = "#Source"
				' Mapping by name leaves out __RecordIndex__, which the DataTable lacks, so SQL
				' Server fills it from the identity that starts at 0.
				For Each oColumn As DataColumn In dtBulkMerge.Columns
					oBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(oColumn.ColumnName, oColumn.ColumnName))
				Next
				oBulkCopy.WriteToServer(dtBulkMerge)
			End Using 'oBulkCopy

		End Using 'dtBulkMerge

	End Sub

	''' <summary>
	''' #Source is a session-local temporary table, visible only on this connection. It must be
	''' created, filled, merged and dropped on the same connection, and creating it while an earlier
	''' copy still exists fails.
	''' </summary>
	Protected Shared Sub CreateMergeSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)

		' __RecordIndex__ numbers the uploaded rows for the merge output. __MODIFIED__ is NOT
		' NULL, so every uploaded row must carry an explicit dirty flag, which SetRowMerge always
		' supplies.
		Dim strCommand As String = _
			"CREATE TABLE [#Source] (" + _
				"[ProductCategoryID] UNIQUEIDENTIFIER, " + _
				"[ProductCategoryDescription] NVARCHAR(MAX), " + _
				"[ProductID] DECIMAL(29,9), " + _
				"[ProductCategoryActive] BIT, " + _
				"[__RecordIndex__] BIGINT IDENTITY(0, 1), " + _
				"[__MODIFIED__] BIT NOT NULL)"

		Using cmdThis As SqlCommand = New SqlCommand(strCommand, scConnection, stTransaction)
			cmdThis.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
			cmdThis.ExecuteNonQuery()
		End Using

	End Sub

	''' <summary>
	''' Key-only version of #Source for BulkDelete. It shares the name, so it cannot exist alongside
	''' a merge table on the same connection.
	''' </summary>
	Protected Shared Sub CreateDeleteSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)

		Dim strCommand As String = _
			"CREATE TABLE [#Source] (" + _
				"[ProductCategoryID] UNIQUEIDENTIFIER)"

		Using cmdThis As SqlCommand = New SqlCommand(strCommand, scConnection, stTransaction)
			cmdThis.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
			cmdThis.ExecuteNonQuery()
		End Using

	End Sub

	''' <summary>
	''' Called from Finally blocks so that #Source does not outlive a bulk call, whether that call
	''' succeeded or failed.
	''' </summary>
	Protected Shared Sub DropSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)

		Dim strCommand As String = _
			"DROP TABLE [#Source]"

		Using cmdThis As SqlCommand = New SqlCommand(strCommand, scConnection, stTransaction)
			cmdThis.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
			cmdThis.ExecuteNonQuery()
		End Using

	End Sub

#End Region 'Public Methods

#Region " Create Table Methods "

	''' <summary>
	''' Column order here must match the indexes 0 to 4 used by SetRowMerge. The names must match
	''' #Source because the bulk copy maps columns by name.
	''' </summary>
	Private Shared Function CreateBulkMergeTable() As DataTable

		CreateBulkMergeTable = New DataTable("ProductCategory")	'Name is required for SQL to map the table using column mappings
		With CreateBulkMergeTable.Columns
			.Add("ProductCategoryID", GetType(Guid))
			.Add("ProductCategoryDescription", GetType(String))
			' Stored as plain Decimal, because a DataTable column holds a missing value as DBNull,
			' which SetRowMerge supplies for an empty ProductID.
			.Add("ProductID", GetType(Decimal))
			.Add("ProductCategoryActive", GetType(Boolean))
			.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
		End With

	End Function

	''' <summary>
	''' Holds only the key, matching SetRowDelete and the delete version of #Source.
	''' </summary>
	Private Shared Function CreateBulkDeleteTable() As DataTable

		CreateBulkDeleteTable = New DataTable("ProductCategory")	'Name is required for SQL to map the table using column mappings
		With CreateBulkDeleteTable.Columns
			.Add("ProductCategoryID", GetType(Guid))
		End With

	End Function

#End Region 'Create Table Methods

#Region " Protected Load methods "

	''' <summary>
	''' Returns the first column of the first row, or Nothing when the query yields no rows.
	''' </summary>
	Protected Shared Function LoadFromScalar(ByVal scCommand As SqlCommand) As Object

		Return scCommand.ExecuteScalar()

	End Function

	''' <summary>
	''' Reads at most one row. Any further rows are ignored, and Nothing is returned when there are
	''' none.
	''' </summary>
	Protected Shared Function LoadFromCommand(ByVal scCommand As SqlCommand) As DbSmsProductCategory

		LoadFromCommand = Nothing
		Using drThis As SqlDataReader = scCommand.ExecuteReader()
			Try
				If drThis.Read() Then
					LoadFromCommand = New DbSmsProductCategory(drThis)
				End If
			Finally
				drThis.Close()
			End Try
		End Using

	End Function

	''' <summary>
	''' Builds one object per row through the positional constructor, so the command's columns must
	''' be in the order CreateSelect uses.
	''' </summary>
	Protected Shared Function LoadFromCommandList(ByVal scCommand As SqlCommand) As List(Of DbSmsProductCategory)

		LoadFromCommandList = New List(Of DbSmsProductCategory)
		Using drThis As SqlDataReader = scCommand.ExecuteReader()
			Try
				While drThis.Read()
					LoadFromCommandList.Add(New DbSmsProductCategory(drThis))
				End While
			Finally
				drThis.Close()
			End Try
		End Using

	End Function

#End Region 'Protected Load methods

#Region " Protected Create Command objects "

	''' <summary>
	''' Giving the type explicitly keeps SqlClient from inferring it from the value.
	''' </summary>
	Protected Shared Function CreateParam(ByVal strName As String, ByVal sdtType As SqlDbType, ByVal objValue As Object) As SqlParameter

		Return New SqlParameter(strName, sdtType) With {.Value = objValue}

	End Function

	''' <summary>
	''' Each where clause is wrapped in parentheses and joined with AND, so an OR inside one clause
	''' cannot spread into the others. Parameters are attached only when some are given.
	''' </summary>
	Protected Shared Function CreateCount(ByVal astrWhere() As String, ByVal aspParams() As SqlParameter, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

		Dim strCommand As String = _
			"SELECT COUNT(*)" + vbCrLf + _
			"FROM [ProductCategory]"

		If Not astrWhere Is Nothing AndAlso astrWhere.Length > 0 Then
			' Example: the clauses [ProductID] = @p and [ProductCategoryActive] = 1 become WHERE
			' ([ProductID] = @p) followed by AND ([ProductCategoryActive] = 1) on the next line.
			strCommand += vbCrLf + "WHERE (" + String.Join(")" & vbCrLf & "AND (", astrWhere) + ")"
		End If

		CreateCount = New SqlCommand(strCommand, scConnection, stTransaction)
		CreateCount.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
		If Not aspParams Is Nothing AndAlso aspParams.Length > 0 Then
			CreateCount.Parameters.AddRange(aspParams)
		End If

	End Function

	''' <summary>
	''' Passes a limit of -1, which leaves out the TOP clause.
	''' </summary>
	Protected Shared Function CreateSelect(ByVal astrWhere() As String, ByVal aspParams() As SqlParameter, ByVal astrSort() As String, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
	End Function

	''' <summary>
	''' A negative limit leaves out TOP, and zero or more adds TOP (n). A limit of 10 gives SELECT
	''' TOP (10), and a limit of 0 returns no rows.
	''' </summary>
	Protected Shared Function CreateSelect(ByVal astrWhere() As String, ByVal aspParams() As SqlParameter, ByVal astrSort() As String, ByVal intLimit As Integer, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

		Dim strCommand As String
		If intLimit < 0 Then
			strCommand = "SELECT "
		Else
			strCommand = "SELECT TOP (" & intLimit & ") "
		End If
		' The positional reader constructor depends on this column order, so the two must change
		' together.
		strCommand += "[ProductCategoryID], [ProductCategoryDescription], [ProductID], [ProductCategoryActive]" + vbCrLf + _
			"FROM [ProductCategory]"

		If Not astrWhere Is Nothing AndAlso astrWhere.Length > 0 Then
			strCommand += vbCrLf + "WHERE (" + String.Join(")" + vbCrLf + "AND (", astrWhere) + ")"
		End If
		If Not astrSort Is Nothing AndAlso astrSort.Length > 0 Then
			' Sort terms are joined with commas exactly as given, so each may carry its own ASC or
			' DESC.
			strCommand += vbCrLf + "ORDER BY " + String.Join(", ", astrSort)
		End If

		CreateSelect = New SqlCommand(strCommand, scConnection, stTransaction)
		CreateSelect.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
		If Not aspParams Is Nothing AndAlso aspParams.Length > 0 Then
			CreateSelect.Parameters.AddRange(aspParams)
		End If

    End Function

    ''' <summary>
    ''' The order of the Add calls here fixes the positions that SetParamsInsert writes to.
    ''' </summary>
    Private Shared Function CreateInsert(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

        Dim strCommand As String =
 "INSERT INTO [ProductCategory] ([ProductCategoryID], [ProductCategoryDescription], [ProductID], [ProductCategoryActive])" + vbCrLf +
 "VALUES (@ProductCategoryID, @ProductCategoryDescription, @ProductID, @ProductCategoryActive)"

		CreateInsert = New SqlCommand(strCommand, scConnection, stTransaction)
		CreateInsert.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
		With CreateInsert.Parameters
			.Add("@ProductCategoryID", SqlDbType.UniqueIdentifier)
			.Add("@ProductCategoryDescription", SqlDbType.NVarChar)
			.Add("@ProductID", SqlDbType.Decimal)
			.Add("@ProductCategoryActive", SqlDbType.Bit)
		End With

	End Function

	''' <summary>
	''' Writes every non-key column from the parameters, whether or not that particular field
	''' changed.
	''' </summary>
	Private Shared Function CreateUpdate(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

        Dim strCommand As String =
 "UPDATE [ProductCategory]" + vbCrLf +
 "SET [ProductCategoryDescription] = @ProductCategoryDescription, [ProductID] = @ProductID, [ProductCategoryActive] = @ProductCategoryActive" + vbCrLf +
 "WHERE ([ProductCategoryID] = @ProductCategoryID)"

		CreateUpdate = New SqlCommand(strCommand, scConnection, stTransaction)
		CreateUpdate.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
		With CreateUpdate.Parameters
			.Add("@ProductCategoryID", SqlDbType.UniqueIdentifier)
			.Add("@ProductCategoryDescription", SqlDbType.NVarChar)
			.Add("@ProductID", SqlDbType.Decimal)
			.Add("@ProductCategoryActive", SqlDbType.Bit)
		End With

	End Function

	''' <summary>
	''' Removes the row whose key equals the parameter. The row count is not checked, so deleting an
	''' ID that is already gone raises no error.
	''' </summary>
	Private Shared Function CreateDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

        Dim strCommand As String =
 "DELETE FROM [ProductCategory]" + vbCrLf +
 "WHERE [ProductCategoryID] = @ProductCategoryID"

		CreateDelete = New SqlCommand(strCommand, scConnection, stTransaction)
		CreateDelete.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
		With CreateDelete.Parameters
			.Add("@ProductCategoryID", SqlDbType.UniqueIdentifier)
		End With

	End Function

	''' <summary>
	''' Builds one batch. It declares a table variable, merges #Source into ProductCategory,
	''' captures each action with the source row index into the variable, then selects it so
	''' ProcessMerge can read it. The flags choose which WHEN branches appear, and with all three
	''' off no rows are output.
	''' </summary>
	Private Shared Function CreateBulkMerge(ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal astrPartitionFields() As String, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

		' The ON test matches equal IDs and also pairs a NULL ID with a NULL ID, which plain
		' equality would never match.
		Dim strCommand As String = _
			"DECLARE @Output TABLE([__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" + vbCrLf + _
			"MERGE INTO [ProductCategory] AS d" + vbCrLf + _
			"USING [#Source] AS s" + vbCrLf + _
			"ON (((d.[ProductCategoryID] IS NOT NULL AND s.[ProductCategoryID] IS NOT NULL AND d.[ProductCategoryID] = s.[ProductCategoryID]) OR (d.[ProductCategoryID] IS NULL AND s.[ProductCategoryID] IS NULL)))" & vbCrLf
		' Partition fields add an equality test on each extra column to the match condition, with
		' the names escaped by EscapeSqlName.
		If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
			strCommand += "AND (" + String.Join(") AND (", astrPartitionFields.Select(Function(strField) ("d." + DbSmsProductCategory.EscapeSqlName(strField) + " = s." + DbSmsProductCategory.EscapeSqlName(strField))).ToArray()) + ")" & vbCrLf
		End If

		If blnInsert Then
			strCommand += _
				"WHEN NOT MATCHED BY TARGET" & vbCrLf & _
				"    THEN INSERT ([ProductCategoryID], [ProductCategoryDescription], [ProductID], [ProductCategoryActive])" + vbCrLf + _
				"    VALUES (s.[ProductCategoryID], s.[ProductCategoryDescription], s.[ProductID], s.[ProductCategoryActive])" + vbCrLf
		End If
		If blnDelete Then
			If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
				' With partition fields, deletion is limited to target rows whose fields equal
				' parameters named @ plus each field name. The caller must add those parameters to
				' the command.
				strCommand += "WHEN NOT MATCHED BY SOURCE AND (" + String.Join(") AND (", astrPartitionFields.Select(Function(strField) ("d." + DbSmsProductCategory.EscapeSqlName(strField) + " = @" + strField)).ToArray()) + ")" & vbCrLf
			Else
				strCommand += "WHEN NOT MATCHED BY SOURCE" + vbCrLf
			End If
			strCommand += "    THEN DELETE" & vbCrLf
		End If
		' The update branch fires only for matched rows flagged as modified. A Sync of loaded,
		' untouched records therefore changes nothing and outputs nothing for them.
		If blnUpdate Then
			strCommand += _
				"WHEN MATCHED AND " & DbSmsProductCategory.EscapeSqlName(DbSmsProductCategory.BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" + vbCrLf + _
				"    THEN UPDATE SET d.[ProductCategoryDescription] = s.[ProductCategoryDescription], d.[ProductID] = s.[ProductID], d.[ProductCategoryActive] = s.[ProductCategoryActive]" + vbCrLf
		End If
		' For deleted rows there is no source row, so the record index in the output is NULL.
		' ProcessMerge reads only the action column.
		strCommand += _
			"OUTPUT $action, s.[__RecordIndex__] INTO @Output;" + vbCrLf + _
			"SELECT * FROM @Output"

		CreateBulkMerge = New SqlCommand(strCommand, scConnection, stTransaction)
		CreateBulkMerge.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT

	End Function

	''' <summary>
	''' Uses the same NULL-aware key match as the merge, as a join, so each listed ID deletes every
	''' target row that carries it.
	''' </summary>
	Private Shared Function CreateBulkDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

		Dim strCommand As String = _
			"DELETE d" + vbCrLf + _
			"FROM [ProductCategory] d" + vbCrLf + _
			"INNER JOIN [#Source] s ON (((d.[ProductCategoryID] IS NOT NULL AND s.[ProductCategoryID] IS NOT NULL AND d.[ProductCategoryID] = s.[ProductCategoryID]) OR (d.[ProductCategoryID] IS NULL AND s.[ProductCategoryID] IS NULL)))"

		CreateBulkDelete = New SqlCommand(strCommand, scConnection, stTransaction)
		CreateBulkDelete.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT

    End Function

    ''' <summary>
    ''' Doubles closing brackets so a name keeps its meaning inside the brackets. Example: a]b
    ''' becomes [a]]b].
    ''' </summary>
    Private Shared Function EscapeSqlName(ByVal strName As String) As String

        Return "[" + strName.Replace("]", "]]") + "]"

    End Function

#End Region 'Protected Create Command objects

#Region " Ordinals class "

    ''' <summary>
    ''' Finds each column's position by name once per reader, so rows can then be read by index.
    ''' </summary>
    Public NotInheritable Class Ordinals

		Public FieldProductCategoryID As Integer
		Public FieldProductCategoryDescription As Integer
		Public FieldProductID As Integer
		Public FieldProductCategoryActive As Integer

		''' <summary>
		''' Names are compared lower-cased, so matching ignores case, and an optional prefix lets
		''' aliased columns be found. Example: with prefix pc_, a column named PC_ProductID sets
		''' FieldProductID to its index, while a missing name gives -1.
		''' </summary>
		Public Sub New(ByVal drReader As SqlDataReader, Optional ByVal strFieldPrefix As String = Nothing)

			'Collect all the field names
			Dim lstFields As New List(Of String)
			For iField As Integer = 0 To drReader.FieldCount - 1
				' If two columns share a name, IndexOf returns the first one.
				lstFields.Add(drReader.GetName(iField).ToLower())
			Next

			'Store ordinals for each of the fields
			FieldProductCategoryID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) + "productcategoryid").ToLower())
			FieldProductCategoryDescription = lstFields.IndexOf((If(strFieldPrefix, String.Empty) + "productcategorydescription").ToLower())
			FieldProductID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) + "productid").ToLower())
			FieldProductCategoryActive = lstFields.IndexOf((If(strFieldPrefix, String.Empty) + "productcategoryactive").ToLower())

		End Sub

    End Class

#End Region 'Ordinals class

#Region " Changes struct "

    ''' <summary>
    ''' Counts returned by the bulk merges.
    ''' </summary>
    Public Structure Changes

        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer

        Public Sub New(ByVal intInserted As Integer, ByVal intUpdated As Integer, ByVal intDeleted As Integer)

            ' Total is computed once here, so changing a count field later does not update it.
            Total = intInserted + intUpdated + intDeleted

            Me.Inserted = intInserted
            Me.Updated = intUpdated
            Me.Deleted = intDeleted

        End Sub

    End Structure

#End Region 'Changes struct

#Region " Async Methods "

    ''' <summary>
    ''' Same command as GetCount. The Using disposes the command only after the awaited scalar
    ''' arrives.
    ''' </summary>
    Public Shared Async Function GetCountAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)

        Using cmdThis As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CInt(Await LoadFromScalarAsync(cmdThis))
        End Using

    End Function

    ''' <summary>
    ''' Same unfiltered select as LoadAll, read asynchronously into a list that is empty, never
    ''' Nothing, for an empty table.
    ''' </summary>
    Public Shared Async Function LoadAllAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsProductCategory))

        Using cmdThis As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(cmdThis)
        End Using

    End Function

    ''' <summary>
    ''' Same keyed lookup as LoadByID, returning Nothing when no row matches.
    ''' </summary>
    Public Shared Async Function LoadByIDAsync(ByVal gProductCategoryID As Guid, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsProductCategory)

        Using cmdThis As SqlCommand = CreateSelect(New String() {"[ProductCategoryID] = @ProductCategoryID"}, New SqlParameter() {CreateParam("@ProductCategoryID", SqlDbType.UniqueIdentifier, gProductCategoryID)}, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandAsync(cmdThis)
        End Using

    End Function

    ''' <summary>
    ''' Mirrors Save. The flags are cleared only after the awaited command completes without error.
    ''' </summary>
    Public Async Function SaveAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task

        If m_blnIsNew Then
            Using cmdThis As SqlCommand = CreateInsert(scConnection, stTransaction)

                SetParamsInsert(cmdThis)
                Await cmdThis.ExecuteNonQueryAsync()

                m_blnIsNew = False
                m_blnIsDirty = False
            End Using

        ElseIf m_blnIsDirty Then
            Using cmdThis As SqlCommand = CreateUpdate(scConnection, stTransaction)

                SetParamsUpdate(cmdThis)
                Await cmdThis.ExecuteNonQueryAsync()

                m_blnIsNew = False
                m_blnIsDirty = False
            End Using

        End If

    End Function

    ''' <summary>
    ''' Mirrors Delete. A new record is skipped and the flags are left unchanged.
    ''' </summary>
    Public Async Function DeleteAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task

        'If this is an existing record then delete it
        If Not m_blnIsNew Then
            Using cmdThis As SqlCommand = CreateDelete(scConnection, stTransaction)

                SetParamsDelete(cmdThis)
                Await cmdThis.ExecuteNonQueryAsync()

            End Using 'cmdThis
        End If

    End Function

    ''' <summary>
    ''' Applies the same new-or-dirty filter as Save, then runs the asynchronous merge without the
    ''' delete branch.
    ''' </summary>
    Public Shared Async Function SaveAsync(ByVal lstRecords As List(Of DbSmsProductCategory), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Changes)

        Dim llstRecords As New LinkedList(Of DbSmsProductCategory)
        For Each oRecord As DbSmsProductCategory In lstRecords
            If oRecord.m_blnIsNew OrElse oRecord.m_blnIsDirty Then
                llstRecords.AddLast(oRecord)
            End If
        Next

        Return Await BulkMergeAsync(llstRecords.ToArray(), True, True, False, scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Works as Sync does: the delete branch is on, so rows absent from the list are removed.
    ''' </summary>
    Public Shared Async Function SyncAsync(ByVal lstRecords As List(Of DbSmsProductCategory), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Changes)

        Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Deletes by key every listed ID and returns the count of rows removed.
    ''' </summary>
    Public Shared Async Function DeleteAsync(ByVal lstRecords As List(Of DbSmsProductCategory), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)

        Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' VB does not allow Await inside a Finally block, so the temp table is dropped with the
    ''' synchronous call. Otherwise the steps match BulkMerge.
    ''' </summary>
    Private Shared Async Function BulkMergeAsync(ByVal atRecords() As DbSmsProductCategory, ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Changes)

        Dim oChanges As Changes
        Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)
        Try

            Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)

            Using cmdThis As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                oChanges = Await ProcessMergeAsync(atRecords, cmdThis, scConnection, stTransaction)
            End Using

        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' As in BulkMerge, this loop is reached only when the merge succeeded.
        For Each oRecord As DbSmsProductCategory In atRecords
            oRecord.m_blnIsNew = False
            oRecord.m_blnIsDirty = False
        Next

        Return oChanges

    End Function

    ''' <summary>
    ''' Mirrors BulkDelete. The Return inside the Try still runs the Finally drop before the task
    ''' completes.
    ''' </summary>
    Private Shared Async Function BulkDeleteAsync(ByVal atRecords() As DbSmsProductCategory, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Integer)

        Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)
        Try

            Using dtBulkDelete As DataTable = CreateBulkDeleteTable()

                For Each oRecord As DbSmsProductCategory In atRecords
                    Dim oRow As DataRow = dtBulkDelete.NewRow()

                    oRecord.SetRowDelete(oRow)

                    dtBulkDelete.Rows.Add(oRow)
                Next

                Using oBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    oBulkCopy.DestinationTableName = "#Source"
                    For Each oColumn As DataColumn In dtBulkDelete.Columns
                        oBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(oColumn.ColumnName, oColumn.ColumnName))
                    Next
                    oBulkCopy.WriteToServer(dtBulkDelete)
                End Using 'oBulkCopy

            End Using 'dtBulkDelete

            Using cmdThis As SqlCommand = CreateBulkDelete(scConnection, stTransaction)

                Return Await cmdThis.ExecuteNonQueryAsync()

            End Using

        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

    End Function

    ''' <summary>
    ''' Counts actions the same way as ProcessMerge, awaiting the reader and each row.
    ''' </summary>
    Private Shared Async Function ProcessMergeAsync(ByVal atRecords() As DbSmsProductCategory, ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Changes)

        Dim intInserted, intUpdated, intDeleted As Integer
        Using drThis As SqlDataReader = Await scMerge.ExecuteReaderAsync()
            Try
                While Await drThis.ReadAsync()

                    Select Case CStr(drThis(0)).ToLower()
                        Case "insert"
                            intInserted += 1
                        Case "update"
                            intUpdated += 1
                        Case "delete"
                            intDeleted += 1
                    End Select

                End While

            Finally
                drThis.Close()
            End Try
        End Using

        Return New Changes(intInserted, intUpdated, intDeleted)

    End Function

    ''' <summary>
    ''' Mirrors UploadMergeRecordsToTemp with an awaited bulk write, so the same column and name
    ''' rules apply.
    ''' </summary>
    Private Shared Async Function UploadMergeRecordsToTempAsync(ByVal atRecords() As DbSmsProductCategory, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task

        Using dtBulkMerge As DataTable = CreateBulkMergeTable()

            For Each oRecord As DbSmsProductCategory In atRecords
                Dim oRow As DataRow = dtBulkMerge.NewRow()

                oRecord.SetRowMerge(oRow)

                dtBulkMerge.Rows.Add(oRow)
            Next

            Using oBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                oBulkCopy.DestinationTableName = "#Source"
                For Each oColumn As DataColumn In dtBulkMerge.Columns
                    oBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(oColumn.ColumnName, oColumn.ColumnName))
                Next
                Await oBulkCopy.WriteToServerAsync(dtBulkMerge)
            End Using 'oBulkCopy

        End Using 'dtBulkMerge

    End Function

    ''' <summary>
    ''' Same #Source layout as CreateMergeSourceTempTable. Both must stay in step with
    ''' CreateBulkMergeTable and the MERGE text.
    ''' </summary>
    Protected Shared Async Function CreateMergeSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task

        Dim strCommand As String =
            "CREATE TABLE [#Source] (" +
                "[ProductCategoryID] UNIQUEIDENTIFIER, " +
                "[ProductCategoryDescription] NVARCHAR(MAX), " +
                "[ProductID] DECIMAL(29,9), " +
                "[ProductCategoryActive] BIT, " +
                "[__RecordIndex__] BIGINT IDENTITY(0, 1), " +
                "[__MODIFIED__] BIT NOT NULL)"

        Using cmdThis As SqlCommand = New SqlCommand(strCommand, scConnection, stTransaction)
            cmdThis.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
            Await cmdThis.ExecuteNonQueryAsync()
        End Using

    End Function

    ''' <summary>
    ''' Key-only temp table, the same as CreateDeleteSourceTempTable.
    ''' </summary>
    Protected Shared Async Function CreateDeleteSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task

        Dim strCommand As String =
            "CREATE TABLE [#Source] (" +
                "[ProductCategoryID] UNIQUEIDENTIFIER)"

        Using cmdThis As SqlCommand = New SqlCommand(strCommand, scConnection, stTransaction)
            cmdThis.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
            Await cmdThis.ExecuteNonQueryAsync()
        End Using

    End Function

    ''' <summary>
    ''' Asynchronous form of the #Source drop. It cannot be awaited from a Finally block, which is
    ''' why the bulk methods use the synchronous one.
    ''' </summary>
    Protected Shared Async Function DropSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task

        Dim strCommand As String =
            "DROP TABLE [#Source]"

        Using cmdThis As SqlCommand = New SqlCommand(strCommand, scConnection, stTransaction)
            cmdThis.CommandTimeout = DbSmsProductCategory.SQLTIMEOUT
            Await cmdThis.ExecuteNonQueryAsync()
        End Using

    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when no rows come back.
    ''' </summary>
    Protected Shared Async Function LoadFromScalarAsync(ByVal scCommand As SqlCommand) As Task(Of Object)

        Return Await scCommand.ExecuteScalarAsync()

    End Function

    ''' <summary>
    ''' Reads at most one row through the positional constructor and returns Nothing when there is
    ''' none.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandAsync(ByVal scCommand As SqlCommand) As Task(Of DbSmsProductCategory)

        Dim oResult As DbSmsProductCategory = Nothing
        Using drThis As SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                If Await drThis.ReadAsync() Then
                    oResult = New DbSmsProductCategory(drThis)
                End If
            Finally
                drThis.Close()
            End Try
        End Using

        Return oResult

    End Function

    ''' <summary>
    ''' Builds one object per row through the positional constructor, so columns must follow
    ''' CreateSelect order.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandListAsync(ByVal scCommand As SqlCommand) As Task(Of List(Of DbSmsProductCategory))

        Dim lstResult As New List(Of DbSmsProductCategory)
        Using drThis As SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                While Await drThis.ReadAsync()
                    lstResult.Add(New DbSmsProductCategory(drThis))
                End While
            Finally
                drThis.Close()
            End Try
        End Using

        Return lstResult

    End Function

#End Region 'Async Methods

End Class

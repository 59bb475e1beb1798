' Builds the SQL Server commands and DataTables used to read and write the [Product] table, and
' turns query results into DbSmsProduct instances. Select and count commands are assembled from
' caller-supplied WHERE fragments, sort expressions and parameters, then run through
' LoadFromCommand, LoadFromCommandList or LoadFromScalar. Insert, update and delete commands are
' created with typed parameters that have no values, so the caller fills every value before
' executing and can reuse one command for many rows by overwriting them. The merge table mirrors
' the Product column list plus one extra flag column, and the delete table holds only the key.
' Every command runs on the caller's connection and transaction with the SQLTIMEOUT timeout.
Partial Friend Class DbSmsProduct
	Implements ComponentModel.INotifyPropertyChanged

#Region "Table Values Type"
	''' <summary>
	''' Returns an empty DataTable whose columns follow the same names and order as the SELECT list
	''' in CreateSelect, ProductID included. The CLR types match the SqlDbType of the matching
	''' insert and update parameters: Decimal for SmallMoney and Decimal, Long for BigInt, Short for
	''' SmallInt, Guid for UniqueIdentifier and Date for DateTime. A new Product column therefore
	''' has to be added here as well as in CreateSelect, CreateInsert and CreateUpdate to keep the
	''' four lists aligned.
	''' </summary>
	Private Shared Function CreateBulkMergeTable() As DataTable
		' The table name matches the database table, so rows built from it line up with [Product]
		' by table name and by column name.
		Dim dtResult As New DataTable("Product")
		dtResult.Columns.Add("ProductID", GetType(Integer))
		dtResult.Columns.Add("ProductPLUCode", GetType(String))
		dtResult.Columns.Add("ProductTypeID", GetType(Integer))
		dtResult.Columns.Add("ProductDescription", GetType(String))
		dtResult.Columns.Add("ProductPackagingID", GetType(Integer))
		dtResult.Columns.Add("ProductPrice", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl1", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl2", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl3", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl4", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl5", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl6", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl7", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl8", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl9", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl10", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl11", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl12", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl13", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl14", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl15", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl16", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl17", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl18", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl19", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl20", GetType(Decimal))
		dtResult.Columns.Add("ProductInactive", GetType(Boolean))
		dtResult.Columns.Add("ProductWeightBased", GetType(Boolean))
		' Long matches the BigInt type of @ProductEANBarcode; an Integer column would overflow on
		' 13-digit codes such as 9300000000000.
		dtResult.Columns.Add("ProductEANBarcode", GetType(Long))
		dtResult.Columns.Add("CyhperType", GetType(String))
		dtResult.Columns.Add("CompanyTypeID", GetType(Short))
		dtResult.Columns.Add("ProductAccountingCode", GetType(String))
		dtResult.Columns.Add("ProductTax", GetType(Boolean))
		dtResult.Columns.Add("ProductLocationID", GetType(Integer))
		dtResult.Columns.Add("ProductWeight", GetType(Decimal))
		dtResult.Columns.Add("ProductTypeOrder", GetType(String))
		dtResult.Columns.Add("SpecieCode", GetType(Short))
		dtResult.Columns.Add("ProductAreaID", GetType(Integer))
		dtResult.Columns.Add("ProductGroupID", GetType(Integer))
		dtResult.Columns.Add("ProductCost", GetType(Decimal))
		dtResult.Columns.Add("ProductOrderWarn", GetType(Boolean))
		dtResult.Columns.Add("ProductCustomText1", GetType(String))
		dtResult.Columns.Add("ProductCustomText2", GetType(String))
		dtResult.Columns.Add("ProductCustomerCode", GetType(String))
		dtResult.Columns.Add("ProductIsSynch", GetType(Boolean))
		dtResult.Columns.Add("PackSizeID", GetType(Integer))
		dtResult.Columns.Add("ProductLastSyncBL", GetType(Date))
		dtResult.Columns.Add("ProductLastSyncBN", GetType(Date))
		dtResult.Columns.Add("ProductLastSyncFS", GetType(Date))
		dtResult.Columns.Add("ProductBrandName", GetType(String))
		dtResult.Columns.Add("UnitOfMeasureID", GetType(Integer))
		dtResult.Columns.Add("ProductCurrentQTY", GetType(Decimal))
		dtResult.Columns.Add("ProductCurrentWeight", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl21", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl22", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl23", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl24", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl25", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl26", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl27", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl28", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl29", GetType(Decimal))
		dtResult.Columns.Add("PriceLvl30", GetType(Decimal))
		dtResult.Columns.Add("ProductCustomText3", GetType(String))
		dtResult.Columns.Add("ProductCustomText4", GetType(String))
		dtResult.Columns.Add("ProductCustomText5", GetType(String))
		dtResult.Columns.Add("ProductReplacementCode1", GetType(String))
		dtResult.Columns.Add("ProductReplacementCode2", GetType(String))
		dtResult.Columns.Add("ProductMinPrice", GetType(Decimal))
		dtResult.Columns.Add("ProductGLCode", GetType(String))
		' Guid matches the UniqueIdentifier type of @ProductCategoryID.
		dtResult.Columns.Add("ProductCategoryID", GetType(Guid))
		dtResult.Columns.Add("ProductFeightCost", GetType(Decimal))
		dtResult.Columns.Add("ProductExcludeOrderSearch", GetType(Boolean))
		dtResult.Columns.Add("ProductAveWeight", GetType(Decimal))
		dtResult.Columns.Add("IsEnableCarton", GetType(Boolean))
		dtResult.Columns.Add("ProductMarkProduction", GetType(Boolean))
		dtResult.Columns.Add("ProductOnCost", GetType(Decimal))
		dtResult.Columns.Add("ProductOnHold", GetType(Boolean))
		dtResult.Columns.Add("ProductMaxPrice", GetType(Decimal))
		' This column is the only one with no counterpart in the SELECT list, so each row carries
		' one Boolean beyond the entity's own fields; its name comes from the shared constant and
		' must not collide with any Product column.
		dtResult.Columns.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
		Return dtResult
	End Function

	Private Shared Function CreateBulkDeleteTable() As DataTable
		Dim dtResult As New DataTable("Product")
		dtResult.Columns.Add("ProductID", GetType(Integer))
		Return dtResult
	End Function
#End Region

#Region "Functions to create command objects"

	Protected Shared Function LoadFromScalar(scCommand As SqlClient.SqlCommand) As Object
		Return scCommand.ExecuteScalar()
	End Function

	''' <summary>
	''' Reads at most one row. If the query returns several, only the first becomes an entity and
	''' the rest are discarded; if it returns none, the result is Nothing and callers must test for
	''' it.
	''' </summary>
	Protected Shared Function LoadFromCommand(scCommand As SqlClient.SqlCommand) As DbSmsProduct
		Dim entResult As DbSmsProduct = Nothing
		' Using disposes the reader even if the DbSmsProduct constructor throws partway through a
		' row; ExecuteReader is called without CommandBehavior.CloseConnection, so the connection
		' stays open for the caller's next command.
		Using drReader As SqlClient.SqlDataReader = scCommand.ExecuteReader()
			Try
				If drReader.Read() Then
					' The constructor reads the row the reader is currently on, which is why it is
					' called only after Read has returned True.
					entResult = New DbSmsProduct(drReader)
				End If
			Finally
				' An open reader blocks any other command on the same connection, so it is closed
				' here on both success and failure paths before control returns.
				drReader.Close()
			End Try
		End Using

		Return entResult
	End Function

	''' <summary>
	''' Builds one DbSmsProduct per row, in the order the reader delivers them, which is the ORDER
	''' BY order when CreateSelect was given sort expressions. With no rows the result is an empty
	''' list, never Nothing.
	''' </summary>
	Protected Shared Function LoadFromCommandList(scCommand As SqlClient.SqlCommand) As List(Of DbSmsProduct)
		Dim lstResult As New List(Of DbSmsProduct)
		Using drReader As SqlClient.SqlDataReader = scCommand.ExecuteReader()
			Try
				Do While drReader.Read()
					lstResult.Add(New DbSmsProduct(drReader))
				Loop
			Finally
				drReader.Close()
			End Try
		End Using
		Return lstResult

	End Function

	Protected Shared Function CreateParam(strName As String, sdtType As SqlDbType, objValue As Object) As SqlClient.SqlParameter
		Return New SqlClient.SqlParameter(strName, sdtType) With {.Value = objValue}
	End Function

	''' <summary>
	''' Counts the rows of [Product] that match the same WHERE composition CreateSelect uses, so a
	''' count and a select given equal fragments agree. AddRange attaches the given SqlParameter
	''' objects themselves, and a parameter can belong to only one command's collection, so the same
	''' array cannot be passed to a second command until the first one's Parameters are cleared.
	''' </summary>
	Protected Shared Function CreateCount(astrWhere As String(), aspParams As SqlClient.SqlParameter(), scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
		Dim strSQL As String = "SELECT COUNT(*)" &
		vbCrLf & "FROM [Product]"

		' Each fragment is wrapped in parentheses and joined with AND. For example
		' {"[ProductInactive] = 0", "[ProductGroupID] = @G OR [ProductGroupID] IS NULL"} yields
		' WHERE ([ProductInactive] = 0) AND ([ProductGroupID] = @G OR [ProductGroupID] IS NULL),
		' so an OR inside one fragment cannot loosen another. A null or empty array adds no WHERE
		' and counts every row.
		If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
			' Fragments are inserted into the SQL text exactly as given; only the aspParams values
			' travel as parameters.
			strSQL += vbCrLf & "WHERE (" & String.Join(")" & vbCrLf & "AND (", astrWhere) & ")"
		End If

		Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
		' CommandTimeout is in seconds; when it elapses, execution throws a SqlException instead
		' of waiting.
		scCommand.CommandTimeout = SQLTIMEOUT
		If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
			scCommand.Parameters.AddRange(aspParams)
		End If
		Return scCommand
	End Function

	Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlClient.SqlParameter(), astrSort As String(), scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
		' The value -1 tells the main overload to omit the TOP clause, so this form returns every
		' matching row.
		Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Composes the SELECT from optional limit, WHERE fragments and sort expressions, then attaches
	''' the caller's parameters; the result is meant for LoadFromCommand or LoadFromCommandList.
	''' </summary>
	Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlClient.SqlParameter(), astrSort As String(), intLimit As Integer, scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
		Dim strSQL As String

		' Any negative limit means unlimited. Zero is not negative, so 0 produces TOP (0) and
		' returns no rows, while 50 produces "SELECT TOP (50) [ProductID], ...". Because intLimit
		' is an Integer, its text is always a plain number.
		If intLimit < 0 Then
			strSQL = "SELECT "
		Else
			strSQL = "SELECT TOP (" & intLimit & ") "
		End If

		' Every column is listed by name instead of *, so each row handed to the
		' DbSmsProduct(SqlDataReader) constructor has this fixed set and order of columns
		' regardless of other columns in the table.
		strSQL += "[ProductID], [ProductPLUCode], [ProductTypeID], [ProductDescription], [ProductPackagingID], [ProductPrice], [PriceLvl1], [PriceLvl2], [PriceLvl3], [PriceLvl4], [PriceLvl5], [PriceLvl6], [PriceLvl7], [PriceLvl8], [PriceLvl9], [PriceLvl10], [PriceLvl11], [PriceLvl12], [PriceLvl13], [PriceLvl14], [PriceLvl15], [PriceLvl16], [PriceLvl17], [PriceLvl18], [PriceLvl19], [PriceLvl20], [ProductInactive], [ProductWeightBased], [ProductEANBarcode], [CyhperType], [CompanyTypeID], [ProductAccountingCode], [ProductTax], [ProductLocationID], [ProductWeight], [ProductTypeOrder], [SpecieCode], [ProductAreaID], [ProductGroupID], [ProductCost], [ProductOrderWarn], [ProductCustomText1], [ProductCustomText2], [ProductCustomerCode], [ProductIsSynch], [PackSizeID], [ProductLastSyncBL], [ProductLastSyncBN], [ProductLastSyncFS], [ProductBrandName], [UnitOfMeasureID], [ProductCurrentQTY], [ProductCurrentWeight], [PriceLvl21], [PriceLvl22], [PriceLvl23], [PriceLvl24], [PriceLvl25], [PriceLvl26], [PriceLvl27], [PriceLvl28], [PriceLvl29], [PriceLvl30], [ProductCustomText3], [ProductCustomText4], [ProductCustomText5], [ProductReplacementCode1], [ProductReplacementCode2], [ProductMinPrice], [ProductGLCode], [ProductCategoryID], [ProductFeightCost], [ProductExcludeOrderSearch], [ProductAveWeight], [IsEnableCarton], [ProductMarkProduction], [ProductOnCost], [ProductOnHold], [ProductMaxPrice]" &
		vbCrLf & "FROM [Product]"

		If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
			' Uses the same parentheses-and-AND joining as CreateCount, so the two commands filter
			' identically for the same fragments.
			strSQL += vbCrLf & "WHERE (" & String.Join(")" & vbCrLf & "AND (", astrWhere) & ")"
		End If
		' Sort expressions are joined with commas in priority order, for example
		' {"[ProductDescription]", "[ProductID] DESC"}. Without any, SQL Server does not define
		' the row order, and with a limit it does not define which rows TOP keeps.
		If astrSort IsNot Nothing AndAlso astrSort.Length > 0 Then
			strSQL += vbCrLf & "ORDER BY " & String.Join(", ", astrSort)
		End If

		' When the connection has an open transaction, SqlClient requires the command to carry
		' that same transaction, so callers pass it here; Nothing works only when no transaction
		' is pending.
		Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
		scCommand.CommandTimeout = SQLTIMEOUT
		If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
			scCommand.Parameters.AddRange(aspParams)
		End If
		Return scCommand
	End Function

	''' <summary>
	''' ProductID is left out of the column list so the database supplies it, and the OUTPUT clause
	''' reads back the value it assigned. The batch returns that key as a one-row, one-column
	''' result, which LoadFromScalar can read.
	''' </summary>
	Private Shared Function CreateInsert(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
		' The key is captured into the table variable @Output and selected afterwards rather than
		' being output straight to the client, a form SQL Server also accepts on tables that have
		' triggers.
		Dim strSQL As String = "DECLARE @Output TABLE([ProductID] INT);" &
		vbCrLf & "INSERT INTO [Product] ([ProductPLUCode], [ProductTypeID], [ProductDescription], [ProductPackagingID], [ProductPrice], [PriceLvl1], [PriceLvl2], [PriceLvl3], [PriceLvl4], [PriceLvl5], [PriceLvl6], [PriceLvl7], [PriceLvl8], [PriceLvl9], [PriceLvl10], [PriceLvl11], [PriceLvl12], [PriceLvl13], [PriceLvl14], [PriceLvl15], [PriceLvl16], [PriceLvl17], [PriceLvl18], [PriceLvl19], [PriceLvl20], [ProductInactive], [ProductWeightBased], [ProductEANBarcode], [CyhperType], [CompanyTypeID], [ProductAccountingCode], [ProductTax], [ProductLocationID], [ProductWeight], [ProductTypeOrder], [SpecieCode], [ProductAreaID], [ProductGroupID], [ProductCost], [ProductOrderWarn], [ProductCustomText1], [ProductCustomText2], [ProductCustomerCode], [ProductIsSynch], [PackSizeID], [ProductLastSyncBL], [ProductLastSyncBN], [ProductLastSyncFS], [ProductBrandName], [UnitOfMeasureID], [ProductCurrentQTY], [ProductCurrentWeight], [PriceLvl21], [PriceLvl22], [PriceLvl23], [PriceLvl24], [PriceLvl25], [PriceLvl26], [PriceLvl27], [PriceLvl28], [PriceLvl29], [PriceLvl30], [ProductCustomText3], [ProductCustomText4], [ProductCustomText5], [ProductReplacementCode1], [ProductReplacementCode2], [ProductMinPrice], [ProductGLCode], [ProductCategoryID], [ProductFeightCost], [ProductExcludeOrderSearch], [ProductAveWeight], [IsEnableCarton], [ProductMarkProduction], [ProductOnCost], [ProductOnHold], [ProductMaxPrice])" &
		vbCrLf & "OUTPUT INSERTED.[ProductID] INTO @Output" &
		vbCrLf & "VALUES (@ProductPLUCode, @ProductTypeID, @ProductDescription, @ProductPackagingID, @ProductPrice, @PriceLvl1, @PriceLvl2, @PriceLvl3, @PriceLvl4, @PriceLvl5, @PriceLvl6, @PriceLvl7, @PriceLvl8, @PriceLvl9, @PriceLvl10, @PriceLvl11, @PriceLvl12, @PriceLvl13, @PriceLvl14, @PriceLvl15, @PriceLvl16, @PriceLvl17, @PriceLvl18, @PriceLvl19, @PriceLvl20, @ProductInactive, @ProductWeightBased, @ProductEANBarcode, @CyhperType, @CompanyTypeID, @ProductAccountingCode, @ProductTax, @ProductLocationID, @ProductWeight, @ProductTypeOrder, @SpecieCode, @ProductAreaID, @ProductGroupID, @ProductCost, @ProductOrderWarn, @ProductCustomText1, @ProductCustomText2, @ProductCustomerCode, @ProductIsSynch, @PackSizeID, @ProductLastSyncBL, @ProductLastSyncBN, @ProductLastSyncFS, @ProductBrandName, @UnitOfMeasureID, @ProductCurrentQTY, @ProductCurrentWeight, @PriceLvl21, @PriceLvl22, @PriceLvl23, @PriceLvl24, @PriceLvl25, @PriceLvl26, @PriceLvl27, @PriceLvl28, @PriceLvl29, @PriceLvl30, @ProductCustomText3, @ProductCustomText4, @ProductCustomText5, @ProductReplacementCode1, @ProductReplacementCode2, @ProductMinPrice, @ProductGLCode, @ProductCategoryID, @ProductFeightCost, @ProductExcludeOrderSearch, @ProductAveWeight, @IsEnableCarton, @ProductMarkProduction, @ProductOnCost, @ProductOnHold, @ProductMaxPrice);" &
		vbCrLf & "SELECT * FROM @Output"

		' The parameters are declared with types but no values. The caller assigns every value
		' before executing, and can reuse this command for many rows by overwriting the values
		' each time.
		Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
		scCommand.CommandTimeout = SQLTIMEOUT
		' VarChar parameters carry no size, so SqlClient derives each size from the assigned
		' string.
		scCommand.Parameters.Add("@ProductPLUCode", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductTypeID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductDescription", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductPackagingID", SqlDbType.Int)
		' SmallMoney holds values from -214,748.3648 to 214,748.3647 with four decimal places, so
		' a Decimal outside that range fails when the command executes; the same limit applies to
		' every SmallMoney parameter below.
		scCommand.Parameters.Add("@ProductPrice", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl1", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl2", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl3", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl4", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl5", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl6", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl7", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl8", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl9", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl10", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl11", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl12", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl13", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl14", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl15", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl16", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl17", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl18", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl19", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl20", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductInactive", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductWeightBased", SqlDbType.Bit)
		' BigInt matches the Long column type in CreateBulkMergeTable and holds full 13-digit
		' barcode numbers.
		scCommand.Parameters.Add("@ProductEANBarcode", SqlDbType.BigInt)
		scCommand.Parameters.Add("@CyhperType", SqlDbType.VarChar)
		scCommand.Parameters.Add("@CompanyTypeID", SqlDbType.SmallInt)
		scCommand.Parameters.Add("@ProductAccountingCode", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductTax", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductLocationID", SqlDbType.Int)
		' Weight, quantity and similar measures also use SmallMoney, so they share the
		' four-decimal precision and the roughly 214 thousand ceiling.
		scCommand.Parameters.Add("@ProductWeight", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductTypeOrder", SqlDbType.VarChar)
		scCommand.Parameters.Add("@SpecieCode", SqlDbType.SmallInt)
		scCommand.Parameters.Add("@ProductAreaID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductGroupID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductCost", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductOrderWarn", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductCustomText1", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductCustomText2", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductCustomerCode", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductIsSynch", SqlDbType.Bit)
		scCommand.Parameters.Add("@PackSizeID", SqlDbType.Int)
		' SQL Server's datetime type starts at 1 January 1753, so DateTime.MinValue cannot be
		' sent; DBNull.Value is the way to store no date.
		scCommand.Parameters.Add("@ProductLastSyncBL", SqlDbType.DateTime)
		scCommand.Parameters.Add("@ProductLastSyncBN", SqlDbType.DateTime)
		scCommand.Parameters.Add("@ProductLastSyncFS", SqlDbType.DateTime)
		scCommand.Parameters.Add("@ProductBrandName", SqlDbType.VarChar)
		scCommand.Parameters.Add("@UnitOfMeasureID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductCurrentQTY", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductCurrentWeight", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl21", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl22", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl23", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl24", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl25", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl26", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl27", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl28", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl29", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl30", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductCustomText3", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductCustomText4", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductCustomText5", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductReplacementCode1", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductReplacementCode2", SqlDbType.VarChar)
		' With no Precision or Scale set on this Decimal parameter, SqlClient derives them from
		' the value assigned; the same holds for @ProductFeightCost.
		scCommand.Parameters.Add("@ProductMinPrice", SqlDbType.Decimal)
		' ProductGLCode is the one Unicode text parameter; every other text parameter is VarChar.
		scCommand.Parameters.Add("@ProductGLCode", SqlDbType.NVarChar)
		' UniqueIdentifier takes a Guid value, matching the Guid column in CreateBulkMergeTable.
		scCommand.Parameters.Add("@ProductCategoryID", SqlDbType.UniqueIdentifier)
		scCommand.Parameters.Add("@ProductFeightCost", SqlDbType.Decimal)
		scCommand.Parameters.Add("@ProductExcludeOrderSearch", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductAveWeight", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@IsEnableCarton", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductMarkProduction", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductOnCost", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductOnHold", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductMaxPrice", SqlDbType.SmallMoney)
		Return scCommand
	End Function

	Private Shared Function CreateUpdate(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
		Dim strSQL As String = "UPDATE [Product]" &
		vbCrLf & "SET [ProductPLUCode] = @ProductPLUCode, [ProductTypeID] = @ProductTypeID, [ProductDescription] = @ProductDescription, [ProductPackagingID] = @ProductPackagingID, [ProductPrice] = @ProductPrice, [PriceLvl1] = @PriceLvl1, [PriceLvl2] = @PriceLvl2, [PriceLvl3] = @PriceLvl3, [PriceLvl4] = @PriceLvl4, [PriceLvl5] = @PriceLvl5, [PriceLvl6] = @PriceLvl6, [PriceLvl7] = @PriceLvl7, [PriceLvl8] = @PriceLvl8, [PriceLvl9] = @PriceLvl9, [PriceLvl10] = @PriceLvl10, [PriceLvl11] = @PriceLvl11, [PriceLvl12] = @PriceLvl12, [PriceLvl13] = @PriceLvl13, [PriceLvl14] = @PriceLvl14, [PriceLvl15] = @PriceLvl15, [PriceLvl16] = @PriceLvl16, [PriceLvl17] = @PriceLvl17, [PriceLvl18] = @PriceLvl18, [PriceLvl19] = @PriceLvl19, [PriceLvl20] = @PriceLvl20, [ProductInactive] = @ProductInactive, [ProductWeightBased] = @ProductWeightBased, [ProductEANBarcode] = @ProductEANBarcode, [CyhperType] = @CyhperType, [CompanyTypeID] = @CompanyTypeID, [ProductAccountingCode] = @ProductAccountingCode, [ProductTax] = @ProductTax, [ProductLocationID] = @ProductLocationID, [ProductWeight] = @ProductWeight, [ProductTypeOrder] = @ProductTypeOrder, [SpecieCode] = @SpecieCode, [ProductAreaID] = @ProductAreaID, [ProductGroupID] = @ProductGroupID, [ProductCost] = @ProductCost, [ProductOrderWarn] = @ProductOrderWarn, [ProductCustomText1] = @ProductCustomText1, [ProductCustomText2] = @ProductCustomText2, [ProductCustomerCode] = @ProductCustomerCode, [ProductIsSynch] = @ProductIsSynch, [PackSizeID] = @PackSizeID, [ProductLastSyncBL] = @ProductLastSyncBL, [ProductLastSyncBN] = @ProductLastSyncBN, [ProductLastSyncFS] = @ProductLastSyncFS, [ProductBrandName] = @ProductBrandName, [UnitOfMeasureID] = @UnitOfMeasureID, [ProductCurrentQTY] = @ProductCurrentQTY, [ProductCurrentWeight] = @ProductCurrentWeight, [PriceLvl21] = @PriceLvl21, [PriceLvl22] = @PriceLvl22, [PriceLvl23] = @PriceLvl23, [PriceLvl24] = @PriceLvl24, [PriceLvl25] = @PriceLvl25, [PriceLvl26] = @PriceLvl26, [PriceLvl27] = @PriceLvl27, [PriceLvl28] = @PriceLvl28, [PriceLvl29] = @PriceLvl29, [PriceLvl30] = @PriceLvl30, [ProductCustomText3] = @ProductCustomText3, [ProductCustomText4] = @ProductCustomText4, [ProductCustomText5] = @ProductCustomText5, [ProductReplacementCode1] = @ProductReplacementCode1, [ProductReplacementCode2] = @ProductReplacementCode2, [ProductMinPrice] = @ProductMinPrice, [ProductGLCode] = @ProductGLCode, [ProductCategoryID] = @ProductCategoryID, [ProductFeightCost] = @ProductFeightCost, [ProductExcludeOrderSearch] = @ProductExcludeOrderSearch, [ProductAveWeight] = @ProductAveWeight, [IsEnableCarton] = @IsEnableCarton, [ProductMarkProduction] = @ProductMarkProduction, [ProductOnCost] = @ProductOnCost, [ProductOnHold] = @ProductOnHold, [ProductMaxPrice] = @ProductMaxPrice" &
		vbCrLf & "WHERE ([ProductID] = @ProductID)"

		Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
		scCommand.CommandTimeout = SQLTIMEOUT
		' The key parameter is added first, but SqlClient binds parameters by name, so the
		' collection order does not have to follow the SQL text.
		scCommand.Parameters.Add("@ProductID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductPLUCode", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductTypeID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductDescription", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductPackagingID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductPrice", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl1", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl2", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl3", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl4", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl5", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl6", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl7", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl8", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl9", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl10", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl11", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl12", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl13", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl14", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl15", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl16", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl17", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl18", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl19", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl20", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductInactive", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductWeightBased", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductEANBarcode", SqlDbType.BigInt)
		' CyhperType is sent as VarChar here and in CreateInsert, matching the String column in
		' CreateBulkMergeTable.
		scCommand.Parameters.Add("@CyhperType", SqlDbType.VarChar)
		scCommand.Parameters.Add("@CompanyTypeID", SqlDbType.SmallInt)
		scCommand.Parameters.Add("@ProductAccountingCode", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductTax", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductLocationID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductWeight", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductTypeOrder", SqlDbType.VarChar)
		scCommand.Parameters.Add("@SpecieCode", SqlDbType.SmallInt)
		scCommand.Parameters.Add("@ProductAreaID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductGroupID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductCost", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductOrderWarn", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductCustomText1", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductCustomText2", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductCustomerCode", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductIsSynch", SqlDbType.Bit)
		scCommand.Parameters.Add("@PackSizeID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductLastSyncBL", SqlDbType.DateTime)
		scCommand.Parameters.Add("@ProductLastSyncBN", SqlDbType.DateTime)
		scCommand.Parameters.Add("@ProductLastSyncFS", SqlDbType.DateTime)
		scCommand.Parameters.Add("@ProductBrandName", SqlDbType.VarChar)
		scCommand.Parameters.Add("@UnitOfMeasureID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductCurrentQTY", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductCurrentWeight", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl21", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl22", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl23", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl24", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl25", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl26", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl27", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl28", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl29", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@PriceLvl30", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductCustomText3", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductCustomText4", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductCustomText5", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductReplacementCode1", SqlDbType.VarChar)
		scCommand.Parameters.Add("@ProductReplacementCode2", SqlDbType.VarChar)
		' This parameter is Decimal while most price parameters are SmallMoney, so it is not bound
		' by the SmallMoney range; the same holds for @ProductFeightCost.
		scCommand.Parameters.Add("@ProductMinPrice", SqlDbType.Decimal)
		scCommand.Parameters.Add("@ProductGLCode", SqlDbType.NVarChar)
		scCommand.Parameters.Add("@ProductCategoryID", SqlDbType.UniqueIdentifier)
		scCommand.Parameters.Add("@ProductFeightCost", SqlDbType.Decimal)
		scCommand.Parameters.Add("@ProductExcludeOrderSearch", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductAveWeight", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@IsEnableCarton", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductMarkProduction", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductOnCost", SqlDbType.SmallMoney)
		scCommand.Parameters.Add("@ProductOnHold", SqlDbType.Bit)
		scCommand.Parameters.Add("@ProductMaxPrice", SqlDbType.SmallMoney)
		Return scCommand
	End Function

	Private Shared Function CreateDelete(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
		Dim strSQL As String = "DELETE FROM [Product]" &
		vbCrLf & "WHERE [ProductID] = @ProductID"

		Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
		scCommand.CommandTimeout = SQLTIMEOUT
		' The key parameter starts without a value and must be set before each execution; changing
		' only its value lets one command delete several products in turn.
		scCommand.Parameters.Add("@ProductID", SqlDbType.Int)
		Return scCommand
	End Function

#End Region
End Class

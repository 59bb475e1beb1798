' Saves many DbSmsProduct records at once by staging them in a session temp table named #Source
' and running one set-based statement against it. Merge and delete follow the same order: create
' #Source, bulk-copy rows into it, execute the command, then drop #Source in a Finally so that a
' failure leaves no staging table behind. Every step must share one connection and transaction,
' because a # temp table is visible only to the session that created it. Merge results come back
' as rows that carry an array index, so generated keys can be written back to the matching
' records.
Imports System.Data.SqlClient
Imports System.ComponentModel

Partial Class DbSmsProduct
	Implements INotifyPropertyChanged

#Region "Bulk"
	''' <summary>
	''' Returns the insert, update and delete counts from the merge. Records lose their new and
	''' dirty flags only after the merge and the drop succeed, so an exception leaves the flags
	''' untouched and the same records can be saved again.
	''' </summary>
	Private Shared Async Function BulkMergeAsync( _
			ByVal atRecords() As DbSmsProduct, _
			ByVal blnInsert As Boolean, _
			ByVal blnUpdate As Boolean, _
			ByVal blnDelete As Boolean, _
			ByVal scConnection As SqlClient.SqlConnection, _
			ByVal stTransaction As SqlClient.SqlTransaction) As Task(Of Changes)

		' Created outside the Try, so if creation fails there is no table for the Finally to drop.
		Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)
		Dim nc As Changes
		Try
			Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)
			Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
				nc = Await ProcessMergeAsync(atRecords, scMerge, scConnection, stTransaction)
			End Using
		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try

		For Each dbItem In atRecords
			dbItem.m_blnIsNew = False
			dbItem.m_blnIsDirty = False
		Next

		Return nc

	End Function

	''' <summary>
	''' Returns the row count reported by the delete statement, which can differ from the number of
	''' records passed in.
	''' </summary>
	Private Shared Async Function BulkDeleteAsync(ByVal atRecords() As DbSmsProduct, ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As Task(Of Integer)

		Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)
		Try
			Dim nr As Integer
			Dim drRow As DataRow

			Using dt As DataTable = CreateBulkDeleteTable()
				For Each dbItem In atRecords
					drRow = dt.NewRow()
					dbItem.SetRowDelete(drRow)
					dt.Rows.Add(drRow)
				Next

				Using sbc As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
					sbc.DestinationTableName = "#Source"

					' Columns are mapped by name, so the DataTable's column order does not have to
					' match the order of the #Source columns.
					For Each dc As DataColumn In dt.Columns
						sbc.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dc.ColumnName, dc.ColumnName))
					Next

					sbc.WriteToServer(dt)
				End Using
			End Using

			Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
				nr = Await scDelete.ExecuteNonQueryAsync()
			End Using

			Return nr
		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try

	End Function

	Private Shared Async Function ProcessMergeAsync( _
				ByVal atRecords() As DbSmsProduct, _
				ByVal scMerge As SqlClient.SqlCommand, _
				ByVal scConnection As SqlClient.SqlConnection, _
				ByVal stTransaction As SqlClient.SqlTransaction) As Task(Of Changes)

		Dim nr, nu, nd As Integer

		Using srResults As SqlDataReader = Await scMerge.ExecuteReaderAsync()
			With srResults
				Try
					' Each result row holds the key in column 0, the action name in column 1 and,
					' when it is not null, the zero-based position in atRecords in column 2. For
					' example, an index of 2 sets ProductID on the third record.
					While Await srResults.ReadAsync()
						If Not srResults.IsDBNull(2) Then
							atRecords(CInt(srResults(2))).ProductID = CInt(srResults(0))
						End If

						' The action text is compared in lower case, and any other value is not
						' counted.
						Select Case CStr(srResults(1)).ToLower
							Case "insert" : nr += 1
							Case "update" : nu += 1
							Case "delete" : nd += 1
						End Select
					End While
				Finally
					.Close()
				End Try
			End With
		End Using

		Return New Changes(nr, nu, nd)

	End Function

	Private Shared Async Function UploadMergeRecordsToTempAsync( _
			ByVal atRecords() As DbSmsProduct, _
			ByVal scConnection As SqlClient.SqlConnection, _
			ByVal stTransaction As SqlClient.SqlTransaction) As Task

		Dim dt As DataTable = CreateBulkMergeTable()
		Dim drRow As DataRow

		Try
			For Each dbItem In atRecords
				drRow = dt.NewRow()
				dbItem.SetRowMerge(drRow)
				dt.Rows.Add(drRow)
			Next

			' Default options leave KeepIdentity off, so the server numbers __RecordIndex__ 0, 1,
			' 2 in the order rows arrive. That order is the array order built by the loop above,
			' which is what lets ProcessMergeAsync map results back to records.
			Using sbc As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
				sbc.DestinationTableName = "#Source"

				For Each dc As DataColumn In dt.Columns
					sbc.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dc.ColumnName, dc.ColumnName))
				Next

				Await sbc.WriteToServerAsync(dt)
			End Using
		Finally
			' The table is disposed even when the copy fails.
			dt?.Dispose()
		End Try

	End Function

	Protected Shared Async Function CreateMergeSourceTempTableAsync(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As Task

		' __RecordIndex__ is an identity starting at 0 with step 1, and the server fills it.
		' __MODIFIED__ is NOT NULL, so the upload fails for any row that leaves it null.
		Dim sqlText As String = "CREATE TABLE [#Source] ([ProductID] INT, [ProductPLUCode] VARCHAR(MAX), [ProductTypeID] INT, [ProductDescription] VARCHAR(MAX), [ProductPackagingID] INT, [ProductPrice] SMALLMONEY, [PriceLvl1] SMALLMONEY, [PriceLvl2] SMALLMONEY, [PriceLvl3] SMALLMONEY, [PriceLvl4] SMALLMONEY, [PriceLvl5] SMALLMONEY, [PriceLvl6] SMALLMONEY, [PriceLvl7] SMALLMONEY, [PriceLvl8] SMALLMONEY, [PriceLvl9] SMALLMONEY, [PriceLvl10] SMALLMONEY, [PriceLvl11] SMALLMONEY, [PriceLvl12] SMALLMONEY, [PriceLvl13] SMALLMONEY, [PriceLvl14] SMALLMONEY, [PriceLvl15] SMALLMONEY, [PriceLvl16] SMALLMONEY, [PriceLvl17] SMALLMONEY, [PriceLvl18] SMALLMONEY, [PriceLvl19] SMALLMONEY, [PriceLvl20] SMALLMONEY, [ProductInactive] BIT, [ProductWeightBased] BIT, [ProductEANBarcode] BIGINT, [CyhperType] VARCHAR(MAX), [CompanyTypeID] SMALLINT, [ProductAccountingCode] VARCHAR(MAX), [ProductTax] BIT, [ProductLocationID] INT, [ProductWeight] SMALLMONEY, [ProductTypeOrder] VARCHAR(MAX), [SpecieCode] SMALLINT, [ProductAreaID] INT, [ProductGroupID] INT, [ProductCost] SMALLMONEY, [ProductOrderWarn] BIT, [ProductCustomText1] VARCHAR(MAX), [ProductCustomText2] VARCHAR(MAX), [ProductCustomerCode] VARCHAR(MAX), [ProductIsSynch] BIT, [PackSizeID] INT, [ProductLastSyncBL] DATETIME, [ProductLastSyncBN] DATETIME, [ProductLastSyncFS] DATETIME, [ProductBrandName] VARCHAR(MAX), [UnitOfMeasureID] INT, [ProductCurrentQTY] SMALLMONEY, [ProductCurrentWeight] SMALLMONEY, [PriceLvl21] SMALLMONEY, [PriceLvl22] SMALLMONEY, [PriceLvl23] SMALLMONEY, [PriceLvl24] SMALLMONEY, [PriceLvl25] SMALLMONEY, [PriceLvl26] SMALLMONEY, [PriceLvl27] SMALLMONEY, [PriceLvl28] SMALLMONEY, [PriceLvl29] SMALLMONEY, [PriceLvl30] SMALLMONEY, [ProductCustomText3] VARCHAR(MAX), [ProductCustomText4] VARCHAR(MAX), [ProductCustomText5] VARCHAR(MAX), [ProductReplacementCode1] VARCHAR(MAX), [ProductReplacementCode2] VARCHAR(MAX), [ProductMinPrice] DECIMAL(29,9), [ProductGLCode] NVARCHAR(MAX), [ProductCategoryID] UNIQUEIDENTIFIER, [ProductFeightCost] DECIMAL(29,9), [ProductExcludeOrderSearch] BIT, [ProductAveWeight] SMALLMONEY, [IsEnableCarton] BIT, [ProductMarkProduction] BIT, [ProductOnCost] SMALLMONEY, [ProductOnHold] BIT, [ProductMaxPrice] SMALLMONEY, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

		Using scCreate As New SqlCommand(sqlText, scConnection, stTransaction)
			scCreate.CommandTimeout = SQLTIMEOUT
			Await scCreate.ExecuteNonQueryAsync()
		End Using

	End Function

#End Region
End Class

' Stages order-detail rows in a session temporary table named #Source so that set-based SQL can
' run against them. One of the two create methods builds #Source, either with the full merge
' columns or with just the two keys. For the merge case, UploadMergeRecordsToTempAsync then
' bulk-copies the records into it, and DropSourceTempTableAsync removes it afterwards. Every step
' must use the same connection and transaction, because a # table is visible only to the session
' that created it. The remaining helpers run a command and turn its reader output into a single
' record, a list or a scalar.
Imports System.Data.SqlClient
Imports System.ServiceModel

Partial Friend Class DbSmsOrderDetail
	Implements ComponentModel.INotifyPropertyChanged

	''' <summary>
	''' Builds one DataTable row per record through SetRowMerge, then bulk-inserts the whole table
	''' into #Source inside stTransaction. CreateMergeSourceTempTableAsync must already have run on
	''' the same connection. An empty array produces an empty write.
	''' </summary>
	Private Shared Async Function UploadMergeRecordsToTempAsync(atRecords As DbSmsOrderDetail(), scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		Using dtSource As DataTable = CreateBulkMergeTable()
			Dim drSource As DataRow
			For Each diRecord In atRecords
				drSource = dtSource.NewRow
				diRecord.SetRowMerge(drSource)
				dtSource.Rows.Add(drSource)
			Next diRecord
			Using scBulk As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
				scBulk.DestinationTableName = "#Source"
				Dim dcColumn As DataColumn
				' Each column maps to a #Source column of the same name, so every column of the
				' merge DataTable must exist in #Source under that exact name, or the write fails.
				For Each dcColumn In dtSource.Columns
					scBulk.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
				Next dcColumn
				Await scBulk.WriteToServerAsync(dtSource)
			End Using
		End Using
	End Function

	Protected Shared Async Function CreateMergeSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		' __RecordIndex__ numbers rows 0, 1, 2 in insert order, so the third uploaded record gets
		' 2. __MODIFIED__ is NOT NULL, so every inserted row must supply it.
		Const sCommand As String = "CREATE TABLE [#Source] ([OrderID] INT, [ProductID] INT, [OrderItemType] VARCHAR(MAX), [ItemUnitPrice] SMALLMONEY, [ItemQuantity] DECIMAL(29,9), [OrderItemWeight] DECIMAL(29,9), [OrderItemQuantity] DECIMAL(29,9), [ProductPick] BIT, [PriceChangeReason] VARCHAR(MAX), [OrderItemWeightBased] BIT, [InPickingList] BIT, [OrderItemNote] NVARCHAR(MAX), [OrderDetailsID] INT, [OrderItemPickInfo] VARCHAR(MAX), [OrderItemCost] DECIMAL(29,9), [OrderItemStatusCode] VARCHAR(MAX), [OrderItemReady] BIT, [OrderItemIsProduced] BIT, [OrdersDetailMinBBD] DATETIME, [OrdersDetailMaxBBD] DATETIME, [OrdersDetailBatchNo] NVARCHAR(MAX), [OrdersDetailLock] BIT, [OrdersDetailLockDate] DATETIME, [OrdersDetailLockMachine] NVARCHAR(MAX), [OrdersDetailLevelUpdated] BIT, [OrdersDetailCartonCount] INT, [OrdersDetailCartonPicked] INT, [OrdersDetailOnlineLineID] BIGINT, [OrdersDetailLotNo] NVARCHAR(MAX), [OrdersDetailQtyPicked] DECIMAL(29,9), [OrdersDetailWgtPicked] DECIMAL(29,9), [OrdersDetailNotePicked] NVARCHAR(MAX), [OrderDetailMarkProduction] BIT, [OrderDetailPackageSize] DECIMAL(29,9), [ItemQuantityOriginal] DECIMAL(29,9), [OrdersDetailEANCode] VARCHAR(MAX), [OrdersDetailUnitPerLayer] INT, [OrdersDetailLayerPerPallet] INT, [OrdersDetailItemRefNo] VARCHAR(MAX), [OrdersDetailItemVendorRefNo] VARCHAR(MAX), [OrdersDetailUOM] VARCHAR(MAX), [OrdersDetailConsumerUnit] VARCHAR(MAX), [OrderItemPieces] INT, [OrdersDetailLockBy] VARCHAR(MAX), [OrdersDetailProductTax] BIT, [ExternalOrderLineID] VARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
		Using scCommand As New SqlCommand(sCommand, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync()
		End Using
	End Function

	Protected Shared Async Function CreateDeleteSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		' Holds only the OrderID/ProductID pairs that identify the rows to delete.
		Const sCommand As String = "CREATE TABLE [#Source] ([OrderID] INT, [ProductID] INT)"
		Using scCommand As New SqlCommand(sCommand, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync()
		End Using
	End Function

	''' <summary>
	''' Both create methods use the name #Source, so a second create on the same session fails until
	''' this drop runs. Dropping when the table is absent raises a SqlException.
	''' </summary>
	Protected Shared Async Function DropSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		Const sCommand As String = "DROP TABLE [#Source]"
		Using scCommand As New SqlCommand(sCommand, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync()
		End Using
	End Function

	Protected Shared Async Function LoadFromScalarAsync(scCommand As SqlCommand) As Task(Of Object)
		Return Await scCommand.ExecuteScalarAsync
	End Function

	Protected Shared Async Function LoadFromCommandAsync(scCommand As SqlCommand) As Task(Of DbSmsOrderDetail)
		Dim dbRecord As DbSmsOrderDetail = Nothing
		' Only the first row is read; the result is Nothing when the command returns no rows.
		Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync
			Try
				If Await drReader.ReadAsync Then
					dbRecord = New DbSmsOrderDetail(drReader)
				End If
			Finally
				drReader.Close()
			End Try
		End Using
		Return dbRecord
	End Function

	Protected Shared Async Function LoadFromCommandListAsync(scCommand As SqlCommand) As Task(Of List(Of DbSmsOrderDetail))
		Dim atRecords As New List(Of DbSmsOrderDetail)
		Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync
			Try
				' Returns an empty list, never Nothing, when there are no rows.
				Do While Await drReader.ReadAsync
					atRecords.Add(New DbSmsOrderDetail(drReader))
				Loop
			Finally
				drReader.Close()
			End Try
		End Using
		Return atRecords
	End Function

End Class

' Bulk saving for DbSmsOrder records works by copying them into a DataTable, bulk-copying that
' into the session temp table #Source inside the caller's transaction, and then running a
' set-based command against it. The delete path creates and drops its own #Source. The merge path
' runs as ordered steps: create #Source, upload the records, run the merge, then read its output
' to write generated OrderIDs back into the array by position. The async Load helpers run a
' command and build records with the DbSmsOrder reader constructor.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Class DbSmsOrder : Implements INotifyPropertyChanged

    ''' <summary>
    ''' Returns the affected-row count reported by the delete command, with each record contributing
    ''' one #Source row through SetRowDelete.
    ''' </summary>
    Private Shared Async Function BulkDeleteAsync( _
                               atRecords As DbSmsOrder(), _
                               scConnection As SqlConnection, _
                               stTransaction As SqlTransaction) As Task(Of Integer)

        ' The table is created before the Try, so a failed CREATE never reaches the Finally that
        ' drops a table that does not exist.
        Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)
        Try

            'Save the deleted records
            Using tmTable As DataTable = CreateBulkDeleteTable()
                For Each record As DbSmsOrder In atRecords
                    Dim deletedRow As DataRow = tmTable.NewRow
                    record.SetRowDelete(deletedRow)
                    tmTable.Rows.Add(deletedRow)
                Next
                Using scBulk As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    scBulk.DestinationTableName = "#Source"
                    For Each column As DataColumn In tmTable.Columns
                        ' Columns are mapped by name, so their order in the DataTable need not
                        ' match #Source, but every DataTable column name must exist in #Source,
                        ' which here has only OrderID.
                        scBulk.ColumnMappings.Add(New SqlBulkCopyColumnMapping(column.ColumnName, column.ColumnName))
                    Next
                    scBulk.WriteToServer(tmTable)
                End Using
            End Using

            Using scCmd As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' Returning from inside the Try still runs the Finally drop once the awaited count
                ' is available.
                Return Await scCmd.ExecuteNonQueryAsync()
            End Using
        Finally
            ' The drop runs in the same transaction, so a later CREATE TABLE #Source on this
            ' connection does not fail because the name is already in use.
            DropSourceTempTable(scConnection, stTransaction)
        End Try

    End Function

    ''' <summary>
    ''' Expects the merge output to have the key in column 0, the action name in column 1 and the
    ''' record's upload index in column 2.
    ''' </summary>
    Private Shared Async Function ProcessMergeAsync( _
                    atRecords As DbSmsOrder(), _
                    scMerge As SqlCommand, _
                    scConnection As SqlConnection, _
                    stTransaction As SqlTransaction) As Task(Of Changes)

        Dim InsertCount, UpdateCount, DeleteCount As Integer

        Using rdData As SqlDataReader = Await scMerge.ExecuteReaderAsync
            Try

                While (Await rdData.ReadAsync)
                    ' The index works as an array position because __RecordIndex__ counts from
                    ' zero in upload order. For example, the third uploaded record gets 2, so
                    ' atRecords(2).OrderID takes column 0. A row with a null index skips the
                    ' write-back but is still counted below.
                    If Not rdData.IsDBNull(2) Then _
                        atRecords(CInt(rdData.Item(2))).OrderID = CInt(rdData.Item(0))

                    'Count the changes
                    Select Case CStr(rdData.Item(1)).ToLower
                        ' The action is lower-cased first, so "INSERT" counts as an insert, while
                        ' any other action value is ignored.
                        Case "insert" : InsertCount += 1
                        Case "update" : UpdateCount += 1
                        Case "delete" : DeleteCount += 1
                    End Select
                End While

            Finally
                rdData.Close()
            End Try
        End Using

        ' The counts start at zero, so a merge that returns no rows gives a Changes of 0, 0, 0.
        Return New Changes(InsertCount, UpdateCount, DeleteCount)

    End Function

    ''' <summary>
    ''' Requires #Source to exist already in this transaction, created by
    ''' CreateMergeSourceTempTableAsync.
    ''' </summary>
    Private Shared Async Function UploadMergeRecordsToTempAsync( _
                                  atRecords As DbSmsOrder(), _
                                  scConnection As SqlConnection, _
                                  stTransaction As SqlTransaction) As Task

        Using tmTable As DataTable = CreateBulkMergeTable()

            For Each record As DbSmsOrder In atRecords
                Dim NewRow As DataRow = tmTable.NewRow
                record.SetRowMerge(NewRow)
                tmTable.Rows.Add(NewRow)
            Next
            Using scBulk As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                scBulk.DestinationTableName = "#Source"
                For Each column As DataColumn In tmTable.Columns
                    ' Only DataTable columns are mapped, which leaves __RecordIndex__ for the
                    ' server to number. Because __MODIFIED__ is NOT NULL with no default, each
                    ' uploaded row needs a value for it.
                    scBulk.ColumnMappings.Add(New SqlBulkCopyColumnMapping(column.ColumnName, column.ColumnName))
                Next
                Await scBulk.WriteToServerAsync(tmTable)
            End Using
        End Using

    End Function

    Protected Shared Async Function CreateMergeSourceTempTableAsync( _
                            scConnection As SqlConnection, stTransaction As SqlTransaction) As Task

        ' The IDENTITY(0, 1) index numbers rows 0, 1, 2 in insertion order, which is what lets
        ' ProcessMergeAsync map output rows back to array slots.
        Dim scCreateSourceTable As String = "CREATE TABLE [#Source] ([OrderID] INT, [EmployeeID] INT, [OrderedDate] DATETIME, [OrderInstructions] VARCHAR(MAX), [OrderPackaged] BIT, [OrderPickup] BIT, [OrderCheckoutDate] DATETIME, [OrderInactive] BIT, [OrderNo] VARCHAR(MAX), [OrderHalfPackaged] BIT, [CompanyID] INT, [OrderNote] VARCHAR(MAX), [OrderDelivery] BIT, [OrderAccountID] VARCHAR(MAX), [OrderReady] BIT, [OrderExported] BIT, [OrderHookCount] INT, [OrderCartonCount] INT, [OrderSlip] BIT, [OrderLockDateTime] DATETIME, [OrderLocked] BIT, [OrderUploaded] BIT, [OrderUpdatePackedDate] DATETIME, [OrderItemsOrdered] DECIMAL(29,9), [OrderItemsPicked] DECIMAL(29,9), [OrderTotal] DECIMAL(29,9), [CreditInvoiceNum] VARCHAR(MAX), [CreditNote] VARCHAR(MAX), [CreditReasonID] INT, [SalesRepID] INT, [FreightCompanyID] INT, [OrderDiscount] SMALLMONEY, [OrdersLocationID] INT, [OrderPrinted] BIT, [OrderExportedDate] DATETIME, [OrderSource] NVARCHAR(MAX), [OrderTotalInc] DECIMAL(29,9), [OrderCreditID] DECIMAL(29,9), [OrderFreshCarton] INT, [OrderFrozenCarton] INT, [OrderPalletCount] INT, [OrderIsFromStore] BIT, [OrderCreatedSource] NVARCHAR(MAX), [OrderIsSync] BIT, [OrderExportedProDoc] BIT, [OrderExportedDateProDoc] DATETIME, [OrderExportedSalesForce] BIT, [OrderExportedDateSalesForce] DATETIME, [OrderFirstPrintedDateTime] DATETIME, [SalesForceOrderSFID] NVARCHAR(MAX), [IsGroupInvoicing] BIT, [OrderMYOBInv] NVARCHAR(MAX), [OrderRemoteID] UNIQUEIDENTIFIER, [OrderCompanyDiscount] SMALLMONEY, [OrderPrintedDate] DATETIME, [OrderWeightPicked] DECIMAL(29,9), [OrderPurchaseOrderNo] NVARCHAR(MAX), [OrderConNoteNo] NVARCHAR(MAX), [OrderPOAUploaded] BIT, [OrderASNUploaded] BIT, [OrderEmailedDate] DATETIME, [OrderUpdatedDate] DATETIME, [OrderCurrencyCode] VARCHAR(MAX), [OrderExchangeRate] DECIMAL(29,9), [OrderExchangeRateDate] DATETIME, [OrderExchangeRateDealNumber] VARCHAR(MAX), [OrderExchangeRateLocked] BIT, [OrderPOReceiveConfirmed] BIT, [OrderProcessed] BIT, [OrderProcessedDate] DATETIME, [OrderEmailed] BIT, [OrderASNNumber] VARCHAR(MAX), [IncotermID] INT, [OrderEmailNotified] BIT, [OrderEmailNotifiedDate] DATETIME, [OrderApplyFreight] BIT, [OrderBuyerCode] VARCHAR(MAX), [OrderSupplierCode] VARCHAR(MAX), [OrderShipToDCCode] VARCHAR(MAX), [OrderVersionNo] VARCHAR(MAX), [OrderDeliveryDate] DATETIME, [OrderLockMachine] VARCHAR(MAX), [OrderLockBy] VARCHAR(MAX), [PaymentTermID] INT, [OrderCreditDays] VARCHAR(MAX), [OrderPickSlipPrinted] BIT, [OrderPickSlipPrintedDate] DATETIME, [ExternalOrderID] NVARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

        Using scCmd As New SqlCommand(scCreateSourceTable, scConnection, stTransaction)
            ' The same SQLTIMEOUT applies to both temp-table creators.
            scCmd.CommandTimeout = SQLTIMEOUT
            Await scCmd.ExecuteNonQueryAsync()
        End Using

    End Function

    Protected Shared Async Function CreateDeleteSourceTempTableAsync( _
                        scConnection As SqlConnection, stTransaction As SqlTransaction) As Task

        ' The delete source holds only OrderID, the single column CreateBulkDeleteTable's rows
        ' must map onto.
        Dim scCreateSourceTable As String = "CREATE TABLE [#Source] ([OrderID] INT)"

        Using scCmd As New SqlCommand(scCreateSourceTable, scConnection, stTransaction)
            scCmd.CommandTimeout = SQLTIMEOUT
            Await scCmd.ExecuteNonQueryAsync()
        End Using

    End Function

    ''' <summary>
    ''' Async twin of LoadFromScalar.
    ''' </summary>
    Protected Shared Async Function LoadFromScalarAsync(ByVal scCommand As SqlCommand) As Task(Of Object)
        ' ExecuteScalarAsync yields the first column of the first row, so extra rows and columns
        ' are ignored.
        Return Await scCommand.ExecuteScalarAsync()
    End Function

    ''' <summary>
    ''' Async twin of LoadFromCommand: the first row only, Nothing when there is none.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandAsync(ByVal scCommand As SqlCommand) As Task(Of DbSmsOrder)
        Dim rcRecord As DbSmsOrder = Nothing

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                ' Only the first row becomes a record, and any further rows are discarded when the
                ' reader closes.
                If Await drReader.ReadAsync() Then rcRecord = New DbSmsOrder(drReader)
            Finally
                drReader.Close()
            End Try
        End Using

        Return rcRecord
    End Function

    ''' <summary>
    ''' Async twin of LoadFromCommandList: an empty list, not Nothing, when no rows match.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandListAsync(ByVal scCommand As SqlCommand) As Task(Of List(Of DbSmsOrder))
        Dim colRecordList As New List(Of DbSmsOrder)

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                ' Reads until the reader is exhausted, adding one record per row in result order.
                Do While Await drReader.ReadAsync()
                    colRecordList.Add(New DbSmsOrder(drReader))
                Loop
            Finally
                drReader.Close()
            End Try
        End Using

        Return colRecordList
    End Function

End Class

' Builds and runs the SQL Server commands that read, count, insert and bulk-merge rows of the
' [Orders] table for DbSmsOrder records. The bulk path runs through a session temp table named
' #Source, all on one connection and transaction. The table is created, then filled by SqlBulkCopy
' from a DataTable whose columns mirror it, then read by a merge command the caller supplies, and
' then dropped. ProcessMerge tallies that merge's output rows and writes the resulting OrderIDs
' back into the record array. The select and count builders return commands that have not been
' run; the Load helpers run them and turn the results into one record, a list, or a scalar.
Imports System.Data.SqlClient

Partial Friend Class DbSmsOrder

#Region " Methods: Load Bulk "

    ''' <summary>
    ''' Reads the output of a merge command that has not yet been run. Each row should hold the
    ''' OrderID in column 0 and the action name in column 1. Column 2 holds either DBNull or the
    ''' zero-based position of the source record in atRecords. Each non-null position receives the
    ''' OrderID, so a row (57, "INSERT", 3) sets atRecords(3).OrderID to 57 and adds one to the
    ''' insert count. The array must be the one uploaded by UploadMergeRecordsToTemp, in the same
    ''' order, or IDs land on the wrong records; a position past its end throws.
    ''' </summary>
    Private Shared Function ProcessMerge(ByVal atRecords() As DbSmsOrder, ByVal scMerge As SqlClient.SqlCommand, ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As Changes
        Dim intInserts As Integer
        Dim intUpdates As Integer
        Dim intDeletes As Integer

        ' Executing the reader is what runs the merge, so any SQL error surfaces here before any
        ' row is counted, and no Changes value is returned.
        Using drReader As SqlClient.SqlDataReader = scMerge.ExecuteReader
            Try
                Do While drReader.Read
                    ' A null index leaves every record untouched, and the row only counts toward
                    ' the totals. CInt narrows the BIGINT identity value, which fits for any valid
                    ' array index.
                    If Not drReader.IsDBNull(2) Then atRecords(CInt(drReader.Item(2))).OrderID = CInt(drReader.Item(0))

                    ' Action names are compared in lower case, so "INSERT" and "Insert" count
                    ' alike; any other text counts toward nothing. A DBNull action makes CStr
                    ' throw.
                    Select Case CStr(drReader.Item(1)).ToLower
                        Case "insert" : intInserts += 1
                        Case "update" : intUpdates += 1
                        Case "delete" : intDeletes += 1
                    End Select
                Loop
            Finally
                ' Closing in Finally ends the result set even when a cast or record write throws
                ' part way, so the connection is not left with an open reader when the caller
                ' moves on to DropSourceTempTable.
                drReader.Close()
            End Try
        End Using

        ' The counts reflect only the rows the reader returned; an empty result gives zero for all
        ' three.
        Return New Changes(intInserts, intUpdates, intDeletes)
    End Function

    ''' <summary>
    ''' Copies every record into #Source. CreateMergeSourceTempTable must already have created that
    ''' table on this same connection and transaction, because a # table is visible only to the
    ''' session that made it. Rows go in array order, and the #Source identity starting at 0 numbers
    ''' them 0, 1, 2 as they are inserted, which matches the array positions ProcessMerge indexes
    ''' by. An empty array still runs a copy, of zero rows.
    ''' </summary>
    Private Shared Sub UploadMergeRecordsToTemp(ByVal atRecords() As DbSmsOrder, ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction)
        Dim drRow As DataRow

        ' The DataTable only holds the rows for WriteToServer and is disposed as soon as the copy
        ' ends.
        Using dtTable As DataTable = CreateBulkMergeTable()
            For Each tiItem As DbSmsOrder In atRecords
                drRow = dtTable.NewRow
                ' SetRowMerge fills the row from this record. NewRow only gives a row with the
                ' table's schema; Add attaches it so WriteToServer sends it.
                tiItem.SetRowMerge(drRow)
                dtTable.Rows.Add(drRow)
            Next tiItem

            ' The open transaction has to be passed. A bulk copy on a connection with a pending
            ' transaction must enlist in it, and enlisting also lets the later merge see the
            ' uploaded rows and a rollback undo them.
            Using bcBulkCopy As New SqlClient.SqlBulkCopy(scConnection, SqlClient.SqlBulkCopyOptions.Default, stTransaction)
                ' This name must match the temp table created earlier; the copy writes into this
                ' session's own #Source.
                bcBulkCopy.DestinationTableName = "#Source"

                ' Columns are mapped by name, not position, so every DataTable column must exist
                ' in #Source under the same name. __RecordIndex__ has no DataTable column, so the
                ' identity fills it. Because __MODIFIED__ is NOT NULL with no default, every row
                ' must carry a non-null value for it, or the copy fails.
                For Each dcColumn As DataColumn In dtTable.Columns
                    bcBulkCopy.ColumnMappings.Add(New SqlClient.SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next dcColumn

                ' Sends all rows in one call with default batch settings. A type or range failure,
                ' such as a value too large for a SMALLMONEY column, aborts the copy with an
                ' exception.
                bcBulkCopy.WriteToServer(dtTable)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Creates the session temp table the merge reads from. It must run before
    ''' UploadMergeRecordsToTemp and be paired with DropSourceTempTable, since creating #Source
    ''' again in the same session while it exists fails. It carries the column names of
    ''' CreateSelect's list plus two bookkeeping columns.
    ''' </summary>
    Protected Shared Sub CreateMergeSourceTempTable(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction)
        Dim strQuery As String

        ' __RecordIndex__ is an IDENTITY starting at 0 with step 1, so the first uploaded row gets
        ' 0 and the second gets 1, in line with zero-based array positions. A column added here
        ' without a same-named column in CreateBulkMergeTable is left null by the copy; the
        ' reverse case makes the copy fail.
        strQuery = "CREATE TABLE [#Source] ([OrderID] INT, [EmployeeID] INT, [OrderedDate] DATETIME, [OrderInstructions] VARCHAR(MAX), [OrderPackaged] BIT, [OrderPickup] BIT, [OrderCheckoutDate] DATETIME, [OrderInactive] BIT, [OrderNo] VARCHAR(MAX), [OrderHalfPackaged] BIT, [CompanyID] INT, [OrderNote] VARCHAR(MAX), [OrderDelivery] BIT, [OrderAccountID] VARCHAR(MAX), [OrderReady] BIT, [OrderExported] BIT, [OrderHookCount] INT, [OrderCartonCount] INT, [OrderSlip] BIT, [OrderLockDateTime] DATETIME, [OrderLocked] BIT, [OrderUploaded] BIT, [OrderUpdatePackedDate] DATETIME, [OrderItemsOrdered] DECIMAL(29,9), [OrderItemsPicked] DECIMAL(29,9), [OrderTotal] DECIMAL(29,9), [CreditInvoiceNum] VARCHAR(MAX), [CreditNote] VARCHAR(MAX), [CreditReasonID] INT, [SalesRepID] INT, [FreightCompanyID] INT, [OrderDiscount] SMALLMONEY, [OrdersLocationID] INT, [OrderPrinted] BIT, [OrderExportedDate] DATETIME, [OrderSource] NVARCHAR(MAX), [OrderTotalInc] DECIMAL(29,9), [OrderCreditID] DECIMAL(29,9), [OrderFreshCarton] INT, [OrderFrozenCarton] INT, [OrderPalletCount] INT, [OrderIsFromStore] BIT, [OrderCreatedSource] NVARCHAR(MAX), [OrderIsSync] BIT, [OrderExportedProDoc] BIT, [OrderExportedDateProDoc] DATETIME, [OrderExportedSalesForce] BIT, [OrderExportedDateSalesForce] DATETIME, [OrderFirstPrintedDateTime] DATETIME, [SalesForceOrderSFID] NVARCHAR(MAX), [IsGroupInvoicing] BIT, [OrderMYOBInv] NVARCHAR(MAX), [OrderRemoteID] UNIQUEIDENTIFIER, [OrderCompanyDiscount] SMALLMONEY, [OrderPrintedDate] DATETIME, [OrderWeightPicked] DECIMAL(29,9), [OrderPurchaseOrderNo] NVARCHAR(MAX), [OrderConNoteNo] NVARCHAR(MAX), [OrderPOAUploaded] BIT, [OrderASNUploaded] BIT, [OrderEmailedDate] DATETIME, [OrderUpdatedDate] DATETIME, [OrderCurrencyCode] VARCHAR(MAX), [OrderExchangeRate] DECIMAL(29,9), [OrderExchangeRateDate] DATETIME, [OrderExchangeRateDealNumber] VARCHAR(MAX), [OrderExchangeRateLocked] BIT, [OrderPOReceiveConfirmed] BIT, [OrderProcessed] BIT, [OrderProcessedDate] DATETIME, [OrderEmailed] BIT, [OrderASNNumber] VARCHAR(MAX), [IncotermID] INT, [OrderEmailNotified] BIT, [OrderEmailNotifiedDate] DATETIME, [OrderApplyFreight] BIT, [OrderBuyerCode] VARCHAR(MAX), [OrderSupplierCode] VARCHAR(MAX), [OrderShipToDCCode] VARCHAR(MAX), [OrderVersionNo] VARCHAR(MAX), [OrderDeliveryDate] DATETIME, [OrderLockMachine] VARCHAR(MAX), [OrderLockBy] VARCHAR(MAX), [PaymentTermID] INT, [OrderCreditDays] VARCHAR(MAX), [OrderPickSlipPrinted] BIT, [OrderPickSlipPrintedDate] DATETIME, [ExternalOrderID] NVARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
        Using scCommand As New SqlClient.SqlCommand(strQuery, scConnection, stTransaction)
            ' SQLTIMEOUT bounds how long the command may run before the client gives up; every
            ' command built in this file sets it.
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Creates the single-column #Source used for deletes by OrderID. It shares its name with the
    ''' merge table, so only one of the two can exist in a session at a time, and
    ''' DropSourceTempTable removes whichever one was made.
    ''' </summary>
    Protected Shared Sub CreateDeleteSourceTempTable(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction)
        Dim strQuery As String

        strQuery = "CREATE TABLE [#Source] ([OrderID] INT)"
        Using scCommand As New SqlClient.SqlCommand(strQuery, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Removes #Source. It fails if no such table exists in the session, so it belongs after a
    ''' successful create, on the same connection and transaction. It must also come after the
    ''' merge, which reads the table.
    ''' </summary>
    Protected Shared Sub DropSourceTempTable(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction)
        Dim strQuery As String

        strQuery = "DROP TABLE [#Source]"
        Using scCommand As New SqlClient.SqlCommand(strQuery, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Builds the in-memory shape of a #Source row for SqlBulkCopy. Names must equal the #Source
    ''' column names because the upload maps by name, while column order here does not affect the
    ''' copy. The CLR types convert to the SQL types: Decimal to DECIMAL(29,9) or SMALLMONEY, Date
    ''' to DATETIME, and Guid to UNIQUEIDENTIFIER.
    ''' </summary>
    Private Shared Function CreateBulkMergeTable() As DataTable
        ' The table name plays no part in the bulk copy, which writes to the destination set on
        ' SqlBulkCopy.
        Dim dtTable As New DataTable("Orders")

        dtTable.Columns.Add("OrderID", GetType(Integer))
        dtTable.Columns.Add("EmployeeID", GetType(Integer))
        dtTable.Columns.Add("OrderedDate", GetType(Date))
        dtTable.Columns.Add("OrderInstructions", GetType(String))
        dtTable.Columns.Add("OrderPackaged", GetType(Boolean))
        dtTable.Columns.Add("OrderPickup", GetType(Boolean))
        dtTable.Columns.Add("OrderCheckoutDate", GetType(Date))
        dtTable.Columns.Add("OrderInactive", GetType(Boolean))
        dtTable.Columns.Add("OrderNo", GetType(String))
        dtTable.Columns.Add("OrderHalfPackaged", GetType(Boolean))
        dtTable.Columns.Add("CompanyID", GetType(Integer))
        dtTable.Columns.Add("OrderNote", GetType(String))
        dtTable.Columns.Add("OrderDelivery", GetType(Boolean))
        dtTable.Columns.Add("OrderAccountID", GetType(String))
        dtTable.Columns.Add("OrderReady", GetType(Boolean))
        dtTable.Columns.Add("OrderExported", GetType(Boolean))
        dtTable.Columns.Add("OrderHookCount", GetType(Integer))
        dtTable.Columns.Add("OrderCartonCount", GetType(Integer))
        dtTable.Columns.Add("OrderSlip", GetType(Boolean))
        dtTable.Columns.Add("OrderLockDateTime", GetType(Date))
        dtTable.Columns.Add("OrderLocked", GetType(Boolean))
        dtTable.Columns.Add("OrderUploaded", GetType(Boolean))
        dtTable.Columns.Add("OrderUpdatePackedDate", GetType(Date))
        dtTable.Columns.Add("OrderItemsOrdered", GetType(Decimal))
        dtTable.Columns.Add("OrderItemsPicked", GetType(Decimal))
        dtTable.Columns.Add("OrderTotal", GetType(Decimal))
        dtTable.Columns.Add("CreditInvoiceNum", GetType(String))
        dtTable.Columns.Add("CreditNote", GetType(String))
        dtTable.Columns.Add("CreditReasonID", GetType(Integer))
        dtTable.Columns.Add("SalesRepID", GetType(Integer))
        dtTable.Columns.Add("FreightCompanyID", GetType(Integer))
        ' This Decimal lands in a SMALLMONEY column, which only holds about plus or minus
        ' 214,748.3648 to four decimal places, so larger values fail the copy.
        dtTable.Columns.Add("OrderDiscount", GetType(Decimal))
        dtTable.Columns.Add("OrdersLocationID", GetType(Integer))
        dtTable.Columns.Add("OrderPrinted", GetType(Boolean))
        dtTable.Columns.Add("OrderExportedDate", GetType(Date))
        dtTable.Columns.Add("OrderSource", GetType(String))
        dtTable.Columns.Add("OrderTotalInc", GetType(Decimal))
        dtTable.Columns.Add("OrderCreditID", GetType(Decimal))
        dtTable.Columns.Add("OrderFreshCarton", GetType(Integer))
        dtTable.Columns.Add("OrderFrozenCarton", GetType(Integer))
        dtTable.Columns.Add("OrderPalletCount", GetType(Integer))
        dtTable.Columns.Add("OrderIsFromStore", GetType(Boolean))
        dtTable.Columns.Add("OrderCreatedSource", GetType(String))
        dtTable.Columns.Add("OrderIsSync", GetType(Boolean))
        dtTable.Columns.Add("OrderExportedProDoc", GetType(Boolean))
        dtTable.Columns.Add("OrderExportedDateProDoc", GetType(Date))
        dtTable.Columns.Add("OrderExportedSalesForce", GetType(Boolean))
        dtTable.Columns.Add("OrderExportedDateSalesForce", GetType(Date))
        dtTable.Columns.Add("OrderFirstPrintedDateTime", GetType(Date))
        dtTable.Columns.Add("SalesForceOrderSFID", GetType(String))
        dtTable.Columns.Add("IsGroupInvoicing", GetType(Boolean))
        dtTable.Columns.Add("OrderMYOBInv", GetType(String))
        ' Guid maps to UNIQUEIDENTIFIER; a DBNull value in the row stores SQL NULL.
        dtTable.Columns.Add("OrderRemoteID", GetType(Guid))
        dtTable.Columns.Add("OrderCompanyDiscount", GetType(Decimal))
        dtTable.Columns.Add("OrderPrintedDate", GetType(Date))
        dtTable.Columns.Add("OrderWeightPicked", GetType(Decimal))
        dtTable.Columns.Add("OrderPurchaseOrderNo", GetType(String))
        dtTable.Columns.Add("OrderConNoteNo", GetType(String))
        dtTable.Columns.Add("OrderPOAUploaded", GetType(Boolean))
        dtTable.Columns.Add("OrderASNUploaded", GetType(Boolean))
        dtTable.Columns.Add("OrderEmailedDate", GetType(Date))
        dtTable.Columns.Add("OrderUpdatedDate", GetType(Date))
        dtTable.Columns.Add("OrderCurrencyCode", GetType(String))
        dtTable.Columns.Add("OrderExchangeRate", GetType(Decimal))
        dtTable.Columns.Add("OrderExchangeRateDate", GetType(Date))
        dtTable.Columns.Add("OrderExchangeRateDealNumber", GetType(String))
        dtTable.Columns.Add("OrderExchangeRateLocked", GetType(Boolean))
        dtTable.Columns.Add("OrderPOReceiveConfirmed", GetType(Boolean))
        dtTable.Columns.Add("OrderProcessed", GetType(Boolean))
        dtTable.Columns.Add("OrderProcessedDate", GetType(Date))
        dtTable.Columns.Add("OrderEmailed", GetType(Boolean))
        dtTable.Columns.Add("OrderASNNumber", GetType(String))
        dtTable.Columns.Add("IncotermID", GetType(Integer))
        dtTable.Columns.Add("OrderEmailNotified", GetType(Boolean))
        dtTable.Columns.Add("OrderEmailNotifiedDate", GetType(Date))
        dtTable.Columns.Add("OrderApplyFreight", GetType(Boolean))
        dtTable.Columns.Add("OrderBuyerCode", GetType(String))
        dtTable.Columns.Add("OrderSupplierCode", GetType(String))
        dtTable.Columns.Add("OrderShipToDCCode", GetType(String))
        dtTable.Columns.Add("OrderVersionNo", GetType(String))
        dtTable.Columns.Add("OrderDeliveryDate", GetType(Date))
        dtTable.Columns.Add("OrderLockMachine", GetType(String))
        dtTable.Columns.Add("OrderLockBy", GetType(String))
        dtTable.Columns.Add("PaymentTermID", GetType(Integer))
        dtTable.Columns.Add("OrderCreditDays", GetType(String))
        dtTable.Columns.Add("OrderPickSlipPrinted", GetType(Boolean))
        dtTable.Columns.Add("OrderPickSlipPrintedDate", GetType(Date))
        dtTable.Columns.Add("ExternalOrderID", GetType(String))
        ' This is the only column whose name comes from a constant rather than being written out.
        ' The copy maps it by that name, so the constant must name a #Source column.
        dtTable.Columns.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))

        Return dtTable
    End Function

    ''' <summary>
    ''' Builds the matching in-memory shape for the delete #Source, holding just the OrderIDs to act
    ''' on.
    ''' </summary>
    Private Shared Function CreateBulkDeleteTable() As DataTable
        Dim dtTable As New DataTable("Orders")

        dtTable.Columns.Add("OrderID", GetType(Integer))

        Return dtTable
    End Function

#End Region

#Region " Methods: Load "

    ''' <summary>
    ''' Runs the command and returns the first column of the first row. The result is Nothing when
    ''' there are no rows and DBNull.Value when that value is SQL NULL; with a CreateCount command
    ''' it is the COUNT(*) result boxed as an Integer.
    ''' </summary>
    Protected Shared Function LoadFromScalar(ByVal scCommand As SqlClient.SqlCommand) As Object
        Return scCommand.ExecuteScalar
    End Function

    ''' <summary>
    ''' Returns a record built from the first row only, or Nothing when the query returns no rows;
    ''' any further rows are discarded when the reader closes. When several rows could match, narrow
    ''' the query, for instance with CreateSelect and a limit of 1.
    ''' </summary>
    Protected Shared Function LoadFromCommand(ByVal scCommand As SqlClient.SqlCommand) As DbSmsOrder
        Dim rcRecord As DbSmsOrder = Nothing

        Using drReader As SqlClient.SqlDataReader = scCommand.ExecuteReader
            Try
                ' The constructor receives the reader positioned on the current row, so the
                ' command's column list decides which fields it can read.
                If drReader.Read Then rcRecord = New DbSmsOrder(drReader)
            Finally
                drReader.Close()
            End Try
        End Using

        Return rcRecord
    End Function

    ''' <summary>
    ''' Builds one record per returned row, in result order; an empty result gives an empty list,
    ''' never Nothing.
    ''' </summary>
    Protected Shared Function LoadFromCommandList(ByVal scCommand As SqlClient.SqlCommand) As List(Of DbSmsOrder)
        Dim colRecordList As New List(Of DbSmsOrder)

        Using drReader As SqlClient.SqlDataReader = scCommand.ExecuteReader
            Try
                Do While drReader.Read
                    ' Each record is built while the reader sits on its row, before Read moves on.
                    colRecordList.Add(New DbSmsOrder(drReader))
                Loop
            Finally
                drReader.Close()
            End Try
        End Using

        Return colRecordList
    End Function

    ''' <summary>
    ''' Sets the SQL type explicitly rather than letting it be inferred from the value. To send SQL
    ''' NULL, pass DBNull.Value; a parameter whose Value is Nothing counts as not supplied, and the
    ''' command fails. No size is set, so variable-length types take their size from the value.
    ''' </summary>
    Protected Shared Function CreateParam(ByVal strName As String, ByVal sdtType As SqlDbType, ByVal objValue As Object) As SqlClient.SqlParameter
        Return New SqlClient.SqlParameter(strName, sdtType) With {.Value = objValue}
    End Function

    ''' <summary>
    ''' Builds, without running, a COUNT(*) over [Orders] filtered by every condition in astrWhere
    ''' combined with AND. The caller runs it, for example through LoadFromScalar, and disposes it.
    ''' </summary>
    Protected Shared Function CreateCount(ByVal astrWhere() As String, ByVal aspParams() As SqlClient.SqlParameter, ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Dim strQuery As String
        Dim scCommand As SqlClient.SqlCommand

        strQuery = "SELECT COUNT(*)" & vbNewLine &
                   "FROM [Orders]"
        ' Each condition is wrapped in parentheses so that an OR inside one cannot bind across the
        ' others. For example, {"[CompanyID] = @CompanyID", "[OrderInactive] = 0 OR
        ' [OrderInactive] IS NULL"} becomes WHERE ([CompanyID] = @CompanyID), then on a new line
        ' AND ([OrderInactive] = 0 OR [OrderInactive] IS NULL). Nothing or an empty array counts
        ' every row. The strings are spliced into the SQL exactly as given, so values go in
        ' parameters.
        If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
            strQuery = strQuery & vbNewLine &
                       "WHERE (" & String.Join(")" & vbNewLine &
                                               "AND (", astrWhere) & ")"
        End If

        scCommand = New SqlClient.SqlCommand(strQuery, scConnection, stTransaction) : scCommand.CommandTimeout = SQLTIMEOUT
        ' The same parameter objects are attached, and a SqlParameter can belong to only one
        ' command's collection at a time, so the array cannot go to a second command while this
        ' one holds it. Names used in astrWhere must match these parameter names.
        If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)

        Return scCommand
    End Function

    ''' <summary>
    ''' Passes a limit of -1, which the other overload treats as no TOP clause.
    ''' </summary>
    Protected Shared Function CreateSelect(ByVal astrWhere() As String, ByVal aspParams() As SqlClient.SqlParameter, ByVal astrSort() As String, ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Builds, without running, a SELECT of the full column list from [Orders] with an optional
    ''' TOP, AND-joined filters and an ORDER BY. The caller runs it through LoadFromCommand or
    ''' LoadFromCommandList and disposes it.
    ''' </summary>
    Protected Shared Function CreateSelect(ByVal astrWhere() As String, ByVal aspParams() As SqlClient.SqlParameter, ByVal astrSort() As String, ByVal intLimit As Integer, ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Dim strQuery As String
        Dim scCommand As SqlClient.SqlCommand

        ' Any negative limit means unlimited. Zero is a real limit: it yields TOP (0), which
        ' returns no rows.
        If intLimit < 0 Then
            strQuery = "SELECT "
        Else
            ' The limit is an Integer converted to text, so only digits and a sign reach the
            ' query; 25 gives SELECT TOP (25) followed by the columns. Without astrSort, SQL
            ' Server does not define which rows TOP keeps.
            strQuery = "SELECT TOP (" & CStr(intLimit) & ") "
        End If
        ' This list sets what each reader row handed to the DbSmsOrder constructor contains. When
        ' a column is added, keep it in step with CreateInsert and both merge table definitions.
        strQuery = strQuery &
                   "[OrderID], [EmployeeID], [OrderedDate], [OrderInstructions], [OrderPackaged], [OrderPickup], [OrderCheckoutDate], [OrderInactive], [OrderNo], [OrderHalfPackaged], [CompanyID], [OrderNote], [OrderDelivery], [OrderAccountID], [OrderReady], [OrderExported], [OrderHookCount], [OrderCartonCount], [OrderSlip], [OrderLockDateTime], [OrderLocked], [OrderUploaded], [OrderUpdatePackedDate], [OrderItemsOrdered], [OrderItemsPicked], [OrderTotal], [CreditInvoiceNum], [CreditNote], [CreditReasonID], [SalesRepID], [FreightCompanyID], [OrderDiscount], [OrdersLocationID], [OrderPrinted], [OrderExportedDate], [OrderSource], [OrderTotalInc], [OrderCreditID], [OrderFreshCarton], [OrderFrozenCarton], [OrderPalletCount], [OrderIsFromStore], [OrderCreatedSource], [OrderIsSync], [OrderExportedProDoc], [OrderExportedDateProDoc], [OrderExportedSalesForce], [OrderExportedDateSalesForce], [OrderFirstPrintedDateTime], [SalesForceOrderSFID], [IsGroupInvoicing], [OrderMYOBInv], [OrderRemoteID], [OrderCompanyDiscount], [OrderPrintedDate], [OrderWeightPicked], [OrderPurchaseOrderNo], [OrderConNoteNo], [OrderPOAUploaded], [OrderASNUploaded], [OrderEmailedDate], [OrderUpdatedDate], [OrderCurrencyCode], [OrderExchangeRate], [OrderExchangeRateDate], [OrderExchangeRateDealNumber], [OrderExchangeRateLocked], [OrderPOReceiveConfirmed], [OrderProcessed], [OrderProcessedDate], [OrderEmailed], [OrderASNNumber], [IncotermID], [OrderEmailNotified], [OrderEmailNotifiedDate], [OrderApplyFreight], [OrderBuyerCode], [OrderSupplierCode], [OrderShipToDCCode], [OrderVersionNo], [OrderDeliveryDate], [OrderLockMachine], [OrderLockBy], [PaymentTermID], [OrderCreditDays], [OrderPickSlipPrinted], [OrderPickSlipPrintedDate], [ExternalOrderID]" & vbNewLine &
                   "FROM [Orders]"
        ' This uses the same parenthesised AND joining as CreateCount, so a count and a select
        ' built from the same conditions cover the same rows.
        If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
            strQuery = strQuery & vbNewLine &
                       "WHERE (" & String.Join(")" & vbNewLine &
                                               "AND (", astrWhere) & ")"
        End If
        ' Sort terms are joined with commas as written, direction included: {"[OrderedDate] DESC",
        ' "[OrderID]"} gives ORDER BY [OrderedDate] DESC, [OrderID]. ORDER BY is appended after
        ' WHERE, the order SQL requires.
        If astrSort IsNot Nothing AndAlso astrSort.Length > 0 Then
            strQuery = strQuery & vbNewLine &
                       "ORDER BY " & String.Join(", ", astrSort)
        End If

        scCommand = New SqlClient.SqlCommand(strQuery, scConnection, stTransaction) : scCommand.CommandTimeout = SQLTIMEOUT
        ' As in CreateCount, the parameter objects move into this command's collection and cannot
        ' be shared with another command at the same time.
        If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)

        Return scCommand
    End Function

    ''' <summary>
    ''' Builds a reusable insert for one [Orders] row whose parameters have types but no values. The
    ''' caller sets every parameter's Value before each run, using DBNull.Value for NULL. OrderID is
    ''' left out of the column list and read back from INSERTED, so the server assigns it and the
    ''' command returns it.
    ''' </summary>
    Private Shared Function CreateInsert(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
        Dim strQuery As String
        Dim scCommand As SqlClient.SqlCommand

        ' The new OrderID is captured with OUTPUT into a table variable and then selected. SQL
        ' Server rejects a bare OUTPUT clause without INTO on a table with enabled triggers, while
        ' this form works either way. The result is one row with one INT column.
        strQuery = "DECLARE @Output TABLE([OrderID] INT);" & vbNewLine &
                   "INSERT INTO [Orders] ([EmployeeID], [OrderedDate], [OrderInstructions], [OrderPackaged], [OrderPickup], [OrderCheckoutDate], [OrderInactive], [OrderNo], [OrderHalfPackaged], [CompanyID], [OrderNote], [OrderDelivery], [OrderAccountID], [OrderReady], [OrderExported], [OrderHookCount], [OrderCartonCount], [OrderSlip], [OrderLockDateTime], [OrderLocked], [OrderUploaded], [OrderUpdatePackedDate], [OrderItemsOrdered], [OrderItemsPicked], [OrderTotal], [CreditInvoiceNum], [CreditNote], [CreditReasonID], [SalesRepID], [FreightCompanyID], [OrderDiscount], [OrdersLocationID], [OrderPrinted], [OrderExportedDate], [OrderSource], [OrderTotalInc], [OrderCreditID], [OrderFreshCarton], [OrderFrozenCarton], [OrderPalletCount], [OrderIsFromStore], [OrderCreatedSource], [OrderIsSync], [OrderExportedProDoc], [OrderExportedDateProDoc], [OrderExportedSalesForce], [OrderExportedDateSalesForce], [OrderFirstPrintedDateTime], [SalesForceOrderSFID], [IsGroupInvoicing], [OrderMYOBInv], [OrderRemoteID], [OrderCompanyDiscount], [OrderPrintedDate], [OrderWeightPicked], [OrderPurchaseOrderNo], [OrderConNoteNo], [OrderPOAUploaded], [OrderASNUploaded], [OrderEmailedDate], [OrderUpdatedDate], [OrderCurrencyCode], [OrderExchangeRate], [OrderExchangeRateDate], [OrderExchangeRateDealNumber], [OrderExchangeRateLocked], [OrderPOReceiveConfirmed], [OrderProcessed], [OrderProcessedDate], [OrderEmailed], [OrderASNNumber], [IncotermID], [OrderEmailNotified], [OrderEmailNotifiedDate], [OrderApplyFreight], [OrderBuyerCode], [OrderSupplierCode], [OrderShipToDCCode], [OrderVersionNo], [OrderDeliveryDate], [OrderLockMachine], [OrderLockBy], [PaymentTermID], [OrderCreditDays], [OrderPickSlipPrinted], [OrderPickSlipPrintedDate], [ExternalOrderID])" & vbNewLine &
                   "OUTPUT INSERTED.[OrderID] INTO @Output" & vbNewLine &
                   "VALUES (@EmployeeID, @OrderedDate, @OrderInstructions, @OrderPackaged, @OrderPickup, @OrderCheckoutDate, @OrderInactive, @OrderNo, @OrderHalfPackaged, @CompanyID, @OrderNote, @OrderDelivery, @OrderAccountID, @OrderReady, @OrderExported, @OrderHookCount, @OrderCartonCount, @OrderSlip, @OrderLockDateTime, @OrderLocked, @OrderUploaded, @OrderUpdatePackedDate, @OrderItemsOrdered, @OrderItemsPicked, @OrderTotal, @CreditInvoiceNum, @CreditNote, @CreditReasonID, @SalesRepID, @FreightCompanyID, @OrderDiscount, @OrdersLocationID, @OrderPrinted, @OrderExportedDate, @OrderSource, @OrderTotalInc, @OrderCreditID, @OrderFreshCarton, @OrderFrozenCarton, @OrderPalletCount, @OrderIsFromStore, @OrderCreatedSource, @OrderIsSync, @OrderExportedProDoc, @OrderExportedDateProDoc, @OrderExportedSalesForce, @OrderExportedDateSalesForce, @OrderFirstPrintedDateTime, @SalesForceOrderSFID, @IsGroupInvoicing, @OrderMYOBInv, @OrderRemoteID, @OrderCompanyDiscount, @OrderPrintedDate, @OrderWeightPicked, @OrderPurchaseOrderNo, @OrderConNoteNo, @OrderPOAUploaded, @OrderASNUploaded, @OrderEmailedDate, @OrderUpdatedDate, @OrderCurrencyCode, @OrderExchangeRate, @OrderExchangeRateDate, @OrderExchangeRateDealNumber, @OrderExchangeRateLocked, @OrderPOReceiveConfirmed, @OrderProcessed, @OrderProcessedDate, @OrderEmailed, @OrderASNNumber, @IncotermID, @OrderEmailNotified, @OrderEmailNotifiedDate, @OrderApplyFreight, @OrderBuyerCode, @OrderSupplierCode, @OrderShipToDCCode, @OrderVersionNo, @OrderDeliveryDate, @OrderLockMachine, @OrderLockBy, @PaymentTermID, @OrderCreditDays, @OrderPickSlipPrinted, @OrderPickSlipPrintedDate, @ExternalOrderID);" & vbNewLine &
                   "SELECT * FROM @Output"

        scCommand = New SqlClient.SqlCommand(strQuery, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT
        ' Each name must match an @ name in VALUES one for one, or the statement fails. Each type
        ' should match its column's SQL type, as SmallMoney does for the two discount columns.
        scCommand.Parameters.Add("@EmployeeID", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderedDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderInstructions", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderPackaged", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderPickup", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderCheckoutDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderInactive", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderNo", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderHalfPackaged", SqlDbType.Bit)
        scCommand.Parameters.Add("@CompanyID", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderNote", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderDelivery", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderAccountID", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderReady", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderExported", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderHookCount", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderCartonCount", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderSlip", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderLockDateTime", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderLocked", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderUploaded", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderUpdatePackedDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderItemsOrdered", SqlDbType.Decimal)
        scCommand.Parameters.Add("@OrderItemsPicked", SqlDbType.Decimal)
        scCommand.Parameters.Add("@OrderTotal", SqlDbType.Decimal)
        scCommand.Parameters.Add("@CreditInvoiceNum", SqlDbType.VarChar)
        scCommand.Parameters.Add("@CreditNote", SqlDbType.VarChar)
        scCommand.Parameters.Add("@CreditReasonID", SqlDbType.Int)
        scCommand.Parameters.Add("@SalesRepID", SqlDbType.Int)
        scCommand.Parameters.Add("@FreightCompanyID", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderDiscount", SqlDbType.SmallMoney)
        scCommand.Parameters.Add("@OrdersLocationID", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderPrinted", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderExportedDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderSource", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@OrderTotalInc", SqlDbType.Decimal)
        scCommand.Parameters.Add("@OrderCreditID", SqlDbType.Decimal)
        scCommand.Parameters.Add("@OrderFreshCarton", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderFrozenCarton", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderPalletCount", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderIsFromStore", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderCreatedSource", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@OrderIsSync", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderExportedProDoc", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderExportedDateProDoc", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderExportedSalesForce", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderExportedDateSalesForce", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderFirstPrintedDateTime", SqlDbType.DateTime)
        scCommand.Parameters.Add("@SalesForceOrderSFID", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@IsGroupInvoicing", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderMYOBInv", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@OrderRemoteID", SqlDbType.UniqueIdentifier)
        scCommand.Parameters.Add("@OrderCompanyDiscount", SqlDbType.SmallMoney)
        scCommand.Parameters.Add("@OrderPrintedDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderWeightPicked", SqlDbType.Decimal)
        scCommand.Parameters.Add("@OrderPurchaseOrderNo", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@OrderConNoteNo", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@OrderPOAUploaded", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderASNUploaded", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderEmailedDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderUpdatedDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderCurrencyCode", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderExchangeRate", SqlDbType.Decimal)
        scCommand.Parameters.Add("@OrderExchangeRateDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderExchangeRateDealNumber", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderExchangeRateLocked", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderPOReceiveConfirmed", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderProcessed", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderProcessedDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderEmailed", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderASNNumber", SqlDbType.VarChar)
        scCommand.Parameters.Add("@IncotermID", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderEmailNotified", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderEmailNotifiedDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderApplyFreight", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderBuyerCode", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderSupplierCode", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderShipToDCCode", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderVersionNo", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderDeliveryDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@OrderLockMachine", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderLockBy", SqlDbType.VarChar)
        scCommand.Parameters.Add("@PaymentTermID", SqlDbType.Int)
        scCommand.Parameters.Add("@OrderCreditDays", SqlDbType.VarChar)
        scCommand.Parameters.Add("@OrderPickSlipPrinted", SqlDbType.Bit)
        scCommand.Parameters.Add("@OrderPickSlipPrintedDate", SqlDbType.DateTime)
        scCommand.Parameters.Add("@ExternalOrderID", SqlDbType.NVarChar)

        ' The command is returned without being run; the caller owns it, and it stays bound to the
        ' given connection and transaction.
        Return scCommand
    End Function

#End Region

End Class

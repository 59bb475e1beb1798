' Builds the parameterized SQL Server commands that write single Orders rows and whole batches,
' and runs date, customer and text searches that return lists of DbSmsOrder. The single-row update
' and delete commands are created with typed but empty parameters, so values are set for each row
' before execution. The bulk merge and bulk delete commands work against a #Source local temporary
' table, which must already exist on the same connection, and join it to Orders by OrderID. The
' merge reports an action and a source index for each affected row. Search and SearchAsync both go
' through CreateSearch, which collects one condition with its parameters per supplied filter and
' hands them to CreateSelect.
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Friend Class DbSmsOrder

    Implements INotifyPropertyChanged

#Region "CRUD Statements"

    ''' <summary>
    ''' Returns an UPDATE command for one Orders row keyed by OrderID, bound to the given connection
    ''' and transaction. Each parameter is declared with its SQL type but no value, so the caller
    ''' must set every Value before running it. A parameter left with no value makes execution fail,
    ''' so a NULL column needs DBNull.Value.
    ''' </summary>
    Private Shared Function CreateUpdate(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

        ' OrderID appears only in the WHERE clause, so the key itself is never rewritten. An
        ' OrderID with no row affects zero rows rather than raising an error, and only the
        ' affected-row count reveals that.
        Const SQL As String = "UPDATE [Orders]" & vbCrLf &
            "SET [EmployeeID] = @EmployeeID, [OrderedDate] = @OrderedDate, [OrderInstructions] = @OrderInstructions, [OrderPackaged] = @OrderPackaged, [OrderPickup] = @OrderPickup, [OrderCheckoutDate] = @OrderCheckoutDate, [OrderInactive] = @OrderInactive, [OrderNo] = @OrderNo, [OrderHalfPackaged] = @OrderHalfPackaged, [CompanyID] = @CompanyID, [OrderNote] = @OrderNote, [OrderDelivery] = @OrderDelivery, [OrderAccountID] = @OrderAccountID, [OrderReady] = @OrderReady, [OrderExported] = @OrderExported, [OrderHookCount] = @OrderHookCount, [OrderCartonCount] = @OrderCartonCount, [OrderSlip] = @OrderSlip, [OrderLockDateTime] = @OrderLockDateTime, [OrderLocked] = @OrderLocked, [OrderUploaded] = @OrderUploaded, [OrderUpdatePackedDate] = @OrderUpdatePackedDate, [OrderItemsOrdered] = @OrderItemsOrdered, [OrderItemsPicked] = @OrderItemsPicked, [OrderTotal] = @OrderTotal, [CreditInvoiceNum] = @CreditInvoiceNum, [CreditNote] = @CreditNote, [CreditReasonID] = @CreditReasonID, [SalesRepID] = @SalesRepID, [FreightCompanyID] = @FreightCompanyID, [OrderDiscount] = @OrderDiscount, [OrdersLocationID] = @OrdersLocationID, [OrderPrinted] = @OrderPrinted, [OrderExportedDate] = @OrderExportedDate, [OrderSource] = @OrderSource, [OrderTotalInc] = @OrderTotalInc, [OrderCreditID] = @OrderCreditID, [OrderFreshCarton] = @OrderFreshCarton, [OrderFrozenCarton] = @OrderFrozenCarton, [OrderPalletCount] = @OrderPalletCount, [OrderIsFromStore] = @OrderIsFromStore, [OrderCreatedSource] = @OrderCreatedSource, [OrderIsSync] = @OrderIsSync, [OrderExportedProDoc] = @OrderExportedProDoc, [OrderExportedDateProDoc] = @OrderExportedDateProDoc, [OrderExportedSalesForce] = @OrderExportedSalesForce, [OrderExportedDateSalesForce] = @OrderExportedDateSalesForce, [OrderFirstPrintedDateTime] = @OrderFirstPrintedDateTime, [SalesForceOrderSFID] = @SalesForceOrderSFID, [IsGroupInvoicing] = @IsGroupInvoicing, [OrderMYOBInv] = @OrderMYOBInv, [OrderRemoteID] = @OrderRemoteID, [OrderCompanyDiscount] = @OrderCompanyDiscount, [OrderPrintedDate] = @OrderPrintedDate, [OrderWeightPicked] = @OrderWeightPicked, [OrderPurchaseOrderNo] = @OrderPurchaseOrderNo, [OrderConNoteNo] = @OrderConNoteNo, [OrderPOAUploaded] = @OrderPOAUploaded, [OrderASNUploaded] = @OrderASNUploaded, [OrderEmailedDate] = @OrderEmailedDate, [OrderUpdatedDate] = @OrderUpdatedDate, [OrderCurrencyCode] = @OrderCurrencyCode, [OrderExchangeRate] = @OrderExchangeRate, [OrderExchangeRateDate] = @OrderExchangeRateDate, [OrderExchangeRateDealNumber] = @OrderExchangeRateDealNumber, [OrderExchangeRateLocked] = @OrderExchangeRateLocked, [OrderPOReceiveConfirmed] = @OrderPOReceiveConfirmed, [OrderProcessed] = @OrderProcessed, [OrderProcessedDate] = @OrderProcessedDate, [OrderEmailed] = @OrderEmailed, [OrderASNNumber] = @OrderASNNumber, [IncotermID] = @IncotermID, [OrderEmailNotified] = @OrderEmailNotified, [OrderEmailNotifiedDate] = @OrderEmailNotifiedDate, [OrderApplyFreight] = @OrderApplyFreight, [OrderBuyerCode] = @OrderBuyerCode, [OrderSupplierCode] = @OrderSupplierCode, [OrderShipToDCCode] = @OrderShipToDCCode, [OrderVersionNo] = @OrderVersionNo, [OrderDeliveryDate] = @OrderDeliveryDate, [OrderLockMachine] = @OrderLockMachine, [OrderLockBy] = @OrderLockBy, [PaymentTermID] = @PaymentTermID, [OrderCreditDays] = @OrderCreditDays, [OrderPickSlipPrinted] = @OrderPickSlipPrinted, [OrderPickSlipPrintedDate] = @OrderPickSlipPrintedDate, [ExternalOrderID] = @ExternalOrderID" & vbCrLf &
            "WHERE ([OrderID] = @OrderID)"

        ' Passing the transaction here enlists the command in it. If the connection has an open
        ' local transaction, SqlCommand refuses to run unless that same transaction is set, so
        ' stTransaction may be Nothing only when none is open.
        Dim scmdUpdate As New SqlCommand(SQL, scConnection, stTransaction) With {
                .CommandTimeout = DbSmsOrder.SQLTIMEOUT
            }
        ' Names must match the placeholders in SQL exactly. SqlClient binds by name, so the order
        ' of the Add calls does not matter. String parameters get no size, so SqlClient infers it
        ' from each assigned value.
        With scmdUpdate.Parameters
            ' @OrderID is the WHERE key, and its value picks the single row to change.
            .Add("@OrderID", SqlDbType.Int)
            .Add("@EmployeeID", SqlDbType.Int)
            .Add("@OrderedDate", SqlDbType.DateTime)
            .Add("@OrderInstructions", SqlDbType.VarChar)
            .Add("@OrderPackaged", SqlDbType.Bit)
            .Add("@OrderPickup", SqlDbType.Bit)
            .Add("@OrderCheckoutDate", SqlDbType.DateTime)
            .Add("@OrderInactive", SqlDbType.Bit)
            .Add("@OrderNo", SqlDbType.VarChar)
            .Add("@OrderHalfPackaged", SqlDbType.Bit)
            .Add("@CompanyID", SqlDbType.Int)
            .Add("@OrderNote", SqlDbType.VarChar)
            .Add("@OrderDelivery", SqlDbType.Bit)
            .Add("@OrderAccountID", SqlDbType.VarChar)
            .Add("@OrderReady", SqlDbType.Bit)
            .Add("@OrderExported", SqlDbType.Bit)
            .Add("@OrderHookCount", SqlDbType.Int)
            .Add("@OrderCartonCount", SqlDbType.Int)
            .Add("@OrderSlip", SqlDbType.Bit)
            .Add("@OrderLockDateTime", SqlDbType.DateTime)
            .Add("@OrderLocked", SqlDbType.Bit)
            .Add("@OrderUploaded", SqlDbType.Bit)
            .Add("@OrderUpdatePackedDate", SqlDbType.DateTime)
            ' Decimal parameters have no precision or scale set here, so SqlClient derives them
            ' from each assigned value.
            .Add("@OrderItemsOrdered", SqlDbType.Decimal)
            .Add("@OrderItemsPicked", SqlDbType.Decimal)
            .Add("@OrderTotal", SqlDbType.Decimal)
            .Add("@CreditInvoiceNum", SqlDbType.VarChar)
            .Add("@CreditNote", SqlDbType.VarChar)
            .Add("@CreditReasonID", SqlDbType.Int)
            .Add("@SalesRepID", SqlDbType.Int)
            .Add("@FreightCompanyID", SqlDbType.Int)
            ' SmallMoney keeps four decimal places within about plus or minus 214,748, so a
            ' discount outside that range fails when the command runs.
            .Add("@OrderDiscount", SqlDbType.SmallMoney)
            .Add("@OrdersLocationID", SqlDbType.Int)
            .Add("@OrderPrinted", SqlDbType.Bit)
            .Add("@OrderExportedDate", SqlDbType.DateTime)
            .Add("@OrderSource", SqlDbType.NVarChar)
            .Add("@OrderTotalInc", SqlDbType.Decimal)
            .Add("@OrderCreditID", SqlDbType.Decimal)
            .Add("@OrderFreshCarton", SqlDbType.Int)
            .Add("@OrderFrozenCarton", SqlDbType.Int)
            .Add("@OrderPalletCount", SqlDbType.Int)
            .Add("@OrderIsFromStore", SqlDbType.Bit)
            .Add("@OrderCreatedSource", SqlDbType.NVarChar)
            .Add("@OrderIsSync", SqlDbType.Bit)
            .Add("@OrderExportedProDoc", SqlDbType.Bit)
            .Add("@OrderExportedDateProDoc", SqlDbType.DateTime)
            .Add("@OrderExportedSalesForce", SqlDbType.Bit)
            .Add("@OrderExportedDateSalesForce", SqlDbType.DateTime)
            .Add("@OrderFirstPrintedDateTime", SqlDbType.DateTime)
            .Add("@SalesForceOrderSFID", SqlDbType.NVarChar)
            .Add("@IsGroupInvoicing", SqlDbType.Bit)
            .Add("@OrderMYOBInv", SqlDbType.NVarChar)
            ' A UniqueIdentifier parameter expects a Guid value, or DBNull.Value for NULL.
            .Add("@OrderRemoteID", SqlDbType.UniqueIdentifier)
            .Add("@OrderCompanyDiscount", SqlDbType.SmallMoney)
            .Add("@OrderPrintedDate", SqlDbType.DateTime)
            .Add("@OrderWeightPicked", SqlDbType.Decimal)
            .Add("@OrderPurchaseOrderNo", SqlDbType.NVarChar)
            .Add("@OrderConNoteNo", SqlDbType.NVarChar)
            .Add("@OrderPOAUploaded", SqlDbType.Bit)
            .Add("@OrderASNUploaded", SqlDbType.Bit)
            .Add("@OrderEmailedDate", SqlDbType.DateTime)
            .Add("@OrderUpdatedDate", SqlDbType.DateTime)
            .Add("@OrderCurrencyCode", SqlDbType.VarChar)
            .Add("@OrderExchangeRate", SqlDbType.Decimal)
            .Add("@OrderExchangeRateDate", SqlDbType.DateTime)
            .Add("@OrderExchangeRateDealNumber", SqlDbType.VarChar)
            .Add("@OrderExchangeRateLocked", SqlDbType.Bit)
            .Add("@OrderPOReceiveConfirmed", SqlDbType.Bit)
            .Add("@OrderProcessed", SqlDbType.Bit)
            .Add("@OrderProcessedDate", SqlDbType.DateTime)
            .Add("@OrderEmailed", SqlDbType.Bit)
            .Add("@OrderASNNumber", SqlDbType.VarChar)
            .Add("@IncotermID", SqlDbType.Int)
            .Add("@OrderEmailNotified", SqlDbType.Bit)
            .Add("@OrderEmailNotifiedDate", SqlDbType.DateTime)
            .Add("@OrderApplyFreight", SqlDbType.Bit)
            .Add("@OrderBuyerCode", SqlDbType.VarChar)
            .Add("@OrderSupplierCode", SqlDbType.VarChar)
            .Add("@OrderShipToDCCode", SqlDbType.VarChar)
            .Add("@OrderVersionNo", SqlDbType.VarChar)
            .Add("@OrderDeliveryDate", SqlDbType.DateTime)
            .Add("@OrderLockMachine", SqlDbType.VarChar)
            .Add("@OrderLockBy", SqlDbType.VarChar)
            .Add("@PaymentTermID", SqlDbType.Int)
            .Add("@OrderCreditDays", SqlDbType.VarChar)
            .Add("@OrderPickSlipPrinted", SqlDbType.Bit)
            .Add("@OrderPickSlipPrintedDate", SqlDbType.DateTime)
            .Add("@ExternalOrderID", SqlDbType.NVarChar)
        End With
        ' The command is returned undisposed, so the caller owns it and must dispose it.
        Return scmdUpdate

    End Function

    Private Shared Function CreateDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

        ' Deleting an OrderID that has no row affects zero rows and raises no error.
        Const SQL As String = "DELETE FROM [Orders]" & vbCrLf &
            "WHERE [OrderID] = @OrderID"

        Dim scmdDelete As New SqlCommand(SQL, scConnection, stTransaction) With {
                .CommandTimeout = DbSmsOrder.SQLTIMEOUT
            }
        scmdDelete.Parameters.Add("@OrderID", SqlDbType.Int)
        Return scmdDelete

    End Function

    ''' <summary>
    ''' Builds one MERGE batch that syncs Orders with #Source, including only the branches the three
    ''' flags ask for, and ends by selecting what happened to each row. The SQL refers to every one
    ''' of these columns, so #Source must hold all of them: OrderID, __RecordIndex__, the column
    ''' named by BULK_MERGE_MODIFIED_FLAG_FIELD, every data column and each partition field.
    ''' </summary>
    Private Shared Function CreateBulkMerge(ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal astrPartitionFields As String(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

        ' vbNullString is Nothing, and += concatenation treats it as an empty string, so the first
        ' append starts the batch.
        Dim strSQL As String = vbNullString
        ' OUTPUT INTO needs a target, so @Output first collects one row per inserted, updated or
        ' deleted target row, and the final SELECT then returns those rows.
        strSQL += "DECLARE @Output TABLE([OrderID] INT, [__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbCrLf
        strSQL += "MERGE INTO [Orders] AS d" & vbCrLf
        strSQL += "USING [#Source] AS s" & vbCrLf
        ' Plain equality is never true for NULL, so a row matches when both OrderIDs are equal or
        ' both are NULL. A source row with NULL OrderID therefore counts as matched to any target
        ' row with NULL OrderID. It counts as unmatched, and is inserted, only when no such target
        ' row exists.
        strSQL += "ON (((d.[OrderID] IS NOT NULL AND s.[OrderID] IS NOT NULL AND d.[OrderID] = s.[OrderID]) OR (d.[OrderID] IS NULL AND s.[OrderID] IS NULL)))" & vbCrLf
        ' Partition fields narrow the match further. With fields Region and Site, the ON clause
        ' gains AND (d.[Region] = s.[Region]) AND (d.[Site] = s.[Site]), so a row with the same
        ' OrderID but a different partition value counts as not matched.
        If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
            strSQL += "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray()) & ")" & vbCrLf
        End If
        ' Inserts each source row that has no target match. OrderID is not in the column list, so
        ' #Source's OrderID is never written, and the OUTPUT clause reports the key the stored row
        ' ends up with.
        If blnInsert Then
            strSQL += "WHEN NOT MATCHED BY TARGET" & vbCrLf
            strSQL += "    THEN INSERT ([EmployeeID], [OrderedDate], [OrderInstructions], [OrderPackaged], [OrderPickup], [OrderCheckoutDate], [OrderInactive], [OrderNo], [OrderHalfPackaged], [CompanyID], [OrderNote], [OrderDelivery], [OrderAccountID], [OrderReady], [OrderExported], [OrderHookCount], [OrderCartonCount], [OrderSlip], [OrderLockDateTime], [OrderLocked], [OrderUploaded], [OrderUpdatePackedDate], [OrderItemsOrdered], [OrderItemsPicked], [OrderTotal], [CreditInvoiceNum], [CreditNote], [CreditReasonID], [SalesRepID], [FreightCompanyID], [OrderDiscount], [OrdersLocationID], [OrderPrinted], [OrderExportedDate], [OrderSource], [OrderTotalInc], [OrderCreditID], [OrderFreshCarton], [OrderFrozenCarton], [OrderPalletCount], [OrderIsFromStore], [OrderCreatedSource], [OrderIsSync], [OrderExportedProDoc], [OrderExportedDateProDoc], [OrderExportedSalesForce], [OrderExportedDateSalesForce], [OrderFirstPrintedDateTime], [SalesForceOrderSFID], [IsGroupInvoicing], [OrderMYOBInv], [OrderRemoteID], [OrderCompanyDiscount], [OrderPrintedDate], [OrderWeightPicked], [OrderPurchaseOrderNo], [OrderConNoteNo], [OrderPOAUploaded], [OrderASNUploaded], [OrderEmailedDate], [OrderUpdatedDate], [OrderCurrencyCode], [OrderExchangeRate], [OrderExchangeRateDate], [OrderExchangeRateDealNumber], [OrderExchangeRateLocked], [OrderPOReceiveConfirmed], [OrderProcessed], [OrderProcessedDate], [OrderEmailed], [OrderASNNumber], [IncotermID], [OrderEmailNotified], [OrderEmailNotifiedDate], [OrderApplyFreight], [OrderBuyerCode], [OrderSupplierCode], [OrderShipToDCCode], [OrderVersionNo], [OrderDeliveryDate], [OrderLockMachine], [OrderLockBy], [PaymentTermID], [OrderCreditDays], [OrderPickSlipPrinted], [OrderPickSlipPrintedDate], [ExternalOrderID])" & vbCrLf
            strSQL += "    VALUES (s.[EmployeeID], s.[OrderedDate], s.[OrderInstructions], s.[OrderPackaged], s.[OrderPickup], s.[OrderCheckoutDate], s.[OrderInactive], s.[OrderNo], s.[OrderHalfPackaged], s.[CompanyID], s.[OrderNote], s.[OrderDelivery], s.[OrderAccountID], s.[OrderReady], s.[OrderExported], s.[OrderHookCount], s.[OrderCartonCount], s.[OrderSlip], s.[OrderLockDateTime], s.[OrderLocked], s.[OrderUploaded], s.[OrderUpdatePackedDate], s.[OrderItemsOrdered], s.[OrderItemsPicked], s.[OrderTotal], s.[CreditInvoiceNum], s.[CreditNote], s.[CreditReasonID], s.[SalesRepID], s.[FreightCompanyID], s.[OrderDiscount], s.[OrdersLocationID], s.[OrderPrinted], s.[OrderExportedDate], s.[OrderSource], s.[OrderTotalInc], s.[OrderCreditID], s.[OrderFreshCarton], s.[OrderFrozenCarton], s.[OrderPalletCount], s.[OrderIsFromStore], s.[OrderCreatedSource], s.[OrderIsSync], s.[OrderExportedProDoc], s.[OrderExportedDateProDoc], s.[OrderExportedSalesForce], s.[OrderExportedDateSalesForce], s.[OrderFirstPrintedDateTime], s.[SalesForceOrderSFID], s.[IsGroupInvoicing], s.[OrderMYOBInv], s.[OrderRemoteID], s.[OrderCompanyDiscount], s.[OrderPrintedDate], s.[OrderWeightPicked], s.[OrderPurchaseOrderNo], s.[OrderConNoteNo], s.[OrderPOAUploaded], s.[OrderASNUploaded], s.[OrderEmailedDate], s.[OrderUpdatedDate], s.[OrderCurrencyCode], s.[OrderExchangeRate], s.[OrderExchangeRateDate], s.[OrderExchangeRateDealNumber], s.[OrderExchangeRateLocked], s.[OrderPOReceiveConfirmed], s.[OrderProcessed], s.[OrderProcessedDate], s.[OrderEmailed], s.[OrderASNNumber], s.[IncotermID], s.[OrderEmailNotified], s.[OrderEmailNotifiedDate], s.[OrderApplyFreight], s.[OrderBuyerCode], s.[OrderSupplierCode], s.[OrderShipToDCCode], s.[OrderVersionNo], s.[OrderDeliveryDate], s.[OrderLockMachine], s.[OrderLockBy], s.[PaymentTermID], s.[OrderCreditDays], s.[OrderPickSlipPrinted], s.[OrderPickSlipPrintedDate], s.[ExternalOrderID])" & vbCrLf
        End If
        ' Deletes target rows that no source row matches. With partition fields, only target rows
        ' whose partition columns equal the matching parameters are deleted, which confines the
        ' removal to one partition.
        If blnDelete Then
            If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
                ' Each parameter name is "@" plus the raw field name, and this method adds no
                ' parameters. The caller must therefore add one per partition field, for example
                ' @Region, holding the partition's value, before executing.
                strSQL += "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray()) & ")" & vbCrLf
            Else
                ' With no partition fields, every Orders row absent from #Source is deleted, so a
                ' #Source holding only part of the data would remove the rest of the table.
                strSQL += "WHEN NOT MATCHED BY SOURCE" & vbCrLf
            End If
            strSQL += "    THEN DELETE" & vbCrLf
        End If
        ' Only matched rows whose flag column equals 1 are rewritten. Matched rows with 0 or NULL
        ' stay untouched and produce no @Output row.
        If blnUpdate Then
            ' EscapeSqlName brackets the flag column name, so a name with spaces or a reserved
            ' word still parses.
            strSQL += "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbCrLf
            ' Every data column is overwritten from the source, changed or not, so a flagged
            ' #Source row must carry the full current values and not just the edited fields.
            strSQL += "    THEN UPDATE SET d.[EmployeeID] = s.[EmployeeID], d.[OrderedDate] = s.[OrderedDate], d.[OrderInstructions] = s.[OrderInstructions], d.[OrderPackaged] = s.[OrderPackaged], d.[OrderPickup] = s.[OrderPickup], d.[OrderCheckoutDate] = s.[OrderCheckoutDate], d.[OrderInactive] = s.[OrderInactive], d.[OrderNo] = s.[OrderNo], d.[OrderHalfPackaged] = s.[OrderHalfPackaged], d.[CompanyID] = s.[CompanyID], d.[OrderNote] = s.[OrderNote], d.[OrderDelivery] = s.[OrderDelivery], d.[OrderAccountID] = s.[OrderAccountID], d.[OrderReady] = s.[OrderReady], d.[OrderExported] = s.[OrderExported], d.[OrderHookCount] = s.[OrderHookCount], d.[OrderCartonCount] = s.[OrderCartonCount], d.[OrderSlip] = s.[OrderSlip], d.[OrderLockDateTime] = s.[OrderLockDateTime], d.[OrderLocked] = s.[OrderLocked], d.[OrderUploaded] = s.[OrderUploaded], d.[OrderUpdatePackedDate] = s.[OrderUpdatePackedDate], d.[OrderItemsOrdered] = s.[OrderItemsOrdered], d.[OrderItemsPicked] = s.[OrderItemsPicked], d.[OrderTotal] = s.[OrderTotal], d.[CreditInvoiceNum] = s.[CreditInvoiceNum], d.[CreditNote] = s.[CreditNote], d.[CreditReasonID] = s.[CreditReasonID], d.[SalesRepID] = s.[SalesRepID], d.[FreightCompanyID] = s.[FreightCompanyID], d.[OrderDiscount] = s.[OrderDiscount], d.[OrdersLocationID] = s.[OrdersLocationID], d.[OrderPrinted] = s.[OrderPrinted], d.[OrderExportedDate] = s.[OrderExportedDate], d.[OrderSource] = s.[OrderSource], d.[OrderTotalInc] = s.[OrderTotalInc], d.[OrderCreditID] = s.[OrderCreditID], d.[OrderFreshCarton] = s.[OrderFreshCarton], d.[OrderFrozenCarton] = s.[OrderFrozenCarton], d.[OrderPalletCount] = s.[OrderPalletCount], d.[OrderIsFromStore] = s.[OrderIsFromStore], d.[OrderCreatedSource] = s.[OrderCreatedSource], d.[OrderIsSync] = s.[OrderIsSync], d.[OrderExportedProDoc] = s.[OrderExportedProDoc], d.[OrderExportedDateProDoc] = s.[OrderExportedDateProDoc], d.[OrderExportedSalesForce] = s.[OrderExportedSalesForce], d.[OrderExportedDateSalesForce] = s.[OrderExportedDateSalesForce], d.[OrderFirstPrintedDateTime] = s.[OrderFirstPrintedDateTime], d.[SalesForceOrderSFID] = s.[SalesForceOrderSFID], d.[IsGroupInvoicing] = s.[IsGroupInvoicing], d.[OrderMYOBInv] = s.[OrderMYOBInv], d.[OrderRemoteID] = s.[OrderRemoteID], d.[OrderCompanyDiscount] = s.[OrderCompanyDiscount], d.[OrderPrintedDate] = s.[OrderPrintedDate], d.[OrderWeightPicked] = s.[OrderWeightPicked], d.[OrderPurchaseOrderNo] = s.[OrderPurchaseOrderNo], d.[OrderConNoteNo] = s.[OrderConNoteNo], d.[OrderPOAUploaded] = s.[OrderPOAUploaded], d.[OrderASNUploaded] = s.[OrderASNUploaded], d.[OrderEmailedDate] = s.[OrderEmailedDate], d.[OrderUpdatedDate] = s.[OrderUpdatedDate], d.[OrderCurrencyCode] = s.[OrderCurrencyCode], d.[OrderExchangeRate] = s.[OrderExchangeRate], d.[OrderExchangeRateDate] = s.[OrderExchangeRateDate], d.[OrderExchangeRateDealNumber] = s.[OrderExchangeRateDealNumber], d.[OrderExchangeRateLocked] = s.[OrderExchangeRateLocked], d.[OrderPOReceiveConfirmed] = s.[OrderPOReceiveConfirmed], d.[OrderProcessed] = s.[OrderProcessed], d.[OrderProcessedDate] = s.[OrderProcessedDate], d.[OrderEmailed] = s.[OrderEmailed], d.[OrderASNNumber] = s.[OrderASNNumber], d.[IncotermID] = s.[IncotermID], d.[OrderEmailNotified] = s.[OrderEmailNotified], d.[OrderEmailNotifiedDate] = s.[OrderEmailNotifiedDate], d.[OrderApplyFreight] = s.[OrderApplyFreight], d.[OrderBuyerCode] = s.[OrderBuyerCode], d.[OrderSupplierCode] = s.[OrderSupplierCode], d.[OrderShipToDCCode] = s.[OrderShipToDCCode], d.[OrderVersionNo] = s.[OrderVersionNo], d.[OrderDeliveryDate] = s.[OrderDeliveryDate], d.[OrderLockMachine] = s.[OrderLockMachine], d.[OrderLockBy] = s.[OrderLockBy], d.[PaymentTermID] = s.[PaymentTermID], d.[OrderCreditDays] = s.[OrderCreditDays], d.[OrderPickSlipPrinted] = s.[OrderPickSlipPrinted], d.[OrderPickSlipPrintedDate] = s.[OrderPickSlipPrintedDate], d.[ExternalOrderID] = s.[ExternalOrderID]" & vbCrLf
        End If
        ' $action yields INSERT, UPDATE or DELETE for each row. For a deleted row,
        ' INSERTED.[OrderID] and s.[__RecordIndex__] are NULL, because there is no inserted row
        ' and no source row. For inserts and updates, the record index ties the output row to the
        ' source row that caused it.
        strSQL += "OUTPUT INSERTED.[OrderID], $action, s.[__RecordIndex__] INTO @Output;" & vbCrLf
        ' This result set is the only per-row feedback, so it must be read with ExecuteReader or a
        ' data adapter. ExecuteNonQuery would run the merge but discard these rows.
        strSQL += "SELECT * FROM @Output"

        ' SQLTIMEOUT applies to the whole batch, including the MERGE and the final SELECT, and the
        ' caller executes and disposes the returned command.
        Return New SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = DbSmsOrder.SQLTIMEOUT
        }

    End Function

    ''' <summary>
    ''' Deletes every Orders row whose OrderID matches a #Source row, using the same NULL-aware
    ''' match as the merge but with no partition or modified-flag filter. #Source rows with no
    ''' target match are ignored and raise no error.
    ''' </summary>
    Private Shared Function CreateBulkDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

        Dim strSQL As String = vbNullString
        strSQL += "DELETE d" & vbCrLf
        strSQL += "FROM [Orders] d" & vbCrLf
        strSQL += "INNER JOIN [#Source] s ON (((d.[OrderID] IS NOT NULL AND s.[OrderID] IS NOT NULL AND d.[OrderID] = s.[OrderID]) OR (d.[OrderID] IS NULL AND s.[OrderID] IS NULL)))"

        Return New SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = DbSmsOrder.SQLTIMEOUT
        }

    End Function

    ''' <summary>
    ''' A Nothing name throws NullReferenceException from Replace, so callers must pass a real field
    ''' name.
    ''' </summary>
    Private Shared Function EscapeSqlName(ByVal strName As String) As String

        ' Doubling each closing bracket keeps it from ending the identifier early: a]b becomes
        ' [a]]b].
        Return "[" & strName.Replace("]", "]]") & "]"

    End Function

#End Region

    ''' <summary>
    ''' Runs the search synchronously and returns the list that LoadFromCommandList builds from the
    ''' command. Each filter argument that is Nothing adds no condition, so passing all filters as
    ''' Nothing adds none at all.
    ''' </summary>
    Public Shared Function Search(ByVal dOrderedDate As Date?, ByVal dCheckoutDate As Date?, ByVal intCustomerID As Integer?, ByVal strOrderNotes As String, ByVal strOrderSource As String, ByVal strOrderCreationSource As String, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As List(Of DbSmsOrder)
        ' The Using block disposes the command after loading, including when loading throws.
        Using scmdSelect As SqlCommand = CreateSearch(dOrderedDate, dCheckoutDate, intCustomerID, strOrderNotes, strOrderSource, strOrderCreationSource, scConnection, stTransaction)
            Return LoadFromCommandList(scmdSelect)
        End Using
    End Function

    ''' <summary>
    ''' Same filters as Search, read asynchronously.
    ''' </summary>
    Public Shared Async Function SearchAsync(ByVal dOrderedDate As Date?, ByVal dCheckoutDate As Date?, ByVal intCustomerID As Integer?, ByVal strOrderNotes As String, ByVal strOrderSource As String, ByVal strOrderCreationSource As String, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsOrder))
        ' The command stays alive until the awaited load completes, because the Using block ends
        ' only after Await returns.
        Using scmdSelect As SqlCommand = CreateSearch(dOrderedDate, dCheckoutDate, intCustomerID, strOrderNotes, strOrderSource, strOrderCreationSource, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scmdSelect)
        End Using
    End Function

    ''' <summary>
    ''' Turns each supplied filter into one WHERE fragment plus the parameters it names, then passes
    ''' both arrays to CreateSelect with Nothing as the third argument.
    ''' </summary>
    Private Shared Function CreateSearch(ByVal dOrderedDate As Date?, ByVal dCheckoutDate As Date?, ByVal intCustomerID As Integer?, ByVal strOrderNotes As String, ByVal strOrderSource As String, ByVal strOrderCreationSource As String, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

        Dim astrWhere As New List(Of String)()
        Dim aprmParameters As New List(Of SqlParameter)()

        ' A date filter matches the whole calendar day. The time part is dropped, and the range
        ' runs from that midnight up to, but not including, the next one. So an argument at 15:30
        ' still matches orders at 00:00 and 23:59 that day, and none at the next midnight.
        If (dOrderedDate.HasValue) Then
            astrWhere.Add("[OrderedDate] >= @OrderedDateFrom AND [OrderedDate] < @OrderedDateTo")
            aprmParameters.Add(CreateParam("@OrderedDateFrom", SqlDbType.DateTime2, dOrderedDate.Value.Date))
            ' AddDays(1) on the last day .NET can represent throws ArgumentOutOfRangeException, so
            ' the maximum Date cannot be used as a filter.
            aprmParameters.Add(CreateParam("@OrderedDateTo", SqlDbType.DateTime2, dOrderedDate.Value.Date.AddDays(1)))
        End If
        ' This is the same whole-day range, applied to the checkout date with its own parameter
        ' names, so both date filters can be combined.
        If (dCheckoutDate.HasValue) Then
            astrWhere.Add("[OrderCheckoutDate] >= @CheckoutDateFrom AND [OrderCheckoutDate] < @CheckoutDateTo")
            aprmParameters.Add(CreateParam("@CheckoutDateFrom", SqlDbType.DateTime2, dCheckoutDate.Value.Date))
            aprmParameters.Add(CreateParam("@CheckoutDateTo", SqlDbType.DateTime2, dCheckoutDate.Value.Date.AddDays(1)))
        End If

        ' The customer argument is compared exactly with the CompanyID column.
        If intCustomerID.HasValue Then
            astrWhere.Add("[CompanyID] = @CompanyID")
            aprmParameters.Add(CreateParam("@CompanyID", SqlDbType.Int, intCustomerID.Value))
        End If

        ' Text filters use Nothing, not an empty string, to mean no filter. An empty string
        ' becomes the pattern %%, which matches every non-NULL note but no row whose note is NULL.
        If strOrderNotes IsNot Nothing Then
            astrWhere.Add("[OrderNote] LIKE @OrderNotes ESCAPE '\'")
            ' Escaping turns the input into a literal substring search. Backslash is doubled
            ' first, so the backslashes added for %, _, [ and ] are not doubled again. For
            ' example, 50%_off becomes %50\%\_off%, which matches only notes containing that exact
            ' text.
            aprmParameters.Add(CreateParam("@OrderNotes", SqlDbType.NVarChar, "%" & strOrderNotes.Replace("\", "\\").Replace("%", "\%").Replace("_", "\_").Replace("[", "\[").Replace("]", "\]") & "%"))
        End If

        If strOrderSource IsNot Nothing Then
            astrWhere.Add("[OrderSource] LIKE @OrderSource ESCAPE '\'")
            ' This is the same literal substring match as the note filter, applied to OrderSource.
            aprmParameters.Add(CreateParam("@OrderSource", SqlDbType.NVarChar, "%" & strOrderSource.Replace("\", "\\").Replace("%", "\%").Replace("_", "\_").Replace("[", "\[").Replace("]", "\]") & "%"))
        End If

        If strOrderCreationSource IsNot Nothing Then
            astrWhere.Add("[OrderCreatedSource] LIKE @OrderCreatedSource ESCAPE '\'")
            ' The parameter is named after the column, @OrderCreatedSource, not after the
            ' argument, and its pattern is escaped the same way.
            aprmParameters.Add(CreateParam("@OrderCreatedSource", SqlDbType.NVarChar, "%" & strOrderCreationSource.Replace("\", "\\").Replace("%", "\%").Replace("_", "\_").Replace("[", "\[").Replace("]", "\]") & "%"))
        End If

        ' Each filter was added to both lists together, so every condition has its parameters.
        ' The caller disposes the command after the rows are loaded. The connection stays open for
        ' the caller.
        Return CreateSelect(astrWhere.ToArray(), aprmParameters.ToArray(), Nothing, scConnection, stTransaction)

    End Function

End Class

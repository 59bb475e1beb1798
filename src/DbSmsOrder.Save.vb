' Saves DbSmsOrder records to SQL Server, either one at a time through insert, update and delete
' commands or in bulk through a #Source temp table. The single-record Save picks an insert when
' the object is new and an update when it is dirty, then clears both flags. The bulk paths create
' the temp table, fill it, run a merge or delete against it, and drop the table in a Finally
' block. Every method takes an optional transaction and passes it to each command and bulk copy it
' creates.
Imports System.Data.SqlClient
Imports System.ComponentModel

Partial Friend Class DbSmsOrder
    Implements INotifyPropertyChanged

#Region " Set... "

    ''' <summary>
    ''' Writes each field into the row by ordinal position, columns 0 through 88, so the target
    ''' table's columns must be in exactly this order; a new field needs a column at the matching
    ''' index. Fields that can hold Nothing are turned into DBNull.Value so the DataRow stores a
    ''' database null; columns 0 to 9, 11 and 12 are written as they are.
    ''' </summary>
    Protected Sub SetRowMerge(drRow As DataRow)
        drRow(0) = m_intOrderID
        drRow(1) = m_intEmployeeID
        drRow(2) = m_dOrderedDate
        drRow(3) = m_strOrderInstructions
        drRow(4) = m_blnOrderPackaged
        drRow(5) = m_blnOrderPickup
        drRow(6) = m_dOrderCheckoutDate
        drRow(7) = m_blnOrderInactive
        drRow(8) = m_strOrderNo
        drRow(9) = m_blnOrderHalfPackaged
        ' The three-argument If checks for a value first, so a company ID with no value becomes
        ' DBNull.Value instead of Nothing.
        drRow(10) = If(m_intCompanyID IsNot Nothing, m_intCompanyID, DBNull.Value)
        drRow(11) = m_strOrderNote
        drRow(12) = m_blnOrderDelivery
        ' The two-argument If returns the string unless it is Nothing, so only Nothing becomes
        ' DBNull.Value.
        drRow(13) = If(m_strOrderAccountID, DBNull.Value)
        drRow(14) = If(m_blnOrderReady IsNot Nothing, m_blnOrderReady, DBNull.Value)
        drRow(15) = If(m_blnOrderExported IsNot Nothing, m_blnOrderExported, DBNull.Value)
        drRow(16) = If(m_intOrderHookCount IsNot Nothing, m_intOrderHookCount, DBNull.Value)
        drRow(17) = If(m_intOrderCartonCount IsNot Nothing, m_intOrderCartonCount, DBNull.Value)
        drRow(18) = If(m_blnOrderSlip IsNot Nothing, m_blnOrderSlip, DBNull.Value)
        drRow(19) = If(m_dOrderLockDateTime IsNot Nothing, m_dOrderLockDateTime, DBNull.Value)
        drRow(20) = If(m_blnOrderLocked IsNot Nothing, m_blnOrderLocked, DBNull.Value)
        drRow(21) = If(m_blnOrderUploaded IsNot Nothing, m_blnOrderUploaded, DBNull.Value)
        drRow(22) = If(m_dOrderUpdatePackedDate IsNot Nothing, m_dOrderUpdatePackedDate, DBNull.Value)
        drRow(23) = If(m_decOrderItemsOrdered IsNot Nothing, m_decOrderItemsOrdered, DBNull.Value)
        drRow(24) = If(m_decOrderItemsPicked IsNot Nothing, m_decOrderItemsPicked, DBNull.Value)
        drRow(25) = If(m_decOrderTotal IsNot Nothing, m_decOrderTotal, DBNull.Value)
        drRow(26) = If(m_strCreditInvoiceNum, DBNull.Value)
        drRow(27) = If(m_strCreditNote, DBNull.Value)
        drRow(28) = If(m_intCreditReasonID IsNot Nothing, m_intCreditReasonID, DBNull.Value)
        drRow(29) = If(m_intSalesRepID IsNot Nothing, m_intSalesRepID, DBNull.Value)
        drRow(30) = If(m_intFreightCompanyID IsNot Nothing, m_intFreightCompanyID, DBNull.Value)
        drRow(31) = If(m_decOrderDiscount IsNot Nothing, m_decOrderDiscount, DBNull.Value)
        drRow(32) = If(m_intOrdersLocationID IsNot Nothing, m_intOrdersLocationID, DBNull.Value)
        drRow(33) = If(m_blnOrderPrinted IsNot Nothing, m_blnOrderPrinted, DBNull.Value)
        drRow(34) = If(m_dOrderExportedDate IsNot Nothing, m_dOrderExportedDate, DBNull.Value)
        drRow(35) = If(m_strOrderSource, DBNull.Value)
        drRow(36) = If(m_decOrderTotalInc IsNot Nothing, m_decOrderTotalInc, DBNull.Value)
        drRow(37) = If(m_decOrderCreditID IsNot Nothing, m_decOrderCreditID, DBNull.Value)
        drRow(38) = If(m_intOrderFreshCarton IsNot Nothing, m_intOrderFreshCarton, DBNull.Value)
        drRow(39) = If(m_intOrderFrozenCarton IsNot Nothing, m_intOrderFrozenCarton, DBNull.Value)
        drRow(40) = If(m_intOrderPalletCount IsNot Nothing, m_intOrderPalletCount, DBNull.Value)
        drRow(41) = If(m_blnOrderIsFromStore IsNot Nothing, m_blnOrderIsFromStore, DBNull.Value)
        drRow(42) = If(m_strOrderCreatedSource, DBNull.Value)
        drRow(43) = If(m_blnOrderIsSync IsNot Nothing, m_blnOrderIsSync, DBNull.Value)
        drRow(44) = If(m_blnOrderExportedProDoc IsNot Nothing, m_blnOrderExportedProDoc, DBNull.Value)
        drRow(45) = If(m_dOrderExportedDateProDoc IsNot Nothing, m_dOrderExportedDateProDoc, DBNull.Value)
        drRow(46) = If(m_blnOrderExportedSalesForce IsNot Nothing, m_blnOrderExportedSalesForce, DBNull.Value)
        drRow(47) = If(m_dOrderExportedDateSalesForce IsNot Nothing, m_dOrderExportedDateSalesForce, DBNull.Value)
        drRow(48) = If(m_dOrderFirstPrintedDateTime IsNot Nothing, m_dOrderFirstPrintedDateTime, DBNull.Value)
        drRow(49) = If(m_strSalesForceOrderSFID, DBNull.Value)
        drRow(50) = If(m_blnIsGroupInvoicing IsNot Nothing, m_blnIsGroupInvoicing, DBNull.Value)
        drRow(51) = If(m_strOrderMYOBInv, DBNull.Value)
        drRow(52) = If(m_gOrderRemoteID IsNot Nothing, m_gOrderRemoteID, DBNull.Value)
        drRow(53) = If(m_decOrderCompanyDiscount IsNot Nothing, m_decOrderCompanyDiscount, DBNull.Value)
        drRow(54) = If(m_dOrderPrintedDate IsNot Nothing, m_dOrderPrintedDate, DBNull.Value)
        drRow(55) = If(m_decOrderWeightPicked IsNot Nothing, m_decOrderWeightPicked, DBNull.Value)
        drRow(56) = If(m_strOrderPurchaseOrderNo, DBNull.Value)
        drRow(57) = If(m_strOrderConNoteNo, DBNull.Value)
        drRow(58) = If(m_blnOrderPOAUploaded IsNot Nothing, m_blnOrderPOAUploaded, DBNull.Value)
        drRow(59) = If(m_blnOrderASNUploaded IsNot Nothing, m_blnOrderASNUploaded, DBNull.Value)
        drRow(60) = If(m_dOrderEmailedDate IsNot Nothing, m_dOrderEmailedDate, DBNull.Value)
        drRow(61) = If(m_dOrderUpdatedDate IsNot Nothing, m_dOrderUpdatedDate, DBNull.Value)
        drRow(62) = If(m_strOrderCurrencyCode, DBNull.Value)
        drRow(63) = If(m_decOrderExchangeRate IsNot Nothing, m_decOrderExchangeRate, DBNull.Value)
        drRow(64) = If(m_dOrderExchangeRateDate IsNot Nothing, m_dOrderExchangeRateDate, DBNull.Value)
        drRow(65) = If(m_strOrderExchangeRateDealNumber, DBNull.Value)
        drRow(66) = If(m_blnOrderExchangeRateLocked IsNot Nothing, m_blnOrderExchangeRateLocked, DBNull.Value)
        drRow(67) = If(m_blnOrderPOReceiveConfirmed IsNot Nothing, m_blnOrderPOReceiveConfirmed, DBNull.Value)
        drRow(68) = If(m_blnOrderProcessed IsNot Nothing, m_blnOrderProcessed, DBNull.Value)
        drRow(69) = If(m_dOrderProcessedDate IsNot Nothing, m_dOrderProcessedDate, DBNull.Value)
        drRow(70) = If(m_blnOrderEmailed IsNot Nothing, m_blnOrderEmailed, DBNull.Value)
        drRow(71) = If(m_strOrderASNNumber, DBNull.Value)
        drRow(72) = If(m_intIncotermID IsNot Nothing, m_intIncotermID, DBNull.Value)
        drRow(73) = If(m_blnOrderEmailNotified IsNot Nothing, m_blnOrderEmailNotified, DBNull.Value)
        drRow(74) = If(m_dOrderEmailNotifiedDate IsNot Nothing, m_dOrderEmailNotifiedDate, DBNull.Value)
        drRow(75) = If(m_blnOrderApplyFreight IsNot Nothing, m_blnOrderApplyFreight, DBNull.Value)
        drRow(76) = If(m_strOrderBuyerCode, DBNull.Value)
        drRow(77) = If(m_strOrderSupplierCode, DBNull.Value)
        drRow(78) = If(m_strOrderShipToDCCode, DBNull.Value)
        drRow(79) = If(m_strOrderVersionNo, DBNull.Value)
        drRow(80) = If(m_dOrderDeliveryDate IsNot Nothing, m_dOrderDeliveryDate, DBNull.Value)
        drRow(81) = If(m_strOrderLockMachine, DBNull.Value)
        drRow(82) = If(m_strOrderLockBy, DBNull.Value)
        drRow(83) = If(m_intPaymentTermID IsNot Nothing, m_intPaymentTermID, DBNull.Value)
        drRow(84) = If(m_strOrderCreditDays, DBNull.Value)
        drRow(85) = If(m_blnOrderPickSlipPrinted IsNot Nothing, m_blnOrderPickSlipPrinted, DBNull.Value)
        drRow(86) = If(m_dOrderPickSlipPrintedDate IsNot Nothing, m_dOrderPickSlipPrintedDate, DBNull.Value)
        drRow(87) = If(m_strExternalOrderID, DBNull.Value)
        ' The last column carries the dirty flag itself, so each uploaded row records whether the
        ' object had unsaved changes.
        drRow(88) = m_blnIsDirty
    End Sub

    ''' <summary>
    ''' Only column 0 is filled, because the bulk delete needs nothing but the OrderID key of each
    ''' record.
    ''' </summary>
    Protected Sub SetRowDelete(drRow As DataRow)
        drRow(0) = m_intOrderID
    End Sub

#End Region

#Region " GetCount ... "

    ''' <summary>
    ''' Both the filter and parameter arguments are Nothing, so the count covers the whole table;
    ''' the scalar result is converted to Integer.
    ''' </summary>
    Public Shared Function [GetCount](scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        Using scmCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CType(LoadFromScalar(scmCommand), Integer)
        End Using
    End Function

#End Region

#Region " Load... "

    ''' <summary>
    ''' No filter and no parameters are passed, so every row is loaded into the returned list.
    ''' </summary>
    Public Shared Function [LoadAll](scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbSmsOrder)
        Using scmCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scmCommand)
        End Using
    End Function

    Public Shared Function [LoadByID](intOrderID As Integer, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbSmsOrder
        ' The filter text refers to @OrderID, and the matching Int parameter is passed in the same
        ' call, so the ID is never put into the SQL text.
        Using scmCommand As SqlCommand = CreateSelect(New String() {"[OrderID] = @OrderID"}, New SqlParameter() {CreateParam("@OrderID", SqlDbType.Int, intOrderID)}, Nothing, scConnection, stTransaction)
            Return LoadFromCommand(scmCommand)
        End Using
    End Function

#End Region

#Region " Save... "

    ''' <summary>
    ''' A record that is neither new nor dirty sends nothing to the server. The flags are cleared
    ''' only after the command runs without an exception, so a failed insert leaves the object new
    ''' and a retry will insert again.
    ''' </summary>
    Public Sub Save(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        If m_blnIsNew Then
            Using scmCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scmCommand)
                ' The first value the insert returns is taken as the new key and assigned through
                ' the OrderID property rather than the field.
                OrderID = CInt(scmCommand.ExecuteScalar)
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using scmCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scmCommand)
                scmCommand.ExecuteNonQuery()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Sub

    ''' <summary>
    ''' A record that is still new has no row to remove, so nothing is sent. The IsNew and IsDirty
    ''' flags are left as they are after the delete.
    ''' </summary>
    Public Sub Delete(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        If Not m_blnIsNew Then
            Using scmCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scmCommand)
                scmCommand.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Only new or dirty records are uploaded. For example, a list of 5 with 1 new and 2 dirty
    ''' sends 3 rows. Insert and update are enabled and delete is disabled. If nothing qualifies,
    ''' BulkMerge still runs with an empty array.
    ''' </summary>
    Public Shared Function [Save](lstRecords As List(Of DbSmsOrder), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
        Dim tRecord As DbSmsOrder
        Dim lstSave As New LinkedList(Of DbSmsOrder)
        For Each tRecord In lstRecords
            If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then lstSave.AddLast(tRecord)
        Next
        Return BulkMerge(lstSave.ToArray, True, True, False, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Differs from Save in two ways: every record in the list is uploaded whether or not it
    ''' changed, and True is passed as the delete argument to CreateBulkMerge.
    ''' </summary>
    Public Shared Function [Sync](lstRecords As List(Of DbSmsOrder), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
        Return BulkMerge(lstRecords.ToArray, True, True, True, scConnection, stTransaction)
    End Function

#End Region

#Region " Delete... "

    ''' <summary>
    ''' Returns the row count that the delete statement's ExecuteNonQuery reports.
    ''' </summary>
    Public Shared Function [Delete](lstRecords As List(Of DbSmsOrder), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        Return BulkDelete(lstRecords.ToArray, scConnection, stTransaction)
    End Function

#End Region

#Region " BulkMerge... "

    ''' <summary>
    ''' Steps run in a fixed order: create the temp table, upload the records, build and run the
    ''' merge, then drop the table. The drop sits in Finally, so it happens even when the upload or
    ''' merge throws.
    ''' </summary>
    Private Shared Function BulkMerge(atRecords As DbSmsOrder(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
        Dim tcChanges As Changes

        ' Kept outside the Try, so if creating the table fails, Finally does not try to drop a
        ' table that was never made.
        CreateMergeSourceTempTable(scConnection, stTransaction)

        Try
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

            Using scmCommand As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                tcChanges = ProcessMerge(atRecords, scmCommand, scConnection, stTransaction)
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' This loop runs only after the merge succeeds. Every record passed in is marked as
        ' neither new nor dirty, including unchanged ones sent by Sync.
        For Each tRecord As DbSmsOrder In atRecords
            tRecord.m_blnIsNew = False
            tRecord.m_blnIsDirty = False
        Next

        Return tcChanges
    End Function

    ''' <summary>
    ''' Follows the same pattern as BulkMerge: create #Source outside the Try, fill it with keys,
    ''' run the delete, and drop the table in Finally whatever the outcome.
    ''' </summary>
    Private Shared Function BulkDelete(atRecords As DbSmsOrder(), scConnection As SqlConnection, stTransaction As SqlTransaction) As Integer
        Dim drRow As DataRow
        Dim tRecord As DbSmsOrder
        Dim intCount As Integer

        CreateDeleteSourceTempTable(scConnection, stTransaction)

        Try
            ' Builds one row per record, each holding only its OrderID, using SetRowDelete.
            Using dtTable As DataTable = CreateBulkDeleteTable()
                For Each tRecord In atRecords
                    drRow = dtTable.NewRow
                    tRecord.SetRowDelete(drRow)
                    dtTable.Rows.Add(drRow)
                Next

                ' The bulk copy uses the caller's connection and transaction, so the uploaded rows
                ' land in the same session's #Source temp table that the delete command reads.
                Using scbcCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    scbcCopy.DestinationTableName = "#Source"
                    ' Each column is mapped to the column of the same name, so the copy matches on
                    ' names rather than on column order in #Source.
                    For Each scmColumn As DataColumn In dtTable.Columns
                        scbcCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(scmColumn.ColumnName, scmColumn.ColumnName))
                    Next
                    scbcCopy.WriteToServer(dtTable)
                End Using
            End Using

            Using scmCommand As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' The affected-row count from the delete becomes the method's result.
                intCount = scmCommand.ExecuteNonQuery
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        Return intCount
    End Function

#End Region

End Class

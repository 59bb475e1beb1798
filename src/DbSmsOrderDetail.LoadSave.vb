' Reads and writes order detail records, keyed by the OrderID and ProductID pair, against the
' OrdersDetails table using SqlClient commands on a connection and optional transaction the caller
' supplies. Single-record Save and Delete choose between insert, update or no work from the
' m_blnIsNew and m_blnIsDirty flags. The list methods create a session temp table named #Source,
' fill an in-memory DataTable through SetRowMerge or SetRowDelete, copy it to the server with
' SqlBulkCopy, run one set-based command and drop #Source in a Finally block. Because #Source is a
' local temp table, every step must run on the same open connection and transaction, and only one
' bulk operation can use that connection at a time.
Imports System.ComponentModel
Imports System.ServiceModel
Imports System.Data.SqlClient

Partial Class DbSmsOrderDetail
    Implements INotifyPropertyChanged

#Region "Methods"

    ' Sets values of items in row to be merged
    Protected Sub SetRowMerge(ByVal drRow As DataRow)

        ' Values are written by ordinal, so index N here must be the Nth column added in
        ' CreateBulkMergeTable (0 is OrderID, 46 is the flag column added last); adding or
        ' reordering a field means changing both methods together. The bulk copy then maps those
        ' DataTable columns to #Source by name.
        drRow(0) = m_intOrderID
        drRow(1) = m_intProductID
        drRow(2) = m_strOrderItemType
        drRow(3) = m_decItemUnitPrice
        ' Nullable members become DBNull when they have no value, because a DataRow takes DBNull
        ' rather than Nothing for SQL NULL; a member holding 2.5 is stored as the boxed Decimal
        ' 2.5, not as a Nullable.
        drRow(4) = If(m_decItemQuantity.HasValue, CType(m_decItemQuantity, Object), DBNull.Value)
        drRow(5) = If(m_decOrderItemWeight.HasValue, CType(m_decOrderItemWeight, Object), DBNull.Value)
        drRow(6) = If(m_decOrderItemQuantity.HasValue, CType(m_decOrderItemQuantity, Object), DBNull.Value)
        drRow(7) = m_blnProductPick
        drRow(8) = m_strPriceChangeReason
        drRow(9) = m_blnOrderItemWeightBased
        drRow(10) = m_blnInPickingList
        ' Reference-type strings follow the same rule using Is Nothing, so an empty string is
        ' copied through as is and only Nothing becomes NULL.
        drRow(11) = If(m_strOrderItemNote Is Nothing, DBNull.Value, CType(m_strOrderItemNote, Object))
        drRow(12) = If(m_intOrderDetailsID.HasValue, CType(m_intOrderDetailsID, Object), DBNull.Value)
        drRow(13) = If(m_strOrderItemPickInfo Is Nothing, DBNull.Value, CType(m_strOrderItemPickInfo, Object))
        drRow(14) = If(m_decOrderItemCost.HasValue, CType(m_decOrderItemCost, Object), DBNull.Value)
        drRow(15) = If(m_strOrderItemStatusCode Is Nothing, DBNull.Value, CType(m_strOrderItemStatusCode, Object))
        drRow(16) = If(m_blnOrderItemReady.HasValue, CType(m_blnOrderItemReady, Object), DBNull.Value)
        drRow(17) = If(m_blnOrderItemIsProduced.HasValue, CType(m_blnOrderItemIsProduced, Object), DBNull.Value)
        drRow(18) = If(m_dOrdersDetailMinBBD.HasValue, CType(m_dOrdersDetailMinBBD, Object), DBNull.Value)
        drRow(19) = If(m_dOrdersDetailMaxBBD.HasValue, CType(m_dOrdersDetailMaxBBD, Object), DBNull.Value)
        drRow(20) = If(m_strOrdersDetailBatchNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailBatchNo, Object))
        drRow(21) = If(m_blnOrdersDetailLock.HasValue, CType(m_blnOrdersDetailLock, Object), DBNull.Value)
        drRow(22) = If(m_dOrdersDetailLockDate.HasValue, CType(m_dOrdersDetailLockDate, Object), DBNull.Value)
        drRow(23) = If(m_strOrdersDetailLockMachine Is Nothing, DBNull.Value, CType(m_strOrdersDetailLockMachine, Object))
        drRow(24) = If(m_blnOrdersDetailLevelUpdated.HasValue, CType(m_blnOrdersDetailLevelUpdated, Object), DBNull.Value)
        drRow(25) = If(m_intOrdersDetailCartonCount.HasValue, CType(m_intOrdersDetailCartonCount, Object), DBNull.Value)
        drRow(26) = If(m_intOrdersDetailCartonPicked.HasValue, CType(m_intOrdersDetailCartonPicked, Object), DBNull.Value)
        drRow(27) = If(m_lngOrdersDetailOnlineLineID.HasValue, CType(m_lngOrdersDetailOnlineLineID, Object), DBNull.Value)
        drRow(28) = If(m_strOrdersDetailLotNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailLotNo, Object))
        drRow(29) = If(m_decOrdersDetailQtyPicked.HasValue, CType(m_decOrdersDetailQtyPicked, Object), DBNull.Value)
        drRow(30) = If(m_decOrdersDetailWgtPicked.HasValue, CType(m_decOrdersDetailWgtPicked, Object), DBNull.Value)
        drRow(31) = If(m_strOrdersDetailNotePicked Is Nothing, DBNull.Value, CType(m_strOrdersDetailNotePicked, Object))
        drRow(32) = If(m_blnOrderDetailMarkProduction.HasValue, CType(m_blnOrderDetailMarkProduction, Object), DBNull.Value)
        drRow(33) = If(m_decOrderDetailPackageSize.HasValue, CType(m_decOrderDetailPackageSize, Object), DBNull.Value)
        drRow(34) = If(m_decItemQuantityOriginal.HasValue, CType(m_decItemQuantityOriginal, Object), DBNull.Value)
        drRow(35) = If(m_strOrdersDetailEANCode Is Nothing, DBNull.Value, CType(m_strOrdersDetailEANCode, Object))
        drRow(36) = If(m_intOrdersDetailUnitPerLayer.HasValue, CType(m_intOrdersDetailUnitPerLayer, Object), DBNull.Value)
        drRow(37) = If(m_intOrdersDetailLayerPerPallet.HasValue, CType(m_intOrdersDetailLayerPerPallet, Object), DBNull.Value)
        drRow(38) = If(m_strOrdersDetailItemRefNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailItemRefNo, Object))
        drRow(39) = If(m_strOrdersDetailItemVendorRefNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailItemVendorRefNo, Object))
        drRow(40) = If(m_strOrdersDetailUOM Is Nothing, DBNull.Value, CType(m_strOrdersDetailUOM, Object))
        drRow(41) = If(m_strOrdersDetailConsumerUnit Is Nothing, DBNull.Value, CType(m_strOrdersDetailConsumerUnit, Object))
        drRow(42) = If(m_intOrderItemPieces.HasValue, CType(m_intOrderItemPieces, Object), DBNull.Value)
        drRow(43) = If(m_strOrdersDetailLockBy Is Nothing, DBNull.Value, CType(m_strOrdersDetailLockBy, Object))
        drRow(44) = If(m_blnOrdersDetailProductTax.HasValue, CType(m_blnOrdersDetailProductTax, Object), DBNull.Value)
        drRow(45) = If(m_strExternalOrderLineID Is Nothing, DBNull.Value, CType(m_strExternalOrderLineID, Object))
        ' The dirty flag fills the modified-flag column that closes the merge table, letting the
        ' merge tell changed rows from unchanged ones that Sync also uploads.
        drRow(46) = m_blnIsDirty

    End Sub

    ' Sets values of items in row to be deleted
    Protected Sub SetRowDelete(ByVal drRow As DataRow)

        ' Only the two key columns are needed for a delete, matching the two-column table from
        ' CreateDeleteSourceTempTable and CreateBulkDeleteTable.
        drRow(0) = m_intOrderID
        drRow(1) = m_intProductID

    End Sub


#Region "Shared Bulk Methods"

    ' Returns number of records
    Public Overloads Shared Function GetCount(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer

        ' Get count
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)

            ' With no filters the query is a plain SELECT COUNT(*), which always returns one row,
            ' so ExecuteScalar yields a number and CInt does not see Nothing.
            Return CInt(LoadFromScalar(scCommand))

        End Using

    End Function

    ' Loads all rows or returns empty list
    Public Overloads Shared Function LoadAll(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As List(Of DbSmsOrderDetail)

        ' Load all
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)

            ' Passing Nothing for the where clauses, parameters and third argument asks
            ' CreateSelect for an unfiltered query; no matching rows give an empty list, not
            ' Nothing.
            Return LoadFromCommandList(scCommand)

        End Using

    End Function

    ' Loads by ID
    Public Overloads Shared Function LoadByID(ByVal intOrderID As Integer, ByVal intProductID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As DbSmsOrderDetail

        ' Load by ID
        Using scCommand As SqlCommand = CreateSelect({"[OrderID] = @OrderID", "[ProductID] = @ProductID"},
                                                     {CreateParam("@OrderID", SqlDbType.Int, intOrderID), CreateParam("@ProductID", SqlDbType.Int, intProductID)},
                                                     Nothing, scConnection, stTransaction)

            ' Both key columns are matched through typed Int parameters; LoadFromCommand reads
            ' only the first row and returns Nothing when no row matches.
            Return LoadFromCommand(scCommand)

        End Using

    End Function

    ' Saves a single record
    Public Overloads Sub Save(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)

        ' Check new                                
        If m_blnIsNew Then

            ' Insert
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)

                ' Parameters are set on the command just built; a record that is neither new nor
                ' dirty skips both branches and makes no database call.
                SetParamsInsert(scCommand)
                scCommand.ExecuteNonQuery()

                ' Flags are cleared only after ExecuteNonQuery returns; if it throws, the record
                ' stays new, so a retry tries the insert again.
                m_blnIsNew = False
                m_blnIsDirty = False

            End Using

        ElseIf m_blnIsDirty Then

            ' Update
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)

                ' The update path is reached only for records already saved or loaded, where
                ' m_blnIsNew is False.
                SetParamsUpdate(scCommand)
                scCommand.ExecuteNonQuery()

                ' Clearing m_blnIsNew here changes nothing, since this branch already requires it
                ' False; only the dirty flag changes state.
                m_blnIsNew = False
                m_blnIsDirty = False

            End Using

        End If

    End Sub

    ' Deletes a single record
    Public Overloads Sub Delete(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)

        ' Check Not new
        If Not m_blnIsNew Then

            ' Delete
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)

                ' A record never saved is skipped, so Delete on a new instance is a no-op; the
                ' flags are left untouched afterwards, so a later Save on a deleted record would
                ' not insert it again unless m_blnIsNew is set.
                SetParamsDelete(scCommand)
                scCommand.ExecuteNonQuery()

            End Using

        End If

    End Sub

    ' Save multiple records using SQL bulk insert
    Public Overloads Shared Function Save(ByVal lstRecords As List(Of DbSmsOrderDetail), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes

        ' Get Records to save
        Dim lnkRecords As New LinkedList(Of DbSmsOrderDetail)
        ' Only new or dirty records are uploaded, so the merge runs only on changed rows; an empty
        ' result still creates, fills with nothing, merges and drops #Source.
        For Each doRecord As DbSmsOrderDetail In lstRecords
            ' A LinkedList gathers the matches without resizing and is turned into an array for
            ' BulkMerge, which also clears the flags on exactly these records.
            If doRecord.m_blnIsNew OrElse doRecord.m_blnIsDirty Then
                lnkRecords.AddLast(doRecord)
            End If
        Next

        ' Bulk merge and return changes
        Return BulkMerge(lnkRecords.ToArray(), True, True, False, scConnection, stTransaction)

    End Function

    ' Sync multiple records using SQL bulk insert, and delete comparison
    Public Overloads Shared Function Sync(ByVal lstRecords As List(Of DbSmsOrderDetail), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes

        ' Bulk insert to temp table
        Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)

    End Function

    ' Deletes multiple records using SQL bulk insert, if records exist (slow)
    Public Overloads Shared Function Delete(ByVal lstRecords As List(Of DbSmsOrderDetail), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer

        ' Bulk insert to temp table
        Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)

    End Function

#Region "Helper Methods"

    ' Save multiple records using SQL bulk insert, with optional delete comparison
    Private Overloads Shared Function BulkMerge(ByVal atRecords As DbSmsOrderDetail(), ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean,
                                                ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes

        ' Create temp table
        CreateMergeSourceTempTable(scConnection, stTransaction)

        ' Try
        Dim chChanges As Changes
        ' CreateMergeSourceTempTable runs before the Try, so if creating #Source fails there is
        ' nothing to drop; once it exists, the Finally drops it whether the upload or merge
        ' succeeds or throws.
        Try

            ' Bulk insert to temp table
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

            ' Create the bulk merge command
            Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)

                ' Exec merge sproc and get changes
                chChanges = ProcessMerge(atRecords, scMerge, scConnection, stTransaction)

            End Using

        Finally

            ' Drop temp table
            DropSourceTempTable(scConnection, stTransaction)

        End Try

        ' Loop records
        For Each doRecord As DbSmsOrderDetail In atRecords

            ' Clear flags
            doRecord.m_blnIsNew = False
            ' The flag loop runs only after the Try completes, so an exception leaves every
            ' record's flags as they were and a later Save resends the same records; with Sync
            ' every passed record is cleared, changed or not.
            doRecord.m_blnIsDirty = False

        Next

        ' Return changes
        Return chChanges

    End Function

    ' Delete multiple records using SQL bulk insert
    Private Overloads Shared Function BulkDelete(ByVal atRecords As DbSmsOrderDetail(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Integer

        ' Create temp table
        CreateDeleteSourceTempTable(scConnection, stTransaction)

        ' Try
        Try

            ' Create temp table data
            Using tblDelete As DataTable = CreateBulkDeleteTable()

                ' Load records into temp table data
                Dim drRow As DataRow
                ' One DataRow per record with only OrderID and ProductID; duplicate keys in the
                ' list become duplicate rows in #Source.
                For Each doRecord As DbSmsOrderDetail In atRecords
                    drRow = tblDelete.NewRow()
                    doRecord.SetRowDelete(drRow)
                    tblDelete.Rows.Add(drRow)
                Next

                ' Bulk copy temp table data to database temp table
                Using scBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    ' The destination is the session temp table just created, so this copy must
                    ' use the same connection and transaction as CreateDeleteSourceTempTable.
                    scBulkCopy.DestinationTableName = "#Source"
                    ' Columns are mapped by name instead of by position, so the DataTable column
                    ' names must match the #Source column names exactly.
                    For Each dcColumn As DataColumn In tblDelete.Columns
                        scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next
                    ' With SqlBulkCopyOptions.Default and the caller's transaction, the copied
                    ' rows are part of that transaction if one is given.
                    scBulkCopy.WriteToServer(tblDelete)
                End Using

            End Using

            ' Create the bulk delete command
            Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)

                ' The delete command's affected-row count is returned; keys with no matching row
                ' add nothing to it. The Return sits inside Try, so the Finally still drops
                ' #Source before the value reaches the caller.
                Return scDelete.ExecuteNonQuery()

            End Using

        Finally

            ' Drop temp table
            DropSourceTempTable(scConnection, stTransaction)

        End Try

    End Function

    ' Process merge command, return changes
    Private Overloads Shared Function ProcessMerge(ByVal atRecords As DbSmsOrderDetail(), ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes

        ' Exec merge sproc
        Dim intInserts As Integer
        ' Integer locals start at zero, so a merge that returns no rows yields Changes(0, 0, 0).
        Dim intUpdates As Integer
        Dim intDeletes As Integer
        ' The merge command is expected to return one row per affected target row, with an action
        ' name in the first column.
        Using drReader As SqlDataReader = scMerge.ExecuteReader()

            Try

                ' Loop changes
                Do While drReader.Read()

                    ' Get changes
                    Select Case CStr(drReader(0)).ToLower()
                        ' The action text is lowercased before comparing, so "INSERT" and "Insert"
                        ' both count; rows INSERT, UPDATE, INSERT give Changes(2, 1, 0).
                        Case "insert"
                            intInserts += 1
                        Case "update"
                            intUpdates += 1
                        Case "delete"
                            intDeletes += 1
                        ' Any other action text is ignored rather than raising an error.
                        Case Else
                    End Select

                Loop

            Finally
                ' The reader is closed before the Using disposes it, so the connection is free for
                ' the DROP TABLE that BulkMerge runs next.
                drReader.Close()
            End Try

        End Using

        ' Return changes
        Return New Changes(intInserts, intUpdates, intDeletes)

    End Function

    ' Create temp table data and upload records 
    Private Overloads Shared Sub UploadMergeRecordsToTemp(ByVal atRecords As DbSmsOrderDetail(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)

        ' Create temp table data
        Using tblUpdate As DataTable = CreateBulkMergeTable()

            ' Load records into temp table data
            Dim drRow As DataRow
            ' Each record fills one row through SetRowMerge, and rows are added in array order.
            For Each doRecord As DbSmsOrderDetail In atRecords
                drRow = tblUpdate.NewRow()
                doRecord.SetRowMerge(drRow)
                tblUpdate.Rows.Add(drRow)
            Next

            ' Bulk copy temp table data to database temp table
            Using scBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                ' Same name as the delete path: both bulk paths share #Source and rely on
                ' DropSourceTempTable to remove it before the next bulk call on this connection.
                scBulkCopy.DestinationTableName = "#Source"
                For Each dcColumn As DataColumn In tblUpdate.Columns
                    scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next
                ' The identity column __RecordIndex__ is not in the DataTable, so it is not mapped
                ' and the server assigns its values.
                scBulkCopy.WriteToServer(tblUpdate)
            End Using

        End Using

    End Sub

    ' Create source temp table
    Protected Overloads Shared Sub CreateMergeSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)

        ' Create temp table
        Dim strSQL As String = "" _
        & "CREATE TABLE [#Source] (" _
        & "[OrderID] INT, " _
        & "[ProductID] INT, " _
        & "[OrderItemType] VARCHAR(MAX), " _
        & "[ItemUnitPrice] SMALLMONEY, " _
        & "[ItemQuantity] DECIMAL(29,9), " _
        & "[OrderItemWeight] DECIMAL(29,9), " _
        & "[OrderItemQuantity] DECIMAL(29,9), " _
        & "[ProductPick] BIT, " _
        & "[PriceChangeReason] VARCHAR(MAX), " _
        & "[OrderItemWeightBased] BIT, " _
        & "[InPickingList] BIT, " _
        & "[OrderItemNote] NVARCHAR(MAX), " _
        & "[OrderDetailsID] INT, " _
        & "[OrderItemPickInfo] VARCHAR(MAX), " _
        & "[OrderItemCost] DECIMAL(29,9), " _
        & "[OrderItemStatusCode] VARCHAR(MAX), " _
        & "[OrderItemReady] BIT, " _
        & "[OrderItemIsProduced] BIT, " _
        & "[OrdersDetailMinBBD] DATETIME, " _
        & "[OrdersDetailMaxBBD] DATETIME, " _
        & "[OrdersDetailBatchNo] NVARCHAR(MAX), " _
        & "[OrdersDetailLock] BIT, " _
        & "[OrdersDetailLockDate] DATETIME, " _
        & "[OrdersDetailLockMachine] NVARCHAR(MAX), " _
        & "[OrdersDetailLevelUpdated] BIT, " _
        & "[OrdersDetailCartonCount] INT, " _
        & "[OrdersDetailCartonPicked] INT, " _
        & "[OrdersDetailOnlineLineID] BIGINT, " _
        & "[OrdersDetailLotNo] NVARCHAR(MAX), " _
        & "[OrdersDetailQtyPicked] DECIMAL(29,9), " _
        & "[OrdersDetailWgtPicked] DECIMAL(29,9), " _
        & "[OrdersDetailNotePicked] NVARCHAR(MAX), " _
        & "[OrderDetailMarkProduction] BIT, " _
        & "[OrderDetailPackageSize] DECIMAL(29,9), " _
        & "[ItemQuantityOriginal] DECIMAL(29,9), " _
        & "[OrdersDetailEANCode] VARCHAR(MAX), " _
        & "[OrdersDetailUnitPerLayer] INT, " _
        & "[OrdersDetailLayerPerPallet] INT, " _
        & "[OrdersDetailItemRefNo] VARCHAR(MAX), " _
        & "[OrdersDetailItemVendorRefNo] VARCHAR(MAX), " _
        & "[OrdersDetailUOM] VARCHAR(MAX), " _
        & "[OrdersDetailConsumerUnit] VARCHAR(MAX), " _
        & "[OrderItemPieces] INT, " _
        & "[OrdersDetailLockBy] VARCHAR(MAX), " _
        & "[OrdersDetailProductTax] BIT, " _
        & "[ExternalOrderLineID] VARCHAR(MAX), " _
        & "[__RecordIndex__] BIGINT IDENTITY(0, 1), " _
        & "[__MODIFIED__] BIT NOT NULL" _
        & ")"

        ' The column list must stay in step with CreateBulkMergeTable by name and compatible type;
        ' __RecordIndex__ is an IDENTITY starting at 0 and filled by the server, and __MODIFIED__
        ' is NOT NULL, so the copy fails if no DataTable column supplies it.
        Using scCreate As New SqlCommand(strSQL, scConnection, stTransaction)
            ' SQLTIMEOUT is applied to each helper command so that DDL and data commands use the
            ' same time limit.
            scCreate.CommandTimeout = SQLTIMEOUT
            scCreate.ExecuteNonQuery()
        End Using

    End Sub

    ' Create source temp table
    Protected Overloads Shared Sub CreateDeleteSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)

        ' Create temp table
        Dim strSQL As String = "" _
        & "CREATE TABLE [#Source] (" _
        & "[OrderID] INT, " _
        & "[ProductID] INT" _
        & ")"

        ' Only the key pair is needed for a delete; the same #Source name means this table and the
        ' merge table can never exist together on one connection.
        Using scCreate As New SqlCommand(strSQL, scConnection, stTransaction)
            scCreate.CommandTimeout = SQLTIMEOUT
            scCreate.ExecuteNonQuery()
        End Using

    End Sub

    ' Drop source temp table
    Protected Overloads Shared Sub DropSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)

        ' Drop Table
        Dim strSQL As String = "DROP TABLE [#Source]"
        ' Dropping #Source explicitly lets the next bulk call on the same connection create it
        ' again; CREATE TABLE would fail if it were still present.
        Using scCreate As New SqlCommand(strSQL, scConnection, stTransaction)
            scCreate.CommandTimeout = SQLTIMEOUT
            scCreate.ExecuteNonQuery()
        End Using

    End Sub

    ' Create bulk merge table
    Private Overloads Shared Function CreateBulkMergeTable() As DataTable

        ' Create table
        Dim tblMerge As New DataTable("OrdersDetails")

        ' Add columns
        tblMerge.Columns.Add("OrderID", GetType(Integer))
        ' Column order defines the ordinals that SetRowMerge writes to, and column names define
        ' the bulk copy mappings to #Source; the DataTable's own name is not used for the copy.
        tblMerge.Columns.Add("ProductID", GetType(Integer))
        tblMerge.Columns.Add("OrderItemType", GetType(String))
        tblMerge.Columns.Add("ItemUnitPrice", GetType(Decimal))
        tblMerge.Columns.Add("ItemQuantity", GetType(Decimal))
        tblMerge.Columns.Add("OrderItemWeight", GetType(Decimal))
        tblMerge.Columns.Add("OrderItemQuantity", GetType(Decimal))
        tblMerge.Columns.Add("ProductPick", GetType(Boolean))
        tblMerge.Columns.Add("PriceChangeReason", GetType(String))
        tblMerge.Columns.Add("OrderItemWeightBased", GetType(Boolean))
        tblMerge.Columns.Add("InPickingList", GetType(Boolean))
        tblMerge.Columns.Add("OrderItemNote", GetType(String))
        tblMerge.Columns.Add("OrderDetailsID", GetType(Integer))
        tblMerge.Columns.Add("OrderItemPickInfo", GetType(String))
        tblMerge.Columns.Add("OrderItemCost", GetType(Decimal))
        tblMerge.Columns.Add("OrderItemStatusCode", GetType(String))
        tblMerge.Columns.Add("OrderItemReady", GetType(Boolean))
        tblMerge.Columns.Add("OrderItemIsProduced", GetType(Boolean))
        tblMerge.Columns.Add("OrdersDetailMinBBD", GetType(Date))
        tblMerge.Columns.Add("OrdersDetailMaxBBD", GetType(Date))
        tblMerge.Columns.Add("OrdersDetailBatchNo", GetType(String))
        tblMerge.Columns.Add("OrdersDetailLock", GetType(Boolean))
        tblMerge.Columns.Add("OrdersDetailLockDate", GetType(Date))
        tblMerge.Columns.Add("OrdersDetailLockMachine", GetType(String))
        tblMerge.Columns.Add("OrdersDetailLevelUpdated", GetType(Boolean))
        tblMerge.Columns.Add("OrdersDetailCartonCount", GetType(Integer))
        tblMerge.Columns.Add("OrdersDetailCartonPicked", GetType(Integer))
        tblMerge.Columns.Add("OrdersDetailOnlineLineID", GetType(Long))
        tblMerge.Columns.Add("OrdersDetailLotNo", GetType(String))
        tblMerge.Columns.Add("OrdersDetailQtyPicked", GetType(Decimal))
        tblMerge.Columns.Add("OrdersDetailWgtPicked", GetType(Decimal))
        tblMerge.Columns.Add("OrdersDetailNotePicked", GetType(String))
        tblMerge.Columns.Add("OrderDetailMarkProduction", GetType(Boolean))
        tblMerge.Columns.Add("OrderDetailPackageSize", GetType(Decimal))
        tblMerge.Columns.Add("ItemQuantityOriginal", GetType(Decimal))
        tblMerge.Columns.Add("OrdersDetailEANCode", GetType(String))
        tblMerge.Columns.Add("OrdersDetailUnitPerLayer", GetType(Integer))
        tblMerge.Columns.Add("OrdersDetailLayerPerPallet", GetType(Integer))
        tblMerge.Columns.Add("OrdersDetailItemRefNo", GetType(String))
        tblMerge.Columns.Add("OrdersDetailItemVendorRefNo", GetType(String))
        tblMerge.Columns.Add("OrdersDetailUOM", GetType(String))
        tblMerge.Columns.Add("OrdersDetailConsumerUnit", GetType(String))
        tblMerge.Columns.Add("OrderItemPieces", GetType(Integer))
        tblMerge.Columns.Add("OrdersDetailLockBy", GetType(String))
        tblMerge.Columns.Add("OrdersDetailProductTax", GetType(Boolean))
        tblMerge.Columns.Add("ExternalOrderLineID", GetType(String))
        ' The constant's value is the column name, and so the name the bulk copy maps to in
        ' #Source; it must name a column that exists there, and SetRowMerge fills it at index 46.
        tblMerge.Columns.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))

        ' Return table
        Return tblMerge

    End Function

    ' Create bulk delete table
    Private Overloads Shared Function CreateBulkDeleteTable() As DataTable

        ' Create table
        Dim tblDelete As New DataTable("OrdersDetails")

        ' Add columns
        tblDelete.Columns.Add("OrderID", GetType(Integer))
        ' Names and order here must match SetRowDelete's indexes and the two columns of the delete
        ' version of #Source.
        tblDelete.Columns.Add("ProductID", GetType(Integer))

        ' Return table
        Return tblDelete

    End Function

    ' Returns single value or Nothing (scalar)
    Protected Overloads Shared Function LoadFromScalar(ByVal scCommand As SqlCommand) As Object

        ' Load value    
        Return scCommand.ExecuteScalar()

    End Function

    ' Loads a single record or returns nothing (reader)
    Protected Overloads Shared Function LoadFromCommand(ByVal scCommand As SqlCommand) As DbSmsOrderDetail

        ' Declare instance
        Dim doItem As DbSmsOrderDetail = Nothing

        ' Only the first row is read even if the command returns more, and Nothing is returned
        ' when there is none, so callers must check for Nothing.
        Using drReader As SqlDataReader = scCommand.ExecuteReader()

            Try
                ' Check record exists
                If drReader.Read() Then

                    ' Load values
                    doItem = New DbSmsOrderDetail(drReader)

                End If

            Finally

                ' Close reader
                drReader.Close()

            End Try

        End Using

        ' Return instance
        Return doItem

    End Function

    ' Loads a list of records or returns empty list (reader)
    Protected Overloads Shared Function LoadFromCommandList(ByVal scCommand As SqlCommand) As List(Of DbSmsOrderDetail)

        ' Declare list
        Dim lstItems As New List(Of DbSmsOrderDetail)

        ' Each row read becomes a new instance built by the DataReader constructor; no rows leave
        ' the list empty.
        Using drReader As SqlDataReader = scCommand.ExecuteReader()

            Try
                ' Check any records exist
                Do While drReader.Read()

                    ' Load values
                    lstItems.Add(New DbSmsOrderDetail(drReader))

                Loop

            Finally

                ' Close reader
                drReader.Close()

            End Try

        End Using

        ' Return list
        Return lstItems

    End Function

    ' Create parameter
    Protected Overloads Shared Function CreateParam(ByVal strName As String, ByVal sdtType As SqlDbType, ByVal objValue As Object) As SqlParameter

        ' Return new param
        Return New SqlParameter(strName, sdtType) With {.Value = objValue}

    End Function

    ' Create count command
    Protected Overloads Shared Function CreateCount(ByVal astrWhere As String(), ByVal aspParams As SqlParameter(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand

        ' Create base query
        Dim strSQL As String = "" _
        & "SELECT COUNT(*)" & vbNewLine _
        & "FROM [OrdersDetails]"

        ' Add where
        If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
            ' Each clause is wrapped in parentheses and joined with AND on new lines, so an OR
            ' inside one clause stays grouped; {"A = 1", "B = 2"} gives WHERE (A = 1) and then AND
            ' (B = 2). Clause text goes into the SQL unchanged, so values should be passed through
            ' aspParams.
            strSQL &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
        End If

        ' Create command
        Dim scCommand As New SqlCommand(strSQL, scConnection, stTransaction)
        ' The command is returned undisposed; the caller owns it, as GetCount does with its Using
        ' block.
        scCommand.CommandTimeout = SQLTIMEOUT
        ' Nothing or an empty array adds no parameters, so the SQL must not reference any
        ' placeholders in that case.
        If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
            scCommand.Parameters.AddRange(aspParams)
        End If

        ' Return command
        Return scCommand

    End Function

#End Region

#End Region

#End Region

End Class

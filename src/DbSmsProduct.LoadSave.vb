' Reads, writes and deletes product rows in SQL Server, either one record at a time through the
' command builders or in batches staged through a session temp table named #Source. Batch paths
' create #Source, fill a DataTable from each record, copy it up with SqlBulkCopy by column name,
' run one merge or delete command against it, and then drop the table in a Finally. The merge
' returns one row per affected product, which ProcessMerge uses to write generated ProductIDs back
' into the matching in-memory records and to count inserts, updates and deletes. The m_blnIsNew
' and m_blnIsDirty flags decide what single Save does and which records batch Save sends, and both
' are cleared only after the write has succeeded.
Imports System.Data.SqlClient
Imports System.ComponentModel

Partial Friend Class DbSmsProduct

    Implements INotifyPropertyChanged

#Region "Methods"

    ''' <summary>
    ''' Fills one row of the bulk-merge DataTable by position, so each index must line up with that
    ''' table's column order; SqlBulkCopy then maps those columns to #Source by name. Items 0 to 29
    ''' are assigned directly. From item 30 on, empty nullable values and Nothing strings become
    ''' DBNull.Value, because a DataRow stores an absent value as DBNull rather than Nothing.
    ''' </summary>
    Protected Sub SetRowMerge(drRow As DataRow)
        drRow.Item(0) = m_intProductID
        drRow.Item(1) = m_strProductPLUCode
        drRow.Item(2) = m_intProductTypeID
        drRow.Item(3) = m_strProductDescription
        drRow.Item(4) = m_intProductPackagingID
        drRow.Item(5) = m_decProductPrice
        drRow.Item(6) = m_decPriceLvl1
        drRow.Item(7) = m_decPriceLvl2
        drRow.Item(8) = m_decPriceLvl3
        drRow.Item(9) = m_decPriceLvl4
        drRow.Item(10) = m_decPriceLvl5
        drRow.Item(11) = m_decPriceLvl6
        drRow.Item(12) = m_decPriceLvl7
        drRow.Item(13) = m_decPriceLvl8
        drRow.Item(14) = m_decPriceLvl9
        drRow.Item(15) = m_decPriceLvl10
        drRow.Item(16) = m_decPriceLvl11
        drRow.Item(17) = m_decPriceLvl12
        drRow.Item(18) = m_decPriceLvl13
        drRow.Item(19) = m_decPriceLvl14
        drRow.Item(20) = m_decPriceLvl15
        drRow.Item(21) = m_decPriceLvl16
        drRow.Item(22) = m_decPriceLvl17
        drRow.Item(23) = m_decPriceLvl18
        drRow.Item(24) = m_decPriceLvl19
        drRow.Item(25) = m_decPriceLvl20
        drRow.Item(26) = m_blnProductInactive
        drRow.Item(27) = m_blnProductWeightBased
        drRow.Item(28) = m_lngProductEANBarcode
        drRow.Item(29) = m_strCyhperType
        ' The DirectCast to Object gives both branches of If() a common type with DBNull, and it
        ' boxes the inner value when HasValue is true.
        drRow.Item(30) = If(m_shtCompanyTypeID.HasValue, DirectCast(m_shtCompanyTypeID, Object), DBNull.Value)
        drRow.Item(31) = m_strProductAccountingCode
        drRow.Item(32) = If(m_blnProductTax.HasValue, DirectCast(m_blnProductTax, Object), DBNull.Value)
        drRow.Item(33) = If(m_intProductLocationID.HasValue, DirectCast(m_intProductLocationID, Object), DBNull.Value)
        drRow.Item(34) = If(m_decProductWeight.HasValue, DirectCast(m_decProductWeight, Object), DBNull.Value)
        ' Strings are tested with Is Nothing rather than HasValue, so an empty string is stored as
        ' an empty value and only Nothing becomes NULL.
        drRow.Item(35) = If(m_strProductTypeOrder Is Nothing, DBNull.Value, DirectCast(m_strProductTypeOrder, Object))
        drRow.Item(36) = If(m_shtSpecieCode.HasValue, DirectCast(m_shtSpecieCode, Object), DBNull.Value)
        drRow.Item(37) = If(m_intProductAreaID.HasValue, DirectCast(m_intProductAreaID, Object), DBNull.Value)
        drRow.Item(38) = If(m_intProductGroupID.HasValue, DirectCast(m_intProductGroupID, Object), DBNull.Value)
        drRow.Item(39) = If(m_decProductCost.HasValue, DirectCast(m_decProductCost, Object), DBNull.Value)
        drRow.Item(40) = If(m_blnProductOrderWarn.HasValue, DirectCast(m_blnProductOrderWarn, Object), DBNull.Value)
        drRow.Item(41) = If(m_strProductCustomText1 Is Nothing, DBNull.Value, DirectCast(m_strProductCustomText1, Object))
        drRow.Item(42) = If(m_strProductCustomText2 Is Nothing, DBNull.Value, DirectCast(m_strProductCustomText2, Object))
        drRow.Item(43) = If(m_strProductCustomerCode Is Nothing, DBNull.Value, DirectCast(m_strProductCustomerCode, Object))
        drRow.Item(44) = If(m_blnProductIsSynch.HasValue, DirectCast(m_blnProductIsSynch, Object), DBNull.Value)
        drRow.Item(45) = If(m_intPackSizeID.HasValue, DirectCast(m_intPackSizeID, Object), DBNull.Value)
        drRow.Item(46) = If(m_dProductLastSyncBL.HasValue, DirectCast(m_dProductLastSyncBL, Object), DBNull.Value)
        drRow.Item(47) = If(m_dProductLastSyncBN.HasValue, DirectCast(m_dProductLastSyncBN, Object), DBNull.Value)
        drRow.Item(48) = If(m_dProductLastSyncFS.HasValue, DirectCast(m_dProductLastSyncFS, Object), DBNull.Value)
        drRow.Item(49) = If(m_strProductBrandName Is Nothing, DBNull.Value, DirectCast(m_strProductBrandName, Object))
        drRow.Item(50) = If(m_intUnitOfMeasureID.HasValue, DirectCast(m_intUnitOfMeasureID, Object), DBNull.Value)
        drRow.Item(51) = If(m_decProductCurrentQTY.HasValue, DirectCast(m_decProductCurrentQTY, Object), DBNull.Value)
        drRow.Item(52) = If(m_decProductCurrentWeight.HasValue, DirectCast(m_decProductCurrentWeight, Object), DBNull.Value)
        drRow.Item(53) = If(m_decPriceLvl21.HasValue, DirectCast(m_decPriceLvl21, Object), DBNull.Value)
        drRow.Item(54) = If(m_decPriceLvl22.HasValue, DirectCast(m_decPriceLvl22, Object), DBNull.Value)
        drRow.Item(55) = If(m_decPriceLvl23.HasValue, DirectCast(m_decPriceLvl23, Object), DBNull.Value)
        drRow.Item(56) = If(m_decPriceLvl24.HasValue, DirectCast(m_decPriceLvl24, Object), DBNull.Value)
        drRow.Item(57) = If(m_decPriceLvl25.HasValue, DirectCast(m_decPriceLvl25, Object), DBNull.Value)
        drRow.Item(58) = If(m_decPriceLvl26.HasValue, DirectCast(m_decPriceLvl26, Object), DBNull.Value)
        drRow.Item(59) = If(m_decPriceLvl27.HasValue, DirectCast(m_decPriceLvl27, Object), DBNull.Value)
        drRow.Item(60) = If(m_decPriceLvl28.HasValue, DirectCast(m_decPriceLvl28, Object), DBNull.Value)
        drRow.Item(61) = If(m_decPriceLvl29.HasValue, DirectCast(m_decPriceLvl29, Object), DBNull.Value)
        drRow.Item(62) = If(m_decPriceLvl30.HasValue, DirectCast(m_decPriceLvl30, Object), DBNull.Value)
        drRow.Item(63) = If(m_strProductCustomText3 Is Nothing, DBNull.Value, DirectCast(m_strProductCustomText3, Object))
        drRow.Item(64) = If(m_strProductCustomText4 Is Nothing, DBNull.Value, DirectCast(m_strProductCustomText4, Object))
        drRow.Item(65) = If(m_strProductCustomText5 Is Nothing, DBNull.Value, DirectCast(m_strProductCustomText5, Object))
        drRow.Item(66) = If(m_strProductReplacementCode1 Is Nothing, DBNull.Value, DirectCast(m_strProductReplacementCode1, Object))
        drRow.Item(67) = If(m_strProductReplacementCode2 Is Nothing, DBNull.Value, DirectCast(m_strProductReplacementCode2, Object))
        drRow.Item(68) = If(m_decProductMinPrice.HasValue, DirectCast(m_decProductMinPrice, Object), DBNull.Value)
        drRow.Item(69) = If(m_strProductGLCode Is Nothing, DBNull.Value, DirectCast(m_strProductGLCode, Object))
        drRow.Item(70) = If(m_gProductCategoryID.HasValue, DirectCast(m_gProductCategoryID, Object), DBNull.Value)
        drRow.Item(71) = If(m_decProductFeightCost.HasValue, DirectCast(m_decProductFeightCost, Object), DBNull.Value)
        drRow.Item(72) = If(m_blnProductExcludeOrderSearch.HasValue, DirectCast(m_blnProductExcludeOrderSearch, Object), DBNull.Value)
        drRow.Item(73) = If(m_decProductAveWeight.HasValue, DirectCast(m_decProductAveWeight, Object), DBNull.Value)
        drRow.Item(74) = If(m_blnIsEnableCarton.HasValue, DirectCast(m_blnIsEnableCarton, Object), DBNull.Value)
        drRow.Item(75) = If(m_blnProductMarkProduction.HasValue, DirectCast(m_blnProductMarkProduction, Object), DBNull.Value)
        drRow.Item(76) = If(m_decProductOnCost.HasValue, DirectCast(m_decProductOnCost, Object), DBNull.Value)
        drRow.Item(77) = If(m_blnProductOnHold.HasValue, DirectCast(m_blnProductOnHold, Object), DBNull.Value)
        drRow.Item(78) = If(m_decProductMaxPrice.HasValue, DirectCast(m_decProductMaxPrice, Object), DBNull.Value)
        ' The dirty flag goes in as a plain Boolean, so this last position is never DBNull.
        drRow.Item(79) = m_blnIsDirty
    End Sub

    ''' <summary>
    ''' The delete staging table holds only the ProductID key, so this is the only value the row
    ''' needs.
    ''' </summary>
    Protected Sub SetRowDelete(drRow As DataRow)
        drRow(0) = m_intProductID
    End Sub

    ''' <summary>
    ''' Passes Nothing in the two places where LoadByID passes its WHERE fragment and parameters, so
    ''' the count covers the whole table; the scalar result is converted with CInt.
    ''' </summary>
    Public Shared Function GetCount(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CInt(LoadFromScalar(scCommand))
        End Using
    End Function

    Public Shared Function LoadAll(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbSmsProduct)
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' The ID is bound as an Int parameter named in the WHERE fragment, not pasted into the SQL
    ''' text.
    ''' </summary>
    Public Shared Function LoadByID(intProductID As Integer, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbSmsProduct
        Using scCommand As SqlCommand = CreateSelect(New String() {"[ProductID] = @ProductID"}, New SqlParameter() {CreateParam("@ProductID", SqlDbType.Int, intProductID)}, Nothing, scConnection, stTransaction)
            Return LoadFromCommand(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' A new record is inserted, and ExecuteScalar returns the new key, which is assigned through
    ''' the ProductID property. A record that is neither new nor dirty is skipped and causes no
    ''' database call. Both flags are reset only after the command runs, so an exception leaves them
    ''' set and a later Save tries again.
    ''' </summary>
    Public Sub Save(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        If m_blnIsNew Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                ProductID = CInt(scCommand.ExecuteScalar())
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                scCommand.ExecuteNonQuery()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Sub

    ''' <summary>
    ''' A record still flagged new has no row yet, so nothing is executed for it. The flags are left
    ''' as they are after the delete.
    ''' </summary>
    Public Sub Delete(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        If Not m_blnIsNew Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                scCommand.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Collects only new or dirty records and merges them with insert and update on and delete off.
    ''' For example, given five records where two are dirty and one is new, three rows are uploaded.
    ''' An empty selection still creates and drops #Source and still runs the merge.
    ''' </summary>
    Public Shared Function Save(lstRecords As List(Of DbSmsProduct), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
        Dim dbRecord As DbSmsProduct
        Dim llChanged As New LinkedList(Of DbSmsProduct)
        For Each dbRecord In lstRecords
            If dbRecord.m_blnIsNew OrElse dbRecord.m_blnIsDirty Then
                llChanged.AddLast(dbRecord)
            End If
        Next
        Return BulkMerge(llChanged.ToArray(), True, True, False, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Sends every record whatever its flags, and turns on the third, delete, option of
    ''' CreateBulkMerge as well as insert and update.
    ''' </summary>
    Public Shared Function Sync(lstRecords As List(Of DbSmsProduct), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
        Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Unlike the instance Delete, this does not skip records flagged new. It returns the
    ''' affected-row count from BulkDelete.
    ''' </summary>
    Public Shared Function Delete(lstRecords As List(Of DbSmsProduct), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' #Source is created before the Try, so a failed CREATE does not lead to a DROP of a table
    ''' that does not exist. Once the table exists, the Finally drops it whether the upload or the
    ''' merge succeeds or throws. An exception skips the flag-clearing loop, so records stay new or
    ''' dirty when the merge fails.
    ''' </summary>
    Private Shared Function BulkMerge(atRecords As DbSmsProduct(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
        CreateMergeSourceTempTable(scConnection, stTransaction)
        Dim chChanges As Changes
        Try
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)
            Using scCommand As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                chChanges = ProcessMerge(atRecords, scCommand, scConnection, stTransaction)
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
        ' This loop runs only after the merge and the drop have both completed, and it marks every
        ' uploaded record as saved, including those the merge reported as unchanged.
        For Each dbRecord As DbSmsProduct In atRecords
            dbRecord.m_blnIsNew = False
            dbRecord.m_blnIsDirty = False
        Next
        Return chChanges
    End Function

    ''' <summary>
    ''' Follows the same create, Try and Finally drop pattern as BulkMerge, but stages only
    ''' ProductID values. ExecuteNonQuery then gives the number of rows the delete command removed.
    ''' </summary>
    Private Shared Function BulkDelete(atRecords As DbSmsProduct(), scConnection As SqlConnection, stTransaction As SqlTransaction) As Integer
        CreateDeleteSourceTempTable(scConnection, stTransaction)
        Dim drRow As DataRow
        Dim intDeleted As Integer
        Try
            Using dtTable As DataTable = CreateBulkDeleteTable()
                For Each dbRecord As DbSmsProduct In atRecords
                    drRow = dtTable.NewRow()
                    dbRecord.SetRowDelete(drRow)
                    dtTable.Rows.Add(drRow)
                Next
                ' The copy is given the caller's transaction so it runs inside it, and it uses the
                ' same connection because #Source is a temp table that exists only in this
                ' connection's session.
                Using sbcCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    sbcCopy.DestinationTableName = "#Source"
                    For Each dcColumn As DataColumn In dtTable.Columns
                        ' Columns are mapped by name, so the DataTable's column order need not
                        ' match #Source. #Source columns with no mapping, such as the identity,
                        ' are left for the server to fill.
                        sbcCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next
                    sbcCopy.WriteToServer(dtTable)
                End Using
            End Using
            Using scCommand As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                intDeleted = scCommand.ExecuteNonQuery()
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
        Return intDeleted
    End Function

    ''' <summary>
    ''' Each result row carries the product ID in column 0, the action text in column 1 and a record
    ''' index in column 2. For example, the row (57, "INSERT", 1) sets atRecords(1).ProductID to 57
    ''' and raises the insert count by 1. A null index skips the write-back but the row is still
    ''' counted.
    ''' </summary>
    Private Shared Function ProcessMerge(atRecords As DbSmsProduct(), scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
        Dim intInserted, intUpdated, intDeleted As Integer
        Using sdrReader As SqlDataReader = scMerge.ExecuteReader()
            Try
                While sdrReader.Read()
                    If Not sdrReader.IsDBNull(2) Then
                        ' The index is used directly as a position in atRecords. This matches
                        ' __RecordIndex__, which starts at 0 and steps by 1 as the uploaded rows
                        ' are inserted in DataTable order, and that order is the same as
                        ' atRecords.
                        atRecords(CInt(sdrReader(2))).ProductID = CInt(sdrReader(0))
                    End If
                    ' The action is lowercased so matching ignores case. Any text other than the
                    ' three listed actions is not counted.
                    Select Case CStr(sdrReader(1)).ToLower()
                        Case "insert"
                            intInserted += 1
                        Case "update"
                            intUpdated += 1
                        Case "delete"
                            intDeleted += 1
                    End Select
                End While
            Finally
                ' The reader must be closed before another command runs on this connection, and
                ' BulkMerge runs DropSourceTempTable right after this. Closing it here, besides
                ' the Using, makes that happen before the counts are returned.
                sdrReader.Close()
            End Try
        End Using
        Return New Changes(intInserted, intUpdated, intDeleted)
    End Function

    ''' <summary>
    ''' Builds the whole batch in memory as one DataTable and sends it in a single WriteToServer
    ''' call. The row order follows atRecords, and ProcessMerge relies on that order for its
    ''' indexes.
    ''' </summary>
    Private Shared Sub UploadMergeRecordsToTemp(atRecords As DbSmsProduct(), scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim drRow As DataRow
        Using dtTable As DataTable = CreateBulkMergeTable()
            For Each dbRecord As DbSmsProduct In atRecords
                drRow = dtTable.NewRow()
                dbRecord.SetRowMerge(drRow)
                dtTable.Rows.Add(drRow)
            Next
            Using sbcCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                sbcCopy.DestinationTableName = "#Source"
                For Each dcColumn As DataColumn In dtTable.Columns
                    sbcCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next
                sbcCopy.WriteToServer(dtTable)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Defines the staging schema for a merge. The column names must match the DataTable column
    ''' names used by the bulk-copy mappings, and the types must accept the values SetRowMerge
    ''' writes. __RecordIndex__ numbers the uploaded rows from 0, and __MODIFIED__ is NOT NULL, so
    ''' whatever is mapped to it cannot be DBNull. Creating #Source again on the same connection
    ''' without dropping it fails, which is why every caller drops it in a Finally.
    ''' </summary>
    Protected Shared Sub CreateMergeSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim strSQL As String = "CREATE TABLE [#Source] ([ProductID] INT, [ProductPLUCode] VARCHAR(MAX), [ProductTypeID] INT, [ProductDescription] VARCHAR(MAX), [ProductPackagingID] INT, [ProductPrice] SMALLMONEY, [PriceLvl1] SMALLMONEY, [PriceLvl2] SMALLMONEY, [PriceLvl3] SMALLMONEY, [PriceLvl4] SMALLMONEY, [PriceLvl5] SMALLMONEY, [PriceLvl6] SMALLMONEY, [PriceLvl7] SMALLMONEY, [PriceLvl8] SMALLMONEY, [PriceLvl9] SMALLMONEY, [PriceLvl10] SMALLMONEY, [PriceLvl11] SMALLMONEY, [PriceLvl12] SMALLMONEY, [PriceLvl13] SMALLMONEY, [PriceLvl14] SMALLMONEY, [PriceLvl15] SMALLMONEY, [PriceLvl16] SMALLMONEY, [PriceLvl17] SMALLMONEY, [PriceLvl18] SMALLMONEY, [PriceLvl19] SMALLMONEY, [PriceLvl20] SMALLMONEY, [ProductInactive] BIT, [ProductWeightBased] BIT, [ProductEANBarcode] BIGINT, [CyhperType] VARCHAR(MAX), [CompanyTypeID] SMALLINT, [ProductAccountingCode] VARCHAR(MAX), [ProductTax] BIT, [ProductLocationID] INT, [ProductWeight] SMALLMONEY, [ProductTypeOrder] VARCHAR(MAX), [SpecieCode] SMALLINT, [ProductAreaID] INT, [ProductGroupID] INT, [ProductCost] SMALLMONEY, [ProductOrderWarn] BIT, [ProductCustomText1] VARCHAR(MAX), [ProductCustomText2] VARCHAR(MAX), [ProductCustomerCode] VARCHAR(MAX), [ProductIsSynch] BIT, [PackSizeID] INT, [ProductLastSyncBL] DATETIME, [ProductLastSyncBN] DATETIME, [ProductLastSyncFS] DATETIME, [ProductBrandName] VARCHAR(MAX), [UnitOfMeasureID] INT, [ProductCurrentQTY] SMALLMONEY, [ProductCurrentWeight] SMALLMONEY, [PriceLvl21] SMALLMONEY, [PriceLvl22] SMALLMONEY, [PriceLvl23] SMALLMONEY, [PriceLvl24] SMALLMONEY, [PriceLvl25] SMALLMONEY, [PriceLvl26] SMALLMONEY, [PriceLvl27] SMALLMONEY, [PriceLvl28] SMALLMONEY, [PriceLvl29] SMALLMONEY, [PriceLvl30] SMALLMONEY, [ProductCustomText3] VARCHAR(MAX), [ProductCustomText4] VARCHAR(MAX), [ProductCustomText5] VARCHAR(MAX), [ProductReplacementCode1] VARCHAR(MAX), [ProductReplacementCode2] VARCHAR(MAX), [ProductMinPrice] DECIMAL(29,9), [ProductGLCode] NVARCHAR(MAX), [ProductCategoryID] UNIQUEIDENTIFIER, [ProductFeightCost] DECIMAL(29,9), [ProductExcludeOrderSearch] BIT, [ProductAveWeight] SMALLMONEY, [IsEnableCarton] BIT, [ProductMarkProduction] BIT, [ProductOnCost] SMALLMONEY, [ProductOnHold] BIT, [ProductMaxPrice] SMALLMONEY, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
        Using scCommand As New SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The delete staging table holds only the key, matching the single column that SetRowDelete
    ''' fills.
    ''' </summary>
    Protected Shared Sub CreateDeleteSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim strSQL As String = "CREATE TABLE [#Source] ([ProductID] INT)"
        Using scCommand As New SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Called from Finally blocks. If the DROP itself throws, that exception replaces any exception
    ''' already in flight from the upload or the merge.
    ''' </summary>
    Protected Shared Sub DropSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim strSQL As String = "DROP TABLE [#Source]"
        Using scCommand As New SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

#End Region

End Class

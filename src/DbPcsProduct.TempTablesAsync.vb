' Async helpers stage product rows in a session temp table named #Source and count what a merge
' did with them. A caller first creates #Source, using either the full merge schema or the
' code-only delete schema. It then bulk-copies records into it and runs a merge command whose
' result rows name each action, and finally drops the table. Every step takes the same connection
' and transaction, because a # temp table belongs to the session that created it. Both create
' methods use the one name, so the table has to be dropped before a schema is created again on
' that session.
Imports System.Data.SqlClient
Imports System.Threading.Tasks

Partial Friend Class DbPcsProduct
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Table Operations (partial)"

    Private Shared Async Function ProcessMergeAsync(
            ByVal atRecords() As DbPcsProduct,
            ByVal scMerge As SqlCommand,
            ByVal scConnection As SqlConnection,
            ByVal stTransaction As SqlTransaction) As Task(Of Changes)

        Dim iInsertCount As Integer = 0
        Dim iUpdateCount As Integer = 0
        Dim iDeleteCount As Integer = 0

        ' The merge command arrives fully built; its connection and transaction are set by the
        ' caller, and this method only reads what the command returns.
        Using oReader As SqlDataReader = Await scMerge.ExecuteReaderAsync()
            Try
                While Await oReader.ReadAsync()
                    ' Only the first column of each result row is examined, lower-cased so that
                    ' "INSERT" and "insert" count alike. Any other value is skipped, and a DBNull
                    ' cell makes CStr raise an exception. For example, rows INSERT, update, UPDATE
                    ' give 1 insert, 2 updates and 0 deletes.
                    Select Case CStr(oReader.Item(0)).ToLower
                        Case "insert" : iInsertCount += 1
                        Case "update" : iUpdateCount += 1
                        Case "delete" : iDeleteCount += 1
                    End Select
                End While

            Finally
                ' Closing in Finally releases the reader even when a read fails part way. While a
                ' reader is open, the connection cannot run the next command, such as the drop of
                ' #Source.
                oReader.Close()
            End Try
        End Using

        ' Counts are passed in insert, update, delete order; an empty result set yields all zeros.
        Return New Changes(iInsertCount, iUpdateCount, iDeleteCount)
    End Function

#End Region

#Region "Upload Merge Records to Temp"

    ''' <summary>
    ''' Turns each record into one DataRow through SetRowMerge and writes them all to #Source in one
    ''' bulk copy. An empty array still sends an empty table and inserts nothing.
    ''' </summary>
    Private Shared Async Function UploadMergeRecordsToTempAsync(
            ByVal atRecords() As DbPcsProduct,
            ByVal scConnection As SqlConnection,
            ByVal stTransaction As SqlTransaction) As Task

        Using dt As DataTable = CreateBulkMergeTable()
            For Each oRecord In atRecords
                Dim oRow As DataRow = dt.NewRow()
                oRecord.SetRowMerge(oRow)
                dt.Rows.Add(oRow)
            Next
            ' Passing the transaction makes the copied rows part of it, so they are visible to the
            ' later merge command in that transaction and are discarded with it on rollback.
            Using bc As New SqlBulkCopy(
                scConnection,
                SqlBulkCopyOptions.Default,
                stTransaction)

                ' #Source must already exist on this session with the merge schema from
                ' CreateMergeSourceTempTableAsync, or WriteToServerAsync fails.
                bc.DestinationTableName = "#Source"

                ' Columns are mapped by name rather than position, so the DataTable's column order
                ' need not match the temp table. Each DataTable column name must exist in #Source.
                ' Temp columns left unmapped take NULL, except __RecordIndex__, which fills
                ' itself. __MODIFIED__ is NOT NULL, so rows must supply it.
                For Each oColumn As DataColumn In dt.Columns
                    bc.ColumnMappings.Add(
                        New SqlBulkCopyColumnMapping(oColumn.ColumnName,
                                                     oColumn.ColumnName))
                Next

                Await bc.WriteToServerAsync(dt)
            End Using
        End Using
    End Function

#End Region

#Region "Create Merge Source Temp Table"

    ''' <summary>
    ''' Creates the wide #Source table that receives merge records; call it once per session before
    ''' UploadMergeRecordsToTempAsync.
    ''' </summary>
    Protected Shared Async Function CreateMergeSourceTempTableAsync(
            ByVal scConnection As SqlConnection,
            ByVal stTransaction As SqlTransaction) As Task

        ' Every data column is nullable, so unset fields arrive as NULL. __RecordIndex__ counts up
        ' from 0 by 1 as rows are inserted, giving each staged row its own number. __MODIFIED__ is
        ' the only column that refuses NULL.
        Const CREATESOURCE As String =
                "CREATE TABLE [#Source] (" &
                    "[fldProductCode] VARCHAR(MAX), " &
                    "[fldProductEANBarcode] BIGINT, " &
                    "[fldProductGeneralStatement] NVARCHAR(MAX), " &
                    "[fldProductDescription] NVARCHAR(MAX), " &
                    "[fldProductFixWeight] MONEY, " &
                    "[fldProductMinWeight] MONEY, " &
                    "[fldProductMaxWeight] MONEY, " &
                    "[fldProductMSAGrade] SMALLINT, " &
                    "[fldProductHungStyle] VARCHAR(MAX), " &
                    "[fldMSAGrillGradeID] BIGINT, " &
                    "[fldMSACornGradeID] BIGINT, " &
                    "[fldMSARoastGradeID] BIGINT, " &
                    "[fldMSAStirFryGradeID] BIGINT, " &
                    "[fldMSASlowCookGradeID] BIGINT, " &
                    "[fldMSAThinSliceGradeID] BIGINT, " &
                    "[fldProductActive] BIT, " &
                    "[fldProductEnterPieces] BIT, " &
                    "[fldProductPrice] SMALLMONEY, " &
                    "[fldProductUseExpiry] BIT, " &
                    "[fldProductTareWeight] MONEY, " &
                    "[fldProductTypeID] INT, " &
                    "[fldProductTax] BIT, " &
                    "[fldProductWeightBase] BIT, " &
                    "[fldSpecieCode] SMALLINT, " &
                    "[fldProductPackage] VARCHAR(MAX), " &
                    "[fldProductGrade] VARCHAR(MAX), " &
                    "[fldProductAccountingCode] VARCHAR(MAX), " &
                    "[fldProductMinLevel] SMALLMONEY, " &
                    "[fldProductValue] SMALLMONEY, " &
                    "[fldProductLevel] SMALLMONEY, " &
                    "[fldProductPieces] INT, " &
                    "[fldProductMinLevel2] SMALLMONEY, " &
                    "[fldProductMaxLevel] SMALLMONEY, " &
                    "[fldProductLevelDays] VARCHAR(MAX), " &
                    "[fldProductLevelDays2] VARCHAR(MAX), " &
                    "[fldProductLastPrint] DATETIME, " &
                    "[fldProductTriger] BIT, " &
                    "[fldProductLastWarning] DATETIME, " &
                    "[fldProductMaxLevel2] SMALLMONEY, " &
                    "[fldProductLevelWeight] MONEY, " &
                    "[fldProductCounter] BIT, " &
                    "[fldProductShelfSize] INT, " &
                    "[fldProductPicked] INT, " &
                    "[fldProductLocationID] BIGINT, " &
                    "[fldProductCustCode] VARCHAR(MAX), " &
                    "[fldProductNonInventory] BIT, " &
                    "[fldProductPackets] SMALLMONEY, " &
                    "[fldProductPacked] SMALLMONEY, " &
                    "[fldProductPackedWeight] MONEY, " &
                    "[fldProductNutritionAllergens] VARCHAR(MAX), " &
                    "[fldProductNutritionIngredients] VARCHAR(MAX), " &
                    "[fldProductNutritionPotassium] SMALLMONEY, " &
                    "[fldProductNutritionSodium] SMALLMONEY, " &
                    "[fldProductNutritionSugars] SMALLMONEY, " &
                    "[fldProductNutritionCarbTotal] SMALLMONEY, " &
                    "[fldProductNutritionFat] SMALLMONEY, " &
                    "[fldProductNutritionFatTotal] SMALLMONEY, " &
                    "[fldProductNutritionProtein] SMALLMONEY, " &
                    "[fldProductNutritionEnergy] SMALLMONEY, " &
                    "[fldProductNutritionSize] SMALLMONEY, " &
                    "[fldProductNutritionServes] SMALLMONEY, " &
                    "[fldProductCategoryID] BIGINT, " &
                    "[fldProductCustom1] VARCHAR(MAX), " &
                    "[fldProductCustom2] VARCHAR(MAX), " &
                    "[fldProductCustom3] VARCHAR(MAX), " &
                    "[fldProductCustomText1] VARCHAR(MAX), " &
                    "[fldProductCustomText2] VARCHAR(MAX), " &
                    "[fldProductRetailReadyPackage] VARCHAR(MAX), " &
                    "[fldPriceRetailCost] SMALLMONEY, " &
                    "[fldPriceRetailPrice1] SMALLMONEY, " &
                    "[fldPriceRetailPrice2] SMALLMONEY, " &
                    "[fldPriceRetailPrice3] SMALLMONEY, " &
                    "[fldPriceRetailPrice4] SMALLMONEY, " &
                    "[fldPriceRetailPrice5] SMALLMONEY, " &
                    "[fldPriceRetailPrice6] SMALLMONEY, " &
                    "[fldProductRetailReadyDescription] VARCHAR(MAX), " &
                    "[fldProductPickedTarget] INT, " &
                    "[fldProductPickedTargetWeight] SMALLMONEY, " &
                    "[fldProductRetailReadyFixWeight] SMALLMONEY, " &
                    "[fldProductPiecesDependent] BIT, " &
                    "[fldPriceRetailPrice7] SMALLMONEY, " &
                    "[fldPriceRetailPrice8] SMALLMONEY, " &
                    "[fldPriceRetailPrice9] SMALLMONEY, " &
                    "[fldPriceRetailPrice10] SMALLMONEY, " &
                    "[fldProductHideReplenishment] BIT, " &
                    "[fldProductWarningDays] INT, " &
                    "[fldMSAShabuShabuGradeID] BIGINT, " &
                    "[fldMSAYakinikuGradeID] BIGINT, " &
                    "[fldProductFrozen] BIT, " &
                    "[fldProductExport] BIT, " &
                    "[fldProductCustom4] VARCHAR(MAX), " &
                    "[fldProductCustom5] VARCHAR(MAX), " &
                    "[ProductIsSynch] BIT, " &
                    "[ProductLabel] NVARCHAR(MAX), " &
                    "[ProductPrice2] DECIMAL(29,9), " &
                    "[ProductPosForeColor] VARCHAR(MAX), " &
                    "[ProductPosBackColor] VARCHAR(MAX), " &
                    "[ProductPosSortOrder] INT, " &
                    "[ProductMinPrice] DECIMAL(29,9), " &
                    "[PosAllowDiscount] BIT, " &
                    "[IgnoreVariableMeasure] BIT, " &
                    "[ProductGLCode] NVARCHAR(MAX), " &
                    "[fldMSARoastCombiOvenGradeID] INT, " &
                    "[fldMSASousVideDicedGradeID] INT, " &
                    "[fldMSARoastCold2GradeID] INT, " &
                    "[fldMSARoastCold10GradeID] INT, " &
                    "[fldModifiedDate] DATETIME, " &
                    "[__RecordIndex__] BIGINT IDENTITY(0, 1), " &
                    "[__MODIFIED__] BIT NOT NULL)"

        Using scCreateSource As New SqlCommand(
            CREATESOURCE, scConnection, stTransaction)
            ' CommandTimeout is in seconds; the same SQLTIMEOUT value is used for the create, drop
            ' and delete-schema commands.
            scCreateSource.CommandTimeout = SQLTIMEOUT

            Await scCreateSource.ExecuteNonQueryAsync()
        End Using
    End Function

#End Region

#Region "Create Delete Source Temp Table"

    ''' <summary>
    ''' Builds a one-column #Source holding only product codes, for deletes keyed on code. It shares
    ''' the name with the merge schema, so it cannot be created while that table still exists on the
    ''' session.
    ''' </summary>
    Protected Shared Async Function CreateDeleteSourceTempTableAsync(
            ByVal scConnection As SqlConnection,
            ByVal stTransaction As SqlTransaction) As Task

        ' VARCHAR(MAX) matches the fldProductCode type in the merge schema, so codes compare the
        ' same way in both modes.
        Const CREATESOURCE As String = "CREATE TABLE [#Source] (" &
                                            "[fldProductCode] VARCHAR(MAX))"

        Using scCreateSource As New SqlCommand(
            CREATESOURCE, scConnection, stTransaction)
            scCreateSource.CommandTimeout = SQLTIMEOUT

            Await scCreateSource.ExecuteNonQueryAsync()
        End Using

    End Function

#End Region

#Region "Drop Source Temp Table"

    ''' <summary>
    ''' Removes #Source so a later create on the same session can succeed. The drop fails if no
    ''' #Source exists, so it should follow exactly one successful create.
    ''' </summary>
    Protected Shared Async Function DropSourceTempTableAsync(
            ByVal scConnection As SqlConnection,
            ByVal stTransaction As SqlTransaction) As Task

        Const DROPSOURCE As String = "DROP TABLE [#Source]"

        ' Running the drop inside the transaction means a rollback would restore the table along
        ' with the rest of the work.
        Using scDropSource As New SqlCommand(
            DROPSOURCE, scConnection, stTransaction)
            scDropSource.CommandTimeout = SQLTIMEOUT

            Await scDropSource.ExecuteNonQueryAsync()
        End Using
    End Function

#End Region

#Region "Load From Scalar"

    ''' <summary>
    ''' Returns the first column of the first row from the caller's command. The result is Nothing
    ''' when no rows come back and DBNull when that value is NULL, so callers must check both before
    ''' converting.
    ''' </summary>
    Protected Shared Async Function LoadFromScalarAsync(
            ByVal scCommand As SqlCommand) As Task(Of Object)

        Return Await scCommand.ExecuteScalarAsync()
    End Function

#End Region


End Class

' Writes lists of product records to the [Product] table in bulk and builds the commands that read
' it back. Save, Sync and Delete each copy their rows into a session-local #Source temp table with
' SqlBulkCopy, run one set-based command against it, and drop the temp table in a Finally block.
' Because of this, every step must use the same open connection and, if one is given, the same
' transaction. A merge reports insert, update and delete counts read from its result rows and then
' clears the new and dirty flags on the records it was given. The other helpers turn readers into
' records and assemble COUNT and SELECT statements from where and sort fragments plus parameters.
Imports System.Data.SqlClient

Partial Friend Class DbPcsProduct
   Implements System.ComponentModel.INotifyPropertyChanged

#Region "Save Methods"

   ''' <summary>
   ''' Save array of DbPcsProduct rows. Uses temp table and Bulk Insert/Update (SQL 2008+).
   ''' </summary>
   ''' <param name="lstRecords"></param>
   ''' <param name="scConnection"></param>
   Public Shared Function Save(lstRecords As List(Of DbPcsProduct), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbPcsProduct.Changes

      ' Only records whose new or dirty flag is set are sent, so unchanged records never reach the
      ' server. For example, of three records where only the second is dirty, one row lands in
      ' #Source. If none qualify, BulkMerge still runs with an empty array, which creates and
      ' drops the temp table.
      Dim lstToSave As New LinkedList(Of DbPcsProduct)()

      ' Collect records that are new or flagged as dirty
      For Each tRecord As DbPcsProduct In lstRecords
         If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then
            lstToSave.AddLast(tRecord)
         End If
      Next

      ' Get list of records we are actually saving
      Dim atToSave = lstToSave.ToArray()

      ' Merge records
      Return BulkMerge(atToSave, True, True, False, scConnection, stTransaction)

   End Function

   ''' <summary>
   ''' Sync array of DbPcsProduct rows. Uses temp table and Bulk Merge (SQL 2008+).
   ''' Any modifications were aldready made to each row using SetFields() method
   ''' </summary>
   ''' <param name="lstRecords"></param>
   ''' <param name="scConnection"></param>
   Public Shared Function Sync(lstRecords As List(Of DbPcsProduct), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbPcsProduct.Changes

      ' Unlike Save, every record is sent whatever its flags. The delete argument of BulkMerge is
      ' True here, while Save passes False. Every passed record has its new and dirty flags
      ' cleared once the merge succeeds.
      Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)

   End Function

#End Region

#Region "Delete Methods"

   ''' <summary>
   ''' Delete array of DbPcsProduct rows. Uses temp table and Bulk Delete (SQL 2008+).
   ''' </summary>
   ''' <param name="lstRecords"></param>
   ''' <param name="scConnection"></param>
   Public Shared Function Delete(lstRecords As List(Of DbPcsProduct), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer

      ' Only each record's fldProductCode value, written by SetRowDelete, is uploaded. The result
      ' is the affected-row count from ExecuteNonQuery, not the length of the list.
      Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)

   End Function

#End Region

#Region "Private Shared Methods"

   ''' <summary>
   ''' Shared by Save and Sync. It creates #Source, uploads the rows, runs the command from
   ''' CreateBulkMerge and tallies its result rows. #Source is dropped in the Finally whether or not
   ''' the upload or merge fails.
   ''' </summary>
   Private Shared Function BulkMerge(atRecords As DbPcsProduct(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As DbPcsProduct.Changes
      Dim sccChanges As DbPcsProduct.Changes

      ' Creation sits outside the Try, so a failed CREATE skips the DROP in the Finally instead of
      ' running it against a table that does not exist.
      CreateMergeSourceTempTable(scConnection, stTransaction)

      Try

         ' Copy records to # table
         UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

         ' The three flags pass through unchanged from Save or Sync, and the fourth argument is
         ' Nothing.
         Using scmMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
            ' Merge from # to main table
            sccChanges = ProcessMerge(atRecords, scmMerge, scConnection, stTransaction)
         End Using

      Finally
         ' Drop # table
         DropSourceTempTable(scConnection, stTransaction)
      End Try

      ' Clear new and dirty flags
      For Each tCurrent In atRecords
         ' Flags are reset only when the merge returns normally, because an exception leaves the
         ' method through the Finally before this loop. On failure the records stay new or dirty,
         ' and a later Save sends them again.
         tCurrent.m_blnIsNew = False
         tCurrent.m_blnIsDirty = False
      Next


      Return sccChanges

   End Function

   ''' <summary>
   ''' Mirrors BulkMerge with a one-column #Source that holds product codes. The temp table exists
   ''' only on this connection, so the bulk copy and the delete command must share the connection
   ''' and the transaction to see it.
   ''' </summary>
   Private Shared Function BulkDelete(atRecords As DbPcsProduct(), scConnection As SqlConnection, stTransaction As SqlTransaction) As Integer
      Dim intDeletedCount As Integer

      ' Same arrangement as BulkMerge: a failed create never reaches the DROP in the Finally.
      CreateDeleteSourceTempTable(scConnection, stTransaction)

      Try
         ' The DataTable is disposed as soon as its rows are on the server, before the delete
         ' command runs.
         Using tblDelete As DataTable = CreateBulkDeleteTable()

            ' Copy records to Delete table
            For Each tCurrent In atRecords
               Dim drwNew = tblDelete.NewRow()
               ' The record fills the new row, which must then be added explicitly, since NewRow
               ' only creates a detached row carrying the table's schema.
               tCurrent.SetRowDelete(drwNew)
               tblDelete.Rows.Add(drwNew)
            Next

            ' Copy records to # table
            Using sbcBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.[Default], stTransaction)
               ' A name starting with # refers to the local temp table created earlier on this
               ' same connection.
               sbcBulkCopy.DestinationTableName = "#Source"
               ' Columns are mapped by name rather than by position, so each DataTable column name
               ' must also exist in #Source, but the order may differ.
               For Each dcCurrent As DataColumn In tblDelete.Columns
                  sbcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcCurrent.ColumnName, dcCurrent.ColumnName))
               Next

               sbcBulkCopy.WriteToServer(tblDelete)

            End Using

         End Using

         ' Runs after the bulk copy's Using block has ended, so every uploaded code is already in
         ' #Source.
         Using sqlDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
            ' Delete from main table
            intDeletedCount = sqlDelete.ExecuteNonQuery()
         End Using

      Finally
         ' Drop # table
         DropSourceTempTable(scConnection, stTransaction)
      End Try

      Return intDeletedCount

   End Function

   ''' <summary>
   ''' Executes the merge and tallies its result set. The first column of each row is read as text
   ''' and compared case-insensitively with insert, update and delete, and any other value is
   ''' ignored. For example, rows INSERT, UPDATE, INSERT give Changes(2, 1, 0).
   ''' </summary>
   Private Shared Function ProcessMerge(atRecords As DbPcsProduct(), scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As DbPcsProduct.Changes

      ' Visual Basic starts these at zero, so a kind with no result rows is reported as 0.
      Dim intInsertCount As Integer
      Dim intUpdateCount As Integer
      Dim intDeleteCount As Integer

      ' Get reader that gets changes
      Using sdrChanges As SqlDataReader = scMerge.ExecuteReader()

         Try

            While sdrChanges.Read()

               ' ToLower makes INSERT and insert count alike.
               Select Case CStr(sdrChanges(0)).ToLower()

                  Case "insert"
                     intInsertCount += 1

                  Case "update"
                     intUpdateCount += 1

                  Case "delete"
                     intDeleteCount += 1

               End Select

            End While

         Finally
            ' Close reader
            sdrChanges.Close()
         End Try

      End Using

      ' The arguments follow the order insert, update, delete.
      Return New DbPcsProduct.Changes(intInsertCount, intUpdateCount, intDeleteCount)

   End Function

   ''' <summary>
   ''' Builds an in-memory table shaped by CreateBulkMergeTable, lets each record fill one row
   ''' through SetRowMerge, and copies all the rows to #Source in a single SqlBulkCopy call.
   ''' __RecordIndex__ is not among the literal column names, so the server numbers it itself,
   ''' starting at 0.
   ''' </summary>
   Private Shared Sub UploadMergeRecordsToTemp(atRecords As DbPcsProduct(), scConnection As SqlConnection, stTransaction As SqlTransaction)

      Using tblInsert As DataTable = CreateBulkMergeTable()

         ' Copy records to insert table
         For Each tCurrent In atRecords
            Dim drwNew = tblInsert.NewRow()
            tCurrent.SetRowMerge(drwNew)
            tblInsert.Rows.Add(drwNew)
         Next

         ' Copy records to # table
         Using sbcBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.[Default], stTransaction)
            sbcBulkCopy.DestinationTableName = "#Source"
            ' These are name-based mappings, as in BulkDelete, so renaming a column in only one of
            ' CreateBulkMergeTable or CreateMergeSourceTempTable breaks the copy.
            For Each dcCurrent As DataColumn In tblInsert.Columns
               sbcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcCurrent.ColumnName, dcCurrent.ColumnName))
            Next

            ' Values are converted to the #Source column types here. A Decimal must fit its MONEY,
            ' SMALLMONEY or DECIMAL(29,9) target, or the whole write fails.
            sbcBulkCopy.WriteToServer(tblInsert)

         End Using

      End Using

   End Sub

   ''' <summary>
   ''' Defines #Source with one column per column of CreateBulkMergeTable. It adds __RecordIndex__,
   ''' an identity starting at 0 and stepping by 1, and __MODIFIED__, a NOT NULL bit. Creating a
   ''' second #Source on the same connection without dropping the first fails, which is why each
   ''' create is paired with DropSourceTempTable.
   ''' </summary>
   Protected Shared Sub CreateMergeSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)

      ' The SQL types follow the .NET types in CreateBulkMergeTable. String maps to VARCHAR or
      ' NVARCHAR(MAX), Long to BIGINT, Integer to INT, Short to SMALLINT, Boolean to BIT, Decimal
      ' to MONEY, SMALLMONEY or DECIMAL(29,9), and DateTime to DATETIME. Changing one side needs
      ' the matching change on the other.
      Dim strSQL = "CREATE TABLE [#Source] ([fldProductCode] VARCHAR(MAX), [fldProductEANBarcode] BIGINT, [fldProductGeneralStatement] NVARCHAR(MAX), [fldProductDescription] NVARCHAR(MAX), [fldProductFixWeight] MONEY, [fldProductMinWeight] MONEY, [fldProductMaxWeight] MONEY, [fldProductMSAGrade] SMALLINT, [fldProductHungStyle] VARCHAR(MAX), [fldMSAGrillGradeID] BIGINT, [fldMSACornGradeID] BIGINT, [fldMSARoastGradeID] BIGINT, [fldMSAStirFryGradeID] BIGINT, [fldMSASlowCookGradeID] BIGINT, [fldMSAThinSliceGradeID] BIGINT, [fldProductActive] BIT, [fldProductEnterPieces] BIT, [fldProductPrice] SMALLMONEY, [fldProductUseExpiry] BIT, [fldProductTareWeight] MONEY, [fldProductTypeID] INT, [fldProductTax] BIT, [fldProductWeightBase] BIT, [fldSpecieCode] SMALLINT, [fldProductPackage] VARCHAR(MAX), [fldProductGrade] VARCHAR(MAX), [fldProductAccountingCode] VARCHAR(MAX), [fldProductMinLevel] SMALLMONEY, [fldProductValue] SMALLMONEY, [fldProductLevel] SMALLMONEY, [fldProductPieces] INT, [fldProductMinLevel2] SMALLMONEY, [fldProductMaxLevel] SMALLMONEY, [fldProductLevelDays] VARCHAR(MAX), [fldProductLevelDays2] VARCHAR(MAX), [fldProductLastPrint] DATETIME, [fldProductTriger] BIT, [fldProductLastWarning] DATETIME, [fldProductMaxLevel2] SMALLMONEY, [fldProductLevelWeight] MONEY, [fldProductCounter] BIT, [fldProductShelfSize] INT, [fldProductPicked] INT, [fldProductLocationID] BIGINT, [fldProductCustCode] VARCHAR(MAX), [fldProductNonInventory] BIT, [fldProductPackets] SMALLMONEY, [fldProductPacked] SMALLMONEY, [fldProductPackedWeight] MONEY, [fldProductNutritionAllergens] VARCHAR(MAX), [fldProductNutritionIngredients] VARCHAR(MAX), [fldProductNutritionPotassium] SMALLMONEY, [fldProductNutritionSodium] SMALLMONEY, [fldProductNutritionSugars] SMALLMONEY, [fldProductNutritionCarbTotal] SMALLMONEY, [fldProductNutritionFat] SMALLMONEY, [fldProductNutritionFatTotal] SMALLMONEY, [fldProductNutritionProtein] SMALLMONEY, [fldProductNutritionEnergy] SMALLMONEY, [fldProductNutritionSize] SMALLMONEY, [fldProductNutritionServes] SMALLMONEY, [fldProductCategoryID] BIGINT, [fldProductCustom1] VARCHAR(MAX), [fldProductCustom2] VARCHAR(MAX), [fldProductCustom3] VARCHAR(MAX), [fldProductCustomText1] VARCHAR(MAX), [fldProductCustomText2] VARCHAR(MAX), [fldProductRetailReadyPackage] VARCHAR(MAX), [fldPriceRetailCost] SMALLMONEY, [fldPriceRetailPrice1] SMALLMONEY, [fldPriceRetailPrice2] SMALLMONEY, [fldPriceRetailPrice3] SMALLMONEY, [fldPriceRetailPrice4] SMALLMONEY, [fldPriceRetailPrice5] SMALLMONEY, [fldPriceRetailPrice6] SMALLMONEY, [fldProductRetailReadyDescription] VARCHAR(MAX), [fldProductPickedTarget] INT, [fldProductPickedTargetWeight] SMALLMONEY, [fldProductRetailReadyFixWeight] SMALLMONEY, [fldProductPiecesDependent] BIT, [fldPriceRetailPrice7] SMALLMONEY, [fldPriceRetailPrice8] SMALLMONEY, [fldPriceRetailPrice9] SMALLMONEY, [fldPriceRetailPrice10] SMALLMONEY, [fldProductHideReplenishment] BIT, [fldProductWarningDays] INT, [fldMSAShabuShabuGradeID] BIGINT, [fldMSAYakinikuGradeID] BIGINT, [fldProductFrozen] BIT, [fldProductExport] BIT, [fldProductCustom4] VARCHAR(MAX), [fldProductCustom5] VARCHAR(MAX), [ProductIsSynch] BIT, [ProductLabel] NVARCHAR(MAX), [ProductPrice2] DECIMAL(29,9), [ProductPosForeColor] VARCHAR(MAX), [ProductPosBackColor] VARCHAR(MAX), [ProductPosSortOrder] INT, [ProductMinPrice] DECIMAL(29,9), [PosAllowDiscount] BIT, [IgnoreVariableMeasure] BIT, [ProductGLCode] NVARCHAR(MAX), [fldMSARoastCombiOvenGradeID] INT, [fldMSASousVideDicedGradeID] INT, [fldMSARoastCold2GradeID] INT, [fldMSARoastCold10GradeID] INT, [fldModifiedDate] DATETIME, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
      ' The transaction is passed because SqlClient refuses to run a command on a connection with
      ' a pending local transaction unless the command carries it.
      Using scmCommand As New SqlCommand(strSQL, scConnection, stTransaction)
         ' CommandTimeout is in seconds. The temp-table, count and select commands in this class
         ' all use SQLTIMEOUT.
         scmCommand.CommandTimeout = SQLTIMEOUT
         scmCommand.ExecuteNonQuery()
      End Using

   End Sub

   ''' <summary>
   ''' Delete variant of #Source, matching CreateBulkDeleteTable: only the product code column, with
   ''' no identity or flag columns.
   ''' </summary>
   Protected Shared Sub CreateDeleteSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)

      Dim strSQL = "CREATE TABLE [#Source] ([fldProductCode] VARCHAR(MAX))"
      Using scmCommand As New SqlCommand(strSQL, scConnection, stTransaction)
         scmCommand.CommandTimeout = SQLTIMEOUT
         scmCommand.ExecuteNonQuery()
      End Using

   End Sub

   ''' <summary>
   ''' Shared cleanup for both temp-table shapes. It runs from the Finally of BulkMerge and
   ''' BulkDelete, inside the same transaction as the work it follows.
   ''' </summary>
   Protected Shared Sub DropSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)

      Dim strSQL = "DROP TABLE [#Source]"
      Using scmCommand As New SqlCommand(strSQL, scConnection, stTransaction)
         scmCommand.CommandTimeout = SQLTIMEOUT
         scmCommand.ExecuteNonQuery()
      End Using

   End Sub

   ''' <summary>
   ''' In-memory schema used to stage merge rows. Its column names must match #Source exactly, since
   ''' the bulk copy maps columns by name.
   ''' </summary>
   Private Shared Function CreateBulkMergeTable() As System.Data.DataTable

      ' The name Product does not affect the upload, because SqlBulkCopy writes to
      ' DestinationTableName.
      Dim tblBulkMerge As New DataTable("Product")

      With tblBulkMerge.Columns

         .Add("fldProductCode", GetType(String))
         .Add("fldProductEANBarcode", GetType(Long))
         .Add("fldProductGeneralStatement", GetType(String))
         .Add("fldProductDescription", GetType(String))
         .Add("fldProductFixWeight", GetType(Decimal))
         .Add("fldProductMinWeight", GetType(Decimal))
         .Add("fldProductMaxWeight", GetType(Decimal))
         .Add("fldProductMSAGrade", GetType(Short))
         .Add("fldProductHungStyle", GetType(String))
         .Add("fldMSAGrillGradeID", GetType(Long))
         .Add("fldMSACornGradeID", GetType(Long))
         .Add("fldMSARoastGradeID", GetType(Long))
         .Add("fldMSAStirFryGradeID", GetType(Long))
         .Add("fldMSASlowCookGradeID", GetType(Long))
         .Add("fldMSAThinSliceGradeID", GetType(Long))
         .Add("fldProductActive", GetType(Boolean))
         .Add("fldProductEnterPieces", GetType(Boolean))
         ' Goes to a SMALLMONEY column, whose range is roughly plus or minus 214,748.3648. A price
         ' of 300000 therefore fails during WriteToServer.
         .Add("fldProductPrice", GetType(Decimal))
         .Add("fldProductUseExpiry", GetType(Boolean))
         .Add("fldProductTareWeight", GetType(Decimal))
         .Add("fldProductTypeID", GetType(Integer))
         .Add("fldProductTax", GetType(Boolean))
         .Add("fldProductWeightBase", GetType(Boolean))
         .Add("fldSpecieCode", GetType(Short))
         .Add("fldProductPackage", GetType(String))
         .Add("fldProductGrade", GetType(String))
         .Add("fldProductAccountingCode", GetType(String))
         .Add("fldProductMinLevel", GetType(Decimal))
         .Add("fldProductValue", GetType(Decimal))
         .Add("fldProductLevel", GetType(Decimal))
         .Add("fldProductPieces", GetType(Integer))
         .Add("fldProductMinLevel2", GetType(Decimal))
         .Add("fldProductMaxLevel", GetType(Decimal))
         .Add("fldProductLevelDays", GetType(String))
         .Add("fldProductLevelDays2", GetType(String))
         .Add("fldProductLastPrint", GetType(DateTime))
         .Add("fldProductTriger", GetType(Boolean))
         .Add("fldProductLastWarning", GetType(DateTime))
         .Add("fldProductMaxLevel2", GetType(Decimal))
         .Add("fldProductLevelWeight", GetType(Decimal))
         .Add("fldProductCounter", GetType(Boolean))
         .Add("fldProductShelfSize", GetType(Integer))
         .Add("fldProductPicked", GetType(Integer))
         .Add("fldProductLocationID", GetType(Long))
         .Add("fldProductCustCode", GetType(String))
         .Add("fldProductNonInventory", GetType(Boolean))
         .Add("fldProductPackets", GetType(Decimal))
         .Add("fldProductPacked", GetType(Decimal))
         .Add("fldProductPackedWeight", GetType(Decimal))
         .Add("fldProductNutritionAllergens", GetType(String))
         .Add("fldProductNutritionIngredients", GetType(String))
         .Add("fldProductNutritionPotassium", GetType(Decimal))
         .Add("fldProductNutritionSodium", GetType(Decimal))
         .Add("fldProductNutritionSugars", GetType(Decimal))
         .Add("fldProductNutritionCarbTotal", GetType(Decimal))
         .Add("fldProductNutritionFat", GetType(Decimal))
         .Add("fldProductNutritionFatTotal", GetType(Decimal))
         .Add("fldProductNutritionProtein", GetType(Decimal))
         .Add("fldProductNutritionEnergy", GetType(Decimal))
         .Add("fldProductNutritionSize", GetType(Decimal))
         .Add("fldProductNutritionServes", GetType(Decimal))
         .Add("fldProductCategoryID", GetType(Long))
         .Add("fldProductCustom1", GetType(String))
         .Add("fldProductCustom2", GetType(String))
         .Add("fldProductCustom3", GetType(String))
         .Add("fldProductCustomText1", GetType(String))
         .Add("fldProductCustomText2", GetType(String))
         .Add("fldProductRetailReadyPackage", GetType(String))
         .Add("fldPriceRetailCost", GetType(Decimal))
         .Add("fldPriceRetailPrice1", GetType(Decimal))
         .Add("fldPriceRetailPrice2", GetType(Decimal))
         .Add("fldPriceRetailPrice3", GetType(Decimal))
         .Add("fldPriceRetailPrice4", GetType(Decimal))
         .Add("fldPriceRetailPrice5", GetType(Decimal))
         .Add("fldPriceRetailPrice6", GetType(Decimal))
         .Add("fldProductRetailReadyDescription", GetType(String))
         .Add("fldProductPickedTarget", GetType(Integer))
         .Add("fldProductPickedTargetWeight", GetType(Decimal))
         .Add("fldProductRetailReadyFixWeight", GetType(Decimal))
         .Add("fldProductPiecesDependent", GetType(Boolean))
         .Add("fldPriceRetailPrice7", GetType(Decimal))
         .Add("fldPriceRetailPrice8", GetType(Decimal))
         .Add("fldPriceRetailPrice9", GetType(Decimal))
         .Add("fldPriceRetailPrice10", GetType(Decimal))
         .Add("fldProductHideReplenishment", GetType(Boolean))
         .Add("fldProductWarningDays", GetType(Integer))
         .Add("fldMSAShabuShabuGradeID", GetType(Long))
         .Add("fldMSAYakinikuGradeID", GetType(Long))
         .Add("fldProductFrozen", GetType(Boolean))
         .Add("fldProductExport", GetType(Boolean))
         .Add("fldProductCustom4", GetType(String))
         .Add("fldProductCustom5", GetType(String))
         .Add("ProductIsSynch", GetType(Boolean))
         .Add("ProductLabel", GetType(String))
         .Add("ProductPrice2", GetType(Decimal))
         .Add("ProductPosForeColor", GetType(String))
         .Add("ProductPosBackColor", GetType(String))
         .Add("ProductPosSortOrder", GetType(Integer))
         .Add("ProductMinPrice", GetType(Decimal))
         .Add("PosAllowDiscount", GetType(Boolean))
         .Add("IgnoreVariableMeasure", GetType(Boolean))
         .Add("ProductGLCode", GetType(String))
         .Add("fldMSARoastCombiOvenGradeID", GetType(Integer))
         .Add("fldMSASousVideDicedGradeID", GetType(Integer))
         .Add("fldMSARoastCold2GradeID", GetType(Integer))
         .Add("fldMSARoastCold10GradeID", GetType(Integer))
         .Add("fldModifiedDate", GetType(DateTime))
         ' The column name comes from BULK_MERGE_MODIFIED_FLAG_FIELD and must name a #Source
         ' column. Unmapped #Source columns are filled by the server, and __MODIFIED__ is NOT
         ' NULL, so it needs a value from the upload.
         .Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))

      End With

      Return tblBulkMerge

   End Function

   ''' <summary>
   ''' One-column schema for deletes. fldProductCode is the only value uploaded for each record.
   ''' </summary>
   Private Shared Function CreateBulkDeleteTable() As System.Data.DataTable

      Dim tblBulkDelete As New DataTable("Product")

      With tblBulkDelete.Columns

         .Add("fldProductCode", GetType(String))

      End With

      Return tblBulkDelete

   End Function

   ''' <summary>
   ''' Returns the first column of the first row, or Nothing when there are no rows, which suits the
   ''' single value yielded by a CreateCount command.
   ''' </summary>
   Protected Shared Function LoadFromScalar(scCommand As SqlCommand) As Object
      Return scCommand.ExecuteScalar()
   End Function

   ''' <summary>
   ''' Reads at most one row: the first becomes a record through the reader constructor and any
   ''' further rows are ignored. With no rows the result is Nothing, so callers must check for it.
   ''' </summary>
   Protected Shared Function LoadFromCommand(scCommand As SqlCommand) As DbPcsProduct
      Dim tRecord As DbPcsProduct = Nothing

      Using drReader As SqlDataReader = scCommand.ExecuteReader()

         Try
            If drReader.Read() Then
               tRecord = New DbPcsProduct(drReader)
            End If
         Finally
            drReader.Close()
         End Try

      End Using

      Return tRecord
   End Function

   ''' <summary>
   ''' Same pattern as LoadFromCommand but keeps every row in reader order. With no rows it returns
   ''' an empty list rather than Nothing.
   ''' </summary>
   Protected Shared Function LoadFromCommandList(scCommand As SqlCommand) As List(Of DbPcsProduct)
      ' The function name doubles as the local result variable, so the list exists before the
      ' reader opens.
      LoadFromCommandList = New List(Of DbPcsProduct)()

      Using drReader As SqlDataReader = scCommand.ExecuteReader()

         Try
            While drReader.Read()
               LoadFromCommandList.Add(New DbPcsProduct(drReader))
            End While

         Finally
            drReader.Close()
         End Try

      End Using

      Return LoadFromCommandList
   End Function

   ''' <summary>
   ''' Both the type and the value are set, so SqlClient does not infer the type from the value. SQL
   ''' NULL needs DBNull.Value, since a parameter whose Value is Nothing is not sent.
   ''' </summary>
   Protected Shared Function CreateParam(strName As String, sdtType As SqlDbType, objValue As Object) As SqlParameter
      Return New SqlParameter(strName, sdtType) With {.Value = objValue}
   End Function

   ''' <summary>
   ''' Builds SELECT COUNT(*) FROM [Product] with optional filters. The caller receives a new
   ''' command and is responsible for disposing it.
   ''' </summary>
   Protected Shared Function CreateCount(astrWhere As String(), aspParams As SqlParameter(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
      Dim strSQL = "SELECT COUNT(*)" & vbCrLf &
         "FROM [Product]"

      If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
         ' Each fragment is wrapped in parentheses and joined with AND, so an OR inside one
         ' fragment cannot spill into the others. For example, {"A = @a", "B > 1 OR C = 2"} gives
         ' WHERE (A = @a) AND (B > 1 OR C = 2). Fragments go in as raw SQL text, so values belong
         ' in aspParams.
         strSQL += vbCrLf & "WHERE (" + String.Join(")" & vbCrLf & "AND (", astrWhere) + ")"
      End If

      CreateCount = New SqlCommand(strSQL, scConnection, stTransaction)
      CreateCount.CommandTimeout = SQLTIMEOUT

      If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
         ' AddRange attaches these exact SqlParameter objects. A SqlParameter can belong to only
         ' one parameter collection at a time, so the same array cannot be reused for another
         ' command while this one holds it.
         CreateCount.Parameters.AddRange(aspParams)
      End If

   End Function

   Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), astrSort As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
      ' A limit of -1 leaves out TOP, so every matching row is returned.
      Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
   End Function

   Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), astrSort As String(), intLimit As Integer, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
      Dim strSQL As String

      ' Any negative limit leaves out TOP. A limit of 0 is kept and yields TOP (0), which returns
      ' no rows. For example, 25 gives SELECT TOP (25) followed by the column list.
      If intLimit < 0 Then
         strSQL = "SELECT "
      Else
         strSQL = "SELECT TOP (" & intLimit & ") "
      End If

      ' Lists the same columns, in the same order, as CreateBulkMergeTable, without the modified
      ' flag. Readers over this list are what LoadFromCommand and LoadFromCommandList pass to the
      ' record constructor.
      strSQL +=
         "[fldProductCode], [fldProductEANBarcode], [fldProductGeneralStatement], [fldProductDescription], [fldProductFixWeight], [fldProductMinWeight], [fldProductMaxWeight], [fldProductMSAGrade], [fldProductHungStyle], [fldMSAGrillGradeID], [fldMSACornGradeID], [fldMSARoastGradeID], [fldMSAStirFryGradeID], [fldMSASlowCookGradeID], [fldMSAThinSliceGradeID], [fldProductActive], [fldProductEnterPieces], [fldProductPrice], [fldProductUseExpiry], [fldProductTareWeight], [fldProductTypeID], [fldProductTax], [fldProductWeightBase], [fldSpecieCode], [fldProductPackage], [fldProductGrade], [fldProductAccountingCode], [fldProductMinLevel], [fldProductValue], [fldProductLevel], [fldProductPieces], [fldProductMinLevel2], [fldProductMaxLevel], [fldProductLevelDays], [fldProductLevelDays2], [fldProductLastPrint], [fldProductTriger], [fldProductLastWarning], [fldProductMaxLevel2], [fldProductLevelWeight], [fldProductCounter], [fldProductShelfSize], [fldProductPicked], [fldProductLocationID], [fldProductCustCode], [fldProductNonInventory], [fldProductPackets], [fldProductPacked], [fldProductPackedWeight], [fldProductNutritionAllergens], [fldProductNutritionIngredients], [fldProductNutritionPotassium], [fldProductNutritionSodium], [fldProductNutritionSugars], [fldProductNutritionCarbTotal], [fldProductNutritionFat], [fldProductNutritionFatTotal], [fldProductNutritionProtein], [fldProductNutritionEnergy], [fldProductNutritionSize], [fldProductNutritionServes], [fldProductCategoryID], [fldProductCustom1], [fldProductCustom2], [fldProductCustom3], [fldProductCustomText1], [fldProductCustomText2], [fldProductRetailReadyPackage], [fldPriceRetailCost], [fldPriceRetailPrice1], [fldPriceRetailPrice2], [fldPriceRetailPrice3], [fldPriceRetailPrice4], [fldPriceRetailPrice5], [fldPriceRetailPrice6], [fldProductRetailReadyDescription], [fldProductPickedTarget], [fldProductPickedTargetWeight], [fldProductRetailReadyFixWeight], [fldProductPiecesDependent], [fldPriceRetailPrice7], [fldPriceRetailPrice8], [fldPriceRetailPrice9], [fldPriceRetailPrice10], [fldProductHideReplenishment], [fldProductWarningDays], [fldMSAShabuShabuGradeID], [fldMSAYakinikuGradeID], [fldProductFrozen], [fldProductExport], [fldProductCustom4], [fldProductCustom5], [ProductIsSynch], [ProductLabel], [ProductPrice2], [ProductPosForeColor], [ProductPosBackColor], [ProductPosSortOrder], [ProductMinPrice], [PosAllowDiscount], [IgnoreVariableMeasure], [ProductGLCode], [fldMSARoastCombiOvenGradeID], [fldMSASousVideDicedGradeID], [fldMSARoastCold2GradeID], [fldMSARoastCold10GradeID], [fldModifiedDate]" & vbCrLf &
         "FROM [Product]"

      If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
         strSQL += vbCrLf & "WHERE (" + String.Join(")" & vbCrLf & "AND (", astrWhere) + ")"
      End If

      If astrSort IsNot Nothing AndAlso astrSort.Length > 0 Then
         ' Sort fragments are joined with commas in the given order, for example
         ' {"fldProductDescription", "fldProductCode DESC"}. ORDER BY is appended after WHERE, so
         ' both may be present.
         strSQL += vbCrLf & "ORDER BY " + String.Join(", ", astrSort)
      End If
      Dim tCommand = New SqlCommand(strSQL, scConnection, stTransaction)
      tCommand.CommandTimeout = SQLTIMEOUT

      If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
         tCommand.Parameters.AddRange(aspParams)
      End If

      ' Returns a new command that the caller must dispose.
      CreateSelect = tCommand

   End Function

#End Region

End Class

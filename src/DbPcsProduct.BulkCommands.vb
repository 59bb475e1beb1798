' Builds the SQL commands that copy rows between a session temporary table [#Source] and the
' [Product] table. It also initialises the static lookups the class needs: the bracketed column
' list, and a reflection map behind an indexed retail-price property. CreateBulkMerge and
' CreateBulkDelete both pair rows on the same NULL-aware product-code test and return commands
' bound to the caller's connection and transaction. [#Source] is a local temporary table, so it
' must already exist and be filled on that same connection before either command runs. The nested
' Ordinals class holds one integer position per table column.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient


Partial Friend Class DbPcsProduct
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Creates a Bulk INSERT and/or UPDATE and/or DELETE command, using SQL MERGE.
    ''' </summary>
    ''' <param name="blnInsert">Specifies if the INSERT part of the command is to be generated.</param>
    ''' <param name="blnUpdate">Specifies if the UPDATE part of the command is to be generated.</param>
    ''' <param name="blnDelete">Specifies if the DELETE part of the command is to be generated.</param>
    ''' <param name="astrPartitionFields">When specified, rows are only matched where the specified fields are equal, and the DELETE
    ''' clause of the statement will only apply to rows where the specified fields match the parameters of the same name - allowing
    ''' partial deletion of the destination table.</param>
    Private Shared Function CreateBulkMerge(blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, astrPartitionFields As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strSql As String

        ' Rows pair when both product codes are non-NULL and equal, or when both are NULL, since a
        ' plain = never matches two NULLs. For example, 'A1' pairs with 'A1', and NULL pairs with
        ' NULL, but NULL never pairs with 'A1'. COLLATE DATABASE_DEFAULT on both sides avoids a
        ' collation conflict between the temporary table, which lives in tempdb, and the [Product]
        ' column. The @Output table variable collects one row per affected record.
        strSql = "DECLARE @Output TABLE([__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbCrLf &
                 "MERGE INTO [Product] AS d" & vbCrLf &
                 "USING [#Source] AS s" & vbCrLf &
                 "ON (((d.[fldProductCode] IS NOT NULL AND s.[fldProductCode] IS NOT NULL AND d.[fldProductCode] COLLATE DATABASE_DEFAULT = s.[fldProductCode] COLLATE DATABASE_DEFAULT) OR (d.[fldProductCode] IS NULL AND s.[fldProductCode] IS NULL)))" & vbCrLf
        ' A Nothing or empty array adds nothing, so rows are matched on product code alone.
        If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
            ' Each partition field adds plain equality to the ON clause. For example,
            ' {"fldSpecieCode"} appends "AND (d.[fldSpecieCode] = s.[fldSpecieCode])". Because
            ' this is plain =, rows whose partition value is NULL on either side never match. Such
            ' rows then fall into the NOT MATCHED branches.
            strSql &= "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField As String) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray()) & ")" & vbCrLf
        End If

        ' Source rows with no partner in [Product] are inserted with every column, including the
        ' key [fldProductCode]. The column list and the VALUES list must stay in the same order,
        ' one-to-one.
        If blnInsert Then
            strSql &= "WHEN NOT MATCHED BY TARGET" & vbCrLf &
                      "    THEN INSERT ([fldProductCode], [fldProductEANBarcode], [fldProductGeneralStatement], [fldProductDescription], [fldProductFixWeight], [fldProductMinWeight], [fldProductMaxWeight], [fldProductMSAGrade], [fldProductHungStyle], [fldMSAGrillGradeID], [fldMSACornGradeID], [fldMSARoastGradeID], [fldMSAStirFryGradeID], [fldMSASlowCookGradeID], [fldMSAThinSliceGradeID], [fldProductActive], [fldProductEnterPieces], [fldProductPrice], [fldProductUseExpiry], [fldProductTareWeight], [fldProductTypeID], [fldProductTax], [fldProductWeightBase], [fldSpecieCode], [fldProductPackage], [fldProductGrade], [fldProductAccountingCode], [fldProductMinLevel], [fldProductValue], [fldProductLevel], [fldProductPieces], [fldProductMinLevel2], [fldProductMaxLevel], [fldProductLevelDays], [fldProductLevelDays2], [fldProductLastPrint], [fldProductTriger], [fldProductLastWarning], [fldProductMaxLevel2], [fldProductLevelWeight], [fldProductCounter], [fldProductShelfSize], [fldProductPicked], [fldProductLocationID], [fldProductCustCode], [fldProductNonInventory], [fldProductPackets], [fldProductPacked], [fldProductPackedWeight], [fldProductNutritionAllergens], [fldProductNutritionIngredients], [fldProductNutritionPotassium], [fldProductNutritionSodium], [fldProductNutritionSugars], [fldProductNutritionCarbTotal], [fldProductNutritionFat], [fldProductNutritionFatTotal], [fldProductNutritionProtein], [fldProductNutritionEnergy], [fldProductNutritionSize], [fldProductNutritionServes], [fldProductCategoryID], [fldProductCustom1], [fldProductCustom2], [fldProductCustom3], [fldProductCustomText1], [fldProductCustomText2], [fldProductRetailReadyPackage], [fldPriceRetailCost], [fldPriceRetailPrice1], [fldPriceRetailPrice2], [fldPriceRetailPrice3], [fldPriceRetailPrice4], [fldPriceRetailPrice5], [fldPriceRetailPrice6], [fldProductRetailReadyDescription], [fldProductPickedTarget], [fldProductPickedTargetWeight], [fldProductRetailReadyFixWeight], [fldProductPiecesDependent], [fldPriceRetailPrice7], [fldPriceRetailPrice8], [fldPriceRetailPrice9], [fldPriceRetailPrice10], [fldProductHideReplenishment], [fldProductWarningDays], [fldMSAShabuShabuGradeID], [fldMSAYakinikuGradeID], [fldProductFrozen], [fldProductExport], [fldProductCustom4], [fldProductCustom5], [ProductIsSynch], [ProductLabel], [ProductPrice2], [ProductPosForeColor], [ProductPosBackColor], [ProductPosSortOrder], [ProductMinPrice], [PosAllowDiscount], [IgnoreVariableMeasure], [ProductGLCode], [fldMSARoastCombiOvenGradeID], [fldMSASousVideDicedGradeID], [fldMSARoastCold2GradeID], [fldMSARoastCold10GradeID], [fldModifiedDate])" & vbCrLf &
                      "    VALUES (s.[fldProductCode], s.[fldProductEANBarcode], s.[fldProductGeneralStatement], s.[fldProductDescription], s.[fldProductFixWeight], s.[fldProductMinWeight], s.[fldProductMaxWeight], s.[fldProductMSAGrade], s.[fldProductHungStyle], s.[fldMSAGrillGradeID], s.[fldMSACornGradeID], s.[fldMSARoastGradeID], s.[fldMSAStirFryGradeID], s.[fldMSASlowCookGradeID], s.[fldMSAThinSliceGradeID], s.[fldProductActive], s.[fldProductEnterPieces], s.[fldProductPrice], s.[fldProductUseExpiry], s.[fldProductTareWeight], s.[fldProductTypeID], s.[fldProductTax], s.[fldProductWeightBase], s.[fldSpecieCode], s.[fldProductPackage], s.[fldProductGrade], s.[fldProductAccountingCode], s.[fldProductMinLevel], s.[fldProductValue], s.[fldProductLevel], s.[fldProductPieces], s.[fldProductMinLevel2], s.[fldProductMaxLevel], s.[fldProductLevelDays], s.[fldProductLevelDays2], s.[fldProductLastPrint], s.[fldProductTriger], s.[fldProductLastWarning], s.[fldProductMaxLevel2], s.[fldProductLevelWeight], s.[fldProductCounter], s.[fldProductShelfSize], s.[fldProductPicked], s.[fldProductLocationID], s.[fldProductCustCode], s.[fldProductNonInventory], s.[fldProductPackets], s.[fldProductPacked], s.[fldProductPackedWeight], s.[fldProductNutritionAllergens], s.[fldProductNutritionIngredients], s.[fldProductNutritionPotassium], s.[fldProductNutritionSodium], s.[fldProductNutritionSugars], s.[fldProductNutritionCarbTotal], s.[fldProductNutritionFat], s.[fldProductNutritionFatTotal], s.[fldProductNutritionProtein], s.[fldProductNutritionEnergy], s.[fldProductNutritionSize], s.[fldProductNutritionServes], s.[fldProductCategoryID], s.[fldProductCustom1], s.[fldProductCustom2], s.[fldProductCustom3], s.[fldProductCustomText1], s.[fldProductCustomText2], s.[fldProductRetailReadyPackage], s.[fldPriceRetailCost], s.[fldPriceRetailPrice1], s.[fldPriceRetailPrice2], s.[fldPriceRetailPrice3], s.[fldPriceRetailPrice4], s.[fldPriceRetailPrice5], s.[fldPriceRetailPrice6], s.[fldProductRetailReadyDescription], s.[fldProductPickedTarget], s.[fldProductPickedTargetWeight], s.[fldProductRetailReadyFixWeight], s.[fldProductPiecesDependent], s.[fldPriceRetailPrice7], s.[fldPriceRetailPrice8], s.[fldPriceRetailPrice9], s.[fldPriceRetailPrice10], s.[fldProductHideReplenishment], s.[fldProductWarningDays], s.[fldMSAShabuShabuGradeID], s.[fldMSAYakinikuGradeID], s.[fldProductFrozen], s.[fldProductExport], s.[fldProductCustom4], s.[fldProductCustom5], s.[ProductIsSynch], s.[ProductLabel], s.[ProductPrice2], s.[ProductPosForeColor], s.[ProductPosBackColor], s.[ProductPosSortOrder], s.[ProductMinPrice], s.[PosAllowDiscount], s.[IgnoreVariableMeasure], s.[ProductGLCode], s.[fldMSARoastCombiOvenGradeID], s.[fldMSASousVideDicedGradeID], s.[fldMSARoastCold2GradeID], s.[fldMSARoastCold10GradeID], s.[fldModifiedDate])" & vbCrLf
        End If

        ' Without partition fields, every [Product] row that has no partner in [#Source] is
        ' deleted. So a source holding only codes A and B removes all other products. With
        ' partition fields, deletion is limited to target rows whose partition columns equal the
        ' matching command parameters.
        If blnDelete Then
            If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
                ' Each field becomes a parameter reference such as "@fldSpecieCode". Only the
                ' column side is escaped, so field names must also be valid parameter names. The
                ' caller has to add parameters with exactly these names to the returned command
                ' before running it, or SQL Server reports an undeclared variable.
                strSql &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField As String) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray()) & ")" & vbCrLf
            Else
                strSql &= "WHEN NOT MATCHED BY SOURCE" & vbCrLf
            End If
            ' This line is appended in both branches above, so the THEN DELETE action always
            ' follows whichever NOT MATCHED BY SOURCE condition was chosen.
            strSql &= "    THEN DELETE" & vbCrLf
        End If

        ' Matched rows are updated only when the modified-flag column equals 1. A matched row with
        ' any other flag value is left untouched and yields no output row. The flag column is
        ' referenced without an alias, so its name must resolve unambiguously between [Product]
        ' and [#Source].
        If blnUpdate Then
            ' Every column except [fldProductCode] is overwritten. The key is left out because it
            ' is already equal on both sides, or NULL on both sides, for any matched pair.
            strSql &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbCrLf &
                      "    THEN UPDATE SET d.[fldProductEANBarcode] = s.[fldProductEANBarcode], d.[fldProductGeneralStatement] = s.[fldProductGeneralStatement], d.[fldProductDescription] = s.[fldProductDescription], d.[fldProductFixWeight] = s.[fldProductFixWeight], d.[fldProductMinWeight] = s.[fldProductMinWeight], d.[fldProductMaxWeight] = s.[fldProductMaxWeight], d.[fldProductMSAGrade] = s.[fldProductMSAGrade], d.[fldProductHungStyle] = s.[fldProductHungStyle], d.[fldMSAGrillGradeID] = s.[fldMSAGrillGradeID], d.[fldMSACornGradeID] = s.[fldMSACornGradeID], d.[fldMSARoastGradeID] = s.[fldMSARoastGradeID], d.[fldMSAStirFryGradeID] = s.[fldMSAStirFryGradeID], d.[fldMSASlowCookGradeID] = s.[fldMSASlowCookGradeID], d.[fldMSAThinSliceGradeID] = s.[fldMSAThinSliceGradeID], d.[fldProductActive] = s.[fldProductActive], d.[fldProductEnterPieces] = s.[fldProductEnterPieces], d.[fldProductPrice] = s.[fldProductPrice], d.[fldProductUseExpiry] = s.[fldProductUseExpiry], d.[fldProductTareWeight] = s.[fldProductTareWeight], d.[fldProductTypeID] = s.[fldProductTypeID], d.[fldProductTax] = s.[fldProductTax], d.[fldProductWeightBase] = s.[fldProductWeightBase], d.[fldSpecieCode] = s.[fldSpecieCode], d.[fldProductPackage] = s.[fldProductPackage], d.[fldProductGrade] = s.[fldProductGrade], d.[fldProductAccountingCode] = s.[fldProductAccountingCode], d.[fldProductMinLevel] = s.[fldProductMinLevel], d.[fldProductValue] = s.[fldProductValue], d.[fldProductLevel] = s.[fldProductLevel], d.[fldProductPieces] = s.[fldProductPieces], d.[fldProductMinLevel2] = s.[fldProductMinLevel2], d.[fldProductMaxLevel] = s.[fldProductMaxLevel], d.[fldProductLevelDays] = s.[fldProductLevelDays], d.[fldProductLevelDays2] = s.[fldProductLevelDays2], d.[fldProductLastPrint] = s.[fldProductLastPrint], d.[fldProductTriger] = s.[fldProductTriger], d.[fldProductLastWarning] = s.[fldProductLastWarning], d.[fldProductMaxLevel2] = s.[fldProductMaxLevel2], d.[fldProductLevelWeight] = s.[fldProductLevelWeight], d.[fldProductCounter] = s.[fldProductCounter], d.[fldProductShelfSize] = s.[fldProductShelfSize], d.[fldProductPicked] = s.[fldProductPicked], d.[fldProductLocationID] = s.[fldProductLocationID], d.[fldProductCustCode] = s.[fldProductCustCode], d.[fldProductNonInventory] = s.[fldProductNonInventory], d.[fldProductPackets] = s.[fldProductPackets], d.[fldProductPacked] = s.[fldProductPacked], d.[fldProductPackedWeight] = s.[fldProductPackedWeight], d.[fldProductNutritionAllergens] = s.[fldProductNutritionAllergens], d.[fldProductNutritionIngredients] = s.[fldProductNutritionIngredients], d.[fldProductNutritionPotassium] = s.[fldProductNutritionPotassium], d.[fldProductNutritionSodium] = s.[fldProductNutritionSodium], d.[fldProductNutritionSugars] = s.[fldProductNutritionSugars], d.[fldProductNutritionCarbTotal] = s.[fldProductNutritionCarbTotal], d.[fldProductNutritionFat] = s.[fldProductNutritionFat], d.[fldProductNutritionFatTotal] = s.[fldProductNutritionFatTotal], d.[fldProductNutritionProtein] = s.[fldProductNutritionProtein], d.[fldProductNutritionEnergy] = s.[fldProductNutritionEnergy], d.[fldProductNutritionSize] = s.[fldProductNutritionSize], d.[fldProductNutritionServes] = s.[fldProductNutritionServes], d.[fldProductCategoryID] = s.[fldProductCategoryID], d.[fldProductCustom1] = s.[fldProductCustom1], d.[fldProductCustom2] = s.[fldProductCustom2], d.[fldProductCustom3] = s.[fldProductCustom3], d.[fldProductCustomText1] = s.[fldProductCustomText1], d.[fldProductCustomText2] = s.[fldProductCustomText2], d.[fldProductRetailReadyPackage] = s.[fldProductRetailReadyPackage], d.[fldPriceRetailCost] = s.[fldPriceRetailCost], d.[fldPriceRetailPrice1] = s.[fldPriceRetailPrice1], d.[fldPriceRetailPrice2] = s.[fldPriceRetailPrice2], d.[fldPriceRetailPrice3] = s.[fldPriceRetailPrice3], d.[fldPriceRetailPrice4] = s.[fldPriceRetailPrice4], d.[fldPriceRetailPrice5] = s.[fldPriceRetailPrice5], d.[fldPriceRetailPrice6] = s.[fldPriceRetailPrice6], d.[fldProductRetailReadyDescription] = s.[fldProductRetailReadyDescription], d.[fldProductPickedTarget] = s.[fldProductPickedTarget], d.[fldProductPickedTargetWeight] = s.[fldProductPickedTargetWeight], d.[fldProductRetailReadyFixWeight] = s.[fldProductRetailReadyFixWeight], d.[fldProductPiecesDependent] = s.[fldProductPiecesDependent], d.[fldPriceRetailPrice7] = s.[fldPriceRetailPrice7], d.[fldPriceRetailPrice8] = s.[fldPriceRetailPrice8], d.[fldPriceRetailPrice9] = s.[fldPriceRetailPrice9], d.[fldPriceRetailPrice10] = s.[fldPriceRetailPrice10], d.[fldProductHideReplenishment] = s.[fldProductHideReplenishment], d.[fldProductWarningDays] = s.[fldProductWarningDays], d.[fldMSAShabuShabuGradeID] = s.[fldMSAShabuShabuGradeID], d.[fldMSAYakinikuGradeID] = s.[fldMSAYakinikuGradeID], d.[fldProductFrozen] = s.[fldProductFrozen], d.[fldProductExport] = s.[fldProductExport], d.[fldProductCustom4] = s.[fldProductCustom4], d.[fldProductCustom5] = s.[fldProductCustom5], d.[ProductIsSynch] = s.[ProductIsSynch], d.[ProductLabel] = s.[ProductLabel], d.[ProductPrice2] = s.[ProductPrice2], d.[ProductPosForeColor] = s.[ProductPosForeColor], d.[ProductPosBackColor] = s.[ProductPosBackColor], d.[ProductPosSortOrder] = s.[ProductPosSortOrder], d.[ProductMinPrice] = s.[ProductMinPrice], d.[PosAllowDiscount] = s.[PosAllowDiscount], d.[IgnoreVariableMeasure] = s.[IgnoreVariableMeasure], d.[ProductGLCode] = s.[ProductGLCode], d.[fldMSARoastCombiOvenGradeID] = s.[fldMSARoastCombiOvenGradeID], d.[fldMSASousVideDicedGradeID] = s.[fldMSASousVideDicedGradeID], d.[fldMSARoastCold2GradeID] = s.[fldMSARoastCold2GradeID], d.[fldMSARoastCold10GradeID] = s.[fldMSARoastCold10GradeID], d.[fldModifiedDate] = s.[fldModifiedDate]" & vbCrLf
        End If

        ' $action yields 'INSERT', 'UPDATE' or 'DELETE' for each affected row. s.[__RecordIndex__]
        ' lets the caller map each result back to its source record, so [#Source] must carry that
        ' column. For DELETE rows there is no source row, so the index comes back NULL.
        strSql &= "OUTPUT $action, s.[__RecordIndex__] INTO @Output;" & vbCrLf
        ' Routing OUTPUT through @Output and then selecting from it returns the results as an
        ' ordinary result set. This also works where a bare OUTPUT clause would be refused, such
        ' as a target table with enabled triggers.
        strSql &= "SELECT * FROM @Output"

        ' The command is enlisted in the supplied transaction, so all merge actions commit or roll
        ' back together with the rest of the caller's work.
        Return New SqlCommand(strSql, scConnection, stTransaction) With {.CommandTimeout = DbPcsProduct.SQLTIMEOUT}
    End Function

    ''' <summary>
    ''' Creates a Bulk DELETE command, using temporary table.
    ''' </summary>
    Private Shared Function CreateBulkDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strSql As String

        ' Every [Product] row that pairs with any [#Source] row is deleted, using the same
        ' NULL-aware code test as the merge. A NULL code in the source therefore deletes all
        ' target rows whose code is NULL. Source columns other than the code play no part.
        strSql = "DELETE d" & vbCrLf &
                 "FROM [Product] d" & vbCrLf &
                 "INNER JOIN [#Source] s ON (((d.[fldProductCode] IS NOT NULL AND s.[fldProductCode] IS NOT NULL AND d.[fldProductCode] COLLATE DATABASE_DEFAULT = s.[fldProductCode] COLLATE DATABASE_DEFAULT) OR (d.[fldProductCode] IS NULL AND s.[fldProductCode] IS NULL)))"

        Return New SqlCommand(strSql, scConnection, stTransaction) With {.CommandTimeout = DbPcsProduct.SQLTIMEOUT}
    End Function


    ''' <summary>
    ''' Wraps a name in square brackets and doubles any closing bracket inside it, so "a]b" becomes
    ''' "[a]]b]". This keeps an arbitrary field name a single identifier in the generated SQL.
    ''' </summary>
    Private Shared Function EscapeSqlName(strName As String) As String
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' The shared constructor runs once, before the first use of the class's shared members. So
    ''' both lookups are ready before any instance, or the indexed price property, is used.
    ''' </summary>
    Shared Sub New()
        ' The escaped names follow the same column order as the INSERT column list in
        ' CreateBulkMerge and the fields of Ordinals. Keep all three in step when a column is
        ' added or moved.
        EscapedSelectFields = {"[fldProductCode]", "[fldProductEANBarcode]", "[fldProductGeneralStatement]", "[fldProductDescription]", "[fldProductFixWeight]", "[fldProductMinWeight]", "[fldProductMaxWeight]", "[fldProductMSAGrade]", "[fldProductHungStyle]", "[fldMSAGrillGradeID]", "[fldMSACornGradeID]", "[fldMSARoastGradeID]", "[fldMSAStirFryGradeID]", "[fldMSASlowCookGradeID]", "[fldMSAThinSliceGradeID]", "[fldProductActive]", "[fldProductEnterPieces]", "[fldProductPrice]", "[fldProductUseExpiry]", "[fldProductTareWeight]", "[fldProductTypeID]", "[fldProductTax]", "[fldProductWeightBase]", "[fldSpecieCode]", "[fldProductPackage]", "[fldProductGrade]", "[fldProductAccountingCode]", "[fldProductMinLevel]", "[fldProductValue]", "[fldProductLevel]", "[fldProductPieces]", "[fldProductMinLevel2]", "[fldProductMaxLevel]", "[fldProductLevelDays]", "[fldProductLevelDays2]", "[fldProductLastPrint]", "[fldProductTriger]", "[fldProductLastWarning]", "[fldProductMaxLevel2]", "[fldProductLevelWeight]", "[fldProductCounter]", "[fldProductShelfSize]", "[fldProductPicked]", "[fldProductLocationID]", "[fldProductCustCode]", "[fldProductNonInventory]", "[fldProductPackets]", "[fldProductPacked]", "[fldProductPackedWeight]", "[fldProductNutritionAllergens]", "[fldProductNutritionIngredients]", "[fldProductNutritionPotassium]", "[fldProductNutritionSodium]", "[fldProductNutritionSugars]", "[fldProductNutritionCarbTotal]", "[fldProductNutritionFat]", "[fldProductNutritionFatTotal]", "[fldProductNutritionProtein]", "[fldProductNutritionEnergy]", "[fldProductNutritionSize]", "[fldProductNutritionServes]", "[fldProductCategoryID]", "[fldProductCustom1]", "[fldProductCustom2]", "[fldProductCustom3]", "[fldProductCustomText1]", "[fldProductCustomText2]", "[fldProductRetailReadyPackage]", "[fldPriceRetailCost]", "[fldPriceRetailPrice1]", "[fldPriceRetailPrice2]", "[fldPriceRetailPrice3]", "[fldPriceRetailPrice4]", "[fldPriceRetailPrice5]", "[fldPriceRetailPrice6]", "[fldProductRetailReadyDescription]", "[fldProductPickedTarget]", "[fldProductPickedTargetWeight]", "[fldProductRetailReadyFixWeight]", "[fldProductPiecesDependent]", "[fldPriceRetailPrice7]", "[fldPriceRetailPrice8]", "[fldPriceRetailPrice9]", "[fldPriceRetailPrice10]", "[fldProductHideReplenishment]", "[fldProductWarningDays]", "[fldMSAShabuShabuGradeID]", "[fldMSAYakinikuGradeID]", "[fldProductFrozen]", "[fldProductExport]", "[fldProductCustom4]", "[fldProductCustom5]", "[ProductIsSynch]", "[ProductLabel]", "[ProductPrice2]", "[ProductPosForeColor]", "[ProductPosBackColor]", "[ProductPosSortOrder]", "[ProductMinPrice]", "[PosAllowDiscount]", "[IgnoreVariableMeasure]", "[ProductGLCode]", "[fldMSARoastCombiOvenGradeID]", "[fldMSASousVideDicedGradeID]", "[fldMSARoastCold2GradeID]", "[fldMSARoastCold10GradeID]", "[fldModifiedDate]"}

        ' The retail-price map is built once here and shared by every instance, so the reflection
        ' scan is not repeated on each indexed access.
        ms_dicfldPriceRetailPrice = GetPriceRetailPricePropDic()
    End Sub

    ''' <summary>
    ''' Maps each level number to its public instance property named fldPriceRetailPrice&lt;n&gt;.
    ''' The prefix "fldpriceretailprice" is exactly 19 characters long, so Substring(19) is the
    ''' numeric suffix. For example, fldPriceRetailPrice10 gives "10" and key 10. fldPriceRetailCost
    ''' fails the prefix test, and names with a non-numeric suffix fail TryParse.
    ''' </summary>
    Private Shared Function GetPriceRetailPricePropDic() As Dictionary(Of Integer, System.Reflection.PropertyInfo)
        Dim dic As Dictionary(Of Integer, System.Reflection.PropertyInfo)
        Dim intIndex As Integer

        dic = New Dictionary(Of Integer, System.Reflection.PropertyInfo)

        ' The default property fldPriceRetailPrice is itself a public instance property, but its
        ' name is exactly 19 characters. The length test therefore excludes it, along with any
        ' name that has no suffix.
        For Each pi As System.Reflection.PropertyInfo In GetType(DbPcsProduct).GetProperties(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)
            ' ToLower makes the prefix test ignore letter case. Properties differing only in case
            ' from the prefix are still picked up.
            If pi.Name.Length > 19 _
            AndAlso pi.Name.ToLower.StartsWith("fldpriceretailprice") _
            AndAlso Integer.TryParse(pi.Name.Substring(19), intIndex) Then
                ' Assigning by index rather than calling Add means a repeated number, such as
                ' suffixes "1" and "01", overwrites the earlier entry instead of throwing.
                dic(intIndex) = pi
            End If
        Next

        Return dic
    End Function

    ''' <summary>
    ''' Lets a caller write product(3) in place of product.fldPriceRetailPrice3. The level must be
    ''' one of the numbers found by the reflection scan. Any other value, such as 0 or 11 with
    ''' properties 1 to 10, throws KeyNotFoundException from the dictionary.
    ''' </summary>
    Default Public Property fldPriceRetailPrice(intLevel As Integer) As Decimal?

        Get
            ' The value is read through reflection and cast from Object, so a Nothing property
            ' value comes back as an empty Decimal?.
            Return CType(ms_dicfldPriceRetailPrice(intLevel).GetValue(Me), Decimal?)
        End Get

        Set(value As Decimal?)
            ' Writing goes through the property's own setter, so any notification or validation in
            ' that setter runs just as for a direct assignment.
            ms_dicfldPriceRetailPrice(intLevel).SetValue(Me, value)
        End Set
    End Property


    ''' <summary>
    ''' Represents the ordinal positions of each field in the database table. This class cannot be
    ''' inherited, and each field is exposed as a regular, public, member variable.
    ''' The class is required as the positions of the fields may change and these changes are trapped
    ''' by using the integer variables contained within this class.
    ''' 
    ''' For more information, see the <see cref="DbPcsProduct">DbPcsProduct</see> class.
    ''' </summary>
    Public NotInheritable Class Ordinals

        ''' <summary>
        ''' Each field holds the zero-based position of its column in a result set. The fields are
        ''' declared in the same order as EscapedSelectFields, one per selected column.
        ''' </summary>
        Public FieldfldProductCode As Int32
        Public FieldfldProductEANBarcode As Int32
        Public FieldfldProductGeneralStatement As Int32
        Public FieldfldProductDescription As Int32
        Public FieldfldProductFixWeight As Int32
        Public FieldfldProductMinWeight As Int32
        Public FieldfldProductMaxWeight As Int32
        Public FieldfldProductMSAGrade As Int32
        Public FieldfldProductHungStyle As Int32
        Public FieldfldMSAGrillGradeID As Int32
        Public FieldfldMSACornGradeID As Int32
        Public FieldfldMSARoastGradeID As Int32
        Public FieldfldMSAStirFryGradeID As Int32
        Public FieldfldMSASlowCookGradeID As Int32
        Public FieldfldMSAThinSliceGradeID As Int32
        Public FieldfldProductActive As Int32
        Public FieldfldProductEnterPieces As Int32
        Public FieldfldProductPrice As Int32
        Public FieldfldProductUseExpiry As Int32
        Public FieldfldProductTareWeight As Int32
        Public FieldfldProductTypeID As Int32
        Public FieldfldProductTax As Int32
        Public FieldfldProductWeightBase As Int32
        Public FieldfldSpecieCode As Int32
        Public FieldfldProductPackage As Int32
        Public FieldfldProductGrade As Int32
        Public FieldfldProductAccountingCode As Int32
        Public FieldfldProductMinLevel As Int32
        Public FieldfldProductValue As Int32
        Public FieldfldProductLevel As Int32
        Public FieldfldProductPieces As Int32
        Public FieldfldProductMinLevel2 As Int32
        Public FieldfldProductMaxLevel As Int32
        Public FieldfldProductLevelDays As Int32
        Public FieldfldProductLevelDays2 As Int32
        Public FieldfldProductLastPrint As Int32
        Public FieldfldProductTriger As Int32
        Public FieldfldProductLastWarning As Int32
        Public FieldfldProductMaxLevel2 As Int32
        Public FieldfldProductLevelWeight As Int32
        Public FieldfldProductCounter As Int32
        Public FieldfldProductShelfSize As Int32
        Public FieldfldProductPicked As Int32
        Public FieldfldProductLocationID As Int32
        Public FieldfldProductCustCode As Int32
        Public FieldfldProductNonInventory As Int32
        Public FieldfldProductPackets As Int32
        Public FieldfldProductPacked As Int32
        Public FieldfldProductPackedWeight As Int32
        Public FieldfldProductNutritionAllergens As Int32
        Public FieldfldProductNutritionIngredients As Int32
        Public FieldfldProductNutritionPotassium As Int32
        Public FieldfldProductNutritionSodium As Int32
        Public FieldfldProductNutritionSugars As Int32
        Public FieldfldProductNutritionCarbTotal As Int32
        Public FieldfldProductNutritionFat As Int32
        Public FieldfldProductNutritionFatTotal As Int32
        Public FieldfldProductNutritionProtein As Int32
        Public FieldfldProductNutritionEnergy As Int32
        Public FieldfldProductNutritionSize As Int32
        Public FieldfldProductNutritionServes As Int32
        Public FieldfldProductCategoryID As Int32
        Public FieldfldProductCustom1 As Int32
        Public FieldfldProductCustom2 As Int32
        Public FieldfldProductCustom3 As Int32
        Public FieldfldProductCustomText1 As Int32
        Public FieldfldProductCustomText2 As Int32
        Public FieldfldProductRetailReadyPackage As Int32
        Public FieldfldPriceRetailCost As Int32
        ''' <summary>
        ''' The retail price ordinals are not contiguous: levels 1 to 6 sit here and levels 7 to 10
        ''' come later. Code reading prices by level should use the named fields rather than adding
        ''' an offset to level 1.
        ''' </summary>
        Public FieldfldPriceRetailPrice1 As Int32
        Public FieldfldPriceRetailPrice2 As Int32
        Public FieldfldPriceRetailPrice3 As Int32
        Public FieldfldPriceRetailPrice4 As Int32
        Public FieldfldPriceRetailPrice5 As Int32
        Public FieldfldPriceRetailPrice6 As Int32
        Public FieldfldProductRetailReadyDescription As Int32
        Public FieldfldProductPickedTarget As Int32
        Public FieldfldProductPickedTargetWeight As Int32
        Public FieldfldProductRetailReadyFixWeight As Int32
        Public FieldfldProductPiecesDependent As Int32
        Public FieldfldPriceRetailPrice7 As Int32
        Public FieldfldPriceRetailPrice8 As Int32
        Public FieldfldPriceRetailPrice9 As Int32
        Public FieldfldPriceRetailPrice10 As Int32
        Public FieldfldProductHideReplenishment As Int32
        Public FieldfldProductWarningDays As Int32
        Public FieldfldMSAShabuShabuGradeID As Int32
        Public FieldfldMSAYakinikuGradeID As Int32
        Public FieldfldProductFrozen As Int32
        Public FieldfldProductExport As Int32
        Public FieldfldProductCustom4 As Int32
        Public FieldfldProductCustom5 As Int32
        ''' <summary>
        ''' From here the column names lack the fld prefix, but each field name is still "Field"
        ''' followed by the exact column name.
        ''' </summary>
        Public FieldProductIsSynch As Int32
        Public FieldProductLabel As Int32
        Public FieldProductPrice2 As Int32
        Public FieldProductPosForeColor As Int32
        Public FieldProductPosBackColor As Int32
        Public FieldProductPosSortOrder As Int32
        Public FieldProductMinPrice As Int32
        Public FieldPosAllowDiscount As Int32
        Public FieldIgnoreVariableMeasure As Int32
        Public FieldProductGLCode As Int32
        Public FieldfldMSARoastCombiOvenGradeID As Int32
        Public FieldfldMSASousVideDicedGradeID As Int32
        Public FieldfldMSARoastCold2GradeID As Int32
        Public FieldfldMSARoastCold10GradeID As Int32
        ''' <summary>
        ''' [fldModifiedDate] is the last selected column. It is inserted from the source and, on
        ''' update, overwritten from the source like every other non-key column.
        ''' </summary>
        Public FieldfldModifiedDate As Int32

    End Class

End Class

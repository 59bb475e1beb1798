' Builds the three parameterised SQL Server commands that write to the Product table: one inserts
' a full product row, one overwrites every other column of the row whose product code matches, and
' one deletes rows by product code. Each factory attaches the caller's connection and transaction
' and the shared SQLTIMEOUT timeout. It then declares typed parameters without values and returns
' the command unexecuted, so the caller must assign each parameter's Value before running it.
' Commands built on the same connection and transaction commit or roll back together. The
' System.ComponentModel import supplies INotifyPropertyChanged for the class.
Imports System.ComponentModel

Partial Friend Class DbPcsProduct

    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Returns an unexecuted INSERT command for one product row. The caller assigns every parameter
    ''' and runs ExecuteNonQuery, which reports 1 affected row on success. The product code is
    ''' written as supplied; nothing here generates it or checks it for duplicates before the server
    ''' sees it.
    ''' </summary>
    Private Shared Function CreateInsert(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand

        ' The column list and the VALUES list pair up by position: the n-th column receives the
        ' n-th placeholder. Adding a column therefore means inserting it at the same position in
        ' both lists and adding a parameter with the matching name below. The placeholders
        ' themselves bind to parameters by name.
        Const strSQL As String = "INSERT INTO [Product] ([fldProductCode], [fldProductEANBarcode], [fldProductGeneralStatement], [fldProductDescription], [fldProductFixWeight], [fldProductMinWeight], [fldProductMaxWeight], [fldProductMSAGrade], [fldProductHungStyle], [fldMSAGrillGradeID], [fldMSACornGradeID], [fldMSARoastGradeID], [fldMSAStirFryGradeID], [fldMSASlowCookGradeID], [fldMSAThinSliceGradeID], [fldProductActive], [fldProductEnterPieces], [fldProductPrice], [fldProductUseExpiry], [fldProductTareWeight], [fldProductTypeID], [fldProductTax], [fldProductWeightBase], [fldSpecieCode], [fldProductPackage], [fldProductGrade], [fldProductAccountingCode], [fldProductMinLevel], [fldProductValue], [fldProductLevel], [fldProductPieces], [fldProductMinLevel2], [fldProductMaxLevel], [fldProductLevelDays], [fldProductLevelDays2], [fldProductLastPrint], [fldProductTriger], [fldProductLastWarning], [fldProductMaxLevel2], [fldProductLevelWeight], [fldProductCounter], [fldProductShelfSize], [fldProductPicked], [fldProductLocationID], [fldProductCustCode], [fldProductNonInventory], [fldProductPackets], [fldProductPacked], [fldProductPackedWeight], [fldProductNutritionAllergens], [fldProductNutritionIngredients], [fldProductNutritionPotassium], [fldProductNutritionSodium], [fldProductNutritionSugars], [fldProductNutritionCarbTotal], [fldProductNutritionFat], [fldProductNutritionFatTotal], [fldProductNutritionProtein], [fldProductNutritionEnergy], [fldProductNutritionSize], [fldProductNutritionServes], [fldProductCategoryID], [fldProductCustom1], [fldProductCustom2], [fldProductCustom3], [fldProductCustomText1], [fldProductCustomText2], [fldProductRetailReadyPackage], [fldPriceRetailCost], [fldPriceRetailPrice1], [fldPriceRetailPrice2], [fldPriceRetailPrice3], [fldPriceRetailPrice4], [fldPriceRetailPrice5], [fldPriceRetailPrice6], [fldProductRetailReadyDescription], [fldProductPickedTarget], [fldProductPickedTargetWeight], [fldProductRetailReadyFixWeight], [fldProductPiecesDependent], [fldPriceRetailPrice7], [fldPriceRetailPrice8], [fldPriceRetailPrice9], [fldPriceRetailPrice10], [fldProductHideReplenishment], [fldProductWarningDays], [fldMSAShabuShabuGradeID], [fldMSAYakinikuGradeID], [fldProductFrozen], [fldProductExport], [fldProductCustom4], [fldProductCustom5], [ProductIsSynch], [ProductLabel], [ProductPrice2], [ProductPosForeColor], [ProductPosBackColor], [ProductPosSortOrder], [ProductMinPrice], [PosAllowDiscount], [IgnoreVariableMeasure], [ProductGLCode], [fldMSARoastCombiOvenGradeID], [fldMSASousVideDicedGradeID], [fldMSARoastCold2GradeID], [fldMSARoastCold10GradeID], [fldModifiedDate])" & vbNewLine &
                      "VALUES (@fldProductCode, @fldProductEANBarcode, @fldProductGeneralStatement, @fldProductDescription, @fldProductFixWeight, @fldProductMinWeight, @fldProductMaxWeight, @fldProductMSAGrade, @fldProductHungStyle, @fldMSAGrillGradeID, @fldMSACornGradeID, @fldMSARoastGradeID, @fldMSAStirFryGradeID, @fldMSASlowCookGradeID, @fldMSAThinSliceGradeID, @fldProductActive, @fldProductEnterPieces, @fldProductPrice, @fldProductUseExpiry, @fldProductTareWeight, @fldProductTypeID, @fldProductTax, @fldProductWeightBase, @fldSpecieCode, @fldProductPackage, @fldProductGrade, @fldProductAccountingCode, @fldProductMinLevel, @fldProductValue, @fldProductLevel, @fldProductPieces, @fldProductMinLevel2, @fldProductMaxLevel, @fldProductLevelDays, @fldProductLevelDays2, @fldProductLastPrint, @fldProductTriger, @fldProductLastWarning, @fldProductMaxLevel2, @fldProductLevelWeight, @fldProductCounter, @fldProductShelfSize, @fldProductPicked, @fldProductLocationID, @fldProductCustCode, @fldProductNonInventory, @fldProductPackets, @fldProductPacked, @fldProductPackedWeight, @fldProductNutritionAllergens, @fldProductNutritionIngredients, @fldProductNutritionPotassium, @fldProductNutritionSodium, @fldProductNutritionSugars, @fldProductNutritionCarbTotal, @fldProductNutritionFat, @fldProductNutritionFatTotal, @fldProductNutritionProtein, @fldProductNutritionEnergy, @fldProductNutritionSize, @fldProductNutritionServes, @fldProductCategoryID, @fldProductCustom1, @fldProductCustom2, @fldProductCustom3, @fldProductCustomText1, @fldProductCustomText2, @fldProductRetailReadyPackage, @fldPriceRetailCost, @fldPriceRetailPrice1, @fldPriceRetailPrice2, @fldPriceRetailPrice3, @fldPriceRetailPrice4, @fldPriceRetailPrice5, @fldPriceRetailPrice6, @fldProductRetailReadyDescription, @fldProductPickedTarget, @fldProductPickedTargetWeight, @fldProductRetailReadyFixWeight, @fldProductPiecesDependent, @fldPriceRetailPrice7, @fldPriceRetailPrice8, @fldPriceRetailPrice9, @fldPriceRetailPrice10, @fldProductHideReplenishment, @fldProductWarningDays, @fldMSAShabuShabuGradeID, @fldMSAYakinikuGradeID, @fldProductFrozen, @fldProductExport, @fldProductCustom4, @fldProductCustom5, @ProductIsSynch, @ProductLabel, @ProductPrice2, @ProductPosForeColor, @ProductPosBackColor, @ProductPosSortOrder, @ProductMinPrice, @PosAllowDiscount, @IgnoreVariableMeasure, @ProductGLCode, @fldMSARoastCombiOvenGradeID, @fldMSASousVideDicedGradeID, @fldMSARoastCold2GradeID, @fldMSARoastCold10GradeID, @fldModifiedDate)"
        ' SqlClient refuses to execute a command on a connection with a pending local transaction
        ' unless the command carries that same transaction, so the caller's transaction must be
        ' passed here. Nothing is acceptable when the connection has no open transaction.
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
           .CommandTimeout = SQLTIMEOUT
        }
        ' Each parameter gets a type but no Value, Size, Precision or Scale. SqlClient binds by
        ' name, so the order of these calls need not follow the SQL, but every placeholder needs
        ' one. A Value left as Nothing makes the server report a parameter that was not supplied,
        ' so a NULL column needs DBNull.Value instead. Variable-length parameters without a Size
        ' are sized from the value assigned.
        With scCommand.Parameters
            ' The product code is non-Unicode VarChar, while the statement and description below
            ' are NVarChar. Characters outside the server's code page may not survive in the code.
            .Add("@fldProductCode", SqlDbType.VarChar)
            ' The EAN barcode is stored as an integer, so leading zeros are lost: a text barcode
            ' 0012345678905 converted to Long is stored as 12345678905.
            .Add("@fldProductEANBarcode", SqlDbType.BigInt)
            .Add("@fldProductGeneralStatement", SqlDbType.NVarChar)
            .Add("@fldProductDescription", SqlDbType.NVarChar)
            ' Money keeps at most four decimal places, so a weight assigned with finer digits,
            ' such as 1.23456, is not stored exactly.
            .Add("@fldProductFixWeight", SqlDbType.Money)
            .Add("@fldProductMinWeight", SqlDbType.Money)
            .Add("@fldProductMaxWeight", SqlDbType.Money)
            ' SmallInt accepts only -32768 to 32767; a larger Integer assigned here fails when the
            ' command executes, not when the value is set.
            .Add("@fldProductMSAGrade", SqlDbType.SmallInt)
            .Add("@fldProductHungStyle", SqlDbType.VarChar)
            ' These cooking-method grade IDs are BigInt, so they take Long values, unlike the four
            ' later grade IDs declared as Int.
            .Add("@fldMSAGrillGradeID", SqlDbType.BigInt)
            .Add("@fldMSACornGradeID", SqlDbType.BigInt)
            .Add("@fldMSARoastGradeID", SqlDbType.BigInt)
            .Add("@fldMSAStirFryGradeID", SqlDbType.BigInt)
            .Add("@fldMSASlowCookGradeID", SqlDbType.BigInt)
            .Add("@fldMSAThinSliceGradeID", SqlDbType.BigInt)
            ' Bit parameters take Boolean values; True is sent as 1 and False as 0.
            .Add("@fldProductActive", SqlDbType.Bit)
            .Add("@fldProductEnterPieces", SqlDbType.Bit)
            ' SmallMoney ranges from -214,748.3648 to 214,748.3647 with four decimal places. A
            ' price of 250000 therefore overflows and the execute call throws, whereas the Money
            ' type used for the weights has a far wider range.
            .Add("@fldProductPrice", SqlDbType.SmallMoney)
            .Add("@fldProductUseExpiry", SqlDbType.Bit)
            .Add("@fldProductTareWeight", SqlDbType.Money)
            .Add("@fldProductTypeID", SqlDbType.Int)
            .Add("@fldProductTax", SqlDbType.Bit)
            .Add("@fldProductWeightBase", SqlDbType.Bit)
            ' The species code is SmallInt, limited to the same -32768 to 32767 range as the MSA
            ' grade.
            .Add("@fldSpecieCode", SqlDbType.SmallInt)
            .Add("@fldProductPackage", SqlDbType.VarChar)
            .Add("@fldProductGrade", SqlDbType.VarChar)
            .Add("@fldProductAccountingCode", SqlDbType.VarChar)
            ' The stock level fields share SmallMoney's limits, so no level above 214,748.3647 can
            ' be written through these parameters.
            .Add("@fldProductMinLevel", SqlDbType.SmallMoney)
            .Add("@fldProductValue", SqlDbType.SmallMoney)
            .Add("@fldProductLevel", SqlDbType.SmallMoney)
            .Add("@fldProductPieces", SqlDbType.Int)
            .Add("@fldProductMinLevel2", SqlDbType.SmallMoney)
            .Add("@fldProductMaxLevel", SqlDbType.SmallMoney)
            ' Both level-days values are sent as text, in whatever format the caller assigns;
            ' nothing here parses or validates them.
            .Add("@fldProductLevelDays", SqlDbType.VarChar)
            .Add("@fldProductLevelDays2", SqlDbType.VarChar)
            ' SQL datetime starts far later than .NET's DateTime.MinValue, so an uninitialised
            ' Date assigned here fails the execute call. A missing print or warning time must be
            ' sent as DBNull.Value.
            .Add("@fldProductLastPrint", SqlDbType.DateTime)
            .Add("@fldProductTriger", SqlDbType.Bit)
            .Add("@fldProductLastWarning", SqlDbType.DateTime)
            .Add("@fldProductMaxLevel2", SqlDbType.SmallMoney)
            .Add("@fldProductLevelWeight", SqlDbType.Money)
            .Add("@fldProductCounter", SqlDbType.Bit)
            .Add("@fldProductShelfSize", SqlDbType.Int)
            .Add("@fldProductPicked", SqlDbType.Int)
            ' The location ID is BigInt and takes a Long value.
            .Add("@fldProductLocationID", SqlDbType.BigInt)
            .Add("@fldProductCustCode", SqlDbType.VarChar)
            .Add("@fldProductNonInventory", SqlDbType.Bit)
            .Add("@fldProductPackets", SqlDbType.SmallMoney)
            .Add("@fldProductPacked", SqlDbType.SmallMoney)
            .Add("@fldProductPackedWeight", SqlDbType.Money)
            ' Allergens and ingredients are sized from the assigned text. Text longer than the
            ' column allows makes the server reject the insert with a truncation error rather than
            ' silently cutting it.
            .Add("@fldProductNutritionAllergens", SqlDbType.VarChar)
            .Add("@fldProductNutritionIngredients", SqlDbType.VarChar)
            ' Nutrition amounts use SmallMoney, so each keeps four decimal places and is limited
            ' to SmallMoney's range.
            .Add("@fldProductNutritionPotassium", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionSodium", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionSugars", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionCarbTotal", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionFat", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionFatTotal", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionProtein", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionEnergy", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionSize", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionServes", SqlDbType.SmallMoney)
            .Add("@fldProductCategoryID", SqlDbType.BigInt)
            .Add("@fldProductCustom1", SqlDbType.VarChar)
            .Add("@fldProductCustom2", SqlDbType.VarChar)
            .Add("@fldProductCustom3", SqlDbType.VarChar)
            .Add("@fldProductCustomText1", SqlDbType.VarChar)
            .Add("@fldProductCustomText2", SqlDbType.VarChar)
            .Add("@fldProductRetailReadyPackage", SqlDbType.VarChar)
            ' Retail cost and prices 1 to 6 are SmallMoney; prices 7 to 10 further down use the
            ' same type and limits.
            .Add("@fldPriceRetailCost", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice1", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice2", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice3", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice4", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice5", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice6", SqlDbType.SmallMoney)
            .Add("@fldProductRetailReadyDescription", SqlDbType.VarChar)
            ' The picked target is a whole-number Int, while its weight counterpart on the next
            ' line is SmallMoney.
            .Add("@fldProductPickedTarget", SqlDbType.Int)
            .Add("@fldProductPickedTargetWeight", SqlDbType.SmallMoney)
            .Add("@fldProductRetailReadyFixWeight", SqlDbType.SmallMoney)
            .Add("@fldProductPiecesDependent", SqlDbType.Bit)
            .Add("@fldPriceRetailPrice7", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice8", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice9", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice10", SqlDbType.SmallMoney)
            .Add("@fldProductHideReplenishment", SqlDbType.Bit)
            ' The warning-days value is an Int here, although the level-days fields above are sent
            ' as text.
            .Add("@fldProductWarningDays", SqlDbType.Int)
            .Add("@fldMSAShabuShabuGradeID", SqlDbType.BigInt)
            .Add("@fldMSAYakinikuGradeID", SqlDbType.BigInt)
            .Add("@fldProductFrozen", SqlDbType.Bit)
            .Add("@fldProductExport", SqlDbType.Bit)
            .Add("@fldProductCustom4", SqlDbType.VarChar)
            .Add("@fldProductCustom5", SqlDbType.VarChar)
            ' From here the column names drop the fld prefix. Each still maps one-to-one to a
            ' parameter of the same name, so both naming styles must be kept exactly as the table
            ' spells them.
            .Add("@ProductIsSynch", SqlDbType.Bit)
            .Add("@ProductLabel", SqlDbType.NVarChar)
            ' Decimal without Precision or Scale lets SqlClient take them from the assigned
            ' Decimal value. The column's own precision and scale then apply when the server
            ' stores it.
            .Add("@ProductPrice2", SqlDbType.Decimal)
            ' Char without a Size takes its length from the assigned string. A fixed-length Char
            ' column pads shorter values with spaces, so values read back may carry trailing
            ' blanks.
            .Add("@ProductPosForeColor", SqlDbType.Char)
            .Add("@ProductPosBackColor", SqlDbType.Char)
            .Add("@ProductPosSortOrder", SqlDbType.Int)
            ' The minimum price is Decimal like ProductPrice2, unlike the SmallMoney base price,
            ' so it is not bound by SmallMoney's range.
            .Add("@ProductMinPrice", SqlDbType.Decimal)
            .Add("@PosAllowDiscount", SqlDbType.Bit)
            .Add("@IgnoreVariableMeasure", SqlDbType.Bit)
            .Add("@ProductGLCode", SqlDbType.NVarChar)
            ' These four grade IDs are Int, so values beyond the Int32 range fail here even though
            ' the earlier grade IDs accept Long.
            .Add("@fldMSARoastCombiOvenGradeID", SqlDbType.Int)
            .Add("@fldMSASousVideDicedGradeID", SqlDbType.Int)
            .Add("@fldMSARoastCold2GradeID", SqlDbType.Int)
            .Add("@fldMSARoastCold10GradeID", SqlDbType.Int)
            ' The modification time comes from the caller rather than a server default, so the
            ' stored timestamp is whatever clock the caller reads.
            .Add("@fldModifiedDate", SqlDbType.DateTime)
        End With
        ' The command is handed back unexecuted and undisposed; the caller owns it and disposes it
        ' after use.
        Return scCommand
    End Function

    ''' <summary>
    ''' Returns an UPDATE that overwrites every listed column of the row matching the product code.
    ''' Because all columns are rewritten, the caller must assign every parameter, not just the
    ''' changed ones. An unassigned parameter fails the command, and a default value replaces stored
    ''' data. If no row has the code, ExecuteNonQuery returns 0 without raising an error.
    ''' </summary>
    Private Shared Function CreateUpdate(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand

        ' fldProductCode appears only in the WHERE clause, so this command cannot change a
        ' product's code; the code only selects the row to overwrite. A new column needs both a
        ' SET pair here and a matching parameter below.
        Const strSQL As String = "UPDATE [Product]" & vbNewLine &
                      "SET [fldProductEANBarcode] = @fldProductEANBarcode, [fldProductGeneralStatement] = @fldProductGeneralStatement, [fldProductDescription] = @fldProductDescription, [fldProductFixWeight] = @fldProductFixWeight, [fldProductMinWeight] = @fldProductMinWeight, [fldProductMaxWeight] = @fldProductMaxWeight, [fldProductMSAGrade] = @fldProductMSAGrade, [fldProductHungStyle] = @fldProductHungStyle, [fldMSAGrillGradeID] = @fldMSAGrillGradeID, [fldMSACornGradeID] = @fldMSACornGradeID, [fldMSARoastGradeID] = @fldMSARoastGradeID, [fldMSAStirFryGradeID] = @fldMSAStirFryGradeID, [fldMSASlowCookGradeID] = @fldMSASlowCookGradeID, [fldMSAThinSliceGradeID] = @fldMSAThinSliceGradeID, [fldProductActive] = @fldProductActive, [fldProductEnterPieces] = @fldProductEnterPieces, [fldProductPrice] = @fldProductPrice, [fldProductUseExpiry] = @fldProductUseExpiry, [fldProductTareWeight] = @fldProductTareWeight, [fldProductTypeID] = @fldProductTypeID, [fldProductTax] = @fldProductTax, [fldProductWeightBase] = @fldProductWeightBase, [fldSpecieCode] = @fldSpecieCode, [fldProductPackage] = @fldProductPackage, [fldProductGrade] = @fldProductGrade, [fldProductAccountingCode] = @fldProductAccountingCode, [fldProductMinLevel] = @fldProductMinLevel, [fldProductValue] = @fldProductValue, [fldProductLevel] = @fldProductLevel, [fldProductPieces] = @fldProductPieces, [fldProductMinLevel2] = @fldProductMinLevel2, [fldProductMaxLevel] = @fldProductMaxLevel, [fldProductLevelDays] = @fldProductLevelDays, [fldProductLevelDays2] = @fldProductLevelDays2, [fldProductLastPrint] = @fldProductLastPrint, [fldProductTriger] = @fldProductTriger, [fldProductLastWarning] = @fldProductLastWarning, [fldProductMaxLevel2] = @fldProductMaxLevel2, [fldProductLevelWeight] = @fldProductLevelWeight, [fldProductCounter] = @fldProductCounter, [fldProductShelfSize] = @fldProductShelfSize, [fldProductPicked] = @fldProductPicked, [fldProductLocationID] = @fldProductLocationID, [fldProductCustCode] = @fldProductCustCode, [fldProductNonInventory] = @fldProductNonInventory, [fldProductPackets] = @fldProductPackets, [fldProductPacked] = @fldProductPacked, [fldProductPackedWeight] = @fldProductPackedWeight, [fldProductNutritionAllergens] = @fldProductNutritionAllergens, [fldProductNutritionIngredients] = @fldProductNutritionIngredients, [fldProductNutritionPotassium] = @fldProductNutritionPotassium, [fldProductNutritionSodium] = @fldProductNutritionSodium, [fldProductNutritionSugars] = @fldProductNutritionSugars, [fldProductNutritionCarbTotal] = @fldProductNutritionCarbTotal, [fldProductNutritionFat] = @fldProductNutritionFat, [fldProductNutritionFatTotal] = @fldProductNutritionFatTotal, [fldProductNutritionProtein] = @fldProductNutritionProtein, [fldProductNutritionEnergy] = @fldProductNutritionEnergy, [fldProductNutritionSize] = @fldProductNutritionSize, [fldProductNutritionServes] = @fldProductNutritionServes, [fldProductCategoryID] = @fldProductCategoryID, [fldProductCustom1] = @fldProductCustom1, [fldProductCustom2] = @fldProductCustom2, [fldProductCustom3] = @fldProductCustom3, [fldProductCustomText1] = @fldProductCustomText1, [fldProductCustomText2] = @fldProductCustomText2, [fldProductRetailReadyPackage] = @fldProductRetailReadyPackage, [fldPriceRetailCost] = @fldPriceRetailCost, [fldPriceRetailPrice1] = @fldPriceRetailPrice1, [fldPriceRetailPrice2] = @fldPriceRetailPrice2, [fldPriceRetailPrice3] = @fldPriceRetailPrice3, [fldPriceRetailPrice4] = @fldPriceRetailPrice4, [fldPriceRetailPrice5] = @fldPriceRetailPrice5, [fldPriceRetailPrice6] = @fldPriceRetailPrice6, [fldProductRetailReadyDescription] = @fldProductRetailReadyDescription, [fldProductPickedTarget] = @fldProductPickedTarget, [fldProductPickedTargetWeight] = @fldProductPickedTargetWeight, [fldProductRetailReadyFixWeight] = @fldProductRetailReadyFixWeight, [fldProductPiecesDependent] = @fldProductPiecesDependent, [fldPriceRetailPrice7] = @fldPriceRetailPrice7, [fldPriceRetailPrice8] = @fldPriceRetailPrice8, [fldPriceRetailPrice9] = @fldPriceRetailPrice9, [fldPriceRetailPrice10] = @fldPriceRetailPrice10, [fldProductHideReplenishment] = @fldProductHideReplenishment, [fldProductWarningDays] = @fldProductWarningDays, [fldMSAShabuShabuGradeID] = @fldMSAShabuShabuGradeID, [fldMSAYakinikuGradeID] = @fldMSAYakinikuGradeID, [fldProductFrozen] = @fldProductFrozen, [fldProductExport] = @fldProductExport, [fldProductCustom4] = @fldProductCustom4, [fldProductCustom5] = @fldProductCustom5, [ProductIsSynch] = @ProductIsSynch, [ProductLabel] = @ProductLabel, [ProductPrice2] = @ProductPrice2, [ProductPosForeColor] = @ProductPosForeColor, [ProductPosBackColor] = @ProductPosBackColor, [ProductPosSortOrder] = @ProductPosSortOrder, [ProductMinPrice] = @ProductMinPrice, [PosAllowDiscount] = @PosAllowDiscount, [IgnoreVariableMeasure] = @IgnoreVariableMeasure, [ProductGLCode] = @ProductGLCode, [fldMSARoastCombiOvenGradeID] = @fldMSARoastCombiOvenGradeID, [fldMSASousVideDicedGradeID] = @fldMSASousVideDicedGradeID, [fldMSARoastCold2GradeID] = @fldMSARoastCold2GradeID, [fldMSARoastCold10GradeID] = @fldMSARoastCold10GradeID, [fldModifiedDate] = @fldModifiedDate" & vbNewLine &
                      "WHERE ([fldProductCode] = @fldProductCode)"

        ' The command takes the same connection, transaction and timeout as the insert, so an
        ' update can share a transaction with inserts and deletes from this class.
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
           .CommandTimeout = SQLTIMEOUT
        }
        ' The parameter names and types repeat the insert's exactly, so one routine could fill
        ' either command. Here @fldProductCode feeds only the WHERE clause.
        With scCommand.Parameters
            ' The code match follows the column's collation, and SQL Server ignores trailing
            ' spaces in equality comparisons, so 'A1 ' selects the row stored as 'A1'.
            .Add("@fldProductCode", SqlDbType.VarChar)
            .Add("@fldProductEANBarcode", SqlDbType.BigInt)
            .Add("@fldProductGeneralStatement", SqlDbType.NVarChar)
            .Add("@fldProductDescription", SqlDbType.NVarChar)
            .Add("@fldProductFixWeight", SqlDbType.Money)
            .Add("@fldProductMinWeight", SqlDbType.Money)
            .Add("@fldProductMaxWeight", SqlDbType.Money)
            .Add("@fldProductMSAGrade", SqlDbType.SmallInt)
            .Add("@fldProductHungStyle", SqlDbType.VarChar)
            .Add("@fldMSAGrillGradeID", SqlDbType.BigInt)
            .Add("@fldMSACornGradeID", SqlDbType.BigInt)
            .Add("@fldMSARoastGradeID", SqlDbType.BigInt)
            .Add("@fldMSAStirFryGradeID", SqlDbType.BigInt)
            .Add("@fldMSASlowCookGradeID", SqlDbType.BigInt)
            .Add("@fldMSAThinSliceGradeID", SqlDbType.BigInt)
            .Add("@fldProductActive", SqlDbType.Bit)
            .Add("@fldProductEnterPieces", SqlDbType.Bit)
            ' The price is SmallMoney as in the insert, so an update with a price above
            ' 214,748.3647 fails and leaves the row unchanged.
            .Add("@fldProductPrice", SqlDbType.SmallMoney)
            .Add("@fldProductUseExpiry", SqlDbType.Bit)
            .Add("@fldProductTareWeight", SqlDbType.Money)
            .Add("@fldProductTypeID", SqlDbType.Int)
            .Add("@fldProductTax", SqlDbType.Bit)
            .Add("@fldProductWeightBase", SqlDbType.Bit)
            .Add("@fldSpecieCode", SqlDbType.SmallInt)
            .Add("@fldProductPackage", SqlDbType.VarChar)
            .Add("@fldProductGrade", SqlDbType.VarChar)
            .Add("@fldProductAccountingCode", SqlDbType.VarChar)
            .Add("@fldProductMinLevel", SqlDbType.SmallMoney)
            .Add("@fldProductValue", SqlDbType.SmallMoney)
            .Add("@fldProductLevel", SqlDbType.SmallMoney)
            .Add("@fldProductPieces", SqlDbType.Int)
            .Add("@fldProductMinLevel2", SqlDbType.SmallMoney)
            .Add("@fldProductMaxLevel", SqlDbType.SmallMoney)
            .Add("@fldProductLevelDays", SqlDbType.VarChar)
            .Add("@fldProductLevelDays2", SqlDbType.VarChar)
            ' The same datetime range rule applies as in the insert: an unset Date must be sent as
            ' DBNull.Value, or the whole update fails.
            .Add("@fldProductLastPrint", SqlDbType.DateTime)
            .Add("@fldProductTriger", SqlDbType.Bit)
            .Add("@fldProductLastWarning", SqlDbType.DateTime)
            .Add("@fldProductMaxLevel2", SqlDbType.SmallMoney)
            .Add("@fldProductLevelWeight", SqlDbType.Money)
            .Add("@fldProductCounter", SqlDbType.Bit)
            .Add("@fldProductShelfSize", SqlDbType.Int)
            .Add("@fldProductPicked", SqlDbType.Int)
            .Add("@fldProductLocationID", SqlDbType.BigInt)
            .Add("@fldProductCustCode", SqlDbType.VarChar)
            .Add("@fldProductNonInventory", SqlDbType.Bit)
            .Add("@fldProductPackets", SqlDbType.SmallMoney)
            .Add("@fldProductPacked", SqlDbType.SmallMoney)
            .Add("@fldProductPackedWeight", SqlDbType.Money)
            .Add("@fldProductNutritionAllergens", SqlDbType.VarChar)
            .Add("@fldProductNutritionIngredients", SqlDbType.VarChar)
            .Add("@fldProductNutritionPotassium", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionSodium", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionSugars", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionCarbTotal", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionFat", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionFatTotal", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionProtein", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionEnergy", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionSize", SqlDbType.SmallMoney)
            .Add("@fldProductNutritionServes", SqlDbType.SmallMoney)
            .Add("@fldProductCategoryID", SqlDbType.BigInt)
            .Add("@fldProductCustom1", SqlDbType.VarChar)
            .Add("@fldProductCustom2", SqlDbType.VarChar)
            .Add("@fldProductCustom3", SqlDbType.VarChar)
            .Add("@fldProductCustomText1", SqlDbType.VarChar)
            .Add("@fldProductCustomText2", SqlDbType.VarChar)
            .Add("@fldProductRetailReadyPackage", SqlDbType.VarChar)
            .Add("@fldPriceRetailCost", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice1", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice2", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice3", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice4", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice5", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice6", SqlDbType.SmallMoney)
            .Add("@fldProductRetailReadyDescription", SqlDbType.VarChar)
            .Add("@fldProductPickedTarget", SqlDbType.Int)
            .Add("@fldProductPickedTargetWeight", SqlDbType.SmallMoney)
            .Add("@fldProductRetailReadyFixWeight", SqlDbType.SmallMoney)
            .Add("@fldProductPiecesDependent", SqlDbType.Bit)
            .Add("@fldPriceRetailPrice7", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice8", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice9", SqlDbType.SmallMoney)
            .Add("@fldPriceRetailPrice10", SqlDbType.SmallMoney)
            .Add("@fldProductHideReplenishment", SqlDbType.Bit)
            .Add("@fldProductWarningDays", SqlDbType.Int)
            .Add("@fldMSAShabuShabuGradeID", SqlDbType.BigInt)
            .Add("@fldMSAYakinikuGradeID", SqlDbType.BigInt)
            .Add("@fldProductFrozen", SqlDbType.Bit)
            .Add("@fldProductExport", SqlDbType.Bit)
            .Add("@fldProductCustom4", SqlDbType.VarChar)
            .Add("@fldProductCustom5", SqlDbType.VarChar)
            .Add("@ProductIsSynch", SqlDbType.Bit)
            .Add("@ProductLabel", SqlDbType.NVarChar)
            ' As in the insert, Decimal precision and scale come from the assigned value, and the
            ' column's own scale governs what is stored.
            .Add("@ProductPrice2", SqlDbType.Decimal)
            .Add("@ProductPosForeColor", SqlDbType.Char)
            .Add("@ProductPosBackColor", SqlDbType.Char)
            .Add("@ProductPosSortOrder", SqlDbType.Int)
            .Add("@ProductMinPrice", SqlDbType.Decimal)
            .Add("@PosAllowDiscount", SqlDbType.Bit)
            .Add("@IgnoreVariableMeasure", SqlDbType.Bit)
            .Add("@ProductGLCode", SqlDbType.NVarChar)
            .Add("@fldMSARoastCombiOvenGradeID", SqlDbType.Int)
            .Add("@fldMSASousVideDicedGradeID", SqlDbType.Int)
            .Add("@fldMSARoastCold2GradeID", SqlDbType.Int)
            .Add("@fldMSARoastCold10GradeID", SqlDbType.Int)
            ' The caller must assign a fresh modification time on each update; otherwise the
            ' stored value is overwritten with whatever the parameter holds.
            .Add("@fldModifiedDate", SqlDbType.DateTime)
        End With
        ' The update command is returned unexecuted for the caller to fill, run and dispose.
        Return scCommand

    End Function

    ''' <summary>
    ''' Returns a DELETE that removes the product rows with the given code. If no row matches,
    ''' ExecuteNonQuery returns 0 and no exception is raised.
    ''' </summary>
    Private Shared Function CreateDelete(scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand

        ' The code is the only condition, so every row carrying that code is removed.
        Const strSQL As String = "DELETE FROM [Product]" & vbNewLine &
                      "WHERE [fldProductCode] = @fldProductCode"

        ' Enlisting in the caller's transaction lets a rollback restore the deleted row.
        Dim scCommand As New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {
           .CommandTimeout = SQLTIMEOUT
        }
        With scCommand.Parameters
            ' Only the product code needs a value before this command runs; it is VarChar like the
            ' key parameter in the other two commands.
            .Add("@fldProductCode", SqlDbType.VarChar)
        End With
        ' As with the other factories, the caller owns and disposes the returned command.
        Return scCommand
    End Function

End Class

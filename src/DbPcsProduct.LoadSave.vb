' Moves a product's fields between the object and the Product table. SetRowMerge and SetRowDelete
' copy field values into a DataRow by column position. The shared loaders build SELECT or COUNT
' commands and pass them to helpers that turn the results into objects or a number. Save and
' Delete run INSERT, UPDATE or DELETE depending on the object's new and dirty flags. Each command
' is created per call inside a Using block, so it is disposed after it runs, and the caller
' supplies the connection and optional transaction.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.ServiceModel

Partial Friend Class DbPcsProduct   'Table: Product
    Implements INotifyPropertyChanged

    'Get the current row's values, into the specified DataRow object
    Protected Sub SetRowMerge(drRow As DataRow)
        ' Columns are filled by position, from 0 through 107, so the target DataRow's columns must
        ' be in exactly this order or values land in the wrong columns. Position 0 holds the
        ' product code, the same key that SetRowDelete writes on its own.
        drRow(0) = m_strfldProductCode
        ' These leading fields are assigned directly, without the DBNull mapping used for optional
        ' columns, so the row receives whatever value the field currently holds.
        drRow(1) = m_lngfldProductEANBarcode
        drRow(2) = m_strfldProductGeneralStatement
        drRow(3) = m_strfldProductDescription
        ' For nullable value fields, If(x.HasValue, x, DBNull.Value) writes DBNull.Value when no
        ' value is set, because a DataRow represents a missing value as DBNull. For example, an
        ' unset fix weight leaves column 4 as DBNull, while a weight of 2.5 is stored as 2.5.
        drRow(4) = If(m_decfldProductFixWeight.HasValue, m_decfldProductFixWeight, DBNull.Value)
        drRow(5) = If(m_decfldProductMinWeight.HasValue, m_decfldProductMinWeight, DBNull.Value)
        drRow(6) = If(m_decfldProductMaxWeight.HasValue, m_decfldProductMaxWeight, DBNull.Value)
        drRow(7) = If(m_shtfldProductMSAGrade.HasValue, m_shtfldProductMSAGrade, DBNull.Value)
        ' For reference-typed fields, the two-argument If substitutes DBNull.Value only when the
        ' field is Nothing. A zero-length string is not Nothing, so it is written unchanged.
        drRow(8) = If(m_strfldProductHungStyle, DBNull.Value)
        ' The grade IDs here, and the Shabu Shabu and Yakiniku ones further down, are copied
        ' without a HasValue check, unlike the later grade IDs at positions 102 to 105.
        drRow(9) = m_lngfldMSAGrillGradeID
        drRow(10) = m_lngfldMSACornGradeID
        drRow(11) = m_lngfldMSARoastGradeID
        drRow(12) = m_lngfldMSAStirFryGradeID
        drRow(13) = m_lngfldMSASlowCookGradeID
        drRow(14) = m_lngfldMSAThinSliceGradeID
        drRow(15) = m_blnfldProductActive
        drRow(16) = m_blnfldProductEnterPieces
        drRow(17) = If(m_decfldProductPrice.HasValue, m_decfldProductPrice, DBNull.Value)
        drRow(18) = m_blnfldProductUseExpiry
        drRow(19) = If(m_decfldProductTareWeight.HasValue, m_decfldProductTareWeight, DBNull.Value)
        drRow(20) = If(m_intfldProductTypeID.HasValue, m_intfldProductTypeID, DBNull.Value)
        drRow(21) = If(m_blnfldProductTax.HasValue, m_blnfldProductTax, DBNull.Value)
        drRow(22) = If(m_blnfldProductWeightBase.HasValue, m_blnfldProductWeightBase, DBNull.Value)
        drRow(23) = If(m_shtfldSpecieCode.HasValue, m_shtfldSpecieCode, DBNull.Value)
        drRow(24) = If(m_strfldProductPackage, DBNull.Value)
        drRow(25) = If(m_strfldProductGrade, DBNull.Value)
        drRow(26) = If(m_strfldProductAccountingCode, DBNull.Value)
        drRow(27) = If(m_decfldProductMinLevel.HasValue, m_decfldProductMinLevel, DBNull.Value)
        drRow(28) = If(m_decfldProductValue.HasValue, m_decfldProductValue, DBNull.Value)
        drRow(29) = If(m_decfldProductLevel.HasValue, m_decfldProductLevel, DBNull.Value)
        drRow(30) = If(m_intfldProductPieces.HasValue, m_intfldProductPieces, DBNull.Value)
        drRow(31) = If(m_decfldProductMinLevel2.HasValue, m_decfldProductMinLevel2, DBNull.Value)
        drRow(32) = If(m_decfldProductMaxLevel.HasValue, m_decfldProductMaxLevel, DBNull.Value)
        drRow(33) = If(m_strfldProductLevelDays, DBNull.Value)
        drRow(34) = If(m_strfldProductLevelDays2, DBNull.Value)
        drRow(35) = If(m_dfldProductLastPrint.HasValue, m_dfldProductLastPrint, DBNull.Value)
        drRow(36) = If(m_blnfldProductTriger.HasValue, m_blnfldProductTriger, DBNull.Value)
        drRow(37) = If(m_dfldProductLastWarning.HasValue, m_dfldProductLastWarning, DBNull.Value)
        drRow(38) = If(m_decfldProductMaxLevel2.HasValue, m_decfldProductMaxLevel2, DBNull.Value)
        drRow(39) = If(m_decfldProductLevelWeight.HasValue, m_decfldProductLevelWeight, DBNull.Value)
        drRow(40) = If(m_blnfldProductCounter.HasValue, m_blnfldProductCounter, DBNull.Value)
        drRow(41) = If(m_intfldProductShelfSize.HasValue, m_intfldProductShelfSize, DBNull.Value)
        drRow(42) = If(m_intfldProductPicked.HasValue, m_intfldProductPicked, DBNull.Value)
        drRow(43) = If(m_lngfldProductLocationID.HasValue, m_lngfldProductLocationID, DBNull.Value)
        drRow(44) = If(m_strfldProductCustCode, DBNull.Value)
        drRow(45) = If(m_blnfldProductNonInventory.HasValue, m_blnfldProductNonInventory, DBNull.Value)
        drRow(46) = If(m_decfldProductPackets.HasValue, m_decfldProductPackets, DBNull.Value)
        drRow(47) = If(m_decfldProductPacked.HasValue, m_decfldProductPacked, DBNull.Value)
        drRow(48) = If(m_decfldProductPackedWeight.HasValue, m_decfldProductPackedWeight, DBNull.Value)
        drRow(49) = If(m_strfldProductNutritionAllergens, DBNull.Value)
        drRow(50) = If(m_strfldProductNutritionIngredients, DBNull.Value)
        drRow(51) = If(m_decfldProductNutritionPotassium.HasValue, m_decfldProductNutritionPotassium, DBNull.Value)
        drRow(52) = If(m_decfldProductNutritionSodium.HasValue, m_decfldProductNutritionSodium, DBNull.Value)
        drRow(53) = If(m_decfldProductNutritionSugars.HasValue, m_decfldProductNutritionSugars, DBNull.Value)
        drRow(54) = If(m_decfldProductNutritionCarbTotal.HasValue, m_decfldProductNutritionCarbTotal, DBNull.Value)
        drRow(55) = If(m_decfldProductNutritionFat.HasValue, m_decfldProductNutritionFat, DBNull.Value)
        drRow(56) = If(m_decfldProductNutritionFatTotal.HasValue, m_decfldProductNutritionFatTotal, DBNull.Value)
        drRow(57) = If(m_decfldProductNutritionProtein.HasValue, m_decfldProductNutritionProtein, DBNull.Value)
        drRow(58) = If(m_decfldProductNutritionEnergy.HasValue, m_decfldProductNutritionEnergy, DBNull.Value)
        drRow(59) = If(m_decfldProductNutritionSize.HasValue, m_decfldProductNutritionSize, DBNull.Value)
        drRow(60) = If(m_decfldProductNutritionServes.HasValue, m_decfldProductNutritionServes, DBNull.Value)
        drRow(61) = If(m_lngfldProductCategoryID.HasValue, m_lngfldProductCategoryID, DBNull.Value)
        drRow(62) = If(m_strfldProductCustom1, DBNull.Value)
        drRow(63) = If(m_strfldProductCustom2, DBNull.Value)
        drRow(64) = If(m_strfldProductCustom3, DBNull.Value)
        drRow(65) = If(m_strfldProductCustomText1, DBNull.Value)
        drRow(66) = If(m_strfldProductCustomText2, DBNull.Value)
        drRow(67) = If(m_strfldProductRetailReadyPackage, DBNull.Value)
        drRow(68) = If(m_decfldPriceRetailCost.HasValue, m_decfldPriceRetailCost, DBNull.Value)
        drRow(69) = If(m_decfldPriceRetailPrice1.HasValue, m_decfldPriceRetailPrice1, DBNull.Value)
        drRow(70) = If(m_decfldPriceRetailPrice2.HasValue, m_decfldPriceRetailPrice2, DBNull.Value)
        drRow(71) = If(m_decfldPriceRetailPrice3.HasValue, m_decfldPriceRetailPrice3, DBNull.Value)
        drRow(72) = If(m_decfldPriceRetailPrice4.HasValue, m_decfldPriceRetailPrice4, DBNull.Value)
        drRow(73) = If(m_decfldPriceRetailPrice5.HasValue, m_decfldPriceRetailPrice5, DBNull.Value)
        drRow(74) = If(m_decfldPriceRetailPrice6.HasValue, m_decfldPriceRetailPrice6, DBNull.Value)
        drRow(75) = If(m_strfldProductRetailReadyDescription, DBNull.Value)
        drRow(76) = If(m_intfldProductPickedTarget.HasValue, m_intfldProductPickedTarget, DBNull.Value)
        drRow(77) = If(m_decfldProductPickedTargetWeight.HasValue, m_decfldProductPickedTargetWeight, DBNull.Value)
        drRow(78) = If(m_decfldProductRetailReadyFixWeight.HasValue, m_decfldProductRetailReadyFixWeight, DBNull.Value)
        drRow(79) = If(m_blnfldProductPiecesDependent.HasValue, m_blnfldProductPiecesDependent, DBNull.Value)
        drRow(80) = If(m_decfldPriceRetailPrice7.HasValue, m_decfldPriceRetailPrice7, DBNull.Value)
        drRow(81) = If(m_decfldPriceRetailPrice8.HasValue, m_decfldPriceRetailPrice8, DBNull.Value)
        drRow(82) = If(m_decfldPriceRetailPrice9.HasValue, m_decfldPriceRetailPrice9, DBNull.Value)
        drRow(83) = If(m_decfldPriceRetailPrice10.HasValue, m_decfldPriceRetailPrice10, DBNull.Value)
        drRow(84) = If(m_blnfldProductHideReplenishment.HasValue, m_blnfldProductHideReplenishment, DBNull.Value)
        drRow(85) = If(m_intfldProductWarningDays.HasValue, m_intfldProductWarningDays, DBNull.Value)
        drRow(86) = m_lngfldMSAShabuShabuGradeID
        drRow(87) = m_lngfldMSAYakinikuGradeID
        ' The discount flag is also written directly, with no DBNull substitution.
        drRow(88) = If(m_blnfldProductFrozen.HasValue, m_blnfldProductFrozen, DBNull.Value)
        drRow(89) = If(m_blnfldProductExport.HasValue, m_blnfldProductExport, DBNull.Value)
        drRow(90) = If(m_strfldProductCustom4, DBNull.Value)
        drRow(91) = If(m_strfldProductCustom5, DBNull.Value)
        drRow(92) = If(m_blnProductIsSynch.HasValue, m_blnProductIsSynch, DBNull.Value)
        drRow(93) = If(m_strProductLabel, DBNull.Value)
        drRow(94) = If(m_decProductPrice2.HasValue, m_decProductPrice2, DBNull.Value)
        drRow(95) = If(m_strProductPosForeColor, DBNull.Value)
        drRow(96) = If(m_strProductPosBackColor, DBNull.Value)
        drRow(97) = If(m_intProductPosSortOrder.HasValue, m_intProductPosSortOrder, DBNull.Value)
        drRow(98) = If(m_decProductMinPrice.HasValue, m_decProductMinPrice, DBNull.Value)
        drRow(99) = m_blnPosAllowDiscount
        drRow(100) = If(m_blnIgnoreVariableMeasure.HasValue, m_blnIgnoreVariableMeasure, DBNull.Value)
        drRow(101) = If(m_strProductGLCode, DBNull.Value)
        drRow(102) = If(m_intfldMSARoastCombiOvenGradeID.HasValue, m_intfldMSARoastCombiOvenGradeID, DBNull.Value)
        drRow(103) = If(m_intfldMSASousVideDicedGradeID.HasValue, m_intfldMSASousVideDicedGradeID, DBNull.Value)
        drRow(104) = If(m_intfldMSARoastCold2GradeID.HasValue, m_intfldMSARoastCold2GradeID, DBNull.Value)
        drRow(105) = If(m_intfldMSARoastCold10GradeID.HasValue, m_intfldMSARoastCold10GradeID, DBNull.Value)
        ' The modified date is optional, so it becomes DBNull when it has not been set.
        drRow(106) = If(m_dfldModifiedDate.HasValue, m_dfldModifiedDate, DBNull.Value)
        ' The last column carries the object's dirty flag itself, so the row records whether the
        ' object held unsaved changes at the moment it was copied.
        drRow(107) = m_blnIsDirty
    End Sub

    'Get the delete params values, into the specified DataRow object
    Protected Sub SetRowDelete(drRow As DataRow)
        ' Only the key is needed to identify the row to delete, so the target DataRow for deletes
        ' carries the product code at position 0.
        drRow(0) = m_strfldProductCode
    End Sub
    Public Shared Function GetCount(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        ' Passes no conditions or parameters to CreateCount. The command's single scalar result is
        ' returned through LoadFromScalar, and the command is disposed when the Using block exits.
        Using cmdTemp As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromScalar(cmdTemp)
        End Using
    End Function

    Public Shared Function LoadAll(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbPcsProduct)
        ' Passes no filter conditions or parameters to CreateSelect, and LoadFromCommandList
        ' builds one object for each returned row.
        Using cmdTemp As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(cmdTemp)
        End Using
    End Function

    Public Shared Function LoadByID(strfldProductCode As String, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbPcsProduct
        ' The product code is sent as a VarChar parameter rather than being placed in the
        ' condition text, and the condition string refers to it by the name @fldProductCode.
        Using cmdTemp As SqlCommand = CreateSelect(New String() {"[fldProductCode] = @fldProductCode"},
                                                  New SqlParameter() {CreateParam("@fldProductCode", SqlDbType.VarChar, strfldProductCode)},
                                                  Nothing,
                                                  scConnection, stTransaction)
            ' LoadFromCommand returns a single object for the key, unlike LoadFromCommandList,
            ' which returns the whole list.
            Return LoadFromCommand(cmdTemp)
        End Using
    End Function

    'Special: perform any saves that are required. Avoids db hit if not needed. 
    Public Sub Save(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        ' The new flag is checked first, so a new object is always inserted whether or not it is
        ' dirty. An object that is neither new nor dirty causes no database call at all.
        If m_blnIsNew Then
            Using cmdTemp As SqlCommand = CreateInsert(scConnection, stTransaction)
                ' Parameters must be filled after CreateInsert builds the command and before it is
                ' executed.
                SetParamsInsert(cmdTemp)
                cmdTemp.ExecuteNonQuery()
                ' Both flags are cleared only after ExecuteNonQuery returns. If the statement
                ' throws, the object stays marked as new and a later Save tries the insert again.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using cmdTemp As SqlCommand = CreateUpdate(scConnection, stTransaction)
                ' SetParamsUpdate fills the parameters of the command built by CreateUpdate, in
                ' the same create-fill-execute order used for the insert.
                SetParamsUpdate(cmdTemp)
                cmdTemp.ExecuteNonQuery()
                ' m_blnIsNew is already False in this branch. Resetting it makes both branches end
                ' in the same state: neither new nor dirty.
                m_blnIsNew = False
                ' As with the insert, the dirty flag is cleared only once the update has run, so a
                ' failed update keeps the pending changes marked.
                m_blnIsDirty = False
            End Using
        End If
    End Sub

    Public Sub Delete(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        ' An object still marked new has no row to remove, so Delete does nothing and makes no
        ' database call. After a delete, m_blnIsNew and m_blnIsDirty keep the values they had
        ' before.
        If Not m_blnIsNew Then
            Using cmdTemp As SqlCommand = CreateDelete(scConnection, stTransaction)
                ' SetParamsDelete supplies the key parameter for the command built by CreateDelete
                ' before it runs.
                SetParamsDelete(cmdTemp)
                ' The affected-row count returned by ExecuteNonQuery is not examined, so deleting
                ' a product code that matches no row completes without signalling anything.
                cmdTemp.ExecuteNonQuery()
            End Using
        End If
    End Sub

End Class

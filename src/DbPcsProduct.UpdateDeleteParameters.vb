' Copies the product's backing fields, by position, into the parameters of a SqlCommand that the
' caller has already built, so that an update or delete statement can run against the values held
' in memory. SetParamsUpdate fills positions 0 through 106 and SetParamsDelete fills only position
' 0. Neither method creates parameters, opens a connection or executes anything. The caller must
' prepare the command with its parameter list, call one of these methods, and then execute it.
' Nullable values that are empty are sent as DBNull.Value, so the database stores NULL rather than
' a default.
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Friend Class DbPcsProduct
    Implements INotifyPropertyChanged

#Region " UPDATE methods "

    ''' <summary>
    ''' The order of these assignments is the only link to the command text, because parameters are
    ''' found by index and not by name. Adding a field in the middle shifts every later index, so
    ''' the command's parameter list and this method must change together. The method reads fields
    ''' only and changes no state on the object.
    ''' </summary>
    Protected Sub SetParamsUpdate(scCommand As SqlCommand)
        ' These first four values go in without the DBNull mapping used further down, so whatever
        ' the fields hold is handed to the parameter unchanged.
        scCommand.Parameters(0).Value = m_strfldProductCode
        scCommand.Parameters(1).Value = m_lngfldProductEANBarcode
        scCommand.Parameters(2).Value = m_strfldProductGeneralStatement
        scCommand.Parameters(3).Value = m_strfldProductDescription
        ' Nullable value types all follow this pattern. GetValueOrDefault is only reached when
        ' HasValue is true, so the type's default never leaks through. For example, a fix weight
        ' of 2.5 sends 2.5, while an unset fix weight sends DBNull.Value, which SQL Server stores
        ' as NULL.
        scCommand.Parameters(4).Value = (If(m_decfldProductFixWeight.HasValue, m_decfldProductFixWeight.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(5).Value = (If(m_decfldProductMinWeight.HasValue, m_decfldProductMinWeight.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(6).Value = (If(m_decfldProductMaxWeight.HasValue, m_decfldProductMaxWeight.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(7).Value = (If(m_shtfldProductMSAGrade.HasValue, m_shtfldProductMSAGrade.GetValueOrDefault(), DBNull.Value))
        ' For strings, the two-argument If returns the field unless it is Nothing. So Nothing
        ' becomes NULL, but an empty string "" is not Nothing and is stored as an empty string.
        scCommand.Parameters(8).Value = (If(m_strfldProductHungStyle, DBNull.Value))
        ' Grade IDs 9 to 14 are assigned directly. This differs from the nullable grade fields at
        ' positions 102 to 105, which map an empty value to DBNull.
        scCommand.Parameters(9).Value = m_lngfldMSAGrillGradeID
        scCommand.Parameters(10).Value = m_lngfldMSACornGradeID
        scCommand.Parameters(11).Value = m_lngfldMSARoastGradeID
        scCommand.Parameters(12).Value = m_lngfldMSAStirFryGradeID
        scCommand.Parameters(13).Value = m_lngfldMSASlowCookGradeID
        scCommand.Parameters(14).Value = m_lngfldMSAThinSliceGradeID
        ' The active flag and the enter-pieces flag are passed straight through, with no NULL
        ' mapping.
        scCommand.Parameters(15).Value = m_blnfldProductActive
        scCommand.Parameters(16).Value = m_blnfldProductEnterPieces
        ' The price is nullable, so an unpriced product writes NULL rather than zero.
        scCommand.Parameters(17).Value = (If(m_decfldProductPrice.HasValue, m_decfldProductPrice.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(18).Value = m_blnfldProductUseExpiry
        scCommand.Parameters(19).Value = (If(m_decfldProductTareWeight.HasValue, m_decfldProductTareWeight.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(20).Value = (If(m_intfldProductTypeID.HasValue, m_intfldProductTypeID.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(21).Value = (If(m_blnfldProductTax.HasValue, m_blnfldProductTax.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(22).Value = (If(m_blnfldProductWeightBase.HasValue, m_blnfldProductWeightBase.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(23).Value = (If(m_shtfldSpecieCode.HasValue, m_shtfldSpecieCode.GetValueOrDefault(), DBNull.Value))
        ' The package, grade and accounting code strings follow the Nothing-to-NULL rule. Their
        ' order must match positions 24 to 26 in the command.
        scCommand.Parameters(24).Value = (If(m_strfldProductPackage, DBNull.Value))
        scCommand.Parameters(25).Value = (If(m_strfldProductGrade, DBNull.Value))
        scCommand.Parameters(26).Value = (If(m_strfldProductAccountingCode, DBNull.Value))
        ' Positions 27 to 34 hold the level settings. Note that MinLevel2 (31) comes before
        ' MaxLevel (32), and MaxLevel2 appears much later, at 38. Index order does not follow the
        ' grouping of the names.
        scCommand.Parameters(27).Value = (If(m_decfldProductMinLevel.HasValue, m_decfldProductMinLevel.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(28).Value = (If(m_decfldProductValue.HasValue, m_decfldProductValue.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(29).Value = (If(m_decfldProductLevel.HasValue, m_decfldProductLevel.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(30).Value = (If(m_intfldProductPieces.HasValue, m_intfldProductPieces.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(31).Value = (If(m_decfldProductMinLevel2.HasValue, m_decfldProductMinLevel2.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(32).Value = (If(m_decfldProductMaxLevel.HasValue, m_decfldProductMaxLevel.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(33).Value = (If(m_strfldProductLevelDays, DBNull.Value))
        scCommand.Parameters(34).Value = (If(m_strfldProductLevelDays2, DBNull.Value))
        ' Unset dates go as NULL instead of DateTime.MinValue. The older SQL Server datetime type
        ' cannot hold that value, because its range starts at the year 1753.
        scCommand.Parameters(35).Value = (If(m_dfldProductLastPrint.HasValue, m_dfldProductLastPrint.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(36).Value = (If(m_blnfldProductTriger.HasValue, m_blnfldProductTriger.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(37).Value = (If(m_dfldProductLastWarning.HasValue, m_dfldProductLastWarning.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(38).Value = (If(m_decfldProductMaxLevel2.HasValue, m_decfldProductMaxLevel2.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(39).Value = (If(m_decfldProductLevelWeight.HasValue, m_decfldProductLevelWeight.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(40).Value = (If(m_blnfldProductCounter.HasValue, m_blnfldProductCounter.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(41).Value = (If(m_intfldProductShelfSize.HasValue, m_intfldProductShelfSize.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(42).Value = (If(m_intfldProductPicked.HasValue, m_intfldProductPicked.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(43).Value = (If(m_lngfldProductLocationID.HasValue, m_lngfldProductLocationID.GetValueOrDefault(), DBNull.Value))
        ' The customer code uses the string rule: Nothing becomes NULL, and an empty string stays
        ' empty.
        scCommand.Parameters(44).Value = (If(m_strfldProductCustCode, DBNull.Value))
        scCommand.Parameters(45).Value = (If(m_blnfldProductNonInventory.HasValue, m_blnfldProductNonInventory.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(46).Value = (If(m_decfldProductPackets.HasValue, m_decfldProductPackets.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(47).Value = (If(m_decfldProductPacked.HasValue, m_decfldProductPacked.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(48).Value = (If(m_decfldProductPackedWeight.HasValue, m_decfldProductPackedWeight.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(49).Value = (If(m_strfldProductNutritionAllergens, DBNull.Value))
        scCommand.Parameters(50).Value = (If(m_strfldProductNutritionIngredients, DBNull.Value))
        ' Positions 51 to 60 carry the nutrition figures. Each one is independently nullable, so a
        ' partial panel saves only the values that are set.
        scCommand.Parameters(51).Value = (If(m_decfldProductNutritionPotassium.HasValue, m_decfldProductNutritionPotassium.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(52).Value = (If(m_decfldProductNutritionSodium.HasValue, m_decfldProductNutritionSodium.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(53).Value = (If(m_decfldProductNutritionSugars.HasValue, m_decfldProductNutritionSugars.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(54).Value = (If(m_decfldProductNutritionCarbTotal.HasValue, m_decfldProductNutritionCarbTotal.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(55).Value = (If(m_decfldProductNutritionFat.HasValue, m_decfldProductNutritionFat.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(56).Value = (If(m_decfldProductNutritionFatTotal.HasValue, m_decfldProductNutritionFatTotal.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(57).Value = (If(m_decfldProductNutritionProtein.HasValue, m_decfldProductNutritionProtein.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(58).Value = (If(m_decfldProductNutritionEnergy.HasValue, m_decfldProductNutritionEnergy.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(59).Value = (If(m_decfldProductNutritionSize.HasValue, m_decfldProductNutritionSize.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(60).Value = (If(m_decfldProductNutritionServes.HasValue, m_decfldProductNutritionServes.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(61).Value = (If(m_lngfldProductCategoryID.HasValue, m_lngfldProductCategoryID.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(62).Value = (If(m_strfldProductCustom1, DBNull.Value))
        scCommand.Parameters(63).Value = (If(m_strfldProductCustom2, DBNull.Value))
        scCommand.Parameters(64).Value = (If(m_strfldProductCustom3, DBNull.Value))
        scCommand.Parameters(65).Value = (If(m_strfldProductCustomText1, DBNull.Value))
        scCommand.Parameters(66).Value = (If(m_strfldProductCustomText2, DBNull.Value))
        scCommand.Parameters(67).Value = (If(m_strfldProductRetailReadyPackage, DBNull.Value))
        scCommand.Parameters(68).Value = (If(m_decfldPriceRetailCost.HasValue, m_decfldPriceRetailCost.GetValueOrDefault(), DBNull.Value))
        ' Retail prices 1 to 6 occupy positions 69 to 74. Prices 7 to 10 sit at 80 to 83, after
        ' unrelated fields. Keep each field at its own index and do not regroup them by name.
        scCommand.Parameters(69).Value = (If(m_decfldPriceRetailPrice1.HasValue, m_decfldPriceRetailPrice1.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(70).Value = (If(m_decfldPriceRetailPrice2.HasValue, m_decfldPriceRetailPrice2.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(71).Value = (If(m_decfldPriceRetailPrice3.HasValue, m_decfldPriceRetailPrice3.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(72).Value = (If(m_decfldPriceRetailPrice4.HasValue, m_decfldPriceRetailPrice4.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(73).Value = (If(m_decfldPriceRetailPrice5.HasValue, m_decfldPriceRetailPrice5.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(74).Value = (If(m_decfldPriceRetailPrice6.HasValue, m_decfldPriceRetailPrice6.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(75).Value = (If(m_strfldProductRetailReadyDescription, DBNull.Value))
        scCommand.Parameters(76).Value = (If(m_intfldProductPickedTarget.HasValue, m_intfldProductPickedTarget.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(77).Value = (If(m_decfldProductPickedTargetWeight.HasValue, m_decfldProductPickedTargetWeight.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(78).Value = (If(m_decfldProductRetailReadyFixWeight.HasValue, m_decfldProductRetailReadyFixWeight.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(79).Value = (If(m_blnfldProductPiecesDependent.HasValue, m_blnfldProductPiecesDependent.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(80).Value = (If(m_decfldPriceRetailPrice7.HasValue, m_decfldPriceRetailPrice7.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(81).Value = (If(m_decfldPriceRetailPrice8.HasValue, m_decfldPriceRetailPrice8.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(82).Value = (If(m_decfldPriceRetailPrice9.HasValue, m_decfldPriceRetailPrice9.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(83).Value = (If(m_decfldPriceRetailPrice10.HasValue, m_decfldPriceRetailPrice10.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(84).Value = (If(m_blnfldProductHideReplenishment.HasValue, m_blnfldProductHideReplenishment.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(85).Value = (If(m_intfldProductWarningDays.HasValue, m_intfldProductWarningDays.GetValueOrDefault(), DBNull.Value))
        ' The ShabuShabu and Yakiniku grade IDs are assigned directly, like positions 9 to 14, and
        ' so bypass the DBNull mapping.
        scCommand.Parameters(86).Value = m_lngfldMSAShabuShabuGradeID
        scCommand.Parameters(87).Value = m_lngfldMSAYakinikuGradeID
        scCommand.Parameters(88).Value = (If(m_blnfldProductFrozen.HasValue, m_blnfldProductFrozen.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(89).Value = (If(m_blnfldProductExport.HasValue, m_blnfldProductExport.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(90).Value = (If(m_strfldProductCustom4, DBNull.Value))
        scCommand.Parameters(91).Value = (If(m_strfldProductCustom5, DBNull.Value))
        ' The synch flag is nullable, so leaving it unset writes NULL rather than False.
        scCommand.Parameters(92).Value = (If(m_blnProductIsSynch.HasValue, m_blnProductIsSynch.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(93).Value = (If(m_strProductLabel, DBNull.Value))
        scCommand.Parameters(94).Value = (If(m_decProductPrice2.HasValue, m_decProductPrice2.GetValueOrDefault(), DBNull.Value))
        ' The POS colour strings are sent as held. This method does no formatting or validation of
        ' them.
        scCommand.Parameters(95).Value = (If(m_strProductPosForeColor, DBNull.Value))
        scCommand.Parameters(96).Value = (If(m_strProductPosBackColor, DBNull.Value))
        scCommand.Parameters(97).Value = (If(m_intProductPosSortOrder.HasValue, m_intProductPosSortOrder.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(98).Value = (If(m_decProductMinPrice.HasValue, m_decProductMinPrice.GetValueOrDefault(), DBNull.Value))
        ' The discount flag is assigned directly, so its current value is always written.
        scCommand.Parameters(99).Value = m_blnPosAllowDiscount
        scCommand.Parameters(100).Value = (If(m_blnIgnoreVariableMeasure.HasValue, m_blnIgnoreVariableMeasure.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(101).Value = (If(m_strProductGLCode, DBNull.Value))
        ' These four grade IDs are nullable, unlike the earlier grade IDs, so an unset grade here
        ' becomes NULL.
        scCommand.Parameters(102).Value = (If(m_intfldMSARoastCombiOvenGradeID.HasValue, m_intfldMSARoastCombiOvenGradeID.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(103).Value = (If(m_intfldMSASousVideDicedGradeID.HasValue, m_intfldMSASousVideDicedGradeID.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(104).Value = (If(m_intfldMSARoastCold2GradeID.HasValue, m_intfldMSARoastCold2GradeID.GetValueOrDefault(), DBNull.Value))
        scCommand.Parameters(105).Value = (If(m_intfldMSARoastCold10GradeID.HasValue, m_intfldMSARoastCold10GradeID.GetValueOrDefault(), DBNull.Value))
        ' The modified date is read from the field and is not set here. If the row should record
        ' the time of this save, the caller must update the field before this call. Position 106
        ' is the highest index, so the command needs at least 107 parameters. With fewer, the
        ' collection's indexer throws an exception before any value reaches the database.
        scCommand.Parameters(106).Value = (If(m_dfldModifiedDate.HasValue, m_dfldModifiedDate.GetValueOrDefault(), DBNull.Value))
    End Sub

#End Region

#Region " DELETE methods "

    ''' <summary>
    ''' Only position 0 is filled, with the product code, so the delete command must take the code
    ''' as its first parameter. The method uses whatever the code field holds at the time of the
    ''' call, and every other field has no effect on which row is deleted.
    ''' </summary>
    Protected Sub SetParamsDelete(scCommand As SqlCommand)
        scCommand.Parameters(0).Value = m_strfldProductCode
    End Sub

#End Region

End Class

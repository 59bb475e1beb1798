' Copies a product record's private field values into the positional parameters of a SQL Server
' insert command and raises property-change notifications for the class. SetParamsInsert fills
' parameters 0 through 106 by index alone, so the order of the assignments must match the order in
' which the command's parameters were added. The command must already carry at least 107
' parameters; it is not created, executed or cleared here. Fields held as nullable values or as
' strings become DBNull.Value when unset, while other fields are passed through as they are.
' RaisePropertyChanged is the single point that fires the PropertyChanged event required by
' INotifyPropertyChanged.
Imports System.Data.SqlClient
Imports System.ComponentModel
Partial Friend Class DbPcsProduct
    Implements INotifyPropertyChanged


#Region "Property Change Metghods and Declarations"

    ''' <summary>
    ''' Takes the name of the property that changed and passes it to any PropertyChanged
    ''' subscribers, with this instance as the sender; because it is Protected, property setters and
    ''' derived classes call it rather than raising the event themselves.
    ''' </summary>
    Protected Sub RaisePropertyChanged(strPropertyName As String)
        ' RaiseEvent does nothing when no handler is attached, so this is harmless to call before
        ' any binding has subscribed.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
    End Sub

#End Region

    ''' <summary>
    ''' Assigns values by index rather than by parameter name, so the command's parameter list must
    ''' be built in exactly this order; swapping or inserting an entry silently shifts every later
    ''' value into the wrong column, and a list shorter than 107 entries throws on the first missing
    ''' index.
    ''' </summary>
    Protected Sub SetParamsInsert(scCommand As SqlCommand)
        ' The first four values are assigned directly, with no DBNull substitution, unlike the
        ' nullable string fields further down; whatever the field holds, including Nothing, is
        ' handed to the parameter unchanged.
        scCommand.Parameters(0).Value = m_strfldProductCode
        scCommand.Parameters(1).Value = m_lngfldProductEANBarcode
        scCommand.Parameters(2).Value = m_strfldProductGeneralStatement
        scCommand.Parameters(3).Value = m_strfldProductDescription
        ' For fields tested with Is Nothing and read through .Value, an empty field maps to
        ' DBNull.Value, which stores SQL NULL, and otherwise the unwrapped value is used. CObj
        ' makes both branches Object so the ternary If has a common type. For example, a fix
        ' weight of 2.5 sends the Decimal 2.5, while an unset one sends NULL.
        scCommand.Parameters(4).Value = If(m_decfldProductFixWeight Is Nothing, CObj(DBNull.Value), m_decfldProductFixWeight.Value)
        scCommand.Parameters(5).Value = If(m_decfldProductMinWeight Is Nothing, CObj(DBNull.Value), m_decfldProductMinWeight.Value)
        scCommand.Parameters(6).Value = If(m_decfldProductMaxWeight Is Nothing, CObj(DBNull.Value), m_decfldProductMaxWeight.Value)
        scCommand.Parameters(7).Value = If(m_shtfldProductMSAGrade Is Nothing, CObj(DBNull.Value), m_shtfldProductMSAGrade.Value)
        ' The two-argument If returns the string when it is not Nothing and DBNull.Value
        ' otherwise, so only a Nothing string becomes NULL; an empty string is still sent as a
        ' non-null value.
        scCommand.Parameters(8).Value = If(m_strfldProductHungStyle, CObj(DBNull.Value))
        ' All six MSA grade IDs at indexes 9 to 14 are assigned directly with no null mapping, so
        ' whatever these fields hold goes straight to the parameter.
        scCommand.Parameters(9).Value = m_lngfldMSAGrillGradeID
        scCommand.Parameters(10).Value = m_lngfldMSACornGradeID
        scCommand.Parameters(11).Value = m_lngfldMSARoastGradeID
        scCommand.Parameters(12).Value = m_lngfldMSAStirFryGradeID
        scCommand.Parameters(13).Value = m_lngfldMSASlowCookGradeID
        scCommand.Parameters(14).Value = m_lngfldMSAThinSliceGradeID
        ' The active and enter-pieces flags are assigned directly, while most later boolean flags
        ' go through the null-to-DBNull mapping.
        scCommand.Parameters(15).Value = m_blnfldProductActive
        scCommand.Parameters(16).Value = m_blnfldProductEnterPieces
        ' Price is the first nullable value after the directly assigned flags; an unset price
        ' sends NULL rather than zero.
        scCommand.Parameters(17).Value = If(m_decfldProductPrice Is Nothing, CObj(DBNull.Value), m_decfldProductPrice.Value)
        scCommand.Parameters(18).Value = m_blnfldProductUseExpiry
        scCommand.Parameters(19).Value = If(m_decfldProductTareWeight Is Nothing, CObj(DBNull.Value), m_decfldProductTareWeight.Value)
        scCommand.Parameters(20).Value = If(m_intfldProductTypeID Is Nothing, CObj(DBNull.Value), m_intfldProductTypeID.Value)
        scCommand.Parameters(21).Value = If(m_blnfldProductTax Is Nothing, CObj(DBNull.Value), m_blnfldProductTax.Value)
        scCommand.Parameters(22).Value = If(m_blnfldProductWeightBase Is Nothing, CObj(DBNull.Value), m_blnfldProductWeightBase.Value)
        scCommand.Parameters(23).Value = If(m_shtfldSpecieCode Is Nothing, CObj(DBNull.Value), m_shtfldSpecieCode.Value)
        scCommand.Parameters(24).Value = If(m_strfldProductPackage, CObj(DBNull.Value))
        scCommand.Parameters(25).Value = If(m_strfldProductGrade, CObj(DBNull.Value))
        scCommand.Parameters(26).Value = If(m_strfldProductAccountingCode, CObj(DBNull.Value))
        scCommand.Parameters(27).Value = If(m_decfldProductMinLevel Is Nothing, CObj(DBNull.Value), m_decfldProductMinLevel.Value)
        scCommand.Parameters(28).Value = If(m_decfldProductValue Is Nothing, CObj(DBNull.Value), m_decfldProductValue.Value)
        scCommand.Parameters(29).Value = If(m_decfldProductLevel Is Nothing, CObj(DBNull.Value), m_decfldProductLevel.Value)
        scCommand.Parameters(30).Value = If(m_intfldProductPieces Is Nothing, CObj(DBNull.Value), m_intfldProductPieces.Value)
        scCommand.Parameters(31).Value = If(m_decfldProductMinLevel2 Is Nothing, CObj(DBNull.Value), m_decfldProductMinLevel2.Value)
        scCommand.Parameters(32).Value = If(m_decfldProductMaxLevel Is Nothing, CObj(DBNull.Value), m_decfldProductMaxLevel.Value)
        scCommand.Parameters(33).Value = If(m_strfldProductLevelDays, CObj(DBNull.Value))
        scCommand.Parameters(34).Value = If(m_strfldProductLevelDays2, CObj(DBNull.Value))
        ' Date fields follow the same nullable pattern, so an unset last-print date is stored as
        ' NULL and not as a default date.
        scCommand.Parameters(35).Value = If(m_dfldProductLastPrint Is Nothing, CObj(DBNull.Value), m_dfldProductLastPrint.Value)
        scCommand.Parameters(36).Value = If(m_blnfldProductTriger Is Nothing, CObj(DBNull.Value), m_blnfldProductTriger.Value)
        scCommand.Parameters(37).Value = If(m_dfldProductLastWarning Is Nothing, CObj(DBNull.Value), m_dfldProductLastWarning.Value)
        scCommand.Parameters(38).Value = If(m_decfldProductMaxLevel2 Is Nothing, CObj(DBNull.Value), m_decfldProductMaxLevel2.Value)
        scCommand.Parameters(39).Value = If(m_decfldProductLevelWeight Is Nothing, CObj(DBNull.Value), m_decfldProductLevelWeight.Value)
        scCommand.Parameters(40).Value = If(m_blnfldProductCounter Is Nothing, CObj(DBNull.Value), m_blnfldProductCounter.Value)
        scCommand.Parameters(41).Value = If(m_intfldProductShelfSize Is Nothing, CObj(DBNull.Value), m_intfldProductShelfSize.Value)
        scCommand.Parameters(42).Value = If(m_intfldProductPicked Is Nothing, CObj(DBNull.Value), m_intfldProductPicked.Value)
        scCommand.Parameters(43).Value = If(m_lngfldProductLocationID Is Nothing, CObj(DBNull.Value), m_lngfldProductLocationID.Value)
        scCommand.Parameters(44).Value = If(m_strfldProductCustCode, CObj(DBNull.Value))
        scCommand.Parameters(45).Value = If(m_blnfldProductNonInventory Is Nothing, CObj(DBNull.Value), m_blnfldProductNonInventory.Value)
        scCommand.Parameters(46).Value = If(m_decfldProductPackets Is Nothing, CObj(DBNull.Value), m_decfldProductPackets.Value)
        scCommand.Parameters(47).Value = If(m_decfldProductPacked Is Nothing, CObj(DBNull.Value), m_decfldProductPacked.Value)
        scCommand.Parameters(48).Value = If(m_decfldProductPackedWeight Is Nothing, CObj(DBNull.Value), m_decfldProductPackedWeight.Value)
        scCommand.Parameters(49).Value = If(m_strfldProductNutritionAllergens, CObj(DBNull.Value))
        scCommand.Parameters(50).Value = If(m_strfldProductNutritionIngredients, CObj(DBNull.Value))
        scCommand.Parameters(51).Value = If(m_decfldProductNutritionPotassium Is Nothing, CObj(DBNull.Value), m_decfldProductNutritionPotassium.Value)
        scCommand.Parameters(52).Value = If(m_decfldProductNutritionSodium Is Nothing, CObj(DBNull.Value), m_decfldProductNutritionSodium.Value)
        scCommand.Parameters(53).Value = If(m_decfldProductNutritionSugars Is Nothing, CObj(DBNull.Value), m_decfldProductNutritionSugars.Value)
        scCommand.Parameters(54).Value = If(m_decfldProductNutritionCarbTotal Is Nothing, CObj(DBNull.Value), m_decfldProductNutritionCarbTotal.Value)
        scCommand.Parameters(55).Value = If(m_decfldProductNutritionFat Is Nothing, CObj(DBNull.Value), m_decfldProductNutritionFat.Value)
        scCommand.Parameters(56).Value = If(m_decfldProductNutritionFatTotal Is Nothing, CObj(DBNull.Value), m_decfldProductNutritionFatTotal.Value)
        scCommand.Parameters(57).Value = If(m_decfldProductNutritionProtein Is Nothing, CObj(DBNull.Value), m_decfldProductNutritionProtein.Value)
        scCommand.Parameters(58).Value = If(m_decfldProductNutritionEnergy Is Nothing, CObj(DBNull.Value), m_decfldProductNutritionEnergy.Value)
        scCommand.Parameters(59).Value = If(m_decfldProductNutritionSize Is Nothing, CObj(DBNull.Value), m_decfldProductNutritionSize.Value)
        scCommand.Parameters(60).Value = If(m_decfldProductNutritionServes Is Nothing, CObj(DBNull.Value), m_decfldProductNutritionServes.Value)
        ' The category ID, like the location ID at index 43, maps to NULL when unset.
        scCommand.Parameters(61).Value = If(m_lngfldProductCategoryID Is Nothing, CObj(DBNull.Value), m_lngfldProductCategoryID.Value)
        scCommand.Parameters(62).Value = If(m_strfldProductCustom1, CObj(DBNull.Value))
        scCommand.Parameters(63).Value = If(m_strfldProductCustom2, CObj(DBNull.Value))
        scCommand.Parameters(64).Value = If(m_strfldProductCustom3, CObj(DBNull.Value))
        scCommand.Parameters(65).Value = If(m_strfldProductCustomText1, CObj(DBNull.Value))
        scCommand.Parameters(66).Value = If(m_strfldProductCustomText2, CObj(DBNull.Value))
        scCommand.Parameters(67).Value = If(m_strfldProductRetailReadyPackage, CObj(DBNull.Value))
        ' Indexes 68 to 74 and 80 to 83 hold the retail cost and retail prices 1 to 10. Prices 7
        ' to 10 sit after the picked-target and pieces-dependent values, so their positions do not
        ' follow the price numbering.
        scCommand.Parameters(68).Value = If(m_decfldPriceRetailCost Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailCost.Value)
        scCommand.Parameters(69).Value = If(m_decfldPriceRetailPrice1 Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailPrice1.Value)
        scCommand.Parameters(70).Value = If(m_decfldPriceRetailPrice2 Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailPrice2.Value)
        scCommand.Parameters(71).Value = If(m_decfldPriceRetailPrice3 Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailPrice3.Value)
        scCommand.Parameters(72).Value = If(m_decfldPriceRetailPrice4 Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailPrice4.Value)
        scCommand.Parameters(73).Value = If(m_decfldPriceRetailPrice5 Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailPrice5.Value)
        scCommand.Parameters(74).Value = If(m_decfldPriceRetailPrice6 Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailPrice6.Value)
        scCommand.Parameters(75).Value = If(m_strfldProductRetailReadyDescription, CObj(DBNull.Value))
        scCommand.Parameters(76).Value = If(m_intfldProductPickedTarget Is Nothing, CObj(DBNull.Value), m_intfldProductPickedTarget.Value)
        scCommand.Parameters(77).Value = If(m_decfldProductPickedTargetWeight Is Nothing, CObj(DBNull.Value), m_decfldProductPickedTargetWeight.Value)
        scCommand.Parameters(78).Value = If(m_decfldProductRetailReadyFixWeight Is Nothing, CObj(DBNull.Value), m_decfldProductRetailReadyFixWeight.Value)
        scCommand.Parameters(79).Value = If(m_blnfldProductPiecesDependent Is Nothing, CObj(DBNull.Value), m_blnfldProductPiecesDependent.Value)
        scCommand.Parameters(80).Value = If(m_decfldPriceRetailPrice7 Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailPrice7.Value)
        scCommand.Parameters(81).Value = If(m_decfldPriceRetailPrice8 Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailPrice8.Value)
        scCommand.Parameters(82).Value = If(m_decfldPriceRetailPrice9 Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailPrice9.Value)
        scCommand.Parameters(83).Value = If(m_decfldPriceRetailPrice10 Is Nothing, CObj(DBNull.Value), m_decfldPriceRetailPrice10.Value)
        scCommand.Parameters(84).Value = If(m_blnfldProductHideReplenishment Is Nothing, CObj(DBNull.Value), m_blnfldProductHideReplenishment.Value)
        scCommand.Parameters(85).Value = If(m_intfldProductWarningDays Is Nothing, CObj(DBNull.Value), m_intfldProductWarningDays.Value)
        ' Two further grade IDs are assigned directly, like those at indexes 9 to 14, whereas the
        ' four grade IDs at indexes 102 to 105 use the nullable mapping.
        scCommand.Parameters(86).Value = m_lngfldMSAShabuShabuGradeID
        scCommand.Parameters(87).Value = m_lngfldMSAYakinikuGradeID
        scCommand.Parameters(88).Value = If(m_blnfldProductFrozen Is Nothing, CObj(DBNull.Value), m_blnfldProductFrozen.Value)
        scCommand.Parameters(89).Value = If(m_blnfldProductExport Is Nothing, CObj(DBNull.Value), m_blnfldProductExport.Value)
        scCommand.Parameters(90).Value = If(m_strfldProductCustom4, CObj(DBNull.Value))
        scCommand.Parameters(91).Value = If(m_strfldProductCustom5, CObj(DBNull.Value))
        ' The synch flag and the fields after it use names without the fld infix, but they are
        ' mapped in the same way.
        scCommand.Parameters(92).Value = If(m_blnProductIsSynch Is Nothing, CObj(DBNull.Value), m_blnProductIsSynch.Value)
        scCommand.Parameters(93).Value = If(m_strProductLabel, CObj(DBNull.Value))
        scCommand.Parameters(94).Value = If(m_decProductPrice2 Is Nothing, CObj(DBNull.Value), m_decProductPrice2.Value)
        scCommand.Parameters(95).Value = If(m_strProductPosForeColor, CObj(DBNull.Value))
        scCommand.Parameters(96).Value = If(m_strProductPosBackColor, CObj(DBNull.Value))
        scCommand.Parameters(97).Value = If(m_intProductPosSortOrder Is Nothing, CObj(DBNull.Value), m_intProductPosSortOrder.Value)
        scCommand.Parameters(98).Value = If(m_decProductMinPrice Is Nothing, CObj(DBNull.Value), m_decProductMinPrice.Value)
        ' This discount flag is assigned directly, like the flags at indexes 15, 16 and 18, so it
        ' gets no DBNull substitution.
        scCommand.Parameters(99).Value = m_blnPosAllowDiscount
        scCommand.Parameters(100).Value = If(m_blnIgnoreVariableMeasure Is Nothing, CObj(DBNull.Value), m_blnIgnoreVariableMeasure.Value)
        scCommand.Parameters(101).Value = If(m_strProductGLCode, CObj(DBNull.Value))
        ' These grade IDs are read through .Value and mapped to NULL when unset, unlike the
        ' directly assigned grade IDs earlier in the list.
        scCommand.Parameters(102).Value = If(m_intfldMSARoastCombiOvenGradeID Is Nothing, CObj(DBNull.Value), m_intfldMSARoastCombiOvenGradeID.Value)
        scCommand.Parameters(103).Value = If(m_intfldMSASousVideDicedGradeID Is Nothing, CObj(DBNull.Value), m_intfldMSASousVideDicedGradeID.Value)
        scCommand.Parameters(104).Value = If(m_intfldMSARoastCold2GradeID Is Nothing, CObj(DBNull.Value), m_intfldMSARoastCold2GradeID.Value)
        scCommand.Parameters(105).Value = If(m_intfldMSARoastCold10GradeID Is Nothing, CObj(DBNull.Value), m_intfldMSARoastCold10GradeID.Value)
        ' The modified date is the last parameter, at index 106, which makes 107 parameters in
        ' total; a new column must be appended here and added to the command's parameter list at
        ' the same position.
        scCommand.Parameters(106).Value = If(m_dfldModifiedDate Is Nothing, CObj(DBNull.Value), m_dfldModifiedDate.Value)
    End Sub


End Class

' Copies the product's field values into the parameters of an insert SqlCommand, position by
' position. The caller must build the command with its parameters already in place, in the same
' order as the insert's column list. This code only sets values and never creates, names or checks
' parameters. From index 29 onward, empty Nullable fields and Nothing strings become DBNull.Value,
' so the database receives NULL for them.
Imports System.Data.SqlClient
Imports System.ComponentModel

Partial Friend Class DbSmsProduct
    Implements INotifyPropertyChanged

#Region "Declarations"

#End Region

#Region "Insert"

    ''' <summary>
    ''' Parameters are addressed only by index, 0 through 77, so the command must hold at least 78
    ''' parameters. If it holds fewer, indexing past the end throws before the later values are set.
    ''' Adding or reordering a column means changing the matching index here and the command's
    ''' parameter list together; if they differ, a value lands in the wrong column, either silently
    ''' or with a type conversion error.
    ''' </summary>
    Protected Sub SetParamsInsert(ByVal scCommand As SqlClient.SqlCommand)
        ' Indexes 0 to 28 are assigned straight from their fields with no DBNull substitution,
        ' unlike everything from index 29 on.
        scCommand.Parameters(0).Value = m_strProductPLUCode
        scCommand.Parameters(1).Value = m_intProductTypeID
        scCommand.Parameters(2).Value = m_strProductDescription
        scCommand.Parameters(3).Value = m_intProductPackagingID
        scCommand.Parameters(4).Value = m_decProductPrice
        ' Price levels 1 to 20 are taken as stored. Levels 21 to 30 further down are Nullable and
        ' may be sent as NULL.
        scCommand.Parameters(5).Value = m_decPriceLvl1
        scCommand.Parameters(6).Value = m_decPriceLvl2
        scCommand.Parameters(7).Value = m_decPriceLvl3
        scCommand.Parameters(8).Value = m_decPriceLvl4
        scCommand.Parameters(9).Value = m_decPriceLvl5
        scCommand.Parameters(10).Value = m_decPriceLvl6
        scCommand.Parameters(11).Value = m_decPriceLvl7
        scCommand.Parameters(12).Value = m_decPriceLvl8
        scCommand.Parameters(13).Value = m_decPriceLvl9
        ' For Nullable fields the three-argument If picks either the unwrapped value or
        ' DBNull.Value, typed as Object. For example, if m_intProductLocationID holds 7, parameter
        ' 32 gets 7. If it has no value, parameter 32 gets DBNull.Value and the column is written
        ' as NULL.
        scCommand.Parameters(14).Value = m_decPriceLvl10
        scCommand.Parameters(15).Value = m_decPriceLvl11
        scCommand.Parameters(16).Value = m_decPriceLvl12
        scCommand.Parameters(17).Value = m_decPriceLvl13
        scCommand.Parameters(18).Value = m_decPriceLvl14
        scCommand.Parameters(19).Value = m_decPriceLvl15
        scCommand.Parameters(20).Value = m_decPriceLvl16
        scCommand.Parameters(21).Value = m_decPriceLvl17
        scCommand.Parameters(22).Value = m_decPriceLvl18
        scCommand.Parameters(23).Value = m_decPriceLvl19
        scCommand.Parameters(24).Value = m_decPriceLvl20
        scCommand.Parameters(25).Value = m_blnProductInactive
        scCommand.Parameters(26).Value = m_blnProductWeightBased
        scCommand.Parameters(27).Value = m_lngProductEANBarcode
        scCommand.Parameters(28).Value = m_strCyhperType
        scCommand.Parameters(29).Value = If(m_shtCompanyTypeID.HasValue, m_shtCompanyTypeID.Value, DBNull.Value)
        scCommand.Parameters(30).Value = m_strProductAccountingCode
        scCommand.Parameters(31).Value = If(m_blnProductTax.HasValue, m_blnProductTax.Value, DBNull.Value)
        scCommand.Parameters(32).Value = If(m_intProductLocationID.HasValue, m_intProductLocationID.Value, DBNull.Value)
        scCommand.Parameters(33).Value = If(m_decProductWeight.HasValue, m_decProductWeight.Value, DBNull.Value)
        ' CObj makes both operands Object so the two-argument If can coalesce. A Nothing string
        ' becomes DBNull.Value, but an empty string "" is not Nothing and is passed through as an
        ' empty string, not NULL. The same rule applies to every CObj line below.
        scCommand.Parameters(34).Value = If(CObj(m_strProductTypeOrder), DBNull.Value)
        scCommand.Parameters(35).Value = If(m_shtSpecieCode.HasValue, m_shtSpecieCode.Value, DBNull.Value)
        scCommand.Parameters(36).Value = If(m_intProductAreaID.HasValue, m_intProductAreaID.Value, DBNull.Value)
        scCommand.Parameters(37).Value = If(m_intProductGroupID.HasValue, m_intProductGroupID.Value, DBNull.Value)
        scCommand.Parameters(38).Value = If(m_decProductCost.HasValue, m_decProductCost.Value, DBNull.Value)
        scCommand.Parameters(39).Value = If(m_blnProductOrderWarn.HasValue, m_blnProductOrderWarn.Value, DBNull.Value)
        scCommand.Parameters(40).Value = If(CObj(m_strProductCustomText1), DBNull.Value)
        scCommand.Parameters(41).Value = If(CObj(m_strProductCustomText2), DBNull.Value)
        scCommand.Parameters(42).Value = If(CObj(m_strProductCustomerCode), DBNull.Value)
        scCommand.Parameters(43).Value = If(m_blnProductIsSynch.HasValue, m_blnProductIsSynch.Value, DBNull.Value)
        scCommand.Parameters(44).Value = If(m_intPackSizeID.HasValue, m_intPackSizeID.Value, DBNull.Value)
        ' The three last-sync fields follow the same Nullable rule: a missing value is stored as
        ' NULL, not as any placeholder date.
        scCommand.Parameters(45).Value = If(m_dProductLastSyncBL.HasValue, m_dProductLastSyncBL.Value, DBNull.Value)
        scCommand.Parameters(46).Value = If(m_dProductLastSyncBN.HasValue, m_dProductLastSyncBN.Value, DBNull.Value)
        scCommand.Parameters(47).Value = If(m_dProductLastSyncFS.HasValue, m_dProductLastSyncFS.Value, DBNull.Value)
        scCommand.Parameters(48).Value = If(CObj(m_strProductBrandName), DBNull.Value)
        scCommand.Parameters(49).Value = If(m_intUnitOfMeasureID.HasValue, m_intUnitOfMeasureID.Value, DBNull.Value)
        scCommand.Parameters(50).Value = If(m_decProductCurrentQTY.HasValue, m_decProductCurrentQTY.Value, DBNull.Value)
        scCommand.Parameters(51).Value = If(m_decProductCurrentWeight.HasValue, m_decProductCurrentWeight.Value, DBNull.Value)
        ' Price levels 21 to 30 fill indexes 52 to 61 in order, so level N sits at index N + 31.
        ' For example, level 25 is at index 56.
        scCommand.Parameters(52).Value = If(m_decPriceLvl21.HasValue, m_decPriceLvl21.Value, DBNull.Value)
        scCommand.Parameters(53).Value = If(m_decPriceLvl22.HasValue, m_decPriceLvl22.Value, DBNull.Value)
        scCommand.Parameters(54).Value = If(m_decPriceLvl23.HasValue, m_decPriceLvl23.Value, DBNull.Value)
        scCommand.Parameters(55).Value = If(m_decPriceLvl24.HasValue, m_decPriceLvl24.Value, DBNull.Value)
        scCommand.Parameters(56).Value = If(m_decPriceLvl25.HasValue, m_decPriceLvl25.Value, DBNull.Value)
        scCommand.Parameters(57).Value = If(m_decPriceLvl26.HasValue, m_decPriceLvl26.Value, DBNull.Value)
        scCommand.Parameters(58).Value = If(m_decPriceLvl27.HasValue, m_decPriceLvl27.Value, DBNull.Value)
        scCommand.Parameters(59).Value = If(m_decPriceLvl28.HasValue, m_decPriceLvl28.Value, DBNull.Value)
        scCommand.Parameters(60).Value = If(m_decPriceLvl29.HasValue, m_decPriceLvl29.Value, DBNull.Value)
        scCommand.Parameters(61).Value = If(m_decPriceLvl30.HasValue, m_decPriceLvl30.Value, DBNull.Value)
        scCommand.Parameters(62).Value = If(CObj(m_strProductCustomText3), DBNull.Value)
        scCommand.Parameters(63).Value = If(CObj(m_strProductCustomText4), DBNull.Value)
        scCommand.Parameters(64).Value = If(CObj(m_strProductCustomText5), DBNull.Value)
        scCommand.Parameters(65).Value = If(CObj(m_strProductReplacementCode1), DBNull.Value)
        scCommand.Parameters(66).Value = If(CObj(m_strProductReplacementCode2), DBNull.Value)
        scCommand.Parameters(67).Value = If(m_decProductMinPrice.HasValue, m_decProductMinPrice.Value, DBNull.Value)
        scCommand.Parameters(68).Value = If(CObj(m_strProductGLCode), DBNull.Value)
        ' This Nullable field is checked with HasValue like the others, so an unset category is
        ' sent as NULL.
        scCommand.Parameters(69).Value = If(m_gProductCategoryID.HasValue, m_gProductCategoryID.Value, DBNull.Value)
        scCommand.Parameters(70).Value = If(m_decProductFeightCost.HasValue, m_decProductFeightCost.Value, DBNull.Value)
        scCommand.Parameters(71).Value = If(m_blnProductExcludeOrderSearch.HasValue, m_blnProductExcludeOrderSearch.Value, DBNull.Value)
        scCommand.Parameters(72).Value = If(m_decProductAveWeight.HasValue, m_decProductAveWeight.Value, DBNull.Value)
        scCommand.Parameters(73).Value = If(m_blnIsEnableCarton.HasValue, m_blnIsEnableCarton.Value, DBNull.Value)
        scCommand.Parameters(74).Value = If(m_blnProductMarkProduction.HasValue, m_blnProductMarkProduction.Value, DBNull.Value)
        scCommand.Parameters(75).Value = If(m_decProductOnCost.HasValue, m_decProductOnCost.Value, DBNull.Value)
        scCommand.Parameters(76).Value = If(m_blnProductOnHold.HasValue, m_blnProductOnHold.Value, DBNull.Value)
        ' This is the highest index used, so a new column appended to the insert would take index
        ' 78 and would need its own line after this one.
        scCommand.Parameters(77).Value = If(m_decProductMaxPrice.HasValue, m_decProductMaxPrice.Value, DBNull.Value)
    End Sub

#End Region


End Class

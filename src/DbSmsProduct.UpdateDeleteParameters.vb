' Copies a product record's fields into the parameters of a SqlCommand, one method for an update
' and one for a delete. Parameters are addressed only by position, so the command must already
' hold its parameters in exactly the order used here, with the product ID first in both layouts.
' Fields at positions 0 through 29, and the accounting code at 31, are assigned as they are; every
' other position maps an empty nullable value or a Nothing string to DBNull.Value, so the database
' receives NULL. Neither method opens a connection or executes the command.
#Region " Imports "

Imports System.ComponentModel
Imports System.Data.SqlClient

#End Region

Partial Friend Class DbSmsProduct
    Implements INotifyPropertyChanged

#Region " Variables Local "

#End Region


#Region " Methods Protected "

    ''' <summary>
    ''' Fills positions 0 through 78, so the command must already contain at least 79 parameters, or
    ''' indexing past the end throws; adding a column means adding a parameter in the same position
    ''' on both sides.
    ''' </summary>
    Protected Sub SetParamsUpdate(ByVal scCommand As SqlCommand)

        ' The key sits at position 0, the same slot SetParamsDelete fills, so a command's
        ' parameter list must start with the ID.
        scCommand.Parameters(0).Value = m_intProductID
        scCommand.Parameters(1).Value = m_strProductPLUCode
        scCommand.Parameters(2).Value = m_intProductTypeID
        scCommand.Parameters(3).Value = m_strProductDescription
        scCommand.Parameters(4).Value = m_intProductPackagingID
        ' The base price and price levels 1 to 20 occupy positions 5 through 25 and are written as
        ' they are, unlike levels 21 to 30 further down, which can become NULL.
        scCommand.Parameters(5).Value = m_decProductPrice
        scCommand.Parameters(6).Value = m_decPriceLvl1
        scCommand.Parameters(7).Value = m_decPriceLvl2
        scCommand.Parameters(8).Value = m_decPriceLvl3
        scCommand.Parameters(9).Value = m_decPriceLvl4
        scCommand.Parameters(10).Value = m_decPriceLvl5
        scCommand.Parameters(11).Value = m_decPriceLvl6
        scCommand.Parameters(12).Value = m_decPriceLvl7
        scCommand.Parameters(13).Value = m_decPriceLvl8
        scCommand.Parameters(14).Value = m_decPriceLvl9
        scCommand.Parameters(15).Value = m_decPriceLvl10
        scCommand.Parameters(16).Value = m_decPriceLvl11
        scCommand.Parameters(17).Value = m_decPriceLvl12
        scCommand.Parameters(18).Value = m_decPriceLvl13
        scCommand.Parameters(19).Value = m_decPriceLvl14
        scCommand.Parameters(20).Value = m_decPriceLvl15
        scCommand.Parameters(21).Value = m_decPriceLvl16
        scCommand.Parameters(22).Value = m_decPriceLvl17
        scCommand.Parameters(23).Value = m_decPriceLvl18
        scCommand.Parameters(24).Value = m_decPriceLvl19
        scCommand.Parameters(25).Value = m_decPriceLvl20
        ' The inactive and weight-based flags, the EAN barcode and the type string at positions 26
        ' to 29 are assigned directly, without the DBNull mapping used from position 30 on.
        scCommand.Parameters(26).Value = m_blnProductInactive
        scCommand.Parameters(27).Value = m_blnProductWeightBased
        scCommand.Parameters(28).Value = m_lngProductEANBarcode
        scCommand.Parameters(29).Value = m_strCyhperType
        ' CObj gives both branches of If the type Object, so a boxed Short and DBNull.Value can
        ' share one expression; for example, an empty company type becomes DBNull.Value and a
        ' value of 3 is sent as a boxed 3.
        scCommand.Parameters(30).Value = If(m_shtCompanyTypeID.HasValue, CObj(m_shtCompanyTypeID.Value), DBNull.Value)
        ' Unlike its neighbours, the accounting code string goes in as it is, with no Nothing
        ' check.
        scCommand.Parameters(31).Value = m_strProductAccountingCode
        scCommand.Parameters(32).Value = If(m_blnProductTax.HasValue, CObj(m_blnProductTax.Value), DBNull.Value)
        scCommand.Parameters(33).Value = If(m_intProductLocationID.HasValue, CObj(m_intProductLocationID.Value), DBNull.Value)
        scCommand.Parameters(34).Value = If(m_decProductWeight.HasValue, CObj(m_decProductWeight.Value), DBNull.Value)
        ' Reference-type strings are tested with Is Nothing instead of HasValue; both branches
        ' need CObj because a String and DBNull have no common type other than Object.
        scCommand.Parameters(35).Value = If(m_strProductTypeOrder Is Nothing, CObj(DBNull.Value), CObj(m_strProductTypeOrder))
        scCommand.Parameters(36).Value = If(m_shtSpecieCode.HasValue, CObj(m_shtSpecieCode.Value), DBNull.Value)
        scCommand.Parameters(37).Value = If(m_intProductAreaID.HasValue, CObj(m_intProductAreaID.Value), DBNull.Value)
        scCommand.Parameters(38).Value = If(m_intProductGroupID.HasValue, CObj(m_intProductGroupID.Value), DBNull.Value)
        scCommand.Parameters(39).Value = If(m_decProductCost.HasValue, CObj(m_decProductCost.Value), DBNull.Value)
        scCommand.Parameters(40).Value = If(m_blnProductOrderWarn.HasValue, CObj(m_blnProductOrderWarn.Value), DBNull.Value)
        scCommand.Parameters(41).Value = If(m_strProductCustomText1 Is Nothing, CObj(DBNull.Value), CObj(m_strProductCustomText1))
        scCommand.Parameters(42).Value = If(m_strProductCustomText2 Is Nothing, CObj(DBNull.Value), CObj(m_strProductCustomText2))
        scCommand.Parameters(43).Value = If(m_strProductCustomerCode Is Nothing, CObj(DBNull.Value), CObj(m_strProductCustomerCode))
        scCommand.Parameters(44).Value = If(m_blnProductIsSynch.HasValue, CObj(m_blnProductIsSynch.Value), DBNull.Value)
        scCommand.Parameters(45).Value = If(m_intPackSizeID.HasValue, CObj(m_intPackSizeID.Value), DBNull.Value)
        ' The three last-sync dates follow the same pattern, so an unset date is written as SQL
        ' NULL rather than a default date value.
        scCommand.Parameters(46).Value = If(m_dProductLastSyncBL.HasValue, CObj(m_dProductLastSyncBL.Value), DBNull.Value)
        scCommand.Parameters(47).Value = If(m_dProductLastSyncBN.HasValue, CObj(m_dProductLastSyncBN.Value), DBNull.Value)
        scCommand.Parameters(48).Value = If(m_dProductLastSyncFS.HasValue, CObj(m_dProductLastSyncFS.Value), DBNull.Value)
        scCommand.Parameters(49).Value = If(m_strProductBrandName Is Nothing, CObj(DBNull.Value), CObj(m_strProductBrandName))
        scCommand.Parameters(50).Value = If(m_intUnitOfMeasureID.HasValue, CObj(m_intUnitOfMeasureID.Value), DBNull.Value)
        scCommand.Parameters(51).Value = If(m_decProductCurrentQTY.HasValue, CObj(m_decProductCurrentQTY.Value), DBNull.Value)
        scCommand.Parameters(52).Value = If(m_decProductCurrentWeight.HasValue, CObj(m_decProductCurrentWeight.Value), DBNull.Value)
        ' Price levels 21 to 30 are nullable and land at positions 53 to 62, so level 21 goes to
        ' 53 and level 30 to 62.
        scCommand.Parameters(53).Value = If(m_decPriceLvl21.HasValue, CObj(m_decPriceLvl21.Value), DBNull.Value)
        scCommand.Parameters(54).Value = If(m_decPriceLvl22.HasValue, CObj(m_decPriceLvl22.Value), DBNull.Value)
        scCommand.Parameters(55).Value = If(m_decPriceLvl23.HasValue, CObj(m_decPriceLvl23.Value), DBNull.Value)
        scCommand.Parameters(56).Value = If(m_decPriceLvl24.HasValue, CObj(m_decPriceLvl24.Value), DBNull.Value)
        scCommand.Parameters(57).Value = If(m_decPriceLvl25.HasValue, CObj(m_decPriceLvl25.Value), DBNull.Value)
        scCommand.Parameters(58).Value = If(m_decPriceLvl26.HasValue, CObj(m_decPriceLvl26.Value), DBNull.Value)
        scCommand.Parameters(59).Value = If(m_decPriceLvl27.HasValue, CObj(m_decPriceLvl27.Value), DBNull.Value)
        scCommand.Parameters(60).Value = If(m_decPriceLvl28.HasValue, CObj(m_decPriceLvl28.Value), DBNull.Value)
        scCommand.Parameters(61).Value = If(m_decPriceLvl29.HasValue, CObj(m_decPriceLvl29.Value), DBNull.Value)
        scCommand.Parameters(62).Value = If(m_decPriceLvl30.HasValue, CObj(m_decPriceLvl30.Value), DBNull.Value)
        ' Custom texts 3 to 5 sit at positions 63 to 65, away from custom texts 1 and 2 at 41 and
        ' 42, so position, not name, decides where each one goes.
        scCommand.Parameters(63).Value = If(m_strProductCustomText3 Is Nothing, CObj(DBNull.Value), CObj(m_strProductCustomText3))
        scCommand.Parameters(64).Value = If(m_strProductCustomText4 Is Nothing, CObj(DBNull.Value), CObj(m_strProductCustomText4))
        scCommand.Parameters(65).Value = If(m_strProductCustomText5 Is Nothing, CObj(DBNull.Value), CObj(m_strProductCustomText5))
        scCommand.Parameters(66).Value = If(m_strProductReplacementCode1 Is Nothing, CObj(DBNull.Value), CObj(m_strProductReplacementCode1))
        scCommand.Parameters(67).Value = If(m_strProductReplacementCode2 Is Nothing, CObj(DBNull.Value), CObj(m_strProductReplacementCode2))
        scCommand.Parameters(68).Value = If(m_decProductMinPrice.HasValue, CObj(m_decProductMinPrice.Value), DBNull.Value)
        scCommand.Parameters(69).Value = If(m_strProductGLCode Is Nothing, CObj(DBNull.Value), CObj(m_strProductGLCode))
        ' The category ID is a nullable value, so it uses HasValue like the numeric fields.
        scCommand.Parameters(70).Value = If(m_gProductCategoryID.HasValue, CObj(m_gProductCategoryID.Value), DBNull.Value)
        scCommand.Parameters(71).Value = If(m_decProductFeightCost.HasValue, CObj(m_decProductFeightCost.Value), DBNull.Value)
        scCommand.Parameters(72).Value = If(m_blnProductExcludeOrderSearch.HasValue, CObj(m_blnProductExcludeOrderSearch.Value), DBNull.Value)
        scCommand.Parameters(73).Value = If(m_decProductAveWeight.HasValue, CObj(m_decProductAveWeight.Value), DBNull.Value)
        scCommand.Parameters(74).Value = If(m_blnIsEnableCarton.HasValue, CObj(m_blnIsEnableCarton.Value), DBNull.Value)
        scCommand.Parameters(75).Value = If(m_blnProductMarkProduction.HasValue, CObj(m_blnProductMarkProduction.Value), DBNull.Value)
        scCommand.Parameters(76).Value = If(m_decProductOnCost.HasValue, CObj(m_decProductOnCost.Value), DBNull.Value)
        scCommand.Parameters(77).Value = If(m_blnProductOnHold.HasValue, CObj(m_blnProductOnHold.Value), DBNull.Value)
        ' Position 78 is the last one set; a command with more parameters keeps whatever values
        ' its extra parameters already hold.
        scCommand.Parameters(78).Value = If(m_decProductMaxPrice.HasValue, CObj(m_decProductMaxPrice.Value), DBNull.Value)

    End Sub
    ''' <summary>
    ''' Sets only position 0, so the delete command needs just the product ID as its first
    ''' parameter; its layout is independent of the update command's.
    ''' </summary>
    Protected Sub SetParamsDelete(ByVal scCommand As SqlCommand)

        ' The ID is assigned as it is, with no DBNull mapping.
        scCommand.Parameters(0).Value = m_intProductID

    End Sub

#End Region

End Class

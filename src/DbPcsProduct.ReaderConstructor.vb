' Builds a product from one row of a SQL Server data reader. It reads every column by ordinal
' position, from 0 through 106, and stores each value straight into its backing field. Option
' Strict Off lets the Object returned by the reader's indexer convert implicitly on assignment,
' and the unchecked lines and the string lines rely on that. Columns that may be NULL go through
' an IsDBNull test and become Nothing, while the rest are taken as they come. Because positions
' are fixed, the select list that feeds the reader must keep exactly this column order.
Option Strict Off

Partial Friend Class DbPcsProduct
Implements ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' The reader must already sit on a row after a successful Read, and the constructor neither
    ''' advances nor closes it. Protected limits construction to this class and its subclasses.
    ''' Fields are set directly rather than through properties, so nothing in this constructor
    ''' raises PropertyChanged.
    ''' </summary>
    Protected Sub New(drReader As SqlClient.SqlDataReader)

        'Populate fields
        m_strfldProductCode = drReader(0) 'code
        m_lngfldProductEANBarcode = drReader(1) 'ean
        m_strfldProductGeneralStatement = drReader(2) 'desc1
        m_strfldProductDescription = drReader(3) 'desc2
        ' CType(Nothing, Decimal?) gives the If operator a nullable result type. With a plain
        ' Nothing the result type would be Decimal, and a NULL fixed weight would yield 0 instead
        ' of Nothing. A stored 2.500 comes through CDec as 2.500D.
        m_decfldProductFixWeight = If(drReader.IsDBNull(4), CType(Nothing, Decimal?), CDec(drReader(4))) 'fixw
        m_decfldProductMinWeight = If(drReader.IsDBNull(5), CType(Nothing, Decimal?), CDec(drReader(5))) 'minw
        m_decfldProductMaxWeight = If(drReader.IsDBNull(6), CType(Nothing, Decimal?), CDec(drReader(6))) 'maxw
        ' CShort raises an OverflowException when the stored number lies outside -32768 to 32767,
        ' so a value of 40000 would stop construction.
        m_shtfldProductMSAGrade = If(drReader.IsDBNull(7), CType(Nothing, Short?), CShort(drReader(7))) 'msa
        ' String columns need no nullable cast. If with Nothing and an Object yields Object, so a
        ' NULL gives Nothing and any other value is converted when it is stored.
        m_strfldProductHungStyle = If(drReader.IsDBNull(8), Nothing, drReader(8)) 'hung
        ' The grade ID columns 9 to 14 are read without a NULL test and assigned as they come from
        ' the reader.
        m_lngfldMSAGrillGradeID = drReader(9)
        m_lngfldMSACornGradeID = drReader(10)
        m_lngfldMSARoastGradeID = drReader(11)
        m_lngfldMSAStirFryGradeID = drReader(12)
        m_lngfldMSASlowCookGradeID = drReader(13)
        m_lngfldMSAThinSliceGradeID = drReader(14)
        ' Columns 15, 16 and 18 are also unchecked, so a NULL in them reaches the field as
        ' DBNull.Value.
        m_blnfldProductActive = drReader(15) 'active
        m_blnfldProductEnterPieces = drReader(16) 'cpcs
        m_decfldProductPrice = If(drReader.IsDBNull(17), CType(Nothing, Decimal?), CDec(drReader(17))) 'price1
        m_blnfldProductUseExpiry = drReader(18) 'useexpiry
        m_decfldProductTareWeight = If(drReader.IsDBNull(19), CType(Nothing, Decimal?), CDec(drReader(19))) 'tareweight
        ' CInt rounds to the nearest even integer and overflows beyond Integer range, so a stored
        ' 2.5 would become 2.
        m_intfldProductTypeID = If(drReader.IsDBNull(20), CType(Nothing, Integer?), CInt(drReader(20))) 'prodtypeID
        ' CBool turns a bit into a Boolean, and a NULL stays Nothing rather than False, which
        ' leaves these flags three states.
        m_blnfldProductTax = If(drReader.IsDBNull(21), CType(Nothing, Boolean?), CBool(drReader(21))) 'ProdTax
        m_blnfldProductWeightBase = If(drReader.IsDBNull(22), CType(Nothing, Boolean?), CBool(drReader(22))) 'ProdWBase
        m_shtfldSpecieCode = If(drReader.IsDBNull(23), CType(Nothing, Short?), CShort(drReader(23))) 'ProdSpecie
        m_strfldProductPackage = If(drReader.IsDBNull(24), Nothing, drReader(24)) 'cpack
        m_strfldProductGrade = If(drReader.IsDBNull(25), Nothing, drReader(25)) 'cgrade
        m_strfldProductAccountingCode = If(drReader.IsDBNull(26), Nothing, drReader(26)) 'caccount


        m_decfldProductMinLevel = If(drReader.IsDBNull(27), CType(Nothing, Decimal?), CDec(drReader(27))) 'minlevel
        m_decfldProductValue = If(drReader.IsDBNull(28), CType(Nothing, Decimal?), CDec(drReader(28)))
        m_decfldProductLevel = If(drReader.IsDBNull(29), CType(Nothing, Decimal?), CDec(drReader(29)))
        m_intfldProductPieces = If(drReader.IsDBNull(30), CType(Nothing, Integer?), CInt(drReader(30)))
        m_decfldProductMinLevel2 = If(drReader.IsDBNull(31), CType(Nothing, Decimal?), CDec(drReader(31)))
        m_decfldProductMaxLevel = If(drReader.IsDBNull(32), CType(Nothing, Decimal?), CDec(drReader(32)))
        m_strfldProductLevelDays = If(drReader.IsDBNull(33), Nothing, drReader(33))
        m_strfldProductLevelDays2 = If(drReader.IsDBNull(34), Nothing, drReader(34))
        ' CDate converts a datetime column. A NULL last-print time becomes Nothing, so an unset
        ' time stays distinct from every real Date, including Date.MinValue.
        m_dfldProductLastPrint = If(drReader.IsDBNull(35), CType(Nothing, Date?), CDate(drReader(35)))
        m_blnfldProductTriger = If(drReader.IsDBNull(36), CType(Nothing, Boolean?), CBool(drReader(36)))
        m_dfldProductLastWarning = If(drReader.IsDBNull(37), CType(Nothing, Date?), CDate(drReader(37)))
        m_decfldProductMaxLevel2 = If(drReader.IsDBNull(38), CType(Nothing, Decimal?), CDec(drReader(38)))
        m_decfldProductLevelWeight = If(drReader.IsDBNull(39), CType(Nothing, Decimal?), CDec(drReader(39))) 'Weight
        m_blnfldProductCounter = If(drReader.IsDBNull(40), CType(Nothing, Boolean?), CBool(drReader(40)))
        m_intfldProductShelfSize = If(drReader.IsDBNull(41), CType(Nothing, Integer?), CInt(drReader(41)))
        m_intfldProductPicked = If(drReader.IsDBNull(42), CType(Nothing, Integer?), CInt(drReader(42)))
        ' CLng accepts int or bigint values alike, and a NULL location becomes Nothing.
        m_lngfldProductLocationID = If(drReader.IsDBNull(43), CType(Nothing, Long?), CLng(drReader(43))) 'LocationID
        m_strfldProductCustCode = If(drReader.IsDBNull(44), Nothing, drReader(44)) 'CustCode
        m_blnfldProductNonInventory = If(drReader.IsDBNull(45), CType(Nothing, Boolean?), CBool(drReader(45))) 'NonInventory
        m_decfldProductPackets = If(drReader.IsDBNull(46), CType(Nothing, Decimal?), CDec(drReader(46))) 'Packets
        m_decfldProductPacked = If(drReader.IsDBNull(47), CType(Nothing, Decimal?), CDec(drReader(47))) 'Packed
        m_decfldProductPackedWeight = If(drReader.IsDBNull(48), CType(Nothing, Decimal?), CDec(drReader(48))) 'PackedWeight
        m_strfldProductNutritionAllergens = If(drReader.IsDBNull(49), Nothing, drReader(49))
        m_strfldProductNutritionIngredients = If(drReader.IsDBNull(50), Nothing, drReader(50))
        m_decfldProductNutritionPotassium = If(drReader.IsDBNull(51), CType(Nothing, Decimal?), CDec(drReader(51)))
        m_decfldProductNutritionSodium = If(drReader.IsDBNull(52), CType(Nothing, Decimal?), CDec(drReader(52)))
        m_decfldProductNutritionSugars = If(drReader.IsDBNull(53), CType(Nothing, Decimal?), CDec(drReader(53)))
        m_decfldProductNutritionCarbTotal = If(drReader.IsDBNull(54), CType(Nothing, Decimal?), CDec(drReader(54)))
        m_decfldProductNutritionFat = If(drReader.IsDBNull(55), CType(Nothing, Decimal?), CDec(drReader(55)))
        m_decfldProductNutritionFatTotal = If(drReader.IsDBNull(56), CType(Nothing, Decimal?), CDec(drReader(56)))
        m_decfldProductNutritionProtein = If(drReader.IsDBNull(57), CType(Nothing, Decimal?), CDec(drReader(57)))
        m_decfldProductNutritionEnergy = If(drReader.IsDBNull(58), CType(Nothing, Decimal?), CDec(drReader(58)))
        m_decfldProductNutritionSize = If(drReader.IsDBNull(59), CType(Nothing, Decimal?), CDec(drReader(59)))
        m_decfldProductNutritionServes = If(drReader.IsDBNull(60), CType(Nothing, Decimal?), CDec(drReader(60)))
        m_lngfldProductCategoryID = If(drReader.IsDBNull(61), CType(Nothing, Long?), CLng(drReader(61)))
        m_strfldProductCustom1 = If(drReader.IsDBNull(62), Nothing, drReader(62))
        m_strfldProductCustom2 = If(drReader.IsDBNull(63), Nothing, drReader(63))
        m_strfldProductCustom3 = If(drReader.IsDBNull(64), Nothing, drReader(64))
        m_strfldProductCustomText1 = If(drReader.IsDBNull(65), Nothing, drReader(65))
        m_strfldProductCustomText2 = If(drReader.IsDBNull(66), Nothing, drReader(66))
        m_strfldProductRetailReadyPackage = If(drReader.IsDBNull(67), Nothing, drReader(67))
        m_decfldPriceRetailCost = If(drReader.IsDBNull(68), CType(Nothing, Decimal?), CDec(drReader(68)))
        m_decfldPriceRetailPrice1 = If(drReader.IsDBNull(69), CType(Nothing, Decimal?), CDec(drReader(69)))
        m_decfldPriceRetailPrice2 = If(drReader.IsDBNull(70), CType(Nothing, Decimal?), CDec(drReader(70)))
        m_decfldPriceRetailPrice3 = If(drReader.IsDBNull(71), CType(Nothing, Decimal?), CDec(drReader(71)))
        m_decfldPriceRetailPrice4 = If(drReader.IsDBNull(72), CType(Nothing, Decimal?), CDec(drReader(72)))
        m_decfldPriceRetailPrice5 = If(drReader.IsDBNull(73), CType(Nothing, Decimal?), CDec(drReader(73)))
        m_decfldPriceRetailPrice6 = If(drReader.IsDBNull(74), CType(Nothing, Decimal?), CDec(drReader(74)))
        m_strfldProductRetailReadyDescription = If(drReader.IsDBNull(75), Nothing, drReader(75))
        m_intfldProductPickedTarget = If(drReader.IsDBNull(76), CType(Nothing, Integer?), CInt(drReader(76)))
        m_decfldProductPickedTargetWeight = If(drReader.IsDBNull(77), CType(Nothing, Decimal?), CDec(drReader(77)))
        m_decfldProductRetailReadyFixWeight = If(drReader.IsDBNull(78), CType(Nothing, Decimal?), CDec(drReader(78)))
        m_blnfldProductPiecesDependent = If(drReader.IsDBNull(79), CType(Nothing, Boolean?), CBool(drReader(79)))  'PickPcsDependent
        m_decfldPriceRetailPrice7 = If(drReader.IsDBNull(80), CType(Nothing, Decimal?), CDec(drReader(80))) 'Price7
        m_decfldPriceRetailPrice8 = If(drReader.IsDBNull(81), CType(Nothing, Decimal?), CDec(drReader(81))) 'Price8
        m_decfldPriceRetailPrice9 = If(drReader.IsDBNull(82), CType(Nothing, Decimal?), CDec(drReader(82))) 'Price9
        m_decfldPriceRetailPrice10 = If(drReader.IsDBNull(83), CType(Nothing, Decimal?), CDec(drReader(83))) 'Price10
        m_blnfldProductHideReplenishment = If(drReader.IsDBNull(84), CType(Nothing, Boolean?), CBool(drReader(84)))
        m_intfldProductWarningDays = If(drReader.IsDBNull(85), CType(Nothing, Integer?), CInt(drReader(85)))
        ' Like the grade IDs at columns 9 to 14, columns 86 and 87 are read without a NULL test
        ' and pass DBNull.Value through on NULL.
        m_lngfldMSAShabuShabuGradeID = drReader(86) 'MSAShabuShabuGradeID
        m_lngfldMSAYakinikuGradeID = drReader(87) 'MSAYakinikuGradeID
        m_blnfldProductFrozen = If(drReader.IsDBNull(88), CType(Nothing, Boolean?), CBool(drReader(88)))
        m_blnfldProductExport = If(drReader.IsDBNull(89), CType(Nothing, Boolean?), CBool(drReader(89)))
        m_strfldProductCustom4 = If(drReader.IsDBNull(90), Nothing, drReader(90))
        m_strfldProductCustom5 = If(drReader.IsDBNull(91), Nothing, drReader(91))
        m_blnProductIsSynch = If(drReader.IsDBNull(92), CType(Nothing, Boolean?), CBool(drReader(92)))
        m_strProductLabel = If(drReader.IsDBNull(93), Nothing, drReader(93))
        m_decProductPrice2 = If(drReader.IsDBNull(94), CType(Nothing, Decimal?), CDec(drReader(94)))
        m_strProductPosForeColor = If(drReader.IsDBNull(95), Nothing, drReader(95))
        m_strProductPosBackColor = If(drReader.IsDBNull(96), Nothing, drReader(96))
        m_intProductPosSortOrder = If(drReader.IsDBNull(97), CType(Nothing, Integer?), CInt(drReader(97)))
        m_decProductMinPrice = If(drReader.IsDBNull(98), CType(Nothing, Decimal?), CDec(drReader(98)))
        ' Column 99 is likewise taken unchecked, unlike the nullable flag columns on either side
        ' of it.
        m_blnPosAllowDiscount = drReader(99)
        m_blnIgnoreVariableMeasure = If(drReader.IsDBNull(100), CType(Nothing, Boolean?), CBool(drReader(100)))
        m_strProductGLCode = If(drReader.IsDBNull(101), Nothing, drReader(101))
        ' Columns 102 to 105 are grade IDs read as Integer? through CInt. Here a NULL becomes
        ' Nothing, unlike the grade IDs at columns 9 to 14 and 86 to 87.
        m_intfldMSARoastCombiOvenGradeID = If(drReader.IsDBNull(102), CType(Nothing, Integer?), CInt(drReader(102)))
        m_intfldMSASousVideDicedGradeID = If(drReader.IsDBNull(103), CType(Nothing, Integer?), CInt(drReader(103)))
        m_intfldMSARoastCold2GradeID = If(drReader.IsDBNull(104), CType(Nothing, Integer?), CInt(drReader(104)))
        m_intfldMSARoastCold10GradeID = If(drReader.IsDBNull(105), CType(Nothing, Integer?), CInt(drReader(105)))
        ' Column 106 is the last ordinal read. A reader with fewer columns throws
        ' IndexOutOfRangeException here or earlier, and any extra trailing columns are ignored.
        m_dfldModifiedDate = If(drReader.IsDBNull(106), CType(Nothing, Date?), CDate(drReader(106)))

    End Sub

End Class

' Builds one product object from the current row of a SQL Server data reader by copying each
' column into its backing field. The caller passes an Ordinals object that gives the position of
' each column in the result set, or a negative value when the query did not select that column.
' Because of this, one constructor serves queries that return any subset of the product columns.
' Values are read by position and converted with VB CType before they are stored. Columns treated
' as nullable are checked with IsDBNull first, and the others are cast straight away, so they must
' never be NULL when selected.
Imports System.Data.SqlClient

Partial Friend Class DbPcsProduct
    Implements ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Precondition: drReader must already be on a row, meaning Read has returned True, or Item
    ''' throws. oOrdinals must describe this same reader's result set. A position taken from another
    ''' query would read the wrong column and then either fail the cast or store a mismatched value.
    ''' Every assignment goes to an m_ field directly, so no property setter runs and nothing in
    ''' this constructor raises PropertyChanged.
    ''' </summary>
    Public Sub New(drReader As SqlDataReader, oOrdinals As Ordinals)
        ' This is the pattern for required columns: there is no IsDBNull test, so a NULL product
        ' code makes CType throw InvalidCastException and the object is never built. Example: if
        ' the query put the code in column 0, FieldfldProductCode is 0 and Item(0) is read. If the
        ' code column was left out, the ordinal is -1, the guard fails, and m_strfldProductCode
        ' keeps its declared initial value.
        If oOrdinals.FieldfldProductCode > -1 Then Me.m_strfldProductCode = CType(drReader.Item(oOrdinals.FieldfldProductCode), String)
        ' CType from Object to Long goes through the Visual Basic runtime conversion rather than a
        ' plain unbox. An int column and a bigint column both land in this Long field. A value
        ' that cannot be converted throws instead of being truncated.
        If oOrdinals.FieldfldProductEANBarcode > -1 Then Me.m_lngfldProductEANBarcode = CType(drReader.Item(oOrdinals.FieldfldProductEANBarcode), Long)
        If oOrdinals.FieldfldProductGeneralStatement > -1 Then Me.m_strfldProductGeneralStatement = CType(drReader.Item(oOrdinals.FieldfldProductGeneralStatement), String)
        If oOrdinals.FieldfldProductDescription > -1 Then Me.m_strfldProductDescription = CType(drReader.Item(oOrdinals.FieldfldProductDescription), String)
        ' This is the pattern for nullable columns. The explicit CType(Nothing, Decimal?) makes
        ' the If expression's type Decimal?. With a bare Nothing, If would take the type of the
        ' Decimal branch and Nothing would become 0D, so a NULL fixed weight would look exactly
        ' like a real weight of zero. The same cast guards every nullable numeric, Boolean and
        ' Date column below.
        If oOrdinals.FieldfldProductFixWeight > -1 Then Me.m_decfldProductFixWeight = If(drReader.IsDBNull(oOrdinals.FieldfldProductFixWeight), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductFixWeight), Decimal))
        If oOrdinals.FieldfldProductMinWeight > -1 Then Me.m_decfldProductMinWeight = If(drReader.IsDBNull(oOrdinals.FieldfldProductMinWeight), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductMinWeight), Decimal))
        If oOrdinals.FieldfldProductMaxWeight > -1 Then Me.m_decfldProductMaxWeight = If(drReader.IsDBNull(oOrdinals.FieldfldProductMaxWeight), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductMaxWeight), Decimal))
        ' The Short conversion throws OverflowException when the column holds a value outside
        ' -32768 to 32767. For example, 40000 stored in an int column fails here rather than
        ' wrapping. NULL gives Nothing.
        If oOrdinals.FieldfldProductMSAGrade > -1 Then Me.m_shtfldProductMSAGrade = If(drReader.IsDBNull(oOrdinals.FieldfldProductMSAGrade), CType(Nothing, Short?), CType(drReader.Item(oOrdinals.FieldfldProductMSAGrade), Short))
        ' For String columns a bare Nothing is enough, because String is a reference type and If
        ' already has type String. A NULL hung style therefore leaves the field as Nothing, so
        ' callers must test for Nothing before using it.
        If oOrdinals.FieldfldProductHungStyle > -1 Then Me.m_strfldProductHungStyle = If(drReader.IsDBNull(oOrdinals.FieldfldProductHungStyle), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductHungStyle), String))
        ' These grade ID columns, like the two read further down, have no NULL check and go into
        ' Long fields. Whenever one of them is selected, every row must hold a value, or the
        ' constructor throws InvalidCastException.
        If oOrdinals.FieldfldMSAGrillGradeID > -1 Then Me.m_lngfldMSAGrillGradeID = CType(drReader.Item(oOrdinals.FieldfldMSAGrillGradeID), Long)
        If oOrdinals.FieldfldMSACornGradeID > -1 Then Me.m_lngfldMSACornGradeID = CType(drReader.Item(oOrdinals.FieldfldMSACornGradeID), Long)
        If oOrdinals.FieldfldMSARoastGradeID > -1 Then Me.m_lngfldMSARoastGradeID = CType(drReader.Item(oOrdinals.FieldfldMSARoastGradeID), Long)
        If oOrdinals.FieldfldMSAStirFryGradeID > -1 Then Me.m_lngfldMSAStirFryGradeID = CType(drReader.Item(oOrdinals.FieldfldMSAStirFryGradeID), Long)
        If oOrdinals.FieldfldMSASlowCookGradeID > -1 Then Me.m_lngfldMSASlowCookGradeID = CType(drReader.Item(oOrdinals.FieldfldMSASlowCookGradeID), Long)
        If oOrdinals.FieldfldMSAThinSliceGradeID > -1 Then Me.m_lngfldMSAThinSliceGradeID = CType(drReader.Item(oOrdinals.FieldfldMSAThinSliceGradeID), Long)
        ' The active flag is required: a bit column converts straight to Boolean, but a NULL
        ' throws. This differs from the many Boolean? columns below, which keep NULL as Nothing.
        If oOrdinals.FieldfldProductActive > -1 Then Me.m_blnfldProductActive = CType(drReader.Item(oOrdinals.FieldfldProductActive), Boolean)
        If oOrdinals.FieldfldProductEnterPieces > -1 Then Me.m_blnfldProductEnterPieces = CType(drReader.Item(oOrdinals.FieldfldProductEnterPieces), Boolean)
        ' The base price is nullable. A NULL price stays Nothing instead of becoming 0, so callers
        ' can tell an unpriced product from one priced at zero.
        If oOrdinals.FieldfldProductPrice > -1 Then Me.m_decfldProductPrice = If(drReader.IsDBNull(oOrdinals.FieldfldProductPrice), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductPrice), Decimal))
        If oOrdinals.FieldfldProductUseExpiry > -1 Then Me.m_blnfldProductUseExpiry = CType(drReader.Item(oOrdinals.FieldfldProductUseExpiry), Boolean)
        If oOrdinals.FieldfldProductTareWeight > -1 Then Me.m_decfldProductTareWeight = If(drReader.IsDBNull(oOrdinals.FieldfldProductTareWeight), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductTareWeight), Decimal))
        ' An int column converts directly to Int32?. A value from a wider column that exceeds
        ' Int32.MaxValue throws OverflowException rather than being cut down.
        If oOrdinals.FieldfldProductTypeID > -1 Then Me.m_intfldProductTypeID = If(drReader.IsDBNull(oOrdinals.FieldfldProductTypeID), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldfldProductTypeID), Int32))
        ' This field is three-state: NULL stays Nothing, which is different from False. Code that
        ' reads the tax flag must decide how to treat Nothing; for example, If(value, False) maps
        ' it to False.
        If oOrdinals.FieldfldProductTax > -1 Then Me.m_blnfldProductTax = If(drReader.IsDBNull(oOrdinals.FieldfldProductTax), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldfldProductTax), Boolean))
        If oOrdinals.FieldfldProductWeightBase > -1 Then Me.m_blnfldProductWeightBase = If(drReader.IsDBNull(oOrdinals.FieldfldProductWeightBase), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldfldProductWeightBase), Boolean))
        ' The species code is a Short? field, so the same range rule holds as for the MSA grade
        ' above: NULL gives Nothing, and a value outside the Short range throws OverflowException.
        If oOrdinals.FieldfldSpecieCode > -1 Then Me.m_shtfldSpecieCode = If(drReader.IsDBNull(oOrdinals.FieldfldSpecieCode), CType(Nothing, Short?), CType(drReader.Item(oOrdinals.FieldfldSpecieCode), Short))
        If oOrdinals.FieldfldProductPackage > -1 Then Me.m_strfldProductPackage = If(drReader.IsDBNull(oOrdinals.FieldfldProductPackage), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductPackage), String))
        If oOrdinals.FieldfldProductGrade > -1 Then Me.m_strfldProductGrade = If(drReader.IsDBNull(oOrdinals.FieldfldProductGrade), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductGrade), String))
        If oOrdinals.FieldfldProductAccountingCode > -1 Then Me.m_strfldProductAccountingCode = If(drReader.IsDBNull(oOrdinals.FieldfldProductAccountingCode), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductAccountingCode), String))
        ' The stock level, minimum and maximum fields here and below are loaded independently. No
        ' relation between them is checked, so a row whose minimum exceeds its maximum is stored
        ' exactly as read.
        If oOrdinals.FieldfldProductMinLevel > -1 Then Me.m_decfldProductMinLevel = If(drReader.IsDBNull(oOrdinals.FieldfldProductMinLevel), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductMinLevel), Decimal))
        If oOrdinals.FieldfldProductValue > -1 Then Me.m_decfldProductValue = If(drReader.IsDBNull(oOrdinals.FieldfldProductValue), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductValue), Decimal))
        If oOrdinals.FieldfldProductLevel > -1 Then Me.m_decfldProductLevel = If(drReader.IsDBNull(oOrdinals.FieldfldProductLevel), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductLevel), Decimal))
        If oOrdinals.FieldfldProductPieces > -1 Then Me.m_intfldProductPieces = If(drReader.IsDBNull(oOrdinals.FieldfldProductPieces), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldfldProductPieces), Int32))
        If oOrdinals.FieldfldProductMinLevel2 > -1 Then Me.m_decfldProductMinLevel2 = If(drReader.IsDBNull(oOrdinals.FieldfldProductMinLevel2), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductMinLevel2), Decimal))
        If oOrdinals.FieldfldProductMaxLevel > -1 Then Me.m_decfldProductMaxLevel = If(drReader.IsDBNull(oOrdinals.FieldfldProductMaxLevel), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductMaxLevel), Decimal))
        ' The level days columns are kept as raw text. Nothing here parses or validates their
        ' content.
        If oOrdinals.FieldfldProductLevelDays > -1 Then Me.m_strfldProductLevelDays = If(drReader.IsDBNull(oOrdinals.FieldfldProductLevelDays), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductLevelDays), String))
        If oOrdinals.FieldfldProductLevelDays2 > -1 Then Me.m_strfldProductLevelDays2 = If(drReader.IsDBNull(oOrdinals.FieldfldProductLevelDays2), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductLevelDays2), String))
        ' A datetime column comes back as Date. With the explicit Date? cast, a NULL last-print
        ' date stays Nothing. A bare Nothing would instead turn into Date.MinValue and look like a
        ' real date.
        If oOrdinals.FieldfldProductLastPrint > -1 Then Me.m_dfldProductLastPrint = If(drReader.IsDBNull(oOrdinals.FieldfldProductLastPrint), CType(Nothing, Date?), CType(drReader.Item(oOrdinals.FieldfldProductLastPrint), Date))
        If oOrdinals.FieldfldProductTriger > -1 Then Me.m_blnfldProductTriger = If(drReader.IsDBNull(oOrdinals.FieldfldProductTriger), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldfldProductTriger), Boolean))
        If oOrdinals.FieldfldProductLastWarning > -1 Then Me.m_dfldProductLastWarning = If(drReader.IsDBNull(oOrdinals.FieldfldProductLastWarning), CType(Nothing, Date?), CType(drReader.Item(oOrdinals.FieldfldProductLastWarning), Date))
        If oOrdinals.FieldfldProductMaxLevel2 > -1 Then Me.m_decfldProductMaxLevel2 = If(drReader.IsDBNull(oOrdinals.FieldfldProductMaxLevel2), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductMaxLevel2), Decimal))
        If oOrdinals.FieldfldProductLevelWeight > -1 Then Me.m_decfldProductLevelWeight = If(drReader.IsDBNull(oOrdinals.FieldfldProductLevelWeight), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductLevelWeight), Decimal))
        If oOrdinals.FieldfldProductCounter > -1 Then Me.m_blnfldProductCounter = If(drReader.IsDBNull(oOrdinals.FieldfldProductCounter), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldfldProductCounter), Boolean))
        If oOrdinals.FieldfldProductShelfSize > -1 Then Me.m_intfldProductShelfSize = If(drReader.IsDBNull(oOrdinals.FieldfldProductShelfSize), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldfldProductShelfSize), Int32))
        If oOrdinals.FieldfldProductPicked > -1 Then Me.m_intfldProductPicked = If(drReader.IsDBNull(oOrdinals.FieldfldProductPicked), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldfldProductPicked), Int32))
        ' The location ID is read into Long? here, while several other ID columns are required
        ' Long fields. A NULL location therefore leaves Nothing, not 0.
        If oOrdinals.FieldfldProductLocationID > -1 Then Me.m_lngfldProductLocationID = If(drReader.IsDBNull(oOrdinals.FieldfldProductLocationID), CType(Nothing, Long?), CType(drReader.Item(oOrdinals.FieldfldProductLocationID), Long))
        If oOrdinals.FieldfldProductCustCode > -1 Then Me.m_strfldProductCustCode = If(drReader.IsDBNull(oOrdinals.FieldfldProductCustCode), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductCustCode), String))
        If oOrdinals.FieldfldProductNonInventory > -1 Then Me.m_blnfldProductNonInventory = If(drReader.IsDBNull(oOrdinals.FieldfldProductNonInventory), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldfldProductNonInventory), Boolean))
        ' The packets, packed count and packed weight are separate nullable Decimal fields. No
        ' total is derived from them in this constructor.
        If oOrdinals.FieldfldProductPackets > -1 Then Me.m_decfldProductPackets = If(drReader.IsDBNull(oOrdinals.FieldfldProductPackets), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductPackets), Decimal))
        If oOrdinals.FieldfldProductPacked > -1 Then Me.m_decfldProductPacked = If(drReader.IsDBNull(oOrdinals.FieldfldProductPacked), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductPacked), Decimal))
        If oOrdinals.FieldfldProductPackedWeight > -1 Then Me.m_decfldProductPackedWeight = If(drReader.IsDBNull(oOrdinals.FieldfldProductPackedWeight), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductPackedWeight), Decimal))
        ' Allergen and ingredient texts are stored as read. NULL gives Nothing, and any other
        ' content is kept unchanged.
        If oOrdinals.FieldfldProductNutritionAllergens > -1 Then Me.m_strfldProductNutritionAllergens = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionAllergens), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductNutritionAllergens), String))
        If oOrdinals.FieldfldProductNutritionIngredients > -1 Then Me.m_strfldProductNutritionIngredients = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionIngredients), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductNutritionIngredients), String))
        ' Each nutrition figure is read on its own, so a row can have some nutrients set and
        ' others NULL. No figure is derived from or checked against another; for example, FatTotal
        ' is not compared with Fat, and carbohydrates are not compared with sugars.
        If oOrdinals.FieldfldProductNutritionPotassium > -1 Then Me.m_decfldProductNutritionPotassium = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionPotassium), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductNutritionPotassium), Decimal))
        If oOrdinals.FieldfldProductNutritionSodium > -1 Then Me.m_decfldProductNutritionSodium = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionSodium), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductNutritionSodium), Decimal))
        If oOrdinals.FieldfldProductNutritionSugars > -1 Then Me.m_decfldProductNutritionSugars = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionSugars), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductNutritionSugars), Decimal))
        If oOrdinals.FieldfldProductNutritionCarbTotal > -1 Then Me.m_decfldProductNutritionCarbTotal = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionCarbTotal), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductNutritionCarbTotal), Decimal))
        If oOrdinals.FieldfldProductNutritionFat > -1 Then Me.m_decfldProductNutritionFat = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionFat), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductNutritionFat), Decimal))
        If oOrdinals.FieldfldProductNutritionFatTotal > -1 Then Me.m_decfldProductNutritionFatTotal = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionFatTotal), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductNutritionFatTotal), Decimal))
        If oOrdinals.FieldfldProductNutritionProtein > -1 Then Me.m_decfldProductNutritionProtein = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionProtein), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductNutritionProtein), Decimal))
        ' Energy, serving size and serves are plain nullable Decimals. No scaling or unit
        ' conversion happens while loading, so the field holds exactly the column value.
        If oOrdinals.FieldfldProductNutritionEnergy > -1 Then Me.m_decfldProductNutritionEnergy = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionEnergy), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductNutritionEnergy), Decimal))
        If oOrdinals.FieldfldProductNutritionSize > -1 Then Me.m_decfldProductNutritionSize = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionSize), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductNutritionSize), Decimal))
        If oOrdinals.FieldfldProductNutritionServes > -1 Then Me.m_decfldProductNutritionServes = If(drReader.IsDBNull(oOrdinals.FieldfldProductNutritionServes), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductNutritionServes), Decimal))
        ' The category ID is nullable Long. A product with no category gets Nothing, which callers
        ' must handle before any lookup.
        If oOrdinals.FieldfldProductCategoryID > -1 Then Me.m_lngfldProductCategoryID = If(drReader.IsDBNull(oOrdinals.FieldfldProductCategoryID), CType(Nothing, Long?), CType(drReader.Item(oOrdinals.FieldfldProductCategoryID), Long))
        ' The custom text columns all follow the String pattern. Each is independent, and a NULL
        ' in one has no effect on the others.
        If oOrdinals.FieldfldProductCustom1 > -1 Then Me.m_strfldProductCustom1 = If(drReader.IsDBNull(oOrdinals.FieldfldProductCustom1), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductCustom1), String))
        If oOrdinals.FieldfldProductCustom2 > -1 Then Me.m_strfldProductCustom2 = If(drReader.IsDBNull(oOrdinals.FieldfldProductCustom2), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductCustom2), String))
        If oOrdinals.FieldfldProductCustom3 > -1 Then Me.m_strfldProductCustom3 = If(drReader.IsDBNull(oOrdinals.FieldfldProductCustom3), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductCustom3), String))
        If oOrdinals.FieldfldProductCustomText1 > -1 Then Me.m_strfldProductCustomText1 = If(drReader.IsDBNull(oOrdinals.FieldfldProductCustomText1), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductCustomText1), String))
        If oOrdinals.FieldfldProductCustomText2 > -1 Then Me.m_strfldProductCustomText2 = If(drReader.IsDBNull(oOrdinals.FieldfldProductCustomText2), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductCustomText2), String))
        If oOrdinals.FieldfldProductRetailReadyPackage > -1 Then Me.m_strfldProductRetailReadyPackage = If(drReader.IsDBNull(oOrdinals.FieldfldProductRetailReadyPackage), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductRetailReadyPackage), String))
        ' The retail cost and the ten retail price tiers are separate nullable fields with no
        ' ordering or margin rule applied here. Example: cost 5.00 with price tier 1 at 4.00 is
        ' stored without complaint.
        If oOrdinals.FieldfldPriceRetailCost > -1 Then Me.m_decfldPriceRetailCost = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailCost), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailCost), Decimal))
        If oOrdinals.FieldfldPriceRetailPrice1 > -1 Then Me.m_decfldPriceRetailPrice1 = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailPrice1), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailPrice1), Decimal))
        If oOrdinals.FieldfldPriceRetailPrice2 > -1 Then Me.m_decfldPriceRetailPrice2 = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailPrice2), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailPrice2), Decimal))
        If oOrdinals.FieldfldPriceRetailPrice3 > -1 Then Me.m_decfldPriceRetailPrice3 = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailPrice3), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailPrice3), Decimal))
        If oOrdinals.FieldfldPriceRetailPrice4 > -1 Then Me.m_decfldPriceRetailPrice4 = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailPrice4), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailPrice4), Decimal))
        If oOrdinals.FieldfldPriceRetailPrice5 > -1 Then Me.m_decfldPriceRetailPrice5 = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailPrice5), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailPrice5), Decimal))
        If oOrdinals.FieldfldPriceRetailPrice6 > -1 Then Me.m_decfldPriceRetailPrice6 = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailPrice6), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailPrice6), Decimal))
        If oOrdinals.FieldfldProductRetailReadyDescription > -1 Then Me.m_strfldProductRetailReadyDescription = If(drReader.IsDBNull(oOrdinals.FieldfldProductRetailReadyDescription), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductRetailReadyDescription), String))
        ' The picked target count is Int32? and the matching target weight is Decimal?. Either can
        ' be NULL without the other being NULL.
        If oOrdinals.FieldfldProductPickedTarget > -1 Then Me.m_intfldProductPickedTarget = If(drReader.IsDBNull(oOrdinals.FieldfldProductPickedTarget), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldfldProductPickedTarget), Int32))
        If oOrdinals.FieldfldProductPickedTargetWeight > -1 Then Me.m_decfldProductPickedTargetWeight = If(drReader.IsDBNull(oOrdinals.FieldfldProductPickedTargetWeight), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductPickedTargetWeight), Decimal))
        If oOrdinals.FieldfldProductRetailReadyFixWeight > -1 Then Me.m_decfldProductRetailReadyFixWeight = If(drReader.IsDBNull(oOrdinals.FieldfldProductRetailReadyFixWeight), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldProductRetailReadyFixWeight), Decimal))
        ' This is another three-state flag. NULL is kept as Nothing, separate from True and False.
        If oOrdinals.FieldfldProductPiecesDependent > -1 Then Me.m_blnfldProductPiecesDependent = If(drReader.IsDBNull(oOrdinals.FieldfldProductPiecesDependent), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldfldProductPiecesDependent), Boolean))
        ' Price tiers 7 to 10 are read here, apart from tiers 1 to 6. Reading by ordinal makes the
        ' order of these statements irrelevant, provided the reader was not opened with
        ' CommandBehavior.SequentialAccess. That mode only allows columns to be read in increasing
        ' position order.
        If oOrdinals.FieldfldPriceRetailPrice7 > -1 Then Me.m_decfldPriceRetailPrice7 = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailPrice7), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailPrice7), Decimal))
        If oOrdinals.FieldfldPriceRetailPrice8 > -1 Then Me.m_decfldPriceRetailPrice8 = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailPrice8), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailPrice8), Decimal))
        If oOrdinals.FieldfldPriceRetailPrice9 > -1 Then Me.m_decfldPriceRetailPrice9 = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailPrice9), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailPrice9), Decimal))
        If oOrdinals.FieldfldPriceRetailPrice10 > -1 Then Me.m_decfldPriceRetailPrice10 = If(drReader.IsDBNull(oOrdinals.FieldfldPriceRetailPrice10), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldfldPriceRetailPrice10), Decimal))
        If oOrdinals.FieldfldProductHideReplenishment > -1 Then Me.m_blnfldProductHideReplenishment = If(drReader.IsDBNull(oOrdinals.FieldfldProductHideReplenishment), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldfldProductHideReplenishment), Boolean))
        ' The warning days value is Int32?. NULL means no value was stored and is kept distinct
        ' from 0.
        If oOrdinals.FieldfldProductWarningDays > -1 Then Me.m_intfldProductWarningDays = If(drReader.IsDBNull(oOrdinals.FieldfldProductWarningDays), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldfldProductWarningDays), Int32))
        ' These two grade IDs are required Long columns again, with no IsDBNull test. A NULL in
        ' either throws InvalidCastException once the column is part of the query.
        If oOrdinals.FieldfldMSAShabuShabuGradeID > -1 Then Me.m_lngfldMSAShabuShabuGradeID = CType(drReader.Item(oOrdinals.FieldfldMSAShabuShabuGradeID), Long)
        If oOrdinals.FieldfldMSAYakinikuGradeID > -1 Then Me.m_lngfldMSAYakinikuGradeID = CType(drReader.Item(oOrdinals.FieldfldMSAYakinikuGradeID), Long)
        ' The frozen and export flags are nullable Booleans, each read with the same three-state
        ' rule.
        If oOrdinals.FieldfldProductFrozen > -1 Then Me.m_blnfldProductFrozen = If(drReader.IsDBNull(oOrdinals.FieldfldProductFrozen), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldfldProductFrozen), Boolean))
        If oOrdinals.FieldfldProductExport > -1 Then Me.m_blnfldProductExport = If(drReader.IsDBNull(oOrdinals.FieldfldProductExport), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldfldProductExport), Boolean))
        If oOrdinals.FieldfldProductCustom4 > -1 Then Me.m_strfldProductCustom4 = If(drReader.IsDBNull(oOrdinals.FieldfldProductCustom4), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductCustom4), String))
        If oOrdinals.FieldfldProductCustom5 > -1 Then Me.m_strfldProductCustom5 = If(drReader.IsDBNull(oOrdinals.FieldfldProductCustom5), Nothing, CType(drReader.Item(oOrdinals.FieldfldProductCustom5), String))
        ' From here the field names drop the fld prefix, but the same rules apply: a negative
        ' ordinal skips the column, NULL gives Nothing, and any other value is converted with
        ' CType.
        If oOrdinals.FieldProductIsSynch > -1 Then Me.m_blnProductIsSynch = If(drReader.IsDBNull(oOrdinals.FieldProductIsSynch), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldProductIsSynch), Boolean))
        If oOrdinals.FieldProductLabel > -1 Then Me.m_strProductLabel = If(drReader.IsDBNull(oOrdinals.FieldProductLabel), Nothing, CType(drReader.Item(oOrdinals.FieldProductLabel), String))
        ' The second price is a nullable Decimal and has no link to the base price or the retail
        ' tiers read above.
        If oOrdinals.FieldProductPrice2 > -1 Then Me.m_decProductPrice2 = If(drReader.IsDBNull(oOrdinals.FieldProductPrice2), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldProductPrice2), Decimal))
        ' The foreground and background colour columns are kept as strings. Nothing here converts
        ' them into colour values, so whatever text is stored is passed on unchanged.
        If oOrdinals.FieldProductPosForeColor > -1 Then Me.m_strProductPosForeColor = If(drReader.IsDBNull(oOrdinals.FieldProductPosForeColor), Nothing, CType(drReader.Item(oOrdinals.FieldProductPosForeColor), String))
        If oOrdinals.FieldProductPosBackColor > -1 Then Me.m_strProductPosBackColor = If(drReader.IsDBNull(oOrdinals.FieldProductPosBackColor), Nothing, CType(drReader.Item(oOrdinals.FieldProductPosBackColor), String))
        ' The sort order is Int32?. A NULL gives Nothing, so callers that sort on it must place
        ' Nothing themselves.
        If oOrdinals.FieldProductPosSortOrder > -1 Then Me.m_intProductPosSortOrder = If(drReader.IsDBNull(oOrdinals.FieldProductPosSortOrder), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldProductPosSortOrder), Int32))
        If oOrdinals.FieldProductMinPrice > -1 Then Me.m_decProductMinPrice = If(drReader.IsDBNull(oOrdinals.FieldProductMinPrice), CType(Nothing, Decimal?), CType(drReader.Item(oOrdinals.FieldProductMinPrice), Decimal))
        ' The discount flag is required. A NULL here throws InvalidCastException, unlike the
        ' nullable flags on either side of it.
        If oOrdinals.FieldPosAllowDiscount > -1 Then Me.m_blnPosAllowDiscount = CType(drReader.Item(oOrdinals.FieldPosAllowDiscount), Boolean)
        If oOrdinals.FieldIgnoreVariableMeasure > -1 Then Me.m_blnIgnoreVariableMeasure = If(drReader.IsDBNull(oOrdinals.FieldIgnoreVariableMeasure), CType(Nothing, Boolean?), CType(drReader.Item(oOrdinals.FieldIgnoreVariableMeasure), Boolean))
        If oOrdinals.FieldProductGLCode > -1 Then Me.m_strProductGLCode = If(drReader.IsDBNull(oOrdinals.FieldProductGLCode), Nothing, CType(drReader.Item(oOrdinals.FieldProductGLCode), String))
        ' Unlike the earlier grade IDs, these four are nullable Int32 fields. A NULL leaves
        ' Nothing, and a bigint value above Int32.MaxValue throws OverflowException during
        ' conversion.
        If oOrdinals.FieldfldMSARoastCombiOvenGradeID > -1 Then Me.m_intfldMSARoastCombiOvenGradeID = If(drReader.IsDBNull(oOrdinals.FieldfldMSARoastCombiOvenGradeID), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldfldMSARoastCombiOvenGradeID), Int32))
        If oOrdinals.FieldfldMSASousVideDicedGradeID > -1 Then Me.m_intfldMSASousVideDicedGradeID = If(drReader.IsDBNull(oOrdinals.FieldfldMSASousVideDicedGradeID), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldfldMSASousVideDicedGradeID), Int32))
        If oOrdinals.FieldfldMSARoastCold2GradeID > -1 Then Me.m_intfldMSARoastCold2GradeID = If(drReader.IsDBNull(oOrdinals.FieldfldMSARoastCold2GradeID), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldfldMSARoastCold2GradeID), Int32))
        If oOrdinals.FieldfldMSARoastCold10GradeID > -1 Then Me.m_intfldMSARoastCold10GradeID = If(drReader.IsDBNull(oOrdinals.FieldfldMSARoastCold10GradeID), CType(Nothing, Int32?), CType(drReader.Item(oOrdinals.FieldfldMSARoastCold10GradeID), Int32))
        ' The modified date is read last and is nullable. It is copied as stored, and nothing in
        ' this constructor sets or updates it.
        If oOrdinals.FieldfldModifiedDate > -1 Then Me.m_dfldModifiedDate = If(drReader.IsDBNull(oOrdinals.FieldfldModifiedDate), CType(Nothing, Date?), CType(drReader.Item(oOrdinals.FieldfldModifiedDate), Date))
    End Sub

End Class

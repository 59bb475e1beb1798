' Gives product records asynchronous load and save operations against SQL Server, plus two helper
' types. Ordinals reads a result set's column names once and stores each expected column's
' position, so rows can then be read by index instead of by name. Changes holds insert, update and
' delete tallies along with their sum. The shared loaders each build a command with CreateCount or
' CreateSelect, await a loader, and dispose the command once the result is in hand. SaveAsync uses
' the m_blnIsNew and m_blnIsDirty flags to pick an insert, an update or nothing, and it clears
' both flags only after the command has run.
Imports System.Data.SqlClient
Partial Friend Class DbPcsProduct
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Nested Types"

    ''' <summary>
    ''' Tally of row changes. Total is worked out only in the constructor, so if Inserted, Updated
    ''' or Deleted is changed afterwards, Total still holds the old sum.
    ''' </summary>
    Public Structure Changes
        ''' <summary>
        ''' Inside a Structure, Dim declares public fields, so callers can read and write all four
        ''' counts directly.
        ''' </summary>
        Dim Total, Inserted, Updated, Deleted As Int32

        Public Sub New(ByVal intInserted As Int32, ByVal intUpdated As Int32, ByVal intDeleted As Int32)
            ' Example: New(2, 3, 1) stores Inserted 2, Updated 3, Deleted 1 and Total 6. Int32
            ' addition is checked by default in VB, so sums above Int32.MaxValue throw
            ' OverflowException rather than wrapping.
            Total = intInserted + intUpdated + intDeleted
            Inserted = intInserted
            Updated = intUpdated
            Deleted = intDeleted
        End Sub

    End Structure

    Partial Public NotInheritable Class Ordinals
        ''' <summary>
        ''' Maps each expected column to its zero-based position in the reader's current result set,
        ''' or to -1 when no column of that name exists. The reader's names are lowercased but
        ''' strFieldPrefix is not, so the prefix must already be lowercase for any column to match.
        ''' When the prefix is Nothing, the &amp; operator treats it as an empty string and the bare
        ''' names are looked up.
        ''' </summary>
        Public Sub New(ByVal drReader As SqlClient.SqlDataReader, Optional ByVal strFieldPrefix As String = Nothing)
            ' The list index equals the reader ordinal, which is why IndexOf on this list gives a
            ' value that can go straight to the reader's Get methods.
            Dim lstNames As New List(Of String)
            For intCounter As Int32 = 0 To drReader.FieldCount - 1
                ' Lowercasing here, together with the lowercase literals below, makes the match
                ' ignore the case of the names the query returns.
                lstNames.Add(drReader.GetName(intCounter).ToLower)
            Next
            ' Example: columns "p_fldProductCode" and "p_fldProductEANBarcode" with prefix "p_"
            ' give 0 and 1. With no prefix, neither matches, so both fields get -1. If the same
            ' name appears twice, IndexOf returns the first position.
            FieldfldProductCode = lstNames.IndexOf((strFieldPrefix & "fldproductcode"))
            FieldfldProductEANBarcode = lstNames.IndexOf((strFieldPrefix & "fldproducteanbarcode"))
            FieldfldProductGeneralStatement = lstNames.IndexOf((strFieldPrefix & "fldproductgeneralstatement"))
            FieldfldProductDescription = lstNames.IndexOf((strFieldPrefix & "fldproductdescription"))
            FieldfldProductFixWeight = lstNames.IndexOf((strFieldPrefix & "fldproductfixweight"))
            FieldfldProductMinWeight = lstNames.IndexOf((strFieldPrefix & "fldproductminweight"))
            FieldfldProductMaxWeight = lstNames.IndexOf((strFieldPrefix & "fldproductmaxweight"))
            FieldfldProductMSAGrade = lstNames.IndexOf((strFieldPrefix & "fldproductmsagrade"))
            FieldfldProductHungStyle = lstNames.IndexOf((strFieldPrefix & "fldproducthungstyle"))
            FieldfldMSAGrillGradeID = lstNames.IndexOf((strFieldPrefix & "fldmsagrillgradeid"))
            FieldfldMSACornGradeID = lstNames.IndexOf((strFieldPrefix & "fldmsacorngradeid"))
            FieldfldMSARoastGradeID = lstNames.IndexOf((strFieldPrefix & "fldmsaroastgradeid"))
            FieldfldMSAStirFryGradeID = lstNames.IndexOf((strFieldPrefix & "fldmsastirfrygradeid"))
            FieldfldMSASlowCookGradeID = lstNames.IndexOf((strFieldPrefix & "fldmsaslowcookgradeid"))
            FieldfldMSAThinSliceGradeID = lstNames.IndexOf((strFieldPrefix & "fldmsathinslicegradeid"))
            FieldfldProductActive = lstNames.IndexOf((strFieldPrefix & "fldproductactive"))
            FieldfldProductEnterPieces = lstNames.IndexOf((strFieldPrefix & "fldproductenterpieces"))
            FieldfldProductPrice = lstNames.IndexOf((strFieldPrefix & "fldproductprice"))
            FieldfldProductUseExpiry = lstNames.IndexOf((strFieldPrefix & "fldproductuseexpiry"))
            FieldfldProductTareWeight = lstNames.IndexOf((strFieldPrefix & "fldproducttareweight"))
            FieldfldProductTypeID = lstNames.IndexOf((strFieldPrefix & "fldproducttypeid"))
            FieldfldProductTax = lstNames.IndexOf((strFieldPrefix & "fldproducttax"))
            FieldfldProductWeightBase = lstNames.IndexOf((strFieldPrefix & "fldproductweightbase"))
            FieldfldSpecieCode = lstNames.IndexOf((strFieldPrefix & "fldspeciecode"))
            FieldfldProductPackage = lstNames.IndexOf((strFieldPrefix & "fldproductpackage"))
            FieldfldProductGrade = lstNames.IndexOf((strFieldPrefix & "fldproductgrade"))
            FieldfldProductAccountingCode = lstNames.IndexOf((strFieldPrefix & "fldproductaccountingcode"))
            FieldfldProductMinLevel = lstNames.IndexOf((strFieldPrefix & "fldproductminlevel"))
            FieldfldProductValue = lstNames.IndexOf((strFieldPrefix & "fldproductvalue"))
            FieldfldProductLevel = lstNames.IndexOf((strFieldPrefix & "fldproductlevel"))
            FieldfldProductPieces = lstNames.IndexOf((strFieldPrefix & "fldproductpieces"))
            ' "fldproductminlevel2" is a separate lookup from "fldproductminlevel". IndexOf
            ' compares whole strings, so one name being a prefix of another does not cause a false
            ' match.
            FieldfldProductMinLevel2 = lstNames.IndexOf((strFieldPrefix & "fldproductminlevel2"))
            FieldfldProductMaxLevel = lstNames.IndexOf((strFieldPrefix & "fldproductmaxlevel"))
            FieldfldProductLevelDays = lstNames.IndexOf((strFieldPrefix & "fldproductleveldays"))
            FieldfldProductLevelDays2 = lstNames.IndexOf((strFieldPrefix & "fldproductleveldays2"))
            FieldfldProductLastPrint = lstNames.IndexOf((strFieldPrefix & "fldproductlastprint"))
            FieldfldProductTriger = lstNames.IndexOf((strFieldPrefix & "fldproducttriger"))
            FieldfldProductLastWarning = lstNames.IndexOf((strFieldPrefix & "fldproductlastwarning"))
            FieldfldProductMaxLevel2 = lstNames.IndexOf((strFieldPrefix & "fldproductmaxlevel2"))
            FieldfldProductLevelWeight = lstNames.IndexOf((strFieldPrefix & "fldproductlevelweight"))
            FieldfldProductCounter = lstNames.IndexOf((strFieldPrefix & "fldproductcounter"))
            FieldfldProductShelfSize = lstNames.IndexOf((strFieldPrefix & "fldproductshelfsize"))
            FieldfldProductPicked = lstNames.IndexOf((strFieldPrefix & "fldproductpicked"))
            FieldfldProductLocationID = lstNames.IndexOf((strFieldPrefix & "fldproductlocationid"))
            FieldfldProductCustCode = lstNames.IndexOf((strFieldPrefix & "fldproductcustcode"))
            FieldfldProductNonInventory = lstNames.IndexOf((strFieldPrefix & "fldproductnoninventory"))
            FieldfldProductPackets = lstNames.IndexOf((strFieldPrefix & "fldproductpackets"))
            FieldfldProductPacked = lstNames.IndexOf((strFieldPrefix & "fldproductpacked"))
            FieldfldProductPackedWeight = lstNames.IndexOf((strFieldPrefix & "fldproductpackedweight"))
            FieldfldProductNutritionAllergens = lstNames.IndexOf((strFieldPrefix & "fldproductnutritionallergens"))
            FieldfldProductNutritionIngredients = lstNames.IndexOf((strFieldPrefix & "fldproductnutritioningredients"))
            FieldfldProductNutritionPotassium = lstNames.IndexOf((strFieldPrefix & "fldproductnutritionpotassium"))
            FieldfldProductNutritionSodium = lstNames.IndexOf((strFieldPrefix & "fldproductnutritionsodium"))
            FieldfldProductNutritionSugars = lstNames.IndexOf((strFieldPrefix & "fldproductnutritionsugars"))
            FieldfldProductNutritionCarbTotal = lstNames.IndexOf((strFieldPrefix & "fldproductnutritioncarbtotal"))
            FieldfldProductNutritionFat = lstNames.IndexOf((strFieldPrefix & "fldproductnutritionfat"))
            FieldfldProductNutritionFatTotal = lstNames.IndexOf((strFieldPrefix & "fldproductnutritionfattotal"))
            FieldfldProductNutritionProtein = lstNames.IndexOf((strFieldPrefix & "fldproductnutritionprotein"))
            FieldfldProductNutritionEnergy = lstNames.IndexOf((strFieldPrefix & "fldproductnutritionenergy"))
            FieldfldProductNutritionSize = lstNames.IndexOf((strFieldPrefix & "fldproductnutritionsize"))
            FieldfldProductNutritionServes = lstNames.IndexOf((strFieldPrefix & "fldproductnutritionserves"))
            FieldfldProductCategoryID = lstNames.IndexOf((strFieldPrefix & "fldproductcategoryid"))
            FieldfldProductCustom1 = lstNames.IndexOf((strFieldPrefix & "fldproductcustom1"))
            FieldfldProductCustom2 = lstNames.IndexOf((strFieldPrefix & "fldproductcustom2"))
            FieldfldProductCustom3 = lstNames.IndexOf((strFieldPrefix & "fldproductcustom3"))
            FieldfldProductCustomText1 = lstNames.IndexOf((strFieldPrefix & "fldproductcustomtext1"))
            FieldfldProductCustomText2 = lstNames.IndexOf((strFieldPrefix & "fldproductcustomtext2"))
            FieldfldProductRetailReadyPackage = lstNames.IndexOf((strFieldPrefix & "fldproductretailreadypackage"))
            FieldfldPriceRetailCost = lstNames.IndexOf((strFieldPrefix & "fldpriceretailcost"))
            FieldfldPriceRetailPrice1 = lstNames.IndexOf((strFieldPrefix & "fldpriceretailprice1"))
            FieldfldPriceRetailPrice2 = lstNames.IndexOf((strFieldPrefix & "fldpriceretailprice2"))
            FieldfldPriceRetailPrice3 = lstNames.IndexOf((strFieldPrefix & "fldpriceretailprice3"))
            FieldfldPriceRetailPrice4 = lstNames.IndexOf((strFieldPrefix & "fldpriceretailprice4"))
            FieldfldPriceRetailPrice5 = lstNames.IndexOf((strFieldPrefix & "fldpriceretailprice5"))
            FieldfldPriceRetailPrice6 = lstNames.IndexOf((strFieldPrefix & "fldpriceretailprice6"))
            FieldfldProductRetailReadyDescription = lstNames.IndexOf((strFieldPrefix & "fldproductretailreadydescription"))
            FieldfldProductPickedTarget = lstNames.IndexOf((strFieldPrefix & "fldproductpickedtarget"))
            FieldfldProductPickedTargetWeight = lstNames.IndexOf((strFieldPrefix & "fldproductpickedtargetweight"))
            FieldfldProductRetailReadyFixWeight = lstNames.IndexOf((strFieldPrefix & "fldproductretailreadyfixweight"))
            FieldfldProductPiecesDependent = lstNames.IndexOf((strFieldPrefix & "fldproductpiecesdependent"))
            FieldfldPriceRetailPrice7 = lstNames.IndexOf((strFieldPrefix & "fldpriceretailprice7"))
            FieldfldPriceRetailPrice8 = lstNames.IndexOf((strFieldPrefix & "fldpriceretailprice8"))
            FieldfldPriceRetailPrice9 = lstNames.IndexOf((strFieldPrefix & "fldpriceretailprice9"))
            FieldfldPriceRetailPrice10 = lstNames.IndexOf((strFieldPrefix & "fldpriceretailprice10"))
            FieldfldProductHideReplenishment = lstNames.IndexOf((strFieldPrefix & "fldproducthidereplenishment"))
            FieldfldProductWarningDays = lstNames.IndexOf((strFieldPrefix & "fldproductwarningdays"))
            FieldfldMSAShabuShabuGradeID = lstNames.IndexOf((strFieldPrefix & "fldmsashabushabugradeid"))
            FieldfldMSAYakinikuGradeID = lstNames.IndexOf((strFieldPrefix & "fldmsayakinikugradeid"))
            FieldfldProductFrozen = lstNames.IndexOf((strFieldPrefix & "fldproductfrozen"))
            FieldfldProductExport = lstNames.IndexOf((strFieldPrefix & "fldproductexport"))
            FieldfldProductCustom4 = lstNames.IndexOf((strFieldPrefix & "fldproductcustom4"))
            FieldfldProductCustom5 = lstNames.IndexOf((strFieldPrefix & "fldproductcustom5"))
            ' The lookups from here to "productglcode" use names without the "fld" start. The
            ' query must return these columns under exactly these names, plus any prefix, or the
            ' ordinal stays -1.
            FieldProductIsSynch = lstNames.IndexOf((strFieldPrefix & "productissynch"))
            FieldProductLabel = lstNames.IndexOf((strFieldPrefix & "productlabel"))
            FieldProductPrice2 = lstNames.IndexOf((strFieldPrefix & "productprice2"))
            FieldProductPosForeColor = lstNames.IndexOf((strFieldPrefix & "productposforecolor"))
            FieldProductPosBackColor = lstNames.IndexOf((strFieldPrefix & "productposbackcolor"))
            FieldProductPosSortOrder = lstNames.IndexOf((strFieldPrefix & "productpossortorder"))
            FieldProductMinPrice = lstNames.IndexOf((strFieldPrefix & "productminprice"))
            FieldPosAllowDiscount = lstNames.IndexOf((strFieldPrefix & "posallowdiscount"))
            FieldIgnoreVariableMeasure = lstNames.IndexOf((strFieldPrefix & "ignorevariablemeasure"))
            FieldProductGLCode = lstNames.IndexOf((strFieldPrefix & "productglcode"))
            FieldfldMSARoastCombiOvenGradeID = lstNames.IndexOf((strFieldPrefix & "fldmsaroastcombiovengradeid"))
            FieldfldMSASousVideDicedGradeID = lstNames.IndexOf((strFieldPrefix & "fldmsasousvidedicedgradeid"))
            FieldfldMSARoastCold2GradeID = lstNames.IndexOf((strFieldPrefix & "fldmsaroastcold2gradeid"))
            FieldfldMSARoastCold10GradeID = lstNames.IndexOf((strFieldPrefix & "fldmsaroastcold10gradeid"))
            ' This is the last lookup. A column missing from the select list leaves its ordinal at
            ' -1 rather than raising an error here, so code that reads by ordinal has to handle
            ' -1.
            FieldfldModifiedDate = lstNames.IndexOf((strFieldPrefix & "fldmodifieddate"))
        End Sub

    End Class

#End Region 'Nested Types

    ''' <summary>
    ''' Counts rows with no conditions and no parameters. Any open transaction is passed through, so
    ''' the count sees uncommitted changes made inside that transaction.
    ''' </summary>
    Public Shared Async Function GetCountAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As System.Threading.Tasks.Task(Of Integer)
        Using cmdCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            ' The Return sits inside the Using block, so the command is disposed only after the
            ' awaited scalar has been converted with CInt.
            Return CInt(Await LoadFromScalarAsync(cmdCommand))
        End Using
    End Function

    ''' <summary>
    ''' Loads every row with no filter by passing Nothing for the conditions, parameters and third
    ''' CreateSelect argument. The list is built entirely by LoadFromCommandListAsync.
    ''' </summary>
    Public Shared Async Function LoadAllAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbPcsProduct))
        Using cmdCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(cmdCommand)
        End Using
    End Function

    Public Shared Async Function LoadByIDAsync(ByVal strfldProductCode As String, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbPcsProduct)
        ' The product code is sent as a VarChar parameter named @fldProductCode, which matches the
        ' placeholder in the condition string. The value therefore never becomes part of the SQL
        ' text.
        Using cmdCommand As SqlCommand = CreateSelect(New String() {"[fldProductCode] = @fldProductCode"}, New SqlParameter() {CreateParam("@fldProductCode", SqlDbType.VarChar, strfldProductCode)}, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandAsync(cmdCommand)
        End Using
    End Function

    ''' <summary>
    ''' Insert takes priority: a new record is inserted even if it is also dirty. An existing record
    ''' that is not dirty causes no database round trip.
    ''' </summary>
    Public Async Function SaveAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
        If m_blnIsNew Then
            Using comInsert As SqlCommand = CreateInsert(scConnection, stTransaction)
                ' SetParamsInsert copies the object's current values onto the command. Values
                ' changed after this line and before the await completes are not written by this
                ' call.
                SetParamsInsert(comInsert)
                Await comInsert.ExecuteNonQueryAsync()
                ' Both flags are cleared only after ExecuteNonQueryAsync finishes without an
                ' exception. If the insert throws, the record stays new and dirty, so calling
                ' SaveAsync again will retry the insert.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using comUpdate As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(comUpdate)
                ' The count of affected rows returned by ExecuteNonQueryAsync is not checked. The
                ' flags below are cleared even when the update matched no rows.
                Await comUpdate.ExecuteNonQueryAsync()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Function

End Class

Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Xml.Serialization

Partial Friend Class DbSmsProduct
    Implements INotifyPropertyChanged

#Region " Constructors "

    ''' <summary>
    ''' Reads the row the reader is on now, so Read must already have returned True. Each ordinal is
    ''' a column position in this result set. An ordinal of -1 means the query did not return that
    ''' column, and the field keeps its default. The ordinals must come from a query with the same
    ''' column layout, or values land in the wrong fields.
    ''' </summary>
    Public Sub New(drReader As SqlDataReader, oOrdinals As Ordinals)
        ' Every block tests its ordinal against -1 before touching the reader, so 0 counts as a
        ' real column position. For example, with FieldProductID = 0 and FieldProductPLUCode = -1,
        ' column 0 fills the ID and the PLU code keeps its default. Fields are set directly rather
        ' than through properties, so building an object here raises no PropertyChanged events.
        If oOrdinals.FieldProductID > -1 Then
            ' Unlike the fields from m_shtCompanyTypeID on, this group through m_strCyhperType is
            ' read with no IsDBNull check. Any of these columns the query returns must hold a
            ' value in every row.
            m_intProductID = drReader.Item(oOrdinals.FieldProductID)
        End If

        ' The fixed order of these blocks matters only if the command ran with
        ' CommandBehavior.SequentialAccess. In that case the ordinals must rise in the same order,
        ' since SqlDataReader cannot return to an earlier column. The PLU code is text read with
        ' no NULL test, unlike the text fields further down.
        If oOrdinals.FieldProductPLUCode > -1 Then
            m_strProductPLUCode = drReader.Item(oOrdinals.FieldProductPLUCode)
        End If

        ' Item returns Object, and only the assignment converts it to the field's type. If a
        ' column's value cannot be converted, the constructor throws at this point, and the object
        ' is never built.
        If oOrdinals.FieldProductTypeID > -1 Then
            m_intProductTypeID = drReader.Item(oOrdinals.FieldProductTypeID)
        End If

        If oOrdinals.FieldProductDescription > -1 Then
            m_strProductDescription = drReader.Item(oOrdinals.FieldProductDescription)
        End If

        If oOrdinals.FieldProductPackagingID > -1 Then
            m_intProductPackagingID = drReader.Item(oOrdinals.FieldProductPackagingID)
        End If

        ' ProductPrice and the twenty price levels after it are separate columns. Each is read
        ' only when its own ordinal is set. A query may return, say, only levels 1 and 5; the
        ' other eighteen levels and the base price then keep their defaults.
        If oOrdinals.FieldProductPrice > -1 Then
            m_decProductPrice = drReader.Item(oOrdinals.FieldProductPrice)
        End If

        If oOrdinals.FieldPriceLvl1 > -1 Then
            m_decPriceLvl1 = drReader.Item(oOrdinals.FieldPriceLvl1)
        End If

        If oOrdinals.FieldPriceLvl2 > -1 Then
            m_decPriceLvl2 = drReader.Item(oOrdinals.FieldPriceLvl2)
        End If

        If oOrdinals.FieldPriceLvl3 > -1 Then
            m_decPriceLvl3 = drReader.Item(oOrdinals.FieldPriceLvl3)
        End If

        If oOrdinals.FieldPriceLvl4 > -1 Then
            m_decPriceLvl4 = drReader.Item(oOrdinals.FieldPriceLvl4)
        End If

        If oOrdinals.FieldPriceLvl5 > -1 Then
            m_decPriceLvl5 = drReader.Item(oOrdinals.FieldPriceLvl5)
        End If

        If oOrdinals.FieldPriceLvl6 > -1 Then
            m_decPriceLvl6 = drReader.Item(oOrdinals.FieldPriceLvl6)
        End If

        If oOrdinals.FieldPriceLvl7 > -1 Then
            m_decPriceLvl7 = drReader.Item(oOrdinals.FieldPriceLvl7)
        End If

        If oOrdinals.FieldPriceLvl8 > -1 Then
            m_decPriceLvl8 = drReader.Item(oOrdinals.FieldPriceLvl8)
        End If

        If oOrdinals.FieldPriceLvl9 > -1 Then
            m_decPriceLvl9 = drReader.Item(oOrdinals.FieldPriceLvl9)
        End If

        If oOrdinals.FieldPriceLvl10 > -1 Then
            m_decPriceLvl10 = drReader.Item(oOrdinals.FieldPriceLvl10)
        End If

        If oOrdinals.FieldPriceLvl11 > -1 Then
            m_decPriceLvl11 = drReader.Item(oOrdinals.FieldPriceLvl11)
        End If

        If oOrdinals.FieldPriceLvl12 > -1 Then
            m_decPriceLvl12 = drReader.Item(oOrdinals.FieldPriceLvl12)
        End If

        If oOrdinals.FieldPriceLvl13 > -1 Then
            m_decPriceLvl13 = drReader.Item(oOrdinals.FieldPriceLvl13)
        End If

        If oOrdinals.FieldPriceLvl14 > -1 Then
            m_decPriceLvl14 = drReader.Item(oOrdinals.FieldPriceLvl14)
        End If

        If oOrdinals.FieldPriceLvl15 > -1 Then
            m_decPriceLvl15 = drReader.Item(oOrdinals.FieldPriceLvl15)
        End If

        If oOrdinals.FieldPriceLvl16 > -1 Then
            m_decPriceLvl16 = drReader.Item(oOrdinals.FieldPriceLvl16)
        End If

        If oOrdinals.FieldPriceLvl17 > -1 Then
            m_decPriceLvl17 = drReader.Item(oOrdinals.FieldPriceLvl17)
        End If

        If oOrdinals.FieldPriceLvl18 > -1 Then
            m_decPriceLvl18 = drReader.Item(oOrdinals.FieldPriceLvl18)
        End If

        If oOrdinals.FieldPriceLvl19 > -1 Then
            m_decPriceLvl19 = drReader.Item(oOrdinals.FieldPriceLvl19)
        End If

        If oOrdinals.FieldPriceLvl20 > -1 Then
            m_decPriceLvl20 = drReader.Item(oOrdinals.FieldPriceLvl20)
        End If

        ' These two flags take the column value as it comes, with no NULL test. A query that
        ' returns them must therefore give a value in every row. The flags from ProductTax onward
        ' can also stay empty.
        If oOrdinals.FieldProductInactive > -1 Then
            m_blnProductInactive = drReader.Item(oOrdinals.FieldProductInactive)
        End If

        If oOrdinals.FieldProductWeightBased > -1 Then
            m_blnProductWeightBased = drReader.Item(oOrdinals.FieldProductWeightBased)
        End If

        If oOrdinals.FieldProductEANBarcode > -1 Then
            m_lngProductEANBarcode = drReader.Item(oOrdinals.FieldProductEANBarcode)
        End If

        ' CyhperType is the last field of the group read with no NULL test. The spelling is used
        ' as it stands in both the ordinal and the field.
        If oOrdinals.FieldCyhperType > -1 Then
            m_strCyhperType = drReader.Item(oOrdinals.FieldCyhperType)
        End If

        If oOrdinals.FieldCompanyTypeID > -1 Then
            ' The CType(Nothing, Short?) branch makes the whole If expression Short?, so a NULL
            ' column leaves the field empty. With a bare Nothing the expression would be typed
            ' Short, and NULL would arrive as 0. CShort throws OverflowException for values
            ' outside -32768 to 32767.
            m_shtCompanyTypeID = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyTypeID), CShort(drReader.Item(oOrdinals.FieldCompanyTypeID)), CType(Nothing, Short?))
        End If

        ' ProductAccountingCode sits among the NULL-checked fields but has no IsDBNull test of its
        ' own. A query that returns it must supply a value in every row, as for the first group.
        If oOrdinals.FieldProductAccountingCode > -1 Then
            m_strProductAccountingCode = drReader.Item(oOrdinals.FieldProductAccountingCode)
        End If

        If oOrdinals.FieldProductTax > -1 Then
            ' Boolean? keeps three states: True, False, and NULL. A NULL column is not folded into
            ' False.
            m_blnProductTax = If(Not drReader.IsDBNull(oOrdinals.FieldProductTax), CBool(drReader.Item(oOrdinals.FieldProductTax)), CType(Nothing, Boolean?))
        End If

        ' CInt rounds a fractional value half to even, so 2.5 would become 2 and 3.5 would become
        ' 4. A value outside the Int32 range throws OverflowException. The same holds for every
        ' CInt read below.
        If oOrdinals.FieldProductLocationID > -1 Then
            m_intProductLocationID = If(Not drReader.IsDBNull(oOrdinals.FieldProductLocationID), CInt(drReader.Item(oOrdinals.FieldProductLocationID)), CType(Nothing, Integer?))
        End If

        ' A NULL weight stays empty instead of becoming 0, so code reading the field can tell an
        ' unrecorded weight from a weight of zero. CDec throws if the column value cannot be
        ' turned into a Decimal.
        If oOrdinals.FieldProductWeight > -1 Then
            m_decProductWeight = If(Not drReader.IsDBNull(oOrdinals.FieldProductWeight), CDec(drReader.Item(oOrdinals.FieldProductWeight)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldProductTypeOrder > -1 Then
            ' Text fields use a plain Nothing because the If expression is typed Object here. A
            ' NULL column therefore stays Nothing rather than becoming an empty string.
            m_strProductTypeOrder = If(Not drReader.IsDBNull(oOrdinals.FieldProductTypeOrder), drReader.Item(oOrdinals.FieldProductTypeOrder), Nothing)
        End If

        ' SpecieCode follows the CompanyTypeID pattern. A NULL column leaves it empty, and a value
        ' beyond the Short range throws OverflowException from CShort.
        If oOrdinals.FieldSpecieCode > -1 Then
            m_shtSpecieCode = If(Not drReader.IsDBNull(oOrdinals.FieldSpecieCode), CShort(drReader.Item(oOrdinals.FieldSpecieCode)), CType(Nothing, Short?))
        End If

        ' The area, group, pack size and unit of measure IDs each use the Integer? pattern on
        ' their own. Any one of them can be absent while the others hold values.
        If oOrdinals.FieldProductAreaID > -1 Then
            m_intProductAreaID = If(Not drReader.IsDBNull(oOrdinals.FieldProductAreaID), CInt(drReader.Item(oOrdinals.FieldProductAreaID)), CType(Nothing, Integer?))
        End If

        If oOrdinals.FieldProductGroupID > -1 Then
            m_intProductGroupID = If(Not drReader.IsDBNull(oOrdinals.FieldProductGroupID), CInt(drReader.Item(oOrdinals.FieldProductGroupID)), CType(Nothing, Integer?))
        End If

        ' Cost is NULL-checked, unlike ProductPrice. A row may therefore load with a price and no
        ' recorded cost, but not the other way round if the price column is returned.
        If oOrdinals.FieldProductCost > -1 Then
            m_decProductCost = If(Not drReader.IsDBNull(oOrdinals.FieldProductCost), CDec(drReader.Item(oOrdinals.FieldProductCost)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldProductOrderWarn > -1 Then
            m_blnProductOrderWarn = If(Not drReader.IsDBNull(oOrdinals.FieldProductOrderWarn), CBool(drReader.Item(oOrdinals.FieldProductOrderWarn)), CType(Nothing, Boolean?))
        End If

        ' No CStr is applied here. The reader's Object is converted only by the assignment to the
        ' field, exactly as in the unchecked group. The IsDBNull test only keeps a NULL column
        ' from reaching that assignment.
        If oOrdinals.FieldProductCustomText1 > -1 Then
            m_strProductCustomText1 = If(Not drReader.IsDBNull(oOrdinals.FieldProductCustomText1), drReader.Item(oOrdinals.FieldProductCustomText1), Nothing)
        End If

        If oOrdinals.FieldProductCustomText2 > -1 Then
            m_strProductCustomText2 = If(Not drReader.IsDBNull(oOrdinals.FieldProductCustomText2), drReader.Item(oOrdinals.FieldProductCustomText2), Nothing)
        End If

        If oOrdinals.FieldProductCustomerCode > -1 Then
            m_strProductCustomerCode = If(Not drReader.IsDBNull(oOrdinals.FieldProductCustomerCode), drReader.Item(oOrdinals.FieldProductCustomerCode), Nothing)
        End If

        ' CBool maps any nonzero number to True and zero to False, so an integer column holding 2
        ' loads as True. A bit column arrives as a Boolean and passes through unchanged.
        If oOrdinals.FieldProductIsSynch > -1 Then
            m_blnProductIsSynch = If(Not drReader.IsDBNull(oOrdinals.FieldProductIsSynch), CBool(drReader.Item(oOrdinals.FieldProductIsSynch)), CType(Nothing, Boolean?))
        End If

        If oOrdinals.FieldPackSizeID > -1 Then
            m_intPackSizeID = If(Not drReader.IsDBNull(oOrdinals.FieldPackSizeID), CInt(drReader.Item(oOrdinals.FieldPackSizeID)), CType(Nothing, Integer?))
        End If

        If oOrdinals.FieldProductLastSyncBL > -1 Then
            ' Sync dates follow the same Date? pattern. A NULL column leaves the field empty
            ' instead of Date.MinValue, which a bare Nothing would give.
            m_dProductLastSyncBL = If(Not drReader.IsDBNull(oOrdinals.FieldProductLastSyncBL), CDate(drReader.Item(oOrdinals.FieldProductLastSyncBL)), CType(Nothing, Date?))
        End If

        ' The BL, BN and FS sync dates are read independently. One of them can hold a date while
        ' the other two stay empty.
        If oOrdinals.FieldProductLastSyncBN > -1 Then
            m_dProductLastSyncBN = If(Not drReader.IsDBNull(oOrdinals.FieldProductLastSyncBN), CDate(drReader.Item(oOrdinals.FieldProductLastSyncBN)), CType(Nothing, Date?))
        End If

        If oOrdinals.FieldProductLastSyncFS > -1 Then
            m_dProductLastSyncFS = If(Not drReader.IsDBNull(oOrdinals.FieldProductLastSyncFS), CDate(drReader.Item(oOrdinals.FieldProductLastSyncFS)), CType(Nothing, Date?))
        End If

        ' The brand name follows the nullable text pattern, so an absent brand stays Nothing
        ' rather than becoming an empty string.
        If oOrdinals.FieldProductBrandName > -1 Then
            m_strProductBrandName = If(Not drReader.IsDBNull(oOrdinals.FieldProductBrandName), drReader.Item(oOrdinals.FieldProductBrandName), Nothing)
        End If

        If oOrdinals.FieldUnitOfMeasureID > -1 Then
            m_intUnitOfMeasureID = If(Not drReader.IsDBNull(oOrdinals.FieldUnitOfMeasureID), CInt(drReader.Item(oOrdinals.FieldUnitOfMeasureID)), CType(Nothing, Integer?))
        End If

        ' Current quantity and current weight each come straight from their own column. Neither is
        ' computed from the other or from ProductAveWeight here, so they can disagree if the row
        ' does.
        If oOrdinals.FieldProductCurrentQTY > -1 Then
            m_decProductCurrentQTY = If(Not drReader.IsDBNull(oOrdinals.FieldProductCurrentQTY), CDec(drReader.Item(oOrdinals.FieldProductCurrentQTY)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldProductCurrentWeight > -1 Then
            m_decProductCurrentWeight = If(Not drReader.IsDBNull(oOrdinals.FieldProductCurrentWeight), CDec(drReader.Item(oOrdinals.FieldProductCurrentWeight)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldPriceLvl21 > -1 Then
            ' Price levels 21 to 30 accept NULL and stay empty. Levels 1 to 20 above do not, so a
            ' query that returns them must supply a value.
            m_decPriceLvl21 = If(Not drReader.IsDBNull(oOrdinals.FieldPriceLvl21), CDec(drReader.Item(oOrdinals.FieldPriceLvl21)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldPriceLvl22 > -1 Then
            m_decPriceLvl22 = If(Not drReader.IsDBNull(oOrdinals.FieldPriceLvl22), CDec(drReader.Item(oOrdinals.FieldPriceLvl22)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldPriceLvl23 > -1 Then
            m_decPriceLvl23 = If(Not drReader.IsDBNull(oOrdinals.FieldPriceLvl23), CDec(drReader.Item(oOrdinals.FieldPriceLvl23)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldPriceLvl24 > -1 Then
            m_decPriceLvl24 = If(Not drReader.IsDBNull(oOrdinals.FieldPriceLvl24), CDec(drReader.Item(oOrdinals.FieldPriceLvl24)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldPriceLvl25 > -1 Then
            m_decPriceLvl25 = If(Not drReader.IsDBNull(oOrdinals.FieldPriceLvl25), CDec(drReader.Item(oOrdinals.FieldPriceLvl25)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldPriceLvl26 > -1 Then
            m_decPriceLvl26 = If(Not drReader.IsDBNull(oOrdinals.FieldPriceLvl26), CDec(drReader.Item(oOrdinals.FieldPriceLvl26)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldPriceLvl27 > -1 Then
            m_decPriceLvl27 = If(Not drReader.IsDBNull(oOrdinals.FieldPriceLvl27), CDec(drReader.Item(oOrdinals.FieldPriceLvl27)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldPriceLvl28 > -1 Then
            m_decPriceLvl28 = If(Not drReader.IsDBNull(oOrdinals.FieldPriceLvl28), CDec(drReader.Item(oOrdinals.FieldPriceLvl28)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldPriceLvl29 > -1 Then
            m_decPriceLvl29 = If(Not drReader.IsDBNull(oOrdinals.FieldPriceLvl29), CDec(drReader.Item(oOrdinals.FieldPriceLvl29)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldPriceLvl30 > -1 Then
            m_decPriceLvl30 = If(Not drReader.IsDBNull(oOrdinals.FieldPriceLvl30), CDec(drReader.Item(oOrdinals.FieldPriceLvl30)), CType(Nothing, Decimal?))
        End If

        ' CustomText3 to CustomText5 are read well after CustomText1 and CustomText2 but follow
        ' the same rule: a NULL column stays Nothing.
        If oOrdinals.FieldProductCustomText3 > -1 Then
            m_strProductCustomText3 = If(Not drReader.IsDBNull(oOrdinals.FieldProductCustomText3), drReader.Item(oOrdinals.FieldProductCustomText3), Nothing)
        End If

        If oOrdinals.FieldProductCustomText4 > -1 Then
            m_strProductCustomText4 = If(Not drReader.IsDBNull(oOrdinals.FieldProductCustomText4), drReader.Item(oOrdinals.FieldProductCustomText4), Nothing)
        End If

        If oOrdinals.FieldProductCustomText5 > -1 Then
            m_strProductCustomText5 = If(Not drReader.IsDBNull(oOrdinals.FieldProductCustomText5), drReader.Item(oOrdinals.FieldProductCustomText5), Nothing)
        End If

        ' The two replacement codes are independent text columns. A NULL code stays Nothing, so an
        ' unset code stays distinct from one stored as an empty string.
        If oOrdinals.FieldProductReplacementCode1 > -1 Then
            m_strProductReplacementCode1 = If(Not drReader.IsDBNull(oOrdinals.FieldProductReplacementCode1), drReader.Item(oOrdinals.FieldProductReplacementCode1), Nothing)
        End If

        If oOrdinals.FieldProductReplacementCode2 > -1 Then
            m_strProductReplacementCode2 = If(Not drReader.IsDBNull(oOrdinals.FieldProductReplacementCode2), drReader.Item(oOrdinals.FieldProductReplacementCode2), Nothing)
        End If

        ' Min and max price are not compared with each other or with ProductPrice. A row whose
        ' minimum exceeds its maximum loads unchanged, and any check must happen elsewhere.
        If oOrdinals.FieldProductMinPrice > -1 Then
            m_decProductMinPrice = If(Not drReader.IsDBNull(oOrdinals.FieldProductMinPrice), CDec(drReader.Item(oOrdinals.FieldProductMinPrice)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldProductGLCode > -1 Then
            m_strProductGLCode = If(Not drReader.IsDBNull(oOrdinals.FieldProductGLCode), drReader.Item(oOrdinals.FieldProductGLCode), Nothing)
        End If

        If oOrdinals.FieldProductCategoryID > -1 Then
            ' DirectCast only unboxes a value that already is a Guid, so this column must come
            ' back as uniqueidentifier. A string holding a GUID is not parsed here; it raises
            ' InvalidCastException.
            m_gProductCategoryID = If(Not drReader.IsDBNull(oOrdinals.FieldProductCategoryID), DirectCast(drReader.Item(oOrdinals.FieldProductCategoryID), Guid), CType(Nothing, Guid?))
        End If

        ' FeightCost is spelled as it stands in both the ordinal and the field. A NULL column
        ' leaves it empty, like the other NULL-checked cost columns.
        If oOrdinals.FieldProductFeightCost > -1 Then
            m_decProductFeightCost = If(Not drReader.IsDBNull(oOrdinals.FieldProductFeightCost), CDec(drReader.Item(oOrdinals.FieldProductFeightCost)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldProductExcludeOrderSearch > -1 Then
            m_blnProductExcludeOrderSearch = If(Not drReader.IsDBNull(oOrdinals.FieldProductExcludeOrderSearch), CBool(drReader.Item(oOrdinals.FieldProductExcludeOrderSearch)), CType(Nothing, Boolean?))
        End If

        ' ProductAveWeight is read from its own column and is not derived here from quantity and
        ' weight.
        If oOrdinals.FieldProductAveWeight > -1 Then
            m_decProductAveWeight = If(Not drReader.IsDBNull(oOrdinals.FieldProductAveWeight), CDec(drReader.Item(oOrdinals.FieldProductAveWeight)), CType(Nothing, Decimal?))
        End If

        If oOrdinals.FieldIsEnableCarton > -1 Then
            m_blnIsEnableCarton = If(Not drReader.IsDBNull(oOrdinals.FieldIsEnableCarton), CBool(drReader.Item(oOrdinals.FieldIsEnableCarton)), CType(Nothing, Boolean?))
        End If

        If oOrdinals.FieldProductMarkProduction > -1 Then
            m_blnProductMarkProduction = If(Not drReader.IsDBNull(oOrdinals.FieldProductMarkProduction), CBool(drReader.Item(oOrdinals.FieldProductMarkProduction)), CType(Nothing, Boolean?))
        End If

        If oOrdinals.FieldProductOnCost > -1 Then
            m_decProductOnCost = If(Not drReader.IsDBNull(oOrdinals.FieldProductOnCost), CDec(drReader.Item(oOrdinals.FieldProductOnCost)), CType(Nothing, Decimal?))
        End If

        ' On-hold, like the other flags from ProductTax onward, keeps NULL apart from False. A
        ' product with no recorded on-hold state is not treated here as not on hold.
        If oOrdinals.FieldProductOnHold > -1 Then
            m_blnProductOnHold = If(Not drReader.IsDBNull(oOrdinals.FieldProductOnHold), CBool(drReader.Item(oOrdinals.FieldProductOnHold)), CType(Nothing, Boolean?))
        End If

        ' MaxPrice is the last column read. Any ordinal left at -1 anywhere above means that field
        ' simply keeps its default after construction, with no error raised.
        If oOrdinals.FieldProductMaxPrice > -1 Then
            m_decProductMaxPrice = If(Not drReader.IsDBNull(oOrdinals.FieldProductMaxPrice), CDec(drReader.Item(oOrdinals.FieldProductMaxPrice)), CType(Nothing, Decimal?))
        End If

    End Sub

#End Region


#Region "  INotifyPropertyChanged Support  "

    ''' <summary>
    ''' strPropertyName must match the property name exactly, because bound listeners refresh by
    ''' that string. Per PropertyChangedEventArgs, Nothing or an empty string signals that every
    ''' property changed. RaiseEvent does nothing when no handler is attached.
    ''' </summary>
    Protected Sub RaisePropertyChanged(strPropertyName As String)
        ' Me is passed as the sender, so a handler attached to many products can tell which one
        ' changed. A new PropertyChangedEventArgs is built on each call.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
    End Sub

#End Region

End Class

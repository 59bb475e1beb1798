' Keeps one product record in memory and maps a SqlDataReader row onto it by column position. The
' parameterless constructor marks the object as new. The reader constructor fills the backing
' fields directly instead of going through property setters. So loading never sets the dirty flag
' and never raises PropertyChanged. Option Strict Off is what lets the untyped reader values that
' come from the If(...) expressions be assigned to the fields without explicit casts.
Option Strict Off

Imports System.ComponentModel
Imports System.Data.SqlClient
Partial Friend Class DbSmsProduct
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Nullable so that a missing maximum price (a null column 78) can be told apart from a real
    ''' value of zero.
    ''' </summary>
    Public Property ProductMaxPrice() As Decimal?

        Get
            Return m_decProductMaxPrice
        End Get
        Set(ByVal value As Decimal?)
            ' Object.Equals handles Nothing on either side. Setting 10.5 over 10.5, or Nothing
            ' over Nothing, changes nothing. Setting Nothing over 10.5 marks the record dirty and
            ' raises the event.
            If Not Object.Equals(m_decProductMaxPrice, value) Then
                m_decProductMaxPrice = value
                ' Set before the event, so handlers that check the dirty state already see True.
                m_blnIsDirty = True
                RaisePropertyChanged("ProductMaxPrice")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only this constructor sets the new flag. Objects built from a reader keep the field's
    ''' default value instead.
    ''' </summary>
    Public Sub New()
        m_blnIsNew = True
    End Sub

    ' Returns an Instance populated with data from a SqlDataReader
    Protected Sub New(ByVal drReader As SqlDataReader)

        ' Every column is read by ordinal. The query feeding this reader must return exactly this
        ' column order. Inserting or reordering a column shifts every mapping below and usually
        ' throws on a cast. Columns 0 to 29 and column 31 have no DBNull check, so a null in any
        ' of them makes CType throw InvalidCastException.
        m_intProductID = CType(drReader.Item(0), Integer)
        m_strProductPLUCode = CType(drReader.Item(1), String)
        m_intProductTypeID = CType(drReader.Item(2), Integer)
        m_strProductDescription = CType(drReader.Item(3), String)
        m_intProductPackagingID = CType(drReader.Item(4), Integer)
        m_decProductPrice = CType(drReader.Item(5), Decimal)
        m_decPriceLvl1 = CType(drReader.Item(6), Decimal)
        m_decPriceLvl2 = CType(drReader.Item(7), Decimal)
        m_decPriceLvl3 = CType(drReader.Item(8), Decimal)
        m_decPriceLvl4 = CType(drReader.Item(9), Decimal)
        m_decPriceLvl5 = CType(drReader.Item(10), Decimal)
        m_decPriceLvl6 = CType(drReader.Item(11), Decimal)
        m_decPriceLvl7 = CType(drReader.Item(12), Decimal)
        m_decPriceLvl8 = CType(drReader.Item(13), Decimal)
        m_decPriceLvl9 = CType(drReader.Item(14), Decimal)
        m_decPriceLvl10 = CType(drReader.Item(15), Decimal)
        m_decPriceLvl11 = CType(drReader.Item(16), Decimal)
        m_decPriceLvl12 = CType(drReader.Item(17), Decimal)
        m_decPriceLvl13 = CType(drReader.Item(18), Decimal)
        m_decPriceLvl14 = CType(drReader.Item(19), Decimal)
        m_decPriceLvl15 = CType(drReader.Item(20), Decimal)
        m_decPriceLvl16 = CType(drReader.Item(21), Decimal)
        m_decPriceLvl17 = CType(drReader.Item(22), Decimal)
        m_decPriceLvl18 = CType(drReader.Item(23), Decimal)
        m_decPriceLvl19 = CType(drReader.Item(24), Decimal)
        m_decPriceLvl20 = CType(drReader.Item(25), Decimal)
        m_blnProductInactive = CType(drReader.Item(26), Boolean)
        m_blnProductWeightBased = CType(drReader.Item(27), Boolean)
        m_lngProductEANBarcode = CType(drReader.Item(28), Long)
        m_strCyhperType = CType(drReader.Item(29), String)

        ' Pattern for nullable columns: on DBNull the assignment is skipped and the field keeps
        ' whatever initial value it has.
        If drReader.IsDBNull(30) = False Then
            m_shtCompanyTypeID = CType(drReader.Item(30), Short)
        End If

        m_strProductAccountingCode = CType(drReader.Item(31), String)

        If drReader.IsDBNull(32) = False Then
            m_blnProductTax = CType(drReader.Item(32), Boolean)
        End If

        If drReader.IsDBNull(33) = False Then
            m_intProductLocationID = CType(drReader.Item(33), Integer)
        End If

        If drReader.IsDBNull(34) = False Then
            m_decProductWeight = CType(drReader.Item(34), Decimal)

        End If
        ' This form assigns Nothing explicitly when the column is DBNull, instead of leaving the
        ' field untouched. The expression's type is Object. Assigning it without a cast relies on
        ' Option Strict Off, and the conversion happens at run time.
        m_strProductTypeOrder = If(drReader.IsDBNull(35), Nothing, drReader.Item(35))

        If drReader.IsDBNull(36) = False Then
            m_shtSpecieCode = CType(drReader.Item(36), Short)
        End If

        If drReader.IsDBNull(37) = False Then
            m_intProductAreaID = CType(drReader.Item(37), Integer)
        End If

        If drReader.IsDBNull(38) = False Then
            m_intProductGroupID = CType(drReader.Item(38), Integer)
        End If

        If drReader.IsDBNull(39) = False Then

            m_decProductCost = CType(drReader.Item(39), Decimal)
        End If

        If drReader.IsDBNull(40) = False Then
            m_blnProductOrderWarn = CType(drReader.Item(40), Boolean)
        End If

        ' Free-text columns use the same Nothing-on-null form as column 35, so a missing value
        ' becomes Nothing rather than DBNull.
        m_strProductCustomText1 = If(drReader.IsDBNull(41), Nothing, drReader.Item(41))
        m_strProductCustomText2 = If(drReader.IsDBNull(42), Nothing, drReader.Item(42))
        m_strProductCustomerCode = If(drReader.IsDBNull(43), Nothing, drReader.Item(43))

        If drReader.IsDBNull(44) = False Then

            m_blnProductIsSynch = CType(drReader.Item(44), Boolean)
        End If

        If drReader.IsDBNull(45) = False Then
            m_intPackSizeID = CType(drReader.Item(45), Integer)
        End If

        If drReader.IsDBNull(46) = False Then
            m_dProductLastSyncBL = CType(drReader.Item(46), Date)
        End If

        If drReader.IsDBNull(47) = False Then
            m_dProductLastSyncBN = CType(drReader.Item(47), Date)
        End If

        If drReader.IsDBNull(48) = False Then
            m_dProductLastSyncFS = CType(drReader.Item(48), Date)
        End If

        m_strProductBrandName = If(drReader.IsDBNull(49), Nothing, drReader.Item(49))

        If drReader.IsDBNull(50) = False Then

            m_intUnitOfMeasureID = CType(drReader.Item(50), Integer)
        End If

        If drReader.IsDBNull(51) = False Then

            m_decProductCurrentQTY = CType(drReader.Item(51), Decimal)
        End If

        If drReader.IsDBNull(52) = False Then

            m_decProductCurrentWeight = CType(drReader.Item(52), Decimal)
        End If

        ' Price levels 21 to 30 are null-checked, unlike levels 1 to 20 (columns 6 to 25), which
        ' are cast unconditionally and must be non-null.
        If drReader.IsDBNull(53) = False Then

            m_decPriceLvl21 = CType(drReader.Item(53), Decimal)
        End If

        If drReader.IsDBNull(54) = False Then

            m_decPriceLvl22 = CType(drReader.Item(54), Decimal)
        End If

        If drReader.IsDBNull(55) = False Then

            m_decPriceLvl23 = CType(drReader.Item(55), Decimal)
        End If

        If drReader.IsDBNull(56) = False Then

            m_decPriceLvl24 = CType(drReader.Item(56), Decimal)
        End If

        If drReader.IsDBNull(57) = False Then

            m_decPriceLvl25 = CType(drReader.Item(57), Decimal)
        End If

        If drReader.IsDBNull(58) = False Then

            m_decPriceLvl26 = CType(drReader.Item(58), Decimal)
        End If

        If drReader.IsDBNull(59) = False Then

            m_decPriceLvl27 = CType(drReader.Item(59), Decimal)
        End If

        If drReader.IsDBNull(60) = False Then

            m_decPriceLvl28 = CType(drReader.Item(60), Decimal)
        End If

        If drReader.IsDBNull(61) = False Then

            m_decPriceLvl29 = CType(drReader.Item(61), Decimal)
        End If

        If drReader.IsDBNull(62) = False Then

            m_decPriceLvl30 = CType(drReader.Item(62), Decimal)
        End If

        ' Columns 63 to 67 continue the Nothing-on-null text mapping.
        m_strProductCustomText3 = If(drReader.IsDBNull(63), Nothing, drReader.Item(63))
        m_strProductCustomText4 = If(drReader.IsDBNull(64), Nothing, drReader.Item(64))
        m_strProductCustomText5 = If(drReader.IsDBNull(65), Nothing, drReader.Item(65))
        m_strProductReplacementCode1 = If(drReader.IsDBNull(66), Nothing, drReader.Item(66))
        m_strProductReplacementCode2 = If(drReader.IsDBNull(67), Nothing, drReader.Item(67))

        If drReader.IsDBNull(68) = False Then

            m_decProductMinPrice = CType(drReader.Item(68), Decimal)
        End If

        m_strProductGLCode = If(drReader.IsDBNull(69), Nothing, drReader.Item(69))

        If drReader.IsDBNull(70) = False Then
            ' CType unboxes the reader value to Guid, so the column must come back as a
            ' uniqueidentifier, or the cast fails.
            m_gProductCategoryID = CType(drReader.Item(70), Guid)
        End If

        If drReader.IsDBNull(71) = False Then

            m_decProductFeightCost = CType(drReader.Item(71), Decimal)
        End If

        If drReader.IsDBNull(72) = False Then
            m_blnProductExcludeOrderSearch = CType(drReader.Item(72), Boolean)
        End If

        If drReader.IsDBNull(73) = False Then
            m_decProductAveWeight = CType(drReader.Item(73), Decimal)
        End If

        If drReader.IsDBNull(74) = False Then
            m_blnIsEnableCarton = CType(drReader.Item(74), Boolean)
        End If

        If drReader.IsDBNull(75) = False Then
            m_blnProductMarkProduction = CType(drReader.Item(75), Boolean)
        End If

        If drReader.IsDBNull(76) = False Then

            m_decProductOnCost = CType(drReader.Item(76), Decimal)
        End If

        If drReader.IsDBNull(77) = False Then
            m_blnProductOnHold = CType(drReader.Item(77), Boolean)
        End If

        If drReader.IsDBNull(78) = False Then

            ' Written to the backing field rather than through ProductMaxPrice. That avoids a
            ' PropertyChanged event and a dirty flag during loading. A null column 78 leaves the
            ' field at its initial value.
            m_decProductMaxPrice = CType(drReader.Item(78), Decimal)
        End If


    End Sub

End Class

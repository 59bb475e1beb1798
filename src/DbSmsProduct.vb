Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Reflection
Partial Friend Class DbSmsProduct
    Implements INotifyPropertyChanged

#Region " Properties, Constants, Member Fields, and Events "
    ' Raise PropertyChangedEvent when the user sets the value for the property
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The class is Friend, so this Public constant can only be reached from code in the same
    ''' assembly. Being a Const, its value is fixed at compile time and written into each place that
    ''' reads it; it is not looked up at run time.
    ''' </summary>
    Public Const SQLTIMEOUT As Integer = 30000
    ''' <summary>
    ''' Protected, so besides this class, any class that inherits from it can read the name. The
    ''' value is a compile-time constant string, so it cannot differ from one instance to another.
    ''' </summary>
    Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"
    ''' <summary>
    ''' The private fields below hold the data of the public properties that share their names. Code
    ''' inside the class that writes to one of these fields directly skips the equality check, the
    ''' dirty flag and the change notice that each setter applies.
    ''' </summary>
    Private m_intProductID As Int32
    ''' <summary>
    ''' String fields start as Nothing in a new instance. The first assignment of "" to
    ''' ProductPLUCode therefore counts as a change: it marks the record dirty and raises a notice.
    ''' </summary>
    Private m_strProductPLUCode As String
    Private m_intProductTypeID As Int32
    Private m_strProductDescription As String
    Private m_intProductPackagingID As Int32
    ''' <summary>
    ''' Plain Decimal fields such as this one start at 0, Boolean fields start at False, and Int32
    ''' or Int64 fields start at 0. Only the fields declared as Nullable start without any value.
    ''' </summary>
    Private m_decProductPrice As Decimal
    Private m_decPriceLvl1 As Decimal
    Private m_decPriceLvl2 As Decimal
    Private m_decPriceLvl3 As Decimal
    Private m_decPriceLvl4 As Decimal
    Private m_decPriceLvl5 As Decimal
    Private m_decPriceLvl6 As Decimal
    Private m_decPriceLvl7 As Decimal
    Private m_decPriceLvl8 As Decimal
    Private m_decPriceLvl9 As Decimal
    Private m_decPriceLvl10 As Decimal
    Private m_decPriceLvl11 As Decimal
    Private m_decPriceLvl12 As Decimal
    Private m_decPriceLvl13 As Decimal
    Private m_decPriceLvl14 As Decimal
    Private m_decPriceLvl15 As Decimal
    Private m_decPriceLvl16 As Decimal
    Private m_decPriceLvl17 As Decimal
    Private m_decPriceLvl18 As Decimal
    Private m_decPriceLvl19 As Decimal
    Private m_decPriceLvl20 As Decimal
    ''' <summary>
    ''' This is a plain Boolean, unlike the three-state flags further down. A new instance therefore
    ''' reads False here, never "no value".
    ''' </summary>
    Private m_blnProductInactive As Boolean
    Private m_blnProductWeightBased As Boolean
    ''' <summary>
    ''' Int64 reaches 9,223,372,036,854,775,807. Any code of 18 digits or fewer always fits, while
    ''' some 19-digit numbers are out of range and fail during conversion.
    ''' </summary>
    Private m_lngProductEANBarcode As Int64
    Private m_strCyhperType As String
    ''' <summary>
    ''' A Nullable field starts with HasValue False. When Object.Equals gets two such values, both
    ''' box to Nothing and compare as equal. That is why assigning Nothing over an unset field is a
    ''' no-op.
    ''' </summary>
    Private m_shtCompanyTypeID As Nullable(Of Int16)
    Private m_strProductAccountingCode As String
    Private m_blnProductTax As Nullable(Of Boolean)
    Private m_intProductLocationID As Nullable(Of Int32)
    Private m_decProductWeight As Nullable(Of Decimal)
    Private m_strProductTypeOrder As String
    Private m_shtSpecieCode As Nullable(Of Int16)
    Private m_intProductAreaID As Nullable(Of Int32)
    Private m_intProductGroupID As Nullable(Of Int32)
    Private m_decProductCost As Nullable(Of Decimal)
    Private m_blnProductOrderWarn As Nullable(Of Boolean)
    Private m_strProductCustomText1 As String
    Private m_strProductCustomText2 As String
    Private m_strProductCustomerCode As String
    Private m_blnProductIsSynch As Nullable(Of Boolean)
    Private m_intPackSizeID As Nullable(Of Int32)
    Private m_dProductLastSyncBL As Nullable(Of Date)
    Private m_dProductLastSyncBN As Nullable(Of Date)
    Private m_dProductLastSyncFS As Nullable(Of Date)
    Private m_strProductBrandName As String
    Private m_intUnitOfMeasureID As Nullable(Of Int32)
    Private m_decProductCurrentQTY As Nullable(Of Decimal)
    Private m_decProductCurrentWeight As Nullable(Of Decimal)
    Private m_decPriceLvl21 As Nullable(Of Decimal)
    Private m_decPriceLvl22 As Nullable(Of Decimal)
    Private m_decPriceLvl23 As Nullable(Of Decimal)
    Private m_decPriceLvl24 As Nullable(Of Decimal)
    Private m_decPriceLvl25 As Nullable(Of Decimal)
    Private m_decPriceLvl26 As Nullable(Of Decimal)
    Private m_decPriceLvl27 As Nullable(Of Decimal)
    Private m_decPriceLvl28 As Nullable(Of Decimal)
    Private m_decPriceLvl29 As Nullable(Of Decimal)
    Private m_decPriceLvl30 As Nullable(Of Decimal)
    Private m_strProductCustomText3 As String
    Private m_strProductCustomText4 As String
    Private m_strProductCustomText5 As String
    Private m_strProductReplacementCode1 As String
    Private m_strProductReplacementCode2 As String
    Private m_decProductMinPrice As Nullable(Of Decimal)
    Private m_strProductGLCode As String
    ''' <summary>
    ''' Guid compares by its full value. Two Guid values parsed separately from the same text are
    ''' equal, so assigning one over the other causes no notice and does not mark the record dirty.
    ''' </summary>
    Private m_gProductCategoryID As Nullable(Of Guid)
    Private m_decProductFeightCost As Nullable(Of Decimal)
    Private m_blnProductExcludeOrderSearch As Nullable(Of Boolean)
    Private m_decProductAveWeight As Nullable(Of Decimal)
    Private m_blnIsEnableCarton As Nullable(Of Boolean)
    Private m_blnProductMarkProduction As Nullable(Of Boolean)
    Private m_decProductOnCost As Nullable(Of Decimal)
    Private m_blnProductOnHold As Nullable(Of Boolean)
    Private m_decProductMaxPrice As Nullable(Of Decimal)

    Private m_blnIsNew As Boolean
    ''' <summary>
    ''' Every setter except ProductID sets this to True, and only when the new value differs from
    ''' the stored one. No setter ever sets it back to False, so once any edited property changes it
    ''' stays True until it is reset directly.
    ''' </summary>
    Private m_blnIsDirty As Boolean

    ''' <summary>
    ''' The key is a plain Int32, not a Nullable. A new instance reports 0 here, and a caller cannot
    ''' tell that apart from a real key value of 0 by reading this property.
    ''' </summary>
    Public Property ProductID As Int32

        Get
            ' Each getter in this class returns its field directly, with no conversion or loading
            ' step. Reading any property never changes the dirty flag and never raises a notice.
            Return m_intProductID
        End Get
        Set(xValue As Int32)
            ' Unlike every other setter in this class, this one never sets m_blnIsDirty. Changing
            ' only the ID still raises the change notice, but the record is not flagged as
            ' changed. Do not rely on the dirty flag to show that the key was reassigned.
            If Not Object.Equals(m_intProductID, xValue) Then
                m_intProductID = xValue
                ' The literal string must match the property name exactly. Listeners of
                ' INotifyPropertyChanged match on that name, so if a property is renamed and this
                ' string is not updated, bound controls stop seeing its changes.
                RaisePropertyChanged("ProductID")
            End If
        End Set

    End Property


    ''' <summary>
    ''' The setter trims nothing and checks no format or length. "A1" and "A1 " are stored as
    ''' different values, and each one counts as a change over the other.
    ''' </summary>
    Public Property ProductPLUCode As String

        Get
            Return m_strProductPLUCode
        End Get
        Set(xValue As String)
            ' Each setter stores the value first, then flags the record, then raises the notice.
            ' Because of that order, a PropertyChanged handler that reads this property or the
            ' dirty field already sees the new state. The equality guard stops a binding that
            ' writes back an unchanged value from marking the record dirty or raising a needless
            ' notice. Object.Equals boxes both arguments on every assignment, so value types are
            ' compared with their own Equals.
            If Not Object.Equals(m_strProductPLUCode, xValue) Then
                m_strProductPLUCode = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductPLUCode")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Worked example: ProductTypeID goes from 3 to 4 and then back to 3. Each step passes the
    ''' guard, so two notices are raised. The dirty flag stays True even though the final value
    ''' matches the starting one.
    ''' </summary>
    Public Property ProductTypeID As Int32

        Get
            Return m_intProductTypeID
        End Get
        Set(xValue As Int32)
            ' Both Int32 arguments are boxed, and boxed integers compare by value. Assigning 4
            ' over a stored 4 is a no-op, while 4 over 5 stores, flags and notifies.
            If Not Object.Equals(m_intProductTypeID, xValue) Then
                m_intProductTypeID = xValue
                m_blnIsDirty = True
                ' If a handler of this notice throws, the exception comes out of the setter call.
                ' By then the field already holds the new value and the dirty flag is already
                ' True, so neither is rolled back.
                RaisePropertyChanged("ProductTypeID")
            End If
        End Set

    End Property


    ''' <summary>
    ''' No length limit or trimming is applied. Whatever text the caller passes, including very long
    ''' text or text with only spaces, is stored exactly as given.
    ''' </summary>
    Public Property ProductDescription As String

        Get
            Return m_strProductDescription
        End Get
        Set(xValue As String)
            ' Strings compare ordinally and case-sensitively. Changing "abc" to "ABC" counts as an
            ' edit. So does replacing Nothing with "" or the reverse, even though both may look
            ' empty on screen.
            If Not Object.Equals(m_strProductDescription, xValue) Then
                m_strProductDescription = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductDescription")
            End If
        End Set

    End Property


    ''' <summary>
    ''' This is a plain Int32, so it can never hold Nothing. A new instance reports 0 here, whereas
    ''' PackSizeID, a Nullable(Of Int32), can stay empty.
    ''' </summary>
    Public Property ProductPackagingID As Int32

        Get
            Return m_intProductPackagingID
        End Get
        Set(xValue As Int32)
            If Not Object.Equals(m_intProductPackagingID, xValue) Then
                m_intProductPackagingID = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductPackagingID")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Setting this price leaves PriceLvl1 to PriceLvl30 and ProductMinPrice unchanged. The setter
    ''' also makes no check against ProductMinPrice, so a value below it is accepted.
    ''' </summary>
    Public Property ProductPrice As Decimal

        Get
            Return m_decProductPrice
        End Get
        Set(xValue As Decimal)
            ' Object.Equals boxes both values, and boxed decimals compare by numeric value,
            ' ignoring scale. Setting 5.50 over a stored 5.5 therefore counts as no change: there
            ' is no dirty flag and no notice. The field also keeps the old 5.5, so text formatted
            ' from it still shows one decimal place. The same holds for every Decimal and
            ' Nullable(Of Decimal) property in this class.
            If Not Object.Equals(m_decProductPrice, xValue) Then
                m_decProductPrice = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductPrice")
            End If
        End Set

    End Property


    ''' <summary>
    ''' The setter does no range check, so negative prices and 0 are accepted like any other
    ''' Decimal.
    ''' </summary>
    Public Property PriceLvl1 As Decimal

        Get
            Return m_decPriceLvl1
        End Get
        Set(xValue As Decimal)
            ' Levels 1 to 20 are plain Decimal and can never be empty. A new record holds 0 for
            ' each of them, and that 0 cannot be told apart from a price of zero that was set on
            ' purpose.
            If Not Object.Equals(m_decPriceLvl1, xValue) Then
                m_decPriceLvl1 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl1")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Each price level raises a notice only under its own name. A view that shows several levels
    ''' gets one notice for each level that actually changed. Setting a level to its current value
    ''' sends nothing.
    ''' </summary>
    Public Property PriceLvl2 As Decimal

        Get
            Return m_decPriceLvl2
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl2, xValue) Then
                m_decPriceLvl2 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl2")
            End If
        End Set

    End Property


    Public Property PriceLvl3 As Decimal

        Get
            Return m_decPriceLvl3
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl3, xValue) Then
                m_decPriceLvl3 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl3")
            End If
        End Set

    End Property


    Public Property PriceLvl4 As Decimal

        Get
            Return m_decPriceLvl4
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl4, xValue) Then
                m_decPriceLvl4 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl4")
            End If
        End Set

    End Property


    Public Property PriceLvl5 As Decimal

        Get
            Return m_decPriceLvl5
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl5, xValue) Then
                m_decPriceLvl5 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl5")
            End If
        End Set

    End Property


    Public Property PriceLvl6 As Decimal

        Get
            Return m_decPriceLvl6
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl6, xValue) Then
                m_decPriceLvl6 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl6")
            End If
        End Set

    End Property


    Public Property PriceLvl7 As Decimal

        Get
            Return m_decPriceLvl7
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl7, xValue) Then
                m_decPriceLvl7 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl7")
            End If
        End Set

    End Property


    Public Property PriceLvl8 As Decimal

        Get
            Return m_decPriceLvl8
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl8, xValue) Then
                m_decPriceLvl8 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl8")
            End If
        End Set

    End Property


    Public Property PriceLvl9 As Decimal

        Get
            Return m_decPriceLvl9
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl9, xValue) Then
                m_decPriceLvl9 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl9")
            End If
        End Set

    End Property


    Public Property PriceLvl10 As Decimal

        Get
            Return m_decPriceLvl10
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl10, xValue) Then
                m_decPriceLvl10 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl10")
            End If
        End Set

    End Property


    Public Property PriceLvl11 As Decimal

        Get
            Return m_decPriceLvl11
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl11, xValue) Then
                m_decPriceLvl11 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl11")
            End If
        End Set

    End Property


    Public Property PriceLvl12 As Decimal

        Get
            Return m_decPriceLvl12
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl12, xValue) Then
                m_decPriceLvl12 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl12")
            End If
        End Set

    End Property


    Public Property PriceLvl13 As Decimal

        Get
            Return m_decPriceLvl13
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl13, xValue) Then
                m_decPriceLvl13 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl13")
            End If
        End Set

    End Property


    Public Property PriceLvl14 As Decimal

        Get
            Return m_decPriceLvl14
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl14, xValue) Then
                m_decPriceLvl14 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl14")
            End If
        End Set

    End Property


    Public Property PriceLvl15 As Decimal

        Get
            Return m_decPriceLvl15
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl15, xValue) Then
                m_decPriceLvl15 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl15")
            End If
        End Set

    End Property


    Public Property PriceLvl16 As Decimal

        Get
            Return m_decPriceLvl16
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl16, xValue) Then
                m_decPriceLvl16 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl16")
            End If
        End Set

    End Property


    Public Property PriceLvl17 As Decimal

        Get
            Return m_decPriceLvl17
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl17, xValue) Then
                m_decPriceLvl17 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl17")
            End If
        End Set

    End Property


    Public Property PriceLvl18 As Decimal

        Get
            Return m_decPriceLvl18
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl18, xValue) Then
                m_decPriceLvl18 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl18")
            End If
        End Set

    End Property


    Public Property PriceLvl19 As Decimal

        Get
            Return m_decPriceLvl19
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl19, xValue) Then
                m_decPriceLvl19 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl19")
            End If
        End Set

    End Property


    Public Property PriceLvl20 As Decimal

        Get
            Return m_decPriceLvl20
        End Get
        Set(xValue As Decimal)
            If Not Object.Equals(m_decPriceLvl20, xValue) Then
                m_decPriceLvl20 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl20")
            End If
        End Set

    End Property


    ''' <summary>
    ''' A new instance reads False here until the caller assigns True.
    ''' </summary>
    Public Property ProductInactive As Boolean

        Get
            Return m_blnProductInactive
        End Get
        Set(xValue As Boolean)
            If Not Object.Equals(m_blnProductInactive, xValue) Then
                m_blnProductInactive = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductInactive")
            End If
        End Set

    End Property


    ''' <summary>
    ''' This flag is not tied to ProductWeight or ProductAveWeight. Setting it to True neither
    ''' requires nor sets a weight, and changing a weight does not touch this flag.
    ''' </summary>
    Public Property ProductWeightBased As Boolean

        Get
            Return m_blnProductWeightBased
        End Get
        Set(xValue As Boolean)
            If Not Object.Equals(m_blnProductWeightBased, xValue) Then
                m_blnProductWeightBased = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductWeightBased")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Any Int64 is accepted, including 0 and negative numbers. No length or check-digit test runs
    ''' before the value is stored.
    ''' </summary>
    Public Property ProductEANBarcode As Int64

        Get
            Return m_lngProductEANBarcode
        End Get
        Set(xValue As Int64)
            ' An Int64 holds no leading zeros. A code entered as 0012345678905 is stored and read
            ' back as 12345678905. Any display or export that needs the full width must pad it
            ' again.
            If Not Object.Equals(m_lngProductEANBarcode, xValue) Then
                m_lngProductEANBarcode = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductEANBarcode")
            End If
        End Set

    End Property


    ''' <summary>
    ''' The name is used as it stands. The setter applies the same ordinal, case-sensitive string
    ''' comparison as the other String properties.
    ''' </summary>
    Public Property CyhperType As String

        Get
            Return m_strCyhperType
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strCyhperType, xValue) Then
                m_strCyhperType = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("CyhperType")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Int16 limits values to -32768 through 32767. In Visual Basic, converting a larger Integer
    ''' into this property throws OverflowException unless integer overflow checks are turned off.
    ''' Nothing and 0 are distinct values here.
    ''' </summary>
    Public Property CompanyTypeID As Nullable(Of Int16)

        Get
            Return m_shtCompanyTypeID
        End Get
        Set(xValue As Nullable(Of Int16))
            If Not Object.Equals(m_shtCompanyTypeID, xValue) Then
                m_shtCompanyTypeID = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyTypeID")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Object.Equals on strings is ordinal whatever the Option Compare setting is. Under Option
    ''' Compare Text, VB's = operator may treat "ab" and "AB" as equal, yet this setter still sees
    ''' them as a change.
    ''' </summary>
    Public Property ProductAccountingCode As String

        Get
            Return m_strProductAccountingCode
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductAccountingCode, xValue) Then
                m_strProductAccountingCode = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductAccountingCode")
            End If
        End Set

    End Property


    Public Property ProductTax As Nullable(Of Boolean)

        Get
            Return m_blnProductTax
        End Get
        Set(xValue As Nullable(Of Boolean))
            ' With a three-state Boolean, Nothing and False are different values. Clearing a False
            ' to Nothing marks the record dirty and raises a notice, while assigning Nothing over
            ' Nothing compares equal and does nothing.
            If Not Object.Equals(m_blnProductTax, xValue) Then
                m_blnProductTax = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductTax")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Nothing means no value is set, and 0 is a real value. Test with HasValue before reading
    ''' .Value, because .Value on an unset Nullable throws InvalidOperationException.
    ''' </summary>
    Public Property ProductLocationID As Nullable(Of Int32)

        Get
            Return m_intProductLocationID
        End Get
        Set(xValue As Nullable(Of Int32))
            If Not Object.Equals(m_intProductLocationID, xValue) Then
                m_intProductLocationID = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductLocationID")
            End If
        End Set

    End Property


    Public Property ProductWeight As Nullable(Of Decimal)

        Get
            Return m_decProductWeight
        End Get
        Set(xValue As Nullable(Of Decimal))
            ' Nothing and 0 are distinct values. Clearing a weight of 0 to Nothing marks the
            ' record dirty, and a weight of 0 cannot stand in for "no weight recorded" when the
            ' value is read back.
            If Not Object.Equals(m_decProductWeight, xValue) Then
                m_decProductWeight = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductWeight")
            End If
        End Set

    End Property


    ''' <summary>
    ''' The value is held as text, so any comparison goes character by character. "10" therefore
    ''' sorts before "9", unlike the numbers 10 and 9.
    ''' </summary>
    Public Property ProductTypeOrder As String

        Get
            Return m_strProductTypeOrder
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductTypeOrder, xValue) Then
                m_strProductTypeOrder = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductTypeOrder")
            End If
        End Set

    End Property


    ''' <summary>
    ''' This property has the same Int16 range as CompanyTypeID. A value outside -32768 through
    ''' 32767 fails during conversion, before the setter runs.
    ''' </summary>
    Public Property SpecieCode As Nullable(Of Int16)

        Get
            Return m_shtSpecieCode
        End Get
        Set(xValue As Nullable(Of Int16))
            If Not Object.Equals(m_shtSpecieCode, xValue) Then
                m_shtSpecieCode = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("SpecieCode")
            End If
        End Set

    End Property


    ''' <summary>
    ''' A Nullable that holds a value boxes to its underlying Int32. Object.Equals then compares the
    ''' numbers, so assigning 5 over a stored 5 is a no-op, while 5 over Nothing is a change.
    ''' </summary>
    Public Property ProductAreaID As Nullable(Of Int32)

        Get
            Return m_intProductAreaID
        End Get
        Set(xValue As Nullable(Of Int32))
            If Not Object.Equals(m_intProductAreaID, xValue) Then
                m_intProductAreaID = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductAreaID")
            End If
        End Set

    End Property


    ''' <summary>
    ''' In VB, = with a Nullable operand that is Nothing gives Nothing, and If treats Nothing as
    ''' False. When ProductGroupID is unset, If ProductGroupID = 7 and If ProductGroupID &lt;&gt; 7
    ''' both skip their branch.
    ''' </summary>
    Public Property ProductGroupID As Nullable(Of Int32)

        Get
            Return m_intProductGroupID
        End Get
        Set(xValue As Nullable(Of Int32))
            If Not Object.Equals(m_intProductGroupID, xValue) Then
                m_intProductGroupID = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductGroupID")
            End If
        End Set

    End Property


    ''' <summary>
    ''' VB arithmetic on Nullable values is lifted. For example, ProductCost * 3 gives Nothing when
    ''' ProductCost is unset, not 0. Use GetValueOrDefault() where 0 is wanted.
    ''' </summary>
    Public Property ProductCost As Nullable(Of Decimal)

        Get
            Return m_decProductCost
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductCost, xValue) Then
                m_decProductCost = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCost")
            End If
        End Set

    End Property


    ''' <summary>
    ''' For a Boolean that is Nothing, Not gives Nothing, and If treats that as False. When the
    ''' value is unset, both If ProductOrderWarn Then and If Not ProductOrderWarn Then skip their
    ''' branch.
    ''' </summary>
    Public Property ProductOrderWarn As Nullable(Of Boolean)

        Get
            Return m_blnProductOrderWarn
        End Get
        Set(xValue As Nullable(Of Boolean))
            If Not Object.Equals(m_blnProductOrderWarn, xValue) Then
                m_blnProductOrderWarn = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductOrderWarn")
            End If
        End Set

    End Property


    ''' <summary>
    ''' VB's &amp; operator treats Nothing as "", and VB's = operator finds Nothing equal to "". The
    ''' setter, however, keeps them apart, so text that looks equal to VB code can still mark the
    ''' record dirty.
    ''' </summary>
    Public Property ProductCustomText1 As String

        Get
            Return m_strProductCustomText1
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductCustomText1, xValue) Then
                m_strProductCustomText1 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCustomText1")
            End If
        End Set

    End Property


    ''' <summary>
    ''' The custom text properties are independent of each other. No setter copies, clears or checks
    ''' any other property.
    ''' </summary>
    Public Property ProductCustomText2 As String

        Get
            Return m_strProductCustomText2
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductCustomText2, xValue) Then
                m_strProductCustomText2 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCustomText2")
            End If
        End Set

    End Property


    ''' <summary>
    ''' The guard compares only against this instance's own previous value. A code that is already
    ''' used by another record is not detected here.
    ''' </summary>
    Public Property ProductCustomerCode As String

        Get
            Return m_strProductCustomerCode
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductCustomerCode, xValue) Then
                m_strProductCustomerCode = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCustomerCode")
            End If
        End Set

    End Property


    ''' <summary>
    ''' This flag is not changed when ProductLastSyncBL, ProductLastSyncBN or ProductLastSyncFS is
    ''' set, and setting it does not touch them. Changing this flag also marks the record dirty,
    ''' like any other edit.
    ''' </summary>
    Public Property ProductIsSynch As Nullable(Of Boolean)

        Get
            Return m_blnProductIsSynch
        End Get
        Set(xValue As Nullable(Of Boolean))
            If Not Object.Equals(m_blnProductIsSynch, xValue) Then
                m_blnProductIsSynch = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductIsSynch")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Nullable, so an unset pack size is Nothing rather than 0. Compare ProductPackagingID, which
    ''' always holds some number.
    ''' </summary>
    Public Property PackSizeID As Nullable(Of Int32)

        Get
            Return m_intPackSizeID
        End Get
        Set(xValue As Nullable(Of Int32))
            If Not Object.Equals(m_intPackSizeID, xValue) Then
                m_intPackSizeID = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PackSizeID")
            End If
        End Set

    End Property


    ''' <summary>
    ''' The date is stored exactly as given. The setter does no time-zone conversion and does not
    ''' round it.
    ''' </summary>
    Public Property ProductLastSyncBL As Nullable(Of Date)

        Get
            Return m_dProductLastSyncBL
        End Get
        Set(xValue As Nullable(Of Date))
            ' DateTime equality compares ticks only and ignores Kind. A Utc value assigned over a
            ' Local value with the same ticks is treated as unchanged, and the stored Kind is
            ' kept. Putting Nothing over a date, or a date over Nothing, always counts as a
            ' change.
            If Not Object.Equals(m_dProductLastSyncBL, xValue) Then
                m_dProductLastSyncBL = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductLastSyncBL")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Worked example: 10:00:00 and 10:00:00.0000001 differ by one tick. Assigning one over the
    ''' other is therefore a change that marks the record dirty and raises a notice.
    ''' </summary>
    Public Property ProductLastSyncBN As Nullable(Of Date)

        Get
            Return m_dProductLastSyncBN
        End Get
        Set(xValue As Nullable(Of Date))
            If Not Object.Equals(m_dProductLastSyncBN, xValue) Then
                m_dProductLastSyncBN = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductLastSyncBN")
            End If
        End Set

    End Property


    ''' <summary>
    ''' This date is set independently of the other two sync dates. Assigning one of the three
    ''' leaves the others as they were.
    ''' </summary>
    Public Property ProductLastSyncFS As Nullable(Of Date)

        Get
            Return m_dProductLastSyncFS
        End Get
        Set(xValue As Nullable(Of Date))
            If Not Object.Equals(m_dProductLastSyncFS, xValue) Then
                m_dProductLastSyncFS = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductLastSyncFS")
            End If
        End Set

    End Property


    ''' <summary>
    ''' The text is stored without trimming or case changes, so "Acme" and "acme " are different
    ''' values here.
    ''' </summary>
    Public Property ProductBrandName As String

        Get
            Return m_strProductBrandName
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductBrandName, xValue) Then
                m_strProductBrandName = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductBrandName")
            End If
        End Set

    End Property


    ''' <summary>
    ''' An unset unit is Nothing. Code that needs a number must check HasValue or call
    ''' GetValueOrDefault(), which returns 0 for Nothing.
    ''' </summary>
    Public Property UnitOfMeasureID As Nullable(Of Int32)

        Get
            Return m_intUnitOfMeasureID
        End Get
        Set(xValue As Nullable(Of Int32))
            If Not Object.Equals(m_intUnitOfMeasureID, xValue) Then
                m_intUnitOfMeasureID = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("UnitOfMeasureID")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Lifted addition spreads the empty value. For example, 3 + ProductCurrentQTY gives Nothing
    ''' when ProductCurrentQTY is unset. Totals built across many records become Nothing unless each
    ''' value goes through GetValueOrDefault().
    ''' </summary>
    Public Property ProductCurrentQTY As Nullable(Of Decimal)

        Get
            Return m_decProductCurrentQTY
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductCurrentQTY, xValue) Then
                m_decProductCurrentQTY = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCurrentQTY")
            End If
        End Set

    End Property


    ''' <summary>
    ''' This value is not linked to ProductCurrentQTY, ProductWeight or ProductAveWeight. Setting
    ''' any one of them leaves the others untouched.
    ''' </summary>
    Public Property ProductCurrentWeight As Nullable(Of Decimal)

        Get
            Return m_decProductCurrentWeight
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductCurrentWeight, xValue) Then
                m_decProductCurrentWeight = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCurrentWeight")
            End If
        End Set

    End Property


    Public Property PriceLvl21 As Nullable(Of Decimal)

        Get
            Return m_decPriceLvl21
        End Get
        Set(xValue As Nullable(Of Decimal))
            ' From level 21 on, the type is Nullable(Of Decimal), so an unpriced level is Nothing
            ' rather than 0. Code that walks all thirty levels must handle both types. Read
            ' through PropertyInfo.GetValue, an unset level here returns Nothing, while levels 1
            ' to 20 return a boxed 0.
            If Not Object.Equals(m_decPriceLvl21, xValue) Then
                m_decPriceLvl21 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl21")
            End If
        End Set

    End Property


    ''' <summary>
    ''' A level set to 0 has a value and is not equal to Nothing. Setting 0 over an unset level is
    ''' therefore a change that marks the record dirty.
    ''' </summary>
    Public Property PriceLvl22 As Nullable(Of Decimal)

        Get
            Return m_decPriceLvl22
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decPriceLvl22, xValue) Then
                m_decPriceLvl22 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl22")
            End If
        End Set

    End Property


    Public Property PriceLvl23 As Nullable(Of Decimal)

        Get
            Return m_decPriceLvl23
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decPriceLvl23, xValue) Then
                m_decPriceLvl23 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl23")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Moving a value from a Nullable level into a plain level such as PriceLvl1 needs a
    ''' conversion. That conversion throws InvalidOperationException when the Nullable is Nothing.
    ''' The other direction, from plain to Nullable, always succeeds.
    ''' </summary>
    Public Property PriceLvl24 As Nullable(Of Decimal)

        Get
            Return m_decPriceLvl24
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decPriceLvl24, xValue) Then
                m_decPriceLvl24 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl24")
            End If
        End Set

    End Property


    Public Property PriceLvl25 As Nullable(Of Decimal)

        Get
            Return m_decPriceLvl25
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decPriceLvl25, xValue) Then
                m_decPriceLvl25 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl25")
            End If
        End Set

    End Property


    Public Property PriceLvl26 As Nullable(Of Decimal)

        Get
            Return m_decPriceLvl26
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decPriceLvl26, xValue) Then
                m_decPriceLvl26 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl26")
            End If
        End Set

    End Property


    Public Property PriceLvl27 As Nullable(Of Decimal)

        Get
            Return m_decPriceLvl27
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decPriceLvl27, xValue) Then
                m_decPriceLvl27 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl27")
            End If
        End Set

    End Property


    Public Property PriceLvl28 As Nullable(Of Decimal)

        Get
            Return m_decPriceLvl28
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decPriceLvl28, xValue) Then
                m_decPriceLvl28 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl28")
            End If
        End Set

    End Property


    Public Property PriceLvl29 As Nullable(Of Decimal)

        Get
            Return m_decPriceLvl29
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decPriceLvl29, xValue) Then
                m_decPriceLvl29 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl29")
            End If
        End Set

    End Property


    ''' <summary>
    ''' This is the last price level that has a property. Levels 21 to 30 share the Nullable(Of
    ''' Decimal) behaviour described for PriceLvl21.
    ''' </summary>
    Public Property PriceLvl30 As Nullable(Of Decimal)

        Get
            Return m_decPriceLvl30
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decPriceLvl30, xValue) Then
                m_decPriceLvl30 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("PriceLvl30")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Nothing and "" stay distinct here. A caller that wants empty text to mean "unset" must
    ''' normalise the value before assigning it.
    ''' </summary>
    Public Property ProductCustomText3 As String

        Get
            Return m_strProductCustomText3
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductCustomText3, xValue) Then
                m_strProductCustomText3 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCustomText3")
            End If
        End Set

    End Property


    Public Property ProductCustomText4 As String

        Get
            Return m_strProductCustomText4
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductCustomText4, xValue) Then
                m_strProductCustomText4 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCustomText4")
            End If
        End Set

    End Property


    Public Property ProductCustomText5 As String

        Get
            Return m_strProductCustomText5
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductCustomText5, xValue) Then
                m_strProductCustomText5 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCustomText5")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Nothing checks this code against ProductReplacementCode2 or ProductPLUCode. The same text
    ''' may be stored in all three.
    ''' </summary>
    Public Property ProductReplacementCode1 As String

        Get
            Return m_strProductReplacementCode1
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductReplacementCode1, xValue) Then
                m_strProductReplacementCode1 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductReplacementCode1")
            End If
        End Set

    End Property


    Public Property ProductReplacementCode2 As String

        Get
            Return m_strProductReplacementCode2
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductReplacementCode2, xValue) Then
                m_strProductReplacementCode2 = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductReplacementCode2")
            End If
        End Set

    End Property


    ''' <summary>
    ''' When ProductMinPrice is unset, a lifted comparison such as ProductPrice &lt; ProductMinPrice
    ''' gives Nothing, and If treats that as False. A check written that way never fires for records
    ''' that have no minimum.
    ''' </summary>
    Public Property ProductMinPrice As Nullable(Of Decimal)

        Get
            Return m_decProductMinPrice
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductMinPrice, xValue) Then
                m_decProductMinPrice = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductMinPrice")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Trailing or leading spaces are kept. "4000" and "4000 " are therefore different values, and
    ''' replacing one with the other marks the record dirty.
    ''' </summary>
    Public Property ProductGLCode As String

        Get
            Return m_strProductGLCode
        End Get
        Set(xValue As String)
            If Not Object.Equals(m_strProductGLCode, xValue) Then
                m_strProductGLCode = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductGLCode")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Nothing means no category. Any Guid value, once set, is compared in full, and a later read
    ''' returns the same Guid value.
    ''' </summary>
    Public Property ProductCategoryID As Nullable(Of Guid)

        Get
            Return m_gProductCategoryID
        End Get
        Set(xValue As Nullable(Of Guid))
            If Not Object.Equals(m_gProductCategoryID, xValue) Then
                m_gProductCategoryID = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCategoryID")
            End If
        End Set

    End Property


    ''' <summary>
    ''' The name is used as it stands. Lifted addition makes a sum such as ProductCost +
    ''' ProductFeightCost + ProductOnCost equal to Nothing if any one part is unset. For example, 10
    ''' + Nothing + 2 gives Nothing, not 12.
    ''' </summary>
    Public Property ProductFeightCost As Nullable(Of Decimal)

        Get
            Return m_decProductFeightCost
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductFeightCost, xValue) Then
                m_decProductFeightCost = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductFeightCost")
            End If
        End Set

    End Property


    ''' <summary>
    ''' This flag has three states: True, False and Nothing. If treats Nothing as False, so an unset
    ''' value behaves like False in a plain If test.
    ''' </summary>
    Public Property ProductExcludeOrderSearch As Nullable(Of Boolean)

        Get
            Return m_blnProductExcludeOrderSearch
        End Get
        Set(xValue As Nullable(Of Boolean))
            If Not Object.Equals(m_blnProductExcludeOrderSearch, xValue) Then
                m_blnProductExcludeOrderSearch = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductExcludeOrderSearch")
            End If
        End Set

    End Property


    ''' <summary>
    ''' The value is stored as given. No averaging happens here, and ProductWeight and
    ''' ProductCurrentWeight are not read or changed.
    ''' </summary>
    Public Property ProductAveWeight As Nullable(Of Decimal)

        Get
            Return m_decProductAveWeight
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductAveWeight, xValue) Then
                m_decProductAveWeight = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductAveWeight")
            End If
        End Set

    End Property


    ''' <summary>
    ''' GetValueOrDefault() returns False for Nothing. That makes an unset flag explicit where code
    ''' must read it as off.
    ''' </summary>
    Public Property IsEnableCarton As Nullable(Of Boolean)

        Get
            Return m_blnIsEnableCarton
        End Get
        Set(xValue As Nullable(Of Boolean))
            If Not Object.Equals(m_blnIsEnableCarton, xValue) Then
                m_blnIsEnableCarton = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("IsEnableCarton")
            End If
        End Set

    End Property


    ''' <summary>
    ''' If(ProductMarkProduction, True) returns True when the value is unset and the stored value
    ''' otherwise. That is one way to choose a default other than False.
    ''' </summary>
    Public Property ProductMarkProduction As Nullable(Of Boolean)

        Get
            Return m_blnProductMarkProduction
        End Get
        Set(xValue As Nullable(Of Boolean))
            If Not Object.Equals(m_blnProductMarkProduction, xValue) Then
                m_blnProductMarkProduction = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductMarkProduction")
            End If
        End Set

    End Property


    ''' <summary>
    ''' Nullable like ProductCost and ProductFeightCost, so an unset on-cost is Nothing and spreads
    ''' Nothing through lifted arithmetic.
    ''' </summary>
    Public Property ProductOnCost As Nullable(Of Decimal)

        Get
            Return m_decProductOnCost
        End Get
        Set(xValue As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductOnCost, xValue) Then
                m_decProductOnCost = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductOnCost")
            End If
        End Set

    End Property


    ''' <summary>
    ''' When the value is Nothing, = True and = False both give Nothing in VB. Code that must tell
    ''' the three states apart should test HasValue first, then read Value.
    ''' </summary>
    Public Property ProductOnHold As Nullable(Of Boolean)

        Get
            Return m_blnProductOnHold
        End Get
        Set(xValue As Nullable(Of Boolean))
            If Not Object.Equals(m_blnProductOnHold, xValue) Then
                m_blnProductOnHold = xValue
                m_blnIsDirty = True
                RaisePropertyChanged("ProductOnHold")
            End If
        End Set

    End Property

#End Region

End Class

Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Friend Class DbPcsProduct
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Friend limits the class to its own assembly, and Partial lets other declarations of the same
    ''' name add members to it. Each setter compares the old and new value first and does nothing
    ''' when they are equal, so assigning the same value again never notifies views.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    '****************************************************************
    'PUBLIC DECLARATIONS

    Public Const SQLTIMEOUT As Integer = 30000
    ''' <summary>
    ''' Protected lets derived classes read this name. As a Const, its text is copied into each
    ''' place that uses it at compile time, so a changed value reaches those places only once they
    ''' are rebuilt.
    ''' </summary>
    Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"
    ''' <summary>
    ''' ReadOnly fixes only the array reference, which can be assigned only in a Shared constructor
    ''' or initializer. The array's elements can still be overwritten by any code that can reach the
    ''' field.
    ''' </summary>
    Public Shared ReadOnly EscapedSelectFields As String()

    'PRIVATE: ******************************************************************
    'Make all of your table's data members private.
    '    Each variable has a type prefix after m_ (m_str for a String), 
    '    followed by the column name

    Private m_strfldProductCode As String
    ''' <summary>
    ''' A Long holds up to 9,223,372,036,854,775,807, which is 19 digits. Any 13-digit barcode
    ''' number therefore fits without overflow, and so does a 14-digit one.
    ''' </summary>
    Private m_lngfldProductEANBarcode As Long
    ''' <summary>
    ''' String fields start as Nothing, not as an empty string. Each string property of a new
    ''' instance reads Nothing until something assigns it.
    ''' </summary>
    Private m_strfldProductGeneralStatement As String
    Private m_strfldProductDescription As String
    ''' <summary>
    ''' Decimal keeps 28 to 29 significant digits and no rounding is applied here. A weight such as
    ''' 1.2345 is stored exactly as the caller passed it.
    ''' </summary>
    Private m_decfldProductFixWeight As Decimal?
    Private m_decfldProductMinWeight As Decimal?
    Private m_decfldProductMaxWeight As Decimal?
    ''' <summary>
    ''' A Short? starts as Nothing. When it has a value, that value lies between -32768 and 32767.
    ''' </summary>
    Private m_shtfldProductMSAGrade As Short?
    Private m_strfldProductHungStyle As String
    ''' <summary>
    ''' This plain Long field starts at 0, as do the other grade ID fields declared next to it.
    ''' </summary>
    Private m_lngfldMSAGrillGradeID As Long
    Private m_lngfldMSACornGradeID As Long
    Private m_lngfldMSARoastGradeID As Long
    Private m_lngfldMSAStirFryGradeID As Long
    Private m_lngfldMSASlowCookGradeID As Long
    Private m_lngfldMSAThinSliceGradeID As Long
    ''' <summary>
    ''' This Boolean field and the two after it can only hold True or False. A new instance holds
    ''' False.
    ''' </summary>
    Private m_blnfldProductActive As Boolean
    Private m_blnfldProductEnterPieces As Boolean
    Private m_decfldProductPrice As Decimal?
    Private m_blnfldProductUseExpiry As Boolean
    Private m_decfldProductTareWeight As Decimal?
    ''' <summary>
    ''' An Integer? holds Nothing or a value between -2,147,483,648 and 2,147,483,647. Converting a
    ''' larger Long, such as 3,000,000,000, into it throws OverflowException.
    ''' </summary>
    Private m_intfldProductTypeID As Integer?
    Private m_blnfldProductTax As Boolean?
    Private m_blnfldProductWeightBase As Boolean?
    ''' <summary>
    ''' Like fldProductMSAGrade, this is a Short?, so it starts as Nothing and accepts no value
    ''' above 32767.
    ''' </summary>
    Private m_shtfldSpecieCode As Short?
    Private m_strfldProductPackage As String
    Private m_strfldProductGrade As String
    Private m_strfldProductAccountingCode As String
    Private m_decfldProductMinLevel As Decimal?
    Private m_decfldProductValue As Decimal?
    Private m_decfldProductLevel As Decimal?
    Private m_intfldProductPieces As Integer?
    Private m_decfldProductMinLevel2 As Decimal?
    Private m_decfldProductMaxLevel As Decimal?
    Private m_strfldProductLevelDays As String
    Private m_strfldProductLevelDays2 As String
    ''' <summary>
    ''' A Date? starts as Nothing. Nothing is not equal to any date, including Date.MinValue, so "no
    ''' date" and the earliest date stay distinct.
    ''' </summary>
    Private m_dfldProductLastPrint As Date?
    Private m_blnfldProductTriger As Boolean?
    Private m_dfldProductLastWarning As Date?
    Private m_decfldProductMaxLevel2 As Decimal?
    Private m_decfldProductLevelWeight As Decimal?
    Private m_blnfldProductCounter As Boolean?
    Private m_intfldProductShelfSize As Integer?
    Private m_intfldProductPicked As Integer?
    ''' <summary>
    ''' Unlike the plain Long grade IDs, this Long? starts as Nothing rather than 0. Reading it
    ''' before it is assigned therefore gives no value.
    ''' </summary>
    Private m_lngfldProductLocationID As Long?
    Private m_strfldProductCustCode As String
    Private m_blnfldProductNonInventory As Boolean?
    Private m_decfldProductPackets As Decimal?
    Private m_decfldProductPacked As Decimal?
    Private m_decfldProductPackedWeight As Decimal?
    Private m_strfldProductNutritionAllergens As String
    Private m_strfldProductNutritionIngredients As String
    Private m_decfldProductNutritionPotassium As Decimal?
    Private m_decfldProductNutritionSodium As Decimal?
    Private m_decfldProductNutritionSugars As Decimal?
    Private m_decfldProductNutritionCarbTotal As Decimal?
    Private m_decfldProductNutritionFat As Decimal?
    Private m_decfldProductNutritionFatTotal As Decimal?
    Private m_decfldProductNutritionProtein As Decimal?
    Private m_decfldProductNutritionEnergy As Decimal?
    Private m_decfldProductNutritionSize As Decimal?
    Private m_decfldProductNutritionServes As Decimal?
    Private m_lngfldProductCategoryID As Long?
    Private m_strfldProductCustom1 As String
    Private m_strfldProductCustom2 As String
    Private m_strfldProductCustom3 As String
    Private m_strfldProductCustomText1 As String
    Private m_strfldProductCustomText2 As String
    Private m_strfldProductRetailReadyPackage As String
    Private m_strfldProductRetailReadyDescription As String
    ''' <summary>
    ''' These two grade IDs are plain Long like the other grade ID fields, so they start at 0 and
    ''' cannot hold Nothing.
    ''' </summary>
    Private m_lngfldMSAShabuShabuGradeID As Long
    Private m_lngfldMSAYakinikuGradeID As Long
    ''' <summary>
    ''' These custom text fields start as Nothing, as every String field in this class does.
    ''' </summary>
    Private m_strfldProductCustom4 As String
    Private m_strfldProductCustom5 As String
    Private m_strProductLabel As String
    Private m_strProductPosForeColor As String
    Private m_strProductPosBackColor As String
    ''' <summary>
    ''' As a plain Boolean, this field starts False on a new instance.
    ''' </summary>
    Private m_blnPosAllowDiscount As Boolean
    Private m_strProductGLCode As String
    ''' <summary>
    ''' It starts False. None of the property setters in this class reads or writes it, so assigning
    ''' properties never changes it.
    ''' </summary>
    Private m_blnIsNew As Boolean
    ''' <summary>
    ''' Setters set this True on a real change, and none of them sets it back to False. Assigning an
    ''' equal value leaves it as it was.
    ''' </summary>
    Private m_blnIsDirty As Boolean

    ''' <summary>
    ''' Being Shared, one map serves every instance. Dictionary allows many readers at once only
    ''' while nothing is writing to it, so it has to be fully built before instances read it in
    ''' parallel.
    ''' </summary>
    Private Shared ms_dicfldPriceRetailPrice As Dictionary(Of Integer, System.Reflection.PropertyInfo)

    Public Property fldProductCode() As String
        Get
            ' A String cannot be changed in place. A caller holding the returned reference cannot
            ' alter the stored code through it and can only replace it through the setter.
            Return m_strfldProductCode
        End Get
        Set(ByVal value As String)
            ' Object.Equals on two strings compares them ordinally and with case, so changing "ab"
            ' to "AB" counts as a change. Nothing and an empty string are not equal either, so
            ' replacing one with the other also raises the notification.
            If Not Object.Equals(m_strfldProductCode, value) Then
                ' The field is assigned before the notification is raised. A handler that reads
                ' fldProductCode therefore sees the new code, and the assignment stays in place
                ' even if the call throws.
                m_strfldProductCode = value
                ' The property name is passed as a string literal. If the property is renamed and
                ' this string is left as it was, the name passed on no longer matches any
                ' property. Every setter below repeats its own literal in the same way.
                RaisePropertyChanged("fldProductCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The barcode is held as a number, so leading zeros are not kept. A 13-digit EAN starting with
    ''' 0 reads back as 12 digits and must be padded to 13 places wherever it is shown or printed. A
    ''' new instance reads 0.
    ''' </summary>
    Public Property fldProductEANBarcode() As Long
        Get
            Return m_lngfldProductEANBarcode
        End Get
        Set(ByVal value As Long)
            ' Object.Equals boxes both Long values and compares them by value. With a stored 0 and
            ' a new 9300000000000 they differ, so the field is replaced and the flag is set.
            ' Assigning 9300000000000 a second time returns True and does nothing.
            If Not Object.Equals(m_lngfldProductEANBarcode, value) Then
                m_lngfldProductEANBarcode = value
                ' The dirty flag is set before the notification, so any handler reacting to the
                ' event already finds the record modified. Keep this order if steps are added
                ' between them.
                m_blnIsDirty = True
                ' The field and flag already hold their new state when this call runs. A handler
                ' that assigns the same barcode again finds them equal and starts no second
                ' notification.
                RaisePropertyChanged("fldProductEANBarcode")
            End If
        End Set
    End Property

    Public Property fldProductGeneralStatement() As String
        Get
            Return m_strfldProductGeneralStatement
        End Get
        Set(ByVal value As String)
            ' The text is stored as given, with no trimming. "Beef " and "Beef" therefore count as
            ' different values, and swapping one for the other marks the record modified.
            If Not Object.Equals(m_strfldProductGeneralStatement, value) Then
                m_strfldProductGeneralStatement = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductGeneralStatement")
            End If
        End Set
    End Property

    Public Property fldProductDescription() As String
        Get
            Return m_strfldProductDescription
        End Get
        Set(ByVal value As String)
            ' Object.Equals(Nothing, Nothing) returns True. Clearing a description that is already
            ' Nothing leaves the record unmodified and raises nothing.
            If Not Object.Equals(m_strfldProductDescription, value) Then
                m_strfldProductDescription = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductDescription")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing stays distinct from zero, so going from Nothing to 0 is a change and marks the
    ''' record modified.
    ''' </summary>
    Public Property fldProductFixWeight() As Decimal?
        Get
            Return m_decfldProductFixWeight
        End Get
        Set(ByVal value As Decimal?)
            ' Decimal equality compares the value and not the scale. Assigning 2.50 over a stored
            ' 2.5 therefore counts as no change: the field keeps 2.5, the record stays unmodified
            ' and no notification is raised. Every Decimal? setter in this class behaves the same
            ' way.
            If Not Object.Equals(m_decfldProductFixWeight, value) Then
                ' Decimal? is a value type, so the caller's value is copied into the field. Later
                ' changes to the caller's own variable do not reach it.
                m_decfldProductFixWeight = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductFixWeight")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any value is accepted, including negatives. Nothing here keeps fldProductMinWeight at or
    ''' below fldProductMaxWeight.
    ''' </summary>
    Public Property fldProductMinWeight() As Decimal?
        Get
            Return m_decfldProductMinWeight
        End Get
        Set(ByVal value As Decimal?)
            ' A Decimal? with no value boxes to Nothing, and one with a value boxes to its
            ' Decimal. With a stored Nothing and a new 1.2, Object.Equals(Nothing, 1.2) is False,
            ' so the new weight is stored.
            If Not Object.Equals(m_decfldProductMinWeight, value) Then
                m_decfldProductMinWeight = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductMinWeight")
            End If
        End Set
    End Property

    Public Property fldProductMaxWeight() As Decimal?
        Get
            Return m_decfldProductMaxWeight
        End Get
        Set(ByVal value As Decimal?)
            ' The minimum and maximum are set one at a time and each raises its own notification.
            ' A handler on either can therefore run while only one of the pair holds its new
            ' value.
            If Not Object.Equals(m_decfldProductMaxWeight, value) Then
                m_decfldProductMaxWeight = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductMaxWeight")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Short holds at most 32767. A wider value such as 40000 throws OverflowException during the
    ''' conversion, before this setter runs.
    ''' </summary>
    Public Property fldProductMSAGrade() As Short?
        Get
            Return m_shtfldProductMSAGrade
        End Get
        Set(ByVal value As Short?)
            ' Both sides box to Short or to Nothing. A stored 3 and a new 3 compare equal, so
            ' reassigning the same grade does nothing.
            If Not Object.Equals(m_shtfldProductMSAGrade, value) Then
                m_shtfldProductMSAGrade = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductMSAGrade")
            End If
        End Set
    End Property

    Public Property fldProductHungStyle() As String
        Get
            Return m_strfldProductHungStyle
        End Get
        Set(ByVal value As String)
            ' The value is stored as passed, with no trimming, case change or length check.
            If Not Object.Equals(m_strfldProductHungStyle, value) Then
                m_strfldProductHungStyle = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductHungStyle")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property is not nullable, unlike fldProductLocationID, so an unset grade reads 0 and
    ''' Nothing cannot be stored. The grade ID properties that follow use the same rule.
    ''' </summary>
    Public Property fldMSAGrillGradeID() As Long
        Get
            Return m_lngfldMSAGrillGradeID
        End Get
        Set(ByVal value As Long)
            ' A new instance already holds 0 here. Assigning 0 compares equal, so it neither marks
            ' the record modified nor raises a notification.
            If Not Object.Equals(m_lngfldMSAGrillGradeID, value) Then
                m_lngfldMSAGrillGradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldMSAGrillGradeID")
            End If
        End Set
    End Property

    Public Property fldMSACornGradeID() As Long
        Get
            Return m_lngfldMSACornGradeID
        End Get
        Set(ByVal value As Long)
            ' Any Long is accepted, including 0 and negative values. No range check is applied
            ' before the value is stored.
            If Not Object.Equals(m_lngfldMSACornGradeID, value) Then
                m_lngfldMSACornGradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldMSACornGradeID")
            End If
        End Set
    End Property

    Public Property fldMSARoastGradeID() As Long
        Get
            Return m_lngfldMSARoastGradeID
        End Get
        Set(ByVal value As Long)
            If Not Object.Equals(m_lngfldMSARoastGradeID, value) Then
                m_lngfldMSARoastGradeID = value
                m_blnIsDirty = True
                ' Each grade ID passes its own property name. A listener filtering on one name is
                ' not told about changes to the other grade IDs.
                RaisePropertyChanged("fldMSARoastGradeID")
            End If
        End Set
    End Property

    Public Property fldMSAStirFryGradeID() As Long
        Get
            Return m_lngfldMSAStirFryGradeID
        End Get
        Set(ByVal value As Long)
            If Not Object.Equals(m_lngfldMSAStirFryGradeID, value) Then
                m_lngfldMSAStirFryGradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldMSAStirFryGradeID")
            End If
        End Set
    End Property

    Public Property fldMSASlowCookGradeID() As Long
        Get
            Return m_lngfldMSASlowCookGradeID
        End Get
        Set(ByVal value As Long)
            If Not Object.Equals(m_lngfldMSASlowCookGradeID, value) Then
                m_lngfldMSASlowCookGradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldMSASlowCookGradeID")
            End If
        End Set
    End Property

    Public Property fldMSAThinSliceGradeID() As Long
        Get
            Return m_lngfldMSAThinSliceGradeID
        End Get
        Set(ByVal value As Long)
            ' The grade ID setters are identical apart from their field and name literal. A change
            ' to the rule in one, such as added validation, has to be repeated in each of them to
            ' keep them alike.
            If Not Object.Equals(m_lngfldMSAThinSliceGradeID, value) Then
                m_lngfldMSAThinSliceGradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldMSAThinSliceGradeID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Boolean field starts False, so a new instance reads False until this is assigned. The same
    ''' holds for fldProductEnterPieces and fldProductUseExpiry.
    ''' </summary>
    Public Property fldProductActive() As Boolean
        Get
            Return m_blnfldProductActive
        End Get
        Set(ByVal value As Boolean)
            ' Setting True, then False, then True again raises three notifications. The flag is
            ' left True even though the value ends where it started, because nothing sets it back.
            If Not Object.Equals(m_blnfldProductActive, value) Then
                m_blnfldProductActive = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductActive")
            End If
        End Set
    End Property

    Public Property fldProductEnterPieces() As Boolean
        Get
            Return m_blnfldProductEnterPieces
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_blnfldProductEnterPieces, value) Then
                m_blnfldProductEnterPieces = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductEnterPieces")
            End If
        End Set
    End Property

    Public Property fldProductPrice() As Decimal?
        Get
            Return m_decfldProductPrice
        End Get
        Set(ByVal value As Decimal?)
            ' No rounding to currency places is done. A price of 1.005 is stored as 1.005, and any
            ' rounding has to happen wherever the price is used.
            If Not Object.Equals(m_decfldProductPrice, value) Then
                m_decfldProductPrice = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductPrice")
            End If
        End Set
    End Property

    Public Property fldProductUseExpiry() As Boolean
        Get
            Return m_blnfldProductUseExpiry
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_blnfldProductUseExpiry, value) Then
                m_blnfldProductUseExpiry = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductUseExpiry")
            End If
        End Set
    End Property

    Public Property fldProductTareWeight() As Decimal?
        Get
            Return m_decfldProductTareWeight
        End Get
        Set(ByVal value As Decimal?)
            ' The tare weight is stored on its own. Nothing here ties it to fldProductFixWeight or
            ' to the minimum and maximum weights, and none of them changes when it does.
            If Not Object.Equals(m_decfldProductTareWeight, value) Then
                m_decfldProductTareWeight = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductTareWeight")
            End If
        End Set
    End Property

    Public Property fldProductTypeID() As Integer?
        Get
            Return m_intfldProductTypeID
        End Get
        Set(ByVal value As Integer?)
            ' Nothing and 0 are different here. With a stored Nothing, assigning 0 is a change and
            ' is stored, while assigning 0 over a stored 0 is not.
            If Not Object.Equals(m_intfldProductTypeID, value) Then
                m_intfldProductTypeID = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductTypeID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing, False and True are three distinct states here, so setting False over Nothing counts
    ''' as a change.
    ''' </summary>
    Public Property fldProductTax() As Boolean?
        Get
            Return m_blnfldProductTax
        End Get
        Set(ByVal value As Boolean?)
            If Not Object.Equals(m_blnfldProductTax, value) Then
                m_blnfldProductTax = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductTax")
            End If
        End Set
    End Property

    Public Property fldProductWeightBase() As Boolean?
        Get
            Return m_blnfldProductWeightBase
        End Get
        Set(ByVal value As Boolean?)
            ' Clearing a stored True back to Nothing also counts as a change. It marks the record
            ' modified and raises the notification with the value now empty.
            If Not Object.Equals(m_blnfldProductWeightBase, value) Then
                m_blnfldProductWeightBase = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductWeightBase")
            End If
        End Set
    End Property

    Public Property fldSpecieCode() As Short?
        Get
            Return m_shtfldSpecieCode
        End Get
        Set(ByVal value As Short?)
            If Not Object.Equals(m_shtfldSpecieCode, value) Then
                m_shtfldSpecieCode = value
                m_blnIsDirty = True
                ' The specie code is held on its own. Changing it updates none of the grade, grade
                ' ID or weight fields.
                RaisePropertyChanged("fldSpecieCode")
            End If
        End Set
    End Property

    Public Property fldProductPackage() As String
        Get
            Return m_strfldProductPackage
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strfldProductPackage, value) Then
                m_strfldProductPackage = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductPackage")
            End If
        End Set
    End Property

    Public Property fldProductGrade() As String
        Get
            Return m_strfldProductGrade
        End Get
        Set(ByVal value As String)
            ' This free-text grade is separate from fldProductMSAGrade and the grade ID
            ' properties. Setting it changes none of them.
            If Not Object.Equals(m_strfldProductGrade, value) Then
                m_strfldProductGrade = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductGrade")
            End If
        End Set
    End Property

    Public Property fldProductAccountingCode() As String
        Get
            Return m_strfldProductAccountingCode
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strfldProductAccountingCode, value) Then
                m_strfldProductAccountingCode = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductAccountingCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' As with the weights, any value is accepted. Nothing here keeps fldProductMinLevel at or
    ''' below fldProductMaxLevel, or fldProductMinLevel2 at or below fldProductMaxLevel2.
    ''' </summary>
    Public Property fldProductMinLevel() As Decimal?
        Get
            Return m_decfldProductMinLevel
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductMinLevel, value) Then
                m_decfldProductMinLevel = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductMinLevel")
            End If
        End Set
    End Property

    Public Property fldProductValue() As Decimal?
        Get
            Return m_decfldProductValue
        End Get
        Set(ByVal value As Decimal?)
            ' The value is stored apart from fldProductPrice and the level fields. Nothing is
            ' recalculated from them when any of those changes.
            If Not Object.Equals(m_decfldProductValue, value) Then
                m_decfldProductValue = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductValue")
            End If
        End Set
    End Property

    Public Property fldProductLevel() As Decimal?
        Get
            Return m_decfldProductLevel
        End Get
        Set(ByVal value As Decimal?)
            ' Being a Decimal?, a level can hold fractions such as 2.75 exactly, or Nothing when
            ' no level is known.
            If Not Object.Equals(m_decfldProductLevel, value) Then
                m_decfldProductLevel = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductLevel")
            End If
        End Set
    End Property

    Public Property fldProductPieces() As Integer?
        Get
            Return m_intfldProductPieces
        End Get
        Set(ByVal value As Integer?)
            ' Any Integer value is accepted, including 0 and negative counts, and Nothing stays
            ' distinct from 0.
            If Not Object.Equals(m_intfldProductPieces, value) Then
                m_intfldProductPieces = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductPieces")
            End If
        End Set
    End Property

    Public Property fldProductMinLevel2() As Decimal?
        Get
            Return m_decfldProductMinLevel2
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductMinLevel2, value) Then
                m_decfldProductMinLevel2 = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductMinLevel2")
            End If
        End Set
    End Property

    Public Property fldProductMaxLevel() As Decimal?
        Get
            Return m_decfldProductMaxLevel
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductMaxLevel, value) Then
                m_decfldProductMaxLevel = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductMaxLevel")
            End If
        End Set
    End Property

    Public Property fldProductLevelDays() As String
        Get
            Return m_strfldProductLevelDays
        End Get
        Set(ByVal value As String)
            ' The days are kept as free text and are not parsed or checked for format. Any string,
            ' including Nothing or an empty string, is stored as given.
            If Not Object.Equals(m_strfldProductLevelDays, value) Then
                m_strfldProductLevelDays = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductLevelDays")
            End If
        End Set
    End Property

    Public Property fldProductLevelDays2() As String
        Get
            Return m_strfldProductLevelDays2
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strfldProductLevelDays2, value) Then
                m_strfldProductLevelDays2 = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductLevelDays2")
            End If
        End Set
    End Property

    Public Property fldProductLastPrint() As Date?
        Get
            Return m_dfldProductLastPrint
        End Get
        Set(ByVal value As Date?)
            ' DateTime equality compares ticks only and ignores Kind. A Utc value and a Local
            ' value with the same ticks count as equal and leave the record unmodified.
            If Not Object.Equals(m_dfldProductLastPrint, value) Then
                ' The Date is stored with its Kind as passed. No conversion to local time or to
                ' UTC is made before storing.
                m_dfldProductLastPrint = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductLastPrint")
            End If
        End Set
    End Property

    Public Property fldProductTriger() As Boolean?
        Get
            Return m_blnfldProductTriger
        End Get
        Set(ByVal value As Boolean?)
            If Not Object.Equals(m_blnfldProductTriger, value) Then
                m_blnfldProductTriger = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductTriger")
            End If
        End Set
    End Property

    Public Property fldProductLastWarning() As Date?
        Get
            Return m_dfldProductLastWarning
        End Get
        Set(ByVal value As Date?)
            ' Nothing here means no warning time at all. Assigning Date.MinValue over Nothing is a
            ' change, because the two compare unequal.
            If Not Object.Equals(m_dfldProductLastWarning, value) Then
                m_dfldProductLastWarning = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductLastWarning")
            End If
        End Set
    End Property

    Public Property fldProductMaxLevel2() As Decimal?
        Get
            Return m_decfldProductMaxLevel2
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductMaxLevel2, value) Then
                m_decfldProductMaxLevel2 = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductMaxLevel2")
            End If
        End Set
    End Property

    Public Property fldProductLevelWeight() As Decimal?
        Get
            Return m_decfldProductLevelWeight
        End Get
        Set(ByVal value As Decimal?)
            ' Like the other level fields, this Decimal? is stored without rounding and is not
            ' checked against any other level.
            If Not Object.Equals(m_decfldProductLevelWeight, value) Then
                m_decfldProductLevelWeight = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductLevelWeight")
            End If
        End Set
    End Property

    Public Property fldProductCounter() As Boolean?
        Get
            Return m_blnfldProductCounter
        End Get
        Set(ByVal value As Boolean?)
            If Not Object.Equals(m_blnfldProductCounter, value) Then
                m_blnfldProductCounter = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductCounter")
            End If
        End Set
    End Property

    Public Property fldProductShelfSize() As Integer?
        Get
            Return m_intfldProductShelfSize
        End Get
        Set(ByVal value As Integer?)
            ' Zero and negative sizes are accepted, since no bounds check is applied before the
            ' value is stored.
            If Not Object.Equals(m_intfldProductShelfSize, value) Then
                m_intfldProductShelfSize = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductShelfSize")
            End If
        End Set
    End Property

    Public Property fldProductPicked() As Integer?
        Get
            Return m_intfldProductPicked
        End Get
        Set(ByVal value As Integer?)
            If Not Object.Equals(m_intfldProductPicked, value) Then
                m_intfldProductPicked = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductPicked")
            End If
        End Set
    End Property

    Public Property fldProductLocationID() As Long?
        Get
            Return m_lngfldProductLocationID
        End Get
        Set(ByVal value As Long?)
            ' With a stored 0, assigning Nothing is a change: the location is cleared, the record
            ' is marked modified and the notification is raised.
            If Not Object.Equals(m_lngfldProductLocationID, value) Then
                m_lngfldProductLocationID = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductLocationID")
            End If
        End Set
    End Property

    Public Property fldProductCustCode() As String
        Get
            Return m_strfldProductCustCode
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strfldProductCustCode, value) Then
                m_strfldProductCustCode = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductCustCode")
            End If
        End Set
    End Property

    Public Property fldProductNonInventory() As Boolean?
        Get
            Return m_blnfldProductNonInventory
        End Get
        Set(ByVal value As Boolean?)
            If Not Object.Equals(m_blnfldProductNonInventory, value) Then
                m_blnfldProductNonInventory = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNonInventory")
            End If
        End Set
    End Property

    Public Property fldProductPackets() As Decimal?
        Get
            Return m_decfldProductPackets
        End Get
        Set(ByVal value As Decimal?)
            ' Packets, packed count and packed weight are each stored on their own. None of these
            ' setters derives or updates another of them.
            If Not Object.Equals(m_decfldProductPackets, value) Then
                m_decfldProductPackets = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductPackets")
            End If
        End Set
    End Property

    Public Property fldProductPacked() As Decimal?
        Get
            Return m_decfldProductPacked
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductPacked, value) Then
                m_decfldProductPacked = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductPacked")
            End If
        End Set
    End Property

    Public Property fldProductPackedWeight() As Decimal?
        Get
            Return m_decfldProductPackedWeight
        End Get
        Set(ByVal value As Decimal?)
            ' Setting the packed weight does not check it against fldProductPacked or any weight
            ' limit. It only replaces this one field.
            If Not Object.Equals(m_decfldProductPackedWeight, value) Then
                m_decfldProductPackedWeight = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductPackedWeight")
            End If
        End Set
    End Property

    Public Property fldProductNutritionAllergens() As String
        Get
            Return m_strfldProductNutritionAllergens
        End Get
        Set(ByVal value As String)
            ' Object.Equals returns at once when both references are the same string and otherwise
            ' compares length, then characters. A single changed character in a long allergen text
            ' still counts as a change.
            If Not Object.Equals(m_strfldProductNutritionAllergens, value) Then
                m_strfldProductNutritionAllergens = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionAllergens")
            End If
        End Set
    End Property

    Public Property fldProductNutritionIngredients() As String
        Get
            Return m_strfldProductNutritionIngredients
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strfldProductNutritionIngredients, value) Then
                m_strfldProductNutritionIngredients = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionIngredients")
            End If
        End Set
    End Property

    Public Property fldProductNutritionPotassium() As Decimal?
        Get
            Return m_decfldProductNutritionPotassium
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductNutritionPotassium, value) Then
                m_decfldProductNutritionPotassium = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionPotassium")
            End If
        End Set
    End Property

    Public Property fldProductNutritionSodium() As Decimal?
        Get
            Return m_decfldProductNutritionSodium
        End Get
        Set(ByVal value As Decimal?)
            ' A Decimal? with no value and one holding 0 compare unequal. Clearing a recorded
            ' sodium of 0 to Nothing therefore marks the record modified.
            If Not Object.Equals(m_decfldProductNutritionSodium, value) Then
                m_decfldProductNutritionSodium = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionSodium")
            End If
        End Set
    End Property

    Public Property fldProductNutritionSugars() As Decimal?
        Get
            Return m_decfldProductNutritionSugars
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductNutritionSugars, value) Then
                m_decfldProductNutritionSugars = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionSugars")
            End If
        End Set
    End Property

    Public Property fldProductNutritionCarbTotal() As Decimal?
        Get
            Return m_decfldProductNutritionCarbTotal
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductNutritionCarbTotal, value) Then
                m_decfldProductNutritionCarbTotal = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionCarbTotal")
            End If
        End Set
    End Property

    Public Property fldProductNutritionFat() As Decimal?
        Get
            Return m_decfldProductNutritionFat
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductNutritionFat, value) Then
                m_decfldProductNutritionFat = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionFat")
            End If
        End Set
    End Property

    Public Property fldProductNutritionFatTotal() As Decimal?
        Get
            Return m_decfldProductNutritionFatTotal
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductNutritionFatTotal, value) Then
                m_decfldProductNutritionFatTotal = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionFatTotal")
            End If
        End Set
    End Property

    Public Property fldProductNutritionProtein() As Decimal?
        Get
            Return m_decfldProductNutritionProtein
        End Get
        Set(ByVal value As Decimal?)
            ' Each nutrition figure is stored on its own. No total is recalculated from fat,
            ' carbohydrate, protein or energy when one of them changes.
            If Not Object.Equals(m_decfldProductNutritionProtein, value) Then
                m_decfldProductNutritionProtein = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionProtein")
            End If
        End Set
    End Property

    Public Property fldProductNutritionEnergy() As Decimal?
        Get
            Return m_decfldProductNutritionEnergy
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductNutritionEnergy, value) Then
                m_decfldProductNutritionEnergy = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionEnergy")
            End If
        End Set
    End Property

    Public Property fldProductNutritionSize() As Decimal?
        Get
            Return m_decfldProductNutritionSize
        End Get
        Set(ByVal value As Decimal?)
            ' No per-serving figure is derived from fldProductNutritionSize and
            ' fldProductNutritionServes. Both are stored exactly as assigned, including 0 or
            ' Nothing.
            If Not Object.Equals(m_decfldProductNutritionSize, value) Then
                m_decfldProductNutritionSize = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionSize")
            End If
        End Set
    End Property

    Public Property fldProductNutritionServes() As Decimal?
        Get
            Return m_decfldProductNutritionServes
        End Get
        Set(ByVal value As Decimal?)
            If Not Object.Equals(m_decfldProductNutritionServes, value) Then
                m_decfldProductNutritionServes = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductNutritionServes")
            End If
        End Set
    End Property

    Public Property fldProductCategoryID() As Long?
        Get
            Return m_lngfldProductCategoryID
        End Get
        Set(ByVal value As Long?)
            ' Being Long?, the category starts as Nothing rather than 0. Assigning 0 to a new
            ' instance is therefore a change.
            If Not Object.Equals(m_lngfldProductCategoryID, value) Then
                m_lngfldProductCategoryID = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductCategoryID")
            End If
        End Set
    End Property

    Public Property fldProductCustom1() As String
        Get
            Return m_strfldProductCustom1
        End Get
        Set(ByVal value As String)
            ' The custom fields are independent of one another. Setting fldProductCustom1 changes
            ' only its own field and passes only its own property name.
            If Not Object.Equals(m_strfldProductCustom1, value) Then
                m_strfldProductCustom1 = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductCustom1")
            End If
        End Set
    End Property

    Public Property fldProductCustom2() As String
        Get
            Return m_strfldProductCustom2
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strfldProductCustom2, value) Then
                m_strfldProductCustom2 = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductCustom2")
            End If
        End Set
    End Property

    Public Property fldProductCustom3() As String
        Get
            Return m_strfldProductCustom3
        End Get
        Set(ByVal value As String)
            ' As with the other custom fields, the text is stored without trimming or a length
            ' check. An empty string and Nothing are kept apart.
            If Not Object.Equals(m_strfldProductCustom3, value) Then
                m_strfldProductCustom3 = value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductCustom3")
            End If
        End Set
    End Property

End Class

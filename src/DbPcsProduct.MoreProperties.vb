Imports System.ComponentModel

Partial Friend Class DbPcsProduct
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Nullable fields use Nothing for "no value", and it stays distinct from zero or False.
    ''' Object.Equals treats two Nothing values as equal, so assigning Nothing over Nothing raises
    ''' no event.
    ''' </summary>
    Private m_decfldPriceRetailCost? As Decimal
    ''' <summary>
    ''' The six retail price slots here and the four declared after m_blnfldProductPiecesDependent
    ''' are separate fields with no array or index tying them together, so each slot has its own
    ''' property and any new slot needs its own field, property and event name.
    ''' </summary>
    Private m_decfldPriceRetailPrice1? As Decimal
    Private m_decfldPriceRetailPrice2? As Decimal
    Private m_decfldPriceRetailPrice3? As Decimal
    Private m_decfldPriceRetailPrice4? As Decimal
    Private m_decfldPriceRetailPrice5? As Decimal
    Private m_decfldPriceRetailPrice6? As Decimal
    ''' <summary>
    ''' Object.Equals sees an Integer? with a value boxed as a plain Integer, and one without a
    ''' value as Nothing. So 5 against 5 compares equal, while Nothing against any number compares
    ''' unequal.
    ''' </summary>
    Private m_intfldProductPickedTarget? As Integer
    Private m_decfldProductPickedTargetWeight? As Decimal
    Private m_decfldProductRetailReadyFixWeight? As Decimal
    Private m_blnfldProductPiecesDependent? As Boolean
    ''' <summary>
    ''' Price slots 7 to 10 continue the run from Price6. Their position among the declarations has
    ''' no effect on how their setters compare, store or notify.
    ''' </summary>
    Private m_decfldPriceRetailPrice7? As Decimal
    Private m_decfldPriceRetailPrice8? As Decimal
    Private m_decfldPriceRetailPrice9? As Decimal
    Private m_decfldPriceRetailPrice10? As Decimal
    Private m_blnfldProductHideReplenishment? As Boolean
    ''' <summary>
    ''' The warning-day count has no range check anywhere in its setter, so zero and negative
    ''' numbers are stored and reported like any other Integer.
    ''' </summary>
    Private m_intfldProductWarningDays? As Integer
    Private m_blnfldProductFrozen? As Boolean
    Private m_blnfldProductExport? As Boolean
    ''' <summary>
    ''' The synch flag is compared and stored like the data fields, but none of the other setters
    ''' here writes to it. Editing a price therefore sets m_blnIsDirty while this flag keeps
    ''' whatever value it had.
    ''' </summary>
    Private m_blnProductIsSynch? As Boolean
    Private m_decProductPrice2? As Decimal
    Private m_intProductPosSortOrder? As Integer
    Private m_decProductMinPrice? As Decimal
    Private m_blnIgnoreVariableMeasure? As Boolean
    ''' <summary>
    ''' These four grade IDs are Integer? and can hold Nothing. The ShabuShabu and Yakiniku grade
    ''' properties are plain Long, so those two always hold a number and cannot express "no grade".
    ''' </summary>
    Private m_intfldMSARoastCombiOvenGradeID? As Integer
    Private m_intfldMSASousVideDicedGradeID? As Integer
    Private m_intfldMSARoastCold2GradeID? As Integer
    Private m_intfldMSARoastCold10GradeID? As Integer
    ''' <summary>
    ''' Compared through DateTime.Equals, which looks only at ticks and ignores Kind.
    ''' </summary>
    Private m_dfldModifiedDate? As Date

    ''' <summary>
    ''' NameOf ties the event name to the property name, so renaming the property keeps listeners
    ''' matched.
    ''' </summary>
    Public Property fldProductCustomText1 As String
        Get
            ' The getter returns the field with no conversion, so a value that was never assigned
            ' reads back as Nothing and not as an empty string.
            Return m_strfldProductCustomText1
        End Get
        Set(value As String)
            ' String comparison is ordinal and case-sensitive. "abc" to "ABC" counts as a change.
            ' Nothing and an empty string are also different, so replacing Nothing with an empty
            ' string marks the record dirty.
            If Not Object.Equals(m_strfldProductCustomText1, value) Then
                ' The store happens before the flag and the event, so a handler that reads the
                ' property sees the new value.
                m_strfldProductCustomText1 = value
                ' The flag is set before the event is raised, so a handler already sees the record
                ' as dirty.
                m_blnIsDirty = True
                ' The event fires only after the inequality check passes. If a handler writes the
                ' same value back into this property, the check finds the values equal and nothing
                ' further is raised, so the echo stops after one event.
                RaisePropertyChanged(NameOf(fldProductCustomText1))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as fldProductCustomText1: a different character sequence, or Nothing set
    ''' against a string, stores the value, sets the flag and raises the event, while an identical
    ''' string does nothing.
    ''' </summary>
    Public Property fldProductCustomText2 As String
        Get
            Return m_strfldProductCustomText2
        End Get
        Set(value As String)
            If Not Object.Equals(m_strfldProductCustomText2, value) Then
                m_strfldProductCustomText2 = value
                ' No setter here ever sets m_blnIsDirty back to False, and restoring an earlier
                ' value does not clear it. Changing this text from "A" to "B" and back to "A"
                ' leaves the flag True and raises two events.
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductCustomText2))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The value is stored exactly as given, with no trimming, length check or case folding. " Box"
    ''' and "Box" therefore differ, and the leading space is kept.
    ''' </summary>
    Public Property fldProductRetailReadyPackage As String
        Get
            Return m_strfldProductRetailReadyPackage
        End Get
        Set(value As String)
            If Not Object.Equals(m_strfldProductRetailReadyPackage, value) Then
                m_strfldProductRetailReadyPackage = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductRetailReadyPackage))
            End If
        End Set
    End Property

    Public Property fldPriceRetailCost As Decimal?
        Get
            Return m_decfldPriceRetailCost
        End Get
        Set(value? As Decimal)
            ' Decimal equality compares numeric value, not scale. If 1.5 is stored and 1.50 is
            ' assigned, the two are equal. The setter keeps 1.5 and raises nothing. A changed
            ' scale alone is never recorded.
            If Not Object.Equals(m_decfldPriceRetailCost, value) Then
                m_decfldPriceRetailCost = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailCost))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Worked case: with the field at Nothing, assigning 12.5 compares unequal, so 12.5 is stored,
    ''' the record turns dirty and "fldPriceRetailPrice1" is raised. Assigning 12.5 again then
    ''' compares equal and leaves everything as it is.
    ''' </summary>
    Public Property fldPriceRetailPrice1 As Decimal?
        Get
            Return m_decfldPriceRetailPrice1
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldPriceRetailPrice1, value) Then
                m_decfldPriceRetailPrice1 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailPrice1))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Price2 to Price6 behave exactly like Price1. Each one raises its own property name, so a
    ''' listener can tell which price slot changed from the event alone.
    ''' </summary>
    Public Property fldPriceRetailPrice2 As Decimal?
        Get
            Return m_decfldPriceRetailPrice2
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldPriceRetailPrice2, value) Then
                m_decfldPriceRetailPrice2 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailPrice2))
            End If
        End Set
    End Property

    Public Property fldPriceRetailPrice3 As Decimal?
        Get
            Return m_decfldPriceRetailPrice3
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldPriceRetailPrice3, value) Then
                m_decfldPriceRetailPrice3 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailPrice3))
            End If
        End Set
    End Property

    Public Property fldPriceRetailPrice4 As Decimal?
        Get
            Return m_decfldPriceRetailPrice4
        End Get
        Set(value? As Decimal)
            ' No ordering between the price slots is enforced. Price4 may be lower than Price3, or
            ' set while Price3 is Nothing, because each setter looks only at its own field.
            If Not Object.Equals(m_decfldPriceRetailPrice4, value) Then
                m_decfldPriceRetailPrice4 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailPrice4))
            End If
        End Set
    End Property

    Public Property fldPriceRetailPrice5 As Decimal?
        Get
            Return m_decfldPriceRetailPrice5
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldPriceRetailPrice5, value) Then
                m_decfldPriceRetailPrice5 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailPrice5))
            End If
        End Set
    End Property

    Public Property fldPriceRetailPrice6 As Decimal?
        Get
            Return m_decfldPriceRetailPrice6
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldPriceRetailPrice6, value) Then
                m_decfldPriceRetailPrice6 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailPrice6))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The retail-ready description and fldProductRetailReadyPackage are separate strings. Setting
    ''' either one never reads or writes the other.
    ''' </summary>
    Public Property fldProductRetailReadyDescription As String
        Get
            Return m_strfldProductRetailReadyDescription
        End Get
        Set(value As String)
            If Not Object.Equals(m_strfldProductRetailReadyDescription, value) Then
                m_strfldProductRetailReadyDescription = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductRetailReadyDescription))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The picked target count and fldProductPickedTargetWeight are independent. Neither setter
    ''' checks, rounds or adjusts the other, so one can be Nothing while the other holds a value.
    ''' </summary>
    Public Property fldProductPickedTarget As Integer?
        Get
            Return m_intfldProductPickedTarget
        End Get
        Set(value? As Integer)
            If Not Object.Equals(m_intfldProductPickedTarget, value) Then
                m_intfldProductPickedTarget = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductPickedTarget))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Any Decimal is accepted, including zero and negatives. The value is stored without rounding
    ''' or unit conversion, so 0.1235 is kept to four places.
    ''' </summary>
    Public Property fldProductPickedTargetWeight As Decimal?
        Get
            Return m_decfldProductPickedTargetWeight
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldProductPickedTargetWeight, value) Then
                m_decfldProductPickedTargetWeight = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductPickedTargetWeight))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like the target weight, this field stores the Decimal as given. A Nothing assignment over a
    ''' stored weight is a change and marks the record dirty.
    ''' </summary>
    Public Property fldProductRetailReadyFixWeight As Decimal?
        Get
            Return m_decfldProductRetailReadyFixWeight
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldProductRetailReadyFixWeight, value) Then
                m_decfldProductRetailReadyFixWeight = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductRetailReadyFixWeight))
            End If
        End Set
    End Property

    Public Property fldProductPiecesDependent As Boolean?
        Get
            Return m_blnfldProductPiecesDependent
        End Get
        Set(value? As Boolean)
            ' Nothing, True and False are three distinct states. Going from Nothing to False
            ' counts as a change and marks the record dirty.
            If Not Object.Equals(m_blnfldProductPiecesDependent, value) Then
                m_blnfldProductPiecesDependent = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductPiecesDependent))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Although its field is declared after the pieces flag, this slot follows the same setter
    ''' pattern as Price1 to Price6 and raises its own name.
    ''' </summary>
    Public Property fldPriceRetailPrice7 As Decimal?
        Get
            Return m_decfldPriceRetailPrice7
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldPriceRetailPrice7, value) Then
                m_decfldPriceRetailPrice7 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailPrice7))
            End If
        End Set
    End Property

    Public Property fldPriceRetailPrice8 As Decimal?
        Get
            Return m_decfldPriceRetailPrice8
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldPriceRetailPrice8, value) Then
                m_decfldPriceRetailPrice8 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailPrice8))
            End If
        End Set
    End Property

    Public Property fldPriceRetailPrice9 As Decimal?
        Get
            Return m_decfldPriceRetailPrice9
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldPriceRetailPrice9, value) Then
                m_decfldPriceRetailPrice9 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailPrice9))
            End If
        End Set
    End Property

    Public Property fldPriceRetailPrice10 As Decimal?
        Get
            Return m_decfldPriceRetailPrice10
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decfldPriceRetailPrice10, value) Then
                m_decfldPriceRetailPrice10 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldPriceRetailPrice10))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter hands back the Boolean? as it is and does not turn Nothing into False. Callers
    ''' have to check HasValue before they read the value.
    ''' </summary>
    Public Property fldProductHideReplenishment As Boolean?
        Get
            Return m_blnfldProductHideReplenishment
        End Get
        Set(value? As Boolean)
            If Not Object.Equals(m_blnfldProductHideReplenishment, value) Then
                m_blnfldProductHideReplenishment = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductHideReplenishment))
            End If
        End Set
    End Property

    Public Property fldProductWarningDays As Integer?
        Get
            Return m_intfldProductWarningDays
        End Get
        Set(value? As Integer)
            If Not Object.Equals(m_intfldProductWarningDays, value) Then
                m_intfldProductWarningDays = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductWarningDays))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both values are boxed as Long, so the comparison is by value. Assigning 0 to a new record is
    ''' not a change because the field already holds 0.
    ''' </summary>
    Public Property fldMSAShabuShabuGradeID As Long
        Get
            Return m_lngfldMSAShabuShabuGradeID
        End Get
        Set(value As Long)
            ' The compare, store, flag, notify steps are the same as for the nullable fields. The
            ' only difference is that there is no Nothing case, since a Long always holds a
            ' number.
            If Not Object.Equals(m_lngfldMSAShabuShabuGradeID, value) Then
                m_lngfldMSAShabuShabuGradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldMSAShabuShabuGradeID))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Because the field is a plain Long, assigning 0 to a new record changes nothing, while
    ''' assigning 0 to one of the Integer? grade properties over Nothing does count as a change.
    ''' </summary>
    Public Property fldMSAYakinikuGradeID As Long
        Get
            Return m_lngfldMSAYakinikuGradeID
        End Get
        Set(value As Long)
            If Not Object.Equals(m_lngfldMSAYakinikuGradeID, value) Then
                m_lngfldMSAYakinikuGradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldMSAYakinikuGradeID))
            End If
        End Set
    End Property

    ''' <summary>
    ''' fldProductFrozen and fldProductExport are independent flags. Nothing here checks how they
    ''' combine, so both can be True, both Nothing, or any mix.
    ''' </summary>
    Public Property fldProductFrozen As Boolean?
        Get
            Return m_blnfldProductFrozen
        End Get
        Set(value? As Boolean)
            If Not Object.Equals(m_blnfldProductFrozen, value) Then
                m_blnfldProductFrozen = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductFrozen))
            End If
        End Set
    End Property

    Public Property fldProductExport As Boolean?
        Get
            Return m_blnfldProductExport
        End Get
        Set(value? As Boolean)
            If Not Object.Equals(m_blnfldProductExport, value) Then
                m_blnfldProductExport = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductExport))
            End If
        End Set
    End Property

    ''' <summary>
    ''' fldProductCustom4 and fldProductCustom5 use the same ordinal string compare as
    ''' fldProductCustomText1 and fldProductCustomText2, but each is backed by its own field.
    ''' </summary>
    Public Property fldProductCustom4 As String
        Get
            Return m_strfldProductCustom4
        End Get
        Set(value As String)
            If Not Object.Equals(m_strfldProductCustom4, value) Then
                m_strfldProductCustom4 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductCustom4))
            End If
        End Set
    End Property

    Public Property fldProductCustom5 As String
        Get
            Return m_strfldProductCustom5
        End Get
        Set(value As String)
            If Not Object.Equals(m_strfldProductCustom5, value) Then
                m_strfldProductCustom5 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldProductCustom5))
            End If
        End Set
    End Property

    Public Property ProductIsSynch As Boolean?
        Get
            Return m_blnProductIsSynch
        End Get
        Set(value? As Boolean)
            ' This flag is handled like any other field. Changing it also sets m_blnIsDirty and
            ' raises PropertyChanged.
            If Not Object.Equals(m_blnProductIsSynch, value) Then
                m_blnProductIsSynch = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(ProductIsSynch))
            End If
        End Set
    End Property

    Public Property ProductLabel As String
        Get
            Return m_strProductLabel
        End Get
        Set(value As String)
            If Not Object.Equals(m_strProductLabel, value) Then
                m_strProductLabel = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(ProductLabel))
            End If
        End Set
    End Property

    ''' <summary>
    ''' ProductPrice2 is backed by m_decProductPrice2, not by m_decfldPriceRetailPrice2. Neither
    ''' setter writes the other, so the two can hold different values.
    ''' </summary>
    Public Property ProductPrice2 As Decimal?
        Get
            Return m_decProductPrice2
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decProductPrice2, value) Then
                m_decProductPrice2 = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(ProductPrice2))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Colour values are kept as plain strings and are never parsed or validated. Because the
    ''' comparison is ordinal, "Red" and "red" differ, so only changing the case still marks the
    ''' record dirty.
    ''' </summary>
    Public Property ProductPosForeColor As String
        Get
            Return m_strProductPosForeColor
        End Get
        Set(value As String)
            If Not Object.Equals(m_strProductPosForeColor, value) Then
                m_strProductPosForeColor = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(ProductPosForeColor))
            End If
        End Set
    End Property

    Public Property ProductPosBackColor As String
        Get
            Return m_strProductPosBackColor
        End Get
        Set(value As String)
            If Not Object.Equals(m_strProductPosBackColor, value) Then
                m_strProductPosBackColor = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(ProductPosBackColor))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter looks only at this instance's own value. Nothing stops two products from holding
    ''' the same sort order, and Nothing stays distinct from 0.
    ''' </summary>
    Public Property ProductPosSortOrder As Integer?
        Get
            Return m_intProductPosSortOrder
        End Get
        Set(value? As Integer)
            If Not Object.Equals(m_intProductPosSortOrder, value) Then
                m_intProductPosSortOrder = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(ProductPosSortOrder))
            End If
        End Set
    End Property

    ''' <summary>
    ''' No check ties the minimum price to ProductPrice2 or to any retail price slot, so a minimum
    ''' above those prices, or a negative one, is stored unchanged.
    ''' </summary>
    Public Property ProductMinPrice As Decimal?
        Get
            Return m_decProductMinPrice
        End Get
        Set(value? As Decimal)
            If Not Object.Equals(m_decProductMinPrice, value) Then
                m_decProductMinPrice = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(ProductMinPrice))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both values are boxed as Boolean, so only a real switch between True and False passes the
    ''' check and raises the event.
    ''' </summary>
    Public Property PosAllowDiscount As Boolean
        Get
            Return m_blnPosAllowDiscount
        End Get
        Set(value As Boolean)
            ' A new record already holds False, so assigning False to it leaves it clean.
            If Not Object.Equals(m_blnPosAllowDiscount, value) Then
                m_blnPosAllowDiscount = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(PosAllowDiscount))
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is a three-state Boolean? like the other nullable flags. Moving from True to Nothing
    ''' counts as a change, dirties the record and raises "IgnoreVariableMeasure".
    ''' </summary>
    Public Property IgnoreVariableMeasure As Boolean?
        Get
            Return m_blnIgnoreVariableMeasure
        End Get
        Set(value? As Boolean)
            If Not Object.Equals(m_blnIgnoreVariableMeasure, value) Then
                m_blnIgnoreVariableMeasure = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(IgnoreVariableMeasure))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The GL code is stored exactly as given, with no format check or trimming. Any string,
    ''' including an empty one, is accepted.
    ''' </summary>
    Public Property ProductGLCode As String
        Get
            Return m_strProductGLCode
        End Get
        Set(value As String)
            If Not Object.Equals(m_strProductGLCode, value) Then
                m_strProductGLCode = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(ProductGLCode))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each of the four Integer? grade setters raises only its own name, and none of them touches
    ''' the Long ShabuShabu or Yakiniku fields.
    ''' </summary>
    Public Property fldMSARoastCombiOvenGradeID As Integer?
        Get
            Return m_intfldMSARoastCombiOvenGradeID
        End Get
        Set(value? As Integer)
            If Not Object.Equals(m_intfldMSARoastCombiOvenGradeID, value) Then
                m_intfldMSARoastCombiOvenGradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldMSARoastCombiOvenGradeID))
            End If
        End Set
    End Property

    Public Property fldMSASousVideDicedGradeID As Integer?
        Get
            Return m_intfldMSASousVideDicedGradeID
        End Get
        Set(value? As Integer)
            If Not Object.Equals(m_intfldMSASousVideDicedGradeID, value) Then
                m_intfldMSASousVideDicedGradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldMSASousVideDicedGradeID))
            End If
        End Set
    End Property

    Public Property fldMSARoastCold2GradeID As Integer?
        Get
            Return m_intfldMSARoastCold2GradeID
        End Get
        Set(value? As Integer)
            If Not Object.Equals(m_intfldMSARoastCold2GradeID, value) Then
                m_intfldMSARoastCold2GradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldMSARoastCold2GradeID))
            End If
        End Set
    End Property

    Public Property fldMSARoastCold10GradeID As Integer?
        Get
            Return m_intfldMSARoastCold10GradeID
        End Get
        Set(value? As Integer)
            If Not Object.Equals(m_intfldMSARoastCold10GradeID, value) Then
                m_intfldMSARoastCold10GradeID = value
                m_blnIsDirty = True
                RaisePropertyChanged(NameOf(fldMSARoastCold10GradeID))
            End If
        End Set
    End Property

    ''' <summary>
    ''' None of the other setters here writes to this field. Editing a price or flag leaves the
    ''' modified date as it was unless the caller assigns it as well.
    ''' </summary>
    Public Property fldModifiedDate As Date?
        Get
            Return m_dfldModifiedDate
        End Get
        Set(value? As Date)
            ' Two dates with the same ticks but a different Kind count as equal. The stored Kind
            ' is then kept and no event is raised.
            If Not Object.Equals(m_dfldModifiedDate, value) Then
                m_dfldModifiedDate = value
                ' Changing the modified date itself marks the record dirty, the same as any other
                ' field.
                m_blnIsDirty = True
                ' Assigning the modified date after editing other fields raises a second, separate
                ' event for this property, because each setter notifies only about its own change.
                RaisePropertyChanged(NameOf(fldModifiedDate))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only marks the record as new. All fields keep their defaults: Nothing for strings and
    ''' nullables, 0 for the Long grade IDs, False for PosAllowDiscount. Filling the record through
    ''' the properties afterwards sets the dirty flag for each value that differs from those
    ''' defaults.
    ''' </summary>
    Public Sub New()
        ' The constructor sets only m_blnIsNew and leaves m_blnIsDirty as it is. The two flags
        ' therefore move independently, so a record can be new but not dirty, or dirty but not
        ' new.
        m_blnIsNew = True
    End Sub

End Class

' Holds one company row in memory as a change-tracking data object. Each column has a private
' backing field, a public property and an entry in EscapedSelectFields, and all three lists follow
' the same order. Every getter returns its field directly. Every setter compares the old and new
' value with Object.Equals and stores the new value only when they differ. It then calls
' RaisePropertyChanged with the property's own name, so INotifyPropertyChanged listeners can
' react. All setters except CompanyID also set m_blnIsDirty, so the flag records edits to data
' columns but not to the key, and assigning an equal value stores nothing, flags nothing and
' notifies nobody.
Imports System.ComponentModel


Partial Friend Class DbSmsCompany
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Declared here so the class satisfies INotifyPropertyChanged. The setters reach it only
    ''' through RaisePropertyChanged, passing the property name as a string literal, so renaming a
    ''' property also means renaming that literal, or listeners bound to the name will stop hearing
    ''' about it.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#Region " Declarations "

#Region " Public Constant Declarations "

    ''' <summary>
    ''' Because this is a Const, its value is fixed at compile time wherever it is read. None of the
    ''' properties in this class use it; they only move values between fields and callers.
    ''' </summary>
    Public Const SQLTIMEOUT As Integer = 30000


#End Region ' Public Constant Declarations

#Region " Protected Constant Declarations "

    ''' <summary>
    ''' The double underscores keep this name from matching any of the 67 column names in
    ''' EscapedSelectFields. Being Protected, it is reachable only from this class and from types
    ''' derived from it.
    ''' </summary>
    Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

#End Region ' Protected Constant Declarations

#Region " Private Member Variables "

    ''' <summary>
    ''' Backing field for the key column. Its setter is the only one that leaves m_blnIsDirty
    ''' untouched, so assigning an ID does not by itself count as an edit.
    ''' </summary>
    Private m_intCompanyID As Integer
    Private m_intSuburbID As Integer
    Private m_strCompanyName As String
    Private m_strCompanyAddress As String
    Private m_intStateID As Integer
    ''' <summary>
    ''' Short fields (this one and m_shtCompanyTypeID) hold only -32768 to 32767. A wider value must
    ''' be narrowed before it reaches the setter, and CShort(40000) throws OverflowException before
    ''' any comparison or store happens.
    ''' </summary>
    Private m_shtCompanyPricingLevel As Short
    Private m_blnCompanyInactive As Boolean
    Private m_strCompanyWebsite As String
    Private m_intCompanyTruckRunNo As Integer
    Private m_intCompanyDeliveryPriority As Integer
    ''' <summary>
    ''' Declared as Long rather than Integer, so terminal numbers above 2147483647 still fit without
    ''' narrowing.
    ''' </summary>
    Private m_lngCompanyTerminalNo As Long
    Private m_shtCompanyTypeID As Short
    Private m_strCompanyCode As String
    Private m_strCompanyPostalAddress As String
    ''' <summary>
    ''' From here to m_strIntegrationSystemCompanyID, every field is either a String or a
    ''' Nullable(Of T). Each can therefore hold Nothing as a distinct "unset" state. The value-type
    ''' fields above always hold a value and default to 0 or False on a new instance.
    ''' </summary>
    Private m_shtCompanyStatus As Nullable(Of Short)
    Private m_dCompanyEditDate As Nullable(Of DateTime)
    Private m_decCompanyRebate As Nullable(Of [Decimal])
    Private m_intGroupID As Nullable(Of Integer)
    ''' <summary>
    ''' Kept as text rather than a number, so the comparison in its setter is on characters, not on
    ''' numeric value.
    ''' </summary>
    Private m_strCompanyCreditDays As String
    Private m_blnCompanyRequiresOrderNo As Nullable(Of Boolean)
    Private m_strCompanyEmailAddress As String
    Private m_strCompanyFax As String
    Private m_strCompanyTel As String
    ''' <summary>
    ''' The CustomText fields run 3, 2, 1, 5, 4. That matches the column order in
    ''' EscapedSelectFields, so keep any moved or added field at the same position in both lists.
    ''' </summary>
    Private m_strCompanyCustomText3 As String
    Private m_strCompanyCustomText2 As String
    Private m_strCompanyCustomText1 As String
    Private m_strCompanyCustomText5 As String
    Private m_strCompanyCustomText4 As String
    ''' <summary>
    ''' Nullable DateTime kept apart from m_strCompanyStandingOrderNo. The two are set through
    ''' separate properties, so one can change without the other.
    ''' </summary>
    Private m_dCompanyStandingOrderNoDate As Nullable(Of DateTime)
    Private m_strCompanyStandingOrderNo As String
    Private m_strCompanyNote As String
    Private m_blnCompanyIsSynch As Nullable(Of Boolean)
    Private m_blnCompanyIsEnableCarton As Nullable(Of Boolean)
    Private m_intHQID As Nullable(Of Integer)
    Private m_strCompanyReferenceCode As String
    Private m_intHooksOnLoan As Nullable(Of Integer)
    Private m_decCompanyDiscount As Nullable(Of [Decimal])
    Private m_strCompanyOrderNote As String
    Private m_strCompanySalesNote As String
    Private m_strCompanyEntity As String
    Private m_strCompanyPostcode As String
    Private m_strCompanyContact As String
    ''' <summary>
    ''' Nothing and Guid.Empty are different values here. Switching between them counts as a change
    ''' in the CountryID setter.
    ''' </summary>
    Private m_gCountryID As Nullable(Of Guid)
    Private m_blnExcludeExport As Nullable(Of Boolean)
    Private m_blnCompanyNotifyBackOrder As Nullable(Of Boolean)
    Private m_blnCompanyReqCtnPacking As Nullable(Of Boolean)
    Private m_intSiteID As Nullable(Of Integer)
    Private m_dCompanyModified As Nullable(Of DateTime)
    Private m_blnCompanyEmailOnExport As Nullable(Of Boolean)
    Private m_decCompanyMargin As Nullable(Of [Decimal])
    Private m_strCompanyExoAccNo As String
    Private m_strCompanyConsumerKey As String
    Private m_strCompanyConsumerSecret As String
    Private m_strCompanyABN As String
    Private m_blnCompanyEnableBatchLot As Nullable(Of Boolean)
    Private m_intFreightCompanyID As Nullable(Of Integer)
    Private m_strVendorNo As String
    Private m_strVendorName As String
    Private m_strSalesForceAccountSFID As String
    Private m_strSaleManager As String
    Private m_blnExcludeEmailInvoice As Nullable(Of Boolean)
    Private m_strCompanyCurrencyCode As String
    Private m_blnIsDistributionCentre As Nullable(Of Boolean)
    Private m_intPaymentTermID As Nullable(Of Integer)
    Private m_intIncotermID As Nullable(Of Integer)
    Private m_intMinDeliveryDays As Nullable(Of Integer)
    Private m_strIntegrationSystemCompanyID As String
    ''' <summary>
    ''' Starts True on every instance, and no member in this class changes it.
    ''' </summary>
    Private m_blnIsNew As Boolean = True
    ''' <summary>
    ''' Starts False, and the setters only ever set it to True, never back. One real edit keeps it
    ''' True even after a revert: CompanyName "a" to "b" and back to "a" still leaves it True.
    ''' </summary>
    Private m_blnIsDirty As Boolean


#End Region ' Private Member Variables

#End Region ' Declarations

#Region " Public Static Declarations "

    ''' <summary>
    ''' Holds one SQL Server bracket-quoted column name per backing field, in the same order as the
    ''' fields above: 67 entries, from CompanyID to IntegrationSystemCompanyID. The brackets let
    ''' each name be used as an identifier even where it would clash with a keyword. Adding a column
    ''' means adding a field, a property and an entry here, each at the matching position.
    ''' </summary>
    Public Shared ReadOnly EscapedSelectFields As String() = New String() {"[CompanyID]", "[SuburbID]", "[CompanyName]", "[CompanyAddress]", "[StateID]", "[CompanyPricingLevel]", "[CompanyInactive]", "[CompanyWebsite]", "[CompanyTruckRunNo]", "[CompanyDeliveryPriority]", "[CompanyTerminalNo]", "[CompanyTypeID]", "[CompanyCode]", "[CompanyPostalAddress]", "[CompanyStatus]", "[CompanyEditDate]", "[CompanyRebate]", "[GroupID]", "[CompanyCreditDays]", "[CompanyRequiresOrderNo]", "[CompanyEmailAddress]", "[CompanyFax]", _
                    "[CompanyTel]", "[CompanyCustomText3]", "[CompanyCustomText2]", "[CompanyCustomText1]", "[CompanyCustomText5]", "[CompanyCustomText4]", "[CompanyStandingOrderNoDate]", "[CompanyStandingOrderNo]", "[CompanyNote]", "[CompanyIsSynch]", "[CompanyIsEnableCarton]", "[HQID]", "[CompanyReferenceCode]", "[HooksOnLoan]", "[CompanyDiscount]", "[CompanyOrderNote]", "[CompanySalesNote]", "[CompanyEntity]", "[CompanyPostcode]", "[CompanyContact]", "[CountryID]", _
                    "[ExcludeExport]", "[CompanyNotifyBackOrder]", "[CompanyReqCtnPacking]", "[SiteID]", "[CompanyModified]", "[CompanyEmailOnExport]", "[CompanyMargin]", "[CompanyExoAccNo]", "[CompanyConsumerKey]", "[CompanyConsumerSecret]", "[CompanyABN]", "[CompanyEnableBatchLot]", "[FreightCompanyID]", "[VendorNo]", "[VendorName]", "[SalesForceAccountSFID]", "[SaleManager]", "[ExcludeEmailInvoice]", "[CompanyCurrencyCode]", "[IsDistributionCentre]", _
                    "[PaymentTermID]", "[IncotermID]", "[MinDeliveryDays]", "[IntegrationSystemCompanyID]"}

#End Region ' Public Static Declarations

#Region " Public Properties "

    ''' <summary>
    ''' Key property. It notifies listeners of changes but, unlike every other setter, never sets
    ''' m_blnIsDirty, so loading an ID into a fresh object leaves it looking unedited.
    ''' </summary>
    Public Property CompanyID() As Integer
        Get
            ' Getters do no work beyond returning the field. Reading a property never raises
            ' events or changes the dirty flag.
            Return m_intCompanyID
        End Get
        Set(ByVal Value As Integer)
            ' Both arguments are boxed Integers, so Object.Equals compares values. Assigning 42
            ' over a stored 42 skips the whole block: no store and no notification.
            If Not Object.Equals(m_intCompanyID, Value) Then
                m_intCompanyID = Value
                ' Raised after the store, so a handler that reads CompanyID back during the event
                ' sees the new value.
                RaisePropertyChanged("CompanyID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every setter from here on follows one pattern: compare, store, set m_blnIsDirty, then notify
    ''' by name. Keep that order when adding a column, so the flag and the value are both current
    ''' when listeners run.
    ''' </summary>
    Public Property SuburbID() As Integer
        Get
            Return m_intSuburbID
        End Get
        Set(ByVal Value As Integer)
            If Not Object.Equals(m_intSuburbID, Value) Then
                m_intSuburbID = Value
                ' Set before the event is raised, so anything that reads the flag from inside a
                ' PropertyChanged handler already sees the edit.
                m_blnIsDirty = True
                RaisePropertyChanged("SuburbID")
            End If
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            Return m_strCompanyName
        End Get
        Set(ByVal Value As String)
            ' Object.Equals on strings is ordinal and case-sensitive. "abc" and "ABC" differ and
            ' mark dirty, and Nothing and "" also differ, so replacing Nothing with an empty
            ' string counts as an edit.
            If Not Object.Equals(m_strCompanyName, Value) Then
                m_strCompanyName = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyName")
            End If
        End Set
    End Property

    Public Property CompanyAddress() As String
        Get
            Return m_strCompanyAddress
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyAddress, Value) Then
                m_strCompanyAddress = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyAddress")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Non-nullable Integer. A new instance reports 0 here until a value is assigned, and assigning
    ''' 0 to a new instance changes nothing and raises nothing.
    ''' </summary>
    Public Property StateID() As Integer
        Get
            Return m_intStateID
        End Get
        Set(ByVal Value As Integer)
            If Not Object.Equals(m_intStateID, Value) Then
                m_intStateID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("StateID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both operands are boxed as Short, so equality is by value. Assigning 5 over a stored 5 is
    ''' ignored.
    ''' </summary>
    Public Property CompanyPricingLevel() As Short
        Get
            Return m_shtCompanyPricingLevel
        End Get
        Set(ByVal Value As Short)
            If Not Object.Equals(m_shtCompanyPricingLevel, Value) Then
                m_shtCompanyPricingLevel = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyPricingLevel")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A plain Boolean, unlike the Nullable(Of Boolean) flags further down. It is always True or
    ''' False and defaults to False, so setting False on a new instance raises no event.
    ''' </summary>
    Public Property CompanyInactive() As Boolean
        Get
            Return m_blnCompanyInactive
        End Get
        Set(ByVal Value As Boolean)
            ' Flipping True to False or back always passes this test. Only assigning the same
            ' value is skipped.
            If Not Object.Equals(m_blnCompanyInactive, Value) Then
                m_blnCompanyInactive = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyInactive")
            End If
        End Set
    End Property

    Public Property CompanyWebsite() As String
        Get
            Return m_strCompanyWebsite
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyWebsite, Value) Then
                m_strCompanyWebsite = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyWebsite")
            End If
        End Set
    End Property

    Public Property CompanyTruckRunNo() As Integer
        Get
            Return m_intCompanyTruckRunNo
        End Get
        Set(ByVal Value As Integer)
            If Not Object.Equals(m_intCompanyTruckRunNo, Value) Then
                m_intCompanyTruckRunNo = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyTruckRunNo")
            End If
        End Set
    End Property

    Public Property CompanyDeliveryPriority() As Integer
        Get
            Return m_intCompanyDeliveryPriority
        End Get
        Set(ByVal Value As Integer)
            If Not Object.Equals(m_intCompanyDeliveryPriority, Value) Then
                m_intCompanyDeliveryPriority = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyDeliveryPriority")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter compares two boxed Longs. An Integer argument widens to Long first, so 7 and 7L
    ''' compare equal.
    ''' </summary>
    Public Property CompanyTerminalNo() As Long
        Get
            Return m_lngCompanyTerminalNo
        End Get
        Set(ByVal Value As Long)
            If Not Object.Equals(m_lngCompanyTerminalNo, Value) Then
                m_lngCompanyTerminalNo = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyTerminalNo")
            End If
        End Set
    End Property

    Public Property CompanyTypeID() As Short
        Get
            Return m_shtCompanyTypeID
        End Get
        Set(ByVal Value As Short)
            If Not Object.Equals(m_shtCompanyTypeID, Value) Then
                m_shtCompanyTypeID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyTypeID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same ordinal rule as CompanyName. Trailing spaces are significant, so "C01" and "C01 " are
    ''' different codes and mark dirty.
    ''' </summary>
    Public Property CompanyCode() As String
        Get
            Return m_strCompanyCode
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyCode, Value) Then
                m_strCompanyCode = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyCode")
            End If
        End Set
    End Property

    Public Property CompanyPostalAddress() As String
        Get
            Return m_strCompanyPostalAddress
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyPostalAddress, Value) Then
                m_strCompanyPostalAddress = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyPostalAddress")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Object.Equals boxes both Nullable(Of Short) values, and a value without content boxes to
    ''' Nothing. So Nothing over Nothing is equal and skipped, 0 over Nothing is a change, and 3
    ''' over 3 is skipped.
    ''' </summary>
    Public Property CompanyStatus() As Nullable(Of Short)
        Get
            Return m_shtCompanyStatus
        End Get
        Set(ByVal Value As Nullable(Of Short))
            If Not Object.Equals(m_shtCompanyStatus, Value) Then
                m_shtCompanyStatus = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyStatus")
            End If
        End Set
    End Property

    ''' <summary>
    ''' DateTime equality compares tick counts and ignores Kind. Assigning the same ticks with a
    ''' different Kind is treated as no change, and the stored value keeps its old Kind.
    ''' </summary>
    Public Property CompanyEditDate() As Nullable(Of DateTime)
        Get
            Return m_dCompanyEditDate
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            If Not Object.Equals(m_dCompanyEditDate, Value) Then
                m_dCompanyEditDate = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyEditDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Decimal equality ignores scale. Setting 1.50 when 1.5 is stored compares equal, so nothing
    ''' is stored and the field keeps 1.5 with its original scale.
    ''' </summary>
    Public Property CompanyRebate() As Nullable(Of [Decimal])
        Get
            Return m_decCompanyRebate
        End Get
        Set(ByVal Value As Nullable(Of [Decimal]))
            If Not Object.Equals(m_decCompanyRebate, Value) Then
                m_decCompanyRebate = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyRebate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Integer. Nothing means no group, while 0 is a real value, and moving between the
    ''' two marks the object dirty.
    ''' </summary>
    Public Property GroupID() As Nullable(Of Integer)
        Get
            Return m_intGroupID
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            If Not Object.Equals(m_intGroupID, Value) Then
                m_intGroupID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("GroupID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Held as text, so "30" and "030" compare as different and replacing one with the other marks
    ''' dirty, even though both read as the same number.
    ''' </summary>
    Public Property CompanyCreditDays() As String
        Get
            Return m_strCompanyCreditDays
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyCreditDays, Value) Then
                m_strCompanyCreditDays = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyCreditDays")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Three states: Nothing, False and True. Moving from Nothing to False is a change, even though
    ''' both give False from GetValueOrDefault.
    ''' </summary>
    Public Property CompanyRequiresOrderNo() As Nullable(Of Boolean)
        Get
            Return m_blnCompanyRequiresOrderNo
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnCompanyRequiresOrderNo, Value) Then
                m_blnCompanyRequiresOrderNo = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyRequiresOrderNo")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given: no trimming, case folding or format check happens here before the
    ''' comparison or the store.
    ''' </summary>
    Public Property CompanyEmailAddress() As String
        Get
            Return m_strCompanyEmailAddress
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyEmailAddress, Value) Then
                m_strCompanyEmailAddress = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyEmailAddress")
            End If
        End Set
    End Property

    Public Property CompanyFax() As String
        Get
            Return m_strCompanyFax
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyFax, Value) Then
                m_strCompanyFax = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyFax")
            End If
        End Set
    End Property

    Public Property CompanyTel() As String
        Get
            Return m_strCompanyTel
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyTel, Value) Then
                m_strCompanyTel = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyTel")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The five CustomText properties differ only in the digit. Each passes its own name, including
    ''' that digit, so listeners can tell them apart.
    ''' </summary>
    Public Property CompanyCustomText3() As String
        Get
            Return m_strCompanyCustomText3
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyCustomText3, Value) Then
                m_strCompanyCustomText3 = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyCustomText3")
            End If
        End Set
    End Property

    Public Property CompanyCustomText2() As String
        Get
            Return m_strCompanyCustomText2
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyCustomText2, Value) Then
                m_strCompanyCustomText2 = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyCustomText2")
            End If
        End Set
    End Property

    Public Property CompanyCustomText1() As String
        Get
            Return m_strCompanyCustomText1
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyCustomText1, Value) Then
                m_strCompanyCustomText1 = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyCustomText1")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Declared after CustomText1 to keep the 3, 2, 1, 5, 4 column order used by the fields and
    ''' EscapedSelectFields.
    ''' </summary>
    Public Property CompanyCustomText5() As String
        Get
            Return m_strCompanyCustomText5
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyCustomText5, Value) Then
                m_strCompanyCustomText5 = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyCustomText5")
            End If
        End Set
    End Property

    Public Property CompanyCustomText4() As String
        Get
            Return m_strCompanyCustomText4
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyCustomText4, Value) Then
                m_strCompanyCustomText4 = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyCustomText4")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same tick-based DateTime rule as CompanyEditDate. Changing only the time part, such as
    ''' moving from midnight to noon, is still a change.
    ''' </summary>
    Public Property CompanyStandingOrderNoDate() As Nullable(Of DateTime)
        Get
            Return m_dCompanyStandingOrderNoDate
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            If Not Object.Equals(m_dCompanyStandingOrderNoDate, Value) Then
                m_dCompanyStandingOrderNoDate = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyStandingOrderNoDate")
            End If
        End Set
    End Property

    Public Property CompanyStandingOrderNo() As String
        Get
            Return m_strCompanyStandingOrderNo
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyStandingOrderNo, Value) Then
                m_strCompanyStandingOrderNo = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyStandingOrderNo")
            End If
        End Set
    End Property

    Public Property CompanyNote() As String
        Get
            Return m_strCompanyNote
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyNote, Value) Then
                m_strCompanyNote = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyNote")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Boolean with the same three-state rule as CompanyRequiresOrderNo.
    ''' </summary>
    Public Property CompanyIsSynch() As Nullable(Of Boolean)
        Get
            Return m_blnCompanyIsSynch
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnCompanyIsSynch, Value) Then
                m_blnCompanyIsSynch = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyIsSynch")
            End If
        End Set
    End Property

    Public Property CompanyIsEnableCarton() As Nullable(Of Boolean)
        Get
            Return m_blnCompanyIsEnableCarton
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnCompanyIsEnableCarton, Value) Then
                m_blnCompanyIsEnableCarton = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyIsEnableCarton")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing and 0 are distinct here, as in GroupID, so clearing this to Nothing from 0 marks
    ''' dirty.
    ''' </summary>
    Public Property HQID() As Nullable(Of Integer)
        Get
            Return m_intHQID
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            If Not Object.Equals(m_intHQID, Value) Then
                m_intHQID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("HQID")
            End If
        End Set
    End Property

    Public Property CompanyReferenceCode() As String
        Get
            Return m_strCompanyReferenceCode
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyReferenceCode, Value) Then
                m_strCompanyReferenceCode = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyReferenceCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Integer with no range check. Negative counts are stored as given.
    ''' </summary>
    Public Property HooksOnLoan() As Nullable(Of Integer)
        Get
            Return m_intHooksOnLoan
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            If Not Object.Equals(m_intHooksOnLoan, Value) Then
                m_intHooksOnLoan = Value
                m_blnIsDirty = True
                RaisePropertyChanged("HooksOnLoan")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same Decimal rule as CompanyRebate: 0.0 and 0 are equal, so assigning one over the other
    ''' does not mark dirty.
    ''' </summary>
    Public Property CompanyDiscount() As Nullable(Of [Decimal])
        Get
            Return m_decCompanyDiscount
        End Get
        Set(ByVal Value As Nullable(Of [Decimal]))
            If Not Object.Equals(m_decCompanyDiscount, Value) Then
                m_decCompanyDiscount = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyDiscount")
            End If
        End Set
    End Property

    Public Property CompanyOrderNote() As String
        Get
            Return m_strCompanyOrderNote
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyOrderNote, Value) Then
                m_strCompanyOrderNote = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyOrderNote")
            End If
        End Set
    End Property

    Public Property CompanySalesNote() As String
        Get
            Return m_strCompanySalesNote
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanySalesNote, Value) Then
                m_strCompanySalesNote = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanySalesNote")
            End If
        End Set
    End Property

    Public Property CompanyEntity() As String
        Get
            Return m_strCompanyEntity
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyEntity, Value) Then
                m_strCompanyEntity = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyEntity")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String, not a number, so leading zeros such as "0800" survive and "800" counts as
    ''' a different value.
    ''' </summary>
    Public Property CompanyPostcode() As String
        Get
            Return m_strCompanyPostcode
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyPostcode, Value) Then
                m_strCompanyPostcode = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyPostcode")
            End If
        End Set
    End Property

    Public Property CompanyContact() As String
        Get
            Return m_strCompanyContact
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyContact, Value) Then
                m_strCompanyContact = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyContact")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Guid comparison is by value. Nothing and Guid.Empty differ, so changing either one into the
    ''' other raises a change.
    ''' </summary>
    Public Property CountryID() As Nullable(Of Guid)
        Get
            Return m_gCountryID
        End Get
        Set(ByVal Value As Nullable(Of Guid))
            If Not Object.Equals(m_gCountryID, Value) Then
                m_gCountryID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CountryID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Boolean. Nothing, False and True are three separate states for the comparison.
    ''' </summary>
    Public Property ExcludeExport() As Nullable(Of Boolean)
        Get
            Return m_blnExcludeExport
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnExcludeExport, Value) Then
                m_blnExcludeExport = Value
                m_blnIsDirty = True
                RaisePropertyChanged("ExcludeExport")
            End If
        End Set
    End Property

    Public Property CompanyNotifyBackOrder() As Nullable(Of Boolean)
        Get
            Return m_blnCompanyNotifyBackOrder
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnCompanyNotifyBackOrder, Value) Then
                m_blnCompanyNotifyBackOrder = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyNotifyBackOrder")
            End If
        End Set
    End Property

    Public Property CompanyReqCtnPacking() As Nullable(Of Boolean)
        Get
            Return m_blnCompanyReqCtnPacking
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnCompanyReqCtnPacking, Value) Then
                m_blnCompanyReqCtnPacking = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyReqCtnPacking")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Integer, handled exactly like GroupID and HQID.
    ''' </summary>
    Public Property SiteID() As Nullable(Of Integer)
        Get
            Return m_intSiteID
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            If Not Object.Equals(m_intSiteID, Value) Then
                m_intSiteID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("SiteID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set like any other column. Nothing in the other setters updates it automatically, so it
    ''' changes only when assigned directly, and assigning it marks the object dirty too.
    ''' </summary>
    Public Property CompanyModified() As Nullable(Of DateTime)
        Get
            Return m_dCompanyModified
        End Get
        Set(ByVal Value As Nullable(Of DateTime))
            If Not Object.Equals(m_dCompanyModified, Value) Then
                m_dCompanyModified = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyModified")
            End If
        End Set
    End Property

    Public Property CompanyEmailOnExport() As Nullable(Of Boolean)
        Get
            Return m_blnCompanyEmailOnExport
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnCompanyEmailOnExport, Value) Then
                m_blnCompanyEmailOnExport = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyEmailOnExport")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Decimal with the same scale-insensitive equality as CompanyRebate and
    ''' CompanyDiscount, and no range check on the value.
    ''' </summary>
    Public Property CompanyMargin() As Nullable(Of [Decimal])
        Get
            Return m_decCompanyMargin
        End Get
        Set(ByVal Value As Nullable(Of [Decimal]))
            If Not Object.Equals(m_decCompanyMargin, Value) Then
                m_decCompanyMargin = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyMargin")
            End If
        End Set
    End Property

    Public Property CompanyExoAccNo() As String
        Get
            Return m_strCompanyExoAccNo
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyExoAccNo, Value) Then
                m_strCompanyExoAccNo = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyExoAccNo")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The event argument carries only the name "CompanyConsumerKey", not the value. Listeners that
    ''' need the new key must read the property.
    ''' </summary>
    Public Property CompanyConsumerKey() As String
        Get
            Return m_strCompanyConsumerKey
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyConsumerKey, Value) Then
                m_strCompanyConsumerKey = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyConsumerKey")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Handled like CompanyConsumerKey: only the property name reaches listeners, so they must read
    ''' the property for the value.
    ''' </summary>
    Public Property CompanyConsumerSecret() As String
        Get
            Return m_strCompanyConsumerSecret
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyConsumerSecret, Value) Then
                m_strCompanyConsumerSecret = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyConsumerSecret")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as raw text, so spacing matters: "12 345" and "12345" are different values for the
    ''' comparison.
    ''' </summary>
    Public Property CompanyABN() As String
        Get
            Return m_strCompanyABN
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyABN, Value) Then
                m_strCompanyABN = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyABN")
            End If
        End Set
    End Property

    Public Property CompanyEnableBatchLot() As Nullable(Of Boolean)
        Get
            Return m_blnCompanyEnableBatchLot
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnCompanyEnableBatchLot, Value) Then
                m_blnCompanyEnableBatchLot = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyEnableBatchLot")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Integer. Nothing and 0 are distinct, and moving between them marks dirty.
    ''' </summary>
    Public Property FreightCompanyID() As Nullable(Of Integer)
        Get
            Return m_intFreightCompanyID
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            If Not Object.Equals(m_intFreightCompanyID, Value) Then
                m_intFreightCompanyID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("FreightCompanyID")
            End If
        End Set
    End Property

    Public Property VendorNo() As String
        Get
            Return m_strVendorNo
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strVendorNo, Value) Then
                m_strVendorNo = Value
                m_blnIsDirty = True
                RaisePropertyChanged("VendorNo")
            End If
        End Set
    End Property

    Public Property VendorName() As String
        Get
            Return m_strVendorName
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strVendorName, Value) Then
                m_strVendorName = Value
                m_blnIsDirty = True
                RaisePropertyChanged("VendorName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' String setter like the others. Case differences in the identifier text count as a change
    ''' because the comparison is ordinal.
    ''' </summary>
    Public Property SalesForceAccountSFID() As String
        Get
            Return m_strSalesForceAccountSFID
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strSalesForceAccountSFID, Value) Then
                m_strSalesForceAccountSFID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("SalesForceAccountSFID")
            End If
        End Set
    End Property

    Public Property SaleManager() As String
        Get
            Return m_strSaleManager
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strSaleManager, Value) Then
                m_strSaleManager = Value
                m_blnIsDirty = True
                RaisePropertyChanged("SaleManager")
            End If
        End Set
    End Property

    Public Property ExcludeEmailInvoice() As Nullable(Of Boolean)
        Get
            Return m_blnExcludeEmailInvoice
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnExcludeEmailInvoice, Value) Then
                m_blnExcludeEmailInvoice = Value
                m_blnIsDirty = True
                RaisePropertyChanged("ExcludeEmailInvoice")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. "aud" and "AUD" differ under the ordinal comparison, so a case change alone
    ''' marks dirty.
    ''' </summary>
    Public Property CompanyCurrencyCode() As String
        Get
            Return m_strCompanyCurrencyCode
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strCompanyCurrencyCode, Value) Then
                m_strCompanyCurrencyCode = Value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyCurrencyCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Boolean. Going from Nothing to True or False, or between them, counts as an edit.
    ''' </summary>
    Public Property IsDistributionCentre() As Nullable(Of Boolean)
        Get
            Return m_blnIsDistributionCentre
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnIsDistributionCentre, Value) Then
                m_blnIsDistributionCentre = Value
                m_blnIsDirty = True
                RaisePropertyChanged("IsDistributionCentre")
            End If
        End Set
    End Property

    Public Property PaymentTermID() As Nullable(Of Integer)
        Get
            Return m_intPaymentTermID
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            If Not Object.Equals(m_intPaymentTermID, Value) Then
                m_intPaymentTermID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("PaymentTermID")
            End If
        End Set
    End Property

    Public Property IncotermID() As Nullable(Of Integer)
        Get
            Return m_intIncotermID
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            If Not Object.Equals(m_intIncotermID, Value) Then
                m_intIncotermID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("IncotermID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable Integer with no lower bound check. 0 and negative values are stored as given.
    ''' </summary>
    Public Property MinDeliveryDays() As Nullable(Of Integer)
        Get
            Return m_intMinDeliveryDays
        End Get
        Set(ByVal Value As Nullable(Of Integer))
            If Not Object.Equals(m_intMinDeliveryDays, Value) Then
                m_intMinDeliveryDays = Value
                m_blnIsDirty = True
                RaisePropertyChanged("MinDeliveryDays")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Last column; it matches the final entry of EscapedSelectFields. A new column added after it
    ''' belongs at the end of the field list, the property list and that array, so positions stay
    ''' aligned.
    ''' </summary>
    Public Property IntegrationSystemCompanyID() As String
        Get
            Return m_strIntegrationSystemCompanyID
        End Get
        Set(ByVal Value As String)
            If Not Object.Equals(m_strIntegrationSystemCompanyID, Value) Then
                m_strIntegrationSystemCompanyID = Value
                m_blnIsDirty = True
                ' Like every setter, this passes a literal name to RaisePropertyChanged. The
                ' literal must equal the property name for listeners that filter by name to see
                ' this change.
                RaisePropertyChanged("IntegrationSystemCompanyID")
            End If
        End Set
    End Property

#End Region ' Public Properties

End Class

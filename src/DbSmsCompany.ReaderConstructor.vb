' Builds a DbSmsCompany from the current row of a SqlDataReader by copying each column, addressed
' by ordinal 0 to 66, into the matching private backing field. The partial class also declares
' that it implements INotifyPropertyChanged. Callers run a query whose select list matches this
' column order, call Read, and pass the reader here once Read has returned True. The constructor
' reads only that row and never advances or closes the reader, so the caller keeps ownership of
' it.
Imports System.ComponentModel
Imports System.Data.SqlClient
Partial Class DbSmsCompany
    Implements INotifyPropertyChanged
#Region "Private variables"
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Precondition: the reader must be positioned on a row and return at least 67 columns in
    ''' exactly this order, or indexing throws or values land in the wrong fields. Because it is
    ''' Protected, only this class or a derived one can create instances this way.
    ''' </summary>
    Protected Sub New(ByVal drReader As SqlClient.SqlDataReader)
        ' Columns 0 through 12 are read without a DBNull check, so each must be non-null. CInt,
        ' CStr, CShort, CBool or CLng of a DBNull value throws an InvalidCastException and aborts
        ' construction.
        m_intCompanyID = CInt(drReader(0))
        m_intSuburbID = CInt(drReader(1))
        m_strCompanyName = CStr(drReader(2))
        m_strCompanyAddress = CStr(drReader(3))
        m_intStateID = CInt(drReader(4))
        m_shtCompanyPricingLevel = CShort(drReader(5))
        m_blnCompanyInactive = CBool(drReader(6))
        m_strCompanyWebsite = CStr(drReader(7))
        m_intCompanyTruckRunNo = CInt(drReader(8))
        m_intCompanyDeliveryPriority = CInt(drReader(9))
        ' CLng widens whatever integral value the column holds to Long.
        m_lngCompanyTerminalNo = CLng(drReader(10))
        m_shtCompanyTypeID = CShort(drReader(11))
        m_strCompanyCode = CStr(drReader(12))
        ' From here on every column is null-checked. For strings the If yields Object, and CStr of
        ' Nothing gives Nothing, so a NULL address stays Nothing rather than becoming an empty
        ' string.
        m_strCompanyPostalAddress = CStr(If(drReader.IsDBNull(13), Nothing, drReader(13)))
        ' New Nullable(Of Short)() is used instead of Nothing because If(cond, Nothing, CShort(x))
        ' would infer Short and turn a NULL into 0. Here a NULL status gives HasValue False, while
        ' a stored 3 gives 3.
        m_shtCompanyStatus = If(drReader.IsDBNull(14), New Nullable(Of Short)(), CShort(drReader(14)))
        m_dCompanyEditDate = If(drReader.IsDBNull(15), New Nullable(Of Date)(), CDate(drReader(15)))
        m_decCompanyRebate = If(drReader.IsDBNull(16), New Nullable(Of Decimal)(), CDec(drReader(16)))
        m_intGroupID = If(drReader.IsDBNull(17), New Nullable(Of Integer)(), CInt(drReader(17)))
        m_strCompanyCreditDays = CStr(If(drReader.IsDBNull(18), Nothing, drReader(18)))
        m_blnCompanyRequiresOrderNo = If(drReader.IsDBNull(19), New Nullable(Of Boolean)(), CBool(drReader(19)))
        m_strCompanyEmailAddress = CStr(If(drReader.IsDBNull(20), Nothing, drReader(20)))
        m_strCompanyFax = CStr(If(drReader.IsDBNull(21), Nothing, drReader(21)))
        m_strCompanyTel = CStr(If(drReader.IsDBNull(22), Nothing, drReader(22)))
        m_strCompanyCustomText3 = CStr(If(drReader.IsDBNull(23), Nothing, drReader(23)))
        m_strCompanyCustomText2 = CStr(If(drReader.IsDBNull(24), Nothing, drReader(24)))
        m_strCompanyCustomText1 = CStr(If(drReader.IsDBNull(25), Nothing, drReader(25)))
        m_strCompanyCustomText5 = CStr(If(drReader.IsDBNull(26), Nothing, drReader(26)))
        m_strCompanyCustomText4 = CStr(If(drReader.IsDBNull(27), Nothing, drReader(27)))
        m_dCompanyStandingOrderNoDate = If(drReader.IsDBNull(28), New Nullable(Of Date)(), CDate(drReader(28)))
        m_strCompanyStandingOrderNo = CStr(If(drReader.IsDBNull(29), Nothing, drReader(29)))
        m_strCompanyNote = CStr(If(drReader.IsDBNull(30), Nothing, drReader(30)))
        m_blnCompanyIsSynch = If(drReader.IsDBNull(31), New Nullable(Of Boolean)(), CBool(drReader(31)))
        m_blnCompanyIsEnableCarton = If(drReader.IsDBNull(32), New Nullable(Of Boolean)(), CBool(drReader(32)))
        m_intHQID = If(drReader.IsDBNull(33), New Nullable(Of Integer)(), CInt(drReader(33)))
        m_strCompanyReferenceCode = CStr(If(drReader.IsDBNull(34), Nothing, drReader(34)))
        m_intHooksOnLoan = If(drReader.IsDBNull(35), New Nullable(Of Integer)(), CInt(drReader(35)))
        m_decCompanyDiscount = If(drReader.IsDBNull(36), New Nullable(Of Decimal)(), CDec(drReader(36)))
        m_strCompanyOrderNote = CStr(If(drReader.IsDBNull(37), Nothing, drReader(37)))
        m_strCompanySalesNote = CStr(If(drReader.IsDBNull(38), Nothing, drReader(38)))
        m_strCompanyEntity = CStr(If(drReader.IsDBNull(39), Nothing, drReader(39)))
        m_strCompanyPostcode = CStr(If(drReader.IsDBNull(40), Nothing, drReader(40)))
        m_strCompanyContact = CStr(If(drReader.IsDBNull(41), Nothing, drReader(41)))
        ' CType unboxes the value to Guid, so a non-null value in this column must be a
        ' uniqueidentifier; any other type throws.
        m_gCountryID = If(drReader.IsDBNull(42), New Nullable(Of Guid)(), CType(drReader(42), Guid))
        m_blnExcludeExport = If(drReader.IsDBNull(43), New Nullable(Of Boolean)(), CBool(drReader(43)))
        m_blnCompanyNotifyBackOrder = If(drReader.IsDBNull(44), New Nullable(Of Boolean)(), CBool(drReader(44)))
        m_blnCompanyReqCtnPacking = If(drReader.IsDBNull(45), New Nullable(Of Boolean)(), CBool(drReader(45)))
        m_intSiteID = If(drReader.IsDBNull(46), New Nullable(Of Integer)(), CInt(drReader(46)))
        m_dCompanyModified = If(drReader.IsDBNull(47), New Nullable(Of Date)(), CDate(drReader(47)))
        m_blnCompanyEmailOnExport = If(drReader.IsDBNull(48), New Nullable(Of Boolean)(), CBool(drReader(48)))
        m_decCompanyMargin = If(drReader.IsDBNull(49), New Nullable(Of Decimal)(), CDec(drReader(49)))
        m_strCompanyExoAccNo = CStr(If(drReader.IsDBNull(50), Nothing, drReader(50)))
        m_strCompanyConsumerKey = CStr(If(drReader.IsDBNull(51), Nothing, drReader(51)))
        m_strCompanyConsumerSecret = CStr(If(drReader.IsDBNull(52), Nothing, drReader(52)))
        m_strCompanyABN = CStr(If(drReader.IsDBNull(53), Nothing, drReader(53)))
        m_blnCompanyEnableBatchLot = If(drReader.IsDBNull(54), New Nullable(Of Boolean)(), CBool(drReader(54)))
        m_intFreightCompanyID = If(drReader.IsDBNull(55), New Nullable(Of Integer)(), CInt(drReader(55)))
        m_strVendorNo = CStr(If(drReader.IsDBNull(56), Nothing, drReader(56)))
        m_strVendorName = CStr(If(drReader.IsDBNull(57), Nothing, drReader(57)))
        m_strSalesForceAccountSFID = CStr(If(drReader.IsDBNull(58), Nothing, drReader(58)))
        m_strSaleManager = CStr(If(drReader.IsDBNull(59), Nothing, drReader(59)))
        m_blnExcludeEmailInvoice = If(drReader.IsDBNull(60), New Nullable(Of Boolean)(), CBool(drReader(60)))
        m_strCompanyCurrencyCode = CStr(If(drReader.IsDBNull(61), Nothing, drReader(61)))
        m_blnIsDistributionCentre = If(drReader.IsDBNull(62), New Nullable(Of Boolean)(), CBool(drReader(62)))
        m_intPaymentTermID = If(drReader.IsDBNull(63), New Nullable(Of Integer)(), CInt(drReader(63)))
        m_intIncotermID = If(drReader.IsDBNull(64), New Nullable(Of Integer)(), CInt(drReader(64)))
        m_intMinDeliveryDays = If(drReader.IsDBNull(65), New Nullable(Of Integer)(), CInt(drReader(65)))
        ' This is the last ordinal read. A column added to the end of the select list needs a
        ' matching line here to keep positions aligned.
        m_strIntegrationSystemCompanyID = CStr(If(drReader.IsDBNull(66), Nothing, drReader(66)))
    End Sub
#End Region
End Class

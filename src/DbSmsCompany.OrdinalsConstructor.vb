' Builds a DbSmsCompany from the current row of a SqlDataReader and supplies a helper for raising
' PropertyChanged. An Ordinals object gives, for each known column, its position in the reader,
' and the constructor copies only the columns whose position is not -1, so one constructor serves
' queries that select any subset of columns. The reader must already sit on a row (Read has
' returned True) before the constructor is called. The first group of columns is copied as read,
' while the later group turns a database null into Nothing.
Imports System.Data.SqlClient


Partial Friend Class DbSmsCompany
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Every assignment follows the same guard: an ordinal above -1 means the column exists in this
    ''' result set, and only then is the reader touched at that index. The test is &gt; -1 rather
    ''' than &gt; 0 because 0 is a valid position: if CompanyID is the first selected column its
    ''' ordinal is 0, and it must still be read. A field whose ordinal is -1 is left at its default
    ''' value.
    ''' </summary>
    Public Sub New(ByVal drReader As SqlDataReader, ByVal oOrdinals As Ordinals)
        ' These leading columns are read with no DBNull check and stored directly. The reader's
        ' indexer returns Object, so each value goes through whatever conversion the field's
        ' declared type requires.
        If oOrdinals.FieldCompanyID > -1 Then m_intCompanyID = drReader(oOrdinals.FieldCompanyID)
        If oOrdinals.FieldSuburbID > -1 Then m_intSuburbID = drReader(oOrdinals.FieldSuburbID)
        If oOrdinals.FieldCompanyName > -1 Then m_strCompanyName = drReader(oOrdinals.FieldCompanyName)
        If oOrdinals.FieldCompanyAddress > -1 Then m_strCompanyAddress = drReader(oOrdinals.FieldCompanyAddress)
        If oOrdinals.FieldStateID > -1 Then m_intStateID = drReader(oOrdinals.FieldStateID)
        ' Columns are looked up by ordinal rather than by name, so each read is a direct index
        ' into the row with no name search.
        If oOrdinals.FieldCompanyPricingLevel > -1 Then m_shtCompanyPricingLevel = drReader(oOrdinals.FieldCompanyPricingLevel)
        If oOrdinals.FieldCompanyInactive > -1 Then m_blnCompanyInactive = drReader(oOrdinals.FieldCompanyInactive)
        If oOrdinals.FieldCompanyWebsite > -1 Then m_strCompanyWebsite = drReader(oOrdinals.FieldCompanyWebsite)
        If oOrdinals.FieldCompanyTruckRunNo > -1 Then m_intCompanyTruckRunNo = drReader(oOrdinals.FieldCompanyTruckRunNo)
        If oOrdinals.FieldCompanyDeliveryPriority > -1 Then m_intCompanyDeliveryPriority = drReader(oOrdinals.FieldCompanyDeliveryPriority)
        If oOrdinals.FieldCompanyTerminalNo > -1 Then m_lngCompanyTerminalNo = drReader(oOrdinals.FieldCompanyTerminalNo)
        If oOrdinals.FieldCompanyTypeID > -1 Then m_shtCompanyTypeID = drReader(oOrdinals.FieldCompanyTypeID)
        If oOrdinals.FieldCompanyCode > -1 Then m_strCompanyCode = drReader(oOrdinals.FieldCompanyCode)
        ' From here on, each read first calls IsDBNull on the same ordinal. When the column is
        ' null, the field gets Nothing instead of a DBNull object; otherwise it gets the raw
        ' reader value.
        If oOrdinals.FieldCompanyPostalAddress > -1 Then m_strCompanyPostalAddress = If(drReader.IsDBNull(oOrdinals.FieldCompanyPostalAddress), Nothing, drReader(oOrdinals.FieldCompanyPostalAddress))
        ' The CType(Nothing, Short?) branch fixes the If operator's result type as Short?. With a
        ' bare Nothing, the result would be typed Short and a null column would arrive as 0. As
        ' traced: a stored value of 3 gives CShort(3), a field holding 3; a database null gives a
        ' field with no value, which callers can tell apart from 0.
        If oOrdinals.FieldCompanyStatus > -1 Then m_shtCompanyStatus = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyStatus), CShort(drReader(oOrdinals.FieldCompanyStatus)), CType(Nothing, Short?))
        ' This is the same nullable pattern for dates: CDate converts a present value, and a null
        ' column leaves the field as an empty Date?.
        If oOrdinals.FieldCompanyEditDate > -1 Then m_dCompanyEditDate = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyEditDate), CDate(drReader(oOrdinals.FieldCompanyEditDate)), CType(Nothing, Date?))
        If oOrdinals.FieldCompanyRebate > -1 Then m_decCompanyRebate = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyRebate), CDec(drReader(oOrdinals.FieldCompanyRebate)), CType(Nothing, Decimal?))
        If oOrdinals.FieldGroupID > -1 Then m_intGroupID = If(Not drReader.IsDBNull(oOrdinals.FieldGroupID), CInt(drReader(oOrdinals.FieldGroupID)), CType(Nothing, Integer?))
        ' Nothing is a valid value for both a null reference and an unset nullable, so text-style
        ' columns need no typed cast of Nothing here.
        If oOrdinals.FieldCompanyCreditDays > -1 Then m_strCompanyCreditDays = If(drReader.IsDBNull(oOrdinals.FieldCompanyCreditDays), Nothing, drReader(oOrdinals.FieldCompanyCreditDays))
        If oOrdinals.FieldCompanyRequiresOrderNo > -1 Then m_blnCompanyRequiresOrderNo = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyRequiresOrderNo), CBool(drReader(oOrdinals.FieldCompanyRequiresOrderNo)), CType(Nothing, Boolean?))
        If oOrdinals.FieldCompanyEmailAddress > -1 Then m_strCompanyEmailAddress = If(drReader.IsDBNull(oOrdinals.FieldCompanyEmailAddress), Nothing, drReader(oOrdinals.FieldCompanyEmailAddress))
        If oOrdinals.FieldCompanyFax > -1 Then m_strCompanyFax = If(drReader.IsDBNull(oOrdinals.FieldCompanyFax), Nothing, drReader(oOrdinals.FieldCompanyFax))
        If oOrdinals.FieldCompanyTel > -1 Then m_strCompanyTel = If(drReader.IsDBNull(oOrdinals.FieldCompanyTel), Nothing, drReader(oOrdinals.FieldCompanyTel))
        If oOrdinals.FieldCompanyCustomText3 > -1 Then m_strCompanyCustomText3 = If(drReader.IsDBNull(oOrdinals.FieldCompanyCustomText3), Nothing, drReader(oOrdinals.FieldCompanyCustomText3))
        If oOrdinals.FieldCompanyCustomText2 > -1 Then m_strCompanyCustomText2 = If(drReader.IsDBNull(oOrdinals.FieldCompanyCustomText2), Nothing, drReader(oOrdinals.FieldCompanyCustomText2))
        If oOrdinals.FieldCompanyCustomText1 > -1 Then m_strCompanyCustomText1 = If(drReader.IsDBNull(oOrdinals.FieldCompanyCustomText1), Nothing, drReader(oOrdinals.FieldCompanyCustomText1))
        If oOrdinals.FieldCompanyCustomText5 > -1 Then m_strCompanyCustomText5 = If(drReader.IsDBNull(oOrdinals.FieldCompanyCustomText5), Nothing, drReader(oOrdinals.FieldCompanyCustomText5))
        If oOrdinals.FieldCompanyCustomText4 > -1 Then m_strCompanyCustomText4 = If(drReader.IsDBNull(oOrdinals.FieldCompanyCustomText4), Nothing, drReader(oOrdinals.FieldCompanyCustomText4))
        ' The standing-order date and its number are read as two independent columns, so either
        ' one can be null while the other is set.
        If oOrdinals.FieldCompanyStandingOrderNoDate > -1 Then m_dCompanyStandingOrderNoDate = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyStandingOrderNoDate), CDate(drReader(oOrdinals.FieldCompanyStandingOrderNoDate)), CType(Nothing, Date?))
        If oOrdinals.FieldCompanyStandingOrderNo > -1 Then m_strCompanyStandingOrderNo = If(drReader.IsDBNull(oOrdinals.FieldCompanyStandingOrderNo), Nothing, drReader(oOrdinals.FieldCompanyStandingOrderNo))
        If oOrdinals.FieldCompanyNote > -1 Then m_strCompanyNote = If(drReader.IsDBNull(oOrdinals.FieldCompanyNote), Nothing, drReader(oOrdinals.FieldCompanyNote))
        If oOrdinals.FieldCompanyIsSynch > -1 Then m_blnCompanyIsSynch = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyIsSynch), CBool(drReader(oOrdinals.FieldCompanyIsSynch)), CType(Nothing, Boolean?))
        If oOrdinals.FieldCompanyIsEnableCarton > -1 Then m_blnCompanyIsEnableCarton = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyIsEnableCarton), CBool(drReader(oOrdinals.FieldCompanyIsEnableCarton)), CType(Nothing, Boolean?))
        If oOrdinals.FieldHQID > -1 Then m_intHQID = If(Not drReader.IsDBNull(oOrdinals.FieldHQID), CInt(drReader(oOrdinals.FieldHQID)), CType(Nothing, Integer?))
        If oOrdinals.FieldCompanyReferenceCode > -1 Then m_strCompanyReferenceCode = If(drReader.IsDBNull(oOrdinals.FieldCompanyReferenceCode), Nothing, drReader(oOrdinals.FieldCompanyReferenceCode))
        If oOrdinals.FieldHooksOnLoan > -1 Then m_intHooksOnLoan = If(Not drReader.IsDBNull(oOrdinals.FieldHooksOnLoan), CInt(drReader(oOrdinals.FieldHooksOnLoan)), CType(Nothing, Integer?))
        ' Decimal columns use CDec, so a non-null value becomes a Decimal? with a value and a null
        ' becomes an empty Decimal?. A zero stored in the database stays 0, distinct from Nothing.
        If oOrdinals.FieldCompanyDiscount > -1 Then m_decCompanyDiscount = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyDiscount), CDec(drReader(oOrdinals.FieldCompanyDiscount)), CType(Nothing, Decimal?))
        If oOrdinals.FieldCompanyOrderNote > -1 Then m_strCompanyOrderNote = If(drReader.IsDBNull(oOrdinals.FieldCompanyOrderNote), Nothing, drReader(oOrdinals.FieldCompanyOrderNote))
        If oOrdinals.FieldCompanySalesNote > -1 Then m_strCompanySalesNote = If(drReader.IsDBNull(oOrdinals.FieldCompanySalesNote), Nothing, drReader(oOrdinals.FieldCompanySalesNote))
        If oOrdinals.FieldCompanyEntity > -1 Then m_strCompanyEntity = If(drReader.IsDBNull(oOrdinals.FieldCompanyEntity), Nothing, drReader(oOrdinals.FieldCompanyEntity))
        If oOrdinals.FieldCompanyPostcode > -1 Then m_strCompanyPostcode = If(drReader.IsDBNull(oOrdinals.FieldCompanyPostcode), Nothing, drReader(oOrdinals.FieldCompanyPostcode))
        If oOrdinals.FieldCompanyContact > -1 Then m_strCompanyContact = If(drReader.IsDBNull(oOrdinals.FieldCompanyContact), Nothing, drReader(oOrdinals.FieldCompanyContact))
        ' A uniqueidentifier column comes back as a System.Guid, so CType unboxes it directly into
        ' a Guid?. A null column yields an empty Guid? rather than Guid.Empty.
        If oOrdinals.FieldCountryID > -1 Then m_gCountryID = If(Not drReader.IsDBNull(oOrdinals.FieldCountryID), CType(drReader(oOrdinals.FieldCountryID), System.Guid), CType(Nothing, System.Guid?))
        If oOrdinals.FieldExcludeExport > -1 Then m_blnExcludeExport = If(Not drReader.IsDBNull(oOrdinals.FieldExcludeExport), CBool(drReader(oOrdinals.FieldExcludeExport)), CType(Nothing, Boolean?))
        If oOrdinals.FieldCompanyNotifyBackOrder > -1 Then m_blnCompanyNotifyBackOrder = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyNotifyBackOrder), CBool(drReader(oOrdinals.FieldCompanyNotifyBackOrder)), CType(Nothing, Boolean?))
        If oOrdinals.FieldCompanyReqCtnPacking > -1 Then m_blnCompanyReqCtnPacking = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyReqCtnPacking), CBool(drReader(oOrdinals.FieldCompanyReqCtnPacking)), CType(Nothing, Boolean?))
        If oOrdinals.FieldSiteID > -1 Then m_intSiteID = If(Not drReader.IsDBNull(oOrdinals.FieldSiteID), CInt(drReader(oOrdinals.FieldSiteID)), CType(Nothing, Integer?))
        ' This date column follows the same null-to-Nothing rule as the edit date above.
        If oOrdinals.FieldCompanyModified > -1 Then m_dCompanyModified = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyModified), CDate(drReader(oOrdinals.FieldCompanyModified)), CType(Nothing, Date?))
        If oOrdinals.FieldCompanyEmailOnExport > -1 Then m_blnCompanyEmailOnExport = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyEmailOnExport), CBool(drReader(oOrdinals.FieldCompanyEmailOnExport)), CType(Nothing, Boolean?))
        If oOrdinals.FieldCompanyMargin > -1 Then m_decCompanyMargin = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyMargin), CDec(drReader(oOrdinals.FieldCompanyMargin)), CType(Nothing, Decimal?))
        If oOrdinals.FieldCompanyExoAccNo > -1 Then m_strCompanyExoAccNo = If(drReader.IsDBNull(oOrdinals.FieldCompanyExoAccNo), Nothing, drReader(oOrdinals.FieldCompanyExoAccNo))
        If oOrdinals.FieldCompanyConsumerKey > -1 Then m_strCompanyConsumerKey = If(drReader.IsDBNull(oOrdinals.FieldCompanyConsumerKey), Nothing, drReader(oOrdinals.FieldCompanyConsumerKey))
        If oOrdinals.FieldCompanyConsumerSecret > -1 Then m_strCompanyConsumerSecret = If(drReader.IsDBNull(oOrdinals.FieldCompanyConsumerSecret), Nothing, drReader(oOrdinals.FieldCompanyConsumerSecret))
        If oOrdinals.FieldCompanyABN > -1 Then m_strCompanyABN = If(drReader.IsDBNull(oOrdinals.FieldCompanyABN), Nothing, drReader(oOrdinals.FieldCompanyABN))
        ' Boolean columns use CBool, so a stored bit of 1 gives True and 0 gives False, while a
        ' null gives a Boolean? with no value rather than False.
        If oOrdinals.FieldCompanyEnableBatchLot > -1 Then m_blnCompanyEnableBatchLot = If(Not drReader.IsDBNull(oOrdinals.FieldCompanyEnableBatchLot), CBool(drReader(oOrdinals.FieldCompanyEnableBatchLot)), CType(Nothing, Boolean?))
        If oOrdinals.FieldFreightCompanyID > -1 Then m_intFreightCompanyID = If(Not drReader.IsDBNull(oOrdinals.FieldFreightCompanyID), CInt(drReader(oOrdinals.FieldFreightCompanyID)), CType(Nothing, Integer?))
        If oOrdinals.FieldVendorNo > -1 Then m_strVendorNo = If(drReader.IsDBNull(oOrdinals.FieldVendorNo), Nothing, drReader(oOrdinals.FieldVendorNo))
        If oOrdinals.FieldVendorName > -1 Then m_strVendorName = If(drReader.IsDBNull(oOrdinals.FieldVendorName), Nothing, drReader(oOrdinals.FieldVendorName))
        If oOrdinals.FieldSalesForceAccountSFID > -1 Then m_strSalesForceAccountSFID = If(drReader.IsDBNull(oOrdinals.FieldSalesForceAccountSFID), Nothing, drReader(oOrdinals.FieldSalesForceAccountSFID))
        If oOrdinals.FieldSaleManager > -1 Then m_strSaleManager = If(drReader.IsDBNull(oOrdinals.FieldSaleManager), Nothing, drReader(oOrdinals.FieldSaleManager))
        If oOrdinals.FieldExcludeEmailInvoice > -1 Then m_blnExcludeEmailInvoice = If(Not drReader.IsDBNull(oOrdinals.FieldExcludeEmailInvoice), CBool(drReader(oOrdinals.FieldExcludeEmailInvoice)), CType(Nothing, Boolean?))
        If oOrdinals.FieldCompanyCurrencyCode > -1 Then m_strCompanyCurrencyCode = If(drReader.IsDBNull(oOrdinals.FieldCompanyCurrencyCode), Nothing, drReader(oOrdinals.FieldCompanyCurrencyCode))
        If oOrdinals.FieldIsDistributionCentre > -1 Then m_blnIsDistributionCentre = If(Not drReader.IsDBNull(oOrdinals.FieldIsDistributionCentre), CBool(drReader(oOrdinals.FieldIsDistributionCentre)), CType(Nothing, Boolean?))
        If oOrdinals.FieldPaymentTermID > -1 Then m_intPaymentTermID = If(Not drReader.IsDBNull(oOrdinals.FieldPaymentTermID), CInt(drReader(oOrdinals.FieldPaymentTermID)), CType(Nothing, Integer?))
        If oOrdinals.FieldIncotermID > -1 Then m_intIncotermID = If(Not drReader.IsDBNull(oOrdinals.FieldIncotermID), CInt(drReader(oOrdinals.FieldIncotermID)), CType(Nothing, Integer?))
        If oOrdinals.FieldMinDeliveryDays > -1 Then m_intMinDeliveryDays = If(Not drReader.IsDBNull(oOrdinals.FieldMinDeliveryDays), CInt(drReader(oOrdinals.FieldMinDeliveryDays)), CType(Nothing, Integer?))
        ' This is the last mapped column. Adding a new column means adding a matching Field member
        ' to Ordinals and another guarded line here, using the typed Nothing cast whenever the
        ' target is a nullable value type.
        If oOrdinals.FieldIntegrationSystemCompanyID > -1 Then m_strIntegrationSystemCompanyID = If(drReader.IsDBNull(oOrdinals.FieldIntegrationSystemCompanyID), Nothing, drReader(oOrdinals.FieldIntegrationSystemCompanyID))
    End Sub

    ''' <summary>
    ''' Sends the PropertyChanged event required by INotifyPropertyChanged, with the given string as
    ''' the property name. Listeners match on that string, so it must equal the public property's
    ''' name exactly. The constructor above never calls this method.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal strPropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(strPropertyName))
    End Sub


End Class

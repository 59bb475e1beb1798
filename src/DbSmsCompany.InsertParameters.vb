' Copies the object's field values into an insert command's parameters by position, turning each
' unset optional value into a database null. SetParamsInsert expects a command whose parameter
' collection is already built. No parameter names are checked, so the position of each field must
' match that collection's order exactly.
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Class DbSmsCompany : Implements INotifyPropertyChanged

#Region " Class Member Declarations "
#End Region

#Region " Auto-Generated Property Setting Methods "
  ''' <summary>
  ''' Writes fields into scCommand.Parameters slots 0 to 65, so the command must already hold at
  ''' least 66 parameters or indexing past the end throws. Any parameters after slot 65 are left
  ''' untouched, and the command is only filled here, never executed.
  ''' </summary>
  Protected Sub SetParamsInsert(ByVal scCommand As SqlCommand)
    ' Slots 0 to 11 receive their fields as they stand, with no null conversion. If a string field
    ' such as m_strCompanyName is Nothing, the parameter Value is left as Nothing, which ADO.NET
    ' does not send as an SQL NULL.
    scCommand.Parameters.Item(0).Value = m_intSuburbID
    scCommand.Parameters.Item(1).Value = m_strCompanyName
    scCommand.Parameters.Item(2).Value = m_strCompanyAddress
    scCommand.Parameters.Item(3).Value = m_intStateID
    scCommand.Parameters.Item(4).Value = m_shtCompanyPricingLevel
    scCommand.Parameters.Item(5).Value = m_blnCompanyInactive
    scCommand.Parameters.Item(6).Value = m_strCompanyWebsite
    scCommand.Parameters.Item(7).Value = m_intCompanyTruckRunNo
    scCommand.Parameters.Item(8).Value = m_intCompanyDeliveryPriority
    scCommand.Parameters.Item(9).Value = m_lngCompanyTerminalNo
    scCommand.Parameters.Item(10).Value = m_shtCompanyTypeID
    scCommand.Parameters.Item(11).Value = m_strCompanyCode
    ' From here on, each field passes through the two-argument If, which returns the field when it
    ' holds a value and DBNull.Value otherwise. For example, m_intGroupID holding 7 sends 7, while
    ' Nothing sends a database null. This form compiles only because these fields are reference or
    ' nullable types.
    scCommand.Parameters.Item(12).Value = If(m_strCompanyPostalAddress, DBNull.Value)
    scCommand.Parameters.Item(13).Value = If(m_shtCompanyStatus, DBNull.Value)
    scCommand.Parameters.Item(14).Value = If(m_dCompanyEditDate, DBNull.Value)
    scCommand.Parameters.Item(15).Value = If(m_decCompanyRebate, DBNull.Value)
    scCommand.Parameters.Item(16).Value = If(m_intGroupID, DBNull.Value)
    scCommand.Parameters.Item(17).Value = If(m_strCompanyCreditDays, DBNull.Value)
    scCommand.Parameters.Item(18).Value = If(m_blnCompanyRequiresOrderNo, DBNull.Value)
    scCommand.Parameters.Item(19).Value = If(m_strCompanyEmailAddress, DBNull.Value)
    scCommand.Parameters.Item(20).Value = If(m_strCompanyFax, DBNull.Value)
    scCommand.Parameters.Item(21).Value = If(m_strCompanyTel, DBNull.Value)
    ' The custom text fields fill slots 22 to 26 in the order 3, 2, 1, 5, 4 rather than
    ' numerically. This sequence must line up with the command's parameter order, so reordering
    ' these lines would store each text in another column.
    scCommand.Parameters.Item(22).Value = If(m_strCompanyCustomText3, DBNull.Value)
    scCommand.Parameters.Item(23).Value = If(m_strCompanyCustomText2, DBNull.Value)
    scCommand.Parameters.Item(24).Value = If(m_strCompanyCustomText1, DBNull.Value)
    scCommand.Parameters.Item(25).Value = If(m_strCompanyCustomText5, DBNull.Value)
    scCommand.Parameters.Item(26).Value = If(m_strCompanyCustomText4, DBNull.Value)
    scCommand.Parameters.Item(27).Value = If(m_dCompanyStandingOrderNoDate, DBNull.Value)
    scCommand.Parameters.Item(28).Value = If(m_strCompanyStandingOrderNo, DBNull.Value)
    scCommand.Parameters.Item(29).Value = If(m_strCompanyNote, DBNull.Value)
    scCommand.Parameters.Item(30).Value = If(m_blnCompanyIsSynch, DBNull.Value)
    scCommand.Parameters.Item(31).Value = If(m_blnCompanyIsEnableCarton, DBNull.Value)
    scCommand.Parameters.Item(32).Value = If(m_intHQID, DBNull.Value)
    scCommand.Parameters.Item(33).Value = If(m_strCompanyReferenceCode, DBNull.Value)
    scCommand.Parameters.Item(34).Value = If(m_intHooksOnLoan, DBNull.Value)
    scCommand.Parameters.Item(35).Value = If(m_decCompanyDiscount, DBNull.Value)
    scCommand.Parameters.Item(36).Value = If(m_strCompanyOrderNote, DBNull.Value)
    scCommand.Parameters.Item(37).Value = If(m_strCompanySalesNote, DBNull.Value)
    scCommand.Parameters.Item(38).Value = If(m_strCompanyEntity, DBNull.Value)
    scCommand.Parameters.Item(39).Value = If(m_strCompanyPostcode, DBNull.Value)
    scCommand.Parameters.Item(40).Value = If(m_strCompanyContact, DBNull.Value)
    scCommand.Parameters.Item(41).Value = If(m_gCountryID, DBNull.Value)
    scCommand.Parameters.Item(42).Value = If(m_blnExcludeExport, DBNull.Value)
    scCommand.Parameters.Item(43).Value = If(m_blnCompanyNotifyBackOrder, DBNull.Value)
    scCommand.Parameters.Item(44).Value = If(m_blnCompanyReqCtnPacking, DBNull.Value)
    scCommand.Parameters.Item(45).Value = If(m_intSiteID, DBNull.Value)
    scCommand.Parameters.Item(46).Value = If(m_dCompanyModified, DBNull.Value)
    scCommand.Parameters.Item(47).Value = If(m_blnCompanyEmailOnExport, DBNull.Value)
    scCommand.Parameters.Item(48).Value = If(m_decCompanyMargin, DBNull.Value)
    scCommand.Parameters.Item(49).Value = If(m_strCompanyExoAccNo, DBNull.Value)
    scCommand.Parameters.Item(50).Value = If(m_strCompanyConsumerKey, DBNull.Value)
    scCommand.Parameters.Item(51).Value = If(m_strCompanyConsumerSecret, DBNull.Value)
    scCommand.Parameters.Item(52).Value = If(m_strCompanyABN, DBNull.Value)
    scCommand.Parameters.Item(53).Value = If(m_blnCompanyEnableBatchLot, DBNull.Value)
    scCommand.Parameters.Item(54).Value = If(m_intFreightCompanyID, DBNull.Value)
    scCommand.Parameters.Item(55).Value = If(m_strVendorNo, DBNull.Value)
    scCommand.Parameters.Item(56).Value = If(m_strVendorName, DBNull.Value)
    scCommand.Parameters.Item(57).Value = If(m_strSalesForceAccountSFID, DBNull.Value)
    scCommand.Parameters.Item(58).Value = If(m_strSaleManager, DBNull.Value)
    scCommand.Parameters.Item(59).Value = If(m_blnExcludeEmailInvoice, DBNull.Value)
    scCommand.Parameters.Item(60).Value = If(m_strCompanyCurrencyCode, DBNull.Value)
    scCommand.Parameters.Item(61).Value = If(m_blnIsDistributionCentre, DBNull.Value)
    scCommand.Parameters.Item(62).Value = If(m_intPaymentTermID, DBNull.Value)
    scCommand.Parameters.Item(63).Value = If(m_intIncotermID, DBNull.Value)
    scCommand.Parameters.Item(64).Value = If(m_intMinDeliveryDays, DBNull.Value)
    ' Slot 65 is the last one filled. A parameter appended to the command after it stays unset
    ' unless a matching line for index 66 is added here.
    scCommand.Parameters.Item(65).Value = If(m_strIntegrationSystemCompanyID, DBNull.Value)
  End Sub
#End Region

End Class

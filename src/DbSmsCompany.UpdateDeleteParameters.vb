' Copies the company record's backing fields into the parameters of an already prepared
' SqlCommand, one method for an update and one for a delete. Neither method creates, adds or runs
' parameters: the caller must pass a command whose Parameters collection already holds enough
' entries in the expected order, because every value is written by position rather than by name.
' The update path writes sixty-seven fields and maps unset optional values to DBNull.Value, while
' the delete path writes only the key. Field values are read as they stand when the call is made,
' so any property changes must happen before the call.
Option Explicit On

Partial Class DbSmsCompany
    Implements System.ComponentModel.INotifyPropertyChanged

#Region " Class Members "

    'local variable(s) to hold property value(s)

#End Region

#Region " SQL Update, Insert, Delete Commands "

    ''' <summary>
    ''' Fills positions 0 through 66, so the command needs at least 67 parameters or the indexer
    ''' throws an ArgumentOutOfRangeException. Positions 0 to 12 are assigned directly with no
    ''' DBNull mapping, so a Nothing string there is passed as Nothing. From position 13 on, each
    ''' Nullable field or string is checked and sent as DBNull.Value when unset, so the column is
    ''' written as SQL NULL. If a line here or a parameter in the command is reordered, values can
    ''' land in the wrong columns without any error wherever the types happen to fit.
    ''' </summary>
    Protected Sub SetParamsUpdate(ByVal scCommand As System.Data.SqlClient.SqlCommand)
        ' Position 0 holds the key, which is the same slot SetParamsDelete writes, so both
        ' commands must declare the company ID parameter first.
        scCommand.Parameters(0).Value = m_intCompanyID
        scCommand.Parameters(1).Value = m_intSuburbID
        scCommand.Parameters(2).Value = m_strCompanyName
        scCommand.Parameters(3).Value = m_strCompanyAddress
        ' The state and suburb IDs in this block are plain values, not Nullable, so they are
        ' always written as they stand and have no NULL case.
        scCommand.Parameters(4).Value = m_intStateID
        scCommand.Parameters(5).Value = m_shtCompanyPricingLevel
        scCommand.Parameters(6).Value = m_blnCompanyInactive
        scCommand.Parameters(7).Value = m_strCompanyWebsite
        scCommand.Parameters(8).Value = m_intCompanyTruckRunNo
        scCommand.Parameters(9).Value = m_intCompanyDeliveryPriority
        scCommand.Parameters(10).Value = m_lngCompanyTerminalNo
        scCommand.Parameters(11).Value = m_shtCompanyTypeID
        scCommand.Parameters(12).Value = m_strCompanyCode
        ' CObj gives both branches of If the type Object, so the string and DBNull.Value share one
        ' result type.
        scCommand.Parameters(13).Value = If(m_strCompanyPostalAddress Is Nothing, DBNull.Value, CObj(m_strCompanyPostalAddress))
        ' For a Nullable field, HasValue picks the branch. With a status of 3 the parameter
        ' receives the boxed value 3, and with no status it receives DBNull.Value, which is stored
        ' as NULL.
        scCommand.Parameters(14).Value = If(m_shtCompanyStatus.HasValue, m_shtCompanyStatus, DBNull.Value)
        scCommand.Parameters(15).Value = If(m_dCompanyEditDate.HasValue, m_dCompanyEditDate, DBNull.Value)
        scCommand.Parameters(16).Value = If(m_decCompanyRebate.HasValue, m_decCompanyRebate, DBNull.Value)
        scCommand.Parameters(17).Value = If(m_intGroupID.HasValue, m_intGroupID, DBNull.Value)
        scCommand.Parameters(18).Value = If(m_strCompanyCreditDays Is Nothing, DBNull.Value, CObj(m_strCompanyCreditDays))
        scCommand.Parameters(19).Value = If(m_blnCompanyRequiresOrderNo.HasValue, m_blnCompanyRequiresOrderNo, DBNull.Value)
        scCommand.Parameters(20).Value = If(m_strCompanyEmailAddress Is Nothing, DBNull.Value, CObj(m_strCompanyEmailAddress))
        scCommand.Parameters(21).Value = If(m_strCompanyFax Is Nothing, DBNull.Value, CObj(m_strCompanyFax))
        scCommand.Parameters(22).Value = If(m_strCompanyTel Is Nothing, DBNull.Value, CObj(m_strCompanyTel))
        scCommand.Parameters(23).Value = If(m_strCompanyCustomText3 Is Nothing, DBNull.Value, CObj(m_strCompanyCustomText3))
        scCommand.Parameters(24).Value = If(m_strCompanyCustomText2 Is Nothing, DBNull.Value, CObj(m_strCompanyCustomText2))
        scCommand.Parameters(25).Value = If(m_strCompanyCustomText1 Is Nothing, DBNull.Value, CObj(m_strCompanyCustomText1))
        scCommand.Parameters(26).Value = If(m_strCompanyCustomText5 Is Nothing, DBNull.Value, CObj(m_strCompanyCustomText5))
        scCommand.Parameters(27).Value = If(m_strCompanyCustomText4 Is Nothing, DBNull.Value, CObj(m_strCompanyCustomText4))
        scCommand.Parameters(28).Value = If(m_dCompanyStandingOrderNoDate.HasValue, m_dCompanyStandingOrderNoDate, DBNull.Value)
        scCommand.Parameters(29).Value = If(m_strCompanyStandingOrderNo Is Nothing, DBNull.Value, CObj(m_strCompanyStandingOrderNo))
        scCommand.Parameters(30).Value = If(m_strCompanyNote Is Nothing, DBNull.Value, CObj(m_strCompanyNote))
        scCommand.Parameters(31).Value = If(m_blnCompanyIsSynch.HasValue, m_blnCompanyIsSynch, DBNull.Value)
        scCommand.Parameters(32).Value = If(m_blnCompanyIsEnableCarton.HasValue, m_blnCompanyIsEnableCarton, DBNull.Value)
        scCommand.Parameters(33).Value = If(m_intHQID.HasValue, m_intHQID, DBNull.Value)
        scCommand.Parameters(34).Value = If(m_strCompanyReferenceCode Is Nothing, DBNull.Value, CObj(m_strCompanyReferenceCode))
        scCommand.Parameters(35).Value = If(m_intHooksOnLoan.HasValue, m_intHooksOnLoan, DBNull.Value)
        scCommand.Parameters(36).Value = If(m_decCompanyDiscount.HasValue, m_decCompanyDiscount, DBNull.Value)
        scCommand.Parameters(37).Value = If(m_strCompanyOrderNote Is Nothing, DBNull.Value, CObj(m_strCompanyOrderNote))
        scCommand.Parameters(38).Value = If(m_strCompanySalesNote Is Nothing, DBNull.Value, CObj(m_strCompanySalesNote))
        scCommand.Parameters(39).Value = If(m_strCompanyEntity Is Nothing, DBNull.Value, CObj(m_strCompanyEntity))
        scCommand.Parameters(40).Value = If(m_strCompanyPostcode Is Nothing, DBNull.Value, CObj(m_strCompanyPostcode))
        scCommand.Parameters(41).Value = If(m_strCompanyContact Is Nothing, DBNull.Value, CObj(m_strCompanyContact))
        ' m_gCountryID follows the same Nullable pattern as the integer keys, so an unset country
        ' is stored as NULL.
        scCommand.Parameters(42).Value = If(m_gCountryID.HasValue, m_gCountryID, DBNull.Value)
        scCommand.Parameters(43).Value = If(m_blnExcludeExport.HasValue, m_blnExcludeExport, DBNull.Value)
        scCommand.Parameters(44).Value = If(m_blnCompanyNotifyBackOrder.HasValue, m_blnCompanyNotifyBackOrder, DBNull.Value)
        scCommand.Parameters(45).Value = If(m_blnCompanyReqCtnPacking.HasValue, m_blnCompanyReqCtnPacking, DBNull.Value)
        scCommand.Parameters(46).Value = If(m_intSiteID.HasValue, m_intSiteID, DBNull.Value)
        scCommand.Parameters(47).Value = If(m_dCompanyModified.HasValue, m_dCompanyModified, DBNull.Value)
        scCommand.Parameters(48).Value = If(m_blnCompanyEmailOnExport.HasValue, m_blnCompanyEmailOnExport, DBNull.Value)
        scCommand.Parameters(49).Value = If(m_decCompanyMargin.HasValue, m_decCompanyMargin, DBNull.Value)
        scCommand.Parameters(50).Value = If(m_strCompanyExoAccNo Is Nothing, DBNull.Value, CObj(m_strCompanyExoAccNo))
        scCommand.Parameters(51).Value = If(m_strCompanyConsumerKey Is Nothing, DBNull.Value, CObj(m_strCompanyConsumerKey))
        scCommand.Parameters(52).Value = If(m_strCompanyConsumerSecret Is Nothing, DBNull.Value, CObj(m_strCompanyConsumerSecret))
        scCommand.Parameters(53).Value = If(m_strCompanyABN Is Nothing, DBNull.Value, CObj(m_strCompanyABN))
        scCommand.Parameters(54).Value = If(m_blnCompanyEnableBatchLot.HasValue, m_blnCompanyEnableBatchLot, DBNull.Value)
        scCommand.Parameters(55).Value = If(m_intFreightCompanyID.HasValue, m_intFreightCompanyID, DBNull.Value)
        scCommand.Parameters(56).Value = If(m_strVendorNo Is Nothing, DBNull.Value, CObj(m_strVendorNo))
        scCommand.Parameters(57).Value = If(m_strVendorName Is Nothing, DBNull.Value, CObj(m_strVendorName))
        scCommand.Parameters(58).Value = If(m_strSalesForceAccountSFID Is Nothing, DBNull.Value, CObj(m_strSalesForceAccountSFID))
        scCommand.Parameters(59).Value = If(m_strSaleManager Is Nothing, DBNull.Value, CObj(m_strSaleManager))
        scCommand.Parameters(60).Value = If(m_blnExcludeEmailInvoice.HasValue, m_blnExcludeEmailInvoice, DBNull.Value)
        scCommand.Parameters(61).Value = If(m_strCompanyCurrencyCode Is Nothing, DBNull.Value, CObj(m_strCompanyCurrencyCode))
        scCommand.Parameters(62).Value = If(m_blnIsDistributionCentre.HasValue, m_blnIsDistributionCentre, DBNull.Value)
        scCommand.Parameters(63).Value = If(m_intPaymentTermID.HasValue, m_intPaymentTermID, DBNull.Value)
        scCommand.Parameters(64).Value = If(m_intIncotermID.HasValue, m_intIncotermID, DBNull.Value)
        scCommand.Parameters(65).Value = If(m_intMinDeliveryDays.HasValue, m_intMinDeliveryDays, DBNull.Value)
        ' The last position, 66, sets the 67-parameter minimum noted above. A column added to the
        ' command must be appended here at its matching index.
        scCommand.Parameters(66).Value = If(m_strIntegrationSystemCompanyID Is Nothing, DBNull.Value, CObj(m_strIntegrationSystemCompanyID))
    End Sub

    ''' <summary>
    ''' Writes only position 0 with the company ID, so the delete command may carry just that one
    ''' parameter. Any other parameters it holds are left as they were.
    ''' </summary>
    Protected Sub SetParamsDelete(ByVal scCommand As System.Data.SqlClient.SqlCommand)
        scCommand.Parameters(0).Value = m_intCompanyID
    End Sub

#End Region

End Class

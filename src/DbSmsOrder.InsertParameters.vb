' Binds an order's field values to a SQL insert command and lets the order notify listeners when a
' property changes. SetParamsInsert copies each backing field into the command's parameter
' collection by position. The command must therefore already exist with its parameters in exactly
' this order, because the method only sets values and neither adds parameters nor executes
' anything. Fields passed through If are turned into DBNull.Value when they are Nothing, so the
' database receives NULL for them. RaisePropertyChanged is the single helper through which the
' class raises PropertyChanged for whichever members call it.
Imports System.Data.SqlClient
Imports System.ComponentModel

Partial Friend Class DbSmsOrder
	Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged with this instance as sender and the given name as the changed
    ''' property, and RaiseEvent does nothing when no handler is attached. The name is not checked
    ''' against the class's properties, so a misspelt name reaches listeners unchanged. Because it
    ''' is Protected, only this class or a derived class can call it.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal strPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
    End Sub


    ''' <summary>
    ''' Values are assigned by ordinal, not by parameter name, so parameter i must belong to the
    ''' same column as the field written at index i. Reordering or inserting a parameter in the
    ''' command shifts every later value into the wrong column with no error unless the types clash.
    ''' Indexes run from 0 to 86, so the command needs at least 87 parameters.
    ''' </summary>
    Protected Sub SetParamsInsert(ByVal scCommand As SqlCommand)
        ' The first nine values, plus indexes 10 and 11, are assigned exactly as the fields hold
        ' them, with no DBNull substitution.
        scCommand.Parameters(0).Value = m_intEmployeeID
        scCommand.Parameters(1).Value = m_dOrderedDate
        scCommand.Parameters(2).Value = m_strOrderInstructions
        scCommand.Parameters(3).Value = m_blnOrderPackaged
        scCommand.Parameters(4).Value = m_blnOrderPickup
        scCommand.Parameters(5).Value = m_dOrderCheckoutDate
        scCommand.Parameters(6).Value = m_blnOrderInactive
        scCommand.Parameters(7).Value = m_strOrderNo
        scCommand.Parameters(8).Value = m_blnOrderHalfPackaged
        ' The binary If returns the field when it is not Nothing and DBNull.Value otherwise. For
        ' example, m_intCompanyID holding Nothing yields DBNull.Value and a NULL company column,
        ' while holding 42 passes 42. This form requires each such field to be a reference or
        ' nullable type.
        scCommand.Parameters(9).Value = If(m_intCompanyID, DBNull.Value)
        scCommand.Parameters(10).Value = m_strOrderNote
        scCommand.Parameters(11).Value = m_blnOrderDelivery
        scCommand.Parameters(12).Value = If(m_strOrderAccountID, DBNull.Value)
        scCommand.Parameters(13).Value = If(m_blnOrderReady, DBNull.Value)
        scCommand.Parameters(14).Value = If(m_blnOrderExported, DBNull.Value)
        scCommand.Parameters(15).Value = If(m_intOrderHookCount, DBNull.Value)
        scCommand.Parameters(16).Value = If(m_intOrderCartonCount, DBNull.Value)
        scCommand.Parameters(17).Value = If(m_blnOrderSlip, DBNull.Value)
        scCommand.Parameters(18).Value = If(m_dOrderLockDateTime, DBNull.Value)
        scCommand.Parameters(19).Value = If(m_blnOrderLocked, DBNull.Value)
        scCommand.Parameters(20).Value = If(m_blnOrderUploaded, DBNull.Value)
        scCommand.Parameters(21).Value = If(m_dOrderUpdatePackedDate, DBNull.Value)
        scCommand.Parameters(22).Value = If(m_decOrderItemsOrdered, DBNull.Value)
        scCommand.Parameters(23).Value = If(m_decOrderItemsPicked, DBNull.Value)
        scCommand.Parameters(24).Value = If(m_decOrderTotal, DBNull.Value)
        scCommand.Parameters(25).Value = If(m_strCreditInvoiceNum, DBNull.Value)
        scCommand.Parameters(26).Value = If(m_strCreditNote, DBNull.Value)
        scCommand.Parameters(27).Value = If(m_intCreditReasonID, DBNull.Value)
        scCommand.Parameters(28).Value = If(m_intSalesRepID, DBNull.Value)
        scCommand.Parameters(29).Value = If(m_intFreightCompanyID, DBNull.Value)
        scCommand.Parameters(30).Value = If(m_decOrderDiscount, DBNull.Value)
        scCommand.Parameters(31).Value = If(m_intOrdersLocationID, DBNull.Value)
        scCommand.Parameters(32).Value = If(m_blnOrderPrinted, DBNull.Value)
        scCommand.Parameters(33).Value = If(m_dOrderExportedDate, DBNull.Value)
        scCommand.Parameters(34).Value = If(m_strOrderSource, DBNull.Value)
        scCommand.Parameters(35).Value = If(m_decOrderTotalInc, DBNull.Value)
        scCommand.Parameters(36).Value = If(m_decOrderCreditID, DBNull.Value)
        scCommand.Parameters(37).Value = If(m_intOrderFreshCarton, DBNull.Value)
        scCommand.Parameters(38).Value = If(m_intOrderFrozenCarton, DBNull.Value)
        scCommand.Parameters(39).Value = If(m_intOrderPalletCount, DBNull.Value)
        scCommand.Parameters(40).Value = If(m_blnOrderIsFromStore, DBNull.Value)
        scCommand.Parameters(41).Value = If(m_strOrderCreatedSource, DBNull.Value)
        scCommand.Parameters(42).Value = If(m_blnOrderIsSync, DBNull.Value)
        scCommand.Parameters(43).Value = If(m_blnOrderExportedProDoc, DBNull.Value)
        scCommand.Parameters(44).Value = If(m_dOrderExportedDateProDoc, DBNull.Value)
        scCommand.Parameters(45).Value = If(m_blnOrderExportedSalesForce, DBNull.Value)
        scCommand.Parameters(46).Value = If(m_dOrderExportedDateSalesForce, DBNull.Value)
        scCommand.Parameters(47).Value = If(m_dOrderFirstPrintedDateTime, DBNull.Value)
        scCommand.Parameters(48).Value = If(m_strSalesForceOrderSFID, DBNull.Value)
        scCommand.Parameters(49).Value = If(m_blnIsGroupInvoicing, DBNull.Value)
        scCommand.Parameters(50).Value = If(m_strOrderMYOBInv, DBNull.Value)
        ' Every remaining line repeats the same Nothing-to-DBNull mapping. When adding a column,
        ' append the parameter to the command and add a matching line here at the same index.
        scCommand.Parameters(51).Value = If(m_gOrderRemoteID, DBNull.Value)
        scCommand.Parameters(52).Value = If(m_decOrderCompanyDiscount, DBNull.Value)
        scCommand.Parameters(53).Value = If(m_dOrderPrintedDate, DBNull.Value)
        scCommand.Parameters(54).Value = If(m_decOrderWeightPicked, DBNull.Value)
        scCommand.Parameters(55).Value = If(m_strOrderPurchaseOrderNo, DBNull.Value)
        scCommand.Parameters(56).Value = If(m_strOrderConNoteNo, DBNull.Value)
        scCommand.Parameters(57).Value = If(m_blnOrderPOAUploaded, DBNull.Value)
        scCommand.Parameters(58).Value = If(m_blnOrderASNUploaded, DBNull.Value)
        scCommand.Parameters(59).Value = If(m_dOrderEmailedDate, DBNull.Value)
        scCommand.Parameters(60).Value = If(m_dOrderUpdatedDate, DBNull.Value)
        scCommand.Parameters(61).Value = If(m_strOrderCurrencyCode, DBNull.Value)
        scCommand.Parameters(62).Value = If(m_decOrderExchangeRate, DBNull.Value)
        scCommand.Parameters(63).Value = If(m_dOrderExchangeRateDate, DBNull.Value)
        scCommand.Parameters(64).Value = If(m_strOrderExchangeRateDealNumber, DBNull.Value)
        scCommand.Parameters(65).Value = If(m_blnOrderExchangeRateLocked, DBNull.Value)
        scCommand.Parameters(66).Value = If(m_blnOrderPOReceiveConfirmed, DBNull.Value)
        scCommand.Parameters(67).Value = If(m_blnOrderProcessed, DBNull.Value)
        scCommand.Parameters(68).Value = If(m_dOrderProcessedDate, DBNull.Value)
        scCommand.Parameters(69).Value = If(m_blnOrderEmailed, DBNull.Value)
        scCommand.Parameters(70).Value = If(m_strOrderASNNumber, DBNull.Value)
        scCommand.Parameters(71).Value = If(m_intIncotermID, DBNull.Value)
        scCommand.Parameters(72).Value = If(m_blnOrderEmailNotified, DBNull.Value)
        scCommand.Parameters(73).Value = If(m_dOrderEmailNotifiedDate, DBNull.Value)
        scCommand.Parameters(74).Value = If(m_blnOrderApplyFreight, DBNull.Value)
        scCommand.Parameters(75).Value = If(m_strOrderBuyerCode, DBNull.Value)
        scCommand.Parameters(76).Value = If(m_strOrderSupplierCode, DBNull.Value)
        scCommand.Parameters(77).Value = If(m_strOrderShipToDCCode, DBNull.Value)
        scCommand.Parameters(78).Value = If(m_strOrderVersionNo, DBNull.Value)
        scCommand.Parameters(79).Value = If(m_dOrderDeliveryDate, DBNull.Value)
        scCommand.Parameters(80).Value = If(m_strOrderLockMachine, DBNull.Value)
        scCommand.Parameters(81).Value = If(m_strOrderLockBy, DBNull.Value)
        scCommand.Parameters(82).Value = If(m_intPaymentTermID, DBNull.Value)
        scCommand.Parameters(83).Value = If(m_strOrderCreditDays, DBNull.Value)
        scCommand.Parameters(84).Value = If(m_blnOrderPickSlipPrinted, DBNull.Value)
        scCommand.Parameters(85).Value = If(m_dOrderPickSlipPrintedDate, DBNull.Value)
        ' Index 86 is the last value set. Any parameter beyond it keeps whatever value it already
        ' held, which matters if the same command object is reused.
        scCommand.Parameters(86).Value = If(m_strExternalOrderID, DBNull.Value)
    End Sub

End Class

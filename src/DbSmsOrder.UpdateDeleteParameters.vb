' Copies the order's field values into the parameters of a SqlCommand supplied by the caller, with
' one routine preparing an update and another preparing a delete. Both routines address parameters
' only by position, so the command must already hold its parameters in exactly the order used
' here. A parameter in the wrong position is not detected, and a collection with too few entries
' makes the indexer throw. Neither routine runs the command or touches its text, connection or
' transaction; that is left to the caller. Fields that can be Nothing are converted to
' DBNull.Value so they reach the database as SQL NULL.
Imports System.Data.SqlClient

Partial Friend Class DbSmsOrder
    Implements System.ComponentModel.INotifyPropertyChanged

    'Declarations of table values

    Protected Sub SetParamsUpdate(ByVal scCommand As SqlCommand)

        ' The update fills 88 parameters, indexes 0 through 87, and the order ID goes first. The
        ' delete routine below also uses index 0 for the order ID, so keeping it at position 0
        ' lets both commands share that convention.
        scCommand.Parameters(0).Value = m_intOrderID
        ' Indexes 0 to 9, 11 and 12 are assigned directly with no Nothing check, so each is sent
        ' exactly as the field holds it.
        scCommand.Parameters(1).Value = m_intEmployeeID
        scCommand.Parameters(2).Value = m_dOrderedDate
        scCommand.Parameters(3).Value = m_strOrderInstructions
        scCommand.Parameters(4).Value = m_blnOrderPackaged
        scCommand.Parameters(5).Value = m_blnOrderPickup
        scCommand.Parameters(6).Value = m_dOrderCheckoutDate
        scCommand.Parameters(7).Value = m_blnOrderInactive
        scCommand.Parameters(8).Value = m_strOrderNo
        scCommand.Parameters(9).Value = m_blnOrderHalfPackaged
        ' From here on each nullable field goes through If(field Is Nothing, DBNull.Value, field).
        ' SqlClient treats a parameter whose Value is Nothing as not supplied, whereas
        ' DBNull.Value is sent as SQL NULL. For example, an unset company ID yields DBNull.Value,
        ' while a company ID of 42 passes 42 through as a boxed value.
        scCommand.Parameters(10).Value = If(m_intCompanyID Is Nothing, DBNull.Value, m_intCompanyID)
        scCommand.Parameters(11).Value = m_strOrderNote
        scCommand.Parameters(12).Value = m_blnOrderDelivery
        ' A string field is tested with Is, which is a reference test, so only an unset reference
        ' becomes NULL. Any assigned string, however short, is sent as it stands.
        scCommand.Parameters(13).Value = If(m_strOrderAccountID Is Nothing, DBNull.Value, m_strOrderAccountID)
        scCommand.Parameters(14).Value = If(m_blnOrderReady Is Nothing, DBNull.Value, m_blnOrderReady)
        scCommand.Parameters(15).Value = If(m_blnOrderExported Is Nothing, DBNull.Value, m_blnOrderExported)
        scCommand.Parameters(16).Value = If(m_intOrderHookCount Is Nothing, DBNull.Value, m_intOrderHookCount)
        scCommand.Parameters(17).Value = If(m_intOrderCartonCount Is Nothing, DBNull.Value, m_intOrderCartonCount)
        scCommand.Parameters(18).Value = If(m_blnOrderSlip Is Nothing, DBNull.Value, m_blnOrderSlip)
        ' Date fields follow the same rule, so an unset date reaches the column as NULL rather
        ' than as a placeholder date value.
        scCommand.Parameters(19).Value = If(m_dOrderLockDateTime Is Nothing, DBNull.Value, m_dOrderLockDateTime)
        scCommand.Parameters(20).Value = If(m_blnOrderLocked Is Nothing, DBNull.Value, m_blnOrderLocked)
        scCommand.Parameters(21).Value = If(m_blnOrderUploaded Is Nothing, DBNull.Value, m_blnOrderUploaded)
        scCommand.Parameters(22).Value = If(m_dOrderUpdatePackedDate Is Nothing, DBNull.Value, m_dOrderUpdatePackedDate)
        ' Decimal fields are passed boxed as they are. Any scaling or rounding depends on how the
        ' parameter itself was declared on the command, not on this code.
        scCommand.Parameters(23).Value = If(m_decOrderItemsOrdered Is Nothing, DBNull.Value, m_decOrderItemsOrdered)
        scCommand.Parameters(24).Value = If(m_decOrderItemsPicked Is Nothing, DBNull.Value, m_decOrderItemsPicked)
        scCommand.Parameters(25).Value = If(m_decOrderTotal Is Nothing, DBNull.Value, m_decOrderTotal)
        scCommand.Parameters(26).Value = If(m_strCreditInvoiceNum Is Nothing, DBNull.Value, m_strCreditInvoiceNum)
        scCommand.Parameters(27).Value = If(m_strCreditNote Is Nothing, DBNull.Value, m_strCreditNote)
        scCommand.Parameters(28).Value = If(m_intCreditReasonID Is Nothing, DBNull.Value, m_intCreditReasonID)
        scCommand.Parameters(29).Value = If(m_intSalesRepID Is Nothing, DBNull.Value, m_intSalesRepID)
        scCommand.Parameters(30).Value = If(m_intFreightCompanyID Is Nothing, DBNull.Value, m_intFreightCompanyID)
        scCommand.Parameters(31).Value = If(m_decOrderDiscount Is Nothing, DBNull.Value, m_decOrderDiscount)
        scCommand.Parameters(32).Value = If(m_intOrdersLocationID Is Nothing, DBNull.Value, m_intOrdersLocationID)
        scCommand.Parameters(33).Value = If(m_blnOrderPrinted Is Nothing, DBNull.Value, m_blnOrderPrinted)
        scCommand.Parameters(34).Value = If(m_dOrderExportedDate Is Nothing, DBNull.Value, m_dOrderExportedDate)
        scCommand.Parameters(35).Value = If(m_strOrderSource Is Nothing, DBNull.Value, m_strOrderSource)
        scCommand.Parameters(36).Value = If(m_decOrderTotalInc Is Nothing, DBNull.Value, m_decOrderTotalInc)
        scCommand.Parameters(37).Value = If(m_decOrderCreditID Is Nothing, DBNull.Value, m_decOrderCreditID)
        scCommand.Parameters(38).Value = If(m_intOrderFreshCarton Is Nothing, DBNull.Value, m_intOrderFreshCarton)
        scCommand.Parameters(39).Value = If(m_intOrderFrozenCarton Is Nothing, DBNull.Value, m_intOrderFrozenCarton)
        scCommand.Parameters(40).Value = If(m_intOrderPalletCount Is Nothing, DBNull.Value, m_intOrderPalletCount)
        scCommand.Parameters(41).Value = If(m_blnOrderIsFromStore Is Nothing, DBNull.Value, m_blnOrderIsFromStore)
        scCommand.Parameters(42).Value = If(m_strOrderCreatedSource Is Nothing, DBNull.Value, m_strOrderCreatedSource)
        scCommand.Parameters(43).Value = If(m_blnOrderIsSync Is Nothing, DBNull.Value, m_blnOrderIsSync)
        scCommand.Parameters(44).Value = If(m_blnOrderExportedProDoc Is Nothing, DBNull.Value, m_blnOrderExportedProDoc)
        scCommand.Parameters(45).Value = If(m_dOrderExportedDateProDoc Is Nothing, DBNull.Value, m_dOrderExportedDateProDoc)
        scCommand.Parameters(46).Value = If(m_blnOrderExportedSalesForce Is Nothing, DBNull.Value, m_blnOrderExportedSalesForce)
        scCommand.Parameters(47).Value = If(m_dOrderExportedDateSalesForce Is Nothing, DBNull.Value, m_dOrderExportedDateSalesForce)
        scCommand.Parameters(48).Value = If(m_dOrderFirstPrintedDateTime Is Nothing, DBNull.Value, m_dOrderFirstPrintedDateTime)
        scCommand.Parameters(49).Value = If(m_strSalesForceOrderSFID Is Nothing, DBNull.Value, m_strSalesForceOrderSFID)
        scCommand.Parameters(50).Value = If(m_blnIsGroupInvoicing Is Nothing, DBNull.Value, m_blnIsGroupInvoicing)
        scCommand.Parameters(51).Value = If(m_strOrderMYOBInv Is Nothing, DBNull.Value, m_strOrderMYOBInv)
        scCommand.Parameters(52).Value = If(m_gOrderRemoteID Is Nothing, DBNull.Value, m_gOrderRemoteID)
        scCommand.Parameters(53).Value = If(m_decOrderCompanyDiscount Is Nothing, DBNull.Value, m_decOrderCompanyDiscount)
        scCommand.Parameters(54).Value = If(m_dOrderPrintedDate Is Nothing, DBNull.Value, m_dOrderPrintedDate)
        scCommand.Parameters(55).Value = If(m_decOrderWeightPicked Is Nothing, DBNull.Value, m_decOrderWeightPicked)
        scCommand.Parameters(56).Value = If(m_strOrderPurchaseOrderNo Is Nothing, DBNull.Value, m_strOrderPurchaseOrderNo)
        scCommand.Parameters(57).Value = If(m_strOrderConNoteNo Is Nothing, DBNull.Value, m_strOrderConNoteNo)
        scCommand.Parameters(58).Value = If(m_blnOrderPOAUploaded Is Nothing, DBNull.Value, m_blnOrderPOAUploaded)
        scCommand.Parameters(59).Value = If(m_blnOrderASNUploaded Is Nothing, DBNull.Value, m_blnOrderASNUploaded)
        scCommand.Parameters(60).Value = If(m_dOrderEmailedDate Is Nothing, DBNull.Value, m_dOrderEmailedDate)
        scCommand.Parameters(61).Value = If(m_dOrderUpdatedDate Is Nothing, DBNull.Value, m_dOrderUpdatedDate)
        scCommand.Parameters(62).Value = If(m_strOrderCurrencyCode Is Nothing, DBNull.Value, m_strOrderCurrencyCode)
        scCommand.Parameters(63).Value = If(m_decOrderExchangeRate Is Nothing, DBNull.Value, m_decOrderExchangeRate)
        scCommand.Parameters(64).Value = If(m_dOrderExchangeRateDate Is Nothing, DBNull.Value, m_dOrderExchangeRateDate)
        scCommand.Parameters(65).Value = If(m_strOrderExchangeRateDealNumber Is Nothing, DBNull.Value, m_strOrderExchangeRateDealNumber)
        scCommand.Parameters(66).Value = If(m_blnOrderExchangeRateLocked Is Nothing, DBNull.Value, m_blnOrderExchangeRateLocked)
        scCommand.Parameters(67).Value = If(m_blnOrderPOReceiveConfirmed Is Nothing, DBNull.Value, m_blnOrderPOReceiveConfirmed)
        scCommand.Parameters(68).Value = If(m_blnOrderProcessed Is Nothing, DBNull.Value, m_blnOrderProcessed)
        scCommand.Parameters(69).Value = If(m_dOrderProcessedDate Is Nothing, DBNull.Value, m_dOrderProcessedDate)
        scCommand.Parameters(70).Value = If(m_blnOrderEmailed Is Nothing, DBNull.Value, m_blnOrderEmailed)
        scCommand.Parameters(71).Value = If(m_strOrderASNNumber Is Nothing, DBNull.Value, m_strOrderASNNumber)
        scCommand.Parameters(72).Value = If(m_intIncotermID Is Nothing, DBNull.Value, m_intIncotermID)
        scCommand.Parameters(73).Value = If(m_blnOrderEmailNotified Is Nothing, DBNull.Value, m_blnOrderEmailNotified)
        scCommand.Parameters(74).Value = If(m_dOrderEmailNotifiedDate Is Nothing, DBNull.Value, m_dOrderEmailNotifiedDate)
        scCommand.Parameters(75).Value = If(m_blnOrderApplyFreight Is Nothing, DBNull.Value, m_blnOrderApplyFreight)
        scCommand.Parameters(76).Value = If(m_strOrderBuyerCode Is Nothing, DBNull.Value, m_strOrderBuyerCode)
        scCommand.Parameters(77).Value = If(m_strOrderSupplierCode Is Nothing, DBNull.Value, m_strOrderSupplierCode)
        scCommand.Parameters(78).Value = If(m_strOrderShipToDCCode Is Nothing, DBNull.Value, m_strOrderShipToDCCode)
        scCommand.Parameters(79).Value = If(m_strOrderVersionNo Is Nothing, DBNull.Value, m_strOrderVersionNo)
        scCommand.Parameters(80).Value = If(m_dOrderDeliveryDate Is Nothing, DBNull.Value, m_dOrderDeliveryDate)
        scCommand.Parameters(81).Value = If(m_strOrderLockMachine Is Nothing, DBNull.Value, m_strOrderLockMachine)
        scCommand.Parameters(82).Value = If(m_strOrderLockBy Is Nothing, DBNull.Value, m_strOrderLockBy)
        scCommand.Parameters(83).Value = If(m_intPaymentTermID Is Nothing, DBNull.Value, m_intPaymentTermID)
        scCommand.Parameters(84).Value = If(m_strOrderCreditDays Is Nothing, DBNull.Value, m_strOrderCreditDays)
        scCommand.Parameters(85).Value = If(m_blnOrderPickSlipPrinted Is Nothing, DBNull.Value, m_blnOrderPickSlipPrinted)
        scCommand.Parameters(86).Value = If(m_dOrderPickSlipPrintedDate Is Nothing, DBNull.Value, m_dOrderPickSlipPrintedDate)
        ' Index 87 is the last one set, and any parameters beyond it keep whatever values they
        ' already carried. Adding a column therefore means extending both this list and the
        ' command's parameter collection at the same position, or every later index shifts onto
        ' the wrong column.
        scCommand.Parameters(87).Value = If(m_strExternalOrderID Is Nothing, DBNull.Value, m_strExternalOrderID)

    End Sub

    ''' <summary>
    ''' Prepares a delete by setting only parameter 0 to the order ID. No other field of the object
    ''' is read, so the command identifies the row by that single value.
    ''' </summary>
    Protected Sub SetParamsDelete(ByVal scCommand As SqlCommand)

        ' Assigned directly like the update's first parameter, with no DBNull conversion. For
        ' instance, an order whose ID field holds 1057 sets parameter 0 to 1057.
        scCommand.Parameters(0).Value = m_intOrderID

    End Sub

End Class

' Fills the parameter collections of SQL commands from this order-detail object's private fields,
' so that an order line can be inserted, updated or deleted. Each routine sets values by position
' only. The caller must therefore create the command with its parameters already added, in an
' order that matches the indexes used here, before making the call, and then execute it
' afterwards. Insert and update share one 46-position layout, while delete reads only the first
' two fields. Fields that may be Nothing are turned into DBNull.Value so the database receives
' NULL.
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Friend Class DbSmsOrderDetail
    Implements INotifyPropertyChanged

#Region "Member Variables"
#End Region
#Region "SqlCommand Set Parameters"
    ''' <summary>
    ''' SetParamsInsert
    ''' </summary>
    Protected Sub SetParamsInsert(ByVal scCommand As SqlClient.SqlCommand)
        ' Parameters are addressed by index rather than name, so the insert command must hold at
        ' least 46 parameters whose order matches this sequence exactly. A shorter collection
        ' makes the indexer throw, and a reordered one stores values in the wrong columns without
        ' any error.
        scCommand.Parameters(0).Value = m_intOrderID
        scCommand.Parameters(1).Value = m_intProductID
        scCommand.Parameters(2).Value = m_strOrderItemType
        scCommand.Parameters(3).Value = m_decItemUnitPrice
        ' Nothing is replaced by DBNull.Value because ADO.NET treats a parameter whose Value is
        ' Nothing as not supplied, not as NULL. The cast to Object gives both branches of If the
        ' common type Object. For example, an unset quantity sends NULL, while a quantity of 2.5
        ' is boxed and sent as 2.5.
        scCommand.Parameters(4).Value = If(m_decItemQuantity Is Nothing, DBNull.Value, CType(m_decItemQuantity, Object))
        scCommand.Parameters(5).Value = If(m_decOrderItemWeight Is Nothing, DBNull.Value, CType(m_decOrderItemWeight, Object))
        scCommand.Parameters(6).Value = If(m_decOrderItemQuantity Is Nothing, DBNull.Value, CType(m_decOrderItemQuantity, Object))
        ' Like positions 0 to 3, positions 7 to 10 take the field directly, without the
        ' Nothing-to-DBNull mapping used for the other positions, so whatever these fields hold is
        ' passed unchanged.
        scCommand.Parameters(7).Value = m_blnProductPick
        scCommand.Parameters(8).Value = m_strPriceChangeReason
        scCommand.Parameters(9).Value = m_blnOrderItemWeightBased
        scCommand.Parameters(10).Value = m_blnInPickingList
        ' From here to the end of the routine every position uses the same mapping, so any of
        ' these fields left unset reaches the database as NULL rather than as a default value.
        scCommand.Parameters(11).Value = If(m_strOrderItemNote Is Nothing, DBNull.Value, CType(m_strOrderItemNote, Object))
        ' Position 12 carries m_intOrderDetailsID like any other value; nothing in this routine
        ' treats it as a key, so its role depends entirely on the command text the caller
        ' supplies.
        scCommand.Parameters(12).Value = If(m_intOrderDetailsID Is Nothing, DBNull.Value, CType(m_intOrderDetailsID, Object))
        scCommand.Parameters(13).Value = If(m_strOrderItemPickInfo Is Nothing, DBNull.Value, CType(m_strOrderItemPickInfo, Object))
        scCommand.Parameters(14).Value = If(m_decOrderItemCost Is Nothing, DBNull.Value, CType(m_decOrderItemCost, Object))
        scCommand.Parameters(15).Value = If(m_strOrderItemStatusCode Is Nothing, DBNull.Value, CType(m_strOrderItemStatusCode, Object))
        scCommand.Parameters(16).Value = If(m_blnOrderItemReady Is Nothing, DBNull.Value, CType(m_blnOrderItemReady, Object))
        scCommand.Parameters(17).Value = If(m_blnOrderItemIsProduced Is Nothing, DBNull.Value, CType(m_blnOrderItemIsProduced, Object))
        ' Date fields follow the same rule: an unset minimum or maximum date goes to the database
        ' as NULL, not as a default date.
        scCommand.Parameters(18).Value = If(m_dOrdersDetailMinBBD Is Nothing, DBNull.Value, CType(m_dOrdersDetailMinBBD, Object))
        scCommand.Parameters(19).Value = If(m_dOrdersDetailMaxBBD Is Nothing, DBNull.Value, CType(m_dOrdersDetailMaxBBD, Object))
        scCommand.Parameters(20).Value = If(m_strOrdersDetailBatchNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailBatchNo, Object))
        ' The lock flag, lock date, lock machine and, at position 43, lock-by value are written
        ' independently of one another. Nothing here checks that they agree, so keeping them
        ' consistent is left to the code that sets these fields.
        scCommand.Parameters(21).Value = If(m_blnOrdersDetailLock Is Nothing, DBNull.Value, CType(m_blnOrdersDetailLock, Object))
        scCommand.Parameters(22).Value = If(m_dOrdersDetailLockDate Is Nothing, DBNull.Value, CType(m_dOrdersDetailLockDate, Object))
        scCommand.Parameters(23).Value = If(m_strOrdersDetailLockMachine Is Nothing, DBNull.Value, CType(m_strOrdersDetailLockMachine, Object))
        scCommand.Parameters(24).Value = If(m_blnOrdersDetailLevelUpdated Is Nothing, DBNull.Value, CType(m_blnOrdersDetailLevelUpdated, Object))
        scCommand.Parameters(25).Value = If(m_intOrdersDetailCartonCount Is Nothing, DBNull.Value, CType(m_intOrdersDetailCartonCount, Object))
        scCommand.Parameters(26).Value = If(m_intOrdersDetailCartonPicked Is Nothing, DBNull.Value, CType(m_intOrdersDetailCartonPicked, Object))
        scCommand.Parameters(27).Value = If(m_lngOrdersDetailOnlineLineID Is Nothing, DBNull.Value, CType(m_lngOrdersDetailOnlineLineID, Object))
        scCommand.Parameters(28).Value = If(m_strOrdersDetailLotNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailLotNo, Object))
        ' Picked quantity and picked weight are sent as stored; nothing here compares them with
        ' the ordered quantity or weight at positions 4 to 6.
        scCommand.Parameters(29).Value = If(m_decOrdersDetailQtyPicked Is Nothing, DBNull.Value, CType(m_decOrdersDetailQtyPicked, Object))
        scCommand.Parameters(30).Value = If(m_decOrdersDetailWgtPicked Is Nothing, DBNull.Value, CType(m_decOrdersDetailWgtPicked, Object))
        scCommand.Parameters(31).Value = If(m_strOrdersDetailNotePicked Is Nothing, DBNull.Value, CType(m_strOrdersDetailNotePicked, Object))
        scCommand.Parameters(32).Value = If(m_blnOrderDetailMarkProduction Is Nothing, DBNull.Value, CType(m_blnOrderDetailMarkProduction, Object))
        scCommand.Parameters(33).Value = If(m_decOrderDetailPackageSize Is Nothing, DBNull.Value, CType(m_decOrderDetailPackageSize, Object))
        scCommand.Parameters(34).Value = If(m_decItemQuantityOriginal Is Nothing, DBNull.Value, CType(m_decItemQuantityOriginal, Object))
        scCommand.Parameters(35).Value = If(m_strOrdersDetailEANCode Is Nothing, DBNull.Value, CType(m_strOrdersDetailEANCode, Object))
        scCommand.Parameters(36).Value = If(m_intOrdersDetailUnitPerLayer Is Nothing, DBNull.Value, CType(m_intOrdersDetailUnitPerLayer, Object))
        scCommand.Parameters(37).Value = If(m_intOrdersDetailLayerPerPallet Is Nothing, DBNull.Value, CType(m_intOrdersDetailLayerPerPallet, Object))
        scCommand.Parameters(38).Value = If(m_strOrdersDetailItemRefNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailItemRefNo, Object))
        scCommand.Parameters(39).Value = If(m_strOrdersDetailItemVendorRefNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailItemVendorRefNo, Object))
        scCommand.Parameters(40).Value = If(m_strOrdersDetailUOM Is Nothing, DBNull.Value, CType(m_strOrdersDetailUOM, Object))
        scCommand.Parameters(41).Value = If(m_strOrdersDetailConsumerUnit Is Nothing, DBNull.Value, CType(m_strOrdersDetailConsumerUnit, Object))
        scCommand.Parameters(42).Value = If(m_intOrderItemPieces Is Nothing, DBNull.Value, CType(m_intOrderItemPieces, Object))
        scCommand.Parameters(43).Value = If(m_strOrdersDetailLockBy Is Nothing, DBNull.Value, CType(m_strOrdersDetailLockBy, Object))
        scCommand.Parameters(44).Value = If(m_blnOrdersDetailProductTax Is Nothing, DBNull.Value, CType(m_blnOrdersDetailProductTax, Object))
        ' Position 45 is the last one filled. Adding a column means adding a parameter at the same
        ' new index in this routine, in SetParamsUpdate, and in both command definitions, or the
        ' layouts drift apart.
        scCommand.Parameters(45).Value = If(m_strExternalOrderLineID Is Nothing, DBNull.Value, CType(m_strExternalOrderLineID, Object))
    End Sub
    ''' <summary>
    ''' SetParamsUpdate
    ''' </summary>
    Protected Sub SetParamsUpdate(ByVal scCommand As SqlClient.SqlCommand)
        ' Sets the same 46 positions from the same fields in the same order as SetParamsInsert, so
        ' the update command's parameter list must follow the insert layout, and any change to one
        ' routine has to be mirrored in the other.
        scCommand.Parameters(0).Value = m_intOrderID
        scCommand.Parameters(1).Value = m_intProductID
        scCommand.Parameters(2).Value = m_strOrderItemType
        scCommand.Parameters(3).Value = m_decItemUnitPrice
        ' The update uses the same DBNull mapping as the insert, so it writes NULL over any column
        ' whose field is unset rather than leaving the stored value in place.
        scCommand.Parameters(4).Value = If(m_decItemQuantity Is Nothing, DBNull.Value, CType(m_decItemQuantity, Object))
        scCommand.Parameters(5).Value = If(m_decOrderItemWeight Is Nothing, DBNull.Value, CType(m_decOrderItemWeight, Object))
        scCommand.Parameters(6).Value = If(m_decOrderItemQuantity Is Nothing, DBNull.Value, CType(m_decOrderItemQuantity, Object))
        scCommand.Parameters(7).Value = m_blnProductPick
        scCommand.Parameters(8).Value = m_strPriceChangeReason
        scCommand.Parameters(9).Value = m_blnOrderItemWeightBased
        scCommand.Parameters(10).Value = m_blnInPickingList
        scCommand.Parameters(11).Value = If(m_strOrderItemNote Is Nothing, DBNull.Value, CType(m_strOrderItemNote, Object))
        ' As in the insert, position 12 is filled like every other value; which values pick the
        ' row to update is decided by the update statement, which receives every field.
        scCommand.Parameters(12).Value = If(m_intOrderDetailsID Is Nothing, DBNull.Value, CType(m_intOrderDetailsID, Object))
        scCommand.Parameters(13).Value = If(m_strOrderItemPickInfo Is Nothing, DBNull.Value, CType(m_strOrderItemPickInfo, Object))
        scCommand.Parameters(14).Value = If(m_decOrderItemCost Is Nothing, DBNull.Value, CType(m_decOrderItemCost, Object))
        scCommand.Parameters(15).Value = If(m_strOrderItemStatusCode Is Nothing, DBNull.Value, CType(m_strOrderItemStatusCode, Object))
        scCommand.Parameters(16).Value = If(m_blnOrderItemReady Is Nothing, DBNull.Value, CType(m_blnOrderItemReady, Object))
        scCommand.Parameters(17).Value = If(m_blnOrderItemIsProduced Is Nothing, DBNull.Value, CType(m_blnOrderItemIsProduced, Object))
        scCommand.Parameters(18).Value = If(m_dOrdersDetailMinBBD Is Nothing, DBNull.Value, CType(m_dOrdersDetailMinBBD, Object))
        scCommand.Parameters(19).Value = If(m_dOrdersDetailMaxBBD Is Nothing, DBNull.Value, CType(m_dOrdersDetailMaxBBD, Object))
        scCommand.Parameters(20).Value = If(m_strOrdersDetailBatchNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailBatchNo, Object))
        scCommand.Parameters(21).Value = If(m_blnOrdersDetailLock Is Nothing, DBNull.Value, CType(m_blnOrdersDetailLock, Object))
        scCommand.Parameters(22).Value = If(m_dOrdersDetailLockDate Is Nothing, DBNull.Value, CType(m_dOrdersDetailLockDate, Object))
        scCommand.Parameters(23).Value = If(m_strOrdersDetailLockMachine Is Nothing, DBNull.Value, CType(m_strOrdersDetailLockMachine, Object))
        scCommand.Parameters(24).Value = If(m_blnOrdersDetailLevelUpdated Is Nothing, DBNull.Value, CType(m_blnOrdersDetailLevelUpdated, Object))
        scCommand.Parameters(25).Value = If(m_intOrdersDetailCartonCount Is Nothing, DBNull.Value, CType(m_intOrdersDetailCartonCount, Object))
        scCommand.Parameters(26).Value = If(m_intOrdersDetailCartonPicked Is Nothing, DBNull.Value, CType(m_intOrdersDetailCartonPicked, Object))
        scCommand.Parameters(27).Value = If(m_lngOrdersDetailOnlineLineID Is Nothing, DBNull.Value, CType(m_lngOrdersDetailOnlineLineID, Object))
        scCommand.Parameters(28).Value = If(m_strOrdersDetailLotNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailLotNo, Object))
        scCommand.Parameters(29).Value = If(m_decOrdersDetailQtyPicked Is Nothing, DBNull.Value, CType(m_decOrdersDetailQtyPicked, Object))
        scCommand.Parameters(30).Value = If(m_decOrdersDetailWgtPicked Is Nothing, DBNull.Value, CType(m_decOrdersDetailWgtPicked, Object))
        scCommand.Parameters(31).Value = If(m_strOrdersDetailNotePicked Is Nothing, DBNull.Value, CType(m_strOrdersDetailNotePicked, Object))
        scCommand.Parameters(32).Value = If(m_blnOrderDetailMarkProduction Is Nothing, DBNull.Value, CType(m_blnOrderDetailMarkProduction, Object))
        scCommand.Parameters(33).Value = If(m_decOrderDetailPackageSize Is Nothing, DBNull.Value, CType(m_decOrderDetailPackageSize, Object))
        scCommand.Parameters(34).Value = If(m_decItemQuantityOriginal Is Nothing, DBNull.Value, CType(m_decItemQuantityOriginal, Object))
        scCommand.Parameters(35).Value = If(m_strOrdersDetailEANCode Is Nothing, DBNull.Value, CType(m_strOrdersDetailEANCode, Object))
        scCommand.Parameters(36).Value = If(m_intOrdersDetailUnitPerLayer Is Nothing, DBNull.Value, CType(m_intOrdersDetailUnitPerLayer, Object))
        scCommand.Parameters(37).Value = If(m_intOrdersDetailLayerPerPallet Is Nothing, DBNull.Value, CType(m_intOrdersDetailLayerPerPallet, Object))
        scCommand.Parameters(38).Value = If(m_strOrdersDetailItemRefNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailItemRefNo, Object))
        scCommand.Parameters(39).Value = If(m_strOrdersDetailItemVendorRefNo Is Nothing, DBNull.Value, CType(m_strOrdersDetailItemVendorRefNo, Object))
        scCommand.Parameters(40).Value = If(m_strOrdersDetailUOM Is Nothing, DBNull.Value, CType(m_strOrdersDetailUOM, Object))
        scCommand.Parameters(41).Value = If(m_strOrdersDetailConsumerUnit Is Nothing, DBNull.Value, CType(m_strOrdersDetailConsumerUnit, Object))
        scCommand.Parameters(42).Value = If(m_intOrderItemPieces Is Nothing, DBNull.Value, CType(m_intOrderItemPieces, Object))
        scCommand.Parameters(43).Value = If(m_strOrdersDetailLockBy Is Nothing, DBNull.Value, CType(m_strOrdersDetailLockBy, Object))
        scCommand.Parameters(44).Value = If(m_blnOrdersDetailProductTax Is Nothing, DBNull.Value, CType(m_blnOrdersDetailProductTax, Object))
        scCommand.Parameters(45).Value = If(m_strExternalOrderLineID Is Nothing, DBNull.Value, CType(m_strExternalOrderLineID, Object))
    End Sub
    ''' <summary>
    ''' SetParamsDelete
    ''' </summary>
    Protected Sub SetParamsDelete(ByVal scCommand As SqlClient.SqlCommand)
        ' Only the first two positions are set, from the same two fields that open the insert and
        ' update layouts. The delete command therefore needs no more than two parameters, and the
        ' state of any other field has no effect on it.
        scCommand.Parameters(0).Value = m_intOrderID
        ' Neither value is mapped to DBNull, so these two fields are passed to the delete command
        ' exactly as they are.
        scCommand.Parameters(1).Value = m_intProductID
    End Sub
#End Region
End Class

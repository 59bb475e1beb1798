' Builds an order-detail object from the current row of a SqlDataReader and notifies listeners
' when properties change. The constructor takes an Ordinals object that gives a column index for
' each field. It fills a field only when that index is above -1, so a query can leave columns out
' and those fields keep their type defaults. Columns that may be NULL are checked with IsDBNull
' before conversion and become Nothing. The caller must have moved the reader onto a row, and the
' ordinals must match that reader's column layout.
Imports System.ComponentModel

Friend Partial Class DbSmsOrderDetail
   Implements INotifyPropertyChanged

#Region "Fields"
   ' Fields
#End Region

   ''' <summary>
   ''' Reads one row only: the reader is not advanced or closed here, so the caller still owns the
   ''' loop and the reader's lifetime. An ordinal of -1 means the column is absent, and the field is
   ''' left unassigned.
   ''' </summary>
   Public Sub New(ByVal drReader As SqlClient.SqlDataReader, ByVal oOrdinals As Ordinals)
      ' Every assignment targets the private backing fields directly, not properties, so building
      ' the object raises no PropertyChanged events.
      With Me
         'Assign value

         If oOrdinals.FieldOrderID > -1 Then .m_intOrderID = CInt(drReader.Item(oOrdinals.FieldOrderID))

         ' OrderID, ProductID, OrderItemType and ItemUnitPrice are converted with no DBNull check.
         ' A NULL in any of them makes the conversion throw, so these columns must be non-null in
         ' every row read.
         If oOrdinals.FieldProductID > -1 Then .m_intProductID = CInt(drReader.Item(oOrdinals.FieldProductID))

         If oOrdinals.FieldOrderItemType > -1 Then .m_strOrderItemType = CStr(drReader.Item(oOrdinals.FieldOrderItemType))

         ' CDec keeps the exact decimal value of the column rather than passing through floating
         ' point.
         If oOrdinals.FieldItemUnitPrice > -1 Then .m_decItemUnitPrice = CDec(drReader.Item(oOrdinals.FieldItemUnitPrice))

         If oOrdinals.FieldItemQuantity > -1 Then
            ' The CType(Nothing, Decimal?) branch makes both arms of If typed as Decimal?. Without
            ' it, Nothing would be widened to Decimal and a NULL quantity would arrive as 0
            ' instead of no value. For example, a NULL column gives HasValue False, while 2.5
            ' gives 2.5.
            .m_decItemQuantity = If(Not drReader.IsDBNull(oOrdinals.FieldItemQuantity), CDec(drReader.Item(oOrdinals.FieldItemQuantity)), CType(Nothing, Decimal?))
         End If

         If oOrdinals.FieldOrderItemWeight > -1 Then
            .m_decOrderItemWeight = If(Not drReader.IsDBNull(oOrdinals.FieldOrderItemWeight), CDec(drReader.Item(oOrdinals.FieldOrderItemWeight)), CType(Nothing, Decimal?))
         End If

         If oOrdinals.FieldOrderItemQuantity > -1 Then
            .m_decOrderItemQuantity = If(Not drReader.IsDBNull(oOrdinals.FieldOrderItemQuantity), CDec(drReader.Item(oOrdinals.FieldOrderItemQuantity)), CType(Nothing, Decimal?))
         End If

         ' These Boolean columns have no DBNull check either, so a NULL throws. A bit value of 1
         ' becomes True and 0 becomes False.
         If oOrdinals.FieldProductPick > -1 Then .m_blnProductPick = CBool(drReader.Item(oOrdinals.FieldProductPick))

         If oOrdinals.FieldPriceChangeReason > -1 Then .m_strPriceChangeReason = CStr(drReader.Item(oOrdinals.FieldPriceChangeReason))

         If oOrdinals.FieldOrderItemWeightBased > -1 Then .m_blnOrderItemWeightBased = CBool(drReader.Item(oOrdinals.FieldOrderItemWeightBased))

         If oOrdinals.FieldInPickingList > -1 Then .m_blnInPickingList = CBool(drReader.Item(oOrdinals.FieldInPickingList))

         ' For strings, DBNull is mapped to Nothing before CStr, because CStr on DBNull throws.
         ' CStr(Nothing) stays Nothing, so a NULL note is stored as Nothing, not as text.
         If oOrdinals.FieldOrderItemNote > -1 Then .m_strOrderItemNote = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrderItemNote), Nothing, drReader.Item(oOrdinals.FieldOrderItemNote)))

         If oOrdinals.FieldOrderDetailsID > -1 Then
            ' Nullable Integer pattern: the conversion runs only when the column holds a value, so
            ' NULL leaves the field without a value instead of 0.
            .m_intOrderDetailsID = If(Not drReader.IsDBNull(oOrdinals.FieldOrderDetailsID), CInt(drReader.Item(oOrdinals.FieldOrderDetailsID)), CType(Nothing, Integer?))
         End If

         If oOrdinals.FieldOrderItemPickInfo > -1 Then .m_strOrderItemPickInfo = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrderItemPickInfo), Nothing, drReader.Item(oOrdinals.FieldOrderItemPickInfo)))

         If oOrdinals.FieldOrderItemCost > -1 Then
            .m_decOrderItemCost = If(Not drReader.IsDBNull(oOrdinals.FieldOrderItemCost), CDec(drReader.Item(oOrdinals.FieldOrderItemCost)), CType(Nothing, Decimal?))
         End If

         If oOrdinals.FieldOrderItemStatusCode > -1 Then .m_strOrderItemStatusCode = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrderItemStatusCode), Nothing, drReader.Item(oOrdinals.FieldOrderItemStatusCode)))

         If oOrdinals.FieldOrderItemReady > -1 Then
            ' Nullable Boolean keeps three states: True, False, and no value when the column is
            ' NULL. A plain Boolean would collapse NULL into False.
            .m_blnOrderItemReady = If(Not drReader.IsDBNull(oOrdinals.FieldOrderItemReady), CBool(drReader.Item(oOrdinals.FieldOrderItemReady)), CType(Nothing, Boolean?))
         End If

         If oOrdinals.FieldOrderItemIsProduced > -1 Then
            .m_blnOrderItemIsProduced = If(Not drReader.IsDBNull(oOrdinals.FieldOrderItemIsProduced), CBool(drReader.Item(oOrdinals.FieldOrderItemIsProduced)), CType(Nothing, Boolean?))
         End If

         If oOrdinals.FieldOrdersDetailMinBBD > -1 Then
            ' CDate converts the column's date value; NULL becomes a Date? with no value rather
            ' than Date.MinValue.
            .m_dOrdersDetailMinBBD = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailMinBBD), CDate(drReader.Item(oOrdinals.FieldOrdersDetailMinBBD)), CType(Nothing, Date?))
         End If

         If oOrdinals.FieldOrdersDetailMaxBBD > -1 Then
            .m_dOrdersDetailMaxBBD = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailMaxBBD), CDate(drReader.Item(oOrdinals.FieldOrdersDetailMaxBBD)), CType(Nothing, Date?))
         End If

         If oOrdinals.FieldOrdersDetailBatchNo > -1 Then .m_strOrdersDetailBatchNo = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrdersDetailBatchNo), Nothing, drReader.Item(oOrdinals.FieldOrdersDetailBatchNo)))

         If oOrdinals.FieldOrdersDetailLock > -1 Then
            .m_blnOrdersDetailLock = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailLock), CBool(drReader.Item(oOrdinals.FieldOrdersDetailLock)), CType(Nothing, Boolean?))
         End If

         If oOrdinals.FieldOrdersDetailLockDate > -1 Then
            .m_dOrdersDetailLockDate = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailLockDate), CDate(drReader.Item(oOrdinals.FieldOrdersDetailLockDate)), CType(Nothing, Date?))
         End If

         If oOrdinals.FieldOrdersDetailLockMachine > -1 Then .m_strOrdersDetailLockMachine = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrdersDetailLockMachine), Nothing, drReader.Item(oOrdinals.FieldOrdersDetailLockMachine)))

         If oOrdinals.FieldOrdersDetailLevelUpdated > -1 Then
            .m_blnOrdersDetailLevelUpdated = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailLevelUpdated), CBool(drReader.Item(oOrdinals.FieldOrdersDetailLevelUpdated)), CType(Nothing, Boolean?))
         End If

         If oOrdinals.FieldOrdersDetailCartonCount > -1 Then
            .m_intOrdersDetailCartonCount = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailCartonCount), CInt(drReader.Item(oOrdinals.FieldOrdersDetailCartonCount)), CType(Nothing, Integer?))
         End If

         If oOrdinals.FieldOrdersDetailCartonPicked > -1 Then
            .m_intOrdersDetailCartonPicked = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailCartonPicked), CInt(drReader.Item(oOrdinals.FieldOrdersDetailCartonPicked)), CType(Nothing, Integer?))
         End If

         If oOrdinals.FieldOrdersDetailOnlineLineID > -1 Then
            ' CLng into Long? keeps identifiers that are too large for Integer; for example,
            ' 3000000000 would overflow CInt but fits here.
            .m_lngOrdersDetailOnlineLineID = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailOnlineLineID), CLng(drReader.Item(oOrdinals.FieldOrdersDetailOnlineLineID)), CType(Nothing, Long?))
         End If

         If oOrdinals.FieldOrdersDetailLotNo > -1 Then .m_strOrdersDetailLotNo = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrdersDetailLotNo), Nothing, drReader.Item(oOrdinals.FieldOrdersDetailLotNo)))

         If oOrdinals.FieldOrdersDetailQtyPicked > -1 Then
            ' Picked quantity and picked weight are read as separate nullable decimals, so either
            ' can be NULL on its own.
            .m_decOrdersDetailQtyPicked = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailQtyPicked), CDec(drReader.Item(oOrdinals.FieldOrdersDetailQtyPicked)), CType(Nothing, Decimal?))
         End If

         If oOrdinals.FieldOrdersDetailWgtPicked > -1 Then
            .m_decOrdersDetailWgtPicked = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailWgtPicked), CDec(drReader.Item(oOrdinals.FieldOrdersDetailWgtPicked)), CType(Nothing, Decimal?))
         End If

         If oOrdinals.FieldOrdersDetailNotePicked > -1 Then .m_strOrdersDetailNotePicked = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrdersDetailNotePicked), Nothing, drReader.Item(oOrdinals.FieldOrdersDetailNotePicked)))

         If oOrdinals.FieldOrderDetailMarkProduction > -1 Then
            .m_blnOrderDetailMarkProduction = If(Not drReader.IsDBNull(oOrdinals.FieldOrderDetailMarkProduction), CBool(drReader.Item(oOrdinals.FieldOrderDetailMarkProduction)), CType(Nothing, Boolean?))
         End If

         If oOrdinals.FieldOrderDetailPackageSize > -1 Then
            .m_decOrderDetailPackageSize = If(Not drReader.IsDBNull(oOrdinals.FieldOrderDetailPackageSize), CDec(drReader.Item(oOrdinals.FieldOrderDetailPackageSize)), CType(Nothing, Decimal?))
         End If

         If oOrdinals.FieldItemQuantityOriginal > -1 Then
            .m_decItemQuantityOriginal = If(Not drReader.IsDBNull(oOrdinals.FieldItemQuantityOriginal), CDec(drReader.Item(oOrdinals.FieldItemQuantityOriginal)), CType(Nothing, Decimal?))
         End If

         If oOrdinals.FieldOrdersDetailEANCode > -1 Then .m_strOrdersDetailEANCode = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrdersDetailEANCode), Nothing, drReader.Item(oOrdinals.FieldOrdersDetailEANCode)))

         ' Units per layer and layers per pallet are read independently. Each can be missing or
         ' NULL without affecting the other.
         If oOrdinals.FieldOrdersDetailUnitPerLayer > -1 Then
            .m_intOrdersDetailUnitPerLayer = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailUnitPerLayer), CInt(drReader.Item(oOrdinals.FieldOrdersDetailUnitPerLayer)), CType(Nothing, Integer?))
         End If

         If oOrdinals.FieldOrdersDetailLayerPerPallet > -1 Then
            .m_intOrdersDetailLayerPerPallet = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailLayerPerPallet), CInt(drReader.Item(oOrdinals.FieldOrdersDetailLayerPerPallet)), CType(Nothing, Integer?))
         End If

         If oOrdinals.FieldOrdersDetailItemRefNo > -1 Then .m_strOrdersDetailItemRefNo = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrdersDetailItemRefNo), Nothing, drReader.Item(oOrdinals.FieldOrdersDetailItemRefNo)))

         If oOrdinals.FieldOrdersDetailItemVendorRefNo > -1 Then .m_strOrdersDetailItemVendorRefNo = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrdersDetailItemVendorRefNo), Nothing, drReader.Item(oOrdinals.FieldOrdersDetailItemVendorRefNo)))

         If oOrdinals.FieldOrdersDetailUOM > -1 Then .m_strOrdersDetailUOM = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrdersDetailUOM), Nothing, drReader.Item(oOrdinals.FieldOrdersDetailUOM)))

         If oOrdinals.FieldOrdersDetailConsumerUnit > -1 Then .m_strOrdersDetailConsumerUnit = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrdersDetailConsumerUnit), Nothing, drReader.Item(oOrdinals.FieldOrdersDetailConsumerUnit)))

         If oOrdinals.FieldOrderItemPieces > -1 Then
            .m_intOrderItemPieces = If(Not drReader.IsDBNull(oOrdinals.FieldOrderItemPieces), CInt(drReader.Item(oOrdinals.FieldOrderItemPieces)), CType(Nothing, Integer?))
         End If

         If oOrdinals.FieldOrdersDetailLockBy > -1 Then .m_strOrdersDetailLockBy = CStr(If(drReader.IsDBNull(oOrdinals.FieldOrdersDetailLockBy), Nothing, drReader.Item(oOrdinals.FieldOrdersDetailLockBy)))

         If oOrdinals.FieldOrdersDetailProductTax > -1 Then
            .m_blnOrdersDetailProductTax = If(Not drReader.IsDBNull(oOrdinals.FieldOrdersDetailProductTax), CBool(drReader.Item(oOrdinals.FieldOrdersDetailProductTax)), CType(Nothing, Boolean?))
         End If
         ' Last column read. Adding a column means adding a matching ordinal to Ordinals and a
         ' guarded assignment here that follows the same NULL pattern as the column's type.
         If oOrdinals.FieldExternalOrderLineID > -1 Then .m_strExternalOrderLineID = CStr(If(drReader.IsDBNull(oOrdinals.FieldExternalOrderLineID), Nothing, drReader.Item(oOrdinals.FieldExternalOrderLineID)))

      End With
   End Sub

   ''' <summary>
   ''' Raises the PropertyChanged event from INotifyPropertyChanged with the given property name.
   ''' When no handler is attached, RaiseEvent does nothing. The name is passed through as is, so a
   ''' misspelled name raises an event that bound listeners will not match.
   ''' </summary>
   Protected Sub RaisePropertyChanged(strPropertyName As String)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
   End Sub

End Class

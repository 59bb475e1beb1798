' Builds one order-detail record in one of two ways: empty and flagged as new, or filled from the
' current row of a SqlDataReader. The reader constructor maps columns strictly by ordinal position
' 0 through 45, so the query feeding it must return columns in exactly this order. The caller must
' already have called Read so that the reader is on a row. Nullable database columns become
' Nothing in Nullable or String fields, while a fixed set of columns is cast directly and requires
' values to be present.
Imports System.Data.SqlClient

Partial Friend Class DbSmsOrderDetail
    Implements System.ComponentModel.INotifyPropertyChanged

#Region " PK "
#End Region

#Region " Members "
#End Region

    ''' <summary>
    ''' Creates a new record, which Save inserts.
    ''' </summary>
    Public Sub New()
        ' Only this constructor sets the flag, and records built from a reader leave it at its
        ' default, so only records made here are marked new.
        m_blnIsNew = True
    End Sub

    ' Constructor
    Protected Sub New(ByVal drReader As SqlDataReader)
        ' Ordinals 0 to 3 and 7 to 10 are cast with no DBNull check, so a NULL in any of them
        ' throws InvalidCastException and the record is never built.
        Me.m_intOrderID = CType(drReader.Item(0), Integer)
        Me.m_intProductID = CType(drReader.Item(1), Integer)
        Me.m_strOrderItemType = CType(drReader.Item(2), String)
        Me.m_decItemUnitPrice = CType(drReader.Item(3), Decimal)
        ' The If operator picks Nothing typed as Nullable(Of Decimal) when the column is NULL, so
        ' the field stays empty rather than zero. For example, a NULL quantity stays Nothing,
        ' while 2.5 becomes 2.5.
        Me.m_decItemQuantity = If(drReader.IsDBNull(4), CType(Nothing, Nullable(Of Decimal)), CType(drReader.Item(4), Decimal))
        Me.m_decOrderItemWeight = If(drReader.IsDBNull(5), CType(Nothing, Nullable(Of Decimal)), CType(drReader.Item(5), Decimal))
        Me.m_decOrderItemQuantity = If(drReader.IsDBNull(6), CType(Nothing, Nullable(Of Decimal)), CType(drReader.Item(6), Decimal))
        Me.m_blnProductPick = CType(drReader.Item(7), Boolean)
        ' Unlike the later string columns, ordinal 8 has no DBNull check, so a NULL value here
        ' fails the cast.
        Me.m_strPriceChangeReason = CType(drReader.Item(8), String)
        Me.m_blnOrderItemWeightBased = CType(drReader.Item(9), Boolean)
        Me.m_blnInPickingList = CType(drReader.Item(10), Boolean)
        ' For strings the If yields Object. A NULL column gives Nothing, which CType turns into a
        ' null String instead of failing on DBNull.
        Me.m_strOrderItemNote = CType(If(drReader.IsDBNull(11), Nothing, drReader.Item(11)), String)
        Me.m_intOrderDetailsID = If(drReader.IsDBNull(12), CType(Nothing, Nullable(Of Integer)), CType(drReader.Item(12), Integer))
        Me.m_strOrderItemPickInfo = CType(If(drReader.IsDBNull(13), Nothing, drReader.Item(13)), String)
        Me.m_decOrderItemCost = If(drReader.IsDBNull(14), CType(Nothing, Nullable(Of Decimal)), CType(drReader.Item(14), Decimal))
        Me.m_strOrderItemStatusCode = CType(If(drReader.IsDBNull(15), Nothing, drReader.Item(15)), String)
        Me.m_blnOrderItemReady = If(drReader.IsDBNull(16), CType(Nothing, Nullable(Of Boolean)), CType(drReader.Item(16), Boolean))
        Me.m_blnOrderItemIsProduced = If(drReader.IsDBNull(17), CType(Nothing, Nullable(Of Boolean)), CType(drReader.Item(17), Boolean))
        ' Dates arrive as Nullable(Of Date), so a NULL leaves the field with no value rather than
        ' Date's default.
        Me.m_dOrdersDetailMinBBD = If(drReader.IsDBNull(18), CType(Nothing, Nullable(Of Date)), CType(drReader.Item(18), Date))
        Me.m_dOrdersDetailMaxBBD = If(drReader.IsDBNull(19), CType(Nothing, Nullable(Of Date)), CType(drReader.Item(19), Date))
        Me.m_strOrdersDetailBatchNo = CType(If(drReader.IsDBNull(20), Nothing, drReader.Item(20)), String)
        Me.m_blnOrdersDetailLock = If(drReader.IsDBNull(21), CType(Nothing, Nullable(Of Boolean)), CType(drReader.Item(21), Boolean))
        Me.m_dOrdersDetailLockDate = If(drReader.IsDBNull(22), CType(Nothing, Nullable(Of Date)), CType(drReader.Item(22), Date))
        Me.m_strOrdersDetailLockMachine = CType(If(drReader.IsDBNull(23), Nothing, drReader.Item(23)), String)
        Me.m_blnOrdersDetailLevelUpdated = If(drReader.IsDBNull(24), CType(Nothing, Nullable(Of Boolean)), CType(drReader.Item(24), Boolean))
        Me.m_intOrdersDetailCartonCount = If(drReader.IsDBNull(25), CType(Nothing, Nullable(Of Integer)), CType(drReader.Item(25), Integer))
        Me.m_intOrdersDetailCartonPicked = If(drReader.IsDBNull(26), CType(Nothing, Nullable(Of Integer)), CType(drReader.Item(26), Integer))
        ' Ordinal 27 is read as Long, so the column must hold a value convertible to a 64-bit
        ' integer.
        Me.m_lngOrdersDetailOnlineLineID = If(drReader.IsDBNull(27), CType(Nothing, Nullable(Of Long)), CType(drReader.Item(27), Long))
        Me.m_strOrdersDetailLotNo = CType(If(drReader.IsDBNull(28), Nothing, drReader.Item(28)), String)
        Me.m_decOrdersDetailQtyPicked = If(drReader.IsDBNull(29), CType(Nothing, Nullable(Of Decimal)), CType(drReader.Item(29), Decimal))
        Me.m_decOrdersDetailWgtPicked = If(drReader.IsDBNull(30), CType(Nothing, Nullable(Of Decimal)), CType(drReader.Item(30), Decimal))
        Me.m_strOrdersDetailNotePicked = CType(If(drReader.IsDBNull(31), Nothing, drReader.Item(31)), String)
        Me.m_blnOrderDetailMarkProduction = If(drReader.IsDBNull(32), CType(Nothing, Nullable(Of Boolean)), CType(drReader.Item(32), Boolean))
        Me.m_decOrderDetailPackageSize = If(drReader.IsDBNull(33), CType(Nothing, Nullable(Of Decimal)), CType(drReader.Item(33), Decimal))
        Me.m_decItemQuantityOriginal = If(drReader.IsDBNull(34), CType(Nothing, Nullable(Of Decimal)), CType(drReader.Item(34), Decimal))
        Me.m_strOrdersDetailEANCode = CType(If(drReader.IsDBNull(35), Nothing, drReader.Item(35)), String)
        Me.m_intOrdersDetailUnitPerLayer = If(drReader.IsDBNull(36), CType(Nothing, Nullable(Of Integer)), CType(drReader.Item(36), Integer))
        Me.m_intOrdersDetailLayerPerPallet = If(drReader.IsDBNull(37), CType(Nothing, Nullable(Of Integer)), CType(drReader.Item(37), Integer))
        Me.m_strOrdersDetailItemRefNo = CType(If(drReader.IsDBNull(38), Nothing, drReader.Item(38)), String)
        Me.m_strOrdersDetailItemVendorRefNo = CType(If(drReader.IsDBNull(39), Nothing, drReader.Item(39)), String)
        Me.m_strOrdersDetailUOM = CType(If(drReader.IsDBNull(40), Nothing, drReader.Item(40)), String)
        Me.m_strOrdersDetailConsumerUnit = CType(If(drReader.IsDBNull(41), Nothing, drReader.Item(41)), String)
        Me.m_intOrderItemPieces = If(drReader.IsDBNull(42), CType(Nothing, Nullable(Of Integer)), CType(drReader.Item(42), Integer))
        Me.m_strOrdersDetailLockBy = CType(If(drReader.IsDBNull(43), Nothing, drReader.Item(43)), String)
        Me.m_blnOrdersDetailProductTax = If(drReader.IsDBNull(44), CType(Nothing, Nullable(Of Boolean)), CType(drReader.Item(44), Boolean))
        ' Ordinal 45 is the last one read, so the row must have at least 46 columns, or reading
        ' ordinal 45 throws IndexOutOfRangeException.
        Me.m_strExternalOrderLineID = CType(If(drReader.IsDBNull(45), Nothing, drReader.Item(45)), String)
    End Sub
End Class

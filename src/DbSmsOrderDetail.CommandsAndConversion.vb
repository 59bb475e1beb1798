' Builds every SQL Server command used to read and write the OrdersDetails table for
' DbSmsOrderDetail rows, and converts one row into a Data.SMSOrderItem. CreateSelect, CreateInsert
' and CreateUpdate list the same columns in the same order as the Ordinals fields, so a column
' added to one list must be added to all of them in the same position. The single-row insert,
' update and delete builders declare typed parameters but assign no values, so callers must fill
' every Value before executing. The bulk merge and bulk delete builders work against a #Source
' temporary table that must already exist on the same connection and session. The LoadByOrderID
' pair wraps CreateSelect with an OrderID filter and a fixed sort order.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Valtatia.Localization
Imports Valtatia.SMSOrders.Utils

Partial Class DbSmsOrderDetail
  Implements INotifyPropertyChanged

#Region "Helper / Parsing methods"

  ''' <summary>
  ''' Convenience overload with no row limit: passing -1 makes the full overload emit a plain SELECT
  ''' with no TOP clause.
  ''' </summary>
  Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), _
    astrSort As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
  End Function

  Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), _
    astrSort As String(), intLimit As Integer, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand

    Dim strSql As String
    ' Any negative limit means no limit. A limit of 0 is not treated specially and produces TOP
    ' (0), which returns no rows.
    If intLimit < 0 Then
      strSql = "SELECT "
    Else
      ' The limit is an Integer, so concatenating it only ever adds digits; for example, 10 gives
      ' "SELECT TOP (10) ".
      strSql = "SELECT TOP (" & intLimit & ") "
    End If

    ' The column order here defines the reader's column positions. It matches the Ordinals field
    ' order and the insert, update and merge lists, so reordering one list alone makes those lists
    ' inconsistent.
    strSql += _
      "[OrderID], " & _
      "[ProductID], " & _
      "[OrderItemType], " & _
      "[ItemUnitPrice], " & _
      "[ItemQuantity], " & _
      "[OrderItemWeight], " & _
      "[OrderItemQuantity], " & _
      "[ProductPick], " & _
      "[PriceChangeReason], " & _
      "[OrderItemWeightBased], " & _
      "[InPickingList], " & _
      "[OrderItemNote], " & _
      "[OrderDetailsID], " & _
      "[OrderItemPickInfo], " & _
      "[OrderItemCost], " & _
      "[OrderItemStatusCode], " & _
      "[OrderItemReady], " & _
      "[OrderItemIsProduced], " & _
      "[OrdersDetailMinBBD], " & _
      "[OrdersDetailMaxBBD], " & _
      "[OrdersDetailBatchNo], " & _
      "[OrdersDetailLock], " & _
      "[OrdersDetailLockDate], " & _
      "[OrdersDetailLockMachine], " & _
      "[OrdersDetailLevelUpdated], " & _
      "[OrdersDetailCartonCount], " & _
      "[OrdersDetailCartonPicked], " & _
      "[OrdersDetailOnlineLineID], " & _
      "[OrdersDetailLotNo], " & _
      "[OrdersDetailQtyPicked], " & _
      "[OrdersDetailWgtPicked], " & _
      "[OrdersDetailNotePicked], " & _
      "[OrderDetailMarkProduction], " & _
      "[OrderDetailPackageSize], " & _
      "[ItemQuantityOriginal], " & _
      "[OrdersDetailEANCode], " & _
      "[OrdersDetailUnitPerLayer], " & _
      "[OrdersDetailLayerPerPallet], " & _
      "[OrdersDetailItemRefNo], " & _
      "[OrdersDetailItemVendorRefNo], " & _
      "[OrdersDetailUOM], " & _
      "[OrdersDetailConsumerUnit], " & _
      "[OrderItemPieces], " & _
      "[OrdersDetailLockBy], " & _
      "[OrdersDetailProductTax], " & _
      "[ExternalOrderLineID]" & vbNewLine & _
      "FROM [OrdersDetails]"

    ' A Nothing or empty array adds no WHERE clause, so the command returns every row, or only the
    ' TOP rows when a limit is set.
    If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
      strSql += vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
    End If

    ' Sort entries are joined with commas as given, and each may include its own ASC or DESC, for
    ' example "[OrderDetailsID] ASC".
    If astrSort IsNot Nothing AndAlso astrSort.Length > 0 Then
      strSql += vbNewLine & "ORDER BY " & String.Join(", ", astrSort)
    End If

    ' The transaction may be Nothing. When the connection has an open transaction, SqlClient
    ' requires that transaction to be passed here.
    Dim cmd As New SqlCommand(strSql, scConnection, stTransaction)
    cmd.CommandTimeout = SQLTIMEOUT

    ' The caller's parameter objects are attached directly. SqlClient does not let one
    ' SqlParameter belong to two commands, so the same array cannot be reused for a second command
    ' while this one still holds it.
    If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then cmd.Parameters.AddRange(aspParams)

    Return cmd
  End Function

  ''' <summary>
  ''' Builds a single-row INSERT that writes all columns, including the OrderID and ProductID key
  ''' columns and OrderDetailsID, so the caller supplies every value and the database generates none
  ''' of them here. The command is returned with typed parameters but without values.
  ''' </summary>
  Private Shared Function CreateInsert(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strSql As String = _
      "INSERT INTO [OrdersDetails] (" & _
        "[OrderID], " & _
        "[ProductID], " & _
        "[OrderItemType], " & _
        "[ItemUnitPrice], " & _
        "[ItemQuantity], " & _
        "[OrderItemWeight], " & _
        "[OrderItemQuantity], " & _
        "[ProductPick], " & _
        "[PriceChangeReason], " & _
        "[OrderItemWeightBased], " & _
        "[InPickingList], " & _
        "[OrderItemNote], " & _
        "[OrderDetailsID], " & _
        "[OrderItemPickInfo], " & _
        "[OrderItemCost], " & _
        "[OrderItemStatusCode], " & _
        "[OrderItemReady], " & _
        "[OrderItemIsProduced], " & _
        "[OrdersDetailMinBBD], " & _
        "[OrdersDetailMaxBBD], " & _
        "[OrdersDetailBatchNo], " & _
        "[OrdersDetailLock], " & _
        "[OrdersDetailLockDate], " & _
        "[OrdersDetailLockMachine], " & _
        "[OrdersDetailLevelUpdated], " & _
        "[OrdersDetailCartonCount], " & _
        "[OrdersDetailCartonPicked], " & _
        "[OrdersDetailOnlineLineID], " & _
        "[OrdersDetailLotNo], " & _
        "[OrdersDetailQtyPicked], " & _
        "[OrdersDetailWgtPicked], " & _
        "[OrdersDetailNotePicked], " & _
        "[OrderDetailMarkProduction], " & _
        "[OrderDetailPackageSize], " & _
        "[ItemQuantityOriginal], " & _
        "[OrdersDetailEANCode], " & _
        "[OrdersDetailUnitPerLayer], " & _
        "[OrdersDetailLayerPerPallet], " & _
        "[OrdersDetailItemRefNo], " & _
        "[OrdersDetailItemVendorRefNo], " & _
        "[OrdersDetailUOM], " & _
        "[OrdersDetailConsumerUnit], " & _
        "[OrderItemPieces], " & _
        "[OrdersDetailLockBy], " & _
        "[OrdersDetailProductTax], " & _
        "[ExternalOrderLineID]" & _
      ")" & vbNewLine & _
      "VALUES (" & _
        "@OrderID, " & _
        "@ProductID, " & _
        "@OrderItemType, " & _
        "@ItemUnitPrice, " & _
        "@ItemQuantity, " & _
        "@OrderItemWeight, " & _
        "@OrderItemQuantity, " & _
        "@ProductPick, " & _
        "@PriceChangeReason, " & _
        "@OrderItemWeightBased, " & _
        "@InPickingList, " & _
        "@OrderItemNote, " & _
        "@OrderDetailsID, " & _
        "@OrderItemPickInfo, " & _
        "@OrderItemCost, " & _
        "@OrderItemStatusCode, " & _
        "@OrderItemReady, " & _
        "@OrderItemIsProduced, " & _
        "@OrdersDetailMinBBD, " & _
        "@OrdersDetailMaxBBD, " & _
        "@OrdersDetailBatchNo, " & _
        "@OrdersDetailLock, " & _
        "@OrdersDetailLockDate, " & _
        "@OrdersDetailLockMachine, " & _
        "@OrdersDetailLevelUpdated, " & _
        "@OrdersDetailCartonCount, " & _
        "@OrdersDetailCartonPicked, " & _
        "@OrdersDetailOnlineLineID, " & _
        "@OrdersDetailLotNo, " & _
        "@OrdersDetailQtyPicked, " & _
        "@OrdersDetailWgtPicked, " & _
        "@OrdersDetailNotePicked, " & _
        "@OrderDetailMarkProduction, " & _
        "@OrderDetailPackageSize, " & _
        "@ItemQuantityOriginal, " & _
        "@OrdersDetailEANCode, " & _
        "@OrdersDetailUnitPerLayer, " & _
        "@OrdersDetailLayerPerPallet, " & _
        "@OrdersDetailItemRefNo, " & _
        "@OrdersDetailItemVendorRefNo, " & _
        "@OrdersDetailUOM, " & _
        "@OrdersDetailConsumerUnit, " & _
        "@OrderItemPieces, " & _
        "@OrdersDetailLockBy, " & _
        "@OrdersDetailProductTax, " & _
        "@ExternalOrderLineID" & _
      ")"

    Dim cmd As New SqlCommand(strSql, scConnection, stTransaction) With {
      .CommandTimeout = SQLTIMEOUT
    }
    ' Parameter names must match the @ placeholders in the VALUES list exactly. No sizes are set,
    ' so SqlClient infers string and decimal sizes from each value when the command runs. A
    ' parameter whose Value is left as Nothing is reported by SqlClient as not supplied, so a SQL
    ' NULL must be given as DBNull.Value.
    cmd.Parameters.Add("@OrderID", SqlDbType.Int)
    cmd.Parameters.Add("@ProductID", SqlDbType.Int)
    cmd.Parameters.Add("@OrderItemType", SqlDbType.VarChar)
    ' SmallMoney keeps four decimal places and has a much narrower range than Money, so a unit
    ' price outside that range is rejected by the server.
    cmd.Parameters.Add("@ItemUnitPrice", SqlDbType.SmallMoney)
    cmd.Parameters.Add("@ItemQuantity", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrderItemWeight", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrderItemQuantity", SqlDbType.Decimal)
    cmd.Parameters.Add("@ProductPick", SqlDbType.Bit)
    cmd.Parameters.Add("@PriceChangeReason", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrderItemWeightBased", SqlDbType.Bit)
    cmd.Parameters.Add("@InPickingList", SqlDbType.Bit)
    cmd.Parameters.Add("@OrderItemNote", SqlDbType.NVarChar)
    cmd.Parameters.Add("@OrderDetailsID", SqlDbType.Int)
    cmd.Parameters.Add("@OrderItemPickInfo", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrderItemCost", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrderItemStatusCode", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrderItemReady", SqlDbType.Bit)
    cmd.Parameters.Add("@OrderItemIsProduced", SqlDbType.Bit)
    cmd.Parameters.Add("@OrdersDetailMinBBD", SqlDbType.DateTime)
    cmd.Parameters.Add("@OrdersDetailMaxBBD", SqlDbType.DateTime)
    cmd.Parameters.Add("@OrdersDetailBatchNo", SqlDbType.NVarChar)
    cmd.Parameters.Add("@OrdersDetailLock", SqlDbType.Bit)
    cmd.Parameters.Add("@OrdersDetailLockDate", SqlDbType.DateTime)
    cmd.Parameters.Add("@OrdersDetailLockMachine", SqlDbType.NVarChar)
    cmd.Parameters.Add("@OrdersDetailLevelUpdated", SqlDbType.Bit)
    cmd.Parameters.Add("@OrdersDetailCartonCount", SqlDbType.Int)
    cmd.Parameters.Add("@OrdersDetailCartonPicked", SqlDbType.Int)
    cmd.Parameters.Add("@OrdersDetailOnlineLineID", SqlDbType.BigInt)
    cmd.Parameters.Add("@OrdersDetailLotNo", SqlDbType.NVarChar)
    cmd.Parameters.Add("@OrdersDetailQtyPicked", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrdersDetailWgtPicked", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrdersDetailNotePicked", SqlDbType.NVarChar)
    cmd.Parameters.Add("@OrderDetailMarkProduction", SqlDbType.Bit)
    cmd.Parameters.Add("@OrderDetailPackageSize", SqlDbType.Decimal)
    cmd.Parameters.Add("@ItemQuantityOriginal", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrdersDetailEANCode", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrdersDetailUnitPerLayer", SqlDbType.Int)
    cmd.Parameters.Add("@OrdersDetailLayerPerPallet", SqlDbType.Int)
    cmd.Parameters.Add("@OrdersDetailItemRefNo", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrdersDetailItemVendorRefNo", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrdersDetailUOM", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrdersDetailConsumerUnit", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrderItemPieces", SqlDbType.Int)
    cmd.Parameters.Add("@OrdersDetailLockBy", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrdersDetailProductTax", SqlDbType.Bit)
    cmd.Parameters.Add("@ExternalOrderLineID", SqlDbType.VarChar)
    Return cmd
  End Function

  ''' <summary>
  ''' Builds a single-row UPDATE keyed on the OrderID and ProductID pair. These two columns appear
  ''' only in the WHERE clause, so this command cannot move a line to another order or product.
  ''' OrderDetailsID is an ordinary SET column. When no row has the key, nothing changes, and
  ''' ExecuteNonQuery reports 0 rows.
  ''' </summary>
  Private Shared Function CreateUpdate(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strSql As String = _
      "UPDATE [OrdersDetails]" & vbNewLine & _
      "SET " & _
        "[OrderItemType] = @OrderItemType, " & _
        "[ItemUnitPrice] = @ItemUnitPrice, " & _
        "[ItemQuantity] = @ItemQuantity, " & _
        "[OrderItemWeight] = @OrderItemWeight, " & _
        "[OrderItemQuantity] = @OrderItemQuantity, " & _
        "[ProductPick] = @ProductPick, " & _
        "[PriceChangeReason] = @PriceChangeReason, " & _
        "[OrderItemWeightBased] = @OrderItemWeightBased, " & _
        "[InPickingList] = @InPickingList, " & _
        "[OrderItemNote] = @OrderItemNote, " & _
        "[OrderDetailsID] = @OrderDetailsID, " & _
        "[OrderItemPickInfo] = @OrderItemPickInfo, " & _
        "[OrderItemCost] = @OrderItemCost, " & _
        "[OrderItemStatusCode] = @OrderItemStatusCode, " & _
        "[OrderItemReady] = @OrderItemReady, " & _
        "[OrderItemIsProduced] = @OrderItemIsProduced, " & _
        "[OrdersDetailMinBBD] = @OrdersDetailMinBBD, " & _
        "[OrdersDetailMaxBBD] = @OrdersDetailMaxBBD, " & _
        "[OrdersDetailBatchNo] = @OrdersDetailBatchNo, " & _
        "[OrdersDetailLock] = @OrdersDetailLock, " & _
        "[OrdersDetailLockDate] = @OrdersDetailLockDate, " & _
        "[OrdersDetailLockMachine] = @OrdersDetailLockMachine, " & _
        "[OrdersDetailLevelUpdated] = @OrdersDetailLevelUpdated, " & _
        "[OrdersDetailCartonCount] = @OrdersDetailCartonCount, " & _
        "[OrdersDetailCartonPicked] = @OrdersDetailCartonPicked, " & _
        "[OrdersDetailOnlineLineID] = @OrdersDetailOnlineLineID, " & _
        "[OrdersDetailLotNo] = @OrdersDetailLotNo, " & _
        "[OrdersDetailQtyPicked] = @OrdersDetailQtyPicked, " & _
        "[OrdersDetailWgtPicked] = @OrdersDetailWgtPicked, " & _
        "[OrdersDetailNotePicked] = @OrdersDetailNotePicked, " & _
        "[OrderDetailMarkProduction] = @OrderDetailMarkProduction, " & _
        "[OrderDetailPackageSize] = @OrderDetailPackageSize, " & _
        "[ItemQuantityOriginal] = @ItemQuantityOriginal, " & _
        "[OrdersDetailEANCode] = @OrdersDetailEANCode, " & _
        "[OrdersDetailUnitPerLayer] = @OrdersDetailUnitPerLayer, " & _
        "[OrdersDetailLayerPerPallet] = @OrdersDetailLayerPerPallet, " & _
        "[OrdersDetailItemRefNo] = @OrdersDetailItemRefNo, " & _
        "[OrdersDetailItemVendorRefNo] = @OrdersDetailItemVendorRefNo, " & _
        "[OrdersDetailUOM] = @OrdersDetailUOM, " & _
        "[OrdersDetailConsumerUnit] = @OrdersDetailConsumerUnit, " & _
        "[OrderItemPieces] = @OrderItemPieces, " & _
        "[OrdersDetailLockBy] = @OrdersDetailLockBy, " & _
        "[OrdersDetailProductTax] = @OrdersDetailProductTax, " & _
        "[ExternalOrderLineID] = @ExternalOrderLineID" & vbNewLine & _
      "WHERE ([OrderID] = @OrderID) AND ([ProductID] = @ProductID)"

    Dim cmd As New SqlCommand(strSql, scConnection, stTransaction) With {
      .CommandTimeout = SQLTIMEOUT
    }
    ' The parameter set is identical to the insert's, and @OrderID and @ProductID feed only the
    ' WHERE clause. As with the insert, every parameter needs a value or DBNull.Value before
    ' execution.
    cmd.Parameters.Add("@OrderID", SqlDbType.Int)
    cmd.Parameters.Add("@ProductID", SqlDbType.Int)
    cmd.Parameters.Add("@OrderItemType", SqlDbType.VarChar)
    cmd.Parameters.Add("@ItemUnitPrice", SqlDbType.SmallMoney)
    cmd.Parameters.Add("@ItemQuantity", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrderItemWeight", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrderItemQuantity", SqlDbType.Decimal)
    cmd.Parameters.Add("@ProductPick", SqlDbType.Bit)
    cmd.Parameters.Add("@PriceChangeReason", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrderItemWeightBased", SqlDbType.Bit)
    cmd.Parameters.Add("@InPickingList", SqlDbType.Bit)
    cmd.Parameters.Add("@OrderItemNote", SqlDbType.NVarChar)
    cmd.Parameters.Add("@OrderDetailsID", SqlDbType.Int)
    cmd.Parameters.Add("@OrderItemPickInfo", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrderItemCost", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrderItemStatusCode", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrderItemReady", SqlDbType.Bit)
    cmd.Parameters.Add("@OrderItemIsProduced", SqlDbType.Bit)
    cmd.Parameters.Add("@OrdersDetailMinBBD", SqlDbType.DateTime)
    cmd.Parameters.Add("@OrdersDetailMaxBBD", SqlDbType.DateTime)
    cmd.Parameters.Add("@OrdersDetailBatchNo", SqlDbType.NVarChar)
    cmd.Parameters.Add("@OrdersDetailLock", SqlDbType.Bit)
    cmd.Parameters.Add("@OrdersDetailLockDate", SqlDbType.DateTime)
    cmd.Parameters.Add("@OrdersDetailLockMachine", SqlDbType.NVarChar)
    cmd.Parameters.Add("@OrdersDetailLevelUpdated", SqlDbType.Bit)
    cmd.Parameters.Add("@OrdersDetailCartonCount", SqlDbType.Int)
    cmd.Parameters.Add("@OrdersDetailCartonPicked", SqlDbType.Int)
    cmd.Parameters.Add("@OrdersDetailOnlineLineID", SqlDbType.BigInt)
    cmd.Parameters.Add("@OrdersDetailLotNo", SqlDbType.NVarChar)
    cmd.Parameters.Add("@OrdersDetailQtyPicked", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrdersDetailWgtPicked", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrdersDetailNotePicked", SqlDbType.NVarChar)
    cmd.Parameters.Add("@OrderDetailMarkProduction", SqlDbType.Bit)
    cmd.Parameters.Add("@OrderDetailPackageSize", SqlDbType.Decimal)
    cmd.Parameters.Add("@ItemQuantityOriginal", SqlDbType.Decimal)
    cmd.Parameters.Add("@OrdersDetailEANCode", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrdersDetailUnitPerLayer", SqlDbType.Int)
    cmd.Parameters.Add("@OrdersDetailLayerPerPallet", SqlDbType.Int)
    cmd.Parameters.Add("@OrdersDetailItemRefNo", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrdersDetailItemVendorRefNo", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrdersDetailUOM", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrdersDetailConsumerUnit", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrderItemPieces", SqlDbType.Int)
    cmd.Parameters.Add("@OrdersDetailLockBy", SqlDbType.VarChar)
    cmd.Parameters.Add("@OrdersDetailProductTax", SqlDbType.Bit)
    cmd.Parameters.Add("@ExternalOrderLineID", SqlDbType.VarChar)
    Return cmd
  End Function

  ''' <summary>
  ''' Deletes the single row with the given OrderID and ProductID pair, the same key the update
  ''' uses. Only the two key parameters need values.
  ''' </summary>
  Private Shared Function CreateDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strSql As String = _
      "DELETE FROM [OrdersDetails]" & vbNewLine & _
      "WHERE ([OrderID] = @OrderID) AND ([ProductID] = @ProductID)"

    Dim cmd As New SqlCommand(strSql, scConnection, stTransaction) With {
      .CommandTimeout = SQLTIMEOUT
    }
    cmd.Parameters.Add("@OrderID", SqlDbType.Int)
    cmd.Parameters.Add("@ProductID", SqlDbType.Int)
    Return cmd
  End Function

  ''' <summary>
  ''' Builds one MERGE that synchronises OrdersDetails with the #Source temporary table, which must
  ''' hold all the listed columns plus [__RecordIndex__]. The three flags choose which WHEN branches
  ''' are emitted. At least one flag must be True, because a MERGE with no WHEN clause is not valid
  ''' T-SQL. The result set returned by the batch reports, for each affected row, the action taken
  ''' and the source row index.
  ''' </summary>
  Private Shared Function CreateBulkMerge(blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, _
    astrPartitionFields As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand

    ' The @Output table variable collects one row per affected target row, holding the action name
    ' and the caller's row index from #Source, and the final SELECT returns it. Rows are matched
    ' on OrderID and ProductID, with NULL treated as equal to NULL, unlike a plain = comparison.
    Dim strSql As String = _
      "DECLARE @Output TABLE([__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbNewLine & _
      "MERGE INTO [OrdersDetails] AS d" & vbNewLine & _
      "USING [#Source] AS s" & vbNewLine & _
      "ON (((d.[OrderID] IS NOT NULL AND s.[OrderID] IS NOT NULL AND d.[OrderID] = s.[OrderID]) OR (d.[OrderID] IS NULL AND s.[OrderID] IS NULL))) AND (((d.[ProductID] IS NOT NULL AND s.[ProductID] IS NOT NULL AND d.[ProductID] = s.[ProductID]) OR (d.[ProductID] IS NULL AND s.[ProductID] IS NULL)))" & _
      vbNewLine

    ' Partition fields narrow the match with plain equality. For example, {"OrderID"} appends AND
    ' (d.[OrderID] = s.[OrderID]). Because this comparison is a plain =, a NULL partition value
    ' never matches, and such a source row falls into the insert branch instead.
    If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
      strSql += "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) _
        "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray()) & ")" & vbNewLine
    End If

    ' Source rows with no matching target row are inserted with every column copied from #Source,
    ' keys included.
    If blnInsert Then
      strSql += "WHEN NOT MATCHED BY TARGET" & vbNewLine
      strSql += "    THEN INSERT (" & _
        "[OrderID], " & _
        "[ProductID], " & _
        "[OrderItemType], " & _
        "[ItemUnitPrice], " & _
        "[ItemQuantity], " & _
        "[OrderItemWeight], " & _
        "[OrderItemQuantity], " & _
        "[ProductPick], " & _
        "[PriceChangeReason], " & _
        "[OrderItemWeightBased], " & _
        "[InPickingList], " & _
        "[OrderItemNote], " & _
        "[OrderDetailsID], " & _
        "[OrderItemPickInfo], " & _
        "[OrderItemCost], " & _
        "[OrderItemStatusCode], " & _
        "[OrderItemReady], " & _
        "[OrderItemIsProduced], " & _
        "[OrdersDetailMinBBD], " & _
        "[OrdersDetailMaxBBD], " & _
        "[OrdersDetailBatchNo], " & _
        "[OrdersDetailLock], " & _
        "[OrdersDetailLockDate], " & _
        "[OrdersDetailLockMachine], " & _
        "[OrdersDetailLevelUpdated], " & _
        "[OrdersDetailCartonCount], " & _
        "[OrdersDetailCartonPicked], " & _
        "[OrdersDetailOnlineLineID], " & _
        "[OrdersDetailLotNo], " & _
        "[OrdersDetailQtyPicked], " & _
        "[OrdersDetailWgtPicked], " & _
        "[OrdersDetailNotePicked], " & _
        "[OrderDetailMarkProduction], " & _
        "[OrderDetailPackageSize], " & _
        "[ItemQuantityOriginal], " & _
        "[OrdersDetailEANCode], " & _
        "[OrdersDetailUnitPerLayer], " & _
        "[OrdersDetailLayerPerPallet], " & _
        "[OrdersDetailItemRefNo], " & _
        "[OrdersDetailItemVendorRefNo], " & _
        "[OrdersDetailUOM], " & _
        "[OrdersDetailConsumerUnit], " & _
        "[OrderItemPieces], " & _
        "[OrdersDetailLockBy], " & _
        "[OrdersDetailProductTax], " & _
        "[ExternalOrderLineID]" & _
      ")" & vbNewLine
      strSql += "    VALUES (" & _
        "s.[OrderID], " & _
        "s.[ProductID], " & _
        "s.[OrderItemType], " & _
        "s.[ItemUnitPrice], " & _
        "s.[ItemQuantity], " & _
        "s.[OrderItemWeight], " & _
        "s.[OrderItemQuantity], " & _
        "s.[ProductPick], " & _
        "s.[PriceChangeReason], " & _
        "s.[OrderItemWeightBased], " & _
        "s.[InPickingList], " & _
        "s.[OrderItemNote], " & _
        "s.[OrderDetailsID], " & _
        "s.[OrderItemPickInfo], " & _
        "s.[OrderItemCost], " & _
        "s.[OrderItemStatusCode], " & _
        "s.[OrderItemReady], " & _
        "s.[OrderItemIsProduced], " & _
        "s.[OrdersDetailMinBBD], " & _
        "s.[OrdersDetailMaxBBD], " & _
        "s.[OrdersDetailBatchNo], " & _
        "s.[OrdersDetailLock], " & _
        "s.[OrdersDetailLockDate], " & _
        "s.[OrdersDetailLockMachine], " & _
        "s.[OrdersDetailLevelUpdated], " & _
        "s.[OrdersDetailCartonCount], " & _
        "s.[OrdersDetailCartonPicked], " & _
        "s.[OrdersDetailOnlineLineID], " & _
        "s.[OrdersDetailLotNo], " & _
        "s.[OrdersDetailQtyPicked], " & _
        "s.[OrdersDetailWgtPicked], " & _
        "s.[OrdersDetailNotePicked], " & _
        "s.[OrderDetailMarkProduction], " & _
        "s.[OrderDetailPackageSize], " & _
        "s.[ItemQuantityOriginal], " & _
        "s.[OrdersDetailEANCode], " & _
        "s.[OrdersDetailUnitPerLayer], " & _
        "s.[OrdersDetailLayerPerPallet], " & _
        "s.[OrdersDetailItemRefNo], " & _
        "s.[OrdersDetailItemVendorRefNo], " & _
        "s.[OrdersDetailUOM], " & _
        "s.[OrdersDetailConsumerUnit], " & _
        "s.[OrderItemPieces], " & _
        "s.[OrdersDetailLockBy], " & _
        "s.[OrdersDetailProductTax], " & _
        "s.[ExternalOrderLineID]" & _
      ")" & vbNewLine
    End If

    ' Deletes target rows that have no source row. With partition fields, only target rows whose
    ' partition column equals a parameter named @ followed by the raw field name are deleted. For
    ' example, "OrderID" yields WHEN NOT MATCHED BY SOURCE AND (d.[OrderID] = @OrderID). This
    ' builder adds no parameters, so the caller must add each one. Without partition fields, every
    ' OrdersDetails row that is missing from #Source is deleted.
    If blnDelete Then
      If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
        strSql += "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", _
          astrPartitionFields.Select(Function(strField) _
          "d." & EscapeSqlName(strField) & " = @" & strField).ToArray()) & ")" & vbNewLine
      Else
        strSql += "WHEN NOT MATCHED BY SOURCE" & vbNewLine
      End If
      strSql += "    THEN DELETE" & vbNewLine
    End If

    ' Only matched rows whose modified-flag column equals 1 are updated, so unchanged source rows
    ' leave the target alone. The flag column name has no d. or s. prefix, so it must exist in
    ' only one of the two tables; otherwise SQL Server reports an ambiguous column. The key
    ' columns are left out of the SET list because they are the match condition.
    If blnUpdate Then
      strSql += "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbNewLine
      strSql += "    THEN UPDATE SET " & _
        "d.[OrderItemType] = s.[OrderItemType], " & _
        "d.[ItemUnitPrice] = s.[ItemUnitPrice], " & _
        "d.[ItemQuantity] = s.[ItemQuantity], " & _
        "d.[OrderItemWeight] = s.[OrderItemWeight], " & _
        "d.[OrderItemQuantity] = s.[OrderItemQuantity], " & _
        "d.[ProductPick] = s.[ProductPick], " & _
        "d.[PriceChangeReason] = s.[PriceChangeReason], " & _
        "d.[OrderItemWeightBased] = s.[OrderItemWeightBased], " & _
        "d.[InPickingList] = s.[InPickingList], " & _
        "d.[OrderItemNote] = s.[OrderItemNote], " & _
        "d.[OrderDetailsID] = s.[OrderDetailsID], " & _
        "d.[OrderItemPickInfo] = s.[OrderItemPickInfo], " & _
        "d.[OrderItemCost] = s.[OrderItemCost], " & _
        "d.[OrderItemStatusCode] = s.[OrderItemStatusCode], " & _
        "d.[OrderItemReady] = s.[OrderItemReady], " & _
        "d.[OrderItemIsProduced] = s.[OrderItemIsProduced], " & _
        "d.[OrdersDetailMinBBD] = s.[OrdersDetailMinBBD], " & _
        "d.[OrdersDetailMaxBBD] = s.[OrdersDetailMaxBBD], " & _
        "d.[OrdersDetailBatchNo] = s.[OrdersDetailBatchNo], " & _
        "d.[OrdersDetailLock] = s.[OrdersDetailLock], " & _
        "d.[OrdersDetailLockDate] = s.[OrdersDetailLockDate], " & _
        "d.[OrdersDetailLockMachine] = s.[OrdersDetailLockMachine], " & _
        "d.[OrdersDetailLevelUpdated] = s.[OrdersDetailLevelUpdated], " & _
        "d.[OrdersDetailCartonCount] = s.[OrdersDetailCartonCount], " & _
        "d.[OrdersDetailCartonPicked] = s.[OrdersDetailCartonPicked], " & _
        "d.[OrdersDetailOnlineLineID] = s.[OrdersDetailOnlineLineID], " & _
        "d.[OrdersDetailLotNo] = s.[OrdersDetailLotNo], " & _
        "d.[OrdersDetailQtyPicked] = s.[OrdersDetailQtyPicked], " & _
        "d.[OrdersDetailWgtPicked] = s.[OrdersDetailWgtPicked], " & _
        "d.[OrdersDetailNotePicked] = s.[OrdersDetailNotePicked], " & _
        "d.[OrderDetailMarkProduction] = s.[OrderDetailMarkProduction], " & _
        "d.[OrderDetailPackageSize] = s.[OrderDetailPackageSize], " & _
        "d.[ItemQuantityOriginal] = s.[ItemQuantityOriginal], " & _
        "d.[OrdersDetailEANCode] = s.[OrdersDetailEANCode], " & _
        "d.[OrdersDetailUnitPerLayer] = s.[OrdersDetailUnitPerLayer], " & _
        "d.[OrdersDetailLayerPerPallet] = s.[OrdersDetailLayerPerPallet], " & _
        "d.[OrdersDetailItemRefNo] = s.[OrdersDetailItemRefNo], " & _
        "d.[OrdersDetailItemVendorRefNo] = s.[OrdersDetailItemVendorRefNo], " & _
        "d.[OrdersDetailUOM] = s.[OrdersDetailUOM], " & _
        "d.[OrdersDetailConsumerUnit] = s.[OrdersDetailConsumerUnit], " & _
        "d.[OrderItemPieces] = s.[OrderItemPieces], " & _
        "d.[OrdersDetailLockBy] = s.[OrdersDetailLockBy], " & _
        "d.[OrdersDetailProductTax] = s.[OrdersDetailProductTax], " & _
        "d.[ExternalOrderLineID] = s.[ExternalOrderLineID]" & vbNewLine
    End If

    ' $action yields INSERT, UPDATE or DELETE. For deleted rows there is no source row, so
    ' s.[__RecordIndex__] is NULL in the output. The caller reads this SELECT to map each change
    ' back to its input record.
    strSql += "OUTPUT $action, s.[__RecordIndex__] INTO @Output;" & vbNewLine
    strSql += "SELECT * FROM @Output"

    ' No parameters are attached here. The @ partition parameters of the delete branch, if any,
    ' must be added before execution.
    Return New SqlCommand(strSql, scConnection, stTransaction) With {
      .CommandTimeout = SQLTIMEOUT
    }
  End Function

  ''' <summary>
  ''' Deletes every OrdersDetails row whose OrderID and ProductID pair appears in #Source, using the
  ''' same NULL-equals-NULL key match as the merge. The temporary table must exist on this
  ''' connection.
  ''' </summary>
  Private Shared Function CreateBulkDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strSql As String = _
      "DELETE d" & vbNewLine & _
      "FROM [OrdersDetails] d" & vbNewLine & _
      "INNER JOIN [#Source] s ON (((d.[OrderID] IS NOT NULL AND s.[OrderID] IS NOT NULL AND d.[OrderID] = s.[OrderID]) OR (d.[OrderID] IS NULL AND s.[OrderID] IS NULL))) AND (((d.[ProductID] IS NOT NULL AND s.[ProductID] IS NOT NULL AND d.[ProductID] = s.[ProductID]) OR (d.[ProductID] IS NULL AND s.[ProductID] IS NULL)))"

    Return New SqlCommand(strSql, scConnection, stTransaction) With {
      .CommandTimeout = SQLTIMEOUT
    }
  End Function

  ''' <summary>
  ''' Wraps a name in square brackets and doubles any closing bracket, so "a]b" becomes "[a]]b]" and
  ''' cannot end the identifier early. A Nothing name throws before anything is built.
  ''' </summary>
  Private Shared Function EscapeSqlName(strName As String) As String
    Return "[" & strName.Replace("]", "]]") & "]"
  End Function

  ''' <summary>
  ''' Loads a collection of OrdersDetail objects from the database by OrderID index.
  ''' </summary>
  ''' <param name="intOrderID">The OrderID value used to load the object.</param>
  ''' <param name="scConnection">The database connection to be used.</param>
  ''' <param name="stTransaction">The database transaction to be used.</param>
  ''' <returns>The loaded object list.</returns>
  Public Shared Function LoadByOrderID( _
    intOrderID As Integer, _
    scConnection As SqlConnection, _
    Optional stTransaction As SqlTransaction = Nothing) As List(Of DbSmsOrderDetail)

    ' Filters on the order ID through a typed Int parameter and sorts by OrderDetailsID ascending,
    ' so lines come back in a stable order. The Using block disposes the command once the list is
    ' returned.
    Using cmdExec As SqlCommand = CreateSelect( _
      New String() {"[OrderID] = @OrderID"}, _
      New SqlParameter() { _
        CreateParam("@OrderID", SqlDbType.Int, intOrderID) _
      }, _
      New String() {"[OrderDetailsID] ASC"}, _
      scConnection, stTransaction)
      Return LoadFromCommandList(cmdExec)
    End Using
  End Function

  ''' <summary>
  ''' Async twin of LoadByOrderID: the order's lines by OrderDetailsID ascending.
  ''' </summary>
  Public Shared Async Function LoadByOrderIDAsync( _
    intOrderID As Integer, _
    scConnection As SqlConnection, _
    Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsOrderDetail))

    ' Builds the same command as the synchronous version. Because the Await sits inside the Using
    ' block, the command is disposed only after the asynchronous load has finished.
    Using cmdExec As SqlCommand = CreateSelect( _
      New String() {"[OrderID] = @OrderID"}, _
      New SqlParameter() { _
        CreateParam("@OrderID", SqlDbType.Int, intOrderID) _
      }, _
      New String() {"[OrderDetailsID] ASC"}, _
      scConnection, stTransaction)
      Return Await LoadFromCommandListAsync(cmdExec)
    End Using
  End Function

#End Region

#Region "Ordinals Structure"

  ''' <summary>
  ''' Provides column names and column ordinal positions for the OrdersDetail object. 
  ''' The ordinals can be used to load an object from a DbDataReader using its GetXXX methods.
  ''' </summary>
  Partial Public NotInheritable Class Ordinals

    ''' <summary>
    ''' Each field holds the position of one column in a data reader's row. The declaration order
    ''' mirrors the SELECT column list, field for field.
    ''' </summary>
    Public FieldOrderID As Integer
    Public FieldProductID As Integer
    Public FieldOrderItemType As Integer
    Public FieldItemUnitPrice As Integer
    Public FieldItemQuantity As Integer
    Public FieldOrderItemWeight As Integer
    Public FieldOrderItemQuantity As Integer
    Public FieldProductPick As Integer
    Public FieldPriceChangeReason As Integer
    Public FieldOrderItemWeightBased As Integer
    Public FieldInPickingList As Integer
    Public FieldOrderItemNote As Integer
    Public FieldOrderDetailsID As Integer
    Public FieldOrderItemPickInfo As Integer
    Public FieldOrderItemCost As Integer
    Public FieldOrderItemStatusCode As Integer
    Public FieldOrderItemReady As Integer
    Public FieldOrderItemIsProduced As Integer
    Public FieldOrdersDetailMinBBD As Integer
    Public FieldOrdersDetailMaxBBD As Integer
    Public FieldOrdersDetailBatchNo As Integer
    Public FieldOrdersDetailLock As Integer
    Public FieldOrdersDetailLockDate As Integer
    Public FieldOrdersDetailLockMachine As Integer
    Public FieldOrdersDetailLevelUpdated As Integer
    Public FieldOrdersDetailCartonCount As Integer
    Public FieldOrdersDetailCartonPicked As Integer
    Public FieldOrdersDetailOnlineLineID As Integer
    Public FieldOrdersDetailLotNo As Integer
    Public FieldOrdersDetailQtyPicked As Integer
    Public FieldOrdersDetailWgtPicked As Integer
    Public FieldOrdersDetailNotePicked As Integer
    Public FieldOrderDetailMarkProduction As Integer
    Public FieldOrderDetailPackageSize As Integer
    Public FieldItemQuantityOriginal As Integer
    Public FieldOrdersDetailEANCode As Integer
    Public FieldOrdersDetailUnitPerLayer As Integer
    Public FieldOrdersDetailLayerPerPallet As Integer
    Public FieldOrdersDetailItemRefNo As Integer
    Public FieldOrdersDetailItemVendorRefNo As Integer
    Public FieldOrdersDetailUOM As Integer
    Public FieldOrdersDetailConsumerUnit As Integer
    Public FieldOrderItemPieces As Integer
    Public FieldOrdersDetailLockBy As Integer
    Public FieldOrdersDetailProductTax As Integer
    Public FieldExternalOrderLineID As Integer

  End Class

#End Region

#Region "Convert to Order Item"

  ''' <summary>
  ''' Converts the database order detail object into an order item <see cref="Data.SMSOrderItem"/>.
  ''' </summary>
  ''' <param name="intSpotlessLineNum">The line number to be assigned to the order item.</param>
  ''' <returns>The order item.</returns>
  Public Function ToSmsOrderItem(intAccuracyDigits As Integer?, intSpotlessLineNum As Integer, strProductCode As String, _
   strProductDescription As String, blnTaxable As Boolean?) As Data.SMSOrderItem
    ' The product ID comes from this row, but the product code and description come from the
    ' caller, because this table's columns include neither.
    Dim objOrderItem As New Data.SMSOrderItem With {
      .ProductID = Me.ProductID,
      .ProductCode = strProductCode
    }
    objOrderItem.SetProductDescription(strProductDescription)

    objOrderItem.ItemType = Me.OrderItemType
    ' Reading .Value requires ItemQuantity to be set. A row with no quantity makes the conversion
    ' fail here instead of producing an item with an empty quantity.
    objOrderItem.Qty = Me.ItemQuantity.Value
    objOrderItem.ItemNotes = Me.OrderItemNote
    objOrderItem.PriceExTax = Me.ItemUnitPrice

    ' The line number comes from the argument, not from any stored column, so the caller decides
    ' the numbering, for example by position in the loaded list.
    objOrderItem.SpotlessLineNum = intSpotlessLineNum

    objOrderItem.HasBeenPicked = Me.ProductPick
    ' Picked values map from OrderItemQuantity and OrderItemWeight, not from the
    ' OrdersDetailQtyPicked or OrdersDetailWgtPicked columns, which this conversion does not copy.
    objOrderItem.PickedCount = Me.OrderItemQuantity
    objOrderItem.PickedWeight = Me.OrderItemWeight
    objOrderItem.PriceChangeReason = Me.PriceChangeReason

    objOrderItem.OrderDetailsID = Me.OrderDetailsID
    objOrderItem.WeightBased = Me.OrderItemWeightBased
    ' Accuracy digits and taxability are passed through from the caller unchanged, including
    ' Nothing. Only the fields assigned in this method reach the item, so lock, batch, carton and
    ' status columns are dropped.
    objOrderItem.AccuracyDigits = intAccuracyDigits
    objOrderItem.Taxable = blnTaxable

    Return objOrderItem
  End Function

#End Region

End Class

' Loads, counts, saves and deletes order detail rows asynchronously through SqlClient, as one part
' of a partial class. Each factory method asks CreateCount or CreateSelect for a command and
' passes it to a shared loader helper. The Using block disposes the command only after the awaited
' call finishes. SaveAsync uses the instance's new and dirty flags to choose between insert,
' update or doing nothing, then clears the flags. DeleteAsync runs only for objects that are not
' new. Ordinals maps reader column names to positions so that rows can be read by index.
Imports System.Data.SqlClient

Partial Friend Class DbSmsOrderDetail

#Region "Class Data Members"
    ''' <summary>
    ''' Holds per-category row counts; Total is computed once in the constructor, so New(2, 3, 1)
    ''' gives Total 6, but assigning the public fields later does not recompute it.
    ''' </summary>
    Public Structure Changes
        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer
        Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
            Total = intInserted + intUpdated + intDeleted
            Inserted = intInserted
            Updated = intUpdated
            Deleted = intDeleted
        End Sub
    End Structure
#End Region

#Region "Ordinals of fields"
    ' This class looks up the ordinal of each field at runtime.
    ' It assumes that the fields in the reader have the exact
    ' same names as the class's fields (casing may be different).
    Partial Public NotInheritable Class Ordinals

        ''' <summary>
        ''' Lower-cases every reader column name, then finds each expected name with IndexOf. A
        ''' column the reader lacks gives -1, and for duplicate names the first occurrence wins. The
        ''' prefix is prepended but not lower-cased, so it has to be passed in lower case to match
        ''' anything; with prefix "od_" the lookup for OrderID is "od_orderid".
        ''' </summary>
        Public Sub New(drReader As SqlDataReader, Optional strFieldPrefix As String = Nothing)
            Dim lstColumns As New List(Of String)

            ' Lookup the ordinal of each column and save it.
            For intIndex As Integer = 0 To drReader.FieldCount - 1
                ' Lower-casing here is what makes the match case-insensitive, since the literals
                ' below are all lower case.
                lstColumns.Add(drReader.GetName(intIndex).ToLower)
            Next
            ' A Nothing prefix is turned into an empty string, so the plain column names are
            ' searched.
            FieldOrderID = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderid")
            FieldProductID = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "productid")
            FieldOrderItemType = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitemtype")
            FieldItemUnitPrice = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "itemunitprice")
            FieldItemQuantity = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "itemquantity")
            FieldOrderItemWeight = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitemweight")
            FieldOrderItemQuantity = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitemquantity")
            FieldProductPick = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "productpick")
            FieldPriceChangeReason = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "pricechangereason")
            FieldOrderItemWeightBased = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitemweightbased")
            FieldInPickingList = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "inpickinglist")
            FieldOrderItemNote = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitemnote")
            FieldOrderDetailsID = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderdetailsid")
            FieldOrderItemPickInfo = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitempickinfo")
            FieldOrderItemCost = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitemcost")
            FieldOrderItemStatusCode = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitemstatuscode")
            FieldOrderItemReady = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitemready")
            FieldOrderItemIsProduced = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitemisproduced")
            FieldOrdersDetailMinBBD = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailminbbd")
            FieldOrdersDetailMaxBBD = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailmaxbbd")
            FieldOrdersDetailBatchNo = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailbatchno")
            FieldOrdersDetailLock = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetaillock")
            FieldOrdersDetailLockDate = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetaillockdate")
            FieldOrdersDetailLockMachine = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetaillockmachine")
            FieldOrdersDetailLevelUpdated = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetaillevelupdated")
            FieldOrdersDetailCartonCount = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailcartoncount")
            FieldOrdersDetailCartonPicked = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailcartonpicked")
            FieldOrdersDetailOnlineLineID = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailonlinelineid")
            FieldOrdersDetailLotNo = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetaillotno")
            FieldOrdersDetailQtyPicked = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailqtypicked")
            FieldOrdersDetailWgtPicked = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailwgtpicked")
            FieldOrdersDetailNotePicked = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailnotepicked")
            FieldOrderDetailMarkProduction = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderdetailmarkproduction")
            FieldOrderDetailPackageSize = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderdetailpackagesize")
            FieldItemQuantityOriginal = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "itemquantityoriginal")
            FieldOrdersDetailEANCode = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetaileancode")
            FieldOrdersDetailUnitPerLayer = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailunitperlayer")
            FieldOrdersDetailLayerPerPallet = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetaillayerperpallet")
            FieldOrdersDetailItemRefNo = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailitemrefno")
            FieldOrdersDetailItemVendorRefNo = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailitemvendorrefno")
            FieldOrdersDetailUOM = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailuom")
            FieldOrdersDetailConsumerUnit = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailconsumerunit")
            FieldOrderItemPieces = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "orderitempieces")
            FieldOrdersDetailLockBy = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetaillockby")
            FieldOrdersDetailProductTax = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "ordersdetailproducttax")
            FieldExternalOrderLineID = lstColumns.IndexOf((If(strFieldPrefix, String.Empty)) & "externalorderlineid")
        End Sub
    End Class
#End Region

#Region "Factory Methods"
    ''' <summary>
    ''' Passing Nothing for both leading arguments means no condition, so the whole table is
    ''' counted; the scalar result is converted with CInt.
    ''' </summary>
    Public Shared Async Function GetCountAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CInt(Await LoadFromScalarAsync(scCommand))
        End Using
    End Function

    ''' <summary>
    ''' All three leading arguments are Nothing, so the select carries no condition and every row
    ''' goes into the returned list.
    ''' </summary>
    Public Shared Async Function LoadAllAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsOrderDetail))
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' The row is identified by the pair OrderID and ProductID, and both must match.
    ''' </summary>
    Public Shared Async Function LoadByIDAsync(intOrderID As Integer, intProductID As Integer, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsOrderDetail)
        ' Each condition string names a parameter that must match, by name, the one created
        ' alongside it. Both values are sent as SqlDbType.Int rather than being built into the SQL
        ' text.
        Using scCommand As SqlCommand = CreateSelect(New String() {"[OrderID] = @OrderID", "[ProductID] = @ProductID"}, New SqlParameter() {CreateParam("@OrderID", SqlDbType.Int, intOrderID), CreateParam("@ProductID", SqlDbType.Int, intProductID)}, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandAsync(scCommand)
        End Using
    End Function
#End Region

#Region "Save and Delete"
    ''' <summary>
    ''' A new object is inserted. An existing object is updated only when dirty. An existing object
    ''' that is not dirty causes no database call at all.
    ''' </summary>
    Public Async Function SaveAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
        If m_blnIsNew Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                ' Parameters are filled from the current field values right before execution, so
                ' changes made up to this point are included.
                SetParamsInsert(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
                ' Clearing the new flag makes any later save go through the update branch. The
                ' flags are reset only after ExecuteNonQueryAsync completes, so if it throws they
                ' stay set and a retry repeats the same operation.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                ' The affected row count is not examined, so an update that matches no row still
                ' clears the dirty flag.
                Await scCommand.ExecuteNonQueryAsync()
                ' Setting the new flag here has no effect, since this branch runs only when it is
                ' already False, but it keeps both branches leaving the same state.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Function

    Public Async Function DeleteAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
        ' A new object has no stored row yet, so no delete is issued for it.
        If Not m_blnIsNew Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                ' The new and dirty flags are left unchanged after the delete, so the object is
                ' still treated as existing. A later SaveAsync on it would issue an update if it
                ' is dirty, not an insert.
                Await scCommand.ExecuteNonQueryAsync()
            End Using
        End If
    End Function
#End Region

End Class

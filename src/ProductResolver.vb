' Checks each order item's product against two in-memory product lists, one loaded from an SMS
' database and one from a PCS database, and reports the lines that cannot be matched. The private
' constructor forces callers through Create or CreateAsync, which load both lists in full, PCS
' first, before any lookup; nothing here reloads them afterwards. ResolveProducts resolves each
' item in SMS by ID or code and writes the found ID, code, description and item type back onto the
' item. It then confirms the code exists in PCS. Failures are collected as SMSOrderFailedItem
' entries rather than thrown.
Imports System.Data.SqlClient
Imports Valtatia.SMSOrders.Data

Class ProductResolver

    Private m_lstSmsProducts As List(Of DbSmsProduct)
    Private m_lstPcsProducts As List(Of DbPcsProduct)

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Passes no transaction to either load; the four-argument overload is for reads that must run
    ''' inside open transactions.
    ''' </summary>
    Public Shared Function Create(scPcsConnection As SqlConnection,
                                   scSmsConnection As SqlConnection) As ProductResolver
        Dim prRetVal As New ProductResolver

        prRetVal.m_lstPcsProducts = DbPcsProduct.LoadAll(scPcsConnection, Nothing)
        prRetVal.m_lstSmsProducts = DbSmsProduct.LoadAll(scSmsConnection, Nothing)

        Return prRetVal

    End Function

    Public Shared Function Create(scPcsConnection As SqlConnection,
                                   stPcsTransaction As SqlTransaction,
                                   scSmsConnection As SqlConnection,
                                   stSmsTransaction As SqlTransaction) As ProductResolver
        Dim prRetVal As New ProductResolver

        prRetVal.m_lstPcsProducts = DbPcsProduct.LoadAll(scPcsConnection, stPcsTransaction)
        prRetVal.m_lstSmsProducts = DbSmsProduct.LoadAll(scSmsConnection, stSmsTransaction)

        Return prRetVal

    End Function

    ''' <summary>
    ''' Scans the whole list on each call, matching the code case-insensitively. The first pass
    ''' takes only active products, so an active product wins over an inactive one with the same
    ''' code. The second pass, skipped when blnIgnoreInactiveProducts is True, falls back to an
    ''' inactive match. Here True means inactive products are never returned, the opposite sense
    ''' from the ResolveProducts parameter of the same name.
    ''' </summary>
    Friend Function GetPcsProduct(strProductPLU As String, Optional blnIgnoreInactiveProducts As Boolean = False) As DbPcsProduct

        Dim ppRetVal As DbPcsProduct
        ppRetVal = m_lstPcsProducts.Where(Function(pp As DbPcsProduct) As Boolean
                                              Return String.Equals(pp.fldProductCode, strProductPLU, StringComparison.OrdinalIgnoreCase) AndAlso pp.fldProductActive = True
                                          End Function).FirstOrDefault
        If ppRetVal Is Nothing AndAlso blnIgnoreInactiveProducts = False Then
            ppRetVal = m_lstPcsProducts.Where(Function(pp As DbPcsProduct) As Boolean
                                                  Return String.Equals(pp.fldProductCode, strProductPLU, StringComparison.OrdinalIgnoreCase) AndAlso pp.fldProductActive = False
                                              End Function).FirstOrDefault
        End If

        Return ppRetVal

    End Function

    ''' <summary>
    ''' Same two-pass lookup by ID, except that SMS products carry an inactive flag where PCS
    ''' products carry an active flag, so the conditions are inverted.
    ''' </summary>
    Friend Function GetSmsProductByID(intSmsProductID As Integer, Optional blnIgnoreInactiveProducts As Boolean = False) As DbSmsProduct

        Dim spRetVal As DbSmsProduct
        spRetVal = m_lstSmsProducts.Where(
            Function(sp As DbSmsProduct) As Boolean
                Return sp.ProductID = intSmsProductID AndAlso sp.ProductInactive = False
            End Function).FirstOrDefault
        If spRetVal Is Nothing AndAlso blnIgnoreInactiveProducts = False Then
            spRetVal = m_lstSmsProducts.Where(
                Function(sp As DbSmsProduct) As Boolean
                    Return sp.ProductID = intSmsProductID AndAlso sp.ProductInactive = True
                End Function).FirstOrDefault
        End If

        Return spRetVal

    End Function

    ''' <summary>
    ''' Matches ProductPLUCode case-insensitively, so "abc" finds "ABC"; the same active-first,
    ''' inactive-fallback order applies.
    ''' </summary>
    Friend Function GetSmsProductByCode(strSmsProductCode As String, Optional blnIgnoreInactiveProducts As Boolean = False) As DbSmsProduct

        Dim spRetVal As DbSmsProduct = m_lstSmsProducts.Where(
            Function(sp As DbSmsProduct) As Boolean
                Return String.Equals(sp.ProductPLUCode, strSmsProductCode, StringComparison.OrdinalIgnoreCase) AndAlso sp.ProductInactive = False
            End Function).FirstOrDefault
        If spRetVal Is Nothing AndAlso blnIgnoreInactiveProducts = False Then
            spRetVal = m_lstSmsProducts.Where(
                Function(sp As DbSmsProduct) As Boolean
                    Return String.Equals(sp.ProductPLUCode, strSmsProductCode, StringComparison.OrdinalIgnoreCase) AndAlso sp.ProductInactive = True
                End Function).FirstOrDefault
        End If

        Return spRetVal

    End Function

    ''' <summary>
    ''' Returns an empty list when every item resolves, including when the order has no items. The
    ''' lookups are always called with False so that inactive products are found, and this method
    ''' then decides. With blnIgnoreInactiveProducts True an inactive product is accepted and the
    ''' item updated; with False it becomes a failure.
    ''' </summary>
    Public Function ResolveProducts(soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean) As List(Of SMSOrderFailedItem)

        Dim lstRetVal As New List(Of SMSOrderFailedItem)
        Dim spSmsProduct As DbSmsProduct = Nothing
        Dim ppPcsProduct As DbPcsProduct
        Dim strFailureReason As String

        For Each soiOrderItem As SMSOrderItem In soOrder.OrderItems

            ' Reset per item so a previous item's product or failure cannot leak into this one.
            strFailureReason = Nothing
            spSmsProduct = Nothing
            ' Only positive IDs count as supplied, so the default -1 and zero fall through to the
            ' code check.
            If soiOrderItem.ProductID > 0 Then
                spSmsProduct = GetSmsProductByID(soiOrderItem.ProductID, False)
                If spSmsProduct Is Nothing Then
                    If String.IsNullOrEmpty(soiOrderItem.ProductCode) = False Then
                        ' When the ID is unknown, the code is tried as a fallback; on success the
                        ' item's ID is replaced with the SMS ID.
                        spSmsProduct = GetSmsProductByCode(soiOrderItem.ProductCode, False)
                        If spSmsProduct Is Nothing Then
                            strFailureReason = "Neither ProductID " & soiOrderItem.ProductID & " nor ProductCode """ & soiOrderItem.ProductCode & """ were found in SMS"
                        ElseIf blnIgnoreInactiveProducts = False AndAlso spSmsProduct.ProductInactive = True Then
                            strFailureReason = "ProductID " & soiOrderItem.ProductID & " was not found in SMS, but ProductCode """ & soiOrderItem.ProductCode & """ was found, but is marked inactive"
                        Else
                            soiOrderItem.ProductID = spSmsProduct.ProductID
                            soiOrderItem.SetProductDescription(spSmsProduct.ProductDescription)
                        End If
                    Else
                        strFailureReason = "Product ID " & soiOrderItem.ProductID & " was not found in SMS"
                    End If
                ElseIf blnIgnoreInactiveProducts = False AndAlso spSmsProduct.ProductInactive = True Then
                    strFailureReason = "Product ID " & soiOrderItem.ProductID & " was found in SMS, but is marked inactive"
                Else
                    ' A found ID overwrites the item's code with the SMS PLU code, so the later
                    ' PCS check uses the SMS code, not the caller's. A match by code instead keeps
                    ' the caller's spelling, so "abc" stays "abc". It still matches in PCS because
                    ' that lookup is also case-insensitive.
                    soiOrderItem.ProductCode = spSmsProduct.ProductPLUCode
                    soiOrderItem.SetProductDescription(spSmsProduct.ProductDescription)
                End If
            ElseIf String.IsNullOrEmpty(soiOrderItem.ProductCode) = False Then
                spSmsProduct = GetSmsProductByCode(soiOrderItem.ProductCode, False)
                If spSmsProduct Is Nothing Then
                    strFailureReason = "ProductCode """ & soiOrderItem.ProductCode & """ was not found in SMS"
                ElseIf blnIgnoreInactiveProducts = False AndAlso spSmsProduct.ProductInactive = True Then
                    strFailureReason = "ProductCode """ & soiOrderItem.ProductCode & """ was found in SMS, but is marked inactive"
                Else
                    soiOrderItem.ProductID = spSmsProduct.ProductID
                    soiOrderItem.SetProductDescription(spSmsProduct.ProductDescription)
                End If
            Else
                strFailureReason = "Neither ProductID nor ProductCode were supplied"
            End If

            ' Runs even when a failure was recorded, so an inactive product still fills in an
            ' empty ItemType. An existing ItemType is never overwritten; new items start with an
            ' empty string, so they get filled.
            If String.IsNullOrEmpty(soiOrderItem.ItemType) AndAlso spSmsProduct IsNot Nothing Then
                soiOrderItem.ItemType = spSmsProduct.ProductTypeOrder
            End If

            ' PCS is checked only after SMS resolution succeeded, so each item gets at most one
            ' failure reason.
            If strFailureReason Is Nothing Then
                ppPcsProduct = GetPcsProduct(soiOrderItem.ProductCode, False)
                If ppPcsProduct Is Nothing Then
                    strFailureReason = "Product code """ & soiOrderItem.ProductCode & """ was not found in PCS"
                ElseIf blnIgnoreInactiveProducts = False AndAlso ppPcsProduct.fldProductActive = False Then
                    strFailureReason = "Product code """ & soiOrderItem.ProductCode & """ was found in PCS, but is marked inactive"
                End If
            End If

            If strFailureReason IsNot Nothing Then
                ' The failed entry wraps the same item instance, which may already have been
                ' partly updated above.
                lstRetVal.Add(New SMSOrderFailedItem(soiOrderItem, strFailureReason))
            End If
        Next soiOrderItem

        Return lstRetVal

    End Function

    ''' <summary>
    ''' The two loads are awaited one after the other, PCS then SMS, not concurrently.
    ''' </summary>
    Public Shared Async Function CreateAsync(scPcsConnection As SqlConnection,
                                             scSmsConnection As SqlConnection) As Task(Of ProductResolver)

        Dim prRetVal As New ProductResolver

        prRetVal.m_lstPcsProducts = Await DbPcsProduct.LoadAllAsync(scPcsConnection, Nothing)
        prRetVal.m_lstSmsProducts = Await DbSmsProduct.LoadAllAsync(scSmsConnection, Nothing)

        Return prRetVal

    End Function

    Public Shared Async Function CreateAsync(scPcsConnection As SqlConnection,
                                             stPcsTransaction As SqlTransaction,
                                             scSmsConnection As SqlConnection,
                                             stSmsTransaction As SqlTransaction) As Task(Of ProductResolver)

        Dim prRetVal As New ProductResolver

        prRetVal.m_lstPcsProducts = Await DbPcsProduct.LoadAllAsync(scPcsConnection, stPcsTransaction)
        prRetVal.m_lstSmsProducts = Await DbSmsProduct.LoadAllAsync(scSmsConnection, stSmsTransaction)

        Return prRetVal

    End Function

End Class

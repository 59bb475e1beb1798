' Imports one SMS order into the SMS database while reading prices and products through a second
' (PCS) connection, with one transaction open on each connection. The two public entry points open
' both transactions and call ImportInternalAsync, then commit both on success. ImportInternalAsync
' validates the customer and products, builds the order, delivery and line records, and saves
' them. Failures surface as SMSImportException or one of its subclasses, each carrying the order
' that failed.
Imports System.ServiceModel

Partial Public Class SMSImport

    ''' <summary>
    ''' Runs every import step inside the caller's two transactions but never commits them. The
    ''' flags decide whether inactive products are tolerated by the pricing lookup and whether
    ''' unresolved products are skipped rather than rejected.
    ''' </summary>
    Private Shared Async Function ImportInternalAsync(scSmsConnection As SqlClient.SqlConnection, stSmsTransaction As SqlClient.SqlTransaction, scPcsConnection As SqlClient.SqlConnection, stPcsTransaction As SqlClient.SqlTransaction, soOrder As Data.SMSOrder, blnIgnoreInactiveProducts As Boolean, blnIgnoreMissingProducts As Boolean, Optional dicUomTransform As Dictionary(Of String, String) = Nothing) As Task(Of ImportResult)
        Try
            Dim spPrc = Await SMSPricing.CreateAsync(scPcsConnection, stPcsTransaction, scSmsConnection, stSmsTransaction)
            spPrc.IgnoreInactiveProducts = blnIgnoreInactiveProducts
            ' A non-positive EmployeeID on the order falls back to the configured import employee,
            ' so 0 or -1 both become spPrc.ImportEmployeeID.
            Dim intEmployeeID As Integer = If(soOrder.EmployeeID > 0, soOrder.EmployeeID, spPrc.ImportEmployeeID)

            If spPrc.SmsCompanyExists(soOrder.CustomerID) = False Then
                Throw New SMSImportCustomerNotFoundException(soOrder)
            End If

            Dim lstNotFoundProducts = spPrc.ResolveProducts(soOrder)

            ' With blnIgnoreMissingProducts False, any unresolved line aborts the import before
            ' anything is written.
            If lstNotFoundProducts.Count > 0 AndAlso blnIgnoreMissingProducts = False Then
                Throw New SMSImportProductsNotFoundException(soOrder, lstNotFoundProducts)
            End If

            Dim dbOrder = Database.CreateOrder(soOrder, intEmployeeID, spPrc.ImportLocationID)
            Dim lstOrderItems As New List(Of DbSmsOrderDetail)
            ' These are the order lines of unresolved products; the loop skips them by
            ' List.Contains, and they are returned to the caller in the ImportResult.
            Dim lstIgnoredItems = lstNotFoundProducts.ConvertAll(Function(fii) fii.OrderLine)
            Dim dbDelivery As DbSmsOrderDelivery = Nothing

            If soOrder.DeliveryDetails IsNot Nothing Then
                dbDelivery = Database.CreateOrderDelivery(soOrder.DeliveryDetails)
            End If

            For Each soiOrderItem In soOrder.OrderItems

                If lstIgnoredItems.Contains(soiOrderItem) = False Then
                    Dim dbProduct = spPrc.GetSmsProduct(soiOrderItem.ProductID)
                    Dim strItemType As String

                    ' A price within half a cent of zero counts as unpriced: 0.004 is replaced by
                    ' the customer price as of now, while 0.01 is kept. The new price is written
                    ' back onto the caller's order item.
                    If Math.Abs(soiOrderItem.PriceExTax) < 0.005 Then
                        soiOrderItem.PriceExTax = spPrc.PriceItem(soOrder.CustomerID, soiOrderItem.ProductID, Date.Now)
                    End If

                    ' Item types missing from the transform map, or every type when no map is
                    ' passed, are stored unchanged.
                    If dicUomTransform IsNot Nothing AndAlso dicUomTransform.ContainsKey(soiOrderItem.ItemType) Then
                        strItemType = dicUomTransform(soiOrderItem.ItemType)
                    Else
                        strItemType = soiOrderItem.ItemType
                    End If

                    ' A product with no cost is stored with cost 0.
                    lstOrderItems.Add(Database.CreateOrderItem(soiOrderItem, strItemType, dbProduct.ProductWeightBased, dbProduct.ProductCost.GetValueOrDefault))
                End If
            Next

            ' The save happens only after all records are built, so earlier failures write
            ' nothing. The new OrderID is then copied back onto the caller's order.
            Await Database.SaveOrderAsync(dbOrder, lstOrderItems, dbDelivery, spPrc.InvoiceNoPrefix, scSmsConnection, stSmsTransaction)
            soOrder.OrderID = dbOrder.OrderID

            Return New ImportResult(soOrder.OrderID, lstIgnoredItems)
        Catch te As SMSImportCustomerNotFoundException
            Throw
        Catch tep As SMSImportProductsNotFoundException
            Throw
        Catch tpap As SMSImportPayloadAlreadyProcessedException
            Throw
        Catch tie As SMSImportException
            Throw
        Catch ex As Exception
            Throw New SMSImportException(ex.Message, soOrder, ex)
        End Try
    End Function

    ''' <summary>
    ''' Lenient import: unresolved products are skipped and reported in the result, while inactive
    ''' products are not ignored.
    ''' </summary>
    Public Shared Async Function ImportIgnoreMissingAsync(scSmsConnection As SqlClient.SqlConnection, scPcsConnection As SqlClient.SqlConnection, soOrder As Data.SMSOrder) As Task(Of ImportResult)
        ' Any exception rolls back whichever transactions are still open and is rethrown, so
        ' neither database keeps a partial import.
        Using stSms = scSmsConnection.BeginTransaction, stPcs = scPcsConnection.BeginTransaction

            Try
                Dim imrResult = Await ImportInternalAsync(scSmsConnection, stSms, scPcsConnection, stPcs, soOrder, False, True)
                ' PCS commits before SMS, so a failure in the SMS commit reaches the catch after
                ' PCS is already committed.
                stPcs.Commit()
                stSms.Commit()
                Return imrResult

            Catch
                RollbackOpen(stPcs, stSms)
                Throw
            End Try

        End Using
    End Function

    ''' <summary>
    ''' Strict import: any unresolved product throws SMSImportProductsNotFoundException. Only the
    ''' new order ID is returned.
    ''' </summary>
    Public Shared Async Function ImportAsync(scSmsConnection As SqlClient.SqlConnection, scPcsConnection As SqlClient.SqlConnection, soOrder As Data.SMSOrder, blnIgnoreInactiveProducts As Boolean) As Task(Of Integer)
        Using stSms = scSmsConnection.BeginTransaction, stPcs = scPcsConnection.BeginTransaction

            Try
                Dim imrResult = Await ImportInternalAsync(scSmsConnection, stSms, scPcsConnection, stPcs, soOrder, blnIgnoreInactiveProducts, False)
                stPcs.Commit()
                stSms.Commit()
                Return imrResult.OrderID

            Catch
                RollbackOpen(stPcs, stSms)
                Throw
            End Try

        End Using
    End Function

End Class

''' <summary>
''' Base import error that keeps the failing order available to handlers through Order.
''' </summary>
Public Class SMSImportException : Inherits Exception

    Public ReadOnly Property Order As Data.SMSOrder

    Public Sub New(strMessage As String, soOrder As Data.SMSOrder)
        MyBase.New(strMessage)
        _Order = soOrder
    End Sub

    Public Sub New(strMessage As String, soOrder As Data.SMSOrder, innerException As Exception)
        MyBase.New(strMessage, innerException)
        _Order = soOrder
    End Sub

End Class

''' <summary>
''' Raised when the order's CustomerID has no matching SMS company.
''' </summary>
Public Class SMSImportCustomerNotFoundException : Inherits SMSImportException

    Public Sub New(soOrder As Data.SMSOrder)
        MyBase.New("Customer ID not found: " & soOrder.CustomerID, soOrder)
    End Sub

End Class

Public Class SMSImportPayloadAlreadyProcessedException : Inherits SMSImportException

    Public Sub New(soOrder As Data.SMSOrder)
        MyBase.New("Payload already processed.", soOrder)
    End Sub

End Class

''' <summary>
''' Only one of OrderItems and FailedItems is set, depending on which constructor ran; the other
''' stays Nothing.
''' </summary>
Public Class SMSImportProductsNotFoundException : Inherits SMSImportException

    Private m_lstItems As List(Of Data.SMSOrderItem)
    Private m_lstFailedItems As List(Of Data.SMSOrderFailedItem)

    Public ReadOnly Property OrderItems As List(Of Data.SMSOrderItem)
        Get
            Return m_lstItems
        End Get
    End Property

    Public ReadOnly Property FailedItems As List(Of Data.SMSOrderFailedItem)
        Get
            Return m_lstFailedItems
        End Get
    End Property

    Public Sub New(soOrder As Data.SMSOrder, lstItems As List(Of Data.SMSOrderItem))
        MyBase.New(CompileErrorString(lstItems), soOrder)
        m_lstItems = lstItems
    End Sub

    Public Sub New(soOrder As Data.SMSOrder, lstFailedItems As List(Of Data.SMSOrderFailedItem))
        MyBase.New(CompileErrorString(lstFailedItems), soOrder)
        m_lstFailedItems = lstFailedItems
    End Sub

    ''' <summary>
    ''' Lists each product by code, or by "ID:" plus its ProductID when the code is empty. Items
    ''' with code A1 and ProductID 7 without a code give "Products not found: A1, ID:7"; an empty
    ''' list gives "Product not found: ".
    ''' </summary>
    Private Shared Function CompileErrorString(lstItems As List(Of Data.SMSOrderItem)) As String
        Dim lstCodes As New List(Of String)

        For Each soItem In lstItems
            If String.IsNullOrEmpty(soItem.ProductCode) Then
                lstCodes.Add("ID:" & soItem.ProductID)
            Else
                lstCodes.Add(soItem.ProductCode)
            End If
        Next

        If lstCodes.Count > 1 Then
            Return "Products not found: " & String.Join(", ", lstCodes.ToArray)
        Else
            Return "Product not found: " & String.Join(", ", lstCodes.ToArray)
        End If
    End Function

    Private Shared Function CompileErrorString(lstItems As List(Of Data.SMSOrderFailedItem)) As String
        Dim lstCodes As New List(Of String)
        Dim strResult As String

        For Each sofItem In lstItems
            ' Shows N/A for a non-positive ID or an empty code, so ProductID 0 with code B2 yields
            ' "(ID:N/A,Code:B2)".
            strResult = "(ID:" & If(sofItem.OrderLine.ProductID > 0, sofItem.OrderLine.ProductID.ToString, "N/A") &
                ",Code:" & If(Not String.IsNullOrEmpty(sofItem.OrderLine.ProductCode), sofItem.OrderLine.ProductCode, "N/A") & ")"

            lstCodes.Add(strResult & ": " & sofItem.FailureReason)
        Next

        ' Entries go on separate lines after the heading, so each failure reason can be read on
        ' its own line.
        If lstCodes.Count > 1 Then
            Return "Products not found:" & vbNewLine & String.Join(vbNewLine, lstCodes.ToArray)
        Else
            Return "Product not found:" & vbNewLine & String.Join(vbNewLine, lstCodes.ToArray)
        End If
    End Function

End Class

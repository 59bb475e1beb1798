Imports System.Data.SqlClient
Imports Valtatia.DataAccess
Imports Valtatia.SMSOrders.Data

Partial Public Class SMSImport

#Region " Import Orders From SMS "

    ''' <summary>
    ''' With no blnIgnoreInactiveProducts argument, the inner call resolves to the eight-argument
    ''' transaction overload, which passes False for that flag to ImportInternalAsync.
    ''' </summary>
    Public Shared Async Function ImportSpotlessAsync(ByVal scSmsConnection As SqlConnection _
                                                   , ByVal scPcsConnection As SqlConnection _
                                                   , ByVal soOrder As Data.SMSOrder _
                                                   , ByVal strRequestPayloadID As String _
                                                   , ByVal strSpotlessBranchID As String _
                                                   , ByVal strMincomAxis As String _
                                                    ) As Task(Of Integer)

        ' Both connections must already be open, because BeginTransaction throws on a closed
        ' connection; only one pending transaction per connection is allowed, so the caller must
        ' not already hold one.
        Using objSmsTxn As SqlTransaction = scSmsConnection.BeginTransaction()
            Using objPcsTxn As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    ' Every database call inside this import is enlisted in these two
                    ' transactions, so nothing is visible to other connections until both commits
                    ' below succeed.
                    Dim intOrderID As Integer = Await SMSImport.ImportSpotlessAsync(scSmsConnection, objSmsTxn _
                                                                                  , scPcsConnection, objPcsTxn _
                                                                                  , soOrder, strRequestPayloadID _
                                                                                  , strSpotlessBranchID, strMincomAxis)

                    ' The PCS transaction is committed before the SMS one; any exception from
                    ' either Commit also lands in the Catch below.
                    objPcsTxn.Commit()
                    objSmsTxn.Commit()
                    ' Returning inside the Using blocks still disposes both transactions once the
                    ' commits are done.
                    Return intOrderID
                Catch
                    ' Each transaction still open is rolled back and the original exception is rethrown, so
                    ' the caller still sees why the import failed.
                    RollbackOpen(objPcsTxn, objSmsTxn)
                    ' The bare Throw keeps the original stack trace, which would be lost with
                    ' Throw ex.
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same flow as the overload above, except that blnIgnoreInactiveProducts is forwarded to the
    ''' nine-argument transaction overload.
    ''' </summary>
    Public Shared Async Function ImportSpotlessAsync(ByVal scSmsConnection As SqlConnection _
                                                   , ByVal scPcsConnection As SqlConnection _
                                                   , ByVal soOrder As Data.SMSOrder _
                                                   , ByVal strRequestPayloadID As String _
                                                   , ByVal strSpotlessBranchID As String _
                                                   , ByVal strMincomAxis As String _
                                                   , ByVal blnIgnoreInactiveProducts As Boolean _
                                                    ) As Task(Of Integer)

        Using objSmsTxn As SqlTransaction = scSmsConnection.BeginTransaction()
            Using objPcsTxn As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    ' The flag only changes the first boolean passed to ImportInternalAsync; the
                    ' second boolean is False in every overload.
                    Dim intOrderID As Integer = Await SMSImport.ImportSpotlessAsync(scSmsConnection, objSmsTxn _
                                                                                  , scPcsConnection, objPcsTxn _
                                                                                  , soOrder, strRequestPayloadID _
                                                                                  , strSpotlessBranchID, strMincomAxis _
                                                                                  , blnIgnoreInactiveProducts)

                    ' The commit order and failure handling match the first overload: PCS first,
                    ' then SMS, with the Catch covering both commits.
                    objPcsTxn.Commit()
                    objSmsTxn.Commit()
                    Return intOrderID
                Catch
                    RollbackOpen(objPcsTxn, objSmsTxn)
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Works entirely within the caller's transactions and neither commits nor rolls them back. The
    ''' duplicate marker is written in the same SMS transaction as the import, so if anything fails
    ''' and the caller rolls back, the marker disappears too and the payload can be imported again.
    ''' </summary>
    Public Shared Async Function ImportSpotlessAsync(ByVal scSmsConnection As SqlConnection _
                                                   , ByVal stSmsTransaction As SqlTransaction _
                                                   , ByVal scPcsConnection As SqlConnection _
                                                   , ByVal stPcsTransaction As SqlTransaction _
                                                   , ByVal soOrder As Data.SMSOrder _
                                                   , ByVal strRequestPayloadID As String _
                                                   , ByVal strSpotlessBranchID As String _
                                                   , ByVal strMincomAxis As String _
                                                    ) As Task(Of Integer)

        ' =========================================================================================
        ' Check just in case this order has already been imported earlier
        ' =========================================================================================
        Dim objExistingOrder As DbSmsSpotlessProcessedOrder = Await DbSmsSpotlessProcessedOrder.LoadByPayloadIDAsync(strRequestPayloadID, scSmsConnection, stSmsTransaction)
        ' The duplicate check reads through stSmsTransaction, so it sees markers written earlier
        ' in this same transaction as well as committed ones.
        If (objExistingOrder IsNot Nothing) Then
            ' The throw happens before anything has been written, so a repeated payload leaves no
            ' partial order behind.
            Throw New SMSImportPayloadAlreadyProcessedException(soOrder)
        End If

        ' =========================================================================================
        ' Load the Spotless to SMS Dictionary (Used to convert the Spotless Codes to the local
        ' unit of measure)
        ' =========================================================================================
        Dim dctSpotlessToSmsUnitOfMeasure As Dictionary(Of String, String) = Await DbSmsSpotlessUnitOfMeasure.LoadSpotlessToSmsDictionaryUpperAsync(scSmsConnection, stSmsTransaction)

        ' =========================================================================================
        ' Do the import as usual
        ' =========================================================================================
        Dim intOrderID As Integer = (Await SMSImport.ImportInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, False, dctSpotlessToSmsUnitOfMeasure)).OrderID

        ' =========================================================================================
        ' Remember that we've imported this order now, so we never import it again.
        ' =========================================================================================
        For Each objItem As Data.SMSOrderItem In soOrder.OrderItems
            Await New DbSmsSpotlessProcessedOrderItem With {.OrderID = intOrderID _
                                                           , .ProductID = objItem.ProductID _
                                                           , .LineNumber = CStr(objItem.SpotlessLineNum _
                                                                               )}.SaveAsync(scSmsConnection, stSmsTransaction)
        Next

        ' This is the row LoadByPayloadIDAsync finds on later calls. For example, once payload
        ' "P1" is saved here and committed, a second import of "P1" throws at the duplicate check
        ' before ImportInternalAsync runs. It is written after the item rows, within the same
        ' transaction.
        Await New DbSmsSpotlessProcessedOrder With {.PayloadID = strRequestPayloadID _
                                                   , .OrderID = intOrderID _
                                                   , .BuyerOrderID = soOrder.OrderNumber _
                                                   , .SpotlessBranchID = strSpotlessBranchID _
                                                   , .MincomAxis = strMincomAxis _
                                                   }.SaveAsync(scSmsConnection, stSmsTransaction)

        ' The returned value is the OrderID produced by ImportInternalAsync, the same ID stored on
        ' every marker row above.
        Return intOrderID
    End Function

    ''' <summary>
    ''' Identical in order and rules to the eight-argument overload; the only difference is that
    ''' blnIgnoreInactiveProducts is passed to ImportInternalAsync instead of a fixed False.
    ''' </summary>
    Public Shared Async Function ImportSpotlessAsync(ByVal scSmsConnection As SqlConnection _
                                                   , ByVal stSmsTransaction As SqlTransaction _
                                                   , ByVal scPcsConnection As SqlConnection _
                                                   , ByVal stPcsTransaction As SqlTransaction _
                                                   , ByVal soOrder As Data.SMSOrder _
                                                   , ByVal strRequestPayloadID As String _
                                                   , ByVal strSpotlessBranchID As String _
                                                   , ByVal strMincomAxis As String _
                                                   , ByVal blnIgnoreInactiveProducts As Boolean _
                                                    ) As Task(Of Integer)

        ' =========================================================================================
        ' Check just in case this order has already been imported earlier
        ' =========================================================================================
        Dim objExistingOrder As DbSmsSpotlessProcessedOrder = Await DbSmsSpotlessProcessedOrder.LoadByPayloadIDAsync(strRequestPayloadID, scSmsConnection, stSmsTransaction)
        ' As in the overload above, a match found for the payload ID stops the import before any
        ' data is written.
        If (objExistingOrder IsNot Nothing) Then
            Throw New SMSImportPayloadAlreadyProcessedException(soOrder)
        End If

        ' =========================================================================================
        ' Load the Spotless to SMS Dictionary (Used to convert the Spotless Codes to the local
        ' unit of measure)
        ' =========================================================================================
        Dim dctSpotlessToSmsUnitOfMeasure As Dictionary(Of String, String) = Await DbSmsSpotlessUnitOfMeasure.LoadSpotlessToSmsDictionaryUpperAsync(scSmsConnection, stSmsTransaction)

        ' =========================================================================================
        ' Do the import as usual
        ' =========================================================================================
        Dim intOrderID As Integer = (Await SMSImport.ImportInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, False, dctSpotlessToSmsUnitOfMeasure)).OrderID

        ' =========================================================================================
        ' Remember that we've imported this order now, so we never import it again.
        ' =========================================================================================
        For Each objItem As Data.SMSOrderItem In soOrder.OrderItems
            ' The line markers are built from soOrder.OrderItems as passed in. ImportInternalAsync
            ' receives the same order object, and the markers use the ProductID values it holds
            ' after that call.
            Await New DbSmsSpotlessProcessedOrderItem With {.OrderID = intOrderID _
                                                           , .ProductID = objItem.ProductID _
                                                           , .LineNumber = CStr(objItem.SpotlessLineNum _
                                                                               )}.SaveAsync(scSmsConnection, stSmsTransaction)
        Next

        ' Saving this payload row last means the duplicate guard only takes effect once the order
        ' and all its line markers have been written.
        Await New DbSmsSpotlessProcessedOrder With {.PayloadID = strRequestPayloadID _
                                                   , .OrderID = intOrderID _
                                                   , .BuyerOrderID = soOrder.OrderNumber _
                                                   , .SpotlessBranchID = strSpotlessBranchID _
                                                   , .MincomAxis = strMincomAxis _
                                                   }.SaveAsync(scSmsConnection, stSmsTransaction)

        ' The caller receives the new order ID, but the data stays uncommitted until the caller
        ' commits both transactions.
        Return intOrderID
    End Function

#End Region

End Class

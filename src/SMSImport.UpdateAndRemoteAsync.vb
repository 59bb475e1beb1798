' Provides public entry points to one internal update routine, plus thread-pool wrappers for two
' synchronous remote imports. Overloads given only connections open a transaction on each one,
' await UpdateInternalAsync, then commit PCS before SMS. On any exception they call RollbackOpen
' on both transactions and rethrow. Overloads given transactions leave commit and rollback to the
' caller. The overloads differ only in the flag values they pass to UpdateInternalAsync.
Imports System.Data.SqlClient
Imports Valtatia.SMSOrders.Data

Partial Public Class SMSImport

    Public Shared Async Function UpdateIgnoreInactiveOrdersAsync(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder) As Task
        ' BeginTransaction needs both connections to be open already, and the Using disposes both
        ' transactions however the block exits.
        Using stSmsTransaction = scSmsConnection.BeginTransaction, stPcsTransaction = scPcsConnection.BeginTransaction
            Try
                ' This is the only entry point that passes True as the last argument; both ignore
                ' flags are False here.
                Await UpdateInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, False, Nothing, True)
                stPcsTransaction.Commit()
                stSmsTransaction.Commit()
            Catch
                ' A bare Throw rethrows the original exception after the rollback.
                RollbackOpen(stPcsTransaction, stSmsTransaction)
                Throw
            End Try
        End Using
    End Function

    Public Shared Async Function ImportRemoteAsync(strUrl As String, strPassword As String, soOrder As SMSOrder) As Task(Of Integer)

        ' Task.Run moves the blocking ImportRemote call onto a thread-pool thread and passes its
        ' integer result through unchanged.
        Return Await Task.Run(Function() ImportRemote(strUrl, strPassword, soOrder))

    End Function
    Public Shared Async Function UpdateIgnoreMissingAsync(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean) As Task(Of ImportResult)

        Using stSmsTransaction = scSmsConnection.BeginTransaction, stPcsTransaction = scPcsConnection.BeginTransaction
            Try
                ' True in the seventh argument is what separates every IgnoreMissing variant from
                ' the matching Update variant. The result is returned only after both commits
                ' succeed.
                Dim irResult = Await UpdateInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, True, Nothing, False)
                stPcsTransaction.Commit()
                stSmsTransaction.Commit()
                Return irResult
            Catch
                RollbackOpen(stPcsTransaction, stSmsTransaction)
                Throw
            End Try
        End Using

    End Function
    ''' <summary>
    ''' Nothing here commits or rolls back, so the caller's transactions decide whether the update
    ''' is kept.
    ''' </summary>
    Public Shared Async Function UpdateAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction, scPcsConnection As SqlConnection, stPcsTransaction As SqlTransaction, soOrder As SMSOrder) As Task
        Await UpdateInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, False, Nothing, False)
    End Function

    Public Shared Async Function UpdateIgnoreMissingAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction, scPcsConnection As SqlConnection, stPcsTransaction As SqlTransaction, soOrder As SMSOrder) As Task(Of ImportResult)
        Return Await UpdateInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, True, Nothing, False)
    End Function
    Public Shared Async Function UpdateAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction, scPcsConnection As SqlConnection, stPcsTransaction As SqlTransaction, soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean) As Task
        Await UpdateInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, False, Nothing, False)
    End Function

    Public Shared Async Function UpdateIgnoreMissingAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction, scPcsConnection As SqlConnection, stPcsTransaction As SqlTransaction, soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean) As Task(Of ImportResult)
        Return Await UpdateInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, True, Nothing, False)
    End Function

    Public Shared Async Function ImportSpotlessRemoteAsync(strUrl As String, strPassword As String, soOrder As SMSOrder, strRequestPayloadID As String, strSpotlessBranchID As String, strMincomAxis As String) As Task(Of Integer)
        Return Await Task.Run(Function() ImportSpotlessRemote(strUrl, strPassword, soOrder, strRequestPayloadID, strSpotlessBranchID, strMincomAxis))
    End Function
End Class

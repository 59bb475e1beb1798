' Imports, updates and cancels an SMSOrder across an SMS connection and a PCS connection,
' asynchronously. The import functions run inside transactions the caller supplies and leave
' committing to the caller. The cancel and update functions open their own transactions and commit
' only after the internal worker finishes; on any error they pass the transactions to RollbackOpen
' and rethrow. Every overload forwards to CancelOrderInternalAsync, ImportInternalAsync or
' UpdateInternalAsync with fixed flag values, so the real differences in behaviour live in those
' workers.
Imports Valtatia.SMSOrders.Data
Imports System.Data.SqlClient

Partial Public Class SMSImport

    ''' <summary>
    ''' Only the SMS connection takes part here, and it must already be open, since BeginTransaction
    ''' throws on a closed connection.
    ''' </summary>
    Public Shared Async Function CancelOrderAsync(scSmsConnection As SqlConnection, soOrder As SMSOrder) As Task

        Using trSms As SqlTransaction = scSmsConnection.BeginTransaction()

            Try
                ' Commit runs only after the awaited cancel completes without error, and a fault
                ' raised by the task lands in the Catch below.
                Await CancelOrderInternalAsync(scSmsConnection, trSms, soOrder)
                trSms.Commit()
            Catch
                RollbackOpen(trSms)
                ' The bare Throw rethrows the original exception with its stack trace after
                ' RollbackOpen. Using still disposes the transaction either way.
                Throw
            End Try

        End Using
    End Function


    ''' <summary>
    ''' Nothing is committed here, because the caller owns both transactions and decides whether the
    ''' import persists. Only the OrderID of the worker's ImportResult is returned, and inactive
    ''' products are not ignored.
    ''' </summary>
    Public Shared Async Function ImportAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction,
                                 scPcsConnection As SqlConnection, stPcsTransaction As SqlTransaction,
                                 soOrder As SMSOrder) As Task(Of Integer)

        Return (Await ImportInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction,
                                          soOrder, False, False, Nothing)).OrderID
    End Function

    ''' <summary>
    ''' Works like ImportAsync but passes True as the worker's seventh flag and returns the whole
    ''' ImportResult rather than just its OrderID.
    ''' </summary>
    Public Shared Async Function ImportIgnoreMissingAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction,
                                                           scPcsConnection As SqlConnection, stPcsTransaction As SqlTransaction,
                                                           soOrder As SMSOrder) As Task(Of ImportResult)

        Return Await ImportInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction,
                                         soOrder, False, True, Nothing)
    End Function

    ''' <summary>
    ''' Passes blnIgnoreInactiveProducts through as the worker's sixth argument and otherwise
    ''' matches the first ImportAsync.
    ''' </summary>
    Public Shared Async Function ImportAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction,
                                 scPcsConnection As SqlConnection, stPcsTransaction As SqlTransaction,
                                 soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean) As Task(Of Integer)

        Return (Await ImportInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction,
                                          soOrder, blnIgnoreInactiveProducts, False, Nothing)).OrderID
    End Function

    ''' <summary>
    ''' Combines both options: the caller's blnIgnoreInactiveProducts and the seventh flag set to
    ''' True, returning the full ImportResult.
    ''' </summary>
    Public Shared Async Function ImportIgnoreMissingAsync(scSmsConnection As SqlConnection, stSmsTransaction As SqlTransaction,
                                                           scPcsConnection As SqlConnection, stPcsTransaction As SqlTransaction,
                                                           soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean) As Task(Of ImportResult)

        Return Await ImportInternalAsync(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction,
                                         soOrder, blnIgnoreInactiveProducts, True, Nothing)
    End Function

    ''' <summary>
    ''' Both transactions are opened here, SMS first, so both connections must already be open. The
    ''' nested Using blocks dispose PCS before SMS.
    ''' </summary>
    Public Shared Async Function UpdateAsync(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder) As Task

        Using _trSms As SqlTransaction = scSmsConnection.BeginTransaction()
            Using _trPcs As SqlTransaction = scPcsConnection.BeginTransaction()

                Try
                    Await UpdateInternalAsync(scSmsConnection, _trSms, scPcsConnection, _trPcs, soOrder, False, False, Nothing, False)

                    ' PCS commits before SMS. If either commit throws, the Catch still hands both
                    ' transactions to RollbackOpen, PCS first.
                    _trPcs.Commit()
                    _trSms.Commit()
                Catch
                    RollbackOpen(_trPcs, _trSms)
                    Throw
                End Try

            End Using
        End Using
    End Function

    Public Shared Async Function UpdateIgnoreMissingAsync( _
                            scSmsConnection As SqlConnection,
                            scPcsConnection As SqlConnection,
                            soOrder As SMSOrder) As Task(Of ImportResult)

        ' This is assigned only inside the Try. On failure the Throw leaves before the Return, so
        ' the Return below only ever sees a result the worker produced.
        Dim irResult As ImportResult

        Using _trSms As SqlTransaction = scSmsConnection.BeginTransaction()
            Using _trPcs As SqlTransaction = scPcsConnection.BeginTransaction()

                Try

                    irResult = Await UpdateInternalAsync(scSmsConnection, _trSms, scPcsConnection, _trPcs, soOrder, False, True, Nothing, False)

                    _trPcs.Commit()
                    _trSms.Commit()
                Catch
                    RollbackOpen(_trPcs, _trSms)
                    Throw
                End Try

            End Using
        End Using

        Return irResult

    End Function

    ''' <summary>
    ''' Forwards blnIgnoreInactiveProducts while the seventh flag stays False. Unlike
    ''' UpdateIgnoreMissingAsync, the worker's result is dropped.
    ''' </summary>
    Public Shared Async Function UpdateAsync(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection,
                                 soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean) As Task

        Using _trSms As SqlTransaction = scSmsConnection.BeginTransaction()
            Using _trPcs As SqlTransaction = scPcsConnection.BeginTransaction()

                Try
                    Await UpdateInternalAsync(scSmsConnection, _trSms, scPcsConnection, _trPcs, soOrder, blnIgnoreInactiveProducts, False, Nothing, False)

                    _trPcs.Commit()
                    _trSms.Commit()
                Catch
                    RollbackOpen(_trPcs, _trSms)
                    Throw
                End Try

            End Using
        End Using

    End Function


End Class

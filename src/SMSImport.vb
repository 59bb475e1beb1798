Option Explicit On
Option Strict On
Option Infer Off

Imports System.Data.SqlClient

Imports Valtatia.SMSOrders.Data
Imports Valtatia.SMSOrders.SMSGlobals
Imports System.ServiceModel

Partial Public Class SMSImport

    ''' <summary>
    ''' Import somđeone elses orders via web service.
    ''' </summary>
    ''' <param name="strUrl">The url of the endpoint to connect to.</param>
    ''' <param name="strPassword">The password to negotiate security with</param>
    ''' <param name="soOrder"></param>
    ''' <returns>the local order id</returns>
    ''' <exception cref="SMSImportCustomerNotFoundException">
    ''' Thrown when the specified customer could not be found. This is thrown when the plan code
    ''' can not be found or if the provided Customer ID can not be found.
    ''' </exception>
    ''' <exception cref="SMSImportProductsNotFoundException">
    ''' In thrown if some of the specified products could not be found.
    ''' </exception>
    ''' <exception cref="SMSImportException">Thrown for any other exception.</exception>
    Public Shared Function ImportRemote(strUrl As String, strPassword As String, soOrder As SMSOrder) As Integer

        ' One Try covers the mapping, the service call and the result check, so every failure
        ' leaves this method as one of the SMSImport exception types.
        Try
            ' The service proxy has its own SMSOrder type, so each field is copied by hand. A
            ' field added to the local SMSOrder reaches the remote side only if it is also copied
            ' here, and again in ImportSpotlessRemote.
            Dim soReceiverOrder As New Receiver_General.SMSOrder

            soReceiverOrder.CustomerID = soOrder.CustomerID
            soReceiverOrder.DeliveryInstructions = soOrder.DeliveryInstructions
            soReceiverOrder.DespatchDate = soOrder.DespatchDate
            soReceiverOrder.EmployeeID = soOrder.EmployeeID
            soReceiverOrder.OrderDate = soOrder.OrderDate
            ' The list is created before the item loop so that Add has a target. An order with no
            ' items sends an empty list. If OrderItems is Nothing, the For Each below throws
            ' NullReferenceException, which the last Catch wraps.
            soReceiverOrder.OrderItems = New List(Of Receiver_General.SMSOrderItem)
            soReceiverOrder.OrderNote = soOrder.OrderNote
            soReceiverOrder.OrderNumber = soOrder.OrderNumber
            soReceiverOrder.OrderSource = soOrder.OrderSource
            soReceiverOrder.OrderCreationSource = soOrder.OrderCreationSource
            soReceiverOrder.UseSpecifiedPrice = soOrder.UseSpecifiedPrice

            soReceiverOrder.Active = soOrder.Active

            soReceiverOrder.InvoiceNumber = soOrder.InvoiceNumber

            ' Delivery details are optional. When they are absent, the proxy order's
            ' DeliveryDetails is left unset instead of holding an empty object.
            If Not soOrder.DeliveryDetails Is Nothing Then
                Dim sodDelivery As New Receiver_General.SMSOrderDelivery

                sodDelivery.OnlineOrderID = soOrder.DeliveryDetails.OnlineOrderID

                sodDelivery.Email = soOrder.DeliveryDetails.Email
                sodDelivery.CompanyName = soOrder.DeliveryDetails.CompanyName
                sodDelivery.FirstName = soOrder.DeliveryDetails.FirstName
                sodDelivery.LastName = soOrder.DeliveryDetails.LastName
                sodDelivery.Address1 = soOrder.DeliveryDetails.Address1
                sodDelivery.Address2 = soOrder.DeliveryDetails.Address2
                sodDelivery.City = soOrder.DeliveryDetails.City
                sodDelivery.State = soOrder.DeliveryDetails.State
                sodDelivery.Country = soOrder.DeliveryDetails.Country
                sodDelivery.Postcode = soOrder.DeliveryDetails.Postcode
                sodDelivery.Phone = soOrder.DeliveryDetails.Phone
                sodDelivery.AllowMarketing = soOrder.DeliveryDetails.AllowMarketing
                sodDelivery.Completed = soOrder.DeliveryDetails.Completed
                sodDelivery.Paid = soOrder.DeliveryDetails.Paid
                sodDelivery.PaymentReference = soOrder.DeliveryDetails.PaymentReference
                sodDelivery.PaymentAmount = soOrder.DeliveryDetails.PaymentAmount
                sodDelivery.ExternalIdentifier = soOrder.DeliveryDetails.ExternalIdentifier

                soReceiverOrder.DeliveryDetails = sodDelivery
            End If

            ' Each item is copied with both ProductCode and ProductID. The ProductNotFound branch
            ' below relies on these two fields to match the service's failed entries back to local
            ' items.
            For Each soiItem As SMSOrderItem In soOrder.OrderItems
                Dim soiReceiverItem As New Receiver_General.SMSOrderItem

                soiReceiverItem.ItemNotes = soiItem.ItemNotes
                soiReceiverItem.ItemType = soiItem.ItemType
                soiReceiverItem.PriceExTax = soiItem.PriceExTax
                soiReceiverItem.ProductCode = soiItem.ProductCode
                soiReceiverItem.ProductID = soiItem.ProductID
                soiReceiverItem.Qty = soiItem.Qty

                soReceiverOrder.OrderItems.Add(soiReceiverItem)
            Next

            ' The binding and endpoint are built from strUrl on each call. A malformed URL throws
            ' here, before any network traffic, and is wrapped as an SMSImportException by the
            ' last Catch.
            Dim svcClient As New Receiver_General.ReceiveSoapClient(New BasicHttpBinding, New EndpointAddress(strUrl))
            Dim chChallenge As Receiver_General.Challenge
            Dim strAuth As String
            Dim upResult As Receiver_General.UploadResult

            svcClient.Open()
            Try
                ' The nonce and the challenge come from the same GetChallenge response, so this
                ' call must come before GenerateAuth and Receive, and each upload needs a fresh
                ' challenge.
                chChallenge = svcClient.GetChallenge()

                ' The password itself is never passed to Receive. Only the nonce and the value
                ' GenerateAuth derives from the challenge and the password go to the service.
                strAuth = SMSImport.GenerateAuth(chChallenge.ChallengeMember, strPassword)

                ' Nothing from upResult is read until the channel is closed. If Receive throws,
                ' the Finally still closes or aborts the channel and the result is never examined.
                upResult = svcClient.Receive(chChallenge.Nonce, strAuth, soReceiverOrder)
            Finally
                CloseOrAbort(svcClient)
            End Try

            ' Each failure type from the service becomes an exception. Customer and product
            ' failures get their own exception types so callers can handle them separately.
            If Not upResult.Successful Then
                Select Case upResult.ErrorType
                    Case Receiver_General.UploadErrorEnum.GeneralFailure
                        Throw New SMSImportException(upResult.ErrorMessage, soOrder)
                    Case Receiver_General.UploadErrorEnum.AuthenticationFailure
                        Throw New SMSImportException("Failed to authenticate client for remote upload.", soOrder)
                    Case Receiver_General.UploadErrorEnum.CustomerNotFound
                        Throw New SMSImportCustomerNotFoundException(soOrder)
                    Case Receiver_General.UploadErrorEnum.ProductNotFound
                        ' The service reports only the identifiers that failed, so the local items
                        ' behind them are rebuilt from soOrder.
                        Dim colProducts As New List(Of SMSOrderItem)

                        For Each soiItem As SMSOrderItem In soOrder.OrderItems
                            ' An item is matched by its code when it has one, and by "ID:" plus
                            ' its ProductID when it does not. For example, an item with code "ABC"
                            ' matches the entry "ABC", and an item with no code and ProductID 42
                            ' matches "ID:42".
                            If Not String.IsNullOrEmpty(soiItem.ProductCode) Then
                                ' The Contains check on colProducts stops the same item, as judged
                                ' by Equals, from being listed twice if it appears more than once
                                ' in OrderItems.
                                If Not colProducts.Contains(soiItem) AndAlso upResult.FailedProducts.Contains(soiItem.ProductCode) Then
                                    colProducts.Add(soiItem)
                                End If
                            Else
                                If Not colProducts.Contains(soiItem) AndAlso upResult.FailedProducts.Contains("ID:" & CStr(soiItem.ProductID)) Then
                                    colProducts.Add(soiItem)
                                End If
                            End If
                        Next

                        ' If no local item matches a failed entry, this still throws, but with an
                        ' empty list.
                        Throw New SMSImportProductsNotFoundException(soOrder, colProducts)
                    Case Receiver_General.UploadErrorEnum.PayloadAlreadyProcessed
                        Throw New SMSImportException("Payload has already been processed.", soOrder)
                    ' Error types not handled above fall back to the service's own message, the
                    ' same as GeneralFailure.
                    Case Else
                        Throw New SMSImportException(upResult.ErrorMessage, soOrder)
                End Select
            End If

            ' On success the order ID is the one the remote service reports.
            Return upResult.OrderID

        Catch ex As SMSImportCustomerNotFoundException
            ' The typed exceptions, including those thrown by the Select above, are rethrown
            ' unchanged so the general handler below does not wrap them a second time.
            Throw
        Catch ex As SMSImportProductsNotFoundException
            Throw
        Catch ex As SMSImportException
            Throw
        Catch ex As Exception
            ' Any other exception, whether from the proxy, the network or the mapping, keeps only
            ' its message. Its type is not carried over to callers.
            Throw New SMSImportException(ex.Message, soOrder)
        End Try
    End Function

    ''' <summary>
    ''' Owns both transactions. PCS commits before SMS, and on any failure each transaction not yet
    ''' committed is rolled back and the exception rethrown. Both connections must already be open
    ''' for BeginTransaction to succeed.
    ''' </summary>
    Public Shared Function Import(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder) As Integer
        ' The SMS transaction begins first and is disposed last. If BeginTransaction on the PCS
        ' connection throws, the outer Using disposes the SMS transaction without committing it.
        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    Dim iOrderID As Integer

                    ' False, False and Nothing are the defaults that the other wrappers change one
                    ' at a time. Only OrderID is kept from the ImportResult.
                    iOrderID = SMSImport.ImportInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, False, Nothing).OrderID

                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()

                    Return iOrderID
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The transaction handling is the same as in Import. The only differences are True as the
    ''' seventh argument to ImportInternal and returning the whole ImportResult instead of just its
    ''' OrderID.
    ''' </summary>
    Public Shared Function ImportIgnoreMissing(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder) As ImportResult

        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    Dim resResult As ImportResult

                    resResult = SMSImport.ImportInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, True, Nothing)

                    ' Because PCS commits first, a failure in the SMS commit on the next line
                    ' leaves the PCS changes committed while the SMS changes are rolled back.
                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()

                    Return resResult
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Matches the first Import, except that blnIgnoreInactiveProducts is passed as the sixth
    ''' argument instead of False.
    ''' </summary>
    Public Shared Function Import(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean) As Integer
        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    Dim iOrderID As Integer

                    iOrderID = SMSImport.ImportInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, False, Nothing).OrderID

                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()

                    Return iOrderID
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Combines both variants: the caller's blnIgnoreInactiveProducts as the sixth argument and
    ''' True as the seventh, returning the full ImportResult.
    ''' </summary>
    Public Shared Function ImportIgnoreMissing(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean) As ImportResult
        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    Dim resResult As ImportResult

                    resResult = SMSImport.ImportInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, True, Nothing)

                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()

                    Return resResult
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Cancelling uses the SMS connection only, so there is one transaction, committed or rolled
    ''' back on its own.
    ''' </summary>
    Public Shared Sub CancelOrder(scSmsConnection As SqlConnection, soOrder As SMSOrder)
        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Try
                SMSImport.CancelOrderInternal(scSmsConnection, stSmsTransaction, soOrder)

                stSmsTransaction.Commit()
            Catch
                RollbackOpen(stSmsTransaction)

                Throw
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The caller owns both transactions. Nothing is committed or rolled back here, so the caller
    ''' must commit both after this returns and roll both back if it throws.
    ''' </summary>
    Public Shared Function Import(ByVal scSmsConnection As SqlConnection, _
                                  ByVal stSmsTransaction As SqlTransaction, _
                                  ByVal scPcsConnection As SqlConnection, _
                                  ByVal stPcsTransaction As SqlTransaction, _
                                  soOrder As SMSOrder) As Integer

        Return SMSImport.ImportInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, False, Nothing).OrderID
    End Function

    ''' <summary>
    ''' Caller-owned transactions, with True as the seventh argument and the full ImportResult
    ''' returned.
    ''' </summary>
    Public Shared Function ImportIgnoreMissing(ByVal scSmsConnection As SqlConnection, _
                                              ByVal stSmsTransaction As SqlTransaction, _
                                              ByVal scPcsConnection As SqlConnection, _
                                              ByVal stPcsTransaction As SqlTransaction, _
                                              soOrder As SMSOrder) As ImportResult

        Return SMSImport.ImportInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, True, Nothing)
    End Function

    ''' <summary>
    ''' Caller-owned transactions, with the caller's blnIgnoreInactiveProducts forwarded as the
    ''' sixth argument.
    ''' </summary>
    Public Shared Function Import(ByVal scSmsConnection As SqlConnection, _
                                  ByVal stSmsTransaction As SqlTransaction, _
                                  ByVal scPcsConnection As SqlConnection, _
                                  ByVal stPcsTransaction As SqlTransaction, _
                                  soOrder As SMSOrder, _
                                  blnIgnoreInactiveProducts As Boolean) As Integer

        Return SMSImport.ImportInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, False, Nothing).OrderID
    End Function

    ''' <summary>
    ''' Caller-owned transactions, forwarding both the inactive-products flag and True as the
    ''' seventh argument.
    ''' </summary>
    Public Shared Function ImportIgnoreMissing(ByVal scSmsConnection As SqlConnection, _
                                              ByVal stSmsTransaction As SqlTransaction, _
                                              ByVal scPcsConnection As SqlConnection, _
                                              ByVal stPcsTransaction As SqlTransaction, _
                                              soOrder As SMSOrder, _
                                              blnIgnoreInactiveProducts As Boolean) As ImportResult

        Return SMSImport.ImportInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, True, Nothing)
    End Function

    ''' <summary>
    ''' Same transaction handling as Import, but through UpdateInternal. The ImportResult it returns
    ''' is discarded, so this overload is a Sub.
    ''' </summary>
    Public Shared Sub Update(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder)
        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    ' The ninth argument is False here and in every Update wrapper except
                    ' UpdateIgnoreInactiveOrders.
                    SMSImport.UpdateInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, False, Nothing, False)

                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Update variant with True as the seventh argument to UpdateInternal, returning the
    ''' ImportResult instead of discarding it.
    ''' </summary>
    Public Shared Function UpdateIgnoreMissing(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder) As ImportResult
        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    Dim resResult As ImportResult

                    resResult = SMSImport.UpdateInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, True, Nothing, False)

                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()

                    Return resResult
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same as the first Update, but forwarding blnIgnoreInactiveProducts as the sixth argument.
    ''' </summary>
    Public Shared Sub Update(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean)
        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    SMSImport.UpdateInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, False, Nothing, False)

                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' This is for call centre sentsupply order sync only. DO NOT CALL this function without consulting me or one of the developers.
    ''' This overloaded function has the ability to update non-preliminary orders.
    ''' REMARKS: It is can not update invoiced orders.
    ''' </summary>
    ''' <param name="scSmsConnection"></param>
    ''' <param name="scPcsConnection"></param>
    ''' <param name="soOrder"></param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateIgnoreInactiveOrders(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder)
        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    ' This is the only wrapper in this class that passes True as the ninth
                    ' argument to UpdateInternal. The other two flags stay False.
                    SMSImport.UpdateInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, False, Nothing, True)

                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Forwards both the inactive-products flag and True as the seventh argument, inside
    ''' transactions this method owns.
    ''' </summary>
    Public Shared Function UpdateIgnoreMissing(scSmsConnection As SqlConnection, scPcsConnection As SqlConnection, soOrder As SMSOrder, blnIgnoreInactiveProducts As Boolean) As ImportResult
        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    Dim resResult As ImportResult

                    resResult = SMSImport.UpdateInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, True, Nothing, False)

                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()

                    Return resResult
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Caller-owned transactions. UpdateInternal's result is discarded, and committing or rolling
    ''' back is left to the caller.
    ''' </summary>
    Public Shared Sub Update(ByVal scSmsConnection As SqlConnection, _
                             ByVal stSmsTransaction As SqlTransaction, _
                             ByVal scPcsConnection As SqlConnection, _
                             ByVal stPcsTransaction As SqlTransaction, _
                             soOrder As SMSOrder)

        SMSImport.UpdateInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, False, Nothing, False)
    End Sub

    ''' <summary>
    ''' Caller-owned transactions, returning UpdateInternal's result when True is passed as the
    ''' seventh argument.
    ''' </summary>
    Public Shared Function UpdateIgnoreMissing(ByVal scSmsConnection As SqlConnection, _
                                              ByVal stSmsTransaction As SqlTransaction, _
                                              ByVal scPcsConnection As SqlConnection, _
                                              ByVal stPcsTransaction As SqlTransaction, _
                                              soOrder As SMSOrder) As ImportResult

        Return SMSImport.UpdateInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, True, Nothing, False)
    End Function

    ''' <summary>
    ''' Caller-owned transactions, forwarding blnIgnoreInactiveProducts and discarding the result.
    ''' </summary>
    Public Shared Sub Update(ByVal scSmsConnection As SqlConnection, _
                             ByVal stSmsTransaction As SqlTransaction, _
                             ByVal scPcsConnection As SqlConnection, _
                             ByVal stPcsTransaction As SqlTransaction, _
                             soOrder As SMSOrder, _
                             ByVal blnIgnoreInactiveProducts As Boolean)

        SMSImport.UpdateInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, False, Nothing, False)
    End Sub

    ''' <summary>
    ''' Caller-owned transactions, forwarding both the inactive-products flag and True as the
    ''' seventh argument.
    ''' </summary>
    Public Shared Function UpdateIgnoreMissing(ByVal scSmsConnection As SqlConnection, _
                                              ByVal stSmsTransaction As SqlTransaction, _
                                              ByVal scPcsConnection As SqlConnection, _
                                              ByVal stPcsTransaction As SqlTransaction, _
                                              soOrder As SMSOrder, _
                                              ByVal blnIgnoreInactiveProducts As Boolean) As ImportResult

        Return SMSImport.UpdateInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, blnIgnoreInactiveProducts, True, Nothing, False)
    End Function

    ''' <summary>
    ''' Import somđeone elses orders via web service.
    ''' </summary>
    ''' <param name="strSpotlessBranchID"></param>
    ''' <returns>the local order id</returns>
    ''' <exception cref="SMSImportCustomerNotFoundException">
    ''' Thrown when the specified customer could not be found. This is thrown when the plan code
    ''' can not be found or if the provided Customer ID can not be found.
    ''' </exception>
    ''' <exception cref="SMSImportProductsNotFoundException">
    ''' In thrown if some of the specified products could not be found.
    ''' </exception>
    ''' <exception cref="SMSImportException">Thrown for any other exception.</exception>
    Public Shared Function ImportSpotlessRemote(strUrl As String, _
                                                strPassword As String, _
                                                soOrder As SMSOrder, _
                                                strRequestPayloadID As String, _
                                                strSpotlessBranchID As String, _
                                                strMincomAxis As String) As Integer

        Try
            Dim soReceiverOrder As New AldaVel.SMSOrder

            soReceiverOrder.CustomerID = soOrder.CustomerID
            soReceiverOrder.DeliveryInstructions = soOrder.DeliveryInstructions
            soReceiverOrder.DespatchDate = soOrder.DespatchDate
            soReceiverOrder.EmployeeID = soOrder.EmployeeID
            soReceiverOrder.OrderDate = soOrder.OrderDate
            soReceiverOrder.OrderItems = New List(Of AldaVel.SMSOrderItem)
            soReceiverOrder.OrderNote = soOrder.OrderNote
            soReceiverOrder.OrderNumber = soOrder.OrderNumber
            soReceiverOrder.OrderSource = soOrder.OrderSource
            soReceiverOrder.OrderCreationSource = soOrder.OrderCreationSource
            soReceiverOrder.UseSpecifiedPrice = soOrder.UseSpecifiedPrice

            soReceiverOrder.Active = soOrder.Active

            soReceiverOrder.InvoiceNumber = soOrder.InvoiceNumber

            If Not soOrder.DeliveryDetails Is Nothing Then
                Dim sodDelivery As New AldaVel.SMSOrderDelivery

                sodDelivery.OnlineOrderID = soOrder.DeliveryDetails.OnlineOrderID

                sodDelivery.Email = soOrder.DeliveryDetails.Email
                sodDelivery.CompanyName = soOrder.DeliveryDetails.CompanyName
                sodDelivery.FirstName = soOrder.DeliveryDetails.FirstName
                sodDelivery.LastName = soOrder.DeliveryDetails.LastName
                sodDelivery.Address1 = soOrder.DeliveryDetails.Address1
                sodDelivery.Address2 = soOrder.DeliveryDetails.Address2
                sodDelivery.City = soOrder.DeliveryDetails.City
                sodDelivery.State = soOrder.DeliveryDetails.State
                sodDelivery.Country = soOrder.DeliveryDetails.Country
                sodDelivery.Postcode = soOrder.DeliveryDetails.Postcode
                sodDelivery.Phone = soOrder.DeliveryDetails.Phone
                sodDelivery.AllowMarketing = soOrder.DeliveryDetails.AllowMarketing
                sodDelivery.Completed = soOrder.DeliveryDetails.Completed
                sodDelivery.Paid = soOrder.DeliveryDetails.Paid
                sodDelivery.PaymentReference = soOrder.DeliveryDetails.PaymentReference
                sodDelivery.PaymentAmount = soOrder.DeliveryDetails.PaymentAmount
                sodDelivery.ExternalIdentifier = soOrder.DeliveryDetails.ExternalIdentifier

                soReceiverOrder.DeliveryDetails = sodDelivery
            End If

            For Each soiItem As SMSOrderItem In soOrder.OrderItems
                Dim soiReceiverItem As New AldaVel.SMSOrderItem

                soiReceiverItem.ItemNotes = soiItem.ItemNotes
                soiReceiverItem.ItemType = soiItem.ItemType
                soiReceiverItem.PriceExTax = soiItem.PriceExTax
                soiReceiverItem.ProductCode = soiItem.ProductCode
                soiReceiverItem.ProductID = soiItem.ProductID
                soiReceiverItem.Qty = soiItem.Qty
                ' The line number is the only item field copied here that ImportRemote does not
                ' copy.
                soiReceiverItem.SpotlessLineNum = soiItem.SpotlessLineNum

                soReceiverOrder.OrderItems.Add(soiReceiverItem)
            Next

            Dim svcClient As New AldaVel.SpotlessReceiveSoapClient(New BasicHttpBinding, New EndpointAddress(strUrl))
            Dim chChallenge As AldaVel.Challenge
            Dim strAuth As String
            Dim upResult As AldaVel.UploadResult

            svcClient.Open()
            Try
                chChallenge = svcClient.GetChallenge()

                strAuth = SMSImport.GenerateAuth(chChallenge.ChallengeMember, strPassword)

                ' The three extra strings go to the service unchanged. Any check on whether the
                ' payload was already processed happens on the remote side and comes back as
                ' PayloadAlreadyProcessed.
                upResult = svcClient.Receive(chChallenge.Nonce, strAuth, soReceiverOrder, strRequestPayloadID, strSpotlessBranchID, strMincomAxis)
            Finally
                CloseOrAbort(svcClient)
            End Try

            If Not upResult.Successful Then
                Select Case upResult.ErrorType
                    Case AldaVel.UploadErrorEnum.GeneralFailure
                        Throw New SMSImportException(upResult.ErrorMessage, soOrder)
                    Case AldaVel.UploadErrorEnum.AuthenticationFailure
                        Throw New SMSImportException("Failed to authenticate client for remote upload.", soOrder)
                    Case AldaVel.UploadErrorEnum.CustomerNotFound
                        Throw New SMSImportCustomerNotFoundException(soOrder)
                    Case AldaVel.UploadErrorEnum.ProductNotFound
                        Dim colProducts As New List(Of SMSOrderItem)

                        For Each soiItem As SMSOrderItem In soOrder.OrderItems
                            If Not String.IsNullOrEmpty(soiItem.ProductCode) Then
                                If Not colProducts.Contains(soiItem) AndAlso upResult.FailedProducts.Contains(soiItem.ProductCode) Then
                                    colProducts.Add(soiItem)
                                End If
                            Else
                                If Not colProducts.Contains(soiItem) AndAlso upResult.FailedProducts.Contains("ID:" & CStr(soiItem.ProductID)) Then
                                    colProducts.Add(soiItem)
                                End If
                            End If
                        Next

                        Throw New SMSImportProductsNotFoundException(soOrder, colProducts)
                    ' On this remote path a repeated payload becomes a plain SMSImportException
                    ' with a fixed message. The local ImportSpotless throws
                    ' SMSImportPayloadAlreadyProcessedException instead.
                    Case AldaVel.UploadErrorEnum.PayloadAlreadyProcessed
                        Throw New SMSImportException("Payload has already been processed.", soOrder)
                    Case Else
                        Throw New SMSImportException(upResult.ErrorMessage, soOrder)
                End Select
            End If

            Return upResult.OrderID

        Catch ex As SMSImportCustomerNotFoundException
            Throw
        Catch ex As SMSImportProductsNotFoundException
            Throw
        Catch ex As SMSImportException
            Throw
        Catch ex As Exception
            ' As in ImportRemote, unexpected exceptions are reduced to their message inside an
            ' SMSImportException.
            Throw New SMSImportException(ex.Message, soOrder)
        End Try
    End Function

    ''' <summary>
    ''' Opens and owns both transactions, then hands the work to the ImportSpotless overload that
    ''' takes transactions. The duplicate check and all saves therefore commit or roll back
    ''' together.
    ''' </summary>
    Public Shared Function ImportSpotless(scSmsConnection As SqlConnection, _
                                          scPcsConnection As SqlConnection, _
                                          soOrder As SMSOrder, _
                                          strRequestPayloadID As String, _
                                          strSpotlessBranchID As String, _
                                          strMincomAxis As String) As Integer

        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    Dim iOrderID As Integer

                    ' Calls the caller-owned-transaction overload below. PCS is then committed
                    ' before SMS, as in the other wrappers.
                    iOrderID = ImportSpotless(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, strRequestPayloadID, strSpotlessBranchID, strMincomAxis)

                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()

                    Return iOrderID
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same as the overload above, except that it also takes blnIgnoreInactiveProducts.
    ''' </summary>
    Public Shared Function ImportSpotless(scSmsConnection As SqlConnection, _
                                          scPcsConnection As SqlConnection, _
                                          soOrder As SMSOrder, _
                                          strRequestPayloadID As String, _
                                          strSpotlessBranchID As String, _
                                          strMincomAxis As String, _
                                          blnIgnoreInactiveProducts As Boolean) As Integer

        Using stSmsTransaction As SqlTransaction = scSmsConnection.BeginTransaction()
            Using stPcsTransaction As SqlTransaction = scPcsConnection.BeginTransaction()
                Try
                    Dim iOrderID As Integer

                    iOrderID = ImportSpotless(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, strRequestPayloadID, strSpotlessBranchID, strMincomAxis, blnIgnoreInactiveProducts)

                    stPcsTransaction.Commit()
                    stSmsTransaction.Commit()

                    Return iOrderID
                Catch
                    RollbackOpen(stPcsTransaction, stSmsTransaction)

                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs in this order: reject a known payload ID, load the unit-of-measure map, import the
    ''' order, save one row per line, then save the payload record. The caller owns both
    ''' transactions.
    ''' </summary>
    Public Shared Function ImportSpotless(scSmsConnection As SqlConnection, _
                                          stSmsTransaction As SqlTransaction, _
                                          scPcsConnection As SqlConnection, _
                                          stPcsTransaction As SqlTransaction, _
                                          soOrder As SMSOrder, _
                                          strRequestPayloadID As String, _
                                          strSpotlessBranchID As String, _
                                          strMincomAxis As String) As Integer

        ' check order has been not previously processed
        Dim soSpotlessProcessedOrder As DbSmsSpotlessProcessedOrder

        ' The lookup runs inside the caller's SMS transaction, so it sees rows saved earlier in
        ' that same transaction.
        soSpotlessProcessedOrder = DbSmsSpotlessProcessedOrder.LoadByPayloadID(strRequestPayloadID, scSmsConnection, stSmsTransaction)

        If Not soSpotlessProcessedOrder Is Nothing Then
            ' Thrown before anything is written, so a repeated payload leaves both databases
            ' untouched.
            Throw New SMSImportPayloadAlreadyProcessedException(soOrder)
        End If

        Dim dicUnitOfMeasure As Dictionary(Of String, String)

        ' The map is loaded once per order and passed as ImportInternal's eighth argument. Every
        ' other path in this class passes Nothing there.
        dicUnitOfMeasure = DbSmsSpotlessUnitOfMeasure.LoadSpotlessToSmsDictionaryUpper(scSmsConnection, stSmsTransaction)

        Dim intLocalOrderID As Integer

        ' The inactive-products and seventh arguments are fixed at False here. Only the order ID
        ' is kept, and it links the rows saved below.
        intLocalOrderID = SMSImport.ImportInternal(scSmsConnection, stSmsTransaction, scPcsConnection, stPcsTransaction, soOrder, False, False, dicUnitOfMeasure).OrderID

        ' One processed-item row is saved for every incoming item, and this runs only after
        ' ImportInternal has returned the local order ID.
        For Each soiSpotlessOrderItem As SMSOrderItem In soOrder.OrderItems
            Dim soiLocalOrderItem As New DbSmsSpotlessProcessedOrderItem

            soiLocalOrderItem.OrderID = intLocalOrderID
            soiLocalOrderItem.ProductID = soiSpotlessOrderItem.ProductID
            ' The line number is stored as text. For example, a line number of 3 is saved as "3".
            soiLocalOrderItem.LineNumber = CStr(soiSpotlessOrderItem.SpotlessLineNum)

            soiLocalOrderItem.Save(scSmsConnection, stSmsTransaction)
        Next

        ' The payload record is saved last, in the same SMS transaction as the order. A rollback
        ' removes it too, and once it is committed, the same payload ID is rejected by the check
        ' above.
        soSpotlessProcessedOrder = New DbSmsSpotlessProcessedOrder

        soSpotlessProcessedOrder.PayloadID = strRequestPayloadID
        soSpotlessProcessedOrder.OrderID = intLocalOrderID
        soSpotlessProcessedOrder.BuyerOrderID = soOrder.OrderNumber
        soSpotlessProcessedOrder.SpotlessBranchID = strSpotlessBranchID
        soSpotlessProcessedOrder.MincomAxis = strMincomAxis

        soSpotlessProcessedOrder.Save(scSmsConnection, stSmsTransaction)

        Return intLocalOrderID
    End Function
End Class

' Runs SQL on a caller-supplied connection and optional transaction to build DbSmsProduct objects
' from reader rows, and to create and drop a #Source temp table holding product IDs. A # table
' exists only for its session, so the drop must follow the create on the same connection.
' GetLookupAsync builds on LoadAllAsync, grouping the loaded products by product ID.
Imports System.Data.SqlClient

Partial Friend Class DbSmsProduct
    Implements System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Inside stTransaction, a rollback also undoes the table's creation; a second call on the same
    ''' session fails because #Source already exists.
    ''' </summary>
    Protected Shared Async Function CreateDeleteSourceTempTableAsync(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As Task
        Dim scCommand As New SqlClient.SqlCommand("CREATE TABLE [#Source] ([ProductID] INT)", scConnection, stTransaction)
        
		Using scCommand
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync()
		End Using
    End Function
    
    ''' <summary>
    ''' Fails unless #Source exists on this connection's session, so it pairs with an earlier
    ''' CreateDeleteSourceTempTableAsync.
    ''' </summary>
    Protected Shared Async Function DropSourceTempTableAsync(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As Task
        Dim scCommand As New SqlClient.SqlCommand("DROP TABLE [#Source]", scConnection, stTransaction)
        
		Using scCommand
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync()
		End Using
    End Function
    
    Protected Shared Async Function LoadFromScalarAsync(ByVal scCommand As SqlClient.SqlCommand) As Task(Of Object)
		' Yields the first column of the first row, or Nothing when no rows come back.
		Return Await scCommand.ExecuteScalarAsync()
    End Function
    
    Protected Shared Async Function LoadFromCommandAsync(ByVal scCommand As SqlClient.SqlCommand) As Task(Of DbSmsProduct)
        Dim objTarget As DbSmsProduct = Nothing

        Using srReader As SqlClient.SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                ' Only the first row is read; further rows are ignored, and Nothing is returned
                ' when there are none.
                If Await srReader.ReadAsync() Then
                    objTarget = New DbSmsProduct(srReader)
                End If
            Finally
                srReader.Close()
            End Try
        End Using

        Return objTarget
    End Function
    
    Protected Shared Async Function LoadFromCommandListAsync(ByVal scCommand As SqlClient.SqlCommand) As Task(Of List(Of DbSmsProduct))
		Dim objTargets As New List(Of DbSmsProduct)
        
        Using srReader As SqlClient.SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                ' Each row becomes one product; no rows gives an empty list rather than Nothing.
                Do While Await srReader.ReadAsync()
                    objTargets.Add(New DbSmsProduct(srReader))
                Loop
            Finally
                srReader.Close()
            End Try
        End Using

		Return objTargets
    End Function
	
	Public Shared Async Function GetLookupAsync(ByVal scConnection As SqlClient.SqlConnection, Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Lookup(Of Integer, DbSmsProduct))
		Dim objTargets As List(Of DbSmsProduct) = Await DbSmsProduct.LoadAllAsync(scConnection, stTransaction)
	
		' Products that share an ID fall under one key, so two rows with ID 5 give two items for
		' key 5, and a missing key gives an empty sequence. The cast holds because
		' Enumerable.ToLookup returns a Lookup instance.
		Return CType(objTargets.ToLookup(Function(p As DbSmsProduct) p.m_intProductID), Lookup(Of Integer, DbSmsProduct))
	End Function
    
End Class

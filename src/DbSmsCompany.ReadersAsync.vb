' Async loaders that run a caller-prepared SqlCommand and map its results: a scalar value, a
' DbSmsCompany built from the first row, or a list with one DbSmsCompany per row.
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Class DbSmsCompany
	Implements INotifyPropertyChanged


	Protected Shared Async Function LoadFromScalarAsync(scCommand As SqlCommand) As Task(Of Object)
		Return Await scCommand.ExecuteScalarAsync()
	End Function
	Protected Shared Async Function LoadFromCommandAsync(scCommand As SqlCommand) As Task(Of DbSmsCompany)
		' Stays Nothing when the query returns no rows; any rows after the first are ignored.
		Dim dbiReturn As DbSmsCompany = Nothing

		Using drReader = Await scCommand.ExecuteReaderAsync()
			Try
				If Await drReader.ReadAsync Then
					dbiReturn = New DbSmsCompany(drReader)
				End If
			Finally
				drReader.Close()
			End Try
		End Using

		Return dbiReturn
	End Function
	Protected Shared Async Function LoadFromCommandListAsync(scCommand As SqlCommand) As Task(Of List(Of DbSmsCompany))
		' Returned empty, not Nothing, when no rows come back.
		Dim dbiResult As New List(Of DbSmsCompany)

		Using drReader = Await scCommand.ExecuteReaderAsync()
			Try
				Do While Await drReader.ReadAsync()
					dbiResult.Add(New DbSmsCompany(drReader))
				Loop
			Finally
				drReader.Close()
			End Try
		End Using

		Return dbiResult
	End Function


End Class

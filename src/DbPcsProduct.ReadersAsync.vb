' Builds DbPcsProduct objects asynchronously from the rows a SqlCommand returns, each through the
' constructor that reads the current reader row; one helper keeps the first row only, the other
' keeps every row.
Imports System.ComponentModel
Imports System.Data.SqlClient
Partial Friend Class DbPcsProduct
	Implements INotifyPropertyChanged

#Region "Async Methods"

	Protected Shared Async Function LoadFromCommandAsync(ByVal scCommand As SqlCommand) As Task(Of DbPcsProduct)

		Dim prodResult As DbPcsProduct = Nothing
		Using rdrData As SqlDataReader = Await scCommand.ExecuteReaderAsync
			Try
				' Rows after the first are ignored; with no rows the result stays Nothing.
				If Await rdrData.ReadAsync Then
					prodResult = New DbPcsProduct(rdrData)
				End If
			Finally
				rdrData.Close()
			End Try
		End Using

		Return prodResult

	End Function

	Protected Shared Async Function LoadFromCommandListAsync(ByVal scCommand As SqlCommand) As Task(Of List(Of DbPcsProduct))
		Dim lstProducts As New List(Of DbPcsProduct)
		Using rdrData As SqlDataReader = Await scCommand.ExecuteReaderAsync()
			Try
				Do While Await rdrData.ReadAsync
					lstProducts.Add(New DbPcsProduct(rdrData))
				Loop
			Finally
				rdrData.Close()
			End Try
		End Using
		' An empty result set yields an empty list rather than Nothing.
		Return lstProducts
	End Function

#End Region

End Class

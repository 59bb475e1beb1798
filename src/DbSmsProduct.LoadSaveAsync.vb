' Loads, counts, saves and deletes product records asynchronously over a SqlConnection, with an
' optional transaction. The shared loaders build a command with CreateCount or CreateSelect and
' pass it to the shared reader helpers. Instance SaveAsync chooses between insert and update from
' the m_blnIsNew and m_blnIsDirty flags. The list overloads send arrays to BulkMergeAsync or
' BulkDeleteAsync. Each command is disposed by its Using block after it is awaited.
Imports System.Data.SqlClient
Imports System.ComponentModel

Partial Friend Class DbSmsProduct
	Implements INotifyPropertyChanged

    Public Shared Async Function GetCountAsync(ByVal scConnection As SqlConnection,
        Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)

        Using cmdTemp As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CInt(Await LoadFromScalarAsync(cmdTemp))
        End Using

	End Function

    Public Shared Async Function LoadAllAsync(ByVal scConnection As SqlConnection,
        Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsProduct))

        Using cmdTemp As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(cmdTemp)
        End Using

	End Function

    Public Shared Async Function LoadByIDAsync(ByVal intProductID As Integer,
        ByVal scConnection As SqlConnection,
        Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsProduct)

        ' The ID goes in as a typed parameter rather than being concatenated into the filter text.
        Using cmdTemp As SqlCommand = CreateSelect(New String() {"[ProductID] = @ProductID"},
            New SqlParameter() {
				CreateParam("@ProductID", SqlDbType.Int, intProductID)
			},
            Nothing, scConnection, stTransaction)

            Return Await LoadFromCommandAsync(cmdTemp)
        End Using

	End Function

    Public Async Function SaveAsync(ByVal scConnection As SqlConnection,
        Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
        ' New is checked before dirty, so a record that is both new and dirty is inserted. A
        ' record that is neither costs no round trip.
        If (Me.m_blnIsNew) Then

            Using cmdTemp As SqlCommand = CreateInsert(scConnection, stTransaction)
                Me.SetParamsInsert(cmdTemp)
                ' The scalar returned by the insert command is written back as the key, so the
                ' next save after an edit updates that row.
                Me.ProductID = CInt(Await cmdTemp.ExecuteScalarAsync)
                ' The flags are cleared only after the command succeeds. An exception leaves them
                ' set, so a retry repeats the insert.
                Me.m_blnIsNew = False
                Me.m_blnIsDirty = False
            End Using

        ElseIf (Me.m_blnIsDirty) Then

            Using cmdTemp As SqlCommand = CreateUpdate(scConnection, stTransaction)
                Me.SetParamsUpdate(cmdTemp)
                Await cmdTemp.ExecuteNonQueryAsync
                Me.m_blnIsNew = False
                Me.m_blnIsDirty = False
            End Using

        End If
	End Function

    Public Async Function DeleteAsync(ByVal scConnection As SqlConnection,
        Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
        ' A record that was never saved has no row, so no delete command is sent.
        If Me.m_blnIsNew Then Exit Function

        Using cmdTemp As SqlCommand = CreateDelete(scConnection, stTransaction)
            Me.SetParamsDelete(cmdTemp)
            Await cmdTemp.ExecuteNonQueryAsync
        End Using
	End Function

    Public Shared Async Function SaveAsync(ByVal lstRecords As List(Of DbSmsProduct),
        ByVal scConnection As SqlConnection,
        Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Changes)

        ' Only new or dirty records are collected. For example, five records with two edited send
        ' a two-element array.
        Dim lstChangedRecords As New LinkedList(Of DbSmsProduct)
        For Each recProduct As DbSmsProduct In lstRecords
            If (recProduct.m_blnIsNew OrElse recProduct.m_blnIsDirty) Then lstChangedRecords.AddLast(recProduct)
        Next
        ' Differs from SyncAsync only in passing the filtered records and False as the fourth
        ' argument.
        Return Await BulkMergeAsync(lstChangedRecords.ToArray, True, True, False, scConnection, stTransaction)
    End Function

    Public Shared Async Function SyncAsync(ByVal lstRecords As List(Of DbSmsProduct),
        ByVal scConnection As SqlConnection,
        Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Changes)

        ' Every record is passed, including unchanged ones.
        Return Await BulkMergeAsync(lstRecords.ToArray, True, True, True, scConnection, stTransaction)
    End Function

    Public Shared Async Function DeleteAsync(ByVal lstRecords As List(Of DbSmsProduct),
        ByVal scConnection As SqlConnection,
        Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)

        Return Await BulkDeleteAsync(lstRecords.ToArray, scConnection, stTransaction)
    End Function

End Class

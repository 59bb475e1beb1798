' Persists DbSmsOrder records to SQL Server, either one at a time or in bulk. The single-record
' SaveAsync chooses insert or update from the new and dirty flags, and DeleteAsync skips records
' that were never stored. The list methods all go through bulk helpers: BulkMergeAsync fills a
' temp table, runs a merge command and then clears the flags on every record passed in. SaveAsync
' sends only new or dirty records with insert and update enabled, while SyncAsync sends the whole
' list and also passes True for the delete flag.
Partial Friend Class DbSmsOrder
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Async Function SaveAsync(scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task
        If m_blnIsNew = True Then
            ' Insert
            Using scCommand As SqlClient.SqlCommand = DbSmsOrder.CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                ' OrderID receives the first column of the first row returned by the insert
                ' command.
                OrderID = Await scCommand.ExecuteScalarAsync()
                ' Clearing both flags makes a repeated SaveAsync with no further changes send
                ' nothing.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty = True Then
            ' Update
            Using scCommand As SqlClient.SqlCommand = DbSmsOrder.CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Function

    Public Async Function DeleteAsync(scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task
        ' A record that was never saved has no row to delete, so no command is sent; the flags are
        ' left unchanged either way.
        If m_blnIsNew = False Then
            ' Delete
            Using scCommand As SqlClient.SqlCommand = DbSmsOrder.CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
            End Using
        End If
    End Function

    Public Shared Async Function SaveAsync(lstRecords As List(Of DbSmsOrder), scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Changes)
        Dim lstChanges As New LinkedList(Of DbSmsOrder)

        For Each dbRecord As DbSmsOrder In lstRecords
            ' For example, of three records where one is new, one is dirty and one is unchanged,
            ' only two reach the merge.
            If dbRecord.m_blnIsNew = True OrElse dbRecord.m_blnIsDirty = True Then
                ' Add rows to changes table
                lstChanges.AddLast(dbRecord)
            End If
        Next

        ' Save changes
        Return Await DbSmsOrder.BulkMergeAsync(lstChanges.ToArray(), True, True, False, scConnection, stTransaction)
    End Function

    Public Shared Async Function SyncAsync(lstRecords As List(Of DbSmsOrder), scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Changes)
        ' Save changes
        Return Await DbSmsOrder.BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
    End Function

    Public Shared Async Function DeleteAsync(lstRecords As List(Of DbSmsOrder), scConnection As SqlClient.SqlConnection, Optional stTransaction As SqlClient.SqlTransaction = Nothing) As Task(Of Integer)
        ' Delete changes
        Return Await DbSmsOrder.BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)
    End Function

    Private Shared Async Function BulkMergeAsync(atRecords() As DbSmsOrder, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlClient.SqlConnection, stTransaction As SqlClient.SqlTransaction) As Task(Of Changes)
        ' Create merge source temp table
        Await DbSmsOrder.CreateMergeSourceTempTableAsync(scConnection, stTransaction)

        ' Assigned only inside the Try, so the return below is reached only when the merge
        ' completes.
        Dim fcChanges As DbSmsOrder.Changes

        Try
            ' Upload records to temp table
            Await DbSmsOrder.UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)

            ' Create merge command
            Using scCommand As SqlClient.SqlCommand = DbSmsOrder.CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                ' Process merge
                fcChanges = Await DbSmsOrder.ProcessMergeAsync(atRecords, scCommand, scConnection, stTransaction)
            End Using
        Finally
            ' Runs in Finally so the temp table is dropped even when the upload or the merge
            ' throws.
            DbSmsOrder.DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' Upade flags
        For Each fmhRecord As DbSmsOrder In atRecords
            ' Reached only after a successful merge, so on an exception every record keeps its
            ' previous flags.
            fmhRecord.m_blnIsNew = False
            fmhRecord.m_blnIsDirty = False
        Next

        Return fcChanges
    End Function

End Class

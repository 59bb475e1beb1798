' Saves, syncs or deletes batches of detail records in bulk by staging them in a temporary table
' named "#Source" and running one server-side command against it. Each public entry point hands an
' array to a base routine. That routine creates the temp table, uploads the rows, runs the merge
' or delete command and drops the table in a Finally block. Merge output rows are counted by
' action into a Changes result, and a successful merge clears the new and dirty flags on every
' record passed in.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Valtatia.SMSOrders.DbConstants
Imports Valtatia.SMSOrders.WsSmsOrders

Partial Friend Class DbSmsOrderDetail
    Implements INotifyPropertyChanged

#Region "Standard Methods"
#Region "Database Updates"
    Public Shared Async Function SaveAsync(lstRecords As List(Of DbSmsOrderDetail), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        Dim lstMerge = New LinkedList(Of DbSmsOrderDetail)
        ' Only new or dirty records are staged, so unchanged rows cost nothing; an empty selection
        ' still runs the whole merge path.
        For Each tRecord In lstRecords
            If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then lstMerge.AddLast(tRecord)
        Next
        ' The flags enable insert and update but not delete.
        Return Await BulkMergeAsync(lstMerge.ToArray, True, True, False, scConnection, stTransaction)
    End Function
    Public Shared Async Function SyncAsync(lstRecords As List(Of DbSmsOrderDetail), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        ' Unlike SaveAsync, every record is staged, changed or not, and the delete flag is also
        ' set.
        Return Await BulkMergeAsync(lstRecords.ToArray, True, True, True, scConnection, stTransaction)
    End Function
    Public Shared Async Function DeleteAsync(lstRecords As List(Of DbSmsOrderDetail), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        Return Await BulkDeleteAsync(lstRecords.ToArray, scConnection, stTransaction)
    End Function
#End Region
#Region "Bulk Updates Base"
    Private Shared Async Function BulkMergeAsync(atRecords() As DbSmsOrderDetail, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)
        ' Creation happens before the Try, so if it fails no drop is attempted.
        Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)
        Dim tChanges As Changes
        Try
            Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)
            Using scMerge = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                tChanges = Await ProcessMergeAsync(atRecords, scMerge, scConnection, stTransaction)
            End Using
        Finally
            ' Dropping even when the upload or merge throws lets a later call on the same
            ' connection create "#Source" again.
            DropSourceTempTable(scConnection, stTransaction)
        End Try
        'Note: The following is safe as we're not likely to be in a transaction
        For Each tRecord In atRecords : tRecord.m_blnIsNew = False : tRecord.m_blnIsDirty = False : Next
        ' Flags are reset only when the merge completed without an exception.
        Return tChanges
    End Function
    Private Shared Async Function BulkDeleteAsync(atRecords() As DbSmsOrderDetail, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Integer)
        Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)
        Try
            Using tblChanges = CreateBulkDeleteTable()
                For Each tRecord In atRecords
                    Dim drChange = tblChanges.NewRow
                    ' SetRowDelete fills one staging row per record; duplicate records produce
                    ' duplicate rows.
                    tRecord.SetRowDelete(drChange)
                    tblChanges.Rows.Add(drChange)
                Next
                Using scBulk = New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    scBulk.DestinationTableName = "#Source"
                    ' Mapping by column name means the DataTable's column order need not match the
                    ' temp table's.
                    For Each tColumn As DataColumn In tblChanges.Columns
                        scBulk.ColumnMappings.Add(New SqlBulkCopyColumnMapping(tColumn.ColumnName, tColumn.ColumnName))
                    Next
                    scBulk.WriteToServer(tblChanges)
                End Using
            End Using
            Using scDelete = CreateBulkDelete(scConnection, stTransaction)
                ' The result is the affected-row count reported by the server.
                Return Await scDelete.ExecuteNonQueryAsync
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
    End Function
    Private Shared Async Function ProcessMergeAsync(atRecords() As DbSmsOrderDetail, scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)
        Dim intInserts As Integer = 0, intUpdates As Integer = 0, intDeletes As Integer = 0
        Using drMerge = Await scMerge.ExecuteReaderAsync
            Try
                While Await drMerge.ReadAsync
                    ' Only the first column of each output row is read; unknown actions are
                    ' ignored. For example, rows "INSERT", "update", "INSERT" give Changes(2, 1,
                    ' 0).
                    Select Case CStr(drMerge(0)).ToLower 'The returned action
                        Case "insert" : intInserts += 1
                        Case "update" : intUpdates += 1
                        Case "delete" : intDeletes += 1
                    End Select
                End While
            Finally
                ' Closing in Finally releases the reader even if ReadAsync throws.
                drMerge.Close()
            End Try
        End Using
        Return New Changes(intInserts, intUpdates, intDeletes)
    End Function
#End Region
#End Region
End Class

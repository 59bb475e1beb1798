' Async persistence for DbPcsProduct records against SQL Server: a single-record delete, plus
' list-level save, sync and delete that stage rows in a #Source temp table and then run one
' set-based command. Each bulk path creates the temp table, fills it, runs the command built by
' CreateBulkMerge or CreateBulkDelete, and drops the table in a Finally block. The caller's
' connection and optional transaction are passed to every step. After a merge succeeds, each
' uploaded record's new and dirty flags are cleared.
Imports System.Data.SqlClient

Partial Class DbPcsProduct
  Implements ComponentModel.INotifyPropertyChanged

  'pcs_product
  '================================================================================
  Public Async Function DeleteAsync( _
    ByVal scConnection As SqlConnection, _
    Optional ByVal stTransaction As SqlTransaction = Nothing) As Task

    ' A record that was never saved has no row to remove, so the method returns without contacting
    ' the database.
    If m_blnIsNew Then
      Exit Function
    End If

    Using cmdDelete As SqlCommand = CreateDelete(scConnection, stTransaction)

      SetParamsDelete(cmdDelete)

      Await cmdDelete.ExecuteNonQueryAsync()
    End Using
  End Function

  Public Shared Async Function SaveAsync( _
    ByVal lstRecords As List(Of DbPcsProduct), _
    ByVal scConnection As SqlConnection, _
    Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbPcsProduct.Changes)

    ' Only new or changed records are collected, so unchanged ones are never uploaded. For
    ' example, five records with one dirty and one new send two.
    Dim lst As New LinkedList(Of DbPcsProduct)

    For Each rec In lstRecords
      If rec.m_blnIsNew OrElse rec.m_blnIsDirty Then lst.AddLast(rec)
    Next

    ' Insert and update are enabled and delete is disabled.
    Return Await BulkMergeAsync(lst.ToArray(), True, True, False, scConnection, stTransaction)
  End Function

  Public Shared Async Function SyncAsync( _
    ByVal lstRecords As List(Of DbPcsProduct), _
    ByVal scConnection As SqlConnection, _
    Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbPcsProduct.Changes)

    ' Unlike SaveAsync, every record is sent, and the delete flag is turned on.
    Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
  End Function

  Public Shared Async Function DeleteAsync( _
    ByVal lstRecords As List(Of DbPcsProduct), _
    ByVal scConnection As SqlConnection, _
    Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)

    Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)
  End Function

  Private Shared Async Function BulkMergeAsync( _
    ByVal atRecords() As DbPcsProduct, _
    ByVal blnInsert As Boolean, _
    ByVal blnUpdate As Boolean, _
    ByVal blnDelete As Boolean, _
    ByVal scConnection As SqlConnection, _
    ByVal stTransaction As SqlTransaction) As Task(Of DbPcsProduct.Changes)

    Dim dcChanges As DbPcsProduct.Changes

    Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)

    Try
      Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)

      Using cmdMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)

        dcChanges = Await ProcessMergeAsync(atRecords, cmdMerge, scConnection, stTransaction)
      End Using

    Finally
      ' Dropping the table in Finally removes #Source even when the upload or merge throws, so a
      ' later call on the same connection can create it again.
      DropSourceTempTable(scConnection, stTransaction)
    End Try

    ' This loop is reached only if the merge completed, so after a failure the records keep their
    ' flags and can be saved again.
    For Each rec In atRecords
      rec.m_blnIsNew = False
      rec.m_blnIsDirty = False
    Next

    Return dcChanges
  End Function

  Private Shared Async Function BulkDeleteAsync( _
    ByVal atRecords() As DbPcsProduct, _
    ByVal scConnection As SqlConnection, _
    ByVal stTransaction As SqlTransaction) As Task(Of Integer)

    Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)

    Try
      Dim intRowsAffected As Integer
      Dim drRow As DataRow

      Using dt As DataTable = CreateBulkDeleteTable()

        For Each rec In atRecords
          drRow = dt.NewRow()
          rec.SetRowDelete(drRow)
          dt.Rows.Add(drRow)
        Next

        ' #Source is a session temp table, so the copy must use the same connection, and the same
        ' transaction, as the delete command that reads it.
        Using sbcData As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
          sbcData.DestinationTableName = "#Source"

          ' Columns are mapped by name, so the DataTable's column names must match the #Source
          ' columns.
          For Each dc As DataColumn In dt.Columns
            sbcData.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dc.ColumnName, dc.ColumnName))
          Next

          sbcData.WriteToServer(dt)
        End Using
      End Using

      Using cmdMerge As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
        ' The count is whatever the server reports for the delete statement.
        intRowsAffected = Await cmdMerge.ExecuteNonQueryAsync()
      End Using

      Return intRowsAffected

    Finally
      DropSourceTempTable(scConnection, stTransaction)
    End Try
  End Function
End Class

Imports System.Data.SqlClient

Partial Class DbPcsProductRetailSpecial
#Region "Async methods"
    ''' <summary>
    ''' Same steps and flag rules as BulkMerge. The flag loop runs only when the awaited merge
    ''' completes without error.
    ''' </summary>
    Private Shared Async Function BulkMergeAsync(atRecords As DbPcsProductRetailSpecial(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)
        ' tChanges is set only inside the Try, and any exception leaves the method after the drop,
        ' so the Return below is reached only when the upload and merge both succeed.
        Dim tChanges As Changes
        ' The temp table is created before the Try, so a failed CREATE does not attempt to drop a
        ' #Source table that was never made.
        Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)
        Try
            ' #Source starts empty, so all records are bulk copied into it before the merge
            ' command is built and run on the same connection and transaction.
            Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)
            ' The insert, update and delete switches are passed through unchanged, so SaveAsync's
            ' (True, True, False) and SyncAsync's (True, True, True) reach CreateBulkMerge as
            ' given.
            Using scCommand As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                tChanges = Await ProcessMergeAsync(atRecords, scCommand, scConnection, stTransaction)
            End Using
        Finally
            ' Visual Basic does not allow Await inside a Finally block, so the temp table is
            ' dropped with the synchronous call.
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' Every record in the array is marked saved, clean ones included. For example, a SyncAsync
        ' call with three records where one was already clean still ends with all three flags
        ' False.
        For Each dbRec As DbPcsProductRetailSpecial In atRecords
            dbRec.m_blnIsNew = False
            dbRec.m_blnIsDirty = False
        Next
        Return tChanges
    End Function

    ''' <summary>
    ''' Same lifecycle as BulkDelete. Returning inside the Using still runs the Finally drop after
    ''' the awaited DELETE.
    ''' </summary>
    Private Shared Async Function BulkDeleteAsync(atRecords As DbPcsProductRetailSpecial(), scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Integer)
        ' The delete temp table holds only the two key columns, product code and company ID, which
        ' is all the delete upload writes.
        Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)
        Try
            ' CreateBulkDeleteTable supplies the column layout, and SetRowDelete fills one row per
            ' record, so the DataTable holds exactly one row for each record in atRecords.
            Using dtTemp As DataTable = CreateBulkDeleteTable(), _
                  bcBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                Dim drRow As DataRow
                For Each oRecord As DbPcsProductRetailSpecial In atRecords
                    drRow = dtTemp.NewRow
                    oRecord.SetRowDelete(drRow)
                    dtTemp.Rows.Add(drRow)
                Next

                ' #Source is a session temp table, so it can be seen here only because the bulk
                ' copy uses the same connection and transaction that created it.
                bcBulkCopy.DestinationTableName = "#Source"
                ' Mapping each column by name lets SqlBulkCopy match DataTable columns to #Source
                ' columns regardless of their order. Without mappings it would match them by
                ' ordinal.
                For Each fldField As DataColumn In dtTemp.Columns
                    bcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(fldField.ColumnName, fldField.ColumnName))
                Next

                ' This write is synchronous, so every row is in #Source before the delete command
                ' is created.
                bcBulkCopy.WriteToServer(dtTemp)
            End Using

            Using scCommand As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' The Integer returned is the affected-row count that ExecuteNonQueryAsync reports
                ' for the delete command.
                Return Await scCommand.ExecuteNonQueryAsync
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
    End Function
    ''' <summary>
    ''' Same counting as ProcessMerge, since $action comes back upper case.
    ''' </summary>
    Private Shared Async Function ProcessMergeAsync(atRecords As DbPcsProductRetailSpecial(), scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)
        ' The counters start at zero, so a merge that outputs no rows returns Changes(0, 0, 0).
        Dim intInserts As Integer, intUpdates As Integer, intDeletes As Integer
        ' The merge is executed as a reader so that each row it outputs can be counted.
        Using drChanges As SqlDataReader = Await scMerge.ExecuteReaderAsync
            Try
                Do While Await drChanges.ReadAsync
                    ' The first column is lower-cased before matching, and values other than the
                    ' three actions are ignored. For example, output rows INSERT, UPDATE, UPDATE
                    ' give Changes(1, 2, 0).
                    Select Case CStr(drChanges(0)).ToLower
                        Case "insert"
                            intInserts += 1
                        Case "update"
                            intUpdates += 1
                        Case "delete"
                            intDeletes += 1
                    End Select
                Loop
            Finally
                ' The reader is closed before the method returns, which frees the connection so
                ' the DROP in the caller's Finally block can run on it.
                drChanges.Close()
            End Try
        End Using

        Return New Changes(intInserts, intUpdates, intDeletes)
    End Function

    ''' <summary>
    ''' Same row layout and name mapping as UploadMergeRecordsToTemp, with the write awaited.
    ''' </summary>
    Private Shared Async Function UploadMergeRecordsToTempAsync(atRecords As DbPcsProductRetailSpecial(), scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        ' CreateBulkMergeTable defines the columns, and SetRowMerge writes one row per record in
        ' array order.
        Using dtTemp As DataTable = CreateBulkMergeTable(), _
              bcBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
            Dim drRow As DataRow
            For Each oRecord In atRecords
                drRow = dtTemp.NewRow
                oRecord.SetRowMerge(drRow)
                dtTemp.Rows.Add(drRow)
            Next

            ' The destination resolves to the temp table created by
            ' CreateMergeSourceTempTableAsync on this same session.
            bcBulkCopy.DestinationTableName = "#Source"
            For Each fldField As DataColumn In dtTemp.Columns
                bcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(fldField.ColumnName, fldField.ColumnName))
            Next

            ' Awaiting the write ensures all rows are on the server before ProcessMergeAsync runs
            ' the merge.
            Await bcBulkCopy.WriteToServerAsync(dtTemp)
        End Using
    End Function


    ''' <summary>
    ''' Must create the same columns as CreateMergeSourceTempTable, because the same upload and
    ''' merge code runs against it.
    ''' </summary>
    Protected Shared Async Function CreateMergeSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        ' __RecordIndex__ is an identity column starting at 0 and increasing by 1, and the server
        ' fills it rather than the upload. The modified-flag column is NOT NULL, so every uploaded
        ' row must supply a value for it.
        Dim strSQL As String = "CREATE TABLE [#Source] ([fldProductCode] VARCHAR(MAX), [fldProductRetailSpecialCompanyID] BIGINT, [fldProductRetailSpecialStartDate] DATETIME, [fldProductRetailSpecialEndDate] DATETIME, [fldProductRetailSpecialPrice] SMALLMONEY, [fldProductRetailSpecialDateDependent] BIT, [fldProductRetailSpecialActive] BIT, [fldProductRetailSpecialCost] SMALLMONEY, [ProductRetailNormalPrice] DECIMAL(29,9), [ProductRetailNormalCost] DECIMAL(29,9), [ProductRetailSpecialPrice] DECIMAL(29,9), [ProductRetailSpecialCost] DECIMAL(29,9), [ProductRetailSpecialModified] DATETIME, [ProductRetailSpecialID] UNIQUEIDENTIFIER, [ProductRetailDescriptionID] UNIQUEIDENTIFIER, [ProductRetailSpecialLock] BIT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [" & BULK_MERGE_MODIFIED_FLAG_FIELD & "] BIT NOT NULL)"

        Using scCommand As SqlCommand = New SqlCommand(strSQL, scConnection, stTransaction)
            ' CommandTimeout is measured in seconds, so SQLTIMEOUT sets the limit for the CREATE
            ' statement.
            scCommand.CommandTimeout = SQLTIMEOUT

            Await scCommand.ExecuteNonQueryAsync
        End Using
    End Function
    ''' <summary>
    ''' Creates a #Source table with only the two key columns that BulkDeleteAsync uploads.
    ''' </summary>
    Protected Shared Async Function CreateDeleteSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        Dim strSQL As String = "CREATE TABLE [#Source] ([fldProductCode] VARCHAR(MAX), [fldProductRetailSpecialCompanyID] BIGINT)"

        Using scCommand As SqlCommand = New SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            Await scCommand.ExecuteNonQueryAsync
        End Using
    End Function

    ''' <summary>
    ''' Runs the same DROP as the synchronous drop but awaits it. It fails if no #Source table
    ''' exists on this session.
    ''' </summary>
    Protected Shared Async Function DropSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
        Dim strSQL As String = "DROP TABLE [#Source]"

        Using scCommand As SqlCommand = New SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            Await scCommand.ExecuteNonQueryAsync
        End Using
    End Function

#End Region

#Region "Async Shared Methods"
    Protected Shared Async Function LoadFromScalarAsync(scCommand As SqlCommand) As Task(Of Object)
        ' ExecuteScalarAsync returns the first column of the first row, or Nothing when the query
        ' returns no rows.
        Return Await scCommand.ExecuteScalarAsync
    End Function

    ''' <summary>
    ''' Uses the positional constructor, so the command must select columns in EscapedSelectFields
    ''' order. Returns Nothing when no row is read.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandAsync(scCommand As SqlCommand) As Task(Of DbPcsProductRetailSpecial)
        ' oResult stays Nothing unless a row is read. Only the first row is used, and any further
        ' rows are ignored.
        Dim oResult As DbPcsProductRetailSpecial = Nothing

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync
            Try
                If Await drReader.ReadAsync Then
                    oResult = New DbPcsProductRetailSpecial(drReader)
                End If
            Finally
                drReader.Close()
            End Try
        End Using
        Return oResult
    End Function

    ''' <summary>
    ''' Returns an empty list when the query yields no rows.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandListAsync(scCommand As SqlCommand) As Task(Of List(Of DbPcsProductRetailSpecial))
        ' Each row read adds one record, so the list keeps the reader's row order.
        Dim lstResult As New List(Of DbPcsProductRetailSpecial)

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync
            Try
                Do While Await drReader.ReadAsync
                    lstResult.Add(New DbPcsProductRetailSpecial(drReader))
                Loop
            Finally
                drReader.Close()
            End Try
        End Using
        Return lstResult
    End Function
#End Region

#Region "non-SqlGen Async methods"
    ''' <summary>
    ''' Same filter as LoadAllActive, read asynchronously.
    ''' </summary>
    Public Shared Async Function LoadAllActiveAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbPcsProductRetailSpecial))
        ' The active filter is a fixed SQL condition, so no parameters are passed.
        Using scCommand As SqlCommand = CreateSelect(New String() {"[fldProductRetailSpecialActive] = 1"}, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function
#End Region

#Region "Summary queries Async"
    ''' <summary>
    ''' The Object result of COUNT(*) is converted to Integer on return.
    ''' </summary>
    Public Shared Async Function GetCountAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        ' Passing Nothing for the filter parameters counts every row in the table.
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromScalarAsync(scCommand)
        End Using
    End Function

    Public Shared Async Function LoadAllAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbPcsProductRetailSpecial))
        ' Passing Nothing for filter, parameters and third argument selects every row.
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function


    ''' <summary>
    ''' Returns Nothing when no row has this key pair.
    ''' </summary>
    Public Shared Async Function LoadByIDAsync(strfldProductCode As String, lngfldProductRetailSpecialCompanyID As Int64, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of DbPcsProductRetailSpecial)
        ' Both key parts are sent as parameters, product code as VarChar and company ID as BigInt,
        ' so both must match for a row to load.
        Using scCommand As SqlCommand = CreateSelect(New String() {"[fldProductCode] = @fldProductCode", "[fldProductRetailSpecialCompanyID] = @fldProductRetailSpecialCompanyID"}, New SqlParameter() {CreateParam("@fldProductCode", SqlDbType.VarChar, strfldProductCode), CreateParam("@fldProductRetailSpecialCompanyID", SqlDbType.BigInt, lngfldProductRetailSpecialCompanyID)}, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandAsync(scCommand)
        End Using
    End Function
#End Region

#Region "Save and delete Async"
    ''' <summary>
    ''' Same rules as Save. The flags change only after the awaited command completes without error.
    ''' </summary>
    Public Async Function SaveAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
        ' The new flag is checked first, so a record that is both new and dirty is inserted, not
        ' updated. A record with neither flag set sends no command.
        If m_blnIsNew Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                Await scCommand.ExecuteNonQueryAsync

                ' The flags are cleared only after the insert is awaited, so if it throws, the
                ' record stays new and the next SaveAsync retries the insert.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                Await scCommand.ExecuteNonQueryAsync

                ' A failed update leaves the record dirty, so the next SaveAsync retries the
                ' update.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Function


    ''' <summary>
    ''' Same as Delete: a record that was never saved sends no command.
    ''' </summary>
    Public Async Function DeleteAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
        ' The new flag is the only check, so a saved record is deleted even if it is also dirty.
        If Not m_blnIsNew Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                Await scCommand.ExecuteNonQueryAsync
            End Using
        End If
    End Function
#End Region

#Region "Bulk save and delete async"
    ''' <summary>
    ''' Only new or dirty records are uploaded, and no rows are deleted.
    ''' </summary>
    Public Shared Async Function SaveAsync(lstRecords As List(Of DbPcsProductRetailSpecial), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        ' Clean records are left out. For example, from five records with two new and one dirty,
        ' three are uploaded, and a list with no changes runs the merge with zero rows.
        Dim lstSaveRecords As New LinkedList(Of DbPcsProductRetailSpecial)

        For Each oRecord In lstRecords
            If oRecord.m_blnIsNew OrElse oRecord.m_blnIsDirty Then lstSaveRecords.AddLast(oRecord)
        Next

        ' The delete switch is False, so table rows not in the upload are left untouched.
        Return Await BulkMergeAsync(lstSaveRecords.ToArray, True, True, False, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Same as Sync: table rows whose key pair is absent from the list are deleted across all
    ''' products and companies, and an empty list empties the table.
    ''' </summary>
    Public Shared Async Function SyncAsync(lstRecords As List(Of DbPcsProductRetailSpecial), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        ' Clean records are uploaded too, so their key pairs count as present and their rows are
        ' not deleted.
        Return Await BulkMergeAsync(lstRecords.ToArray, True, True, True, scConnection, stTransaction)
    End Function

    Public Shared Async Function DeleteAsync(lstRecords As List(Of DbPcsProductRetailSpecial), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        ' Every record in the list is uploaded without checking its flags, unlike the instance
        ' DeleteAsync, and no record's flags are changed.
        Return Await BulkDeleteAsync(lstRecords.ToArray, scConnection, stTransaction)
    End Function
#End Region
End Class

' Async loading, saving and deleting of company records, both singly and in batches, over a
' SqlConnection and optional transaction supplied by the caller. Single-record saves use the
' private m_blnIsNew and m_blnIsDirty flags to choose between an insert, an update or no database
' call, and clear both flags once the command succeeds. Batch saves and syncs go through
' BulkMergeAsync, which creates a temp table, uploads the records into it, runs a merge command,
' and then drops the temp table whether or not the merge succeeded.
Imports System.Data.SqlClient
Imports Valtatia.DBTools

Partial Class DbSmsCompany
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Load"


    Public Shared Async Function LoadByIDAsync( _
            ByVal intCompanyID As Int32, _
            ByVal scConnection As SqlClient.SqlConnection, _
            Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) _
            As Task(Of DbSmsCompany)

        ' The select filters on a single CompanyID condition, with the ID passed as an Int
        ' parameter rather than joined into the SQL text.
        Using cmdTemp As SqlCommand = CreateSelect( _
            New String() {"[CompanyID] = @CompanyID"}, _
            New SqlParameter() {CreateParam("@CompanyID", SqlDbType.Int, intCompanyID)}, _
            Nothing, scConnection, stTransaction)

            Return Await LoadFromCommandAsync(cmdTemp)
        End Using
    End Function


#End Region

#Region "Insert, Update and Delete"


    Public Async Function SaveAsync( _
            ByVal scConnection As SqlClient.SqlConnection, _
            Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) _
            As Task

        ' A new record is inserted even when it is not dirty, an existing dirty record is updated,
        ' and a clean existing record causes no database call at all.
        If Me.m_blnIsNew Then

            Using cmdInsert As SqlCommand = CreateInsert( _
                scConnection, stTransaction)

                SetParamsInsert(cmdInsert)
                ' The insert command's scalar result becomes the record's key, and CInt must
                ' convert it before the flags below are cleared, so an insert that fails or
                ' returns no value leaves the record still marked new.
                Me.CompanyID = _
                    CInt(Await cmdInsert.ExecuteScalarAsync())
                Me.m_blnIsNew = False
                Me.m_blnIsDirty = False
            End Using

        ElseIf Me.m_blnIsDirty Then

            Using cmdUpdate As SqlCommand = CreateUpdate( _
                scConnection, stTransaction)

                SetParamsUpdate(cmdUpdate)
                Await cmdUpdate.ExecuteNonQueryAsync()
                Me.m_blnIsNew = False
                Me.m_blnIsDirty = False
            End Using

        End If

    End Function


    Public Async Function DeleteAsync( _
            ByVal scConnection As SqlClient.SqlConnection, _
            Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) _
            As Task

        ' A record that was never saved has no row, so nothing is sent; the flags are not changed
        ' after a delete.
        If Not Me.m_blnIsNew Then

            Using cmdDelete As SqlCommand = CreateDelete( _
            scConnection, stTransaction)

                SetParamsDelete(cmdDelete)
                Await cmdDelete.ExecuteNonQueryAsync()
            End Using

        End If


    End Function


#End Region

#Region "Batch Operations"

    ''' <summary>
    ''' Saves or Updates a set of DbSmsCompany records depending on the value of IsNew.
    ''' </summary>
    ''' <remarks>
    ''' This wil users BulkInsert / MERGE for the best performance.
    ''' </remarks>
    Public Shared Async Function SaveAsync( _
            ByVal lstRecords As List(Of DbSmsCompany), _
            ByVal scConnection As SqlClient.SqlConnection, _
            Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) _
            As Task(Of DbSmsCompany.Changes)

        ' Only new or dirty records are collected, so clean records are never uploaded, and with
        ' the delete argument false, rows missing from the list are left alone.
        Dim lstToMerge As New LinkedList(Of DbSmsCompany)
        For Each rec In lstRecords
            If rec.m_blnIsNew OrElse rec.m_blnIsDirty Then
                lstToMerge.AddLast(rec)
            End If
        Next

        Return Await BulkMergeAsync( _
            lstToMerge.ToArray, True, True, False, _
            scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Updates, Inserts or Deletes a set of DbSmsCompany records to match the
    ''' provided list of records.
    ''' </summary>
    ''' <remarks>
    ''' This wil users BulkInsert / Delete / MERGE for the best performance.
    ''' </remarks>
    Public Shared Async Function SyncAsync( _
            ByVal lstRecords As List(Of DbSmsCompany), _
            ByVal scConnection As SqlClient.SqlConnection, _
            Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) _
            As Task(Of DbSmsCompany.Changes)

        ' Unlike the batch save, the whole list is sent, clean records included, and the delete
        ' argument is true.
        Return Await BulkMergeAsync( _
            lstRecords.ToArray, True, True, True, _
            scConnection, stTransaction)

    End Function


    Public Shared Async Function DeleteAsync( _
            ByVal lstRecords As List(Of DbSmsCompany), _
            ByVal scConnection As SqlClient.SqlConnection, _
            Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) _
            As Task(Of Integer)

        Return Await BulkDeleteAsync(lstRecords.ToArray, scConnection, stTransaction)

    End Function


    Private Shared Async Function BulkMergeAsync( _
            ByVal atRecords As DbSmsCompany(), _
            ByVal blnInsert As Boolean, _
            ByVal blnUpdate As Boolean, _
            ByVal blnDelete As Boolean, _
            ByVal scConnection As SqlConnection, _
            ByVal stTransaction As SqlTransaction) _
            As Task(Of DbSmsCompany.Changes)

        Dim chgs As DbSmsCompany.Changes

        ' The temp table is created before the Try, so if creating it fails, no drop is attempted.
        Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)
        Try
            Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)
            Using cmdMerge As SqlCommand = CreateBulkMerge( _
                blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)

                chgs = Await ProcessMergeAsync( _
                    atRecords, cmdMerge, scConnection, stTransaction)
            End Using

        Finally
            ' The Finally block drops the temp table even when the upload or the merge throws.
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' The flags are reset only after the merge succeeds, so after a failure the records keep
        ' their flags and a later save sends them again.
        For Each rec In atRecords
            rec.m_blnIsNew = False
            rec.m_blnIsDirty = False
        Next

        Return chgs

    End Function


#End Region

End Class

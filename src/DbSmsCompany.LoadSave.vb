' Maps DbSmsCompany records to and from a SQL Server Company table, either one record at a time or
' in bulk. Single-record Save and Delete choose INSERT, UPDATE or DELETE from the m_blnIsNew and
' m_blnIsDirty flags. Bulk operations first create a session-local #Source temp table, fill it
' with SqlBulkCopy from a DataTable built by SetRowMerge or SetRowDelete, and then run one
' set-based command against it. The Finally blocks drop the temp table again. The flags are
' cleared only after a write succeeds, so a failed call leaves records still marked for the next
' save.
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Friend Class DbSmsCompany
    Implements INotifyPropertyChanged

#Region " Database Mapping "

    ''' <summary>
    ''' Fills a bulk-merge DataRow by ordinal, so the index order here must match the column order
    ''' of the table from CreateBulkMergeTable. The column names from that table then drive the
    ''' SqlBulkCopy mappings. For nullable value fields, both branches are wrapped in an Object
    ''' array so that If has a common Object type. For example, a status of Nothing stores
    ''' DBNull.Value and 3 stores a boxed Short 3. String fields that are Nothing likewise become
    ''' DBNull.Value.
    ''' </summary>
    Protected Sub SetRowMerge(ByVal drRow As DataRow)
        ' The first thirteen values are written without a null check, unlike the nullable and
        ' string fields that follow.
        drRow(0) = m_intCompanyID
        drRow(1) = m_intSuburbID
        drRow(2) = m_strCompanyName
        drRow(3) = m_strCompanyAddress
        drRow(4) = m_intStateID
        drRow(5) = m_shtCompanyPricingLevel
        drRow(6) = m_blnCompanyInactive
        drRow(7) = m_strCompanyWebsite
        drRow(8) = m_intCompanyTruckRunNo
        drRow(9) = m_intCompanyDeliveryPriority
        drRow(10) = m_lngCompanyTerminalNo
        drRow(11) = m_shtCompanyTypeID
        drRow(12) = m_strCompanyCode
        drRow(13) = If(m_strCompanyPostalAddress Is Nothing, DBNull.Value, CType(m_strCompanyPostalAddress, Object))
        drRow(14) = If(m_shtCompanyStatus.HasValue, New Object() {m_shtCompanyStatus.Value}, New Object() {DBNull.Value})(0)
        drRow(15) = If(m_dCompanyEditDate.HasValue, New Object() {m_dCompanyEditDate.Value}, New Object() {DBNull.Value})(0)
        drRow(16) = If(m_decCompanyRebate.HasValue, New Object() {m_decCompanyRebate.Value}, New Object() {DBNull.Value})(0)
        drRow(17) = If(m_intGroupID.HasValue, New Object() {m_intGroupID.Value}, New Object() {DBNull.Value})(0)
        drRow(18) = If(m_strCompanyCreditDays Is Nothing, DBNull.Value, CType(m_strCompanyCreditDays, Object))
        drRow(19) = If(m_blnCompanyRequiresOrderNo.HasValue, New Object() {m_blnCompanyRequiresOrderNo.Value}, New Object() {DBNull.Value})(0)
        drRow(20) = If(m_strCompanyEmailAddress Is Nothing, DBNull.Value, CType(m_strCompanyEmailAddress, Object))
        drRow(21) = If(m_strCompanyFax Is Nothing, DBNull.Value, CType(m_strCompanyFax, Object))
        drRow(22) = If(m_strCompanyTel Is Nothing, DBNull.Value, CType(m_strCompanyTel, Object))
        drRow(23) = If(m_strCompanyCustomText3 Is Nothing, DBNull.Value, CType(m_strCompanyCustomText3, Object))
        drRow(24) = If(m_strCompanyCustomText2 Is Nothing, DBNull.Value, CType(m_strCompanyCustomText2, Object))
        drRow(25) = If(m_strCompanyCustomText1 Is Nothing, DBNull.Value, CType(m_strCompanyCustomText1, Object))
        drRow(26) = If(m_strCompanyCustomText5 Is Nothing, DBNull.Value, CType(m_strCompanyCustomText5, Object))
        drRow(27) = If(m_strCompanyCustomText4 Is Nothing, DBNull.Value, CType(m_strCompanyCustomText4, Object))
        drRow(28) = If(m_dCompanyStandingOrderNoDate.HasValue, New Object() {m_dCompanyStandingOrderNoDate.Value}, New Object() {DBNull.Value})(0)
        drRow(29) = If(m_strCompanyStandingOrderNo Is Nothing, DBNull.Value, CType(m_strCompanyStandingOrderNo, Object))
        drRow(30) = If(m_strCompanyNote Is Nothing, DBNull.Value, CType(m_strCompanyNote, Object))
        drRow(31) = If(m_blnCompanyIsSynch.HasValue, New Object() {m_blnCompanyIsSynch.Value}, New Object() {DBNull.Value})(0)
        drRow(32) = If(m_blnCompanyIsEnableCarton.HasValue, New Object() {m_blnCompanyIsEnableCarton.Value}, New Object() {DBNull.Value})(0)
        drRow(33) = If(m_intHQID.HasValue, New Object() {m_intHQID.Value}, New Object() {DBNull.Value})(0)
        drRow(34) = If(m_strCompanyReferenceCode Is Nothing, DBNull.Value, CType(m_strCompanyReferenceCode, Object))
        drRow(35) = If(m_intHooksOnLoan.HasValue, New Object() {m_intHooksOnLoan.Value}, New Object() {DBNull.Value})(0)
        drRow(36) = If(m_decCompanyDiscount.HasValue, New Object() {m_decCompanyDiscount.Value}, New Object() {DBNull.Value})(0)
        drRow(37) = If(m_strCompanyOrderNote Is Nothing, DBNull.Value, CType(m_strCompanyOrderNote, Object))
        drRow(38) = If(m_strCompanySalesNote Is Nothing, DBNull.Value, CType(m_strCompanySalesNote, Object))
        drRow(39) = If(m_strCompanyEntity Is Nothing, DBNull.Value, CType(m_strCompanyEntity, Object))
        drRow(40) = If(m_strCompanyPostcode Is Nothing, DBNull.Value, CType(m_strCompanyPostcode, Object))
        drRow(41) = If(m_strCompanyContact Is Nothing, DBNull.Value, CType(m_strCompanyContact, Object))
        drRow(42) = If(m_gCountryID.HasValue, New Object() {m_gCountryID.Value}, New Object() {DBNull.Value})(0)
        drRow(43) = If(m_blnExcludeExport.HasValue, New Object() {m_blnExcludeExport.Value}, New Object() {DBNull.Value})(0)
        drRow(44) = If(m_blnCompanyNotifyBackOrder.HasValue, New Object() {m_blnCompanyNotifyBackOrder.Value}, New Object() {DBNull.Value})(0)
        drRow(45) = If(m_blnCompanyReqCtnPacking.HasValue, New Object() {m_blnCompanyReqCtnPacking.Value}, New Object() {DBNull.Value})(0)
        drRow(46) = If(m_intSiteID.HasValue, New Object() {m_intSiteID.Value}, New Object() {DBNull.Value})(0)
        drRow(47) = If(m_dCompanyModified.HasValue, New Object() {m_dCompanyModified.Value}, New Object() {DBNull.Value})(0)
        drRow(48) = If(m_blnCompanyEmailOnExport.HasValue, New Object() {m_blnCompanyEmailOnExport.Value}, New Object() {DBNull.Value})(0)
        drRow(49) = If(m_decCompanyMargin.HasValue, New Object() {m_decCompanyMargin.Value}, New Object() {DBNull.Value})(0)
        drRow(50) = If(m_strCompanyExoAccNo Is Nothing, DBNull.Value, CType(m_strCompanyExoAccNo, Object))
        drRow(51) = If(m_strCompanyConsumerKey Is Nothing, DBNull.Value, CType(m_strCompanyConsumerKey, Object))
        drRow(52) = If(m_strCompanyConsumerSecret Is Nothing, DBNull.Value, CType(m_strCompanyConsumerSecret, Object))
        drRow(53) = If(m_strCompanyABN Is Nothing, DBNull.Value, CType(m_strCompanyABN, Object))
        drRow(54) = If(m_blnCompanyEnableBatchLot.HasValue, New Object() {m_blnCompanyEnableBatchLot.Value}, New Object() {DBNull.Value})(0)
        drRow(55) = If(m_intFreightCompanyID.HasValue, New Object() {m_intFreightCompanyID.Value}, New Object() {DBNull.Value})(0)
        drRow(56) = If(m_strVendorNo Is Nothing, DBNull.Value, CType(m_strVendorNo, Object))
        drRow(57) = If(m_strVendorName Is Nothing, DBNull.Value, CType(m_strVendorName, Object))
        drRow(58) = If(m_strSalesForceAccountSFID Is Nothing, DBNull.Value, CType(m_strSalesForceAccountSFID, Object))
        drRow(59) = If(m_strSaleManager Is Nothing, DBNull.Value, CType(m_strSaleManager, Object))
        drRow(60) = If(m_blnExcludeEmailInvoice.HasValue, New Object() {m_blnExcludeEmailInvoice.Value}, New Object() {DBNull.Value})(0)
        drRow(61) = If(m_strCompanyCurrencyCode Is Nothing, DBNull.Value, CType(m_strCompanyCurrencyCode, Object))
        drRow(62) = If(m_blnIsDistributionCentre.HasValue, New Object() {m_blnIsDistributionCentre.Value}, New Object() {DBNull.Value})(0)
        drRow(63) = If(m_intPaymentTermID.HasValue, New Object() {m_intPaymentTermID.Value}, New Object() {DBNull.Value})(0)
        drRow(64) = If(m_intIncotermID.HasValue, New Object() {m_intIncotermID.Value}, New Object() {DBNull.Value})(0)
        drRow(65) = If(m_intMinDeliveryDays.HasValue, New Object() {m_intMinDeliveryDays.Value}, New Object() {DBNull.Value})(0)
        drRow(66) = If(m_strIntegrationSystemCompanyID Is Nothing, DBNull.Value, CType(m_strIntegrationSystemCompanyID, Object))
        ' The last slot carries the dirty flag into the #Source column [__MODIFIED__], which is
        ' declared NOT NULL, so this value must never be DBNull.
        drRow(67) = m_blnIsDirty
    End Sub

    ''' <summary>
    ''' Only the key is needed for a bulk delete, matching the single-column #Source table from
    ''' CreateDeleteSourceTempTable.
    ''' </summary>
    Protected Sub SetRowDelete(ByVal drRow As DataRow)
        drRow(0) = m_intCompanyID
    End Sub

    ''' <summary>
    ''' Builds a count command with no filter and no ordering, so the result covers every Company
    ''' row visible within the given transaction.
    ''' </summary>
    Public Shared Function GetCount(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer
        Using scCommand As SqlCommand = DbSmsCompany.CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CType(DbSmsCompany.LoadFromScalar(scCommand), Integer)
        End Using
    End Function

    ''' <summary>
    ''' Passes Nothing for the filter, parameters and third argument of CreateSelect, so every row
    ''' is read into new records.
    ''' </summary>
    Public Shared Function LoadAll(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As List(Of DbSmsCompany)
        Using scCommand As SqlCommand = DbSmsCompany.CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return DbSmsCompany.LoadFromCommandList(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' The ID goes through a typed Int parameter rather than being spliced into the filter text.
    ''' </summary>
    Public Shared Function LoadByID(ByVal intCompanyID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As DbSmsCompany
        Using scCommand As SqlCommand = DbSmsCompany.CreateSelect(New String() {"[CompanyID] = @CompanyID"}, New SqlParameter() {DbSmsCompany.CreateParam("@CompanyID", SqlDbType.Int, intCompanyID)}, Nothing, scConnection, stTransaction)
            Return DbSmsCompany.LoadFromCommand(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' A new record is inserted even if it is not dirty; an existing record is written only when
    ''' dirty. A record that is neither new nor dirty causes no database call.
    ''' </summary>
    Public Sub Save(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)
        If (m_blnIsNew) Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                ' The scalar returned by the insert command is taken as the generated key and
                ' written back through the CompanyID property.
                Me.CompanyID = CType(scCommand.ExecuteScalar(), Integer)
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf (m_blnIsDirty) Then
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                scCommand.ExecuteNonQuery()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Sub

    ''' <summary>
    ''' A record still marked new is skipped, since it has no row to remove. The flags are not
    ''' changed after a delete.
    ''' </summary>
    Public Sub Delete(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)
        If (Not m_blnIsNew) Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                scCommand.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Only new or dirty records are sent, so an unchanged list still runs the temp table and merge
    ''' steps but with zero uploaded rows. The delete flag is False here, unlike in Sync.
    ''' </summary>
    Public Shared Function Save(ByVal lstRecords As List(Of DbSmsCompany), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes
        Dim lstModified As New LinkedList(Of DbSmsCompany)

        For Each tRecord As DbSmsCompany In lstRecords
            If (tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty) Then lstModified.AddLast(tRecord)
        Next

        Return BulkMerge(lstModified.ToArray, True, True, False, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Sends every record regardless of its flags and sets the merge delete flag to True.
    ''' Afterwards, BulkMerge clears the flags on all records passed in.
    ''' </summary>
    Public Shared Function Sync(ByVal lstRecords As List(Of DbSmsCompany), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes
        Return BulkMerge(lstRecords.ToArray, True, True, True, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Returns the row count reported by the bulk delete command, not the number of records in the
    ''' list.
    ''' </summary>
    Public Shared Function Delete(ByVal lstRecords As List(Of DbSmsCompany), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer
        Return BulkDelete(lstRecords.ToArray, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' #Source is created before the Try, so a failed CREATE leaves nothing to drop. Once the table
    ''' exists, the Finally drops it even when the upload or merge throws. This matters because a
    ''' leftover local temp table would make the next CREATE TABLE [#Source] on the same connection
    ''' fail.
    ''' </summary>
    Private Shared Function BulkMerge(ByVal atRecords() As DbSmsCompany, ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes
        Dim atcResult As Changes

        CreateMergeSourceTempTable(scConnection, stTransaction)

        Try
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

            Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                atcResult = ProcessMerge(atRecords, scMerge, scConnection, stTransaction)
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' This loop is reached only if the merge completed, so on an exception the records keep
        ' their new and dirty flags and can be saved again.
        For Each tRecord As DbSmsCompany In atRecords
            tRecord.m_blnIsNew = False
            tRecord.m_blnIsDirty = False
        Next

        Return atcResult
    End Function

    ''' <summary>
    ''' Follows the same create, upload, run and drop sequence as BulkMerge, using a key-only temp
    ''' table.
    ''' </summary>
    Private Shared Function BulkDelete(ByVal atRecords() As DbSmsCompany, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Integer
        Dim intResult As Integer

        ' The inner Try disposes the DataTable once the upload ends, while the outer Try still
        ' guarantees that #Source is dropped if the delete command fails.
        CreateDeleteSourceTempTable(scConnection, stTransaction)
        Try
            Dim dtData As DataTable
            Dim drRow As DataRow

            dtData = CreateBulkDeleteTable()

            Try
                For Each tRecord As DbSmsCompany In atRecords
                    drRow = dtData.NewRow()
                    tRecord.SetRowDelete(drRow)
                    dtData.Rows.Add(drRow)
                Next

                Using scBulkCOpy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    ' The # prefix names the local temp table created earlier on this same
                    ' connection. The bulk copy must therefore share the connection and
                    ' transaction.
                    scBulkCOpy.DestinationTableName = "#Source"

                    ' Columns are mapped by name, so each DataTable column name must exist in
                    ' #Source.
                    For Each scColumn As DataColumn In dtData.Columns
                        scBulkCOpy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(scColumn.ColumnName, scColumn.ColumnName))
                    Next

                    scBulkCOpy.WriteToServer(dtData)
                End Using
            Finally
                If (dtData IsNot Nothing) Then dtData.Dispose()
            End Try

            Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                intResult = scDelete.ExecuteNonQuery()
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        Return intResult
    End Function

    ''' <summary>
    ''' Reads one result row per affected record. Column 0 is an integer key, column 1 is the action
    ''' name, and column 2 is either NULL or a zero-based position in atRecords. The action names
    ''' are tallied case-insensitively into the Changes totals; any other action name is ignored.
    ''' </summary>
    Private Shared Function ProcessMerge(ByVal atRecords() As DbSmsCompany, ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes
        Dim intInserted, intUpdated, intDeleted As Integer

        Using scReader As SqlDataReader = scMerge.ExecuteReader()
            Try
                While (scReader.Read)
                    ' When column 2 is not NULL, the key in column 0 is copied back to the record
                    ' at that array position. This relies on #Source's IDENTITY(0,1)
                    ' [__RecordIndex__] numbering the uploaded rows in the same order as
                    ' atRecords. For example, the third record uploaded gets index 2 and receives
                    ' the key from any result row that reports 2.
                    If (Not scReader.IsDBNull(2)) Then atRecords(CType(scReader(2), Integer)).CompanyID = CType(scReader(0), Integer)

                    Select Case CType(scReader(1), String).ToLower
                        Case "insert"
                            intInserted += 1
                        Case "update"
                            intUpdated += 1
                        Case "delete"
                            intDeleted += 1
                    End Select
                End While
            Finally
                scReader.Close()
            End Try
        End Using

        Return New Changes(intInserted, intUpdated, intDeleted)
    End Function

    ''' <summary>
    ''' Rows are added in array order, which is the order the #Source identity numbering has to
    ''' follow for ProcessMerge to map results back to the right records.
    ''' </summary>
    Private Shared Sub UploadMergeRecordsToTemp(ByVal atRecords() As DbSmsCompany, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Dim dtData As DataTable
        Dim drRow As DataRow

        dtData = CreateBulkMergeTable()

        Try
            For Each tRecord As DbSmsCompany In atRecords
                drRow = dtData.NewRow()
                tRecord.SetRowMerge(drRow)
                dtData.Rows.Add(drRow)
            Next

            ' Passing stTransaction keeps the upload inside the caller's transaction, so the merge
            ' that follows sees the rows even before commit.
            Using scBulkCOpy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                scBulkCOpy.DestinationTableName = "#Source"

                For Each scColumn As DataColumn In dtData.Columns
                    scBulkCOpy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(scColumn.ColumnName, scColumn.ColumnName))
                Next

                scBulkCOpy.WriteToServer(dtData)
            End Using
        Finally
            If (dtData IsNot Nothing) Then dtData.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Declares one #Source column per slot written by SetRowMerge, plus two extra columns.
    ''' [__RecordIndex__] is an identity starting at 0 that the server fills in, and [__MODIFIED__]
    ''' holds the dirty flag. Column types must accept the values SetRowMerge writes: for example,
    ''' [CompanyMargin] is DECIMAL(29,9), and [CompanyRebate] and [CompanyDiscount] are SMALLMONEY.
    ''' </summary>
    Protected Shared Sub CreateMergeSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Dim strSQL As String

        strSQL = "CREATE TABLE [#Source] ([CompanyID] INT, [SuburbID] INT, [CompanyName] VARCHAR(MAX), [CompanyAddress] VARCHAR(MAX), [StateID] INT, [CompanyPricingLevel] SMALLINT, [CompanyInactive] BIT, [CompanyWebsite] VARCHAR(MAX), [CompanyTruckRunNo] INT, [CompanyDeliveryPriority] INT, [CompanyTerminalNo] BIGINT, [CompanyTypeID] SMALLINT, [CompanyCode] VARCHAR(MAX), [CompanyPostalAddress] VARCHAR(MAX), [CompanyStatus] SMALLINT, [CompanyEditDate] DATETIME, [CompanyRebate] SMALLMONEY, [GroupID] INT, [CompanyCreditDays] VARCHAR(MAX), [CompanyRequiresOrderNo] BIT, [CompanyEmailAddress] VARCHAR(MAX), [CompanyFax] VARCHAR(MAX), [CompanyTel] VARCHAR(MAX), [CompanyCustomText3] VARCHAR(MAX), [CompanyCustomText2] VARCHAR(MAX), [CompanyCustomText1] VARCHAR(MAX), [CompanyCustomText5] VARCHAR(MAX), [CompanyCustomText4] VARCHAR(MAX), [CompanyStandingOrderNoDate] DATETIME, [CompanyStandingOrderNo] VARCHAR(MAX), [CompanyNote] VARCHAR(MAX), [CompanyIsSynch] BIT, [CompanyIsEnableCarton] BIT, [HQID] INT, [CompanyReferenceCode] VARCHAR(MAX), [HooksOnLoan] INT, [CompanyDiscount] SMALLMONEY, [CompanyOrderNote] VARCHAR(MAX), [CompanySalesNote] VARCHAR(MAX), [CompanyEntity] VARCHAR(MAX), [CompanyPostcode] VARCHAR(MAX), [CompanyContact] VARCHAR(MAX), [CountryID] UNIQUEIDENTIFIER, [ExcludeExport] BIT, [CompanyNotifyBackOrder] BIT, [CompanyReqCtnPacking] BIT, [SiteID] INT, [CompanyModified] DATETIME, [CompanyEmailOnExport] BIT, [CompanyMargin] DECIMAL(29,9), [CompanyExoAccNo] NVARCHAR(MAX), [CompanyConsumerKey] NVARCHAR(MAX), [CompanyConsumerSecret] NVARCHAR(MAX), [CompanyABN] NVARCHAR(MAX), [CompanyEnableBatchLot] BIT, [FreightCompanyID] INT, [VendorNo] NVARCHAR(MAX), [VendorName] NVARCHAR(MAX), [SalesForceAccountSFID] NVARCHAR(MAX), [SaleManager] VARCHAR(MAX), [ExcludeEmailInvoice] BIT, [CompanyCurrencyCode] VARCHAR(MAX), [IsDistributionCentre] BIT, [PaymentTermID] INT, [IncotermID] INT, [MinDeliveryDays] INT, [IntegrationSystemCompanyID] NVARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

        Using scCommand As New SqlCommand(strSQL, scConnection, stTransaction)
            ' The shared SQLTIMEOUT value is applied to the CREATE TABLE command.
            scCommand.CommandTimeout = SQLTIMEOUT

            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Uses the same #Source name as the merge table, so the two bulk paths cannot both have their
    ''' temp table open on one connection at once. Each path drops #Source in its Finally before
    ''' returning.
    ''' </summary>
    Protected Shared Sub CreateDeleteSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Dim strSQL As String

        strSQL = "CREATE TABLE [#Source] ([CompanyID] INT)"

        Using scCommand As New SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            scCommand.ExecuteNonQuery()
        End Using
    End Sub

#End Region

End Class

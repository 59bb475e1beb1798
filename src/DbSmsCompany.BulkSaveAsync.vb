' Moves arrays of DbSmsCompany records into SQL Server in bulk through a temporary table named
' #Source, all on one caller-supplied connection and transaction. A delete creates a one-column
' #Source, bulk copies each record's row into it, runs the command from CreateBulkDelete and drops
' the table in a Finally block. A merge uses the wider #Source layout and an upload of every
' record. ProcessMergeAsync then reads back one row per change, counts inserts, updates and
' deletes, and copies new identities onto the records. Because #Source is a single name on the
' connection, each create must be matched by a drop before the next create.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Partial Friend Class DbSmsCompany

#Region " Source "
#Region " Delete "

  ' *** 
  ' *** Asynchronously delete all '#Source' records from table 'SmsCompany'.
  ' ***
  Private Shared Async Function BulkDeleteAsync( _
    ByVal atRecords As DbSmsCompany(), _
    ByVal scConnection As SqlConnection, _
    ByVal stTransaction As SqlTransaction _
  ) _
  As Task(Of Integer)

    ' *** Create temporary #Source table
    Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)

    ' The Try begins only after the create has succeeded, so the Finally drop runs only when
    ' #Source exists, and a failed bulk copy or delete still leaves the connection free to create
    ' #Source again.
    Try
      ' **** 
      ' **** Upload all records to '#Source' table using Bulk Copy
      ' ****
      Using dt As DataTable = CreateBulkDeleteTable()

        ' **** 
        ' **** Add all records into a data table
        ' ****
        For Each dbRecord As DbSmsCompany In atRecords

          Dim dr As DataRow = dt.NewRow()

          ' SetRowDelete fills the row from the record; the table from CreateBulkDeleteTable must
          ' use the [#Source] column names, because the mappings below match by name.
          dbRecord.SetRowDelete(dr)

          dt.Rows.Add(dr)

        Next dbRecord

        ' Passing stTransaction keeps the copy inside the same transaction that created #Source.
        Using bcCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
          bcCopy.DestinationTableName = "#Source"

          For Each col As DataColumn In dt.Columns
            ' Each source column maps to the destination column with the same name, so column
            ' order does not matter but a name missing in #Source makes the copy fail.
            bcCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(col.ColumnName, col.ColumnName))
          Next

          bcCopy.WriteToServer(dt)
        End Using
      End Using

      ' *** 
      ' **** Delete from SmsCompany from table
      ' ****
      Using cmDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
        ' The affected-row count is returned after the Finally has dropped #Source.
        Return Await cmDelete.ExecuteNonQueryAsync()
      End Using

    Finally

      ' *** Drop temporary #Source table
      DropSourceTempTable(scConnection, stTransaction)

    End Try

  End Function

#End Region

  ' *** 
  ' *** Asynchronously run the merge command and count the changed records.
  ' ***
  Private Shared Async Function ProcessMergeAsync( _
    ByVal atRecords As DbSmsCompany(), _
    ByVal scMerge As SqlCommand, _
    ByVal scConnection As SqlConnection, _
    ByVal stTransaction As SqlTransaction _
  ) _
  As Task(Of Changes)

    Dim iInserted As Integer = 0
    Dim iUpdated As Integer = 0
    Dim iDeleted As Integer = 0

    ' Each merge result row is read by position: column 0 is a CompanyID, column 1 is the action
    ' text, and column 2 is an index into atRecords or NULL.
    Using drReader As SqlDataReader = Await scMerge.ExecuteReaderAsync()
      Try
        While Await drReader.ReadAsync()

          ' *** Return the new identity to the record it came from
          If Not drReader.IsDBNull(2) Then
            ' Column 2 indexes atRecords directly; a value of 3 writes the CompanyID from column 0
            ' onto atRecords(3).
            atRecords(CInt(drReader(2))).CompanyID = CInt(drReader(0))
          End If

          ' ToLower makes the match case-insensitive; "INSERT" counts as an insert, and any other
          ' text is read but counted nowhere.
          Select Case CStr(drReader(1)).ToLower()
            Case "insert"
              iInserted += 1
            Case "update"
              iUpdated += 1
            Case "delete"
              iDeleted += 1
          End Select

        End While
      Finally
        drReader.Close()
      End Try
    End Using

    ' With no result rows, all three counts stay 0.
    Return New Changes(iInserted, iUpdated, iDeleted)

  End Function

  ' *** 
  ' *** Asynchronously upload all records to '#Source' table using Bulk Copy.
  ' ***
  Private Shared Async Function UploadMergeRecordsToTempAsync( _
    ByVal atRecords As DbSmsCompany(), _
    ByVal scConnection As SqlConnection, _
    ByVal stTransaction As SqlTransaction _
  ) _
  As Task

    Using dt As DataTable = CreateBulkMergeTable()

      For Each dbRecord As DbSmsCompany In atRecords

        Dim dr As DataRow = dt.NewRow()

        dbRecord.SetRowMerge(dr)

        dt.Rows.Add(dr)

      Next dbRecord

      ' With default options, the server generates the values for the identity column
      ' [__RecordIndex__] instead of taking them from the data table.
      Using bcCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
        bcCopy.DestinationTableName = "#Source"

        For Each col As DataColumn In dt.Columns
          bcCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(col.ColumnName, col.ColumnName))
        Next

        Await bcCopy.WriteToServerAsync(dt)
      End Using
    End Using

  End Function

  ' *** 
  ' *** Asynchronously create the temporary '#Source' table for a merge.
  ' ***
  Protected Shared Async Function CreateMergeSourceTempTableAsync( _
    ByVal scConnection As SqlConnection, _
    ByVal stTransaction As SqlTransaction _
  ) _
  As Task

    ' [__RecordIndex__] is IDENTITY(0, 1), so it numbers uploaded rows from 0 upward, matching
    ' array positions as read back in ProcessMergeAsync. [__MODIFIED__] is NOT NULL, so every
    ' uploaded row must supply a value for it.
    Dim sSQL As String = "CREATE TABLE [#Source] ([CompanyID] INT, [SuburbID] INT, [CompanyName] VARCHAR(MAX), [CompanyAddress] VARCHAR(MAX), [StateID] INT, [CompanyPricingLevel] SMALLINT, [CompanyInactive] BIT, [CompanyWebsite] VARCHAR(MAX), [CompanyTruckRunNo] INT, [CompanyDeliveryPriority] INT, [CompanyTerminalNo] BIGINT, [CompanyTypeID] SMALLINT, [CompanyCode] VARCHAR(MAX), [CompanyPostalAddress] VARCHAR(MAX), [CompanyStatus] SMALLINT, [CompanyEditDate] DATETIME, [CompanyRebate] SMALLMONEY, [GroupID] INT, [CompanyCreditDays] VARCHAR(MAX), [CompanyRequiresOrderNo] BIT, [CompanyEmailAddress] VARCHAR(MAX), [CompanyFax] VARCHAR(MAX), [CompanyTel] VARCHAR(MAX), [CompanyCustomText3] VARCHAR(MAX), [CompanyCustomText2] VARCHAR(MAX), [CompanyCustomText1] VARCHAR(MAX), [CompanyCustomText5] VARCHAR(MAX), [CompanyCustomText4] VARCHAR(MAX), [CompanyStandingOrderNoDate] DATETIME, [CompanyStandingOrderNo] VARCHAR(MAX), [CompanyNote] VARCHAR(MAX), [CompanyIsSynch] BIT, [CompanyIsEnableCarton] BIT, [HQID] INT, [CompanyReferenceCode] VARCHAR(MAX), [HooksOnLoan] INT, [CompanyDiscount] SMALLMONEY, [CompanyOrderNote] VARCHAR(MAX), [CompanySalesNote] VARCHAR(MAX), [CompanyEntity] VARCHAR(MAX), [CompanyPostcode] VARCHAR(MAX), [CompanyContact] VARCHAR(MAX), [CountryID] UNIQUEIDENTIFIER, [ExcludeExport] BIT, [CompanyNotifyBackOrder] BIT, [CompanyReqCtnPacking] BIT, [SiteID] INT, [CompanyModified] DATETIME, [CompanyEmailOnExport] BIT, [CompanyMargin] DECIMAL(29,9), [CompanyExoAccNo] NVARCHAR(MAX), [CompanyConsumerKey] NVARCHAR(MAX), [CompanyConsumerSecret] NVARCHAR(MAX), [CompanyABN] NVARCHAR(MAX), [CompanyEnableBatchLot] BIT, [FreightCompanyID] INT, [VendorNo] NVARCHAR(MAX), [VendorName] NVARCHAR(MAX), [SalesForceAccountSFID] NVARCHAR(MAX), [SaleManager] VARCHAR(MAX), [ExcludeEmailInvoice] BIT, [CompanyCurrencyCode] VARCHAR(MAX), [IsDistributionCentre] BIT, [PaymentTermID] INT, [IncotermID] INT, [MinDeliveryDays] INT, [IntegrationSystemCompanyID] NVARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

    Using cmCreate As New SqlCommand(sSQL, scConnection, stTransaction)
      cmCreate.CommandTimeout = SQLTIMEOUT
      Await cmCreate.ExecuteNonQueryAsync()
    End Using

  End Function

  ' *** 
  ' *** Asynchronously create the temporary '#Source' table for a delete.
  ' ***
  Protected Shared Async Function CreateDeleteSourceTempTableAsync( _
    ByVal scConnection As SqlConnection, _
    ByVal stTransaction As SqlTransaction _
  ) _
  As Task

    ' The delete layout holds only CompanyID, so the table from CreateBulkDeleteTable may map no
    ' other column.
    Dim sSQL As String = "CREATE TABLE [#Source] ([CompanyID] INT)"

    Using cmCreate As New SqlCommand(sSQL, scConnection, stTransaction)
      cmCreate.CommandTimeout = SQLTIMEOUT
      Await cmCreate.ExecuteNonQueryAsync()
    End Using

  End Function

  ' *** 
  ' *** Asynchronously drop the temporary '#Source' table.
  ' ***
  Protected Shared Async Function DropSourceTempTableAsync( _
    ByVal scConnection As SqlConnection, _
    ByVal stTransaction As SqlTransaction _
  ) _
  As Task

    ' DROP TABLE fails if #Source does not exist, so this belongs only after a create that
    ' succeeded.
    Dim sSQL As String = "DROP TABLE [#Source]"

    Using cmDrop As New SqlCommand(sSQL, scConnection, stTransaction)
      cmDrop.CommandTimeout = SQLTIMEOUT
      Await cmDrop.ExecuteNonQueryAsync()
    End Using

  End Function

#End Region

End Class

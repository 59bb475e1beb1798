' Builds the SQL Server commands and in-memory tables that read, count, insert, update and delete
' rows of the [Company] table, all running on a connection and transaction the caller supplies.
' CreateCount and CreateSelect assemble a query from caller-supplied WHERE fragments, sort terms
' and parameters; LoadFromScalar, LoadFromCommand and LoadFromCommandList then execute such
' commands, turning each row into a DbSmsCompany through its reader constructor. CreateInsert,
' CreateUpdate and CreateDelete return commands whose typed parameters are declared but carry no
' values, so the caller must fill every Value before executing. CreateBulkMergeTable and
' CreateBulkDeleteTable give DataTables shaped like the table for batch work, and
' DropSourceTempTable removes a [#Source] temp table on the same session. Every command created
' here uses the SQLTIMEOUT timeout.
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Friend Class DbSmsCompany
	Implements INotifyPropertyChanged

#Region "Queries"

       ''' <summary>
       ''' Drops the session temp table [#Source]. A # table belongs to the connection's session, so
       ''' this must run on the same connection that created it. If the table does not exist, SQL
       ''' Server raises an error, which reaches the caller as a SqlException from ExecuteNonQuery.
       ''' </summary>
       Protected Shared Sub DropSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
           Dim strSQL As String = "DROP TABLE [#Source]"

           ' The transaction is passed along because SqlClient refuses to run a command on a
           ' connection with a pending local transaction unless the command is enlisted in it. The
           ' Using block disposes the command even when execution throws.
           Using scCommand As New SqlCommand(strSQL, scConnection, stTransaction)
               scCommand.CommandTimeout = SQLTIMEOUT

               scCommand.ExecuteNonQuery()
           End Using
       End Sub

       ''' <summary>
       ''' Returns an empty table with one column per [Company] column, in the same order as the
       ''' CreateSelect column list. A final flag column named by BULK_MERGE_MODIFIED_FLAG_FIELD is
       ''' appended. The .NET types follow the parameter types declared in CreateInsert: SmallInt to
       ''' Short, BigInt to Long, SmallMoney and Decimal to Decimal, UniqueIdentifier to Guid, Bit
       ''' to Boolean, and VarChar or NVarChar to String. New DataColumns allow DBNull by default,
       ''' so nullable values can be stored as DBNull.Value.
       ''' </summary>
       Private Shared Function CreateBulkMergeTable() As DataTable
           Dim dtToReturn As New DataTable("Company")
           With dtToReturn.Columns
               .Add("CompanyID", GetType(Integer))
               .Add("SuburbID", GetType(Integer))
               .Add("CompanyName", GetType(String))
               .Add("CompanyAddress", GetType(String))
               .Add("StateID", GetType(Integer))
               ' Short here matches the SmallInt parameter, so a value above 32767 fails when it
               ' is put into the row, before it ever reaches the server.
               .Add("CompanyPricingLevel", GetType(Short))
               .Add("CompanyInactive", GetType(Boolean))
               .Add("CompanyWebsite", GetType(String))
               .Add("CompanyTruckRunNo", GetType(Integer))
               .Add("CompanyDeliveryPriority", GetType(Integer))
               ' Long matches the BigInt parameter declared for this column.
               .Add("CompanyTerminalNo", GetType(Long))
               .Add("CompanyTypeID", GetType(Short))
               .Add("CompanyCode", GetType(String))
               .Add("CompanyPostalAddress", GetType(String))
               .Add("CompanyStatus", GetType(Short))
               .Add("CompanyEditDate", GetType(DateTime))
               .Add("CompanyRebate", GetType(Decimal))
               .Add("GroupID", GetType(Integer))
               ' Typed String because its parameter is declared VarChar, whatever the name
               ' suggests. Callers must store text here, not a number.
               .Add("CompanyCreditDays", GetType(String))
               .Add("CompanyRequiresOrderNo", GetType(Boolean))
               .Add("CompanyEmailAddress", GetType(String))
               .Add("CompanyFax", GetType(String))
               .Add("CompanyTel", GetType(String))
               .Add("CompanyCustomText3", GetType(String))
               .Add("CompanyCustomText2", GetType(String))
               .Add("CompanyCustomText1", GetType(String))
               .Add("CompanyCustomText5", GetType(String))
               .Add("CompanyCustomText4", GetType(String))
               .Add("CompanyStandingOrderNoDate", GetType(DateTime))
               .Add("CompanyStandingOrderNo", GetType(String))
               .Add("CompanyNote", GetType(String))
               .Add("CompanyIsSynch", GetType(Boolean))
               .Add("CompanyIsEnableCarton", GetType(Boolean))
               .Add("HQID", GetType(Integer))
               .Add("CompanyReferenceCode", GetType(String))
               .Add("HooksOnLoan", GetType(Integer))
               .Add("CompanyDiscount", GetType(Decimal))
               .Add("CompanyOrderNote", GetType(String))
               .Add("CompanySalesNote", GetType(String))
               .Add("CompanyEntity", GetType(String))
               .Add("CompanyPostcode", GetType(String))
               .Add("CompanyContact", GetType(String))
               ' Guid matches the UniqueIdentifier parameter. Of all the columns, only this key is
               ' not integer-typed.
               .Add("CountryID", GetType(Guid))
               .Add("ExcludeExport", GetType(Boolean))
               .Add("CompanyNotifyBackOrder", GetType(Boolean))
               .Add("CompanyReqCtnPacking", GetType(Boolean))
               .Add("SiteID", GetType(Integer))
               .Add("CompanyModified", GetType(DateTime))
               .Add("CompanyEmailOnExport", GetType(Boolean))
               .Add("CompanyMargin", GetType(Decimal))
               .Add("CompanyExoAccNo", GetType(String))
               .Add("CompanyConsumerKey", GetType(String))
               .Add("CompanyConsumerSecret", GetType(String))
               .Add("CompanyABN", GetType(String))
               .Add("CompanyEnableBatchLot", GetType(Boolean))
               .Add("FreightCompanyID", GetType(Integer))
               .Add("VendorNo", GetType(String))
               .Add("VendorName", GetType(String))
               .Add("SalesForceAccountSFID", GetType(String))
               .Add("SaleManager", GetType(String))
               .Add("ExcludeEmailInvoice", GetType(Boolean))
               .Add("CompanyCurrencyCode", GetType(String))
               .Add("IsDistributionCentre", GetType(Boolean))
               .Add("PaymentTermID", GetType(Integer))
               .Add("IncotermID", GetType(Integer))
               .Add("MinDeliveryDays", GetType(Integer))
               .Add("IntegrationSystemCompanyID", GetType(String))
               ' This extra Boolean column is not part of the SELECT, INSERT or UPDATE column
               ' lists. It only marks rows within the DataTable, so anything copying these rows
               ' straight into [Company] must leave it out.
               .Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
           End With

           Return dtToReturn
       End Function

       Private Shared Function CreateBulkDeleteTable() As DataTable
           Dim dtToReturn As New DataTable("Company")
           With dtToReturn.Columns
               .Add("CompanyID", GetType(Integer))
           End With

           Return dtToReturn
       End Function

       ''' <summary>
       ''' Returns the first column of the first row. ExecuteScalar gives Nothing when there are no
       ''' rows and DBNull.Value when that cell is SQL NULL, so callers must handle both. With a
       ''' CreateCount command the result is the boxed Integer count, for example 42. With
       ''' CreateInsert it is the new CompanyID.
       ''' </summary>
       Protected Shared Function LoadFromScalar(scCommand As SqlCommand) As Object
           LoadFromScalar = scCommand.ExecuteScalar()
       End Function

       ''' <summary>
       ''' Reads at most one row. If the query returns nothing, Nothing is returned. If it returns
       ''' several rows, only the first becomes an object and the rest are never read, so callers
       ''' wanting a unique match should filter on the key or use a TOP (1) select.
       ''' </summary>
       Protected Shared Function LoadFromCommand(scCommand As SqlCommand) As DbSmsCompany
           Dim objToReturn As DbSmsCompany = Nothing

           Using sdrReader As SqlDataReader = scCommand.ExecuteReader()
               Try
                   ' The reader constructor is called while the reader sits on the current row, so
                   ' the command's column list must supply the columns that constructor reads.
                   ' CreateSelect's list is built for that.
                   If sdrReader.Read Then
                       objToReturn = New DbSmsCompany(sdrReader)
                   End If
               Finally
                   ' Closing in Finally means the reader is released even if the constructor
                   ' throws. An open reader would block any other command on the same connection.
                   sdrReader.Close()
               End Try
           End Using

           Return objToReturn
       End Function


       ''' <summary>
       ''' Builds one DbSmsCompany per row, in the order the server returns them. An empty result
       ''' gives an empty list, never Nothing, so callers can loop over it without a null check.
       ''' </summary>
       Protected Shared Function LoadFromCommandList(scCommand As SqlCommand) As List(Of DbSmsCompany)
           Dim lstToReturn As New List(Of DbSmsCompany)

           Using sdrReader As SqlDataReader = scCommand.ExecuteReader()
               Try
                   Do While sdrReader.Read
                       lstToReturn.Add(New DbSmsCompany(sdrReader))
                   Loop
               Finally
                   sdrReader.Close()
               End Try
           End Using

           Return lstToReturn
       End Function

       ''' <summary>
       ''' Creates a typed parameter and assigns the value unchanged. A Value of Nothing counts as
       ''' not supplied and makes the query fail, so callers wanting SQL NULL must pass
       ''' DBNull.Value. The name must include the @ and match the placeholder used in the WHERE
       ''' fragments.
       ''' </summary>
       Protected Shared Function CreateParam(strName As String, sdtType As SqlDbType, objValue As Object) As SqlParameter
           CreateParam = New SqlParameter(strName, sdtType)
           CreateParam.Value = objValue
       End Function

       ''' <summary>
       ''' Counts the rows that match every fragment in astrWhere. A Nothing or empty array counts
       ''' the whole table. Fragments are pasted into the SQL text as written, so values belong in
       ''' aspParams and are referenced by name from the fragments.
       ''' </summary>
       Protected Shared Function CreateCount(astrWhere() As String, aspParams() As SqlParameter, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
           Dim strSQL As String = "SELECT COUNT(*)" & vbNewLine & "FROM [Company]"

           If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
               ' Each fragment is wrapped in parentheses before joining with AND, so an OR inside
               ' one fragment cannot leak into the others. For example, {"[StateID] = @StateID",
               ' "[CompanyInactive] = 0 OR [HQID] = 1"} becomes WHERE ([StateID] = @StateID)
               ' followed by AND ([CompanyInactive] = 0 OR [HQID] = 1) on the next line.
               strSQL &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
           End If
           CreateCount = New SqlCommand(strSQL, scConnection, stTransaction)
           CreateCount.CommandTimeout = SQLTIMEOUT
           If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
               ' AddRange attaches the same SqlParameter objects rather than copies. A
               ' SqlParameter can belong to only one command's collection at a time, so reusing
               ' one array for both CreateCount and CreateSelect throws unless the first command's
               ' parameters are cleared first.
               CreateCount.Parameters.AddRange(aspParams)
           End If
       End Function

       ''' <summary>
       ''' Passes -1 as the limit, which the overload below treats as no TOP clause, so every
       ''' matching row is returned.
       ''' </summary>
       Protected Shared Function CreateSelect(astrWhere() As String, aspParams() As SqlParameter, astrSort() As String, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
           Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
       End Function

       ''' <summary>
       ''' Any negative intLimit means no limit. Otherwise the number is written into the SQL: 10
       ''' gives SELECT TOP (10), and 0 gives TOP (0), which returns no rows but still runs the
       ''' query.
       ''' </summary>
       Protected Shared Function CreateSelect(astrWhere() As String, aspParams() As SqlParameter, astrSort() As String, intLimit As Integer, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
           Dim strSQL As String
           If intLimit < 0 Then
               strSQL = "SELECT "
           Else
               strSQL = "SELECT TOP (" & intLimit & ") "
           End If

           ' This list fixes the exact columns each row carries into the DbSmsCompany reader
           ' constructor. A column added to the table must be added here and to
           ' CreateBulkMergeTable, CreateInsert and CreateUpdate to stay consistent. CompanyID is
           ' selected here but written only by the server.
           strSQL &= "[CompanyID], [SuburbID], [CompanyName], [CompanyAddress], [StateID], [CompanyPricingLevel], [CompanyInactive], [CompanyWebsite], [CompanyTruckRunNo], [CompanyDeliveryPriority], [CompanyTerminalNo], [CompanyTypeID], [CompanyCode], [CompanyPostalAddress], [CompanyStatus], [CompanyEditDate], [CompanyRebate], [GroupID], [CompanyCreditDays], [CompanyRequiresOrderNo], [CompanyEmailAddress], [CompanyFax], [CompanyTel], [CompanyCustomText3], [CompanyCustomText2], [CompanyCustomText1], [CompanyCustomText5], [CompanyCustomText4], [CompanyStandingOrderNoDate], [CompanyStandingOrderNo], [CompanyNote], [CompanyIsSynch], [CompanyIsEnableCarton], [HQID], [CompanyReferenceCode], [HooksOnLoan], [CompanyDiscount], [CompanyOrderNote], [CompanySalesNote], [CompanyEntity], [CompanyPostcode], [CompanyContact], [CountryID], [ExcludeExport], [CompanyNotifyBackOrder], [CompanyReqCtnPacking], [SiteID], [CompanyModified], [CompanyEmailOnExport], [CompanyMargin], [CompanyExoAccNo], [CompanyConsumerKey], [CompanyConsumerSecret], [CompanyABN], [CompanyEnableBatchLot], [FreightCompanyID], [VendorNo], [VendorName], [SalesForceAccountSFID], [SaleManager], [ExcludeEmailInvoice], [CompanyCurrencyCode], [IsDistributionCentre], [PaymentTermID], [IncotermID], [MinDeliveryDays], [IntegrationSystemCompanyID]" & vbNewLine & "FROM [Company]"

           ' WHERE fragments get the same parenthesised AND joining as CreateCount, so a count and
           ' a select built from the same fragments match the same rows.
           If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
               strSQL &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
           End If
           ' Sort terms are joined with commas, so {"[CompanyName]", "[CompanyID] DESC"} gives
           ' ORDER BY [CompanyName], [CompanyID] DESC. Without sort terms SQL Server guarantees no
           ' row order, so which rows a TOP limit keeps is then unspecified.
           If Not astrSort Is Nothing AndAlso astrSort.Length > 0 Then
               strSQL &= vbNewLine & "ORDER BY " & String.Join(", ", astrSort)
           End If
           CreateSelect = New SqlCommand(strSQL, scConnection, stTransaction)
           CreateSelect.CommandTimeout = SQLTIMEOUT
           If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
               CreateSelect.Parameters.AddRange(aspParams)
           End If
       End Function

       Private Shared Function CreateInsert(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
           Dim strSQL As String

           ' There is one @ placeholder per column, and each needs a matching entry in the
           ' Parameters collection added below. A placeholder without a parameter, or a parameter
           ' whose Value is still Nothing, makes the command fail when it runs.
           strSQL = "DECLARE @Output TABLE([CompanyID] " & "INT" & ");" & vbNewLine & "INSERT INTO [Company] ([SuburbID], [CompanyName], [CompanyAddress], [StateID], [CompanyPricingLevel], [CompanyInactive], [CompanyWebsite], [CompanyTruckRunNo], [CompanyDeliveryPriority], [CompanyTerminalNo], [CompanyTypeID], [CompanyCode], [CompanyPostalAddress], [CompanyStatus], [CompanyEditDate], [CompanyRebate], [GroupID], [CompanyCreditDays], [CompanyRequiresOrderNo], [CompanyEmailAddress], [CompanyFax], [CompanyTel], [CompanyCustomText3], [CompanyCustomText2], [CompanyCustomText1], [CompanyCustomText5], [CompanyCustomText4], [CompanyStandingOrderNoDate], [CompanyStandingOrderNo], [CompanyNote], [CompanyIsSynch], [CompanyIsEnableCarton], [HQID], [CompanyReferenceCode], [HooksOnLoan], [CompanyDiscount], [CompanyOrderNote], [CompanySalesNote], [CompanyEntity], [CompanyPostcode], [CompanyContact], [CountryID], [ExcludeExport], [CompanyNotifyBackOrder], [CompanyReqCtnPacking], [SiteID], [CompanyModified], [CompanyEmailOnExport], [CompanyMargin], [CompanyExoAccNo], [CompanyConsumerKey], [CompanyConsumerSecret], [CompanyABN], [CompanyEnableBatchLot], [FreightCompanyID], [VendorNo], [VendorName], [SalesForceAccountSFID], [SaleManager], [ExcludeEmailInvoice], [CompanyCurrencyCode], [IsDistributionCentre], [PaymentTermID], [IncotermID], [MinDeliveryDays], [IntegrationSystemCompanyID])" & vbNewLine & "OUTPUT INSERTED.[CompanyID] INTO @Output" & vbNewLine & "VALUES (@SuburbID, @CompanyName, @CompanyAddress, @StateID, @CompanyPricingLevel, @CompanyInactive, @CompanyWebsite, @CompanyTruckRunNo, @CompanyDeliveryPriority, @CompanyTerminalNo, @CompanyTypeID, @CompanyCode, @CompanyPostalAddress, @CompanyStatus, @CompanyEditDate, @CompanyRebate, @GroupID, @CompanyCreditDays, @CompanyRequiresOrderNo, @CompanyEmailAddress, @CompanyFax, @CompanyTel, @CompanyCustomText3, @CompanyCustomText2, @CompanyCustomText1, @CompanyCustomText5, @CompanyCustomText4, @CompanyStandingOrderNoDate, @CompanyStandingOrderNo, @CompanyNote, @CompanyIsSynch, @CompanyIsEnableCarton, @HQID, @CompanyReferenceCode, @HooksOnLoan, @CompanyDiscount, @CompanyOrderNote, @CompanySalesNote, @CompanyEntity, @CompanyPostcode, @CompanyContact, @CountryID, @ExcludeExport, @CompanyNotifyBackOrder, @CompanyReqCtnPacking, @SiteID, @CompanyModified, @CompanyEmailOnExport, @CompanyMargin, @CompanyExoAccNo, @CompanyConsumerKey, @CompanyConsumerSecret, @CompanyABN, @CompanyEnableBatchLot, @FreightCompanyID, @VendorNo, @VendorName, @SalesForceAccountSFID, @SaleManager, @ExcludeEmailInvoice, @CompanyCurrencyCode, @IsDistributionCentre, @PaymentTermID, @IncotermID, @MinDeliveryDays, @IntegrationSystemCompanyID);" & vbNewLine & "SELECT * FROM @Output"
           CreateInsert = New SqlCommand(strSQL, scConnection, stTransaction)
           CreateInsert.CommandTimeout = SQLTIMEOUT

           ' Parameters are declared with a type only. No size and no value is set, so string
           ' sizes are inferred from each value at execution. The command can be reused across
           ' rows by resetting every Value before each ExecuteScalar.
           CreateInsert.Parameters.Add("@SuburbID", SqlDbType.Int)
           CreateInsert.Parameters.Add("@CompanyName", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyAddress", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@StateID", SqlDbType.Int)
           CreateInsert.Parameters.Add("@CompanyPricingLevel", SqlDbType.SmallInt)
           CreateInsert.Parameters.Add("@CompanyInactive", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@CompanyWebsite", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyTruckRunNo", SqlDbType.Int)
           CreateInsert.Parameters.Add("@CompanyDeliveryPriority", SqlDbType.Int)
           CreateInsert.Parameters.Add("@CompanyTerminalNo", SqlDbType.BigInt)
           CreateInsert.Parameters.Add("@CompanyTypeID", SqlDbType.SmallInt)
           CreateInsert.Parameters.Add("@CompanyCode", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyPostalAddress", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyStatus", SqlDbType.SmallInt)
           CreateInsert.Parameters.Add("@CompanyEditDate", SqlDbType.DateTime)
           ' SmallMoney keeps four decimal places and a range of roughly plus or minus 214,748. A
           ' Decimal outside that range, though accepted by the bulk table, fails when this
           ' command executes.
           CreateInsert.Parameters.Add("@CompanyRebate", SqlDbType.SmallMoney)
           CreateInsert.Parameters.Add("@GroupID", SqlDbType.Int)
           CreateInsert.Parameters.Add("@CompanyCreditDays", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyRequiresOrderNo", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@CompanyEmailAddress", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyFax", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyTel", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyCustomText3", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyCustomText2", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyCustomText1", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyCustomText5", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyCustomText4", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyStandingOrderNoDate", SqlDbType.DateTime)
           CreateInsert.Parameters.Add("@CompanyStandingOrderNo", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyNote", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyIsSynch", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@CompanyIsEnableCarton", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@HQID", SqlDbType.Int)
           CreateInsert.Parameters.Add("@CompanyReferenceCode", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@HooksOnLoan", SqlDbType.Int)
           CreateInsert.Parameters.Add("@CompanyDiscount", SqlDbType.SmallMoney)
           CreateInsert.Parameters.Add("@CompanyOrderNote", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanySalesNote", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyEntity", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyPostcode", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@CompanyContact", SqlDbType.VarChar)
           ' UniqueIdentifier takes a Guid value, or DBNull.Value when there is no country.
           CreateInsert.Parameters.Add("@CountryID", SqlDbType.UniqueIdentifier)
           CreateInsert.Parameters.Add("@ExcludeExport", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@CompanyNotifyBackOrder", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@CompanyReqCtnPacking", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@SiteID", SqlDbType.Int)
           CreateInsert.Parameters.Add("@CompanyModified", SqlDbType.DateTime)
           CreateInsert.Parameters.Add("@CompanyEmailOnExport", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@CompanyMargin", SqlDbType.Decimal)
           ' These text parameters are NVarChar while most others are VarChar. The bulk table
           ' types both as String, so this list is the only place the difference is recorded, and
           ' it must be kept when the column set changes.
           CreateInsert.Parameters.Add("@CompanyExoAccNo", SqlDbType.NVarChar)
           CreateInsert.Parameters.Add("@CompanyConsumerKey", SqlDbType.NVarChar)
           CreateInsert.Parameters.Add("@CompanyConsumerSecret", SqlDbType.NVarChar)
           CreateInsert.Parameters.Add("@CompanyABN", SqlDbType.NVarChar)
           CreateInsert.Parameters.Add("@CompanyEnableBatchLot", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@FreightCompanyID", SqlDbType.Int)
           CreateInsert.Parameters.Add("@VendorNo", SqlDbType.NVarChar)
           CreateInsert.Parameters.Add("@VendorName", SqlDbType.NVarChar)
           CreateInsert.Parameters.Add("@SalesForceAccountSFID", SqlDbType.NVarChar)
           CreateInsert.Parameters.Add("@SaleManager", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@ExcludeEmailInvoice", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@CompanyCurrencyCode", SqlDbType.VarChar)
           CreateInsert.Parameters.Add("@IsDistributionCentre", SqlDbType.Bit)
           CreateInsert.Parameters.Add("@PaymentTermID", SqlDbType.Int)
           CreateInsert.Parameters.Add("@IncotermID", SqlDbType.Int)
           CreateInsert.Parameters.Add("@MinDeliveryDays", SqlDbType.Int)
           CreateInsert.Parameters.Add("@IntegrationSystemCompanyID", SqlDbType.NVarChar)
       End Function

       Private Shared Function CreateUpdate(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
           Dim strSQL As String

           strSQL = "UPDATE [Company]" & vbNewLine & "SET [SuburbID] = @SuburbID, [CompanyName] = @CompanyName, [CompanyAddress] = @CompanyAddress, [StateID] = @StateID, [CompanyPricingLevel] = @CompanyPricingLevel, [CompanyInactive] = @CompanyInactive, [CompanyWebsite] = @CompanyWebsite, [CompanyTruckRunNo] = @CompanyTruckRunNo, [CompanyDeliveryPriority] = @CompanyDeliveryPriority, [CompanyTerminalNo] = @CompanyTerminalNo, [CompanyTypeID] = @CompanyTypeID, [CompanyCode] = @CompanyCode, [CompanyPostalAddress] = @CompanyPostalAddress, [CompanyStatus] = @CompanyStatus, [CompanyEditDate] = @CompanyEditDate, [CompanyRebate] = @CompanyRebate, [GroupID] = @GroupID, [CompanyCreditDays] = @CompanyCreditDays, [CompanyRequiresOrderNo] = @CompanyRequiresOrderNo, [CompanyEmailAddress] = @CompanyEmailAddress, [CompanyFax] = @CompanyFax, [CompanyTel] = @CompanyTel, [CompanyCustomText3] = @CompanyCustomText3, [CompanyCustomText2] = @CompanyCustomText2, [CompanyCustomText1] = @CompanyCustomText1, [CompanyCustomText5] = @CompanyCustomText5, [CompanyCustomText4] = @CompanyCustomText4, [CompanyStandingOrderNoDate] = @CompanyStandingOrderNoDate, [CompanyStandingOrderNo] = @CompanyStandingOrderNo, [CompanyNote] = @CompanyNote, [CompanyIsSynch] = @CompanyIsSynch, [CompanyIsEnableCarton] = @CompanyIsEnableCarton, [HQID] = @HQID, [CompanyReferenceCode] = @CompanyReferenceCode, [HooksOnLoan] = @HooksOnLoan, [CompanyDiscount] = @CompanyDiscount, [CompanyOrderNote] = @CompanyOrderNote, [CompanySalesNote] = @CompanySalesNote, [CompanyEntity] = @CompanyEntity, [CompanyPostcode] = @CompanyPostcode, [CompanyContact] = @CompanyContact, [CountryID] = @CountryID, [ExcludeExport] = @ExcludeExport, [CompanyNotifyBackOrder] = @CompanyNotifyBackOrder, [CompanyReqCtnPacking] = @CompanyReqCtnPacking, [SiteID] = @SiteID, [CompanyModified] = @CompanyModified, [CompanyEmailOnExport] = @CompanyEmailOnExport, [CompanyMargin] = @CompanyMargin, [CompanyExoAccNo] = @CompanyExoAccNo, [CompanyConsumerKey] = @CompanyConsumerKey, [CompanyConsumerSecret] = @CompanyConsumerSecret, [CompanyABN] = @CompanyABN, [CompanyEnableBatchLot] = @CompanyEnableBatchLot, [FreightCompanyID] = @FreightCompanyID, [VendorNo] = @VendorNo, [VendorName] = @VendorName, [SalesForceAccountSFID] = @SalesForceAccountSFID, [SaleManager] = @SaleManager, [ExcludeEmailInvoice] = @ExcludeEmailInvoice, [CompanyCurrencyCode] = @CompanyCurrencyCode, [IsDistributionCentre] = @IsDistributionCentre, [PaymentTermID] = @PaymentTermID, [IncotermID] = @IncotermID, [MinDeliveryDays] = @MinDeliveryDays, [IntegrationSystemCompanyID] = @IntegrationSystemCompanyID" & vbNewLine & "WHERE ([CompanyID] = @CompanyID)"
           CreateUpdate = New SqlCommand(strSQL, scConnection, stTransaction)
           CreateUpdate.CommandTimeout = SQLTIMEOUT

           ' The key parameter appears only in the WHERE clause, never in SET, so an update cannot
           ' change a row's CompanyID.
           CreateUpdate.Parameters.Add("@CompanyID", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@SuburbID", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@CompanyName", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyAddress", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@StateID", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@CompanyPricingLevel", SqlDbType.SmallInt)
           CreateUpdate.Parameters.Add("@CompanyInactive", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@CompanyWebsite", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyTruckRunNo", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@CompanyDeliveryPriority", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@CompanyTerminalNo", SqlDbType.BigInt)
           CreateUpdate.Parameters.Add("@CompanyTypeID", SqlDbType.SmallInt)
           CreateUpdate.Parameters.Add("@CompanyCode", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyPostalAddress", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyStatus", SqlDbType.SmallInt)
           CreateUpdate.Parameters.Add("@CompanyEditDate", SqlDbType.DateTime)
           CreateUpdate.Parameters.Add("@CompanyRebate", SqlDbType.SmallMoney)
           CreateUpdate.Parameters.Add("@GroupID", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@CompanyCreditDays", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyRequiresOrderNo", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@CompanyEmailAddress", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyFax", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyTel", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyCustomText3", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyCustomText2", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyCustomText1", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyCustomText5", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyCustomText4", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyStandingOrderNoDate", SqlDbType.DateTime)
           CreateUpdate.Parameters.Add("@CompanyStandingOrderNo", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyNote", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyIsSynch", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@CompanyIsEnableCarton", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@HQID", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@CompanyReferenceCode", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@HooksOnLoan", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@CompanyDiscount", SqlDbType.SmallMoney)
           CreateUpdate.Parameters.Add("@CompanyOrderNote", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanySalesNote", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyEntity", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyPostcode", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CompanyContact", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@CountryID", SqlDbType.UniqueIdentifier)
           CreateUpdate.Parameters.Add("@ExcludeExport", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@CompanyNotifyBackOrder", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@CompanyReqCtnPacking", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@SiteID", SqlDbType.Int)
           ' As with the other columns, CompanyModified is written from whatever value the caller
           ' supplies; the statement stamps no date of its own.
           CreateUpdate.Parameters.Add("@CompanyModified", SqlDbType.DateTime)
           CreateUpdate.Parameters.Add("@CompanyEmailOnExport", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@CompanyMargin", SqlDbType.Decimal)
           CreateUpdate.Parameters.Add("@CompanyExoAccNo", SqlDbType.NVarChar)
           CreateUpdate.Parameters.Add("@CompanyConsumerKey", SqlDbType.NVarChar)
           CreateUpdate.Parameters.Add("@CompanyConsumerSecret", SqlDbType.NVarChar)
           CreateUpdate.Parameters.Add("@CompanyABN", SqlDbType.NVarChar)
           CreateUpdate.Parameters.Add("@CompanyEnableBatchLot", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@FreightCompanyID", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@VendorNo", SqlDbType.NVarChar)
           CreateUpdate.Parameters.Add("@VendorName", SqlDbType.NVarChar)
           CreateUpdate.Parameters.Add("@SalesForceAccountSFID", SqlDbType.NVarChar)
           CreateUpdate.Parameters.Add("@SaleManager", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@ExcludeEmailInvoice", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@CompanyCurrencyCode", SqlDbType.VarChar)
           CreateUpdate.Parameters.Add("@IsDistributionCentre", SqlDbType.Bit)
           CreateUpdate.Parameters.Add("@PaymentTermID", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@IncotermID", SqlDbType.Int)
           CreateUpdate.Parameters.Add("@MinDeliveryDays", SqlDbType.Int)
           ' This parameter list has the same names, types and order as CreateInsert's, plus
           ' @CompanyID at the start. Both lists must change together.
           CreateUpdate.Parameters.Add("@IntegrationSystemCompanyID", SqlDbType.NVarChar)
       End Function

       ''' <summary>
       ''' Deletes at most one row, matched by its CompanyID. ExecuteNonQuery returns 1 when the row
       ''' existed and 0 when it did not, so a repeated delete is not an error.
       ''' </summary>
       Private Shared Function CreateDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
           Dim strSQL As String

           strSQL = "DELETE FROM [Company]" & vbNewLine & "WHERE [CompanyID] = @CompanyID"
           CreateDelete = New SqlCommand(strSQL, scConnection, stTransaction)
           CreateDelete.CommandTimeout = SQLTIMEOUT

           ' This single Int parameter is the only input, so one command can delete many rows in
           ' turn by resetting its Value before each execution.
           CreateDelete.Parameters.Add("@CompanyID", SqlDbType.Int)
       End Function


#End Region

   End Class

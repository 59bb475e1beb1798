' Provides bulk read and write helpers for the Company table. GetCountAsync and LoadAllAsync build
' a command with CreateCount or CreateSelect and run it. CreateBulkMerge and CreateBulkDelete
' build SQL that reads from a temporary table named #Source. That table must already exist on the
' same connection and session before either command runs, holding the Company columns plus
' __RecordIndex__ and the column named by BULK_MERGE_MODIFIED_FLAG_FIELD. The merge returns one
' row per affected record so a caller can tie results back to its inputs by record index and tally
' them in a Changes value. Ordinals maps column names to reader positions, and EscapeSqlName
' brackets the identifiers spliced into the SQL.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Partial Friend Class DbSmsCompany
    Implements INotifyPropertyChanged

#Region "Methods"
    '''<summary>
    ''' This structure represents a set of numbers of records modified by an operation.
    '''</summary>
    Public Structure Changes

        '''<Summary>
        ''' Represents the total number of records modified by the operation.
        '''</Summary>
        Public Total As Integer

        '''<Summary>
        ''' Represents the number of records inserted by the operation.
        '''</Summary>
        Public Inserted As Integer

        '''<Summary>
        ''' Represents the number of records updated by the operation.
        '''</Summary>
        Public Updated As Integer

        '''<Summary>
        ''' Represents the number of records deleted by the operation.
        '''</Summary>
        Public Deleted As Integer

        ''' <summary>
        ''' Total is the sum of the three counts and is fixed here, so changing a field later does
        ''' not update it. For example, 3 inserted, 2 updated and 1 deleted give Total 6.
        ''' </summary>
        Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
            Me.Total = intInserted + intUpdated + intDeleted
            Me.Inserted = intInserted
            Me.Updated = intUpdated
            Me.Deleted = intDeleted
        End Sub

    End Structure

    '''<Summary>
    ''' This class represents a cached mapping from Field objects to their ordinals inside SqlDataReader objects.
    '''</Summary>
    Public NotInheritable Class Ordinals
        ''' <summary>
        ''' Each field holds the zero-based position of its column in the reader the instance was
        ''' built from. It is -1 when no column of that name exists, because List.IndexOf returns -1
        ''' on a miss, so callers should check for -1 before reading an optional column.
        ''' </summary>
        Public FieldCompanyID As Integer
        Public FieldSuburbID As Integer
        Public FieldCompanyName As Integer
        Public FieldCompanyAddress As Integer
        Public FieldStateID As Integer
        Public FieldCompanyPricingLevel As Integer
        Public FieldCompanyInactive As Integer
        Public FieldCompanyWebsite As Integer
        Public FieldCompanyTruckRunNo As Integer
        Public FieldCompanyDeliveryPriority As Integer
        Public FieldCompanyTerminalNo As Integer
        Public FieldCompanyTypeID As Integer
        Public FieldCompanyCode As Integer
        Public FieldCompanyPostalAddress As Integer
        Public FieldCompanyStatus As Integer
        Public FieldCompanyEditDate As Integer
        Public FieldCompanyRebate As Integer
        Public FieldGroupID As Integer
        Public FieldCompanyCreditDays As Integer
        Public FieldCompanyRequiresOrderNo As Integer
        Public FieldCompanyEmailAddress As Integer
        Public FieldCompanyFax As Integer
        Public FieldCompanyTel As Integer
        Public FieldCompanyCustomText3 As Integer
        Public FieldCompanyCustomText2 As Integer
        Public FieldCompanyCustomText1 As Integer
        Public FieldCompanyCustomText5 As Integer
        Public FieldCompanyCustomText4 As Integer
        Public FieldCompanyStandingOrderNoDate As Integer
        Public FieldCompanyStandingOrderNo As Integer
        Public FieldCompanyNote As Integer
        Public FieldCompanyIsSynch As Integer
        Public FieldCompanyIsEnableCarton As Integer
        Public FieldHQID As Integer
        Public FieldCompanyReferenceCode As Integer
        Public FieldHooksOnLoan As Integer
        Public FieldCompanyDiscount As Integer
        Public FieldCompanyOrderNote As Integer
        Public FieldCompanySalesNote As Integer
        Public FieldCompanyEntity As Integer
        Public FieldCompanyPostcode As Integer
        Public FieldCompanyContact As Integer
        Public FieldCountryID As Integer
        Public FieldExcludeExport As Integer
        Public FieldCompanyNotifyBackOrder As Integer
        Public FieldCompanyReqCtnPacking As Integer
        Public FieldSiteID As Integer
        Public FieldCompanyModified As Integer
        Public FieldCompanyEmailOnExport As Integer
        Public FieldCompanyMargin As Integer
        Public FieldCompanyExoAccNo As Integer
        Public FieldCompanyConsumerKey As Integer
        Public FieldCompanyConsumerSecret As Integer
        Public FieldCompanyABN As Integer
        Public FieldCompanyEnableBatchLot As Integer
        Public FieldFreightCompanyID As Integer
        Public FieldVendorNo As Integer
        Public FieldVendorName As Integer
        Public FieldSalesForceAccountSFID As Integer
        Public FieldSaleManager As Integer
        Public FieldExcludeEmailInvoice As Integer
        Public FieldCompanyCurrencyCode As Integer
        Public FieldIsDistributionCentre As Integer
        Public FieldPaymentTermID As Integer
        Public FieldIncotermID As Integer
        Public FieldMinDeliveryDays As Integer
        Public FieldIntegrationSystemCompanyID As Integer

        ''' <summary>
        ''' Lowercases every column name once and then looks up each expected name, with the prefix
        ''' glued in front. The prefix itself is not lowercased, so it must be passed in lower case
        ''' to match. For example, the column "C_CompanyID" is found with the prefix "c_" but gives
        ''' -1 with "C_". When two columns lower to the same name, the first one wins.
        ''' </summary>
        Public Sub New(drReader As SqlDataReader, Optional strFieldPrefix As String = Nothing)
            ' Names are stored in reader order, so a name's index in this list is the ordinal that
            ' SqlDataReader.GetOrdinal-style access expects.
            Dim lstFields As New List(Of String)
            For intField = 0 To drReader.FieldCount - 1
                lstFields.Add(drReader.GetName(intField).ToLower)
            Next
            ' If(strFieldPrefix, String.Empty) treats a Nothing prefix as no prefix, so the bare
            ' column names are searched.
            FieldCompanyID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyid")
            FieldSuburbID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "suburbid")
            FieldCompanyName = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyname")
            FieldCompanyAddress = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyaddress")
            FieldStateID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "stateid")
            FieldCompanyPricingLevel = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companypricinglevel")
            FieldCompanyInactive = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyinactive")
            FieldCompanyWebsite = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companywebsite")
            FieldCompanyTruckRunNo = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companytruckrunno")
            FieldCompanyDeliveryPriority = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companydeliverypriority")
            FieldCompanyTerminalNo = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyterminalno")
            FieldCompanyTypeID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companytypeid")
            FieldCompanyCode = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companycode")
            FieldCompanyPostalAddress = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companypostaladdress")
            FieldCompanyStatus = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companystatus")
            FieldCompanyEditDate = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyeditdate")
            FieldCompanyRebate = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyrebate")
            FieldGroupID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "groupid")
            FieldCompanyCreditDays = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companycreditdays")
            FieldCompanyRequiresOrderNo = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyrequiresorderno")
            FieldCompanyEmailAddress = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyemailaddress")
            FieldCompanyFax = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyfax")
            FieldCompanyTel = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companytel")
            FieldCompanyCustomText3 = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companycustomtext3")
            FieldCompanyCustomText2 = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companycustomtext2")
            FieldCompanyCustomText1 = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companycustomtext1")
            FieldCompanyCustomText5 = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companycustomtext5")
            FieldCompanyCustomText4 = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companycustomtext4")
            FieldCompanyStandingOrderNoDate = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companystandingordernodate")
            FieldCompanyStandingOrderNo = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companystandingorderno")
            FieldCompanyNote = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companynote")
            FieldCompanyIsSynch = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyissynch")
            FieldCompanyIsEnableCarton = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyisenablecarton")
            FieldHQID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "hqid")
            FieldCompanyReferenceCode = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyreferencecode")
            FieldHooksOnLoan = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "hooksonloan")
            FieldCompanyDiscount = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companydiscount")
            FieldCompanyOrderNote = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyordernote")
            FieldCompanySalesNote = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companysalesnote")
            FieldCompanyEntity = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyentity")
            FieldCompanyPostcode = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companypostcode")
            FieldCompanyContact = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companycontact")
            FieldCountryID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "countryid")
            FieldExcludeExport = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "excludeexport")
            FieldCompanyNotifyBackOrder = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companynotifybackorder")
            FieldCompanyReqCtnPacking = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyreqctnpacking")
            FieldSiteID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "siteid")
            FieldCompanyModified = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companymodified")
            FieldCompanyEmailOnExport = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyemailonexport")
            FieldCompanyMargin = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companymargin")
            FieldCompanyExoAccNo = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyexoaccno")
            FieldCompanyConsumerKey = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyconsumerkey")
            FieldCompanyConsumerSecret = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyconsumersecret")
            FieldCompanyABN = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyabn")
            FieldCompanyEnableBatchLot = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companyenablebatchlot")
            FieldFreightCompanyID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "freightcompanyid")
            FieldVendorNo = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "vendorno")
            FieldVendorName = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "vendorname")
            FieldSalesForceAccountSFID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "salesforceaccountsfid")
            FieldSaleManager = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "salemanager")
            FieldExcludeEmailInvoice = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "excludeemailinvoice")
            FieldCompanyCurrencyCode = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "companycurrencycode")
            FieldIsDistributionCentre = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "isdistributioncentre")
            FieldPaymentTermID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "paymenttermid")
            FieldIncotermID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "incotermid")
            FieldMinDeliveryDays = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "mindeliverydays")
            FieldIntegrationSystemCompanyID = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "integrationsystemcompanyid")
        End Sub
    End Class

    ''' <summary>
    ''' Passes Nothing for both filter arguments of CreateCount and converts the single scalar with
    ''' CInt. A DBNull scalar would make CInt throw. The Using block keeps the command alive until
    ''' the awaited call has finished.
    ''' </summary>
    Public Shared Async Function GetCountAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CInt(Await LoadFromScalarAsync(scCommand))
        End Using
    End Function

    ''' <summary>
    ''' The DirectCast calls give each Nothing a definite array type, so overload resolution picks
    ''' the CreateSelect signature that takes String(), SqlParameter() and String() arguments. The
    ''' command then feeds LoadFromCommandListAsync, which builds the list of rows.
    ''' </summary>
    Public Shared Async Function LoadAllAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsCompany))
        Using scCommand As SqlCommand = CreateSelect(DirectCast(Nothing, String()), DirectCast(Nothing, SqlParameter()), DirectCast(Nothing, String()), scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function

    ''' <summary>
    ''' Builds a MERGE from #Source into Company. Each flag adds one WHEN clause, so at least one
    ''' must be True for the statement to be valid SQL. When delete and partition fields are both
    ''' used, the command needs a parameter named @&lt;field&gt; for every partition field before it
    ''' runs. The reply is a result set of (CompanyID, action, record index) rows.
    ''' </summary>
    Private Shared Function CreateBulkMerge(blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, astrPartitionFields As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        ' @Output collects the OUTPUT rows. $action is written as INSERT, UPDATE or DELETE, which
        ' fits in NVARCHAR(10). The ON test treats two NULL CompanyIDs as a match, but a NULL on
        ' only one side never matches, so a source row with a NULL CompanyID only matches a target
        ' row whose CompanyID is also NULL.
        Dim strSql As String = "DECLARE @Output TABLE([CompanyID] INT, [__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbCrLf &
            "MERGE INTO [Company] AS d" & vbCrLf &
            "USING [#Source] AS s" & vbCrLf &
            "ON (((d.[CompanyID] IS NOT NULL AND s.[CompanyID] IS NOT NULL AND d.[CompanyID] = s.[CompanyID]) OR (d.[CompanyID] IS NULL AND s.[CompanyID] IS NULL)))" & vbCrLf

        ' Partition fields narrow the match further. For example, {"SiteID"} appends "AND
        ' (d.[SiteID] = s.[SiteID])", so a source row only matches a target row in the same
        ' partition. A NULL in a partition column fails the equality and stops the match.
        If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
            strSql &= "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray) & ")" & vbCrLf
        End If
        ' CompanyID is left out of the insert column list, so new rows take their CompanyID from
        ' the table itself. OUTPUT INSERTED.[CompanyID] then reports the stored value back for
        ' each inserted row.
        If blnInsert Then
            strSql &= "WHEN NOT MATCHED BY TARGET" & vbCrLf
            strSql &= "    THEN INSERT ([SuburbID], [CompanyName], [CompanyAddress], [StateID], [CompanyPricingLevel], [CompanyInactive], [CompanyWebsite], [CompanyTruckRunNo], [CompanyDeliveryPriority], [CompanyTerminalNo], [CompanyTypeID], [CompanyCode], [CompanyPostalAddress], [CompanyStatus], [CompanyEditDate], [CompanyRebate], [GroupID], [CompanyCreditDays], [CompanyRequiresOrderNo], [CompanyEmailAddress], [CompanyFax], [CompanyTel], [CompanyCustomText3], [CompanyCustomText2], [CompanyCustomText1], [CompanyCustomText5], [CompanyCustomText4], [CompanyStandingOrderNoDate], [CompanyStandingOrderNo], [CompanyNote], [CompanyIsSynch], [CompanyIsEnableCarton], [HQID], [CompanyReferenceCode], [HooksOnLoan], [CompanyDiscount], [CompanyOrderNote], [CompanySalesNote], [CompanyEntity], [CompanyPostcode], [CompanyContact], [CountryID], [ExcludeExport], [CompanyNotifyBackOrder], [CompanyReqCtnPacking], [SiteID], [CompanyModified], [CompanyEmailOnExport], [CompanyMargin], [CompanyExoAccNo], [CompanyConsumerKey], [CompanyConsumerSecret], [CompanyABN], [CompanyEnableBatchLot], [FreightCompanyID], [VendorNo], [VendorName], [SalesForceAccountSFID], [SaleManager], [ExcludeEmailInvoice], [CompanyCurrencyCode], [IsDistributionCentre], [PaymentTermID], [IncotermID], [MinDeliveryDays], [IntegrationSystemCompanyID])" & vbCrLf
            strSql &= "    VALUES (s.[SuburbID], s.[CompanyName], s.[CompanyAddress], s.[StateID], s.[CompanyPricingLevel], s.[CompanyInactive], s.[CompanyWebsite], s.[CompanyTruckRunNo], s.[CompanyDeliveryPriority], s.[CompanyTerminalNo], s.[CompanyTypeID], s.[CompanyCode], s.[CompanyPostalAddress], s.[CompanyStatus], s.[CompanyEditDate], s.[CompanyRebate], s.[GroupID], s.[CompanyCreditDays], s.[CompanyRequiresOrderNo], s.[CompanyEmailAddress], s.[CompanyFax], s.[CompanyTel], s.[CompanyCustomText3], s.[CompanyCustomText2], s.[CompanyCustomText1], s.[CompanyCustomText5], s.[CompanyCustomText4], s.[CompanyStandingOrderNoDate], s.[CompanyStandingOrderNo], s.[CompanyNote], s.[CompanyIsSynch], s.[CompanyIsEnableCarton], s.[HQID], s.[CompanyReferenceCode], s.[HooksOnLoan], s.[CompanyDiscount], s.[CompanyOrderNote], s.[CompanySalesNote], s.[CompanyEntity], s.[CompanyPostcode], s.[CompanyContact], s.[CountryID], s.[ExcludeExport], s.[CompanyNotifyBackOrder], s.[CompanyReqCtnPacking], s.[SiteID], s.[CompanyModified], s.[CompanyEmailOnExport], s.[CompanyMargin], s.[CompanyExoAccNo], s.[CompanyConsumerKey], s.[CompanyConsumerSecret], s.[CompanyABN], s.[CompanyEnableBatchLot], s.[FreightCompanyID], s.[VendorNo], s.[VendorName], s.[SalesForceAccountSFID], s.[SaleManager], s.[ExcludeEmailInvoice], s.[CompanyCurrencyCode], s.[IsDistributionCentre], s.[PaymentTermID], s.[IncotermID], s.[MinDeliveryDays], s.[IntegrationSystemCompanyID])" & vbCrLf
        End If
        ' Deletes target rows that no #Source row matches. This makes #Source the complete desired
        ' set of rows, within a partition when partition fields are given.
        If blnDelete Then
            If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
                ' Each partition field is compared to a parameter rather than to s, because an
                ' unmatched target row has no source row. For example, {"SiteID"} gives "WHEN NOT
                ' MATCHED BY SOURCE AND (d.[SiteID] = @SiteID)", which limits deletion to one
                ' site. The column name is escaped but the parameter name is used as given, so it
                ' must be a valid parameter name.
                strSql &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray) & ")" & vbCrLf
            Else
                ' With no partition fields, every Company row absent from #Source is deleted.
                strSql &= "WHEN NOT MATCHED BY SOURCE" & vbCrLf
            End If
            strSql &= "    THEN DELETE" & vbCrLf
        End If
        If blnUpdate Then
            ' Matched rows are only rewritten when the flag column equals 1. Other matched rows
            ' stay untouched and add no row to @Output, so they are not counted as updates.
            strSql &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbCrLf
            ' Every column except CompanyID is copied from the source row, so a matched row
            ' becomes a full copy of its #Source row.
            strSql &= "    THEN UPDATE SET d.[SuburbID] = s.[SuburbID], d.[CompanyName] = s.[CompanyName], d.[CompanyAddress] = s.[CompanyAddress], d.[StateID] = s.[StateID], d.[CompanyPricingLevel] = s.[CompanyPricingLevel], d.[CompanyInactive] = s.[CompanyInactive], d.[CompanyWebsite] = s.[CompanyWebsite], d.[CompanyTruckRunNo] = s.[CompanyTruckRunNo], d.[CompanyDeliveryPriority] = s.[CompanyDeliveryPriority], d.[CompanyTerminalNo] = s.[CompanyTerminalNo], d.[CompanyTypeID] = s.[CompanyTypeID], d.[CompanyCode] = s.[CompanyCode], d.[CompanyPostalAddress] = s.[CompanyPostalAddress], d.[CompanyStatus] = s.[CompanyStatus], d.[CompanyEditDate] = s.[CompanyEditDate], d.[CompanyRebate] = s.[CompanyRebate], d.[GroupID] = s.[GroupID], d.[CompanyCreditDays] = s.[CompanyCreditDays], d.[CompanyRequiresOrderNo] = s.[CompanyRequiresOrderNo], d.[CompanyEmailAddress] = s.[CompanyEmailAddress], d.[CompanyFax] = s.[CompanyFax], d.[CompanyTel] = s.[CompanyTel], d.[CompanyCustomText3] = s.[CompanyCustomText3], d.[CompanyCustomText2] = s.[CompanyCustomText2], d.[CompanyCustomText1] = s.[CompanyCustomText1], d.[CompanyCustomText5] = s.[CompanyCustomText5], d.[CompanyCustomText4] = s.[CompanyCustomText4], d.[CompanyStandingOrderNoDate] = s.[CompanyStandingOrderNoDate], d.[CompanyStandingOrderNo] = s.[CompanyStandingOrderNo], d.[CompanyNote] = s.[CompanyNote], d.[CompanyIsSynch] = s.[CompanyIsSynch], d.[CompanyIsEnableCarton] = s.[CompanyIsEnableCarton], d.[HQID] = s.[HQID], d.[CompanyReferenceCode] = s.[CompanyReferenceCode], d.[HooksOnLoan] = s.[HooksOnLoan], d.[CompanyDiscount] = s.[CompanyDiscount], d.[CompanyOrderNote] = s.[CompanyOrderNote], d.[CompanySalesNote] = s.[CompanySalesNote], d.[CompanyEntity] = s.[CompanyEntity], d.[CompanyPostcode] = s.[CompanyPostcode], d.[CompanyContact] = s.[CompanyContact], d.[CountryID] = s.[CountryID], d.[ExcludeExport] = s.[ExcludeExport], d.[CompanyNotifyBackOrder] = s.[CompanyNotifyBackOrder], d.[CompanyReqCtnPacking] = s.[CompanyReqCtnPacking], d.[SiteID] = s.[SiteID], d.[CompanyModified] = s.[CompanyModified], d.[CompanyEmailOnExport] = s.[CompanyEmailOnExport], d.[CompanyMargin] = s.[CompanyMargin], d.[CompanyExoAccNo] = s.[CompanyExoAccNo], d.[CompanyConsumerKey] = s.[CompanyConsumerKey], d.[CompanyConsumerSecret] = s.[CompanyConsumerSecret], d.[CompanyABN] = s.[CompanyABN], d.[CompanyEnableBatchLot] = s.[CompanyEnableBatchLot], d.[FreightCompanyID] = s.[FreightCompanyID], d.[VendorNo] = s.[VendorNo], d.[VendorName] = s.[VendorName], d.[SalesForceAccountSFID] = s.[SalesForceAccountSFID], d.[SaleManager] = s.[SaleManager], d.[ExcludeEmailInvoice] = s.[ExcludeEmailInvoice], d.[CompanyCurrencyCode] = s.[CompanyCurrencyCode], d.[IsDistributionCentre] = s.[IsDistributionCentre], d.[PaymentTermID] = s.[PaymentTermID], d.[IncotermID] = s.[IncotermID], d.[MinDeliveryDays] = s.[MinDeliveryDays], d.[IntegrationSystemCompanyID] = s.[IntegrationSystemCompanyID]" & vbCrLf
        End If
        ' For deleted rows, INSERTED.[CompanyID] and s.[__RecordIndex__] both come back NULL,
        ' because there is no inserted row and no source row. Callers must therefore count deletes
        ' by action rather than by record index.
        strSql &= "OUTPUT INSERTED.[CompanyID], $action, s.[__RecordIndex__] INTO @Output;" & vbCrLf
        ' Reading @Output in a separate SELECT returns the merge results as an ordinary result set
        ' to the calling reader.
        strSql &= "SELECT * FROM @Output"
        ' The command is bound to the given connection and transaction, so #Source must be visible
        ' in that same session.
        Return New SqlCommand(strSql, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }
    End Function

    ''' <summary>
    ''' Deletes every Company row that matches a #Source row, using the same CompanyID test as the
    ''' merge, NULL-to-NULL matching included. No partition filter applies and no output table is
    ''' produced.
    ''' </summary>
    Private Shared Function CreateBulkDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strSql As String = "DELETE d" & vbCrLf &
            "FROM [Company] d" & vbCrLf &
            "INNER JOIN [#Source] s ON (((d.[CompanyID] IS NOT NULL AND s.[CompanyID] IS NOT NULL AND d.[CompanyID] = s.[CompanyID]) OR (d.[CompanyID] IS NULL AND s.[CompanyID] IS NULL)))"

        Return New SqlCommand(strSql, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }
    End Function

    ''' <summary>
    ''' Wraps a name in square brackets and doubles any closing bracket inside it, so the name stays
    ''' a single identifier. For example, "Site]ID" becomes "[Site]]ID]".
    ''' </summary>
    Private Shared Function EscapeSqlName(strName As String) As String
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function
#End Region

End Class

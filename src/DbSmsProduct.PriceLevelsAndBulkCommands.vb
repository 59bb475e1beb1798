' Describes the product table's columns and builds the SQL commands for bulk changes to it.
' Ordinals finds where each column sits in a data reader's result set. Changes holds insert,
' update and delete counts. The default PriceLvl property reaches any numbered price level through
' a reflection map that is built once per type. CreateBulkMerge and CreateBulkDelete both read
' from a [#Source] temp table that must already exist on the given connection, and EscapeSqlName
' quotes every identifier they take from callers. GetLookup loads every product and groups them by
' ID.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Reflection

Partial Friend Class DbSmsProduct
    Implements INotifyPropertyChanged

#Region "Constants"

#Region "Escaped field names"
    ''' <summary>
    ''' Bracketed column names of the product table, in the same order as the Ordinals fields and
    ''' the INSERT column list in CreateBulkMerge, which leaves out ProductID. Each name must match
    ''' its database column exactly as it is spelled here, so keep the three lists in step when a
    ''' column is added or renamed.
    ''' </summary>
    Public Shared ReadOnly EscapedSelectFields As String() =
    {"[ProductID]",
        "[ProductPLUCode]",
        "[ProductTypeID]",
        "[ProductDescription]",
        "[ProductPackagingID]",
        "[ProductPrice]",
        "[PriceLvl1]",
        "[PriceLvl2]",
        "[PriceLvl3]",
        "[PriceLvl4]",
        "[PriceLvl5]",
        "[PriceLvl6]",
        "[PriceLvl7]",
        "[PriceLvl8]",
        "[PriceLvl9]",
        "[PriceLvl10]",
        "[PriceLvl11]",
        "[PriceLvl12]",
        "[PriceLvl13]",
        "[PriceLvl14]",
        "[PriceLvl15]",
        "[PriceLvl16]",
        "[PriceLvl17]",
        "[PriceLvl18]",
        "[PriceLvl19]",
        "[PriceLvl20]",
        "[ProductInactive]",
        "[ProductWeightBased]",
        "[ProductEANBarcode]",
        "[CyhperType]",
        "[CompanyTypeID]",
        "[ProductAccountingCode]",
        "[ProductTax]",
        "[ProductLocationID]",
        "[ProductWeight]",
        "[ProductTypeOrder]",
        "[SpecieCode]",
        "[ProductAreaID]",
        "[ProductGroupID]",
        "[ProductCost]",
        "[ProductOrderWarn]",
        "[ProductCustomText1]",
        "[ProductCustomText2]",
        "[ProductCustomerCode]",
        "[ProductIsSynch]",
        "[PackSizeID]",
        "[ProductLastSyncBL]",
        "[ProductLastSyncBN]",
        "[ProductLastSyncFS]",
        "[ProductBrandName]",
        "[UnitOfMeasureID]",
        "[ProductCurrentQTY]",
        "[ProductCurrentWeight]",
        "[PriceLvl21]",
        "[PriceLvl22]",
        "[PriceLvl23]",
        "[PriceLvl24]",
        "[PriceLvl25]",
        "[PriceLvl26]",
        "[PriceLvl27]",
        "[PriceLvl28]",
        "[PriceLvl29]",
        "[PriceLvl30]",
        "[ProductCustomText3]",
        "[ProductCustomText4]",
        "[ProductCustomText5]",
        "[ProductReplacementCode1]",
        "[ProductReplacementCode2]",
        "[ProductMinPrice]",
        "[ProductGLCode]",
        "[ProductCategoryID]",
        "[ProductFeightCost]",
        "[ProductExcludeOrderSearch]",
        "[ProductAveWeight]",
        "[IsEnableCarton]",
        "[ProductMarkProduction]",
        "[ProductOnCost]",
        "[ProductOnHold]",
        "[ProductMaxPrice]"}
#End Region

    ''' <summary>
    ''' Column positions for one result set, so a row can be read by ordinal rather than by name. A
    ''' field holds -1 when its column is not in the result set, so readers of these values must
    ''' check for -1 before using it.
    ''' </summary>
    Public NotInheritable Class Ordinals
        ''' <summary>
        ''' Like every field below, this is a zero-based column index from the constructor, or -1
        ''' when the column is absent.
        ''' </summary>
        Public FieldProductID As Integer
        Public FieldProductPLUCode As Integer
        Public FieldProductTypeID As Integer
        Public FieldProductDescription As Integer
        Public FieldProductPackagingID As Integer
        Public FieldProductPrice As Integer
        Public FieldPriceLvl1 As Integer
        Public FieldPriceLvl2 As Integer
        Public FieldPriceLvl3 As Integer
        Public FieldPriceLvl4 As Integer
        Public FieldPriceLvl5 As Integer
        Public FieldPriceLvl6 As Integer
        Public FieldPriceLvl7 As Integer
        Public FieldPriceLvl8 As Integer
        Public FieldPriceLvl9 As Integer
        Public FieldPriceLvl10 As Integer
        Public FieldPriceLvl11 As Integer
        Public FieldPriceLvl12 As Integer
        Public FieldPriceLvl13 As Integer
        Public FieldPriceLvl14 As Integer
        Public FieldPriceLvl15 As Integer
        Public FieldPriceLvl16 As Integer
        Public FieldPriceLvl17 As Integer
        Public FieldPriceLvl18 As Integer
        Public FieldPriceLvl19 As Integer
        Public FieldPriceLvl20 As Integer
        Public FieldProductInactive As Integer
        Public FieldProductWeightBased As Integer
        Public FieldProductEANBarcode As Integer
        Public FieldCyhperType As Integer
        Public FieldCompanyTypeID As Integer
        Public FieldProductAccountingCode As Integer
        Public FieldProductTax As Integer
        Public FieldProductLocationID As Integer
        Public FieldProductWeight As Integer
        Public FieldProductTypeOrder As Integer
        Public FieldSpecieCode As Integer
        Public FieldProductAreaID As Integer
        Public FieldProductGroupID As Integer
        Public FieldProductCost As Integer
        Public FieldProductOrderWarn As Integer
        Public FieldProductCustomText1 As Integer
        Public FieldProductCustomText2 As Integer
        Public FieldProductCustomerCode As Integer
        Public FieldProductIsSynch As Integer
        Public FieldPackSizeID As Integer
        Public FieldProductLastSyncBL As Integer
        Public FieldProductLastSyncBN As Integer
        Public FieldProductLastSyncFS As Integer
        Public FieldProductBrandName As Integer
        Public FieldUnitOfMeasureID As Integer
        Public FieldProductCurrentQTY As Integer
        Public FieldProductCurrentWeight As Integer
        Public FieldPriceLvl21 As Integer
        Public FieldPriceLvl22 As Integer
        Public FieldPriceLvl23 As Integer
        Public FieldPriceLvl24 As Integer
        Public FieldPriceLvl25 As Integer
        Public FieldPriceLvl26 As Integer
        Public FieldPriceLvl27 As Integer
        Public FieldPriceLvl28 As Integer
        Public FieldPriceLvl29 As Integer
        Public FieldPriceLvl30 As Integer
        Public FieldProductCustomText3 As Integer
        Public FieldProductCustomText4 As Integer
        Public FieldProductCustomText5 As Integer
        Public FieldProductReplacementCode1 As Integer
        Public FieldProductReplacementCode2 As Integer
        Public FieldProductMinPrice As Integer
        Public FieldProductGLCode As Integer
        Public FieldProductCategoryID As Integer
        Public FieldProductFeightCost As Integer
        Public FieldProductExcludeOrderSearch As Integer
        Public FieldProductAveWeight As Integer
        Public FieldIsEnableCarton As Integer
        Public FieldProductMarkProduction As Integer
        Public FieldProductOnCost As Integer
        Public FieldProductOnHold As Integer
        Public FieldProductMaxPrice As Integer

        ''' <summary>
        ''' Matching ignores case because the reader's column names are lowercased before the
        ''' search. The prefix is prepended unchanged, so a prefix with capital letters never
        ''' matches. If two columns have the same name, IndexOf returns the first one. For example,
        ''' with prefix "p_" and columns "P_ProductID" and "P_PriceLvl1", FieldProductID becomes 0,
        ''' FieldPriceLvl1 becomes 1, and every other field becomes -1.
        ''' </summary>
        Public Sub New(ByVal drReader As SqlDataReader, Optional ByVal strFieldPrefix As String = Nothing)
            Dim lstNames As List(Of String) = New List(Of String)
            ' Captures the names in column order, so each list index equals the reader's ordinal
            ' for that column.
            For intIndex As Integer = 0 To drReader.FieldCount - 1
                lstNames.Add(drReader.GetName(intIndex).ToLower)
            Next
            ' A Nothing prefix is treated as no prefix, so the plain column names are searched.
            Me.FieldProductID = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productid"))
            Me.FieldProductPLUCode = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productplucode"))
            Me.FieldProductTypeID = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "producttypeid"))
            Me.FieldProductDescription = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productdescription"))
            Me.FieldProductPackagingID = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productpackagingid"))
            Me.FieldProductPrice = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productprice"))
            Me.FieldPriceLvl1 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl1"))
            Me.FieldPriceLvl2 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl2"))
            Me.FieldPriceLvl3 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl3"))
            Me.FieldPriceLvl4 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl4"))
            Me.FieldPriceLvl5 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl5"))
            Me.FieldPriceLvl6 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl6"))
            Me.FieldPriceLvl7 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl7"))
            Me.FieldPriceLvl8 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl8"))
            Me.FieldPriceLvl9 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl9"))
            Me.FieldPriceLvl10 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl10"))
            Me.FieldPriceLvl11 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl11"))
            Me.FieldPriceLvl12 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl12"))
            Me.FieldPriceLvl13 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl13"))
            Me.FieldPriceLvl14 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl14"))
            Me.FieldPriceLvl15 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl15"))
            Me.FieldPriceLvl16 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl16"))
            Me.FieldPriceLvl17 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl17"))
            Me.FieldPriceLvl18 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl18"))
            Me.FieldPriceLvl19 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl19"))
            Me.FieldPriceLvl20 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl20"))
            Me.FieldProductInactive = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productinactive"))
            Me.FieldProductWeightBased = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productweightbased"))
            Me.FieldProductEANBarcode = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "producteanbarcode"))
            Me.FieldCyhperType = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "cyhpertype"))
            Me.FieldCompanyTypeID = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "companytypeid"))
            Me.FieldProductAccountingCode = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productaccountingcode"))
            Me.FieldProductTax = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "producttax"))
            Me.FieldProductLocationID = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productlocationid"))
            Me.FieldProductWeight = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productweight"))
            Me.FieldProductTypeOrder = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "producttypeorder"))
            Me.FieldSpecieCode = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "speciecode"))
            Me.FieldProductAreaID = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productareaid"))
            Me.FieldProductGroupID = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productgroupid"))
            Me.FieldProductCost = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productcost"))
            Me.FieldProductOrderWarn = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productorderwarn"))
            Me.FieldProductCustomText1 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productcustomtext1"))
            Me.FieldProductCustomText2 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productcustomtext2"))
            Me.FieldProductCustomerCode = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productcustomercode"))
            Me.FieldProductIsSynch = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productissynch"))
            Me.FieldPackSizeID = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "packsizeid"))
            Me.FieldProductLastSyncBL = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productlastsyncbl"))
            Me.FieldProductLastSyncBN = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productlastsyncbn"))
            Me.FieldProductLastSyncFS = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productlastsyncfs"))
            Me.FieldProductBrandName = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productbrandname"))
            Me.FieldUnitOfMeasureID = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "unitofmeasureid"))
            Me.FieldProductCurrentQTY = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productcurrentqty"))
            Me.FieldProductCurrentWeight = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productcurrentweight"))
            Me.FieldPriceLvl21 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl21"))
            Me.FieldPriceLvl22 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl22"))
            Me.FieldPriceLvl23 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl23"))
            Me.FieldPriceLvl24 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl24"))
            Me.FieldPriceLvl25 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl25"))
            Me.FieldPriceLvl26 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl26"))
            Me.FieldPriceLvl27 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl27"))
            Me.FieldPriceLvl28 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl28"))
            Me.FieldPriceLvl29 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl29"))
            Me.FieldPriceLvl30 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "pricelvl30"))
            Me.FieldProductCustomText3 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productcustomtext3"))
            Me.FieldProductCustomText4 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productcustomtext4"))
            Me.FieldProductCustomText5 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productcustomtext5"))
            Me.FieldProductReplacementCode1 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productreplacementcode1"))
            Me.FieldProductReplacementCode2 = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productreplacementcode2"))
            Me.FieldProductMinPrice = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productminprice"))
            Me.FieldProductGLCode = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productglcode"))
            Me.FieldProductCategoryID = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productcategoryid"))
            Me.FieldProductFeightCost = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productfeightcost"))
            Me.FieldProductExcludeOrderSearch = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productexcludeordersearch"))
            Me.FieldProductAveWeight = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productaveweight"))
            Me.FieldIsEnableCarton = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "isenablecarton"))
            Me.FieldProductMarkProduction = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productmarkproduction"))
            Me.FieldProductOnCost = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productoncost"))
            Me.FieldProductOnHold = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productonhold"))
            Me.FieldProductMaxPrice = lstNames.IndexOf((If(strFieldPrefix, String.Empty) & "productmaxprice"))
        End Sub
    End Class

    ''' <summary>
    ''' Counts the rows a bulk operation affected, split by action.
    ''' </summary>
    Public Structure Changes
        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer

        ''' <summary>
        ''' Total is computed only here from the three counts, for example 3 inserted, 2 updated and
        ''' 1 deleted gives 6. The fields are public and mutable, so changing one later does not
        ''' update Total.
        ''' </summary>
        Public Sub New(ByVal intInserted As Integer, ByVal intUpdated As Integer, ByVal intDeleted As Integer)
            Me.Total = intInserted + intUpdated + intDeleted
            Me.Inserted = intInserted
            Me.Updated = intUpdated
            Me.Deleted = intDeleted
        End Sub
    End Structure

#End Region

#Region "Properties"

#Region "Price Level"
    ''' <summary>
    ''' Filled once, when the shared fields are initialised, and then used by every instance's
    ''' indexer. It maps a level number to its PriceLvlN property.
    ''' </summary>
    Private Shared ms_dicPriceLvl As Dictionary(Of Integer, PropertyInfo) = GetPriceLvlPropDic()

    ''' <summary>
    ''' Reads or writes a price level by number, so product(5) returns PriceLvl5. A level with no
    ''' matching property makes the dictionary lookup throw KeyNotFoundException. The setter goes
    ''' through the property's own setter by reflection, so any logic in that setter still runs.
    ''' </summary>
    Default Public Property PriceLvl(ByVal intLevel As Integer) As Decimal?
        Get
            ' The cast assumes every PriceLvlN property holds a Decimal? value.
            Return CType(ms_dicPriceLvl(intLevel).GetValue(Me), Decimal?)
        End Get
        Set(ByVal value As Decimal?)
            ' SetValue receives the nullable value, so passing Nothing clears the level.
            ms_dicPriceLvl(intLevel).SetValue(Me, value)
        End Set
    End Property

    ''' <summary>
    ''' Scans the public instance properties for names made of "pricelvl" in any case followed by an
    ''' integer. For example, "PriceLvl12" gives Substring(8) = "12" and key 12. The Length &gt; 8
    ''' check leaves out the indexer itself, which is named exactly "PriceLvl", and a name such as
    ''' "PriceLvlX" fails TryParse and is skipped.
    ''' </summary>
    Private Shared Function GetPriceLvlPropDic() As Dictionary(Of Integer, PropertyInfo)
        ' A local dictionary: GetPriceLvlPropDic(intLevel) here would call this function again.
        Dim dicPriceLvl As New Dictionary(Of Integer, PropertyInfo)
        Dim intLevel As Integer
        ' Only public instance properties are searched, so a private or shared PriceLvlN property
        ' is never reachable through the indexer.
        For Each piCurr As PropertyInfo In GetType(DbSmsProduct).GetProperties(BindingFlags.Instance Or BindingFlags.Public)
            If (piCurr.Name.Length > 8) AndAlso piCurr.Name.ToLower.StartsWith("pricelvl") AndAlso Integer.TryParse(piCurr.Name.Substring(8), intLevel) Then
                ' Assigning through the indexer rather than Add means two names that parse to the
                ' same number, such as "PriceLvl1" and "PriceLvl01", do not throw. The one
                ' enumerated last replaces the other.
                dicPriceLvl(intLevel) = piCurr
            End If
        Next piCurr
        ' The result has one entry per distinct level number found, and is empty if the type has
        ' no such properties.
        Return dicPriceLvl
    End Function
#End Region

#End Region

#Region "Bulk Actions"

    ''' <summary>
    ''' Builds, but does not run, a MERGE from [#Source] into [Product]. Each flag adds one WHEN
    ''' branch. The caller must have created [#Source] with every product column plus
    ''' [__RecordIndex__] and the modified-flag column, and must add one parameter per partition
    ''' field whenever blnDelete is set.
    ''' </summary>
    Private Shared Function CreateBulkMerge(ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal astrPartitionFields() As String, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        ' Collects one row for each row the MERGE touches, so the caller can pair new IDs with the
        ' source rows they came from through [__RecordIndex__].
        Dim strSQL As String = "DECLARE @Output TABLE([ProductID] INT, [__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbNewLine
        strSQL &= "MERGE INTO [Product] AS d" & vbNewLine
        strSQL &= "USING [#Source] AS s" & vbNewLine
        ' Rows match on equal non-null IDs, or when both IDs are NULL. A source row with a NULL
        ' ProductID therefore matches only target rows whose ProductID is also NULL, and when
        ' there are none it falls to the insert branch.
        strSQL &= "ON (((d.[ProductID] IS NOT NULL AND s.[ProductID] IS NOT NULL AND d.[ProductID] = s.[ProductID]) OR (d.[ProductID] IS NULL AND s.[ProductID] IS NULL)))" & vbNewLine
        If (Not (astrPartitionFields Is Nothing)) AndAlso (astrPartitionFields.Length > 0) Then
            ' Each partition field adds an equality test to the match, with every name escaped.
            ' For example, {"CompanyTypeID"} appends "AND (d.[CompanyTypeID] =
            ' s.[CompanyTypeID])", so rows only match within the same partition value.
            strSQL &= "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray) & ")" & vbNewLine
        End If
        ' ProductID is left out of the insert columns, so its value comes from the table itself,
        ' and OUTPUT INSERTED.[ProductID] reports it back.
        If (blnInsert) Then
            strSQL &= "WHEN NOT MATCHED BY TARGET" & vbNewLine
            strSQL &= "    THEN INSERT ([ProductPLUCode], [ProductTypeID], [ProductDescription], [ProductPackagingID], [ProductPrice], [PriceLvl1], [PriceLvl2], [PriceLvl3], [PriceLvl4], [PriceLvl5], [PriceLvl6], [PriceLvl7], [PriceLvl8], [PriceLvl9], [PriceLvl10], [PriceLvl11], [PriceLvl12], [PriceLvl13], [PriceLvl14], [PriceLvl15], [PriceLvl16], [PriceLvl17], [PriceLvl18], [PriceLvl19], [PriceLvl20], [ProductInactive], [ProductWeightBased], [ProductEANBarcode], [CyhperType], [CompanyTypeID], [ProductAccountingCode], [ProductTax], [ProductLocationID], [ProductWeight], [ProductTypeOrder], [SpecieCode], [ProductAreaID], [ProductGroupID], [ProductCost], [ProductOrderWarn], [ProductCustomText1], [ProductCustomText2], [ProductCustomerCode], [ProductIsSynch], [PackSizeID], [ProductLastSyncBL], [ProductLastSyncBN], [ProductLastSyncFS], [ProductBrandName], [UnitOfMeasureID], [ProductCurrentQTY], [ProductCurrentWeight], [PriceLvl21], [PriceLvl22], [PriceLvl23], [PriceLvl24], [PriceLvl25], [PriceLvl26], [PriceLvl27], [PriceLvl28], [PriceLvl29], [PriceLvl30], [ProductCustomText3], [ProductCustomText4], [ProductCustomText5], [ProductReplacementCode1], [ProductReplacementCode2], [ProductMinPrice], [ProductGLCode], [ProductCategoryID], [ProductFeightCost], [ProductExcludeOrderSearch], [ProductAveWeight], [IsEnableCarton], [ProductMarkProduction], [ProductOnCost], [ProductOnHold], [ProductMaxPrice])" & vbNewLine
            strSQL &= "    VALUES (s.[ProductPLUCode], s.[ProductTypeID], s.[ProductDescription], s.[ProductPackagingID], s.[ProductPrice], s.[PriceLvl1], s.[PriceLvl2], s.[PriceLvl3], s.[PriceLvl4], s.[PriceLvl5], s.[PriceLvl6], s.[PriceLvl7], s.[PriceLvl8], s.[PriceLvl9], s.[PriceLvl10], s.[PriceLvl11], s.[PriceLvl12], s.[PriceLvl13], s.[PriceLvl14], s.[PriceLvl15], s.[PriceLvl16], s.[PriceLvl17], s.[PriceLvl18], s.[PriceLvl19], s.[PriceLvl20], s.[ProductInactive], s.[ProductWeightBased], s.[ProductEANBarcode], s.[CyhperType], s.[CompanyTypeID], s.[ProductAccountingCode], s.[ProductTax], s.[ProductLocationID], s.[ProductWeight], s.[ProductTypeOrder], s.[SpecieCode], s.[ProductAreaID], s.[ProductGroupID], s.[ProductCost], s.[ProductOrderWarn], s.[ProductCustomText1], s.[ProductCustomText2], s.[ProductCustomerCode], s.[ProductIsSynch], s.[PackSizeID], s.[ProductLastSyncBL], s.[ProductLastSyncBN], s.[ProductLastSyncFS], s.[ProductBrandName], s.[UnitOfMeasureID], s.[ProductCurrentQTY], s.[ProductCurrentWeight], s.[PriceLvl21], s.[PriceLvl22], s.[PriceLvl23], s.[PriceLvl24], s.[PriceLvl25], s.[PriceLvl26], s.[PriceLvl27], s.[PriceLvl28], s.[PriceLvl29], s.[PriceLvl30], s.[ProductCustomText3], s.[ProductCustomText4], s.[ProductCustomText5], s.[ProductReplacementCode1], s.[ProductReplacementCode2], s.[ProductMinPrice], s.[ProductGLCode], s.[ProductCategoryID], s.[ProductFeightCost], s.[ProductExcludeOrderSearch], s.[ProductAveWeight], s.[IsEnableCarton], s.[ProductMarkProduction], s.[ProductOnCost], s.[ProductOnHold], s.[ProductMaxPrice])" & vbNewLine
        End If
        ' Without partition fields, this branch deletes every Product row that has no matching
        ' source row. With partition fields, the delete is limited to rows whose partition columns
        ' equal the @parameters, which the caller must supply.
        If (blnDelete) Then
            If (Not (astrPartitionFields Is Nothing)) AndAlso (astrPartitionFields.Length > 0) Then
                ' The column is escaped, but the parameter name is the raw field name, so a
                ' partition field must be a plain identifier. For example, {"CompanyTypeID"}
                ' yields "AND (d.[CompanyTypeID] = @CompanyTypeID)".
                strSQL &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray) & ")" & vbNewLine
            Else
                strSQL &= "WHEN NOT MATCHED BY SOURCE" & vbNewLine
            End If
            strSQL &= "    THEN DELETE" & vbNewLine
        End If
        ' Only matched rows whose flag column is 1 are rewritten and reported, and other matched
        ' rows stay untouched. The flag name has no table alias, so SQL Server resolves it against
        ' the tables in the MERGE, and a name present in both tables would be ambiguous.
        If (blnUpdate) Then
            strSQL &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbNewLine
            ' Every column except ProductID is overwritten from the source, including NULLs, so a
            ' partially filled source row clears the target's other values.
            strSQL &= "    THEN UPDATE SET d.[ProductPLUCode] = s.[ProductPLUCode], d.[ProductTypeID] = s.[ProductTypeID], d.[ProductDescription] = s.[ProductDescription], d.[ProductPackagingID] = s.[ProductPackagingID], d.[ProductPrice] = s.[ProductPrice], d.[PriceLvl1] = s.[PriceLvl1], d.[PriceLvl2] = s.[PriceLvl2], d.[PriceLvl3] = s.[PriceLvl3], d.[PriceLvl4] = s.[PriceLvl4], d.[PriceLvl5] = s.[PriceLvl5], d.[PriceLvl6] = s.[PriceLvl6], d.[PriceLvl7] = s.[PriceLvl7], d.[PriceLvl8] = s.[PriceLvl8], d.[PriceLvl9] = s.[PriceLvl9], d.[PriceLvl10] = s.[PriceLvl10], d.[PriceLvl11] = s.[PriceLvl11], d.[PriceLvl12] = s.[PriceLvl12], d.[PriceLvl13] = s.[PriceLvl13], d.[PriceLvl14] = s.[PriceLvl14], d.[PriceLvl15] = s.[PriceLvl15], d.[PriceLvl16] = s.[PriceLvl16], d.[PriceLvl17] = s.[PriceLvl17], d.[PriceLvl18] = s.[PriceLvl18], d.[PriceLvl19] = s.[PriceLvl19], d.[PriceLvl20] = s.[PriceLvl20], d.[ProductInactive] = s.[ProductInactive], d.[ProductWeightBased] = s.[ProductWeightBased], d.[ProductEANBarcode] = s.[ProductEANBarcode], d.[CyhperType] = s.[CyhperType], d.[CompanyTypeID] = s.[CompanyTypeID], d.[ProductAccountingCode] = s.[ProductAccountingCode], d.[ProductTax] = s.[ProductTax], d.[ProductLocationID] = s.[ProductLocationID], d.[ProductWeight] = s.[ProductWeight], d.[ProductTypeOrder] = s.[ProductTypeOrder], d.[SpecieCode] = s.[SpecieCode], d.[ProductAreaID] = s.[ProductAreaID], d.[ProductGroupID] = s.[ProductGroupID], d.[ProductCost] = s.[ProductCost], d.[ProductOrderWarn] = s.[ProductOrderWarn], d.[ProductCustomText1] = s.[ProductCustomText1], d.[ProductCustomText2] = s.[ProductCustomText2], d.[ProductCustomerCode] = s.[ProductCustomerCode], d.[ProductIsSynch] = s.[ProductIsSynch], d.[PackSizeID] = s.[PackSizeID], d.[ProductLastSyncBL] = s.[ProductLastSyncBL], d.[ProductLastSyncBN] = s.[ProductLastSyncBN], d.[ProductLastSyncFS] = s.[ProductLastSyncFS], d.[ProductBrandName] = s.[ProductBrandName], d.[UnitOfMeasureID] = s.[UnitOfMeasureID], d.[ProductCurrentQTY] = s.[ProductCurrentQTY], d.[ProductCurrentWeight] = s.[ProductCurrentWeight], d.[PriceLvl21] = s.[PriceLvl21], d.[PriceLvl22] = s.[PriceLvl22], d.[PriceLvl23] = s.[PriceLvl23], d.[PriceLvl24] = s.[PriceLvl24], d.[PriceLvl25] = s.[PriceLvl25], d.[PriceLvl26] = s.[PriceLvl26], d.[PriceLvl27] = s.[PriceLvl27], d.[PriceLvl28] = s.[PriceLvl28], d.[PriceLvl29] = s.[PriceLvl29], d.[PriceLvl30] = s.[PriceLvl30], d.[ProductCustomText3] = s.[ProductCustomText3], d.[ProductCustomText4] = s.[ProductCustomText4], d.[ProductCustomText5] = s.[ProductCustomText5], d.[ProductReplacementCode1] = s.[ProductReplacementCode1], d.[ProductReplacementCode2] = s.[ProductReplacementCode2], d.[ProductMinPrice] = s.[ProductMinPrice], d.[ProductGLCode] = s.[ProductGLCode], d.[ProductCategoryID] = s.[ProductCategoryID], d.[ProductFeightCost] = s.[ProductFeightCost], d.[ProductExcludeOrderSearch] = s.[ProductExcludeOrderSearch], d.[ProductAveWeight] = s.[ProductAveWeight], d.[IsEnableCarton] = s.[IsEnableCarton], d.[ProductMarkProduction] = s.[ProductMarkProduction], d.[ProductOnCost] = s.[ProductOnCost], d.[ProductOnHold] = s.[ProductOnHold], d.[ProductMaxPrice] = s.[ProductMaxPrice]" & vbNewLine
        End If
        ' The closing semicolon is required because SQL Server demands that a MERGE statement be
        ' terminated. For DELETE actions, INSERTED.[ProductID] and s.[__RecordIndex__] are both
        ' NULL because no inserted row or source row exists.
        strSQL &= "OUTPUT INSERTED.[ProductID], $action, s.[__RecordIndex__] INTO @Output;" & vbNewLine
        ' Returns the captured rows as the command's result set, so the caller reads them with a
        ' data reader, with $action giving INSERT, UPDATE or DELETE for each row.
        strSQL &= "SELECT * FROM @Output"
        ' The command is bound to the caller's connection and transaction, and [#Source] is only
        ' visible on that connection. The caller owns the returned command, including executing
        ' and disposing it.
        Return New SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }
    End Function

    ''' <summary>
    ''' Builds, but does not run, a delete of every Product row whose ProductID matches a row in
    ''' [#Source], using the same NULL-equals-NULL rule as the merge. No partition or flag filter
    ''' applies here, so every source row removes its match.
    ''' </summary>
    Private Shared Function CreateBulkDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strSQL As String = "DELETE d" & vbNewLine
        strSQL &= "FROM [Product] d" & vbNewLine
        strSQL &= "INNER JOIN [#Source] s ON (((d.[ProductID] IS NOT NULL AND s.[ProductID] IS NOT NULL AND d.[ProductID] = s.[ProductID]) OR (d.[ProductID] IS NULL AND s.[ProductID] IS NULL)))"
        Return New SqlCommand(strSQL, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
        }
    End Function

#End Region

#Region "Bulk Streaming"

    ''' <summary>
    ''' Wraps a name in brackets and doubles any closing bracket, for example "a]b" becomes
    ''' "[a]]b]", so a caller-supplied column name cannot end the identifier early.
    ''' </summary>
    Private Shared Function EscapeSqlName(ByVal strName As String) As String
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Loads every product through LoadAll and groups them by product ID. Indexing the result with
    ''' an absent ID gives an empty sequence rather than an error, and duplicate IDs share one
    ''' group.
    ''' </summary>
    Public Shared Function GetLookup(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Lookup(Of Integer, DbSmsProduct)
        ' DirectCast relies on ToLookup returning a concrete Lookup(Of Integer, DbSmsProduct)
        ' instance.
        Return DirectCast(LoadAll(scConnection, stTransaction).ToLookup(Function(p) p.m_intProductID), Lookup(Of Integer, DbSmsProduct))
    End Function

#End Region

End Class

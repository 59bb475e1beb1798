' Maps rows of the [CompanyOrderGroupFilters] SQL Server table to objects and writes them back,
' one record at a time or in bulk. Each record carries two flags: a record built by the
' parameterless constructor is new, and every value-changing property setter except the key's
' marks it dirty; single-record Save picks INSERT or UPDATE from these flags and then clears them.
' Bulk operations copy records into a session temp table named #Source with SqlBulkCopy, run one
' MERGE or joined DELETE against it, and drop it in a Finally block, so the connection must be
' open and must not already hold a #Source table. Reads build commands through CreateSelect or
' CreateCount and construct records from the reader by fixed column position or through a
' precomputed Ordinals map. The public load, save, sync and delete operations each have an Async
' counterpart that follows the same steps.
Imports System.Data.SqlClient
Imports System.ComponentModel

''' <summary>
''' Setters raise PropertyChanged only when the stored value actually changes, so bound views are
''' not refreshed by assigning the same value again.
''' </summary>
Friend Class DbSmsCompanyOrderGroupFilter
    Implements System.ComponentModel.INotifyPropertyChanged


    '---[ PROPERTIES ]--------------------------------

    Private m_gCompanyOrderGroupFilterID As Guid
    ''' <summary>
    ''' Key of the parent group; together with CompanyID and priority it is written on every insert
    ''' and update, never treated as NULL.
    ''' </summary>
    Private m_gCompanyOrderGroupID As Guid
    Private m_intCompanyOrderGroupPriority As Int32
    Private m_intCompanyID As Int32
    ''' <summary>
    ''' The Nullable fields hold Nothing for a SQL NULL; reads, parameters and bulk rows all
    ''' translate between Nothing and DBNull.Value.
    ''' </summary>
    Private m_gProductCategoryID As Nullable(Of Guid)
    Private m_intProductGroupID As Nullable(Of Int32)
    Private m_shtSpecieCode As Nullable(Of Int16)
    ''' <summary>
    ''' A reference type, so Nothing stands for NULL here directly, without Nullable.
    ''' </summary>
    Private m_strCypherType As String
    Private m_intProductTypeID As Nullable(Of Int32)
    Private m_intProductPackagingID As Nullable(Of Int32)
    Private m_intProductLocationID As Nullable(Of Int32)
    Private m_intProductAreaID As Nullable(Of Int32)
    Private m_blnCompanyOrderGroupFilterActive As Boolean

    ''' <summary>
    ''' True only for objects made by the parameterless constructor; the reader constructors leave
    ''' it False, so Save on a loaded record takes the UPDATE path.
    ''' </summary>
    Private m_blnIsNew As Boolean
    ''' <summary>
    ''' Set by the setters and cleared after a successful save; for bulk saves it is also copied
    ''' into the __MODIFIED__ column that gates the MERGE update branch.
    ''' </summary>
    Private m_blnIsDirty As Boolean

    ''' <summary>
    ''' Raised through RaisePropertyChanged with the property's name as a literal string, so
    ''' renaming a property means editing that string too.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Property CompanyOrderGroupFilterID As Guid
        Get
            Return m_gCompanyOrderGroupFilterID
        End Get
        Set(value As Guid)
            ' This setter raises the event but leaves m_blnIsDirty alone; the value is also what
            ' UPDATE, DELETE and MERGE match on.
            If Object.Equals(m_gCompanyOrderGroupFilterID, value) = False Then
                m_gCompanyOrderGroupFilterID = value
                RaisePropertyChanged("CompanyOrderGroupFilterID")
            End If
        End Set
    End Property

    Public Property CompanyOrderGroupID As Guid
        Get
            Return m_gCompanyOrderGroupID
        End Get
        Set(value As Guid)
            ' Object.Equals boxes both Guids and compares their values, so assigning an equal Guid
            ' neither dirties the record nor raises the event.
            If Object.Equals(m_gCompanyOrderGroupID, value) = False Then
                m_gCompanyOrderGroupID = value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyOrderGroupID")
            End If
        End Set
    End Property

    Public Property CompanyOrderGroupPriority As Int32
        Get
            Return m_intCompanyOrderGroupPriority
        End Get
        Set(value As Int32)
            If Object.Equals(m_intCompanyOrderGroupPriority, value) = False Then
                m_intCompanyOrderGroupPriority = value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyOrderGroupPriority")
            End If
        End Set
    End Property

    Public Property CompanyID As Int32
        Get
            Return m_intCompanyID
        End Get
        Set(value As Int32)
            If Object.Equals(m_intCompanyID, value) = False Then
                m_intCompanyID = value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyID")
            End If
        End Set
    End Property

    Public Property ProductCategoryID As Nullable(Of Guid)
        Get
            Return m_gProductCategoryID
        End Get
        Set(value As Nullable(Of Guid))
            ' With Nullable values Object.Equals treats two Nothings as equal and Nothing against
            ' a value as different, so clearing a set value counts as a change.
            If Object.Equals(m_gProductCategoryID, value) = False Then
                m_gProductCategoryID = value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductCategoryID")
            End If
        End Set
    End Property

    Public Property ProductGroupID As Nullable(Of Int32)
        Get
            Return m_intProductGroupID
        End Get
        Set(value As Nullable(Of Int32))
            If Object.Equals(m_intProductGroupID, value) = False Then
                m_intProductGroupID = value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductGroupID")
            End If
        End Set
    End Property

    Public Property SpecieCode As Nullable(Of Int16)
        Get
            Return m_shtSpecieCode
        End Get
        Set(value As Nullable(Of Int16))
            If Object.Equals(m_shtSpecieCode, value) = False Then
                m_shtSpecieCode = value
                m_blnIsDirty = True
                RaisePropertyChanged("SpecieCode")
            End If
        End Set
    End Property

    Public Property CypherType As String
        Get
            Return m_strCypherType
        End Get
        Set(value As String)
            ' String comparison here is ordinal and case-sensitive: changing "abc" to "ABC"
            ' dirties the record, while Nothing to Nothing does not.
            If Object.Equals(m_strCypherType, value) = False Then
                m_strCypherType = value
                m_blnIsDirty = True
                RaisePropertyChanged("CypherType")
            End If
        End Set
    End Property

    Public Property ProductTypeID As Nullable(Of Int32)
        Get
            Return m_intProductTypeID
        End Get
        Set(value As Nullable(Of Int32))
            If Object.Equals(m_intProductTypeID, value) = False Then
                m_intProductTypeID = value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductTypeID")
            End If
        End Set
    End Property

    Public Property ProductPackagingID As Nullable(Of Int32)
        Get
            Return m_intProductPackagingID
        End Get
        Set(value As Nullable(Of Int32))
            If Object.Equals(m_intProductPackagingID, value) = False Then
                m_intProductPackagingID = value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductPackagingID")
            End If
        End Set
    End Property

    Public Property ProductLocationID As Nullable(Of Int32)
        Get
            Return m_intProductLocationID
        End Get
        Set(value As Nullable(Of Int32))
            If Object.Equals(m_intProductLocationID, value) = False Then
                m_intProductLocationID = value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductLocationID")
            End If
        End Set
    End Property

    Public Property ProductAreaID As Nullable(Of Int32)
        Get
            Return m_intProductAreaID
        End Get
        Set(value As Nullable(Of Int32))
            If Object.Equals(m_intProductAreaID, value) = False Then
                m_intProductAreaID = value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductAreaID")
            End If
        End Set
    End Property

    Public Property CompanyOrderGroupFilterActive As Boolean
        Get
            Return m_blnCompanyOrderGroupFilterActive
        End Get
        Set(value As Boolean)
            ' Changing only the active flag still dirties the record, so Save will rewrite every
            ' column through UPDATE.
            If Object.Equals(m_blnCompanyOrderGroupFilterActive, value) = False Then
                m_blnCompanyOrderGroupFilterActive = value
                m_blnIsDirty = True
                RaisePropertyChanged("CompanyOrderGroupFilterActive")
            End If
        End Set
    End Property

    '---[ SQL EXECUTION TIMEOUT ]--------------------------------
    Public Const SQLTIMEOUT As Int32 = 30000

    '---[ SQL BULK MERGES ]--------------------------------------
    Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD = "__MODIFIED__"

    '---[ CONSTRUCTORS ]-----------------------------------------

    Public Sub New()

        ' The key is generated on the client, so INSERT writes it explicitly and it is known
        ' before saving; the record starts new but not dirty.
        m_gCompanyOrderGroupFilterID = Guid.NewGuid()

        ' Not loaded from DB, so flag as new
        m_blnIsNew = True

    End Sub

    ''' <summary>
    ''' Reads columns by position 0 to 12, so the command must return them in the same order as
    ''' CreateSelect's column list; LoadFromCommand and its list and async forms rely on this.
    ''' </summary>
    Protected Sub New(drReader As SqlDataReader)

        ' Non-nullable columns are cast without a DBNull check, so a NULL in columns 0 to 3 or 12
        ' makes CType throw.
        m_gCompanyOrderGroupFilterID = CType(drReader(0), Guid)
        m_gCompanyOrderGroupID = CType(drReader(1), Guid)
        m_intCompanyOrderGroupPriority = CType(drReader(2), Int32)
        m_intCompanyID = CType(drReader(3), Int32)
        ' IsDBNull is checked first because casting DBNull.Value to Guid throws; an empty Nullable
        ' is stored instead.
        m_gProductCategoryID = If(drReader.IsDBNull(4) = False, CType(drReader(4), Guid), New Nullable(Of Guid)())
        m_intProductGroupID = If(drReader.IsDBNull(5) = False, CType(drReader(5), Int32), New Nullable(Of Int32)())
        m_shtSpecieCode = If(drReader.IsDBNull(6) = False, CType(drReader(6), Int16), New Nullable(Of Int16)())
        ' Here the check is inverted (True gives Nothing), the string form of the same NULL
        ' handling.
        m_strCypherType = If(drReader.IsDBNull(7) = True, Nothing, CType(drReader(7), String))
        m_intProductTypeID = If(drReader.IsDBNull(8) = False, CType(drReader(8), Int32), New Nullable(Of Int32)())
        m_intProductPackagingID = If(drReader.IsDBNull(9) = False, CType(drReader(9), Int32), New Nullable(Of Int32)())
        m_intProductLocationID = If(drReader.IsDBNull(10) = False, CType(drReader(10), Int32), New Nullable(Of Int32)())
        m_intProductAreaID = If(drReader.IsDBNull(11) = False, CType(drReader(11), Int32), New Nullable(Of Int32)())
        m_blnCompanyOrderGroupFilterActive = CType(drReader(12), Boolean)

    End Sub

    ''' <summary>
    ''' Lets callers read records from a query whose column order or set differs; a field whose
    ''' ordinal is -1 is skipped and keeps its default (Guid.Empty, 0, False or Nothing).
    ''' </summary>
    Public Sub New(ByVal drReader As SqlDataReader, ByVal oOrdinals As Ordinals)

        ' Only the presence test uses -1; a present non-nullable column holding NULL still makes
        ' CType throw.
        If (oOrdinals.FieldCompanyOrderGroupFilterID > -1) Then m_gCompanyOrderGroupFilterID = CType(drReader(oOrdinals.FieldCompanyOrderGroupFilterID), Guid)
        If (oOrdinals.FieldCompanyOrderGroupID > -1) Then m_gCompanyOrderGroupID = CType(drReader(oOrdinals.FieldCompanyOrderGroupID), Guid)
        If (oOrdinals.FieldCompanyOrderGroupPriority > -1) Then m_intCompanyOrderGroupPriority = CType(drReader(oOrdinals.FieldCompanyOrderGroupPriority), Int32)
        If (oOrdinals.FieldCompanyID > -1) Then m_intCompanyID = CType(drReader(oOrdinals.FieldCompanyID), Int32)
        ' Same NULL-to-Nothing pattern as the positional constructor, but through the looked-up
        ' ordinal.
        If (oOrdinals.FieldProductCategoryID > -1) Then m_gProductCategoryID = If(drReader.IsDBNull(oOrdinals.FieldProductCategoryID) = False, CType(drReader(oOrdinals.FieldProductCategoryID), Guid), New Nullable(Of Guid)())
        If (oOrdinals.FieldProductGroupID > -1) Then m_intProductGroupID = If(drReader.IsDBNull(oOrdinals.FieldProductGroupID) = False, CType(drReader(oOrdinals.FieldProductGroupID), Int32), New Nullable(Of Int32)())
        If (oOrdinals.FieldSpecieCode > -1) Then m_shtSpecieCode = If(drReader.IsDBNull(oOrdinals.FieldSpecieCode) = False, CType(drReader(oOrdinals.FieldSpecieCode), Int16), New Nullable(Of Int16)())
        If (oOrdinals.FieldCypherType > -1) Then m_strCypherType = If(drReader.IsDBNull(oOrdinals.FieldCypherType) = True, Nothing, CType(drReader(oOrdinals.FieldCypherType), String))
        If (oOrdinals.FieldProductTypeID > -1) Then m_intProductTypeID = If(drReader.IsDBNull(oOrdinals.FieldProductTypeID) = False, CType(drReader(oOrdinals.FieldProductTypeID), Int32), New Nullable(Of Int32)())
        If (oOrdinals.FieldProductPackagingID > -1) Then m_intProductPackagingID = If(drReader.IsDBNull(oOrdinals.FieldProductPackagingID) = False, CType(drReader(oOrdinals.FieldProductPackagingID), Int32), New Nullable(Of Int32)())
        If (oOrdinals.FieldProductLocationID > -1) Then m_intProductLocationID = If(drReader.IsDBNull(oOrdinals.FieldProductLocationID) = False, CType(drReader(oOrdinals.FieldProductLocationID), Int32), New Nullable(Of Int32)())
        If (oOrdinals.FieldProductAreaID > -1) Then m_intProductAreaID = If(drReader.IsDBNull(oOrdinals.FieldProductAreaID) = False, CType(drReader(oOrdinals.FieldProductAreaID), Int32), New Nullable(Of Int32)())
        ' New here is the language default False, and m_blnIsNew stays False, so saving a record
        ' read this way issues UPDATE.
        If (oOrdinals.FieldCompanyOrderGroupFilterActive > -1) Then m_blnCompanyOrderGroupFilterActive = CType(drReader(oOrdinals.FieldCompanyOrderGroupFilterActive), Boolean)

    End Sub

    ''' <summary>
    ''' Central raise point used by every setter; passing Me lets a shared handler tell which record
    ''' changed.
    ''' </summary>
    Protected Sub RaisePropertyChanged(strPropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(strPropertyName))
    End Sub

    ''' <summary>
    ''' Resolves each column's ordinal once per result set so many rows can be read by name without
    ''' repeating the lookups.
    ''' </summary>
    Public NotInheritable Class Ordinals

        Public FieldCompanyOrderGroupFilterID As Int32
        Public FieldCompanyOrderGroupID As Int32
        Public FieldCompanyOrderGroupPriority As Int32
        Public FieldCompanyID As Int32
        Public FieldProductCategoryID As Int32
        Public FieldProductGroupID As Int32
        Public FieldSpecieCode As Int32
        Public FieldCypherType As Int32
        Public FieldProductTypeID As Int32
        Public FieldProductPackagingID As Int32
        Public FieldProductLocationID As Int32
        Public FieldProductAreaID As Int32
        Public FieldCompanyOrderGroupFilterActive As Int32

        ''' <summary>
        ''' Names are matched after lowercasing the reader's names but not the prefix: with prefix
        ''' "f_" a column "F_CompanyID" becomes "f_companyid" and matches, whereas prefix "F_" never
        ''' matches anything.
        ''' </summary>
        Public Sub New(ByVal drReader As SqlDataReader, Optional ByVal strFieldPrefix As String = Nothing)

            Dim lstFields As New List(Of String)()

            For intIndex As Int32 = 0 To drReader.FieldCount - 1
                ' The list index equals the reader ordinal because names are added in ordinal
                ' order from 0 to FieldCount - 1.
                lstFields.Add(drReader.GetName(intIndex).ToLower())
            Next

            ' IndexOf returns -1 for an absent column and the first position when two columns
            ' share a name; a Nothing prefix is treated as no prefix.
            FieldCompanyOrderGroupFilterID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "companyordergroupfilterid"))
            FieldCompanyOrderGroupID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "companyordergroupid"))
            FieldCompanyOrderGroupPriority = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "companyordergrouppriority"))
            FieldCompanyID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "companyid"))
            FieldProductCategoryID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "productcategoryid"))
            FieldProductGroupID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "productgroupid"))
            FieldSpecieCode = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "speciecode"))
            FieldCypherType = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "cyphertype"))
            FieldProductTypeID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "producttypeid"))
            FieldProductPackagingID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "productpackagingid"))
            FieldProductLocationID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "productlocationid"))
            FieldProductAreaID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "productareaid"))
            FieldCompanyOrderGroupFilterActive = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "companyordergroupfilteractive"))

        End Sub

    End Class

    ''' <summary>
    ''' The thirteen column names, bracketed, in the same order CreateSelect lists them and the
    ''' positional constructor reads them.
    ''' </summary>
    Public Shared ReadOnly EscapedSelectFields As String() = {"[CompanyOrderGroupFilterID]", "[CompanyOrderGroupID]", "[CompanyOrderGroupPriority]", "[CompanyID]", "[ProductCategoryID]", "[ProductGroupID]", "[SpecieCode]", "[CypherType]", "[ProductTypeID]", "[ProductPackagingID]", "[ProductLocationID]", "[ProductAreaID]", "[CompanyOrderGroupFilterActive]"}


    ''' <summary>
    ''' Counts returned by the bulk save and sync calls; a default instance has all four fields at
    ''' zero.
    ''' </summary>
    Public Structure Changes
        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer

        ''' <summary>
        ''' Total is the sum of the three: 2 inserted, 3 updated and 1 deleted give Total 6.
        ''' </summary>
        Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
            Total = intInserted + intUpdated + intDeleted
            Inserted = intInserted
            Updated = intUpdated
            Deleted = intDeleted
        End Sub
    End Structure

    Protected Sub SetParamsInsert(scCommand As SqlCommand)
        scCommand.Parameters.Item(0).Value = m_gCompanyOrderGroupFilterID
        scCommand.Parameters.Item(1).Value = m_gCompanyOrderGroupID
        scCommand.Parameters.Item(2).Value = m_intCompanyOrderGroupPriority
        scCommand.Parameters.Item(3).Value = m_intCompanyID
        ' An empty Nullable becomes DBNull.Value, which ADO.NET sends as SQL NULL; a set value is
        ' passed as its Guid.
        scCommand.Parameters.Item(4).Value = If(m_gProductCategoryID Is Nothing, DBNull.Value, m_gProductCategoryID)
        scCommand.Parameters.Item(5).Value = If(m_intProductGroupID Is Nothing, DBNull.Value, m_intProductGroupID)
        scCommand.Parameters.Item(6).Value = If(m_shtSpecieCode Is Nothing, DBNull.Value, m_shtSpecieCode)
        ' If with two operands returns the string unless it is Nothing, in which case DBNull.Value
        ' is sent.
        scCommand.Parameters.Item(7).Value = If(m_strCypherType, DBNull.Value)
        scCommand.Parameters.Item(8).Value = If(m_intProductTypeID Is Nothing, DBNull.Value, m_intProductTypeID)
        scCommand.Parameters.Item(9).Value = If(m_intProductPackagingID Is Nothing, DBNull.Value, m_intProductPackagingID)
        scCommand.Parameters.Item(10).Value = If(m_intProductLocationID Is Nothing, DBNull.Value, m_intProductLocationID)
        scCommand.Parameters.Item(11).Value = If(m_intProductAreaID Is Nothing, DBNull.Value, m_intProductAreaID)
        scCommand.Parameters.Item(12).Value = m_blnCompanyOrderGroupFilterActive
    End Sub

    ''' <summary>
    ''' Same index order as CreateUpdate; index 0 feeds the WHERE clause that picks the row, the
    ''' other twelve feed SET.
    ''' </summary>
    Protected Sub SetParamsUpdate(scCommand As SqlCommand)
        scCommand.Parameters.Item(0).Value = m_gCompanyOrderGroupFilterID
        scCommand.Parameters.Item(1).Value = m_gCompanyOrderGroupID
        scCommand.Parameters.Item(2).Value = m_intCompanyOrderGroupPriority
        scCommand.Parameters.Item(3).Value = m_intCompanyID
        scCommand.Parameters.Item(4).Value = If(m_gProductCategoryID Is Nothing, DBNull.Value, m_gProductCategoryID)
        scCommand.Parameters.Item(5).Value = If(m_intProductGroupID Is Nothing, DBNull.Value, m_intProductGroupID)
        scCommand.Parameters.Item(6).Value = If(m_shtSpecieCode Is Nothing, DBNull.Value, m_shtSpecieCode)
        scCommand.Parameters.Item(7).Value = If(m_strCypherType, DBNull.Value)
        scCommand.Parameters.Item(8).Value = If(m_intProductTypeID Is Nothing, DBNull.Value, m_intProductTypeID)
        scCommand.Parameters.Item(9).Value = If(m_intProductPackagingID Is Nothing, DBNull.Value, m_intProductPackagingID)
        scCommand.Parameters.Item(10).Value = If(m_intProductLocationID Is Nothing, DBNull.Value, m_intProductLocationID)
        scCommand.Parameters.Item(11).Value = If(m_intProductAreaID Is Nothing, DBNull.Value, m_intProductAreaID)
        scCommand.Parameters.Item(12).Value = m_blnCompanyOrderGroupFilterActive
    End Sub

    ''' <summary>
    ''' The only value DELETE needs is the key, at parameter index 0.
    ''' </summary>
    Protected Sub SetParamsDelete(scCommand As SqlCommand)
        scCommand.Parameters.Item(0).Value = m_gCompanyOrderGroupFilterID

    End Sub

    ''' <summary>
    ''' Row positions 0 to 13 must match the column order built in CreateBulkMergeTable, since
    ''' values are set by index, not name.
    ''' </summary>
    Protected Sub SetRowMerge(drRow As DataRow)
        drRow(0) = m_gCompanyOrderGroupFilterID
        drRow(1) = m_gCompanyOrderGroupID
        drRow(2) = m_intCompanyOrderGroupPriority
        drRow(3) = m_intCompanyID
        drRow(4) = If(m_gProductCategoryID Is Nothing, DBNull.Value, m_gProductCategoryID)
        drRow(5) = If(m_intProductGroupID Is Nothing, DBNull.Value, m_intProductGroupID)
        drRow(6) = If(m_shtSpecieCode Is Nothing, DBNull.Value, m_shtSpecieCode)
        drRow(7) = If(m_strCypherType, DBNull.Value)
        drRow(8) = If(m_intProductTypeID Is Nothing, DBNull.Value, m_intProductTypeID)
        drRow(9) = If(m_intProductPackagingID Is Nothing, DBNull.Value, m_intProductPackagingID)
        drRow(10) = If(m_intProductLocationID Is Nothing, DBNull.Value, m_intProductLocationID)
        drRow(11) = If(m_intProductAreaID Is Nothing, DBNull.Value, m_intProductAreaID)
        drRow(12) = m_blnCompanyOrderGroupFilterActive
        ' Carries the dirty flag into __MODIFIED__; the MERGE updates a matched row only when this
        ' is True, so unmodified existing rows are left untouched.
        drRow(13) = m_blnIsDirty
    End Sub

    ''' <summary>
    ''' Bulk delete rows hold the key alone, at the single column of CreateBulkDeleteTable.
    ''' </summary>
    Protected Sub SetRowDelete(drRow As DataRow)
        drRow(0) = m_gCompanyOrderGroupFilterID
    End Sub

    ''' <summary>
    ''' Counts every row with no filter; COUNT(*) comes back as an integer scalar, which CInt
    ''' converts.
    ''' </summary>
    Public Shared Function GetCount(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Int32

        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CInt(LoadFromScalar(scCommand))
        End Using

    End Function

    ''' <summary>
    ''' Loads every row in table order as returned by the server, since no sort is passed.
    ''' </summary>
    Public Shared Function LoadAll(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbSmsCompanyOrderGroupFilter)

        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using

    End Function

    ''' <summary>
    ''' The key goes in as a typed parameter, not concatenated into the SQL; returns Nothing when no
    ''' row has that key.
    ''' </summary>
    Public Shared Function LoadByID(gCompanyOrderGroupFilterID As Guid, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbSmsCompanyOrderGroupFilter

        Using scCommand As SqlCommand = CreateSelect({"[CompanyOrderGroupFilterID] = @CompanyOrderGroupFilterID"}, {CreateParam("@CompanyOrderGroupFilterID", System.Data.SqlDbType.UniqueIdentifier, gCompanyOrderGroupFilterID)}, Nothing, scConnection, stTransaction)
            Return LoadFromCommand(scCommand)
        End Using

    End Function

    ''' <summary>
    ''' New records are inserted, existing dirty ones updated, and a record that is neither is
    ''' skipped with no database call.
    ''' </summary>
    Public Sub Save(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)

        If m_blnIsNew Then

            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)

                SetParamsInsert(scCommand)
                ' Flags are cleared only after ExecuteNonQuery returns, so if it throws the record
                ' stays new or dirty and can be saved again.
                scCommand.ExecuteNonQuery()

                ' Saved to DB, so not new, and not dirty
                m_blnIsNew = False
                m_blnIsDirty = False

            End Using

        ElseIf m_blnIsDirty Then

            ' The row count is discarded: if no row has this key the UPDATE changes nothing and
            ' the flags are still cleared.
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)

                SetParamsUpdate(scCommand)
                scCommand.ExecuteNonQuery()

                ' Saved to DB, so not new, and not dirty
                m_blnIsNew = False
                m_blnIsDirty = False

            End Using

        End If

    End Sub

    ''' <summary>
    ''' A record that was never saved is not sent to the database; a loaded or saved record is
    ''' deleted by key and its flags are left as they were.
    ''' </summary>
    Public Sub Delete(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)

        If m_blnIsNew = False Then

            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)

                SetParamsDelete(scCommand)
                scCommand.ExecuteNonQuery()

            End Using

        End If

    End Sub

    ''' <summary>
    ''' Uploads only new or dirty records and merges with insert and update enabled and delete
    ''' disabled, so rows missing from the list are kept.
    ''' </summary>
    Public Shared Function Save(lstRecords As List(Of DbSmsCompanyOrderGroupFilter), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes

        With New LinkedList(Of DbSmsCompanyOrderGroupFilter)()

            For Each tRecord In lstRecords
                ' Worked case: a new record whose key already exists in the table is not dirty, so
                ' MERGE matches it with __MODIFIED__ = 0 and does nothing, yet its flags are
                ' cleared afterwards.
                If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then .AddLast(tRecord)
            Next

            ' An empty selection still creates and drops the temp table and returns a Changes of
            ' zeros.
            Return BulkMerge(.ToArray(), True, True, False, scConnection, stTransaction)

        End With

    End Function

    ''' <summary>
    ''' Uploads every record and enables deletion, so after this call the table holds only the keys
    ''' in the list; an empty list deletes every row in the table.
    ''' </summary>
    Public Shared Function Sync(lstRecords As List(Of DbSmsCompanyOrderGroupFilter), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes

        ' Unmodified records are still uploaded so that MERGE sees their keys and does not delete
        ' them.
        Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Deletes by key through a temp table; returns the number of table rows the DELETE removed,
    ''' which can be less than the list size when keys are missing.
    ''' </summary>
    Public Shared Function Delete(lstRecords As List(Of DbSmsCompanyOrderGroupFilter), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Int32

        Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Order matters: the temp table must exist before the upload, and the merge reads it; the drop
    ''' runs in Finally once the table exists, so a failure in upload or merge does not leave
    ''' #Source behind to break the next call.
    ''' </summary>
    Private Shared Function BulkMerge(atRecords() As DbSmsCompanyOrderGroupFilter, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes

        ' Called outside the Try, so if creation fails there is nothing to drop and the Finally is
        ' not entered.
        CreateMergeSourceTempTable(scConnection, stTransaction)

        Try

            ' Rows land in #Source in array order, and the identity column numbers them 0, 1, 2
            ' and so on.
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

            Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)

                ' Assigning to the function name sets the return value while execution continues
                ' to the flag reset below.
                BulkMerge = ProcessMerge(atRecords, scMerge, scConnection, stTransaction)

            End Using

        Finally

            ' Uses the same connection and transaction, since a # temp table is visible only to
            ' the session that created it.
            DropSourceTempTable(scConnection, stTransaction)

        End Try

        ' Reached only when the merge succeeded; every uploaded record is then treated as stored,
        ' including ones the MERGE matched but did not update.
        For Each tRecord In atRecords
            tRecord.m_blnIsNew = False
            tRecord.m_blnIsDirty = False
        Next

    End Function

    ''' <summary>
    ''' Same create, fill, run, drop shape as BulkMerge, but with a one-column #Source holding keys
    ''' only.
    ''' </summary>
    Private Shared Function BulkDelete(atRecords() As DbSmsCompanyOrderGroupFilter, scConnection As SqlConnection, stTransaction As SqlTransaction) As Int32

        ' This also creates a table named #Source, so a bulk delete cannot run while a bulk
        ' merge's temp table is still present on the same connection.
        CreateDeleteSourceTempTable(scConnection, stTransaction)

        Dim drRow As DataRow

        Try


            Using dtSource As DataTable = CreateBulkDeleteTable()

                For Each tRecord In atRecords
                    drRow = dtSource.NewRow()
                    ' Each record contributes its key only; the records' flags are not read or
                    ' changed by a bulk delete.
                    tRecord.SetRowDelete(drRow)
                    dtSource.Rows.Add(drRow)
                Next

                Using scBulkCopy As SqlBulkCopy = New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)

                    ' The name is resolved on the server in this session, which is why the bulk
                    ' copy must share the connection that created the temp table.
                    scBulkCopy.DestinationTableName = "#Source"

                    For Each dcColumn As DataColumn In dtSource.Columns
                        ' Columns are mapped by name, so the DataTable column names must match the
                        ' temp table's column names exactly.
                        scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next

                    ' SqlBulkCopy does not use SQLTIMEOUT; it keeps its own BulkCopyTimeout.
                    scBulkCopy.WriteToServer(dtSource)

                End Using

            End Using

            Using scMerge As SqlCommand = CreateBulkDelete(scConnection, stTransaction)

                ' ExecuteNonQuery returns the rows removed from [CompanyOrderGroupFilters], which
                ' becomes the function result.
                BulkDelete = scMerge.ExecuteNonQuery

            End Using

        Finally

            DropSourceTempTable(scConnection, stTransaction)

        End Try

    End Function

    ''' <summary>
    ''' Reads the OUTPUT rows produced by the MERGE and tallies them by action; each affected target
    ''' row yields one row.
    ''' </summary>
    Private Shared Function ProcessMerge(atRecords() As DbSmsCompanyOrderGroupFilter, scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes

        Dim intInserts As Int32
        Dim intUpdates As Int32
        Dim intDeletes As Int32

        Using drReader As SqlDataReader = scMerge.ExecuteReader()

            Try

                While drReader.Read()
                    ' $action comes back as INSERT, UPDATE or DELETE in capitals; ToLower lets the
                    ' lowercase cases match, and any other value is ignored.
                    Select Case CStr(drReader(0)).ToLower()
                        Case "insert" : intInserts += 1
                        Case "update" : intUpdates += 1
                        Case "delete" : intDeletes += 1
                    End Select
                End While

            Finally

                ' The reader is closed before the Using disposes it, so the connection is free for
                ' the DROP that follows in BulkMerge.
                drReader.Close()

            End Try

        End Using

        ' Worked example: output rows INSERT, INSERT, UPDATE give Changes(2, 1, 0) with Total 3.
        Return New Changes(intInserts, intUpdates, intDeletes)

    End Function

    ''' <summary>
    ''' Builds the DataTable in memory from all records, then streams it to #Source in one bulk
    ''' copy.
    ''' </summary>
    Private Shared Sub UploadMergeRecordsToTemp(atRecords() As DbSmsCompanyOrderGroupFilter, scConnection As SqlConnection, stTransaction As SqlTransaction)

        Dim drRow As DataRow

        Using dtSource As DataTable = CreateBulkMergeTable()

            For Each tRecord In atRecords
                drRow = dtSource.NewRow()
                tRecord.SetRowMerge(drRow)
                dtSource.Rows.Add(drRow)
            Next

            Using scBulkCopy As SqlBulkCopy = New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)

                scBulkCopy.DestinationTableName = "#Source"

                For Each dcColumn As DataColumn In dtSource.Columns
                    ' Mapping by name leaves the identity column __RecordIndex__ unmapped, so the
                    ' server fills it; __MODIFIED__ is mapped and always has a value because it
                    ' comes from a Boolean field.
                    scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next

                ' The whole DataTable is held in memory until this call returns, so its size grows
                ' with the record count.
                scBulkCopy.WriteToServer(dtSource)

            End Using

        End Using

    End Sub

    '---[ CREATION DDL ]-----------------------------------------

    Protected Shared Sub CreateMergeSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)

        ' Mirrors the table's columns plus __RecordIndex__, an identity numbering rows from 0 in
        ' upload order, and __MODIFIED__, which MERGE tests to decide updates.
        Dim strCommand = "CREATE TABLE [#Source] ([CompanyOrderGroupFilterID] UNIQUEIDENTIFIER, [CompanyOrderGroupID] UNIQUEIDENTIFIER, [CompanyOrderGroupPriority] INT, [CompanyID] INT, [ProductCategoryID] UNIQUEIDENTIFIER, [ProductGroupID] INT, [SpecieCode] SMALLINT, [CypherType] VARCHAR(MAX), [ProductTypeID] INT, [ProductPackagingID] INT, [ProductLocationID] INT, [ProductAreaID] INT, [CompanyOrderGroupFilterActive] BIT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            ' CommandTimeout is in seconds, so 30000 allows about 8 hours 20 minutes before the
            ' command is cancelled.
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using

    End Sub

    Protected Shared Sub CreateDeleteSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)

        ' Holds only the key, which is all the joined DELETE needs.
        Dim strCommand = "CREATE TABLE [#Source] ([CompanyOrderGroupFilterID] UNIQUEIDENTIFIER)"
        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using

    End Sub

    Protected Shared Sub DropSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)

        ' Must run on the creating session; the Finally blocks call it after both merge and delete
        ' so the name is free again.
        Dim strCommand = "DROP TABLE [#Source]"
        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using

    End Sub

    Private Shared Function CreateBulkMergeTable() As DataTable

        ' Column names must match the temp table for the name-based bulk copy mapping, and column
        ' order must match SetRowMerge's indexes.
        CreateBulkMergeTable = New DataTable("CompanyOrderGroupFilters")
        With CreateBulkMergeTable
            With .Columns
                .Add("CompanyOrderGroupFilterID", GetType(Guid))
                .Add("CompanyOrderGroupID", GetType(Guid))
                .Add("CompanyOrderGroupPriority", GetType(Int32))
                .Add("CompanyID", GetType(Int32))
                .Add("ProductCategoryID", GetType(Guid))
                .Add("ProductGroupID", GetType(Int32))
                .Add("SpecieCode", GetType(Int16))
                .Add("CypherType", GetType(String))
                .Add("ProductTypeID", GetType(Int32))
                .Add("ProductPackagingID", GetType(Int32))
                .Add("ProductLocationID", GetType(Int32))
                .Add("ProductAreaID", GetType(Int32))
                .Add("CompanyOrderGroupFilterActive", GetType(Boolean))
                ' Named by the shared constant so the DataTable, the temp table and the MERGE
                ' update condition refer to the same column.
                .Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
            End With
        End With

    End Function

    Private Shared Function CreateBulkDeleteTable() As DataTable

        CreateBulkDeleteTable = New DataTable("CompanyOrderGroupFilters")
        With CreateBulkDeleteTable
            With .Columns
                ' Single key column, filled by SetRowDelete at index 0.
                .Add("CompanyOrderGroupFilterID", GetType(Guid))
            End With
        End With

    End Function

    '---[ SELECT METHODS ]-----------------------------------------

    Protected Shared Function LoadFromScalar(scCommand As SqlCommand) As Object

        ' Returns the first column of the first row, or Nothing when the query yields no rows.
        Return scCommand.ExecuteScalar()

    End Function

    Protected Shared Function LoadFromCommand(scCommand As SqlCommand) As DbSmsCompanyOrderGroupFilter

        ' Starts as Nothing so that an empty result returns Nothing rather than a record.
        LoadFromCommand = Nothing

        Using drReader As SqlDataReader = scCommand.ExecuteReader()

            Try

                ' Only the first row is read; any further rows are ignored.
                If drReader.Read() Then
                    LoadFromCommand = New DbSmsCompanyOrderGroupFilter(drReader)
                End If

            Finally

                drReader.Close()

            End Try

        End Using

    End Function

    ''' <summary>
    ''' Always returns a list, empty when the query finds nothing, built through the positional
    ''' constructor.
    ''' </summary>
    Protected Shared Function LoadFromCommandList(scCommand As SqlCommand) As List(Of DbSmsCompanyOrderGroupFilter)

        LoadFromCommandList = New List(Of DbSmsCompanyOrderGroupFilter)()

        Using drReader As SqlDataReader = scCommand.ExecuteReader()

            Try

                While drReader.Read()
                    LoadFromCommandList.Add(New DbSmsCompanyOrderGroupFilter(drReader))
                End While

            Finally

                drReader.Close()

            End Try

        End Using

    End Function

    '---[ SQL COMMAND BUILDER METHODS ]--------------------------

    Protected Shared Function CreateParam(strName As String, sdtType As SqlDbType, objValue As Object) As SqlParameter

        ' Sets the type explicitly instead of letting ADO.NET infer it from the value.
        CreateParam = New SqlParameter(strName, sdtType)

        CreateParam.Value = objValue

    End Function

    ''' <summary>
    ''' Builds SELECT COUNT(*) with optional AND-joined conditions; Nothing or empty arrays mean no
    ''' WHERE clause and no parameters.
    ''' </summary>
    Protected Shared Function CreateCount(astrWhere As String(), aspParams As SqlParameter(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand

        Dim strCommand As String = "SELECT COUNT(*)" & vbNewLine & _
                                   "FROM [CompanyOrderGroupFilters]"

        If Not astrWhere Is Nothing AndAlso astrWhere.Length > 0 Then
            ' Each condition is wrapped in parentheses before joining: {"a = 1", "b = 2 OR c = 3"}
            ' gives WHERE (a = 1) AND (b = 2 OR c = 3), so an OR inside one condition cannot leak
            ' into another.
            strCommand &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
        End If

        CreateCount = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateCount.CommandTimeout = SQLTIMEOUT

        If Not aspParams Is Nothing AndAlso aspParams.Length > 0 Then
            CreateCount.Parameters.AddRange(aspParams)
        End If

    End Function

    Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), astrSort As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand

        ' A limit of -1 means no TOP clause.
        Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)

    End Function

    Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), astrSort As String(), intLimit As Int32, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand

        ' Any negative limit omits TOP; 0 becomes TOP (0) and returns no rows, and 5 gives SELECT
        ' TOP (5). The column order here is the order the positional constructor reads.
        Dim strCommand As String = If(intLimit < 0, "SELECT ", "SELECT TOP (" & intLimit & ") ") & _
                                   "[CompanyOrderGroupFilterID], [CompanyOrderGroupID], [CompanyOrderGroupPriority], [CompanyID], [ProductCategoryID], [ProductGroupID], [SpecieCode], [CypherType], [ProductTypeID], [ProductPackagingID], [ProductLocationID], [ProductAreaID], [CompanyOrderGroupFilterActive]" & vbNewLine & _
                                   "FROM [CompanyOrderGroupFilters]"

        If Not astrWhere Is Nothing AndAlso astrWhere.Length > 0 Then
            strCommand &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
        End If

        If Not astrSort Is Nothing AndAlso astrSort.Length > 0 Then
            ' Sort entries are inserted as SQL text and joined by commas, for example
            ' {"[CompanyID]", "[CompanyOrderGroupPriority] DESC"}.
            strCommand &= vbNewLine & "ORDER BY " & String.Join(", ", astrSort)
        End If

        CreateSelect = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateSelect.CommandTimeout = SQLTIMEOUT

        If Not aspParams Is Nothing AndAlso aspParams.Length > 0 Then
            CreateSelect.Parameters.AddRange(aspParams)
        End If

    End Function

    Private Shared Function CreateInsert(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand

        ' Writes all thirteen columns including the client-generated key.
        Dim strCommand As String = "INSERT INTO [CompanyOrderGroupFilters] ([CompanyOrderGroupFilterID], [CompanyOrderGroupID], [CompanyOrderGroupPriority], [CompanyID], [ProductCategoryID], [ProductGroupID], [SpecieCode], [CypherType], [ProductTypeID], [ProductPackagingID], [ProductLocationID], [ProductAreaID], [CompanyOrderGroupFilterActive])" & vbNewLine & _
                                   "VALUES (@CompanyOrderGroupFilterID, @CompanyOrderGroupID, @CompanyOrderGroupPriority, @CompanyID, @ProductCategoryID, @ProductGroupID, @SpecieCode, @CypherType, @ProductTypeID, @ProductPackagingID, @ProductLocationID, @ProductAreaID, @CompanyOrderGroupFilterActive)"

        CreateInsert = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateInsert.CommandTimeout = SQLTIMEOUT
        ' Parameters are added without values; SetParamsInsert fills them by index afterwards,
        ' relying on this order.
        With CreateInsert.Parameters
            .Add("@CompanyOrderGroupFilterID", System.Data.SqlDbType.UniqueIdentifier)
            .Add("@CompanyOrderGroupID", System.Data.SqlDbType.UniqueIdentifier)
            .Add("@CompanyOrderGroupPriority", System.Data.SqlDbType.Int)
            .Add("@CompanyID", System.Data.SqlDbType.Int)
            .Add("@ProductCategoryID", System.Data.SqlDbType.UniqueIdentifier)
            .Add("@ProductGroupID", System.Data.SqlDbType.Int)
            .Add("@SpecieCode", System.Data.SqlDbType.SmallInt)
            .Add("@CypherType", System.Data.SqlDbType.VarChar)
            .Add("@ProductTypeID", System.Data.SqlDbType.Int)
            .Add("@ProductPackagingID", System.Data.SqlDbType.Int)
            .Add("@ProductLocationID", System.Data.SqlDbType.Int)
            .Add("@ProductAreaID", System.Data.SqlDbType.Int)
            .Add("@CompanyOrderGroupFilterActive", System.Data.SqlDbType.Bit)
        End With

    End Function

    Private Shared Function CreateUpdate(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand

        ' Every non-key column is rewritten whenever any one changed, since the setters only track
        ' a single dirty flag.
        Dim strCommand As String = "UPDATE [CompanyOrderGroupFilters]" & vbNewLine & _
                                   "SET [CompanyOrderGroupID] = @CompanyOrderGroupID, [CompanyOrderGroupPriority] = @CompanyOrderGroupPriority, [CompanyID] = @CompanyID, [ProductCategoryID] = @ProductCategoryID, [ProductGroupID] = @ProductGroupID, [SpecieCode] = @SpecieCode, [CypherType] = @CypherType, [ProductTypeID] = @ProductTypeID, [ProductPackagingID] = @ProductPackagingID, [ProductLocationID] = @ProductLocationID, [ProductAreaID] = @ProductAreaID, [CompanyOrderGroupFilterActive] = @CompanyOrderGroupFilterActive" & vbNewLine & _
                                   "WHERE ([CompanyOrderGroupFilterID] = @CompanyOrderGroupFilterID)"

        CreateUpdate = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateUpdate.CommandTimeout = SQLTIMEOUT
        ' The key is added first although it appears last in the SQL; names bind parameters to
        ' SQL, and this order only matters to SetParamsUpdate's indexes.
        With CreateUpdate.Parameters
            .Add("@CompanyOrderGroupFilterID", System.Data.SqlDbType.UniqueIdentifier)
            .Add("@CompanyOrderGroupID", System.Data.SqlDbType.UniqueIdentifier)
            .Add("@CompanyOrderGroupPriority", System.Data.SqlDbType.Int)
            .Add("@CompanyID", System.Data.SqlDbType.Int)
            .Add("@ProductCategoryID", System.Data.SqlDbType.UniqueIdentifier)
            .Add("@ProductGroupID", System.Data.SqlDbType.Int)
            .Add("@SpecieCode", System.Data.SqlDbType.SmallInt)
            .Add("@CypherType", System.Data.SqlDbType.VarChar)
            .Add("@ProductTypeID", System.Data.SqlDbType.Int)
            .Add("@ProductPackagingID", System.Data.SqlDbType.Int)
            .Add("@ProductLocationID", System.Data.SqlDbType.Int)
            .Add("@ProductAreaID", System.Data.SqlDbType.Int)
            .Add("@CompanyOrderGroupFilterActive", System.Data.SqlDbType.Bit)
        End With

    End Function

    Private Shared Function CreateDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand

        ' Removes at most one row, the one with the record's key.
        Dim strCommand As String = "DELETE FROM [CompanyOrderGroupFilters]" & vbNewLine & _
                                   "WHERE [CompanyOrderGroupFilterID] = @CompanyOrderGroupFilterID"

        CreateDelete = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateDelete.CommandTimeout = SQLTIMEOUT
        With CreateDelete.Parameters
            .Add("@CompanyOrderGroupFilterID", System.Data.SqlDbType.UniqueIdentifier)
        End With

    End Function

    ''' <summary>
    ''' Composes a MERGE from #Source into the table; the three flags choose which WHEN clauses are
    ''' emitted, and partition fields, when given, narrow both matching and deletion.
    ''' </summary>
    Private Shared Function CreateBulkMerge(blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, astrPartitionFields As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand

        ' The ON condition compares keys and also pairs a NULL key with a NULL key; source keys
        ' come from a non-nullable Guid and so are never NULL.
        Dim strCommand As String = "" & _
        "DECLARE @Output TABLE([__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbNewLine & _
        "MERGE INTO [CompanyOrderGroupFilters] AS d" & vbNewLine & _
        "USING [#Source] AS s" & vbNewLine & _
        "ON (((d.[CompanyOrderGroupFilterID] IS NOT NULL AND s.[CompanyOrderGroupFilterID] IS NOT NULL AND d.[CompanyOrderGroupFilterID] = s.[CompanyOrderGroupFilterID]) OR (d.[CompanyOrderGroupFilterID] IS NULL AND s.[CompanyOrderGroupFilterID] IS NULL)))" & vbNewLine & _
        ""

        If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
            ' Adds one equality per partition field to the ON condition, names escaped: field X
            ' gives AND (d.[X] = s.[X]); both shown callers pass Nothing, so this is skipped.
            strCommand &= "AND (" & String.Join(") AND (", (From strField In astrPartitionFields Select "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray()) & ")" & vbNewLine
        End If

        If blnInsert Then

            ' Unmatched source rows are inserted whatever their __MODIFIED__ value.
            strCommand &= "WHEN NOT MATCHED BY TARGET" & vbNewLine
            strCommand &= "    THEN INSERT ([CompanyOrderGroupFilterID], [CompanyOrderGroupID], [CompanyOrderGroupPriority], [CompanyID], [ProductCategoryID], [ProductGroupID], [SpecieCode], [CypherType], [ProductTypeID], [ProductPackagingID], [ProductLocationID], [ProductAreaID], [CompanyOrderGroupFilterActive])" & vbNewLine
            strCommand &= "    VALUES (s.[CompanyOrderGroupFilterID], s.[CompanyOrderGroupID], s.[CompanyOrderGroupPriority], s.[CompanyID], s.[ProductCategoryID], s.[ProductGroupID], s.[SpecieCode], s.[CypherType], s.[ProductTypeID], s.[ProductPackagingID], s.[ProductLocationID], s.[ProductAreaID], s.[CompanyOrderGroupFilterActive])" & vbNewLine

        End If

        If blnDelete Then

            If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then

                ' With partition fields, deletion is limited to target rows whose field equals a
                ' parameter named after the field, such as @X; a caller would have to add those
                ' parameters to the returned command.
                strCommand &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", (From strField In astrPartitionFields Select "d." & EscapeSqlName(strField) & " = @" & strField).ToArray()) & ")" & vbNewLine
            Else

                ' With no partition fields every target row absent from #Source is deleted, which
                ' is what makes Sync replace the whole table's contents.
                strCommand &= "WHEN NOT MATCHED BY SOURCE" & vbNewLine

            End If

            strCommand &= "    THEN DELETE" & vbNewLine

        End If

        If blnUpdate Then

            ' Matched rows are updated only when their __MODIFIED__ is 1, so clean records passed
            ' to Sync only protect their rows from deletion.
            strCommand &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbNewLine
            strCommand &= "    THEN UPDATE SET d.[CompanyOrderGroupID] = s.[CompanyOrderGroupID], d.[CompanyOrderGroupPriority] = s.[CompanyOrderGroupPriority], d.[CompanyID] = s.[CompanyID], d.[ProductCategoryID] = s.[ProductCategoryID], d.[ProductGroupID] = s.[ProductGroupID], d.[SpecieCode] = s.[SpecieCode], d.[CypherType] = s.[CypherType], d.[ProductTypeID] = s.[ProductTypeID], d.[ProductPackagingID] = s.[ProductPackagingID], d.[ProductLocationID] = s.[ProductLocationID], d.[ProductAreaID] = s.[ProductAreaID], d.[CompanyOrderGroupFilterActive] = s.[CompanyOrderGroupFilterActive]" & vbNewLine

        End If

        ' Routes each action and source row index into @Output, and the semicolon ends the MERGE
        ' statement as T-SQL requires.
        strCommand &= "OUTPUT $action, s.[__RecordIndex__] INTO @Output;" & vbNewLine
        ' Returns the collected rows as the command's result set, which ProcessMerge reads.
        strCommand &= "SELECT * FROM @Output"

        CreateBulkMerge = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateBulkMerge.CommandTimeout = SQLTIMEOUT

    End Function

    Private Shared Function CreateBulkDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand

        ' Joins on the key with the same NULL-safe condition as the MERGE and deletes each matched
        ' target row.
        Dim strCommand As String = "" & _
        "DELETE d" & vbNewLine & _
        "FROM [CompanyOrderGroupFilters] d" & vbNewLine & _
        "INNER JOIN [#Source] s ON (((d.[CompanyOrderGroupFilterID] IS NOT NULL AND s.[CompanyOrderGroupFilterID] IS NOT NULL AND d.[CompanyOrderGroupFilterID] = s.[CompanyOrderGroupFilterID]) OR (d.[CompanyOrderGroupFilterID] IS NULL AND s.[CompanyOrderGroupFilterID] IS NULL)))" & _
        ""

        CreateBulkDelete = New SqlCommand(strCommand, scConnection, stTransaction)
        CreateBulkDelete.CommandTimeout = SQLTIMEOUT

    End Function

    Private Shared Function EscapeSqlName(strName As String) As String

        ' Doubles any closing bracket so the name stays one identifier: "a]b" becomes "[a]]b]".
        Return "[" & strName.Replace("]", "]]") & "]"

    End Function
    ' this part is specific to the SMS live environment, can be formed into its own class

    Public Shared Function LoadAllActive(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbSmsCompanyOrderGroupFilter)

        ' The filter is a fixed literal, so no parameters are needed.
        Using scCommand As SqlCommand = CreateSelect({"[CompanyOrderGroupFilterActive] = 1"}, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using

    End Function

    '---[ ASYNC METHODS ]----------------------------------------

    Protected Shared Async Function DropSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task

        ' Async twin of DropSourceTempTable; the shown async bulk methods still call the
        ' synchronous version in their Finally blocks.
        Dim strCommand = "DROP TABLE [#Source]"
        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            Await scCommand.ExecuteNonQueryAsync()
        End Using

    End Function

    Protected Shared Async Function LoadFromScalarAsync(scCommand As SqlCommand) As Task(Of Object)

        ' Same result as LoadFromScalar, awaited.
        Return Await scCommand.ExecuteScalarAsync()

    End Function

    ''' <summary>
    ''' Like LoadFromCommand, returns the first row's record or Nothing, using the positional
    ''' constructor.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandAsync(scCommand As SqlCommand) As Task(Of DbSmsCompanyOrderGroupFilter)

        Dim tRecord As DbSmsCompanyOrderGroupFilter = Nothing

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()

            Try

                If Await drReader.ReadAsync() Then
                    tRecord = New DbSmsCompanyOrderGroupFilter(drReader)
                End If

            Finally

                drReader.Close()

            End Try

        End Using

        Return tRecord

    End Function

    ''' <summary>
    ''' Same as LoadFromCommandList but awaiting each read; returns an empty list when no rows come
    ''' back.
    ''' </summary>
    Protected Shared Async Function LoadFromCommandListAsync(scCommand As SqlCommand) As Task(Of List(Of DbSmsCompanyOrderGroupFilter))

        Dim lstRecords As New List(Of DbSmsCompanyOrderGroupFilter)()

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()

            Try

                While Await drReader.ReadAsync()
                    lstRecords.Add(New DbSmsCompanyOrderGroupFilter(drReader))
                End While

            Finally

                drReader.Close()

            End Try

        End Using

        Return lstRecords

    End Function

    ''' <summary>
    ''' Same filter as LoadAllActive, read asynchronously.
    ''' </summary>
    Public Shared Async Function LoadAllActiveAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsCompanyOrderGroupFilter))

        Using scCommand As SqlCommand = CreateSelect({"[CompanyOrderGroupFilterActive] = 1"}, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scCommand)
        End Using

    End Function

    ''' <summary>
    ''' CInt is applied after the await, to the scalar result.
    ''' </summary>
    Public Shared Async Function GetCountAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Int32)

        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CInt(Await LoadFromScalarAsync(scCommand))
        End Using

    End Function

    ''' <summary>
    ''' Unsorted full read, as in LoadAll.
    ''' </summary>
    Public Shared Async Function LoadAllAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsCompanyOrderGroupFilter))

        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandListAsync(scCommand)
        End Using

    End Function

    ''' <summary>
    ''' Returns Nothing when the key is not found.
    ''' </summary>
    Public Shared Async Function LoadByIDAsync(gCompanyOrderGroupFilterID As Guid, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsCompanyOrderGroupFilter)

        Using scCommand As SqlCommand = CreateSelect({"[CompanyOrderGroupFilterID] = @CompanyOrderGroupFilterID"}, {CreateParam("@CompanyOrderGroupFilterID", System.Data.SqlDbType.UniqueIdentifier, gCompanyOrderGroupFilterID)}, Nothing, scConnection, stTransaction)
            Return Await LoadFromCommandAsync(scCommand)
        End Using

    End Function

    ''' <summary>
    ''' Same decision and flag handling as Save: flags are cleared only after the awaited command
    ''' completes without throwing.
    ''' </summary>
    Public Async Function SaveAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task

        If m_blnIsNew Then

            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)

                SetParamsInsert(scCommand)
                Await scCommand.ExecuteNonQueryAsync()

                ' Saved to DB, so not new, and not dirty
                m_blnIsNew = False
                m_blnIsDirty = False

            End Using

        ElseIf m_blnIsDirty Then

            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)

                SetParamsUpdate(scCommand)
                Await scCommand.ExecuteNonQueryAsync()

                ' Saved to DB, so not new, and not dirty
                m_blnIsNew = False
                m_blnIsDirty = False

            End Using

        End If

    End Function

    ''' <summary>
    ''' As in Delete, unsaved records are skipped and flags are left unchanged.
    ''' </summary>
    Public Async Function DeleteAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task

        If m_blnIsNew = False Then

            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)

                SetParamsDelete(scCommand)
                Await scCommand.ExecuteNonQueryAsync()

            End Using

        End If

    End Function

    ''' <summary>
    ''' Selects new or dirty records the same way as the synchronous list Save, then merges without
    ''' deletion.
    ''' </summary>
    Public Shared Async Function SaveAsync(lstRecords As List(Of DbSmsCompanyOrderGroupFilter), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)

        With New LinkedList(Of DbSmsCompanyOrderGroupFilter)()

            For Each tRecord In lstRecords
                If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then .AddLast(tRecord)
            Next

            Return Await BulkMergeAsync(.ToArray(), True, True, False, scConnection, stTransaction)

        End With

    End Function

    ''' <summary>
    ''' As with Sync, every table row whose key is not in the list is deleted; an empty list empties
    ''' the table.
    ''' </summary>
    Public Shared Async Function SyncAsync(lstRecords As List(Of DbSmsCompanyOrderGroupFilter), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)

        Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Returns the number of rows the joined DELETE removed.
    ''' </summary>
    Public Shared Async Function DeleteAsync(lstRecords As List(Of DbSmsCompanyOrderGroupFilter), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Int32)

        Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)

    End Function

    ''' <summary>
    ''' Same sequence as BulkMerge, with create, upload and merge awaited.
    ''' </summary>
    Private Shared Async Function BulkMergeAsync(atRecords() As DbSmsCompanyOrderGroupFilter, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)

        Dim cChanges As Changes

        Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)

        Try

            Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)

            Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)

                cChanges = Await ProcessMergeAsync(atRecords, scMerge, scConnection, stTransaction)

            End Using

        Finally

            ' The drop runs synchronously here, inside Finally, after the awaited work ends or
            ' fails.
            DropSourceTempTable(scConnection, stTransaction)

        End Try

        ' Reached only if the merge succeeded; a thrown exception leaves the flags as they were.
        For Each tRecord In atRecords
            tRecord.m_blnIsNew = False
            tRecord.m_blnIsDirty = False
        Next

        Return cChanges

    End Function

    ''' <summary>
    ''' Same sequence as BulkDelete with the table creation and DELETE awaited.
    ''' </summary>
    Private Shared Async Function BulkDeleteAsync(atRecords() As DbSmsCompanyOrderGroupFilter, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Int32)

        Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)

        Dim drRow As DataRow
        Dim intDeleted As Int32

        Try


            Using dtSource As DataTable = CreateBulkDeleteTable()

                For Each tRecord In atRecords
                    drRow = dtSource.NewRow()
                    tRecord.SetRowDelete(drRow)
                    dtSource.Rows.Add(drRow)
                Next

                Using scBulkCopy As SqlBulkCopy = New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)

                    scBulkCopy.DestinationTableName = "#Source"

                    For Each dcColumn As DataColumn In dtSource.Columns
                        scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next

                    ' This copy is the blocking WriteToServer, unlike the awaited copy in
                    ' UploadMergeRecordsToTempAsync.
                    scBulkCopy.WriteToServer(dtSource)

                End Using

            End Using

            Using scMerge As SqlCommand = CreateBulkDelete(scConnection, stTransaction)

                ' Captured in a local because the result must survive the Finally that drops the
                ' temp table.
                intDeleted = Await scMerge.ExecuteNonQueryAsync()

            End Using

        Finally

            ' Synchronous drop, as in BulkMergeAsync.
            DropSourceTempTable(scConnection, stTransaction)

        End Try

        Return intDeleted

    End Function

    ''' <summary>
    ''' Counts actions from the OUTPUT rows the same way as ProcessMerge, awaiting each read.
    ''' </summary>
    Private Shared Async Function ProcessMergeAsync(atRecords() As DbSmsCompanyOrderGroupFilter, scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)

        Dim intInserts As Int32
        Dim intUpdates As Int32
        Dim intDeletes As Int32

        Using drReader As SqlDataReader = Await scMerge.ExecuteReaderAsync()

            Try

                While Await drReader.ReadAsync()
                    ' Case-insensitive match on $action, as in the synchronous version.
                    Select Case CStr(drReader(0)).ToLower()
                        Case "insert" : intInserts += 1
                        Case "update" : intUpdates += 1
                        Case "delete" : intDeletes += 1
                    End Select
                End While

            Finally

                drReader.Close()

            End Try

        End Using

        Return New Changes(intInserts, intUpdates, intDeletes)

    End Function

    ''' <summary>
    ''' Same row building and name mapping as UploadMergeRecordsToTemp; only the final bulk copy is
    ''' awaited.
    ''' </summary>
    Private Shared Async Function UploadMergeRecordsToTempAsync(atRecords() As DbSmsCompanyOrderGroupFilter, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task

        Dim drRow As DataRow

        Using dtSource As DataTable = CreateBulkMergeTable()

            For Each tRecord In atRecords
                drRow = dtSource.NewRow()
                tRecord.SetRowMerge(drRow)
                dtSource.Rows.Add(drRow)
            Next

            Using scBulkCopy As SqlBulkCopy = New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)

                scBulkCopy.DestinationTableName = "#Source"

                For Each dcColumn As DataColumn In dtSource.Columns
                    scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next

                ' Column mappings must be complete before this call, since the copy uses them as
                ' it starts.
                Await scBulkCopy.WriteToServerAsync(dtSource)

            End Using

        End Using

    End Function

    ''' <summary>
    ''' Same DDL as CreateMergeSourceTempTable, so both merge paths see identical #Source columns.
    ''' </summary>
    Protected Shared Async Function CreateMergeSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task

        Dim strCommand = "CREATE TABLE [#Source] ([CompanyOrderGroupFilterID] UNIQUEIDENTIFIER, [CompanyOrderGroupID] UNIQUEIDENTIFIER, [CompanyOrderGroupPriority] INT, [CompanyID] INT, [ProductCategoryID] UNIQUEIDENTIFIER, [ProductGroupID] INT, [SpecieCode] SMALLINT, [CypherType] VARCHAR(MAX), [ProductTypeID] INT, [ProductPackagingID] INT, [ProductLocationID] INT, [ProductAreaID] INT, [CompanyOrderGroupFilterActive] BIT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            Await scCommand.ExecuteNonQueryAsync()
        End Using

    End Function

    ''' <summary>
    ''' Same one-column key table as CreateDeleteSourceTempTable, created asynchronously.
    ''' </summary>
    Protected Shared Async Function CreateDeleteSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task

        Dim strCommand = "CREATE TABLE [#Source] ([CompanyOrderGroupFilterID] UNIQUEIDENTIFIER)"
        Using scCommand As New SqlCommand(strCommand, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            Await scCommand.ExecuteNonQueryAsync()
        End Using

    End Function
End Class

' Maps rows of the ProductRetailSpecial table to objects that track whether they are new or
' changed, and moves them to and from SQL Server one record at a time or in bulk. Records are
' built from a SqlDataReader, either by fixed column position after CreateSelect or by column name
' through Ordinals. Property setters raise PropertyChanged and, for non-key columns, mark the
' record dirty. Save and Delete on a single record build parameterized INSERT, UPDATE or DELETE
' commands whose parameters are filled by position. The shared bulk methods upload records into a
' session temp table #Source with SqlBulkCopy, run one MERGE or joined DELETE against it, then
' drop it, so these steps must run in that order on one open connection and transaction.
Imports System.Data.SqlClient
Imports System.ComponentModel

Partial Class DbPcsProductRetailSpecial
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised through RaisePropertyChanged by each setter, and only when the new value differs from
    ''' the stored one, so bindings are not notified for no-op assignments.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Applied as CommandTimeout to every command built here. SqlCommand reads this value in
    ''' seconds, so 30000 lets a command run about 8 hours 20 minutes (30000 / 3600 ≈ 8.33) before
    ''' it times out.
    ''' </summary>
    Public Const SQLTIMEOUT = 30000
    ''' <summary>
    ''' Name of the extra bit column carried in #Source and in the bulk merge DataTable. The MERGE
    ''' updates a matched row only when this column is 1, which is how clean records in a Sync leave
    ''' their rows untouched.
    ''' </summary>
    Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

    ''' <summary>
    ''' Backing fields, one for each table column. The first two form the key used in every WHERE,
    ''' ON and join clause below. The first seven use non-nullable types and are read from the
    ''' reader without a DBNull check.
    ''' </summary>
    Dim m_strfldProductCode As String
    Dim m_lngfldProductRetailSpecialCompanyID As Int64
    Dim m_dfldProductRetailSpecialStartDate As DateTime
    Dim m_dfldProductRetailSpecialEndDate As DateTime
    Dim m_decfldProductRetailSpecialPrice As Decimal
    Dim m_blnfldProductRetailSpecialDateDependent As Boolean
    Dim m_blnfldProductRetailSpecialActive As Boolean
    ''' <summary>
    ''' Nullable fields map database NULL to a value whose HasValue is False. On reading this comes
    ''' from the IsDBNull test, and on writing the empty value becomes DBNull.Value.
    ''' </summary>
    Dim m_decfldProductRetailSpecialCost As Nullable(Of Decimal)
    Dim m_decProductRetailNormalPrice As Nullable(Of Decimal)
    Dim m_decProductRetailNormalCost As Nullable(Of Decimal)
    Dim m_decProductRetailSpecialPrice As Nullable(Of Decimal)
    Dim m_decProductRetailSpecialCost As Nullable(Of Decimal)
    Dim m_dProductRetailSpecialModified As Nullable(Of DateTime)
    Dim m_gProductRetailSpecialID As Nullable(Of Guid)
    Dim m_gProductRetailDescriptionID As Nullable(Of Guid)
    Dim m_blnProductRetailSpecialLock As Nullable(Of Boolean)

    ''' <summary>
    ''' True only for objects made by the parameterless constructor. Reader-built objects start
    ''' False, so Save sends an UPDATE for them and never an INSERT.
    ''' </summary>
    Private m_blnIsNew As Boolean
    ''' <summary>
    ''' Set by every setter except the two key setters. It decides between UPDATE and doing nothing
    ''' in Save, filters the list in bulk Save, and becomes the __MODIFIED__ flag in the merge
    ''' upload.
    ''' </summary>
    Private m_blnIsDirty As Boolean

    ''' <summary>
    ''' Column names in the same order as the SELECT list in CreateSelect and the positions 0 to 15
    ''' read by the index-based constructor. Keep all three aligned when adding or reordering
    ''' columns.
    ''' </summary>
    Public Shared ReadOnly EscapedSelectFields() As String = {
        "[fldProductCode]",
        "[fldProductRetailSpecialCompanyID]",
        "[fldProductRetailSpecialStartDate]",
        "[fldProductRetailSpecialEndDate]",
        "[fldProductRetailSpecialPrice]",
        "[fldProductRetailSpecialDateDependent]",
        "[fldProductRetailSpecialActive]",
        "[fldProductRetailSpecialCost]",
        "[ProductRetailNormalPrice]",
        "[ProductRetailNormalCost]",
        "[ProductRetailSpecialPrice]",
        "[ProductRetailSpecialCost]",
        "[ProductRetailSpecialModified]",
        "[ProductRetailSpecialID]",
        "[ProductRetailDescriptionID]",
        "[ProductRetailSpecialLock]"}

    ''' <summary>
    ''' Key column. Together with fldProductRetailSpecialCompanyID it identifies the row in
    ''' LoadByID, the single-record UPDATE and DELETE, and the bulk ON clauses.
    ''' </summary>
    Public Property fldProductCode As String
        Get
            Return m_strfldProductCode
        End Get
        Set(Value As String)
            ' Object.Equals treats two Nothing values as equal and compares strings by value, so
            ' assigning the same text again raises no event.
            If Not Object.Equals(m_strfldProductCode, Value) Then
                m_strfldProductCode = Value
                ' Only the change event is raised here; m_blnIsDirty keeps its current value.
                RaisePropertyChanged("fldProductCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Second key column, a 64-bit number bound as BigInt in every command.
    ''' </summary>
    Public Property fldProductRetailSpecialCompanyID As Int64
        Get
            Return m_lngfldProductRetailSpecialCompanyID
        End Get
        Set(Value As Int64)
            ' Object.Equals boxes both Int64 values and compares them by value, so reassigning the
            ' same number is a no-op.
            If Not Object.Equals(m_lngfldProductRetailSpecialCompanyID, Value) Then
                m_lngfldProductRetailSpecialCompanyID = Value
                RaisePropertyChanged("fldProductRetailSpecialCompanyID")
            End If
        End Set
    End Property

    Public Property fldProductRetailSpecialStartDate As DateTime
        Get
            Return m_dfldProductRetailSpecialStartDate
        End Get
        Set(Value As DateTime)
            ' DateTime equality compares ticks only, so two values with the same ticks but a
            ' different Kind count as unchanged and do not dirty the record.
            If Not Object.Equals(m_dfldProductRetailSpecialStartDate, Value) Then
                m_dfldProductRetailSpecialStartDate = Value
                ' Marking the record dirty makes the next instance Save issue an UPDATE. It also
                ' sets the merge flag to 1, so a bulk merge updates the matched row.
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductRetailSpecialStartDate")
            End If
        End Set
    End Property

    Public Property fldProductRetailSpecialEndDate As DateTime
        Get
            Return m_dfldProductRetailSpecialEndDate
        End Get
        Set(Value As DateTime)
            If Not Object.Equals(m_dfldProductRetailSpecialEndDate, Value) Then
                m_dfldProductRetailSpecialEndDate = Value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductRetailSpecialEndDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bound as SqlDbType.SmallMoney and held as SMALLMONEY in #Source, a narrower type than the
    ''' DECIMAL(29,9) columns further down.
    ''' </summary>
    Public Property fldProductRetailSpecialPrice As Decimal
        Get
            Return m_decfldProductRetailSpecialPrice
        End Get
        Set(Value As Decimal)
            ' Decimal equality is numeric, so 1.0 and 1.00 compare equal. Assigning 1.00 over 1.0
            ' therefore neither dirties the record nor raises the event.
            If Not Object.Equals(m_decfldProductRetailSpecialPrice, Value) Then
                m_decfldProductRetailSpecialPrice = Value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductRetailSpecialPrice")
            End If
        End Set
    End Property

    Public Property fldProductRetailSpecialDateDependent As Boolean
        Get
            Return m_blnfldProductRetailSpecialDateDependent
        End Get
        Set(Value As Boolean)
            ' Boolean flags are written as Bit parameters and BIT temp columns.
            If Not Object.Equals(m_blnfldProductRetailSpecialDateDependent, Value) Then
                m_blnfldProductRetailSpecialDateDependent = Value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductRetailSpecialDateDependent")
            End If
        End Set
    End Property

    Public Property fldProductRetailSpecialActive As Boolean
        Get
            Return m_blnfldProductRetailSpecialActive
        End Get
        Set(Value As Boolean)
            If Not Object.Equals(m_blnfldProductRetailSpecialActive, Value) Then
                m_blnfldProductRetailSpecialActive = Value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductRetailSpecialActive")
            End If
        End Set
    End Property

    Public Property fldProductRetailSpecialCost As Nullable(Of Decimal)
        Get
            Return m_decfldProductRetailSpecialCost
        End Get
        Set(Value As Nullable(Of Decimal))
            ' When an empty Nullable is boxed it becomes Nothing, so two empty values are equal
            ' and an empty value never equals a number. A change from empty to 0 therefore counts
            ' as a real change.
            If Not Object.Equals(m_decfldProductRetailSpecialCost, Value) Then
                m_decfldProductRetailSpecialCost = Value
                m_blnIsDirty = True
                RaisePropertyChanged("fldProductRetailSpecialCost")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This column and the three after it are held as DECIMAL(29,9) in #Source and bound as
    ''' SqlDbType.Decimal, unlike the SMALLMONEY price and cost columns above.
    ''' </summary>
    Public Property ProductRetailNormalPrice As Nullable(Of Decimal)
        Get
            Return m_decProductRetailNormalPrice
        End Get
        Set(Value As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductRetailNormalPrice, Value) Then
                m_decProductRetailNormalPrice = Value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductRetailNormalPrice")
            End If
        End Set
    End Property

    Public Property ProductRetailNormalCost As Nullable(Of Decimal)
        Get
            Return m_decProductRetailNormalCost
        End Get
        Set(Value As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductRetailNormalCost, Value) Then
                m_decProductRetailNormalCost = Value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductRetailNormalCost")
            End If
        End Set
    End Property

    Public Property ProductRetailSpecialPrice As Nullable(Of Decimal)
        Get
            Return m_decProductRetailSpecialPrice
        End Get
        Set(Value As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductRetailSpecialPrice, Value) Then
                m_decProductRetailSpecialPrice = Value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductRetailSpecialPrice")
            End If
        End Set
    End Property

    Public Property ProductRetailSpecialCost As Nullable(Of Decimal)
        Get
            Return m_decProductRetailSpecialCost
        End Get
        Set(Value As Nullable(Of Decimal))
            If Not Object.Equals(m_decProductRetailSpecialCost, Value) Then
                m_decProductRetailSpecialCost = Value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductRetailSpecialCost")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as assigned; nothing in this class fills it in when a record is saved.
    ''' </summary>
    Public Property ProductRetailSpecialModified As Nullable(Of DateTime)
        Get
            Return m_dProductRetailSpecialModified
        End Get
        Set(Value As Nullable(Of DateTime))
            If Not Object.Equals(m_dProductRetailSpecialModified, Value) Then
                m_dProductRetailSpecialModified = Value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductRetailSpecialModified")
            End If
        End Set
    End Property

    ''' <summary>
    ''' An ordinary data column. The record key stays fldProductCode plus the company ID, and both
    ''' the UPDATE and the MERGE overwrite this column like any other.
    ''' </summary>
    Public Property ProductRetailSpecialID As Nullable(Of Guid)
        Get
            Return m_gProductRetailSpecialID
        End Get
        Set(Value As Nullable(Of Guid))
            ' Boxed Guid values are compared by value, so an equal GUID from another source leaves
            ' the record unchanged.
            If Not Object.Equals(m_gProductRetailSpecialID, Value) Then
                m_gProductRetailSpecialID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductRetailSpecialID")
            End If
        End Set
    End Property

    Public Property ProductRetailDescriptionID As Nullable(Of Guid)
        Get
            Return m_gProductRetailDescriptionID
        End Get
        Set(Value As Nullable(Of Guid))
            If Not Object.Equals(m_gProductRetailDescriptionID, Value) Then
                m_gProductRetailDescriptionID = Value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductRetailDescriptionID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Three-state value: True, False or empty. The empty state is written as NULL.
    ''' </summary>
    Public Property ProductRetailSpecialLock As Nullable(Of Boolean)
        Get
            Return m_blnProductRetailSpecialLock
        End Get
        Set(Value As Nullable(Of Boolean))
            If Not Object.Equals(m_blnProductRetailSpecialLock, Value) Then
                m_blnProductRetailSpecialLock = Value
                m_blnIsDirty = True
                RaisePropertyChanged("ProductRetailSpecialLock")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The next Save inserts objects built here. Until they are set, fields keep their defaults:
    ''' Nothing for the code, zero, DateTime.MinValue, False and empty nullables.
    ''' </summary>
    Public Sub New()
        m_blnIsNew = True
    End Sub

    ''' <summary>
    ''' Reads by fixed position 0 to 15, so the reader must come from a query that selects columns
    ''' in exactly the CreateSelect order. Fields are assigned directly, so no events are raised,
    ''' and both flags stay False. The first seven columns have no DBNull check, so a NULL in any of
    ''' them raises InvalidCastException during conversion.
    ''' </summary>
    Protected Sub New(drReader As SqlDataReader)
        m_strfldProductCode = drReader(0)
        m_lngfldProductRetailSpecialCompanyID = drReader(1)
        m_dfldProductRetailSpecialStartDate = drReader(2)
        m_dfldProductRetailSpecialEndDate = drReader(3)
        m_decfldProductRetailSpecialPrice = drReader(4)
        m_blnfldProductRetailSpecialDateDependent = drReader(5)
        m_blnfldProductRetailSpecialActive = drReader(6)
        ' The If operator chooses an empty Nullable for DBNull and otherwise converts with CDec.
        ' The nullable columns below follow the same pattern with CDate, CType to Guid and CBool.
        m_decfldProductRetailSpecialCost = If(drReader.IsDBNull(7), New Nullable(Of Decimal), CDec(drReader(7)))
        m_decProductRetailNormalPrice = If(drReader.IsDBNull(8), New Nullable(Of Decimal), CDec(drReader(8)))
        m_decProductRetailNormalCost = If(drReader.IsDBNull(9), New Nullable(Of Decimal), CDec(drReader(9)))
        m_decProductRetailSpecialPrice = If(drReader.IsDBNull(10), New Nullable(Of Decimal), CDec(drReader(10)))
        m_decProductRetailSpecialCost = If(drReader.IsDBNull(11), New Nullable(Of Decimal), CDec(drReader(11)))
        m_dProductRetailSpecialModified = If(drReader.IsDBNull(12), New Nullable(Of DateTime), CDate(drReader(12)))
        m_gProductRetailSpecialID = If(drReader.IsDBNull(13), New Nullable(Of Guid), CType(drReader(13), Guid))
        m_gProductRetailDescriptionID = If(drReader.IsDBNull(14), New Nullable(Of Guid), CType(drReader(14), Guid))
        m_blnProductRetailSpecialLock = If(drReader.IsDBNull(15), New Nullable(Of Boolean), CBool(drReader(15)))
    End Sub

    ''' <summary>
    ''' Reads by the positions found in Ordinals, so column order in the query does not matter. A
    ''' column absent from the reader keeps its default instead of causing a failure. Build one
    ''' Ordinals per reader and reuse it for every row, because building it scans all column names.
    ''' </summary>
    Public Sub New(drReader As SqlDataReader, oOrdinals As Ordinals)
        ' A negative ordinal means the column was not found. Indexing the reader with -1 would
        ' throw, so this guard is what makes partial result sets usable.
        If oOrdinals.FieldfldProductCode > -1 Then m_strfldProductCode = drReader(oOrdinals.FieldfldProductCode)
        If oOrdinals.FieldfldProductRetailSpecialCompanyID > -1 Then m_lngfldProductRetailSpecialCompanyID = drReader(oOrdinals.FieldfldProductRetailSpecialCompanyID)
        If oOrdinals.FieldfldProductRetailSpecialStartDate > -1 Then m_dfldProductRetailSpecialStartDate = drReader(oOrdinals.FieldfldProductRetailSpecialStartDate)
        If oOrdinals.FieldfldProductRetailSpecialEndDate > -1 Then m_dfldProductRetailSpecialEndDate = drReader(oOrdinals.FieldfldProductRetailSpecialEndDate)
        If oOrdinals.FieldfldProductRetailSpecialPrice > -1 Then m_decfldProductRetailSpecialPrice = drReader(oOrdinals.FieldfldProductRetailSpecialPrice)
        If oOrdinals.FieldfldProductRetailSpecialDateDependent > -1 Then m_blnfldProductRetailSpecialDateDependent = drReader(oOrdinals.FieldfldProductRetailSpecialDateDependent)
        If oOrdinals.FieldfldProductRetailSpecialActive > -1 Then m_blnfldProductRetailSpecialActive = drReader(oOrdinals.FieldfldProductRetailSpecialActive)
        If oOrdinals.FieldfldProductRetailSpecialCost > -1 Then m_decfldProductRetailSpecialCost = If(drReader.IsDBNull(oOrdinals.FieldfldProductRetailSpecialCost), New Nullable(Of Decimal), CDec(drReader(oOrdinals.FieldfldProductRetailSpecialCost)))
        If oOrdinals.FieldProductRetailNormalPrice > -1 Then m_decProductRetailNormalPrice = If(drReader.IsDBNull(oOrdinals.FieldProductRetailNormalPrice), New Nullable(Of Decimal), CDec(drReader(oOrdinals.FieldProductRetailNormalPrice)))
        If oOrdinals.FieldProductRetailNormalCost > -1 Then m_decProductRetailNormalCost = If(drReader.IsDBNull(oOrdinals.FieldProductRetailNormalCost), New Nullable(Of Decimal), CDec(drReader(oOrdinals.FieldProductRetailNormalCost)))
        If oOrdinals.FieldProductRetailSpecialPrice > -1 Then m_decProductRetailSpecialPrice = If(drReader.IsDBNull(oOrdinals.FieldProductRetailSpecialPrice), New Nullable(Of Decimal), CDec(drReader(oOrdinals.FieldProductRetailSpecialPrice)))
        If oOrdinals.FieldProductRetailSpecialCost > -1 Then m_decProductRetailSpecialCost = If(drReader.IsDBNull(oOrdinals.FieldProductRetailSpecialCost), New Nullable(Of Decimal), CDec(drReader(oOrdinals.FieldProductRetailSpecialCost)))
        If oOrdinals.FieldProductRetailSpecialModified > -1 Then m_dProductRetailSpecialModified = If(drReader.IsDBNull(oOrdinals.FieldProductRetailSpecialModified), New Nullable(Of DateTime), CDate(drReader(oOrdinals.FieldProductRetailSpecialModified)))
        If oOrdinals.FieldProductRetailSpecialID > -1 Then m_gProductRetailSpecialID = If(drReader.IsDBNull(oOrdinals.FieldProductRetailSpecialID), New Nullable(Of Guid), CType(drReader(oOrdinals.FieldProductRetailSpecialID), Guid))
        If oOrdinals.FieldProductRetailDescriptionID > -1 Then m_gProductRetailDescriptionID = If(drReader.IsDBNull(oOrdinals.FieldProductRetailDescriptionID), New Nullable(Of Guid), CType(drReader(oOrdinals.FieldProductRetailDescriptionID), Guid))
        If oOrdinals.FieldProductRetailSpecialLock > -1 Then m_blnProductRetailSpecialLock = If(drReader.IsDBNull(oOrdinals.FieldProductRetailSpecialLock), New Nullable(Of Boolean), CBool(drReader(oOrdinals.FieldProductRetailSpecialLock)))
    End Sub

    ''' <summary>
    ''' Sends the name exactly as given. Each setter passes its own property name so bound controls
    ''' refresh the right field.
    ''' </summary>
    Protected Sub RaisePropertyChanged(strPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
    End Sub

    Protected Sub SetParamsInsert(scCommand As SqlCommand)
        scCommand.Parameters(0).Value = m_strfldProductCode
        scCommand.Parameters(1).Value = m_lngfldProductRetailSpecialCompanyID
        scCommand.Parameters(2).Value = m_dfldProductRetailSpecialStartDate
        scCommand.Parameters(3).Value = m_dfldProductRetailSpecialEndDate
        scCommand.Parameters(4).Value = m_decfldProductRetailSpecialPrice
        scCommand.Parameters(5).Value = m_blnfldProductRetailSpecialDateDependent
        scCommand.Parameters(6).Value = m_blnfldProductRetailSpecialActive
        ' A parameter whose Value is Nothing is not sent at all, so empty nullables are given
        ' DBNull.Value to store SQL NULL in the column.
        scCommand.Parameters(7).Value = If(m_decfldProductRetailSpecialCost.HasValue, m_decfldProductRetailSpecialCost.Value, DBNull.Value)
        scCommand.Parameters(8).Value = If(m_decProductRetailNormalPrice.HasValue, m_decProductRetailNormalPrice.Value, DBNull.Value)
        scCommand.Parameters(9).Value = If(m_decProductRetailNormalCost.HasValue, m_decProductRetailNormalCost.Value, DBNull.Value)
        scCommand.Parameters(10).Value = If(m_decProductRetailSpecialPrice.HasValue, m_decProductRetailSpecialPrice.Value, DBNull.Value)
        scCommand.Parameters(11).Value = If(m_decProductRetailSpecialCost.HasValue, m_decProductRetailSpecialCost.Value, DBNull.Value)
        scCommand.Parameters(12).Value = If(m_dProductRetailSpecialModified.HasValue, m_dProductRetailSpecialModified.Value, DBNull.Value)
        scCommand.Parameters(13).Value = If(m_gProductRetailSpecialID.HasValue, m_gProductRetailSpecialID.Value, DBNull.Value)
        scCommand.Parameters(14).Value = If(m_gProductRetailDescriptionID.HasValue, m_gProductRetailDescriptionID.Value, DBNull.Value)
        scCommand.Parameters(15).Value = If(m_blnProductRetailSpecialLock.HasValue, m_blnProductRetailSpecialLock.Value, DBNull.Value)
    End Sub

    ''' <summary>
    ''' Uses the same positions as the .Add order in CreateUpdate. Positions 0 and 1 fill the key
    ''' parameters used by the WHERE clause, and positions 2 to 15 fill the SET list.
    ''' </summary>
    Protected Sub SetParamsUpdate(scCommand As SqlCommand)
        scCommand.Parameters(0).Value = m_strfldProductCode
        scCommand.Parameters(1).Value = m_lngfldProductRetailSpecialCompanyID
        scCommand.Parameters(2).Value = m_dfldProductRetailSpecialStartDate
        scCommand.Parameters(3).Value = m_dfldProductRetailSpecialEndDate
        scCommand.Parameters(4).Value = m_decfldProductRetailSpecialPrice
        scCommand.Parameters(5).Value = m_blnfldProductRetailSpecialDateDependent
        scCommand.Parameters(6).Value = m_blnfldProductRetailSpecialActive
        scCommand.Parameters(7).Value = If(m_decfldProductRetailSpecialCost.HasValue, m_decfldProductRetailSpecialCost.Value, DBNull.Value)
        scCommand.Parameters(8).Value = If(m_decProductRetailNormalPrice.HasValue, m_decProductRetailNormalPrice.Value, DBNull.Value)
        scCommand.Parameters(9).Value = If(m_decProductRetailNormalCost.HasValue, m_decProductRetailNormalCost.Value, DBNull.Value)
        scCommand.Parameters(10).Value = If(m_decProductRetailSpecialPrice.HasValue, m_decProductRetailSpecialPrice.Value, DBNull.Value)
        scCommand.Parameters(11).Value = If(m_decProductRetailSpecialCost.HasValue, m_decProductRetailSpecialCost.Value, DBNull.Value)
        scCommand.Parameters(12).Value = If(m_dProductRetailSpecialModified.HasValue, m_dProductRetailSpecialModified.Value, DBNull.Value)
        scCommand.Parameters(13).Value = If(m_gProductRetailSpecialID.HasValue, m_gProductRetailSpecialID.Value, DBNull.Value)
        scCommand.Parameters(14).Value = If(m_gProductRetailDescriptionID.HasValue, m_gProductRetailDescriptionID.Value, DBNull.Value)
        scCommand.Parameters(15).Value = If(m_blnProductRetailSpecialLock.HasValue, m_blnProductRetailSpecialLock.Value, DBNull.Value)
    End Sub

    ''' <summary>
    ''' Only the two key parameters that CreateDelete declares are set.
    ''' </summary>
    Protected Sub SetParamsDelete(scCommand As SqlCommand)
        scCommand.Parameters(0).Value = m_strfldProductCode
        scCommand.Parameters(1).Value = m_lngfldProductRetailSpecialCompanyID
    End Sub

    ''' <summary>
    ''' Writes by column position into a row from CreateBulkMergeTable, so these indexes must follow
    ''' that table's column order. SqlBulkCopy later maps the columns to #Source by name.
    ''' </summary>
    Protected Sub SetRowMerge(drRow As DataRow)
        drRow(0) = m_strfldProductCode
        drRow(1) = m_lngfldProductRetailSpecialCompanyID
        drRow(2) = m_dfldProductRetailSpecialStartDate
        drRow(3) = m_dfldProductRetailSpecialEndDate
        drRow(4) = m_decfldProductRetailSpecialPrice
        drRow(5) = m_blnfldProductRetailSpecialDateDependent
        drRow(6) = m_blnfldProductRetailSpecialActive
        drRow(7) = If(m_decfldProductRetailSpecialCost.HasValue, m_decfldProductRetailSpecialCost.Value, DBNull.Value)
        drRow(8) = If(m_decProductRetailNormalPrice.HasValue, m_decProductRetailNormalPrice.Value, DBNull.Value)
        drRow(9) = If(m_decProductRetailNormalCost.HasValue, m_decProductRetailNormalCost.Value, DBNull.Value)
        drRow(10) = If(m_decProductRetailSpecialPrice.HasValue, m_decProductRetailSpecialPrice.Value, DBNull.Value)
        drRow(11) = If(m_decProductRetailSpecialCost.HasValue, m_decProductRetailSpecialCost.Value, DBNull.Value)
        drRow(12) = If(m_dProductRetailSpecialModified.HasValue, m_dProductRetailSpecialModified.Value, DBNull.Value)
        drRow(13) = If(m_gProductRetailSpecialID.HasValue, m_gProductRetailSpecialID.Value, DBNull.Value)
        drRow(14) = If(m_gProductRetailDescriptionID.HasValue, m_gProductRetailDescriptionID.Value, DBNull.Value)
        drRow(15) = If(m_blnProductRetailSpecialLock.HasValue, m_blnProductRetailSpecialLock.Value, DBNull.Value)
        ' Column 16 is the __MODIFIED__ flag. For a dirty record the MERGE updates the matched
        ' row; for a clean one a match is left as it is. A Boolean is never Nothing, so the NOT
        ' NULL temp column always gets a value.
        drRow(16) = m_blnIsDirty
    End Sub

    ''' <summary>
    ''' Fills only the two key columns of a CreateBulkDeleteTable row, by position.
    ''' </summary>
    Protected Sub SetRowDelete(drRow As DataRow)
        drRow(0) = m_strfldProductCode
        drRow(1) = m_lngfldProductRetailSpecialCompanyID
    End Sub

    ''' <summary>
    ''' Holds, for each property, the position of its column in one specific reader, or -1 when that
    ''' reader has no such column. The public reader constructor consumes it.
    ''' </summary>
    Public NotInheritable Class Ordinals

        Public FieldfldProductCode As Integer
        Public FieldfldProductRetailSpecialCompanyID As Integer
        Public FieldfldProductRetailSpecialStartDate As Integer
        Public FieldfldProductRetailSpecialEndDate As Integer
        Public FieldfldProductRetailSpecialPrice As Integer
        Public FieldfldProductRetailSpecialDateDependent As Integer
        Public FieldfldProductRetailSpecialActive As Integer
        Public FieldfldProductRetailSpecialCost As Integer
        Public FieldProductRetailNormalPrice As Integer
        Public FieldProductRetailNormalCost As Integer
        Public FieldProductRetailSpecialPrice As Integer
        Public FieldProductRetailSpecialCost As Integer
        Public FieldProductRetailSpecialModified As Integer
        Public FieldProductRetailSpecialID As Integer
        Public FieldProductRetailDescriptionID As Integer
        Public FieldProductRetailSpecialLock As Integer

        ''' <summary>
        ''' Lower-cases every column name once, then looks up each expected name with the optional
        ''' prefix in front. The prefix itself is not lower-cased, so it must be passed in lower
        ''' case: "s_" finds a column named S_fldProductCode, but "S_" does not. IndexOf returns the
        ''' first match, so when names are duplicated the earlier column wins.
        ''' </summary>
        Public Sub New(drReader As SqlDataReader, Optional strFieldPrefix As String = Nothing)
            Dim lstColumns As New List(Of String)

            For intColumn As Integer = 0 To drReader.FieldCount - 1
                lstColumns.Add(drReader.GetName(intColumn).ToLower)
            Next

            ' If(strFieldPrefix, String.Empty) treats a Nothing prefix as empty, so with no prefix
            ' the name "fldproductcode" is searched as it is.
            Me.FieldfldProductCode = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "fldproductcode"))
            Me.FieldfldProductRetailSpecialCompanyID = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "fldproductretailspecialcompanyid"))
            Me.FieldfldProductRetailSpecialStartDate = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "fldproductretailspecialstartdate"))
            Me.FieldfldProductRetailSpecialEndDate = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "fldproductretailspecialenddate"))
            Me.FieldfldProductRetailSpecialPrice = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "fldproductretailspecialprice"))
            Me.FieldfldProductRetailSpecialDateDependent = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "fldproductretailspecialdatedependent"))
            Me.FieldfldProductRetailSpecialActive = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "fldproductretailspecialactive"))
            Me.FieldfldProductRetailSpecialCost = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "fldproductretailspecialcost"))
            Me.FieldProductRetailNormalPrice = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "productretailnormalprice"))
            Me.FieldProductRetailNormalCost = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "productretailnormalcost"))
            Me.FieldProductRetailSpecialPrice = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "productretailspecialprice"))
            Me.FieldProductRetailSpecialCost = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "productretailspecialcost"))
            Me.FieldProductRetailSpecialModified = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "productretailspecialmodified"))
            Me.FieldProductRetailSpecialID = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "productretailspecialid"))
            Me.FieldProductRetailDescriptionID = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "productretaildescriptionid"))
            Me.FieldProductRetailSpecialLock = lstColumns.IndexOf((If(strFieldPrefix, String.Empty) & "productretailspeciallock"))
        End Sub
    End Class

    ''' <summary>
    ''' Counts returned by the bulk merges. Total is computed once in the constructor as the sum: 3
    ''' inserted, 2 updated and 1 deleted gives Total 6. Changing a field later does not recompute
    ''' it.
    ''' </summary>
    Public Structure Changes
        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer

        Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
            Me.Total = intInserted + intUpdated + intDeleted
            Me.Inserted = intInserted
            Me.Updated = intUpdated
            Me.Deleted = intDeleted
        End Sub
    End Structure


#Region "Summary queries"
    ''' <summary>
    ''' Runs SELECT COUNT(*) over the whole table with no WHERE clause. LoadFromScalar returns an
    ''' Object, which is converted to Integer on return.
    ''' </summary>
    Public Shared Function GetCount(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromScalar(scCommand)
        End Using
    End Function


    ''' <summary>
    ''' Unfiltered and unsorted select. An empty table yields an empty list, never Nothing.
    ''' </summary>
    Public Shared Function LoadAll(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbPcsProductRetailSpecial)
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function


    ''' <summary>
    ''' Both key values are bound as parameters, VarChar and BigInt. Returns Nothing when no row
    ''' matches, and only the first row if several match.
    ''' </summary>
    Public Shared Function LoadByID(strfldProductCode As String, lngfldProductRetailSpecialCompanyID As Int64, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbPcsProductRetailSpecial
        Using scCommand As SqlCommand = CreateSelect(New String() {"[fldProductCode] = @fldProductCode", "[fldProductRetailSpecialCompanyID] = @fldProductRetailSpecialCompanyID"}, New SqlParameter() {CreateParam("@fldProductCode", SqlDbType.VarChar, strfldProductCode), CreateParam("@fldProductRetailSpecialCompanyID", SqlDbType.BigInt, lngfldProductRetailSpecialCompanyID)}, Nothing, scConnection, stTransaction)
            Return LoadFromCommand(scCommand)
        End Using
    End Function
#End Region

#Region "Save and delete"
    ''' <summary>
    ''' New records are inserted. Existing records are updated only when dirty; otherwise no command
    ''' runs. The flags are cleared only after ExecuteNonQuery returns, so if it throws the record
    ''' keeps its state and a later Save repeats the same action.
    ''' </summary>
    Sub Save(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        If m_blnIsNew Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)
                scCommand.ExecuteNonQuery()

                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)
                scCommand.ExecuteNonQuery()

                ' m_blnIsNew is already False on this branch; resetting it here keeps both
                ' branches ending in the same state.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Sub


    ''' <summary>
    ''' A record that was never saved, with m_blnIsNew True, has no row to remove, so no command
    ''' runs. Neither flag is changed by this method.
    ''' </summary>
    Sub Delete(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        If Not m_blnIsNew Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                SetParamsDelete(scCommand)
                scCommand.ExecuteNonQuery()
            End Using
        End If
    End Sub
#End Region

#Region "Bulk save and delete"
    ''' <summary>
    ''' Uploads only new or dirty records. The merge inserts keys missing from the table and updates
    ''' matched rows whose flag is set, and it deletes nothing. On success the uploaded records are
    ''' marked saved.
    ''' </summary>
    Public Shared Function Save(lstRecords As List(Of DbPcsProductRetailSpecial), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
        Dim lstSaveRecords As New LinkedList(Of DbPcsProductRetailSpecial)

        For Each oRecord In lstRecords
            ' A new record that was never changed has m_blnIsDirty False, so its merge flag is 0.
            ' If its key already exists in the table it is neither inserted nor updated, yet it
            ' still leaves BulkMerge with m_blnIsNew False.
            If oRecord.m_blnIsNew OrElse oRecord.m_blnIsDirty Then lstSaveRecords.AddLast(oRecord)
        Next

        ' ToArray hands BulkMerge a fixed array, used both for the upload and for clearing the
        ' flags afterwards.
        Return BulkMerge(lstSaveRecords.ToArray, True, True, False, scConnection, stTransaction)
    End Function


    ''' <summary>
    ''' Makes the table hold exactly the keys in lstRecords. Missing keys are inserted, matched rows
    ''' are updated only where the record is dirty, and every table row whose key is not in the list
    ''' is deleted. An empty list therefore deletes every row in ProductRetailSpecial. Clean matched
    ''' records produce no action, so they are not counted in Changes.
    ''' </summary>
    Public Shared Function Sync(lstRecords As List(Of DbPcsProductRetailSpecial), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
        Return BulkMerge(lstRecords.ToArray, True, True, True, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Removes the table rows whose keys match the records, whatever their flags, and returns the
    ''' number of rows the DELETE affected. The records' own flags are not changed.
    ''' </summary>
    Public Shared Function Delete(lstRecords As List(Of DbPcsProductRetailSpecial), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        Return BulkDelete(lstRecords.ToArray, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' These steps must run in this order on one connection: create #Source, bulk copy into it, run
    ''' the MERGE, and drop #Source in Finally. Dropping it there means a failed upload or merge
    ''' does not leave the temp table behind to make the next CREATE TABLE on the same session fail.
    ''' </summary>
    Private Shared Function BulkMerge(atRecords As DbPcsProductRetailSpecial(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
        CreateMergeSourceTempTable(scConnection, stTransaction)
        Try
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)
            ' Partition fields are passed as Nothing, so the MERGE matches on the two key columns
            ' only, and a Sync delete is not limited to any subset of rows.
            Using scCommand As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                BulkMerge = ProcessMerge(atRecords, scCommand, scConnection, stTransaction)
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' This loop runs after the Finally block, so after any exception the records keep their
        ' flags and can be sent again.
        For Each dbRec As DbPcsProductRetailSpecial In atRecords
            dbRec.m_blnIsNew = False
            dbRec.m_blnIsDirty = False
        Next
    End Function

    ''' <summary>
    ''' Follows the same create, upload, run, drop order as BulkMerge, but with a two-column #Source
    ''' that holds only the keys.
    ''' </summary>
    Private Shared Function BulkDelete(atRecords As DbPcsProductRetailSpecial(), scConnection As SqlConnection, stTransaction As SqlTransaction) As Integer
        CreateDeleteSourceTempTable(scConnection, stTransaction)
        Try
            Using dtTemp As DataTable = CreateBulkDeleteTable(), _
                  bcBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                Dim drRow As DataRow
                For Each oRecord As DbPcsProductRetailSpecial In atRecords
                    drRow = dtTemp.NewRow
                    oRecord.SetRowDelete(drRow)
                    dtTemp.Rows.Add(drRow)
                Next

                ' The temp table name works as a bulk copy destination only because SqlBulkCopy
                ' runs on the same connection, and so the same session, that created #Source.
                bcBulkCopy.DestinationTableName = "#Source"
                ' Maps each DataTable column by name to the #Source column of the same name;
                ' destination columns with no mapping are not written.
                For Each fldField As DataColumn In dtTemp.Columns
                    bcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(fldField.ColumnName, fldField.ColumnName))
                Next

                bcBulkCopy.WriteToServer(dtTemp)
            End Using

            Using scCommand As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' ExecuteNonQuery returns rows affected. A table row matched by duplicate keys in
                ' the list is still deleted and counted once, and keys with no matching row add
                ' nothing.
                BulkDelete = scCommand.ExecuteNonQuery
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try
    End Function

    Private Shared Function ProcessMerge(atRecords As DbPcsProductRetailSpecial(), scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
        Dim intInserts As Integer, intUpdates As Integer, intDeletes As Integer
        Using drChanges As SqlDataReader = scMerge.ExecuteReader
            Try
                Do While drChanges.Read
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
                ' The Using block would also close the reader; the explicit Close in Finally ends
                ' reading before Changes is built.
                drChanges.Close()
            End Try
        End Using

        Return New Changes(intInserts, intUpdates, intDeletes)
    End Function

    ''' <summary>
    ''' Builds the whole batch in memory as one DataTable, with one row per record in array order,
    ''' and sends it in a single WriteToServer call.
    ''' </summary>
    Private Shared Sub UploadMergeRecordsToTemp(atRecords As DbPcsProductRetailSpecial(), scConnection As SqlConnection, stTransaction As SqlTransaction)
        Using dtTemp As DataTable = CreateBulkMergeTable(), _
              bcBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
            Dim drRow As DataRow
            For Each oRecord In atRecords
                drRow = dtTemp.NewRow
                oRecord.SetRowMerge(drRow)
                dtTemp.Rows.Add(drRow)
            Next

            bcBulkCopy.DestinationTableName = "#Source"
            ' Only columns present in the DataTable are mapped. __RecordIndex__ has no DataTable
            ' column, so the server fills it from its IDENTITY(0, 1) starting at 0.
            For Each fldField As DataColumn In dtTemp.Columns
                bcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(fldField.ColumnName, fldField.ColumnName))
            Next

            bcBulkCopy.WriteToServer(dtTemp)
        End Using
    End Sub

    ''' <summary>
    ''' Column types here must accept the DataTable values: VARCHAR(MAX) for the code, SMALLMONEY
    ''' for the fld price and cost, and DECIMAL(29,9) for the other money columns. A local temp
    ''' table exists only in the session that created it, so the same connection must be used until
    ''' DropSourceTempTable. The CREATE fails if #Source already exists in that session.
    ''' </summary>
    Protected Shared Sub CreateMergeSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim strSQL As String = "CREATE TABLE [#Source] ([fldProductCode] VARCHAR(MAX), [fldProductRetailSpecialCompanyID] BIGINT, [fldProductRetailSpecialStartDate] DATETIME, [fldProductRetailSpecialEndDate] DATETIME, [fldProductRetailSpecialPrice] SMALLMONEY, [fldProductRetailSpecialDateDependent] BIT, [fldProductRetailSpecialActive] BIT, [fldProductRetailSpecialCost] SMALLMONEY, [ProductRetailNormalPrice] DECIMAL(29,9), [ProductRetailNormalCost] DECIMAL(29,9), [ProductRetailSpecialPrice] DECIMAL(29,9), [ProductRetailSpecialCost] DECIMAL(29,9), [ProductRetailSpecialModified] DATETIME, [ProductRetailSpecialID] UNIQUEIDENTIFIER, [ProductRetailDescriptionID] UNIQUEIDENTIFIER, [ProductRetailSpecialLock] BIT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [" & BULK_MERGE_MODIFIED_FLAG_FIELD & "] BIT NOT NULL)"

        Using scCommand As SqlCommand = New SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            scCommand.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Key-only variant used by BulkDelete. Both variants use the name #Source, so only one bulk
    ''' operation can be in progress on a connection at a time.
    ''' </summary>
    Protected Shared Sub CreateDeleteSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim strSQL As String = "CREATE TABLE [#Source] ([fldProductCode] VARCHAR(MAX), [fldProductRetailSpecialCompanyID] BIGINT)"

        Using scCommand As SqlCommand = New SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Called from Finally in both bulk methods. Without it the table lasts for the rest of the
    ''' session, and the next bulk call's CREATE TABLE on that connection would fail.
    ''' </summary>
    Protected Shared Sub DropSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Dim strSQL As String = "DROP TABLE [#Source]"

        Using scCommand As SqlCommand = New SqlCommand(strSQL, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT

            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Column names must equal those in #Source, because the bulk copy maps by name. Column
    ''' positions must match the indexes used in SetRowMerge. SqlBulkCopy does not use the DataTable
    ''' name; its destination is set separately.
    ''' </summary>
    Private Shared Function CreateBulkMergeTable() As DataTable
        Dim dtTable As New DataTable("ProductRetailSpecial")
        With dtTable.Columns
            .Add("fldProductCode", GetType(String))
            .Add("fldProductRetailSpecialCompanyID", GetType(Long))
            .Add("fldProductRetailSpecialStartDate", GetType(DateTime))
            .Add("fldProductRetailSpecialEndDate", GetType(DateTime))
            .Add("fldProductRetailSpecialPrice", GetType(Decimal))
            .Add("fldProductRetailSpecialDateDependent", GetType(Boolean))
            .Add("fldProductRetailSpecialActive", GetType(Boolean))
            .Add("fldProductRetailSpecialCost", GetType(Decimal))
            .Add("ProductRetailNormalPrice", GetType(Decimal))
            .Add("ProductRetailNormalCost", GetType(Decimal))
            .Add("ProductRetailSpecialPrice", GetType(Decimal))
            .Add("ProductRetailSpecialCost", GetType(Decimal))
            .Add("ProductRetailSpecialModified", GetType(DateTime))
            .Add("ProductRetailSpecialID", GetType(Guid))
            .Add("ProductRetailDescriptionID", GetType(Guid))
            .Add("ProductRetailSpecialLock", GetType(Boolean))
            ' Boolean column for the dirty flag, copied into the NOT NULL BIT column of #Source.
            .Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
        End With
        Return dtTable
    End Function

    ''' <summary>
    ''' Key columns only, matching CreateDeleteSourceTempTable and the positions written by
    ''' SetRowDelete.
    ''' </summary>
    Private Shared Function CreateBulkDeleteTable() As DataTable
        Dim dtTable As New DataTable("ProductRetailSpecial")
        With dtTable.Columns
            .Add("fldProductCode", GetType(String))
            .Add("fldProductRetailSpecialCompanyID", GetType(Long))
        End With
        Return dtTable
    End Function
#End Region

#Region "Shared Methods"
    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row, or Nothing when there are no rows;
    ''' callers convert the Object themselves.
    ''' </summary>
    Protected Shared Function LoadFromScalar(scCommand As SqlCommand) As Object
        Return scCommand.ExecuteScalar
    End Function

    ''' <summary>
    ''' Reads at most one row through the fixed-position constructor. An empty result returns
    ''' Nothing.
    ''' </summary>
    Protected Shared Function LoadFromCommand(scCommand As SqlCommand) As DbPcsProductRetailSpecial
        LoadFromCommand = Nothing

        Using drReader As SqlDataReader = scCommand.ExecuteReader
            Try
                If drReader.Read Then
                    LoadFromCommand = New DbPcsProductRetailSpecial(drReader)
                End If
            Finally
                drReader.Close()
            End Try
        End Using
    End Function


    ''' <summary>
    ''' Uses the position-based constructor, so the command must select columns in CreateSelect's
    ''' order. No rows gives an empty list.
    ''' </summary>
    Protected Shared Function LoadFromCommandList(scCommand As SqlCommand) As List(Of DbPcsProductRetailSpecial)
        LoadFromCommandList = New List(Of DbPcsProductRetailSpecial)

        Using drReader As SqlDataReader = scCommand.ExecuteReader
            Try
                Do While drReader.Read
                    LoadFromCommandList.Add(New DbPcsProductRetailSpecial(drReader))
                Loop
            Finally
                drReader.Close()
            End Try
        End Using
    End Function


    ''' <summary>
    ''' Binds objValue with an explicit SqlDbType instead of letting ADO.NET infer the type from the
    ''' .NET value. LoadByID uses it for its VarChar and BigInt keys.
    ''' </summary>
    Protected Shared Function CreateParam(strName As String, sdtType As SqlDbType, objValue As Object) As SqlParameter
        CreateParam = New SqlParameter(strName, sdtType)
        CreateParam.Value = objValue
    End Function


    Protected Shared Function CreateCount(astrWhere As String(), aspParams As SqlParameter(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strQuery As String

        strQuery = "SELECT COUNT(*)" & vbCrLf &
                   "FROM [ProductRetailSpecial]"

        ' Length is used as a Boolean, so a zero-length array counts as no filter, the same as
        ' Nothing.
        If Not astrWhere Is Nothing AndAlso astrWhere.Length Then strQuery &= vbCrLf & "WHERE (" & String.Join(")" & vbCrLf & "AND (", astrWhere) & ")"

        CreateCount = New SqlCommand(strQuery, scConnection, stTransaction)
        CreateCount.CommandTimeout = SQLTIMEOUT

        ' AddRange attaches the same SqlParameter objects. A parameter can belong to only one
        ' command's collection at a time, so a parameter array cannot be reused for a second
        ' command.
        If Not aspParams Is Nothing AndAlso aspParams.Length Then CreateCount.Parameters.AddRange(aspParams)
    End Function


    ''' <summary>
    ''' Convenience overload that passes -1, meaning no row limit.
    ''' </summary>
    Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), astrSort As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
    End Function


    ''' <summary>
    ''' An intLimit below 0 means no TOP. A limit of 0 adds TOP (0), which returns no rows, and 10
    ''' gives SELECT TOP (10). The column list order is the one the fixed-position constructor
    ''' reads.
    ''' </summary>
    Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), astrSort As String(), intLimit As Integer, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strQuery As String

        If intLimit < 0 Then
            strQuery = "SELECT "
        Else
            strQuery = "SELECT TOP (" & intLimit & ") "
        End If

        strQuery &= "[fldProductCode], [fldProductRetailSpecialCompanyID], [fldProductRetailSpecialStartDate], [fldProductRetailSpecialEndDate], [fldProductRetailSpecialPrice], [fldProductRetailSpecialDateDependent], [fldProductRetailSpecialActive], [fldProductRetailSpecialCost], [ProductRetailNormalPrice], [ProductRetailNormalCost], [ProductRetailSpecialPrice], [ProductRetailSpecialCost], [ProductRetailSpecialModified], [ProductRetailSpecialID], [ProductRetailDescriptionID], [ProductRetailSpecialLock]" & vbCrLf & _
                   "FROM [ProductRetailSpecial]"

        If Not astrWhere Is Nothing AndAlso astrWhere.Length Then strQuery &= vbCrLf & "WHERE (" & String.Join(")" & vbCrLf & "AND (", astrWhere) & ")"
        ' Sort strings are raw SQL joined with commas, for example {"[fldProductCode]",
        ' "[fldProductRetailSpecialStartDate] DESC"}.
        If Not astrSort Is Nothing AndAlso astrSort.Length Then strQuery &= vbCrLf & "ORDER BY " & String.Join(", ", astrSort)

        CreateSelect = New SqlCommand(strQuery, scConnection, stTransaction)
        CreateSelect.CommandTimeout = SQLTIMEOUT

        If Not aspParams Is Nothing AndAlso aspParams.Length Then CreateSelect.Parameters.AddRange(aspParams)
    End Function


    ''' <summary>
    ''' Parameters are added with a type but no value. SetParamsInsert later fills them by the
    ''' position each gets here.
    ''' </summary>
    Private Shared Function CreateInsert(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strQuery As String
        strQuery = "INSERT INTO [ProductRetailSpecial] ([fldProductCode], [fldProductRetailSpecialCompanyID], [fldProductRetailSpecialStartDate], [fldProductRetailSpecialEndDate], [fldProductRetailSpecialPrice], [fldProductRetailSpecialDateDependent], [fldProductRetailSpecialActive], [fldProductRetailSpecialCost], [ProductRetailNormalPrice], [ProductRetailNormalCost], [ProductRetailSpecialPrice], [ProductRetailSpecialCost], [ProductRetailSpecialModified], [ProductRetailSpecialID], [ProductRetailDescriptionID], [ProductRetailSpecialLock])" & vbCrLf & _
                   "VALUES (@fldProductCode, @fldProductRetailSpecialCompanyID, @fldProductRetailSpecialStartDate, @fldProductRetailSpecialEndDate, @fldProductRetailSpecialPrice, @fldProductRetailSpecialDateDependent, @fldProductRetailSpecialActive, @fldProductRetailSpecialCost, @ProductRetailNormalPrice, @ProductRetailNormalCost, @ProductRetailSpecialPrice, @ProductRetailSpecialCost, @ProductRetailSpecialModified, @ProductRetailSpecialID, @ProductRetailDescriptionID, @ProductRetailSpecialLock)"


        Dim scCommand As New SqlCommand(strQuery, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT}
        With scCommand.Parameters
            .Add("@fldProductCode", SqlDbType.VarChar)
            .Add("@fldProductRetailSpecialCompanyID", SqlDbType.BigInt)
            .Add("@fldProductRetailSpecialStartDate", SqlDbType.DateTime)
            .Add("@fldProductRetailSpecialEndDate", SqlDbType.DateTime)
            .Add("@fldProductRetailSpecialPrice", SqlDbType.SmallMoney)
            .Add("@fldProductRetailSpecialDateDependent", SqlDbType.Bit)
            .Add("@fldProductRetailSpecialActive", SqlDbType.Bit)
            .Add("@fldProductRetailSpecialCost", SqlDbType.SmallMoney)
            .Add("@ProductRetailNormalPrice", SqlDbType.Decimal)
            .Add("@ProductRetailNormalCost", SqlDbType.Decimal)
            .Add("@ProductRetailSpecialPrice", SqlDbType.Decimal)
            .Add("@ProductRetailSpecialCost", SqlDbType.Decimal)
            .Add("@ProductRetailSpecialModified", SqlDbType.DateTime)
            .Add("@ProductRetailSpecialID", SqlDbType.UniqueIdentifier)
            .Add("@ProductRetailDescriptionID", SqlDbType.UniqueIdentifier)
            .Add("@ProductRetailSpecialLock", SqlDbType.Bit)
        End With
        Return scCommand
    End Function

    ''' <summary>
    ''' The two key columns appear only in the WHERE clause, so this UPDATE never changes a row's
    ''' key. The parameter list still starts with the keys so its positions match SetParamsUpdate.
    ''' </summary>
    Private Shared Function CreateUpdate(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strQuery As String
        strQuery = "UPDATE [ProductRetailSpecial]" & vbCrLf & _
                   "SET [fldProductRetailSpecialStartDate] = @fldProductRetailSpecialStartDate, [fldProductRetailSpecialEndDate] = @fldProductRetailSpecialEndDate, [fldProductRetailSpecialPrice] = @fldProductRetailSpecialPrice, [fldProductRetailSpecialDateDependent] = @fldProductRetailSpecialDateDependent, [fldProductRetailSpecialActive] = @fldProductRetailSpecialActive, [fldProductRetailSpecialCost] = @fldProductRetailSpecialCost, [ProductRetailNormalPrice] = @ProductRetailNormalPrice, [ProductRetailNormalCost] = @ProductRetailNormalCost, [ProductRetailSpecialPrice] = @ProductRetailSpecialPrice, [ProductRetailSpecialCost] = @ProductRetailSpecialCost, [ProductRetailSpecialModified] = @ProductRetailSpecialModified, [ProductRetailSpecialID] = @ProductRetailSpecialID, [ProductRetailDescriptionID] = @ProductRetailDescriptionID, [ProductRetailSpecialLock] = @ProductRetailSpecialLock" & vbCrLf & _
                   "WHERE ([fldProductCode] = @fldProductCode) AND ([fldProductRetailSpecialCompanyID] = @fldProductRetailSpecialCompanyID)"


        Dim scCommand As New SqlCommand(strQuery, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT}
        With scCommand.Parameters
            .Add("@fldProductCode", SqlDbType.VarChar)
            .Add("@fldProductRetailSpecialCompanyID", SqlDbType.BigInt)
            .Add("@fldProductRetailSpecialStartDate", SqlDbType.DateTime)
            .Add("@fldProductRetailSpecialEndDate", SqlDbType.DateTime)
            .Add("@fldProductRetailSpecialPrice", SqlDbType.SmallMoney)
            .Add("@fldProductRetailSpecialDateDependent", SqlDbType.Bit)
            .Add("@fldProductRetailSpecialActive", SqlDbType.Bit)
            .Add("@fldProductRetailSpecialCost", SqlDbType.SmallMoney)
            .Add("@ProductRetailNormalPrice", SqlDbType.Decimal)
            .Add("@ProductRetailNormalCost", SqlDbType.Decimal)
            .Add("@ProductRetailSpecialPrice", SqlDbType.Decimal)
            .Add("@ProductRetailSpecialCost", SqlDbType.Decimal)
            .Add("@ProductRetailSpecialModified", SqlDbType.DateTime)
            .Add("@ProductRetailSpecialID", SqlDbType.UniqueIdentifier)
            .Add("@ProductRetailDescriptionID", SqlDbType.UniqueIdentifier)
            .Add("@ProductRetailSpecialLock", SqlDbType.Bit)
        End With
        Return scCommand
    End Function

    ''' <summary>
    ''' Key-only delete whose two parameters are filled by SetParamsDelete.
    ''' </summary>
    Private Shared Function CreateDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strQuery As String
        strQuery = "DELETE FROM [ProductRetailSpecial]" & vbCrLf & _
                   "WHERE ([fldProductCode] = @fldProductCode) AND ([fldProductRetailSpecialCompanyID] = @fldProductRetailSpecialCompanyID)"

        Dim scCommand As New SqlCommand(strQuery, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT}
        With scCommand.Parameters
            .Add("@fldProductCode", SqlDbType.VarChar)
            .Add("@fldProductRetailSpecialCompanyID", SqlDbType.BigInt)
        End With
        Return scCommand
    End Function
#End Region

#Region " Bulk SQL "

    ''' <summary>
    ''' Builds a single batch: declare a table variable, MERGE #Source into the table, capture each
    ''' action with OUTPUT, then select the captured rows back so ProcessMerge can count them. The
    ''' WHEN clauses depend on the three flags; the shown callers always pass blnInsert and
    ''' blnUpdate as True.
    ''' </summary>
    Private Shared Function CreateBulkMerge(blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, astrPartitionFields As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strQuery As String

        ' The ON clause treats two NULL keys as equal, so a NULL in both source and target still
        ' matches. It also applies COLLATE DATABASE_DEFAULT to the code on both sides, because
        ' #Source lives in tempdb and its column collation may differ from the target's.
        strQuery = "DECLARE @Output TABLE([__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbCrLf & _
                   "MERGE INTO [ProductRetailSpecial] AS d" & vbCrLf & _
                   "USING [#Source] AS s" & vbCrLf & _
                   "ON (((d.[fldProductCode] IS NOT NULL AND s.[fldProductCode] IS NOT NULL AND d.[fldProductCode] COLLATE DATABASE_DEFAULT = s.[fldProductCode] COLLATE DATABASE_DEFAULT) OR (d.[fldProductCode] IS NULL AND s.[fldProductCode] IS NULL))) AND (((d.[fldProductRetailSpecialCompanyID] IS NOT NULL AND s.[fldProductRetailSpecialCompanyID] IS NOT NULL AND d.[fldProductRetailSpecialCompanyID] = s.[fldProductRetailSpecialCompanyID]) OR (d.[fldProductRetailSpecialCompanyID] IS NULL AND s.[fldProductRetailSpecialCompanyID] IS NULL)))" & vbCrLf

        ' When partition fields are given, extra equality conditions on those columns are added to
        ' ON. BulkMerge passes Nothing, so its callers never take this branch.
        If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
            strQuery &= "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray) & ")" & vbCrLf
        End If

        If blnInsert Then
            strQuery &= "WHEN NOT MATCHED BY TARGET" & vbCrLf
            strQuery &= "    THEN INSERT ([fldProductCode], [fldProductRetailSpecialCompanyID], [fldProductRetailSpecialStartDate], [fldProductRetailSpecialEndDate], [fldProductRetailSpecialPrice], [fldProductRetailSpecialDateDependent], [fldProductRetailSpecialActive], [fldProductRetailSpecialCost], [ProductRetailNormalPrice], [ProductRetailNormalCost], [ProductRetailSpecialPrice], [ProductRetailSpecialCost], [ProductRetailSpecialModified], [ProductRetailSpecialID], [ProductRetailDescriptionID], [ProductRetailSpecialLock])" & vbCrLf
            strQuery &= "    VALUES (s.[fldProductCode], s.[fldProductRetailSpecialCompanyID], s.[fldProductRetailSpecialStartDate], s.[fldProductRetailSpecialEndDate], s.[fldProductRetailSpecialPrice], s.[fldProductRetailSpecialDateDependent], s.[fldProductRetailSpecialActive], s.[fldProductRetailSpecialCost], s.[ProductRetailNormalPrice], s.[ProductRetailNormalCost], s.[ProductRetailSpecialPrice], s.[ProductRetailSpecialCost], s.[ProductRetailSpecialModified], s.[ProductRetailSpecialID], s.[ProductRetailDescriptionID], s.[ProductRetailSpecialLock])" & vbCrLf
        End If

        If blnDelete Then
            If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
                ' With partition fields, NOT MATCHED BY SOURCE deletes only target rows whose
                ' partition columns equal the parameters named after those fields. Without them,
                ' any target row whose key is absent from #Source is deleted.
                strQuery &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray) & ")" & vbCrLf
            Else
                strQuery &= "WHEN NOT MATCHED BY SOURCE" & vbCrLf
            End If
            strQuery &= "    THEN DELETE" & vbCrLf
        End If

        ' Matched rows are updated only when their #Source flag is 1. The keys are left out of the
        ' SET list because they are what matched. A matched row with flag 0 produces no action and
        ' no OUTPUT row.
        If blnUpdate Then strQuery &= "WHEN MATCHED AND " & EscapeSqlName( BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbCrLf & _
                                      "    THEN UPDATE SET d.[fldProductRetailSpecialStartDate] = s.[fldProductRetailSpecialStartDate], d.[fldProductRetailSpecialEndDate] = s.[fldProductRetailSpecialEndDate], d.[fldProductRetailSpecialPrice] = s.[fldProductRetailSpecialPrice], d.[fldProductRetailSpecialDateDependent] = s.[fldProductRetailSpecialDateDependent], d.[fldProductRetailSpecialActive] = s.[fldProductRetailSpecialActive], d.[fldProductRetailSpecialCost] = s.[fldProductRetailSpecialCost], d.[ProductRetailNormalPrice] = s.[ProductRetailNormalPrice], d.[ProductRetailNormalCost] = s.[ProductRetailNormalCost], d.[ProductRetailSpecialPrice] = s.[ProductRetailSpecialPrice], d.[ProductRetailSpecialCost] = s.[ProductRetailSpecialCost], d.[ProductRetailSpecialModified] = s.[ProductRetailSpecialModified], d.[ProductRetailSpecialID] = s.[ProductRetailSpecialID], d.[ProductRetailDescriptionID] = s.[ProductRetailDescriptionID], d.[ProductRetailSpecialLock] = s.[ProductRetailSpecialLock]" & vbCrLf

        ' $action yields INSERT, UPDATE or DELETE for each affected row. A DELETE has no source
        ' row, so its s.[__RecordIndex__] is NULL.
        strQuery &= "OUTPUT $action, s.[__RecordIndex__] INTO @Output;" & vbCrLf
        ' Selecting from the table variable gives ExecuteReader a result set, which the MERGE with
        ' OUTPUT INTO does not return by itself.
        strQuery &= "SELECT * FROM @Output"

        Return New SqlCommand(strQuery, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT}
    End Function


    ''' <summary>
    ''' Deletes every table row whose key matches a #Source row, using the same NULL-safe,
    ''' collation-forced comparison as the MERGE.
    ''' </summary>
    Private Shared Function CreateBulkDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Dim strQuery As String

        strQuery = "DELETE d" & vbCrLf &
                   "FROM [ProductRetailSpecial] d" & vbCrLf &
                   "INNER JOIN [#Source] s ON (((d.[fldProductCode] IS NOT NULL AND s.[fldProductCode] IS NOT NULL AND d.[fldProductCode] COLLATE DATABASE_DEFAULT = s.[fldProductCode] COLLATE DATABASE_DEFAULT) OR (d.[fldProductCode] IS NULL AND s.[fldProductCode] IS NULL))) AND (((d.[fldProductRetailSpecialCompanyID] IS NOT NULL AND s.[fldProductRetailSpecialCompanyID] IS NOT NULL AND d.[fldProductRetailSpecialCompanyID] = s.[fldProductRetailSpecialCompanyID]) OR (d.[fldProductRetailSpecialCompanyID] IS NULL AND s.[fldProductRetailSpecialCompanyID] IS NULL)))"

        Return New SqlCommand(strQuery, scConnection, stTransaction) With {
            .CommandTimeout = SQLTIMEOUT
            }
    End Function

    ''' <summary>
    ''' Wraps a name in brackets and doubles any closing bracket, so a]b becomes [a]]b]. It is
    ''' applied to partition field names and to the merge flag column name.
    ''' </summary>
    Private Shared Function EscapeSqlName(strName As String) As String
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function
#End Region

#Region "non-SqlGen methods"
    ''' <summary>
    ''' The filter is literal SQL with no parameters. Rows come back unsorted through the same
    ''' position-based loader as LoadAll, and an empty result gives an empty list.
    ''' </summary>
    Public Shared Function LoadAllActive(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbPcsProductRetailSpecial)
        Using scCommand As SqlCommand = CreateSelect(New String() {"[fldProductRetailSpecialActive] = 1"}, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function
#End Region
End Class

' Maps rows of the ProductRetail SQL Server table, keyed by fldProductRetailCompanyID, to
' change-tracking objects, and runs single-row and set-based reads and writes for them. Each
' instance carries a new flag and a dirty flag. The parameterless constructor marks a record new,
' the reader constructors produce persisted clean records, and the property setters mark records
' dirty; Save uses these flags to choose between INSERT, UPDATE or nothing. Bulk operations create
' a #Source temp table on the caller's connection, stream rows into it with SqlBulkCopy, run one
' MERGE or joined DELETE against ProductRetail, and then drop the temp table in a Finally block.
' Every command uses the same open connection and optional transaction, and a session can hold
' only one #Source at a time, so bulk calls on one connection must not overlap.
Imports System.ComponentModel

Friend Class DbPcsProductRetail
  Implements INotifyPropertyChanged

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  ''' <summary>
  ''' CommandTimeout is measured in seconds, so every command built with this value may run for up
  ''' to 30000 seconds before the client abandons it.
  ''' </summary>
  Public Const SQLTIMEOUT As Integer = 30000
  ''' <summary>
  ''' Column name shared by the upload DataTable, the #Source table (whose CREATE TABLE spells it
  ''' out literally) and the MERGE's WHEN MATCHED test; renaming it means changing all three
  ''' together.
  ''' </summary>
  Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

  ''' <summary>
  ''' Key of the row: it is the WHERE value for UPDATE and DELETE and the column the MERGE and the
  ''' bulk DELETE match on.
  ''' </summary>
  Private m_lngfldProductRetailCompanyID As Long
  Private m_intfldProductRetailLevel As Integer
  ''' <summary>
  ''' Nullable fields represent SQL NULL as an empty value; the reader constructors, parameter
  ''' setters and row setters convert between that and DBNull.Value.
  ''' </summary>
  Private m_decProductRetailMargin As Nullable(Of Decimal)
  Private m_gProductRetailGroup As Nullable(Of Guid)

  ''' <summary>
  ''' Bracket-escaped column names in the same order as the SELECT list, which is also the fixed
  ''' order the positional reader constructor reads.
  ''' </summary>
  Public Shared ReadOnly EscapedSelectFields() As String = { _
    "[fldProductRetailCompanyID]", _
    "[fldProductRetailLevel]", _
    "[ProductRetailMargin]", _
    "[ProductRetailGroup]" _
  }

  Public Property fldProductRetailCompanyID() As Long
    Get
      Return m_lngfldProductRetailCompanyID
    End Get
    Set(ByVal Value As Long)
      ' Object.Equals compares the boxed values, so assigning the current value again raises no
      ' event; for the Nullable properties two empty values also count as equal.
      If Not Object.Equals(m_lngfldProductRetailCompanyID, Value) Then
        m_lngfldProductRetailCompanyID = Value
        RaisePropertyChanged("fldProductRetailCompanyID")
      End If
    End Set
  End Property

  Public Property fldProductRetailLevel() As Integer
    Get
      Return m_intfldProductRetailLevel
    End Get
    Set(ByVal Value As Integer)
      If Not Object.Equals(m_intfldProductRetailLevel, Value) Then
        m_intfldProductRetailLevel = Value
        ' Only a real change sets the dirty flag. That flag makes Save issue an UPDATE and is
        ' uploaded as __MODIFIED__ by the bulk merge.
        m_blnIsDirty = True
        RaisePropertyChanged("fldProductRetailLevel")
      End If
    End Set
  End Property

  Public Property ProductRetailMargin() As Nullable(Of Decimal)
    Get
      Return m_decProductRetailMargin
    End Get
    Set(ByVal Value As Nullable(Of Decimal))
      If Not Object.Equals(m_decProductRetailMargin, Value) Then
        m_decProductRetailMargin = Value
        m_blnIsDirty = True
        RaisePropertyChanged("ProductRetailMargin")
      End If
    End Set
  End Property

  Public Property ProductRetailGroup() As Nullable(Of Guid)
    Get
      Return m_gProductRetailGroup
    End Get
    Set(ByVal Value As Nullable(Of Guid))
      If Not Object.Equals(m_gProductRetailGroup, Value) Then
        m_gProductRetailGroup = Value
        m_blnIsDirty = True
        RaisePropertyChanged("ProductRetailGroup")
      End If
    End Set
  End Property

  ''' <summary>
  ''' m_blnIsNew selects INSERT over UPDATE in Save and lets Delete skip records that were never
  ''' written; m_blnIsDirty gates UPDATE in Save and decides which records bulk Save uploads. Both
  ''' start False, so records built from a reader count as persisted and clean.
  ''' </summary>
  Private m_blnIsNew As Boolean
  Private m_blnIsDirty As Boolean

#Region "Construction"

  ''' <summary>
  ''' A record built here is treated as absent from the table: the next Save inserts it even if no
  ''' property was set, and Delete sends nothing.
  ''' </summary>
  Public Sub New()
    m_blnIsNew = True
  End Sub

  ''' <summary>
  ''' Reads by fixed position, so the reader's columns must arrive in the order CreateSelect writes
  ''' them: key, level, margin, group. Columns 2 and 3 are checked with IsDBNull so that a SQL NULL
  ''' becomes an empty Nullable rather than a conversion error.
  ''' </summary>
  Protected Sub New(ByVal drReader As SqlClient.SqlDataReader)
    m_lngfldProductRetailCompanyID = drReader(0)
    m_intfldProductRetailLevel = drReader(1)
    m_decProductRetailMargin = If(drReader.IsDBNull(2), New Nullable(Of Decimal), CDec(drReader(2)))
    m_gProductRetailGroup = If(drReader.IsDBNull(3), New Nullable(Of Guid), CType(drReader(3), Guid))
  End Sub

  ''' <summary>
  ''' For readers whose column layout differs, such as a join. Each ordinal of -1 means the column
  ''' was not found, and the matching field keeps its default of 0 or Nothing. The new and dirty
  ''' flags stay False, as with the positional constructor.
  ''' </summary>
  Public Sub New(ByVal drReader As SqlClient.SqlDataReader, ByVal oOrdinals As Ordinals)
    If oOrdinals.FieldfldProductRetailCompanyID > -1 Then _
      m_lngfldProductRetailCompanyID = drReader(oOrdinals.FieldfldProductRetailCompanyID)
    If oOrdinals.FieldfldProductRetailLevel > -1 Then _
      m_intfldProductRetailLevel = drReader(oOrdinals.FieldfldProductRetailLevel)
    If oOrdinals.FieldProductRetailMargin > -1 Then _
      m_decProductRetailMargin = If(drReader.IsDBNull(oOrdinals.FieldProductRetailMargin), New Nullable(Of Decimal), CDec(drReader(oOrdinals.FieldProductRetailMargin)))
    If oOrdinals.FieldProductRetailGroup > -1 Then _
      m_gProductRetailGroup = If(drReader.IsDBNull(oOrdinals.FieldProductRetailGroup), New Nullable(Of Guid), CType(drReader(oOrdinals.FieldProductRetailGroup), Guid))
  End Sub

#End Region

  ''' <summary>
  ''' Called after the backing field is assigned, so handlers that read the property see the new
  ''' value.
  ''' </summary>
  Protected Sub RaisePropertyChanged(ByVal strPropertyName As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
  End Sub

  ''' <summary>
  ''' Fills parameters by index, so the order must match the Parameters.Add calls in CreateInsert:
  ''' key, level, margin, group. An empty Nullable is sent as DBNull.Value so that NULL is stored.
  ''' </summary>
  Protected Sub SetParamsInsert(ByVal scCommand As SqlClient.SqlCommand)
    scCommand.Parameters(0).Value = m_lngfldProductRetailCompanyID
    scCommand.Parameters(1).Value = m_intfldProductRetailLevel
    scCommand.Parameters(2).Value = If(m_decProductRetailMargin.HasValue, m_decProductRetailMargin.Value, DBNull.Value)
    scCommand.Parameters(3).Value = If(m_gProductRetailGroup.HasValue, m_gProductRetailGroup.Value, DBNull.Value)
  End Sub

  ''' <summary>
  ''' Index order matches CreateUpdate. Parameters bind to the SQL by name, so index 0 can hold the
  ''' WHERE key even though it appears last in the statement text.
  ''' </summary>
  Protected Sub SetParamsUpdate(ByVal scCommand As SqlClient.SqlCommand)
    scCommand.Parameters(0).Value = m_lngfldProductRetailCompanyID
    scCommand.Parameters(1).Value = m_intfldProductRetailLevel
    scCommand.Parameters(2).Value = If(m_decProductRetailMargin.HasValue, m_decProductRetailMargin.Value, DBNull.Value)
    scCommand.Parameters(3).Value = If(m_gProductRetailGroup.HasValue, m_gProductRetailGroup.Value, DBNull.Value)
  End Sub

  ''' <summary>
  ''' Only the key is set because CreateDelete filters on that column alone.
  ''' </summary>
  Protected Sub SetParamsDelete(ByVal scCommand As SqlClient.SqlCommand)
    scCommand.Parameters(0).Value = m_lngfldProductRetailCompanyID
  End Sub

  ''' <summary>
  ''' Writes by column index in the layout of CreateBulkMergeTable. Index 4 carries the dirty flag
  ''' into #Source.__MODIFIED__, which decides whether the MERGE updates a matched row.
  ''' </summary>
  Protected Sub SetRowMerge(ByVal drRow As DataRow)
    drRow(0) = m_lngfldProductRetailCompanyID
    drRow(1) = m_intfldProductRetailLevel
    drRow(2) = If(m_decProductRetailMargin.HasValue, m_decProductRetailMargin.Value, DBNull.Value)
    drRow(3) = If(m_gProductRetailGroup.HasValue, m_gProductRetailGroup.Value, DBNull.Value)
    drRow(4) = m_blnIsDirty
  End Sub

  Protected Sub SetRowDelete(ByVal drRow As DataRow)
    drRow(0) = m_lngfldProductRetailCompanyID
  End Sub

#Region "Load"

  ''' <summary>
  ''' ExecuteScalar returns an Object that is converted to Integer on return; with no WHERE,
  ''' COUNT(*) counts every row in ProductRetail.
  ''' </summary>
  Public Shared Function GetCount(ByVal scConnection As SqlClient.SqlConnection, _
                                  Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) As Integer
    Using cmdCommand As SqlClient.SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
      Return LoadFromScalar(cmdCommand)
    End Using
  End Function

  Public Shared Function LoadAll(ByVal scConnection As SqlClient.SqlConnection, _
                                 Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) As List(Of DbPcsProductRetail)
    Using cmdCommand As SqlClient.SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
      Return LoadFromCommandList(cmdCommand)
    End Using
  End Function

  ''' <summary>
  ''' Returns Nothing when no row has this key; the key travels as a BigInt parameter rather than
  ''' inside the SQL text.
  ''' </summary>
  Public Shared Function LoadByID(ByVal lngfldProductRetailCompanyID As Long, _
                                  ByVal scConnection As SqlClient.SqlConnection, _
                                  Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) As DbPcsProductRetail
    Using cmdCommand As SqlClient.SqlCommand = CreateSelect(New String() _
      { _
        "[fldProductRetailCompanyID] = @fldProductRetailCompanyID" _
      }, _
    New SqlClient.SqlParameter() _
      { _
        CreateParam("@fldProductRetailCompanyID", SqlDbType.BigInt, lngfldProductRetailCompanyID) _
      }, Nothing, scConnection, stTransaction)
      Return LoadFromCommand(cmdCommand)
    End Using
  End Function

#End Region

#Region "Save / Delete"

  ''' <summary>
  ''' A new record is inserted, a persisted dirty record is updated, and a persisted clean record
  ''' costs no round trip. The flags are cleared only after ExecuteNonQuery returns, so a command
  ''' that throws leaves them set and the save can be retried.
  ''' </summary>
  Public Sub Save(ByVal scConnection As SqlClient.SqlConnection, _
                  Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing)
    If m_blnIsNew Then
      Using cmdCommand As SqlClient.SqlCommand = CreateInsert(scConnection, stTransaction)
        SetParamsInsert(cmdCommand)
        cmdCommand.ExecuteNonQuery()
        m_blnIsNew = False
        m_blnIsDirty = False
      End Using
    ElseIf m_blnIsDirty Then
      Using cmdCommand As SqlClient.SqlCommand = CreateUpdate(scConnection, stTransaction)
        SetParamsUpdate(cmdCommand)
        cmdCommand.ExecuteNonQuery()
        m_blnIsNew = False
        m_blnIsDirty = False
      End Using
    End If
  End Sub

  ''' <summary>
  ''' A new record has no row yet, so no DELETE is sent. Otherwise the row with this key is deleted,
  ''' and if no such row exists the command simply affects nothing.
  ''' </summary>
  Public Sub Delete(ByVal scConnection As SqlClient.SqlConnection, _
                    Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing)
    If Not m_blnIsNew Then
      Using cmdCommand As SqlClient.SqlCommand = CreateDelete(scConnection, stTransaction)
        SetParamsDelete(cmdCommand)
        cmdCommand.ExecuteNonQuery()
      End Using
    End If
  End Sub

#End Region

#Region "Bulk"

  ''' <summary>
  ''' Tallies of MERGE output rows by action. Total is computed once in the constructor, so later
  ''' assignments to Inserted, Updated or Deleted do not change it; a default Changes has all four
  ''' fields at zero.
  ''' </summary>
  Public Structure Changes
    Public Total, Inserted, Updated, Deleted As Integer

    Public Sub New(ByVal intInserted As Integer, ByVal intUpdated As Integer, ByVal intDeleted As Integer)
      Total = intInserted + intUpdated + intDeleted
      Inserted = intInserted
      Updated = intUpdated
      Deleted = intDeleted
    End Sub
  End Structure

  ''' <summary>
  ''' Uploads only new or dirty records, then merges with insert and update but no delete. Example:
  ''' given one new, one dirty and one clean record, two are uploaded. The new one has no match and
  ''' is inserted, and the dirty one matches with __MODIFIED__ = 1 and is updated, giving Changes(1,
  ''' 1, 0) with Total 2. An empty or all-clean list returns all zeros.
  ''' </summary>
  Public Shared Function Save(ByVal lstRecords As List(Of DbPcsProductRetail), _
                              ByVal scConnection As SqlClient.SqlConnection, _
                              Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) As Changes

    Dim lstAffected As LinkedList(Of DbPcsProductRetail) = New LinkedList(Of DbPcsProductRetail)

    For Each dbResult As DbPcsProductRetail In lstRecords
      If dbResult.m_blnIsNew OrElse dbResult.m_blnIsDirty Then
        lstAffected.AddLast(dbResult)
      End If
    Next

    Return BulkMerge(lstAffected.ToArray, True, True, False, scConnection, stTransaction)

  End Function

  ''' <summary>
  ''' Uploads every record and also deletes table rows that have no match in the list, across the
  ''' whole table because no partition fields are passed. Example: the table holds keys 1, 2 and 3,
  ''' and the list holds 2 (dirty) and 4 (new). Key 4 is inserted, 2 is updated, and 1 and 3 are
  ''' deleted, giving Changes(1, 1, 2). An empty list deletes every row in ProductRetail.
  ''' </summary>
  Public Shared Function Sync(ByVal lstRecords As List(Of DbPcsProductRetail), _
                              ByVal scConnection As SqlClient.SqlConnection, _
                              Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) As Changes

    Return BulkMerge(lstRecords.ToArray, True, True, True, scConnection, stTransaction)

  End Function

  ''' <summary>
  ''' Returns the row count reported by the joined DELETE; records whose key is not in the table add
  ''' nothing to it. The records' flags are left unchanged.
  ''' </summary>
  Public Shared Function Delete(ByVal lstRecords As List(Of DbPcsProductRetail), _
                                ByVal scConnection As SqlClient.SqlConnection, _
                                Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing) As Integer

    Return BulkDelete(lstRecords.ToArray, scConnection, stTransaction)

  End Function

  ''' <summary>
  ''' The temp table is created before the Try, so if creation fails nothing is dropped. Once the
  ''' table exists, the Finally drops it even when the upload or the merge throws, which lets the
  ''' next CREATE TABLE [#Source] on this session succeed. The flags are reset only after a
  ''' successful merge, for every record passed in, including clean ones that Sync uploaded but did
  ''' not update.
  ''' </summary>
  Private Shared Function BulkMerge(ByVal atRecords As DbPcsProductRetail(), ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, _
                                    ByVal blnDelete As Boolean, ByVal scConnection As SqlClient.SqlConnection, _
                                    ByVal stTransaction As SqlClient.SqlTransaction) As Changes

    CreateMergeSourceTempTable(scConnection, stTransaction)

    Dim cChanges As Changes

    Try
      UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)
      Using cmdBulkMerge As SqlClient.SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
        cChanges = ProcessMerge(atRecords, cmdBulkMerge, scConnection, stTransaction)
      End Using
    Finally
      DropSourceTempTable(scConnection, stTransaction)
    End Try

    For Each dbResult As DbPcsProductRetail In atRecords
      dbResult.m_blnIsNew = False
      dbResult.m_blnIsDirty = False
    Next

    Return cChanges

  End Function

  ''' <summary>
  ''' Follows the same create, upload, execute and drop order as BulkMerge, but #Source holds only
  ''' keys.
  ''' </summary>
  Private Shared Function BulkDelete(ByVal atRecords As DbPcsProductRetail(), ByVal scConnection As SqlClient.SqlConnection, _
                                     ByVal stTransaction As SqlClient.SqlTransaction) As Integer

    CreateDeleteSourceTempTable(scConnection, stTransaction)

    Try
      Using dtSource As DataTable = CreateBulkDeleteTable()
        For Each dbResult As DbPcsProductRetail In atRecords
          Dim drRow As DataRow = dtSource.NewRow
          dbResult.SetRowDelete(drRow)
          dtSource.Rows.Add(drRow)
        Next

        Using bcBulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(scConnection, SqlClient.SqlBulkCopyOptions.Default, stTransaction)
          ' The leading # makes SqlBulkCopy target the session's temporary table, which is visible
          ' here because the same connection created it.
          bcBulkCopy.DestinationTableName = "#Source"
          ' Maps each DataTable column to the #Source column of the same name, so the upload does
          ' not depend on column order in either table.
          For Each dcColumn As DataColumn In dtSource.Columns
            bcBulkCopy.ColumnMappings.Add(New SqlClient.SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
          Next
          bcBulkCopy.WriteToServer(dtSource)
        End Using
      End Using

      Using cmdBulkDelete As SqlClient.SqlCommand = CreateBulkDelete(scConnection, stTransaction)
        Return cmdBulkDelete.ExecuteNonQuery
      End Using
    Finally
      DropSourceTempTable(scConnection, stTransaction)
    End Try

  End Function

#Region "Object"
  ''' <summary>
  ''' Column positions are looked up by name once per reader, for use with the ordinal-based
  ''' constructor; a position of -1 means the reader has no such column.
  ''' </summary>
  Public NotInheritable Class Ordinals
    Public FieldfldProductRetailCompanyID As Integer
    Public FieldfldProductRetailLevel As Integer
    Public FieldProductRetailMargin As Integer
    Public FieldProductRetailGroup As Integer

    ''' <summary>
    ''' Reader names are lowercased before the lookup, so matching ignores their case.
    ''' strFieldPrefix is appended as given, so it must itself be lowercase to match. Example: the
    ''' prefix "r_" finds a column named R_FldProductRetailLevel. IndexOf returns the first match,
    ''' so when names repeat, the earliest column wins.
    ''' </summary>
    Public Sub New(ByVal drReader As SqlClient.SqlDataReader, Optional ByVal strFieldPrefix As String = Nothing)
      Dim lstFields As New List(Of String)

      For i As Integer = 0 To drReader.FieldCount - 1
        lstFields.Add(drReader.GetName(i).ToLower)
      Next

      FieldfldProductRetailCompanyID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "fldproductretailcompanyid"))
      FieldfldProductRetailLevel = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "fldproductretaillevel"))
      FieldProductRetailMargin = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "productretailmargin"))
      FieldProductRetailGroup = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "productretailgroup"))
    End Sub
  End Class
#End Region

#Region "Bulk Methods"
  ''' <summary>
  ''' Column names and order must agree with the indexes in SetRowMerge and with the #Source
  ''' definition. __RecordIndex__ is absent because the temp table fills it as an identity column.
  ''' </summary>
  Private Shared Function CreateBulkMergeTable() As DataTable
    Dim dtTable As DataTable = New DataTable("ProductRetail")
    dtTable.Columns.Add("fldProductRetailCompanyID", GetType(Long))
    dtTable.Columns.Add("fldProductRetailLevel", GetType(Integer))
    dtTable.Columns.Add("ProductRetailMargin", GetType(Decimal))
    dtTable.Columns.Add("ProductRetailGroup", GetType(Guid))
    dtTable.Columns.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
    Return dtTable
  End Function

  ''' <summary>
  ''' Key-only layout that matches CreateDeleteSourceTempTable and SetRowDelete.
  ''' </summary>
  Private Shared Function CreateBulkDeleteTable() As DataTable
    Dim dtTable As DataTable = New DataTable("ProductRetail")
    dtTable.Columns.Add("fldProductRetailCompanyID", GetType(Long))
    Return dtTable
  End Function
#End Region

#Region "Low Level"

#Region "Load"

  ''' <summary>
  ''' Returns the first column of the first row as an untyped Object; callers convert it.
  ''' </summary>
  Protected Shared Function LoadFromScalar(ByVal scCommand As SqlClient.SqlCommand) As Object
    Return scCommand.ExecuteScalar
  End Function

  ''' <summary>
  ''' Only the first row is turned into a record and any further rows are ignored; with no rows the
  ''' result is Nothing.
  ''' </summary>
  Protected Shared Function LoadFromCommand(ByVal scCommand As SqlClient.SqlCommand) As DbPcsProductRetail
    Dim dbResult As DbPcsProductRetail = Nothing

    Using drReader As SqlClient.SqlDataReader = scCommand.ExecuteReader
      Try
        If drReader.Read Then _
          dbResult = New DbPcsProductRetail(drReader)
      Finally
        drReader.Close()
      End Try
    End Using

    Return dbResult
  End Function

  ''' <summary>
  ''' Builds one record per row with the positional constructor; an empty result set gives an empty
  ''' list, never Nothing.
  ''' </summary>
  Protected Shared Function LoadFromCommandList(ByVal scCommand As SqlClient.SqlCommand) As List(Of DbPcsProductRetail)
    Dim lstResults As List(Of DbPcsProductRetail) = New List(Of DbPcsProductRetail)

    Using drReader As SqlClient.SqlDataReader = scCommand.ExecuteReader
      Try
        While drReader.Read
          lstResults.Add(New DbPcsProductRetail(drReader))
        End While
      Finally
        drReader.Close()
      End Try
    End Using

    Return lstResults
  End Function

#End Region

#Region "Create"

  ''' <summary>
  ''' Sets the SqlDbType explicitly rather than letting it be inferred from objValue.
  ''' </summary>
  Protected Shared Function CreateParam(ByVal strName As String, ByVal sdtType As SqlDbType, ByVal objValue As Object) As SqlClient.SqlParameter
    Return New SqlClient.SqlParameter(strName, sdtType) With {.Value = objValue}
  End Function

  Protected Shared Function CreateCount(ByVal astrWhere() As String, ByVal aspParams() As SqlClient.SqlParameter, _
                                        ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
    Dim strSQL As String = "SELECT COUNT(*)" & vbCrLf & _
                           "FROM [ProductRetail]"

    If Not astrWhere Is Nothing Then
      If astrWhere.Length > 0 Then
        strSQL &= vbCrLf & "WHERE (" & String.Join(")" & vbCrLf & "AND (", astrWhere) & ")"
      End If
    End If

    Dim cmdCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}

    If Not aspParams Is Nothing Then
      If aspParams.Length > 0 Then
        cmdCommand.Parameters.AddRange(aspParams)
      End If
    End If

    Return cmdCommand
  End Function

  Protected Shared Function CreateSelect(ByVal astrWhere() As String, ByVal aspParams() As SqlClient.SqlParameter, _
                                         ByVal astrSort() As String, ByVal scConnection As SqlClient.SqlConnection, _
                                         ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
    ' A limit of -1 means no TOP clause.
    Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
  End Function

  ''' <summary>
  ''' A negative intLimit omits TOP; 0 yields TOP (0), which returns no rows; 5 yields SELECT TOP
  ''' (5). The column list order is what the positional constructor reads, so adding a column means
  ''' updating both. Sort entries are joined with commas in the order given.
  ''' </summary>
  Protected Shared Function CreateSelect(ByVal astrWhere() As String, ByVal aspParams() As SqlClient.SqlParameter, _
                                         ByVal astrSort() As String, ByVal intLimit As Integer, _
                                         ByVal scConnection As SqlClient.SqlConnection, _
                                         ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
    Dim strSQL As String

    If intLimit < 0 Then strSQL = "SELECT " Else strSQL = "SELECT TOP (" & intLimit & ") "

    strSQL &= "[fldProductRetailCompanyID], [fldProductRetailLevel], [ProductRetailMargin], [ProductRetailGroup]" & vbCrLf & _
              "FROM [ProductRetail]"

    If Not astrWhere Is Nothing Then
      If astrWhere.Length > 0 Then
        strSQL &= vbCrLf & "WHERE (" & String.Join(")" & vbCrLf & "AND (", astrWhere) & ")"
      End If
    End If

    If Not astrSort Is Nothing Then
      If astrSort.Length > 0 Then
        strSQL &= vbCrLf & "ORDER BY " & String.Join(", ", astrSort)
      End If
    End If

    Dim cmdCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}

    If Not aspParams Is Nothing Then
      If aspParams.Length > 0 Then
        cmdCommand.Parameters.AddRange(aspParams)
      End If
    End If

    Return cmdCommand
  End Function

  ''' <summary>
  ''' The order of the Parameters.Add calls defines the indexes SetParamsInsert writes to.
  ''' </summary>
  Private Shared Function CreateInsert(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
    Dim strSQL As String = "INSERT INTO [ProductRetail] ([fldProductRetailCompanyID], [fldProductRetailLevel], [ProductRetailMargin], [ProductRetailGroup])" & vbCrLf & _
                           "VALUES (@fldProductRetailCompanyID, @fldProductRetailLevel, @ProductRetailMargin, @ProductRetailGroup)"
    Dim cmdCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    cmdCommand.Parameters.Add("@fldProductRetailCompanyID", SqlDbType.BigInt)
    cmdCommand.Parameters.Add("@fldProductRetailLevel", SqlDbType.Int)
    cmdCommand.Parameters.Add("@ProductRetailMargin", SqlDbType.Decimal)
    cmdCommand.Parameters.Add("@ProductRetailGroup", SqlDbType.UniqueIdentifier)
    Return cmdCommand
  End Function

  ''' <summary>
  ''' The key appears only in the WHERE clause, so an update never changes which row the record maps
  ''' to.
  ''' </summary>
  Private Shared Function CreateUpdate(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
    Dim strSQL As String = "UPDATE [ProductRetail]" & vbCrLf & _
                           "SET [fldProductRetailLevel] = @fldProductRetailLevel, [ProductRetailMargin] = @ProductRetailMargin, [ProductRetailGroup] = @ProductRetailGroup" & vbCrLf & _
                           "WHERE ([fldProductRetailCompanyID] = @fldProductRetailCompanyID)"
    Dim cmdCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    cmdCommand.Parameters.Add("@fldProductRetailCompanyID", SqlDbType.BigInt)
    cmdCommand.Parameters.Add("@fldProductRetailLevel", SqlDbType.Int)
    cmdCommand.Parameters.Add("@ProductRetailMargin", SqlDbType.Decimal)
    cmdCommand.Parameters.Add("@ProductRetailGroup", SqlDbType.UniqueIdentifier)
    Return cmdCommand
  End Function

  Private Shared Function CreateDelete(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
    Dim strSQL As String = "DELETE FROM [ProductRetail]" & vbCrLf & _
                           "WHERE [fldProductRetailCompanyID] = @fldProductRetailCompanyID"
    Dim cmdCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    cmdCommand.Parameters.Add("@fldProductRetailCompanyID", SqlDbType.BigInt)
    Return cmdCommand
  End Function

  Private Shared Function CreateBulkMerge(ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, _
                                          ByVal blnDelete As Boolean, ByVal astrPartitionFields() As String, _
                                          ByVal scConnection As SqlClient.SqlConnection, _
                                          ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand

    ' @Output collects one row per affected target row: the MERGE action text and the source row's
    ' __RecordIndex__, which the identity column assigns during the upload. The final SELECT
    ' returns those rows for ProcessMerge to count.
    Dim strSQL As String = "DECLARE @Output TABLE([__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbCrLf & _
                           "MERGE INTO [ProductRetail] AS d" & vbCrLf & _
                           "USING [#Source] AS s" & vbCrLf & _
                           "ON (((d.[fldProductRetailCompanyID] IS NOT NULL AND s.[fldProductRetailCompanyID] IS NOT NULL AND d.[fldProductRetailCompanyID] = s.[fldProductRetailCompanyID]) OR (d.[fldProductRetailCompanyID] IS NULL AND s.[fldProductRetailCompanyID] IS NULL)))" & vbCrLf

    ' Partition fields narrow the match to rows whose named columns are also equal, with each name
    ' escaped by EscapeSqlName. Every caller in this class passes Nothing.
    If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
      strSQL &= "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray) & ")" & vbCrLf
    End If

    ' A source row whose key has no match in the table becomes a new table row.
    If blnInsert Then
      strSQL &= "WHEN NOT MATCHED BY TARGET" & vbCrLf
      strSQL &= "    THEN INSERT ([fldProductRetailCompanyID], [fldProductRetailLevel], [ProductRetailMargin], [ProductRetailGroup])" & vbCrLf
      strSQL &= "    VALUES (s.[fldProductRetailCompanyID], s.[fldProductRetailLevel], s.[ProductRetailMargin], s.[ProductRetailGroup])" & vbCrLf
    End If

    ' With partition fields, deletion of unmatched table rows is limited to rows whose partition
    ' columns equal a parameter named @ plus the field name. Without them, any table row missing
    ' from #Source is deleted.
    If blnDelete Then
      If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
        strSQL &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray) & ")" & vbCrLf
      Else
        strSQL &= "WHEN NOT MATCHED BY SOURCE" & vbCrLf
      End If
      strSQL &= "    THEN DELETE" & vbCrLf
    End If

    ' A matched row is updated only when its uploaded __MODIFIED__ bit is 1, so clean records sent
    ' by Sync match but produce neither an UPDATE nor an output row. The key is not in the SET
    ' list because it is the match column.
    If blnUpdate Then
      strSQL &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbCrLf
      strSQL &= "    THEN UPDATE SET d.[fldProductRetailLevel] = s.[fldProductRetailLevel], d.[ProductRetailMargin] = s.[ProductRetailMargin], d.[ProductRetailGroup] = s.[ProductRetailGroup]" & vbCrLf
    End If

    ' For a DELETE there is no source row, so s.[__RecordIndex__] is NULL in those output rows.
    strSQL &= "OUTPUT $action, s.[__RecordIndex__] INTO @Output;" & vbCrLf
    strSQL &= "SELECT * FROM @Output"

    Return New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}

  End Function

  ''' <summary>
  ''' The inner join on the key deletes every table row whose key appears in #Source; the NULL
  ''' branch of the ON clause pairs NULL keys with each other.
  ''' </summary>
  Private Shared Function CreateBulkDelete(ByVal scConnection As SqlClient.SqlConnection, _
                                           ByVal stTransaction As SqlClient.SqlTransaction) As SqlClient.SqlCommand
    Dim strSQL As String = "DELETE d" & vbCrLf & _
                           "FROM [ProductRetail] d" & vbCrLf & _
                           "INNER JOIN [#Source] s ON (((d.[fldProductRetailCompanyID] IS NOT NULL AND s.[fldProductRetailCompanyID] IS NOT NULL AND d.[fldProductRetailCompanyID] = s.[fldProductRetailCompanyID]) OR (d.[fldProductRetailCompanyID] IS NULL AND s.[fldProductRetailCompanyID] IS NULL)))"
    Return New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
  End Function

#End Region

  ''' <summary>
  ''' Wraps a name in brackets and doubles any closing bracket inside it, so a]b becomes [a]]b].
  ''' </summary>
  Private Shared Function EscapeSqlName(ByVal strName As String) As String
    Return "[" & strName.Replace("]", "]]") & "]"
  End Function

#End Region

#Region "Utility"
  ''' <summary>
  ''' Created on the caller's connection and transaction. A # table lives for the session, so
  ''' creating it while an earlier #Source still exists fails. __RecordIndex__ counts up from 0 as
  ''' rows are inserted, and __MODIFIED__ must be supplied for every row because it is NOT NULL.
  ''' </summary>
  Protected Shared Sub CreateMergeSourceTempTable(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction)
    Dim strSQL As String = "CREATE TABLE [#Source] ([fldProductRetailCompanyID] BIGINT, [fldProductRetailLevel] INT, [ProductRetailMargin] DECIMAL(29,9), [ProductRetailGroup] UNIQUEIDENTIFIER, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
    Using cmdBulkMerge As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
      cmdBulkMerge.ExecuteNonQuery()
    End Using
  End Sub

  ''' <summary>
  ''' Key-only temp table for BulkDelete; DropSourceTempTable removes it just as it removes the
  ''' merge table.
  ''' </summary>
  Protected Shared Sub CreateDeleteSourceTempTable(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction)
    Dim strSQL As String = "CREATE TABLE [#Source] ([fldProductRetailCompanyID] BIGINT)"
    Using cmdBulkMerge As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
      cmdBulkMerge.ExecuteNonQuery()
    End Using
  End Sub

  ''' <summary>
  ''' Runs after each bulk operation so that the next one can create #Source again on the same
  ''' session.
  ''' </summary>
  Protected Shared Sub DropSourceTempTable(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction)
    Dim strSQL As String = "DROP TABLE [#Source]"

    Using cmdBulkMerge As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
      cmdBulkMerge.ExecuteNonQuery()
    End Using
  End Sub

  Private Shared Function ProcessMerge(ByVal atRecords As DbPcsProductRetail(), ByVal scMerge As SqlClient.SqlCommand, _
                                       ByVal scConnection As SqlClient.SqlConnection, _
                                       ByVal stTransaction As SqlClient.SqlTransaction) As Changes

    Dim intInsertAffected, intUpdateAffected, intDeleteAffected As Integer

    Using srMerge As SqlClient.SqlDataReader = scMerge.ExecuteReader
      Try
        While srMerge.Read
          Select Case CStr(srMerge(0)).ToLower
            Case "insert" : intInsertAffected += 1
            Case "update" : intUpdateAffected += 1
            Case "delete" : intDeleteAffected += 1
          End Select
        End While
      Finally
        srMerge.Close()
      End Try
    End Using

    Return New Changes(intInsertAffected, intUpdateAffected, intDeleteAffected)

  End Function

  ''' <summary>
  ''' Copies every record in atRecords into #Source regardless of its flags; any filtering by new or
  ''' dirty happens in the caller before this point.
  ''' </summary>
  Private Shared Sub UploadMergeRecordsToTemp(ByVal atRecords As DbPcsProductRetail(), ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction)
    Using dtSource As DataTable = CreateBulkMergeTable()
      For Each dbResult As DbPcsProductRetail In atRecords
        Dim drRow As DataRow = dtSource.NewRow
        dbResult.SetRowMerge(drRow)
        dtSource.Rows.Add(drRow)
      Next

      Using bcBulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(scConnection, SqlClient.SqlBulkCopyOptions.Default, stTransaction)
        bcBulkCopy.DestinationTableName = "#Source"
        For Each dcColumn As DataColumn In dtSource.Columns
          bcBulkCopy.ColumnMappings.Add(New SqlClient.SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
        Next
        bcBulkCopy.WriteToServer(dtSource)
      End Using
    End Using
  End Sub

#End Region

#End Region

#Region "Async Operations"

  ''' <summary>
  ''' Builds the same unfiltered COUNT(*) as GetCount and awaits the scalar.
  ''' </summary>
  Public Shared Async Function GetCountAsync( _
      ByVal scConnection As SqlClient.SqlConnection, _
      Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing _
    ) As Task(Of Integer)

    Using cmdCommand As SqlClient.SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
      Return Await LoadFromScalarAsync(cmdCommand)
    End Using

  End Function

  ''' <summary>
  ''' Same unfiltered, unsorted SELECT as LoadAll, read asynchronously.
  ''' </summary>
  Public Shared Async Function LoadAllAsync( _
      ByVal scConnection As SqlClient.SqlConnection, _
      Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing _
    ) As Task(Of List(Of DbPcsProductRetail))

    Using cmdCommand As SqlClient.SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
      Return Await LoadFromCommandListAsync(cmdCommand)
    End Using

  End Function

  ''' <summary>
  ''' Same key lookup as LoadByID; the result is Nothing when no row matches.
  ''' </summary>
  Public Shared Async Function LoadByIDAsync( _
      ByVal lngfldProductRetailCompanyID As Long, _
      ByVal scConnection As SqlClient.SqlConnection, _
      Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing _
    ) As Task(Of DbPcsProductRetail)

    Using cmdCommand As SqlClient.SqlCommand = CreateSelect(New String() {"[fldProductRetailCompanyID] = @fldProductRetailCompanyID"}, _
                                                            New SqlClient.SqlParameter() {CreateParam("@fldProductRetailCompanyID", SqlDbType.BigInt, lngfldProductRetailCompanyID)}, _
                                                            Nothing, scConnection, stTransaction)
      Return Await LoadFromCommandAsync(cmdCommand)
    End Using

  End Function

  ''' <summary>
  ''' Uses the same flag logic as Save; the flags are cleared only after the awaited command
  ''' completes without throwing.
  ''' </summary>
  Public Async Function SaveAsync( _
      ByVal scConnection As SqlClient.SqlConnection, _
      Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing _
    ) As Task

    If m_blnIsNew Then
      Using cmdCommand As SqlClient.SqlCommand = CreateInsert(scConnection, stTransaction)
        SetParamsInsert(cmdCommand)
        Await cmdCommand.ExecuteNonQueryAsync
        m_blnIsNew = False
        m_blnIsDirty = False
      End Using
    ElseIf m_blnIsDirty Then
      Using cmdCommand As SqlClient.SqlCommand = CreateUpdate(scConnection, stTransaction)
        SetParamsUpdate(cmdCommand)
        Await cmdCommand.ExecuteNonQueryAsync
        m_blnIsNew = False
        m_blnIsDirty = False
      End Using
    End If

  End Function

  ''' <summary>
  ''' Like Delete, sends nothing for a record that was never saved.
  ''' </summary>
  Public Async Function DeleteAsync( _
      ByVal scConnection As SqlClient.SqlConnection, _
      Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing _
    ) As Task

    If Not m_blnIsNew Then
      Using cmdCommand As SqlClient.SqlCommand = CreateDelete(scConnection, stTransaction)
        SetParamsDelete(cmdCommand)
        Await cmdCommand.ExecuteNonQueryAsync
      End Using
    End If

  End Function

  ''' <summary>
  ''' Uses the same filtering as bulk Save, so only new or dirty records reach the merge.
  ''' </summary>
  Public Shared Async Function SaveAsync( _
      ByVal lstRecords As List(Of DbPcsProductRetail), _
      ByVal scConnection As SqlClient.SqlConnection, _
      Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing _
    ) As Task(Of Changes)

    Dim lstAffected As LinkedList(Of DbPcsProductRetail) = New LinkedList(Of DbPcsProductRetail)

    For Each dbResult As DbPcsProductRetail In lstRecords
      If dbResult.m_blnIsNew OrElse dbResult.m_blnIsDirty Then
        lstAffected.AddLast(dbResult)
      End If
    Next

    Return Await BulkMergeAsync(lstAffected.ToArray, True, True, False, scConnection, stTransaction)

  End Function

  ''' <summary>
  ''' Behaves like Sync, so an empty list deletes every row in ProductRetail.
  ''' </summary>
  Public Shared Async Function SyncAsync( _
      ByVal lstRecords As List(Of DbPcsProductRetail), _
      ByVal scConnection As SqlClient.SqlConnection, _
      Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing _
    ) As Task(Of Changes)

    Return Await BulkMergeAsync(lstRecords.ToArray, True, True, True, scConnection, stTransaction)

  End Function

  Public Shared Async Function DeleteAsync( _
      ByVal lstRecords As List(Of DbPcsProductRetail), _
      ByVal scConnection As SqlClient.SqlConnection, _
      Optional ByVal stTransaction As SqlClient.SqlTransaction = Nothing _
    ) As Task(Of Integer)

    Return Await BulkDeleteAsync(lstRecords.ToArray, scConnection, stTransaction)

  End Function

  ''' <summary>
  ''' Follows the same create, upload, merge and drop sequence as BulkMerge; records are marked
  ''' clean only when all three earlier steps finish without an exception.
  ''' </summary>
  Private Shared Async Function BulkMergeAsync( _
      ByVal atRecords As DbPcsProductRetail(), ByVal blnInsert As Boolean, _
      ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, _
      ByVal scConnection As SqlClient.SqlConnection, _
      ByVal stTransaction As SqlClient.SqlTransaction _
    ) As Task(Of Changes)

    Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)

    Dim cChanges As Changes

    Try
      Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)

      Using cmdBulkMerge As SqlClient.SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, _
                                                                   scConnection, stTransaction)
        cChanges = Await ProcessMergeAsync(atRecords, cmdBulkMerge, scConnection, stTransaction)
      End Using
    Finally
      DropSourceTempTable(scConnection, stTransaction)
    End Try

    For Each dbResult As DbPcsProductRetail In atRecords
      dbResult.m_blnIsNew = False
      dbResult.m_blnIsDirty = False
    Next

    Return cChanges

  End Function

  ''' <summary>
  ''' Awaitable counterpart of BulkDelete; it returns the number of rows the joined DELETE reports.
  ''' </summary>
  Private Shared Async Function BulkDeleteAsync( _
      ByVal atRecords As DbPcsProductRetail(), _
      ByVal scConnection As SqlClient.SqlConnection, _
      ByVal stTransaction As SqlClient.SqlTransaction _
    ) As Task(Of Integer)

    Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)

    Try
      Using dtSource As DataTable = CreateBulkDeleteTable()
        For Each dbResult As DbPcsProductRetail In atRecords
          Dim drRow As DataRow = dtSource.NewRow
          dbResult.SetRowDelete(drRow)
          dtSource.Rows.Add(drRow)
        Next

        Using bcBulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(scConnection, SqlClient.SqlBulkCopyOptions.Default, stTransaction)
          bcBulkCopy.DestinationTableName = "#Source"
          For Each dcColumn As DataColumn In dtSource.Columns
            bcBulkCopy.ColumnMappings.Add(New SqlClient.SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
          Next
          bcBulkCopy.WriteToServer(dtSource)
        End Using
      End Using

      Using cmdBulkDelete As SqlClient.SqlCommand = CreateBulkDelete(scConnection, stTransaction)
        Return Await cmdBulkDelete.ExecuteNonQueryAsync
      End Using
    Finally
      DropSourceTempTable(scConnection, stTransaction)
    End Try

  End Function

  Private Shared Async Function ProcessMergeAsync( _
      ByVal atRecords As DbPcsProductRetail(), _
      ByVal scMerge As SqlClient.SqlCommand, _
      ByVal scConnection As SqlClient.SqlConnection, _
      ByVal stTransaction As SqlClient.SqlTransaction _
    ) As Task(Of Changes)

    Dim intInsertAffected, intUpdateAffected, intDeleteAffected As Integer

    Using srMerge As SqlClient.SqlDataReader = Await scMerge.ExecuteReaderAsync
      Try
        While Await srMerge.ReadAsync
          Select Case CStr(srMerge(0)).ToLower
            Case "insert" : intInsertAffected += 1
            Case "update" : intUpdateAffected += 1
            Case "delete" : intDeleteAffected += 1
          End Select
        End While
      Finally
        srMerge.Close()
      End Try
    End Using

    Return New Changes(intInsertAffected, intUpdateAffected, intDeleteAffected)

  End Function

  ''' <summary>
  ''' Same DataTable layout and name-based column mapping as UploadMergeRecordsToTemp, with the copy
  ''' awaited through WriteToServerAsync.
  ''' </summary>
  Private Shared Async Function UploadMergeRecordsToTempAsync( _
      ByVal atRecords As DbPcsProductRetail(), _
      ByVal scConnection As SqlClient.SqlConnection, _
      ByVal stTransaction As SqlClient.SqlTransaction _
    ) As Task

    Using dtSource As DataTable = CreateBulkMergeTable()

      For Each dbResult As DbPcsProductRetail In atRecords
        Dim drRow As DataRow = dtSource.NewRow
        dbResult.SetRowMerge(drRow)
        dtSource.Rows.Add(drRow)
      Next

      Using bcBulkCopy As SqlClient.SqlBulkCopy = New SqlClient.SqlBulkCopy(scConnection, SqlClient.SqlBulkCopyOptions.Default, stTransaction)
        bcBulkCopy.DestinationTableName = "#Source"

        For Each dcColumn As DataColumn In dtSource.Columns
          bcBulkCopy.ColumnMappings.Add(New SqlClient.SqlBulkCopyColumnMapping( _
            dcColumn.ColumnName, dcColumn.ColumnName))
        Next

        Await bcBulkCopy.WriteToServerAsync(dtSource)
      End Using

    End Using

  End Function

  ''' <summary>
  ''' Must keep the same column definitions as CreateMergeSourceTempTable, so that both paths upload
  ''' to identical columns.
  ''' </summary>
  Protected Shared Async Function CreateMergeSourceTempTableAsync(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As Task

    Dim strSQL As String = "CREATE TABLE [#Source] ([fldProductRetailCompanyID] BIGINT, [fldProductRetailLevel] INT, [ProductRetailMargin] DECIMAL(29,9), [ProductRetailGroup] UNIQUEIDENTIFIER, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"

    Using cmdBulkMerge As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
      cmdBulkMerge.CommandTimeout = SQLTIMEOUT
      Await cmdBulkMerge.ExecuteNonQueryAsync
    End Using

  End Function

  ''' <summary>
  ''' Key-only temp table matching CreateDeleteSourceTempTable.
  ''' </summary>
  Protected Shared Async Function CreateDeleteSourceTempTableAsync(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As Task

    Dim strSQL As String = "CREATE TABLE [#Source] ([fldProductRetailCompanyID] BIGINT)"

    Using cmdBulkMerge As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
      cmdBulkMerge.CommandTimeout = SQLTIMEOUT
      Await cmdBulkMerge.ExecuteNonQueryAsync
    End Using

  End Function

  ''' <summary>
  ''' Awaitable form of DropSourceTempTable; it fails if #Source does not exist on this session.
  ''' </summary>
  Protected Shared Async Function DropSourceTempTableAsync(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction) As Task

    Dim strSQL As String = "DROP TABLE [#Source]"

    Using cmdBulkMerge As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, scConnection, stTransaction)
      cmdBulkMerge.CommandTimeout = SQLTIMEOUT
      Await cmdBulkMerge.ExecuteNonQueryAsync
    End Using

  End Function

#Region "Low Level"

  ''' <summary>
  ''' Awaited ExecuteScalar; the untyped result is converted by the caller.
  ''' </summary>
  Protected Shared Async Function LoadFromScalarAsync(ByVal scCommand As SqlClient.SqlCommand) As Task(Of Object)
    Return Await scCommand.ExecuteScalarAsync
  End Function

  ''' <summary>
  ''' Reads at most one row; with no rows it returns Nothing.
  ''' </summary>
  Protected Shared Async Function LoadFromCommandAsync(ByVal scCommand As SqlClient.SqlCommand) As Task(Of DbPcsProductRetail)

    Dim dbResult As DbPcsProductRetail = Nothing

    Using drReader As SqlClient.SqlDataReader = Await scCommand.ExecuteReaderAsync
      Try
        If Await drReader.ReadAsync Then _
          dbResult = New DbPcsProductRetail(drReader)
      Finally
        drReader.Close()
      End Try
    End Using

    Return dbResult

  End Function

  ''' <summary>
  ''' Returns an empty list, never Nothing, when the command yields no rows.
  ''' </summary>
  Protected Shared Async Function LoadFromCommandListAsync(ByVal scCommand As SqlClient.SqlCommand) As Task(Of List(Of DbPcsProductRetail))

    Dim lstResults As List(Of DbPcsProductRetail) = New List(Of DbPcsProductRetail)

    Using drReader As SqlClient.SqlDataReader = Await scCommand.ExecuteReaderAsync
      Try
        While Await drReader.ReadAsync
          lstResults.Add(New DbPcsProductRetail(drReader))
        End While
      Finally
        drReader.Close()
      End Try
    End Using

    Return lstResults

  End Function

#End Region

#End Region

End Class

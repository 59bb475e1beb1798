' Maps rows of the Specie table to objects that track their own changes, and moves them to and
' from SQL Server one at a time or in bulk. Single objects go through parameterized INSERT, UPDATE
' and DELETE commands, chosen by the new and dirty flags. Lists are bulk-copied into a session
' temp table #Source and then applied with one MERGE or one joined DELETE. The MERGE reports back
' through OUTPUT rows that carry a record index, so generated codes can be written onto the
' matching objects. Every bulk path must create #Source, fill it, run its statement and drop the
' table, in that order, on the same open connection and transaction.
Imports System.Runtime.CompilerServices
Imports System.Data
Imports System.Data.SqlClient
Imports System.ComponentModel

''' <summary>
''' Each setter that changes a value raises PropertyChanged so bound views see the edit; the new and
''' dirty flags below decide what Save and the bulk merge write.
''' </summary>
Friend Class DbSmsSpecies
  Implements INotifyPropertyChanged

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Constants"

  ''' <summary>
  ''' Assigned as CommandTimeout on every command the class builds, and CommandTimeout is measured
  ''' in seconds.
  ''' </summary>
  Public Const SQLTIMEOUT As Integer = 30000

  ''' <summary>
  ''' Name of the extra bit column in the merge staging table; it carries each record's dirty flag,
  ''' so the MERGE updates only rows whose flag is 1.
  ''' </summary>
  Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

#End Region

#Region "Member Variables"

  Private m_shtSpecieCode As Int16

  Private m_strSpecieDescription As String

  Private m_blnSpecieActive As Boolean

  ''' <summary>
  ''' True only for objects made with the parameterless constructor; reader constructors leave it
  ''' False. Save inserts while it is set, Delete skips the object, and a successful save or bulk
  ''' merge clears it.
  ''' </summary>
  Private m_blnIsNew As Boolean

  ''' <summary>
  ''' Set by the description and active setters, not by the code setter. Save issues an UPDATE only
  ''' when this is set on a stored object, and the bulk merge copies it into the __MODIFIED__
  ''' column.
  ''' </summary>
  Private m_blnIsDirty As Boolean

#End Region

#Region "Properties"

  Public Property SpecieCode As Int16
    Get
      Return m_shtSpecieCode
    End Get
    Set(value As Int16)
      ' Object.Equals compares the boxed values, so assigning the current value raises no event. A
      ' code change raises the event but leaves the dirty flag alone, so changing only the code
      ' makes Save do nothing on a stored object.
      If Not Object.Equals(m_shtSpecieCode, value) Then
        m_shtSpecieCode = value
        RaisePropertyChanged("SpecieCode")
      End If
    End Set
  End Property

  Public Property SpecieDescription As String
    Get
      Return m_strSpecieDescription
    End Get
    Set(value As String)
      ' For strings, Object.Equals compares contents and treats two Nothing values as equal, so
      ' assigning the same text again neither dirties the object nor raises the event.
      If Not Object.Equals(m_strSpecieDescription, value) Then
        m_strSpecieDescription = value
        m_blnIsDirty = True
        RaisePropertyChanged("SpecieDescription")
      End If
    End Set
  End Property

  Public Property SpecieActive As Boolean
    Get
      Return m_blnSpecieActive
    End Get
    Set(value As Boolean)
      If Not Object.Equals(m_blnSpecieActive, value) Then
        m_blnSpecieActive = value
        m_blnIsDirty = True
        RaisePropertyChanged("SpecieActive")
      End If
    End Set
  End Property

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Marks the object as not yet stored. The first Save then runs the INSERT, and the code stays 0
  ''' until the database supplies one.
  ''' </summary>
  Public Sub New()
    m_blnIsNew = True
  End Sub

  ''' <summary>
  ''' Reads by fixed position, so it only fits readers whose first three columns are code,
  ''' description and active in that order, as CreateSelect produces. A DBNull in any of them makes
  ''' the conversion throw. Objects built here are neither new nor dirty.
  ''' </summary>
  Protected Sub New(drReader As SqlDataReader)
    m_shtSpecieCode = CType(drReader(0), Int16)
    m_strSpecieDescription = CType(drReader(1), String)
    m_blnSpecieActive = CType(drReader(2), Boolean)
  End Sub

  ''' <summary>
  ''' Reads a field only when Ordinals found its column. A missing column gives -1, and the field
  ''' keeps its default of 0, Nothing or False. This lets queries with other column orders, fewer
  ''' columns or prefixed names still fill the object.
  ''' </summary>
  Public Sub New(drReader As SqlDataReader, oOrdinals As Ordinals)
    If oOrdinals.FieldSpecieCode > -1 Then
      m_shtSpecieCode = CType(drReader(oOrdinals.FieldSpecieCode), Int16)
    End If
    If oOrdinals.FieldSpecieDescription > -1 Then
      m_strSpecieDescription = CType(drReader(oOrdinals.FieldSpecieDescription), String)
    End If
    If oOrdinals.FieldSpecieActive > -1 Then
      m_blnSpecieActive = CType(drReader(oOrdinals.FieldSpecieActive), Boolean)
    End If
  End Sub

#End Region

#Region "Methods"

  Protected Sub RaisePropertyChanged(strPropertyName As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
  End Sub

  ''' <summary>
  ''' Fills parameters by position, so the order must match CreateInsert: description, then active.
  ''' A Nothing description is sent as DBNull, so the column stores NULL.
  ''' </summary>
  Protected Sub SetParamsInsert(scCommand As SqlCommand)
    scCommand.Parameters(0).Value = If(m_strSpecieDescription IsNot Nothing, CType(m_strSpecieDescription, Object), DBNull.Value)
    scCommand.Parameters(1).Value = m_blnSpecieActive
  End Sub

  ''' <summary>
  ''' Positions follow CreateUpdate: the code comes first as the WHERE key, then the two values.
  ''' </summary>
  Protected Sub SetParamsUpdate(scCommand As SqlCommand)
    scCommand.Parameters(0).Value = m_shtSpecieCode
    scCommand.Parameters(1).Value = If(m_strSpecieDescription IsNot Nothing, CType(m_strSpecieDescription, Object), DBNull.Value)
    scCommand.Parameters(2).Value = m_blnSpecieActive
  End Sub

  ''' <summary>
  ''' Only the code is needed, because CreateDelete filters on it alone.
  ''' </summary>
  Protected Sub SetParamsDelete(scCommand As SqlCommand)
    scCommand.Parameters(0).Value = m_shtSpecieCode
  End Sub

  ''' <summary>
  ''' Writes in the column order of CreateBulkMergeTable. Index 3 is the __MODIFIED__ flag that
  ''' gates the update branch of the MERGE.
  ''' </summary>
  Protected Sub SetRowMerge(drRow As DataRow)
    drRow(0) = m_shtSpecieCode
    drRow(1) = m_strSpecieDescription
    drRow(2) = m_blnSpecieActive
    drRow(3) = m_blnIsDirty
  End Sub

  Protected Sub SetRowDelete(drRow As DataRow)
    drRow(0) = m_shtSpecieCode
  End Sub

  ''' <summary>
  ''' Runs SELECT COUNT(*) over the whole table with no filter. COUNT returns an int, so the scalar
  ''' converts directly.
  ''' </summary>
  Public Shared Function GetCount(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
    Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
      Return CType(LoadFromScalar(scCommand), Integer)
    End Using
  End Function

  ''' <summary>
  ''' No filter and no sort are passed, so the rows come back in whatever order the server returns
  ''' them.
  ''' </summary>
  Public Shared Function LoadAll(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbSmsSpecies)
    Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
      Return LoadFromCommandList(scCommand)
    End Using
  End Function

  ''' <summary>
  ''' Finds one row by its code, passing the code as a SmallInt parameter rather than as text.
  ''' Returns Nothing when no row matches.
  ''' </summary>
  Public Shared Function LoadByID(shtSpecieCode As Int16, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbSmsSpecies
    Using scCommand As SqlCommand = CreateSelect({
      "[SpecieCode] = @SpecieCode"},
      {
      CreateParam("@SpecieCode", SqlDbType.SmallInt, shtSpecieCode)}, Nothing, scConnection, stTransaction)
      Return LoadFromCommand(scCommand)
    End Using
  End Function

  ''' <summary>
  ''' A new object is inserted and takes the generated code from the single OUTPUT row. A stored
  ''' dirty object is updated by its code. A clean stored object causes no round trip. The flags are
  ''' cleared only after the command returns, so a failed command leaves them set and a later Save
  ''' tries again.
  ''' </summary>
  Public Sub Save(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
    If m_blnIsNew Then
      Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
        SetParamsInsert(scCommand)
        ' ExecuteScalar reads the first column of the first row of the final SELECT, which holds
        ' the inserted code. Assigning through the property also raises PropertyChanged for it.
        SpecieCode = CType(scCommand.ExecuteScalar(), Int16)
        m_blnIsNew = False
        m_blnIsDirty = False
      End Using
    ElseIf m_blnIsDirty Then
      Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
        SetParamsUpdate(scCommand)
        scCommand.ExecuteNonQuery()
        m_blnIsNew = False
        m_blnIsDirty = False
      End Using
    End If
  End Sub

  ''' <summary>
  ''' A new object has no row yet, so nothing is sent.
  ''' </summary>
  Public Sub Delete(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
    If m_blnIsNew Then Return
    Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
      SetParamsDelete(scCommand)
      scCommand.ExecuteNonQuery()
    End Using
  End Sub

  ''' <summary>
  ''' Sends only new or dirty records to the merge, with deletes turned off, so table rows absent
  ''' from the list are left alone. Example: a list of five with one new and one dirty record
  ''' uploads two rows and returns Inserted 1, Updated 1, Total 2. An empty selection still creates
  ''' and drops the temp table.
  ''' </summary>
  Public Shared Function Save(lstRecords As List(Of DbSmsSpecies), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
    Dim llChanges As New LinkedList(Of DbSmsSpecies)
    For Each tRecord In lstRecords
      If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then
        llChanges.AddLast(tRecord)
      End If
    Next
    Return BulkMerge(llChanges.ToArray(), True, True, False, scConnection, stTransaction)
  End Function

  ''' <summary>
  ''' Treats the list as the full contents of the table. Deletes are on, so every row whose code is
  ''' not in the list is removed; matched rows are updated only when dirty, and unmatched records
  ''' are inserted. Example: table codes 1, 2 and 3 with a list of dirty 1, clean 2 and one new
  ''' record give Updated 1, Deleted 1 (code 3), Inserted 1, Total 3. An empty list deletes every
  ''' row.
  ''' </summary>
  Public Shared Function Sync(lstRecords As List(Of DbSmsSpecies), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
    Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
  End Function

  ''' <summary>
  ''' Deletes by code through a joined DELETE and returns the number of rows removed. Codes with no
  ''' matching row are simply not counted.
  ''' </summary>
  Public Shared Function Delete(lstRecords As List(Of DbSmsSpecies), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
    Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)
  End Function

  ''' <summary>
  ''' #Source must exist before the upload, and the MERGE reads it by name. The table is created
  ''' outside the Try, so a failed create skips the drop, while any later failure still drops it in
  ''' Finally. The flags below are reset only when every step succeeded.
  ''' </summary>
  Private Shared Function BulkMerge(atRecords() As DbSmsSpecies, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
    CreateMergeSourceTempTable(scConnection, stTransaction)
    Dim cChanges As Changes
    Try
      UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)
      Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
        cChanges = ProcessMerge(atRecords, scMerge, scConnection, stTransaction)
      End Using
    Finally
      DropSourceTempTable(scConnection, stTransaction)
    End Try
    ' Every record passed in is now marked stored and clean, including records the MERGE matched
    ' but did not change.
    For Each tRecord In atRecords
      tRecord.m_blnIsNew = False
      tRecord.m_blnIsDirty = False
    Next
    Return cChanges
  End Function

  ''' <summary>
  ''' Follows the same create, upload, run and drop sequence as BulkMerge, using a one-column
  ''' #Source that holds only codes.
  ''' </summary>
  Private Shared Function BulkDelete(atRecords() As DbSmsSpecies, scConnection As SqlConnection, stTransaction As SqlTransaction) As Integer
    CreateDeleteSourceTempTable(scConnection, stTransaction)
    Try
      Using dtTemp As DataTable = CreateBulkDeleteTable()
        For Each tRecord In atRecords
          Dim drRow As DataRow = dtTemp.NewRow()
          tRecord.SetRowDelete(drRow)
          dtTemp.Rows.Add(drRow)
        Next

        ' Each column is mapped by name, so the bulk copy does not depend on column positions in
        ' the temp table.
        Using sbcBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
          sbcBulkCopy.DestinationTableName = "#Source"
          For Each dcColumn As DataColumn In dtTemp.Columns
            sbcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
          Next
          sbcBulkCopy.WriteToServer(dtTemp)
        End Using
      End Using

      Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
        Return scDelete.ExecuteNonQuery()
      End Using
    Finally
      DropSourceTempTable(scConnection, stTransaction)
    End Try
  End Function

#Region "Processing Stored Procedures"

  ''' <summary>
  ''' Each OUTPUT row holds the inserted code, the MERGE action and the source record index.
  ''' Inserted and updated rows carry the index of their #Source row, which was numbered from 0 in
  ''' upload order and so equals the position in atRecords. Deleted rows have no source row and a
  ''' NULL index, so they are only counted. Example: an insert for the third array entry returns
  ''' index 2 and sets atRecords(2).SpecieCode to the new code.
  ''' </summary>
  Private Shared Function ProcessMerge(atRecords() As DbSmsSpecies, scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
    Dim intTotalInsertRecordCount As Integer
    Dim intTotalUpdateRecordCount As Integer
    Dim intTotalDeleteRecordCount As Integer
    Using drReader As SqlDataReader = scMerge.ExecuteReader()
      Try
        While drReader.Read()
          If Not drReader.IsDBNull(2) Then
            atRecords(CType(drReader(2), Integer)).SpecieCode = CType(drReader(0), Int16)
          End If
          ' $action yields INSERT, UPDATE or DELETE; lowercasing makes the comparison independent
          ' of case.
          Select Case CType(drReader(1), String).ToLower()
            Case "insert"
              intTotalInsertRecordCount += 1
            Case "update"
              intTotalUpdateRecordCount += 1
            Case "delete"
              intTotalDeleteRecordCount += 1
          End Select
        End While
      Finally
        Call drReader.Close()
      End Try
    End Using
    Return New Changes(intTotalInsertRecordCount, intTotalUpdateRecordCount, intTotalDeleteRecordCount)
  End Function

#End Region

#Region "Bulk Processing"

  ''' <summary>
  ''' Builds the staging rows in array order. __RecordIndex__ is not in the DataTable, so the server
  ''' fills it from the identity seed 0, and ProcessMerge uses that number to find each object
  ''' again.
  ''' </summary>
  Private Shared Sub UploadMergeRecordsToTemp(atRecords() As DbSmsSpecies, scConnection As SqlConnection, stTransaction As SqlTransaction)
    Using dtTemp As DataTable = CreateBulkMergeTable()
      For Each tRecord In atRecords
        Dim drRow As DataRow = dtTemp.NewRow()
        tRecord.SetRowMerge(drRow)
        dtTemp.Rows.Add(drRow)
      Next

      Using sbcBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
        sbcBulkCopy.DestinationTableName = "#Source"
        For Each dcColumn As DataColumn In dtTemp.Columns
          sbcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
        Next
        sbcBulkCopy.WriteToServer(dtTemp)
      End Using
    End Using
  End Sub

  ''' <summary>
  ''' All columns allow NULL except the modified flag, which SetRowMerge always fills. #Source is a
  ''' local temp table, so it lives only in this connection's session, and two bulk operations
  ''' cannot run at once on one connection.
  ''' </summary>
  Protected Shared Sub CreateMergeSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
    Dim strQuery As String = "CREATE TABLE [#Source] ([SpecieCode] SMALLINT, [SpecieDescription] VARCHAR(MAX), [SpecieActive] BIT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
    Using scCommand As New SqlCommand(strQuery, scConnection, stTransaction)
      scCommand.CommandTimeout = SQLTIMEOUT
      scCommand.ExecuteNonQuery()
    End Using
  End Sub

  Protected Shared Sub CreateDeleteSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
    Dim strQuery As String = "CREATE TABLE [#Source] ([SpecieCode] SMALLINT)"
    Using scCommand As New SqlCommand(strQuery, scConnection, stTransaction)
      scCommand.CommandTimeout = SQLTIMEOUT
      scCommand.ExecuteNonQuery()
    End Using
  End Sub

  ''' <summary>
  ''' Used by both bulk paths, since both name their staging table #Source.
  ''' </summary>
  Protected Shared Sub DropSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
    Dim strQuery As String = "DROP TABLE [#Source]"
    Using scCommand As New SqlCommand(strQuery, scConnection, stTransaction)
      scCommand.CommandTimeout = SQLTIMEOUT
      scCommand.ExecuteNonQuery()
    End Using
  End Sub

  ''' <summary>
  ''' Column names must equal the #Source column names, because the bulk copy maps columns by name.
  ''' </summary>
  Private Shared Function CreateBulkMergeTable() As DataTable
    Dim dtTable As New DataTable("Specie")
    With dtTable.Columns
      Call .Add("SpecieCode", GetType(Int16))
      Call .Add("SpecieDescription", GetType(String))
      Call .Add("SpecieActive", GetType(Boolean))
      Call .Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
    End With
    Return dtTable
  End Function

  Private Shared Function CreateBulkDeleteTable() As DataTable
    Dim dtTable As New DataTable("Specie")
    With dtTable.Columns
      Call .Add("SpecieCode", GetType(Int16))
    End With
    Return dtTable
  End Function

#End Region

#Region "Population Methods"

  Protected Shared Function LoadFromScalar(scCommand As SqlCommand) As Object
    Return scCommand.ExecuteScalar()
  End Function

  ''' <summary>
  ''' Builds at most one object, from the first row. Any further rows are ignored, and an empty
  ''' result gives Nothing.
  ''' </summary>
  Protected Shared Function LoadFromCommand(scCommand As SqlCommand) As DbSmsSpecies
    Using drReader As SqlDataReader = scCommand.ExecuteReader()
      Try
        If drReader.Read() Then
          Return New DbSmsSpecies(drReader)
        Else
          Return Nothing
        End If
      Finally
        Call drReader.Close()
      End Try
    End Using
  End Function

  ''' <summary>
  ''' Reads every row into a new object. An empty result gives an empty list, never Nothing.
  ''' </summary>
  Protected Shared Function LoadFromCommandList(scCommand As SqlCommand) As List(Of DbSmsSpecies)
    Dim lstOutput As New List(Of DbSmsSpecies)
    Using drReader As SqlDataReader = scCommand.ExecuteReader()
      Try
        While drReader.Read()
          Call lstOutput.Add(New DbSmsSpecies(drReader))
        End While
      Finally
        Call drReader.Close()
      End Try
    End Using
    Return lstOutput
  End Function

  ''' <summary>
  ''' Resolves column positions by name once per reader, so the mapping constructor can read rows
  ''' from queries whose column order differs.
  ''' </summary>
  Public NotInheritable Class Ordinals
    Public FieldSpecieCode As Integer
    Public FieldSpecieDescription As Integer
    Public FieldSpecieActive As Integer

    ''' <summary>
    ''' Names are lowercased before the lookup, but the prefix is added as given, so it only matches
    ''' when passed in lower case. Example: prefix "s_" with columns Id and S_SpecieCode gives
    ''' FieldSpecieCode 1 and -1 for the two absent fields. With duplicate names, IndexOf returns
    ''' the first.
    ''' </summary>
    Public Sub New(drReader As SqlDataReader, Optional strFieldPrefix As String = Nothing)
      Dim lstFields As New List(Of String)
      For intField As Integer = 0 To drReader.FieldCount - 1
        Call lstFields.Add(drReader.GetName(intField).ToLower())
      Next
      FieldSpecieCode = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "speciecode")
      FieldSpecieDescription = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "speciedescription")
      FieldSpecieActive = lstFields.IndexOf(If(strFieldPrefix, String.Empty) & "specieactive")
    End Sub
  End Class

  ''' <summary>
  ''' Counts returned by the bulk merge. Total is their sum, so 2 inserted, 1 updated and 0 deleted
  ''' gives a Total of 3.
  ''' </summary>
  Public Structure Changes
    Public Total As Integer
    Public Inserted As Integer
    Public Updated As Integer
    Public Deleted As Integer

    Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
      Total = intInserted + intUpdated + intDeleted
      Inserted = intInserted
      Updated = intUpdated
      Deleted = intDeleted
    End Sub
  End Structure

#End Region

#Region "Parameter Methods"

  Protected Shared Function CreateParam(strName As String, sdtType As SqlDbType, objValue As Object) As SqlParameter
    Dim spParam As New SqlParameter(strName, sdtType)
    spParam.Value = objValue
    Return spParam
  End Function

#End Region

#Region "SQL Methods"

  ''' <summary>
  ''' Bracketed column names in the same order CreateSelect writes them, which is the order the
  ''' positional reader constructor depends on.
  ''' </summary>
  Public Shared ReadOnly EscapedSelectFields() As String = {
    "[SpecieCode]",
    "[SpecieDescription]",
    "[SpecieActive]"
  }

  ''' <summary>
  ''' Where clauses are joined with AND, and each is wrapped in parentheses so an OR inside one
  ''' stays grouped: {"a = 1", "b = 2 OR c = 3"} becomes WHERE (a = 1) AND (b = 2 OR c = 3). Clause
  ''' text is inserted as written, so values belong in aspParams.
  ''' </summary>
  Protected Shared Function CreateCount(astrWhere() As String, aspParams() As SqlParameter, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strQuery As String = "SELECT COUNT(*)" & vbNewLine & "FROM [Specie]"
    If (Not (astrWhere) Is Nothing) AndAlso (astrWhere.Length > 0) Then
      strQuery += vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
    End If
    Dim scCommand As New SqlCommand(strQuery, scConnection, stTransaction)
    scCommand.CommandTimeout = SQLTIMEOUT
    If Not aspParams Is Nothing AndAlso aspParams.Length > 0 Then
      scCommand.Parameters.AddRange(aspParams)
    End If
    Return scCommand
  End Function

  ''' <summary>
  ''' Passes a limit of -1, which means no TOP clause.
  ''' </summary>
  Protected Shared Function CreateSelect(astrWhere() As String, aspParams() As SqlParameter, astrSort() As String, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
  End Function

  ''' <summary>
  ''' A negative limit returns every row, while zero or more adds TOP, so intLimit 5 gives SELECT
  ''' TOP (5). Sort terms are joined with commas in the order given.
  ''' </summary>
  Protected Shared Function CreateSelect(astrWhere() As String, aspParams() As SqlParameter, astrSort() As String, intLimit As Integer, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strQuery As String
    If intLimit < 0 Then
      strQuery = "SELECT "
    Else
      strQuery = "SELECT TOP (" & intLimit & ") "
    End If
    strQuery += "[SpecieCode], [SpecieDescription], [SpecieActive]" & vbNewLine & "FROM [Specie]"
    If (Not (astrWhere) Is Nothing) AndAlso (astrWhere.Length > 0) Then
      strQuery += vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
    End If
    If (Not (astrSort) Is Nothing) AndAlso (astrSort.Length > 0) Then
      strQuery += vbNewLine & "ORDER BY " & String.Join(", ", astrSort)
    End If
    Dim scCommand As New SqlCommand(strQuery, scConnection, stTransaction)
    scCommand.CommandTimeout = SQLTIMEOUT
    If Not aspParams Is Nothing AndAlso aspParams.Length > 0 Then
      scCommand.Parameters.AddRange(aspParams)
    End If
    Return scCommand
  End Function

  ''' <summary>
  ''' The INSERT names only description and active, so the database supplies the code. OUTPUT copies
  ''' the code into a table variable, and the trailing SELECT returns it as a one-row result for
  ''' ExecuteScalar. Parameters are added in the order SetParamsInsert fills them.
  ''' </summary>
  Private Shared Function CreateInsert(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strQuery As String = "DECLARE @Output TABLE([SpecieCode] SMALLINT);" & vbNewLine &
      "INSERT INTO [Specie] ([SpecieDescription], [SpecieActive])" & vbNewLine &
      "OUTPUT INSERTED.[SpecieCode] INTO @Output" & vbNewLine &
      "VALUES (@SpecieDescription, @SpecieActive);" & vbNewLine &
      "SELECT * FROM @Output"
    Dim scCommand As New SqlCommand(strQuery, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    Call scCommand.Parameters.Add("@SpecieDescription", SqlDbType.VarChar)
    Call scCommand.Parameters.Add("@SpecieActive", SqlDbType.Bit)
    Return scCommand
  End Function

  ''' <summary>
  ''' The code only identifies the row and is never changed. Parameter order is code, description,
  ''' active, as SetParamsUpdate expects.
  ''' </summary>
  Private Shared Function CreateUpdate(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strQuery As String = "UPDATE [Specie]" & vbNewLine &
      "SET [SpecieDescription] = @SpecieDescription, [SpecieActive] = @SpecieActive" & vbNewLine &
      "WHERE ([SpecieCode] = @SpecieCode)"
    Dim scCommand As New SqlCommand(strQuery, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    Call scCommand.Parameters.Add("@SpecieCode", SqlDbType.SmallInt)
    Call scCommand.Parameters.Add("@SpecieDescription", SqlDbType.VarChar)
    Call scCommand.Parameters.Add("@SpecieActive", SqlDbType.Bit)
    Return scCommand
  End Function

  Private Shared Function CreateDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strQuery As String = "DELETE FROM [Specie]" & vbNewLine &
      "WHERE [SpecieCode] = @SpecieCode"
    Dim scCommand As New SqlCommand(strQuery, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    Call scCommand.Parameters.Add("@SpecieCode", SqlDbType.SmallInt)
    Return scCommand
  End Function

  ''' <summary>
  ''' Builds the MERGE text from the three switches; the callers shown pass no partition fields.
  ''' Rows match when their codes are equal or both are NULL. The insert branch omits the code so
  ''' the database generates it, the update branch fires only for source rows with __MODIFIED__ = 1,
  ''' and the delete branch removes target rows that have no source row.
  ''' </summary>
  Private Shared Function CreateBulkMerge(blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, astrPartitionFields() As String, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strQuery As String = "DECLARE @Output TABLE([SpecieCode] SMALLINT, [__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbNewLine &
      "MERGE INTO [Specie] AS d" & vbNewLine &
      "USING [#Source] AS s" & vbNewLine &
      "ON (((d.[SpecieCode] IS NOT NULL AND s.[SpecieCode] IS NOT NULL AND d.[SpecieCode] = s.[SpecieCode]) OR (d.[SpecieCode] IS NULL AND s.[SpecieCode] IS NULL)))" & vbNewLine
    ' Each partition field adds an equality condition on that column to the ON clause, with the
    ' name escaped.
    If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
      strQuery += "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray()) & ")" & vbNewLine
    End If
    If blnInsert Then
      strQuery += "WHEN NOT MATCHED BY TARGET" & vbNewLine
      strQuery += "    THEN INSERT ([SpecieDescription], [SpecieActive])" & vbNewLine
      strQuery += "    VALUES (s.[SpecieDescription], s.[SpecieActive])" & vbNewLine
    End If
    If blnDelete Then
      ' With partition fields, deletion is limited to target rows whose fields equal parameters of
      ' the same names. The returned command carries no parameters, so those must be added before
      ' it runs.
      If Not astrPartitionFields Is Nothing AndAlso astrPartitionFields.Length > 0 Then
        strQuery += "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray()) & ")" & vbNewLine
      Else
        strQuery += "WHEN NOT MATCHED BY SOURCE" & vbNewLine
      End If
      strQuery += "    THEN DELETE" & vbNewLine
    End If
    If blnUpdate Then
      ' Without this flag test, every matched clean record would be rewritten and counted as an
      ' update.
      strQuery += "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbNewLine
      strQuery += "    THEN UPDATE SET d.[SpecieDescription] = s.[SpecieDescription], d.[SpecieActive] = s.[SpecieActive]" & vbNewLine
    End If
    ' INSERTED values are NULL for deletes, and s.[__RecordIndex__] is NULL when there is no
    ' source row; ProcessMerge relies on this to tell the cases apart.
    strQuery += "OUTPUT INSERTED.[SpecieCode], $action, s.[__RecordIndex__] INTO @Output;" & vbNewLine
    strQuery += "SELECT * FROM @Output"

    Return New SqlCommand(strQuery, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
  End Function

  ''' <summary>
  ''' Removes every table row whose code appears in #Source, using the same match rule as the MERGE.
  ''' ExecuteNonQuery then reports how many rows were removed.
  ''' </summary>
  Private Shared Function CreateBulkDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
    Dim strQuery As String = "DELETE d" & vbNewLine &
      "FROM [Specie] d" & vbNewLine &
      "INNER JOIN [#Source] s ON (((d.[SpecieCode] IS NOT NULL AND s.[SpecieCode] IS NOT NULL AND d.[SpecieCode] = s.[SpecieCode]) OR (d.[SpecieCode] IS NULL AND s.[SpecieCode] IS NULL)))"
    Return New SqlCommand(strQuery, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
  End Function

  ''' <summary>
  ''' Doubles closing brackets, so a name like a]b becomes [a]]b] and stays one identifier.
  ''' </summary>
  Private Shared Function EscapeSqlName(strName As String) As String
    Return "[" & strName.Replace("]", "]]") & "]"
  End Function

#End Region

#Region "Asynchronous Methods"

  ''' <summary>
  ''' The asynchronous methods follow the same steps as the synchronous ones above and share their
  ''' command builders and parameter setters.
  ''' </summary>
  Public Shared Async Function GetCountAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
    Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
      Return CType(Await LoadFromScalarAsync(scCommand), Integer)
    End Using
  End Function

  Public Shared Async Function LoadAllAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsSpecies))
    Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
      Return Await LoadFromCommandListAsync(scCommand)
    End Using
  End Function

  Public Shared Async Function LoadByIDAsync(shtSpecieCode As Int16, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsSpecies)
    Using scCommand As SqlCommand = CreateSelect({
      "[SpecieCode] = @SpecieCode"},
      {
      CreateParam("@SpecieCode", SqlDbType.SmallInt, shtSpecieCode)}, Nothing, scConnection, stTransaction)
      Return Await LoadFromCommandAsync(scCommand)
    End Using
  End Function

  ''' <summary>
  ''' Same flag logic as Save; the flags are cleared only after the awaited command completes.
  ''' </summary>
  Public Async Function SaveAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
    If m_blnIsNew Then
      Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
        SetParamsInsert(scCommand)
        SpecieCode = CType(Await scCommand.ExecuteScalarAsync(), Int16)
        m_blnIsNew = False
        m_blnIsDirty = False
      End Using
    ElseIf m_blnIsDirty Then
      Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
        SetParamsUpdate(scCommand)
        Await scCommand.ExecuteNonQueryAsync()
        m_blnIsNew = False
        m_blnIsDirty = False
      End Using
    End If
  End Function

  Public Async Function DeleteAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
    If m_blnIsNew Then Return
    Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
      SetParamsDelete(scCommand)
      Await scCommand.ExecuteNonQueryAsync()
    End Using
  End Function

  ''' <summary>
  ''' Same filter as the synchronous list Save: only new or dirty records are uploaded, and deletes
  ''' stay off.
  ''' </summary>
  Public Shared Async Function SaveAsync(lstRecords As List(Of DbSmsSpecies), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
    Dim llChanges As New LinkedList(Of DbSmsSpecies)
    For Each tRecord In lstRecords
      If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then
        llChanges.AddLast(tRecord)
      End If
    Next
    Return Await BulkMergeAsync(llChanges.ToArray(), True, True, False, scConnection, stTransaction)
  End Function

  Public Shared Async Function SyncAsync(lstRecords As List(Of DbSmsSpecies), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
    Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
  End Function

  Public Shared Async Function DeleteAsync(lstRecords As List(Of DbSmsSpecies), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
    Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)
  End Function

  ''' <summary>
  ''' Mirrors BulkMerge, awaiting the create, the upload and the merge. The drop in Finally calls
  ''' the synchronous DropSourceTempTable, so that one command blocks.
  ''' </summary>
  Private Shared Async Function BulkMergeAsync(atRecords() As DbSmsSpecies, blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)
    Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)
    Dim cChanges As Changes
    Try
      Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)
      Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
        cChanges = Await ProcessMergeAsync(atRecords, scMerge, scConnection, stTransaction)
      End Using
    Finally
      DropSourceTempTable(scConnection, stTransaction)
    End Try
    For Each tRecord In atRecords
      tRecord.m_blnIsNew = False
      tRecord.m_blnIsDirty = False
    Next
    Return cChanges
  End Function

  ''' <summary>
  ''' Same steps as BulkDelete. The bulk copy and the drop run synchronously, and only the create
  ''' and the DELETE are awaited.
  ''' </summary>
  Private Shared Async Function BulkDeleteAsync(atRecords() As DbSmsSpecies, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Integer)
    Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)
    Try
      Using dtTemp As DataTable = CreateBulkDeleteTable()
        For Each tRecord In atRecords
          Dim drRow As DataRow = dtTemp.NewRow()
          tRecord.SetRowDelete(drRow)
          dtTemp.Rows.Add(drRow)
        Next

        Using sbcBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
          sbcBulkCopy.DestinationTableName = "#Source"
          For Each dcColumn As DataColumn In dtTemp.Columns
            sbcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
          Next
          sbcBulkCopy.WriteToServer(dtTemp)
        End Using
      End Using

      Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
        Return Await scDelete.ExecuteNonQueryAsync()
      End Using
    Finally
      DropSourceTempTable(scConnection, stTransaction)
    End Try
  End Function

  ''' <summary>
  ''' Same OUTPUT handling as ProcessMerge, reading rows with ReadAsync.
  ''' </summary>
  Private Shared Async Function ProcessMergeAsync(atRecords() As DbSmsSpecies, scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)
    Dim intTotalInsertRecordCount As Integer
    Dim intTotalUpdateRecordCount As Integer
    Dim intTotalDeleteRecordCount As Integer
    Using drReader As SqlDataReader = Await scMerge.ExecuteReaderAsync()
      Try
        While Await drReader.ReadAsync()
          If Not drReader.IsDBNull(2) Then
            atRecords(CType(drReader(2), Integer)).SpecieCode = CType(drReader(0), Int16)
          End If
          Select Case CType(drReader(1), String).ToLower()
            Case "insert"
              intTotalInsertRecordCount += 1
            Case "update"
              intTotalUpdateRecordCount += 1
            Case "delete"
              intTotalDeleteRecordCount += 1
          End Select
        End While
      Finally
        Call drReader.Close()
      End Try
    End Using
    Return New Changes(intTotalInsertRecordCount, intTotalUpdateRecordCount, intTotalDeleteRecordCount)
  End Function

  ''' <summary>
  ''' Same row order and name mapping as UploadMergeRecordsToTemp, so record indexes still line up
  ''' with array positions.
  ''' </summary>
  Private Shared Async Function UploadMergeRecordsToTempAsync(atRecords() As DbSmsSpecies, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
    Using dtTemp As DataTable = CreateBulkMergeTable()
      For Each tRecord In atRecords
        Dim drRow As DataRow = dtTemp.NewRow()
        tRecord.SetRowMerge(drRow)
        dtTemp.Rows.Add(drRow)
      Next

      Using sbcBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
        sbcBulkCopy.DestinationTableName = "#Source"
        For Each dcColumn As DataColumn In dtTemp.Columns
          sbcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
        Next
        Await sbcBulkCopy.WriteToServerAsync(dtTemp)
      End Using
    End Using
  End Function

  ''' <summary>
  ''' Creates the same #Source layout as CreateMergeSourceTempTable. The two definitions must stay
  ''' identical for the upload and the MERGE to line up.
  ''' </summary>
  Protected Shared Async Function CreateMergeSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
    Dim strQuery As String = "CREATE TABLE [#Source] ([SpecieCode] SMALLINT, [SpecieDescription] VARCHAR(MAX), [SpecieActive] BIT, [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
    Using scCommand As New SqlCommand(strQuery, scConnection, stTransaction)
      scCommand.CommandTimeout = SQLTIMEOUT
      Await scCommand.ExecuteNonQueryAsync()
    End Using
  End Function

  Protected Shared Async Function CreateDeleteSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
    Dim strQuery As String = "CREATE TABLE [#Source] ([SpecieCode] SMALLINT)"
    Using scCommand As New SqlCommand(strQuery, scConnection, stTransaction)
      scCommand.CommandTimeout = SQLTIMEOUT
      Await scCommand.ExecuteNonQueryAsync()
    End Using
  End Function

  Protected Shared Async Function DropSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
    Dim strQuery As String = "DROP TABLE [#Source]"
    Using scCommand As New SqlCommand(strQuery, scConnection, stTransaction)
      scCommand.CommandTimeout = SQLTIMEOUT
      Await scCommand.ExecuteNonQueryAsync()
    End Using
  End Function

  Protected Shared Async Function LoadFromScalarAsync(scCommand As SqlCommand) As Task(Of Object)
    Return Await scCommand.ExecuteScalarAsync()
  End Function

  ''' <summary>
  ''' Holds the result in a variable, so the reader is closed in Finally before the object, or
  ''' Nothing for an empty result, is returned.
  ''' </summary>
  Protected Shared Async Function LoadFromCommandAsync(scCommand As SqlCommand) As Task(Of DbSmsSpecies)
    Dim tOutput As DbSmsSpecies = Nothing
    Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
      Try
        If Await drReader.ReadAsync() Then
          tOutput = New DbSmsSpecies(drReader)
        End If
      Finally
        Call drReader.Close()
      End Try
    End Using
    Return tOutput
  End Function

  ''' <summary>
  ''' An empty result gives an empty list.
  ''' </summary>
  Protected Shared Async Function LoadFromCommandListAsync(scCommand As SqlCommand) As Task(Of List(Of DbSmsSpecies))
    Dim lstOutput As New List(Of DbSmsSpecies)
    Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
      Try
        While Await drReader.ReadAsync()
          Call lstOutput.Add(New DbSmsSpecies(drReader))
        End While
      Finally
        Call drReader.Close()
      End Try
    End Using
    Return lstOutput
  End Function

#End Region

#End Region

End Class

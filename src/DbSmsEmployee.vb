' Maps rows of the SQL Server Employee table to objects. Rows are loaded through SqlDataReader and
' written back either one at a time with INSERT, UPDATE and DELETE, or in bulk through a #Source
' temp table. Each object tracks two flags: the parameterless constructor marks it new, and every
' setter except EmployeeID marks it dirty. Save, Save(list), Sync and their async forms clear both
' flags after success. Bulk work always follows the same order on one connection: create #Source,
' fill it with SqlBulkCopy, run a MERGE or a joined DELETE, then drop #Source in a Finally block.
' Every command runs on the caller's connection and optional transaction, and the connection is
' never opened or closed here.
Imports System.Data.SqlClient
Imports System.ComponentModel

''' <summary>
''' Implements INotifyPropertyChanged so bound views see setter changes. Most setters raise
''' PropertyChanged only when the stored value actually differs. The two byte-array properties raise
''' it on every assignment.
''' </summary>
Friend Class DbSmsEmployee
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' CommandTimeout is measured in seconds, so 30000 lets each command run up to 30000 s, about 8
    ''' hours 20 minutes, before the client gives up.
    ''' </summary>
    Public Const SQLTIMEOUT As Integer = 30000

    ''' <summary>
    ''' Name of the extra BIT column in #Source and in the upload DataTable. The MERGE updates a
    ''' matched row only when this column is 1, and SetRowMerge fills it from m_blnIsDirty.
    ''' </summary>
    Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

    ''' <summary>
    ''' Bracketed column names in the same order as the SELECT list in CreateSelect and the fixed
    ''' positions read by the Protected reader constructor. Index 0 is EmployeeID and index 15 is
    ''' EmployeeAccount.
    ''' </summary>
    Public Shared ReadOnly EscapedSelectFields As String() = New String() _
    { _
        "[EmployeeID]", _
        "[EmployeeFirstName]", _
        "[EmployeeLastName]", _
        "[EmployeePhone]", _
        "[EmployeePositionID]", _
        "[EmployeeNote]", _
        "[EmployeeInactive]", _
        "[EmployeeDomainUser]", _
        "[EmployeeMaster]", _
        "[SecurityLevelID]", _
        "[EmployeePasswordHash]", _
        "[EmployeePasswordSalt]", _
        "[EmployeeCode]", _
        "[EmployeePassword]", _
        "[EmployeeEmailAddress]", _
        "[EmployeeAccount]" _
    }

    Private m_intEmployeeID As Integer
    ''' <summary>
    ''' Identity key. Unlike the other setters it does not set m_blnIsDirty, so changing only the ID
    ''' never makes Save issue an UPDATE. Save and ProcessMerge write the server-assigned ID through
    ''' this property, which raises PropertyChanged when the value differs.
    ''' </summary>
    Public Property EmployeeID() As Integer
        Get
            Return m_intEmployeeID
        End Get
        Set(ByVal value As Integer)
            ' Object.Equals compares the boxed integers by value, so assigning the current ID
            ' again raises no event.
            If Not Object.Equals(m_intEmployeeID, value) Then
                m_intEmployeeID = value
                RaisePropertyChanged("EmployeeID")
            End If
        End Set
    End Property

    Private m_strEmployeeFirstName As String
    Public Property EmployeeFirstName() As String
        Get
            Return m_strEmployeeFirstName
        End Get
        Set(ByVal value As String)
            ' Object.Equals treats two Nothing strings as equal and compares other strings by
            ' value, so reassigning identical text leaves both the dirty flag and the event
            ' untouched.
            If Not Object.Equals(m_strEmployeeFirstName, value) Then
                m_strEmployeeFirstName = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeeFirstName")
            End If
        End Set
    End Property

    Private m_strEmployeeLastName As String
    Public Property EmployeeLastName() As String
        Get
            Return m_strEmployeeLastName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strEmployeeLastName, value) Then
                m_strEmployeeLastName = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeeLastName")
            End If
        End Set
    End Property

    Private m_strEmployeePhone As String
    Public Property EmployeePhone() As String
        Get
            Return m_strEmployeePhone
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strEmployeePhone, value) Then
                m_strEmployeePhone = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeePhone")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain Integer, so this column can never hold NULL from this class; the reader constructors
    ''' cast it directly.
    ''' </summary>
    Private m_intEmployeePositionID As Integer
    Public Property EmployeePositionID() As Integer
        Get
            Return m_intEmployeePositionID
        End Get
        Set(ByVal value As Integer)
            If Not Object.Equals(m_intEmployeePositionID, value) Then
                m_intEmployeePositionID = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeePositionID")
            End If
        End Set
    End Property

    Private m_strEmployeeNote As String
    Public Property EmployeeNote() As String
        Get
            Return m_strEmployeeNote
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strEmployeeNote, value) Then
                m_strEmployeeNote = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeeNote")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain Boolean written as a BIT; unlike EmployeeMaster it has no NULL state.
    ''' </summary>
    Private m_blnEmployeeInactive As Boolean
    Public Property EmployeeInactive() As Boolean
        Get
            Return m_blnEmployeeInactive
        End Get
        Set(ByVal value As Boolean)
            If Not Object.Equals(m_blnEmployeeInactive, value) Then
                m_blnEmployeeInactive = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeeInactive")
            End If
        End Set
    End Property

    Private m_strEmployeeDomainUser As String
    Public Property EmployeeDomainUser() As String
        Get
            Return m_strEmployeeDomainUser
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strEmployeeDomainUser, value) Then
                m_strEmployeeDomainUser = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeeDomainUser")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable so a NULL column round-trips: the reader constructors store an empty Boolean? for
    ''' DBNull, and the parameter and row writers turn it back into DBNull.Value.
    ''' </summary>
    Private m_blnEmployeeMaster As Boolean?
    Public Property EmployeeMaster() As Boolean?
        Get
            Return m_blnEmployeeMaster
        End Get
        Set(ByVal value As Boolean?)
            ' Boxing an empty Boolean? yields Nothing, so Object.Equals sees two empty values as
            ' equal and sees True versus empty as different.
            If Not Object.Equals(m_blnEmployeeMaster, value) Then
                m_blnEmployeeMaster = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeeMaster")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nullable for the same NULL round trip as EmployeeMaster; an empty value is sent as
    ''' DBNull.Value.
    ''' </summary>
    Private m_intSecurityLevelID As Integer?
    Public Property SecurityLevelID() As Integer?
        Get
            Return m_intSecurityLevelID
        End Get
        Set(ByVal value As Integer?)
            If Not Object.Equals(m_intSecurityLevelID, value) Then
                m_intSecurityLevelID = value
                m_blnIsDirty = True
                RaisePropertyChanged("SecurityLevelID")
            End If
        End Set
    End Property

    Private m_abytEmployeePasswordHash As Byte()
    Public Property EmployeePasswordHash() As Byte()
        Get
            Return m_abytEmployeePasswordHash
        End Get
        Set(ByVal value As Byte())
            ' No equality check here. Every assignment, even of the same array instance, marks the
            ' record dirty and raises PropertyChanged. Whoever built the array can still change
            ' its contents afterwards, and that does not set the dirty flag.
            m_abytEmployeePasswordHash = value
            m_blnIsDirty = True
            RaisePropertyChanged("EmployeePasswordHash")
        End Set
    End Property

    Private m_abytEmployeePasswordSalt As Byte()
    Public Property EmployeePasswordSalt() As Byte()
        Get
            Return m_abytEmployeePasswordSalt
        End Get
        Set(ByVal value As Byte())
            ' Same behaviour as EmployeePasswordHash: each assignment marks the record dirty and
            ' raises the event.
            m_abytEmployeePasswordSalt = value
            m_blnIsDirty = True
            RaisePropertyChanged("EmployeePasswordSalt")
        End Set
    End Property

    ''' <summary>
    ''' Nullable integer; an empty value is written as SQL NULL by the parameter and merge row
    ''' writers.
    ''' </summary>
    Private m_intEmployeeCode As Integer?
    Public Property EmployeeCode() As Integer?
        Get
            Return m_intEmployeeCode
        End Get
        Set(ByVal value As Integer?)
            If Not Object.Equals(m_intEmployeeCode, value) Then
                m_intEmployeeCode = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeeCode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sent as NVarChar and stored in an NVARCHAR(MAX) temp column, unlike the VarChar name fields.
    ''' </summary>
    Private m_strEmployeePassword As String
    Public Property EmployeePassword() As String
        Get
            Return m_strEmployeePassword
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strEmployeePassword, value) Then
                m_strEmployeePassword = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeePassword")
            End If
        End Set
    End Property

    Private m_strEmployeeEmailAddress As String
    Public Property EmployeeEmailAddress() As String
        Get
            Return m_strEmployeeEmailAddress
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strEmployeeEmailAddress, value) Then
                m_strEmployeeEmailAddress = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeeEmailAddress")
            End If
        End Set
    End Property

    Private m_strEmployeeAccount As String
    ''' <summary>
    ''' Also NVarChar; any Nothing value is written as SQL NULL.
    ''' </summary>
    Public Property EmployeeAccount() As String
        Get
            Return m_strEmployeeAccount
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strEmployeeAccount, value) Then
                m_strEmployeeAccount = value
                m_blnIsDirty = True
                RaisePropertyChanged("EmployeeAccount")
            End If
        End Set
    End Property

    ''' <summary>
    ''' True only for objects built with the parameterless constructor, until a Save or bulk merge
    ''' succeeds. Save chooses INSERT over UPDATE from this flag, and instance Delete sends nothing
    ''' while it is set.
    ''' </summary>
    Private m_blnIsNew As Boolean
    ''' <summary>
    ''' Set by every setter except EmployeeID and cleared after a successful save or merge.
    ''' Save(list) uses it to pick records, and SetRowMerge copies it into __MODIFIED__.
    ''' </summary>
    Private m_blnIsDirty As Boolean

    ' INITALIZATION

    Public Sub New()
        ' Only this constructor marks a record new. Reader-built records start with both flags
        ' False and are treated as existing rows.
        m_blnIsNew = True
    End Sub

    ''' <summary>
    ''' Reads columns by fixed position 0 to 15, so the reader must come from the CreateSelect
    ''' column list or one in the same order. Positions 0 to 6 are cast with no DBNull check, so
    ''' those columns must be non-null; positions 7 to 15 map DBNull to Nothing or an empty
    ''' nullable. Values go straight into the backing fields, not the properties, so no
    ''' PropertyChanged fires and the dirty flag stays False.
    ''' </summary>
    Protected Sub New(ByVal drReader As SqlDataReader)
        m_intEmployeeID = CType(drReader(0), Integer)
        m_strEmployeeFirstName = CType(drReader(1), String)
        m_strEmployeeLastName = CType(drReader(2), String)
        m_strEmployeePhone = CType(drReader(3), String)
        m_intEmployeePositionID = CType(drReader(4), Integer)
        m_strEmployeeNote = CType(drReader(5), String)
        m_blnEmployeeInactive = CType(drReader(6), Boolean)
        m_strEmployeeDomainUser = CType(If(drReader.IsDBNull(7), Nothing, drReader(7)), String)
        ' New Boolean? is an empty nullable. If picks it for DBNull; otherwise the column is cast
        ' to Boolean and widened back to Boolean?.
        m_blnEmployeeMaster = If(drReader.IsDBNull(8), New Boolean?, CType(drReader(8), Boolean))
        m_intSecurityLevelID = If(drReader.IsDBNull(9), New Integer?, CType(drReader(9), Integer))
        ' A DBNull binary column becomes Nothing; any other value is cast to Byte() as returned by
        ' the reader.
        m_abytEmployeePasswordHash = CType(If(drReader.IsDBNull(10), Nothing, drReader(10)), Byte())
        m_abytEmployeePasswordSalt = CType(If(drReader.IsDBNull(11), Nothing, drReader(11)), Byte())
        m_intEmployeeCode = If(drReader.IsDBNull(12), New Integer?, CType(drReader(12), Integer))
        m_strEmployeePassword = CType(If(drReader.IsDBNull(13), Nothing, drReader(13)), String)
        m_strEmployeeEmailAddress = CType(If(drReader.IsDBNull(14), Nothing, drReader(14)), String)
        m_strEmployeeAccount = CType(If(drReader.IsDBNull(15), Nothing, drReader(15)), String)
    End Sub

    ''' <summary>
    ''' Loads only the columns the Ordinals found in the reader, for result sets with another column
    ''' set or order, such as prefixed columns from a join. An ordinal of -1 means the column is
    ''' absent, and its field keeps its default (0, False or Nothing). SetParamsUpdate and
    ''' SetRowMerge write every field, so saving such a partial record also writes those defaults.
    ''' </summary>
    Public Sub New(ByVal drReader As SqlDataReader, ByVal oOrdinals As Ordinals)
        If oOrdinals.FieldEmployeeID > -1 Then
            m_intEmployeeID = CType(drReader(oOrdinals.FieldEmployeeID), Integer)
        End If
        If oOrdinals.FieldEmployeeFirstName > -1 Then
            m_strEmployeeFirstName = CType(drReader(oOrdinals.FieldEmployeeFirstName), String)
        End If
        If oOrdinals.FieldEmployeeLastName > -1 Then
            m_strEmployeeLastName = CType(drReader(oOrdinals.FieldEmployeeLastName), String)
        End If
        If oOrdinals.FieldEmployeePhone > -1 Then
            m_strEmployeePhone = CType(drReader(oOrdinals.FieldEmployeePhone), String)
        End If
        If oOrdinals.FieldEmployeePositionID > -1 Then
            m_intEmployeePositionID = CType(drReader(oOrdinals.FieldEmployeePositionID), Integer)
        End If
        If oOrdinals.FieldEmployeeNote > -1 Then
            m_strEmployeeNote = CType(drReader(oOrdinals.FieldEmployeeNote), String)
        End If
        If oOrdinals.FieldEmployeeInactive > -1 Then
            m_blnEmployeeInactive = CType(drReader(oOrdinals.FieldEmployeeInactive), Boolean)
        End If
        If oOrdinals.FieldEmployeeDomainUser > -1 Then
            ' From here on the optional columns get the same DBNull handling as the positional
            ' constructor, but only when their ordinal was found.
            m_strEmployeeDomainUser = CType(If(drReader.IsDBNull(oOrdinals.FieldEmployeeDomainUser), Nothing, drReader(oOrdinals.FieldEmployeeDomainUser)), String)
        End If
        If oOrdinals.FieldEmployeeMaster > -1 Then
            m_blnEmployeeMaster = If(drReader.IsDBNull(oOrdinals.FieldEmployeeMaster), New Boolean?, CType(drReader(oOrdinals.FieldEmployeeMaster), Boolean))
        End If
        If oOrdinals.FieldSecurityLevelID > -1 Then
            m_intSecurityLevelID = If(drReader.IsDBNull(oOrdinals.FieldSecurityLevelID), New Integer?, CType(drReader(oOrdinals.FieldSecurityLevelID), Integer))
        End If
        If oOrdinals.FieldEmployeePasswordHash > -1 Then
            m_abytEmployeePasswordHash = CType(If(drReader.IsDBNull(oOrdinals.FieldEmployeePasswordHash), Nothing, drReader(oOrdinals.FieldEmployeePasswordHash)), Byte())
        End If
        If oOrdinals.FieldEmployeePasswordSalt > -1 Then
            m_abytEmployeePasswordSalt = CType(If(drReader.IsDBNull(oOrdinals.FieldEmployeePasswordSalt), Nothing, drReader(oOrdinals.FieldEmployeePasswordSalt)), Byte())
        End If
        If oOrdinals.FieldEmployeeCode > -1 Then
            m_intEmployeeCode = If(drReader.IsDBNull(oOrdinals.FieldEmployeeCode), New Integer?, CType(drReader(oOrdinals.FieldEmployeeCode), Integer))
        End If
        If oOrdinals.FieldEmployeePassword > -1 Then
            m_strEmployeePassword = CType(If(drReader.IsDBNull(oOrdinals.FieldEmployeePassword), Nothing, drReader(oOrdinals.FieldEmployeePassword)), String)
        End If
        If oOrdinals.FieldEmployeeEmailAddress > -1 Then
            m_strEmployeeEmailAddress = CType(If(drReader.IsDBNull(oOrdinals.FieldEmployeeEmailAddress), Nothing, drReader(oOrdinals.FieldEmployeeEmailAddress)), String)
        End If
        If oOrdinals.FieldEmployeeAccount > -1 Then
            m_strEmployeeAccount = CType(If(drReader.IsDBNull(oOrdinals.FieldEmployeeAccount), Nothing, drReader(oOrdinals.FieldEmployeeAccount)), String)
        End If
    End Sub

    ' PROPERTY CHANGE NOTIFICATION

    Protected Sub RaisePropertyChanged(ByVal strPropertyName As String)
        ' Raised synchronously on the calling thread to every handler. Setters call it only after
        ' the backing field already holds the new value.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
    End Sub

    ' SQL CREATION METHODS

    Protected Sub SetParamsInsert(ByVal scCommand As SqlCommand)
        ' Fills parameters by index, so indexes 0 to 14 must follow the order in which
        ' CreateInsert adds them. EmployeeID is omitted because the table assigns it.
        scCommand.Parameters(0).Value = m_strEmployeeFirstName
        scCommand.Parameters(1).Value = m_strEmployeeLastName
        scCommand.Parameters(2).Value = m_strEmployeePhone
        scCommand.Parameters(3).Value = m_intEmployeePositionID
        scCommand.Parameters(4).Value = m_strEmployeeNote
        scCommand.Parameters(5).Value = m_blnEmployeeInactive
        ' If(x, DBNull.Value) yields the value when present and DBNull.Value when the field is
        ' Nothing or an empty nullable, so optional fields are sent as SQL NULL. The first six
        ' fields are assigned without this fallback.
        scCommand.Parameters(6).Value = If(m_strEmployeeDomainUser, DBNull.Value)
        scCommand.Parameters(7).Value = If(m_blnEmployeeMaster, DBNull.Value)
        scCommand.Parameters(8).Value = If(m_intSecurityLevelID, DBNull.Value)
        scCommand.Parameters(9).Value = If(m_abytEmployeePasswordHash, DBNull.Value)
        scCommand.Parameters(10).Value = If(m_abytEmployeePasswordSalt, DBNull.Value)
        scCommand.Parameters(11).Value = If(m_intEmployeeCode, DBNull.Value)
        scCommand.Parameters(12).Value = If(m_strEmployeePassword, DBNull.Value)
        scCommand.Parameters(13).Value = If(m_strEmployeeEmailAddress, DBNull.Value)
        scCommand.Parameters(14).Value = If(m_strEmployeeAccount, DBNull.Value)
    End Sub

    Protected Sub SetParamsUpdate(ByVal scCommand As SqlCommand)
        scCommand.Parameters(0).Value = m_intEmployeeID
        scCommand.Parameters(1).Value = m_strEmployeeFirstName
        scCommand.Parameters(2).Value = m_strEmployeeLastName
        scCommand.Parameters(3).Value = m_strEmployeePhone
        scCommand.Parameters(4).Value = m_intEmployeePositionID
        scCommand.Parameters(5).Value = m_strEmployeeNote
        scCommand.Parameters(6).Value = m_blnEmployeeInactive
        scCommand.Parameters(7).Value = If(m_strEmployeeDomainUser, DBNull.Value)
        scCommand.Parameters(8).Value = If(m_blnEmployeeMaster, DBNull.Value)
        scCommand.Parameters(9).Value = If(m_intSecurityLevelID, DBNull.Value)
        scCommand.Parameters(10).Value = If(m_abytEmployeePasswordHash, DBNull.Value)
        scCommand.Parameters(11).Value = If(m_abytEmployeePasswordSalt, DBNull.Value)
        scCommand.Parameters(12).Value = If(m_intEmployeeCode, DBNull.Value)
        scCommand.Parameters(13).Value = If(m_strEmployeePassword, DBNull.Value)
        scCommand.Parameters(14).Value = If(m_strEmployeeEmailAddress, DBNull.Value)
        scCommand.Parameters(15).Value = If(m_strEmployeeAccount, DBNull.Value)
    End Sub

    Protected Sub SetParamsDelete(ByVal scCommand As SqlCommand)
        ' Only the key is needed; CreateDelete adds exactly one parameter.
        scCommand.Parameters(0).Value = m_intEmployeeID
    End Sub

    ''' <summary>
    ''' Writes one upload row by column position, which must match the order in
    ''' CreateBulkMergeTable: 0 is EmployeeID and 16 is the __MODIFIED__ flag. Unlike the insert
    ''' parameters, EmployeeID is included so the MERGE can match existing rows by key.
    ''' </summary>
    Protected Sub SetRowMerge(ByVal drRow As DataRow)
        drRow(0) = m_intEmployeeID
        drRow(1) = m_strEmployeeFirstName
        drRow(2) = m_strEmployeeLastName
        drRow(3) = m_strEmployeePhone
        drRow(4) = m_intEmployeePositionID
        drRow(5) = m_strEmployeeNote
        drRow(6) = m_blnEmployeeInactive
        ' DBNull.Value marks the cell as null in the DataTable so SqlBulkCopy writes SQL NULL into
        ' #Source.
        drRow(7) = If(m_strEmployeeDomainUser, DBNull.Value)
        drRow(8) = If(m_blnEmployeeMaster, DBNull.Value)
        drRow(9) = If(m_intSecurityLevelID, DBNull.Value)
        drRow(10) = If(m_abytEmployeePasswordHash, DBNull.Value)
        drRow(11) = If(m_abytEmployeePasswordSalt, DBNull.Value)
        drRow(12) = If(m_intEmployeeCode, DBNull.Value)
        drRow(13) = If(m_strEmployeePassword, DBNull.Value)
        drRow(14) = If(m_strEmployeeEmailAddress, DBNull.Value)
        drRow(15) = If(m_strEmployeeAccount, DBNull.Value)
        ' Copies the dirty flag, so the MERGE updates only modified matches. Clean matched records
        ' produce no UPDATE and no output row, so they are not counted.
        drRow(16) = m_blnIsDirty
    End Sub

    ''' <summary>
    ''' Delete uploads carry only the key, matching the single column of CreateBulkDeleteTable and
    ''' of the delete temp table.
    ''' </summary>
    Protected Sub SetRowDelete(ByVal drRow As DataRow)
        drRow(0) = m_intEmployeeID
    End Sub

    ' SELECT

    Public Shared Function GetCount(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer
        ' CreateCount with no filter counts every row. COUNT(*) returns a SQL int, which matches
        ' the CType to Integer.
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            Return CType(LoadFromScalar(scCommand), Integer)
        End Using
    End Function

    Public Shared Function LoadAll(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As List(Of DbSmsEmployee)
        ' No WHERE, ORDER BY or TOP, so every row is read in whatever order the server returns. An
        ' empty table yields an empty list, not Nothing.
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function

    Public Shared Function LoadByID(ByVal intEmployeeID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As DbSmsEmployee
        ' The ID goes in as an Int parameter rather than as text in the query. LoadFromCommand
        ' returns Nothing when no row matches.
        Using scCommand As SqlCommand = CreateSelect( _
            New String() {"[EmployeeID] = @EmployeeID"}, _
            New SqlParameter() { _
                CreateParam("@EmployeeID", SqlDbType.Int, intEmployeeID)}, _
            Nothing, _
            scConnection, _
            stTransaction)

            Return LoadFromCommand(scCommand)
        End Using
    End Function

    ' INSERT, UPDATE AND DELETE

    Public Sub Save(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)
        ' New records are inserted whether or not they are dirty. Existing records reach the
        ' database only when dirty; a record that is neither returns without sending any command.
        If m_blnIsNew Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                Me.SetParamsInsert(scCommand)
                ' ExecuteScalar reads the first column of the first row of SELECT * FROM @Output,
                ' which is the identity value the INSERT produced. Assigning it through the
                ' property raises PropertyChanged for EmployeeID.
                Me.EmployeeID = CType(scCommand.ExecuteScalar(), Integer)
                ' Flags are reset only after the command succeeded. If the insert throws, the
                ' record stays new, so a later Save tries the insert again.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            ' The UPDATE writes every column, not only the changed ones, and is keyed by
            ' EmployeeID.
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                Me.SetParamsUpdate(scCommand)
                scCommand.ExecuteNonQuery()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Sub

    Public Sub Delete(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)
        ' A record that was never saved has no row, so nothing is sent. The new and dirty flags
        ' are left as they are after the delete.
        If Not m_blnIsNew Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                Me.SetParamsDelete(scCommand)
                scCommand.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ' SAVE AND SYNC COLLECTIONS

    Public Structure Changes
        ''' <summary>
        ''' Counts come from the MERGE output rows tallied in ProcessMerge.
        ''' </summary>
        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer

        ''' <summary>
        ''' Total is fixed at construction. For example, New Changes(2, 3, 1) gives Inserted 2,
        ''' Updated 3, Deleted 1 and Total 6.
        ''' </summary>
        Public Sub New(ByVal intInserted As Integer, ByVal intUpdated As Integer, ByVal intDeleted As Integer)
            Total = intInserted + intUpdated + intDeleted
            Inserted = intInserted
            Updated = intUpdated
            Deleted = intDeleted
        End Sub
    End Structure

    ''' <summary>
    ''' Sends only records that are new or dirty, so unchanged records cost nothing. The MERGE may
    ''' insert and update but never delete. An empty selection still creates, fills and drops
    ''' #Source and runs the MERGE, returning all-zero counts.
    ''' </summary>
    Public Shared Function Save(ByVal lstRecords As List(Of DbSmsEmployee), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes
        Dim lstToSave As New LinkedList(Of DbSmsEmployee)

        For Each tRecord As DbSmsEmployee In lstRecords
            If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then
                lstToSave.AddLast(tRecord)
            End If
        Next

        ' Flags in order: insert True, update True, delete False; each of the selected records
        ' ends up with both flags cleared.
        Return BulkMerge(lstToSave.ToArray(), True, True, False, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Merges all given records with delete enabled and no partition fields. Every Employee row
    ''' whose EmployeeID matches no record in the list is therefore deleted, so the list acts as the
    ''' full contents of the table. An empty list deletes every row.
    ''' </summary>
    Public Shared Function Sync(ByVal lstRecords As List(Of DbSmsEmployee), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Changes
        Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Deletes by EmployeeID through a DELETE joined to the uploaded keys and returns the server's
    ''' affected-row count. That count includes only keys that matched a row. Record flags are not
    ''' changed.
    ''' </summary>
    Public Shared Function Delete(ByVal lstRecords As List(Of DbSmsEmployee), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Integer
        Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)
    End Function

    ' BULK MERGE AND DELETE

    Private Shared Function BulkMerge(ByVal atRecords As DbSmsEmployee(), ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes
        ' Created before the Try, so a failed CREATE skips the DROP. #Source lives in the
        ' connection's session, so this CREATE fails if another #Source still exists on the same
        ' connection.
        CreateMergeSourceTempTable(scConnection, stTransaction)

        Dim tChanges As Changes

        Try

            ' Upload must precede the MERGE; the MERGE reads #Source, including the
            ' identity-assigned __RecordIndex__ values.
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

            ' Partition fields are Nothing here, so the ON clause matches on EmployeeID alone.
            Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                tChanges = ProcessMerge(atRecords, scMerge, scConnection, stTransaction)
            End Using

        Finally

            ' Runs even when the upload or the MERGE throws, so the next bulk call on this
            ' connection can create #Source again. If the DROP itself throws while an earlier
            ' exception is in flight, the DROP's exception replaces the earlier one.
            DropSourceTempTable(scConnection, stTransaction)

        End Try

        ' Reached only when the MERGE succeeded. Every record passed in is marked saved, including
        ' ones the MERGE skipped because __MODIFIED__ was 0.
        For Each tRecord As DbSmsEmployee In atRecords
            tRecord.m_blnIsNew = False
            tRecord.m_blnIsDirty = False
        Next

        Return tChanges
    End Function

    Private Shared Function BulkDelete(ByVal atRecords As DbSmsEmployee(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Integer
        ' Same temp-table lifecycle as BulkMerge, but #Source holds only EmployeeID.
        CreateDeleteSourceTempTable(scConnection, stTransaction)

        Dim intRowCount As Integer

        Try

            Dim drRecord As DataRow

            ' One row per record holding only EmployeeID. Duplicate records in the list become
            ' duplicate source rows.
            Using dtRecords As DataTable = CreateBulkDeleteTable()
                For Each tRecord As DbSmsEmployee In atRecords
                    drRecord = dtRecords.NewRow()
                    tRecord.SetRowDelete(drRecord)
                    dtRecords.Rows.Add(drRecord)
                Next

                ' Passing the caller's transaction enlists the upload in it, so a rollback also
                ' removes the uploaded rows.
                Using sbcBulkCopy As SqlBulkCopy = New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    ' The bulk copy reaches the session-local #Source because it runs on the same
                    ' connection that created it.
                    sbcBulkCopy.DestinationTableName = "#Source"
                    ' Maps each column by name to the same-named target column, so the DataTable
                    ' column order need not match #Source.
                    For Each dcColumn As DataColumn In dtRecords.Columns
                        sbcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next
                    sbcBulkCopy.WriteToServer(dtRecords)
                End Using
            End Using

            Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' ExecuteNonQuery returns the number of Employee rows deleted; source keys with no
                ' matching row add nothing.
                intRowCount = scDelete.ExecuteNonQuery()
            End Using

        Finally

            ' Always drops #Source, as in BulkMerge, so the connection can run another bulk
            ' operation.
            DropSourceTempTable(scConnection, stTransaction)

        End Try

        Return intRowCount
    End Function

    ''' <summary>
    ''' Reads one output row for each row the MERGE acted on: column 0 is the inserted or updated
    ''' EmployeeID, column 1 is the $action text, and column 2 is the source row's __RecordIndex__.
    ''' </summary>
    Private Shared Function ProcessMerge(ByVal atRecords As DbSmsEmployee(), ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Changes
        Dim intInserted, intUpdated, intDeleted As Integer

        Using drResults As SqlDataReader = scMerge.ExecuteReader()
            Try
                While drResults.Read()
                    ' For deleted rows the OUTPUT has no source row, so __RecordIndex__ is NULL
                    ' and no record is touched. For inserts and updates the index selects the
                    ' record in atRecords. __RecordIndex__ is IDENTITY(0, 1), so the first
                    ' uploaded row gets 0 and the second gets 1, matching array positions when
                    ' rows arrive in upload order.
                    If Not drResults.IsDBNull(2) Then
                        ' New rows get their server-assigned ID here. Updated rows get their own
                        ' ID written back, which raises no event because the value is unchanged.
                        atRecords(CType(drResults(2), Integer)).EmployeeID = CType(drResults(0), Integer)
                    End If

                    ' $action yields INSERT, UPDATE or DELETE; lowercasing makes the match
                    ' case-blind, and any other text is ignored. For example, output rows INSERT,
                    ' INSERT, UPDATE give Changes(2, 1, 0) with Total 3.
                    Select Case CType(drResults(1), String).ToLower()
                        Case "insert" : intInserted += 1
                        Case "update" : intUpdated += 1
                        Case "delete" : intDeleted += 1
                    End Select
                End While
            Finally
                drResults.Close()
            End Try
        End Using

        Return New Changes(intInserted, intUpdated, intDeleted)
    End Function

    ''' <summary>
    ''' Builds an in-memory DataTable with one row per record in array order and bulk-copies it into
    ''' #Source. __RecordIndex__ is not in the DataTable, so the server fills it from its identity.
    ''' </summary>
    Private Shared Sub UploadMergeRecordsToTemp(ByVal atRecords As DbSmsEmployee(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Using dtRecords As DataTable = CreateBulkMergeTable()
            Dim drRecord As DataRow

            For Each tRecord As DbSmsEmployee In atRecords
                drRecord = dtRecords.NewRow()
                tRecord.SetRowMerge(drRecord)
                dtRecords.Rows.Add(drRecord)
            Next

            Using sbcBulkCopy As SqlBulkCopy = New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                sbcBulkCopy.DestinationTableName = "#Source"
                For Each dcColumn As DataColumn In dtRecords.Columns
                    sbcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next
                ' Sends all rows in one bulk operation on the caller's connection and transaction.
                sbcBulkCopy.WriteToServer(dtRecords)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Column names must equal the DataTable column names because the bulk copy maps by name. Text
    ''' and binary columns are MAX-sized so no value is cut during upload. __RecordIndex__ numbers
    ''' rows from 0, and __MODIFIED__ is NOT NULL, which SetRowMerge satisfies by always writing a
    ''' Boolean.
    ''' </summary>
    Protected Shared Sub CreateMergeSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Const CREATEQUERY As String = _
            "CREATE TABLE [#Source] (" & _
                "[EmployeeID] INT, " & _
                "[EmployeeFirstName] VARCHAR(MAX), " & _
                "[EmployeeLastName] VARCHAR(MAX), " & _
                "[EmployeePhone] VARCHAR(MAX), " & _
                "[EmployeePositionID] INT, " & _
                "[EmployeeNote] VARCHAR(MAX), " & _
                "[EmployeeInactive] BIT, " & _
                "[EmployeeDomainUser] VARCHAR(MAX), " & _
                "[EmployeeMaster] BIT, " & _
                "[SecurityLevelID] INT, " & _
                "[EmployeePasswordHash] VARBINARY(MAX), " & _
                "[EmployeePasswordSalt] VARBINARY(MAX), " & _
                "[EmployeeCode] INT, " & _
                "[EmployeePassword] NVARCHAR(MAX), " & _
                "[EmployeeEmailAddress] VARCHAR(MAX), " & _
                "[EmployeeAccount] NVARCHAR(MAX), " & _
                "[__RecordIndex__] BIGINT IDENTITY(0, 1), " & _
                "[__MODIFIED__] BIT NOT NULL)"

        Using scCreate As SqlCommand = New SqlCommand(CREATEQUERY, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
            scCreate.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Key-only temp table with the same name as the merge one. Only one #Source can exist per
    ''' connection session at a time.
    ''' </summary>
    Protected Shared Sub CreateDeleteSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Const CREATEQUERY As String = _
            "CREATE TABLE [#Source] (" & _
                "[EmployeeID] INT)"

        Using scCreate As SqlCommand = New SqlCommand(CREATEQUERY, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
            scCreate.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Drops whichever #Source the merge or delete path created; the DROP fails if none exists.
    ''' </summary>
    Protected Shared Sub DropSourceTempTable(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction)
        Const DROPQUERY As String = _
            "DROP TABLE [#Source]"

        Using scCreate As SqlCommand = New SqlCommand(DROPQUERY, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
            scCreate.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Column order must match SetRowMerge positions 0 to 16, and names must match the #Source
    ''' columns. The bulk copy targets #Source directly, whatever this DataTable is named.
    ''' </summary>
    Private Shared Function CreateBulkMergeTable() As DataTable
        Dim dtRecords As New DataTable("Employee")

        dtRecords.Columns.Add("EmployeeID", GetType(Integer))
        dtRecords.Columns.Add("EmployeeFirstName", GetType(String))
        dtRecords.Columns.Add("EmployeeLastName", GetType(String))
        dtRecords.Columns.Add("EmployeePhone", GetType(String))
        dtRecords.Columns.Add("EmployeePositionID", GetType(Integer))
        dtRecords.Columns.Add("EmployeeNote", GetType(String))
        dtRecords.Columns.Add("EmployeeInactive", GetType(Boolean))
        dtRecords.Columns.Add("EmployeeDomainUser", GetType(String))
        dtRecords.Columns.Add("EmployeeMaster", GetType(Boolean))
        dtRecords.Columns.Add("SecurityLevelID", GetType(Integer))
        dtRecords.Columns.Add("EmployeePasswordHash", GetType(Byte()))
        dtRecords.Columns.Add("EmployeePasswordSalt", GetType(Byte()))
        dtRecords.Columns.Add("EmployeeCode", GetType(Integer))
        dtRecords.Columns.Add("EmployeePassword", GetType(String))
        dtRecords.Columns.Add("EmployeeEmailAddress", GetType(String))
        dtRecords.Columns.Add("EmployeeAccount", GetType(String))
        ' Typed Boolean; this column carries m_blnIsDirty into [__MODIFIED__].
        dtRecords.Columns.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))

        Return dtRecords
    End Function

    ''' <summary>
    ''' Single key column whose name maps onto [EmployeeID] in the delete temp table.
    ''' </summary>
    Private Shared Function CreateBulkDeleteTable() As DataTable
        Dim dtRecords As New DataTable("Employee")

        dtRecords.Columns.Add("EmployeeID", GetType(Integer))
        Return dtRecords
    End Function

    ' LOAD FROM SQLDATAREADER

    Protected Shared Function LoadFromScalar(ByVal scCommand As SqlCommand) As Object
        ' Returns the first column of the first row, or Nothing when the result set has no rows.
        Return scCommand.ExecuteScalar()
    End Function

    Protected Shared Function LoadFromCommand(ByVal scCommand As SqlCommand) As DbSmsEmployee
        Dim tReturn As DbSmsEmployee = Nothing

        Using drReader As SqlDataReader = scCommand.ExecuteReader()
            Try
                ' Only the first row is read. Any further rows are left unread and discarded when
                ' the reader closes. No rows yields Nothing.
                If drReader.Read() Then
                    tReturn = New DbSmsEmployee(drReader)
                End If
            Finally
                drReader.Close()
            End Try
        End Using

        Return tReturn
    End Function

    Protected Shared Function LoadFromCommandList(ByVal scCommand As SqlCommand) As List(Of DbSmsEmployee)
        ' Rows are added in the order the reader returns them; each goes through the positional
        ' constructor.
        Dim lstReturn As New List(Of DbSmsEmployee)

        Using drReader As SqlDataReader = scCommand.ExecuteReader()
            Try
                Do While drReader.Read()
                    lstReturn.Add(New DbSmsEmployee(drReader))
                Loop
            Finally
                drReader.Close()
            End Try
        End Using

        Return lstReturn
    End Function

    ' SQL COMMAND CREATION

    Protected Shared Function CreateParam(ByVal strName As String, ByVal sdtType As SqlDbType, ByVal objValue As Object) As SqlParameter
        ' The SqlDbType is set explicitly, so the value is sent as that type instead of one
        ' inferred from objValue.
        Return New SqlParameter(strName, sdtType) With {.Value = objValue}
    End Function

    Protected Shared Function CreateCount(ByVal astrWhere As String(), ByVal aspParams As SqlParameter(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strQuery As String = "SELECT COUNT(*)" & vbCrLf & "FROM [Employee]"

        If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
            strQuery = strQuery & vbCrLf & "WHERE (" & String.Join(")" & vbCrLf & "AND (", astrWhere) & ")"
        End If

        Dim scCommand As New SqlCommand(strQuery, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT

        ' Parameters are attached only when given. A fragment that names a parameter missing from
        ' aspParams fails when the command runs.
        If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
            scCommand.Parameters.AddRange(aspParams)
        End If

        Return scCommand
    End Function

    Protected Shared Function CreateSelect(ByVal astrWhere As String(), ByVal aspParams As SqlParameter(), ByVal astrSort As String(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        ' Overload without a row limit; -1 selects the branch with no TOP.
        Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' The column order here defines the positions the Protected reader constructor reads, so
    ''' adding or reordering columns must change both. A negative intLimit means no limit; 0 or more
    ''' adds TOP, so 5 gives SELECT TOP (5).
    ''' </summary>
    Protected Shared Function CreateSelect(ByVal astrWhere As String(), ByVal aspParams As SqlParameter(), ByVal astrSort As String(), ByVal intLimit As Integer, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strQuery As String

        If intLimit < 0 Then
            strQuery = "SELECT "
        Else
            strQuery = "SELECT TOP (" & CStr(intLimit) & ") "
        End If

        strQuery &= "[EmployeeID], [EmployeeFirstName], [EmployeeLastName], [EmployeePhone], [EmployeePositionID], [EmployeeNote], [EmployeeInactive], [EmployeeDomainUser], [EmployeeMaster], [SecurityLevelID], [EmployeePasswordHash], [EmployeePasswordSalt], [EmployeeCode], [EmployeePassword], [EmployeeEmailAddress], [EmployeeAccount]" & vbCrLf & _
            "FROM [Employee]"

        If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then
            strQuery = strQuery & vbCrLf & "WHERE (" & String.Join(")" & vbCrLf & "AND (", astrWhere) & ")"
        End If

        If astrSort IsNot Nothing AndAlso astrSort.Length > 0 Then
            ' Sort fragments are joined with commas as raw text. For example,
            ' {"[EmployeeLastName]", "[EmployeeFirstName] DESC"} gives ORDER BY
            ' [EmployeeLastName], [EmployeeFirstName] DESC.
            strQuery = strQuery & vbCrLf & "ORDER BY " & String.Join(", ", astrSort)
        End If

        Dim scCommand As New SqlCommand(strQuery, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT

        If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then
            scCommand.Parameters.AddRange(aspParams)
        End If

        Return scCommand
    End Function

    Private Shared Function CreateInsert(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        ' OUTPUT INTO a table variable followed by SELECT returns the new identity as a one-row
        ' result for ExecuteScalar. Parameters are added without values, in the order
        ' SetParamsInsert fills them by index.
        Const INSERTQUERY As String = _
            "DECLARE @Output TABLE([EmployeeID] INT);" & vbCrLf & _
            "INSERT INTO [Employee] ([EmployeeFirstName], [EmployeeLastName], [EmployeePhone], [EmployeePositionID], [EmployeeNote], [EmployeeInactive], [EmployeeDomainUser], [EmployeeMaster], [SecurityLevelID], [EmployeePasswordHash], [EmployeePasswordSalt], [EmployeeCode], [EmployeePassword], [EmployeeEmailAddress], [EmployeeAccount])" & vbCrLf & _
            "OUTPUT INSERTED.[EmployeeID] INTO @Output" & vbCrLf & _
            "VALUES (@EmployeeFirstName, @EmployeeLastName, @EmployeePhone, @EmployeePositionID, @EmployeeNote, @EmployeeInactive, @EmployeeDomainUser, @EmployeeMaster, @SecurityLevelID, @EmployeePasswordHash, @EmployeePasswordSalt, @EmployeeCode, @EmployeePassword, @EmployeeEmailAddress, @EmployeeAccount);" & vbCrLf & _
            "SELECT * FROM @Output"

        Dim scCommand As New SqlCommand(INSERTQUERY, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}

        scCommand.Parameters.Add("@EmployeeFirstName", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeeLastName", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeePhone", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeePositionID", SqlDbType.Int)
        scCommand.Parameters.Add("@EmployeeNote", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeeInactive", SqlDbType.Bit)
        scCommand.Parameters.Add("@EmployeeDomainUser", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeeMaster", SqlDbType.Bit)
        scCommand.Parameters.Add("@SecurityLevelID", SqlDbType.Int)
        scCommand.Parameters.Add("@EmployeePasswordHash", SqlDbType.Binary)
        scCommand.Parameters.Add("@EmployeePasswordSalt", SqlDbType.VarBinary)
        scCommand.Parameters.Add("@EmployeeCode", SqlDbType.Int)
        scCommand.Parameters.Add("@EmployeePassword", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@EmployeeEmailAddress", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeeAccount", SqlDbType.NVarChar)

        Return scCommand
    End Function

    Private Shared Function CreateUpdate(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        ' Parameters are added in the order SetParamsUpdate fills them: @EmployeeID first, then
        ' the fifteen data columns in SELECT order.
        Const UPDATEQUERY As String = _
            "UPDATE [Employee]" & vbCrLf & _
            "SET [EmployeeFirstName] = @EmployeeFirstName, [EmployeeLastName] = @EmployeeLastName, [EmployeePhone] = @EmployeePhone, [EmployeePositionID] = @EmployeePositionID, [EmployeeNote] = @EmployeeNote, [EmployeeInactive] = @EmployeeInactive, [EmployeeDomainUser] = @EmployeeDomainUser, [EmployeeMaster] = @EmployeeMaster, [SecurityLevelID] = @SecurityLevelID, [EmployeePasswordHash] = @EmployeePasswordHash, [EmployeePasswordSalt] = @EmployeePasswordSalt, [EmployeeCode] = @EmployeeCode, [EmployeePassword] = @EmployeePassword, [EmployeeEmailAddress] = @EmployeeEmailAddress, [EmployeeAccount] = @EmployeeAccount" & vbCrLf & _
            "WHERE ([EmployeeID] = @EmployeeID)"

        Dim scCommand As New SqlCommand(UPDATEQUERY, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}

        scCommand.Parameters.Add("@EmployeeID", SqlDbType.Int)
        scCommand.Parameters.Add("@EmployeeFirstName", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeeLastName", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeePhone", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeePositionID", SqlDbType.Int)
        scCommand.Parameters.Add("@EmployeeNote", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeeInactive", SqlDbType.Bit)
        scCommand.Parameters.Add("@EmployeeDomainUser", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeeMaster", SqlDbType.Bit)
        scCommand.Parameters.Add("@SecurityLevelID", SqlDbType.Int)
        scCommand.Parameters.Add("@EmployeePasswordHash", SqlDbType.Binary)
        scCommand.Parameters.Add("@EmployeePasswordSalt", SqlDbType.VarBinary)
        scCommand.Parameters.Add("@EmployeeCode", SqlDbType.Int)
        scCommand.Parameters.Add("@EmployeePassword", SqlDbType.NVarChar)
        scCommand.Parameters.Add("@EmployeeEmailAddress", SqlDbType.VarChar)
        scCommand.Parameters.Add("@EmployeeAccount", SqlDbType.NVarChar)

        Return scCommand
    End Function

    Private Shared Function CreateDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        ' Deletes at most the one row with the given key; the affected count is not returned by
        ' the instance Delete.
        Const DELETEQUERY As String = _
            "DELETE FROM [Employee]" & vbCrLf & _
            "WHERE [EmployeeID] = @EmployeeID"

        Dim scCommand As New SqlCommand(DELETEQUERY, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}

        scCommand.Parameters.Add("@EmployeeID", SqlDbType.Int)

        Return scCommand
    End Function

    Private Shared Function CreateBulkMerge(ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal astrPartitionFields As String(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        Dim strQuery As String = _
            "DECLARE @Output TABLE([EmployeeID] INT, [__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbCrLf & _
            "MERGE INTO [Employee] AS d" & vbCrLf & _
            "USING [#Source] AS s" & vbCrLf & _
            "ON (((d.[EmployeeID] IS NOT NULL AND s.[EmployeeID] IS NOT NULL AND d.[EmployeeID] = s.[EmployeeID]) OR (d.[EmployeeID] IS NULL AND s.[EmployeeID] IS NULL)))" & vbCrLf

        ' Each partition field adds d.field = s.field to the ON clause, with names escaped through
        ' EscapeSqlName. The callers here always pass Nothing.
        If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
            strQuery = strQuery & "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray()) & ")" & vbCrLf
        End If

        ' The insert leaves EmployeeID to the table, so s.[EmployeeID] is used only for matching.
        If blnInsert Then
            strQuery &= "WHEN NOT MATCHED BY TARGET" & vbCrLf
            strQuery &= "    THEN INSERT ([EmployeeFirstName], [EmployeeLastName], [EmployeePhone], [EmployeePositionID], [EmployeeNote], [EmployeeInactive], [EmployeeDomainUser], [EmployeeMaster], [SecurityLevelID], [EmployeePasswordHash], [EmployeePasswordSalt], [EmployeeCode], [EmployeePassword], [EmployeeEmailAddress], [EmployeeAccount])" & vbCrLf
            strQuery &= "    VALUES (s.[EmployeeFirstName], s.[EmployeeLastName], s.[EmployeePhone], s.[EmployeePositionID], s.[EmployeeNote], s.[EmployeeInactive], s.[EmployeeDomainUser], s.[EmployeeMaster], s.[SecurityLevelID], s.[EmployeePasswordHash], s.[EmployeePasswordSalt], s.[EmployeeCode], s.[EmployeePassword], s.[EmployeeEmailAddress], s.[EmployeeAccount])" & vbCrLf
        End If

        ' Without partition fields, every target row that matches no source row is deleted. With
        ' them, deletion is limited to rows whose partition columns equal parameters named @ plus
        ' the field name, and those parameters are not added by this method.
        If blnDelete Then
            If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
                strQuery = strQuery & "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray()) & ")" & vbCrLf
            Else
                strQuery &= "WHEN NOT MATCHED BY SOURCE" & vbCrLf
            End If
            strQuery &= "    THEN DELETE" & vbCrLf
        End If

        If blnUpdate Then
            ' EscapeSqlName turns __MODIFIED__ into [__MODIFIED__]. The column exists only in
            ' #Source, so it resolves to the source side.
            strQuery = strQuery & "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbCrLf
            strQuery &= "    THEN UPDATE SET d.[EmployeeFirstName] = s.[EmployeeFirstName], d.[EmployeeLastName] = s.[EmployeeLastName], d.[EmployeePhone] = s.[EmployeePhone], d.[EmployeePositionID] = s.[EmployeePositionID], d.[EmployeeNote] = s.[EmployeeNote], d.[EmployeeInactive] = s.[EmployeeInactive], d.[EmployeeDomainUser] = s.[EmployeeDomainUser], d.[EmployeeMaster] = s.[EmployeeMaster], d.[SecurityLevelID] = s.[SecurityLevelID], d.[EmployeePasswordHash] = s.[EmployeePasswordHash], d.[EmployeePasswordSalt] = s.[EmployeePasswordSalt], d.[EmployeeCode] = s.[EmployeeCode], d.[EmployeePassword] = s.[EmployeePassword], d.[EmployeeEmailAddress] = s.[EmployeeEmailAddress], d.[EmployeeAccount] = s.[EmployeeAccount]" & vbCrLf
        End If

        ' INSERTED.[EmployeeID] holds the new or updated key and is NULL for deletes.
        ' s.[__RecordIndex__] is also NULL for deletes because no source row is involved.
        strQuery &= "OUTPUT INSERTED.[EmployeeID], $action, s.[__RecordIndex__] INTO @Output;" & vbCrLf
        strQuery &= "SELECT * FROM @Output"

        Return New SqlCommand(strQuery, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    End Function

    Private Shared Function CreateBulkDelete(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
        ' The join uses the same key condition as the MERGE, so only Employee rows whose key
        ' appears in #Source are removed.
        Const DELETEQUERY As String = _
            "DELETE d" & vbCrLf & _
            "FROM [Employee] d" & vbCrLf & _
            "INNER JOIN [#Source] s ON (((d.[EmployeeID] IS NOT NULL AND s.[EmployeeID] IS NOT NULL AND d.[EmployeeID] = s.[EmployeeID]) OR (d.[EmployeeID] IS NULL AND s.[EmployeeID] IS NULL)))"

        Return New SqlCommand(DELETEQUERY, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    End Function

    ''' <summary>
    ''' Wraps a name in brackets and doubles any closing bracket, so a]b becomes [a]]b].
    ''' </summary>
    Private Shared Function EscapeSqlName(ByVal strName As String) As String
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Runs the full unfiltered SELECT and keeps only the first row. With no ORDER BY, which row
    ''' comes first is up to the server. Returns Nothing for an empty table.
    ''' </summary>
    Public Shared Function LoadFirst(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As DbSmsEmployee
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommand(scCommand)
        End Using
    End Function

    ' OPTIONAL FIELD LOADING

    Public NotInheritable Class Ordinals
        ''' <summary>
        ''' Each field holds a column position in the reader, or -1 when the column is absent.
        ''' </summary>
        Public FieldEmployeeID As Integer
        Public FieldEmployeeFirstName As Integer
        Public FieldEmployeeLastName As Integer
        Public FieldEmployeePhone As Integer
        Public FieldEmployeePositionID As Integer
        Public FieldEmployeeNote As Integer
        Public FieldEmployeeInactive As Integer
        Public FieldEmployeeDomainUser As Integer
        Public FieldEmployeeMaster As Integer
        Public FieldSecurityLevelID As Integer
        Public FieldEmployeePasswordHash As Integer
        Public FieldEmployeePasswordSalt As Integer
        Public FieldEmployeeCode As Integer
        Public FieldEmployeePassword As Integer
        Public FieldEmployeeEmailAddress As Integer
        Public FieldEmployeeAccount As Integer

        ''' <summary>
        ''' Lowercases every column name so lookups ignore case, then finds each expected name with
        ''' the optional prefix in front. The prefix is prepended as given and not lowercased, so it
        ''' must be lowercase to match. With prefix e_, the key column must be named e_employeeid in
        ''' any letter case. IndexOf returns the first match, or -1 when there is none.
        ''' </summary>
        Public Sub New(ByVal drReader As SqlDataReader, Optional ByVal strFieldPrefix As String = Nothing)
            Dim lstFields As New List(Of String)

            For intField As Integer = 0 To drReader.FieldCount - 1
                lstFields.Add(drReader.GetName(intField).ToLower())
            Next

            ' A Nothing prefix means names are looked up bare.
            FieldEmployeeID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeeid"))
            FieldEmployeeFirstName = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeefirstname"))
            FieldEmployeeLastName = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeelastname"))
            FieldEmployeePhone = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeephone"))
            FieldEmployeePositionID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeepositionid"))
            FieldEmployeeNote = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeenote"))
            FieldEmployeeInactive = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeeinactive"))
            FieldEmployeeDomainUser = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeedomainuser"))
            FieldEmployeeMaster = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeemaster"))
            FieldSecurityLevelID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "securitylevelid"))
            FieldEmployeePasswordHash = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeepasswordhash"))
            FieldEmployeePasswordSalt = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeepasswordsalt"))
            FieldEmployeeCode = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeecode"))
            ' employeepassword does not pick up employeepasswordhash because IndexOf compares
            ' whole strings.
            FieldEmployeePassword = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeepassword"))
            FieldEmployeeEmailAddress = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeeemailaddress"))
            FieldEmployeeAccount = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "employeeaccount"))
        End Sub
    End Class

    ' ASYNC METHODS

    Private Shared Async Function BulkMergeAsync(ByVal atRecords As DbSmsEmployee(), ByVal blnInsert As Boolean, ByVal blnUpdate As Boolean, ByVal blnDelete As Boolean, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Changes)
        ' Same sequence as BulkMerge, with the create, upload and MERGE awaited. Await is not
        ' permitted in a Visual Basic Finally block, so the drop there uses the blocking
        ' DropSourceTempTable.
        Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)

        Dim tChanges As Changes

        Try

            Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)

            Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                tChanges = Await ProcessMergeAsync(atRecords, scMerge, scConnection, stTransaction)
            End Using

        Finally

            DropSourceTempTable(scConnection, stTransaction)

        End Try

        ' As in BulkMerge, flags are cleared for all passed records only after the MERGE completed
        ' without an exception.
        For Each tRecord As DbSmsEmployee In atRecords
            tRecord.m_blnIsNew = False
            tRecord.m_blnIsDirty = False
        Next

        Return tChanges
    End Function

    Private Shared Async Function BulkDeleteAsync(ByVal atRecords As DbSmsEmployee(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Integer)
        ' Mirrors BulkDelete. The create and the DELETE are awaited, while the bulk copy uses the
        ' blocking WriteToServer and the drop uses the blocking DropSourceTempTable.
        Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)

        Dim intRowCount As Integer

        Try

            Dim drRecord As DataRow

            Using dtRecords As DataTable = CreateBulkDeleteTable()
                For Each tRecord As DbSmsEmployee In atRecords
                    drRecord = dtRecords.NewRow()
                    tRecord.SetRowDelete(drRecord)
                    dtRecords.Rows.Add(drRecord)
                Next

                Using sbcBulkCopy As SqlBulkCopy = New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    sbcBulkCopy.DestinationTableName = "#Source"
                    For Each dcColumn As DataColumn In dtRecords.Columns
                        sbcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next
                    sbcBulkCopy.WriteToServer(dtRecords)
                End Using
            End Using

            Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' Returns the number of Employee rows removed, as in the synchronous form.
                intRowCount = Await scDelete.ExecuteNonQueryAsync()
            End Using

        Finally

            DropSourceTempTable(scConnection, stTransaction)
        End Try

        Return intRowCount
    End Function

    Private Shared Async Function ProcessMergeAsync(ByVal atRecords As DbSmsEmployee(), ByVal scMerge As SqlCommand, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task(Of Changes)
        ' Same output handling as ProcessMerge: deletes carry a NULL index, and inserts and
        ' updates write the key back into atRecords at the given index.
        Dim intInserted, intUpdated, intDeleted As Integer

        Using drResults As SqlDataReader = Await scMerge.ExecuteReaderAsync()
            Try
                Do While Await drResults.ReadAsync()
                    If Not drResults.IsDBNull(2) Then
                        atRecords(CType(drResults(2), Integer)).EmployeeID = CType(drResults(0), Integer)
                    End If

                    Select Case CType(drResults(1), String).ToLower()
                        Case "insert" : intInserted += 1
                        Case "update" : intUpdated += 1
                        Case "delete" : intDeleted += 1
                    End Select
                Loop
            Finally
                drResults.Close()
            End Try
        End Using

        Return New Changes(intInserted, intUpdated, intDeleted)
    End Function

    Private Shared Async Function UploadMergeRecordsToTempAsync(ByVal atRecords As DbSmsEmployee(), ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
        ' Same upload as UploadMergeRecordsToTemp, with the bulk copy awaited.
        Using dtRecords As DataTable = CreateBulkMergeTable()
            Dim drRecord As DataRow

            For Each tRecord As DbSmsEmployee In atRecords
                drRecord = dtRecords.NewRow()
                tRecord.SetRowMerge(drRecord)
                dtRecords.Rows.Add(drRecord)
            Next

            Using sbcBulkCopy As SqlBulkCopy = New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                sbcBulkCopy.DestinationTableName = "#Source"
                For Each dcColumn As DataColumn In dtRecords.Columns
                    sbcBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next
                Await sbcBulkCopy.WriteToServerAsync(dtRecords)
            End Using
        End Using
    End Function

    Protected Shared Async Function CreateMergeSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
        ' Same CREATE text as CreateMergeSourceTempTable. A change to either must be copied to the
        ' other, and also to CreateBulkMergeTable and SetRowMerge.
        Const CREATEQUERY As String = _
            "CREATE TABLE [#Source] (" & _
                "[EmployeeID] INT, " & _
                "[EmployeeFirstName] VARCHAR(MAX), " & _
                "[EmployeeLastName] VARCHAR(MAX), " & _
                "[EmployeePhone] VARCHAR(MAX), " & _
                "[EmployeePositionID] INT, " & _
                "[EmployeeNote] VARCHAR(MAX), " & _
                "[EmployeeInactive] BIT, " & _
                "[EmployeeDomainUser] VARCHAR(MAX), " & _
                "[EmployeeMaster] BIT, " & _
                "[SecurityLevelID] INT, " & _
                "[EmployeePasswordHash] VARBINARY(MAX), " & _
                "[EmployeePasswordSalt] VARBINARY(MAX), " & _
                "[EmployeeCode] INT, " & _
                "[EmployeePassword] NVARCHAR(MAX), " & _
                "[EmployeeEmailAddress] VARCHAR(MAX), " & _
                "[EmployeeAccount] NVARCHAR(MAX), " & _
                "[__RecordIndex__] BIGINT IDENTITY(0, 1), " & _
                "[__MODIFIED__] BIT NOT NULL)"

        Using scCreate As SqlCommand = New SqlCommand(CREATEQUERY, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
            Await scCreate.ExecuteNonQueryAsync()
        End Using
    End Function

    Protected Shared Async Function CreateDeleteSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
        ' Same key-only table as CreateDeleteSourceTempTable, created with an awaited call.
        Const CREATEQUERY As String = _
            "CREATE TABLE [#Source] (" & _
                "[EmployeeID] INT)"

        Using scCreate As SqlCommand = New SqlCommand(CREATEQUERY, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
            Await scCreate.ExecuteNonQueryAsync()
        End Using
    End Function

    Protected Shared Async Function DropSourceTempTableAsync(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As Task
        ' Awaitable form of DropSourceTempTable; it fails the same way when no #Source exists.
        Const DROPQUERY As String = _
            "DROP TABLE [#Source]"

        Using scCreate As SqlCommand = New SqlCommand(DROPQUERY, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
            Await scCreate.ExecuteNonQueryAsync()
        End Using
    End Function

    ' ASYNC LOADS FROM SQLDATAREADER

    Protected Shared Async Function LoadFromScalarAsync(ByVal scCommand As SqlCommand) As Task(Of Object)
        ' Awaitable form of LoadFromScalar; the result is Nothing when there are no rows.
        Return Await scCommand.ExecuteScalarAsync()
    End Function

    Protected Shared Async Function LoadFromCommandAsync(ByVal scCommand As SqlCommand) As Task(Of DbSmsEmployee)
        ' Awaitable form of LoadFromCommand: reads only the first row, and returns Nothing when
        ' there is none.
        Dim tReturn As DbSmsEmployee = Nothing

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                If Await drReader.ReadAsync() Then
                    tReturn = New DbSmsEmployee(drReader)
                End If
            Finally
                drReader.Close()
            End Try
        End Using

        Return tReturn
    End Function

    Protected Shared Async Function LoadFromCommandListAsync(ByVal scCommand As SqlCommand) As Task(Of List(Of DbSmsEmployee))
        ' Awaitable form of LoadFromCommandList; an empty result gives an empty list.
        Dim lstReturn As New List(Of DbSmsEmployee)

        Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
            Try
                Do While Await drReader.ReadAsync()
                    lstReturn.Add(New DbSmsEmployee(drReader))
                Loop
            Finally
                drReader.Close()
            End Try
        End Using

        Return lstReturn
    End Function

    ' ASYNC SELECT

    Public Shared Async Function GetCountAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            ' The awaited scalar is cast to Integer just as in GetCount.
            Return CType(Await LoadFromScalarAsync(scCommand), Integer)
        End Using
    End Function

    Public Shared Async Function LoadAllAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsEmployee))
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            ' Same unfiltered, unsorted query as LoadAll.
            Return Await LoadFromCommandListAsync(scCommand)
        End Using
    End Function

    Public Shared Async Function LoadByIDAsync(ByVal intEmployeeID As Integer, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsEmployee)
        ' Same parameterised lookup as LoadByID; the result is Nothing when no row matches.
        Using scCommand As SqlCommand = CreateSelect( _
            New String() {"[EmployeeID] = @EmployeeID"}, _
            New SqlParameter() { _
                CreateParam("@EmployeeID", SqlDbType.Int, intEmployeeID)}, _
            Nothing, _
            scConnection, _
            stTransaction)

            Return Await LoadFromCommandAsync(scCommand)
        End Using
    End Function

    ' ASYNC INSERT, UPDATE AND DELETE

    Public Async Function SaveAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
        ' Same decision as Save: insert when new, update when dirty, otherwise send nothing.
        If m_blnIsNew Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                Me.SetParamsInsert(scCommand)
                ' The awaited scalar is the identity from @Output. Flags are cleared only after it
                ' returns without an exception.
                Me.EmployeeID = CType(Await scCommand.ExecuteScalarAsync(), Integer)
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                Me.SetParamsUpdate(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Function

    Public Async Function DeleteAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
        ' As with Delete, a record that was never saved sends nothing, and its flags are
        ' unchanged.
        If Not m_blnIsNew Then
            Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
                Me.SetParamsDelete(scCommand)
                Await scCommand.ExecuteNonQueryAsync()
            End Using
        End If
    End Function

    ' ASYNC SAVE AND SYNC COLLECTIONS

    Public Shared Async Function SaveAsync(ByVal lstRecords As List(Of DbSmsEmployee), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        ' Same selection as Save(list): only new or dirty records are merged, with delete
        ' disabled.
        Dim lstToSave As New LinkedList(Of DbSmsEmployee)

        For Each tRecord As DbSmsEmployee In lstRecords
            If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then
                lstToSave.AddLast(tRecord)
            End If
        Next

        Return Await BulkMergeAsync(lstToSave.ToArray(), True, True, False, scConnection, stTransaction)
    End Function

    Public Shared Async Function SyncAsync(ByVal lstRecords As List(Of DbSmsEmployee), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
        ' As with Sync, every Employee row absent from the list is deleted.
        Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
    End Function

    Public Shared Async Function DeleteAsync(ByVal lstRecords As List(Of DbSmsEmployee), ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
        ' Returns the affected-row count from BulkDeleteAsync; record flags are left untouched.
        Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)
    End Function
End Class

' Reads and writes rows of the SQL Server table [OrdersDelivery] through one object per row, and
' tracks whether each object is new or has been changed since it was loaded or saved. Property
' setters set the dirty flag and raise PropertyChanged. The reader constructors fill the fields
' from query results. Single-record Save issues an INSERT or an UPDATE depending on those flags.
' Bulk Save, Sync and Delete first create a session temp table named #Source, bulk-copy the
' records into it, run a MERGE or a joined DELETE against it, and then drop it. The Async region
' repeats the same sequences with awaited ADO.NET calls.
Imports System.Data.SqlClient
Imports Valtatia.SMSOrders.Data
Imports System.ComponentModel

''' <summary>
''' Holds one [OrdersDelivery] row plus two flags that decide which SQL statement a save produces:
''' m_blnIsNew leads to an INSERT, and m_blnIsDirty alone leads to an UPDATE. Records built by
''' either reader constructor start with both flags False, so they count as existing, unchanged
''' rows.
''' </summary>
Friend Class DbSmsOrderDelivery
	Implements INotifyPropertyChanged
	''' <summary>
	''' Every setter raises this event after it stores a value that differs from the old one, so
	''' bound UI sees only real changes.
	''' </summary>
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' Assigned to SqlCommand.CommandTimeout, which ADO.NET counts in seconds, on every command
	''' this class builds.
	''' </summary>
	Public Const SQLTIMEOUT As Integer = 30000

	''' <summary>
	''' Serves as the name of the extra DataTable column that carries each record's dirty flag into
	''' #Source. The MERGE also uses it to decide which matched rows to update, so it must equal the
	''' literal [__MODIFIED__] column written in the CREATE TABLE text.
	''' </summary>
	Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

#Region " Table Structure"
	''' <summary>
	''' Primary key used in the WHERE clause of UPDATE and DELETE, and as the join key of the bulk
	''' MERGE and the bulk DELETE.
	''' </summary>
	Private m_gOrderDeliveryID As Guid
	Private m_intOrderID As Integer
	''' <summary>
	''' Nullable fields map columns that may hold NULL; when they are Nothing, they are written back
	''' as DBNull.Value.
	''' </summary>
	Private m_lngOnlineOrderID As Long?
	Private m_strOrderDeliveryEmail As String
	Private m_strOrderDeliveryCompanyName As String
	Private m_strOrderDeliveryFirstName As String
	Private m_strOrderDeliveryLastName As String
	Private m_strOrderDeliveryAddress1 As String
	Private m_strOrderDeliveryAddress2 As String
	Private m_strOrderDeliveryCity As String
	Private m_strOrderDeliveryState As String
	Private m_strOrderDeliveryCountry As String
	Private m_strOrderDeliveryPostcode As String
	Private m_strOrderDeliveryPhone As String
	Private m_blnOrderDeliveryAllowMarketing As Boolean
	Private m_blnOrderDeliveryCompleted As Boolean?
	Private m_blnOrderDeliveryPaid As Boolean?
	Private m_strOrderDeliveryPaymentReference As String
		Private m_decOrderDeliveryPaymentAmount As Decimal?
	Private m_strOrderDeliveryExternalIdentifier As String

	''' <summary>
	''' True only for objects made with the parameterless constructor and not yet saved; Save
	''' inserts such a record, and the instance Delete ignores it.
	''' </summary>
	Private m_blnIsNew As Boolean
	''' <summary>
	''' Set by every setter except OrderDeliveryID, and cleared after a successful save. The bulk
	''' merge copies it into the __MODIFIED__ column to choose which matched rows get updated.
	''' </summary>
	Private m_blnIsDirty As Boolean
#End Region

#Region " Table Information"
    ''' <summary>
    ''' Bracketed column names in the same order as the SELECT list in CreateSelect and the fixed
    ''' ordinals read by the protected reader constructor.
    ''' </summary>
    Public Shared ReadOnly EscapedSelectFields() As String = New String() { _
            "[OrderDeliveryID]", _
            "[OrderID]", _
            "[OnlineOrderID]", _
            "[OrderDeliveryEmail]", _
            "[OrderDeliveryCompanyName]", _
            "[OrderDeliveryFirstName]", _
            "[OrderDeliveryLastName]", _
            "[OrderDeliveryAddress1]", _
            "[OrderDeliveryAddress2]", _
            "[OrderDeliveryCity]", _
            "[OrderDeliveryState]", _
            "[OrderDeliveryCountry]", _
            "[OrderDeliveryPostcode]", _
            "[OrderDeliveryPhone]", _
            "[OrderDeliveryAllowMarketing]", _
            "[OrderDeliveryCompleted]", _
            "[OrderDeliveryPaid]", _
            "[OrderDeliveryPaymentReference]", _
            "[OrderDeliveryPaymentAmount]", _
            "[OrderDeliveryExternalIdentifier]"}
#End Region

#Region " Properties"
    ''' <summary>
    ''' Gets or sets the OrderDeliveryID value.
    ''' </summary>        
    Public Property OrderDeliveryID() As Guid
        Get
            Return m_gOrderDeliveryID
        End Get
        Set(ByVal value As Guid)
            ' Unlike the other setters, this one leaves m_blnIsDirty untouched, so changing only
            ' the ID does not by itself make Save issue an UPDATE.
            If Not Object.Equals(m_gOrderDeliveryID, value) Then
                m_gOrderDeliveryID = value
                RaisePropertyChanged("OrderDeliveryID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderID value.
    ''' </summary>
    Public Property OrderID() As Integer
        Get
            Return m_intOrderID
        End Get
        Set(ByVal value As Integer)
            ' Object.Equals boxes both values and compares them by value, so setting the same
            ' number again neither marks the record dirty nor raises the event.
            If Not Object.Equals(m_intOrderID, value) Then
                m_intOrderID = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OnlineOrderID value.
    ''' </summary>        
    Public Property OnlineOrderID() As Long?
        Get
            Return m_lngOnlineOrderID
        End Get
        Set(ByVal value As Long?)
            If Not Object.Equals(m_lngOnlineOrderID, value) Then
                m_lngOnlineOrderID = value
                m_blnIsDirty = True
                RaisePropertyChanged("OnlineOrderID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryEmail value.
    ''' </summary>
    Public Property OrderDeliveryEmail() As String
        Get
            Return m_strOrderDeliveryEmail
        End Get
        Set(ByVal value As String)
            ' String equality here is ordinal and case-sensitive, so changing "a@x" to "A@x"
            ' counts as a change and marks the record dirty.
            If Not Object.Equals(m_strOrderDeliveryEmail, value) Then
                m_strOrderDeliveryEmail = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryEmail")
            End If
        End Set
    End Property

	 ''' <summary>
	 ''' Gets or sets the OrderDeliveryCompanyName value.
	 ''' </summary>
	 Public Property OrderDeliveryCompanyName() As String
		 Get
			Return m_strOrderDeliveryCompanyName
		End Get
		 Set(ByVal value As String)
			 If Not Object.Equals(m_strOrderDeliveryCompanyName, value) Then
				 m_strOrderDeliveryCompanyName = value
				 m_blnIsDirty = True
				 RaisePropertyChanged("OrderDeliveryCompanyName")
			 End If
		 End Set
	 End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryFirstName value.
    ''' </summary>
    Public Property OrderDeliveryFirstName() As String
        Get
            Return m_strOrderDeliveryFirstName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryFirstName, value) Then
                m_strOrderDeliveryFirstName = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryFirstName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryLastName value.
    ''' </summary>
    Public Property OrderDeliveryLastName() As String
        Get
            Return m_strOrderDeliveryLastName
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryLastName, value) Then
                m_strOrderDeliveryLastName = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryLastName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryAddress1 value.
    ''' </summary>
    Public Property OrderDeliveryAddress1() As String
        Get
            Return m_strOrderDeliveryAddress1
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryAddress1, value) Then
                m_strOrderDeliveryAddress1 = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryAddress1")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryAddress2 value.
    ''' </summary>
    Public Property OrderDeliveryAddress2() As String
        Get
            Return m_strOrderDeliveryAddress2
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryAddress2, value) Then
                m_strOrderDeliveryAddress2 = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryAddress2")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryCity value.
    ''' </summary>
    Public Property OrderDeliveryCity() As String
        Get
            Return m_strOrderDeliveryCity
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryCity, value) Then
                m_strOrderDeliveryCity = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryCity")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryState value.
    ''' </summary>
    Public Property OrderDeliveryState() As String
        Get
            Return m_strOrderDeliveryState
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryState, value) Then
                m_strOrderDeliveryState = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryState")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryCountry value.
    ''' </summary>
    Public Property OrderDeliveryCountry() As String
        Get
            Return m_strOrderDeliveryCountry
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryCountry, value) Then
                m_strOrderDeliveryCountry = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryCountry")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryPostcode value.
    ''' </summary>
    Public Property OrderDeliveryPostcode() As String
        Get
            Return m_strOrderDeliveryPostcode
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryPostcode, value) Then
                m_strOrderDeliveryPostcode = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryPostcode")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryPhone value.
    ''' </summary>
    Public Property OrderDeliveryPhone() As String
        Get
            Return m_strOrderDeliveryPhone
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryPhone, value) Then
                m_strOrderDeliveryPhone = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryPhone")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryAllowMarketing value.
    ''' </summary>
    Public Property OrderDeliveryAllowMarketing() As Boolean
        Get
            Return m_blnOrderDeliveryAllowMarketing
        End Get
        Set(ByVal value As Boolean)
            ' A Boolean set to its current value, for example False to False, is skipped, so the
            ' dirty flag reflects only real changes.
            If Not Object.Equals(m_blnOrderDeliveryAllowMarketing, value) Then
                m_blnOrderDeliveryAllowMarketing = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryAllowMarketing")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryCompleted value.
    ''' </summary>        
    Public Property OrderDeliveryCompleted() As Boolean?
        Get
            Return m_blnOrderDeliveryCompleted
        End Get
        Set(ByVal value As Boolean?)
            ' A Boolean? with no value boxes to Nothing, so Nothing compared with Nothing is equal
            ' and no change is recorded; Nothing compared with False is a change.
            If Not Object.Equals(m_blnOrderDeliveryCompleted, value) Then
                m_blnOrderDeliveryCompleted = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryCompleted")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryPaid value.
    ''' </summary>        
    Public Property OrderDeliveryPaid() As Boolean?
        Get
            Return m_blnOrderDeliveryPaid
        End Get
        Set(ByVal value As Boolean?)
            If Not Object.Equals(m_blnOrderDeliveryPaid, value) Then
                m_blnOrderDeliveryPaid = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryPaid")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryPaymentReference value.
    ''' </summary>
    Public Property OrderDeliveryPaymentReference() As String
        Get
            Return m_strOrderDeliveryPaymentReference
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryPaymentReference, value) Then
                m_strOrderDeliveryPaymentReference = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryPaymentReference")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryPaymentAmount value.
    ''' </summary>        
		Public Property OrderDeliveryPaymentAmount() As Decimal?
			Get
				Return m_decOrderDeliveryPaymentAmount
			End Get
			Set(ByVal value As Decimal?)
				' Decimal equality ignores scale, so replacing 1.0 with 1.00 is not treated as a
				' change and does not mark the record dirty.
				If Not Object.Equals(m_decOrderDeliveryPaymentAmount, value) Then
					m_decOrderDeliveryPaymentAmount = value
					m_blnIsDirty = True
					RaisePropertyChanged("OrderDeliveryPaymentAmount")
				End If
			End Set
		End Property

    ''' <summary>
    ''' Gets or sets the OrderDeliveryExternalIdentifier value.
    ''' </summary>
    Public Property OrderDeliveryExternalIdentifier() As String
        Get
            Return m_strOrderDeliveryExternalIdentifier
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(m_strOrderDeliveryExternalIdentifier, value) Then
                m_strOrderDeliveryExternalIdentifier = value
                m_blnIsDirty = True
                RaisePropertyChanged("OrderDeliveryExternalIdentifier")
            End If
        End Set
    End Property


#End Region

#Region " Methods"

    ''' <summary>
    ''' Creates a new instance of the DbSmsOrderDelivery class.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' The key is generated on the client, so a new record already has its final ID before the
        ' INSERT runs and can be matched by the bulk MERGE.
        m_gOrderDeliveryID = Guid.NewGuid()

        ' This is the only place m_blnIsNew becomes True; the first successful save clears it.
        m_blnIsNew = True
    End Sub

    ''' <summary>
    ''' Creates a new instance of the DbSmsOrderDelivery class and populates by SqlDataReader, ordered by column ordinals (indexes).
    ''' </summary>
    Protected Sub New(drReader As SqlDataReader)
        ' Reads columns by fixed position, so the reader must return the columns in CreateSelect's
        ' order: 0 is OrderDeliveryID through 19 is OrderDeliveryExternalIdentifier.
        ' LoadFromCommand and LoadFromCommandList rely on this.
        MyBase.New()

        m_gOrderDeliveryID = If(drReader(0), CType(Nothing, Guid))
        m_intOrderID = CType(drReader(1), Integer)
        ' Nullable columns are checked with IsDBNull first, because casting DBNull.Value to Long
        ' would throw; a NULL becomes a Long? with no value.
        m_lngOnlineOrderID = If(Not drReader.IsDBNull(2), CType(drReader(2), Long), CType(Nothing, Long?))
        m_strOrderDeliveryEmail = CType(drReader(3), String)
        m_strOrderDeliveryCompanyName = CType(drReader(4), String)
        m_strOrderDeliveryFirstName = CType(drReader(5), String)
        m_strOrderDeliveryLastName = CType(drReader(6), String)
        m_strOrderDeliveryAddress1 = CType(drReader(7), String)
        m_strOrderDeliveryAddress2 = CType(drReader(8), String)
        m_strOrderDeliveryCity = CType(drReader(9), String)
        m_strOrderDeliveryState = CType(drReader(10), String)
        m_strOrderDeliveryCountry = CType(drReader(11), String)
        m_strOrderDeliveryPostcode = CType(drReader(12), String)
        m_strOrderDeliveryPhone = CType(drReader(13), String)
        ' Non-nullable columns are cast directly, so the table must not return NULL here.
        m_blnOrderDeliveryAllowMarketing = CType(drReader(14), Boolean)
        m_blnOrderDeliveryCompleted = If(Not drReader.IsDBNull(15), CType(drReader(15), Boolean), CType(Nothing, Boolean?))
        m_blnOrderDeliveryPaid = If(Not drReader.IsDBNull(16), CType(drReader(16), Boolean), CType(Nothing, Boolean?))
        ' Nullable string columns become Nothing for NULL, and SetParamsInsert and SetParamsUpdate
        ' turn Nothing back into DBNull.Value.
        m_strOrderDeliveryPaymentReference = If(drReader.IsDBNull(17), Nothing, CType(drReader(17), String))
        m_decOrderDeliveryPaymentAmount = If(Not drReader.IsDBNull(18), CType(drReader(18), Decimal), CType(Nothing, Decimal?))
        m_strOrderDeliveryExternalIdentifier = If(drReader.IsDBNull(19), Nothing, CType(drReader(19), String))
    End Sub

    ''' <summary>
    ''' Creates a new instance of the DbSmsOrderDelivery class and populates by SqlDataReader, ordered by column names.
    ''' </summary>
    Public Sub New(drReader As SqlDataReader, oOrdinals As Ordinals)
        MyBase.New()

        ' Reads columns by name-derived ordinals for queries whose column list or order differs
        ' from CreateSelect. Each field whose ordinal is -1 (not found) keeps its default:
        ' Guid.Empty, 0, False or Nothing.
        If oOrdinals.FieldOrderDeliveryID > -1 Then m_gOrderDeliveryID = If(drReader(oOrdinals.FieldOrderDeliveryID), CType(Nothing, Guid))
        If oOrdinals.FieldOrderID > -1 Then m_intOrderID = CType(drReader(oOrdinals.FieldOrderID), Integer)
        If oOrdinals.FieldOnlineOrderID > -1 Then m_lngOnlineOrderID = If(Not drReader.IsDBNull(oOrdinals.FieldOnlineOrderID), CType(drReader(oOrdinals.FieldOnlineOrderID), Long), CType(Nothing, Long?))
        If oOrdinals.FieldOrderDeliveryEmail > -1 Then m_strOrderDeliveryEmail = CType(drReader(oOrdinals.FieldOrderDeliveryEmail), String)
		  If oOrdinals.FieldOrderDeliveryCompanyName > -1 Then m_strOrderDeliveryCompanyName = CType(drReader(oOrdinals.FieldOrderDeliveryCompanyName), String)
		  If oOrdinals.FieldOrderDeliveryFirstName > -1 Then m_strOrderDeliveryFirstName = CType(drReader(oOrdinals.FieldOrderDeliveryFirstName), String)
        If oOrdinals.FieldOrderDeliveryLastName > -1 Then m_strOrderDeliveryLastName = CType(drReader(oOrdinals.FieldOrderDeliveryLastName), String)
        If oOrdinals.FieldOrderDeliveryAddress1 > -1 Then m_strOrderDeliveryAddress1 = CType(drReader(oOrdinals.FieldOrderDeliveryAddress1), String)
        If oOrdinals.FieldOrderDeliveryAddress2 > -1 Then m_strOrderDeliveryAddress2 = CType(drReader(oOrdinals.FieldOrderDeliveryAddress2), String)
        If oOrdinals.FieldOrderDeliveryCity > -1 Then m_strOrderDeliveryCity = CType(drReader(oOrdinals.FieldOrderDeliveryCity), String)
        If oOrdinals.FieldOrderDeliveryState > -1 Then m_strOrderDeliveryState = CType(drReader(oOrdinals.FieldOrderDeliveryState), String)
        If oOrdinals.FieldOrderDeliveryCountry > -1 Then m_strOrderDeliveryCountry = CType(drReader(oOrdinals.FieldOrderDeliveryCountry), String)
        If oOrdinals.FieldOrderDeliveryPostcode > -1 Then m_strOrderDeliveryPostcode = CType(drReader(oOrdinals.FieldOrderDeliveryPostcode), String)
        If oOrdinals.FieldOrderDeliveryPhone > -1 Then m_strOrderDeliveryPhone = CType(drReader(oOrdinals.FieldOrderDeliveryPhone), String)
        If oOrdinals.FieldOrderDeliveryAllowMarketing > -1 Then m_blnOrderDeliveryAllowMarketing = CType(drReader(oOrdinals.FieldOrderDeliveryAllowMarketing), Boolean)
        If oOrdinals.FieldOrderDeliveryCompleted > -1 Then m_blnOrderDeliveryCompleted = If(Not drReader.IsDBNull(oOrdinals.FieldOrderDeliveryCompleted), CType(drReader(oOrdinals.FieldOrderDeliveryCompleted), Boolean), CType(Nothing, Boolean?))
        If oOrdinals.FieldOrderDeliveryPaid > -1 Then m_blnOrderDeliveryPaid = If(Not drReader.IsDBNull(oOrdinals.FieldOrderDeliveryPaid), CType(drReader(oOrdinals.FieldOrderDeliveryPaid), Boolean), CType(Nothing, Boolean?))
        If oOrdinals.FieldOrderDeliveryPaymentReference > -1 Then m_strOrderDeliveryPaymentReference = If(drReader.IsDBNull(oOrdinals.FieldOrderDeliveryPaymentReference), Nothing, CType(drReader(oOrdinals.FieldOrderDeliveryPaymentReference), String))
        If oOrdinals.FieldOrderDeliveryPaymentAmount > -1 Then m_decOrderDeliveryPaymentAmount = If(Not drReader.IsDBNull(oOrdinals.FieldOrderDeliveryPaymentAmount), CType(drReader(oOrdinals.FieldOrderDeliveryPaymentAmount), Decimal), CType(Nothing, Decimal?))
        If oOrdinals.FieldOrderDeliveryExternalIdentifier > -1 Then m_strOrderDeliveryExternalIdentifier = If(drReader.IsDBNull(oOrdinals.FieldOrderDeliveryExternalIdentifier), Nothing, CType(drReader(oOrdinals.FieldOrderDeliveryExternalIdentifier), String))
    End Sub


    ''' <summary>
    ''' All setters route through this so the sender is always this instance and the argument
    ''' carries the property name.
    ''' </summary>
    Protected Sub RaisePropertyChanged(strPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
    End Sub


    ''' <summary>
    ''' Parameters are filled by index, so index n must be the nth parameter added in CreateInsert;
    ''' adding or reordering a column means changing both methods together.
    ''' </summary>
    Protected Sub SetParamsInsert(scCommand As SqlCommand)
        scCommand.Parameters(0).Value = m_gOrderDeliveryID
        scCommand.Parameters(1).Value = m_intOrderID
        ' ADO.NET treats a parameter whose Value is Nothing as not supplied, so empty nullable
        ' values are sent as DBNull.Value to store NULL.
        scCommand.Parameters(2).Value = If(m_lngOnlineOrderID IsNot Nothing, CType(m_lngOnlineOrderID, Object), DBNull.Value)
        scCommand.Parameters(3).Value = m_strOrderDeliveryEmail
	scCommand.Parameters(4).Value = m_strOrderDeliveryCompanyName
	scCommand.Parameters(5).Value = m_strOrderDeliveryFirstName
	scCommand.Parameters(6).Value = m_strOrderDeliveryLastName
	scCommand.Parameters(7).Value = m_strOrderDeliveryAddress1
	scCommand.Parameters(8).Value = m_strOrderDeliveryAddress2
	scCommand.Parameters(9).Value = m_strOrderDeliveryCity
	scCommand.Parameters(10).Value = m_strOrderDeliveryState
	scCommand.Parameters(11).Value = m_strOrderDeliveryCountry
	scCommand.Parameters(12).Value = m_strOrderDeliveryPostcode
	scCommand.Parameters(13).Value = m_strOrderDeliveryPhone
	scCommand.Parameters(14).Value = m_blnOrderDeliveryAllowMarketing
	scCommand.Parameters(15).Value = If(m_blnOrderDeliveryCompleted IsNot Nothing, CType(m_blnOrderDeliveryCompleted, Object), DBNull.Value)
	scCommand.Parameters(16).Value = If(m_blnOrderDeliveryPaid IsNot Nothing, CType(m_blnOrderDeliveryPaid, Object), DBNull.Value)
	' The two CType calls give both branches the type Object so If can choose between DBNull and a
	' String.
	scCommand.Parameters(17).Value = If(m_strOrderDeliveryPaymentReference Is Nothing, CType(DBNull.Value, Object), CType(m_strOrderDeliveryPaymentReference, Object))
	scCommand.Parameters(18).Value = If(m_decOrderDeliveryPaymentAmount IsNot Nothing, CType(m_decOrderDeliveryPaymentAmount, Object), DBNull.Value)
	scCommand.Parameters(19).Value = If(m_strOrderDeliveryExternalIdentifier Is Nothing, CType(DBNull.Value, Object), CType(m_strOrderDeliveryExternalIdentifier, Object))
	End Sub


	''' <summary>
	''' Indexes follow the parameter order in CreateUpdate, where index 0 is the key. SqlClient
	''' binds text-command parameters by name, so the key still feeds the WHERE clause even though
	''' it comes first.
	''' </summary>
	Protected Sub SetParamsUpdate(scCommand As SqlCommand)
		scCommand.Parameters(0).Value = m_gOrderDeliveryID
		scCommand.Parameters(1).Value = m_intOrderID
		scCommand.Parameters(2).Value = If(m_lngOnlineOrderID IsNot Nothing, CType(m_lngOnlineOrderID, Object), DBNull.Value)
		scCommand.Parameters(3).Value = m_strOrderDeliveryEmail
		scCommand.Parameters(4).Value = m_strOrderDeliveryCompanyName
		scCommand.Parameters(5).Value = m_strOrderDeliveryFirstName
		scCommand.Parameters(6).Value = m_strOrderDeliveryLastName
		scCommand.Parameters(7).Value = m_strOrderDeliveryAddress1
		scCommand.Parameters(8).Value = m_strOrderDeliveryAddress2
		scCommand.Parameters(9).Value = m_strOrderDeliveryCity
		scCommand.Parameters(10).Value = m_strOrderDeliveryState
		scCommand.Parameters(11).Value = m_strOrderDeliveryCountry
		scCommand.Parameters(12).Value = m_strOrderDeliveryPostcode
		scCommand.Parameters(13).Value = m_strOrderDeliveryPhone
		scCommand.Parameters(14).Value = m_blnOrderDeliveryAllowMarketing
		scCommand.Parameters(15).Value = If(m_blnOrderDeliveryCompleted IsNot Nothing, CType(m_blnOrderDeliveryCompleted, Object), DBNull.Value)
		scCommand.Parameters(16).Value = If(m_blnOrderDeliveryPaid IsNot Nothing, CType(m_blnOrderDeliveryPaid, Object), DBNull.Value)
		scCommand.Parameters(17).Value = If(m_strOrderDeliveryPaymentReference Is Nothing, CType(DBNull.Value, Object), CType(m_strOrderDeliveryPaymentReference, Object))
		scCommand.Parameters(18).Value = If(m_decOrderDeliveryPaymentAmount IsNot Nothing, CType(m_decOrderDeliveryPaymentAmount, Object), DBNull.Value)
		scCommand.Parameters(19).Value = If(m_strOrderDeliveryExternalIdentifier Is Nothing, CType(DBNull.Value, Object), CType(m_strOrderDeliveryExternalIdentifier, Object))
	End Sub


	''' <summary>
	''' Fills only the key parameter that CreateDelete declares.
	''' </summary>
	Protected Sub SetParamsDelete(scCommand As SqlCommand)
		scCommand.Parameters(0).Value = m_gOrderDeliveryID
	End Sub

    ''' <summary>
    ''' Column positions follow CreateBulkMergeTable; the [__RecordIndex__] identity column is left
    ''' out so the server numbers rows in upload order.
    ''' </summary>
    Protected Sub SetRowMerge(drRow As DataRow)
        drRow(0) = m_gOrderDeliveryID
        drRow(1) = m_intOrderID
        drRow(2) = If(m_lngOnlineOrderID IsNot Nothing, CType(m_lngOnlineOrderID, Object), DBNull.Value)
		drRow(3) = m_strOrderDeliveryEmail
		drRow(4) = m_strOrderDeliveryCompanyName
		drRow(5) = m_strOrderDeliveryFirstName
		drRow(6) = m_strOrderDeliveryLastName
		drRow(7) = m_strOrderDeliveryAddress1
		drRow(8) = m_strOrderDeliveryAddress2
		drRow(9) = m_strOrderDeliveryCity
		drRow(10) = m_strOrderDeliveryState
		drRow(11) = m_strOrderDeliveryCountry
		drRow(12) = m_strOrderDeliveryPostcode
		drRow(13) = m_strOrderDeliveryPhone
		drRow(14) = m_blnOrderDeliveryAllowMarketing
        drRow(15) = If(m_blnOrderDeliveryCompleted IsNot Nothing, CType(m_blnOrderDeliveryCompleted, Object), DBNull.Value)
		drRow(16) = If(m_blnOrderDeliveryPaid IsNot Nothing, CType(m_blnOrderDeliveryPaid, Object), DBNull.Value)
		drRow(17) = If(m_strOrderDeliveryPaymentReference Is Nothing, CType(DBNull.Value, Object), CType(m_strOrderDeliveryPaymentReference, Object))
		drRow(18) = If(m_decOrderDeliveryPaymentAmount IsNot Nothing, CType(m_decOrderDeliveryPaymentAmount, Object), DBNull.Value)
		drRow(19) = If(m_strOrderDeliveryExternalIdentifier Is Nothing, CType(DBNull.Value, Object), CType(m_strOrderDeliveryExternalIdentifier, Object))

		' Column 20 is the __MODIFIED__ flag. The MERGE updates a matched row only when this is
		' True, while unmatched source rows are inserted whatever its value.
		drRow(20) = m_blnIsDirty
    End Sub


    ''' <summary>
    ''' Only the key is needed, because CreateBulkDelete joins on OrderDeliveryID alone.
    ''' </summary>
    Protected Sub SetRowDelete(drRow As DataRow)
        drRow(0) = m_gOrderDeliveryID
    End Sub


    ''' <summary>
    ''' Counts every row in [OrdersDelivery]; CreateCount with no filters builds a plain SELECT
    ''' COUNT(*).
    ''' </summary>
    Public Shared Function GetCount(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
            ' COUNT(*) returns an int, so the scalar converts directly to Integer.
            Return CType(LoadFromScalar(scCommand), Integer)
        End Using
    End Function


    ''' <summary>
    ''' Loads every row with no filter or sort, so the list order is whatever the server returns.
    ''' </summary>
    Public Shared Function LoadAll(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbSmsOrderDelivery)
        Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
            Return LoadFromCommandList(scCommand)
        End Using
    End Function


    ''' <summary>
    ''' Returns Nothing when no row has this key; otherwise it returns the first row read.
    ''' </summary>
    Public Shared Function LoadByID(gOrderDeliveryID As Guid, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbSmsOrderDelivery
        ' The key goes in as a typed UniqueIdentifier parameter rather than text inside the filter
        ' string.
        Using scCommand As SqlCommand = CreateSelect({"[OrderDeliveryID] = @OrderDeliveryID"}, _
            {CreateParam("@OrderDeliveryID", SqlDbType.UniqueIdentifier, gOrderDeliveryID)}, Nothing, _
            scConnection, stTransaction)
            Return LoadFromCommand(scCommand)
        End Using
    End Function

#If Not MYSQL_BULKMERGE Then
    ''' <summary>
    ''' Compiled only when MYSQL_BULKMERGE is not defined. A new record is inserted, a dirty
    ''' existing record is updated, and a record that is neither causes no database call.
    ''' </summary>
    Public Sub Save(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        If m_blnIsNew Then
            Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
                SetParamsInsert(scCommand)

                scCommand.ExecuteNonQuery()

                ' Flags are cleared only after ExecuteNonQuery returns; if it throws, the record
                ' stays new and a retry inserts again.
                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        ElseIf m_blnIsDirty Then
            ' Runs only for loaded or previously saved records whose fields changed through a
            ' setter.
            Using scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)
                SetParamsUpdate(scCommand)

                scCommand.ExecuteNonQuery()

                m_blnIsNew = False
                m_blnIsDirty = False
            End Using
        End If
    End Sub
#End If

#If Not MYSQL_BULKMERGE Then
    ''' <summary>
    ''' Compiled only when MYSQL_BULKMERGE is not defined.
    ''' </summary>
    Public Sub Delete(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
        ' A record that was never saved has no row to remove, so no command is sent.
        If m_blnIsNew Then Exit Sub

        Using scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)
            SetParamsDelete(scCommand)

            ' The flags are not changed after the delete, so calling Save on this object
            ' afterwards does nothing unless a property is changed first.
            scCommand.ExecuteNonQuery()
        End Using
    End Sub
#End If

    ''' <summary>
    ''' Sends only new or dirty records, and the merge runs with delete turned off, so rows missing
    ''' from the list are left alone. The returned Changes counts the inserts and updates the MERGE
    ''' reported.
    ''' </summary>
    Public Shared Function Save(lstRecords As List(Of DbSmsOrderDelivery), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
        Dim atToSave As New LinkedList(Of DbSmsOrderDelivery)
        For Each tRecord As DbSmsOrderDelivery In lstRecords
            ' Unchanged records are filtered out before upload; an empty result still creates,
            ' merges and drops #Source and returns all-zero counts.
            If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then atToSave.AddLast(tRecord)
        Next

        Return BulkMerge(atToSave.ToArray(), True, True, False, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Makes the table match the list: records not in the table are inserted, dirty records are
    ''' updated, and every table row whose key is not in the list is deleted. An empty list
    ''' therefore deletes every row in [OrdersDelivery].
    ''' </summary>
    Public Shared Function Sync(lstRecords As List(Of DbSmsOrderDelivery), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
        Return BulkMerge(lstRecords.ToArray, True, True, True, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Deletes each table row whose key appears in the list and returns the number of rows the
    ''' DELETE affected. It does not change the records' flags.
    ''' </summary>
    Public Shared Function Delete(lstRecords As List(Of DbSmsOrderDelivery), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
        Return BulkDelete(lstRecords.ToArray, scConnection, stTransaction)
    End Function

    ''' <summary>
    ''' Runs the whole bulk sequence on one connection: create #Source, upload, MERGE, then drop.
    ''' #Source is a session temp table, so every step must share the same open connection and
    ''' transaction, and only one such operation per session can run at a time.
    ''' </summary>
    Private Shared Function BulkMerge(atRecords As DbSmsOrderDelivery(), _
                                      blnInsert As Boolean, _
                                      blnUpdate As Boolean, _
                                      blnDelete As Boolean, _
                                      scConnection As SqlConnection, _
                                      stTransaction As SqlTransaction) As Changes
        ' Runs before the Try, so if creation fails there is no table to drop and the Finally is
        ' never reached.
        CreateMergeSourceTempTable(scConnection, stTransaction)

        ' MERGE raises an error when one target row matches more than one source row, so the
        ' records passed in must have distinct OrderDeliveryID values.
        Try
            UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

            Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
                BulkMerge = ProcessMerge(atRecords, scMerge, scConnection, stTransaction)
            End Using
        Finally
            ' Drops #Source even when the upload or the MERGE throws, so a later bulk call on the
            ' same session can create it again.
            DropSourceTempTable(scConnection, stTransaction)
        End Try

        ' Reached only when the merge succeeded. Every uploaded record, including non-dirty ones
        ' passed to Sync, becomes existing and clean.
        For Each tRecord As DbSmsOrderDelivery In atRecords
            tRecord.m_blnIsNew = False
            tRecord.m_blnIsDirty = False
        Next
    End Function

    ''' <summary>
    ''' Same create, bulk copy, act and drop sequence as BulkMerge, using a one-column #Source that
    ''' holds only keys.
    ''' </summary>
    Private Shared Function BulkDelete(atRecords As DbSmsOrderDelivery(), _
                                       scConnection As SqlConnection, _
                                       stTransaction As SqlTransaction) As Integer
        ' Creates the key-only variant of #Source; it must line up with the single column in
        ' CreateBulkDeleteTable.
        CreateDeleteSourceTempTable(scConnection, stTransaction)

        Try
            Using dtSource As DataTable = CreateBulkDeleteTable()
                Dim drRow As DataRow
                For Each tRecord As DbSmsOrderDelivery In atRecords
                    drRow = dtSource.NewRow
                    tRecord.SetRowDelete(drRow)
                    dtSource.Rows.Add(drRow)
                Next

                ' Uses the caller's transaction so the copied rows are visible to the DELETE run
                ' next on the same connection.
                Using scBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                    scBulkCopy.DestinationTableName = "#Source"

                    For Each dcColumn As DataColumn In dtSource.Columns
                        ' Maps columns by name instead of position, so the DataTable's column
                        ' order need not match the temp table.
                        scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                    Next

                    scBulkCopy.WriteToServer(dtSource)
                End Using
            End Using

            Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
                ' Returns the affected-row count from the joined DELETE, which is the number of
                ' table rows removed.
                Return scDelete.ExecuteNonQuery()
            End Using
        Finally
            DropSourceTempTable(scConnection, stTransaction)
        End Try        
    End Function

    ''' <summary>
    ''' Reads the output of the MERGE, one row per affected target row with the action in column 0,
    ''' and counts each action. For example, output rows INSERT, UPDATE, INSERT give Inserted 2,
    ''' Updated 1, Deleted 0.
    ''' </summary>
    Private Shared Function ProcessMerge(atRecords As DbSmsOrderDelivery(), _
                                         scMerge As SqlCommand, _
                                         scConnection As SqlConnection, _
                                         stTransaction As SqlTransaction) As Changes
        Dim intIns As Integer, intUpd As Integer, intDel As Integer
        Using drReader As SqlDataReader = scMerge.ExecuteReader
            Try
                Do While drReader.Read
                    ' SQL Server reports $action in upper case; lowering it makes the comparison
                    ' independent of case, and any other value is ignored.
                    Select Case CStr(drReader(0)).ToLower
                        Case "insert"
                            intIns += 1

                        Case "update"
                            intUpd += 1

                        Case "delete"
                            intDel += 1
                    End Select
                Loop
            Finally
                drReader.Close()
            End Try
        End Using

        ' The Changes constructor derives Total from the three counts.
        Return New Changes(intIns, intUpd, intDel)
    End Function

    ''' <summary>
    ''' Builds one DataTable row per record through SetRowMerge, then streams the table into #Source
    ''' in a single bulk copy.
    ''' </summary>
    Private Shared Sub UploadMergeRecordsToTemp(atRecords As DbSmsOrderDelivery(), _
                                                scConnection As SqlConnection, _
                                                stTransaction As SqlTransaction)
        Using dtSource As DataTable = CreateBulkMergeTable()
            Dim drRow As DataRow
            For Each tRecord As DbSmsOrderDelivery In atRecords
                drRow = dtSource.NewRow
                tRecord.SetRowMerge(drRow)
                dtSource.Rows.Add(drRow)
            Next

            ' Rows go through the caller's transaction so the MERGE that follows in the same
            ' transaction reads them.
            Using scBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
                scBulkCopy.DestinationTableName = "#Source"

                For Each dcColumn As DataColumn In dtSource.Columns
                    ' Mapping by name means the unmapped [__RecordIndex__] identity column is
                    ' filled by the server, from 0 upward in row order.
                    scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
                Next

                scBulkCopy.WriteToServer(dtSource)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Mirrors the [OrdersDelivery] columns and adds two working columns: an identity index that
    ''' the MERGE OUTPUT clause returns, and the non-null modified flag.
    ''' </summary>
    Protected Shared Sub CreateMergeSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        ' The text column types match the parameter types in CreateInsert, with VARCHAR or
        ' NVARCHAR per column; DECIMAL(29,9) is wide enough for the payment amount values copied
        ' in.
        Const sqlSource As String = _
            "CREATE TABLE [#Source] (" & _
            "[OrderDeliveryID] UNIQUEIDENTIFIER, " & _
            "[OrderID] INT, " & _
            "[OnlineOrderID] BIGINT, " & _
            "[OrderDeliveryEmail] VARCHAR(MAX), " & _
            "[OrderDeliveryCompanyName] NVARCHAR(MAX), " & _
            "[OrderDeliveryFirstName] NVARCHAR(MAX), " & _
            "[OrderDeliveryLastName] NVARCHAR(MAX), " & _
            "[OrderDeliveryAddress1] NVARCHAR(MAX), " & _
            "[OrderDeliveryAddress2] NVARCHAR(MAX), " & _
            "[OrderDeliveryCity] NVARCHAR(MAX), " & _
            "[OrderDeliveryState] NVARCHAR(MAX), " & _
            "[OrderDeliveryCountry] NVARCHAR(MAX), " & _
            "[OrderDeliveryPostcode] NVARCHAR(MAX), " & _
            "[OrderDeliveryPhone] VARCHAR(MAX), " & _
            "[OrderDeliveryAllowMarketing] BIT, " & _
            "[OrderDeliveryCompleted] BIT, " & _
            "[OrderDeliveryPaid] BIT, " & _
            "[OrderDeliveryPaymentReference] VARCHAR(MAX), " & _
            "[OrderDeliveryPaymentAmount] DECIMAL(29,9), " & _
            "[OrderDeliveryExternalIdentifier] VARCHAR(MAX), " & _
            "[__RecordIndex__] BIGINT IDENTITY(0, 1), " & _
            "[__MODIFIED__] BIT NOT NULL)"

        Using scCommand As New SqlCommand(sqlSource, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Holds only keys for the bulk DELETE join.
    ''' </summary>
    Protected Shared Sub CreateDeleteSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Const sqlSource As String = _
            "CREATE TABLE [#Source] (" & _
            "[OrderDeliveryID] UNIQUEIDENTIFIER)"

        Using scCommand As New SqlCommand(sqlSource, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Needed because both temp-table layouts use the same name #Source and the table lives until
    ''' the session ends; the bulk methods call this in their Finally blocks.
    ''' </summary>
    Protected Shared Sub DropSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
        Const sqlSource As String = "DROP TABLE [#Source]"

        Using scCommand As New SqlCommand(sqlSource, scConnection, stTransaction)
            scCommand.CommandTimeout = SQLTIMEOUT
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Column names must match the #Source columns because the bulk copy maps by name, and the
    ''' order must match the indexes in SetRowMerge.
    ''' </summary>
    Private Shared Function CreateBulkMergeTable() As DataTable
        Dim dtTable As New DataTable("OrdersDelivery")
        With dtTable.Columns
            .Add("OrderDeliveryID", GetType(Guid))
            .Add("OrderID", GetType(Integer))
            .Add("OnlineOrderID", GetType(Long))
            .Add("OrderDeliveryEmail", GetType(String))
            .Add("OrderDeliveryCompanyName", GetType(String))
            .Add("OrderDeliveryFirstName", GetType(String))
            .Add("OrderDeliveryLastName", GetType(String))
            .Add("OrderDeliveryAddress1", GetType(String))
            .Add("OrderDeliveryAddress2", GetType(String))
            .Add("OrderDeliveryCity", GetType(String))
            .Add("OrderDeliveryState", GetType(String))
            .Add("OrderDeliveryCountry", GetType(String))
            .Add("OrderDeliveryPostcode", GetType(String))
            .Add("OrderDeliveryPhone", GetType(String))
            .Add("OrderDeliveryAllowMarketing", GetType(Boolean))
            .Add("OrderDeliveryCompleted", GetType(Boolean))
            .Add("OrderDeliveryPaid", GetType(Boolean))
            .Add("OrderDeliveryPaymentReference", GetType(String))
            .Add("OrderDeliveryPaymentAmount", GetType(Decimal))
            .Add("OrderDeliveryExternalIdentifier", GetType(String))
            ' Column 20, filled from m_blnIsDirty; it is declared NOT NULL in #Source, so every
            ' row must set it.
            .Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
        End With
        Return dtTable
    End Function

    ''' <summary>
    ''' Single key column, matching CreateDeleteSourceTempTable and SetRowDelete.
    ''' </summary>
    Private Shared Function CreateBulkDeleteTable() As DataTable
        Dim dtTable As New DataTable("OrdersDelivery")
        dtTable.Columns.Add("OrderDeliveryID", GetType(Guid))
        Return dtTable
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the command returns no rows.
    ''' </summary>
    Protected Shared Function LoadFromScalar(scCommand As SqlCommand) As Object
        Return scCommand.ExecuteScalar()
    End Function


    ''' <summary>
    ''' Builds at most one record from the first row, using the fixed-ordinal constructor, so the
    ''' command must select columns in CreateSelect's order. Returns Nothing when there are no rows.
    ''' </summary>
    Protected Shared Function LoadFromCommand(scCommand As SqlCommand) As DbSmsOrderDelivery
        Dim tRecord As DbSmsOrderDelivery = Nothing
        Using drReader As SqlDataReader = scCommand.ExecuteReader
            Try
                ' Only the first row is read; any further rows are discarded when the reader
                ' closes.
                If drReader.Read Then
                    tRecord = New DbSmsOrderDelivery(drReader)
                End If
            Finally
                drReader.Close()
            End Try
        End Using

        Return tRecord
    End Function


    ''' <summary>
    ''' The function name is the return variable, so the list starts empty and comes back empty when
    ''' the query yields no rows.
    ''' </summary>
    Protected Shared Function LoadFromCommandList(scCommand As SqlCommand) As List(Of DbSmsOrderDelivery)
        LoadFromCommandList = New List(Of DbSmsOrderDelivery)
        Using drReader As SqlDataReader = scCommand.ExecuteReader
            Try
                Do While drReader.Read
                    LoadFromCommandList.Add(New DbSmsOrderDelivery(drReader))
                Loop
            Finally
                drReader.Close()
            End Try
        End Using
    End Function


    ''' <summary>
    ''' Sets the value through an object initializer so the (name, type) constructor is used and the
    ''' SqlDbType is explicit.
    ''' </summary>
    Protected Shared Function CreateParam(strName As String, sdtType As SqlDbType, objValue As Object) As SqlParameter
        Return New SqlParameter(strName, sdtType) With {.Value = objValue}
    End Function


    ''' <summary>
    ''' Same filter rules as CreateSelect, but over COUNT(*). The caller owns the returned command
    ''' and must dispose it.
    ''' </summary>
    Protected Shared Function CreateCount(astrWhere() As String, _
                                          aspParams() As SqlParameter, _
                                          scConnection As SqlConnection, _
                                          stTransaction As SqlTransaction) As SqlCommand
        Dim scCommand As SqlCommand

        Dim strSql As String = _
            "SELECT COUNT(*)" & vbNewLine & _
            "FROM [OrdersDelivery]"

        ' Each clause is wrapped in parentheses and joined with AND, so {"a = 1", "b = 2 OR c =
        ' 3"} gives WHERE (a = 1) AND (b = 2 OR c = 3) and keeps the OR inside its own clause.
        If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then strSql &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"

        scCommand = New SqlCommand(strSql, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT

        If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)

        Return scCommand
    End Function


    Protected Shared Function CreateSelect(astrWhere() As String, _
                                           aspParams() As SqlParameter, _
                                           astrSort() As String, _
                                           scConnection As SqlConnection, _
                                           stTransaction As SqlTransaction) As SqlCommand
        Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
    End Function


    ''' <summary>
    ''' Builds a parameterised SELECT of all 20 columns in a fixed order that the fixed-ordinal
    ''' constructor depends on. Filter and sort strings are pasted into the SQL text as they are, so
    ''' values belong in aspParams.
    ''' </summary>
    Protected Shared Function CreateSelect(astrWhere() As String, _
                                           aspParams() As SqlParameter, _
                                           astrSort() As String, _
                                           intLimit As Integer, _
                                           scConnection As SqlConnection, _
                                           stTransaction As SqlTransaction) As SqlCommand
        Dim scCommand As SqlCommand
        Dim strSelectHead As String

        ' A negative limit means no TOP clause; the overload without a limit passes -1.
        If intLimit < 0 Then
            strSelectHead = "SELECT "
        Else
            ' A limit of 0 gives TOP (0), which returns no rows.
            strSelectHead = "SELECT TOP (" & intLimit & ") "
        End If

        Dim strSql As String = _
            strSelectHead & "[OrderDeliveryID], [OrderID], [OnlineOrderID], [OrderDeliveryEmail], [OrderDeliveryCompanyName], [OrderDeliveryFirstName], [OrderDeliveryLastName], [OrderDeliveryAddress1], [OrderDeliveryAddress2], [OrderDeliveryCity], [OrderDeliveryState], [OrderDeliveryCountry], [OrderDeliveryPostcode], [OrderDeliveryPhone], [OrderDeliveryAllowMarketing], [OrderDeliveryCompleted], [OrderDeliveryPaid], [OrderDeliveryPaymentReference], [OrderDeliveryPaymentAmount], [OrderDeliveryExternalIdentifier]" & vbNewLine & _
            "FROM [OrdersDelivery]"

        If astrWhere IsNot Nothing AndAlso astrWhere.Length > 0 Then strSql &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"

        ' Sort entries are joined with commas, so {"[OrderID] DESC", "[OrderDeliveryCity]"} gives
        ' ORDER BY [OrderID] DESC, [OrderDeliveryCity].
        If astrSort IsNot Nothing AndAlso astrSort.Length > 0 Then strSql &= vbNewLine & "ORDER BY " & String.Join(", ", astrSort)

        scCommand = New SqlCommand(strSql, scConnection, stTransaction)
        scCommand.CommandTimeout = SQLTIMEOUT

        If aspParams IsNot Nothing AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)

        Return scCommand
    End Function


    ''' <summary>
    ''' Declares parameters in the same order as the column list so that SetParamsInsert can fill
    ''' them by index; values are supplied afterwards.
    ''' </summary>
    Private Shared Function CreateInsert(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Const sqlInsert As String = _
            "INSERT INTO [OrdersDelivery] ([OrderDeliveryID], [OrderID], [OnlineOrderID], [OrderDeliveryEmail], [OrderDeliveryCompanyName], [OrderDeliveryFirstName], [OrderDeliveryLastName], [OrderDeliveryAddress1], [OrderDeliveryAddress2], [OrderDeliveryCity], [OrderDeliveryState], [OrderDeliveryCountry], [OrderDeliveryPostcode], [OrderDeliveryPhone], [OrderDeliveryAllowMarketing], [OrderDeliveryCompleted], [OrderDeliveryPaid], [OrderDeliveryPaymentReference], [OrderDeliveryPaymentAmount], [OrderDeliveryExternalIdentifier])" & vbNewLine & _
            "VALUES (@OrderDeliveryID, @OrderID, @OnlineOrderID, @OrderDeliveryEmail, @OrderDeliveryCompanyName, @OrderDeliveryFirstName, @OrderDeliveryLastName, @OrderDeliveryAddress1, @OrderDeliveryAddress2, @OrderDeliveryCity, @OrderDeliveryState, @OrderDeliveryCountry, @OrderDeliveryPostcode, @OrderDeliveryPhone, @OrderDeliveryAllowMarketing, @OrderDeliveryCompleted, @OrderDeliveryPaid, @OrderDeliveryPaymentReference, @OrderDeliveryPaymentAmount, @OrderDeliveryExternalIdentifier)"

	' Parameters are added without a size, so the provider infers string sizes from each value.
	Dim scCommand As New SqlCommand(sqlInsert, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
	With scCommand.Parameters
		.Add("@OrderDeliveryID", SqlDbType.UniqueIdentifier)
		.Add("@OrderID", SqlDbType.Int)
		.Add("@OnlineOrderID", SqlDbType.BigInt)
		.Add("@OrderDeliveryEmail", SqlDbType.VarChar)
		.Add("@OrderDeliveryCompanyName", SqlDbType.NVarChar)
		.Add("@OrderDeliveryFirstName", SqlDbType.NVarChar)
		.Add("@OrderDeliveryLastName", SqlDbType.NVarChar)
		.Add("@OrderDeliveryAddress1", SqlDbType.NVarChar)
		.Add("@OrderDeliveryAddress2", SqlDbType.NVarChar)
		.Add("@OrderDeliveryCity", SqlDbType.NVarChar)
		.Add("@OrderDeliveryState", SqlDbType.NVarChar)
		.Add("@OrderDeliveryCountry", SqlDbType.NVarChar)
		.Add("@OrderDeliveryPostcode", SqlDbType.NVarChar)
		.Add("@OrderDeliveryPhone", SqlDbType.VarChar)
		.Add("@OrderDeliveryAllowMarketing", SqlDbType.Bit)
		.Add("@OrderDeliveryCompleted", SqlDbType.Bit)
		.Add("@OrderDeliveryPaid", SqlDbType.Bit)
		.Add("@OrderDeliveryPaymentReference", SqlDbType.VarChar)
		.Add("@OrderDeliveryPaymentAmount", SqlDbType.Decimal)
		.Add("@OrderDeliveryExternalIdentifier", SqlDbType.VarChar)
	End With
	Return scCommand
    End Function


    ''' <summary>
    ''' Every non-key column is overwritten, not only those that changed, so the UPDATE writes the
    ''' whole record.
    ''' </summary>
    Private Shared Function CreateUpdate(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Const sqlUpdate As String = _
            "UPDATE [OrdersDelivery]" & vbNewLine & _
            "SET [OrderID] = @OrderID, [OnlineOrderID] = @OnlineOrderID, [OrderDeliveryEmail] = @OrderDeliveryEmail, [OrderDeliveryCompanyName] = @OrderDeliveryCompanyName, [OrderDeliveryFirstName] = @OrderDeliveryFirstName, [OrderDeliveryLastName] = @OrderDeliveryLastName, [OrderDeliveryAddress1] = @OrderDeliveryAddress1, [OrderDeliveryAddress2] = @OrderDeliveryAddress2, [OrderDeliveryCity] = @OrderDeliveryCity, [OrderDeliveryState] = @OrderDeliveryState, [OrderDeliveryCountry] = @OrderDeliveryCountry, [OrderDeliveryPostcode] = @OrderDeliveryPostcode, [OrderDeliveryPhone] = @OrderDeliveryPhone, [OrderDeliveryAllowMarketing] = @OrderDeliveryAllowMarketing, [OrderDeliveryCompleted] = @OrderDeliveryCompleted, [OrderDeliveryPaid] = @OrderDeliveryPaid, [OrderDeliveryPaymentReference] = @OrderDeliveryPaymentReference, [OrderDeliveryPaymentAmount] = @OrderDeliveryPaymentAmount, [OrderDeliveryExternalIdentifier] = @OrderDeliveryExternalIdentifier" & vbNewLine & _
            "WHERE ([OrderDeliveryID] = @OrderDeliveryID)"

	Dim scCommand As New SqlCommand(sqlUpdate, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
	With scCommand.Parameters
		' The key is declared first to match index 0 in SetParamsUpdate, although in the SQL it
		' appears only in the WHERE clause.
		.Add("@OrderDeliveryID", SqlDbType.UniqueIdentifier)
		.Add("@OrderID", SqlDbType.Int)
		.Add("@OnlineOrderID", SqlDbType.BigInt)
		.Add("@OrderDeliveryEmail", SqlDbType.VarChar)
		.Add("@OrderDeliveryCompanyName", SqlDbType.NVarChar)
		.Add("@OrderDeliveryFirstName", SqlDbType.NVarChar)
		.Add("@OrderDeliveryLastName", SqlDbType.NVarChar)
		.Add("@OrderDeliveryAddress1", SqlDbType.NVarChar)
		.Add("@OrderDeliveryAddress2", SqlDbType.NVarChar)
		.Add("@OrderDeliveryCity", SqlDbType.NVarChar)
		.Add("@OrderDeliveryState", SqlDbType.NVarChar)
		.Add("@OrderDeliveryCountry", SqlDbType.NVarChar)
		.Add("@OrderDeliveryPostcode", SqlDbType.NVarChar)
		.Add("@OrderDeliveryPhone", SqlDbType.VarChar)
		.Add("@OrderDeliveryAllowMarketing", SqlDbType.Bit)
		.Add("@OrderDeliveryCompleted", SqlDbType.Bit)
		.Add("@OrderDeliveryPaid", SqlDbType.Bit)
		.Add("@OrderDeliveryPaymentReference", SqlDbType.VarChar)
		.Add("@OrderDeliveryPaymentAmount", SqlDbType.Decimal)
		.Add("@OrderDeliveryExternalIdentifier", SqlDbType.VarChar)
	End With
	Return scCommand
    End Function


    ''' <summary>
    ''' Deletes by key only; a key with no matching row deletes nothing, and no error is raised.
    ''' </summary>
    Private Shared Function CreateDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Const sqlDelete As String = _
            "DELETE FROM [OrdersDelivery]" & vbNewLine & _
            "WHERE [OrderDeliveryID] = @OrderDeliveryID"

        Dim scCommand As New SqlCommand(sqlDelete, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
        scCommand.Parameters.Add("@OrderDeliveryID", SqlDbType.UniqueIdentifier)
        Return scCommand
    End Function

    ''' <summary>
    ''' Assembles one batch that declares a table variable, runs MERGE from #Source into
    ''' [OrdersDelivery] with the clauses the flags select, captures each action with its source row
    ''' index, and returns those rows. ProcessMerge consumes the result.
    ''' </summary>
    Private Shared Function CreateBulkMerge(blnInsert As Boolean, _
                                             blnUpdate As Boolean, _
                                             blnDelete As Boolean, _
                                             astrPartitionFields() As String, _
                                             scConnection As SqlConnection, _
                                             stTransaction As SqlTransaction) As SqlCommand
        Dim strMerge As String = _
            "DECLARE @Output TABLE([__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbNewLine & _
            "MERGE INTO [OrdersDelivery] AS d" & vbNewLine & _
            "USING [#Source] AS s" & vbNewLine & _
            "ON (((d.[OrderDeliveryID] IS NOT NULL AND s.[OrderDeliveryID] IS NOT NULL AND d.[OrderDeliveryID] = s.[OrderDeliveryID]) OR (d.[OrderDeliveryID] IS NULL AND s.[OrderDeliveryID] IS NULL)))" & vbNewLine

        ' Partition fields add an equality per field to the match condition; every call shown
        ' passes Nothing, so only the key is used.
        If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
            strMerge &= _
                "AND (" & String.Join(") AND (", From strField As String In astrPartitionFields Select "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)) & ")" & vbNewLine
        End If

        ' Source rows with no matching key are inserted with all columns, whatever their
        ' __MODIFIED__ flag.
        If blnInsert Then
            strMerge &= "WHEN NOT MATCHED BY TARGET" & vbNewLine
            strMerge &= "    THEN INSERT ([OrderDeliveryID], [OrderID], [OnlineOrderID], [OrderDeliveryEmail], [OrderDeliveryCompanyName], [OrderDeliveryFirstName], [OrderDeliveryLastName], [OrderDeliveryAddress1], [OrderDeliveryAddress2], [OrderDeliveryCity], [OrderDeliveryState], [OrderDeliveryCountry], [OrderDeliveryPostcode], [OrderDeliveryPhone], [OrderDeliveryAllowMarketing], [OrderDeliveryCompleted], [OrderDeliveryPaid], [OrderDeliveryPaymentReference], [OrderDeliveryPaymentAmount], [OrderDeliveryExternalIdentifier])" & vbNewLine
            strMerge &= "    VALUES (s.[OrderDeliveryID], s.[OrderID], s.[OnlineOrderID], s.[OrderDeliveryEmail], s.[OrderDeliveryCompanyName], s.[OrderDeliveryFirstName], s.[OrderDeliveryLastName], s.[OrderDeliveryAddress1], s.[OrderDeliveryAddress2], s.[OrderDeliveryCity], s.[OrderDeliveryState], s.[OrderDeliveryCountry], s.[OrderDeliveryPostcode], s.[OrderDeliveryPhone], s.[OrderDeliveryAllowMarketing], s.[OrderDeliveryCompleted], s.[OrderDeliveryPaid], s.[OrderDeliveryPaymentReference], s.[OrderDeliveryPaymentAmount], s.[OrderDeliveryExternalIdentifier])" & vbNewLine
        End If

        ' Table rows with no matching source row are deleted; without partition fields this covers
        ' the whole table.
        If blnDelete Then
            If astrPartitionFields IsNot Nothing AndAlso astrPartitionFields.Length > 0 Then
                ' With partition fields, deletion is limited to rows whose field equals a
                ' parameter named @ plus the field name, for example @OrderID for OrderID.
                strMerge &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", From strField As String In astrPartitionFields Select "d." & EscapeSqlName(strField) & " = @" & strField) & ")" & vbNewLine
            Else
                strMerge &= "WHEN NOT MATCHED BY SOURCE" & vbNewLine
            End If

            strMerge &= "    THEN DELETE" & vbNewLine
        End If

        ' Matched rows are updated only when their modified flag is 1, so clean records uploaded
        ' by Sync leave their table rows untouched.
        If blnUpdate Then
            strMerge &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbNewLine
            strMerge &= "    THEN UPDATE SET d.[OrderID] = s.[OrderID], d.[OnlineOrderID] = s.[OnlineOrderID], d.[OrderDeliveryEmail] = s.[OrderDeliveryEmail], d.[OrderDeliveryCompanyName] = s.[OrderDeliveryCompanyName], d.[OrderDeliveryFirstName] = s.[OrderDeliveryFirstName], d.[OrderDeliveryLastName] = s.[OrderDeliveryLastName], d.[OrderDeliveryAddress1] = s.[OrderDeliveryAddress1], d.[OrderDeliveryAddress2] = s.[OrderDeliveryAddress2], d.[OrderDeliveryCity] = s.[OrderDeliveryCity], d.[OrderDeliveryState] = s.[OrderDeliveryState], d.[OrderDeliveryCountry] = s.[OrderDeliveryCountry], d.[OrderDeliveryPostcode] = s.[OrderDeliveryPostcode], d.[OrderDeliveryPhone] = s.[OrderDeliveryPhone], d.[OrderDeliveryAllowMarketing] = s.[OrderDeliveryAllowMarketing], d.[OrderDeliveryCompleted] = s.[OrderDeliveryCompleted], d.[OrderDeliveryPaid] = s.[OrderDeliveryPaid], d.[OrderDeliveryPaymentReference] = s.[OrderDeliveryPaymentReference], d.[OrderDeliveryPaymentAmount] = s.[OrderDeliveryPaymentAmount], d.[OrderDeliveryExternalIdentifier] = s.[OrderDeliveryExternalIdentifier]" & vbNewLine
        End If

        ' Going through @Output keeps the action rows as a separate SELECT result, which the data
        ' reader in ProcessMerge then reads.
        strMerge &= "OUTPUT $action, s.[__RecordIndex__] INTO @Output;" & vbNewLine
        strMerge &= "SELECT * FROM @Output"

        Return New SqlCommand(strMerge, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    End Function

    ''' <summary>
    ''' Removes every table row whose key appears in #Source, using the same key-or-both-NULL match
    ''' as the MERGE.
    ''' </summary>
    Private Shared Function CreateBulkDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
        Const strDelete As String = _
              "DELETE d" & vbNewLine & _
              "FROM [OrdersDelivery] d" & vbNewLine & _
              "INNER JOIN [#Source] s ON (((d.[OrderDeliveryID] IS NOT NULL AND s.[OrderDeliveryID] IS NOT NULL AND d.[OrderDeliveryID] = s.[OrderDeliveryID]) OR (d.[OrderDeliveryID] IS NULL AND s.[OrderDeliveryID] IS NULL)))"
        
        Return New SqlCommand(strDelete, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
    End Function

    ''' <summary>
    ''' Brackets a name and doubles any closing bracket inside it, so a]b becomes [a]]b] and stays
    ''' one identifier.
    ''' </summary>
    Private Shared Function EscapeSqlName(strName As String) As String
        Return "[" & strName.Replace("]", "]]") & "]"
    End Function

#End Region

#Region " Client Extensions"
	''' <summary>
	''' Returns the first row with this OrderID, or Nothing. The query has no ORDER BY, so if
	''' several rows share the OrderID, which one is returned is not fixed.
	''' </summary>
	Public Shared Function LoadByOrderID(intOrderID As Integer, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbSmsOrderDelivery
		Using scCommand As SqlCommand = CreateSelect({"[OrderID] = @OrderID"},
			{CreateParam("@OrderID", SqlDbType.Int, intOrderID)}, Nothing,
			scConnection, stTransaction)
			Return LoadFromCommand(scCommand)
		End Using
	End Function

	''' <summary>
	''' Copies the delivery fields into an SMSOrderDelivery. OrderDeliveryID and OrderID are not
	''' carried over, and a missing Completed or Paid value becomes False through GetValueOrDefault,
	''' while PaymentAmount passes through as a nullable value.
	''' </summary>
	Public Function ToSmsOrderDelivery() As SMSOrderDelivery
		Return New SMSOrderDelivery() With {
			.OnlineOrderID = Me.OnlineOrderID,
			.Email = Me.OrderDeliveryEmail,
			.CompanyName = Me.OrderDeliveryCompanyName,
			.FirstName = Me.OrderDeliveryFirstName,
			.LastName = Me.OrderDeliveryLastName,
			.Address1 = Me.OrderDeliveryAddress1,
			.Address2 = Me.OrderDeliveryAddress2,
			.City = Me.OrderDeliveryCity,
			.State = Me.OrderDeliveryState,
			.Country = Me.OrderDeliveryCountry,
			.Postcode = Me.OrderDeliveryPostcode,
			.Phone = Me.OrderDeliveryPhone,
			.AllowMarketing = Me.OrderDeliveryAllowMarketing,
			.Completed = Me.OrderDeliveryCompleted.GetValueOrDefault(),
			.Paid = Me.OrderDeliveryPaid.GetValueOrDefault(),
			.PaymentReference = Me.OrderDeliveryPaymentReference,
			.PaymentAmount = Me.OrderDeliveryPaymentAmount,
			.ExternalIdentifier = Me.OrderDeliveryExternalIdentifier
		}
	End Function

#End Region

#Region " Inner Classes"
    ''' <summary>
    ''' Records where each column sits in a reader's result so the name-based constructor can read
    ''' columns whatever their order; -1 means the column is missing.
    ''' </summary>
    Public NotInheritable Class Ordinals

        Public FieldOrderDeliveryID As Integer
        Public FieldOrderID As Integer
        Public FieldOnlineOrderID As Integer
        Public FieldOrderDeliveryEmail As Integer
        Public FieldOrderDeliveryCompanyName As Integer
        Public FieldOrderDeliveryFirstName As Integer
        Public FieldOrderDeliveryLastName As Integer
        Public FieldOrderDeliveryAddress1 As Integer
        Public FieldOrderDeliveryAddress2 As Integer
        Public FieldOrderDeliveryCity As Integer
        Public FieldOrderDeliveryState As Integer
        Public FieldOrderDeliveryCountry As Integer
        Public FieldOrderDeliveryPostcode As Integer
        Public FieldOrderDeliveryPhone As Integer
        Public FieldOrderDeliveryAllowMarketing As Integer
        Public FieldOrderDeliveryCompleted As Integer
        Public FieldOrderDeliveryPaid As Integer
        Public FieldOrderDeliveryPaymentReference As Integer
        Public FieldOrderDeliveryPaymentAmount As Integer
        Public FieldOrderDeliveryExternalIdentifier As Integer

        ''' <summary>
        ''' Creates a new Ordinals object based on the content of the data reader. Field ordinals are located and stored.
        ''' </summary>
        Public Sub New(drReader As SqlDataReader, Optional strFieldPrefix As String = Nothing)
            ' Names are lowercased once so the lookups below ignore case; if a name appears twice,
            ' IndexOf returns the first position.
            Dim lstFields As New List(Of String)
            For intOrdinal As Integer = 0 To drReader.FieldCount - 1
                lstFields.Add(drReader.GetName(intOrdinal).ToLower)
            Next

            ' The prefix is not lowercased, so it must be given in lower case. For example, prefix
            ' "del_" finds a column named Del_OrderDeliveryID because that name is stored as
            ' del_orderdeliveryid.
            FieldOrderDeliveryID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliveryid"))
            FieldOrderID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderid"))
            FieldOnlineOrderID = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "onlineorderid"))
            FieldOrderDeliveryEmail = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliveryemail"))
            FieldOrderDeliveryCompanyName = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliverycompanyname"))
            FieldOrderDeliveryFirstName = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliveryfirstname"))
            FieldOrderDeliveryLastName = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliverylastname"))
            FieldOrderDeliveryAddress1 = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliveryaddress1"))
            FieldOrderDeliveryAddress2 = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliveryaddress2"))
            FieldOrderDeliveryCity = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliverycity"))
            FieldOrderDeliveryState = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliverystate"))
            FieldOrderDeliveryCountry = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliverycountry"))
            FieldOrderDeliveryPostcode = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliverypostcode"))
            FieldOrderDeliveryPhone = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliveryphone"))
            FieldOrderDeliveryAllowMarketing = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliveryallowmarketing"))
            FieldOrderDeliveryCompleted = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliverycompleted"))
            FieldOrderDeliveryPaid = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliverypaid"))
            FieldOrderDeliveryPaymentReference = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliverypaymentreference"))
            FieldOrderDeliveryPaymentAmount = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliverypaymentamount"))
            FieldOrderDeliveryExternalIdentifier = lstFields.IndexOf((If(strFieldPrefix, String.Empty) & "orderdeliveryexternalidentifier"))
        End Sub

    End Class


    ''' <summary>
    ''' Result of a bulk merge: action counts taken from the MERGE output, plus their sum.
    ''' </summary>
    Public Structure Changes
        Public Total As Integer
        Public Inserted As Integer
        Public Updated As Integer
        Public Deleted As Integer

        Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
            Inserted = intInserted
            Updated = intUpdated
            Deleted = intDeleted
            ' Total is fixed at construction; for example 2 inserts, 3 updates and 0 deletes give
            ' Total 5. Changing a field later does not update it.
            Total = intInserted + intUpdated + intDeleted
        End Sub
    End Structure

#End Region

#Region " Async Methods"

	''' <summary>
	''' Async form of GetCount; the Using block disposes the command only after the awaited scalar
	''' returns.
	''' </summary>
	Public Shared Async Function GetCountAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
		Dim scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)

		Using scCommand
			Return CType(Await LoadFromScalarAsync(scCommand), Integer)
		End Using
	End Function


	''' <summary>
	''' Async form of LoadAll, with the same column order and no sort.
	''' </summary>
	Public Shared Async Function LoadAllAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsOrderDelivery))
		Dim scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)

		Using scCommand
			Return Await LoadFromCommandListAsync(scCommand)
		End Using
	End Function


	''' <summary>
	''' Async form of LoadByID; returns Nothing when no row has the key.
	''' </summary>
	Public Shared Async Function LoadByIDAsync(gOrderDeliveryID As Guid, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsOrderDelivery)
		Dim scCommand As SqlCommand = CreateSelect({"[OrderDeliveryID] = @OrderDeliveryID"},
			{CreateParam("@OrderDeliveryID", SqlDbType.UniqueIdentifier, gOrderDeliveryID)}, Nothing,
			scConnection, stTransaction)

		Using scCommand
			Return Await LoadFromCommandAsync(scCommand)
		End Using
	End Function

#If Not MYSQL_BULKMERGE Then
	''' <summary>
	''' Same insert-or-update choice as Save, compiled under the same condition; the flags change
	''' only after the awaited statement completes without throwing.
	''' </summary>
	Public Async Function SaveAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
		If m_blnIsNew Then
			Dim scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)

			Using scCommand
				SetParamsInsert(scCommand)

				Await scCommand.ExecuteNonQueryAsync

				m_blnIsNew = False
				m_blnIsDirty = False
			End Using

		ElseIf m_blnIsDirty Then
			Dim scCommand As SqlCommand = CreateUpdate(scConnection, stTransaction)

			Using scCommand
				SetParamsUpdate(scCommand)

				Await scCommand.ExecuteNonQueryAsync

				m_blnIsNew = False
				m_blnIsDirty = False
			End Using
		End If
	End Function
#End If

#If Not MYSQL_BULKMERGE Then
	''' <summary>
	''' Async form of the instance Delete; an unsaved record sends nothing.
	''' </summary>
	Public Async Function DeleteAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
		If m_blnIsNew Then Exit Function

		Dim scCommand As SqlCommand = CreateDelete(scConnection, stTransaction)

		Using scCommand
			SetParamsDelete(scCommand)

			Await scCommand.ExecuteNonQueryAsync
		End Using
	End Function
#End If

	''' <summary>
	''' Async form of the bulk Save: only new or dirty records are uploaded, and deletion is turned
	''' off.
	''' </summary>
	Public Shared Async Function SaveAsync(lstRecords As List(Of DbSmsOrderDelivery), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
		Dim atToSave As New LinkedList(Of DbSmsOrderDelivery)
		For Each tRecord As DbSmsOrderDelivery In lstRecords
			If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then atToSave.AddLast(tRecord)
		Next

		Return Await BulkMergeAsync(atToSave.ToArray(), True, True, False, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Async form of Sync, with the same effect: table rows whose keys are absent from the list are
	''' deleted, and an empty list clears the table.
	''' </summary>
	Public Shared Async Function SyncAsync(lstRecords As List(Of DbSmsOrderDelivery), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
		Return Await BulkMergeAsync(lstRecords.ToArray, True, True, True, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Async form of the bulk Delete; it returns the number of rows removed.
	''' </summary>
	Public Shared Async Function DeleteAsync(lstRecords As List(Of DbSmsOrderDelivery), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
		Return Await BulkDeleteAsync(lstRecords.ToArray, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Same sequence and session rules as BulkMerge, with the create, upload, merge and read steps
	''' awaited.
	''' </summary>
	Private Shared Async Function BulkMergeAsync(atRecords As DbSmsOrderDelivery(),
																		blnInsert As Boolean,
																		blnUpdate As Boolean,
																		blnDelete As Boolean,
																		scConnection As SqlConnection,
																		stTransaction As SqlTransaction) As Task(Of Changes)
		Dim cChanges As Changes

		' Awaited before the Try, so a failed create skips the drop, as in the synchronous
		' version.
		Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)

		Try
			Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)

			Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
				cChanges = Await ProcessMergeAsync(atRecords, scMerge, scConnection, stTransaction)
			End Using
		Finally
			' The drop here runs synchronously inside Finally and still removes #Source after a
			' failure.
			DropSourceTempTable(scConnection, stTransaction)
		End Try

		' Flags are reset only when the merge completed; after an exception the records keep their
		' new or dirty state for a retry.
		For Each tRecord As DbSmsOrderDelivery In atRecords
			tRecord.m_blnIsNew = False
			tRecord.m_blnIsDirty = False
		Next

		Return cChanges
	End Function

	''' <summary>
	''' Async form of BulkDelete; the bulk copy into #Source runs synchronously, while the create
	''' and the DELETE are awaited.
	''' </summary>
	Private Shared Async Function BulkDeleteAsync(atRecords As DbSmsOrderDelivery(),
																 scConnection As SqlConnection,
																 stTransaction As SqlTransaction) As Task(Of Integer)
		Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)

		Try
			Using dtSource As DataTable = CreateBulkDeleteTable()
				Dim drRow As DataRow
				For Each tRecord As DbSmsOrderDelivery In atRecords
					drRow = dtSource.NewRow
					tRecord.SetRowDelete(drRow)
					dtSource.Rows.Add(drRow)
				Next

				Using scBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
					scBulkCopy.DestinationTableName = "#Source"

					For Each dcColumn As DataColumn In dtSource.Columns
						scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
					Next

					scBulkCopy.WriteToServer(dtSource)
				End Using
			End Using

			Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
				' The awaited count is returned from inside the Try, and the Finally still drops
				' #Source first.
				Return Await scDelete.ExecuteNonQueryAsync
			End Using
		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try
	End Function

	''' <summary>
	''' Same counting of INSERT, UPDATE and DELETE output rows as ProcessMerge, with the reads
	''' awaited.
	''' </summary>
	Private Shared Async Function ProcessMergeAsync(atRecords As DbSmsOrderDelivery(),
																		 scMerge As SqlCommand,
																		 scConnection As SqlConnection,
																		 stTransaction As SqlTransaction) As Task(Of Changes)
		Dim intIns As Integer, intUpd As Integer, intDel As Integer
		Using drReader As SqlDataReader = Await scMerge.ExecuteReaderAsync
			Try
				Do While Await drReader.ReadAsync
					Select Case CStr(drReader(0)).ToLower
						Case "insert"
							intIns += 1

						Case "update"
							intUpd += 1

						Case "delete"
							intDel += 1
					End Select
				Loop
			Finally
				drReader.Close()
			End Try
		End Using

		Return New Changes(intIns, intUpd, intDel)
	End Function

	''' <summary>
	''' Async form of UploadMergeRecordsToTemp; the DataTable is built in memory first and only the
	''' server write is awaited.
	''' </summary>
	Private Shared Async Function UploadMergeRecordsToTempAsync(atRecords As DbSmsOrderDelivery(),
																					scConnection As SqlConnection,
																					stTransaction As SqlTransaction) As Task
		Using dtSource As DataTable = CreateBulkMergeTable()
			Dim drRow As DataRow
			For Each tRecord As DbSmsOrderDelivery In atRecords
				drRow = dtSource.NewRow
				tRecord.SetRowMerge(drRow)
				dtSource.Rows.Add(drRow)
			Next

			Using scBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
				scBulkCopy.DestinationTableName = "#Source"

				For Each dcColumn As DataColumn In dtSource.Columns
					scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
				Next

				Await scBulkCopy.WriteToServerAsync(dtSource)
			End Using
		End Using
	End Function

	''' <summary>
	''' Must create the same layout as CreateMergeSourceTempTable, because both upload paths fill it
	''' from CreateBulkMergeTable by column name.
	''' </summary>
	Protected Shared Async Function CreateMergeSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		Const sqlSource As String =
			"CREATE TABLE [#Source] (" &
			"[OrderDeliveryID] UNIQUEIDENTIFIER, " &
			"[OrderID] INT, " &
			"[OnlineOrderID] BIGINT, " &
			"[OrderDeliveryEmail] VARCHAR(MAX), " &
			"[OrderDeliveryCompanyName] NVARCHAR(MAX), " &
			"[OrderDeliveryFirstName] NVARCHAR(MAX), " &
			"[OrderDeliveryLastName] NVARCHAR(MAX), " &
			"[OrderDeliveryAddress1] NVARCHAR(MAX), " &
			"[OrderDeliveryAddress2] NVARCHAR(MAX), " &
			"[OrderDeliveryCity] NVARCHAR(MAX), " &
			"[OrderDeliveryState] NVARCHAR(MAX), " &
			"[OrderDeliveryCountry] NVARCHAR(MAX), " &
			"[OrderDeliveryPostcode] NVARCHAR(MAX), " &
			"[OrderDeliveryPhone] VARCHAR(MAX), " &
			"[OrderDeliveryAllowMarketing] BIT, " &
			"[OrderDeliveryCompleted] BIT, " &
			"[OrderDeliveryPaid] BIT, " &
			"[OrderDeliveryPaymentReference] VARCHAR(MAX), " &
			"[OrderDeliveryPaymentAmount] DECIMAL(29,9), " &
			"[OrderDeliveryExternalIdentifier] VARCHAR(MAX), " &
			"[__RecordIndex__] BIGINT IDENTITY(0, 1), " &
			"[__MODIFIED__] BIT NOT NULL)"

		Using scCommand As New SqlCommand(sqlSource, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync
		End Using
	End Function

	''' <summary>
	''' Key-only #Source for the async bulk delete, matching CreateBulkDeleteTable.
	''' </summary>
	Protected Shared Async Function CreateDeleteSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		Const sqlSource As String =
			"CREATE TABLE [#Source] (" &
			"[OrderDeliveryID] UNIQUEIDENTIFIER)"

		Using scCommand As New SqlCommand(sqlSource, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync
		End Using
	End Function

	''' <summary>
	''' Async drop of #Source, with the same effect as DropSourceTempTable.
	''' </summary>
	Protected Shared Async Function DropSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		Const sqlSource As String = "DROP TABLE [#Source]"

		Using scCommand As New SqlCommand(sqlSource, scConnection, stTransaction)
			scCommand.CommandTimeout = SQLTIMEOUT
			Await scCommand.ExecuteNonQueryAsync
		End Using
	End Function


	''' <summary>
	''' Returns Nothing when the command yields no rows.
	''' </summary>
	Protected Shared Async Function LoadFromScalarAsync(scCommand As SqlCommand) As Task(Of Object)
		Return Await scCommand.ExecuteScalarAsync()
	End Function


	''' <summary>
	''' Async form of LoadFromCommand; it reads only the first row with the fixed-ordinal
	''' constructor, so the column order must match CreateSelect.
	''' </summary>
	Protected Shared Async Function LoadFromCommandAsync(scCommand As SqlCommand) As Task(Of DbSmsOrderDelivery)
		Dim tRecord As DbSmsOrderDelivery = Nothing

		Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync
			Try
				If Await drReader.ReadAsync Then
					tRecord = New DbSmsOrderDelivery(drReader)
				End If
			Finally
				drReader.Close()
			End Try
		End Using

		Return tRecord
	End Function

	''' <summary>
	''' Async form of LoadFromCommandList; it returns an empty list when the query yields no rows.
	''' </summary>
	Protected Shared Async Function LoadFromCommandListAsync(scCommand As SqlCommand) As Task(Of List(Of DbSmsOrderDelivery))
		Dim lstReturn As New List(Of DbSmsOrderDelivery)

		Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync
			Try
				Do While Await drReader.ReadAsync
					lstReturn.Add(New DbSmsOrderDelivery(drReader))
				Loop
			Finally
				drReader.Close()
			End Try
		End Using

		Return lstReturn
	End Function


	''' <summary>
	''' Async form of LoadByOrderID; if several rows share the OrderID, which one comes back is not
	''' fixed.
	''' </summary>
	Public Shared Async Function LoadByOrderIDAsync(intOrderID As Integer, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsOrderDelivery)
		Dim scCommand As SqlCommand = CreateSelect({"[OrderID] = @OrderID"},
			{CreateParam("@OrderID", SqlDbType.Int, intOrderID)}, Nothing,
			scConnection, stTransaction)

		Using scCommand
			Return Await LoadFromCommandAsync(scCommand)
		End Using
	End Function

#End Region
End Class

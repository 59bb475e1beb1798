Option Strict On

Imports System.Threading.Tasks
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' One row of [SpotlessProcessedOrders]: a Spotless payload that has been imported, and the order
''' it became. The import looks a payload up here before it writes anything.
''' </summary>
Friend Class DbSmsSpotlessProcessedOrder

#Region "Constants & State"

	''' <summary>
	''' CommandTimeout is in seconds, as in the other Db classes.
	''' </summary>
	Public Const SQLTIMEOUT As Integer = 30000

	Private m_blnIsNew As Boolean

#End Region

#Region "Database Schema/Table Properties"

	'PAYLOADID
	Public Property PayloadID As String
	'ORDERID
	Public Property OrderID As Integer
	'BUYERORDERID
	Public Property BuyerOrderID As String
	'SPOTLESSBRANCHID
	Public Property SpotlessBranchID As String
	'MINCOMAXIS
	Public Property MincomAxis As String

#End Region

#Region "Default Constructors"

	'''<summary>
	'''Creates a new record
	'''</summary>
	Public Sub New()
		m_blnIsNew = True						' New records must be inserted
	End Sub

	'''<summary>
	'''Creates an object from the current data reader record, in CreateSelect's column order
	'''</summary>
	Protected Sub New(ByVal drReader As SqlDataReader)
		PayloadID = CStr(drReader(0))
		OrderID = CInt(drReader(1))
		BuyerOrderID = If(IsDBNull(drReader(2)), Nothing, CStr(drReader(2)))
		SpotlessBranchID = If(IsDBNull(drReader(3)), Nothing, CStr(drReader(3)))
		MincomAxis = If(IsDBNull(drReader(4)), Nothing, CStr(drReader(4)))
	End Sub

#End Region

#Region "Load & Save"

	''' <summary>
	'''Loads the record of the given payload, or Nothing when it has not been processed
	'''</summary>
	Public Shared Function LoadByPayloadID(ByVal strPayloadID As String, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As DbSmsSpotlessProcessedOrder
		Using scCommand As SqlCommand = CreateSelectByPayloadID(strPayloadID, scConnection, stTransaction)
			Using drReader As SqlDataReader = scCommand.ExecuteReader()
				If drReader.Read() Then Return New DbSmsSpotlessProcessedOrder(drReader)
			End Using
		End Using
		Return Nothing
	End Function

	''' <summary>
	'''Inserts the record when it is new; a saved record is not written again
	'''</summary>
	Public Sub Save(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing)
		If (m_blnIsNew) Then					' INSERT a new record
			Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
				scCommand.ExecuteNonQuery()
				m_blnIsNew = False
			End Using
		End If
	End Sub

#End Region

#Region "Async Load & Save"

	Public Shared Async Function LoadByPayloadIDAsync(ByVal strPayloadID As String, ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsSpotlessProcessedOrder)
		Using scCommand As SqlCommand = CreateSelectByPayloadID(strPayloadID, scConnection, stTransaction)
			Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
				If Await drReader.ReadAsync() Then Return New DbSmsSpotlessProcessedOrder(drReader)
			End Using
		End Using
		Return Nothing
	End Function

	Public Async Function SaveAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task
		If (m_blnIsNew) Then					' INSERT a new record
			Using scCommand As SqlCommand = CreateInsert(scConnection, stTransaction)
				Await scCommand.ExecuteNonQueryAsync()
				m_blnIsNew = False
			End Using
		End If
	End Function

#End Region

#Region "Protected Commands"

	Protected Shared Function CreateSelectByPayloadID(ByVal strPayloadID As String, ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		CreateSelectByPayloadID = New SqlCommand("SELECT TOP (1) [PayloadID], [OrderID], [BuyerOrderID], [SpotlessBranchID], [MincomAxis]" & vbNewLine &
			"FROM [SpotlessProcessedOrders]" & vbNewLine &
			"WHERE ([PayloadID] = @PayloadID)", scConnection, stTransaction)
		CreateSelectByPayloadID.CommandTimeout = SQLTIMEOUT
		CreateSelectByPayloadID.Parameters.Add("@PayloadID", SqlDbType.VarChar).Value = strPayloadID
	End Function

	Private Function CreateInsert(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		CreateInsert = New SqlCommand("INSERT INTO [SpotlessProcessedOrders] ([PayloadID], [OrderID], [BuyerOrderID], [SpotlessBranchID], [MincomAxis])" & vbNewLine &
			"VALUES (@PayloadID, @OrderID, @BuyerOrderID, @SpotlessBranchID, @MincomAxis)", scConnection, stTransaction)
		CreateInsert.CommandTimeout = SQLTIMEOUT
		CreateInsert.Parameters.Add("@PayloadID", SqlDbType.VarChar).Value = PayloadID
		CreateInsert.Parameters.Add("@OrderID", SqlDbType.Int).Value = OrderID
		CreateInsert.Parameters.Add("@BuyerOrderID", SqlDbType.VarChar).Value = If(BuyerOrderID, CObj(DBNull.Value))
		CreateInsert.Parameters.Add("@SpotlessBranchID", SqlDbType.VarChar).Value = If(SpotlessBranchID, CObj(DBNull.Value))
		CreateInsert.Parameters.Add("@MincomAxis", SqlDbType.VarChar).Value = If(MincomAxis, CObj(DBNull.Value))
	End Function

#End Region

End Class

Option Strict On

Imports System.Threading.Tasks
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' One row of [ProductExceptions]: a price that replaces a customer's normal price for one
''' product, within a date window when ExceptionDateRequired is set. Read-only here; pricing loads
''' the active rows once.
''' </summary>
Friend Class DbSmsProductException

#Region "Constants"

	''' <summary>
	''' CommandTimeout is in seconds, as in the other Db classes.
	''' </summary>
	Public Const SQLTIMEOUT As Integer = 30000

#End Region

#Region "Database Schema/Table Properties"

	'COMPANYID
	Public Property CompanyID As Integer
	'PRODUCTID
	Public Property ProductID As Integer
	'EXCEPTIONPRICE
	Public Property ExceptionPrice As Decimal
	'EXCEPTIONDATEREQUIRED
	Public Property ExceptionDateRequired As Boolean
	'EXCEPTIONSTARTDATE (NULL reads as Date.MinValue)
	Public Property ExceptionStartDate As Date
	'EXCEPTIONENDDATE (NULL reads as Date.MinValue)
	Public Property ExceptionEndDate As Date

#End Region

#Region "Default Constructors"

	'''<summary>
	'''Creates an object from the current data reader record, in CreateSelectActive's column order
	'''</summary>
	Protected Sub New(ByVal drReader As SqlDataReader)
		CompanyID = CInt(drReader(0))
		ProductID = CInt(drReader(1))
		ExceptionPrice = CDec(drReader(2))
		ExceptionDateRequired = CBool(drReader(3))
		If Not IsDBNull(drReader(4)) Then ExceptionStartDate = CDate(drReader(4))
		If Not IsDBNull(drReader(5)) Then ExceptionEndDate = CDate(drReader(5))
	End Sub

#End Region

#Region "Load"

	''' <summary>
	''' Loads the rows whose [ExceptionActive] bit is set; the dates are left to the caller.
	''' </summary>
	Public Shared Function LoadAllActive(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As List(Of DbSmsProductException)
		Dim lstRecords As New List(Of DbSmsProductException)
		Using scCommand As SqlCommand = CreateSelectActive(scConnection, stTransaction)
			Using drReader As SqlDataReader = scCommand.ExecuteReader()
				While drReader.Read()
					lstRecords.Add(New DbSmsProductException(drReader))
				End While
			End Using
		End Using
		Return lstRecords
	End Function

	Public Shared Async Function LoadAllActiveAsync(ByVal scConnection As SqlConnection, Optional ByVal stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsProductException))
		Dim lstRecords As New List(Of DbSmsProductException)
		Using scCommand As SqlCommand = CreateSelectActive(scConnection, stTransaction)
			Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
				While Await drReader.ReadAsync()
					lstRecords.Add(New DbSmsProductException(drReader))
				End While
			End Using
		End Using
		Return lstRecords
	End Function

#End Region

#Region "Protected Commands"

	Protected Shared Function CreateSelectActive(ByVal scConnection As SqlConnection, ByVal stTransaction As SqlTransaction) As SqlCommand
		CreateSelectActive = New SqlCommand("SELECT [CompanyID], [ProductID], [ExceptionPrice], [ExceptionDateRequired], [ExceptionStartDate], [ExceptionEndDate]" & vbNewLine &
			"FROM [ProductExceptions]" & vbNewLine &
			"WHERE ([ExceptionActive] = 1)", scConnection, stTransaction)
		CreateSelectActive.CommandTimeout = SQLTIMEOUT
	End Function

#End Region

End Class

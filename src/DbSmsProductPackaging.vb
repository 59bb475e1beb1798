Imports System.ComponentModel
Imports System.Data.SqlClient

''' <summary>
''' One instance stands for one row of ProductPackaging. IsNew and IsDirty decide whether Save
''' inserts, updates or does nothing. The bulk merge methods clear both flags on every record they
''' upload.
''' </summary>
Friend Class DbSmsProductPackaging
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	''' <summary>
	''' CommandTimeout is measured in seconds, so 30000 allows about 8 hours 20 minutes per command.
	''' </summary>
	Public Const SQLTIMEOUT As Integer = 30000

	''' <summary>
	''' This name is used both for the uploaded #Source column and for the test in the UPDATE branch
	''' of the merge.
	''' </summary>
	Protected Const BULK_MERGE_MODIFIED_FLAG_FIELD As String = "__MODIFIED__"

	Private m_intProductPackagingID As Integer
	Private m_strProductPackaging As String
	
	Private m_blnIsNew As Boolean
	Private m_blnIsDirty As Boolean
	
	''' <summary>
	''' Используется для выборки всех полей из таблицы. Все поля указаны с экранированием имен
	''' </summary>
	Public Shared ReadOnly EscapedSelectFields As String() = {"[ProductPackagingID]", "[ProductPackaging]"}

	Public Property ProductPackagingID() As Integer
		Get
			Return m_intProductPackagingID
		End Get
		Set(value As Integer)
			' Changing the ID does not mark the record dirty, so an ID change alone is not written
			' by Save; it only raises PropertyChanged.
			If Not Equals(m_intProductPackagingID, value) Then
				m_intProductPackagingID = value
				RaisePropertyChanged("ProductPackagingID")
			End If
		End Set
	End Property
	
	Public Property ProductPackaging() As String
		Get
			Return m_strProductPackaging
		End Get
		Set(value As String)
			' The comparison is ordinal and case-sensitive, and Nothing differs from an empty
			' string. For example, "Box" to "box" or Nothing to "" marks the record dirty.
			If Not Equals(m_strProductPackaging, value) Then
				m_strProductPackaging = value
				m_blnIsDirty = True
				RaisePropertyChanged("ProductPackaging")
			End If
		End Set
	End Property
	

	''' <summary>
	''' Создает запись, проставляет флаги, чтобы при сохранении была сделана вставка
	''' </summary>
	Public Sub New()
		' Records built by the reader constructors keep both flags False, so Save does nothing for
		' them until ProductPackaging changes.
		m_blnIsNew = True
	End Sub

	''' <summary>
	''' Заполняет запись данными из таблицы БД
	''' </summary>
	Protected Sub New(drReader As SqlDataReader)
		' Columns are read by position, so the column order must be ID then ProductPackaging, as
		' CreateSelect emits it.
		m_intProductPackagingID = CType(drReader(0), Integer)
		m_strProductPackaging = CType(drReader(1), String)
	End Sub

	''' <summary>
	''' Заполняет запись данными из таблицы БД
	''' </summary>
	Public Sub New(drReader As SqlDataReader, oOrdinals As Ordinals)
		' An ordinal of -1 means the column is absent from the result, and the field keeps its
		' default of 0 or Nothing.
		If oOrdinals.FieldProductPackagingID > -1 Then
			m_intProductPackagingID = CType(drReader(oOrdinals.FieldProductPackagingID), Integer)
		End If
		If oOrdinals.FieldProductPackaging > -1 Then
			m_strProductPackaging = CType(drReader(oOrdinals.FieldProductPackaging), String)
		End If
	End Sub

	Protected Sub RaisePropertyChanged(strPropertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
	End Sub

	''' <summary>
	''' Задает параметры процедуры вставки записи в таблицу ProductPackaging
	''' </summary>
	Protected Sub SetParamsInsert(scCommand As SqlCommand)
		' Parameters are set by position, so the order must match the Add calls in CreateInsert,
		' CreateUpdate and CreateDelete.
		scCommand.Parameters(0).Value = If(CObj(m_strProductPackaging), DBNull.Value)
	End Sub

	''' <summary>
	''' Задает параметры процедуры обновления записи в таблице ProductPackaging
	''' </summary>
	Protected Sub SetParamsUpdate(scCommand As SqlCommand)
		scCommand.Parameters(0).Value = m_intProductPackagingID
		scCommand.Parameters(1).Value = If(CObj(m_strProductPackaging), DBNull.Value)
	End Sub

	''' <summary>
	''' Задает параметры процедуры удаления записи в таблице ProductPackaging
	''' </summary>
	Protected Sub SetParamsDelete(scCommand As SqlCommand)
		scCommand.Parameters(0).Value = m_intProductPackagingID
	End Sub

	''' <summary>
	''' Задает строку записи в таблице ProductPackaging при объединении со столбцами результирующей таблицы
	''' </summary>
	Protected Sub SetRowMerge(drRow As DataRow)
		' Positions follow the column order of CreateBulkMergeTable. The third column is the
		' modified flag that gates the UPDATE branch.
		drRow(0) = m_intProductPackagingID
		drRow(1) = m_strProductPackaging
		drRow(2) = m_blnIsDirty
	End Sub

	''' <summary>
	''' Задает строку записи в таблице ProductPackaging для удаления
	''' </summary>
	Protected Sub SetRowDelete(drRow As DataRow)
		drRow(0) = m_intProductPackagingID
	End Sub

	''' <summary>
	''' Возвращает количество записей в таблице ProductPackaging
	''' </summary>
	Public Shared Function GetCount(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
		Using cmdSelect As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
			Return CType(LoadFromScalar(cmdSelect), Integer)
		End Using
	End Function

	''' <summary>
	''' Выбирает записи из таблицы ProductPackaging
	''' </summary>
	Public Shared Function LoadAll(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As List(Of DbSmsProductPackaging)
		Using cmdSelect As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
			Return LoadFromCommandList(cmdSelect)
		End Using
	End Function
	
	''' <summary>
	''' Находит запись в таблице ProductPackaging, удовлетворяющую заданным условиям
	''' </summary>
	Public Shared Function LoadByID(intProductPackagingID As Integer, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As DbSmsProductPackaging
		Using cmdSelect As SqlCommand = CreateSelect({"[ProductPackagingID] = @ProductPackagingID"}, {CreateParam("@ProductPackagingID", SqlDbType.Int, intProductPackagingID)}, Nothing, scConnection, stTransaction)
			Return LoadFromCommand(cmdSelect)
		End Using
	End Function

	''' <summary>
	''' Сохраняет запись в таблице ProductPackaging. При необходимости производится вставка или обновление
	''' </summary>
	Public Sub Save(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
		If m_blnIsNew Then	'вставка
			Using scInsert As SqlCommand = CreateInsert(scConnection, stTransaction)
				SetParamsInsert(scInsert)
				' Assigning through the property raises PropertyChanged with the server-generated
				' ID.
				ProductPackagingID = CType(scInsert.ExecuteScalar(), Integer)
				m_blnIsNew = False
				m_blnIsDirty = False
			End Using
		ElseIf m_blnIsDirty Then	'обновление
			Using scUpdate As SqlCommand = CreateUpdate(scConnection, stTransaction)
				SetParamsUpdate(scUpdate)
				scUpdate.ExecuteNonQuery()
				m_blnIsNew = False
				m_blnIsDirty = False
			End Using
		End If
	End Sub

	''' <summary>
	''' Удаляет запись из таблицы ProductPackaging
	''' </summary>
	Public Sub Delete(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing)
		' A record that was never saved has no row to delete.
		If m_blnIsNew Then Exit Sub
		
		Using scDelete As SqlCommand = CreateDelete(scConnection, stTransaction)
			SetParamsDelete(scDelete)
			scDelete.ExecuteNonQuery()
		End Using
	End Sub

	''' <summary>
	''' Изменяет существующие и добавляет новые записи в таблицу ProductPackaging
	''' </summary>
	Public Shared Function Save(lstRecords As List(Of DbSmsProductPackaging), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
		Dim llstRecordsToSave As New LinkedList(Of DbSmsProductPackaging)
		For Each tRecord As DbSmsProductPackaging In lstRecords
			' Only new or dirty records are uploaded, so a list with nothing changed runs an empty
			' merge and returns zero counts.
			If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then llstRecordsToSave.AddLast(tRecord)
		Next

		Return BulkMerge(llstRecordsToSave.ToArray(), True, True, False, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Заменяет содержимое таблицы ProductPackaging переданными данными
	''' </summary>
	Public Shared Function Sync(lstRecords As List(Of DbSmsProductPackaging), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Changes
		' Every record is uploaded and delete is enabled, so afterwards the table holds only rows
		' whose IDs appear in the list, plus the rows inserted from it.
		Return BulkMerge(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Удаляет записи из таблицы ProductPackaging, соответствующие переданным
	''' </summary>
	Public Shared Function Delete(lstRecords As List(Of DbSmsProductPackaging), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Integer
		Return BulkDelete(lstRecords.ToArray(), scConnection, stTransaction)
	End Function

	''' <summary>
	''' Заменяет/вставляет записи таблицы ProductPackaging данными из массива
	''' </summary>
	Private Shared Function BulkMerge(atRecords As DbSmsProductPackaging(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
		'Создаем временную таблицу, в которую BulkCopy загрузит данные
		CreateMergeSourceTempTable(scConnection, stTransaction)

		Dim trcChanges As Changes
		Try
			'Загружаем данные из массива во временную таблицу на сервере 
			UploadMergeRecordsToTemp(atRecords, scConnection, stTransaction)

			'Выполняем MERGE из временной таблицы в таблицу ProductPackaging
			Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
				'Делаем MERGE и при необходимости получаем RecordIndex для новых записей с автоинкрементными полями
				trcChanges = ProcessMerge(atRecords, scMerge, scConnection, stTransaction)
			End Using
		Finally
			' This runs on success and on failure so #Source does not stay on the session. A later
			' CREATE TABLE [#Source] on the same connection would fail while the table exists. If
			' creating the table throws, this block is never reached.
			DropSourceTempTable(scConnection, stTransaction)
		End Try

		' Flags are cleared only after the merge returns. On an exception the records keep their
		' state and can be saved again. Only the records passed to this method are touched.
		For Each tRecord As DbSmsProductPackaging In atRecords
			tRecord.m_blnIsNew = False
			tRecord.m_blnIsDirty = False
		Next
		Return trcChanges
	End Function

	''' <summary>
	''' Удаляет записи таблицы ProductPackaging при помощи массового копирования и DELETE
	''' </summary>
	Private Shared Function BulkDelete(atRecords As DbSmsProductPackaging(), scConnection As SqlConnection, stTransaction As SqlTransaction) As Integer
		'Создаем временную таблицу, в которую BulkCopy загрузит данные
		CreateDeleteSourceTempTable(scConnection, stTransaction)

		Dim drRow As DataRow
		Try
			Using dtbBulkDelete As DataTable = CreateBulkDeleteTable()
				'Наполняем временную таблицу значениями, которые нужно удалить
				For Each tRecord As DbSmsProductPackaging In atRecords
					drRow = dtbBulkDelete.NewRow()
					tRecord.SetRowDelete(drRow)
					dtbBulkDelete.Rows.Add(drRow)
				Next

				'Загружаем во временную таблицу значения из массива структур
				Using scBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
					scBulkCopy.DestinationTableName = "#Source"

					For Each dcColumn As DataColumn In dtbBulkDelete.Columns
						scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
					Next

					scBulkCopy.WriteToServer(dtbBulkDelete)
				End Using
			End Using

			'Выполняем массовое удаление записей по значениям из временной таблицы
			Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
				' Returns the number of table rows deleted. IDs with no matching row add nothing,
				' and an ID listed twice still deletes its row once.
				Return scDelete.ExecuteNonQuery()
			End Using
		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try
	End Function

	''' <summary>
	''' Обрабатывает обновившиеся записи при пакетной вставке и замене
	''' </summary>
	Private Shared Function ProcessMerge(atRecords As DbSmsProductPackaging(), scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Changes
		Dim intInserted As Integer
		Dim intUpdated As Integer
		Dim intDeleted As Integer

		'Получаем RecordIndex для новых записей, для которых могут понадобиться сгенерированные на сервере данные из автоинкрементных и вычислимых полей
		Using drReader As SqlDataReader = scMerge.ExecuteReader()
			Try
				Do While drReader.Read()
					' Example: with three records where the one at index 1 is new, its output row
					' carries RecordIndex 1 and the generated identity, and that identity is
					' written back to atRecords(1). Deleted rows have no source row, so their
					' RecordIndex is NULL and no record is touched. Updated rows get back the ID
					' they already had, so the setter raises no event.
					If Not drReader.IsDBNull(2) Then atRecords(CType(drReader(2), Integer)).ProductPackagingID = CType(drReader(0), Integer)

					' $action yields INSERT, UPDATE or DELETE, and lowering it makes the match
					' independent of case. Matched rows that are not modified produce no output
					' row and are not counted.
					Select Case CType(drReader(1), String).ToLower
						Case "insert"
							intInserted += 1
						Case "update"
							intUpdated += 1
						Case "delete"
							intDeleted += 1
					End Select
				Loop
			Finally
				drReader.Close()
			End Try
		End Using
		Return New Changes(intInserted, intUpdated, intDeleted)
	End Function

	''' <summary>
	''' Загружает записи таблицы ProductPackaging во временную таблицу для пакетной вставки и замены
	''' </summary>
	Private Shared Sub UploadMergeRecordsToTemp(atRecords As DbSmsProductPackaging(), scConnection As SqlConnection, stTransaction As SqlTransaction)
		'Создаем временную таблицу, в которую BulkCopy загрузит данные
		Using dtbBulkMerge As DataTable = CreateBulkMergeTable()
			Dim drRow As DataRow

			'Наполняем временную таблицу значениями, которые нужно обновить
			For Each tRecord As DbSmsProductPackaging In atRecords
				drRow = dtbBulkMerge.NewRow()
				tRecord.SetRowMerge(drRow)
				dtbBulkMerge.Rows.Add(drRow)
			Next

			'Загружаем во временную таблицу значения из массива. Значение RecordIndex вызывает ошибку выполнения запроса
			Using scBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
				scBulkCopy.DestinationTableName = "#Source"

				' Columns are mapped by name, so DataTable column names must equal #Source column
				' names. __RecordIndex__ is left unmapped so the server generates it.
				For Each dcColumn As DataColumn In dtbBulkMerge.Columns
					scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
				Next

				scBulkCopy.WriteToServer(dtbBulkMerge)
			End Using
		End Using
	End Sub

	''' <summary>
	''' Создает временную таблицу для загрузки данных таблицы ProductPackaging для расширенной вставки и обновления
	''' </summary>
	Protected Shared Sub CreateMergeSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
		' The IDENTITY(0, 1) column numbers uploaded rows 0, 1, 2… in the order they are written,
		' which is the order of atRecords. A RecordIndex returned by MERGE is therefore the array
		' position of its record. The column has no DataTable column and no mapping, so only the
		' server fills it. The flag column is NOT NULL, so every uploaded row must carry a
		' modified value.
		Dim strSQL As String = "CREATE TABLE [#Source] ([ProductPackagingID] INT, [ProductPackaging] VARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
		Using scCreate As New SqlCommand(strSQL, scConnection, stTransaction)
			scCreate.CommandTimeout = SQLTIMEOUT
			scCreate.ExecuteNonQuery()
		End Using
	End Sub

	''' <summary>
	''' Создает временную таблицу для загрузки набора удаляемых значений таблицы ProductPackaging
	''' </summary>
	Protected Shared Sub CreateDeleteSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
		Dim strSQL As String = "CREATE TABLE [#Source] ([ProductPackagingID] INT)"
		Using scCreate As New SqlCommand(strSQL, scConnection, stTransaction)
			scCreate.CommandTimeout = SQLTIMEOUT
			scCreate.ExecuteNonQuery()
		End Using
	End Sub

	''' <summary>
	''' Удаляет временную таблицу в базе данных
	''' </summary>
	Protected Shared Sub DropSourceTempTable(scConnection As SqlConnection, stTransaction As SqlTransaction)
		Dim strSQL As String = "DROP TABLE [#Source]"
		Using scDrop As New SqlCommand(strSQL, scConnection, stTransaction)
			scDrop.CommandTimeout = SQLTIMEOUT
			scDrop.ExecuteNonQuery()
		End Using
	End Sub
	''' <summary>
	''' Возвращает таблицу DataTable с необходимыми столбцами для расширенной вставки и обновления
	''' </summary>
	Private Shared Function CreateBulkMergeTable() As DataTable
		Dim tblMerge As New DataTable("ProductPackaging")

		With tblMerge.Columns
			.Add("ProductPackagingID", GetType(Integer))
			.Add("ProductPackaging", GetType(String))
			.Add(BULK_MERGE_MODIFIED_FLAG_FIELD, GetType(Boolean))
		End With

		Return tblMerge
	End Function

	''' <summary>
	''' Возвращает таблицу DataTable с необходимыми столбцами для пакетного удаления
	''' </summary>
	Private Shared Function CreateBulkDeleteTable() As DataTable
		Dim tblMerge As New DataTable("ProductPackaging")

		With tblMerge.Columns
			.Add("ProductPackagingID", GetType(Integer))
		End With

		Return tblMerge
	End Function

	''' <summary>
	''' Загружает значение из базы данных
	''' </summary>
	Protected Shared Function LoadFromScalar(scCommand As SqlCommand) As Object
		Return scCommand.ExecuteScalar()
	End Function

	''' <summary>
	''' Загружает одну запись из базы данных
	''' </summary>
	Protected Shared Function LoadFromCommand(scCommand As SqlCommand) As DbSmsProductPackaging
		Dim objResult As DbSmsProductPackaging = Nothing

		Using drReader As SqlDataReader = scCommand.ExecuteReader()
			Try
				' Only the first row is read, and when there is none Nothing is returned.
				If drReader.Read() Then objResult = New DbSmsProductPackaging(drReader)
			Finally
				drReader.Close()
			End Try
		End Using

		Return objResult
	End Function

	''' <summary>
	''' Загружает массив записей из базы данных
	''' </summary>
	Protected Shared Function LoadFromCommandList(scCommand As SqlCommand) As List(Of DbSmsProductPackaging)
		Dim lstResults As New List(Of DbSmsProductPackaging)

		Using drReader As SqlDataReader = scCommand.ExecuteReader()
			Try
				Do While drReader.Read()
					lstResults.Add(New DbSmsProductPackaging(drReader))
				Loop
			Finally
				drReader.Close()
			End Try
		End Using

		Return lstResults
	End Function

	''' <summary>
	''' Возвращает параметр запроса
	''' </summary>
	Protected Shared Function CreateParam(strName As String, sdtType As SqlDbType, objValue As Object) As SqlParameter
		Return New SqlParameter(strName, sdtType) With {.Value = objValue}
	End Function

	''' <summary>
	''' Возвращает команду для подсчета количества записей таблицы ProductPackaging
	''' </summary>
	Protected Shared Function CreateCount(astrWhere As String(), aspParams As SqlParameter(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
		Dim strSQL As String = "SELECT COUNT(*)" & vbNewLine &
			"FROM [ProductPackaging]"

		' Each condition is wrapped in its own parentheses so an OR inside one cannot widen the
		' others. For example, {"a = 1 OR b = 2", "c = 3"} gives WHERE (a = 1 OR b = 2) AND (c =
		' 3). Conditions are raw SQL text, and values belong in aspParams.
		If (Not astrWhere Is Nothing) AndAlso astrWhere.Length > 0 Then strSQL &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"

		Dim scCommand As New SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
		If (Not aspParams Is Nothing) AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)
		Return scCommand
	End Function

	''' <summary>
	''' Возвращает команду для выборки записей таблицы ProductPackaging
	''' </summary>
	Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), astrSort As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
		Return CreateSelect(astrWhere, aspParams, astrSort, -1, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Возвращает команду для выборки записей таблицы ProductPackaging
	''' </summary>
	Protected Shared Function CreateSelect(astrWhere As String(), aspParams As SqlParameter(), astrSort As String(), intLimit As Integer, scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
		Dim strSelect As String
		' A negative limit means no TOP clause. A limit of zero gives TOP (0) and an empty result.
		If intLimit < 0 Then
			strSelect = "SELECT "
		Else
			strSelect = "SELECT TOP (" & intLimit & ") "
		End If

		Dim strSQL As String = strSelect &
			"[ProductPackagingID], [ProductPackaging]" & vbNewLine &
			"FROM [ProductPackaging]"

		If (Not astrWhere Is Nothing) AndAlso astrWhere.Length > 0 Then strSQL &= vbNewLine & "WHERE (" & String.Join(")" & vbNewLine & "AND (", astrWhere) & ")"
		If (Not astrSort Is Nothing) AndAlso astrSort.Length > 0 Then strSQL &= vbNewLine & "ORDER BY " & String.Join(", ", astrSort)

		Dim scCommand As New SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}

		If (Not aspParams Is Nothing) AndAlso aspParams.Length > 0 Then scCommand.Parameters.AddRange(aspParams)

		Return scCommand
	End Function
	
	''' <summary>
	''' Возвращает команду вставки записи в таблицу ProductPackaging
	''' </summary>
	Private Shared Function CreateInsert(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
		' This uses the same table-variable route as the merge. ExecuteScalar returns the first
		' column of the first row, which is the new identity.
		Dim strSQL As String = "DECLARE @Output TABLE([ProductPackagingID] INT);" & vbNewLine &
			"INSERT INTO [ProductPackaging] ([ProductPackaging])" & vbNewLine &
			"OUTPUT INSERTED.[ProductPackagingID] INTO @Output" & vbNewLine &
			"VALUES (@ProductPackaging);" & vbNewLine &
			"SELECT * FROM @Output"

		Dim scCommand As New SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
		scCommand.Parameters.Add("@ProductPackaging", SqlDbType.VarChar)
		Return scCommand
	End Function
	
	''' <summary>
	''' Возвращает команду обновления записей в таблице ProductPackaging
	''' </summary>
	Private Shared Function CreateUpdate(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
		Dim strSQL As String = "UPDATE [ProductPackaging]" & vbNewLine &
			"SET [ProductPackaging] = @ProductPackaging" & vbNewLine &
			"WHERE ([ProductPackagingID] = @ProductPackagingID)"

		Dim scCommand As New SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
		scCommand.Parameters.Add("@ProductPackagingID", SqlDbType.Int)
		scCommand.Parameters.Add("@ProductPackaging", SqlDbType.VarChar)
		Return scCommand
	End Function
	
	''' <summary>
	''' Возвращает команду удаления записей таблицы ProductPackaging
	''' </summary>
	Private Shared Function CreateDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
		Dim strSQL As String = "DELETE FROM [ProductPackaging]" & vbNewLine &
			"WHERE [ProductPackagingID] = @ProductPackagingID"

		Dim scCommand As New SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
		scCommand.Parameters.Add("@ProductPackagingID", SqlDbType.Int)
		Return scCommand
	End Function

	''' <summary>
	''' Возвращает команду пакетной вставки/замены записей в таблице ProductPackaging
	''' </summary>
	Private Shared Function CreateBulkMerge(blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, astrPartitionFields As String(), scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
		Dim strSQL As String = "DECLARE @Output TABLE([ProductPackagingID] INT, [__Action__] NVARCHAR(10), [__RecordIndex__] BIGINT);" & vbNewLine &
			"MERGE INTO [ProductPackaging] AS d" & vbNewLine &
			"USING [#Source] AS s" & vbNewLine &
			"ON (((d.[ProductPackagingID] IS NOT NULL AND s.[ProductPackagingID] IS NOT NULL AND d.[ProductPackagingID] = s.[ProductPackagingID]) OR (d.[ProductPackagingID] IS NULL AND s.[ProductPackagingID] IS NULL)))" & vbNewLine

		' Every call in this class passes Nothing for the partition fields, so the ON clause is
		' the ID match alone.
		If Not (astrPartitionFields Is Nothing) AndAlso astrPartitionFields.Length > 0 Then strSQL &= "AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = s." & EscapeSqlName(strField)).ToArray()) & ")" & vbNewLine

		If blnInsert Then
			strSQL &= "WHEN NOT MATCHED BY TARGET" & vbNewLine &
			"    THEN INSERT ([ProductPackaging])" & vbNewLine &
			"    VALUES (s.[ProductPackaging])" & vbNewLine
		End If

		If blnDelete Then
			If Not (astrPartitionFields Is Nothing) AndAlso astrPartitionFields.Length > 0 Then
				strSQL &= "WHEN NOT MATCHED BY SOURCE AND (" & String.Join(") AND (", astrPartitionFields.Select(Function(strField) "d." & EscapeSqlName(strField) & " = @" & strField).ToArray()) & ")" & vbNewLine
			Else
				' Without partition fields every table row absent from #Source is deleted, so Sync
				' with an empty list empties the table.
				strSQL &= "WHEN NOT MATCHED BY SOURCE" & vbNewLine
			End If

			strSQL &= "    THEN DELETE" & vbNewLine
		End If
		
		If blnUpdate Then
			' Only rows flagged as modified are updated. In Sync, records that were loaded and
			' left unchanged are matched but neither written nor reported.
			strSQL &= "WHEN MATCHED AND " & EscapeSqlName(BULK_MERGE_MODIFIED_FLAG_FIELD) & " = 1" & vbNewLine &
			"    THEN UPDATE SET d.[ProductPackaging] = s.[ProductPackaging]" & vbNewLine
		End If

		' MERGE must be terminated with a semicolon. Output goes into a table variable and is
		' selected afterwards, because a plain OUTPUT clause without INTO is rejected when the
		' target table has enabled triggers.
		strSQL &= "OUTPUT INSERTED.[ProductPackagingID], $action, s.[__RecordIndex__] INTO @Output;" & vbNewLine &
			"SELECT * FROM @Output"

		Return New SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
	End Function

	''' <summary>
	''' Возвращает команду пакетного удаления записей таблицы ProductPackaging
	''' </summary>
	Private Shared Function CreateBulkDelete(scConnection As SqlConnection, stTransaction As SqlTransaction) As SqlCommand
		Dim strSQL As String = "DELETE d" & vbNewLine &
			"FROM [ProductPackaging] d" & vbNewLine &
			"INNER JOIN [#Source] s ON (((d.[ProductPackagingID] IS NOT NULL AND s.[ProductPackagingID] IS NOT NULL AND d.[ProductPackagingID] = s.[ProductPackagingID]) OR (d.[ProductPackagingID] IS NULL AND s.[ProductPackagingID] IS NULL)))"

		Return New SqlCommand(strSQL, scConnection, stTransaction) With {.CommandTimeout = SQLTIMEOUT}
	End Function

	''' <summary>
	''' Возвращает строку с экранированием для подстановки идентификатора SQL
	''' </summary>
	Private Shared Function EscapeSqlName(strName As String) As String
		' Doubling the closing bracket keeps a name containing ] as one identifier, so a]b becomes
		' [a]]b].
		Return "[" & strName.Replace("]", "]]") & "]"
	End Function
	
#Region "Ordinals"
	''' <summary>
	''' Maps column names of any result set to positions, so a record can be read from a query whose
	''' columns differ in order or number from CreateSelect.
	''' </summary>
	Public NotInheritable Class Ordinals
		Public FieldProductPackagingID As Integer
		Public FieldProductPackaging As Integer

		Public Sub New(drReader As SqlDataReader, Optional strFieldPrefix As String = Nothing)
			Dim lstFields As New List(Of String)

			For intFieldNum As Integer = 0 To drReader.FieldCount - 1
				lstFields.Add(drReader.GetName(intFieldNum).ToLower())
			Next

			' Column names are lowercased but the prefix is not, so the prefix must be passed in
			' lower case. For example, "pp_" finds a column named PP_ProductPackaging, while "PP_"
			' finds nothing.
			FieldProductPackagingID = lstFields.IndexOf((If(strFieldPrefix, String.Empty)) & "productpackagingid")
			FieldProductPackaging = lstFields.IndexOf((If(strFieldPrefix, String.Empty)) & "productpackaging")
		End Sub
	End Class
#End Region
#Region "Changes"
	Public Structure Changes
		Public Total As Integer
		Public Inserted As Integer
		Public Updated As Integer
		Public Deleted As Integer

		Public Sub New(intInserted As Integer, intUpdated As Integer, intDeleted As Integer)
			' Total is computed once here, and changing a field afterwards does not update it. For
			' example, 2 inserted, 1 updated and 3 deleted gives Total 6.
			Total = intInserted + intUpdated + intDeleted
			Inserted = intInserted
			Updated = intUpdated
			Deleted = intDeleted
		End Sub
	End Structure
#End Region
	
#Region "Async additions"
#Region "Loading"
	''' <summary>
	''' Возвращает количество записей в таблице ProductPackaging
	''' </summary>
	Public Shared Async Function GetCountAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
		Using scCommand As SqlCommand = CreateCount(Nothing, Nothing, scConnection, stTransaction)
			Return CType(Await LoadFromScalarAsync(scCommand), Integer)
		End Using
	End Function

	''' <summary>
	''' Выбирает записи из таблицы ProductPackaging
	''' </summary>
	Public Shared Async Function LoadAllAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of List(Of DbSmsProductPackaging))
		Using scCommand As SqlCommand = CreateSelect(Nothing, Nothing, Nothing, scConnection, stTransaction)
			Return Await LoadFromCommandListAsync(scCommand)
		End Using
	End Function
	
	''' <summary>
	''' Находит запись в таблице ProductPackaging, удовлетворяющую заданным условиям
	''' </summary>
	Public Shared Async Function LoadByIDAsync(intProductPackagingID As Integer, scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of DbSmsProductPackaging)
		Using scCommand As SqlCommand = CreateSelect({"[ProductPackagingID] = @ProductPackagingID"}, {CreateParam("@ProductPackagingID", SqlDbType.Int, intProductPackagingID)}, Nothing, scConnection, stTransaction)
			Return Await LoadFromCommandAsync(scCommand)
		End Using
	End Function
#End Region
#Region "Update commands"
	''' <summary>
	''' Сохраняет запись в таблице ProductPackaging. При необходимости производится вставка или обновление
	''' </summary>
	Public Async Function SaveAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
		If m_blnIsNew Then	'вставка
			Using scInsert As SqlCommand = CreateInsert(scConnection, stTransaction)
				SetParamsInsert(scInsert)
				ProductPackagingID = CType(Await scInsert.ExecuteScalarAsync(), Integer)
				m_blnIsNew = False
				m_blnIsDirty = False
			End Using
		ElseIf m_blnIsDirty Then	'обновление
			Using scUpdate As SqlCommand = CreateUpdate(scConnection, stTransaction)
				SetParamsUpdate(scUpdate)
				Await scUpdate.ExecuteNonQueryAsync()
				m_blnIsNew = False
				m_blnIsDirty = False
			End Using
		End If
	End Function

	''' <summary>
	''' Удаляет запись из таблицы ProductPackaging
	''' </summary>
	Public Async Function DeleteAsync(scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task
		If m_blnIsNew Then Exit Function

		Using scDelete As SqlCommand = CreateDelete(scConnection, stTransaction)
			SetParamsDelete(scDelete)
			Await scDelete.ExecuteNonQueryAsync()
		End Using
	End Function

	''' <summary>
	''' Изменяет существующие и добавляет новые записи в таблицу ProductPackaging
	''' </summary>
	Public Shared Async Function SaveAsync(lstRecords As List(Of DbSmsProductPackaging), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
		Dim llstRecordsToSave As New LinkedList(Of DbSmsProductPackaging)
		For Each tRecord As DbSmsProductPackaging In lstRecords
			If tRecord.m_blnIsNew OrElse tRecord.m_blnIsDirty Then llstRecordsToSave.AddLast(tRecord)
		Next

		Return Await BulkMergeAsync(llstRecordsToSave.ToArray(), True, True, False, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Заменяет содержимое таблицы ProductPackaging переданными данными
	''' </summary>
	Public Shared Async Function SyncAsync(lstRecords As List(Of DbSmsProductPackaging), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Changes)
		Return Await BulkMergeAsync(lstRecords.ToArray(), True, True, True, scConnection, stTransaction)
	End Function

	''' <summary>
	''' Удаляет записи из таблицы ProductPackaging, соответствующие переданным
	''' </summary>
	Public Shared Async Function DeleteAsync(lstRecords As List(Of DbSmsProductPackaging), scConnection As SqlConnection, Optional stTransaction As SqlTransaction = Nothing) As Task(Of Integer)
		Return Await BulkDeleteAsync(lstRecords.ToArray(), scConnection, stTransaction)
	End Function

	''' <summary>
	''' Заменяет/вставляет записи таблицы ProductPackaging данными из массива
	''' </summary>
	Private Shared Async Function BulkMergeAsync(atRecords As DbSmsProductPackaging(), blnInsert As Boolean, blnUpdate As Boolean, blnDelete As Boolean, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)
		'Создаем временную таблицу, в которую BulkCopy загрузит данные
		Await CreateMergeSourceTempTableAsync(scConnection, stTransaction)

		Dim trcChanges As Changes
		Try
			'Загружаем данные из массива во временную таблицу на сервере 
			Await UploadMergeRecordsToTempAsync(atRecords, scConnection, stTransaction)

			'Выполняем MERGE из временной таблицы в таблицу ProductPackaging
			Using scMerge As SqlCommand = CreateBulkMerge(blnInsert, blnUpdate, blnDelete, Nothing, scConnection, stTransaction)
				'Делаем MERGE и при необходимости получаем RecordIndex для новых записей с автоинкрементными полями
				trcChanges = Await ProcessMergeAsync(atRecords, scMerge, scConnection, stTransaction)
			End Using
		Finally
			' Await is not allowed in a Finally block in Visual Basic, so the drop runs
			' synchronously here.
			DropSourceTempTable(scConnection, stTransaction)
		End Try

		For Each tRecord As DbSmsProductPackaging In atRecords
			tRecord.m_blnIsNew = False
			tRecord.m_blnIsDirty = False
		Next
		Return trcChanges
	End Function

	''' <summary>
	''' Удаляет записи таблицы ProductPackaging при помощи массового копирования и DELETE
	''' </summary>
	Private Shared Async Function BulkDeleteAsync(atRecords As DbSmsProductPackaging(), scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Integer)
		'Создаем временную таблицу, в которую BulkCopy загрузит данные
		Await CreateDeleteSourceTempTableAsync(scConnection, stTransaction)

		Dim drRow As DataRow
		Try
			Using dtbBulkDelete As DataTable = CreateBulkDeleteTable()
				'Наполняем временную таблицу значениями, которые нужно удалить
				For Each tRecord As DbSmsProductPackaging In atRecords
					drRow = dtbBulkDelete.NewRow()
					tRecord.SetRowDelete(drRow)
					dtbBulkDelete.Rows.Add(drRow)
				Next

				'Загружаем во временную таблицу значения из массива структур
				Using scBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
					scBulkCopy.DestinationTableName = "#Source"

					For Each dcColumn As DataColumn In dtbBulkDelete.Columns
						scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
					Next

					scBulkCopy.WriteToServer(dtbBulkDelete)
				End Using
			End Using

			'Выполняем массовое удаление записей по значениям из временной таблицы
			Using scDelete As SqlCommand = CreateBulkDelete(scConnection, stTransaction)
				Return Await scDelete.ExecuteNonQueryAsync()
			End Using
		Finally
			DropSourceTempTable(scConnection, stTransaction)
		End Try
	End Function

	''' <summary>
	''' Обрабатывает обновившиеся записи при пакетной вставке и замене
	''' </summary>
	Private Shared Async Function ProcessMergeAsync(atRecords As DbSmsProductPackaging(), scMerge As SqlCommand, scConnection As SqlConnection, stTransaction As SqlTransaction) As Task(Of Changes)
		Dim intInserted As Integer
		Dim intUpdated As Integer
		Dim intDeleted As Integer

		'Получаем RecordIndex для новых записей, для которых могут понадобиться сгенерированные на сервере данные из автоинкрементных и вычислимых полей
		Using drReader As SqlDataReader = Await scMerge.ExecuteReaderAsync()
			Try
				Do While Await drReader.ReadAsync()
					If Not drReader.IsDBNull(2) Then atRecords(CType(drReader(2), Integer)).ProductPackagingID = CType(drReader(0), Integer)

					Select Case CType(drReader(1), String).ToLower
						Case "insert"
							intInserted += 1
						Case "update"
							intUpdated += 1
						Case "delete"
							intDeleted += 1
					End Select
				Loop
			Finally
				drReader.Close()
			End Try
		End Using
		Return New Changes(intInserted, intUpdated, intDeleted)
	End Function

	''' <summary>
	''' Загружает записи таблицы ProductPackaging во временную таблицу для пакетной вставки и замены
	''' </summary>
	Private Shared Async Function UploadMergeRecordsToTempAsync(atRecords As DbSmsProductPackaging(), scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		'Создаем временную таблицу, в которую BulkCopy загрузит данные
		Using dtbBulkMerge As DataTable = CreateBulkMergeTable()
			Dim drRow As DataRow

			'Наполняем временную таблицу значениями, которые нужно обновить
			For Each tRecord As DbSmsProductPackaging In atRecords
				drRow = dtbBulkMerge.NewRow()
				tRecord.SetRowMerge(drRow)
				dtbBulkMerge.Rows.Add(drRow)
			Next

			'Загружаем во временную таблицу значения из массива. Значение RecordIndex вызывает ошибку выполнения запроса
			Using scBulkCopy As New SqlBulkCopy(scConnection, SqlBulkCopyOptions.Default, stTransaction)
				scBulkCopy.DestinationTableName = "#Source"

				For Each dcColumn As DataColumn In dtbBulkMerge.Columns
					scBulkCopy.ColumnMappings.Add(New SqlBulkCopyColumnMapping(dcColumn.ColumnName, dcColumn.ColumnName))
				Next

				Await scBulkCopy.WriteToServerAsync(dtbBulkMerge)
			End Using
		End Using
	End Function
#End Region
#Region "Temp tables"
	''' <summary>
	''' Создает временную таблицу для загрузки данных таблицы ProductPackaging для расширенной вставки и обновления
	''' </summary>
	Protected Shared Async Function CreateMergeSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		' This must stay identical to CreateMergeSourceTempTable, because the same upload and
		' MERGE text run against it.
		Dim strSQL As String = "CREATE TABLE [#Source] ([ProductPackagingID] INT, [ProductPackaging] VARCHAR(MAX), [__RecordIndex__] BIGINT IDENTITY(0, 1), [__MODIFIED__] BIT NOT NULL)"
		Using scCreate As New SqlCommand(strSQL, scConnection, stTransaction)
			scCreate.CommandTimeout = SQLTIMEOUT
			Await scCreate.ExecuteNonQueryAsync()
		End Using
	End Function

	''' <summary>
	''' Создает временную таблицу для загрузки набора удаляемых значений таблицы ProductPackaging
	''' </summary>
	Protected Shared Async Function CreateDeleteSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		Dim strSQL As String = "CREATE TABLE [#Source] ([ProductPackagingID] INT)"
		Using scCreate As New SqlCommand(strSQL, scConnection, stTransaction)
			scCreate.CommandTimeout = SQLTIMEOUT
			Await scCreate.ExecuteNonQueryAsync()
		End Using
	End Function

	''' <summary>
	''' Удаляет временную таблицу в базе данных
	''' </summary>
	Protected Shared Async Function DropSourceTempTableAsync(scConnection As SqlConnection, stTransaction As SqlTransaction) As Task
		Dim strSQL As String = "DROP TABLE [#Source]"
		Using scDrop As New SqlCommand(strSQL, scConnection, stTransaction)
			scDrop.CommandTimeout = SQLTIMEOUT
			Await scDrop.ExecuteNonQueryAsync()
		End Using
	End Function
#End Region
#Region "Helpers"
	''' <summary>
	''' Загружает значение из базы данных
	''' </summary>
	Protected Shared Async Function LoadFromScalarAsync(scCommand As SqlCommand) As Task(Of Object)
		Return Await scCommand.ExecuteScalarAsync()
	End Function

	''' <summary>
	''' Загружает одну запись из базы данных
	''' </summary>
	Protected Shared Async Function LoadFromCommandAsync(scCommand As SqlCommand) As Task(Of DbSmsProductPackaging)
		Dim objResult As DbSmsProductPackaging = Nothing

		Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
			Try
				If Await drReader.ReadAsync() Then objResult = New DbSmsProductPackaging(drReader)
			Finally
				drReader.Close()
			End Try
		End Using

		Return objResult
	End Function

	''' <summary>
	''' Загружает массив записей из базы данных
	''' </summary>
	Protected Shared Async Function LoadFromCommandListAsync(scCommand As SqlCommand) As Task(Of List(Of DbSmsProductPackaging))
		Dim lstResults As New List(Of DbSmsProductPackaging)

		Using drReader As SqlDataReader = Await scCommand.ExecuteReaderAsync()
			Try
				Do While Await drReader.ReadAsync()
					lstResults.Add(New DbSmsProductPackaging(drReader))
				Loop
			Finally
				drReader.Close()
			End Try
		End Using

		Return lstResults
	End Function
#End Region
#End Region
End Class

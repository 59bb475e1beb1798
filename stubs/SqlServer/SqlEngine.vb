' Stand-in for Microsoft SQL Server, used because none can be had on this machine.
' Runs the T-SQL that one client session sends on that session's own SQLite connection: what
' SQLite understands passes through, and the T-SQL forms it lacks (TOP, table variables, OUTPUT,
' MERGE, DELETE ... FROM ... JOIN, temp tables with IDENTITY, bulk loads) are carried out here.

Imports System.Globalization

''' <summary>What one statement gives back: a result set, a row count, or both.</summary>
Public Class StatementResult
    Public Columns As List(Of TdsColumn)
    Public Rows As List(Of Object())
    Public RowCount As Long
    Public HasCount As Boolean
End Class

Public Class SqlEngine
    Implements IDisposable

    Private m_scConnection As SqliteConnection
    Private ReadOnly m_strDatabaseFile As String
    ' Identity columns of this session's temp tables: table name -> (column, next value, step).
    Private ReadOnly m_dicIdentities As New Dictionary(Of String, Tuple(Of String, Long, Long))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_lstTableVariables As New List(Of String)
    Private m_intTransactionDepth As Integer

    Public Sub New(strDatabaseFile As String)
        m_strDatabaseFile = strDatabaseFile
        Open()
    End Sub

    Private Sub Open()
        m_scConnection = New SqliteConnection($"Data Source={m_strDatabaseFile};Pooling=False")
        m_scConnection.Open()
        Execute("PRAGMA busy_timeout = 30000")
        Execute("PRAGMA synchronous = NORMAL")
        m_dicIdentities.Clear()
        m_intTransactionDepth = 0
    End Sub

    ''' <summary>A pooled connection reused by the client starts afresh: no temp tables, no transaction.</summary>
    Public Sub Reset()
        m_scConnection.Dispose()
        Open()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_scConnection.Dispose()
    End Sub

    Private Sub Execute(strSql As String)
        Using scCommand As SqliteCommand = m_scConnection.CreateCommand()
            scCommand.CommandText = strSql
            scCommand.ExecuteNonQuery()
        End Using
    End Sub

#Region "Transactions"

    Public Sub BeginTransaction()
        ' BEGIN IMMEDIATE takes SQLite's write lock on the whole database file. A second session's
        ' BEGIN therefore waits, up to the busy_timeout set in Open. In SQL Server, sessions that
        ' change different rows do not block each other.
        If m_intTransactionDepth = 0 Then Execute("BEGIN IMMEDIATE")
        m_intTransactionDepth += 1
    End Sub

    Public Sub CommitTransaction()
        If m_intTransactionDepth = 0 Then Throw New InvalidOperationException("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        m_intTransactionDepth -= 1
        If m_intTransactionDepth = 0 Then Execute("COMMIT")
    End Sub

    Public Sub RollbackTransaction()
        If m_intTransactionDepth = 0 Then Throw New InvalidOperationException("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        m_intTransactionDepth = 0
        Execute("ROLLBACK")
    End Sub

#End Region

#Region "Batches"

    ''' <summary>
    ''' Runs a batch statement by statement. A failing statement throws; what the batch did before
    ''' it stays, as in SQL Server. Table variables live until the batch ends.
    ''' </summary>
    Public Function ExecuteBatch(strBatch As String, dicParameters As IDictionary(Of String, Object)) As List(Of StatementResult)
        Dim lstResults As New List(Of StatementResult)
        Try
            Dim mBulkInfo As Match = Regex.Match(strBatch, "^\s*select @@trancount;\s*SET FMTONLY ON select \* from (.+?) SET FMTONLY OFF(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If mBulkInfo.Success Then Return BulkTargetInfo(mBulkInfo.Groups(1).Value.Trim().Trim("["c, "]"c), mBulkInfo.Groups(2).Value.Trim().Length > 0)
            For Each strStatement As String In SplitStatements(strBatch)
                Dim srResult As StatementResult = ExecuteStatement(strStatement, dicParameters)
                If srResult IsNot Nothing Then lstResults.Add(srResult)
            Next
        Finally
            For Each strVariable As String In m_lstTableVariables
                Execute($"DROP TABLE IF EXISTS temp.[{strVariable}]")
            Next
            m_lstTableVariables.Clear()
        End Try
        Return lstResults
    End Function

    ''' <summary>Splits on semicolons outside strings, brackets and parentheses.</summary>
    Private Shared Function SplitStatements(strBatch As String) As List(Of String)
        Dim lstStatements As New List(Of String)
        For Each strPart As String In SplitTopLevel(strBatch, ";"c)
            If strPart.Trim().Length > 0 Then lstStatements.Add(strPart.Trim())
        Next
        Return lstStatements
    End Function

    Public Shared Function SplitTopLevel(strText As String, chSeparator As Char) As List(Of String)
        Dim lstParts As New List(Of String)
        Dim intDepth As Integer, intStart As Integer
        Dim chQuote As Char = Nothing
        For intIndex As Integer = 0 To strText.Length - 1
            Dim chCurrent As Char = strText(intIndex)
            If chQuote <> Nothing Then
                If chCurrent = chQuote Then chQuote = Nothing
            ElseIf chCurrent = "'"c Then
                chQuote = "'"c
            ElseIf chCurrent = "["c Then
                chQuote = "]"c
            ElseIf chCurrent = "("c Then
                intDepth += 1
            ElseIf chCurrent = ")"c Then
                intDepth -= 1
            ElseIf chCurrent = chSeparator AndAlso intDepth = 0 Then
                lstParts.Add(strText.Substring(intStart, intIndex - intStart))
                intStart = intIndex + 1
            End If
        Next
        lstParts.Add(strText.Substring(intStart))
        Return lstParts
    End Function

    Private Function ExecuteStatement(strStatement As String, dicParameters As IDictionary(Of String, Object)) As StatementResult
        Dim rxOptions As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Dim mMatch As Match

        ' Every SET statement is dropped without effect. Options such as NOCOUNT, XACT_ABORT or
        ' IDENTITY_INSERT change nothing here, whereas SQL Server applies them to the session.
        If Regex.IsMatch(strStatement, "^SET\s", rxOptions) Then Return Nothing

        mMatch = Regex.Match(strStatement, "^DECLARE\s+(@\w+)\s+TABLE\s*\((.*)\)$", rxOptions)
        If mMatch.Success Then
            Dim strName As String = mMatch.Groups(1).Value
            ' If the same table variable is declared twice in one batch, this stub replaces it.
            ' SQL Server rejects the second declaration.
            Execute($"DROP TABLE IF EXISTS temp.[{strName}]")
            Execute($"CREATE TEMP TABLE [{strName}] ({TranslateColumns(strName, mMatch.Groups(2).Value)})")
            m_lstTableVariables.Add(strName)
            Return Nothing
        End If

        strStatement = Translate(strStatement)

        mMatch = Regex.Match(strStatement, "^CREATE\s+TABLE\s+\[?(#\w+)\]?\s*\((.*)\)$", rxOptions)
        If mMatch.Success Then
            Execute($"CREATE TEMP TABLE [{mMatch.Groups(1).Value}] ({TranslateColumns(mMatch.Groups(1).Value, mMatch.Groups(2).Value)})")
            Return Nothing
        End If

        mMatch = Regex.Match(strStatement, "^DROP\s+TABLE\s+\[?(#\w+)\]?$", rxOptions)
        If mMatch.Success Then
            Execute($"DROP TABLE temp.[{mMatch.Groups(1).Value}]")
            m_dicIdentities.Remove(mMatch.Groups(1).Value)
            Return Nothing
        End If

        mMatch = Regex.Match(strStatement, "^insert\s+bulk\s+(\S+)", rxOptions)
        If mMatch.Success Then
            PendingBulkTable = mMatch.Groups(1).Value.Trim("["c, "]"c)
            Return Nothing
        End If

        ' Only the INSERT form with OUTPUT ... INTO a table variable and a VALUES list is
        ' rewritten. An OUTPUT clause without INTO, or one followed by SELECT or DEFAULT VALUES,
        ' reaches SQLite as written. SQL Server accepts those forms.
        mMatch = Regex.Match(strStatement, "^INSERT\s+INTO\s+(\S+)\s*\((.*?)\)\s*OUTPUT\s+(.*?)\s+INTO\s+(\[@\w+\])\s*VALUES\s*\((.*)\)$", rxOptions)
        If mMatch.Success Then
            Dim strReturning As String = Regex.Replace(mMatch.Groups(3).Value, "\bINSERTED\.", "", RegexOptions.IgnoreCase)
            Dim srInserted As StatementResult = Query($"INSERT INTO {mMatch.Groups(1).Value} ({mMatch.Groups(2).Value}) VALUES ({mMatch.Groups(5).Value}) RETURNING {strReturning}", dicParameters)
            For Each aoRow As Object() In srInserted.Rows
                InsertRow(mMatch.Groups(4).Value, Nothing, aoRow)
            Next
            Return New StatementResult With {.RowCount = srInserted.Rows.Count, .HasCount = True}
        End If

        mMatch = Regex.Match(strStatement, "^MERGE\s", rxOptions)
        If mMatch.Success Then Return Merge(strStatement, dicParameters)

        ' Only DELETE alias FROM with an INNER JOIN is recognised. Other joined deletes, such as
        ' those with a LEFT JOIN, reach SQLite unchanged, where SQL Server would accept them.
        mMatch = Regex.Match(strStatement, "^DELETE\s+(\w+)\s+FROM\s+(\S+)\s+(?:AS\s+)?(\w+)\s+INNER\s+JOIN\s+(\S+)\s+(?:AS\s+)?(\w+)\s+ON\s+(.*)$", rxOptions)
        If mMatch.Success Then
            Dim g As GroupCollection = mMatch.Groups
            strStatement = $"DELETE FROM {g(2).Value} WHERE rowid IN (SELECT {g(3).Value}.rowid FROM {g(2).Value} AS {g(3).Value} INNER JOIN {g(4).Value} AS {g(5).Value} ON {g(6).Value})"
        End If

        Return Query(strStatement, dicParameters)
    End Function

    ''' <summary>The T-SQL spellings SQLite lacks, rewritten in place.</summary>
    Private Function Translate(strStatement As String) As String
        ' SELECT TOP (n) ... becomes SELECT ... LIMIT n.
        Dim mTop As Match = Regex.Match(strStatement, "^SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s", RegexOptions.IgnoreCase)
        ' Only a literal count right after the statement's leading SELECT is rewritten. The
        ' following reach SQLite unchanged, though SQL Server accepts them: TOP with a variable,
        ' TOP inside a subquery, and TOP in UPDATE, DELETE or INSERT.
        If mTop.Success Then strStatement = "SELECT " & strStatement.Substring(mTop.Length) & " LIMIT " & mTop.Groups(1).Value
        ' Table variables are temp tables named after the variable.
        For Each strVariable As String In m_lstTableVariables
            strStatement = Regex.Replace(strStatement, "(?<![\w\[])" & Regex.Escape(strVariable) & "\b", "[" & strVariable & "]")
        Next
        Return strStatement
    End Function

    ''' <summary>
    ''' Column definitions for SQLite: the SQL Server type stays as the declared type (so results
    ''' are typed from it), text compares without case, IDENTITY is kept here.
    ''' </summary>
    Private Function TranslateColumns(strTable As String, strColumns As String) As String
        Dim lstColumns As New List(Of String)
        For Each strColumn As String In SplitTopLevel(strColumns, ","c)
            Dim mColumn As Match = Regex.Match(strColumn.Trim(), "^(\[[^\]]+\]|\w+)\s+(\w+(?:\s*\([^)]*\))?)(.*)$", RegexOptions.Singleline)
            Dim strType As String = SqlColumnType.SqliteName(mColumn.Groups(2).Value)
            Dim strRest As String = mColumn.Groups(3).Value
            Dim mIdentity As Match = Regex.Match(strRest, "IDENTITY\s*\(\s*(-?\d+)\s*,\s*(-?\d+)\s*\)", RegexOptions.IgnoreCase)
            If mIdentity.Success Then
                ' IDENTITY is removed from the SQLite definition, and only BulkInsert numbers the
                ' column, from the recorded seed and step. This code assigns nothing on a plain
                ' INSERT into a temp table or table variable, whereas SQL Server numbers the
                ' column on every insert.
                m_dicIdentities(strTable) = Tuple.Create(mColumn.Groups(1).Value.Trim("["c, "]"c), CLng(mIdentity.Groups(1).Value), CLng(mIdentity.Groups(2).Value))
                strRest = strRest.Remove(mIdentity.Index, mIdentity.Length)
            End If
            ' SQLite's NOCASE folds only ASCII letters, so "É" and "é" compare unequal here. A
            ' case-insensitive SQL Server collation treats them as equal.
            lstColumns.Add($"{mColumn.Groups(1).Value} {strType}{If(SqlColumnType.Parse(strType).IsText, " COLLATE NOCASE", "")}{strRest}")
        Next
        Return String.Join(", ", lstColumns)
    End Function

#End Region

#Region "Queries"

    Private Function CreateCommand(strSql As String, dicParameters As IDictionary(Of String, Object)) As SqliteCommand
        Dim scCommand As SqliteCommand = m_scConnection.CreateCommand()
        scCommand.CommandText = strSql
        If dicParameters IsNot Nothing Then
            For Each kvParameter As KeyValuePair(Of String, Object) In dicParameters
                If strSql.IndexOf(kvParameter.Key, StringComparison.OrdinalIgnoreCase) >= 0 Then
                    scCommand.Parameters.AddWithValue(kvParameter.Key, If(kvParameter.Value, DBNull.Value))
                End If
            Next
        End If
        Return scCommand
    End Function

    ''' <summary>Runs one SQLite statement; a statement that returns columns gives a result set.</summary>
    Public Function Query(strSql As String, dicParameters As IDictionary(Of String, Object)) As StatementResult
        Using scCommand As SqliteCommand = CreateCommand(strSql, dicParameters)
            Using drReader As SqliteDataReader = scCommand.ExecuteReader()
                Dim srResult As New StatementResult
                If drReader.FieldCount = 0 Then
                    srResult.RowCount = drReader.RecordsAffected
                    srResult.HasCount = True
                    Return srResult
                End If
                srResult.Rows = New List(Of Object())
                Dim astrDeclared(drReader.FieldCount - 1) As String
                For intIndex As Integer = 0 To drReader.FieldCount - 1
                    astrDeclared(intIndex) = DeclaredType(drReader, intIndex)
                Next
                While drReader.Read()
                    Dim aoRow(drReader.FieldCount - 1) As Object
                    drReader.GetValues(aoRow)
                    srResult.Rows.Add(aoRow)
                End While
                srResult.Columns = New List(Of TdsColumn)
                For intIndex As Integer = 0 To drReader.FieldCount - 1
                    Dim intColumn As Integer = intIndex
                    Dim strType As String = astrDeclared(intColumn)
                    ' Where no type is declared, the type is taken from the values. An empty or
                    ' all-NULL column is reported as INT, and an integer column becomes BIGINT
                    ' once any value falls outside the Int32 range. SQL Server derives the type
                    ' from the expression itself.
                    If strType Is Nothing Then strType = InferType(srResult.Rows.Select(Function(aoRow) aoRow(intColumn)))
                    srResult.Columns.Add(New TdsColumn With {.Name = drReader.GetName(intIndex), .Type = SqlColumnType.Parse(strType)})
                Next
                srResult.RowCount = If(drReader.RecordsAffected >= 0, drReader.RecordsAffected, srResult.Rows.Count)
                srResult.HasCount = True
                Return srResult
            End Using
        End Using
    End Function

    ''' <summary>The column's declared type, or Nothing for an expression.</summary>
    Private Shared Function DeclaredType(drReader As SqliteDataReader, intIndex As Integer) As String
        Try
            Dim strType As String = drReader.GetDataTypeName(intIndex)
            ' Without a declared type SQLite names only the storage class of the current row.
            Return If(strType Is Nothing OrElse {"INTEGER", "REAL", "TEXT", "BLOB"}.Contains(strType), If(strType = "INTEGER", Nothing, strType), strType)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Function InferType(ieValues As IEnumerable(Of Object)) As String
        Dim objFirst As Object = ieValues.FirstOrDefault(Function(objValue) objValue IsNot Nothing AndAlso Not TypeOf objValue Is DBNull)
        If TypeOf objFirst Is Long Then
            Return If(ieValues.All(Function(objValue) Not TypeOf objValue Is Long OrElse (CLng(objValue) >= Integer.MinValue AndAlso CLng(objValue) <= Integer.MaxValue)), "INT", "BIGINT")
        End If
        If TypeOf objFirst Is Double Then Return "FLOAT"
        If TypeOf objFirst Is Byte() Then Return "VARBINARY"
        If objFirst Is Nothing Then Return "INT"
        Return "NVARCHAR"
    End Function

    ''' <summary>Inserts one row of values into a table, in table order or under the given names.</summary>
    Private Sub InsertRow(strTable As String, astrColumns As IList(Of String), aoValues As IList(Of Object))
        Dim dicValues As New Dictionary(Of String, Object)
        For intIndex As Integer = 0 To aoValues.Count - 1
            dicValues("@__v" & intIndex) = aoValues(intIndex)
        Next
        Dim strColumns As String = If(astrColumns Is Nothing, "", "(" & String.Join(", ", astrColumns.Select(Function(strName) "[" & strName & "]")) & ") ")
        Query($"INSERT INTO {strTable} {strColumns}VALUES ({String.Join(", ", dicValues.Keys)})", dicValues)
    End Sub

#End Region

#Region "MERGE"

    ''' <summary>
    ''' MERGE INTO target AS d USING source AS s ON ... WHEN ... OUTPUT ... [INTO @var]: pairs are
    ''' found first, then matched rows are updated, unmatched target rows deleted and unmatched
    ''' source rows inserted, each affected row giving one OUTPUT row.
    ''' </summary>
    Private Function Merge(strStatement As String, dicParameters As IDictionary(Of String, Object)) As StatementResult
        Dim mMerge As Match = Regex.Match(strStatement, "^MERGE\s+(?:INTO\s+)?(\S+)\s+(?:AS\s+)?(\w+)\s+USING\s+(\S+)\s+(?:AS\s+)?(\w+)\s+ON\s+(.*?)\s+(WHEN\s.*?)(?:\s+OUTPUT\s+(.*?)(?:\s+INTO\s+(\S+))?)?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not mMerge.Success Then Throw New NotSupportedException("This MERGE form is not supported by the stand-in.")
        Dim strTarget As String = mMerge.Groups(1).Value, strTargetAlias As String = mMerge.Groups(2).Value
        Dim strSource As String = mMerge.Groups(3).Value, strSourceAlias As String = mMerge.Groups(4).Value
        Dim strOn As String = mMerge.Groups(5).Value

        Dim dicParams As New Dictionary(Of String, Object)(If(dicParameters, New Dictionary(Of String, Object)))
        Dim lstPairs As New List(Of Long())
        For Each aoRow As Object() In Query($"SELECT {strSourceAlias}.rowid, {strTargetAlias}.rowid FROM {strSource} AS {strSourceAlias} INNER JOIN {strTarget} AS {strTargetAlias} ON {strOn} ORDER BY 1", dicParams).Rows
            lstPairs.Add({CLng(aoRow(0)), CLng(aoRow(1))})
        Next
        Dim hsMatchedSource As New HashSet(Of Long)(lstPairs.Select(Function(alPair) alPair(0)))
        Dim hsMatchedTarget As New HashSet(Of Long)(lstPairs.Select(Function(alPair) alPair(1)))

        ' One entry per affected row: action, source rowid, target row before, target row after.
        Dim lstChanges As New List(Of Tuple(Of String, Long?, Dictionary(Of String, Object), Dictionary(Of String, Object)))

        For Each strClause As String In Regex.Split(mMerge.Groups(6).Value, "\bWHEN\s+", RegexOptions.IgnoreCase).Where(Function(strPart) strPart.Trim().Length > 0)
            Dim mClause As Match = Regex.Match(strClause.Trim(), "^(MATCHED|NOT\s+MATCHED(?:\s+BY\s+(TARGET|SOURCE))?)(?:\s+AND\s+(.*?))?\s+THEN\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim strCondition As String = If(mClause.Groups(3).Success, mClause.Groups(3).Value, "1 = 1")
            Dim strAction As String = mClause.Groups(4).Value.Trim()
            If mClause.Groups(1).Value.ToUpperInvariant() = "MATCHED" Then
                ' Each WHEN MATCHED clause runs over every pair, so with two MATCHED clauses a row
                ' can be updated twice. A target row joined to several source rows is updated once
                ' per source row. SQL Server applies only the first clause whose condition holds,
                ' and raises an error when one target row would be changed more than once.
                For Each alPair As Long() In lstPairs
                    dicParams("@__s") = alPair(0) : dicParams("@__d") = alPair(1)
                    Dim dicBefore As Dictionary(Of String, Object) = LoadRow(strTarget, alPair(1))
                    ' WHEN MATCHED ... THEN UPDATE SET d.[a] = s.[a], ...: SQLite's SET takes bare names.
                    Dim strSet As String = String.Join(", ", SplitTopLevel(Regex.Replace(strAction, "^UPDATE\s+SET\s+", "", RegexOptions.IgnoreCase), ","c).Select(Function(strAssign) Regex.Replace(strAssign.Trim(), "^\w+\.", "")))
                    If Query($"UPDATE {strTarget} AS {strTargetAlias} SET {strSet} FROM {strSource} AS {strSourceAlias} WHERE {strTargetAlias}.rowid = @__d AND {strSourceAlias}.rowid = @__s AND ({strCondition})", dicParams).RowCount > 0 Then
                        lstChanges.Add(Tuple.Create("UPDATE", CType(alPair(0), Long?), dicBefore, LoadRow(strTarget, alPair(1))))
                    End If
                Next
            ElseIf mClause.Groups(2).Value.ToUpperInvariant() = "SOURCE" Then
                ' The action text is not read here, so any WHEN NOT MATCHED BY SOURCE clause
                ' deletes, even one written THEN UPDATE. SQL Server would carry that out as an
                ' update.
                For Each aoRow As Object() In Query($"SELECT {strTargetAlias}.rowid FROM {strTarget} AS {strTargetAlias} WHERE ({strCondition}) ORDER BY 1", dicParams).Rows
                    Dim lngTarget As Long = CLng(aoRow(0))
                    If hsMatchedTarget.Contains(lngTarget) Then Continue For
                    dicParams("@__d") = lngTarget
                    Dim dicBefore As Dictionary(Of String, Object) = LoadRow(strTarget, lngTarget)
                    Query($"DELETE FROM {strTarget} WHERE rowid = @__d", dicParams)
                    lstChanges.Add(Tuple.Create("DELETE", CType(Nothing, Long?), dicBefore, CType(Nothing, Dictionary(Of String, Object))))
                Next
            Else
                Dim mInsert As Match = Regex.Match(strAction, "^INSERT\s*\((.*?)\)\s*VALUES\s*\((.*)\)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                For Each aoRow As Object() In Query($"SELECT {strSourceAlias}.rowid FROM {strSource} AS {strSourceAlias} WHERE ({strCondition}) ORDER BY 1", dicParams).Rows
                    Dim lngSource As Long = CLng(aoRow(0))
                    If hsMatchedSource.Contains(lngSource) Then Continue For
                    dicParams("@__s") = lngSource
                    Query($"INSERT INTO {strTarget} ({mInsert.Groups(1).Value}) SELECT {mInsert.Groups(2).Value} FROM {strSource} AS {strSourceAlias} WHERE {strSourceAlias}.rowid = @__s", dicParams)
                    Dim lngNew As Long = CLng(Query("SELECT last_insert_rowid()", Nothing).Rows(0)(0))
                    lstChanges.Add(Tuple.Create("INSERT", CType(lngSource, Long?), CType(Nothing, Dictionary(Of String, Object)), LoadRow(strTarget, lngNew)))
                Next
            End If
        Next

        Dim srResult As New StatementResult With {.RowCount = lstChanges.Count, .HasCount = True}
        If Not mMerge.Groups(7).Success Then Return srResult
        Dim lstOutput As List(Of String) = SplitTopLevel(mMerge.Groups(7).Value, ","c).Select(Function(strItem) strItem.Trim()).ToList()
        Dim lstRows As New List(Of Object())
        For Each tChange In lstChanges
            Dim dicSource As Dictionary(Of String, Object) = If(tChange.Item2.HasValue, LoadRow(strSource, tChange.Item2.Value), Nothing)
            lstRows.Add(lstOutput.Select(Function(strItem) OutputValue(strItem, tChange.Item1, strSourceAlias, dicSource, tChange.Item3, tChange.Item4)).ToArray())
        Next
        If mMerge.Groups(8).Success Then
            For Each aoRow As Object() In lstRows
                InsertRow(mMerge.Groups(8).Value, Nothing, aoRow)
            Next
        Else
            srResult.Rows = lstRows
            srResult.Columns = lstOutput.Select(Function(strItem, intIndex) New TdsColumn With {.Name = Regex.Replace(strItem, "^.*\.|[\[\]$]", ""), .Type = SqlColumnType.Parse(InferType(lstRows.Select(Function(aoRow) aoRow(intIndex))))}).ToList()
        End If
        Return srResult
    End Function

    Private Shared Function OutputValue(strItem As String, strAction As String, strSourceAlias As String, dicSource As Dictionary(Of String, Object),
                                        dicDeleted As Dictionary(Of String, Object), dicInserted As Dictionary(Of String, Object)) As Object
        If strItem.Equals("$action", StringComparison.OrdinalIgnoreCase) Then Return strAction
        ' Each item must be a single alias and column. For example, inserted.* or an expression
        ' such as inserted.a + 1 finds no such key and throws. SQL Server accepts both.
        Dim mItem As Match = Regex.Match(strItem, "^(\w+)\.\[?([^\]]+)\]?$")
        Dim dicRow As Dictionary(Of String, Object)
        Select Case mItem.Groups(1).Value.ToUpperInvariant()
            Case "INSERTED" : dicRow = dicInserted
            Case "DELETED" : dicRow = dicDeleted
            Case strSourceAlias.ToUpperInvariant() : dicRow = dicSource
            Case Else : Throw New NotSupportedException($"OUTPUT item {strItem} is not supported by the stand-in.")
        End Select
        If dicRow Is Nothing Then Return DBNull.Value
        Return dicRow(mItem.Groups(2).Value)
    End Function

    Private Function LoadRow(strTable As String, lngRowID As Long) As Dictionary(Of String, Object)
        Dim srRow As StatementResult = Query($"SELECT * FROM {strTable} WHERE rowid = @__r", New Dictionary(Of String, Object) From {{"@__r", lngRowID}})
        Dim dicRow As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For intIndex As Integer = 0 To srRow.Columns.Count - 1
            dicRow(srRow.Columns(intIndex).Name) = srRow.Rows(0)(intIndex)
        Next
        Return dicRow
    End Function

#End Region

#Region "Bulk load"

    ''' <summary>The table named by the last "insert bulk" statement; the next bulk load goes there.</summary>
    Public PendingBulkTable As String

    ''' <summary>
    ''' SqlBulkCopy asks first for @@trancount, the target's columns (no rows) and their
    ''' collations (one row per column, no collation name, so the client adds no COLLATE).
    ''' </summary>
    Private Function BulkTargetInfo(strTable As String, blnCollations As Boolean) As List(Of StatementResult)
        Dim lstResults As New List(Of StatementResult)
        lstResults.Add(New StatementResult With {.Columns = New List(Of TdsColumn) From {New TdsColumn With {.Name = "", .Type = New SqlColumnType(SqlKind.Int)}},
                                                 .Rows = New List(Of Object()) From {New Object() {m_intTransactionDepth}}, .RowCount = 1, .HasCount = True})
        Dim srColumns As StatementResult = Query($"SELECT * FROM [{strTable}] LIMIT 0", Nothing)
        Dim tIdentity As Tuple(Of String, Long, Long) = Nothing
        If m_dicIdentities.TryGetValue(strTable, tIdentity) Then
            For Each tcColumn As TdsColumn In srColumns.Columns
                tcColumn.IsIdentity = tcColumn.Name.Equals(tIdentity.Item1, StringComparison.OrdinalIgnoreCase)
            Next
        End If
        srColumns.HasCount = False
        lstResults.Add(srColumns)
        If blnCollations Then
            lstResults.Add(New StatementResult With {
                .Columns = New List(Of TdsColumn) From {
                    New TdsColumn With {.Name = "colid", .Type = New SqlColumnType(SqlKind.Int)},
                    New TdsColumn With {.Name = "name", .Type = New SqlColumnType(SqlKind.String)},
                    New TdsColumn With {.Name = "tds_collation", .Type = New SqlColumnType(SqlKind.Binary)},
                    New TdsColumn With {.Name = "collation_name", .Type = New SqlColumnType(SqlKind.String)}},
                .Rows = srColumns.Columns.Select(Function(tcColumn, intIndex) New Object() {intIndex + 1, tcColumn.Name, DBNull.Value, DBNull.Value}).ToList(),
                .RowCount = srColumns.Columns.Count, .HasCount = True})
        End If
        Return lstResults
    End Function

    ''' <summary>Inserts the rows of a bulk load, numbering the table's IDENTITY column itself.</summary>
    Public Function BulkInsert(lstColumns As List(Of TdsColumn), lstRows As List(Of Object())) As Long
        Dim strTable As String = PendingBulkTable
        PendingBulkTable = Nothing
        Dim lstNames As List(Of String) = lstColumns.Select(Function(tcColumn) tcColumn.Name).ToList()
        Dim tIdentity As Tuple(Of String, Long, Long) = Nothing
        Dim blnNumber As Boolean = m_dicIdentities.TryGetValue(strTable, tIdentity) AndAlso Not lstNames.Contains(tIdentity.Item1, StringComparer.OrdinalIgnoreCase)
        If blnNumber Then lstNames.Add(tIdentity.Item1)
        For Each aoRow As Object() In lstRows
            Dim lstValues As New List(Of Object)(aoRow)
            If blnNumber Then
                lstValues.Add(tIdentity.Item2)
                tIdentity = Tuple.Create(tIdentity.Item1, tIdentity.Item2 + tIdentity.Item3, tIdentity.Item3)
                m_dicIdentities(strTable) = tIdentity
            End If
            InsertRow($"[{strTable}]", lstNames, lstValues)
        Next
        Return lstRows.Count
    End Function

#End Region

End Class

' Stand-in for Microsoft SQL Server, used because none can be had on this machine.
' The SQL Server column types this stand-in serves, and their TDS encodings in both directions.

Imports System.Globalization
Imports System.Numerics

''' <summary>The kinds of SQL Server types the stand-in stores and sends.</summary>
Public Enum SqlKind
    Int
    BigInt
    SmallInt
    TinyInt
    Bit
    [Decimal]
    Money
    SmallMoney
    Float
    Real
    DateTime
    [Date]
    DateTime2
    [String]
    Guid
    Binary
End Enum

''' <summary>A column type: its kind and, for decimals, precision and scale.</summary>
Public Class SqlColumnType
    Public Kind As SqlKind
    Public Precision As Byte = 18
    Public Scale As Byte = 0

    Public Sub New(eKind As SqlKind)
        Kind = eKind
    End Sub

    ''' <summary>
    ''' The name a type is declared under in SQLite: DECIMAL(29,9) becomes DECIMAL_29_9, since SQLite
    ''' reports declared types without their parenthesised part. The affinity SQLite derives from
    ''' the name stays the same.
    ''' </summary>
    Public Shared Function SqliteName(strType As String) As String
        Return Regex.Replace(strType.Trim(), "\s*\(\s*(\w+)\s*(?:,\s*(\w+)\s*)?\)", Function(m) "_" & m.Groups(1).Value & If(m.Groups(2).Success, "_" & m.Groups(2).Value, ""))
    End Function

    ''' <summary>Reads a declared type such as "INT", "DECIMAL_29_9" or "DECIMAL(29,9)".</summary>
    Public Shared Function Parse(strDeclared As String) As SqlColumnType
        Dim mMatch As Match = Regex.Match(SqliteName(If(strDeclared, "")), "^([A-Za-z0-9]+)(?:_(\w+?))?(?:_(\d+))?$", RegexOptions.IgnoreCase)
        Dim strName As String = mMatch.Groups(1).Value.ToUpperInvariant()
        Select Case strName
            Case "INT", "INTEGER" : Return New SqlColumnType(SqlKind.Int)
            Case "BIGINT" : Return New SqlColumnType(SqlKind.BigInt)
            Case "SMALLINT" : Return New SqlColumnType(SqlKind.SmallInt)
            Case "TINYINT" : Return New SqlColumnType(SqlKind.TinyInt)
            Case "BIT" : Return New SqlColumnType(SqlKind.Bit)
            Case "DECIMAL", "NUMERIC"
                Dim ctType As New SqlColumnType(SqlKind.Decimal)
                If mMatch.Groups(2).Success AndAlso IsNumeric(mMatch.Groups(2).Value) Then ctType.Precision = CByte(mMatch.Groups(2).Value)
                If mMatch.Groups(3).Success Then ctType.Scale = CByte(mMatch.Groups(3).Value)
                Return ctType
            Case "MONEY" : Return New SqlColumnType(SqlKind.Money)
            Case "SMALLMONEY" : Return New SqlColumnType(SqlKind.SmallMoney)
            ' A size given to FLOAT is dropped by the pattern, so FLOAT(24) still becomes an
            ' 8-byte Float. SQL Server treats float(1) to float(24) as real.
            Case "FLOAT", "REAL", "DOUBLE" : Return New SqlColumnType(If(strName = "REAL", SqlKind.Real, SqlKind.Float))
            ' SMALLDATETIME is read as DateTime, so such a column is described and sent as an
            ' 8-byte datetime. SQL Server sends smalldatetime as 4 bytes of days and minutes.
            Case "DATETIME", "SMALLDATETIME" : Return New SqlColumnType(SqlKind.DateTime)
            Case "DATE" : Return New SqlColumnType(SqlKind.Date)
            Case "DATETIME2" : Return New SqlColumnType(SqlKind.DateTime2)
            Case "UNIQUEIDENTIFIER" : Return New SqlColumnType(SqlKind.Guid)
            Case "VARBINARY", "BINARY", "IMAGE", "BLOB" : Return New SqlColumnType(SqlKind.Binary)
            ' Any type name not listed becomes a text column here. SQL Server rejects a type name
            ' it does not know.
            Case Else : Return New SqlColumnType(SqlKind.String)
        End Select
    End Function

    ''' <summary>True for the types SQLite should compare as text without regard to case.</summary>
    Public ReadOnly Property IsText As Boolean
        Get
            Return Kind = SqlKind.String
        End Get
    End Property
End Class

''' <summary>A column of a result set or of a bulk load.</summary>
Public Class TdsColumn
    Public Name As String
    Public Type As SqlColumnType
    Public IsIdentity As Boolean
    ' What the client declared, for values it sends (bulk load rows).
    Public WireType As Byte
    Public WireLength As Integer
    Public WireScale As Byte
End Class

''' <summary>Writes TDS tokens into a growing buffer.</summary>
Public Class TdsWriter
    Public ReadOnly Buffer As New MemoryStream()

    ' SQL_Latin1_General_CP1_CI_AS: code page 1252, case-insensitive.
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub [Byte](bValue As Byte)
        Buffer.WriteByte(bValue)
    End Sub

    Public Sub Bytes(abValue As Byte())
        Buffer.Write(abValue, 0, abValue.Length)
    End Sub

    Public Sub [UShort](intValue As Integer)
        Bytes(BitConverter.GetBytes(CUShort(intValue)))
    End Sub

    Public Sub Int(intValue As Integer)
        Bytes(BitConverter.GetBytes(intValue))
    End Sub

    Public Sub [Long](lngValue As Long)
        Bytes(BitConverter.GetBytes(lngValue))
    End Sub

    ''' <summary>B_VARCHAR: a one-byte character count, then UCS-2.</summary>
    Public Sub BVarChar(strValue As String)
        strValue = If(strValue, "")
        [Byte](CByte(strValue.Length))
        Bytes(Encoding.Unicode.GetBytes(strValue))
    End Sub

    ''' <summary>US_VARCHAR: a two-byte character count, then UCS-2.</summary>
    Public Sub UsVarChar(strValue As String)
        [UShort](strValue.Length)
        Bytes(Encoding.Unicode.GetBytes(strValue))
    End Sub

    Public Sub Done(intToken As Byte, intStatus As Integer, lngRowCount As Long)
        [Byte](intToken)
        [UShort](intStatus)
        ' The current-command field of every DONE token is written as 0. SQL Server puts the token
        ' of the statement that finished there.
        [UShort](0)
        [Long](lngRowCount)
    End Sub

    Public Sub EnvChange(bType As Byte, abNew As Byte(), abOld As Byte())
        [Byte](&HE3)
        [UShort](1 + abNew.Length + abOld.Length)
        [Byte](bType)
        Bytes(abNew)
        Bytes(abOld)
    End Sub

    Public Sub [Error](strMessage As String, intNumber As Integer)
        Dim twBody As New TdsWriter()
        twBody.Int(intNumber)
        twBody.Byte(1)
        twBody.Byte(16)
        twBody.UsVarChar(strMessage)
        twBody.BVarChar("SqlServerStandIn")
        twBody.BVarChar("")
        twBody.Int(1)
        [Byte](&HAA)
        [UShort](CInt(twBody.Buffer.Length))
        Bytes(twBody.Buffer.ToArray())
    End Sub

    Public Sub ColumnMetadata(lstColumns As IList(Of TdsColumn))
        [Byte](&H81)
        [UShort](lstColumns.Count)
        For Each tcColumn As TdsColumn In lstColumns
            Int(0)
            [UShort](If(tcColumn.IsIdentity, &H10, &H1))
            TypeInfo(tcColumn.Type)
            BVarChar(tcColumn.Name)
        Next
    End Sub

    Private Sub TypeInfo(ctType As SqlColumnType)
        Select Case ctType.Kind
            Case SqlKind.Int : [Byte](&H26) : [Byte](4)
            Case SqlKind.BigInt : [Byte](&H26) : [Byte](8)
            Case SqlKind.SmallInt : [Byte](&H26) : [Byte](2)
            Case SqlKind.TinyInt : [Byte](&H26) : [Byte](1)
            Case SqlKind.Bit : [Byte](&H68) : [Byte](1)
            ' Decimals always declare 17 bytes. SQL Server declares 5, 9, 13 or 17 according to
            ' the precision.
            Case SqlKind.Decimal : [Byte](&H6A) : [Byte](17) : [Byte](ctType.Precision) : [Byte](ctType.Scale)
            Case SqlKind.Money : [Byte](&H6E) : [Byte](8)
            Case SqlKind.SmallMoney : [Byte](&H6E) : [Byte](4)
            Case SqlKind.Float : [Byte](&H6D) : [Byte](8)
            Case SqlKind.Real : [Byte](&H6D) : [Byte](4)
            Case SqlKind.DateTime : [Byte](&H6F) : [Byte](8)
            Case SqlKind.Date : [Byte](&H28)
            ' Datetime2 always declares scale 7, whatever scale the column was declared with,
            ' whereas SQL Server reports the declared scale.
            Case SqlKind.DateTime2 : [Byte](&H2A) : [Byte](7)
            Case SqlKind.Guid : [Byte](&H24) : [Byte](16)
            ' Binary columns are always described as varbinary(max), and at the next line text
            ' columns as nvarchar(max) with one fixed collation. SQL Server reports the declared
            ' length, char or nchar kind and the database collation.
            Case SqlKind.Binary : [Byte](&HA5) : [UShort](&HFFFF)
            Case Else : [Byte](&HE7) : [UShort](&HFFFF) : Bytes(Collation)
        End Select
    End Sub

    ''' <summary>Writes one value of a ROW token, converted from what SQLite holds.</summary>
    Public Sub Value(ctType As SqlColumnType, objValue As Object)
        Dim blnNull As Boolean = objValue Is Nothing OrElse TypeOf objValue Is DBNull
        Select Case ctType.Kind
            Case SqlKind.Int, SqlKind.BigInt, SqlKind.SmallInt, SqlKind.TinyInt
                Dim intLength As Integer = If(ctType.Kind = SqlKind.Int, 4, If(ctType.Kind = SqlKind.BigInt, 8, If(ctType.Kind = SqlKind.SmallInt, 2, 1)))
                If blnNull Then [Byte](0) : Return
                [Byte](CByte(intLength))
                Bytes(BitConverter.GetBytes(Convert.ToInt64(objValue, CultureInfo.InvariantCulture)).Take(intLength).ToArray())
            Case SqlKind.Bit
                If blnNull Then [Byte](0) : Return
                [Byte](1) : [Byte](If(Convert.ToInt64(objValue, CultureInfo.InvariantCulture) <> 0, CByte(1), CByte(0)))
            Case SqlKind.Decimal
                If blnNull Then [Byte](0) : Return
                Dim decValue As Decimal = Math.Round(ToDecimal(objValue), Math.Min(CInt(ctType.Scale), 28))
                Dim biUnscaled As BigInteger = BigInteger.Abs(New BigInteger(decValue * CDec(Math.Pow(10, Math.Min(CInt(ctType.Scale), 18)))))
                Dim abUnscaled As Byte() = biUnscaled.ToByteArray()
                Dim abValue(15) As Byte
                Array.Copy(abUnscaled, abValue, Math.Min(16, abUnscaled.Length))
                [Byte](17) : [Byte](If(decValue < 0, CByte(0), CByte(1))) : Bytes(abValue)
            Case SqlKind.Money, SqlKind.SmallMoney
                If blnNull Then [Byte](0) : Return
                Dim lngMoney As Long = CLng(Math.Round(ToDecimal(objValue) * 10000D))
                If ctType.Kind = SqlKind.SmallMoney Then
                    [Byte](4) : Int(CInt(lngMoney))
                Else
                    [Byte](8) : Int(CInt(lngMoney >> 32)) : Int(CInt(lngMoney And &HFFFFFFFFL))
                End If
            Case SqlKind.Float
                If blnNull Then [Byte](0) : Return
                [Byte](8) : Bytes(BitConverter.GetBytes(Convert.ToDouble(objValue, CultureInfo.InvariantCulture)))
            Case SqlKind.Real
                If blnNull Then [Byte](0) : Return
                [Byte](4) : Bytes(BitConverter.GetBytes(Convert.ToSingle(objValue, CultureInfo.InvariantCulture)))
            Case SqlKind.DateTime
                If blnNull Then [Byte](0) : Return
                Dim dValue As Date = ToDate(objValue)
                [Byte](8)
                Int(CInt((dValue.Date - New Date(1900, 1, 1)).TotalDays))
                Int(CInt(Math.Round(dValue.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0))))
            Case SqlKind.Date
                If blnNull Then [Byte](0) : Return
                [Byte](3) : Bytes(BitConverter.GetBytes(ToDate(objValue).Date.Ticks \ TimeSpan.TicksPerDay).Take(3).ToArray())
            Case SqlKind.DateTime2
                If blnNull Then [Byte](0) : Return
                Dim dValue As Date = ToDate(objValue)
                [Byte](8)
                Bytes(BitConverter.GetBytes(dValue.TimeOfDay.Ticks).Take(5).ToArray())
                Bytes(BitConverter.GetBytes(dValue.Date.Ticks \ TimeSpan.TicksPerDay).Take(3).ToArray())
            Case SqlKind.Guid
                If blnNull Then [Byte](0) : Return
                [Byte](16) : Bytes(If(TypeOf objValue Is Byte(), CType(objValue, Byte()), System.Guid.Parse(CStr(objValue)).ToByteArray()))
            Case SqlKind.Binary
                If blnNull Then [Long](-1) : Return
                Plp(If(TypeOf objValue Is Byte(), CType(objValue, Byte()), Encoding.UTF8.GetBytes(Convert.ToString(objValue, CultureInfo.InvariantCulture))))
            Case Else
                If blnNull Then [Long](-1) : Return
                Plp(Encoding.Unicode.GetBytes(Convert.ToString(objValue, CultureInfo.InvariantCulture)))
        End Select
    End Sub

    Private Sub Plp(abValue As Byte())
        [Long](abValue.Length)
        If abValue.Length > 0 Then
            Int(abValue.Length)
            Bytes(abValue)
        End If
        Int(0)
    End Sub

    Public Shared Function ToDecimal(objValue As Object) As Decimal
        If TypeOf objValue Is String Then Return Decimal.Parse(CStr(objValue), NumberStyles.Float, CultureInfo.InvariantCulture)
        Return Convert.ToDecimal(objValue, CultureInfo.InvariantCulture)
    End Function

    Public Shared Function ToDate(objValue As Object) As Date
        If TypeOf objValue Is Date Then Return CDate(objValue)
        Return Date.Parse(CStr(objValue), CultureInfo.InvariantCulture, DateTimeStyles.None)
    End Function
End Class

''' <summary>Reads what the client sends: TYPE_INFO and values, for RPC parameters and bulk rows.</summary>
Public Class TdsReader
    Private ReadOnly m_abData As Byte()
    Public Position As Integer

    ' The code page of the collation sent at login (Latin-1 covers the ASCII the library sends).
    Private Shared ReadOnly ms_encVarChar As Encoding = Encoding.Latin1

    Public Sub New(abData As Byte(), intPosition As Integer)
        m_abData = abData
        Position = intPosition
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Position >= m_abData.Length
        End Get
    End Property

    Public Function [Byte]() As Byte
        Position += 1
        Return m_abData(Position - 1)
    End Function

    Public Function Bytes(intCount As Integer) As Byte()
        Dim abValue(intCount - 1) As Byte
        Array.Copy(m_abData, Position, abValue, 0, intCount)
        Position += intCount
        Return abValue
    End Function

    Public Function [UShort]() As Integer
        Position += 2
        Return BitConverter.ToUInt16(m_abData, Position - 2)
    End Function

    Public Function Int() As Integer
        Position += 4
        Return BitConverter.ToInt32(m_abData, Position - 4)
    End Function

    Public Function [Long]() As Long
        Position += 8
        Return BitConverter.ToInt64(m_abData, Position - 8)
    End Function

    Public Function BVarChar() As String
        Dim intLength As Integer = [Byte]()
        Return Encoding.Unicode.GetString(Bytes(intLength * 2))
    End Function

    ''' <summary>Reads a TYPE_INFO into the wire fields of a column.</summary>
    Public Sub TypeInfo(tcColumn As TdsColumn)
        Dim bType As Byte = [Byte]()
        tcColumn.WireType = bType
        Select Case bType
            Case &H1F : tcColumn.WireLength = 0
            Case &H30, &H32 : tcColumn.WireLength = 1
            Case &H34 : tcColumn.WireLength = 2
            Case &H38, &H3A, &H3B, &H7A : tcColumn.WireLength = 4
            Case &H3C, &H3D, &H3E, &H7F : tcColumn.WireLength = 8
            Case &H24, &H26, &H68, &H6D, &H6E, &H6F : tcColumn.WireLength = [Byte]()
            Case &H6A, &H6C : tcColumn.WireLength = [Byte]() : [Byte]() : tcColumn.WireScale = [Byte]()
            Case &H28
            Case &H29, &H2A, &H2B : tcColumn.WireScale = [Byte]()
            Case &HA5, &HAD : tcColumn.WireLength = [UShort]()
            ' The five collation bytes are read and dropped, and varchar values are always decoded
            ' as Latin-1. SQL Server decodes them with the code page of the collation that was
            ' sent.
            Case &HA7, &HAF, &HE7, &HEF : tcColumn.WireLength = [UShort]() : Bytes(5)
            Case &H23, &H63 : tcColumn.WireLength = Int() : Bytes(5)
            Case &H22 : tcColumn.WireLength = Int()
            ' Types not listed, such as sql_variant, xml and table-valued parameters, throw here,
            ' although SQL Server accepts them.
            Case Else : Throw New NotSupportedException($"TDS type 0x{bType:X2} is not supported by the stand-in.")
        End Select
    End Sub

    ''' <summary>Reads one value of the column's wire type, as a value SQLite can bind.</summary>
    Public Function Value(tcColumn As TdsColumn) As Object
        Select Case tcColumn.WireType
            Case &H1F : Return DBNull.Value
            Case &H30 : Return CLng([Byte]())
            Case &H32 : Return CLng([Byte]())
            Case &H34 : Return CLng(BitConverter.ToInt16(Bytes(2), 0))
            Case &H38 : Return CLng(Int())
            Case &H7F : Return [Long]()
            Case &H3B : Return CDbl(BitConverter.ToSingle(Bytes(4), 0))
            Case &H3E : Return BitConverter.ToDouble(Bytes(8), 0)
            Case &H3C : Return Money(8)
            Case &H7A : Return Money(4)
            Case &H3D : Return DateTime(8)
            Case &H3A : Return DateTime(4)
        End Select
        If tcColumn.WireLength = &HFFFF AndAlso tcColumn.WireType >= &HA5 Then Return Plp(tcColumn.WireType)
        If tcColumn.WireType = &H22 OrElse tcColumn.WireType = &H23 OrElse tcColumn.WireType = &H63 Then
            ' TEXT, NTEXT and IMAGE parameters: a four-byte length, then the bytes.
            Dim intTextLength As Integer = Int()
            If intTextLength = -1 Then Return DBNull.Value
            Dim abText As Byte() = Bytes(intTextLength)
            Return If(tcColumn.WireType = &H63, Encoding.Unicode.GetString(abText), If(tcColumn.WireType = &H23, CObj(ms_encVarChar.GetString(abText)), abText))
        End If
        Dim intLength As Integer
        If tcColumn.WireType >= &HA5 Then
            intLength = [UShort]()
            If intLength = &HFFFF Then Return DBNull.Value
        Else
            intLength = [Byte]()
            If intLength = 0 Then Return DBNull.Value
        End If
        Select Case tcColumn.WireType
            Case &H26
                Select Case intLength
                    Case 1 : Return CLng([Byte]())
                    Case 2 : Return CLng(BitConverter.ToInt16(Bytes(2), 0))
                    Case 4 : Return CLng(Int())
                    Case Else : Return [Long]()
                End Select
            Case &H68 : Return CLng([Byte]())
            Case &H6D : Return If(intLength = 4, CDbl(BitConverter.ToSingle(Bytes(4), 0)), BitConverter.ToDouble(Bytes(8), 0))
            Case &H6E : Return Money(intLength)
            Case &H6F : Return DateTime(intLength)
            Case &H24 : Return New Guid(Bytes(16)).ToString().ToUpperInvariant()
            Case &H6A, &H6C
                Dim blnPositive As Boolean = [Byte]() = 1
                Dim biUnscaled As New BigInteger(Bytes(intLength - 1).Concat({CByte(0)}).ToArray())
                Dim decValue As Decimal = CDec(biUnscaled) / CDec(Math.Pow(10, tcColumn.WireScale))
                ' Decimals come back as Double, so digits beyond double precision are lost. SQL
                ' Server keeps decimal values exact.
                Return CDbl(If(blnPositive, decValue, -decValue))
            Case &H28 : Return FormatDate(New Date(ThreeBytes() * TimeSpan.TicksPerDay))
            Case &H29, &H2A, &H2B
                Dim intTimeLength As Integer = If(tcColumn.WireScale <= 2, 3, If(tcColumn.WireScale <= 4, 4, 5))
                Dim abTime As Byte() = Bytes(intTimeLength).Concat(New Byte(7 - intTimeLength) {}).ToArray()
                Dim lngTicks As Long = BitConverter.ToInt64(abTime, 0) * CLng(Math.Pow(10, 7 - tcColumn.WireScale))
                If tcColumn.WireType = &H29 Then Return FormatDate(New Date(lngTicks))
                Dim dValue As New Date(ThreeBytes() * TimeSpan.TicksPerDay + lngTicks)
                If tcColumn.WireType = &H2B Then Bytes(2)
                Return FormatDate(dValue)
            Case &HA7, &HAF : Return ms_encVarChar.GetString(Bytes(intLength))
            Case &HE7, &HEF : Return Encoding.Unicode.GetString(Bytes(intLength))
            Case Else : Return Bytes(intLength)
        End Select
    End Function

    Private Function ThreeBytes() As Long
        Return BitConverter.ToInt32(Bytes(3).Concat({CByte(0)}).ToArray(), 0)
    End Function

    Private Function Money(intLength As Integer) As Double
        If intLength = 4 Then Return Int() / 10000.0
        Dim lngHigh As Long = Int()
        Dim lngLow As Long = CUInt(Int() And &HFFFFFFFFL)
        Return CDbl(CDec((lngHigh << 32) Or lngLow) / 10000D)
    End Function

    Private Function DateTime(intLength As Integer) As String
        If intLength = 4 Then
            Dim intDays As Integer = [UShort]()
            Return FormatDate(New Date(1900, 1, 1).AddDays(intDays).AddMinutes([UShort]()))
        End If
        Dim intDay As Integer = Int()
        Dim lngTicks As Long = CUInt(Int() And &HFFFFFFFFL)
        Return FormatDate(New Date(1900, 1, 1).AddDays(intDay).AddTicks(CLng(Math.Round(lngTicks * TimeSpan.TicksPerSecond / 300.0 / TimeSpan.TicksPerMillisecond)) * TimeSpan.TicksPerMillisecond))
    End Function

    Private Function Plp(bType As Byte) As Object
        Dim lngTotal As Long = [Long]()
        If lngTotal = -1 Then Return DBNull.Value
        Dim msValue As New MemoryStream()
        Do
            Dim intChunk As Integer = Int()
            If intChunk = 0 Then Exit Do
            msValue.Write(Bytes(intChunk), 0, intChunk)
        Loop
        Select Case bType
            Case &HA7, &HAF : Return ms_encVarChar.GetString(msValue.ToArray())
            Case &HE7, &HEF : Return Encoding.Unicode.GetString(msValue.ToArray())
            Case Else : Return msValue.ToArray()
        End Select
    End Function

    ''' <summary>The one text form dates are stored in, so that they compare in order.</summary>
    Public Shared Function FormatDate(dValue As Date) As String
        Return dValue.ToString("yyyy-MM-dd HH:mm:ss.fffffff", CultureInfo.InvariantCulture)
    End Function
End Class

' Stand-in for the SQL Server Compact 3.5 ADO.NET provider (System.Data.SqlServerCe): a provider
' that hands every command to MariaDB through MySqlConnector. LINQ to SQL takes it for a connection
' string whose Data Source ends in ".sdf" (invariant System.Data.SqlServerCe.3.5, registered in
' App.config) and then writes SQL Server Compact SQL; what MariaDB lacks is rewritten here.
Imports System.Data
Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace System.Data.SqlServerCe

    Public NotInheritable Class SqlCeProviderFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New SqlCeProviderFactory

        Public Overrides Function CreateConnection() As DbConnection
            Return New SqlCeConnection
        End Function

        Public Overrides Function CreateCommand() As DbCommand
            Return New SqlCeCommand
        End Function

        Public Overrides Function CreateParameter() As DbParameter
            ' Gives a MySqlConnector MySqlParameter, whereas SQL Server Compact's factory gives a
            ' SqlCeParameter.
            Return New MySqlParameter
        End Function
    End Class

    ''' <summary>
    ''' Takes "Data Source=X.sdf;Server=...;Port=...;User ID=...;Password=..." and connects to the
    ''' database dbo of that server, each session in sql_mode MSSQL ([brackets], @@IDENTITY).
    ''' </summary>
    Public Class SqlCeConnection
        Inherits DbConnection

        Friend ReadOnly Inner As New MySqlConnection
        Private _connectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(value As String)
                _connectionString = value
                Dim given As New DbConnectionStringBuilder With {.ConnectionString = value}
                Dim target As New MySqlConnectionStringBuilder
                For Each key As String In given.Keys
                    ' SQL Server Compact opens the database file named by Data Source. This code
                    ' drops Data Source, copies every other key (Server, Port, User ID,
                    ' Password...) to MySqlConnector as it stands, and then forces the database to
                    ' dbo.
                    If Not key.Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then target(key) = given(key)
                Next
                target.Database = "dbo"
                target.IgnoreCommandTransaction = True
                Inner.ConnectionString = target.ConnectionString
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                ' Gives MySqlConnector's server name, not the .sdf path that SQL Server Compact
                ' reports from Data Source.
                Return Inner.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub Open()
            Inner.Open()
            ' SQL Server Compact has no such step. Every session opened here is put in sql_mode
            ' MSSQL before any command runs on it, and the bracketed names in the SQL that LINQ to
            ' SQL writes parse only under that mode.
            Using cmd As New MySqlCommand("SET SESSION sql_mode='MSSQL'", Inner)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return New SqlCeTransaction(Me, Inner.BeginTransaction(isolationLevel))
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New SqlCeCommand With {.Connection = Me}
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class SqlCeTransaction
        Inherits DbTransaction

        Private ReadOnly _connection As SqlCeConnection
        Friend ReadOnly Inner As MySqlTransaction

        Friend Sub New(connection As SqlCeConnection, inner As MySqlTransaction)
            _connection = connection
            Me.Inner = inner
        End Sub

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            Inner.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Inner.Rollback()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>Runs its text on MariaDB once rewritten by <see cref="ToMariaDb"/>; parameters are MySqlConnector's.</summary>
    Public Class SqlCeCommand
        Inherits DbCommand

        Private ReadOnly _inner As New MySqlCommand
        Private _connection As SqlCeConnection
        Private _transaction As SqlCeTransaction

        Public Overrides Property CommandText As String = ""

        Public Overrides Property CommandTimeout As Integer
            Get
                Return _inner.CommandTimeout
            End Get
            Set(value As Integer)
                _inner.CommandTimeout = value
            End Set
        End Property

        Public Overrides Property CommandType As CommandType
            Get
                Return _inner.CommandType
            End Get
            Set(value As CommandType)
                _inner.CommandType = value
            End Set
        End Property

        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _connection
            End Get
            Set(value As DbConnection)
                _connection = CType(value, SqlCeConnection)
                _inner.Connection = _connection?.Inner
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _transaction
            End Get
            Set(value As DbTransaction)
                _transaction = CType(value, SqlCeTransaction)
                _inner.Transaction = _transaction?.Inner
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _inner.Parameters
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New MySqlParameter
        End Function

        Public Overrides Sub Cancel()
            _inner.Cancel()
        End Sub

        ''' <summary>
        ''' Empty body, so nothing is prepared, unlike SqlCeCommand.Prepare, which prepares the
        ''' command in the engine. Each execute sends the rewritten text again.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        Public Overrides Function ExecuteNonQuery() As Integer
            ' SQL Server Compact runs the text as given. Here CommandText keeps the text it was
            ' given, and only the copy sent to MariaDB is rewritten, again at each execute, so
            ' reading CommandText back never shows the MariaDB form.
            _inner.CommandText = ToMariaDb(CommandText)
            Return _inner.ExecuteNonQuery()
        End Function

        Public Overrides Function ExecuteScalar() As Object
            _inner.CommandText = ToMariaDb(CommandText)
            Return _inner.ExecuteScalar()
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            _inner.CommandText = ToMariaDb(CommandText)
            Return New SqlCeDataReader(_inner.ExecuteReader(behavior))
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Rewrites the SQL Server Compact forms that MariaDB (sql_mode MSSQL) lacks:
        ''' OUTER APPLY (SELECT agg AS [value] ...) AS [tN] -> that subquery in place of [tN].[value];
        ''' CONVERT(type, x) -> CAST(x AS MariaDB type); LEN(x) -> CHAR_LENGTH(RTRIM(x)); SELECT TOP (n) ... -> ... LIMIT n.
        ''' </summary>
        Private Shared Function ToMariaDb(sql As String) As String
            sql = InlineOuterApply(sql)
            ' Right to left, so the call found has none inside it. LEN ignores trailing blanks.
            Dim m = Regex.Match(sql, "\b(LEN|CONVERT)\(", RegexOptions.RightToLeft)
            Do While m.Success
                Dim close = ClosingParen(sql, m.Index + m.Length - 1)
                Dim args = SplitTopLevel(sql.Substring(m.Index + m.Length, close - m.Index - m.Length))
                ' Example: CONVERT(NVarChar(10), [t0].[id]) splits at its top-level comma into
                ' "NVarChar(10)" and " [t0].[id]" and becomes CAST([t0].[id] AS CHAR).
                ' LEN([t0].[nom]) becomes CHAR_LENGTH(RTRIM([t0].[nom])).
                Dim call_ = If(m.Groups(1).Value = "LEN", $"CHAR_LENGTH(RTRIM({args(0)}))", $"CAST({args(1).Trim} AS {CastType(args(0).Trim)})")
                sql = sql.Substring(0, m.Index) & call_ & sql.Substring(close + 1)
                m = Regex.Match(sql.Substring(0, m.Index), "\b(LEN|CONVERT)\(", RegexOptions.RightToLeft)
            Loop
            ' TOP: LIMIT goes at the end of the enclosing parenthesis, or of the text.
            m = Regex.Match(sql, "\bSELECT TOP \(([^)]+)\)", RegexOptions.RightToLeft)
            Do While m.Success
                Dim depth = 0, open = -1
                For i = m.Index - 1 To 0 Step -1
                    If sql(i) = ")"c Then depth += 1
                    If sql(i) = "("c Then
                        If depth = 0 Then open = i : Exit For
                        depth -= 1
                    End If
                Next
                ' Example: for SELECT TOP (1) [t0].[id] FROM [Commande] AS [t0], the backward scan
                ' finds no open parenthesis, so open stays -1 and LIMIT goes at the very end. The
                ' text becomes SELECT [t0].[id] FROM [Commande] AS [t0] LIMIT 1.
                Dim at = If(open < 0, sql.Length, ClosingParen(sql, open))
                sql = sql.Substring(0, at) & " LIMIT " & m.Groups(1).Value & sql.Substring(at)
                sql = sql.Substring(0, m.Index) & "SELECT" & sql.Substring(m.Index + m.Length)
                m = Regex.Match(sql.Substring(0, m.Index), "\bSELECT TOP \(([^)]+)\)", RegexOptions.RightToLeft)
            Loop
            Return sql
        End Function

        ''' <summary>"OUTER APPLY (subquery) AS [tN]" is removed and "(subquery)" replaces each [tN].[value].</summary>
        Private Shared Function InlineOuterApply(sql As String) As String
            Dim m = Regex.Match(sql, "\s*OUTER APPLY \(", RegexOptions.RightToLeft)
            Do While m.Success
                Dim open = m.Index + m.Length - 1
                Dim close = ClosingParen(sql, open)
                Dim sub_ = sql.Substring(open, close - open + 1)
                Dim alias_ = Regex.Match(sql.Substring(close + 1), "^\s*AS (\[\w+\])")
                sql = sql.Substring(0, m.Index) & sql.Substring(close + 1 + alias_.Length)
                sql = sql.Replace(alias_.Groups(1).Value & ".[value]", sub_)
                m = Regex.Match(sql, "\s*OUTER APPLY \(", RegexOptions.RightToLeft)
            Loop
            Return sql
        End Function

        Private Shared Function CastType(sqlServerType As String) As String
            Dim name = Regex.Match(sqlServerType, "^\w+").Value.ToUpperInvariant
            Select Case name
                Case "INT", "BIGINT", "SMALLINT", "TINYINT", "BIT" : Return "SIGNED"
                Case "FLOAT", "REAL" : Return "DOUBLE"
                Case "MONEY", "SMALLMONEY" : Return "DECIMAL(19,4)"
                Case "DECIMAL", "NUMERIC" : Return sqlServerType
                Case "DATETIME", "SMALLDATETIME", "DATETIME2" : Return "DATETIME"
                Case "DATE" : Return "DATE"
                Case Else : Return "CHAR" ' NVarChar, VarChar, NChar, Char, NText...
            End Select
        End Function

        Private Shared Function ClosingParen(sql As String, open As Integer) As Integer
            Dim depth = 0
            For i = open To sql.Length - 1
                If sql(i) = "("c Then depth += 1
                If sql(i) = ")"c Then depth -= 1
                If depth = 0 Then Return i
            Next
            Throw New ArgumentException("Unbalanced parentheses in: " & sql)
        End Function

        Private Shared Function SplitTopLevel(text As String) As List(Of String)
            Dim parts As New List(Of String), depth = 0, start = 0
            For i = 0 To text.Length - 1
                If text(i) = "("c Then depth += 1
                If text(i) = ")"c Then depth -= 1
                If text(i) = ","c AndAlso depth = 0 Then parts.Add(text.Substring(start, i - start)) : start = i + 1
            Next
            parts.Add(text.Substring(start))
            Return parts
        End Function
    End Class

    ''' <summary>
    ''' LINQ to SQL reads rows through this type's typed getters; each converts, since MariaDB
    ''' returns other types (BIGINT for COUNT, DECIMAL for SUM, BIT as a number...).
    ''' </summary>
    Public Class SqlCeDataReader
        Inherits DbDataReader

        Private ReadOnly _inner As MySqlDataReader

        Friend Sub New(inner As MySqlDataReader)
            _inner = inner
        End Sub

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Convert.ToBoolean(_inner.GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Convert.ToByte(_inner.GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return Convert.ToInt16(_inner.GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Convert.ToInt32(_inner.GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Convert.ToInt64(_inner.GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return Convert.ToDecimal(_inner.GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return Convert.ToDouble(_inner.GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return Convert.ToSingle(_inner.GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return Convert.ToDateTime(_inner.GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return Convert.ToString(_inner.GetValue(ordinal), CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return GetString(ordinal)(0)
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return _inner.GetGuid(ordinal)
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return _inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return _inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return _inner.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Return _inner.GetValues(values)
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return _inner.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return _inner.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            Return _inner.GetOrdinal(name)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return _inner.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return _inner.GetFieldType(ordinal)
        End Function

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return _inner.GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return _inner(name)
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _inner.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _inner.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _inner.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _inner.RecordsAffected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return _inner.Depth
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            Return _inner.Read()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return _inner.NextResult()
        End Function

        Public Overrides Sub Close()
            _inner.Close()
        End Sub

        Public Overrides Function GetEnumerator() As Collections.IEnumerator
            Return CType(_inner, Collections.IEnumerable).GetEnumerator()
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

' A stand-in for SQL Server: an ADO.NET provider that hands every command on to PostgreSQL
' (started by stubs/postgres.sh) through Npgsql, after rewriting the T-SQL that LINQ to SQL and
' FMain send. app.config registers it as provider AllergyMaster.SqlServerStandIn; its connection
' string is Npgsql's own.
Imports System.Data.Common
Imports Npgsql
Imports System.Text.RegularExpressions

Namespace SqlServerStandIn
    Public Class StandInFactory
        Inherits DbProviderFactory
        Public Shared ReadOnly Instance As New StandInFactory

        Public Overrides Function CreateConnection() As DbConnection
            Return New StandInConnection
        End Function

        Public Overrides Function CreateCommand() As DbCommand
            Return New StandInCommand
        End Function

        Public Overrides Function CreateParameter() As DbParameter
            Return New StandInParameter
        End Function
    End Class

    Public Class StandInConnection
        Inherits DbConnection
        Friend ReadOnly Pg As New NpgsqlConnection

        Public Overrides Property ConnectionString As String
            Get
                Return Pg.ConnectionString
            End Get
            Set(value As String)
                Pg.ConnectionString = value
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Pg.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Pg.DataSource
            End Get
        End Property

        ' PostgreSQL's version (15.x): LINQ to SQL takes any version but 06., 07., 08. (SQL Server
        ' 2000) and 09. (2005) for SQL Server 2008, whose Date and DateTime2 the mapping uses.
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Pg.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Pg.State
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Pg.ChangeDatabase(databaseName)
        End Sub

        Public Overrides Sub Open()
            Pg.Open()
        End Sub

        Public Overrides Sub Close()
            Pg.Close()
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return New StandInTransaction(Me, Pg.BeginTransaction(isolationLevel))
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New StandInCommand With {.Connection = Me}
        End Function
    End Class

    ' LINQ to SQL checks that a transaction's Connection is the one it was begun on: this one.
    Public Class StandInTransaction
        Inherits DbTransaction
        Private ReadOnly Conn As StandInConnection
        Friend ReadOnly Pg As NpgsqlTransaction

        Public Sub New(connection As StandInConnection, transaction As NpgsqlTransaction)
            Conn = connection
            Pg = transaction
        End Sub

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return Conn
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Pg.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            Pg.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Pg.Rollback()
        End Sub

        ' LINQ to SQL rolls back a failed SubmitChanges by disposing the transaction.
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Pg.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ' LINQ to SQL sets SqlDbType by reflection on any parameter that has it; without it Npgsql
    ' guesses from the value, and a Date column compared with a timestamp misses on update. The
    ' DbType that SqlClient gives for the SqlDbType sets Npgsql's type.
    Public Class StandInParameter
        Inherits NpgsqlParameter

        Public WriteOnly Property SqlDbType As SqlDbType
            Set(value As SqlDbType)
                DbType = New SqlClient.SqlParameter With {.SqlDbType = value}.DbType
            End Set
        End Property
    End Class

    Public Class StandInCommand
        Inherits DbCommand
        Private ReadOnly Pg As New NpgsqlCommand
        Private Conn As StandInConnection
        Private Tran As StandInTransaction

        Public Overrides Property CommandText As String
        Public Overrides Property CommandType As CommandType
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource

        Public Overrides Property CommandTimeout As Integer
            Get
                Return Pg.CommandTimeout
            End Get
            Set(value As Integer)
                Pg.CommandTimeout = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return Conn
            End Get
            Set(value As DbConnection)
                Conn = CType(value, StandInConnection)
                Pg.Connection = Conn?.Pg
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return Tran
            End Get
            Set(value As DbTransaction)
                Tran = CType(value, StandInTransaction)
                Pg.Transaction = Tran?.Pg
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return Pg.Parameters
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New StandInParameter
        End Function

        Public Overrides Sub Cancel()
            Pg.Cancel()
        End Sub

        Public Overrides Sub Prepare()
            Pg.Prepare()
        End Sub

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return Rewritten().ExecuteReader(behavior)
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Return Rewritten().ExecuteScalar()
        End Function

        ' BACKUP DATABASE x TO DISK=@p is done by pg_dump, of the connection's database, into that
        ' file. The path has \ for separators, as on Windows.
        Public Overrides Function ExecuteNonQuery() As Integer
            Dim backup = Regex.Match(CommandText, "^\s*BACKUP DATABASE \w+ TO DISK\s*=\s*(@\w+)", RegexOptions.IgnoreCase)
            If Not backup.Success Then Return Rewritten().ExecuteNonQuery()
            Dim file = CStr(Pg.Parameters(backup.Groups(1).Value).Value).Replace("\", "/")
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
            Dim args = String.Format("-h {0} -p {1} -U {2} -f ""{3}"" {4}", Conn.Pg.Host, Conn.Pg.Port, Conn.Pg.UserName, file, Conn.Pg.Database)
            Dim dump = Process.Start(New ProcessStartInfo("pg_dump", args) With {.UseShellExecute = False, .RedirectStandardError = True})
            Dim errors = dump.StandardError.ReadToEnd()
            dump.WaitForExit()
            If dump.ExitCode <> 0 Then Throw New Exception("pg_dump: " & errors)
            Return -1
        End Function

        Private Function Rewritten() As NpgsqlCommand
            Pg.CommandText = ToPostgres(CommandText)
            Return Pg
        End Function

        ' T-SQL → PostgreSQL, in this order: pattern, replacement. LINQ to SQL parts an INSERT from the
        ' SELECT of the new key with a blank line only; PostgreSQL wants a ;.
        Private Shared ReadOnly Rules As String(,) = {
            {"begin transaction \w+;", "BEGIN;"},
            {"commit transaction \w+;", "COMMIT;"},
            {"DROP INDEX (\S+) ON (\S+\.)?\S+ WITH \([^)]*\)", "DROP INDEX $2$1"},
            {" NONCLUSTERED", ""},
            {"\[?datetime2\]?\(\d\)", "timestamp(6)"},
            {"\[?\bnvarchar\b\]?", "varchar"},
            {"ALTER COLUMN (\S+) (\S+) NOT NULL", "ALTER COLUMN $1 TYPE $2, ALTER COLUMN $1 SET NOT NULL"},
            {"ALTER COLUMN (\S+) (\S+) NULL", "ALTER COLUMN $1 TYPE $2, ALTER COLUMN $1 DROP NOT NULL"},
            {"SCOPE_IDENTITY\(\)", "lastval()"},
            {"\n\s*\n", ";" & vbLf},
            {"CONVERT\((\w+),\s*((?>[^()]+|\((?<d>)|\)(?<-d>))*(?(d)(?!)))\)", "CAST($2 AS $1)"}
        }

        Friend Shared Function ToPostgres(sql As String) As String
            For i = 0 To Rules.GetUpperBound(0)
                sql = Regex.Replace(sql, Rules(i, 0), Rules(i, 1), RegexOptions.IgnoreCase)
            Next
            ' [Name] → "name": SQL Server's names are case-insensitive, PostgreSQL folds to lower case.
            sql = Regex.Replace(sql, "\[(\w+)\]", Function(m) """" & m.Groups(1).Value.ToLowerInvariant() & """")
            ' SELECT [DISTINCT] TOP (n) … → SELECT [DISTINCT] … LIMIT n, at the end of that SELECT: the
            ' ) that closes the parenthesis it stands in, a ; or the end.
            Do
                Dim top = Regex.Match(sql, "(SELECT (DISTINCT )?)TOP \(([^)]+)\) ", RegexOptions.IgnoreCase)
                If Not top.Success Then Exit Do
                Dim start = top.Index + top.Length, i = start, depth = 0
                While i < sql.Length
                    If sql(i) = "("c Then depth += 1
                    If sql(i) = ")"c Then depth -= 1
                    If depth < 0 OrElse sql(i) = ";"c Then Exit While
                    i += 1
                End While
                sql = sql.Substring(0, top.Index) & top.Groups(1).Value & sql.Substring(start, i - start) & " LIMIT " & top.Groups(3).Value & sql.Substring(i)
            Loop
            Return sql
        End Function
    End Class
End Namespace

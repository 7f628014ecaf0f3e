Imports System.Data.Common
Imports System.Text.RegularExpressions

Namespace Ralvaria.Utilities

    ''' <summary>The database kinds a connection can be; -1 is none.</summary>
    Public Enum DB_TYPES
        SQLServer = 2
        SQL_SERVER = 2
        SQLiteDB = 3
        SQLITE = 3
    End Enum

    ''' <summary>
    ''' ADO.NET access to one database through the provider named at construction. Every method
    ''' works on the caller's connection and transaction when given, else on a connection of its
    ''' own. The callers write SQL Server statements; on SQLite the few SQL Server-only constructs
    ''' they use are rewritten (AdaptSQLForSQLite).
    ''' </summary>
    Public Class cDb
        Public Const SQLITE_PROVIDER As String = "Mono.Data.Sqlite"
        Public Const SQLSERVER_PROVIDER As String = "System.Data.SqlClient"

        Private ReadOnly m_sConnectionString As String
        Private ReadOnly m_sProviderName As String
        Private ReadOnly m_factory As DbProviderFactory

        Public Sub New(sConnectionString As String, sProviderName As String)
            m_sProviderName = sProviderName
            m_factory = DbProviderFactories.GetFactory(sProviderName)
            ' SQLite opens the file itself, so a Windows path is made this system's.
            If GetDBType() = DB_TYPES.SQLITE Then sConnectionString = sConnectionString.Replace("\"c, IO.Path.DirectorySeparatorChar)
            m_sConnectionString = sConnectionString
        End Sub

        Public Shared Function GetDbConnNameType(eType As DB_TYPES) As String
            If eType = DB_TYPES.SQLITE Then Return SQLITE_PROVIDER
            Return SQLSERVER_PROVIDER
        End Function

        Public Shared ReadOnly Property UtcNowForDBInsert As Date
            Get
                Return Date.UtcNow
            End Get
        End Property

        Public Function GetDBType() As DB_TYPES
            If m_sProviderName = SQLITE_PROVIDER Then Return DB_TYPES.SQLITE
            Return DB_TYPES.SQL_SERVER
        End Function

        ''' <summary>
        ''' Rewrites the SQL Server-only constructs the callers send into SQLite's: an IDENTITY(1,1)
        ''' key, SELECT TOP n, SET IDENTITY_INSERT (dropped: SQLite takes explicit ids as they
        ''' are), TRUNCATE TABLE and INFORMATION_SCHEMA.TABLES.
        ''' </summary>
        Public Shared Function AdaptSQLForSQLite(sSQL As String) As String
            sSQL = Regex.Replace(sSQL, "\bINT(EGER)?\s+NOT\s+NULL\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)\s+PRIMARY\s+KEY", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\bSELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s+([^;]*?)\s*(;|$)", "SELECT $2 LIMIT $1$3", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\bSET\s+IDENTITY_INSERT\s+\S+\s+(ON|OFF)\s*;?", "", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\bTRUNCATE\s+TABLE\b", "DELETE FROM", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\bINFORMATION_SCHEMA\.TABLES\b", "(SELECT name AS TABLE_NAME FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%')", RegexOptions.IgnoreCase)
            Return sSQL
        End Function

        Private Function PrepareSQL(sSQL As String) As String
            If GetDBType() = DB_TYPES.SQLITE Then Return AdaptSQLForSQLite(sSQL)
            Return sSQL
        End Function

        Public Function CreateDbConnection(ByRef sErr As String) As DbConnection
            Try
                Dim conn As DbConnection = m_factory.CreateConnection()
                conn.ConnectionString = m_sConnectionString
                Return conn
            Catch ex As Exception
                sErr = ex.Message
                Return Nothing
            End Try
        End Function

        Public Function TestConnection(ByRef sErr As String) As Boolean
            Try
                Using conn As DbConnection = CreateDbConnection(sErr)
                    conn.Open()
                    Return True
                End Using
            Catch ex As Exception
                sErr = ex.Message
                Return False
            End Try
        End Function

        Public Function NewDbCommand(sSQL As String, conn As DbConnection, Optional trans As DbTransaction = Nothing) As DbCommand
            Dim cmd As DbCommand = conn.CreateCommand()
            cmd.CommandText = PrepareSQL(sSQL)
            If trans IsNot Nothing Then cmd.Transaction = trans
            Return cmd
        End Function

        ''' <summary>A parameter named with a leading @ (added when missing).</summary>
        Public Function NewDbParameter(sName As String, eType As DbType, oValue As Object) As DbParameter
            Dim p As DbParameter = m_factory.CreateParameter()
            p.ParameterName = If(sName.StartsWith("@"), sName, "@" & sName)
            p.DbType = eType
            p.Value = If(oValue, DBNull.Value)
            Return p
        End Function

        ''' <summary>Runs fn on conn (opened here when the caller gave none, and closed after).</summary>
        Private Function Run(Of T)(conn As DbConnection, fn As Func(Of DbConnection, T)) As T
            If conn IsNot Nothing Then Return fn(conn)
            Using own As DbConnection = CreateDbConnection("")
                own.Open()
                Return fn(own)
            End Using
        End Function

        ''' <summary>The rows the query returns, or Nothing with sErr set.</summary>
        Public Function GetDataTableBySQL(sSQL As String, Optional conn As DbConnection = Nothing, Optional trans As DbTransaction = Nothing, Optional ByRef sErr As String = "") As DataTable
            Try
                Return Run(conn, Function(c)
                                     Using cmd = NewDbCommand(sSQL, c, trans), reader = cmd.ExecuteReader()
                                         Dim dt As New DataTable()
                                         dt.Load(reader)
                                         Return dt
                                     End Using
                                 End Function)
            Catch ex As Exception
                sErr = ex.Message
                Return Nothing
            End Try
        End Function

        Public Function GetDataRowsBySQL(sSQL As String, Optional conn As DbConnection = Nothing, Optional trans As DbTransaction = Nothing, Optional ByRef sErr As String = "") As DataRowCollection
            Return GetDataTableBySQL(sSQL, conn, trans, sErr)?.Rows
        End Function

        ''' <summary>The number of rows changed (0 for a statement that changes none), or -1 with sErr set.</summary>
        Public Function ExecuteNonQuery(sSQL As String, ByRef sErr As String, conn As DbConnection, trans As DbTransaction) As Integer
            Try
                Return Run(conn, Function(c)
                                     Using cmd = NewDbCommand(sSQL, c, trans)
                                         ' A statement the adaptation drops leaves nothing to run.
                                         If String.IsNullOrWhiteSpace(cmd.CommandText) Then Return 0
                                         Return Math.Max(cmd.ExecuteNonQuery(), 0)
                                     End Using
                                 End Function)
            Catch ex As Exception
                sErr = ex.Message
                Return -1
            End Try
        End Function

        ''' <summary>The first value of the first row; sDefault when it is NULL; Nothing with sErr set on failure.</summary>
        Public Function ExecuteScalarQuery(sSQL As String, sDefault As String, conn As DbConnection, trans As DbTransaction, ByRef sErr As String) As Object
            Try
                Dim o As Object = Run(conn, Function(c)
                                                Using cmd = NewDbCommand(sSQL, c, trans)
                                                    Return cmd.ExecuteScalar()
                                                End Using
                                            End Function)
                If IsDBNull(o) Then Return sDefault
                Return o
            Catch ex As Exception
                sErr = ex.Message
                Return Nothing
            End Try
        End Function

        Private Function AddValueParameters(cmd As DbCommand, lValues As List(Of Object)) As List(Of String)
            Dim lNames As New List(Of String)
            For i As Integer = 0 To lValues.Count - 1
                Dim p As DbParameter = m_factory.CreateParameter()
                p.ParameterName = "@p" & i
                p.Value = If(lValues(i), DBNull.Value)
                cmd.Parameters.Add(p)
                lNames.Add(p.ParameterName)
            Next
            Return lNames
        End Function

        ''' <summary>
        ''' Inserts one row with the values as parameters. With bGetNewID, iNewID receives the id
        ''' of the new row. iTimeout, when above 0, is the command timeout in seconds.
        ''' </summary>
        Public Function InsertRecord(lColumns As List(Of String), lValues As List(Of Object), sTable As String, ByRef iNewID As Integer, conn As DbConnection, trans As DbTransaction,
                                     ByRef sErr As String, bGetNewID As Boolean, iTimeout As Integer) As Boolean
            Try
                Dim iID As Integer = Run(conn, Function(c)
                                                   Using cmd = NewDbCommand("", c, trans)
                                                       If iTimeout > 0 Then cmd.CommandTimeout = iTimeout
                                                       Dim lNames = AddValueParameters(cmd, lValues)
                                                       cmd.CommandText = "INSERT INTO " & sTable & " ([" & String.Join("],[", lColumns) & "]) VALUES (" & String.Join(",", lNames) & ")"
                                                       cmd.ExecuteNonQuery()
                                                       If Not bGetNewID Then Return -1
                                                       cmd.Parameters.Clear()
                                                       cmd.CommandText = If(GetDBType() = DB_TYPES.SQLITE, "SELECT last_insert_rowid()", "SELECT CAST(SCOPE_IDENTITY() AS INT)")
                                                       Return CInt(cmd.ExecuteScalar())
                                                   End Using
                                               End Function)
                If bGetNewID Then iNewID = iID
                Return True
            Catch ex As Exception
                sErr = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Updates the rows that sWhere selects (when sWhere is empty: the row whose sIDColumn is
        ''' iID) with the values as parameters. The rows changed, or -1 with sErr set.
        ''' </summary>
        Public Function UpdateRecord(lColumns As List(Of String), lValues As List(Of Object), sTable As String, sIDColumn As String, sWhere As String, iID As Integer,
                                     conn As DbConnection, trans As DbTransaction, ByRef sErr As String, bLogSQL As Boolean) As Integer
            Try
                Return Run(conn, Function(c)
                                     Using cmd = NewDbCommand("", c, trans)
                                         Dim lNames = AddValueParameters(cmd, lValues)
                                         If String.IsNullOrEmpty(sWhere) Then sWhere = "WHERE [" & sIDColumn & "]=" & iID
                                         cmd.CommandText = "UPDATE " & sTable & " SET " & String.Join(",", lColumns.Select(Function(col, i) "[" & col & "]=" & lNames(i))) & " " & sWhere
                                         If bLogSQL Then Debug.WriteLine(cmd.CommandText)
                                         Return cmd.ExecuteNonQuery()
                                     End Using
                                 End Function)
            Catch ex As Exception
                sErr = ex.Message
                Return -1
            End Try
        End Function

    End Class

End Namespace

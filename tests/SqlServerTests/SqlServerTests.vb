Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

''' <summary>The SQL Server jobs of the database dialog and cSyncDB, each against its own SQL Server stand-in.</summary>
Public Class SqlServerTests
    Implements IDisposable
    Private Const USER As String = "sa"
    Private Const PASS As String = "Secret-1"
    Private ReadOnly m_sDir As String = Path.Combine(Path.GetTempPath(), "sqlservertests_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    Private ReadOnly m_sPort As String
    Private ReadOnly m_proc As Process

    Public Sub New()
        Directory.CreateDirectory(m_sDir)
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        m_sPort = CType(l.LocalEndpoint, IPEndPoint).Port.ToString()
        l.Stop()
        Dim sRoot As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sRoot, "Ralvaria.sln"))
            sRoot = Path.GetDirectoryName(sRoot.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim sExe As String = Path.Combine(sRoot, "stubs", "SqlServer", "bin", "Debug", "net48", "SqlServer.exe")
        m_proc = Process.Start(New ProcessStartInfo("mono", $"""{sExe}"" {m_sPort} ""{m_sDir}data"" {USER} ""{PASS}""") With {.UseShellExecute = False})
        Dim sw = Stopwatch.StartNew()
        ' Polls every 100 ms until a TCP connect succeeds; the assertion fails the constructor if
        ' the process has exited or 30 seconds have passed.
        Do
            Try
                Using c As New TcpClient("127.0.0.1", CInt(m_sPort))
                    Exit Do
                End Using
            Catch ex As SocketException
                Assert.False(m_proc.HasExited OrElse sw.Elapsed.TotalSeconds > 30, "the stand-in did not start")
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill only a live process, then wait until it has exited.
        If Not m_proc.HasExited Then m_proc.Kill()
        m_proc.WaitForExit()
    End Sub

    Private Function Conn(sDatabase As String, Optional sPass As String = PASS) As String
        Return BuildSQLServerConnectionString("127.0.0.1", "", m_sPort, sDatabase, False, USER, sPass)
    End Function

    ''' <summary>A database made as the dialog makes it, named in default_settings.ini and initialized.</summary>
    Private Function OpenSyncDb() As TestSyncDB
        ' Creates the database "client", points g_sINIPath at this test's folder and writes the
        ' settings file there with the SQL Server type and connection string, so TestSyncDB loads
        ' that database; it must then connect and initialize.
        Dim sErr As String = ""
        Assert.True(CreateSQLServerDatabase("127.0.0.1", "", m_sPort, "client", False, USER, PASS, sErr), sErr)
        g_sINIPath = m_sDir
        Assert.True(CreateAndSaveGlobalINIIfNotExists(True, CInt(DB_TYPES.SQL_SERVER) & "," & Conn("client"), sErr), sErr)
        Dim db As New TestSyncDB(m_sDir)
        db.SetTablesAndLoadDBIfAvailable(sErr)
        Assert.True(db.DB_CONNECTED, sErr)
        Assert.True(db.InitializeDatabase(sErr), sErr)
        Return db
    End Function

    ''' <summary>
    ''' Fails the test with the error text when the query returns Nothing.
    ''' </summary>
    Private Function Scalar(db As cDb, sSQL As String) As Object
        Dim sErr As String = ""
        Dim o = db.ExecuteScalarQuery(sSQL, "", Nothing, Nothing, sErr)
        Assert.True(o IsNot Nothing, sErr)
        Return o
    End Function

    <Fact>
    Public Sub CreatedDatabasesAreListed()
        Dim sErr As String = ""
        Assert.True(CreateSQLServerDatabase("127.0.0.1", "", m_sPort, "Site A", False, USER, PASS, sErr), sErr)
        ' A name with an apostrophe and a closing bracket must be quoted correctly to be created.
        Assert.True(CreateSQLServerDatabase("127.0.0.1", "", m_sPort, "B's ]x", False, USER, PASS, sErr), sErr)
        ' An existing name is left as it is: a second CREATE DATABASE would fail.
        Assert.True(CreateSQLServerDatabase("127.0.0.1", "", m_sPort, "Site A", False, USER, PASS, sErr), sErr)

        ' Connects with no database named and a 3-second timeout, then lists the non-system
        ' databases by name.
        Dim db As New cDb(Conn("") & ";Connection Timeout=3", "System.Data.SqlClient")
        Dim dt = db.GetDataTableBySQL("select * from sys.databases WHERE name NOT IN ('master', 'tempdb', 'model', 'msdb') ORDER BY NAME;", Nothing, Nothing, sErr)
        Assert.True(dt IsNot Nothing, sErr)
        ' By name, "B's ]x" comes first; "Site A", created twice, appears once.
        Assert.Equal({"B's ]x", "Site A"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))))
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Dim sErr As String = ""
        Assert.False(New cDb(Conn("", "wrong"), cDb.SQLSERVER_PROVIDER).TestConnection(sErr))
        Assert.Contains("Login failed for user 'sa'.", sErr)
    End Sub

    <Fact>
    Public Sub SecondInitializeKeepsTablesByTheirDBVersion()
        Dim db = OpenSyncDb()
        Dim cdb = db.GetDb()
        ' Every table the client enables, from GetTables(True), must exist after initialization.
        Dim names = cdb.GetDataTableBySQL("SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToList()
        For Each t In db.GetTables(True)
            Assert.Contains(t.getTableName(), names)
        Next
        ' Initialization tags zones with a DBVersion extended property holding the migration
        ' version at start, 1.
        Assert.Equal("1", CStr(Scalar(cdb, "SELECT value FROM fn_listextendedproperty('DBVersion', N'Schema', 'dbo', N'Table', 'zones', default, default)")))
        Dim sErr As String = ""
        ' One row is inserted so the later initializations can be shown to keep it.
        Assert.Equal(1, cdb.ExecuteNonQuery("INSERT INTO zones(name) VALUES ('Lobby')", sErr, Nothing, Nothing))

        ' A second initialization at the same version must succeed over the existing tables.
        Assert.True(db.InitializeDatabase(sErr), sErr)
        ' A migration leaves a table alone whose DBVersion is already the table's version.
        db.MigrationVersion = 2
        Assert.True(db.InitializeDatabase(sErr), sErr)
        ' The Lobby row survives, and db_version in settings moves to 2.
        Assert.Equal(1, CInt(Scalar(cdb, "SELECT COUNT(*) FROM zones")))
        Assert.Equal("2", CStr(Scalar(cdb, "SELECT value FROM settings WHERE name='db_version'")))

        ' A DBVersion write the server refuses (a trigger in the stand-in's property store) fails the migration.
        Dim props As New cDb("Data Source=" & m_sDir & "data" & Path.DirectorySeparatorChar & "extended_properties.sqlite", cDb.SQLITE_PROVIDER)
        Assert.True(props.ExecuteNonQuery("DELETE FROM props WHERE tbl = 'zones'; CREATE TRIGGER refuse BEFORE INSERT ON props BEGIN SELECT RAISE(ABORT, 'permission denied'); END", sErr, Nothing, Nothing) >= 0, sErr)
        db.MigrationVersion = 3
        ' Version 3 needs a DBVersion write that now fails, so initialization returns False and
        ' db_version stays 2.
        Assert.False(db.InitializeDatabase(sErr))
        Assert.Equal("2", CStr(Scalar(cdb, "SELECT value FROM settings WHERE name='db_version'")))
    End Sub

    <Fact>
    Public Sub ListLoadsInsideTransaction()
        Dim db = OpenSyncDb()
        Dim cdb = db.GetDb()
        Dim sCsv As String = m_sDir & "zones.csv"
        ' 0x2C in a field stands for a comma, as the expected "Gate, North" shows; deleted_at is
        ' empty in both rows.
        File.WriteAllText(sCsv, "id,name,map_id,deleted_at" & vbCrLf & "5,Gate0x2C North,4," & vbCrLf & "6,Dock,4," & vbCrLf)
        Dim sync As New cServerSync(db.ConnectionString, db.ConnectionType, db.GetTables(True), db.GetTables(False))
        Try
            ' The first pass rolls back and the second commits, so the same two rows load twice
            ' and only the committed load remains.
            For Each bCommit In {False, True}
                Dim conn = cdb.CreateDbConnection("")
                conn.Open()
                Dim trans = conn.BeginTransaction(IsolationLevel.ReadCommitted)
                Dim iCount As Integer = 0
                ' The load runs on the caller's connection and transaction; iCount reports the two
                ' rows.
                Assert.True(sync.UpdateDatabaseFromCSVFile(sCsv, "zones", True, "", iCount, conn, trans, "", True, Nothing, Nothing, Nothing, cdb))
                Assert.Equal(2, iCount)
                If bCommit Then trans.Commit() Else trans.Rollback()
                conn.Close()
                ' After the rollback the table is still empty.
                If Not bCommit Then Assert.Equal(0, CInt(Scalar(cdb, "SELECT COUNT(*) FROM zones")))
            Next
            Dim rows = cdb.GetDataTableBySQL("SELECT id, name, map_id FROM zones ORDER BY id").Rows.Cast(Of DataRow).Select(Function(r) $"{r(0)} {r(1)} {r(2)}")
            Assert.Equal({"5 Gate, North 4", "6 Dock 4"}, rows)
        Finally
            ' Close is not public, so it is invoked by reflection to stop the sync's thread and
            ' reader stream.
            GetType(cServerSync).GetMethod("Close", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(sync, Nothing)
        End Try
    End Sub
End Class

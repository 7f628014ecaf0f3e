Imports System.IO

''' <summary>
''' xUnit builds a new instance for each Fact, so every test gets its own temporary folder and
''' SQLite file.
''' </summary>
Public Class DatabaseTests
    Private ReadOnly m_sDir As String = Path.Combine(Path.GetTempPath(), "dbtests_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
    Private ReadOnly m_sConn As String

    Public Sub New()
        Directory.CreateDirectory(m_sDir)
        m_sConn = "Data Source=" & m_sDir & "client.db3;"
        ' The global INI path is pointed at the temporary folder before any database is opened
        ' through it.
        g_sINIPath = m_sDir
    End Sub

    Private Function OpenSavedDatabase() As TestSyncDB
        Dim sErr As String = ""
        ' The stored value is the database type number, a comma, then the connection string.
        ' SavedDatabaseIsLoadedFromIni expects both parts back.
        Assert.True(CreateAndSaveGlobalINIIfNotExists(True, CInt(DB_TYPES.SQLITE) & "," & m_sConn, sErr), sErr)
        Dim db As New TestSyncDB(m_sDir)
        db.SetTablesAndLoadDBIfAvailable(sErr)
        Return db
    End Function

    Private Function OpenInitializedDatabase() As TestSyncDB
        Dim db = OpenSavedDatabase()
        Dim sErr As String = ""
        ' Loading only connects. InitializeDatabase is what creates the tables and writes
        ' db_version.
        Assert.True(db.InitializeDatabase(sErr), sErr)
        Return db
    End Function

    Private Function TableNames(db As cDb) As List(Of String)
        ' Reads SQLite's catalog, filtered to type 'table', so views and triggers are not listed.
        Return db.GetDataTableBySQL("SELECT name FROM sqlite_master WHERE type='table'").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))).ToList()
    End Function

    <Fact>
    Public Sub SavedDatabaseIsLoadedFromIni()
        Dim db = OpenSavedDatabase()
        Assert.True(db.DB_CONNECTED)
        Assert.Equal(CInt(DB_TYPES.SQLITE), db.ConnectionType)
        Assert.Equal(m_sConn, db.ConnectionString)
    End Sub

    <Fact>
    Public Sub NewDatabaseGetsEnabledTablesAndVersion()
        Dim db = OpenInitializedDatabase()
        Dim sErr As String = ""
        Dim names = TableNames(db.GetDb())
        ' Every table GetTables(True) returns must exist, and the test expects badges not to be
        ' created.
        For Each t In db.GetTables(True)
            Assert.Contains(t.getTableName(), names)
        Next
        Assert.DoesNotContain("badges", names)
        ' The version is stored as text in the settings row named db_version.
        Assert.Equal("1", CStr(db.GetDb().ExecuteScalarQuery("SELECT value FROM settings WHERE name='db_version'", "", Nothing, Nothing, sErr)))
    End Sub

    <Fact>
    Public Sub OlderDatabaseIsMigratedAndCurrentOneLeftAlone()
        Dim db = OpenInitializedDatabase()
        Dim sErr As String = ""
        Dim cdb = db.GetDb()
        cdb.ExecuteNonQuery("INSERT INTO zones(name) VALUES ('Lobby')", sErr, Nothing, Nothing)

        ' Initializing again at the stored version runs no migration and keeps the inserted Lobby
        ' row.
        Assert.True(db.InitializeDatabase(sErr), sErr)
        Assert.Empty(db.MigrationsRun)
        Assert.Equal(1, CInt(cdb.ExecuteScalarQuery("SELECT COUNT(*) FROM zones", "", Nothing, Nothing, sErr)))

        ' SQLite has no DBVersion property, so every versioned table is rebuilt by a migration.
        db.MigrationVersion = 3
        Assert.True(db.InitializeDatabase(sErr), sErr)
        ' Each version above the stored one runs once, in ascending order: going from 1 to 3 runs
        ' 2 then 3, and the rebuild drops the Lobby row.
        Assert.Equal({2, 3}, db.MigrationsRun)
        Assert.Equal(0, CInt(cdb.ExecuteScalarQuery("SELECT COUNT(*) FROM zones", "", Nothing, Nothing, sErr)))
        Assert.Equal("3", CStr(cdb.ExecuteScalarQuery("SELECT value FROM settings WHERE name='db_version'", "", Nothing, Nothing, sErr)))

        ' A failed rebuild (a view holds the name readers; the tables after it still rebuild), then a
        ' failed version write, each fail the migration and keep the stored version.
        db.MigrationVersion = 4
        cdb.ExecuteNonQuery("DROP TABLE readers; CREATE VIEW readers AS SELECT 1 AS id", sErr, Nothing, Nothing)
        Assert.False(db.InitializeDatabase(sErr))
        ' Dropping the view lets the rebuild succeed. The trigger then aborts any UPDATE on
        ' settings, so only the version write fails.
        cdb.ExecuteNonQuery("DROP VIEW readers; CREATE TRIGGER keep_version BEFORE UPDATE ON settings BEGIN SELECT RAISE(ABORT, 'read only'); END", sErr, Nothing, Nothing)
        Assert.False(db.InitializeDatabase(sErr))
        ' Neither failed run moved db_version past 3.
        Assert.Equal("3", CStr(cdb.ExecuteScalarQuery("SELECT value FROM settings WHERE name='db_version'", "", Nothing, Nothing, sErr)))
    End Sub

    <Fact>
    Public Sub SettingsReadDefaultsAndUpsert()
        Dim db = OpenInitializedDatabase()
        Dim sErr As String = ""
        Dim settings As New cSettings
        ' On a fresh settings table the reads fall back to port 443, HTTPS on and an empty
        ' credential.
        settings.InitializeSettings(db.ConnectionString, db.ConnectionType)
        Assert.Equal(443, settings.ServerPort)
        Assert.True(settings.UseHttps)
        Assert.Equal("", settings.Credential)

        ' Writing ReaderName twice checks for an upsert. The quotes survive, and exactly one
        ' DeviceName row exists, so ReaderName is stored under that row name.
        settings.ReaderName = "Gate 'A'"
        settings.ReaderName = "Gate 'B'"
        settings.UseHttps = False
        Assert.Equal("Gate 'B'", settings.ReaderName)
        Assert.False(settings.UseHttps)
        Assert.Equal(1, CInt(db.GetDb().ExecuteScalarQuery("SELECT COUNT(*) FROM settings WHERE name='DeviceName'", "", Nothing, Nothing, sErr)))
    End Sub

    <Fact>
    Public Sub VersionsAreSetReadListedAndHashed()
        Dim db = OpenInitializedDatabase()
        Dim cdb = db.GetDb()
        Dim lTables = New List(Of GenericTable) From {New ZonesTable, New ReadersTable}
        ' This hash with no versions set is compared at the end to show that setting a version
        ' changes the hash.
        Dim sEmptyHash = CalculateListVersionHash(cdb, lTables)

        ' The first value, with a leading space and a trailing carriage return, is overwritten.
        ' The read returns exactly the second value.
        SetTableVersion("zones", " 2024-01-02 03:04:05" & vbCr, cdb)
        SetTableVersion("zones", "2024-02-02 00:00:00", cdb)
        Assert.Equal("2024-02-02 00:00:00", GetTableVersion("zones", cdb))
        Assert.Equal("", GetTableVersion("readers", cdb))
        ' Gives "&name=version" per table in list order, with an empty value for a table that has
        ' no version. The list hash is GenerateHash of this text.
        Assert.Equal("&zones=2024-02-02 00:00:00&readers=", GetAllVersions(cdb, lTables))
        Assert.Equal(GenerateHash("&zones=2024-02-02 00:00:00&readers="), CalculateListVersionHash(cdb, lTables))
        Assert.NotEqual(sEmptyHash, CalculateListVersionHash(cdb, lTables))
    End Sub

    <Fact>
    Public Sub SqlServerConstructsWorkOnSQLite()
        ' A cDb built straight from the connection string, without the INI or TestSyncDB.
        Dim cdb As New cDb(m_sConn, cDb.GetDbConnNameType(DB_TYPES.SQLITE))
        Dim sErr As String = ""
        Assert.True(cdb.ExecuteNonQuery(New ZonesTable().BuildCreateTableStatement(cdb.GetDBType()), sErr, Nothing, Nothing) >= 0, sErr)
        Assert.Equal(1, cdb.ExecuteNonQuery("INSERT INTO zones(name) VALUES ('a')", sErr, Nothing, Nothing))
        Assert.Equal(1, cdb.ExecuteNonQuery("INSERT INTO zones(name) VALUES ('b')", sErr, Nothing, Nothing))
        ' TOP 1 is SQL Server syntax, and the test expects cDb to run it on SQLite and return the
        ' last id, 2.
        Assert.Equal(2L, CLng(cdb.ExecuteScalarQuery("SELECT TOP 1 id FROM zones ORDER BY id DESC ", "", Nothing, Nothing, sErr)))

        ' IDENTITY_INSERT is set on one explicitly opened connection that both statements share,
        ' so the insert with explicit id 40 runs in the same session as the SET.
        Using conn = cdb.CreateDbConnection(sErr)
            conn.Open()
            Assert.True(cdb.ExecuteNonQuery("SET IDENTITY_INSERT zones ON", sErr, conn, Nothing) >= 0, sErr)
            Assert.Equal(1, cdb.ExecuteNonQuery("INSERT INTO zones(id, name) VALUES (40, 'c')", sErr, conn, Nothing))
        End Using
        Assert.Equal("c", CStr(cdb.ExecuteScalarQuery("SELECT name FROM zones WHERE id=40", "", Nothing, Nothing, sErr)))

        ' This fresh file holds only zones, so zones is expected as the first row.
        Assert.Equal("zones", CStr(cdb.GetDataTableBySQL("SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES").Rows(0)("TABLE_NAME")))
        ' TRUNCATE TABLE is expected to run on SQLite and leave zones empty.
        Assert.True(cdb.ExecuteNonQuery("TRUNCATE TABLE zones", sErr, Nothing, Nothing) >= 0, sErr)
        Assert.Equal(0, CInt(cdb.ExecuteScalarQuery("SELECT COUNT(*) FROM zones", "", Nothing, Nothing, sErr)))
    End Sub

End Class

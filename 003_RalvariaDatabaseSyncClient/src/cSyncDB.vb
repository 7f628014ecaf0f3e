Imports Ralvaria.Utilities
Imports System.Data.Common

''' <summary>
''' Base for keeping a client database schema current. The subclass supplies the target migration
''' version and runs each numbered migration step.
''' </summary>
Public MustInherit Class cSyncDB
    Protected m_AllTables As New cAllTables
    Private m_bDBConnected As Boolean = False
    Protected m_db As cDb = Nothing
    Private m_sConn As String = ""
    Private m_iConn As Integer = -1
    Private m_sPath As String = ""


    'needs overriding in the main programme
    'get the current Database migration version 
    Protected MustOverride Function GetMigrationVersion() As Integer
    ''' <summary>
    ''' This is called once per version, in ascending order, from the stored version plus one up to
    ''' GetMigrationVersion. Returning False stops the run, and sErr is then replaced with "Failed
    ''' migration N".
    ''' </summary>
    Protected MustOverride Function RunMigration(iDbVersion As Integer, ByRef sErr As String) As Boolean

    'public read-only properties
    ReadOnly Property DB_CONNECTED As Boolean
        Get
            Return m_bDBConnected
        End Get
    End Property

    ReadOnly Property ConnectionString As String
        Get
            Return m_sConn
        End Get
    End Property

    ReadOnly Property ConnectionType As Integer
        Get
            Return m_iConn
        End Get
    End Property

    ReadOnly Property INIPath As String
        Get
            Return m_sPath
        End Get
    End Property

    Sub New(ByVal sPath As String)
        m_sPath = sPath
    End Sub

    'load the connection settings from the ini and open the database if available
    Sub SetTablesAndLoadDBIfAvailable(ByRef sErr As String)

        'get the data from file
        Dim aSettings As Hashtable = modGlobaXPTINI.LoadGlobalINIValuesIntoHT(m_sPath, sErr)

        If Not aSettings Is Nothing Then
            ' A missing key gives Nothing here and 0 below, which LoadDatabaseIfAvailable treats
            ' as "not configured".
            m_sConn = aSettings.Item("ConnectionString")
            m_iConn = aSettings.Item("ConnectionType")

            LoadDatabaseIfAvailable(sErr)
        End If

    End Sub

    Public Function GetTables(ByVal bEnabled As Boolean) As List(Of GenericTable)
        Dim lstTables As New List(Of GenericTable)

        Dim tType = m_AllTables.GetType
        ' Every public instance field of cAllTables must hold a GenericTable instance. A field
        ' left as Nothing fails on IsEnabled.
        Dim tFields = tType.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)

        For Each fi As System.Reflection.FieldInfo In tFields
            Dim gT As GenericTable = fi.GetValue(m_AllTables)

            If bEnabled Then
                If gT.IsEnabled Then lstTables.Add(gT)
            Else
                If Not gT.IsEnabled Then lstTables.Add(gT)
            End If

        Next

        Return lstTables

    End Function

    Public Function GetDb() As cDb
        Return m_db
    End Function

    Private Sub SetDb(ByVal sConn As String, ByVal iConnType As Integer)
        m_db = New cDb(sConn, cDb.GetDbConnNameType(iConnType))
    End Sub

    Private Sub LoadDatabaseIfAvailable(ByRef sErr As String)
        ' The connection type must be positive. The default -1 and a missing value of 0 both skip
        ' opening.
        If Not String.IsNullOrEmpty(m_sConn) AndAlso m_iConn > 0 Then
            m_db = New cDb(m_sConn, cDb.GetDbConnNameType(m_iConn))

            Dim cDBConn As DbConnection = Nothing
            Try
                cDBConn = m_db.CreateDbConnection(sErr)
                cDBConn.Open()
                ' The connection is opened only to prove the database is reachable. It is closed
                ' in Finally and never kept.
                m_bDBConnected = True
            Catch ex As Exception
                m_bDBConnected = False
                sErr = "Failed to open Database:  " & ex.Message
            Finally
                If Not cDBConn Is Nothing Then
                    ' Only an opened connection is closed here.
                    If Not cDBConn.State = ConnectionState.Closed Then
                        cDBConn.Close()
                    End If
                    cDBConn.Dispose()
                    cDBConn = Nothing
                End If
            End Try

        End If

        ' When the open fails, m_db stays Nothing, so callers must check DB_CONNECTED or GetDb
        ' before use.
        If Not m_bDBConnected Then m_db = Nothing

    End Sub

    Function ChangeDatabase(ByRef sErr As String) As Boolean
        Dim bChanged As Boolean = True

        If objDBInfo.ShowSetDialogInfo(m_sConn, m_iConn) <> DialogResult.OK Then
            bChanged = False
        Else

            ' SetDb only builds the cDb. It opens nothing and leaves DB_CONNECTED as it was.
            SetDb(m_sConn, m_iConn)

            'save the Changed data back to the settings
            CreateAndSaveGlobalINIIfNotExists(True, GetGlobalINIText(), sErr)


        End If


        Return bChanged
    End Function

    Private Function GetGlobalINIText() As String
        ' Format is "type,connection string". For example, type 1 and "Server=x" give
        ' "1,Server=x".
        Return m_iConn & "," & m_sConn
    End Function

    'create a Brand New database for a new installation - no populating of anything here
    Public Function InitializeDatabase(ByRef sErr As String) As Boolean
        Dim bIniorDied As Boolean = False

        Dim lstTables As List(Of GenericTable) = GetTables(True)

        'if we dont have any tables returned then return a fail and set an error 
        If Not lstTables Is Nothing Then
            bIniorDied = CreateDatabaseTablesAndMigrate(sErr)
        Else
            bIniorDied = False
            sErr = "System Must Override GetGenericTables"
        End If

        Return bIniorDied
    End Function

    ''' <summary>
    ''' There are three cases. If the settings query fails, the database is treated as new and every
    ''' table is created. If settings has no db_version row, the version is 0. Otherwise the stored
    ''' value is used, and a null value becomes -1.
    ''' </summary>
    Private Function CreateDatabaseTablesAndMigrate(ByRef sErr As String) As Boolean

        Dim bSuccess As Boolean = False

        'get current version number from db
        Dim iCurrentVersion As Integer = -1
        Dim bCurrentVersionExists As Boolean = False
        Dim sSql As String = "SELECT value FROM settings WHERE name = 'db_version'"
        Dim dtVersion As DataTable = m_db.GetDataTableBySQL(sSql, Nothing, Nothing, sErr)

        'if the version is returned then we need to check and migrate
        If Not dtVersion Is Nothing Then

            If dtVersion.Rows.Count > 0 Then
                iCurrentVersion = NullToInteger(dtVersion.Rows(0).Item("value"), -1)
                bCurrentVersionExists = True
            Else
                iCurrentVersion = 0
            End If

            'now run the migrations as needed
            If iCurrentVersion < GetMigrationVersion() Then
                bSuccess = MigrateDatabaseIfNeeded(iCurrentVersion, sErr)
                If Not bSuccess Then Return False

                'now interate through the tables and check which have changed
                For Each gT As GenericTable In GetTables(True)
                    Dim sTableName As String = gT.getTableName
                    Dim iCurrentTableVersion As Integer = 0
                    Dim iDBTableVersion As Integer = 0

                    Dim dbTVer As DBTableVersion = System.Attribute.GetCustomAttribute(gT.GetType, GetType(DBTableVersion))
                    If Not dbTVer Is Nothing Then
                        iCurrentTableVersion = dbTVer.iTableVersion


                        iDBTableVersion = GetExtendedPropertyDBVersion(sTableName)


                        ' A missing or unreadable DBVersion property reads as -1, so such a table
                        ' is rebuilt whenever migrations run. A rebuild drops the table, so its
                        ' rows are lost.
                        If iCurrentTableVersion > iDBTableVersion Then

                            'drop table
                            Dim sDrop As String = "DROP TABLE [" & Replace(sTableName, "]", "]]") & "]"
                            Dim sCreate As String = gT.BuildCreateTableStatement(m_db.GetDBType())
                            ' The drop result is ignored, so a table that does not exist yet is
                            ' still created.
                            m_db.ExecuteNonQuery(sDrop, "", Nothing, Nothing)

                            SetTableVersion(sTableName, "", m_db, Nothing, Nothing)

                            'use create statement as a migration here- do we need alter statements allowed in the tables?
                            Dim bCreated As Boolean = m_db.ExecuteNonQuery(sCreate, sErr, Nothing, Nothing) >= 0
                            bSuccess = bSuccess And bCreated

                            If bCreated Then
                                bSuccess = bSuccess And AddOrUpdateExtendedPropertyDBVersion(sTableName, CStr(iCurrentTableVersion), Nothing, Nothing)
                            End If

                        End If

                    End If

                Next

            Else
                'already at the current version
                Return True
            End If

        End If

        'if the version could not be read then we have to create the tables from scratch,
        'they are not dependent for the structure on the imports
        'nor are they dependent on the table order
        If dtVersion Is Nothing Then
            ' All create statements are sent as one batch, so table order does not matter here.
            Dim lstAllTables As List(Of GenericTable) = GetTables(True)
            Dim sCreateAll As String = ""

            For Each gT As GenericTable In lstAllTables
                sCreateAll &= gT.BuildCreateTableStatement(m_db.GetDBType())
            Next

            bSuccess = m_db.ExecuteNonQuery(sCreateAll, "", Nothing, Nothing) >= 0

            'set all the new versions the first time 
            If bSuccess Then
                For Each gT As GenericTable In lstAllTables
                    Dim sTableName As String = gT.getTableName
                    Dim iDBTableVersion As Integer = 0

                    Dim dbTVer As DBTableVersion = System.Attribute.GetCustomAttribute(gT.GetType, GetType(DBTableVersion))
                    If Not dbTVer Is Nothing Then
                        iDBTableVersion = dbTVer.iTableVersion
                    End If

                    ' Only tables with a positive attribute version get the property. Others read
                    ' -1 later and are rebuilt on the next migration.
                    If iDBTableVersion > 0 Then
                        bSuccess = bSuccess And AddOrUpdateExtendedPropertyDBVersion(sTableName, CStr(iDBTableVersion), Nothing, Nothing)
                    End If
                Next
            End If

        End If

        'set version number in DB
        If bSuccess Then
            If bCurrentVersionExists Then
                ' The row is updated when it was read and inserted otherwise. Zero affected rows
                ' counts as failure.
                bSuccess = m_db.ExecuteNonQuery("UPDATE settings SET value = " & GetMigrationVersion() & " WHERE name='db_version'", sErr, Nothing, Nothing) > 0
            Else
                bSuccess = m_db.ExecuteNonQuery("INSERT INTO settings(name, value) values('db_version', " & GetMigrationVersion() & ")", sErr, Nothing, Nothing) > 0
            End If
        End If

        Return bSuccess

    End Function



    ''' <summary>
    ''' iDBVersion is ByRef and ends at the last version attempted. For example, stored 2 and target
    ''' 5 run 3, 4 and 5; a failure at 4 leaves it at 4.
    ''' </summary>
    Private Function MigrateDatabaseIfNeeded(ByRef iDBVersion As Integer, ByRef sErr As String) As Boolean
        Dim bSuccess As Boolean = True

        If GetMigrationVersion() < 0 Then
        End If

        While iDBVersion < GetMigrationVersion()
            iDBVersion += 1
            bSuccess = RunMigration(iDBVersion, sErr)
            If Not bSuccess Then

                sErr = "Failed migration " & iDBVersion
                Return False
            End If
        End While

        Return bSuccess
    End Function


    ''' <summary>
    ''' This reads the SQL Server extended property DBVersion on dbo.&lt;table&gt;. It returns -1
    ''' when the property is absent or the query fails, and 0 when it is not an integer, so that
    ''' AddOrUpdateExtendedPropertyDBVersion updates it. A passed connection and transaction are
    ''' reused; only a connection opened here is closed.
    ''' </summary>
    Private Function GetExtendedPropertyDBVersion(sTable As String, Optional conn As DbConnection = Nothing, Optional trans As DbTransaction = Nothing) As Integer
        Dim bConnNew As Boolean = False
        Dim iPropValue As Integer = -1


        Try
            If conn Is Nothing Then
                bConnNew = True
                conn = m_db.CreateDbConnection("")
                conn.Open()
            End If


            Dim cmd As DbCommand
            cmd = conn.CreateCommand()

            If Not trans Is Nothing Then
                cmd.Transaction = trans
            End If


            ' Single quotes are doubled so the table name stays inside the literal.
            cmd.CommandText = String.Format("SELECT value FROM fn_listextendedproperty('DBVersion', N'Schema','dbo',N'Table', '{0}', default, default)", Replace(sTable, "'", "''"))

            Dim sPropValue As String = ""
            sPropValue = cmd.ExecuteScalar()

            If Not String.IsNullOrEmpty(sPropValue) Then
                Integer.TryParse(sPropValue, iPropValue)
            End If

        Catch ex As Exception
            iPropValue = -1

        Finally
            If bConnNew AndAlso Not conn Is Nothing Then
                If conn.State = ConnectionState.Open Then
                    conn.Close()
                End If
                conn.Dispose()
                conn = Nothing
            End If
        End Try


        Return iPropValue
    End Function

    ''' <summary>
    ''' The property is added when the read gives a negative value and updated otherwise. A failed
    ''' write returns False, except on SQLite, which has no such property.
    ''' </summary>
    Public Function AddOrUpdateExtendedPropertyDBVersion(sTable As String, propValue As String, conn As DbConnection, trans As DbTransaction) As Boolean
        Dim bConnNew As Boolean = False

        Try
            If conn Is Nothing Then
                bConnNew = True
                conn = m_db.CreateDbConnection("")
                conn.Open()
            End If

            Dim cmd As DbCommand = conn.CreateCommand

            If Not trans Is Nothing Then
                cmd.Transaction = trans
            End If

            If GetExtendedPropertyDBVersion(sTable, conn, trans) < 0 Then
                cmd.CommandText = String.Format("EXEC sp_addextendedproperty @name = N'DBVersion', @value = '{0}', @level0type=N'Schema',@level0name=N'dbo',@level1type=N'Table',@level1name='{1}'", Replace(propValue, "'", "''"), Replace(sTable, "'", "''"))
            Else
                cmd.CommandText = String.Format("EXEC sp_updateextendedproperty @name = N'DBVersion', @value = '{0}', @level0type=N'Schema',@level0name=N'dbo',@level1type=N'Table',@level1name='{1}'", Replace(propValue, "'", "''"), Replace(sTable, "'", "''"))
            End If
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Return m_db.GetDBType() = DB_TYPES.SQLITE
        Finally
            If bConnNew AndAlso Not conn Is Nothing Then
                If conn.State = ConnectionState.Open Then
                    conn.Close()
                End If
                conn.Dispose()
                conn = Nothing
            End If
        End Try
        Return True
    End Function

End Class

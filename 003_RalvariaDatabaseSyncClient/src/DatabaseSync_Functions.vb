Imports Ralvaria.Utilities

''' <summary>
''' Module with Global default_settings.ini Functions
''' </summary>
Public Module modGlobaXPTINI
    ''' <summary>
    ''' The folder in g_sINIPath is joined to this name with no separator added, so that path must
    ''' already end with a backslash.
    ''' </summary>
    Const GLOBAL_INI_FILENAME As String = "default_settings.ini"
    ''' <summary>
    ''' Create Global Settings INI File If Not Exists
    ''' </summary>
    ''' <param name="bOverwrite">Is Overwrite Enabled?</param>
    ''' <param name="sText">File Contents</param>
    ''' <param name="sErr">Returned Error Message</param>
    ''' <returns>True for Success else False (And Set sErr)</returns>
    Public Function CreateAndSaveGlobalINIIfNotExists(ByVal bOverwrite As Boolean, ByVal sText As String, ByRef sErr As String) As Boolean
        Dim bSuccess As Boolean = False
        Dim sFullPath As String = ""
        Try
            sFullPath = g_sINIPath & GLOBAL_INI_FILENAME
        Catch ex As Exception
            sErr = ex.Message
            Return False
        End Try
        ' An existing file is left untouched unless bOverwrite is set, and that case still counts
        ' as success.
        If (Not IO.File.Exists(sFullPath)) Or bOverwrite Then
            Try
                ' WriteAllText replaces the whole file, so sText must be the complete contents.
                IO.File.WriteAllText(sFullPath, sText)
                bSuccess = True
            Catch ex As Exception
                sErr = ex.Message
                bSuccess = False
            End Try
        Else
            bSuccess = True
        End If
        Return bSuccess
    End Function

    ''' <summary>
    ''' Load ini settings from global default_settings.ini file
    ''' Only ConnectionType/String are supported
    ''' </summary>
    ''' <param name="sPath">INI File Folder Path</param>
    ''' <param name="sErr">Error Message</param>
    ''' <returns>Hashtable with ConnectionType and ConnectionString, else Nothing (and sets sErr on error)</returns>
    Public Function LoadGlobalINIValuesIntoHT(ByVal sPath As String, ByRef sErr As String) As Hashtable
        Dim htRet As Hashtable = Nothing
        Dim sFullPath As String = ""
        'Setup FullPath
        sFullPath = sPath & GLOBAL_INI_FILENAME
        Try
            'Check for global default_settings.ini file
            If (IO.File.Exists(sFullPath)) Then
                'Read The File
                Dim lines As String() = IO.File.ReadAllLines(sFullPath)
                'ONLY USE FIRST LINE
                If (lines.Length > 0) Then
                    'Read Entire Line
                    Dim sLine As String = lines(0)
                    'Search First Comma
                    Dim nFirstComma As Integer = InStr(sLine, ",")
                    'We must have a comma
                    If (nFirstComma > 0) Then
                        ' An empty file or a first line without a comma returns Nothing without
                        ' setting sErr; only a missing file or an exception sets it.
                        htRet = New Hashtable
                        ' The part before the comma is the type: Substring(0, 6) gives "SQLITE".
                        htRet("ConnectionType") = sLine.Substring(0, nFirstComma - 1)
                        ' The 1-based comma position is the 0-based index just past the comma, so
                        ' any later commas stay in the connection string.
                        htRet("ConnectionString") = sLine.Substring(nFirstComma)
                    End If
                End If
            Else
                sErr = "INI File doesn't exist"
            End If
        Catch ex As Exception
            sErr = ex.Message
            htRet = Nothing
        End Try
        Return htRet
    End Function

End Module

Module modXPTrackDatabaseCreate
    Public Function CreateSQLServerDatabase(ByVal sSQLServerName As String, ByVal sSQLServerInstance As String, ByVal sSQLServerPort As String, ByVal sSQLServerDatabaseName As String,
                            ByVal bWindowsAuthentication As String, ByVal sSQLServerUserName As String, ByVal sSQLServerPassword As String, ByRef sErr As String) As Boolean

        Dim bSuccess As Boolean = True
        Dim conn As SqlClient.SqlConnection = Nothing
        'Build the Connection String
        Dim sConnString As String = BuildSQLServerConnectionString(sSQLServerName, sSQLServerInstance, sSQLServerPort, "", bWindowsAuthentication, sSQLServerUserName, sSQLServerPassword)
        'Create the Database Object for the Servers General Databasename
        Dim db As New Ralvaria.Utilities.cDb(sConnString, Ralvaria.Utilities.cDb.GetDbConnNameType(Ralvaria.Utilities.DB_TYPES.SQL_SERVER))
        Try
            ' If no connection object comes back, Open throws and is handled below.
            conn = db.CreateDbConnection(sErr)
            conn.Open()
        Catch ex As Exception
            'Could Not Connect To Database
            sErr = "Error with SQL Server Connection: " & ex.Message
            bSuccess = False
        Finally
            ' On success the connection stays open because the lookup and CREATE below reuse it.
            If (Not bSuccess) Then
                If (conn IsNot Nothing) Then
                    If (conn.State = Data.ConnectionState.Open) Then
                        conn.Close()
                    End If
                    conn.Dispose()
                    conn = Nothing
                End If
            End If
        End Try
        'If Success Create Database If Not Exists
        If (bSuccess) Then
            ' db_id returns NULL when the database is absent. Quotes are doubled because the name
            ' sits inside a string literal.
            Dim rows As Data.DataRowCollection = db.GetDataRowsBySQL("SELECT db_id('" & Replace(sSQLServerDatabaseName, "'", "''") & "');", conn, Nothing, sErr)
            Dim bAttemptToCreateDB As Boolean = False
            ' If the lookup fails, creation is still attempted, and its result replaces bSuccess.
            If (rows Is Nothing) Then
                bSuccess = False
                sErr = "Could not query for existing database: " & sErr
                bAttemptToCreateDB = True
            Else
                'If Database Doesn't Exists The Dataset Will Be Empty.
                If (rows.Count = 0) Then
                    bAttemptToCreateDB = True
                Else
                    'If The Database Doesn't Exist The Value Will BE DBNull
                    If (rows.Count = 1) Then
                        ' With more than one row, bAttemptToCreateDB stays False.
                        bAttemptToCreateDB = rows(0)(0) Is DBNull.Value
                    End If
                End If
            End If
            'Create The Database If Not Exists
            If (bAttemptToCreateDB) Then
                Try
                    ' Closing brackets are doubled so the name stays inside the [ ] identifier.
                    Dim sQuotedName As String = Replace(sSQLServerDatabaseName, "]", "]]")
                    ' No transaction is passed, because CREATE DATABASE cannot run inside a user
                    ' transaction. Any non-negative result counts as success.
                    bSuccess = db.ExecuteNonQuery("CREATE DATABASE [" & sQuotedName & "];ALTER DATABASE [" & sQuotedName & "] SET RECOVERY SIMPLE;", sErr, conn, Nothing) >= 0 'Execute CREATE DATABASE AND Recovery Simple
                Catch ex As Exception
                    sErr = ex.Message
                    bSuccess = False
                End Try
            End If
        End If
        'Close Connection And Return Success
        Try
            ' Cleanup errors are swallowed so they cannot change the returned result.
            If (conn IsNot Nothing) Then
                If (conn.State <> Data.ConnectionState.Closed) Then
                    conn.Close()
                End If
                conn.Dispose()
                conn = Nothing
            End If
        Catch ex As Exception
        End Try
        Return bSuccess
    End Function
    Public Function BuildSQLServerConnectionString(ByVal sSQLServerName As String, ByVal sSQLServerInstance As String, ByVal sSQLServerPort As String, ByVal sSQLServerDatabaseName As String,
                            ByVal bWindowsAuthentication As String, ByVal sSQLServerUserName As String, ByVal sSQLServerPassword As String) As String
        'Build The SQL Server Conection String Assume Default Values
        Dim sConnString As String = ""
        ' In VB, Nothing also compares equal to "", so a missing name falls back to (local) as
        ' well.
        If (sSQLServerName = "") Then
            sConnString = "Data Source=(local)"
        Else
            sConnString = "Data Source=" & sSQLServerName & ""
        End If
        'if an instance is supplied add it to connection string
        If (Not String.IsNullOrEmpty(sSQLServerInstance)) Then
            sConnString += "\" & sSQLServerInstance
        End If
        'If a non default port is supplied add it to the connection string
        If (Not String.IsNullOrEmpty(sSQLServerPort)) Then
            ' Example: "SRV", "SQLEXPRESS", "1433" gives "Data Source=SRV\SQLEXPRESS,1433;".
            sConnString += "," & sSQLServerPort
        End If
        sConnString += ";"
        'If a databasename is supplied add it to the connection string
        If (Not String.IsNullOrEmpty(sSQLServerDatabaseName)) Then
            sConnString += "Database=" & sSQLServerDatabaseName & ";"
        End If
        'Use Integrated Security OR Username/password
        If (CBool(bWindowsAuthentication)) Then
            sConnString += "Integrated Security=True;"
        Else
            ' User name and password are inserted as given, with no quoting.
            sConnString += "User ID=" & sSQLServerUserName & ";Password=" & sSQLServerPassword & ";"
        End If

        Return sConnString

    End Function
    ''' <summary>
    ''' Try To Open A New DB File Returns ConnectionString or empty string. (Supply Filter)
    ''' </summary>
    ''' <param name="OpenFileDialog">Open File Dialog Object</param>
    ''' <param name="dbtype">SQLite or SQL Server</param>
    ''' <param name="sErr">Error Message</param>
    ''' <returns>Connections String Or Empty String</returns>
    Public Function TryToOpenNewDBFile(ByVal OpenFileDialog As System.Windows.Forms.FileDialog, ByVal dbtype As DB_TYPES, ByRef sErr As String) As String
        ' The loop repeats only on No, so starting at Cancel ends it unless the user chooses
        ' otherwise.
        Dim result As MsgBoxResult = MsgBoxResult.Cancel
        Dim sConnString As String = ""
        sErr = ""
        OpenFileDialog.Title = "Please Enter Name Of New Database"
        OpenFileDialog.CheckFileExists = False
        OpenFileDialog.InitialDirectory = g_sINIPath
        ' Only SQLite is supported here. Any other type skips the dialog and returns "".
        If (dbtype = DB_TYPES.SQLITE) Then
            OpenFileDialog.FileName = "xpress_entry.db3"
            OpenFileDialog.Filter = "SQLite Database (*.DB3)|*.db3| All files (*.*)|*.*"
        Else
            sErr = "Unsupported database type for new databases."
        End If
        If (sErr = "") Then
            Do
                If (OpenFileDialog.ShowDialog() = DialogResult.OK) Then
                    Dim strFullFileName As String = OpenFileDialog.FileName
                    If (Not strFullFileName = "") Then
                        If (IO.File.Exists(strFullFileName)) Then
                            result = MsgBox("File exists (" & strFullFileName & "). Would you like to use this database instead of creating a new one?  Answering No will allow you to select a different unused file name.", MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore, "File Exists")
                        Else
                            ' An empty file is written first so the connection test below has a
                            ' file to open.
                            If modFileFunctions.SaveTextToFile("", strFullFileName, "", False) Then
                                result = MsgBoxResult.Yes
                            Else
                                result = MsgBoxResult.Cancel
                            End If
                        End If
                    End If
                    ' With an empty file name, result keeps its value from the previous pass.
                    If (result = MsgBoxResult.Yes) Then
                        sConnString = "Data Source=" & strFullFileName & ";"
                        'Now Test New Connection String
                        Dim db As cDb = New cDb(sConnString, cDb.GetDbConnNameType(dbtype))
                        ' A failed test leaves result at Yes, which ends the loop and returns "".
                        If (db.TestConnection(sErr)) Then
                            Return sConnString
                        End If
                    End If
                Else
                    'They Pressed Cancel
                    Return ""
                End If
            Loop While (result = MsgBoxResult.No)
        End If
        Return ""
    End Function

End Module

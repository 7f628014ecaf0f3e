' Shows a modal dialog where the user picks a SQL Server database or a SQLite file and hands back
' a connection string and database type. ShowSetDialogInfo seeds two fields from the caller and
' opens the form. The Load handler turns those fields into control values, and
' SetVisibleDatabaseType switches between the SQLite and SQL Server panels. Button and list
' handlers keep txtDbConnectionString in step with the panel's inputs. btnFinished_Click copies
' the string and type back into the fields only after a real connection opens, and the dialog then
' returns them to the caller.
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Ralvaria.Forms
Imports Ralvaria.Utilities
Imports Ralvaria.Utilities.modSQLServerHelpers

''' <summary>
''' Load and the selection handlers share m_bLoading, m_sConnString and m_iConnType; the type comes
''' from the ID of the item selected in cboDBType.
''' </summary>
Public Class frmDBInfo

   'Method to get available Data Source names
   <DllImport("odbc32.dll", EntryPoint:="SQLDataSources", _
   CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)> _
   Public Shared Function SQLDataSources(ByVal EnvironmentHandle As Integer, _
       ByVal Direction As Short, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ServerName As String, _
       ByVal BufferLength1 As Short, _
       ByRef NameLength1Ptr As Short, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Description As String, _
       ByVal BufferLength2 As Short, _
       ByRef NameLength2Ptr As Short) As Short
   End Function

   Private Const SQL_MAX_DSN_LENGTH As Long = 32
   Private Const SQL_MAX_DESC_LENGTH As Long = 128
   Private Const SQL_SUCCESS As Long = 0
   Private Const SQL_FETCH_NEXT As Long = 1&

   Private Declare Function SQLAllocEnv Lib "odbc32.dll" (ByRef hEnv As Long) As Long

   'Declare ODBC functions
   Private Declare Function SQLAllocHandle Lib "odbc32.dll" (ByVal HandleType As Integer, ByVal InputHandle As Long, ByRef OutputHandlePtr As Long) As Long

   Private Declare Function SQLSetEnvAttr Lib "odbc32.dll" (ByVal EnvironmentHandle As Long, ByVal dwAttribute As Long, ByVal ValuePtr As Long, ByVal StringLen As Long) As Long


   Private Declare Function SQLFreeHandle Lib "odbc32.dll" (ByVal HandleType As Integer, ByVal Handle As Long) As Long

   Private Const SQL_NULL_HANDLE As Long = 0&
   Private Const SQL_HANDLE_ENV As Long = 1&
   Private Const SQL_ATTR_ODBC_VERSION As Long = 200&
   Private Const SQL_OV_ODBC3 As Long = 3&
   Private Const SQL_IS_INTEGER As Long = -6&

   ''' <summary>
   ''' Stays True until Load has filled the controls, so the change handlers that fire while the
   ''' controls are set up do nothing.
   ''' </summary>
   Private m_bLoading As Boolean = True
   Dim m_sConnString As String = ""
   Dim m_iConnType As Integer = -1

   Private Property txtDriver As Object


   ''' <summary>
   ''' The caller's values are replaced only when the dialog ends with OK; on Cancel both ByRef
   ''' arguments keep what was passed in.
   ''' </summary>
   Public Function ShowSetDialogInfo(ByRef sConnString As String, ByRef iConnType As DB_TYPES) As DialogResult

        m_sConnString = sConnString
        m_iConnType = iConnType

        Dim ret As DialogResult
        ret = ShowDialog()

        If ret = DialogResult.OK Then
            sConnString = m_sConnString
            iConnType = m_iConnType
        End If

        Return ret
    End Function

    Private Sub ParseConnTypeAndConnectionString()

        ' With no stored string there is nothing to parse, and the controls keep their designer
        ' values.
        If String.IsNullOrEmpty(m_sConnString) = True Then Exit Sub

        If m_iConnType = 1 Then
            txtDriver.Text = ParseConnectionString(m_sConnString, "Driver=").Replace("{", "").Replace("}", "")
        ElseIf m_iConnType = DB_TYPES.SQLiteDB Then
            ' For SQLite only the Data Source value is needed to fill the location box.
            txtSQLiteLocation.Text = ParseConnectionString(m_sConnString, "Data Source=")
        End If

    End Sub


    ''' <summary>
    ''' Finds the key without regard to case and returns the text up to the next semicolon, or ""
    ''' when the key is absent. Example: for "Data Source=C:\a.db3;Version=3" and key "Data
    ''' Source=", index is 1 and the ';' is at 21, so Mid starts at 13 and takes 21-1-12 = 8
    ''' characters, giving "C:\a.db3".
    ''' </summary>
    Public Function ParseConnectionString(ByVal sString As String, ByVal sKey As String) As String
        Dim index As Integer = 0
        Dim index2 As Integer = 0
        index = InStr(sString.ToLower, sKey.ToLower)
        If index <= 0 Then
            ParseConnectionString = ""
            Exit Function
        Else
            index2 = InStr(index, sString, ";")
            ' With no semicolon after the key, InStr returns 0, so the value runs to the end of
            ' the string.
            If index2 <= index Then
                index2 = sString.Length + 1
            End If
            ParseConnectionString = Mid(sString, index + Len(sKey), index2 - index - Len(sKey))
        End If
    End Function


   Private Sub frmDBInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load

      btnCreateSQLServerDb.Visible = True


      cboDBType.Items.Clear()
      cboDBType.Items.Add(New ItemWithID("SQL Server", DB_TYPES.SQLServer))
      cboDBType.Items.Add(New ItemWithID("SQLite Database", DB_TYPES.SQLiteDB))

      ParseConnTypeAndConnectionString()

      ' A type of -1 from the caller means nothing was configured. The else branch then defaults
      ' to SQL Server on the local server with Windows authentication.
      If m_iConnType <> -1 Then
         txtDbConnectionString.Text = m_sConnString
         ItemWithID.SetComboEntry(Me.cboDBType, m_iConnType, False)
      Else
         m_iConnType = DB_TYPES.SQLServer
         txtDbConnectionString.Text = BuildSQLServerConnectionString("(local)", "", "", "XPTrackClient", True, "", "")
         ItemWithID.SetComboEntry(Me.cboDBType, m_iConnType, False)
         grbSQLite.Visible = True
      End If

      If m_iConnType = DB_TYPES.SQLiteDB AndAlso Not String.IsNullOrEmpty(m_sConnString) Then
         ' The removal of "Data Source=" is case-sensitive. Example: "Data Source=C:\x.db3;"
         ' becomes "C:\x.db3;", the ';' is at index 8, and the result is "C:\x.db3". A missing
         ' semicolon (-1) or one at index 0 just has every semicolon removed.
         Dim sDBFile As String = m_sConnString.Replace("Data Source=", "")
         Dim iEndData As Integer = sDBFile.IndexOf(";")
         If iEndData < 1 Then 'treat semicolon at beginning as not there
            sDBFile = sDBFile.Replace(";", "")
         Else
            sDBFile = sDBFile.Substring(0, iEndData)
         End If

         Me.txtSQLiteLocation.Text = sDBFile
      End If

      ''' Check which DB type is visible, and call populate if it's the server type
      SetVisibleDatabaseType()
      m_bLoading = False

   End Sub


   Private Sub SetVisibleDatabaseType()

      ' Both panels are hidden first so that only the one matching the selected type is shown.
      grbSQLite.Hide()
      grbSQLServer.Hide()

      Dim id As ItemWithID = cboDBType.SelectedItem

      If id.ID IsNot Nothing Then
         If id.ID = DB_TYPES.SQLiteDB Then
            grbSQLite.Show()
            BuildSQLiteConnectionString()
         ElseIf id.ID = DB_TYPES.SQLServer Then
            grbSQLServer.Show()
            ' The server panel takes the SQLite panel's bounds, so both occupy the same place on
            ' the form.
            grbSQLServer.Bounds = grbSQLite.Bounds

            '' Quick fix for filling in the validation
            Dim sDBName As String = "XPressEntry"
            Dim bWinAuth As Boolean = True

            ' When switching away from a stored SQLite setting, empty server fields get defaults
            ' and the server is not queried. Otherwise the stored string is split into the fields
            ' and the database list is loaded.
            If m_iConnType = DB_TYPES.SQLiteDB Then
               If String.IsNullOrWhiteSpace(txtServerName.Text) Then
                  txtServerName.Text = "(local)"
               End If
               If String.IsNullOrWhiteSpace(txtServerInstance.Text) Then
                  txtServerInstance.Text = "SQLEXPRESS"
               End If
               If String.IsNullOrWhiteSpace(txtServerPort.Text) Then
                  txtServerPort.Text = ""
               End If
               If String.IsNullOrWhiteSpace(txtUsername.Text) Then
                  txtUsername.Text = ""
               End If
               If String.IsNullOrWhiteSpace(txtPassword.Text) Then
                  txtPassword.Text = ""
               End If

               If cboAuthentication.SelectedIndex < 0 Then
                  Me.cboAuthentication.SelectedIndex = 0
               End If

               If lstDBNames.SelectedIndex >= 0 Then
                  sDBName = CStr(Me.lstDBNames.Items(Me.lstDBNames.SelectedIndex))
                  txtDatabaseName.Text = sDBName
               End If
            Else
               If String.IsNullOrEmpty(txtDatabaseName.Text) Then
                  txtDatabaseName.Text = "XPressEntry"
               End If
               ' bWinAuth starts True and is read back after parsing. It picks authentication
               ' index 0, the choice that disables username and password, or index 1.
               ParseSQLServerConnectionString(m_sConnString, txtServerName.Text, txtServerInstance.Text, txtServerPort.Text, txtDatabaseName.Text, bWinAuth, txtUsername.Text, txtPassword.Text)

               sDBName = txtDatabaseName.Text
               If bWinAuth Then
                  Me.cboAuthentication.SelectedIndex = 0
               Else
                  Me.cboAuthentication.SelectedIndex = 1
               End If

               PopulateSQLServerDatabases(sDBName)
            End If

         End If
      End If

   End Sub
   Private Sub ShowError(sError As String)

      MsgBox(sError)

   End Sub
   Private Sub PopulateSQLServerDatabases(ByVal sDBName As String)

      Me.lstDBNames.Items.Clear()

      ' No database name is given, so the query runs against the login's default database. The
      ' 3-second timeout keeps the form from hanging on an unreachable server.
      Dim sConn As String = BuildSQLServerConnectionString(Me.txtServerName.Text, Me.txtServerInstance.Text, Me.txtServerPort.Text, "", (cboAuthentication.SelectedIndex = 0), Me.txtUsername.Text, Me.txtPassword.Text)
      Dim db As cDb = New cDb(sConn & ";Connection Timeout=3", "System.Data.SqlClient")

      Dim sErr As String = ""

      ' The four system databases are left out and the names come back sorted.
      Dim dt As DataTable = db.GetDataTableBySQL("select * from sys.databases WHERE name NOT IN ('master', 'tempdb', 'model', 'msdb') ORDER BY NAME;", Nothing, Nothing, sErr)

      ' On failure the call leaves its message in sErr, and that message is shown.
      If (dt Is Nothing) Then
         ShowError(sErr)
         Exit Sub
      End If

      If dt.Rows.Count = 0 Then
         ShowError("No Databases Found")
         Exit Sub
      End If

      For Each row As DataRow In dt.Rows

         Me.lstDBNames.Items.Add(NullToString(row.Item("name"), ""))

      Next

      ' Selecting the matching name fires lstDBNames_SelectedIndexChanged, which rebuilds the
      ' connection string once loading is over.
      If (sDBName <> "") Then
         For iRow As Integer = 0 To Me.lstDBNames.Items.Count - 1
            If Me.lstDBNames.Items(iRow) = sDBName Then
               Me.lstDBNames.SelectedIndex = iRow
               Exit Sub
            End If
         Next
      End If

   End Sub
   Private Sub cboDBType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDBType.SelectedIndexChanged

      If m_bLoading Then Exit Sub

      SetVisibleDatabaseType()

   End Sub

   Private Sub BuildSQLiteConnectionString()

        ' Example: a location of "C:\d\x.db3" gives "Data Source=C:\d\x.db3;".
        txtDbConnectionString.Text = "Data Source=" & txtSQLiteLocation.Text & ";"

    End Sub
   Private Sub txtSQLiteLocation_TextChanged(sender As Object, e As EventArgs) Handles txtSQLiteLocation.TextChanged
      BuildSQLiteConnectionString()
   End Sub

   ''' <summary>
   ''' A type of -1 falls back to the stored type, or to SQLite when none is stored. A message box
   ''' reports the outcome either way, and the result is returned.
   ''' </summary>
   Private Function TryDBConnectionAndReport(ByVal sConn As String, Optional ByVal db_type As DB_TYPES = -1) As Boolean

      Dim sError As String = ""

      If db_type = -1 Then
         If m_iConnType = -1 Then
            db_type = DB_TYPES.SQLiteDB
         Else
            db_type = m_iConnType
         End If
      Else
         db_type = db_type
      End If

      Dim db As cDb = New cDb(sConn, cDb.GetDbConnNameType(db_type))

      Dim bConnect As Boolean = db.TestConnection(sError)

      If (bConnect = False) Then
         MsgBox(sError, MsgBoxStyle.OkOnly, "Database Connection Error")
         Return bConnect
      Else
         MsgBox(sError, MsgBoxStyle.OkOnly, "Database Connection Valid")
      End If

      Return bConnect

   End Function

   Private Sub btnOpenSQLite_Click(sender As Object, e As EventArgs) Handles btnOpenSQLite.Click

      OpenFileDialog1.FileName = "xpress_entry.db3"
      OpenFileDialog1.Filter = "SQLite Database (*.DB3)|*.db3| All files (*.*)|*.*"
      ' Turning off the existence check lets the user name a file that does not exist yet.
      OpenFileDialog1.CheckFileExists = False
      OpenFileDialog1.InitialDirectory = g_sINIPath

      Dim ret As DialogResult = OpenFileDialog1.ShowDialog()
      If (ret <> DialogResult.OK) Then
         Exit Sub
      End If


      If OpenFileDialog1.FileName <> "" Then

         ' Setting the location rebuilds txtDbConnectionString through TextChanged before the next
         ' line reads it.
         txtSQLiteLocation.Text = OpenFileDialog1.FileName

         TryDBConnectionAndReport(txtDbConnectionString.Text, DB_TYPES.SQLiteDB)

      End If

   End Sub

   Private Sub btnFinished_Click(sender As Object, e As EventArgs) Handles btnFinished.Click

      Dim id As ItemWithID = cboDBType.SelectedItem
      Dim sErr$ = ""

      ' Only a connection that actually opens lets the choice be stored. Setting DialogResult
      ' closes the modal form, and ShowSetDialogInfo then returns these values; on failure the
      ' form stays open.
      If TestConnection(txtDbConnectionString.Text, id.ID, sErr) Then
            m_sConnString = txtDbConnectionString.Text
            m_iConnType = id.ID

            DialogResult = DialogResult.OK
      Else
         MsgBox("Could not connect to database: " & sErr)
      End If

   End Sub

    ''' <summary>
    ''' Opens and disposes a real connection. Any exception puts its message in sErr and gives
    ''' False.
    ''' </summary>
    Private Function TestConnection(ByVal sConn As String, ByVal iType As Integer, ByRef sErr As String)

        Dim bSuccess As Boolean = True

        Try
            Dim db As cDb = New cDb(sConn, cDb.GetDbConnNameType(iType))
            Dim conn As DbConnection = db.CreateDbConnection(sErr)
            conn.Open()
            conn.Dispose()
        Catch ex As Exception
            sErr = ex.Message
            bSuccess = False
        End Try

        Return bSuccess

    End Function

    Private Sub btnTestConnection_Click(sender As Object, e As EventArgs) Handles btnTestConnection.Click

        Dim id As ItemWithID = cboDBType.SelectedItem

        ' The SQL Server string is rebuilt from the current fields before testing. The SQLite
        ' string is already kept current by TextChanged.
        If id IsNot Nothing AndAlso id.ID = DB_TYPES.SQLServer Then
            SetSQLServerConnString()
        End If

        TryDBConnectionAndReport(txtDbConnectionString.Text, id.ID)

    End Sub

    Private Sub btnCreateNewSQLite_Click(sender As Object, e As EventArgs) Handles btnCreateNewSQLite.Click

        Dim sConnString As String = ""
        Dim sError As String = ""
        Dim iConnType As DB_TYPES = DB_TYPES.SQLiteDB

        sConnString = TryToOpenNewDBFile(OpenFileDialog1, iConnType, sError)

        ' An empty result from TryToOpenNewDBFile means the file could not be created, and sError
        ' holds the reason.
        If sConnString <> "" Then
            Me.txtSQLiteLocation.Text = OpenFileDialog1.FileName
            m_sConnString = sConnString
            m_iConnType = iConnType
        Else
            MsgBox("Could not create database in this location " & sError)
        End If

    End Sub

    Private Sub btnDefaultSQLiteDB_Click(sender As Object, e As EventArgs) Handles btnDefaultSQLiteDB.Click

        ' Doubled backslashes are collapsed in case the app data path already ends with one.
        ' Example: "C:\data\" & "\xpress_entry.db3" first gives "C:\data\\xpress_entry.db3", which
        ' becomes "C:\data\xpress_entry.db3".
        Me.txtSQLiteLocation.Text = (GetAndCreateAppDataPath(True) & "\xpress_entry.db3").Replace("\\", "\")

        TryDBConnectionAndReport(txtDbConnectionString.Text, DB_TYPES.SQLiteDB)

    End Sub

    Private Sub cboServiceType_SelectedIndexChanged(sender As Object, e As EventArgs)

        If m_bLoading = True Then Exit Sub

        SetVisibleDatabaseType()

    End Sub

    Private Sub btnCreateSQLServerDb_Click(sender As Object, e As EventArgs) Handles btnCreateSQLServerDb.Click

        '''
        ''' Create SQL Server DB
        ''' 

        Dim sError As String = ""

        '''
        ''' sets errors to sError variable
        ''' 
        If String.IsNullOrEmpty(Me.txtDatabaseName.Text) Then
            ' Creating a database needs a name, so the request stops before any server call.
            sError = "Must Specify a Database Name"
            MsgBox("Error Connecting: " & sError)
            Exit Sub
        End If

        ' The authentication mode is read from the combo's text here, whereas other methods use
        ' its index.
        Dim winAuth As Boolean = IIf(Me.cboAuthentication.Text = "Windows Authentication", True, False)

        Dim success As Boolean = CreateSQLServerDatabase(Me.txtServerName.Text, Me.txtServerInstance.Text, Me.txtServerPort.Text, Me.txtDatabaseName.Text, winAuth, Me.txtUsername.Text, Me.txtPassword.Text, sError)

        If success = True Then
            Dim sConnString As String = BuildSQLServerConnectionString(Me.txtServerName.Text, Me.txtServerInstance.Text, Me.txtServerPort.Text, Me.txtDatabaseName.Text, winAuth, Me.txtUsername.Text, Me.txtPassword.Text)

            MsgBox("Successfully created database! " & sError)

            ' Reloading the list with the new name selected shows the database. The textbox is set
            ' afterwards, so it ends with the string built here.
            PopulateSQLServerDatabases(Me.txtDatabaseName.Text)
            Me.txtDbConnectionString.Text = sConnString

        Else
            MsgBox("Error: " & sError)
        End If

    End Sub

    Private Sub lstDBNames_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstDBNames.SelectedIndexChanged

        If m_bLoading Then Exit Sub

        SetSQLServerConnString()

    End Sub

    Private Sub SetSQLServerConnString()

        Dim s As String = ""
        ' With nothing selected, the database name in the string is empty and txtDatabaseName
        ' keeps its text.
        If Me.lstDBNames.SelectedIndex >= 0 Then
            s = CStr(Me.lstDBNames.Items(Me.lstDBNames.SelectedIndex))
            txtDatabaseName.Text = s
        End If

        Me.txtDbConnectionString.Text = BuildSQLServerConnectionString(Me.txtServerName.Text, Me.txtServerInstance.Text, Me.txtServerPort.Text, s, (Me.cboAuthentication.SelectedIndex = 0), Me.txtUsername.Text, Me.txtPassword.Text)
    End Sub

    Private Sub btnLoadServerDatabases_Click(sender As Object, e As EventArgs) Handles btnLoadServerDatabases.Click

        ' The string is built from the current fields and selection before the list is cleared and
        ' refilled with nothing preselected.
        SetSQLServerConnString()
        PopulateSQLServerDatabases("")

    End Sub

    Private Sub cboAuthentication_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboAuthentication.SelectedIndexChanged

        ' Index 0 needs no credentials, so the username and password boxes are disabled.
        If Me.cboAuthentication.SelectedIndex = 0 Then
            Me.txtUsername.Enabled = False
            Me.txtPassword.Enabled = False
        Else
            Me.txtUsername.Enabled = True
            Me.txtPassword.Enabled = True
        End If

    End Sub
End Class

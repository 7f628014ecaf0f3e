' Reads and writes named settings as name/value rows in a `settings` table, and sets up the
' database, settings, settings dialog and server sync object in the order they depend on each
' other. `Initialize` connects and prepares the database first. It then points `cSettings` at the
' same connection, and creates `cServerSync` only once a credential and a non-zero reader ID are
' stored. Events from `cServerSync` are re-raised to the host and written to the update-lists
' form's log. Setting getters query the database on every read; no value is cached.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports Ralvaria.Utilities

Public Class cSettings
    ''' <summary>
    ''' Stays Nothing until one of the `InitializeSettings` overloads runs, and every getter and
    ''' setter dereferences it, so initialization must come first.
    ''' </summary>
    Private m_db As cDb = Nothing
    Public Const SERVER_ADDRESS_SETTING = "ServerAddress"
    Public Const SERVER_PORT_SETTING = "ServerPort"
    Public Const SERVER_WEBSOCKET_PORT_SETTING = "WebsocketPort"
    Public Const SSL_WEBSOCKET_SETTING = "SSLWebSocket"
    Public Const SERVER_USE_HTTPS = "UseHttps"
    Public Const DEVICE_ID_SETTING = "DeviceID"
    Public Const DEVICE_GUID_SETTING = "DeviceGuid"
    Public Const DEVICE_NAME_SETTING = "DeviceName"
    Public Const CREDENTIAL_SETTING = "Credential"
    ''' <summary>
    ''' Reports only that a `cDb` has been assigned, not that its connection works.
    ''' </summary>
    Public ReadOnly Property IsInitialized
        Get
            Return (m_db IsNot Nothing)
        End Get
    End Property
    ''' <summary>
    ''' Builds its own `cDb`, mapping the numeric connection type through `cDb.GetDbConnNameType`.
    ''' </summary>
    Public Sub InitializeSettings(ByVal sConn As String, ByVal iConnType As Integer)
        m_db = New cDb(sConn, cDb.GetDbConnNameType(iConnType))
    End Sub

    Public Sub InitializeSettings(ByVal db As cDb)
        m_db = db
    End Sub

    Public Property ServerAddress As String
        Get
            'The possible addresses are comma delimited
            Return GetStringSettingFromDB(SERVER_ADDRESS_SETTING)
        End Get
        Set(ByVal value As String)
            SaveIndividualSetting(SERVER_ADDRESS_SETTING, value)
        End Set
    End Property

    Public Property ServerPort As Integer
        Get
            ' 443 applies only when no `ServerPort` row exists.
            Return GetIntSettingFromDB(SERVER_PORT_SETTING, 443)
        End Get
        Set(ByVal value As Integer)
            SaveIndividualSetting(SERVER_PORT_SETTING, value)
        End Set
    End Property

    Public Property WebSocketPort As Integer
        Get
            Return GetIntSettingFromDB(SERVER_WEBSOCKET_PORT_SETTING, 6001)
        End Get
        Set(ByVal value As Integer)
            SaveIndividualSetting(SERVER_WEBSOCKET_PORT_SETTING, value)
        End Set
    End Property

    Public Property SSLWebSocket As Boolean
        Get
            Return GetBoolSettingFromDB(SSL_WEBSOCKET_SETTING)
        End Get
        Set(ByVal value As Boolean)
            SaveIndividualSetting(SSL_WEBSOCKET_SETTING, value)
        End Set
    End Property

    Public Property UseHttps As Boolean
        Get
            Return GetBoolSettingFromDB(SERVER_USE_HTTPS)
        End Get
        Set(ByVal value As Boolean)
            SaveIndividualSetting(SERVER_USE_HTTPS, value)
        End Set
    End Property

    Public Property ReaderID As Integer
        Get
            ' `InitializeSync` treats 0 as "reader not set up".
            Return GetIntSettingFromDB(DEVICE_ID_SETTING, 0)
        End Get
        Set(ByVal value As Integer)
            SaveIndividualSetting(DEVICE_ID_SETTING, value)
        End Set
    End Property

    Public Property ReaderGuid As String
        Get
            Return GetStringSettingFromDB(DEVICE_GUID_SETTING)
        End Get
        Set(ByVal value As String)
            SaveIndividualSetting(DEVICE_GUID_SETTING, value)
        End Set
    End Property

    Public Property ReaderName As String
        Get
            Return GetStringSettingFromDB(DEVICE_NAME_SETTING)
        End Get
        Set(ByVal value As String)
            SaveIndividualSetting(DEVICE_NAME_SETTING, value)
        End Set
    End Property

    Public Property Credential As String
        Get
            Return GetStringSettingFromDB(CREDENTIAL_SETTING)
        End Get
        Set(ByVal value As String)
            SaveIndividualSetting(CREDENTIAL_SETTING, value)
        End Set
    End Property

    ''' <summary>
    ''' Returns the `value` column of the first matching row, or an empty string when the query
    ''' yields no table or no rows.
    ''' </summary>
    Protected Function GetStringSettingFromDB(ByVal sSettingName As String) As String
        Dim sResult As String = ""
        Dim sSQL As String = "SELECT value FROM settings WHERE name = '" & sSettingName & "'"
        Dim dt As DataTable = m_db.GetDataTableBySQL(sSQL)
        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                sResult = NullToString(dt.Rows(0)("value"), "")
            End If
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' `iDefault` is returned only when there is no table or no row; when a row exists, its value
    ''' goes through `NullToInteger` with -1 as the fallback.
    ''' </summary>
    Protected Function GetIntSettingFromDB(ByVal sSettingName As String, Optional iDefault As Integer = 0) As Integer
        Dim iResult As Integer = iDefault
        Dim sSQL As String = "SELECT value FROM settings WHERE name = '" & sSettingName & "'"
        Dim dt As DataTable = m_db.GetDataTableBySQL(sSQL)
        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                iResult = NullToInteger(dt.Rows(0)("value"), -1)
            End If
        End If
        Return iResult
    End Function

    Protected Function GetBoolSettingFromDB(ByVal sSettingName As String) As Boolean
        ' A setting with no row reads as True, so `SSLWebSocket` and `UseHttps` stay on until
        ' False is saved.
        Dim bResult As Boolean = True
        Dim sSQL As String = "SELECT value FROM settings WHERE name = '" & sSettingName & "'"
        Dim dt As DataTable = m_db.GetDataTableBySQL(sSQL)
        If dt IsNot Nothing Then
            If dt.Rows.Count > 0 Then
                bResult = NullToBool(dt.Rows(0)("value"), True)
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Upsert: tries UPDATE first and falls back to INSERT, returning True when the statement run
    ''' last affected a row. Exceptions are caught, their message goes to `sErr`, and the result is
    ''' False. Integer and Boolean values from the property setters arrive converted to strings.
    ''' `conn` and `trans` let the write join a caller's transaction.
    ''' </summary>
    Public Function SaveIndividualSetting(ByVal settingName As String, settingValue As String, Optional db As cDb = Nothing, Optional ByRef sErr As String = "", Optional conn As System.Data.Common.DbConnection = Nothing, Optional trans As System.Data.Common.DbTransaction = Nothing)
        Dim bResult As Boolean = False
        Try
            ' Only the value has quotes doubled, e.g. `it's` becomes `it''s`; the name is used as
            ' given.
            Dim sSafeValue As String = Replace(settingValue, "'", "''")
            Dim sSql As String = "UPDATE settings SET value='" + sSafeValue + "' WHERE name='" + settingName + "'"
            Dim iRet As Integer = m_db.ExecuteNonQuery(sSql, sErr, conn, trans)
            ' Zero affected rows means no row with this name exists yet.
            If iRet = 0 Then
                sSql = "INSERT INTO settings(name, value) VALUES ('" + settingName + "', '" + sSafeValue + "')"
                iRet = m_db.ExecuteNonQuery(sSql, sErr, conn, trans)
            End If
            If iRet > 0 Then
                bResult = True
            End If
        Catch ex As Exception
            sErr = ex.Message
        End Try

        Return bResult
    End Function
End Class

Public Class cDatabaseSync
    Private objUpdateLists As frmUpdateLists = Nothing
    Private objSettings As frmSettings = Nothing
    Private m_Settings As cSettings = Nothing
    Private m_RalvariaDb As cSyncDB = Nothing
    Private m_Sync As cServerSync = Nothing
    ''' <summary>
    ''' Passed through unchanged to the settings dialog.
    ''' </summary>
    Private m_bXPTrack As Boolean = True


    Public Event InvalidCredential()
    Public Event SyncMessage(ByVal sMsg As String)
    Public Event QueueThreadUpdated(ByVal iSize As Integer)
    Public Event ListUpdated(ByVal sList As String, ByVal iCount As Integer, ByVal lstInserted As List(Of Integer), ByVal lstupdated As List(Of Integer), ByVal lstRemoved As List(Of Integer))
    Public Event SyncStarted()
    Public Event SyncDone()
    Public Event WebsocketConnected()
    Public Event WebsocketDisconnected()

    ''' <summary>
    ''' Copies the INI path and version into module globals and creates the forms; nothing connects
    ''' until `Initialize` is called.
    ''' </summary>
    Public Sub New(ByVal sAppVersion As String, db As cSyncDB, settings As cSettings, bXPTrack As Boolean)
        g_sINIPath = db.INIPath
        g_sApplicationVersion = sAppVersion
        m_bXPTrack = bXPTrack
        m_RalvariaDb = db
        m_Settings = settings
        objSettings = New frmSettings
        objDBInfo = New frmDBInfo
        objUpdateLists = New frmUpdateLists
    End Sub

    Public Function GetServerSync() As cServerSync
        Return m_Sync
    End Function

    ''' <summary>
    ''' The dialog may change `bResetData` through the ByRef argument; afterwards a sync runs at
    ''' once if the sync object already exists.
    ''' </summary>
    Public Sub OpenSettings(ByRef bResetData As Boolean)
        If objSettings IsNot Nothing Then
            objSettings.ShowSettingsDialog(m_Settings, m_RalvariaDb, bResetData, m_bXPTrack)
        End If
        If m_Sync IsNot Nothing Then
            m_Sync.SyncNow()
        End If
    End Sub

    ''' <summary>
    ''' Sync setup runs only after database setup succeeds, and `sErr` holds the message of the step
    ''' that failed.
    ''' </summary>
    Public Function Initialize(ByRef sErr As String) As Boolean
        Dim bInit As Boolean = initializeDatabase(sErr)
        If bInit Then
            bInit = InitializeSync(sErr)
        End If
        Return bInit
    End Function

    Public Function GetDatabase(ByRef sErr As String) As cDb
        If CheckDatabase(sErr) Then
            Return m_RalvariaDb.GetDb()
        End If
        Return Nothing
    End Function

    Public Function GetSettings(ByRef sErr As String) As cSettings
        If CheckSettings(sErr) Then
            Return m_Settings
        End If
        Return Nothing
    End Function

    Public Function GetListsForm() As frmUpdateLists
        Return objUpdateLists
    End Function
    ''' <summary>
    ''' `m_Sync` is Nothing until `Initialize` succeeds, so calling this or `SyncNow` earlier
    ''' throws. Each request is tagged with the currently stored `ReaderID`.
    ''' </summary>
    Public Function EnqueueRequest(db As cDb, request As cBaseRequest, conn As System.Data.Common.DbConnection, trans As System.Data.Common.DbTransaction, ByRef sErr As String, dt As Date) As Boolean
        Return m_Sync.EnqueueRequest(db, request, m_Settings.ReaderID, conn, trans, sErr, dt)
    End Function
    Public Sub SyncNow()
        m_Sync.SyncNow()
    End Sub

    Public Sub ToggleSyncLog()
        If objUpdateLists.Visible Then
            objUpdateLists.Hide()
        Else
            objUpdateLists.Show()
        End If
    End Sub

    ''' <summary>
    ''' If the first load leaves the database unconnected, `ChangeDatabase` is tried and the load
    ''' repeated. `InitializeSettings` runs even when `InitializeDatabase` returns False, though
    ''' False is still returned.
    ''' </summary>
    Private Function initializeDatabase(ByRef sErr As String) As Boolean
        m_RalvariaDb.SetTablesAndLoadDBIfAvailable(sErr)
        Dim bInitialized As Boolean = True
        If Not m_RalvariaDb.DB_CONNECTED Then
            bInitialized = m_RalvariaDb.ChangeDatabase(sErr)
            If bInitialized Then
                m_RalvariaDb.SetTablesAndLoadDBIfAvailable(sErr)
            End If
        End If
        If bInitialized Then
            bInitialized = m_RalvariaDb.InitializeDatabase(sErr)
            m_Settings.InitializeSettings(m_RalvariaDb.ConnectionString, m_RalvariaDb.ConnectionType)
        End If
        Return bInitialized
    End Function

    ''' <summary>
    ''' Replaces the global HTTP client on every call. If the credential or reader ID is missing,
    ''' the dialog is shown once and both values are checked again. Non-short-circuit `Or` reads
    ''' both settings from the database each time.
    ''' </summary>
    Private Function InitializeSync(ByRef sErr As String)
        Dim bInit As Boolean = True
        g_HttpClient = New cHTTPClient
        If String.IsNullOrEmpty(m_Settings.Credential) Or m_Settings.ReaderID = 0 Then
            objSettings.ShowSettingsDialog(m_Settings, m_RalvariaDb, False, m_bXPTrack)
            If String.IsNullOrEmpty(m_Settings.Credential) Or m_Settings.ReaderID = 0 Then
                sErr = "Failed to initialize Sync.  Credential not set"
                bInit = False
            End If
        End If

        If bInit Then
            CreateMainTCPIPThread()
        End If
        Return bInit
    End Function

    Private Function CheckDatabase(ByRef sErr As String) As Boolean
        Return If(m_RalvariaDb IsNot Nothing, m_RalvariaDb.DB_CONNECTED, False)
    End Function

    Private Function CheckSettings(ByRef sErr As String) As Boolean
        Return If(m_Settings IsNot Nothing, CBool(m_Settings.IsInitialized), False)
    End Function

    ''' <summary>
    ''' The first call builds `cServerSync` from the connection and the two `GetTables` lists and
    ''' subscribes the handlers. Later calls only push the current address and port. In both cases
    ''' the reader stream and queued-record count are refreshed.
    ''' </summary>
    Private Sub CreateMainTCPIPThread()
        SyncMessageHandler("Creating TCPIP Thread", LOG_LEVEL.SYNC)
        If m_Sync Is Nothing Then
            m_Sync = New cServerSync(m_RalvariaDb.ConnectionString, m_RalvariaDb.ConnectionType, m_RalvariaDb.GetTables(True), m_RalvariaDb.GetTables(False))
            AddHandler m_Sync.QueueSizeChanged, AddressOf QueueThreadUpdatedHandler
            AddHandler m_Sync.InvalidCredential, AddressOf InvalidCredentialHandler
            AddHandler m_Sync.SyncMessage, AddressOf SyncMessageHandler
            AddHandler m_Sync.ListUpdated, AddressOf ListUpdatedHandler
            AddHandler m_Sync.SynchronizationStart, AddressOf SynchronizationStartHandler
            AddHandler m_Sync.SynchronizationDone, AddressOf SynchronizationDoneHandler
            AddHandler m_Sync.WebsocketConnected, AddressOf WebSocketConnectedHandler
            AddHandler m_Sync.WebSocketDisconnected, AddressOf WebSocketDisconnectedHandler
        Else
            m_Sync.ServerAddress = m_Settings.ServerAddress
            m_Sync.ServerPort = m_Settings.ServerPort
        End If

        If m_Sync IsNot Nothing Then
            m_Sync.RefreshReaderStream()
            m_Sync.GetQueuedRecordCount()
        End If

    End Sub

    ''' <summary>
    ''' Stores the credential and reader ID that `InitializeSync` checks.
    ''' </summary>
    Private Sub ReaderSetupCompleteHandler(ByVal sCredential As String, ByVal iReaderID As Integer)
        m_Settings.Credential = sCredential
        m_Settings.ReaderID = iReaderID
    End Sub

    Private Sub QueueThreadUpdatedHandler(iSize As Integer)
        RaiseEvent QueueThreadUpdated(iSize)
        objUpdateLists.WriteMessage("Queue Size Updated: " & iSize, LOG_LEVEL.SYNC)
    End Sub

    ''' <summary>
    ''' Clearing the stored credential makes the next `InitializeSync` show the settings dialog
    ''' again.
    ''' </summary>
    Private Sub InvalidCredentialHandler()
        m_Settings.Credential = ""
        RaiseEvent InvalidCredential()
        objUpdateLists.WriteMessage("Credential is Invalid!", LOG_LEVEL.ERROR)
    End Sub

    ''' <summary>
    ''' Like the other handlers, re-raises to the host before logging to the update-lists form.
    ''' </summary>
    Private Sub SyncMessageHandler(sMsg As String, l As LOG_LEVEL)
        RaiseEvent SyncMessage(sMsg)
        objUpdateLists.WriteMessage(sMsg, l)
    End Sub

    Private Sub ListUpdatedHandler(ByVal sList As String, ByVal iCount As Integer, ByVal lstInserted As List(Of Integer), ByVal lstupdated As List(Of Integer), ByVal lstRemoved As List(Of Integer))
        RaiseEvent ListUpdated(sList, iCount, lstInserted, lstupdated, lstRemoved)
        objUpdateLists.WriteMessage("List Updated: " & sList & " Count: " & iCount, LOG_LEVEL.SYNC)
    End Sub

    Private Sub SynchronizationStartHandler()
        RaiseEvent SyncStarted()
        objUpdateLists.WriteMessage("Begin Sync", LOG_LEVEL.SYNC)
    End Sub

    Private Sub SynchronizationDoneHandler(ByVal sErr As String)
        RaiseEvent SyncDone()
        ' An empty or null `sErr` is logged as a successful sync.
        If Not String.IsNullOrEmpty(sErr) Then
            objUpdateLists.WriteMessage("Sync Completed with Error: " & sErr, LOG_LEVEL.ERROR)
        Else
            objUpdateLists.WriteMessage("Sync Completed", LOG_LEVEL.SYNC)
        End If

    End Sub

    Private Sub WebSocketConnectedHandler()
        RaiseEvent WebsocketConnected()
    End Sub

    Private Sub WebSocketDisconnectedHandler()
        RaiseEvent WebsocketDisconnected()
    End Sub
End Class

Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class TestRequest
    Inherits cBaseRequest

    Public Overrides Function GetRequestName() As String
        Return "finish_muster"
    End Function

    Public Overrides Function GetMessageContent() As String
        Return "muster_site_id=7"
    End Function
End Class

Public Module Helpers
    Public Function NewDir(sName As String) As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "synctests", sName & "_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' <summary>A SQLite database named by the folder's default_settings.ini, with its tables made.</summary>
    Public Function OpenDb(sDir As String) As TestSyncDB
        File.WriteAllText(sDir & "default_settings.ini", CInt(DB_TYPES.SQLITE) & ",Data Source=" & sDir & "client.db3;")
        Dim db As New TestSyncDB(sDir)
        Dim sErr As String = ""
        db.SetTablesAndLoadDBIfAvailable(sErr)
        Assert.True(db.InitializeDatabase(sErr), sErr)
        Return db
    End Function

    Public Function B64(s As String) As String
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(s))
    End Function

    Public Sub WaitFor(cond As Func(Of Boolean), sWhat As String, Optional iSeconds As Integer = 30)
        Dim sw = Stopwatch.StartNew()
        Do Until cond()
            If sw.Elapsed.TotalSeconds > iSeconds Then Throw New TimeoutException("Timed out waiting for " & sWhat)
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Public Function Scalar(db As cDb, sSQL As String) As Object
        Return db.ExecuteScalarQuery(sSQL, "", Nothing, Nothing, "")
    End Function

    ''' <summary>
    ''' Mono's Control constructor installs a WinForms context on the thread; nothing pumps it in a
    ''' test, so the test's own context is put back for the awaits that follow.
    ''' </summary>
    Public Function MakeForms(Of T)(fn As Func(Of T)) As T
        Dim ctx = Threading.SynchronizationContext.Current
        Try
            Return fn()
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(ctx)
        End Try
    End Function

    ''' <summary>Stops a sync thread and its reader stream as the class itself does on exit.</summary>
    Public Sub CloseSync(sync As cServerSync)
        If sync IsNot Nothing Then GetType(cServerSync).GetMethod("Close", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(sync, Nothing)
    End Sub
End Module

''' <summary>The sync server stand-in on a free loopback port, over a data folder written here.</summary>
Public Class StandIn
    Implements IDisposable
    Public ReadOnly Dir As String = NewDir("server")
    Public ReadOnly Port As Integer
    Private ReadOnly m_proc As Process

    Public Sub New()
        File.WriteAllText(Dir & "logins.csv", "badge_no,pass" & vbCrLf & "admin,secret" & vbCrLf)
        ' No websocket_port: the client takes the server's port and HTTPS flag for the reader stream.
        WriteList("reader_profiles", "id,name,json_settings", "1,Default," & B64("{""websocket_ssl"":true}"))
        ' By the CSV rules: 0x2C is a comma, polygon_json is Base64, and the short last row is skipped.
        ' Users out of id order: user 7's picture must still reach user 7.
        WriteList("users", "id,first_name,last_name,picture", "9,Bo,Ray,", "7,Ann,Lee,users_pictures/7.png")
        Directory.CreateDirectory(Dir & "users_pictures")
        File.WriteAllBytes(Dir & "users_pictures/7.png", {1, 2, 3})
        WriteList("zones", "id,name,polygon_json,map_id,deleted_at", "1,Gate0x2C North," & B64("[[1,2]]") & ",4,", "2,Yard,,4,", "3,Dock,,4,", "9,short row")
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim sDll As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "SyncServer", "bin", "Debug", "net10.0", "SyncServer.dll")
        m_proc = Process.Start(New ProcessStartInfo("dotnet", $"""{sDll}"" --urls http://127.0.0.1:{Port} --data ""{Dir}"" --Logging:LogLevel:Default=Warning") With {.UseShellExecute = False})
        WaitFor(Function()
                    Try
                        Using c As New TcpClient("127.0.0.1", Port)
                            Return True
                        End Using
                    Catch ex As SocketException
                        Return m_proc.HasExited
                    End Try
                End Function, "the stand-in to listen")
        Assert.False(m_proc.HasExited, "the stand-in exited")
    End Sub

    ''' <summary>Writes a list file, its version (last write time) at least a second after the one it replaces.</summary>
    Public Sub WriteList(sList As String, ParamArray asLines As String())
        Dim sFile As String = Dir & sList & ".csv"
        Dim dtOld As Date = If(File.Exists(sFile), File.GetLastWriteTimeUtc(sFile), Date.MinValue)
        File.WriteAllText(sFile, String.Join(vbCrLf, asLines) & vbCrLf)
        If dtOld <> Date.MinValue Then File.SetLastWriteTimeUtc(sFile, dtOld.AddSeconds(2))
    End Sub

    Public Function Version(sList As String) As String
        Return File.GetLastWriteTimeUtc(Dir & sList & ".csv").ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_proc.HasExited Then m_proc.Kill()
        m_proc.WaitForExit()
        Directory.Delete(Dir, True)
    End Sub
End Class

''' <summary>A host program's client: its database, settings and cDatabaseSync, with the events it saw.</summary>
Public Class Client
    Implements IDisposable
    Public ReadOnly Dir As String = NewDir("client")
    Public ReadOnly Db As TestSyncDB = OpenDb(Dir)
    Public ReadOnly Settings As New cSettings
    Public ReadOnly ReaderGuid As String = Guid.NewGuid().ToString("N")
    Public WithEvents Sync As cDatabaseSync
    Public ReadOnly Updates As New Concurrent.ConcurrentQueue(Of Tuple(Of String, List(Of Integer), List(Of Integer), List(Of Integer)))
    Public ReadOnly Messages As New Concurrent.ConcurrentQueue(Of String)
    Public ReadOnly QueueSizes As New Concurrent.ConcurrentQueue(Of Integer)
    Public Connected As Boolean
    Public CredentialRefused As Boolean
    ''' <summary>Run on the sync thread with each sync message, when set.</summary>
    Public OnMessage As Action(Of String)

    Public Sub New()
        Settings.InitializeSettings(Db.GetDb())
    End Sub

    ''' <summary>frmSettings' registration, with the form's fields filled as the user fills them.</summary>
    Public Async Function Register(server As StandIn, sPass As String) As Task(Of String)
        If g_HttpClient Is Nothing Then g_HttpClient = New cHTTPClient
        Dim frm As frmSettings = MakeForms(Function() New frmSettings)
        GetType(frmSettings).GetField("m_Settings", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, Settings)
        Dim c = Function(sName As String) frm.Controls.Find(sName, True)(0)
        c("txtTenant").Text = "127.0.0.1"
        c("txtPartialURL").Text = ""
        c("txtClientName").Text = "Gate 1"
        c("txtGuid").Text = ReaderGuid
        CType(c("nudPort"), NumericUpDown).Value = server.Port
        CType(c("chkUseHttps"), CheckBox).Checked = False
        Return Await frm.GetCredential("admin", sPass, "Gate 1", ReaderGuid)
    End Function

    Public Sub Start()
        Sync = MakeForms(Function() New cDatabaseSync("1.0", Db, Settings, False))
        Dim sErr As String = ""
        Assert.True(Sync.Initialize(sErr), sErr)
    End Sub

    Public Function UpdatesOf(sList As String, Optional iSkip As Integer = 0) As List(Of Tuple(Of String, List(Of Integer), List(Of Integer), List(Of Integer)))
        Return Updates.Skip(iSkip).Where(Function(u) u.Item1 = sList).ToList()
    End Function

    Private Sub Sync_ListUpdated(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstUpdated As List(Of Integer), lstRemoved As List(Of Integer)) Handles Sync.ListUpdated
        Updates.Enqueue(Tuple.Create(sList, lstInserted, lstUpdated, lstRemoved))
    End Sub

    Private Sub Sync_SyncMessage(sMsg As String) Handles Sync.SyncMessage
        Messages.Enqueue(sMsg)
        OnMessage?.Invoke(sMsg)
    End Sub

    Private Sub Sync_QueueThreadUpdated(iSize As Integer) Handles Sync.QueueThreadUpdated
        QueueSizes.Enqueue(iSize)
    End Sub

    Private Sub Sync_WebsocketConnected() Handles Sync.WebsocketConnected
        Connected = True
    End Sub

    Private Sub Sync_InvalidCredential() Handles Sync.InvalidCredential
        CredentialRefused = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Sync IsNot Nothing Then CloseSync(Sync.GetServerSync())
        Directory.Delete(Dir, True)
    End Sub
End Class

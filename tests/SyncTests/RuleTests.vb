Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Security.Cryptography

''' <summary>The rules the sync jobs rest on.</summary>
Public Class RuleTests
    Implements IDisposable
    Private ReadOnly m_sDir As String = NewDir("rules")
    ''' <summary>
    ''' Field initializers run in declaration order, so m_sDir is already set when OpenDb uses it.
    ''' </summary>
    Private ReadOnly m_db As TestSyncDB = OpenDb(m_sDir)
    Private ReadOnly m_settings As New cSettings
    Private ReadOnly m_sync As cServerSync

    Public Sub New()
        ' The credential set here is the one that AddCredential mixes into the hash checked in
        ' CredentialHashSignsTheDataWithTheCredential.
        m_settings.InitializeSettings(m_db.GetDb())
        m_settings.Credential = "secret"
        m_sync = New cServerSync(m_db.ConnectionString, m_db.ConnectionType, m_db.GetTables(True), m_db.GetTables(False))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseSync(m_sync)
        Directory.Delete(m_sDir, True)
    End Sub

    Private Function CallPrivate(sName As String, ParamArray args As Object()) As Object
        ' GetMethod returns Nothing for an unknown name, so a mistyped name fails on Invoke; after
        ' the call, Invoke copies ByRef results back into args.
        Return GetType(cServerSync).GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m_sync, args)
    End Function

    <Fact>
    Public Sub ParseURLTakesTheValueOfAnAmpersandName()
        ' The value ends at the next ampersand.
        Assert.Equal("4", ParseURL("/&reader_id=4&r=0.5", "reader_id"))
        ' The name is matched without regard to case, and "zones_count" is not taken for "zones".
        Assert.Equal("x y", ParseURL("&zones_count=3&Zones=x y", "zones"))
        ' A name that does not follow an ampersand is not found, as in this case.
        Assert.Equal("", ParseURL("zones=1&users=2", "zones"))
        Assert.Equal("", ParseURL("&users=2", "zones"))
    End Sub

    <Fact>
    Public Sub CredentialHashSignsTheDataWithTheCredential()
        Dim args As Object() = {"/all_lists", "&reader_id=1"}
        ' AddCredential changes its second argument ByRef, and reflection writes the new value
        ' back into args(1).
        CallPrivate("AddCredential", args)
        ' The expected hash is MD5 over the UTF-16 bytes of a fixed prefix, the credential and the
        ' data, and it is appended in Base64.
        Dim abHash = MD5.Create().ComputeHash(Text.Encoding.Unicode.GetBytes("_1234567890_secret&reader_id=1"))
        Assert.Equal("&reader_id=1&credential=" & Convert.ToBase64String(abHash), args(1))
    End Sub

    <Fact>
    Public Sub CheckOldVersionFindsDownloadsOlderThanTheStoredVersion()
        ' The call gives True when the second version is earlier than the first, as 10:00 on the
        ' first is earlier than 10:00 on the second.
        Assert.True(CallPrivate("CheckOldVersion", "2024-05-02 10:00:00", "2024-05-01 10:00:00"))
        Assert.False(CallPrivate("CheckOldVersion", "2024-05-01 10:00:00", "2024-05-02 10:00:00"))
        ' An empty first version never counts as newer.
        Assert.False(CallPrivate("CheckOldVersion", "", "2024-05-01 10:00:00"))
        ' Versions that are not dates are compared as text.
        Assert.True(CallPrivate("CheckOldVersion", "v2", "v1"))
    End Sub

    <Fact>
    Public Sub ReaderProfileSetsTheReaderStreamPortAndSsl()
        Dim db = m_db.GetDb()
        Dim sErr As String = ""
        m_settings.ReaderID = 1
        db.ExecuteNonQuery("INSERT INTO readers(id, name, profile_id) VALUES (1, 'Gate', 2)", sErr, Nothing, Nothing)
        ' The profile's json_settings column holds Base64-encoded JSON.
        db.ExecuteNonQuery("INSERT INTO reader_profiles(id, name, json_settings) VALUES (2, 'Default', '" & B64("{""websocket_port"":6123,""websocket_ssl"":false}") & "')", sErr, Nothing, Nothing)
        ' sErr is passed as the failure message, so a failed load shows the loader's error.
        Assert.True(LoadReaderProfileFromDB(db, m_settings, Nothing, Nothing, sErr), sErr)
        Assert.Equal(6123, m_settings.WebSocketPort)
        Assert.False(m_settings.SSLWebSocket)
    End Sub

    <Fact>
    Public Sub ReaderStreamWaitsForASlowHandshake()
        ' The server answers each handshake after 7 seconds, longer than the watchdog's 5-second period.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Task.Run(Sub()
                     Do
                         Dim c = l.AcceptTcpClient()
                         ' Each connection is served on its own task, so a reconnect is not held
                         ' up behind an earlier 7-second sleep.
                         Task.Run(Sub()
                                      Try
                                          Dim st = c.GetStream(), r As New StreamReader(st), sKey As String = ""
                                          Dim sLine As String = r.ReadLine()
                                          ' The header ends at a blank line, and at end of stream
                                          ' ReadLine returns Nothing, which also equals "" in
                                          ' Visual Basic.
                                          Do Until sLine = ""
                                              ' "Sec-WebSocket-Key:" is 18 characters long, so
                                              ' Substring(18) keeps only the key.
                                              If sLine.StartsWith("Sec-WebSocket-Key:") Then sKey = sLine.Substring(18).Trim()
                                              sLine = r.ReadLine()
                                          Loop
                                          Threading.Thread.Sleep(7000)
                                          ' The accept value is the SHA-1 of the key plus the
                                          ' fixed GUID of the WebSocket handshake, in Base64,
                                          ' which the client checks.
                                          Dim sAccept = Convert.ToBase64String(SHA1.Create().ComputeHash(Text.Encoding.ASCII.GetBytes(sKey & "258EAFA5-E914-47DA-95CA-C5AB0DC85B11")))
                                          Dim ab = Text.Encoding.ASCII.GetBytes("HTTP/1.1 101 Switching Protocols" & vbCrLf & "Upgrade: websocket" & vbCrLf & "Connection: Upgrade" & vbCrLf & "Sec-WebSocket-Accept: " & sAccept & vbCrLf & vbCrLf)
                                          st.Write(ab, 0, ab.Length)
                                      Catch ex As IOException
                                      End Try
                                  End Sub)
                     Loop
                 End Sub)
        Dim ws As New cWebSocket("127.0.0.1", "1", "g", CType(l.LocalEndpoint, IPEndPoint).Port, False)
        Try
            ' Connected must become true even though every answer takes longer than the watchdog's
            ' period.
            WaitFor(Function() ws.Connected, "the slow handshake", 25)
        Finally
            ' The watchdog and reader stream stop first, then stopping the listener makes the
            ' pending AcceptTcpClient throw, which ends the accept loop.
            ws.StopCheckerTimer()
            ws.AbortReaderStream()
            l.Stop()
        End Try
    End Sub
End Class

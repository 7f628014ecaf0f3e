Option Compare Text

Imports Ralvaria.Utilities
Imports System.Threading
Imports WebSocket4Net

''' <summary>
''' A background thread holds a websocket to /reader_stream. A timer restarts it when it is
''' disconnected or has received nothing for over a minute.
''' </summary>
Public Class cWebSocket
    'class to maintain the websocket connection to the server for the reader stream

    Private m_tRunningThread As System.Threading.Thread = Nothing

    'connection information
    Private m_sServerIP As String = ""
    Private m_iWebsocketPort As Integer = 0
    Private m_bSSLWebsocket As Boolean = True
    Private m_sGuid As String = ""
    Private m_sReaderID As String = ""

    Property sServerIP As String
        Set(value As String)
            m_sServerIP = value
        End Set
        Get
            Return m_sServerIP
        End Get
    End Property

    Property iWebsocketPort As Integer
        Set(value As Integer)
            m_iWebsocketPort = value
        End Set
        Get
            Return m_iWebsocketPort
        End Get
    End Property

    Property bSSLWebsocket As Boolean
        Set(value As Boolean)
            m_bSSLWebsocket = value
        End Set
        Get
            Return m_bSSLWebsocket
        End Get
    End Property

    Private m_bLiveStreamConnected As Boolean = False

    Private ws As WebSocket4Net.WebSocket = Nothing
    Private m_tWatchdogCheckerTimer As System.Threading.Timer = Nothing
    Private m_dtLastUpdate As DateTime = Now
    Private dtLastUpdateLock As New Object
    Private m_tsAliveTime As New TimeSpan(0, 1, 0)
    Private m_sLastMessage As String = ""

    Sub New(sServerIP As String, sReaderID As String, sGuid As String, iWebSocketPort As Integer, bUseSSLWebSocket As Boolean)
        m_sServerIP = sServerIP
        m_iWebsocketPort = iWebSocketPort
        m_bSSLWebsocket = bUseSSLWebSocket
        m_sGuid = sGuid
        m_sReaderID = sReaderID

        ' The thread is created but not started. The first watchdog tick, after 2 seconds, sees it
        ' disconnected and starts a fresh one.
        CreateReaderStreamThread()

        Dim opCallBack As TimerCallback = New TimerCallback(Sub()
                                                                CheckToRestartReaderStream()
                                                            End Sub)

        'watchdog timer - first check after 2000 then every 5000, restarts the reader stream if needed
        m_tWatchdogCheckerTimer = New Threading.Timer(opCallBack, Nothing, 2000, 5000)


    End Sub

    Private Sub CreateReaderStreamThread()
        AbortReaderStream()

        m_tRunningThread = New System.Threading.Thread(AddressOf RunWebsocketClient)
        m_tRunningThread.Name = "Websocket Client Thread"
        m_tRunningThread.IsBackground = True
    End Sub

    Private Sub CheckToRestartReaderStream()
        ' The flag skips timer ticks that arrive while a check runs. A restart sleeps 10 seconds,
        ' longer than the 5-second period.
        Static bChecking As Boolean = False

        If Not bChecking Then
            Try
                bChecking = True

                If m_bLiveStreamConnected Then
                    'check to see if the stream has "grounded"
                    'in this case we know its still alive so long as it is getting a stream of data
                    'so if are not getting data then we need to restart it

                    'if the last update time is more than X minutes then we restart the reader stream and reset everything
                    Dim dtLastUpdate As DateTime = Now

                    SyncLock dtLastUpdateLock
                        dtLastUpdate = m_dtLastUpdate
                    End SyncLock

                    ' m_tsAliveTime is one minute. Every received message resets m_dtLastUpdate.
                    If (Now - dtLastUpdate > m_tsAliveTime) Then
                        'restart the reader stream
                        AbortReaderStream()
                        Thread.Sleep(10000)
                        CreateReaderStreamThread()
                        StartReaderStream()

                        'reset the time to avoid restarting again until the stream updates it
                        SyncLock dtLastUpdateLock
                            ' The timer is reset so the next tick does not restart again before
                            ' the new stream has had a message.
                            m_dtLastUpdate = Now
                        End SyncLock
                    End If

                ElseIf ws Is Nothing OrElse ws.State <> WebSocket4Net.WebSocketState.Connecting Then
                    ' While not connected, every tick tears down and recreates the thread, but
                    ' leaves one still opening its connection.
                    CreateReaderStreamThread()
                    StartReaderStream()
                End If

            Catch ex As Exception
            Finally
                bChecking = False
            End Try

        End If

    End Sub

    Sub StopCheckerTimer()
        If Not m_tWatchdogCheckerTimer Is Nothing Then
            m_tWatchdogCheckerTimer.Change(Timeout.Infinite, Timeout.Infinite)
            m_tWatchdogCheckerTimer.Dispose()
            m_tWatchdogCheckerTimer = Nothing
        End If
    End Sub

    Event ServerVersionReceived(sVersion As String)
    Event ReaderStreamConnected()
    Event ReaderStreamDisconnected()
    Event WebsocketMessage(sMsg As String)

    Public Sub StartReaderStream()
        ' Thread.Start throws if the thread was already started, so CreateReaderStreamThread must
        ' run before each call.
        m_tRunningThread.Start()
    End Sub

    Public Sub AbortReaderStream()
        If m_bLiveStreamConnected Then
            m_bLiveStreamConnected = False
            RaiseEvent ReaderStreamDisconnected()
        End If

        Try
            If Not ws Is Nothing Then
                ' The old socket's late Closed or Error must not mark a newer stream disconnected.
                RemoveHandler ws.Closed, AddressOf WebsocketConnectionClosed
                RemoveHandler ws.Error, AddressOf WebsocketConnectionError
                ws.Close()
                ws.Dispose()
            End If

        Catch ex As Exception
            ws = Nothing
        End Try

        If Not m_tRunningThread Is Nothing Then
            Try
                ' On .NET Framework, Abort raises ThreadAbortException inside the sleep loop. Any
                ' failure here is ignored.
                m_tRunningThread.Abort()

            Catch ex As Exception

            End Try

            m_tRunningThread = Nothing

        End If


    End Sub

    ReadOnly Property Connected
        Get
            Return m_bLiveStreamConnected
        End Get

    End Property

    Sub WebSocketClientMessage(sender As Object, e As MessageReceivedEventArgs)
        Dim sMsg As String = e.Message

        'just parse the information here to get the one we just opened
        Dim sServerVersion As String = ParseURL(sMsg, "versions_hash")

        If Not String.IsNullOrEmpty(sServerVersion) Then
            RaiseEvent ServerVersionReceived(sServerVersion)
        End If

        SyncLock dtLastUpdateLock
            m_dtLastUpdate = Now
        End SyncLock


        ' This sleep blocks the thread delivering messages for 5 seconds before the next one is
        ' handled.
        If sMsg.ToLower.Contains("invalid guid") Then
            System.Threading.Thread.Sleep(5000)
        End If

    End Sub

    Sub WebsocketConnectionClosed(sender As Object, e As EventArgs)
        m_bLiveStreamConnected = False

        RaiseEvent ReaderStreamDisconnected()
    End Sub

    Sub WebsocketConnectionError(sender As Object, e As EventArgs)
        'seems if we get an error inthe connection then it counts as closed?
        m_bLiveStreamConnected = False

        RaiseEvent ReaderStreamDisconnected()

    End Sub

    Sub WebsocketConnectionOpened(sender As Object, e As EventArgs)
        SyncLock dtLastUpdateLock
            m_dtLastUpdate = Now
        End SyncLock
        m_bLiveStreamConnected = True

        RaiseEvent ReaderStreamConnected()
    End Sub

    Private Sub RunWebsocketClient()
        'set up connection string

        'live URL
        Dim sLogURL As String = "ws://"
        If m_bSSLWebsocket Then sLogURL = "wss://"
        sLogURL &= m_sServerIP & ":" & m_iWebsocketPort & "/reader_stream?guid=" & m_sGuid

        RaiseEvent WebsocketMessage("Attempting to connect to Websocket: " & sLogURL)

        ws = New WebSocket4Net.WebSocket(sLogURL, "", WebSocket4Net.WebSocketVersion.Rfc6455)

        ws.Security.AllowUnstrustedCertificate = False

        AddHandler ws.MessageReceived, AddressOf WebSocketClientMessage
        AddHandler ws.Closed, AddressOf WebsocketConnectionClosed
        AddHandler ws.Error, AddressOf WebsocketConnectionError
        AddHandler ws.Opened, AddressOf WebsocketConnectionOpened

        ' Certificate checks stay strict, and only TLS 1.2 is offered.
        ws.Security.AllowCertificateChainErrors = False
        ws.Security.EnabledSslProtocols = System.Security.Authentication.SslProtocols.Tls12
        ws.Security.AllowNameMismatchCertificate = False
        ws.EnableAutoSendPing = True
        ws.NoDelay = True

        ws.Open()

        ' The loop only keeps the thread alive until it is aborted. Connection state comes from
        ' the event handlers.
        While True
            If (Not m_bLiveStreamConnected) Then

            End If

            Threading.Thread.Sleep(500)

        End While

    End Sub

    ''' <summary>
    ''' This returns the value after "&amp;name=" up to the next "&amp;" or the end. A pair without
    ''' a leading "&amp;" is not found. Option Compare Text makes the match case-insensitive. For
    ''' example, "a=1&amp;versions_hash=xyz&amp;b=2" gives "xyz".
    ''' </summary>
    Private Function ParseURL(sURL As String, sSection As String) As String
        Dim sRet As String = ""
        Dim iChars As Integer = 0
        Dim iCharsEnd As Integer = 0

        iChars = InStr(sURL, "&" & sSection & "=")
        If iChars > 0 Then
            ' This skips "&", the name and "=". In the example above, "&" is at 4 and the name is
            ' 13 long, so the value starts at 19.
            iChars = iChars + Len(sSection) + 2
            iCharsEnd = InStr(iChars, sURL, "&")
            If iCharsEnd <= 0 Then iCharsEnd = Len(sURL) + 1
            sRet = Mid(sURL, iChars, iCharsEnd - iChars)
        End If

        Return sRet
    End Function

End Class

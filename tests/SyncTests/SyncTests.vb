''' <summary>The client's jobs against the stand-in, each with its own server and database.</summary>
Public Class SyncTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit creates a new instance for each test, so no server or database is shared between
    ''' tests.
    ''' </summary>
    Private ReadOnly m_server As New StandIn
    Private ReadOnly m_client As New Client

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The client is disposed before the server it talks to.
        m_client.Dispose()
        m_server.Dispose()
    End Sub

    ''' <summary>
    ''' Start comes only after registration has stored a credential and reader id.
    ''' </summary>
    Private Async Function RegisterAndStart() As Task
        Assert.Contains("success", Await m_client.Register(m_server, "secret"))
        m_client.Start()
    End Function

    Private Function Zones() As Dictionary(Of Integer, DataRow)
        ' The rows are keyed by id, and ToDictionary throws if two rows share an id.
        Return m_client.Db.GetDb().GetDataTableBySQL("SELECT * FROM zones").Rows.Cast(Of DataRow).ToDictionary(Function(r) CInt(r("id")))
    End Function

    <Fact>
    Public Async Function RegistrationStoresCredentialAndReaderId() As Task
        ' A failed login leaves the credential and reader id unset.
        Assert.Contains("login failed", Await m_client.Register(m_server, "wrong"))
        Assert.Equal("", m_client.Settings.Credential)
        Assert.Equal(0, m_client.Settings.ReaderID)

        Assert.Contains("success", Await m_client.Register(m_server, "secret"))
        ' The server keeps each reader's credential as "readerId,credential".
        Assert.Equal("1," & m_client.Settings.Credential, File.ReadAllText(m_server.Dir & "credentials.txt").Trim())
        Assert.Equal(1, m_client.Settings.ReaderID)
        Assert.Equal("127.0.0.1", m_client.Settings.ServerAddress)
        Assert.Equal(m_server.Port, m_client.Settings.ServerPort)
        Assert.False(m_client.Settings.UseHttps)
        Assert.Equal(m_client.ReaderGuid, m_client.Settings.ReaderGuid)

        ' The form's values reach the server as typed, whatever characters they hold.
        File.AppendAllText(m_server.Dir & "logins.csv", "admin,p&ss=1+2" & vbCrLf)
        ' "&", "=" and "+" must be encoded, or the form fields would split or change.
        Assert.Contains("success", Await m_client.Register(m_server, "p&ss=1+2"))
    End Function

    <Fact>
    Public Async Function FirstPassFillsListsByTheCsvRulesAndNextPassAppliesOnlyTheChange() As Task
        Await RegisterAndStart()
        ' The first pass is over once zones, readers and reader_profiles have each reported an
        ' update.
        WaitFor(Function() {"zones", "readers", "reader_profiles"}.All(Function(s) m_client.UpdatesOf(s).Any()), "the first pass")
        Dim first = m_client.UpdatesOf("zones").Single()
        ' Item2 holds all three zone ids from the first download.
        Assert.Equal({1, 2, 3}, first.Item2)
        Assert.Equal(m_server.Version("zones"), GetTableVersion("zones", m_client.Db.GetDb()))
        Assert.Equal(m_server.Version("readers"), GetTableVersion("readers", m_client.Db.GetDb()))
        Assert.Equal("Gate 1", Scalar(m_client.Db.GetDb(), "SELECT name FROM readers WHERE id = 1"))
        Dim z = Zones()
        Assert.Equal({1, 2, 3}, z.Keys.OrderBy(Function(i) i))
        ' A quoted CSV field keeps its comma.
        Assert.Equal("Gate, North", z(1)("name"))
        Assert.Equal("[[1,2]]", z(1)("polygon_json"))
        Assert.Equal({1, 2, 3}, CType(Scalar(m_client.Db.GetDb(), "SELECT picture FROM users_pictures WHERE user_id = 7"), Byte()))

        ' Updates seen so far are counted, so the second pass can be checked on its own.
        Dim iSeen As Integer = m_client.Updates.Count
        ' The new zones list leaves out row 1, renames row 2 and sets deleted_at on row 3.
        m_server.WriteList("zones", "id,name,polygon_json,map_id,deleted_at", "2,Yard East,,4,", "3,Dock,,4,2024-05-01 10:00:00")
        m_client.Sync.SyncNow()
        WaitFor(Function() m_client.UpdatesOf("zones", iSeen).Any(), "the second pass")
        Dim second = m_client.UpdatesOf("zones", iSeen).Single()
        ' Item3 holds only row 2 and Item4 only row 3, while row 1 is reported in neither.
        Assert.Equal({2}, second.Item3)
        Assert.Equal({3}, second.Item4)
        ' The other lists kept their versions, so they are not downloaded again.
        Assert.Empty(m_client.Updates.Skip(iSeen).Where(Function(u) u.Item1 <> "zones"))
        z = Zones()
        ' Row 3 is removed because deleted_at is set, but row 1 stays although the new list leaves
        ' it out.
        Assert.Equal({1, 2}, z.Keys.OrderBy(Function(i) i))
        Assert.Equal("Gate, North", z(1)("name"))
        Assert.Equal("Yard East", z(2)("name"))
        Assert.Equal(m_server.Version("zones"), GetTableVersion("zones", m_client.Db.GetDb()))
    End Function

    <Fact>
    Public Async Function EnqueuedRequestIsPostedAndLeavesQueueEmpty() As Task
        Await RegisterAndStart()
        Dim sErr As String = ""
        Assert.True(m_client.Sync.EnqueueRequest(m_client.Db.GetDb(), New TestRequest, Nothing, Nothing, sErr, Date.UtcNow), sErr)
        Dim sActivities As String = m_server.Dir & "activities.txt"
        ' The post is complete only when the server has logged the activity and the local queue is
        ' empty.
        WaitFor(Function() File.Exists(sActivities) AndAlso CInt(Scalar(m_client.Db.GetDb(), "SELECT COUNT(*) FROM activity_queue")) = 0, "the post")
        Dim sLine As String = File.ReadAllLines(sActivities).Single()
        Assert.StartsWith("&request=finish_muster&reader_id=1&timestamp=", sLine)
        Assert.EndsWith("&message_content=muster_site_id=7", sLine)
        ' The reported queue sizes must show the request being queued (1) and then drained (0).
        WaitFor(Function() m_client.QueueSizes.LastOrDefault() = 0 AndAlso m_client.QueueSizes.Contains(1), "the queue size")
    End Function

    <Fact>
    Public Async Function RefusedCredentialRaisesInvalidCredential() As Task
        Assert.Contains("success", Await m_client.Register(m_server, "secret"))
        ' The server now refuses the credential stored by the registration just made.
        File.WriteAllText(m_server.Dir & "credentials.txt", "1,REVOKED" & vbCrLf)
        m_client.Start()
        WaitFor(Function() m_client.CredentialRefused, "InvalidCredential")
        ' On refusal the client clears its credential and applies no list.
        Assert.Equal("", m_client.Settings.Credential)
        Assert.Empty(m_client.Updates)
    End Function

    <Fact>
    Public Async Function ARegistrationMadeWhileSyncingIsUsedByTheNextPass() As Task
        Await RegisterAndStart()
        WaitFor(Function() m_client.UpdatesOf("zones").Any(), "the first pass")
        ' Registering again (as after a reset) gives a new credential and revokes the old one.
        Assert.Contains("success", Await m_client.Register(m_server, "secret"))
        Dim iSeen As Integer = m_client.Updates.Count
        m_server.WriteList("zones", "id,name,polygon_json,map_id,deleted_at", "2,Yard East,,4,")
        m_client.Sync.SyncNow()
        ' Waiting on either outcome makes a refusal fail the test at once instead of after the
        ' wait limit.
        WaitFor(Function() m_client.UpdatesOf("zones", iSeen).Any() OrElse m_client.CredentialRefused, "the next pass")
        Assert.False(m_client.CredentialRefused)
        Assert.NotEqual("", m_client.Settings.Credential)
    End Function

    <Fact>
    Public Async Function ActivitiesRefusedForTheCredentialStayQueued() As Task
        Await RegisterAndStart()
        WaitFor(Function() m_client.UpdatesOf("zones").Any(), "the first pass")
        ' In the next pass, once the lists are in, a request is queued and the credential revoked.
        m_client.OnMessage = Sub(sMsg)
                                 ' The hook acts on the first "Extracting All Files" message of
                                 ' the pass, once the lists have been downloaded.
                                 If Not sMsg.StartsWith("Extracting All Files") Then Return
                                 ' The hook clears itself, so the request is queued and the
                                 ' credential revoked only once.
                                 m_client.OnMessage = Nothing
                                 m_client.Sync.EnqueueRequest(m_client.Db.GetDb(), New TestRequest, Nothing, Nothing, "", Date.UtcNow)
                                 File.WriteAllText(m_server.Dir & "credentials.txt", "1,REVOKED" & vbCrLf)
                             End Sub
        m_client.Sync.SyncNow()
        WaitFor(Function() m_client.CredentialRefused, "InvalidCredential")
        ' The refused post leaves the request in the queue.
        Assert.Equal(1, CInt(Scalar(m_client.Db.GetDb(), "SELECT COUNT(*) FROM activity_queue")))
    End Function

    <Fact>
    Public Async Function ChangedListIsFollowedThroughTheReaderStream() As Task
        Await RegisterAndStart()
        ' The reader stream must be connected and the first pass finished before the list changes.
        WaitFor(Function() m_client.Connected AndAlso m_client.UpdatesOf("zones").Any(), "the reader stream")
        Dim iSeen As Integer = m_client.Updates.Count
        Dim iMessages As Integer = m_client.Messages.Count
        ' No SyncNow follows, so only a message on the reader stream can start the next pass.
        m_server.WriteList("zones", "id,name,polygon_json,map_id,deleted_at", "1,Gate,,4,")
        WaitFor(Function() m_client.Messages.Skip(iMessages).Any(Function(m) m.StartsWith("New Hash Received")), "the new versions hash")
        WaitFor(Function() m_client.UpdatesOf("zones", iSeen).Any(), "the pass the new versions hash starts")
        Assert.Equal("Gate", Zones()(1)("name"))
    End Function
End Class

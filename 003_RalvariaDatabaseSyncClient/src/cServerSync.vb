Imports System.IO
Imports System.Threading
Imports System.Data.Common
Imports Ionic.Zip
Imports Newtonsoft.Json
Imports Ralvaria.Forms
Imports Ralvaria.Utilities
''' <summary>
''' Keeps a local database in step with a sync server on a background thread, and uploads locally
''' queued activity records to that server. The constructor loads the server, reader and credential
''' settings, then starts TCPIPThread. That thread polls every 100 ms and runs a pass when SyncNow,
''' a changed websocket hash, a non-empty queue or the 120-second timer asks for one. A pass
''' downloads a zip through SynchronizeLists, extracts it, reads headers.txt, and calls UpdateList
''' for each sync table; UpdateList loads that table's CSV inside one transaction using cached
''' generic insert and update commands. After the lists, queued activity_queue rows are posted in
''' batches and deleted once the server replies with success. Caller threads and the worker share
''' the flags m_bStartUpdatingLists and m_bListsAreUpdating, while oQueueLock guards the cached
''' queue count.
''' </summary>
Public Class cServerSync
    ''' <summary>
    ''' Raised when a server reply contains "invalid credential", either from the activities post or
    ''' from the first bytes of a downloaded sync file.
    ''' </summary>
    Public Event InvalidCredential()
    Public Event SyncMessage(ByVal sMsg As String, ByVal l As modDatabaseSync.LOG_LEVEL)
    Public Event QueueSizeChanged(ByVal iSize As Integer)
    ''' <summary>
    ''' Carries the table name, the number of rows changed and the ids that were inserted, updated
    ''' and deleted; it is raised only after that table's transaction has been committed.
    ''' </summary>
    Public Event ListUpdated(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstUpdated As List(Of Integer), lstRemoved As List(Of Integer))
    Public Event SynchronizationStart()
    ''' <summary>
    ''' The text passed here is the error message on failure, or after a normal pass the
    ''' remaining-records summary built from the header file, which may be empty.
    ''' </summary>
    Public Event SynchronizationDone(sErr As String)

    Public Event WebsocketConnected()
    Public Event WebSocketDisconnected()

    Public bMainThreadRunning As Boolean
    Dim ServerThread As Thread
    Private objWebSocket As cWebSocket = Nothing

    Private m_bUseHttps As Boolean
    Private m_sServerAddress As String
    Private m_iServerPort As Integer
    Private m_sGUID As String
    Private m_sCredential As String
    Private m_iReaderID As Integer
    ''' <summary>
    ''' Loop condition of TCPIPThread, and it is cleared only once m_bExiting has ended the loop;
    ''' Close waits on it for up to five seconds before aborting the thread.
    ''' </summary>
    Private m_bThreadActive As Boolean = True
    Private m_bExiting As Boolean = False
    ''' <summary>
    ''' Starts at Date.MinValue, so the first timing check in UpdateNowOrOnTiming already counts as
    ''' overdue.
    ''' </summary>
    Private m_dtLastRun As Date
    ''' <summary>
    ''' Upper bound in seconds between list passes when nothing else triggers one.
    ''' </summary>
    Private Const SECONDS_TO_FORCE_SYNC = 120
    Private m_bLastUpdateListsResult As Boolean = False
    ''' <summary>
    ''' Request flag set by SyncNow, by a new websocket hash and at thread start; TCPIPThread clears
    ''' it after each pass.
    ''' </summary>
    Private m_bStartUpdatingLists As Boolean = False
    ''' <summary>
    ''' True while a pass is running; clearing it from another thread cancels the pass between
    ''' tables and between CSV rows.
    ''' </summary>
    Private m_bListsAreUpdating As Boolean = False
    Private Const HTTP_DEFAULT_TIMEOUT As Integer = 60
    ''' <summary>
    ''' Guards m_iQueueSize, which is written both by EnqueueRequest on caller threads and by
    ''' GetQueuedRecordCount on the worker.
    ''' </summary>
    Private oQueueLock = New Object
    Private m_iQueueSize As Integer = 0
    Private m_db As cDb = Nothing
    Private m_settings As cSettings = Nothing
    Private m_lTablesUsed As List(Of GenericTable) = Nothing
    Private m_lTablesNotUsed As List(Of GenericTable) = Nothing

    ''' <summary>
    ''' Both fields start False, so every early return from UpdateLists reports a failed pass with
    ''' no further data to fetch.
    ''' </summary>
    Private Class resultAndMoreData
        Public bMoreData As Boolean = False
        Public bResult As Boolean = False
    End Class

    ''' <summary>
    ''' Holds the parameter names with their DbTypes and the SQL text for one table, so the schema
    ''' is read only once per table and command.
    ''' </summary>
    Private Class clsParamsAndSQL
        Public lParams As List(Of KeyValuePair(Of String, DbType)) = New List(Of KeyValuePair(Of String, DbType))
        Public sCommandText As String = ""
    End Class

    Public Const TRANSACTION_SIZE As Integer = 1000
    ''' <summary>
    ''' Keyed by table name; an entry is added only when the built SQL text is non-empty, so a
    ''' failed build is tried again on the next row.
    ''' </summary>
    Public htUpdateCommands As Hashtable = New Hashtable
    Public htInsertCommands As Hashtable = New Hashtable
    ''' <summary>
    ''' CSV values in these columns hold Base64 of UTF-8 text and are decoded back to strings before
    ''' they are stored.
    ''' </summary>
    Private asBase64Fields As String() = {"reference_points", "google_map_json", "polygon_json", "query_sql"}
    Public alBase64Fields As ArrayList = New ArrayList(asBase64Fields)

    ''' <summary>
    ''' Reads the cached count under the queue lock; the value is only as fresh as the last enqueue
    ''' or database recount.
    ''' </summary>
    Public ReadOnly Property QueuedRecordCount As Integer
        Get
            SyncLock oQueueLock
                Return m_iQueueSize
            End SyncLock
        End Get
    End Property

    Public Property ServerAddress As String
        Get
            Return m_sServerAddress
        End Get
        Set(value As String)
            m_sServerAddress = value
        End Set
    End Property

    Public Property ServerPort As Integer
        Get
            Return m_iServerPort
        End Get
        Set(value As Integer)
            m_iServerPort = value
        End Set
    End Property

    ''' <summary>
    ''' All settings are loaded before the worker thread starts, so TCPIPThread sees a complete
    ''' configuration; the thread is a background thread and does not keep the process alive.
    ''' </summary>
    Public Sub New(ByVal sConn As String, ByVal iConnType As Integer, lTables As List(Of GenericTable), lTablesNotUsed As List(Of GenericTable))
        m_db = New cDb(sConn, cDb.GetDbConnNameType(iConnType))
        m_settings = New cSettings
        m_settings.InitializeSettings(sConn, iConnType)
        m_sServerAddress = m_settings.ServerAddress
        m_iServerPort = m_settings.ServerPort
        m_bUseHttps = m_settings.UseHttps

        m_sGUID = m_settings.ReaderGuid
        m_sCredential = m_settings.Credential
        m_iReaderID = m_settings.ReaderID
        m_lTablesUsed = lTables
        m_lTablesNotUsed = lTablesNotUsed

        ServerThread = New Thread(AddressOf TCPIPThread)
        ServerThread.Name = "Server Thread"
        ServerThread.IsBackground = True
        ServerThread.Priority = ThreadPriority.Normal
        ServerThread.Start()
    End Sub

    ''' <summary>
    ''' Does nothing unless the settings hold a positive websocket port. The first call creates the
    ''' websocket object and wires its events; removing each handler before adding it keeps each one
    ''' subscribed once. Later calls copy the current address, port and SSL flag into the existing
    ''' object and abort its current stream.
    ''' </summary>
    Public Sub RefreshReaderStream()
        If Not m_settings.WebSocketPort > 0 Then
            Return
        End If

        If objWebSocket Is Nothing Then
            objWebSocket = New cWebSocket(m_sServerAddress, m_iReaderID, m_sGUID, m_settings.WebSocketPort, m_settings.SSLWebSocket)
            RemoveHandler objWebSocket.ServerVersionReceived, AddressOf DoServerVersionReceived
            AddHandler objWebSocket.ServerVersionReceived, AddressOf DoServerVersionReceived
            RemoveHandler objWebSocket.ReaderStreamConnected, AddressOf WebSocketConnectedHandler
            AddHandler objWebSocket.ReaderStreamConnected, AddressOf WebSocketConnectedHandler
            RemoveHandler objWebSocket.ReaderStreamDisconnected, AddressOf WebsocketDisconnectedHandler
            AddHandler objWebSocket.ReaderStreamDisconnected, AddressOf WebsocketDisconnectedHandler
        Else
            objWebSocket.sServerIP = m_sServerAddress
            objWebSocket.iWebsocketPort = m_settings.WebSocketPort
            objWebSocket.bSSLWebsocket = m_settings.SSLWebSocket
            objWebSocket.AbortReaderStream()
        End If
    End Sub

    ''' <summary>
    ''' False when no websocket object exists, for example when the port setting is not positive.
    ''' </summary>
    Public Function GetReaderStreamStatus() As Boolean
        If objWebSocket IsNot Nothing Then
            Return objWebSocket.Connected
        Else
            Return False
        End If
    End Function
    Public Sub WebSocketConnectedHandler()
        RaiseEvent WebsocketConnected()
    End Sub

    Public Sub WebsocketDisconnectedHandler()
        RaiseEvent WebSocketDisconnected()
    End Sub

    ''' <summary>
    ''' Only raises the request flag; the worker sees it within its 100 ms poll. A call made while a
    ''' pass runs is cleared when that pass ends.
    ''' </summary>
    Public Sub SyncNow()
        m_bStartUpdatingLists = True
    End Sub

    ''' <summary>
    ''' Clearing m_bListsAreUpdating stops the repeat loop in TCPIPThread and makes UpdateList
    ''' return False at once. UpdateDatabaseFromCSVFile receives the field by reference and stops
    ''' after the current row, leaving that table's transaction uncommitted.
    ''' </summary>
    Public Sub CancelUpdatingLists()
        m_bListsAreUpdating = False
        m_bStartUpdatingLists = False
    End Sub

    ''' <summary>
    ''' Sets the exit flag, stops the websocket, then spins for up to 5000 ms waiting for the worker
    ''' to clear m_bThreadActive before aborting it.
    ''' </summary>
    Private Sub Close()
        m_bExiting = True
        StopReaderStream()
        Dim timerClose As New HiResTimer
        Do While m_bThreadActive And timerClose.ElapsedMilliseconds <= 5000
        Loop
        ServerThread.Abort()
    End Sub

    Private Sub StopReaderStream()
        If Not (objWebSocket Is Nothing) Then
            objWebSocket.StopCheckerTimer()
            objWebSocket.AbortReaderStream()
            objWebSocket = Nothing
        End If

    End Sub
    ''' <summary>
    ''' The static hash survives between calls. Only a non-empty trimmed value that differs from the
    ''' last one requests a pass, so the first hash received always does. The new hash is recorded
    ''' even while lists are updating, so a change that arrives mid-pass does not trigger a later
    ''' pass.
    ''' </summary>
    Private Sub DoServerVersionReceived(sMessageIn As String)
        Static sOldHash As String = ""
        If Not String.IsNullOrEmpty(sMessageIn) Then
            sMessageIn = sMessageIn.Trim
            If sOldHash <> sMessageIn Then
                sOldHash = sMessageIn
                RaiseEvent SyncMessage("New Hash Received- Start Updating Lists", LOG_LEVEL.WEBSOCKET)
                If Not m_bListsAreUpdating Then
                    m_bStartUpdatingLists = True
                End If
            End If
        End If
    End Sub

    Function BuildBaseURL() As String
        If m_bUseHttps Then
            Return String.Format("https://{0}:{1}", m_sServerAddress, m_iServerPort)
        Else
            Return String.Format("http://{0}:{1}", m_sServerAddress, m_iServerPort)
        End If
    End Function

    ''' <summary>
    ''' Any one of three triggers starts a pass: an explicit request, a non-empty queue, or more
    ''' than 120 seconds since the last pass. For example, a last run 121 seconds ago returns True
    ''' even with nothing queued.
    ''' </summary>
    Private Function UpdateNowOrOnTiming() As Boolean
        If m_bStartUpdatingLists Then
            Return True
        ElseIf m_iQueueSize > 0 Then
            Return True
        ElseIf (Now - m_dtLastRun > TimeSpan.FromSeconds(SECONDS_TO_FORCE_SYNC)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The url argument is not used. The appended credential value is GenerateHash of a fixed
    ''' prefix, the stored credential and sData as it stood before the append, so sData must be
    ''' complete before this call.
    ''' </summary>
    Private Sub AddCredential(url As String, ByRef sData As String)
        Dim sCommand As String = "_1234567890_" & m_sCredential & sData
        Dim sHash As String = GenerateHash(sCommand)
        sData &= "&credential=" & sHash

    End Sub

    ''' <summary>
    ''' Looks up the list name plus "_count" in the header; a missing, empty or "0" value means the
    ''' server sent no rows for that list.
    ''' </summary>
    Private Function CheckCountEmpty(sList As String, sVersionsHeader As String) As Boolean
        Dim sReturnCount As String = ParseURL(sVersionsHeader, sList & "_count")
        If sReturnCount.Trim = "0" OrElse String.IsNullOrEmpty(sReturnCount) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the downloaded version is older than the stored one. An empty stored
    ''' version counts as 1970-01-01, so any parsable download counts as newer. If either value
    ''' fails to parse as a date, the two strings are compared directly instead.
    ''' </summary>
    Private Function CheckOldVersion(sCurrent As String, sDownloaded As String) As Boolean
        'This code removes the possibility of the lists getting reloaded after the original restore date due to time changes.

        Try
            Dim dtDownload As Date = Date.Parse(sDownloaded)
            Dim dtCurrent As Date = New Date(1970, 1, 1)
            If sCurrent <> "" Then
                dtCurrent = Date.Parse(sCurrent)
            End If

            Return DateTime.Compare(dtDownload, dtCurrent) < 0

        Catch ex As Exception
            Return sDownloaded < sCurrent
        End Try
    End Function

    ''' <summary>
    ''' Writes one activity_queue row, stamped with the current UTC time and this instance's reader
    ''' id. The in-memory count is raised under the lock only after the insert succeeds, and
    ''' QueueSizeChanged is raised outside the lock.
    ''' </summary>
    Public Function EnqueueRequest(ByVal db As cDb, ByVal request As cBaseRequest, ByVal reader_id As Integer, Optional ByVal conn As Common.DbConnection = Nothing, Optional ByVal trans As Common.DbTransaction = Nothing, Optional ByRef sErr As String = "", Optional dtTimestamp As DateTime = Nothing) As Boolean
        Dim lColumns = New List(Of String)
        Dim lValues = New List(Of Object)

        lColumns.Add("request")
        lValues.Add(request.GetRequestName)

        lColumns.Add("reader_id")
        lValues.Add(m_iReaderID)

        lColumns.Add("timestamp")
        lValues.Add(cDb.UtcNowForDBInsert)

        lColumns.Add("message_content")
        lValues.Add(request.GetMessageContent)

        Dim bResult As Boolean = db.InsertRecord(lColumns, lValues, "activity_queue", -1, conn, trans, sErr, False, -1)
        If bResult = False Then
            RaiseEvent SyncMessage("Failed to insert record into Activity Queue: " & sErr, LOG_LEVEL.ERROR)
            Return False
        End If

        Dim iSize = 0
        SyncLock oQueueLock
            m_iQueueSize += 1
            iSize = m_iQueueSize
        End SyncLock


        RaiseEvent QueueSizeChanged(iSize)


        Return bResult
    End Function

    ''' <summary>
    ''' Resets the cached count from the table itself; any exception leaves the count at 0, and that
    ''' 0 is published.
    ''' </summary>
    Public Sub GetQueuedRecordCount()
        Dim iSize As Integer = 0
        Try

            iSize = m_db.ExecuteScalarQuery("Select Count(*) from activity_queue", "", Nothing, Nothing, "")
        Catch ex As Exception

        End Try
        SyncLock oQueueLock
            m_iQueueSize = iSize
        End SyncLock
        RaiseEvent QueueSizeChanged(iSize)

    End Sub

    ''' <summary>
    ''' Reads queued rows oldest first and writes each one as form fields followed by a newline. It
    ''' stops after 100 rows or once the text passes 500000 characters, unless bLimitTo500K is
    ''' False. The ids go into sIDs so that only the rows sent are deleted later; sIDs is appended
    ''' to, so the caller passes it empty.
    ''' </summary>
    Private Function BuildPostData(ByRef sIDs As String, Optional bLimitTo500K As Boolean = True) As String
        Dim sbPostData As New Text.StringBuilder
        Dim reader As Common.DbDataReader = Nothing
        Dim command As Common.DbCommand = Nothing
        Dim adapter As Common.DbDataAdapter = Nothing
        Dim oConn As Common.DbConnection = Nothing
        Dim sSQL As String = "SELECT * FROM activity_queue ORDER BY ID ASC "
        Try

            oConn = m_db.CreateDbConnection("")
            oConn.Open()
            command = m_db.NewDbCommand(sSQL, oConn)
            reader = command.ExecuteReader
            Dim iCount As Integer = 0
            While reader.Read
                Dim tsTimestamp As Date = NullToDate(reader("timestamp"))
                sbPostData.Append("&request=")
                sbPostData.Append(reader("request"))
                sbPostData.Append("&reader_id=")
                sbPostData.Append(reader("reader_id"))
                sbPostData.Append("&timestamp=")
                sbPostData.Append(tsTimestamp.ToString("yyyy-MM-dd HH:mm:ss"))
                sbPostData.Append("&message_content=")
                sbPostData.Append(reader("message_content"))
                sbPostData.Append(vbNewLine)

                'Build a concatenated list of record ids
                sIDs = sIDs & reader("id") & ","
                iCount += 1
                ' The limit is checked after a row has been appended, so a batch can exceed 500000
                ' characters by one row.
                If bLimitTo500K AndAlso (sbPostData.Length > 500000 Or iCount >= 100) Then
                    Exit While
                End If
            End While

        Catch ex As Exception
            ' Wrapping the error lets TCPIPThread log it and skip the upload without the reader or
            ' connection leaking, because Finally still runs.
            Throw New Exception("Error accessing database: " & ex.Message, ex)
        Finally
            If adapter IsNot Nothing Then
                adapter.Dispose()
            End If
            If command IsNot Nothing Then
                command.Dispose()
            End If
            If reader IsNot Nothing Then
                reader.Close()
            End If
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try
        sIDs = sIDs.TrimEnd(",")
        Return sbPostData.ToString
    End Function

    ''' <summary>
    ''' An empty id list deletes every queued row. The count is then recounted from the database, so
    ''' rows queued during the post are still counted.
    ''' </summary>
    Private Sub RemoveSentItemsFromQueue(Optional ByVal sIDs As String = "")
        Dim sSQL As String
        sSQL = "DELETE FROM activity_queue"
        If sIDs <> "" Then
            sSQL &= " WHERE id IN (" & sIDs & ")"
        End If
        m_db.ExecuteNonQuery(sSQL, "", Nothing, Nothing)
        GetQueuedRecordCount()
    End Sub

    ''' <summary>
    ''' The result starts with "/&amp;", as the download path expects, and the sURLIn argument is
    ''' not used. The GUID is added only when no reader id has been assigned (-1). The Rnd value
    ''' makes each request string differ, and GetAllVersions appends the local table versions.
    ''' </summary>
    Private Function AppendReaderInfoToURL(sURLIn As String) As String
        Dim sReturn As String = "/&reader_id=" & m_iReaderID
        If m_iReaderID = -1 Then sReturn &= "&reader_guid=" & m_sGUID
        Return sReturn & "&r=" & Rnd() & GetAllVersions(m_db, m_lTablesUsed) & "&version=" & modDatabaseSync.g_sApplicationVersion
    End Function

    ''' <summary>
    ''' Creates the folder if needed and extracts every entry, overwriting existing files, with a
    ''' progress message every 100 entries. The first bad entry or failure stops extraction, raises
    ''' SynchronizationDone with the error and returns False.
    ''' </summary>
    Private Function ExtractAllFiles(oZipFile As ZipFile, sDir As String, ByRef sErr As String) As Boolean
        Dim bResult As Boolean = True
        Dim iCurrent As Integer = 0
        Dim iMax = oZipFile.Entries.Count

        If Not Directory.Exists(sDir) Then
            Directory.CreateDirectory(sDir)
        End If
        Try
            ' The trailing separator stops the prefix test from accepting a sibling folder, for
            ' example base ...\outzip\ rejecting ...\outzip2\a.csv.
            Dim sBaseFull As String = Path.GetFullPath(sDir)
            If Not sBaseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                sBaseFull &= Path.DirectorySeparatorChar
            End If
            For Each oEntry In oZipFile.Entries
                If iCurrent Mod 100 = 0 Then
                    RaiseEvent SyncMessage("Extracting All Files " & iCurrent & "/" & iMax, LOG_LEVEL.SYNC)
                End If

                If Not EntryStaysInFolder(sBaseFull, oEntry.FileName) Then
                    Throw New IOException("Zip entry is outside the extraction folder: " & oEntry.FileName)
                End If
                oEntry.Extract(sDir, Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                iCurrent += 1
            Next
        Catch ex As Exception
            sErr = "Error unpacking sync file"
            RaiseEvent SyncMessage(sErr, LOG_LEVEL.ERROR)
            RaiseEvent SynchronizationDone(sErr)
            bResult = False
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' GetFullPath resolves ".." segments, so an entry named ..\x.csv lands outside the base and
    ''' fails the test. A rooted entry name replaces the base in Path.Combine and fails the test the
    ''' same way.
    ''' </summary>
    Private Function EntryStaysInFolder(sBaseFull As String, sEntryName As String) As Boolean
        Dim sTarget As String = Path.GetFullPath(Path.Combine(sBaseFull, sEntryName))
        Return sTarget.StartsWith(sBaseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Loads one table from its CSV and returns True for success or for nothing to do. Empty server
    ''' counts, and lists with no stored and no downloaded version, return True without touching the
    ''' table. A stored version with no downloaded one returns False. An older download clears the
    ''' stored version and returns False. Otherwise rows, pictures and versions are written in one
    ''' transaction.
    ''' </summary>
    Private Function UpdateList(sList As String, oFile As ZipFile, sVersionsHeader As String, sDir As String, Optional sAdditionalInfo As String = "") As Boolean
        If Not m_bListsAreUpdating Then
            ' Only this method's local copy of the label changes; the caller does not see it.
            sAdditionalInfo = "Update Cancelled"
            Return False
        End If
        Dim lstInserted As List(Of Integer) = New List(Of Integer)
        Dim lstUpdated As List(Of Integer) = New List(Of Integer)
        Dim lstRemoved As List(Of Integer) = New List(Of Integer)
        Dim bVersionsUpdated As Boolean = False
        Dim bResult As Boolean = False

        Dim sCurrentVersion As String = GetTableVersion(sList, m_db)
        Dim sDownloadVersion As String = ParseURL(sVersionsHeader, sList)
        If CheckCountEmpty(sList, sVersionsHeader) Then
            Return True
        End If
        Dim sFilename As String = sDir & sList & ".csv"

        ' Every "Z" is removed from the downloaded version before it is compared and stored.
        sDownloadVersion = sDownloadVersion.Replace("Z", "")
        Dim sCount As String = ParseURL(sVersionsHeader, sList & "_count")
        If sCurrentVersion <> "" Then
            If sDownloadVersion = "" OrElse sDownloadVersion Is Nothing Then
                Return False
            End If
        End If
        If sCurrentVersion = "" And sDownloadVersion = "" Then
            Return True
        End If

        Dim iRecordsChanged As Integer = 0
        ' Nothing is applied here and the list counts as failed, which also stops the remaining
        ' tables in UpdateLists.
        If CheckOldVersion(sCurrentVersion, sDownloadVersion) Then
            SetTableVersion(sList, "", m_db, Nothing, Nothing)
            bResult = False
        Else
            Dim DBConn As Common.DbConnection = Nothing
            Dim dbTransaction As Common.DbTransaction = Nothing

            Try

                Dim sErr As String = ""
                DBConn = m_db.CreateDbConnection("")
                DBConn.Open()
                ' The deletes, row changes, pictures and version stamps below all share this
                ' transaction, so a failure or cancellation leaves the table as it was.
                dbTransaction = DBConn.BeginTransaction(IsolationLevel.ReadCommitted)
                ' Rows created locally for these two lists are removed before the server copy is
                ' applied, so the server's rows replace them.
                If sList = "items_zones" OrElse sList = "issued_items" Then
                    m_db.ExecuteNonQuery("DELETE FROM " & sList & " where created_locally = 1", sErr, DBConn, dbTransaction)
                End If

                ' When the table is empty, the CSV loop skips the per-row id lookup and inserts
                ' every row.
                Dim bListEmply = m_db.ExecuteScalarQuery("Select COUNT(id) from " & sList & " LIMIT 1", "", DBConn, dbTransaction, sErr) <= 0

                Dim htPicturePaths As Hashtable = Nothing
                ' Only these four lists collect picture references; for other lists the hashtable
                ' stays Nothing and SavePicturesFromList is skipped.
                If sList = "users" Or sList = "items" Or sList = "catalog_items" Or sList = "maps" Then
                    htPicturePaths = New Hashtable
                End If
                Dim bListUpdated As Boolean = UpdateDatabaseFromCSVFile(sFilename, sList, bListEmply, sAdditionalInfo, iRecordsChanged, DBConn, dbTransaction, sCount, m_bListsAreUpdating, lstInserted, lstUpdated, lstRemoved, m_db, htPicturePaths)
                If htPicturePaths IsNot Nothing Then
                    SavePicturesFromList(sList, sDir, DBConn, dbTransaction, htPicturePaths, m_db, sErr)
                End If

                ' If the load was cancelled, the transaction is never committed, and disposing it
                ' in Finally rolls it back.
                If m_bListsAreUpdating Then
                    ' An incomplete load stores an empty version, and resets the paging offsets
                    ' for users and items, so the next request starts those lists from the
                    ' beginning.
                    If bListUpdated = False Then
                        sDownloadVersion = ""
                        If sList = "users" Then
                            SetTableVersion("users_offset", "", m_db, DBConn, dbTransaction)
                        End If
                        If sList = "items" Then SetTableVersion("items_offset", "", m_db, DBConn, dbTransaction)
                    Else
                        ' After a full load the offsets from the header are saved, and
                        ' SynchronizeLists sends them to ask for the next page.
                        If sList = "users" Then SetTableVersion("users_offset", ParseURL(sVersionsHeader, "users_offset").Trim, m_db, DBConn, dbTransaction)
                        If sList = "items" Then SetTableVersion("items_offset", ParseURL(sVersionsHeader, "items_offset").Trim, m_db, DBConn, dbTransaction)
                    End If
                    SetTableVersion(sList, sDownloadVersion, m_db, DBConn, dbTransaction)
                    bVersionsUpdated = True
                    bResult = True
                    ' Commit comes before the profile reload because LoadReaderProfileFromDB is
                    ' given no connection or transaction of its own and must see the new rows.
                    dbTransaction.Commit()
                    If (sList = "reader_profiles") OrElse ((sList = "readers") AndAlso iRecordsChanged > 0) Then
                        If m_iReaderID > 0 Then
                            Dim bDownloadedProfile As Boolean = LoadReaderProfileFromDB(m_db, m_settings, Nothing, Nothing, sErr)
                            ' A negative websocket port falls back to the HTTP port and HTTPS
                            ' flag, and it forces a refresh of the stream.
                            If m_settings.WebSocketPort < 0 Then
                                m_settings.WebSocketPort = m_settings.ServerPort
                                m_settings.SSLWebSocket = m_settings.UseHttps
                                bDownloadedProfile = False
                            End If
                            ' The stream is refreshed only when the profile load reported failure
                            ' or the port fell back; sErr carries the load message.
                            If Not bDownloadedProfile Then
                                RaiseEvent SyncMessage(sErr, LOG_LEVEL.ERROR)
                                RefreshReaderStream()
                            End If
                        End If

                    End If
                Else
                    bVersionsUpdated = False
                    bResult = False

                End If
            Catch ex As Exception
                ' Any exception undoes the whole table, and bResult stays False, so UpdateLists
                ' stops at this table.
                If dbTransaction IsNot Nothing Then
                    dbTransaction.Rollback()
                End If
                RaiseEvent SyncMessage("Failed to Update Lists: " & ex.Message, LOG_LEVEL.ERROR)
            Finally
                If dbTransaction IsNot Nothing Then
                    dbTransaction.Dispose()
                    dbTransaction = Nothing
                End If

                If DBConn IsNot Nothing Then
                    If DBConn.State <> System.Data.ConnectionState.Closed Then
                        DBConn.Close()
                    End If
                    DBConn.Dispose()
                    DBConn = Nothing
                End If
            End Try

        End If

        Try
            ' The CSV is deleted whatever the outcome; a failure to delete it is ignored.
            If IO.File.Exists(sFilename) Then
                IO.File.Delete(sFilename)
            End If
        Catch ex As Exception

        End Try
        ' bVersionsUpdated is set only on the committed path, so listeners never hear about
        ' rolled-back changes.
        If bVersionsUpdated Then
            RaiseEvent ListUpdated(sList, iRecordsChanged, lstInserted, lstUpdated, lstRemoved)
        End If
        Return bResult
    End Function


    ''' <summary>
    ''' Picks a unit by size and shifts the value so that one final division by 1024 gives the
    ''' fraction. For example, 1536 is in the KB branch: 1536 / 1024 = 1.5, giving "1.5 KB". For
    ''' 3145728, a shift of 10 gives 3072, and 3072 / 1024 gives "3 MB".
    ''' </summary>
    Private Function GetBytesReadable(ByVal i As Long) As String

        ' Get the sign
        Dim sign As String = If(i < 0, "-", "")
        ' Get absolute value
        Dim readable As Double = If(i < 0, -i, i)
        ' Determine the suffix and readable value
        Dim suffix As String
        If i >= &H10000000000 Then
            ' Terabyte
            suffix = "TB"
            readable = (i >> 30)
        ElseIf i >= &H40000000 Then
            ' Gigabyte
            suffix = "GB"
            readable = (i >> 20)
        ElseIf i >= &H100000 Then
            ' Megabyte
            suffix = "MB"
            readable = (i >> 10)
        ElseIf i >= &H400 Then
            ' Kilobyte
            suffix = "KB"
            readable = i
        Else
            ' Byte
            Return i.ToString(sign & "0 B")
        End If
        ' Divide by 1024 to get fractional value
        readable = (readable / 1024)
        ' Return formatted number with suffix
        Return sign & readable.ToString("0.## ") & suffix
    End Function

    ''' <summary>
    ''' Picture references map a record id to a path under dir. For users and maps the path is one
    ''' file; for items and catalog_items it is a folder whose file names begin with the picture id.
    ''' Identity insert is on so explicit ids can be written, and Finally turns it off even after an
    ''' error.
    ''' </summary>
    Public Function SavePicturesFromList(ByVal sList As String, ByVal dir As String, ByVal conn As System.Data.Common.DbConnection, ByVal trans As System.Data.Common.DbTransaction, ByVal htPicturePaths As Hashtable, db As cDb, Optional ByRef sErr As String = "") As Boolean
        'HardCoding a bunch of cases here and assuming they will always follow the same patterns
        'Given a list of KeyName/Picture Directories
        'Store the picture in the database.  ID is always same as list.
        Dim bResult As Boolean = True

        If htPicturePaths.Count > 0 Then
            RaiseEvent SyncMessage("Updating " & sList & "Images. Total:" & htPicturePaths.Count, LOG_LEVEL.SYNC)
            Dim sTableName As String = sList & "_pictures"
            Try
                'Turn on IDENTITY INSERT
                Dim iCur As Integer = 0
                db.ExecuteNonQuery($"SET IDENTITY_INSERT {sTableName} ON", sErr, conn, trans)
                For Each oItem In htPicturePaths
                    Dim de As DictionaryEntry = oItem
                    iCur += 1
                    ' A progress message goes out every tenth entry so long picture loads stay
                    ' visible without flooding the log.
                    If iCur Mod 10 = 0 Then
                        RaiseEvent SyncMessage("Updating Images:" & iCur & "/" & htPicturePaths.Count, LOG_LEVEL.SYNC)
                    End If
                    Dim oSaveList As List(Of KeyValuePair(Of String, Byte())) = New List(Of KeyValuePair(Of String, Byte()))
                    If sList = "users" Or sList = "maps" Then
                        Dim sUserID As String = de.Key
                        oSaveList.Add(New KeyValuePair(Of String, Byte())(sUserID, IO.File.ReadAllBytes(dir & de.Value)))

                    ElseIf sList = "items" Or sList = "catalog_items" Then
                        Dim sItemID As String = de.Key
                        Dim asdirPaths As String() = Directory.GetFiles(dir & de.Value)
                        For Each oFilename In asdirPaths
                            Dim sFile As String = Path.GetFileName(oFilename)
                            ' The text before the first dot is the picture id, for example
                            ' "42.jpg" gives 42; names that are not whole numbers are skipped
                            ' below.
                            sItemID = sFile.Substring(0, sFile.IndexOf("."))
                            oSaveList.Add(New KeyValuePair(Of String, Byte())(sItemID, IO.File.ReadAllBytes(oFilename)))

                        Next
                    End If
                    ' Each picture row is updated if its id already exists and inserted with that
                    ' explicit id otherwise.
                    If oSaveList IsNot Nothing AndAlso oSaveList.Count > 0 Then
                        For Each oKVP In oSaveList
                            Dim sID As String = oKVP.Key
                            Dim lCheckID As Long
                            If Not Long.TryParse(sID, lCheckID) Then
                                Continue For
                            End If
                            Dim slCheck As String = "SELECT COUNT(*) FROM " & sTableName & " WHERE id = '" & sID & "'"

                            Dim iCount As Integer = db.ExecuteScalarQuery(slCheck, "", conn, trans, sErr)
                            Dim lColumns As New List(Of String)
                            Dim lValues As New List(Of Object)

                            ' The foreign key column name comes from the list name with the
                            ' trailing s removed, for example users gives user_id and
                            ' catalog_items gives catalog_item_id.
                            lColumns.Add(sList.Trim("s"c) & "_id")
                            lValues.Add(de.Key)
                            lColumns.Add("picture")
                            lValues.Add(oKVP.Value)
                            Dim iResult As Integer = -1
                            If iCount > 0 Then
                                iResult = db.UpdateRecord(lColumns, lValues, sTableName, "", "WHERE id=" & sID, 0, conn, trans, sErr, False)
                                If iResult > -1 Then
                                    bResult = True
                                End If
                            Else
                                lColumns.Add("id")
                                lValues.Add(sID)
                                bResult = db.InsertRecord(lColumns, lValues, sTableName, iResult, conn, trans, sErr, False, -1)
                            End If
                            If Not bResult Then
                                RaiseEvent SyncMessage("Failed to insert or update image", LOG_LEVEL.ERROR)
                                ' Leaves only the loop over this entry's files; later entries are
                                ' still processed, and bResult keeps the failure.
                                Exit For
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception
                sErr = ex.Message
                bResult = False
            Finally
                db.ExecuteNonQuery($"SET IDENTITY_INSERT {sTableName} OFF", sErr, conn, trans)
            End Try
        End If
        Return bResult
    End Function

    'For now assuming all headers are the same length
    Public Function UpdateDatabaseFromCSVFile(ByVal sFileName As String, ByVal sList As String, ByVal bEmptyDB As Boolean, ByVal sAdditionalLabel As String, ByRef iCount As Integer, ByRef conn As DbConnection, ByRef trans As DbTransaction, sDownloadedCount As String, ByRef bListsAreUpdating As Boolean,
                                              ByRef lstInserted As List(Of Integer), ByRef lstUpdated As List(Of Integer), ByRef lstRemoved As List(Of Integer), db As cDb,
                                              Optional ByRef htPicturePath As Hashtable = Nothing) As Boolean

        If lstInserted Is Nothing Then lstInserted = New List(Of Integer)
        If lstUpdated Is Nothing Then lstUpdated = New List(Of Integer)
        If lstRemoved Is Nothing Then lstRemoved = New List(Of Integer)

        Dim bResult As Boolean = True

        Dim tr As StreamReader = Nothing


        Dim iRow As Integer = 0
        Dim s As String()
        Dim sLine As String

        Dim oSelectIDCommand As Common.DbCommand = Nothing
        ' The select and delete commands are built once and reused for every row, with only the id
        ' parameter value changing.
        If oSelectIDCommand Is Nothing Then
            oSelectIDCommand = db.NewDbCommand("SELECT id from " & sList & " WHERE id=@id", conn, trans)
            oSelectIDCommand.Parameters.Add(db.NewDbParameter("id", DbType.Int32, Nothing))
        End If

        Dim oDeleteCommand As Data.Common.DbCommand = Nothing
        If oDeleteCommand Is Nothing Then
            oDeleteCommand = db.NewDbCommand("DELETE from " & sList & " WHERE id=@id", conn, trans)
            oDeleteCommand.Parameters.Add(db.NewDbParameter("id", DbType.Int32, Nothing))
        End If
        Dim sErr As String = ""
        Try

            Dim iDeleteIndex As Integer = -1
            Dim iIDIndex As Integer = -1
            Dim iPictureIndex As Integer = -1
            Dim fInfo As New FileInfo(sFileName)
            If Not IO.File.Exists(sFileName) Then
                Return False
            End If

            RaiseEvent SyncMessage(sList & " List: Updating", LOG_LEVEL.SYNC)

            tr = New StreamReader(sFileName)
            Dim DBColIndexesByName As New Hashtable
            'Turn on IDENTITY INSERT
            db.ExecuteNonQuery($"SET IDENTITY_INSERT {sList} ON", sErr, conn, trans)
            Do
                sLine = tr.ReadLine()
                ' Fields are split on plain commas, so commas inside values must arrive as 0x2C,
                ' which AddAllHandheldColumnValues turns back into commas.
                s = sLine.Trim().Split(New Char() {","c})
                If iRow = 0 Then
                    ' A header line with this text means the server failed to produce the list,
                    ' and the load is reported as failed.
                    If sLine.Trim = "Error loading from database" Then
                        Return False
                    End If
                    'Store the index of each header in the dictionary.
                    For j = 0 To s.Length - 1
                        ' A repeated header name makes Hashtable.Add throw, which leaves the
                        ' method and rolls back the caller's transaction.
                        DBColIndexesByName.Add(s(j), j)
                    Next

                    If DBColIndexesByName.Contains("deleted_at") Then
                        iDeleteIndex = DBColIndexesByName("deleted_at")
                    End If
                    If DBColIndexesByName.Contains("id") Then
                        iIDIndex = DBColIndexesByName("id")
                    End If
                    If DBColIndexesByName.Contains("picture") Then
                        iPictureIndex = DBColIndexesByName("picture")
                    End If
                Else
                    ' A row whose field count differs from the header is skipped. Continue Do
                    ' jumps straight to the loop test, so the row counter and the cancel check are
                    ' skipped as well.
                    If DBColIndexesByName.Count <> s.Length Then
                        Continue Do

                    End If
                    Dim bDeleteRecord As Boolean = False
                    If iDeleteIndex >= 0 AndAlso s(iDeleteIndex) <> "" Then bDeleteRecord = True
                    If bDeleteRecord Then
                        oDeleteCommand.Transaction = trans
                        oDeleteCommand.Parameters(0).Value = s(iIDIndex)
                        ' The id must convert with CInt; a non-numeric id throws out of the
                        ' method.
                        lstRemoved.Add(CInt(s(iIDIndex)))
                        iCount += 1
                        oDeleteCommand.ExecuteNonQuery()
                    Else
                        Try

                            Dim sID As String = ""
                            Dim iResult As Integer = -1
                            If Not bEmptyDB Then
                                oSelectIDCommand.Transaction = trans
                                oSelectIDCommand.Parameters(0).Value = s(iIDIndex)
                                ' ExecuteScalar returns the id or Nothing, and Nothing converts to
                                ' 0, so a missing row takes the insert path.
                                iResult = oSelectIDCommand.ExecuteScalar
                                If iResult > 0 Then
                                    sID = s(iIDIndex)
                                End If

                            End If
                            If sID = "" Then
                                InsertGenericRecord(sList, s, DBColIndexesByName, conn, trans, db)
                                If lstInserted IsNot Nothing Then
                                    ' The inserted id comes from the CSV id column when present;
                                    ' otherwise it is the highest id now in the table.
                                    iResult = If(iIDIndex >= 0 AndAlso s(iIDIndex) <> "", s(iIDIndex), db.ExecuteScalarQuery("SELECT TOP 1 id FROM " & sList & " ORDER BY id DESC ", "", conn, trans, sErr))
                                    If iResult > 0 Then
                                        lstInserted.Add(iResult)
                                    End If
                                End If
                                iCount += 1
                            Else

                                If UpdateGenericRecord(sList, s, DBColIndexesByName, conn, trans, db) >= 0 Then
                                    iCount += 1
                                    If lstUpdated IsNot Nothing Then
                                        ' iResult still holds the id found by the lookup, so that
                                        ' id is the one reported.
                                        lstUpdated.Add(iResult)
                                    End If
                                End If

                            End If
                            ' A picture column at index 0 is ignored because the test is greater
                            ' than zero; the value is stored against the row's id for
                            ' SavePicturesFromList.
                            If iPictureIndex > 0 Then
                                Dim sBase64 As String = s(iPictureIndex)
                                If Not String.IsNullOrEmpty(sBase64) Then
                                    htPicturePath(iResult) = sBase64

                                End If
                            End If
                            bResult = True
                        Catch ex As Exception
                            ' One failing row stops the whole file with bResult False, so
                            ' UpdateList stores an empty version.
                            sErr = "Failed to Build Insert Command: " & ex.Message
                            RaiseEvent SyncMessage(sErr, LOG_LEVEL.ERROR)
                            bResult = False
                            Exit Do
                        End Try
                    End If
                End If
                ' Progress is reported at row 0 (the header), row 1 and every 500th row after
                ' that, for example "Loading items : 500 of 1200".
                If iRow Mod 500 = 0 Or iRow = 1 Then
                    If sDownloadedCount IsNot Nothing AndAlso sDownloadedCount <> "" Then
                        RaiseEvent SyncMessage("Loading " & sList & " : " & iRow & " of " & sDownloadedCount & sAdditionalLabel, LOG_LEVEL.SYNC)
                    Else
                        RaiseEvent SyncMessage("Loading " & sList & " : " & iRow & sAdditionalLabel, LOG_LEVEL.SYNC)
                    End If
                End If
                iRow += 1
                ' bListsAreUpdating refers to the caller's field, so a cancel from another thread
                ' is seen here after the current row.
                If Not bListsAreUpdating Then
                    bResult = False
                    Exit Do
                End If
            Loop While tr.Peek <> -1
            ' iRow counts the header line, so one is taken off to report the number of data rows.
            If sDownloadedCount IsNot Nothing AndAlso sDownloadedCount <> "" Then RaiseEvent SyncMessage("Loaded : " & iRow - 1 & " records" & sAdditionalLabel, LOG_LEVEL.SYNC)

            'Turn OFF IDENTITY INSERT
            db.ExecuteNonQuery($"SET IDENTITY_INSERT {sList} OFF", sErr, conn, trans)
            Return bResult
        Catch f As Exception
            Throw f
        Finally
            If tr IsNot Nothing Then
                tr.Close()
                Call tr.Dispose()
            End If
            If oSelectIDCommand IsNot Nothing Then
                Call oSelectIDCommand.Dispose() : oSelectIDCommand = Nothing
            End If


            If oDeleteCommand IsNot Nothing Then
                Call oDeleteCommand.Dispose() : oDeleteCommand = Nothing
            End If

        End Try
    End Function


#Region "Update Database Generic"
    ''' <summary>
    ''' Fills each parameter from the CSV column with the same name less the "@". A column missing
    ''' from the file gives an empty value, which becomes null, False or an empty string depending
    ''' on the type. Quotes are stripped and 0x2C becomes a comma before the type is converted.
    ''' </summary>
    Public Sub AddAllHandheldColumnValues(ByRef parameters As DbParameterCollection, ByVal items As String(), ByVal htHeaderIndex As Hashtable)
        For i As Integer = 0 To parameters.Count - 1
            Dim p As DbParameter = parameters(i)
            Dim itemValue As String = ""
            Dim sParamName As String = p.ParameterName.Replace("@", "")
            If htHeaderIndex.ContainsKey(sParamName) Then
                itemValue = items(CInt(htHeaderIndex(sParamName)))
                itemValue = itemValue.Replace("""", "")
                itemValue = itemValue.Replace("0x2C", ",")
            End If

            If alBase64Fields.Contains(p.ParameterName.Replace("@", "")) Then
                Try


                    If itemValue = "" Then
                        p.Value = DBNull.Value
                    Else


                        ' An invalid Base64 value ends up as null through the Catch rather than
                        ' stopping the row.
                        Dim b64Bytes = Convert.FromBase64String(itemValue)

                        p.Value = System.Text.Encoding.UTF8.GetString(b64Bytes, 0, b64Bytes.Length)
                    End If
                Catch ex As Exception
                    p.Value = DBNull.Value
                End Try
            ElseIf p.DbType = DbType.String Then
                Try
                    ' VB strings have no escapes, so this turns the four literal characters
                    ' backslash r backslash n into a real line break.
                    p.Value = itemValue.Replace("\r\n", vbNewLine)
                Catch ex As Exception
                    p.Value = ""
                End Try
            ElseIf p.DbType = DbType.Boolean Then
                Try
                    If itemValue = "" Then
                        p.Value = False
                    Else
                        p.Value = CBool(itemValue)
                    End If
                Catch ex As Exception
                    p.Value = False
                End Try

            ElseIf p.DbType = DbType.Int32 Or p.DbType = DbType.Int64 Then
                Try
                    If itemValue = "" Then
                        p.Value = DBNull.Value
                    Else
                        ' CInt is used for Int64 columns too, so a value outside the Int32 range
                        ' throws and is stored as null.
                        p.Value = CInt(itemValue)
                    End If
                Catch ex As Exception
                    p.Value = DBNull.Value
                End Try

            ElseIf p.DbType = DbType.Binary Then
                Try
                    If itemValue = "" Then
                        p.Value = DBNull.Value
                    Else
                        ' Binary columns carry Base64 text and are stored as the decoded bytes.
                        p.Value = System.Convert.FromBase64String(itemValue)
                    End If
                Catch ex As Exception
                    p.Value = DBNull.Value
                End Try
            Else
                Try
                    If itemValue = "" Then
                        p.Value = DBNull.Value
                    Else
                        p.Value = itemValue
                    End If
                Catch ex As Exception
                    p.Value = DBNull.Value
                End Try
            End If
        Next

    End Sub

    ''' <summary>
    ''' Takes the cached column list for the table, or builds and caches it, then creates a fresh
    ''' command per row from that list. record_created, record_dirty and record_sent get 0 when the
    ''' row left them null. It returns the number of rows affected.
    ''' </summary>
    Public Function InsertGenericRecord(ByVal sTable As String, ByVal oItems As String(), ByVal htHeaderIndex As Hashtable, ByVal conn As Common.DbConnection, ByVal trans As Common.DbTransaction, db As cDb) As Integer
        Dim clsParams As clsParamsAndSQL


        If htInsertCommands.ContainsKey(sTable) Then
            clsParams = htInsertCommands(sTable)

        Else
            ' If the table has no columns to read, the build fails and the text stays empty; that
            ' result is used for this row but not cached.
            clsParams = BuildInsertCommand(sTable, conn, trans, db)
            If clsParams.sCommandText <> "" Then htInsertCommands.Add(sTable, clsParams)

        End If

        Dim oCommand As System.Data.Common.DbCommand = db.NewDbCommand(clsParams.sCommandText, conn)
        For Each kvp In clsParams.lParams
            oCommand.Parameters.Add(db.NewDbParameter(kvp.Key, kvp.Value, Nothing))
        Next

        If trans IsNot Nothing Then
            oCommand.Transaction = trans
        End If
        AddAllHandheldColumnValues(oCommand.Parameters, oItems, htHeaderIndex)

        'Find and validate required record level columns
        'These are only returned if we are using full db sync
        If oCommand.Parameters.Contains("@record_created") Then
            If oCommand.Parameters("@record_created").Value Is Nothing OrElse oCommand.Parameters("@record_created").Value Is System.DBNull.Value Then
                oCommand.Parameters("@record_created").Value = 0
            End If
        End If

        If oCommand.Parameters.Contains("@record_dirty") Then

            If oCommand.Parameters("@record_dirty").Value Is Nothing OrElse oCommand.Parameters("@record_dirty").Value Is System.DBNull.Value Then
                oCommand.Parameters("@record_dirty").Value = 0
            End If
        End If

        If oCommand.Parameters.Contains("@record_sent") Then
            If oCommand.Parameters("@record_sent").Value Is Nothing OrElse oCommand.Parameters("@record_sent").Value Is System.DBNull.Value Then
                oCommand.Parameters("@record_sent").Value = 0
            End If
        End If

        Return oCommand.ExecuteNonQuery
    End Function

    Public Function UpdateGenericRecord(ByVal sTable As String, ByVal oItems As String(), ByVal htHeaderIndex As Hashtable, ByVal conn As Common.DbConnection, ByVal trans As Common.DbTransaction, db As cDb) As Integer
        Dim clsParams As clsParamsAndSQL

        If htUpdateCommands.ContainsKey(sTable) Then
            clsParams = htUpdateCommands(sTable)

        Else

            clsParams = BuildUpdateCommandUsingDbSchema(sTable, conn, trans, db)
            If clsParams.sCommandText <> "" Then htUpdateCommands.Add(sTable, clsParams)


        End If


        Dim oCommand As System.Data.Common.DbCommand = db.NewDbCommand(clsParams.sCommandText, conn)
        For Each kvp In clsParams.lParams
            oCommand.Parameters.Add(db.NewDbParameter(kvp.Key, kvp.Value, Nothing))
        Next


        If trans IsNot Nothing Then
            oCommand.Transaction = trans
        End If
        AddAllHandheldColumnValues(oCommand.Parameters, oItems, htHeaderIndex)

        'Find and validate required record level columns
        'These are only returned if we are using full db sync
        If oCommand.Parameters.Contains("@record_created") Then
            oCommand.Parameters("@record_created").Value = NullToInteger(oCommand.Parameters("@record_created").Value, -1)
        End If

        If oCommand.Parameters.Contains("@record_dirty") Then
            oCommand.Parameters("@record_dirty").Value = NullToInteger(oCommand.Parameters("@record_dirty").Value, -1)
        End If

        If oCommand.Parameters.Contains("@record_sent") Then
            oCommand.Parameters("@record_sent").Value = NullToInteger(oCommand.Parameters("@record_sent").Value, -1)

        End If
        Return oCommand.ExecuteNonQuery

    End Function


    Private Function BuildInsertCommand(ByVal sTableName As String, ByRef conn As Common.DbConnection, ByVal trans As Common.DbTransaction, db As cDb) As clsParamsAndSQL
        Dim sCommandText As String = ""

        Dim clsParams As New clsParamsAndSQL
        Dim reader As Common.DbDataReader = Nothing
        Dim oCommand = db.NewDbCommand("SELECT TOP 1 * FROM " & sTableName, conn, trans)
        Try
            reader = oCommand.ExecuteReader()

            sCommandText = "INSERT INTO " & sTableName & " ("
            Dim sColumnList As String = ""
            For k As Integer = 0 To reader.FieldCount - 1
                sColumnList = sColumnList & reader.GetName(k) & ","
                clsParams.lParams.Add(New KeyValuePair(Of String, DbType)("@" & reader.GetName(k), TypeConvertor.ToDbType(reader.GetFieldType(k))))
            Next
            sColumnList = sColumnList.TrimEnd(",")
            sCommandText = sCommandText & sColumnList & ") VALUES (@" & sColumnList.Replace(",", ",@") & ")"
            clsParams.sCommandText = sCommandText
        Catch ex As Exception
            RaiseEvent SyncMessage("Failed to Build Insert Command: " & ex.Message, LOG_LEVEL.SYNC)
        Finally
            reader.Close()
        End Try

        Return clsParams
    End Function

    Private Function BuildUpdateCommandUsingDbSchema(ByVal sTableName As String, ByVal conn As Common.DbConnection, ByVal trans As Common.DbTransaction, db As cDb) As clsParamsAndSQL
        Dim sCommandText As String = ""

        Dim clsParams As New clsParamsAndSQL
        Dim reader As Common.DbDataReader = Nothing

        Dim oCommand = db.NewDbCommand("SELECT TOP 1 * FROM " & sTableName, conn, trans)
        Try
            reader = oCommand.ExecuteReader()

            sCommandText = "UPDATE " & sTableName & " SET "

            For k As Integer = 0 To reader.FieldCount - 1
                If reader.GetName(k) <> "id" Then sCommandText = sCommandText & reader.GetName(k) & "=@" & reader.GetName(k) & ","
                clsParams.lParams.Add(New KeyValuePair(Of String, DbType)("@" & reader.GetName(k), TypeConvertor.ToDbType(reader.GetFieldType(k))))
            Next
            sCommandText = sCommandText.TrimEnd(",")

            sCommandText = sCommandText & " WHERE id=@id"
            clsParams.sCommandText = sCommandText
        Catch ex As Exception

        Finally
            reader.Close()
        End Try

        Return clsParams
    End Function
#End Region

    ''' <summary>
    ''' Runs forever until m_bExiting is set. The start flag is raised first so the first pass runs
    ''' at once. Each cycle waits in 100 ms steps for a trigger, reloads the credential, runs list
    ''' passes, then uploads queued activities.
    ''' </summary>
    Private Async Sub TCPIPThread()
        m_bStartUpdatingLists = True
        Do While m_bThreadActive
            Do Until m_bExiting
                Thread.Sleep(100)
                If UpdateNowOrOnTiming() Then
                    Exit Do
                End If
            Loop

            If m_bExiting Then
                Exit Do
            End If

            ' Each pass takes the stored credential, so a registration made in the settings dialog
            ' while this thread runs is used, and a reset's cleared one stops the sync.
            m_sCredential = m_settings.Credential
            If String.IsNullOrEmpty(m_sCredential) Then
                RaiseEvent SyncMessage("Credential does not exist.  Please reauthenticate to server.", LOG_LEVEL.ERROR)
                m_bListsAreUpdating = False
                m_bLastUpdateListsResult = False
                m_bStartUpdatingLists = False
                Thread.Sleep(1000)
                Continue Do
            End If

            'Sensitivity for Now meaning you have clicked "Update Now".
            If UpdateNowOrOnTiming() Then
                m_dtLastRun = Date.Now
                m_bListsAreUpdating = True
                Dim bHasMoreData As Boolean = True
                m_bLastUpdateListsResult = True
                While m_bLastUpdateListsResult AndAlso bHasMoreData AndAlso m_bListsAreUpdating
                    Dim result = Await UpdateLists()
                    m_bLastUpdateListsResult = result.bResult
                    bHasMoreData = result.bMoreData
                    If bHasMoreData Then
                        System.Threading.Thread.Sleep(1500)
                    End If
                End While
                ' Clearing both flags here drops any SyncNow or hash request that arrived during
                ' the pass.
                m_bListsAreUpdating = False
                m_bStartUpdatingLists = False
            End If

            ' DownloadFileBinary clears the credential on an invalid-credential reply; the upload
            ' is then skipped and the thread waits three seconds.
            If String.IsNullOrEmpty(m_sCredential) Then
                System.Threading.Thread.Sleep(3000)
                Continue Do
            End If

            ''Upload all the data
            Try
                ' A non-empty queue also triggers a list pass through UpdateNowOrOnTiming, so each
                ' upload cycle follows a list sync.
                If (QueuedRecordCount > 0 Or m_bExiting) Then
                    Dim sIDs As String = ""
                    Dim s As String = ""
                    Try
                        s = BuildPostData(sIDs)
                    Catch ex As Exception
                        RaiseEvent SyncMessage("BuildPostData : " & ex.Message, LOG_LEVEL.ERROR)
                        Continue Do
                    End Try


                    Dim sResult As String = ""
                    ' The reader id goes after the batch, and the credential hash is then taken
                    ' over the whole body.
                    s &= "&reader_id=" & m_iReaderID
                    AddCredential("", s)

                    sResult = Await modDatabaseSync.g_HttpClient.HttpPost(BuildBaseURL() & "/activities", s, True)
                    ' Replies are classified by case-insensitive substrings. On success only the
                    ' ids in this batch are deleted, so rows queued during the post stay for the
                    ' next cycle.
                    If InStr(sResult.ToLower, "success", CompareMethod.Text) >= 1 Then
                        RemoveSentItemsFromQueue(sIDs)
                        RaiseEvent SyncMessage("Successfull Posted Activities to Server", LOG_LEVEL.SYNC)
                    ElseIf InStr(sResult.ToLower, "invalid credential", CompareMethod.Text) >= 1 Then
                        ' Only the in-memory copy is cleared, and the next cycle reloads the
                        ' credential from settings.
                        Me.m_sCredential = ""
                        m_bListsAreUpdating = False
                        m_bStartUpdatingLists = False
                        RaiseEvent InvalidCredential()

                    ElseIf InStr(sResult.ToLower, "unable to connect", CompareMethod.Text) >= 1 Then
                        RaiseEvent SyncMessage(sResult, LOG_LEVEL.ERROR)
                        Continue Do
                    Else
                        RaiseEvent SyncMessage("not connected : " & sResult, LOG_LEVEL.ERROR)
                    End If
                End If
            Catch ex As FileNotFoundException
                RaiseEvent SyncMessage("Ex:" & ex.Message, LOG_LEVEL.ERROR)
            End Try
        Loop

        If m_bExiting Then
            m_bThreadActive = False
        End If
    End Sub

    ''' <summary>
    ''' Downloads and extracts the sync archive, reads headers.txt, then updates each sync table in
    ''' list order, stopping at the first failure. Tables that are not loaded get the server's
    ''' version stamped instead. Any of the more_* counts above zero sets bMoreData, so TCPIPThread
    ''' runs another pass.
    ''' </summary>
    Private Async Function UpdateLists() As Task(Of resultAndMoreData)
        Dim rt As New resultAndMoreData
        Dim oZipFile As ZipFile = Nothing
        Dim sTempServerFile As String = ""
        ' The folder path ends with a backslash, which UpdateList relies on when it appends the
        ' list name and .csv.
        Dim sTempDir As String = GetAndCreateAppDataPath(True) & "outzip\"
        Dim sErr As String = ""
        Dim more_user_data As String = ""
        Try
            RaiseEvent SynchronizationStart()
            RaiseEvent SyncMessage("Server Found. Synching Tables.", LOG_LEVEL.SYNC)

            sTempServerFile = Await SynchronizeLists()
            If String.IsNullOrEmpty(sTempServerFile) Then
                sErr = "Error Downloading Sync File"
                RaiseEvent SyncMessage(sErr, LOG_LEVEL.ERROR)
                RaiseEvent SynchronizationDone(sErr)
                Return rt
            End If


            Try
                oZipFile = New Ionic.Zip.ZipFile()
                oZipFile.Encryption = EncryptionAlgorithm.WinZipAes256
                oZipFile.UseZip64WhenSaving = Zip64Option.AsNecessary
                oZipFile.BufferSize = Integer.MaxValue
                oZipFile.FullScan = False
                oZipFile.CodecBufferSize = 32
                oZipFile = ZipFile.Read(sTempServerFile)
                ' The stored credential is the archive password and is applied before
                ' ExtractAllFiles reads the entries.
                oZipFile.Password = m_sCredential
            Catch ex As Exception
                sErr = "Error, Can't Read Sync File. " & ex.Message
                RaiseEvent SyncMessage(sErr, LOG_LEVEL.ERROR)
                RaiseEvent SynchronizationDone(sErr)
                System.Threading.Thread.Sleep(500)
                Return rt
            End Try

            ' ExtractAllFiles has already raised SynchronizationDone on failure, so this path
            ' returns before the final Done event.
            rt.bResult = ExtractAllFiles(oZipFile, sTempDir, sErr)

            If rt.bResult = False Then
                System.Threading.Thread.Sleep(5000)
                Return rt
            End If


            Dim sVersionsHeader As String = ""
            'Load Headers
            Try
                Using tr As StreamReader = New StreamReader(sTempDir & "headers.txt", System.Text.Encoding.UTF8)
                    sVersionsHeader = tr.ReadToEnd()
                End Using

                ' For example, more_user_data=250 adds "Users Remaining: 250" to the message and
                ' asks for another pass.
                more_user_data = ParseURL(sVersionsHeader, "more_user_data").Trim
                If more_user_data <> "" AndAlso more_user_data <> "0" Then
                    sErr = "  Users Remaining: " & more_user_data
                    rt.bMoreData = True
                End If
                Dim more_item_data As String = ParseURL(sVersionsHeader, "more_item_data").Trim
                If Not String.IsNullOrEmpty(more_item_data) AndAlso more_item_data <> "0" Then
                    If sErr <> "" Then sErr &= vbNewLine
                    sErr &= " Items Remaining: " & more_item_data
                    rt.bMoreData = True
                End If
                ' A server-side activity backlog also asks for another pass, with an extra
                ' one-second pause.
                Dim more_activity_data As String = ParseURL(sVersionsHeader, "activity_queue_count").Trim
                If more_activity_data <> "" AndAlso more_activity_data <> "0" Then
                    If sErr <> "" Then sErr &= vbNewLine
                    sErr &= " Server Records to Process: " & more_activity_data
                    Thread.Sleep(1000)
                    rt.bMoreData = True
                End If
                RaiseEvent SyncMessage(sErr, LOG_LEVEL.SYNC)

            Catch ex As Exception
                sErr = "Could not open header"
                RaiseEvent SyncMessage(sErr, LOG_LEVEL.ERROR)
                RaiseEvent SynchronizationDone(sErr)

                Return rt
            End Try
            Try
                For Each tbl As GenericTable In m_lTablesUsed
                    If tbl.IsSyncTable Then
                        rt.bResult = UpdateList(tbl.getTableName, oZipFile, sVersionsHeader, sTempDir)
                        If rt.bResult = False Then
                            RaiseEvent SyncMessage(tbl.getTableName & " List: Error!", LOG_LEVEL.ERROR)
                            Exit For
                        End If
                    End If
                Next

                For Each tbl As GenericTable In m_lTablesNotUsed
                    ' For tables this reader does not load, the server's version is stored without
                    ' importing rows whenever the header reports a non-zero count.
                    If CheckCountEmpty(tbl.getTableName, sVersionsHeader) = False Then
                        'Lets mark empty tables as updated
                        Dim sVersion As String = ParseURL(sVersionsHeader, tbl.getTableName)
                        SetTableVersion(tbl.getTableName, sVersion, m_db, Nothing, Nothing)
                    End If
                Next

                'Something went wrong.
                If rt.bResult = False Then
                    System.Threading.Thread.Sleep(1000)
                End If
            Catch ex As Exception
                sErr = ex.Message
                RaiseEvent SyncMessage("Error occurred during list update: " & vbNewLine & ex.Message, LOG_LEVEL.SYNC)

                rt.bResult = False
                System.Threading.Thread.Sleep(2000)
            Finally
                If Not oZipFile Is Nothing Then
                    oZipFile.Dispose()
                End If
            End Try
        Catch ex As Exception
            ' Errors outside the table loop are shown in a message box on this background thread
            ' and reported as a failed pass.
            MsgBox("Error occurred during list update: " & vbNewLine & ex.Message)
            rt.bResult = False
        Finally
            If Not oZipFile Is Nothing Then
                oZipFile.Dispose()
            End If
            ' This reads as (sTempServerFile = "") = False, so the download is deleted only when a
            ' path was returned.
            If sTempServerFile = "" = False Then
                If IO.File.Exists(sTempServerFile) Then
                    Try
                        IO.File.Delete(sTempServerFile)
                    Catch ex As Exception

                    End Try
                End If
            End If


            ' rmdir /s /q removes the extract folder and all its subfolders. Waiting for the
            ' process to exit makes the next pass start from an empty folder.
            If Directory.Exists(sTempDir) Then
                Dim deleteProcess As New System.Diagnostics.ProcessStartInfo("cmd.exe", "/c rmdir /s /q " & Chr(34) & sTempDir.TrimEnd("\"c) & Chr(34))
                deleteProcess.CreateNoWindow = True
                deleteProcess.UseShellExecute = False
                Dim process As System.Diagnostics.Process = System.Diagnostics.Process.Start(deleteProcess)
                process.WaitForExit()
                Console.WriteLine("All files and directories removed.")
            End If

        End Try

        ' Reached only when no early return fired; sErr then holds the remaining-records summary
        ' or the last table error.
        RaiseEvent SynchronizationDone(sErr)
        Return rt

    End Function

    ''' <summary>
    ''' Builds the request arguments from the reader info, the local table versions and the users
    ''' and items paging offsets, which default to 0. Spaces are encoded before the credential is
    ''' appended, so the hash covers the encoded text. It returns the zip path, or an empty string
    ''' when the download failed.
    ''' </summary>
    Private Async Function SynchronizeLists() As Task(Of String)

        Dim sServerSyncFilename As String = GetAndCreateAppDataPath(True) & "SyncDownload.zip"
        Dim sDownloadString As String = AppendReaderInfoToURL("")
        Dim UserVersion = GetTableVersion("users_offset", m_db)
        If UserVersion = "" Then UserVersion = "0"
        Dim ItemVersion As String = GetTableVersion("items_offset", m_db)
        If ItemVersion = "" Then ItemVersion = "0"

        Dim slFullTableSyncCmd = "/all_lists" 'NOTE- Remember appended parameters must begin with "&".  The first must be "/&"
        sDownloadString &= "&sync_type=versioned_tables"
        sDownloadString &= "&users_offset=" & UserVersion
        sDownloadString &= "&items_offset=" & ItemVersion
        sDownloadString = sDownloadString.Replace(" ", "%20")

        AddCredential(slFullTableSyncCmd, sDownloadString)


        Dim result As Boolean = Await DownloadFileBinary(sServerSyncFilename, slFullTableSyncCmd, sDownloadString)
        If Not result Then
            sServerSyncFilename = ""
        End If

        Return sServerSyncFilename
    End Function


    ''' <summary>
    ''' The post is made with False as its third argument, and the result is then treated either as
    ''' text, which is an error, or as bytes, which are the archive. The first 100 bytes or fewer
    ''' are checked for an invalid-credential reply before anything is written.
    ''' </summary>
    Private Async Function DownloadFileBinary(ByVal localFile As String, ByVal downloadUrl As String, ByVal sArgs As String) As Task(Of Boolean)

        Dim bResult As Boolean = True


        Try

            Dim result = Await modDatabaseSync.g_HttpClient.HttpPost(BuildBaseURL() & downloadUrl, sArgs, False)

            If TypeOf result Is String Then
                RaiseEvent SyncMessage("Sync Error: " & result, LOG_LEVEL.ERROR)
                bResult = False
            ElseIf result Is Nothing Then
                RaiseEvent SyncMessage("Sync Error: " & result, LOG_LEVEL.ERROR)
                bResult = False
            Else
                Dim bytes As Byte() = result


                ' FileMode.Create replaces any earlier download. On the invalid-credential return
                ' the file is still created but left empty.
                Using ArchiveStream As FileStream = New FileStream(localFile, FileMode.Create)
                    ' Read from the stream
                    Dim iLen As Integer = 100
                    ' A reply shorter than 100 bytes is checked in full, for example 40 bytes
                    ' gives iLen 40.
                    If bytes.Count < 100 Then iLen = bytes.Count
                    If InStr(System.Text.Encoding.ASCII.GetString(bytes, 0, iLen), "invalid credential") > 0 Then
                        m_sCredential = ""
                        RaiseEvent InvalidCredential()
                        Return False
                    Else
                        ArchiveStream.Write(bytes, 0, bytes.Count)
                        'Close the file stream
                        ArchiveStream.Close()

                    End If

                End Using
            End If

        Catch ex As Exception
            RaiseEvent SyncMessage("Failed to download File Binary: " & ex.Message, LOG_LEVEL.ERROR)
            bResult = False
        End Try

        Return bResult

    End Function

End Class

' Shows a modal settings dialog that registers this machine as a reader with a sync server, and
' can also wipe the local sync database. ShowSettingsDialog copies the stored cSettings into
' fields and derives a machine GUID from hardware IDs when none is stored. initializeForm then
' loads those fields into the controls and decides whether the main button connects or resets.
' Connecting checks the inputs, probes the server with checkServer (which creates the shared
' g_HttpClient), then posts the login through GetCredential, which writes the result back into
' cSettings. m_bXPTrack chooses between two sets of default ports and address suffix throughout.
Imports Ralvaria.Utilities
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json

Public Class frmSettings

    ''' <summary>
    ''' An empty credential means the reader is not registered: initializeForm enables the login
    ''' fields, and ShowSettingsDialog returns Abort.
    ''' </summary>
    Private m_sCredential As String = ""
    Private m_sServerAddress As String = "demo.tracksite.example"
    Private m_iServerPort As Integer = 443
    Private m_bUseHttps As Boolean = True
    Private m_iReaderID As Integer = -1
    Private m_sReaderGUID As String = ""
    Private m_sReaderName As String = ""

    Private m_Settings As cSettings = Nothing
    Private m_DB As cSyncDB = Nothing
    ''' <summary>
    ''' This is set only after the truncation transaction commits, and it reaches the caller through
    ''' the ByRef argument of ShowSettingsDialog.
    ''' </summary>
    Private m_bDataReset As Boolean = False
    ''' <summary>
    ''' When True, the defaults are port 443, web socket port 6001 and the built-in address suffix;
    ''' when False, port 30001 is used for both and the tenant is "localhost".
    ''' </summary>
    Private m_bXPTrack As Boolean = True

    ''' <summary>
    ''' Holds the JSON reply from reader setup; Json.NET matches field names to the reply's keys
    ''' without regard to case.
    ''' </summary>
    Private Class ResponseMessage
        Public Message As String
        Public Credential As String
        Public reader_id As Integer
        Public timestamp As String
    End Class
    Public Function ShowSettingsDialog(settings As cSettings, db As cSyncDB, ByRef bDataReset As Boolean, bXPTrack As Boolean) As Windows.Forms.DialogResult
        m_Settings = settings
        m_DB = db
        ' The settings are initialized from the database before any property is read, so the
        ' fields below take the stored values.
        m_Settings.InitializeSettings(m_DB.GetDb)
        m_sServerAddress = m_Settings.ServerAddress
        m_iServerPort = m_Settings.ServerPort
        m_bUseHttps = m_Settings.UseHttps
        m_iReaderID = m_Settings.ReaderID
        m_sReaderGUID = m_Settings.ReaderGuid
        m_sCredential = m_Settings.Credential
        m_sReaderName = m_Settings.ReaderName
        m_bXPTrack = bXPTrack
        m_bDataReset = False

        ' With no stored GUID, one is made by hashing the processor IDs followed by the board
        ' serials with SHA-256, so the same hardware values give the same GUID on every run.
        If String.IsNullOrEmpty(m_sReaderGUID) = True Then
            Dim sProcessorID As String = GetProcessorId()
            Dim sMotherboardId As String = GetMotherboardId()
            Dim sGUID As String = ComputeHash(sProcessorID & sMotherboardId)
            m_sReaderGUID = sGUID
            'If bxptrack defaults not inuse
            If Not m_bXPTrack Then
                m_iServerPort = 30001
                m_Settings.ServerPort = 30001
            End If
        End If
        If String.IsNullOrEmpty(m_sReaderName) = True Then
            m_sReaderName = m_sReaderGUID
        End If

        ' ShowDialog blocks until the form closes, and its own result is ignored. The return value
        ' depends only on whether a credential exists afterwards, so closing a registered reader's
        ' dialog still returns OK.
        Me.ShowDialog()
        ShowSettingsDialog = Windows.Forms.DialogResult.OK

        bDataReset = m_bDataReset
        If String.IsNullOrEmpty(m_sCredential) Then
            ShowSettingsDialog = Windows.Forms.DialogResult.Abort
        End If

    End Function


    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        initializeForm()
    End Sub
    ''' <summary>
    ''' This runs on load and again after connect or reset. The credential alone decides whether the
    ''' login fields are editable and whether the button reads Connect or Reset;
    ''' btnConnectOrReset_Click branches on that exact text.
    ''' </summary>
    Private Sub initializeForm()
        If (String.IsNullOrEmpty(m_sCredential)) Then
            txtPassword.Enabled = True
            txtUsername.Enabled = True
            txtClientName.Enabled = True
            btnConnectOrReset.Text = "Connect"
            lblConnectionState.Text = "Please Enter Server Details"
            pnlTop.BackColor = Color.Yellow
        Else
            txtPassword.Enabled = False
            txtUsername.Enabled = False
            txtClientName.Enabled = False
            btnConnectOrReset.Text = "Reset"
            lblConnectionState.Text = "Server Connected"
            pnlTop.BackColor = Color.Chartreuse
        End If

        FillTenantAndAddressFromServerAddress()
        ' A port of -1, as left by a reset, is replaced by the profile default: 443 when
        ' m_bXPTrack is set, otherwise 30001.
        If m_iServerPort > -1 Then
            nudPort.Value = m_iServerPort
        Else
            If m_bXPTrack Then
                nudPort.Value = 443
            Else
                nudPort.Value = 30001
            End If

        End If
        chkUseHttps.Checked = m_bUseHttps
        txtClientName.Text = m_sReaderName
        txtGuid.Text = m_sReaderGUID
        ' Calling the double-click handler directly hides the suffix box and shows its label, so
        ' the suffix stays read-only until the label is double-clicked.
        txtPartialURL_DoubleClick(Nothing, Nothing)
    End Sub

    Private Sub lblPartialURL_DoubleClick(sender As Object, e As EventArgs) Handles lblPartialURL.DoubleClick
        lblPartialURL.Visible = False
        txtPartialURL.Visible = True
        txtPartialURL.TabIndex = 2
    End Sub

    Private Sub txtPartialURL_DoubleClick(sender As Object, e As EventArgs) Handles txtPartialURL.DoubleClick
        lblPartialURL.Visible = True
        txtPartialURL.Visible = False
        txtPartialURL.TabIndex = 2
    End Sub

    ''' <summary>
    ''' Keeps the label in step with the box. An emptied box shows the default suffix only under
    ''' m_bXPTrack; otherwise the label keeps its previous text.
    ''' </summary>
    Private Sub txtPartialURL_TextChanged(sender As Object, e As EventArgs) Handles txtPartialURL.TextChanged
        If txtPartialURL.Text = "" Then
            If (m_bXPTrack) Then
                lblPartialURL.Text = ".tracksite.example"
            End If
        Else
            lblPartialURL.Text = txtPartialURL.Text
        End If
    End Sub

    Private Function buildURI()
        Dim sProtocol As String = "http"
        If chkUseHttps.Checked Then
            sProtocol = "https"
        End If

        Return ($"{sProtocol}://{GetServerAddress()}:{nudPort.Value}")
    End Function
    ''' <summary>
    ''' New entries go on top. Once the text passes 10000 characters, only its first 500 characters
    ''' (the most recent lines) are kept, under a truncation notice.
    ''' </summary>
    Private Sub writeToLog(sWrite As String)
        txtSyncLog.Text = sWrite & vbCrLf & txtSyncLog.Text
        If txtSyncLog.Text.Length > 10000 Then
            txtSyncLog.Text = txtSyncLog.Text.Substring(0, 500)
            txtSyncLog.Text = "Sync Log Trucated" & vbCrLf & txtSyncLog.Text
        End If
    End Sub

    ''' <summary>
    ''' Lists every table except the one named exactly "settings", so a reset keeps the settings
    ''' table. Remove is case-sensitive and drops only the first match.
    ''' </summary>
    Private Function GetTableList() As List(Of String)
        Dim lReturn As New List(Of String)
        Dim sSQL As String = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES"
        Dim oTable As DataTable = m_DB.GetDb.GetDataTableBySQL(sSQL, Nothing, Nothing, "")
        For Each orow As DataRow In oTable.Rows
            lReturn.Add(orow.Item("TABLE_NAME"))
        Next
        lReturn.Remove("settings")
        Return lReturn
    End Function
    ''' <summary>
    ''' Joins the IDs of all processors in enumeration order; a processor without the property adds
    ''' nothing.
    ''' </summary>
    Private Function GetProcessorId() As String
        Dim processorId As String = ""
        Using searcher As New ManagementObjectSearcher("SELECT * FROM Win32_Processor")
            For Each queryObj As ManagementObject In searcher.Get()
                processorId += queryObj("ProcessorId")?.ToString()
            Next
        End Using
        Return processorId
    End Function
    Private Function GetMotherboardId() As String
        Dim motherboardID As String = ""
        'For reasons behind the removal of AND concatenate from below code see: 
        'https://www.devx.com/vb/machine-id-compatibility-issues/
        Using searcher As New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
            For Each queryObj As ManagementObject In searcher.Get()
                motherboardID += queryObj("SerialNumber")?.ToString()
            Next
        End Using
        Return motherboardID
    End Function
    ''' <summary>
    ''' Each of the 32 hash bytes becomes two lowercase hex digits (byte 10 gives "0a"), so the
    ''' result is 64 characters long.
    ''' </summary>
    Private Function ComputeHash(input As String) As String
        'Alternative explanation of code see: https://www.devx.com/vb/machine-id-compatibility-issues/
        Using sha256Hash As SHA256 = SHA256.Create()
            Dim bytes As Byte() = sha256Hash.ComputeHash(Encoding.UTF8.GetBytes(input))
            Dim builder As New StringBuilder()
            For Each b As Byte In bytes
                builder.Append(b.ToString("x2"))
            Next
            Return builder.ToString()
        End Using
    End Function
    ''' <summary>
    ''' Splits the stored address at its first dot, so "abc.site.net" gives tenant "abc" and suffix
    ''' ".site.net". The suffix keeps the dot because GetServerAddress rejoins the parts by plain
    ''' concatenation. An address without a dot fills only the tenant box.
    ''' </summary>
    Private Sub FillTenantAndAddressFromServerAddress()
        'Set the tenant box and address box data
        If String.IsNullOrEmpty(m_sServerAddress) Then
            If m_bXPTrack Then
                txtTenant.Text = ""
                txtPartialURL.Text = ".tracksite.example"
            Else
                txtTenant.Text = "localhost"
                txtPartialURL.Text = ""
            End If
        Else
            If Not m_sServerAddress.Contains(".") Then
                txtTenant.Text = m_sServerAddress
            Else
                txtTenant.Text = m_sServerAddress.Substring(0, m_sServerAddress.IndexOf("."))
                txtPartialURL.Text = m_sServerAddress.Substring(m_sServerAddress.IndexOf("."), m_sServerAddress.Length - m_sServerAddress.IndexOf("."))
            End If

        End If
    End Sub
    Private Function GetServerAddress() As String
        Return txtTenant.Text & txtPartialURL.Text
    End Function

    ''' <summary>
    ''' Only the tenant box is checked here. The result is discarded because checkServer already
    ''' logs the outcome.
    ''' </summary>
    Private Async Sub btnCheckServer_Click(sender As Object, e As EventArgs) Handles btnCheckServer.Click
        If String.IsNullOrWhiteSpace(txtTenant.Text) Then
            MsgBox("Server Address is empty")
            txtTenant.Focus()
            Exit Sub
        End If

        Dim bReturn As Boolean = Await checkServer()
    End Sub

    Private Async Sub btnConnectOrReset_Click(sender As Object, e As EventArgs) Handles btnConnectOrReset.Click
        If btnConnectOrReset.Text = "Connect" Then
            Dim bReturn As Boolean = Await ConnectToServer()
            ' On success the credential is set, so initializeForm switches the form to Reset mode
            ' before it closes, and ShowSettingsDialog then returns OK.
            If bReturn Then
                initializeForm()
                Me.Close()
            End If
        ElseIf btnConnectOrReset.Text = "Reset" Then
            ' All tables are truncated inside one transaction. A negative result from any
            ' statement throws, which skips the commit and the settings reset below.
            If MsgBox("Are you sure that you want to reset?  This will clear all data from the database.", vbYesNo) = MsgBoxResult.Yes Then
                Dim sMsg As String = ""
                Dim dbCon As Data.Common.DbConnection = Nothing
                Dim dbTrans As Data.Common.DbTransaction = Nothing
                Try
                    dbCon = m_DB.GetDb.CreateDbConnection(sMsg)
                    dbCon.Open()
                    dbTrans = dbCon.BeginTransaction
                    'Drop Data
                    Dim sSQL As String = "TRUNCATE TABLE {0}"
                    For Each s As String In GetTableList()
                        Dim sCommand As String = String.Format(sSQL, s)
                        If m_DB.GetDb.ExecuteNonQuery(sCommand, sMsg, dbCon, dbTrans) < 0 Then
                            Throw New Exception($"Failed to clear data in table- {s} Error- {sMsg}")
                        End If
                    Next
                    ' reset settings
                    dbTrans.Commit()
                    m_bDataReset = True
                    ' The reset values go to a fresh cSettings after InitializeSettings, not to
                    ' m_Settings. The address is blanked and the ports return to the profile
                    ' defaults.
                    Dim settings As New cSettings
                    settings.InitializeSettings(m_DB.GetDb)
                    settings.ServerAddress = ""
                    If m_bXPTrack Then
                        settings.ServerPort = 443
                        settings.WebSocketPort = 6001
                    Else
                        settings.ServerPort = 30001
                        settings.WebSocketPort = 30001
                    End If

                    settings.UseHttps = True
                    settings.Credential = ""
                    settings.ReaderID = -1
                    settings.SSLWebSocket = False
                Catch ex As Exception
                    writeToLog($"Failed to Clear Database: {ex.Message}")
                    ' A committed transaction has no connection left and cannot be rolled back.
                    If dbTrans IsNot Nothing AndAlso dbTrans.Connection IsNot Nothing Then
                        dbTrans.Rollback()
                    End If
                Finally
                    If dbTrans IsNot Nothing Then
                        dbTrans.Dispose()
                        dbTrans = Nothing
                    End If
                    If dbCon IsNot Nothing Then
                        If dbCon.State <> ConnectionState.Closed Then dbCon.Close()
                        dbCon.Dispose() : dbCon = Nothing
                    End If
                End Try
                ' These fields are cleared even if clearing the database failed, so the form
                ' always returns to Connect mode. The reader GUID and name are kept, so
                ' reconnecting reuses the same identity.
                m_sCredential = ""
                m_sServerAddress = ""
                m_iServerPort = -1
                m_bUseHttps = True
                m_iReaderID = -1
                initializeForm()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks username, password and client name in that order, logging and focusing the first
    ''' empty one. checkServer runs before GetCredential because it creates the g_HttpClient that
    ''' GetCredential posts through.
    ''' </summary>
    Private Async Function ConnectToServer() As Task(Of Boolean)
        If txtUsername.Text = "" Then
            writeToLog("Username Required")
            txtUsername.Focus()
            Return False
        End If
        If txtPassword.Text = "" Then
            writeToLog("Password Required")
            txtPassword.Focus()
            Return False
        End If
        If txtClientName.Text = "" Then
            writeToLog("Client Name Required")
            txtClientName.Focus()
            Return False
        End If

        Dim bServerCheck As Boolean = Await checkServer()
        If bServerCheck Then
            ' This holds only the tenant until a successful GetCredential replaces it with tenant
            ' plus suffix.
            m_sServerAddress = txtTenant.Text
            m_iServerPort = nudPort.Value
            m_bUseHttps = chkUseHttps.Checked
            Dim sCred As String = Await GetCredential(txtUsername.Text, txtPassword.Text, txtClientName.Text, txtGuid.Text)
            ' GetCredential returns the raw reply on success, or a "Failed to get Credential"
            ' message otherwise. This test matches "success" in any case.
            If Not sCred.ToLower.Contains("success") Then
                bServerCheck = False
                writeToLog("Client Setup Failed: " & sCred)
            Else
                bServerCheck = True
            End If
        End If
        Return bServerCheck
    End Function
    Public Async Function GetCredential(sLogin As String, sPass As String, sReaderName As String, sGUID As String) As Task(Of String)
        Dim sResponse As String = ""
        Dim sAddr = $"/reader_setup/"
        ' Each value is escaped with Uri.EscapeDataString, so an & or = inside a password cannot
        ' split the form fields.
        Dim sBody = $"badge_no={Uri.EscapeDataString(sLogin)}&pass={Uri.EscapeDataString(sPass)}&guid={Uri.EscapeDataString(sGUID)}&name={Uri.EscapeDataString(sReaderName)}"
        Try
            sResponse = Await g_HttpClient.HttpPost(buildURI() & sAddr, sBody, True)
            ' Any reply containing "success" counts as registered. The body is read as JSON first,
            ' and ParseURL is used only when deserialization throws.
            If sResponse.ToLower.Contains("success") = True Then
                Dim bSuccess As Boolean = False
                Try
                    Dim rM As ResponseMessage = JsonConvert.DeserializeObject(Of ResponseMessage)(sResponse)
                    m_sCredential = rM.Credential
                    m_iReaderID = rM.reader_id
                    bSuccess = True
                Catch ex As Exception
                End Try
                If Not bSuccess Then
                    ' CInt throws if reader_id is missing or not numeric, and the outer Catch
                    ' turns that into a "Failed to get Credential" message before the
                    ' credential is taken.
                    m_iReaderID = CInt(ParseURL(sResponse, "reader_id"))
                    m_sCredential = ParseURL(sResponse, "credential")
                End If

                ' The full address, port, scheme, name and GUID are copied into m_Settings only
                ' after a credential has been taken.
                m_sServerAddress = GetServerAddress()
                m_Settings.ServerAddress = m_sServerAddress
                m_Settings.ServerPort = nudPort.Value
                m_Settings.UseHttps = chkUseHttps.Checked
                m_Settings.ReaderName = txtClientName.Text
                m_Settings.ReaderGuid = txtGuid.Text
                m_Settings.Credential = m_sCredential
                m_Settings.ReaderID = m_iReaderID
            Else
                sResponse = "Failed to get Credential: " & sResponse
            End If
        Catch ex As Exception
            sResponse = "Failed to get Credential: " & ex.Message
        End Try

        Return sResponse
    End Function

    ''' <summary>
    ''' Creates the shared client on first use, then sends a GET to the base URI. A reply containing
    ''' "HttpGet Error" counts as a failure, and any other non-empty reply counts as the server
    ''' being found.
    ''' </summary>
    Public Async Function checkServer() As Task(Of Boolean)
        Dim sResponse As String = ""
        Dim bOK As Boolean = False

        If g_HttpClient Is Nothing Then
            g_HttpClient = New cHTTPClient
        End If
        sResponse = Await g_HttpClient.HttpGet(buildURI())
        If Not String.IsNullOrEmpty(sResponse) Then
            If Not sResponse.Contains("HttpGet Error") Then
                'Everything seems to be ok!
                bOK = True
                sResponse = "Server Found"
                writeToLog(sResponse)
            Else
                bOK = False
                writeToLog("Failed to find server at: " & buildURI())
            End If
        Else
            ' No response from server which is consider goodness.
            bOK = True
            writeToLog("Cannot connect to server but no error found")
        End If
        Return bOK
    End Function

End Class

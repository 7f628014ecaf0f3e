<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtTenant = New System.Windows.Forms.TextBox()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkUseHttps = New System.Windows.Forms.CheckBox()
        Me.btnConnectOrReset = New System.Windows.Forms.Button()
        Me.txtSyncLog = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.lblConnectionState = New System.Windows.Forms.Label()
        Me.txtGuid = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtClientName = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.nudPort = New System.Windows.Forms.NumericUpDown()
        Me.btnCheckServer = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtPartialURL = New System.Windows.Forms.TextBox()
        Me.lblPartialURL = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(214, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Tenant"
        '
        'txtTenant
        '
        Me.txtTenant.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtTenant.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTenant.Location = New System.Drawing.Point(3, 61)
        Me.txtTenant.Name = "txtTenant"
        Me.txtTenant.Size = New System.Drawing.Size(214, 26)
        Me.txtTenant.TabIndex = 1
        Me.txtTenant.Text = "ralvaria"
        '
        'txtUsername
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtUsername, 3)
        Me.txtUsername.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtUsername.Enabled = False
        Me.txtUsername.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUsername.Location = New System.Drawing.Point(3, 255)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(579, 26)
        Me.txtUsername.TabIndex = 80
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(3, 232)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(214, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Username"
        '
        'txtPassword
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtPassword, 3)
        Me.txtPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPassword.Enabled = False
        Me.txtPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassword.Location = New System.Drawing.Point(3, 308)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(579, 26)
        Me.txtPassword.TabIndex = 90
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 285)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(214, 20)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Password"
        '
        'chkUseHttps
        '
        Me.chkUseHttps.AutoSize = True
        Me.chkUseHttps.Checked = True
        Me.chkUseHttps.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseHttps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkUseHttps.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseHttps.Location = New System.Drawing.Point(3, 94)
        Me.chkUseHttps.Name = "chkUseHttps"
        Me.chkUseHttps.Size = New System.Drawing.Size(214, 29)
        Me.chkUseHttps.TabIndex = 50
        Me.chkUseHttps.Text = "Use HTTPS"
        Me.chkUseHttps.UseVisualStyleBackColor = True
        '
        'btnConnectOrReset
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.btnConnectOrReset, 3)
        Me.btnConnectOrReset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnConnectOrReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConnectOrReset.Location = New System.Drawing.Point(3, 341)
        Me.btnConnectOrReset.Name = "btnConnectOrReset"
        Me.btnConnectOrReset.Size = New System.Drawing.Size(579, 29)
        Me.btnConnectOrReset.TabIndex = 100
        Me.btnConnectOrReset.Text = "Connect and Get Credential"
        Me.btnConnectOrReset.UseVisualStyleBackColor = True
        '
        'txtSyncLog
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtSyncLog, 3)
        Me.txtSyncLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSyncLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSyncLog.Location = New System.Drawing.Point(3, 396)
        Me.txtSyncLog.Multiline = True
        Me.txtSyncLog.Name = "txtSyncLog"
        Me.txtSyncLog.Size = New System.Drawing.Size(579, 151)
        Me.txtSyncLog.TabIndex = 110
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 373)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(214, 20)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Sync Log"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TableLayoutPanel1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(585, 550)
        Me.Panel1.TabIndex = 11
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 37.60684!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.55556!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 26.56184!))
        Me.TableLayoutPanel1.Controls.Add(Me.pnlTop, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtGuid, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 13)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.btnConnectOrReset, 0, 12)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.txtPassword, 0, 11)
        Me.TableLayoutPanel1.Controls.Add(Me.txtUsername, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 10)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtClientName, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.txtTenant, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.nudPort, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCheckServer, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.chkUseHttps, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSyncLog, 0, 14)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 1, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 15
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 33.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(585, 550)
        Me.TableLayoutPanel1.TabIndex = 12
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.Chartreuse
        Me.TableLayoutPanel1.SetColumnSpan(Me.pnlTop, 3)
        Me.pnlTop.Controls.Add(Me.lblConnectionState)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(3, 3)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(579, 32)
        Me.pnlTop.TabIndex = 11
        '
        'lblConnectionState
        '
        Me.lblConnectionState.AutoSize = True
        Me.lblConnectionState.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConnectionState.Location = New System.Drawing.Point(3, 6)
        Me.lblConnectionState.Name = "lblConnectionState"
        Me.lblConnectionState.Size = New System.Drawing.Size(133, 20)
        Me.lblConnectionState.TabIndex = 11
        Me.lblConnectionState.Text = "Connection State"
        '
        'txtGuid
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtGuid, 3)
        Me.txtGuid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtGuid.Enabled = False
        Me.txtGuid.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGuid.Location = New System.Drawing.Point(3, 202)
        Me.txtGuid.Name = "txtGuid"
        Me.txtGuid.ReadOnly = True
        Me.txtGuid.Size = New System.Drawing.Size(579, 26)
        Me.txtGuid.TabIndex = 17
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(3, 179)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(214, 20)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Guid"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(431, 38)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(151, 20)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Port"
        '
        'txtClientName
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtClientName, 3)
        Me.txtClientName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtClientName.Enabled = False
        Me.txtClientName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClientName.Location = New System.Drawing.Point(3, 149)
        Me.txtClientName.Name = "txtClientName"
        Me.txtClientName.Size = New System.Drawing.Size(579, 26)
        Me.txtClientName.TabIndex = 70
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 126)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(214, 20)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Name"
        '
        'nudPort
        '
        Me.nudPort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.nudPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudPort.Location = New System.Drawing.Point(431, 61)
        Me.nudPort.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.nudPort.Name = "nudPort"
        Me.nudPort.Size = New System.Drawing.Size(151, 26)
        Me.nudPort.TabIndex = 40
        Me.nudPort.Value = New Decimal(New Integer() {443, 0, 0, 0})
        '
        'btnCheckServer
        '
        Me.btnCheckServer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCheckServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCheckServer.Location = New System.Drawing.Point(431, 94)
        Me.btnCheckServer.Name = "btnCheckServer"
        Me.btnCheckServer.Size = New System.Drawing.Size(151, 29)
        Me.btnCheckServer.TabIndex = 60
        Me.btnCheckServer.Text = "Check Server"
        Me.btnCheckServer.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.txtPartialURL)
        Me.Panel2.Controls.Add(Me.lblPartialURL)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(223, 61)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(202, 27)
        Me.Panel2.TabIndex = 18
        '
        'txtPartialURL
        '
        Me.txtPartialURL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPartialURL.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtPartialURL.Location = New System.Drawing.Point(0, 0)
        Me.txtPartialURL.Name = "txtPartialURL"
        Me.txtPartialURL.Size = New System.Drawing.Size(202, 26)
        Me.txtPartialURL.TabIndex = 10
        '
        'lblPartialURL
        '
        Me.lblPartialURL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPartialURL.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartialURL.Location = New System.Drawing.Point(0, 0)
        Me.lblPartialURL.Name = "lblPartialURL"
        Me.lblPartialURL.Size = New System.Drawing.Size(202, 27)
        Me.lblPartialURL.TabIndex = 1
        Me.lblPartialURL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(585, 550)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "frmSettings"
        Me.ShowIcon = False
        Me.Text = "Settings"
        Me.Panel1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        CType(Me.nudPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents txtTenant As TextBox
    Friend WithEvents txtUsername As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtPassword As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents chkUseHttps As CheckBox
    Friend WithEvents btnConnectOrReset As Button
    Friend WithEvents txtSyncLog As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents pnlTop As Panel
    Friend WithEvents lblConnectionState As Label
    Friend WithEvents btnCheckServer As Button
    Friend WithEvents nudPort As NumericUpDown
    Friend WithEvents Label5 As Label
    Friend WithEvents txtClientName As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtGuid As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents txtPartialURL As Windows.Forms.TextBox
    Friend WithEvents lblPartialURL As Windows.Forms.Label
End Class

' Shows a log text box that other threads write to: the Load handler builds it to fill the form,
' WriteMessage hands each message to the UI thread, and a user close only hides the form so the
' log survives.
Imports Ralvaria.Forms

Public Class frmUpdateLists
    Private Delegate Sub writeMessageDelegate(sMessage As String, lvl As modDatabaseSync.LOG_LEVEL)

    Public Sub WriteMessage(ByVal sMessage As String, lvl As modDatabaseSync.LOG_LEVEL)
        'Threading safe call, this writes to the docking panel (that belongs to another thread)
        If (Me.Visible) Then
            If (Me.InvokeRequired) Then
                ' Invoke waits until the UI thread runs WriteMessage again with the same
                ' arguments.
                Me.Invoke(New writeMessageDelegate(AddressOf WriteMessage), New Object() {sMessage, lvl})
            Else
                ' Messages sent while the form is hidden or before Load are dropped.
                If rtbUpdateLists IsNot Nothing Then
                    rtbUpdateLists.Log(sMessage, lvl)
                End If
            End If
        End If
    End Sub

    Private WithEvents rtbUpdateLists As CustomLogTextBox

    Private Sub frmUpdateLists_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.WindowState = FormWindowState.Normal
        rtbUpdateLists = New CustomLogTextBox
        rtbUpdateLists.Dock = DockStyle.Fill
        Me.Controls.Add(rtbUpdateLists)
    End Sub

    Private Sub frmUpdateLists_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only user closes are cancelled; other close reasons let the form close.
        If (e.CloseReason = CloseReason.UserClosing) Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

End Class

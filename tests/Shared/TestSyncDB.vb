''' <summary>The caller's part of cSyncDB, as a host program writes it: the zones and users lists (with users' pictures) enabled beside the client's own tables.</summary>
Public Class TestSyncDB
    Inherits cSyncDB
    Public MigrationVersion As Integer = 1
    Public ReadOnly MigrationsRun As New List(Of Integer)

    Public Sub New(sPath As String)
        MyBase.New(sPath)
        m_AllTables.zones.IsEnabled = True
        m_AllTables.users.IsEnabled = True
        m_AllTables.users_pictures.IsEnabled = True
    End Sub

    Protected Overrides Function GetMigrationVersion() As Integer
        Return MigrationVersion
    End Function

    Protected Overrides Function RunMigration(iDbVersion As Integer, ByRef sErr As String) As Boolean
        MigrationsRun.Add(iDbVersion)
        Return True
    End Function
End Class

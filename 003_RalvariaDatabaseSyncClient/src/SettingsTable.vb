''' <summary>
''' Maps settings as name/value string pairs; it is enabled at construction and excluded from sync.
''' </summary>
Public Class SettingsTable
    Inherits GenericTable

    Public Sub New()
        IsEnabled = True
    End Sub

    <DBTypeString()> Public name As String
    <DBTypeString()> Public value As String

    Public Overrides Function getTableName() As String
        Return "settings"
    End Function

    Public Overrides Function IsSyncTable() As Boolean
        Return False
    End Function

End Class

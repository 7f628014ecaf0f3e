''' <summary>
''' Maps versions as name/version string pairs; it is enabled at construction and excluded from
''' sync.
''' </summary>
Public Class VersionsTable
    Inherits GenericTable

    Public Sub New()
        IsEnabled = True
    End Sub

    <DBTypeString()> Public name As String
    ''' <summary>
    ''' iSize:=255 matches the size used when no size is given.
    ''' </summary>
    <DBTypeString(iSize:=255)> Public version As String

    Public Overrides Function getTableName() As String
        Return "versions"
    End Function

    Public Overrides Function IsSyncTable() As Boolean
        Return False
    End Function

End Class

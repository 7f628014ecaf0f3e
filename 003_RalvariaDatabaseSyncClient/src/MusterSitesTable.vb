''' <summary>
''' Maps muster_sites; apart from id and deleted_at, it holds only a name.
''' </summary>
Public Class MusterSitesTable
    Inherits GenericTable

    <DBTypeString()> Public name As String

    Public Overrides Function getTableName() As String
        Return "muster_sites"
    End Function

End Class

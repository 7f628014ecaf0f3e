''' <summary>
''' Maps users_pictures, one IMAGE column keyed by user_id, and opts out of sync.
''' </summary>
Public Class UsersPicturesTable
    Inherits GenericTable

    <DBTypeInteger()> Public user_id As Integer
    <DBTypeImage()> Public picture As Image

    Public Overrides Function getTableName() As String
        Return "users_pictures"
    End Function

    Public Overrides Function IsSyncTable() As Boolean
        Return False
    End Function

End Class

''' <summary>
''' Maps logins_ntids, pairing a login_id with ntid and sid strings stored as VARCHAR(255).
''' </summary>
<DBTableVersion(iTableVersion:=2)>
Public Class LoginsNtidsTable
    Inherits GenericTable

    <DBTypeInteger()> Public login_id As Integer
    <DBTypeString()> Public ntid As String
    <DBTypeString()> Public sid As String

    Public Overrides Function getTableName() As String
        Return "logins_ntids"
    End Function

End Class

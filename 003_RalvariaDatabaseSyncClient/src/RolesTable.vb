''' <summary>
''' Represents the authorization levels for various users
''' </summary>
<DBTableVersion(iTableVersion:=1)>
Public Class RolesTable
    Inherits GenericTable

    ''' <summary>
    ''' iSize caps role names at 55 characters, shorter than the 255 default used elsewhere.
    ''' </summary>
    <DBTypeString(iSize:=55)> Public name As String
    ''' <summary>
    ''' Indicates an elevated role for kiosk usage.  Admin's can access device logs, synchronization settings, etc.
    ''' </summary>
    <DBTypeBoolean()> Public is_admin As Boolean

    Public Overrides Function getTableName() As String
        Return "roles"
    End Function

End Class

''' <summary>
''' Each value and status is stored as VARCHAR(255) text whatever the UDF, so numbers or dates are
''' kept as strings.
''' </summary>
<DBTableVersion(iTableVersion:=1)>
Public Class UsersUdfsTable
    Inherits GenericTable

    ''' <summary>
    ''' User this record applies to
    ''' </summary>
    <DBTypeInteger()> Public user_id As Integer

    ''' <summary>
    ''' UDF that we are setting a value for
    ''' </summary>
    <DBTypeInteger()> Public udf_id As Integer

    ''' <summary>
    ''' Value for user udf
    ''' </summary>
    <DBTypeString()> Public value As String

    ''' <summary>
    ''' Status of this udf
    ''' </summary>
    <DBTypeString()> Public status As String

    ''' <summary>
    ''' Indicates whether or not this record was created on this client and thus needs to be pushed to the server in the next call
    ''' </summary>
    <DBTypeBoolean(bDefault:=False)> Public created_locally As Boolean

    Public Overrides Function getTableName() As String
        Return "users_udfs"
    End Function

End Class

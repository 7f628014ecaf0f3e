''' <summary>
''' Maps udfs, where each row holds only a name besides the base columns.
''' </summary>
<DBTableVersion(iTableVersion:=1)>
Public Class UdfsTable
    Inherits GenericTable

    <DBTypeString()> Public name As String

    Public Overrides Function getTableName() As String
        Return "udfs"
    End Function

End Class

<DBTableVersion(iTableVersion:=1)>
Public Class ReadersTable
    Inherits GenericTable

    ''' <summary>
    ''' Enabled on creation; the base constructor would otherwise leave IsEnabled False.
    ''' </summary>
    Public Sub New()
        IsEnabled = True
    End Sub

    <DBTypeString()> Public name As String

    ''' <summary>
    ''' Externally generated unique ID for this reader
    ''' </summary>
    <DBTypeString()> Public guid As String
    ''' <summary>
    ''' No bDefault is given, so this BIT column gets no NOT NULL clause.
    ''' </summary>
    <DBTypeBoolean()> Public created_locally As Boolean
    <DBTypeInteger()> Public profile_id As Integer
    <DBTypeInteger()> Public door_id As Integer

    Public Overrides Function getTableName() As String
        Return "readers"
    End Function

End Class

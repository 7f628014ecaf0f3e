''' <summary>
''' Maps rows of the users_ntids table onto public fields, each tagged with its column type, at
''' table version 1.
''' </summary>
<DBTableVersion(iTableVersion:=1)>
Public Class UsersNtidsTable
    Inherits GenericTable

#Region "Schema"

    <DBTypeInteger> Public user_id As Integer
    <DBTypeString> Public ntid As String
    <DBTypeString> Public sid As String

#End Region

    ''' <summary>
    ''' Overrides GenericTable to supply the fixed table name "users_ntids" for this class.
    ''' </summary>
    Public Overrides Function getTableName() As String
        Return "users_ntids"
    End Function


    Public Sub New()

    End Sub

End Class

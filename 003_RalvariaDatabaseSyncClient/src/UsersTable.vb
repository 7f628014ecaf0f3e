''' <summary>
''' Maps users: first and last names, role, employee number and company, with the short fields sized
''' VARCHAR(55).
''' </summary>
Public Class UsersTable
    Inherits GenericTable

    <DBTypeString()> Public first_name As String
    <DBTypeString()> Public last_name As String
    <DBTypeString(iSize:=55)> Public mi_name As String
    <DBTypeInteger()> Public role_id As Integer
    <DBTypeString(iSize:=55)> Public employee_no As String 'This is usually corporate ID
    <DBTypeInteger()> Public company_id As Integer
    ''' <summary>
    ''' No bDefault is given, so this is a nullable BIT with no DEFAULT clause.
    ''' </summary>
    <DBTypeBoolean()> Public created_locally As Boolean

    Public Overrides Function getTableName() As String
        Return "users"
    End Function

End Class

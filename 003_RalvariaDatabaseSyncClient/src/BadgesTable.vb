''' <summary>
''' Maps the badges table; the CREATE statement builder reads only field attributes, not this
''' class-level version attribute.
''' </summary>
<DBTableVersion(iTableVersion:=2)>
Public Class BadgesTable
    Inherits GenericTable

    <DBTypeInteger()> Public user_id As Integer
    <DBTypeString()> Public badge_no As String
    ''' <summary>
    ''' iSize:=55 yields VARCHAR(55) in place of the 255 default.
    ''' </summary>
    <DBTypeString(iSize:=55)> Public facility_code As String
    <DBTypeString()> Public invalid As String
    <DBTypeInteger()> Public badge_type_id As Integer

    Public Overrides Function getTableName() As String
        Return "badges"
    End Function

End Class

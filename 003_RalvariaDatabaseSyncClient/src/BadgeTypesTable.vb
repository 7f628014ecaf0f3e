''' <summary>
''' Maps the badge_types table: a name plus four flags.
''' </summary>
Public Class BadgeTypesTable
    Inherits GenericTable

    <DBTypeString()> Public name As String
    ''' <summary>
    ''' bDefault:=False makes each of these four flags a BIT NOT NULL DEFAULT 0 column.
    ''' </summary>
    <DBTypeBoolean(bDefault:=False)> Public is_uhf As Boolean
    <DBTypeBoolean(bDefault:=False)> Public temporary As Boolean
    <DBTypeBoolean(bDefault:=False)> Public visitor As Boolean
    <DBTypeBoolean(bDefault:=False)> Public guest As Boolean

    Public Overrides Function getTableName() As String
        Return "badge_types"
    End Function

End Class

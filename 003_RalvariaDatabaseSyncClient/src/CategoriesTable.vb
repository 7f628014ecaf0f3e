''' <summary>
''' Maps the categories table, with name and code as VARCHAR(255) columns.
''' </summary>
Public Class CategoriesTable
    Inherits GenericTable

    <DBTypeString()> Public name As String
    <DBTypeString()> Public code As String

    Public Overrides Function getTableName() As String
        Return "categories"
    End Function
End Class

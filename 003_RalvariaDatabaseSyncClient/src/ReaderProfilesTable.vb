''' <summary>
''' Maps reader_profiles, a name plus unbounded TEXT json_settings; the table is enabled at
''' construction.
''' </summary>
Public Class ReaderProfilesTable
    Inherits GenericTable

    Public Sub New()
        IsEnabled = True
    End Sub

    <DBTypeString()> Public name As String
    <DBTypeText()> Public json_settings As String

    Public Overrides Function getTableName() As String
        Return "reader_profiles"
    End Function

End Class

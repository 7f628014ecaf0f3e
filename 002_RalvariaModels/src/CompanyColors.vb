Imports System.Runtime.Serialization

''' <summary>
''' An entry of ReaderProfileData.company_validation_colors, kept in json_settings. Nothing here
''' reads its contents.
''' </summary>
<DataContract()>
Public Class CompanyColors
End Class

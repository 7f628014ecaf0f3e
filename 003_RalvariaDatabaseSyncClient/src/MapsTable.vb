Imports Ralvaria.Utilities

''' <summary>
''' Raising this version makes the next migration drop and recreate the "maps" table, losing its
''' rows. That name is used for the drop and for the DBVersion property.
''' </summary>
<DBTableVersion(iTableVersion:=1)>
Public Class MapsTable
    Inherits GenericTable

    <DBTypeString()> Public name As String
    <DBTypeText()> Public description As String
    <DBTypeDecimal()> Public height As Decimal
    <DBTypeDecimal()> Public width As Decimal

    <DBTypeString()> Public google_map_json As String
    <DBTypeText()> Public reference_points As String

    <DBTypeString()> Public clockwise_rotation_to_north_alignment As String

    <DBTypeDecimal()> Public meters_per_pixel As Decimal 'may need to cater for different ones?

    'this is the scaled image so what it is drawn in the GIS - can still add all the extras in the form of vectors to the GIS
    <DBTypeImage()> Public ba_image As Image

    Overrides Function getTableName() As String
        Return "maps"
    End Function
End Class

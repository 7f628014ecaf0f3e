' Holds one map record for serialization and fills it from a DataRow. Fill lets the base class
' load its part first, then copies each column, turning null text into an empty string and null
' numbers into -1. It keeps the image bytes only when the column holds a byte array. Every column
' Fill reads must exist in the row, since the indexer is used without a check.
Imports System.Runtime.Serialization

<ParentTable("maps", "created_at ASC", "name")>
<DataContract()>
Public Class MapData
    Inherits BaseData

    <DataMember()> Public name As String
    <DataMember()> Public description As String
    <DataMember()> Public height As Decimal
    <DataMember()> Public width As Decimal
    <DataMember()> Public google_map_json As String
    <DataMember()> Public reference_points As String
    <DataMember()> Public clockwise_rotation_to_north_alignment As String
    <DataMember()> Public meters_per_pixel As Decimal
    <DataMember()> Public ba_image() As Byte

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Fill is overridable, so this call runs the most derived override.
    ''' </summary>
    Public Sub New(ByVal dr As DataRow)
        Fill(dr)
    End Sub

    Public Overrides Function ToString() As String
        Return name
    End Function

    Public Overrides Sub Fill(ByVal dr As DataRow)
        MyBase.Fill(dr)

        name = NullToString(dr("name"), "")
        description = NullToString(dr("description"), "")
        ' height, width and meters_per_pixel are read through NullToDecimal, so a null column
        ' stores -1.
        height = NullToDecimal(dr("height"), -1)
        width = NullToDecimal(dr("width"), -1)
        google_map_json = NullToString(dr("google_map_json"), "")
        reference_points = NullToString(dr("reference_points"), "")
        clockwise_rotation_to_north_alignment = NullToString(dr("clockwise_rotation_to_north_alignment"), "")
        meters_per_pixel = NullToDecimal(dr("meters_per_pixel"), -1)
        ' Cleared first so a refilled instance does not keep an earlier image when the new row has
        ' none. A value that cannot be cast to Byte() is swallowed by the Catch and also leaves
        ' Nothing.
        ba_image = Nothing
        If dr("ba_image") IsNot Nothing AndAlso dr("ba_image") IsNot DBNull.Value Then
            Try
                ba_image = CType(dr("ba_image"), Byte())
            Catch ex As Exception
                ba_image = Nothing
            End Try
        End If

    End Sub

    Public Overrides Function GetSingularName() As String
        Return "Map"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Maps"
    End Function

End Class

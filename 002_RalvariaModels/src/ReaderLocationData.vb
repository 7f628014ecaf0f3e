' Holds one reader position record whose location is text of the form latitude,longitude. Fill
' turns semicolon separators into commas so the two getters can split on a comma. Unlike the other
' records, it sets its own fields before letting the base class fill its part.
Imports System.Runtime.Serialization

<ParentTable("reader_locations", "", "name")>
<DataContract()>
Public Class ReaderLocationData
    Inherits BaseData

    <DataMember()> Public reader_id As Integer = -1
    <DataMember()> Public location_lat_lng As String
    <DataMember()> Public timestamp As DateTime

    ''' <summary>
    ''' Takes the text before the first comma, parsed with a dot as the decimal mark. It throws when
    ''' location_lat_lng is Nothing or empty.
    ''' </summary>
    Public Function GetLatitude() As Double
        Return Double.Parse(location_lat_lng.Split(","c)(0), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Takes the second comma-separated piece. Text with no comma, such as an empty location,
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Public Function GetLongitude() As Double
        Return Double.Parse(location_lat_lng.Split(","c)(1), Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Sub New()
    End Sub
    Public Sub New(ByVal drReaderLocation As DataRow)
        Fill(drReaderLocation)
    End Sub

    Public Overrides Sub Fill(ByVal drReaderLocation As DataRow)
        reader_id = NullToInteger(drReaderLocation("reader_id"), -1)
        ' A null column becomes an empty string, which the getters cannot parse. Example:
        ' "51.5;-0.12" is stored as "51.5,-0.12", so GetLatitude returns 51.5 and GetLongitude
        ' returns -0.12.
        location_lat_lng = NullToString(drReaderLocation("location_lat_lng"), "").Replace(";", ",")
        If drReaderLocation.Table.Columns.Contains("timestamp") Then timestamp = NullToDate(drReaderLocation("timestamp"))
        MyBase.Fill(drReaderLocation)
    End Sub

    Public Overrides Function GetSingularName() As String
        Return "Reader Location"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Reader Locations"
    End Function

End Class

''' <summary>
''' Pairs a drawing-surface point with a latitude and longitude kept as raw text, and converts that
''' text to numbers only when GetGeoPoint is called. The constructor assigns all three values
''' through the properties, whose setters store the text as given without checking it.
''' </summary>
Public Class ReferencePoint
    Public Property point As PointF
    Private _ref_loc_lat As String
    Private _ref_loc_lng As String
    Public Property ref_loc_lat As String
        Get
            Return _ref_loc_lat
        End Get
        Set(ByVal value As String)
            _ref_loc_lat = value
        End Set
    End Property
    Public Property ref_loc_lng As String
        Get
            Return _ref_loc_lng
        End Get
        Set(ByVal value As String)
            _ref_loc_lng = value
        End Set
    End Property

    Public Sub New(ref_point As PointF, ref_loc_lat As String, ref_loc_lng As String)
        Me.point = ref_point
        Me.ref_loc_lat = ref_loc_lat
        Me.ref_loc_lng = ref_loc_lng
    End Sub
    ''' <summary>
    ''' X is latitude and Y is longitude. Text that fails Single.TryParse with a dot decimal mark
    ''' becomes -1 for that axis.
    ''' </summary>
    Public Function GetGeoPoint() As PointF
        Dim latitude As Single
        ' InvariantCulture with AllowThousands reads "1,234.5" as 1234.5 on any machine, and a
        ' comma-decimal string such as "12,5" is read as 125 rather than failing.
        If Not Single.TryParse(ref_loc_lat, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, latitude) Then
            latitude = -1
        End If

        Dim longitude As Single
        If Not Single.TryParse(ref_loc_lng, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, longitude) Then
            longitude = -1
        End If

        ' Each axis falls back on its own, so latitude "48.2" with longitude "abc" gives (48.2,
        ' -1).
        Return New PointF(latitude, longitude)
    End Function
End Class

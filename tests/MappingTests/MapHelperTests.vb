''' <summary>
''' Exercises the map helpers: converting between GPS coordinates and image points through three
''' reference points, latitude and longitude validation, zoom conversions, drawing zone boxes with
''' hit detection, and moving a label box off one it overlaps. The zoom and drawing tests call
''' SetOriginalImage, then ZoomImage, then the conversions or UpdateMap.
''' </summary>
Public Class MapHelperTests

    <Fact>
    Public Sub Gps_to_map_point_and_back_through_three_reference_points()
        Dim r0 As New ReferencePoint(New PointF(100, 100), "10", "20")
        Dim r1 As New ReferencePoint(New PointF(300, 100), "10", "22")
        Dim r2 As New ReferencePoint(New PointF(100, 300), "8", "20")
        Dim map As New MapInformation With {.refPoints = New Dictionary(Of Integer, ReferencePoint) From {{0, r0}, {1, r1}, {2, r2}}}
        ' Between the points, 2 degrees of longitude span 200 px in x and 2 degrees of latitude
        ' span 200 px in y, latitude falling downward; (9, 21) is 1 degree from r0 on each axis,
        ' so 100 + 100 = 200 for both.
        Dim p As PointF = map.GetMapPointFromGPSLatLong(9, 21)
        Assert.Equal(200, p.X, 2)
        Assert.Equal(200, p.Y, 2)
        ' The inverse through the same three points gives back (9, 21).
        Dim g As GeoCoordinate = getGeoCoordinateFromMapPoint(p, r0, r1, r2)
        Assert.Equal(9, g.Latitude, 4)
        Assert.Equal(21, g.Longitude, 4)
        Assert.Equal(New Point(200, 200), GeoToImage(getTransformFromRefPoints(r0, r1, r2), New GeoCoordinate(9, 21)))
        ' Stored coordinates use a dot whatever the machine's culture.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes decimals with a comma, so parsing "10.5" by the current culture would not
        ' give 10.5.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim r3 As New ReferencePoint(New PointF(100, 100), "10.5", "20.5")
            ' r3 replaces the first point with 10.5, 20.5 at the same pixel, so that pixel maps
            ' back to latitude 10.5.
            Assert.Equal(10.5, getGeoCoordinateFromMapPoint(r3.point, r3, r1, r2).Latitude, 4)
            ' X holds the latitude and Y the longitude.
            Assert.Equal(New PointF(10.5, 20.5), r3.GetGeoPoint)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' Without reference points the conversion throws; Assert.Throws requires exactly the
        ' Exception type, not a subclass.
        Assert.Throws(Of Exception)(Function() New MapInformation().GetMapPointFromGPSLatLong(9, 21))
    End Sub

    <Theory>
    <InlineData("90", "-180", True), InlineData("-90.0", "180", True), InlineData("90.01", "0", False), InlineData("0", "-180.5", False), InlineData("north", "0", False)>
    Public Sub ValidateLatLong_accepts_the_inclusive_bounds_only(sLat As String, sLng As String, bValid As Boolean)
        ' Both bounds are inclusive, a value just past either fails, and non-numeric text fails.
        Assert.Equal(bValid, ValidateLatLong(sLat, sLng))
    End Sub

    <Fact>
    Public Sub Zoom_conversions_pass_through_until_zoomed_then_scale_both_ways()
        Dim map As New MapInformation(), x, y As Integer
        map.SetOriginalImage(New Bitmap(2000, 1000))
        ' Before any ZoomImage call the conversion returns the coordinates unchanged.
        map.ConvertXYToZoomed(400, 200, x, y)
        Assert.Equal({400, 200}, {x, y})
        ' 50 percent halves the 2000x1000 original; the conversions then halve or double each
        ' coordinate.
        map.ZoomImage(50)
        Assert.Equal(New Size(1000, 500), map.GetZoomedImage.Size)
        map.ConvertXYToZoomed(400, 200, x, y)
        Assert.Equal({200, 100}, {x, y})
        map.ConvertZoomedToXY(200, 100, x, y)
        Assert.Equal({400, 200}, {x, y})
        Assert.Equal(New PointF(300, 150), map.ConvertPointToZoomed(New PointF(600, 300)))
        Assert.Equal(New PointF(600, 300), map.ConvertZoomedToPoint(New PointF(300, 150)))
    End Sub

    <Fact>
    Public Sub UpdateMap_draws_a_zone_box_where_the_conversions_put_it_and_hit_detection_finds_it()
        Dim img As New Bitmap(400, 300)
        Graphics.FromImage(img).Clear(Color.White)
        Dim map As New MapInformation()
        map.SetOriginalImage(img)
        ' At 50 the 400x300 image becomes 200x150, the picture box's size.
        map.ZoomImage(50)
        Dim zone As New MapZoneRect(New PointF(200, 100), New MapViewObjectData With {.name = "Hall"}, 5)
        map.lstMapZoneRect.Add(zone)
        Dim pb As New PictureBox With {.Size = New Size(200, 150)}
        Dim pnl As New Ralvaria.Controls.CustomPanel With {.Size = pb.Size}
        pnl.Controls.Add(pb)
        Dim sErr As String = ""
        map.UpdateMap(pnl, pb, 50, sErr)
        Assert.Equal("", sErr)
        ' The zone's point (200, 100) in original pixels lands at (100, 50) on the zoomed map.
        Dim at As PointF = map.ConvertPointToZoomed(zone.point)
        Dim shown As Bitmap = pb.Image
        ' Just above-left of the point is background; just below-right is the box's red, and 30 px
        ' further down its steel-blue part.
        Assert.Equal(Color.White.ToArgb, shown.GetPixel(at.X - 3, at.Y - 3).ToArgb)
        Assert.Equal(Color.Red.ToArgb, shown.GetPixel(at.X + 3, at.Y + 3).ToArgb)
        Assert.Equal(Color.SteelBlue.ToArgb, shown.GetPixel(at.X + 3, at.Y + 33).ToArgb)
        ' (150, 80) lies inside the drawn box, while (10, 10) lies in no box.
        Assert.Same(zone, map.HitDetectZoneRects(New Point(at.X + 50, at.Y + 30)))
        Assert.Null(map.HitDetectZoneRects(New Point(10, 10)))
        ' A redraw that cannot draw keeps the last map shown.
        Call New MapInformation().UpdateMap(pnl, pb, 50)
        ' The imageless map's redraw leaves pb.Image as it was, so the red pixel is still there.
        Assert.Equal(Color.Red.ToArgb, CType(pb.Image, Bitmap).GetPixel(at.X + 3, at.Y + 3).ToArgb)
        Assert.Equal(20, DrawDeMusterButton(pb, at, 40, 20).Height)
    End Sub

    <Fact>
    Public Sub AdjustRectanglePosition_moves_an_overlapping_box_down_else_right()
        Dim box As New RectangleF(50, 50, 100, 60)
        Dim taken As New List(Of RectangleF) From {box}
        ' The box overlaps the taken one; moving it down by its height 60 plus 5 gives y = 115,
        ' and its bottom, 175, fits within 300.
        Assert.Equal(New RectangleF(50, 115, 100, 60), MapUtils.AdjustRectanglePosition(box, taken, New PictureBox With {.Size = New Size(400, 300)}))
        ' With a 150 px box that bottom would fall outside, so it moves right instead: 50 + 100 +
        ' 5 = 155.
        Assert.Equal(New RectangleF(155, 50, 100, 60), MapUtils.AdjustRectanglePosition(box, taken, New PictureBox With {.Size = New Size(400, 150)}))
    End Sub
End Class

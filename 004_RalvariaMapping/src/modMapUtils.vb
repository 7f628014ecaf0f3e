' Shared constants and the math that links map pixels to latitude and longitude. Each of three
' reference points has a pixel position and latitude and longitude text. From them,
' CalculateAffineTransform fits an affine pixel-to-geo map, which ApplyAffineTransform applies and
' GeoToImage inverts; getMapPointFromGeoCoordinate instead fits the geo-to-pixel direction
' directly. CalculateGeoCoordinate is a two-point, axis-by-axis interpolation with no rotation.
' The remaining functions validate coordinate text, draw an icon into a picture box's image and
' test points against a picture box.
Imports System.Globalization
Imports System.Security.AccessControl
Imports Ralvaria.Models

Public Module modMapUtils

    Public Class MapZonePoint
        Public data As Ralvaria.Models.BaseData
        Public point As PointF
    End Class
    ''' <summary>
    ''' Limits which reference point keys UpdateMap draws, and matches the three colors below, which
    ''' are indexed by key.
    ''' </summary>
    Public Const MAX_REFERENCE_POINTS As Integer = 3
    Public ReadOnly m_mapRefPointColors As Color() = New Color() {Color.Red, Color.Green, Color.Blue}
    Public m_sImageFilter As String = "All Image Formats (*.png;*.bmp;*.jpg;*.jpeg;*.gif;*.tif)|*.png;*.bmp;*.jpg;*.jpeg;*.gif;*.tif|Bitmaps (*.bmp)|*.bmp|GIFs (*.gif)|*.gif|JPEGs (*.jpg)|*.jpg;*.jpeg|TIFs (*.tif)|*.tif"

    Public Function getGeoCoordinateFromMapPoint(targetPoint As PointF, ref1 As ReferencePoint, ref2 As ReferencePoint, ref3 As ReferencePoint) As GeoCoordinate
        Dim transform = getTransformFromRefPoints(ref1, ref2, ref3)
        Return ApplyAffineTransform(transform, targetPoint)
    End Function

    ''' <summary>
    ''' Pixel positions come from each point's point field. The result is the six coefficients of
    ''' lat = a*x + b*y + c and lon = d*x + e*y + f.
    ''' </summary>
    Public Function getTransformFromRefPoints(ref1 As ReferencePoint, ref2 As ReferencePoint, ref3 As ReferencePoint) As (Double, Double, Double, Double, Double, Double)
        ' Double.Parse reads the stored dot decimal mark on every machine and throws on text it
        ' cannot read.
        Dim rf1 As New GeoCoordinate(Double.Parse(ref1.ref_loc_lat, CultureInfo.InvariantCulture), Double.Parse(ref1.ref_loc_lng, CultureInfo.InvariantCulture))
        Dim rf2 As New GeoCoordinate(Double.Parse(ref2.ref_loc_lat, CultureInfo.InvariantCulture), Double.Parse(ref2.ref_loc_lng, CultureInfo.InvariantCulture))
        Dim rf3 As New GeoCoordinate(Double.Parse(ref3.ref_loc_lat, CultureInfo.InvariantCulture), Double.Parse(ref3.ref_loc_lng, CultureInfo.InvariantCulture))

        Return CalculateAffineTransform(ref1.point, rf1, ref2.point, rf2, ref3.point, rf3)
    End Function

    ''' <summary>
    ''' Interpolates each axis on its own: X drives longitude and Y drives latitude, so a rotated
    ''' map is not handled. Reference points sharing an X or a Y give a zero divisor, which in
    ''' Double division yields infinity or NaN rather than an exception. Example: (0,0) at 10,20 and
    ''' (100,100) at 11,22 put a target at (50,25) at latitude 10.25 and longitude 21.
    ''' </summary>
    Public Function CalculateGeoCoordinate(ByVal refPoint1 As Point, ByVal refGeoCoordinate1 As GeoCoordinate,
                                    ByVal refPoint2 As Point, ByVal refGeoCoordinate2 As GeoCoordinate,
                                    ByVal targetPoint As Point) As GeoCoordinate
        ' Calculate the difference in pixel coordinates between the two reference points
        Dim pixelDiffX As Integer = refPoint2.X - refPoint1.X
        Dim pixelDiffY As Integer = refPoint2.Y - refPoint1.Y

        ' Calculate the ratio of the target's pixel offset to the pixel difference
        Dim pixelToLongitudeRatio As Double = (targetPoint.X - refPoint1.X) / pixelDiffX
        Dim pixelToLatitudeRatio As Double = (targetPoint.Y - refPoint1.Y) / pixelDiffY

        ' Calculate the GPS coordinates for the target point
        Dim targetLatitude As Double = refGeoCoordinate1.Latitude + pixelToLatitudeRatio * (refGeoCoordinate2.Latitude - refGeoCoordinate1.Latitude)
        Dim targetLongitude As Double = refGeoCoordinate1.Longitude + pixelToLongitudeRatio * (refGeoCoordinate2.Longitude - refGeoCoordinate1.Longitude)

        Return New GeoCoordinate(targetLatitude, targetLongitude)
    End Function

    Public Function CalculateAffineTransform(ByVal p1 As PointF, ByVal g1 As GeoCoordinate,
                                             ByVal p2 As PointF, ByVal g2 As GeoCoordinate,
                                             ByVal p3 As PointF, ByVal g3 As GeoCoordinate) As (Double, Double, Double, Double, Double, Double)
        ' Solves three equations per output with Cramer's rule. The shared denominator is twice
        ' the signed area of the pixel triangle, so collinear or repeated points give zero and
        ' infinite or NaN coefficients. Example: pixels (0,0), (100,0) and (0,100) with latitudes
        ' 10, 11 and 9 give a denominator of 10000, a = 0.01, b = -0.01 and c = 10.
        Dim a As Double = (g1.Latitude * (p2.Y - p3.Y) + g2.Latitude * (p3.Y - p1.Y) + g3.Latitude * (p1.Y - p2.Y)) / (p1.X * (p2.Y - p3.Y) + p2.X * (p3.Y - p1.Y) + p3.X * (p1.Y - p2.Y))
        Dim b As Double = (g1.Latitude * (p3.X - p2.X) + g2.Latitude * (p1.X - p3.X) + g3.Latitude * (p2.X - p1.X)) / (p1.X * (p2.Y - p3.Y) + p2.X * (p3.Y - p1.Y) + p3.X * (p1.Y - p2.Y))
        Dim c As Double = g1.Latitude - a * p1.X - b * p1.Y
        Dim d As Double = (g1.Longitude * (p2.Y - p3.Y) + g2.Longitude * (p3.Y - p1.Y) + g3.Longitude * (p1.Y - p2.Y)) / (p1.X * (p2.Y - p3.Y) + p2.X * (p3.Y - p1.Y) + p3.X * (p1.Y - p2.Y))
        Dim e As Double = (g1.Longitude * (p3.X - p2.X) + g2.Longitude * (p1.X - p3.X) + g3.Longitude * (p2.X - p1.X)) / (p1.X * (p2.Y - p3.Y) + p2.X * (p3.Y - p1.Y) + p3.X * (p1.Y - p2.Y))
        Dim f As Double = g1.Longitude - d * p1.X - e * p1.Y
        Return (a, b, c, d, e, f)
    End Function

    Public Function ApplyAffineTransform(ByVal transform As (Double, Double, Double, Double, Double, Double), ByVal p As PointF) As GeoCoordinate
        Dim lat As Double = transform.Item1 * p.X + transform.Item2 * p.Y + transform.Item3
        Dim lon As Double = transform.Item4 * p.X + transform.Item5 * p.Y + transform.Item6
        Return New GeoCoordinate(lat, lon)
    End Function

    ''' <summary>
    ''' Inverts the pixel-to-geo transform by solving its 2x2 linear part. The determinant a*e - b*d
    ''' is zero for a degenerate transform. Results are rounded to whole pixels.
    ''' </summary>
    Public Function GeoToImage(ByVal transform As (Double, Double, Double, Double, Double, Double), ByVal geoPoint As GeoCoordinate) As Point
        Dim determinant As Double = transform.Item1 * transform.Item5 - transform.Item2 * transform.Item4
        Dim imageX As Double = (transform.Item5 * (geoPoint.Latitude - transform.Item3) - transform.Item2 * (geoPoint.Longitude - transform.Item6)) / determinant
        Dim imageY As Double = (transform.Item1 * (geoPoint.Longitude - transform.Item6) - transform.Item4 * (geoPoint.Latitude - transform.Item3)) / determinant
        Return New Point(CInt(imageX), CInt(imageY))
    End Function


    ''' <summary>
    ''' Fits image x and y as affine functions of latitude (X) and longitude (Y), using only the
    ''' first three entries of each array, and evaluates the fit at the target. All arithmetic is
    ''' Single, about seven significant digits. det is twice the signed area of the geo triangle and
    ''' is zero when the three geo points are collinear.
    ''' </summary>
    Public Function getMapPointFromGeoCoordinate(geoPoints As PointF(),
                                              imagePoints As PointF(),
                                              targetGeoPoint As PointF) As PointF
        Dim affineTransform(5) As Single

        Dim lat1 As Single = geoPoints(0).X
        Dim lng1 As Single = geoPoints(0).Y
        Dim lat2 As Single = geoPoints(1).X
        Dim lng2 As Single = geoPoints(1).Y
        Dim lat3 As Single = geoPoints(2).X
        Dim lng3 As Single = geoPoints(2).Y

        Dim img1_x As Single = imagePoints(0).X
        Dim img1_y As Single = imagePoints(0).Y
        Dim img2_x As Single = imagePoints(1).X
        Dim img2_y As Single = imagePoints(1).Y
        Dim img3_x As Single = imagePoints(2).X
        Dim img3_y As Single = imagePoints(2).Y

        Dim det As Single = lat1 * (lng2 - lng3) + lat2 * (lng3 - lng1) + lat3 * (lng1 - lng2)

        affineTransform(0) = (img1_x * (lng2 - lng3) + img2_x * (lng3 - lng1) + img3_x * (lng1 - lng2)) / det
        affineTransform(1) = (img1_x * (lat3 - lat2) + img2_x * (lat1 - lat3) + img3_x * (lat2 - lat1)) / det
        affineTransform(2) = (img1_x * (lat2 * lng3 - lat3 * lng2) + img2_x * (lat3 * lng1 - lat1 * lng3) + img3_x * (lat1 * lng2 - lat2 * lng1)) / det

        affineTransform(3) = (img1_y * (lng2 - lng3) + img2_y * (lng3 - lng1) + img3_y * (lng1 - lng2)) / det
        affineTransform(4) = (img1_y * (lat3 - lat2) + img2_y * (lat1 - lat3) + img3_y * (lat2 - lat1)) / det
        affineTransform(5) = (img1_y * (lat2 * lng3 - lat3 * lng2) + img2_y * (lat3 * lng1 - lat1 * lng3) + img3_y * (lat1 * lng2 - lat2 * lng1)) / det

        Dim lat As Single = targetGeoPoint.X
        Dim lng As Single = targetGeoPoint.Y

        Dim target_img_x As Single = affineTransform(0) * lat + affineTransform(1) * lng + affineTransform(2)
        Dim target_img_y As Single = affineTransform(3) * lat + affineTransform(4) * lng + affineTransform(5)

        Return New PointF(target_img_x, target_img_y)
    End Function

    ''' <summary>
    ''' Parses with the invariant culture, so a dot is the decimal mark. Bounds are inclusive, so 90
    ''' and -180 pass.
    ''' </summary>
    Public Function ValidateLatLong(latitudeStr As String, longitudeStr As String) As Boolean
        Dim latitude As Double
        If Not Double.TryParse(latitudeStr, NumberStyles.Float, CultureInfo.InvariantCulture, latitude) Then
            Return False
        End If

        Dim longitude As Double
        If Not Double.TryParse(longitudeStr, NumberStyles.Float, CultureInfo.InvariantCulture, longitude) Then
            Return False
        End If

        If latitude < -90 Or latitude > 90 Then
            Return False
        End If

        If longitude < -180 Or longitude > 180 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Draws straight into the picture box's current image, which must exist, and then refreshes.
    ''' The icon is as tall as the box, its width follows its aspect ratio, and it is centered
    ''' horizontally and lifted by a quarter-height pad. For a 40 high box, padY is 10 and the top
    ''' lands 5 above point.Y. Returns the icon's rectangle, not the whole box.
    ''' </summary>
    Public Function DrawDeMusterButton(ByVal pb As PictureBox, ByVal point As PointF, ByVal rectWidth As Integer, ByVal rectHeight As Integer) As RectangleF
        Using g As Graphics = Graphics.FromImage(pb.Image)
            Dim rect As New RectangleF(point.X, point.Y, rectWidth, rectHeight)
            Dim img As Image = My.Resources.demuster

            Dim imgAspectRatio As Single = img.Width / img.Height

            Dim imgHeight As Integer = rectHeight
            Dim imgWidth As Integer = imgHeight * imgAspectRatio

            Dim padY As Integer = rectHeight / 4
            Dim padX As Integer = rectWidth * 0

            Dim imgLeft As Integer = point.X + (rectWidth - imgWidth) / 2
            Dim imgTop As Integer = point.Y + (rectHeight - imgHeight - padY) / 2

            Dim imgRect As New RectangleF(imgLeft, imgTop, imgWidth, imgHeight)

            g.DrawImage(img, imgRect)
            pb.Refresh()
            Return imgRect
        End Using
    End Function
    ''' <summary>
    ''' Tests pt against the box's bounds placed at its Location within its parent, not at (0,0).
    ''' </summary>
    Public Function IsPointInPictureBox(pt As PointF, pb As PictureBox) As Boolean
        Dim rect As New RectangleF(pb.Location, pb.Size)
        Return rect.Contains(pt)
    End Function

End Module

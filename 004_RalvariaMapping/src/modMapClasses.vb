' Holds a map image at original and zoomed sizes, together with the zone labels, named point
' markers and reference points placed on it. It draws all of them into a fresh bitmap for a
' picture box inside a scrolling panel. Positions are kept in original-image pixels and converted
' to zoomed pixels at draw time by the Convert functions, which divide by the sizes
' SetOriginalImage records, so that call comes first. ZoomImage builds the scaled copy that
' UpdateMap then copies and draws on, and MaximizeMapInPanel picks a zoom that fits the panel and
' runs both. Reference points tie pixels to latitude and longitude for GetMapPointFromGPSLatLong.
Imports Ralvaria.Controls
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports Ralvaria.Models
Imports Ralvaria.Utilities

''' <summary>
''' Latitude and longitude pair that the affine transforms in modMapUtils produce and consume.
''' </summary>
Public Structure GeoCoordinate
    Public Latitude As Double ' North-South Position
    Public Longitude As Double    ' East-West Position

    Public Sub New(lat As Double, lon As Double)
        Me.Latitude = lat
        Me.Longitude = lon
    End Sub
End Structure

Public Class MapInformation
    'zoom levels
    Public lstMapZoneRect As New List(Of MapZoneRect)
    Public lstMapPointNames As New List(Of MapPointNames)

    'no zoom
    Public iHeight As Integer = 0
    Public iWidth As Integer = 0

    ''' <summary>
    ''' Size of the current zoomed image. Its ratio to iWidth and iHeight is the scale every Convert
    ''' function applies.
    ''' </summary>
    Public iZoomedHeight As Integer = 0
    Public iZoomedWidth As Integer = 0

    Public iOriginX As Integer = 0
    Public iOriginY As Integer = 0

    ''' <summary>
    ''' Zero means ZoomImage has not run yet, and the Convert functions then pass coordinates
    ''' through unchanged. ZoomImage leaves it at zero only while no zoomed image could be made.
    ''' </summary>
    Public iCurrentZoomFactor As Integer = 0

    ''' <summary>
    ''' When True, UpdateMap passes each zone rectangle through AdjustRectanglePosition, checking it
    ''' against the rectangles already drawn in that pass.
    ''' </summary>
    Public bAntiCollide As Boolean = True
    Public imgMapImageOriginal As Image = Nothing
    Public imgMapImageZoomed As Image = Nothing

    Public imgLocationIcon As Image = My.Resources.Device_Location

    ''' <summary>
    ''' Turns on the colored reference point dots in UpdateMap.
    ''' </summary>
    Public bShowRefPointsOnMap As Boolean = False
    ''' <summary>
    ''' UpdateMap draws this as an orange 25-pixel dot in zoomed coordinates when neither coordinate
    ''' is -1.
    ''' </summary>
    Public testReaderPoint As PointF = Nothing
    ''' <summary>
    ''' The refPoints property exposes this same dictionary object. Edits through it change what
    ''' GetMapPointFromGPSLatLong and UpdateMap see, and assigning the property replaces the
    ''' dictionary.
    ''' </summary>
    Private mapRefPointsDictionary As New Dictionary(Of Integer, ReferencePoint)
    Public Property refPoints As Dictionary(Of Integer, ReferencePoint)
        Get
            Return Me.mapRefPointsDictionary
        End Get
        Set(ByVal value As Dictionary(Of Integer, ReferencePoint))
            Me.mapRefPointsDictionary = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True for an empty dictionary or when every point sits at (0,0). A single point
    ''' anywhere else, including the -1 unset marker, makes it False.
    ''' </summary>
    Public Function isReferencePointsEmpty() As Boolean
        For Each kvp As KeyValuePair(Of Integer, ReferencePoint) In mapRefPointsDictionary
            If kvp.Value.point.X <> 0 OrElse kvp.Value.point.Y <> 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Stores the given image object and records its size as the base for all coordinate
    ''' conversions. Zoomed state is left as it is.
    ''' </summary>
    Public Sub SetOriginalImage(imgOriginal As Image)
        imgMapImageOriginal = imgOriginal
        Me.iHeight = imgOriginal.Height
        Me.iWidth = imgOriginal.Width
    End Sub

    Public Function GetOriginalImage() As Image
        Return imgMapImageOriginal
    End Function

    Public Function GetZoomedImage() As Image
        Return imgMapImageZoomed
    End Function

    ''' <summary>
    ''' Replaces the zoomed image and its recorded size but leaves iCurrentZoomFactor alone. While
    ''' that factor is zero, the Convert functions still pass coordinates through.
    ''' </summary>
    Public Sub SetZoomedImage(imgZoomed As Image)
        imgMapImageZoomed = imgZoomed
        Me.iZoomedWidth = imgZoomed.Width
        Me.iZoomedHeight = imgZoomed.Height
    End Sub

    ''' <summary>
    ''' iZoomFactor is a percentage of the original size. If SetImageZoom cannot create the bitmap,
    ''' the previous zoomed image and its size stay, while iCurrentZoomFactor still takes the new
    ''' value; with no previous zoomed image nothing changes.
    ''' </summary>
    Public Sub ZoomImage(iZoomFactor As Integer)
        ' A zero factor becomes 1 percent. This keeps SetImageZoom from skipping its work and lets
        ' iCurrentZoomFactor move off zero.
        If iZoomFactor = 0 Then iZoomFactor = 1 ' atleast zoom
        SetImageZoom(imgMapImageZoomed, imgMapImageOriginal, iZoomFactor)
        If imgMapImageZoomed Is Nothing Then Return
        Me.iZoomedWidth = imgMapImageZoomed.Width
        Me.iZoomedHeight = imgMapImageZoomed.Height
        iCurrentZoomFactor = iZoomFactor
    End Sub

    ''' <summary>
    ''' Scales by the ratio of zoomed to original size, and the Double result is rounded into the
    ''' Integer outputs with halves going to even. With a 2000 original width and 1000 zoomed width,
    ''' an X of 501 becomes 250.5 and then 250.
    ''' </summary>
    Public Sub ConvertXYToZoomed(xLoc As Integer, yLoc As Integer, ByRef xZoomed As Integer, ByRef yZoomed As Integer)
        If iCurrentZoomFactor = 0 Then
            xZoomed = xLoc
            yZoomed = yLoc
        Else
            ' convert x and y loc to zoom
            xZoomed = xLoc / Me.iWidth * Me.iZoomedWidth
            yZoomed = yLoc / Me.iHeight * Me.iZoomedHeight
        End If
    End Sub

    ''' <summary>
    ''' Same scaling as ConvertXYToZoomed, but kept in Single with no rounding.
    ''' </summary>
    Public Function ConvertPointToZoomed(p As PointF) As PointF
        ConvertPointToZoomed = New PointF
        If iCurrentZoomFactor = 0 Then
            ConvertPointToZoomed.X = p.X
            ConvertPointToZoomed.Y = p.Y
        Else
            ' convert x and y loc to zoom
            ConvertPointToZoomed.X = p.X / Me.iWidth * Me.iZoomedWidth
            ConvertPointToZoomed.Y = p.Y / Me.iHeight * Me.iZoomedHeight
        End If
    End Function

    ''' <summary>
    ''' Inverse of ConvertXYToZoomed. A round trip can be off by a pixel from rounding: 501 goes to
    ''' 250 and comes back as 500.
    ''' </summary>
    Public Sub ConvertZoomedToXY(xZoomed As Integer, yZoomed As Integer, ByRef xLoc As Integer, ByRef yLoc As Integer)
        If iCurrentZoomFactor = 0 Then
            xLoc = xZoomed
            yLoc = yZoomed
        Else
            ' convert zoomed x and y back to original loc
            xLoc = xZoomed / Me.iZoomedWidth * Me.iWidth
            yLoc = yZoomed / Me.iZoomedHeight * Me.iHeight
        End If
    End Sub

    ''' <summary>
    ''' Single-precision inverse of ConvertPointToZoomed, turning a zoomed picture position back
    ''' into original-image pixels.
    ''' </summary>
    Public Function ConvertZoomedToPoint(pZoomed As PointF) As PointF
        ConvertZoomedToPoint = New PointF
        If iCurrentZoomFactor = 0 Then
            ConvertZoomedToPoint.X = pZoomed.X
            ConvertZoomedToPoint.Y = pZoomed.Y
        Else
            ' convert zoomed point back to original loc
            ConvertZoomedToPoint.X = pZoomed.X / Me.iZoomedWidth * Me.iWidth
            ConvertZoomedToPoint.Y = pZoomed.Y / Me.iZoomedHeight * Me.iHeight
        End If
    End Function

    ''' <summary>
    ''' Needs at least three reference points. Their pixel and geo positions go into parallel arrays
    ''' in dictionary order, and only the first three define the transform; fewer points throw on
    ''' array indexing. Latitude is packed into X and longitude into Y, the same layout
    ''' getMapPointFromGeoCoordinate reads from each geo point. The result is in original-image
    ''' pixels.
    ''' </summary>
    Public Function GetMapPointFromGPSLatLong(latitude As Double, longitude As Double) As PointF
        If isReferencePointsEmpty() Then
            Throw New Exception("Reference Points are empty")
        End If
        Dim screenPoints As New List(Of PointF)
        Dim geoPoints As New List(Of PointF)
        For Each key As Integer In Me.mapRefPointsDictionary.Keys
            screenPoints.Add(Me.mapRefPointsDictionary(key).point)
            geoPoints.Add(Me.mapRefPointsDictionary(key).GetGeoPoint)
        Next
        Return modMapUtils.getMapPointFromGeoCoordinate(geoPoints.ToArray, screenPoints.ToArray, New PointF(latitude, longitude))
    End Function

    ''' <summary>
    ''' Draws srcImage scaled to zoomLevel percent into a new premultiplied 32-bit bitmap, so 50 on
    ''' a 2000x1000 source gives 1000x500. The old image in imageToSet is disposed only after the
    ''' new bitmap exists, and only if it is not the source itself. If creating the bitmap throws,
    ''' the method returns and imageToSet is untouched. A zoom of 0 does nothing.
    ''' </summary>
    Public Sub SetImageZoom(ByRef imageToSet As Image, srcImage As Image, zoomLevel As Integer)
        Dim percentageZoom As Double = zoomLevel / 100

        If zoomLevel <> 0 Then
            Dim b As Bitmap = Nothing
            Try
                b = New Bitmap(CInt(percentageZoom * srcImage.Width), CInt(percentageZoom * srcImage.Height), PixelFormat.Format32bppPArgb)
            Catch ex As Exception
                Return
            End Try
            If imageToSet IsNot Nothing AndAlso imageToSet IsNot srcImage Then imageToSet.Dispose()
            imageToSet = b
            Dim g As Graphics = Graphics.FromImage(b)
            g.SmoothingMode = SmoothingMode.HighQuality
            Dim r As Rectangle = New Rectangle(0, 0, b.Width, b.Height)
            g.DrawImage(srcImage, r, 0, 0, srcImage.Width, srcImage.Height, GraphicsUnit.Pixel)
            g.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Returns the first zone, in list order rather than Z order, whose rectangle from the latest
    ''' UpdateMap contains location. Those rectangles are in zoomed picture pixels. Returns Nothing
    ''' when no zone is hit.
    ''' </summary>
    Public Function HitDetectZoneRects(location As Point) As MapZoneRect
        ConvertZoomedToPoint(location)
        For Each zoneRect As MapZoneRect In Me.lstMapZoneRect
            If zoneRect.rectangle.Contains(location) Then
                Return zoneRect
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Computes each side's panel-to-image ratio times 99, truncated, and takes the smaller of the
    ''' two so the whole image fits. An 800x600 panel over a 1600x1000 image gives 49 and 59, so 49.
    ''' The track bar takes that value before ZoomImage and UpdateMap read it back. Any exception is
    ''' swallowed.
    ''' </summary>
    Public Sub MaximizeMapInPanel(ByRef TrackBarZoom As gTrackBar.gTrackBar, ByRef picMap As PictureBox, ByRef pnlMap As CustomPanel)
        Try
            Dim zoomWidth As Integer
            Dim zoomHeight As Integer
            Dim iMaxZoom As Integer = 99

            zoomWidth = CInt(Fix((pnlMap.Width / Me.iWidth) * iMaxZoom))
            zoomHeight = CInt(Fix((pnlMap.Height / Me.iHeight) * iMaxZoom))
            Dim minZoom As Integer = Math.Min(zoomWidth, zoomHeight)

            TrackBarZoom.Value = minZoom
            ZoomImage(TrackBarZoom.Value)
            UpdateMap(pnlMap, picMap, TrackBarZoom.Value)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fills a red triangle whose base straddles position and whose tip lies 10 pixels beyond it in
    ''' the named direction. Unrecognised names point left.
    ''' </summary>
    Private Sub DrawArrow(g As Graphics, position As PointF, direction As String)
        Dim arrowSize As Integer = 10
        Dim p() As PointF

        Select Case direction
            Case "left"
                p = {New PointF(position.X, position.Y - arrowSize),
                    New PointF(position.X, position.Y + arrowSize),
                    New PointF(position.X - arrowSize, position.Y)}
            Case "right"
                p = {New PointF(position.X, position.Y - arrowSize),
                     New PointF(position.X, position.Y + arrowSize),
                     New PointF(position.X + arrowSize, position.Y)}
            Case "top"
                p = {New PointF(position.X - arrowSize, position.Y),
                     New PointF(position.X + arrowSize, position.Y),
                     New PointF(position.X, position.Y - arrowSize)}
            Case "bottom"
                p = {New PointF(position.X - arrowSize, position.Y),
                     New PointF(position.X + arrowSize, position.Y),
                     New PointF(position.X, position.Y + arrowSize)}
            Case Else
                p = {New PointF(position.X, position.Y - arrowSize),
                     New PointF(position.X, position.Y + arrowSize),
                     New PointF(position.X - arrowSize, position.Y)}

        End Select

        g.FillPolygon(System.Drawing.Brushes.Red, p)
    End Sub

    ''' <summary>
    ''' Rebuilds the displayed map on each call. It copies the original image at zoom 100, or the
    ''' zoomed image otherwise. On the copy it draws reference dots, zone labels, borders, point
    ''' markers and the test dot. It then gives the copy to the picture box and scales the panel's
    ''' scroll position to match. It returns quietly when a zoom other than 100 has no zoomed image
    ''' yet, and reports errors through sErr instead of throwing.
    ''' </summary>
    Public Sub UpdateMap(ByRef thisPanel As CustomPanel, ByRef thisMap As PictureBox, iZoom As Integer, Optional ByRef sErr As String = "")
        Dim bmp As Bitmap = Nothing
        Dim imgZoomed As Image = Nothing
        Try
            ' Kept so the image being replaced can be disposed once the new one is shown.
            Dim imgShown As Image = thisMap.Image

            If iZoom <> 100 Then
                'sets size of map according to the zoom image size
                If GetZoomedImage() Is Nothing Then Return
                ' Drawing on a copy keeps labels out of the stored images, which are reused on the
                ' next redraw.
                bmp = New Bitmap(GetZoomedImage())
            Else
                bmp = New Bitmap(GetOriginalImage())
            End If

            If bmp Is Nothing Then
                Throw New Exception("Invalid Map Image")
            End If

            If thisMap.Image Is Nothing Then thisMap.Image = bmp

            ' Scroll position and range are captured before the new image can change the panel's
            ' content size, so the position can be scaled to the new range afterwards.
            Dim hScrollValue As Integer = thisPanel.HorizontalScroll.Value
            Dim vScrollValue As Integer = thisPanel.VerticalScroll.Value

            'maximum scroll values
            'these are the postions the Thumb can be to the far left and right sides
            'which is basically the sizes of the scroll bars minus the thumb size 
            Dim hMaximum As Integer = thisPanel.HorizontalScroll.Maximum
            Dim vMaximum As Integer = thisPanel.VerticalScroll.Maximum

            'draw assets on map
            Using g As Graphics = Graphics.FromImage(bmp)
                g.SmoothingMode = SmoothingMode.AntiAlias
                Dim iRefPointDiameter As Integer = 20
                Dim iRefPointRadius As Integer = iRefPointDiameter \ 2 ' Use integer division
                Dim iBitmapHeight As Integer = bmp.Height
                Dim iBitmapWidth As Integer = bmp.Width

                If Me.bShowRefPointsOnMap Then
                    For Each kvp As KeyValuePair(Of Integer, ReferencePoint) In Me.refPoints

                        Dim ptRefPointZoomedLocation As New PointF

                        ' Only keys below MAX_REFERENCE_POINTS other than -1 are drawn, each in
                        ' the color looked up by its key. An X or Y of -1 marks an unset point.
                        If kvp.Key <> -1 AndAlso kvp.Key < MAX_REFERENCE_POINTS AndAlso Me.refPoints.ContainsKey(kvp.Key) Then

                            'reference position points work
                            Dim ptRefPointLocation As PointF = Me.refPoints(kvp.Key).point
                            If ptRefPointLocation.X <> -1.0 AndAlso ptRefPointLocation.Y <> -1.0 Then


                                ptRefPointZoomedLocation = ConvertPointToZoomed(ptRefPointLocation)
                                ' A zoomed X or Y of exactly 0 is also skipped, so a dot on the
                                ' top or left edge is not drawn.
                                If ptRefPointZoomedLocation.X <> 0 AndAlso ptRefPointZoomedLocation.Y <> 0 Then
                                    Using refBrush As New SolidBrush(m_mapRefPointColors(kvp.Key))
                                        g.FillEllipse(refBrush, ptRefPointZoomedLocation.X - iRefPointRadius, ptRefPointZoomedLocation.Y - iRefPointRadius, iRefPointDiameter, iRefPointDiameter)
                                    End Using
                                End If
                            End If
                        End If
                    Next
                End If


                Dim rectList As New List(Of RectangleF)
                Dim imageMapZoneRect As New List(Of MapZoneRect)
                Dim imageMapPointNames As New List(Of MapPointNames)

                'List of retangles that need to blink.
                Dim BlinkRectList As New List(Of RectangleF)

                'List of rectangles that don't need to blink.
                Dim nonBlinkRectList As New List(Of RectangleF)

                ' Ascending iZOrder means higher values are drawn later and so appear on top. It
                ' also means they are the ones moved when anti-collision finds an overlap with
                ' earlier rectangles.
                For Each thisZoneRect As MapZoneRect In Me.lstMapZoneRect.OrderBy(Function(mzr As MapZoneRect) mzr.iZOrder)
                    'converted location on picturebox
                    Dim location As PointF = ConvertPointToZoomed(thisZoneRect.point)

                    ' The minimum sizes act as floors, so with the defaults the box is 100x60.
                    ' Sizes are in pixels and do not scale with zoom.
                    Dim width As Integer = Math.Max(thisZoneRect.iMinWidth, thisZoneRect.iWidth)
                    Dim height As Integer = Math.Max(thisZoneRect.iMinHeight, thisZoneRect.iHeight)
                    thisZoneRect.rectangle = New RectangleF(location.X, location.Y, width, height)

                    If bAntiCollide Then
                        'Adjust rectangle position
                        thisZoneRect.rectangle = MapUtils.AdjustRectanglePosition(thisZoneRect.rectangle, rectList, thisMap)
                    End If

                    'draw arrows
                    If thisZoneRect.rectangle.Right > thisMap.Width Then
                        ' A label that runs off the box gets an edge arrow 10 pixels inside the
                        ' picture box, level with the label's middle. Horizontal and vertical
                        ' overflow are checked separately, so a label past a corner gets two
                        ' arrows.
                        DrawArrow(g, New PointF(thisMap.Width - 10, thisZoneRect.rectangle.Y + height / 2), "right")
                    ElseIf thisZoneRect.rectangle.Left < 0 Then
                        DrawArrow(g, New PointF(10, thisZoneRect.rectangle.Y + height / 2), "left")
                    End If

                    'bottom or top
                    If thisZoneRect.rectangle.Bottom > thisMap.Height Then
                        DrawArrow(g, New PointF(thisZoneRect.rectangle.X + width / 2, thisMap.Height - 10), "bottom")
                    ElseIf thisZoneRect.rectangle.Top < 0 Then
                        DrawArrow(g, New PointF(thisZoneRect.rectangle.X + width / 2, 10), "top")
                    End If


                    ' The box is split in two: the top half shows the name and the bottom half the
                    ' count, each 30 high for a 60 high box.
                    Dim nameDrawRect As New RectangleF(thisZoneRect.rectangle.X, thisZoneRect.rectangle.Y, width, height / 2)
                    Dim nameBg As New SolidBrush(thisZoneRect.nameBgColor)

                    'Add Rectangles that blink to a list.
                    If thisZoneRect.Blink Then
                        ' Borders are collected here and stroked after every fill, so they lie
                        ' over all labels.
                        BlinkRectList.Add(nameDrawRect)
                    Else
                        nonBlinkRectList.Add(nameDrawRect)
                    End If

                    g.FillRectangle(nameBg, nameDrawRect)
                    nameBg.Dispose()
                    Dim sf As New StringFormat
                    sf.LineAlignment = StringAlignment.Center
                    sf.Alignment = thisZoneRect.nameTextAllignment
                    Dim nameTextBrush As New System.Drawing.SolidBrush(thisZoneRect.nameTextColor)

                    ' Text is inset 5 pixels on each side. GetAdjustedFont may return a smaller
                    ' font made for this label, which is disposed right after drawing while the
                    ' zone's own font is kept.
                    Dim nameTextRect As New RectangleF(nameDrawRect.X + 5, nameDrawRect.Y, nameDrawRect.Width - 10, nameDrawRect.Height)
                    Dim font As Font = MapUtils.GetAdjustedFont(g, thisZoneRect.Name(), thisZoneRect.nameFont, nameTextRect.Size)
                    g.DrawString(thisZoneRect.Name, font, nameTextBrush, nameTextRect, sf)
                    nameTextBrush.Dispose()
                    If font IsNot thisZoneRect.nameFont Then font.Dispose()


                    Dim countDrawRect As New RectangleF(thisZoneRect.rectangle.X, thisZoneRect.rectangle.Y + (height / 2), width, height / 2)

                    Dim path As GraphicsPath = MapUtils.GetRoundedRectangle(countDrawRect)

                    Dim countBg As New SolidBrush(thisZoneRect.countBgColor)
                    g.FillRectangle(countBg, countDrawRect)

                    'Add Rectangles that blink to a list.
                    If thisZoneRect.Blink Then
                        BlinkRectList.Add(countDrawRect)
                    Else
                        nonBlinkRectList.Add(countDrawRect)
                    End If

                    countBg.Dispose()
                    path.Dispose()

                    Dim countTextBrush As New System.Drawing.SolidBrush(thisZoneRect.countTextColor)
                    sf.Alignment = thisZoneRect.countTextAllignment


                    Dim countTextRect As New RectangleF(countDrawRect.X + 5, countDrawRect.Y, countDrawRect.Width - 10, countDrawRect.Height)
                    ' The count uses its fixed font size and is never shrunk.
                    g.DrawString(thisZoneRect.count.ToString, thisZoneRect.countFont, countTextBrush, countTextRect, sf)
                    countTextBrush.Dispose()
                    sf.Dispose()


                    ' Adding the placed rectangle here lets later zones in this pass steer around
                    ' it.
                    rectList.Add(thisZoneRect.rectangle)
                    imageMapZoneRect.Add(thisZoneRect)

                Next

                '---------------------------------------------------------------------------------------FLASHING------------------------------
                'Draw the border rectangles, green for the ones that blink.
                If nonBlinkRectList.Count > 0 Then
                    Using borderPen As New Pen(Color.Black)
                        g.DrawRectangles(borderPen, nonBlinkRectList.ToArray)
                    End Using
                End If

                If BlinkRectList.Count > 0 Then
                    Using borderPen As New Pen(Color.LimeGreen)
                        g.DrawRectangles(borderPen, BlinkRectList.ToArray)
                    End Using
                End If

                'Draw the point markers with a black border, or a green one when they blink.
                Using blackBorderPen As New Pen(Color.Black)
                    Using limeGreenBorderPen As New Pen(Color.LimeGreen)
                        For Each mapPointName As MapPointNames In Me.lstMapPointNames
                            Dim location As PointF = ConvertPointToZoomed(mapPointName.point)
                            ' Markers whose zoomed position fails IsPointInPictureBox are skipped
                            ' entirely, label included.
                            If IsPointInPictureBox(location, thisMap) Then
                                ' The radius is half the diameter, 12 for the default 25.
                                Dim iRadius As Integer = mapPointName.diameter \ 2 ' Use integer division
                                ' A zero X or Y skips the circle, but the name below is still
                                ' drawn.
                                If location.X <> 0 AndAlso location.Y <> 0 Then
                                    'draw black border
                                    Using bgBrush As New SolidBrush(mapPointName.nameBgColor)
                                        g.FillEllipse(bgBrush, location.X - iRadius, location.Y - iRadius, mapPointName.diameter, mapPointName.diameter)
                                    End Using
                                    g.DrawEllipse(If(mapPointName.Blink, limeGreenBorderPen, blackBorderPen), location.X - iRadius, location.Y - iRadius, mapPointName.diameter, mapPointName.diameter)
                                End If
                                Dim sf As New StringFormat
                                sf.LineAlignment = StringAlignment.Near
                                sf.Alignment = mapPointName.nameTextAllignment
                                Dim nameTextBrush As New SolidBrush(mapPointName.nameTextColor)
                                Dim nameFont As Font = mapPointName.nameFont
                                Dim textSize As SizeF = g.MeasureString(mapPointName.Name, nameFont)
                                ' The label normally sits right of the marker. When it would run
                                ' off the box it moves left, right, below or above, tested in that
                                ' order. Example: a marker at X 780 with radius 12 and text 40
                                ' wide on an 800-wide box gives 832, so the text starts at 780 -
                                ' 12 - 40 - 2 = 726.
                                If location.X + iRadius + textSize.Width > thisMap.Width Then
                                    g.DrawString(mapPointName.Name, nameFont, nameTextBrush, location.X - iRadius - textSize.Width - 2, location.Y - iRadius)
                                ElseIf location.X - iRadius - textSize.Width < 0 Then
                                    g.DrawString(mapPointName.Name, nameFont, nameTextBrush, location.X + iRadius + 2, location.Y - iRadius)
                                ElseIf location.Y - iRadius - textSize.Height < 0 Then
                                    g.DrawString(mapPointName.Name, nameFont, nameTextBrush, location.X - textSize.Width / 2, location.Y + iRadius + 2)
                                ElseIf location.Y + iRadius + textSize.Height > thisMap.Height Then
                                    g.DrawString(mapPointName.Name, nameFont, nameTextBrush, location.X - textSize.Width / 2, location.Y - iRadius - textSize.Height - 2)
                                Else
                                    g.DrawString(mapPointName.Name, nameFont, nameTextBrush, location.X + iRadius, location.Y - iRadius)
                                End If
                                nameTextBrush.Dispose()
                                sf.Dispose()
                                imageMapPointNames.Add(mapPointName)
                            End If
                        Next
                    End Using
                End Using


                ' The test dot uses a larger 25-pixel circle than the 20-pixel reference dots.
                iRefPointDiameter = 25
                iRefPointRadius = iRefPointDiameter \ 2

                ' Nothing for a PointF is (0,0), so a test point at the origin is never drawn.
                If Me.testReaderPoint <> Nothing Then
                    If testReaderPoint.X <> -1.0 AndAlso testReaderPoint.Y <> -1.0 Then
                        Dim ptTestLoc As PointF = ConvertPointToZoomed(testReaderPoint)

                        If ptTestLoc.X <> 0 AndAlso ptTestLoc.Y <> 0 Then
                            Using testBrush As New SolidBrush(Color.Orange)
                                g.FillEllipse(testBrush, ptTestLoc.X - iRefPointRadius, ptTestLoc.Y - iRefPointRadius, iRefPointDiameter, iRefPointDiameter)
                            End Using
                        End If
                    End If
                End If


            End Using

            ' The picture box now holds bmp, so the scroll range below is that of the new size; the
            ' image it showed is disposed only once replaced, and bmp in turn when the next call has
            ' drawn its own.
            thisMap.Image = bmp
            If imgShown IsNot Nothing Then imgShown.Dispose()

            'Set the scroll values to their original values.
            If thisPanel.HorizontalScroll.Maximum <> hMaximum Then
                ' Keeps the view at the same relative place when the range changes. A value of 200
                ' with a maximum of 1000 becomes 400 when the maximum grows to 2000.
                hScrollValue = hScrollValue * (thisPanel.HorizontalScroll.Maximum / hMaximum)
            End If
            thisPanel.HorizontalScroll.Value = hScrollValue

            If thisPanel.VerticalScroll.Maximum <> vMaximum Then
                vScrollValue = vScrollValue * (thisPanel.VerticalScroll.Maximum / vMaximum)
            End If
            thisPanel.VerticalScroll.Value = vScrollValue

            thisPanel.Invalidate()

        Catch ex As Exception
            ' Any failure ends the redraw with the picture box as it stood at that moment and a
            ' message in sErr.
            sErr = Ralvaria.Utilities.GetExceptionText(ex, 25)
        Finally
            If imgZoomed IsNot Nothing Then imgZoomed.Dispose()
        End Try
    End Sub



End Class

''' <summary>
''' A named circular marker at a point in original-image pixels. UpdateMap draws it at diameter
''' pixels with its label beside it.
''' </summary>
Public Class MapPointNames
    Public data As Models.BaseData
    Private m_sName As String = ""
    Public point As PointF
    Public diameter As Integer = 25
    Public nameBgColor As Color
    Public nameTextColor As Color
    Public nameFont As Font
    Public Blink As Boolean = False
    Public nameTextAllignment As StringAlignment
    Public countTextAllignment As StringAlignment
    ''' <summary>
    ''' Uses the given name unless it is empty or whitespace, then the data object's text, then a
    ''' fixed placeholder.
    ''' </summary>
    Public Function Name() As String
        If Not String.IsNullOrWhiteSpace(m_sName) Then Return m_sName
        If data IsNot Nothing Then Return data.ToString()
        Return "Empty Name"
    End Function
    Public Sub New(sName As String, point As PointF, dataObj As Models.BaseData)
        Me.point = point
        Me.data = dataObj
        m_sName = sName
        nameFont = New Font("Arial", 13, FontStyle.Bold)
        nameBgColor = Color.Red
        nameTextColor = Color.White
        nameTextAllignment = StringAlignment.Center
        countTextAllignment = StringAlignment.Center
    End Sub
End Class

' Layout helpers for the map drawing in UpdateMap, plus the data holder for one zone label.
' AdjustRectanglePosition moves a new label box away from boxes already placed in the same pass.
' GetAdjustedFont shrinks a font until text fits its area, and GetRoundedRectangle builds an
' outline path with rounded corners. MapZoneRect carries a zone's position, colors, fonts, sizes
' and blink flag. UpdateMap fills its rectangle on each pass, and hit testing later reads that
' rectangle.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class MapUtils
    ''' <summary>
    ''' Makes one move at a time rather than searching. It first tries straight down one step. If
    ''' that still collides or runs past the bottom, it goes back to the starting row one step
    ''' right. Past the right edge it wraps to X 0 one row lower, and past the bottom it goes to Y
    ''' 0. Example: a 100x60 box at (50,50) gives steps of 105 and 65, so it tries (50,115) and then
    ''' (155,50). The chosen spot is returned without another intersection test.
    ''' </summary>
    Public Shared Function AdjustRectanglePosition(rect As RectangleF, existingRectangles As List(Of RectangleF), pb As PictureBox) As RectangleF
        Dim newRect = rect

        Dim bOffset As Single = 5

        'Step sizes are the rect size plus a spacer.
        Dim rectHolderW As Single = rect.Width + bOffset
        Dim rectHolderH As Single = rect.Height + bOffset

        If existingRectangles.Any(Function(r As RectangleF) r.IntersectsWith(newRect)) Then
            ' If it does, move y down
            newRect.Y += rectHolderH

            ' Check if the new rectangle is within the panel's bounds
            If existingRectangles.Any(Function(r As RectangleF) r.IntersectsWith(newRect)) OrElse newRect.Bottom > pb.Height Then
                newRect.Y = rect.Y
                newRect.X += rectHolderW

                If newRect.Right > pb.Width Then
                    newRect.X = 0
                    newRect.Y += rectHolderH
                    If newRect.Bottom > pb.Height Then
                        newRect.Y = 0
                        rectHolderH += rect.Height + bOffset
                    End If
                End If
            End If
        End If


        Return newRect
    End Function

    ' Function to scale the font size based on the control dimensions
    Public Shared Function GetAdjustedFont(g As Graphics, text As String, font As Font, layoutArea As SizeF, Optional minFontSize As Single = 8) As Font
        ' Steps down 0.5 point at a time until the measured text fits both width and height, or
        ' the size is no longer above minFontSize. From 13 with the default minimum of 8, that is
        ' at most ten steps, ending at 8. The caller's font is never disposed, but each smaller
        ' font made along the way is disposed once replaced. The caller must dispose any returned
        ' font that differs from the one passed in.
        Dim adjustedFont = font
        ' Measure the string with the initial font size
        Dim textSize = g.MeasureString(text, adjustedFont)

        ' If the text size is larger than the layout area, adjust the font size
        While (textSize.Width > layoutArea.Width OrElse textSize.Height > layoutArea.Height) AndAlso adjustedFont.Size > minFontSize
            Dim newSize = adjustedFont.Size - 0.5F ' Decrease font size by 0.5
            Dim smallerFont As New Font(adjustedFont.FontFamily, newSize, adjustedFont.Style)
            If adjustedFont IsNot font Then adjustedFont.Dispose()
            adjustedFont = smallerFont
            textSize = g.MeasureString(text, adjustedFont)
        End While

        Return adjustedFont
    End Function


    Public Shared Function GetRoundedRectangle(rectangle As RectangleF) As GraphicsPath

        Dim path As New GraphicsPath()
        ' Each corner arc is drawn inside a 10 by 10 box, giving a corner radius of 5. The box
        ' moves clockwise through the corners with start angles 180, 270, 0 and 90, each sweeping
        ' 90 degrees.
        Dim arcSize As Single = 10

        ' Define the rectangle
        Dim ellipseRect As New RectangleF(rectangle.Location, New SizeF(arcSize, arcSize))

        ' Top left corner
        path.AddArc(ellipseRect, 180, 90)

        ' Top right corner
        ellipseRect.X = rectangle.Right - arcSize
        path.AddArc(ellipseRect, 270, 90)

        ' Bottom right corner
        ellipseRect.Y = rectangle.Bottom - arcSize
        path.AddArc(ellipseRect, 0, 90)

        ' Bottom left corner
        ellipseRect.X = rectangle.Left
        path.AddArc(ellipseRect, 90, 90)

        path.CloseFigure()

        Return path
    End Function


End Class

Public Class MapZoneRect
    Public data As Models.MapViewObjectData
    Public point As PointF
    Public count As Integer = 0
    Public nameBgColor As Color
    Public countBgColor As Color
    Public nameTextColor As Color
    Public countTextColor As Color
    Public nameFont As Font
    Public countFont As Font

    Public iMinWidth As Integer
    Public iMinHeight As Integer
    Public iWidth As Integer
    Public iHeight As Integer

    Public iZOrder As Integer = 0

    Public rectangle As RectangleF
    Public nameTextAllignment As StringAlignment
    Public countTextAllignment As StringAlignment
    Public Blink As Boolean = False

    ''' <summary>
    ''' Falls back from the zone's own name to its record data's text and then to a fixed
    ''' placeholder, so a label always has text to draw.
    ''' </summary>
    Public Function Name() As String
        If data IsNot Nothing Then
            If Not String.IsNullOrEmpty(data.name) Then Return data.name
            If data.RecordData IsNot Nothing Then Return data.RecordData.ToString()
        End If
        Return "Empty Name"
    End Function
    ''' <summary>
    ''' Each zone gets its own two fonts, a red name half, a steel-blue count half, white text, and
    ''' a 100x60 box with a 60x30 floor.
    ''' </summary>
    Public Sub New(point As PointF, dataObj As Models.BaseData, count As Integer)
        Me.point = point
        Me.data = dataObj
        Me.count = count
        nameFont = New Font("Arial", 13, FontStyle.Bold)
        countFont = New Font("Arial", 13, FontStyle.Bold)
        nameBgColor = Color.Red
        countBgColor = Color.SteelBlue
        nameTextColor = Color.White
        countTextColor = Color.White

        iWidth = 100
        iHeight = 60
        iMinWidth = 60
        iMinHeight = 30
        nameTextAllignment = StringAlignment.Center
        countTextAllignment = StringAlignment.Center
    End Sub

End Class

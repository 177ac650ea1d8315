Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public Class ElementTests

    ''' <summary>
    ''' Each coordinate is compared to two decimal places, because path points come from
    ''' trigonometry on Single values.
    ''' </summary>
    Private Shared Sub AssertNear(ByVal expected As PointF, ByVal actual As PointF)
        Assert.Equal(expected.X, actual.X, 2)
        Assert.Equal(expected.Y, actual.Y, 2)
    End Sub

    <Fact>
    Public Sub HandsTakeTheirShapeAndMotion()
        Dim clock As Clock = ShowClock()
        Try
            ' The clock is stopped so the hand angles stay fixed while paths are checked against
            ' them.
            clock.Running = False
            Dim hour As Hand = clock.HourHand
            hour.Style = HandStyle.Pointed
            ' A pointed hand has four path points: index 0 is the tip at PrimeLength along the
            ' hand, and index 2 is the tail end, TailLength behind the pivot (a negative
            ' distance).
            Assert.Equal(4, hour.Path.PointCount)
            AssertNear(Along(hour, hour.PrimeLength), hour.Path.PathPoints(0))
            AssertNear(Along(hour, -hour.TailLength), hour.Path.PathPoints(2))

            Dim minute As Hand = clock.MinuteHand
            ' The handler's path points straight up from the pivot. The test expects that point to
            ' lie 50 along the minute hand, so the clock turns a custom hand path by the hand's
            ' angle.
            AddHandler clock.CustomElementRequest,
                Sub(sender, e)
                    Dim pivot As PointF = minute.PivotalPoint
                    e.CustomPath = New GraphicsPath
                    e.CustomPath.AddLines({pivot, New PointF(pivot.X, pivot.Y - 50), New PointF(pivot.X + 3, pivot.Y)})
                End Sub
            minute.Style = HandStyle.Custom
            Assert.Equal(3, minute.Path.PointCount)
            AssertNear(Along(minute, 50), minute.Path.PathPoints(1))

            clock.SecondHand.Motion = HandMotion.Sweep
            clock.Running = True
            Dim t As Date = clock.Value
            ' Sweep motion counts milliseconds: at 12.5 seconds the second hand stands at 75
            ' degrees.
            Assert.Equal(6 * (t.Second + t.Millisecond / 1000), clock.SecondHand.Angle, 3)

            ' A width of 0.5 and a tail radius of 1.5 are both out of range.
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() hour.Width = 0.5F)
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() hour.TailRelativeRadius = 1.5F)
        Finally
            clock.FindForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub CenterPointTakesItsStyleOutline()
        Dim clock As Clock = ShowClock()
        Try
            Dim center As Center = clock.CenterPoint
            center.Style = CenterStyle.Star8
            ' The Star8 outline has 16 path points and the Octagon outline has 8.
            Assert.Equal(16, center.Path.PointCount)
            center.Style = CenterStyle.Octagon
            Assert.Equal(8, center.Path.PointCount)

            Dim custom As New RectangleF(90, 90, 20, 10)
            AddHandler clock.CustomElementRequest,
                Sub(sender, e)
                    e.CustomPath = New GraphicsPath
                    e.CustomPath.AddRectangle(custom)
                End Sub
            center.Style = CenterStyle.Custom
            ' The custom center path keeps exactly the bounds it was given, so it is neither moved
            ' nor turned.
            Assert.Equal(custom, center.Path.GetBounds())
        Finally
            clock.FindForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub MarkersTakeTheirStyleAndNewArraysAreSubscribed()
        Dim clock As Clock = ShowClock()
        Try
            ' Big marker 0 stands at 12 o'clock, so its path is not turned.
            Dim top As Marker = clock.BigMarkers(0)
            Dim x As Single = top.PivotalPoint.X
            top.Width = 4
            top.Style = MarkerStyle.Triangle
            ' With width 4 the triangle's base runs from x - 2 to x + 2 on the top edge (y = 0),
            ' and its apex lies Length below.
            Assert.Equal({New PointF(x - 2, 0), New PointF(x + 2, 0), New PointF(x, top.Length)}, top.Path.PathPoints)
            top.Style = MarkerStyle.Ring
            Dim bounds As RectangleF = top.Path.GetBounds()
            ' The ring fills the same box: 4 wide from x - 2 and Length high.
            Assert.Equal(x - 2, bounds.X, 2)
            Assert.Equal(4, bounds.Width, 2)
            Assert.Equal(top.Length, bounds.Height, 2)

            Dim markers(11) As Marker
            For i As Integer = 0 To 11
                ' The angle is 90 - i * 30 degrees counter-clockwise from three o'clock, so index
                ' 0 is at twelve and index 3 is at 0 degrees, three o'clock.
                markers(i) = New Marker("Marker" & i, clock.Radius, 1, 90 - i * 30, Color.Blue, 1, 0.1)
            Next
            clock.BigMarkers = markers
            Dim changed As New List(Of Object)
            ' The sender is the element whose property changed.
            AddHandler clock.ElementPropertyChanged, Sub(sender, e) changed.Add(sender)
            markers(4).Color = Color.Red
            Assert.Equal({markers(4)}, changed)
            ' A marker put into the array that the getter returns is subscribed once it is assigned back.
            clock.BigMarkers(7) = New Marker("Marker7", clock.Radius, 1, 60, Color.Blue, 1, 0.1)
            clock.BigMarkers = clock.BigMarkers
            clock.BigMarkers(7).Color = Color.Red
            markers(4).Color = Color.Green
            ' The events are expected in this order: marker 4 (red), the new marker 7 and marker 4
            ' again (green).
            Assert.Equal({markers(4), clock.BigMarkers(7), markers(4)}, changed)

            ' An array of 11 markers is refused.
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() clock.BigMarkers = New Marker(10) {})
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() markers(4).RelativeLength = 1.5F)
        Finally
            clock.FindForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub NumeralsArePaintedOrLeftToTheHost()
        Dim clock As Clock = ShowClock()
        Try
            Dim painting As Integer
            AddHandler clock.SymbolPainting, Sub() painting += 1
            Dim twelve As Symbol = clock.Symbols(0)
            twelve.Color = Color.Red
            ' The "12" is centred on the point at its radius straight above the pivot, moved by (1, 1).
            Dim at As New Point(CInt(twelve.PivotalPoint.X) + 1, CInt(twelve.PivotalPoint.Y - twelve.Radius) + 1)
            Using bmp As Bitmap = PaintClock(clock)
                ' SymbolPainting is raised once for each of the 12 symbols.
                Assert.Equal(12, painting)
                Dim red As Rectangle = RedArea(bmp, at)
                ' The red "12" must be 9 to 20 pixels wide, and its centre must lie within 2
                ' pixels of the expected point.
                Assert.InRange(red.Width, 9, 20)
                Assert.InRange(red.X + red.Width / 2, at.X - 2, at.X + 2)
                Assert.InRange(red.Y + red.Height / 2, at.Y - 2, at.Y + 2)
            End Using

            Dim custom As New List(Of Object)
            AddHandler clock.CustomSymbolPainting, Sub(sender, e) custom.Add(sender)
            twelve.Style = SymbolStyle.Custom
            Using bmp As Bitmap = PaintClock(clock)
                ' In Custom style, only the twelve symbol raises CustomSymbolPainting, with itself
                ' as sender, and no red number is drawn where it was.
                Assert.Equal({twelve}, custom)
                Assert.True(RedArea(bmp, at).IsEmpty)
            End Using

            ' An array of 11 symbols is refused.
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() clock.Symbols = New Symbol(10) {})
        Finally
            clock.FindForm.Dispose()
        End Try
    End Sub

    ' The bounds of the reddish pixels within 15 pixels of a point.
    Private Shared Function RedArea(ByVal bmp As Bitmap, ByVal at As Point) As Rectangle
        ' The area starts empty; the first red pixel becomes the area, and each later one widens
        ' it by union. If no pixel is red, Rectangle.Empty is returned. The point must be at least
        ' 15 pixels from the bitmap's edges, or GetPixel throws.
        Dim area As Rectangle = Rectangle.Empty
        For x As Integer = at.X - 15 To at.X + 15
            For y As Integer = at.Y - 15 To at.Y + 15
                If IsRed(bmp.GetPixel(x, y)) Then
                    Dim pixel As New Rectangle(x, y, 1, 1)
                    area = If(area.IsEmpty, pixel, Rectangle.Union(area, pixel))
                End If
            Next
        Next
        Return area
    End Function

End Class

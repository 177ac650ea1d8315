Imports System.ComponentModel

''' <summary>
''' Each test shows a clock on its own form through Host and disposes that form in Finally, which
''' takes the clock with it as a child control.
''' </summary>
Public Class ClockTests

    <Fact>
    Public Sub ShownClockHasItsFaceAndHandsAtTheTime()
        Dim clock As Clock = ShowClock()
        Try
            ' The marker and symbol arrays are counted by their non-null entries: 60 small
            ' markers, 12 big markers and 12 symbols once the form has loaded.
            Assert.True(clock.Initialized)
            Assert.Equal(60, clock.SmallMarkers.Count(Function(m) m IsNot Nothing))
            Assert.Equal(12, clock.BigMarkers.Count(Function(m) m IsNot Nothing))
            Assert.Equal(12, clock.Symbols.Count(Function(s) s IsNot Nothing))
            Dim t As Date = clock.Value
            ' The hour hand moves 30 degrees an hour plus half a degree a minute. The expected
            ' value is not reduced modulo 360, so at 15:30 it is 30 * 15.5 = 465.
            Assert.Equal(30 * (t.Hour + t.Minute / 60), clock.HourHand.Angle, 3)
            ' The minute and second hands move in whole units of 6 degrees, and Millisecond plays
            ' no part here.
            Assert.Equal(6 * t.Minute, clock.MinuteHand.Angle, 3)
            Assert.Equal(6 * t.Second, clock.SecondHand.Angle, 3)
        Finally
            clock.FindForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub UtcOffsetMovesTheTimeAndIsLimitedToADay()
        Dim clock As Clock = ShowClock()
        Try
            Dim changed As Integer
            AddHandler clock.UtcChanged, Sub() changed += 1
            ' Setting the offset raises UtcChanged exactly once.
            clock.UtcOffset = New TimeSpan(5, 30, 0)
            Assert.Equal(1, changed)
            ' Value is read before UtcNow, so the window of 19798 to 19801 seconds around 5.5
            ' hours leaves room for the time between the two readings.
            Dim shift As TimeSpan = clock.Value - Date.UtcNow
            Assert.InRange(shift.TotalSeconds, 5.5 * 3600 - 2, 5.5 * 3600 + 1)
            ' An offset of a whole day, 24 hours, is refused with ArgumentOutOfRangeException.
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() clock.UtcOffset = TimeSpan.FromHours(24))
        Finally
            clock.FindForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub StoppedOrDisabledClockKeepsItsTime()
        Dim clock As Clock = ShowClock()
        Try
            Dim changed As Integer
            AddHandler clock.ClockRunningChanged, Sub() changed += 1
            clock.Running = False
            Assert.Equal(1, changed)
            Dim stopped As Date = clock.Value
            ' Sleeping and then pumping messages lets any pending timer tick run; the stopped
            ' value must still be unchanged afterwards.
            Threading.Thread.Sleep(250)
            Application.DoEvents()
            Assert.Equal(stopped, clock.Value)

            clock.Running = True
            Assert.True(clock.Value > stopped)
            ' Disabling the clock also stops it. The count of 3 covers the stop, the restart and
            ' the stop caused by disabling.
            clock.Enabled = False
            Assert.False(clock.Running)
            Assert.Equal(3, changed)
        Finally
            clock.FindForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateFrequencyMustDivideAHundred()
        Dim clock As Clock = ShowClock()
        Try
            Dim changed As Integer
            AddHandler clock.UpdateFrequencyChanged, Sub() changed += 1
            clock.UpdateFrequency = 25
            Assert.Equal(25, clock.UpdateFrequency)
            Assert.Equal(1, changed)
            ' 3 does not divide 100, 0 is not positive and 150 is above 100; each is rejected and
            ' leaves 25 in place.
            For Each bad As Integer In {3, 0, 150}
                Assert.Throws(Of ArgumentOutOfRangeException)(Sub() clock.UpdateFrequency = bad)
            Next
            Assert.Equal(25, clock.UpdateFrequency)
        Finally
            clock.FindForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub FramesAreDrawnInTheFrameColorAndRoundClipsTheClock()
        Dim clock As Clock = ShowClock()
        Try
            clock.FrameColor = Color.Red
            clock.BorderStyle = BorderStyles.RoundFrame
            Using bmp As Bitmap = PaintClock(clock)
                ' On the 200 by 200 clock, (100, 0) is the top of the round frame and is red,
                ' while the corner (0, 0) lies outside the circle.
                Assert.True(IsRed(bmp.GetPixel(100, 0)))
                Assert.False(IsRed(bmp.GetPixel(0, 0)))
            End Using
            clock.BorderStyle = BorderStyles.FixedSingle
            Using bmp As Bitmap = PaintClock(clock)
                ' FixedSingle draws a rectangular frame, so the corner pixel is red.
                Assert.True(IsRed(bmp.GetPixel(0, 0)))
            End Using

            Assert.True(clock.Region.IsVisible(1, 1))
            clock.BorderStyle = BorderStyles.Round
            ' Round clips the region to a circle: the corner point drops out, while the centre and
            ' the top middle stay inside.
            Assert.False(clock.Region.IsVisible(1, 1))
            Assert.True(clock.Region.IsVisible(100, 100))
            Assert.True(clock.Region.IsVisible(100, 1))
            ' BorderStyles is a flags enum, but combining Round with RoundFrame is still refused.
            Assert.Throws(Of InvalidEnumArgumentException)(Sub() clock.BorderStyle = BorderStyles.Round Or BorderStyles.RoundFrame)
        Finally
            clock.FindForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PaintingBrushAndPaintEventsReachTheHost()
        Dim clock As Clock = ShowClock()
        Try
            ' The clock is stopped and the other hands are hidden so nothing moves or is drawn
            ' over the hour hand's pixels. The handler's brush then takes the place of the hand's
            ' color.
            clock.Running = False
            clock.MinuteHand.Visible = False
            clock.SecondHand.Visible = False
            clock.HourHand.Style = HandStyle.Pointed
            AddHandler clock.HourHandPainting, Sub(sender, e) e.Brush = Brushes.Red
            Dim raised As New List(Of String)
            AddHandler clock.BackgroundPaint, Sub() raised.Add("BackgroundPaint")
            AddHandler clock.SmallMarkersPainted, Sub() raised.Add("SmallMarkersPainted")
            AddHandler clock.BigMarkersPainted, Sub() raised.Add("BigMarkersPainted")
            AddHandler clock.SymbolsPainted, Sub() raised.Add("SymbolsPainted")
            AddHandler clock.FramePainting, Sub() raised.Add("FramePainting")
            AddHandler clock.FramePainted, Sub() raised.Add("FramePainted")
            Using bmp As Bitmap = PaintClock(clock)
                ' Halfway along the prime length, on the hand's direction, is a point inside the
                ' pointed hand's fill.
                Dim p As PointF = Along(clock.HourHand, clock.HourHand.PrimeLength / 2)
                Assert.True(IsRed(bmp.GetPixel(CInt(p.X), CInt(p.Y))))
            End Using
            ' The events must be raised in this order: background, small markers, big markers,
            ' symbols, then the frame.
            Assert.Equal({"BackgroundPaint", "SmallMarkersPainted", "BigMarkersPainted", "SymbolsPainted", "FramePainting", "FramePainted"}, raised)
        Finally
            clock.FindForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub GetPointMeasuresCounterClockwiseFromThreeOClock()
        ' The angle is in radians counter-clockwise from three o'clock, with y growing downward:
        ' pi/2 from (50, 50) at distance 10 gives (50, 40).
        Assert.Equal(New PointF(50, 40), Clock.GetPoint(New PointF(50, 50), Math.PI / 2, 10))
    End Sub

    <Fact>
    Public Sub DisposingTheClockDisposesTheElementsAndTheirTags()
        Dim clock As Clock = ShowClock()
        Dim disposed As New List(Of String)
        Dim elements As Element() = {clock.HourHand, clock.CenterPoint, clock.SmallMarkers(5), clock.BigMarkers(3), clock.Symbols(7)}
        For Each element As Element In elements
            Dim tag As New Component
            AddHandler tag.Disposed, Sub() disposed.Add(element.Name)
            element.Tag = tag
        Next
        Dim explicitTag As New ExplicitlyDisposable
        clock.SecondHand.Tag = explicitTag
        clock.FindForm.Dispose()
        ' Component tags are disposed with their elements, and the list must come out in this
        ' order: hour hand, center, small marker 5, big marker 3, symbol 7.
        Assert.Equal(elements.Select(Function(e) e.Name), disposed)
        ' Dispose is private here and can be reached only through IDisposable, so the clock must
        ' dispose the tag through the interface.
        Assert.True(explicitTag.Disposed)
        ' A clock that was never shown has no markers or symbols yet.
        Dim hidden As New Clock
        ' Disposing a clock that was never shown must not throw, even though its marker and symbol
        ' arrays are still empty.
        hidden.Dispose()
    End Sub

    Private Class ExplicitlyDisposable
        Implements IDisposable
        Public Disposed As Boolean
        Private Sub Dispose() Implements IDisposable.Dispose
            Disposed = True
        End Sub
    End Class

End Class

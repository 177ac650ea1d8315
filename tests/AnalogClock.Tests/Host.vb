' Does the host form's part for the tests: shows a clock on a form, so that its Load runs and the
' elements exist, and paints it through the control.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Host

    Function ShowClock() As Clock
        Dim form As New Form
        form.ClientSize = New Size(200, 200)
        Dim clock As New Clock
        clock.Dock = DockStyle.Fill
        form.Controls.Add(clock)
        form.Show()
        Application.DoEvents()
        Return clock
    End Function

    Function PaintClock(ByVal clock As Clock) As Bitmap
        Dim bmp As New Bitmap(clock.Width, clock.Height)
        clock.DrawToBitmap(bmp, New Rectangle(0, 0, clock.Width, clock.Height))
        Return bmp
    End Function

    Function IsRed(ByVal c As Color) As Boolean
        Return c.R > 150 AndAlso c.G < 120 AndAlso c.B < 120
    End Function

    ' The point at a distance from the pivot in the direction of a hand's angle (clockwise from 12).
    Function Along(ByVal hand As Hand, ByVal distance As Single) As PointF
        Return Clock.GetPoint(hand.PivotalPoint, (90 - hand.Angle) * Math.PI / 180, distance)
    End Function

End Module

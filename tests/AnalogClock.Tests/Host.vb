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

End Module

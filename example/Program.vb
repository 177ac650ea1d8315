' Shows the clock in a window, at the local time.
Module Program

    Sub Main()
        Dim form As New Form
        form.Text = "Analog Clock"
        form.ClientSize = New Drawing.Size(300, 300)
        Dim clock As New AnalogClock.Clock
        clock.Dock = DockStyle.Fill
        clock.UtcOffset = TimeZoneInfo.Local.GetUtcOffset(Date.Now)
        form.Controls.Add(clock)
        Application.Run(form)
    End Sub

End Module

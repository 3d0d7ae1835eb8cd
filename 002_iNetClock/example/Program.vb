''' <summary>
''' Shows a ClockPicBox filling a 400 by 400 window, with the alarm hand, alarm text and snooze pie
''' switched on.
''' </summary>
Module Program
    Sub Main()
        Dim Clock As New ClockPicBox With {.Dock = DockStyle.Fill, .AlarmEnable = True, .AlarmHandShow = True, .AlarmTextShow = True, .SnoozeEnable = True, .SnoozeShow = True}
        Dim Host As New Form With {.Text = "ClockPicBox", .ClientSize = New Size(400, 400)}
        Host.Controls.Add(Clock)
        Application.Run(Host)
    End Sub
End Module

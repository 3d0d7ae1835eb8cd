''' <summary>
''' Checks ClockPicBox in two ways: its drawing, by rendering off screen and comparing pixels, and
''' its timing, by pumping the message loop so the control's own timer runs. Where collects the
''' matching pixels, and Changed boxes the difference between two renders. AssertChangeAt and
''' AssertAngle turn these into a position, or a clockwise angle from 12 o'clock about the control's
''' centre. Many tests toggle one setting at a time and carry the newest render forward, so each
''' difference shows only the last change.
''' </summary>
Public Class ClockPicBoxTests

    Private Shared Function NewClock(Width As Integer, Height As Integer) As ClockPicBox
        ' Hiding the second hand keeps its movement out of the difference between renders taken
        ' moments apart.
        Return New ClockPicBox With {.Size = New Size(Width, Height), .SecondHandShow = False}
    End Function

    Private Shared Function Render(Clock As ClockPicBox) As Bitmap
        Dim Bmp As New Bitmap(Clock.Width, Clock.Height)
        Clock.DrawToBitmap(Bmp, New Rectangle(0, 0, Clock.Width, Clock.Height))
        Return Bmp
    End Function

    ''' <summary>Lets the control's own timer run, for at most Seconds.</summary>
    Private Shared Sub Pump(Seconds As Double, Optional Done As Func(Of Boolean) = Nothing)
        ' DoEvents lets the control's timer ticks run on this thread. The loop stops at the
        ' deadline, or as soon as Done returns true.
        Dim Until = Now.AddSeconds(Seconds)
        Do While Now < Until AndAlso (Done Is Nothing OrElse Not Done())
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Private Shared Function Where(Bmp As Bitmap, Match As Func(Of Color, Point, Boolean)) As List(Of Point)
        Dim Found As New List(Of Point)
        For Y = 0 To Bmp.Height - 1
            For X = 0 To Bmp.Width - 1
                If Match(Bmp.GetPixel(X, Y), New Point(X, Y)) Then Found.Add(New Point(X, Y))
            Next
        Next
        Return Found
    End Function

    ''' <summary>The bounds of the pixels that differ between two pictures.</summary>
    Private Shared Function Changed(A As Bitmap, B As Bitmap) As Rectangle
        Dim Found = Where(B, Function(C, P) C.ToArgb <> A.GetPixel(P.X, P.Y).ToArgb)
        If Found.Count = 0 Then Return Rectangle.Empty
        ' Right and bottom are exclusive, hence the +1: changed pixels at x 10 and x 20 give Left
        ' 10 and Width 11.
        Return Rectangle.FromLTRB(Found.Min(Function(P) P.X), Found.Min(Function(P) P.Y), Found.Max(Function(P) P.X) + 1, Found.Max(Function(P) P.Y) + 1)
    End Function

    ''' <summary>Renders again and checks that what changed is centred on X, Y.</summary>
    Private Shared Function AssertChangeAt(Clock As ClockPicBox, Before As Bitmap, X As Integer, Y As Integer) As Bitmap
        Dim After = Render(Clock), Bounds = Changed(Before, After)
        Assert.False(Bounds.IsEmpty)
        ' Integer division finds the centre of the changed box, which may lie up to 12 pixels from
        ' the expected point.
        Assert.InRange(Bounds.Left + Bounds.Width \ 2, X - 12, X + 12)
        Assert.InRange(Bounds.Top + Bounds.Height \ 2, Y - 12, Y + 12)
        Return After
    End Function

    ''' <summary>Checks the angle, clockwise from 12 o'clock, of the centre of the points.</summary>
    Private Shared Sub AssertAngle(Expected As Double, Points As List(Of Point), Size As Size, Tolerance As Double)
        Assert.NotEmpty(Points)
        Dim X = Points.Average(Function(P) P.X) - Size.Width / 2, Y = Points.Average(Function(P) P.Y) - Size.Height / 2
        ' Screen Y grows downward, so -Y points to 12 o'clock. Atan2 with X first then gives the
        ' clockwise angle, for example 90 for a point right of centre.
        Dim Angle = Math.Atan2(X, -Y) * 180 / Math.PI
        ' This maps the difference into -180 to 180 before taking Abs. VB Mod keeps the sign of
        ' the dividend, hence the +540: an Angle of -170 against 180 gives -350, then 190, then
        ' 10.
        Assert.InRange(Math.Abs(((Angle - Expected) Mod 360 + 540) Mod 360 - 180), 0, Tolerance)
    End Sub

    Private Shared Function IsDark(C As Color) As Boolean
        Return C.R < 100 AndAlso C.G < 100 AndAlso C.B < 100
    End Function

    <Fact>
    Public Sub DialFitsTheSmallerSideWithTicksAndFaceNumbers()
        ' On an 800 by 400 control the dial fits the 400 pixel height and is centred at (400,
        ' 200), so 12 o'clock lies near y 0 and 3 o'clock near x 600.
        Using Clock = NewClock(800, 400)
            Dim Dial = Render(Clock)
            Assert.True(IsDark(Dial.GetPixel(400, 12)))
            Assert.True(IsDark(Dial.GetPixel(592, 200)))
            ' The spot just right of the 12 o'clock mark is expected to be light on the 12-hour
            ' dial and dark on the 24-hour one.
            Assert.False(IsDark(Dial.GetPixel(410, 8)))
            Clock.ClockType = ClockPicBox.ClockTypeStruct.Hour24
            Assert.True(IsDark(Render(Clock).GetPixel(410, 8)))
            Clock.ClockType = ClockPicBox.ClockTypeStruct.Hour12
            Clock.FaceNumCnt = 4
            Dim FourNumbers = Render(Clock)
            Assert.False(Changed(Dial, FourNumbers).IsEmpty)
            Clock.FaceNumShow = False
            Assert.False(Changed(FourNumbers, Render(Clock)).IsEmpty)
        End Using
    End Sub

    <Fact>
    Public Sub HandsShowTheCurrentTime()
        ' The minute is read before rendering, at 6 degrees per minute. The 8 degrees of tolerance
        ' allow for a minute turning over in between.
        Dim Minute = Now.Minute
        Using Clock = NewClock(300, 300)
            Clock.MinuteHandBackColor = Color.Red
            Clock.SecondHandBackColor = Color.Blue
            Clock.SecondHandShow = True
            Dim Bmp = Render(Clock)
            AssertAngle(Minute * 6, Where(Bmp, Function(C, P) C.R > 200 AndAlso C.G < 50 AndAlso C.B < 50), Clock.Size, 8)
            Dim IsBlue As Func(Of Color, Point, Boolean) = Function(C, P) C.B > 200 AndAlso C.R < 50 AndAlso C.G < 50
            Assert.NotEmpty(Where(Bmp, IsBlue))
            Clock.SecondHandShow = False
            Assert.Empty(Where(Render(Clock), IsBlue))
        End Using
    End Sub

    <Fact>
    Public Sub ReadoutsDrawAtTheirPlaces()
        Using Clock = NewClock(400, 400)
            Dim Before = Render(Clock)
            Clock.DigTimeShow = False
            ' Each toggle is checked against the render just before it, so the box covers only the
            ' readout just hidden. The digital time is above the centre, the date below it and the
            ' daylight info to the right.
            Before = AssertChangeAt(Clock, Before, 200, 110)
            Clock.DateShow = False
            Before = AssertChangeAt(Clock, Before, 200, 155)
            Clock.DaylightInfoShow = False
            Before = AssertChangeAt(Clock, Before, 280, 200)
            Clock.WeekDayEnable = False
            Dim NoWeekDay = Render(Clock)
            Clock.WeekDayEnable = True
            ' The short week day name, left of centre, gives a changed box whose width the long
            ' name from WeekDayType must exceed.
            Dim ShortName = Changed(NoWeekDay, AssertChangeAt(Clock, NoWeekDay, 120, 200))
            Clock.WeekDayType = True
            Assert.True(Changed(NoWeekDay, Render(Clock)).Width > ShortName.Width)
        End Using
    End Sub

    <Fact>
    Public Sub AlarmDrawsItsHandTimeAndEventState()
        Using Clock = NewClock(400, 400)
            Dim IsDarkRed As Func(Of Color, Point, Boolean) = Function(C, P) C.R > 90 AndAlso C.G < 30 AndAlso C.B < 30
            ' 3:00 lies at 3 × 30 = 90 degrees, and the hand appears only once AlarmEnable is on.
            Clock.AlarmTime = Today.AddHours(3)
            Clock.AlarmHandShow = True
            Assert.Empty(Where(Render(Clock), IsDarkRed))
            Clock.AlarmEnable = True
            Dim Before = Render(Clock)
            AssertAngle(90, Where(Before, IsDarkRed), Clock.Size, 8)
            Clock.AlarmTextShow = True
            Before = AssertChangeAt(Clock, Before, 200, 264)
            Clock.AlarmEventShow = True
            Before = AssertChangeAt(Clock, Before, 200, 304)
            Clock.AlarmEventEnable = True
            AssertChangeAt(Clock, Before, 200, 304)
        End Using
    End Sub

    <Fact>
    Public Sub SnoozeShowDrawsTheWindowAsAPie()
        Dim Start = Now
        Using Clock = NewClock(400, 400)
            Dim IsMagenta As Func(Of Color, Point, Boolean) = Function(C, P) C.R > 200 AndAlso C.G < 60 AndAlso C.B > 200
            Clock.SnoozeBackColor = Color.Magenta
            Clock.SnoozeEnable = True
            Assert.Empty(Where(Render(Clock), IsMagenta))
            Clock.SnoozeShow = True
            Dim Pie = Render(Clock)
            ' The wedge centre is expected 45 degrees clockwise past the hour-hand angle at the
            ' start. At 14:20 that is 2 × 30 + 10 + 45 = 115.
            AssertAngle((Start.Hour Mod 12) * 30 + Start.Minute / 2 + 45, Where(Pie, IsMagenta), Clock.Size, 15)
            Clock.SnoozeBorderEnable = False
            Assert.False(Changed(Pie, Render(Clock)).IsEmpty)
        End Using
    End Sub

    <Fact>
    Public Sub SnoozeRunsItsWindowThenEndsAndAlarmsForAMinute()
        Using Clock = NewClock(100, 100)
            Dim Ended = 0
            AddHandler Clock.OnSnoozeEnded, Sub() Ended += 1
            Clock.SnoozeDuration = TimeSpan.FromSeconds(2)
            Clock.SnoozeEnable = True
            Pump(1)
            Assert.True(Clock.SnoozeRun)
            ' Enabling the snooze starts it at about that moment, so one second into a two-second
            ' window both the run time and the time remaining sit near one second.
            Assert.InRange(Clock.SnoozeRunTime.TotalSeconds, 0.5, 1.5)
            Assert.InRange(Clock.SnoozeTimeRemains.TotalSeconds, 0.5, 1.5)
            Assert.False(Clock.SnoozeAlarm)
            ' Pumping stops once the event fires, then goes on for half a second more so that a
            ' second raise would show up in the count.
            Pump(3, Function() Ended > 0)
            Pump(0.5)
            Assert.Equal(1, Ended)
            Assert.False(Clock.SnoozeRun)
            Assert.True(Clock.SnoozeAlarm)
            ' The end moved 50 seconds back keeps the alarm; 65 seconds back clears it.
            Clock.SnoozeStartTime = Now.AddSeconds(-70)
            Clock.SnoozeDuration = TimeSpan.FromSeconds(20)
            Pump(0.3)
            Assert.True(Clock.SnoozeAlarm)
            Clock.SnoozeDuration = TimeSpan.FromSeconds(5)
            Pump(0.3)
            Assert.False(Clock.SnoozeAlarm)
        End Using
    End Sub

    <Fact>
    Public Sub SnoozeRunsOnlyWhenEnabledAndInsideItsWindow()
        Using Clock = NewClock(100, 100)
            Clock.SnoozeEnable = True
            ' A start an hour ahead is outside the window and one an hour back is inside it.
            ' Disabling the snooze stops the run even inside the window.
            Clock.SnoozeStartTime = Now.AddHours(1)
            Pump(0.3)
            Assert.False(Clock.SnoozeRun)
            Clock.SnoozeStartTime = Now.AddHours(-1)
            Pump(0.3)
            Assert.True(Clock.SnoozeRun)
            Clock.SnoozeEnable = False
            Pump(0.3)
            Assert.False(Clock.SnoozeRun)
        End Using
    End Sub

    <Fact>
    Public Sub TimerTakesTheTimeRepaintsAndRaisesTheInterrupt()
        ' The clock sits on a shown form, so it has a window that its timer can repaint.
        Using Host As New Form, Clock = NewClock(200, 200)
            Dim Ticks = 0, Paints = 0
            AddHandler Clock.OnTimerInterrupt, Sub() Ticks += 1
            AddHandler Clock.Paint, Sub() Paints += 1
            Host.Controls.Add(Clock)
            Host.Show()
            Clock.ClockTimerInterval = 50
            Dim Before = Render(Clock)
            Pump(1.2)
            ' At 50 ms, 1.2 seconds allows about 24 ticks, and the wide ranges leave room for a
            ' slow or busy machine.
            Assert.InRange(Ticks, 5, 40)
            Assert.InRange(Paints, 3, 40)
            ' 1.2 seconds always crosses at least one whole second, and the later render is
            ' expected to differ from the first.
            Assert.False(Changed(Before, Render(Clock)).IsEmpty)
        End Using
    End Sub

    <Fact>
    Public Sub IntervalAndFaceNumberCountKeepTheirLimits()
        Using Clock = NewClock(100, 100)
            ' The interval is clamped to 20 through 500 ms. The face number count is clamped to 1
            ' through 12, or 1 through 24 on the 24-hour dial.
            Clock.ClockTimerInterval = 5
            Assert.Equal(20, Clock.ClockTimerInterval)
            Clock.ClockTimerInterval = 1000
            Assert.Equal(500, Clock.ClockTimerInterval)
            Clock.FaceNumCnt = 0
            Assert.Equal(1, Clock.FaceNumCnt)
            Clock.FaceNumCnt = 30
            Assert.Equal(12, Clock.FaceNumCnt)
            Clock.ClockType = ClockPicBox.ClockTypeStruct.Hour24
            Clock.FaceNumCnt = 30
            Assert.Equal(24, Clock.FaceNumCnt)
        End Using
    End Sub

End Class

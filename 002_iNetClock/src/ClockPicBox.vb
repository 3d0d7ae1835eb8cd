' Draws an analog clock inside a PictureBox, redrawn from a timer that also drives a snooze
' countdown. Each timer tick stores the current time, invalidates the control and runs the snooze
' check. OnPaint then maps a logical square of 2000 units, centred on the origin, onto the client
' area. It draws the layers back to front: snooze pie, tick marks, numbers, text readouts, alarm
' hand, then the clock hands and centre cap. Public properties store settings in private fields
' and most call Invalidate, so a change shows on the next paint. Drawing reads only those fields
' and the time captured by the last tick.
Imports System.Drawing.Drawing2D

Public Class ClockPicBox
    Inherits PictureBox

    '-------------------------------------------------------------------------------------------------------------------
    ' User Interface
    ' --------------
    ' >> Properties
    '        Get/Set(ClockType As ClockTypeStruct)                     'Get Or Set ClockType (12-Hours/24-Hours)
    '        Get/Set(ClockTimerInterval As Integer)                    'Get Or Set TimerInterval
    '        Get/Set(ClockMinExact As Boolean)                         'Get Or Set Minute exact mode
    '        Get/Set(ClockHourExact As Boolean)                        'Get Or Set r Hour exact mode
    '        Get/Set(FaceNumShow As Boolean)                           'Get Or Set r FaceNumbers Show/Not Show
    '        Get/Set(FaceNumCnt As Integer)                            'Get Or Set r FaceNumbers Count
    '        Get/Set(SecondHandShow As Boolean)                        'Get Or Set r Second Hand Show/No Show

    Dim WithEvents _ClockTimer As Timer
    '-------------------------------------------------------------------------------------------------------------------
    ' Variables And Constants
    '           Protected :  Private
    '           ByVal     :  ByRef
    'Temp
    Dim _ClockDrwState As Drawing2D.GraphicsState
    'General   Temp                                  Type  VB6 Option
    '-----------------------------------------------------------------
    Dim _ClockFaceRadius As Integer = 1000
    ''' <summary>
    ''' Snapshot of the time used by every paint; only the timer Tick handler replaces it, so the
    ''' drawn time lags real time by at most one timer interval.
    ''' </summary>
    Dim _ClockTime As DateTime = Now()
    ''' <summary>
    ''' The enum value is also used as a number elsewhere: 12 or 24 hour positions around the dial.
    ''' </summary>
    Dim _ClockType As ClockTypeStruct = ClockTypeStruct.Hour12

    ''' <summary>
    ''' With minute exactness off, the minute hand jumps a whole 6 degree minute mark; the hour hand
    ''' by default creeps along with the minutes.
    ''' </summary>
    Private _ClockMinExact As Boolean = False
    Private _ClockHourExact As Boolean = True


    'Clock Face
    '-----------------------------------------------------------------
    ' ====> Face Minute
    Dim FaceMinuteBrushColor As Color = Color.Black
    Dim FaceMinuteBrushColor2 As Color = Color.Black
    ''' <summary>
    ''' Shared by every tick mark; DrawFaceMinutes resets its Width before each line, so after a
    ''' paint it holds the width of the last mark drawn.
    ''' </summary>
    Dim FaceMinutePen As New Pen(FaceMinuteBrushColor)
    ''' <summary>
    ''' Width and length in logical units for ordinary, every fifth and every fifteenth tick mark;
    ''' length is measured inward from the rim.
    ''' </summary>
    Dim FaceMinuteStdSize As New Size(30, 40), FaceMinute5MinSize As New Size(40, 70), FaceMinute15MinSize As New Size(40, 90)

    'Hour En Minute Hand
    '-----------------------------------------------------------------
    Dim HandCoverEnable As Boolean = True
    ''' <summary>
    ''' Me.BackColor is read once when this field initializer runs during construction, so the cap
    ''' fill keeps the colour the control had then, even if BackColor changes later.
    ''' </summary>
    Dim HandCoverColor As Color = Me.BackColor
    Dim HandCoverBorderColor As Color = Color.Black
    Dim HandCoverBrush As New SolidBrush(HandCoverColor)
    Dim HandCoverwidth As Integer = 20
    Dim HandCoverPen As New Pen(HandCoverBorderColor, HandCoverwidth)
    ''' <summary>
    ''' Radius of the centre cap in logical units, a twentieth of the 1000-unit face radius.
    ''' </summary>
    Dim HandCoverRadius As Integer = 50

    ' ====> Face Numbering
    Dim FaceNumRadiusDiff As Integer = 210
    Private _FaceNumShow As Boolean = True
    Private _FaceNumCnt As Integer = 12
    Dim FaceNumFormat As New System.Drawing.StringFormat()
    Dim FaceNumColor As Color = Color.Black
    Dim FaceNumBrush As Brush = New SolidBrush(FaceNumColor)
    ''' <summary>
    ''' Text is drawn through the same scale transform as the hands, so its size on screen follows
    ''' the size of the control.
    ''' </summary>
    Dim FaceNumFont As New Font("Bauhaus 93", 100, FontStyle.Regular)

    'Second Hand
    '-----------------------------------------------------------------
    Private _SecondHandShow As Boolean = True
    Dim SecondHandBorderColor As Color = Color.Black
    ''' <summary>
    ''' Same construction-time BackColor capture; DrawClockHands rebuilds the brush from this field
    ''' on each paint, so SecondHandBackColor does take effect.
    ''' </summary>
    Private _SecondHandBackColor As Color = Me.BackColor
    Dim SecondHandBrush As New SolidBrush(_SecondHandBackColor)
    Dim SecondHandwidth As Integer = 20
    Dim SecondHandPen As New Pen(SecondHandBorderColor, SecondHandwidth)
    ''' <summary>
    ''' The second hand is a short block at the rim, from 990 to 880 units above the centre and 64
    ''' wide; the half-pen-width offset puts the outer edge of its 20-wide border at exactly 1000.
    ''' </summary>
    Dim SecondHandRectangle As New Rectangle(-32, -_ClockFaceRadius + (SecondHandwidth / 2), 64, 110)

    'Minute Hand Private
    '-----------------------------------------------------------------
    Dim MinuteHandBorderColor As Color = Color.Black
    Private _MinuteHandBackColor As Color = Me.BackColor
    Dim MinuteHandBrush As Brush = New SolidBrush(_MinuteHandBackColor)
    Dim MinuteHandwidth As Integer = 20
    Dim MinuteHandPen As New Pen(MinuteHandBorderColor, MinuteHandwidth)
    ''' <summary>
    ''' Rectangle stands on the centre and reaches 850 units up; rotating the Graphics swings it to
    ''' the minute position.
    ''' </summary>
    Dim MinuteHandRectangle As New Rectangle(-32, -_ClockFaceRadius * 0.85F, 64, _ClockFaceRadius * 0.85F)

    'Hour Private
    '-----------------------------------------------------------------
    Dim HourHandBorderColor As Color = Color.Black
    Private _HourHandBackColor As Color = Me.BackColor
    Dim HourHandBrush As Brush = New SolidBrush(_HourHandBackColor)
    Dim HourHandwidth As Integer = 20
    Dim HourHandPen As New Pen(HourHandBorderColor, HourHandwidth)
    ''' <summary>
    ''' The hour hand reaches 620 units, shorter than the 850 of the minute hand.
    ''' </summary>
    Dim HourHandRectangle As New Rectangle(-32, -_ClockFaceRadius * 0.62F, 64, _ClockFaceRadius * 0.62F)

    'Date
    '-----------------------------------------------------------------
    Private _DateShow As Boolean = True
    Dim DateFont As New Font("Bauhaus 93", 150, FontStyle.Regular)
    Dim DateFormat As New System.Drawing.StringFormat()
    Dim DateColor As Color = Color.Black
    Dim DateBrush As Brush = New SolidBrush(DateColor)
    ''' <summary>
    ''' Text positions are logical coordinates with y growing downward, so negative y is above the
    ''' centre.
    ''' </summary>
    Dim DatePosition As New PointF(0, -225)

    'Digital Time
    '-----------------------------------------------------------------
    Private _DigTimeShow As Boolean = True
    Dim DigTimeFont As New Font("Bauhaus 93", 150, FontStyle.Regular)
    Dim DigTimeFormat As New System.Drawing.StringFormat()
    Dim DigTimeColor As Color = Color.Black
    Dim DigTimeBrush As Brush = New SolidBrush(DigTimeColor)
    ''' <summary>
    ''' Digital time sits 450 units above the centre, above the date at 225.
    ''' </summary>
    Dim DigTimePosition As New PointF(0, -450)

    'Week Day
    '-----------------------------------------------------------------
    Private _WeekDayEnable As Boolean = True
    Dim WeekDayFont As New Font("Bauhaus 93", 150, FontStyle.Regular)
    Private _WeekDayType As Boolean = False 'False= 3 Chars, True= Full Day Name
    Dim WeekDayFormat As New System.Drawing.StringFormat()
    Dim WeekDayColor As Color = Color.Black
    Dim WeekDayBrush As Brush = New SolidBrush(WeekDayColor)
    ''' <summary>
    ''' Week day sits left of centre at x = -400; the daylight letter is mirrored at +400.
    ''' </summary>
    Dim WeekDayPosition As New PointF(-_ClockFaceRadius * 0.4F, 0)

    'Daylight Savings Time / Winter Time info
    '-----------------------------------------------------------------
    Private _DaylightInfoShow As Boolean = True 'False= No Show, True= Show
    Dim DaylightInfoFont As New Font("Bauhaus 93", 150, FontStyle.Regular)
    Dim DaylightInfoFormat As New System.Drawing.StringFormat()
    Dim DaylightInfoColor As Color = Color.Black
    Dim DaylightInfoBrush As Brush = New SolidBrush(DaylightInfoColor)
    Dim DaylightInfoPosition As New PointF(_ClockFaceRadius * 0.4F, 0)

    ' ====> Alarm Text
    Dim AlarmTextFont As New Font("Bauhaus 93", 150, FontStyle.Regular)
    Private _AlarmTextShow As Boolean = False
    Dim AlarmTextFormat As New System.Drawing.StringFormat()
    Dim AlarmTextColor As Color = Color.DarkRed
    Dim AlarmTextBrush As Brush = New SolidBrush(AlarmTextColor)
    ''' <summary>
    ''' Alarm time text is 320 units below the centre; the alarm On/Off text sits lower, at 520.
    ''' </summary>
    Dim AlarmTextPosition As New PointF(0, _ClockFaceRadius * 0.32F)


    'Alarm Hand
    '-----------------------------------------------------------------
    Private _AlarmHandShow As Boolean = False
    Dim AlarmHandBorderColor As Color = Color.DarkRed
    Dim AlarmHandBrushColor As Color = Me.BackColor
    Dim AlarmHandBrush As Brush = New SolidBrush(AlarmHandBrushColor)
    Dim AlarmHandWidth As Integer = 20
    Dim AlarmHandPen As New Pen(AlarmHandBorderColor, AlarmHandWidth)
    ''' <summary>
    ''' The alarm hand body reaches 700 units; DrawAlarmHand also draws a thin line on to 930.
    ''' </summary>
    Dim AlarmHandRectangle As New Rectangle(-32, -_ClockFaceRadius * 0.7F, 64, _ClockFaceRadius * 0.7F)

    'Alarm Event
    '-----------------------------------------------------------------
    Dim AlarmEventTextPosition As New PointF(0, _ClockFaceRadius * 0.52F) 'Tekst Alarm On/Off
    Dim AlarmEventSoundPath As String = String.Empty              'Path to Alarm Sound wav File
    Private _AlarmEventEnable As Boolean = False
    Private _AlarmEventShow As Boolean = False

    'Alarm Time
    '-----------------------------------------------------------------
    Private _AlarmEnable As Boolean = False
    ''' <summary>
    ''' Date.Parse of a bare time gives today's date at that time; only hour and minute move the
    ''' hand, and the text shows the short time.
    ''' </summary>
    Private _AlarmTime As DateTime = Date.Parse("20:15:00")

    'Snooze
    '-----------------------------------------------------------------
    Private _SnoozeShow As Boolean = False ' False= No Show, True= Show
    Private _SnoozeEnable As Boolean = False 'False= Snooze disabled
    ''' <summary>
    ''' Initial values only; setting SnoozeEnable overwrites start with Now and end with Now plus
    ''' the duration.
    ''' </summary>
    Private _SnoozeStartTime As DateTime = Date.Parse("02:15:00")
    Private _SnoozeEndTime As DateTime = Date.Parse("05:15:00")
    ''' <summary>
    ''' Run, RunTime, TimeRemains and the snooze alarm flag are written back by SnoozeCheckAlarm
    ''' through ByRef arguments on every tick and exposed read-only.
    ''' </summary>
    Private _SnoozeRun As Boolean = False
    Private _SnoozeDuration As TimeSpan = TimeSpan.Parse("03:00:00") 'Snooze Duration 
    Private _SnoozeRunTime As TimeSpan = TimeSpan.Parse("0:00:00")
    Private _SnoozeTimeRemains As TimeSpan = TimeSpan.Parse("0:00:00")
    Private _SnoozeAlarm As Boolean = False
    ''' <summary>
    ''' Alpha 200 makes the snooze pie partly transparent.
    ''' </summary>
    Private _SnoozeBackColor As Color = Color.FromArgb(200, Color.Aquamarine)
    ''' <summary>
    ''' A radius of 880 keeps the pie inside the tick marks, whose inner ends reach no closer than
    ''' 890 units.
    ''' </summary>
    Dim SnoozePieRadius As Single = _ClockFaceRadius * 0.88F
    Private _SnoozeBorderEnable As Boolean = True
    Dim SnoozeBorderColor As Color = Color.Black
    Dim SnoozeBrush As Brush = New SolidBrush(_SnoozeBackColor)
    Dim SnoozeWidth As Integer = 1
    Dim SnoozePen As New Pen(SnoozeBorderColor, SnoozeWidth)

    '-------------------------------------------------------------------------------------------------------------------
    Public Enum ClockTypeStruct
        Hour12 = 12
        Hour24 = 24
    End Enum


    ''' <summary>
    ''' ClockInit prepares the centred string formats before any paint; the timer, created last,
    ''' starts the 100 ms tick that drives redraws and the snooze check.
    ''' </summary>
    Public Sub New()

        MyBase.New()
        InitializeComponent()
        ' Repaints the whole control on resize, so SetScale recomputes the fit for the new size.
        Me.ResizeRedraw = True

        ClockInit()

        ' Initialise timer
        _ClockTimer = New Timer
        With _ClockTimer
            ' 100 ms lies inside the 20 to 500 range that ClockTimerInterval enforces.
            .Interval = 100
            .Enabled = True
        End With
    End Sub

    '-------------------------------------------------------------------------------------------------------------------
    ' ==> Properties
    Public Property ClockTimerInterval As Integer
        Get
            ClockTimerInterval = _ClockTimer.Interval
        End Get
        Set(value As Integer)
            ' Clamps to 20..500 ms, e.g. 5 becomes 20 and 1000 becomes 500; a slower tick makes
            ' the drawn time and snooze state lag more.
            If value > 500 Then
                value = 500
            End If
            If value < 20 Then
                value = 20
            End If
            _ClockTimer.Interval = value
        End Set
    End Property

    Public Property ClockType As ClockTypeStruct
        Get
            ClockType = _ClockType
        End Get
        Set(value As ClockTypeStruct)
            ' FaceNumCnt is clamped against the type current when it is set, so set ClockType
            ' before FaceNumCnt.
            _ClockType = value
            Me.Invalidate()
        End Set
    End Property

    Public Property ClockMinExact As Boolean
        Get
            ClockMinExact = _ClockMinExact
        End Get
        Set(value As Boolean)
            _ClockMinExact = value
            Me.Invalidate()
        End Set
    End Property

    Public Property ClockHourExact As Boolean
        Get
            ClockHourExact = _ClockHourExact
        End Get
        Set(value As Boolean)
            _ClockHourExact = value
            Me.Invalidate()
        End Set
    End Property

    Public Property AlarmTime As DateTime
        Get
            AlarmTime = _AlarmTime
        End Get
        Set(value As DateTime)
            _AlarmTime = value
            Me.Invalidate()
        End Set
    End Property

    Public Property AlarmEnable As Boolean
        Get
            AlarmEnable = _AlarmEnable
        End Get
        Set(value As Boolean)
            _AlarmEnable = value
            Me.Invalidate()
        End Set
    End Property

    Public Property AlarmEventShow As Boolean
        Get
            AlarmEventShow = _AlarmEventShow
        End Get
        Set(value As Boolean)
            _AlarmEventShow = value
            Me.Invalidate()
        End Set
    End Property

    Public Property AlarmEventEnable As Boolean
        Get
            AlarmEventEnable = _AlarmEventEnable
        End Get
        Set(value As Boolean)
            _AlarmEventEnable = value
            Me.Invalidate()
        End Set
    End Property

    Public Property AlarmHandShow As Boolean
        Get
            AlarmHandShow = _AlarmHandShow
        End Get
        Set(value As Boolean)
            _AlarmHandShow = value
            Me.Invalidate()
        End Set
    End Property

    Public Property AlarmTextShow As Boolean
        Get
            AlarmTextShow = _AlarmTextShow
        End Get
        Set(value As Boolean)
            _AlarmTextShow = value
            Me.Invalidate()
        End Set
    End Property
    Public Property SnoozeShow As Boolean
        Get
            SnoozeShow = _SnoozeShow
        End Get
        Set(value As Boolean)
            _SnoozeShow = value
            Me.Invalidate()
        End Set
    End Property

    Public Property SnoozeEnable As Boolean                    'Set snooze function enabled/disabled 
        Get
            SnoozeEnable = _SnoozeEnable
        End Get
        Set(value As Boolean)
            ' Setting either True or False restarts the snooze window: start becomes now and end
            ' is start plus the current duration, e.g. set at 22:00 with 3 hours gives 22:00 to
            ' 01:00 the next day.
            _SnoozeEnable = value
            _SnoozeStartTime = Now()
            _SnoozeEndTime = _SnoozeStartTime.Add(_SnoozeDuration)
            Me.Invalidate()
        End Set
    End Property

    Public Property SnoozeStartTime As DateTime                   'Read or Save SnoozeStartTime
        Get
            SnoozeStartTime = _SnoozeStartTime
        End Get
        Set(value As DateTime)
            ' The end time is not recomputed here; it follows a new start only after
            ' SnoozeDuration or SnoozeEnable is set.
            _SnoozeStartTime = value
            Me.Invalidate()
        End Set
    End Property

    Public ReadOnly Property SnoozeEndTime As DateTime
        Get
            SnoozeEndTime = _SnoozeEndTime
        End Get
    End Property

    Public ReadOnly Property SnoozeRun As Boolean
        Get
            SnoozeRun = _SnoozeRun
        End Get
    End Property

    Public Property SnoozeDuration As TimeSpan                    'Read/Save Snooze Duration
        Get
            SnoozeDuration = _SnoozeDuration
        End Get
        Set(value As TimeSpan)
            _SnoozeDuration = value
            ' End is recomputed from the start held now, so setting the duration after the start
            ' keeps the pair consistent.
            _SnoozeEndTime = _SnoozeStartTime.Add(_SnoozeDuration)
            Me.Invalidate()
        End Set
    End Property
    Public ReadOnly Property SnoozeAlarm As Boolean
        Get
            SnoozeAlarm = _SnoozeAlarm
        End Get
    End Property
    Public ReadOnly Property SnoozeRunTime As TimeSpan
        Get
            SnoozeRunTime = _SnoozeRunTime
        End Get
    End Property
    Public ReadOnly Property SnoozeTimeRemains As TimeSpan
        Get
            SnoozeTimeRemains = _SnoozeTimeRemains
        End Get
    End Property

    Public Property SnoozeBackColor As Color
        Get
            SnoozeBackColor = _SnoozeBackColor
        End Get
        Set(value As Color)
            _SnoozeBackColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property SnoozeBorderEnable As Boolean
        Get
            SnoozeBorderEnable = _SnoozeBorderEnable
        End Get
        Set(value As Boolean)
            _SnoozeBorderEnable = value
            Me.Invalidate()
        End Set
    End Property

    Public Property DaylightInfoShow As Boolean
        Get
            DaylightInfoShow = _DaylightInfoShow
        End Get
        Set(value As Boolean)
            _DaylightInfoShow = value
            Me.Invalidate()
        End Set
    End Property

    Public Property WeekDayEnable As Boolean
        Get
            WeekDayEnable = _WeekDayEnable
        End Get
        Set(value As Boolean)
            _WeekDayEnable = value
            Me.Invalidate()
        End Set
    End Property

    Public Property WeekDayType As Boolean
        Get
            WeekDayType = _WeekDayType
        End Get
        Set(value As Boolean)
            _WeekDayType = value
            Me.Invalidate()
        End Set
    End Property

    Public Property DigTimeShow As Boolean
        Get
            DigTimeShow = _DigTimeShow
        End Get
        Set(value As Boolean)
            _DigTimeShow = value
            Me.Invalidate()
        End Set
    End Property

    Public Property DateShow As Boolean
        Get
            DateShow = _DateShow
        End Get
        Set(value As Boolean)
            _DateShow = value
            Me.Invalidate()
        End Set
    End Property

    Public Property SecondHandShow As Boolean
        Get
            SecondHandShow = _SecondHandShow
        End Get
        Set(value As Boolean)
            _SecondHandShow = value
            Me.Invalidate()
        End Set
    End Property

    Public Property SecondHandBackColor As Color
        Get
            SecondHandBackColor = _SecondHandBackColor
        End Get
        Set(value As Color)
            _SecondHandBackColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property MinuteHandBackColor As Color
        Get
            MinuteHandBackColor = _MinuteHandBackColor
        End Get
        Set(value As Color)
            _MinuteHandBackColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property FaceNumShow As Boolean
        Get
            FaceNumShow = _FaceNumShow
        End Get
        Set(value As Boolean)
            _FaceNumShow = value
            Me.Invalidate()
        End Set
    End Property

    Public Property FaceNumCnt As Integer
        Get
            FaceNumCnt = _FaceNumCnt
        End Get
        Set(value As Integer)
            ' Clamped from 1 up to the hour count of the current ClockType, e.g. 30 becomes 12 on
            ' a 12-hour face; DrawFaceNums spreads this many numbers evenly.
            If value < 1 Then
                value = 1
            End If
            If _ClockType = ClockTypeStruct.Hour24 Then
                If value > ClockTypeStruct.Hour24 Then
                    value = ClockTypeStruct.Hour24
                End If
            End If
            If _ClockType = ClockTypeStruct.Hour12 Then
                If value > ClockTypeStruct.Hour12 Then
                    value = ClockTypeStruct.Hour12
                End If
            End If
            _FaceNumCnt = value
        End Set
    End Property

    '===================================================================================================================
    ' ==> Draw Methods 
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' The base paint runs first, so the clock is drawn over whatever the PictureBox paints.
        MyBase.OnPaint(e)

        Dim g As Graphics = e.Graphics

        With g
            ' Apply Drawing2D.SmoothingMode
            .SmoothingMode = SmoothingMode.HighQuality
            .TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
            .CompositingQuality = CompositingQuality.HighQuality
            .PixelOffsetMode = PixelOffsetMode.HighQuality
            .InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        End With

        ' Must come before any drawing, because all coordinates below are logical units around a
        ' centred origin.
        SetScale(g)                                          'Set Scale / Size of Clock 
        '-------------------------------------------------------------------------------------------------------------
        DrawSnooze(g, _ClockTime, _ClockType, _SnoozeShow, _SnoozeStartTime, _SnoozeEndTime, SnoozePieRadius, _SnoozeBorderEnable, _SnoozeBackColor)
        ' 0.98 puts the outer ends of the tick marks at 980 units; the Double converts to the
        ' Integer parameter as 980.
        DrawFaceMinutes(g, _ClockFaceRadius * 0.98, _ClockType, FaceMinutePen, FaceMinuteStdSize, FaceMinute5MinSize, FaceMinute15MinSize) 'Draw Ticks
        DrawFaceNums(g, _FaceNumShow, _ClockFaceRadius, _ClockType, _FaceNumCnt) 'Draw Numbers r.t. Type 12/24 In A Circle
        DrawDate(g, _ClockTime, _DateShow)                                       'Draw Date 
        DrawDigitalTime(g, _ClockTime, _DigTimeShow)                             'Draw Digital Time
        '-------------------------------------------------------------------------------------------------------------
        DrawAlarmText(g, _AlarmTime, _AlarmEnable, _AlarmTextShow, _AlarmEventShow, _AlarmEventEnable)  'Draw Alarm Text Above/Below Center
        '-------------------------------------------------------------------------------------------------------------
        DrawWeekDay(g, _ClockTime, _WeekDayEnable, _WeekDayType)                 'Draw Weekday
        DrawDaylightInfo(g, _ClockTime, _DaylightInfoShow)
        '-------------------------------------------------------------------------------------------------------------
        DrawAlarmHand(g, _ClockFaceRadius, _ClockType, _AlarmEnable, _AlarmHandShow, _AlarmTime)  'Draw Alarm Needle
        DrawClockHands(g, _ClockFaceRadius, _ClockType, _ClockTime, _SecondHandShow, HandCoverEnable, _ClockHourExact, _ClockMinExact)        'Draw Clock Hands

    End Sub

    ''' <summary>
    ''' Moves the origin to the client centre and scales so that 2000 logical units span the smaller
    ''' client side. With equal DPI axes, a 400 by 300 client gets a factor of 300/2000 = 0.15, so
    ''' the 1000-unit radius is 150 pixels and touches top and bottom.
    ''' </summary>
    Private Sub SetScale(ByRef ClockGraphic As Graphics)
        Dim sizeX As Single = Me.ClientSize.Width
        Dim sizeY As Single = Me.ClientSize.Height
        'Beschermen van de Graphics in geval sizeX of sizeY nul zijn
        '-------------------------------------------------------------
        If sizeX <> 0 And sizeY <> 0 Then
            ClockGraphic.TranslateTransform(sizeX / 2, sizeY / 2)
            ' For the x axis the DPI division and multiplication cancel, leaving the smaller side
            ' in pixels over 2000.
            Dim scale As Single = Math.Min(sizeX / ClockGraphic.DpiX, sizeY / ClockGraphic.DpiX)
            ClockGraphic.ScaleTransform(scale * ClockGraphic.DpiX / 2000, scale * ClockGraphic.DpiY / 2000)
        End If
    End Sub

    ''' <summary>
    ''' Centres every text block both ways on its draw point, so each position field names the
    ''' middle of its text.
    ''' </summary>
    Private Sub ClockInit()
        FaceNumFormat.Alignment = StringAlignment.Center
        FaceNumFormat.LineAlignment = StringAlignment.Center
        DateFormat.Alignment = StringAlignment.Center
        DateFormat.LineAlignment = StringAlignment.Center
        DigTimeFormat.Alignment = StringAlignment.Center
        DigTimeFormat.LineAlignment = StringAlignment.Center
        WeekDayFormat.Alignment = StringAlignment.Center
        WeekDayFormat.LineAlignment = StringAlignment.Center
        DaylightInfoFormat.Alignment = StringAlignment.Center
        DaylightInfoFormat.LineAlignment = StringAlignment.Center
        AlarmTextFormat.Alignment = StringAlignment.Center
        AlarmTextFormat.LineAlignment = StringAlignment.Center
    End Sub

    ''' <summary>
    ''' Draws one radial mark per minute position: 60 marks 6 degrees apart on a 12-hour face, 120
    ''' marks 3 degrees apart on a 24-hour face. Each mark runs from Radius inward by its length, so
    ''' a standard mark spans 980 to 940. Every fifth mark is longer and every fifteenth is longest,
    ''' which on a 12-hour face marks the hours and quarter hours.
    ''' </summary>
    Private Sub DrawFaceMinutes(ByRef g As Graphics, Radius As Integer, Type As ClockTypeStruct, MinutePen As Pen, MinuteStdSize As Size, Minute5MinSize As Size, Minute15MinSize As Size)
        Dim StartX As Single, StartY As Single
        Dim FinishX As Single, FinishY As Single
        Dim Difference As Integer, StdAngle As Single = 360 / (Type * 5)

        For i As Integer = 1 To (Type * 5)
            ' 24-hour faces halve the standard width to 15, since their marks are twice as dense.
            If Type = ClockTypeStruct.Hour12 Then
                MinutePen.Width = MinuteStdSize.Width
            Else
                MinutePen.Width = (MinuteStdSize.Width \ 2)
            End If
            Difference = MinuteStdSize.Height

            If i Mod 5 = 0 Then
                MinutePen.Width = Minute5MinSize.Width
                Difference = Minute5MinSize.Height
            End If

            ' Checked after the multiple-of-5 test so it overrides it, since every multiple of 15
            ' is also a multiple of 5.
            If i Mod 15 = 0 Then
                MinutePen.Width = Minute15MinSize.Width
                Difference = Minute15MinSize.Height
            End If

            ' Point on the circle at the mark's angle; the marks are evenly spaced all the way
            ' round, so the +90 offset does not change the set drawn.
            StartX = GetCos((i * StdAngle) + 90) * Radius
            StartY = GetSin((i * StdAngle) + 90) * Radius
            FinishX = GetCos((i * StdAngle) + 90) * (Radius - Difference)
            FinishY = GetSin((i * StdAngle) + 90) * (Radius - Difference)
            g.DrawLine(MinutePen, StartX, StartY, FinishX, FinishY)
        Next
    End Sub

    ''' <summary>
    ''' Places NumCnt hour numbers evenly around the dial, skipping i = 0 so that the last number
    ''' drawn is the full hour count, at the top. Each label is i * Type / NumCnt rounded to an
    ''' Integer: a 12-hour face with 4 numbers gives 3, 6, 9, 12, and with 5 numbers it gives 2, 5,
    ''' 7, 10, 12, since 2.4 rounds to 2 and 4.8 to 5.
    ''' </summary>
    Private Sub DrawFaceNums(ByRef g As Graphics, Enable As Boolean, Radius As Integer, Type As ClockTypeStruct, NumCnt As Integer)
        Dim StartX As Single, StartY As Single
        Dim StdAngle As Single = 360 / Type
        Dim i As Integer = 0

        If Enable Then
            If NumCnt < 1 Then Exit Sub
            If _FaceNumCnt > ClockTypeStruct.Hour24 Then Exit Sub
            For i = 0 To NumCnt Step 1
                If i <> 0 Then
                    ' The Double converts to Integer by rounding to nearest, halves to even, so
                    ' the label and its angle always match a whole hour.
                    Dim hi As Integer = ((i * Type) / NumCnt)
                    ' Angle hi * StdAngle plus 90, with the coordinates negated in DrawString,
                    ' puts 12 at the top and 3 on the right: for hi = 3 the angle is 180, cos is
                    ' -1, and -StartX becomes +790.
                    StartX = GetCos((hi * StdAngle) + 90) * (Radius - FaceNumRadiusDiff)
                    StartY = GetSin((hi * StdAngle) + 90) * (Radius - FaceNumRadiusDiff)
                    g.DrawString(hi.ToString, FaceNumFont, FaceNumBrush, -StartX, -StartY, FaceNumFormat)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draws the minute, hour and optional second hand as rectangles standing up from the centre,
    ''' each turned by rotating the Graphics, then the centre cap over their feet. Save and Restore
    ''' around each rotation keep the angles from adding up, so every hand starts from the unrotated
    ''' frame.
    ''' </summary>
    Private Sub DrawClockHands(ByRef g As Graphics, Radius As Integer, Type As ClockTypeStruct, Time As DateTime, SecondHandsEnable As Boolean, HandCoverEnable As Boolean, HourExact As Boolean, MinutesExact As Boolean)
        Dim Position As Single = 0

        ' Each brush is disposed and rebuilt from its colour field on every paint, so a new back
        ' colour shows on the next redraw.
        MinuteHandBrush.Dispose()
        MinuteHandBrush = New SolidBrush(_MinuteHandBackColor)
        Position = GetMinuteRotation(Time, MinutesExact)                                    ' Draw Minute Hand
        _ClockDrwState = g.Save
        ' Positive degrees turn clockwise because the y axis points down, matching clock
        ' direction.
        g.RotateTransform(Position)
        g.FillRectangle(MinuteHandBrush, MinuteHandRectangle)
        g.DrawRectangle(MinuteHandPen, MinuteHandRectangle)
        g.Restore(_ClockDrwState)

        HourHandBrush.Dispose()
        HourHandBrush = New SolidBrush(_HourHandBackColor)
        Position = GetHourRotation(Time, Type, HourExact)                                   ' Draw Hour Hand'
        _ClockDrwState = g.Save
        g.RotateTransform(Position)
        g.FillRectangle(HourHandBrush, HourHandRectangle)
        g.DrawRectangle(HourHandPen, HourHandRectangle)
        g.Restore(_ClockDrwState)

        If SecondHandsEnable Then                                                           ' Draw Second Hand'
            SecondHandBrush.Dispose()
            SecondHandBrush = New SolidBrush(_SecondHandBackColor)
            ' Uses whole seconds only, so this hand steps 6 degrees per second rather than
            ' sweeping.
            Position = GetSecondRotation(Time)
            _ClockDrwState = g.Save
            g.RotateTransform(Position)
            g.FillRectangle(SecondHandBrush, SecondHandRectangle)
            g.DrawRectangle(SecondHandPen, SecondHandRectangle)
            g.Restore(_ClockDrwState)
        End If

        ' Drawn last so the cap covers the point where the hands overlap at the centre.
        If HandCoverEnable Then                                                           'Draw Cover on Hands
            g.FillEllipse(HandCoverBrush, -HandCoverRadius, -HandCoverRadius, 2 * HandCoverRadius, 2 * HandCoverRadius)
            g.DrawEllipse(HandCoverPen, -HandCoverRadius, -HandCoverRadius, 2 * HandCoverRadius, 2 * HandCoverRadius)
        End If
    End Sub

    Private Sub DrawDate(ByRef g As Graphics, Time As DateTime, Enable As Boolean)
        If Enable Then
            ' Short date pattern of the current culture.
            Dim StrOut As String = Time.ToLocalTime.ToString("d")
            g.DrawString(StrOut, DateFont, DateBrush, DatePosition, DateFormat)
        End If
    End Sub

    Private Sub DrawDigitalTime(ByRef g As Graphics, Time As DateTime, Enable As Boolean)
        If Enable Then
            ' Always 24-hour digits, whatever ClockType is set to.
            Dim Clocktime As String = Time.ToString("HH:mm:ss", System.Globalization.CultureInfo.CurrentCulture)
            g.DrawString(Clocktime, DigTimeFont, DigTimeBrush, DigTimePosition, DigTimeFormat)
        End If
    End Sub

    Private Sub DrawWeekDay(ByRef g As Graphics, Time As DateTime, Enable As Boolean, Type As Boolean) 'Type= False 3 chars / Type= True Full Dayname
        If Enable Then
            ' Abbreviated day name of the current culture, replaced by the full name when Type is
            ' True.
            Dim StrOut As String = Time.ToLocalTime.ToString("ddd")
            If Type = True Then
                StrOut = Time.ToLocalTime.ToString("dddd")
            End If
            g.DrawString(StrOut, WeekDayFont, WeekDayBrush, WeekDayPosition, WeekDayFormat)
        End If
    End Sub

    Private Sub DrawDaylightInfo(ByRef g As Graphics, Time As DateTime, Enable As Boolean)
        If Enable Then
            Dim StrOut As String
            ' Daylight saving is judged by the local time zone: S while it is in effect, W
            ' otherwise.
            If TimeZoneInfo.Local.IsDaylightSavingTime(Time) Then
                StrOut = "S"
            Else
                StrOut = "W"
            End If
            g.DrawString(StrOut, DaylightInfoFont, DaylightInfoBrush, DaylightInfoPosition, DaylightInfoFormat)
        End If
    End Sub

    ''' <summary>
    ''' Drawn only when both the alarm and its hand are enabled, using the exact hour angle. An
    ''' alarm at 20:15 on a 12-hour face therefore points at 8 * 30 + 15 * 30 / 60 = 247.5 degrees.
    ''' A thin line reaches 930 units under the 700-unit body, and the clock hands drawn later cover
    ''' it.
    ''' </summary>
    Private Sub DrawAlarmHand(ByRef g As Graphics, Radius As Integer, Type As ClockTypeStruct, AlarmEnable As Boolean, AlarmShow As Boolean, Alarm As DateTime)
        Dim Position As Single = 0
        If AlarmEnable Then
            If AlarmShow Then
                Position = GetHourRotation(Alarm, Type, True)
                _ClockDrwState = g.Save
                g.RotateTransform(Position)
                g.DrawLine(AlarmHandPen, 0, 0, 0, CSng(-(_ClockFaceRadius * 0.93)))
                g.FillRectangle(AlarmHandBrush, AlarmHandRectangle)
                g.DrawRectangle(AlarmHandPen, AlarmHandRectangle)
                g.Restore(_ClockDrwState)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing is drawn while the alarm is disabled, even if either text flag is set; the time and
    ''' the On/Off state share one font, brush and format at different heights.
    ''' </summary>
    Private Sub DrawAlarmText(ByRef g As Graphics, Alarm As DateTime, AlarmEnable As Boolean, AlarmTextShow As Boolean, AlarmEventShow As Boolean, AlarmEvent As Boolean)
        If AlarmEnable Then
            If AlarmTextShow Then
                ' Short time pattern of the current culture, unlike the fixed HH:mm:ss of the
                ' digital time.
                Dim StrOut As String = Alarm.ToShortTimeString
                g.DrawString(StrOut, AlarmTextFont, AlarmTextBrush, AlarmTextPosition, AlarmTextFormat)
            End If
            If AlarmEventShow Then
                Dim StrOut As String
                If AlarmEvent Then
                    StrOut = "On"
                Else
                    StrOut = "Off"
                End If
                g.DrawString(StrOut, AlarmTextFont, AlarmTextBrush, AlarmEventTextPosition, AlarmTextFormat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shades the snooze window as a pie slice on the hour scale, from the start angle to the end
    ''' angle, in the 880-radius square centred on the origin.
    ''' </summary>
    Private Sub DrawSnooze(ByRef g As Graphics, Time As DateTime, Type As ClockTypeStruct, Show As Boolean, SnoozeStart As DateTime, SnoozeEnd As DateTime, Radius As Single, BorderEnable As Boolean, BackColor As Color)
        If Show = True Then
            Dim StartAngle As Single = 0
            Dim EndAngle As Single = 0
            Dim SnoozeRadius As Integer = -Radius
            Dim SnoozeSize As Integer = 2 * Radius
            SnoozeBrush.Dispose()
            SnoozeBrush = New SolidBrush(BackColor)
            Dim rec As New Rectangle(SnoozeRadius, SnoozeRadius, SnoozeSize, SnoozeSize)
            ' Both edges use the exact hour angle, so minutes move them too, e.g. 02:15 on a
            ' 12-hour face is 67.5 degrees.
            StartAngle = GetHourRotation(SnoozeStart, Type, True)
            EndAngle = GetHourRotation(SnoozeEnd, Type, True)
            ' An end angle below the start means the window passes the top of the dial; adding 360
            ' keeps the sweep positive, e.g. 22:00 to 01:00 on 12 hours gives start 300, end 30 +
            ' 360 = 390, sweep 90.
            If StartAngle > EndAngle Then
                EndAngle += 360
            End If
            ' Pie angles start at the positive x axis while hand angles start at the top, hence
            ' the 90 degree shift.
            g.FillPie(SnoozeBrush, rec, StartAngle - 90, EndAngle - StartAngle)
            If BorderEnable = True Then
                g.DrawPie(SnoozePen, rec, StartAngle - 90, EndAngle - StartAngle)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every tick and updates the snooze state through its ByRef arguments, which the Tick
    ''' handler passes as the backing fields. Order matters: the end check uses Run from the
    ''' previous tick. OnSnoozeEnded therefore fires once, on the first tick at or past the end,
    ''' before Run is recomputed to False below.
    ''' </summary>
    Private Sub SnoozeCheckAlarm(Time As DateTime, Enable As Boolean, SnoozeStart As DateTime, SnoozeEnd As DateTime, ByRef Alarm As Boolean, ByRef Run As Boolean, ByRef RunTime As TimeSpan, ByRef TimeRemains As TimeSpan)
        If Run = True Then
            If Time.ToLocalTime >= SnoozeEnd.ToLocalTime Then
                Alarm = True
                RaiseEvent OnSnoozeEnded(Me, New EventArgs)
            End If
        End If

        ' The alarm flag stays True for one minute after the end and then clears, or clears at
        ' once when snooze is disabled; with an end of 13:00, SnoozeAlarm stays True until 13:01.
        If Enable = False Or (Time.ToLocalTime >= SnoozeEnd.ToLocalTime.Add(New TimeSpan(0, 1, 0))) Then
            If Alarm = True Then
                Alarm = False
            End If
        End If

        ' Run is True only while snooze is enabled and start <= now < end.
        If Enable Then
            If Time.ToLocalTime >= SnoozeStartTime.ToLocalTime Then
                If Time.ToLocalTime < SnoozeEnd.ToLocalTime Then
                    Run = True
                Else
                    Run = False
                End If
            Else
                Run = False
            End If
        Else
            Run = False
        End If

        ' Elapsed and remaining times update only while running, so after the end they keep the
        ' values of the last running tick. With start 10:00 and end 13:00, a tick at 11:30 gives
        ' 1:30 each.
        If Run = True Then
            RunTime = Time.Subtract(SnoozeStart)
            TimeRemains = SnoozeEnd.Subtract(Time)
        End If
    End Sub

    ''' <summary>
    ''' Invalidate only queues a repaint, so the snooze check and OnTimerInterrupt run before the
    ''' new time is drawn; the event passes the timer as sender.
    ''' </summary>
    Private Sub _ClockTimer_Tick(sender As Object, e As EventArgs) Handles _ClockTimer.Tick
        _ClockTime = Now()
        Me.Invalidate()  'Force OnPaint Event : Redraw 
        SnoozeCheckAlarm(_ClockTime, _SnoozeEnable, _SnoozeStartTime, _SnoozeEndTime, _SnoozeAlarm, _SnoozeRun, _SnoozeRunTime, _SnoozeTimeRemains)
        RaiseEvent OnTimerInterrupt(sender, e)
    End Sub

#Region "=> Angle Functions"
    '==================================================================================================================================================

    '--------------------------------------------------------------------------------------------------------------------------------
    ' HOUR ROTATION
    ' Clock Face = 12H Type = Positions = 12
    ' HourHand (H) Zonder AAN/UIT
    ' HourHand (H) AAN/UIT
    ' HourHand + MinuteHand
    ' HourHand + MinuteHand AAN/UIT
    ' HourHand + MinuteHand +AAN/UIT
    ' _Standaard Positie van de wijser Uur Positions = Type = 12   stdPositie = 360/Type = 360/12 = 30
    ' ==================================================================================================================================================
    Private Function GetHourRotation(Time As DateTime, Type As ClockTypeStruct, HourExact As Boolean) As Single
        ' 15 degrees per hour on a 24-hour face, 30 on a 12-hour face. Exact mode adds the minute
        ' fraction: 14:30 gives 2 * 30 + 30 * 30 / 60 = 75 on 12 hours and 14 * 15 + 7.5 = 217.5
        ' on 24 hours. Without exact mode the raw hour is used, so 14:00 on 12 hours gives 420,
        ' which draws the same as 60.
        Dim stdPos As Single = If(Type = ClockTypeStruct.Hour24, 15, 30)
        Dim sngPosH As Single = 0
        If HourExact Then
            ' Hours 13 to 23 fold to 1 to 11 on a 12-hour face; 12 and 0 stay as they are, and 12
            ' * 30 = 360 points up just like 0.
            Dim Hour As Integer = If((Type = ClockTypeStruct.Hour12 AndAlso Time.Hour > 12), Time.Hour - 12, Time.Hour)
            sngPosH = (stdPos * Hour) + ((stdPos * Time.Minute) / 60)
        Else
            sngPosH = (stdPos * Time.Hour)
        End If
        Return sngPosH
    End Function

    ''' <summary>
    ''' 6 degrees per minute; exact mode adds a tenth of a degree per second, so 10:20:30 gives 120
    ''' + 3 = 123.
    ''' </summary>
    Private Function GetMinuteRotation(Time As DateTime, MinutesExact As Boolean) As Single
        Dim stdPos As Single = 360 / 60
        Dim sngPosM As Single = 0
        If MinutesExact Then
            sngPosM = (stdPos * Time.Minute) + (Time.Second * (stdPos / 60))
        Else
            sngPosM = (stdPos * Time.Minute)
        End If
        Return sngPosM
    End Function

    Private Function GetSecondRotation(Time As DateTime) As Single
        Dim stdPos As Single = 360 / 60
        Dim sngPosS As Single = (stdPos * Time.Second)
        Return sngPosS
    End Function

    ''' <summary>
    ''' 0.0174533 approximates pi/180 and turns degrees into radians; the Double result narrows to
    ''' Single.
    ''' </summary>
    Private Shared Function GetSin(degAngle As Single) As Single
        Return Math.Sin(0.0174533F * degAngle)
    End Function

    Private Shared Function GetCos(degAngle As Single) As Single
        Return Math.Cos(0.0174533F * degAngle)
    End Function

#End Region
#Region "=> Alarm Events"
    '==================================================================================================================================================
    Public Event OnSnoozeEnded(sender As Object, e As EventArgs)
    Public Event OnTimerInterrupt(sender As Object, e As EventArgs)
    Public Event SnoozeTimes(sender As Object, e As EventArgs)
#End Region

End Class

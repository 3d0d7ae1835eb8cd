' A Windows Forms control that paints a horizontal progress bar and up to three text labels. The
' bar's filled width follows a value held between a minimum and a maximum. The Value, Maximum and
' Minimum setters clamp the numbers, recompute a fraction from 0 to 1 and invalidate the control.
' OnPaint then fills the bar, draws each enabled label and outlines the control. Each label is a
' nested definition object that keeps its own text, font, colours, alignment and a cached drawing
' rectangle. That rectangle is rebuilt whenever a label property changes and on every resize, so
' label setters and OnResize must keep calling Redraw.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design

<System.ComponentModel.Description("iNetProgressBar DortaTec" & vbCrLf & "Progressbar based on a PictureBox with additional information inside"), DesignTimeVisible(True), _
DefaultProperty("Value")> _
Public Class ProgressBarPicBox

    ''' <summary>
    ''' Chooses how DrawProgressBar fills the bar: with one colour, or with a three-stop gradient
    ''' running top to bottom or left to right.
    ''' </summary>
    Enum BarColorTypeEnum
        Solid = 1
        VerticalBlend = 2
        HorizontalBlend = 3
    End Enum
    ''' <summary>
    ''' Picks the area GetDrawingRectangle gives a label: the whole padded client area, or its left,
    ''' middle or right third.
    ''' </summary>
    Enum TextPositionType
        WholePB = 1
        LeftPB = 2
        MiddlePB = 3
        RightPB = 4
    End Enum

    ''' <summary>
    ''' Settings for one label; the visible setters call Redraw so the cached rectangle and the
    ''' painted control stay current. It keeps the owning control so it can read that control's size
    ''' and invalidate it.
    ''' </summary>
    Public Class ProgressbarTextDefinition
        Private _ProgressBar As ProgressBarPicBox

        Private _Enable As Boolean = True
        Public Property Enable() As Boolean
            Get
                Return _Enable
            End Get
            Set(ByVal Value As Boolean)
                _Enable = Value
                Me.Redraw()
            End Set
        End Property

        Private _Text As String = "1 %"
        Public Property Text() As String
            Get
                Return _Text
            End Get
            Set(ByVal Value As String)
                _Text = Value
                Me.Redraw()
            End Set
        End Property

        Private _Font As New System.Drawing.Font("Arial", 8.25F)
        Public Property Font() As System.Drawing.Font
            Get
                Return _Font
            End Get
            Set(ByVal Value As System.Drawing.Font)
                _Font = Value
                Me.Redraw()
            End Set
        End Property

        ''' <summary>
        ''' The StringFormat that DrawString actually uses. The Align setter normally rebuilds it,
        ''' but it can also be set directly, and then Align no longer describes it.
        ''' </summary>
        Private _TextAlign As System.Drawing.StringFormat = System.Drawing.StringFormat.GenericDefault
        Protected _Align As ContentAlignment = ContentAlignment.MiddleCenter
        Public Property Align() As System.Drawing.ContentAlignment
            Get
                Return _Align
            End Get
            Set(ByVal Value As System.Drawing.ContentAlignment)
                _Align = Value
                Me.TextAlign = SetStringAlignment(Value)
                Me.Redraw()
            End Set
        End Property
        Public Property TextAlign() As System.Drawing.StringFormat
            Get
                Return _TextAlign
            End Get
            Set(ByVal Value As System.Drawing.StringFormat)
                _TextAlign = Value
                Me.Redraw()
            End Set
        End Property

        Private _Position As TextPositionType = TextPositionType.MiddlePB
        Public Property Position() As TextPositionType
            Get
                Return _Position
            End Get
            Set(ByVal Value As TextPositionType)
                _Position = Value
                Me.Redraw()
            End Set
        End Property

        Private _Color As Color = Color.DimGray
        Public Property Color() As Color
            Get
                Return _Color
            End Get
            Set(ByVal Value As Color)
                _Color = Value
                Me.Redraw()
            End Set
        End Property

        Private _ColorOverlay As Color = Color.Black
        Public Property ColorOverlay() As Color
            Get
                Return _ColorOverlay
            End Get
            Set(ByVal Value As Color)
                _ColorOverlay = Value
                Me.Redraw()
            End Set
        End Property
        ''' <summary>
        ''' Filled in by Redraw from Position and the control's size. This setter does not redraw,
        ''' which lets Redraw assign the value without calling itself again.
        ''' </summary>
        Private _DrawingRectangleF As RectangleF
        Public Property DrawingRectangleF() As RectangleF
            Get
                Return _DrawingRectangleF
            End Get
            Set(ByVal Value As RectangleF)
                _DrawingRectangleF = Value
            End Set
        End Property

        Public Sub New(ByVal PB As ProgressBarPicBox)
            _ProgressBar = PB
            ' Assigning Align its own default runs the setter. TextAlign therefore starts as a
            ' MiddleCenter format instead of the generic default, and Redraw computes the first
            ' rectangle.
            Me.Align = _Align
        End Sub
        ''' <summary>
        ''' Rebuilds the label rectangle before invalidating, because OnPaint reads only the cached
        ''' DrawingRectangleF.
        ''' </summary>
        Public Sub Redraw()
            With _ProgressBar
                Me.DrawingRectangleF = .GetDrawingRectangle(Me.Position)
                .Invalidate()
            End With
        End Sub


        ''' <summary>
        ''' Splits a ContentAlignment into a vertical LineAlignment and a horizontal Alignment. For
        ''' example, BottomRight gives Far and Far, and TopCenter gives Near and Center. The code
        ''' edits a new copy of GenericDefault rather than the shared instance.
        ''' </summary>
        Private Shared Function SetStringAlignment(ByVal TextAlignment As ContentAlignment) As System.Drawing.StringFormat
            Dim Align As New StringFormat(StringFormat.GenericDefault)
            With Align
                Select Case TextAlignment
                    Case Drawing.ContentAlignment.BottomLeft, Drawing.ContentAlignment.BottomCenter, Drawing.ContentAlignment.BottomRight
                        .LineAlignment = StringAlignment.Far
                    Case Drawing.ContentAlignment.MiddleLeft, Drawing.ContentAlignment.MiddleCenter, Drawing.ContentAlignment.MiddleRight
                        .LineAlignment = StringAlignment.Center
                    Case Drawing.ContentAlignment.TopLeft, Drawing.ContentAlignment.TopCenter, Drawing.ContentAlignment.TopRight
                        .LineAlignment = StringAlignment.Near
                End Select
                Select Case TextAlignment
                    Case Drawing.ContentAlignment.TopLeft, Drawing.ContentAlignment.MiddleLeft, Drawing.ContentAlignment.BottomLeft
                        .Alignment = StringAlignment.Near
                    Case Drawing.ContentAlignment.TopCenter, Drawing.ContentAlignment.MiddleCenter, Drawing.ContentAlignment.BottomCenter
                        .Alignment = StringAlignment.Center
                    Case Drawing.ContentAlignment.TopRight, Drawing.ContentAlignment.MiddleRight, Drawing.ContentAlignment.BottomRight
                        .Alignment = StringAlignment.Far
                End Select
            End With
            Return Align
        End Function
    End Class

#Region "Public Properties"
    Private _Value As Integer = 0
    Private _Maximum As Integer = 100
    Private _Minimum As Integer = 0
    Private _BarColor As Color = Color.FromArgb(255, 25, 180, 25)
    Private _BarBlendColor1 As Color = Color.Transparent
    Private _BarBlendColor2 As Color = Color.FromArgb(255, 25, 180, 25)
    Private _BarColorType As ProgressBarPicBox.BarColorTypeEnum = BarColorTypeEnum.Solid
    ''' <summary>
    ''' Each label is created while the fields are initialized, with this control as its owner.
    ''' </summary>
    Private _Text1 As New ProgressbarTextDefinition(Me)
    Private _Text2 As New ProgressbarTextDefinition(Me)
    Private _Text3 As New ProgressbarTextDefinition(Me)
    ''' <summary>
    ''' The filled fraction of the range, from 0 to 1, used as the width multiplier during painting.
    ''' </summary>
    Private _Percentage As Single


    Public Sub New()
        InitializeComponent()
        Percentage = 0
        ' ResizeRedraw repaints the whole control when its size changes. DoubleBuffered avoids
        ' flicker from the several drawing passes in OnPaint.
        Me.ResizeRedraw = True
        Me.DoubleBuffered = True
        ' Text1 keeps the middle third, stays enabled and shows "1 %". Text2 and Text3 take the
        ' left and right thirds and start hidden and empty. The control never updates any label
        ' text from Value.
        With Text2
            .Position = TextPositionType.LeftPB
            .Enable = False
            .Text = String.Empty
        End With
        With Text3
            .Position = TextPositionType.RightPB
            .Enable = False
            .Text = String.Empty
        End With
        ' Computes all three label rectangles from the starting size.
        Me.OnResize(New System.EventArgs)
    End Sub
    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(ByVal Val As Integer)
            _Value = Val
            ' Clamps the value into the range. For example, with a range of 0..100, setting 150
            ' gives 100 and a fraction of 1, and setting -5 gives 0.
            _Value = If(_Value > _Maximum, _Maximum, _Value)
            _Value = If(_Value < _Minimum, _Minimum, _Value)
            _Percentage = GetPercentage(_Value, _Maximum, _Minimum)
            Me.Invalidate()
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(ByVal Max As Integer)
            _Maximum = Max
            ' A maximum at or below the minimum is replaced by the minimum plus 100; with Minimum
            ' 10, setting 5 gives 110. Value is then pulled down if it now exceeds the maximum.
            _Maximum = If(_Maximum <= _Minimum, _Minimum + 100, _Maximum)
            _Value = If(_Value > _Maximum, _Maximum, _Value)
            _Percentage = GetPercentage(_Value, _Maximum, _Minimum)
            Me.Invalidate()
        End Set
    End Property

    Public Property Minimum() As Integer
        Get
            Return _Minimum
        End Get
        Set(ByVal Min As Integer)
            _Minimum = Min
            ' A minimum at or above the maximum falls back to 0; with Maximum 100, setting 200
            ' gives 0.
            _Minimum = If(_Minimum >= _Maximum, 0, _Minimum)
            _Value = If(_Value < _Minimum, _Minimum, _Value)
            _Percentage = GetPercentage(_Value, _Maximum, _Minimum)
            Me.Invalidate()
        End Set
    End Property

    Public Property Percentage() As Single
        Get
            Return _Percentage
        End Get
        Set(ByVal value As Single)
            ' Stores the fraction as given, with no clamping and no invalidation. The next change
            ' to Value, Maximum or Minimum overwrites it.
            _Percentage = value
        End Set
    End Property
    Public Property BarColorType() As ProgressBarPicBox.BarColorTypeEnum
        Get
            Return _BarColorType
        End Get
        Set(ByVal Value As BarColorTypeEnum)
            _BarColorType = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property BarColor() As Color
        Get
            Return _BarColor
        End Get
        Set(ByVal Value As Color)
            _BarColor = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property BarBlendColor1() As Color
        Get
            Return _BarBlendColor1
        End Get
        Set(ByVal Value As Color)
            _BarBlendColor1 = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property BarBlendColor2() As Color
        Get
            Return _BarBlendColor2
        End Get
        Set(ByVal Value As Color)
            _BarBlendColor2 = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property Text1() As ProgressbarTextDefinition
        Get
            Return _Text1
        End Get
        Set(ByVal Value As ProgressbarTextDefinition)
            _Text1 = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property Text2() As ProgressbarTextDefinition
        Get
            Return _Text2
        End Get
        Set(ByVal Value As ProgressbarTextDefinition)
            _Text2 = Value
            Me.Invalidate()
        End Set
    End Property
    Public Property Text3() As ProgressbarTextDefinition
        Get
            Return _Text3
        End Get
        Set(ByVal Value As ProgressbarTextDefinition)
            _Text3 = Value
            Me.Invalidate()
        End Set
    End Property
#End Region
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        With e.Graphics
            .TextContrast = 4
            .TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            ' The bar is filled first so the labels draw over it, and the border is drawn last so
            ' it sits on top of both.
            DrawProgressBar(e.Graphics, _BarColorType, _BarColor, _BarBlendColor1, _BarBlendColor2, _Percentage)
            DrawText(e.Graphics, _Text1, _Percentage)
            DrawText(e.Graphics, _Text2, _Percentage)
            DrawText(e.Graphics, _Text3, _Percentage)
            DrawBorder(e.Graphics, 2)
        End With
    End Sub
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' Label rectangles depend on Width, Height and Padding, so each one is rebuilt here.
        Me.Text1.Redraw()
        Me.Text2.Redraw()
        Me.Text3.Redraw()
    End Sub
    Private Sub DrawProgressBar(ByRef Graphic As System.Drawing.Graphics, ByVal ColorType As ProgressBarPicBox.BarColorTypeEnum, ByVal Color As Color, ByVal BlendColor1 As Color, ByVal BlendColor2 As Color, ByRef Percentage As Single)
        Dim SolidBrush As New SolidBrush(Color)
        Dim ColorBlend As New Drawing2D.ColorBlend

        With Graphic
            ' The filled part starts at the left edge and uses the full height. For example, a
            ' client area 200 pixels wide at fraction 0.4 fills 80 pixels.
            Dim r As New Rectangle(0, 0, CInt(Me.ClientRectangle.Width * Percentage), Me.ClientRectangle.Height)
            ' The gradient brush spans the whole client rectangle, not just the filled part, so
            ' each colour stays at a fixed place and a growing bar uncovers more of one fixed
            ' gradient. HorizontalBlend runs left to right. Every other type gets a vertical
            ' brush, including Solid, which never uses it.
            Using LinearGradientBrush As New Drawing2D.LinearGradientBrush(Me.ClientRectangle, BlendColor1, BlendColor2, If(ColorType = ProgressBarPicBox.BarColorTypeEnum.HorizontalBlend, Drawing2D.LinearGradientMode.Horizontal, Drawing2D.LinearGradientMode.Vertical))
                Select Case ColorType
                    Case ProgressBarPicBox.BarColorTypeEnum.VerticalBlend, ProgressBarPicBox.BarColorTypeEnum.HorizontalBlend
                        ' There are three stops from top to bottom, or left to right for
                        ' HorizontalBlend: BlendColor1, BlendColor2 and BarColor. With the defaults
                        ' the bar fades from transparent at the top (left) to green by the middle.
                        ColorBlend.Colors = New Color() {BlendColor1, BlendColor2, Color}
                        ColorBlend.Positions = New Single() {0.0F, 0.5F, 1.0F}
                        LinearGradientBrush.InterpolationColors = ColorBlend
                        .FillRectangle(LinearGradientBrush, r)
                    Case ProgressBarPicBox.BarColorTypeEnum.Solid
                        .FillRectangle(SolidBrush, r)
                End Select
            End Using
            SolidBrush.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Draws the label twice under different clips. Text over the filled part uses ColorOverlay,
    ''' and text over the empty part uses Color. For example, at 200 pixels and fraction 0.25, the
    ''' first pass is clipped to x 0..50, and the second to the label rectangle minus that strip.
    ''' </summary>
    Public Sub DrawText(ByRef Graphic As System.Drawing.Graphics, ByRef Text As ProgressbarTextDefinition, ByVal Percentage As Single)
        With Text
            If .Enable Then
                Dim r As RectangleF, rTop As Region, rBottom As Region
                Dim OverlayBrush As New SolidBrush(.ColorOverlay), TextBrush As New SolidBrush(.Color)
                r = Me.ClientRectangle
                r.Width *= Percentage
                rTop = New Region(r)
                rBottom = New Region(.DrawingRectangleF)
                rBottom.Exclude(rTop)
                Graphic.Clip = rTop
                Graphic.DrawString(.Text, .Font, OverlayBrush, .DrawingRectangleF, .TextAlign)
                Graphic.Clip = rBottom
                Graphic.DrawString(.Text, .Font, TextBrush, .DrawingRectangleF, .TextAlign)
                rTop.Dispose()
                rBottom.Dispose()
                OverlayBrush.Dispose()
                TextBrush.Dispose()
                ' Resets the clip so the later labels and the border are not cut by this label's
                ' region.
                Graphic.SetClip(Me.ClientRectangle)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Draws a sunken edge with a pen of the caller's width: white along the bottom and right, dark
    ''' gray along the top and left.
    ''' </summary>
    Private Sub Draw3DBorder(ByVal g As System.Drawing.Graphics, ByVal Width As Integer)
        Dim P As New Pen(Color.White, Width)
        g.DrawLine(P, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Height), New Point(Me.ClientRectangle.Width, Me.ClientRectangle.Height))
        g.DrawLine(P, New Point(Me.ClientRectangle.Width, Me.ClientRectangle.Top), New Point(Me.ClientRectangle.Width, CInt(Me.ClientRectangle.Height - Width / 2)))
        P.Color = Color.DarkGray
        g.DrawLine(P, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Top), New Point(Me.ClientRectangle.Width, Me.ClientRectangle.Top))
        g.DrawLine(P, New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Top), New Point(Me.ClientRectangle.Left, Me.ClientRectangle.Height))
    End Sub
    Private Sub DrawBorder(ByVal g As System.Drawing.Graphics, ByVal Width As Integer)
        Dim P As New Pen(Color.DarkGray, Width)
        g.DrawRectangle(P, Me.ClientRectangle)
        P.Dispose()
    End Sub
    ''' <summary>
    ''' Splits the width into thirds and removes the padding from each. For example, Width 300,
    ''' Height 30 and padding 3 on every side place LeftPB at x 3, MiddlePB at x 103 and RightPB at
    ''' x 203, each 94 wide and 24 high. A value outside the enum returns an empty rectangle.
    ''' </summary>
    Private Function GetDrawingRectangle(ByVal Type As TextPositionType) As RectangleF
        Dim r As New RectangleF
        Select Case Type
            Case TextPositionType.WholePB
                r = New RectangleF(Me.Padding.Left, Me.Padding.Top, Me.Width - Me.Padding.Left - Me.Padding.Right, Me.Height - Me.Padding.Top - Me.Padding.Bottom)
            Case TextPositionType.LeftPB
                r = New RectangleF(Me.Padding.Left, Me.Padding.Top, CSng(Me.Width / 3) - Me.Padding.Left - Me.Padding.Right, Me.Height - Me.Padding.Top - Me.Padding.Bottom)
            Case TextPositionType.MiddlePB
                r = New RectangleF(CSng(Me.Width / 3) + Me.Padding.Left, Me.Padding.Top, CSng(Me.Width / 3) - Me.Padding.Left - Me.Padding.Right, Me.Height - Me.Padding.Top - Me.Padding.Bottom)
            Case TextPositionType.RightPB
                r = New RectangleF(CSng((Me.Width * 2) / 3) + Me.Padding.Left, Me.Padding.Top, CSng(Me.Width / 3) - Me.Padding.Left - Me.Padding.Right, Me.Height - Me.Padding.Top - Me.Padding.Bottom)
        End Select
        Return r
    End Function
    Private Function GetPercentage(ByVal Value As Integer, ByVal Maximum As Integer, ByVal Minimum As Integer) As Single
        ' Turns Value into a fraction of the range; Value 30 in a range of 10..60 gives 20 / 50 =
        ' 0.4.
        Return CSng(Value - Minimum) / CSng(Maximum - Minimum)
    End Function
End Class

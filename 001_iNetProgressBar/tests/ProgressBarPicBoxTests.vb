''' <summary>
''' Checks ProgressBarPicBox by rendering it off screen and reading the pixels back. NewBar builds a
''' 300 by 30 bar and Render paints it into a bitmap. Ink and Strongest reduce that bitmap to a
''' bounding box or to a string of dominant channels. The assertions compare these against the
''' expected thirds, colours and fill fractions. The range test and the last test read properties
''' directly instead of pixels.
''' </summary>
Public Class ProgressBarPicBoxTests

    ''' <summary>
    ''' The bar fill colour the tests expect from a default bar. It is kept as an ARGB integer so a
    ''' pixel matches only when every channel, alpha included, is equal.
    ''' </summary>
    Private Shared ReadOnly Green As Integer = Color.FromArgb(25, 180, 25).ToArgb

    Private Shared Function NewBar(Value As Integer) As ProgressBarPicBox
        Dim Bar As New ProgressBarPicBox With {.Size = New Size(300, 30)}
        Bar.Value = Value
        Return Bar
    End Function

    Private Shared Function Render(Bar As ProgressBarPicBox) As Bitmap
        Dim Bmp As New Bitmap(Bar.Width, Bar.Height)
        Bar.DrawToBitmap(Bmp, New Rectangle(0, 0, Bar.Width, Bar.Height))
        Return Bmp
    End Function

    ''' <summary>The bounds of the pixels whose colour matches, empty where none does.</summary>
    Private Shared Function Ink(Bmp As Bitmap, Match As Func(Of Color, Boolean)) As Rectangle
        ' Starts empty and grows by a union with each matching 1 by 1 pixel rectangle. Matches at
        ' (2,3) and (5,3) give (2,3,4,1), whose Right of 6 is one past the last pixel.
        Dim Bounds = Rectangle.Empty
        For Y = 0 To Bmp.Height - 1
            For X = 0 To Bmp.Width - 1
                If Match(Bmp.GetPixel(X, Y)) Then Bounds = If(Bounds.IsEmpty, New Rectangle(X, Y, 1, 1), Rectangle.Union(Bounds, New Rectangle(X, Y, 1, 1)))
            Next
        Next
        Return Bounds
    End Function

    Private Shared Function IsRed(C As Color) As Boolean
        ' The loose thresholds count strong text pixels, while antialiased edges blended with the
        ' background fall out.
        Return C.R > 200 AndAlso C.G < 60 AndAlso C.B < 60
    End Function

    Private Shared Function IsBlue(C As Color) As Boolean
        Return C.B > 200 AndAlso C.R < 60 AndAlso C.G < 60
    End Function

    ''' <summary>"R", "G" or "B": the strongest channel of each pixel, left to right.</summary>
    Private Shared Function Strongest(Bmp As Bitmap, ParamArray Points() As Point) As String
        Dim Result As String = ""
        For Each P In Points
            Dim C = Bmp.GetPixel(P.X, P.Y)
            ' Ties fall through: red equal to green gives G, and a grey with all three channels
            ' equal gives B, so each point must sit on a clearly coloured pixel.
            Result &= If(C.R > C.G AndAlso C.R > C.B, "R", If(C.G > C.B, "G", "B"))
        Next
        Return Result
    End Function

    <Fact>
    Public Sub ValueFillsItsFractionOfTheWidthUnderTheBorder()
        ' With the 0 to 100 range the next test shows, 50 fills half of 300 pixels. Columns 148
        ' and 152 sit either side of the 150 edge, and column 0 is the dark grey border.
        Dim Bmp = Render(NewBar(50))
        Assert.Equal(Green, Bmp.GetPixel(5, 5).ToArgb)
        Assert.Equal(Green, Bmp.GetPixel(148, 5).ToArgb)
        Assert.NotEqual(Green, Bmp.GetPixel(152, 5).ToArgb)
        Assert.Equal(Color.DarkGray.ToArgb, Bmp.GetPixel(0, 15).ToArgb)
    End Sub

    <Fact>
    Public Sub ValueMinimumAndMaximumKeepTheirRules()
        Dim Bar = NewBar(150)
        Assert.Equal(100, Bar.Value)
        Bar.Value = -5
        Assert.Equal(0, Bar.Value)
        Bar.Minimum = 20
        Bar.Maximum = 120
        Bar.Value = 70
        ' Percentage is (Value - Minimum) / (Maximum - Minimum), here (70 - 20) / (120 - 20) =
        ' 0.5.
        Assert.Equal(0.5F, Bar.Percentage)
        Bar.Maximum = 5
        Assert.Equal(120, Bar.Maximum)
        Bar.Minimum = 500
        Assert.Equal(0, Bar.Minimum)
        ' Lowering Maximum below the value pulls the value down from 70 to 50, giving (50 - 0) /
        ' (50 - 0) = 1. Raising Minimum above 10 later lifts the value to 40 and gives 0.
        Bar.Maximum = 50
        Assert.Equal(50, Bar.Value)
        Assert.Equal(1.0F, Bar.Percentage)
        Bar.Value = 10
        Bar.Minimum = 40
        Assert.Equal(40, Bar.Value)
        Assert.Equal(0.0F, Bar.Percentage)
    End Sub

    <Fact>
    Public Sub BarColorTypeFillsSolidOrBlendsTopToBottomOrLeftToRight()
        Dim Bar = NewBar(100)
        Bar.BarColor = Color.Blue
        Bar.BarBlendColor1 = Color.Red
        Bar.BarBlendColor2 = Color.Lime
        Dim TopMiddleBottom = {New Point(5, 3), New Point(5, 15), New Point(5, 27)}
        Dim LeftMiddleRight = {New Point(5, 4), New Point(150, 4), New Point(294, 4)}
        Dim Bmp = Render(Bar)
        Assert.Equal("BBB", Strongest(Bmp, TopMiddleBottom))
        Assert.Equal("BBB", Strongest(Bmp, LeftMiddleRight))
        ' The expected order is BarBlendColor1 at the start, BarBlendColor2 in the middle and
        ' BarColor at the end. A point near the start edge therefore reads red all along the other
        ' axis.
        Bar.BarColorType = ProgressBarPicBox.BarColorTypeEnum.VerticalBlend
        Bmp = Render(Bar)
        Assert.Equal("RGB", Strongest(Bmp, TopMiddleBottom))
        Assert.Equal("RRR", Strongest(Bmp, LeftMiddleRight))
        Bar.BarColorType = ProgressBarPicBox.BarColorTypeEnum.HorizontalBlend
        Bmp = Render(Bar)
        Assert.Equal("RRR", Strongest(Bmp, TopMiddleBottom))
        Assert.Equal("RGB", Strongest(Bmp, LeftMiddleRight))
    End Sub

    <Fact>
    Public Sub LabelsDrawInTheirThirdsInOverlayColourOverTheBar()
        Dim Bar = NewBar(50)
        Bar.Text1.Text = "MMMMMMMMMM"
        Bar.Text1.Color = Color.Blue
        Bar.Text1.ColorOverlay = Color.Red
        Dim Bmp = Render(Bar)
        Dim Red = Ink(Bmp, AddressOf IsRed), Blue = Ink(Bmp, AddressOf IsBlue)
        ' Text1 owns the middle third, 100 to 200. Its red overlay must stay left of the fill edge
        ' at 150, and its blue own colour must stay right of it.
        Assert.InRange(Red.Left, 100, 149)
        Assert.InRange(Red.Right, 101, 150)
        Assert.InRange(Blue.Left, 150, 199)
        Assert.InRange(Blue.Right, 151, 200)
        ' Text2 and Text3 start disabled, so no DimGray pixel appears until Text3, expected to
        ' draw in that colour, is enabled in the right third.
        Assert.True(Ink(Bmp, Function(C) C.ToArgb = Color.DimGray.ToArgb).IsEmpty)
        Bar.Text3.Enable = True
        Bar.Text3.Text = "MMM"
        Assert.InRange(Ink(Render(Bar), Function(C) C.ToArgb = Color.DimGray.ToArgb).Left, 200, 299)
        Bar.Text2.Enable = True
        Bar.Text2.Text = "MMM"
        Bar.Text2.ColorOverlay = Color.Red
        ' Text2 lies in the left third, wholly over the fill, so only its overlay colour shows.
        Assert.InRange(Ink(Render(Bar), AddressOf IsRed).Left, 0, 99)
    End Sub

    <Fact>
    Public Sub PositionAndAlignPlaceTheLabel()
        Dim Bar = NewBar(0)
        Bar.Text1.Text = "MMM"
        Bar.Text1.Color = Color.Blue
        Bar.Text1.Position = ProgressBarPicBox.TextPositionType.WholePB
        Bar.Text1.Align = ContentAlignment.MiddleLeft
        Dim Middle = Ink(Render(Bar), AddressOf IsBlue)
        Assert.InRange(Middle.Left, 0, 20)
        Bar.Text1.Align = ContentAlignment.BottomRight
        Dim BottomRight = Ink(Render(Bar), AddressOf IsBlue)
        Assert.InRange(BottomRight.Right, 280, 300)
        Assert.True(BottomRight.Bottom > Middle.Bottom + 3)
        ' LeftPB keeps the BottomRight alignment but within the left third, so the right edge
        ' lands near 100.
        Bar.Text1.Position = ProgressBarPicBox.TextPositionType.LeftPB
        Assert.InRange(Ink(Render(Bar), AddressOf IsBlue).Right, 80, 100)
    End Sub

    <Fact>
    Public Sub LabelRectanglesFollowSizeAndPadding()
        Dim Bar As New ProgressBarPicBox With {.Padding = New Padding(10)}
        Bar.Size = New Size(300, 30)
        ' Padding applies inside each third. The middle third, 100 to 200, less 10 on each side
        ' gives x 110 and width 80, and the height is 30 less 20 = 10.
        Assert.Equal(New RectangleF(110, 10, 80, 10), Bar.Text1.DrawingRectangleF)
        Bar.Size = New Size(600, 60)
        ' At 600 by 60 the right third runs 400 to 600, giving x 410 and width 180, with a height
        ' of 60 less 20 = 40.
        Assert.Equal(New RectangleF(410, 10, 180, 40), Bar.Text3.DrawingRectangleF)
    End Sub

End Class

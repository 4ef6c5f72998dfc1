''' <summary>
''' The layout rules that the start rests on: the 240x320 layout scaled to the screen, with its
''' adjustments above 1.7, and the fonts sized from the height factor.
''' </summary>
Public Class LayoutTests
    ''' <summary>
    ''' Sets the shared factors that the sizing calls and the fonts read. They are globals that
    ''' outlast a test, so every test sets them before it scales anything.
    ''' </summary>
    Private Sub SetFactors(ByVal widthFactor As Double, ByVal heightFactor As Double)
        SizeGlobals.WidthTimes = widthFactor
        SizeGlobals.HeightTimes = heightFactor
    End Sub

    <Fact>
    Public Sub ControlsScaleAndAbove17LoseSixPixelsAndMoveDownUnlessAtTheTop()
        ' At 1.5 the 65x15 control at 12,110 is expected to become 98x22 at 18,165, which is each
        ' value times 1.5, rounded.
        Dim sz As New Size(65, 15), loc As New Point(12, 110)
        SetFactors(1.5, 1.5)
        SizeGlobals.SizeMoveControl(sz, loc)
        Assert.Equal(New Size(98, 22), sz)
        Assert.Equal(New Point(18, 165), loc)

        sz = New Size(65, 15) : loc = New Point(12, 110)
        SetFactors(2, 2)
        SizeGlobals.SizeMoveControl(sz, loc)
        ' At 2 the height would be 30, but 24 is expected: six pixels are lost above 1.7. The Y of
        ' 220 is expected as 226, six pixels lower.
        Assert.Equal(New Size(130, 24), sz)
        Assert.Equal(New Point(24, 226), loc)

        sz = New Size(65, 15) : loc = New Point(12, 0)
        SizeGlobals.SizeMoveControl(sz, loc)
        ' With the factors still at 2, a control at Y 0 keeps 0 and moves only sideways, from 12
        ' to 24.
        Assert.Equal(New Point(24, 0), loc)
    End Sub

    <Fact>
    Public Sub LabelsAndBoxesKeepTheirScaledHeightAbove17()
        Dim box As New CheckBox With {.Size = New Size(100, 15), .Location = New Point(5, 62)}
        SetFactors(2, 2)
        SizeGlobals.SizeMoveCheckBoxFont8Bold(box)
        ' Check boxes scale without the six-pixel loss: 100x15 at 5,62 becomes 200x30 at 10,130.
        Assert.Equal(New Size(200, 30), box.Size)
        Assert.Equal(New Point(10, 130), box.Location)
        Assert.Same(TheFonts.Font8Bold, box.Font)
    End Sub

    <Fact>
    Public Sub FontsFollowTheHeightFactor()
        SetFactors(1, 1.25)
        ' Building TheFonts rebuilds the shared fonts from the current height factor. The instance
        ' is never read; the test reads the shared properties.
        Dim fonts As New TheFonts
        Assert.Equal(12, TheFonts.Font10Bold.Size)
        Assert.Equal(14, TheFonts.Font11Bold.Size)
        Assert.Equal(8, TheFonts.Font8.Size)

        SetFactors(1, 2)
        fonts = New TheFonts
        ' At a height factor of 2, the expected sizes are not a single multiple of the names: 14
        ' becomes 28, 8 becomes 12, 8 bold becomes 14 and 7 becomes 10.
        Assert.Equal(28, TheFonts.Font14Bold.Size)
        Assert.Equal(12, TheFonts.Font8.Size)
        Assert.Equal(14, TheFonts.Font8Bold.Size)
        Assert.Equal(10, TheFonts.Font7Regular.Size)
    End Sub
End Class

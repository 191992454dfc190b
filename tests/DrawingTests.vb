''' <summary>Each gauge draws its test value (job 8) and its pictures from the templates folder.</summary>
Public Class DrawingTests

    ''' <summary>
    ''' A two-pixel margin around (x, y) absorbs rounding in the drawn line: any lit pixel in the
    ''' 5x5 square counts.
    ''' </summary>
    Private Shared Function Near(ByVal surface As Bitmap, ByVal x As Integer, ByVal y As Integer) As Boolean
        Return LitCount(surface, New Rectangle(x - 2, y - 2, 5, 5)) > 0
    End Function

    ''' <summary>
    ''' Scans one-pixel columns from the right and returns the first lit one, or -1 for a blank
    ''' surface, so text that grows rightward moves this edge.
    ''' </summary>
    Private Shared Function RightEdge(ByVal surface As Bitmap) As Integer
        For x As Integer = surface.Width - 1 To 0 Step -1
            If LitCount(surface, New Rectangle(x, 0, 1, surface.Height)) > 0 Then Return x
        Next
        Return -1
    End Function

    Private Shared Function DrawAt(ByVal gauge As GaugeBase, ByVal value As Double) As Bitmap
        ' Writes the value field directly, without going through a property, then draws.
        gauge._currentValue = value
        Return Draw(gauge)
    End Function

    <Fact>
    Public Sub LabelledGaugeDrawsItsValueAsText()
        NewTemplatesFolder()
        Dim label As LabelledGauge = Build(DefaultLine(4))
        Dim surface As Bitmap = DrawAt(label, 88)
        ' The value text lands in the 80x40 box at (200, 100), and nothing is drawn in the
        ' top-left 200x100.
        Assert.True(LitCount(surface, New Rectangle(200, 100, 80, 40)) > 20)
        Assert.Equal(0, LitCount(surface, New Rectangle(0, 0, 200, 100)))
        ' A negative decimal count still draws the value.
        label.DecimalPlaces = -1
        Assert.True(LitCount(DrawAt(label, 88), New Rectangle(200, 100, 80, 40)) > 20)
    End Sub

    <Fact>
    Public Sub NeedlePointsAtTheValueAngle()
        NewTemplatesFolder()
        WritePicture("cap.png", 8, 8, Color.Blue)
        ' Centre (240,136), radius 80, from 225 degrees clockwise through 270 for 0 to 100.
        Dim needle As NeedleGauge = Build(LineWith(2, 10, "cap.png"))
        ' The cap picture is centred on the needle's centre pixel.
        Assert.Equal(Color.Blue.ToArgb(), DrawAt(needle, 0).GetPixel(240, 136).ToArgb())
        ' 49 is about 70·sin 45°, a point 70 pixels along the needle at 225°, which lies down and
        ' to the left of the centre.
        Assert.True(Near(DrawAt(needle, 0), 240 - 49, 136 + 49))
        ' 50 is half of 0..100, so the angle is 225 − 135 = 90 and the needle points straight up;
        ' 70 pixels up is y 66.
        Assert.True(Near(DrawAt(needle, 50), 240, 136 - 70))
        ' The drawing at 50 leaves nothing at the position for 0.
        Assert.False(Near(DrawAt(needle, 50), 240 - 49, 136 + 49))
        ' Values past the end stop at the end.
        Assert.True(Near(DrawAt(needle, 500), 240 + 49, 136 + 49))
        ' Anticlockwise (a yes/no field the string store hides) mirrors the value in its range.
        Dim mirrored As NeedleGauge = Build(LineWith(2, 8, "100", 9, "200"))
        ' _anticlockwise is private, so reflection sets it.
        GetType(PointerGauge).GetField("_anticlockwise", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(mirrored, True)
        ' With a range of 100..200 run anticlockwise, the start value 100 draws at the end angle,
        ' 225 − 270 = −45, down and to the right.
        Assert.True(Near(DrawAt(mirrored, 100), 240 + 49, 136 + 49))
        ' 150 is midway, so the needle still points straight up.
        Assert.True(Near(DrawAt(mirrored, 150), 240, 136 - 70))
    End Sub

    <Fact>
    Public Sub ArcFillsItsShareOfTheSweepWithPenOrPicture()
        NewTemplatesFolder()
        Dim arc As ImageArcGauge = Build(DefaultLine(3))
        ' Centre (240,136), ring from radius 80 to 100, from 225 degrees through 270.
        Dim half As Bitmap = DrawAt(arc, 50)
        ' (150, 136) lies 90 pixels left of the centre at 180°, which is reached at (225 − 180) /
        ' 270 · 100 ≈ 16.7, so it is lit at 50.
        Assert.True(Lit(half, 150, 136))
        ' (176, 72) lies about 90.5 pixels out at 135°, which is reached at 33.3.
        Assert.True(Lit(half, 240 - 64, 136 - 64))
        ' (330, 136) is at 0°, which is reached only at (225 − 0) / 270 · 100 ≈ 83.3.
        Assert.False(Lit(half, 330, 136))
        ' The centre lies inside the inner radius of 80, so it is never drawn.
        Assert.False(Lit(half, 240, 136))
        Assert.True(Lit(DrawAt(arc, 100), 330, 136))
        ' Values below the start stop at the start.
        Assert.Equal(0, LitCount(DrawAt(arc, -50), New Rectangle(230, 216, 20, 20)))

        WritePicture("fill.png", 200, 200, Color.Blue)
        ' Setting the picture marks the gauge for redraw.
        arc.ImageFile = "fill.png"
        Assert.True(arc.IsRedrawNeeded())
        ' The picture fills the ring in place of the pen's colour.
        Assert.Equal(Color.Blue.ToArgb(), DrawAt(arc, 100).GetPixel(330, 136).ToArgb())
        ' The picture's file name is written into the log line.
        Assert.Contains("fill.png", arc.ToLogLine())
    End Sub

    <Fact>
    Public Sub BarShowsItsShareOfThePictureAndThePeakLine()
        NewTemplatesFolder()
        WritePicture("bar.png", 30, 200, Color.Blue)
        ' At (400,40), 0 to 100, a red peak line two pixels wide.
        Dim bar As PeakHoldBarGauge = Build(LineWith(7, 3, "bar.png", 11, "Yes"))
        ' The peak is set directly, past any timing.
        bar._peakValue = 80
        Dim up As Bitmap = DrawAt(bar, 50)
        ' 50 of 0..100 shows half of the 200-pixel picture, from the bottom up: rows 140 to 239.
        Assert.Equal(Color.Blue.ToArgb(), up.GetPixel(410, 200).ToArgb())
        Assert.False(Lit(up, 410, 100))
        ' Peak 80 is 160 pixels up from the bottom edge at 240, so the line sits at y 80.
        Assert.Equal(Color.Red.ToArgb(), up.GetPixel(410, 80).ToArgb())
        ' With a pixel step the fill is cut down to whole steps: 105 pixels show as 100.
        bar.PixelStep = 10
        ' 52.5 gives 105 pixels, cut to 100, so the fill still starts at row 140: row 145 is lit,
        ' and row 137, which 105 pixels would reach, stays dark.
        Dim stepped As Bitmap = DrawAt(bar, 52.5)
        Assert.Equal(Color.Blue.ToArgb(), stepped.GetPixel(410, 145).ToArgb())
        Assert.False(Lit(stepped, 410, 137))
        bar.PixelStep = 1
        bar.ShowDirection = "Down"
        ' Down fills from the top instead: rows 40 to 139.
        Dim down As Bitmap = DrawAt(bar, 50)
        Assert.Equal(Color.Blue.ToArgb(), down.GetPixel(410, 60).ToArgb())
        Assert.False(Lit(down, 410, 180))
    End Sub

    <Fact>
    Public Sub SliderIconTravelsAlongTheTrack()
        NewTemplatesFolder()
        WritePicture("track.png", 200, 40, Color.Blue)
        WritePicture("knob.png", 20, 20, Color.Lime)
        ' At (140,200), 0 to 100, label "Slider" 20 pixels above.
        Dim slider As SliderGauge = Build(LineWith(6, 11, "track.png", 12, "knob.png", 13, "Yes"))
        Dim right As Bitmap = DrawAt(slider, 25)
        ' The knob travels 200 − 20 = 180 pixels; 25 % of that is 45, plus 10 to the knob's
        ' centre, at y 200 + 10.
        Assert.Equal(Color.Lime.ToArgb(), right.GetPixel(140 + 45 + 10, 210).ToArgb())
        ' Past the knob, the track picture shows.
        Assert.Equal(Color.Blue.ToArgb(), right.GetPixel(140 + 135 + 10, 210).ToArgb())
        ' The label draws in the 20 rows above the gauge.
        Assert.True(LitCount(right, New Rectangle(140, 180, 100, 20)) > 10)
        slider.Direction = "Left"
        ' Left runs from the far end, so 25 sits at 75 % of 180, which is 135.
        Assert.Equal(Color.Lime.ToArgb(), DrawAt(slider, 25).GetPixel(140 + 135 + 10, 210).ToArgb())
        ' The peak reading with three decimals is one digit wider than with two.
        Dim peak As SliderGauge = Build(LineWith(6, 18, "Current Value"))
        peak._peakValue = 1.5
        peak.DecimalPlaces = 2
        ' In "Current Value" mode the peak reading is drawn as text, and its rightmost lit column
        ' is measured.
        Dim twoPlaces As Integer = RightEdge(Draw(peak))
        peak.DecimalPlaces = 3
        ' A width change of 4 to 11 pixels allows for exactly one more digit at this font size.
        Assert.InRange(RightEdge(Draw(peak)) - twoPlaces, 4, 11)
    End Sub

    <Fact>
    Public Sub ButtonDrawsItsPictureAtTheOffset()
        NewTemplatesFolder()
        WritePicture("button.png", 10, 10, Color.Blue)
        Dim button As GaugeBase = Build(LineWith(5, 2, "button.png", 8, "5", 9, "6"))
        Dim surface As Bitmap = Draw(button)
        ' Offset fields 8 and 9 shift the picture from (20, 200) by (5, 6).
        Assert.Equal(Color.Blue.ToArgb(), surface.GetPixel(20 + 5, 200 + 6).ToArgb())
        ' The column just left of the offset stays unlit, so the picture starts exactly there.
        Assert.False(Lit(surface, 20 + 4, 200 + 6))
    End Sub

    <Fact>
    Public Sub TriggerTakesItsPictureSizeAndStaysHiddenWithoutARule()
        Dim canvas As GaugeCanvas = OpenCanvas()
        WritePicture("warn.png", 20, 30, Color.Blue)
        ' The gauges go straight into the list: the trigger gets warn.png in field 2 and "SPEED 5"
        ' in field 5.
        canvas.Gauges.Add(Build(LineWith(8, 2, "warn.png", 5, "SPEED 5")))
        canvas.Gauges.Add(Build(DefaultLine(4)))
        Dim trigger As GaugeBase = canvas.Gauges(0)
        ' The trigger's bounds take the picture's 20x30 size.
        Assert.Equal(New Size(20, 30), New Size(trigger._width, trigger._height))
        ' The name index is rebuilt after the direct adds to the list.
        canvas.BuildNameIndex()
        ' Nothing is drawn in the trigger's 20x30 area.
        Assert.Equal(0, LitCount(Draw(trigger), New Rectangle(420, 220, 20, 30)))
    End Sub

End Class

''' <summary>Gauges built from their template lines (job 2, and the lines jobs 9, 10 and 14 rest on).</summary>
Public Class GaugeLineTests

    <Fact>
    Public Sub EachDefaultLineBuildsItsGaugeType()
        NewTemplatesFolder()
        Dim expected() As Type = {GetType(ButtonGauge2), GetType(NeedleGauge), GetType(ImageArcGauge), GetType(LabelledGauge),
                                  GetType(ButtonGauge), GetType(SliderGauge), GetType(PeakHoldBarGauge), GetType(TriggerGauge)}
        For n As Integer = 1 To 8
            ' Line n builds the type expected(n − 1).
            Dim gauge As GaugeBase = Build(DefaultLine(n))
            Assert.IsType(expected(n - 1), gauge)
            ' Field 1 is the gauge's name.
            Assert.Equal(DefaultFields(n)(1), gauge.GaugeName)
            ' A freshly built gauge has no redraw pending.
            Assert.False(gauge.IsRedrawNeeded())
            ' Every default gauge lies inside the 480x272 background.
            Assert.True(New Rectangle(0, 0, 480, 272).Contains(New Rectangle(gauge._originX, gauge._originY, gauge._width, gauge._height)), gauge.GaugeName)
        Next
    End Sub

    <Fact>
    Public Sub UnknownTypeGivesNothing()
        ' Unknown type text gives Nothing instead of an exception, even with only two fields.
        Assert.Null(GaugeFactory.Create(New String() {"no such gauge", "x"}))
    End Sub

    <Fact>
    Public Sub CommaJoinedGaugesWriteTheirLineBack()
        NewTemplatesFolder()
        ' The trigger's notes in field 11 carry a \n, so the write-back must re-encode the line
        ' break.
        Dim trigger As String = LineWith(8, 1, "T1", 3, "7", 4, "9", 7, "Speed", 8, "11", 9, "12", 10, "13", 11, "first\nsecond")
        Dim written() As String = Build(trigger).ToLogLine().Split(","c)
        ' Field 6 is the trigger's yes/no text, which the string store hides.
        written(6) = String.Empty
        ' Once field 6 is blanked, every other field comes back as it was read.
        Assert.Equal(trigger, String.Join(",", written))
        Dim button As String = LineWith(5, 1, "B1", 3, "Launch", 4, "1", 5, "2", 6, "3", 7, "4", 8, "5", 9, "6", 10, "note")
        ' The button line comes back unchanged.
        Assert.Equal(button, Build(button).ToLogLine())
    End Sub

    <Fact>
    Public Sub RowConstructorsReadEachFieldFromItsPlace()
        NewTemplatesFolder()
        ' The needle reads log reference 2, location 3 and 4, size 5, angles 6 and 7, values 8 and
        ' 9, clip 12 to 15 and notes 20.
        Dim needle As NeedleGauge = Build(LineWith(2, 2, "RPM", 3, "101", 4, "102", 5, "50", 6, "-90", 7, "180", 8, "2", 9, "8",
                                                     12, "1", 13, "2", 14, "3", 15, "4", 20, "a\nb"))
        Assert.Equal("RPM", needle.LogReference)
        Assert.Equal(New Point(101, 102), needle.Location)
        Assert.Equal(50.0F, needle.GaugeSize)
        ' Field 5 acts as a radius: origin = location − 50 = (51, 52), and width and height are 2
        ' · 50 = 100.
        Assert.Equal(New Rectangle(51, 52, 100, 100), New Rectangle(needle._originX, needle._originY, needle._width, needle._height))
        Assert.Equal(-90.0F, needle.GaugeDegreesStart)
        Assert.Equal(180.0F, needle.GaugeDegreesRotate)
        Assert.Equal(2.0, needle.GaugeValueStart)
        Assert.Equal(8.0, needle.GaugeValueEnd)
        Assert.Equal(New Rectangle(1, 2, 3, 4), needle.ClipRegionRectangle)
        Assert.Equal("a" & vbCrLf & "b", needle.GetNotes())

        ' The arc puts its inner radius at field 6, which shifts its later fields one place:
        ' values 9 and 10, clip 13 to 16 and notes 21.
        Dim arc As ImageArcGauge = Build(LineWith(3, 5, "60", 6, "40", 7, "10", 8, "90", 9, "-5", 10, "5", 13, "5", 14, "6", 15, "7", 16, "8", 21, "n"))
        Assert.Equal(60.0F, arc.GaugeSize)
        Assert.Equal(40.0F, arc.InnerRadius)
        Assert.Equal(10.0F, arc.GaugeDegreesStart)
        Assert.Equal(90.0F, arc.GaugeDegreesRotate)
        Assert.Equal(-5.0, arc.GaugeValueStart)
        Assert.Equal(New Rectangle(5, 6, 7, 8), arc.ClipRegionRectangle)
        Assert.Equal("n", arc.GetNotes())

        ' The labelled line carries the peak fields at 21 to 24 and the notes at 25, the five
        ' fields the short layout lacks.
        Dim label As LabelledGauge = Build(LineWith(4, 3, "150", 4, "60", 5, "90", 6, "45", 8, "Oil", 9, "3", 10, "4", 11, "15", 13, "psi",
                                                     14, "5", 15, "6", 16, "9", 17, "Far", 18, "30", 19, "2", 21, "7", 22, "8", 23, "11", 24, "Center", 25, "x"))
        Assert.Equal(New Point(150, 60), label.GaugePosition)
        Assert.Equal(New Size(90, 45), label.GaugeSize)
        Assert.Equal("Oil", label.LabelName)
        Assert.Equal(New Point(3, 4), label.LabelPosition)
        Assert.Equal(15, label.LabelFontSize)
        Assert.Equal("psi", label.UnitsName)
        Assert.Equal(New Point(5, 6), label.UnitsPosition)
        Assert.Equal(9, label.UnitFontSize)
        Assert.Equal(StringAlignment.Far, label.TextAlignment)
        Assert.Equal(30, label.DisplayValueFontSize)
        Assert.Equal(2, label.DecimalPlaces)
        Assert.Equal(New Point(7, 8), label.PeakOffset)
        Assert.Equal(11, label.PeakValueFontSize)
        Assert.Equal(StringAlignment.Center, label.PeakValueAlignment)
        Assert.Equal("x", label.GetNotes())

        ' The slider reads its range from 7 to 9, label 13 to 17, peak mode 18, peak layout 19 to
        ' 22, decimals 23 and notes 24.
        Dim slider As SliderGauge = Build(LineWith(6, 3, "20", 4, "30", 5, "150", 6, "25", 7, "-10", 8, "10", 9, "2", 10, "Up", 13, "Yes", 14, "Boost",
                                                     15, "1", 16, "2", 17, "14", 18, "Current Value", 19, "3", 20, "4", 21, "16", 22, "Far", 23, "1", 24, "s"))
        Assert.Equal(New Point(20, 30), slider.GaugePosition)
        Assert.Equal(New Size(150, 25), slider.GaugeSize)
        Assert.Equal(-10, slider.MinValue)
        Assert.Equal(10, slider.MaxValue)
        Assert.Equal(2, slider.StepValue)
        Assert.Equal("Up", slider.Direction)
        Assert.Equal("Yes", slider.ShowLabel)
        Assert.Equal(New Point(1, 2), slider.LabelPosition)
        Assert.Equal(14, slider.LabelFontSize)
        Assert.Equal("Current Value", slider.ShowPeakOptions)
        Assert.Equal(New Point(3, 4), slider.PeakOffset)
        Assert.Equal(16, slider.PeakValueFontSize)
        Assert.Equal(StringAlignment.Far, slider.PeakValueAlignment)
        Assert.Equal(1, slider.DecimalPlaces)
        Assert.Equal("s", slider.GetNotes())

        ' The bar reads its range from 8 and 9, the peak line from 11 to 15, hold time 16, pixel
        ' step 17 and notes 18.
        Dim bar As PeakHoldBarGauge = Build(LineWith(7, 4, "5", 5, "6", 6, "7", 7, "8", 8, "-1", 9, "1", 10, "Left", 11, "Yes",
                                                       12, "10", 13, "20", 14, "30", 15, "3", 16, "250", 17, "4", 18, "b"))
        Assert.Equal(New Point(5, 6), bar.Location)
        Assert.Equal(New Size(7, 8), bar.GaugeSize)
        Assert.Equal(-1.0, bar.GaugeValueStart)
        Assert.Equal("Left", bar.ShowDirection)
        Assert.Equal("Yes", bar.ToShowPeakHoldLine)
        ' Fields 12, 13 and 14 are the pen's red, green and blue, and 15 is its width.
        Assert.Equal(Color.FromArgb(10, 20, 30), bar.PenColor)
        Assert.Equal(3, bar.PenWidth)
        Assert.Equal(250, bar.PeakHoldMS)
        Assert.Equal(4, bar.PixelStep)
        Assert.Equal("b", bar.GetNotes())

        ' The push button reads a template file name at field 3, the click area from 4 to 7 and
        ' the label position from 8 and 9.
        Dim pushButton As ButtonGauge2 = Build(LineWith(1, 3, "page.eptz", 4, "1", 5, "2", 6, "3", 7, "4", 8, "5", 9, "6", 10, "p"))
        Assert.Equal("page.eptz", pushButton.TemplateFileName)
        Assert.Equal(New Rectangle(1, 2, 3, 4), pushButton.ClickArea)
        Assert.Equal(New Point(5, 6), pushButton.LabelPosition)
        Assert.Equal("p", pushButton.GetNotes())
    End Sub

    <Fact>
    Public Sub ShortLabelledLineIsTheLabelledLayoutWithoutPeak()
        NewTemplatesFolder()
        Dim fields() As String = DefaultFields(4)
        fields(8) = "Water"
        ' Field 20 is set to Yes, but only fields 0 to 19 are kept, so the Yes never reaches the
        ' short line.
        fields(20) = "Yes"
        Dim shortLine As New List(Of String)(fields.Take(20))
        ' Field 20 carries the notes and field 21 stays empty.
        shortLine.Add("kept")
        shortLine.Add(String.Empty)
        Dim gauge As LabelledGauge = GaugeFactory.Create(shortLine.ToArray())
        Assert.IsType(Of ExtendedGaugeRecord)(gauge)
        Assert.Equal("Water", gauge.LabelName)
        Assert.Equal("kept", gauge.GetNotes())
        ' _peakSetting is private and is read by reflection: the mode stays None.
        Assert.Equal(ParseHelpers.PeakMode.None, CType(GetType(LabelledGauge).GetField("_peakSetting", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(gauge), ParseHelpers.ParsedSetting).Mode)
        ' Reading the short line leaves nothing to redraw.
        Assert.False(gauge.IsRedrawNeeded())
    End Sub

    <Fact>
    Public Sub RangeRulesRejectBadLinesAndEdits()
        NewTemplatesFolder()
        ' The needle's end value, 0, lies below its start, 100.
        Assert.ThrowsAny(Of Exception)(Function() Build(LineWith(2, 8, "100", 9, "0")))
        ' A start angle of −360 is rejected.
        Assert.ThrowsAny(Of Exception)(Function() Build(LineWith(2, 6, "-360")))
        ' An arc sweep of 361 degrees is rejected.
        Assert.ThrowsAny(Of Exception)(Function() Build(LineWith(3, 8, "361")))
        ' The bar's start equals its end, 5.
        Assert.ThrowsAny(Of Exception)(Function() Build(LineWith(7, 8, "5", 9, "5")))
        ' The trigger's x, field 3, is not a number.
        Assert.ThrowsAny(Of Exception)(Function() Build(LineWith(8, 3, "left")))
        ' An arc's inner radius may not pass its outer radius of 100.
        Assert.ThrowsAny(Of Exception)(Function() Build(LineWith(3, 6, "120")))
        ' A bar's start stays below its end when either is edited.
        Dim bar As PeakHoldBarGauge = Build(DefaultLine(7))
        ' Moving the start up to the end value, 100, is refused.
        Assert.ThrowsAny(Of Exception)(Sub() bar.GaugeValueStart = 100)
        Assert.ThrowsAny(Of Exception)(Sub() bar.GaugeValueEnd = 0)
        ' The refused edits leave both values as they were.
        Assert.Equal(New Double() {0, 100}, New Double() {bar.GaugeValueStart, bar.GaugeValueEnd})
    End Sub

End Class

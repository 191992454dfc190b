''' <summary>The design surface: open, mouse and keys, the canvas menu, copy, delete, order, save.</summary>
Public Class CanvasTests

    ''' <summary>
    ''' Joins each gauge's GaugeName in list order with single spaces, so a gauge with an empty name
    ''' leaves two spaces in a row, which the copy test turns into "(blank)".
    ''' </summary>
    Private Shared Function Names(ByVal canvas As GaugeCanvas) As String
        Return String.Join(" ", canvas.Gauges.Select(Function(g) g.GaugeName))
    End Function

    ''' <summary>A trigger gauge (50x50 without a picture) named name at x, y.</summary>
    Private Shared Function Trigger(ByVal name As String, ByVal x As Integer, ByVal y As Integer) As String
        ' Fields 1, 3 and 4 carry the name and the x and y origin, so a trigger at x covers
        ' columns x to x+49 and rows y to y+49, which the click and drag coordinates below rely
        ' on.
        Return LineWith(8, 1, name, 3, x, 4, y)
    End Function

    <Fact>
    Public Sub OpensATemplateWithEveryGaugeType()
        ' The first 20 fields of the labelled line, then the notes and an empty field, make the
        ' 22-field short layout, so the ninth gauge should come out as ExtendedGaugeRecord.
        Dim shortLabel As String = String.Join(",", DefaultFields(4).Take(20)) & ",notes,"
        Dim canvas As GaugeCanvas = OpenCanvas(DefaultLine(1), DefaultLine(2), DefaultLine(3), DefaultLine(4), DefaultLine(5),
                                               DefaultLine(6), DefaultLine(7), DefaultLine(8), shortLabel)
        ' Each line keeps its default name, so the names read back in file order, and the short
        ' line keeps the labelled gauge's name.
        Assert.Equal("PushButton Needle Arc Label Button Slider Bar Trigger Label", Names(canvas))
        Assert.IsType(Of ExtendedGaugeRecord)(canvas.Gauges(8))
        ' Opening counts as no change, the short line included, even though its constructor sets
        ' the notes after the base constructor has run.
        Assert.False(canvas.HasPendingChanges())
    End Sub

    <Fact>
    Public Sub BadGaugeLineNamesTheFileAndTheLine()
        NewTemplatesFolder()
        ' The second line is a needle whose field 3, its x position, holds text that is no number.
        Dim file As String = WriteTemplate("broken", Trigger("A", 0, 0), LineWith(2, 3, "wide"))
        ' The constructor reads the file at once, so the bad line fails construction itself.
        Dim failure As Exception = Assert.ThrowsAny(Of Exception)(Function() New GaugeCanvas(file))
        Assert.Contains(file, failure.Message)
        ' Only the text after the path is searched, so the type text and the 3 cannot be matched
        ' inside the path.
        Dim afterFile As String = failure.Message.Substring(failure.Message.IndexOf(file) + file.Length)
        Assert.Contains(DefaultFields(2)(0), afterFile)
        Assert.Contains("3", afterFile)
    End Sub

    <Fact>
    Public Sub ClickSelectsTheGaugeAndTabCyclesTheSelection()
        ' Triggers at x 0, 100 and 200 do not touch, so (110, 10) lies only inside B.
        Dim canvas As GaugeCanvas = OpenCanvas(Trigger("A", 0, 0), Trigger("B", 100, 0), Trigger("C", 200, 0))
        Dim selected As New List(Of String)
        Dim deselected As New List(Of String)
        Dim onSelected As GaugeCanvas.SelectedHandler = Sub(g) selected.Add(g.GaugeName)
        Dim onDeselected As GaugeCanvas.DeselectedHandler = Sub(g) deselected.Add(g.GaugeName)
        ' The events are shared by every canvas, so the handlers are removed in Finally to keep
        ' them out of other tests.
        GaugeCanvas.AddGaugeSelected(onSelected)
        GaugeCanvas.AddGaugeDeselected(onDeselected)
        Try
            MouseDown(canvas, 110, 10)
            MouseUp(canvas, 110, 10)
            Assert.True(canvas.Gauges(1)._isSelected)
            Assert.True(PressKey(canvas, Keys.Tab))
            Assert.True(PressKey(canvas, Keys.Tab))
            Assert.True(PressKey(canvas, Keys.Tab Or Keys.Shift))
            ' Tab moves from B to C and wraps from C to A, and Shift+Tab steps back from A to C;
            ' each change deselects the old gauge, so the three deselects pair with the last three
            ' selects.
            Assert.Equal("B C A C", String.Join(" ", selected))
            Assert.Equal("B C A", String.Join(" ", deselected))
            ' A press on empty canvas deselects.
            MouseDown(canvas, 400, 200)
            Assert.False(canvas.Gauges.Any(Function(g) g._isSelected))
            ' With nothing selected, Tab has nothing to move from, and PressKey reports the key as
            ' unhandled.
            Assert.False(PressKey(canvas, Keys.Tab))
        Finally
            RemoveHandler GaugeCanvas.GaugeSelected, onSelected
            RemoveHandler GaugeCanvas.GaugeDeselected, onDeselected
        End Try
    End Sub

    <Fact>
    Public Sub DragMovesAndEdgesResize()
        Dim canvas As GaugeCanvas = OpenCanvas(Trigger("A", 100, 100))
        Dim gauge As GaugeBase = canvas.Gauges(0)
        Dim bounds As Func(Of Rectangle) = Function() New Rectangle(gauge._originX, gauge._originY, gauge._width, gauge._height)
        ' (120, 120) lies inside the 100..149 square but off its two-pixel edges, so the whole
        ' gauge moves by (10, 5).
        Drag(canvas, 120, 120, 10, 5)
        Assert.Equal(New Rectangle(110, 105, 50, 50), bounds())
        Assert.True(gauge.IsRedrawNeeded())
        ' East edge: the last two pixel columns inside the rectangle.
        Drag(canvas, 158, 130, 10, 0)
        Assert.Equal(New Rectangle(110, 105, 60, 50), bounds())
        ' The top row is 105, so y 106 is the second north row: dy -5 lifts the top to 100 and the
        ' height grows to 55 while the bottom stays at row 154.
        Drag(canvas, 130, 106, 0, -5)
        Assert.Equal(New Rectangle(110, 100, 60, 55), bounds())
        ' The bottom rows are now 153 and 154, so (130, 153) picks the south edge and only the
        ' height grows, to 60.
        Drag(canvas, 130, 153, 0, 5)
        Assert.Equal(New Rectangle(110, 100, 60, 60), bounds())
        ' Columns 110 and 111 form the west edge: dx 5 moves the left side to 115 and shrinks the
        ' width to 55, so the right side stays at column 169.
        Drag(canvas, 111, 130, 5, 0)
        Assert.Equal(New Rectangle(115, 100, 55, 60), bounds())
        ' (116, 101) lies in both the west columns 115..116 and the north rows 100..101, so the
        ' north-west corner moves both sides: x 110, y 95, size 60x65.
        Drag(canvas, 116, 101, -5, -5)
        Assert.Equal(New Rectangle(110, 95, 60, 65), bounds())
        ' Column 168 is east in 110..169 and row 96 is north in 95..159, so the north-east corner
        ' widens to 65 and lowers the top to 100.
        Drag(canvas, 168, 96, 5, 5)
        Assert.Equal(New Rectangle(110, 100, 65, 60), bounds())
        ' Column 111 is west and row 158 south in 100..159, so the south-west corner moves the
        ' left side to 115 and grows the height to 65.
        Drag(canvas, 111, 158, 5, 5)
        Assert.Equal(New Rectangle(115, 100, 60, 65), bounds())
        ' Column 173 is east in 115..174 and row 163 south in 100..164, so the south-east corner
        ' gives 55x70 and leaves the origin alone.
        Drag(canvas, 173, 163, -5, 5)
        Assert.Equal(New Rectangle(115, 100, 55, 70), bounds())
        ' Arrow keys move the selected gauge one pixel.
        Assert.True(PressKey(canvas, Keys.Left))
        ' The gauge stays selected after the drags, so Left then Down moves it to (114, 101) and
        ' leaves its size alone.
        Assert.True(PressKey(canvas, Keys.Down))
        Assert.Equal(New Rectangle(114, 101, 55, 70), bounds())
    End Sub

    <Fact>
    Public Sub AddMenuAddsEachTypeWithAFreshName()
        ' The canvas starts empty, so no added name can clash with a loaded one.
        Dim canvas As GaugeCanvas = OpenCanvas()
        Dim added As New List(Of GaugeBase)
        Dim onAdded As GaugeCanvas.AddedHandler = Sub(g) added.Add(g)
        GaugeCanvas.AddGaugeAdded(onAdded)
        Try
            ' Menu items 100 to 107 each add one gauge type, in the order asserted below.
            For item As Integer = 0 To 7
                ClickMenu(canvas, 100 + item)
            Next
            ' Repeating item 100 adds a second plain button, which takes the next number, Button3.
            ClickMenu(canvas, 100)
        Finally
            RemoveHandler GaugeCanvas.GaugeAdded, onAdded
        End Try
        Assert.Equal(New Type() {GetType(ButtonGauge), GetType(LabelledGauge), GetType(ImageArcGauge), GetType(NeedleGauge),
                                 GetType(TriggerGauge), GetType(ButtonGauge2), GetType(PeakHoldBarGauge), GetType(SliderGauge), GetType(ButtonGauge)},
                     canvas.Gauges.Select(Function(g) g.GetType()).ToArray())
        ' On this empty canvas the first gauge of each kind is numbered 2.
        Assert.Equal("Button2 Label2 Arc2 Needle2 Trigger2 PushButton2 Bar2 Slider2 Button3", Names(canvas))
        ' GaugeAdded fires once per add, in the order the gauges enter the list.
        Assert.Equal(canvas.Gauges.ToArray(), added.ToArray())
        Assert.True(canvas.HasPendingChanges())
    End Sub

    <Fact>
    Public Sub CopyMakesAnOffsetGaugeWithTheNextName()
        ' The names cover a trailing number with a taken successor (Arc7, Arc8), a bare number
        ' ("12") and an empty name.
        Dim canvas As GaugeCanvas = OpenCanvas(Trigger("Arc7", 10, 20), Trigger("Arc8", 300, 20), Trigger("12", 200, 200), Trigger("", 400, 200))
        For Each point As Point In {New Point(15, 25), New Point(205, 205), New Point(405, 205)}
            MouseDown(canvas, point.X, point.Y)
            MouseUp(canvas, point.X, point.Y)
            ' Menu item 2 copies the selected gauge and appends the copy to the end of the list.
            ClickMenu(canvas, 2)
        Next
        ' Arc7's copy skips the taken Arc8 and becomes Arc9, "12" becomes "13", and the empty name
        ' becomes "1".
        Assert.Equal("Arc7 Arc8 12 (blank) Arc9 13 1", Names(canvas).Replace("  ", " (blank) "))
        Dim copy As GaugeBase = canvas.Gauges(4)
        ' The copy sits 10 pixels right of and below Arc7's (10, 20).
        Assert.Equal(New Point(20, 30), New Point(copy._originX, copy._originY))
        Assert.True(copy.IsRedrawNeeded())
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelectedGauge()
        Dim canvas As GaugeCanvas = OpenCanvas(Trigger("A", 0, 0), Trigger("B", 100, 0))
        ' Nothing is selected yet, so the call deletes nothing and returns False.
        Assert.False(canvas.DeleteSelected())
        ' A press without a release is enough to select B.
        MouseDown(canvas, 110, 10)
        Assert.True(PressKey(canvas, Keys.Delete))
        Assert.Equal("A", Names(canvas))
        Assert.True(canvas.HasPendingChanges())
        MouseDown(canvas, 10, 10)
        ' Menu item 3 deletes the selected gauge, as the Delete key does.
        ClickMenu(canvas, 3)
        Assert.Empty(canvas.Gauges)
    End Sub

    <Fact>
    Public Sub SendBackwardAndBringForwardStepPastTheNextOverlap()
        ' D covers 220..269 by 20..69, so it overlaps B (200..249 by 0..49) and no other gauge.
        Dim canvas As GaugeCanvas = OpenCanvas(Trigger("A", 0, 0), Trigger("B", 200, 0), Trigger("C", 400, 0), Trigger("D", 220, 20))
        MouseDown(canvas, 260, 60)
        ' Menu item 5 sends D back past B, the nearest earlier gauge it overlaps, and steps over
        ' C, which it does not overlap.
        ClickMenu(canvas, 5)
        Assert.Equal("A D B C", Names(canvas))
        ' With nothing below it that overlaps, the order stays.
        MouseDown(canvas, 10, 10)
        ClickMenu(canvas, 5)
        Assert.Equal("A D B C", Names(canvas))
        ' D is over B's area, so clicking there selects D, which comes forward past B.
        MouseDown(canvas, 240, 40)
        ' Menu item 6 brings D forward past B, the next later gauge it overlaps.
        ClickMenu(canvas, 6)
        Assert.Equal("A B D C", Names(canvas))
    End Sub

    <Fact>
    Public Sub TextLayoutIsCopiedToTheGaugeClickedNext()
        ' Fields 11, 16, 17, 18, 23 and 24 hold From's label, units and value sizes, value
        ' alignment, peak size and peak alignment; To keeps its defaults.
        Dim canvas As GaugeCanvas = OpenCanvas(LineWith(4, 1, "From", 3, "0", 4, "50", 11, "31", 16, "32", 17, "Far", 18, "33", 23, "34", 24, "Center"),
                                               LineWith(4, 1, "To", 3, "300", 4, "50"))
        MouseDown(canvas, 10, 60)
        MouseUp(canvas, 10, 60)
        ' The toggle takes the selected From as the layout source, and the next labelled gauge
        ' clicked receives its six values.
        canvas.ToggleLinkSource()
        MouseDown(canvas, 310, 60)
        MouseUp(canvas, 310, 60)
        Dim target As LabelledGauge = canvas.Gauges(1)
        Assert.Equal(New Object() {31, 32, StringAlignment.Far, 33, 34, StringAlignment.Center},
                     New Object() {target.LabelFontSize, target.UnitFontSize, target.TextAlignment, target.DisplayValueFontSize, target.PeakValueFontSize, target.PeakValueAlignment})
        ' The second toggle lets go of the layout.
        canvas.ToggleLinkSource()
        ' The layout is let go, so this edit must survive the next click.
        target.LabelFontSize = 5
        MouseDown(canvas, 310, 60)
        MouseUp(canvas, 310, 60)
        Assert.Equal(5, target.LabelFontSize)
    End Sub

    <Fact>
    Public Sub SaveToWritesTheGaugesAndClearsPendingChanges()
        ' B is a button line whose notes field, 10, holds a \n.
        Dim canvas As GaugeCanvas = OpenCanvas(Trigger("A", 0, 0), LineWith(5, 1, "B", 10, "two\nlines"))
        ' The press at (10, 10) lies inside A, so A moves to (5, 5), and the move counts as a
        ' change.
        Drag(canvas, 10, 10, 5, 5)
        Assert.True(canvas.HasPendingChanges())
        Dim target As String = Path.Combine(Program.TemplateFolder, "copy.eptz")
        canvas.SaveTo(target)
        Assert.False(canvas.HasPendingChanges())
        ' Saving makes the target the canvas's file path.
        Assert.Equal(target, canvas.GetFilePath())
        Dim saved() As String = System.IO.File.ReadAllLines(target)
        Assert.Equal(Header, saved(0))
        ' The gauges close the file, one line each in list order.
        Assert.Equal(canvas.Gauges.Select(Function(g) g.ToLogLine()).ToArray(), saved.Skip(saved.Length - 2).ToArray())
        ' Rebuilding the saved line shows that the drag was written.
        Dim moved As GaugeBase = Build(saved(saved.Length - 2))
        Assert.Equal(New Point(5, 5), New Point(moved._originX, moved._originY))
        ' The notes were written with EncodeNewlines' \n and come back as a CRLF.
        Assert.Equal("two" & vbCrLf & "lines", Build(saved(saved.Length - 1)).GetNotes())
    End Sub

End Class

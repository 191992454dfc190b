Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' The program's main window. Its Load stops at the first settings name that the string store
''' hides, before it registers the canvas handlers; the fixture registers them the way Load does,
''' and takes them off again when the class is done.
''' </summary>
Public NotInheritable Class MainFormFixture
    Implements IDisposable

    ''' <summary>
    ''' Seven pairs, each a GaugeCanvas event name followed by the MainForm method that handles it;
    ''' both loops below step by two so that index i is always the event and i + 1 its handler.
    ''' </summary>
    Private Shared ReadOnly Handlers() As String = {"HoverEntered", "OnHoverEntered", "HoverLeft", "OnHoverLeft",
        "GaugeSelected", "OnGaugeSelected", "GaugeDeselected", "OnGaugeDeselected", "GaugeMoved", "OnGaugeMoved",
        "GaugeAdded", "OnGaugeAdded", "GaugeRemoved", "OnGaugeRemoved"}

    ''' <summary>
    ''' Does for the shared form what its Load would have done. Each handler is bound to
    ''' Program.MainForm, so canvas events reach the window the tests inspect.
    ''' </summary>
    Public Sub New()
        For i As Integer = 0 To Handlers.Length - 1 Step 2
            ' The static non-public method named Add plus the event name on GaugeCanvas; its one
            ' parameter type is the delegate type the handler must be wrapped in.
            Dim adder As MethodInfo = GetType(GaugeCanvas).GetMethod("Add" & Handlers(i), BindingFlags.Static Or BindingFlags.NonPublic)
            Dim handler As MethodInfo = GetType(MainForm).GetMethod(Handlers(i + 1), BindingFlags.Instance Or BindingFlags.NonPublic)
            ' The adder is static, so it is invoked with Nothing as its target. The delegate is
            ' built for the adder's parameter type and bound to the form instance, because the
            ' handler is an instance method.
            adder.Invoke(Nothing, New Object() {[Delegate].CreateDelegate(adder.GetParameters()(0).ParameterType, Program.MainForm, handler)})
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For i As Integer = 0 To Handlers.Length - 1 Step 2
            ' Sets the static field named after the event plus Event to Nothing. This drops every
            ' handler on that event, including any that were added outside this fixture.
            GetType(GaugeCanvas).GetField(Handlers(i) & "Event", BindingFlags.Static Or BindingFlags.NonPublic).SetValue(Nothing, Nothing)
        Next
    End Sub

End Class

''' <summary>
''' All tests here share the single Program.MainForm and the handlers the fixture adds once for the
''' class. Selection, list contents and the open canvas therefore carry over from one test to the
''' next.
''' </summary>
Public Class MainFormTests
    Implements IClassFixture(Of MainFormFixture)

    Private ReadOnly form As MainForm = Program.MainForm

    Private ReadOnly Property Canvas As GaugeCanvas
        Get
            ' Reads the form's private SelectedCanvas field; it is Nothing until a template has
            ' been opened.
            Return CType(GetType(MainForm).GetField("SelectedCanvas", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), GaugeCanvas)
        End Get
    End Property

    ''' <summary>Writes a template into a fresh folder and opens it from the list, as a user does.</summary>
    Private Function OpenFromList(ByVal ParamArray lines() As String) As GaugeCanvas
        ' Clears the modified flags so that the canvas being replaced has no pending changes when
        ' the list moves away from it.
        If Canvas IsNot Nothing Then Canvas.SetAllModified(False)
        ' Deselecting first makes the later selection of "t" a real change, even when an earlier
        ' test left "t" selected.
        form.Lst_Templates.SelectedIndex = -1
        NewTemplatesFolder()
        WriteTemplate("t", lines)
        ' The list is filled by hand with just "t" instead of being rescanned from the new folder.
        form.Lst_Templates.Items.Clear()
        form.Lst_Templates.Items.Add("t")
        ' Selecting the item is what opens the template, so Canvas now returns the canvas built
        ' from t.eptz.
        form.Lst_Templates.SelectedItem = "t"
        Return Canvas
    End Function

    Private Shared Function Trigger(ByVal name As String, ByVal x As Integer) As String
        Return LineWith(8, 1, name, 3, x, 4, 0)
    End Function

    <Fact>
    Public Sub StartListsTheTemplatesOfTheFolder()
        NewTemplatesFolder()
        WriteTemplate("zeta")
        WriteTemplate("alpha")
        ' A file without the .eptz extension, which the list must leave out.
        System.IO.File.WriteAllText(Path.Combine(Program.TemplateFolder, "readme.txt"), "")
        CallPrivate(form, "RefreshTemplates")
        ' The list comes back sorted, even though zeta was written before alpha.
        Assert.Equal(New Object() {"alpha", "zeta"}, form.Lst_Templates.Items.Cast(Of Object)().ToArray())
    End Sub

    <Fact>
    Public Sub PickingATemplateOpensItOnTheCanvas()
        Dim opened As GaugeCanvas = OpenFromList(Trigger("A", 0), DefaultLine(2))
        Assert.NotNull(opened)
        Assert.Equal(Path.Combine(Program.TemplateFolder, "t.eptz"), opened.GetFilePath())
        Assert.Contains(opened, form.SplitContainer3.Panel1.Controls.Cast(Of Control)())
        Assert.False(form.TextBox1.Visible)
        Assert.Equal(New Object() {"A", "Needle"}, form.cboSelectGauge.Items.Cast(Of Object)().ToArray())
    End Sub

    <Fact>
    Public Sub SelectingAGaugeFillsTheOptions()
        ' Field 11 of B carries its notes, which are expected back in NotesTextBox.
        Dim opened As GaugeCanvas = OpenFromList(Trigger("A", 0), LineWith(8, 1, "B", 3, 100, 4, 0, 11, "note"))
        MouseDown(opened, 110, 10)
        Dim b As GaugeBase = opened.Gauges(1)
        Assert.Same(b, form.PropGrid.SelectedObject)
        Assert.Equal(b.GaugeTypeName & " Options:  B", form.lbl_GaugeName.Text)
        Assert.Equal("note", form.NotesTextBox.Text)
        Assert.Equal("B", form.cboSelectGauge.SelectedItem)
        Assert.Equal("0", form.txtCurrentValue.Text)
        ' The combo selects too.
        form.cboSelectGauge.SelectedItem = "A"
        Assert.Same(opened.Gauges(0), form.PropGrid.SelectedObject)
        ' Choosing in the combo moves the selection flags as well as the grid.
        Assert.True(opened.Gauges(0)._isSelected)
        Assert.False(b._isSelected)
    End Sub

    <Fact>
    Public Sub HoverNamesTheGaugeUnderTheMouse()
        Dim opened As GaugeCanvas = OpenFromList(Trigger("A", 0))
        MouseMove(opened, 10, 10)
        Assert.Equal(opened.Gauges(0).GaugeTypeName & " Options:  A", form.lbl_mouseover.Text)
        ' 300,200 lies outside the trigger at 0,0, so with no gauge under the mouse the label is
        ' cleared.
        MouseMove(opened, 300, 200)
        Assert.Equal(String.Empty, form.lbl_mouseover.Text)
    End Sub

    <Fact>
    Public Sub RenameInTheGridRebuildsTheCombo()
        Dim opened As GaugeCanvas = OpenFromList(Trigger("A", 0), Trigger("B", 100))
        MouseDown(opened, 10, 10)
        Dim nameItem As GridItem = form.PropGrid.SelectedGridItem
        ' Climbs from the selected grid item to the root so that the search below covers every
        ' category.
        Do While nameItem.Parent IsNot Nothing
            nameItem = nameItem.Parent
        Loop
        nameItem = Descendants(nameItem).First(Function(item) item.Label = "Gauge Name")
        nameItem.PropertyDescriptor.SetValue(opened.Gauges(0), "Renamed")
        ' The descriptor write does not go through the grid, so its change handler is called
        ' directly, with the old value "A".
        CallPrivate(form, "PropGrid_PropertyValueChanged", form.PropGrid, New PropertyValueChangedEventArgs(nameItem, "A"))
        Assert.Equal(New Object() {"Renamed", "B"}, form.cboSelectGauge.Items.Cast(Of Object)().ToArray())
        Assert.Equal("Renamed", form.cboSelectGauge.SelectedItem)
    End Sub

    Private Shared Function Descendants(ByVal item As GridItem) As IEnumerable(Of GridItem)
        ' Pre-order: the item itself first, then each child's subtree in turn.
        Return New GridItem() {item}.Concat(item.GridItems.Cast(Of GridItem)().SelectMany(Function(child) Descendants(child)))
    End Function

    <Fact>
    Public Sub NotesAreKeptInTheGaugeLine()
        Dim opened As GaugeCanvas = OpenFromList(Trigger("A", 0), Trigger("B", 100))
        MouseDown(opened, 10, 10)
        form.NotesTextBox.Text = "first" & vbCrLf & "second"
        Assert.Equal("first" & vbCrLf & "second", opened.Gauges(0).GetNotes())
        ' The CRLF is stored as a backslash followed by n, which keeps the gauge on a single
        ' comma-separated line.
        Assert.EndsWith(",first\nsecond", opened.Gauges(0).ToLogLine())
        MouseDown(opened, 110, 10)
        ' B has no notes, so the box empties; selecting A again restores A's text.
        Assert.Equal(String.Empty, form.NotesTextBox.Text)
        MouseDown(opened, 10, 10)
        Assert.Equal("first" & vbCrLf & "second", form.NotesTextBox.Text)
    End Sub

    <Fact>
    Public Sub TestValuesDriveTheSelectedGaugeOrAll()
        Dim opened As GaugeCanvas = OpenFromList(DefaultLine(2), LineWith(7, 8, "1000", 9, "5000"))
        Dim needle As GaugeBase = opened.Gauges(0)
        Dim bar As GaugeBase = opened.Gauges(1)
        ' The centre of the 480x272 surface, where the default needle is hit.
        MouseDown(opened, 240, 136)
        Assert.Equal(100, form.CurrentTrackBar.Maximum)
        form.txtCurrentValue.Text = "40"
        Assert.Equal(40.0, needle._currentValue)
        Assert.Equal(40, form.CurrentTrackBar.Value)
        form.txtPeakValue.Text = "30"
        Assert.Equal(30.0, needle._peakValue)
        form.TestAllCheckBox.Checked = True
        Try
            form.txtCurrentValue.Text = "25"
            ' With every gauge driven, 25 on a track whose maximum is 100 sets the bar to 1000 +
            ' 0.25 × (5000 − 1000) = 2000.
            Assert.Equal(2000.0, bar._currentValue)
        Finally
            form.TestAllCheckBox.Checked = False
        End Try
        ' The sweep steps a fiftieth of the range each tick.
        form.txtCurrentValue.Text = "40"
        CallPrivate(form, "TheTimer_Tick", form, EventArgs.Empty)
        ' 40 + 100 / 50 = 42.
        Assert.Equal(42.0, needle._currentValue)
        CallPrivate(form.TestCurrentButton, "OnClick", EventArgs.Empty)
        Assert.True(form.TheTimer.Enabled)
        ' A second click on the same button stops the timer that the first click started.
        CallPrivate(form.TestCurrentButton, "OnClick", EventArgs.Empty)
        Assert.False(form.TheTimer.Enabled)
    End Sub

    <Fact>
    Public Sub CopyAndDeleteButtonsKeepTheComboInStep()
        Dim opened As GaugeCanvas = OpenFromList(Trigger("A", 0))
        MouseDown(opened, 10, 10)
        CallPrivate(form.CopyGaugeButton, "OnClick", EventArgs.Empty)
        ' The copy is named A2 and becomes the selected gauge.
        Assert.Equal(New Object() {"A", "A2"}, form.cboSelectGauge.Items.Cast(Of Object)().ToArray())
        Assert.Equal("A2", form.cboSelectGauge.SelectedItem)
        CallPrivate(form.DeleteGaugeButton, "OnClick", EventArgs.Empty)
        Assert.Equal(New Object() {"A"}, form.cboSelectGauge.Items.Cast(Of Object)().ToArray())
        ' Deleting the selected copy leaves nothing in the grid.
        Assert.Null(form.PropGrid.SelectedObject)
        Assert.Equal("A", String.Join(" ", opened.Gauges.Select(Function(g) g.GaugeName)))
    End Sub

    <Fact>
    Public Sub TemplatesFolderChangesUpdateTheList()
        NewTemplatesFolder()
        form.Lst_Templates.Items.Clear()
        Dim folder As String = Program.TemplateFolder
        ' No files are created on disk, so the list can only follow the event arguments.
        CallPrivate(form, "OnTemplateFolderChanged", Nothing, New FileSystemEventArgs(WatcherChangeTypes.Created, folder, "new.eptz"))
        CallPrivate(form, "OnTemplateFolderChanged", Nothing, New FileSystemEventArgs(WatcherChangeTypes.Created, folder, "old.eptz"))
        form.OnTemplateFileRenamed(Nothing, New RenamedEventArgs(WatcherChangeTypes.Renamed, folder, "renamed.eptz", "new.eptz"))
        ' Renaming old.eptz to old.bak takes "old" off the list, because the new name no longer
        ' ends in .eptz.
        form.OnTemplateFileRenamed(Nothing, New RenamedEventArgs(WatcherChangeTypes.Renamed, folder, "old.bak", "old.eptz"))
        Assert.Equal(New Object() {"renamed"}, form.Lst_Templates.Items.Cast(Of Object)().ToArray())
        CallPrivate(form, "OnTemplateFolderChanged", Nothing, New FileSystemEventArgs(WatcherChangeTypes.Deleted, folder, "renamed.eptz"))
        Assert.Empty(form.Lst_Templates.Items)
    End Sub

    <Fact>
    Public Sub OutsideChangeOfTheOpenTemplateReloadsItOnYes()
        Dim opened As GaugeCanvas = OpenFromList(Trigger("A", 0))
        ' Rewrites the open template on disk, moving A to x = 100.
        WriteTemplate("t", Trigger("A", 100))
        ' The event as the templates-folder watcher reports it.
        Answer("Yes", Nothing, Function() CallPrivate(form, "OnTemplateFolderChanged", Nothing, New FileSystemEventArgs(WatcherChangeTypes.Changed, Program.TemplateFolder, "t.eptz")))
        ' Answering Yes replaces the canvas with a new one loaded from the changed file.
        Assert.NotSame(opened, Canvas)
        Assert.Equal(Build(Trigger("A", 100)).ToLogLine(), Canvas.Gauges(0).ToLogLine())
    End Sub

    <Fact>
    Public Sub SaveAsWritesTheCopyAndListsIt()
        Dim opened As GaugeCanvas = OpenFromList(Trigger("A", 0))
        Answer("Save", "copy.eptz", Function() CallPrivate(form, "Btn_SaveAs_Click", form, EventArgs.Empty))
        Dim copy As String = Path.Combine(Program.TemplateFolder, "copy.eptz")
        Assert.True(System.IO.File.Exists(copy))
        ' The list stays sorted, and the saved copy becomes the selected entry.
        Assert.Equal(New Object() {"copy", "t"}, form.Lst_Templates.Items.Cast(Of Object)().ToArray())
        Assert.Equal("copy", form.Lst_Templates.SelectedItem)
        ' The gauge's log line is the last line written to the copy.
        Assert.Equal(opened.Gauges(0).ToLogLine(), System.IO.File.ReadAllLines(copy).Last())
    End Sub

    <Fact>
    Public Sub ClosePromptsOnlyAfterUnsavedEdits()
        Dim opened As GaugeCanvas = OpenFromList(Trigger("A", 0))
        Assert.False(opened.HasPendingChanges())
        MouseDown(opened, 10, 10)
        form.NotesTextBox.Text = "edited"
        Assert.True(opened.HasPendingChanges())
        ' Saving to its own path clears the pending changes again.
        opened.SaveTo(opened.GetFilePath())
        Assert.False(opened.HasPendingChanges())
    End Sub

End Class

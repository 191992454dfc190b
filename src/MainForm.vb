' Edits gauge templates: it lists the template files in Program.TemplateFolder, opens the chosen
' one into a GaugeCanvas in SplitContainer3's first panel, and edits that canvas's gauges through
' the property grid, the gauge combo, the notes box and the test-value trackbars. Canvas events
' for hover, select, deselect, move, add and remove flow back into handlers here that keep the
' labels, grid and combo in step. A FileSystemWatcher keeps the template list current from a
' worker thread through the Invoke helpers. NoteOwnWrite records this form's own saves, so the
' watcher handlers ignore those files for one second. SelectedCanvas and SelectedGauge are the
' shared state, and most handlers check them for Nothing before acting.
Option Explicit On
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO

Friend NotInheritable Class MainForm : Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' These signatures must match AddListItem, RemoveListItem and SetSelectedItem, which Invoke
    ''' calls through them.
    ''' </summary>
    Private Delegate Sub SelectItemDelegate(ByRef listControl As System.Windows.Forms.ListControl, ByVal item As String)
    Private Delegate Sub AddItemDelegate(ByRef listControl As System.Windows.Forms.ListControl, ByVal item As String)
    Private Delegate Sub RemoveItemDelegate(ByRef listControl As System.Windows.Forms.ListControl, ByVal item As String)
    ''' <summary>
    ''' The canvas of the open template, or Nothing when none is open;
    ''' Lst_Templates_SelectedIndexChanged is the only place that creates or disposes it.
    ''' </summary>
    Private SelectedCanvas As GaugeCanvas
    ''' <summary>
    ''' Set in OnGaugeSelected and cleared in OnGaugeDeselected; the value text boxes and the notes
    ''' box write into this gauge only while it is not Nothing.
    ''' </summary>
    Private SelectedGauge As GaugeBase
    ''' <summary>
    ''' Only OnHoverEntered assigns this, and OnHoverLeft compares against it.
    ''' </summary>
    Private HoveredGauge As GaugeBase
    ''' <summary>
    ''' Together with lastWriteTime, this marks this form's last save; a watcher event for the same
    ''' path (ignoring case) within one second of it is taken as that save. For example, a save
    ''' noted at t = 0.0 s ignores an event at t = 0.6 s but not one at t = 1.2 s.
    ''' </summary>
    Private lastWrittenFile As String = String.Empty
    Private lastWriteTime As DateTime = DateTime.Now
    ''' <summary>
    ''' Set while the code restores the list's old selection after Cancel, so the
    ''' SelectedIndexChanged this raises returns at once instead of reopening a template.
    ''' </summary>
    Private IgnoreListClick As Boolean
    ''' <summary>
    ''' Set during a reload after an outside change, so the list handler replaces the canvas without
    ''' asking to save it.
    ''' </summary>
    Private IgnoreChangeItemChanges As Boolean
    ''' <summary>
    ''' The list holds bare names without the extension; Lst_Templates_SelectedIndexChanged rebuilds
    ''' the full path by adding ".eptz" in the template folder.
    ''' </summary>
    Private Sub RefreshTemplates()
        Dim TemplateFiles() As String
        TemplateFiles = System.IO.Directory.GetFiles(Program.TemplateFolder, "*.eptz")
        Lst_Templates.Items.Clear()
        For Each TemplateFile As String In TemplateFiles
            Lst_Templates.Items.Add(System.IO.Path.GetFileNameWithoutExtension(TemplateFile))
        Next
    End Sub
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Directory.GetFiles in RefreshTemplates and the watcher's Path both need the folder, so
        ' the form stops here. The Return keeps the rest of Load from running while the exit is
        ' pending.
        If (Not System.IO.Directory.Exists(Program.TemplateFolder)) Then
            MsgBox(Program.TemplateFolder & " directory does not exist.  Please turn the template engine on to create this directory.")
            Application.Exit()
            Return
        End If
        ' Restores the size and splitter positions that MainForm_FormClosing saves.
        Me.Size = My.Settings.FormSize
        SplitContainer1.SplitterDistance = My.Settings.SplitContainer1Size
        SplitContainer2.SplitterDistance = My.Settings.SplitContainer2Size
        SplitContainer3.SplitterDistance = My.Settings.SplitContainer3Size

        RefreshTemplates()
        ' No template is selected at start, so no canvas exists until the user picks one.
        Lst_Templates.SelectedIndex = -1



        ' Hover enter and leave update the hover label, select and deselect drive the property
        ' grid, moved refreshes the grid, and added and removed keep the combo list in step.
        GaugeCanvas.AddHoverEntered(New GaugeCanvas.HoverEnteredHandler(AddressOf OnHoverEntered))
        ' These handlers are registered on the GaugeCanvas type itself, not on a particular canvas
        ' instance.
        GaugeCanvas.AddHoverLeft(New GaugeCanvas.HoverLeftHandler(AddressOf OnHoverLeft))
        GaugeCanvas.AddGaugeSelected(New GaugeCanvas.SelectedHandler(AddressOf OnGaugeSelected))
        GaugeCanvas.AddGaugeDeselected(New GaugeCanvas.DeselectedHandler(AddressOf OnGaugeDeselected))
        GaugeCanvas.AddGaugeMoved(New GaugeCanvas.MovedHandler(AddressOf OnGaugeMoved))
        GaugeCanvas.AddGaugeAdded(New GaugeCanvas.AddedHandler(AddressOf OnGaugeAdded))
        GaugeCanvas.AddGaugeRemoved(New GaugeCanvas.RemovedHandler(AddressOf OnGaugeRemoved))

        Try
            ' This watcher has no SynchronizingObject, so its events arrive on a worker thread.
            ' That is why they reach the list box through AddToList, RemoveFromList and
            ' SelectInList, which marshal to the UI thread with Invoke.
            Dim TemplateFileWatcher As New FileSystemWatcher
            TemplateFileWatcher.Path = Program.TemplateFolder
            ' LastWrite raises Changed for saves, and FileName raises Created, Deleted and
            ' Renamed.
            TemplateFileWatcher.NotifyFilter = (NotifyFilters.LastWrite Or NotifyFilters.FileName)
            TemplateFileWatcher.Filter = "*.eptz"
            AddHandler TemplateFileWatcher.Changed, AddressOf OnTemplateFolderChanged
            AddHandler TemplateFileWatcher.Created, AddressOf OnTemplateFolderChanged
            AddHandler TemplateFileWatcher.Deleted, AddressOf OnTemplateFolderChanged
            ' Renames have their own handler because RenamedEventArgs carries both the old and the
            ' new name.
            AddHandler TemplateFileWatcher.Renamed, AddressOf OnTemplateFileRenamed
            TemplateFileWatcher.EnableRaisingEvents = True
        Catch ex As Exception
            MsgBox("Error creating FileSystemWatcher: " & ex.Message)
        End Try
    End Sub

    Private Sub OnHoverEntered(ByVal gauge As GaugeBase)
        HoveredGauge = gauge
        Me.lbl_mouseover.Text = gauge.GaugeTypeName & " Options:  " & gauge.GaugeName
    End Sub
    Private Sub OnHoverLeft(ByVal gauge As GaugeBase)
        ' The label is cleared only when the gauge being left has the same name as the last one
        ' entered. If the pointer enters a new gauge before the old one reports leaving, the new
        ' label stays.
        If HoveredGauge.GaugeName = gauge.GaugeName Then
            Me.lbl_mouseover.Text = String.Empty
        End If
    End Sub
    ''' <summary>
    ''' Also reached from SetGaugeByName. Setting cboSelectGauge.SelectedItem at the end raises
    ''' SetGaugeByName for the same name, which calls this again. That second pass sets the same
    ''' item, so no further change event follows.
    ''' </summary>
    Private Sub OnGaugeSelected(ByVal gauge As GaugeBase)
        PropGrid.SelectedObject = gauge
        PropGrid.ExpandAllGridItems()
        ' Assigned before ShowTestValues, because the text-box handlers it triggers write into
        ' SelectedGauge.
        SelectedGauge = gauge
        lbl_GaugeName.Text = (gauge.GaugeTypeName & " Options:  " & gauge.GaugeName)
        ' Assigning the text raises NotesTextBox_TextChanged, which writes the same text back to the
        ' gauge.
        NotesTextBox.Text = gauge.GetNotes()
        ShowTestValues()
        cboSelectGauge.SelectedItem = gauge.GaugeName
    End Sub

    Private Sub OnGaugeDeselected(ByVal gauge As GaugeBase)
        ' Gauges are matched by name, so only the deselection of the gauge currently shown clears
        ' the panel.
        If SelectedGauge.GaugeName = gauge.GaugeName Then
            ' Stops the test animation, which would otherwise keep writing into txtCurrentValue.
            TheTimer.Enabled = False
            ' Cleared before the text boxes below are emptied. Their TextChanged handlers then see
            ' Nothing and return, so emptying the notes and values does not write into the gauge
            ' that was just deselected.
            SelectedGauge = Nothing
            PropGrid.SelectedObject = Nothing
            cboSelectGauge.SelectedItem = Nothing
            lbl_GaugeName.Text = String.Empty
            NotesTextBox.Text = String.Empty
            CurrentTrackBar.Visible = False
            TestCurrentButton.Visible = False
            TestAllCheckBox.Visible = False
            PeakTrackBar.Visible = False
            txtCurrentValue.Text = String.Empty
            txtPeakValue.Text = String.Empty

        End If
    End Sub
    Private Sub OnGaugeMoved(ByVal gauge As GaugeBase)
        If SelectedGauge.GaugeName = gauge.GaugeName Then
            ' Refreshes the grid so it shows the values the move changed.
            PropGrid.Refresh()
        End If
    End Sub
    Private Sub OnGaugeRemoved(ByVal gauge As GaugeBase)
        ' The combo holds names only, so removal goes by name.
        cboSelectGauge.Items.Remove(gauge.GaugeName)
    End Sub
    Private Sub OnGaugeAdded(ByVal gauge As GaugeBase)
        ' Clears the panel for the previous gauge first, so no stale values remain if the new
        ' gauge cannot be matched.
        If SelectedGauge IsNot Nothing Then
            OnGaugeDeselected(SelectedGauge)
        End If

        cboSelectGauge.Items.Add(gauge.GaugeName)
        ' Selecting the name raises cboSelectGauge_SelectedIndexChanged. That handler selects
        ' whichever gauge on the canvas has this name and fills the grid and trackbars for it.
        cboSelectGauge.SelectedItem = gauge.GaugeName

    End Sub
    ''' <summary>
    ''' Callers run this just before writing a file, so the Changed or Created events caused by that
    ''' write are ignored.
    ''' </summary>
    Private Sub NoteOwnWrite(ByVal fileName As String)
        lastWrittenFile = fileName
        lastWriteTime = DateTime.Now
    End Sub
    ''' <summary>
    ''' Runs on the watcher's worker thread; list updates therefore go through AddToList,
    ''' RemoveFromList and SelectInList.
    ''' </summary>
    Private Sub OnTemplateFolderChanged(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        If e.ChangeType = WatcherChangeTypes.Changed Then
            ' Ignores the event if it is for the file this form saved less than a second ago.
            If Not (lastWrittenFile.ToUpperInvariant = e.FullPath.ToUpperInvariant And Date.Now < lastWriteTime.AddSeconds(1)) Then
                If (Not SelectedCanvas Is Nothing) Then
                    If e.FullPath.ToUpperInvariant = SelectedCanvas.GetFilePath().ToUpperInvariant Then
                        If MessageBox.Show("The currently opened background file has been changed outside of the Point and Ellipse Editor.  Do you want to reload all the Gauge Info from the updated file?", "File Changed Outside Editor", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                            IgnoreChangeItemChanges = True
                            ' Removing and re-adding the entry and then selecting it raises
                            ' Lst_Templates_SelectedIndexChanged with IgnoreChangeItemChanges set.
                            ' That handler disposes the open canvas without a save prompt and
                            ' builds a new one from the file on disk.
                            RemoveFromList(Lst_Templates, Path.GetFileNameWithoutExtension(e.FullPath))
                            AddToList(Lst_Templates, Path.GetFileNameWithoutExtension(e.FullPath))
                            SelectInList(Lst_Templates, Path.GetFileNameWithoutExtension(e.FullPath))
                            IgnoreChangeItemChanges = False
                        End If
                    End If
                End If
            End If
            ' Every Changed event is recorded as if it were an own write. A single save often
            ' raises several Changed events, and this makes the reload question appear once rather
            ' than once per event.
            NoteOwnWrite(e.FullPath)
        End If
        ' Save As into the template folder adds the new name to the list itself, so a Created
        ' event within a second of that save is skipped to avoid a duplicate entry.
        If e.ChangeType = WatcherChangeTypes.Created AndAlso Not (lastWrittenFile.ToUpperInvariant = e.FullPath.ToUpperInvariant And Date.Now < lastWriteTime.AddSeconds(1)) Then
            AddToList(Lst_Templates, Path.GetFileNameWithoutExtension(e.FullPath))
        End If
        If e.ChangeType = WatcherChangeTypes.Deleted Then
            ' Removing a name that is not in the list leaves the list unchanged.
            RemoveFromList(Lst_Templates, Path.GetFileNameWithoutExtension(e.FullPath))
        End If
    End Sub

    Public Sub OnTemplateFileRenamed(ByVal sender As Object, ByVal e As System.IO.RenamedEventArgs)
        ' Each side of the rename is checked on its own. Renaming a.tmp to a.eptz only adds "a",
        ' and renaming a.eptz to a.bak only removes it.
        If Path.GetExtension(e.OldName).ToLowerInvariant = ".eptz" Then
            RemoveFromList(Lst_Templates, Path.GetFileNameWithoutExtension(e.OldName))
        End If

        If Path.GetExtension(e.Name).ToLowerInvariant = ".eptz" Then
            AddToList(Lst_Templates, Path.GetFileNameWithoutExtension(e.Name))
        End If
    End Sub

    ''' <summary>
    ''' Only ComboBox and ListBox are handled; any other ListControl is left unchanged. The
    ''' parameters are ByRef only to match AddItemDelegate.
    ''' </summary>
    Private Sub AddListItem(ByRef listControl As System.Windows.Forms.ListControl, ByVal item As String)
        If (TypeOf listControl Is ComboBox) Then
            DirectCast(listControl, ComboBox).Items.Add(item)
        ElseIf (TypeOf listControl Is ListBox) Then
            DirectCast(listControl, ListBox).Items.Add(item)
        End If
    End Sub
    Private Sub RemoveListItem(ByRef listControl As System.Windows.Forms.ListControl, ByVal item As String)
        If (TypeOf listControl Is ComboBox) Then
            DirectCast(listControl, ComboBox).Items.Remove(item)
        ElseIf (TypeOf listControl Is ListBox) Then
            DirectCast(listControl, ListBox).Items.Remove(item)
        End If
    End Sub
    Private Sub SetSelectedItem(ByRef listControl As System.Windows.Forms.ListControl, ByVal item As String)
        If (TypeOf listControl Is ComboBox) Then
            DirectCast(listControl, ComboBox).SelectedItem = item
        ElseIf (TypeOf listControl Is ListBox) Then
            DirectCast(listControl, ListBox).SelectedItem = item
        End If
    End Sub
    Private Sub AddToList(ByRef listControl As System.Windows.Forms.ListControl, ByVal item As String)
        ' On the watcher thread InvokeRequired is true. Me.Invoke waits until the UI thread has
        ' run the call, so a remove, add and select issued in sequence are applied in that order.
        If listControl.InvokeRequired Then
            Dim d As New AddItemDelegate(AddressOf AddListItem)
            Me.Invoke(d, listControl, item)
        Else
            AddListItem(listControl, item)
        End If
    End Sub
    Private Sub RemoveFromList(ByRef listControl As System.Windows.Forms.ListControl, ByVal item As String)
        If listControl.InvokeRequired Then
            Dim d As New RemoveItemDelegate(AddressOf RemoveListItem)
            Me.Invoke(d, listControl, item)
        Else
            RemoveListItem(listControl, item)
        End If
    End Sub
    Private Sub SelectInList(ByRef listControl As System.Windows.Forms.ListControl, ByVal item As String)
        If listControl.InvokeRequired Then
            Dim d As New SelectItemDelegate(AddressOf SetSelectedItem)
            Me.Invoke(d, listControl, item)
        Else
            SetSelectedItem(listControl, item)
        End If
    End Sub

    ''' <summary>
    ''' Minimum and Maximum are set before Value, and each value is clamped into range first,
    ''' because a TrackBar throws on a Value outside its range. For example, with a range of 0 to
    ''' 100 and a current value of 130, the bar shows 100 while the text box shows 130. Assigning
    ''' the text boxes then runs their TextChanged handlers, which write those values back into the
    ''' gauge.
    ''' </summary>
    Private Sub ShowTestValues()
        Me.CurrentTrackBar.Minimum = SelectedGauge.GetMinimumValue()
        Me.CurrentTrackBar.Maximum = SelectedGauge.GetMaximumValue()
        Me.CurrentTrackBar.Value = If(SelectedGauge._currentValue < SelectedGauge.GetMinimumValue(), SelectedGauge.GetMinimumValue(), If(SelectedGauge._currentValue > SelectedGauge.GetMaximumValue(), SelectedGauge.GetMaximumValue(), SelectedGauge._currentValue))
        Me.CurrentTrackBar.Visible = True
        Me.txtCurrentValue.Text = SelectedGauge._currentValue
        Me.TestCurrentButton.Visible = True


        Me.TestAllCheckBox.Visible = True
        ' Gives the peak bar the same range as the current bar; txtPeakValue_TextChanged relies on
        ' this.
        Me.PeakTrackBar.Minimum = SelectedGauge.GetMinimumValue()
        Me.PeakTrackBar.Maximum = SelectedGauge.GetMaximumValue()
        Me.PeakTrackBar.Value = If(SelectedGauge._peakValue < SelectedGauge.GetMinimumValue(), SelectedGauge.GetMinimumValue(), If(SelectedGauge._peakValue > SelectedGauge.GetMaximumValue(), SelectedGauge.GetMaximumValue(), SelectedGauge._peakValue))
        Me.PeakTrackBar.Visible = True
        Me.txtPeakValue.Text = SelectedGauge._peakValue
    End Sub
    ''' <summary>
    ''' Runs for user picks and also for the SelectedItem assignments in OnGaugeSelected,
    ''' OnGaugeAdded and PropGrid_PropertyValueChanged. Any exception from selecting the gauge is
    ''' discarded.
    ''' </summary>
    Private Sub cboSelectGauge_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSelectGauge.SelectedIndexChanged
        Try
            SetGaugeByName(CStr(cboSelectGauge.SelectedItem))
        Catch ex As Exception

        End Try

    End Sub
    Private Sub SetGaugeByName(ByVal selectedName As String)
        ' Clears _isSelected on every gauge and sets it on each name match. If two gauges share a
        ' name, OnGaugeSelected runs for both and the last one fills the panel.
        For Each gauge As GaugeBase In SelectedCanvas.Gauges
            gauge._isSelected = False
            If gauge.GaugeName = selectedName Then
                gauge._isSelected = True
                OnGaugeSelected(gauge)
            End If
        Next
        SelectedCanvas.Invalidate()
        ' Repaints to show the new selection and moves focus to the canvas so it gets the next
        ' keyboard input.
        SelectedCanvas.Focus()
    End Sub

    ''' <summary>
    ''' Switches the open template. It returns early when IgnoreListClick is set and clears the
    ''' gauge panel. For an open canvas it asks about unsaved changes, unless this is a reload. It
    ''' then removes and disposes the old canvas and builds a new one for the selected name.
    ''' </summary>
    Private Sub Lst_Templates_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Lst_Templates.SelectedIndexChanged
        Try
            If IgnoreListClick Then
                Return
            End If
            If Not SelectedGauge Is Nothing Then
                OnGaugeDeselected(SelectedGauge)
            End If
            If (Not IsNothing(SelectedCanvas)) Then
                If Not IgnoreChangeItemChanges Then
                    ' Yes saves first, No falls through and discards the edits, and Cancel puts
                    ' the list back on the open template and keeps the current canvas.
                    If SelectedCanvas.HasPendingChanges() Then
                        Dim savenow As DialogResult = MsgBox("Current template has unsaved changes.  Save the current template before opening the selected one?", MsgBoxStyle.YesNoCancel)
                        If savenow = Windows.Forms.DialogResult.Yes Then
                            ' Marks the save as this form's own, so the watcher does not offer to
                            ' reload the file.
                            NoteOwnWrite(SelectedCanvas.GetFilePath())
                            SelectedCanvas.BackupAndSave()
                        ElseIf savenow = Windows.Forms.DialogResult.Cancel Then
                            ' The flag makes the SelectedIndexChanged raised by this assignment
                            ' return at once.
                            IgnoreListClick = True
                            Lst_Templates.SelectedItem = System.IO.Path.GetFileNameWithoutExtension(SelectedCanvas.GetFilePath())
                            IgnoreListClick = False
                            Return
                        End If
                    End If
                End If
                ' The canvas is taken out of the panel before it is disposed below.
                SplitContainer3.Panel1.Controls.Remove(SelectedCanvas)

            End If
            PropGrid.SelectedObject = Nothing
            lbl_GaugeName.Text = String.Empty
            NotesTextBox.Text = String.Empty
            If (Not SelectedCanvas Is Nothing) Then
                SelectedCanvas.Dispose()
                SelectedCanvas = Nothing
            End If
            ' A SelectedIndex of -1, for example after the selected entry was removed, leaves no
            ' canvas open.
            If Lst_Templates.SelectedIndex <> -1 Then
                Program.SelectedFile = Path.Combine(Program.TemplateFolder, Lst_Templates.SelectedItem & ".eptz")
                If System.IO.File.Exists(Program.SelectedFile) Then
                    TextBox1.Visible = False
                    ' The new canvas takes the place of TextBox1, which is hidden and only
                    ' supplies the location.
                    SelectedCanvas = New GaugeCanvas(Program.SelectedFile)
                    SelectedCanvas.Location = TextBox1.Location
                    ' The combo is filled from the new canvas's gauges before the canvas is shown.
                    FillGaugeCombo()
                    SplitContainer3.Panel1.Controls.Add(SelectedCanvas)
                    ShowBackgroundImage()
                Else
                    MsgBox("selected gauge template file """ & Program.SelectedFile & """ does not exist")
                    ' A selected name with no file behind it closes the form. SelectedCanvas is
                    ' already Nothing here, so MainForm_FormClosing shows no save prompt.
                    Close()
                    Dispose()
                    Return
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub FillGaugeCombo()
        ' Clearing the combo drops its selection, which raises
        ' cboSelectGauge_SelectedIndexChanged.
        cboSelectGauge.Items.Clear()
        For Each thisgauge As GaugeBase In SelectedCanvas.Gauges
            cboSelectGauge.Items.Add(thisgauge.GaugeName)
        Next
    End Sub

    Private Sub ShowBackgroundImage()
        BackgroundImageLabel.Text = SelectedCanvas.GetImageName()
        Dim imagePath As String = SelectedCanvas.ResolveImagePath()
        ' The watcher watches the image's folder and filters on the image's file name, so only
        ' that file raises BackgroundFileWatcher_Changed. ChangeButton_Click calls this again so
        ' the watcher follows a newly chosen image.
        BackgroundFileWatcher.Path = System.IO.Path.GetDirectoryName(imagePath)
        BackgroundFileWatcher.Filter = System.IO.Path.GetFileName(imagePath)
        BackgroundFileWatcher.EnableRaisingEvents = True
    End Sub

    Private Sub btn_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Save.Click
        If (Not IsNothing(SelectedCanvas)) Then
            Try
                ' Recorded before writing, so the Changed event from this save is not treated as
                ' an outside edit.
                NoteOwnWrite(SelectedCanvas.GetFilePath())
                SelectedCanvas.BackupAndSave()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    Private Sub Btn_SaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_SaveAs.Click
        If (Not IsNothing(SelectedCanvas)) Then
            Try
                Dim saveDialog As New SaveFileDialog
                saveDialog.Filter = "EvteTo Point and Ellipse Files (*.eptz)|*.eptz|All files (*.*)|*.*"
                saveDialog.InitialDirectory = System.IO.Path.GetDirectoryName(SelectedCanvas.GetFilePath())
                Dim TheResult As DialogResult = saveDialog.ShowDialog()
                If TheResult = Windows.Forms.DialogResult.OK Then
                    Dim SaveToFile As String = saveDialog.FileName
                    ' Recorded before either save, so the Created or Changed event for the chosen
                    ' file is ignored for one second.
                    NoteOwnWrite(SaveToFile)
                    ' The comparison is exact text, so the same file given with different letter
                    ' case goes through SaveTo.
                    If SaveToFile = SelectedCanvas.GetFilePath() Then
                        SelectedCanvas.BackupAndSave()
                    Else
                        SelectedCanvas.SaveTo(SaveToFile)
                        ' The short name is taken from the canvas's file path as read after
                        ' SaveTo.
                        Dim TheShortName As String = System.IO.Path.GetFileNameWithoutExtension(SelectedCanvas.GetFilePath())
                        If Lst_Templates.Items.IndexOf(TheShortName) < 0 Then
                            Lst_Templates.Items.Add(TheShortName)
                        End If
                        ' Selecting the name raises Lst_Templates_SelectedIndexChanged, which then
                        ' runs its switch logic for this name.
                        Lst_Templates.SelectedItem = TheShortName
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If


    End Sub

#Region "Property Grid"
    Private Sub PropGrid_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropGrid.PropertyValueChanged
        Try
            ' Properties are matched by their display label, so the labels here must stay the same
            ' as the ones the grid shows.
            If (e.ChangedItem.Label = "Gauge Name") Then
                FillGaugeCombo()
                ' The combo is rebuilt because a rename changes the names it holds, and the new
                ' name is then reselected.
                cboSelectGauge.SelectedItem = e.ChangedItem.Value.ToString
            ElseIf e.ChangedItem.Label = "Current Value" Or e.ChangedItem.Label = "Test Current Value" Then
                ' Only the lower bound is enforced here. A value above the maximum is kept, and
                ' ShowTestValues clamps only the bar.
                If SelectedGauge._currentValue < SelectedGauge.GetMinimumValue() Then
                    SelectedGauge._currentValue = SelectedGauge.GetMinimumValue()
                End If
                ShowTestValues()
            ElseIf (e.ChangedItem.Label = "Peak Value") Or (e.ChangedItem.Label = "Test Peak Value") Then
                ' Only the upper bound is enforced here; values below the minimum reach
                ' ShowTestValues, which clamps only the bar.
                If SelectedGauge._peakValue > SelectedGauge.GetMaximumValue() Then
                    SelectedGauge._peakValue = SelectedGauge.GetMaximumValue()
                End If
                ShowTestValues()
            End If
            SelectedCanvas.Invalidate()
        Catch ex As Exception

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Runs when the user types, from CurrentTrackBar_Scroll, from TheTimer_Tick and from
    ''' ShowTestValues. With Test All checked, the typed value becomes a fraction of the selected
    ''' gauge's range and is mapped onto each gauge's own range. For example, with a range of 0 to
    ''' 200, typing 50 gives 0.25, and a gauge ranging from 10 to 50 gets 10 + 40 × 0.25 = 20.
    ''' </summary>
    Private Sub txtCurrentValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentValue.TextChanged
        Try
            If SelectedGauge Is Nothing Then Return
            Dim typedValue As Double
            ' On a parse failure typedValue stays 0, so empty or non-numeric text acts as 0 and the
            ' bar is clamped to its minimum.
            Double.TryParse(txtCurrentValue.Text, typedValue)
            If typedValue < CurrentTrackBar.Minimum Then
                CurrentTrackBar.Value = CurrentTrackBar.Minimum
            ElseIf typedValue > CurrentTrackBar.Maximum Then
                CurrentTrackBar.Value = CurrentTrackBar.Maximum
            Else
                ' Assigning a Double to the Integer Value rounds half to even, so 12.5 shows as 12
                ' on the bar while the gauge keeps 12.5.
                CurrentTrackBar.Value = typedValue
            End If
            If TestAllCheckBox.Checked Then
                Dim percent As Double = (typedValue - CurrentTrackBar.Minimum) / (CurrentTrackBar.Maximum - CurrentTrackBar.Minimum)
                For Each gauge As GaugeBase In SelectedCanvas.Gauges
                    gauge._currentValue = gauge.GetMinimumValue() + (gauge.GetMaximumValue() - gauge.GetMinimumValue()) * percent
                Next
            Else
                SelectedGauge._currentValue = typedValue
            End If
            SelectedCanvas.BuildNameIndex()
            SelectedCanvas.Invalidate()
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as txtCurrentValue_TextChanged, but for the peak value. Unlike the
    ''' current-value handler, it does not call BuildNameIndex.
    ''' </summary>
    Private Sub txtPeakValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPeakValue.TextChanged
        Try
            If SelectedGauge Is Nothing Then Return
            Dim typedValue As Double
            Double.TryParse(txtPeakValue.Text, typedValue)
            If typedValue < PeakTrackBar.Minimum Then
                PeakTrackBar.Value = PeakTrackBar.Minimum
            ElseIf typedValue > PeakTrackBar.Maximum Then
                PeakTrackBar.Value = PeakTrackBar.Maximum
            Else
                PeakTrackBar.Value = typedValue
            End If
            If TestAllCheckBox.Checked Then
                ' Both trackbars get the same range from ShowTestValues, so CurrentTrackBar's
                ' bounds equal PeakTrackBar's here.
                Dim percent As Double = (typedValue - CurrentTrackBar.Minimum) / (CurrentTrackBar.Maximum - CurrentTrackBar.Minimum)
                For Each gauge As GaugeBase In SelectedCanvas.Gauges
                    gauge._peakValue = gauge.GetMinimumValue() + (gauge.GetMaximumValue() - gauge.GetMinimumValue()) * percent
                Next
            Else
                SelectedGauge._peakValue = typedValue
            End If
            SelectedCanvas.Invalidate()
        Catch

        End Try
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not IsNothing(SelectedCanvas) Then
            ' Asks only when a template is open with pending changes. Yes saves before closing, No
            ' closes without saving, and Cancel keeps the form open.
            If SelectedCanvas.HasPendingChanges() Then
                Dim savenow As DialogResult = MsgBox("Current template has unsaved changes.  Save the current template before opening the selected one?", MsgBoxStyle.YesNoCancel)
                If savenow = Windows.Forms.DialogResult.Yes Then
                    SelectedCanvas.BackupAndSave()
                    e.Cancel = False
                ElseIf savenow = Windows.Forms.DialogResult.No Then
                    e.Cancel = False
                ElseIf savenow = Windows.Forms.DialogResult.Cancel Then
                    e.Cancel = True
                End If
            End If
        End If
        ' The settings are saved on every closing attempt, including one the user cancelled.
        My.Settings.FormSize = Me.Size
        My.Settings.SplitContainer1Size = SplitContainer1.SplitterDistance
        My.Settings.SplitContainer2Size = SplitContainer2.SplitterDistance
        My.Settings.SplitContainer3Size = SplitContainer3.SplitterDistance
        My.Settings.Save()

    End Sub

    Private Sub CurrentTrackBar_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrentTrackBar.Scroll
        ' The text box change carries the bar position into the gauge through
        ' txtCurrentValue_TextChanged.
        txtCurrentValue.Text = CurrentTrackBar.Value.ToString
    End Sub

    Private Sub PeakTrackBar_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PeakTrackBar.Scroll
        txtPeakValue.Text = PeakTrackBar.Value.ToString
    End Sub

    Private Sub TheTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TheTimer.Tick
        ' Each tick moves the bar by one fiftieth of its range, and at least by 1. A range of 0 to
        ' 200 gives a step of 4. A range of 0 to 30 gives 0.6, which rounds to 1. A range of 0 to
        ' 20 gives 0.4, which rounds to 0 and is raised to 1.
        Dim stepSize As Integer = (CurrentTrackBar.Maximum - CurrentTrackBar.Minimum) / 50
        If stepSize = 0 Then stepSize = 1
        Dim nextValue As Integer

        ' Tag holds the direction: any text other than "Up" moves the bar upward. Reaching the
        ' maximum stores "Up" and the bar then falls; reaching the minimum stores "Down" and it
        ' rises again.
        If CurrentTrackBar.Tag.ToString <> "Up" Then
            nextValue = CurrentTrackBar.Value + stepSize
            If nextValue > CurrentTrackBar.Maximum Then
                CurrentTrackBar.Value = CurrentTrackBar.Maximum
                CurrentTrackBar.Tag = "Up"
            Else
                CurrentTrackBar.Value = nextValue
            End If
        Else
            nextValue = CurrentTrackBar.Value - stepSize
            If nextValue < CurrentTrackBar.Minimum Then
                CurrentTrackBar.Value = CurrentTrackBar.Minimum
                CurrentTrackBar.Tag = "Down"
            Else
                CurrentTrackBar.Value = nextValue
            End If
        End If
        ' Writing the text runs txtCurrentValue_TextChanged, which applies the new value to the
        ' gauge or to every gauge.
        txtCurrentValue.Text = CurrentTrackBar.Value
    End Sub

    Private Sub TestCurrentButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestCurrentButton.Click
        ' Starts or stops the animation in TheTimer_Tick; OnGaugeDeselected also stops it.
        TheTimer.Enabled = Not TheTimer.Enabled
    End Sub

    Private Sub DeleteGaugeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteGaugeButton.Click
        If Not SelectedCanvas Is Nothing Then
            SelectedCanvas.DeleteSelected()
        End If
    End Sub

    Private Sub CopyGaugeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyGaugeButton.Click
        If Not SelectedCanvas Is Nothing Then
            SelectedCanvas.DuplicateSelected()
        End If
    End Sub

    ''' <summary>
    ''' This also fires when OnGaugeSelected loads a gauge's notes and when OnGaugeDeselected
    ''' empties the box. In the second case SelectedGauge is already Nothing, so the stored notes
    ''' are kept.
    ''' </summary>
    Private Sub NotesTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotesTextBox.TextChanged
        If SelectedGauge IsNot Nothing Then
            SelectedGauge.SetNotes(NotesTextBox.Text)
        End If
    End Sub

    Private Sub EditImageButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditImageButton.Click
        If Not SelectedCanvas Is Nothing Then
            ' Process.Start opens the image with the shell's associated program. Saved edits then
            ' reach the canvas through BackgroundFileWatcher_Changed.
            Process.Start(SelectedCanvas.ResolveImagePath())
        End If
    End Sub

    Private Sub ChangeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeButton.Click
        If Not SelectedCanvas Is Nothing Then
            Dim imageName As String = SelectedCanvas.GetImageName()
            Dim chosenPath As String
            Dim currentPath As String = String.Empty
            ' Works out where the current image lives, checking the template folder before the
            ' Image Folder under Program.AppFolder. The result is the relative path the dialog
            ' starts from.
            If System.IO.File.Exists(Program.TemplateFolder & "\" & imageName) Then
                currentPath = "Template Folder\" & imageName
            ElseIf System.IO.File.Exists(Path.Combine(Program.AppFolder, "Image Folder\") & "\" & imageName) Then
                currentPath = "Image Folder\" & imageName
            End If

            chosenPath = ParseHelpers.ChooseNewImageDialog.ChooseNewRelativePath(Program.AppFolder, currentPath, "Template Folder\")
            If Not (chosenPath Is Nothing) Then
                ' The folder prefix is stripped, so the canvas stores the bare relative name in
                ' the same form GetImageName returns. For example, "Image Folder\dials\a.png"
                ' becomes "dials\a.png". A path under any other folder is discarded and the image
                ' stays unchanged.
                If chosenPath.StartsWith("Template Folder\", StringComparison.OrdinalIgnoreCase) Then
                    chosenPath = chosenPath.Substring("Template Folder\".Length)
                ElseIf chosenPath.StartsWith("Image Folder\", StringComparison.OrdinalIgnoreCase) Then
                    chosenPath = chosenPath.Substring("Image Folder\".Length)
                Else
                    chosenPath = Nothing
                End If
            End If
            If Not (chosenPath Is Nothing) Then
                SelectedCanvas.SetImageName(chosenPath)
                SelectedCanvas.Invalidate()
                ShowBackgroundImage()
            End If
        End If
    End Sub

    Private Sub BackgroundFileWatcher_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles BackgroundFileWatcher.Changed
        Try
            If Not SelectedCanvas Is Nothing Then
                ' Assigns the unchanged name again, so the canvas goes through SetImageName for
                ' the edited file, and then repaints. Any exception from this is discarded.
                SelectedCanvas.SetImageName(SelectedCanvas.GetImageName())
                SelectedCanvas.Invalidate()
            End If
        Catch
        End Try
    End Sub

    Private Sub PaintButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PaintButton.Click
        If Not SelectedCanvas Is Nothing Then
            SelectedCanvas.ToggleLinkSource()
        End If
    End Sub

    Private Sub PropGrid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PropGrid.Click

    End Sub

End Class

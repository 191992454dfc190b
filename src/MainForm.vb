Option Explicit On
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO

Friend NotInheritable Class MainForm : Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' These signatures must match AddToCombo, RemoveListItem and SetSelectedItem, which Invoke
    ''' calls through them.
    ''' </summary>
    Private Delegate Sub SelectItemDelegate(ByRef thecontrol As System.Windows.Forms.ListControl, ByVal strFilename As String)
    Private Delegate Sub AddItemDelegate(ByRef thecontrol As System.Windows.Forms.ListControl, ByVal strFilename As String)
    Private Delegate Sub RemoveItemDelegate(ByRef thecontrol As System.Windows.Forms.ListControl, ByVal strFilename As String)
    Private SelectedPolyBackground As GaugeCanvas
    Private SelectedGauge As GaugeBase
    Private SelectedGaugeType As GaugeBase
    Private thefile As String = String.Empty
    Private thelastwrite As DateTime = DateTime.Now
    Private IgnoreListClick As Boolean
    Private IgnoreChangeItemChanges As Boolean
    Private Sub RefreshTemplates()
        Dim TemplateFiles() As String
        ' The list box is Sorted, so the order GetFiles returns does not matter.
        TemplateFiles = System.IO.Directory.GetFiles(Program.ImageFolder, "*.eptz")
        Lst_Templates.Items.Clear()
        For Each TemplateFile As String In TemplateFiles
            Lst_Templates.Items.Add(System.IO.Path.GetFileNameWithoutExtension(TemplateFile))
        Next
    End Sub
    Private Sub PolygonDesigner_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (Not System.IO.Directory.Exists(Program.ImageFolder)) Then
            MsgBox(Program.ImageFolder & " directory does not exist.  Please turn the template engine on to create this directory.")
            Application.Exit()
            Return
        End If
        ' Restores the sizes that FormClosing stores.
        Me.Size = SettingsHolder.GetSettings().FormSize
        SplitContainer1.SplitterDistance = SettingsHolder.GetSettings().SplitContainer1Size
        SplitContainer2.SplitterDistance = SettingsHolder.GetSettings().SplitContainer2Size
        SplitContainer3.SplitterDistance = SettingsHolder.GetSettings().SplitContainer3Size

        RefreshTemplates()
        ' No template is selected at startup, so no canvas exists until the user picks one.
        Lst_Templates.SelectedIndex = -1



        ' The handler names do not match the events: hover enter and leave update the hover label,
        ' select and deselect drive the property grid, moved refreshes the grid, and added and
        ' removed keep the combo list in step.
        GaugeCanvas.AddHoverEntered(New GaugeCanvas.HoverEnteredHandler(AddressOf OnNewBackground))
        GaugeCanvas.AddHoverLeft(New GaugeCanvas.HoverLeftHandler(AddressOf OnBackgroundChanged))
        GaugeCanvas.AddGaugeSelected(New GaugeCanvas.SelectedHandler(AddressOf OnNewBackgroundSelected))
        GaugeCanvas.AddGaugeDeselected(New GaugeCanvas.DeselectedHandler(AddressOf OnBackgroundDeleted))
        GaugeCanvas.AddGaugeMoved(New GaugeCanvas.MovedHandler(AddressOf OnBackgroundGaugeRenamed))
        GaugeCanvas.AddGaugeAdded(New GaugeCanvas.AddedHandler(AddressOf OnBackgroundGaugeCopied))
        GaugeCanvas.AddGaugeRemoved(New GaugeCanvas.RemovedHandler(AddressOf OnBackgroundGaugeDeselected))

        Try
            ' This watcher has no SynchronizingObject, so its events arrive on a worker thread.
            ' That is why they reach the list box through AddToList, SetList and SetCombo, which
            ' marshal to the UI thread with Invoke.
            Dim TemplateFileWatcher As New FileSystemWatcher
            TemplateFileWatcher.Path = Program.ImageFolder
            TemplateFileWatcher.NotifyFilter = (NotifyFilters.LastWrite Or NotifyFilters.FileName)
            TemplateFileWatcher.Filter = "*.eptz"
            AddHandler TemplateFileWatcher.Changed, AddressOf OnBackgroundFileSystemWatcherEvent
            AddHandler TemplateFileWatcher.Created, AddressOf OnBackgroundFileSystemWatcherEvent
            AddHandler TemplateFileWatcher.Deleted, AddressOf OnBackgroundFileSystemWatcherEvent
            AddHandler TemplateFileWatcher.Renamed, AddressOf OnTemplateFileRenamed
            TemplateFileWatcher.EnableRaisingEvents = True
        Catch ex As Exception
            MsgBox("Error creating FileSystemWatcher: " & ex.Message)
        End Try
    End Sub

    Private Sub OnNewBackground(ByVal newbackground As GaugeBase)
        SelectedGaugeType = newbackground
        Me.lbl_mouseover.Text = newbackground.GaugeTypeName & " Options:  " & newbackground.GaugeName
    End Sub
    Private Sub OnBackgroundChanged(ByVal anychangedbackground As GaugeBase)
        ' Gauges are matched by GaugeName, not by reference, here and in the deselect and move
        ' handlers.
        If SelectedGaugeType.GaugeName = anychangedbackground.GaugeName Then
            Me.lbl_mouseover.Text = String.Empty
        End If
    End Sub
    Private Sub OnNewBackgroundSelected(ByVal NewBackgroundGauge As GaugeBase)
        PropGrid.SelectedObject = NewBackgroundGauge
        PropGrid.ExpandAllGridItems()
        ' Assigned before SetOtherComboBox, because the text-box handlers it triggers write into
        ' SelectedGauge.
        SelectedGauge = NewBackgroundGauge
        lbl_GaugeName.Text = (NewBackgroundGauge.GaugeTypeName & " Options:  " & NewBackgroundGauge.GaugeName)
        ' Assigning the text raises txtNotes_TextChanged, which writes the same text back to the
        ' gauge.
        NotesTextBox.Text = NewBackgroundGauge.GetNotes()
        SetOtherComboBox()
        cboSelectGauge.SelectedItem = NewBackgroundGauge.GaugeName
    End Sub

    Private Sub OnBackgroundDeleted(ByVal deletedgauge As GaugeBase)
        If SelectedGauge.GaugeName = deletedgauge.GaugeName Then
            ' Stops the test sweep, because it would otherwise keep writing through to a gauge
            ' that is no longer selected.
            TheTimer.Enabled = False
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
    Private Sub OnBackgroundGaugeRenamed(ByVal RenamedGauge As GaugeBase)
        If SelectedGauge.GaugeName = RenamedGauge.GaugeName Then
            PropGrid.Refresh()
        End If
    End Sub
    Private Sub OnBackgroundGaugeDeselected(ByVal DeselectedGauge As GaugeBase)
        cboSelectGauge.Items.Remove(DeselectedGauge.GaugeName)
    End Sub
    ''' <summary>
    ''' Wired to the added event. It clears the old selection, then selecting the new name raises
    ''' SelectedIndexChanged, which selects and locks the new gauge through SetGaugeByName.
    ''' </summary>
    Private Sub OnBackgroundGaugeCopied(ByVal newbackground As GaugeBase)
        If SelectedGauge IsNot Nothing Then
            OnBackgroundDeleted(SelectedGauge)
        End If

        cboSelectGauge.Items.Add(newbackground.GaugeName)
        cboSelectGauge.SelectedItem = newbackground.GaugeName

    End Sub
    ''' <summary>
    ''' Records which file is about to be written, and when, so the watcher handlers can ignore the
    ''' events caused by this editor's own write during the next second. Call it before the save,
    ''' not after.
    ''' </summary>
    Private Sub CopyFileToClipboard(ByVal thefilename As String)
        thefile = thefilename
        thelastwrite = DateTime.Now
    End Sub
    Private Sub OnBackgroundFileSystemWatcherEvent(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        If e.ChangeType = WatcherChangeTypes.Changed Then
            ' Skips an event for the file this editor itself wrote less than one second ago. Paths
            ' are compared upper-cased because Windows paths ignore case.
            If Not (thefile.ToUpperInvariant = e.FullPath.ToUpperInvariant And Date.Now < thelastwrite.AddSeconds(1)) Then
                If (Not SelectedPolyBackground Is Nothing) Then
                    If e.FullPath.ToUpperInvariant = SelectedPolyBackground.GetFilePath().ToUpperInvariant Then
                        If MessageBox.Show("The currently opened background file has been changed outside of the Point and Ellipse Editor.  Do you want to reload all the Gauge Info from the updated file?", "File Changed Outside Editor", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                            ' Removing the name, adding it back and selecting it raises
                            ' SelectedIndexChanged, which loads a new canvas from the changed
                            ' file. The flag makes that handler skip the unsaved-changes prompt,
                            ' so the version on disk replaces the edits.
                            IgnoreChangeItemChanges = True
                            SetList(Lst_Templates, Path.GetFileNameWithoutExtension(e.FullPath))
                            AddToList(Lst_Templates, Path.GetFileNameWithoutExtension(e.FullPath))
                            SetCombo(Lst_Templates, Path.GetFileNameWithoutExtension(e.FullPath))
                            IgnoreChangeItemChanges = False
                        End If
                    End If
                End If
            End If
            ' Runs for every Changed event, not only for saves. A burst of Changed events for one
            ' outside write therefore prompts once: later events within a second match the path
            ' and time just recorded.
            CopyFileToClipboard(e.FullPath)
        End If
        ' Save As adds the new name to the list itself, so a Created event right after the
        ' editor's own write is ignored.
        If e.ChangeType = WatcherChangeTypes.Created AndAlso Not (thefile.ToUpperInvariant = e.FullPath.ToUpperInvariant And Date.Now < thelastwrite.AddSeconds(1)) Then
            AddToList(Lst_Templates, Path.GetFileNameWithoutExtension(e.FullPath))
        End If
        If e.ChangeType = WatcherChangeTypes.Deleted Then
            SetList(Lst_Templates, Path.GetFileNameWithoutExtension(e.FullPath))
        End If
    End Sub

    Public Sub OnTemplateFileRenamed(ByVal sender As Object, ByVal e As System.IO.RenamedEventArgs)
        ' Each side of the rename is checked on its own. Renaming away from .eptz only removes a
        ' name, and renaming to .eptz only adds one.
        If Path.GetExtension(e.OldName).ToLowerInvariant = ".eptz" Then
            SetList(Lst_Templates, Path.GetFileNameWithoutExtension(e.OldName))
        End If

        If Path.GetExtension(e.Name).ToLowerInvariant = ".eptz" Then
            AddToList(Lst_Templates, Path.GetFileNameWithoutExtension(e.Name))
        End If
    End Sub

    ''' <summary>
    ''' Only ComboBox and ListBox are handled. Any other ListControl is left unchanged.
    ''' </summary>
    Private Sub AddToCombo(ByRef thecontrol As System.Windows.Forms.ListControl, ByVal strFilename As String)
        If (TypeOf thecontrol Is ComboBox) Then
            DirectCast(thecontrol, ComboBox).Items.Add(strFilename)
        ElseIf (TypeOf thecontrol Is ListBox) Then
            DirectCast(thecontrol, ListBox).Items.Add(strFilename)
        End If
    End Sub
    Private Sub RemoveListItem(ByRef thecontrol As System.Windows.Forms.ListControl, ByVal strFilename As String)
        If (TypeOf thecontrol Is ComboBox) Then
            DirectCast(thecontrol, ComboBox).Items.Remove(strFilename)
        ElseIf (TypeOf thecontrol Is ListBox) Then
            DirectCast(thecontrol, ListBox).Items.Remove(strFilename)
        End If
    End Sub
    Private Sub SetSelectedItem(ByRef thecontrol As System.Windows.Forms.ListControl, ByVal strFilename As String)
        If (TypeOf thecontrol Is ComboBox) Then
            DirectCast(thecontrol, ComboBox).SelectedItem = strFilename
        ElseIf (TypeOf thecontrol Is ListBox) Then
            DirectCast(thecontrol, ListBox).SelectedItem = strFilename
        End If
    End Sub
    Private Sub AddToList(ByRef thecontrol As System.Windows.Forms.ListControl, ByVal strFilename As String)
        If thecontrol.InvokeRequired Then
            Dim d As New AddItemDelegate(AddressOf AddToCombo)
            Me.Invoke(d, thecontrol, strFilename)
        Else
            AddToCombo(thecontrol, strFilename)
        End If
    End Sub
    Private Sub SetList(ByRef thecontrol As System.Windows.Forms.ListControl, ByVal strFilename As String)
        If thecontrol.InvokeRequired Then
            Dim d As New RemoveItemDelegate(AddressOf RemoveListItem)
            Me.Invoke(d, thecontrol, strFilename)
        Else
            RemoveListItem(thecontrol, strFilename)
        End If
    End Sub
    Private Sub SetCombo(ByRef thecontrol As System.Windows.Forms.ListControl, ByVal strFilename As String)
        If thecontrol.InvokeRequired Then
            Dim d As New SelectItemDelegate(AddressOf SetSelectedItem)
            Me.Invoke(d, thecontrol, strFilename)
        Else
            SetSelectedItem(thecontrol, strFilename)
        End If
    End Sub

    Private Sub SetOtherComboBox()
        Me.CurrentTrackBar.Minimum = SelectedGauge.GetMinimumValue()
        Me.CurrentTrackBar.Maximum = SelectedGauge.GetMaximumValue()
        ' TrackBar.Value throws outside Minimum..Maximum, so the stored value is clamped first.
        ' For example, with a range of 0..100 and a current value of 130 the bar shows 100, while
        ' the text box below still shows 130.
        Me.CurrentTrackBar.Value = If(SelectedGauge._currentValue < SelectedGauge.GetMinimumValue(), SelectedGauge.GetMinimumValue(), If(SelectedGauge._currentValue > SelectedGauge.GetMaximumValue(), SelectedGauge.GetMaximumValue(), SelectedGauge._currentValue))
        Me.CurrentTrackBar.Visible = True
        ' Setting the text raises txtCurrentValue_TextChanged, which writes the value back to
        ' SelectedGauge. With All checked it rescales every gauge. SelectedGauge must already be
        ' the new gauge when this runs.
        Me.txtCurrentValue.Text = SelectedGauge._currentValue
        Me.TestCurrentButton.Visible = True


        Me.TestAllCheckBox.Visible = True
        Me.PeakTrackBar.Minimum = SelectedGauge.GetMinimumValue()
        Me.PeakTrackBar.Maximum = SelectedGauge.GetMaximumValue()
        Me.PeakTrackBar.Value = If(SelectedGauge._peakValue < SelectedGauge.GetMinimumValue(), SelectedGauge.GetMinimumValue(), If(SelectedGauge._peakValue > SelectedGauge.GetMaximumValue(), SelectedGauge.GetMaximumValue(), SelectedGauge._peakValue))
        Me.PeakTrackBar.Visible = True
        Me.txtPeakValue.Text = SelectedGauge._peakValue
    End Sub
    Private Sub cboSelectGauge_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSelectGauge.SelectedIndexChanged
        ' Exceptions are swallowed, for example when no canvas is loaded yet.
        Try
            SetGaugeByName(CStr(cboSelectGauge.SelectedItem))
        Catch ex As Exception

        End Try

    End Sub
    Private Sub SetGaugeByName(ByVal thename As String)
        ' Only the gauge whose name matches stays locked. If several gauges share a name, each is
        ' selected in turn and the last one wins.
        For Each gauge As GaugeBase In SelectedPolyBackground.Gauges
            gauge._isSelected = False
            If gauge.GaugeName = thename Then
                gauge._isSelected = True
                OnNewBackgroundSelected(gauge)
            End If
        Next
        SelectedPolyBackground.Invalidate()
        SelectedPolyBackground.Focus()
    End Sub

    Private Sub Lst_Templates_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Lst_Templates.SelectedIndexChanged
        Try
            ' Set while the Cancel branch puts the previous selection back, because that
            ' assignment raises this event again.
            If IgnoreListClick Then
                Return
            End If
            If Not SelectedGauge Is Nothing Then
                OnBackgroundDeleted(SelectedGauge)
            End If
            If (Not IsNothing(SelectedPolyBackground)) Then
                If Not IgnoreChangeItemChanges Then
                    If SelectedPolyBackground.HasPendingChanges() Then
                        Dim savenow As DialogResult = MsgBox("Current template has unsaved changes.  Save the current template before opening the selected one?", MsgBoxStyle.YesNoCancel)
                        If savenow = Windows.Forms.DialogResult.Yes Then
                            ' Recorded before saving so that the watcher ignores the Changed event
                            ' from this write.
                            CopyFileToClipboard(SelectedPolyBackground.GetFilePath())
                            SelectedPolyBackground.BackupAndSave()
                        ElseIf savenow = Windows.Forms.DialogResult.Cancel Then
                            IgnoreListClick = True
                            Lst_Templates.SelectedItem = System.IO.Path.GetFileNameWithoutExtension(SelectedPolyBackground.GetFilePath())
                            IgnoreListClick = False
                            Return
                        End If
                    End If
                End If
                ' The canvas is removed from the panel before it is disposed below.
                SplitContainer3.Panel1.Controls.Remove(SelectedPolyBackground)

            End If
            PropGrid.SelectedObject = Nothing
            lbl_GaugeName.Text = String.Empty
            NotesTextBox.Text = String.Empty
            If (Not SelectedPolyBackground Is Nothing) Then
                SelectedPolyBackground.Dispose()
                SelectedPolyBackground = Nothing
            End If
            ' The index is -1 when the selected name was removed from the list, for example after
            ' a delete seen by the watcher. In that case no new canvas is loaded.
            If Lst_Templates.SelectedIndex <> -1 Then
                Program.SelectedFile = Path.Combine(Program.ImageFolder, Lst_Templates.SelectedItem & ".eptz")
                If System.IO.File.Exists(Program.SelectedFile) Then
                    TextBox1.Visible = False
                    SelectedPolyBackground = New GaugeCanvas(Program.SelectedFile)
                    ' The canvas takes the place of the instruction text box, which is hidden.
                    SelectedPolyBackground.Location = TextBox1.Location
                    AddGaugesForCombo()
                    SplitContainer3.Panel1.Controls.Add(SelectedPolyBackground)
                    SetGroupBoxText()
                Else
                    MsgBox("selected gauge template file """ & Program.SelectedFile & """ does not exist")
                    ' A listed template that no longer exists on disk closes the whole form.
                    Close()
                    Dispose()
                    Return
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub AddGaugesForCombo()
        cboSelectGauge.Items.Clear()
        For Each thisgauge As GaugeBase In SelectedPolyBackground.Gauges
            cboSelectGauge.Items.Add(thisgauge.GaugeName)
        Next
    End Sub

    Private Sub SetGroupBoxText()
        BackgroundImageLabel.Text = SelectedPolyBackground.GetImageName()
        Dim thepath As String = SelectedPolyBackground.ResolveImagePath()
        ' Points BackgroundFileWatcher at the single background image file, so an outside edit,
        ' for example one started with the Edit button, raises BackgroundFileWatcher_Changed.
        BackgroundFileWatcher.Path = System.IO.Path.GetDirectoryName(thepath)
        BackgroundFileWatcher.Filter = System.IO.Path.GetFileName(thepath)
        BackgroundFileWatcher.EnableRaisingEvents = True
    End Sub

    Private Sub btn_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_Save.Click
        If (Not IsNothing(SelectedPolyBackground)) Then
            Try
                CopyFileToClipboard(SelectedPolyBackground.GetFilePath())
                SelectedPolyBackground.BackupAndSave()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    Private Sub Btn_SaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_SaveAs.Click
        If (Not IsNothing(SelectedPolyBackground)) Then
            Try
                Dim SaveFileDialog12 As New SaveFileDialog
                SaveFileDialog12.Filter = "EvteTo Point and Ellipse Files (*.eptz)|*.eptz|All files (*.*)|*.*"
                SaveFileDialog12.InitialDirectory = System.IO.Path.GetDirectoryName(SelectedPolyBackground.GetFilePath())
                Dim TheResult As DialogResult = SaveFileDialog12.ShowDialog()
                If TheResult = Windows.Forms.DialogResult.OK Then
                    Dim SaveToFile As String = SaveFileDialog12.FileName
                    ' Recorded before writing so that the watcher's Created and Changed events for
                    ' the target are ignored. The list is updated directly below instead.
                    CopyFileToClipboard(SaveToFile)
                    If SaveToFile = SelectedPolyBackground.GetFilePath() Then
                        SelectedPolyBackground.BackupAndSave()
                    Else
                        SelectedPolyBackground.SaveTo(SaveToFile)
                        Dim TheShortName As String = System.IO.Path.GetFileNameWithoutExtension(SelectedPolyBackground.GetFilePath())
                        ' Checked so that saving over an existing template does not list its name
                        ' twice.
                        If Lst_Templates.Items.IndexOf(TheShortName) < 0 Then
                            Lst_Templates.Items.Add(TheShortName)
                        End If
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
            ' These strings must match the property-grid display labels of GaugeBase properties.
            ' Renaming a display label silently turns off its branch here.
            If (e.ChangedItem.Label = "Gauge Name") Then
                ' The combo is rebuilt because it still holds the old name.
                AddGaugesForCombo()
                cboSelectGauge.SelectedItem = e.ChangedItem.Value.ToString
            ElseIf e.ChangedItem.Label = "Current Value" Or e.ChangedItem.Label = "Test Current Value" Then
                If SelectedGauge._currentValue < SelectedGauge.GetMinimumValue() Then
                    SelectedGauge._currentValue = SelectedGauge.GetMinimumValue()
                End If
                SetOtherComboBox()
            ElseIf (e.ChangedItem.Label = "Peak Value") Or (e.ChangedItem.Label = "Test Peak Value") Then
                If SelectedGauge._peakValue > SelectedGauge.GetMaximumValue() Then
                    SelectedGauge._peakValue = SelectedGauge.GetMaximumValue()
                End If
                SetOtherComboBox()
            End If
            SelectedPolyBackground.Invalidate()
        Catch ex As Exception

        End Try

    End Sub
#End Region

    Private Sub txtCurrentValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentValue.TextChanged
        Try
            If SelectedGauge Is Nothing Then Return
            Dim tempvalue As Double
            ' On a parse failure tempvalue stays 0, so empty or non-numeric text acts as 0 and the
            ' bar is clamped to its minimum.
            Double.TryParse(txtCurrentValue.Text, tempvalue)
            If tempvalue < CurrentTrackBar.Minimum Then
                CurrentTrackBar.Value = CurrentTrackBar.Minimum
            ElseIf tempvalue > CurrentTrackBar.Maximum Then
                CurrentTrackBar.Value = CurrentTrackBar.Maximum
            Else
                ' The Double is narrowed to the Integer Value with VB rounding, which rounds
                ' halves to even: 2.5 becomes 2 and 3.5 becomes 4.
                CurrentTrackBar.Value = tempvalue
            End If
            If TestAllCheckBox.Checked Then
                ' Maps the typed value to a fraction of this gauge's range and applies that
                ' fraction to every gauge. For example, a range of 0..200 with a value of 50 gives
                ' 0.25, so a gauge with range 1000..5000 gets 2000. A zero-width range gives NaN
                ' or infinity, not an exception.
                Dim percent As Double = (tempvalue - CurrentTrackBar.Minimum) / (CurrentTrackBar.Maximum - CurrentTrackBar.Minimum)
                For Each gauge As GaugeBase In SelectedPolyBackground.Gauges
                    gauge._currentValue = gauge.GetMinimumValue() + (gauge.GetMaximumValue() - gauge.GetMinimumValue()) * percent
                Next
            Else
                SelectedGauge._currentValue = tempvalue
            End If
            SelectedPolyBackground.BuildNameIndex()
            SelectedPolyBackground.Invalidate()
        Catch

        End Try
    End Sub

    Private Sub txtPeakValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPeakValue.TextChanged
        Try
            If SelectedGauge Is Nothing Then Return
            Dim tempvalue As Double
            Double.TryParse(txtPeakValue.Text, tempvalue)
            If tempvalue < PeakTrackBar.Minimum Then
                PeakTrackBar.Value = PeakTrackBar.Minimum
            ElseIf tempvalue > PeakTrackBar.Maximum Then
                PeakTrackBar.Value = PeakTrackBar.Maximum
            Else
                PeakTrackBar.Value = tempvalue
            End If
            If TestAllCheckBox.Checked Then
                ' Both trackbars get the same range from SetOtherComboBox, so CurrentTrackBar's
                ' bounds equal PeakTrackBar's here.
                Dim percent As Double = (tempvalue - CurrentTrackBar.Minimum) / (CurrentTrackBar.Maximum - CurrentTrackBar.Minimum)
                For Each gauge As GaugeBase In SelectedPolyBackground.Gauges
                    gauge._peakValue = gauge.GetMinimumValue() + (gauge.GetMaximumValue() - gauge.GetMinimumValue()) * percent
                Next
            Else
                SelectedGauge._peakValue = tempvalue
            End If
            SelectedPolyBackground.Invalidate()
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' The layout settings below are saved on every close attempt, including one the user cancels.
    ''' </summary>
    Private Sub PolygonDesigner_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Not IsNothing(SelectedPolyBackground) Then
            If SelectedPolyBackground.HasPendingChanges() Then
                Dim savenow As DialogResult = MsgBox("Current template has unsaved changes.  Save the current template before opening the selected one?", MsgBoxStyle.YesNoCancel)
                If savenow = Windows.Forms.DialogResult.Yes Then
                    SelectedPolyBackground.BackupAndSave()
                    e.Cancel = False
                ElseIf savenow = Windows.Forms.DialogResult.No Then
                    e.Cancel = False
                ElseIf savenow = Windows.Forms.DialogResult.Cancel Then
                    e.Cancel = True
                End If
            End If
        End If
        SettingsHolder.GetSettings().FormSize = Me.Size
        SettingsHolder.GetSettings().SplitContainer1Size = SplitContainer1.SplitterDistance
        SettingsHolder.GetSettings().SplitContainer2Size = SplitContainer2.SplitterDistance
        SettingsHolder.GetSettings().SplitContainer3Size = SplitContainer3.SplitterDistance
        SettingsHolder.GetSettings().Save()

    End Sub

    ''' <summary>
    ''' Scroll fires only for user moves. The text assignment then drives
    ''' txtCurrentValue_TextChanged.
    ''' </summary>
    Private Sub CurrentTrackBar_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrentTrackBar.Scroll
        txtCurrentValue.Text = CurrentTrackBar.Value.ToString
    End Sub

    Private Sub PeakTrackBar_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PeakTrackBar.Scroll
        txtPeakValue.Text = PeakTrackBar.Value.ToString
    End Sub

    Private Sub TheTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TheTimer.Tick
        ' One step is a fiftieth of the range. For 0..255 that is 5.1, which rounds to 5. A range
        ' of 25 or less rounds to 0, which is raised to 1 so the sweep keeps moving.
        Dim step1 As Integer = (CurrentTrackBar.Maximum - CurrentTrackBar.Minimum) / 50
        If step1 = 0 Then step1 = 1
        Dim temp As Integer

        ' Tag holds the sweep direction and must not be Nothing. Any value other than "Up",
        ' including the designer's initial "Down", moves upward. The Tag flips when the bar hits
        ' either end.
        If CurrentTrackBar.Tag.ToString <> "Up" Then
            temp = CurrentTrackBar.Value + step1
            If temp > CurrentTrackBar.Maximum Then
                CurrentTrackBar.Value = CurrentTrackBar.Maximum
                CurrentTrackBar.Tag = "Up"
            Else
                CurrentTrackBar.Value = temp
            End If
        Else
            temp = CurrentTrackBar.Value - step1
            If temp < CurrentTrackBar.Minimum Then
                CurrentTrackBar.Value = CurrentTrackBar.Minimum
                CurrentTrackBar.Tag = "Down"
            Else
                CurrentTrackBar.Value = temp
            End If
        End If
        ' Setting Value in code does not raise Scroll, so the text is set instead. Its TextChanged
        ' handler applies the value to the gauge and repaints.
        txtCurrentValue.Text = CurrentTrackBar.Value
    End Sub

    Private Sub TestCurrentButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestCurrentButton.Click
        TheTimer.Enabled = Not TheTimer.Enabled
    End Sub

    Private Sub DeleteGauge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteGaugeButton.Click
        If Not SelectedPolyBackground Is Nothing Then
            SelectedPolyBackground.DeleteSelected()
        End If
    End Sub

    Private Sub CopyGauge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyGaugeButton.Click
        If Not SelectedPolyBackground Is Nothing Then
            SelectedPolyBackground.DuplicateSelected()
        End If
    End Sub

    Private Sub txtNotes_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotesTextBox.TextChanged
        If SelectedGauge IsNot Nothing Then
            SelectedGauge.SetNotes(NotesTextBox.Text)
        End If
    End Sub

    Private Sub EditImageButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditImageButton.Click
        If Not SelectedPolyBackground Is Nothing Then
            Process.Start(SelectedPolyBackground.ResolveImagePath())
        End If
    End Sub

    Private Sub ChangeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeButton.Click
        If Not SelectedPolyBackground Is Nothing Then
            Dim pictfilename As String = SelectedPolyBackground.GetImageName()
            Dim strPictureFolder As String
            Dim fulloldfilepath As String = String.Empty
            If System.IO.File.Exists(Program.ImageFolder & "\" & pictfilename) Then
                fulloldfilepath = "Template Folder\" & pictfilename
            ElseIf System.IO.File.Exists(Path.Combine(Program.AppFolder, "Image Folder\") & "\" & pictfilename) Then
                fulloldfilepath = "Image Folder\" & pictfilename
            End If

            strPictureFolder = ParseHelpers.ChooseNewImageDialog.ChooseNewRelativePath(Program.AppFolder, fulloldfilepath, "Template Folder\")
            If Not (strPictureFolder Is Nothing) Then
                If strPictureFolder.StartsWith("Template Folder\", StringComparison.OrdinalIgnoreCase) Then
                    strPictureFolder = strPictureFolder.Substring("Template Folder\".Length)
                ElseIf strPictureFolder.StartsWith("Image Folder\", StringComparison.OrdinalIgnoreCase) Then
                    strPictureFolder = strPictureFolder.Substring("Image Folder\".Length)
                Else
                    ' A chosen path outside both known folder prefixes is discarded, and the image
                    ' name stays unchanged.
                    strPictureFolder = Nothing
                End If
            End If
            If Not (strPictureFolder Is Nothing) Then
                SelectedPolyBackground.SetImageName(strPictureFolder)
                SelectedPolyBackground.Invalidate()
                SetGroupBoxText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread because the designer sets this watcher's SynchronizingObject to the
    ''' form.
    ''' </summary>
    Private Sub BackgroundFileWatcher_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles BackgroundFileWatcher.Changed
        Try
            If Not SelectedPolyBackground Is Nothing Then
                SelectedPolyBackground.SetImageName(SelectedPolyBackground.GetImageName())
                SelectedPolyBackground.Invalidate()
            End If
        Catch
        End Try
    End Sub

    Private Sub PaintButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PaintButton.Click
        If Not SelectedPolyBackground Is Nothing Then
            SelectedPolyBackground.ToggleLinkSource()
        End If
    End Sub

    Private Sub PaintSelectedBackgroundGauge(ByVal sender As Object, ByVal e As System.EventArgs) Handles PropGrid.Click

    End Sub

End Class

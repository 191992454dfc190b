' Loads a layout file of comma-separated entries into gauges over a background picture, lets the
' user select, drag, resize, reorder, duplicate and delete them, and writes the layout back. The
' constructor keeps lines up to the background entry as a header and turns other entries into
' gauges through GaugeFactory. SaveTo writes the header, the background entry and one ToLogLine
' per gauge. A mouse gesture runs through per-gauge flags: OnMouseDown sets _isPressed and a hit
' zone, OnMouseMove drags or resizes, and OnMouseUp ends the press. HasPendingChanges reads the
' canvas flag _allModified and each gauge's redraw flag.
Imports ParseHelpers

''' <summary>
''' Design surface for one layout file. Gauge list order is both draw order and save order: later
''' entries paint over earlier ones. A gauge with _isSelected is the one that keyboard, context menu
''' and link commands act on.
''' </summary>
Friend NotInheritable Class GaugeCanvas
    Inherits Control
    ''' <summary>
    ''' These events are Shared, so one set of handlers receives them from every canvas instance.
    ''' The gauge passed is the only argument, so a handler can tell which canvas raised an event
    ''' only through that gauge.
    ''' </summary>
    Friend Shared Event HoverEntered As HoverEnteredHandler
    Friend Shared Event HoverLeft As HoverLeftHandler
    Friend Shared Event GaugeSelected As SelectedHandler
    Friend Shared Event GaugeDeselected As DeselectedHandler
    Friend Shared Event GaugeMoved As MovedHandler
    Friend Shared Event GaugeRemoved As RemovedHandler
    Friend Shared Event GaugeAdded As AddedHandler

    ''' <summary>
    ''' Path the canvas was loaded from. SaveTo replaces it after a successful write, so later
    ''' BackupAndSave calls work on the new file.
    ''' </summary>
    Private _filename As String
    Private _imageName As String
    ''' <summary>
    ''' Holds the trimmed lines up to, but not including, the background entry, each ending in
    ''' Environment.NewLine. They are written back verbatim at the start of every save.
    ''' </summary>
    Private _header As String
    ''' <summary>
    ''' Owned by this canvas: SetImageName disposes it before replacing it, and Dispose releases it.
    ''' </summary>
    Private _background As Image
    ''' <summary>
    ''' List order matters: index 0 is painted first and is also found first by hit testing in
    ''' OnMouseDown.
    ''' </summary>
    Public Gauges As New List(Of GaugeBase)
    ''' <summary>
    ''' While this holds a text layout, the cursor shows a cross, and releasing the mouse applies it
    ''' to the gauge with _isSelected.
    ''' </summary>
    Private _copiedLayout As TextLayoutOptions
    ''' <summary>Set with every gauge's flag by SetAllModified, so it holds when no gauge is left.</summary>
    Private _allModified As Boolean

    ''' <summary>
    ''' Builds the context menu first, then reads the whole file. A problem with the version entry,
    ''' the background picture or a gauge line aborts construction with an exception naming the
    ''' file.
    ''' </summary>
    Public Sub New(ByVal filename As String)
        Name = StringResolver.Resolve(-858190424)
        Dim menu As New ContextMenuStrip
        menu.Items.Add(StringResolver.Resolve(-858190405), GaugeResources.GetMenuTitleBitmap())
        menu.Items.Add(New ToolStripSeparator)
        menu.Items.Add(StringResolver.Resolve(-858190445), GaugeResources.GetCopyBitmap(), AddressOf DuplicateSelected)
        menu.Items.Add(StringResolver.Resolve(-858190362), GaugeResources.GetDeleteBitmap(), AddressOf DeleteSelected)
        menu.Items.Add(New ToolStripSeparator)
        menu.Items.Add(StringResolver.Resolve(-858190351), GaugeResources.GetSendBackwardBitmap(), AddressOf MoveGaugeToBack)
        menu.Items.Add(StringResolver.Resolve(-858190388), GaugeResources.GetBringForwardBitmap(), AddressOf MoveGaugeToFront)
        menu.Items.Add(New ToolStripSeparator)
        menu.Items.Add(New ToolStripMenuItem(StringResolver.Resolve(-858190375), GaugeResources.GetAddGaugeBitmap(), New ToolStripItem() {New ToolStripMenuItem(StringResolver.Resolve(-858190833), Nothing, AddressOf AddSAE2Gauge), New ToolStripMenuItem(StringResolver.Resolve(-858190821), Nothing, AddressOf AddLabelGauge), New ToolStripMenuItem(StringResolver.Resolve(-858190813), Nothing, AddressOf AddArcGauge), New ToolStripMenuItem(StringResolver.Resolve(-858190736), Nothing, AddressOf AddLineGauge), New ToolStripMenuItem(StringResolver.Resolve(-858190784), Nothing, AddressOf AddStaticImage), New ToolStripMenuItem(StringResolver.Resolve(-858190756), Nothing, AddressOf AddReact2PCGauge), New ToolStripMenuItem(StringResolver.Resolve(-858190680), Nothing, AddressOf AddImageCapacityGauge), New ToolStripMenuItem(StringResolver.Resolve(-858190714), Nothing, AddressOf AddRelayGauge)}))
        ContextMenuStrip = menu

        _filename = filename
        ' Stays True until the background entry is seen; from then on, lines are no longer copied
        ' into _header.
        Dim readingHeader As Boolean = True
        ' One-based count of every physical line, including skipped ones, so the number in error
        ' messages matches the file.
        Dim linenumber As Integer = 0
        For Each line As String In System.IO.File.ReadAllLines(filename)
            line = line.Trim
            linenumber += 1
            ' Lines that begin with the resolved prefix are not parsed. Before the background
            ' entry they still go into _header and so survive a save; after it they are dropped.
            If line.StartsWith(StringResolver.Resolve(-858190709)) = False Then
                'Because most of our configuration files are CSV values, when we iterate over the lines, we first split out each enty in each line by the commas.
                Dim strings As New List(Of String)
                ' Each entry is trimmed, so spaces around commas don't matter. An empty line still
                ' yields one empty entry, so strings(0) is always present.
                For Each strentry As String In line.Split(","c)
                    strings.Add(strentry.Trim)
                Next
                Select Case strings(0)
                    Case StringResolver.Resolve(-858190692)
                        Try
                            ' Any failure here is caught and replaced by the same file-level
                            ' message. That includes a missing second entry, text CDbl can't
                            ' convert, and the limit exception thrown just below.
                            If CDbl(strings(1).ToLower.Replace(StringResolver.Resolve(-858190595), String.Empty)) > CDbl(StringResolver.Resolve(-858190651)) Then
                                Throw New Exception(StringResolver.Resolve(-858190641))
                            End If
                        Catch ex As Exception
                            Throw New Exception(StringResolver.Resolve(-858193026) & filename & StringResolver.Resolve(-858193071))
                        End Try
                    Case StringResolver.Resolve(-858192907)
                        ' SetImageName leaves _background as Nothing when ResolveImagePath finds
                        ' no file, which is what the check below relies on.
                        SetImageName(strings(1))
                        If _background Is Nothing Then
                            Throw New Exception(StringResolver.Resolve(-858192957) & filename & StringResolver.Resolve(-858192936) & Program.TemplateFolder & StringResolver.Resolve(-858191339) & strings(1))
                        End If
                        ' The header ends at the background entry. That entry is not added to
                        ' _header because SaveTo writes it again from GetImageName.
                        readingHeader = False
                    Case Else
                        Try
                            ' GaugeFactory may return Nothing, and then the line is ignored.
                            ' Before the background entry the line is also kept in _header,
                            ' whatever its type.
                            Dim gauge As GaugeBase = GaugeFactory.Create(strings.ToArray)
                            If gauge IsNot Nothing Then
                                Gauges.Add(gauge)
                            End If
                        Catch ex As Exception
                            ' The message carries the first entry, the line number and the inner
                            ' message.
                            Throw New Exception(StringResolver.Resolve(-858192957) & filename & StringResolver.Resolve(-858193398) & strings(0) & StringResolver.Resolve(-858193310) & linenumber & StringResolver.Resolve(-858193296) & ex.Message & StringResolver.Resolve(-858193287))
                        End Try
                End Select
            End If
            If readingHeader Then
                _header &= line & Environment.NewLine
            End If
        Next
        ' Loading the picture is not a change of the file.
        _allModified = False

    End Sub

    'filename function
    Public Function GetFilePath() As String
        ' Returns the path given to the constructor, or the path of the last successful SaveTo.
        Return _filename
    End Function
    'background functions
    Public Function GetImageName() As String
        Return _imageName
    End Function
    ''' <summary>
    ''' Resolves the name to a file first. When no file is found, the name is blanked and the
    ''' picture removed; on success, the control is resized to the picture's pixel size. Either way,
    ''' every gauge and the canvas are marked modified.
    ''' </summary>
    Public Sub SetImageName(ByVal imageName As String)
        _imageName = imageName
        Dim imagefile As String = ResolveImagePath()
        If Not String.IsNullOrEmpty(imagefile) Then
            _background?.Dispose()
            Dim tempFile As String = System.IO.Path.GetTempPath & StringResolver.Resolve(-858190544)

            ' The bitmap is loaded from a temp copy, read into memory, because a Bitmap built from
            ' a file keeps that file locked. So the original image stays free, and so does the
            ' temp file, which every canvas copies its picture to.
            System.IO.File.Copy(imagefile, tempFile, True)

            _background = New Bitmap(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(tempFile)))
            ClientSize = New Size(_background.Width, _background.Height)
            Size = New Size(_background.Width, _background.Height)
        Else
            _imageName = String.Empty
            _background?.Dispose()
            _background = Nothing
        End If
        SetAllModified(True)
    End Sub
    ''' <summary>
    ''' Looks in Program.TemplateFolder first, then in a folder under Program.AppFolder. Returns
    ''' Nothing when neither holds the file.
    ''' </summary>
    Public Function ResolveImagePath() As String

        ' Candidate paths join a folder, the resolved separator and _imageName. When both folders
        ' hold a file of that name, the template folder wins.
        If System.IO.File.Exists(Program.TemplateFolder & StringResolver.Resolve(-858191339) & _imageName) Then
            Return Program.TemplateFolder & StringResolver.Resolve(-858191339) & _imageName
        End If
        If System.IO.File.Exists(System.IO.Path.Combine(Program.AppFolder, StringResolver.Resolve(-858190575)) & StringResolver.Resolve(-858191339) & _imageName) Then
            Return System.IO.Path.Combine(Program.AppFolder, StringResolver.Resolve(-858190575)) & StringResolver.Resolve(-858191339) & _imageName
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds a name-to-value index from all gauges before any rule runs, so each TriggerGauge sees
    ''' the current value of gauges anywhere in the list. Gauges with an empty log reference are
    ''' left out. Keys are upper-cased, so "rpm" and "RPM" collapse into one key; the first gauge in
    ''' list order keeps it and later duplicates are ignored.
    ''' </summary>
    Public Sub BuildNameIndex()
        Dim namedictionary As New Dictionary(Of String, Double)
        For Each gauge As GaugeBase In Gauges
            If String.IsNullOrEmpty(gauge.GetLogReference()) = False Then
                If namedictionary.ContainsKey(gauge.GetLogReference().ToUpperInvariant) = False Then
                    namedictionary.Add(gauge.GetLogReference().ToUpperInvariant, gauge._currentValue)
                End If
            End If
        Next
        For Each gauge As GaugeBase In Gauges
            If TypeOf gauge Is TriggerGauge Then
                CType(gauge, TriggerGauge).EvaluateRule(namedictionary)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The backup name comes from replacing a resolved substring in the current path. The existing
    ''' file is copied over any earlier backup before SaveTo rewrites it.
    ''' </summary>
    Public Sub BackupAndSave()
        Dim backupFilename As String = _filename.Replace(StringResolver.Resolve(-858190490), StringResolver.Resolve(-858190487))

        System.IO.File.Copy(_filename, backupFilename, True)
        SaveTo(_filename)

    End Sub
    Public Sub SaveTo(ByVal filename As String)
        Dim filecontents As String
        Try
            ' File layout written: the stored header, the background entry built from the resolved
            ' prefix and the image name, a blank line, then one ToLogLine per gauge in list order.
            ' That order becomes the draw order on the next load.
            filecontents = _header & StringResolver.Resolve(-858190468) & GetImageName() & Environment.NewLine & Environment.NewLine
            For Each gauge As GaugeBase In Gauges
                filecontents &= gauge.ToLogLine() & Environment.NewLine
            Next
            System.IO.File.WriteAllText(filename, filecontents)
        Catch ex As Exception
            ' A failure surfaces with the resolved prefix and the inner message. _filename and the
            ' modified flags are then left unchanged, because the throw skips the lines below.
            Throw New Exception(StringResolver.Resolve(-858190517) & ex.Message)
        End Try
        _filename = filename
        ' Clears the canvas flag and every gauge's flag, so HasPendingChanges reports False until
        ' the next edit.
        SetAllModified(False)
    End Sub

    'gauge add/remove
    Private Sub AddGauge(ByVal line As String)
        ' Creates a gauge from a default line and gives it a name no other gauge has. It is
        ' flagged so HasPendingChanges notices it, and appended so it paints on top of everything.
        Dim gauge As GaugeBase = GaugeFactory.Create(line.Split(","c))
        gauge.GaugeName = GenerateGaugeName(gauge.GaugeName)
        gauge.SetRedrawNeeded(True)
        Gauges.Add(gauge)
        Invalidate()
        RaiseEvent GaugeAdded(gauge)
    End Sub

    Private Sub AddArcGauge()
        ' The Add handlers below differ only in the default line they pass to AddGauge.
        AddGauge(GaugeResources.GetArcGaugeDefault())
    End Sub
    Private Sub AddLabelGauge()
        AddGauge(GaugeResources.GetLabelGaugeDefault())
    End Sub
    Private Sub AddLineGauge()
        AddGauge(GaugeResources.GetLineGaugeDefault())
    End Sub
    Private Sub AddReact2PCGauge()
        AddGauge(GaugeResources.GetReact2PCGaugeDefault())
    End Sub
    Private Sub AddImageCapacityGauge()
        AddGauge(GaugeResources.GetImageCapacityGaugeDefault())
    End Sub
    Private Sub AddSAE2Gauge()
        AddGauge(GaugeResources.GetSAE2GaugeDefault())
    End Sub
    Private Sub AddStaticImage()
        AddGauge(GaugeResources.GetStaticImageDefault())
    End Sub
    Private Sub AddRelayGauge()
        AddGauge(GaugeResources.GetRelayGaugeDefault())
    End Sub
    'draw controls
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Drawing happens on an off-screen bitmap the size of the control and is copied in one
        ' step, so a half-drawn frame is never shown. The bitmap and its Graphics are disposed at
        ' the end.
        Dim bitmap As New Bitmap(Me.Width, Me.Height)
        Dim G As Graphics = Graphics.FromImage(bitmap)
        G.Clear(Color.Black)
        If _background IsNot Nothing Then
            ' The picture is stretched to the control size, which equals the picture size after
            ' SetImageName unless the control is resized later.
            G.DrawImage(_background, 0, 0, Width, Height)
        End If


        For Each gauge As GaugeBase In Gauges
            ' Gauges paint in list order, so later entries cover earlier ones.
            gauge.DrawGauge(G)
        Next

        ' Only the first gauge in list order with _isPressed (solid) or _isHovered (dashed) gets
        ' a green outline. Gauges with neither are skipped.
        For Each gauge As GaugeBase In Gauges
            Dim rect = New Rectangle(gauge._originX, gauge._originY, gauge._width, gauge._height)
            If gauge._isPressed Then
                Using pen As New Pen(Color.YellowGreen, 2)
                    G.DrawRectangle(pen, rect)
                End Using
            ElseIf gauge._isHovered Then
                Using pen As New Pen(Color.YellowGreen, 2)
                    pen.DashStyle = Drawing2D.DashStyle.Dash
                    G.DrawRectangle(pen, rect)
                End Using
            Else
                Continue For
            End If
            Exit For
        Next

        ' Every gauge with _isSelected gets a red outline, drawn last so it sits over the green one.
        For Each gauge As GaugeBase In Gauges
            Dim rect = New Rectangle(gauge._originX, gauge._originY, gauge._width, gauge._height)
            If gauge._isSelected Then
                Using pen As New Pen(Color.Red, 2)
                    G.DrawRectangle(pen, rect)
                End Using
            End If
        Next

        e.Graphics.DrawImage(bitmap, 0, 0)

        bitmap.Dispose()
        G.Dispose()
    End Sub
    ''' <summary>
    ''' Left empty because OnPaint covers every pixel, and erasing first would only add flicker.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        'nop
    End Sub
    'gauge mouse and gauge movement
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only the first pressed gauge in list order is dragged. Each event applies just the step
        ' since the previous one, so the gauge follows the mouse without drift.
        MyBase.OnMouseMove(e)
        Dim gaugeDragged As Boolean = False
        ' _isPressed is set only by OnMouseDown and cleared by OnMouseUp, so this branch runs only
        ' during a press. _lastMouseX/_lastMouseY hold the previous mouse position, making
        ' movex/movey the step since the last event.
        For Each gauge As GaugeBase In Gauges
            If gauge._isPressed Then
                Dim movex As Integer = e.X - gauge._lastMouseX
                Dim movey As Integer = e.Y - gauge._lastMouseY
                ' A move event with no position change ends the loop without marking a drag, so
                ' the hover tracking below runs for this event instead.
                If movex = 0 And movey = 0 Then Exit For
                gauge.SetRedrawNeeded(True)
                gauge._lastMouseX = e.X
                gauge._lastMouseY = e.Y
                ' Whole moves the gauge. Each edge and corner zone passes Offset only the parts of
                ' the step that belong to its own sides, negated in the third and fourth arguments
                ' for north and west sides.
                Select Case gauge._hitZone
                    Case HitZone.Whole
                        gauge.Translate(movex, movey)
                    Case HitZone.North
                        gauge.Offset(0, movey, 0, -movey)
                    Case HitZone.South
                        gauge.Offset(0, 0, 0, movey)
                    Case HitZone.West
                        gauge.Offset(movex, 0, -movex, 0)
                    Case HitZone.East
                        gauge.Offset(0, 0, movex, 0)
                    Case HitZone.NorthWest
                        ' Shift keeps width/height at the ratio stored in _aspectRatio at mouse
                        ' down. Example: 100x50 (scale 2) dragged 10 left from the north-west
                        ' corner gives movey = -(100-10)/2 + 50 = 5, so the result is 90x45. A
                        ' scale of 0 disables this.
                        If My.Computer.Keyboard.ShiftKeyDown And gauge._aspectRatio > 0.0 Then
                            ' In each corner case the larger component of the step leads, and the
                            ' other is recomputed from the stored ratio. The ratio therefore
                            ' follows the dominant mouse direction.
                            If Math.Abs(movex) > Math.Abs(movey) Then
                                movey = (-(gauge._width - movex)) / gauge._aspectRatio + gauge._height
                            Else
                                movex = (-(gauge._height - movey)) * gauge._aspectRatio + gauge._width
                            End If
                        End If
                        gauge.Offset(movex, movey, -movex, -movey)
                    Case HitZone.NorthEast
                        If My.Computer.Keyboard.ShiftKeyDown And gauge._aspectRatio > 0.0 Then
                            If Math.Abs(movex) > Math.Abs(movey) Then
                                movey = (-(gauge._width + movex)) / gauge._aspectRatio + gauge._height
                            Else
                                movex = ((gauge._height - movey)) * gauge._aspectRatio - gauge._width
                            End If
                        End If
                        gauge.Offset(0, movey, movex, -movey)
                    Case HitZone.SouthWest
                        If My.Computer.Keyboard.ShiftKeyDown And gauge._aspectRatio > 0.0 Then
                            If Math.Abs(movex) > Math.Abs(movey) Then
                                movey = (gauge._width - movex) / gauge._aspectRatio - gauge._height
                            Else
                                movex = (-(gauge._height + movey)) * gauge._aspectRatio + gauge._width
                            End If
                        End If
                        gauge.Offset(movex, 0, -movex, movey)
                    ' Example: a 100x50 gauge (ratio 2), Shift held, step 10 right and 2 down. The
                    ' 10 dominates, so movey = (100 + 10) / 2 - 50 = 5, and Offset gets 10 and 5,
                    ' matching the 2:1 ratio. The Double result is rounded when stored in the
                    ' Integer movey.
                    Case HitZone.SouthEast
                        If My.Computer.Keyboard.ShiftKeyDown And gauge._aspectRatio > 0.0 Then
                            If Math.Abs(movex) > Math.Abs(movey) Then
                                movey = (gauge._width + movex) / gauge._aspectRatio - gauge._height
                            Else
                                movex = (gauge._height + movey) * gauge._aspectRatio - gauge._width
                            End If
                        End If
                        gauge.Offset(0, 0, movex, movey)
                End Select
                ' Invalidate queues a repaint. gaugeDragged then suppresses hover tracking and
                ' cursor changes for this event.
                Invalidate()
                gaugeDragged = True
                Exit For
            End If
        Next
        ' With no drag in progress, this tracks hover. HoverEntered/HoverLeft fire only when
        ' _isHovered actually changes.
        If gaugeDragged = False Then
            Dim ChangeCursor As Boolean = True
            ' Every gauge under the mouse is checked, so overlapping gauges can be hovered at
            ' once, though OnPaint outlines only the first.
            For Each gauge As GaugeBase In Gauges
                Dim rect As New Rectangle(gauge._originX, gauge._originY, gauge._width, gauge._height)
                If rect.Contains(e.X, e.Y) Then
                    ' Resize cursors are shown only over the gauge with _isSelected, matching the
                    ' hit zones OnMouseDown would choose.
                    If gauge._isSelected Then
                        ' With several selected gauges under the mouse, the last one in list order
                        ' sets the cursor.
                        Select Case DetermineHitZone(rect, e.X, e.Y)
                            Case HitZone.North, HitZone.South
                                Cursor = Cursors.SizeNS
                                ChangeCursor = False
                            Case HitZone.West, HitZone.East
                                Cursor = Cursors.SizeWE
                                ChangeCursor = False
                            Case HitZone.NorthWest, HitZone.SouthEast
                                Cursor = Cursors.SizeNWSE
                                ChangeCursor = False
                            Case HitZone.NorthEast, HitZone.SouthWest
                                Cursor = Cursors.SizeNESW
                                ChangeCursor = False
                        End Select
                    End If
                    If gauge._isHovered = False Then
                        gauge._isHovered = True
                        RaiseEvent HoverEntered(gauge)
                        Invalidate()
                    End If
                ElseIf gauge._isHovered Then
                    gauge._isHovered = False
                    RaiseEvent HoverLeft(gauge)
                    Invalidate()
                End If
            Next
            ' The cross cursor signals that a copied text layout is waiting for the next release.
            If ChangeCursor = True Then
                If _copiedLayout Is Nothing Then
                    Cursor = Cursors.Default
                Else
                    Cursor = Cursors.Cross
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Releasing the mouse applies any copied layout to every gauge with _isSelected and ends the
    ''' press. _copiedLayout is not cleared here, so each later release applies it again until
    ''' ToggleLinkSource clears it.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        For Each gauge As GaugeBase In Gauges
            If gauge._isSelected And _copiedLayout IsNot Nothing Then
                gauge.SetTextLayout(_copiedLayout)
            End If
            ' GaugeMoved is raised on every release of a pressed gauge, even after a plain click
            ' with no movement.
            If gauge._isPressed Then
                gauge._isPressed = False
                RaiseEvent GaugeMoved(gauge)
            End If
        Next
        Invalidate()
    End Sub
    ''' <summary>
    ''' Clears hover state without raising HoverLeft, so listeners are not told of this exit.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        For Each gauge As GaugeBase In Gauges
            gauge._isHovered = False
        Next
        Invalidate()
    End Sub
    ''' <summary>
    ''' Rows within 3 px of the top or bottom are tested first, so corners take precedence over
    ''' edges. Example with a rectangle at (10,10), 100x50: (11,11) is NorthWest, (60,58) is South
    ''' because Bottom is 60, and (60,30) is Whole. A gauge 5 px tall or less has only North and
    ''' South rows, so the mouse can only resize it, though arrow keys still move it.
    ''' </summary>
    Private Function DetermineHitZone(ByVal rectangle As Rectangle, ByVal x As Integer, ByVal y As Integer) As HitZone
        Dim EdgeMargin As Integer = 3
        If (y < rectangle.Top + EdgeMargin) Then
            If (x < rectangle.Left + EdgeMargin) Then
                Return HitZone.NorthWest
            End If
            If (x > rectangle.Right - EdgeMargin) Then
                Return HitZone.NorthEast
            End If
            Return HitZone.North
        End If

        If (y > rectangle.Bottom - EdgeMargin) Then
            If (x < rectangle.Left + EdgeMargin) Then
                Return HitZone.SouthWest
            End If
            If (x > rectangle.Right - EdgeMargin) Then
                Return HitZone.SouthEast
            End If
            Return HitZone.South
        Else
            If (x < rectangle.Left + EdgeMargin) Then
                Return HitZone.West
            End If
            If (x > rectangle.Right - EdgeMargin) Then
                Return HitZone.East
            End If
        End If
        Return HitZone.Whole
    End Function
    ''' <summary>
    ''' The first gauge in list order under the mouse takes the press. When gauges overlap, that is
    ''' the lowest one in paint order.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        Dim FocusHasBeenEstablished As Boolean = False
        For Each gauge As GaugeBase In Gauges
            Dim rect = New Rectangle(gauge._originX, gauge._originY, gauge._width, gauge._height)
            If (rect.Contains(e.X, e.Y)) Then
                gauge._lastMouseX = e.X
                gauge._lastMouseY = e.Y
                ' Records the width/height ratio for Shift-resizing in OnMouseMove. It is 0 when
                ' either side is 0, which turns Shift resizing off and avoids dividing by zero.
                gauge._aspectRatio = If(gauge._width = 0 Or gauge._height = 0, 0.0, gauge._width / gauge._height)
                gauge._isPressed = True
                gauge._hitZone = DetermineHitZone(rect, e.X, e.Y)
                FocusHasBeenEstablished = True
                ' Clicking a gauge that is already selected raises no selection events.
                If gauge._isSelected = False Then
                    gauge._isSelected = True
                    For Each othergauge As GaugeBase In Gauges
                        ' Every other gauge is unlocked, even one that shares this gauge's name.
                        If othergauge IsNot gauge And othergauge._isSelected = True Then
                            othergauge._isSelected = False
                            RaiseEvent GaugeDeselected(othergauge)
                        End If
                    Next
                    Invalidate()
                    RaiseEvent GaugeSelected(gauge)
                End If
                Exit For
            End If
        Next
        ' A click on empty canvas deselects all gauges.
        If FocusHasBeenEstablished = False Then
            For Each othergauge As GaugeBase In Gauges
                If othergauge._isSelected Then
                    othergauge._isSelected = False
                    Invalidate()
                    RaiseEvent GaugeDeselected(othergauge)
                End If
            Next
        End If
        ' Focus lets ProcessCmdKey receive keys. Refresh repaints at once rather than waiting for
        ' the queued Invalidate.
        Focus()
        Refresh()

    End Sub
    ''' <summary>
    ''' Handled here because Tab and the arrow keys would otherwise move focus between controls.
    ''' When nothing has _isSelected the helpers return False, so the key is reported as unhandled.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Win32 key-down and system-key-down message codes. Only these two messages reach the
        ' gauge commands; any other key goes to the base class.
        Dim WM_KEYDOWN As Integer = &H100
        Dim WM_SYSKEYDOWN As Integer = &H104
        If msg.Msg = WM_KEYDOWN Or msg.Msg = WM_SYSKEYDOWN Then
            If keyData = Keys.Tab Then
                Return MoveSelection(1)
            ElseIf keyData = (Keys.Tab Or Keys.Shift) Then
                Return MoveSelection(-1)
            ElseIf keyData = Keys.Up Then
                ' Arrow keys move the selected gauge by one pixel per key press.
                Return MoveSelectedGauge(0, -1)
            ElseIf keyData = Keys.Down Then
                Return MoveSelectedGauge(0, 1)
            ElseIf keyData = Keys.Left Then
                Return MoveSelectedGauge(-1, 0)
            ElseIf keyData = Keys.Right Then
                Return MoveSelectedGauge(1, 0)
            ElseIf keyData = Keys.Delete Then
                Return DeleteSelected()
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
    ''' <summary>
    ''' Moves selection from the first selected gauge to its neighbour in list order, wrapping at
    ''' both ends. Example with 3 gauges: from index 2, direction 1 gives 3, which wraps to 0; from
    ''' 0, direction -1 gives -1, which wraps to 2. With a single gauge, that gauge is deselected
    ''' and reselected, raising both events.
    ''' </summary>
    Private Function MoveSelection(ByVal direction As Integer) As Boolean
        For index As Integer = 0 To Gauges.Count - 1
            Dim gauge As GaugeBase = Gauges.Item(index)
            If gauge._isSelected Then
                gauge._isSelected = False
                RaiseEvent GaugeDeselected(gauge)
                ' Changing the loop variable has no effect on the loop, because the function
                ' returns before the next iteration.
                index += direction
                If index < 0 Then
                    index += Gauges.Count
                ElseIf index >= Gauges.Count Then
                    index -= Gauges.Count
                End If

                gauge = Gauges.Item(index)
                gauge._isSelected = True
                Refresh()

                RaiseEvent GaugeSelected(gauge)
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Moves only the first selected gauge, by the pixel step given, and returns True so the key
    ''' counts as handled.
    ''' </summary>
    Private Function MoveSelectedGauge(ByVal x As Integer, ByVal y As Integer) As Boolean
        For Each gauge As GaugeBase In Gauges
            If gauge._isSelected Then
                gauge.Translate(x, y)
                Refresh()
                RaiseEvent GaugeMoved(gauge)
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Removes only the first selected gauge. Both events are raised before RemoveAt, so handlers
    ''' still find the gauge in Gauges. The context menu also calls this as a click handler and
    ''' discards the result.
    ''' </summary>
    Public Function DeleteSelected() As Boolean
        For index As Integer = 0 To Gauges.Count - 1
            If Gauges.Item(index)._isSelected Then
                RaiseEvent GaugeDeselected(Gauges.Item(index))
                RaiseEvent GaugeRemoved(Gauges.Item(index))
                Gauges.RemoveAt(index)
                ' The removed gauge can no longer carry a flag, so the remaining gauges and the
                ' canvas are flagged to keep the deletion visible to HasPendingChanges.
                SetAllModified(True)
                Invalidate()
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Duplicates every selected gauge by round-tripping it through ToLogLine and GaugeFactory.
    ''' Each copy sits 10 px right and down under a fresh name. The loop bound is fixed when the
    ''' loop starts, so appended copies are not visited and duplicated again.
    ''' </summary>
    Public Sub DuplicateSelected()
        For index As Integer = 0 To Gauges.Count - 1
            Dim gauge As GaugeBase = Gauges.Item(index)
            If gauge._isSelected Then
                Dim copy As GaugeBase = GaugeFactory.Create(gauge.ToLogLine().Split(","c))
                copy.Translate(10, 10)
                copy.GaugeName = GenerateGaugeName(copy.GaugeName)
                copy.SetRedrawNeeded(True)
                Gauges.Add(copy)
                Invalidate()
                RaiseEvent GaugeAdded(copy)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Splits the name into a prefix and a trailing number, then counts upward until no gauge
    ''' carries the result. Examples: "Arc7" gives "Arc8" or higher; "Arc" counts as number 1 and
    ''' gives "Arc2"; "12" gives "13"; an empty name gives "1". The result always differs from every
    ''' current gauge name.
    ''' </summary>
    Private Function GenerateGaugeName(ByVal baseName As String) As String
        Dim intendedName As String = Nothing
        Dim prefix As String
        Dim number As Integer
        If String.IsNullOrEmpty(baseName) Then
            prefix = String.Empty
            number = 0
        ElseIf Integer.TryParse(baseName, number) Then
            prefix = String.Empty
        Else
            Dim i As Integer = baseName.Length - 1
            Do While Char.IsNumber(baseName(i))
                i -= 1
            Loop
            If i = baseName.Length - 1 Then
                prefix = baseName
                number = 1
            Else
                prefix = baseName.Substring(0, i + 1)
                number = CInt(baseName.Substring(i + 1))
            End If
        End If
        Do
            number += 1
            intendedName = prefix & number.ToString
        Loop Until (From element In Gauges Where element.GaugeName = intendedName Select element).FirstOrDefault Is Nothing
        Return intendedName
    End Function
    ' shift Gauge to back by one in the draw order 
    Private Sub MoveGaugeToBack()
        ' Moves the first selected gauge that overlaps something below it to just behind the
        ' lowest-indexed overlapping gauge; the gauges in between shift up by one. Example: in
        ' [A,B,C,D] with D selected and overlapping B and C, the scan finds B first, and two swaps
        ' give [A,D,B,C]. A gauge that overlaps nothing below it stays put.
        For index As Integer = 0 To Gauges.Count - 1
            Dim current As GaugeBase = Gauges.Item(index)
            If current._isSelected Then

                Dim currentRect As New Rectangle(current._originX, current._originY, current._width, current._height)
                Dim otherRect As Rectangle

                For i As Integer = 0 To index - 1 'no need to inspect the reset of the list - only those underneath
                    Dim other As GaugeBase = Gauges.Item(i)
                    otherRect = New Rectangle(other._originX, other._originY, other._width, other._height)
                    If currentRect.IntersectsWith(otherRect) Then
                        For k As Integer = index To i + 1 Step -1
                            GaugeListUtilities.SwapItems(Gauges, k, k - 1)
                        Next
                        Invalidate()
                        Return
                    End If
                Next
            End If
        Next
    End Sub
    ' shift current control to the front by one in draw order 
    Private Sub MoveGaugeToFront()
        ' Mirror of MoveGaugeToBack, except the scan starts at the top, so the selected gauge
        ' jumps just in front of the highest-indexed overlapping gauge. Example: in [A,B,C,D] with
        ' A selected and overlapping C and D, the scan finds D first, and three swaps give
        ' [B,C,D,A].
        For index As Integer = 0 To Gauges.Count - 1
            Dim current As GaugeBase = Gauges.Item(index)
            If current._isSelected Then

                Dim currentRect As New Rectangle(current._originX, current._originY, current._width, current._height)
                Dim otherRect As Rectangle

                For i As Integer = Gauges.Count - 1 To index + 1 Step -1
                    Dim other As GaugeBase = Gauges.Item(i)
                    otherRect = New Rectangle(other._originX, other._originY, other._width, other._height)
                    If currentRect.IntersectsWith(otherRect) Then
                        For k As Integer = index To i - 1
                            GaugeListUtilities.SwapItems(Gauges, k, k + 1)
                        Next
                        Invalidate()
                        Return
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' The first call takes the text layout from the gauge with _isSelected, and stays Nothing if
    ''' there is none. The next call clears it.
    ''' </summary>
    Public Sub ToggleLinkSource()
        ' While a layout is held, OnMouseUp applies it on each release and OnMouseMove shows the
        ' cross cursor.
        If _copiedLayout Is Nothing Then
            For Each gauge As GaugeBase In Gauges
                If gauge._isSelected Then
                    _copiedLayout = gauge.GetTextLayout()
                    Exit For
                End If
            Next
        Else
            _copiedLayout = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the canvas flag or any gauge's redraw flag is set. A deletion, which only
    ''' sets the canvas flag, and a single edited gauge both count.
    ''' </summary>
    Friend Function HasPendingChanges() As Boolean
        If _allModified Then Return True
        For Each gauge As GaugeBase In Gauges
            If gauge.IsRedrawNeeded() Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Sets the canvas flag and every gauge's flag to the same value. With no gauges, only the
    ''' canvas flag records the state.
    ''' </summary>
    Friend Sub SetAllModified(ByVal modified As Boolean)
        _allModified = modified
        For Each gauge As GaugeBase In Gauges
            gauge.SetRedrawNeeded(modified)
        Next
    End Sub
    ''' <summary>
    ''' The base control is disposed first. The background bitmap is released only on an explicit
    ''' dispose, not from a finalizer.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        If disposing AndAlso _background IsNot Nothing Then
            _background.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Registration helpers for the Shared events. A handler added here fires for every canvas
    ''' instance.
    ''' </summary>
    Friend Shared Sub AddHoverEntered(ByVal handler As HoverEnteredHandler)
        AddHandler HoverEntered, handler
    End Sub
    Friend Shared Sub AddHoverLeft(ByVal handler As HoverLeftHandler)
        AddHandler HoverLeft, handler
    End Sub
    Friend Shared Sub AddGaugeSelected(ByVal handler As SelectedHandler)
        AddHandler GaugeSelected, handler
    End Sub
    Friend Shared Sub AddGaugeDeselected(ByVal handler As DeselectedHandler)
        AddHandler GaugeDeselected, handler
    End Sub
    Friend Shared Sub AddGaugeMoved(ByVal handler As MovedHandler)
        AddHandler GaugeMoved, handler
    End Sub
    Friend Shared Sub AddGaugeAdded(ByVal handler As AddedHandler)
        AddHandler GaugeAdded, handler
    End Sub
    Friend Shared Sub AddGaugeRemoved(ByVal handler As RemovedHandler)
        AddHandler GaugeRemoved, handler
    End Sub

    ''' <summary>
    ''' All handlers take just the affected gauge.
    ''' </summary>
    Friend Delegate Sub SelectedHandler(ByVal gauge As GaugeBase)
    Friend Delegate Sub RemovedHandler(ByVal gauge As GaugeBase)
    Friend Delegate Sub AddedHandler(ByVal gauge As GaugeBase)
    Friend Delegate Sub DeselectedHandler(ByVal gauge As GaugeBase)
    Friend Delegate Sub HoverLeftHandler(ByVal gauge As GaugeBase)
    Friend Delegate Sub MovedHandler(ByVal gauge As GaugeBase)
    Friend Delegate Sub HoverEnteredHandler(ByVal gauge As GaugeBase)
End Class

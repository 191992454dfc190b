Imports System.Reflection

''' <summary>
''' What the tests share: a templates folder of their own, template files written from the
''' program's own default gauge lines, and calls into the members a user reaches through the
''' window (mouse, keys, private handlers).
''' </summary>
Friend Module TestSupport

    Friend Const Header As String = "template header"

    ''' <summary>A fresh, empty templates folder in a folder of its own, set as the program's.</summary>
    Friend Function NewTemplatesFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "gauges")
        Directory.CreateDirectory(folder)
        Program.TemplateFolder = folder
        Return folder
    End Function

    ''' <summary>
    ''' Default line n of the canvas menu's Add items: 1 push button, 2 needle, 3 arc, 4 labelled,
    ''' 5 button, 6 slider, 7 bar, 8 trigger.
    ''' </summary>
    Friend Function DefaultLine(ByVal n As Integer) As String
        Dim lines() As String = {GaugeResources.GetReact2PCGaugeDefault(), GaugeResources.GetLineGaugeDefault(), GaugeResources.GetArcGaugeDefault(),
            GaugeResources.GetLabelGaugeDefault(), GaugeResources.GetSAE2GaugeDefault(), GaugeResources.GetRelayGaugeDefault(),
            GaugeResources.GetImageCapacityGaugeDefault(), GaugeResources.GetStaticImageDefault()}
        Return lines(n - 1)
    End Function

    Friend Function DefaultFields(ByVal n As Integer) As String()
        Return DefaultLine(n).Split(","c)
    End Function

    ''' <summary>A default line with some of its fields replaced: index, value, index, value...</summary>
    Friend Function LineWith(ByVal n As Integer, ByVal ParamArray changes() As Object) As String
        Dim fields() As String = DefaultFields(n)
        For i As Integer = 0 To changes.Length - 1 Step 2
            fields(CInt(changes(i))) = CStr(changes(i + 1))
        Next
        Return String.Join(",", fields)
    End Function

    Friend Function Build(ByVal line As String) As GaugeBase
        Return GaugeFactory.Create(line.Split(","c))
    End Function

    ''' <summary>Writes name.eptz into the templates folder: the header line, then the lines.</summary>
    Friend Function WriteTemplate(ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim file As String = Path.Combine(Program.TemplateFolder, name & ".eptz")
        System.IO.File.WriteAllLines(file, New String() {Header}.Concat(lines).ToArray())
        Return file
    End Function

    Friend Function OpenCanvas(ByVal ParamArray lines() As String) As GaugeCanvas
        NewTemplatesFolder()
        Return New GaugeCanvas(WriteTemplate("t", lines))
    End Function

    Friend Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim method As MethodInfo = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Return method.Invoke(target, args)
    End Function

    Friend Sub MouseDown(ByVal canvas As GaugeCanvas, ByVal x As Integer, ByVal y As Integer)
        CallPrivate(canvas, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    Friend Sub MouseMove(ByVal canvas As GaugeCanvas, ByVal x As Integer, ByVal y As Integer)
        CallPrivate(canvas, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
    End Sub

    Friend Sub MouseUp(ByVal canvas As GaugeCanvas, ByVal x As Integer, ByVal y As Integer)
        CallPrivate(canvas, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    Friend Sub Drag(ByVal canvas As GaugeCanvas, ByVal x As Integer, ByVal y As Integer, ByVal dx As Integer, ByVal dy As Integer)
        MouseDown(canvas, x, y)
        MouseMove(canvas, x + dx, y + dy)
        MouseUp(canvas, x + dx, y + dy)
    End Sub

    Friend Function PressKey(ByVal canvas As GaugeCanvas, ByVal key As Keys) As Boolean
        Dim msg As Message = Message.Create(canvas.Handle, &H100, IntPtr.Zero, IntPtr.Zero)
        Return CBool(CallPrivate(canvas, "ProcessCmdKey", msg, key))
    End Function

    ''' <summary>Clicks an item of the canvas menu by its position; Add's items are 100 + n.</summary>
    Friend Sub ClickMenu(ByVal canvas As GaugeCanvas, ByVal index As Integer)
        If index >= 100 Then
            CType(canvas.ContextMenuStrip.Items(8), ToolStripMenuItem).DropDownItems(index - 100).PerformClick()
        Else
            canvas.ContextMenuStrip.Items(index).PerformClick()
        End If
    End Sub

    ''' <summary>Draws one gauge onto a black 480x272 surface, as the canvas paints it.</summary>
    Friend Function Draw(ByVal gauge As GaugeBase) As Bitmap
        Dim surface As New Bitmap(480, 272)
        Using g As Graphics = Graphics.FromImage(surface)
            g.Clear(Color.Black)
            gauge.DrawGauge(g)
        End Using
        Return surface
    End Function

    Friend Function Lit(ByVal surface As Bitmap, ByVal x As Integer, ByVal y As Integer) As Boolean
        Dim c As Color = surface.GetPixel(x, y)
        Return CInt(c.R) + CInt(c.G) + CInt(c.B) > 0
    End Function

    Friend Function LitCount(ByVal surface As Bitmap, ByVal area As Rectangle) As Integer
        Dim count As Integer = 0
        For x As Integer = area.Left To area.Right - 1
            For y As Integer = area.Top To area.Bottom - 1
                If Lit(surface, x, y) Then count += 1
            Next
        Next
        Return count
    End Function

    ''' <summary>A picture file in the templates folder, filled with one colour.</summary>
    Friend Sub WritePicture(ByVal name As String, ByVal width As Integer, ByVal height As Integer, ByVal fill As Color)
        Using picture As New Bitmap(width, height)
            Using g As Graphics = Graphics.FromImage(picture)
                g.Clear(fill)
            End Using
            picture.Save(Path.Combine(Program.TemplateFolder, name), Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>
    ''' Runs choose while a timer finds the open file dialog, types fileName when one is given,
    ''' and presses the button captioned press. It waits a second first: Mono's dialog makes its
    ''' picture thumbnails on a thread of its own and can lock up when it closes before that ends.
    ''' </summary>
    Friend Function Answer(Of T)(ByVal press As String, ByVal fileName As String, ByVal choose As Func(Of T)) As T
        Dim ticks As Integer = 0
        Using clicker As New Timer()
            clicker.Interval = 200
            AddHandler clicker.Tick, Sub()
                                         For Each dialog As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                             Dim controls() As Control = AllControls(dialog).ToArray()
                                             Dim button As Button = controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = press)
                                             If button Is Nothing OrElse Not dialog.Visible Then Continue For
                                             ticks += 1
                                             If ticks < 5 Then Continue For
                                             clicker.Stop()
                                             If fileName IsNot Nothing Then
                                                 controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                                             End If
                                             button.PerformClick()
                                         Next
                                     End Sub
            clicker.Start()
            Return choose()
        End Using
    End Function

    Friend Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) New Control() {c}.Concat(AllControls(c)))
    End Function

End Module

' Defines an arc gauge that fills the band between an inner and an outer radius with a bitmap or a
' pen's brush, the abstract base its gauges derive from, and a list-swap helper. An ImageArcGauge
' is built from one delimited gauge-file row, checked in its private constructor, and written back
' by ToLogLine in the same field order. GaugeName, SetNotes and property setters flag a redraw
' through GaugeBase. DrawGauge scales _currentValue by the unit chosen from the log reference and
' turns its place between the start and end values into a sweep angle. ElementPropertyConverter
' orders the gauge's properties in the property grid.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

#Region " Image Arc Gauge "

''' <summary>Represents an arc gauge that is filled with an image or a colour</summary>
<TypeConverter(GetType(ElementPropertyConverter))> _
Friend NotInheritable Class ImageArcGauge : Inherits PointerGauge

#Region " Variables "

    ''' <summary>
    ''' Inner edge of the filled band, in the same units as _radius; the shape drawn is the ring
    ''' segment between this and _radius.
    ''' </summary>
    Private _innerRadius As Single
    ''' <summary>
    ''' Name relative to TemplateFolder, kept even when no file is found there.
    ''' </summary>
    Private _imageFile As String
    ''' <summary>
    ''' Bitmap loaded from _imageFile and owned by this gauge; when it is Nothing, DrawGauge fills
    ''' with the pen's brush and ToLogLine saves the pen.
    ''' </summary>
    Private _image As Bitmap

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Checks each range in turn and throws on the first one broken, so a bad row stops loading
    ''' instead of giving a partly filled gauge. The inner radius may not exceed the radius, the
    ''' start angle must be above -360 and at most 360, and the sweep must lie from 0 to 360. The
    ''' start value must be strictly below the end value, which keeps DrawGauge's divisor non-zero.
    ''' </summary>
    Private Sub New(ByVal name As String, ByVal logRef As String, ByVal x As Integer, ByVal y As Integer, ByVal radius As Single, ByVal radiusInner As Single, ByVal degreesStart As Integer, ByVal degreesRotate As Integer, ByVal valueStart As Double, ByVal valueEnd As Double, ByVal clipRectangle As Rectangle, ByVal clipEnabled As Boolean, ByVal capImageFile As String, ByVal imagePath As String, ByVal anticlockwise As Boolean, ByVal notes As String)

        Me.GaugeName = name
        ' Also sets the value unit that DrawGauge uses to scale the current value.
        Me.SetLogReference(logRef)
        Me.SetNotes(notes)
        Me._centerX = x
        Me._centerY = y
        Me._radius = radius
        ' A lowercased imagePath ending with one of four resolved suffixes is taken as an image
        ' file name, and the pen is then parsed from an empty string. Any other text is parsed as
        ' the pen, and no image is loaded.
        If imagePath.ToLower().EndsWith(StringResolver.Resolve(-858191494)) OrElse _
           imagePath.ToLower().EndsWith(StringResolver.Resolve(-858191539)) OrElse _
           imagePath.ToLower().EndsWith(StringResolver.Resolve(-858191536)) OrElse _
           imagePath.ToLower().EndsWith(StringResolver.Resolve(-858191525)) Then
            Me.ImageFile = imagePath
            Me._pen = ParseHelpers.ParsePen(String.Empty)
        Else
            Me._pen = ParseHelpers.ParsePen(imagePath)
        End If
        If radiusInner > Me._radius Then
            Throw New Exception(StringResolver.Resolve(-858191442))
        End If
        Me._innerRadius = radiusInner
        If degreesStart <= -360 Or degreesStart > 360 Then
            Throw New Exception(StringResolver.Resolve(-858191471))
        End If
        Me._startDegrees = degreesStart
        If degreesRotate < 0 Or degreesRotate > 360 Then
            Throw New Exception(StringResolver.Resolve(-858191423))
        End If
        Me._rotateDegrees = degreesRotate
        If valueStart >= valueEnd Then
            Throw New Exception(StringResolver.Resolve(-858191331))
        End If
        Me._valueStart = valueStart
        Me._valueEnd = valueEnd
        Me.CapImage = capImageFile
        Me._clipRectangle = clipRectangle
        Me._clipEnabled = clipEnabled
        Me._anticlockwise = anticlockwise
        ' Bounding box of the outer circle, rounded by CInt. For example, x = 100, y = 80 and
        ' radius 40 give origin (60, 40) and an 80 by 80 box; DrawGauge anchors the image brush at
        ' this origin.
        Me._originX = CInt(x - radius)
        Me._originY = CInt(y - radius)
        Me._width = CInt(2.0F * radius)
        Me._height = Me._width
        ' GaugeName and SetNotes above flag a redraw, so the flag is cleared last to leave
        ' a new gauge unflagged.
        Me.SetRedrawNeeded(False)

    End Sub

    ''' <summary>
    ''' Reads the 23 fields in the order ToLogLine writes them. Field 17 is the image file name or
    ''' the pen, told apart by the constructor above; 19, 20 and 22 are empty.
    ''' </summary>
    Public Sub New(ByVal rowstring() As String)
        ' Field 0, the type name, is skipped. CSng and CDbl parse with the current culture, as
        ' ToString writes in ToLogLine, and a row with fewer than 22 fields throws before the
        ' constructor runs.
        Me.New(rowstring(1), rowstring(2), ParseHelpers.ParseInteger(rowstring(3)), ParseHelpers.ParseInteger(rowstring(4)), _
               CSng(rowstring(5)), CSng(rowstring(6)), ParseHelpers.ParseInteger(rowstring(7)), ParseHelpers.ParseInteger(rowstring(8)), _
               CDbl(rowstring(9)), CDbl(rowstring(10)), _
               New Rectangle(ParseHelpers.ParseInteger(rowstring(13)), ParseHelpers.ParseInteger(rowstring(14)), ParseHelpers.ParseInteger(rowstring(15)), ParseHelpers.ParseInteger(rowstring(16))), _
               ParseHelpers.IsAffirmative(rowstring(12)), rowstring(11), rowstring(17), ParseHelpers.IsAffirmative(rowstring(18)), _
               ParseHelpers.DecodeNewlines(rowstring(21)))
    End Sub

#End Region

#Region " Properties "

    Public Overrides ReadOnly Property GaugeTypeName() As String
        Get
            ' Written as field 0 of each gauge-file row to mark the row as this gauge type.
            Return StringResolver.Resolve(-858191517)
        End Get
    End Property

    <Description("Inner Radius of the gauge"), _
     DisplayName("Inner Radius")> _
    Public Property InnerRadius() As Single
        Get
            Return _innerRadius
        End Get
        Set(ByVal value As Single)
            ' A redraw is flagged only on a real change.
            If _innerRadius <> value Then
                _innerRadius = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category(""), _
     Editor(GetType(ParseHelpers.OpenFilteredFileName), GetType(UITypeEditor)), _
     Description("Browse and select the image file.")> _
    Public Property ImageFile() As String
        Get
            Return _imageFile
        End Get
        Set(ByVal value As String)
            ' Unlike InnerRadius, every assignment reloads the bitmap and flags a redraw, even
            ' when the name is unchanged.
            _imageFile = value
            ' The previous bitmap is released before it is replaced, so its file and memory are
            ' not held; the null-conditional call covers the first assignment.
            _image?.Dispose()
            ' A missing file leaves _image as Nothing rather than throwing.
            If System.IO.File.Exists(TemplateFolder & "\" & _imageFile) Then
                _image = New Bitmap(System.IO.Path.Combine(TemplateFolder, _imageFile))
            Else
                _image = Nothing
            End If
            SetRedrawNeeded(True)
        End Set
    End Property

#End Region

#Region " Serializing "

    ''' <summary>Returns the string that represents this gauge in a gauge file.</summary>
    ''' <returns>System.String</returns>
    Friend Overrides Function ToLogLine() As String
        ' An upper bound of 22 gives 23 slots, numbered as the row constructor reads them; slot 22
        ' is never assigned, and String.Join writes it as empty.
        Dim parts As String() = New String(22) {}
        parts(0) = GaugeTypeName
        parts(1) = GaugeName
        parts(2) = LogReference
        parts(3) = Location.X.ToString()
        parts(4) = Location.Y.ToString()
        parts(5) = GaugeSize.ToString()
        parts(6) = InnerRadius.ToString()
        parts(7) = GaugeDegreesStart.ToString()
        parts(8) = GaugeDegreesRotate.ToString()
        parts(9) = GaugeValueStart.ToString()
        parts(10) = GaugeValueEnd.ToString()
        parts(11) = CapImage
        parts(12) = ClipRegionEnabled
        parts(13) = ClipRegionRectangle.X.ToString()
        parts(14) = ClipRegionRectangle.Y.ToString()
        parts(15) = ClipRegionRectangle.Width.ToString()
        parts(16) = ClipRegionRectangle.Height.ToString()
        ' With no bitmap loaded, field 17 gets the pen's red, green and blue components and width,
        ' joined by a resolved separator. A file name whose file was not found is therefore saved
        ' as the pen.
        If _image Is Nothing Then
            parts(17) = _pen.Color.R.ToString() & StringResolver.Resolve(-858191284) & _
                        _pen.Color.G.ToString() & StringResolver.Resolve(-858191284) & _
                        _pen.Color.B.ToString() & StringResolver.Resolve(-858191284) & _
                        _pen.Width.ToString()
        Else
            parts(17) = _imageFile
        End If
        parts(18) = IsAnticlockWise
        parts(19) = String.Empty
        parts(20) = String.Empty
        parts(21) = ParseHelpers.EncodeNewlines(GetNotes())
        ' The row constructor expects the fields back in these same positions.
        Return String.Join(StringResolver.Resolve(-858190943), parts)
    End Function

#End Region

#Region " Drawing "

    Friend Overrides Sub DrawGauge(ByRef g As Graphics)
        Dim fraction, value As Double
        ' Milli references are logged a thousand times larger, so a _currentValue of 5000 draws as
        ' 5. All other units, Kilo and Mega included, are used unscaled here.
        Dim unit As ParseHelpers.ValueUnit = _valueUnit
        If unit = ParseHelpers.ValueUnit.Milli Then
            value = _currentValue * 0.001
        Else
            value = _currentValue
        End If
        ' Values outside the range are capped so the sweep stays within 0 and _rotateDegrees.
        If value > _valueEnd Then
            value = _valueEnd
        End If
        If value < _valueStart Then
            value = _valueStart
        End If
        ' For example, a range of 0 to 200 and a value of 50 give 0.25; with _rotateDegrees at
        ' 270, the arc sweeps 67.5 degrees.
        fraction = (value - _valueStart) / (_valueEnd - _valueStart)
        If _anticlockwise Then
            ' Anticlockwise inverts the fill, so 0.25 becomes 0.75: the band is full at the start
            ' value and shrinks as the value rises.
            fraction = 1.0 - fraction
        End If
        Dim arcRect As Rectangle
        If _image IsNot Nothing Then
            ' Clamp stops the bitmap from tiling past its edges. The translation puts its top-left
            ' corner at the gauge origin, so the image stays fixed while the arc uncovers more of
            ' it.
            Using imageBrush As New TextureBrush(_image, WrapMode.Clamp)
                imageBrush.TranslateTransform(CSng(_originX), CSng(_originY))
                Using path As New GraphicsPath()
                    path.StartFigure()
                    ' GDI+ measures angles clockwise from 3 o'clock, so subtracting 90 makes
                    ' _startDegrees count from 12 o'clock.
                    arcRect = New Rectangle(CInt(_centerX - _radius), CInt(_centerY - _radius), CInt(2.0F * _radius), CInt(2.0F * _radius))
                    path.AddArc(arcRect, CSng(_startDegrees - 90), CSng(fraction * _rotateDegrees))
                    ' Reversing the outer arc makes it end at the start angle, so the inner arc
                    ' added next runs from start to end. CloseFigure then joins the ends,
                    ' outlining the ring segment between the two radii.
                    path.Reverse()
                    arcRect = New Rectangle(CInt(_centerX - _innerRadius), CInt(_centerY - _innerRadius), CInt(2.0F * _innerRadius), CInt(2.0F * _innerRadius))
                    path.AddArc(arcRect, CSng(_startDegrees - 90), CSng(fraction * _rotateDegrees))
                    path.CloseFigure()
                    g.FillPath(imageBrush, path)
                End Using
            End Using
        Else
            ' Same ring-segment path as above, filled with the pen's brush.
            Using path As New GraphicsPath()
                path.StartFigure()
                arcRect = New Rectangle(CInt(_centerX - _radius), CInt(_centerY - _radius), CInt(2.0F * _radius), CInt(2.0F * _radius))
                path.AddArc(arcRect, CSng(_startDegrees - 90), CSng(fraction * _rotateDegrees))
                path.Reverse()
                arcRect = New Rectangle(CInt(_centerX - _innerRadius), CInt(_centerY - _innerRadius), CInt(2.0F * _innerRadius), CInt(2.0F * _innerRadius))
                path.AddArc(arcRect, CSng(_startDegrees - 90), CSng(fraction * _rotateDegrees))
                path.CloseFigure()
                g.FillPath(_pen.Brush, path)
            End Using
        End If
        If _capImage IsNot Nothing Then
            Dim attributes As New ImageAttributes()
            ' Pure red pixels of the cap image are drawn transparent.
            attributes.SetColorKey(Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0))
            ' Centres the cap on the gauge centre at its natural size.
            Dim capRect As New Rectangle(CInt(_centerX - _capImage.Width / 2), CInt(_centerY - _capImage.Height / 2), _capImage.Width, _capImage.Height)
            g.DrawImage(_capImage, capRect, 0, 0, _capImage.Width, _capImage.Height, GraphicsUnit.Pixel, attributes)
            attributes.Dispose()
        End If
    End Sub

#End Region

End Class

#End Region

#Region " Gauge List Utilities "

Friend Module GaugeListUtilities

    ''' <summary>
    ''' Swaps two entries in place. Equal indices leave the list unchanged, and an index outside the
    ''' list throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub SwapItems(ByRef gauges As List(Of GaugeBase), ByVal x As Integer, ByVal y As Integer)

        Dim tmp As GaugeBase = gauges(x)
        gauges(x) = gauges(y)
        gauges(y) = tmp

    End Sub

End Module

#End Region

#Region " Base Class Gauge "

''' <summary>Represents some base properties which each Gauge has</summary>
Friend MustInherit Class GaugeBase

#Region " Variables "

    Protected _gaugeName As String
    Private _notes As String
    Private _logReference As String
    ''' <summary>
    ''' Raw value as logged; ImageArcGauge.DrawGauge scales it by _valueUnit before use.
    ''' </summary>
    Friend _currentValue As Double
    Friend _peakValue As Double
    ''' <summary>
    ''' Bounding box in pixels, changed by Translate and Offset; ImageArcGauge sets it from its
    ''' centre and radius.
    ''' </summary>
    Friend _width As Integer
    Friend _height As Integer
    Friend _originY As Integer
    Friend _originX As Integer
    Friend _hitZone As ParseHelpers.HitZone
    ''' <summary>
    ''' Set only through SetLogReference.
    ''' </summary>
    Friend _valueUnit As ParseHelpers.ValueUnit
    Friend _isPressed As Boolean
    Friend _isHovered As Boolean
    Friend _isSelected As Boolean
    Friend _lastMouseX As Integer
    Friend _lastMouseY As Integer
    Friend _aspectRatio As Double
    ''' <summary>
    ''' Set by GaugeName, SetNotes and subclass setters, and read through IsRedrawNeeded.
    ''' </summary>
    Private _redrawNeeded As Boolean

#End Region

#Region " Abstract members "

    Friend MustOverride Function ToLogLine() As String

    <[ReadOnly](True), _
     Browsable(False), _
     Description("Gauge Type Name."), _
     DisplayName("Gauge Type Name.")> _
    Public MustOverride ReadOnly Property GaugeTypeName() As String

    Friend MustOverride Sub DrawGauge(ByRef g As Graphics)

#End Region

#Region " Constructor "

    Protected Sub New()
    End Sub

#End Region

#Region " Properties, GUI "

    <DisplayName("Gauge Name"), _
     Description("Name of the gauge.")> _
    Public Property GaugeName() As String
        Get
            Return _gaugeName
        End Get
        Set(ByVal value As String)
            ' Flags a redraw on every assignment, even of the same name, unlike SetNotes.
            _gaugeName = value
            SetRedrawNeeded(True)
        End Set
    End Property

    Public Function GetNotes() As String
        Return _notes
    End Function

    Public Sub SetNotes(ByVal value As String)
        If _notes <> value Then
            _notes = value
            SetRedrawNeeded(True)
        End If
    End Sub

    ''' <summary>
    ''' Default value range of 0 to 255; a subclass with another range overrides both functions.
    ''' </summary>
    Public Overridable Function GetMinimumValue() As Double
        Return 0.0
    End Function

    Public Overridable Function GetMaximumValue() As Double
        Return 255.0
    End Function

    Friend Function IsRedrawNeeded() As Boolean
        Return _redrawNeeded
    End Function

    Friend Sub SetRedrawNeeded(ByVal value As Boolean)
        _redrawNeeded = value
    End Sub

    Friend Function GetLogReference() As String
        Return _logReference
    End Function

    ''' <summary>
    ''' The value unit is derived from the log reference, and any name not listed gives None. The
    ''' name is stored in every case.
    ''' </summary>
    Friend Sub SetLogReference(ByVal value As String)
        ' Five resolved names share Milli, and one name each selects Kilo or Mega.
        Select Case value
            Case StringResolver.Resolve(-858190200), StringResolver.Resolve(-858190190), StringResolver.Resolve(-858190111), StringResolver.Resolve(-858190093), StringResolver.Resolve(-858190144)
                _valueUnit = ParseHelpers.ValueUnit.Milli
            Case StringResolver.Resolve(-858190123)
                _valueUnit = ParseHelpers.ValueUnit.Kilo
            Case StringResolver.Resolve(-858190119)
                _valueUnit = ParseHelpers.ValueUnit.Mega
            Case Else
                _valueUnit = ParseHelpers.ValueUnit.None
        End Select
        _logReference = value
    End Sub

    ''' <summary>
    ''' Moves the origin only, so width and height stay the same.
    ''' </summary>
    Friend Overridable Sub Translate(ByVal dx As Integer, ByVal dy As Integer)
        _originX += dx
        _originY += dy
    End Sub

    ''' <summary>
    ''' dWidth changes _width and dHeight changes _height, so the two can differ after
    ''' this call.
    ''' </summary>
    Friend Overridable Sub Offset(ByVal dx As Integer, ByVal dy As Integer, ByVal dWidth As Integer, ByVal dHeight As Integer)
        _originX += dx
        _originY += dy
        _width += dWidth
        _height += dHeight
    End Sub

    ''' <summary>
    ''' Default for gauges without text: this returns Nothing, and SetTextLayout has no effect.
    ''' </summary>
    Friend Overridable Function GetTextLayout() As ParseHelpers.TextLayoutOptions
        Return Nothing
    End Function

    Friend Overridable Sub SetTextLayout(ByVal value As ParseHelpers.TextLayoutOptions)
    End Sub

#End Region

#Region " Drawing helpers "

    ''' <summary>
    ''' Creates a new font, brush and format on each call and disposes each after DrawString, so
    ''' nothing is held between calls. fontHeight is in pixels, not points.
    ''' </summary>
    Protected Shared Sub DrawText(ByRef g As Graphics, ByRef text As String, ByRef layout As RectangleF, ByVal fontHeight As Integer, ByVal textColor As Color, ByVal style As Integer, ByVal alignment As StringAlignment)
        Using format As New StringFormat()
            format.Alignment = alignment
            ' The resolved face, fontHeight pixels high, regular weight; released after drawing
            ' with the brush and the format.
            Using textFont As New Font(StringResolver.Resolve(-858190557), fontHeight, FontStyle.Regular, GraphicsUnit.Pixel), textBrush As New SolidBrush(textColor)
                g.DrawString(text, textFont, textBrush, layout, format)
            End Using
        End Using
    End Sub

#End Region

End Class

#End Region

' Builds a slider gauge from one 26-field log row by assigning each field through its property
' setter, so the setters' side effects apply while loading. The image setters load bitmaps and
' resize the gauge, and the offset setters convert offsets to absolute coordinates. _bounds
' mirrors the base origin and size and is the anchor from which label and peak offsets are
' measured; GaugeSize, GaugePosition, Translate and Offset update it. ToLogLine writes the same
' fields back, with label and peak as offsets. DrawGauge paints the track, slides the icon along
' it by linear interpolation in the chosen direction, then draws the label and the peak readout.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Slider gauge: a track image with an icon that moves along it in proportion to the current value,
''' plus an optional label and peak readout. Label and peak positions are stored in absolute
''' coordinates but edited as offsets from _bounds.
''' </summary>
<TypeConverter(GetType(BarGaugeConverter))> _
Friend NotInheritable Class SliderGauge
    Inherits GaugeBase

#Region "Properties"
    ''' <summary>
    ''' Float copy of the gauge's position and size. Its X and Y are the anchor that LabelPosition
    ''' and PeakOffset measure from.
    ''' </summary>
    Private _bounds As RectangleF
    Private _labelName As String
    ''' <summary>
    ''' Absolute label position. Only X and Y are set in this class, so Width and Height stay 0 when
    ''' it is passed to DrawText.
    ''' </summary>
    Private _labelPosition As RectangleF
    ''' <summary>
    ''' ShowPeakOptions writes both Mode and Enabled. DrawGauge checks Enabled, and the getter
    ''' reports Mode.
    ''' </summary>
    Private _peak As ParseHelpers.ParsedSetting
    ''' <summary>
    ''' Absolute peak readout position, stored the same way as _labelPosition.
    ''' </summary>
    Private _peakRect As RectangleF
    Private _peakValueFontSize As Integer
    ''' <summary>
    ''' Applies only to the peak readout; the label is always drawn with Near.
    ''' </summary>
    Private _peakValueAlignment As StringAlignment
    Private _labelFontColor As Color
    Private _peakValueFontColor As Color
    Private _labelFontSize As Integer
    Private _showLabel As Boolean

    ''' <summary>
    ''' Integer range of the slider. DrawGauge maps _currentValue between these two values onto the
    ''' icon's travel.
    ''' </summary>
    Private _minValue As Integer
    Private _maxValue As Integer
    Private _stepValue As Integer

    Private _sliderImage As String
    ''' <summary>
    ''' Nothing when the track file is missing, and DrawGauge then skips the track.
    ''' </summary>
    Private _sliderBitmap As Bitmap
    Private _sliderIconImage As String
    ''' <summary>
    ''' Nothing when the icon file is missing, and DrawGauge then skips the icon.
    ''' </summary>
    Private _sliderIconBitmap As Bitmap

    Private _direction As ParseHelpers.ArrowDirection
    Private _decimalPlaces As Integer

    ''' <summary>
    ''' Reads the 26 fields in the order ToLogLine writes them; field 25 is empty. The images come
    ''' before the size, so the saved size stands, and the position before the offsets.
    ''' </summary>
    Public Sub New(ByVal rowstring() As String)
        ' Field 0, the type name, is not read. Rows shorter than 25 fields throw at rowstring(24).
        GaugeName = rowstring(1)
        LogReference = rowstring(2)
        GaugePosition = New Point(ParseHelpers.ParseInteger(rowstring(3)), ParseHelpers.ParseInteger(rowstring(4)))
        SliderImage = rowstring(11)
        SliderIconImage = rowstring(12)
        ' GaugeSize also sets the width and height of _bounds, which SliderImage leaves alone.
        GaugeSize = New Size(ParseHelpers.ParseInteger(rowstring(5)), ParseHelpers.ParseInteger(rowstring(6)))
        MinValue = ParseHelpers.ParseInteger(rowstring(7))
        MaxValue = ParseHelpers.ParseInteger(rowstring(8))
        StepValue = ParseHelpers.ParseInteger(rowstring(9))
        Direction = rowstring(10)
        ShowLabel = rowstring(13)
        LabelName = rowstring(14)
        ' With position (100, 40) already set, a saved offset of (10, 5) stores the label at (110,
        ' 45).
        LabelPosition = New Point(ParseHelpers.ParseInteger(rowstring(15)), ParseHelpers.ParseInteger(rowstring(16)))
        LabelFontSize = ParseHelpers.ParseInteger(rowstring(17))
        ShowPeakOptions = rowstring(18)
        PeakOffset = New Point(ParseHelpers.ParseInteger(rowstring(19)), ParseHelpers.ParseInteger(rowstring(20)))
        PeakValueFontSize = ParseHelpers.ParseInteger(rowstring(21))
        ' Enum.Parse throws ArgumentException when the text names no StringAlignment member.
        PeakValueAlignment = [Enum].Parse(GetType(StringAlignment), rowstring(22))
        DecimalPlaces = ParseHelpers.ParseInteger(rowstring(23))
        SetNotes(ParseHelpers.DecodeNewlines(rowstring(24)))
        ' Nothing else sets the text colours, so the text is drawn white as TriggerGauge draws its
        ' value.
        _labelFontColor = Color.White
        _peakValueFontColor = Color.White
        ' Every setter above may have flagged a redraw. Clearing the flag last leaves a freshly
        ' loaded gauge unflagged.
        SetRedrawNeeded(False)
    End Sub

    Public Overrides ReadOnly Property GaugeTypeName As String
        Get
            Return "HTML5 Slider"
        End Get
    End Property

    <DisplayName("Log Reference")> _
    <Description("Is the LogReference field as per your data.xml")> _
    Public Property LogReference As String
        Get
            ' Stored in the base class log reference slot. The notes are a separate value,
            ' which is written as the last field of the log line.
            Return GetLogReference()
        End Get
        Set(ByVal Value As String)
            If GetLogReference() <> Value Then
                SetLogReference(Value)
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Size of the gauge")> _
    <DisplayName("Gauge Size")> _
    Public Property GaugeSize As Size
        Get
            ' The getter reads _width/_height, so the setter must keep those and
            ' _bounds in step.
            Return New Size(_width, _height)
        End Get
        Set(ByVal Value As Size)
            ' Translate and Offset use _bounds as the anchor for the label and peak
            ' offsets, so it must track the size and origin fields.
            _bounds.Width = Value.Width
            _bounds.Height = Value.Height
            _width = Value.Width
            _height = Value.Height

            ' There is no equality check here, so assigning the same size still flags a redraw.
            SetRedrawNeeded(True)
        End Set
    End Property

    <DisplayName("Gauge Location")> _
    <Description("Location of the gauge")> _
    Public Property GaugePosition As Point
        Get
            Return New Point(_originX, _originY)
        End Get
        Set(ByVal Value As Point)
            ' For example, with the label stored at X 110, moving from X 100 to 120 here changes
            ' its reported offset from 10 to -10. Translate and Offset are the paths that carry
            ' the label along.
            _bounds.X = Value.X
            _bounds.Y = Value.Y
            _originX = Value.X
            _originY = Value.Y

            SetRedrawNeeded(True)

        End Set
    End Property

    ''' <summary>
    ''' GetMinimumValue reports this value, and GetMaximumValue reports MaxValue.
    ''' </summary>
    Public Property MinValue As Integer
        Get
            Return _minValue
        End Get
        Set(ByVal Value As Integer)
            If _minValue <> Value Then
                _minValue = Value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    Public Property MaxValue As Integer
        Get
            Return _maxValue
        End Get
        Set(ByVal Value As Integer)
            If _maxValue <> Value Then
                _maxValue = Value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    Public Property StepValue As Integer
        Get
            Return _stepValue
        End Get
        Set(ByVal Value As Integer)
            If _stepValue <> Value Then
                _stepValue = Value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <TypeConverter(GetType(ParseHelpers.Direction))> _
    Public Property Direction As String
        Get
            ' Returns the enum member's name, which matches the four strings the setter accepts.
            Return _direction.ToString()
        End Get
        Set(ByVal Value As String)
            Dim newDirection As ParseHelpers.ArrowDirection

            ' Text matching none of the four cases leaves newDirection at the enum's default
            ' value, which is then compared and stored like any other.
            Select Case Value
                Case "Up"
                    newDirection = ParseHelpers.ArrowDirection.Up
                Case "Down"
                    newDirection = ParseHelpers.ArrowDirection.Down
                Case "Right"
                    newDirection = ParseHelpers.ArrowDirection.Right
                Case "Left"
                    newDirection = ParseHelpers.ArrowDirection.Left
            End Select

            If newDirection <> _direction Then
                _direction = newDirection
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Browse and select the image file.")> _
    <Editor(GetType(ParseHelpers.OpenFilteredFileName), GetType(UITypeEditor))> _
    <Category("")> _
    Public Property SliderImage As String
        Get
            Return _sliderImage
        End Get
        Set(ByVal Value As String)
            If Value <> _sliderImage Then
                _sliderImage = Value

                ' Images are resolved relative to Program.TemplateFolder. A loaded track image sets
                ' the gauge size to its own pixel size. A missing file falls back to 100 x 50 with
                ' nothing drawn.
                _sliderBitmap?.Dispose()
                ' _bounds is not resized here; GaugeSize and Offset are what bring its width and
                ' height back in step.
                If File.Exists(Program.TemplateFolder & "\" & _sliderImage) Then
                    _sliderBitmap = New Bitmap(Path.Combine(Program.TemplateFolder, _sliderImage))
                    _width = _sliderBitmap.Width
                    _height = _sliderBitmap.Height
                Else
                    _sliderBitmap = Nothing
                    _width = 100
                    _height = 50
                End If
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category("")> _
    <Description("Browse and select the image file.")> _
    <Editor(GetType(ParseHelpers.OpenFilteredFileName), GetType(UITypeEditor))> _
    Public Property SliderIconImage As String
        Get
            Return _sliderIconImage
        End Get
        Set(ByVal Value As String)
            If Value <> _sliderIconImage Then
                _sliderIconImage = Value

                _sliderIconBitmap?.Dispose()
                ' The icon does not change the gauge size. DrawGauge uses the icon's own
                ' dimensions to position it.
                If File.Exists(Program.TemplateFolder & "\" & _sliderIconImage) Then
                    _sliderIconBitmap = New Bitmap(Path.Combine(Program.TemplateFolder, _sliderIconImage))
                Else
                    _sliderIconBitmap = Nothing
                End If
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category("Label")> _
    <DefaultValue("")> _
    <TypeConverter(GetType(ParseHelpers.YesNo))> _
    <Description("To display the label or not")> _
    Public Property ShowLabel As String
        Get
            If _showLabel Then
                Return "Yes"
            End If
            Return "No"
        End Get
        Set(ByVal Value As String)
            Dim newShowLabel As Boolean = False
            ' Only the text "Yes" turns the label on; anything else turns it off.
            If Value = "Yes" Then
                newShowLabel = True
            End If

            If newShowLabel <> _showLabel Then
                _showLabel = newShowLabel
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category("Label")> _
    <Description("Caption on the label")> _
    <DisplayName("Label Caption")> _
    Public Property LabelName As String
        Get
            Return _labelName
        End Get
        Set(ByVal Value As String)
            If _labelName <> Value Then
                _labelName = Value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Default 20 pt.")> _
    <DisplayName("Label Font Size")> _
    <Category("Label")> _
    Public Property LabelFontSize As Integer
        Get
            Return _labelFontSize
        End Get
        Set(ByVal Value As Integer)
            If _labelFontSize <> Value Then
                _labelFontSize = Value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category("Label")> _
    <DisplayName("Label Position")> _
    <Description("Offset within gauge.")> _
    Public Property LabelPosition As Point
        Get
            ' CInt rounds the float difference, so a label at X 110.6 with _bounds.X 100 reads as
            ' offset 11.
            Return New Point(CInt(_labelPosition.X - _bounds.X), CInt(_labelPosition.Y - _bounds.Y))
        End Get
        Set(ByVal value As Point)
            Dim currentOffset As Point = New Point(CInt(_labelPosition.X - _bounds.X), CInt(_labelPosition.Y - _bounds.Y))
            ' Equal offsets skip the write, so reassigning the current value leaves both the
            ' stored position and the redraw flag untouched.
            If currentOffset <> value Then
                ' Stored back as absolute, so a later move of _bounds shifts the reported
                ' offset rather than the label.
                _labelPosition.X = value.X + _bounds.X
                _labelPosition.Y = value.Y + _bounds.Y
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Decimal Places")> _
    <Description("Number of digits after the decimal point.")> _
    Public Property DecimalPlaces As Integer
        Get
            Return _decimalPlaces
        End Get
        Set(ByVal Value As Integer)
            ' A negative count is taken as zero, because Math.Round throws for it.
            If Value < 0 Then Value = 0
            If _decimalPlaces <> Value Then
                _decimalPlaces = Value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DefaultValue("")> _
    <Description("To display the peak value or not")> _
    <TypeConverter(GetType(ParseHelpers.PeakOptions))> _
    <Category("Peak")> _
    Public Property ShowPeakOptions As String
        Get
            ' Maps the mode back to the three texts the setter accepts.
            Select Case _peak.Mode
                Case ParseHelpers.PeakMode.Show
                    Return "Yes"
                Case ParseHelpers.PeakMode.CurrentValue
                    Return "Current Value"
                Case Else
                    Return "No"
            End Select
        End Get
        Set(ByVal Value As String)
            Dim peakOption As ParseHelpers.PeakMode
            ' Enabled is updated even when the mode is unchanged. Unrecognized text counts as
            ' None.
            Select Case Value
                Case "Yes"
                    _peak.Enabled = True
                    peakOption = ParseHelpers.PeakMode.Show
                Case "Current Value"
                    _peak.Enabled = True
                    peakOption = ParseHelpers.PeakMode.CurrentValue
                Case Else
                    _peak.Enabled = False
                    peakOption = ParseHelpers.PeakMode.None
            End Select

            If peakOption <> _peak.Mode Then
                _peak.Mode = peakOption
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Offset of peak value display in main gauge display area.")> _
    <Category("Peak")> _
    <DisplayName("Peak Offset")> _
    Public Property PeakOffset As Point
        Get
            ' Same absolute-storage rule as LabelPosition, anchored on _bounds.
            Return New Point(CInt(_peakRect.X - _bounds.X), CInt(_peakRect.Y - _bounds.Y))
        End Get
        Set(ByVal value As Point)
            Dim currentOffset As Point = New Point(CInt(_peakRect.X - _bounds.X), CInt(_peakRect.Y - _bounds.Y))
            ' A change on either axis rewrites both coordinates against the current _bounds.
            If currentOffset.X <> value.X Or currentOffset.Y <> value.Y Then
                _peakRect.X = _bounds.X + value.X
                _peakRect.Y = _bounds.Y + value.Y
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Size of font to display the peak value.")> _
    <Category("Peak")> _
    <DisplayName("Peak Font Size")> _
    Public Property PeakValueFontSize As Integer
        Get
            Return _peakValueFontSize
        End Get
        Set(ByVal Value As Integer)
            If _peakValueFontSize <> Value Then
                _peakValueFontSize = Value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Peak Alignment")> _
    <Category("Peak")> _
    <Description("Used to display peak value.")> _
    Public Property PeakValueAlignment As StringAlignment
        Get
            Return _peakValueAlignment
        End Get
        Set(ByVal Value As StringAlignment)

            If _peakValueAlignment <> Value Then
                _peakValueAlignment = Value
                SetRedrawNeeded(True)

            End If
        End Set
    End Property

#End Region
#Region "Serializing and drawing"
    Friend Overrides Function ToLogLine() As String
        ' values(25) is never assigned, and String.Join writes Nothing as empty, giving the empty
        ' 26th field. Label and peak go out as offsets from the gauge position, and the row
        ' constructor turns them back into absolute coordinates.
        Dim values(25) As String
        values(0) = GaugeTypeName
        values(1) = GaugeName
        values(2) = LogReference
        values(3) = GaugePosition.X.ToString()
        values(4) = GaugePosition.Y.ToString()
        values(5) = GaugeSize.Width.ToString()
        values(6) = GaugeSize.Height.ToString()
        values(7) = MinValue.ToString()
        values(8) = MaxValue.ToString()
        values(9) = StepValue.ToString()
        values(10) = Direction
        values(11) = SliderImage
        values(12) = SliderIconImage
        values(13) = ShowLabel
        values(14) = LabelName
        values(15) = LabelPosition.X.ToString()
        values(16) = LabelPosition.Y.ToString()
        values(17) = LabelFontSize.ToString()
        values(18) = ShowPeakOptions
        values(19) = PeakOffset.X.ToString()
        values(20) = PeakOffset.Y.ToString()
        values(21) = PeakValueFontSize.ToString()
        values(22) = PeakValueAlignment.ToString()
        values(23) = DecimalPlaces.ToString()
        values(24) = ParseHelpers.EncodeNewlines(GetNotes())
        ' Joined with the same resolved separator that the other gauges' ToLogLine methods use.
        Return String.Join(StringResolver.Resolve(-858190943), values)
    End Function

    Public Overrides Function GetMinimumValue() As Double
        Return MinValue
    End Function

    Public Overrides Function GetMaximumValue() As Double
        Return MaxValue
    End Function

    Friend Overrides Sub DrawGauge(ByRef g As Graphics)

        'Let's draw the panel image
        If _sliderBitmap IsNot Nothing Then
            Dim destRect As Rectangle
            Dim attr As ImageAttributes

            attr = New ImageAttributes()
            attr.SetColorKey(Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0))

            ' Source and destination are both _width by _height, so the track is drawn at 1:1
            ' scale. A gauge smaller than the bitmap shows only the bitmap's top-left part.
            destRect = New Rectangle(_originX, _originY, _width, _height)

            g.DrawImage(_sliderBitmap, destRect, 0, 0, _width, _height, GraphicsUnit.Pixel, attr)
            attr.Dispose()
        End If

        If _sliderIconBitmap IsNot Nothing Then

            Dim iconX As Integer
            Dim iconY As Integer

            ' The icon travels from one end of the track to the other as _currentValue goes from
            ' MinValue to MaxValue, and is centred across the track. For example, with Right, a
            ' track width of 200, an icon width of 20, a range of 0 to 100 and a value of 25, the
            ' offset is 180 x 25 / 100 = 45, so iconX is _originX + 45. Left gives 180 - 45 = 135.
            Select Case _direction
                Case ParseHelpers.ArrowDirection.Right
                    ' The / operator is floating-point division in VB, so the fraction is not
                    ' truncated before CInt rounds the sum. A zero-width range places the icon at
                    ' _originX instead of dividing by zero. _currentValue is not clamped here, so
                    ' a value outside the range puts the icon past the track's ends.
                    iconX = CInt(_originX + If(MaxValue = MinValue, 0, ((_width - _sliderIconBitmap.Width) * (_currentValue - MinValue) / (MaxValue - MinValue))))
                    iconY = CInt(_originY + (_height - _sliderIconBitmap.Height) / 2)

                Case ParseHelpers.ArrowDirection.Left
                    iconX = CInt(_originX + If(MaxValue = MinValue, 0, (_width - _sliderIconBitmap.Width - (_width - _sliderIconBitmap.Width) * (_currentValue - MinValue) / (MaxValue - MinValue))))
                    iconY = CInt(_originY + (_height - _sliderIconBitmap.Height) / 2)

                Case ParseHelpers.ArrowDirection.Down
                    iconX = CInt(_originX + (_width - _sliderIconBitmap.Width) / 2)
                    iconY = CInt(_originY + If(MaxValue = MinValue, 0, ((_height - _sliderIconBitmap.Height) * (_currentValue - MinValue) / (MaxValue - MinValue))))

                ' Up mirrors Down, putting the minimum at the bottom. At MinValue, iconY is
                ' _originY plus the track height minus the icon height.
                Case ParseHelpers.ArrowDirection.Up
                    iconX = CInt(_originX + (_width - _sliderIconBitmap.Width) / 2)
                    iconY = CInt(_originY + If(MaxValue = MinValue, 0, (_height - _sliderIconBitmap.Height - (_height - _sliderIconBitmap.Height) * (_currentValue - MinValue) / (MaxValue - MinValue))))
            End Select

            Dim attr As New ImageAttributes()
            attr.SetColorKey(Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0))

            Dim destRect As Rectangle = New Rectangle(iconX, iconY, _sliderIconBitmap.Width, _sliderIconBitmap.Height)

            g.DrawImage(_sliderIconBitmap, destRect, 0, 0, _sliderIconBitmap.Width, _sliderIconBitmap.Height, GraphicsUnit.Pixel, attr)
            attr.Dispose()

        End If

        ' Requires both ShowLabel "Yes" and a caption.
        If _showLabel AndAlso Not String.IsNullOrEmpty(_labelName) Then
            DrawText(g, _labelName, _labelPosition, _labelFontSize, _labelFontColor, 600, StringAlignment.Near)
        End If

        ' The peak readout shows _peakValue, not _currentValue.
        If _peak.Enabled Then
            ' Math.Round rounds half to even by default, so 2.5 at 0 places shows "2". The formats
            ' for 1 and 2 places keep trailing zeros, so 12 shows as "12.0" or "12.00".
            If DecimalPlaces = 0 Then
                DrawText(g, CStr(Math.Round(_peakValue, DecimalPlaces)), _peakRect, _peakValueFontSize, _peakValueFontColor, 600, _peakValueAlignment)
            ElseIf DecimalPlaces = 1 Then
                DrawText(g, Math.Round(_peakValue, DecimalPlaces).ToString("0.0"), _peakRect, _peakValueFontSize, _peakValueFontColor, 600, _peakValueAlignment)
            ElseIf DecimalPlaces = 2 Then
                DrawText(g, Math.Round(_peakValue, DecimalPlaces).ToString("0.00"), _peakRect, _peakValueFontSize, _peakValueFontColor, 600, _peakValueAlignment)
            Else
                ' Three or more places use the fixed-point format; 3 places builds "F3", and 1.5
                ' shows as "1.500" with the current culture's decimal separator.
                DrawText(g, Math.Round(_peakValue, DecimalPlaces).ToString("F" & DecimalPlaces.ToString()), _peakRect, _peakValueFontSize, _peakValueFontColor, 600, _peakValueAlignment)
            End If
        End If

    End Sub

#End Region

#Region "Moving and resizing"
    Friend Overrides Sub Translate(ByVal dx As Integer, ByVal dy As Integer)
        MyBase.Translate(dx, dy)

        ' Offsets must be read before _bounds is resynced to the new origin. Reading them
        ' afterwards would measure from the moved anchor, and the label and peak would stay
        ' behind.
        Dim peakOffsetX As Integer = CInt(_peakRect.X - _bounds.X)

        Dim peakOffsetY As Integer = CInt(_peakRect.Y - _bounds.Y)

        Dim labelPositionX As Integer = LabelPosition.X
        Dim labelPositionY As Integer = LabelPosition.Y

        ' _bounds takes the origin left by MyBase.Translate.
        _bounds.X = _originX
        _bounds.Y = _originY

        _peakRect.X = _bounds.X + peakOffsetX
        _peakRect.Y = _bounds.Y + peakOffsetY
        ' For example, with _bounds.X 100 and the label at 110 (offset 10), a move to origin 130
        ' sets _bounds.X to 130. The setter then sees -20 against the moved anchor, so it stores
        ' the label at 140 and flags a redraw. The peak fields are written directly and flag
        ' nothing themselves.
        LabelPosition = New Point(labelPositionX, labelPositionY)

    End Sub

    ''' <summary>
    ''' Follows the same read-then-resync order as Translate. _bounds also takes the width and
    ''' height the base class left in _width and _height.
    ''' </summary>
    Friend Overrides Sub Offset(ByVal dx As Integer, ByVal dy As Integer, ByVal dWidth As Integer, ByVal dHeight As Integer)
        MyBase.Offset(dx, dy, dWidth, dHeight)

        Dim peakOffsetX As Integer = CInt(_peakRect.X - _bounds.X)

        Dim peakOffsetY As Integer = CInt(_peakRect.Y - _bounds.Y)

        Dim labelPositionX As Integer = LabelPosition.X
        Dim labelPositionY As Integer = LabelPosition.Y

        _bounds.X = _originX
        _bounds.Y = _originY

        _bounds.Width = _width
        _bounds.Height = _height
        _peakRect.X = _bounds.X + peakOffsetX
        _peakRect.Y = _bounds.Y + peakOffsetY

        ' Reapplying the offset read before the resync moves the label by the same amount as the
        ' gauge.
        LabelPosition = New Point(labelPositionX, labelPositionY)

    End Sub
#End Region
End Class

' Describes one labelled numeric gauge. It is built from the split fields of a saved layout line,
' edited through property-grid properties, written back out by ToLogLine in the same field order,
' and drawn by DrawGauge as a rounded value with optional label, units and peak text. _bounds
' mirrors the base class origin and size, while the label, units and peak rectangles hold absolute
' coordinates that the offset properties convert to and from positions relative to _bounds. Every
' setter that changes a value calls SetRedrawNeeded(True), and both constructors end with
' SetRedrawNeeded(False), so a freshly loaded gauge starts unflagged. Translate and Offset let the
' base class move the gauge first, then rebuild _bounds and re-place the text rectangles at their
' old offsets.
Imports System.ComponentModel

<TypeConverter(GetType(ArcGaugeSettingsConverter))>
Friend Class LabelledGauge
    Inherits GaugeBase

    ''' <summary>
    ''' Gauge rectangle in absolute coordinates, kept in step with _originX, _originY, _width and
    ''' _height; the label, units and peak offsets are all measured from its corner.
    ''' </summary>
    Private _bounds As RectangleF
    Private _labelCaption As String
    Private _unitsName As String
    ''' <summary>
    ''' Only X and Y of _labelRect, _unitsRect and _peakRect are set in this class, and they are
    ''' stored as absolute coordinates rather than offsets.
    ''' </summary>
    Private _labelRect As RectangleF
    Private _unitsRect As RectangleF
    ''' <summary>
    ''' Enabled decides whether DrawGauge draws the peak, and Mode decides which string
    ''' ShowPeakOptions returns; the ShowPeakOptions setter clears Enabled only for the None case.
    ''' </summary>
    Private _peakSetting As ParseHelpers.ParsedSetting
    Private _peakRect As RectangleF
    Private _peakFontSize As Integer
    Private _peakAlignment As StringAlignment
    Private _textAlignment As StringAlignment
    Private _valueFontSize As Integer
    Private _valueColor As Color
    Private _labelColor As Color
    Private _unitsColor As Color
    Private _peakColor As Color
    Private _labelFontSize As Integer
    Private _unitFontSize As Integer
    Private _showLabel As Boolean
    Private _showUnits As Boolean
    Private _decimalPlaces As Integer

    ''' <summary>Reads the 27 fields in the order ToLogLine writes them; field 26 is empty.</summary>
    Public Sub New(ByVal rowstring() As String)
        Me.New(rowstring, True)
        PeakOffset = New Point(ParseHelpers.ParseInteger(rowstring(21)), ParseHelpers.ParseInteger(rowstring(22)))
        PeakValueFontSize = ParseHelpers.ParseInteger(rowstring(23))
        ' [Enum].Parse throws if field 24 is not a StringAlignment name or number; ToLogLine
        ' writes the alignment with ToString, so saved lines parse back.
        PeakValueAlignment = [Enum].Parse(GetType(StringAlignment), rowstring(24))
        ' ToLogLine writes the notes through EncodeNewlines, and decoding here reverses that.
        SetNotes(ParseHelpers.DecodeNewlines(rowstring(25)))
        ' The peak setters above flagged a redraw, and clearing the flag marks the loaded gauge as
        ' unchanged.
        SetRedrawNeeded(False)
    End Sub

    ''' <summary>
    ''' Reads fields 0 to 19, which every labelled layout shares, and the peak choice in field 20 when
    ''' the layout has one. Sizes and positions come before the offsets relative to them.
    ''' </summary>
    Protected Sub New(ByVal rowstring() As String, ByVal hasPeak As Boolean)
        GaugeName = rowstring(1)
        LogReference = rowstring(2)
        GaugePosition = New Point(ParseHelpers.ParseInteger(rowstring(3)), ParseHelpers.ParseInteger(rowstring(4)))
        GaugeSize = New Size(ParseHelpers.ParseInteger(rowstring(5)), ParseHelpers.ParseInteger(rowstring(6)))
        ' The saved display text goes straight to the setter, so anything other than the getter's
        ' "shown" string leaves the label hidden.
        ShowLabel = rowstring(7)
        LabelName = rowstring(8)
        LabelPosition = New Point(ParseHelpers.ParseInteger(rowstring(9)), ParseHelpers.ParseInteger(rowstring(10)))
        LabelFontSize = ParseHelpers.ParseInteger(rowstring(11))
        ShowUnits = rowstring(12)
        UnitsName = rowstring(13)
        UnitsPosition = New Point(ParseHelpers.ParseInteger(rowstring(14)), ParseHelpers.ParseInteger(rowstring(15)))
        UnitFontSize = ParseHelpers.ParseInteger(rowstring(16))
        TextAlignment = [Enum].Parse(GetType(StringAlignment), rowstring(17))
        DisplayValueFontSize = ParseHelpers.ParseInteger(rowstring(18))
        DecimalPlaces = ParseHelpers.ParseInteger(rowstring(19))
        If hasPeak Then
            ' Field 20 is read only when hasPeak is True, so callers that pass False need not
            ' supply it.
            ShowPeakOptions = rowstring(20)
        End If
        ' Nothing else sets the text colours, so the text is drawn white as TriggerGauge draws its
        ' value.
        _valueColor = Color.White
        _labelColor = Color.White
        _unitsColor = Color.White
        _peakColor = Color.White
        SetRedrawNeeded(False)
    End Sub

    Public Overrides ReadOnly Property GaugeTypeName As String
        Get
            ' ToLogLine writes this as field 0 of the saved line, and the constructors start
            ' reading at field 1.
            Return StringResolver.Resolve(-858193264)
        End Get
    End Property

    <Description("Is the LogReference field as per your data.xml")>
    <DisplayName("Log Reference")>
    Public Property LogReference As String
        Get
            Return GetLogReference()
        End Get

        Set(value As String)
            If GetLogReference() <> value Then
                SetLogReference(value)
                SetRedrawNeeded(True)
            End If
        End Set
    End Property


    <DisplayName("Gauge Size")>
    <Description("Size of the gauge")>
    Public Property GaugeSize As Size
        Get
            Return New Size(_width, _height)
        End Get

        Set(value As Size)
            ' Writes both _bounds and the base size fields. Offset rebuilds _bounds from _width
            ' and _height, so the two must stay in step.
            _bounds.Width = value.Width
            _bounds.Height = value.Height
            _width = value.Width
            _height = value.Height
            SetRedrawNeeded(True)
        End Set
    End Property

    <Description("Location of the gauge")>
    <DisplayName("Gauge Location")>
    Public Property GaugePosition As Point
        Get
            Return New Point(_originX, _originY)
        End Get
        Set(value As Point)
            ' Only _bounds and the origin move here; the label, units and peak rectangles keep
            ' their absolute corners, so their offsets read back changed, e.g. a label at X 110 on
            ' bounds X 100 reads 10, then -90 after moving to X 200. Translate and Offset carry
            ' the offsets along instead.
            _bounds.X = value.X
            _bounds.Y = value.Y
            _originX = value.X
            _originY = value.Y
            SetRedrawNeeded(True)
        End Set
    End Property

    <Description("To display the label or not")>
    <Category("Label")>
    <DefaultValue("")>
    <TypeConverter(GetType(ParseHelpers.YesNo))>
    Public Property ShowLabel As String
        Get
            ' The shown state round-trips as one of two resolved strings: ToLogLine saves this
            ' text, and the constructor feeds it back to the setter.
            If _showLabel Then Return StringResolver.Resolve(-858191302)
            Return StringResolver.Resolve(-858191348)
        End Get
        Set(value As String)
            Dim show As Boolean = False
            ' Any text other than the "shown" string, including empty text or Nothing, counts as
            ' hidden.
            If value = StringResolver.Resolve(-858191302) Then show = True
            If _showLabel <> show Then
                _showLabel = show
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Caption on the label")>
    <Category("Label")>
    <DisplayName("Label Caption")>
    Public Property LabelName As String
        Get
            Return _labelCaption
        End Get
        Set(value As String)
            If _labelCaption <> value Then
                _labelCaption = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Default 20 pt.")>
    <DisplayName("Label Font Size")>
    <Category("Label")>
    Public Property LabelFontSize() As Integer
        Get
            Return _labelFontSize
        End Get
        Set(ByVal value As Integer)
            If _labelFontSize <> value Then
                _labelFontSize = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category("Label")>
    <DisplayName("Label Position")>
    <Description("Offset within gauge.")>
    Public Property LabelPosition As Point
        Get
            Return New Point(CInt(_labelRect.X - _bounds.X), CInt(_labelRect.Y - _bounds.Y))
        End Get
        Set(value As Point)
            ' The current offset is compared first, so an unchanged value flags no redraw; the new
            ' absolute corner is the offset plus _bounds, so (10,5) on bounds at (100,50) stores
            ' (110,55).
            Dim current As New Point(CInt(_labelRect.X - _bounds.X), CInt(_labelRect.Y - _bounds.Y))
            If current <> value Then
                _labelRect.X = value.X + _bounds.X
                _labelRect.Y = value.Y + _bounds.Y
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("To display the units or not.")>
    <DefaultValue("")>
    <Category("Units")>
    <TypeConverter(GetType(ParseHelpers.YesNo))>
    Public Property ShowUnits As String
        Get
            ' Uses the same two-string convention as ShowLabel.
            If _showUnits Then Return StringResolver.Resolve(-858191302)
            Return StringResolver.Resolve(-858191348)
        End Get
        Set(value As String)
            Dim show As Boolean = False
            If value = StringResolver.Resolve(-858191302) Then show = True
            If _showUnits <> show Then
                _showUnits = show
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Units description")>
    <Category("Units")>
    <Description("E.g. km/h, rpm.")>
    Public Property UnitsName As String
        Get
            Return _unitsName
        End Get
        Set(value As String)
            If _unitsName <> value Then
                _unitsName = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Default 14 pt.")>
    <Category("Units")>
    <DisplayName("Units Font Size")>
    Public Property UnitFontSize() As Integer
        Get
            Return _unitFontSize
        End Get
        Set(ByVal value As Integer)
            If _unitFontSize <> value Then
                _unitFontSize = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Units Position")>
    <Description("Offset within gauge.")>
    <Category("Units")>
    Public Property UnitsPosition As Point
        Get
            Return New Point(CInt(_unitsRect.X - _bounds.X), CInt(_unitsRect.Y - _bounds.Y))
        End Get
        Set(value As Point)
            Dim current As New Point(CInt(_unitsRect.X - _bounds.X), CInt(_unitsRect.Y - _bounds.Y))
            If current <> value Then
                _unitsRect.X = value.X + _bounds.X
                _unitsRect.Y = value.Y + _bounds.Y
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Used to display all text.")>
    <DisplayName("Text Alignment")>
    Public Property TextAlignment As StringAlignment
        Get
            ' In DrawGauge only the value text uses this; the label and units always draw with
            ' Near.
            Return _textAlignment
        End Get
        Set(value As StringAlignment)
            If _textAlignment <> value Then
                _textAlignment = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Font Size")>
    <Description("Size of font to display the gauge value.")>
    Public Property DisplayValueFontSize() As Integer
        Get
            Return _valueFontSize
        End Get
        Set(ByVal value As Integer)
            If _valueFontSize <> value Then
                _valueFontSize = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Number of digits after the decimal point.")>
    <DisplayName("Decimal Places")>
    Public Property DecimalPlaces() As Integer
        Get
            Return _decimalPlaces
        End Get
        Set(ByVal value As Integer)
            ' A negative count is taken as zero, because Math.Round throws for it.
            If value < 0 Then value = 0
            If _decimalPlaces <> value Then
                _decimalPlaces = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category("Peak")>
    <Description("To display the peak value or not")>
    <DefaultValue("")>
    <TypeConverter(GetType(ParseHelpers.PeakOptions))>
    Public Property ShowPeakOptions As String
        Get
            ' Maps Mode to one of three resolved strings. Any mode other than Show and
            ' CurrentValue reads back as the same string ShowLabel uses for hidden.
            Select Case _peakSetting.Mode
                Case ParseHelpers.PeakMode.Show
                    Return StringResolver.Resolve(-858189983)
                Case ParseHelpers.PeakMode.CurrentValue
                    Return StringResolver.Resolve(-858190049)
                Case Else
                    Return StringResolver.Resolve(-858191348)
            End Select
        End Get
        Set(value As String)
            ' Enabled is written on every call, even when Mode is unchanged, but only a change of
            ' Mode flags a redraw; unrecognised text falls to None.
            Dim newMode As ParseHelpers.PeakMode
            Select Case value
                Case StringResolver.Resolve(-858189983)
                    _peakSetting.Enabled = True
                    newMode = ParseHelpers.PeakMode.Show
                Case StringResolver.Resolve(-858190049)
                    _peakSetting.Enabled = True
                    newMode = ParseHelpers.PeakMode.CurrentValue
                Case Else
                    _peakSetting.Enabled = False
                    newMode = ParseHelpers.PeakMode.None
            End Select
            If newMode <> _peakSetting.Mode Then
                _peakSetting.Mode = newMode
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category("Peak")>
    <DisplayName("Peak Offset")>
    <Description("Offset of peak value display in main gauge display area.")>
    Public Property PeakOffset As Point
        Get
            Return New Point(CInt(_peakRect.X - _bounds.X), CInt(_peakRect.Y - _bounds.Y))
        End Get
        Set(value As Point)
            ' Either axis differing moves _peakRect to _bounds plus the new offset.
            Dim xDiff As Integer = CInt(_peakRect.X - _bounds.X), yDiff As Integer = CInt(_peakRect.Y - _bounds.Y)
            If xDiff <> value.X Or yDiff <> value.Y Then
                _peakRect.X = _bounds.X + value.X
                _peakRect.Y = _bounds.Y + value.Y
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Peak Font Size")>
    <Description("Size of font to display the peak value.")>
    <Category("Peak")>
    Public Property PeakValueFontSize() As Integer
        Get
            Return _peakFontSize
        End Get
        Set(ByVal value As Integer)
            If _peakFontSize <> value Then
                _peakFontSize = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Peak Alignment")>
    <Description("Used to display peak value.")>
    <Category("Peak")>
    Public Property PeakValueAlignment As StringAlignment
        Get
            Return _peakAlignment
        End Get
        Set(value As StringAlignment)
            If _peakAlignment <> value Then
                _peakAlignment = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    Friend Overrides Function ToLogLine() As String
        Dim lineParts(26) As String
        ' The field order must match the two constructors index for index, because loading reads
        ' positions purely by index.
        lineParts(0) = GaugeTypeName
        lineParts(1) = GaugeName
        lineParts(2) = LogReference
        lineParts(3) = GaugePosition.X.ToString
        lineParts(4) = GaugePosition.Y.ToString
        lineParts(5) = GaugeSize.Width.ToString
        lineParts(6) = GaugeSize.Height.ToString
        lineParts(7) = ShowLabel
        lineParts(8) = LabelName
        ' Positions are saved as offsets from the gauge corner, and the constructor sets
        ' GaugePosition before them, so a line reloads with its text in the same place relative to
        ' the gauge.
        lineParts(9) = LabelPosition.X.ToString
        lineParts(10) = LabelPosition.Y.ToString
        lineParts(11) = LabelFontSize.ToString
        lineParts(12) = ShowUnits
        lineParts(13) = UnitsName
        lineParts(14) = UnitsPosition.X.ToString
        lineParts(15) = UnitsPosition.Y.ToString
        lineParts(16) = UnitFontSize.ToString
        lineParts(17) = TextAlignment.ToString
        lineParts(18) = DisplayValueFontSize.ToString
        lineParts(19) = DecimalPlaces.ToString
        ' ShowLabel, ShowUnits and ShowPeakOptions are saved as their display strings, which the
        ' constructors pass straight back to the setters.
        lineParts(20) = ShowPeakOptions
        lineParts(21) = PeakOffset.X.ToString
        lineParts(22) = PeakOffset.Y.ToString
        lineParts(23) = PeakValueFontSize.ToString
        lineParts(24) = PeakValueAlignment.ToString
        lineParts(25) = ParseHelpers.EncodeNewlines(GetNotes())
        ' String.Join treats the unset last slot as empty text, so the line still has 27 fields.
        Return String.Join(StringResolver.Resolve(-858190943), lineParts)
    End Function

    Friend Overrides Sub DrawGauge(ByRef gaugeGraphics As Graphics)
        ' A value font size of zero or less skips the value text, but the label, units and peak
        ' are still checked below.
        If _valueFontSize > 0 Then
            ' DecimalPlaces is zero or more, as its setter keeps it. The peak reading uses the same
            ' setting.
            If DecimalPlaces = 0 Then
                ' Math.Round rounds half to even by default, so a value of 2.5 shows as 2 at zero
                ' places.
                DrawText(gaugeGraphics, CStr(Math.Round(_currentValue, DecimalPlaces)), _bounds, _valueFontSize, _valueColor, 700, _textAlignment)
            ElseIf DecimalPlaces = 1 Then
                DrawText(gaugeGraphics, Math.Round(_currentValue, DecimalPlaces).ToString(StringResolver.Resolve(-858193202)), _bounds, _valueFontSize, _valueColor, 700, _textAlignment)
            ElseIf DecimalPlaces = 2 Then
                DrawText(gaugeGraphics, Math.Round(_currentValue, DecimalPlaces).ToString(StringResolver.Resolve(-858193200)), _bounds, _valueFontSize, _valueColor, 700, _textAlignment)
            Else
                ' For three or more places, the format is a resolved prefix followed by the count,
                ' e.g. the prefix plus "3" when DecimalPlaces is 3.
                DrawText(gaugeGraphics, Math.Round(_currentValue, DecimalPlaces).ToString(StringResolver.Resolve(-858193189) + DecimalPlaces.ToString), _bounds, _valueFontSize, _valueColor, 700, _textAlignment)
            End If
        End If
        ' The label is drawn in its own rectangle and needs ShowLabel on and a non-empty caption.
        If _showLabel AndAlso Not String.IsNullOrEmpty(_labelCaption) Then DrawText(gaugeGraphics, _labelCaption, _labelRect, _labelFontSize, _labelColor, 600, StringAlignment.Near)
        ' Units need the lower-cased ShowUnits text to match a resolved string and a non-empty
        ' name; VB treats a string compared with Nothing as equal to empty text, so an empty name
        ' also fails the Not ... = Nothing test.
        If ShowUnits.ToLower = StringResolver.Resolve(-858189877) And Not _unitsName = Nothing AndAlso _unitsName.Length > 0 Then DrawText(gaugeGraphics, _unitsName, _unitsRect, _unitFontSize, _unitsColor, 600, StringAlignment.Near)
        ' The peak is drawn in either non-None mode, from _peakValue, with the same DecimalPlaces
        ' formatting as the value.
        If _peakSetting.Enabled Then
            If DecimalPlaces = 0 Then
                DrawText(gaugeGraphics, CStr(Math.Round(_peakValue, DecimalPlaces)), _peakRect, _peakFontSize, _peakColor, 600, _peakAlignment)
            ElseIf DecimalPlaces = 1 Then
                DrawText(gaugeGraphics, Math.Round(_peakValue, DecimalPlaces).ToString(StringResolver.Resolve(-858193202)), _peakRect, _peakFontSize, _peakColor, 600, _peakAlignment)
            ElseIf DecimalPlaces = 2 Then
                DrawText(gaugeGraphics, Math.Round(_peakValue, DecimalPlaces).ToString(StringResolver.Resolve(-858193200)), _peakRect, _peakFontSize, _peakColor, 600, _peakAlignment)
            Else
                DrawText(gaugeGraphics, Math.Round(_peakValue, DecimalPlaces).ToString(StringResolver.Resolve(-858193189) + DecimalPlaces.ToString), _peakRect, _peakFontSize, _peakColor, 600, _peakAlignment)
            End If
        End If
    End Sub

    Friend Overrides Sub Translate(dx As Integer, dy As Integer)
        ' The base call runs first, and _originX and _originY are read afterwards to rebuild
        ' _bounds.
        MyBase.Translate(dx, dy)
        Dim labelX, labelY As Integer
        ' Offsets are captured while _bounds still holds the old corner; measured after _bounds is
        ' reset, they would not follow the gauge. With bounds at (100,50) and the label at
        ' (110,55), the offset is (10,5), and a new origin of (120,50) re-places the label at
        ' (130,55).
        Dim peakRelative As New Point(CInt(_peakRect.X - _bounds.X), CInt(_peakRect.Y - _bounds.Y))
        Dim unitsX, unitsY As Integer
        labelX = LabelPosition.X
        labelY = LabelPosition.Y
        unitsX = UnitsPosition.X
        unitsY = UnitsPosition.Y
        ' Only the corner is refreshed here, while Offset also copies _width and _height.
        _bounds.X = _originX
        _bounds.Y = _originY
        _peakRect.X = _bounds.X + peakRelative.X
        _peakRect.Y = _bounds.Y + peakRelative.Y
        ' Going through the setters writes the new absolute corners and flags a redraw whenever
        ' the offset measured against the new _bounds differs from the saved one.
        LabelPosition = New Point(labelX, labelY)
        UnitsPosition = New Point(unitsX, unitsY)
    End Sub

    Friend Overrides Sub Offset(dx As Integer, dy As Integer, dWidth As Integer, dHeight As Integer)
        MyBase.Offset(dx, dy, dWidth, dHeight)
        Dim labelX, labelY As Integer
        ' As in Translate, offsets are captured before _bounds takes the new origin and size from
        ' the base fields.
        Dim peakRelative As New Point(CInt(_peakRect.X - _bounds.X), CInt(_peakRect.Y - _bounds.Y))
        Dim unitsX, unitsY As Integer
        labelX = LabelPosition.X
        labelY = LabelPosition.Y
        unitsX = UnitsPosition.X
        unitsY = UnitsPosition.Y
        _bounds.X = _originX
        _bounds.Y = _originY
        ' Copying the size keeps _bounds in step with _width and _height, as the GaugeSize setter
        ' does.
        _bounds.Width = _width
        _bounds.Height = _height
        _peakRect.X = _bounds.X + peakRelative.X
        _peakRect.Y = _bounds.Y + peakRelative.Y
        LabelPosition = New Point(labelX, labelY)
        UnitsPosition = New Point(unitsX, unitsY)
    End Sub

    Friend Overrides Function GetTextLayout() As ParseHelpers.TextLayoutOptions
        Dim layout = New ParseHelpers.TextLayoutOptions
        ' SetTextLayout reads each value back into the property it came from.
        layout.SetLabelFontSize(LabelFontSize)
        layout.SetValueFontSize(DisplayValueFontSize)
        layout.SetValueAlignment(TextAlignment)
        layout.SetPeakAlignment(PeakValueAlignment)
        layout.SetPeakFontSize(PeakValueFontSize)
        layout.SetUnitsFontSize(UnitFontSize)
        Return layout
    End Function

    Friend Overrides Sub SetTextLayout(layoutData As ParseHelpers.TextLayoutOptions)
        ' LabelFontSize, TextAlignment and UnitFontSize go through their setters and flag a redraw
        ' on change. The value font size, peak alignment and peak font size are written straight
        ' to their fields and do not call SetRedrawNeeded.
        LabelFontSize = layoutData.GetLabelFontSize()
        _valueFontSize = layoutData.GetValueFontSize()
        TextAlignment = layoutData.GetValueAlignment()
        _peakAlignment = layoutData.GetPeakAlignment()
        _peakFontSize = layoutData.GetPeakFontSize()
        UnitFontSize = layoutData.GetUnitsFontSize()
    End Sub

End Class

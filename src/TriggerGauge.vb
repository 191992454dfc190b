' Shows an image, and optionally a number, only while a text rule about data values holds.
' EvaluateRule parses the rule and compares two sides, each taken from the supplied values
' dictionary, the gauge's current value or a numeric literal. It stores the outcome in
' _isTriggered, which DrawGauge reads, so EvaluateRule must run before drawing for the picture to
' follow new data. The log-line constructor reads fields in the order ToLogLine writes them, with
' the later fields optional. The image position is kept equal to the inherited origin.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO

<TypeConverter(GetType(TriggerGaugeConverter))> _
NotInheritable Class TriggerGauge
    Inherits GaugeBase

    Private _triggerImage As System.Drawing.Image
    ''' <summary>
    ''' _imageX and _imageY mirror _originX and _originY; the constructor, GaugePosition, Translate
    ''' and Offset each set both.
    ''' </summary>
    Private _imageX As Integer
    Private _imageY As Integer
    Friend _triggerRule As String
    Private _showValue As Boolean
    Private _valueX As Integer
    Private _valueY As Integer
    Private _valueFontSize As Integer
    ''' <summary>
    ''' Set only by EvaluateRule, and False until the first evaluation, so nothing is drawn before
    ''' then.
    ''' </summary>
    Private _isTriggered As Boolean
    Private _triggerImageFile As String

    Private Sub New(ByVal sName As String, ByVal sImage As String, ByVal x As Integer, ByVal y As Integer, ByVal rule As String, ByVal showValue As Boolean, ByVal valueItemName As String, ByVal valueX As Integer, ByVal valueY As Integer, ByVal fontSize As Integer, ByVal sNotes As String)
        GaugeName = sName
        SetNotes(sNotes)
        ' The image setter loads the bitmap and sizes the bounds from it, or to 50 by 50 when the
        ' file is absent.
        TriggerImage = sImage
        ' When sImage is empty, the setter sees no change from the unset name (Nothing and empty
        ' compare equal as VB strings) and does nothing, so this line supplies the default 50 by
        ' 50 bounds.
        If _triggerImage Is Nothing Then
            _width = 50
            _height = 50
        End If
        _imageX = x
        _imageY = y
        _triggerRule = rule
        _showValue = showValue
        ' The value data item lives in the base class log reference slot.
        SetLogReference(valueItemName)
        _valueX = valueX
        _valueY = valueY
        _valueFontSize = fontSize
        ' The origin equals the image position, so the gauge's bounds start at the image's
        ' top-left corner.
        _originX = x
        _originY = y
        ' Loading is not an edit, so this clears the redraw flag that the image setter above may
        ' have raised.
        SetRedrawNeeded(False)
    End Sub

    Public Sub New(ByVal rowstring() As String)
        ' Fields 1 to 5 are required. Fields 6 to 11 fall back to off, empty, 0, 0, 0 and empty
        ' notes when the row is shorter, so a 6-field row loads with the value display off.
        Me.New(rowstring(1), rowstring(2), ParseHelpers.ParseInteger(rowstring(3)), ParseHelpers.ParseInteger(rowstring(4)), rowstring(5), _
               If(rowstring.Length > 6, ParseHelpers.IsAffirmative(rowstring(6)), False), _
               If(rowstring.Length > 7, rowstring(7), String.Empty), _
               If(rowstring.Length > 8, ParseHelpers.ParseInteger(rowstring(8)), 0), _
               If(rowstring.Length > 9, ParseHelpers.ParseInteger(rowstring(9)), 0), _
               If(rowstring.Length > 10, ParseHelpers.ParseInteger(rowstring(10)), 0), _
               If(rowstring.Length > 11, ParseHelpers.DecodeNewlines(rowstring(11)), String.Empty))
    End Sub

    Public Overrides ReadOnly Property GaugeTypeName() As String
        Get
            Return StringResolver.Resolve(-858193160)
        End Get
    End Property

    <DisplayName("Gauge Location")> _
    <Description("Location of the gauge")> _
    Public Property GaugePosition() As PointF
        Get
            ' A Point is returned widened to PointF, so the position is always in whole pixels;
            ' the setter rounds each coordinate with CInt.
            Return New Point(_originX, _originY)
        End Get
        Set(ByVal value As PointF)
            _imageX = CInt(value.X)
            _imageY = CInt(value.Y)
            _originX = CInt(value.X)
            _originY = CInt(value.Y)
            ' Unlike the other setters, this one flags a redraw without comparing against the old
            ' position.
            SetRedrawNeeded(True)
        End Set
    End Property

    <Browsable(False)> _
    <Category("")> _
    <TypeConverter(GetType(ParseHelpers.YesNo))> _
    <DefaultValue("")> _
    <Description("To show value or not.")> _
    Public Property ShowTriggerValue() As String
        Get
            ' This text is written as field 6 of the log line and read back through
            ' ParseHelpers.IsAffirmative.
            If _showValue Then
                Return StringResolver.Resolve(-858191302)
            End If
            Return StringResolver.Resolve(-858191348)
        End Get
        Set(ByVal value As String)
            Dim show As Boolean = False
            If value = StringResolver.Resolve(-858191302) Then
                show = True
            End If
            If show <> _showValue Then
                _showValue = show
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Browsable(False)> _
    <Description("Description of trigger")> _
    <DisplayName("Value Data Item")> _
    Public Property ValueItem() As String
        Get
            ' The value data item shares the base log reference slot and is written as field 7 of
            ' the log line.
            Return GetLogReference()
        End Get
        Set(ByVal value As String)
            If GetLogReference() <> value Then
                SetLogReference(value)
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Location of the value")> _
    <DisplayName("Value Location")> _
    <Category("Value")> _
    <Browsable(False)> _
    Public Property ValuePosition() As Point
        Get
            Return New Point(_valueX, _valueY)
        End Get
        Set(ByVal value As Point)
            If _valueX <> value.X Or _valueY <> value.Y Then
                _valueX = value.X
                _valueY = value.Y
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category("Value")> _
    <Browsable(False)> _
    <DisplayName("Value Font Size")> _
    Public Property ValFontSize() As Integer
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

    <DisplayName("Trigger Rule")> _
    Public Property TriggerRule() As String
        Get
            Return _triggerRule
        End Get
        Set(ByVal value As String)
            If _triggerRule <> value Then
                _triggerRule = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Editor(GetType(ParseHelpers.OpenFilteredFileName), GetType(System.Drawing.Design.UITypeEditor))> _
    <Description("Browse and select the image file.")> _
    <Category("")> _
    Public Property TriggerImage() As String
        Get
            Return _triggerImageFile
        End Get
        Set(ByVal value As String)
            If value <> _triggerImageFile Then
                _triggerImageFile = value
                _triggerImage?.Dispose()
                ' The name is looked up under TemplateFolder. The bounds take the bitmap's size,
                ' or fall back to 50 by 50 so the gauge keeps nonzero bounds without an image.
                If File.Exists(TemplateFolder & "\" & _triggerImageFile) Then
                    _triggerImage = New Bitmap(Path.Combine(TemplateFolder, _triggerImageFile))
                    _width = _triggerImage.Width
                    _height = _triggerImage.Height
                Else
                    _triggerImage = Nothing
                    _width = 50
                    _height = 50
                End If
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    Friend Overrides Function ToLogLine() As String
        ' Twelve fields, indices 0 to 11, in the order the rowstring constructor reads them; the
        ' notes go last with newlines encoded.
        Dim parts(11) As String
        parts(0) = GaugeTypeName
        parts(1) = GaugeName
        parts(2) = TriggerImage
        parts(3) = GaugePosition.X.ToString()
        parts(4) = GaugePosition.Y.ToString()
        parts(5) = TriggerRule
        parts(6) = ShowTriggerValue
        parts(7) = GetLogReference()
        parts(8) = ValuePosition.X.ToString()
        parts(9) = ValuePosition.Y.ToString()
        parts(10) = ValFontSize.ToString()
        parts(11) = ParseHelpers.EncodeNewlines(GetNotes())
        Return String.Join(",", parts)
    End Function

    Friend Overrides Sub DrawGauge(ByRef painter As Graphics)
        ' Nothing is drawn unless the last EvaluateRule call found the rule true.
        If _isTriggered Then
            If _triggerImage IsNot Nothing Then
                Dim rectangle As Rectangle
                Dim attributes As New ImageAttributes

                ' Make the background transparent.
                attributes.SetColorKey(Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0))

                ' The image is drawn at its own size at the image position, with no scaling to
                ' _width and _height.
                rectangle = New Rectangle(_imageX, _imageY, _triggerImage.Width, _triggerImage.Height)
                painter.DrawImage(_triggerImage, rectangle, 0, 0, _triggerImage.Width, _triggerImage.Height, GraphicsUnit.Pixel, attributes)
                attributes.Dispose()
            End If
            If _showValue Then
                ' The current value is rounded to a whole number, with Math.Round sending halves
                ' to even so 2.5 shows as 2. It is then drawn in white, centred in a 60 by 60 box
                ' at the value position.
                DrawText(painter, CStr(Math.Round(_currentValue, 0)), New RectangleF(CSng(_valueX), CSng(_valueY), 60.0F, 60.0F), _valueFontSize, Color.White, 700, StringAlignment.Center)
            End If
        End If
    End Sub

    Friend Overrides Sub Translate(ByVal dx As Integer, ByVal dy As Integer)
        MyBase.Translate(dx, dy)
        ' After the base class moves the bounds, the image is placed back at the origin so the
        ' drawn image follows the move.
        _imageX = _originX
        _imageY = _originY
    End Sub

    Friend Overrides Sub Offset(ByVal dx As Integer, ByVal dy As Integer, ByVal dWidth As Integer, ByVal dHeight As Integer)
        MyBase.Offset(dx, dy, dWidth, dHeight)
        ' Only the position is copied back; the image keeps its own size whatever width and height
        ' the base class sets.
        _imageX = _originX
        _imageY = _originY
    End Sub

    Public Sub EvaluateRule(ByVal values As Dictionary(Of String, Double))
        ' The rule is upper-cased before parsing, so names taken from it are matched in upper case
        ' against the dictionary keys and the resolved current-value name.
        Dim rule As String = TriggerRule.ToUpperInvariant()
        Dim op As String
        Dim parts() As String
        Dim result As Boolean
        Dim leftValue, rightValue As Double
        Dim leftName, rightName As String

        ' The three operator tokens are checked in turn, and the first one found decides how the
        ' rule is split; a rule containing none of them clears the trigger.
        If rule.Contains(StringResolver.Resolve(-858193782)) Then
            parts = rule.Split(New Char() {">"c})
            op = StringResolver.Resolve(-858193782)
        ElseIf rule.Contains(StringResolver.Resolve(-858193774)) Then
            parts = rule.Split(New Char() {"<"c})
            op = StringResolver.Resolve(-858193774)
        ElseIf rule.Contains(StringResolver.Resolve(-858193766)) Then
            parts = rule.Split(New Char() {"="c})
            op = StringResolver.Resolve(-858193766)
        Else
            _isTriggered = False
            Return
        End If

        ' A split that does not give exactly two parts, such as a rule with the split character
        ' twice, clears the trigger instead of comparing.
        If parts.Length <> 2 Then
            _isTriggered = False
            Return
        End If

        ' A side containing the resolved marker is a name: the marker characters are trimmed from
        ' both ends and the name is looked up in values. The special name falls back to
        ' _currentValue, and any other unknown name leaves the side at 0.
        If parts(0).Contains(StringResolver.Resolve(-858193694)) Then
            leftName = parts(0).Trim(StringResolver.Resolve(-858193686).ToCharArray())
            If Not values.TryGetValue(leftName, leftValue) Then
                If leftName = StringResolver.Resolve(-858193668) Then
                    leftValue = _currentValue
                End If
            End If
        Else
            ' Any other side must be a number; CDbl converts it with the current culture and
            ' throws on text it cannot parse.
            leftValue = CDbl(parts(0))
        End If

        ' The right side follows the same rules as the left.
        If parts(1).Contains(StringResolver.Resolve(-858193694)) Then
            rightName = parts(1).Trim(StringResolver.Resolve(-858193686).ToCharArray())
            If Not values.TryGetValue(rightName, rightValue) Then
                If rightName = StringResolver.Resolve(-858193668) Then
                    rightValue = _currentValue
                End If
            End If
        Else
            rightValue = CDbl(parts(1))
        End If

        result = False
        ' op holds one of the three tokens set above, so exactly one case runs. With a left side
        ' of 3000 and a right side of 2500, the case testing left > right gives True and the other
        ' two give False. Equality is exact on Double values.
        Select Case op
            Case StringResolver.Resolve(-858193782)
                result = leftValue > rightValue
            Case StringResolver.Resolve(-858193774)
                result = leftValue < rightValue
            Case StringResolver.Resolve(-858193766)
                result = leftValue = rightValue
        End Select
        _isTriggered = result
    End Sub

End Class

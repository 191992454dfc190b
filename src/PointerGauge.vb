' Provides the shared state and editable properties of gauges whose pointer turns about a centre:
' start angle and sweep, a value range, an optional cap image, a pen, a clip rectangle and a
' direction flag. Most setters change a field only when the new value differs, then flag a redraw
' with SetRedrawNeeded(True). Move and resize requests go first to the base class, which works on
' the square bounds. The overrides then rebuild the centre and radius from those bounds.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.IO
Imports System.Security
Imports System.Reflection
Imports System.Xml
Imports System.ComponentModel.design

''' <summary>
''' Base for round gauges placed by centre and radius. It keeps the inherited square bounds
''' (_originX, _originY, _width, _height) in step with them.
''' </summary>
MustInherit Class PointerGauge
    Inherits GaugeBase

    ''' <summary>
    ''' The centre and _radius are the placement the user edits; _originX and _originY are derived
    ''' as centre minus radius.
    ''' </summary>
    Friend _centerX As Integer
    Friend _centerY As Integer
    ''' <summary>
    ''' Single, so a radius of 12.5 gives a width of CInt(25.0) = 25, and a centre of 100 gives an
    ''' origin of CInt(87.5) = 88, since CInt rounds halves to even.
    ''' </summary>
    Friend _radius As Single
    ''' <summary>
    ''' Both angles are stored as whole degrees; the Single setters round with CInt, so 10.5 is
    ''' stored as 10.
    ''' </summary>
    Protected _startDegrees As Integer
    Protected _rotateDegrees As Integer
    Protected _clipRectangle As Rectangle
    Protected _clipEnabled As Boolean
    Protected _anticlockwise As Boolean
    ''' <summary>
    ''' The setters refuse a start above the current end and an end below the current start.
    ''' </summary>
    Protected _valueStart As Double
    Protected _valueEnd As Double
    ''' <summary>
    ''' _capImage holds the loaded bitmap; _capImageFile keeps the chosen name even when no such
    ''' file was found.
    ''' </summary>
    Protected _capImage As System.Drawing.Image
    Protected _pen As Pen
    Private _capImageFile As String

    ''' <summary>
    ''' Parameterless, so derived classes set the fields themselves.
    ''' </summary>
    Protected Sub New()
    End Sub

    Public Overrides Function GetMinimumValue() As Double
        ' With the kilo unit the range is held scaled down: a start of 2.5 reports a minimum
        ' of 2500.
        If _valueUnit = ParseHelpers.ValueUnit.Kilo Then
            Return GaugeValueStart * 1000.0
        End If
        Return GaugeValueStart
    End Function

    ''' <summary>
    ''' Uses the same scaling as GetMinimumValue: with the kilo unit, an end of 8 reports a maximum
    ''' of 8000.
    ''' </summary>
    Public Overrides Function GetMaximumValue() As Double
        If _valueUnit = ParseHelpers.ValueUnit.Kilo Then
            Return GaugeValueEnd * 1000.0
        End If
        Return GaugeValueEnd
    End Function

#Region "Properties"

    <DisplayName("Log Reference")> _
    <Description("Is the LogReference field as per your data.xml")> _
    Public Property LogReference() As String
        Get
            ' Kept in the base class log reference slot, apart from the notes.
            Return GetLogReference()
        End Get
        Set(ByVal value As String)
            If GetLogReference() <> value Then
                SetLogReference(value)
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Radius")> _
    <Description("Radius of the gauge")> _
    Public Property GaugeSize() As Single
        Get
            Return _radius
        End Get
        Set(ByVal value As Single)
            ' The square bounds follow the radius about a fixed centre: centre (100,100) with
            ' radius 40 gives origin (60,60) and a width and height of 80.
            If _radius <> value Then
                _radius = value
                _originX = CInt(_centerX - _radius)
                _originY = CInt(_centerY - _radius)
                _width = CInt(_radius * 2.0F)
                _height = CInt(_radius * 2.0F)
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Center")> _
    <Description("Location of the gauge")> _
    Public Property Location() As Point
        Get
            Return New Point(_centerX, _centerY)
        End Get
        Set(ByVal value As Point)
            ' Moving the centre shifts only the origin, while width and height stay twice the
            ' radius; centre (50,70) with radius 40 gives origin (10,30).
            If value.X <> _centerX Or value.Y <> _centerY Then
                _centerX = value.X
                _centerY = value.Y
                _originX = CInt(_centerX - _radius)
                _originY = CInt(_centerY - _radius)
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Initial angle of the gauge pointer.")> _
    <DisplayName("Starting Degrees")> _
    Public Property GaugeDegreesStart() As Single
        Get
            Return _startDegrees
        End Get
        Set(ByVal value As Single)
            ' The Single argument is compared with the stored whole number before rounding, so
            ' 30.4 counts as a change from 30 but is still stored as CInt(30.4) = 30.
            If _startDegrees <> value Then
                _startDegrees = CInt(value)
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Rotation Angle")> _
    <Description("Rotation angle of the gauge pointer.")> _
    Public Property GaugeDegreesRotate() As Single
        Get
            Return _rotateDegrees
        End Get
        Set(ByVal value As Single)
            If _rotateDegrees <> value Then
                _rotateDegrees = CInt(value)
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Minimum value measured.")> _
    <DisplayName("Value start")> _
    Public Property GaugeValueStart() As Double
        Get
            Return _valueStart
        End Get
        Set(ByVal value As Double)
            If _valueStart <> value Then
                ' A start above the current end is refused with a message and the old value stays;
                ' a start equal to the end is accepted.
                If value > _valueEnd Then
                    MsgBox(StringResolver.Resolve(-858191657))
                    Return
                End If
                _valueStart = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Description("Maximum value measured.")> _
    <DisplayName("Value end")> _
    Public Property GaugeValueEnd() As Double
        Get
            Return _valueEnd
        End Get
        Set(ByVal value As Double)
            If _valueEnd <> value Then
                ' Because an end below the start is refused, moving a range of 0 to 100 up to 200
                ' to 300 needs the end set to 300 first. Setting the start to 200 first fails
                ' because 200 is greater than 100.
                If value < _valueStart Then
                    MsgBox(StringResolver.Resolve(-858190030))
                    Return
                End If
                _valueEnd = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Editor(GetType(ParseHelpers.OpenFilteredFileName), GetType(System.Drawing.Design.UITypeEditor))> _
    <Category("")> _
    <Description("Browse and select the image file.")> _
    Public Property CapImage() As String
        Get
            Return _capImageFile
        End Get
        Set(ByVal value As String)
            If value <> _capImageFile Then
                _capImageFile = value
                ' The file name is resolved under TemplateFolder. A missing file clears the image
                ' but keeps the name.
                _capImage?.Dispose()
                If File.Exists(TemplateFolder & "\" & _capImageFile) Then
                    ' The old bitmap was disposed just above, so after this setter _capImage is
                    ' either the new bitmap or Nothing.
                    _capImage = New Bitmap(Path.Combine(TemplateFolder, _capImageFile))
                Else
                    _capImage = Nothing
                End If
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DefaultValue("")> _
    <DisplayName("Clip Region Enabled")> _
    <Description("This assists with clipping circular gauge pointers that need to be only displayed within a particular rectangle, like tall battery or tall TPS sensor style pointers. good for only showing part of the pointer in a rectangle for those pointers at an acute angle. the centre can even be hidden off the screen.")> _
    <Category("Clip Region")> _
    <TypeConverter(GetType(ParseHelpers.YesNo))> _
    Public Property ClipRegionEnabled() As String
        Get
            If _clipEnabled Then
                Return StringResolver.Resolve(-858191302)
            End If
            Return StringResolver.Resolve(-858191348)
        End Get
        Set(ByVal value As String)
            Dim enabled As Boolean = False
            ' Only the first resolved string means enabled; any other text, including empty, turns
            ' clipping off.
            If value = StringResolver.Resolve(-858191302) Then
                enabled = True
            End If
            If enabled <> _clipEnabled Then
                _clipEnabled = enabled
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <DisplayName("Clip region")> _
    <Description("Defines the rectangle.")> _
    <Category("Clip Region")> _
    Public Property ClipRegionRectangle() As Rectangle
        Get
            Return _clipRectangle
        End Get
        Set(ByVal value As Rectangle)
            ' All four fields are compared, so any change of position or size flags a redraw.
            If value.X <> _clipRectangle.X Or value.Y <> _clipRectangle.Y Or value.Width <> _clipRectangle.Width Or value.Height <> _clipRectangle.Height Then
                _clipRectangle = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category("Pointer Pen")> _
    <Description("Pen width.")> _
    <DisplayName("Pen Width")> _
    Public Property GaugePen() As Integer
        Get
            ' The pen width is Single and is shown through CInt, so a width of 2.5 shows as 2.
            Return CInt(_pen.Width)
        End Get
        Set(ByVal value As Integer)
            ' _pen must already exist, because both pen properties write straight through to it.
            _pen.Width = value
        End Set
    End Property

    <Description("Pen color.")> _
    <Category("Pointer Pen")> _
    <DisplayName("Pen Color")> _
    Public Property GaugeColor() As Color
        Get
            Return _pen.Color
        End Get
        Set(ByVal value As Color)
            _pen.Color = value
        End Set
    End Property

    <Category("")> _
    <DefaultValue("")> _
    <TypeConverter(GetType(ParseHelpers.YesNo))> _
    <Description("If you want the gauge to go backward.")> _
    Public Property IsAnticlockWise() As String
        Get
            If _anticlockwise Then
                Return StringResolver.Resolve(-858191302)
            End If
            Return StringResolver.Resolve(-858191348)
        End Get
        Set(ByVal value As String)
            Dim anticlockwise As Boolean = False
            ' As with the clip flag, only the first resolved string counts as anticlockwise;
            ' anything else means clockwise.
            If value = StringResolver.Resolve(-858191302) Then
                anticlockwise = True
            End If
            If anticlockwise <> _anticlockwise Then
                _anticlockwise = anticlockwise
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

#End Region

    Friend Overrides Sub Translate(ByVal dx As Integer, ByVal dy As Integer)
        MyBase.Translate(dx, dy)
        ' After the base class updates the square bounds, the centre is recomputed as origin plus
        ' radius; origin (65,50) with radius 40 gives centre (105,90).
        _centerX = CInt(_originX + _radius)
        _centerY = CInt(_originY + _radius)
    End Sub

    Friend Overrides Sub Offset(ByVal dx As Integer, ByVal dy As Integer, ByVal dWidth As Integer, ByVal dHeight As Integer)
        MyBase.Offset(dx, dy, dWidth, dHeight)
        ' A resized box may not be square, so the radius follows the smaller side. Width 90 and
        ' height 70 give a radius of 35.0, and the centre sits 35 in from the left and top edges
        ' of the origin.
        _radius = CSng(If(_width < _height, _width, _height) / 2)
        _centerX = CInt(_originX + _radius)
        _centerY = CInt(_originY + _radius)
    End Sub

End Class

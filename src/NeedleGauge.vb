' Draws a round dial needle whose angle follows the current value between a start value and an end
' value, with an optional clip rectangle and a centre cap image. The row constructor maps log
' fields onto the private constructor. That constructor checks the angle and value ranges, builds
' the pen from its text, and derives the base origin and size from the centre and radius.
' ToLogLine writes the fields back in the positions the constructor reads. DrawGauge turns the
' value into an angle measured clockwise from straight up.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging

<TypeConverter(GetType(NeedleGaugeConverter))> _
Friend NotInheritable Class NeedleGauge
    Inherits PointerGauge

#Region "Constructor"
    Private Sub New(ByVal GaugeName As String, ByVal LogReference As String, _
            ByVal centerX As Integer, ByVal centerY As Integer, ByVal radius As Single, ByVal DegreesStart As Integer, _
            ByVal degreesRotate As Integer, ByVal valueStart As Double, ByVal valueEnd As Double, _
            ByVal clipRectangle As Rectangle, ByVal isClipRegionEnabled As Boolean, ByVal PointerCapImage As String, _
            ByVal PointerLineData As String, ByVal IsAnticlockWise As Boolean, ByVal notes As String)

        Me.GaugeName = GaugeName
        SetLogReference(LogReference)
        SetNotes(notes)
        'Geometry
        _centerX = centerX
        _centerY = centerY
        _radius = radius
        ' The start angle must lie in (-360, 360] and the sweep in [0, 360]. Any breach throws,
        ' and construction fails.
        If DegreesStart <= -360 Or DegreesStart > 360 Then
            Throw New Exception("GaugeDegreesRotate must be > -360 AND <= 360.")
        Else
            _startDegrees = DegreesStart
        End If
        If degreesRotate < 0 Or degreesRotate > 360 Then
            Throw New Exception("GaugeDegreesStart must be >= 0 AND <= 360.")
        Else
            _rotateDegrees = degreesRotate
        End If
        ' Equal values are rejected too, so a range built here always has positive width.
        If valueStart >= valueEnd Then
            Throw New Exception("GaugeValueEnd must be > GaugeValueStart.")
        Else
            _valueStart = valueStart
            _valueEnd = valueEnd
        End If

        'PointerCap
        CapImage = PointerCapImage
        _clipRectangle = clipRectangle
        _clipEnabled = isClipRegionEnabled
        'Pointer
        _pen = ParseHelpers.ParsePen(PointerLineData)
        _anticlockwise = IsAnticlockWise

        ' The bounding square is centred on the pivot. For example, centre (200, 150) with radius
        ' 50 gives origin (150, 100) and a size of 100 x 100.
        _originX = CInt(centerX - radius)
        _originY = CInt(centerY - radius)
        _width = CInt(2.0F * radius)
        _height = _width

        'Let everyone know
        SetRedrawNeeded(False)
    End Sub

    ''' <summary>
    ''' Reads the 22 fields in the order ToLogLine writes them; 18, 19 and 21 are empty.
    ''' </summary>
    Public Sub New(ByVal rowstring() As String)
        ' CSng and CDbl parse with the current culture, matching the culture-dependent ToString
        ' calls in ToLogLine. Field 10 is the cap image, field 16 the pen text and field 17 the
        ' direction.
        Me.New(rowstring(1), rowstring(2), _
               ParseHelpers.ParseInteger(rowstring(3)), ParseHelpers.ParseInteger(rowstring(4)), CSng(rowstring(5)), _
               ParseHelpers.ParseInteger(rowstring(6)), ParseHelpers.ParseInteger(rowstring(7)), CDbl(rowstring(8)), CDbl(rowstring(9)), _
               New Rectangle(ParseHelpers.ParseInteger(rowstring(12)), ParseHelpers.ParseInteger(rowstring(13)), ParseHelpers.ParseInteger(rowstring(14)), ParseHelpers.ParseInteger(rowstring(15))), _
               ParseHelpers.IsAffirmative(rowstring(11)), rowstring(10), rowstring(16), ParseHelpers.IsAffirmative(rowstring(17)), _
               ParseHelpers.DecodeNewlines(rowstring(20)))
    End Sub
#End Region
#Region "Serializing"
    Public Overrides ReadOnly Property GaugeTypeName As String
        Get
            Return StringResolver.Resolve(-858191621)
        End Get
    End Property

    Friend Overrides Function ToLogLine() As String
        Dim values(21) As String
        values(0) = GaugeTypeName
        values(1) = GaugeName
        values(2) = LogReference
        values(3) = Location.X.ToString()
        values(4) = Location.Y.ToString()
        values(5) = GaugeSize.ToString()
        values(6) = GaugeDegreesStart.ToString()
        values(7) = GaugeDegreesRotate.ToString()
        values(8) = GaugeValueStart.ToString()
        values(9) = GaugeValueEnd.ToString()
        values(10) = CapImage
        ' This field and field 17 are read back by the row constructor through
        ' ParseHelpers.IsAffirmative.
        values(11) = ClipRegionEnabled
        values(12) = ClipRegionRectangle.X.ToString()
        values(13) = ClipRegionRectangle.Y.ToString()
        values(14) = ClipRegionRectangle.Width.ToString()
        values(15) = ClipRegionRectangle.Height.ToString()
        ' The pen is written as red, green, blue and width joined by one resolved separator, and
        ' alpha is not stored. The constructor passes this field to ParseHelpers.ParsePen.
        values(16) = String.Concat(_pen.Color.R.ToString(), StringResolver.Resolve(-858191284), _
                                   _pen.Color.G.ToString(), StringResolver.Resolve(-858191284), _
                                   _pen.Color.B.ToString(), StringResolver.Resolve(-858191284), _
                                   _pen.Width.ToString())
        values(17) = IsAnticlockWise
        values(18) = String.Empty
        values(19) = String.Empty
        values(20) = ParseHelpers.EncodeNewlines(GetNotes())
        Return String.Join(StringResolver.Resolve(-858190943), values)

    End Function

#Region "Drawing"
    Friend Overrides Sub DrawGauge(ByRef g As Graphics)

        '-- Linear ----------------------------------------------------------------------------------------
        Dim value As Double
        If _valueUnit = ParseHelpers.ValueUnit.Milli Then
            ' Milli readings are scaled down before clamping against the range; for example, 2500
            ' becomes 2.5.
            value = _currentValue * 0.001
        Else
            value = _currentValue
        End If

        ' Both ends are clamped, so the needle stays within the sweep.
        If value > _valueEnd Then value = _valueEnd
        If value < _valueStart Then value = _valueStart

        ' Anticlockwise mirrors the value within the range, measuring from _valueEnd back toward
        ' the start.
        If _anticlockwise Then
            value = _valueStart + _valueEnd - value
        End If

        Dim ratio As Double
        ' Guards the division for a zero-width range, and the needle then sits at the start angle.
        If _valueStart = _valueEnd Then
            ratio = 0
        Else
            ratio = (value - _valueStart) / (_valueEnd - _valueStart)
        End If

        ' Adding 360 before Mod keeps the result in [0, 360), because the constructor's ranges and
        ' the clamped ratio keep the sum above -360. For example, start -120, sweep 240 and ratio
        ' 0.5 give (360 + 0) Mod 360 = 0.
        Dim angle As Double = (360.0 + (_startDegrees + (ratio * _rotateDegrees))) Mod 360.0

        'Draw the pointer
        Dim x, y As Integer

        ' Converts the clockwise-from-top angle to a standard one, with Sin negated below because
        ' screen Y grows downward. Angle 0 gives 450 degrees, so cos is 0 and -sin is -1, putting
        ' the tip at (centerX, centerY - radius). Angle 90 points right.
        Dim radians As Double = ((360 - angle + 90) * Math.PI) / 180

        x = CInt(CSng(Math.Cos(radians)) * _radius + _centerX)
        y = CInt(CSng(Math.Sin(-radians)) * _radius + _centerY)

        If x < _centerX AndAlso y > _centerY Then y += 1

        ' The clip applies only to the needle line and is reset before the cap is drawn.
        If _clipEnabled Then
            g.SetClip(_clipRectangle)
        End If
        g.DrawLine(_pen, _centerX, _centerY, x, y)

        If _clipEnabled Then
            g.ResetClip()
        End If
        If _capImage IsNot Nothing Then

            Dim attr As New ImageAttributes()
            attr.SetColorKey(Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0))
            ' The cap is centred on the pivot. For example, a 20 x 20 cap at centre (100, 100) is
            ' drawn from (90, 90).
            Dim destRect As Rectangle = New Rectangle(CInt(_centerX - (_capImage.Width / 2)), CInt(_centerY - (_capImage.Height / 2)), _capImage.Width, _capImage.Height)

            g.DrawImage(_capImage, destRect, 0, 0, _capImage.Width, _capImage.Height, GraphicsUnit.Pixel, attr)
            attr.Dispose()

        End If

    End Sub

#End Region
#End Region
End Class

''' <summary>
''' Draws a bar gauge by clipping a template bitmap to the share of its height or width that the
''' current value fills, with an optional line at the peak value. A gauge is built from the fields
''' of one log line, with a check that the start value stays below the end, and ToLogLine writes
''' those fields back. Each property setter updates its private field and calls
''' SetRedrawNeeded(True) when something changed. Position and size are held both in rectBar and in
''' the base fields _originX, _originY, _width and _height, and Translate and Offset copy the base
''' fields back into rectBar. DrawGauge reads _currentValue and _peakValue from the base and sizes
''' the bar from the bitmap.
''' </summary>
<ComponentModel.TypeConverter(GetType(NumericGaugeConverter))> _
Friend NotInheritable Class PeakHoldBarGauge
	Inherits GaugeBase

	Private barImageBitmap As Image
	Private rectBar As RectangleF
	Private valueStart As Double
	Private valueEnd As Double
	Private showDirectionBar As ParseHelpers.ArrowDirection
	Private peakHoldShowLine As Boolean
	Private barPen As Pen
	Private peakHoldTimerDelay As Integer
	Private pixelStepSize As Integer
	Private barImageFilename As String

	''' <summary>
	''' Takes values that are already parsed; the public row constructor forwards to it.
	''' </summary>
	Private Sub New(ByVal name As String, ByVal _logReference As String, ByVal _barImage As String, ByVal rect As RectangleF, ByVal _valStart As Double, ByVal _valEnd As Double, ByVal _showDirection As ParseHelpers.ArrowDirection, ByVal _showPeakHold As Boolean, ByVal _barPenColor As String, ByVal _barPenWidth As Integer, ByVal _peakHoldMS As Double, ByVal _pixelStep As Integer, ByVal notes As String)
		GaugeName = name
		' Setting BarImage loads the bitmap from Program.TemplateFolder. An empty name or a missing
		' file leaves it Nothing, and then DrawGauge draws nothing.
		SetLogReference(_logReference)
		SetNotes(notes)
		BarImage = _barImage
		rectBar = rect
		showDirectionBar = _showDirection
		pixelStepSize = _pixelStep

		' The start must be strictly below the end because DrawGauge divides by valueEnd -
		' valueStart, and equal ends would give that division a zero divisor.
		If _valStart >= _valEnd Then
			Throw New Exception("_valStart >= _valEnd")
		Else
			valueStart = _valStart
			valueEnd = _valEnd
		End If
		peakHoldShowLine = _showPeakHold
		' The pen is built from a "colour,width" string. With the row constructor the colour is
		' itself three comma-separated numbers, so "255,0,0" and width 2 give "255,0,0,2".
		barPen = ParseHelpers.ParsePen(_barPenColor & "," & _barPenWidth.ToString())
		' CInt rounds to the nearest integer and sends halves to the even neighbour, so 2.5
		' becomes 2 and 3.5 becomes 4.
		peakHoldTimerDelay = CInt(_peakHoldMS)

		' The base position and size fields start out equal to rect, so rectBar and the base agree
		' until a setter, Translate or Offset changes them.
		_originX = CInt(rect.Left)
		_originY = CInt(rect.Top)
		_width = CInt(rect.Width)
		_height = CInt(rect.Height)
		' The BarImage setter above raises the redraw flag. Clearing it last leaves a freshly
		' built gauge not marked as changed.
		SetRedrawNeeded(False)
	End Sub

	''' <summary>
	''' Reads the 20 fields that ToLogLine writes: the pen colour's "R,G,B" stands as three fields
	''' (12 to 14) before the width.
	''' </summary>
	Public Sub New(ByVal rowstring() As String)
		' Index 0 is not read here. Enum.Parse throws on a direction name it does not know, CDbl
		' reads the start and end in the current culture, and only the exact text "Yes" turns the
		' peak line on.
		Me.New(rowstring(1), rowstring(2), rowstring(3), _
			   New RectangleF(ParseHelpers.ParseInteger(rowstring(4)), ParseHelpers.ParseInteger(rowstring(5)), ParseHelpers.ParseInteger(rowstring(6)), ParseHelpers.ParseInteger(rowstring(7))), _
			   CDbl(rowstring(8)), CDbl(rowstring(9)), _
			   CType([Enum].Parse(GetType(ParseHelpers.ArrowDirection), rowstring(10)), ParseHelpers.ArrowDirection), _
			   rowstring(11) = "Yes", _
			   rowstring(12) & "," & rowstring(13) & "," & rowstring(14), ParseHelpers.ParseInteger(rowstring(15)), _
			   ParseHelpers.ParseInteger(rowstring(16)), ParseHelpers.ParseInteger(rowstring(17)), _
			   ParseHelpers.DecodeNewlines(rowstring(18)))
	End Sub

#Region "    Properties & Methods"
	Public Overrides Function GetMinimumValue() As Double
		' This is the same start that DrawGauge clamps the value to.
		Return GaugeValueStart
	End Function

	Public Overrides Function GetMaximumValue() As Double
		Return GaugeValueEnd
	End Function

	Public Overrides ReadOnly Property GaugeTypeName() As String
		Get
			' ToLogLine writes this name as the first field.
			Return "barShape"
		End Get
	End Property

	''' <summary>
	'''     Is the LogReference field as per your data.xml
	''' </summary>
	<ComponentModel.DisplayName("Log Reference")> _
	<ComponentModel.Description("Is the LogReference field as per your data.xml")> _
	Public Property LogReference() As String
		Get
			Return GetLogReference()
		End Get
		Set(ByVal value As String)
			If GetLogReference() <> value Then
				SetLogReference(value)
				SetRedrawNeeded(True)
			End If
		End Set
	End Property

	''' <summary>
	'''     Location of the gauge
	''' </summary>
	<ComponentModel.Description("Location of the gauge")> _
	<ComponentModel.DisplayName("Center")> _
	Public Property Location() As Point
		Get
			' CInt rounds rectBar's single-precision position to whole pixels.
			Return New Point(CInt(rectBar.X), CInt(rectBar.Y))
		End Get
		Set(ByVal value As Point)
			If value.X <> rectBar.X Or value.Y <> rectBar.Y Then
				rectBar.X = value.X
				rectBar.Y = value.Y
				' The base origin fields are kept equal to rectBar because Translate and Offset
				' copy them back, and a mismatch would undo the move.
				_originX = value.X
				_originY = value.Y
				SetRedrawNeeded(True)
			End If
		End Set
	End Property

	''' <summary>
	'''     Size of the gauge
	''' </summary>
	<ComponentModel.DisplayName("Gauge Size")> _
	<ComponentModel.Description("Size of the gauge")> _
	Public Property GaugeSize() As Size
		Get
			Return New Size(_width, _height)
		End Get
		Set(ByVal value As Size)
			' Unlike Location, this setter raises the flag even when the size is unchanged.
			' DrawGauge takes the image and clip sizes from the bitmap, so these values change the
			' stored size rather than the drawn one.
			rectBar.Width = value.Width
			rectBar.Height = value.Height
			_width = value.Width
			_height = value.Height
			SetRedrawNeeded(True)
		End Set
	End Property

	''' <summary>
	'''     Minimum value measured.
	''' </summary>
	<ComponentModel.Description("Minimum value measured.")> _
	<ComponentModel.DisplayName("Value start")> _
	Public Property GaugeValueStart() As Double
		Get
			Return valueStart
		End Get
		Set(ByVal value As Double)
			' The constructor's rule holds here too: the start stays below the end.
			If value >= valueEnd Then
				Throw New Exception("_valStart >= _valEnd")
			End If
			If valueStart <> value Then
				valueStart = value
				SetRedrawNeeded(True)
			End If
		End Set
	End Property

	''' <summary>
	'''     Maximum value measured.
	''' </summary>
	<ComponentModel.DisplayName("Value end")> _
	<ComponentModel.Description("Maximum value measured.")> _
	Public Property GaugeValueEnd() As Double
		Get
			Return valueEnd
		End Get
		Set(ByVal value As Double)
			' An end equal to the start is also rejected, for example start 10 and end 10.
			If value <= valueStart Then
				Throw New Exception("_valStart >= _valEnd")
			End If
			If valueEnd <> value Then
				valueEnd = value
				SetRedrawNeeded(True)
			End If
		End Set
	End Property

	''' <summary>
	'''     Show direction. Most common is that the bar goes upwards, or to the right.
	''' </summary>
	<ComponentModel.TypeConverter(GetType(ParseHelpers.Direction))> _
	<ComponentModel.Description("Most common is that the bar goes upwards, or to the right.")> _
	<ComponentModel.Category("")> _
	<ComponentModel.DefaultValue("")> _
	Public Property ShowDirection() As String
		Get
			Return showDirectionBar.ToString()
		End Get
		Set(ByVal value As String)
			Dim newShowDirection As ParseHelpers.ArrowDirection
			' Any text other than the four names leaves newShowDirection at the enum's default
			' value, which is then compared and stored like a real choice.
			Select Case value
				Case "Up"
					newShowDirection = ParseHelpers.ArrowDirection.Up
				Case "Down"
					newShowDirection = ParseHelpers.ArrowDirection.Down
				Case "Right"
					newShowDirection = ParseHelpers.ArrowDirection.Right
				Case "Left"
					newShowDirection = ParseHelpers.ArrowDirection.Left
			End Select
			If newShowDirection <> showDirectionBar Then
				showDirectionBar = newShowDirection
				SetRedrawNeeded(True)
			End If
		End Set
	End Property

	''' <summary>
	'''     Pen color.
	''' </summary>
	<ComponentModel.DisplayName("Pen Color")> _
	<ComponentModel.Category("Peak Hold Line")> _
	<ComponentModel.Description("Pen color.")> _
	Public Property PenColor() As Color
		Get
			Return barPen.Color
		End Get
		Set(ByVal value As Color)
			' The pen is changed in place, so the next DrawGauge uses the new colour. ToLogLine
			' saves only the red, green and blue components, so alpha is not written.
			barPen.Color = value
			SetRedrawNeeded(True)
		End Set
	End Property

	''' <summary>
	'''     Pen width.
	''' </summary>
	<ComponentModel.Description("Pen width.")> _
	<ComponentModel.DisplayName("Pen Width")> _
	<ComponentModel.Category("Peak Hold Line")> _
	Public Property PenWidth() As Integer
		Get
			Return CInt(barPen.Width)
		End Get
		Set(ByVal value As Integer)
			' As with PenColor, the flag is raised even when the width is unchanged.
			barPen.Width = value
			SetRedrawNeeded(True)
		End Set
	End Property

	''' <summary>
	'''     Show peak hold line.
	''' </summary>
	<ComponentModel.TypeConverter(GetType(ParseHelpers.YesNo))> _
	<ComponentModel.DefaultValue("")> _
	<ComponentModel.Category("Peak Hold Line")> _
	<ComponentModel.Description("Show peak hold line.")> _
	Public Property ToShowPeakHoldLine() As String
		Get
			If peakHoldShowLine Then
				Return "Yes"
			End If
			Return "No"
		End Get
		Set(ByVal value As String)
			Dim newShowPeakHold As Boolean = False
			' The test is case-sensitive, so "yes" or any other text turns the line off.
			If value = "Yes" Then
				newShowPeakHold = True
			End If
			If newShowPeakHold <> peakHoldShowLine Then
				peakHoldShowLine = newShowPeakHold
				SetRedrawNeeded(True)
			End If
		End Set
	End Property

	''' <summary>
	'''     Milliseconds.
	''' </summary>
	<ComponentModel.Description("Milliseconds.")> _
	<ComponentModel.DisplayName("Peak hold delay")> _
	<ComponentModel.Category("Peak Hold Line")> _
	Public Property PeakHoldMS() As Integer
		Get
			Return peakHoldTimerDelay
		End Get
		Set(ByVal value As Integer)
			If peakHoldTimerDelay <> value Then
				peakHoldTimerDelay = value
				SetRedrawNeeded(True)
			End If
		End Set
	End Property

	''' <summary>
	'''     Increment/decrement in pixels as gauge changes by 1 unit.
	''' </summary>
	<ComponentModel.Description("Increment/decrement in pixels as gauge changes by 1 unit.")> _
	<ComponentModel.DisplayName("Pixel step")> _
	Public Property PixelStep() As Integer
		Get
			Return pixelStepSize
		End Get
		Set(ByVal value As Integer)
			If pixelStepSize <> value Then
				pixelStepSize = value
				SetRedrawNeeded(True)
			End If
		End Set
	End Property

	''' <summary>
	'''     Browse and select the image file.
	''' </summary>
	<ComponentModel.Category("")> _
	<ComponentModel.Description("Browse and select the image file.")> _
	<ComponentModel.Editor(GetType(ParseHelpers.OpenFilteredFileName), GetType(System.Drawing.Design.UITypeEditor))> _
	Public Property BarImage() As String
		Get
			Return barImageFilename
		End Get
		Set(ByVal value As String)
			' In Visual Basic string comparison Nothing equals the empty string, so setting "" on
			' a gauge that has no image name changes nothing and loads nothing.
			If value <> barImageFilename Then
				barImageFilename = value
				' The old bitmap is disposed before the reference is replaced, whether or not the
				' new file exists.
				barImageBitmap?.Dispose()
				If System.IO.File.Exists(Program.TemplateFolder & "\" & barImageFilename) Then
					barImageBitmap = New Bitmap(System.IO.Path.Combine(Program.TemplateFolder, barImageFilename))
				Else
					barImageBitmap = Nothing
				End If
				SetRedrawNeeded(True)
			End If
		End Set
	End Property

	Friend Overrides Function ToLogLine() As String
		' Indexes 0 to 17 give 18 slots. Slot 17 is never assigned, and String.Join writes it as
		' empty text. The colour's three components are joined into part 12 with commas.
		Dim parts(17) As String
		parts(0) = GaugeTypeName
		parts(1) = GaugeName
		parts(2) = LogReference
		parts(3) = BarImage
		parts(4) = Location.X.ToString()
		parts(5) = Location.Y.ToString()
		parts(6) = GaugeSize.Width.ToString()
		parts(7) = GaugeSize.Height.ToString()
		parts(8) = GaugeValueStart.ToString()
		parts(9) = GaugeValueEnd.ToString()
		parts(10) = ShowDirection
		parts(11) = ToShowPeakHoldLine
		parts(12) = barPen.Color.R.ToString() & "," & barPen.Color.G.ToString() & "," & barPen.Color.B.ToString()
		parts(13) = barPen.Width.ToString()
		parts(14) = PeakHoldMS.ToString()
		parts(15) = PixelStep.ToString()
		parts(16) = ParseHelpers.EncodeNewlines(GetNotes())
		' The separator between parts comes from StringResolver.Resolve.
		Return String.Join(StringResolver.Resolve(-858190943), parts)
	End Function

	Friend Overrides Sub DrawGauge(ByRef g As Graphics)
		' peakFraction is computed only when the peak line is shown; otherwise it keeps its
		' default of 0 and no line is drawn.
		Dim peakFraction As Double
		' Both ends are clamped, so the fraction stays within 0 and 1.
		Dim value As Double = _currentValue
		If value > valueEnd Then
			value = valueEnd
		End If
		If value < valueStart Then
			value = valueStart
		End If
		' With no bitmap loaded nothing is drawn at all, not even the peak line.
		If barImageBitmap IsNot Nothing Then
			Dim attributes As Imaging.ImageAttributes
			' For example, start 0, end 200 and value 50 give 0.25, and a value of 250 is clamped
			' to 200 and gives 1.
			Dim fraction As Double = (value - valueStart) / (valueEnd - valueStart)
			If peakHoldShowLine Then
				peakFraction = (_peakValue - valueStart) / (valueEnd - valueStart)
			End If
			attributes = New Imaging.ImageAttributes()
			' Because the low and high keys are the same, only pixels that are exactly pure red
			' (255, 0, 0) are drawn transparent.
			attributes.SetColorKey(Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0))
			Select Case showDirectionBar
				Case ParseHelpers.ArrowDirection.Up
					' Only the Up direction applies the pixel step, and a step of 0 or 1 keeps the
					' smooth fraction. With height 100, step 4 and fraction 0.37, the step is 25
					' pixels and 37 Mod 25 = 12, so (37 - 12) / 100 = 0.25.
					If pixelStepSize > 1 Then
						' The filled height is cut down to a whole number of steps, then taken back
						' to a fraction of the image height.
						fraction = (barImageBitmap.Height * fraction - barImageBitmap.Height * fraction Mod (CDbl(barImageBitmap.Height) / CDbl(pixelStepSize))) / barImageBitmap.Height
					End If
					' The clip keeps the bottom share of the bar. With height 100 and fraction
					' 0.25 it starts 75 pixels below rectBar.Y and is 25 high, and the whole image
					' drawn next shows only inside it.
					g.SetClip(New Rectangle(CInt(rectBar.X), CInt(rectBar.Y + barImageBitmap.Height * (1.0 - fraction)), barImageBitmap.Width, CInt(barImageBitmap.Height * fraction)))
					g.DrawImage(barImageBitmap, New Rectangle(CInt(rectBar.X), CInt(rectBar.Y), barImageBitmap.Width, barImageBitmap.Height), 0, 0, barImageBitmap.Width, barImageBitmap.Height, GraphicsUnit.Pixel, attributes)
					' The clip is reset to the fixed 480 by 272 rectangle at the origin so that
					' later drawing on g is not cut to the bar.
					g.SetClip(New Rectangle(0, 0, 480, 272))
					' A peak of 0 or below draws no line.
					If peakHoldShowLine AndAlso _peakValue > 0 Then
						g.DrawLine(barPen, New PointF(rectBar.X, CSng(rectBar.Y + barImageBitmap.Height * (1.0 - peakFraction))), New PointF(rectBar.X + barImageBitmap.Width, CSng(rectBar.Y + barImageBitmap.Height * (1.0 - peakFraction))))
					End If
				Case ParseHelpers.ArrowDirection.Down
					' Down keeps the top share of the image, so the fill grows downward from
					' rectBar.Y and the peak line sits peakFraction of the height below the top.
					g.SetClip(New Rectangle(CInt(rectBar.X), CInt(rectBar.Y), barImageBitmap.Width, CInt(barImageBitmap.Height * fraction)))
					g.DrawImage(barImageBitmap, New Rectangle(CInt(rectBar.X), CInt(rectBar.Y), barImageBitmap.Width, barImageBitmap.Height), 0, 0, barImageBitmap.Width, barImageBitmap.Height, GraphicsUnit.Pixel, attributes)
					g.SetClip(New Rectangle(0, 0, 480, 272))
					If peakHoldShowLine AndAlso _peakValue > 0 Then
						g.DrawLine(barPen, New PointF(rectBar.X, CSng(rectBar.Y + barImageBitmap.Height * peakFraction)), New PointF(rectBar.X + barImageBitmap.Width, CSng(rectBar.Y + barImageBitmap.Height * peakFraction)))
					End If
				Case ParseHelpers.ArrowDirection.Left
					' Left mirrors Up sideways: the visible band starts at the right edge and
					' reaches left by fraction of the width.
					g.SetClip(New Rectangle(CInt(rectBar.X + barImageBitmap.Width * (1.0 - fraction)), CInt(rectBar.Y), CInt(barImageBitmap.Width * fraction), barImageBitmap.Height))
					g.DrawImage(barImageBitmap, New Rectangle(CInt(rectBar.X), CInt(rectBar.Y), barImageBitmap.Width, barImageBitmap.Height), 0, 0, barImageBitmap.Width, barImageBitmap.Height, GraphicsUnit.Pixel, attributes)
					g.SetClip(New Rectangle(0, 0, 480, 272))
					If peakHoldShowLine AndAlso _peakValue > 0 Then
						g.DrawLine(barPen, New PointF(CSng(rectBar.X + barImageBitmap.Width * (1.0 - peakFraction)), rectBar.Y), New PointF(CSng(rectBar.X + barImageBitmap.Width * (1.0 - peakFraction)), rectBar.Y + barImageBitmap.Height))
					End If
				Case ParseHelpers.ArrowDirection.Right
					' Right keeps the left share of the width, starting at rectBar.X.
					g.SetClip(New Rectangle(CInt(rectBar.X), CInt(rectBar.Y), CInt(barImageBitmap.Width * fraction), barImageBitmap.Height))
					g.DrawImage(barImageBitmap, New Rectangle(CInt(rectBar.X), CInt(rectBar.Y), barImageBitmap.Width, barImageBitmap.Height), 0, 0, barImageBitmap.Width, barImageBitmap.Height, GraphicsUnit.Pixel, attributes)
					g.SetClip(New Rectangle(0, 0, 480, 272))
					If peakHoldShowLine AndAlso _peakValue > 0 Then
						g.DrawLine(barPen, New PointF(CSng(rectBar.X + barImageBitmap.Width * peakFraction), rectBar.Y), New PointF(CSng(rectBar.X + barImageBitmap.Width * peakFraction), rectBar.Y + barImageBitmap.Height))
					End If
			End Select
			' The attributes are disposed after whichever case ran. A direction that matches no
			' case draws nothing but still reaches this line.
			attributes.Dispose()
		End If
	End Sub

	Friend Overrides Sub Translate(ByVal dx As Integer, ByVal dy As Integer)
		' After the base call, rectBar takes its position from _originX and _originY, so whatever
		' the base leaves in those fields becomes the drawing position.
		MyBase.Translate(dx, dy)
		rectBar.X = _originX
		rectBar.Y = _originY
	End Sub

	Friend Overrides Sub Offset(ByVal dx As Integer, ByVal dy As Integer, ByVal dWidth As Integer, ByVal dHeight As Integer)
		' As in Translate, rectBar is rebuilt from the base origin and size fields after the base
		' call, which keeps the two copies of the geometry equal.
		MyBase.Offset(dx, dy, dWidth, dHeight)
		rectBar.X = _originX
		rectBar.Y = _originY
		rectBar.Width = _width
		rectBar.Height = _height
	End Sub
#End Region


End Class

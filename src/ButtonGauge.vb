Imports System.ComponentModel
Imports System.Drawing.Imaging

''' <summary>
''' The property grid expands this gauge through AxisElementConverter.
''' </summary>
<TypeConverter(GetType(AxisElementConverter))> _
NotInheritable Class ButtonGauge
    Inherits ButtonGaugeBase

    Friend _actionName As String

    ''' <summary>
    ''' The click rectangle doubles as the gauge bounds: left and top become the origin, width goes
    ''' to _width and height to _height.
    ''' </summary>
    Private Sub New(ByVal sName As String, ByVal sImage As String, ByVal sAction As String, ByVal clickRect As RectangleF, ByVal imageOffsetX As Integer, ByVal imageOffsetY As Integer, ByVal sNotes As String)

        Me.GaugeName = sName
        SetLogReference(String.Empty)
        SetNotes(sNotes)
        ButtonImage = sImage
        _actionName = sAction
        _clickRect = clickRect
        _imageOffsetX = imageOffsetX
        _imageOffsetY = imageOffsetY
        _originX = CInt(clickRect.Left)
        _originY = CInt(clickRect.Top)
        _width = CInt(clickRect.Width)
        _height = CInt(clickRect.Height)
        ' Clear the flag set by the property assignments above, since building the gauge is not an
        ' edit.
        SetRedrawNeeded(False)

    End Sub

    ''' <summary>Reads the 12 fields in the order ToLogLine writes them; field 11 is empty.</summary>
    Public Sub New(ByVal rowstring() As String)
        Me.New(rowstring(1), rowstring(2), rowstring(3), _
               New RectangleF(ParseHelpers.ParseInteger(rowstring(4)), ParseHelpers.ParseInteger(rowstring(5)), ParseHelpers.ParseInteger(rowstring(6)), ParseHelpers.ParseInteger(rowstring(7))), _
               ParseHelpers.ParseInteger(rowstring(8)), ParseHelpers.ParseInteger(rowstring(9)), ParseHelpers.DecodeNewlines(rowstring(10)))
    End Sub

    Public Overrides ReadOnly Property GaugeTypeName() As String
        Get
            Return StringResolver.Resolve(-858191018)
        End Get
    End Property

    <TypeConverter(GetType(ParseHelpers.ActionName))> _
    <Description("Action to be performed when button is clicked.")> _
    <DisplayName("Action Name")> _
    Public Property ActionName() As String
        Get
            Return _actionName
        End Get
        Set(ByVal value As String)
            ' Only a real change marks the gauge for redraw.
            If _actionName <> value Then
                _actionName = value
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    Friend Overrides Function ToLogLine() As String

        ' Eleven fields are filled (0 to 10); parts(11) stays Nothing, which String.Join writes as
        ' empty, so the line ends with a comma.
        Dim parts(11) As String
        parts(0) = GaugeTypeName
        parts(1) = GaugeName
        parts(2) = ButtonImage
        parts(3) = ActionName
        parts(4) = ClickArea.X.ToString()
        parts(5) = ClickArea.Y.ToString()
        parts(6) = ClickArea.Width.ToString()
        parts(7) = ClickArea.Height.ToString()
        parts(8) = LabelPosition.X.ToString()
        parts(9) = LabelPosition.Y.ToString()
        ' Encoding keeps the notes on a single line.
        parts(10) = ParseHelpers.EncodeNewlines(GetNotes())
        Return String.Join(",", parts)

    End Function

    Friend Overrides Sub DrawGauge(ByRef painter As Graphics)
        If _buttonBitmap IsNot Nothing Then
            Dim rectangle As Rectangle
            ' Pure red (255,0,0) is the colour key, so every red pixel in the image becomes
            ' transparent, not only the background.
            Dim attributes As New ImageAttributes

            ' Make the background transparent.
            attributes.SetColorKey(Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0))

            ' Pick the destination rectangle.
            rectangle = New Rectangle(CInt(_clickRect.X + _imageOffsetX), CInt(_clickRect.Y + _imageOffsetY), _buttonBitmap.Width, _buttonBitmap.Height)

            ' The bitmap is drawn at its own size, shifted from the click area by the image
            ' offsets; the click area size does not scale it.
            painter.DrawImage(_buttonBitmap, rectangle, 0, 0, _buttonBitmap.Width, _buttonBitmap.Height, GraphicsUnit.Pixel, attributes)
            attributes.Dispose()
        End If
    End Sub

End Class

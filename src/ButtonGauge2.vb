' Defines a push-button gauge that is rebuilt from one delimited log row, written back to one, and
' paints only its button bitmap. The row constructor feeds the private constructor. That
' constructor assigns the image through ButtonImage so the base class loads the bitmap, and copies
' the click rectangle into the origin and size fields that the base move and resize code works on.
' ToLogLine writes the same field positions the row constructor reads. DrawGauge places the bitmap
' at the click area's corner, shifted by the image offset.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging

<TypeConverter(GetType(GaugeOptionsConverter))> _
Friend NotInheritable Class ButtonGauge2
    Inherits ButtonGaugeBase

    Friend _templateFileName As String

#Region "Constructor"
    Private Sub New(ByVal newGaugeName As String, ByVal newButtonImage As String, ByVal TemplateFile As String, ByVal clickRect As RectangleF, ByVal imageOffsetX As Integer, ByVal imageOffsetY As Integer, ByVal notes As String)

        GaugeName = newGaugeName
        ' A push button is given an empty log reference, and ToLogLine writes no log-reference
        ' field.
        SetLogReference(String.Empty)
        SetNotes(notes)
        ' Assigned through the property rather than the field, so the bitmap is loaded from the
        ' template folder right away.
        ButtonImage = newButtonImage
        _templateFileName = TemplateFile
        _clickRect = clickRect
        _imageOffsetX = imageOffsetX
        _imageOffsetY = imageOffsetY

        ' CInt rounds each float edge half to even, so a click rectangle at X 10.5 gives _originX
        ' 10.
        _originX = CInt(clickRect.Left)
        _originY = CInt(clickRect.Top)
        _width = CInt(clickRect.Width)
        _height = CInt(clickRect.Height)

        ' Cleared last because the ButtonImage assignment above flags a redraw, and a freshly
        ' loaded gauge should not start out flagged.
        SetRedrawNeeded(False)
    End Sub

    ''' <summary>Reads the 12 fields in the order ToLogLine writes them; field 11 is empty.</summary>
    Public Sub New(ByVal rowstring() As String)
        ' Field 0, the type name, is not read here. A row with fewer than 11 fields throws
        ' IndexOutOfRangeException at rowstring(10).
        Me.New(rowstring(1), rowstring(2), rowstring(3), _
               New RectangleF(ParseHelpers.ParseInteger(rowstring(4)), ParseHelpers.ParseInteger(rowstring(5)), ParseHelpers.ParseInteger(rowstring(6)), ParseHelpers.ParseInteger(rowstring(7))), _
               ParseHelpers.ParseInteger(rowstring(8)), ParseHelpers.ParseInteger(rowstring(9)), ParseHelpers.DecodeNewlines(rowstring(10)))
    End Sub
#End Region
#Region "Properties"
    Public Overrides ReadOnly Property GaugeTypeName As String
        Get
            Return "HTML5 Push Button"
        End Get
    End Property

    <DisplayName("Template File Name")> _
    <Description("Template File Name.")> _
    Public Property TemplateFileName As String
        Get
            Return _templateFileName
        End Get
        Set(ByVal Value As String)
            ' Redraw is flagged only on an actual change.
            If _templateFileName <> Value Then
                _templateFileName = Value

                SetRedrawNeeded(True)
            End If
        End Set
    End Property

#End Region
#Region "Serializing and drawing"
    Friend Overrides Function ToLogLine() As String
        ' values(11) is never assigned, and String.Join writes Nothing as an empty string, which
        ' gives the empty twelfth field.
        Dim values(11) As String
        values(0) = GaugeTypeName
        values(1) = GaugeName
        values(2) = ButtonImage
        values(3) = _templateFileName
        values(4) = ClickArea.X.ToString()
        values(5) = ClickArea.Y.ToString()
        values(6) = ClickArea.Width.ToString()
        values(7) = ClickArea.Height.ToString()
        ' LabelPosition returns the image offset, which the row constructor reads back from fields
        ' 8 and 9.
        values(8) = LabelPosition.X.ToString()
        values(9) = LabelPosition.Y.ToString()
        values(10) = ParseHelpers.EncodeNewlines(GetNotes())
        Return String.Join(StringResolver.Resolve(-858190943), values)

    End Function

    Friend Overrides Sub DrawGauge(ByRef g As Graphics)

        'Paint just button
        If _buttonBitmap IsNot Nothing Then
            'Print the transparent image
            Dim attr As New ImageAttributes()
            ' Low and high keys are both pure red, so only pixels of exactly (255, 0, 0) become
            ' transparent.
            attr.SetColorKey(Color.FromArgb(255, 0, 0), Color.FromArgb(255, 0, 0))
            ' For example, a click area at (10, 20) with offset (5, -3) draws the bitmap at (15,
            ' 17), at the bitmap's own pixel size.
            Dim destRect As Rectangle = New Rectangle(CInt(_clickRect.X + _imageOffsetX), CInt(_clickRect.Y + _imageOffsetY), _buttonBitmap.Width, _buttonBitmap.Height)
            g.DrawImage(_buttonBitmap, destRect, 0, 0, _buttonBitmap.Width, _buttonBitmap.Height, GraphicsUnit.Pixel, attr)
            attr.Dispose()
        End If
    End Sub
#End Region
End Class

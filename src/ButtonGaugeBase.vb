' Holds the state shared by button gauges: a float click rectangle, an image offset and a bitmap
' loaded from the template folder. Setting ClickArea also writes its values into the base origin
' and size fields. Translate and Offset copy those fields back after the base class moves or
' resizes, so the hit area and the drawing position stay in step.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.IO

Friend MustInherit Class ButtonGaugeBase
    Inherits GaugeBase

#Region "Properties"
    ''' <summary>
    ''' Kept as floats but exposed through ClickArea as a rounded Rectangle.
    ''' </summary>
    Friend _clickRect As RectangleF
    Friend _imageOffsetX As Integer
    Friend _imageOffsetY As Integer
    ''' <summary>
    ''' Replaced and the old one disposed each time ButtonImage changes; Nothing when the file was
    ''' not found.
    ''' </summary>
    Protected _buttonBitmap As Bitmap
    Private _buttonImage As String

    <Description("Click area of the button")> _
    <Category("Click")> _
    <DisplayName("Button Click")> _
    Public Property ClickArea As Rectangle
        Get
            Return New Rectangle(CInt(_clickRect.X), CInt(_clickRect.Y), CInt(_clickRect.Width), CInt(_clickRect.Height))
        End Get
        Set(ByVal value As Rectangle)
            ' Integer parts are compared with the float fields, so a fractional rectangle counts
            ' as changed even when its rounded value matches.
            If value.X <> _clickRect.X Or value.Y <> _clickRect.Y Or value.Width <> _clickRect.Width Or value.Height <> _clickRect.Height Then
                _clickRect = value
                _originX = value.X
                _originY = value.Y
                _width = value.Width
                _height = value.Height
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Category("Offset")> _
    <DisplayName("Offset")> _
    Public Property LabelPosition As Point
        Get
            ' The offset is added to the click rectangle's corner when a derived gauge draws its
            ' bitmap.
            Return New Point(_imageOffsetX, _imageOffsetY)
        End Get
        Set(ByVal value As Point)
            If value.X <> _imageOffsetX Or value.Y <> _imageOffsetY Then
                _imageOffsetX = value.X
                _imageOffsetY = value.Y
                SetRedrawNeeded(True)
            End If
        End Set
    End Property

    <Editor(GetType(ParseHelpers.OpenFilteredFileName), GetType(UITypeEditor))> _
    <Category("")> _
    <Description("Browse and select the image file.")> _
    Public Property ButtonImage As String
        Get
            Return _buttonImage
        End Get
        Set(ByVal Value As String)
            If Value <> _buttonImage Then
                _buttonImage = Value

                ' Resolved relative to Program.TemplateFolder. A missing file clears the bitmap, and
                ' nothing is drawn.
                _buttonBitmap?.Dispose()
                If File.Exists(Program.TemplateFolder & "\" & _buttonImage) Then
                    _buttonBitmap = New Bitmap(Path.Combine(Program.TemplateFolder, _buttonImage))
                Else
                    _buttonBitmap = Nothing
                End If
                SetRedrawNeeded(True)
            End If
        End Set
    End Property
#End Region

#Region "Moving and resizing"
    ''' <summary>
    ''' Only the position left by MyBase.Translate is copied back; the click rectangle's size is
    ''' left as it was.
    ''' </summary>
    Friend Overrides Sub Translate(ByVal dx As Integer, ByVal dy As Integer)
        MyBase.Translate(dx, dy)
        _clickRect.X = _originX
        _clickRect.Y = _originY
    End Sub

    ''' <summary>
    ''' Width and height are copied too, since Offset carries size deltas as well as a move.
    ''' </summary>
    Friend Overrides Sub Offset(ByVal dx As Integer, ByVal dy As Integer, ByVal dWidth As Integer, ByVal dHeight As Integer)
        MyBase.Offset(dx, dy, dWidth, dHeight)
        _clickRect.X = _originX
        _clickRect.Y = _originY
        _clickRect.Width = _width
        _clickRect.Height = _height
    End Sub
#End Region
End Class

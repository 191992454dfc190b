Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.IO

''' <summary>
''' Base for image buttons. The click rectangle doubles as the gauge bounds, and the image is placed
''' at an offset inside it.
''' </summary>
Friend MustInherit Class ButtonGaugeBase
    Inherits GaugeBase

#Region "Property"
    Friend _clickRect As RectangleF
    Friend _labelOffsetX As Integer
    Friend _labelOffsetY As Integer
    Protected _buttonBitmap As Bitmap
    Private _buttonImage As String

    <Description("Click area of the button")> _
    <Category("Click")> _
    <DisplayName("Button Click")> _
    Public Property ClickArea As Rectangle
        Get
            Dim ret As Rectangle = New Rectangle(CInt(_clickRect.X), CInt(_clickRect.Y), CInt(_clickRect.Width), CInt(_clickRect.Height))
            Return ret
        End Get
        Set(ByVal value As Rectangle)
            ' Compares the float fields against integer input, so any whole-pixel change triggers
            ' an update.
            If value.X <> _clickRect.X Or value.Y <> _clickRect.Y Or value.Width <> _clickRect.Width Or value.Height <> _clickRect.Height Then
                _clickRect = value
                ' The base origin and size fields mirror the click area, so base Translate and
                ' Offset move the button with it.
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
            ' Offset of the button image from the click area's top-left, not an absolute point.
            Dim ret As Point = New Point(_labelOffsetX, _labelOffsetY)
            Return ret
        End Get
        Set(ByVal value As Point)
            If value.X <> _labelOffsetX Or value.Y <> _labelOffsetY Then
                _labelOffsetX = value.X
                _labelOffsetY = value.Y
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

#Region "Paste"
    Friend Overrides Sub Translate(ByVal OffsetLeft As Integer, ByVal OffsetTop As Integer)
        MyBase.Translate(OffsetLeft, OffsetTop)
        ' Resyncs the click area from the origin after the base call, keeping the two identical.
        _clickRect.X = _originX
        _clickRect.Y = _originY
    End Sub

    Friend Overrides Sub Offset(ByVal OffsetWidth As Integer, ByVal OffsetHeight As Integer, ByVal OffsetLeft As Integer, ByVal OffsetTop As Integer)
        MyBase.Offset(OffsetWidth, OffsetHeight, OffsetLeft, OffsetTop)
        _clickRect.X = _originX
        _clickRect.Y = _originY
        _clickRect.Width = _width
        _clickRect.Height = _height
    End Sub
#End Region
End Class

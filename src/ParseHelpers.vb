Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.IO
Imports System.Windows.Forms.Design

''' <summary>
''' Types, property-grid converters and editors, and the field parsers that the gauges and the
''' canvas share when they read and write template lines.
''' </summary>
Friend Module ParseHelpers

    Private Const PictureFilter As String = "Pictures (*.bmp;*.png;*.jpg;*.jpeg;*.gif)|*.bmp;*.png;*.jpg;*.jpeg;*.gif|All files (*.*)|*.*"

    ''' <summary>The part of a gauge's rectangle that a mouse press picked.</summary>
    Friend Enum HitZone
        Whole
        North
        South
        West
        East
        NorthWest
        NorthEast
        SouthWest
        SouthEast
    End Enum

    Friend Enum ArrowDirection
        Up
        Down
        Right
        Left
    End Enum

    ''' <summary>The unit that SetLogReference reads from a gauge's log reference.</summary>
    Friend Enum ValueUnit
        None
        Milli
        Kilo
        Mega
    End Enum

    ''' <summary>
    ''' The three PeakOptions choices: "No", "Yes" and "Current Value".
    ''' </summary>
    Friend Enum PeakMode
        None
        Show
        CurrentValue
    End Enum

    Friend Structure ParsedSetting
        Public Mode As PeakMode
        Public Enabled As Boolean
    End Structure

    ''' <summary>The text layout that one labelled gauge hands on to another.</summary>
    Friend NotInheritable Class TextLayoutOptions
        Private _labelFontSize As Integer
        Private _valueFontSize As Integer
        Private _peakFontSize As Integer
        Private _unitsFontSize As Integer
        Private _valueAlignment As StringAlignment
        Private _peakAlignment As StringAlignment

        Public Function GetLabelFontSize() As Integer
            Return _labelFontSize
        End Function
        Public Sub SetLabelFontSize(ByVal value As Integer)
            _labelFontSize = value
        End Sub
        Public Function GetValueFontSize() As Integer
            Return _valueFontSize
        End Function
        Public Sub SetValueFontSize(ByVal value As Integer)
            _valueFontSize = value
        End Sub
        Public Function GetPeakFontSize() As Integer
            Return _peakFontSize
        End Function
        Public Sub SetPeakFontSize(ByVal value As Integer)
            _peakFontSize = value
        End Sub
        Public Function GetUnitsFontSize() As Integer
            Return _unitsFontSize
        End Function
        Public Sub SetUnitsFontSize(ByVal value As Integer)
            _unitsFontSize = value
        End Sub
        Public Function GetValueAlignment() As StringAlignment
            Return _valueAlignment
        End Function
        Public Sub SetValueAlignment(ByVal value As StringAlignment)
            _valueAlignment = value
        End Sub
        Public Function GetPeakAlignment() As StringAlignment
            Return _peakAlignment
        End Function
        Public Sub SetPeakAlignment(ByVal value As StringAlignment)
            _peakAlignment = value
        End Sub
    End Class

#Region " Property grid "

    ''' <summary>A fixed drop-down list of texts for a string property.</summary>
    Friend MustInherit Class FixedChoices : Inherits StringConverter
        Protected MustOverride Function Choices() As String()

        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function
        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            Return New StandardValuesCollection(Choices())
        End Function
    End Class

    Friend NotInheritable Class YesNo : Inherits FixedChoices
        Protected Overrides Function Choices() As String()
            Return New String() {"Yes", "No"}
        End Function
    End Class

    Friend NotInheritable Class PeakOptions : Inherits FixedChoices
        Protected Overrides Function Choices() As String()
            Return New String() {"No", "Yes", "Current Value"}
        End Function
    End Class

    Friend NotInheritable Class Direction : Inherits FixedChoices
        Protected Overrides Function Choices() As String()
            Return New String() {"Up", "Down", "Right", "Left"}
        End Function
    End Class

    ''' <summary>The button's action, edited as plain text.</summary>
    Friend NotInheritable Class ActionName : Inherits StringConverter
    End Class

    ''' <summary>
    ''' Opens a file dialog on the pictures in the templates folder and returns the chosen file's
    ''' name, which the image setters resolve against Program.TemplateFolder. Cancel keeps the
    ''' value.
    ''' </summary>
    Friend NotInheritable Class OpenFilteredFileName : Inherits UITypeEditor
        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function

        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            Using dialog As New OpenFileDialog
                dialog.Filter = PictureFilter
                dialog.InitialDirectory = Program.TemplateFolder
                If dialog.ShowDialog() = DialogResult.OK Then
                    Return Path.GetFileName(dialog.FileName)
                End If
            End Using
            Return value
        End Function
    End Class

    ''' <summary>
    ''' Picks a background picture from the template folder or the image folder and names it by
    ''' that folder's prefix.
    ''' </summary>
    Friend NotInheritable Class ChooseNewImageDialog
        Private Const TemplatePrefix As String = "Template Folder\"
        Private Const ImagePrefix As String = "Image Folder\"

        ''' <summary>
        ''' Opens where the current picture is (defaultPrefix's folder when there is none) and
        ''' returns the choice as "Template Folder\name" or "Image Folder\name", a file elsewhere
        ''' as its full path, and Cancel as Nothing.
        ''' </summary>
        Public Shared Function ChooseNewRelativePath(ByVal appFolder As String, ByVal currentRelativePath As String, ByVal defaultPrefix As String) As String
            Dim imageFolder As String = Path.Combine(appFolder, "Image Folder")
            Dim current As String = If(String.IsNullOrEmpty(currentRelativePath), defaultPrefix, currentRelativePath)
            Using dialog As New OpenFileDialog
                dialog.Filter = PictureFilter
                If current.StartsWith(ImagePrefix, StringComparison.OrdinalIgnoreCase) Then
                    dialog.InitialDirectory = imageFolder
                    dialog.FileName = current.Substring(ImagePrefix.Length)
                Else
                    dialog.InitialDirectory = Program.TemplateFolder
                    dialog.FileName = If(current.StartsWith(TemplatePrefix, StringComparison.OrdinalIgnoreCase), current.Substring(TemplatePrefix.Length), String.Empty)
                End If
                If dialog.ShowDialog() <> DialogResult.OK Then
                    Return Nothing
                End If
                Dim folder As String = Path.GetFullPath(Path.GetDirectoryName(dialog.FileName))
                If String.Equals(folder, Path.GetFullPath(Program.TemplateFolder), StringComparison.OrdinalIgnoreCase) Then
                    Return TemplatePrefix & Path.GetFileName(dialog.FileName)
                End If
                If String.Equals(folder, Path.GetFullPath(imageFolder), StringComparison.OrdinalIgnoreCase) Then
                    Return ImagePrefix & Path.GetFileName(dialog.FileName)
                End If
                Return dialog.FileName
            End Using
        End Function
    End Class

#End Region

#Region " Field parsers "

    ''' <summary>
    ''' Reads a pen written as R, G, B and width, joined by the pen separator or by commas. Empty
    ''' text gives a plain white pen one pixel wide.
    ''' </summary>
    Friend Function ParsePen(ByVal text As String) As Pen
        If String.IsNullOrEmpty(text) Then
            Return New Pen(Color.White)
        End If
        Dim parts() As String = text.Split(New String() {StringResolver.Resolve(-858191284), ","}, StringSplitOptions.None)
        Return New Pen(Color.FromArgb(ParseInteger(parts(0)), ParseInteger(parts(1)), ParseInteger(parts(2))), CSng(parts(3)))
    End Function

    ''' <summary>Text that is no whole number throws, so the caller can report the line.</summary>
    Friend Function ParseInteger(ByVal text As String) As Integer
        Return Integer.Parse(text.Trim())
    End Function

    ''' <summary>The yes test that the gauges' yes/no setters make.</summary>
    Friend Function IsAffirmative(ByVal text As String) As Boolean
        Return text = StringResolver.Resolve(-858191302)
    End Function

    ''' <summary>Notes keep to their one field of a line: each line break is written as \n.</summary>
    Friend Function EncodeNewlines(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then
            Return String.Empty
        End If
        Return text.Replace(vbCrLf, vbLf).Replace(vbLf, "\n")
    End Function

    Friend Function DecodeNewlines(ByVal text As String) As String
        Return text.Replace("\n", vbCrLf)
    End Function

#End Region

End Module

Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>
''' The picture choosers (jobs 6 and 15) and the property grid's lists, driven as a user does: the
''' dialog opens, a name is typed, and a button is pressed.
''' </summary>
Public Class DialogTests

    <Fact>
    Public Sub BackgroundChooserNamesThePictureByItsFolder()
        NewTemplatesFolder()
        ' ChooseNewRelativePath looks for "Image Folder" under appFolder, so the templates
        ' folder's parent acts as the app folder here.
        Dim appFolder As String = Path.GetDirectoryName(Program.TemplateFolder)
        WritePicture("bg.png", 4, 4, Color.Blue)
        ' The "Template Folder\" prefix opens the templates folder with bg.png already in the name
        ' box, so Open with nothing typed picks it, and its folder gives back the same prefix.
        Assert.Equal("Template Folder\bg.png", Answer("Open", Nothing, Function() ParseHelpers.ChooseNewImageDialog.ChooseNewRelativePath(appFolder, "Template Folder\bg.png", "Template Folder\")))
        ' The returned full path is the copy's destination folder.
        Dim imageFolder As String = Directory.CreateDirectory(Path.Combine(appFolder, "Image Folder")).FullName
        System.IO.File.Copy(Path.Combine(Program.TemplateFolder, "bg.png"), Path.Combine(imageFolder, "other.png"))
        ' The "Image Folder\" prefix opens that folder instead, and a file picked there comes back
        ' with that prefix.
        Assert.Equal("Image Folder\other.png", Answer("Open", Nothing, Function() ParseHelpers.ChooseNewImageDialog.ChooseNewRelativePath(appFolder, "Image Folder\other.png", "Template Folder\")))
        ' An empty current path falls back to the default prefix with an empty name box, and
        ' Cancel gives Nothing instead of the old value.
        Assert.Null(Answer("Cancel", Nothing, Function() ParseHelpers.ChooseNewImageDialog.ChooseNewRelativePath(appFolder, String.Empty, "Template Folder\")))
    End Sub

    <Fact>
    Public Sub GridListsChoicesAndBrowsesForPictures()
        NewTemplatesFolder()
        Dim bar As GaugeBase = Build(DefaultLine(7))
        Dim slider As GaugeBase = Build(DefaultLine(6))
        Dim button As GaugeBase = Build(DefaultLine(5))
        ' ShowDirection's converter is Direction, so the grid lists its four texts.
        Dim direction As PropertyDescriptor = TypeDescriptor.GetProperties(bar)("ShowDirection")
        Assert.Equal(New String() {"Up", "Down", "Right", "Left"}, direction.Converter.GetStandardValues().Cast(Of String)().ToArray())
        ' The list is exclusive, so the grid offers only these texts and no free entry.
        Assert.True(direction.Converter.GetStandardValuesExclusive())
        direction.SetValue(bar, "Down")
        Assert.Equal("Down", CType(bar, PeakHoldBarGauge).ShowDirection)
        Dim peak As PropertyDescriptor = TypeDescriptor.GetProperties(slider)("ShowPeakOptions")
        Assert.Equal(New String() {"No", "Yes", "Current Value"}, peak.Converter.GetStandardValues().Cast(Of String)().ToArray())
        peak.SetValue(slider, "Current Value")
        Assert.Equal("Current Value", peak.GetValue(slider))
        Dim showLabel As PropertyDescriptor = TypeDescriptor.GetProperties(slider)("ShowLabel")
        Assert.Equal(New String() {"Yes", "No"}, showLabel.Converter.GetStandardValues().Cast(Of String)().ToArray())
        ' ActionName's converter is a plain StringConverter, so the text passes through unchanged.
        Assert.Equal("Open door", TypeDescriptor.GetProperties(button)("ActionName").Converter.ConvertFrom("Open door"))

        WritePicture("button.png", 10, 10, Color.Blue)
        Dim image As PropertyDescriptor = TypeDescriptor.GetProperties(button)("ButtonImage")
        ' ButtonImage's editor is OpenFilteredFileName, which opens as a modal dialog.
        Dim editor As UITypeEditor = CType(image.GetEditor(GetType(UITypeEditor)), UITypeEditor)
        Assert.Equal(UITypeEditorEditStyle.Modal, editor.GetEditStyle())
        ' Cancel hands back whatever value was passed in.
        Assert.Equal("kept.png", Answer("Cancel", Nothing, Function() editor.EditValue(Nothing, Nothing, "kept.png")))
        ' Open with button.png typed returns the bare file name, not the full path.
        image.SetValue(button, Answer("Open", "button.png", Function() editor.EditValue(Nothing, Nothing, "kept.png")))
        Assert.Equal("button.png", image.GetValue(button))
        ' The chosen picture now draws at the button's spot, (20, 200).
        Assert.Equal(Color.Blue.ToArgb(), Draw(button).GetPixel(20, 200).ToArgb())
    End Sub

    <Fact>
    Public Sub NewConvertersListNameFirstThenTheLineOrder()
        NewTemplatesFolder()
        Dim button As GaugeBase = Build(DefaultLine(5))
        ' The converter lists GaugeName first, then the button's fields from 2 on, in the order of
        ' its line.
        Assert.Equal(New String() {"GaugeName", "ButtonImage", "ActionName", "ClickArea", "LabelPosition"},
                     TypeDescriptor.GetConverter(button).GetProperties(button).Cast(Of PropertyDescriptor)().Select(Function(p) p.Name).Take(5).ToArray())
        Dim arc As GaugeBase = Build(DefaultLine(3))
        ' The arc starts with its log reference (field 2), location (3 and 4), size (5) and inner
        ' radius (6).
        Assert.Equal(New String() {"GaugeName", "LogReference", "Location", "GaugeSize", "InnerRadius"},
                     TypeDescriptor.GetConverter(arc).GetProperties(arc).Cast(Of PropertyDescriptor)().Select(Function(p) p.Name).Take(5).ToArray())
    End Sub

End Class

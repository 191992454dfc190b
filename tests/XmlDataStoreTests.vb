''' <summary>Key/value settings kept in an XML file (job 18).</summary>
Public Class XmlDataStoreTests

    ''' <summary>
    ''' One row a table: a second key in a table is looked up under a column name that the string
    ''' store hides.
    ''' </summary>
    <Fact>
    Public Sub ValuesSurviveSaveAndALaterRead()
        Dim file As String = Path.Combine(NewTemplatesFolder(), "settings.xml")
        Dim store As New XmlDataStore(file)
        store.SetValue("Window", "Title", "Dash", True)
        store.SetInt("Layout", "Width", 480)
        store.SetBool("Grid", "Shown", True)
        Assert.False(System.IO.File.Exists(file))
        store.Save()
        Dim reader As New XmlDataStore(file)
        Assert.Equal("Dash", reader.GetValue("Window", "Title", "none"))
        Assert.Equal(480, reader.GetInt("Layout", "Width", 0))
        Assert.True(reader.GetBool("Grid", "Shown", False))
        Assert.Equal("none", reader.GetValue("Window", "Missing", "none"))
        Assert.Equal(7, reader.GetInt("Other", "Width", 7))
        ' A later write before any read keeps the tables already in the file.
        Dim later As New XmlDataStore(file)
        later.SetInt("Other", "Width", 9)
        later.Save()
        Assert.Equal("Dash", New XmlDataStore(file).GetValue("Window", "Title", "none"))
        Assert.Equal(9, New XmlDataStore(file).GetInt("Other", "Width", 7))
    End Sub

    <Fact>
    Public Sub AnUnsavedWriteOrAnEmptyFileNameKeepsNothing()
        Dim file As String = Path.Combine(NewTemplatesFolder(), "settings.xml")
        Dim store As New XmlDataStore(file)
        store.SetValue("Window", "Title", "Dash", False)
        Assert.True(System.IO.File.Exists(file))
        Assert.Equal(3, New XmlDataStore(file).GetInt("Window", "Height", 3))
        Dim nowhere As New XmlDataStore(String.Empty)
        nowhere.SetValue("Window", "Title", "Dash", False)
        Assert.Null(nowhere.GetValue("Window", "Title", "none"))
        Assert.True(nowhere.GetBool("Window", "Title", True))
        ' Saving with nothing written or read writes nothing.
        nowhere.Save()
        Dim unread As String = Path.Combine(NewTemplatesFolder(), "unread.xml")
        Call New XmlDataStore(unread).Save()
        Assert.False(System.IO.File.Exists(unread))
    End Sub

End Class

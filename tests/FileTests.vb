''' <summary>
''' These tests cover saving and reading project files, and the prompt shown when a new project
''' would drop unsaved work. The round trip builds two views with a frame holding a member, a
''' labelled node with a frame, and a link. It saves through the private SaveFile to a temporary
''' path, clears the project, reads the file back, and compares views, groups, arrowheads, text and
''' object count. The other tests answer dialogs through Dialogs.Answer, which returns the title of
''' the dialog it answered.
''' </summary>
Public Class FileTests
    <Fact>
    Public Sub SaveThenOpenGivesBackTheProject()
        Dim form As MainForm = MainWindow.Open()
        Dim first As View = form.CurrentView
        Dim outer As ImageObject = View.CreateNodeByName(first, "System", 800, 800)
        outer.IsAttached = True
        Dim inner As ImageObject = View.CreateNodeByName(first, "Table", 800, 820)
        ' Adding inner to the tree makes it a member of the attached outer node, which is checked
        ' after reading.
        first.AddToTree(inner)
        Dim other As ImageObject = View.CreateNodeByName(first, "Person", 1400, 800)
        other.Data.LabelText = "note"
        other.Frame.Enabled = True
        first.Links.Add(New Connector(inner, other, True, False, True, True))
        Dim second As View = ViewCollection.Current.CreateView("second", 1000, 900)
        second.Background = DisplayMode.Name1And2
        View.CreateNodeByName(second, "Data", 300, 300)
        form.CurrentView = second

        Dim path As String = IO.Path.GetTempFileName()
        ' SaveFile writes to the private current filename, here a fresh temporary file.
        MainWindow.SetField("m_currentFilename", path)
        MainWindow.Press("SaveFile", True)
        MainWindow.Open()
        Assert.Equal(0, form.CurrentView.Nodes.Count)
        MainWindow.Press("ReadFile", path)

        ' The view that was current when saving comes back as current.
        Assert.Equal("second", form.CurrentView.Title)
        Assert.Equal(DisplayMode.Name1And2, form.CurrentView.Background)
        Dim back As View = ViewCollection.Current.FindView(first.Name)
        Assert.Equal(3, back.Nodes.Count)
        Assert.Same(back.FindNodeByName(outer.Name).Members, back.FindNodeByName(inner.Name).Group)
        Dim link As Connector = back.FindLink(inner.Name, other.Name)
        Assert.True(link.EndEnd.IsFilled)
        Assert.False(link.StartEnd.IsFilled)
        Assert.Equal("note", back.FindNodeByName(other.Name).Frame.Text)
        ' The count is four: three objects from the first view plus the Data from the second.
        Assert.Equal(4, ObjectRegistry.Current.CountAll())
        IO.File.Delete(path)
    End Sub
    <Fact>
    Public Sub NewAsksToSaveChangesAndCancelKeepsTheProject()
        Dim form As MainForm = MainWindow.Open()
        Canvas.Drop("Square", 1200, 1000)
        ' Cancel on the save prompt keeps the project.
        Assert.Equal("ファイルの保存", Dialogs.Answer(DialogResult.Cancel, Sub() MainWindow.Press("tsmiNew_Click", Nothing, EventArgs.Empty)))
        Assert.Equal(1, form.CurrentView.Nodes.Count)
        ' Yes followed by Cancel on the next dialog also keeps it, while No discards the nodes and
        ' objects.
        Dialogs.Answer(DialogResult.Yes, Sub() MainWindow.Press("tsmiNew_Click", Nothing, EventArgs.Empty), DialogResult.Cancel)
        Assert.Equal(1, form.CurrentView.Nodes.Count)
        Dialogs.Answer(DialogResult.No, Sub() MainWindow.Press("tsmiNew_Click", Nothing, EventArgs.Empty))
        Assert.Equal(0, form.CurrentView.Nodes.Count)
        Assert.Equal(0, ObjectRegistry.Current.CountAll())
    End Sub

    <Fact>
    Public Sub AFileThatIsNoProjectGivesAMessageAndKeepsTheOpenProject()
        Dim form As MainForm = MainWindow.Open()
        Canvas.Drop("Square", 1200, 1000)
        Dim title As String = form.Text
        Dim path As String = IO.Path.GetTempFileName()
        ' An empty temporary file is not a project, so reading it only shows a message. The title,
        ' the objects and the current view stay as they were.
        Assert.Equal("ファイルを開く", Dialogs.Answer(DialogResult.OK, Sub() MainWindow.Press("ReadFile", path)))
        Assert.Equal(title, form.Text)
        Assert.Equal(1, ObjectRegistry.Current.CountAll())
        Assert.Same(form.CurrentView, ViewCollection.Current.FindView(form.CurrentView.Name))
        IO.File.Delete(path)
    End Sub
End Class

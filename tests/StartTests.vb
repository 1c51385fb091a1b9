''' <summary>
''' Checks the state a new main window opens in: one default-sized view, a node tree rooted at that
''' view's root node with no children, and the tree's image count.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub MainWindowOpensOnTheFirstView()
        Dim form As MainForm = MainWindow.Open()
        Assert.Equal("新規ビュー1", form.CurrentView.Title)
        Assert.Equal(2560, form.CurrentView.Width)
        Assert.Equal(2048, form.CurrentView.Height)
        Dim tree As TreeView = MainWindow.Control(Of TreeView)("tvNodes")
        Assert.Same(form.CurrentView.RootNode, tree.Nodes(0))
        Assert.Equal(0, tree.Nodes(0).Nodes.Count)
        Assert.Equal(21, MainWindow.Control(Of TreeView)("tvNodes").ImageList.Images.Count - 1)
    End Sub
End Class

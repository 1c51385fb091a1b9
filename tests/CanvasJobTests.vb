''' <summary>
''' The canvas jobs through MainForm's own handlers and commands.
''' </summary>
Public Class CanvasJobTests
    ''' <summary>
    ''' A drop at (1203, 1005) is pulled to the grid, X down 3 to 1200 and Y up 3 to 1008. The first
    ''' object of a type is named with a five-digit sequence. One undo removes both the node and the
    ''' registered object, and redo puts the node back.
    ''' </summary>
    <Fact>
    Public Sub PaletteDropPlacesASnappedNodeAndUndoRemovesIt()
        Dim form As MainForm = MainWindow.Open()
        Dim node As ImageObject = Canvas.Drop("Circle", 1203, 1005)
        Assert.Equal("Circle.00001", node.Name)
        Assert.Equal(1200.0F, node.CenterX)
        Assert.Equal(1008.0F, node.CenterY)
        Assert.NotNull(ObjectRegistry.Current.FindObject("Circle.00001"))
        Assert.Same(node, form.SelectedItem)
        UndoManager.Undo()
        Assert.Equal(0, form.CurrentView.Nodes.Count)
        Assert.Equal(0, ObjectRegistry.Current.CountAll())
        UndoManager.Redo()
        Assert.Equal(1, form.CurrentView.Nodes.Count)
    End Sub

    <Fact>
    Public Sub DropOutsideTheViewIsRejected()
        Dim form As MainForm = MainWindow.Open()
        ' X of -200 lies left of the view, so the drop returns Nothing and leaves no node, no
        ' object and no undo step.
        Assert.Null(Canvas.Drop("Circle", -200, 300))
        Assert.Equal(0, form.CurrentView.Nodes.Count)
        Assert.Equal(0, ObjectRegistry.Current.CountAll())
        Assert.Equal(0, UndoManager.UndoCount)
        ' An object from the symbol list that is refused stays registered.
        Dim node As ImageObject = Canvas.Drop("Circle", 1000, 1000)
        ' Taking the node off the view keeps its object registered, so a later drop by its name
        ' places that object again.
        form.CurrentView.RemoveNode(node)
        Assert.Null(Canvas.Drop(node.Name, -200, 300))
        Assert.NotNull(ObjectRegistry.Current.FindObject(node.Name))
    End Sub

    <Fact>
    Public Sub SymbolListDropPlacesTheSameObjectOnce()
        Dim form As MainForm = MainWindow.Open()
        Dim node As ImageObject = Canvas.Drop("Data", 1000, 1000)
        form.CurrentView.RemoveNode(node)
        ' A drop by an existing name makes a node that shares the same Data instance rather than a
        ' copy.
        Dim again As ImageObject = Canvas.Drop(node.Name, 1200, 1000)
        Assert.Equal(node.Name, again.Name)
        Assert.Same(node.Data, again.Data)
        ' The object is already on this view, so a second drop returns Nothing and the registry
        ' still holds one object.
        Assert.Null(Canvas.Drop(node.Name, 1400, 1000))
        Assert.Equal(1, ObjectRegistry.Current.CountAll())
    End Sub

    <Fact>
    Public Sub ClickCtrlClickEscapeAndRubberBandSelect()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1000, 1000)
        Dim b As ImageObject = Canvas.Drop("Circle", 1200, 1000)
        Canvas.Paint()
        ' The second argument adds to the selection: a click on a, then a Ctrl-click on b, leaves
        ' both selected.
        form.SelectAt(New Point(1000, 1000), False)
        form.SelectAt(New Point(1200, 1000), True)
        Assert.True(a.Selected AndAlso b.Selected)
        Assert.True(form.MultipleNodesSelected)
        Canvas.Key(Keys.Escape)
        Assert.False(a.Selected OrElse b.Selected)
        ' The rubber band spans 900 to 1100 on both axes in space, which holds a at 1000 but not b
        ' at 1200.
        form.SelectInRect(New PointF(900, 900), New PointF(1100, 1100), False)
        Assert.True(a.Selected)
        Assert.False(b.Selected)
    End Sub

    <Fact>
    Public Sub DragMovesTheSelectionAndUndoRedoReplayIt()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1000, 1000)
        Dim b As ImageObject = Canvas.Drop("Circle", 1200, 1000)
        ' Enabling b's frame lets the test check that the frame moves with its node.
        b.Frame.Enabled = True
        form.SelectItem(a, False)
        form.SelectItem(b, True)
        Dim frameX As Single = b.Frame.CenterX
        Dim start As Point = Canvas.ToForm(b)
        ' Dragging from b moves every selected node by the same amount. A form move of 80 and 40
        ' shifts a to 1080 and b to 1280 and 1040, so form pixels equal space units at the opening
        ' zoom.
        Canvas.Drag(start, New Point(start.X + 80, start.Y + 40))
        Assert.Equal(1080.0F, a.CenterX)
        Assert.Equal(1280.0F, b.CenterX)
        Assert.Equal(1040.0F, b.CenterY)
        Assert.Equal(frameX + 80, b.Frame.CenterX)
        ' Undo returns both nodes to their drop positions, and redo replays the move.
        UndoManager.Undo()
        Assert.Equal(1000.0F, a.CenterX)
        Assert.Equal(1200.0F, b.CenterX)
        UndoManager.Redo()
        Assert.Equal(1280.0F, b.CenterX)
    End Sub

    <Fact>
    Public Sub MoveOntoAnotherNodesFrameIsRefused()
        Dim form As MainForm = MainWindow.Open()
        Dim box As ImageObject = Canvas.Drop("System", 1000, 1000)
        MainWindow.Press("ExpandNode", box)
        Dim a As ImageObject = Canvas.Drop("Square", 1400, 1000)
        form.SelectItem(a, False)
        Dim start As Point = Canvas.ToForm(a)
        ' The move would put the Square's centre at 1400 - 310 = 1090, onto the expanded box
        ' dropped at 1000. It is refused, so X stays 1400.
        Canvas.Drag(start, New Point(start.X - 310, start.Y))
        Assert.Equal(1400.0F, a.CenterX)
        ' The three undo steps are the two drops and the expand, so the refused move recorded
        ' none.
        Assert.Equal(3, UndoManager.UndoCount)
    End Sub

    <Fact>
    Public Sub PanAndWheelZoomChangeTheViewTransform()
        Dim form As MainForm = MainWindow.Open()
        Dim offsetX As Single = form.CurrentView.Transform.OffsetX
        ' On an empty view a drag pans: the X offset falls by the 100-pixel horizontal move.
        Canvas.Drag(New Point(400, 300), New Point(300, 250))
        Assert.Equal(offsetX - 100, form.CurrentView.Transform.OffsetX)
        Dim pb As PictureBox = MainWindow.Control(Of PictureBox)("pb")
        ' A wheel delta of -120 zooms to 0.9, compared to three decimal places. With zoom
        ' disabled, the same event leaves 0.9 unchanged.
        MainWindow.Press("pb_MouseWheel", pb, New MouseEventArgs(MouseButtons.None, 0, 300, 300, -120))
        Assert.Equal(0.9F, form.CurrentView.Zoom, 3)
        form.SetZoomEnabled(False)
        MainWindow.Press("pb_MouseWheel", pb, New MouseEventArgs(MouseButtons.None, 0, 300, 300, -120))
        form.SetZoomEnabled(True)
        Assert.Equal(0.9F, form.CurrentView.Zoom, 3)
    End Sub

    <Fact>
    Public Sub ExpandCollapseAndResizeTheFrame()
        Dim form As MainForm = MainWindow.Open()
        Dim box As ImageObject = Canvas.Drop("System", 1000, 1000)
        MainWindow.Press("ExpandNode", box)
        Assert.True(box.IsAttached)
        Assert.Equal(192.0F, box.Width)
        ' A Table dropped at (1000, 1024), inside the open frame, joins the frame's member group
        ' by reference.
        Dim inner As ImageObject = Canvas.Drop("Table", 1000, 1024)
        Assert.Same(box.Members, inner.Group)
        form.SelectItem(box, False)
        ' The drag starts at the box's bottom-right corner in form coordinates and moves 48 right
        ' and 32 down. The width grows from 192 to 240 while the height is expected at 192, both
        ' rounded to whole units.
        Dim corner As Point = Point.Round(form.CoordinateChangeFromSpaceToForm(box.Left + box.Width, box.Top + box.Height))
        Canvas.Drag(corner, New Point(corner.X + 48, corner.Y + 32))
        Assert.Equal(240.0F, box.Width, 0)
        Assert.Equal(192.0F, box.Height, 0)
        UndoManager.Undo()
        Assert.Equal(192.0F, box.Width)
        ' Collapsing detaches the box and the Table inside it.
        MainWindow.Press("CollapseNode", box)
        Assert.False(box.IsAttached)
        Assert.True(inner.IsDetached)
    End Sub

    <Fact>
    Public Sub ConnectTogglesArrowsAndDeletes()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1000, 1000)
        Dim b As ImageObject = Canvas.Drop("Circle", 1300, 1000)
        form.SelectItem(a, False)
        ' Ctrl+K enters link mode from the selected a. A click on b (a drag that starts and ends
        ' at one point) makes a link whose arrowhead is filled only at b.
        Canvas.Key(Keys.Control Or Keys.K)
        Assert.True(LinkTool.IsLinking)
        Canvas.Drag(Canvas.ToForm(b), Canvas.ToForm(b))
        Dim link As Connector = form.CurrentView.FindLink(a.Name, b.Name)
        Assert.False(link.StartEnd.IsFilled)
        Assert.True(link.EndEnd.IsFilled)
        form.SelectItem(b, False)
        ' Linking again from b to a adds no second link but fills the existing link's start end.
        Canvas.Key(Keys.Control Or Keys.K)
        Canvas.Drag(Canvas.ToForm(a), Canvas.ToForm(a))
        Assert.True(link.StartEnd.IsFilled)
        ' Undo restores the same Connector instance with its start end unfilled.
        UndoManager.Undo()
        Assert.Same(link, form.CurrentView.FindLink(a.Name, b.Name))
        Assert.False(link.StartEnd.IsFilled)
        ' A double-click 6 units right of a's right edge, at a's centre height, hits the start end
        ' and fills its arrowhead again.
        Canvas.DoubleClick(Point.Round(form.CoordinateChangeFromSpaceToForm(a.Right + 6, a.CenterY)))
        Assert.True(link.StartEnd.IsFilled)
        form.SelectItem(link, False)
        Canvas.Key(Keys.Delete)
        Assert.Null(form.CurrentView.FindLink(a.Name, b.Name))
        UndoManager.Undo()
        Assert.NotNull(form.CurrentView.FindLink(a.Name, b.Name))
    End Sub
    <Fact>
    Public Sub DeleteFromViewKeepsTheObjectFullDeleteRemovesIt()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1200, 1000)
        Dim b As ImageObject = Canvas.Drop("Circle", 1400, 1000)
        form.SelectItem(a, False)
        ' Plain Delete only takes the node off the view, and the object stays registered.
        Canvas.Key(Keys.Delete)
        Assert.Null(form.CurrentView.FindNodeByName(a.Name))
        Assert.NotNull(ObjectRegistry.Current.FindObject(a.Name))
        form.SelectItem(b, False)
        ' Shift+Delete also removes the object, leaving no Circle. One undo restores both the
        ' object and its node.
        Canvas.Key(Keys.Shift Or Keys.Delete)
        Assert.Null(form.CurrentView.FindNodeByName(b.Name))
        Assert.Equal(0, ObjectRegistry.Current.CountOf("Circle"))
        UndoManager.Undo()
        Assert.NotNull(ObjectRegistry.Current.FindObject(b.Name))
        Assert.NotNull(form.CurrentView.FindNodeByName(b.Name))
    End Sub

    <Fact>
    Public Sub FullDeleteIsOfferedOnlyForANodeNoOtherViewHolds()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1200, 1000)
        Dim first As View = form.CurrentView
        form.CurrentView = ViewCollection.Current.CreateView("other", 2000, 2000)
        ' Placing a in a second view gives its object a node in two views.
        Canvas.Drop(a.Name, 500, 500)
        form.CurrentView = first
        form.SelectItem(a, False)
        Canvas.Paint()
        ' Setting the private menu point to a's form position mimics a right-click there before
        ' the Opening handler runs.
        MainWindow.SetField("m_contextMenuPoint", Canvas.ToForm(a))
        Dim opening As New System.ComponentModel.CancelEventArgs()
        MainWindow.Press("contextMenuStrip1_Opening", Nothing, opening)
        Assert.False(opening.Cancel)
        Assert.True(MainWindow.Control(Of ToolStripMenuItem)("tsmiDeletePartial").Enabled)
        ' Full delete is disabled because the other view still holds a node of the object.
        Assert.False(MainWindow.Control(Of ToolStripMenuItem)("tsmiDeletePerfect").Enabled)
    End Sub

    <Fact>
    Public Sub CopyPutsDisplayNamesOnTheClipboard()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1200, 1000)
        form.SelectItem(a, False)
        Canvas.Key(Keys.Control Or Keys.C)
        Assert.Equal("Square1", Clipboard.GetText())
        ' Ctrl+C copies the first display name, the type name plus its number. Adding Shift copies
        ' the second display name.
        Canvas.Key(Keys.Control Or Keys.Shift Or Keys.C)
        Assert.Equal("四角1", Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub NodeTreeDoubleClickSelectsAndCentresTheNode()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 400, 400)
        Dim tree As TreeView = MainWindow.Control(Of TreeView)("tvNodes")
        tree.ExpandAll()
        Dim row As Rectangle = tree.Nodes(0).Nodes(0).Bounds
        ' Double-clicking two pixels inside the node's tree row selects it and scrolls so its
        ' centre maps to the canvas centre, within one pixel on each axis.
        MainWindow.Press("tvNodes_MouseDoubleClick", tree, New MouseEventArgs(MouseButtons.Left, 2, row.X + 2, row.Y + 2, 0))
        Assert.Same(a, form.SelectedItem)
        Dim centre As PointF = form.CoordinateChangeFromSpaceToForm(a.CenterX, a.CenterY)
        Assert.InRange(centre.X, form.CanvasWidth / 2 - 1, form.CanvasWidth / 2 + 1)
        Assert.InRange(centre.Y, form.CanvasHeight / 2 - 1, form.CanvasHeight / 2 + 1)
    End Sub
End Class

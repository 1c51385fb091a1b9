''' <summary>
''' The property panel and the view commands, edited as the grids raise their events.
''' </summary>
Public Class PanelTests
    ''' <summary>
    ''' Grid controls are reached by property name through reflection, as MainWindow.Control does
    ''' for the other tests.
    ''' </summary>
    Private Shared Function Grid(ByVal name As String) As DataGridView
        Return MainWindow.Control(Of DataGridView)(name)
    End Function

    ''' <summary>
    ''' Enters a value cell, types a value and leaves the cell, as a user edit does.
    ''' </summary>
    Private Shared Sub Edit(ByVal gridName As String, ByVal row As Integer, ByVal value As Object)
        ' Column 1 holds the values. Raising CellEnter before the value changes and CellLeave
        ' after it gives the form's handlers the same order as a real edit, so each call here
        ' becomes one undo step.
        Dim args As New DataGridViewCellEventArgs(1, row)
        MainWindow.Press(gridName & "_CellEnter", Nothing, args)
        Grid(gridName).Item(1, row).Value = value
        MainWindow.Press(gridName & "_CellLeave", Nothing, args)
    End Sub

    <Fact>
    Public Sub NodeGridEditsAreUndoable()
        Dim form As MainForm = MainWindow.Open()
        ' MainWindow.Open starts a new project, so this Square is the first one and gets the name
        ' Square1 and the second name the asserts below expect.
        Dim a As ImageObject = Canvas.Drop("Square", 1200, 1000)
        form.SelectItem(a, False)
        ' While the flag in row 1 is set, the display name follows the full name, so this one edit
        ' changes both Text and Label.
        Edit("dgvBasic", 0, "Full name")
        Assert.Equal("Full name", a.Text)
        Assert.Equal("Full name", a.Label)
        Edit("dgvBasic", 3, "Short")
        Edit("dgvBasic", 6, "A comment")
        ' Setting a checkbox cell's Value directly, with no enter or leave, applies the change and
        ' records its own undo step.
        Grid("dgvBasic").Item(1, 5).Value = True
        Assert.Equal("A comment", a.Frame.Text)
        Assert.True(a.Frame.Enabled)
        Assert.Equal("Short", a.GetLabel(True, DisplayMode.Name2))
        ' Four steps are undone newest first: the frame flag, the comment, the second name back to
        ' its default, then the full name back to Square1.
        UndoManager.Undo()
        Assert.False(a.Frame.Enabled)
        UndoManager.Undo()
        UndoManager.Undo()
        Assert.Equal("四角1", a.Subtitle)
        UndoManager.Undo()
        Assert.Equal("Square1", a.Text)
        UndoManager.Redo()
        Assert.Equal("Full name", a.Text)
    End Sub

    <Fact>
    Public Sub FlagLocksDisplayName1ToTheFullName()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1200, 1000)
        form.SelectItem(a, False)
        ' Clearing the flag in row 1 unlocks row 2; setting it again puts the full name back into
        ' Label and locks the row, and undo and redo treat that as a single step.
        Grid("dgvBasic").Item(1, 1).Value = False
        Assert.False(Grid("dgvBasic").Item(1, 2).ReadOnly)
        Edit("dgvBasic", 2, "Own name")
        Assert.Equal("Own name", a.Label)
        Grid("dgvBasic").Item(1, 1).Value = True
        Assert.Equal("Square1", a.Label)
        Assert.True(Grid("dgvBasic").Item(1, 2).ReadOnly)
        UndoManager.Undo()
        Assert.Equal("Own name", a.Label)
        UndoManager.Redo()
        Assert.Equal("Square1", a.Label)
    End Sub

    ''' <summary>
    ''' Raises a grid event through the grid's own On method, as Mono's grid raises it.
    ''' </summary>
    Private Shared Sub Raise(ByVal gridName As String, ByVal onMethod As String, ByVal args As EventArgs)
        ' DataGridView's On methods are protected, so reflection is the only way to reach them
        ' here; this runs the grid's own handling as well as the form's handlers.
        GetType(DataGridView).GetMethod(onMethod, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Grid(gridName), {args})
    End Sub

    <Fact>
    Public Sub LeavingAGridFinishesItsEditAndFreesUndo()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1200, 1000)
        Dim b As ImageObject = Canvas.Drop("Circle", 1400, 1000)
        form.SelectItem(a, False)
        Dim basic As DataGridView = Grid("dgvBasic")
        Dim steps As Integer = UndoManager.UndoCount
        ' Leaving a grid without a change must add no undo step.
        basic.Focus()
        basic.CurrentCell = basic.Item(1, 0)
        Raise("dgvBasic", "OnLeave", EventArgs.Empty)
        Assert.Equal(steps, UndoManager.UndoCount)
        basic.CurrentCell = basic.Item(1, 3)
        ' Text typed into the editing control only reaches the node when OnLeave ends the edit.
        basic.EditingControl.Text = "M1"
        Raise("dgvBasic", "OnLeave", EventArgs.Empty)
        ' The tree node text joins the name and the bracketed subtitle, as the Name1And2 mode
        ' does.
        Assert.Equal("Square1[M1]", App.Files.TreeHelper.FindNode(form.CurrentView.RootNode, a.Name).Text)
        MainWindow.Press("tsmiUndo_Click", Nothing, EventArgs.Empty)
        Assert.Equal("四角1", a.Subtitle)

        ' A checkbox click reaches the connector at once and is recorded once.
        LinkTool.FindOrCreateLink(a, b, form.CurrentView.Links)
        Dim link As Connector = form.CurrentView.FindLink(a.Name, b.Name)
        form.SelectItem(link, False)
        steps = UndoManager.UndoCount
        Grid("dgvConnector").Focus()
        Grid("dgvConnector").CurrentCell = Grid("dgvConnector").Item(1, 0)
        ' The click takes effect before the grid is left, and the later OnLeave must not record it
        ' a second time, so the count grows by exactly one.
        Raise("dgvConnector", "OnCellContentClick", New DataGridViewCellEventArgs(1, 0))
        Assert.True(link.StartEnd.IsFilled)
        Raise("dgvConnector", "OnLeave", EventArgs.Empty)
        Assert.Equal(steps + 1, UndoManager.UndoCount)
        MainWindow.Press("tsmiUndo_Click", Nothing, EventArgs.Empty)
        Assert.False(link.StartEnd.IsFilled)
    End Sub

    <Fact>
    Public Sub ViewGridShowsTheModeOfTheViewSwitchedTo()
        Dim form As MainForm = MainWindow.Open()
        ' Answering OK lets the add-view dialog close instead of blocking the test.
        Dialogs.Answer(DialogResult.OK, Sub() MainWindow.Press("tsmiAddView_Click", Nothing, EventArgs.Empty))
        Dim combo As ComboBox = MainWindow.Control(Of ComboBox)("cmbView")
        combo.SelectedIndex = 0
        Dim viewGrid As DataGridView = Grid("dgvView")
        viewGrid.Focus()
        viewGrid.CurrentCell = viewGrid.Item(1, 1)
        ' Picking an item in the editing combo changes the current view's mode at once, before the
        ' cell is left.
        CType(viewGrid.EditingControl, ComboBox).SelectedIndex = 1
        Assert.Equal(DisplayMode.Name2, form.CurrentView.Background)
        ' Switching to the second view ends the edit, and the cell then shows the new view's own
        ' mode rather than the value just chosen.
        combo.SelectedIndex = 1
        Assert.False(viewGrid.IsCurrentCellInEditMode)
        Assert.Equal("表示名１", viewGrid.Item(1, 1).FormattedValue)
    End Sub

    <Fact>
    Public Sub EmptyOrDuplicateNamesAreRefusedAndTheOldValueComesBack()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1200, 1000)
        Dim b As ImageObject = Canvas.Drop("Circle", 1400, 1000)
        form.SelectItem(b, False)
        ' A name already used by another node, here Square1, is refused: a message box with the
        ' caption shown here is answered OK and the old name stays.
        Assert.Equal("基本情報", Dialogs.Answer(DialogResult.OK, Sub() Edit("dgvBasic", 0, "Square1")))
        Assert.Equal("Circle1", b.Text)
        Assert.Equal("基本情報", Dialogs.Answer(DialogResult.OK, Sub() Edit("dgvBasic", 0, "")))
        Assert.Equal("Circle1", b.Text)
        Grid("dgvBasic").Item(1, 1).Value = False
        ' Row 2 takes input only after the flag is cleared; an empty entry is refused and the cell
        ' itself gets the old value back.
        Assert.Equal("基本情報", Dialogs.Answer(DialogResult.OK, Sub() Edit("dgvBasic", 2, "")))
        Assert.Equal("Circle1", b.Label)
        Assert.Equal("Circle1", Grid("dgvBasic").Item(1, 2).Value)
        form.SelectItem(Nothing, False)
        ' With nothing selected the view grid is active, and an empty title is refused under a
        ' different caption.
        Assert.Equal("ビュー", Dialogs.Answer(DialogResult.OK, Sub() Edit("dgvView", 0, "")))
        Assert.Equal("新規ビュー1", form.CurrentView.Title)
    End Sub

    <Fact>
    Public Sub ConnectorGridSetsArrowsAndIsReadOnlyWhenHidden()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1200, 1000)
        Dim b As ImageObject = Canvas.Drop("Circle", 1400, 1000)
        LinkTool.FindOrCreateLink(a, b, form.CurrentView.Links)
        Dim link As Connector = form.CurrentView.FindLink(a.Name, b.Name)
        form.SelectItem(link, False)
        Grid("dgvConnector").Item(1, 0).Value = True
        Assert.True(link.StartEnd.IsFilled)
        UndoManager.Undo()
        Assert.False(link.StartEnd.IsFilled)
        link.Visible = False
        ' Selecting the link again rebuilds the grid, so a hidden link's rows come up read-only.
        form.SelectItem(link, False)
        Assert.True(Grid("dgvConnector").Item(1, 0).ReadOnly)
    End Sub

    <Fact>
    Public Sub DisplayModeChangesEveryCaptionAndIsUndoable()
        Dim form As MainForm = MainWindow.Open()
        Dim a As ImageObject = Canvas.Drop("Square", 1200, 1000)
        form.SelectItem(Nothing, False)
        ' Row 1 of the view grid is the display mode; changing it relabels every node through
        ' GetLabel, and undo returns only the latest change.
        Grid("dgvView").Item(1, 1).Value = DisplayMode.Name2
        Assert.Equal("四角1", a.GetLabel(True))
        Grid("dgvView").Item(1, 1).Value = DisplayMode.Name1And2
        Assert.Equal("Square1" & vbLf & "[四角1]", a.GetLabel(True))
        UndoManager.Undo()
        Assert.Equal(DisplayMode.Name2, form.CurrentView.Background)
        ' A title edit also updates the view selector's text.
        Edit("dgvView", 0, "Renamed")
        Assert.Equal("Renamed", form.CurrentView.Title)
        Assert.Equal("Renamed", MainWindow.Control(Of ComboBox)("cmbView").Text)
    End Sub

    <Fact>
    Public Sub AddEditAndDeleteViews()
        Dim form As MainForm = MainWindow.Open()
        Dim first As View = form.CurrentView
        Dim a As ImageObject = Canvas.Drop("Square", 1200, 1000)
        Dialogs.Answer(DialogResult.OK, Sub() MainWindow.Press("tsmiAddView_Click", Nothing, EventArgs.Empty))
        Assert.Equal(2, ViewCollection.Current.Count)
        Dim second As View = form.CurrentView
        ' Each new view is numbered in turn, starts empty and becomes current.
        Assert.Equal("新規ビュー2", second.Title)
        Assert.Equal(0, second.Nodes.Count)

        Dim combo As ComboBox = MainWindow.Control(Of ComboBox)("cmbView")
        form.SelectItem(a, False)
        ' Switching back to the first view keeps the selected node.
        combo.SelectedIndex = 0
        Assert.Same(first, form.CurrentView)
        Assert.Same(a, form.SelectedItem)

        ' The dialog is built but never shown; invoking its handler checks the input. A width of
        ' 500 and an empty height are each refused under their own captions, and the view keeps
        ' its width of 2560.
        Dim tooSmall As New ViewEditDialog(first)
        tooSmall.Controls.Find("txtWidth", True)(0).Text = "500"
        Assert.Equal("ビューの編集", Dialogs.Answer(DialogResult.OK, Sub() Parts.Click(tooSmall, "button1_Click")))
        Assert.Equal(2560, first.Width)
        tooSmall.Controls.Find("txtWidth", True)(0).Text = "3000"
        tooSmall.Controls.Find("txtHeight", True)(0).Text = ""
        Assert.Equal("ビューの追加", Dialogs.Answer(DialogResult.OK, Sub() Parts.Click(tooSmall, "button1_Click")))
        Assert.Equal(2560, first.Width)

        ' The confirmation is answered OK; the current view is deleted, the other one becomes
        ' current and the selection is cleared.
        Dialogs.Answer(DialogResult.OK, Sub() MainWindow.Press("tsmiDeleteView_Click", Nothing, EventArgs.Empty))
        Assert.Equal(1, ViewCollection.Current.Count)
        Assert.Same(second, form.CurrentView)
        Assert.Null(form.SelectedItem)
        ' The last remaining view cannot be deleted, and undo brings back the deleted view with
        ' its node.
        Assert.Equal("ビューの削除", Dialogs.Answer(DialogResult.OK, Sub() MainWindow.Press("tsmiDeleteView_Click", Nothing, EventArgs.Empty)))
        Assert.Equal(1, ViewCollection.Current.Count)
        UndoManager.Undo()
        Assert.Equal(2, ViewCollection.Current.Count)
        Assert.NotNull(ViewCollection.Current.FindView(first.Name).FindNodeByName(a.Name))
    End Sub
End Class

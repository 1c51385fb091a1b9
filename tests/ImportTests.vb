Imports System.Text

''' <summary>
''' Object and node import, symbol renaming, the symbol list's delete, settings and about.
''' </summary>
Public Class ImportTests
    ''' <summary>
    ''' Encoding.GetBytes writes no byte-order mark, so readers of these files must tell encodings
    ''' from the content alone.
    ''' </summary>
    Private Shared Function WriteFile(ByVal text As String, ByVal encoding As Encoding) As String
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(path, encoding.GetBytes(text))
        Return path
    End Function

    ''' <summary>
    ''' Shows the importer, gives every row the type and presses OK, as the user does.
    ''' </summary>
    Private Shared Sub AssignAndConfirm(ByVal form As SymbolImportForm, ByVal typeName As String)
        ' The last combo item whose text equals the type name is chosen. Every row is selected and
        ' moved right, and OK must then be enabled before it is pressed.
        form.Show()
        Dim combo As ComboBox = Parts.Field(Of ComboBox)(form, "cmbSymbol")
        For i As Integer = 0 To combo.Items.Count - 1
            If combo.Items(i).ToString() = typeName Then combo.SelectedIndex = i
        Next
        Dim rows As ListBox = Parts.Field(Of ListBox)(form, "lbImportObjects")
        For i As Integer = 0 To rows.Items.Count - 1
            rows.SetSelected(i, True)
        Next
        Parts.Click(form, "btnRight_Click")
        Assert.True(Parts.Field(Of Button)(form, "btnOK").Enabled)
        Parts.Click(form, "btnOK_Click")
    End Sub

    <Fact>
    Public Sub ObjectImportRegistersEachRowUnderItsTypeAndUndoRemovesThem()
        MainWindow.Open()
        ' Each row holds a full name, display name 1 and display name 2. The second row leaves the
        ' last field empty, which is accepted.
        Dim path As String = WriteFile("システム全体,全体,ゼン" & vbCrLf & "表甲,甲,", Encoding.UTF8)
        Dim ok As Boolean, message As String = Nothing, count As Integer
        Dim batch As New CommandBatch()
        ' The constructor reads the file at once and reports success and a row count of 2 through
        ' its ByRef arguments.
        Dim importer As New SymbolImportForm(path, False, batch, ok, message, count)
        Assert.True(ok)
        Assert.Equal(2, count)
        AssignAndConfirm(importer, "テーブル")
        ' The importer's changes are queued in the batch, so executing it makes one undo step that
        ' removes both objects.
        UndoManager.Execute(batch)
        Dim first As LabelNode = ObjectRegistry.Current.FindObjectByName("システム全体")
        Assert.Equal("Table.00001", first.Caption)
        Assert.Equal("全体", first.DisplayLabel)
        Assert.Equal("ゼン", first.Subtitle)
        Assert.Equal(2, ObjectRegistry.Current.CountOf("Table"))
        UndoManager.Undo()
        Assert.Equal(0, ObjectRegistry.Current.CountAll())
    End Sub

    <Fact>
    Public Sub CancellingTheObjectImporterRecordsNoUndoStep()
        MainWindow.Open()
        Dim path As String = WriteFile("表甲,甲,", Encoding.UTF8)
        ' Two forms are handled: an open-file dialog, where the path is typed into its editable
        ' combo before Open is clicked, and the importer, which is cancelled.
        Dialogs.WhileShown(Sub() MainWindow.Press("tsmiSymbolImporter_Click", Nothing, EventArgs.Empty),
                           Sub(f)
                               If TypeOf f Is SymbolImportForm Then
                                   Parts.Click(f, "btnCancel_Click")
                               Else
                                   f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                                   f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                               End If
                           End Sub, 2)
        Assert.Equal(0, UndoManager.UndoCount)
        Assert.Null(ObjectRegistry.Current.FindObjectByName("表甲"))
    End Sub

    <Fact>
    Public Sub EncodingsAreToldApart()
        Dim text As String = "テーブル乙,乙表,オツ"
        For Each name As String In {"utf-8", "shift_jis", "euc-jp"}
            Dim path As String = WriteFile(text, Encoding.GetEncoding(name))
            ' For each of three encodings the detector must name the writing encoding and leave
            ' the stream back at position 0.
            Using fs As New IO.FileStream(path, IO.FileMode.Open)
                Dim found As Encoding = App.Files.EncodingDetector.DetectEncoding(fs)
                Assert.Equal(Encoding.GetEncoding(name).WebName, found.WebName)
                Assert.Equal(0, fs.Position)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub MalformedOrImportedFilesAreRefusedWithTheirMessages()
        MainWindow.Open()
        Dim ok As Boolean, message As String = Nothing, count As Integer
        ' Each bad file gives its own message: two fields is a format error, and an empty first or
        ' second field is refused. An empty third field is allowed.
        Dim checks As New Dictionary(Of String, String) From {
            {"a,b", "ファイル形式が不正です。"},
            {",b,c", "完全名をカラにすることはできません。"},
            {"a,,c", "表示名１をカラにすることはできません。"}}
        For Each check As KeyValuePair(Of String, String) In checks
            Dim importer As New SymbolImportForm(WriteFile(check.Key, Encoding.UTF8), False, New CommandBatch(), ok, message, count)
            Assert.False(ok)
            Assert.Equal(check.Value, message)
        Next
        ' A row whose full name is already registered makes the whole file refused.
        ObjectRegistry.Current.AddObject("Data", "known", "k", "")
        Dim again As New SymbolImportForm(WriteFile("known,k,", Encoding.UTF8), False, New CommandBatch(), ok, message, count)
        Assert.False(ok)
        Assert.Equal("既に取り込まれています。", message)
    End Sub

    <Fact>
    Public Sub NodeImportRegistersPlacesAndConnectsInOneUndoStep()
        Dim form As MainForm = MainWindow.Open()
        ObjectRegistry.Current.AddObject("Data", "known", "k", "")
        ' Each line is a from,to pair of names, in Shift JIS with LF endings. One name is known
        ' and two are new, giving 2 unregistered objects and 3 nodes, with unknown set and
        ' consistent cleared.
        Dim path As String = WriteFile("known,new1" & vbLf & "new2,known" & vbLf, Encoding.GetEncoding("shift_jis"))
        Dim unknown As Boolean, consistent As Boolean, objects As Integer, nodes As Integer
        Dim batch As New CommandBatch()
        DiagramLoader.SetBatch(batch)
        DiagramLoader.LoadFile(path, unknown, consistent, objects, nodes)
        Assert.True(unknown)
        Assert.False(consistent)
        Assert.Equal(2, objects)
        Assert.Equal(3, nodes)
        Dim ok As Boolean, message As String = Nothing
        ' The second constructor takes the unregistered names and queues their registration as
        ' Person objects in the same batch.
        AssignAndConfirm(New SymbolImportForm(DiagramLoader.UnregisteredNames, True, batch, ok, message), "人物")
        DiagramLoader.Bounds = New Rectangle(1000, 1000, 400, 300)
        ' Layout places all three nodes inside the given bounds and links them by title.
        DiagramLoader.ApplyLayout()
        Assert.Equal(3, form.CurrentView.Nodes.Count)
        For Each node As ImageObject In form.CurrentView.Nodes.Values
            Assert.True(New RectangleF(1000, 1000, 400, 300).Contains(node.Bounds))
        Next
        Assert.NotNull(form.CurrentView.FindLinkByTitle("known", "new1"))
        Assert.NotNull(form.CurrentView.FindLinkByTitle("new2", "known"))
        ' One undo takes off the nodes and the two new objects, leaving only the known one.
        UndoManager.Undo()
        Assert.Equal(0, form.CurrentView.Nodes.Count)
        Assert.Equal(1, ObjectRegistry.Current.CountAll())
        ' A line with three fields is not a node pair, so loading throws.
        Assert.Throws(Of Exception)(Sub() DiagramLoader.LoadFile(WriteFile("a,b,c", Encoding.UTF8), unknown, consistent, objects, nodes))
    End Sub

    <Fact>
    Public Sub RenamingASymbolTypeRenamesNewObjectsAndIsUndoable()
        MainWindow.Open()
        Dim symbol As SymbolImageData = CType(ObjectRegistry.ObjectTypes("Square"), SymbolImageData)
        Dim dialog As New SymbolImageForm(symbol)
        Parts.Field(Of TextBox)(dialog, "txtSymbolName1").Text = "Box"
        Parts.Field(Of TextBox)(dialog, "txtSymbolName2").Text = "箱"
        ' Renaming the Square type changes the palette's first entry to the second name.
        Parts.Click(dialog, "btnOK_Click")
        Assert.Equal("箱", Parts.Field(Of ListView)(PaletteForm.Instance, "lvTypes").Items(0).Text)
        Dim item As LabelNode = ObjectRegistry.Current.AddObject("Square")
        ' New objects are then named from the new names plus a sequence number, and undo restores
        ' both original names.
        Assert.Equal("Box1", item.Label)
        Assert.Equal("箱1", item.Subtitle)
        UndoManager.Undo()
        Assert.Equal("四角", symbol._currentText)
        Assert.Equal("Square", symbol._currentName)
    End Sub

    <Fact>
    Public Sub SymbolListDeletesOnlyAnObjectNoViewUses()
        Dim form As MainForm = MainWindow.Open()
        Dim used As ImageObject = Canvas.Drop("Circle", 1200, 1000)
        Dim spare As LabelNode = ObjectRegistry.Current.AddObject("Circle")
        Dim list As SymbolListForm = SymbolListForm.Instance
        Dim tree As TreeView = Parts.Field(Of TreeView)(list, "tvSymbols")
        Dim menu As ToolStripMenuItem = Parts.Field(Of ToolStripMenuItem)(list, "tsmiDelete")
        ' The Circle on the view cannot be deleted from the symbol list, so the menu item is
        ' disabled when its tree node is selected.
        tree.SelectedNode = App.Files.TreeHelper.FindNode(ObjectRegistry.Current.RootNode, used.Name)
        Parts.Click(list, "cmsTreeView_Opening", New System.ComponentModel.CancelEventArgs())
        Assert.False(menu.Enabled)
        ' The spare object is found by its Caption and has no node, so Delete is enabled. It
        ' removes one Circle, and undo brings it back.
        tree.SelectedNode = App.Files.TreeHelper.FindNode(ObjectRegistry.Current.RootNode, spare.Caption)
        Parts.Click(list, "cmsTreeView_Opening", New System.ComponentModel.CancelEventArgs())
        Assert.True(menu.Enabled)
        Parts.Click(list, "tsmiDelete_Click")
        Assert.Equal(1, ObjectRegistry.Current.CountOf("Circle"))
        UndoManager.Undo()
        Assert.Equal(2, ObjectRegistry.Current.CountOf("Circle"))
    End Sub

    <Fact>
    Public Sub SettingsSetAndClearTheFileAssociation()
        MainWindow.Open()
        ' The dialog first sets the association, then clears it. The extension key exists only
        ' while wanted, and its default value names the file-type key.
        For Each wanted As Boolean In {True, False}
            Dim dialog As New FileAssociationDialog()
            dialog.Show()
            Parts.Field(Of CheckBox)(dialog, "chkAssociate").Checked = wanted
            Dialogs.Answer(DialogResult.OK, Sub() Parts.Click(dialog, "btnOk_Click"))
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(".nsc")
            Assert.Equal(wanted, key IsNot Nothing)
            If wanted Then Assert.Equal("Brilenex", key.GetValue(""))
            If Not wanted Then Continue For
            Dim icon As String = CStr(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Brilenex\DefaultIcon").GetValue(""))
            ' The registered icon path is rebased from the startup path to the test assembly's
            ' directory before checking that the file exists.
            Assert.True(File.Exists(icon.Replace(Application.StartupPath, Path.GetDirectoryName(New Uri(GetType(MainForm).Assembly.CodeBase).LocalPath))))
        Next
        ' The extension key alone also counts as associated, and unticking removes it.
        Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(".nsc").Close()
        Dim oneKey As New FileAssociationDialog()
        oneKey.Show()
        Parts.Field(Of CheckBox)(oneKey, "chkAssociate").Checked = False
        Dialogs.Answer(DialogResult.OK, Sub() Parts.Click(oneKey, "btnOk_Click"))
        Assert.Null(Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(".nsc"))
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndClosesByItsButton()
        MainWindow.Open()
        Dim about As New SplashForm(False)
        Dim version As String = Nothing
        ' The about box runs modally while the callback reads the version label and closes it
        ' through its button.
        Dialogs.WhileShown(Sub() about.ShowDialog(), Sub(f)
                                                         version = Parts.Field(Of Label)(f, "lblVersion").Text
                                                         Parts.Field(Of Button)(f, "button1").PerformClick()
                                                     End Sub)
        Assert.Equal("Version 1.0.0", version)
        Assert.False(about.Visible)
    End Sub
End Class

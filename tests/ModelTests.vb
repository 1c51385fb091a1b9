<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The registry and view rules that saving, placing and deleting rest on.
''' </summary>
Public Class ModelTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from an empty registry and
    ''' view collection; these Current instances are shared statics, which is why the assembly turns
    ''' off parallel test runs.
    ''' </summary>
    Public Sub New()
        ObjectRegistry.ResetCurrent()
        ViewCollection.Reset()
    End Sub

    <Fact>
    Public Sub AddObjectNumbersPerTypeAndReusesAFreedNumber()
        ' Captions are the type name plus a five-digit counter kept per type: two Circles get
        ' 00001 and 00002, while the first Square starts again at 00001. Once Circle.00001 is
        ' removed, the next Circle takes the freed 00001 rather than 00003.
        Dim reg As ObjectRegistry = ObjectRegistry.Current
        Assert.Equal("Circle.00001", reg.AddObject("Circle").Caption)
        Assert.Equal("Circle.00002", reg.AddObject("Circle").Caption)
        Assert.Equal("Square.00001", reg.AddObject("Square").Caption)
        reg.RemoveObject("Circle.00001")
        Assert.Null(reg.FindObject("Circle.00001"))
        Assert.Equal("Circle.00001", reg.AddObject("Circle").Caption)
        ' Removing the only Square brings its type count back to zero.
        reg.RemoveObject("Square.00001")
        Assert.Equal(0, reg.CountOf("Square"))
    End Sub

    <Fact>
    Public Sub RemoveObjectRefusesAnObjectAViewUses()
        Dim view As View = ViewCollection.Current.CreateView("v", View.DefaultWidth, View.DefaultHeight)
        ' The node's Name is also a registry key, so removing that object while the view still
        ' holds the node must throw.
        Dim node As ImageObject = View.CreateNodeByName(view, "Data", 100, 100)
        Assert.Throws(Of Exception)(Sub() ObjectRegistry.Current.RemoveObject(node.Name))
    End Sub

    <Fact>
    Public Sub GetTextFollowsTheDisplayMode()
        ' With both names set, Auto gives the same text as Name1And2, and passing True puts the
        ' bracketed second name on its own line. Once the subtitle is empty, Name2 falls back to
        ' the first name.
        Dim item As LabelNode = ObjectRegistry.Current.AddObject("Data", "Full", "Name one", "Name two")
        Assert.Equal("Name one", item.GetText(False, DisplayMode.Name1))
        Assert.Equal("Name two", item.GetText(False, DisplayMode.Name2))
        Assert.Equal("Name one[Name two]", item.GetText(False, DisplayMode.Name1And2))
        Assert.Equal("Name one" & vbLf & "[Name two]", item.GetText(True, DisplayMode.Name1And2))
        Assert.Equal("Name one[Name two]", item.GetText(False, DisplayMode.Auto))
        item.Subtitle = ""
        Assert.Equal("Name one", item.GetText(False, DisplayMode.Name2))
    End Sub

    <Fact>
    Public Sub GetObjectCategoryTellsTypesObjectsAndOthers()
        ' The category follows the key's shape, not what is registered: Circle.00003 counts as
        ' User in an empty registry, while an unknown type, a bare word or an extra dotted part
        ' gives Other.
        Assert.Equal(ItemKind.BuildIn, ObjectRegistry.GetObjectCategory("Circle"))
        Assert.Equal(ItemKind.User, ObjectRegistry.GetObjectCategory("Circle.00003"))
        Assert.Equal(ItemKind.Other, ObjectRegistry.GetObjectCategory("root"))
        Assert.Equal(ItemKind.Other, ObjectRegistry.GetObjectCategory("Nope.00001"))
        Assert.Equal(ItemKind.Other, ObjectRegistry.GetObjectCategory("Circle.1.2"))
    End Sub

    <Fact>
    Public Sub SaveThenLoadGivesBackObjectsNodesLinksAndGroups()
        Dim view As View = ViewCollection.Current.CreateView("v", View.DefaultWidth, View.DefaultHeight)
        Dim outer As ImageObject = View.CreateNodeByName(view, "System", 400, 400)
        outer.IsAttached = True
        Dim inner As ImageObject = View.CreateNodeByName(view, "Table", 400, 420)
        view.AddToTree(inner)
        Dim other As ImageObject = View.CreateNodeByName(view, "Person", 900, 400)
        other.Data.LabelText = "a comment"
        other.Frame.Enabled = True
        view.Links.Add(New Connector(inner, other, True, True, False, True))
        view.Background = DisplayMode.Name2

        ' Registry and views share one stream and are read back in the order they were written,
        ' after rewinding it to the start.
        Dim buffer As New MemoryStream()
        Dim w As New BinaryWriter(buffer)
        ObjectRegistry.Save(w, ObjectRegistry.Current)
        ViewCollection.Save(w, ViewCollection.Current)
        buffer.Position = 0
        Dim r As New BinaryReader(buffer)
        ObjectRegistry.Load(r)
        ViewCollection.Load(r)

        Dim back As View = ViewCollection.Current.First()
        Assert.Equal("v", back.Title)
        Assert.Equal(DisplayMode.Name2, back.Background)
        Assert.Equal(3, back.Nodes.Count)
        Dim backOuter As ImageObject = back.FindNodeByName(outer.Name)
        Dim backInner As ImageObject = back.FindNodeByName(inner.Name)
        Assert.True(backOuter.IsAttached)
        ' Group membership comes back as shared objects: the inner node's Group is the same
        ' instance as the outer node's Members.
        Assert.Same(backOuter.Members, backInner.Group)
        Assert.Contains(backInner, backOuter.Members.Children)
        Assert.Equal(420.0F, backInner.CenterY)
        Dim link As Connector = back.FindLink(inner.Name, other.Name)
        Assert.True(link.StartEnd.IsFilled)
        Assert.False(link.EndEnd.IsFilled)
        Dim backOther As ImageObject = back.FindNodeByName(other.Name)
        Assert.Equal("a comment", backOther.Frame.Text)
        Assert.True(backOther.Frame.Enabled)
        ' Loading must not duplicate objects: the count is still the three placed nodes.
        Assert.Equal(3, ObjectRegistry.Current.CountAll())
    End Sub
End Class

' Holds reversible property edits built on ViewTransformAction. Each class stores the target's
' name and values at construction. BuildTransform applies the new state and BuildPreviewTransform
' applies the old one. Targets are looked up again by name in the current view on every run rather
' than held. Commands that change what GetLabel shows rewrite the object's entry in both the view
' tree and the registry tree. Boolean commands keep only the requested state and get the other
' direction by negation, the text commands and the view mode keep explicit old values, and the
' reload command keeps a cloned view snapshot.
Namespace App.Commands

    ''' <summary>
    ''' Sets one end flag of the link named by object and title. _isStart selects StartEnd,
    ''' otherwise EndEnd. The forward direction applies _filled and the reverse applies its
    ''' negation, so the prior value is taken to be the opposite.
    ''' </summary>
    Public Class ConnectorArrowCommand
        Inherits ViewTransformAction

        ''' <summary>
        ''' Together with _title this finds the connector through FindLink on each run; the
        ''' connector itself is never cached.
        ''' </summary>
        Private _objectName As String
        Private _title As String
        Private _isStart As Boolean
        ''' <summary>
        ''' The value the chosen end holds after BuildTransform. Example: isStart True and filled
        ''' True give StartEnd.IsFilled True forward and False in reverse, whatever it was before.
        ''' </summary>
        Private _filled As Boolean

        Public Sub New(ByVal objectName As String, ByVal title As String, ByVal isStart As Boolean, ByVal filled As Boolean)
            Me._objectName = objectName
            Me._title = title
            Me._isStart = isStart
            Me._filled = filled
            ' SelectedNames receives the key that Link.JoinNames builds from both parts, so the
            ' entry names the link rather than the object alone.
            Me.SelectedNames.Add(App.Model.Link.JoinNames(objectName, title))
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim connector As App.Model.Connector = MainForm.Instance.CurrentView.FindLink(Me._objectName, Me._title)
            If Me._isStart Then
                connector.StartEnd.IsFilled = Me._filled
            Else
                connector.EndEnd.IsFilled = Me._filled

            End If

            ' Links are marked dirty only after the flag is written, in both directions, so the
            ' mark always follows the final value.
            MainForm.Instance.CurrentView.MarkLinksDirty()
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim connector As App.Model.Connector = MainForm.Instance.CurrentView.FindLink(Me._objectName, Me._title)
            If Me._isStart Then
                connector.StartEnd.IsFilled = Not Me._filled
            Else
                connector.EndEnd.IsFilled = Not Me._filled

            End If
            MainForm.Instance.CurrentView.MarkLinksDirty()
        End Sub
    End Class

    ''' <summary>
    ''' Sets node.UseLabel and keeps the current view's tree and the registry's tree in step with the
    ''' resulting label.
    ''' </summary>
    Public Class ObjectUseLabelCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _state As Boolean
        ''' <summary>
        ''' Captured once in the constructor; only the reverse direction writes it back.
        ''' </summary>
        Private _previousLabel As String

        ''' <summary>
        ''' The node must already exist in the current view, because its Label is read here before
        ''' any transform runs.
        ''' </summary>
        Public Sub New(ByVal item As String, ByVal state As Boolean)
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(item)

            Me._objectName = item
            Me._state = state
            Me.SelectedNames.Add(item)
            Me._previousLabel = node.Label

        End Sub

        Protected Overrides Sub BuildTransform()
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            ' The forward direction leaves node.Label as it is and changes only the flag.
            node.UseLabel = Me._state

            ' Node text and position are recomputed after UseLabel is set, because GetLabel is read
            ' after the assignment. The view tree takes its parent key from the view's own tree
            ' node tag; the registry tree takes it from node.Data.OwnerTitle.
            Dim treeNode As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            treeNode.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(node).Tag.ToString)


            ' The registry tree gets the same text, so both trees agree after the change.
            Dim node2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            node2.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), node.Data.OwnerTitle)

        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            ' Example: state True turns UseLabel on going forward, so here it becomes False and
            ' the check below restores the captured label.
            node.UseLabel = Not Me._state
            ' The captured label is restored when the flag goes back off. With the flag on, the
            ' label follows the full name.
            If Not node.UseLabel Then

                node.Label = Me._previousLabel

            End If

            ' The trees are refreshed after the label is restored, so they show the restored text.
            Dim treeNode As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            treeNode.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(node).Tag.ToString)


            Dim node2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            node2.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), node.Data.OwnerTitle)

        End Sub

    End Class

    ''' <summary>
    ''' Sets node.Visible. The reverse direction applies the negated value, so the object is taken to
    ''' have started in the opposite state.
    ''' </summary>
    Public Class ObjectVisibleCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _state As Boolean

        ''' <summary>
        ''' Nothing is read from the node here; only the requested state is stored.
        ''' </summary>
        Public Sub New(ByVal item As String, ByVal state As Boolean)
            Me._objectName = item
            Me._state = state
            Me.SelectedNames.Add(item)
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            ' Example: state False hides the object going forward and shows it in reverse.
            node.Visible = Me._state
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            node.Visible = Not Me._state
        End Sub
    End Class

    ''' <summary>
    ''' Same pattern for node.Frame.Enabled: the reverse direction applies the negation of the given
    ''' state.
    ''' </summary>
    Public Class CommentVisibleCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _state As Boolean

        Public Sub New(ByVal item As String, ByVal state As Boolean)
            Me._objectName = item
            Me._state = state
            Me.SelectedNames.Add(item)
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            ' Example: state True enables the frame going forward and disables it in reverse.
            node.Frame.Enabled = Me._state

        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            node.Frame.Enabled = Not Me._state

        End Sub
    End Class

    ''' <summary>
    ''' Both the old and the new full name are passed in, so each direction sets a known value
    ''' rather than a negation. Both trees get the new label, and their tooltips show the prefix
    ''' followed by node.Text.
    ''' </summary>
    Public Class ObjectFullNameCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _newText As String
        Private _oldText As String

        ''' <summary>
        ''' Both texts come from the caller and nothing is read from the node here. For the reverse
        ''' to put back what was there, oldText must match the node's current full name.
        ''' </summary>
        Public Sub New(ByVal item As String, ByVal newText As String, ByVal oldText As String)
            MainForm.Instance.CurrentView.FindNodeByName(item)

            Me._objectName = item
            Me._newText = newText
            Me._oldText = oldText
            Me.SelectedNames.Add(item)
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)

            ' node.Text is written before the tree entries are built, because GetLabel and the
            ' tooltip both read it afterwards.
            node.Text = Me._newText

            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            tn.ToolTipText = "完全名:" & node.Text

            ' The text set on the entry just above is passed to MoveNode again, together with the
            ' registry's image index and the view's parent key.
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(node).Tag.ToString)

            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            tn2.ToolTipText = "完全名:" & node.Text

            ' The registry tree uses node.Data.OwnerTitle as its parent key, matching the
            ' view-tree call above.
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), node.Data.OwnerTitle)
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            ' The reverse repeats the same four tree updates, so both trees and both tooltips end
            ' on the old full name.
            node.Text = Me._oldText

            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            tn.ToolTipText = "完全名:" & node.Text

            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(node).Tag.ToString)

            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            tn2.ToolTipText = "完全名:" & node.Text

            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), node.Data.OwnerTitle)
        End Sub

    End Class

    ''' <summary>
    ''' Swaps node.Label between the given new and old values, then refreshes the object's node in
    ''' both trees.
    ''' </summary>
    Public Class ObjectDisplayName1Command
        Inherits ViewTransformAction

        Private _objectName As String
        Private _newLabel As String
        Private _oldLabel As String

        Public Sub New(ByVal item As String, ByVal newLabel As String, ByVal oldLabel As String)

            MainForm.Instance.CurrentView.FindNodeByName(item)

            Me._objectName = item
            Me._newLabel = newLabel
            Me.SelectedNames.Add(item)

            Me._oldLabel = oldLabel
        End Sub

        Protected Overrides Sub BuildTransform()

            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)

            ' Label is written first because GetLabel below reads the node, so both trees take
            ' their text from the new value.
            node.Label = Me._newLabel

            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(node).Tag.ToString)


            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), node.Data.OwnerTitle)

        End Sub

        Protected Overrides Sub BuildPreviewTransform()

            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            ' The reverse restores the old label supplied by the caller, not a value read from the
            ' node.
            node.Label = Me._oldLabel


            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(node).Tag.ToString)


            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), node.Data.OwnerTitle)

        End Sub

    End Class

    ''' <summary>
    ''' Swaps node.Subtitle between the given new and old values, then refreshes the object's node in
    ''' both trees.
    ''' </summary>
    Public Class ObjectDisplayName2Command
        Inherits ViewTransformAction

        Private _objectName As String
        Private _newSubtitle As String
        Private _oldSubtitle As String

        Public Sub New(ByVal item As String, ByVal newSubtitle As String, ByVal oldSubtitle As String)

            MainForm.Instance.CurrentView.FindNodeByName(item)

            Me._objectName = item
            Me._newSubtitle = newSubtitle
            Me.SelectedNames.Add(item)

            Me._oldSubtitle = oldSubtitle
        End Sub

        ''' <summary>
        ''' Works like ObjectDisplayName1Command with Subtitle in place of Label; the tree text is
        ''' whatever GetLabel derives after the write.
        ''' </summary>
        Protected Overrides Sub BuildTransform()

            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)

            node.Subtitle = Me._newSubtitle

            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(node).Tag.ToString)


            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), node.Data.OwnerTitle)

        End Sub

        Protected Overrides Sub BuildPreviewTransform()

            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            ' The old subtitle comes from the caller, so it must match the node's value before the
            ' forward change for a round trip to be exact.
            node.Subtitle = Me._oldSubtitle


            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(node).Tag.ToString)


            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = node.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, node.Name, node.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(node), node.Data.OwnerTitle)

        End Sub

    End Class

    ''' <summary>
    ''' The forward direction sets only node.Frame.Text. The reverse also puts the frame centre back
    ''' to the oldX and oldY given at construction.
    ''' </summary>
    Public Class CommentTextCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _newComment As String
        Private _oldComment As String
        ''' <summary>
        ''' _oldX and _oldY are frame centre coordinates supplied by the caller; only the reverse
        ''' direction uses them.
        ''' </summary>
        Private _oldX As Single
        Private _oldY As Single

        Public Sub New(ByVal item As String, ByVal newComment As String, ByVal oldComment As String, ByVal oldX As Single, ByVal oldY As Single)
            MainForm.Instance.CurrentView.FindNodeByName(item)
            Me._objectName = item
            Me._newComment = newComment
            Me._oldComment = oldComment
            Me._oldX = oldX
            Me._oldY = oldY
            Me.SelectedNames.Add(item)
        End Sub

        Protected Overrides Sub BuildTransform()

            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)

            ' The forward direction leaves the frame centre wherever it currently is.
            node.Frame.Text = Me._newComment

        End Sub

        Protected Overrides Sub BuildPreviewTransform()

            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)

            node.Frame.Text = Me._oldComment
            ' Example: built with oldX 40 and oldY 25, the reverse puts the frame centre at (40,
            ' 25), whatever position it moved to in between.
            node.Frame.CenterX = Me._oldX
            node.Frame.CenterY = Me._oldY

        End Sub

    End Class

    ''' <summary>
    ''' Switches the Background display mode of the view found by _containerKey between a new mode
    ''' and the mode captured at construction.
    ''' </summary>
    Public Class ViewModeCommand
        Inherits ViewTransformAction

        Private _newMode As App.Model.DisplayMode
        Private _oldMode As App.Model.DisplayMode

        Public Sub New(ByVal mode As App.Model.DisplayMode)
            Me._newMode = mode
            ' The old mode is read from MainForm's current view, while both transforms write to
            ' the view found by _containerKey. These are the same view only when that key names
            ' the current view.
            Me._oldMode = MainForm.Instance.CurrentView.Background
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim view As Brilenex.Container.View = Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey)
            view.Background = Me._newMode
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim view As Brilenex.Container.View = Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey)
            view.Background = Me._oldMode
        End Sub
    End Class

    ''' <summary>
    ''' Switches the title of the view found by _containerKey between two titles, both supplied by
    ''' the caller.
    ''' </summary>
    Public Class ViewTitleCommand
        Inherits ViewTransformAction

        Private _newTitle As String
        Private _oldTitle As String

        Public Sub New(ByVal newTitle As String, ByVal oldTitle As String)
            Me._newTitle = newTitle
            Me._oldTitle = oldTitle
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim view As Brilenex.Container.View = Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey)
            view.Title = Me._newTitle
            ' The view combo is refreshed after each title change so it lists the title just
            ' written.
            MainForm.Instance.RefreshViewCombo()
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim view As Brilenex.Container.View = Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey)
            view.Title = Me._oldTitle
            MainForm.Instance.RefreshViewCombo()
        End Sub
    End Class

    ''' <summary>
    ''' Removes the view keyed by _containerKey and rebuilds it from a snapshot taken at
    ''' construction.
    ''' </summary>
    Public Class ReloadProjectCommand
        Inherits ViewTransformAction

        Private _savedView As Brilenex.Container.View

        ''' <summary>
        ''' The snapshot is taken only once, so the command must be built before the view is
        ''' removed. The current view is cloned against a Clone of the current registry.
        ''' </summary>
        Public Sub New()
            Dim targetContainer As Brilenex.Container.ObjectRegistry = Brilenex.Container.ObjectRegistry.Current.Clone()
            _savedView = MainForm.Instance.CurrentView.Clone(targetContainer)
        End Sub

        Protected Overrides Sub BuildTransform()
            ' After removal, the current view becomes whatever First returns from the remaining
            ' collection, and the combo is refreshed to match.
            Brilenex.Container.ViewCollection.Current.RemoveView(Me._containerKey)
            MainForm.Instance.CurrentView = Brilenex.Container.ViewCollection.Current.First()
            MainForm.Instance.RefreshViewCombo()
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            ' Each reverse run clones the registry again and builds a view from _savedView. The
            ' view added is the result of Clone, not _savedView itself.
            Dim targetContainer As Brilenex.Container.ObjectRegistry = Brilenex.Container.ObjectRegistry.Current.Clone()
            Dim view As Brilenex.Container.View = Me._savedView.Clone(targetContainer)
            Brilenex.Container.ViewCollection.Current.AddView(view)
            MainForm.Instance.CurrentView = view
            ' ClearSelection runs only when a current view is set after the assignment.
            If (Not MainForm.Instance.CurrentView Is Nothing) Then
                MainForm.Instance.CurrentView.ClearSelection()
            End If
            MainForm.Instance.RefreshViewCombo()
        End Sub
    End Class

    ''' <summary>
    ''' Sets node.IsAttached; links are marked dirty in both directions.
    ''' </summary>
    Public Class ObjectExpandCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _state As Boolean

        Public Sub New(ByVal objectName As String, ByVal expanded As Boolean)
            Me._objectName = objectName
            Me._state = expanded
            Me.SelectedNames.Add(objectName)
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            ' Example: expanded True sets IsAttached True going forward and False in reverse.
            node.IsAttached = Me._state

            MainForm.Instance.CurrentView.MarkLinksDirty()

        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            node.IsAttached = Not Me._state

            MainForm.Instance.CurrentView.MarkLinksDirty()

        End Sub
    End Class
End Namespace

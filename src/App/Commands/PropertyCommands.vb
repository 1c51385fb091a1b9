Namespace App.Commands

    ''' <summary>
    ''' Sets one end flag of the link named by object and title. _isOutput selects StartEnd,
    ''' otherwise EndEnd. The forward direction applies _flagValue and the reverse applies its
    ''' negation, so the prior value is taken to be the opposite.
    ''' </summary>
    Public Class ObjectFlagCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _title As String
        Private _isOutput As Boolean
        Private _flagValue As Boolean

        Public Sub New(ByVal objectName As String, ByVal title As String, ByVal ShuturyokuFlg As Boolean, ByVal NyuuryokuFlg As Boolean)
            Me._objectName = objectName
            Me._title = title
            Me._isOutput = ShuturyokuFlg
            Me._flagValue = NyuuryokuFlg
            ' The selection entry is the joined link name, not the object name alone.
            Me.SelectedNames.Add(App.Model.Link.JoinNames(objectName, title))
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim flg As App.Model.Connector = MainForm.Instance.CurrentView.FindLink(Me._objectName, Me._title)
            If Me._isOutput Then
                flg.StartEnd.IsFilled = Me._flagValue
            Else
                flg.EndEnd.IsFilled = Me._flagValue

            End If

            ' Links are marked dirty in both directions once the end flag has changed.
            MainForm.Instance.CurrentView.MarkLinksDirty()
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim flg As App.Model.Connector = MainForm.Instance.CurrentView.FindLink(Me._objectName, Me._title)
            If Me._isOutput Then
                flg.StartEnd.IsFilled = Not Me._flagValue
            Else
                flg.EndEnd.IsFilled = Not Me._flagValue

            End If
            MainForm.Instance.CurrentView.MarkLinksDirty()
        End Sub
    End Class

    ''' <summary>
    ''' Sets jim.UseLabel and keeps the current view's tree and the registry's tree in step with the
    ''' resulting label.
    ''' </summary>
    Public Class ObjectActivationCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _state As Boolean
        Private _previousLabel As String

        Public Sub New(ByVal item As String, ByVal sw As Boolean)
            ' The object must exist in the current view when the command is built, because its
            ' label is read here.
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(item)

            Me._objectName = item
            Me._state = sw
            Me.SelectedNames.Add(item)
            ' Captured once; the reverse direction puts this label back.
            Me._previousLabel = jim.Label

        End Sub

        Protected Overrides Sub BuildTransform()
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.UseLabel = Me._state

            ' Node text and position are recomputed after UseLabel is set, because GetLabel is read
            ' after the assignment. The view tree takes its parent key from the view's own tree
            ' node tag; the registry tree takes it from jim.Data.OwnerTitle.
            Dim node As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            node.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(jim).Tag.ToString)


            Dim node2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            node2.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), jim.Data.OwnerTitle)

        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.UseLabel = Not Me._state
            ' The captured label is restored when the flag goes back off. With the flag on, the
            ' label follows the full name.
            If Not jim.UseLabel Then

                jim.Label = Me._previousLabel

            End If

            Dim node As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            node.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(jim).Tag.ToString)


            Dim node2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            node2.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), jim.Data.OwnerTitle)

        End Sub

    End Class

    ''' <summary>
    ''' Sets jim.Visible. The reverse direction applies the negated value, so the object is taken to
    ''' have started in the opposite state.
    ''' </summary>
    Public Class ObjectLockCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _state As Boolean

        Public Sub New(ByVal item As String, ByVal sw As Boolean)
            Me._objectName = item
            Me._state = sw
            Me.SelectedNames.Add(item)
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.Visible = Me._state
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.Visible = Not Me._state
        End Sub
    End Class

    ''' <summary>
    ''' Same pattern for jim.Frame.Enabled: the reverse direction applies the negation of the given
    ''' state.
    ''' </summary>
    Public Class ObjectBoolPropertyCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _state As Boolean

        Public Sub New(ByVal item As String, ByVal sw As Boolean)
            Me._objectName = item
            Me._state = sw
            Me.SelectedNames.Add(item)
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.Frame.Enabled = Me._state

        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.Frame.Enabled = Not Me._state

        End Sub
    End Class

    ''' <summary>
    ''' Both the old and the new full name are passed in, so each direction sets a known value
    ''' rather than a negation. Both trees get the new label, and their tooltips show the prefix
    ''' followed by jim.Text.
    ''' </summary>
    Public Class ObjectFullNameCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _newText As String
        Private _oldText As String

        Public Sub New(ByVal item As String, ByVal moji As String, ByVal soupage As String)
            MainForm.Instance.CurrentView.FindNodeByName(item)

            Me._objectName = item
            Me._newText = moji
            Me._oldText = soupage
            Me.SelectedNames.Add(item)
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)

            jim.Text = Me._newText

            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            tn.ToolTipText = "完全名:" & jim.Text

            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(jim).Tag.ToString)

            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            tn2.ToolTipText = "完全名:" & jim.Text

            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), jim.Data.OwnerTitle)
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.Text = Me._oldText

            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            tn.ToolTipText = "完全名:" & jim.Text

            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(jim).Tag.ToString)

            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            tn2.ToolTipText = "完全名:" & jim.Text

            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), jim.Data.OwnerTitle)
        End Sub

    End Class

    ''' <summary>
    ''' Swaps jim.Label between the given new and old values, then refreshes the object's node in
    ''' both trees.
    ''' </summary>
    Public Class ObjectDisplayName1Command
        Inherits ViewTransformAction

        Private _objectName As String
        Private _newLabel As String
        Private _oldLabel As String

        Public Sub New(ByVal item As String, ByVal title As String, ByVal upUnc As String)

            MainForm.Instance.CurrentView.FindNodeByName(item)

            Me._objectName = item
            Me._newLabel = title
            Me.SelectedNames.Add(item)

            Me._oldLabel = upUnc
        End Sub

        Protected Overrides Sub BuildTransform()

            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)

            jim.Label = Me._newLabel

            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(jim).Tag.ToString)


            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), jim.Data.OwnerTitle)

        End Sub

        Protected Overrides Sub BuildPreviewTransform()

            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.Label = Me._oldLabel


            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(jim).Tag.ToString)


            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), jim.Data.OwnerTitle)

        End Sub

    End Class

    ''' <summary>
    ''' Swaps jim.Subtitle between the given new and old values, then refreshes the object's node in
    ''' both trees.
    ''' </summary>
    Public Class ObjectDisplayName2Command
        Inherits ViewTransformAction

        Private _objectName As String
        Private _newKind As String
        Private _oldKind As String

        Public Sub New(ByVal item As String, ByVal title As String, ByVal downUnc As String)

            MainForm.Instance.CurrentView.FindNodeByName(item)

            Me._objectName = item
            Me._newKind = title
            Me.SelectedNames.Add(item)

            Me._oldKind = downUnc
        End Sub

        Protected Overrides Sub BuildTransform()

            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)

            jim.Subtitle = Me._newKind

            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(jim).Tag.ToString)


            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), jim.Data.OwnerTitle)

        End Sub

        Protected Overrides Sub BuildPreviewTransform()

            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.Subtitle = Me._oldKind


            Dim tn As TreeNode = App.Files.TreeHelper.FindNode(MainForm.Instance.CurrentView.RootNode, Me._objectName)
            tn.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(MainForm.Instance.CurrentView.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey).GetTreeNode(jim).Tag.ToString)


            Dim tn2 As TreeNode = App.Files.TreeHelper.FindNode(Brilenex.Container.ObjectRegistry.Current.RootNode, Me._objectName)
            tn2.Text = jim.GetLabel(False, App.Model.DisplayMode.NamePath)
            App.Files.TreeHelper.MoveNode(Brilenex.Container.ObjectRegistry.Current.RootNode, jim.Name, jim.GetLabel(False, App.Model.DisplayMode.NamePath), Brilenex.Container.ObjectRegistry.GetImageIndex(jim), jim.Data.OwnerTitle)

        End Sub

    End Class

    ''' <summary>
    ''' The forward direction sets only jim.Frame.Text. The reverse also puts the frame centre back
    ''' to the X and Y given at construction.
    ''' </summary>
    Public Class ObjectPositionCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _newTitle As String
        Private _oldTitle As String
        Private _oldX As Single
        Private _oldY As Single

        Public Sub New(ByVal item As String, ByVal title As String, ByVal oldLauncher As String, ByVal X As Single, ByVal Y As Single)
            MainForm.Instance.CurrentView.FindNodeByName(item)
            Me._objectName = item
            Me._newTitle = title
            Me._oldTitle = oldLauncher
            Me._oldX = X
            Me._oldY = Y
            Me.SelectedNames.Add(item)
        End Sub

        Protected Overrides Sub BuildTransform()

            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)

            jim.Frame.Text = Me._newTitle

        End Sub

        Protected Overrides Sub BuildPreviewTransform()

            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)

            jim.Frame.Text = Me._oldTitle
            jim.Frame.CenterX = Me._oldX
            jim.Frame.CenterY = Me._oldY

        End Sub

    End Class

    ''' <summary>
    ''' The previous mode is read from the current view at construction, while both directions write
    ''' to the view found by _containerKey. Build it while that view is current.
    ''' </summary>
    Public Class ViewModeCommand
        Inherits ViewTransformAction

        Private _newMode As App.Model.DisplayMode
        Private _oldMode As App.Model.DisplayMode

        Public Sub New(ByVal mode As App.Model.DisplayMode)
            Me._newMode = mode
            Me._oldMode = MainForm.Instance.CurrentView.Background
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim kv As Brilenex.Container.View = Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey)
            kv.Background = Me._newMode
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim kv As Brilenex.Container.View = Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey)
            kv.Background = Me._oldMode
        End Sub
    End Class

    Public Class ProjectNameCommand
        Inherits ViewTransformAction

        Private _newTitle As String
        Private _oldTitle As String

        Public Sub New(ByVal newlauncher As String, ByVal oldLauncher As String)
            Me._newTitle = newlauncher
            Me._oldTitle = oldLauncher
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim goju As Brilenex.Container.View = Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey)
            goju.Title = Me._newTitle
            ' The view combo is refreshed after every title change so it shows the title just set.
            MainForm.Instance.RefreshViewCombo()
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim goju As Brilenex.Container.View = Brilenex.Container.ViewCollection.Current.FindView(Me._containerKey)
            goju.Title = Me._oldTitle
            MainForm.Instance.RefreshViewCombo()
        End Sub
    End Class

    Public Class ReloadProjectCommand
        Inherits ViewTransformAction

        Private _savedView As Brilenex.Container.View

        ''' <summary>
        ''' Snapshot taken at construction: the registry is cloned, and the current view is cloned
        ''' into that copy.
        ''' </summary>
        Public Sub New()
            Dim targetContainer As Brilenex.Container.ObjectRegistry = Brilenex.Container.ObjectRegistry.Current.Clone()
            _savedView = MainForm.Instance.CurrentView.Clone(targetContainer)
        End Sub

        Protected Overrides Sub BuildTransform()
            Brilenex.Container.ViewCollection.Current.RemoveView(Me._containerKey)
            ' After the removal, the first remaining view becomes current.
            MainForm.Instance.CurrentView = Brilenex.Container.ViewCollection.Current.First()
            MainForm.Instance.RefreshViewCombo()
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            ' A fresh clone is made on every restore. _savedView itself is never added, so it can
            ' be restored again after a later redo.
            Dim targetContainer As Brilenex.Container.ObjectRegistry = Brilenex.Container.ObjectRegistry.Current.Clone()
            Dim goju As Brilenex.Container.View = Me._savedView.Clone(targetContainer)
            Brilenex.Container.ViewCollection.Current.AddView(goju)
            MainForm.Instance.CurrentView = goju
            If (Not MainForm.Instance.CurrentView Is Nothing) Then
                MainForm.Instance.CurrentView.ClearSelection()
            End If
            MainForm.Instance.RefreshViewCombo()
        End Sub
    End Class

    ''' <summary>
    ''' Sets jim.IsAttached; links are marked dirty in both directions.
    ''' </summary>
    Public Class ObjectHiddenCommand
        Inherits ViewTransformAction

        Private _objectName As String
        Private _state As Boolean

        Public Sub New(ByVal objectName As String, ByVal Shuturyokuflg As Boolean)
            Me._objectName = objectName
            Me._state = Shuturyokuflg
            Me.SelectedNames.Add(objectName)
        End Sub

        Protected Overrides Sub BuildTransform()
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.IsAttached = Me._state

            MainForm.Instance.CurrentView.MarkLinksDirty()

        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._objectName)
            jim.IsAttached = Not Me._state

            MainForm.Instance.CurrentView.MarkLinksDirty()

        End Sub
    End Class
End Namespace

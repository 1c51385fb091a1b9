Imports Brilenex.Container
Imports App.Model
Imports App.Files

Namespace App.Commands
    'image
    Public Class PlaceTableCommand : Implements UndoableCommand
        ''' <summary>
        ''' Undo step for placing a node on the current view. The name of the created node is
        ''' appended to the caller's list on the first Apply only.
        ''' </summary>
        Private m_x As Single
        Private m_y As Single
        Private m_fileName As String
        Private m_imageFileName As List(Of String)
        Private m_addedfile As Boolean

        Private m_addedimgName As String
        Private m_kind As ItemKind

        Public Sub New(ByVal fileName As String, ByVal x As Single, ByVal y As Single, ByVal imageFileName As System.Collections.Generic.List(Of String))
            Me.m_fileName = fileName
            Me.m_x = x
            Me.m_y = y
            Me.m_imageFileName = imageFileName
            ' Starts True so only the first Apply records the node name; a redo re-creates the
            ' node without appending again.
            Me.m_addedfile = True

            ' The category is fixed when the command is built, and both Apply and Revert branch on
            ' it.
            Me.m_kind = ObjectRegistry.GetObjectCategory(fileName)

        End Sub
        Public Sub Apply() Implements UndoableCommand.Execute
            Dim iitem As ImageObject = Nothing

            Select Case Me.m_kind
                Case ItemKind.BuildIn
                    iitem = Brilenex.Container.View.CreateNodeByName(MainForm.Instance.CurrentView, Me.m_fileName, CInt(Fix(Me.m_x)), CInt(Fix(Me.m_y)))

                Case ItemKind.User
                    iitem = MainForm.Instance.CurrentView.CreateNode(ObjectRegistry.Current.FindObject(Me.m_fileName), CInt(Fix(Me.m_x)), CInt(Fix(Me.m_y)))

                Case ItemKind.Other

            End Select
            ' When no node is created (always the case for ItemKind.Other), nothing is added and
            ' m_addedimgName stays unset.
            If iitem Is Nothing Then Return
            MainForm.Instance.CurrentView.AddToTree(iitem, True)
            If Me.m_addedfile Then
                Me.m_imageFileName.Add(iitem.Name)
                Me.m_addedfile = False

                ' Revert finds the node by this remembered name, not by an object reference.
                m_addedimgName = iitem.Name

            End If
        End Sub
        Public Sub Revert() Implements UndoableCommand.Undo
            ' An Apply that created no node leaves nothing to take back.
            If Me.m_addedimgName Is Nothing Then Return
            Dim imgItem As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_addedimgName)

            MainForm.Instance.CurrentView.RemoveNode(imgItem)
            ' Detaches the node from its group as well, so the group does not keep a member that
            ' has left the view.
            If Not imgItem.Group Is Nothing Then imgItem.Group.RemoveChild(imgItem)

            TreeHelper.RemoveNode(MainForm.Instance.CurrentView.RootNode, imgItem.Name)
            MainForm.Instance.CurrentView.MarkLinksDirty()
            Select Case Me.m_kind
                Case ItemKind.BuildIn
                    '複数のitemから参照されていないならREmoveする
                    If ViewCollection.Current.CountViewsContaining(Me.m_addedimgName) = 0 Then
                        ObjectRegistry.Current.RemoveObject(Me.m_addedimgName)
                    End If
                Case ItemKind.User

                Case ItemKind.Other

            End Select

        End Sub
    End Class

    '-----------------------------------
    'connect
    '-----------------------------------
    Public Class ConnectTablesCommand : Implements UndoableCommand
        Private m_fromStr As String
        Private m_toStr As String
        Private m_result As System.Collections.Generic.List(Of String)
        Private m_firsttime As Boolean
        Private m_arrowsBefore As Boolean()
        Public Sub New(ByVal s As String, ByVal d As String, ByVal result As System.Collections.Generic.List(Of String))
            Me.m_fromStr = s
            Me.m_toStr = d
            Me.m_result = result
            Me.m_firsttime = True
        End Sub
        Public Sub Apply() Implements UndoableCommand.Execute
            Dim f As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_fromStr)
            Dim t As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_toStr)

            ' A link that already exists only gets an arrow; its arrows are kept for Revert.
            Dim existing As Connector = MainForm.Instance.CurrentView.FindLink(Me.m_fromStr, Me.m_toStr)
            Me.m_arrowsBefore = If(existing Is Nothing, Nothing, New Boolean() {existing.StartEnd.IsFilled, existing.EndEnd.IsFilled})
            LinkTool.FindOrCreateLink(f, t, MainForm.Instance.CurrentView.Links)

            '初回ならリストに追加
            If Me.m_firsttime Then
                ' Appended once per command. A redo relies on FindOrCreateLink and leaves the list
                ' unchanged.
                Me.m_result.Add(Link.JoinNames(Me.m_fromStr, Me.m_toStr))
                Me.m_firsttime = False
            End If
        End Sub
        Public Sub Revert() Implements UndoableCommand.Undo
            ' Looks the link up by the stored names, so it still finds a link that a redo
            ' re-created. A link that existed before gets its arrows back instead.
            Dim item As Connector = MainForm.Instance.CurrentView.FindLink(Me.m_fromStr, Me.m_toStr)

            If Me.m_arrowsBefore Is Nothing Then
                MainForm.Instance.CurrentView.Links.Remove(item)
            Else
                item.StartEnd.IsFilled = Me.m_arrowsBefore(0)
                item.EndEnd.IsFilled = Me.m_arrowsBefore(1)
            End If
            MainForm.Instance.CurrentView.MarkLinksDirty()
        End Sub
    End Class

    ''' <summary>
    ''' Undo step for dropping a registry object. The constructor snapshots a clone so Revert can
    ''' restore it.
    ''' </summary>
    Public Class LoadTableCommand : Implements UndoableCommand
        Private m_name As String
        Private m_data As LabelNode
        Public Sub New(ByVal name As String)
            Dim item As LabelNode = ObjectRegistry.Current.FindObject(name)
            Me.m_name = name
            ' The lookup result is used without a check, so the name must already be registered.
            Me.m_data = item.Clone()
        End Sub
        Public Sub Apply() Implements UndoableCommand.Execute
            ' The registry entry is removed only when no view still holds a node with this name;
            ' otherwise Apply changes nothing.
            If ViewCollection.Current.CountViewsContaining(Me.m_name) = 0 Then ObjectRegistry.Current.RemoveObject(Me.m_name)
        End Sub
        Public Sub Revert() Implements UndoableCommand.Undo
            ' Adds a fresh clone each time, so repeated undo and redo never share one instance.
            ObjectRegistry.Current.AddObject(Me.m_data.Clone())
        End Sub
    End Class

    ''' <summary>
    ''' Undo step for removing a node. Its group caption, data and node are snapshotted when the
    ''' command is built, before any removal.
    ''' </summary>
    Public Class RemoveTableCommand : Implements UndoableCommand
        Private m_name As String
        Private m_groupName As String
        Private m_data As LabelNode
        Private m_item As ImageObject
        Public Sub New(ByVal name As String)
            Dim item As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(name)
            Me.m_name = name
            ' The group is remembered by caption; Revert looks it up again by that name.
            Me.m_groupName = If(item.Group Is Nothing, Nothing, DirectCast(item.Group, Shape).Caption)
            Me.m_data = item.Data.Clone()
            Me.m_item = item.Clone(Me.m_data)
        End Sub
        Public Sub Apply() Implements UndoableCommand.Execute
            Dim item As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_name)
            MainForm.Instance.CurrentView.RemoveNode(item)
            If Not item.Group Is Nothing Then item.Group.RemoveChild(item)
            TreeHelper.RemoveNode(MainForm.Instance.CurrentView.RootNode, item.Name)
            MainForm.Instance.CurrentView.MarkLinksDirty()
        End Sub
        Public Sub Revert() Implements UndoableCommand.Undo
            ' The restored node is bound to the registry's current object with that caption, not
            ' to the snapshot m_data.
            Dim data As LabelNode = ObjectRegistry.Current.FindObject(DirectCast(Me.m_data, Shape).Caption)
            Dim item As ImageObject = Me.m_item.Clone(data)
            MainForm.Instance.CurrentView.AddNode(item)
            ' Tree placement under a group happens only when the node had one.
            If Me.m_groupName IsNot Nothing Then
                Dim group As ImageObject = TryCast(MainForm.Instance.CurrentView.Nodes(Me.m_groupName), ImageObject)
                MainForm.Instance.CurrentView.AddToTreeUnder(item, False, group.Members)
            End If
        End Sub
    End Class

    Public Class RemoveConnectorCommand : Implements UndoableCommand
        Private m_fromStr As String
        Private m_toStr As String
        Public Sub New(ByVal s As String, ByVal d As String)
            Me.m_fromStr = s
            Me.m_toStr = d
        End Sub
        Public Sub Apply() Implements UndoableCommand.Execute
            Dim item As Connector = Nothing
            ' Direction matters: a connector running from m_toStr to m_fromStr is not matched.
            For Each c As Connector In MainForm.Instance.CurrentView.Links
                If c.Source.Name = Me.m_fromStr AndAlso c.Target.Name = Me.m_toStr Then
                    item = c
                    Exit For
                End If
            Next
            ' Apply throws when no matching connector exists, and the view is left unchanged.
            If item Is Nothing Then Throw New Exception("コネクタが存在しません。")
            MainForm.Instance.CurrentView.Links.Remove(item)
            MainForm.Instance.CurrentView.MarkLinksDirty()
        End Sub
        Public Sub Revert() Implements UndoableCommand.Undo
            Dim f As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_fromStr)
            Dim t As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_toStr)
            LinkTool.FindOrCreateLink(f, t, MainForm.Instance.CurrentView.Links)
        End Sub
    End Class

End Namespace

' Undoable edits on MainForm.Instance.CurrentView: placing a node, linking two nodes, and removing
' a registry object, a node or a connector. Constructors store names, plus cloned snapshots for
' the removals. Apply makes the change and Revert undoes it by looking items up again by name, so
' both act on whichever view is current when they run. The placing and linking commands append
' what they made to a list owned by the caller, but only on their first Apply.
Imports Brilenex.Container
Imports App.Model
Imports App.Files

Namespace App.Commands
    Public Class PlaceNodeCommand : Implements UndoableCommand
        Private m_x As Single
        Private m_y As Single
        Private m_name As String
        Private m_selectedNames As List(Of String)
        Private m_isFirstApply As Boolean

        ''' <summary>
        ''' Set only by the first Apply that actually creates a node; later Applies leave it alone,
        ''' so Revert always looks for the name from that first Apply.
        ''' </summary>
        Private m_createdNodeName As String
        ''' <summary>
        ''' Fixed at construction and used twice: Apply picks the creation path from it, and Revert
        ''' uses it to decide whether the registry entry is cleaned up.
        ''' </summary>
        Private m_kind As ItemKind

        Public Sub New(ByVal name As String, ByVal x As Single, ByVal y As Single, ByVal selectedNames As System.Collections.Generic.List(Of String))
            Me.m_name = name
            Me.m_x = x
            Me.m_y = y
            Me.m_selectedNames = selectedNames
            Me.m_isFirstApply = True

            Me.m_kind = ObjectRegistry.GetObjectCategory(name)

        End Sub
        Public Sub Apply() Implements UndoableCommand.Execute
            Dim node As ImageObject = Nothing

            Select Case Me.m_kind
                Case ItemKind.BuildIn
                    ' Fix truncates toward zero before CInt, so x = 40.9 gives 40 and x = -12.7
                    ' gives -12, where CInt alone would round to 41 and -13.
                    node = Brilenex.Container.View.CreateNodeByName(MainForm.Instance.CurrentView, Me.m_name, CInt(Fix(Me.m_x)), CInt(Fix(Me.m_y)))

                Case ItemKind.User
                    node = MainForm.Instance.CurrentView.CreateNode(ObjectRegistry.Current.FindObject(Me.m_name), CInt(Fix(Me.m_x)), CInt(Fix(Me.m_y)))

                Case ItemKind.Other

            End Select
            ' When no node is created (always the case for ItemKind.Other), nothing is added and
            ' m_createdNodeName stays unset.
            If node Is Nothing Then Return
            MainForm.Instance.CurrentView.AddToTree(node, True)
            If Me.m_isFirstApply Then
                Me.m_selectedNames.Add(node.Name)
                Me.m_isFirstApply = False

                m_createdNodeName = node.Name

            End If
        End Sub
        Public Sub Revert() Implements UndoableCommand.Undo
            ' An Apply that created no node leaves nothing to take back.
            If Me.m_createdNodeName Is Nothing Then Return
            ' Removal repeats the steps of RemoveNodeCommand.Apply: out of the view, out of its
            ' group if it has one, out of the tree, then links marked dirty.
            Dim node As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_createdNodeName)

            MainForm.Instance.CurrentView.RemoveNode(node)
            If Not node.Group Is Nothing Then node.Group.RemoveChild(node)

            TreeHelper.RemoveNode(MainForm.Instance.CurrentView.RootNode, node.Name)
            MainForm.Instance.CurrentView.MarkLinksDirty()
            ' Only BuildIn kinds touch the registry here, and only when no view still holds the
            ' name; User and Other leave it as it is.
            Select Case Me.m_kind
                Case ItemKind.BuildIn
                    '複数のitemから参照されていないならREmoveする
                    If ViewCollection.Current.CountViewsContaining(Me.m_createdNodeName) = 0 Then
                        ObjectRegistry.Current.RemoveObject(Me.m_createdNodeName)
                    End If
                Case ItemKind.User

                Case ItemKind.Other

            End Select

        End Sub
    End Class

    Public Class ConnectNodesCommand : Implements UndoableCommand
        Private m_fromName As String
        Private m_toName As String
        Private m_selectedNames As System.Collections.Generic.List(Of String)
        Private m_isFirstApply As Boolean
        ''' <summary>
        ''' Nothing when no link existed before the latest Apply; otherwise {start filled, end
        ''' filled}. It is recomputed on every Apply.
        ''' </summary>
        Private m_arrowsBefore As Boolean()
        Public Sub New(ByVal fromName As String, ByVal toName As String, ByVal selectedNames As System.Collections.Generic.List(Of String))
            Me.m_fromName = fromName
            Me.m_toName = toName
            Me.m_selectedNames = selectedNames
            Me.m_isFirstApply = True
        End Sub
        Public Sub Apply() Implements UndoableCommand.Execute
            Dim f As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_fromName)
            Dim t As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_toName)

            ' A link that already exists only gets an arrow; its arrows are kept for Revert.
            Dim existing As Connector = MainForm.Instance.CurrentView.FindLink(Me.m_fromName, Me.m_toName)
            ' For example, an existing link with only its end arrow filled stores {False, True},
            ' and Revert writes exactly those values back.
            Me.m_arrowsBefore = If(existing Is Nothing, Nothing, New Boolean() {existing.StartEnd.IsFilled, existing.EndEnd.IsFilled})
            LinkTool.FindOrCreateLink(f, t, MainForm.Instance.CurrentView.Links)

            '初回ならリストに追加
            If Me.m_isFirstApply Then
                ' The entry is the link name that Link.JoinNames builds from both node names, not
                ' either node name.
                Me.m_selectedNames.Add(Link.JoinNames(Me.m_fromName, Me.m_toName))
                Me.m_isFirstApply = False
            End If
        End Sub
        Public Sub Revert() Implements UndoableCommand.Undo
            ' Looks the link up by the stored names, so it still finds a link that a redo
            ' re-created. A link that existed before gets its arrows back instead.
            Dim item As Connector = MainForm.Instance.CurrentView.FindLink(Me.m_fromName, Me.m_toName)

            ' Nothing means this Apply created the link, so the whole link is removed.
            If Me.m_arrowsBefore Is Nothing Then
                MainForm.Instance.CurrentView.Links.Remove(item)
            Else
                item.StartEnd.IsFilled = Me.m_arrowsBefore(0)
                item.EndEnd.IsFilled = Me.m_arrowsBefore(1)
            End If
            MainForm.Instance.CurrentView.MarkLinksDirty()
        End Sub
    End Class

    Public Class RemoveObjectCommand : Implements UndoableCommand
        Private m_name As String
        Private m_data As LabelNode
        Public Sub New(ByVal name As String)
            Dim item As LabelNode = ObjectRegistry.Current.FindObject(name)
            Me.m_name = name
            Me.m_data = item.Clone()
        End Sub
        Public Sub Apply() Implements UndoableCommand.Execute
            ' While any view still contains the name, Apply leaves the registry unchanged.
            If ViewCollection.Current.CountViewsContaining(Me.m_name) = 0 Then ObjectRegistry.Current.RemoveObject(Me.m_name)
        End Sub
        Public Sub Revert() Implements UndoableCommand.Undo
            ' The snapshot itself is never handed to the registry; each undo adds a fresh clone of
            ' it.
            ObjectRegistry.Current.AddObject(Me.m_data.Clone())
        End Sub
    End Class

    Public Class RemoveNodeCommand : Implements UndoableCommand
        Private m_name As String
        Private m_groupName As String
        Private m_data As LabelNode
        Private m_item As ImageObject
        Public Sub New(ByVal name As String)
            Dim item As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(name)
            Me.m_name = name
            ' The group is remembered by caption; Revert uses that caption as the key into the
            ' view's Nodes.
            Me.m_groupName = If(item.Group Is Nothing, Nothing, item.Group.Caption)
            Me.m_data = item.Data.Clone()
            ' The saved node is cloned against the cloned data rather than against item.Data.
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
            ' Revert binds the restored node to whatever the registry returns for the saved
            ' caption now, not to the m_data snapshot.
            Dim data As LabelNode = ObjectRegistry.Current.FindObject(Me.m_data.Caption)
            Dim item As ImageObject = Me.m_item.Clone(data)
            MainForm.Instance.CurrentView.AddNode(item)
            ' Only a grouped node is put back into the tree, under its group's Members.
            If Me.m_groupName IsNot Nothing Then
                Dim group As ImageObject = TryCast(MainForm.Instance.CurrentView.Nodes(Me.m_groupName), ImageObject)
                MainForm.Instance.CurrentView.AddToTreeUnder(item, False, group.Members)
            End If
        End Sub
    End Class

    Public Class RemoveConnectorCommand : Implements UndoableCommand
        Private m_fromName As String
        Private m_toName As String
        Public Sub New(ByVal fromName As String, ByVal toName As String)
            Me.m_fromName = fromName
            Me.m_toName = toName
        End Sub
        Public Sub Apply() Implements UndoableCommand.Execute
            Dim item As Connector = Nothing
            ' Direction matters: a connector running from m_toName to m_fromName is not matched.
            For Each c As Connector In MainForm.Instance.CurrentView.Links
                If c.Source.Name = Me.m_fromName AndAlso c.Target.Name = Me.m_toName Then
                    item = c
                    Exit For
                End If
            Next
            ' When no connector runs in that direction, Apply throws and Links stay unchanged.
            If item Is Nothing Then Throw New Exception("コネクタが存在しません。")
            MainForm.Instance.CurrentView.Links.Remove(item)
            MainForm.Instance.CurrentView.MarkLinksDirty()
        End Sub
        Public Sub Revert() Implements UndoableCommand.Undo
            Dim f As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_fromName)
            Dim t As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me.m_toName)
            ' Only the two names are stored, so undo rebuilds the link from the nodes found by
            ' those names.
            LinkTool.FindOrCreateLink(f, t, MainForm.Instance.CurrentView.Links)
        End Sub
    End Class

End Namespace

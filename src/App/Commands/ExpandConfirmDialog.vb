' Asks, through one shared modal dialog, whether to start expand editing for a group node. It asks
' only when the group's member frame does not fit the current view, or collides with a node
' outside the group's own ancestry. CheckSpace does the geometry and calls ShowPrompt. The Yes and
' No handlers leave the answer in public shared fields. Starting expand editing turns zooming off
' on the main form, and ending it turns zooming back on.
Namespace App.Commands
Partial Public Class ExpandConfirmDialog

    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Every assignment switches zooming on the main form, even one that repeats the current value:
    ''' off for True, on for False.
    ''' </summary>
    Public Shared Property IsExpandEditing() As Boolean
        Get
            Return _isExpandEditing
        End Get
        Set(ByVal value As Boolean)
            _isExpandEditing = value
            If _isExpandEditing Then
                MainForm.Instance.SetZoomEnabled(False)
            Else
                MainForm.Instance.SetZoomEnabled(True)
            End If
        End Set
    End Property

    Private Shared Sub ShowPrompt(ByVal group As App.Model.ImageObject)
        ' ノードの設定
        _closeAllowed = False
        ExpandTarget = group
        ' The same shared instance is reused for each prompt; a form shown with ShowDialog is
        ' hidden, not disposed, when it closes.
        _dialog.ShowDialog()
    End Sub


#Region "private_method"

    Private Sub yes_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' ノードの設定
        Declined = False
        IsExpandEditing = True
        _closeAllowed = True
        ' Deselects every node of the current view, so that among them only the target stays
        ' selected, and it is highlighted as well.
        For Each node As App.Model.ImageObject In MainForm.Instance.CurrentView.Nodes.Values
            node.Selected = False
        Next
        ExpandTarget.Highlighted = True
        ExpandTarget.Selected = True
        ' Each accepted expand edit starts a fresh command stack, replacing any earlier one.
        PendingCommands = New CommandStack()
        Me.Close()
    End Sub

    Private Sub no_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Declined = True
        _closeAllowed = True
        Me.Close()
    End Sub


#End Region


#Region "public_method"

    ''' <summary>
    ''' When no prompt is needed, Declined, ExpandTarget and PendingCommands keep whatever they held
    ''' before.
    ''' </summary>
    Public Shared Sub CheckSpace(ByVal group As App.Model.ImageObject)
        Dim needsPrompt As Boolean = False
        ' 親の判定
        Dim members As App.Model.ContainerShape = group.Members
        If MainForm.Instance.CurrentView.Bounds.Contains(members.Bounds) = False Then
            needsPrompt = True
        End If

        ' 子や孫に重なっていたら問題なし
        ' 他の親ノードと重なっていたら問題あり
        For Each other As App.Model.ImageObject In MainForm.Instance.CurrentView.Nodes.Values
            If other Is group Then Continue For

            If members.IsDescendant(other) Then
                Continue For
            End If

            ' Here other is an ancestor of the group. Overlap is fine only when the group's frame
            ' lies wholly inside the ancestor's frame in display coordinates. Partial overlap
            ' prompts.
            If other.Members.IsDescendant(group) Then
                If other.Members.Overlaps(members) Then
                    If other.Members.IsInside(members) Then
                        Continue For
                    Else
                        needsPrompt = True
                        Exit For
                    End If
                Else
                    Continue For
                End If
            Else
                ' For nodes outside the group's family, detached ones are ignored.
                If other.IsDetached Then
                    Continue For
                End If

                ' Overlaps needs a shared area, so a node that only touches the frame's edge does
                ' not prompt.
                If members.IsInside(other) OrElse _
                    members.Overlaps(other) Then
                    needsPrompt = True
                    Exit For
                End If
            End If
        Next

        If needsPrompt Then
            ShowPrompt(group)
        End If
    End Sub

    Private Sub ExpandConfirmDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TopMost = True
    End Sub

    Private Sub ExpandConfirmDialog_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' Only a close begun after a button handler has set _closeAllowed goes through, so the
        ' title-bar close is refused while the prompt is open.
        If _closeAllowed Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

#End Region

#Region "public_field"
    Private Shared _dialog As New ExpandConfirmDialog
    Public Shared Declined As Boolean = False
    Private Shared _isExpandEditing As Boolean = False
    Public Shared ExpandTarget As App.Model.ImageObject = Nothing
    Public Shared PendingCommands As CommandStack = Nothing
    Public Shared _closeAllowed As Boolean = False
#End Region

End Class
End Namespace

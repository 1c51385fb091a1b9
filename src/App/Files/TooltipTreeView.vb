' Extends the tree view with one tooltip for the whole control. Moving off every node, or outside
' a node's bounds, removes the tooltip. Moving over a node puts back the fixed text when it is
' gone.
Namespace App.Files
Public Class TooltipTreeView
    Inherits TreeView

    Private nodeToolTip As ToolTip

    Public Sub New()
        Me.ShowNodeToolTips = True
        AddHandler Me.MouseMove, AddressOf TreeView_MouseMove
        nodeToolTip = New ToolTip()
        ' 32767 ms keeps the tip up for about 33 seconds.
        nodeToolTip.AutoPopDelay = 32767
        nodeToolTip.SetToolTip(Me, "View")
    End Sub

    Private Sub TreeView_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim node As TreeNode = Me.GetNodeAt(e.X, e.Y)

        If node Is Nothing Then
            nodeToolTip.RemoveAll()
            Return
        End If
        Dim pt As Point = New Point(e.X, e.Y)
        If Not node.Bounds.Contains(pt) Then
            nodeToolTip.RemoveAll()
            Return
        End If

        Dim tipText As String = nodeToolTip.GetToolTip(Me)
        If [String].IsNullOrEmpty(tipText) Then
            nodeToolTip.SetToolTip(Me, "View")
        End If
    End Sub

End Class
End Namespace

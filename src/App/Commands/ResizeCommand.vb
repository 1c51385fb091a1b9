' Holds one resize of a node found by name. Setup takes the target centre and size and snapshots
' the node's current centre and size. BuildTransform applies the target and BuildPreviewTransform
' applies the snapshot. ResizeTool only uses it for attached, non-detached nodes, whose CenterX
' and CenterY setters leave Members.Children where they are. Both builds then hand those children
' and the enclosed nodes back to the view.
Imports App.Model

Namespace App.Commands
Public Class ResizeCommand
    Inherits ViewTransformAction

	Private _key As String
	Private _newX As Single
	Private _newY As Single
	Private _newWidth As Single
	Private _newHeight As Single
	Private _oldX As Single
	Private _oldY As Single
	Private _oldWidth As Single
	Private _oldHeight As Single

	Public Sub Setup(ByVal strKeyId As String, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
		Dim o As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(strKeyId)

		' The test is strict less-than, so exactly 160 by 128 passes, and it runs before any field
		' is stored.
		If width < ResizeTool.MinWidth OrElse height < ResizeTool.MinHeight Then
			Throw New Exception("Error ResizeCommand id:" & strKeyId.ToString() & " width:" & width.ToString() & " height:" & height.ToString() & " x:" & x.ToString() & " y:" & y.ToString())
		End If

		Me._key = strKeyId
		Me._newX = x
		Me._newY = y
		Me._newWidth = width
		Me._newHeight = height

		Me.SelectedNames.Add(strKeyId)

		' The snapshot reads the node as it is at this moment, so Setup must run before
		' BuildTransform changes it.
		Me._oldX = o.CenterX
		Me._oldY = o.CenterY
		Me._oldWidth = o.Width
		Me._oldHeight = o.Height
	End Sub

	''' <summary>
	''' After resizing, each child and every non-detached object inside Members is passed to
	''' CurrentView.AddToTree.
	''' </summary>
	Protected Overrides Sub BuildTransform()
		Dim o As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._key)
		o.CenterX = Me._newX
		o.CenterY = Me._newY
		o.Width = Me._newWidth
		o.Height = Me._newHeight

		' 連動する
		For Each f As ImageObject In o.Members.Children
			MainForm.Instance.CurrentView.AddToTree(f)
		Next

		For Each w As ImageObject In MainForm.Instance.CurrentView.Nodes.Values
			If o.Members.IsInside(w) AndAlso (Not w.IsDetached) Then MainForm.Instance.CurrentView.AddToTree(w)
		Next
	End Sub

	Protected Overrides Sub BuildPreviewTransform()
		Dim o As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(Me._key)
		o.CenterX = Me._oldX
		o.CenterY = Me._oldY
		o.Width = Me._oldWidth
		o.Height = Me._oldHeight

		' 連動する
		For Each f As ImageObject In o.Members.Children
			MainForm.Instance.CurrentView.AddToTree(f)
		Next

		For Each w As ImageObject In MainForm.Instance.CurrentView.Nodes.Values
			If o.Members.IsInside(w) AndAlso (Not w.IsDetached) Then MainForm.Instance.CurrentView.AddToTree(w)
		Next
	End Sub
End Class
End Namespace

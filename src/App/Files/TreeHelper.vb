' Finds, adds, removes and moves TreeNodes by the string stored in their Tag. FindNode searches
' depth first. AddNode keeps each parent's children sorted by text, and RemoveNode and MoveNode
' are built on these two.
Namespace App.Files
Public Class TreeHelper
	Public Shared Function FindNode(ByVal parent As TreeNode, ByVal key As String) As TreeNode
		Dim found As TreeNode = Nothing
		For Each child As TreeNode In parent.Nodes
			' A child whose Tag is not a string never matches; a child's subtree is searched
			' before its later siblings.
			If String.Equals(TryCast(child.Tag, String), key) Then
				found = child
				Exit For
			End If

			If child.Nodes.Count <> 0 Then
				found = FindNode(child, key)
				If found IsNot Nothing Then
					Exit For
				End If
			End If
		Next
		Return found
	End Function
	Public Shared Sub AddNode(ByVal key As String, ByVal text As String, ByVal imageIndex As Integer, ByVal parent As TreeNode)
		Dim node As New TreeNode(text)
		node.Tag = key
		node.SelectedImageIndex = imageIndex
		node.ImageIndex = imageIndex

		AddNode(node, parent)
	End Sub
	Public Shared Sub AddNode(ByVal node As TreeNode, ByVal parent As TreeNode)
		If parent.Nodes.Count = 0 Then
			parent.Nodes.Add(node)
		Else
			Dim count As Integer = parent.Nodes.Count
			Dim inserted As Boolean = False
			Dim index As Integer
			For index = 0 To count - 1
				Dim sibling As TreeNode = parent.Nodes(index)
				' The node goes in before the first sibling whose text sorts after it, using
				' culture-aware String.CompareTo. Equal texts go after the siblings already there.
				If node.Text.CompareTo(sibling.Text) < 0 Then
					parent.Nodes.Insert(index, node)
					inserted = True
					Exit For
				End If
			Next
			If Not inserted Then
				parent.Nodes.Add(node)
			End If
		End If
		parent.Expand()
	End Sub

	Public Shared Sub RemoveNode(ByVal root As TreeNode, ByVal key As String)
		Dim node As TreeNode = FindNode(root, key)
		If node IsNot Nothing Then
			node.Remove()
		End If
	End Sub

	Public Shared Sub MoveNode(ByVal root As TreeNode, ByVal key As String, ByVal text As String, ByVal imageIndex As Integer, ByVal parentKey As String)
		Dim parent As TreeNode = Nothing
		' The literal key "root" means the given root node; any other key is searched for under
		' it.
		If parentKey = "root" Then
			parent = root
		Else
			parent = FindNode(root, parentKey)
		End If

		Dim node As TreeNode = FindNode(root, key)
		' With no existing node, a new one is built from text and imageIndex.
		If node Is Nothing Then
			RemoveNode(root, key)
			AddNode(key, text, imageIndex, parent)
			Return
		End If

		' The clone carries the node's subtree; it is added under the new parent after the
		' original is removed.
		node = CType(node.Clone(), TreeNode)
		RemoveNode(root, key)
		AddNode(node, parent)
	End Sub
End Class
End Namespace

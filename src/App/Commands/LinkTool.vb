Imports App.Model
Namespace App.Commands
Public Class LinkTool
	Private Shared _instance As New LinkTool
	Private Shared _source As ImageObject
	Public Shared ReadOnly Property IsLinking() As Boolean
		Get
			Return LinkTool._isLinking
		End Get
	End Property
	Private Shared _isLinking As Boolean = False

	Private Sub New()
	End Sub

	Public Shared Sub BeginLink(ByVal source As ImageObject)
		LinkTool._isLinking = True
		LinkTool._source = source
	End Sub
	''' <summary>
	''' Linking ends before any check. Only an ImageObject target creates a connection; Nothing or
	''' any other element cancels. _source is cleared in either case.
	''' </summary>
	Public Shared Sub EndLink(ByVal target As DiagramElement, ByVal links As ArrayList)
		LinkTool._isLinking = False

		If target IsNot Nothing AndAlso TypeOf target Is ImageObject Then
			'Save History
			Dim batch As New CommandBatch
			batch.AddConnection(LinkTool._source.Name, (CType(target, ImageObject)).Name)
			batch.Apply()
			MainForm.Instance.SelectItem(batch.GetFirstItem(), False)
			UndoManager.Execute(batch)
		End If

		LinkTool._source = Nothing
	End Sub
	''' <summary>
	''' A match is by name, in either direction. A match fills the head at second's end: EndEnd when
	''' the link runs first to second, StartEnd when reversed. Returns the new connector, or Nothing
	''' when an existing one is reused. MarkLinksDirty runs in both cases.
	''' </summary>
	Public Shared Function FindOrCreateLink(ByVal first As ImageObject, ByVal second As ImageObject, ByVal links As ArrayList) As Connector
		Dim created As Connector = Nothing

		Dim isNew As Boolean = True
		Dim existing As Connector = Nothing
		For Each item As Connector In links
			If item.Source.Name = first.Name AndAlso item.Target.Name = second.Name _
					OrElse item.Source.Name = second.Name AndAlso item.Target.Name = first.Name Then
				existing = item
				isNew = False
				Exit For
			End If
		Next

		If isNew Then
			Dim newLink As New Connector(first, second, True)
			links.Add(newLink)
			created = newLink
		Else
			If existing.Source.Name = first.Name Then
				If Not existing.EndEnd.IsFilled Then
					existing.EndEnd.IsFilled = True
				End If
			Else
				If Not existing.StartEnd.IsFilled Then
					existing.StartEnd.IsFilled = True
				End If
			End If
		End If
		MainForm.Instance.CurrentView.MarkLinksDirty()
		Return created
	End Function
	''' <summary>
	''' Compares by reference, and direction matters, unlike FindOrCreateLink.
	''' </summary>
	Public Shared Function HasLink(ByVal fromNode As ConnectorNodeBase, ByVal toNode As ConnectorNodeBase, ByVal links As ArrayList) As Boolean
		Dim found As Boolean = False
		For Each item As Link In links
			If item.FromNode IsNot fromNode Then Continue For
			If item.ToNode IsNot toNode Then Continue For

			found = True
			Exit For
		Next
		Return found
	End Function

End Class
End Namespace

Imports App.Model
Namespace App.Commands
Public Class CommandBatch
	Inherits CommandStack

	Public Sub AddLabel(ByVal typeName As String, ByVal label As String, ByVal displayLabel As String, ByVal subtitle As String)
		Me.Push(New ObjectCreateCommand(typeName, label, displayLabel, subtitle))
	End Sub
	''' <summary>
	''' Each command receives this batch's SelectedNames.
	''' </summary>
	Public Sub AddNodeAt(ByVal name As String, ByVal x As Single, ByVal y As Single)
		Me.Push(New PlaceNodeCommand(name, x, y, MyBase.SelectedNames))
	End Sub
	Public Sub AddConnection(ByVal fromName As String, ByVal toName As String)
		Me.Push(New ConnectNodesCommand(fromName, toName, MyBase.SelectedNames))
	End Sub

	''' <summary>
	''' Returns Nothing when no names are selected. Otherwise the first selected name is looked up
	''' with FindItemByName.
	''' </summary>
	Public Function GetFirstItem() As DiagramElement
		Dim item As DiagramElement = Nothing

		If 0 < MyBase.SelectedNames.Count Then
			item = MainForm.Instance.CurrentView.FindItemByName(MyBase.SelectedNames(0))
		End If

		Return item
	End Function
End Class
End Namespace

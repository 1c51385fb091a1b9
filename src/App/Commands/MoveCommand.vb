' Gathers the per-object moves of one drag into a single undoable stack. After the base class
' executes or undoes them, every recorded name is looked up again in the current view and that
' object is passed to AddToTree.
Imports App.Model

Namespace App.Commands
    Public Class MoveCommand
        Inherits CommandStack

        Public Sub AddMove(ByVal name As String, ByVal isLabel As Boolean, ByVal moveX As Single, ByVal moveY As Single)
            MainForm.Instance.CurrentView.FindNodeByName(name)
            ' A name added twice is also looked up and passed to AddToTree twice.
            _selectedNames.Add(name)
            Push(New ObjectMoveCommand(name, isLabel, moveX, moveY))
        End Sub

        Protected Overrides Sub BuildTransform()
            MyBase.BuildTransform()
            For Each name As String In _selectedNames
                Dim item As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(name)
                MainForm.Instance.CurrentView.AddToTree(item)
            Next
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            MyBase.BuildPreviewTransform()
            For Each name As String In _selectedNames
                Dim item As ImageObject = MainForm.Instance.CurrentView.FindNodeByName(name)
                MainForm.Instance.CurrentView.AddToTree(item)
            Next
        End Sub
    End Class
End Namespace

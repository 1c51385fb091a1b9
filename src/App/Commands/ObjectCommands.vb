Namespace App.Commands

    ''' <summary>
    ''' Execute subtracts the stored delta and Undo adds it back, e.g. centre 50 with delta 10 goes
    ''' to 40 and then returns to 50. _isFrame selects the frame's centre instead of the object's.
    ''' </summary>
    Public Class ObjectMoveCommand
        Implements UndoableCommand

        Private _objectName As String
        Private _isFrame As Boolean
        Private _deltaX As Single
        Private _deltaY As Single

        Public Sub New(ByVal name As String, ByVal kind As Boolean, ByVal x As Single, ByVal y As Single)
            Me._objectName = name
            Me._isFrame = kind
            Me._deltaX = x
            Me._deltaY = y
        End Sub

        Public Sub Execute() Implements UndoableCommand.Execute

            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(_objectName)
            If _isFrame Then
                jim.Frame.CenterX -= _deltaX
                jim.Frame.CenterY -= _deltaY
            Else
                jim.CenterX -= _deltaX
                jim.CenterY -= _deltaY
            End If
        End Sub

        Public Sub Undo() Implements UndoableCommand.Undo
            Dim jim As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(_objectName)
            If _isFrame Then
                jim.Frame.CenterX += _deltaX
                jim.Frame.CenterY += _deltaY
            Else
                jim.CenterX += _deltaX
                jim.CenterY += _deltaY
            End If
        End Sub
    End Class

    Public Class ObjectCreateCommand
        Implements UndoableCommand

        Private _moveName As String
        Private _siteiName As String
        Private _siteiPron As String
        Private _siteiFullName As String
        Private _createdName As String


        Public Sub New(ByVal moveF As String, ByVal siteiName As String, ByVal siteiPron As String, ByVal siteiFullName As String)
            _moveName = moveF
            _siteiName = siteiName
            _siteiPron = siteiPron
            _siteiFullName = siteiFullName
        End Sub

        Public Sub Execute() Implements UndoableCommand.Execute
            Dim kv As App.Model.LabelNode = Brilenex.Container.ObjectRegistry.Current.AddObject(_moveName, _siteiName, _siteiPron, _siteiFullName)
            ' Undo removes by the caption read back from the created object here. Until Execute
            ' has run, Undo has no name to remove.
            _createdName = CType(kv, App.Model.Shape).Caption
        End Sub

        Public Sub Undo() Implements UndoableCommand.Undo
            Brilenex.Container.ObjectRegistry.Current.RemoveObject(_createdName)

        End Sub
    End Class

End Namespace

' Provides two undoable commands: one moves an object and one creates an object. The move command
' looks the object up by name in the current view each time it runs. Execute shifts the frame or
' the object by minus the stored deltas, and Undo adds the same deltas back. The create command
' adds an object through the current registry and keeps the caption that comes back, so Undo can
' remove that object later.
Namespace App.Commands

    Public Class ObjectMoveCommand
        Implements UndoableCommand

        ''' <summary>
        ''' Looked up again by name on every Execute and Undo, so the command acts on whichever node
        ''' carries this name at that moment.
        ''' </summary>
        Private _objectName As String
        ''' <summary>
        ''' Chooses between moving the object's frame and moving the object itself.
        ''' </summary>
        Private _isFrame As Boolean
        Private _deltaX As Single
        Private _deltaY As Single

        Public Sub New(ByVal name As String, ByVal isFrame As Boolean, ByVal deltaX As Single, ByVal deltaY As Single)
            Me._objectName = name
            Me._isFrame = isFrame
            Me._deltaX = deltaX
            Me._deltaY = deltaY
        End Sub

        Public Sub Execute() Implements UndoableCommand.Execute

            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(_objectName)
            If _isFrame Then
                ' Example: deltaX 5 and a frame centre X of 100 give 95 after Execute and 100
                ' again after Undo.
                node.Frame.CenterX -= _deltaX
                node.Frame.CenterY -= _deltaY
            Else
                node.CenterX -= _deltaX
                node.CenterY -= _deltaY
            End If
        End Sub

        Public Sub Undo() Implements UndoableCommand.Undo
            Dim node As App.Model.ImageObject = MainForm.Instance.CurrentView.FindNodeByName(_objectName)
            If _isFrame Then
                node.Frame.CenterX += _deltaX
                node.Frame.CenterY += _deltaY
            Else
                node.CenterX += _deltaX
                node.CenterY += _deltaY
            End If
        End Sub
    End Class

    Public Class ObjectCreateCommand
        Implements UndoableCommand

        Private _typeName As String
        Private _label As String
        Private _displayLabel As String
        Private _subtitle As String
        Private _createdName As String


        Public Sub New(ByVal typeName As String, ByVal label As String, ByVal displayLabel As String, ByVal subtitle As String)
            _typeName = typeName
            _label = label
            _displayLabel = displayLabel
            _subtitle = subtitle
        End Sub

        Public Sub Execute() Implements UndoableCommand.Execute
            Dim created As App.Model.LabelNode = Brilenex.Container.ObjectRegistry.Current.AddObject(_typeName, _label, _displayLabel, _subtitle)
            ' Undo removes by this returned caption rather than by _label, so Execute must run
            ' before Undo.
            _createdName = created.Caption
        End Sub

        Public Sub Undo() Implements UndoableCommand.Undo
            Brilenex.Container.ObjectRegistry.Current.RemoveObject(_createdName)

        End Sub
    End Class

End Namespace

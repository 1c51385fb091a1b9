' Keeps UndoableCommand objects on a last-in-first-out stack and runs them together:
' BuildTransform executes them in the order they were pushed, and BuildPreviewTransform undoes
' them newest first.
Namespace App.Commands
    Public Class CommandStack
        Inherits ViewTransformAction

        Private commands As New Stack()

        Protected Overrides Sub BuildTransform()
            ' Enumerating a Stack yields newest first, so copying it flips the order: with A, B, C
            ' pushed, reversed enumerates A, B, C.
            Dim reversed As New Stack()
            For Each command As UndoableCommand In commands
                reversed.Push(command)
            Next
            For Each command As UndoableCommand In reversed
                command.Execute()
            Next
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            For Each command As UndoableCommand In commands
                command.Undo()
            Next
        End Sub

        Public Sub Push(ByVal command As UndoableCommand)
            ' Keeps a stack from being pushed onto itself.
            If command IsNot Me Then
                commands.Push(command)
            End If
        End Sub

        Public Function Pop() As UndoableCommand
            Dim command As UndoableCommand = Nothing
            ' An empty stack gives Nothing rather than an exception.
            If commands.Count > 0 Then
                command = CType(commands.Pop(), UndoableCommand)
            End If
            Return command
        End Function

        Public Sub ClearCommands()
            commands.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return commands.Count
            End Get
        End Property
    End Class
End Namespace

' Keeps executed commands on two shared stacks so they can be undone and redone, and lets an
' instance capture a snapshot of the current object registry and views. Callers run a command
' themselves and then pass it to Execute, which pushes it on the undo stack. Undo and Redo move
' the top command between the two stacks. The stacks are shared by every instance, while the
' snapshot fields belong to each instance.
Namespace App.Commands
    ''' <summary>
    ''' 実行されたコマンドの記憶
    ''' </summary>
    Public Class UndoManager
        Private Const MaxHistorySize As Integer = 20

        Private _Views As Brilenex.Container.ViewCollection
        Private _Registry As Brilenex.Container.ObjectRegistry
        Private _CurrentViewName As String
        Private _CurrentNodeName As String

        Public Shared ReadOnly Property UndoCount As Integer
            Get
                Return _UndoStack.Count
            End Get
        End Property
        Public Shared ReadOnly Property RedoCount As Integer
            Get
                Return _RedoStack.Count
            End Get
        End Property

        Public Sub New()
            Me.New(True)
        End Sub

        ''' <summary>
        ''' With takeSnapshot True, the registry is cloned first and the views are then cloned
        ''' against that clone, so the copied views refer to the copied objects. The current view's
        ''' name and the selected item's caption are kept too; the caption is Nothing when nothing
        ''' is selected.
        ''' </summary>
        Public Sub New(takeSnapshot As Boolean)
            If takeSnapshot Then
                _Registry = Brilenex.Container.ObjectRegistry.Current.Clone()
                _Views = Brilenex.Container.ViewCollection.Current.CloneFor(_Registry)

                _CurrentViewName = MainForm.Instance.CurrentView.Name
                _CurrentNodeName = If((MainForm.Instance.SelectedItem Is Nothing), Nothing, MainForm.Instance.SelectedItem.Caption)
            Else
                _Registry = Nothing
                _Views = Nothing
                _CurrentViewName = Nothing
                _CurrentNodeName = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Only records the command and does not run it. Recording any new command discards the
        ''' whole redo history.
        ''' </summary>
        Public Shared Sub Execute(command As UndoableCommand)
            If 1 <= _RedoStack.Count Then
                _RedoStack.Clear()
            End If

            _UndoStack.Push(command)
        End Sub

        ''' <summary>
        ''' Does nothing on an empty stack. Otherwise the command moves to the redo stack, and the
        ''' symbol list is refreshed before the command reverts itself.
        ''' </summary>
        Public Shared Sub Undo()
            If _UndoStack.Count = 0 Then
                Return
            End If

            Dim item As UndoableCommand = CType(_UndoStack.Pop(), UndoableCommand)
            _RedoStack.Push(item)

            SymbolListForm.Instance.RefreshSymbols()

            item.Undo()
        End Sub

        Public Shared Sub Redo()
            If _RedoStack.Count = 0 Then
                Return
            End If

            Dim item As ViewTransformAction = CType(_RedoStack.Pop(), ViewTransformAction)
            item.Apply(True)

            _UndoStack.Push(item)
        End Sub

        Public Shared Sub Clear()
            _UndoStack = New System.Collections.Stack()    'undo stack
            _RedoStack = New System.Collections.Stack()    'redo stack
        End Sub

        Private Function CreateCopy() As UndoManager
            Dim history As New UndoManager(False)
            history._Registry = _Registry.Clone()
            history._Views = _Views.CloneFor(history._Registry)
            history._CurrentViewName = _CurrentViewName

            Return history
        End Function

        Private Shared _UndoStack As New System.Collections.Stack
        Private Shared _RedoStack As New System.Collections.Stack
    End Class
End Namespace

Namespace App.Commands
    ''' <summary>
    ''' One recorded step: Execute does it, Undo takes it back.
    ''' </summary>
    Public Interface UndoableCommand
        Sub Execute()
        Sub Undo()
    End Interface

    ''' <summary>
    ''' A mouse tool of the canvas; MainForm hands the current one its mouse events and painting.
    ''' </summary>
    Public Interface Tool
        Sub MouseDown(ByVal x As Integer, ByVal y As Integer)
        Sub MouseMove(ByVal x As Integer, ByVal y As Integer)
        Sub MouseUp()
        Sub Draw(ByVal g As Graphics)
    End Interface
End Namespace

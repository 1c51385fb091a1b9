Imports App.Model

Namespace App.Commands
''' <summary>
''' Every added name is recorded in _selectedNames, so undo and redo reselect it in the view.
''' </summary>
Public Class SymbolCommands
    Inherits CommandStack

    Public Sub AddSymbol(ByVal type As String)
        _selectedNames.Add(type)
        Push(New LoadTableCommand(type))
    End Sub
    Public Sub AddFolder(ByVal type As String)
        _selectedNames.Add(type)
        Push(New RemoveTableCommand(type))
    End Sub
    Public Sub AddReference(ByVal docid As String, ByVal pname As String)
        _selectedNames.Add(Link.JoinNames(docid, pname))
        Push(New RemoveConnectorCommand(docid, pname))
    End Sub

    Public Sub New()
    End Sub
End Class
End Namespace

' Builds a batch of removals on the inherited command stack. Each Add method records the affected
' name in the selection list, then pushes the matching removal command.
Imports App.Model

Namespace App.Commands
Public Class SymbolCommands
    Inherits CommandStack

    Public Sub AddObjectRemoval(ByVal objectName As String)
        _selectedNames.Add(objectName)
        Push(New RemoveObjectCommand(objectName))
    End Sub
    Public Sub AddNodeRemoval(ByVal nodeName As String)
        _selectedNames.Add(nodeName)
        Push(New RemoveNodeCommand(nodeName))
    End Sub
    Public Sub AddConnectorRemoval(ByVal fromName As String, ByVal toName As String)
        ' A connector is recorded under one name built from both end names.
        _selectedNames.Add(Link.JoinNames(fromName, toName))
        Push(New RemoveConnectorCommand(fromName, toName))
    End Sub
End Class
End Namespace

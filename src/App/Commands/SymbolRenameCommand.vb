' Renames a symbol type as an undoable action. The constructor takes the new name and text and
' captures the symbol's current ones from ObjectRegistry. BuildTransform writes the new pair and
' BuildPreviewTransform writes the captured one. Both also put the text on the matching tree node
' and refresh the symbol list and the palette.
Imports App.Model
Imports App.Files
Imports Brilenex.Container

Namespace App.Commands
Public Class SymbolRenameCommand
    Inherits ViewTransformAction

    Private _key As String
    Private _newName As String
    Private _newText As String
    Private _oldName As String
    Private _oldText As String

    Public Sub New(ByVal typeName As String, ByVal newName As String, ByVal newText As String)
        _key = typeName
        _newName = newName
        _newText = newText
        Dim symbol As SymbolImageData = CType(ObjectRegistry.ObjectTypes(typeName), SymbolImageData)
        ' The old values are captured at construction, so the command must be built before the
        ' symbol is changed. The key must exist in ObjectTypes and must refer to a
        ' SymbolImageData.
        _oldName = symbol._currentName
        _oldText = symbol._currentText
    End Sub

    Protected Overrides Sub BuildTransform()
        Dim symbol As SymbolImageData = CType(ObjectRegistry.ObjectTypes(_key), SymbolImageData)
        symbol._currentName = _newName
        symbol._currentText = _newText

        '表示　2011/7/4
        Dim typeNode As TreeNode = TreeHelper.FindNode(ObjectRegistry.Current.RootNode, _key)
        If typeNode IsNot Nothing Then
            typeNode.Text = _newText
        End If
        SymbolListForm.Instance.RefreshSymbols()
        PaletteForm.Instance.RefreshItems()
    End Sub

    Protected Overrides Sub BuildPreviewTransform()
        Dim symbol As SymbolImageData = CType(ObjectRegistry.ObjectTypes(_key), SymbolImageData)
        symbol._currentName = _oldName
        symbol._currentText = _oldText

        '表示　2011/7/4
        Dim typeNode As TreeNode = TreeHelper.FindNode(ObjectRegistry.Current.RootNode, _key)
        If typeNode IsNot Nothing Then
            typeNode.Text = _oldText
        End If
        SymbolListForm.Instance.RefreshSymbols()
        PaletteForm.Instance.RefreshItems()
    End Sub
End Class
End Namespace

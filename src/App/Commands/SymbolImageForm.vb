' Dialog that shows a symbol's large image and its current name and text. OK applies a
' SymbolRenameCommand keyed by the symbol's initial name and records it with UndoManager; Cancel
' just closes.
Imports App.Model

Namespace App.Commands
Public Class SymbolImageForm

	Private _symbol As SymbolImageData

	Public Sub New(ByVal symbol As SymbolImageData)
		InitializeComponent()

		_symbol = symbol
	End Sub

	Private Sub SymbolImageConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs)
		txtSymbolName1.Text = _symbol._currentName
		txtSymbolName2.Text = _symbol._currentText
	End Sub

	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim command As New SymbolRenameCommand(_symbol._initialName, txtSymbolName1.Text, txtSymbolName2.Text)
		command.Apply()
		UndoManager.Execute(command)
		Me.Close()
	End Sub

	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
		Me.Close()
	End Sub

	Private Sub pictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
		' Centring uses integer division, so a box 100 wide and an image 48 wide give x 26.
		Dim x As Single = (pictureBox1.Width - _symbol._largeImage.Width) \ 2
		Dim y As Single = (pictureBox1.Height - _symbol._largeImage.Height) \ 2

		e.Graphics.DrawImage(_symbol._largeImage, x, y, CSng(_symbol._largeImage.Width), CSng(_symbol._largeImage.Height))
	End Sub

End Class
End Namespace

' Holds one symbol type's names, its three images with faded copies, its alignment and its sort
' order. _initialName keeps the key the symbol was created with. The current name and text can
' change, and RestoreNames resets them to the saved pair.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Namespace App.Model
<ComVisible(True)> _
Public Class SymbolImageData
	' オリジナル名
	Public _initialName As String

	''' <summary>
	''' The current name and text are the live values that SymbolRenameCommand edits; the saved pair
	''' is what RestoreNames goes back to, and in this class only the constructor sets it.
	''' </summary>
	Public _currentName As String
	Public _savedName As String

	Public _currentText As String
	Public _savedText As String

	Public _largeImage As Image
	Public _mediumImage As Image
	Public _smallImage As Image

	Public _largeGrayImage As Image
	Public _mediumGrayImage As Image
	Public _smallGrayImage As Image

	Public _alignment As Alignment

	Public _sortOrder As Integer

	''' <summary>
	''' The images are the symbol's 16-pixel, 32-pixel and large pictures.
	''' None may be Nothing, since their sizes are read below.
	''' </summary>
	Public Sub New(ByVal typeKey As String, ByVal caption As String, ByVal smallImage As System.Drawing.Bitmap, ByVal mediumImage As System.Drawing.Bitmap, ByVal largeImage As System.Drawing.Bitmap, ByVal alignment As Alignment, ByVal sortOrder As Integer)
		_initialName = typeKey
		_currentName = typeKey
		_savedName = typeKey
		_currentText = caption
		_savedText = caption

		_smallImage = smallImage
		_mediumImage = mediumImage
		_largeImage = largeImage

		_alignment = alignment
		_sortOrder = sortOrder

		' The matrix is identity on the colour channels with alpha scaled by 0.2, so each copy
		' keeps its colours at a fifth of the opacity: a fully opaque pixel ends with alpha 51.
		Dim grayMatrix As New ColorMatrix()
		grayMatrix.Matrix00 = 1
		grayMatrix.Matrix11 = 1
		grayMatrix.Matrix22 = 1
		grayMatrix.Matrix33 = 0.2F
		grayMatrix.Matrix44 = 1
		Dim imageAttr As New ImageAttributes()
		imageAttr.SetColorMatrix(grayMatrix)
		' Each copy is a new premultiplied 32-bit ARGB bitmap of the source's size, drawn pixel
		' for pixel through the attributes; the Graphics objects and the attributes are disposed
		' once drawing is done.
		Me._largeGrayImage = New Bitmap(_largeImage.Width, _largeImage.Height, PixelFormat.Format32bppPArgb)
		Me._mediumGrayImage = New Bitmap(_mediumImage.Width, _mediumImage.Height, PixelFormat.Format32bppPArgb)
		Me._smallGrayImage = New Bitmap(_smallImage.Width, _smallImage.Height, PixelFormat.Format32bppPArgb)
		Dim gLarge As Graphics = Graphics.FromImage(Me._largeGrayImage)
		Dim gMedium As Graphics = Graphics.FromImage(Me._mediumGrayImage)
		Dim gSmall As Graphics = Graphics.FromImage(Me._smallGrayImage)

		gLarge.SmoothingMode = SmoothingMode.HighQuality
		gMedium.SmoothingMode = SmoothingMode.HighQuality
		gSmall.SmoothingMode = SmoothingMode.HighQuality
		gLarge.CompositingQuality = CompositingQuality.HighSpeed
		gMedium.CompositingQuality = CompositingQuality.HighSpeed
		gSmall.CompositingQuality = CompositingQuality.HighSpeed

		gLarge.DrawImage(_largeImage, New Rectangle(0, 0, _largeImage.Width, _largeImage.Height), 0, 0, _largeImage.Width, _largeImage.Height, GraphicsUnit.Pixel, imageAttr)
		gMedium.DrawImage(_mediumImage, New Rectangle(0, 0, _mediumImage.Width, _mediumImage.Height), 0, 0, _mediumImage.Width, _mediumImage.Height, GraphicsUnit.Pixel, imageAttr)
		gSmall.DrawImage(_smallImage, New Rectangle(0, 0, _smallImage.Width, _smallImage.Height), 0, 0, _smallImage.Width, _smallImage.Height, GraphicsUnit.Pixel, imageAttr)
		gLarge.Dispose()
		gMedium.Dispose()
		gSmall.Dispose()
		imageAttr.Dispose()
	End Sub

	Public Sub DrawMediumImage(ByVal g As Graphics)
		' Draws at the origin of g at the image's natural size, so any offset must come from g's
		' transform.
		g.DrawImage(_mediumImage, 0, 0, _mediumImage.Width, _mediumImage.Height)
	End Sub

	Public Sub DrawSmallImage(ByVal g As Graphics)
		g.DrawImage(_smallImage, 0, 0, _smallImage.Width, _smallImage.Height)
	End Sub

	Public Sub RestoreNames()
		_currentName = _savedName
		_currentText = _savedText
	End Sub
End Class
End Namespace

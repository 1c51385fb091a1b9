Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Namespace App.Model
''' <summary>
''' Holds one symbol's captions and three images, plus faded copies built once in the constructor.
''' </summary>
<ComVisible(True)> _
Public Class SymbolImageData
	' オリジナル名
	Public _initialName As String

	Public _currentName As String
	Public _savedName As String

	Public _currentText As String
	Public _savedText As String

	Public _sourceImage As Image
	Public _hoverImage As Image
	Public _pressedImage As Image

	Public _sourceGrayImage As Image
	Public _hoverGrayImage As Image
	Public _pressedGrayImage As Image

	Public _parentGroup As Alignment

	Public _index As Integer

	''' <summary>
	''' Image arguments map as bmpIcon to pressed, bmpImageUp to hover and bmpImageAtt to source.
	''' None may be Nothing, since their sizes are read below.
	''' </summary>
	Public Sub New(ByVal strKeyOriginalName As String, ByVal strKeyName As String, ByVal bmpIcon As System.Drawing.Bitmap, ByVal bmpImageUp As System.Drawing.Bitmap, ByVal bmpImageAtt As System.Drawing.Bitmap, ByVal LineWidthAndPriceRange As Alignment, ByVal iconStyle As Integer)
		_initialName = strKeyOriginalName
		_currentName = strKeyOriginalName
		_savedName = strKeyOriginalName
		_currentText = strKeyName
		_savedText = strKeyName

		_pressedImage = bmpIcon
		_hoverImage = bmpImageUp
		_sourceImage = bmpImageAtt

		_parentGroup = LineWidthAndPriceRange
		_index = iconStyle

		' Color stays unchanged but alpha is scaled by 0.2, so the copies are the same images at
		' 20% opacity; a pixel with alpha 255 becomes 51.
		Dim grayMatrix As New ColorMatrix()
		grayMatrix.Matrix00 = 1
		grayMatrix.Matrix11 = 1
		grayMatrix.Matrix22 = 1
		grayMatrix.Matrix33 = 0.2F
		grayMatrix.Matrix44 = 1
		Dim imageAttr As New ImageAttributes()
		imageAttr.SetColorMatrix(grayMatrix)
		' Each copy has the size of its source image, and the draw below maps pixel to pixel with
		' no scaling.
		Me._sourceGrayImage = New Bitmap(_sourceImage.Width, _sourceImage.Height, PixelFormat.Format32bppPArgb)
		Me._hoverGrayImage = New Bitmap(_hoverImage.Width, _hoverImage.Height, PixelFormat.Format32bppPArgb)
		Me._pressedGrayImage = New Bitmap(_pressedImage.Width, _pressedImage.Height, PixelFormat.Format32bppPArgb)
		Dim gAtt As Graphics = Graphics.FromImage(Me._sourceGrayImage)
		Dim gUp As Graphics = Graphics.FromImage(Me._hoverGrayImage)
		Dim gIc As Graphics = Graphics.FromImage(Me._pressedGrayImage)

		gAtt.SmoothingMode = SmoothingMode.HighQuality
		gUp.SmoothingMode = SmoothingMode.HighQuality
		gIc.SmoothingMode = SmoothingMode.HighQuality
		gAtt.CompositingQuality = CompositingQuality.HighSpeed
		gUp.CompositingQuality = CompositingQuality.HighSpeed
		gIc.CompositingQuality = CompositingQuality.HighSpeed

		gAtt.DrawImage(_sourceImage, New Rectangle(0, 0, _sourceImage.Width, _sourceImage.Height), 0, 0, _sourceImage.Width, _sourceImage.Height, GraphicsUnit.Pixel, imageAttr)
		gUp.DrawImage(_hoverImage, New Rectangle(0, 0, _hoverImage.Width, _hoverImage.Height), 0, 0, _hoverImage.Width, _hoverImage.Height, GraphicsUnit.Pixel, imageAttr)
		gIc.DrawImage(_pressedImage, New Rectangle(0, 0, _pressedImage.Width, _pressedImage.Height), 0, 0, _pressedImage.Width, _pressedImage.Height, GraphicsUnit.Pixel, imageAttr)
		gAtt.Dispose()
		gUp.Dispose()
		gIc.Dispose()
		imageAttr.Dispose()
	End Sub

	Public Sub DrawHoverImage(ByVal g As Graphics)
		g.DrawImage(_hoverImage, 0, 0, _hoverImage.Width, _hoverImage.Height)
	End Sub

	Public Sub DrawPressedImage(ByVal g As Graphics)
		g.DrawImage(_pressedImage, 0, 0, _pressedImage.Width, _pressedImage.Height)
	End Sub

	''' <summary>
	''' Reverts the editable captions to the saved ones. _initialName is not touched.
	''' </summary>
	Public Sub RestoreNames()
		_currentName = _savedName
		_currentText = _savedText
	End Sub
End Class
End Namespace

Imports App.Model
Imports App.Files
Namespace App.Commands
''' <summary>
''' A single shared rubber-band tool. One drag calls BeginSelection, then UpdateSelection, then
''' EndSelection, in that order; Draw paints the band in between.
''' </summary>
Public Class SelectionTool2
	Implements Tool

	Public Shared ReadOnly Property Instance() As SelectionTool2
		Get
			Return SelectionTool2.DefaultInstance
		End Get
	End Property
	Public Shared DefaultInstance As New SelectionTool2
	Private _start As Point
	Private _end As Point
	Private _pen As Pen
	Private _invalid As Boolean
	Private _rect As RectangleF

	Private Sub New()
		Me._pen = New Pen(Color.Gray)
		Me._pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
	End Sub

	''' <summary>
	''' Both corners are stored after passing through CoordinateChangeFromFormToSpace, so they share one coordinate space. Draw
	''' converts them back with CoordinateChangeFromSpaceToForm.
	''' </summary>
	Public Sub BeginSelection(ByVal x As Integer, ByVal y As Integer) Implements Tool.MouseDown
		Dim pt As Point = MainForm.Instance.CoordinateChangeFromFormToSpace(x, y)
		Me._start = New Point(pt.X, pt.Y)
		Me._end = New Point(pt.X, pt.Y)

		Me._invalid = False
	End Sub

	Public Sub UpdateSelection(ByVal x As Integer, ByVal y As Integer) Implements Tool.MouseMove
		Dim pt As Point = MainForm.Instance.CoordinateChangeFromFormToSpace(x, y)
		Me._end = New Point(pt.X, pt.Y)

		' While selecting, the band is invalid if it leaves the view bounds, or if it touches any attached
		' object without lying wholly inside that object's bounds.
		If DiagramLoader.IsSelecting Then
			Me._invalid = False
			Me._rect = Geometry.NormalizeRect(Me._start.X, Me._start.Y, Me._end.X, Me._end.Y)
			If Not MainForm.Instance.CurrentView.Bounds.Contains(Me._rect) Then
				Me._invalid = True
				' The object loop is skipped here, so _invalid stays True.
				Return
			End If

			For Each obj As ImageObject In MainForm.Instance.CurrentView.Nodes.Values
				If obj.IsAttached Then
					If Me._rect.IntersectsWith(obj.Bounds) AndAlso Not obj.Bounds.Contains(Me._rect) Then
						Me._invalid = True
					End If
				End If
			Next
		End If
	End Sub
	Public Sub EndSelection() Implements Tool.MouseUp
		' Only a valid selection sets Bounds, truncated toward zero. An invalid band, or any drag
		' while not selecting, goes to SelectInRect instead.
		If DiagramLoader.IsSelecting AndAlso Not Me._invalid Then
			DiagramLoader.Bounds = New Rectangle(CInt(Fix(Me._rect.X)), CInt(Fix(Me._rect.Y)), CInt(Fix(Me._rect.Width)), CInt(Fix(Me._rect.Height)))
			Return
		End If

		MainForm.Instance.SelectInRect(Me._start, Me._end, False)
	End Sub

	Public Sub Draw(ByVal g As Graphics) Implements Tool.Draw
		ResizeTool.Instance.DrawGrid(g) 'background

		g.DrawImage(MainForm.Instance.BackBufferProperty, 0.0F, 0.0F, MainForm.Instance.ViewBounds, GraphicsUnit.Pixel)

		Dim startPt As Point = MainForm.Instance.CoordinateChangeFromSpaceToForm(Me._start)
		Dim endPt As Point = MainForm.Instance.CoordinateChangeFromSpaceToForm(Me._end)

		Dim left As Single = startPt.X
		Dim top As Single = startPt.Y
		Dim width As Single = endPt.X - startPt.X
		Dim height As Single = endPt.Y - startPt.Y
		' Dragging left or up gives a negative size. It is flipped so that FillRectangle and
		' DrawRectangle get a positive width and height.
		If width < 0 Then
			width *= -1
			left -= width
		End If

		If height < 0 Then
			height *= -1
			top -= height
		End If

		If DiagramLoader.IsSelecting Then
			If Me._invalid Then
				g.FillRectangle(Brushes.Red, left, top, width, height)
				g.DrawRectangle(Me._pen, left, top, width, height)
			Else
				g.FillRectangle(Brushes.DarkGray, left, top, width, height)
				g.DrawRectangle(Me._pen, left, top, width, height)
			End If
		Else
			g.DrawRectangle(Me._pen, left, top, width, height)
		End If
	End Sub
End Class
End Namespace

' Lets the user resize the selected attached node by dragging a corner handle, and paints the
' canvas while that mode is active. BeginResize copies the node's box into working fields.
' ResizeTo moves the hovered corner in those fields and rechecks placement. EndResize turns the
' final box into a ResizeCommand, and the node itself only changes through that command. Draw
' rebuilds the visible lists, composes the page in the back buffer, copies it to the window and
' overlays the preview and the handles.
Imports System.Drawing.Drawing2D
Imports App.Model

Namespace App.Commands
Public Class ResizeTool
	Implements Tool

	Public Shared _instance As New ResizeTool()

	Public Shared ReadOnly Property Instance() As ResizeTool
		Get
			Return _instance
		End Get
	End Property

	' リサイズの際の枠線
	Private _framePen As Pen

	''' <summary>
	''' ResizeTo keeps the working box strictly larger than these, and ResizeCommand.Setup throws
	''' for anything below them.
	''' </summary>
	Public Const MinWidth As Integer = 160
	Public Const MinHeight As Integer = 128

	' リサイズ部分のコントローラー
	Private _topLeft As ResizeHandle
	Private _topRight As ResizeHandle
	Private _bottomLeft As ResizeHandle
	Private _bottomRight As ResizeHandle

	' リサイズ中の矩形
	Private _left As Single
	''' <summary>
	''' _top, _width and _height, together with _left, are the working box in space coordinates;
	''' only BeginResize and ResizeTo change them, and EndResize reads them.
	''' </summary>
	Private _top As Single
	Private _width As Single
	Private _height As Single

	' リサイズ専用
	Private _startX As Single
	Private _startY As Single

	' リサイズしているか
	Private _isResizing As Boolean

	' リサイズできる状態か
	Private _canResize As Boolean

	Private _handles As New ArrayList()

	' リサイズコマンドー
	Private _command As ResizeCommand

	Private Sub New()
		Me._framePen = New Pen(Color.Gray)
		Me._framePen.DashStyle = DashStyle.Dot

		_topLeft = New ResizeHandle(AnchorSide.TopLeft)
		_topRight = New ResizeHandle(AnchorSide.TopRight)
		_bottomLeft = New ResizeHandle(AnchorSide.BottomLeft)
		_bottomRight = New ResizeHandle(AnchorSide.BottomRight)

		Me._handles.Add(_topLeft)
		Me._handles.Add(_topRight)
		Me._handles.Add(_bottomLeft)
		Me._handles.Add(_bottomRight)
	End Sub

	''' <summary>
	''' Updates every handle's hover flag for a form point and returns the last hovered handle in
	''' list order, or Nothing. With no selected node, or an unattached one, it returns Nothing
	''' early and the flags keep their old values.
	''' </summary>
	Public Function HitTestHandle(ByVal location As Point) As ResizeHandle
		Dim selectedResizeController As ResizeHandle = Nothing

		'図形が選択されているか
		Dim obj As ImageObject = MainForm.Instance.SelectedNode
		If obj Is Nothing Then Exit Function
		If Not obj.IsAttached Then Exit Function

		For Each handle As ResizeHandle In Me._handles
			handle.UpdateHover(location)
			If handle._isHovered Then
				selectedResizeController = handle
			End If
		Next

		Return selectedResizeController
	End Function

	Private Sub UpdateHandles()
		_topLeft.X = Me._left
		_topLeft.Y = Me._top
		_topRight.X = Me._left + Me._width
		_topRight.Y = Me._top
		_bottomLeft.X = Me._left
		_bottomLeft.Y = Me._top + Me._height
		_bottomRight.X = Me._left + Me._width
		_bottomRight.Y = Me._top + Me._height
	End Sub

	Public Sub BeginResize(ByVal x As Integer, ByVal y As Integer) Implements Tool.MouseDown

		'図形が選択されているか
		Dim obj As ImageObject = MainForm.Instance.SelectedNode
		If obj Is Nothing Then Exit Sub
		If Not obj.IsAttached Then Exit Sub

		If Not obj.Selected Then Exit Sub
		If obj.IsDetached Then Exit Sub

		Me._left = obj.Left
		Me._top = obj.Top
		Me._width = obj.Width
		Me._height = obj.Height
		Me._startX = obj.Left
		Me._startY = obj.Top

		Me._isResizing = True
		_command = New ResizeCommand()

	End Sub

	Public Sub ResizeTo(ByVal x As Integer, ByVal y As Integer) Implements Tool.MouseMove

		'図形が選択されているか
		Dim obj As ImageObject = MainForm.Instance.SelectedNode
		If obj Is Nothing Then Exit Sub
		If Not obj.IsAttached Then Exit Sub

		If Not obj.Selected Then Exit Sub
		If obj.IsDetached Then Exit Sub

		' Nothing moves unless a handle is hovered. ResizeTo never updates the flags itself, so
		' the corner picked by the last HitTestHandle call stays active for the whole drag.
		Dim selected As Boolean = False
		For Each handle As ResizeHandle In Me._handles
			If handle._isHovered Then
				selected = True
			End If
		Next
		If Not selected Then Exit Sub

		' All edge arithmetic below is in space units and uses the point after SnapToGrid, which
		' also receives the top-left saved at mouse-down.
		Dim ptMouseMove As Point = MainForm.Instance.CoordinateChangeFromFormToSpace(x, y)
		ptMouseMove = MainForm.Instance.SnapToGrid(CSng(ptMouseMove.X), CSng(ptMouseMove.Y), Me._startX, Me._startY)

		' Only the first hovered corner in this chain moves, and the opposite edges stay fixed.
		' Each axis changes only when the new size would strictly exceed the minimum; otherwise it
		' keeps its last value. With left 100 and width 300 the right edge is 400, so mouse X 250
		' (width 150) changes nothing, while X 200 gives left 200 and width 200.
		If Me._topLeft._isHovered Then
			Dim oldLeft As Single = Me._left
			Dim oldTop As Single = Me._top

			If ResizeTool.MinWidth < (oldLeft + Me._width) - ptMouseMove.X Then
				Me._left = ptMouseMove.X
				Me._width = (oldLeft + Me._width) - ptMouseMove.X
			End If
			If ResizeTool.MinHeight < (oldTop + Me._height) - ptMouseMove.Y Then
				Me._top = ptMouseMove.Y
				Me._height = (oldTop + Me._height) - ptMouseMove.Y
			End If
		ElseIf Me._topRight._isHovered Then
			Dim oldTop As Single = Me._top

			If ResizeTool.MinWidth < ptMouseMove.X - Me._left Then
				Me._width = ptMouseMove.X - Me._left
			End If
			If ResizeTool.MinHeight < (oldTop + Me._height) - ptMouseMove.Y Then
				Me._top = ptMouseMove.Y
				Me._height = (oldTop + Me._height) - ptMouseMove.Y
			End If
		ElseIf Me._bottomLeft._isHovered Then
			Dim oldLeft As Single = Me._left

			If ResizeTool.MinWidth < (oldLeft + Me._width) - ptMouseMove.X Then
				Me._left = ptMouseMove.X
				Me._width = (oldLeft + Me._width) - ptMouseMove.X
			End If
			If ResizeTool.MinHeight < ptMouseMove.Y - Me._top Then
				Me._height = ptMouseMove.Y - Me._top
			End If
		ElseIf Me._bottomRight._isHovered Then
			If ResizeTool.MinWidth < ptMouseMove.X - Me._left Then
				Me._width = ptMouseMove.X - Me._left
			End If
			If ResizeTool.MinHeight < ptMouseMove.Y - Me._top Then
				Me._height = ptMouseMove.Y - Me._top
			End If
		End If

		' _canResize keeps CanPlace's verdict for the preview colour in Draw; EndResize checks
		' placement again on its own.
		UpdateHandles()
		Dim newArea As New RectangleF(Me._left, Me._top, Me._width, Me._height)
		Me._canResize = CanPlace(obj, newArea)
	End Sub

	''' <summary>
	''' Commits the working rectangle only if it lies within CurrentView.Bounds and passes CanPlace.
	''' _isResizing is cleared on every path.
	''' </summary>
	Public Sub EndResize() Implements Tool.MouseUp

		'図形が選択されているか
		Dim obj As ImageObject = MainForm.Instance.SelectedNode
		If obj IsNot Nothing AndAlso obj.IsAttached AndAlso obj.Selected AndAlso Not obj.IsDetached Then

			Dim area As New RectangleF(Me._left, Me._top, Me._width, Me._height)
			' A box that reaches outside the view ends the drag without a command and leaves
			' _canResize as it was.
			If Not MainForm.Instance.CurrentView.Bounds.Contains(area) Then
				Me._isResizing = False
				Exit Sub
			End If

			If Not CanPlace(obj, area) Then
				Me._isResizing = False
				Me._canResize = False
				Exit Sub
			End If

			' サイズコマンドを設定
			Me._command.Setup(obj.Name, Me._left + Me._width / 2, Me._top + Me._height / 2, Me._width, Me._height)
			Me._command.Apply()
			UndoManager.Execute(Me._command)
			MainForm.Instance.SelectItem(obj, True)
		End If

		Me._isResizing = False
	End Sub

	Public Sub Draw(ByVal g As Graphics) Implements Tool.Draw

		Me.RefreshVisibleObjects()

		' 位置の補正
		For i As Integer = MainForm.Instance.HitNodes.Count - 1 To 0 Step -1
			If TypeOf MainForm.Instance.HitNodes.Item(i) Is LabelShape Then
				Dim label As LabelShape = CType(MainForm.Instance.HitNodes.Item(i), LabelShape)
				label.Paint(MainForm.Instance.BackBufferGraphicsProperty, False)
				If label.Enabled Then
					' Enabled labels that stray outside the area are pulled back with a 10 unit
					' margin. With view height 600 and height 40, a label past the bottom gets CenterY
					' 570.
					Dim diff As Single = 10
					' The checks run bottom, right, top, left, so for a label larger than the view
					' the top or left rule, applied last, wins. A label with Left -5 and width 60
					' gets CenterX 40.
					If Not MainForm.Instance.CurrentView.Bounds.Contains(label.Bounds) Then
						If MainForm.Instance.CurrentView.Height < label.Bottom Then
							label.CenterY = MainForm.Instance.CurrentView.Height - label.Height / 2 - diff
						End If
						If MainForm.Instance.CurrentView.Width < label.Right Then
							label.CenterX = MainForm.Instance.CurrentView.Width - label.Width / 2 - diff
						End If
						If label.Top < 0 Then
							label.CenterY = label.Height / 2 + diff
						End If
						If label.Left < 0 Then
							label.CenterX = label.Width / 2 + diff
						End If
					End If
				End If
			End If
		Next

		Me.DrawGrid(g)

		' 背景を塗りつぶす
		MainForm.Instance.BackBufferGraphicsProperty.Clear(Color.Transparent)
		Dim wid As Single = MainForm.Instance.CurrentView.Width
		Dim hei As Single = MainForm.Instance.CurrentView.Height

		' 白
		MainForm.Instance.BackBufferGraphicsProperty.FillRectangle(Brushes.White, 0.0F, 0.0F, wid, hei)
		MainForm.Instance.BackBufferGraphicsProperty.DrawRectangle(Pens.Black, 0.0F, 0.0F, wid, hei)

		' コネクタ
		For i As Integer = MainForm.Instance.HitConnectors.Count - 1 To 0 Step -1
			CType(MainForm.Instance.HitConnectors.Item(i), Link).Paint(MainForm.Instance.BackBufferGraphicsProperty, False)
		Next

		' オブジェクト
		For i As Integer = MainForm.Instance.HitNodes.Count - 1 To 0 Step -1
			CType(MainForm.Instance.HitNodes.Item(i), DiagramElement).Paint(MainForm.Instance.BackBufferGraphicsProperty, False)
		Next

		MainForm.Instance.OverlayGraphicsProperty.Clear(Color.Transparent)

		' メモリ界域からウィンドウへ描画
		g.DrawImage(MainForm.Instance.BackBufferProperty, 0.0F, 0.0F, MainForm.Instance.ViewBounds, GraphicsUnit.Pixel)

		' While the expand dialog is editing, the frame ends here, before the preview and the
		' handles.
		If ExpandConfirmDialog.IsExpandEditing Then
			Return
		End If

		'図形が選択されているか
		Dim obj As ImageObject = MainForm.Instance.SelectedNode
		If obj Is Nothing Then Exit Sub
		If Not obj.IsAttached Then Exit Sub

		If Not obj.Selected Then Exit Sub
		If obj.IsDetached Then Exit Sub

		' Outside a drag the handles snap to the node's corners; during a drag they stay where
		' UpdateHandles put them.
		If Not Me._isResizing Then
			_topLeft.X = obj.Left
			_topLeft.Y = obj.Top
			_topRight.X = obj.Left + obj.Width
			_topRight.Y = obj.Top
			_bottomLeft.X = obj.Left
			_bottomLeft.Y = obj.Top + obj.Height
			_bottomRight.X = obj.Left + obj.Width
			_bottomRight.Y = obj.Top + obj.Height
		End If

		If Me._isResizing Then
			' リサイズ予定のオブジェクトの外側を点線(黒色)で囲う
			Dim left As PointF = MainForm.Instance.CoordinateChangeFromSpaceToForm(_topLeft.X, _topLeft.Y)
			Dim right As PointF = MainForm.Instance.CoordinateChangeFromSpaceToForm(_bottomRight.X, _bottomRight.Y)

			Dim dashPen As Pen
			' Black dashes mean the last ResizeTo found the box placeable, and light gray means
			' CanPlace rejected it.
			If Me._canResize Then
				dashPen = New Pen(Color.Black)
			Else
				dashPen = New Pen(Color.LightGray)
			End If
			dashPen.DashStyle = DashStyle.Dash
			g.DrawRectangle(dashPen, left.X, left.Y, right.X - left.X, right.Y - left.Y)
			dashPen.Dispose()
		End If

		' リサイズコントロールを表示する
		For Each handle As ResizeHandle In Me._handles
			handle.Draw(g)
		Next
	End Sub

	Public Sub DrawGrid(ByVal g As Graphics)
		g.Clear(Color.WhiteSmoke)

		' Cells are 50 units. Vertical lines use ceiling plus one, so width 420 gives 10 lines up
		' to 450. Horizontal lines use integer division, so height 420 gives 8 lines up to 350.
		Dim part As Integer = 50

		Dim cnt As Integer = CInt(Math.Ceiling(CDbl(MainForm.Instance.CanvasWidth) / part)) + 1
		For i As Integer = 0 To cnt - 1
			g.DrawLine(Pens.Gainsboro, i * part, 0, i * part, MainForm.Instance.CanvasHeight)
		Next

		cnt = MainForm.Instance.CanvasHeight \ part
		For i As Integer = 0 To cnt - 1
			g.DrawLine(Pens.Gainsboro, 0, i * part, MainForm.Instance.CanvasWidth, i * part)
		Next
	End Sub

	Public Sub SetZoomMode(ByVal zoomSetFlag As ZoomDirection)
		' Zoom moves in steps of 0.1: out only while the rate is above 0.3, and in only while it
		' is below 1. From 0.9, one zoom-in reaches 1.0 and the next does nothing.
		If zoomSetFlag = ZoomDirection.ZoomOut Then
			If Not (MainForm.Instance.CurrentView.Zoom > 0.3) Then Return
			Me.ApplyZoom(MainForm.Instance.CurrentView.Zoom - 0.1F)
		ElseIf MainForm.Instance.CurrentView.Zoom < 1 Then
			Me.ApplyZoom(MainForm.Instance.CurrentView.Zoom + 0.1F)
		End If
	End Sub

	Public Sub ApplyZoom(ByVal nextRate As Single)
		' The matrix is rebuilt from the old translation alone and the new scale is prepended, so
		' the old scale is replaced rather than compounded.
		Dim beforeObj As Matrix = CType(MainForm.Instance.CurrentView.Transform.Clone(), Matrix)
		MainForm.Instance.CurrentView.Transform.Reset()
		MainForm.Instance.CurrentView.Transform.Translate(beforeObj.OffsetX, beforeObj.OffsetY)
		beforeObj.Dispose()
		MainForm.Instance.CurrentView.Transform.Scale(nextRate, nextRate)

		' center is converted before the graphics transforms take the new matrix, and xy is
		' converted after. Their gap is in form pixels, so it is divided by nextRate, because
		' Translate prepends and its offsets get scaled.
		Dim center As PointF = MainForm.Instance.CoordinateChangeFromFormToSpace(MainForm.Instance.CanvasCenterX, MainForm.Instance.CanvasCenterY)
		MainForm.Instance.BackBufferGraphicsProperty.Transform = MainForm.Instance.CurrentView.Transform
		MainForm.Instance.OverlayGraphicsProperty.Transform = MainForm.Instance.CurrentView.Transform

		Dim xy As PointF = MainForm.Instance.CoordinateChangeFromSpaceToForm(center)

		MainForm.Instance.CurrentView.Transform.Translate((MainForm.Instance.CanvasCenterX - xy.X) / nextRate, (MainForm.Instance.CanvasCenterY - xy.Y) / nextRate)
		MainForm.Instance.BackBufferGraphicsProperty.Transform = MainForm.Instance.CurrentView.Transform
		MainForm.Instance.OverlayGraphicsProperty.Transform = MainForm.Instance.CurrentView.Transform

		MainForm.Instance.CurrentView.Zoom = nextRate

		MainForm.Instance.CenterViewIfSmall()
	End Sub

	''' <summary>
	''' Keeps nodes that are not hidden and that either are selected or intersect the visible
	''' rectangle. A link is kept if it connects any kept node.
	''' </summary>
	Public Sub RefreshVisibleObjects()

		Dim main As MainForm = MainForm.Instance
		main.ClearHitLists()
		' The window's corners mapped to space give the visible rectangle; selected nodes are kept
		' even when they fall outside it.
		Dim l As Point = main.CoordinateChangeFromFormToSpace(0, 0)
		Dim r As Point = main.CoordinateChangeFromFormToSpace(main.CanvasWidth, main.CanvasHeight)
		Dim rc As New RectangleF(l.X, l.Y, r.X - l.X, r.Y - l.Y)
		For Each node As ConnectorNodeBase In main.CurrentView.Ports
			If Not node.IsHidden Then
				If CType(node, DiagramElement).Selected Then
					main.HitNodes.Add(node)
					Continue For
				End If
				If rc.IntersectsWith(New RectangleF(node.Left, node.Top, node.Width, node.Height)) Then
					main.HitNodes.Add(node)
					Continue For
				End If
			End If
		Next

		For Each txt As Link In main.CurrentView.MergedLinks
			For Each node As ConnectorNodeBase In main.HitNodes
				If txt.Connects(node) Then
					main.HitConnectors.Add(txt)
					Exit For
				End If
			Next
		Next
	End Sub

	''' <summary>
	''' Returns False when the area partly overlaps another non-detached node, meaning they
	''' intersect and neither contains the other; full nesting either way passes. Nodes sharing o's
	''' Members, o included, are skipped. Area 0,0,200,200 fails against a node at 150,150,100,100
	''' and passes against one at 50,50,50,50.
	''' </summary>
	Private Function CanPlace(ByVal o As ImageObject, ByVal area As RectangleF) As Boolean
		Dim fits As Boolean = True

		' 移動先に図形していれば移動できない
		For Each other As ImageObject In MainForm.Instance.CurrentView.Nodes.Values

			' 自分自身はスキップ
			If other.IsDetached Then Continue For
			If other.Members Is o.Members Then Continue For

			If area.IntersectsWith(other.Bounds) AndAlso Not area.Contains(other.Bounds) Then
				If Not other.Bounds.Contains(area) Then
					fits = False
					Exit For
				End If
			End If
		Next

		Return fits
	End Function
End Class

''' <summary>
''' A round corner grip whose position is kept in space coordinates and converted to form
''' coordinates for drawing and hit tests. Its size of 8 is applied after that conversion, so it
''' does not scale with the view's zoom.
''' </summary>
Public Class ResizeHandle
	Private _main As MainForm = MainForm.Instance

	' リサイズ用クラス

	Private _x As Single
	Private _y As Single
	Private _size As Single
	Public _isHovered As Boolean

	Public Property X() As Single
		Get
			Return Me._x
		End Get
		Set(ByVal value As Single)
			Me._x = value
		End Set
	End Property

	Public Property Y() As Single
		Get
			Return Me._y
		End Get
		Set(ByVal value As Single)
			Me._y = value
		End Set
	End Property

	Public _kind As AnchorSide

	Public Sub New(ByVal wSizeChangeControlLocation As AnchorSide)
		Me._kind = wSizeChangeControlLocation
		Me._size = 8
		Me._isHovered = False
	End Sub

	Public Sub Draw(ByVal g As Graphics)
		Dim xy As PointF = MainForm.Instance.CoordinateChangeFromSpaceToForm(Me._x, Me._y)

		' 白で塗りつぶす
		g.FillEllipse(Brushes.White, xy.X - Me._size / 2, xy.Y - Me._size / 2, Me._size, Me._size)
		' 黒の枠線
		g.DrawEllipse(Pens.Black, xy.X - Me._size / 2, xy.Y - Me._size / 2, Me._size, Me._size)
	End Sub

	Public Sub UpdateHover(ByVal location As Point)
		Dim xy As PointF = MainForm.Instance.CoordinateChangeFromSpaceToForm(Me._x, Me._y)

		' The hover area is the inclusive square around the converted centre: a grip at form point
		' 100,50 is hovered for X 96 to 104 and Y 46 to 54.
		If xy.X - Me._size / 2 <= location.X AndAlso location.X <= xy.X + Me._size / 2 AndAlso xy.Y - Me._size / 2 <= location.Y AndAlso location.Y <= xy.Y + Me._size / 2 Then
			Me._isHovered = True
		Else
			Me._isHovered = False
		End If
	End Sub
End Class
End Namespace

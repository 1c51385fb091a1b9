' Draws a straight connector between two image objects with optional filled arrowheads, tests
' points against it, and writes and reads it in a binary stream. DrawLink works out each end's
' anchor side, anchor point and limit point and stores them. ShapeAt reads those stored points, so
' hit tests reflect the last draw. Each hit test records the part it matched in _hitSegment.
' ConnectorEnd holds one end's filled flag and style, and only the flag is saved.
Imports System.Runtime.InteropServices
Imports System.IO
Namespace App.Model
<ComVisible(True)> _
Public Class Connector
	Inherits Link

	''' <summary>
	''' Distance from an anchor to its limit point, and the length of the end parts that ShapeAt
	''' tests; the Integer field is returned as Single.
	''' </summary>
	Public ReadOnly Property ArrowSize() As Single
		Get
			Return Me._arrowSize
		End Get
	End Property
	Private _arrowSize As Integer = 20
	Private _startLimitX As Single
	Private _startLimitY As Single
	Private _endLimitX As Single
	Private _endLimitY As Single
	''' <summary>
	''' Each hit test sets this. Because ShapeAt stops at the first match, it holds Neither after a
	''' miss and the kind of the matched part after a hit.
	''' </summary>
	Private _hitSegment As ConnectorArrowKind
	''' <summary>
	''' Only StraightLine draws; any other mode makes DrawLink return before any point is computed.
	''' </summary>
	Private _mode As LinkMode = LinkMode.StraightLine

	Public ReadOnly Property HitSegment() As ConnectorArrowKind
		Get
			Return Me._hitSegment
		End Get
	End Property

	''' <summary>
	''' Default ends leave the start unfilled and fill the end, so a new connector shows one
	''' arrowhead, at the target.
	''' </summary>
	Public Sub New(ByVal source As ImageObject, ByVal target As ImageObject, ByVal visible As Boolean)
		Me.New(source, target, visible, New ConnectorEnd(False), New ConnectorEnd(True))
	End Sub

	Public Sub New(ByVal source As ImageObject, ByVal target As ImageObject, ByVal visible As Boolean, ByVal startEnd As ConnectorEnd, ByVal endEnd As ConnectorEnd)
		Me.New(source, target, visible, startEnd, endEnd, True)
	End Sub

	Public Sub New(ByVal source As ImageObject, ByVal target As ImageObject, ByVal visible As Boolean, ByVal startFilled As Boolean, ByVal endFilled As Boolean, ByVal enabled As Boolean)
		Me.New(source, target, visible, New ConnectorEnd(startFilled), New ConnectorEnd(endFilled), enabled)
	End Sub

	Public Sub New(ByVal source As ImageObject, ByVal target As ImageObject, ByVal visible As Boolean, ByVal startEnd As ConnectorEnd, ByVal endEnd As ConnectorEnd, ByVal enabled As Boolean)
		MyBase.New(source, target, visible, startEnd, endEnd, enabled)
	End Sub

	Public ReadOnly Property Source() As ImageObject
		Get
			' Nothing when the from node is not an ImageObject.
			Return TryCast(MyBase.FromNode, ImageObject)
		End Get
	End Property
	Public ReadOnly Property Target() As ImageObject
		Get
			Return TryCast(MyBase.ToNode, ImageObject)
		End Get
	End Property

	Public Overrides Sub DrawLink(ByVal g As Drawing.Graphics, ByVal useDisplay As Boolean)
		' All points are reset on each draw, so a side that no case below matches leaves zeros
		' rather than stale values.
		MyBase._startX = 0
		MyBase._startY = 0
		Me._startLimitX = 0
		Me._startLimitY = 0
		Me._endLimitX = 0
		Me._endLimitY = 0
		MyBase._endX = 0
		MyBase._endY = 0

		'Pen setting
		Dim lineColor As Color = Color.Transparent
		' Selected connectors draw red and others black; the arrowheads use the same colour.
		If Me.Selected Then
			lineColor = Color.Red
		Else
			lineColor = Color.Black
		End If
		Dim linePen As New Pen(lineColor)
		Dim backPen As New Pen(Color.White, 5)

		' Both ends in Nuki style, or a hidden source or target, fades the line to alpha 20 of
		' 255.
		If Me.StartEnd.Style = LineStyle.Nuki Then
			If Me.EndEnd.Style = LineStyle.Nuki Then
				linePen.Color = Color.FromArgb(20, lineColor.R, lineColor.G, lineColor.B)
				backPen.Color = Color.FromArgb(20, Color.White.R, Color.White.G, Color.White.B)
			End If
		End If
		If Not Me.Source.Visible OrElse Not Me.Target.Visible Then
			linePen.Color = Color.FromArgb(20, lineColor.R, lineColor.G, lineColor.B)
			backPen.Color = Color.FromArgb(20, Color.White.R, Color.White.G, Color.White.B)
		End If
		'Edge

		MyBase._startSide = Link.GetSide(MyBase._fromNode, MyBase._toNode)
		MyBase._endSide = Link.GetSide(MyBase._toNode, MyBase._fromNode)

		Select Case Me._mode
			Case LinkMode.StraightLine
			Case Else
				Return
		End Select


		' One coordinate comes from ComputeEdgeOffset and the other from a node member. The limit
		' moves ArrowSize away from the node: Top subtracts it from y, Right adds it to x, Bottom
		' adds it to y, Left subtracts it from x. For example, a Right start at x=100 gives
		' _startLimitX=120.
		Select Case MyBase._startSide
			Case AnchorSide.Top
				MyBase._startX = Me.ComputeEdgeOffset(MyBase._fromNode, MyBase._toNode, AnchorSide.Top)
				MyBase._startY = MyBase._fromNode.Top

				Me._startLimitX = MyBase._startX
				Me._startLimitY = MyBase._startY - Me.ArrowSize
			Case AnchorSide.Right
				MyBase._startX = MyBase._fromNode.Right
				MyBase._startY = Me.ComputeEdgeOffset(MyBase._fromNode, MyBase._toNode, AnchorSide.Right)

				Me._startLimitX = MyBase._startX + Me.ArrowSize
				Me._startLimitY = MyBase._startY
			Case AnchorSide.Bottom
				MyBase._startX = Me.ComputeEdgeOffset(MyBase._fromNode, MyBase._toNode, AnchorSide.Bottom)
				MyBase._startY = MyBase._fromNode.Bottom

				Me._startLimitX = MyBase._startX
				Me._startLimitY = MyBase._startY + Me.ArrowSize
			Case AnchorSide.Left
				MyBase._startX = MyBase._fromNode.Left
				MyBase._startY = Me.ComputeEdgeOffset(MyBase._fromNode, MyBase._toNode, AnchorSide.Left)

				Me._startLimitX = MyBase._startX - Me.ArrowSize
				Me._startLimitY = MyBase._startY
		End Select

		' End anchors mirror the start anchors with the nodes swapped, so ComputeEdgeOffset gets
		' the target first.
		Select Case MyBase._endSide
			Case AnchorSide.Top
				MyBase._endX = Me.ComputeEdgeOffset(MyBase._toNode, MyBase._fromNode, AnchorSide.Top)
				MyBase._endY = MyBase._toNode.Top

				Me._endLimitX = MyBase._endX
				Me._endLimitY = MyBase._endY - Me.ArrowSize
			Case AnchorSide.Right
				MyBase._endX = MyBase._toNode.Right
				MyBase._endY = Me.ComputeEdgeOffset(MyBase._toNode, MyBase._fromNode, AnchorSide.Right)

				Me._endLimitX = MyBase._endX + Me.ArrowSize
				Me._endLimitY = MyBase._endY
			Case AnchorSide.Bottom
				MyBase._endX = Me.ComputeEdgeOffset(MyBase._toNode, MyBase._fromNode, AnchorSide.Bottom)
				MyBase._endY = MyBase._toNode.Bottom

				Me._endLimitX = MyBase._endX
				Me._endLimitY = MyBase._endY + Me.ArrowSize
			Case AnchorSide.Left
				MyBase._endX = MyBase._toNode.Left
				MyBase._endY = Me.ComputeEdgeOffset(MyBase._toNode, MyBase._fromNode, AnchorSide.Left)

				Me._endLimitX = MyBase._endX - Me.ArrowSize
				Me._endLimitY = MyBase._endY
		End Select

		' The wide white line is drawn first, the arrowheads next and the thin coloured line last,
		' so the coloured line lies over the heads.
		g.DrawLine(backPen, MyBase._startX, MyBase._startY, MyBase._endX, MyBase._endY)
		' The first head uses EndEnd with its tip at the end point; the second uses StartEnd with
		' its tip at the start point.
		Me.DrawArrowHead(g, MyBase._startSide, New PointF(MyBase._startX, MyBase._startY), New PointF(MyBase._endX, MyBase._endY), Me.EndEnd, lineColor)
		Me.DrawArrowHead(g, MyBase._startSide, New PointF(MyBase._endX, MyBase._endY), New PointF(MyBase._startX, MyBase._startY), Me.StartEnd, lineColor)
		g.DrawLine(linePen, MyBase._startX, MyBase._startY, MyBase._endX, MyBase._endY)
		linePen.Dispose()
		backPen.Dispose()
	End Sub

	''' <summary>
	''' Splits the line into three parts along its direction: ArrowSize from the start, ArrowSize
	''' from the end, and the middle. For example, from (0,0) to (100,0) the unit vector is (1,0),
	''' so the start part runs 0 to 20, the end part 80 to 100 and the middle 20 to 80.
	''' </summary>
	Public Overrides Function ShapeAt(ByVal pt As PointF) As Boolean
		Dim hit As Boolean = False
		Dim dx As Single = Me._endX - Me._startX
		Dim dy As Single = Me._endY - Me._startY
		' A start equal to the end gives zero length, and the unit values are then NaN.
		Dim length As Single = System.Math.Sqrt((dx * dx + dy * dy))
		Dim unitX As Single = dx / length
		Dim unitY As Single = dy / length

		' These are the inner points, each ArrowSize along the line from its end.
		Dim startX As Single = Me._startX + unitX * Me.ArrowSize
		Dim startY As Single = Me._startY + unitY * Me.ArrowSize
		Dim endX As Single = Me._endX - unitX * Me.ArrowSize
		Dim endY As Single = Me._endY - unitY * Me.ArrowSize

		' Parts are tried start, end, then middle, and the first hit stops the rest.
		If Me.IsOnSegment(pt, New PointF(Me._startX, Me._startY), New PointF(startX, startY), ConnectorArrowKind.Start) _
				OrElse Me.IsOnSegment(pt, New PointF(endX, endY), New PointF(Me._endX, Me._endY), ConnectorArrowKind.Finish) _
				OrElse Me.IsOnSegment(pt, New PointF(startX, startY), New PointF(endX, endY), ConnectorArrowKind.Line) Then
			hit = True
		End If

		Return hit
	End Function

	Private Function IsOnEnd(ByVal pt As PointF, ByVal side As AnchorSide, ByVal isStart As Boolean) As Boolean
		Dim hit As Boolean = False
		Me._hitSegment = ConnectorArrowKind.Neither

		Dim x As Single
		Dim y As Single
		Dim limitX As Single
		Dim limitY As Single
		If isStart Then
			x = Me._startX
			y = Me._startY
			limitX = Me._startLimitX
			limitY = Me._startLimitY
		Else
			x = Me._endX
			y = Me._endY
			limitX = Me._endLimitX
			limitY = Me._endLimitY
		End If
		Select Case side
			Case AnchorSide.Top
				If y > pt.Y AndAlso pt.X < x + Me.ArrowLength AndAlso x - Me.ArrowLength < pt.X AndAlso pt.Y >= limitY Then
					hit = True
				End If
			Case AnchorSide.Right
				If x < pt.X AndAlso pt.Y < y + Me.ArrowLength AndAlso y - Me.ArrowLength < pt.Y AndAlso pt.X <= limitX Then
					hit = True
				End If
			Case AnchorSide.Bottom
				If y < pt.Y AndAlso pt.X < x + Me.ArrowLength AndAlso x - Me.ArrowLength < pt.X AndAlso pt.Y <= limitY Then
					hit = True
				End If
			Case AnchorSide.Left
				If x > pt.X AndAlso pt.Y < y + Me.ArrowLength AndAlso y - Me.ArrowLength < pt.Y AndAlso pt.X >= limitX Then
					hit = True
				End If
		End Select
		If hit Then
			If isStart Then
				Me._hitSegment = ConnectorArrowKind.Start
			Else
				Me._hitSegment = ConnectorArrowKind.Finish
			End If
		End If
		Return hit
	End Function
	Private Function IsOnSegment(ByVal pt As PointF, ByVal p1 As PointF, ByVal p2 As PointF) As Boolean
		'初期化
		Me._hitSegment = ConnectorArrowKind.Neither

		'直線係数
		Dim dx As Single = p2.X - p1.X
		Dim dy As Single = p2.Y - p1.Y

		Dim angle As Single = System.Math.Atan(dy / dx)
		Dim offsetX As Single = Me.ArrowLength * System.Math.Sin(angle)
		Dim offsetY As Single = Me.ArrowLength * System.Math.Cos(angle)

		If dx = 0 Then
			'Y軸に並行
			If pt.X < p1.X - Me.ArrowLength OrElse p1.X + Me.ArrowLength < pt.X Then Return False
		Else
			'Y軸に並行でない場合
			'マージンを含めた四辺に含まれるか
			If Not Link.IsBelowLine(pt, New PointF(p1.X - offsetX, p1.Y + offsetY), New PointF(p2.X - offsetX, p2.Y + offsetY)) Then Return False
			If Link.IsBelowLine(pt, New PointF(p1.X + offsetX, p1.Y - offsetY), New PointF(p2.X + offsetX, p2.Y - offsetY)) Then Return False
		End If

		' Top and Bottom compare only Y, Left and Right only X. This assumes p1 and p2 are ordered
		' for _startSide; for Top, p1.Y must be at least p2.Y.
		Select Case MyBase._startSide
			Case AnchorSide.Top
				If pt.Y < p2.Y OrElse p1.Y < pt.Y Then Return False
			Case AnchorSide.Bottom
				If p2.Y < pt.Y OrElse pt.Y < p1.Y Then Return False
			Case AnchorSide.Left
				If pt.X < p2.X OrElse p1.X < pt.X Then Return False
			Case AnchorSide.Right
				If p2.X < pt.X OrElse pt.X < p1.X Then Return False
		End Select

		Me._hitSegment = ConnectorArrowKind.Line

		Return True
	End Function
	''' <summary>
	''' Tests whether pt lies in a band of half-width ArrowLength around p1 to p2 and within their
	''' span along the axis chosen by _startSide; on success _hitSegment becomes kind.
	''' </summary>
	Private Function IsOnSegment(ByVal pt As PointF, ByVal p1 As PointF, ByVal p2 As PointF, ByVal kind As ConnectorArrowKind) As Boolean
		'初期化
		Me._hitSegment = ConnectorArrowKind.Neither

		'直線係数
		Dim dx As Single = p2.X - p1.X
		Dim dy As Single = p2.Y - p1.Y

		' Adding ArrowLength times (-sin, cos) of the segment's angle shifts the segment sideways
		' at a right angle, giving the two edges of the band.
		Dim angle As Single = System.Math.Atan(dy / dx)
		Dim offsetX As Single = Me.ArrowLength * System.Math.Sin(angle)
		Dim offsetY As Single = Me.ArrowLength * System.Math.Cos(angle)

		' A vertical segment (dx = 0) uses a plain X range instead of the shifted edges.
		If dx = 0 Then
			'Y軸に並行
			If pt.X < p1.X - Me.ArrowLength OrElse p1.X + Me.ArrowLength < pt.X Then Return False
		Else
			'Y軸に並行でない場合
			'マージンを含めた四辺に含まれるか
			If Not Link.IsBelowLine(pt, New PointF(p1.X - offsetX, p1.Y + offsetY), New PointF(p2.X - offsetX, p2.Y + offsetY)) Then Return False
			' The point must pass IsBelowLine against one shifted edge and fail it against the
			' other, which keeps it between the two edges.
			If Link.IsBelowLine(pt, New PointF(p1.X + offsetX, p1.Y - offsetY), New PointF(p2.X + offsetX, p2.Y - offsetY)) Then Return False
		End If

		' The span check uses _startSide, not kind, so all three parts of a connector share the
		' start side's axis and order.
		Select Case MyBase._startSide
			Case AnchorSide.Top
				If pt.Y < p2.Y OrElse p1.Y < pt.Y Then Return False
			Case AnchorSide.Bottom
				If p2.Y < pt.Y OrElse pt.Y < p1.Y Then Return False
			Case AnchorSide.Left
				If pt.X < p2.X OrElse p1.X < pt.X Then Return False
			Case AnchorSide.Right
				If p2.X < pt.X OrElse pt.X < p1.X Then Return False
		End Select

		Me._hitSegment = kind

		Return True
	End Function

	''' <summary>
	''' Only a filled end draws. The head is a triangle with its tip at toPt and its base
	''' ArrowWidth*2 back along the line, ArrowWidth to each side. From (0,0) to (100,0), the
	''' corners are (100-2w, w) and (100-2w, -w), where w is ArrowWidth.
	''' </summary>
	Private Sub DrawArrowHead(ByVal g As Drawing.Graphics, ByVal side As AnchorSide, ByVal fromPt As PointF, ByVal toPt As PointF, ByVal endInfo As ConnectorEnd, ByVal baseColor As Color)
		Dim filled As Boolean = endInfo.IsFilled

		Dim brush As Brush = New SolidBrush(baseColor)
		' A Nuki end, or a hidden source or target, gives a fill with alpha 15 of 255.
		If endInfo.Style = LineStyle.Nuki Then
			brush = New SolidBrush(Color.FromArgb(15, baseColor.R, baseColor.G, baseColor.B))
		End If
		If Not Me.Source.Visible OrElse Not Me.Target.Visible Then
			brush = New SolidBrush(Color.FromArgb(15, baseColor.R, baseColor.G, baseColor.B))
		End If

		If filled Then
			Dim left As PointF = New PointF
			left = New PointF
			Dim right As PointF = New PointF
			Dim dx As Single = toPt.X - fromPt.X
			Dim dy As Single = toPt.Y - fromPt.Y
			Dim length As Single = System.Math.Sqrt(dx * dx + dy * dy)
			Dim unitX As Single = dx / length
			Dim unitY As Single = dy / length
			left.X = toPt.X - unitY * Me.ArrowWidth - unitX * Me.ArrowWidth * 2
			left.Y = toPt.Y + unitX * Me.ArrowWidth - unitY * Me.ArrowWidth * 2

			right.X = toPt.X + unitY * Me.ArrowWidth - unitX * Me.ArrowWidth * 2
			right.Y = toPt.Y - unitX * Me.ArrowWidth - unitY * Me.ArrowWidth * 2

			g.FillPolygon(brush, New PointF() {toPt, left, right})
		End If
	End Sub

	''' <summary>
	''' Writes the source name, the target name, the enabled flag, then each end's filled flag; Load
	''' reads the same fields in the same order.
	''' </summary>
	Public Shared Sub Save(ByVal writer As BinaryWriter, ByVal item As Connector)
		writer.Write(item.Source.Name)
		writer.Write(item.Target.Name)
		writer.Write(item.Enabled)

		ConnectorEnd.SaveTo(writer, item.StartEnd)
		ConnectorEnd.SaveTo(writer, item.EndEnd)
	End Sub
	Public Shared Function Load(ByVal reader As BinaryReader, ByVal objects As SortedList) As Connector
		Dim sourceName As String = reader.ReadString()
		Dim targetName As String = reader.ReadString()
		Dim enabled As Boolean = reader.ReadBoolean()
		Dim startEnd As ConnectorEnd = ConnectorEnd.LoadFrom(reader)
		Dim endEnd As ConnectorEnd = ConnectorEnd.LoadFrom(reader)

		' Ends are looked up by name in objects; a name that is absent or maps to a
		' non-ImageObject gives Nothing for that end.
		Dim source As ImageObject = TryCast(objects.Item(sourceName), ImageObject)
		Dim target As ImageObject = TryCast(objects.Item(targetName), ImageObject)
		' Loaded connectors are always visible, since visibility is not written.
		Return New Connector(source, target, True, startEnd, endEnd, enabled)
	End Function
End Class

''' <summary>
''' One end of a link: whether its arrowhead is filled, its style, and the Link that owns it; the
''' constructors leave Owner as Nothing.
''' </summary>
<ComVisible(True)> _
Public Class ConnectorEnd
	Private _isFilled As Boolean
	Private _owner As Link
	Private _style As LineStyle


	''' <summary>
	''' The single-flag form gives style Used, which is also the style every loaded end gets.
	''' </summary>
	Public Sub New(ByVal filled As Boolean)
		Me.New(filled, LineStyle.Used)
	End Sub
	Public Sub New(ByVal filled As Boolean, ByVal lineStyle As LineStyle)
		Me._isFilled = filled

		Me._style = lineStyle
	End Sub

	Public Property Owner() As Link
		Get
			Return Me._owner
		End Get
		Set(ByVal value As Link)
			Me._owner = value
		End Set
	End Property
	Public Property IsFilled() As Boolean
		Get
			Return Me._isFilled
		End Get
		Set(ByVal value As Boolean)
			Me._isFilled = value
		End Set
	End Property
	Public Property Style() As LineStyle
		Get
			Return Me._style
		End Get
		Set(ByVal value As LineStyle)
			Me._style = value
		End Set
	End Property

	''' <summary>
	''' Only IsFilled is written, so Style and Owner do not survive a save and load.
	''' </summary>
	Public Shared Sub SaveTo(ByVal writer As BinaryWriter, ByVal item As ConnectorEnd)
		writer.Write(item.IsFilled)
	End Sub
	Public Shared Function LoadFrom(ByVal reader As BinaryReader) As ConnectorEnd
		Dim filled As Boolean = reader.ReadBoolean()
		Return New ConnectorEnd(filled)
	End Function
End Class
End Namespace

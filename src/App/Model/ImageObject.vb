' A diagram node that wraps a LabelNode carrying its texts and a ContainerShape holding member
' nodes. It delegates size, bounds, hit testing, painting and ordering to one of the two.
' IsAttached picks the delegate: Members when attached, Data otherwise, and it marks the members
' detached to match. Selection, visibility, highlight and detach flags cascade down
' Members.Children, and centre moves drag unattached members along. Saving runs in two passes:
' WriteData and ReadObject rebuild each node, then WriteLinks and ReadLinks restore group and
' member links by name once all nodes exist.
Imports System.Runtime.InteropServices

Namespace App.Model

<ComVisible(True)> _
Public Class ImageObject
	Implements ConnectorNodeBase, DiagramElement, IComparable

	Private _members As ContainerShape
	Private _data As LabelNode
	Private _isAttached As Boolean
	Private _isDetached As Boolean
	Private _selected As Boolean
	Private _visible As Boolean
	Private _highlighted As Boolean

	Private _group As ContainerShape
	''' <summary>
	''' _target is Members or Data depending on IsAttached. Every delegating member reads it, so
	''' IsAttached must be set before any of them is used.
	''' </summary>
	Private _target As ConnectorNodeBase

	' テキストリンク用
	Private _frame As LabelShape

	' 座標(配置場所)
	Private _x As Single
	Private _y As Single

	Public Property Tag() As DisplayMode
		Get
			Return _tag
		End Get
		Set(ByVal value As DisplayMode)
			_tag = value
		End Set
	End Property
	Private _tag As DisplayMode

	' シンボルに付属する属性 {
	' オリジナル名
	Public Property Name() As String Implements DiagramElement.Caption
		Get
			' Name maps to Caption, Text to Label and Label to DisplayLabel, so the property names
			' differ from the LabelNode names they read.
			Return _data.Caption
		End Get
		Set(ByVal value As String)
			_data.Caption = value
		End Set
	End Property

	' 汎用属性１
	Public Property Text() As String
		Get
			Return _data.Label
		End Get
		Set(ByVal value As String)
			_data.Label = value
		End Set
	End Property

	' 汎用属性２
	Public Property Label() As String
		Get
			Return _data.DisplayLabel
		End Get
		Set(ByVal value As String)
			_data.DisplayLabel = value
		End Set
	End Property

	' 汎用属性３
	Public Property Subtitle() As String
		Get
			Return _data.Subtitle
		End Get
		Set(ByVal value As String)
			_data.Subtitle = value
		End Set
	End Property

	Public Property UseLabel() As Boolean
		Get
			Return _data.UseLabel
		End Get
		Set(ByVal value As Boolean)
			_data.UseLabel = value
		End Set
	End Property
	' } シンボルに付属する属性

	' 範囲選択
	Public Property Selected() As Boolean Implements DiagramElement.Selected
		Get
			Return _selected
		End Get
		Set(ByVal value As Boolean)
			' The setter is recursive: each child's setter cascades to its own children. Frame is
			' Nothing while the constructors run this setter, hence the check.
			_selected = value

			For Each o As ImageObject In Members.Children
				o.Selected = value
			Next

			If Frame IsNot Nothing Then
				Frame.Selected = value
			End If
		End Set
	End Property

	' 移動可否
	Public Property Visible() As Boolean Implements DiagramElement.Enabled
		Get
			Return _visible
		End Get
		Set(ByVal value As Boolean)
			_visible = value

			For Each o As ImageObject In Members.Children
				o.Visible = value
			Next
		End Set
	End Property

	' 線表示
	Public Property Highlighted() As Boolean Implements ConnectorNodeBase.Active
		Get
			Return _highlighted
		End Get
		Set(ByVal value As Boolean)
			_highlighted = value

			For Each o As ImageObject In Members.Children
				o.Highlighted = value
			Next

			If Me.Frame IsNot Nothing Then
				Me.Frame.Active = value
			End If
		End Set
	End Property

	Public ReadOnly Property Region() As System.Drawing.Region Implements ConnectorNodeBase.HitRegion
		Get
			Return _target.HitRegion
		End Get
	End Property

	''' <summary>
	''' Any hit inside the delegate is reported as this node rather than as the inner shape that was
	''' found; a miss returns Nothing.
	''' </summary>
	Public Function HitTarget(ByVal pt As System.Drawing.PointF) As DiagramElement Implements DiagramElement.ShapeAt
		Dim ret As DiagramElement = Nothing

		ret = _target.ShapeAt(pt)
		If ret IsNot Nothing Then
			ret = Me
		End If

		Return ret
	End Function

	Public Property Group() As ContainerShape
		Get
			Return Me._group
		End Get
		Set(ByVal value As ContainerShape)
			Me._group = value
		End Set
	End Property

	' サイズ
	Public Property Width() As Single Implements ConnectorNodeBase.Width
		Get
			' Width and Height read and write whichever shape _target is, so the same call sizes
			' Members when attached and Data otherwise.
			Return _target.Width
		End Get
		Set(ByVal value As Single)
			_target.Width = value
		End Set
	End Property

	Public Property Height() As Single Implements ConnectorNodeBase.Height
		Get
			Return Me._target.Height
		End Get
		Set(ByVal value As Single)
			_target.Height = value
		End Set
	End Property

	' サイズ。実際の画像の範囲
	' Left
	Public ReadOnly Property Left() As Single Implements ConnectorNodeBase.Left
		Get
			' Left and Top come from the stored centre, while Right and Bottom come from _target's
			' own Left and Top. The two pairs describe the same box only when the delegate sits at
			' this centre. Centre X 200 with width 160 gives Left 120.
			Return Me.CenterX - Me.Width / 2
		End Get
	End Property

	' Top
	Public ReadOnly Property Top() As Single Implements ConnectorNodeBase.Top
		Get
			Return Me.CenterY - Me.Height / 2
		End Get
	End Property

	Public ReadOnly Property Baseline() As Single
		Get
			Return Me._target.Bottom
		End Get
	End Property

	' 位置。座標と、一致するとは限らない
	' X座標
	Public Property CenterX() As Single Implements ConnectorNodeBase.CenterX
		Get
			Return Me._x
		End Get
		Set(ByVal value As Single)
			' Only unattached or detached nodes drag their members. The delta is taken before _x
			' changes, and each child and its frame move by it, so moving from 100 to 130 moves a
			' child at 40 to 70. A child's own setter cascades further under the same rule, and
			' this node's own frame is not moved.
			If Me.IsAttached = False OrElse Me.IsDetached Then
				Dim px As Single = value - Me.CenterX
				For Each x As ImageObject In Me.Members.Children
					x.CenterX = x.CenterX + px
					If x._frame IsNot Nothing Then
						x._frame.CenterX = x._frame.CenterX + px
					End If
				Next
			End If
			Me._x = value
		End Set
	End Property

	' Y座標
	Public Property CenterY() As Single Implements ConnectorNodeBase.CenterY
		Get
			Return Me._y
		End Get
		Set(ByVal value As Single)
			If Me.IsAttached = False OrElse Me.IsDetached Then
				Dim py As Single = value - Me.CenterY
				For Each x As ImageObject In Me.Members.Children
					x.CenterY = x.CenterY + py

					If x._frame IsNot Nothing Then
						x._frame.CenterY = x._frame.CenterY + py
					End If
				Next
			End If
			Me._y = value
		End Set
	End Property

	' 実画像の範囲。右端
	Public ReadOnly Property Right() As Single Implements ConnectorNodeBase.Right
		Get
			Return Me._target.Left + Me._target.Width
		End Get
	End Property

	' 実画像の範囲。下端
	Public ReadOnly Property Bottom() As Single Implements ConnectorNodeBase.Bottom
		Get
			Return Me._target.Top + Me._target.Height
		End Get
	End Property

	' 文字座標用
	Public ReadOnly Property OriginX() As Single Implements ConnectorNodeBase.DisplayLeft
		Get
			Return Me._target.DisplayLeft
		End Get
	End Property
	Public ReadOnly Property OriginY() As Single Implements ConnectorNodeBase.DisplayTop
		Get
			Return Me._target.DisplayTop
		End Get
	End Property

	Public ReadOnly Property MidX() As Single
		Get
			Return Me._target.DisplayLeft + Me._target.Width / 2
		End Get
	End Property
	Public ReadOnly Property MidY() As Single
		Get
			Return Me._target.DisplayTop + Me._target.Height / 2
		End Get
	End Property

	Public ReadOnly Property EndX() As Single
		Get
			Return Me._target.DisplayLeft + Me._target.Width
		End Get
	End Property
	Public ReadOnly Property EndY() As Single
		Get
			Return Me._target.DisplayTop + Me._target.Height
		End Get
	End Property

	' オブジェクト系の場所指定変数。座標
	Public ReadOnly Property Bounds() As RectangleF Implements ConnectorNodeBase.Bounds
		Get
			Return Me._target.Bounds
		End Get
	End Property
	' オブジェクト系の場所指定変数。画像
	Public ReadOnly Property ClipBounds() As RectangleF Implements ConnectorNodeBase.DisplayBounds
		Get
			Return Me._target.DisplayBounds
		End Get
	End Property

	Public ReadOnly Property Members() As ContainerShape
		Get
			Return _members
		End Get
	End Property

	' データ
	Public ReadOnly Property Data() As LabelNode
		Get
			Return _data
		End Get
	End Property

	' テキストリンク
	Public ReadOnly Property Frame() As LabelShape
		Get
			Return _frame
		End Get
	End Property

	Public Property IsDetached() As Boolean Implements ConnectorNodeBase.IsHidden
		Get
			Return _isDetached
		End Get
		Set(ByVal value As Boolean)
			' The cascade runs only for attached nodes; an unattached node's members keep the
			' detached state that IsAttached gave them.
			_isDetached = value
			If Me.IsAttached Then
				For Each x As ImageObject In Me.Members.Children
					x.IsDetached = value
				Next
			End If
		End Set
	End Property

	' シンボルか、個別の図形か。
	Public Property IsAttached() As Boolean
		Get
			Return _isAttached
		End Get
		Set(ByVal value As Boolean)
			' Switching modes also rewrites every member's IsDetached: attaching clears it and
			' detaching sets it. Members must already exist, which is why both constructors create
			' _members first.
			_isAttached = value
			If _isAttached Then
				_target = Me.Members
				For Each x As ImageObject In Me.Members.Children
					x.IsDetached = False
				Next
			Else
				_target = Me.Data
				For Each x As ImageObject In Me.Members.Children
					x.IsDetached = True
				Next
			End If
		End Set
	End Property

	Public Sub New(ByVal prop As LabelNode, ByVal x As Single, ByVal y As Single)
		_data = prop
		' The LabelNode and the ContainerShape are linked back to this node, and Members exists
		' before any flag is set; _frame is created last.
		_data.Item = Me
		_members = New ContainerShape()
		_members.OwnerNode = Me
		Me.IsAttached = False
		Me.IsDetached = False
		Me.Selected = False
		Me.Visible = True
		Me.Highlighted = True
		Me.CenterX = x
		Me.CenterY = y

		' テキストリンク用 {
		Me._frame = New LabelShape(Me)
		Me._frame.Enabled = False
		' } テキストリンク用
	End Sub

	''' <summary>
	''' width and height size Members, centerX and centerY are the center, and frameX and frameY
	''' place the text frame.
	''' </summary>
	Public Sub New(ByVal prop As LabelNode, ByVal width As Single, ByVal height As Single, ByVal attached As Boolean, ByVal detached As Boolean, ByVal visible As Boolean, ByVal centerX As Single, ByVal centerY As Single, ByVal frameEnabled As Boolean, ByVal frameX As Single, ByVal frameY As Single)
		_data = prop
		_data.Item = Me
		_members = New ContainerShape()
		_members.OwnerNode = Me
		' The size goes straight to Members whatever the attached flag is, which matches WriteData
		' saving the size of Members.
		_members.Width = width
		_members.Height = height
		Me.IsAttached = attached
		Me.IsDetached = detached
		Me.Selected = False
		Me.Visible = visible
		Me.Highlighted = True
		Me.CenterX = centerX
		Me.CenterY = centerY

		' テキストリンク用 {
		Me._frame = New LabelShape(Me)
		Me._frame.Enabled = frameEnabled
		Me._frame.Selected = False
		Me._frame.Active = True
		Me._frame.CenterX = frameX
		Me._frame.CenterY = frameY
		' } テキストリンク用
	End Sub

	Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
		Return Me._target.CompareTo(obj)
	End Function

	Public Sub Draw(ByVal g As Graphics, ByVal useDisplay As Boolean) Implements DiagramElement.Paint
		Me._target.Paint(g, useDisplay)
	End Sub

	Public Function Contains(ByVal pt As System.Drawing.PointF) As Boolean Implements DiagramElement.HitTest
		Return Me._target.HitTest(pt)
	End Function

	Public Function ProjectX(ByVal diagonal As Direction, ByVal y As Single) As Single Implements ConnectorNodeBase.ProjectX
		Return Me._target.ProjectX(diagonal, y)
	End Function

	Public Function ProjectY(ByVal diagonal As Direction, ByVal x As Single) As Single Implements ConnectorNodeBase.ProjectY
		Return Me._target.ProjectY(diagonal, x)
	End Function

	Public Function Intersects(ByVal targetDraw As ConnectorNodeBase) As Boolean Implements ConnectorNodeBase.Overlaps
		Return Me._target.Overlaps(targetDraw)
	End Function

	''' <summary>
	''' Returns True only when the group changes: the node is removed from the old group's children,
	''' added to the new group's, and Group is updated. Passing Nothing just leaves the old group,
	''' and passing the current group changes nothing and returns False.
	''' </summary>
	Public Function SetGroup(ByVal target As ContainerShape) As Boolean
		Dim add As Boolean = False
		If Me.Group Is target Then
			add = False
		Else
			If Me.Group IsNot Nothing Then
				Me.Group.RemoveChild(Me)
			End If

			If target IsNot Nothing Then
				target.AddChild(Me)
			End If

			Me.Group = target
			add = True
		End If

		Return add
	End Function

	Public Shared Sub WriteData(ByVal s As System.IO.BinaryWriter, ByVal obj As ImageObject)
		' The field order must match ReadObject. The caption written first is not read by
		' ReadObject, which starts at the width, so the caller must consume that string before
		' calling it.
		s.Write(obj._data.Caption)
		s.Write(obj.Members.Width)
		s.Write(obj.Members.Height)
		s.Write(obj._isAttached)
		s.Write(obj._isDetached)
		s.Write(obj._visible)
		s.Write(obj._x)
		s.Write(obj._y)
		s.Write(obj._frame.Enabled)
		s.Write(obj._frame.CenterX)
		s.Write(obj._frame.CenterY)
	End Sub

	Public Shared Sub WriteLinks(ByVal s As System.IO.BinaryWriter, ByVal obj As ImageObject)
		s.Write(obj.Name)
		' An empty string marks a node with no group; otherwise the name of the group's owning
		' node is written, followed by the member count and each member's name.
		Dim frameId As String = ""
		If obj._group IsNot Nothing Then
			frameId = obj._group.OwnerNode.Name
		End If
		s.Write(frameId)
		s.Write(obj._members.Children.Length)
		For Each o As ImageObject In obj._members.Children
			s.Write(o.Name)
		Next
	End Sub

	Public Shared Function ReadObject(ByVal s As System.IO.BinaryReader, ByVal keyName As String, ByVal prop As LabelNode) As ImageObject
		Dim width As Single = s.ReadSingle()
		Dim height As Single = s.ReadSingle()
		Dim attached As Boolean = s.ReadBoolean()
		Dim detached As Boolean = s.ReadBoolean()
		Dim visible As Boolean = s.ReadBoolean()
		Dim centerX As Single = s.ReadSingle()
		Dim centerY As Single = s.ReadSingle()
		Dim frameEnabled As Boolean = s.ReadBoolean()
		Dim frameX As Single = s.ReadSingle()
		Dim frameY As Single = s.ReadSingle()
		Dim obj As New ImageObject(prop, width, height, attached, detached, visible, centerX, centerY, frameEnabled, frameX, frameY)

		Return obj
	End Function

	Public Shared Sub ReadLinks(ByVal s As System.IO.BinaryReader, ByVal list As System.Collections.SortedList)
		Dim objName As String = s.ReadString()
		' Names resolve through the list of nodes already read, so this runs after every
		' ReadObject. An owner name with no matching node leaves Group as Nothing. Group is
		' assigned directly rather than through SetGroup, so the owner's children are rebuilt from
		' the child list in the owner's own record.
		Dim o As ImageObject = TryCast(list(objName), ImageObject)
		Dim ownerName As String = s.ReadString()
		Dim owner As ImageObject = TryCast(list(ownerName), ImageObject)
		o.Group = If(owner Is Nothing, CType(Nothing, ContainerShape), owner.Members)

		Dim childCount As Integer = s.ReadInt32()
		For i As Integer = 0 To childCount - 1
			Dim childName As String = s.ReadString()
			Dim child As ImageObject = TryCast(list(childName), ImageObject)
			o.Members.AddChild(child)
		Next
	End Sub

	Public Function Clone(ByVal prop As LabelNode) As ImageObject
		' Copies size, flags, centre and frame placement onto a new node for the given LabelNode.
		' Group and members are not copied, and the frame comes back unselected and active.
		Dim obj As New ImageObject(prop, Me.Members.Width, Me.Members.Height, Me.IsAttached, Me.IsDetached, Me.Visible, CenterX, CenterY, Me.Frame.Enabled, Me.Frame.CenterX, Me.Frame.CenterY)
		Return obj
	End Function

	' シンボルのオリジナル名
	Public Function GetLabel(ByVal original As Boolean) As String
		' This overload uses Tag as the display mode; the other one takes the mode explicitly.
		Return Me.Data.GetText(original, Tag)
	End Function
	Public Function GetLabel(ByVal original As Boolean, ByVal Axis As DisplayMode) As String
		Return Me.Data.GetText(original, Axis)
	End Function
End Class
End Namespace

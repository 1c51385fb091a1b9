' Defines the diagram's drawable shapes: an abstract hit-testable Shape; a BoundedShape whose
' rectangle comes from a center and a size; a label box tied to a node; a group frame; and an
' abstract link between two nodes. Paint and HitTest first drop hidden shapes, then pass to Draw,
' DrawLink or a Boolean ShapeAt. A bounded shape has model and display coordinates. A selected
' shape's display position is shifted by one offset pair shared by all bounded shapes. Links find
' which side of a node faces the other node and place an anchor on that side along the node's
' diagonals.
Namespace App.Model
''' <summary>
''' A dashed text box that shows its node's label text and is joined to the node by a leader line.
''' It keeps its own center and is resized on every Draw.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class LabelShape
    Inherits BoundedShape

    Public Sub New(ByVal node As ImageObject)
        MyBase.New(0, 0)
        _node = node
        ' Starts 130 units right of the node's center and 130 above it, since screen y grows
        ' downward. Width and height stay 0 until the first Draw measures the text, so a hit test
        ' before then matches only the center point.
        _centerX = node.CenterX + 130
        _centerY = node.CenterY - 130
        Selected = False
        Enabled = True
        Active = True
        ' The leader line is created once, between this label and the node.
        _leaderLine = New ConnectorLine(Me, _node)
    End Sub

    Public Overrides Property Caption() As String
        Get
            ' Shows the node's Name; assignments are ignored.
            Return CurrentNode.Name
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property CenterX() As Single
        Get
            ' The label's center is its own, so moving the node afterwards does not move the
            ' label.
            Return _centerX
        End Get
        Set(ByVal value As Single)
            _centerX = value
        End Set
    End Property

    Public Overrides Property CenterY() As Single
        Get
            Return _centerY
        End Get
        Set(ByVal value As Single)
            _centerY = value
        End Set
    End Property

    Public Overrides Property Active() As Boolean
        Get
            Return _active
        End Get
        Set(ByVal value As Boolean)
            _active = value
        End Set
    End Property

    Public Overrides Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal value As Boolean)
            _selected = value
        End Set
    End Property

    Public Overrides Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
        End Set
    End Property

    Public Overrides ReadOnly Property IsHidden() As Boolean
        Get
            ' Hidden whenever its node is detached, so Paint and HitTest in BoundedShape skip it.
            Return _node.IsDetached
        End Get
    End Property

    Public Property Text() As String
        Get
            ' The text is stored in the node's data, so a change made through the label or through
            ' the node shows up in both.
            Return _node.Data.LabelText
        End Get
        Set(ByVal value As String)
            _node.Data.LabelText = value
        End Set
    End Property

    Public ReadOnly Property CurrentNode() As ImageObject
        Get
            Return _node
        End Get
    End Property

    Public Overrides Sub Draw(ByVal pG As System.Drawing.Graphics, ByVal useDisplay As Boolean)
        ' A disabled label, or one whose node is invisible, draws nothing and is not resized.
        If Enabled <> True Then Exit Sub
        If CurrentNode.Visible <> True Then Exit Sub
        Dim textSize As SizeF = pG.MeasureString(Text, New Font("MS PGothic", FontSize))
        ' Resizes to the measured text plus 2 pixels of padding on each side. Left and Top derive
        ' from the center, so the box grows around its center. Example: text measuring 50 by 12
        ' gives a 54 by 16 box with Left at CenterX - 27.
        Width = textSize.Width + _textPadding * 2
        Height = textSize.Height + _textPadding * 2


        Dim iX As Single = Left
        Dim iY As Single = Top
        ' Display coordinates shift the label by the shared offset while it is selected.
        If useDisplay Then
            iX = DisplayLeft
            iY = DisplayTop
        End If

        ' rect

        Dim pen As New Pen(Color.Black)
        ' Selected labels get a red dashed border and others a dark gray one; the text is always
        ' dark gray.
        If Selected Then
            pen = New Pen(Color.Red, 1)
            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
        Else
            pen = New Pen(Color.DarkGray, 1)
            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
        End If
        pG.DrawRectangle(pen, iX, iY, Width, Height)

        ' string

        pG.DrawString(Text, New Font("MS PGothic", FontSize), Brushes.DarkGray, iX + _textPadding, iY + _textPadding)

        ' The leader line is painted after the box, with the same choice of coordinates.
        _leaderLine.Paint(pG, useDisplay)

    End Sub

    Public Overrides Function HitTest(ByVal pt As System.Drawing.PointF) As Boolean
        ' A disabled label never hits. Otherwise BoundedShape rejects a hidden label and then
        ' applies its inclusive rectangle test in model coordinates.
        If Enabled <> True Then Return False
        Return MyBase.HitTest(pt)
    End Function

    Private _centerX As Single
    Private _centerY As Single
    Private _selected As Boolean
    Private _enabled As Boolean
    Private _active As Boolean
    Private _node As ImageObject
    Private _leaderLine As ConnectorLine

    ''' <summary>
    ''' Shared by all labels: 2 pixels between the border and the text.
    ''' </summary>
    Private Shared _textPadding As Integer = 2

End Class
End Namespace


Namespace App.Model
''' <summary>
''' Root of every diagram element here. ShapeAt turns the subclass's Boolean HitTest into the
''' element itself or Nothing, so the element under a point can be found without knowing its type.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public MustInherit Class Shape
    Implements DiagramElement, System.IComparable

    Public MustOverride Property Caption() As String Implements DiagramElement.Caption
    Public MustOverride Property Selected() As Boolean Implements DiagramElement.Selected
    Public MustOverride Property Enabled() As Boolean Implements DiagramElement.Enabled
    Public MustOverride Sub Paint(ByVal g As System.Drawing.Graphics, ByVal useDisplay As Boolean) Implements DiagramElement.Paint
    Public MustOverride Function HitTest(ByVal pt As System.Drawing.PointF) As Boolean Implements DiagramElement.HitTest
    Public Sub New()
    End Sub

    Public Function ShapeAt(ByVal pt As System.Drawing.PointF) As DiagramElement Implements DiagramElement.ShapeAt
        Dim rs As DiagramElement = Nothing
        If HitTest(pt) Then rs = Me
        Return rs
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Reports every pair of shapes as equal.
        Return 0
    End Function
End Class
End Namespace


Namespace App.Model
''' <summary>
''' Adds rectangle geometry computed from CenterX, CenterY, Width and Height: subclasses decide
''' where the center lives, and all edges follow from it. Colors come from Selected, Active and
''' Enabled, and each pen and brush property builds a new object on every read.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public MustInherit Class BoundedShape
    Inherits Shape
    Implements ConnectorNodeBase, DiagramElement, System.IComparable

    Public MustOverride Property CenterX() As Single Implements ConnectorNodeBase.CenterX
    Public MustOverride Property CenterY() As Single Implements ConnectorNodeBase.CenterY
    Public MustOverride ReadOnly Property IsHidden() As Boolean Implements ConnectorNodeBase.IsHidden
    Public MustOverride Property Active() As Boolean Implements ConnectorNodeBase.Active

    Public Sub New(ByVal width As Integer, ByVal height As Integer)
        _Width = width
        _Height = height
        Dim iColor As Color = Color.FromArgb(200, Color.White)
        ' Semi-transparent white pen, 4 wide with rounded joins, built once and handed out by
        ' DefaultPen.
        _defaultPen = New Pen(New SolidBrush(iColor), 4)
        _defaultPen.LineJoin = Drawing2D.LineJoin.Round
    End Sub

    Protected ReadOnly Property OutlinePen() As Pen
        Get
            ' Selected and active is red; selected only is rosy brown; active only is dark gray
            ' (60, 60, 60); neither is gray. A disabled shape keeps the color at alpha 30.
            Dim iPen As Pen = Nothing
            Dim iCor As Color = Color.Transparent
            If Selected Then
                If Active Then
                    iCor = Color.Red
                Else
                    iCor = Color.RosyBrown
                End If
            Else
                If Active Then
                    iCor = Color.FromArgb(60, 60, 60)
                Else
                    iCor = Color.Gray
                End If
            End If
            If Enabled <> True Then
                iCor = Color.FromArgb(30, iCor.R, iCor.G, iCor.B)
            End If
            iPen = New Pen(iCor)
            iPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
            Return iPen
        End Get
    End Property

    Protected ReadOnly Property DefaultPen() As Pen
        Get
            Return _defaultPen
        End Get
    End Property

    Protected ReadOnly Property FillBrush() As Brush
        Get
            ' Light gray for active shapes and gainsboro otherwise, both at alpha 220, so Selected
            ' makes no difference here. A disabled shape drops to alpha 30.
            Dim iCor As Color = Color.Transparent
            If Selected Then
                If Active Then
                    iCor = Color.FromArgb(220, Color.LightGray)
                Else
                    iCor = Color.FromArgb(220, Color.Gainsboro)
                End If
            Else
                If Active Then
                    iCor = Color.FromArgb(220, Color.LightGray)
                Else
                    iCor = Color.FromArgb(220, Color.Gainsboro)
                End If
            End If
            If Enabled <> True Then
                iCor = Color.FromArgb(30, iCor.R, iCor.G, iCor.B)
            End If
            Return New SolidBrush(iCor)
        End Get
    End Property

    Protected ReadOnly Property TextBrush() As Brush
        Get
            ' Same selection scheme as OutlinePen, but black for an active unselected shape. A
            ' disabled shape gets alpha 50, a little stronger than the outline's 30.
            Dim iCor As Color = Color.Transparent
            If Selected Then
                If Active Then
                    iCor = Color.Red
                Else
                    iCor = Color.RosyBrown
                End If
            Else
                If Active Then
                    iCor = Color.Black
                Else
                    iCor = Color.Gray
                End If
            End If
            If Enabled <> True Then
                iCor = Color.FromArgb(50, iCor.R, iCor.G, iCor.B)
            End If
            Return New SolidBrush(iCor)
        End Get
    End Property

    ''' <summary>
    ''' Shared by every bounded shape of every subclass; only selected shapes are drawn shifted by
    ''' it, as DisplayLeft and DisplayTop show.
    ''' </summary>
    Public Shared Property OffsetX() As Single
        Get
            Return _offsetX
        End Get
        Set(ByVal value As Single)
            _offsetX = value
        End Set
    End Property

    Public Shared Property OffsetY() As Single
        Get
            Return _offsetY
        End Get
        Set(ByVal value As Single)
            _offsetY = value
        End Set
    End Property

    Public Property Width() As Single Implements ConnectorNodeBase.Width
        Get
            Return _Width
        End Get
        Set(ByVal value As Single)
            _Width = value
        End Set
    End Property

    Public Property Height() As Single Implements ConnectorNodeBase.Height
        Get
            Return _Height
        End Get
        Set(ByVal value As Single)
            _Height = value
        End Set
    End Property

    Public ReadOnly Property FontSize() As Single
        Get
            Return _fontSize
        End Get
    End Property

    Public ReadOnly Property Left() As Single Implements ConnectorNodeBase.Left
        Get
            ' Example: Width 40 and CenterX 100 give Left 80 and Right 120.
            Return CenterX - Width / 2
        End Get
    End Property

    Public ReadOnly Property Top() As Single Implements ConnectorNodeBase.Top
        Get
            Return CenterY - Height / 2
        End Get
    End Property

    Public ReadOnly Property Right() As Single Implements ConnectorNodeBase.Right
        Get
            Return Left + Width
        End Get
    End Property

    Public ReadOnly Property Bottom() As Single Implements ConnectorNodeBase.Bottom
        Get
            Return Top + Height
        End Get
    End Property

    Public ReadOnly Property DisplayLeft() As Single Implements ConnectorNodeBase.DisplayLeft
        Get
            ' Selected shapes move by minus the shared offset while their size stays the same.
            ' Example: Left 100 and OffsetX 20 give DisplayLeft 80 when selected and 100
            ' otherwise.
            If Selected Then
                Return Left - OffsetX
            Else
                Return Left
            End If
        End Get
    End Property

    Public ReadOnly Property DisplayTop() As Single Implements ConnectorNodeBase.DisplayTop
        Get
            If Selected Then
                Return Top - OffsetY
            Else
                Return Top
            End If
        End Get
    End Property

    Public ReadOnly Property DisplayCenterX() As Single
        Get
            ' The display center and far edges follow DisplayLeft and DisplayTop, so they shift
            ' with the selection offset too.
            Return DisplayLeft + Width / 2
        End Get
    End Property


    Public ReadOnly Property DisplayCenterY() As Single
        Get
            Return DisplayTop + Height / 2
        End Get
    End Property

    Public ReadOnly Property DisplayRight() As Single
        Get
            Return DisplayLeft + Width
        End Get
    End Property


    Public ReadOnly Property DisplayBottom() As Single
        Get
            Return DisplayTop + Height
        End Get
    End Property

    Public MustOverride Sub Draw(ByVal g As System.Drawing.Graphics, ByVal useDisplay As Boolean)

    Public Overridable ReadOnly Property HitRegion() As Region Implements ConnectorNodeBase.HitRegion
        Get
            Dim gp As Region
            ' The display rectangle grown by 5 pixels on every side. Example: a 40 by 20 shape at
            ' display (80, 40) yields the region at (75, 35) sized 50 by 30.
            Dim Dlt As Integer = 5
            gp = New Region(New RectangleF(DisplayLeft - Dlt, DisplayTop - Dlt, Width + Dlt * 2, Height + Dlt * 2))
            Return gp
        End Get
    End Property

    Public ReadOnly Property Bounds() As RectangleF Implements ConnectorNodeBase.Bounds
        Get
            ' Model coordinates, ignoring the selection offset; DisplayBounds applies it.
            Return New RectangleF(Left, Top, Width, Height)
        End Get
    End Property

    Public ReadOnly Property DisplayBounds() As RectangleF Implements ConnectorNodeBase.DisplayBounds
        Get
            Return New RectangleF(DisplayLeft, DisplayTop, Width, Height)
        End Get
    End Property

    ''' <summary>
    ''' X of the point at height y on a diagonal through the center. Positive is the top-left to
    ''' bottom-right diagonal, Negative the other. Example: Width 40, Height 20, center (100, 50),
    ''' y 60 gives 120 for Positive and 80 for Negative. Height 0 gives infinity or NaN, not an
    ''' exception.
    ''' </summary>
    Public Function ProjectX(ByVal diagonal As Direction, ByVal y As Single) As Single Implements ConnectorNodeBase.ProjectX
        Dim hei As Single = Me.Height
        Dim wid As Single = Me.Width
        Dim slope As Single = wid / hei
        Dim i As Integer = 1
        If diagonal = Direction.Negative Then
            i = -1
        End If
        Return i * slope * y + Me.CenterX - i * slope * Me.CenterY
    End Function

    ''' <summary>
    ''' Y of the point at x on the same diagonals. Example: Width 40, Height 20, center (100,
    ''' 50), x 120 gives 60 for Positive and 40 for Negative.
    ''' </summary>
    Public Function ProjectY(ByVal diagonal As Direction, ByVal x As Single) As Single Implements ConnectorNodeBase.ProjectY
        Dim wid As Single = Me.Width
        Dim hei As Single = Me.Height
        Dim slope As Single = hei / wid
        Dim i As Integer = 1
        If diagonal = Direction.Negative Then
            i = -1
        End If
        Return i * slope * x + Me.CenterY - i * slope * Me.CenterX
    End Function

    Public Overridable Shadows Function ShapeAt(ByVal pt As System.Drawing.PointF) As Boolean
        Dim bEx As Boolean = False
        ' Inclusive test in model coordinates, so a point on any edge counts as inside.
        ' ContainerShape overrides it with a border-and-tab test.
        If Left <= pt.X AndAlso _
            pt.X <= Left + Width AndAlso _
            Top <= pt.Y AndAlso _
            pt.Y <= Top + Height Then
            bEx = True
        End If
        Return bEx
    End Function

    Public Overrides Function HitTest(ByVal pt As System.Drawing.PointF) As Boolean
        ' Inside BoundedShape this call reaches the Boolean ShapeAt, including a subclass
        ' override, not the Shape version that returns an element.
        If IsHidden Then Return False
        Return ShapeAt(pt)
    End Function

    Public Overrides Sub Paint(ByVal pG As System.Drawing.Graphics, ByVal useDisplay As Boolean)
        ' Hidden shapes are never drawn; the Draw methods here do not repeat this check.
        If IsHidden Then Return
        Draw(pG, useDisplay)
    End Sub

    Public Function Overlaps(ByVal other As ConnectorNodeBase) As Boolean Implements ConnectorNodeBase.Overlaps
        Dim bEx As Boolean = False
        ' A shape never overlaps itself. Otherwise the display rectangles must share an area, so
        ' rectangles spanning 0..10 and 10..20, which only touch, do not overlap.
        If Me Is other Then
            bEx = False
        Else
            Dim r0 As RectangleF = New RectangleF(DisplayLeft, DisplayTop, Width, Height)
            Dim r1 As RectangleF = New RectangleF(other.DisplayLeft, other.DisplayTop, other.Width, other.Height)
            bEx = r0.IntersectsWith(r1)
        End If
        Return bEx
    End Function

    Protected Function AdjustColor(ByVal iColor As Color) As Color
        Dim rsl As Color
        ' Alpha is 220 for active shapes and 150 otherwise, dropping to 30 when disabled; the
        ' given RGB is kept.
        If Active Then
            rsl = Color.FromArgb(220, iColor.R, iColor.G, iColor.B)
        Else
            rsl = Color.FromArgb(150, iColor.R, iColor.G, iColor.B)
        End If
        If Enabled <> True Then
            rsl = Color.FromArgb(30, rsl.R, rsl.G, rsl.B)
        End If
        Return rsl
    End Function

#Region "field"
    Private Shared _offsetX As Single
    Private Shared _offsetY As Single
    Private _Width As Single
    Private _Height As Single
    Private _fontSize As Single = 9    ' ここの変化でキャラエリアサイズが変わる
    Private _defaultPen As Pen
    Private _PntSrg As New System.Collections.ArrayList
#End Region

End Class
End Namespace


Namespace App.Model
''' <summary>
''' Frame drawn around a group node's members. It stores only its size and the child list. Position,
''' caption, Active, Enabled, Selected and IsHidden are all read from and written to OwnerNode,
''' which must be set before any of them is used.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class ContainerShape
    Inherits BoundedShape


    Public Sub New()
        ' The default frame is 192 by 160, with a 5-pixel border band for hit testing.
        MyBase.New(192, 160)
        _borderHitWidth = 5
    End Sub

    Public Sub New(ByVal width As Integer, ByVal height As Integer)
        MyBase.New(width, height)
        _borderHitWidth = 5
    End Sub

    Public Property OwnerNode() As ImageObject
        Get
            Return _ownerNode
        End Get
        Set(ByVal value As ImageObject)
            _ownerNode = value
        End Set
    End Property

    Public Overrides Property Caption() As String
        Get
            Return OwnerNode.Name
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property CenterX() As Single
        Get
            ' The center is the owner node's own, so moving the frame moves the node and the other
            ' way round.
            Return OwnerNode.CenterX
        End Get
        Set(ByVal value As Single)
            OwnerNode.CenterX = value
        End Set
    End Property

    Public Overrides Property CenterY() As Single
        Get
            Return OwnerNode.CenterY
        End Get
        Set(ByVal value As Single)
            OwnerNode.CenterY = value
        End Set
    End Property

    Public Overrides Property Active() As Boolean
        Get
            ' Active maps to the node's Highlighted flag, and Enabled maps to its Visible flag.
            Return OwnerNode.Highlighted
        End Get
        Set(ByVal value As Boolean)
            OwnerNode.Highlighted = value
        End Set
    End Property

    Public Overrides Property Enabled() As Boolean
        Get
            Return OwnerNode.Visible
        End Get
        Set(ByVal value As Boolean)
            OwnerNode.Visible = value
        End Set
    End Property

    Public Overrides Property Selected() As Boolean
        Get
            Return OwnerNode.Selected
        End Get
        Set(ByVal value As Boolean)
            OwnerNode.Selected = value
        End Set
    End Property

    Public Overrides ReadOnly Property IsHidden() As Boolean
        Get
            Return OwnerNode.IsDetached
        End Get
    End Property

    Public ReadOnly Property Children() As ImageObject()
        Get
            ' Returns a new array each time, so changing it leaves the stored list untouched.
            Return _children.ToArray(GetType(ImageObject))
        End Get
    End Property

    Public Overrides Sub Draw(ByVal pG As System.Drawing.Graphics, ByVal useDisplay As Boolean)
        Dim iX As Single = Left
        Dim iY As Single = Top
        If useDisplay Then
            iX = DisplayLeft
            iY = DisplayTop
        End If
        ' The header band is 16 + 2 * _headerPadding = 20 pixels tall, and the separator sits on its last
        ' row, y + 19.
        pG.FillRectangle(FillBrush, iX, iY, Width, 16 + _headerPadding * 2)
        pG.DrawLine(OutlinePen, iX, iY + 16 + _headerPadding * 2 - 1, iX + Width, iY + 16 + _headerPadding * 2 - 1)

        ' rectangle

        pG.DrawRectangle(OutlinePen, iX, iY, Width, Height)


        ' string

        Dim iStr As String
        iStr = OwnerNode.GetLabel(False)
        Dim iGrp As New System.Drawing.Drawing2D.GraphicsPath
        ' Style 0 is regular, size 12. The text starts _textIndent pixels right of the icon position to
        ' leave room for the icon drawn below.
        iGrp.AddString(iStr, _
                       New Drawing.FontFamily("MS PGothic"), _
                       0, 12, _
                       New PointF(iX + _headerPadding + _textIndent, iY + _headerPadding), _
                       StringFormat.GenericDefault)
        pG.FillPath(TextBrush, iGrp)


        ' The owner's icon goes at the header's top-left, in the indent left free before the text.
        OwnerNode.Data.DrawIcon(pG, iX + _headerPadding, iY + _headerPadding)

    End Sub

    ''' <summary>
    ''' A frame is hit only on its border band, 5 pixels either side of the outline, or on the
    ''' header tab; the interior does not hit. Example with Left 0, Top 0, 192 by 160: (2, 80) is in
    ''' the band and hits; (100, 80) is interior and misses; (100, 10) is interior but inside the
    ''' tab rectangle (0, 0, 209, 17) and hits.
    ''' </summary>
    Public Overrides Function ShapeAt(ByVal pt As System.Drawing.PointF) As Boolean
        Dim bEx As Boolean = False
        Dim rX0 As RectangleF
        Dim rX1 As RectangleF
        Dim rA0 As RectangleF
        rX0 = New RectangleF(Left - _borderHitWidth, Top - _borderHitWidth, Width + _borderHitWidth * 2, Height + _borderHitWidth * 2)
        rX1 = New RectangleF(Left + _borderHitWidth, Top + _borderHitWidth, Width - _borderHitWidth * 2, Height - _borderHitWidth * 2)
        rA0 = New RectangleF(Left, Top, Width + _tabLength, _tabLength)
        ' AndAlso binds tighter than OrElse, so this reads (outer and not inner) or tab.
        ' Coordinates are first truncated toward zero, and Contains excludes the right and bottom
        ' edges.
        If rX0.Contains(Fix(pt.X), Fix(pt.Y)) AndAlso _
        rX1.Contains(Fix(pt.X), Fix(pt.Y)) = False OrElse _
            rA0.Contains(Fix(pt.X), Fix(pt.Y)) Then
            bEx = True
        End If

        Return bEx
    End Function

    ''' <summary>
    ''' 子要素となるAssy(node)を登録する。
    ''' </summary>
    ''' <param name="node">Assy(node)</param>
    Public Sub AddChild(ByVal node As ImageObject)
        ' A group's own owner node is never added as its child. Duplicates are not checked, and
        ' RemoveChild takes out one occurrence at a time, doing nothing when the node is absent.
        If Me Is node.Members Then Exit Sub
        _children.Add(node)
    End Sub
    Public Sub RemoveChild(ByVal node As ImageObject)
        _children.Remove(node)
    End Sub

    ''' <summary>
    ''' Uses display coordinates and childResult False, so an attached direct child of this group
    ''' counts as not inside.
    ''' </summary>
    Public Function IsInside(ByVal node As ConnectorNodeBase) As Boolean
        Return IsInside(node, False, True)
    End Function

    ''' <summary>
    ''' For an attached node whose group is this one, the result is childResult alone, with no
    ''' geometry. Otherwise node's rectangle must lie wholly within this one, edges included.
    ''' useDisplay picks display coordinates over model ones.
    ''' </summary>
    Public Function IsInside(ByVal node As ConnectorNodeBase, ByVal childResult As Boolean, ByVal useDisplay As Boolean) As Boolean
        Dim bEx As Boolean = False
        Dim gp As ContainerShape = Nothing
        If TypeOf node Is ImageObject Then
            ' Only an attached ImageObject has a group to compare with; any other node goes to the
            ' rectangle test.
            If CType(node, ImageObject).IsAttached Then gp = CType(node, ImageObject).Members
        End If
        If gp Is Me Then
            If childResult Then
                ' 子最大の境界の場合は前も内部だと判定されてしまうため条件外す
                bEx = True
            Else
                bEx = False
            End If
        Else
            Dim gx1, gy1, gx2, gy2 As Single
            If useDisplay Then
                gx1 = DisplayLeft
                gy1 = DisplayTop
                gx2 = node.DisplayLeft
                gy2 = node.DisplayTop
            Else
                gx1 = Left
                gy1 = Top
                gx2 = node.Left
                gy2 = node.Top
            End If

            Dim r0 As RectangleF = New RectangleF(gx1, gy1, Width, Height)
            Dim r1 As RectangleF = New RectangleF(gx2, gy2, node.Width, node.Height)

            ' Contains counts shared edges as inside. Example: the frame (0, 0, 192, 160) contains
            ' (10, 10, 182, 150), which ends exactly at 192 and 160, but not (10, 10, 183, 150).
            bEx = r0.Contains(r1)
        End If

        Return bEx
    End Function

    Public Function IsDescendant(ByVal node As ImageObject) As Boolean
        Dim bEx As Boolean = False
        ' Depth-first search: true for the owner node itself, for a direct child, or for anything
        ' found by asking each child's own frame in turn, stopping at the first match.
        If OwnerNode Is node Then
            bEx = True
        Else
            For Each child As ImageObject In Children
                If node Is child Then
                    bEx = True
                    Exit For
                End If
                If child.Members.IsDescendant(node) Then
                    bEx = True
                    Exit For
                End If
            Next
        End If

        Return bEx
    End Function

    Public Overrides Function ToString() As String
        ' The owner's Name and Text joined by a colon.
        Return OwnerNode.Name & ":" & OwnerNode.Text
    End Function

#Region "private_field"
    Private _borderHitWidth As Single
    Private _ownerNode As ImageObject
    Private _children As New ArrayList
    Private _headerPadding As Single = 2
    Private _tabLength As Single = 17       ' Groupを示す場所の長さ
    Private _textIndent As Integer = 15
#End Region

End Class
End Namespace


Namespace App.Model
''' <summary>
''' Connector between two ConnectorNodeBase shapes with a ConnectorEnd at each end. Subclasses
''' supply the drawing and the point test. This class skips coincident or hidden ends and provides
''' side and anchor geometry.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public MustInherit Class Link
    Inherits Shape


    Public Sub New(ByVal fromNode As ConnectorNodeBase, ByVal toNode As ConnectorNodeBase, ByVal visible As Boolean, ByVal fromEnd As ConnectorEnd, ByVal toEnd As ConnectorEnd)
        ' Links built this way start enabled.
        Me.New(fromNode, toNode, visible, fromEnd, toEnd, True)
    End Sub

    ''' <summary>
    ''' Both ends get this link as Owner, so fromEnd and toEnd must not be Nothing. Arrow length
    ''' is 10 and width 4, and the link starts unselected.
    ''' </summary>
    Public Sub New(ByVal fromNode As ConnectorNodeBase, ByVal toNode As ConnectorNodeBase, ByVal visible As Boolean, ByVal fromEnd As ConnectorEnd, ByVal toEnd As ConnectorEnd, ByVal enabled As Boolean)
        _fromNode = fromNode
        _toNode = toNode
        _arrowLength = 10
        _arrowWidth = 4
        StartEnd = fromEnd
        EndEnd = toEnd
        _selected = False
        _enabled = enabled
        _visible = visible
        _startEnd.Owner = Me
        _endEnd.Owner = Me
    End Sub

    Public Overrides Sub Paint(ByVal pG As System.Drawing.Graphics, ByVal useDisplay As Boolean)
        ' 座標が一緒の場合は見た目的に描く必要なし
        If _fromNode.Left = _toNode.Left AndAlso _
            _fromNode.Top = _toNode.Top Then Exit Sub

        ' A hidden end suppresses the whole link, here for painting and in HitTest for hit
        ' testing.
        If FromNode.IsHidden Then Exit Sub
        If ToNode.IsHidden Then Exit Sub

        DrawLink(pG, useDisplay)
    End Sub

    Public MustOverride Sub DrawLink(ByVal g As System.Drawing.Graphics, ByVal useDisplay As Boolean)

    Public Overrides Function HitTest(ByVal pt As System.Drawing.PointF) As Boolean
        If FromNode.IsHidden Then Return False
        If ToNode.IsHidden Then Return False

        Return ShapeAt(pt)
    End Function

    Public MustOverride Shadows Function ShapeAt(ByVal pt As System.Drawing.PointF) As Boolean

    Public Function Connects(ByVal node As ConnectorNodeBase) As Boolean
        Dim bEx As Boolean = False
        ' True when node is either end, compared by identity.
        If _fromNode Is node Then bEx = True
        If _toNode Is node Then bEx = True
        Return bEx
    End Function

    ''' <summary>
    ''' Gives "from:to" from both captions. Assignments are ignored.
    ''' </summary>
    Public Overrides Property Caption() As String
        Get
            Return JoinNames(_fromNode.Caption, _toNode.Caption)
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Overrides Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal Value As Boolean)
            _selected = Value
        End Set
    End Property

    Public Overrides Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal Value As Boolean)
            _enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Visible is only stored; Paint and HitTest look at the ends' IsHidden rather than at this
    ''' flag.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal Value As Boolean)
            _visible = Value
        End Set
    End Property

    Public Property StartEnd() As ConnectorEnd
        Get
            Return _startEnd
        End Get
        Set(ByVal Value As ConnectorEnd)
            _startEnd = Value
        End Set
    End Property

    Public Property EndEnd() As ConnectorEnd
        Get
            Return _endEnd
        End Get
        Set(ByVal Value As ConnectorEnd)
            _endEnd = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to 10 and 4 by the constructor; outside code can only read them, while subclasses can
    ''' change the protected fields.
    ''' </summary>
    Public ReadOnly Property ArrowLength() As Single
        Get
            Return _arrowLength
        End Get
    End Property

    Public ReadOnly Property ArrowWidth() As Single
        Get
            Return _arrowWidth
        End Get
    End Property

    Public ReadOnly Property FromNode() As ConnectorNodeBase
        Get
            Return _fromNode
        End Get
    End Property

    Public ReadOnly Property ToNode() As ConnectorNodeBase
        Get
            Return _toNode
        End Get
    End Property

    Protected Function ComputeEdgeOffset(ByVal node As ConnectorNodeBase, ByVal other As ConnectorNodeBase, ByVal side As AnchorSide) As Single
        Dim ratio As Single = 0
        ' For callers that do not need the ratio, which is discarded.
        Return ComputeEdgeOffset(node, other, side, ratio)
    End Function

    ' Nodeの境界から直線を伸ばして、ncからnisに向かったものとの境界との座標を求める
    Protected Function ComputeEdgeOffset(ByVal node As ConnectorNodeBase, ByVal other As ConnectorNodeBase, ByVal side As AnchorSide, ByRef ratio As Single) As Single
        'デフォルトは求めず
        Dim rsl As Single
        ' ratio is where other's center falls between node's two diagonals, 0 on one and 1 on the
        ' other, and is then mapped onto the side. Example: node 40 by 20 at (100, 50), other at
        ' (110, 30), Top: the diagonals cross y 30 at x 60 and 140, so ratio = 50 / 80 = 0.625 and
        ' the result is 80 + 40 * 0.625 = 105.
        Dim ver As Single = 0
        Dim hoz As Single = 0
        Select Case side
            Case AnchorSide.Top '上辺
                hoz = node.ProjectX(Direction.Negative, other.CenterY) - node.ProjectX(Direction.Positive, other.CenterY)
                ver = other.CenterX - node.ProjectX(Direction.Positive, other.CenterY)
                ' hoz is 0 when the two diagonals meet at other's coordinate, that is at node's center
                ' line. Then 0 is returned and ratio keeps the caller's value.
                If hoz = 0 Then
                    '　例外処理
                    Return 0
                End If
                ratio = CType(ver, Single) / CType(hoz, Single)
                rsl = node.Left + node.Width * ratio
            Case AnchorSide.Right '右辺
                ' Right side: ratio runs from the Negative diagonal at 0 to the Positive one at 1
                ' along other's x and is mapped onto node's height. Example: node 40 by 20 at
                ' (100, 50), other at (140, 55); the diagonals give y 30 and 70, ratio = 25 / 40 =
                ' 0.625, result 40 + 20 * 0.625 = 52.5.
                hoz = node.ProjectY(Direction.Positive, other.CenterX) - node.ProjectY(Direction.Negative, other.CenterX)
                ver = other.CenterY - node.ProjectY(Direction.Negative, other.CenterX)
                If hoz = 0 Then
                    '　例外処理
                    Return 0
                End If
                ratio = CType(ver, Single) / CType(hoz, Single)
                rsl = node.Top + node.Height * ratio
            Case AnchorSide.Bottom '下辺
                ' Bottom mirrors Top with the diagonals swapped. Example: same node, other at (90,
                ' 70); the diagonals cross y 70 at x 60 and 140, ratio = 30 / 80 = 0.375, result
                ' 80 + 40 * 0.375 = 95.
                hoz = node.ProjectX(Direction.Positive, other.CenterY) - node.ProjectX(Direction.Negative, other.CenterY)
                ver = other.CenterX - node.ProjectX(Direction.Negative, other.CenterY)
                If hoz = 0 Then
                    '　例外処理
                    Return 0
                End If
                ratio = CType(ver, Single) / CType(hoz, Single)
                rsl = node.Left + node.Width * ratio
            Case AnchorSide.Left '左辺
                ' Left mirrors Right. Example: same node, other at (60, 50); the diagonals give y
                ' 70 and 30 at x 60, ratio = (50 - 30) / (70 - 30) = 0.5, result 40 + 20 * 0.5 =
                ' 50.
                hoz = node.ProjectY(Direction.Negative, other.CenterX) - node.ProjectY(Direction.Positive, other.CenterX)
                ver = other.CenterY - node.ProjectY(Direction.Positive, other.CenterX)
                If hoz = 0 Then
                    '　例外処理
                    Return 0
                End If
                ratio = CType(ver, Single) / CType(hoz, Single)
                rsl = node.Top + node.Height * ratio
        End Select

        ' For AnchorSide.None no case runs, so 0 comes back and ratio keeps the value passed in.
        Return rsl
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As Link = TryCast(obj, Link)
        If other Is Nothing Then Return False

        ' Direction is ignored, so a link from A to B equals one from B to A; ends are compared by
        ' identity.
        If FromNode Is other.FromNode AndAlso _
            ToNode Is other.ToNode OrElse _
            FromNode Is other.ToNode AndAlso _
            ToNode Is other.FromNode Then
            Return True
        End If
        Return False
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' The sum of both ends' corners stays the same when the ends are swapped, matching Equals;
        ' it changes whenever an end moves.
        Return CInt(Math.Truncate(FromNode.Left + FromNode.Top + ToNode.Left + ToNode.Top))
    End Function

    ''' <summary>
    ''' lineStartとlineEndを通る直線に対して、pointがどちら側にあるかを判定するメソッドです。
    ''' </summary>
    Public Shared Function IsBelowLine(ByVal point As PointF, ByVal lineStart As PointF, ByVal lineEnd As PointF) As Boolean
        ' Points exactly on the line give False. Example: for the line through (0, 0) and (10,
        ' 10), point (5, 2) lies above it since 2 < 5, so the result is True.
        Dim rsl As Boolean = False

        Dim dx As Single = lineEnd.X - lineStart.X
        Dim dy As Single = lineEnd.Y - lineStart.Y
        If dx = 0.0F Then
            ' lineEndのx座標からlineStartのx座標を引いたらゼロだった場合、lineStart lineEndは縦軸に沿って重なっている
            ' その場合、pointがlineStartよりも左にあればtrue
            If point.X < lineStart.X Then
                ' Example: for the vertical line x = 5, point (3, 9) gives True and (5, 9) gives
                ' False.
                rsl = True
            Else
                rsl = False
            End If

            Return rsl
        End If

        Dim slope As Double = dy / dx
        ' dx dyからなるベクトルに対して
        ' pointがどちら側にあるかで判定する
        ' lineStartを通る傾きslopeの直線を考える
        ' この座標系においてy軸は下向きがプラス（画面の特徴）だから
        ' pointがこの直線より上にあればtrue
        If point.Y < slope * point.X + lineStart.Y - slope * lineStart.X Then
            rsl = True
        End If

        Return rsl
    End Function

    ''' <summary>
    ''' 境界の上下左右どの位置にあるかを返す
    ''' </summary>
    Public Shared Function GetSide(ByVal node As ConnectorNodeBase, ByVal other As ConnectorNodeBase) As AnchorSide
        ' Compares other's center with node's two diagonals at other.CenterX. Above both is Top
        ' and below both is Bottom; between them gives Right or Left. A center exactly on a
        ' diagonal goes to the earlier branch. None remains only when every comparison fails, as
        ' with NaN from a zero width.
        Dim rsl As AnchorSide = AnchorSide.None
        ' 基本的に失敗のデフォルト
        If other.CenterY <= node.ProjectY(Direction.Positive, other.CenterX) _
            AndAlso other.CenterY <= node.ProjectY(Direction.Negative, other.CenterX) Then
            ' Example: node 40 by 20 at (100, 50) and other at (140, 55); the diagonals give y 70
            ' and 30 at x 140, so the first test fails. In the second, 55 <= 70 and 55 >= 30, so
            ' the result is Right.
            rsl = AnchorSide.Top
        ElseIf other.CenterY <= node.ProjectY(Direction.Positive, other.CenterX) _
            AndAlso other.CenterY >= node.ProjectY(Direction.Negative, other.CenterX) Then
            rsl = AnchorSide.Right
        ElseIf other.CenterY >= node.ProjectY(Direction.Positive, other.CenterX) _
            AndAlso other.CenterY >= node.ProjectY(Direction.Negative, other.CenterX) Then
            rsl = AnchorSide.Bottom
        ElseIf other.CenterY >= node.ProjectY(Direction.Positive, other.CenterX) _
            AndAlso other.CenterY <= node.ProjectY(Direction.Negative, other.CenterX) Then
            rsl = AnchorSide.Left
        End If
        Return rsl
    End Function

    Public Shared Function JoinNames(ByVal na As String, ByVal nb As String) As String
        Return na & ":" & nb
    End Function

#Region "private_field"
    Private _selected As Boolean
    Private _enabled As Boolean
    Private _visible As Boolean
    Protected _fromNode As ConnectorNodeBase
    Protected _toNode As ConnectorNodeBase
    Protected _startX As Single
    Protected _startY As Single
    Protected _endX As Single
    Protected _endY As Single
    Protected _arrowLength As Single
    Protected _arrowWidth As Single
    Protected _startSide As AnchorSide
    Protected _endSide As AnchorSide
    Protected _startEnd As ConnectorEnd
    Protected _endEnd As ConnectorEnd
#End Region

End Class
End Namespace

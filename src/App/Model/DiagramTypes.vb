Namespace App.Model
    ''' <summary>
    ''' Anything drawn and hit-tested on the canvas.
    ''' </summary>
    Public Interface DiagramElement
        Property Caption() As String
        Property Selected() As Boolean
        Property Enabled() As Boolean
        Sub Paint(ByVal g As System.Drawing.Graphics, ByVal useDisplay As Boolean)
        Function HitTest(ByVal pt As System.Drawing.PointF) As Boolean
        Function ShapeAt(ByVal pt As System.Drawing.PointF) As DiagramElement
    End Interface

    ''' <summary>
    ''' An element with a rectangle that links can end on.
    ''' </summary>
    Public Interface ConnectorNodeBase
        Inherits DiagramElement, System.IComparable
        Property CenterX() As Single
        Property CenterY() As Single
        Property Width() As Single
        Property Height() As Single
        ReadOnly Property Left() As Single
        ReadOnly Property Top() As Single
        ReadOnly Property Right() As Single
        ReadOnly Property Bottom() As Single
        ReadOnly Property DisplayLeft() As Single
        ReadOnly Property DisplayTop() As Single
        ReadOnly Property Bounds() As System.Drawing.RectangleF
        ReadOnly Property DisplayBounds() As System.Drawing.RectangleF
        ReadOnly Property IsHidden() As Boolean
        Property Active() As Boolean
        ReadOnly Property HitRegion() As System.Drawing.Region
        Function ProjectX(ByVal diagonal As Direction, ByVal y As Single) As Single
        Function ProjectY(ByVal diagonal As Direction, ByVal x As Single) As Single
        Function Overlaps(ByVal other As ConnectorNodeBase) As Boolean
    End Interface

    Public Enum AnchorSide
        None
        Top
        Right
        Bottom
        Left
        TopLeft
        TopRight
        BottomLeft
        BottomRight
    End Enum

    ''' <summary>
    ''' Diagonal through a shape's center: Positive runs top-left to bottom-right.
    ''' </summary>
    Public Enum Direction
        Positive
        Negative
    End Enum

    Public Enum Alignment
        Center
        Bottom
    End Enum

    ''' <summary>
    ''' Node caption: display name 1, display name 2, or both. The other names stand for one of the
    ''' three.
    ''' </summary>
    Public Enum DisplayMode
        Skelton = 0
        Name1 = 0
        Normal = 0
        Abbr = 1
        Name2 = 1
        Both = 2
        Name1And2 = 2
        Auto = 2
        NamePath = 2
        eItemID_Type = 2
    End Enum

    ''' <summary>
    ''' Used is a plain connector end; Nuki is one drawn faded because inner links carry it.
    ''' </summary>
    Public Enum LineStyle
        Used
        Nuki
    End Enum

    Public Enum LinkMode
        StraightLine
    End Enum

    Public Enum ConnectorArrowKind
        Neither
        Start
        StartPoint = Start
        Finish
        EndPoint = Finish
        Line
    End Enum

    Public Enum ZoomDirection
        Add_zoom
        Reduce_zoom
        ZoomOut = Reduce_zoom
    End Enum
End Namespace

Namespace Brilenex.Container
    ''' <summary>
    ''' Kind of a symbol tree entry: a type, an object, or anything else.
    ''' </summary>
    Public Enum ItemKind
        eType_Root
        BuildIn = eType_Root
        Unregistered = eType_Root
        eType_Folder
        User = eType_Folder
        eType_Other
        Other = eType_Other
    End Enum

    Public Enum IconSize
        Small
        eSmallIcon = Small
        eLargeIcon
    End Enum
End Namespace

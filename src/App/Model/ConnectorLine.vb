' Draws a link as a straight dashed line between anchor points on the sides where its two nodes
' face each other, with optional arrowheads, and hit-tests clicks against that line. DrawLink
' picks a side for each end, computes the two anchor points and saves them in _startX, _startY,
' _endX, _endY and _startSide. ShapeAt reads those saved values, so a hit test reflects the most
' recent draw, and a node moved since then is tested at its old place.
Namespace App.Model
    ''' <summary>
    ''' Dashed connector line, drawn from (_startX, _startY) to (_endX, _endY).
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Class ConnectorLine : Inherits Link
        Public Sub New(ByVal f As LabelShape, ByVal t As ImageObject)
            Me.New(f, t, New ConnectorEnd(False), New ConnectorEnd(False))
        End Sub

        Public Sub New(ByVal f As LabelShape, ByVal t As ImageObject, ByVal fc As ConnectorEnd, ByVal tc As ConnectorEnd)
            MyBase.New(f, t, True, fc, tc)
        End Sub

        Public ReadOnly Property StartNode As LabelShape
            Get
                Return TryCast(Me.FromNode, LabelShape)
            End Get
        End Property
        Public ReadOnly Property EndItem As ImageObject
            Get
                Return TryCast(Me.ToNode, ImageObject)
            End Get
        End Property

        Public Overrides Sub DrawLink(ByVal g As System.Drawing.Graphics, ByVal useDisplay As Boolean)
            ' Zeroing first means that a side outside the four handled cases leaves that end at
            ' (0, 0).
            Me._startX = 0.0F
            Me._startY = 0.0F
            Me._endX = 0.0F
            Me._endY = 0.0F
            Dim pen As New System.Drawing.Pen(System.Drawing.Color.DarkGray, 1.0F)
            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
            Dim brush As System.Drawing.Brush = System.Drawing.Brushes.Black
            ' Selected links switch to a solid 1-pixel red pen, which is the default for
            ' Pen(Color); the dashed pen is disposed first.
            If Me.Selected Then
                pen.Dispose()
                pen = New System.Drawing.Pen(System.Drawing.Color.Red)
                brush = System.Drawing.Brushes.Red
            End If
            '上下左右を測定する
            Me._startSide = Link.GetSide(Me._fromNode, Me._toNode)
            Me._endSide = Link.GetSide(Me._toNode, Me._fromNode)

            Select Case Me._startSide
                Case AnchorSide.Top
                    ' On Top or Bottom the Y value sits on the node's edge and ComputeEdgeOffset
                    ' gives X; Left and Right swap these roles.
                    Me._startX = Me.ComputeEdgeOffset(Me._fromNode, Me._toNode, AnchorSide.Top)
                    Me._startY = Me._fromNode.Top

                Case AnchorSide.Right
                    Me._startX = Me._fromNode.Right
                    Me._startY = Me.ComputeEdgeOffset(Me._fromNode, Me._toNode, AnchorSide.Right)

                Case AnchorSide.Bottom
                    Me._startX = Me.ComputeEdgeOffset(Me._fromNode, Me._toNode, AnchorSide.Bottom)
                    Me._startY = Me._fromNode.Bottom

                Case AnchorSide.Left
                    Me._startX = Me._fromNode.Left
                    Me._startY = Me.ComputeEdgeOffset(Me._fromNode, Me._toNode, AnchorSide.Left)
            End Select

            Select Case Me._endSide
                Case AnchorSide.Top
                    Me._endX = Me.ComputeEdgeOffset(Me._toNode, Me._fromNode, AnchorSide.Top)
                    Me._endY = Me._toNode.Top

                Case AnchorSide.Right
                    Me._endX = Me._toNode.Right
                    Me._endY = Me.ComputeEdgeOffset(Me._toNode, Me._fromNode, AnchorSide.Right)

                Case AnchorSide.Bottom
                    Me._endX = Me.ComputeEdgeOffset(Me._toNode, Me._fromNode, AnchorSide.Bottom)
                    Me._endY = Me._toNode.Bottom

                Case AnchorSide.Left
                    Me._endX = Me._toNode.Left
                    Me._endY = Me.ComputeEdgeOffset(Me._toNode, Me._fromNode, AnchorSide.Left)
            End Select

            ' Arrows are pen caps, so each arrowhead follows the line's direction at its end.
            If Me.StartEnd.IsFilled Then pen.StartCap = System.Drawing.Drawing2D.LineCap.ArrowAnchor
            If Me.EndEnd.IsFilled Then pen.EndCap = System.Drawing.Drawing2D.LineCap.ArrowAnchor
            g.DrawLine(pen, Me._startX, Me._startY, Me._endX, Me._endY)
            pen.Dispose()

        End Sub

        Public Overrides Function ShapeAt(ByVal pt As System.Drawing.PointF) As Boolean
            Dim r As Boolean = False

            If Me.IsHitPath(pt, New System.Drawing.PointF(Me._startX, Me._startY), New System.Drawing.PointF(Me._endX, Me._endY)) Then
                Return True
            End If

            Return r
        End Function

        Private Function IsHitPath(ByVal pt As System.Drawing.PointF, ByVal p1 As System.Drawing.PointF, ByVal p2 As System.Drawing.PointF) As Boolean
            'p1-p2をxをY軸対象に移動する
            Dim x1 As Single = p2.X - p1.X
            Dim y1 As Single = p2.Y - p1.Y
            ' When x1 = 0 the division gives an infinity or NaN, but h and w then go unused
            ' because the vertical branch below does not read them.
            Dim r1 As Single = CSng(System.Math.Atan(y1 / x1))
            Dim h As Single = CSng(Me.ArrowLength * System.Math.Sin(r1))
            ' (-h, w) is perpendicular to p1-p2 with length ArrowLength. For p1 = (0, 0), p2 =
            ' (10, 10) and ArrowLength 10, r1 = π/4 and h = w ≈ 7.07.
            Dim w As Single = CSng(Me.ArrowLength * System.Math.Cos(r1))

            '垂直の場合の処理
            If x1 = 0 Then
                ' A vertical segment's band is |pt.X - p1.X| ≤ ArrowLength, which is 40 to 60 for
                ' p1.X = 50 and ArrowLength 10.
                If pt.X < p1.X - Me.ArrowLength Then
                    Return False
                ElseIf p1.X + Me.ArrowLength < pt.X Then
                    Return False
                End If
            Else
                ' The point must be below the line shifted by (-h, w) and not below the one
                ' shifted by (h, -w); these are the parallels at distance ArrowLength on either
                ' side of p1-p2.
                If Not Link.IsBelowLine(pt, New System.Drawing.PointF(p1.X - h, p1.Y + w), New System.Drawing.PointF(p2.X - h, p2.Y + w)) Then Return False

                If Link.IsBelowLine(pt, New System.Drawing.PointF(p1.X + h, p1.Y - w), New System.Drawing.PointF(p2.X + h, p2.Y - w)) Then Return False
            End If


            ' The band is cut to the segment along one axis chosen by the start side; for Top the
            ' accepted range is p2.Y ≤ pt.Y ≤ p1.Y.
            Select Case Me._startSide
                Case AnchorSide.Top
                    If pt.Y < p2.Y Then Return False
                    If p1.Y < pt.Y Then Return False
                Case AnchorSide.Bottom
                    If p2.Y < pt.Y Then Return False
                    If pt.Y < p1.Y Then Return False
                Case AnchorSide.Left
                    If pt.X < p2.X Then Return False
                    If p1.X < pt.X Then Return False
                Case AnchorSide.Right
                    If p2.X < pt.X Then Return False
                    If pt.X < p1.X Then Return False
            End Select

            Return True

        End Function
    End Class

End Namespace

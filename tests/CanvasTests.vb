''' <summary>
''' These tests check where a connector's two ends meet its nodes. One Square is placed at the
''' centre of a fresh view, and four nodes of other types are placed 400 units right, left, above
''' and below it. For each pair, a connector is painted, and points 5 units outside each node's
''' facing border are then hit-tested.
''' </summary>
Public Class CanvasTests
    Private Shared Function Place(ByVal view As View, ByVal type As String, ByVal x As Integer, ByVal y As Integer) As ImageObject
        Return View.CreateNodeByName(view, type, x, y)
    End Function

    ''' <summary>
    ''' Draws the connector, then hits just outside each node's facing border: the start end,
    ''' then the end end.
    ''' </summary>
    Private Shared Sub AssertEndsOnFacingBorders(ByVal a As ImageObject, ByVal b As ImageObject, ByVal dx As Single, ByVal dy As Single)
        Dim link As New Connector(a, b, True, True, True, True)
        ' Painting goes to a throwaway 10x10 bitmap; only the connector's state afterwards is
        ' tested.
        Using bmp As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(bmp)
            link.Paint(g, False)
        End Using
        ' With dx = 1, a's start probe lies 5 units beyond half a's width right of its centre, at
        ' a's own Y.
        Dim startX As Single = a.CenterX + dx * (a.Width / 2 + 5)
        Dim startY As Single = a.CenterY + dy * (a.Height / 2 + 5)
        Assert.True(link.ShapeAt(New PointF(startX, startY)))
        Assert.Equal(ConnectorArrowKind.StartPoint, link.HitSegment)
        ' The end node lies in the (dx, dy) direction, so its facing border is on the opposite
        ' side, hence the minus.
        Dim endX As Single = b.CenterX - dx * (b.Width / 2 + 5)
        Dim endY As Single = b.CenterY - dy * (b.Height / 2 + 5)
        Assert.True(link.ShapeAt(New PointF(endX, endY)))
        Assert.Equal(ConnectorArrowKind.EndPoint, link.HitSegment)
        Assert.False(link.ShapeAt(New PointF(a.CenterX, a.CenterY)))
    End Sub

    <Fact>
    Public Sub ConnectorEndsOnTheBordersThatFaceEachOther()
        ObjectRegistry.ResetCurrent()
        ViewCollection.Reset()
        Dim view As View = ViewCollection.Current.CreateView("v", 2000, 2000)
        Dim center As ImageObject = Place(view, "Square", 1000, 1000)
        AssertEndsOnFacingBorders(center, Place(view, "Circle", 1400, 1000), 1, 0)
        AssertEndsOnFacingBorders(center, Place(view, "Data", 600, 1000), -1, 0)
        AssertEndsOnFacingBorders(center, Place(view, "Table", 1000, 600), 0, -1)
        AssertEndsOnFacingBorders(center, Place(view, "Person", 1000, 1400), 0, 1)
    End Sub
End Class

' Pans the current view with the mouse through one shared instance. MouseDown records the grab
' point, and each MouseMove replaces the pending pixel delta measured from that point and clamps
' it. MouseUp folds the delta into the view's Matrix and hands the matrix to the back-buffer and
' overlay graphics. Until MouseUp, the delta is only visible through PendingDeltaX and
' PendingDeltaY. CenterOn rebuilds the matrix from scratch so that a node sits at mid-canvas.
Imports App.Model

Namespace App.Commands
    Public Class PanTool
        Implements Tool

        Private baseX, baseY As Single
        Private deltaX, deltaY As Single

        Public Shared ReadOnly Property Instance() As PanTool
            Get
                Return PanTool._instance
            End Get
        End Property

        Public ReadOnly Property PendingDeltaX As Single
            Get
                Return deltaX
            End Get
        End Property

        Public ReadOnly Property PendingDeltaY As Single
            Get
                Return deltaY
            End Get
        End Property

        Private Sub New()
        End Sub

        Public Sub CenterOn(ByVal n As ConnectorNodeBase)
            MainForm.Instance.CurrentView.Transform.Reset()

            ' Matrix.Scale followed by Translate prepends the translation, so a point p lands at
            ' zoom*(p+t) pixels. With zoom 2, canvas width 800 and CenterX 500, t is -300 and the
            ' node lands at 2*200 = 400, which is mid-canvas. Fix truncates toward zero.
            Dim translateX As Single = -1 * (n.CenterX - MainForm.Instance.CanvasWidth / MainForm.Instance.CurrentView.Zoom / 2)
            Dim translateY As Single = -1 * (n.CenterY - MainForm.Instance.CanvasHeight / MainForm.Instance.CurrentView.Zoom / 2)

            MainForm.Instance.CurrentView.Transform.Scale(MainForm.Instance.CurrentView.Zoom, MainForm.Instance.CurrentView.Zoom)
            MainForm.Instance.CurrentView.Transform.Translate(Fix(translateX), Fix(translateY))

            MainForm.Instance.BackBufferGraphicsProperty.Transform = MainForm.Instance.CurrentView.Transform
            MainForm.Instance.OverlayGraphicsProperty.Transform = MainForm.Instance.CurrentView.Transform

        End Sub

        Public Sub MouseDown(ByVal x As Integer, ByVal y As Integer) Implements Tool.MouseDown
            baseX = x
            baseY = y
            deltaX = 0
            deltaY = 0
        End Sub

        Public Sub MouseMove(ByVal x As Integer, ByVal y As Integer) Implements Tool.MouseMove
            ' Measured from the MouseDown point rather than the last move, so each call replaces
            ' the delta instead of adding to it.
            Dim scrollX As Single = x - baseX
            Dim scrollY As Single = y - baseY

            Dim halfWidth As Single = MainForm.Instance.CanvasHalfWidth
            Dim halfHeight As Single = MainForm.Instance.CanvasHalfHeight
            Dim offsetX As Single = MainForm.Instance.CurrentView.Transform.OffsetX
            Dim offsetY As Single = MainForm.Instance.CurrentView.Transform.OffsetY
            Dim scaledWidth As Single = MainForm.Instance.ToPixels(MainForm.Instance.CurrentView.Width)
            Dim scaledHeight As Single = MainForm.Instance.ToPixels(MainForm.Instance.CurrentView.Height)

            ' OffsetX is the matrix's pixel offset and does not change during the drag. The view
            ' may move until its left edge or its right edge reaches mid-canvas. For example, with
            ' halfWidth 400, offset 350 and scroll 100, scrollX is cut to 50.
            If halfWidth < offsetX + scrollX Then
                scrollX = halfWidth - offsetX
            ElseIf scaledWidth - halfWidth < -1 * offsetX - scrollX Then
                scrollX = -1 * (scaledWidth - halfWidth + offsetX)
            End If

            If halfHeight < offsetY + scrollY Then
                scrollY = halfHeight - offsetY
            ElseIf scaledHeight - halfHeight < -1 * offsetY - scrollY Then
                scrollY = -1 * (scaledHeight - halfHeight + offsetY)
            End If

            Dim w As Single = MainForm.Instance.CanvasWidth
            Dim h As Single = MainForm.Instance.CanvasHeight

            ' Content narrower than the canvas is not panned on that axis; the same holds for
            ' height below.
            If scaledWidth < w Then
                deltaX = 0
            Else
                deltaX = scrollX
            End If

            If scaledHeight < h Then
                deltaY = 0
            Else
                deltaY = scrollY
            End If

        End Sub

        Public Sub MouseUp() Implements Tool.MouseUp
            ' A press and release without movement leaves the transform untouched.
            If deltaX = 0 AndAlso deltaY = 0 Then
                Return
            End If
            ' Pixels are divided by the zoom because the translation is prepended before the
            ' scale.
            MainForm.Instance.CurrentView.Transform.Translate(deltaX / MainForm.Instance.CurrentView.Zoom, deltaY / MainForm.Instance.CurrentView.Zoom)
            MainForm.Instance.BackBufferGraphicsProperty.Transform = MainForm.Instance.CurrentView.Transform
            MainForm.Instance.OverlayGraphicsProperty.Transform = MainForm.Instance.CurrentView.Transform

            deltaX = 0
            deltaY = 0
        End Sub

        Public Sub Draw(ByVal g As Graphics) Implements Tool.Draw
            ResizeTool.Instance.DrawGrid(g)
            g.DrawImage(MainForm.Instance.BackBufferProperty, 0.0F, 0.0F, MainForm.Instance.ViewBounds, GraphicsUnit.Pixel)
        End Sub

        Private Shared _instance As New PanTool()

    End Class
End Namespace

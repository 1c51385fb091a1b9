' Drags the selected diagram items through one shared instance. MouseDown records the grab point,
' gathers the visible ports and their links, and starts a new MoveCommand. Each MouseMove snaps
' the would-be center to the grid, stores the displacement in the shared BoundedShape offsets,
' updates highlighting and rebuilds the region that SelectionRegion exposes. MouseUp, when the
' placement is valid, records one move per selected image or label and hands the command to
' UndoManager. The first Draw after MouseDown paints into the back buffer, and later ones paint
' onto the overlay.
Imports App.Model

Namespace App.Commands
    Public Class SelectionTool
        Implements Tool

        Private baseX, baseY As Integer
        ''' <summary>
        ''' From MouseDown until MouseMove, deltaX holds the selected element's center minus the
        ''' grab point, so the element keeps its distance from the cursor.
        ''' </summary>
        Private deltaX, deltaY As Single
        ''' <summary>
        ''' True from MouseDown until the first Draw, which then paints into the back buffer instead
        ''' of the overlay.
        ''' </summary>
        Private firstMove As Boolean
        Private moveCommand As MoveCommand

        Public Shared ReadOnly Property Instance() As SelectionTool
            Get
                Return SelectionTool._instance
            End Get
        End Property

        Public ReadOnly Property SelectionRegion As System.Drawing.Region
            Get
                Return Instance.viewRegion
            End Get
        End Property

        Private restoreRegion As New System.Drawing.Region()
        Private viewRegionPre As New System.Drawing.Region()
        Private viewRegion As New System.Drawing.Region()

        Private Sub New()
        End Sub

        'ドラッグ開始
        Public Sub MouseDown(ByVal x As Integer, ByVal y As Integer) Implements Tool.MouseDown
            Dim v As Point = MainForm.Instance.CoordinateChangeFromFormToSpace(x, y)

            baseX = v.X
            baseY = v.Y
            deltaX = MainForm.Instance.SelectedElement.CenterX - baseX
            deltaY = MainForm.Instance.SelectedElement.CenterY - baseY
            BoundedShape.OffsetX = 0.0F
            BoundedShape.OffsetY = 0.0F

            ' Fills the hit lists that the first Draw paints.
            CollectVisibleItems()
            firstMove = True
            moveCommand = New MoveCommand()
        End Sub

        'ドラッグ中
        Public Sub MouseMove(ByVal x As Integer, ByVal y As Integer) Implements Tool.MouseMove
            Dim v As PointF = MainForm.Instance.CoordinateChangeFromFormToSpace(x, y)

            Dim dotX As Single = v.X + deltaX
            Dim dotY As Single = v.Y + deltaY
            ' Example: center 100 and grab 90 give deltaX 10. A cursor at 133 gives dotX 143, and
            ' if SnapToGrid returns 140, scrollX is 50 and OffsetX becomes -50+10 = -40, the
            ' original center minus the snapped one.
            Dim raw As Point = MainForm.Instance.SnapToGrid(dotX, dotY)

            Dim scrollX As Single = raw.X - baseX
            Dim scrollY As Single = raw.Y - baseY

            MainForm.Instance.SetItemsHighlight(IsValidPlacement())

            BoundedShape.OffsetX = -1 * scrollX + deltaX
            BoundedShape.OffsetY = -1 * scrollY + deltaY

            'リストア
            restoreRegion.MakeEmpty()
            viewRegion.MakeEmpty()
            ' Only items whose Selected flag is set contribute, even though they come from
            ' SelectedItems.
            For Each n As ConnectorNodeBase In MainForm.Instance.CurrentView.SelectedItems
                If CType(n, DiagramElement).Selected Then
                    restoreRegion.Union(n.HitRegion)
                End If
            Next

            ' Union with the previous move's region covers both where the items were and where
            ' they are now. The old copy is disposed before a clone replaces it.
            viewRegion.Union(restoreRegion)
            viewRegion.Union(viewRegionPre)
            viewRegionPre.Dispose()
            ' viewRegionPre is not reset on MouseDown, so the first move of a drag also covers the
            ' last region of the previous drag.
            viewRegionPre = restoreRegion.Clone()

            viewRegion.Transform(MainForm.Instance.CurrentView.Transform)
        End Sub

        'ドラッグ終了
        Public Sub MouseUp() Implements Tool.MouseUp
            ' A drag that never moved, or snapped back to its start, records nothing and keeps the
            ' highlighting set by the last MouseMove.
            If BoundedShape.OffsetX = 0 AndAlso BoundedShape.OffsetY = 0 Then Return

            ' An invalid placement records no move; either way, highlighting is restored and the
            ' offsets are zeroed below.
            If IsValidPlacement() Then
                For Each n As ConnectorNodeBase In MainForm.Instance.CurrentView.SelectedItems
                    If TypeOf (n) Is ImageObject Then
                        ' Images are recorded by their own name and labels by the name of their
                        ' CurrentNode, with isLabel telling them apart; other selected types get
                        ' no move.
                        moveCommand.AddMove(TryCast(n, ImageObject).Name, False, BoundedShape.OffsetX, BoundedShape.OffsetY)
                    ElseIf TypeOf (n) Is LabelShape Then
                        moveCommand.AddMove(TryCast(n, LabelShape).CurrentNode.Name, True, BoundedShape.OffsetX, BoundedShape.OffsetY)
                    End If
                Next
                moveCommand.Apply()

                ' While IsExpandEditing is set, this move joins PendingCommands and runs as one undo unit
                ' with it. The flag is cleared, so only one move joins.
                If ExpandConfirmDialog.IsExpandEditing Then
                    ExpandConfirmDialog.IsExpandEditing = False
                    ExpandConfirmDialog.PendingCommands.Push(moveCommand)
                    UndoManager.Execute(ExpandConfirmDialog.PendingCommands)
                    MainForm.Instance.SetStatusText("")
                Else
                    UndoManager.Execute(moveCommand)
                End If
            End If

            MainForm.Instance.SetItemsHighlight(True)

            BoundedShape.OffsetX = 0
            BoundedShape.OffsetY = 0

        End Sub

        Public Sub Draw(ByVal g As Graphics) Implements Tool.Draw
            ResizeTool.Instance.DrawGrid(g)
            If firstMove Then
                ' Reverse iteration paints the first list entry last, so it ends up on top. These
                ' items are painted with False, straight into the back buffer.
                For i As Integer = MainForm.Instance.HitConnectors.Count - 1 To 0 Step -1
                    CType(MainForm.Instance.HitConnectors(i), Link).Paint(MainForm.Instance.BackBufferGraphicsProperty, False)
                Next

                For i As Integer = MainForm.Instance.HitNodes.Count - 1 To 0 Step -1
                    CType(MainForm.Instance.HitNodes(i), DiagramElement).Paint(MainForm.Instance.BackBufferGraphicsProperty, False)
                Next

                g.DrawImage(MainForm.Instance.BackBufferProperty, 0.0F, 0.0F, MainForm.Instance.ViewBounds, GraphicsUnit.Pixel)
                firstMove = False
            Else
                ' Later calls leave the back buffer as it is, redraw every link and selected item
                ' with True onto a cleared overlay, and draw the overlay over the back buffer.
                MainForm.Instance.OverlayGraphicsProperty.Clear(Color.Transparent)
                For i As Integer = MainForm.Instance.CurrentView.Links.Count - 1 To 0 Step -1
                    CType(MainForm.Instance.CurrentView.Links(i), Link).Paint(MainForm.Instance.OverlayGraphicsProperty, True)
                Next

                Dim selected As ArrayList = MainForm.Instance.CurrentView.SelectedItems
                For i As Integer = selected.Count - 1 To 0 Step -1
                    CType(selected(i), DiagramElement).Paint(MainForm.Instance.OverlayGraphicsProperty, True)
                Next

                g.DrawImage(MainForm.Instance.BackBufferProperty, 0.0F, 0.0F, MainForm.Instance.ViewBounds, GraphicsUnit.Pixel)
                g.DrawImage(MainForm.Instance.OverlayBufferProperty, 0, 0, New Rectangle(0, 0, MainForm.Instance.CanvasWidth, MainForm.Instance.CanvasHeight), GraphicsUnit.Pixel)
            End If
        End Sub

        ''' <summary>
        ''' Returns False at the first selected item that fails, and True when nothing is selected.
        ''' Images inside a selected group are skipped. An attached image fails when its Members
        ''' overlap the Members of another unselected, non-detached attached image and those Members
        ''' are not inside its own, or when its Members overlap the Data of such an image that is
        ''' not attached. An unattached image fails when it overlaps the Members of any other
        ''' attached, non-detached image, selected or not, unless IsInside holds.
        ''' </summary>
        Private Function IsValidPlacement() As Boolean
            Dim valid As Boolean = True
            For Each n As ConnectorNodeBase In MainForm.Instance.CurrentView.SelectedItems
                If TypeOf (n) Is ImageObject Then
                    Dim item As ImageObject = TryCast(n, ImageObject)

                    If item.Group IsNot Nothing AndAlso CType(item.Group, App.Model.Shape).Selected Then
                        Continue For
                    End If

                    If item.IsAttached Then
                        Dim members As ContainerShape = item.Members
                        If Not valid Then
                            Exit For
                        End If
                        For Each other As ImageObject In MainForm.Instance.CurrentView.Nodes.Values
                            If Not other.IsDetached AndAlso Not other.Selected Then
                                Dim otherMembers As ContainerShape
                                If other.IsAttached Then
                                    otherMembers = other.Members
                                    If Not members.Overlaps(otherMembers) OrElse otherMembers.IsInside(members) Then
                                        Continue For
                                    End If
                                    valid = False
                                    Exit For
                                End If
                                Dim otherData As LabelNode = other.Data
                                If members.Overlaps(otherData) Then
                                    valid = False
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        For Each other As ImageObject In MainForm.Instance.CurrentView.Nodes.Values
                            If item IsNot other AndAlso other.IsAttached AndAlso Not other.IsDetached Then
                                Dim otherMembers As ContainerShape = other.Members
                                If otherMembers.Overlaps(item) AndAlso Not otherMembers.IsInside(item) Then
                                    valid = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' Every checked image must also fit within the view bounds; Continue For here
                    ' moves on to the next selected item.
                    If MainForm.Instance.CurrentView.Bounds.Contains(item.ClipBounds) Then
                        Continue For
                    End If
                    valid = False
                    Exit For
                End If

                If TypeOf (n) Is LabelShape Then
                    Dim labelItem As LabelShape = CType(n, LabelShape)
                    ' Disabled labels are never rejected.
                    If labelItem.Enabled Then
                        If Not MainForm.Instance.CurrentView.Bounds.Contains(labelItem.DisplayBounds) Then
                            valid = False
                            Exit For
                        End If
                    End If
                End If
            Next

            Return valid
        End Function

        ''' <summary>
        ''' Runs on MouseDown before each drag. HitNodes gets the ports that are neither hidden nor
        ''' disabled, and HitConnectors gets each merged link that connects at least one of them,
        ''' added only once because of Exit For.
        ''' </summary>
        Public Sub CollectVisibleItems()
            Dim host As MainForm = MainForm.Instance
            host.ClearHitLists()

            For Each n As ConnectorNodeBase In host.CurrentView.Ports
                If Not n.IsHidden AndAlso CType(n, DiagramElement).Enabled Then
                    host.HitNodes.Add(n)
                End If
            Next

            For Each connector As Link In host.CurrentView.MergedLinks
                For Each n As ConnectorNodeBase In host.HitNodes
                    If connector.Connects(n) Then
                        host.HitConnectors.Add(connector)
                        Exit For
                    End If
                Next
            Next
        End Sub

        Private Shared _instance As New SelectionTool()

    End Class
End Namespace

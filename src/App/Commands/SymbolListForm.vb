' Shows the object registry's tree in a single tool window that is hidden instead of closed.
' Object nodes can be dragged out as ID strings, and they can be deleted when no view uses them.
' Dragging the painted caption strip moves the window. Load and Resize share the same layout
' formulas, and the mouse handlers share the _dragging, _closePressed and bDoubleClick flags.
Imports System.ComponentModel
Imports Brilenex.Container

Namespace App.Commands
Public Class SymbolListForm

    ' シンボルテンプレート群を表示するフォーム
    Public Shared ReadOnly Property Instance() As SymbolListForm
        Get
            Return _instance
        End Get
    End Property

    Private Const CloseButtonSize As Integer = 11
    Private Const CaptionMargin As Integer = 2

    Private Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only IDs of the form type.number count as folders, so only object nodes such as
    ''' Document.00001 start a drag. Type nodes are tagged with a bare type name and are Root, and
    ''' the top node tagged "root" is Other.
    ''' </summary>
    Private Sub tvSymbols_ItemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs)
        Dim node As TreeNode
        node = CType(e.Item, TreeNode)

        Select Case ObjectRegistry.GetObjectCategory(node.Tag.ToString())
            Case ItemKind.eType_Root
                ' Do nothing
                Return

            Case ItemKind.eType_Folder
                Exit Select
            Case ItemKind.eType_Other
                ' Do nothing
                Return
            Case Else
                ' GetObjectCategory returns only the three kinds above, so reaching this branch is
                ' flagged in debug builds and otherwise ignored.
                Debug.Assert(False)
                Return
        End Select

        DoDragDrop(node.Tag.ToString(), DragDropEffects.Copy)
    End Sub
    Private Sub SymbolList_Load(ByVal sender As Object, ByVal e As EventArgs)
        Me.tvSymbols.ItemHeight = 18
        Me.tvSymbols.ImageList = ObjectRegistry.BuildImageList(IconSize.eSmallIcon)
        ' The image list holds one image per symbol type, so this icon lands at index
        ' ObjectTypes.Count, which is the index the registry gives its root node.
        Me.tvSymbols.ImageList.Images.Add(ControllerIcons.AppIcon16)

        RefreshSymbols()

        ' 閉じるボタン
        Me.button1.Width = CloseButtonSize
        Me.button1.Height = CloseButtonSize
        ' Pins the button to the top-right corner. With a panel 200 wide it sits at x 187, y 2,
        ' leaving 2 pixels before the right edge.
        Me.button1.Location = New Point(Me.panel1.Width - 2 - CloseButtonSize, CaptionMargin)

        ' The tree fills the panel below the caption, so a 300-pixel panel gives a 283-pixel tree.
        Me.tvSymbols.Height = Me.panel1.Height - CloseButtonSize - 4 - CaptionMargin
    End Sub
    Private Sub panel1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        ' The caption strip ends 3 pixels above the tree's top, so it follows the layout set in
        ' Load and Resize.
        e.Graphics.FillRectangle(SystemBrushes.ActiveCaption, 1, 1, Me.tvSymbols.Width - 2, Me.tvSymbols.Location.Y - 3)
        e.Graphics.DrawString("オブジェクトリスト", Me.Font, Brushes.White, Me.panel1.Location.X + 2, Me.panel1.Location.Y + 2, StringFormat.GenericDefault)
    End Sub
    Private Sub button1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If _closePressed Then
            ControlPaint.DrawCaptionButton(e.Graphics, 0, 0, CloseButtonSize, CloseButtonSize, CaptionButton.Close, ButtonState.Pushed)
        Else
            ControlPaint.DrawCaptionButton(e.Graphics, 0, 0, CloseButtonSize, CloseButtonSize, CaptionButton.Close, ButtonState.Normal)
        End If
    End Sub
    ''' <summary>
    ''' The registry's own root node object is shown, so objects it adds later appear without
    ''' another refresh. When the registry's Current is replaced, the old root stays until this
    ''' runs. Clearing first matters because a tree node can belong to only one tree.
    ''' </summary>
    Public Sub RefreshSymbols()
        Me.tvSymbols.Nodes.Clear()
        tvSymbols.Nodes.Add(ObjectRegistry.Current.RootNode)
    End Sub
    Private Sub SymbolList_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        ' Closing only hides the form, so the shared instance stays usable. Owner closing, a
        ' Windows shutdown and Application.Exit really close it.
        If e.CloseReason <> CloseReason.FormOwnerClosing AndAlso e.CloseReason <> CloseReason.WindowsShutDown AndAlso e.CloseReason <> CloseReason.ApplicationExitCall Then
            e.Cancel = True
            Visible = False
            ' フォーカスを設定しないと、キャラットが残る
            MainForm.Instance.Activate()
        End If
    End Sub
    Private Sub panel1_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        ' イベント配送先となりフォーカスを当てる
        Me.Focus()
        panel1.Select()
    End Sub
    Private Sub tvSymbols_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        ' イベント配送先となりフォーカスを当てる
        Me.Focus()
        panel1.Select()
    End Sub

    ' リストの移動　開始
#Region "リストの移動"
    ''' <summary>
    ''' Press position in panel coordinates, used as the reference for each move while dragging.
    ''' </summary>
    Private MouseDownPoint As Point
    Private _dragging As Boolean
    Private _closePressed As Boolean
    Private Sub panel1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        _dragging = False
    End Sub
    Private Sub panel1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            _dragging = True
            MouseDownPoint = New Point(e.X, e.Y)
        End If
    End Sub
    Private Sub panel1_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            If Not _dragging Then
                Return
            End If

            ' The panel moves with the form, so the offset from the press point is the step to
            ' move. A press at x 10 with the cursor now at x 14 moves the form 4 to the right,
            ' which puts the press point back under the cursor.
            Me.Left += e.X - MouseDownPoint.X
            Me.Top += e.Y - MouseDownPoint.Y
        End If
    End Sub
#End Region
    ' リストの移動　終了
    Private Sub button1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        _closePressed = False
    End Sub
    Private Sub button1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        _closePressed = True
    End Sub
    Private Sub button1_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Goes through SymbolList_FormClosing, which only hides the form for this close.
        Me.Close()
    End Sub
    Private Sub SymbolList_Activated(ByVal sender As Object, ByVal e As EventArgs)
        ' Each activation starts with no selection in the tree, unless a press on the tree brought
        ' it, since Mono's tree then already holds the pressed node for a drag.
        If Control.MouseButtons = MouseButtons.None Then Me.tvSymbols.SelectedNode = Nothing
    End Sub
    ''' <summary>
    ''' The context menu opens only when a node is selected. The command is applied here and then
    ''' handed to the undo manager.
    ''' </summary>
    Private Sub tsmiDelete_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim objectId As String
        objectId = tvSymbols.SelectedNode.Tag.ToString()

        Dim cmd As SymbolCommands = New SymbolCommands
        cmd.AddObjectRemoval(objectId)
        cmd.Apply()
        UndoManager.Execute(cmd)
    End Sub

    ''' <summary>
    ''' Any mouse button selects the node under the cursor, so the context menu acts on the clicked
    ''' node. A click on empty space keeps the old selection.
    ''' </summary>
    Private Sub tvSymbols_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim Pt As Point = New Point(e.X, e.Y)
        Dim node As TreeNode = tvSymbols.GetNodeAt(Pt)
        If node IsNot Nothing Then
            tvSymbols.SelectedNode = node
        End If
    End Sub

    ' 対象物の存在確認用
    Private Sub cmsTreeView_Opening(ByVal sender As Object, ByVal e As CancelEventArgs)
        If tvSymbols.SelectedNode Is Nothing Then
            e.Cancel = True
            Return
        End If

        ' Delete is disabled while any view still shows the object, which is the same case in
        ' which ObjectRegistry.RemoveObject throws.
        Me.tsmiDelete.Enabled = True
        Dim objectId As String = tvSymbols.SelectedNode.Tag.ToString()
        If ViewCollection.Current.CountViewsContaining(objectId) <> 0 Then
            Me.tsmiDelete.Enabled = False
        End If

        ' Only single objects (the folder kind) offer Delete; type nodes and the root hide it.
        If ObjectRegistry.GetObjectCategory(objectId) = ItemKind.eType_Folder Then
            Me.tsmiDelete.Visible = True
        Else
            Me.tsmiDelete.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Set on a left double-click press and consumed by the next expand or collapse, so a
    ''' double-click does not toggle the node.
    ''' </summary>
    Private bDoubleClick As Boolean
    Private Sub tvSymbols_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs)
        If bDoubleClick Then
            e.Cancel = True
            bDoubleClick = False
        End If
    End Sub
    Private Sub tvSymbols_BeforeCollapse(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs)
        If bDoubleClick Then
            e.Cancel = True
            bDoubleClick = False
        End If
    End Sub
    Private Sub tvSymbols_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left AndAlso e.Clicks = 2 Then
            bDoubleClick = True
        Else
            bDoubleClick = False
        End If
    End Sub

    ''' <summary>
    ''' Repeats the layout formulas from SymbolList_Load; the two must stay in step.
    ''' </summary>
    Private Sub SymbolList_Resize(ByVal sender As Object, ByVal e As EventArgs)
        Me.button1.Location = New Point(Me.panel1.Width - 2 - CloseButtonSize, CaptionMargin)
        Me.tvSymbols.Height = Me.panel1.Height - CloseButtonSize - 4 - CaptionMargin
        Me.Invalidate()
    End Sub
    Public Sub SetTreeEnabled(ByVal enabled As Boolean)
        Me.tvSymbols.Enabled = enabled
    End Sub

    Private Shared _instance As SymbolListForm = New SymbolListForm
End Class
End Namespace

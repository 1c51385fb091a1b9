' Provides one hideable palette window that lists each registered symbol type as a 32-pixel icon.
' A type can be dragged out as a string, or double-clicked to open it in a symbol image dialog.
' The window draws its own caption band and close button on a panel and is moved by dragging that
' panel. RefreshItems builds the list from the object registry. Closing through the button only
' hides the window and gives activation back to the main form, so the same instance is shown again
' later.
Namespace App.Commands
Partial Public Class PaletteForm

    Private Const CloseButtonSize As Integer = 11
    Private Const CaptionMargin As Integer = 2

    ''' <summary>
    ''' Created with the class; the private constructor keeps it the only instance.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As PaletteForm
        Get
            Return _instance
        End Get
    End Property

    Private Sub New()
        InitializeComponent()
    End Sub

    Private Sub PaletteForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RefreshItems()

        ' 限定初期化
        btnClose.Width = CloseButtonSize
        btnClose.Height = CloseButtonSize
        ' The 11-pixel close button sits 2 pixels in from the panel's top and right edges; a panel
        ' 150 wide puts it at x 137, y 2. The list then gets the panel height less 17 (11 + 2 * 2
        ' + 2), which is 283 for a 300-pixel panel.
        btnClose.Location = New Point(pnlMain.Width - CaptionMargin - CloseButtonSize, CaptionMargin)

        ' ListView reset
        lvTypes.Height = pnlMain.Height - CloseButtonSize - CaptionMargin * 2 - CaptionMargin
    End Sub

    ''' <summary>
    ''' The caption band runs from (1, 1) to two pixels short of the list's width and ends 2 pixels
    ''' above the list's top, so its height follows where the list is placed. The title is drawn in
    ''' white, 2 pixels in from the panel's own location.
    ''' </summary>
    Private Sub pnlMain_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Palette title
        e.Graphics.FillRectangle(System.Drawing.SystemBrushes.ActiveCaption, 1, 1, lvTypes.Width - 2, lvTypes.Location.Y - 3)
        e.Graphics.DrawString("パレット", Me.Font, Brushes.White, pnlMain.Location.X + 2, pnlMain.Location.Y + 2, StringFormat.GenericDefault)
    End Sub

    Private Sub btnClose_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        '特定のコントロールボタンの描画
        If _closePressed Then
            ' Drawn pushed while _closePressed is set, which the button's MouseDown sets and MouseUp
            ' clears.
            System.Windows.Forms.ControlPaint.DrawCaptionButton(e.Graphics, 0, 0, CloseButtonSize, CloseButtonSize, Windows.Forms.CaptionButton.Close, Windows.Forms.ButtonState.Pushed)
        Else
            System.Windows.Forms.ControlPaint.DrawCaptionButton(e.Graphics, 0, 0, CloseButtonSize, CloseButtonSize, Windows.Forms.CaptionButton.Close, Windows.Forms.ButtonState.Normal)
        End If
    End Sub

    Private Sub lvTypes_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        Dim currentItem As ListViewItem = e.Item
        ' The payload is the item's Tag, the symbol's initial name set in RefreshItems, so a drop
        ' target receives it as string data with a copy effect.
        DoDragDrop(currentItem.Tag.ToString, DragDropEffects.Copy)
    End Sub

    Private Sub PaletteForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' Owner closing, Windows shutdown and Application.Exit are let through. Any other close,
        ' such as the close button, is cancelled, and the window is hidden with the main form
        ' activated instead.
        If e.CloseReason = System.Windows.Forms.CloseReason.FormOwnerClosing OrElse e.CloseReason = System.Windows.Forms.CloseReason.WindowsShutDown OrElse e.CloseReason = System.Windows.Forms.CloseReason.ApplicationExitCall Then
        Else
            e.Cancel = True
            Me.Visible = False
            MainForm.Instance.Activate()
        End If
    End Sub

    ''' <summary>
    ''' Moving the pointer over the list or the panel focuses the palette and selects the panel
    ''' without a click.
    ''' </summary>
    Private Sub lvTypes_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Focus()
        pnlMain.Select()
    End Sub
    Private Sub pnlMain_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Focus()
        pnlMain.Select()
    End Sub


    ' 左クリック検知のみ
    Private Sub pnlMain_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only a left press starts a drag, and the start point stays in panel coordinates for the
        ' whole drag.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            _dragging = True
            _dragStart = New Point(e.X, e.Y)
        End If
    End Sub
    Private Sub pnlMain_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        _dragging = False
    End Sub
    Private Sub pnlMain_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If _dragging Then
                ' Moves the form by the pointer's offset from the press point. Example: pressed at
                ' (10, 5) and moved to (14, 8), the form shifts 4 right and 3 down, which brings
                ' the press point back under the pointer.
                Me.Left += e.X - _dragStart.X
                Me.Top += e.Y - _dragStart.Y
            End If
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    Private Sub btnClose_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        _closePressed = True
    End Sub
    Private Sub btnClose_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        _closePressed = False
    End Sub

    Private Sub PaletteForm_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Each activation clears the selection of the focused item, so the palette opens with no
        ' type selected.
        If lvTypes.FocusedItem Is Nothing Then
        Else
            lvTypes.FocusedItem.Selected = False
        End If
    End Sub

    Private Sub lvTypes_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim item As ListViewItem
        Dim typeName As String
        item = lvTypes.GetItemAt(e.X, e.Y)
        ' A double-click on empty space finds no item and does nothing.
        If item Is Nothing Then Exit Sub
        typeName = item.Tag.ToString
        ' The Tag set in RefreshItems serves as the registry key, mapping the item back to its
        ' symbol type.
        Dim symbol As App.Model.SymbolImageData = Brilenex.Container.ObjectRegistry.ObjectTypes(typeName)
        Dim dialog As New SymbolImageForm(symbol)
        ' The dialog is modal and is disposed as soon as it closes.
        dialog.ShowDialog()
        dialog.Dispose()
    End Sub

    Public Sub RefreshItems()

        Dim iconSide As Integer = 32
        ' Both the items and the image list are replaced, so each call rebuilds the palette from
        ' scratch.
        lvTypes.Items.Clear()
        lvTypes.LargeImageList = New ImageList
        lvTypes.LargeImageList.ImageSize = New Size(iconSide, iconSide)
        lvTypes.LargeImageList.ColorDepth = Windows.Forms.ColorDepth.Depth32Bit

        Dim imageIndex As Integer = 0

        ' Items appear in _sortOrder order. Two types with the same _sortOrder make SortedList.Add
        ' throw.
        Dim byOrder As New SortedList(Of Integer, App.Model.SymbolImageData)
        For Each symbol As App.Model.SymbolImageData In Brilenex.Container.ObjectRegistry.ObjectTypes.Values
            byOrder.Add(symbol._sortOrder, symbol)
        Next

        For Each symbol As App.Model.SymbolImageData In byOrder.Values
            ' Each symbol is drawn into its own 32 by 32 premultiplied-alpha bitmap, which becomes
            ' the next image in the list.
            Dim icon As Bitmap = New Bitmap(iconSide, iconSide, Imaging.PixelFormat.Format32bppPArgb)

            Dim g As Graphics = Graphics.FromImage(icon)
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            g.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed

            symbol.DrawMediumImage(g)
            g.Dispose()
            lvTypes.LargeImageList.Images.Add(icon)


            ' imageIndex counts in step with the images just added, so the nth item shows the nth
            ' icon. The visible text is the symbol's current text, while the Tag keeps its initial
            ' name for dragging and lookup.
            Dim item As ListViewItem = lvTypes.Items.Add(symbol._currentText, imageIndex)
            item.Tag = symbol._initialName
            imageIndex += 1

        Next

    End Sub

    Public Sub SetListEnabled(ByVal enabled As Boolean)
        ' A disabled list raises no mouse events, so this also stops dragging and double-clicking
        ' from the palette.
        lvTypes.Enabled = enabled
    End Sub

    'private_field
    Private Shared _instance As New PaletteForm
    Private _dragStart As Point
    Private _dragging As Boolean
    Private _closePressed As Boolean

End Class
End Namespace

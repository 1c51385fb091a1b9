Namespace App.Commands
Partial Public Class PaletteForm

    ''' <summary>
    ''' Close button side and margin in pixels. RefreshItems uses its own 32-pixel icon size.
    ''' </summary>
    Private Const MINSIZ As Integer = 11
    Private Const SPQLSZ As Integer = 2

    Public Shared ReadOnly Property Instance() As PaletteForm
        Get
            Return _Plt
        End Get
    End Property

    Private Sub New()
        InitializeComponent()
    End Sub

    Private Sub Palette_Load(ByVal f_sender As System.Object, ByVal e As System.EventArgs)
        RefreshItems()

        ' 限定初期化
        VdnCtlSysBtn.Width = MINSIZ
        VdnCtlSysBtn.Height = MINSIZ
        ' Pins the close button to the top-right corner: 263 - 2 - 11 = 250 across and 2 down. The
        ' list, docked to the bottom, is then sized to 273 - 11 - 4 - 2 = 256, leaving a 17-pixel
        ' title band above it.
        VdnCtlSysBtn.Location = New Point(VdnMainPnl.Width - SPQLSZ - MINSIZ, SPQLSZ)

        ' ListView reset
        pbt.Height = VdnMainPnl.Height - MINSIZ - SPQLSZ * 2 - SPQLSZ
    End Sub

    ''' <summary>
    ''' The title band is painted by hand, its height taken from where the list begins, minus 3.
    ''' </summary>
    Private Sub VdnMainPnl_Paint(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Palette title
        e.Graphics.FillRectangle(System.Drawing.SystemBrushes.ActiveCaption, 1, 1, pbt.Width - 2, pbt.Location.Y - 3)
        e.Graphics.DrawString("パレット", Me.Font, Brushes.White, VdnMainPnl.Location.X + 2, VdnMainPnl.Location.Y + 2, StringFormat.GenericDefault)
    End Sub

    Private Sub cls_Paint(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        '特定のコントロールボタンの描画
        If TebBtn Then
            ' Drawn pushed while TebBtn is set, which the button's MouseDown sets and MouseUp
            ' clears.
            System.Windows.Forms.ControlPaint.DrawCaptionButton(e.Graphics, 0, 0, MINSIZ, MINSIZ, Windows.Forms.CaptionButton.Close, Windows.Forms.ButtonState.Pushed)
        Else
            System.Windows.Forms.ControlPaint.DrawCaptionButton(e.Graphics, 0, 0, MINSIZ, MINSIZ, Windows.Forms.CaptionButton.Close, Windows.Forms.ButtonState.Normal)
        End If
    End Sub

    ''' <summary>
    ''' The drop payload is the item's Tag, the type's initial name, offered as a copy.
    ''' </summary>
    Private Sub pbt_ItemDrag(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)
        Dim currentItem As ListViewItem = e.Item
        DoDragDrop(currentItem.Tag.ToString, DragDropEffects.Copy)
    End Sub

    ''' <summary>
    ''' Any close other than the owner closing only hides the form, so the single instance can be
    ''' shown again later.
    ''' </summary>
    Private Sub Palette_FormClosing(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If e.CloseReason = System.Windows.Forms.CloseReason.FormOwnerClosing OrElse e.CloseReason = System.Windows.Forms.CloseReason.WindowsShutDown OrElse e.CloseReason = System.Windows.Forms.CloseReason.ApplicationExitCall Then
        Else
            e.Cancel = True
            Me.Visible = False
            MainForm.Instance.Activate()
        End If
    End Sub

    Private Sub pbt_MouseEnter(ByVal f_sender As System.Object, ByVal e As System.EventArgs)
        Me.Focus()
        VdnMainPnl.Select()
    End Sub
    Private Sub VdnMainPnl_MouseEnter(ByVal f_sender As System.Object, ByVal e As System.EventArgs)
        Me.Focus()
        VdnMainPnl.Select()
    End Sub


    ' 左クリック検知のみ
    Private Sub VdnMainPnl_MouseDown(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The press point stays fixed in panel coordinates because the panel moves with the form.
        ' Each move shifts the form by the offset from that point.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            _dragging = True
            NeeMvmPnt = New Point(e.X, e.Y)
        End If
    End Sub
    Private Sub VdnMainPnl_MouseUp(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        _dragging = False
    End Sub
    Private Sub VdnMainPnl_MouseMove(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If _dragging Then
                Me.Left += e.X - NeeMvmPnt.X
                Me.Top += e.Y - NeeMvmPnt.Y
            End If
        End If
    End Sub

    Private Sub cls_Click(ByVal f_sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    Private Sub cls_MouseDown(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        TebBtn = True
    End Sub
    Private Sub cls_MouseUp(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        TebBtn = False
    End Sub

    Private Sub Palette_Activated(ByVal f_sender As System.Object, ByVal e As System.EventArgs)
        ' Clears the previous selection each time the palette is activated.
        If pbt.FocusedItem Is Nothing Then
        Else
            pbt.FocusedItem.Selected = False
        End If
    End Sub

    Private Sub pbt_MouseDoubleClick(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim lvi As ListViewItem
        Dim ti As String
        lvi = pbt.GetItemAt(e.X, e.Y)
        If lvi Is Nothing Then Exit Sub
        ti = lvi.Tag.ToString
        Dim kad As App.Model.SymbolImageData = Brilenex.Container.ObjectRegistry.ObjectTypes(ti)
        Dim tkm As New SymbolImageForm(kad)
        tkm.ShowDialog()
        tkm.Dispose()
    End Sub

    Public Sub RefreshItems()

        Dim LRGHGT As Integer = 32
        pbt.Items.Clear()
        pbt.LargeImageList = New ImageList
        pbt.LargeImageList.ImageSize = New Size(LRGHGT, LRGHGT)
        pbt.LargeImageList.ColorDepth = Windows.Forms.ColorDepth.Depth32Bit

        Dim imageIndex As Integer = 0

        ' Items appear in _index order. Two types with the same _index make SortedList.Add throw.
        Dim orderBySrl As New SortedList(Of Integer, App.Model.SymbolImageData)
        For Each cmp As App.Model.SymbolImageData In Brilenex.Container.ObjectRegistry.ObjectTypes.Values
            orderBySrl.Add(cmp._index, cmp)
        Next

        For Each cmp As App.Model.SymbolImageData In orderBySrl.Values
            Dim gra As Bitmap = New Bitmap(32, 32, Imaging.PixelFormat.Format32bppPArgb)

            Dim g As Graphics = Graphics.FromImage(gra)
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            g.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed

            cmp.DrawHoverImage(g)
            g.Dispose()
            pbt.LargeImageList.Images.Add(gra)


            ' imageIndex counts the images added so far, keeping each item paired with the icon
            ' drawn for it.
            Dim i1 As ListViewItem = pbt.Items.Add(cmp._currentText, imageIndex)
            i1.Tag = cmp._initialName
            imageIndex += 1

        Next

    End Sub

    Public Sub SetListEnabled(ByVal wtr As Boolean)
        pbt.Enabled = wtr
    End Sub

    'private_field
    Private Shared _Plt As New PaletteForm
    Private NeeMvmPnt As Point
    Private _dragging As Boolean
    Private TebBtn As Boolean

End Class
End Namespace

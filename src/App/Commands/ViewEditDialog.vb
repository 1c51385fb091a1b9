' Dialog for creating a view or for changing a view's title and size; which one depends on the
' constructor used. On OK the width and height are parsed first. In create mode a
' CreateViewCommand is run and then recorded with UndoManager. In edit mode the dialog changes the
' view itself, checks that the enabled nodes still fit, and records a ViewEditCommand holding the
' old and new values. Cancel closes without changing anything.
Imports App.Model

Namespace App.Commands
    Partial Public Class ViewEditDialog
        Inherits System.Windows.Forms.Form

        Private Enum ViewEditMode As Integer
            Create = 0
            Edit = 1
        End Enum

        Private _DialogType As ViewEditMode
        Private _EditView As Brilenex.Container.View

        ''' <summary>
        ''' Edit mode: the fields start from the given view's title, width and height.
        ''' </summary>
        Public Sub New(view As Brilenex.Container.View)
            InitializeComponent()
            _DialogType = ViewEditMode.Edit
            _EditView = view

            txtViewName.Text = view.Title
            txtWidth.Text = view.Width.ToString
            txtHeight.Text = view.Height.ToString
        End Sub

        ''' <summary>
        ''' Create mode: NextId gives the number in the default title, and the size is
        ''' View.DefaultWidth by View.DefaultHeight.
        ''' </summary>
        Public Sub New()
            InitializeComponent()

            '--追加時はデフォルト値をいれる
            _DialogType = ViewEditMode.Create

            Dim nextViewId As Integer = Brilenex.Container.ViewCollection.Current.NextId()

            txtViewName.Text = "新規ビュー" + nextViewId.ToString
            txtWidth.Text = Brilenex.Container.View.DefaultWidth.ToString
            txtHeight.Text = Brilenex.Container.View.DefaultHeight.ToString
        End Sub

        Private Sub ViewEdit_Load(sender As System.Object, e As System.EventArgs)
            Me.TopMost = True
        End Sub

        ''' <summary>
        ''' Only digits and Backspace can be typed. Pasted text is not filtered; OK refuses an
        ''' empty, non-numeric or too large value before anything changes.
        ''' </summary>
        Private Sub txtWidth_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
            If e.KeyChar < "0"c OrElse "9"c < e.KeyChar Then
                If e.KeyChar <> ControlChars.Back Then
                    e.Handled = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same filter as the width box.
        ''' </summary>
        Private Sub txtHeight_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
            If e.KeyChar < "0"c OrElse "9"c < e.KeyChar Then
                If e.KeyChar <> ControlChars.Back Then
                    e.Handled = True
                End If
            End If
        End Sub

        Private Sub button1_Click(sender As System.Object, e As System.EventArgs)

            Dim newWidth, newHeight As Integer
            If Not Integer.TryParse(txtWidth.Text, newWidth) OrElse Not Integer.TryParse(txtHeight.Text, newHeight) Then
                MessageBox.Show("幅と高さには数値を入力してください。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            If _DialogType = ViewEditMode.Create Then
                ' The command creates the view when it is executed. It is run here before being
                ' recorded, because UndoManager.Execute only stores it.
                Dim addView As UndoableCommand = New CreateViewCommand(txtViewName.Text, newWidth, newHeight)
                addView.Execute()

                UndoManager.Execute(addView)
            Else
                Dim fitsInView As Boolean = True
                Dim oldWidth As Integer = _EditView.Width
                Dim oldHeight As Integer = _EditView.Height

                ' The new size is applied first because the fit check reads the view's Bounds. For
                ' example, shrinking a 2560 wide view to 2000 fails if an enabled node's bounds
                ' reach x = 2100.
                _EditView.Width = newWidth
                _EditView.Height = newHeight

                For Each node As ConnectorNodeBase In _EditView.Ports
                    ' Label shapes and disabled nodes are left out of the check. The first node
                    ' that is not fully inside the bounds ends the loop with fitsInView False.
                    If node.Enabled AndAlso Not TypeOf node Is LabelShape Then
                        fitsInView = _EditView.Bounds.Contains(node.Bounds)
                        If Not fitsInView Then
                            Exit For
                        End If
                    End If
                Next node

                ' On failure the old size is restored, so the view is unchanged while the message
                ' shows.
                If Not fitsInView Then
                    _EditView.Width = oldWidth
                    _EditView.Height = oldHeight

                    MessageBox.Show("いくつかのノードがビューからはみ出ます。", "ビューの編集", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If

                Dim oldName As String = _EditView.Title
                _EditView.Title = txtViewName.Text

                ' The changes are already applied above, so the command is only recorded here, not
                ' executed.
                Dim command As ViewEditCommand = New ViewEditCommand(newWidth, newHeight, oldWidth, oldHeight, txtViewName.Text, oldName)

                UndoManager.Execute(command)
                MainForm.Instance.RefreshViewCombo()
            End If

            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Private Sub button2_Click(sender As System.Object, e As System.EventArgs)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

    End Class
End Namespace

Namespace App.Commands
Partial Class SymbolImageForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    Private Sub InitializeComponent()
        Me.txtSymbolName1 = New System.Windows.Forms.TextBox()
        Me.txtSymbolName2 = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.pictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtSymbolName1
        '
        Me.txtSymbolName1.Location = New System.Drawing.Point(89, 120)
        Me.txtSymbolName1.Name = "txtSymbolName1"
        Me.txtSymbolName1.Size = New System.Drawing.Size(124, 19)
        Me.txtSymbolName1.TabIndex = 0
        '
        'txtSymbolName2
        '
        Me.txtSymbolName2.Location = New System.Drawing.Point(89, 145)
        Me.txtSymbolName2.Name = "txtSymbolName2"
        Me.txtSymbolName2.Size = New System.Drawing.Size(124, 19)
        Me.txtSymbolName2.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(107, 171)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(50, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        AddHandler Me.btnOK.Click, New System.EventHandler(AddressOf Me.btnOK_Click)
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(163, 171)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(50, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        AddHandler Me.btnCancel.Click, New System.EventHandler(AddressOf Me.btnCancel_Click)
        '
        'lbl1
        '
        Me.lbl1.AutoSize = True
        Me.lbl1.Location = New System.Drawing.Point(10, 127)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(76, 12)
        Me.lbl1.TabIndex = 4
        Me.lbl1.Text = "オブジェクト名１"
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(10, 148)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(76, 12)
        Me.label2.TabIndex = 5
        Me.label2.Text = "オブジェクト名２"
        '
        'pictureBox1
        '
        Me.pictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.pictureBox1.Name = "pictureBox1"
        Me.pictureBox1.Size = New System.Drawing.Size(201, 100)
        Me.pictureBox1.TabIndex = 6
        Me.pictureBox1.TabStop = False
        AddHandler Me.pictureBox1.Paint, New System.Windows.Forms.PaintEventHandler(AddressOf Me.pictureBox1_Paint)
        '
        'SymbolImageConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(223, 203)
        Me.Controls.Add(Me.pictureBox1)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.lbl1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtSymbolName2)
        Me.Controls.Add(Me.txtSymbolName1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SymbolImageConfiguration"
        Me.Text = "SymbolImageConfiguration"
        AddHandler Load, New System.EventHandler(AddressOf Me.SymbolImageConfiguration_Load)
        CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private txtSymbolName1 As System.Windows.Forms.TextBox
    Private txtSymbolName2 As System.Windows.Forms.TextBox
    Private btnOK As System.Windows.Forms.Button
    Private btnCancel As System.Windows.Forms.Button
    Private lbl1 As System.Windows.Forms.Label
    Private label2 As System.Windows.Forms.Label
    Private pictureBox1 As System.Windows.Forms.PictureBox
End Class
End Namespace

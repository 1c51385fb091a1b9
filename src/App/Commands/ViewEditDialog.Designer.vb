Namespace App.Commands
    Partial Class ViewEditDialog
        ''' <summary>
        ''' 必要なデザイナ変数です。
        ''' </summary>
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' 使用中のリソースをすべてクリーンアップします。
        ''' </summary>
        ''' <param name="disposing">マネージ リソースが破棄される場合 true、破棄されない場合は false です。</param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

#Region "Windows フォーム デザイナで生成されたコード"

        ''' <summary>
        ''' デザイナのサポートに必要なメソッドです。
        ''' このメソッドの内容をコード エディタで変更しないでください。
        ''' </summary>
        Private Sub InitializeComponent()
            Me.txtViewName = New System.Windows.Forms.TextBox()
            Me.button1 = New System.Windows.Forms.Button()
            Me.button2 = New System.Windows.Forms.Button()
            Me.txtWidth = New System.Windows.Forms.TextBox()
            Me.txtHeight = New System.Windows.Forms.TextBox()
            Me.label1 = New System.Windows.Forms.Label()
            Me.label2 = New System.Windows.Forms.Label()
            Me.label3 = New System.Windows.Forms.Label()
            Me.label4 = New System.Windows.Forms.Label()
            Me.label5 = New System.Windows.Forms.Label()
            Me.SuspendLayout()
            '
            'txtViewName
            '
            Me.txtViewName.Location = New System.Drawing.Point(64, 6)
            Me.txtViewName.Name = "txtViewName"
            Me.txtViewName.Size = New System.Drawing.Size(178, 19)
            Me.txtViewName.TabIndex = 0
            '
            'button1
            '
            Me.button1.Location = New System.Drawing.Point(124, 92)
            Me.button1.Name = "button1"
            Me.button1.Size = New System.Drawing.Size(56, 23)
            Me.button1.TabIndex = 1
            Me.button1.Text = "OK"
            Me.button1.UseVisualStyleBackColor = True
            AddHandler Me.button1.Click, AddressOf Me.button1_Click
            '
            'button2
            '
            Me.button2.Location = New System.Drawing.Point(186, 92)
            Me.button2.Name = "button2"
            Me.button2.Size = New System.Drawing.Size(56, 23)
            Me.button2.TabIndex = 2
            Me.button2.Text = "Cancel"
            Me.button2.UseVisualStyleBackColor = True
            AddHandler Me.button2.Click, AddressOf Me.button2_Click
            '
            'txtWidth
            '
            Me.txtWidth.Location = New System.Drawing.Point(64, 31)
            Me.txtWidth.Name = "txtWidth"
            Me.txtWidth.Size = New System.Drawing.Size(48, 19)
            Me.txtWidth.TabIndex = 3
            AddHandler Me.txtWidth.KeyPress, AddressOf Me.txtWidth_KeyPress
            '
            'txtHeight
            '
            Me.txtHeight.Location = New System.Drawing.Point(64, 56)
            Me.txtHeight.Name = "txtHeight"
            Me.txtHeight.Size = New System.Drawing.Size(48, 19)
            Me.txtHeight.TabIndex = 4
            AddHandler Me.txtHeight.KeyPress, AddressOf Me.txtHeight_KeyPress
            '
            'label1
            '
            Me.label1.AutoSize = True
            Me.label1.Location = New System.Drawing.Point(3, 9)
            Me.label1.Name = "label1"
            Me.label1.Size = New System.Drawing.Size(55, 12)
            Me.label1.TabIndex = 5
            Me.label1.Text = "ビュー名称"
            '
            'label2
            '
            Me.label2.AutoSize = True
            Me.label2.Location = New System.Drawing.Point(3, 34)
            Me.label2.Name = "label2"
            Me.label2.Size = New System.Drawing.Size(17, 12)
            Me.label2.TabIndex = 6
            Me.label2.Text = "幅"
            '
            'label3
            '
            Me.label3.AutoSize = True
            Me.label3.Location = New System.Drawing.Point(3, 59)
            Me.label3.Name = "label3"
            Me.label3.Size = New System.Drawing.Size(25, 12)
            Me.label3.TabIndex = 7
            Me.label3.Text = "高さ"
            '
            'label4
            '
            Me.label4.AutoSize = True
            Me.label4.Location = New System.Drawing.Point(118, 38)
            Me.label4.Name = "label4"
            Me.label4.Size = New System.Drawing.Size(17, 12)
            Me.label4.TabIndex = 8
            Me.label4.Text = "px"
            '
            'label5
            '
            Me.label5.AutoSize = True
            Me.label5.Location = New System.Drawing.Point(118, 63)
            Me.label5.Name = "label5"
            Me.label5.Size = New System.Drawing.Size(17, 12)
            Me.label5.TabIndex = 9
            Me.label5.Text = "px"
            '
            'ViewEdit
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(248, 120)
            Me.Controls.Add(Me.label5)
            Me.Controls.Add(Me.label4)
            Me.Controls.Add(Me.label3)
            Me.Controls.Add(Me.label2)
            Me.Controls.Add(Me.label1)
            Me.Controls.Add(Me.txtHeight)
            Me.Controls.Add(Me.txtWidth)
            Me.Controls.Add(Me.button2)
            Me.Controls.Add(Me.button1)
            Me.Controls.Add(Me.txtViewName)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "ViewEdit"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "ビューの追加"
            AddHandler Me.Load, AddressOf Me.ViewEdit_Load
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

#End Region

        Private txtViewName As System.Windows.Forms.TextBox
        Private button1 As System.Windows.Forms.Button
        Private button2 As System.Windows.Forms.Button
        Private txtWidth As System.Windows.Forms.TextBox
        Private txtHeight As System.Windows.Forms.TextBox
        Private label1 As System.Windows.Forms.Label
        Private label2 As System.Windows.Forms.Label
        Private label3 As System.Windows.Forms.Label
        Private label4 As System.Windows.Forms.Label
        Private label5 As System.Windows.Forms.Label
    End Class
End Namespace

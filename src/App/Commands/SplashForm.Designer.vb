Namespace App.Commands
    Partial Class SplashForm
        Inherits Form

        Private components As System.ComponentModel.IContainer

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashForm))
            Me.pictureBox1 = New System.Windows.Forms.PictureBox
            Me.button1 = New System.Windows.Forms.Button
            Me.llmail = New System.Windows.Forms.LinkLabel
            Me.lblVersion = New System.Windows.Forms.Label
            Me.lblText = New System.Windows.Forms.Label
            CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'pictureBox1
            '
            Me.pictureBox1.Image = CType(resources.GetObject("pictureBox1.Image"), System.Drawing.Image)
            Me.pictureBox1.Location = New System.Drawing.Point(0, 0)
            Me.pictureBox1.Name = "pictureBox1"
            Me.pictureBox1.Size = New System.Drawing.Size(618, 416)
            Me.pictureBox1.TabIndex = 0
            Me.pictureBox1.TabStop = False
            '
            'button1
            '
            Me.button1.BackColor = System.Drawing.Color.White
            Me.button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.button1.Location = New System.Drawing.Point(483, 4)
            Me.button1.Name = "button1"
            Me.button1.Size = New System.Drawing.Size(18, 18)
            Me.button1.TabIndex = 1
            Me.button1.UseVisualStyleBackColor = False
            AddHandler Me.button1.Click, New System.EventHandler(AddressOf Me.button1_Click)
            AddHandler Me.button1.Paint, New System.Windows.Forms.PaintEventHandler(AddressOf Me.button1_Paint)
            AddHandler Me.button1.MouseDown, New System.Windows.Forms.MouseEventHandler(AddressOf Me.button1_MouseDown)
            AddHandler Me.button1.MouseUp, New System.Windows.Forms.MouseEventHandler(AddressOf Me.button1_MouseUp)
            '
            'llmail
            '
            Me.llmail.AutoSize = True
            Me.llmail.BackColor = System.Drawing.Color.Transparent
            Me.llmail.Location = New System.Drawing.Point(12, 42)
            Me.llmail.Name = "llmail"
            Me.llmail.Size = New System.Drawing.Size(134, 12)
            Me.llmail.TabIndex = 2
            Me.llmail.TabStop = True
            Me.llmail.Text = "support@app.example"
            AddHandler Me.llmail.LinkClicked, New System.Windows.Forms.LinkLabelLinkClickedEventHandler(AddressOf Me.llmail_LinkClicked)
            '
            'lblVersion
            '
            Me.lblVersion.AutoSize = True
            Me.lblVersion.Location = New System.Drawing.Point(143, 246)
            Me.lblVersion.Name = "lblVersion"
            Me.lblVersion.Size = New System.Drawing.Size(35, 12)
            Me.lblVersion.TabIndex = 3
            Me.lblVersion.Text = "label1"
            '
            'lblText
            '
            Me.lblText.AutoSize = True
            Me.lblText.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
            Me.lblText.Location = New System.Drawing.Point(12, 9)
            Me.lblText.Name = "lblText"
            Me.lblText.Size = New System.Drawing.Size(439, 33)
            Me.lblText.TabIndex = 4
            Me.lblText.Text = "機能追加などの改善要望・バグありましたら、お気軽にご連絡ください。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "一人で開" & _
                "発しているので、すぐというのは難しいかもしれませんが、できるだけ対応したいと考えています。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "また、" & _
                "感想についてもご連絡いただけたら、と思います。"
            '
            'SplashForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackColor = System.Drawing.SystemColors.Control
            Me.ClientSize = New System.Drawing.Size(642, 417)
            Me.Controls.Add(Me.lblText)
            Me.Controls.Add(Me.lblVersion)
            Me.Controls.Add(Me.llmail)
            Me.Controls.Add(Me.button1)
            Me.Controls.Add(Me.pictureBox1)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            Me.Name = "SplashWindow"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "SplashWindow"
            AddHandler Me.Load, New System.EventHandler(AddressOf Me.SplashForm_Load)
            CType(Me.pictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

        Private pictureBox1 As PictureBox
        Private button1 As Button
        Private llmail As LinkLabel
        Private lblVersion As Label
        Private lblText As Label
    End Class
End Namespace

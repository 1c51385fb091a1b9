Namespace App.Commands
Partial Class ExpandConfirmDialog
    Inherits System.Windows.Forms.Form

    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.yes_button = New System.Windows.Forms.Button
        Me.no_button = New System.Windows.Forms.Button
        Me.label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'yes_button
        '
        Me.yes_button.Location = New System.Drawing.Point(164, 53)
        Me.yes_button.Name = "button1"
        Me.yes_button.Size = New System.Drawing.Size(64, 23)
        Me.yes_button.TabIndex = 0
        Me.yes_button.Text = "Yes"
        AddHandler Me.yes_button.Click, AddressOf yes_button_Click
        '
        'no_button
        '
        Me.no_button.Location = New System.Drawing.Point(234, 53)
        Me.no_button.Name = "button2"
        Me.no_button.Size = New System.Drawing.Size(64, 23)
        Me.no_button.TabIndex = 1
        Me.no_button.Text = "No"
        AddHandler Me.no_button.Click, AddressOf no_button_Click
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(12, 9)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(287, 24)
        Me.label1.TabIndex = 2
        Me.label1.Text = "十分なスペースがないためノードを展開することができません。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "位置を指定して展開しますか？"
        '
        'ExpandAction
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(305, 83)
        Me.ControlBox = False
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.no_button)
        Me.Controls.Add(Me.yes_button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "ExpandAction"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ノードの展開"
        AddHandler Me.FormClosing, AddressOf ExpandConfirmDialog_FormClosing
        AddHandler Me.Load, AddressOf ExpandConfirmDialog_Load
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private yes_button As System.Windows.Forms.Button
    Private no_button As System.Windows.Forms.Button
    Private label1 As System.Windows.Forms.Label
    Private components As System.ComponentModel.Container

End Class
End Namespace

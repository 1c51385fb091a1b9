Namespace App.Commands
Partial Class PaletteForm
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
        Me.pbt = New System.Windows.Forms.ListView
        Me.VdnMainPnl = New System.Windows.Forms.Panel
        Me.VdnCtlSysBtn = New System.Windows.Forms.Button
        Me.VdnMainPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbt
        '
        Me.pbt.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbt.Location = New System.Drawing.Point(0, 20)
        Me.pbt.MultiSelect = False
        Me.pbt.Name = "listView1"
        Me.pbt.Size = New System.Drawing.Size(263, 253)
        Me.pbt.TabIndex = 4
        Me.pbt.TileSize = New System.Drawing.Size(64, 64)
        Me.pbt.UseCompatibleStateImageBehavior = False
        AddHandler Me.pbt.ItemDrag, AddressOf pbt_ItemDrag
        AddHandler Me.pbt.MouseDoubleClick, AddressOf pbt_MouseDoubleClick
        AddHandler Me.pbt.MouseEnter, AddressOf pbt_MouseEnter
        '
        'VdnMainPnl
        '
        Me.VdnMainPnl.Controls.Add(Me.VdnCtlSysBtn)
        Me.VdnMainPnl.Controls.Add(Me.pbt)
        Me.VdnMainPnl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VdnMainPnl.Location = New System.Drawing.Point(0, 0)
        Me.VdnMainPnl.Name = "panel1"
        Me.VdnMainPnl.Size = New System.Drawing.Size(263, 273)
        Me.VdnMainPnl.TabIndex = 5
        AddHandler Me.VdnMainPnl.Paint, AddressOf VdnMainPnl_Paint
        AddHandler Me.VdnMainPnl.MouseDown, AddressOf VdnMainPnl_MouseDown
        AddHandler Me.VdnMainPnl.MouseEnter, AddressOf VdnMainPnl_MouseEnter
        AddHandler Me.VdnMainPnl.MouseMove, AddressOf VdnMainPnl_MouseMove
        AddHandler Me.VdnMainPnl.MouseUp, AddressOf VdnMainPnl_MouseUp
        '
        'VdnCtlSysBtn
        '
        Me.VdnCtlSysBtn.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.VdnCtlSysBtn.Location = New System.Drawing.Point(248, 5)
        Me.VdnCtlSysBtn.Name = "button1"
        Me.VdnCtlSysBtn.Size = New System.Drawing.Size(11, 11)
        Me.VdnCtlSysBtn.TabIndex = 5
        Me.VdnCtlSysBtn.UseVisualStyleBackColor = True
        AddHandler Me.VdnCtlSysBtn.Click, AddressOf cls_Click
        AddHandler Me.VdnCtlSysBtn.Paint, AddressOf cls_Paint
        AddHandler Me.VdnCtlSysBtn.MouseDown, AddressOf cls_MouseDown
        AddHandler Me.VdnCtlSysBtn.MouseUp, AddressOf cls_MouseUp
        '
        'Palette
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(263, 273)
        Me.ControlBox = False
        Me.Controls.Add(Me.VdnMainPnl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "Palette"
        Me.ShowInTaskbar = False
        AddHandler Me.Activated, AddressOf Palette_Activated
        AddHandler Me.FormClosing, AddressOf Palette_FormClosing
        AddHandler Me.Load, AddressOf Palette_Load
        Me.VdnMainPnl.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private components As System.ComponentModel.IContainer
    Private pbt As System.Windows.Forms.ListView
    Private VdnMainPnl As System.Windows.Forms.Panel
    Private VdnCtlSysBtn As System.Windows.Forms.Button

End Class
End Namespace

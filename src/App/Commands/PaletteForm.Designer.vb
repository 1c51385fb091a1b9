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
        Me.lvTypes = New System.Windows.Forms.ListView
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.btnClose = New System.Windows.Forms.Button
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvTypes
        '
        Me.lvTypes.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lvTypes.Location = New System.Drawing.Point(0, 20)
        Me.lvTypes.MultiSelect = False
        Me.lvTypes.Name = "listView1"
        Me.lvTypes.Size = New System.Drawing.Size(263, 253)
        Me.lvTypes.TabIndex = 4
        Me.lvTypes.TileSize = New System.Drawing.Size(64, 64)
        Me.lvTypes.UseCompatibleStateImageBehavior = False
        AddHandler Me.lvTypes.ItemDrag, AddressOf lvTypes_ItemDrag
        AddHandler Me.lvTypes.MouseDoubleClick, AddressOf lvTypes_MouseDoubleClick
        AddHandler Me.lvTypes.MouseEnter, AddressOf lvTypes_MouseEnter
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.btnClose)
        Me.pnlMain.Controls.Add(Me.lvTypes)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "panel1"
        Me.pnlMain.Size = New System.Drawing.Size(263, 273)
        Me.pnlMain.TabIndex = 5
        AddHandler Me.pnlMain.Paint, AddressOf pnlMain_Paint
        AddHandler Me.pnlMain.MouseDown, AddressOf pnlMain_MouseDown
        AddHandler Me.pnlMain.MouseEnter, AddressOf pnlMain_MouseEnter
        AddHandler Me.pnlMain.MouseMove, AddressOf pnlMain_MouseMove
        AddHandler Me.pnlMain.MouseUp, AddressOf pnlMain_MouseUp
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClose.Location = New System.Drawing.Point(248, 5)
        Me.btnClose.Name = "button1"
        Me.btnClose.Size = New System.Drawing.Size(11, 11)
        Me.btnClose.TabIndex = 5
        Me.btnClose.UseVisualStyleBackColor = True
        AddHandler Me.btnClose.Click, AddressOf btnClose_Click
        AddHandler Me.btnClose.Paint, AddressOf btnClose_Paint
        AddHandler Me.btnClose.MouseDown, AddressOf btnClose_MouseDown
        AddHandler Me.btnClose.MouseUp, AddressOf btnClose_MouseUp
        '
        'Palette
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(263, 273)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "Palette"
        Me.ShowInTaskbar = False
        AddHandler Me.Activated, AddressOf PaletteForm_Activated
        AddHandler Me.FormClosing, AddressOf PaletteForm_FormClosing
        AddHandler Me.Load, AddressOf PaletteForm_Load
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private components As System.ComponentModel.IContainer
    Private lvTypes As System.Windows.Forms.ListView
    Private pnlMain As System.Windows.Forms.Panel
    Private btnClose As System.Windows.Forms.Button

End Class
End Namespace

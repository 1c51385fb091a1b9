Namespace App.Commands
Partial Class SymbolListForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer ' 必要な Components を保持します
    Private tvSymbols As App.Files.TooltipTreeView
    Private pnlMain As System.Windows.Forms.Panel
    Private btnClose As System.Windows.Forms.Button
    Private cmsTreeView As System.Windows.Forms.ContextMenuStrip
    Private tsmiDelete As System.Windows.Forms.ToolStripMenuItem
    Private toolTip1 As System.Windows.Forms.ToolTip

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container

        Me.cmsTreeView = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.pnlMain = New System.Windows.Forms.Panel
        Me.btnClose = New System.Windows.Forms.Button
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tvSymbols = New App.Files.TooltipTreeView
        Me.cmsTreeView.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmsTreeView
        '
        Me.cmsTreeView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiDelete})
        Me.cmsTreeView.Name = "cmsTreeView"
        Me.cmsTreeView.Size = New System.Drawing.Size(95, 26)
        AddHandler Me.cmsTreeView.Opening, AddressOf Me.cmsTreeView_Opening
        '
        'tsmiDelete
        '
        Me.tsmiDelete.Name = "tsmiDelete"
        Me.tsmiDelete.Size = New System.Drawing.Size(94, 22)
        Me.tsmiDelete.Text = "削除"
        AddHandler Me.tsmiDelete.Click, AddressOf Me.tsmiDelete_Click
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.btnClose)
        Me.pnlMain.Controls.Add(Me.tvSymbols)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "panel1"
        Me.pnlMain.Size = New System.Drawing.Size(205, 590)
        Me.pnlMain.TabIndex = 2
        AddHandler Me.pnlMain.Paint, AddressOf Me.pnlMain_Paint
        AddHandler Me.pnlMain.MouseDown, AddressOf Me.pnlMain_MouseDown
        AddHandler Me.pnlMain.MouseEnter, AddressOf Me.pnlMain_MouseEnter
        AddHandler Me.pnlMain.MouseMove, AddressOf Me.pnlMain_MouseMove
        AddHandler Me.pnlMain.MouseUp, AddressOf Me.pnlMain_MouseUp
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClose.Location = New System.Drawing.Point(176, 3)
        Me.btnClose.Name = "button1"
        Me.btnClose.Size = New System.Drawing.Size(11, 11)
        Me.btnClose.TabIndex = 6
        Me.btnClose.UseVisualStyleBackColor = True
        AddHandler Me.btnClose.Click, AddressOf Me.btnClose_Click
        AddHandler Me.btnClose.Paint, AddressOf Me.btnClose_Paint
        AddHandler Me.btnClose.MouseDown, AddressOf Me.btnClose_MouseDown
        AddHandler Me.btnClose.MouseUp, AddressOf Me.btnClose_MouseUp
        '
        'tvSymbols
        '
        Me.tvSymbols.ContextMenuStrip = Me.cmsTreeView
        Me.tvSymbols.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tvSymbols.Location = New System.Drawing.Point(0, 20)
        Me.tvSymbols.Name = "tvSymbols"
        Me.tvSymbols.ShowNodeToolTips = True
        Me.tvSymbols.ShowRootLines = False
        Me.tvSymbols.Size = New System.Drawing.Size(205, 570)
        Me.tvSymbols.TabIndex = 1
        AddHandler Me.tvSymbols.BeforeCollapse, AddressOf Me.tvSymbols_BeforeCollapse
        AddHandler Me.tvSymbols.BeforeExpand, AddressOf Me.tvSymbols_BeforeExpand
        AddHandler Me.tvSymbols.ItemDrag, AddressOf Me.tvSymbols_ItemDrag
        AddHandler Me.tvSymbols.MouseClick, AddressOf Me.tvSymbols_MouseClick
        AddHandler Me.tvSymbols.MouseDown, AddressOf Me.tvSymbols_MouseDown
        AddHandler Me.tvSymbols.MouseEnter, AddressOf Me.tvSymbols_MouseEnter
        '
        'SymbolList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(205, 590)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "SymbolList"
        Me.ShowInTaskbar = False
        AddHandler Me.Activated, AddressOf Me.SymbolListForm_Activated
        AddHandler Me.FormClosing, AddressOf Me.SymbolListForm_FormClosing
        AddHandler Me.Load, AddressOf Me.SymbolListForm_Load
        AddHandler Me.Resize, AddressOf Me.SymbolListForm_Resize
        Me.cmsTreeView.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace

Namespace App.Commands
Partial Class SymbolListForm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer ' 必要な Components を保持します
    Private tvSymbols As App.Files.TooltipTreeView
    Private panel1 As System.Windows.Forms.Panel
    Private button1 As System.Windows.Forms.Button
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
        Me.panel1 = New System.Windows.Forms.Panel
        Me.button1 = New System.Windows.Forms.Button
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tvSymbols = New App.Files.TooltipTreeView
        Me.cmsTreeView.SuspendLayout()
        Me.panel1.SuspendLayout()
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
        'panel1
        '
        Me.panel1.Controls.Add(Me.button1)
        Me.panel1.Controls.Add(Me.tvSymbols)
        Me.panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel1.Location = New System.Drawing.Point(0, 0)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(205, 590)
        Me.panel1.TabIndex = 2
        AddHandler Me.panel1.Paint, AddressOf Me.panel1_Paint
        AddHandler Me.panel1.MouseDown, AddressOf Me.panel1_MouseDown
        AddHandler Me.panel1.MouseEnter, AddressOf Me.panel1_MouseEnter
        AddHandler Me.panel1.MouseMove, AddressOf Me.panel1_MouseMove
        AddHandler Me.panel1.MouseUp, AddressOf Me.panel1_MouseUp
        '
        'button1
        '
        Me.button1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.button1.Location = New System.Drawing.Point(176, 3)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(11, 11)
        Me.button1.TabIndex = 6
        Me.button1.UseVisualStyleBackColor = True
        AddHandler Me.button1.Click, AddressOf Me.button1_Click
        AddHandler Me.button1.Paint, AddressOf Me.button1_Paint
        AddHandler Me.button1.MouseDown, AddressOf Me.button1_MouseDown
        AddHandler Me.button1.MouseUp, AddressOf Me.button1_MouseUp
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
        Me.Controls.Add(Me.panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "SymbolList"
        Me.ShowInTaskbar = False
        AddHandler Me.Activated, AddressOf Me.SymbolList_Activated
        AddHandler Me.FormClosing, AddressOf Me.SymbolList_FormClosing
        AddHandler Me.Load, AddressOf Me.SymbolList_Load
        AddHandler Me.Resize, AddressOf Me.SymbolList_Resize
        Me.cmsTreeView.ResumeLayout(False)
        Me.panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace

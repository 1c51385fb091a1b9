Namespace App.Commands
Partial Class MainForm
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.msTop = New System.Windows.Forms.MenuStrip()
        Me.tsmiFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiQuit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiRedo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiAddView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiEditView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDeleteView = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTool = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSymbolImporter = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiImportNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOthers = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiEnvironment = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiAboutUs = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmbView = New System.Windows.Forms.ComboBox()
        Me.contextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiCopyDisplayName1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCopyDisplayName2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.miAddConnector = New System.Windows.Forms.ToolStripMenuItem()
        Me.miExpand = New System.Windows.Forms.ToolStripMenuItem()
        Me.miCollapse = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDeletePartial = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDeletePerfect = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiDeleteConnector = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.btnSymbolList = New System.Windows.Forms.Button()
        Me.btnPalette = New System.Windows.Forms.Button()
        Me.scVertical = New System.Windows.Forms.SplitContainer()
        Me.statusStrip = New System.Windows.Forms.StatusStrip()
        Me.tssExplain = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pb = New System.Windows.Forms.PictureBox()
        Me.scHorizontal = New System.Windows.Forms.SplitContainer()
        Me.tvNodes = New System.Windows.Forms.TreeView()
        Me.panel3 = New System.Windows.Forms.Panel()
        Me.label2 = New System.Windows.Forms.Label()
        Me.tc = New System.Windows.Forms.TabControl()
        Me.tpBasicInfo = New System.Windows.Forms.TabPage()
        Me.dgvBasic = New System.Windows.Forms.DataGridView()
        Me.tpFile = New System.Windows.Forms.TabPage()
        Me.tpConnector = New System.Windows.Forms.TabPage()
        Me.dgvConnector = New System.Windows.Forms.DataGridView()
        Me.tpView = New System.Windows.Forms.TabPage()
        Me.dgvView = New System.Windows.Forms.DataGridView()
        Me.panel2 = New System.Windows.Forms.Panel()
        Me.label1 = New System.Windows.Forms.Label()
        Me.tmrEdgeScroll = New System.Windows.Forms.Timer(Me.components)
        Me.msTop.SuspendLayout()
        Me.contextMenuStrip1.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        CType(Me.scVertical, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scVertical.Panel1.SuspendLayout()
        Me.scVertical.Panel2.SuspendLayout()
        Me.scVertical.SuspendLayout()
        Me.statusStrip.SuspendLayout()
        CType(Me.pb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.scHorizontal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scHorizontal.Panel1.SuspendLayout()
        Me.scHorizontal.Panel2.SuspendLayout()
        Me.scHorizontal.SuspendLayout()
        Me.panel3.SuspendLayout()
        Me.tc.SuspendLayout()
        Me.tpBasicInfo.SuspendLayout()
        CType(Me.dgvBasic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpConnector.SuspendLayout()
        CType(Me.dgvConnector, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpView.SuspendLayout()
        CType(Me.dgvView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'msTop
        '
        Me.msTop.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiFile, Me.tsmiEdit, Me.tsmiView, Me.tsmiTool, Me.tsmiOthers})
        Me.msTop.Location = New System.Drawing.Point(0, 0)
        Me.msTop.Name = "msTop"
        Me.msTop.Size = New System.Drawing.Size(1109, 24)
        Me.msTop.TabIndex = 1
        Me.msTop.Text = "menuStrip1"
        '
        'tsmiFile
        '
        Me.tsmiFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiNew, Me.tsmiOpen, Me.toolStripSeparator2, Me.tsmiSave, Me.tsmiSaveAs, Me.toolStripSeparator1, Me.tsmiQuit})
        Me.tsmiFile.Name = "tsmiFile"
        Me.tsmiFile.Size = New System.Drawing.Size(51, 20)
        Me.tsmiFile.Text = "ファイル"
        '
        'tsmiNew
        '
        Me.tsmiNew.Name = "tsmiNew"
        Me.tsmiNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.tsmiNew.Size = New System.Drawing.Size(133, 22)
        Me.tsmiNew.Text = "新規"
        '
        'tsmiOpen
        '
        Me.tsmiOpen.Name = "tsmiOpen"
        Me.tsmiOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.tsmiOpen.Size = New System.Drawing.Size(133, 22)
        Me.tsmiOpen.Text = "開く"
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(130, 6)
        '
        'tsmiSave
        '
        Me.tsmiSave.Name = "tsmiSave"
        Me.tsmiSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.tsmiSave.Size = New System.Drawing.Size(133, 22)
        Me.tsmiSave.Text = "保存"
        '
        'tsmiSaveAs
        '
        Me.tsmiSaveAs.Name = "tsmiSaveAs"
        Me.tsmiSaveAs.Size = New System.Drawing.Size(133, 22)
        Me.tsmiSaveAs.Text = "別名で保存"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(130, 6)
        '
        'tsmiQuit
        '
        Me.tsmiQuit.Name = "tsmiQuit"
        Me.tsmiQuit.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.tsmiQuit.Size = New System.Drawing.Size(133, 22)
        Me.tsmiQuit.Text = "終了"
        '
        'tsmiEdit
        '
        Me.tsmiEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiUndo, Me.tsmiRedo})
        Me.tsmiEdit.Name = "tsmiEdit"
        Me.tsmiEdit.Size = New System.Drawing.Size(41, 20)
        Me.tsmiEdit.Text = "編集"
        '
        'tsmiUndo
        '
        Me.tsmiUndo.Name = "tsmiUndo"
        Me.tsmiUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.tsmiUndo.Size = New System.Drawing.Size(150, 22)
        Me.tsmiUndo.Text = "元に戻す"
        '
        'tsmiRedo
        '
        Me.tsmiRedo.Name = "tsmiRedo"
        Me.tsmiRedo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.tsmiRedo.Size = New System.Drawing.Size(150, 22)
        Me.tsmiRedo.Text = "やり直し"
        '
        'tsmiView
        '
        Me.tsmiView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAddView, Me.tsmiEditView, Me.tsmiDeleteView})
        Me.tsmiView.Name = "tsmiView"
        Me.tsmiView.Size = New System.Drawing.Size(43, 20)
        Me.tsmiView.Text = "ビュー"
        '
        'tsmiAddView
        '
        Me.tsmiAddView.Name = "tsmiAddView"
        Me.tsmiAddView.Size = New System.Drawing.Size(94, 22)
        Me.tsmiAddView.Text = "追加"
        '
        'tsmiEditView
        '
        Me.tsmiEditView.Name = "tsmiEditView"
        Me.tsmiEditView.Size = New System.Drawing.Size(94, 22)
        Me.tsmiEditView.Text = "編集"
        '
        'tsmiDeleteView
        '
        Me.tsmiDeleteView.Name = "tsmiDeleteView"
        Me.tsmiDeleteView.Size = New System.Drawing.Size(94, 22)
        Me.tsmiDeleteView.Text = "削除"
        '
        'tsmiTool
        '
        Me.tsmiTool.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiSymbolImporter, Me.tsmiImportNode})
        Me.tsmiTool.Name = "tsmiTool"
        Me.tsmiTool.Size = New System.Drawing.Size(46, 20)
        Me.tsmiTool.Text = "ツール"
        '
        'tsmiSymbolImporter
        '
        Me.tsmiSymbolImporter.Name = "tsmiSymbolImporter"
        Me.tsmiSymbolImporter.Size = New System.Drawing.Size(177, 22)
        Me.tsmiSymbolImporter.Text = "オブジェクトのインポート"
        '
        'tsmiImportNode
        '
        Me.tsmiImportNode.Name = "tsmiImportNode"
        Me.tsmiImportNode.Size = New System.Drawing.Size(177, 22)
        Me.tsmiImportNode.Text = "ノードのインポート"
        '
        'tsmiOthers
        '
        Me.tsmiOthers.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiEnvironment, Me.toolStripSeparator3, Me.tsmiAboutUs})
        Me.tsmiOthers.Name = "tsmiOthers"
        Me.tsmiOthers.Size = New System.Drawing.Size(48, 20)
        Me.tsmiOthers.Text = "その他"
        '
        'tsmiEnvironment
        '
        Me.tsmiEnvironment.Name = "tsmiEnvironment"
        Me.tsmiEnvironment.Size = New System.Drawing.Size(139, 22)
        Me.tsmiEnvironment.Text = "設定"
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        Me.toolStripSeparator3.Size = New System.Drawing.Size(136, 6)
        '
        'tsmiAboutUs
        '
        Me.tsmiAboutUs.Name = "tsmiAboutUs"
        Me.tsmiAboutUs.Size = New System.Drawing.Size(139, 22)
        Me.tsmiAboutUs.Text = "Nascaについて"
        '
        'cmbView
        '
        Me.cmbView.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbView.FormattingEnabled = True
        Me.cmbView.Location = New System.Drawing.Point(4, 5)
        Me.cmbView.Name = "cmbView"
        Me.cmbView.Size = New System.Drawing.Size(199, 20)
        Me.cmbView.TabIndex = 2
        '
        'contextMenuStrip1
        '
        Me.contextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiCopyDisplayName1, Me.tsmiCopyDisplayName2, Me.toolStripSeparator4, Me.miAddConnector, Me.miExpand, Me.miCollapse, Me.tsmiDelete, Me.tsmiDeleteConnector})
        Me.contextMenuStrip1.Name = "contextMenuStrip1"
        Me.contextMenuStrip1.Size = New System.Drawing.Size(219, 164)
        '
        'tsmiCopyDisplayName1
        '
        Me.tsmiCopyDisplayName1.Name = "tsmiCopyDisplayName1"
        Me.tsmiCopyDisplayName1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.tsmiCopyDisplayName1.Size = New System.Drawing.Size(218, 22)
        Me.tsmiCopyDisplayName1.Text = "表示名１をコピー"
        '
        'tsmiCopyDisplayName2
        '
        Me.tsmiCopyDisplayName2.Name = "tsmiCopyDisplayName2"
        Me.tsmiCopyDisplayName2.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.tsmiCopyDisplayName2.Size = New System.Drawing.Size(218, 22)
        Me.tsmiCopyDisplayName2.Text = "表示名２をコピー"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        Me.toolStripSeparator4.Size = New System.Drawing.Size(215, 6)
        '
        'miAddConnector
        '
        Me.miAddConnector.Name = "miAddConnector"
        Me.miAddConnector.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.miAddConnector.Size = New System.Drawing.Size(218, 22)
        Me.miAddConnector.Text = "コネクタの追加"
        '
        'miExpand
        '
        Me.miExpand.Name = "miExpand"
        Me.miExpand.Size = New System.Drawing.Size(218, 22)
        Me.miExpand.Text = "展開"
        '
        'miCollapse
        '
        Me.miCollapse.Name = "miCollapse"
        Me.miCollapse.Size = New System.Drawing.Size(218, 22)
        Me.miCollapse.Text = "閉じる"
        '
        'tsmiDelete
        '
        Me.tsmiDelete.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiDeletePartial, Me.tsmiDeletePerfect})
        Me.tsmiDelete.Name = "tsmiDelete"
        Me.tsmiDelete.Size = New System.Drawing.Size(218, 22)
        Me.tsmiDelete.Text = "削除"
        '
        'tsmiDeletePartial
        '
        Me.tsmiDeletePartial.Name = "tsmiDeletePartial"
        Me.tsmiDeletePartial.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.tsmiDeletePartial.Size = New System.Drawing.Size(194, 22)
        Me.tsmiDeletePartial.Text = "現在のビューから削除"
        '
        'tsmiDeletePerfect
        '
        Me.tsmiDeletePerfect.Name = "tsmiDeletePerfect"
        Me.tsmiDeletePerfect.ShortcutKeys = CType((System.Windows.Forms.Keys.Shift Or System.Windows.Forms.Keys.Delete), System.Windows.Forms.Keys)
        Me.tsmiDeletePerfect.Size = New System.Drawing.Size(194, 22)
        Me.tsmiDeletePerfect.Text = "完全に削除"
        '
        'tsmiDeleteConnector
        '
        Me.tsmiDeleteConnector.Name = "tsmiDeleteConnector"
        Me.tsmiDeleteConnector.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.tsmiDeleteConnector.Size = New System.Drawing.Size(218, 22)
        Me.tsmiDeleteConnector.Text = "削除"
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.btnSymbolList)
        Me.pnlTop.Controls.Add(Me.btnPalette)
        Me.pnlTop.Controls.Add(Me.cmbView)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 24)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(1109, 29)
        Me.pnlTop.TabIndex = 4
        '
        'btnSymbolList
        '
        Me.btnSymbolList.Image = CType(resources.GetObject("btnSymbolList.Image"), System.Drawing.Image)
        Me.btnSymbolList.Location = New System.Drawing.Point(238, 3)
        Me.btnSymbolList.Name = "btnSymbolList"
        Me.btnSymbolList.Size = New System.Drawing.Size(24, 24)
        Me.btnSymbolList.TabIndex = 5
        Me.btnSymbolList.UseVisualStyleBackColor = True
        '
        'btnPalette
        '
        Me.btnPalette.Image = CType(resources.GetObject("btnPalette.Image"), System.Drawing.Image)
        Me.btnPalette.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnPalette.Location = New System.Drawing.Point(208, 3)
        Me.btnPalette.Name = "btnPalette"
        Me.btnPalette.Size = New System.Drawing.Size(24, 24)
        Me.btnPalette.TabIndex = 3
        Me.btnPalette.UseVisualStyleBackColor = True
        '
        'scVertical
        '
        Me.scVertical.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scVertical.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.scVertical.Location = New System.Drawing.Point(0, 53)
        Me.scVertical.Name = "scVertical"
        '
        'scVertical.Panel1
        '
        Me.scVertical.Panel1.Controls.Add(Me.statusStrip)
        Me.scVertical.Panel1.Controls.Add(Me.pb)
        '
        'scVertical.Panel2
        '
        Me.scVertical.Panel2.Controls.Add(Me.scHorizontal)
        Me.scVertical.Size = New System.Drawing.Size(1109, 642)
        Me.scVertical.SplitterDistance = 829
        Me.scVertical.TabIndex = 5
        '
        'statusStrip
        '
        Me.statusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tssExplain})
        Me.statusStrip.Location = New System.Drawing.Point(0, 620)
        Me.statusStrip.Name = "statusStrip"
        Me.statusStrip.Size = New System.Drawing.Size(829, 22)
        Me.statusStrip.TabIndex = 1
        Me.statusStrip.Text = "statusStrip1"
        '
        'tssExplain
        '
        Me.tssExplain.Name = "tssExplain"
        Me.tssExplain.Size = New System.Drawing.Size(0, 17)
        '
        'pb
        '
        Me.pb.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pb.Location = New System.Drawing.Point(0, 0)
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(829, 642)
        Me.pb.TabIndex = 0
        Me.pb.TabStop = False
        '
        'scHorizontal
        '
        Me.scHorizontal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scHorizontal.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.scHorizontal.Location = New System.Drawing.Point(0, 0)
        Me.scHorizontal.Name = "scHolizonal"
        Me.scHorizontal.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scHorizontal.Panel1
        '
        Me.scHorizontal.Panel1.Controls.Add(Me.tvNodes)
        Me.scHorizontal.Panel1.Controls.Add(Me.panel3)
        '
        'scHorizontal.Panel2
        '
        Me.scHorizontal.Panel2.Controls.Add(Me.tc)
        Me.scHorizontal.Panel2.Controls.Add(Me.panel2)
        Me.scHorizontal.Size = New System.Drawing.Size(276, 642)
        Me.scHorizontal.SplitterDistance = 227
        Me.scHorizontal.TabIndex = 0
        '
        'tvNodes
        '
        Me.tvNodes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvNodes.ItemHeight = 18
        Me.tvNodes.Location = New System.Drawing.Point(0, 19)
        Me.tvNodes.Name = "tvNodes"
        Me.tvNodes.ShowRootLines = False
        Me.tvNodes.Size = New System.Drawing.Size(276, 208)
        Me.tvNodes.TabIndex = 0
        '
        'panel3
        '
        Me.panel3.BackColor = System.Drawing.SystemColors.Control
        Me.panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panel3.Controls.Add(Me.label2)
        Me.panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.panel3.Location = New System.Drawing.Point(0, 0)
        Me.panel3.Name = "panel3"
        Me.panel3.Size = New System.Drawing.Size(276, 19)
        Me.panel3.TabIndex = 4
        '
        'label2
        '
        Me.label2.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.label2.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.label2.Location = New System.Drawing.Point(0, 0)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(274, 17)
        Me.label2.TabIndex = 1
        Me.label2.Text = "ノードリスト"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tc
        '
        Me.tc.Controls.Add(Me.tpBasicInfo)
        Me.tc.Controls.Add(Me.tpFile)
        Me.tc.Controls.Add(Me.tpConnector)
        Me.tc.Controls.Add(Me.tpView)
        Me.tc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tc.Location = New System.Drawing.Point(0, 19)
        Me.tc.Name = "tc"
        Me.tc.SelectedIndex = 0
        Me.tc.Size = New System.Drawing.Size(276, 392)
        Me.tc.TabIndex = 0
        '
        'tpBasicInfo
        '
        Me.tpBasicInfo.Controls.Add(Me.dgvBasic)
        Me.tpBasicInfo.Location = New System.Drawing.Point(4, 21)
        Me.tpBasicInfo.Name = "tpBasicInfo"
        Me.tpBasicInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.tpBasicInfo.Size = New System.Drawing.Size(268, 367)
        Me.tpBasicInfo.TabIndex = 0
        Me.tpBasicInfo.Text = "基本情報"
        Me.tpBasicInfo.UseVisualStyleBackColor = True
        '
        'dgvBasic
        '
        Me.dgvBasic.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvBasic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvBasic.Location = New System.Drawing.Point(3, 3)
        Me.dgvBasic.Name = "dgvBasic"
        Me.dgvBasic.RowTemplate.Height = 21
        Me.dgvBasic.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvBasic.Size = New System.Drawing.Size(262, 361)
        Me.dgvBasic.TabIndex = 2
        '
        'tpFile
        '
        Me.tpFile.Location = New System.Drawing.Point(4, 21)
        Me.tpFile.Name = "tpFile"
        Me.tpFile.Padding = New System.Windows.Forms.Padding(3)
        Me.tpFile.Size = New System.Drawing.Size(268, 367)
        Me.tpFile.TabIndex = 1
        Me.tpFile.Text = "ファイル"
        Me.tpFile.UseVisualStyleBackColor = True
        '
        'tpConnector
        '
        Me.tpConnector.Controls.Add(Me.dgvConnector)
        Me.tpConnector.Location = New System.Drawing.Point(4, 21)
        Me.tpConnector.Name = "tpConnector"
        Me.tpConnector.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConnector.Size = New System.Drawing.Size(268, 367)
        Me.tpConnector.TabIndex = 3
        Me.tpConnector.Text = "コネクタ"
        Me.tpConnector.UseVisualStyleBackColor = True
        '
        'dgvConnector
        '
        Me.dgvConnector.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvConnector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvConnector.Location = New System.Drawing.Point(3, 3)
        Me.dgvConnector.Name = "dgvConnector"
        Me.dgvConnector.RowTemplate.Height = 21
        Me.dgvConnector.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvConnector.Size = New System.Drawing.Size(262, 361)
        Me.dgvConnector.TabIndex = 2
        '
        'tpView
        '
        Me.tpView.Controls.Add(Me.dgvView)
        Me.tpView.Location = New System.Drawing.Point(4, 21)
        Me.tpView.Name = "tpView"
        Me.tpView.Padding = New System.Windows.Forms.Padding(3)
        Me.tpView.Size = New System.Drawing.Size(268, 367)
        Me.tpView.TabIndex = 2
        Me.tpView.Text = "ビュー"
        Me.tpView.UseVisualStyleBackColor = True
        '
        'dgvView
        '
        Me.dgvView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvView.Location = New System.Drawing.Point(3, 3)
        Me.dgvView.Name = "dgvView"
        Me.dgvView.RowTemplate.Height = 21
        Me.dgvView.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvView.Size = New System.Drawing.Size(262, 361)
        Me.dgvView.TabIndex = 2
        '
        'panel2
        '
        Me.panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panel2.Controls.Add(Me.label1)
        Me.panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.panel2.Location = New System.Drawing.Point(0, 0)
        Me.panel2.Name = "panel2"
        Me.panel2.Size = New System.Drawing.Size(276, 19)
        Me.panel2.TabIndex = 3
        '
        'label1
        '
        Me.label1.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.label1.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.label1.Location = New System.Drawing.Point(0, 0)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(274, 17)
        Me.label1.TabIndex = 1
        Me.label1.Text = "プロパティ"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tmrEdgeScroll
        '
        Me.tmrEdgeScroll.Interval = 40
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1109, 695)
        Me.Controls.Add(Me.scVertical)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.msTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.msTop
        Me.Name = "Main"
        Me.Text = "Brilenex"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.msTop.ResumeLayout(False)
        Me.msTop.PerformLayout()
        Me.contextMenuStrip1.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.scVertical.Panel1.ResumeLayout(False)
        Me.scVertical.Panel1.PerformLayout()
        Me.scVertical.Panel2.ResumeLayout(False)
        CType(Me.scVertical, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scVertical.ResumeLayout(False)
        Me.statusStrip.ResumeLayout(False)
        Me.statusStrip.PerformLayout()
        CType(Me.pb, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scHorizontal.Panel1.ResumeLayout(False)
        Me.scHorizontal.Panel2.ResumeLayout(False)
        CType(Me.scHorizontal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scHorizontal.ResumeLayout(False)
        Me.panel3.ResumeLayout(False)
        Me.tc.ResumeLayout(False)
        Me.tpBasicInfo.ResumeLayout(False)
        CType(Me.dgvBasic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpConnector.ResumeLayout(False)
        CType(Me.dgvConnector, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpView.ResumeLayout(False)
        CType(Me.dgvView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents msTop As System.Windows.Forms.MenuStrip
    Private WithEvents tsmiFile As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents cmbView As System.Windows.Forms.ComboBox
    Private WithEvents contextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Private WithEvents scVertical As System.Windows.Forms.SplitContainer
    Private WithEvents scHorizontal As System.Windows.Forms.SplitContainer
    Friend WithEvents tvNodes As System.Windows.Forms.TreeView
    Friend WithEvents tc As System.Windows.Forms.TabControl
    Private WithEvents tpBasicInfo As System.Windows.Forms.TabPage
    Private WithEvents tpFile As System.Windows.Forms.TabPage
    Private WithEvents tpView As System.Windows.Forms.TabPage
    Private WithEvents tpConnector As System.Windows.Forms.TabPage
    Friend WithEvents tmrEdgeScroll As System.Windows.Forms.Timer
    Private WithEvents btnPalette As System.Windows.Forms.Button
    Private WithEvents tsmiNew As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiOpen As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiSave As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiUndo As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiRedo As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents btnSymbolList As System.Windows.Forms.Button
    Private WithEvents panel2 As System.Windows.Forms.Panel
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents panel3 As System.Windows.Forms.Panel
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents tsmiEnvironment As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiAboutUs As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiOthers As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents pb As System.Windows.Forms.PictureBox
    Private WithEvents dgvBasic As System.Windows.Forms.DataGridView
    Private WithEvents dgvView As System.Windows.Forms.DataGridView
    Private WithEvents dgvConnector As System.Windows.Forms.DataGridView
    Private WithEvents tsmiCopyDisplayName1 As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiCopyDisplayName2 As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents miAddConnector As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miExpand As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miCollapse As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiDelete As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiDeletePartial As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiDeletePerfect As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsmiSaveAs As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents tsmiQuit As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiEdit As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiView As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiAddView As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiEditView As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiDeleteView As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents statusStrip As System.Windows.Forms.StatusStrip
    Private WithEvents tssExplain As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents tsmiTool As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiSymbolImporter As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiDeleteConnector As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsmiImportNode As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace

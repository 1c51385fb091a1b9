' Runs the main editor window: a canvas where the current view's nodes and connectors are drawn
' and edited with mouse tools, three property grids (view, selected node, selected connector), and
' the file, import, view and undo menus. Canvas mouse events pick a tool into m_currentTool, which
' then receives MouseDown, MouseMove and MouseUp and also paints the canvas; every mouse-up puts
' the resize tool back as the idle tool. Selection goes through SelectItem into the SelectedItem
' setter, which copies the element's values into the matching grid while grid events are switched
' off. Grid edits change the model live and become undoable commands on the UndoManager, either at
' once (checkboxes, combo) or when the cell is left (text). The shared Instance, the back and
' overlay buffers and the coordinate conversions are public for other code to draw and convert
' with.
Imports System.IO
Imports Brilenex.Container
Imports App.Model
Imports App.Files
Imports Tabs

Namespace App.Commands
Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Pixels the pointer may drift from the press point while the pan tool is active before the
    ''' press counts as a drag. With a press at x = 100, a move to 103 is still a click and 104 is a
    ''' drag. Only a click on empty canvas clears the selection in pb_MouseUp.
    ''' </summary>
    Private Const MoveTolerance As Integer = 3
    ''' <summary>
    ''' Share of a property grid's width given to the label column, with the value column taking the
    ''' rest, so a 200-pixel grid is split 60 and 140. MainForm_Load, the SelectedItem setter and
    ''' scVertical_SplitterMoved apply it.
    ''' </summary>
    Private Const LabelColumnRatio As Single = 0.3F

    ''' <summary>
    ''' このクラスのシングルトンインスタンス
    ''' </summary>
    Private Shared m_instance As MainForm

    ''' <summary>
    ''' このクラスのシングルトンインスタンス
    ''' </summary>
    Public Shared ReadOnly Property Instance() As MainForm
        Get
            ' Assigned in the constructor before InitializeComponent, so anything that reaches the
            ' form through Instance while the designer code runs already finds it.
            Return m_instance
        End Get
    End Property

    ''' <summary>
    ''' プログラム起動直後に、読み込まれた後に呼び出されるイベント
    ''' </summary>
    Public Event Ready As EventHandler

    ''' <summary>
    ''' The view being edited. The CurrentView setter keeps the tree, the graphics transforms and
    ''' the hit lists in step with it, but tsmiNew_Click sets this field to Nothing directly, which
    ''' bypasses that setter.
    ''' </summary>
    Private m_currentView As Brilenex.Container.View

    ''' <summary>
    ''' Back buffer and overlay buffer. ImageCreate disposes both and replaces them with
    ''' canvas-sized bitmaps on every resize or splitter move, so any reference held to an old one
    ''' is stale after that.
    ''' </summary>
    Private m_bmp As Bitmap
    Private m_bmp2 As Bitmap

    ''' <summary>
    ''' Graphics objects drawing into m_bmp and m_bmp2. Both carry the current view's transform,
    ''' which the CurrentView setter, ImageCreate and CenterViewIfSmall copy onto them. The
    ''' coordinate conversions read the transform of m_graph.
    ''' </summary>
    Private m_graph As Graphics
    Private m_graph2 As Graphics

    ''' <summary>
    ''' True while two or more node objects are selected in the current view.
    ''' UpdateMultipleSelection recomputes it after each selection change, and it can also be set
    ''' through MultipleNodesSelected.
    ''' </summary>
    Private m_multipleNodesSelected As Boolean

    ''' <summary>
    ''' m_currentTool receives every canvas mouse event and paints the canvas. m_savedTool remembers
    ''' the tool of a left drag, so tmrEdgeScroll_Tick can hand the drag back to it after borrowing
    ''' the pan tool for one scroll step.
    ''' </summary>
    Private m_currentTool As Tool
    Private m_savedTool As Tool

    ''' <summary>
    ''' Canvas point of the last press that opened the context menu. The menu's Opening handler and
    ''' the expand and collapse items hit-test this stored point again, not the menu's own position.
    ''' </summary>
    Private m_contextMenuPoint As Point
    ''' <summary>
    ''' Edge of the canvas the pointer reached during a left drag. pb_MouseMove sets it and each
    ''' edge-scroll timer tick reads it; None means no edge.
    ''' </summary>
    Private m_scrollDirection As AnchorSide
    Private m_selectedItem As DiagramElement

    ''' <summary>
    ''' True from the start of a grid cell edit until the cell or grid is left. While it is set,
    ''' undo and redo are ignored, and hovering over the canvas does not take focus away from the
    ''' grid.
    ''' </summary>
    Private m_isEditingGrid As Boolean
    ''' <summary>
    ''' Records whether a press handled by the pan tool has moved beyond MoveTolerance from the
    ''' press point m_pressX, m_pressY. pb_MouseDown resets it on each press.
    ''' </summary>
    Private m_mouseMoved As Boolean
    Private m_pressX As Integer
    Private m_pressY As Integer

    ''' <summary>
    ''' Tab groups for the three property grids. The SelectedItem setter activates one of them
    ''' through m_tabSwitcher, according to the type of the selected element.
    ''' </summary>
    Private m_tabSwitcher As TabSwitcher
    Private m_tabView As TabGroup
    Private m_tabBasic As TabGroup
    Private m_tabConnector As TabGroup

    ''' <summary>
    ''' Set while RefreshViewCombo selects a combo entry from code, so cmbView_SelectedIndexChanged
    ''' ignores that change and does not assign the view again.
    ''' </summary>
    Private m_updatingViewCombo As Boolean
    ''' <summary>
    ''' Gates wheel zoom in pb_MouseWheel. SetZoomEnabled changes it, and it starts True.
    ''' </summary>
    Private m_zoomEnabled As Boolean = True
    ''' <summary>
    ''' Value of a dgvBasic or dgvView cell when it was entered, shared by both grids. On leave it
    ''' is compared with the new value to decide whether an undo command is needed, and it is passed
    ''' to the command as the old value.
    ''' </summary>
    Private m_cellValueBefore As Object
    ''' <summary>
    ''' Centre of the selected node's comment frame, taken when a dgvBasic cell is entered and
    ''' passed to CommentTextCommand when the comment row is left.
    ''' </summary>
    Private m_frameCenterX As Single
    Private m_frameCenterY As Single
    ''' <summary>
    ''' Set by a left double-click in tvNodes, so that the expand or collapse the double-click would
    ''' also cause is cancelled once. BeforeExpand or BeforeCollapse clears the flag after using it,
    ''' and any other press clears it too.
    ''' </summary>
    Private m_suppressTreeToggle As Boolean

    ''' <summary>
    ''' Each tool field holds the shared instance of its class. The pan tool also supplies
    ''' PendingDeltaX and PendingDeltaY for ViewBounds, and CenterOn for the tree double-click.
    ''' </summary>
    Private m_panTool As PanTool = PanTool.Instance
    Private m_selectionTool As SelectionTool = SelectionTool.Instance
    Private m_selectionTool2 As SelectionTool2 = SelectionTool2.Instance
    Private m_resizeTool As ResizeTool = ResizeTool.Instance

    ''' <summary>
    ''' These are candidate lists for ElementAt, and they are cleared whenever the view changes.
    ''' </summary>
    Private m_nodeList As New ArrayList
    ''' <summary>
    ''' ElementAt searches HitNodes fully before HitConnectors and takes the first element whose
    ''' ShapeAt answers. A node therefore wins over a connector at the same point.
    ''' </summary>
    Private m_connectorList As New ArrayList

    ''' <summary>
    ''' 起動処理中はTrue
    ''' </summary>
    Private m_initializing As Boolean = True

    ''' <summary>
    ''' Switched off while code writes grid cells, in MainForm_Load and the SelectedItem setter.
    ''' Every grid handler returns early while it is False, so those writes are never taken for user
    ''' edits that change the model or record commands.
    ''' </summary>
    Private m_gridEventsEnabled As Boolean = True

    '読み込まれたファイル名
    Private Shared m_currentFilename As String = Nothing

    ''' <summary>
    ''' 描画先のgraphicsオブジェクトを取得する
    ''' </summary>
    Public ReadOnly Property BackBufferGraphicsProperty() As Graphics
        Get
            Return m_graph
        End Get
    End Property

    Public ReadOnly Property OverlayGraphicsProperty() As Graphics
        Get
            Return m_graph2
        End Get
    End Property

    Public ReadOnly Property BackBufferProperty() As Bitmap
        Get
            Return m_bmp
        End Get
    End Property

    Public ReadOnly Property OverlayBufferProperty() As Bitmap
        Get
            Return m_bmp2
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list itself, so a caller that adds or clears candidates changes what
    ''' ElementAt searches.
    ''' </summary>
    Public ReadOnly Property HitNodes() As ArrayList
        Get
            Return m_nodeList
        End Get
    End Property

    Public ReadOnly Property HitConnectors() As ArrayList
        Get
            Return m_connectorList
        End Get
    End Property

    Public Property MultipleNodesSelected() As Boolean
        Get
            Return m_multipleNodesSelected
        End Get
        Set(ByVal value As Boolean)
            m_multipleNodesSelected = value
        End Set
    End Property

    ''' <summary>
    ''' 描画範囲の、作業空間上での座標を返す
    ''' </summary>
    Public ReadOnly Property ViewBounds() As RectangleF
        Get
            ' The visible area in workspace terms: the pan tool's pending offsets, negated, give
            ' the origin, and the form's width and height give the size, with no zoom applied. A
            ' pending offset of (30, -20) gives a rectangle starting at (-30, 20).
            Return New RectangleF(-1.0F * m_panTool.PendingDeltaX, -1.0F * m_panTool.PendingDeltaY, CSng(Me.Width), CSng(Me.Height))
        End Get
    End Property

    ''' <summary>
    ''' Setting it updates the view's own Selection and fills the grid that fits the element's type.
    ''' It does nothing until MainForm_Load has finished building the grids.
    ''' </summary>
    Public Property SelectedItem() As DiagramElement
        Get
            Return m_selectedItem
        End Get
        Set(ByVal value As DiagramElement)

            If m_initializing Then
                Exit Property
            End If

            m_selectedItem = value
            CurrentView.Selection = value
            ' Grid events stay off during the cell writes below. Otherwise each assigned cell
            ' would raise CellValueChanged, which would change the node or record a command.
            m_gridEventsEnabled = False

            ' A LabelShape also takes this branch. SelectedNode then returns its CurrentNode, so
            ' the grid shows the node that the label belongs to.
            If TypeOf m_selectedItem Is ImageObject OrElse TypeOf m_selectedItem Is LabelShape Then

                Dim node As ImageObject = SelectedNode
                ' Clearing the current cell first means no cell is being edited while its value is
                ' replaced.
                Me.dgvBasic.CurrentCell = Nothing
                Me.dgvBasic.Item(1, 0).Value = node.Text
                Me.dgvBasic.Item(1, 1).Value = node.UseLabel
                Me.dgvBasic.Item(1, 2).Value = node.Label
                Me.dgvBasic.Item(1, 3).Value = node.Subtitle
                Me.dgvBasic.Item(1, 4).Value = node.Visible
                Me.dgvBasic.Item(1, 5).Value = node.Frame.Enabled
                Me.dgvBasic.Item(1, 6).Value = node.Frame.Text

                ' When UseLabel is set, display name 1 is shown greyed and read-only.
                ' dgvBasic_CellValueChanged applies the same rule again when row 1 is toggled.
                If node.UseLabel Then
                    Me.dgvBasic.Item(1, 2).Style.BackColor = Color.LightGray
                    Me.dgvBasic.Item(1, 2).ReadOnly = True
                Else
                    Me.dgvBasic.Item(1, 2).Style.BackColor = Color.White
                    Me.dgvBasic.Item(1, 2).ReadOnly = False
                End If

                m_tabSwitcher.ActivateGroup(m_tabBasic)
                ' The columns are re-split on every selection so they follow the grid's current
                ' width; a 250-pixel grid becomes 75 and 175.
                Me.dgvBasic.Columns.Item(0).Width = CInt(Fix(Me.dgvBasic.Width * LabelColumnRatio))
                Me.dgvBasic.Columns.Item(1).Width = Me.dgvBasic.Width - Me.dgvBasic.Columns.Item(0).Width

            ElseIf TypeOf m_selectedItem Is Connector Then

                ' Shows the start and end arrow flags. For an invisible connector both rows are
                ' greyed and read-only, which matches pb_MouseDoubleClick: it toggles arrows only
                ' on visible connectors.
                Dim conn As Connector = TryCast(m_selectedItem, Connector)
                Me.dgvConnector.Item(1, 0).Value = conn.StartEnd.IsFilled
                Me.dgvConnector.Item(1, 1).Value = conn.EndEnd.IsFilled

                If conn.Visible Then
                    Me.dgvConnector.Item(1, 0).Style.BackColor = Color.White
                    Me.dgvConnector.Item(1, 1).Style.BackColor = Color.White
                    Me.dgvConnector.Item(1, 0).ReadOnly = False
                    Me.dgvConnector.Item(1, 1).ReadOnly = False
                Else
                    Me.dgvConnector.Item(1, 0).Style.BackColor = Color.LightGray
                    Me.dgvConnector.Item(1, 1).Style.BackColor = Color.LightGray
                    Me.dgvConnector.Item(1, 0).ReadOnly = True
                    Me.dgvConnector.Item(1, 1).ReadOnly = True
                End If

                m_tabSwitcher.ActivateGroup(m_tabConnector)
                Me.dgvConnector.Columns.Item(0).Width = CInt(Fix(Me.dgvConnector.Width * LabelColumnRatio))
                Me.dgvConnector.Columns.Item(1).Width = Me.dgvConnector.Width - Me.dgvConnector.Columns.Item(0).Width

            Else

                ' Ending the edit first drops Mono's editing control, which would keep showing the
                ' previous view's mode. With no current cell, the next click raises CellEnter again.
                Me.dgvView.CancelEdit()
                Me.dgvView.CurrentCell = Nothing
                ' Nothing, a link that is not a Connector, or any other element ends up here and
                ' shows the current view's title and display mode.
                Me.dgvView.Item(1, 0).Value = Instance.CurrentView.Title
                Me.dgvView.Item(1, 1).Value = Instance.CurrentView.Background
                m_tabSwitcher.ActivateGroup(m_tabView)
                Me.dgvView.Columns.Item(0).Width = CInt(Fix(Me.dgvView.Width * LabelColumnRatio))
                Me.dgvView.Columns.Item(1).Width = Me.dgvView.Width - Me.dgvView.Columns.Item(0).Width

            End If

            ' Turned back on after whichever branch ran, so user edits in the grids are handled
            ' again from here on.
            m_gridEventsEnabled = True

        End Set
    End Property

    ''' <summary>
    ''' 現在のビュー
    ''' </summary>
    Public Property CurrentView() As Brilenex.Container.View
        Get
            Return m_currentView
        End Get
        Set(ByVal value As Brilenex.Container.View)

            ' Assigning the view that is already current returns at once. The new value must not
            ' be Nothing, and the back and overlay graphics must already exist, because both are
            ' used below without a check.
            If m_currentView Is value Then
                Exit Property
            End If

            m_currentView = value
            m_currentView.MarkLinksDirty()
            BackBufferGraphicsProperty.Transform = CurrentView.Transform
            OverlayGraphicsProperty.Transform = CurrentView.Transform

            ' The tree is rebuilt so that it shows only the new view's root node.
            Me.tvNodes.Nodes.Clear()
            Me.tvNodes.Nodes.Add(m_currentView.RootNode)

            ' Item is cleared on every LabelNode in the registry groups. Each node of the new view
            ' then points its Data.Item back at itself, so any entry this loop does not reach
            ' stays Nothing.
            For Each group As SortedList In ObjectRegistry.Current.Groups
                For Each labelNode As LabelNode In group.Values
                    labelNode.Item = Nothing
                Next
            Next

            For Each node As ImageObject In m_currentView.Nodes.Values
                node.Data.Item = node
                ' Each node's Tag takes the view's background, as pb_DragDrop also does for a
                ' newly dropped node.
                node.Tag = m_currentView.Background
            Next

            HitNodes.Clear()
            HitConnectors.Clear()

        End Set
    End Property

    Public ReadOnly Property SelectedElement() As ConnectorNodeBase
        Get
            ' Nothing unless the primary selection is a ConnectorNodeBase. SelectedConnector below
            ' follows the same pattern for Connector.
            Dim element As ConnectorNodeBase = Nothing
            If TypeOf m_selectedItem Is ConnectorNodeBase Then
                element = TryCast(m_selectedItem, ConnectorNodeBase)
            End If
            Return element
        End Get
    End Property

    Public ReadOnly Property SelectedNode() As ImageObject
        Get
            Dim node As ImageObject = Nothing
            ' An ImageObject is returned as it is, a LabelShape gives the node behind it through
            ' CurrentNode, and anything else gives Nothing, which dgvBasic_CellEnter checks for.
            If TypeOf m_selectedItem Is ImageObject Then
                node = TryCast(m_selectedItem, ImageObject)
            ElseIf TypeOf SelectedElement Is LabelShape Then
                node = DirectCast(SelectedElement, LabelShape).CurrentNode
            End If
            Return node
        End Get
    End Property

    Private ReadOnly Property SelectedConnector() As Connector
        Get
            Dim conn As Connector = Nothing
            If TypeOf m_selectedItem Is Connector Then
                conn = TryCast(m_selectedItem, Connector)
            End If
            Return conn
        End Get
    End Property

    Public ReadOnly Property CanvasWidth() As Integer
        Get
            Return pb.Width
        End Get
    End Property

    Public ReadOnly Property CanvasHeight() As Integer
        Get
            Return pb.Height
        End Get
    End Property

    ''' <summary>
    ''' Integer division, so an odd width of 801 gives a centre of 400.
    ''' </summary>
    Public ReadOnly Property CanvasCenterX() As Integer
        Get
            Return pb.Width \ 2
        End Get
    End Property

    Public ReadOnly Property CanvasCenterY() As Integer
        Get
            Return pb.Height \ 2
        End Get
    End Property

    ''' <summary>
    ''' 元に戻す・やり直しの対象があればTrue
    ''' </summary>
    Private ReadOnly Property HasChanges() As Boolean
        Get
            ' True while either undo stack holds anything, so after undoing every step the redo
            ' entries still keep it True. SaveFile, ReadFile, tsmiNew_Click and MainForm_Load
            ' clear the UndoManager, which makes it False.
            Dim changed As Boolean = False
            If UndoManager.UndoCount = 0 AndAlso UndoManager.RedoCount = 0 Then
                changed = False
            Else
                changed = True
            End If
            Return changed
        End Get
    End Property

    Public Sub New()

        ' Each construction overwrites the shared instance, so Instance always refers to the form
        ' created last.
        m_instance = Me

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        '一瞬見えないようにする。起動と同時に最大化して表示することで上に表示するため。
        Me.Opacity = 0

    End Sub

    ''' <summary>
    ''' Startup order matters. The first view is created and then removed from the undo history; the
    ''' tools, tab groups and buffers are set up; the grids are filled with events off; and only
    ''' then is m_initializing cleared, so that RefreshViewCombo and the SelectedItem setter start
    ''' working.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        '最初のビュー
        Dim createView As UndoableCommand = New CreateViewCommand("新規ビュー1", Brilenex.Container.View.DefaultWidth, Brilenex.Container.View.DefaultHeight)
        ' Clearing the UndoManager right after creating the view means the starting view cannot be
        ' undone, and HasChanges starts False.
        createView.Execute()
        UndoManager.Clear()

        ' The resize tool is the idle tool. pb_MouseUp, ImageCreate and the edge-scroll timer all
        ' return to it, and wheel zoom is accepted only while it is current.
        m_currentTool = m_resizeTool

        Me.pb.AllowDrop = True

        '終始、このアイコンを保持し続ける。
        Dim nodeIcon As Image = ControllerIcons.AppIcon16

        ' The tree's image list holds the registry's small icons with the application icon
        ' appended after them, so that icon's index equals the number of registry icons.
        Me.tvNodes.ImageList = ObjectRegistry.BuildImageList(IconSize.Small)
        Me.tvNodes.ImageList.Images.Add(nodeIcon)

        Me.m_tabView = New TabGroup(New TabPage() {Me.tpView})
        Me.m_tabBasic = New TabGroup(New TabPage() {Me.tpBasicInfo})
        Me.m_tabConnector = New TabGroup(New TabPage() {Me.tpConnector})

        Me.m_tabSwitcher = New TabSwitcher(Me.tc, New TabGroup() {Me.m_tabBasic, Me.m_tabConnector})

        'ビットマップにグラフィック化の準備
        ImageCreate()

        '常に上に表示するため、オーナーに追加する。
        PaletteForm.Instance.TopMost = True
        ' The palette and symbol-list windows become owned, always-on-top windows of this form.
        ' MainForm_Deactivate drops TopMost on each one that does not have focus.
        Me.AddOwnedForm(PaletteForm.Instance)
        SymbolListForm.Instance.TopMost = True
        Me.AddOwnedForm(SymbolListForm.Instance)

        'データグリッドビューをセッティング
        ' The rows are built by code, so grid events stay off; Mono begins an edit as rows are added,
        ' which leaving the current cell ends.
        m_gridEventsEnabled = False
        Me.dgvBasic.RowHeadersVisible = False
        Me.dgvBasic.AllowUserToAddRows = False
        ' EditOnEnter starts an edit as soon as a cell becomes current. That raises CellBeginEdit,
        ' which locks the rest of the window while the grid is being edited.
        Me.dgvBasic.EditMode = DataGridViewEditMode.EditOnEnter

        Me.dgvBasic.Columns.Add("Property", "属性")
        Me.dgvBasic.Columns.Add("Value", "値")

        Me.dgvBasic.Rows.Clear()
        ' The row order is fixed, and the SelectedItem setter and the dgvBasic handlers address
        ' rows by index. 0 is the full name, 1 the flag that uses the full name as display name 1,
        ' and 2 is display name 1. 3 is display name 2 (Subtitle), 4 shows the node (Visible), 5 shows
        ' the comment (Frame.Enabled) and 6 is the comment text. Reordering these rows means
        ' updating every Select Case on e.RowIndex.
        Me.dgvBasic.Rows.Add(7)
        ' No cell is current after the rows are added, so the user's first click raises CellEnter
        ' and takes the before-value snapshot.
        Me.dgvBasic.CurrentCell = Nothing

        Me.dgvBasic.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells

        Me.dgvBasic.Columns.Item(0).ReadOnly = True
        Me.dgvBasic.Columns.Item(0).Width = CInt(Fix(Me.dgvBasic.ClientSize.Width * LabelColumnRatio))
        Me.dgvBasic.Columns.Item(0).SortMode = DataGridViewColumnSortMode.NotSortable
        Me.dgvBasic.Columns.Item(1).Width = Me.dgvBasic.ClientSize.Width - Me.dgvBasic.Columns.Item(0).Width
        Me.dgvBasic.Columns.Item(1).Resizable = DataGridViewTriState.[False]
        Me.dgvBasic.Columns.Item(1).SortMode = DataGridViewColumnSortMode.NotSortable

        Dim ct As New System.Windows.Forms.DataGridViewTextBoxCell
        ' Text cells accept 100 characters for the names, and 1000 for the comment in row 6,
        ' limited by the grid's text box.
        ct.MaxInputLength = 100
        Me.dgvBasic.Rows(0).Cells(0).Value = "完全名"
        Me.dgvBasic.Rows(0).Cells(1) = ct
        Me.dgvBasic.Rows(0).Resizable = DataGridViewTriState.[False]

        Dim c1 As New System.Windows.Forms.DataGridViewCheckBoxCell
        ' These starting checkbox values are only initial contents; the SelectedItem setter
        ' overwrites every value cell when a node is selected.
        c1.Value = True
        Me.dgvBasic.Rows(1).Cells(0).Value = "完全名を表示名とする"
        Me.dgvBasic.Rows(1).Cells(1) = c1
        Me.dgvBasic.Rows(1).Resizable = DataGridViewTriState.[False]

        Dim cl2 As New System.Windows.Forms.DataGridViewTextBoxCell
        cl2.MaxInputLength = 100
        Me.dgvBasic.Rows(2).Cells(0).Value = "表示名１"
        Me.dgvBasic.Rows(2).Cells(1) = cl2
        Me.dgvBasic.Rows(2).Resizable = DataGridViewTriState.[False]

        Dim cl3 As New System.Windows.Forms.DataGridViewTextBoxCell
        cl3.MaxInputLength = 100
        Me.dgvBasic.Rows(3).Cells(0).Value = "表示名２"
        Me.dgvBasic.Rows(3).Cells(1) = cl3
        Me.dgvBasic.Rows(3).Resizable = DataGridViewTriState.[False]

        Dim c2 As New System.Windows.Forms.DataGridViewCheckBoxCell
        c2.Value = False
        Me.dgvBasic.Rows(4).Cells(0).Value = "ノードを表示"
        Me.dgvBasic.Rows(4).Cells(1) = c2
        Me.dgvBasic.Rows(4).Resizable = DataGridViewTriState.[False]

        Dim c3 As New System.Windows.Forms.DataGridViewCheckBoxCell
        c3.Value = False
        Me.dgvBasic.Rows(5).Cells(0).Value = "コメントを表示"
        Me.dgvBasic.Rows(5).Cells(1) = c3
        Me.dgvBasic.Rows(5).Resizable = DataGridViewTriState.[False]

        Dim c4 As New System.Windows.Forms.DataGridViewTextBoxCell
        c4.MaxInputLength = 1000
        Me.dgvBasic.Rows(6).Cells(0).Value = "コメント"
        Me.dgvBasic.Rows(6).Cells(1) = c4
        ' The comment row wraps its text. AutoSizeRowsMode AllCells, together with
        ' AutoResizeRow(6) in dgvBasic_CellValueChanged, lets the row grow with its text.
        Me.dgvBasic.Rows(6).Cells(1).Style.WrapMode = DataGridViewTriState.[True]

        Me.dgvView.RowHeadersVisible = False
        Me.dgvView.AllowUserToAddRows = False
        Me.dgvView.EditMode = DataGridViewEditMode.EditOnEnter

        Me.dgvView.Columns.Add("Property", "属性")
        Me.dgvView.Columns.Add("Value", "値")

        Me.dgvView.Rows.Clear()
        ' In dgvView, row 0 is the view title and row 1 is the display mode.
        ' dgvView_CellValueChanged and dgvView_CellLeave both address the rows by these indexes.
        Me.dgvView.Rows.Add(2)

        Me.dgvView.Columns.Item(0).ReadOnly = True
        Me.dgvView.Columns.Item(0).Width = CInt(Fix(Me.dgvView.ClientSize.Width * LabelColumnRatio))
        Me.dgvView.Columns.Item(0).SortMode = DataGridViewColumnSortMode.NotSortable
        Me.dgvView.Columns.Item(1).Width = Me.dgvView.ClientSize.Width - Me.dgvView.Columns.Item(0).Width
        Me.dgvView.Columns.Item(1).Resizable = DataGridViewTriState.[False]
        Me.dgvView.Columns.Item(1).SortMode = DataGridViewColumnSortMode.NotSortable

        Dim c3vc As New System.Windows.Forms.DataGridViewTextBoxCell
        c3vc.MaxInputLength = 100
        Me.dgvView.Rows(0).Cells(0).Value = "ビュー名"
        Me.dgvView.Rows(0).Cells(1) = c3vc
        Me.dgvView.Rows(0).Resizable = DataGridViewTriState.[False]

        ' Each pair maps a caption to a DisplayMode. The combo cell stores the mode as its value
        ' (ValueMember Value) and shows the caption (DisplayMember Key), and
        ' dgvView_CellFormatting reads the same array back through DataSource.
        Dim pairs As KeyValuePair(Of String, DisplayMode)() = _
         New KeyValuePair(Of String, DisplayMode)() {New KeyValuePair(Of String, DisplayMode)("表示名１", DisplayMode.Name1), _
                                                     New KeyValuePair(Of String, DisplayMode)("表示名２", DisplayMode.Name2), _
                                                     New KeyValuePair(Of String, DisplayMode)("表示名１＋表示名２", DisplayMode.Name1And2)}

        Dim displayModeCell As New DataGridViewComboBoxCell()
        displayModeCell.DataSource = pairs
        displayModeCell.ValueMember = "Value"
        displayModeCell.DisplayMember = "Key"
        displayModeCell.Value = DisplayMode.Name1

        Me.dgvView.Rows(1).Cells(0).Value = "名称表示方法"
        Me.dgvView.Rows(1).Cells(1) = displayModeCell
        Me.dgvView.Rows(1).Resizable = DataGridViewTriState.[False]

        Me.dgvConnector.RowHeadersVisible = False
        Me.dgvConnector.AllowUserToAddRows = False
        Me.dgvConnector.EditMode = DataGridViewEditMode.EditOnEnter

        Me.dgvConnector.Columns.Add("Property", "属性")
        Me.dgvConnector.Columns.Add("Value", "値")

        Me.dgvConnector.Rows.Clear()
        ' In dgvConnector, row 0 is the start arrow and row 1 the end arrow. They are passed as
        ' byStart True and False to changeArrowOfConnector.
        Me.dgvConnector.Rows.Add(2)

        Me.dgvConnector.Columns.Item(0).ReadOnly = True
        Me.dgvConnector.Columns.Item(0).Width = CInt(Fix(Me.dgvConnector.ClientSize.Width * LabelColumnRatio))
        Me.dgvConnector.Columns.Item(0).SortMode = DataGridViewColumnSortMode.NotSortable
        Me.dgvConnector.Columns.Item(1).Width = Me.dgvConnector.ClientSize.Width - Me.dgvConnector.Columns.Item(0).Width
        Me.dgvConnector.Columns.Item(1).Resizable = DataGridViewTriState.[False]
        Me.dgvConnector.Columns.Item(1).SortMode = DataGridViewColumnSortMode.NotSortable

        Dim c4connector As New System.Windows.Forms.DataGridViewCheckBoxCell
        c4connector.Value = False
        Me.dgvConnector.Rows(0).Cells(0).Value = "矢印をつける（始点）"
        Me.dgvConnector.Rows(0).Cells(1) = c4connector
        Me.dgvConnector.Rows(0).Resizable = DataGridViewTriState.[False]

        Dim c5 As New System.Windows.Forms.DataGridViewCheckBoxCell
        c5.Value = False
        Me.dgvConnector.Rows(1).Cells(0).Value = "矢印をつける（終点）"
        Me.dgvConnector.Rows(1).Cells(1) = c5
        Me.dgvConnector.Rows(1).Resizable = DataGridViewTriState.[False]

        m_gridEventsEnabled = True

        ' From here on, the SelectedItem setter and RefreshViewCombo no longer return early.
        m_initializing = False

        'ビューを選択
        RefreshViewCombo()

        'プロパティをセット
        SelectItem(Nothing, False)

        '起動時に、引数のファイルを開く。
        Dim args As String() = Environment.GetCommandLineArgs()
        ' GetCommandLineArgs puts the program path at index 0, so a file is opened only when there
        ' is exactly one extra argument; with none or with several, nothing is opened.
        If args.Length = 2 Then
            ReadFile(args(1))
        End If

        ' Ready is raised once the grids, the view combo and any command-line file are in place,
        ' just before the window is made visible.
        RaiseEvent Ready(Me, EventArgs.Empty)

        Me.Opacity = 100

    End Sub

    Private Sub pb_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pb.Paint
        If m_currentTool IsNot Nothing Then
            ' The canvas is painted only through the current tool; when no tool is set, nothing is
            ' drawn.
            m_currentTool.Draw(e.Graphics)
        End If
    End Sub

    ''' <summary>
    ''' A press is routed in this order: a pending expand, Control to add to the selection, Shift
    ''' for the second selection tool, hit testing when the press is not on a resize handle, and
    ''' finally the right button for the context menu. Unless the expand branch exits, the chosen
    ''' tool then gets MouseDown.
    ''' </summary>
    Private Sub pb_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb.MouseDown

        ' The canvas takes focus so that PreviewKeyDown receives the shortcut keys. On Mono the
        ' first call leaves nothing focused when it ends a grid edit, so it is made again.
        If Not Me.pb.Focus() Then Me.pb.Focus()
        ' Reset on each press. pb_MouseMove sets it once a pan leaves the tolerance box, and
        ' pb_MouseUp reads it.
        m_mouseMoved = False

        m_pressX = e.X
        m_pressY = e.Y

        'ノードの展開中
        If ExpandConfirmDialog.IsExpandEditing Then

            ' The target's highlight is removed first, and it is restored only if the user
            ' confirms that the expand should be abandoned.
            ExpandConfirmDialog.ExpandTarget.Highlighted = False

            '操作されたのは対象？
            Dim target As DiagramElement = ElementAt(CoordinateChangeFromFormToSpace(e.X, e.Y))
            ' AndAlso binds tighter than OrElse, so the question is asked for any press that is
            ' not on the expand target itself, including empty canvas where target is Nothing. A
            ' press on the target falls through to normal dragging.
            If TypeOf target Is ConnectorNodeBase AndAlso ExpandConfirmDialog.ExpandTarget IsNot target OrElse Not TypeOf target Is ConnectorNodeBase Then
                Dim dialogResult As DialogResult = MessageBox.Show("処理を中止しますか？", "ノードの展開", _
                                                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If dialogResult = DialogResult.Yes Then
                    ' Yes ends expand editing, detaches the target and starts a resize at the
                    ' press point. No leaves the expand pending. In both cases this press goes no
                    ' further.
                    ExpandConfirmDialog.IsExpandEditing = False
                    ExpandConfirmDialog.ExpandTarget.IsAttached = False
                    ExpandConfirmDialog.ExpandTarget.Highlighted = True
                    m_currentView.MarkLinksDirty()
                    m_resizeTool.BeginResize(e.X, e.Y)
                    pb.Invalidate()
                    SetStatusText("")
                End If
                Exit Sub
            End If
        End If

        ' The modifier checks test for equality, so Control+Shift matches neither branch and is
        ' handled as a plain press.
        If Control.ModifierKeys = Keys.Control Then
            'Control+クリックした座標で描画物を検索し、見つかれば選択に追加する。
            SelectAt(CoordinateChangeFromFormToSpace(e.X, e.Y), True)

        ElseIf Control.ModifierKeys = Keys.Shift Then
            ' Shift+press hands the drag to the second selection tool. While a node import is
            ' waiting for its range, this is how the user draws that range.
            m_currentTool = m_selectionTool2

        ElseIf m_resizeTool.HitTestHandle(New Point(e.X, e.Y)) Is Nothing Then

            'マウスにより選択されているオブジェクト
            Dim hit As DiagramElement = ElementAt(CoordinateChangeFromFormToSpace(e.X, e.Y))

            ' While an import range is being chosen, hits are ignored, so a plain press pans
            ' instead of selecting.
            If DiagramLoader.IsSelecting Then
                hit = Nothing
            End If

            ' A link started by AddConnector ends on this press, with whatever element was hit,
            ' which may be Nothing. Editing is re-enabled first, because AddConnector locked it.
            If LinkTool.IsLinking Then
                tssExplain.Text = ""
                SetEditingEnabled(True)
                LinkTool.EndLink(hit, CurrentView.Links)
            ElseIf hit Is Nothing Then
                ' Empty canvas starts a pan. pb_MouseUp then uses m_mouseMoved to decide whether
                ' it was a click that clears the selection.
                m_currentTool = m_panTool
            Else
                ' Pressing an element that is already selected keeps the rest of the selection
                ' (append True), so a drag moves the whole group. Pressing an unselected element
                ' replaces the selection.
                If hit.Selected Then
                    SelectItem(hit, True)
                Else
                    SelectItem(hit, False)
                End If

                ' Links get the resize tool and ports the selection tool; any other element type
                ' keeps the current tool.
                If TypeOf hit Is Link Then
                    m_currentTool = m_resizeTool
                ElseIf TypeOf hit Is ConnectorNodeBase Then
                    m_currentTool = m_selectionTool
                End If
            End If

        End If

        'コンテキストメニュー操作による項目表示
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The point is stored for contextMenuStrip1_Opening and the expand and collapse items,
            ' which hit-test it again. By then this press has normally already selected the
            ' element under it.
            m_contextMenuPoint = New Point(e.X, e.Y)
            Me.contextMenuStrip1.Show(Me.pb, m_contextMenuPoint)
        End If

        ' m_currentTool is whichever tool the branches above left in place; after an earlier
        ' mouse-up, that is the resize tool.
        m_currentTool.MouseDown(e.X, e.Y)
        pb.Invalidate()

    End Sub

    Private Sub pb_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb.MouseMove

        ' Right-button moves are ignored completely.
        If e.Button = Windows.Forms.MouseButtons.Right Then Exit Sub

        If m_currentTool Is m_panTool AndAlso Not m_mouseMoved Then
            ' For a press at (100, 50), a move to (103, 53) stays a click, while (104, 50) marks a
            ' drag. Once set, the flag stays True until the next press.
            If e.X < m_pressX - MoveTolerance OrElse m_pressX + MoveTolerance < e.X OrElse _
               e.Y < m_pressY - MoveTolerance OrElse m_pressY + MoveTolerance < e.Y Then
                m_mouseMoved = True
            End If
        End If

        'マウスの左ボタンの操作
        If e.Button = Windows.Forms.MouseButtons.Left Then

            ' Edge scrolling applies to every drag tool except the pan tool, which moves the view
            ' itself.
            If Not TypeOf m_currentTool Is PanTool Then

                '移動時のツールはあらかじめ格納する。
                m_savedTool = m_currentTool

                ' The left and top tests fire at or beyond the canvas edge (0 or less), the right
                ' and bottom tests on the last two pixels inside. The tests run in the order left,
                ' right, top, bottom, so a corner picks the horizontal edge.
                If e.X <= 0 Then
                    m_scrollDirection = AnchorSide.Left
                ElseIf pb.ClientSize.Width - 2 <= e.X Then
                    m_scrollDirection = AnchorSide.Right
                ElseIf e.Y <= 0 Then
                    m_scrollDirection = AnchorSide.Top
                ElseIf pb.ClientSize.Height - 2 <= e.Y Then
                    m_scrollDirection = AnchorSide.Bottom
                Else
                    m_scrollDirection = AnchorSide.None
                End If

                ' At an edge the timer takes over, and the move is not passed to the tool. Moving
                ' away from the edge stops the timer and normal moves resume.
                If m_scrollDirection <> AnchorSide.None Then
                    Me.tmrEdgeScroll.Start()
                    Exit Sub
                End If

                Me.tmrEdgeScroll.Stop()

            End If

            m_currentTool.MouseMove(e.X, e.Y)

            ' A SelectionTool repaints only its selection region; every other tool repaints the
            ' whole canvas.
            If TypeOf m_currentTool Is SelectionTool Then
                pb.Invalidate(m_selectionTool.SelectionRegion, True)
                Exit Sub
            End If

            pb.Invalidate()
            Exit Sub

        End If

        'マウスの左ボタンが押されていない
        If e.Button = Windows.Forms.MouseButtons.None Then

            ' With no button down, only the cursor changes. Diagonal handles get the matching
            ' diagonal size cursor, other handle kinds leave the cursor as it is, and the element
            ' hit test below runs only when no handle is under the pointer.
            Dim handle As ResizeHandle = m_resizeTool.HitTestHandle(New Point(e.X, e.Y))

            If handle IsNot Nothing Then

                If handle._kind = AnchorSide.TopRight OrElse handle._kind = AnchorSide.BottomLeft Then
                    Cursor.Current = System.Windows.Forms.Cursors.SizeNESW
                    Exit Sub
                End If

                If handle._kind <> AnchorSide.BottomRight AndAlso handle._kind <> AnchorSide.TopLeft Then
                    Exit Sub
                End If

                Cursor.Current = System.Windows.Forms.Cursors.SizeNWSE
                Exit Sub

            End If

            Dim obj As DiagramElement = ElementAt(CoordinateChangeFromFormToSpace(e.X, e.Y))

            If obj IsNot Nothing Then

                ' Over a Connector's start point, end point or line the cursor becomes a hand.
                ' Over any other part of a link it is left unchanged, and over any element that is
                ' not a link it becomes the move cursor.
                If TypeOf obj Is Link Then

                    If Not TypeOf obj Is Connector Then
                        Exit Sub
                    End If

                    Dim conn As Connector = TryCast(obj, Connector)

                    If conn.HitSegment <> ConnectorArrowKind.StartPoint AndAlso _
                       conn.HitSegment <> ConnectorArrowKind.EndPoint AndAlso _
                       conn.HitSegment <> ConnectorArrowKind.Line Then
                        Exit Sub
                    End If

                    Cursor.Current = System.Windows.Forms.Cursors.Hand
                    Exit Sub

                End If

                Cursor.Current = System.Windows.Forms.Cursors.SizeAll

            End If

        End If

    End Sub

    Private Sub pb_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb.MouseUp

        If e.Button = Windows.Forms.MouseButtons.Left Then

            ' A left press handled by the pan tool that never left the tolerance box counts as a
            ' click on empty canvas, and clears the selection.
            If m_currentTool Is m_panTool AndAlso Not m_mouseMoved Then
                SelectItem(Nothing, False)
            End If

            ' The timer is stopped before the tool finishes, so no scroll step runs after the drag
            ' has ended.
            Me.tmrEdgeScroll.Stop()
            m_currentTool.MouseUp()

        End If

        'ノードインポートの範囲指定中
        If DiagramLoader.IsSelecting AndAlso DiagramLoader.HasBounds Then

            ' The question comes on any mouse-up once the import range has bounds. Yes places the
            ' imported nodes and ends range mode; No keeps range mode so another range can be
            ' drawn. The bounds are reset in both cases.
            Dim dialogResult As DialogResult = MessageBox.Show("指定した範囲にノードをインポートしますか？", _
                                                 "ノードインポート", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dialogResult = DialogResult.Yes Then
                DiagramLoader.ApplyLayout()
                DiagramLoader.IsSelecting = False
                SetStatusText("")
            End If

            DiagramLoader.Bounds = New Rectangle()

        End If

        ' Every mouse-up returns to the resize tool and gives the canvas input focus for the key
        ' shortcuts.
        m_currentTool = m_resizeTool
        pb.Invalidate()
        pb.Select()

    End Sub

    Private Sub pb_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb.MouseDoubleClick

        ' Double-clicks do nothing while an expand is pending or while any modifier key is held.
        If ExpandConfirmDialog.IsExpandEditing Then
            Exit Sub
        End If

        If Control.ModifierKeys <> Keys.None Then
            Exit Sub
        End If

        '座標からオブジェクトを探し、選択する。
        Dim p As Point = pb.PointToClient(Cursor.Position)
        ' The position comes from the cursor rather than from the event. SelectAt replaces the
        ' selection and returns the element, or Nothing on a miss.
        Dim item As DiagramElement = SelectAt(CoordinateChangeFromFormToSpace(p.X, p.Y), False)

        If TypeOf item Is ImageObject Then

            Dim n As ImageObject = DirectCast(item, ImageObject)

            ' Double-clicking a node toggles it: an attached node is collapsed, any other node is
            ' expanded.
            If n.IsAttached Then
                CollapseNode(n)
            Else
                ExpandNode(n)
            End If

        ElseIf TypeOf item Is Connector Then

            Dim conn As Connector = DirectCast(item, Connector)

            ' On a visible connector, a double-click on the start or end toggles that end's arrow
            ' fill through an undoable command, while a double-click on the line only selects.
            ' SelectItem afterwards refreshes the connector grid with the new flags.
            Select Case conn.HitSegment
                Case ConnectorArrowKind.StartPoint
                    If conn.Visible Then
                        changeArrowOfConnector(conn, True, Not conn.StartEnd.IsFilled)
                    End If

                Case ConnectorArrowKind.EndPoint
                    If conn.Visible Then
                        changeArrowOfConnector(conn, False, Not conn.EndEnd.IsFilled)
                    End If

            End Select

            SelectItem(conn, False)

        End If

        pb.Invalidate()

    End Sub

    ''' <summary>
    ''' ホイールによるズームの可否を切り替える。
    ''' </summary>
    Public Sub SetZoomEnabled(ByVal isEnabled As Boolean)
        ' Callers can turn wheel zoom off; it stays off until it is set back to True.
        m_zoomEnabled = isEnabled
    End Sub

    Private Sub pb_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pb.MouseWheel

        ' Zooming works only while idle and enabled, not in the middle of a drag.
        If m_currentTool IsNot m_resizeTool OrElse Not m_zoomEnabled Then
            Exit Sub
        End If

        ' Only a delta of exactly 120 or -120 zooms by one step. Any other delta, such as a
        ' multi-notch or a fine-grained one, falls through to the repaint alone.
        If e.Delta = 120 Then
            'ビューを拡大
            m_resizeTool.SetZoomMode(ZoomDirection.Add_zoom)

        ElseIf e.Delta = -120 Then
            'ビューを縮小
            m_resizeTool.SetZoomMode(ZoomDirection.Reduce_zoom)

        End If

        pb.Invalidate()

    End Sub

    ''' <summary>
    ''' The integer division happens before the conversion to Single, so an 801-pixel canvas gives
    ''' 400, not 400.5.
    ''' </summary>
    Public ReadOnly Property CanvasHalfWidth() As Single
        Get
            Return CanvasWidth \ 2
        End Get
    End Property

    Public ReadOnly Property CanvasHalfHeight() As Single
        Get
            Return CanvasHeight \ 2
        End Get
    End Property

    ''' <summary>
    ''' Each tick pans 40 pixels toward the edge that was reached, by running the pan tool through a
    ''' press at (0, 0), a move to (dirX, dirY) and a release. Scrolling left or up adds to the
    ''' offset; scrolling right or down subtracts from it.
    ''' </summary>
    Private Sub tmrEdgeScroll_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrEdgeScroll.Tick

        Dim dirX As Integer = 0
        Dim dirY As Integer = 0
        Dim offsetX As Single = CurrentView.Transform.OffsetX
        Dim offsetY As Single = CurrentView.Transform.OffsetY

        Dim viewWidth As Single = ToPixels(CurrentView.Width)
        Dim viewHeight As Single = ToPixels(CurrentView.Height)

        If m_scrollDirection = AnchorSide.Left Then
            dirX = 40
            dirY = 0
            ' Scrolling left stops once the view's left edge is past the middle of the canvas.
            ' With an 800-pixel canvas, an offset of 420 is more than 400, so dirX becomes 0; top
            ' works the same way with heights.
            If Me.CanvasHalfWidth < offsetX Then
                dirX = 0
            End If

        ElseIf m_scrollDirection = AnchorSide.Right Then
            dirX = -40
            dirY = 0
            ' Scrolling right stops once the view's right edge, offsetX plus viewWidth, is left of
            ' the canvas middle. A 2000-pixel view on an 800-pixel canvas at offset -1610 gives
            ' 1610 > 1600, so dirX becomes 0; bottom works the same way.
            If viewWidth - Me.CanvasHalfWidth < -1.0F * offsetX Then
                dirX = 0
            End If

        ElseIf m_scrollDirection = AnchorSide.Top Then
            dirX = 0
            dirY = 40
            If Me.CanvasHalfHeight < offsetY Then
                dirY = 0
            End If

        ElseIf m_scrollDirection = AnchorSide.Bottom Then
            dirX = 0
            dirY = -40
            If viewHeight - Me.CanvasHalfHeight < -1.0F * offsetY Then
                dirY = 0
            End If

        End If

        ' The pan tool is borrowed for a single step, and Refresh repaints the canvas at once. The
        ' drag's own tool, saved in pb_MouseMove, is then restored so the drag continues with the
        ' next move.
        m_currentTool = m_panTool
        m_currentTool.MouseDown(0, 0)
        m_currentTool.MouseMove(dirX, dirY)
        m_currentTool.MouseUp()
        m_currentTool = m_resizeTool
        Call pb.Refresh()

        'マウスが移動していた時点の状態に戻す
        m_currentTool = m_savedTool

    End Sub

    ''' <summary>
    ''' イメージを生成する。
    ''' </summary>
    Public Sub ImageCreate()
        ' Rebuilds the buffers with no horizontal shift of the view.
        ImageCreate(0)
    End Sub

    ''' <summary>
    ''' イメージを生成する。
    ''' </summary>
    ''' <param name="offset">オフセットを変更する幅を指定する</param>
    Public Sub ImageCreate(ByVal offset As Integer)

        ' Both buffers and their Graphics are rebuilt at the canvas size on every call, so holders
        ' of BackBufferGraphicsProperty or OverlayGraphicsProperty must fetch them again. A new
        ' Graphics starts with no transform, which is why the view transform is copied back. The
        ' old buffers are disposed first.
        If Me.m_graph IsNot Nothing Then
            Me.m_graph.Dispose()
            Me.m_graph2.Dispose()
            Me.m_bmp.Dispose()
            Me.m_bmp2.Dispose()
        End If
        ' Both buffers are 32-bit premultiplied ARGB and exactly the size of the canvas control.
        Me.m_bmp = New Bitmap(CanvasWidth, CanvasHeight, Imaging.PixelFormat.Format32bppPArgb)
        Me.m_bmp2 = New Bitmap(CanvasWidth, CanvasHeight, Imaging.PixelFormat.Format32bppPArgb)
        Me.m_graph = Graphics.FromImage(BackBufferProperty)
        Me.m_graph2 = Graphics.FromImage(OverlayBufferProperty)

        If Instance.CurrentView IsNot Nothing Then
            ' offset is given in pixels and converted to view units before the translation,
            ' because the view transform scales what it translates by the zoom. At zoom 2, an
            ' offset of 40 becomes 20 units, which is 40 pixels on screen.
            Instance.CurrentView.Transform.Translate(ToUnits(offset), 0.0F)
            Me.m_graph.Transform = Instance.CurrentView.Transform
            Me.m_graph2.Transform = Instance.CurrentView.Transform
        End If

        ' Centring runs after the transform has been copied to the new graphics, and copies it
        ' again whenever it moves the view.
        CenterViewIfSmall()

        Me.m_graph.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        Me.m_graph2.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        Me.m_graph.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
        Me.m_graph2.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
        Me.m_graph.InterpolationMode = Drawing2D.InterpolationMode.Default
        Me.m_graph2.InterpolationMode = Drawing2D.InterpolationMode.Default

        ' Rebuilding the buffers also ends whatever tool was active, including a drag in progress,
        ' by going back to the resize tool.
        m_currentTool = m_resizeTool
        pb.Invalidate()

    End Sub

    ''' <summary>
    ''' ビューが描画領域より小さい場合、中央に配置する。
    ''' </summary>
    Public Sub CenterViewIfSmall()

        ' A view smaller than the canvas is centred in each dimension where it is smaller; a
        ' dimension where it is larger keeps its offset. At zoom 1, a 400-pixel-wide view at
        ' offset 0 on an 800-pixel canvas has its centre at 200, so dx = 400 - 200 = 200 pixels.
        If Instance.CurrentView Is Nothing Then
            Exit Sub
        End If

        Dim viewWidth As Single = Instance.ToPixels(Instance.CurrentView.Width)
        Dim viewHeight As Single = Instance.ToPixels(Instance.CurrentView.Height)
        Dim canvasW As Single = Instance.CanvasWidth
        Dim canvasH As Single = Instance.CanvasHeight
        Dim centerX As Single = viewWidth / 2.0F + Instance.CurrentView.Transform.OffsetX
        Dim centerY As Single = viewHeight / 2.0F + Instance.CurrentView.Transform.OffsetY
        Dim dx As Single = 0.0F
        Dim dy As Single = 0.0F

        If viewWidth < canvasW OrElse viewHeight < canvasH Then
            If viewWidth < canvasW Then
                dx = CanvasCenterX - centerX
            End If
            If viewHeight < canvasH Then
                dy = CanvasCenterY - centerY
            End If
            ' The pixel shift is converted to units because Translate on the view transform is
            ' scaled by the zoom; at zoom 2, the 200-pixel shift becomes 100 units.
            dx = ToUnits(dx)
            dy = ToUnits(dy)
            Instance.CurrentView.Transform.Translate(dx, dy)
            Instance.BackBufferGraphicsProperty.Transform = Instance.CurrentView.Transform
            Instance.OverlayGraphicsProperty.Transform = Instance.CurrentView.Transform
        End If

    End Sub

    ''' <summary>
    ''' The inverse of the back buffer's transform. Mono's Graphics.TransformPoints leaves points
    ''' unchanged, so the conversions go through the matrix itself.
    ''' </summary>
    Private ReadOnly Property ToSpace() As Drawing2D.Matrix
        Get
            Dim m As Drawing2D.Matrix = BackBufferGraphicsProperty.Transform
            m.Invert()
            Return m
        End Get
    End Property

    ''' <summary>
    ''' フォーム座標をスペース座標に変換する。
    ''' </summary>
    Public Function CoordinateChangeFromFormToSpace(ByVal x As Integer, ByVal y As Integer) As Point

        ' The single point goes through an array because TransformPoints works on arrays. The
        ' Point overloads return whole-number results, while the PointF overloads keep fractions.
        Dim po As Point() = New Point(0) {}
        po(0) = New Point(x, y)

        ToSpace.TransformPoints(po)

        Return po(0)
    End Function

    ''' <summary>
    ''' スペース座標からフォーム座標へ変換する
    ''' </summary>
    Public Function CoordinateChangeFromSpaceToForm(ByVal x As Integer, ByVal y As Integer) As Point

        Dim po As Point() = New Point(0) {}
        po(0) = New Point(x, y)

        ' Space-to-form conversion applies the back buffer's transform directly, the reverse of
        ' the mapping ToSpace gives.
        BackBufferGraphicsProperty.Transform.TransformPoints(po)

        Return po(0)
    End Function

    Public Function CoordinateChangeFromFormToSpace(ByVal x As Single, ByVal y As Single) As PointF

        Dim po As PointF() = New PointF(0) {}
        po(0) = New PointF(x, y)

        ToSpace.TransformPoints(po)

        Return po(0)
    End Function

    Public Function CoordinateChangeFromSpaceToForm(ByVal x As Single, ByVal y As Single) As PointF

        Dim po As PointF() = New PointF(0) {}
        po(0) = New PointF(x, y)

        BackBufferGraphicsProperty.Transform.TransformPoints(po)

        Return po(0)
    End Function

    Public Function CoordinateChangeFromFormToSpace(ByVal p As Point) As Point
        Return CoordinateChangeFromFormToSpace(p.X, p.Y)
    End Function

    Public Function CoordinateChangeFromFormToSpace(ByVal p As PointF) As PointF
        Return CoordinateChangeFromFormToSpace(p.X, p.Y)
    End Function

    Public Function CoordinateChangeFromSpaceToForm(ByVal p As Point) As Point
        Return CoordinateChangeFromSpaceToForm(p.X, p.Y)
    End Function

    Public Function CoordinateChangeFromSpaceToForm(ByVal p As PointF) As PointF
        Return CoordinateChangeFromSpaceToForm(p.X, p.Y)
    End Function

    'ズーム率に応じたサイズを返す。
    Public Function ToPixels(ByVal value As Single) As Single
        ' Zoom turns workspace lengths into pixels, and ToUnits divides them back: at zoom 1.5,
        ' 100 units are 150 pixels and 150 pixels are 100 units.
        Return value * CurrentView.Zoom
    End Function

    Public Function ToUnits(ByVal value As Single) As Single
        Return value / CurrentView.Zoom
    End Function

    ''' <summary>
    ''' 座標を８の格子に丸める
    ''' </summary>
    Public Function SnapToGrid(ByVal x As Single, ByVal y As Single) As Point

        ' Each coordinate is rounded to a multiple of 8, going up only when the remainder is more
        ' than 4, so 12 gives 8 and 13 gives 16. The floor uses the exact value but the remainder
        ' uses the truncated one, so 12.9 gives 8. VB's Mod keeps the dividend's sign, so -3 has
        ' remainder -3 and gives -8.
        Dim w As Integer = 8

        Dim xx As Integer = CInt(Math.Floor(x / w))
        Dim yy As Integer = CInt(Math.Floor(y / w))

        Dim modx As Integer = CInt(Fix(x)) Mod w
        Dim mody As Integer = CInt(Fix(y)) Mod w

        Dim px As Integer = xx * w + If(w \ 2 < modx, w, 0)
        Dim py As Integer = yy * w + If(w \ 2 < mody, w, 0)

        Return New Point(px, py)

    End Function

    ''' <summary>
    ''' 座標を、指定した原点を基準に１６の格子に丸める
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <param name="originX">グリッドの原点</param>
    ''' <param name="originY">グリッドの原点</param>
    Public Function SnapToGrid(ByVal x As Single, ByVal y As Single, ByVal originX As Single, ByVal originY As Single) As Point

        ' The origin is first snapped to the 8-grid, then the point is rounded to 16-unit steps
        ' from that origin, going up only when the remainder is more than 8. With origin (5, 5)
        ' the origin becomes (8, 8); x = 30 gives offset 22, remainder 6 and result 24, while x =
        ' 35 gives offset 27, remainder 11 and result 40.
        Dim size As Integer = 16

        Dim origin As Point = SnapToGrid(originX, originY)

        Dim px As Integer = CInt(Fix(x - origin.X))
        Dim py As Integer = CInt(Fix(y - origin.Y))

        Dim dx As Integer = CInt(Math.Floor(CDbl(px) / CDbl(size)))
        Dim dy As Integer = CInt(Math.Floor(CDbl(py) / CDbl(size)))

        Dim modx As Integer = px Mod size
        Dim mody As Integer = py Mod size

        Dim resultX As Integer = origin.X + dx * size + If(size \ 2 < modx, size, 0)
        Dim resultY As Integer = origin.Y + dy * size + If(size \ 2 < mody, size, 0)

        Return New Point(resultX, resultY)

    End Function

    ''' <summary>
    ''' Empties both candidate lists without touching the view or the selection.
    ''' </summary>
    Public Sub ClearHitLists()
        HitNodes.Clear()
        HitConnectors.Clear()
    End Sub

    ''' <summary>
    ''' 座標にある図形を返す
    ''' </summary>
    Public Function ElementAt(ByVal x As Integer, ByVal y As Integer) As DiagramElement

        ' The point is in workspace coordinates. Nodes are tried first and connectors only when no
        ' node answered. The result is whatever ShapeAt returns, not necessarily the list entry
        ' itself, and empty lists give Nothing. Each connector entry is cast directly to Shape, so
        ' it must be one.
        Dim obj As DiagramElement = Nothing

        For Each n As ConnectorNodeBase In HitNodes
            obj = n.ShapeAt(New PointF(CSng(x), CSng(y)))
            If obj IsNot Nothing Then
                Exit For
            End If
        Next

        If obj Is Nothing Then
            For Each c As Link In HitConnectors
                obj = DirectCast(c, Shape).ShapeAt(New PointF(CSng(x), CSng(y)))
                If obj IsNot Nothing Then
                    Exit For
                End If
            Next
        End If

        Return obj
    End Function

    Public Function ElementAt(ByVal p As Point) As DiagramElement
        Return ElementAt(p.X, p.Y)
    End Function

    ''' <summary>
    ''' 座標にある図形を選択し、その図形を返す
    ''' </summary>
    Public Function SelectAt(ByVal x As Integer, ByVal y As Integer, ByVal append As Boolean) As DiagramElement

        ' On a miss, Nothing is returned and the selection is left untouched, so a miss with
        ' append False does not clear it.
        Dim obj As DiagramElement = Nothing
        obj = ElementAt(x, y)

        If obj Is Nothing Then
            Return Nothing
        End If

        SelectItem(obj, append)
        Return obj

    End Function

    Public Function SelectAt(ByVal p As Point, ByVal append As Boolean) As DiagramElement
        Return SelectAt(p.X, p.Y, append)
    End Function

    Public Sub SelectItem(ByVal obj As DiagramElement, ByVal append As Boolean)

        ' Without append, the view's selection is cleared first; with append, earlier elements
        ' stay selected and obj becomes the primary one. Passing Nothing clears the selection
        ' (unless append is set) and switches the grid to the view's properties.
        If Not append Then
            CurrentView.ClearSelection()
        End If

        If obj Is Nothing Then
            SelectedItem = Nothing
            Exit Sub
        End If

        obj.Selected = True
        SelectedItem = obj
        UpdateMultipleSelection()

    End Sub

    ''' <summary>
    ''' 範囲内の図形を選択する
    ''' </summary>
    Public Sub SelectInRect(ByVal p1 As PointF, ByVal p2 As PointF, ByVal append As Boolean)

        ' Only enabled ports lying wholly inside the rectangle are selected. The corners may come
        ' in any order, since NormalizeRect orders them. When none lies inside, the primary
        ' selection becomes Nothing, although with append the earlier elements stay selected.
        If Not append Then
            CurrentView.ClearSelection()
        End If

        Dim rect As RectangleF = Geometry.NormalizeRect(p1.X, p1.Y, p2.X, p2.Y)
        Dim found As Boolean = False

        For Each port As ConnectorNodeBase In CurrentView.Ports
            If port.Enabled AndAlso rect.Contains(port.Bounds) Then
                port.Selected = True
                found = True
            End If
        Next

        If Not found Then
            SelectedItem = Nothing
            Exit Sub
        End If

        ' The primary selection becomes the first entry of SelectedItems.
        SelectedItem = DirectCast(CurrentView.SelectedItems(0), DiagramElement)
        UpdateMultipleSelection()

    End Sub

    Public Sub SelectInRect(ByVal p1 As Point, ByVal p2 As Point, ByVal append As Boolean)
        SelectInRect(New PointF(CSng(p1.X), CSng(p1.Y)), New PointF(CSng(p2.X), CSng(p2.Y)), append)
    End Sub

    Private Sub UpdateMultipleSelection()

        ' Counts selected node objects among the view's ports and stops at the second one, so the
        ' flag is True for two or more. Selected ports of any other type are not counted.
        Dim count As Integer = 0

        For Each port As ConnectorNodeBase In CurrentView.Ports
            If TypeOf port Is ImageObject AndAlso port.Selected Then
                count += 1
                If 2 <= count Then
                    MultipleNodesSelected = True
                    Exit Sub
                End If
            End If
        Next

        MultipleNodesSelected = False

    End Sub

    ''' <summary>
    ''' Sets Active on every selected port to the given value, without changing which ports are
    ''' selected.
    ''' </summary>
    Public Sub SetItemsHighlight(ByVal highlight As Boolean)
        For Each port As ConnectorNodeBase In CurrentView.SelectedPorts
            port.Active = highlight
        Next
    End Sub

    ''' <summary>
    ''' ビュー選択コンボを作り直し、現在のビューを選択する。
    ''' </summary>
    Public Sub RefreshViewCombo()

        ' Skipped during startup. The combo is refilled from the view collection's name map, and
        ' the entry whose key matches the current view's name is selected with m_updatingViewCombo
        ' set, which stops the handler from switching views; the title cell is refreshed as well.
        ' If no entry matches, no entry is selected.
        If m_initializing Then
            Exit Sub
        End If

        Me.cmbView.Items.Clear()

        For Each viewItem As NamedItem In ViewCollection.Current.ViewsByName.Values
            Me.cmbView.Items.Add(viewItem)
        Next

        For i As Integer = 0 To cmbView.Items.Count - 1
            Dim entry As NamedItem = TryCast(cmbView.Items(i), NamedItem)
            If entry.Key = CurrentView.Name Then

                m_updatingViewCombo = True
                cmbView.SelectedIndex = i

                Me.dgvView.Item(1, 0).Value = CurrentView.Title

                m_updatingViewCombo = False

                Return
            End If
        Next

    End Sub

    Private Sub pb_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pb.DragEnter

        ' Only text data is accepted, and only as a copy; pb_DragDrop uses that text as the
        ' registry key of the dropped symbol.
        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
        Me.Focus()

    End Sub

    Private Sub pb_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pb.DragDrop

        If e.Data.GetDataPresent(DataFormats.Text) Then

            Dim node As ImageObject = Nothing

            Dim key As String = e.Data.GetData(DataFormats.Text).ToString

            ' The registry limit of 99999 is checked only for an Unregistered key, while the
            ' view's limit of 500 nodes is checked for every drop. Either refusal repaints and
            ' stops before anything is added.
            Dim category As ItemKind = ObjectRegistry.GetObjectCategory(key)

            If category = ItemKind.Unregistered AndAlso _
               99999 <= ObjectRegistry.Current.CountAll() Then
                MessageBox.Show("これ以上シンボルを登録することができません。" + vbLf + _
                                "シンボルは最大" + 99999.ToString() + "個まで配置することができます。", "シンボルの追加", _
                       MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                pb.Invalidate()
                Exit Sub
            End If

            If 500 <= CurrentView.NodeCount Then
                MessageBox.Show("これ以上ノードを配置することができません。" + vbLf + _
                                "ノードは最大" + 500.ToString() + "個まで配置することができます。", "ノードの追加", _
                       MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                pb.Invalidate()
                Exit Sub
            End If

            ' The drop position goes from screen to canvas client coordinates, then to workspace,
            ' then onto the 8-unit grid; a drop at workspace (13, 21) places the node at (16, 24).
            Dim p As Point = pb.PointToClient(New Point(e.X, e.Y))
            p = CoordinateChangeFromFormToSpace(p)

            Dim snapped As Point = SnapToGrid(CSng(p.X), CSng(p.Y))

            ' The node is added before the checks below run. When it is rejected, it is removed
            ' from the view and the tree, and from the registry when this drop created it there,
            ' and the batch is never recorded.
            Dim batch As CommandBatch = New CommandBatch()
            batch.AddNodeAt(e.Data.GetData(DataFormats.Text).ToString, snapped.X, snapped.Y)
            batch.Apply()

            ' GetFirstItem gives the element the batch created. Nothing means no element was
            ' added, and the drop ends with just a repaint.
            Dim added As DiagramElement = batch.GetFirstItem()

            If added IsNot Nothing Then

                If TypeOf added Is ImageObject Then
                    node = TryCast(added, ImageObject)
                Else
                    Throw New Exception("おかしいよ")
                End If

                Dim accepted As Boolean = True

                ' A node is kept only if its ClipBounds lies wholly inside the view and it does
                ' not straddle the members area of any container node. Lying partly over a
                ' container is refused; lying fully inside or fully outside is allowed.
                If Not CurrentView.Bounds.Contains(node.ClipBounds) Then
                    CurrentView.RemoveNode(node)
                    TreeHelper.RemoveNode(CurrentView.RootNode, node.Name)
                    If category = ItemKind.BuildIn Then ObjectRegistry.Current.RemoveObject(node.Name)
                    accepted = False
                Else
                    For Each leaf As ImageObject In CurrentView.ContainerNodes
                        If leaf.Members.Overlaps(node) AndAlso Not leaf.Members.IsInside(node) Then
                            CurrentView.RemoveNode(node)
                            TreeHelper.RemoveNode(CurrentView.RootNode, node.Name)
                            If category = ItemKind.BuildIn Then ObjectRegistry.Current.RemoveObject(node.Name)
                            accepted = False
                            Exit For
                        End If
                    Next
                End If

                ' Only an accepted drop is selected, given the view's background as its Tag, and
                ' recorded; Execute receives a batch that has already been applied.
                If accepted Then
                    SelectItem(node, False)
                    node.Tag = CurrentView.Background
                    UndoManager.Execute(batch)
                End If

            End If

        End If

        Me.pb.Invalidate()

    End Sub

    Private Sub cmbView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbView.SelectedIndexChanged

        ' A selection made from code by RefreshViewCombo is ignored here.
        If m_updatingViewCombo Then
            Exit Sub
        End If

        Dim item As NamedItem = CType(Me.cmbView.SelectedItem, NamedItem)

        ' Switching views restores the element that the new view itself remembers as its
        ' Selection, except during startup.
        Me.CurrentView = ViewCollection.Current.FindView(item.Key)

        If Not m_initializing Then
            SelectItem(CurrentView.Selection, False)
        End If

        pb.Invalidate()

    End Sub

    Private Sub pb_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pb.MouseEnter
        ' Hovering gives the canvas focus for its key shortcuts, except while a grid cell is being
        ' edited, so passing over the canvas does not end that edit.
        If Not m_isEditingGrid Then
            pb.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The command identifies the connector by its source and target names; byStart picks the start
    ''' or end arrow, and hasArrow gives the new state. The command is applied here and then handed
    ''' to UndoManager.Execute to be recorded.
    ''' </summary>
    Private Sub changeArrowOfConnector(ByVal c As Connector, ByVal byStart As Boolean, ByVal hasArrow As Boolean)

        Dim command As ConnectorArrowCommand = New ConnectorArrowCommand(c.Source.Name, c.Target.Name, byStart, hasArrow)
        command.Apply()
        UndoManager.Execute(command)

    End Sub

    ''' <summary>
    ''' Takes a snapshot of the entered cell's value and of the selected node's comment frame
    ''' centre. dgvBasic_CellLeave compares against this snapshot and passes it to the commands as
    ''' the old value. Nothing is taken when no node is selected.
    ''' </summary>
    Private Sub dgvBasic_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvBasic.CellEnter

        If Not m_gridEventsEnabled Then
            Return
        End If

        If SelectedNode Is Nothing Then
            Return
        End If

        m_cellValueBefore = Me.dgvBasic.Item(e.ColumnIndex, e.RowIndex).Value
        m_frameCenterX = SelectedNode.Frame.CenterX
        m_frameCenterY = SelectedNode.Frame.CenterY

    End Sub

    ''' <summary>
    ''' Locks the menus, the top panel, the context menu and the floating windows, but keeps the
    ''' property panel enabled so the edit can continue. dgvBasic_Leave unlocks them again.
    ''' </summary>
    Private Sub dgvBasic_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvBasic.CellBeginEdit

        If Not m_gridEventsEnabled Then
            Return
        End If

        m_isEditingGrid = True
        SetEditingEnabled(False, True)

    End Sub

    ''' <summary>
    ''' Text rows 0, 2, 3 and 6 write straight to the node without a command; their undo entry is
    ''' made later in dgvBasic_CellLeave from the snapshot. Checkbox rows 1, 4 and 5 become commands
    ''' at once.
    ''' </summary>
    Private Sub dgvBasic_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvBasic.CellValueChanged

        If Not m_gridEventsEnabled Then
            Return
        End If

        If SelectedElement Is Nothing Then
            Return
        End If

        Dim n As ImageObject = SelectedNode
        Dim i As Object = Me.dgvBasic.Item(e.ColumnIndex, e.RowIndex).Value

        Dim um As UndoableCommand
        Select Case e.RowIndex
            Case 0
                n.Text = DirectCast(i, String)
                ' Row 2 is read again from the node after the full name changes, so it shows
                ' whatever Label returns now.
                Me.dgvBasic.Item(1, 2).Value = n.Label

            Case 1
                ' Row 1 is recorded immediately, then row 2 is refreshed and locked or unlocked.
                ' Writing row 2 here raises this handler again for row 2, which writes the same
                ' Label back to the node.
                um = New ObjectUseLabelCommand(n.Name, DirectCast(i, Boolean))
                um.Execute()
                UndoManager.Execute(um)

                Me.dgvBasic.Item(1, 2).Value = n.Label

                If n.UseLabel Then
                    Me.dgvBasic.Item(1, 2).Style.BackColor = Color.LightGray
                    Me.dgvBasic.Item(1, 2).ReadOnly = True
                Else
                    Me.dgvBasic.Item(1, 2).Style.BackColor = Color.White
                    Me.dgvBasic.Item(1, 2).ReadOnly = False
                End If

            Case 2
                n.Label = DirectCast(i, String)

            Case 3
                n.Subtitle = DirectCast(i, String)

            Case 4
                um = New ObjectVisibleCommand(n.Name, DirectCast(i, Boolean))
                um.Execute()
                UndoManager.Execute(um)

            Case 5
                um = New CommentVisibleCommand(n.Name, DirectCast(i, Boolean))
                um.Execute()
                UndoManager.Execute(um)

            Case 6
                n.Frame.Text = DirectCast(i, String)
                ' Row 6 is resized to fit the new comment text.
                Me.dgvBasic.AutoResizeRow(6)

        End Select

        Me.pb.Invalidate()

    End Sub

    Private Sub dgvBasic_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvBasic.CellLeave

        If Not m_gridEventsEnabled Then
            Return
        End If

        ' The values are compared by value: Mono commits a new but equal string when an unchanged
        ' cell is left. Checkbox rows 1, 4 and 5 have no case below because they were already
        ' recorded on change.
        If Equals(m_cellValueBefore, Me.dgvBasic.Item(e.ColumnIndex, e.RowIndex).Value) Then
            Return
        End If

        ' Only the value column produces commands.
        If e.ColumnIndex <> 1 Then
            Return
        End If

        Dim n As ImageObject = SelectedNode
        Dim iss As Object = Me.dgvBasic.Item(e.ColumnIndex, e.RowIndex).Value

        Dim command As UndoableCommand
        Select Case e.RowIndex
            ' A full name that is already used, or an empty one, is refused: the node and the cell
            ' go back to the snapshot, and pb.Update is called. Uniqueness is tested before
            ' emptiness. An accepted name is recorded with both its new and old values.
            Case 0
                'IDが重複している場合
                If Not ObjectRegistry.Current.IsNameUnique(DirectCast(iss, String)) Then
                    MessageBox.Show("完全名は重複できません。", "基本情報", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    n.Text = DirectCast(m_cellValueBefore, String)
                    Me.dgvBasic.Item(1, 0).Value = n.Text
                    Me.pb.Update()

                ElseIf DirectCast(iss, String) = "" OrElse iss Is Nothing Then
                    'ダイアログを表示し、入力を戻す。
                    MessageBox.Show("完全名をカラにすることはできません。", "基本情報", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    n.Text = DirectCast(m_cellValueBefore, String)
                    Me.dgvBasic.Item(1, 0).Value = n.Text
                    Me.pb.Update()

                Else
                    command = New ObjectFullNameCommand(n.Name, DirectCast(iss, String), DirectCast(m_cellValueBefore, String))
                    command.Execute()
                    UndoManager.Execute(command)
                End If

            Case 2
                ' Row 2 refuses an empty display name 1 in the same way, while row 3 accepts any
                ' value, including an empty one.
                If DirectCast(iss, String) = "" OrElse iss Is Nothing Then
                    'ダイアログを表示し、入力を戻す。
                    MessageBox.Show("表示名１をカラにすることはできません。", "基本情報", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    n.Label = DirectCast(m_cellValueBefore, String)
                    Me.dgvBasic.Item(1, 2).Value = n.Label
                    Me.pb.Update()
                Else
                    command = New ObjectDisplayName1Command(n.Name, DirectCast(iss, String), DirectCast(m_cellValueBefore, String))
                    command.Execute()
                    UndoManager.Execute(command)
                End If

            Case 3
                command = New ObjectDisplayName2Command(n.Name, DirectCast(iss, String), DirectCast(m_cellValueBefore, String))
                command.Execute()
                UndoManager.Execute(command)

            Case 6
                ' The comment command also receives the frame centre that was captured when the
                ' cell was entered.
                command = New CommentTextCommand(n.Name, DirectCast(iss, String), DirectCast(m_cellValueBefore, String), m_frameCenterX, m_frameCenterY)
                command.Execute()
                UndoManager.Execute(command)

        End Select

        ' A second call for the same edit, from dgvBasic_Leave, finds nothing new.
        m_cellValueBefore = Me.dgvBasic.Item(e.ColumnIndex, e.RowIndex).Value
        Me.pb.Invalidate()

    End Sub

    ''' <summary>
    ''' Committing on every dirty change makes CellValueChanged fire for each change. That is what
    ''' records checkbox rows at once, and it also makes text typed in a cell reach the node live.
    ''' </summary>
    Private Sub dgvBasic_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvBasic.CurrentCellDirtyStateChanged

        If Not m_gridEventsEnabled Then
            Return
        End If

        'ダーティ状態であればCommit
        If dgvBasic.IsCurrentCellDirty Then dgvBasic.CommitEdit(DataGridViewDataErrorContexts.Commit)

        Me.pb.Invalidate()

    End Sub

    Private Sub dgvBasic_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvBasic.Leave

        If Not m_gridEventsEnabled Then
            Return
        End If

        ' Mono raises no CellLeave when the focus leaves the grid, so the edit is finished here.
        If dgvBasic.CurrentCell IsNot Nothing Then dgvBasic_CellLeave(sender, New DataGridViewCellEventArgs(dgvBasic.CurrentCell.ColumnIndex, dgvBasic.CurrentCell.RowIndex))
        ' The flag is cleared and the window unlocked only after that final commit.
        m_isEditingGrid = False
        SetEditingEnabled(True)
        Me.pb.Invalidate()

    End Sub

    ''' <summary>
    ''' Uses the same m_cellValueBefore as dgvBasic, so entering a cell in either grid replaces the
    ''' snapshot.
    ''' </summary>
    Private Sub dgvView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvView.CellEnter

        If Not m_gridEventsEnabled Then
            Return
        End If

        m_cellValueBefore = Me.dgvView.Item(e.ColumnIndex, e.RowIndex).Value

    End Sub

    ''' <summary>
    ''' Applies the same lock as dgvBasic: everything except the property panel.
    ''' </summary>
    Private Sub dgvView_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvView.CellBeginEdit

        If Not m_gridEventsEnabled Then
            Return
        End If

        m_isEditingGrid = True
        SetEditingEnabled(False, True)

    End Sub

    ''' <summary>
    ''' A title change is applied live without a command and is recorded when the cell is left. A
    ''' display mode change is recorded at once through ViewModeCommand, which receives the mode
    ''' value held by the combo cell.
    ''' </summary>
    Private Sub dgvView_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvView.CellValueChanged

        If Not m_gridEventsEnabled Then
            Return
        End If

        If e.ColumnIndex <> 1 Then
            Exit Sub
        End If

        Dim h As Object = Me.dgvView.Item(e.ColumnIndex, e.RowIndex).Value

        Select Case e.RowIndex
            Case 0
                CurrentView.Title = DirectCast(h, String)

            Case 1
                Dim changeMode As UndoableCommand = New ViewModeCommand(DirectCast(h, DisplayMode))
                changeMode.Execute()
                UndoManager.Execute(changeMode)

        End Select

        Me.pb.Invalidate()

    End Sub

    Private Sub dgvView_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvView.CellLeave

        If Not m_gridEventsEnabled Then
            Return
        End If

        ' For row 0 only, an empty title is refused by writing the snapshot back into the cell;
        ' that write raises dgvView_CellValueChanged, which restores CurrentView.Title. A
        ' non-empty title is recorded with its new and old values.
        If Equals(m_cellValueBefore, Me.dgvView.Item(e.ColumnIndex, e.RowIndex).Value) Then
            Return
        End If

        If e.ColumnIndex <> 1 Then
            Exit Sub
        End If

        Dim iss As Object = Me.dgvView.Item(e.ColumnIndex, e.RowIndex).Value

        Select Case e.RowIndex
            Case 0
                If DirectCast(iss, String) = "" OrElse iss Is Nothing Then
                    MessageBox.Show("ビュー名をカラにすることはできません。", "ビュー", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.dgvView.Item(1, 0).Value = DirectCast(m_cellValueBefore, String)
                Else
                    Dim command As ViewTransformAction = New ViewTitleCommand(DirectCast(iss, String), DirectCast(m_cellValueBefore, String))
                    command.Apply()
                    UndoManager.Execute(command)
                End If

        End Select

        ' Updating the snapshot makes the later call from dgvView_Leave for the same cell do
        ' nothing.
        m_cellValueBefore = Me.dgvView.Item(e.ColumnIndex, e.RowIndex).Value
        Me.pb.Invalidate()

    End Sub

    ''' <summary>
    ''' Commits each dirty change at once, so CellValueChanged sees a title as it is typed.
    ''' </summary>
    Private Sub dgvView_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvView.CurrentCellDirtyStateChanged

        If Not m_gridEventsEnabled Then
            Return
        End If

        'ダーティ状態であればCommit
        If dgvView.IsCurrentCellDirty Then
            dgvView.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If

    End Sub

    ''' <summary>
    ''' Mono's combo cell shows the mode's enum name when it is not being edited, so the caption
    ''' is looked up in the cell's own list of pairs.
    ''' </summary>
    Private Sub dgvView_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles dgvView.CellFormatting
        Dim cell As DataGridViewComboBoxCell = TryCast(dgvView.Item(e.ColumnIndex, e.RowIndex), DataGridViewComboBoxCell)
        ' Only combo cells whose value is a DisplayMode are formatted; all other cells keep the
        ' default formatting. DisplayMode.Name2, for example, is shown with the caption paired
        ' with it in MainForm_Load.
        If cell Is Nothing OrElse Not TypeOf e.Value Is DisplayMode Then Return
        For Each pair As KeyValuePair(Of String, DisplayMode) In CType(cell.DataSource, KeyValuePair(Of String, DisplayMode)())
            If pair.Value = CType(e.Value, DisplayMode) Then
                e.Value = pair.Key
                e.FormattingApplied = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mono's combo editing control never marks the cell dirty, so the chosen mode is written to
    ''' the cell here, which raises dgvView_CellValueChanged as the commit would.
    ''' </summary>
    Private Sub dgvView_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles dgvView.EditingControlShowing
        Dim combo As ComboBox = TryCast(e.Control, ComboBox)
        If combo Is Nothing Then Return
        ' Removing the handler before adding it keeps a single subscription when the grid shows
        ' the same editing control again.
        RemoveHandler combo.SelectedIndexChanged, AddressOf dgvView_ModeChosen
        AddHandler combo.SelectedIndexChanged, AddressOf dgvView_ModeChosen
    End Sub

    Private Sub dgvView_ModeChosen(ByVal sender As Object, ByVal e As EventArgs)
        Dim combo As ComboBox = CType(sender, ComboBox)
        ' Only a mode that differs from the cell's value is written, so choosing the current entry
        ' again records no command.
        If combo.SelectedValue IsNot Nothing AndAlso Not combo.SelectedValue.Equals(dgvView.CurrentCell.Value) Then
            dgvView.CurrentCell.Value = combo.SelectedValue
        End If
    End Sub

    Private Sub dgvView_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvView.Leave

        If Not m_gridEventsEnabled Then
            Return
        End If

        ' Finishes the current cell through dgvView_CellLeave and then unlocks the window; unlike
        ' dgvBasic_Leave, it does not repaint the canvas.
        If dgvView.CurrentCell IsNot Nothing Then dgvView_CellLeave(sender, New DataGridViewCellEventArgs(dgvView.CurrentCell.ColumnIndex, dgvView.CurrentCell.RowIndex))
        m_isEditingGrid = False
        SetEditingEnabled(True)

    End Sub

    Private Sub dgvConnector_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvConnector.CellBeginEdit

        If Not m_gridEventsEnabled Then
            Return
        End If

        ' Unlike the other grids, this one does not disable other controls during an edit.
        ' Leaving the cell or the grid clears the flag again.
        m_isEditingGrid = True

    End Sub

    ''' <summary>
    ''' Each checkbox change is recorded at once as an arrow command for the connector that
    ''' SelectedConnector returns.
    ''' </summary>
    Private Sub dgvConnector_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvConnector.CellValueChanged

        If Not m_gridEventsEnabled Then
            Return
        End If

        If e.ColumnIndex <> 1 Then
            Exit Sub
        End If

        Dim h As Object = Me.dgvConnector.Item(e.ColumnIndex, e.RowIndex).Value

        Select Case e.RowIndex
            Case 0
                changeArrowOfConnector(SelectedConnector, True, DirectCast(h, Boolean))

            Case 1
                changeArrowOfConnector(SelectedConnector, False, DirectCast(h, Boolean))

        End Select

        Me.pb.Invalidate()

    End Sub

    ''' <summary>
    ''' Handles both leaving a cell and leaving the grid. It only clears the editing flag, since
    ''' nothing was locked for this grid.
    ''' </summary>
    Private Sub dgvConnector_CellLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvConnector.CellLeave, dgvConnector.Leave

        If Not m_gridEventsEnabled Then
            Return
        End If

        m_isEditingGrid = False

    End Sub

    ''' <summary>
    ''' Mono's checkbox cell never marks itself dirty, so a click's new value is committed here, as
    ''' the dirty-state handlers do on .NET, and the edit ends so that leaving does not commit again.
    ''' </summary>
    Private Sub Grid_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvBasic.CellContentClick, dgvConnector.CellContentClick
        Dim grid As DataGridView = CType(sender, DataGridView)
        Dim cell As DataGridViewCell = grid.Item(e.ColumnIndex, e.RowIndex)
        ' EditedFormattedValue differs from Value only after a click has toggled the box, so any
        ' other click commits nothing.
        If TypeOf cell Is DataGridViewCheckBoxCell AndAlso Not Equals(cell.Value, cell.EditedFormattedValue) Then
            grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
            grid.CancelEdit()
        End If
    End Sub

    Private Sub dgvConnector_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvConnector.CurrentCellDirtyStateChanged

        If Not m_gridEventsEnabled Then
            Return
        End If

        'ダーティ状態であればCommit
        If dgvConnector.IsCurrentCellDirty Then
            dgvConnector.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If

    End Sub

    ''' <summary>
    ''' Tree nodes carry the node's name in Tag, and the root carries the text root. A double-click
    ''' on a node selects it in the view and pans the canvas to centre it.
    ''' </summary>
    Private Sub tvNodes_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvNodes.MouseDoubleClick

        Dim selectedTreeNode As TreeNode = Me.tvNodes.GetNodeAt(e.X, e.Y)
        If selectedTreeNode IsNot Nothing AndAlso _
           selectedTreeNode.Tag IsNot Nothing AndAlso _
           selectedTreeNode.Tag.ToString() <> "root" Then

            Dim n As ImageObject = CurrentView.FindNodeByName(TryCast(selectedTreeNode.Tag, String))

            SelectItem(n, False)
            SelectItem(n, False)
            m_panTool.CenterOn(n)

            pb.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Escape clears the selection, Delete removes the selection from this view, Ctrl+C and
    ''' Ctrl+Shift+C copy display name 1 or 2, Ctrl+K starts a connector, and Shift+Delete deletes
    ''' completely. Control+Shift is tested before Control alone, because e.Control is True for
    ''' both.
    ''' </summary>
    Private Sub pb_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles pb.PreviewKeyDown

        If e.Modifiers = Keys.None Then
            Select Case e.KeyCode
                Case Keys.Escape
                    SelectItem(Nothing, False)
                Case Keys.Delete
                    DeleteFromView()
            End Select

        ElseIf e.Control AndAlso e.Shift Then
            If e.KeyCode = Keys.C Then
                CopyDisplayName2()
            End If

        ElseIf e.Control Then
            Select Case e.KeyCode
                Case Keys.C
                    CopyDisplayName1()
                Case Keys.K
                    AddConnector()
            End Select

        ElseIf e.Shift Then
            If e.KeyCode = Keys.Delete Then
                ' Complete deletion is refused if any selected node has a CountViewsContaining
                ' other than 1. The context menu applies the same rule to its complete-delete
                ' item.
                Dim deletable As Boolean = True
                For Each node As ImageObject In CurrentView.Nodes.Values
                    If node.Selected AndAlso ViewCollection.Current.CountViewsContaining(node.Name) <> 1 Then
                        deletable = False
                    End If
                Next
                If deletable Then
                    DeleteCompletely()
                Else
                    MessageBox.Show("他のビューにノードが存在しているため、完全に削除することができません。", "オブジェクトの削除", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If
            End If

        End If

        ' Focus returns to the canvas after every key.
        pb.Focus()
        pb.Invalidate()

    End Sub

    ''' <summary>
    ''' 選択されている図形と、それに接続されたコネクタを削除するコマンドを作成する。
    ''' </summary>
    Private Function CreateDeleteCommand() As SymbolCommands

        ' A connector is included when it is selected or touches a node in SelectedItems, and each
        ' connector is added once. It returns Nothing when there is nothing to delete, and callers
        ' then do nothing.
        Dim command As SymbolCommands = New SymbolCommands()

        ' Connectors are handled first. A selected connector is added directly; an unselected one
        ' is added only when its source or target is a node in SelectedItems, and Exit For stops
        ' at the first such node, so it is added once.
        For Each conn As Connector In CurrentView.Links
            If conn.Selected Then
                command.AddConnectorRemoval(conn.Source.Name, conn.Target.Name)
            Else
                For Each item As ConnectorNodeBase In CurrentView.SelectedItems
                    If TypeOf item Is ImageObject Then
                        Dim node As ImageObject = TryCast(item, ImageObject)
                        If conn.Source Is node OrElse conn.Target Is node Then
                            command.AddConnectorRemoval(conn.Source.Name, conn.Target.Name)
                            Exit For
                        End If
                    End If
                Next
            End If
        Next

        ' Every name from OrderedNodes is pushed onto a stack, so AddNodeRemoval receives them in
        ' reverse order: nodes A, B, C arrive as C, B, A.
        Dim names As Stack(Of String) = New Stack(Of String)()
        For Each node As ImageObject In CurrentView.OrderedNodes.Values
            names.Push(node.Name)
        Next

        For Each nodeName As String In names
            command.AddNodeRemoval(nodeName)
        Next

        If command.Count = 0 Then
            command = Nothing
        End If

        Return command

    End Function

    ''' <summary>
    ''' Opens the view dialog with no view passed in, then clears the selection and repaints once it
    ''' closes.
    ''' </summary>
    Private Sub ShowViewEditDialog(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dlg As New ViewEditDialog()
        dlg.ShowDialog()
        SelectItem(Nothing, False)
        pb.Invalidate()
    End Sub

    ''' <summary>
    ''' 編集中に操作できないコントロールを切り替える。
    ''' </summary>
    Public Sub SetEditingEnabled(ByVal isEnabled As Boolean)
        ' A single flag for both: locks or unlocks the property panel together with everything
        ' else.
        SetEditingEnabled(isEnabled, isEnabled)
    End Sub

    ''' <summary>
    ''' propertiesEnabled controls only Panel2 of scVertical. Every other control follows isEnabled,
    ''' including the palette list and symbol tree in the floating windows. Grid edits pass False
    ''' and True, so the rest is locked while the grid stays usable.
    ''' </summary>
    Public Sub SetEditingEnabled(ByVal isEnabled As Boolean, ByVal propertiesEnabled As Boolean)
        Me.pnlTop.Enabled = isEnabled
        Me.msTop.Enabled = isEnabled
        Me.scVertical.Panel2.Enabled = propertiesEnabled
        Me.contextMenuStrip1.Enabled = isEnabled
        PaletteForm.Instance.SetListEnabled(isEnabled)
        SymbolListForm.Instance.SetTreeEnabled(isEnabled)
    End Sub

    Private Sub btnPalette_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPalette.Click
        PaletteForm.Instance.Show()
    End Sub

    Private Sub btnSymbolList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSymbolList.Click
        SymbolListForm.Instance.Show()
    End Sub

    ''' <summary>
    ''' The buffers are rebuilt at the canvas's new size, and after startup the three grids are
    ''' re-split at the label ratio.
    ''' </summary>
    Private Sub scVertical_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles scVertical.SplitterMoved

        ImageCreate()

        If Not m_initializing Then
            '比を保つようにしたい。
            Me.dgvBasic.Columns.Item(0).Width = CInt(Fix(Me.dgvBasic.Width * LabelColumnRatio))
            Me.dgvBasic.Columns.Item(1).Width = Me.dgvBasic.Width - Me.dgvBasic.Columns.Item(0).Width

            Me.dgvView.Columns.Item(0).Width = CInt(Fix(Me.dgvView.Width * LabelColumnRatio))
            Me.dgvView.Columns.Item(1).Width = Me.dgvView.Width - Me.dgvView.Columns.Item(0).Width

            Me.dgvConnector.Columns.Item(0).Width = CInt(Fix(Me.dgvConnector.Width * LabelColumnRatio))
            Me.dgvConnector.Columns.Item(1).Width = Me.dgvConnector.Width - Me.dgvConnector.Columns.Item(0).Width
        End If

    End Sub

    Private Sub MainForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate

        ' When the main window is deactivated, each floating window that does not hold focus stops
        ' being always on top.
        If Not PaletteForm.Instance.Focused Then
            PaletteForm.Instance.TopMost = False
        End If

        If Not SymbolListForm.Instance.Focused Then
            SymbolListForm.Instance.TopMost = False
        End If

    End Sub

    ''' <summary>
    ''' 現在のビューを描画領域の中央に移動する。
    ''' </summary>
    Public Sub CenterView()
        ' Pans from (0, 0) by the half-difference between canvas size and view size; a 1000-wide
        ' view on an 800-pixel canvas moves by -500 + 400 = -100.
        m_panTool.MouseDown(0, 0)
        m_panTool.MouseMove(-1 * CurrentView.Width \ 2 + CanvasWidth \ 2, -1 * CurrentView.Height \ 2 + CanvasHeight \ 2)
        m_panTool.MouseUp()
    End Sub

    Private Sub MainForm_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ImageCreate()
    End Sub

    Private Sub dgvBasic_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgvBasic.ColumnWidthChanged
        ' Column 1 fills the remaining width after any width change, for example when column 0's
        ' border is dragged.
        Me.dgvBasic.Columns.Item(1).Width = Me.dgvBasic.Width - Me.dgvBasic.Columns.Item(0).Width
    End Sub

    Private Sub dgvConnector_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgvConnector.ColumnWidthChanged
        Me.dgvConnector.Columns.Item(1).Width = Me.dgvConnector.Width - Me.dgvConnector.Columns.Item(0).Width
    End Sub

    Private Sub dgvView_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgvView.ColumnWidthChanged
        Me.dgvView.Columns.Item(1).Width = Me.dgvView.Width - Me.dgvView.Columns.Item(0).Width
    End Sub

    ''' <summary>
    ''' ファイルを保存する。上書きしない場合や未保存の場合は保存先を指定させる。
    ''' </summary>
    Private Sub SaveFile(ByVal overwrite As Boolean)

        ' The dialog appears for Save As, or when no file name is known yet. Cancelling it returns
        ' with nothing written and the undo history kept. The chosen name becomes the current file
        ' name and the title before anything is written.
        If m_currentFilename Is Nothing OrElse Not overwrite Then

            Dim sfd As New System.Windows.Forms.SaveFileDialog

            sfd.Title = "名前をつけてファイルを保存"
            sfd.FileName = "新規Nascaファイル.nsc"
            sfd.InitialDirectory = "C:\"
            sfd.Filter = "Nascaファイル(*.nsc)|*.nsc|すべてのファイル(*.*)|*.*"
            sfd.FilterIndex = 2
            sfd.RestoreDirectory = True
            sfd.OverwritePrompt = True
            sfd.CheckPathExists = True

            If sfd.ShowDialog() = DialogResult.OK Then
                m_currentFilename = sfd.FileName
                Me.Text = "Brilenex " + m_currentFilename
            Else
                Exit Sub
            End If

        End If

        tssExplain.Text = "保存中"
        statusStrip.Update()
        Threading.Thread.Sleep(50)

        ' FileMode.Create replaces any existing file. The write order is registry, views, the
        ' product version and the current view's name; ReadFile reads the same order and skips the
        ' version.
        Using fs As New FileStream(m_currentFilename, FileMode.Create)
            Dim wr As BinaryWriter = New BinaryWriter(fs)
            ObjectRegistry.Save(wr, ObjectRegistry.Current)
            ViewCollection.Save(wr, ViewCollection.Current)
            wr.Write(Application.ProductVersion)
            wr.Write(CurrentView.Name)
        End Using

        ' Clearing the UndoManager after a save makes HasChanges False, and also means steps taken
        ' before the save can no longer be undone.
        UndoManager.Clear()
        tssExplain.Text = ""

    End Sub

    ''' <summary>
    ''' 変更があれば保存を確認する。キャンセルされた場合はTrueを返す。
    ''' </summary>
    Private Function IsSaveCancelled() As Boolean

        ' It returns True for Cancel, or for Yes when no save happened. No discards the changes,
        ' and Yes saves to the current file or asks for a name.
        Dim rslt As Boolean = False

        'データ更新がある場合
        If HasChanges Then

            ' The prompt names the current file, or the default new-file name when there is no
            ' current file.
            Dim fn As String = ""

            If m_currentFilename Is Nothing Then
                fn = "新規Nascaファイル.nsc"
            Else
                fn = Path.GetFileName(m_currentFilename)
            End If

            Dim btn As DialogResult = MessageBox.Show(fn + "への変更を保存しますか？", _
                        "ファイルの保存", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)

            If btn = DialogResult.Yes Then
                SaveFile(True)
                ' A save whose dialog was cancelled leaves the changes, and cancels as Cancel does.
                rslt = HasChanges
            ElseIf btn = DialogResult.Cancel Then
                rslt = True
            End If

        End If

        Return rslt

    End Function

    Private Sub tsmiOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOpen.Click

        ' A cancelled save prompt stops the open. Otherwise the chosen file is read and the
        ' palette refreshed; a cancelled file dialog returns before the repaint.
        If IsSaveCancelled() Then
            Exit Sub
        End If

        Dim ofd As New System.Windows.Forms.OpenFileDialog

        ofd.Title = "ファイルを指定して開く"
        ofd.FileName = ""
        ofd.InitialDirectory = "C:\"
        ofd.Filter = "Nascaファイル(*.nsc)|*.nsc"
        ofd.FilterIndex = 2
        ofd.RestoreDirectory = True
        ofd.CheckFileExists = True
        ofd.CheckPathExists = True

        If ofd.ShowDialog() = DialogResult.OK Then
            ReadFile(ofd.FileName)
            PaletteForm.Instance.RefreshItems()
        Else
            Exit Sub
        End If

        pb.Invalidate()

    End Sub

    Private Sub tsmiSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSave.Click
        SaveFile(True)
    End Sub

    Private Sub tsmiSymbolImporter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiSymbolImporter.Click

        Dim importFilePath As String = ""

        Dim oFD As New System.Windows.Forms.OpenFileDialog
        oFD.Title = "ファイルを指定して開く"
        oFD.FileName = "default.html"
        oFD.InitialDirectory = "C:\"
        oFD.Filter = "HTMLファイル(*.html;*.htm)|*.html;*.htm|すべてのファイル(*.*)|*.*"
        oFD.FilterIndex = 2
        oFD.RestoreDirectory = True
        oFD.CheckFileExists = True
        oFD.CheckPathExists = True

        If oFD.ShowDialog() = DialogResult.OK Then
            importFilePath = oFD.FileName
        Else
            Exit Sub
        End If

        Dim succeedShowDialog As Boolean = False
        Dim errorMessage As String = ""

        Dim batch As New CommandBatch()
        Dim increaseCount As Integer

        ' The import form is built with the file path, the batch, and the success flag, message
        ' and count variables that are tested next. It is shown only on success and when the
        ' registry stays within 99999 entries: 99990 plus 9 is allowed, 99990 plus 10 is refused.
        ' The batch is recorded only on OK.
        Dim importForm As New SymbolImportForm(importFilePath, _
                                         False, batch, _
                                         succeedShowDialog, errorMessage, increaseCount)

        If Not succeedShowDialog Then
            MessageBox.Show(errorMessage, "オブジェクトのインポート", _
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf 99999 < ObjectRegistry.Current.CountAll() + increaseCount Then
            MessageBox.Show("インポートしようとしているオブジェクトの数が多すぎます。" + vbLf + _
            "オブジェクトの最大" + 99999.ToString() + "個まで登録することができます。", "オブジェクトのインポート", _
                       MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            If importForm.ShowDialog() = DialogResult.OK Then UndoManager.Execute(batch)
        End If

        pb.Invalidate()

    End Sub

    Private Sub tsmiImportNode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiImportNode.Click

        Dim importFilePath As String = ""

        Dim oFD As New System.Windows.Forms.OpenFileDialog
        oFD.Title = "ファイルを指定して開く"
        oFD.FileName = "default.html"
        oFD.InitialDirectory = "C:\"
        oFD.Filter = "HTMLファイル(*.html;*.htm)|*.html;*.htm|すべてのファイル(*.*)|*.*"
        oFD.FilterIndex = 2
        oFD.RestoreDirectory = True
        oFD.CheckFileExists = True
        oFD.CheckPathExists = True

        If oFD.ShowDialog() = DialogResult.OK Then
            importFilePath = oFD.FileName
        Else
            Exit Sub
        End If

        Dim ok As Boolean = True
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim dialogRes As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK

        Dim batch As New CommandBatch()
        ' The loader is given the batch before loading; the same batch is later passed to the
        ' symbol import form.
        DiagramLoader.SetBatch(batch)

        Try
            Dim hasUnregistered As Boolean
            Dim importCompleted As Boolean
            Dim objectCount As Integer
            Dim nodeCount As Integer
            ' The four variables passed to LoadFile are read afterwards: unregistered objects, an
            ' import already done, and the incoming object and node counts.
            DiagramLoader.LoadFile(importFilePath, hasUnregistered, importCompleted, objectCount, nodeCount)

            ' The view may reach 500 nodes but not go beyond: 480 existing plus 20 incoming is
            ' allowed, 480 plus 21 is refused.
            If 500 < CurrentView.NodeCount + nodeCount Then
                MessageBox.Show("インポートしようとしているノードの数が多すぎます。" + vbLf + _
                "ノードは最大" + 500.ToString() + "個まで配置することができます。", "ノードのインポート", _
                           MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                pb.Invalidate()
                Exit Sub
            End If

            ' Unregistered objects have to be registered through the import form first, and
            ' current entries plus incoming objects must not exceed 99999. Declining sets ok to
            ' False, which ends the import with no message.
            If hasUnregistered Then

                Dim dr As System.Windows.Forms.DialogResult = MessageBox.Show("未登録のオブジェクトがあります。" + vbLf + "登録してノードのインポートを続行しますか？", _
                                 "ノードのインポート", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                If dr = DialogResult.Yes Then

                    If 99999 < ObjectRegistry.Current.CountAll() + objectCount Then
                        MessageBox.Show("インポートしようとしているオブジェクトの数が多すぎます。" + vbLf + _
                        "オブジェクトの最大" + 99999.ToString() + "個まで登録することができます。", "ノードのインポート", _
                                   MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        pb.Invalidate()
                        Exit Sub
                    End If

                    Dim importForm As New SymbolImportForm(DiagramLoader.UnregisteredNames, True, batch, _
                                                     success, errorMessage)

                    dialogRes = importForm.ShowDialog()

                Else
                    ok = False

                End If

            End If

            ' Once the form is accepted, or was never needed, and nothing was declined: an import
            ' already done only reports that, zero incoming nodes are laid out at once, and
            ' otherwise range mode starts, finished by a Shift-drag in pb_MouseUp. A failed
            ' registration shows its error message.
            If dialogRes = DialogResult.OK Then
                If ok Then
                    If importCompleted Then
                        MessageBox.Show("既に取り込まれています。", "ノードのインポート", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ElseIf success Then
                        If nodeCount = 0 Then
                            DiagramLoader.ApplyLayout()
                        Else
                            DiagramLoader.IsSelecting = True
                            MessageBox.Show("シフトキーを押したままドラッグし、" + vbLf + "ノードをインポートする範囲を指定してください。", _
                                               "ノードのインポート", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            tssExplain.Text = "シフトキーを押したままドラッグし、ノードをインポートする範囲を指定してください。"
                        End If
                    Else
                        MessageBox.Show(errorMessage, "ノードのインポート", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End If

        Catch exp As Exception
            ' Any exception from loading or from the dialogs is shown as a message box with its
            ' text.
            MessageBox.Show(exp.Message)
        End Try

        pb.Invalidate()

    End Sub

    ''' <summary>
    ''' 新しく空のファイルにする
    ''' </summary>
    Private Sub tsmiNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiNew.Click

        ' The user can cancel through the save prompt. Otherwise the file name and title are
        ' reset, the view field is cleared, the view collection and registry are reset, and a
        ' fresh view is created with an empty undo history, as in MainForm_Load.
        If IsSaveCancelled() Then
            Exit Sub
        End If

        'ファイルパスデータを削除
        m_currentFilename = Nothing

        'タイトルバーを初期値に
        Me.Text = "Brilenex"

        'ウィンドウ内の表示要素を破棄
        m_currentView = Nothing

        ViewCollection.Reset()
        ObjectRegistry.ResetCurrent()

        'ビューを作成
        Dim createView As UndoableCommand = New CreateViewCommand("新規ビュー1", Brilenex.Container.View.DefaultWidth, Brilenex.Container.View.DefaultHeight)
        createView.Execute()
        UndoManager.Clear()

        ObjectRegistry.RefreshAllTypes()
        PaletteForm.Instance.RefreshItems()

        ' The buffers are rebuilt for the new view, which CreateViewCommand has already centred.
        ImageCreate()

        SymbolListForm.Instance.RefreshSymbols()

        ' The combo and property grid are refreshed last, after the new view and buffers exist.
        RefreshViewCombo()

        SelectItem(Nothing, False)

    End Sub

    Private Sub tsmiUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiUndo.Click

        ' Undo and redo are refused while a grid edit, an expand or a connector link is in
        ' progress. Afterwards the combo is rebuilt, because recorded commands include view
        ' creation and view title changes.
        If m_isEditingGrid Then
            Return
        End If

        If ExpandConfirmDialog.IsExpandEditing Then
            Return
        End If

        If LinkTool.IsLinking Then
            Return
        End If

        UndoManager.Undo()
        RefreshViewCombo()
        pb.Invalidate()

    End Sub

    Private Sub tsmiRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiRedo.Click

        If m_isEditingGrid Then
            Return
        End If

        If ExpandConfirmDialog.IsExpandEditing Then
            Return
        End If

        If LinkTool.IsLinking Then
            Return
        End If

        UndoManager.Redo()
        RefreshViewCombo()
        pb.Invalidate()

    End Sub

    Private Sub tsmiDeleteView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiDeleteView.Click

        ' At least one view must remain. After confirmation, a ReloadProjectCommand is applied and
        ' recorded, and the selection is cleared.
        If ViewCollection.Current.Count <= 1 Then
            MessageBox.Show("ビューを削除できません。" + vbLf + _
            "ビューは最低一つ存在している必要があります。", "ビューの削除", _
                       MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If MessageBox.Show("現在のビューを削除しますか？", "ビューの削除", _
                       MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Cancel Then
            Return
        End If

        Dim command As ReloadProjectCommand = New ReloadProjectCommand()
        command.Apply()
        UndoManager.Execute(command)

        SelectItem(Nothing, False)
        pb.Invalidate()

    End Sub

    Private Sub tsmiEnvironment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiEnvironment.Click
        Dim opt As New FileAssociationDialog()
        opt.ShowDialog()
    End Sub

    Private Sub tsmiAboutUs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAboutUs.Click
        Dim abt As New SplashForm(False)
        abt.ShowDialog()
    End Sub

    Private Sub tsmiQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiQuit.Click
        Me.Close()
    End Sub

    Private Sub tsmiSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSaveAs.Click
        SaveFile(False)
    End Sub

    Private Sub ReadFile(ByVal filePath As String)

        ' Only IOException is caught here. Other failures while reading propagate to the caller.
        ' On that failure the project that was open stays, with its file name and title.
        Dim oldRegistry As ObjectRegistry = ObjectRegistry.Current
        ' The current registry and views are kept so that the IOException handler can put them
        ' back if loading has already replaced them.
        Dim oldViews As ViewCollection = ViewCollection.Current
        Try
            Using fs As New FileStream(filePath, FileMode.Open)
                Using reader As BinaryReader = New BinaryReader(fs)
                    ObjectRegistry.Load(reader)
                    ViewCollection.Load(reader)

                    ' The product version written by SaveFile is read and discarded; the next
                    ' string is the name of the view to show.
                    reader.ReadString()
                    Dim viewName As String = reader.ReadString()
                    Me.CurrentView = ViewCollection.Current.FindView(viewName)

                    reader.Close()
                End Using
                fs.Close()
            End Using

            m_currentFilename = filePath
            Me.Text = "Brilenex " + m_currentFilename

            ' The current view is centred with the pan tool, and every other view has the same
            ' half-difference translation applied directly to its transform. A 1200 x 900 view on
            ' an 800 x 600 canvas is shifted by (-200, -150).
            CenterView()

            '現在のビュー以外も中央に配置する。
            For Each viewItem As NamedItem In ViewCollection.Current.ViewsByName.Values
                If viewItem.Key <> CurrentView.Name Then
                    Dim otherView As Brilenex.Container.View = ViewCollection.Current.FindView(viewItem.Key)
                    otherView.Transform.Translate(CSng(-1 * otherView.Width \ 2 + CanvasWidth \ 2), CSng(-1 * otherView.Height \ 2 + CanvasHeight \ 2))
                End If
            Next

            ' A loaded project starts with an empty undo history, so HasChanges is False.
            UndoManager.Clear()
            SymbolListForm.Instance.RefreshSymbols()

            'ビューを選択
            RefreshViewCombo()

            'プロパティをセット
            SelectItem(Nothing, False)

        Catch ioe As IOException
            ObjectRegistry.Current = oldRegistry
            ViewCollection.Current = oldViews
            MessageBox.Show(ioe.Message, "ファイルを開く", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try

    End Sub

    ''' <summary>
    ''' Every item is first hidden and disabled, and then the element under the stored press point
    ''' decides what appears. With nothing under the point, the menu does not open at all.
    ''' </summary>
    Private Sub contextMenuStrip1_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles contextMenuStrip1.Opening

        Me.tsmiCopyDisplayName1.Enabled = False
        Me.tsmiCopyDisplayName1.Visible = False
        Me.tsmiCopyDisplayName2.Enabled = False
        Me.tsmiCopyDisplayName2.Visible = False

        Me.toolStripSeparator4.Visible = False

        Me.miAddConnector.Enabled = False
        Me.miAddConnector.Visible = False

        Me.miExpand.Enabled = False
        Me.miExpand.Visible = False
        Me.miCollapse.Enabled = False
        Me.miCollapse.Visible = False

        Me.tsmiDelete.Enabled = False
        Me.tsmiDelete.Visible = False

        Me.tsmiDeletePartial.Enabled = False
        Me.tsmiDeletePartial.Visible = False
        Me.tsmiDeletePerfect.Enabled = False
        Me.tsmiDeletePerfect.Visible = False

        Me.tsmiDeleteConnector.Enabled = False
        Me.tsmiDeleteConnector.Visible = False

        '右クリックされた座標にある図形により、表示するメニューを選択する。
        Dim obj As DiagramElement = ElementAt(CoordinateChangeFromFormToSpace(m_contextMenuPoint))
        If obj IsNot Nothing Then

            If TypeOf obj Is ImageObject Then

                Dim cmp As ImageObject = TryCast(obj, ImageObject)

                Me.tsmiCopyDisplayName1.Enabled = True
                Me.tsmiCopyDisplayName1.Visible = True
                ' Display name 2 can be copied only when Subtitle is not empty.
                If cmp.Subtitle IsNot Nothing AndAlso cmp.Subtitle <> "" Then
                    Me.tsmiCopyDisplayName2.Enabled = True
                    Me.tsmiCopyDisplayName2.Visible = True
                End If

                Me.toolStripSeparator4.Visible = True

                Me.miAddConnector.Enabled = True
                Me.miAddConnector.Visible = True

                ' Expand and collapse are both shown, but only the one that fits the node's
                ' attached state is enabled.
                If Not cmp.IsAttached Then
                    Me.miExpand.Enabled = True
                End If
                Me.miExpand.Visible = True
                If cmp.IsAttached Then
                    Me.miCollapse.Enabled = True
                End If
                Me.miCollapse.Visible = True

                Me.tsmiDelete.Enabled = True
                Me.tsmiDelete.Visible = True

                Me.tsmiDeletePartial.Enabled = True
                Me.tsmiDeletePartial.Visible = True

                '他のビューに存在するノードが選択されていれば、完全には削除できない。
                Dim deletable As Boolean = True
                ' The check covers every selected node, not only the one under the pointer. The
                ' complete-delete item stays visible but disabled when any selected node is in
                ' more or fewer views than one.
                For Each cmp2 As ImageObject In CurrentView.Nodes.Values
                    If cmp2.Selected AndAlso ViewCollection.Current.CountViewsContaining(cmp2.Name) <> 1 Then
                        deletable = False
                    End If
                Next
                If deletable Then
                    Me.tsmiDeletePerfect.Enabled = True
                End If
                Me.tsmiDeletePerfect.Visible = True

            ElseIf TypeOf obj Is Connector Then
                ' For a connector only its delete item appears, and it removes the selection from
                ' the view as the partial delete does.
                Me.toolStripSeparator4.Visible = False

                Me.tsmiDeleteConnector.Enabled = True
                Me.tsmiDeleteConnector.Visible = True
            End If

            e.Cancel = False
            Return

        End If

        e.Cancel = True

    End Sub

    Private Sub miAddConnector_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miAddConnector.Click
        AddConnector()
    End Sub

    Private Sub miExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miExpand.Click

        ' The stored press point is hit-tested again, so the expand applies to the node that was
        ' under the pointer when the menu opened.
        Dim o As DiagramElement = ElementAt(CoordinateChangeFromFormToSpace(m_contextMenuPoint))

        If TypeOf o Is ImageObject Then
            Dim cmp As ImageObject = TryCast(o, ImageObject)
            ExpandNode(cmp)
        End If

        pb.Invalidate()

    End Sub

    Private Sub miCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miCollapse.Click

        Dim o As DiagramElement = ElementAt(CoordinateChangeFromFormToSpace(m_contextMenuPoint))

        If TypeOf o Is ImageObject Then
            CollapseNode(DirectCast(o, ImageObject))
        End If

        pb.Invalidate()

    End Sub

    Private Sub ExpandNode(ByVal n As ImageObject)

        ' CheckSpace may decline, and Declined is reset after every call. If expand editing
        ' starts, the command waits on PendingCommands instead of being recorded now.
        ExpandConfirmDialog.CheckSpace(n)

        If Not ExpandConfirmDialog.Declined Then
            Dim command As ObjectExpandCommand = New ObjectExpandCommand(n.Name, True)
            ' The expand command is applied at once in both cases; only the way it is recorded
            ' differs.
            command.Apply()

            If ExpandConfirmDialog.IsExpandEditing Then
                ExpandConfirmDialog.PendingCommands.Push(command)
                tssExplain.Text = "展開したい位置に移動してください。"
            Else
                UndoManager.Execute(command)
            End If
        End If

        ExpandConfirmDialog.Declined = False

    End Sub

    Private Sub CollapseNode(ByVal n As ImageObject)

        ' Collapsing needs no space check: the command is applied and recorded at once.
        Dim command As ObjectExpandCommand = New ObjectExpandCommand(n.Name, False)
        command.Apply()
        UndoManager.Execute(command)

    End Sub

    Private Sub tsmiCopyDisplayName1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiCopyDisplayName1.Click
        CopyDisplayName1()
    End Sub

    Private Sub tsmiCopyDisplayName2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiCopyDisplayName2.Click
        CopyDisplayName2()
    End Sub

    Private Sub tsmiDeletePartial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDeletePartial.Click
        DeleteFromView()
    End Sub

    Private Sub tsmiDeletePerfect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDeletePerfect.Click
        DeleteCompletely()
    End Sub

    ''' <summary>
    ''' 選択されているノードからコネクタの接続を開始する。
    ''' </summary>
    Private Sub AddConnector()

        ' Only a node that is the view's primary selection can start a link. The window stays
        ' locked, with the status bar explaining, until the next canvas press ends the link in
        ' pb_MouseDown.
        If TypeOf CurrentView.Selection Is ImageObject Then
            tssExplain.Text = "コネクタの接続中。接続先のノードをクリックしてください。"
            SetEditingEnabled(False)
            LinkTool.BeginLink(DirectCast(CurrentView.Selection, ImageObject))
        End If

    End Sub

    Private Sub tsmiDeleteConnector_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiDeleteConnector.Click
        DeleteFromView()
    End Sub

#Region "クリップボードへコピー"

    Private Sub CopyDisplayName1()
        If TypeOf CurrentView.Selection Is ImageObject Then

            Dim n As ImageObject = TryCast(CurrentView.Selection, ImageObject)

            ' The copy argument True keeps the text on the clipboard after the program exits.
            Clipboard.SetDataObject(n.Label, True)

        End If
    End Sub

    Private Sub CopyDisplayName2()
        If TypeOf CurrentView.Selection Is ImageObject Then

            Dim n As ImageObject = TryCast(CurrentView.Selection, ImageObject)

            Clipboard.SetDataObject(n.Subtitle, True)

        End If
    End Sub

#End Region

    ''' <summary>
    ''' 選択されている図形を現在のビューから削除する。
    ''' </summary>
    Private Sub DeleteFromView()

        ' Does nothing when CreateDeleteCommand finds nothing to delete. The selection is cleared
        ' after the command is applied, so the grids stop showing removed elements, and the
        ' applied command is then recorded.
        Dim command As SymbolCommands = CreateDeleteCommand()

        If command Is Nothing Then
            Exit Sub
        End If

        command.Apply()
        Instance.SelectItem(Nothing, False)
        UndoManager.Execute(command)
        pb.Invalidate()

    End Sub

    ''' <summary>
    ''' 選択されている図形を完全に削除する。
    ''' </summary>
    Private Sub DeleteCompletely()

        ' The names of the selected nodes are collected first. After the view-removal steps from
        ' CreateDeleteCommand, each of those names also gets a registry removal. Both callers have
        ' already checked that each selected node is in exactly one view.
        Dim names As New List(Of String)

        For Each item As ConnectorNodeBase In CurrentView.SelectedItems
            If TypeOf item Is ImageObject Then
                Dim node As ImageObject = TryCast(item, ImageObject)
                names.Add(node.Name)
            End If
        Next

        Dim command As SymbolCommands = CreateDeleteCommand()

        If command Is Nothing Then
            Exit Sub
        End If

        For Each nodeName As String In names
            command.AddObjectRemoval(nodeName)
        Next

        command.Apply()
        Instance.SelectItem(Nothing, False)
        UndoManager.Execute(command)
        pb.Invalidate()

    End Sub

    Private Sub tvNodes_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvNodes.BeforeExpand
        If m_suppressTreeToggle Then
            e.Cancel = True
            m_suppressTreeToggle = False
        End If
    End Sub

    Private Sub tvNodes_BeforeCollapse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvNodes.BeforeCollapse
        If m_suppressTreeToggle Then
            e.Cancel = True
            m_suppressTreeToggle = False
        End If
    End Sub

    Private Sub tvNodes_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvNodes.MouseDown

        ' A left double-click sets the suppression flag; any other press clears it.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso e.Clicks = 2 Then
            m_suppressTreeToggle = True
            Return
        End If

        m_suppressTreeToggle = False

    End Sub

    Private Sub tsmiEditView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiEditView.Click

        ' Opens the view dialog on the current view, and repaints once it closes.
        Dim editor As New ViewEditDialog(CurrentView)
        editor.ShowDialog()
        pb.Invalidate()

    End Sub

    Private Sub tsmiAddView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAddView.Click

        ' At most 100 views: when 100 already exist, a new one is refused. The combo is rebuilt
        ' only when the dialog returns OK, and the selection is cleared either way.
        If 100 <= ViewCollection.Current.Count Then
            MessageBox.Show("ビューの数が多すぎます。" + vbLf + _
            "ビューは最大" + 100.ToString() + "個まで作成することができます。", "ビューの作成", _
                       MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            'ビュー追加後、ビューへ切り替える必要がある。
            Dim editor As New ViewEditDialog()
            editor.ShowDialog()
            If editor.DialogResult = DialogResult.OK Then
                RefreshViewCombo()
            End If

            SelectItem(Nothing, False)
        End If

        pb.Invalidate()

    End Sub

    ''' <summary>
    ''' ステータスバーに文字列を表示する
    ''' </summary>
    Public Sub SetStatusText(ByVal text As String)
        ' Writes the status bar explanation; the expand and import flows pass an empty string to
        ' clear it.
        tssExplain.Text = text
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing is cancelled when the save prompt is cancelled, or when the user chose to save
        ' but no save took place.
        If IsSaveCancelled() Then
            e.Cancel = True
        End If
    End Sub

End Class
End Namespace

' Holds one diagram view: its nodes keyed by name, its raw links, its size, transform and zoom,
' and a tree of TreeNodes that mirrors how nodes are grouped inside container nodes. The read-only
' collection properties build fresh read-only lists from Nodes and Links on each call. MergedLinks
' derives the set of links to draw by folding detached nodes into the nodes that hold them. It
' caches that set until MarkLinksDirty is called, which AddToTreeUnder does whenever a node's
' group changes. Save and Load share one binary layout, and Clone copies the view against another
' ObjectRegistry.
Imports App.Model
Imports App.Files

Namespace Brilenex.Container

    ''' <summary>
    ''' ビュー
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Default size used by the create dialog; with these values Bounds spans 0,0 to 2560 by
        ''' 2048.
        ''' </summary>
        Public Const DefaultWidth As Integer = 2560
        Public Const DefaultHeight As Integer = 2048

        Private _Background As DisplayMode
        ''' <summary>
        ''' Cache for MergedLinks. _LinksDirty starts False and _CachedLinks starts Nothing, so
        ''' MergedLinks returns an empty list until MarkLinksDirty has been called once.
        ''' </summary>
        Private _CachedLinks As System.Collections.ArrayList
        Private _LinksDirty As Boolean
        Private _Width As Integer
        Private _Height As Integer
        Private _Info As NamedItem
        ''' <summary>
        ''' Keyed by node name. SortedList.Add throws on a duplicate name, so names must be unique
        ''' within a view.
        ''' </summary>
        Private _Nodes As System.Collections.SortedList
        Private _Links As System.Collections.ArrayList
        Private _Transform As System.Drawing.Drawing2D.Matrix
        Private _Zoom As Single
        Private _RootNode As System.Windows.Forms.TreeNode
        Private _Selection As DiagramElement

        Public ReadOnly Property Nodes() As System.Collections.SortedList
            Get
                ' Returns the live list, not a copy.
                Return _Nodes
            End Get
        End Property

        Public ReadOnly Property Links() As System.Collections.ArrayList
            Get
                ' Returns the live list. Callers that add or remove links must call MarkLinksDirty
                ' for MergedLinks to see the change.
                Return _Links
            End Get
        End Property

        ''' <summary>
        ''' 背景の種類
        ''' </summary>
        Public Property Background() As DisplayMode
            Get
                Return _Background
            End Get
            Set(ByVal value As DisplayMode)
                _Background = value

                ' Every node's Tag follows the background, matching the Tag that CreateNode gives
                ' new nodes.
                For Each node As ImageObject In Nodes.Values
                    node.Tag = value
                Next node
            End Set
        End Property

        Public Property Transform() As System.Drawing.Drawing2D.Matrix
            Get
                Return _Transform
            End Get
            Set(ByVal value As System.Drawing.Drawing2D.Matrix)
                _Transform = value
            End Set
        End Property

        Public Property Zoom() As Single
            Get
                Return _Zoom
            End Get
            Set(ByVal value As Single)
                _Zoom = value
            End Set
        End Property

        Public ReadOnly Property RootNode() As System.Windows.Forms.TreeNode
            Get
                Return _RootNode
            End Get
        End Property

        Public Property Width() As Integer
            Get
                Return _Width
            End Get
            Set(ByVal value As Integer)
                _Width = value
            End Set
        End Property

        Public Property Height() As Integer
            Get
                Return _Height
            End Get
            Set(ByVal value As Integer)
                _Height = value
            End Set
        End Property

        Public ReadOnly Property Bounds() As System.Drawing.RectangleF
            Get
                ' The origin is always 0,0, and only Width and Height set the extent. The edit
                ' dialog uses this rectangle to check that nodes fit.
                Return New System.Drawing.RectangleF(0.0F, 0.0F, CSng(Width), CSng(Height))
            End Get
        End Property

        Public Property Selection() As DiagramElement
            Get
                Return _Selection
            End Get
            Set(ByVal value As DiagramElement)
                _Selection = value
            End Set
        End Property

        Friend Sub New(title As String, id As Integer, viewWidth As Integer, viewHeight As Integer)
            ' The key is the full type name plus the id padded to five digits; for example, id 3
            ' gives a key ending in .00003. ViewCollection.NextId reads this trailing number back.
            Dim key As String = Me.GetType().ToString() + "." + id.ToString("00000")

            _Info = New NamedItem(key, title)
            _Nodes = New System.Collections.SortedList
            _Links = New System.Collections.ArrayList
            _Transform = New System.Drawing.Drawing2D.Matrix
            _Zoom = 1.0F

            _RootNode = New System.Windows.Forms.TreeNode("Root")
            _RootNode.Tag = "root"
            _RootNode.SelectedImageIndex = ObjectRegistry.ObjectTypes.Count
            _RootNode.ImageIndex = ObjectRegistry.ObjectTypes.Count

            Me.Width = viewWidth
            Me.Height = viewHeight
        End Sub

        ''' <summary>
        ''' Used by Load and Clone to rebuild a view with an existing key. Unlike the other
        ''' constructor, it sets the background to Normal.
        ''' </summary>
        Private Sub New(key As String, title As String, viewWidth As Integer, viewHeight As Integer)
            _Background = DisplayMode.Normal
            _Info = New NamedItem(key, title)
            _Nodes = New System.Collections.SortedList
            _Links = New System.Collections.ArrayList
            _Transform = New System.Drawing.Drawing2D.Matrix
            _Zoom = 1.0F

            _RootNode = New System.Windows.Forms.TreeNode("Root")
            _RootNode.Tag = "root"
            _RootNode.SelectedImageIndex = ObjectRegistry.ObjectTypes.Count
            _RootNode.ImageIndex = ObjectRegistry.ObjectTypes.Count

            Me.Width = viewWidth
            Me.Height = viewHeight
        End Sub

        ''' <summary>
        ''' ビューの情報を取得します。
        ''' </summary>
        Public ReadOnly Property Info() As NamedItem
            Get
                Return _Info
            End Get
        End Property

        ''' <summary>
        ''' ビューを識別するためのIDを取得します。
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                Return _Info.Key
            End Get
        End Property

        ''' <summary>
        ''' 名称を取得または設定します。
        ''' </summary>
        Public Property Title() As String
            Get
                Return _Info.Value
            End Get
            Set(ByVal value As String)
                _Info.Value = value
            End Set
        End Property

        ''' <summary>
        ''' ノードの数を取得します。
        ''' </summary>
        Public ReadOnly Property NodeCount() As Integer
            Get
                Return Nodes.Count
            End Get
        End Property

        ''' <summary>
        ''' すべてのノードとリンクを取得します。
        ''' </summary>
        ''' <returns>すべてのノードとリンクを格納した配列</returns>
        Public ReadOnly Property AllItems() As System.Collections.ArrayList
            Get
                Dim cols As New System.Collections.ArrayList

                ' Nodes with their frames come first, then the merged links rather than the raw
                ' Links. Reading this property therefore rebuilds the link cache when it is dirty.
                cols.AddRange(Ports)
                cols.AddRange(MergedLinks)

                cols = System.Collections.ArrayList.ReadOnly(cols)

                Return cols
            End Get
        End Property

        ''' <summary>
        ''' すべてのノードを取得します。
        ''' </summary>
        ''' <returns>すべてのノードを格納した配列</returns>
        Public ReadOnly Property Ports() As System.Collections.ArrayList
            Get
                Dim cols As New System.Collections.ArrayList

                ' Each node is followed directly by its frame, if it has one, in the key order of
                ' Nodes. The read-only wrapper stops callers from adding or removing, but the
                ' elements themselves stay live.
                For Each node As ImageObject In Me.Nodes.Values
                    cols.Add(node)

                    If node.Frame IsNot Nothing Then cols.Add(node.Frame)
                Next node

                cols = System.Collections.ArrayList.ReadOnly(cols)

                Return cols
            End Get
        End Property

        Public ReadOnly Property SelectedItems() As System.Collections.ArrayList
            Get
                Dim cols As New System.Collections.ArrayList

                ' Every item here, frames included, must be a ConnectorNodeBase, or the loop's cast
                ' throws.
                For Each item As ConnectorNodeBase In Ports
                    If item.Selected Then cols.Add(item)
                Next item

                cols = System.Collections.ArrayList.ReadOnly(cols)

                Return cols
            End Get
        End Property

        Public ReadOnly Property OrderedNodes() As System.Collections.Generic.SortedList(Of String, ImageObject)
            Get
                Dim cols As New System.Collections.Generic.SortedList(Of String, ImageObject)

                For Each node As ImageObject In Nodes.Values
                    If node.Selected Then
                        Dim depth As Integer = GetDepth(node)
                        ' The key is the depth padded to five digits followed by the name, so
                        ' sorting puts shallower nodes first. A top-level node A gives 00000A, and
                        ' a node B two groups deep gives 00002B. Names are unique in Nodes, so
                        ' keys cannot collide.
                        cols.Add(depth.ToString("00000") + node.Name, node)
                    End If
                Next node

                Return cols
            End Get
        End Property

        Public ReadOnly Property SelectedPorts() As System.Collections.ArrayList
            Get
                Dim cols As New System.Collections.ArrayList

                ' SelectedItems already holds only the selected nodes and frames; this loop drops
                ' the LabelShape ones.
                For Each item As ConnectorNodeBase In SelectedItems
                    If Not TypeOf item Is LabelShape Then cols.Add(item)
                Next item

                cols = System.Collections.ArrayList.ReadOnly(cols)

                Return cols
            End Get
        End Property

        Public ReadOnly Property SelectedLinks() As System.Collections.ArrayList
            Get
                Dim cols As New System.Collections.ArrayList

                ' Reads the raw Links, not MergedLinks, so connectors built only for MergedLinks
                ' never appear here.
                For Each item As Connector In Links
                    If item.Selected Then cols.Add(item)
                Next item

                cols = System.Collections.ArrayList.ReadOnly(cols)

                Return cols
            End Get
        End Property

        Public ReadOnly Property ContainerNodes() As System.Collections.ArrayList
            Get
                Dim cols As New System.Collections.ArrayList

                For Each node As ImageObject In Nodes.Values
                    ' These are the candidates AddToTree searches for a node's enclosing
                    ' container.
                    If node.IsAttached AndAlso Not node.IsDetached Then
                        cols.Add(node)
                    End If
                Next node

                cols = System.Collections.ArrayList.ReadOnly(cols)

                Return cols
            End Get
        End Property

        ''' <summary>
        ''' すべてのリンクを取得します。
        ''' </summary>
        Public ReadOnly Property MergedLinks() As System.Collections.ArrayList
            Get
                ' Rebuilt only when dirty. When the cache is clean, the cached list is returned,
                ' or a new empty list if nothing was cached yet. The rebuild has two passes: the
                ' first merges raw links by their endpoints' undetached nodes, and the second
                ' marks line ends Nuki by comparing links between containers with links inside
                ' them.
                If _LinksDirty Then
                    Dim tempLinks As New System.Collections.Hashtable
                    For Each conn As Connector In Links
                        ''一旦更新フラグをなしにする
                        conn.StartEnd.Style = LineStyle.Used
                        conn.EndEnd.Style = LineStyle.Used

                        ''↓新しいリンクを作る
                        Dim tempNode1 As ImageObject = GetOriginal(conn.Source)
                        Dim tempNode2 As ImageObject = GetOriginal(conn.Target)
                        Dim tempKey As String = GetLinkKey(tempNode1, tempNode2)
                        Dim tempLink As Connector

                        ' A link between two undetached nodes is kept as it is. Otherwise a new
                        ' connector is built between the resolved nodes, copying only the two fill
                        ' flags.
                        If Not conn.Source.IsDetached AndAlso Not conn.Target.IsDetached Then
                            tempLink = conn
                        Else
                            tempLink = New Connector(tempNode1, tempNode2, False, New ConnectorEnd(conn.StartEnd.IsFilled), New ConnectorEnd(conn.EndEnd.IsFilled))
                        End If

                        ' For a key already seen, the new link's ends are lined up with the stored
                        ' link's direction. If the stored link starts at tempNode1, start pairs
                        ' with start; otherwise the ends pair crosswise.
                        If tempLinks.ContainsKey(tempKey) Then

                            Dim temp As Link = CType(tempLinks(tempKey), Link)
                            Dim temp1 As ConnectorEnd = Nothing
                            Dim temp2 As ConnectorEnd = Nothing

                            If temp.FromNode Is tempNode1 Then
                                temp1 = tempLink.StartEnd
                                temp2 = tempLink.EndEnd
                            Else
                                temp1 = tempLink.EndEnd
                                temp2 = tempLink.StartEnd
                            End If

                            ' A visible stored link gives its filled ends to the new link, which
                            ' then replaces it. An invisible one instead takes the new link's
                            ' filled ends and stays. Fills are only ever added, so one filled end
                            ' among duplicates makes the merged end filled.
                            If temp.Visible Then
                                If temp.StartEnd.IsFilled Then
                                    temp1.IsFilled = True
                                End If
                                If temp.EndEnd.IsFilled Then
                                    temp2.IsFilled = True
                                End If

                                tempLinks(tempKey) = tempLink
                            Else
                                If temp1.IsFilled Then
                                    temp.StartEnd.IsFilled = True
                                End If
                                If temp2.IsFilled Then
                                    temp.EndEnd.IsFilled = True
                                End If
                            End If
                        ElseIf tempNode1 IsNot tempNode2 Then
                            tempLinks.Add(tempKey, tempLink)
                        End If
                        ''↑ここまで
                    Next conn

                    ''↓ノードと隣接するノードの関係を調べる
                    Dim tempLinksArray As New System.Collections.ArrayList
                    For Each targetLink As Connector In tempLinks.Values
                        Dim targetLeft As Boolean = targetLink.Source.IsAttached
                        Dim targetRight As Boolean = targetLink.Target.IsAttached

                        ' Both ends attached: this link is compared with every other merged link
                        ' that runs between members of its two ends, in either direction.
                        If targetLeft AndAlso targetRight Then
                            For Each tempLink As Connector In tempLinks.Values
                                If targetLink IsNot tempLink Then
                                    Dim targetLeftChild As ContainerShape = targetLink.Source.Members
                                    Dim targetRightChild As ContainerShape = targetLink.Target.Members

                                    If (targetLeftChild.IsInside(tempLink.Source, True, True) AndAlso targetRightChild.IsInside(tempLink.Target, True, True)) OrElse _
                                       (targetLeftChild.IsInside(tempLink.Target, True, True) AndAlso targetRightChild.IsInside(tempLink.Source, True, True)) Then

                                        Dim tempEdge1 As ConnectorEnd = Nothing
                                        Dim tempEdge2 As ConnectorEnd = Nothing

                                        If targetLeftChild.IsInside(tempLink.Source, True, True) Then
                                            tempEdge1 = tempLink.StartEnd
                                            tempEdge2 = tempLink.EndEnd
                                        Else
                                            tempEdge1 = tempLink.EndEnd
                                            tempEdge2 = tempLink.StartEnd
                                        End If

                                        ' An end is marked Nuki when it and the matching end of
                                        ' the inner link are both filled. It is also marked
                                        ' whenever it is unfilled, whatever the inner link has.
                                        If targetLink.StartEnd.IsFilled AndAlso tempEdge1.IsFilled Then
                                            targetLink.StartEnd.Style = LineStyle.Nuki
                                        End If

                                        If targetLink.EndEnd.IsFilled AndAlso tempEdge2.IsFilled Then
                                            targetLink.EndEnd.Style = LineStyle.Nuki
                                        End If

                                        If Not targetLink.StartEnd.IsFilled Then
                                            targetLink.StartEnd.Style = LineStyle.Nuki
                                        End If

                                        If Not targetLink.EndEnd.IsFilled Then
                                            targetLink.EndEnd.Style = LineStyle.Nuki
                                        End If
                                    End If
                                End If
                            Next tempLink
                        ElseIf targetLeft OrElse targetRight Then
                            Dim targetChild As ConnectorNodeBase = Nothing
                            Dim targetParent As ContainerShape = Nothing
                            If targetLeft Then
                                targetChild = targetLink.Target
                                targetParent = targetLink.Source.Members
                            End If
                            If targetRight Then
                                targetChild = targetLink.Source
                                targetParent = targetLink.Target.Members
                            End If

                            For Each tempLink As Link In tempLinks.Values
                                If targetLink IsNot tempLink Then
                                    If tempLink.FromNode Is targetChild OrElse tempLink.ToNode Is targetChild Then
                                        Dim opposite As ConnectorNodeBase = Nothing
                                        If tempLink.FromNode Is targetChild Then
                                            opposite = tempLink.ToNode
                                        Else
                                            opposite = tempLink.FromNode
                                        End If

                                        If targetParent.IsInside(opposite) Then
                                            Dim targetChildEdge As ConnectorEnd = Nothing
                                            Dim targetParentEdge As ConnectorEnd = Nothing

                                            ' The inner link's ends are paired with this link's
                                            ' ends by whether the two links share their start node
                                            ' or their end node.
                                            If targetLink.Source Is tempLink.FromNode OrElse targetLink.Target Is tempLink.ToNode Then
                                                targetChildEdge = tempLink.StartEnd
                                                targetParentEdge = tempLink.EndEnd
                                            Else
                                                targetChildEdge = tempLink.EndEnd
                                                targetParentEdge = tempLink.StartEnd
                                            End If

                                            If targetLink.StartEnd.IsFilled AndAlso targetChildEdge.IsFilled Then
                                                targetLink.StartEnd.Style = LineStyle.Nuki
                                            End If

                                            If targetLink.EndEnd.IsFilled AndAlso targetParentEdge.IsFilled Then
                                                targetLink.EndEnd.Style = LineStyle.Nuki
                                            End If

                                            If Not targetLink.StartEnd.IsFilled Then
                                                targetLink.StartEnd.Style = LineStyle.Nuki
                                            End If

                                            If Not targetLink.EndEnd.IsFilled Then
                                                targetLink.EndEnd.Style = LineStyle.Nuki
                                            End If
                                        End If
                                    End If
                                End If
                            Next tempLink
                        End If

                    Next targetLink
                    ''↑ここまで

                    Dim result As New System.Collections.ArrayList(tempLinks.Values)
                    ' The result holds the merged connectors in Hashtable order, which is not the
                    ' order of Links.
                    result = System.Collections.ArrayList.ReadOnly(result)

                    _CachedLinks = result
                    _LinksDirty = False
                ElseIf _CachedLinks Is Nothing Then
                    Dim result As New System.Collections.ArrayList
                    Return result
                Else
                    Return _CachedLinks
                End If

                Return _CachedLinks
            End Get
        End Property

        ''' <summary>
        ''' Follows the group chain upward while a node is detached. If C is detached inside B, and
        ''' B is detached inside A, which is not detached, the result is A.
        ''' </summary>
        Private Function GetOriginal(node As ImageObject) As ImageObject
            Dim result As ImageObject = Nothing

            If node.IsDetached Then
                result = GetOriginal(FindNodeByPort(node.Group))
            Else
                result = node
            End If

            Return result
        End Function

        Private Shared Function GetLinkKey(node1 As ImageObject, node2 As ImageObject) As String
            Dim result As String = Nothing

            ' Orders the two names with String.CompareTo, so the key does not depend on direction;
            ' names N2 and N1 give N1/N2.
            If node1.Name.CompareTo(node2.Name) < 0 Then
                result = node1.Name + "/" + node2.Name
            Else
                result = node2.Name + "/" + node1.Name
            End If

            Return result
        End Function

        Public Sub MarkLinksDirty()
            ' The next read of MergedLinks, and so of AllItems, rebuilds the merged links.
            _LinksDirty = True
        End Sub

        ''' <summary>
        ''' ビューをバイナリ形式で出力します。
        ''' </summary>
        Public Shared Sub Save(w As System.IO.BinaryWriter, view As View)
            ' Layout: name, title, width, height, background as one byte, node count, each node's
            ' data, then each node's link data in the same order, then the raw link count and each
            ' link. Load reads everything back in exactly this order.
            w.Write(view.Name)
            w.Write(view.Title)
            w.Write(view.Width)
            w.Write(view.Height)
            ' CByte requires the background value to lie between 0 and 255.
            w.Write(CByte(view.Background))

            w.Write(view._Nodes.Values.Count)

            For Each node As ImageObject In view._Nodes.Values
                ImageObject.WriteData(w, node)
            Next node

            For Each node As ImageObject In view._Nodes.Values
                ImageObject.WriteLinks(w, node)
            Next node

            w.Write(view.Links.Count)

            For Each link As Connector In view.Links
                Connector.Save(w, link)
            Next link
        End Sub

        ''' <summary>
        ''' ビューをバイナリ形式で読み込みます。
        ''' </summary>
        Public Shared Function Load(r As System.IO.BinaryReader) As View
            Dim id As String = r.ReadString()
            Dim title As String = r.ReadString()
            Dim viewWidth As Integer = r.ReadInt32()
            Dim viewHeight As Integer = r.ReadInt32()
            Dim modeByte As Byte = r.ReadByte()
            Dim mode As DisplayMode = CType(modeByte, DisplayMode)

            ' The stored name is reused as the key, so a loaded view keeps its id.
            Dim view As New View(id, title, viewWidth, viewHeight)

            Dim count As Integer = r.ReadInt32()
            For i As Integer = 0 To count - 1
                Dim nodeName As String = r.ReadString()
                ' Each node is matched to the object with the same name in the current registry,
                ' so the registry must already hold those objects.
                Dim origin As LabelNode = ObjectRegistry.Current.FindObject(nodeName)

                Dim node As ImageObject = ImageObject.ReadObject(r, nodeName, origin)

                view.Nodes.Add(node.Name, node)
                TreeHelper.AddNode(node.Name, node.GetLabel(False, DisplayMode.Auto), ObjectRegistry.GetImageIndex(node), view.RootNode)
            Next i

            ' This second loop mirrors Save, which writes every node's data before any node's link
            ' data; ReadLinks receives the full Nodes list.
            For i As Integer = 0 To count - 1
                ImageObject.ReadLinks(r, view.Nodes)
            Next i

            ' Tree entries are first added under the root. They are moved under their group's
            ' entry only here, once all nodes and link data have been read.
            For Each node As ImageObject In view.Nodes.Values
                TreeHelper.MoveNode(view.RootNode, node.Name, node.GetLabel(False, DisplayMode.Auto), ObjectRegistry.GetImageIndex(node), view.GetTreeNode(node).Tag.ToString())
            Next node

            Dim cntLink As Integer = r.ReadInt32()
            For i As Integer = 0 To cntLink - 1
                Dim tempLink As Connector = Connector.Load(r, view.Nodes)
                view.Links.Add(tempLink)
            Next i

            ' Set through the property last, so every loaded node's Tag takes the saved mode.
            view.Background = mode

            Return view
        End Function

        ''' <summary>
        ''' Linear search for the node whose Members is this exact object; returns Nothing when none
        ''' matches.
        ''' </summary>
        Public Function FindNodeByPort(port As ContainerShape) As ImageObject
            Dim result As ImageObject = Nothing

            For Each node As ImageObject In Nodes.Values
                If node.Members Is port Then
                    result = node
                    Exit For
                End If
            Next node

            Return result
        End Function

        Public Function FindNodeByItem(item As LabelNode) As ImageObject
            Dim result As ImageObject = Nothing

            For Each node As ImageObject In Nodes.Values
                If node.Data Is item Then
                    result = node
                    Exit For
                End If
            Next node

            Return result
        End Function

        Public Function FindNodeByAny(item As ConnectorNodeBase) As ImageObject
            Dim result As ImageObject = Nothing

            ' Types are tested in this order and the first match wins; any other type gives
            ' Nothing.
            If TypeOf item Is ContainerShape Then
                result = FindNodeByPort(CType(item, ContainerShape))
            ElseIf TypeOf item Is LabelNode Then
                result = FindNodeByItem(CType(item, LabelNode))
            ElseIf TypeOf item Is ImageObject Then
                result = CType(item, ImageObject)
            Else
                result = Nothing
            End If

            Return result
        End Function

        ''' <summary>
        ''' 指定した文字列のIDを持つノードを取得します。
        ''' </summary>
        ''' <param name="nodeName">ノードID</param>
        ''' <returns>ノード</returns>
        Public Function FindNodeByName(nodeName As String) As ImageObject
            Dim result As ImageObject = Nothing

            ' Linear scan comparing Name; returns Nothing when absent.
            For Each node As ImageObject In Nodes.Values
                If node.Name = nodeName Then
                    result = node
                    Exit For
                End If
            Next node

            Return result
        End Function

        ''' <summary>
        ''' 指定した文字列のIDを持つノードを取得します。
        ''' </summary>
        ''' <param name="itemName">ノードID</param>
        ''' <returns>ノード</returns>
        Public Function FindItemByName(itemName As String) As DiagramElement
            Dim result As DiagramElement = Nothing

            ' Searches by Caption over AllItems, so merged links are included and a dirty link
            ' cache is rebuilt first.
            For Each item As DiagramElement In AllItems
                If item.Caption = itemName Then
                    result = item
                    Exit For
                End If
            Next item

            Return result
        End Function

        Public Function FindPortByName(portName As String) As ConnectorNodeBase
            Dim result As ConnectorNodeBase = Nothing

            For Each item As ConnectorNodeBase In Ports
                If item.Caption = portName Then
                    result = item
                    Exit For
                End If
            Next item

            Return result
        End Function

        Public Function GetDepth(node As ImageObject) As Integer
            Dim result As Integer = 0

            ' Depth counts the groups above a node, found by matching the group's Caption against
            ' node names. With A at the top, B inside A and C inside B, C has depth 2. A group
            ' that matches no node counts as depth 0.
            If node.Group Is Nothing Then
                Return 0
            Else
                For Each tempNode As ImageObject In Nodes.Values
                    If node.Group.Caption = tempNode.Name Then
                        result = GetDepth(tempNode) + 1
                        Exit For
                    End If
                Next tempNode
            End If

            Return result
        End Function

        Public Sub AddToTree(node As ImageObject)
            AddToTree(node, False)
        End Sub

        Public Sub AddToTree(node As ImageObject, doBind As Boolean)
            Dim topNodeContent As ContainerShape = Nothing

            ' Finds the innermost container that holds the node: a candidate replaces the current
            ' one when it lies inside it. With A containing B containing the node, B wins. When no
            ' container holds the node, Nothing is passed on as the parent.
            For Each leafNode As ImageObject In ContainerNodes
                Dim tempNodeContent As ContainerShape = leafNode.Members

                If tempNodeContent.IsInside(node, False, False) Then
                    If topNodeContent Is Nothing Then
                        topNodeContent = tempNodeContent
                    Else
                        If topNodeContent.IsInside(tempNodeContent, False, False) Then
                            topNodeContent = tempNodeContent
                        End If
                    End If
                End If
            Next leafNode

            AddToTreeUnder(node, doBind, topNodeContent)
        End Sub

        Public Sub AddToTreeUnder(node As ImageObject, doBind As Boolean, parent As ContainerShape)
            Dim isChild As Boolean = False

            ' When SetGroup returns True, the link cache is marked dirty and the tree entry is
            ' moved under GetTreeNode: the group owner's entry, or the root. When it returns
            ' False, the entry moves only if doBind is set.
            isChild = node.SetGroup(parent)

            If isChild Then
                MarkLinksDirty()
                TreeHelper.MoveNode(RootNode, node.Name, node.GetLabel(False, DisplayMode.Auto), ObjectRegistry.GetImageIndex(node), GetTreeNode(node).Tag.ToString())
            Else
                If doBind Then
                    TreeHelper.MoveNode(RootNode, node.Name, node.GetLabel(False, DisplayMode.Auto), ObjectRegistry.GetImageIndex(node), GetTreeNode(node).Tag.ToString())
                End If
            End If
        End Sub

        Public Function ContainsItem(item As LabelNode) As Boolean
            Dim result As Boolean = False

            For Each node As ImageObject In _Nodes.Values
                ' Compares each node's Data by reference, so CreateNode gives each registry object
                ' at most one node per view.
                If item Is node.Data Then
                    result = True
                    Exit For
                End If
            Next node

            Return result
        End Function

        Public Sub AddNode(node As ImageObject)
            ' A view holds at most 500 nodes; adding the 501st throws.
            If 500 <= NodeCount Then
                Throw New System.Exception("ノードの数が最大値を超えています。")
            End If

            ' SortedList.Add throws on an existing name. AddToTree with doBind True always moves
            ' the tree entry.
            _Nodes.Add(node.Name, node)
            AddToTree(node, True)
        End Sub

        Public Function CreateNode(item As LabelNode, x As Single, y As Single) As ImageObject
            If 500 <= NodeCount Then
                Throw New System.Exception("ノードの数が最大値を超えています。")
            End If

            Dim node As ImageObject = Nothing
            ' Returns Nothing and adds nothing when the view already has a node for this object.
            If Not ContainsItem(item) Then
                node = New ImageObject(item, x, y)
                node.Tag = Background

                AddNode(node)
            End If

            Return node
        End Function

        Public Sub RemoveNode(node As ImageObject)
            ' Links touching the node are first gathered into a separate list, so removing them
            ' from Links does not disturb the loop.
            Dim array As List(Of Connector) = GetLinksOfNode(node)
            For Each link As Connector In array
                Links.Remove(link)
            Next link
            Nodes.Remove(node.Name)
        End Sub

        Public Function FindLink(leftNodeName As String, rightNodeName As String) As Connector
            Dim result As Connector = Nothing

            For Each link As Connector In Links
                ' Matches by node name in either direction, so FindLink(A, B) also finds a link
                ' stored from B to A; only the first match is returned.
                If (link.Source.Name = leftNodeName AndAlso link.Target.Name = rightNodeName) OrElse (link.Source.Name = rightNodeName AndAlso link.Target.Name = leftNodeName) Then
                    result = link
                    Exit For
                End If
            Next link

            Return result
        End Function

        Public Function GetLinksOfNode(node As ImageObject) As List(Of Connector)
            Dim result As New List(Of Connector)

            ' Walks Links from the end, so the result lists matching links in reverse order;
            ' endpoints are matched by name.
            For count As Integer = Links.Count - 1 To 0 Step -1
                Dim link As Connector = TryCast(Links(count), Connector)
                If link.Source.Name = node.Name OrElse link.Target.Name = node.Name Then
                    result.Add(link)
                End If
            Next count

            Return result
        End Function

        Public Function FindLinkByTitle(leftText As String, rightText As String) As Connector
            Dim result As Connector = Nothing

            ' Same as FindLink but matches the endpoints' Text.
            For Each link As Connector In Links
                If (link.Source.Text = leftText AndAlso link.Target.Text = rightText) OrElse (link.Source.Text = rightText AndAlso link.Target.Text = leftText) Then
                    result = link
                    Exit For
                End If
            Next link

            Return result
        End Function

        Public Function GetTreeNode(node As ImageObject) As System.Windows.Forms.TreeNode
            Dim result As System.Windows.Forms.TreeNode = Nothing

            ' Returns the tree node under which this node's entry sits: its group owner's entry,
            ' found by name, or the root for an ungrouped node.
            If Not node.Group Is Nothing Then
                result = TreeHelper.FindNode(RootNode, node.Group.OwnerNode.Name)
            Else
                result = Me.RootNode
            End If

            Return result
        End Function

        Public Function Clone(registry As ObjectRegistry) As View
            ' Nodes are cloned against the registry object with the same name, and AddNode first
            ' places each one by geometry. The second pass re-applies the source's groups with
            ' doBind False, so the recorded grouping wins. Links are rebuilt from endpoint names,
            ' keeping their fills and Enabled flag.
            Dim view As New View(Me.Name, Me.Title, Me.Width, Me.Height)

            For Each node As ImageObject In Nodes.Values
                Dim originalItem As LabelNode = registry.FindObject(node.Name)
                Dim newNode As ImageObject = node.Clone(originalItem)

                view.AddNode(newNode)
            Next node

            For Each node As ImageObject In Nodes.Values
                Dim newNode As ImageObject = CType(view.Nodes(node.Name), ImageObject)

                If node.Group IsNot Nothing Then
                    view.AddToTreeUnder(newNode, False, (TryCast(view.Nodes(node.Group.OwnerNode.Name), ImageObject)).Members)
                End If
            Next node

            For Each link As Connector In Links
                Dim newLeftNode As ImageObject = CType(view.Nodes(link.Source.Name), ImageObject)
                Dim newRightNode As ImageObject = CType(view.Nodes(link.Target.Name), ImageObject)
                Dim newLink As New Connector(newLeftNode, newRightNode, True, link.StartEnd.IsFilled, link.EndEnd.IsFilled, link.Enabled)
                view.Links.Add(newLink)
            Next link

            ' Matrix.Clone gives the copy its own transform. The background is set through the
            ' field, so node Tags are not reassigned here.
            view.Transform = Transform.Clone()
            view.Zoom = Zoom
            view._Background = Me.Background

            Return view
        End Function

        Public Shared Function CreateNodeByName(view As View, nodeName As String, x As Integer, y As Integer) As ImageObject
            Dim node As ImageObject = Nothing

            ' The name is added to the current registry first. The result is Nothing when this
            ' view already has a node for that object.
            Dim item As LabelNode = ObjectRegistry.Current.AddObject(nodeName)

            node = view.CreateNode(item, x, y)

            Return node
        End Function

        Public Sub ClearSelection()
            ' AllItems covers nodes, frames and merged links, so a dirty link cache is rebuilt
            ' here.
            For Each item As DiagramElement In Me.AllItems
                item.Selected = False
            Next item
        End Sub
    End Class
End Namespace

' Keeps the diagram's objects grouped by symbol type and mirrors them in a tree for the object
' list window. Each type that has objects owns one SortedList in Groups, keyed by object IDs of
' the form type.number. It also owns a tree node under the root, tagged with the type name, whose
' children are tagged with object IDs. AddObject allocates the lowest free number and builds the
' tree nodes, and RemoveObject undoes both. Save and Load write and rebuild the groups plus the
' renamed type texts. The shared type table supplies names, images and image indices, and the
' shared Current instance is the one the window shows.
Imports App.Files
Imports App.Model

Namespace Brilenex.Container
Public Class ObjectRegistry
    ''' <summary>
    ''' Tree root tagged "root"; its image index is set past all the type images.
    ''' </summary>
    Private _rootNode As TreeNode

    ''' <summary>
    ''' Replaced by Load and ResetCurrent; the object list window shows its RootNode.
    ''' </summary>
    Public Shared Property Current() As ObjectRegistry
        Get
            Return _current
        End Get
        Set(ByVal value As ObjectRegistry)
            _current = value
        End Set
    End Property

    ''' <summary>
    ''' One SortedList per type, each identified only through its entries' OwnerTitle. That is why
    ''' RemoveObject drops a list together with its last entry, since FindGroup cannot identify an
    ''' empty list.
    ''' </summary>
    Public Property Groups() As System.Collections.ArrayList
        Get
            Return _groups
        End Get
        Set(ByVal value As ArrayList)
            _groups = value
        End Set
    End Property

    Public ReadOnly Property RootNode() As TreeNode
        Get
            Return _rootNode
        End Get
    End Property

    ''' <summary>
    ''' Built on the first read while the field is Nothing. A Hashtable does not enumerate in
    ''' insertion order, so image indices follow its key enumeration, which both BuildImageList and
    ''' GetImageIndex walk.
    ''' </summary>
    Public Shared ReadOnly Property ObjectTypes() As System.Collections.Hashtable
        Get
            If _objectTypes Is Nothing Then
                _objectTypes = New System.Collections.Hashtable
                Dim key As String = "Square"
                Dim data As SymbolImageData = New SymbolImageData(key, "四角", Pictures.Square16, Pictures.Square32, Pictures.SquareLarge, Alignment.Center, 50)
                _objectTypes.Add(key, data)
                key = "Circle"
                data = New SymbolImageData(key, "丸", Pictures.Circle16, Pictures.Circle32, Pictures.CircleLarge, Alignment.Center, 60)
                _objectTypes.Add(key, data)
                key = "Data"
                data = New SymbolImageData(key, "データ", Pictures.Data16, Pictures.Data32, Pictures.DataLarge, Alignment.Center, 70)
                _objectTypes.Add(key, data)
                key = "Function"
                data = New SymbolImageData(key, "関数", Pictures.Function16, Pictures.Function32, Pictures.FunctionLarge, Alignment.Center, 80)
                _objectTypes.Add(key, data)
                key = "Document"
                data = New SymbolImageData(key, "書類", Pictures.Document16, Pictures.Document32, Pictures.DocumentLarge, Alignment.Center, 90)
                _objectTypes.Add(key, data)
                key = "Program"
                data = New SymbolImageData(key, "プログラム", Pictures.Program2_16, Pictures.Program2_32, Pictures.Program2Large, Alignment.Center, 100)
                _objectTypes.Add(key, data)
                key = "C# Program"
                data = New SymbolImageData(key, "C#プログラム", Pictures.ProgramCs16, Pictures.ProgramCs32, Pictures.ProgramCsLarge, Alignment.Center, 200)
                _objectTypes.Add(key, data)
                key = "VB Program"
                data = New SymbolImageData(key, "ＶＢプログラム", Pictures.ProgramVb16, Pictures.ProgramVb32, Pictures.ProgramVbLarge, Alignment.Center, 300)
                _objectTypes.Add(key, data)
                key = "Procedure"
                data = New SymbolImageData(key, "プロシージャ", Pictures.ProgramSql16, Pictures.ProgramSql32, Pictures.ProgramSqlLarge, Alignment.Center, 400)
                _objectTypes.Add(key, data)
                key = "Database"
                data = New SymbolImageData(key, "データベース", Pictures.Database16, Pictures.Database32, Pictures.DatabaseLarge, Alignment.Center, 500)
                _objectTypes.Add(key, data)
                key = "Schema"
                data = New SymbolImageData(key, "スキーマ", Pictures.Schema16, Pictures.Schema32, Pictures.SchemaLarge, Alignment.Center, 600)
                _objectTypes.Add(key, data)
                key = "View"
                data = New SymbolImageData(key, "ビュー", Pictures.View16, Pictures.View32, Pictures.ViewLarge, Alignment.Center, 700)
                _objectTypes.Add(key, data)
                key = "Table"
                data = New SymbolImageData(key, "テーブル", Pictures.Table16, Pictures.Table32, Pictures.TableLarge, Alignment.Center, 800)
                _objectTypes.Add(key, data)
                key = "Batchfile"
                data = New SymbolImageData(key, "バッチファイル", Pictures.FileBatch16, Pictures.FileBatch32, Pictures.FileBatchLarge, Alignment.Bottom, 900)
                _objectTypes.Add(key, data)
                key = "Excel file"
                data = New SymbolImageData(key, "エクセルファイル", Pictures.FileExcel16, Pictures.FileExcel32, Pictures.FileExcelLarge, Alignment.Bottom, 1000)
                _objectTypes.Add(key, data)
                key = "Word file"
                data = New SymbolImageData(key, "ワードファイル", Pictures.FileWord16, Pictures.FileWord32, Pictures.FileWordLarge, Alignment.Bottom, 1100)
                _objectTypes.Add(key, data)
                key = "CSV file"
                data = New SymbolImageData(key, "CSVファイル", Pictures.FileCsv16, Pictures.FileCsv32, Pictures.FileCsvLarge, Alignment.Bottom, 1200)
                _objectTypes.Add(key, data)
                key = "SQL file"
                data = New SymbolImageData(key, "SQLファイル", Pictures.FileSql16, Pictures.FileSql32, Pictures.FileSqlLarge, Alignment.Bottom, 1300)
                _objectTypes.Add(key, data)
                key = "PersonalComputer"
                data = New SymbolImageData(key, "PC", Pictures.PersonalComputer16, Pictures.PersonalComputer32, Pictures.PersonalComputerLarge, Alignment.Center, 1400)
                _objectTypes.Add(key, data)
                key = "Person"
                data = New SymbolImageData(key, "人物", Pictures.Person16, Pictures.Person32, Pictures.PersonLarge, Alignment.Bottom, 1500)
                _objectTypes.Add(key, data)
                key = "System"
                data = New SymbolImageData(key, "システム", Pictures.System16, Pictures.System32, Pictures.SystemLarge, Alignment.Center, 1600)
                _objectTypes.Add(key, data)
            End If
            Return _objectTypes
        End Get
    End Property

    Private _groups As New System.Collections.ArrayList

    ''' <summary>
    ''' The root image index equals the number of types, one past the last type image;
    ''' SymbolListForm appends its app icon at that position.
    ''' </summary>
    Private Sub New()
        _rootNode = New TreeNode("Root")
        _rootNode.Tag = "root"

        RootNode.SelectedImageIndex = ObjectTypes.Count
        RootNode.ImageIndex = ObjectTypes.Count
    End Sub

    ''' <summary>
    ''' 作られていなければnullを返す
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    Public Function FindGroup(ByVal type As String) As System.Collections.SortedList
        ' Each list is judged by its first value alone, as all entries of a group share one type.
        ' The first matching list wins, and an empty list never matches.
        Dim ret As System.Collections.SortedList = Nothing

        Dim bHit As Boolean = False
        For Each list As System.Collections.SortedList In _groups
            For Each node As LabelNode In list.Values
                If Not node.OwnerTitle = type Then
                    Exit For
                End If
                ret = list
                bHit = True
                Exit For
            Next
            If bHit Then
                Exit For
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' 作られていなければ１を返す
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    Private Function NextFreeNumber(ByVal type As String) As Integer
        ' Keys are walked in sorted order against 1, 2, 3, and the first mismatch is the free
        ' number. Keys ending 00001, 00002, 00004 give 3, while an unbroken run of n keys gives n
        ' + 1. The five-digit padding keeps string order equal to numeric order.
        Dim ret As Integer = 1

        Dim group As System.Collections.SortedList = Me.FindGroup(type)
        If group IsNot Nothing Then
            Dim c As Integer = 1
            For Each key As String In group.Keys
                Dim num As Integer = EncodingDetector.ParseTrailingNumber(key)
                If c <> num Then
                    Exit For
                End If
                c = c + 1
            Next
            ret = c
            ' The limit matches the five digits of the ID format.
            If 99999 < ret Then
                Throw New System.Exception("オブジェクトの最大数" + (99999).ToString() + "個を超えています。")
            End If
        End If

        Return ret
    End Function

    Public Function CountAll() As Integer
        Dim ret As Integer = 0
        For Each dic As System.Collections.SortedList In Groups
            ret = ret + dic.Count
        Next

        Return ret
    End Function
    ''' <summary>
    ''' Zero when the type has no group.
    ''' </summary>
    Public Function CountOf(ByVal type As String) As Integer
        Dim ret As Integer = 0

        Dim dic As System.Collections.SortedList = Me.FindGroup(type)
        If dic IsNot Nothing Then
            ret = dic.Count
        End If

        Return ret
    End Function

    ''' <summary>
    ''' With number 3 and type Document, the ID is Document.00003. The label and display label are
    ''' the type's current name followed by the unpadded 3, and the subtitle is its current short
    ''' text plus 3.
    ''' </summary>
    Public Function AddObject(ByVal otype As String) As LabelNode
        Dim retdoc As LabelNode = Nothing

        Dim num As Integer = Me.NextFreeNumber(otype)
        Dim entno As String = otype + "." + num.ToString("00000")

        Dim dispname As String = CType(ObjectTypes(otype), SymbolImageData)._currentName + num.ToString()
        Dim mindispname As String = CType(ObjectTypes(otype), SymbolImageData)._currentText + num.ToString()
        retdoc = CreateLabelNode(otype, entno, dispname, dispname, mindispname, "")
        AddObject(retdoc)

        Return retdoc
    End Function
    ''' <summary>
    ''' Allocates the ID as above but takes the texts from the caller.
    ''' </summary>
    Public Function AddObject(ByVal otype As String, ByVal label As String, ByVal displayLabel As String, ByVal subtitle As String) As LabelNode
        Dim retdoc As LabelNode = Nothing

        Dim num As Integer = Me.NextFreeNumber(otype)
        Dim entno As String = otype + "." + num.ToString("00000")
        retdoc = CreateLabelNode(otype, entno, label, displayLabel, subtitle, "")
        AddObject(retdoc)

        Return retdoc
    End Function
    ''' <summary>
    ''' Uses the given caption as the ID unchanged, which lets Load keep saved IDs; no free number
    ''' is sought.
    ''' </summary>
    Public Function AddObject(ByVal otype As String, ByVal caption As String, ByVal label As String, ByVal displayLabel As String, ByVal subtitle As String, ByVal labelText As String) As LabelNode
        Dim retdoc As LabelNode = Nothing

        retdoc = CreateLabelNode(otype, caption, label, displayLabel, subtitle, labelText)
        AddObject(retdoc)

        Return retdoc
    End Function

    ''' <summary>
    ''' Adds the object to its type's group, creating the group and the type's tree node on first
    ''' use, then adds the object's own node below the type node.
    ''' </summary>
    Public Sub AddObject(ByVal doc As LabelNode)
        Dim table As System.Collections.SortedList = Me.FindGroup(doc.OwnerTitle)
        Dim index As Integer = GetImageIndex(doc.OwnerTitle)
        If table Is Nothing Then
            Dim sl As New System.Collections.SortedList
            sl.Add(doc.Caption, doc)
            Groups.Add(sl)
            ' The type node shows the subtitle and is tagged with the type name, which
            ' GetObjectCategory classes as Root.
            Dim node As New TreeNode(doc.OwnerSubtitle)
            node.SelectedImageIndex = index
            node.ImageIndex = index
            node.Tag = doc.OwnerTitle
            _rootNode.Nodes.Add(node)

            ' 表示するように変える
            _rootNode.Expand()

            ' ディレクトリUIの情報を追加
            TreeHelper.MoveNode(Me.RootNode, doc.OwnerTitle, doc.OwnerSubtitle, GetImageIndex(doc.OwnerTitle), "root")
        Else
            ' SortedList.Add throws on a key already present, so an ID can be added only once per
            ' group.
            table.Add(doc.Caption, doc)
        End If

        ' Object nodes show the object's text, a tooltip with the full label, and the ID as tag,
        ' which GetObjectCategory classes as Folder.
        Dim docnode As New TreeNode(doc.GetText())
        docnode.ToolTipText = "完全名:" + doc.Label
        docnode.SelectedImageIndex = index
        docnode.ImageIndex = index
        docnode.Tag = doc.Caption

        ' docnodeに親を与える（書類の場合は、書類タイプを親にするのが正解）
        Dim pnode As TreeNode = TreeHelper.FindNode(Me.RootNode, doc.OwnerTitle)
        pnode.Nodes.Add(docnode)

        pnode.Expand()

        ' ディレクトリUIの情報を追加
        TreeHelper.MoveNode(Me.RootNode, doc.Caption, doc.GetText(False, DisplayMode.eItemID_Type), GetImageIndex(doc.OwnerTitle), doc.OwnerTitle)
    End Sub

    Public Function FindObject(ByVal docname As String) As LabelNode
        Dim doc As LabelNode = Nothing
        Dim sl As System.Collections.SortedList = Me.FindGroup(LabelNode.ParentName(docname))

        ' FindGroup returns Nothing for an unknown type or one with no objects, and then so does
        ' this. A known type without this ID yields Nothing too.
        If sl IsNot Nothing Then doc = CType(sl(docname), LabelNode)

        Return doc
    End Function
    ''' <summary>
    ''' Exit For leaves only the inner loop, so the search goes on through later groups, and the
    ''' last group holding the label supplies the result.
    ''' </summary>
    Public Function FindObjectByName(ByVal fullpath As String) As LabelNode
        Dim doc As LabelNode = Nothing
        For Each mydocdic As System.Collections.SortedList In _groups
            For Each tmpdoc As LabelNode In mydocdic.Values
                If tmpdoc.Label = fullpath Then
                    doc = tmpdoc
                    Exit For
                End If
            Next
        Next

        Return doc
    End Function
    ''' <summary>
    ''' Counts objects with the given label and reports False only for two or more, so an unused
    ''' label and one held by a single object both count as unique.
    ''' </summary>
    Public Function IsNameUnique(ByVal itemid As String) As Boolean
        Dim ret As Boolean = True

        Dim cnt As Integer = 0
        For Each doc_sorted_list As System.Collections.SortedList In _groups
            For Each doc As LabelNode In doc_sorted_list.Values
                If doc.Label = itemid Then
                    cnt = cnt + 1
                End If
            Next
        Next

        If 2 <= cnt Then
            ret = False
        End If

        Return ret
    End Function

    Private Function CreateLabelNode(ByVal otype As String, ByVal caption As String, ByVal label As String, ByVal displayLabel As String, ByVal subtitle As String, ByVal labelText As String) As LabelNode
        Dim doc As LabelNode = Nothing
        doc = New LabelNode(CType(ObjectTypes(otype), SymbolImageData), caption, label, displayLabel, subtitle, labelText)
        Return doc
    End Function

    ''' <summary>
    ''' The large kind gives 32-pixel images drawn with the medium image, and any other kind gives
    ''' 16-pixel small images. There is one image per type, in ObjectTypes key order, so positions
    ''' match GetImageIndex.
    ''' </summary>
    Public Shared Function BuildImageList(ByVal sizeKind As IconSize) As ImageList
        Dim img As New ImageList
        Dim ImageSize As Integer
        If sizeKind = IconSize.eLargeIcon Then
            ImageSize = 32
        Else
            ImageSize = 16
        End If
        img.ImageSize = New Size(ImageSize, ImageSize)
        img.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit

        For Each key As String In ObjectTypes.Keys
            Dim bmp As New Bitmap(ImageSize, ImageSize)
            Dim g As Graphics = Graphics.FromImage(bmp)

            Dim od As SymbolImageData = CType(ObjectTypes(key), SymbolImageData)
            If sizeKind = IconSize.eLargeIcon Then
                od.DrawMediumImage(g)
            Else
                od.DrawSmallImage(g)
            End If
            ' The Graphics is disposed before the bitmap is stored; the bitmap itself goes into
            ' the list.
            g.Dispose()
            img.Images.Add(bmp)
        Next

        Return img
    End Function
    ''' <summary>
    ''' Layout: an Int32 group count; then, per group, an Int32 entry count and, per entry, the
    ''' caption, label, display label, subtitle, UseLabel and label text. After that come an Int32
    ''' type count and, per type, three strings. Load reads them in the same order.
    ''' </summary>
    Public Shared Sub Save(ByVal writer As System.IO.BinaryWriter, ByVal ws As ObjectRegistry)
        Dim dicnum As Integer = ws.Groups.Count

        writer.Write(dicnum)

        Dim dic As System.Collections.SortedList
        For Each dic In ws.Groups
            Dim doccnt As Integer = dic.Count
            writer.Write(doccnt)
            For Each doc As LabelNode In dic.Values
                writer.Write(doc.Caption)
                writer.Write(doc.Label)
                writer.Write(doc.DisplayLabel)
                writer.Write(doc.Subtitle)
                writer.Write(doc.UseLabel)
                writer.Write(doc.LabelText)
            Next
        Next


        ' Load uses the first of these three strings as the type table key.
        writer.Write(ObjectTypes.Values.Count)
        For Each li As SymbolImageData In ObjectTypes.Values
            writer.Write(li._initialName)
            writer.Write(li._currentName)
            writer.Write(li._currentText)
        Next
    End Sub
    Public Shared Sub Load(ByVal reader As System.IO.BinaryReader)
        ' ワークスペースの読込（ディレクトリを正確に作る）
        Current = New ObjectRegistry

        Dim dicnum As Integer = reader.ReadInt32()
        For i As Integer = 0 To dicnum - 1
            Dim dic As New System.Collections.SortedList
            Dim doccnt As Integer = reader.ReadInt32()
            For j As Integer = 0 To doccnt - 1
                Dim caption As String = reader.ReadString()
                ' The type comes from the saved ID, and the ID is kept, so numbering matches the
                ' saved file.
                Dim doc_type As String = LabelNode.ParentName(caption)
                Dim label As String = reader.ReadString()
                Dim displayLabel As String = reader.ReadString()
                Dim subtitle As String = reader.ReadString()
                Dim useLabel As Boolean = reader.ReadBoolean()
                Dim labelText As String = reader.ReadString()

                ' 新しいアイテムとして書き込み
                Dim doc As LabelNode = Current.AddObject(doc_type, caption, label, displayLabel, subtitle, labelText)
                ' UseLabel is set afterward because this AddObject overload has no parameter for
                ' it.
                doc.UseLabel = useLabel
            Next
        Next

        Dim typeCount As Integer = reader.ReadInt32()
        For c As Integer = 0 To typeCount - 1
            Dim typeName As String = reader.ReadString()
            Dim currentName As String = reader.ReadString()
            Dim currentText As String = reader.ReadString()

            Dim symbol As SymbolImageData = CType(ObjectTypes(typeName), SymbolImageData)
            symbol._currentName = currentName
            symbol._currentText = currentText
        Next
    End Sub
    ''' <summary>
    ''' The type is taken from the item's Name the same way Load takes it from a saved ID.
    ''' </summary>
    Public Shared Function GetImageIndex(ByVal d As ImageObject) As Integer
        Dim ret As Integer = 0

        Dim doc_type As String = LabelNode.ParentName(d.Name)
        ret = GetImageIndex(doc_type)

        Return ret
    End Function
    ''' <summary>
    ''' The index is the type's position in the key enumeration; an unknown type falls back to 0,
    ''' the same index as the first type.
    ''' </summary>
    Public Shared Function GetImageIndex(ByVal doc_type As String) As Integer
        Dim ret As Integer = 0

        Dim found As Boolean = False
        For Each key As String In ObjectTypes.Keys
            If doc_type = key Then
                found = True
                Exit For
            End If
            ret = ret + 1
        Next
        If found = False Then
            ret = 0
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Splits on dots: a known type alone is Root, a known type with one suffix is Folder, and
    ''' anything else is Other. For example, Document is Root, Document.00001 is Folder and root is
    ''' Other.
    ''' </summary>
    Public Shared Function GetObjectCategory(ByVal id As String) As ItemKind
        Dim ret As ItemKind = ItemKind.eType_Other

        Dim s As String = id
        Dim sarray() As String

        sarray = s.Split(CChar("."))
        If sarray.Length = 1 OrElse sarray.Length = 2 Then
            If ObjectTypes.Contains(sarray(0)) Then
                If sarray.Length = 1 Then
                    ret = ItemKind.eType_Root
                ElseIf sarray.Length = 2 Then
                    ret = ItemKind.eType_Folder
                End If
            Else
                ret = ItemKind.eType_Other
            End If
        Else
            ret = ItemKind.eType_Other
        End If

        Return ret
    End Function

    ''' <summary>
    ''' 書類を全て新しいスペースへのコピー
    ''' </summary>
    ''' <returns></returns>
    Public Function Clone() As ObjectRegistry
        Dim ret As New ObjectRegistry

        For Each dicx As System.Collections.SortedList In _groups
            For Each doc As LabelNode In dicx.Values
                ret.AddObject(doc.Clone())
            Next
        Next


        Return ret
    End Function

    ''' <summary>
    ''' 書類を削除
    ''' </summary>
    ''' <param name="id">ID　例）Document.00001</param>
    Public Sub RemoveObject(ByVal id As String)
        ' Objects still shown in a view cannot be removed; the object list window disables Delete
        ' for the same case.
        If ViewCollection.Current.CountViewsContaining(id) <> 0 Then
            Throw New System.Exception("error")
        End If

        Dim ty As String = LabelNode.ParentName(id)
        Dim doclist As System.Collections.SortedList = Me.FindGroup(ty)
        ' An ID whose type has no group leaves doclist Nothing, and this call then throws.
        doclist.Remove(id)

        ' ディレクトリUIから削除
        TreeHelper.RemoveNode(_rootNode, id)

        ' Removing the last object drops the group and its type node, so the next object of this
        ' type creates both again and starts at number 1.
        If Me.CountOf(ty) = 0 Then
            _groups.Remove(doclist)

            ' ディレクトリUIから削除
            TreeHelper.RemoveNode(_rootNode, ty)
        End If
    End Sub

    ''' <summary>
    ''' Starts an empty registry; type texts in the shared table are left as they are.
    ''' </summary>
    Public Shared Sub ResetCurrent()
        _current = New ObjectRegistry()
    End Sub

    ''' <summary>
    ''' Each type entry restores its names through RestoreNames.
    ''' </summary>
    Public Shared Sub RefreshAllTypes()
        For Each ot As SymbolImageData In ObjectTypes.Values
            ot.RestoreNames()
        Next
    End Sub

    Private Shared _current As ObjectRegistry = New ObjectRegistry
    Private Shared _objectTypes As System.Collections.Hashtable = Nothing

End Class
End Namespace

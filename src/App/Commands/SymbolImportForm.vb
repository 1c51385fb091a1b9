' Lets the user pair import rows with symbol types, then queues and applies them through a
' CommandBatch. A constructor fills _importRows either from a comma-separated file or from a list
' of names, checks each row with ValidateRow and reports through ByRef arguments. The Load handler
' lists only rows whose full name is not yet in the registry. The right and left buttons move rows
' between the unassigned list and the assigned list, setting or clearing the symbol type, and OK
' is enabled only while the unassigned list is empty. OK adds one label per assigned row to the
' batch and calls Apply once.
Namespace App.Commands

    Partial Public Class SymbolImportForm

        ''' <summary>
        ''' Supplied by the caller; only btnOK_Click uses it, through AddLabel and Apply.
        ''' </summary>
        Private _importBatch As CommandBatch

        ''' <summary>
        ''' Starts empty, so it stays empty when a constructor exits early on a read error or an
        ''' all-known file.
        ''' </summary>
        Private _importRows As List(Of String()) = New List(Of String())
        ''' <summary>
        ''' Pixel height shared by all three owner-drawn lists and by the icon and text offsets in
        ''' the draw handlers.
        ''' </summary>
        Private _itemHeight As Integer = 20

#Region "コンストラクタ"

        ''' <summary>
        ''' Reads rows of "full name,display name 1,display name 2". isValid is False if any row fails
        ''' ValidateRow or the file cannot be read, and message then holds the message of the last
        ''' failure. newCount counts rows whose full name is not yet in the registry. Invalid rows are
        ''' still kept.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal hasTitle As Boolean, ByVal batch As CommandBatch, ByRef isValid As Boolean, ByRef message As String, ByRef newCount As Integer)

            Me.InitializeComponent()

            isValid = True
            ' Stays True only if every row's full name is already in the registry. An empty file
            ' also leaves it True and ends with the already-imported message.
            Dim exists As Boolean = True
            newCount = 0
            Me._importBatch = batch

            Dim objList As New List(Of String())

            Try

                Using fs As System.IO.FileStream = New System.IO.FileStream(fileName, System.IO.FileMode.Open)
                    ' The detector reads the stream and rewinds it to the start, so the reader
                    ' below begins at the first byte.
                    Dim ec As System.Text.Encoding = App.Files.EncodingDetector.DetectEncoding(fs)

                    Using sr As New System.IO.StreamReader(fs, ec)
                        Dim l As String = sr.ReadLine()
                        ' A title line is skipped, so it is neither checked nor imported.
                        If hasTitle Then l = sr.ReadLine()


                        While l IsNot Nothing
                            '取り込み対象ファイルのデータ取得

                            Dim fields() As String = l.Split(","c)


                            ' A failed row neither stops the loop nor is dropped, and a later
                            ' failure overwrites the message of an earlier one. Split always
                            ' returns at least one field, so fields(0) below exists even on a bad
                            ' row.
                            If Not ValidateRow(fields, message) Then
                                isValid = False
                            End If

                            ' A full name repeated in the file counts once per row here; Load
                            ' later keeps only the first such row.
                            If Brilenex.Container.ObjectRegistry.Current.FindObjectByName(fields(0)) Is Nothing Then
                                exists = False

                                newCount = newCount + 1
                            End If


                            objList.Add(fields)

                            l = sr.ReadLine()
                        End While

                        sr.Close()

                    End Using


                    fs.Close()

                End Using


            Catch ex As System.IO.IOException

                ' IOException, which includes file not found, ends construction with isValid False
                ' and _importRows left empty.
                isValid = False

                message = ex.Message

                Exit Sub

            End Try




            ' Example: three rows that are all registered leave exists True and newCount 0, so no
            ' rows are kept and the already-imported message is returned.
            If exists Then
                message = "既に取り込まれています。"
                isValid = False

                Exit Sub


            End If

            Me._importRows = objList

        End Sub

        ''' <summary>
        ''' Builds one row per name, using the name as both full name and display name 1 and leaving
        ''' display name 2 empty. ValidateRow can then fail only for an empty name or one longer
        ''' than 100 characters; registry filtering is left to Load.
        ''' </summary>
        Public Sub New(ByVal objNameList As List(Of String), ByVal hasTitle As Boolean, ByVal batch As CommandBatch, ByRef isValid As Boolean, ByRef message As String)

            Me.InitializeComponent()

            isValid = True

            Me._importBatch = batch

            Dim objList As New List(Of String())

            For Each objName As String In objNameList

                Dim data(2) As String
                data(0) = objName
                data(1) = objName
                data(2) = ""

                If Not ValidateRow(data, message) Then
                    isValid = False
                End If
                objList.Add(data)

            Next

            Me._importRows = objList

        End Sub

        Private Sub SymbolImporter_Load(sender As Object, e As EventArgs)

            ' The right button stays off until a symbol type is chosen in the combo.
            btnRight.Enabled = False

            lbImportObjects.DrawMode = DrawMode.OwnerDrawVariable
            lbImportObjects.ItemHeight = Me._itemHeight


            lbAfterRelate.DrawMode = DrawMode.OwnerDrawVariable
            lbAfterRelate.ItemHeight = Me._itemHeight

            cmbSymbol.DropDownStyle = ComboBoxStyle.DropDownList
            cmbSymbol.DrawMode = DrawMode.OwnerDrawVariable
            cmbSymbol.ItemHeight = Me._itemHeight

            'シンボルドロップダウン設定
            For Each symbol As App.Model.SymbolImageData In Brilenex.Container.ObjectRegistry.ObjectTypes.Values
                ' Every registered object type becomes a combo entry.
                Dim obj As New SymbolTypeItem(symbol)
                Me.cmbSymbol.Items.Add(obj)
            Next

            'シンボル取り込み

            For Each data As String() In Me._importRows
                ' Rows whose full name is already registered are left out of the list, even though
                ' the constructor kept them.
                If Brilenex.Container.ObjectRegistry.Current.FindObjectByName(data(0)) Is Nothing Then

                    Dim exists As Boolean = False

                    ' The message box appears once per repeated row, since only the first row with
                    ' a given full name ever enters the list.
                    For Each l As ImportItem In lbImportObjects.Items

                        If l.RowValues(0) = data(0) Then
                            exists = True

                            MessageBox.Show("同じ完全名が複数存在します。" & vbLf & "同一の完全名については最初に見つかった行を表示します。", "オブジェクトのインポート", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        End If

                    Next


                    If Not exists Then
                        lbImportObjects.Items.Add(New ImportItem(data, Nothing))

                    End If

                End If

            Next

            ' OK starts disabled and is enabled only when btnRight empties the left list.
            Me.btnOK.Enabled = False

        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs)

            For Each item As ImportItem In Me.lbAfterRelate.Items

                ' The symbol type's _initialName is passed with the three row values in order:
                ' full name, display name 1 and display name 2.
                _importBatch.AddLabel(item.SymbolType._initialName, item.RowValues(0), item.RowValues(1), item.RowValues(2))

            Next


            ' Apply runs once, after every assigned row has been queued.
            _importBatch.Apply()


            Me.DialogResult = Windows.Forms.DialogResult.OK

            Me.Close()

        End Sub

        Private Sub btnCancel_Click(sender As Object, e As EventArgs)

            Me.DialogResult = Windows.Forms.DialogResult.Cancel

            Me.Close()


        End Sub

        Private Sub btnRight_Click(sender As Object, e As EventArgs)

            ' btnRight is enabled only while the combo has a selection, so objType is set whenever
            ' this runs.
            Dim objType As SymbolTypeItem = CType(Me.cmbSymbol.SelectedItem, SymbolTypeItem)

            For Each objInfo As ImportItem In lbImportObjects.SelectedItems

                ' Each new item reuses the row array of the item it replaces and carries the
                ' chosen symbol type.
                Me.lbAfterRelate.Items.Add(New ImportItem(objInfo.RowValues, objType.SymbolType))

            Next

            ' Removal runs from the last selected index down, because removing an item also drops
            ' it from SelectedItems and would shift the indices still to visit.
            For i As Integer = Me.lbImportObjects.SelectedItems.Count - 1 To 0 Step -1

                Dim objCtl As ImportItem = CType(Me.lbImportObjects.SelectedItems(i), ImportItem)

                Me.lbImportObjects.Items.Remove(objCtl)


            Next

            If Me.lbImportObjects.Items.Count = 0 Then
                Me.btnOK.Enabled = True
            End If

        End Sub

        Private Sub btnLeft_Click(sender As Object, e As EventArgs)


            For Each objInfo As ImportItem In Me.lbAfterRelate.SelectedItems

                ' Returned rows lose their symbol type and must be assigned again.
                Me.lbImportObjects.Items.Add(New ImportItem(objInfo.RowValues, Nothing))

            Next

            For i As Integer = Me.lbAfterRelate.SelectedItems.Count - 1 To 0 Step -1

                Dim objCtl As ImportItem = CType(Me.lbAfterRelate.SelectedItems(i), ImportItem)

                Me.lbAfterRelate.Items.Remove(objCtl)


            Next

            ' Any row back on the left disables OK until it is assigned again.
            If Not Me.lbImportObjects.Items.Count = 0 Then

                Me.btnOK.Enabled = False

            End If

        End Sub

        Private Sub lbImportObjects_DrawItem(sender As Object, e As DrawItemEventArgs)

            e.DrawBackground()

            If e.Index > -1 Then

                Dim brush As Brush = Nothing

                ' Unselected items are drawn in black and selected ones in the item's foreground
                ' colour.
                If (e.State And DrawItemState.Selected) <> DrawItemState.Selected Then

                    brush = Brushes.Black

                Else

                    brush = New SolidBrush(e.ForeColor)

                End If


                ' The text is the item's ToString; for example, the row A,B,C shows as A(B[C]).
                Dim text As String = CType(sender, ListBox).Items(e.Index).ToString
                Dim sf As New StringFormat()

                ' center text vertically
                sf.LineAlignment = StringAlignment.Center
                sf.FormatFlags = StringFormatFlags.NoWrap

                e.Graphics.DrawString(text, e.Font, brush, e.Bounds, sf)

            End If

            e.DrawFocusRectangle()

        End Sub


        Private Sub lbAfterRelate_DrawItem(sender As Object, e As DrawItemEventArgs)

            e.DrawBackground()

            If e.Index > -1 Then
                Dim brush As Brush = Nothing

                If (e.State And DrawItemState.Selected) <> DrawItemState.Selected Then

                    brush = Brushes.Black

                Else

                    brush = New SolidBrush(e.ForeColor)

                End If

                Dim item As ImportItem = CType(CType(sender, ListBox).Items(e.Index), ImportItem)


                Dim sf As New StringFormat

                ' center text vertically
                sf.LineAlignment = StringAlignment.Center
                sf.FormatFlags = StringFormatFlags.NoWrap

                ' With _itemHeight 20, imgSize is Fix(18.0) = 18 and imgPos is (20 - 18) \ 2 = 1,
                ' so the 16 by 16 icon bitmap is drawn one pixel in from the item's top-left
                ' corner.
                Dim imgSize As Integer = CInt(Fix(Me._itemHeight * 0.9)) ' シンボル画像サイズ
                Dim imgPos As Integer = (Me._itemHeight - imgSize) \ 2 ' 画像表示位置
                Dim bmp As New Bitmap(16, 16)

                Dim g As Graphics = Graphics.FromImage(bmp)

                item.SymbolType.DrawSmallImage(g)

                e.Graphics.DrawImage(bmp, e.Bounds.X + imgPos, e.Bounds.Y + imgPos)
                g.Dispose()
                bmp.Dispose()

                ' Text starts one item height to the right, leaving a 20-pixel column for the
                ' icon.
                Dim descArea As Rectangle = New Rectangle(e.Bounds.X + Me._itemHeight, e.Bounds.Y, e.Bounds.Width - Me._itemHeight, e.Bounds.Height)


                e.Graphics.DrawString(item.ToString, e.Font, brush, descArea, sf)

            End If

            e.DrawFocusRectangle()

        End Sub

        ''' <summary>
        ''' Keeps the right button enabled only while a symbol type is selected.
        ''' </summary>
        Private Sub cmbSymbol_SelectedIndexChanged(sender As Object, e As EventArgs)


            If cmbSymbol.SelectedItem Is Nothing Then

                Me.btnRight.Enabled = False

                Exit Sub

            End If

            Me.btnRight.Enabled = True


        End Sub

        Private Sub cmbSymbol_DrawItem(sender As Object, e As DrawItemEventArgs)
            Dim item As SymbolTypeItem = Nothing

            Dim txt As String = Nothing

            e.DrawBackground()

            Dim cb As ComboBox = CType(sender, ComboBox)

            ' For index -1 no icon is drawn and txt stays Nothing.
            If e.Index > -1 Then


                item = CType(cb.Items(e.Index), SymbolTypeItem)
                txt = item.SymbolType._currentText

                Dim imgSize As Integer = 16

                'シンボル画像サイズ
                Dim imgPos As Integer = (Me._itemHeight - imgSize) \ 2

                ' 画像表示位置

                Dim bmp As New Bitmap(imgSize, imgSize)

                ' imgPos here is (20 - 16) \ 2 = 2, so the icon sits two pixels in from the
                ' top-left corner.
                Dim g As Graphics = Graphics.FromImage(bmp)

                item.SymbolType.DrawSmallImage(g)

                e.Graphics.DrawImage(bmp, e.Bounds.X + imgPos, e.Bounds.Y + imgPos)
                g.Dispose()
                bmp.Dispose()

            End If
            Dim dpFont As New Font(cb.Font.FontFamily, cb.Font.Size)
            Dim b As Brush = New SolidBrush(e.ForeColor)


            Dim sf As New StringFormat()

            ' center text vertically
            sf.LineAlignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap
            ' The text area is raised two pixels and starts after a 20-pixel icon column.
            Dim descArea As Rectangle = New Rectangle(e.Bounds.X + Me._itemHeight, e.Bounds.Y - 2, e.Bounds.Width - Me._itemHeight, e.Bounds.Height)

            e.Graphics.DrawString(txt, dpFont, b, descArea, sf)

            dpFont.Dispose()
            b.Dispose()


            '描画のフォーカスを示す四角を描画
            e.DrawFocusRectangle()

        End Sub

#End Region

#Region "データ取得入力形式検証関数"

        ''' <summary> データチェック関数 </summary>
        ''' <param name="item"> 1行分データ</param>
        Private Function ValidateRow(ByVal item As String(), ByRef message As String) As Boolean

            ' Checks run in order and stop at the first failure, so message names only one
            ' problem. The order is field count, then lengths over 100, then an empty full name or
            ' display name 1; display name 2 may be empty.
            Dim isValid As Boolean = True

            ' Example: the line "a,b" splits into two fields and fails here, and so does
            ' "a,b,c,d". A comma inside a value cannot be represented, because Split does no
            ' quoting.
            If item.Length <> 3 Then

                message = "ファイル形式が不正です。"

                isValid = False

            ElseIf 100 < item(0).Length Then

                message = "完全名が長すぎます。（最大" & (100).ToString() & "文字）"

                isValid = False

            ElseIf 100 < item(1).Length Then

                message = "表示名１が長すぎます。（最大" & (100).ToString() & "文字）"

                isValid = False

            ElseIf 100 < item(2).Length Then

                message = "表示名２が長すぎます。（最大" & (100).ToString() & "文字）"

                isValid = False

            ElseIf item(0) = "" OrElse item(0) Is Nothing Then

                message = "完全名をカラにすることはできません。"

                isValid = False

            ElseIf item(1) = "" OrElse item(1) Is Nothing Then

                message = "表示名１をカラにすることはできません。"

                isValid = False

            End If


            Return isValid
        End Function

#End Region

        ''' <summary>
        ''' Combo entry that wraps a symbol type; its text is the type's _currentText.
        ''' </summary>
        Private Class SymbolTypeItem
            Private _symbolType As App.Model.SymbolImageData

            Public ReadOnly Property SymbolType As App.Model.SymbolImageData
                Get
                    Return Me._symbolType
                End Get
            End Property

            Public Sub New(ByVal item As App.Model.SymbolImageData)
                _symbolType = item
            End Sub

            Public Overrides Function ToString() As String

                Return Me._symbolType._currentText

            End Function

        End Class

        ''' <summary>
        ''' List entry for one row; SymbolType is Nothing while the row sits unassigned on the left.
        ''' </summary>
        Private Class ImportItem
            Private _rowValues As String()
            Private _symbolType As App.Model.SymbolImageData

            Public ReadOnly Property SymbolType As App.Model.SymbolImageData
                Get

                    Return Me._symbolType

                End Get
            End Property

            Public ReadOnly Property RowValues As String()
                Get

                    Return _rowValues

                End Get
            End Property

            Public Sub New(ByVal rowValues As String(), ByVal symbolType As App.Model.SymbolImageData)

                Me._rowValues = rowValues

                Me._symbolType = symbolType

            End Sub
            Public Overrides Function ToString() As String

                ' Example: the row {"A", "B", ""} shows as A(B[]).
                Return Me._rowValues(0) & "(" & Me._rowValues(1) & "[" & Me._rowValues(2) & "])"

            End Function

        End Class

    End Class

End Namespace

Imports System.Reflection

''' <summary>
''' The one main window the tests share, opened as Program opens it, and a way to press its
''' private handlers.
''' </summary>
Module MainWindow
    Private _form As MainForm

    ''' <summary>
    ''' Shows the main window on first use; later calls start a new project (ファイル / 新規).
    ''' </summary>
    Function Open() As MainForm
        If _form Is Nothing Then
            ' A fresh start: the model tests may have left their own views and objects.
            ObjectRegistry.ResetCurrent()
            ViewCollection.Reset()
            _form = New MainForm()
            _form.Show()
        Else
            UndoManager.Clear()
            Press("tsmiNew_Click", Nothing, EventArgs.Empty)
        End If
        Application.DoEvents()
        Return _form
    End Function

    Function Press(ByVal name As String, ParamArray args() As Object) As Object
        Dim m As MethodInfo = GetType(MainForm).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Return m.Invoke(_form, args)
    End Function

    Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(MainForm).GetField(name, BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(_form, value)
    End Sub

    Function Control(Of T)(ByVal name As String) As T
        Return CType(GetType(MainForm).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(_form), T)
    End Function
End Module

''' <summary>
''' Canvas gestures as the user makes them, given in view coordinates.
''' </summary>
Module Canvas
    ''' <summary>
    ''' Drops a palette type or a symbol-list object at a view point, as pb_DragDrop receives it.
    ''' </summary>
    Function Drop(ByVal key As String, ByVal x As Single, ByVal y As Single) As ImageObject
        Dim form As MainForm = MainForm.Instance
        Dim before As New List(Of String)(form.CurrentView.Nodes.Keys.Cast(Of String)())
        Dim screen As Point = MainWindow.Control(Of PictureBox)("pb").PointToScreen(Point.Round(form.CoordinateChangeFromSpaceToForm(x, y)))
        Dim data As New DataObject(DataFormats.Text, key)
        MainWindow.Press("pb_DragDrop", Nothing, New DragEventArgs(data, 0, screen.X, screen.Y, DragDropEffects.Copy, DragDropEffects.Copy))
        For Each name As String In form.CurrentView.Nodes.Keys
            If Not before.Contains(name) Then Return form.CurrentView.FindNodeByName(name)
        Next
        Return Nothing
    End Function

    Function ToForm(ByVal node As ImageObject) As Point
        Return Point.Round(MainForm.Instance.CoordinateChangeFromSpaceToForm(node.CenterX, node.CenterY))
    End Function

    ''' <summary>
    ''' Presses, drags and releases the left button on the canvas (form coordinates).
    ''' </summary>
    Sub Drag(ByVal from As Point, ByVal [to] As Point)
        Dim pb As PictureBox = MainWindow.Control(Of PictureBox)("pb")
        Paint()
        MainWindow.Press("pb_MouseDown", pb, New MouseEventArgs(MouseButtons.Left, 1, from.X, from.Y, 0))
        MainWindow.Press("pb_MouseMove", pb, New MouseEventArgs(MouseButtons.Left, 0, [to].X, [to].Y, 0))
        MainWindow.Press("pb_MouseUp", pb, New MouseEventArgs(MouseButtons.Left, 1, [to].X, [to].Y, 0))
    End Sub

    ''' <summary>
    ''' Double-clicks at a form point; the handler reads the cursor position.
    ''' </summary>
    Sub DoubleClick(ByVal at As Point)
        Dim pb As PictureBox = MainWindow.Control(Of PictureBox)("pb")
        Paint()
        Cursor.Position = pb.PointToScreen(at)
        MainWindow.Press("pb_MouseDoubleClick", pb, New MouseEventArgs(MouseButtons.Left, 2, at.X, at.Y, 0))
    End Sub

    ''' <summary>
    ''' Paints the canvas as pb_Paint does with the idle tool, which fills the hit lists.
    ''' </summary>
    Sub Paint()
        Dim pb As PictureBox = MainWindow.Control(Of PictureBox)("pb")
        Using bmp As New Bitmap(pb.Width, pb.Height), g As Graphics = Graphics.FromImage(bmp)
            ResizeTool.Instance.Draw(g)
        End Using
    End Sub

    Sub Key(ByVal keyData As Keys)
        MainWindow.Press("pb_PreviewKeyDown", Nothing, New PreviewKeyDownEventArgs(keyData))
    End Sub
End Module

''' <summary>
''' Answers the next modal box (message box or dialog) the program shows while an action runs.
''' </summary>
Module Dialogs
    Function Answer(ByVal result As DialogResult, ByVal action As Action, Optional ByVal [then] As DialogResult = DialogResult.None) As String
        Dim caption As String = Nothing
        Dim results As New Queue(Of DialogResult)({result, [then]}.Where(Function(r) r <> DialogResult.None))
        WhileShown(action, Sub(f)
                               If caption Is Nothing Then caption = f.Text
                               Dim r As DialogResult = results.Dequeue()
                               Dim button As Button = FindButton(f, r.ToString())
                               If button Is Nothing Then f.DialogResult = r Else button.PerformClick()
                           End Sub, results.Count)
        Return caption
    End Function

    ''' <summary>
    ''' Hands each of the first count modal forms shown while the action runs to onShown, once.
    ''' </summary>
    Sub WhileShown(ByVal action As Action, ByVal onShown As Action(Of Form), Optional ByVal count As Integer = 1)
        Dim handled As New List(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Modal AndAlso Not handled.Contains(f) Then
                                           handled.Add(f)
                                           If handled.Count = count Then timer.Stop()
                                           onShown(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
    End Sub

    Private Function FindButton(ByVal parent As Control, ByVal text As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text = text Then Return CType(c, Button)
            Dim inner As Button = FindButton(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function
End Module

''' <summary>
''' Reaches a form's private controls and handlers, as its designer wires them.
''' </summary>
Module Parts
    Function Field(Of T)(ByVal owner As Object, ByVal name As String) As T
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        Dim f As Reflection.FieldInfo = owner.GetType().GetField(name, flags)
        If f IsNot Nothing Then Return CType(f.GetValue(owner), T)
        Return CType(owner.GetType().GetProperty(name, flags).GetValue(owner), T)
    End Function

    Sub Click(ByVal owner As Object, ByVal handler As String, Optional ByVal args As EventArgs = Nothing)
        owner.GetType().GetMethod(handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(owner, {Nothing, If(args, EventArgs.Empty)})
    End Sub
End Module

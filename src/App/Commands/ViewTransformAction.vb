' Base for undoable view changes. The constructor captures the current view's matrix, zoom and
' name. Subclasses change the view in BuildTransform and BuildPreviewTransform, and the first
' Apply records the result. Redo replays the recorded matrix and zoom, undo replays the captured
' ones, and both then restore the selection from the names in SelectedNames.
Imports System.Drawing.Drawing2D
Imports App.Model

Namespace App.Commands
Public MustInherit Class ViewTransformAction
    Implements UndoableCommand

    ''' <summary>
    ''' The six Matrix.Elements values, taken when the command is created.
    ''' </summary>
    Protected _initialMatrixElements As Single()
    ''' <summary>
    ''' Set once, from the view as BuildTransform left it on the first Apply.
    ''' </summary>
    Protected _currentMatrixElements As Single()
    Protected _initialZoom As Single
    Protected _currentZoom As Single
    ''' <summary>
    ''' View name, used to make that view current again, since another view may be current by the
    ''' time of redo or undo.
    ''' </summary>
    Protected _containerKey As String

    Protected MustOverride Sub BuildTransform()

    Protected MustOverride Sub BuildPreviewTransform()

    Protected Overridable ReadOnly Property SelectedNames() As List(Of String)
        Get
            Return Me._selectedNames
        End Get
    End Property
    Protected _selectedNames As New List(Of String)

    Private _isFirstApply As Boolean = True

    Public Sub New()
        If MainForm.Instance.CurrentView IsNot Nothing Then
            _initialMatrixElements = MainForm.Instance.CurrentView.Transform.Elements
            _initialZoom = MainForm.Instance.CurrentView.Zoom
            _containerKey = MainForm.Instance.CurrentView.Name
        End If
    End Sub

    Public Sub Apply() Implements UndoableCommand.Execute
        Apply(False)
    End Sub

    ''' <summary>
    ''' On redo BuildTransform still runs, but the recorded matrix and zoom then overwrite what it
    ''' set, so each redo ends with the transform of the first Apply.
    ''' </summary>
    Public Sub Apply(ByVal isRedo As Boolean)
        ' View のカレントをセットし直す
        MainForm.Instance.CurrentView = Brilenex.Container.ViewCollection.Current.FindView(_containerKey)

        BuildTransform()

        ' 初回時の数値を記録
        If _isFirstApply Then
            Me._currentMatrixElements = MainForm.Instance.CurrentView.Transform.Elements
            Me._currentZoom = MainForm.Instance.CurrentView.Zoom
            _isFirstApply = False
        End If

        If isRedo Then
            MainForm.Instance.CurrentView.ClearSelection()
            Dim mx As Matrix = New Matrix(_currentMatrixElements(0), _currentMatrixElements(1), _currentMatrixElements(2), _currentMatrixElements(3), _currentMatrixElements(4), _currentMatrixElements(5))
            MainForm.Instance.CurrentView.Transform = mx
            MainForm.Instance.CurrentView.Zoom = _currentZoom
            ' The back buffer and overlay graphics take the same matrix, so drawing on them uses
            ' the view's transform.
            MainForm.Instance.BackBufferGraphicsProperty.Transform = mx
            MainForm.Instance.OverlayGraphicsProperty.Transform = mx
            ' The first name becomes the primary selection and every name that is found is marked
            ' selected. For any name not found, SelectItem is called with Nothing.
            If 0 < SelectedNames.Count Then
                MainForm.Instance.SelectItem(MainForm.Instance.CurrentView.FindItemByName(SelectedNames(0)), False)
                For Each name As String In SelectedNames
                    Dim element As DiagramElement = MainForm.Instance.CurrentView.FindItemByName(name)
                    If element IsNot Nothing Then
                        element.Selected = True
                    Else
                        MainForm.Instance.SelectItem(Nothing, False)
                    End If
                Next
            Else
                MainForm.Instance.SelectItem(Nothing, False)
            End If
        End If

        ' Consistency check: a detached node outside any group stops the command with an exception
        ' naming its label.
        For Each obj As ImageObject In MainForm.Instance.CurrentView.Nodes.Values
            If obj.IsDetached AndAlso obj.Group Is Nothing Then
                Throw New System.Exception("不正な状態です。" + obj.Label)
            End If
        Next
    End Sub

    Public Sub Revert() Implements UndoableCommand.Undo
        Dim targetView As Brilenex.Container.View
        ' A ReloadProjectCommand keeps whatever view is current instead of looking one up by name.
        If Not TypeOf Me Is ReloadProjectCommand Then
            targetView = Brilenex.Container.ViewCollection.Current.FindView(_containerKey)
            MainForm.Instance.CurrentView = targetView
        End If

        ' The captured values set below overwrite any transform and zoom this leaves.
        BuildPreviewTransform()

        MainForm.Instance.CurrentView.ClearSelection()
        ' Undo restores the state captured at construction.
        Dim mx As Matrix = New Matrix(_initialMatrixElements(0), _initialMatrixElements(1), _initialMatrixElements(2), _initialMatrixElements(3), _initialMatrixElements(4), _initialMatrixElements(5))
        MainForm.Instance.CurrentView.Transform = mx
        MainForm.Instance.CurrentView.Zoom = _initialZoom
        MainForm.Instance.BackBufferGraphicsProperty.Transform = mx
        MainForm.Instance.OverlayGraphicsProperty.Transform = mx
        If 0 < SelectedNames.Count Then
            MainForm.Instance.SelectItem(MainForm.Instance.CurrentView.FindItemByName(SelectedNames(0)), False)
            For Each name As String In SelectedNames
                Dim element As DiagramElement = MainForm.Instance.CurrentView.FindItemByName(name)
                If element IsNot Nothing Then
                    element.Selected = True
                Else
                    MainForm.Instance.SelectItem(Nothing, False)
                End If
            Next
        Else
            MainForm.Instance.SelectItem(Nothing, False)
        End If
    End Sub
End Class
End Namespace

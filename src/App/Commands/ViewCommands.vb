' Undoable commands for editing and creating a view, each built on ViewTransformAction's two
' hooks. BuildTransform applies the change, and BuildPreviewTransform sets the state back. Both
' hooks end by refreshing the main form's view list, so it shows the changed title or the changed
' set of views.
Namespace App.Commands

    Public Class ViewEditCommand
        Inherits ViewTransformAction
        ''' <summary>
        ''' Both the new and the old size and title are held, so either direction can be applied
        ''' without reading the view first.
        ''' </summary>
        Private _newWidth, _newHeight, _oldWidth, _oldHeight As Integer
        Private _newName, _oldName As String

        Public Sub New(newWidth As Integer, newHeight As Integer, oldWidth As Integer, oldHeight As Integer, newName As String, oldName As String)
            _newWidth = newWidth
            _newHeight = newHeight
            _oldWidth = oldWidth
            _oldHeight = oldHeight
            _newName = newName
            _oldName = oldName
        End Sub

        Protected Overrides Sub BuildTransform()
            MainForm.Instance.CurrentView.Width = _newWidth
            MainForm.Instance.CurrentView.Height = _newHeight
            MainForm.Instance.CurrentView.Title = _newName

            MainForm.Instance.RefreshViewCombo()
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            MainForm.Instance.CurrentView.Width = _oldWidth
            MainForm.Instance.CurrentView.Height = _oldHeight
            MainForm.Instance.CurrentView.Title = _oldName

            MainForm.Instance.RefreshViewCombo()
        End Sub
    End Class

    Public Class CreateViewCommand
        Inherits ViewTransformAction
        Private _title As String
        Private _createdViewName As String
        Private _Width, _Height As Integer
        ''' <summary>
        ''' True until the first BuildTransform runs. Only that first run records the created view's
        ''' name, which BuildPreviewTransform later removes.
        ''' </summary>
        Private viewNameSet As Boolean

        Public Sub New(title As String, width As Integer, height As Integer)
            _title = title
            _Width = width
            _Height = height
            viewNameSet = True
        End Sub

        Protected Overrides Sub BuildTransform()
            If MainForm.Instance.CurrentView IsNot Nothing Then
                MainForm.Instance.CurrentView.ClearSelection()
            End If

            Dim newView As Brilenex.Container.View = Brilenex.Container.ViewCollection.Current.CreateView(_title, _Width, _Height)
            MainForm.Instance.CurrentView = newView
            MainForm.Instance.CenterView()
            ' The transform elements are read after CenterView, so they hold the centred position
            ' of the new view.
            _currentMatrixElements = MainForm.Instance.CurrentView.Transform.Elements

            If viewNameSet Then
                _createdViewName = newView.Name
                viewNameSet = False
            End If

            MainForm.Instance.RefreshViewCombo()
        End Sub

        Protected Overrides Sub BuildPreviewTransform()
            ' After the view is removed, the first remaining view becomes current, or Nothing when
            ' none is left.
            Brilenex.Container.ViewCollection.Current.RemoveView(_createdViewName)
            MainForm.Instance.CurrentView = Brilenex.Container.ViewCollection.Current.First()
            MainForm.Instance.RefreshViewCombo()
        End Sub
    End Class
End Namespace

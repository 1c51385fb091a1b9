Namespace App.Commands
Partial Public Class ExpandConfirmDialog

    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' While true, the main form's zoom is turned off. Yes sets it to true.
    ''' </summary>
    Public Shared Property EditorEnabled() As Boolean
        Get
            Return _editorEnabled
        End Get
        Set(ByVal value As Boolean)
            _editorEnabled = value
            If _editorEnabled Then
                MainForm.Instance.SetZoomEnabled(False)
            Else
                MainForm.Instance.SetZoomEnabled(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Blocks on the single shared dialog until a button closes it. _closeAllowed is cleared first,
    ''' so any other close is cancelled.
    ''' </summary>
    Private Shared Sub setInfo(ByVal g As App.Model.ImageObject)
        ' ノードの設定
        _closeAllowed = False
        ExpandTarget = g
        _dialog.ShowDialog()
    End Sub


#Region "private_method"

    Private Sub yes_button_Click(ByVal f_sender As System.Object, ByVal e As System.EventArgs)
        ' ノードの設定
        _declined = False
        EditorEnabled = True
        ' Must be set before Close, or FormClosing cancels the close.
        _closeAllowed = True
        For Each p0 As App.Model.ImageObject In MainForm.Instance.CurrentView.Nodes.Values
            p0.Selected = False
        Next
        ExpandTarget.Highlighted = True
        ExpandTarget.Selected = True
        LastResult = New CommandStack()
        Me.Close()
    End Sub

    Private Sub no_button_Click(ByVal f_sender As System.Object, ByVal e As System.EventArgs)
        _declined = True
        _closeAllowed = True
        Me.Close()
    End Sub


#End Region


#Region "public_method"

    ''' <summary>
    ''' Asks the user when the group's bounds leave the view area, when it overlaps an ancestor
    ''' group without lying inside it, or when it overlaps or contains any other node that is not
    ''' detached. Its own descendants are ignored.
    ''' </summary>
    Public Shared Sub CheckSpace(ByVal g As App.Model.ImageObject)
        Dim qki As Boolean = False
        ' 親の判定
        Dim it As App.Model.ContainerShape = g.Members
        If MainForm.Instance.CurrentView.Bounds.Contains(it.Bounds) = False Then
            qki = True
        End If

        ' 子や孫に重なっていたら問題なし
        ' 他の親ノードと重なっていたら問題あり
        For Each g0 As App.Model.ImageObject In MainForm.Instance.CurrentView.Nodes.Values
            If g0 Is g Then Continue For

            If it.IsDescendant(g0) Then
                Continue For
            End If

            If g0.Members.IsDescendant(g) Then
                If g0.Members.Overlaps(it) Then
                    If g0.Members.IsInside(it) Then
                        Continue For
                    Else
                        qki = True
                        Exit For
                    End If
                Else
                    Continue For
                End If
            Else
                If g0.IsDetached Then
                    Continue For
                End If

                If it.IsInside(g0) OrElse _
                    it.Overlaps(g0) Then
                    qki = True
                    Exit For
                End If
            End If
        Next

        If qki Then
            setInfo(g)
        End If
    End Sub

    Private Sub ExpandAction_Load(ByVal f_sender As System.Object, ByVal e As System.EventArgs)
        TopMost = True
    End Sub

    Private Sub ExpandAction_FormClosing(ByVal f_sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If _closeAllowed Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

#End Region

#Region "public_field"
    ''' <summary>
    ''' One instance is created when the type is first used and reused for every prompt.
    ''' </summary>
    Private Shared _dialog As New ExpandConfirmDialog
    Public Shared _declined As Boolean = False
    Private Shared _editorEnabled As Boolean = False
    Public Shared ExpandTarget As App.Model.ImageObject = Nothing
    Public Shared LastResult As CommandStack = Nothing
    Public Shared _closeAllowed As Boolean = False
#End Region

End Class
End Namespace

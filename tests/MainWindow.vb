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

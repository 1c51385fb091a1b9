' Default width and height, grid step and maximum length kept as shared constants, plus an empty
' COM-visible class EmptyShape.
Namespace App.Model
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Class LayoutDefaults
        Public Const DefaultWidth As Integer = 100
        Public Const DefaultHeight As Integer = 100
        Public Const GridStep As Integer = 100
        Public Const MaxLength As Integer = 1000

    End Class

    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Class EmptyShape
    End Class

End Namespace

' Drawing limits on row counts and a default width and height, kept as constants.
Namespace Brilenex.Container
Public Class SizeLimits
    '描写関連値
    Public Const MaxRows As Integer = 99999
    Public Const DefaultRowLimit As Integer = 500

    Public Const DefaultWidth As Integer = 100
    Public Const DefaultHeight As Integer = 100
End Class
End Namespace

' Picks a text encoding for a file stream. It reads all the bytes, lets a shared EncodingTable
' classify them and maps the result to an Encoding, falling back to Shift_JIS for binary and
' unknown results. The stream is rewound so the caller can read it from the start. A helper parses
' the number after the last dot.
Namespace App.Files

    Public Class EncodingDetector

        Public Shared Function DetectEncoding(ByVal fs As System.IO.FileStream) As System.Text.Encoding

            Dim ec As System.Text.Encoding = Nothing
            ' The reader is not disposed, because disposing a BinaryReader closes the stream the
            ' caller still needs.
            Dim br As New System.IO.BinaryReader(fs)
            Dim data() As Byte = New Byte((fs.Length) - 1) {}

            br.Read(data, 0, data.Length)

            '文字コード判定
            Dim enc As String = _encodingTable.DetectEncoding(data, False)

            Select Case enc

                Case "SJIS"

                    ec = System.Text.Encoding.GetEncoding("shift_jis")

                Case "JIS"

                    ec = System.Text.Encoding.GetEncoding("iso-2022-jp")

                Case "EUC"

                    ec = System.Text.Encoding.GetEncoding("euc-jp")

                Case "UNICODE"

                    ec = System.Text.Encoding.Unicode

                Case "UTF7"

                    ec = System.Text.Encoding.UTF7

                Case "UTF8"

                    ec = System.Text.Encoding.UTF8

                Case "BIN"

                    ec = System.Text.Encoding.GetEncoding("shift_jis")

                Case Else

                    ec = System.Text.Encoding.GetEncoding("shift_jis")

            End Select

            fs.Seek(0, System.IO.SeekOrigin.Begin)

            Return ec

        End Function

        Private Shared _encodingTable As New App.Encoding.EncodingTable

        Public Shared Function ParseTrailingNumber(ByVal text As String) As Integer

            Dim parts As String() = text.Split("."c)

            ' Example: "a.b.7" gives 7. Text without a dot is parsed whole, and a non-numeric last
            ' part makes Integer.Parse throw.
            Return Integer.Parse(parts(parts.Length - 1))

        End Function

    End Class

End Namespace

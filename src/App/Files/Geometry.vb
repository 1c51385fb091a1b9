' Shared helpers: one turns two corner points into a rectangle with non-negative size, the other
' finds the lowest positive integer missing from a list.
Namespace App.Files
Public Class Geometry
	Public Shared Function NormalizeRect(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single) As RectangleF
		Dim width As Single = x2 - x1
		Dim height As Single = y2 - y1
		' Example: corners (10,5) and (4,8) give width -6, which becomes 6 with x1 moved to 4, so
		' the result is (4,5,6,3).
		If width < 0 Then
			width *= -1
			x1 -= width
		End If
		If height < 0 Then
			height *= -1
			y1 -= height
		End If
		Return New RectangleF(x1, y1, width, height)
	End Function

	Public Shared Function FirstGap(ByVal values As List(Of Integer)) As Integer
		Dim result As Integer = 1

		' Sorts the caller's list in place. For example, 1,2,4 gives 3; a list starting at 0 or 2
		' gives 1; and 1,1 gives 2.
		values.Sort()
		Dim expected As Integer = 1
		For Each value As Integer In values
			If Not expected = value Then Exit For
			expected += 1
		Next
		result = expected

		Return result
	End Function
End Class
End Namespace

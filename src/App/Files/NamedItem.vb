' Pairs a fixed key with a changeable text value. ToString returns the value, so a list control
' that shows items by ToString displays the value and keeps the key hidden.
Namespace App.Files
Public Class NamedItem
	Private _key As String
	Public ReadOnly Property Key() As String
		Get
			Return Me._key
		End Get
	End Property
	Private _value As String
	Public Property Value() As String
		Get
			Return Me._value
		End Get
		Set(ByVal newValue As String)
			Me._value = newValue
		End Set
	End Property

	Public Sub New(ByVal itemKey As String, ByVal itemValue As String)
		Me._key = itemKey
		Me._value = itemValue
	End Sub
	Public Overrides Function ToString() As String
		Return Me._value
	End Function
End Class
End Namespace

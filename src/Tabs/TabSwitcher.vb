Namespace Tabs
Public Class TabSwitcher
	Private _tabControl As TabControl
	Private _groups As TabGroup()
	Private _current As TabGroup

	Public Sub New(ByVal control As TabControl, ByVal groups As TabGroup())
		Me._tabControl = control
		Me._groups = groups
	End Sub

	''' <summary>
	''' Returns early for a group that is already active or current, so its pages are not cleared
	''' and added again. Otherwise only this group is flagged active, and the control shows exactly
	''' its pages.
	''' </summary>
	Public Sub ActivateGroup(ByVal group As TabGroup)
		If group._isActive Then Return
		If group Is Me._current Then Return
		For Each item As TabGroup In Me._groups
			If item Is group Then
				item._isActive = True
			Else
				item._isActive = False
			End If
		Next
		' The new pages go in and are shown before the old ones come out: Mono's TabControl throws
		' when the page holding the focus is removed while no page is left.
		Dim oldPages As New List(Of TabPage)(Me._tabControl.TabPages.Cast(Of TabPage)())
		For Each page As TabPage In group._pages
			Me._tabControl.TabPages.Add(page)
		Next
		Me._tabControl.SelectedTab = group._pages(0)
		For Each page As TabPage In oldPages
			If Array.IndexOf(group._pages, page) < 0 Then Me._tabControl.TabPages.Remove(page)
		Next
		Me._current = group
	End Sub

	Public Sub DeactivateAll(ByVal flag As Boolean)
		For Each item As TabGroup In Me._groups
			item._isActive = False
		Next
		Me._tabControl.TabPages.Clear()
		Me._current = Nothing
	End Sub
End Class

Public Class TabGroup
	Public _pages As TabPage()
	Public _isActive As Boolean

	Public Sub New(ByVal pages As TabPage())
		Me._pages = pages
		Me._isActive = False
	End Sub
End Class
End Namespace

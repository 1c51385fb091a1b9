' Shows whether .nsc files are registered to this program under HKEY_CLASSES_ROOT, and lets the
' user add or remove that registration. Load reads the current state into a check box and
' _isAssociated. OK compares the box with that state, writes to the registry only when the two
' differ, and then closes.
Namespace App.Commands
Public Partial Class FileAssociationDialog
	Inherits Form

	Private _extension As String = ".nsc"
	''' <summary>
	''' The application's product name serves as the ProgID key name under ClassesRoot.
	''' </summary>
	Private _progId As String = Application.ProductName
	Private _isAssociated As Boolean

	Public Sub New()
		Me.InitializeComponent()
	End Sub

	Private Sub FileAssociationDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		Dim extKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(Me._extension)
		Dim progKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(Me._progId)
		' Either key alone counts as associated. A partial registration therefore shows as
		' checked, and OK with the box still checked writes nothing.
		If extKey IsNot Nothing OrElse progKey IsNot Nothing Then
			Me.chkAssociate.Checked = True
			Me._isAssociated = True
		Else
			Me.chkAssociate.Checked = False
			Me._isAssociated = False
		End If
		If extKey IsNot Nothing Then extKey.Close()
		If progKey IsNot Nothing Then progKey.Close()
	End Sub

	Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
		If Me.chkAssociate.Checked Then
			If Me._isAssociated Then
				'既に関連付けあり
				Me.Close()
				Return
			End If
			'関連付け追加
			Dim command As String = """" & Application.ExecutablePath & """ ""%1"""
			Dim description As String = "Brilenex File"
			Dim verb As String = "open"
			Dim menuText As String = "Nascaで開く(&O)"

			' The extension key's default value names the ProgID, which ties .nsc to the keys
			' written next.
			Dim extKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(Me._extension)
			extKey.SetValue("", Me._progId)
			extKey.Close()

			Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(Me._progId)
			key.SetValue("", description)
			' key is reassigned to each new subkey in turn, building ProgID\shell\open\command.
			key = key.CreateSubKey("shell\" & verb)
			key.SetValue("", menuText)
			key = key.CreateSubKey("command")
			' The open command is the quoted executable path followed by the quoted "%1", which
			' the shell replaces with the opened file's path.
			key.SetValue("", command)
			key.Close()

			' DefaultIcon points at an icon file in the Resources folder under the startup path.
			Dim iconKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(Me._progId & "\DefaultIcon")
			iconKey.SetValue("", Application.StartupPath & "\Resources\Brilenex save file.ico")
			iconKey.Close()

			System.Windows.Forms.MessageBox.Show("ファイルの関連付けを行いました。", "ファイルの関連付け", MessageBoxButtons.OK, MessageBoxIcon.Information)
		Else
			If Not Me._isAssociated Then
				'関連付けなし
				Me.Close()
				Return
			End If
			'関連付け削除
			' Either key may be missing, since one alone already counts as associated.
			Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(Me._extension, False)
			Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree(Me._progId, False)

			System.Windows.Forms.MessageBox.Show("関連付けを削除しました。", "ファイルの関連付け", MessageBoxButtons.OK, MessageBoxIcon.Information)
		End If
		Me.Close()
	End Sub

	Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
		Me.Close()
	End Sub

End Class
End Namespace

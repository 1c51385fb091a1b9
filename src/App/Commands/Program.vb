' Starts the application: enables visual styles, creates the main window, shows the splash bound
' to it, and runs its message loop.
Namespace App.Commands
    Friend Module Program
        <System.STAThreadAttribute()> _
        Public Sub Main()
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            Dim mainWindow As New MainForm()
            SplashForm.Show(mainWindow)
            Application.Run(mainWindow)
        End Sub
    End Module
End Namespace

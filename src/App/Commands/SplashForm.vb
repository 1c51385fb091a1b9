' Shows a splash window on its own background STA thread, which runs a separate message loop, so
' the splash's messages are pumped independently of the main thread. Show starts that thread once
' and, when given an owner, subscribes to the owner's Ready event. The splash's first Activated
' event signals waitStartup. CloseSplash, reached from Ready, from a click on the splash or by a
' direct call, waits for that signal, closes the splash on its thread, brings the main window
' forward and clears the shared fields so that a later Show can start again.
Imports System.Threading

Namespace App.Commands
    Public Class SplashForm

        ''' <summary>
        ''' Set on the splash thread by ThreadEntry and cleared by CloseSplash; Current returns it.
        ''' </summary>
        Public Shared ActiveSplash As SplashForm = Nothing

        Private Shared _mainWindow As MainForm = Nothing

        Private Shared splashThread As Thread = Nothing
        Private Shared ReadOnly threadLock As Object = New Object()
        ''' <summary>
        ''' Signaled on the splash's first activation. CloseSplash blocks on it while holding
        ''' threadLock, so closing never runs before the splash has been activated.
        ''' </summary>
        Private Shared waitStartup As ManualResetEvent = Nothing

        Public Sub New(ByVal isSplash As Boolean)
            InitializeComponent()
            ' With True, button1, lblText and llmail are hidden; with False, the same form shows
            ' them.
            If isSplash Then
                button1.Visible = False
                lblText.Visible = False
                llmail.Visible = False
            Else
                button1.Visible = True
                lblText.Visible = True
                llmail.Visible = True
            End If
        End Sub

        Private Sub SplashForm_Load(ByVal sender As Object, ByVal e As EventArgs)
            Me.Width = pictureBox1.Image.Width
            Me.Height = pictureBox1.Image.Height
            pictureBox1.Width = pictureBox1.Image.Width

            llmail.BackColor = Color.FromArgb(190, &HFF, &HFF, &HFF)
            ' Reparenting the labels onto the picture box makes their background color draw
            ' against the image rather than the form.
            llmail.Parent = pictureBox1

            lblVersion.BackColor = Color.FromArgb(190, &HFF, &HFF, &HFF)
            lblVersion.Parent = pictureBox1
            lblVersion.Text = "Version " + Application.ProductVersion

            lblText.BackColor = Color.FromArgb(190, &HFF, &HFF, &HFF)
            lblText.Parent = pictureBox1

            Me.Activate()
        End Sub

        Public Shared ReadOnly Property Current() As SplashForm
            Get
                Return SplashForm.ActiveSplash
            End Get
        End Property

        Public Shared Shadows Sub Show(ByVal owner As MainForm)
            SyncLock threadLock

                ' Only one splash at a time: a call made while one is shown or its thread exists
                ' does nothing.
                If SplashForm.ActiveSplash IsNot Nothing OrElse splashThread IsNot Nothing Then
                    Return
                End If

                SplashForm._mainWindow = owner
                If SplashForm._mainWindow IsNot Nothing Then
                    AddHandler SplashForm._mainWindow.Ready, _
                               New EventHandler(AddressOf mainWindow_Ready)
                End If

                waitStartup = New ManualResetEvent(False)
                splashThread = New Thread(New ThreadStart(AddressOf SplashForm.ThreadEntry))
                splashThread.Name = "SplashWindow"
                ' A background thread does not keep the process alive, and STA is required for a
                ' Windows Forms message loop.
                splashThread.IsBackground = True
                splashThread.SetApartmentState(ApartmentState.STA)
                splashThread.Start()
            End SyncLock
        End Sub

        Public Shared Shadows Sub Show()
            ' Without an owner there is no Ready subscription, so the splash stays until it is
            ' clicked or CloseSplash is called.
            Show(CType(Nothing, MainForm))
        End Sub

        'スプラッシュウィンドウを閉じる
        Public Shared Sub CloseSplash()
            SyncLock threadLock

                ' Returns when the splash is already closed or was never shown, so repeated calls
                ' do nothing.
                If splashThread Is Nothing Then
                    Return
                End If

                'イベントハンドラを外す
                If SplashForm._mainWindow IsNot Nothing Then
                    RemoveHandler SplashForm._mainWindow.Ready, _
                               AddressOf mainWindow_Ready
                End If

                If waitStartup IsNot Nothing Then
                    waitStartup.WaitOne()
                    waitStartup.Close()
                    waitStartup = Nothing
                End If

                If SplashForm.ActiveSplash IsNot Nothing Then
                    ' Invoke waits until the splash thread has run Close, and closing that form
                    ' ends its Application.Run.
                    If (SplashForm.ActiveSplash.InvokeRequired) Then
                        SplashForm.ActiveSplash.Invoke(New MethodInvoker(AddressOf CloseSplashWindow))
                    Else
                        CloseSplashWindow()
                    End If
                End If

                If (SplashForm._mainWindow IsNot Nothing) Then
                    ' Once the splash is closed, the main window is brought forward on its own
                    ' thread. BeginInvoke does not wait, since that thread may itself be waiting
                    ' for this lock, and the window is bound now because the field is cleared below.
                    If (SplashForm._mainWindow.InvokeRequired) Then
                        SplashForm._mainWindow.BeginInvoke(New MethodInvoker(AddressOf SplashForm._mainWindow.Activate))
                    Else
                        ActivateMainWindow()
                    End If
                End If

                ' Cleared last, after the handler is removed and both windows are handled, so a
                ' later Show starts fresh.
                SplashForm.ActiveSplash = Nothing
                splashThread = Nothing
                SplashForm._mainWindow = Nothing

            End SyncLock
        End Sub

        Private Shared Sub ThreadEntry()
            ' Constructed on this thread so that its window and messages belong to the splash
            ' thread.
            SplashForm.ActiveSplash = New SplashForm(True)
            AddHandler SplashForm.ActiveSplash.Click, New EventHandler(AddressOf splash_Click)

            AddHandler SplashForm.ActiveSplash.Activated, New EventHandler(AddressOf OnSplashWindowActivated)

            Application.Run(SplashForm.ActiveSplash)
        End Sub

        Private Shared Sub CloseSplashWindow()
            ' The IsDisposed check covers a splash that is already closed.
            If Not SplashForm.ActiveSplash.IsDisposed Then
                SplashForm.ActiveSplash.Close()
            End If
        End Sub

        Private Shared Sub ActivateMainWindow()
            If Not SplashForm._mainWindow.IsDisposed Then
                SplashForm._mainWindow.Activate()
            End If
        End Sub

        Private Shared Sub splash_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Closed from a pool thread: CloseSplash may be running on the main thread, holding the
            ' lock while it invokes onto this splash thread, which must stay free to answer.
            ThreadPool.QueueUserWorkItem(Sub(state) SplashForm.CloseSplash())
        End Sub

        Private Shared Sub mainWindow_Ready(ByVal sender As Object, ByVal e As EventArgs)
            SplashForm.CloseSplash()
        End Sub

        Private Shared Sub OnSplashWindowActivated(ByVal sender As Object, ByVal e As EventArgs)
            ' Unsubscribes itself so that only the first activation signals waitStartup.
            RemoveHandler SplashForm.ActiveSplash.Activated, AddressOf OnSplashWindowActivated
            If waitStartup IsNot Nothing Then
                waitStartup.Set()
            End If
        End Sub

        ''' <summary>
        ''' Set while the mouse is held on button1, so its Paint draws a pushed close caption button
        ''' instead of a flat one.
        ''' </summary>
        Private _closePressed As Boolean
        Private Sub button1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
            If _closePressed Then
                ControlPaint.DrawCaptionButton(e.Graphics, 0, 0, button1.Width, button1.Height, CaptionButton.Close, ButtonState.Pushed)
            Else
                ControlPaint.DrawCaptionButton(e.Graphics, 0, 0, button1.Width, button1.Height, CaptionButton.Close, ButtonState.Flat)
            End If
        End Sub
        Private Sub button1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            _closePressed = True
        End Sub
        Private Sub button1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            _closePressed = False
        End Sub

        Private Sub button1_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Closes this form directly, without going through CloseSplash.
            Me.Close()
        End Sub

        Private Sub llmail_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
            System.Diagnostics.Process.Start("mailto:support@app.example")
        End Sub
    End Class
End Namespace

Namespace CabineTRACK_Host_App
''' <summary>
''' Ties one form to a tray icon. Minimizing or closing the form can hide it, and the icon's menu or
''' a double-click brings it back.
''' </summary>
Public Class MinToSysTrayMgr
#Region "Member Variables"
    Private TrayIcon As System.Windows.Forms.NotifyIcon

    Private SysTrayMenu As System.Windows.Forms.ContextMenuStrip
    Private InstalledForm As System.Windows.Forms.Form


    Private ProgramInitiatedClose As Boolean

    Private _enabled As Boolean

    Private _minimize_to_system_tray As Boolean
    Private _hide_icon_on_show As Boolean
#End Region

    ''' <summary>
    ''' Defaults are enabled, close-to-tray and hide-icon-on-show. The icon stays invisible until
    ''' Install or Enabled shows it.
    ''' </summary>
    Public Sub New()
        ProgramInitiatedClose = False
        _enabled = True
        _minimize_to_system_tray = True
        _hide_icon_on_show = True


        '==================================================================================================================
        'we need to tell the framework to initialize this NotifyIcon, but we do it in such a way as to not have to register
        'any event handlers to satisfy FXCop
        SysTrayMenu = New ContextMenuStrip()

        ' The bold item marks the default action, which matches what a double-click on the icon
        ' does.
        Dim ShowMenuItem As ToolStripMenuItem = New ToolStripMenuItem("", Nothing, New System.EventHandler(AddressOf Me.ShowMainWindow), "")
        ShowMenuItem.Font = New Font(ShowMenuItem.Font, FontStyle.Bold)
        SysTrayMenu.Items.Add(ShowMenuItem)

        SysTrayMenu.Items.Add("", Nothing, New System.EventHandler(AddressOf Me.HideMainWindow))
        SysTrayMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        SysTrayMenu.Items.Add("", Nothing, New System.EventHandler(AddressOf Me.ExitApplication))


        TrayIcon = New System.Windows.Forms.NotifyIcon()
        '==================================================================================================================

        'setup other system tray properties
        TrayIcon.Visible = False

        'setup the context menu
        TrayIcon.ContextMenuStrip = Me.SysTrayMenu

        'setup handlers
        AddHandler TrayIcon.DoubleClick, AddressOf TrayIcon_DoubleClick
    End Sub

    Public Sub New(ByVal Form As System.Windows.Forms.Form, Optional ByVal Enabled As Boolean = True)
        Me.New()
        Install(Form, Enabled)
    End Sub

#Region "Properties"
    ''' <summary>
    ''' This is False when no form is installed, so callers need not check for Nothing.
    ''' </summary>
    Public ReadOnly Property FormIsHidden() As Boolean
        Get
            If InstalledForm IsNot Nothing Then
                If Not InstalledForm.Visible Then Return True
            End If

            Return False
        End Get
    End Property

    Public ReadOnly Property FormIsMinimized() As Boolean
        Get
            If InstalledForm IsNot Nothing Then
                If InstalledForm.WindowState = System.Windows.Forms.FormWindowState.Minimized Then Return True
            End If

            Return False
        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal NewValue As Boolean)
            If NewValue <> _enabled Then
                _enabled = NewValue
                ' Disabling also brings back a hidden form. Without that, the form would be left
                ' invisible with no icon to restore it.
                TrayIcon.Visible = _enabled

                If _enabled Then
                    If FormIsMinimized Then
                        HideForm()
                    End If

                ElseIf FormIsHidden Then
                    ShowForm()
                End If
            End If
        End Set
    End Property

    Public Property BalloonTipIcon() As ToolTipIcon
        Get
            Return TrayIcon.BalloonTipIcon
        End Get
        Set(ByVal value As ToolTipIcon)
            TrayIcon.BalloonTipIcon = value
        End Set
    End Property

    Public Property BalloonTipText() As String
        Get
            Return TrayIcon.BalloonTipText
        End Get
        Set(ByVal value As String)
            TrayIcon.BalloonTipText = value
        End Set
    End Property

    Public Property BalloonTipTitle() As String
        Get
            Return TrayIcon.BalloonTipTitle
        End Get
        Set(ByVal value As String)
            TrayIcon.BalloonTipTitle = value
        End Set
    End Property

    Public Property Icon() As Icon
        Get
            Return TrayIcon.Icon
        End Get
        Set(ByVal value As Icon)
            TrayIcon.Icon = value
        End Set
    End Property

    Public Property MinimizeOnClose() As Boolean
        Get
            Return _minimize_to_system_tray
        End Get
        Set(ByVal value As Boolean)
            _minimize_to_system_tray = value
        End Set
    End Property

    Public Property HideIconOnShow() As Boolean
        Get
            Return _hide_icon_on_show
        End Get
        Set(ByVal value As Boolean)
            _hide_icon_on_show = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return TrayIcon.Text
        End Get
        Set(ByVal NewText As String)
            TrayIcon.Text = NewText
        End Set
    End Property
#End Region

#Region "Methods"
    Public Sub Install(ByVal Form As System.Windows.Forms.Form, Optional ByVal EnabledOnInstall As Boolean = True)
        If Form Is Nothing Then
            Exit Sub
        End If

        InstalledForm = Form

        AddHandler InstalledForm.FormClosed, AddressOf Me.InstalledForm_FormClosed
        AddHandler InstalledForm.FormClosing, AddressOf Me.InstalledForm_FormClosing
        AddHandler InstalledForm.SizeChanged, AddressOf Me.InstalledForm_SizeChanged

        ' An icon or text set before Install is kept. The form's values only fill in blanks.
        If TrayIcon.Icon Is Nothing Then TrayIcon.Icon = InstalledForm.Icon

        If String.IsNullOrEmpty(TrayIcon.Text) Then
            ' Concatenating with "" turns Nothing into an empty string.
            TrayIcon.Text = InstalledForm.Text & ""
        End If

        _enabled = EnabledOnInstall
        TrayIcon.Visible = _enabled

        ' A form that is already minimized at install time goes straight to the tray.
        If InstalledForm.WindowState = FormWindowState.Minimized Then
            HideForm()
        Else
            ShowForm()
        End If
    End Sub

    Public Sub Uninstall()
        ' Clearing _enabled turns later HideForm calls and SizeChanged handling into no-ops.
        _enabled = False
        TrayIcon.Visible = False

        If InstalledForm IsNot Nothing Then
            ' AddressOf Me.X matches the delegates added in Install, so these removals detach
            ' them.
            RemoveHandler InstalledForm.FormClosed, AddressOf Me.InstalledForm_FormClosed
            RemoveHandler InstalledForm.FormClosing, AddressOf Me.InstalledForm_FormClosing
            RemoveHandler InstalledForm.SizeChanged, AddressOf Me.InstalledForm_SizeChanged

            InstalledForm = Nothing
        End If
    End Sub

    Public Sub ShowForm()
        If InstalledForm Is Nothing Then Exit Sub

        If Not InstalledForm.Visible Then
            ' A hidden form has no taskbar button. ShowInTaskbar is left alone: under Mono a change
            ' to it makes the window again, which loses its on-top state and raises Load again.
            InstalledForm.Visible = True
        End If

        If InstalledForm.WindowState <> System.Windows.Forms.FormWindowState.Normal Then
            InstalledForm.WindowState = FormWindowState.Normal
        End If

        'this takes care of the logic that determines whether or not to keep
        'the system tray icon around while the form is shown:
        TrayIcon.Visible = _enabled AndAlso (Not _hide_icon_on_show)
    End Sub

    ''' <summary>
    ''' This must not run while disabled, or the form would vanish with no icon to restore it.
    ''' </summary>
    Public Sub HideForm()
        'enforce the concept of not hiding the form if hiding is disabled
        If InstalledForm Is Nothing Then Exit Sub
        If Not _enabled Then Exit Sub

        If InstalledForm.WindowState <> FormWindowState.Minimized Then
            ' Minimizing raises SizeChanged, which calls HideForm again while the form is still
            ' visible. The guards below make that nested call finish the job, and this outer
            ' call then skips it.
            InstalledForm.WindowState = FormWindowState.Minimized
        End If

        If InstalledForm.Visible Then
            InstalledForm.Visible = False
        End If

        ' While the form is hidden, the icon is the only way back, so it is shown whenever the
        ' manager is enabled.
        TrayIcon.Visible = _enabled
    End Sub

    ''' <summary>
    ''' Timeout is in milliseconds. NotifyIcon throws for a negative value.
    ''' </summary>
    Public Sub ShowBalloonTip(ByVal Timeout As Int32)
        TrayIcon.ShowBalloonTip(Timeout)
    End Sub

    Public Sub ShowBalloonTip(ByVal Timeout As Int32, ByVal TipTitle As String, ByVal TipText As String, ByVal TipIcon As ToolTipIcon)
        TrayIcon.ShowBalloonTip(Timeout, TipTitle, TipText, TipIcon)
    End Sub
#End Region

#Region "Event Handlers"
    Private Sub TrayIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ShowForm()
    End Sub

    Private Sub ShowMainWindow(ByVal sender As Object, ByVal e As System.EventArgs)
        ShowForm()
    End Sub


    Private Sub HideMainWindow(ByVal sender As Object, ByVal e As System.EventArgs)
        HideForm()
    End Sub

    Private Sub ExitApplication(ByVal sender As Object, ByVal e As System.EventArgs)
        If InstalledForm Is Nothing Then Exit Sub
        ' Close raises FormClosing before it returns (Mono's Application.Exit closes no hidden
        ' form, and the program would end with its form never closed). The flag makes the closing
        ' handler let that close through, and resetting it afterwards means later user closes
        ' still go to the tray.
        Me.ProgramInitiatedClose = True
        InstalledForm.Close()
        Me.ProgramInitiatedClose = False
    End Sub

    Private Sub InstalledForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not sender Is InstalledForm Then Exit Sub
        If Not _enabled Then Exit Sub

        Select Case InstalledForm.WindowState
            Case FormWindowState.Minimized
                ' The form is hidden only while it sits in the tray. It is the marker that stops
                ' Show and Hide from re-entering each other through SizeChanged.
                If InstalledForm.Visible Then
                    HideForm()
                End If
            Case Else
                If Not InstalledForm.Visible Then
                    ShowForm()
                End If
        End Select
    End Sub

    Private Sub InstalledForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If Not sender Is InstalledForm Then Exit Sub

        ' Only a user close is turned into a hide. Shutdown, Application.Exit and owner closes
        ' still close the form.
        If e.CloseReason = CloseReason.UserClosing AndAlso _
           _minimize_to_system_tray AndAlso _
           Not Me.ProgramInitiatedClose Then
            HideForm()
            ' Cancelling keeps the form alive. Otherwise FormClosed would uninstall the manager.
            e.Cancel = True
        End If
    End Sub

    Private Sub InstalledForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If sender Is InstalledForm Then
            ' This detaches from the closed form and hides the icon so it does not linger in the
            ' tray.
            Uninstall()
            ' Disposed now: under Mono its finalizer, run after the display is closed, fails or
            ' never ends, and the process does not exit.
            TrayIcon.Dispose()
        End If
    End Sub
#End Region
End Class
End Namespace

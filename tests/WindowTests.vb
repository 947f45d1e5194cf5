Imports System.Drawing
Imports System.Reflection
Imports CabineTRACK_Host_App

''' <summary>The main window's own jobs: tray, saved bounds and the close prompt.</summary>
Public Class WindowTests

    ''' <summary>
    ''' The shared default settings object: tests that change it put the old values back in Finally,
    ''' since the settings outlive each test.
    ''' </summary>
    Private Shared ReadOnly Settings As Global.My.MySettings = Global.My.MySettings.Default

    Private Shared Sub CallProtected(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object)
        ' GetMethod looks up non-public instance methods by exact name, so a renamed method makes
        ' this call fail.
        Target.GetType().GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, Args)
    End Sub

    ''' <summary>The tray menu's item at Index: restore, hide, a separator, exit.</summary>
    Private Shared Function TrayMenuItem(ByVal Manager As MinToSysTrayMgr, ByVal Index As Integer) As ToolStripItem
        ' Reads the manager's private SysTrayMenu field, because the menu is reachable only
        ' through the tray icon.
        Dim menu As ContextMenuStrip = CType(GetType(MinToSysTrayMgr).GetField("SysTrayMenu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Manager), ContextMenuStrip)
        ' Pins the four-item layout, so that index 0 means restore and index 3 means exit in the
        ' test below.
        Assert.Equal(4, menu.Items.Count)
        Return menu.Items(Index)
    End Function

    <Fact>
    Public Sub TheTrayManagerHidesTheFormAndItsMenuRestoresOrClosesIt()
        Using form As New Form() With {.Text = "Tray test"}
            Dim closed As Boolean = False
            AddHandler form.FormClosed, Sub() closed = True
            form.Show()
            ' The manager is created after Show, so the form is visible when HideForm first runs.
            Dim manager As New MinToSysTrayMgr(form, True)
            Try
                manager.HideForm()
                Assert.False(form.Visible)
                Assert.True(manager.FormIsHidden)

                ' Item 0 restores the form, which must also come back in the Normal state.
                TrayMenuItem(manager, 0).PerformClick()
                Assert.True(form.Visible)
                Assert.Equal(FormWindowState.Normal, form.WindowState)

                manager.HideForm()
                ' The form is hidden again first, so exit is tested from the tray state rather
                ' than from a visible window.
                TrayMenuItem(manager, 3).PerformClick()
                Assert.True(closed)
            Finally
                ' Closed either way, which also disposes the tray icon.
                manager.MinimizeOnClose = False
                ' Close here only if the exit item did not already close the form.
                If Not closed Then form.Close()
            End Try
        End Using

        ' Installed disabled, the form is not hidden to the tray (what a minimize would do).
        Using form As New Form() With {.Text = "No tray"}
            form.Show()
            ' MinimizeOnClose is turned off at creation so that the Close below closes the form.
            Dim manager As New MinToSysTrayMgr(form, False) With {.MinimizeOnClose = False}
            manager.HideForm()
            Assert.True(form.Visible)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub WindowBoundsAreSavedAndRestored()
        ' Bounds and WindowState are user settings, so they are copied here and written back in
        ' Finally.
        Dim savedBounds As Rectangle = Settings.Bounds
        Dim savedState As FormWindowState = Settings.WindowState
        Try
            Using form As New frmMain()
                form.Bounds = New Rectangle(40, 50, 700, 450)
                ' The form's state is Normal here, so the saved WindowState is expected to be
                ' Normal along with these bounds.
                CallProtected(form, "SaveWindowState")
            End Using
            Assert.Equal(New Rectangle(40, 50, 700, 450), Settings.Bounds)
            Assert.Equal(FormWindowState.Normal, Settings.WindowState)

            Using form As New frmMain()
                ' A fresh form must read what the first form saved, which proves the values went
                ' through Settings.
                CallProtected(form, "RestoreWindowState")
                Assert.Equal(New Rectangle(40, 50, 700, 450), form.Bounds)
                ' Not CenterScreen, which would move the restored window once shown.
                Assert.Equal(FormStartPosition.Manual, form.StartPosition)
            End Using
        Finally
            Settings.Bounds = savedBounds
            Settings.WindowState = savedState
            Settings.Save()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutAnExitPromptACloseClosesUnlessCloseToTrayIsOn()
        ' Saved in this order; indexes 0 to 2 are restored in the same order in Finally.
        Dim saved As Boolean() = {Settings.Prompt_Exit, Settings.Prompt_WinExit, Settings.Prompt_Close_To_SysTray}
        Try
            Settings.Prompt_Exit = False
            Settings.Prompt_WinExit = False
            Using form As New frmMain()
                For Each closeToTray As Boolean In {False, True}
                    Settings.Prompt_Close_To_SysTray = closeToTray
                    For Each reason As CloseReason In {CloseReason.UserClosing, CloseReason.WindowsShutDown}
                        Dim e As New FormClosingEventArgs(reason, False)
                        ' Cancel starts False, so it can only become True if the handler sets it.
                        ' Four cases run: with closeToTray True, even WindowsShutDown is expected
                        ' to be cancelled.
                        CallProtected(form, "OnFormClosing", e)
                        Assert.Equal(closeToTray, e.Cancel)
                    Next
                Next
            End Using
        Finally
            Settings.Prompt_Exit = saved(0)
            Settings.Prompt_WinExit = saved(1)
            Settings.Prompt_Close_To_SysTray = saved(2)
        End Try
    End Sub

End Class

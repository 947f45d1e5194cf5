Imports System.Windows.Forms

Namespace CabineTRACK_Host_App
Partial Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Functions"
    ''' <summary>
    ''' setDefault True shows the normal state in system colours with no tooltip; False shows a
    ''' white-on-red alert whose tooltip wraps defaultMessage.
    ''' </summary>
    Private Sub UpdateStatusLabel(ByVal label As ToolStripStatusLabel, ByVal defaultMessage As String, ByVal setDefault As Boolean)
        ' Layout is suspended so the text and colour changes cost one layout pass; Refresh then
        ' repaints at once, even if the caller keeps the UI thread busy.
        Me.SuspendLayout()

        If setDefault Then
            label.Text = defaultMessage & App.EmbeddedStringReader.ReadString(9286)

            label.ForeColor = SystemColors.ControlText
            label.BackColor = SystemColors.Control

            ' Cleared so an earlier alert's tooltip does not stay.
            label.ToolTipText = Nothing
            label.IsLink = App.EmbeddedResourceReader.ReadInt32(3896) <> 0
        Else
            label.Text = defaultMessage & App.EmbeddedStringReader.ReadString(9313)

            label.ForeColor = Color.White
            label.BackColor = Color.Red

            label.ToolTipText = App.EmbeddedStringReader.ReadString(9342) & defaultMessage & App.EmbeddedStringReader.ReadString(9490)
            label.IsLink = App.EmbeddedResourceReader.ReadInt32(3900) <> 0
        End If

        Me.ResumeLayout()
        Me.Refresh()
    End Sub

    ''' <summary>Saves the form's location, size and state as the user's preferences.</summary>
    Protected Sub SaveWindowState()
        ' RestoreBounds holds the normal-state rectangle, while Bounds holds the current one.
        If CInt(Me.WindowState) = App.EmbeddedResourceReader.ReadInt32(3904) Then
            My.Settings.Bounds = Me.RestoreBounds
        Else
            My.Settings.Bounds = Me.Bounds
        End If

        ' A window closed from the tray is minimized: it starts again as a normal window, not hidden.
        My.Settings.WindowState = If(Me.WindowState = FormWindowState.Minimized, FormWindowState.Normal, Me.WindowState)

        My.Settings.Save()
    End Sub

    ''' <summary>Sets the form's location and/or size according to the user's previous preferences.</summary>
    Protected Sub RestoreWindowState()
        ' Empty bounds are skipped, so the designer's size and location stay.
        ' Manual, or a CenterScreen start moves the restored bounds to the middle once shown.
        If Not My.Settings.Bounds.IsEmpty Then
            Me.StartPosition = FormStartPosition.Manual
            Me.Bounds = My.Settings.Bounds
        End If

        Me.WindowState = My.Settings.WindowState
    End Sub

    ''' <summary>
    ''' Cell colours only show when the item's UseItemStyleForSubItems is False.
    ''' </summary>
    Private Shared Sub SetSubItemStyle(ByVal subItem As ListViewItem.ListViewSubItem, ByVal text As String, ByVal foreColor As Color, ByVal backColor As Color)
        subItem.Text = text
        subItem.ForeColor = foreColor
        subItem.BackColor = backColor
    End Sub
#End Region
End Class
End Namespace

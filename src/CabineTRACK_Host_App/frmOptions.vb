' Lets the user edit and persist the host app's database connection strings and email notification
' settings in an options dialog, where a tree view picks which option panel is shown. On load the
' controls are filled from My.Settings, and OK writes them back only after SaveSelectedOptions
' accepts the main connection string. The strConnStr field links loading, testing and saving: it
' holds the main connection string as loaded or as last tested successfully. The test buttons open
' a SQL connection or send an SMTP message, and report the outcome in a message box.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports RenleTro.CabineTRACK.CALVENEX

Namespace CabineTRACK_Host_App
Public Class frmOptions
    ''' <summary>
    ''' Holds the main connection string as it was at load or after the last successful test;
    ''' SaveSelectedOptions compares the text box against it to decide whether to ask for
    ''' confirmation.
    ''' </summary>
    Private strConnStr As String
    ''' <summary>
    ''' The panel now shown, or Nothing before the first switch, so SwitchOptionsPanel knows which
    ''' panel to hide.
    ''' </summary>
    Private pnlCurrOptions As Panel

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' populate the controls on each option panel for future validation
        Call InitializeControls()

        ' Drops any node keyed "EmailNotification", the panel's name minus its three-letter prefix.
        OptionsTreeView.Nodes.RemoveByKey("" & PanelEmailNotification.Name.Substring(3))

        ' Hides every panel first, so only the one picked by SwitchOptionsPanel is visible.
        For Each c As Control In PanelOptions.Controls
            c.Hide()
        Next

        ' The test-database note is shown only when Utils defines a test-data table name.
        Dim blnEnableTestDatabaseBtns As Boolean = Not (Utils.DATABASE_tableNameForTestData Is Nothing)
        Me.DbNoteLabel.Visible = blnEnableTestDatabaseBtns
        Me.DbNoteText.Visible = blnEnableTestDatabaseBtns

        ' Starting from Nothing means the first switch shows node 0's panel without trying to hide
        ' a previous one.
        pnlCurrOptions = Nothing

        ' select the first major node in the tree
        OptionsTreeView.SelectedNode = OptionsTreeView.Nodes(0)
        Me.SwitchOptionsPanel(OptionsTreeView.Nodes(0))
        OptionsTreeView.Focus()

    End Sub


    Private Sub tvwOptions_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles OptionsTreeView.AfterSelect

        Me.SwitchOptionsPanel(e.Node)
    End Sub

    Private Sub btnTestCabineTRACKDbConnStr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestCabineTrackDbConnStrButton.Click
        ' The button stays disabled while the connection attempt blocks the UI thread, and is
        ' re-enabled whatever the outcome, since VerifyDbConnection catches every exception.
        Me.TestCabineTrackDbConnStrButton.Enabled = False
        Call TestCabineTrackDbConnStr()
        Me.TestCabineTrackDbConnStrButton.Enabled = True

    End Sub

    Private Sub btnTestProductionDbConnStr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestRfidExportDbConnStrButton.Click, TestSnapshotSrcConnStrButton.Click, TestSnapshotDstConnStrButton.Click
        ' One handler serves three buttons; any sender other than the first two falls through to
        ' the snapshot destination box.
        Dim txtConnStr As TextBox = If(sender Is TestRfidExportDbConnStrButton, RfidExportDbConnStrTextBox, If(sender Is TestSnapshotSrcConnStrButton, SnapshotSrcConnStrTextBox, SnapshotDstConnStrTextBox))
        Call VerifyDbConnection(txtConnStr.Text.Trim())
    End Sub

    Private Sub btnSendTestEmail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendTestEmailButton.Click
        Me.Cursor = Cursors.WaitCursor
        Me.SendTestEmailButton.Enabled = False
        Call SendTestEmail()
        Me.SendTestEmailButton.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub chkEnableEmailNotifications_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableEmailNotifications.CheckedChanged
        EnableEmailControls()
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        ' A False result keeps the dialog open, and nothing is written to My.Settings.
        If (SaveSelectedOptions()) Then

            Call SaveSettingsFromControls()

            Me.Close()
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click

        Me.Close()

    End Sub


    Private Sub InitializeControls()
        Me.CabineTrackDbConnStrTextBox.Text = My.Settings.CabineTRACKSqlConnectionString.Trim()
        ' preserve the connection string prior to validation
        strConnStr = Me.CabineTrackDbConnStrTextBox.Text
        Me.RfidExportDbConnStrTextBox.Text = My.Settings.RFIDExportSqlConnectionString.Trim()
        Me.SnapshotSrcConnStrTextBox.Text = My.Settings.SnapshotSrcSqlConnectionString.Trim()
        Me.SnapshotDstConnStrTextBox.Text = My.Settings.SnapshotDstSqlConnectionString.Trim()

        Me.EnableEmailNotifications.Checked = My.Settings.Email_Enabled
        Me.SmtpServerNameTextBox.Text = My.Settings.Email_SMTPServerName.Trim()
        Me.FromAddressTextBox.Text = My.Settings.Email_FromAddress.Trim()
        Me.ToAddressTextBox.Text = My.Settings.Email_ToAddress.Trim()
        Me.SubjectTextBox.Text = My.Settings.Email_Subject.Trim()

        ' Called explicitly because setting Checked raises CheckedChanged only when the value
        ' actually changes.
        Call EnableEmailControls()
    End Sub


    Private Function SaveSelectedOptions() As Boolean

        ' Asks for confirmation only when the main string differs from the loaded or last tested
        ' one; any answer but Yes blocks the save.
        If (Not Me.CabineTrackDbConnStrTextBox.Text.Trim() = Me.strConnStr) AndAlso _
            (MsgBox("", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "") <> MsgBoxResult.Yes) Then
            ' Selecting the node raises AfterSelect, which brings the database panel back into
            ' view before focus moves to the text box.
            OptionsTreeView.SelectedNode = OptionsTreeView.Nodes("tvwpnlDatabase")
            Me.CabineTrackDbConnStrTextBox.Focus()
            Return False
        End If

        Return True

    End Function


    Private Sub SaveSettingsFromControls()
        My.Settings.CabineTRACKSqlConnectionString = Me.CabineTrackDbConnStrTextBox.Text.Trim()
        My.Settings.RFIDExportSqlConnectionString = Me.RfidExportDbConnStrTextBox.Text.Trim()
        My.Settings.SnapshotSrcSqlConnectionString = Me.SnapshotSrcConnStrTextBox.Text.Trim()
        My.Settings.SnapshotDstSqlConnectionString = Me.SnapshotDstConnStrTextBox.Text.Trim()
        My.Settings.Email_Enabled = Me.EnableEmailNotifications.Checked
        My.Settings.Email_SMTPServerName = Me.SmtpServerNameTextBox.Text.Trim()
        My.Settings.Email_FromAddress = Me.FromAddressTextBox.Text.Trim()
        My.Settings.Email_ToAddress = Me.ToAddressTextBox.Text.Trim()
        My.Settings.Email_Subject = Me.SubjectTextBox.Text.Trim()

        ' Without this call the assigned values would last only for the current run.
        My.Settings.Save()
    End Sub


    Private Sub TestCabineTrackDbConnStr()
        Dim strNewConnStr As String = Me.CabineTrackDbConnStrTextBox.Text.Trim()

        If VerifyDbConnection(strNewConnStr) Then
            ' Only a string that opened successfully becomes the new baseline, so OK will not ask
            ' again about it.
            strConnStr = strNewConnStr
        End If
    End Sub


    Private Function VerifyDbConnection(ByVal strTestConnStr As String) As Boolean
        Try
            ' The Using block disposes the connection even when Open throws, before control
            ' reaches a Catch.
            Using conn As New SqlConnection()
                conn.ConnectionString = strTestConnStr
                conn.Open()
                conn.Close()
            End Using

            MsgBox("", MsgBoxStyle.Information, "")
            ' Assigning to the function name sets the return value; the success message appears
            ' only if Open did not throw.
            VerifyDbConnection = True

        Catch ex As SqlException
            MsgBox(ex.Message, MsgBoxStyle.Critical, "")
            Return False

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "")
            Return False

        End Try
    End Function


    Private Sub EnableEmailControls()
        Me.FromAddressLabel.Enabled = Me.EnableEmailNotifications.Checked
        Me.FromAddressTextBox.Enabled = Me.EnableEmailNotifications.Checked
        Me.ToAddressLabel.Enabled = Me.EnableEmailNotifications.Checked
        Me.ToAddressTextBox.Enabled = Me.EnableEmailNotifications.Checked
        Me.SmtpServerNameLabel.Enabled = Me.EnableEmailNotifications.Checked
        Me.SmtpServerNameTextBox.Enabled = Me.EnableEmailNotifications.Checked
        Me.SubjectLabel.Enabled = Me.EnableEmailNotifications.Checked
        Me.SubjectTextBox.Enabled = Me.EnableEmailNotifications.Checked
    End Sub


    Private Sub SendTestEmail()
        Dim strBody, strFrom As String
        Dim strServer As String = Me.SmtpServerNameTextBox.Text.Trim()
        strFrom = Me.FromAddressTextBox.Text.Trim()
        Dim strSubject As String
        Dim strTo As String = Me.ToAddressTextBox.Text.Trim()
        strSubject = Me.SubjectTextBox.Text.Trim()
        strBody = ""

        Try
            ' A malformed or empty address makes the MailMessage constructor throw; the general
            ' Catch below reports it.
            Using msg As New MailMessage(strFrom, strTo, strSubject, strBody), client As New SmtpClient(strServer)
                ' Authenticates to the SMTP server as the current Windows user.
                client.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
                client.Send(msg)
            End Using

            MsgBox("", MsgBoxStyle.Information, "")

        Catch ex As SmtpException
            MsgBox(ex.Message, MsgBoxStyle.Critical, "")

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "")

        End Try
    End Sub


    Private Sub SwitchOptionsPanel(ByVal node As TreeNode)
        ' Tree node names carry a three-letter prefix in front of the panel name, so
        ' "tvwpnlDatabase" maps to the panel "pnlDatabase".
        Dim strPanelName As String = "" & node.Name.Substring(3)
        ' A name with no matching panel yields Nothing, leaving the current panel and label
        ' unchanged.
        Dim pnl As Panel = TryCast(Me.PanelOptions.Controls(strPanelName), Panel)

        If pnl IsNot Nothing Then
            ' Reselecting the node already shown does nothing.
            If Not pnl.Equals(pnlCurrOptions) Then
                If pnlCurrOptions IsNot Nothing Then
                    pnlCurrOptions.Hide()
                End If

                pnl.Show()
                pnlCurrOptions = pnl
                Me.OptionNameLabel.Text = node.Text & ""
            End If
        End If
    End Sub
End Class
End Namespace

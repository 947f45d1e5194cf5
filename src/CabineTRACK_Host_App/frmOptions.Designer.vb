Namespace CabineTRACK_Host_App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim tvw_node_Timer_Setup As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Timer Setup")
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Site Info")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Production Data")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.PanelEmailNotification = New System.Windows.Forms.Panel()
        Me.EnableEmailNotifications = New System.Windows.Forms.CheckBox()
        Me.SmtpServerNameLabel = New System.Windows.Forms.Label()
        Me.SmtpServerNameTextBox = New System.Windows.Forms.TextBox()
        Me.FromAddressLabel = New System.Windows.Forms.Label()
        Me.FromAddressTextBox = New System.Windows.Forms.TextBox()
        Me.ToAddressLabel = New System.Windows.Forms.Label()
        Me.ToAddressTextBox = New System.Windows.Forms.TextBox()
        Me.SubjectLabel = New System.Windows.Forms.Label()
        Me.SubjectTextBox = New System.Windows.Forms.TextBox()
        Me.SendTestEmailButton = New System.Windows.Forms.Button()
        Me.PanelGeneral = New System.Windows.Forms.Panel()
        Me.PanelOptions = New System.Windows.Forms.Panel()
        Me.PanelDatabase = New System.Windows.Forms.Panel()
        Me.SnapshotDstConnStrLabel = New System.Windows.Forms.Label()
        Me.SnapshotDstConnStrTextBox = New System.Windows.Forms.TextBox()
        Me.TestSnapshotDstConnStrButton = New System.Windows.Forms.Button()
        Me.SnapshotSrcConnStrLabel = New System.Windows.Forms.Label()
        Me.SnapshotSrcConnStrTextBox = New System.Windows.Forms.TextBox()
        Me.TestSnapshotSrcConnStrButton = New System.Windows.Forms.Button()
        Me.CabineTrackDbConnStrLabel = New System.Windows.Forms.Label()
        Me.CabineTrackDbConnStrTextBox = New System.Windows.Forms.TextBox()
        Me.TestCabineTrackDbConnStrButton = New System.Windows.Forms.Button()
        Me.RfidExportDbConnStrLabel = New System.Windows.Forms.Label()
        Me.RfidExportDbConnStrTextBox = New System.Windows.Forms.TextBox()
        Me.TestRfidExportDbConnStrButton = New System.Windows.Forms.Button()
        Me.DbNoteLabel = New System.Windows.Forms.Label()
        Me.DbNoteText = New System.Windows.Forms.Label()
        Me.OptionsTreeView = New System.Windows.Forms.TreeView()
        Me.OptionNameLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SeparatorLabel = New System.Windows.Forms.Label()
        Me.PanelSnapshotExport = New System.Windows.Forms.Panel()
        Me.PanelEmailNotification.SuspendLayout()
        Me.PanelOptions.SuspendLayout()
        Me.PanelDatabase.SuspendLayout()
        Me.PanelSnapshotExport.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelEmailNotification
        '
        Me.PanelEmailNotification.Controls.Add(Me.EnableEmailNotifications)
        Me.PanelEmailNotification.Controls.Add(Me.SmtpServerNameLabel)
        Me.PanelEmailNotification.Controls.Add(Me.SmtpServerNameTextBox)
        Me.PanelEmailNotification.Controls.Add(Me.FromAddressLabel)
        Me.PanelEmailNotification.Controls.Add(Me.FromAddressTextBox)
        Me.PanelEmailNotification.Controls.Add(Me.ToAddressLabel)
        Me.PanelEmailNotification.Controls.Add(Me.ToAddressTextBox)
        Me.PanelEmailNotification.Controls.Add(Me.SubjectLabel)
        Me.PanelEmailNotification.Controls.Add(Me.SubjectTextBox)
        Me.PanelEmailNotification.Controls.Add(Me.SendTestEmailButton)
        Me.PanelEmailNotification.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelEmailNotification.Location = New System.Drawing.Point(8, 8)
        Me.PanelEmailNotification.Name = "pnlEmailNotification"
        Me.PanelEmailNotification.Size = New System.Drawing.Size(256, 272)
        Me.PanelEmailNotification.TabIndex = 32
        '
        'EnableEmailNotifications
        '
        Me.EnableEmailNotifications.AutoSize = True
        Me.EnableEmailNotifications.Location = New System.Drawing.Point(32, 8)
        Me.EnableEmailNotifications.Name = "chkEnableEmailNotifications"
        Me.EnableEmailNotifications.Size = New System.Drawing.Size(160, 32)
        Me.EnableEmailNotifications.TabIndex = 15
        Me.EnableEmailNotifications.Text = "Enable Email Notifications"
        Me.EnableEmailNotifications.UseVisualStyleBackColor = True
        '
        'SmtpServerNameLabel
        '
        Me.SmtpServerNameLabel.AutoSize = True
        Me.SmtpServerNameLabel.Location = New System.Drawing.Point(20, 188)
        Me.SmtpServerNameLabel.Name = "lblSMTPServerName"
        Me.SmtpServerNameLabel.Size = New System.Drawing.Size(192, 16)
        Me.SmtpServerNameLabel.TabIndex = 1
        Me.SmtpServerNameLabel.Text = "SMTP Server Address"
        '
        'SmtpServerNameTextBox
        '
        Me.SmtpServerNameTextBox.Location = New System.Drawing.Point(20, 204)
        Me.SmtpServerNameTextBox.Name = "txtSMTPServerName"
        Me.SmtpServerNameTextBox.Size = New System.Drawing.Size(212, 20)
        Me.SmtpServerNameTextBox.TabIndex = 6
        '
        'FromAddressLabel
        '
        Me.FromAddressLabel.AutoSize = True
        Me.FromAddressLabel.Location = New System.Drawing.Point(20, 100)
        Me.FromAddressLabel.Name = "lblFromAddress"
        Me.FromAddressLabel.Size = New System.Drawing.Size(172, 16)
        Me.FromAddressLabel.TabIndex = 9
        Me.FromAddressLabel.Text = "Sender Address"
        '
        'FromAddressTextBox
        '
        Me.FromAddressTextBox.Location = New System.Drawing.Point(20, 116)
        Me.FromAddressTextBox.Name = "txtFromAddress"
        Me.FromAddressTextBox.Size = New System.Drawing.Size(212, 20)
        Me.FromAddressTextBox.TabIndex = 4
        '
        'ToAddressLabel
        '
        Me.ToAddressLabel.AutoSize = True
        Me.ToAddressLabel.Location = New System.Drawing.Point(20, 80)
        Me.ToAddressLabel.Name = "lblToAddress"
        Me.ToAddressLabel.Size = New System.Drawing.Size(192, 16)
        Me.ToAddressLabel.TabIndex = 10
        Me.ToAddressLabel.Text = "Recipient Address"
        '
        'ToAddressTextBox
        '
        Me.ToAddressTextBox.Location = New System.Drawing.Point(20, 76)
        Me.ToAddressTextBox.Name = "txtToAddress"
        Me.ToAddressTextBox.Size = New System.Drawing.Size(212, 20)
        Me.ToAddressTextBox.TabIndex = 3
        '
        'SubjectLabel
        '
        Me.SubjectLabel.AutoSize = True
        Me.SubjectLabel.Location = New System.Drawing.Point(20, 144)
        Me.SubjectLabel.Name = "lblSubject"
        Me.SubjectLabel.Size = New System.Drawing.Size(64, 16)
        Me.SubjectLabel.TabIndex = 10
        Me.SubjectLabel.Text = "Subject"
        '
        'SubjectTextBox
        '
        Me.SubjectTextBox.Location = New System.Drawing.Point(20, 160)
        Me.SubjectTextBox.Name = "txtSubject"
        Me.SubjectTextBox.Size = New System.Drawing.Size(212, 20)
        Me.SubjectTextBox.TabIndex = 5
        '
        'SendTestEmailButton
        '
        Me.SendTestEmailButton.Location = New System.Drawing.Point(88, 48)
        Me.SendTestEmailButton.Name = "btnSendTestEmail"
        Me.SendTestEmailButton.Size = New System.Drawing.Size(72, 24)
        Me.SendTestEmailButton.TabIndex = 19
        Me.SendTestEmailButton.Text = "Send"
        Me.SendTestEmailButton.UseVisualStyleBackColor = True
        '
        'PanelGeneral
        '
        Me.PanelGeneral.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelGeneral.Location = New System.Drawing.Point(244, 0)
        Me.PanelGeneral.Name = "pnlGeneral"
        Me.PanelGeneral.Size = New System.Drawing.Size(576, 370)
        Me.PanelGeneral.TabIndex = 24
        '
        'PanelOptions
        '
        Me.PanelOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelOptions.Controls.Add(Me.PanelDatabase)
        Me.PanelOptions.Controls.Add(Me.PanelGeneral)
        Me.PanelOptions.Controls.Add(Me.PanelEmailNotification)
        Me.PanelOptions.Controls.Add(Me.PanelSnapshotExport)
        Me.PanelOptions.Location = New System.Drawing.Point(240, 36)
        Me.PanelOptions.Name = "pnlOptions"
        Me.PanelOptions.Size = New System.Drawing.Size(436, 340)
        Me.PanelOptions.TabIndex = 23
        '
        'PanelDatabase
        '
        Me.PanelDatabase.Controls.Add(Me.CabineTrackDbConnStrLabel)
        Me.PanelDatabase.Controls.Add(Me.CabineTrackDbConnStrTextBox)
        Me.PanelDatabase.Controls.Add(Me.TestCabineTrackDbConnStrButton)
        Me.PanelDatabase.Controls.Add(Me.DbNoteLabel)
        Me.PanelDatabase.Controls.Add(Me.DbNoteText)
        Me.PanelDatabase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelDatabase.Location = New System.Drawing.Point(412, 4)
        Me.PanelDatabase.Name = "pnlDatabase"
        Me.PanelDatabase.Size = New System.Drawing.Size(54, 62)
        Me.PanelDatabase.TabIndex = 70
        '
        'SnapshotDstConnStrLabel
        '
        Me.SnapshotDstConnStrLabel.AutoSize = True
        Me.SnapshotDstConnStrLabel.Location = New System.Drawing.Point(36, 128)
        Me.SnapshotDstConnStrLabel.Name = "Label2"
        Me.SnapshotDstConnStrLabel.Size = New System.Drawing.Size(100, 16)
        Me.SnapshotDstConnStrLabel.TabIndex = 82
        Me.SnapshotDstConnStrLabel.Text = "Connection String"
        '
        'SnapshotDstConnStrTextBox
        '
        Me.SnapshotDstConnStrTextBox.Location = New System.Drawing.Point(36, 144)
        Me.SnapshotDstConnStrTextBox.Name = "txtSnapshotDstConnStr"
        Me.SnapshotDstConnStrTextBox.Size = New System.Drawing.Size(372, 40)
        Me.SnapshotDstConnStrTextBox.TabIndex = 81
        '
        'TestSnapshotDstConnStrButton
        '
        Me.TestSnapshotDstConnStrButton.Location = New System.Drawing.Point(324, 188)
        Me.TestSnapshotDstConnStrButton.Name = "btnTestSnapshotDstConnStr"
        Me.TestSnapshotDstConnStrButton.Size = New System.Drawing.Size(72, 24)
        Me.TestSnapshotDstConnStrButton.TabIndex = 80
        Me.TestSnapshotDstConnStrButton.Text = "Test"
        Me.TestSnapshotDstConnStrButton.UseVisualStyleBackColor = True
        '
        'SnapshotSrcConnStrLabel
        '
        Me.SnapshotSrcConnStrLabel.AutoSize = True
        Me.SnapshotSrcConnStrLabel.Location = New System.Drawing.Point(36, 32)
        Me.SnapshotSrcConnStrLabel.Name = "Label1"
        Me.SnapshotSrcConnStrLabel.Size = New System.Drawing.Size(146, 16)
        Me.SnapshotSrcConnStrLabel.TabIndex = 79
        Me.SnapshotSrcConnStrLabel.Text = "Connection String"
        '
        'SnapshotSrcConnStrTextBox
        '
        Me.SnapshotSrcConnStrTextBox.Location = New System.Drawing.Point(36, 47)
        Me.SnapshotSrcConnStrTextBox.Name = "txtSnapshotSrcConnStr"
        Me.SnapshotSrcConnStrTextBox.Size = New System.Drawing.Size(352, 40)
        Me.SnapshotSrcConnStrTextBox.TabIndex = 78
        '
        'TestSnapshotSrcConnStrButton
        '
        Me.TestSnapshotSrcConnStrButton.Location = New System.Drawing.Point(316, 92)
        Me.TestSnapshotSrcConnStrButton.Name = "btnTestSnapshotSrcConnStr"
        Me.TestSnapshotSrcConnStrButton.Size = New System.Drawing.Size(72, 24)
        Me.TestSnapshotSrcConnStrButton.TabIndex = 77
        Me.TestSnapshotSrcConnStrButton.Text = "Test"
        Me.TestSnapshotSrcConnStrButton.UseVisualStyleBackColor = True
        '
        'CabineTrackDbConnStrLabel
        '
        Me.CabineTrackDbConnStrLabel.AutoSize = True
        Me.CabineTrackDbConnStrLabel.Location = New System.Drawing.Point(28, 36)
        Me.CabineTrackDbConnStrLabel.Name = "lblCabineTRACKDbConnStr"
        Me.CabineTrackDbConnStrLabel.Size = New System.Drawing.Size(200, 16)
        Me.CabineTrackDbConnStrLabel.TabIndex = 71
        Me.CabineTrackDbConnStrLabel.Text = "Connection String"
        '
        'CabineTrackDbConnStrTextBox
        '
        Me.CabineTrackDbConnStrTextBox.Location = New System.Drawing.Point(28, 52)
        Me.CabineTrackDbConnStrTextBox.Name = "txtCabineTRACKDbConnStr"
        Me.CabineTrackDbConnStrTextBox.Size = New System.Drawing.Size(372, 40)
        Me.CabineTrackDbConnStrTextBox.TabIndex = 72
        '
        'TestCabineTrackDbConnStrButton
        '
        Me.TestCabineTrackDbConnStrButton.Location = New System.Drawing.Point(316, 96)
        Me.TestCabineTrackDbConnStrButton.Name = "btnTestCabineTRACKDbConnStr"
        Me.TestCabineTrackDbConnStrButton.Size = New System.Drawing.Size(72, 24)
        Me.TestCabineTrackDbConnStrButton.TabIndex = 73
        Me.TestCabineTrackDbConnStrButton.Text = "Test"
        Me.TestCabineTrackDbConnStrButton.UseVisualStyleBackColor = True
        '
        'RfidExportDbConnStrLabel
        '
        Me.RfidExportDbConnStrLabel.AutoSize = True
        Me.RfidExportDbConnStrLabel.Location = New System.Drawing.Point(32, 224)
        Me.RfidExportDbConnStrLabel.Name = "lblRFIDExportDbConnStr"
        Me.RfidExportDbConnStrLabel.Size = New System.Drawing.Size(200, 16)
        Me.RfidExportDbConnStrLabel.TabIndex = 76
        Me.RfidExportDbConnStrLabel.Text = "Connection String"
        '
        'RfidExportDbConnStrTextBox
        '
        Me.RfidExportDbConnStrTextBox.Location = New System.Drawing.Point(32, 240)
        Me.RfidExportDbConnStrTextBox.Name = "txtRFIDExportDbConnStr"
        Me.RfidExportDbConnStrTextBox.Size = New System.Drawing.Size(372, 40)
        Me.RfidExportDbConnStrTextBox.TabIndex = 77
        '
        'TestRfidExportDbConnStrButton
        '
        Me.TestRfidExportDbConnStrButton.Location = New System.Drawing.Point(320, 284)
        Me.TestRfidExportDbConnStrButton.Name = "btnTestRFIDExportDbConnStr"
        Me.TestRfidExportDbConnStrButton.Size = New System.Drawing.Size(72, 24)
        Me.TestRfidExportDbConnStrButton.TabIndex = 78
        Me.TestRfidExportDbConnStrButton.Text = "Test"
        Me.TestRfidExportDbConnStrButton.UseVisualStyleBackColor = True
        '
        'DbNoteLabel
        '
        Me.DbNoteLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DbNoteLabel.AutoSize = True
        Me.DbNoteLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DbNoteLabel.ForeColor = System.Drawing.Color.Red
        Me.DbNoteLabel.Location = New System.Drawing.Point(28, 128)
        Me.DbNoteLabel.Name = "lblDbNoteLabel"
        Me.DbNoteLabel.Size = New System.Drawing.Size(44, 24)
        Me.DbNoteLabel.TabIndex = 74
        Me.DbNoteLabel.Text = "Note:"
        '
        'DbNoteText
        '
        Me.DbNoteText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DbNoteText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DbNoteText.Location = New System.Drawing.Point(76, 128)
        Me.DbNoteText.Name = "lblDbNoteText"
        Me.DbNoteText.Size = New System.Drawing.Size(316, 76)
        Me.DbNoteText.TabIndex = 75
        Me.DbNoteText.Text = ""
        '
        'OptionsTreeView
        '
        Me.OptionsTreeView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OptionsTreeView.Location = New System.Drawing.Point(9, 6)
        Me.OptionsTreeView.Name = "tvwOptions"
        tvw_node_Timer_Setup.Name = "tvwpnlGeneral"
        tvw_node_Timer_Setup.Text = "Timer Setup"
        TreeNode1.Name = "tvwpnlDatabase"
        TreeNode1.Text = "Site Info"
        TreeNode2.Name = "tvwpnlSnapShotExportDB"
        TreeNode2.Text = "Production Data"
        Me.OptionsTreeView.Nodes.AddRange(New System.Windows.Forms.TreeNode() {tvw_node_Timer_Setup, TreeNode1, TreeNode2})
        Me.OptionsTreeView.Size = New System.Drawing.Size(220, 340)
        Me.OptionsTreeView.TabIndex = 2
        '
        'OptionNameLabel
        '
        Me.OptionNameLabel.BackColor = System.Drawing.SystemColors.ControlDark
        Me.OptionNameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionNameLabel.Location = New System.Drawing.Point(255, 8)
        Me.OptionNameLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.OptionNameLabel.Name = "lblOptionName"
        Me.OptionNameLabel.Size = New System.Drawing.Size(256, 24)
        Me.OptionNameLabel.TabIndex = 0
        Me.OptionNameLabel.Text = ""
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(508, 384)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(594, 384)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'SeparatorLabel
        '
        Me.SeparatorLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SeparatorLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SeparatorLabel.Location = New System.Drawing.Point(8, 396)
        Me.SeparatorLabel.Name = "lblSeparator"
        Me.SeparatorLabel.Size = New System.Drawing.Size(576, 2)
        Me.SeparatorLabel.TabIndex = 11
        '
        'PanelSnapshotExport
        '
        Me.PanelSnapshotExport.Controls.Add(Me.SnapshotDstConnStrLabel)
        Me.PanelSnapshotExport.Controls.Add(Me.TestSnapshotDstConnStrButton)
        Me.PanelSnapshotExport.Controls.Add(Me.SnapshotDstConnStrTextBox)
        Me.PanelSnapshotExport.Controls.Add(Me.TestRfidExportDbConnStrButton)
        Me.PanelSnapshotExport.Controls.Add(Me.RfidExportDbConnStrTextBox)
        Me.PanelSnapshotExport.Controls.Add(Me.SnapshotSrcConnStrLabel)
        Me.PanelSnapshotExport.Controls.Add(Me.RfidExportDbConnStrLabel)
        Me.PanelSnapshotExport.Controls.Add(Me.SnapshotSrcConnStrTextBox)
        Me.PanelSnapshotExport.Controls.Add(Me.TestSnapshotSrcConnStrButton)
        Me.PanelSnapshotExport.Location = New System.Drawing.Point(16, 16)
        Me.PanelSnapshotExport.Name = "pnlSnapShotExportDB"
        Me.PanelSnapshotExport.Size = New System.Drawing.Size(390, 334)
        Me.PanelSnapshotExport.TabIndex = 83
        Me.PanelSnapshotExport.Visible = False
        '
        'frmOptions
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(684, 414)
        Me.ControlBox = False
        Me.Controls.Add(Me.OptionsTreeView)
        Me.Controls.Add(Me.OptionNameLabel)
        Me.Controls.Add(Me.PanelOptions)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Options"
        Me.PanelEmailNotification.ResumeLayout(False)
        Me.PanelEmailNotification.PerformLayout()
        Me.PanelOptions.ResumeLayout(False)
        Me.PanelDatabase.ResumeLayout(False)
        Me.PanelDatabase.PerformLayout()
        Me.PanelSnapshotExport.ResumeLayout(False)
        Me.PanelSnapshotExport.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelGeneral As System.Windows.Forms.Panel
    Friend WithEvents PanelEmailNotification As System.Windows.Forms.Panel
    Friend WithEvents EnableEmailNotifications As System.Windows.Forms.CheckBox
    Friend WithEvents PanelOptions As System.Windows.Forms.Panel
    Friend WithEvents OptionsTreeView As System.Windows.Forms.TreeView
    Friend WithEvents OptionNameLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SendTestEmailButton As System.Windows.Forms.Button
    Friend WithEvents FromAddressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ToAddressLabel As System.Windows.Forms.Label
    Friend WithEvents FromAddressLabel As System.Windows.Forms.Label
    Friend WithEvents SubjectTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SmtpServerNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ToAddressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SmtpServerNameLabel As System.Windows.Forms.Label
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents PanelDatabase As System.Windows.Forms.Panel
    Friend WithEvents SubjectLabel As System.Windows.Forms.Label
    Friend WithEvents CabineTrackDbConnStrLabel As System.Windows.Forms.Label
    Friend WithEvents CabineTrackDbConnStrTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TestCabineTrackDbConnStrButton As System.Windows.Forms.Button
    Friend WithEvents DbNoteLabel As System.Windows.Forms.Label
    Friend WithEvents DbNoteText As System.Windows.Forms.Label
    Friend WithEvents RfidExportDbConnStrLabel As System.Windows.Forms.Label
    Friend WithEvents RfidExportDbConnStrTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TestRfidExportDbConnStrButton As System.Windows.Forms.Button
    Friend WithEvents SnapshotDstConnStrLabel As System.Windows.Forms.Label
    Friend WithEvents SnapshotDstConnStrTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TestSnapshotDstConnStrButton As System.Windows.Forms.Button
    Friend WithEvents SnapshotSrcConnStrLabel As System.Windows.Forms.Label
    Friend WithEvents SnapshotSrcConnStrTextBox As System.Windows.Forms.TextBox
    Friend WithEvents TestSnapshotSrcConnStrButton As System.Windows.Forms.Button
    Friend WithEvents PanelSnapshotExport As System.Windows.Forms.Panel
End Class
End Namespace

Namespace CabineTRACK_Host_App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditStation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditStation))
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.NameTextBox = New System.Windows.Forms.TextBox()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.DescriptionTextBox = New System.Windows.Forms.TextBox()
        Me.IPAddressLabel = New System.Windows.Forms.Label()
        Me.IPAddressTextBox = New System.Windows.Forms.TextBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SeparatorLabel = New System.Windows.Forms.Label()
        Me.AliasLabel = New System.Windows.Forms.Label()
        Me.AliasNameTextBox = New System.Windows.Forms.TextBox()
        Me.EnableAliasCheckBox = New System.Windows.Forms.CheckBox()
        Me.AliasPanel = New System.Windows.Forms.Panel()
        Me.AliasPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'NameLabel
        '
        Me.NameLabel.AutoSize = True
        Me.NameLabel.Location = New System.Drawing.Point(12, 15)
        Me.NameLabel.Name = "lblName"
        Me.NameLabel.Size = New System.Drawing.Size(124, 13)
        Me.NameLabel.TabIndex = 0
        Me.NameLabel.Text = "Station Name: "
        '
        'NameTextBox
        '
        Me.NameTextBox.Location = New System.Drawing.Point(142, 12)
        Me.NameTextBox.MaxLength = 50
        Me.NameTextBox.Name = "txtName"
        Me.NameTextBox.Size = New System.Drawing.Size(168, 20)
        Me.NameTextBox.TabIndex = 1
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(12, 41)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(60, 13)
        Me.DescriptionLabel.TabIndex = 2
        Me.DescriptionLabel.Text = "Platform: "
        '
        'DescriptionTextBox
        '
        Me.DescriptionTextBox.Location = New System.Drawing.Point(142, 38)
        Me.DescriptionTextBox.MaxLength = 100
        Me.DescriptionTextBox.Name = "txtDescription"
        Me.DescriptionTextBox.Size = New System.Drawing.Size(168, 20)
        Me.DescriptionTextBox.TabIndex = 3
        '
        'IPAddressLabel
        '
        Me.IPAddressLabel.AutoSize = True
        Me.IPAddressLabel.Location = New System.Drawing.Point(12, 91)
        Me.IPAddressLabel.Name = "lblIPAddress"
        Me.IPAddressLabel.Size = New System.Drawing.Size(125, 13)
        Me.IPAddressLabel.TabIndex = 4
        Me.IPAddressLabel.Text = "Station IP Address (a.b.c): "
        '
        'IPAddressTextBox
        '
        Me.IPAddressTextBox.Location = New System.Drawing.Point(142, 88)
        Me.IPAddressTextBox.MaxLength = 15
        Me.IPAddressTextBox.Name = "txtIPAddress"
        Me.IPAddressTextBox.Size = New System.Drawing.Size(168, 20)
        Me.IPAddressTextBox.TabIndex = 5
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OkButton.Location = New System.Drawing.Point(62, 190)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 6
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(165, 190)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 7
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'SeparatorLabel
        '
        Me.SeparatorLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SeparatorLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SeparatorLabel.Location = New System.Drawing.Point(9, 64)
        Me.SeparatorLabel.Name = "lblSeparator"
        Me.SeparatorLabel.Size = New System.Drawing.Size(303, 2)
        Me.SeparatorLabel.TabIndex = 8
        '
        'AliasLabel
        '
        Me.AliasLabel.AutoSize = True
        Me.AliasLabel.Location = New System.Drawing.Point(9, 12)
        Me.AliasLabel.Name = "Label1"
        Me.AliasLabel.Size = New System.Drawing.Size(52, 13)
        Me.AliasLabel.TabIndex = 9
        Me.AliasLabel.Text = "Alias: "
        '
        'AliasNameTextBox
        '
        Me.AliasNameTextBox.Location = New System.Drawing.Point(91, 9)
        Me.AliasNameTextBox.MaxLength = 50
        Me.AliasNameTextBox.Name = "txtStationAliasName"
        Me.AliasNameTextBox.Size = New System.Drawing.Size(209, 20)
        Me.AliasNameTextBox.TabIndex = 10
        '
        'EnableAliasCheckBox
        '
        Me.EnableAliasCheckBox.AutoSize = True
        Me.EnableAliasCheckBox.Location = New System.Drawing.Point(100, 117)
        Me.EnableAliasCheckBox.Name = "cbEnableStationAlias"
        Me.EnableAliasCheckBox.Size = New System.Drawing.Size(67, 17)
        Me.EnableAliasCheckBox.TabIndex = 11
        Me.EnableAliasCheckBox.Text = "Station Alias"
        Me.EnableAliasCheckBox.UseVisualStyleBackColor = True
        '
        'AliasPanel
        '
        Me.AliasPanel.Controls.Add(Me.AliasNameTextBox)
        Me.AliasPanel.Controls.Add(Me.AliasLabel)
        Me.AliasPanel.Location = New System.Drawing.Point(3, 140)
        Me.AliasPanel.Name = "pnlAliasName"
        Me.AliasPanel.Size = New System.Drawing.Size(303, 40)
        Me.AliasPanel.TabIndex = 12
        '
        'frmEditStation
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(315, 225)
        Me.ControlBox = False
        Me.Controls.Add(Me.AliasPanel)
        Me.Controls.Add(Me.EnableAliasCheckBox)
        Me.Controls.Add(Me.NameLabel)
        Me.Controls.Add(Me.NameTextBox)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.DescriptionTextBox)
        Me.Controls.Add(Me.IPAddressLabel)
        Me.Controls.Add(Me.IPAddressTextBox)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmEditStation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add Station"
        Me.AliasPanel.ResumeLayout(False)
        Me.AliasPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents NameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IPAddressLabel As System.Windows.Forms.Label
    Friend WithEvents IPAddressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents AliasLabel As System.Windows.Forms.Label
    Friend WithEvents AliasNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EnableAliasCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AliasPanel As System.Windows.Forms.Panel
End Class
End Namespace

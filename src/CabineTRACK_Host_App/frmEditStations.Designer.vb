Namespace CabineTRACK_Host_App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditStations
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditStations))
        Me.BtnEdit = New System.Windows.Forms.Button()
        Me.BtnNew = New System.Windows.Forms.Button()
        Me.BtnDelete = New System.Windows.Forms.Button()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.LblHorizSplit = New System.Windows.Forms.Label()
        Me.BtnMoveDown = New System.Windows.Forms.Button()
        Me.MnuStationGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CmiEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.CmiNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.CmiDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CmiEnabled = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.CmiMoveUp = New System.Windows.Forms.ToolStripMenuItem()
        Me.CmiMoveDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.LblDBError = New System.Windows.Forms.Label()
        Me.LvwStations = New System.Windows.Forms.ListView()
        Me.ColName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColIPAddress = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.BtnMoveUp = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MnuStationGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnEdit
        '
        Me.BtnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnEdit.Location = New System.Drawing.Point(292, 168)
        Me.BtnEdit.Name = "btnEdit"
        Me.BtnEdit.Size = New System.Drawing.Size(60, 23)
        Me.BtnEdit.TabIndex = 2
        Me.BtnEdit.Text = "Edit..."
        Me.BtnEdit.UseVisualStyleBackColor = True
        '
        'BtnNew
        '
        Me.BtnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnNew.Location = New System.Drawing.Point(292, 129)
        Me.BtnNew.Name = "btnNew"
        Me.BtnNew.Size = New System.Drawing.Size(60, 23)
        Me.BtnNew.TabIndex = 1
        Me.BtnNew.Text = "New..."
        Me.BtnNew.UseVisualStyleBackColor = True
        '
        'BtnDelete
        '
        Me.BtnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnDelete.Location = New System.Drawing.Point(292, 276)
        Me.BtnDelete.Name = "btnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(60, 23)
        Me.BtnDelete.TabIndex = 8
        Me.BtnDelete.Text = "Delete"
        Me.BtnDelete.UseVisualStyleBackColor = True
        '
        'BtnClose
        '
        Me.BtnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnClose.Location = New System.Drawing.Point(277, 333)
        Me.BtnClose.Name = "btnClose"
        Me.BtnClose.Size = New System.Drawing.Size(75, 23)
        Me.BtnClose.TabIndex = 11
        Me.BtnClose.Text = "Close"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'LblHorizSplit
        '
        Me.LblHorizSplit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblHorizSplit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblHorizSplit.Location = New System.Drawing.Point(0, 320)
        Me.LblHorizSplit.Name = "lblHorizSplit"
        Me.LblHorizSplit.Size = New System.Drawing.Size(488, 2)
        Me.LblHorizSplit.TabIndex = 17
        '
        'BtnMoveDown
        '
        Me.BtnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnMoveDown.Location = New System.Drawing.Point(292, 240)
        Me.BtnMoveDown.Name = "btnMoveDown"
        Me.BtnMoveDown.Size = New System.Drawing.Size(60, 23)
        Me.BtnMoveDown.TabIndex = 6
        Me.BtnMoveDown.Text = "Move Dn"
        Me.BtnMoveDown.UseVisualStyleBackColor = True
        '
        'MnuStationGrid
        '
        Me.MnuStationGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CmiEdit, Me.CmiNew, Me.CmiDelete, Me.ToolStripSeparator1, Me.CmiEnabled, Me.ToolStripSeparator2, Me.CmiMoveUp, Me.CmiMoveDown})
        Me.MnuStationGrid.Name = "mnuStationGrid"
        Me.MnuStationGrid.ShowCheckMargin = True
        Me.MnuStationGrid.ShowImageMargin = False
        Me.MnuStationGrid.Size = New System.Drawing.Size(153, 170)
        '
        'CmiEdit
        '
        Me.CmiEdit.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmiEdit.Name = "cmiEdit"
        Me.CmiEdit.Size = New System.Drawing.Size(152, 22)
        Me.CmiEdit.Text = "Edit..."
        '
        'CmiNew
        '
        Me.CmiNew.Name = "cmiNew"
        Me.CmiNew.Size = New System.Drawing.Size(152, 22)
        Me.CmiNew.Text = "New..."
        '
        'CmiDelete
        '
        Me.CmiDelete.Name = "cmiDelete"
        Me.CmiDelete.Size = New System.Drawing.Size(152, 22)
        Me.CmiDelete.Text = "Delete"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(149, 6)
        Me.ToolStripSeparator1.Visible = False
        '
        'CmiEnabled
        '
        Me.CmiEnabled.Checked = True
        Me.CmiEnabled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CmiEnabled.Name = "cmiEnabled"
        Me.CmiEnabled.Size = New System.Drawing.Size(152, 22)
        Me.CmiEnabled.Text = "Enabled"
        Me.CmiEnabled.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(149, 6)
        '
        'CmiMoveUp
        '
        Me.CmiMoveUp.Name = "cmiMoveUp"
        Me.CmiMoveUp.Size = New System.Drawing.Size(152, 22)
        Me.CmiMoveUp.Text = "Move Up"
        '
        'CmiMoveDown
        '
        Me.CmiMoveDown.Name = "cmiMoveDown"
        Me.CmiMoveDown.Size = New System.Drawing.Size(152, 22)
        Me.CmiMoveDown.Text = "Move Dn"
        '
        'LblDBError
        '
        Me.LblDBError.BackColor = System.Drawing.SystemColors.Info
        Me.LblDBError.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblDBError.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDBError.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LblDBError.Location = New System.Drawing.Point(12, 8)
        Me.LblDBError.Name = "lblDBError"
        Me.LblDBError.Size = New System.Drawing.Size(273, 48)
        Me.LblDBError.TabIndex = 14
        Me.LblDBError.Text = "text to show when the station db cannot be accessed"
        Me.LblDBError.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblDBError.Visible = False
        '
        'LvwStations
        '
        Me.LvwStations.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LvwStations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColName, Me.ColDescription, Me.ColIPAddress})
        Me.LvwStations.ContextMenuStrip = Me.MnuStationGrid
        Me.LvwStations.FullRowSelect = True
        Me.LvwStations.GridLines = True
        Me.LvwStations.HideSelection = False
        Me.LvwStations.Location = New System.Drawing.Point(12, 60)
        Me.LvwStations.MultiSelect = False
        Me.LvwStations.Name = "lvwStations"
        Me.LvwStations.ShowItemToolTips = True
        Me.LvwStations.Size = New System.Drawing.Size(264, 251)
        Me.LvwStations.TabIndex = 0
        Me.LvwStations.UseCompatibleStateImageBehavior = False
        Me.LvwStations.View = System.Windows.Forms.View.Details
        '
        'ColName
        '
        Me.ColName.Text = "Name"
        Me.ColName.Width = 80
        '
        'ColDescription
        '
        Me.ColDescription.Text = "Description"
        Me.ColDescription.Width = 100
        '
        'ColIPAddress
        '
        Me.ColIPAddress.Text = "IP Address"
        Me.ColIPAddress.Width = 80
        '
        'BtnMoveUp
        '
        Me.BtnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnMoveUp.Location = New System.Drawing.Point(292, 204)
        Me.BtnMoveUp.Name = "btnMoveUp"
        Me.BtnMoveUp.Size = New System.Drawing.Size(60, 23)
        Me.BtnMoveUp.TabIndex = 4
        Me.BtnMoveUp.Text = "Move Up"
        Me.BtnMoveUp.UseVisualStyleBackColor = True
        '
        'frmEditStations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnClose
        Me.ClientSize = New System.Drawing.Size(488, 363)
        Me.ControlBox = False
        Me.Controls.Add(Me.LblDBError)
        Me.Controls.Add(Me.LvwStations)
        Me.Controls.Add(Me.BtnEdit)
        Me.Controls.Add(Me.BtnNew)
        Me.Controls.Add(Me.BtnDelete)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.LblHorizSplit)
        Me.Controls.Add(Me.BtnMoveUp)
        Me.Controls.Add(Me.BtnMoveDown)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(504, 800)
        Me.MinimumSize = New System.Drawing.Size(504, 401)
        Me.Name = "frmEditStations"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Stations"
        Me.MnuStationGrid.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtnEdit As System.Windows.Forms.Button
    Friend WithEvents BtnNew As System.Windows.Forms.Button
    Friend WithEvents BtnDelete As System.Windows.Forms.Button
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents LblHorizSplit As System.Windows.Forms.Label
    Friend WithEvents BtnMoveDown As System.Windows.Forms.Button
    Friend WithEvents MnuStationGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CmiEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CmiDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CmiNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CmiEnabled As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CmiMoveUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CmiMoveDown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblDBError As System.Windows.Forms.Label
    Friend WithEvents LvwStations As System.Windows.Forms.ListView
    Friend WithEvents ColName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColIPAddress As System.Windows.Forms.ColumnHeader
    Friend WithEvents BtnMoveUp As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
End Namespace

Imports CabineTRACK_Host_App.StationConfig
Imports RenleTro
Imports RenleTro.CabineTRACK
Imports RenleTro.CabineTRACK.Lordezo
Imports RenleTro.NAAP.Messaging

Namespace CabineTRACK_Host_App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
  Inherits System.Windows.Forms.Form

  'Required by the Windows Form Designer
  Private _components As System.ComponentModel.IContainer

  'Menu Bar controls
  Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents IndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SearchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents CustomizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents MenuBar As System.Windows.Forms.MenuStrip
  Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents PrintPreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents UndoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents RedoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents CutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  'Error Status bar controls
  Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
  Friend WithEvents ReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents Report1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents Report2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents EnableStationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents OptionsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
  ''' <summary>
  ''' InitializeComponent builds the menu bar from these mnu fields only: File holds Exit, Tools
  ''' holds Edit Stations, Options and Refresh in that order, and Help holds Contents. Exit closes
  ''' the form through an inline lambda, so there is no named handler for it to search for.
  ''' </summary>
  Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
  ''' <summary>
  ''' Its Click is wired by AddHandler inside InitializeComponent to HandleEditStationsClick, not by
  ''' a Handles clause, so renaming that handler means changing the AddHandler line. Adding a
  ''' Handles clause as well would subscribe it twice and run it twice per click.
  ''' </summary>
  Friend WithEvents mnuToolsEditStations As System.Windows.Forms.ToolStripMenuItem
  ''' <summary>
  ''' Clicks go to HandleOptionsClick, connected the same way through AddHandler in
  ''' InitializeComponent.
  ''' </summary>
  Friend WithEvents mnuToolsOptions As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
  ''' <summary>
  ''' The only item added under Help on the menu bar; its clicks go to HandleHelpClick.
  ''' </summary>
  Friend WithEvents mnuHelpContents As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuHelpIndex As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuHelpSearch As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuHelpSeparator1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsslDatabaseStatus As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents tsslDatabaseStatus2 As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents lvwStationStatus As System.Windows.Forms.ListView
  ''' <summary>
  ''' Columns are added in the order Station, Description, IP Address, Enabled, Available, Running,
  ''' Reader, which fixes sub-item indexes 0 to 6. For example colStationState is index 3 and shows
  ''' the header Enabled, while colStationStatus is index 5 and shows Running. Code that fills rows
  ''' must follow that order, not the order of these declarations.
  ''' </summary>
  Friend WithEvents colStationDescription As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationName As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationIPAddress As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationState As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationStatus As System.Windows.Forms.ColumnHeader
  ''' <summary>
  ''' With this 120 pixel column the widths sum to 120 + 180 + 100 + 3 × 90 + 120 = 790, which is
  ''' just under the 820 pixel client width the form starts with.
  ''' </summary>
  Friend WithEvents colStationReaderStatus As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationIPStatus As System.Windows.Forms.ColumnHeader
  Friend WithEvents pnlStationStatus As System.Windows.Forms.Panel
  ''' <summary>
  ''' Sits at (8, 6) in the 32 pixel panel docked to the bottom of the form. Toggling it calls
  ''' HandleKeepOnTopChanged.
  ''' </summary>
  Friend WithEvents chkKeepWindowOnTop As System.Windows.Forms.CheckBox
  ''' <summary>
  ''' Placed at x = 180 beside the other check box in the same bottom panel. Its CheckedChanged
  ''' event goes to HandleMinimizeToTrayChanged.
  ''' </summary>
  Friend WithEvents chkMinimizeToSysTray As System.Windows.Forms.CheckBox
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

#Region " Member variables "
  ''' <summary>
  ''' Field initializers run before the constructor body, so this is read once per form, before
  ''' InitializeComponent. Any nonzero value turns tray minimizing on; only zero leaves it off.
  ''' </summary>
  Private _minimizeToTrayEnabled As Boolean = App.EmbeddedResourceReader.ReadInt32(3908) <> 0

  ''' <summary>
  ''' None of these service fields has an initializer, and the constructor only calls
  ''' InitializeComponent. Each one is therefore Nothing after construction until other code assigns
  ''' it, so any code that reads one earlier must allow for Nothing.
  ''' </summary>
  Private _minToSysTrayManager As MinToSysTrayMgr

  Private _database As DBManager

  ''' <summary>
  ''' Stays Nothing until assigned, so code that reads it before then must allow for a missing list.
  ''' </summary>
  Private _stationConfigs As List(Of StationConfig)

  Private _stationWatcher As SystemManager

  Private _snapshotManager As DataSnapshotManager

  Private _eventLogger As DBEventLogger
#End Region

#Region " Events "
  ''' <summary>
  ''' InitializeComponent must run first, since every WithEvents control field stays Nothing until
  ''' it creates them.
  ''' </summary>
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub
#End Region

  'The layout: menu, station list, the two check boxes and the status bar.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me._components = New System.ComponentModel.Container()
    Me.MenuBar = New System.Windows.Forms.MenuStrip()
    Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem("&File")
    Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem("E&xit")
    Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem("&Tools")
    Me.mnuToolsEditStations = New System.Windows.Forms.ToolStripMenuItem("&Edit Stations...")
    Me.mnuToolsOptions = New System.Windows.Forms.ToolStripMenuItem("&Options...")
    Me.RefreshMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Refresh")
    Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem("&Help")
    Me.mnuHelpContents = New System.Windows.Forms.ToolStripMenuItem("&Contents")
    Me.StationList = New System.Windows.Forms.ListView()
    Me.colStationName = New System.Windows.Forms.ColumnHeader() With {.Text = "Station", .Width = 120}
    Me.colStationDescription = New System.Windows.Forms.ColumnHeader() With {.Text = "Description", .Width = 180}
    Me.colStationIPAddress = New System.Windows.Forms.ColumnHeader() With {.Text = "IP Address", .Width = 100}
    Me.colStationState = New System.Windows.Forms.ColumnHeader() With {.Text = "Enabled", .Width = 90}
    Me.colStationIPStatus = New System.Windows.Forms.ColumnHeader() With {.Text = "Available", .Width = 90}
    Me.colStationStatus = New System.Windows.Forms.ColumnHeader() With {.Text = "Running", .Width = 90}
    Me.colStationReaderStatus = New System.Windows.Forms.ColumnHeader() With {.Text = "Reader", .Width = 120}
    Me.ContentPanel = New System.Windows.Forms.Panel()
    Me.chkKeepWindowOnTop = New System.Windows.Forms.CheckBox()
    Me.chkMinimizeToSysTray = New System.Windows.Forms.CheckBox()
    Me.StatusBar = New System.Windows.Forms.StatusStrip()
    Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
    Me.MenuBar.SuspendLayout()
    Me.ContentPanel.SuspendLayout()
    Me.StatusBar.SuspendLayout()
    Me.SuspendLayout()

    Me.mnuFile.DropDownItems.Add(Me.mnuFileExit)
    Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsEditStations, Me.mnuToolsOptions, Me.RefreshMenuItem})
    Me.mnuHelp.DropDownItems.Add(Me.mnuHelpContents)
    Me.MenuBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuTools, Me.mnuHelp})
    Me.MenuBar.Name = "MenuBar"
    AddHandler Me.mnuFileExit.Click, Sub(sender, e) Me.Close()
    AddHandler Me.mnuToolsEditStations.Click, AddressOf Me.HandleEditStationsClick
    AddHandler Me.mnuToolsOptions.Click, AddressOf Me.HandleOptionsClick
    AddHandler Me.RefreshMenuItem.Click, AddressOf Me.HandleRefreshClick
    AddHandler Me.mnuHelpContents.Click, AddressOf Me.HandleHelpClick

    Me.StationList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colStationName, Me.colStationDescription, Me.colStationIPAddress, Me.colStationState, Me.colStationIPStatus, Me.colStationStatus, Me.colStationReaderStatus})
    Me.StationList.Dock = System.Windows.Forms.DockStyle.Fill
    Me.StationList.FullRowSelect = True
    Me.StationList.HideSelection = False
    Me.StationList.ShowItemToolTips = True
    Me.StationList.View = System.Windows.Forms.View.Details
    Me.StationList.Name = "StationList"

    Me.chkKeepWindowOnTop.Text = "Keep window on top"
    Me.chkKeepWindowOnTop.AutoSize = True
    Me.chkKeepWindowOnTop.Location = New System.Drawing.Point(8, 6)
    Me.chkKeepWindowOnTop.Name = "chkKeepWindowOnTop"
    AddHandler Me.chkKeepWindowOnTop.CheckedChanged, AddressOf Me.HandleKeepOnTopChanged
    Me.chkMinimizeToSysTray.Text = "Minimize to system tray"
    Me.chkMinimizeToSysTray.AutoSize = True
    Me.chkMinimizeToSysTray.Location = New System.Drawing.Point(180, 6)
    Me.chkMinimizeToSysTray.Name = "chkMinimizeToSysTray"
    AddHandler Me.chkMinimizeToSysTray.CheckedChanged, AddressOf Me.HandleMinimizeToTrayChanged
    Me.ContentPanel.Controls.Add(Me.chkKeepWindowOnTop)
    Me.ContentPanel.Controls.Add(Me.chkMinimizeToSysTray)
    Me.ContentPanel.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.ContentPanel.Height = 32
    Me.ContentPanel.Name = "ContentPanel"

    Me.StatusLabel.Spring = True
    Me.StatusLabel.AutoSize = False
    Me.StatusLabel.Size = New System.Drawing.Size(200, 20)
    Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.StatusLabel.Name = "StatusLabel"
    Me.StatusBar.Items.Add(Me.StatusLabel)
    Me.StatusBar.Name = "StatusBar"

    Me.ClientSize = New System.Drawing.Size(820, 400)
    Me.Controls.Add(Me.StationList)
    Me.Controls.Add(Me.ContentPanel)
    Me.Controls.Add(Me.StatusBar)
    Me.Controls.Add(Me.MenuBar)
    Me.MainMenuStrip = Me.MenuBar
    Me.Icon = CType(New System.ComponentModel.ComponentResourceManager(GetType(frmMain)).GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "frmMain"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = My.Application.Info.ProductName
    Me.MenuBar.ResumeLayout(False)
    Me.MenuBar.PerformLayout()
    Me.ContentPanel.ResumeLayout(False)
    Me.ContentPanel.PerformLayout()
    Me.StatusBar.ResumeLayout(False)
    Me.StatusBar.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()
  End Sub

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' True only for an explicit Dispose call; from the finalizer, managed objects may already be
    ' gone and must not be touched.
    If disposing Then
      ' The designer container may never have been created, so it stays Nothing when no components
      ' needed it.
      If Not (_components Is Nothing) Then
        ' Disposing the container disposes each component registered in it. The controls added to
        ' Me.Controls are released by the base Dispose call below instead.
        _components.Dispose()
      End If
    End If
    ' Always called, for both explicit and finalizer disposal, so the base form can release its
    ' window handle and controls.
    MyBase.Dispose(disposing)
  End Sub
End Class
End Namespace

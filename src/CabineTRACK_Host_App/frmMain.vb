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
  Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuToolsEditStations As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuToolsOptions As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuHelpContents As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuHelpIndex As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuHelpSearch As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuHelpSeparator1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tsslDatabaseStatus As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents tsslDatabaseStatus2 As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents lvwStationStatus As System.Windows.Forms.ListView
  Friend WithEvents colStationDescription As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationName As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationIPAddress As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationState As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationStatus As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationReaderStatus As System.Windows.Forms.ColumnHeader
  Friend WithEvents colStationIPStatus As System.Windows.Forms.ColumnHeader
  Friend WithEvents pnlStationStatus As System.Windows.Forms.Panel
  Friend WithEvents chkKeepWindowOnTop As System.Windows.Forms.CheckBox
  Friend WithEvents chkMinimizeToSysTray As System.Windows.Forms.CheckBox
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

#Region " Member variables "
  ''' <summary>
  ''' Field initializers run before the constructor body, so this is read once per form, before
  ''' InitializeComponent. Any nonzero value turns tray minimizing on; only zero leaves it off.
  ''' </summary>
  Private _minimizeToTrayEnabled As Boolean = App.EmbeddedResourceReader.ReadInt32(3908) <> 0

  Private _minToSysTrayManager As MinToSysTrayMgr

  Private _database As DBManager

  ''' <summary>
  ''' Stays Nothing until assigned, so code that reads it before then must allow for a missing list.
  ''' </summary>
  Private _stationConfigs As List(Of StationConfig)

  Private _stationWatcher As SystemManager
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

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' True only for an explicit Dispose call; from the finalizer, managed objects may already be
    ' gone and must not be touched.
    If disposing Then
      ' The designer container may never have been created, so it stays Nothing when no components
      ' needed it.
      If Not (_components Is Nothing) Then
        _components.Dispose()
      End If
    End If
    ' Always called, for both explicit and finalizer disposal, so the base form can release its
    ' window handle and controls.
    MyBase.Dispose(disposing)
  End Sub
End Class
End Namespace

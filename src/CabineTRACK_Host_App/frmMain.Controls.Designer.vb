Namespace CabineTRACK_Host_App
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents FileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FirstSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SecondSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MainMenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents HelpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpdateMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ThirdSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReloadMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FourthSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ConnectMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisconnectMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FifthSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LogMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearLogMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ApplyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SixthSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CalibrateMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TestMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportLogMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents LanguageMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ThemeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeviceMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PortMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BaudMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimeoutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StopMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PauseMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResumeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RestartMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HideMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RefreshMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SeventhSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ReportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TimeLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StationList As System.Windows.Forms.ListView
    Friend WithEvents NameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ValueColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents UnitColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents StatusColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents DateColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents NoteColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents IdColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ContentPanel As System.Windows.Forms.Panel
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
End Class
End Namespace

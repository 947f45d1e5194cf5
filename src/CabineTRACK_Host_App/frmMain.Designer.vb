Imports App

Namespace CabineTRACK_Host_App
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MainMenuStrip = New System.Windows.Forms.MenuStrip()
        Me.TimeoutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StopMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PauseMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResumeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestartMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HideMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefreshMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeventhSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ReportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FirstSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SecondSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ThirdSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReloadMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FourthSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ConnectMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisconnectMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FifthSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.LogMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearLogMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SixthSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.CalibrateMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TestMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportLogMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LanguageMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ThemeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeviceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PortMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BaudMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StationList = New System.Windows.Forms.ListView()
        Me.ValueColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.NameColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.UnitColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.IdColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.StatusColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.DateColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.NoteColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.MainStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TimeLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ContentPanel = New System.Windows.Forms.Panel()
        Me.chkMinimizeToSysTray = New System.Windows.Forms.CheckBox()
        Me.chkKeepWindowOnTop = New System.Windows.Forms.CheckBox()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.MainMenuStrip.SuspendLayout()
        Me.MainStatusStrip.SuspendLayout()
        Me.ContentPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenuStrip
        '
        Dim items As System.Windows.Forms.ToolStripItem() = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(2512) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(2516)) = Me.TimeoutMenuItem
        items(EmbeddedResourceReader.ReadInt32(2520)) = Me.StopMenuItem
        items(EmbeddedResourceReader.ReadInt32(2524)) = Me.RestartMenuItem
        Me.MainMenuStrip.Items.AddRange(items)
        Me.MainMenuStrip.Location = New System.Drawing.Point(EmbeddedResourceReader.ReadInt32(2528), EmbeddedResourceReader.ReadInt32(2532))
        Me.MainMenuStrip.Name = EmbeddedStringReader.ReadString(5936)
        Me.MainMenuStrip.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2536), EmbeddedResourceReader.ReadInt32(2540))
        Me.MainMenuStrip.TabIndex = EmbeddedResourceReader.ReadInt32(2544)
        Me.MainMenuStrip.Text = EmbeddedStringReader.ReadString(5951)
        '
        'TimeoutMenuItem
        '
        items = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(2548) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(2552)) = Me.StartMenuItem
        Me.TimeoutMenuItem.DropDownItems.AddRange(items)
        Me.TimeoutMenuItem.Name = EmbeddedStringReader.ReadString(5972)
        Me.TimeoutMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2556), EmbeddedResourceReader.ReadInt32(2560))
        Me.TimeoutMenuItem.Text = EmbeddedStringReader.ReadString(5987)
        '
        'StartMenuItem
        '
        Me.StartMenuItem.Name = EmbeddedStringReader.ReadString(5998)
        Me.StartMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2564), EmbeddedResourceReader.ReadInt32(2568))
        Me.StartMenuItem.Text = EmbeddedStringReader.ReadString(6021)
        '
        'StopMenuItem
        '
        items = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(2572) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(2576)) = Me.PauseMenuItem
        items(EmbeddedResourceReader.ReadInt32(2580)) = Me.ResumeMenuItem
        Me.StopMenuItem.DropDownItems.AddRange(items)
        Me.StopMenuItem.Name = EmbeddedStringReader.ReadString(6032)
        Me.StopMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2584), EmbeddedResourceReader.ReadInt32(2588))
        Me.StopMenuItem.Text = EmbeddedStringReader.ReadString(6049)
        '
        'PauseMenuItem
        '
        Me.PauseMenuItem.Name = EmbeddedStringReader.ReadString(6062)
        Me.PauseMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2592), EmbeddedResourceReader.ReadInt32(2596))
        Me.PauseMenuItem.Text = EmbeddedStringReader.ReadString(6103)
        '
        'ResumeMenuItem
        '
        Me.ResumeMenuItem.Name = EmbeddedStringReader.ReadString(6132)
        Me.ResumeMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2600), EmbeddedResourceReader.ReadInt32(2604))
        Me.ResumeMenuItem.Text = EmbeddedStringReader.ReadString(6163)
        '
        'RestartMenuItem
        '
        items = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(2608) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(2612)) = Me.ShowMenuItem
        items(EmbeddedResourceReader.ReadInt32(2616)) = Me.HideMenuItem
        items(EmbeddedResourceReader.ReadInt32(2620)) = Me.RefreshMenuItem
        items(EmbeddedResourceReader.ReadInt32(2624)) = Me.SeventhSeparator
        items(EmbeddedResourceReader.ReadInt32(2628)) = Me.ReportMenuItem
        Me.RestartMenuItem.DropDownItems.AddRange(items)
        Me.RestartMenuItem.Name = EmbeddedStringReader.ReadString(6180)
        Me.RestartMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2632), EmbeddedResourceReader.ReadInt32(2636))
        Me.RestartMenuItem.Text = EmbeddedStringReader.ReadString(6195)
        '
        'ShowMenuItem
        '
        Me.ShowMenuItem.Name = EmbeddedStringReader.ReadString(6206)
        Me.ShowMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2640), EmbeddedResourceReader.ReadInt32(2644))
        Me.ShowMenuItem.Text = EmbeddedStringReader.ReadString(6237)
        '
        'HideMenuItem
        '
        Me.HideMenuItem.Name = EmbeddedStringReader.ReadString(6256)
        Me.HideMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2648), EmbeddedResourceReader.ReadInt32(2652))
        Me.HideMenuItem.Text = EmbeddedStringReader.ReadString(6281)
        '
        'RefreshMenuItem
        '
        Me.RefreshMenuItem.Name = EmbeddedStringReader.ReadString(6294)
        Me.RefreshMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2656), EmbeddedResourceReader.ReadInt32(2660))
        Me.RefreshMenuItem.Text = EmbeddedStringReader.ReadString(6321)
        '
        'SeventhSeparator
        '
        Me.SeventhSeparator.Name = EmbeddedStringReader.ReadString(6336)
        Me.SeventhSeparator.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2664), EmbeddedResourceReader.ReadInt32(2668))
        '
        'ReportMenuItem
        '
        Me.ReportMenuItem.Name = EmbeddedStringReader.ReadString(6371)
        Me.ReportMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2672), EmbeddedResourceReader.ReadInt32(2676))
        Me.ReportMenuItem.Text = EmbeddedStringReader.ReadString(6396)
        '
        'FileMenuItem
        '
        items = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(2680) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(2684)) = Me.EditMenuItem
        items(EmbeddedResourceReader.ReadInt32(2688)) = Me.ViewMenuItem
        items(EmbeddedResourceReader.ReadInt32(2692)) = Me.ToolsMenuItem
        items(EmbeddedResourceReader.ReadInt32(2696)) = Me.FirstSeparator
        items(EmbeddedResourceReader.ReadInt32(2700)) = Me.ExportMenuItem
        Me.FileMenuItem.DropDownItems.AddRange(items)
        Me.FileMenuItem.Name = EmbeddedStringReader.ReadString(6415)
        Me.FileMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2704), EmbeddedResourceReader.ReadInt32(2708))
        Me.FileMenuItem.Text = EmbeddedStringReader.ReadString(6195)
        '
        'EditMenuItem
        '
        Me.EditMenuItem.Name = EmbeddedStringReader.ReadString(6458)
        Me.EditMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2712), EmbeddedResourceReader.ReadInt32(2716))
        Me.EditMenuItem.Text = EmbeddedStringReader.ReadString(6237)
        '
        'ViewMenuItem
        '
        Me.ViewMenuItem.Name = EmbeddedStringReader.ReadString(6509)
        Me.ViewMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2720), EmbeddedResourceReader.ReadInt32(2724))
        Me.ViewMenuItem.Text = EmbeddedStringReader.ReadString(6281)
        '
        'ToolsMenuItem
        '
        Me.ToolsMenuItem.Name = EmbeddedStringReader.ReadString(6554)
        Me.ToolsMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2728), EmbeddedResourceReader.ReadInt32(2732))
        Me.ToolsMenuItem.Text = EmbeddedStringReader.ReadString(6321)
        '
        'FirstSeparator
        '
        Me.FirstSeparator.Name = EmbeddedStringReader.ReadString(6601)
        Me.FirstSeparator.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2736), EmbeddedResourceReader.ReadInt32(2740))
        '
        'ExportMenuItem
        '
        Me.ExportMenuItem.Name = EmbeddedStringReader.ReadString(6640)
        Me.ExportMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2744), EmbeddedResourceReader.ReadInt32(2748))
        Me.ExportMenuItem.Text = EmbeddedStringReader.ReadString(6396)
        '
        'ImportMenuItem
        '
        Me.ImportMenuItem.Name = EmbeddedStringReader.ReadString(6685)
        Me.ImportMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2752), EmbeddedResourceReader.ReadInt32(2756))
        Me.ImportMenuItem.Text = EmbeddedStringReader.ReadString(6163)
        '
        'PrintMenuItem
        '
        items = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(2760) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(2764)) = Me.SaveMenuItem
        items(EmbeddedResourceReader.ReadInt32(2768)) = Me.ImportMenuItem
        Me.PrintMenuItem.DropDownItems.AddRange(items)
        Me.PrintMenuItem.Name = EmbeddedStringReader.ReadString(6734)
        Me.PrintMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2772), EmbeddedResourceReader.ReadInt32(2776))
        Me.PrintMenuItem.Text = EmbeddedStringReader.ReadString(6049)
        '
        'SaveMenuItem
        '
        Me.SaveMenuItem.Name = EmbeddedStringReader.ReadString(6779)
        Me.SaveMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2780), EmbeddedResourceReader.ReadInt32(2784))
        Me.SaveMenuItem.Text = EmbeddedStringReader.ReadString(6832)
        '
        'OpenMenuItem
        '
        Me.OpenMenuItem.Name = EmbeddedStringReader.ReadString(6853)
        Me.OpenMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2788), EmbeddedResourceReader.ReadInt32(2792))
        Me.OpenMenuItem.Text = EmbeddedStringReader.ReadString(6906)
        '
        'SecondSeparator
        '
        Me.SecondSeparator.Name = EmbeddedStringReader.ReadString(6929)
        Me.SecondSeparator.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2796), EmbeddedResourceReader.ReadInt32(2800))
        '
        'HelpMenuItem
        '
        items = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(2804) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(2808)) = Me.AboutMenuItem
        items(EmbeddedResourceReader.ReadInt32(2812)) = Me.UpdateMenuItem
        items(EmbeddedResourceReader.ReadInt32(2816)) = Me.ThirdSeparator
        items(EmbeddedResourceReader.ReadInt32(2820)) = Me.ExitMenuItem
        items(EmbeddedResourceReader.ReadInt32(2824)) = Me.ReloadMenuItem
        items(EmbeddedResourceReader.ReadInt32(2828)) = Me.FourthSeparator
        items(EmbeddedResourceReader.ReadInt32(2832)) = Me.ConnectMenuItem
        items(EmbeddedResourceReader.ReadInt32(2836)) = Me.DisconnectMenuItem
        items(EmbeddedResourceReader.ReadInt32(2840)) = Me.FifthSeparator
        items(EmbeddedResourceReader.ReadInt32(2844)) = Me.LogMenuItem
        Me.HelpMenuItem.DropDownItems.AddRange(items)
        Me.HelpMenuItem.Name = EmbeddedStringReader.ReadString(6968)
        Me.HelpMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2848), EmbeddedResourceReader.ReadInt32(2852))
        Me.HelpMenuItem.Text = EmbeddedStringReader.ReadString(5987)
        '
        'AboutMenuItem
        '
        InstanceHolder072.c5973a679d54115e2d6e446c5ba0ee35a(Me.AboutMenuItem, SingletonHolder0202.ca7d98eb8e25fa33e110d75ef54514574())
        Me.AboutMenuItem.Name = EmbeddedStringReader.ReadString(7011)
        Me.AboutMenuItem.ShortcutKeys = CType(EmbeddedResourceReader.ReadInt32(2856), System.Windows.Forms.Keys)
        Me.AboutMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2860), EmbeddedResourceReader.ReadInt32(2864))
        Me.AboutMenuItem.Text = EmbeddedStringReader.ReadString(5157)
        '
        'UpdateMenuItem
        '
        InstanceHolder072.c5973a679d54115e2d6e446c5ba0ee35a(Me.UpdateMenuItem, SingletonHolder0202.ca7d98eb8e25fa33e110d75ef54514574())
        Me.UpdateMenuItem.Name = EmbeddedStringReader.ReadString(7052)
        Me.UpdateMenuItem.ShortcutKeys = CType(EmbeddedResourceReader.ReadInt32(2868), System.Windows.Forms.Keys)
        Me.UpdateMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2872), EmbeddedResourceReader.ReadInt32(2876))
        Me.UpdateMenuItem.Text = EmbeddedStringReader.ReadString(7095)
        '
        'ThirdSeparator
        '
        Me.ThirdSeparator.Name = EmbeddedStringReader.ReadString(7106)
        Me.ThirdSeparator.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2880), EmbeddedResourceReader.ReadInt32(2884))
        '
        'ExitMenuItem
        '
        InstanceHolder072.c5973a679d54115e2d6e446c5ba0ee35a(Me.ExitMenuItem, SingletonHolder0202.ca7d98eb8e25fa33e110d75ef54514574())
        Me.ExitMenuItem.Name = EmbeddedStringReader.ReadString(7143)
        Me.ExitMenuItem.ShortcutKeys = CType(EmbeddedResourceReader.ReadInt32(2888), System.Windows.Forms.Keys)
        Me.ExitMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2892), EmbeddedResourceReader.ReadInt32(2896))
        Me.ExitMenuItem.Text = EmbeddedStringReader.ReadString(7186)
        '
        'ReloadMenuItem
        '
        Me.ReloadMenuItem.Name = EmbeddedStringReader.ReadString(7197)
        Me.ReloadMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2900), EmbeddedResourceReader.ReadInt32(2904))
        Me.ReloadMenuItem.Text = EmbeddedStringReader.ReadString(7244)
        '
        'FourthSeparator
        '
        Me.FourthSeparator.Name = EmbeddedStringReader.ReadString(7261)
        Me.FourthSeparator.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2908), EmbeddedResourceReader.ReadInt32(2912))
        '
        'ConnectMenuItem
        '
        InstanceHolder072.c5973a679d54115e2d6e446c5ba0ee35a(Me.ConnectMenuItem, SingletonHolder0202.ca7d98eb8e25fa33e110d75ef54514574())
        Me.ConnectMenuItem.Name = EmbeddedStringReader.ReadString(7300)
        Me.ConnectMenuItem.ShortcutKeys = CType(EmbeddedResourceReader.ReadInt32(2916), System.Windows.Forms.Keys)
        Me.ConnectMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2920), EmbeddedResourceReader.ReadInt32(2924))
        Me.ConnectMenuItem.Text = EmbeddedStringReader.ReadString(7345)
        '
        'DisconnectMenuItem
        '
        InstanceHolder072.c5973a679d54115e2d6e446c5ba0ee35a(Me.DisconnectMenuItem, SingletonHolder0202.ca7d98eb8e25fa33e110d75ef54514574())
        Me.DisconnectMenuItem.Name = EmbeddedStringReader.ReadString(7358)
        Me.DisconnectMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2928), EmbeddedResourceReader.ReadInt32(2932))
        Me.DisconnectMenuItem.Text = EmbeddedStringReader.ReadString(7417)
        '
        'FifthSeparator
        '
        Me.FifthSeparator.Name = EmbeddedStringReader.ReadString(7446)
        Me.FifthSeparator.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2936), EmbeddedResourceReader.ReadInt32(2940))
        '
        'LogMenuItem
        '
        Me.LogMenuItem.Name = EmbeddedStringReader.ReadString(7485)
        Me.LogMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2944), EmbeddedResourceReader.ReadInt32(2948))
        Me.LogMenuItem.Text = EmbeddedStringReader.ReadString(6021)
        '
        'ClearLogMenuItem
        '
        items = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(2952) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(2956)) = Me.SettingsMenuItem
        items(EmbeddedResourceReader.ReadInt32(2960)) = Me.ApplyMenuItem
        items(EmbeddedResourceReader.ReadInt32(2964)) = Me.SixthSeparator
        items(EmbeddedResourceReader.ReadInt32(2968)) = Me.CalibrateMenuItem
        items(EmbeddedResourceReader.ReadInt32(2972)) = Me.TestMenuItem
        items(EmbeddedResourceReader.ReadInt32(2976)) = Me.ExportLogMenuItem
        items(EmbeddedResourceReader.ReadInt32(2980)) = Me.SecondSeparator
        items(EmbeddedResourceReader.ReadInt32(2984)) = Me.OpenMenuItem
        Me.ClearLogMenuItem.DropDownItems.AddRange(items)
        Me.ClearLogMenuItem.Name = EmbeddedStringReader.ReadString(7528)
        Me.ClearLogMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(2988), EmbeddedResourceReader.ReadInt32(2992))
        Me.ClearLogMenuItem.Text = EmbeddedStringReader.ReadString(5133)
        '
        'SettingsMenuItem
        '
        Me.SettingsMenuItem.Name = EmbeddedStringReader.ReadString(7571)
        Me.SettingsMenuItem.ShortcutKeys = CType(EmbeddedResourceReader.ReadInt32(2996), System.Windows.Forms.Keys)
        Me.SettingsMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3000), EmbeddedResourceReader.ReadInt32(3004))
        Me.SettingsMenuItem.Text = EmbeddedStringReader.ReadString(7614)
        '
        'ApplyMenuItem
        '
        Me.ApplyMenuItem.Name = EmbeddedStringReader.ReadString(7625)
        Me.ApplyMenuItem.ShortcutKeys = CType(EmbeddedResourceReader.ReadInt32(3008), System.Windows.Forms.Keys)
        Me.ApplyMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3012), EmbeddedResourceReader.ReadInt32(3016))
        Me.ApplyMenuItem.Text = EmbeddedStringReader.ReadString(7668)
        '
        'SixthSeparator
        '
        Me.SixthSeparator.Name = EmbeddedStringReader.ReadString(7679)
        Me.SixthSeparator.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3020), EmbeddedResourceReader.ReadInt32(3024))
        '
        'CalibrateMenuItem
        '
        InstanceHolder072.c5973a679d54115e2d6e446c5ba0ee35a(Me.CalibrateMenuItem, SingletonHolder0202.ca7d98eb8e25fa33e110d75ef54514574())
        Me.CalibrateMenuItem.Name = EmbeddedStringReader.ReadString(7718)
        Me.CalibrateMenuItem.ShortcutKeys = CType(EmbeddedResourceReader.ReadInt32(3028), System.Windows.Forms.Keys)
        Me.CalibrateMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3032), EmbeddedResourceReader.ReadInt32(3036))
        Me.CalibrateMenuItem.Text = EmbeddedStringReader.ReadString(7759)
        '
        'TestMenuItem
        '
        InstanceHolder072.c5973a679d54115e2d6e446c5ba0ee35a(Me.TestMenuItem, SingletonHolder0202.ca7d98eb8e25fa33e110d75ef54514574())
        Me.TestMenuItem.Name = EmbeddedStringReader.ReadString(7768)
        Me.TestMenuItem.ShortcutKeys = CType(EmbeddedResourceReader.ReadInt32(3040), System.Windows.Forms.Keys)
        Me.TestMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3044), EmbeddedResourceReader.ReadInt32(3048))
        Me.TestMenuItem.Text = EmbeddedStringReader.ReadString(7811)
        '
        'ExportLogMenuItem
        '
        InstanceHolder072.c5973a679d54115e2d6e446c5ba0ee35a(Me.ExportLogMenuItem, SingletonHolder0202.ca7d98eb8e25fa33e110d75ef54514574())
        Me.ExportLogMenuItem.Name = EmbeddedStringReader.ReadString(7822)
        Me.ExportLogMenuItem.ShortcutKeys = CType(EmbeddedResourceReader.ReadInt32(3052), System.Windows.Forms.Keys)
        Me.ExportLogMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3056), EmbeddedResourceReader.ReadInt32(3060))
        Me.ExportLogMenuItem.Text = EmbeddedStringReader.ReadString(7867)
        '
        'LanguageMenuItem
        '
        items = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(3064) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(3068)) = Me.ThemeMenuItem
        items(EmbeddedResourceReader.ReadInt32(3072)) = Me.DeviceMenuItem
        Me.LanguageMenuItem.DropDownItems.AddRange(items)
        Me.LanguageMenuItem.Name = EmbeddedStringReader.ReadString(7880)
        Me.LanguageMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3076), EmbeddedResourceReader.ReadInt32(3080))
        Me.LanguageMenuItem.Text = EmbeddedStringReader.ReadString(7929)
        '
        'ThemeMenuItem
        '
        Me.ThemeMenuItem.Name = EmbeddedStringReader.ReadString(7946)
        Me.ThemeMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3084), EmbeddedResourceReader.ReadInt32(3088))
        Me.ThemeMenuItem.Text = EmbeddedStringReader.ReadString(7995)
        '
        'DeviceMenuItem
        '
        Me.DeviceMenuItem.Name = EmbeddedStringReader.ReadString(8014)
        Me.DeviceMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3092), EmbeddedResourceReader.ReadInt32(3096))
        Me.DeviceMenuItem.Text = EmbeddedStringReader.ReadString(8063)
        '
        'PortMenuItem
        '
        Me.PortMenuItem.Name = EmbeddedStringReader.ReadString(8082)
        Me.PortMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3100), EmbeddedResourceReader.ReadInt32(3104))
        Me.PortMenuItem.Text = EmbeddedStringReader.ReadString(8143)
        '
        'BaudMenuItem
        '
        items = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(3108) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(3112)) = Me.PortMenuItem
        Me.BaudMenuItem.DropDownItems.AddRange(items)
        Me.BaudMenuItem.Font = New System.Drawing.Font(EmbeddedStringReader.ReadString(5328), EmbeddedResourceReader.ReadSingle(3116), CType(EmbeddedResourceReader.ReadInt32(3120), System.Drawing.FontStyle), CType(EmbeddedResourceReader.ReadInt32(3124), System.Drawing.GraphicsUnit), CByte(EmbeddedResourceReader.ReadInt32(3128)))
        Me.BaudMenuItem.Name = EmbeddedStringReader.ReadString(8172)
        Me.BaudMenuItem.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3132), EmbeddedResourceReader.ReadInt32(3136))
        Me.BaudMenuItem.Text = EmbeddedStringReader.ReadString(8223)
        '
        'StationList
        '
        Me.StationList.Anchor = CType(EmbeddedResourceReader.ReadInt32(3140), System.Windows.Forms.AnchorStyles)
        Dim columns As System.Windows.Forms.ColumnHeader() = New System.Windows.Forms.ColumnHeader(EmbeddedResourceReader.ReadInt32(3144) - 1) {}
        columns(EmbeddedResourceReader.ReadInt32(3148)) = Me.ValueColumnHeader
        columns(EmbeddedResourceReader.ReadInt32(3152)) = Me.NameColumnHeader
        columns(EmbeddedResourceReader.ReadInt32(3156)) = Me.UnitColumnHeader
        columns(EmbeddedResourceReader.ReadInt32(3160)) = Me.IdColumnHeader
        columns(EmbeddedResourceReader.ReadInt32(3164)) = Me.StatusColumnHeader
        columns(EmbeddedResourceReader.ReadInt32(3168)) = Me.DateColumnHeader
        columns(EmbeddedResourceReader.ReadInt32(3172)) = Me.NoteColumnHeader
        Me.StationList.Columns.AddRange(columns)
        Me.StationList.FullRowSelect = EmbeddedResourceReader.ReadInt32(3176) <> 0
        Me.StationList.GridLines = EmbeddedResourceReader.ReadInt32(3180) <> 0
        Me.StationList.Location = New System.Drawing.Point(EmbeddedResourceReader.ReadInt32(3184), EmbeddedResourceReader.ReadInt32(3188))
        Me.StationList.MultiSelect = EmbeddedResourceReader.ReadInt32(3192) <> 0
        Me.StationList.Name = EmbeddedStringReader.ReadString(8238)
        Me.StationList.ShowItemToolTips = EmbeddedResourceReader.ReadInt32(3196) <> 0
        Me.StationList.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3200), EmbeddedResourceReader.ReadInt32(3204))
        Me.StationList.TabIndex = EmbeddedResourceReader.ReadInt32(3208)
        Me.StationList.UseCompatibleStateImageBehavior = EmbeddedResourceReader.ReadInt32(3212) <> 0
        Me.StationList.View = CType(EmbeddedResourceReader.ReadInt32(3216), System.Windows.Forms.View)
        '
        'ValueColumnHeader
        '
        Me.ValueColumnHeader.Text = EmbeddedStringReader.ReadString(903)
        Me.ValueColumnHeader.Width = EmbeddedResourceReader.ReadInt32(3220)
        '
        'NameColumnHeader
        '
        Me.NameColumnHeader.Text = EmbeddedStringReader.ReadString(923)
        Me.NameColumnHeader.Width = EmbeddedResourceReader.ReadInt32(3224)
        '
        'UnitColumnHeader
        '
        Me.UnitColumnHeader.Text = EmbeddedStringReader.ReadString(5693)
        Me.UnitColumnHeader.Width = EmbeddedResourceReader.ReadInt32(3228)
        '
        'IdColumnHeader
        '
        Me.IdColumnHeader.Text = EmbeddedStringReader.ReadString(8271)
        Me.IdColumnHeader.Width = EmbeddedResourceReader.ReadInt32(3232)
        '
        'StatusColumnHeader
        '
        Me.StatusColumnHeader.Text = EmbeddedStringReader.ReadString(8290)
        Me.StatusColumnHeader.Width = EmbeddedResourceReader.ReadInt32(3236)
        '
        'DateColumnHeader
        '
        Me.DateColumnHeader.Text = EmbeddedStringReader.ReadString(8301)
        Me.DateColumnHeader.Width = EmbeddedResourceReader.ReadInt32(3240)
        '
        'NoteColumnHeader
        '
        Me.NoteColumnHeader.Text = EmbeddedStringReader.ReadString(8314)
        Me.NoteColumnHeader.Width = EmbeddedResourceReader.ReadInt32(3244)
        '
        'MainStatusStrip
        '
        items = New System.Windows.Forms.ToolStripItem(EmbeddedResourceReader.ReadInt32(3248) - 1) {}
        items(EmbeddedResourceReader.ReadInt32(3252)) = Me.StatusLabel
        items(EmbeddedResourceReader.ReadInt32(3256)) = Me.TimeLabel
        Me.MainStatusStrip.Items.AddRange(items)
        Me.MainStatusStrip.Location = New System.Drawing.Point(EmbeddedResourceReader.ReadInt32(3260), EmbeddedResourceReader.ReadInt32(3264))
        Me.MainStatusStrip.Name = EmbeddedStringReader.ReadString(8327)
        Me.MainStatusStrip.ShowItemToolTips = EmbeddedResourceReader.ReadInt32(3268) <> 0
        Me.MainStatusStrip.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3272), EmbeddedResourceReader.ReadInt32(3276))
        Me.MainStatusStrip.TabIndex = EmbeddedResourceReader.ReadInt32(3280)
        Me.MainStatusStrip.Text = EmbeddedStringReader.ReadString(8346)
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoToolTip = EmbeddedResourceReader.ReadInt32(3284) <> 0
        Me.StatusLabel.BorderSides = CType(EmbeddedResourceReader.ReadInt32(3288), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.StatusLabel.BorderStyle = CType(EmbeddedResourceReader.ReadInt32(3292), System.Windows.Forms.Border3DStyle)
        Me.StatusLabel.Font = New System.Drawing.Font(EmbeddedStringReader.ReadString(5328), EmbeddedResourceReader.ReadSingle(3296), CType(EmbeddedResourceReader.ReadInt32(3300), System.Drawing.FontStyle), CType(EmbeddedResourceReader.ReadInt32(3304), System.Drawing.GraphicsUnit), CByte(EmbeddedResourceReader.ReadInt32(3308)))
        SingletonHolder059.c5973a679d54115e2d6e446c5ba0ee35a(Me.StatusLabel, InstanceHolder111.ca7d98eb8e25fa33e110d75ef54514574())
        Me.StatusLabel.Margin = New System.Windows.Forms.Padding(EmbeddedResourceReader.ReadInt32(3312), EmbeddedResourceReader.ReadInt32(3316), EmbeddedResourceReader.ReadInt32(3320), EmbeddedResourceReader.ReadInt32(3324))
        Me.StatusLabel.Name = EmbeddedStringReader.ReadString(8371)
        Me.StatusLabel.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3328), EmbeddedResourceReader.ReadInt32(3332))
        '
        'TimeLabel
        '
        Me.TimeLabel.AutoToolTip = EmbeddedResourceReader.ReadInt32(3336) <> 0
        Me.TimeLabel.BorderSides = CType(EmbeddedResourceReader.ReadInt32(3340), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.TimeLabel.BorderStyle = CType(EmbeddedResourceReader.ReadInt32(3344), System.Windows.Forms.Border3DStyle)
        Me.TimeLabel.Font = New System.Drawing.Font(EmbeddedStringReader.ReadString(5328), EmbeddedResourceReader.ReadSingle(3348), CType(EmbeddedResourceReader.ReadInt32(3352), System.Drawing.FontStyle), CType(EmbeddedResourceReader.ReadInt32(3356), System.Drawing.GraphicsUnit), CByte(EmbeddedResourceReader.ReadInt32(3360)))
        Me.TimeLabel.Margin = New System.Windows.Forms.Padding(EmbeddedResourceReader.ReadInt32(3364), EmbeddedResourceReader.ReadInt32(3368), EmbeddedResourceReader.ReadInt32(3372), EmbeddedResourceReader.ReadInt32(3376))
        Me.TimeLabel.Name = EmbeddedStringReader.ReadString(8408)
        Me.TimeLabel.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3380), EmbeddedResourceReader.ReadInt32(3384))
        '
        'ContentPanel
        '
        Me.ContentPanel.Anchor = CType(EmbeddedResourceReader.ReadInt32(3388), System.Windows.Forms.AnchorStyles)
        Me.ContentPanel.Controls.Add(Me.StationList)
        Me.ContentPanel.Controls.Add(Me.chkMinimizeToSysTray)
        Me.ContentPanel.Controls.Add(Me.chkKeepWindowOnTop)
        Me.ContentPanel.Location = New System.Drawing.Point(EmbeddedResourceReader.ReadInt32(3392), EmbeddedResourceReader.ReadInt32(3396))
        Me.ContentPanel.Name = EmbeddedStringReader.ReadString(8447)
        Me.ContentPanel.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3400), EmbeddedResourceReader.ReadInt32(3404))
        Me.ContentPanel.TabIndex = EmbeddedResourceReader.ReadInt32(3408)
        '
        'chkMinimizeToSysTray
        '
        Me.chkMinimizeToSysTray.Anchor = CType(EmbeddedResourceReader.ReadInt32(3412), System.Windows.Forms.AnchorStyles)
        Me.chkMinimizeToSysTray.AutoSize = EmbeddedResourceReader.ReadInt32(3416) <> 0
        Me.chkMinimizeToSysTray.Location = New System.Drawing.Point(EmbeddedResourceReader.ReadInt32(3420), EmbeddedResourceReader.ReadInt32(3424))
        Me.chkMinimizeToSysTray.Name = EmbeddedStringReader.ReadString(8480)
        Me.chkMinimizeToSysTray.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3428), EmbeddedResourceReader.ReadInt32(3432))
        Me.chkMinimizeToSysTray.TabIndex = EmbeddedResourceReader.ReadInt32(3436)
        Me.chkMinimizeToSysTray.Text = EmbeddedStringReader.ReadString(8521)
        Me.chkMinimizeToSysTray.UseVisualStyleBackColor = EmbeddedResourceReader.ReadInt32(3440) <> 0
        '
        'chkKeepWindowOnTop
        '
        Me.chkKeepWindowOnTop.Anchor = CType(EmbeddedResourceReader.ReadInt32(3444), System.Windows.Forms.AnchorStyles)
        Me.chkKeepWindowOnTop.AutoSize = EmbeddedResourceReader.ReadInt32(3448) <> 0
        Me.chkKeepWindowOnTop.Location = New System.Drawing.Point(EmbeddedResourceReader.ReadInt32(3452), EmbeddedResourceReader.ReadInt32(3456))
        Me.chkKeepWindowOnTop.Name = EmbeddedStringReader.ReadString(8570)
        Me.chkKeepWindowOnTop.Size = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3460), EmbeddedResourceReader.ReadInt32(3464))
        Me.chkKeepWindowOnTop.TabIndex = EmbeddedResourceReader.ReadInt32(3468)
        Me.chkKeepWindowOnTop.Text = EmbeddedStringReader.ReadString(8607)
        Me.chkKeepWindowOnTop.UseVisualStyleBackColor = EmbeddedResourceReader.ReadInt32(3472) <> 0
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(EmbeddedResourceReader.ReadSingle(3476), EmbeddedResourceReader.ReadSingle(3480))
        Me.AutoScaleMode = CType(EmbeddedResourceReader.ReadInt32(3484), System.Windows.Forms.AutoScaleMode)
        Me.ClientSize = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3488), EmbeddedResourceReader.ReadInt32(3492))
        Me.Controls.Add(Me.ContentPanel)
        Me.Controls.Add(Me.MainMenuStrip)
        Me.Controls.Add(Me.MainStatusStrip)
        Me.Icon = DirectCast(resources.GetObject(EmbeddedStringReader.ReadString(4642)), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3496), EmbeddedResourceReader.ReadInt32(3500))
        Me.MinimumSize = New System.Drawing.Size(EmbeddedResourceReader.ReadInt32(3504), EmbeddedResourceReader.ReadInt32(3508))
        Me.Name = EmbeddedStringReader.ReadString(8646)
        Me.Text = EmbeddedStringReader.ReadString(8661)
        Me.MainMenuStrip.ResumeLayout(EmbeddedResourceReader.ReadInt32(3512) <> 0)
        Me.MainMenuStrip.PerformLayout()
        Me.MainStatusStrip.ResumeLayout(EmbeddedResourceReader.ReadInt32(3516) <> 0)
        Me.MainStatusStrip.PerformLayout()
        Me.ContentPanel.ResumeLayout(EmbeddedResourceReader.ReadInt32(3520) <> 0)
        Me.ContentPanel.PerformLayout()
        Me.ResumeLayout(EmbeddedResourceReader.ReadInt32(3524) <> 0)
        Me.PerformLayout()

    End Sub

End Class
End Namespace

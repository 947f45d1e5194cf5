Imports CabineTRACK_Host_App

Public Class StartTests

    ''' <summary>Runs the window's messages until the condition holds or the timeout passes.</summary>
    Private Shared Sub PumpUntil(ByVal Condition As Func(Of Boolean), ByVal TimeoutMs As Integer)
        ' DoEvents keeps the form's messages running between checks; on timeout the method just
        ' returns and the caller's assertions report the failure.
        Dim deadline As DateTime = DateTime.Now.AddMilliseconds(TimeoutMs)
        While Not Condition() AndAlso DateTime.Now < deadline
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    <Fact>
    Public Sub MainFormHasTheStationListStatusLabelAndCheckBoxes()
        ' The form is built but not shown, so these checks cover only its controls and menus.
        Using form As New frmMain()
            Assert.Equal(7, form.StationList.Columns.Count)
            Assert.Equal({"Station", "Description", "IP Address", "Enabled", "Available", "Running", "Reader"},
                         form.StationList.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Text).ToArray())
            Assert.Contains(form.StatusLabel, form.StatusBar.Items.Cast(Of ToolStripItem)())
            Assert.Same(form.ContentPanel, form.chkKeepWindowOnTop.Parent)
            Assert.Same(form.ContentPanel, form.chkMinimizeToSysTray.Parent)
            Assert.Equal({"&File", "&Tools", "&Help"}, form.MenuBar.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub StartListsTheStationsOfTheDatabaseAndShowsItsState()
        Dim settings As Global.My.MySettings = Global.My.MySettings.Default
        Dim catalog As String = TestDatabase.NewCatalog("Start")
        TestDatabase.Execute(catalog, "INSERT INTO Stations VALUES ('ST1', 'Paint line', '127.0.0.2', NULL); INSERT INTO Stations VALUES ('ST2', 'Inspection', '127.0.0.3', 'INSP')")
        ' The four connection strings are saved here, then put back and saved in the Finally, so
        ' the persisted settings don't stay pointed at the test catalog.
        Dim saved As String() = {settings.CabineTRACKSqlConnectionString, settings.RFIDExportSqlConnectionString, settings.SnapshotSrcSqlConnectionString, settings.SnapshotDstSqlConnectionString}
        settings.CabineTRACKSqlConnectionString = TestDatabase.ConnectionString(catalog)
        settings.RFIDExportSqlConnectionString = TestDatabase.ConnectionString(catalog)
        settings.SnapshotSrcSqlConnectionString = TestDatabase.ConnectionString(catalog)
        settings.SnapshotDstSqlConnectionString = TestDatabase.ConnectionString(catalog)
        ' A fresh port pair keeps this form's ListenPort off the ports held by
        ' StationTests.RunningHost.
        App.Configuration.ListenPort = StationTests.RunningHost.FreePortPair()
        Try
            Using form As New frmMain()
                form.Show()
                ' Stations are listed after Show, not in the constructor; the test pumps messages
                ' for up to 10 s until both appear.
                PumpUntil(Function() form.StationList.Items.Count >= 2, 10000)
                ' Names are sorted before comparing because the list's order is not checked;
                ' SubItems(2) is the IP Address column of the header list above.
                Assert.Equal({"ST1", "ST2"}, form.StationList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(n) n).ToArray())
                Assert.Equal("127.0.0.3", form.StationList.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "ST2").SubItems(2).Text)
                Assert.Equal(Drawing.SystemColors.Control, form.StatusLabel.BackColor)

                ' Set up again (as after Options with a failing connection), a new station is listed once.
                form.GetType().GetMethod("InitializeServices", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, Nothing)
                ' InitializeServices has just run a second time through reflection, as it is
                ' private; the new row and Refresh must then list ST3 without doubling ST1 or ST2.
                TestDatabase.Execute(catalog, "INSERT INTO Stations VALUES ('ST3', 'Spare', '127.0.0.4', NULL)")
                form.RefreshMenuItem.PerformClick()
                PumpUntil(Function() form.StationList.Items.Count >= 3, 10000)
                ' The condition never holds, so this pumps 500 ms more, letting any late duplicate
                ' entry reach the list before the exact count is checked.
                PumpUntil(Function() False, 500)
                Assert.Equal({"ST1", "ST2", "ST3"}, form.StationList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(n) n).ToArray())
                form.Close()
            End Using
        Finally
            settings.CabineTRACKSqlConnectionString = saved(0)
            settings.RFIDExportSqlConnectionString = saved(1)
            settings.SnapshotSrcSqlConnectionString = saved(2)
            settings.SnapshotDstSqlConnectionString = saved(3)
            settings.Save()
        End Try
    End Sub

End Class

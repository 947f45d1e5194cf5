Imports CabineTRACK_Host_App

Public Class StartTests

    <Fact>
    Public Sub MainFormHasTheStationListStatusLabelAndCheckBoxes()
        Using form As New frmMain()
            Assert.Equal(7, form.StationList.Columns.Count)
            Assert.Equal({"Station", "Description", "IP Address", "Enabled", "Available", "Running", "Reader"},
                         form.StationList.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Text).ToArray())
            Assert.Contains(form.StatusLabel, form.StatusBar.Items.Cast(Of ToolStripItem)())
            Assert.Same(form.ContentPanel, form.EnableCheckBox.Parent)
            Assert.Same(form.ContentPanel, form.AutoScrollCheckBox.Parent)
            Assert.Equal({"&File", "&Tools", "&Help"}, form.MenuBar.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub StartListsTheStationsOfTheDatabaseAndShowsItsState()
        Dim settings As Global.My.MySettings = Global.My.MySettings.Default
        Dim catalog As String = TestDatabase.NewCatalog("Start")
        TestDatabase.Execute(catalog, "INSERT INTO Stations VALUES ('ST1', 'Paint line', '127.0.0.2', NULL); INSERT INTO Stations VALUES ('ST2', 'Inspection', '127.0.0.3', 'INSP')")
        Dim saved As String() = {settings.CabineTRACKSqlConnectionString, settings.RFIDExportSqlConnectionString, settings.SnapshotSrcSqlConnectionString, settings.SnapshotDstSqlConnectionString}
        settings.CabineTRACKSqlConnectionString = TestDatabase.ConnectionString(catalog)
        settings.RFIDExportSqlConnectionString = TestDatabase.ConnectionString(catalog)
        settings.SnapshotSrcSqlConnectionString = TestDatabase.ConnectionString(catalog)
        settings.SnapshotDstSqlConnectionString = TestDatabase.ConnectionString(catalog)
        App.Configuration.ListenPort = StationTests.RunningHost.FreePortPair()
        Try
            Using form As New frmMain()
                form.Show()
                Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
                While form.StationList.Items.Count < 2 AndAlso DateTime.Now < deadline
                    Application.DoEvents()
                    Thread.Sleep(20)
                End While
                Assert.Equal({"ST1", "ST2"}, form.StationList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(n) n).ToArray())
                Assert.Equal("127.0.0.3", form.StationList.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "ST2").SubItems(2).Text)
                Assert.Equal(Drawing.SystemColors.Control, form.StatusLabel.BackColor)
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

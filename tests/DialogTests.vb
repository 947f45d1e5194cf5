Imports System.Reflection
Imports CabineTRACK_Host_App

''' <summary>
''' The Tools dialogs driven through their own buttons: Edit Stations, Edit Station and Options.
''' </summary>
Public Class DialogTests

    ''' <summary>
    ''' Tests change these settings and restore them in Finally blocks followed by Save, because a
    ''' saved value outlives the test and would affect later tests.
    ''' </summary>
    Private Shared ReadOnly Settings As Global.My.MySettings = Global.My.MySettings.Default

    ''' <summary>
    ''' Answers the modal windows (dialogs, message boxes) that a click opens on this thread: each new
    ''' modal window is handed to Answer once it shows, and every window still open at the timeout is
    ''' closed, so that no test can hang on one.
    ''' </summary>
    Private NotInheritable Class ModalDriver
        Implements IDisposable

        ''' <summary>
        ''' A Windows Forms timer ticks through the message loop of this thread, and the loop run by
        ''' a modal ShowDialog also delivers its ticks; this is how the driver gets control while a
        ''' click that opened a modal window has not yet returned.
        ''' </summary>
        Private ReadOnly mTimer As New Windows.Forms.Timer With {.Interval = 50}
        ''' <summary>
        ''' Field initializers run when the driver is built, so any form already open then, such as
        ''' a dialog the test showed without a modal loop, is never answered and is never closed at
        ''' the timeout.
        ''' </summary>
        Private ReadOnly mStartForms As Form() = Application.OpenForms.Cast(Of Form)().ToArray()
        ''' <summary>
        ''' Seeded with the start forms; HashSet.Add answers False for a form it already holds, so
        ''' each modal window is answered once even though it stays open over many ticks.
        ''' </summary>
        Private ReadOnly mKnown As New HashSet(Of Form)(mStartForms)
        Private ReadOnly mAnswer As Action(Of Form)
        Private ReadOnly mDeadline As DateTime
        ''' <summary>The text of each message box answered.</summary>
        Public ReadOnly Messages As New List(Of String)
        ''' <summary>
        ''' Set when the deadline passes; tests assert it is False, so a run that had to be
        ''' unblocked by force still fails.
        ''' </summary>
        Public TimedOut As Boolean

        ''' <summary>
        ''' The deadline is fixed once, at construction, so every modal window of a test must be
        ''' answered within one TimeoutMs in total (10 s by default), not within that time per
        ''' window.
        ''' </summary>
        Public Sub New(ByVal Answer As Action(Of Form), Optional ByVal TimeoutMs As Integer = 10000)
            mAnswer = Answer
            mDeadline = DateTime.Now.AddMilliseconds(TimeoutMs)
            AddHandler mTimer.Tick, AddressOf OnTick
            mTimer.Start()
        End Sub

        Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
            ' ToList takes a snapshot, so that forms opening or closing during the loop cannot
            ' change the collection being enumerated.
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If f.Modal AndAlso f.Visible AndAlso mKnown.Add(f) Then
                    ' Only a form whose class has a private instance field named msgbox_text adds
                    ' to Messages; other modal forms, such as the station editor, are answered
                    ' without adding anything.
                    Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text IsNot Nothing Then Messages.Add(CStr(text.GetValue(f)))
                    ' Posted, so that a window the answer opens runs its own loop outside this tick.
                    f.BeginInvoke(mAnswer, f)
                End If
            Next
            ' This runs on every tick after the deadline: each form not in the start snapshot,
            ' modal or not, is given Cancel and closed, which ends any ShowDialog still waiting.
            If DateTime.Now > mDeadline Then
                TimedOut = True
                For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) Not mStartForms.Contains(x)).ToList()
                    f.DialogResult = DialogResult.Cancel
                    f.Close()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Stopping the timer ends all answering, so a driver must stay undisposed until the last
        ''' click that opens a modal window has returned.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            mTimer.Stop()
            mTimer.Dispose()
        End Sub
    End Class

    ''' <summary>Clicks the message box button that gives Result (or answers Result without it).</summary>
    Private Shared Sub Press(ByVal Box As Form, ByVal Result As DialogResult)
        ' The & mnemonic marker is removed before comparing with the enum name, so
        ' DialogResult.Yes matches a button captioned &Yes; a box without such a button is ended
        ' by setting its DialogResult directly.
        Dim button As Button = Box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = Result.ToString())
        If button IsNot Nothing Then
            button.PerformClick()
        Else
            Box.DialogResult = Result
        End If
    End Sub

    ''' <summary>A user's click on a control that is not a button (its Click event).</summary>
    Private Shared Sub ClickOn(ByVal c As Control)
        ' OnClick is protected, so it is called through reflection; this raises Click as a user's
        ' click would, with no mouse or focus involved.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    Private Shared Sub SelectStation(ByVal Dialog As frmEditStations, ByVal Name As String)
        ' Single throws when no item, or more than one, has this text; the item is selected and
        ' then Click is raised, so the dialog sees the selection as a user would make it.
        Dim item As ListViewItem = Dialog.LvwStations.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = Name)
        item.Selected = True
        ClickOn(Dialog.LvwStations)
    End Sub

    Private Shared Function StationsCatalog() As String
        Dim catalog As String = TestDatabase.NewCatalog("Dialogs")
        TestDatabase.Execute(catalog, "INSERT INTO Stations VALUES ('ST1', 'Paint line', '127.0.0.2', NULL); INSERT INTO Stations VALUES ('ST2', 'Inspection', '127.0.0.3', 'INSP')")
        ' Connects the instance that GetInstance returns to the new catalog before any dialog is
        ' created.
        Assert.True(DBManager.GetInstance().Connect(TestDatabase.ConnectionString(catalog)))
        Return catalog
    End Function

    <Fact>
    Public Sub AddEditAndDeleteReachTheStationsTable()
        Dim catalog As String = StationsCatalog()
        Dim savedOrder As String = Settings.StationViewOrder
        ' With the saved order empty, the list is expected to show the table's order, which the
        ' check of index 2 below relies on.
        Settings.StationViewOrder = ""
        Try
            Using dialog As New frmEditStations()
                dialog.Show()
                ' Created after dialog.Show(), so the stations dialog is in the start snapshot; a
                ' modal window that is not an editor can only be the delete question here and is
                ' answered Yes.
                Using driver As New ModalDriver(Sub(f)
                                                    Dim editor As frmEditStation = TryCast(f, frmEditStation)
                                                    If editor Is Nothing Then Press(f, DialogResult.Yes) : Return
                                                    If editor.NameTextBox.Enabled Then
                                                        editor.NameTextBox.Text = "ST4"
                                                        editor.IPAddressTextBox.Text = "127.0.0.4"
                                                    End If
                                                    editor.DescriptionTextBox.Text = If(editor.NameTextBox.Enabled, "Bench", "Final check")
                                                    editor.OkButton.PerformClick()
                                                End Sub)
                    ' The editor is modal, so PerformClick returns only after the driver has
                    ' filled it in and pressed OK, and the row can be queried at once; Cast(Of
                    ' String) needs all three columns to be text.
                    dialog.BtnNew.PerformClick()
                    Assert.Equal({"ST4", "Bench", "127.0.0.4"}, TestDatabase.Query(catalog, "SELECT stname, description, dbcode FROM Stations WHERE stname = 'ST4'").Single().Cast(Of String)().ToArray())
                    ' ST4 follows ST1 and ST2 at index 2.
                    Assert.Equal("ST4", dialog.LvwStations.Items(2).Text)

                    ' ST2 has an alias, which the edit keeps.
                    SelectStation(dialog, "ST2")
                    dialog.BtnEdit.PerformClick()
                    Assert.Equal({"Final check", "127.0.0.3", "INSP"}, TestDatabase.Query(catalog, "SELECT description, dbcode, alias FROM Stations WHERE stname = 'ST2'").Single().Cast(Of String)().ToArray())

                    SelectStation(dialog, "ST4")
                    ' The confirmation box is answered Yes by the driver; afterwards the row is
                    ' gone and the list holds ST1, ST2 in that order.
                    dialog.BtnDelete.PerformClick()
                    Assert.Empty(TestDatabase.Query(catalog, "SELECT * FROM Stations WHERE stname = 'ST4'"))
                    Assert.Equal({"ST1", "ST2"}, dialog.LvwStations.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                    Assert.False(driver.TimedOut)
                    ' The editor windows add nothing to Messages, so the only recorded text is the
                    ' delete question.
                    Assert.Equal({"Are you sure you want to delete the station ST4?"}, driver.Messages)
                End Using
                dialog.Close()
            End Using
        Finally
            Settings.StationViewOrder = savedOrder
            Settings.Save()
        End Try
    End Sub

    <Fact>
    Public Sub EditStationRefusesAMissingNameABadAddressDuplicatesAndAnEmptyAlias()
        Dim existing As New List(Of StationConfig) From {New StationConfig With {.Name = "ST1", .Description = "", .IPAddress = "127.0.0.2"}}
        ' The editor is shown without a modal loop, so only the warning boxes it opens are modal;
        ' every one of them is answered OK.
        Using editor As New frmEditStation(Nothing, existing), driver As New ModalDriver(Sub(f) Press(f, DialogResult.OK))
            editor.Show()
            ' Required name and IPv4 address: OK follows the latest check.
            Assert.False(editor.OkButton.Enabled)
            editor.IPAddressTextBox.Text = "127.0.0.9"
            ' A name of one space counts as missing: OK stays disabled even though the address is
            ' valid.
            editor.NameTextBox.Text = " "
            Assert.False(editor.OkButton.Enabled)
            editor.NameTextBox.Text = "ST9"
            Assert.True(editor.OkButton.Enabled)
            editor.DescriptionTextBox.Text = "Bench"
            ' 300 is outside the IPv4 octet range, so OK turns off again although the name is
            ' valid: the button follows the latest check, not the first.
            editor.IPAddressTextBox.Text = "300.1.1.1"
            Assert.False(editor.OkButton.Enabled)

            ' Duplicate name, then duplicate address: refused with a warning, the dialog stays.
            editor.NameTextBox.Text = "ST1"
            editor.IPAddressTextBox.Text = "127.0.0.9"
            ' Each warning box is modal on this thread, so PerformClick returns only after the
            ' driver has pressed OK on it.
            editor.OkButton.PerformClick()
            editor.NameTextBox.Text = "ST9"
            editor.IPAddressTextBox.Text = "127.0.0.2"
            editor.OkButton.PerformClick()
            ' The alias box ticked with no alias: refused; with an alias: accepted.
            editor.IPAddressTextBox.Text = "127.0.0.9"
            editor.EnableAliasCheckBox.Checked = True
            editor.OkButton.PerformClick()
            ' Visible still True shows that the refused OK left the editor open.
            Assert.True(editor.Visible)
            editor.AliasNameTextBox.Text = "A9"
            editor.OkButton.PerformClick()

            Assert.False(driver.TimedOut)
            ' Exactly one box per refusal, in order; the address warning is formatted with the
            ' clashing address and the name being typed, ST9, not with the owner ST1.
            Assert.Equal({String.Format(Global.My.Resources.Resources.EDIT_STATION_EXIST_MESSAGE, "ST1"),
                          String.Format(Global.My.Resources.Resources.EDIT_STATION_EXIST_IP_MESSAGE, "127.0.0.2", "ST9"),
                          Global.My.Resources.Resources.STATION_ALIAS_EMPTY}, driver.Messages)
            Assert.Equal(DialogResult.OK, editor.DialogResult)
            ' GetDBCode gives the address, as the dbcode column did in the table test above.
            Assert.Equal({"ST9", "Bench", "127.0.0.9", "A9"}, {editor.StnConfig.Name, editor.StnConfig.Description, editor.StnConfig.GetDBCode(), editor.StnConfig.StationAlias})
        End Using
    End Sub

    <Fact>
    Public Sub TheOrderSavedByEditStationsIsReadBackByTheMainList()
        ' A third station, ST3, is added to the catalog that StationsCatalog creates and connects.
        TestDatabase.Execute(StationsCatalog(), "INSERT INTO Stations VALUES ('ST3', 'Spare', '127.0.0.4', NULL)")
        Dim savedOrder As String = Settings.StationViewOrder
        Settings.StationViewOrder = ""
        Try
            ' main is constructed but not shown, so the only modal window expected is the stations
            ' dialog that the menu item opens, and the answer casts it to frmEditStations.
            Using main As New frmMain(), driver As New ModalDriver(Sub(f)
                                                                      Dim dialog As frmEditStations = DirectCast(f, frmEditStations)
                                                                      SelectStation(dialog, "ST3")
                                                                      ' Two moves upward take ST3 from the bottom to the
                                                                      ' top: ST1 ST2 ST3 becomes ST1 ST3 ST2, then ST3 ST1
                                                                      ' ST2.
                                                                      dialog.BtnMoveUp.PerformClick()
                                                                      dialog.BtnMoveUp.PerformClick()
                                                                      dialog.BtnClose.PerformClick()
                                                                  End Sub)
                For Each name As String In {"ST1", "ST2", "ST3"}
                    ' The main list is filled by hand, in table order, so the reordering can only
                    ' come from the setting the dialog saves.
                    main.StationList.Items.Add(New ListViewItem(name))
                Next
                main.mnuToolsEditStations.PerformClick()

                Assert.False(driver.TimedOut)
                ' The saved order is the names joined by tab characters.
                Assert.Equal("ST3" & vbTab & "ST1" & vbTab & "ST2", Settings.StationViewOrder)
                ' After the dialog closes, the main list has been rearranged to match the saved
                ' order.
                Assert.Equal({"ST3", "ST1", "ST2"}, main.StationList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
            End Using
        Finally
            Settings.StationViewOrder = savedOrder
            Settings.Save()
        End Try
    End Sub

    <Fact>
    Public Sub OptionsOkSavesAChangedStringAfterTheQuestionAndCancelSavesNothing()
        Dim saved As String = Settings.CabineTRACKSqlConnectionString
        Dim changed As String = TestDatabase.ConnectionString("Options")
        Try
            Using options As New frmOptions()
                options.Show()
                options.CabineTrackDbConnStrTextBox.Text = changed
                ' There is no driver in this block, so Cancel must not open any modal window, or
                ' the test would wait forever; nothing may be saved.
                options.CancelButton.PerformClick()
            End Using
            Assert.Equal(saved, Settings.CabineTRACKSqlConnectionString)

            ' The boxes are answered in the order they appear: the first question gets No, the
            ' second Yes.
            Dim answers As New Queue(Of DialogResult)({DialogResult.No, DialogResult.Yes})
            Using options As New frmOptions(), driver As New ModalDriver(Sub(f) Press(f, answers.Dequeue()))
                options.Show()
                options.CabineTrackDbConnStrTextBox.Text = changed
                ' Node 2 is the snapshot and export node; after No, the dialog must come back to
                ' the database panel, which the check below confirms.
                options.OptionsTreeView.SelectedNode = options.OptionsTreeView.Nodes(2)
                options.OkButton.PerformClick()
                ' No: nothing saved, and the database node is shown again.
                Assert.Equal(saved, Settings.CabineTRACKSqlConnectionString)
                Assert.True(options.PanelDatabase.Visible)
                ' The second OK is answered Yes, and the changed string is saved once the dialog
                ' has closed.
                options.OkButton.PerformClick()
                Assert.False(driver.TimedOut)
                Assert.Equal(2, driver.Messages.Count)
            End Using
            Assert.Equal(changed, Settings.CabineTRACKSqlConnectionString)
        Finally
            Settings.CabineTRACKSqlConnectionString = saved
            Settings.Save()
        End Try
    End Sub

    <Fact>
    Public Sub OptionsTestReportsSuccessOrTheSqlExceptionMessage()
        Using options As New frmOptions(), driver As New ModalDriver(Sub(f) Press(f, DialogResult.OK))
            options.Show()
            options.OptionsTreeView.SelectedNode = options.OptionsTreeView.Nodes("tvwpnlDatabase")
            options.CabineTrackDbConnStrTextBox.Text = TestDatabase.ConnectionString("Options")
            ' A successful test is recorded as a box with empty text; the wrong password gives a
            ' box carrying the SqlException text.
            options.TestCabineTrackDbConnStrButton.PerformClick()
            options.CabineTrackDbConnStrTextBox.Text = TestDatabase.ConnectionString("Options", "wrong")
            options.TestCabineTrackDbConnStrButton.PerformClick()

            Assert.False(driver.TimedOut)
            Assert.Equal(2, driver.Messages.Count)
            Assert.Equal("", driver.Messages(0))
            Assert.Contains("Login failed", driver.Messages(1))
        End Using
    End Sub

    <Fact>
    Public Sub ProductionDataShowsTestsAndSavesItsThreeStrings()
        Dim saved As String() = {Settings.RFIDExportSqlConnectionString, Settings.SnapshotSrcSqlConnectionString, Settings.SnapshotDstSqlConnectionString}
        Try
            Settings.RFIDExportSqlConnectionString = TestDatabase.ConnectionString("Export")
            Settings.SnapshotSrcSqlConnectionString = TestDatabase.ConnectionString("Production")
            ' Only the destination string carries the wrong password, so only its Test button can
            ' fail.
            Settings.SnapshotDstSqlConnectionString = TestDatabase.ConnectionString("Snapshot", "wrong")
            Using options As New frmOptions(), driver As New ModalDriver(Sub(f) Press(f, DialogResult.OK))
                options.Show()
                options.OptionsTreeView.SelectedNode = options.OptionsTreeView.Nodes("tvwpnlSnapShotExportDB")
                ' On Show, the three boxes are loaded from the settings.
                Assert.Equal({Settings.RFIDExportSqlConnectionString, Settings.SnapshotSrcSqlConnectionString, Settings.SnapshotDstSqlConnectionString},
                             {options.RfidExportDbConnStrTextBox.Text, options.SnapshotSrcConnStrTextBox.Text, options.SnapshotDstConnStrTextBox.Text})
                ' Only the destination string has the wrong password.
                options.TestSnapshotDstConnStrButton.PerformClick()
                options.SnapshotSrcConnStrTextBox.Text = TestDatabase.ConnectionString("Edited")
                ' The edited source string is saved with no question box, since Messages holds
                ' only the single failed-test box.
                options.OkButton.PerformClick()
                Assert.False(driver.TimedOut)
                Assert.Contains("Login failed", driver.Messages.Single())
            End Using
            Assert.Equal(TestDatabase.ConnectionString("Edited"), Settings.SnapshotSrcSqlConnectionString)
        Finally
            Settings.RFIDExportSqlConnectionString = saved(0)
            Settings.SnapshotSrcSqlConnectionString = saved(1)
            Settings.SnapshotDstSqlConnectionString = saved(2)
            Settings.Save()
        End Try
    End Sub

    <Fact>
    Public Sub EachOptionsNodeShowsItsPanel()
        Using options As New frmOptions()
            options.Show()
            ' The panels are listed in node order, so node i must show panel i alone.
            Dim panels As Panel() = {options.PanelGeneral, options.PanelDatabase, options.PanelSnapshotExport}
            For i As Integer = 0 To 2
                options.OptionsTreeView.SelectedNode = options.OptionsTreeView.Nodes(i)
                ' Exactly one panel is visible for each node, and the label takes the node's text.
                Assert.Equal({i}, Enumerable.Range(0, 3).Where(Function(p) panels(p).Visible).ToArray())
                Assert.Equal(options.OptionsTreeView.Nodes(i).Text, options.OptionNameLabel.Text)
            Next
        End Using
    End Sub

End Class

Imports CabineTRACK_Host_App
Imports RenleTro

''' <summary>The data snapshot: listed tables copied from a source database to a destination database.</summary>
Public Class SnapshotTests

    ''' <summary>
    ''' Both catalogs get the same Parts schema; the tests vary only which tables and rows each side
    ''' holds.
    ''' </summary>
    Private Const PartsTable As String = "CREATE TABLE Parts (PartId INTEGER, PartName NVARCHAR(40), Qty INTEGER)"

    ''' <summary>
    ''' Reads Parts in PartId order and joins each row's columns with '|', so a NULL column shows as
    ''' an empty field: (2, 'Panel', NULL) is expected as "2|Panel|".
    ''' </summary>
    Private Shared Function Rows(ByVal Catalog As String) As String()
        Return TestDatabase.Query(Catalog, "SELECT PartId, PartName, Qty FROM Parts ORDER BY PartId").
            Select(Function(r) String.Join("|", r)).ToArray()
    End Function

    <Fact>
    Public Sub ARoundReplacesTheDestinationRowsAndARequestCopiesChangesAtOnce()
        Dim src As String = TestDatabase.NewCatalog("SnapSrc")
        Dim dst As String = TestDatabase.NewCatalog("SnapDst")
        TestDatabase.Execute(src, PartsTable & "; INSERT INTO Parts VALUES (1, 'Door', 4); INSERT INTO Parts VALUES (2, 'Panel', NULL)")
        TestDatabase.Execute(dst, PartsTable & "; INSERT INTO Parts VALUES (9, 'Old', 1)")

        ' Row 9 exists only at the destination, and the first expected result lacks it, so a round
        ' replaces the table's rows instead of merging them.
        Dim manager As New DataSnapshotManager(TestDatabase.ConnectionString(src), TestDatabase.ConnectionString(dst), New List(Of String) From {"Parts"})
        manager.Start()
        Try
            ' The first round runs at start.
            Assert.True(TestDatabase.WaitUntil(Function() Rows(dst).SequenceEqual({"1|Door|4", "2|Panel|"})))

            TestDatabase.Execute(src, "UPDATE Parts SET Qty = 5 WHERE PartId = 1; DELETE FROM Parts WHERE PartId = 2")
            manager.PerformDataSnapshotNow()
            Assert.True(TestDatabase.WaitUntil(Function() Rows(dst).SequenceEqual({"1|Door|5"})))
            ' A request is served once: the next change waits for the next round.
            TestDatabase.Execute(src, "UPDATE Parts SET Qty = 6 WHERE PartId = 1")
            ' WaitUntil with a 1000 ms limit must come back False: for that second the destination
            ' keeps Qty 5, so the earlier request did not bring on another round.
            Assert.False(TestDatabase.WaitUntil(Function() Not Rows(dst).SequenceEqual({"1|Door|5"}), 1000))
        Finally
            manager.Stop()
            ' After Stop, WaitForExit has to report the manager finished within 5000 ms, or the
            ' test fails.
            Assert.True(manager.WaitForExit(5000))
        End Try
    End Sub

    <Fact>
    Public Sub ATableMissingAtTheDestinationIsLoggedAndTheOthersAreCopied()
        Dim src As String = TestDatabase.NewCatalog("SnapSrc")
        Dim dst As String = TestDatabase.NewCatalog("SnapDst")
        TestDatabase.Execute(src, PartsTable & "; INSERT INTO Parts VALUES (1, 'Door', 4); CREATE TABLE OnlyAtSource (X INTEGER)")
        TestDatabase.Execute(dst, PartsTable)
        ' The Info-level log goes to a new temp file, so the assertions below read only what this
        ' test logged; the Finally removes the listener so later tests don't write to it.
        Dim text As New TextLogListener(Logger.LogLevel.Info, Path.Combine(Path.GetTempPath(), "host-tests-log-" & Guid.NewGuid().ToString("N")))
        Logger.AddListener(text)
        Try
            Dim manager As New DataSnapshotManager(TestDatabase.ConnectionString(src), TestDatabase.ConnectionString(dst), New List(Of String) From {"OnlyAtSource", "Parts"})

            ' Called directly, without Start, and checked at once; False is expected because one
            ' listed table fails, yet Parts is still copied and logged.
            Assert.False(manager.GetTableSnapshots())

            Assert.Equal({"1|Door|4"}, Rows(dst))
            Dim log As String = File.ReadAllText(text.FilePath)
            Assert.Contains("Failed to Copy Table: ONLYATSOURCE", log)
            Assert.Contains("1 rows of PARTS copied", log)
        Finally
            Logger.RemoveListener(text)
        End Try
    End Sub

End Class

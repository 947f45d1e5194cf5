Imports CabineTRACK_Host_App
Imports RenleTro

''' <summary>The station database: the stations at start, the event log, and its error paths.</summary>
Public Class DatabaseTests

    ''' <summary>
    ''' Asserts that Connect answered True, so an unreachable catalog fails the test here rather
    ''' than at its first query; the instance that GetInstance returns is handed back connected.
    ''' </summary>
    Private Shared Function ConnectedManager(ByVal Catalog As String) As DBManager
        Dim db As DBManager = DBManager.GetInstance()
        Assert.True(db.Connect(TestDatabase.ConnectionString(Catalog)))
        Return db
    End Function

    <Fact>
    Public Sub StationsOfTheTableAreListed()
        Dim catalog As String = TestDatabase.NewCatalog("Stations")
        Dim db As DBManager = ConnectedManager(catalog)
        ' Rows go in through TestDatabase, not through the manager, so the listing is checked
        ' against data the manager did not write; ST1 has a NULL alias and ST2 the alias INSP.
        TestDatabase.Execute(catalog, "INSERT INTO Stations VALUES ('ST1', 'Paint line', '127.0.0.2', NULL); INSERT INTO Stations VALUES ('ST2', 'Inspection', '127.0.0.3', 'INSP')")

        Dim stations As List(Of StationConfig) = db.GetStationList()

        ' Names are sorted before comparing, so the test holds whatever order GetStationList
        ' returns them in.
        Assert.Equal({"ST1", "ST2"}, stations.Select(Function(s) s.Name).OrderBy(Function(n) n).ToArray())
        Dim st2 As StationConfig = stations.Single(Function(s) s.Name = "ST2")
        Assert.Equal("Inspection", st2.Description)
        Assert.Equal("127.0.0.3", st2.IPAddress)
        Assert.Equal("INSP", st2.StationAlias)
        Assert.True(db.TestConnection())
    End Sub

    <Fact>
    Public Sub AnErrorMessageBecomesAnEventLogRowAndOthersGoToTheTextLog()
        Dim catalog As String = TestDatabase.NewCatalog("EventLog")
        ConnectedManager(catalog)
        Dim textFolder As String = Path.Combine(Path.GetTempPath(), "host-tests-log-" & Guid.NewGuid().ToString("N"))
        Dim text As New TextLogListener(Logger.LogLevel.Info, textFolder)
        ' The listener as the main window makes it, written to directly: listeners that earlier tests
        ' left on the shared Logger would also write to this database.
        Dim listener As New DBEventLogger(Logger.LogLevel.Error, text)
        ' The argument 7 must be formatted into the text before it is stored, since the row is
        ' expected to read Reader 7 failed.
        listener.Write(DateTime.Now, Logger.LogLevel.Error, "Reader {0} failed", 7)
        listener.Write(DateTime.Now, Logger.LogLevel.Info, "Station ST1 on line.")

        ' The LIKE filter keeps only this test's error rows, and Assert.Single then proves that
        ' one Error write gives exactly one row.
        Dim rows As List(Of Object()) = TestDatabase.Query(catalog, "SELECT timestamp, level, message FROM EventLog WHERE message LIKE 'Reader%'")
        Assert.Single(rows)
        Assert.Equal("Error", rows(0)(1))
        Assert.Equal("Reader 7 failed", rows(0)(2))
        Assert.IsType(Of DateTime)(rows(0)(0))
        Dim textLog As String = File.ReadAllText(text.FilePath)
        Assert.Contains("Station ST1 on line.", textLog)
        ' An Error written to the database is not copied to the text log, while the Info message,
        ' which is below the listener's Error level, goes there.
        Assert.DoesNotContain("Reader 7 failed", textLog)

        ' A row that can't be written goes to the text log instead.
        TestDatabase.Execute(catalog, "DROP TABLE EventLog")
        ' With the table gone, Write must not throw; the message has to reach the text log
        ' instead.
        listener.Write(DateTime.Now, Logger.LogLevel.Error, "Reader {0} lost", 8)
        Assert.Contains("Reader 8 lost", File.ReadAllText(text.FilePath))
    End Sub

    <Fact>
    Public Sub AWrongPasswordIsRefused()
        Dim ex As SqlException = Assert.Throws(Of SqlException)(
            Sub()
                Using connection As New SqlConnection(TestDatabase.ConnectionString("Stations", "wrong"))
                    connection.Open()
                End Using
            End Sub)
        Assert.Contains("Login failed", ex.Message)
        ' The same bad password given through the manager answers False rather than throwing.
        Assert.False(DBManager.GetInstance().Connect(TestDatabase.ConnectionString("Stations", "wrong")))
    End Sub

    <Fact>
    Public Sub ASqlErrorSurfacesAsSqlExceptionAndTheManagerKeepsItsConnection()
        Dim catalog As String = TestDatabase.NewCatalog("Errors")
        Dim db As DBManager = ConnectedManager(catalog)

        ' Function is used because ExecuteNonQuery returns a value; the manager lets the
        ' SqlException through and still reports itself connected afterwards.
        Dim ex As SqlException = Assert.Throws(Of SqlException)(Function() db.ExecuteNonQuery("INSERT INTO NoSuchTable VALUES (1)"))
        Assert.Contains("NoSuchTable", ex.Message)
        Assert.True(db.IsConnected)

        ' The manager's own error paths: a failed statement answers False without throwing.
        Dim station As New StationConfig With {.Name = "ST1", .Description = "", .IPAddress = "127.0.0.2"}
        Assert.True(db.AddStation(station, 0))
        ' The second add of the same name must answer False.
        Assert.False(db.AddStation(station, 0))
        TestDatabase.Execute(catalog, "DROP TABLE Stations")
        ' With the Stations table dropped, the listing gives an empty list, and the update and
        ' delete below answer False; none of them throws.
        Assert.Empty(db.GetStationList())
        Assert.False(db.UpdateStation(station))
        Assert.False(db.DeleteStation("ST1"))
        Assert.True(db.IsConnected)
    End Sub

End Class

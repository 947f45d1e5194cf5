Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports CabineTRACK_Host_App
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.Lordezo
Imports RenleTro.NAAP
Imports RenleTro.Threading

''' <summary>Stations: both protocols, their messages in the station service, the stored reads and the e-mail.</summary>
Public Class StationTests
    Implements IClassFixture(Of StationTests.RunningHost)

    ''' <summary>
    ''' One RunningHost is shared by every test of this class through xUnit's IClassFixture; its
    ''' queues keep growing across tests, so tests compare against counts taken beforehand.
    ''' </summary>
    Private ReadOnly host As RunningHost

    Public Sub New(ByVal Host As RunningHost)
        Me.host = Host
    End Sub

    Private Const TagId As String = "30123456789ABCDEF0123456"

    ''' <summary>
    ''' Builds the XML a station sends for one read; reader 1, antenna 2 and group G7 are what the
    ''' stored observation test expects back in the database.
    ''' </summary>
    Private Shared Function TagData(ByVal StationName As String) As String
        Return "<TAGDATA><TAGID>" & TagId & "</TAGID><Age_Millis>250</Age_Millis><StationName>" & StationName &
               "</StationName><ReaderId>1</ReaderId><Antenna>2</Antenna><ObsType>Read</ObsType><GroupId>G7</GroupId></TAGDATA>"
    End Function

    ''' <summary>
    ''' Boolean.ToString gives "True" or "False", lowered here to the true and false the ENVIRON
    ''' values are written in.
    ''' </summary>
    Private Shared Function Environs(ByVal Enabled As Boolean, ByVal Running As Boolean, ByVal ReaderOnLine As Boolean) As String
        Return String.Format("<ENVIRONS><ENVIRON name=""uptime"">00:12:00</ENVIRON><ENVIRON name=""isEnabled"">{0}</ENVIRON><ENVIRON name=""isRunning"">{1}</ENVIRON><ENVIRON name=""reader.isOnLine"">{2}</ENVIRON></ENVIRONS>",
                             Enabled.ToString().ToLower(), Running.ToString().ToLower(), ReaderOnLine.ToString().ToLower())
    End Function

    ''' <summary>
    ''' Frame is "&lt;DATA&gt;", the sequence number, '&gt;', the payload length in characters,
    ''' '&lt;', then the payload; XmlPacket(7, "&lt;STATUS/&gt;") gives
    ''' "&lt;DATA&gt;7&gt;9&lt;&lt;STATUS/&gt;", a 10-byte header plus 9 payload bytes, with ASCII
    ''' keeping one byte per character.
    ''' </summary>
    Private Shared Function XmlPacket(ByVal Seq As Integer, ByVal Payload As String) As Byte()
        Return Encoding.ASCII.GetBytes("<DATA>" & Seq & ">" & Payload.Length & "<" & Payload)
    End Function

    ''' <summary>Reads what the host sends until the text holds every expected part, or 10 s pass.</summary>
    Private Shared Function ReadUntil(ByVal Stream As NetworkStream, ByVal ParamArray Expected() As String) As String
        Dim text As New StringBuilder
        Dim buffer(1023) As Byte
        ' Read waits at most 500 ms; the IOException it throws on timeout is swallowed below so
        ' the loop can recheck the 10 s deadline and the expected parts.
        Stream.ReadTimeout = 500
        Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
        While DateTime.Now < deadline AndAlso Not Expected.All(Function(e) text.ToString().Contains(e))
            Try
                Dim count As Integer = Stream.Read(buffer, 0, buffer.Length)
                ' A zero-byte read means the host closed the connection; whatever arrived so far,
                ' possibly nothing, is returned.
                If count = 0 Then Exit While
                text.Append(Encoding.ASCII.GetString(buffer, 0, count))
            Catch ex As IOException
            End Try
        End While
        Return text.ToString()
    End Function

    <Fact>
    Public Sub XmlPacketsAreParsedAcrossReadsAcknowledgedAndBadOnesDropped()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim received As New ConcurrentQueue(Of String)
        Using client As New TcpClient()
            client.Connect(IPAddress.Loopback, CType(listener.LocalEndpoint, IPEndPoint).Port)
            Dim comm As New StationCommXml(listener.AcceptSocket())
            ' Only one connection is needed, so the listener stops right after accepting it; the
            ' accepted socket is handed to StationCommXml.
            listener.Stop()
            AddHandler comm.DataReceived, Sub(sender, data) received.Enqueue(data)
            comm.Start()
            Try
                Dim stream As NetworkStream = client.GetStream()
                Dim packet As Byte() = XmlPacket(7, "<STATUS/>")
                ' The first 10 bytes are exactly the header "<DATA>7>9<" and the payload follows
                ' 200 ms later, so the parser has to hold a header across separate reads.
                stream.Write(packet, 0, 10)
                stream.Flush()
                Thread.Sleep(200)
                stream.Write(packet, 10, packet.Length - 10)
                ' Declares length 1 but has 'x' where '<' should follow the length; no ack for 8
                ' and no payload from it are expected, and the packets behind it must still parse.
                Dim bad As Byte() = Encoding.ASCII.GetBytes("<DATA>8>1x" & vbLf)
                stream.Write(bad, 0, bad.Length)
                ' A one-byte payload, then a packet right behind it.
                Dim good As Byte() = XmlPacket(9, "abc").Concat(XmlPacket(10, "x")).Concat(XmlPacket(11, "def")).ToArray()
                stream.Write(good, 0, good.Length)

                ' Waits until acks for packets 7, 9 and 11 are all seen; the text between HOST_ACK
                ' and each sequence number is asserted exactly as written.
                Dim acks As String = ReadUntil(stream, "<HOST_ACK>65>1<7", "<HOST_ACK>65>1<9", "<HOST_ACK>65>2<11")
                Assert.Contains("<HOST_ACK>65>1<7", acks)
                Assert.Contains("<HOST_ACK>65>1<9", acks)
                Assert.Contains("<HOST_ACK>65>2<11", acks)
                Assert.DoesNotContain("<HOST_ACK>65>1<8", acks)
                Assert.True(TestDatabase.WaitUntil(Function() received.Count >= 4))
                ' The four payloads arrive in send order, the split one first and the bad packet 8
                ' absent.
                Assert.Equal({"<STATUS/>", "abc", "x", "def"}, received.ToArray())
            Finally
                comm.Shutdown()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NaapMessageOnChannelOneIsAnsweredAndHandedOn()
        Dim listener As New Listener(IPAddress.Loopback, 0)
        listener.Listen()
        ' The accept is begun before the station connects; EndAcceptSession below waits until the
        ' session is accepted.
        Dim pending As IAsyncResult = listener.BeginAcceptSession(Nothing, Nothing)
        Dim station As Session = Session.Connect(IPAddress.Parse("127.0.0.3"), CType(listener.Server.LocalEndPoint, IPEndPoint))
        Dim comm As New StationCommNAAPv2(listener.EndAcceptSession(pending))
        Dim received As New ConcurrentQueue(Of String)
        AddHandler comm.DataReceived, Sub(sender, data) received.Enqueue(data)
        comm.Start()
        Try
            Assert.Equal("127.0.0.3", comm.RemoteIPAddress)
            Dim reply As New Reply()
            ' SendMSG must return True with a reply payload, and the same message must also be
            ' raised through DataReceived.
            Assert.True(station.StartChannel(1).SendMSG("<STATUS/>", reply))
            Assert.NotNull(reply.Payload)
            Assert.True(TestDatabase.WaitUntil(Function() received.Count = 1))
            Assert.Equal("<STATUS/>", received.Single())
        Finally
            station.Close()
            comm.Shutdown()
            listener.StopListening()
        End Try
    End Sub

    ''' <summary>
    ''' The station service as frmMain starts it, on free ports, with two stations in its database:
    ''' started once for these tests, as the program starts it once.
    ''' </summary>
    Public NotInheritable Class RunningHost
        Implements IDisposable

        ''' <summary>
        ''' Field initializers run before the constructor body, so both catalogs exist when it
        ''' inserts the stations and connects the two database singletons.
        ''' </summary>
        Public ReadOnly Catalog As String = TestDatabase.NewCatalog("Host")
        Public ReadOnly ExportCatalog As String = TestDatabase.NewCatalog("Export")
        ''' <summary>
        ''' XML stations connect to Port + 1 (see ConnectXml); NAAP sessions connect to Port itself.
        ''' </summary>
        Public ReadOnly Port As Integer
        Public ReadOnly Watcher As SystemManager = SystemManager.GetInstance()
        Public ReadOnly StatusChanges As New ConcurrentQueue(Of String)
        Public ReadOnly ConnectionChanges As New ConcurrentQueue(Of String)
        Public ReadOnly Added As New ConcurrentQueue(Of String)

        Public Sub New()
            TestDatabase.Execute(Catalog, "INSERT INTO Stations VALUES ('ST1', 'Paint line', '127.0.0.2', NULL); INSERT INTO Stations VALUES ('ST2', 'Inspection', '127.0.0.3', 'INSP')")
            DBManager.GetInstance().Connect(TestDatabase.ConnectionString(Catalog))
            RFIDExportDBManager.GetInstance().Connect(TestDatabase.ConnectionString(ExportCatalog))
            Port = FreePortPair()
            App.Configuration.ListenPort = Port
            AddHandler Watcher.StationAdded, AddressOf OnAdded
            AddHandler Watcher.StationStatusChanged, AddressOf OnStatus
            AddHandler Watcher.StationConnectionStatusChanged, AddressOf OnConnection
            Watcher.Start()
            ' The constructor doesn't return until the watcher has added both database stations,
            ' so no test starts before they are known.
            Assert.True(TestDatabase.WaitUntil(Function() Added.Count >= 2))
        End Sub

        Private Sub OnAdded(ByVal StnInfo As StationInfo)
            Added.Enqueue(StnInfo.Name)
        End Sub

        Private Sub OnStatus(ByVal StnInfo As StationInfo)
            ' Recorded as name, enabled, running, reader on line; Environs(True, False, True) from
            ' ST2 shows up as "ST2 True False True".
            StatusChanges.Enqueue(String.Format("{0} {1} {2} {3}", StnInfo.Name, StnInfo.StnStatus.IsEnabled, StnInfo.StnStatus.IsRunning, StnInfo.StnStatus.ReaderIsOnLine))
        End Sub

        Private Sub OnConnection(ByVal StnInfo As StationInfo)
            ' "ST2 True" is expected while a session is open and "ST2 False" after it closes.
            ConnectionChanges.Enqueue(StnInfo.Name & " " & StnInfo.IsEnabled)
        End Sub

        ''' <summary>
        ''' Binds port 0 to get a free port from the system, releases it, then tries binding port +
        ''' 1; if that is taken the SocketException starts another attempt, and after 20 failed
        ''' attempts the function throws.
        ''' </summary>
        Public Shared Function FreePortPair() As Integer
            For attempt As Integer = 1 To 20
                Dim probe As New TcpListener(IPAddress.Any, 0)
                probe.Start()
                Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
                probe.Stop()
                Try
                    Dim nextPort As New TcpListener(IPAddress.Any, port + 1)
                    nextPort.Start()
                    nextPort.Stop()
                    Return port
                Catch ex As SocketException
                End Try
            Next
            Throw New InvalidOperationException("No two free ports in a row.")
        End Function

        ''' <summary>An XML socket station connected from its own loopback address.</summary>
        Public Function ConnectXml(ByVal LocalAddress As String) As TcpClient
            Dim client As New TcpClient(New IPEndPoint(IPAddress.Parse(LocalAddress), 0))
            client.Connect(IPAddress.Loopback, Port + 1)
            Return client
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ThreadManager.StopAll(5000, Watcher)
            RemoveHandler Watcher.StationAdded, AddressOf OnAdded
            RemoveHandler Watcher.StationStatusChanged, AddressOf OnStatus
            RemoveHandler Watcher.StationConnectionStatusChanged, AddressOf OnConnection
        End Sub
    End Class

    <Fact>
    Public Sub EnvironsSetTheStationStateAndRaiseTheEvents()
        Dim station As Session = Session.Connect(IPAddress.Parse("127.0.0.3"), New IPEndPoint(IPAddress.Loopback, host.Port))
        Try
            Dim channel As Channel = station.StartChannel(1)
            Assert.True(channel.SendMSG("<STATUS/>", New Reply()))
            Assert.True(channel.SendMSG(Environs(True, False, True), New Reply()))
            Assert.True(TestDatabase.WaitUntil(Function() host.StatusChanges.Contains("ST2 True False True")))
            Assert.Contains("ST2 True", host.ConnectionChanges)
        Finally
            station.Close()
        End Try
        Assert.True(TestDatabase.WaitUntil(Function() host.ConnectionChanges.Contains("ST2 False")))

        ' A station that the database doesn't hold is turned away.
        Using stranger As TcpClient = host.ConnectXml("127.0.0.9")
            Assert.Equal("", ReadUntil(stranger.GetStream(), "<"))
        End Using
    End Sub

    <Fact>
    Public Sub TagDataBecomesAStoredObservationAndAnExportRecord()
        Using station As TcpClient = host.ConnectXml("127.0.0.2")
            Dim stream As NetworkStream = station.GetStream()
            Dim packet As Byte() = XmlPacket(1, TagData("ST1"))
            stream.Write(packet, 0, packet.Length)
            Assert.True(TestDatabase.WaitUntil(Function() TestDatabase.Query(host.ExportCatalog, "SELECT * FROM RFIDExport").Count = 1))
        End Using

        Dim observation As Object() = TestDatabase.Query(host.Catalog, "SELECT tagid, stationname, readerid, antenna, groupid FROM TagObservations").Single()
        Assert.Equal(New Object() {TagId, "ST1", 1, 2, "G7"}, observation)

        ' TagId's fields: mfr 123, plant 45, station 67, serial DEF012, item 3456 (hex).
        Dim export As Object() = TestDatabase.Query(host.ExportCatalog, "SELECT MfrCode, PlantCode, StationId, SerialNumber, ItemNumber, RecordType, ReadLocation, GroupId FROM RFIDExport").Single()
        ' The integers are written as hex literals to line up with the fields named in the comment
        ' above; ItemNumber stays a string.
        Assert.Equal(New Object() {&H123, &H45, &H67, &HDEF012, "3456", "V", "ST112", "G7"}, export)
    End Sub

    <Fact>
    Public Sub AStateChangeMailsTheStationAndTheChangedFields()
        ' The sink is already listening on port 25 before email is enabled, so the host's first
        ' mail finds it.
        Dim mail As Task(Of String) = SmtpSink.ReceiveOne()
        App.Configuration.Email_Enabled = True
        App.Configuration.Email_SMTPServerName = "127.0.0.1"
        App.Configuration.Email_FromAddress = "host@example.com"
        App.Configuration.Email_ToAddress = "operator@example.com"
        ' ST1 closes are counted now because the shared ConnectionChanges queue already holds
        ' those of earlier tests.
        Dim closes As Integer = host.ConnectionChanges.Where(Function(c) c = "ST1 False").Count()
        Try
            Using station As TcpClient = host.ConnectXml("127.0.0.2")
                Dim packet As Byte() = XmlPacket(1, Environs(True, True, False))
                station.GetStream().Write(packet, 0, packet.Length)
                ' Waits up to 15 s for the whole SMTP session to end, which comes with QUIT or
                ' with the host closing the connection.
                Assert.True(mail.Wait(15000))
            End Using
        Finally
            ' Email is switched off again so other tests on the shared host don't try to send
            ' mail.
            App.Configuration.Email_Enabled = False
        End Try
        ' The station's close is seen.
        Assert.True(TestDatabase.WaitUntil(Function() host.ConnectionChanges.Where(Function(c) c = "ST1 False").Count() > closes))
        Dim message As String = mail.Result
        ' The test expects a '*' before the connection, state and activity lines and a space
        ' before the reader line.
        Assert.Contains("Station name: ST1", message)
        Assert.Contains("*Station connection: On line", message)
        Assert.Contains("*Station state: Enabled", message)
        Assert.Contains("*Station activity: Running", message)
        Assert.Contains(" Reader connection: Off line", message)
    End Sub

End Class

''' <summary>Reads kept in files while the databases are down.</summary>
Public Class BackupFileTests

    <Fact>
    Public Sub WithTheDatabasesDownReadsGoToTheBackupAndFallbackFiles()
        Dim down As String = "Data Source=127.0.0.1,1;Initial Catalog=Down;User Id=x;Password=y;Connect Timeout=1"
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        ' Old folders are removed so each Single() below finds only the file this test writes.
        For Each old As String In {"DBLog", "RFIDExport"}
            If Directory.Exists(Path.Combine(folder, old)) Then Directory.Delete(Path.Combine(folder, old), True)
        Next
        DBManager.GetInstance().ConnectionString = down
        RFIDExportDBManager.GetInstance().ConnectionString = down
        ' The stop time is set a day ahead so the RFIDtrace_ file checked below is written; the
        ' Finally moves it back into the past.
        App.Configuration.RFIDExportBackupLogStopTime = DateTime.Now.AddDays(1)
        Try
            Dim observation As New TagObservation("<TAGDATA><TAGID>30123456789ABCDEF0123456</TAGID><StationName>ST1</StationName></TAGDATA>")
            ' Both inserts must return False with the server down, leaving their records in the
            ' files read below.
            Assert.False(DBManager.GetInstance().InsertTagObservation(observation))
            Assert.False(RFIDExportDBManager.GetInstance().InsertRFIDExportRecord(New RFIDExportRecord(observation.Timestamp, CType(observation.TagData, CALVENEX96))))
        Finally
            App.Configuration.RFIDExportBackupLogStopTime = New DateTime(2000, 1, 1)
        End Try

        ' DBLog must hold one tagobservations_*.sql file with the INSERT statement and the tag id
        ' in quotes.
        Dim backup As String = File.ReadAllText(Directory.GetFiles(Path.Combine(folder, "DBLog"), "tagobservations_*.sql").Single())
        Assert.Contains("INSERT INTO TagObservations", backup)
        Assert.Contains("'" & StationTestsTagId & "'", backup)
        Dim exportFiles As String() = Directory.GetFiles(Path.Combine(folder, "RFIDExport"))
        ' RFIDExport must hold one RFIDexport_ file with the INSERT and one RFIDtrace_ file with
        ' the record's text.
        Assert.Contains("INSERT INTO RFIDExport", File.ReadAllText(exportFiles.Single(Function(f) Path.GetFileName(f).StartsWith("RFIDexport_"))))
        Assert.Contains("RFIDExportRecord: [", File.ReadAllText(exportFiles.Single(Function(f) Path.GetFileName(f).StartsWith("RFIDtrace_"))))
    End Sub

    Private Const StationTestsTagId As String = "30123456789ABCDEF0123456"

End Class

' Stand-in for SQL Server for runs and tests: command line entry point.

Module Program
    ''' <summary>SqlServer.exe --port 1433 --data DIR --user LOGIN --password PWD [--schema FILE.sql] [--bind 127.0.0.1]</summary>
    Function Main(args As String()) As Integer
        Dim opts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For i = 0 To args.Length - 2 Step 2
            opts(args(i).TrimStart("-"c)) = args(i + 1)
        Next
        If args.Length Mod 2 <> 0 OrElse Not opts.ContainsKey("data") OrElse Not opts.ContainsKey("user") OrElse Not opts.ContainsKey("password") Then
            Console.Error.WriteLine("usage: SqlServer.exe --port 1433 --data <folder> --user <login> --password <pwd> [--schema <file.sql>] [--bind 127.0.0.1]")
            Return 2
        End If
        Dim value As String = Nothing
        ' Only this one login and password are accepted, where SQL Server checks each login
        ' against the logins it stores.
        Dim server As New TdsServer(If(opts.TryGetValue("port", value), Integer.Parse(value), 1433), opts("data"), opts("user"), opts("password"),
                                    If(opts.TryGetValue("schema", value), value, Nothing))
        server.BindAddress = IPAddress.Parse(If(opts.TryGetValue("bind", value), value, "127.0.0.1"))
        server.Start()
        Console.WriteLine("listening on {0}:{1}", server.BindAddress, server.Port)
        Console.Out.Flush()
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function
End Module

Imports System.Runtime.CompilerServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The SQL Server stand-in for the whole test run: one server on a free port of 127.0.0.1, with the
''' program's schema applied to each database when it is first used.
''' </summary>
Public NotInheritable Class TestDatabase

    Public Const User As String = "tester"
    Public Const Password As String = "test-pw"

    Private Shared ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), "host-tests-" & Guid.NewGuid().ToString("N"))
    Private Shared mServer As SqlServer.TdsServer
    Private Shared mCount As Integer

    Public Shared ReadOnly Property Server As SqlServer.TdsServer
        Get
            SyncLock mFolder
                If mServer Is Nothing Then
                    Directory.CreateDirectory(mFolder)
                    mServer = New SqlServer.TdsServer(0, mFolder, User, Password, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "Schema.sql"))
                    mServer.Start()
                End If
                Return mServer
            End SyncLock
        End Get
    End Property

    ''' <summary>A database name of its own for each caller, so tests don't see each other's rows.</summary>
    Public Shared Function NewCatalog(ByVal Prefix As String) As String
        Return Prefix & Interlocked.Increment(mCount).ToString()
    End Function

    Public Shared Function ConnectionString(ByVal Catalog As String, Optional ByVal LoginPassword As String = Password) As String
        Return String.Format("Data Source=127.0.0.1,{0};Initial Catalog={1};User Id={2};Password={3};Connect Timeout=3;Pooling=false",
                             Server.Port, Catalog, User, LoginPassword)
    End Function

    Public Shared Function Execute(ByVal Catalog As String, ByVal Sql As String) As Integer
        Using connection As New SqlConnection(ConnectionString(Catalog))
            connection.Open()
            Using command As New SqlCommand(Sql, connection)
                Return command.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>The rows of a query, each as its values.</summary>
    Public Shared Function Query(ByVal Catalog As String, ByVal Sql As String) As List(Of Object())
        Dim rows As New List(Of Object())
        Using connection As New SqlConnection(ConnectionString(Catalog))
            connection.Open()
            Using command As New SqlCommand(Sql, connection), reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    rows.Add(values)
                End While
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>Waits up to the timeout for a condition that another thread makes true.</summary>
    Public Shared Function WaitUntil(ByVal Condition As Func(Of Boolean), Optional ByVal TimeoutMs As Integer = 10000) As Boolean
        Dim deadline As DateTime = DateTime.Now.AddMilliseconds(TimeoutMs)
        While DateTime.Now < deadline
            If Condition() Then Return True
            Thread.Sleep(50)
        End While
        Return Condition()
    End Function

End Class

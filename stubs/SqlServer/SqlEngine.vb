' Stand-in for SQL Server for runs and tests: runs T-SQL batches against a catalog's SQLite file.

''' <summary>One client's SQLite connection to its catalog file, and the batch runner.</summary>
Friend Class SqlEngine
    Implements IDisposable

    Private Shared ReadOnly CreateLock As New Object()
    Private ReadOnly _conn As SqliteConnection
    Private _inTx As Boolean

    Sub New(server As TdsServer, catalog As String)
        If catalog.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 OrElse catalog.Contains("..") OrElse catalog.Contains(";") Then
            Throw New ArgumentException("Invalid database name.")
        End If
        Dim file = Path.Combine(server.DataFolder, catalog & ".db")
        SyncLock CreateLock
            Dim isNew = Not IO.File.Exists(file)
            _conn = New SqliteConnection("Data Source=" & file & ";Version=3")
            _conn.Open()
            Exec("PRAGMA busy_timeout = 10000")
            ' A missing catalog is created as a new file with the schema script run on it, while
            ' SQL Server refuses a login to a database that does not exist.
            If isNew AndAlso server.SchemaFile IsNot Nothing Then
                Try
                    Exec(IO.File.ReadAllText(server.SchemaFile))
                Catch
                    _conn.Dispose()
                    IO.File.Delete(file)
                    Throw
                End Try
            End If
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            _conn.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>Runs SQL without results (schema script, transaction control).</summary>
    Sub Exec(sql As String)
        Using cmd As New SqliteCommand(sql, _conn)
            cmd.ExecuteNonQuery()
        End Using
        If sql = "BEGIN" Then
            _inTx = True
        ElseIf sql = "COMMIT" OrElse sql = "ROLLBACK" Then
            _inTx = False
        End If
    End Sub

    ''' <summary>Pooled connection reuse: drop a transaction the client left open.</summary>
    Sub ResetSession()
        ' The reset flag only rolls back an open transaction, whereas SQL Server's connection
        ' reset also drops temporary objects and restores session options.
        If _inTx Then
            Try
                Exec("ROLLBACK")
            Catch
            End Try
            _inTx = False
        End If
    End Sub

    Shared Function CleanMessage(ex As Exception) As String
        Dim m = ex.Message
        ' SqliteException: "<stock text>\r\n<sqlite message>"
        If TypeOf ex Is SqliteException AndAlso m.Contains(vbLf) Then m = m.Substring(m.IndexOf(vbLf) + 1)
        Return m.Trim()
    End Function

    ''' <summary>
    ''' Runs a batch and writes its tokens. mode 0 = SQL_BATCH (DONE tokens), 1 = last RPC, 2 = RPC with more RPCs following
    ''' (DONEINPROC per statement, then RETURNSTATUS and DONEPROC).
    ''' </summary>
    Sub Run(sql As String, args As List(Of KeyValuePair(Of String, Object)), w As TdsWriter, mode As Integer)
        Dim tok = If(mode = 0, &HFD, &HFF)
        Dim hasPending = False, pStatus = 0, pCmd = 0, pCount = 0L
        Dim failure As String = Nothing
        Try
            For Each stmt In Statements(sql)
                ' SET option statements are dropped with no effect, while SQL Server applies them
                ' to the session.
                If SetOption.IsMatch(stmt) Then Continue For
                Dim verb = FirstWord.Match(stmt).Groups(1).Value.ToUpperInvariant()
                Dim cols As List(Of ResultColumn) = Nothing, rows As New List(Of Object()), affected As Long
                Using cmd As New SqliteCommand(stmt, _conn)
                    If args IsNot Nothing Then
                        For Each a In args
                            cmd.Parameters.Add(New SqliteParameter(a.Key, a.Value))
                        Next
                    End If
                    Using rd = cmd.ExecuteReader()
                        If rd.FieldCount > 0 Then
                            While rd.Read()
                                Dim row(rd.FieldCount - 1) As Object
                                For i = 0 To row.Length - 1
                                    row(i) = Raw(rd, i)
                                Next
                                rows.Add(row)
                            End While
                            cols = New List(Of ResultColumn)
                            For i = 0 To rd.FieldCount - 1
                                cols.Add(ResultColumn.Choose(rd.GetName(i), rd.GetDataTypeName(i), rows, i))
                            Next
                        End If
                        affected = rd.RecordsAffected
                    End Using
                End Using
                If verb = "BEGIN" Then _inTx = True
                If verb = "COMMIT" OrElse verb = "END" OrElse (verb = "ROLLBACK" AndAlso Not stmt.ToUpperInvariant().Contains(" TO ")) Then _inTx = False
                If hasPending Then w.Done(tok, pStatus Or 1, pCmd, pCount)
                hasPending = True : pStatus = 0 : pCmd = 0 : pCount = 0
                If cols IsNot Nothing Then
                    ResultColumn.WriteMetadata(w, cols)
                    For Each row In rows
                        w.B(&HD1)
                        For i = 0 To cols.Count - 1
                            cols(i).WriteValue(w, row(i))
                        Next
                    Next
                    pStatus = &H10 : pCmd = &HC1 : pCount = rows.Count
                ElseIf verb = "INSERT" OrElse verb = "UPDATE" OrElse verb = "DELETE" OrElse verb = "REPLACE" Then
                    pStatus = &H10 : pCmd = If(verb = "UPDATE", &HC5, If(verb = "DELETE", &HC4, &HC3)) : pCount = Math.Max(0, affected)
                End If
            Next
        Catch ex As Exception
            failure = CleanMessage(ex)
        End Try
        If hasPending Then w.Done(tok, pStatus Or If(mode = 0 AndAlso failure Is Nothing, 0, 1), pCmd, pCount)
        ' Only 208 and 50000 are used as error numbers, and the text is SQLite's, whereas SQL
        ' Server gives its own number and message for each kind of error.
        If failure IsNot Nothing Then w.ErrorToken(If(failure.StartsWith("no such table"), 208, 50000), 16, failure)
        Dim errBit = If(failure Is Nothing, 0, 2)
        If mode = 0 Then
            If failure IsNot Nothing OrElse Not hasPending Then w.Done(&HFD, errBit, 0, 0)
        Else
            If failure Is Nothing Then w.B(&H79) : w.I32(0) ' RETURNSTATUS
            w.Done(&HFE, errBit Or If(mode = 2, 1, 0), &HE0, 0)
        End If
    End Sub

    ' ---- reading SQLite values as stored (Long, Double, String, Byte(), Nothing) ----
    Private Shared ReadOnly GetTypeMethod As Reflection.MethodInfo =
        GetType(SqliteDataReader).GetMethod("GetSQLiteType", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    Private Shared ReadOnly AffinityField As Reflection.FieldInfo =
        If(GetTypeMethod Is Nothing, Nothing, GetTypeMethod.ReturnType.GetField("Affinity"))

    Private Shared Function Raw(rd As SqliteDataReader, i As Integer) As Object
        If rd.IsDBNull(i) Then Return Nothing
        If AffinityField Is Nothing Then ' fallback: the reader's own conversion by declared type
            Dim v = rd.GetValue(i)
            Select Case Type.GetTypeCode(v.GetType())
                Case TypeCode.Boolean, TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64
                    Return Convert.ToInt64(v)
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : Return Convert.ToDouble(v)
                Case TypeCode.DateTime : Return ParamCodec.DateText(CDate(v))
                Case TypeCode.String : Return v
            End Select
            Return If(TypeOf v Is Byte(), v, v.ToString())
        End If
        ' Each value is read by its SQLite storage class, not by the column's declared SQL Server
        ' type.
        Select Case CInt(AffinityField.GetValue(GetTypeMethod.Invoke(rd, New Object() {i})))
            Case 1 : Return rd.GetInt64(i)
            Case 2 : Return rd.GetDouble(i)
            Case 4
                Dim n = CInt(rd.GetBytes(i, 0, Nothing, 0, 0))
                Dim b(n - 1) As Byte
                If n > 0 Then rd.GetBytes(i, 0, b, 0, n)
                Return b
            Case Else : Return rd.GetString(i)
        End Select
    End Function

    ' ---- T-SQL to SQLite: splitting at ';' and a few rewrites outside string literals ----
    Private Shared ReadOnly SetOption As New Regex("^(?:\s+|--[^\n]*\n?|/\*.*?\*/)*SET\s+(?!@)[A-Za-z_]+\b", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
    Private Shared ReadOnly FirstWord As New Regex("^(?:\s+|--[^\n]*\n?|/\*.*?\*/)*(\w+)", RegexOptions.Singleline)
    Private Shared ReadOnly OnlyComments As New Regex("^(?:\s+|--[^\n]*\n?|/\*.*?\*/)*$", RegexOptions.Singleline)
    Private Shared ReadOnly TriggerStart As New Regex("^\s*CREATE\s+(TEMP\w*\s+)?TRIGGER\b", RegexOptions.IgnoreCase)
    Private Shared ReadOnly TriggerEnd As New Regex("\bEND\s*$", RegexOptions.IgnoreCase)
    Private Shared ReadOnly Rewrites As KeyValuePair(Of Regex, String)() = {
        New KeyValuePair(Of Regex, String)(New Regex("\bGETDATE\s*\(\s*\)", RegexOptions.IgnoreCase), "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"),
        New KeyValuePair(Of Regex, String)(New Regex("(\[dbo\]|\bdbo)\s*\.\s*", RegexOptions.IgnoreCase), ""),
        New KeyValuePair(Of Regex, String)(New Regex("\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b", RegexOptions.IgnoreCase), "last_insert_rowid()"),
        New KeyValuePair(Of Regex, String)(New Regex("@@VERSION\b", RegexOptions.IgnoreCase), "('TDS stand-in 12.0 on SQLite ' || sqlite_version())")}

    Private Shared Function Translate(code As String) As String
        For Each rw In Rewrites
            code = rw.Key.Replace(code, rw.Value)
        Next
        Return code
    End Function

    ''' <summary>Splits a batch into statements and rewrites the code parts (string literals, quoted names and comments kept as they are).</summary>
    Friend Shared Function Statements(sql As String) As List(Of String)
        ' A batch is split only at semicolons outside literals and comments, while SQL Server
        ' needs no separator between statements.
        Dim list As New List(Of String), stmt As New StringBuilder(), code As New StringBuilder()
        Dim i = 0, n = sql.Length
        Dim flush = Sub()
                        stmt.Append(Translate(code.ToString())) : code.Clear()
                    End Sub
        While i < n
            Dim ch = sql(i), j = i
            If ch = "'"c OrElse ch = """"c Then
                ' N'...' -> '...'
                If ch = "'"c AndAlso code.Length > 0 AndAlso Char.ToUpperInvariant(code(code.Length - 1)) = "N"c AndAlso
                   (code.Length = 1 OrElse Not (Char.IsLetterOrDigit(code(code.Length - 2)) OrElse code(code.Length - 2) = "_"c OrElse code(code.Length - 2) = "@"c)) Then
                    code.Length -= 1
                End If
                flush()
                j = i + 1
                While j < n
                    If sql(j) = ch Then
                        If j + 1 < n AndAlso sql(j + 1) = ch Then j += 1 Else Exit While
                    End If
                    j += 1
                End While
                stmt.Append(sql, i, Math.Min(j, n - 1) - i + 1)
            ElseIf ch = "["c Then
                j = sql.IndexOf("]"c, i) : If j < 0 Then j = n - 1
                code.Append(sql, i, j - i + 1)
            ElseIf (ch = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c) OrElse (ch = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c) Then
                flush()
                If ch = "-"c Then
                    j = sql.IndexOf(vbLf, i) : If j < 0 Then j = n - 1
                Else
                    j = sql.IndexOf("*/", i + 2) : j = If(j < 0, n - 1, j + 1)
                End If
                stmt.Append(sql, i, j - i + 1)
            ElseIf ch = ";"c Then
                flush()
                Dim s = stmt.ToString()
                If TriggerStart.IsMatch(s) AndAlso Not TriggerEnd.IsMatch(s) Then
                    stmt.Append(";"c)
                Else
                    list.Add(s) : stmt.Clear()
                End If
            Else
                code.Append(ch)
            End If
            i = j + 1
        End While
        flush() : list.Add(stmt.ToString())
        list.RemoveAll(Function(s) OnlyComments.IsMatch(s))
        Return list
    End Function
End Class

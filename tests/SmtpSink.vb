Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>Test helper: takes one mail on 127.0.0.1:25 and answers with its text.</summary>
Public NotInheritable Class SmtpSink

    ''' <summary>
    ''' Binds loopback port 25 before returning, so a sender started right after the call finds the
    ''' port open; the task then yields the text of every DATA block of one session, each line
    ''' ending in a line break, without the SMTP commands.
    ''' </summary>
    Public Shared Function ReceiveOne() As Task(Of String)
        Dim listener As New TcpListener(IPAddress.Loopback, 25)
        listener.Start()
        Return Task.Run(Function()
                            Try
                                ' Only one client is accepted, and the Finally below stops the
                                ' listener however the session ends, so a second connection is
                                ' refused.
                                Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                                    Dim reader As New StreamReader(stream, Encoding.ASCII)
                                    Dim writer As New StreamWriter(stream, Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
                                    Dim message As New StringBuilder
                                    writer.WriteLine("220 sink")
                                    Dim inData As Boolean = False
                                    Do
                                        Dim line As String = reader.ReadLine()
                                        ' A null line means the client closed the connection,
                                        ' which ends the session just as QUIT does.
                                        If line Is Nothing Then Exit Do
                                        If inData Then
                                            ' A lone dot ends the DATA block, and the dot itself
                                            ' is not kept in the message.
                                            If line = "." Then
                                                inData = False
                                                writer.WriteLine("250 queued")
                                            Else
                                                message.AppendLine(line)
                                            End If
                                        ElseIf line.StartsWith("DATA", StringComparison.OrdinalIgnoreCase) Then
                                            inData = True
                                            writer.WriteLine("354 go on")
                                        ElseIf line.StartsWith("QUIT", StringComparison.OrdinalIgnoreCase) Then
                                            writer.WriteLine("221 bye")
                                            Exit Do
                                        Else
                                            ' Every other command, such as HELO, MAIL FROM or RCPT
                                            ' TO, gets a plain 250 so a sender moves on to DATA.
                                            writer.WriteLine("250 ok")
                                        End If
                                    Loop
                                    Return message.ToString()
                                End Using
                            Finally
                                listener.Stop()
                            End Try
                        End Function)
    End Function

End Class

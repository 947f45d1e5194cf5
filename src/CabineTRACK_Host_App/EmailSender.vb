' Sends configured notification emails on a background thread so callers never wait on the mail
' server. SendNotification checks that email is enabled and the body is not empty. It then copies
' the server, addresses and subject from configuration into a MailJob with the body, queues
' SendMail on the thread pool, and returns once the job is queued. SendMail checks the enable flag
' again, builds a client and a message from the job, and tries the send twice one second apart
' before logging the failure.
Imports System.Net.Mail
Imports System.Threading
Imports RenleTro.Logger


Namespace CabineTRACK_Host_App
Public Class EmailSender
    Public Shared ReadOnly Property IsEnabled As Boolean
        Get
            Return App.Configuration.Email_Enabled
        End Get
    End Property

    Public Shared Function SendNotification(ByVal Body As String) As Boolean
        If Not EmailSender.IsEnabled Then Return False

        If String.IsNullOrEmpty(Body) Then Return False
        Try
            ' The configuration values are captured here, so a configuration change after queuing
            ' does not alter this message.
            Dim job As MailJob = New MailJob(App.Configuration.Email_SMTPServerName, App.Configuration.Email_FromAddress, App.Configuration.Email_ToAddress, App.Configuration.Email_Subject, Body)

            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf EmailSender.SendMail), job)
            ' True only means the job was queued; a failed delivery shows up only in the log.
            Return True
        Catch ex As Exception
            Log(LogLevel.Error, "SendNotification: Exception: {0}", ex)
            Return False
        End Try
    End Function

    Private Shared Sub SendMail(ByVal arg As Object)
        ' Checked again because email may have been disabled between queuing and this worker
        ' running.
        If Not EmailSender.IsEnabled Then
            Return
        End If
        ' Any argument that is not a MailJob becomes Nothing and is silently ignored.
        Dim job As MailJob = TryCast(arg, MailJob)

        If job IsNot Nothing Then
            Try
                ' Using disposes both the client and the message whether the send succeeds or
                ' throws.
                Using SmtpMail As SmtpClient = job.CreateSmtpClient(), Mail As MailMessage = job.CreateMailMessage()
                    Try
                        SmtpMail.Send(Mail)
                    Catch ex As Exception
                        ' A single retry after one second; the first exception is discarded, and
                        ' if the retry throws, the outer Catch logs that one.
                        Thread.Sleep(1000)
                        SmtpMail.Send(Mail)
                    End Try
                End Using
            Catch ex As Exception
                Log(LogLevel.Error, "SendMail: Exception: {0}", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Carries the captured settings and body from the caller's thread to the pool thread.
    ''' </summary>
    Private NotInheritable Class MailJob
        Public Host As String
        Public From As String
        Public [To] As String
        Public Subject As String
        Public Body As String

        Public Sub New(ByVal Host As String, ByVal From As String, ByVal [To] As String, ByVal Subject As String, ByVal Body As String)
            Me.Host = Host
            Me.From = From
            Me.To = [To]
            Me.Subject = Subject
            Me.Body = Body
        End Sub

        Protected Friend Function CreateSmtpClient() As SmtpClient
            Dim client As SmtpClient = New SmtpClient(Me.Host)
            ' The server is contacted with the process account's default credentials (what
            ' UseDefaultCredentials sets, which Mono's SmtpClient refuses).
            client.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
            Return client
        End Function

        Protected Friend Function CreateMailMessage() As MailMessage
            Return New MailMessage(Me.From, Me.To, Me.Subject, Me.Body)
        End Function
    End Class
End Class
End Namespace

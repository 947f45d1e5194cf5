Imports System.Net.Mail
Imports RenleTro.Logger

Namespace CabineTRACK_Host_App
Public Class EmailSender

#Region " Methods "

    Public Shared Function SendNotification(ByVal Body As String) As Boolean

        If Not AppConfig.IsEmailEnabled Then
            Return False
        End If

        ' Only Nothing is rejected, so an empty body is still sent.
        If IsNothing(Body) Then
            Return False
        End If

        Try
            ' Prepare the values we're going to need while we're in the safe zone.
            Dim ServerName As String = AppConfig.EmailServer
            Dim Subject As String = AppConfig.EmailSubject
            Dim RecipientAddress As String = AppConfig.EmailAddressTo
            Dim SenderAddress As String = AppConfig.EmailAddressFrom

            ' We want to send the email from a separate thread so we don't block the user.
            Dim State As New MailDispatch(ServerName, SenderAddress, RecipientAddress, Subject, Body)
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf ThreadEmailHandler, State)
            ' True means only that the mail was queued. A later send failure is only logged.
            Return True
        Catch ex As Exception
            Log.Add(LogLevel.Error, Messages.ERROR_CREATING_EMAIL_MESSAGE, ex)
            Return False
        End Try

    End Function

    ' Threading-friendly method to handle the email sending.
    Private Shared Sub ThreadEmailHandler(ByVal State As Object)

        ' The setting is checked again because it may have been turned off between queuing and
        ' running on the pool thread, in which case the queued mail is dropped.
        If Not AppConfig.IsEmailEnabled Then
            Exit Sub
        End If

        ' Any state that is not a MailDispatch is ignored without logging.
        Dim CurrentState As MailDispatch = TryCast(State, MailDispatch)
        If CurrentState Is Nothing Then
            Exit Sub
        End If

        Try
            ' Build and send the email
            Using SmtpClient As SmtpClient = CurrentState.CreateSmtpClient(), Message As MailMessage = CurrentState.CreateMailMessage()

                ' Send the email message now.
                Try
                    ' Only one retry is made, and an exception from it goes to the outer Catch,
                    ' where it is logged rather than passed to the caller.
                    SmtpClient.Send(Message)
                Catch ex As Exception

                    ' Wait a moment in case the server just hung up on us.
                    System.Threading.Thread.Sleep(1000)

                    ' try again.
                    SmtpClient.Send(Message)

                End Try
            End Using
        Catch ex As Exception
            Log.Add(LogLevel.Error, Messages.ERROR_SENDING_EMAIL_MESSAGE, ex)
        End Try

    End Sub

    ' Do we have what it takes to send an email?
    Public Shared ReadOnly Property IsEnabled() As Boolean
        Get
            Return AppConfig.IsEmailEnabled
        End Get
    End Property

#End Region

#Region " MailDispatch class "

    Private NotInheritable Class MailDispatch

        Public Sub New(ByVal Host As String, ByVal Sender As String, ByVal Recipient As String, ByVal Subject As String, ByVal Body As String)
            Me.Host = Host
            Me.Sender = Sender
            Me.Recipient = Recipient
            Me.Subject = Subject
            Me.Body = Body
        End Sub

        Public Host As String
        Public Sender As String
        Public Recipient As String
        Public Subject As String
        Public Body As String

        Protected Friend Function CreateSmtpClient() As SmtpClient
            Dim SmtpClient As SmtpClient = New SmtpClient(Host)
            ' When True, the current Windows user's credentials are sent to the server.
            SmtpClient.UseDefaultCredentials = gEmailUseCurrentUserCredential
            Return SmtpClient
        End Function

        Protected Friend Function CreateMailMessage() As MailMessage
            Return New MailMessage(Sender, Recipient, Subject, Body)
        End Function

    End Class

#End Region

End Class
End Namespace

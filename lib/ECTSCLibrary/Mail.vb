' Builds one message from the given subject, body and attachment files and sends it through an
' SMTP client for the given host and port. The message and the client are disposed whether Send
' returns or throws.
Imports System.Net
Imports System.Net.Mail

''' <summary>Sends a mail through the outgoing server the caller's settings name.</summary>
Public NotInheritable Class Mail
    Public Shared Sub SendEmail(ByVal host As String, ByVal port As Integer, ByVal subject As String, ByVal body As String,
                                ByVal sender As String, ByVal recipient As String, ByVal attachments As List(Of String),
                                ByVal ssl As Boolean, ByVal domain As String, ByVal user As String, ByVal password As String)
        Using msg As New MailMessage(sender, recipient, subject, body)
            For Each f As String In attachments
                msg.Attachments.Add(New Attachment(f))
            Next
            Using client As New SmtpClient(host, port)
                client.EnableSsl = ssl
                ' Credentials are set only when a user name is given. With an empty or missing
                ' user, the client sends without any.
                If Not String.IsNullOrEmpty(user) Then client.Credentials = New NetworkCredential(user, password, domain)
                client.Send(msg)
            End Using
        End Using
    End Sub
End Class

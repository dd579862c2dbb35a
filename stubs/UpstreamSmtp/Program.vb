' Stand-in for the upstream SMTP server that pf4ts forwards to; this machine has none.
' Usage: UpstreamSmtp PORT [USER PASSWORD]
' Listens on 127.0.0.1:PORT. Given USER and PASSWORD it requires AUTH and refuses other
' credentials; without them it takes mail without AUTH. Each accepted mail is printed:
' "MAIL FROM:<...>", a "RCPT TO:<...>" line a recipient, "DATA", the message, and ".".
Imports System.Buffers
Imports System.Net
Imports System.Text
Imports System.Threading
Imports SmtpServer
Imports SmtpServer.Authentication
Imports SmtpServer.Mail
Imports SmtpServer.Protocol
Imports SmtpServer.Storage

Module Program

    Private ReadOnly Output As New Object

    Private Class Authenticator
        Inherits UserAuthenticator

        Private ReadOnly _user As String
        Private ReadOnly _password As String

        Public Sub New(user As String, password As String)
            _user = user
            _password = password
        End Sub

        Public Overrides Function AuthenticateAsync(context As ISessionContext, user As String, password As String, cancellationToken As CancellationToken) As Task(Of Boolean)
            Return Task.FromResult(user = _user AndAlso password = _password)
        End Function
    End Class

    Private Class PrintingStore
        Inherits MessageStore

        Public Overrides Function SaveAsync(context As ISessionContext, transaction As IMessageTransaction, buffer As ReadOnlySequence(Of Byte), cancellationToken As CancellationToken) As Task(Of SmtpResponse)
            Dim text As New StringBuilder
            text.AppendLine("MAIL FROM:<" & transaction.From.AsAddress() & ">")
            For Each rcpt In transaction.To
                text.AppendLine("RCPT TO:<" & rcpt.AsAddress() & ">")
            Next
            text.AppendLine("DATA")
            text.Append(Encoding.ASCII.GetString(buffer.ToArray()).TrimEnd(ControlChars.Cr, ControlChars.Lf))
            text.AppendLine()
            text.AppendLine(".")
            SyncLock Output
                Console.Write(text.ToString())
                Console.Out.Flush()
            End SyncLock
            ' Every mail gets 250 whatever it holds, and it is only printed, never stored or
            ' relayed.
            Return Task.FromResult(SmtpResponse.Ok)
        End Function
    End Class

    Function Main(args As String()) As Integer
        If args.Length <> 1 AndAlso args.Length <> 3 Then
            Console.Error.WriteLine("usage: UpstreamSmtp PORT [USER PASSWORD]")
            Return 2
        End If
        Dim port As Integer = Integer.Parse(args(0))
        Dim needAuth As Boolean = args.Length = 3

        ' AUTH is allowed without TLS, which the library refuses by default, so the plain-text
        ' client can log in.
        Dim options = New SmtpServerOptionsBuilder() _
            .ServerName("localhost") _
            .Endpoint(Sub(b) b.Endpoint(New IPEndPoint(IPAddress.Loopback, port)) _
                             .AllowUnsecureAuthentication(True) _
                             .AuthenticationRequired(needAuth)) _
            .Build()

        Dim services As New SmtpServer.ComponentModel.ServiceProvider()
        services.Add(New PrintingStore())
        If needAuth Then services.Add(New Authenticator(args(1), args(2)))

        Dim server As New SmtpServer.SmtpServer(options, services)
        Dim running As Task = server.StartAsync(CancellationToken.None)
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Console.Out.Flush()
        running.Wait()
        Return 0
    End Function

End Module

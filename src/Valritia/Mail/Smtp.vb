Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Namespace Valritia.Mail
    ''' <summary>
    ''' SMTP client over a TCP socket: connect, Send one SmtpMailMessage, disconnect.
    ''' </summary>
    Public Class Smtp
        Public Enum SmtpAuthMethod As Integer
            None = 0
            Plain = 1
        End Enum

        ''' <summary>
        ''' data_list holds the DATA lines as the client sent them, dot-stuffed and ending in ".".
        ''' </summary>
        Public Property SimpleSend As Boolean = False
        Public Property SmtpServer As String = ""
        Public Property SmtpPort As Integer = 25
        Public Property sendtimeout As Integer = 10000
        Public Property readtimeout As Integer = 10000
        Public Property AuthUserName As String = ""
        Public Property AuthPassword As String = ""
        Public Property AuthMethod As SmtpAuthMethod = SmtpAuthMethod.None
        ''' <summary>
        ''' True once AUTH has succeeded on this connection.
        ''' </summary>
        Public Property AuthCheck As Boolean = False
        ''' <summary>
        ''' The recipients accepted by the last Send, comma separated.
        ''' </summary>
        Public Property rcpt_to As String = ""
        ''' <summary>
        ''' The reason of the last failure: the server's reply or the exception text.
        ''' </summary>
        Public Property message As String = ""

        Private _client As TcpClient
        Private _reader As StreamReader
        Private _writer As StreamWriter

        Public Function connect() As Boolean
            message = ""
            Try
                _client = New TcpClient
                _client.SendTimeout = sendtimeout
                _client.ReceiveTimeout = readtimeout
                _client.Connect(SmtpServer, SmtpPort)
                _reader = New StreamReader(_client.GetStream, Encoding.ASCII)
                _writer = New StreamWriter(_client.GetStream, Encoding.ASCII)
                _writer.NewLine = vbCrLf
                _writer.AutoFlush = True

                Return expect("220") AndAlso command("EHLO " & Environment.MachineName, "250")
            Catch ex As Exception
                message = ex.Message
                Return False
            End Try
        End Function

        Public Function Send(ByVal obj As SmtpMailMessage) As Boolean
            Try
                If AuthMethod = SmtpAuthMethod.Plain AndAlso Not AuthCheck Then
                    Dim token As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(vbNullChar & AuthUserName & vbNullChar & AuthPassword))
                    If Not command("AUTH PLAIN " & token, "235") Then Return False
                    AuthCheck = True
                End If

                If Not command("MAIL FROM:<" & obj.from_address & ">", "250") Then Return False
                For Each address As String In obj.to_list
                    If Not command("RCPT TO:<" & address & ">", "25") Then Return False
                    If rcpt_to <> "" Then rcpt_to &= ","
                    rcpt_to &= address
                Next
                If Not command("DATA", "354") Then Return False

                ' data_list is sent as it stands: the client's DATA lines, ending in ".".
                For Each line As String In obj.data_list
                    _writer.WriteLine(line)
                Next

                Return expect("250")
            Catch ex As Exception
                message = ex.Message
                Return False
            End Try
        End Function

        Public Sub disconnect()
            Try
                command("QUIT", "221")
            Catch ex As Exception
            End Try
            If _client IsNot Nothing Then _client.Close()
            _client = Nothing
        End Sub

        Private Function command(ByVal line As String, ByVal code As String) As Boolean
            _writer.WriteLine(line)
            Return expect(code)
        End Function

        ''' <summary>
        ''' Reads one reply, multi-line replies ("250-...") included; False when it does not start
        ''' with code, and the reply is then in message.
        ''' </summary>
        Private Function expect(ByVal code As String) As Boolean
            Dim reply As String
            Do
                reply = _reader.ReadLine()
                If reply Is Nothing Then
                    message = "connection closed by the server"
                    Return False
                End If
            Loop While reply.Length > 3 AndAlso reply.Chars(3) = "-"c

            If Not reply.StartsWith(code) Then
                message = reply
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
